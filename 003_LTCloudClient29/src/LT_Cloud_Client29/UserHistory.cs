using System;
using System.ComponentModel;
using System.IO;
using System.Xml;

namespace LT_Cloud_Client29
{
    /// <summary>
    /// Sends the licence use of this machine to the licence server in the background, when the
    /// license.xml beside License.lic says it is tracked; failures are dropped.
    /// </summary>
    public class UserHistory
    {
        public void UploadHistory_RunAsync(string folder, int LicDetID)
        {
            var worker = new BackgroundWorker();
            worker.DoWork += (s, e) => UploadHistory(folder, LicDetID);
            worker.RunWorkerAsync();
        }

        private static void UploadHistory(string folder, int licDetID)
        {
            try
            {
                var xd = new XmlDocument();
                xd.Load(Path.Combine(folder, "license.xml"));
                if (xd.DocumentElement["track"]?.InnerText != "True")
                    return;
                string param = xd.DocumentElement["licensenumber"]?.InnerText + " | " + licDetID + " | " + Environment.MachineName + " | " + DateTime.Now.ToString("s");
                var ws = new CYRINO.CloudClient211.com.visual_3d.www.Service();
                ws.Url = CYRINO.CloudClient.ServiceEndpoints.GetServiceURL();
                ws.Timeout = 15000;
                ws.GetEncContent("history", new BaseEncryption().ToEncryptedString(param));
            }
            catch (Exception)
            {
            }
        }
    }
}
