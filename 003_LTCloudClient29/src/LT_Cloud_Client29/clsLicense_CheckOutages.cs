/*
 * Turns failed server answers into COULD_NOT_CONNECT when the status message matches known
 * connection or server failure text. Callers then fall back to their offline grace period instead
 * of rejecting the license. Tests run in order and the first match decides, and some branches
 * rewrite the message through the reference parameter. Anything unmatched keeps the license's own
 * result.
 */
using System;

namespace LT_Cloud_Client29
{
    class clsLicense_CheckOutages
    {
        /// <summary>
        /// StatusMessage must not be null, since every test calls a string method on it.
        /// </summary>
        public static LT_Cloud_Base.License.licenseResults CheckForOutage(ref LT_Cloud_Base.License lic)
        {
            if (lic.StatusMessage.StartsWith("License error :") ||
                lic.StatusMessage.StartsWith("Activation error :"))
            {
                return LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT;
            }
            else if (lic.StatusMessage.Contains("SoapException"))
            {
                // Answer from: http://stackoverflow.com/questions/618674/getting-innermost-exception

                string message = lic.StatusMessage;

                // Keeps the text after this marker up to the first newline: a message containing
                // "System.FormatException: Bad data" followed by a newline becomes "Could not
                // connect to the license server. Bad data". This branch returns lic.Result
                // unchanged.
                string findMe = "System.FormatException:";
                if (message.Contains(findMe))
                {
                    int index = message.IndexOf(findMe);
                    if (index > 0)
                    {
                        message = message.Substring(index, message.Length - index).Replace(findMe, "");
                    }

                    index = message.IndexOf("\n");
                    if (index > 0)
                    {
                        message = message.Substring(0, index);
                    }

                    lic.StatusMessage = "Could not connect to the license server." + message;
                }
            }
            else if (lic.StatusMessage.Contains("The remote name could not be resolved"))
            {
                lic.StatusMessage = lic.StatusMessage.Replace("'", "");
                if (!lic.StatusMessage.EndsWith("."))
                {
                    lic.StatusMessage = lic.StatusMessage + ".";
                }

                return LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT;
            }
            else if (lic.StatusMessage.ToLower().Contains("server error"))
            {
                return LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT;
            }
            else if (lic.StatusMessage.ToLower().Contains("ltreadwrite") ||
                     lic.StatusMessage.ToLower().Contains("inetvisual"))
            {
                // check for msg that contains LTReadWrite
                // This was run into where the license messages had O:process got Piped Message... in LTReadWite, etc with internal errors
                return LT_Cloud_Base.License.licenseResults.COULD_NOT_CONNECT;
            }

            return lic.Result;
        }
    }
}
