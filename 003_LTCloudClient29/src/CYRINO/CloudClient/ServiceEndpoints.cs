using CYRINO.CHelpers;

namespace CYRINO.CloudClient
{
    public class ServiceEndpoints
    {
        /// <summary>
        /// Single place the service address is defined: the host's appSettings key
        /// LicenseServiceURL, else the fixed address.
        /// </summary>
        public static string GetServiceURL()
        {
            // Read from the config file itself: under Mono a SOAP client replaces the config system
            // that ConfigurationManager.AppSettings goes through in an AppDomain of its own.
            var setting = System.Configuration.ConfigurationManager.OpenExeConfiguration(System.Configuration.ConfigurationUserLevel.None).AppSettings.Settings["LicenseServiceURL"];
            return setting?.Value ?? "https://www.service.example/Account/Services/Service.asmx";
        }
    }
}
