namespace CYRINO.ProductData.VisualProductDataService {
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class VisualProductDataServiceSoapClient : System.ServiceModel.ClientBase<VisualProductDataServiceSoap>, VisualProductDataServiceSoap {
        
        /// <remarks/>
        public VisualProductDataServiceSoapClient() {
        }
        
        /// <remarks/>
        public VisualProductDataServiceSoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <remarks/>
        public VisualProductDataServiceSoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public VisualProductDataServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public VisualProductDataServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetBrandsResponse VisualProductDataServiceSoap.GetBrands(GetBrandsRequest request) {
            return base.Channel.GetBrands(request);
        }
        
        /// <remarks/>
        public ArrayOfBrandItem GetBrands(string appKey) {
            GetBrandsRequest inValue = new GetBrandsRequest();
            inValue.Body = new GetBrandsRequestBody();
            inValue.Body.appKey = appKey;
            GetBrandsResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrands(inValue);
            return retVal.Body.GetBrandsResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetBrandsResponse> VisualProductDataServiceSoap.GetBrandsAsync(GetBrandsRequest request) {
            return base.Channel.GetBrandsAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetBrandsResponse> GetBrandsAsync(string appKey) {
            GetBrandsRequest inValue = new GetBrandsRequest();
            inValue.Body = new GetBrandsRequestBody();
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetBrandsAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetBrandResponse VisualProductDataServiceSoap.GetBrand(GetBrandRequest request) {
            return base.Channel.GetBrand(request);
        }
        
        /// <remarks/>
        public brandItem GetBrand(string brandAcronym, string appKey) {
            GetBrandRequest inValue = new GetBrandRequest();
            inValue.Body = new GetBrandRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.appKey = appKey;
            GetBrandResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrand(inValue);
            return retVal.Body.GetBrandResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetBrandResponse> VisualProductDataServiceSoap.GetBrandAsync(GetBrandRequest request) {
            return base.Channel.GetBrandAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetBrandResponse> GetBrandAsync(string brandAcronym, string appKey) {
            GetBrandRequest inValue = new GetBrandRequest();
            inValue.Body = new GetBrandRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetBrandAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetBrandWithSeriesResponse VisualProductDataServiceSoap.GetBrandWithSeries(GetBrandWithSeriesRequest request) {
            return base.Channel.GetBrandWithSeries(request);
        }
        
        /// <remarks/>
        public ArrayOfWebPageItem GetBrandWithSeries(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            GetBrandWithSeriesRequest inValue = new GetBrandWithSeriesRequest();
            inValue.Body = new GetBrandWithSeriesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.attributes = attributes;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            GetBrandWithSeriesResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrandWithSeries(inValue);
            return retVal.Body.GetBrandWithSeriesResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetBrandWithSeriesResponse> VisualProductDataServiceSoap.GetBrandWithSeriesAsync(GetBrandWithSeriesRequest request) {
            return base.Channel.GetBrandWithSeriesAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetBrandWithSeriesResponse> GetBrandWithSeriesAsync(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            GetBrandWithSeriesRequest inValue = new GetBrandWithSeriesRequest();
            inValue.Body = new GetBrandWithSeriesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.attributes = attributes;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetBrandWithSeriesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetBrandWithWebpagesResponse VisualProductDataServiceSoap.GetBrandWithWebpages(GetBrandWithWebpagesRequest request) {
            return base.Channel.GetBrandWithWebpages(request);
        }
        
        /// <remarks/>
        public brandWithWebpages GetBrandWithWebpages(string brandAcronym, string appKey) {
            GetBrandWithWebpagesRequest inValue = new GetBrandWithWebpagesRequest();
            inValue.Body = new GetBrandWithWebpagesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.appKey = appKey;
            GetBrandWithWebpagesResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrandWithWebpages(inValue);
            return retVal.Body.GetBrandWithWebpagesResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> VisualProductDataServiceSoap.GetBrandWithWebpagesAsync(GetBrandWithWebpagesRequest request) {
            return base.Channel.GetBrandWithWebpagesAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> GetBrandWithWebpagesAsync(string brandAcronym, string appKey) {
            GetBrandWithWebpagesRequest inValue = new GetBrandWithWebpagesRequest();
            inValue.Body = new GetBrandWithWebpagesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetBrandWithWebpagesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        SearchWebpagesResponse VisualProductDataServiceSoap.SearchWebpages(SearchWebpagesRequest request) {
            return base.Channel.SearchWebpages(request);
        }
        
        /// <remarks/>
        public ArrayOfWebPageItem SearchWebpages(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            SearchWebpagesRequest inValue = new SearchWebpagesRequest();
            inValue.Body = new SearchWebpagesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.attributes = attributes;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            SearchWebpagesResponse retVal = ((VisualProductDataServiceSoap)(this)).SearchWebpages(inValue);
            return retVal.Body.SearchWebpagesResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<SearchWebpagesResponse> VisualProductDataServiceSoap.SearchWebpagesAsync(SearchWebpagesRequest request) {
            return base.Channel.SearchWebpagesAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<SearchWebpagesResponse> SearchWebpagesAsync(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey) {
            SearchWebpagesRequest inValue = new SearchWebpagesRequest();
            inValue.Body = new SearchWebpagesRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.attributes = attributes;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).SearchWebpagesAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetWebpageByNomenclatureResponse VisualProductDataServiceSoap.GetWebpageByNomenclature(GetWebpageByNomenclatureRequest request) {
            return base.Channel.GetWebpageByNomenclature(request);
        }
        
        /// <remarks/>
        public webPageItem GetWebpageByNomenclature(string brandAcronym, string nomenclature, string appKey) {
            GetWebpageByNomenclatureRequest inValue = new GetWebpageByNomenclatureRequest();
            inValue.Body = new GetWebpageByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.appKey = appKey;
            GetWebpageByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetWebpageByNomenclature(inValue);
            return retVal.Body.GetWebpageByNomenclatureResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> VisualProductDataServiceSoap.GetWebpageByNomenclatureAsync(GetWebpageByNomenclatureRequest request) {
            return base.Channel.GetWebpageByNomenclatureAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> GetWebpageByNomenclatureAsync(string brandAcronym, string nomenclature, string appKey) {
            GetWebpageByNomenclatureRequest inValue = new GetWebpageByNomenclatureRequest();
            inValue.Body = new GetWebpageByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetWebpageByNomenclatureAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetSeriesDetailsAndAttributesByNomenclatureResponse VisualProductDataServiceSoap.GetSeriesDetailsAndAttributesByNomenclature(GetSeriesDetailsAndAttributesByNomenclatureRequest request) {
            return base.Channel.GetSeriesDetailsAndAttributesByNomenclature(request);
        }
        
        /// <remarks/>
        public seriesDetails GetSeriesDetailsAndAttributesByNomenclature(string brandAcronym, string nomenclature, string appKey) {
            GetSeriesDetailsAndAttributesByNomenclatureRequest inValue = new GetSeriesDetailsAndAttributesByNomenclatureRequest();
            inValue.Body = new GetSeriesDetailsAndAttributesByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.appKey = appKey;
            GetSeriesDetailsAndAttributesByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetSeriesDetailsAndAttributesByNomenclature(inValue);
            return retVal.Body.GetSeriesDetailsAndAttributesByNomenclatureResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> VisualProductDataServiceSoap.GetSeriesDetailsAndAttributesByNomenclatureAsync(GetSeriesDetailsAndAttributesByNomenclatureRequest request) {
            return base.Channel.GetSeriesDetailsAndAttributesByNomenclatureAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> GetSeriesDetailsAndAttributesByNomenclatureAsync(string brandAcronym, string nomenclature, string appKey) {
            GetSeriesDetailsAndAttributesByNomenclatureRequest inValue = new GetSeriesDetailsAndAttributesByNomenclatureRequest();
            inValue.Body = new GetSeriesDetailsAndAttributesByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetSeriesDetailsAndAttributesByNomenclatureAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetDocumentsByNomenclatureResponse VisualProductDataServiceSoap.GetDocumentsByNomenclature(GetDocumentsByNomenclatureRequest request) {
            return base.Channel.GetDocumentsByNomenclature(request);
        }
        
        /// <remarks/>
        public ArrayOfDocumentItem GetDocumentsByNomenclature(string brandAcronym, string nomenclature, docTypes documentType, string appKey) {
            GetDocumentsByNomenclatureRequest inValue = new GetDocumentsByNomenclatureRequest();
            inValue.Body = new GetDocumentsByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.documentType = documentType;
            inValue.Body.appKey = appKey;
            GetDocumentsByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetDocumentsByNomenclature(inValue);
            return retVal.Body.GetDocumentsByNomenclatureResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> VisualProductDataServiceSoap.GetDocumentsByNomenclatureAsync(GetDocumentsByNomenclatureRequest request) {
            return base.Channel.GetDocumentsByNomenclatureAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> GetDocumentsByNomenclatureAsync(string brandAcronym, string nomenclature, docTypes documentType, string appKey) {
            GetDocumentsByNomenclatureRequest inValue = new GetDocumentsByNomenclatureRequest();
            inValue.Body = new GetDocumentsByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.documentType = documentType;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetDocumentsByNomenclatureAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetOptionValuesByNomenclatureResponse VisualProductDataServiceSoap.GetOptionValuesByNomenclature(GetOptionValuesByNomenclatureRequest request) {
            return base.Channel.GetOptionValuesByNomenclature(request);
        }
        
        /// <remarks/>
        public ArrayOfOptionValueGroup GetOptionValuesByNomenclature(string brandAcronym, string nomenclature, ProductLevels productLevel, string appKey) {
            GetOptionValuesByNomenclatureRequest inValue = new GetOptionValuesByNomenclatureRequest();
            inValue.Body = new GetOptionValuesByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.productLevel = productLevel;
            inValue.Body.appKey = appKey;
            GetOptionValuesByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetOptionValuesByNomenclature(inValue);
            return retVal.Body.GetOptionValuesByNomenclatureResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> VisualProductDataServiceSoap.GetOptionValuesByNomenclatureAsync(GetOptionValuesByNomenclatureRequest request) {
            return base.Channel.GetOptionValuesByNomenclatureAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> GetOptionValuesByNomenclatureAsync(string brandAcronym, string nomenclature, ProductLevels productLevel, string appKey) {
            GetOptionValuesByNomenclatureRequest inValue = new GetOptionValuesByNomenclatureRequest();
            inValue.Body = new GetOptionValuesByNomenclatureRequestBody();
            inValue.Body.brandAcronym = brandAcronym;
            inValue.Body.nomenclature = nomenclature;
            inValue.Body.productLevel = productLevel;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetOptionValuesByNomenclatureAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPhotometryListResponse VisualProductDataServiceSoap.GetPhotometryList(GetPhotometryListRequest request) {
            return base.Channel.GetPhotometryList(request);
        }
        
        /// <remarks/>
        public ArrayOfPhotometryListItem GetPhotometryList(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, string appKey) {
            GetPhotometryListRequest inValue = new GetPhotometryListRequest();
            inValue.Body = new GetPhotometryListRequestBody();
            inValue.Body.seriesID = seriesID;
            inValue.Body.optionValues = optionValues;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            GetPhotometryListResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryList(inValue);
            return retVal.Body.GetPhotometryListResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPhotometryListResponse> VisualProductDataServiceSoap.GetPhotometryListAsync(GetPhotometryListRequest request) {
            return base.Channel.GetPhotometryListAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetPhotometryListResponse> GetPhotometryListAsync(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, string appKey) {
            GetPhotometryListRequest inValue = new GetPhotometryListRequest();
            inValue.Body = new GetPhotometryListRequestBody();
            inValue.Body.seriesID = seriesID;
            inValue.Body.optionValues = optionValues;
            inValue.Body.searchText = searchText;
            inValue.Body.maxResultCount = maxResultCount;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetPhotometryListAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPhotometryByProductGUIDResponse VisualProductDataServiceSoap.GetPhotometryByProductGUID(GetPhotometryByProductGUIDRequest request) {
            return base.Channel.GetPhotometryByProductGUID(request);
        }
        
        /// <remarks/>
        public photometryFile GetPhotometryByProductGUID(string GUID, string appKey) {
            GetPhotometryByProductGUIDRequest inValue = new GetPhotometryByProductGUIDRequest();
            inValue.Body = new GetPhotometryByProductGUIDRequestBody();
            inValue.Body.GUID = GUID;
            inValue.Body.appKey = appKey;
            GetPhotometryByProductGUIDResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryByProductGUID(inValue);
            return retVal.Body.GetPhotometryByProductGUIDResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> VisualProductDataServiceSoap.GetPhotometryByProductGUIDAsync(GetPhotometryByProductGUIDRequest request) {
            return base.Channel.GetPhotometryByProductGUIDAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> GetPhotometryByProductGUIDAsync(string GUID, string appKey) {
            GetPhotometryByProductGUIDRequest inValue = new GetPhotometryByProductGUIDRequest();
            inValue.Body = new GetPhotometryByProductGUIDRequestBody();
            inValue.Body.GUID = GUID;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetPhotometryByProductGUIDAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetPhotometryByIDResponse VisualProductDataServiceSoap.GetPhotometryByID(GetPhotometryByIDRequest request) {
            return base.Channel.GetPhotometryByID(request);
        }
        
        /// <remarks/>
        public photometryFile GetPhotometryByID(int photomID, string appKey) {
            GetPhotometryByIDRequest inValue = new GetPhotometryByIDRequest();
            inValue.Body = new GetPhotometryByIDRequestBody();
            inValue.Body.photomID = photomID;
            inValue.Body.appKey = appKey;
            GetPhotometryByIDResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryByID(inValue);
            return retVal.Body.GetPhotometryByIDResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetPhotometryByIDResponse> VisualProductDataServiceSoap.GetPhotometryByIDAsync(GetPhotometryByIDRequest request) {
            return base.Channel.GetPhotometryByIDAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetPhotometryByIDResponse> GetPhotometryByIDAsync(int photomID, string appKey) {
            GetPhotometryByIDRequest inValue = new GetPhotometryByIDRequest();
            inValue.Body = new GetPhotometryByIDRequestBody();
            inValue.Body.photomID = photomID;
            inValue.Body.appKey = appKey;
            return ((VisualProductDataServiceSoap)(this)).GetPhotometryByIDAsync(inValue);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetProductZipFileResponse VisualProductDataServiceSoap.GetProductZipFile(GetProductZipFileRequest request) {
            return base.Channel.GetProductZipFile(request);
        }
        
        /// <remarks/>
        public byte[] GetProductZipFile(string BrandAcronym, string ProductType, string WebPageName, string DownloadType) {
            GetProductZipFileRequest inValue = new GetProductZipFileRequest();
            inValue.Body = new GetProductZipFileRequestBody();
            inValue.Body.BrandAcronym = BrandAcronym;
            inValue.Body.ProductType = ProductType;
            inValue.Body.WebPageName = WebPageName;
            inValue.Body.DownloadType = DownloadType;
            GetProductZipFileResponse retVal = ((VisualProductDataServiceSoap)(this)).GetProductZipFile(inValue);
            return retVal.Body.GetProductZipFileResult;
        }

        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.Threading.Tasks.Task<GetProductZipFileResponse> VisualProductDataServiceSoap.GetProductZipFileAsync(GetProductZipFileRequest request) {
            return base.Channel.GetProductZipFileAsync(request);
        }
        
        /// <remarks/>
        public System.Threading.Tasks.Task<GetProductZipFileResponse> GetProductZipFileAsync(string BrandAcronym, string ProductType, string WebPageName, string DownloadType) {
            GetProductZipFileRequest inValue = new GetProductZipFileRequest();
            inValue.Body = new GetProductZipFileRequestBody();
            inValue.Body.BrandAcronym = BrandAcronym;
            inValue.Body.ProductType = ProductType;
            inValue.Body.WebPageName = WebPageName;
            inValue.Body.DownloadType = DownloadType;
            return ((VisualProductDataServiceSoap)(this)).GetProductZipFileAsync(inValue);
        }
    }
}
