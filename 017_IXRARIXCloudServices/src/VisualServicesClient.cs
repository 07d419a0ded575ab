/*
 * Factory for the account-service SOAP client that ApplicationState uses. Each read of vsClient
 * builds and configures a brand-new client, with no caching, against the URL from the
 * VisualServicesURL setting or the built-in address. The binding limits and 25-minute timeouts
 * match the product-data client. The same https substring test chooses between Transport security
 * and NTLM over TransportCredentialOnly.
 */
using System;
using System.Linq;
using System.ServiceModel;

using IXRARIX.CloudServices.VisualServices;


namespace IXRARIX.CloudServices
{
    public class VisualServicesClient
    {
        public static ServiceSoapClient vsClient
        {
            get
            {
                // A fresh client on every read: two reads return two separate client objects, each
                // with its own binding settings.
                ServiceSoapClient newClient = new ServiceSoapClient(new System.ServiceModel.BasicHttpBinding(), new EndpointAddress(WebServiceURL));
                ((BasicHttpBinding)newClient.Endpoint.Binding).MaxReceivedMessageSize = Int32.MaxValue;
                ((BasicHttpBinding)newClient.Endpoint.Binding).MaxBufferSize = Int32.MaxValue;
                ((BasicHttpBinding)newClient.Endpoint.Binding).MaxBufferPoolSize = Int32.MaxValue;
                ((BasicHttpBinding)newClient.Endpoint.Binding).OpenTimeout = new TimeSpan(0, 25, 0);
                ((BasicHttpBinding)newClient.Endpoint.Binding).SendTimeout = new TimeSpan(0, 25, 0);
                ((BasicHttpBinding)newClient.Endpoint.Binding).ReceiveTimeout = new TimeSpan(0, 25, 0);
                ((BasicHttpBinding)newClient.Endpoint.Binding).CloseTimeout = new TimeSpan(0, 25, 0);
                ((BasicHttpBinding)newClient.Endpoint.Binding).TransferMode = TransferMode.Buffered;
                ((BasicHttpBinding)newClient.Endpoint.Binding).AllowCookies = false;
                ((BasicHttpBinding)newClient.Endpoint.Binding).HostNameComparisonMode = HostNameComparisonMode.StrongWildcard;
                ((BasicHttpBinding)newClient.Endpoint.Binding).BypassProxyOnLocal = true;
                ((BasicHttpBinding)newClient.Endpoint.Binding).UseDefaultWebProxy = true;
                bool isSSL = WebServiceURL.ToLower().Contains("https");
                // In the HTTPS branch the transport client credential type is not set, so the
                // binding's default applies. No ServicePointManager settings are made here, so the
                // process-wide ones in effect at call time govern TLS.
                if (isSSL)
                {
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Mode = BasicHttpSecurityMode.Transport;
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None;
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Transport.Realm = "";
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.Certificate;
                    
                }
                else
                {
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Mode = BasicHttpSecurityMode.TransportCredentialOnly;
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName;
                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Message.AlgorithmSuite = System.ServiceModel.Security.SecurityAlgorithmSuite.Default;

                    ((BasicHttpBinding)newClient.Endpoint.Binding).Security.Transport.ClientCredentialType = HttpClientCredentialType.Ntlm;
                    newClient.ClientCredentials.UserName.UserName = Environment.UserName; // Mono's channel asks a user name for Ntlm; Windows ignores it here
                }

                return newClient;
            }
        }

        /// <summary>
        /// Read on every access, falling back to the built-in address when the VisualServicesURL
        /// key is missing.
        /// </summary>
        public static string WebServiceURL { get { return System.Configuration.ConfigurationManager.AppSettings["VisualServicesURL"] ?? "https://www.lighting-cloud.example/account/services/service.asmx"; } }
    }


}
