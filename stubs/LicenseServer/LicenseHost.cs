// Stand-in for the licence server: serves the one SOAP operation GetEncContent(cmd, encParams) with WCF
// (basicHttpBinding, SOAP 1.1) on 127.0.0.1 and refuses every request: no login, no licence, no hand-back,
// no newer version. Replies are encrypted the way the client reads them (027's BaseEncrytion).
using System;
using System.ServiceModel;
using IXRARIX.BaseDesigner;
using LT_Cloud_Base;

namespace LicenseServer
{
    [ServiceContract(Name = "ServiceSoap", Namespace = "http://tempuri.org/")]
    public interface IService
    {
        [OperationContract(Action = "http://tempuri.org/GetEncContent")]
        string GetEncContent(string cmd, string encParams);
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class RefusingService : IService
    {
        public const string LoginRefused = "Login refused: no account was found for these details.";
        public const string LicenseRefused = "No licence is available for this product on this account.";

        public string GetEncContent(string cmd, string encParams)
        {
            var enc = new BaseEncrytion();
            Console.WriteLine(DateTime.Now.ToString("s") + " " + cmd + ": refused");
            switch (cmd)
            {
                case "login":
                    return enc.ToEncryptedString(new License { Result = License.licenseResults.LicenseNotFound, StatusMessage = LoginRefused }.ToXML());
                case "getlicense":
                    return enc.ToEncryptedString(new License { Result = License.licenseResults.LicenseNotFound, StatusMessage = LicenseRefused }.ToXML());
                case "getuser":
                    return enc.ToEncryptedString("<licenses><result>Error</result><statusmessage>" + LoginRefused + "</statusmessage></licenses>");
                case "latestversion":
                    return "";
                default:
                    return "false";
            }
        }
    }

    public class LicenseHost : IDisposable
    {
        private ServiceHost host;
        public string URL { get; private set; }

        public void Start(int port)
        {
            URL = "http://127.0.0.1:" + port + "/Account/Services/Service.asmx";
            host = new ServiceHost(new RefusingService(), new Uri(URL));
            host.AddServiceEndpoint(typeof(IService), new BasicHttpBinding(), "");
            host.Open();
        }

        public void Dispose()
        {
            try { host?.Close(); } catch (Exception) { host.Abort(); }
        }
    }
}
