namespace CYRINO.ProductData.VisualProductDataService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="VisualProductDataService.VisualProductDataServiceSoap")]
    public interface VisualProductDataServiceSoap {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrands", ReplyAction="*")]
        GetBrandsResponse GetBrands(GetBrandsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrands", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandsResponse> GetBrandsAsync(GetBrandsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrand", ReplyAction="*")]
        GetBrandResponse GetBrand(GetBrandRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrand", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandResponse> GetBrandAsync(GetBrandRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrandWithSeries", ReplyAction="*")]
        GetBrandWithSeriesResponse GetBrandWithSeries(GetBrandWithSeriesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrandWithSeries", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandWithSeriesResponse> GetBrandWithSeriesAsync(GetBrandWithSeriesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrandWithWebpages", ReplyAction="*")]
        GetBrandWithWebpagesResponse GetBrandWithWebpages(GetBrandWithWebpagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetBrandWithWebpages", ReplyAction="*")]
        System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> GetBrandWithWebpagesAsync(GetBrandWithWebpagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchWebpages", ReplyAction="*")]
        SearchWebpagesResponse SearchWebpages(SearchWebpagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SearchWebpages", ReplyAction="*")]
        System.Threading.Tasks.Task<SearchWebpagesResponse> SearchWebpagesAsync(SearchWebpagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetWebpageByNomenclature", ReplyAction="*")]
        GetWebpageByNomenclatureResponse GetWebpageByNomenclature(GetWebpageByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetWebpageByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> GetWebpageByNomenclatureAsync(GetWebpageByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSeriesDetailsAndAttributesByNomenclature", ReplyAction="*")]
        GetSeriesDetailsAndAttributesByNomenclatureResponse GetSeriesDetailsAndAttributesByNomenclature(GetSeriesDetailsAndAttributesByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetSeriesDetailsAndAttributesByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> GetSeriesDetailsAndAttributesByNomenclatureAsync(GetSeriesDetailsAndAttributesByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDocumentsByNomenclature", ReplyAction="*")]
        GetDocumentsByNomenclatureResponse GetDocumentsByNomenclature(GetDocumentsByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDocumentsByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> GetDocumentsByNomenclatureAsync(GetDocumentsByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetOptionValuesByNomenclature", ReplyAction="*")]
        GetOptionValuesByNomenclatureResponse GetOptionValuesByNomenclature(GetOptionValuesByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetOptionValuesByNomenclature", ReplyAction="*")]
        System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> GetOptionValuesByNomenclatureAsync(GetOptionValuesByNomenclatureRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryList", ReplyAction="*")]
        GetPhotometryListResponse GetPhotometryList(GetPhotometryListRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryList", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryListResponse> GetPhotometryListAsync(GetPhotometryListRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryByProductGUID", ReplyAction="*")]
        GetPhotometryByProductGUIDResponse GetPhotometryByProductGUID(GetPhotometryByProductGUIDRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryByProductGUID", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> GetPhotometryByProductGUIDAsync(GetPhotometryByProductGUIDRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryByID", ReplyAction="*")]
        GetPhotometryByIDResponse GetPhotometryByID(GetPhotometryByIDRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetPhotometryByID", ReplyAction="*")]
        System.Threading.Tasks.Task<GetPhotometryByIDResponse> GetPhotometryByIDAsync(GetPhotometryByIDRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProductZipFile", ReplyAction="*")]
        GetProductZipFileResponse GetProductZipFile(GetProductZipFileRequest request);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetProductZipFile", ReplyAction="*")]
        System.Threading.Tasks.Task<GetProductZipFileResponse> GetProductZipFileAsync(GetProductZipFileRequest request);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Namespace="http://tempuri.org/", Name="docTypes")]
    public enum docTypes {
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        ALL,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        UNKNOWN,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        SPEC_SHEET,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_3DMOD,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_2DMOD,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_RSRMOD,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_SKY,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_DIF,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_BIM,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_BIMFAM,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_CAD,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_PHOTOMREPORT,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_IXRARIX,
        
        [System.Runtime.Serialization.EnumMemberAttribute()]
        DOCTYPE_LDT,
    }
}
