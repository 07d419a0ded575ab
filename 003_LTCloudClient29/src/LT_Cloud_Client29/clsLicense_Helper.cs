/*
 * Static and instance helpers for the license validators: the service address, whole-day
 * differences, machine identity values, checks of a stored license against the clock and the
 * hardware, XML escaping, and ping-based reachability tests. Exceptions from network queries and
 * pings are caught and turned into fallbacks such as false, an empty string or "notavailable".
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Net.NetworkInformation;
using System.Net;
using LT_Cloud_Base;

namespace LT_Cloud_Client29
{
    class clsLicense_Helper
    {
        public static string GetServiceURL()
        {
            string url = "http://www.license-host.example/Account/Services/Auth.aspx";

            return url;
        }

        /// <summary>
        /// TimeSpan.Days truncates toward zero and is negative when the second date is earlier: 1.9
        /// days gives 1, and minus 1.9 days gives -1.
        /// </summary>
        public int DateDiffInDays(DateTime firstDate, DateTime secondDate)
        {
            TimeSpan ts = secondDate - firstDate;
            int days = ts.Days;
            return days;
        }

        /// <summary>
        /// Returns the Id of the first interface that is up, not its physical address, or
        /// "notavailable" when none is up or enumeration fails.
        /// </summary>
        public static string GetMACAddress()
        {
          
            string result = "notavailable";
            try
            {
                NetworkInterface[] nics = NetworkInterface.GetAllNetworkInterfaces();
                foreach (NetworkInterface nic in nics)
                {
                    if (nic.OperationalStatus == OperationalStatus.Up)
                    {
                        result = nic.Id;
                        break;
                    }
                }
            }
            catch (Exception) { }

            return result;
        }

        public static string GetMachineName()
        {
            return System.Environment.MachineName;
        }

        public static string GetUserName()
        {
            return System.Environment.UserName;
        }        

        public static string GetIPAddress()
        {
            try
            {
                // Takes the last resolved address; a string shorter than seven characters falls
                // back to the first address, and any failure gives an empty string.
                IPAddress[] addresses = Dns.GetHostEntry(Dns.GetHostName()).AddressList;
                string ipAddress = addresses[addresses.Length-1].ToString().Trim();

                if( ipAddress.Length < 7)
                {
                    ipAddress = addresses[0].ToString();
                }

                return ipAddress;
            }
            catch (Exception) { return "";}
            
        }

        /// <summary>
        /// True only when the stored DeviceDate parses and lies after the current time; an
        /// unparseable date counts as untampered.
        /// </summary>
        public bool IsSystemClockTampered(License lic)
        {
            bool result = false;
            DateTime now = DateTime.Now;

            try
            {
                if (DateTime.Parse(lic.DeviceDate) > now)
                {
                    result = true;
                }
            }
            catch (Exception) { }

            return result;
        }

        public bool IsHardwareOK(License lic)
        {
            bool result = false;
            string computerName = System.Windows.Forms.SystemInformation.ComputerName;

            // Either the computer name or the interface Id may match, so a change to only one of
            // them still passes.
            if (lic.DeviceName == computerName || lic.DeviceMAC == GetMACAddress() )
            {
                result = true;
            }

            return result;
        }

        public string NormalizeTextForXML(string text)
        {
            // Ampersand really hoses xml, so we just deal with it.
            text = text.Replace("&", "&amp;");
            // Ampersands are escaped before these replacements, so the entities added here are not
            // escaped again: a<b&c becomes a&lt;b&amp;c.
            text = text.Replace(">", "&gt;");
            text = text.Replace("<", "&lt;");

            return text;
        }

        public static bool PingNetwork()
        {
            return Ping("http://www.google.com");
        }

        public static bool PingBrimeRen()
        {
            return Ping("http://www.license-host.example");
        }

        /// <summary>
        /// Sends a 32-byte payload with a 60 ms timeout; any exception counts as unreachable.
        /// </summary>
        public static bool PingNetwork(string hostNameOrAddress)
        {
            bool pingable = false;

            using (Ping pinger = new Ping())
            {

                string data = "aaaaaaaaaaaaaaaaaaaaaaaaaaaaaaaa";
                byte[] buffer = System.Text.Encoding.ASCII.GetBytes(data);
                int timeout = 60;
                try
                {
                    pingable = pinger.Send(hostNameOrAddress, timeout, buffer).Status == IPStatus.Success;
                }
                catch (Exception)
                {
                    pingable = false;
                }
            }


            return pingable;
        }

        public static bool Ping(string hostNameOrAddress)
        {
            // The argument must be an absolute URI, since it is parsed before the try; only its
            // host is pinged, with a three-second timeout.
            Uri _oUri = new Uri(hostNameOrAddress);
            string hostName = string.Format("{0}", _oUri.Host);
            bool ok = false;
            Ping pinger = new Ping();
            try
            {
                PingReply reply = pinger.Send(hostName, 3000); // Timeout = 3 sec.
                if (reply.Status == IPStatus.Success)
                {
                    return true;
                }
            }
            catch
            {

            }

            return ok;
        }
    }
}
