/*
 * Validates a trial license by asking the server on every call through the parent, with a five-day
 * offline grace period that an expired trial cannot use. Expiry is judged from the stored
 * ExpireDate, and only for a license whose stored result is valid. A valid answer replaces the
 * caller's license by reference and restamps DeviceDate, which starts later grace periods.
 */
using System;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsLicense_Trial
    {
        private UserLogin_Client myParent;
        public string UserMessage { get; set; }
        clsLicense_Helper helper = new clsLicense_Helper();

        public clsLicense_Trial(UserLogin_Client parent)
        {
            myParent = parent;
        }

        public LT_Cloud_Base.License.licenseResults Validate(ref License lic)
        {
            LT_Cloud_Base.License.licenseResults status = License.licenseResults.VALID;

            // check time vs. offline
            bool checkServer = false;
            DateTime serverDate = DateTime.Now;


            bool expired = false;

            if (string.IsNullOrEmpty(lic.DeviceDate))
            {
                checkServer = true;
            }
            else if (lic.Result != License.licenseResults.VALID)
            {
                checkServer = true;
            }
            else
            {
                DateTime licenseExpireDate;

                // An unparseable ExpireDate is replaced by one 31 days from now and written back
                // to the license.
                try
                {
                    licenseExpireDate = DateTime.Parse(lic.ExpireDate);
                }
                catch (Exception)
                {
                    licenseExpireDate = DateTime.Now.AddDays(31);
                    checkServer = true;
                    lic.ExpireDate = licenseExpireDate.ToString();
                }
                

                // expired stays false in the other branches, so only a stored valid license can be
                // found expired here.
                if (serverDate > licenseExpireDate)
                {
                    expired = true;
                }

                // Set in every branch, so the server is always asked.
                checkServer = true;
            }


            if (checkServer)
            {
                LT_Cloud_Base.License webLic = myParent.AcquireWebLicense(lic.ProductID,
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
                    // With no stamp, grace starts now, so the first offline run passes.
                    if (string.IsNullOrEmpty(lic.DeviceDate))
                    {
                        lic.DeviceDate = DateTime.Now.ToString();
                    }

                    int paddingDays = 5;
                    DateTime started = DateTime.Parse(lic.DeviceDate);
                    int dateDiff = helper.DateDiffInDays(started, serverDate);

                    // Both conditions must hold: three days offline on an unexpired trial passes
                    // with the message cleared, while an expired trial keeps COULD_NOT_CONNECT.
                    if (!expired && dateDiff <= paddingDays)
                    {
                        status = LT_Cloud_Base.License.licenseResults.VALID;
                        UserMessage = "";
                    }

                    // The note starts with a space and is appended to the server's message.
                    if (expired)
                    {
                        UserMessage = UserMessage + " Trial license has expired.";
                    }
                }
            }

            return status;
        }
    }
}
