/*
 * Every call sends the license to the server through the parent, using the user ID where the other
 * validators send a serial number. Failures are reclassified through outage detection. On
 * COULD_NOT_CONNECT, five days are allowed, counted from DeviceDate. A valid answer replaces the
 * caller's license by reference and restamps DeviceDate.
 */
using System;
using System.Windows.Forms;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    /// <summary>
    /// License control that validates the license against the web license server,
    /// with a short grace period when the server cannot be reached.
    /// </summary>
    public class clsLicense_Controls
    {
        private UserLogin_Client myParent;
        public string UserMessage { get; set; }
        clsLicense_Helper helper = new clsLicense_Helper();

        public clsLicense_Controls(UserLogin_Client parent)
        {
            myParent = parent;
        }

        public LT_Cloud_Base.License.licenseResults Validate(ref LT_Cloud_Base.License lic)
        {
            LT_Cloud_Base.License.licenseResults status = License.licenseResults.VALID;

            // The fourth argument is the user ID as text.
            LT_Cloud_Base.License webLic = myParent.AcquireWebLicense( lic.ProductID,
                                                                       lic.ProductVersion,
                                                                       lic.LicenseNumber,
                                                                       lic.UserID.ToString(),
                                                                       false,
                                                                       false,
                                                                       lic.Activation);
            
            
            status = webLic.Result;

            UserMessage = webLic.StatusMessage;

            if ( status != LT_Cloud_Base.License.licenseResults.VALID )
            {
                // Check against outages (e.g. our server goes down or someone messes around ;)
                status = clsLicense_CheckOutages.CheckForOutage(ref webLic);

            }

            // Read again because outage detection can rewrite webLic's message, for example adding
            // a connection prefix or a final period.
            UserMessage = webLic.StatusMessage;

            if ( status == LT_Cloud_Base.License.licenseResults.VALID)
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

                // Requires DeviceDate from an earlier successful check; an empty or unparseable
                // value makes DateTime.Parse throw.
                DateTime started = DateTime.Parse(lic.DeviceDate);
                int omimousPadding = 5;

                // Counts whole days, truncated: a stamp 5 days 20 hours old counts as 5 and
                // passes, while 6 days fails and reports the stamp plus five days as the end.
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

            return status;
        }
    }
}
