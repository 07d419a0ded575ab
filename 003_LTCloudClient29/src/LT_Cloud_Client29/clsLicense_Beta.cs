/*
 * Validates a beta license by requesting it from the server through the parent login object,
 * allowing five days of offline use. The license is passed by reference: a valid answer replaces
 * the caller's object with the server's copy and stamps DeviceDate. That stamp later marks the
 * start of any grace period. UserMessage carries the server's text and is cleared when grace
 * applies.
 */
using System;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsLicense_Beta
    {
        private UserLogin_Client myParent;
        public string UserMessage { get; set; }
        clsLicense_Helper helper = new clsLicense_Helper();

        public clsLicense_Beta(UserLogin_Client parent)
        {
            myParent = parent;
        }

        public LT_Cloud_Base.License.licenseResults Validate(ref License lic)
        {
            License.licenseResults status = License.licenseResults.VALID;

            bool checkServer = false;
            DateTime dateAsOfNow = DateTime.Now;

            // Every branch sets checkServer, so the server is asked on each call.
            if ( string.IsNullOrEmpty( lic.DeviceDate ) )
            {
                checkServer = true;
            }
            else if (lic.Result != License.licenseResults.VALID)
            {
                checkServer = true;
            }
            else
            {
                checkServer = true;
            }
            
            if (checkServer)
            {
                // The product ID gets a "beta" suffix, so ID 12 is requested as 12beta.
                LT_Cloud_Base.License webLic = myParent.AcquireWebLicense(lic.ProductID + "beta",
                                                                          lic.ProductVersion,
                                                                          lic.LicenseNumber,
                                                                          lic.SerialNumber,
                                                                          false,
                                                                          false,
                                                                          lic.Activation);

                status = webLic.Result;

                UserMessage = webLic.StatusMessage;

                if (status == LT_Cloud_Base.License.licenseResults.VALID)
                {
                    lic = webLic;
                    lic.DeviceDate = DateTime.Now.ToString();
                }
                else if (status == LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT)
                {
                    // With no earlier stamp, grace starts now, so a first offline run counts zero
                    // days and passes.
                    if ( string.IsNullOrEmpty(lic.DeviceDate))
                    {
                        lic.DeviceDate = dateAsOfNow.ToString();
                    }

                    int paddingDays = 5;
                    DateTime started = DateTime.Parse(lic.DeviceDate);
                    int dateDiff = helper.DateDiffInDays(started, dateAsOfNow);

                    // Days are whole and truncated: 5 days 23 hours still counts as 5 and passes,
                    // while 6 returns COULD_NOT_CONNECT.
                    if (dateDiff <= paddingDays)
                    {
                        status = LT_Cloud_Base.License.licenseResults.VALID;
                        UserMessage = "";
                    }
                }
            }

            return status;
        }
    }
}
