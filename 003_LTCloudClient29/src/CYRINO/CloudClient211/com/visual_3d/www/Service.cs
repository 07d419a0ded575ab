using System.ComponentModel;
using System.Web.Services;
using System.Web.Services.Protocols;

namespace CYRINO.CloudClient211.com.visual_3d.www
{
    /// <summary>
    /// SOAP 1.1 client of the licence service; its one operation takes a command name and the
    /// encrypted parameters and answers with text (encrypted XML for most commands).
    /// </summary>
    [WebServiceBinding(Name = "ServiceSoap", Namespace = "http://tempuri.org/")]
    [DesignerCategory("code")]
    public class Service : SoapHttpClientProtocol
    {
        [SoapDocumentMethod("http://tempuri.org/GetEncContent", RequestNamespace = "http://tempuri.org/", ResponseNamespace = "http://tempuri.org/",
            Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
        public string GetEncContent(string cmd, string encParams)
        {
            return (string)Invoke("GetEncContent", new object[] { cmd, encParams })[0];
        }
    }
}
