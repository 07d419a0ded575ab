/*
 * Validates a fixed license, contacting the server only when needed: when it was never stamped,
 * its stored result is not valid, or it expires within 15 days. Otherwise it passes offline with
 * cleared messages. A COULD_NOT_CONNECT answer still passes unless the license is known to have
 * expired, and near expiry adds a warning. The license is passed by reference and replaced by the
 * server's copy on success. UserMessage ends as the license's status message.
 */
using System;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsLicense_Fixed
    {
        private UserLogin_Client myParent;
        public string UserMessage { get; set; }
        clsLicense_Helper helper = new clsLicense_Helper();

        public clsLicense_Fixed(UserLogin_Client parent)
        {
            myParent = parent;
        }

        public LT_Cloud_Base.License.licenseResults Validate(ref LT_Cloud_Base.License lic)
        {
            LT_Cloud_Base.License.licenseResults status = License.licenseResults.VALID;

            // check time vs. offline
            bool checkServer = false;
            DateTime serverDate = DateTime.Now;

            bool expired = false;
            bool nearExpire = false;
            // Stays at the current time unless ExpireDate is parsed in the stored-valid branch;
            // the offline messages print this value.
            DateTime licenseExpireDate = DateTime.Now;

            if ( string.IsNullOrEmpty( lic.DeviceDate ) )
            {
                checkServer = true;
            }
            else if (lic.Result != License.licenseResults.VALID)
            {
                checkServer = true;
                // A stored EXPIRED result is remembered so an offline run still reports expiry.
                if ( lic.Result == License.licenseResults.EXPIRED)
                {
                    expired = true;
                }
            }
            else
            {
                try
                {
                    // An unparseable ExpireDate is swallowed and leaves checkServer false, so the
                    // license passes without a server call.
                    licenseExpireDate = DateTime.Parse(lic.ExpireDate);
                    // Counts days until expiry, truncated: 20 left skips the server, 10 left
                    // checks with nearExpire set, and 0 or fewer checks with expired set.
                    int days = helper.DateDiffInDays(serverDate, licenseExpireDate);

                    if ( days <= 0)
                    {
                        checkServer = true;
                        expired = true;
                    }
                    else if (days <= 15)
                    {
                        // Check the server while the license is close to expiring
                        checkServer = true;
                        nearExpire = true;
                    }
                }
                catch (Exception) { }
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
                else if (status == LT_Cloud_Base.License.licenseResults.INVALID)
                {
                    lic.StatusMessage = "This fixed license was not found on the server.";
                    lic.Result = License.licenseResults.INVALID;
                }
                else if (status == LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT)
                {
                    status = License.licenseResults.VALID; // we want it so it work offline until we can check, unless it has already expired.
                    UserMessage = "";

                    // nearExpire and expired are never both set, so at most one message is
                    // written.
                    if (nearExpire)
                    {
                        lic.StatusMessage = "This fixed license will expire on: " + licenseExpireDate.ToShortDateString();
                        lic.Result = License.licenseResults.VALID;
                    }
                    else if (expired)
                    {
                        lic.StatusMessage = "This fixed license expired on: " + licenseExpireDate.ToShortDateString();
                        lic.Result = License.licenseResults.EXPIRED;
                        status = License.licenseResults.EXPIRED;
                    }
                }
                else
                {
                    // Any other server result, such as EXPIRED, is copied onto the license and
                    // returned as is.
                    lic.StatusMessage = webLic.StatusMessage;
                    lic.Result = webLic.Result;
                }

                // Overrides the server text set above with the license's message, which after an
                // offline pass may be the stored one.
                UserMessage = lic.StatusMessage;
            }
            else
            {
                lic.StatusMessage = "";
                UserMessage = "";
            }

            return status;
        }
    }
}
