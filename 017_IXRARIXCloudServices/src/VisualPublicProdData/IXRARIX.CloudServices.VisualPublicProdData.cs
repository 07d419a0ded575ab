namespace IXRARIX.CloudServices.VisualPublicProdData {
    using System.Runtime.Serialization;

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetWebpageByIDRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public int webpageID;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string appKey;
        
        public GetWebpageByIDRequestBody() {
        }
        
        public GetWebpageByIDRequestBody(string brandAcronym, int webpageID, string appKey) {
            this.brandAcronym = brandAcronym;
            this.webpageID = webpageID;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetSeriesDetailsAndAttributesByNomenclatureRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string nomenclature;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string appKey;
        
        public GetSeriesDetailsAndAttributesByNomenclatureRequestBody() {
        }
        
        public GetSeriesDetailsAndAttributesByNomenclatureRequestBody(string brandAcronym, string nomenclature, string appKey) {
            this.brandAcronym = brandAcronym;
            this.nomenclature = nomenclature;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetDocumentsByNomenclatureRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string nomenclature;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public IXRARIX.CloudServices.VisualPublicProdData.docTypes documentType;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string appKey;
        
        public GetDocumentsByNomenclatureRequestBody() {
        }
        
        public GetDocumentsByNomenclatureRequestBody(string brandAcronym, string nomenclature, IXRARIX.CloudServices.VisualPublicProdData.docTypes documentType, string appKey) {
            this.brandAcronym = brandAcronym;
            this.nomenclature = nomenclature;
            this.documentType = documentType;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetOptionValuesByNomenclatureRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string nomenclature;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=2)]
        public IXRARIX.CloudServices.VisualPublicProdData.ProductLevels productLevel;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=3)]
        public string appKey;
        
        public GetOptionValuesByNomenclatureRequestBody() {
        }
        
        public GetOptionValuesByNomenclatureRequestBody(string brandAcronym, string nomenclature, IXRARIX.CloudServices.VisualPublicProdData.ProductLevels productLevel, string appKey) {
            this.brandAcronym = brandAcronym;
            this.nomenclature = nomenclature;
            this.productLevel = productLevel;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetPhotometryListRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public int seriesID;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public IXRARIX.CloudServices.VisualPublicProdData.ArrayOfOptionValue optionValues;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string searchText;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int maxResultCount;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes sortOrder;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string appKey;
        
        public GetPhotometryListRequestBody() {
        }
        
        public GetPhotometryListRequestBody(int seriesID, IXRARIX.CloudServices.VisualPublicProdData.ArrayOfOptionValue optionValues, string searchText, int maxResultCount, IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes sortOrder, string appKey) {
            this.seriesID = seriesID;
            this.optionValues = optionValues;
            this.searchText = searchText;
            this.maxResultCount = maxResultCount;
            this.sortOrder = sortOrder;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetPhotometryByProductGUIDRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=0)]
        public string GUID;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public string appKey;
        
        public GetPhotometryByProductGUIDRequestBody() {
        }
        
        public GetPhotometryByProductGUIDRequestBody(string GUID, string appKey) {
            this.GUID = GUID;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetControlsListRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public int seriesID;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=1)]
        public IXRARIX.CloudServices.VisualPublicProdData.ArrayOfOptionValue optionValues;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string searchText;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=3)]
        public int maxResultCount;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=4)]
        public IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes sortOrder;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=5)]
        public string appKey;
        
        public GetControlsListRequestBody() {
        }
        
        public GetControlsListRequestBody(int seriesID, IXRARIX.CloudServices.VisualPublicProdData.ArrayOfOptionValue optionValues, string searchText, int maxResultCount, IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes sortOrder, string appKey) {
            this.seriesID = seriesID;
            this.optionValues = optionValues;
            this.searchText = searchText;
            this.maxResultCount = maxResultCount;
            this.sortOrder = sortOrder;
            this.appKey = appKey;
        }
    }

    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://www.lighting-data.example/")]
    public class GetControlRequestBody {
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=0)]
        public int controlID;
        
        [System.Runtime.Serialization.DataMemberAttribute(Order=1)]
        public bool IncludeFileAttributes;
        
        [System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue=false, Order=2)]
        public string appKey;
        
        public GetControlRequestBody() {
        }
        
        public GetControlRequestBody(int controlID, bool IncludeFileAttributes, string appKey) {
            this.controlID = controlID;
            this.IncludeFileAttributes = IncludeFileAttributes;
            this.appKey = appKey;
        }
    }
}
