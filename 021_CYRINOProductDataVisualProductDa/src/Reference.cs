namespace CYRINO.ProductData.VisualProductDataService {
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://tempuri.org/")]
    public partial class GetPhotometryListRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public int seriesID;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public ArrayOfOptionValue optionValues;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string searchText;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int maxResultCount;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string appKey;
        
        public GetPhotometryListRequestBody() {
        }
        
        public GetPhotometryListRequestBody(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, string appKey) {
            this.seriesID = seriesID;
            this.optionValues = optionValues;
            this.searchText = searchText;
            this.maxResultCount = maxResultCount;
            this.appKey = appKey;
        }
    }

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
