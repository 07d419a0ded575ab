// Stand-in for the cloud SOAP servers: hosts the product-data and account services with WCF's
// ServiceHost (basicHttpBinding, SOAP 1.1) on 127.0.0.1 and records what clients send.
using System;
using System.Collections.Generic;
using System.IO;
using System.ServiceModel;

namespace CloudServer
{
    public class CloudHost : IDisposable
    {
        public readonly string DataFolder, RecordsFolder;
        /// <summary>Received items as "kind: text" lines (session, session end, error, log, project, upload, ...).</summary>
        public readonly List<string> Records = new List<string>();
        public string ProductDataURL { get; private set; }
        public string VisualServicesURL { get; private set; }
        private readonly List<ServiceHost> hosts = new List<ServiceHost>();

        public CloudHost(string dataFolder, string recordsFolder)
        {
            DataFolder = dataFolder;
            RecordsFolder = recordsFolder;
        }

        public void Start(int port)
        {
            ProductDataURL = "http://127.0.0.1:" + port + "/services/VisualPublicProductData.asmx";
            VisualServicesURL = "http://127.0.0.1:" + port + "/account/services/service.asmx";
            Open(new ProductDataService(this), typeof(IXRARIX.CloudServices.VisualPublicProdData.VisualProductDataServiceSoap), ProductDataURL);
            Open(new AccountService(this), typeof(IXRARIX.CloudServices.VisualServices.ServiceSoap), VisualServicesURL);
        }

        private void Open(object service, Type contract, string url)
        {
            var binding = new BasicHttpBinding { MaxReceivedMessageSize = int.MaxValue, MaxBufferSize = int.MaxValue };
            var host = new ServiceHost(service, new Uri(url));
            host.AddServiceEndpoint(contract, binding, "");
            host.Open();
            hosts.Add(host);
        }

        public void Record(string kind, string text)
        {
            string line = kind + ": " + text;
            lock (Records) Records.Add(line);
            Console.WriteLine(line);
            Directory.CreateDirectory(RecordsFolder);
            lock (hosts) File.AppendAllText(Path.Combine(RecordsFolder, "received.log"), DateTime.Now.ToString("s") + " " + line + Environment.NewLine);
        }

        public void Dispose()
        {
            foreach (var h in hosts) { try { h.Close(); } catch (Exception) { h.Abort(); } }
            hosts.Clear();
        }
    }
}
