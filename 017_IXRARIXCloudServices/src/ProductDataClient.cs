/*
 * Wraps the public product-data SOAP service. A single client is built lazily on first use,
 * pointed at a URL from app settings, configured for HTTPS or for NTLM over HTTP, and reused for
 * every call. The lookup methods pass straight through to it and add APPKEY as the key argument;
 * their exceptions reach the caller, except in HasCloudConnection and the two Start methods. Those
 * async methods report results through the OptionValuesChanged and WebpageChanged events and raise
 * them with null on failure. The data-mode properties only record which source is wanted; no
 * service call here changes because of them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;
using System.Net.NetworkInformation;

using IXRARIX.CloudServices.VisualPublicProdData;


namespace IXRARIX.CloudServices
{
    public class ProductDataClient
    {
        /// <summary>
        /// Sent as the key argument of every service call; GetPhotometryFileByID folds it into a
        /// combined string instead.
        /// </summary>
        public string APPKEY = "YOUR-APP-KEY";

        public delegate void OptionValuesChangedHandler(List<optionValueGroup> e);
        public delegate void WebpageChangedHandler(seriesDetails e);

        public enum dataModes { cloud, local, Production, pmVisualData, lightingLibraryMode };
        public dataModes CurrentDataMode { get; set; }
        public dataModes DefaultDataMode { get; set; }
        public bool IsCloudConnected { get; set; }
        /// <summary>
        /// True only in cloud mode; every other mode counts as not cloud.
        /// </summary>
        public bool UseCloudData { get { return CurrentDataMode == dataModes.cloud; } }

        /// <summary>
        /// Any mode other than cloud, e.g. Production, is stored as local in both properties.
        /// </summary>
        public void SetDataMode(dataModes mode)
        {
            if (mode == dataModes.cloud)
            {
                CurrentDataMode = dataModes.cloud;
                DefaultDataMode = dataModes.cloud;
            }
            else
            {
                CurrentDataMode = dataModes.local;
                DefaultDataMode = dataModes.local;
            }
        }

        private VisualProductDataServiceSoapClient _client = null;

        /// <summary>
        /// Only the default is set. CurrentDataMode starts at the enum's first value, cloud, so
        /// UseCloudData is true until a mode is chosen.
        /// </summary>
        public ProductDataClient(dataModes defMode)
        {
            DefaultDataMode = defMode;
        }


        /// <summary>
        /// Built and configured on the first read, after which the same instance is returned; later
        /// changes to the URL setting do not reach it.
        /// </summary>
        public VisualProductDataServiceSoapClient wsClient
        {
            get
            {
                if (_client == null)
                {
                    // Replaces the process-wide default proxy for every WebRequest, not just for
                    // this client.
                    System.Net.WebRequest.DefaultWebProxy = new System.Net.WebProxy();
                    // The binding's message and buffer limits below are raised to Int32.MaxValue
                    // and its four timeouts set to 25 minutes, so large responses are not rejected
                    // by the default limits.
                    _client = new VisualProductDataServiceSoapClient(new System.ServiceModel.BasicHttpBinding(), new EndpointAddress(WebServiceURL));
                   
                    ((BasicHttpBinding)_client.Endpoint.Binding).MaxReceivedMessageSize = Int32.MaxValue;
                    ((BasicHttpBinding)_client.Endpoint.Binding).MaxBufferSize = Int32.MaxValue;
                    ((BasicHttpBinding)_client.Endpoint.Binding).MaxBufferPoolSize = Int32.MaxValue;
                    ((BasicHttpBinding)_client.Endpoint.Binding).OpenTimeout = new TimeSpan(0, 25, 0);
                    ((BasicHttpBinding)_client.Endpoint.Binding).SendTimeout = new TimeSpan(0, 25, 0);
                    ((BasicHttpBinding)_client.Endpoint.Binding).ReceiveTimeout = new TimeSpan(0, 25, 0);
                    ((BasicHttpBinding)_client.Endpoint.Binding).CloseTimeout = new TimeSpan(0, 25, 0);
                    ((BasicHttpBinding)_client.Endpoint.Binding).TransferMode = TransferMode.Buffered;
                    ((BasicHttpBinding)_client.Endpoint.Binding).AllowCookies = false;
                    ((BasicHttpBinding)_client.Endpoint.Binding).HostNameComparisonMode = HostNameComparisonMode.StrongWildcard;
                    ((BasicHttpBinding)_client.Endpoint.Binding).BypassProxyOnLocal = true;
                    ((BasicHttpBinding)_client.Endpoint.Binding).UseDefaultWebProxy = true;

                    // Matches "https" anywhere in the URL. With the default WebServiceURL, the
                    // Transport branch is taken.
                    bool isSSL = WebServiceURL.ToLower().Contains("https");
                    // HTTPS runs with no client or proxy credentials. Plain HTTP uses
                    // TransportCredentialOnly, which sends the current Windows user's NTLM
                    // credentials over an unencrypted channel.
                    if (isSSL)
                    {
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Mode = BasicHttpSecurityMode.Transport;
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Transport.ClientCredentialType = HttpClientCredentialType.None;
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Transport.ProxyCredentialType = HttpProxyCredentialType.None;
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Transport.Realm = "";

                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.Certificate;
                    }
                    else
                    {
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Mode = BasicHttpSecurityMode.TransportCredentialOnly;
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Transport.ClientCredentialType = HttpClientCredentialType.Ntlm;
                        _client.ClientCredentials.UserName.UserName = Environment.UserName; // Mono's channel asks a user name for Ntlm; Windows ignores it here
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Message.ClientCredentialType = BasicHttpMessageCredentialType.UserName;
                        ((BasicHttpBinding)_client.Endpoint.Binding).Security.Message.AlgorithmSuite = System.ServiceModel.Security.SecurityAlgorithmSuite.Default;
                    }

                    // Added Security for Https in C# code
                    System.Net.ServicePointManager.Expect100Continue = true;
                    // Both settings are process-wide and are applied only when this client is
                    // first built; the assignment enables TLS 1.2 alone rather than adding it to
                    // the protocols already enabled.
                    System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12;
                }

                return _client;

            }

        }


        /// <summary>
        /// Read from config on every access, falling back to the built-in address when the
        /// ProductDataServiceURL key is absent.
        /// </summary>
        public string WebServiceURL { get { return System.Configuration.ConfigurationManager.AppSettings["ProductDataServiceURL"] ?? "https://www.lighting-cloud.example/services/VisualPublicProductData.asmx"; } }

        /// <summary>
        /// Any exception is swallowed and leaves the empty list in place, so the answer is false; a
        /// reply with only one brand also counts as no connection.
        /// </summary>
        public bool HasCloudConnection()
        {
            ArrayOfBrandItem brands = new ArrayOfBrandItem() ;
            try
            {
                brands = wsClient.GetBrands(APPKEY);
            }
            catch (Exception)
            {
            }
            if (brands != null && brands.Count > 1)
                return true;
            else return false;
        }


        public ArrayOfBrandItem GetBrands()
        {
            ArrayOfBrandItem brands = new ArrayOfBrandItem();

                // There is no try here: a failed call throws to the caller, and the empty list
                // created above is never returned.
                brands = wsClient.GetBrands(APPKEY);
 
            return brands;
        }

        public brandWithWebpages GetBrandWithWebpages(string brandAcronym)
        {
            return wsClient.GetBrandWithWebpages(brandAcronym,"","",APPKEY);
        }

        public ArrayOfImageItem GetProductImages(string brandAcronym)
        {
            return wsClient.GetProductImages(brandAcronym, null, 96, APPKEY);
        }


        public photometryFile GetPhotometryFileByID(int photomID, string brandAcronym, string path)
        {
            // The three parts are joined with underscores into one key argument; e.g. brand AB and
            // path lum give AB_lum_ followed by APPKEY.
            return wsClient.GetPhotometryByID(photomID, brandAcronym + "_" + path + "_" + APPKEY);
        }

        public photometryFile GetPhotometryFileByGUID(string GUID)
        {
            return wsClient.GetPhotometryByProductGUID(GUID, APPKEY);

        }


        public event OptionValuesChangedHandler OptionValuesChanged;


        public async void StartOptionValueLookup(string brandAcronym, string nomenclature)
        {
            // An empty brand, or one starting with VL_, returns without raising
            // OptionValuesChanged at all.
            if (String.IsNullOrEmpty(brandAcronym) || brandAcronym.StartsWith("VL_")) return;

            try
            {
                // The await resumes on the caller's synchronization context when one exists, so
                // the event is raised there, e.g. on the UI thread.
                GetOptionValuesByNomenclatureResponse x = await wsClient.GetOptionValuesByNomenclatureAsync(brandAcronym, nomenclature, ProductLevels.photometryWithWhitelist, APPKEY);
                List<optionValueGroup> values = x.Body.GetOptionValuesByNomenclatureResult;
                OptionValuesChanged(values);
            }
            catch (Exception)
            {
                // Handlers receive null on any failure, including a service fault or a missing
                // response body.
                OptionValuesChanged(null);
            }

        }


        public event WebpageChangedHandler WebpageChanged;


        /// <summary>
        /// Unlike the option lookup, this has no filter for empty or VL_ brands; WebpageChanged
        /// receives the details, or null on failure.
        /// </summary>
        public async void StartWebpagePreview(string brandAcronym, string nomenclature)
        {
            try
            {
                GetSeriesDetailsAndAttributesByNomenclatureResponse x = await wsClient.GetSeriesDetailsAndAttributesByNomenclatureAsync(brandAcronym, nomenclature, APPKEY);

                seriesDetails seriesD = x.Body.GetSeriesDetailsAndAttributesByNomenclatureResult;
                WebpageChanged(seriesD);
            }
            catch (Exception)
            {
                WebpageChanged(null);
            }
        }


        private bool HasConnection()
        {
            bool retVal = false;
            Ping ping = new Ping();
            PingReply reply = ping.Send("www.google.com");


            if (reply.Status == IPStatus.Success) retVal = true;
            return retVal;
        }

       

    }

}
