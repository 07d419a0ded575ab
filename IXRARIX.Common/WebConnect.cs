using System.IO;
using System.Net;

namespace IXRARIX.Common
{
    /// <summary>
    /// Downloads from the web.
    /// </summary>
    public static class WebConnect
    {
        /// <summary>
        /// Saves the document at url as targetFile, making its folder first.
        /// </summary>
        public static void DownloadFileFromUrl(string url, string targetFile)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(targetFile));
            using (WebClient client = new WebClient())
            {
                client.DownloadFile(url, targetFile);
            }
        }
    }
}
