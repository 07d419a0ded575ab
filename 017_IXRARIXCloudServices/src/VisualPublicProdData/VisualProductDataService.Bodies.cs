namespace IXRARIX.CloudServices.VisualPublicProdData {
    using System.Runtime.Serialization;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://tempuri.org/")]
    public class GetBrandWithSeriesRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public ArrayOfAttributetItem attributes;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string searchText;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int maxResultCount;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string appKey;
        
        public GetBrandWithSeriesRequestBody() {
        }
        
        public GetBrandWithSeriesRequestBody(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            this.brandAcronym = brandAcronym;
            this.attributes = attributes;
            this.searchText = searchText;
            this.maxResultCount = maxResultCount;
            this.appKey = appKey;
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://tempuri.org/")]
    public class SearchWebpagesRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public ArrayOfAttributetItem attributes;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string searchText;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int maxResultCount;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=4)]
        public string appKey;
        
        public SearchWebpagesRequestBody() {
        }
        
        public SearchWebpagesRequestBody(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            this.brandAcronym = brandAcronym;
            this.attributes = attributes;
            this.searchText = searchText;
            this.maxResultCount = maxResultCount;
            this.appKey = appKey;
        }
    }
}
