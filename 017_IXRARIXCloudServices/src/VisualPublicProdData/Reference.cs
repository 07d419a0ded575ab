namespace IXRARIX.CloudServices.VisualPublicProdData {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://tempuri.org/")]
    public partial class GetProductZipFileRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string BrandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string ProductType;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string WebPageName;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string DownloadType;
        
        public GetProductZipFileRequestBody() {
        }
        
        public GetProductZipFileRequestBody(string BrandAcronym, string ProductType, string WebPageName, string DownloadType) {
            this.BrandAcronym = BrandAcronym;
            this.ProductType = ProductType;
            this.WebPageName = WebPageName;
            this.DownloadType = DownloadType;
        }
    }
}
