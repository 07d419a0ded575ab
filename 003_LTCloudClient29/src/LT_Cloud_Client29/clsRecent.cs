/*
 * Records the last license use by rewriting license.xml in a given folder with the license number,
 * sub ID and a tracking flag. Tracking is off for offline payment or software-ID licenses.
 */
using System;
using System.IO;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsRecent
    {
        public void UpdateRecentFile(License.paymentMethod licPayType, 
                                     License.licenseTypes licType, 
                                     string folder, 
                                     string licNumber, 
                                     int SubID)
        {
            bool recentOK = true;

            recentOK = licPayType != License.paymentMethod.OFFLINE;

            if (licType == License.licenseTypes.SOFTWARE_ID)
            {
                recentOK = false;
            }

            WriteLicUseXML(recentOK, folder, licNumber, SubID);
        }

        #region Helper Functions

        private void WriteLicUseXML(bool track, string folder, string licNumber, int SubID)
        {
            string fileName = Path.Combine(folder, "license.xml");


            // The delete is best effort; File.CreateText creates or overwrites the file either
            // way.
            try
            {
                File.Delete(fileName);
            }
            catch (Exception) { }

            StreamWriter sw = File.CreateText(fileName);
            sw.WriteLine("<license>");
            sw.WriteLine(CreateNode("licensenumber", licNumber ));
            sw.WriteLine(CreateNode("subid", SubID.ToString()));
            // The flag is written as True or False.
            sw.WriteLine(CreateNode("track", track.ToString()));
            sw.WriteLine("</license>");
            sw.Close();
        }

        /// <summary>
        /// Wraps the value, inserted as given, in an opening and closing tag named by name.
        /// </summary>
        private string CreateNode(string name, string value)
        {
            return string.Format("<{0}>{1}</{0}>", name, value);
        }
        #endregion        
    }
}
