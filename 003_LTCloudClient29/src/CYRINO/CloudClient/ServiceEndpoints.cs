using CYRINO.CHelpers;

namespace CYRINO.CloudClient
{
    public class ServiceEndpoints
    {
        /// <summary>
        /// Single place the service address is defined.
        /// </summary>
        public static string GetServiceURL()
        {
            return "https://www.service.example/Account/Services/Service.asmx";
        }
    }
}
