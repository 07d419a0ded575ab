/*
 * Validates a cloud license in three stages: a first-character match between license number and
 * product code, a server request through the parent, and outage detection on failure. A valid
 * answer replaces the caller's license and stamps DeviceDate. On COULD_NOT_CONNECT that stamp
 * starts a five-day grace period. UserMessage explains the result, including when grace began or
 * ended.
 */
using System;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsLicense_Cloud
    {
        UserLogin_Client myParent;
        public string UserMessage { get; set; }
        clsLicense_Helper helper = new clsLicense_Helper();

        public clsLicense_Cloud(UserLogin_Client parent)
        {
            myParent = parent;
        }

        public LT_Cloud_Base.License.licenseResults Validate(ref License lic, string productCode)
        {
            LT_Cloud_Base.License.licenseResults status = License.licenseResults.VALID;

            // See if the product license # starts with product's code.
            string firstNumber = lic.LicenseNumber.Substring(0, 1);
            // Only first characters are compared: license 2345... with product code 21 passes,
            // while 3... fails here without contacting the server. Both strings need at least one
            // character.
            string firstProductCodeNumber = productCode.Substring(0, 1);

            if (firstNumber != firstProductCodeNumber)
            {
                lic.StatusMessage = "Product license number and product code do not match. " + firstNumber + " - " + firstProductCodeNumber;
                lic.Result = LT_Cloud_Base.License.licenseResults.INVALID;
                return LT_Cloud_Base.License.licenseResults.INVALID;
            }
            else
            {
                LT_Cloud_Base.License webLic = myParent.AcquireWebLicense(lic.ProductID,
                                                                          lic.ProductVersion,
                                                                          lic.LicenseNumber,
                                                                          lic.SerialNumber,
                                                                          false,
                                                                          false,
                                                                          lic.Activation);

                status = webLic.Result;

                // Only failures go through outage detection, which may turn them into
                // COULD_NOT_CONNECT and rewrite webLic's message before it is copied below.
                if ( status != License.licenseResults.VALID )
                {
                    // Check against outages (e.g. our server goes down or someone messes around ;)
                    status = clsLicense_CheckOutages.CheckForOutage(ref webLic);
                }

                UserMessage = webLic.StatusMessage;

                if (status == LT_Cloud_Base.License.licenseResults.VALID)
                {
                    lic = webLic;
                    lic.DeviceDate = DateTime.Now.ToString();
                }
                else if (status == LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT)
                {
                    if (!UserMessage.EndsWith("."))
                    {
                        UserMessage = UserMessage + ".";
                    }

                    // DeviceDate must hold a parseable date from an earlier successful check; an
                    // empty value makes DateTime.Parse throw.
                    DateTime started = DateTime.Parse(lic.DeviceDate);
                    int omimousPadding = 5;

                    // Counts whole elapsed days, truncated: stamped on the 1st at noon, a check on
                    // the 6th at 11:00 is 4 days and passes, while one on the 7th at noon is 6
                    // days and fails.
                    if (helper.DateDiffInDays(started, DateTime.Now) <= omimousPadding)
                    {
                        status = LT_Cloud_Base.License.licenseResults.VALID;
                        UserMessage = UserMessage + " Grace period started on " + started.ToShortDateString();
                    }
                    else
                    {
                        DateTime latestDateAllowed = started.AddDays(omimousPadding);
                        UserMessage = UserMessage + " Grace period ended " + latestDateAllowed.ToShortDateString() + ".";
                    }
                }
            }

            return status;
        }
    }
}
