using CYRINO.CHelpers;
using System;
using System.IO;

namespace CYRINO.CloudClient211
{
    public class ApplicationUpgrade
    {
        // The all-users data folder: %ProgramData% where it is set (as on Windows), else the system's.
        private static string CommonDataFolder => Environment.GetEnvironmentVariable("ProgramData") ?? Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

        /// <summary>
        /// Copies a license from an older install only when LicenseFile does not exist yet, so an
        /// existing license is never overwritten.
        /// </summary>
        public static void CheckMigrateFromOlderVersion(string LicenseFile)
        {
            if (File.Exists(LicenseFile))
            {
                return;
            }
            //for now only worry about the latest version. it's only the last ome activated that matters.
            string v2020 = CommonDataFolder + "/Visual Lighting 2020/License.lic";
            // Checks the older folders newest first and stops at the first that has a license.
            if (!File.Exists(v2020))
            {
                //try again to find the license
                v2020 = CommonDataFolder + "/Visual Lighting 2019/License.lic";
            }
            if (!File.Exists(v2020))
            {
                //try again to find the license
                v2020 = CommonDataFolder + "/Visual Lighting 2018/License.lic";
            }
            if (!File.Exists(v2020))
            {
                //try again to find the license
                v2020 = CommonDataFolder + "/Visual Lighting 2017/License.lic";
            }
            if (!File.Exists(v2020))
            {
                //try again to find the license
                v2020 = CommonDataFolder + "/Visual 2016/License.lic";
            }
            if (!File.Exists(v2020))
            {
                //try again to find the license
                v2020 = CommonDataFolder + "/Visual 2012/License.lic";
            }

            //we are kinda stuck for now since we don't know which versions got updated next (whew!)
            //ex
            //Visual Lighting_v20.3\\License.lic
            //Visual Lighting_v20.3.0\\License.lic
            //Visual Lighting_v20.1\\License.lic
            //Visual Lighting_v2020.0\\License.lic
            string v2020dir = Path.GetFileName(Path.GetDirectoryName(LicenseFile));
            // For a folder such as "Visual Lighting_v20.3", the part after the first dot gives 3,
            // and then v20.02, v20.01 and v20.00 are tried under the Visual Lighting folder.
            if (v2020dir.Contains(".") || v2020dir.Contains("_"))
            {
                int i = 0;
                int j = 0;
                string s = "";
                if (v2020dir.Contains("."))
                {
                    i = v2020dir.IndexOf(".");
                }
                else
                {
                    i = v2020dir.IndexOf("_");
                }
                // If the separator is the first character, s stays empty, TryParse fails and no
                // numbered folder is tried.
                if (i > 0)
                {
                    s = v2020dir.Substring(i + 1, v2020dir.Length - i - 1);
                }
                string s2 = CommonDataFolder + "/Visual Lighting/" + v2020dir.Substring(0, i + 1) + "{0}/License.lic";
                // When the number parses, the loop overwrites any path found by the fixed list
                // above, even if no numbered file exists.
                if (int.TryParse(s, out j))
                {
                    for (int k = j - 1; k >= 0; k--)
                    {
                        string newVer = k.ToString();
                        // Numbers below ten are padded to two digits, so 3 becomes 03; no unpadded
                        // name is tried.
                        if (newVer.Length == 1)
                        {
                            newVer = "0" + newVer;
                        }
                        v2020 = string.Format(s2, newVer);
                        if (File.Exists(v2020))
                        {
                            break;
                        }
                    }
                }
            }
            if (File.Exists(v2020))
            {
                string v2020Dir = Path.GetDirectoryName(v2020);
                string v2021Dir = Path.GetDirectoryName(LicenseFile);
                try
                {
                    // Copy failures are ignored; the caller finds out only by checking whether
                    // LicenseFile now exists.
                    File.Copy(v2020, LicenseFile, true);
                }
                catch
                {
                }
                try
                {
                    // User settings are copied from the 2017 or 2016 folder into the 2020 folder,
                    // whatever version the license came from.
                    v2020Dir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/Visual Lighting 2017/";
                    v2021Dir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/Visual Lighting 2020/";
                    if (!Directory.Exists(v2020Dir))
                    {
                        v2020Dir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "/Visual 2016/";
                    }
                    if (Directory.Exists(v2020Dir))
                    {
                        FileIO.CopyDirectory(v2020Dir, v2021Dir);
                    }
                }
                catch (Exception)
                {
                }
            }
        }
    }
}
