namespace IXRARIX.CloudServices.VisualPublicProdData {
    using System.Runtime.Serialization;
    using System;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProductLevels", Namespace="http://www.photometry-data.example/")]
    public enum ProductLevels : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        brand = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        productType = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        series = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        webpage = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        photometry = 4,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        photometryWithWhitelist = 5,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProductTypes", Namespace="http://www.photometry-data.example/")]
    public enum ProductTypes : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        luminaire = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        control = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        all = 2,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="SortOrderTypes", Namespace="http://www.photometry-data.example/")]
    public enum SortOrderTypes : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        defaultSortOrder = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        catalogASC = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        catalogDESC = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        descriptionASC = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        descriptionDESC = 4,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        distributionASC = 5,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        distributionDESC = 6,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.photometry-data.example/", ConfigurationName="VisualPublicProdData.VisualProductDataServiceSoap")]
    public interface VisualProductDataServiceSoap {
        
        // CODEGEN: Parameter 'GetBrandsRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrands", ReplyAction="*")]
        GetBrandsResponse GetBrands(GetBrandsRequest request);
        
        // CODEGEN: Parameter 'GetBrandsRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrands", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandsResponse> GetBrandsAsync(GetBrandsRequest request);
        
        // CODEGEN: Parameter 'GetBrandRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrand", ReplyAction="*")]
        GetBrandResponse GetBrand(GetBrandRequest request);
        
        // CODEGEN: Parameter 'GetBrandRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrand", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandResponse> GetBrandAsync(GetBrandRequest request);
        
        // CODEGEN: Parameter 'GetBrandWithWebpagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrandWithWebpages", ReplyAction="*")]
        GetBrandWithWebpagesResponse GetBrandWithWebpages(GetBrandWithWebpagesRequest request);
        
        // CODEGEN: Parameter 'GetBrandWithWebpagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrandWithWebpages", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> GetBrandWithWebpagesAsync(GetBrandWithWebpagesRequest request);
        
        // CODEGEN: Parameter 'GetBrandProductTypesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrandProductTypes", ReplyAction="*")]
        GetBrandProductTypesResponse GetBrandProductTypes(GetBrandProductTypesRequest request);
        
        // CODEGEN: Parameter 'GetBrandProductTypesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetBrandProductTypes", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandProductTypesResponse> GetBrandProductTypesAsync(GetBrandProductTypesRequest request);
        
        // CODEGEN: Parameter 'SearchWebpagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/SearchWebpages", ReplyAction="*")]
        SearchWebpagesResponse SearchWebpages(SearchWebpagesRequest request);
        
        // CODEGEN: Parameter 'SearchWebpagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/SearchWebpages", ReplyAction="*")]
        System.Threading.Tasks.Task<SearchWebpagesResponse> SearchWebpagesAsync(SearchWebpagesRequest request);
        
        // CODEGEN: Parameter 'GetWebpageByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetWebpageByNomenclature", ReplyAction="*")]
        GetWebpageByNomenclatureResponse GetWebpageByNomenclature(GetWebpageByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetWebpageByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetWebpageByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> GetWebpageByNomenclatureAsync(GetWebpageByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetWebpageByIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetWebpageByID", ReplyAction="*")]
        GetWebpageByIDResponse GetWebpageByID(GetWebpageByIDRequest request);
        
        // CODEGEN: Parameter 'GetWebpageByIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetWebpageByID", ReplyAction="*")]
        System.Threading.Tasks.Task<GetWebpageByIDResponse> GetWebpageByIDAsync(GetWebpageByIDRequest request);
        
        // CODEGEN: Parameter 'GetSeriesDetailsAndAttributesByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetSeriesDetailsAndAttributesByNomenclature", ReplyAction="*")]
        GetSeriesDetailsAndAttributesByNomenclatureResponse GetSeriesDetailsAndAttributesByNomenclature(GetSeriesDetailsAndAttributesByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetSeriesDetailsAndAttributesByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetSeriesDetailsAndAttributesByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> GetSeriesDetailsAndAttributesByNomenclatureAsync(GetSeriesDetailsAndAttributesByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetDocumentsByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetDocumentsByNomenclature", ReplyAction="*")]
        GetDocumentsByNomenclatureResponse GetDocumentsByNomenclature(GetDocumentsByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetDocumentsByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetDocumentsByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> GetDocumentsByNomenclatureAsync(GetDocumentsByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetOptionValuesByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetOptionValuesByNomenclature", ReplyAction="*")]
        GetOptionValuesByNomenclatureResponse GetOptionValuesByNomenclature(GetOptionValuesByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetOptionValuesByNomenclatureRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetOptionValuesByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> GetOptionValuesByNomenclatureAsync(GetOptionValuesByNomenclatureRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryListRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryList", ReplyAction="*")]
        GetPhotometryListResponse GetPhotometryList(GetPhotometryListRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryListRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryList", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryListResponse> GetPhotometryListAsync(GetPhotometryListRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryByProductGUIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryByProductGUID", ReplyAction="*")]
        GetPhotometryByProductGUIDResponse GetPhotometryByProductGUID(GetPhotometryByProductGUIDRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryByProductGUIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryByProductGUID", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> GetPhotometryByProductGUIDAsync(GetPhotometryByProductGUIDRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryByIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryByID", ReplyAction="*")]
        GetPhotometryByIDResponse GetPhotometryByID(GetPhotometryByIDRequest request);
        
        // CODEGEN: Parameter 'GetPhotometryByIDRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetPhotometryByID", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryByIDResponse> GetPhotometryByIDAsync(GetPhotometryByIDRequest request);
        
        // CODEGEN: Parameter 'GetControlsListRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetControlsList", ReplyAction="*")]
        GetControlsListResponse GetControlsList(GetControlsListRequest request);
        
        // CODEGEN: Parameter 'GetControlsListRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetControlsList", ReplyAction="*")]
        System.Threading.Tasks.Task<GetControlsListResponse> GetControlsListAsync(GetControlsListRequest request);
        
        // CODEGEN: Parameter 'GetControlRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetControl", ReplyAction="*")]
        GetControlResponse GetControl(GetControlRequest request);
        
        // CODEGEN: Parameter 'GetControlRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetControl", ReplyAction="*")]
        System.Threading.Tasks.Task<GetControlResponse> GetControlAsync(GetControlRequest request);
        
        // CODEGEN: Parameter 'GetProductZipFileRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductZipFile", ReplyAction="*")]
        GetProductZipFileResponse GetProductZipFile(GetProductZipFileRequest request);
        
        // CODEGEN: Parameter 'GetProductZipFileRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductZipFile", ReplyAction="*")]
        System.Threading.Tasks.Task<GetProductZipFileResponse> GetProductZipFileAsync(GetProductZipFileRequest request);
        
        // CODEGEN: Parameter 'GetProductImageRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductImage", ReplyAction="*")]
        GetProductImageResponse GetProductImage(GetProductImageRequest request);
        
        // CODEGEN: Parameter 'GetProductImageRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductImage", ReplyAction="*")]
        System.Threading.Tasks.Task<GetProductImageResponse> GetProductImageAsync(GetProductImageRequest request);
        
        // CODEGEN: Parameter 'GetProductImagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductImages", ReplyAction="*")]
        GetProductImagesResponse GetProductImages(GetProductImagesRequest request);
        
        // CODEGEN: Parameter 'GetProductImagesRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetProductImages", ReplyAction="*")]
        System.Threading.Tasks.Task<GetProductImagesResponse> GetProductImagesAsync(GetProductImagesRequest request);
        
        // CODEGEN: Parameter 'GetServiceRequestRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetServiceRequest", ReplyAction="*")]
        GetServiceRequestResponse GetServiceRequest(GetServiceRequestRequest request);
        
        // CODEGEN: Parameter 'GetServiceRequestRequest' requires additional schema information that cannot be captured using the parameter mode. The specific attribute is 'System.Xml.Serialization.XmlElementAttribute'.
        [System.ServiceModel.OperationContractAttribute(Action="http://www.photometry-data.example/GetServiceRequest", ReplyAction="*")]
        System.Threading.Tasks.Task<GetServiceRequestResponse> GetServiceRequestAsync(GetServiceRequestRequest request);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="docTypes", Namespace="http://www.photometry-data.example/")]
    public enum docTypes : int {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ALL = 0,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        UNKNOWN = 1,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SPEC_SHEET = 2,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_3DMOD = 3,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_2DMOD = 4,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_RSRMOD = 5,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_SKY = 6,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_DIF = 7,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_BIM = 8,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_BIMFAM = 9,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_CAD = 10,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_PHOTOMREPORT = 11,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_IXRARIX = 12,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_LDT = 13,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        performance3D = 14,
    }
}
