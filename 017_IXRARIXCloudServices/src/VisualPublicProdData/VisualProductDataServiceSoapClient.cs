namespace IXRARIX.CloudServices.VisualPublicProdData
{
	using System.Diagnostics;
	using System.ServiceModel;


	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	public class VisualProductDataServiceSoapClient : System.ServiceModel.ClientBase<VisualProductDataServiceSoap>, VisualProductDataServiceSoap
	{
		public VisualProductDataServiceSoapClient()
		{
		}

		public VisualProductDataServiceSoapClient(string endpointConfigurationName)
			 : base(endpointConfigurationName)
		{
		}

		public VisualProductDataServiceSoapClient(string endpointConfigurationName, string remoteAddress)
			 : base(endpointConfigurationName, remoteAddress)
		{
		}

		public VisualProductDataServiceSoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress)
			 : base(endpointConfigurationName, remoteAddress)
		{
		}

		public VisualProductDataServiceSoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress)
			 : base(binding, remoteAddress)
		{
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetBrandsResponse VisualProductDataServiceSoap.GetBrands(GetBrandsRequest request)
		{
			return Channel.GetBrands(request);
		}

		public ArrayOfBrandItem GetBrands(string appKey)
		{
			GetBrandsRequest inValue = new GetBrandsRequest();
			inValue.Body = new GetBrandsRequestBody();
			inValue.Body.appKey = appKey;
			GetBrandsResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrands(inValue);
			return retVal.Body.GetBrandsResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetBrandsResponse> VisualProductDataServiceSoap.GetBrandsAsync(GetBrandsRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetBrands(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetBrandsResponse> GetBrandsAsync(string appKey)
		{
			GetBrandsRequest inValue = new GetBrandsRequest();
			inValue.Body = new GetBrandsRequestBody();
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetBrandsAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetBrandResponse VisualProductDataServiceSoap.GetBrand(GetBrandRequest request)
		{
			return Channel.GetBrand(request);
		}

		public brandItem GetBrand(string brandAcronym, string appKey)
		{
			GetBrandRequest inValue = new GetBrandRequest();
			inValue.Body = new GetBrandRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.appKey = appKey;
			GetBrandResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrand(inValue);
			return retVal.Body.GetBrandResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetBrandResponse> VisualProductDataServiceSoap.GetBrandAsync(GetBrandRequest request)
		{
			return Channel.GetBrandAsync(request);
		}

		public System.Threading.Tasks.Task<GetBrandResponse> GetBrandAsync(string brandAcronym, string appKey)
		{
			GetBrandRequest inValue = new GetBrandRequest();
			inValue.Body = new GetBrandRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetBrandAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetBrandWithWebpagesResponse VisualProductDataServiceSoap.GetBrandWithWebpages(GetBrandWithWebpagesRequest request)
		{
			return Channel.GetBrandWithWebpages(request);
		}

		public brandWithWebpages GetBrandWithWebpages(string brandAcronym, string productGroup, string productType, string appKey)
		{
			GetBrandWithWebpagesRequest inValue = new GetBrandWithWebpagesRequest();
			inValue.Body = new GetBrandWithWebpagesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.productGroup = productGroup;
			inValue.Body.productType = productType;
			inValue.Body.appKey = appKey;
			GetBrandWithWebpagesResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrandWithWebpages(inValue);
			return retVal.Body.GetBrandWithWebpagesResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> VisualProductDataServiceSoap.GetBrandWithWebpagesAsync(GetBrandWithWebpagesRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetBrandWithWebpages(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetBrandWithWebpagesResponse> GetBrandWithWebpagesAsync(string brandAcronym, string productGroup, string productType, string appKey)
		{
			GetBrandWithWebpagesRequest inValue = new GetBrandWithWebpagesRequest();
			inValue.Body = new GetBrandWithWebpagesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.productGroup = productGroup;
			inValue.Body.productType = productType;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetBrandWithWebpagesAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetBrandProductTypesResponse VisualProductDataServiceSoap.GetBrandProductTypes(GetBrandProductTypesRequest request)
		{
			return Channel.GetBrandProductTypes(request);
		}

		public ArrayOfProductGroup GetBrandProductTypes(string brandAcronym, string productGroup, string productType, string appKey)
		{
			GetBrandProductTypesRequest inValue = new GetBrandProductTypesRequest();
			inValue.Body = new GetBrandProductTypesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.productGroup = productGroup;
			inValue.Body.productType = productType;
			inValue.Body.appKey = appKey;
			GetBrandProductTypesResponse retVal = ((VisualProductDataServiceSoap)(this)).GetBrandProductTypes(inValue);
			return retVal.Body.GetBrandProductTypesResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetBrandProductTypesResponse> VisualProductDataServiceSoap.GetBrandProductTypesAsync(GetBrandProductTypesRequest request)
		{
			return Channel.GetBrandProductTypesAsync(request);
		}

		public System.Threading.Tasks.Task<GetBrandProductTypesResponse> GetBrandProductTypesAsync(string brandAcronym, string productGroup, string productType, string appKey)
		{
			GetBrandProductTypesRequest inValue = new GetBrandProductTypesRequest();
			inValue.Body = new GetBrandProductTypesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.productGroup = productGroup;
			inValue.Body.productType = productType;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetBrandProductTypesAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		SearchWebpagesResponse VisualProductDataServiceSoap.SearchWebpages(SearchWebpagesRequest request)
		{
			return Channel.SearchWebpages(request);
		}

		public ArrayOfWebPageItem SearchWebpages(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey)
		{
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
		System.Threading.Tasks.Task<SearchWebpagesResponse> VisualProductDataServiceSoap.SearchWebpagesAsync(SearchWebpagesRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.SearchWebpages(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<SearchWebpagesResponse> SearchWebpagesAsync(string brandAcronym, ArrayOfAttributetItem attributes, string searchText, int maxResultCount, string appKey)
		{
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
		GetWebpageByNomenclatureResponse VisualProductDataServiceSoap.GetWebpageByNomenclature(GetWebpageByNomenclatureRequest request)
		{
			return Channel.GetWebpageByNomenclature(request);
		}

		public webPageItem GetWebpageByNomenclature(string brandAcronym, string nomenclature, string appKey)
		{
			GetWebpageByNomenclatureRequest inValue = new GetWebpageByNomenclatureRequest();
			inValue.Body = new GetWebpageByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.appKey = appKey;
			GetWebpageByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetWebpageByNomenclature(inValue);
			return retVal.Body.GetWebpageByNomenclatureResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> VisualProductDataServiceSoap.GetWebpageByNomenclatureAsync(GetWebpageByNomenclatureRequest request)
		{
			return Channel.GetWebpageByNomenclatureAsync(request);
		}

		public System.Threading.Tasks.Task<GetWebpageByNomenclatureResponse> GetWebpageByNomenclatureAsync(string brandAcronym, string nomenclature, string appKey)
		{
			GetWebpageByNomenclatureRequest inValue = new GetWebpageByNomenclatureRequest();
			inValue.Body = new GetWebpageByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetWebpageByNomenclatureAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetWebpageByIDResponse VisualProductDataServiceSoap.GetWebpageByID(GetWebpageByIDRequest request)
		{
			return Channel.GetWebpageByID(request);
		}

		public webPageItem GetWebpageByID(string brandAcronym, int webpageID, string appKey)
		{
			GetWebpageByIDRequest inValue = new GetWebpageByIDRequest();
			inValue.Body = new GetWebpageByIDRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.webpageID = webpageID;
			inValue.Body.appKey = appKey;
			GetWebpageByIDResponse retVal = ((VisualProductDataServiceSoap)(this)).GetWebpageByID(inValue);
			return retVal.Body.GetWebpageByIDResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetWebpageByIDResponse> VisualProductDataServiceSoap.GetWebpageByIDAsync(GetWebpageByIDRequest request)
		{
			return Channel.GetWebpageByIDAsync(request);
		}

		public System.Threading.Tasks.Task<GetWebpageByIDResponse> GetWebpageByIDAsync(string brandAcronym, int webpageID, string appKey)
		{
			GetWebpageByIDRequest inValue = new GetWebpageByIDRequest();
			inValue.Body = new GetWebpageByIDRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.webpageID = webpageID;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetWebpageByIDAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetSeriesDetailsAndAttributesByNomenclatureResponse VisualProductDataServiceSoap.GetSeriesDetailsAndAttributesByNomenclature(GetSeriesDetailsAndAttributesByNomenclatureRequest request)
		{
			return Channel.GetSeriesDetailsAndAttributesByNomenclature(request);
		}

		public seriesDetails GetSeriesDetailsAndAttributesByNomenclature(string brandAcronym, string nomenclature, string appKey)
		{
			GetSeriesDetailsAndAttributesByNomenclatureRequest inValue = new GetSeriesDetailsAndAttributesByNomenclatureRequest();
			inValue.Body = new GetSeriesDetailsAndAttributesByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.appKey = appKey;
			GetSeriesDetailsAndAttributesByNomenclatureResponse retVal = ((VisualProductDataServiceSoap)(this)).GetSeriesDetailsAndAttributesByNomenclature(inValue);
			return retVal.Body.GetSeriesDetailsAndAttributesByNomenclatureResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> VisualProductDataServiceSoap.GetSeriesDetailsAndAttributesByNomenclatureAsync(GetSeriesDetailsAndAttributesByNomenclatureRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetSeriesDetailsAndAttributesByNomenclature(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> GetSeriesDetailsAndAttributesByNomenclatureAsync(string brandAcronym, string nomenclature, string appKey)
		{
			GetSeriesDetailsAndAttributesByNomenclatureRequest inValue = new GetSeriesDetailsAndAttributesByNomenclatureRequest();
			inValue.Body = new GetSeriesDetailsAndAttributesByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetSeriesDetailsAndAttributesByNomenclatureAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetDocumentsByNomenclatureResponse VisualProductDataServiceSoap.GetDocumentsByNomenclature(GetDocumentsByNomenclatureRequest request)
		{
			return Channel.GetDocumentsByNomenclature(request);
		}

		public ArrayOfDocumentItem GetDocumentsByNomenclature(string brandAcronym, string nomenclature, docTypes documentType, string appKey)
		{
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
		System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> VisualProductDataServiceSoap.GetDocumentsByNomenclatureAsync(GetDocumentsByNomenclatureRequest request)
		{
			return Channel.GetDocumentsByNomenclatureAsync(request);
		}

		public System.Threading.Tasks.Task<GetDocumentsByNomenclatureResponse> GetDocumentsByNomenclatureAsync(string brandAcronym, string nomenclature, docTypes documentType, string appKey)
		{
			GetDocumentsByNomenclatureRequest inValue = new GetDocumentsByNomenclatureRequest();
			inValue.Body = new GetDocumentsByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.documentType = documentType;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetDocumentsByNomenclatureAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetOptionValuesByNomenclatureResponse VisualProductDataServiceSoap.GetOptionValuesByNomenclature(GetOptionValuesByNomenclatureRequest request)
		{
			return Channel.GetOptionValuesByNomenclature(request);
		}

		public ArrayOfOptionValueGroup GetOptionValuesByNomenclature(string brandAcronym, string nomenclature, ProductLevels productLevel, string appKey)
		{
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
		System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> VisualProductDataServiceSoap.GetOptionValuesByNomenclatureAsync(GetOptionValuesByNomenclatureRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetOptionValuesByNomenclature(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetOptionValuesByNomenclatureResponse> GetOptionValuesByNomenclatureAsync(string brandAcronym, string nomenclature, ProductLevels productLevel, string appKey)
		{
			GetOptionValuesByNomenclatureRequest inValue = new GetOptionValuesByNomenclatureRequest();
			inValue.Body = new GetOptionValuesByNomenclatureRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.nomenclature = nomenclature;
			inValue.Body.productLevel = productLevel;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetOptionValuesByNomenclatureAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetPhotometryListResponse VisualProductDataServiceSoap.GetPhotometryList(GetPhotometryListRequest request)
		{
			return Channel.GetPhotometryList(request);
		}

		public ArrayOfPhotometryListItem GetPhotometryList(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, SortOrderTypes sortOrder, string appKey)
		{
			GetPhotometryListRequest inValue = new GetPhotometryListRequest();
			inValue.Body = new GetPhotometryListRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.optionValues = optionValues;
			inValue.Body.searchText = searchText;
			inValue.Body.maxResultCount = maxResultCount;
			inValue.Body.sortOrder = sortOrder;
			inValue.Body.appKey = appKey;
			GetPhotometryListResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryList(inValue);
			return retVal.Body.GetPhotometryListResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetPhotometryListResponse> VisualProductDataServiceSoap.GetPhotometryListAsync(GetPhotometryListRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetPhotometryList(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetPhotometryListResponse> GetPhotometryListAsync(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, SortOrderTypes sortOrder, string appKey)
		{
			GetPhotometryListRequest inValue = new GetPhotometryListRequest();
			inValue.Body = new GetPhotometryListRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.optionValues = optionValues;
			inValue.Body.searchText = searchText;
			inValue.Body.maxResultCount = maxResultCount;
			inValue.Body.sortOrder = sortOrder;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetPhotometryListAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetPhotometryByProductGUIDResponse VisualProductDataServiceSoap.GetPhotometryByProductGUID(GetPhotometryByProductGUIDRequest request)
		{
			return Channel.GetPhotometryByProductGUID(request);
		}

		public photometryFile GetPhotometryByProductGUID(string GUID, string appKey)
		{
			GetPhotometryByProductGUIDRequest inValue = new GetPhotometryByProductGUIDRequest();
			inValue.Body = new GetPhotometryByProductGUIDRequestBody();
			inValue.Body.GUID = GUID;
			inValue.Body.appKey = appKey;
			GetPhotometryByProductGUIDResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryByProductGUID(inValue);
			return retVal.Body.GetPhotometryByProductGUIDResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> VisualProductDataServiceSoap.GetPhotometryByProductGUIDAsync(GetPhotometryByProductGUIDRequest request)
		{
			return Channel.GetPhotometryByProductGUIDAsync(request);
		}

		public System.Threading.Tasks.Task<GetPhotometryByProductGUIDResponse> GetPhotometryByProductGUIDAsync(string GUID, string appKey)
		{
			GetPhotometryByProductGUIDRequest inValue = new GetPhotometryByProductGUIDRequest();
			inValue.Body = new GetPhotometryByProductGUIDRequestBody();
			inValue.Body.GUID = GUID;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetPhotometryByProductGUIDAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetPhotometryByIDResponse VisualProductDataServiceSoap.GetPhotometryByID(GetPhotometryByIDRequest request)
		{
			return Channel.GetPhotometryByID(request);
		}

		public photometryFile GetPhotometryByID(int photomID, string appKey)
		{
			GetPhotometryByIDRequest inValue = new GetPhotometryByIDRequest();
			inValue.Body = new GetPhotometryByIDRequestBody();
			inValue.Body.photomID = photomID;
			inValue.Body.appKey = appKey;
			GetPhotometryByIDResponse retVal = ((VisualProductDataServiceSoap)(this)).GetPhotometryByID(inValue);
			return retVal.Body.GetPhotometryByIDResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetPhotometryByIDResponse> VisualProductDataServiceSoap.GetPhotometryByIDAsync(GetPhotometryByIDRequest request)
		{
			return Channel.GetPhotometryByIDAsync(request);
		}

		public System.Threading.Tasks.Task<GetPhotometryByIDResponse> GetPhotometryByIDAsync(int photomID, string appKey)
		{
			GetPhotometryByIDRequest inValue = new GetPhotometryByIDRequest();
			inValue.Body = new GetPhotometryByIDRequestBody();
			inValue.Body.photomID = photomID;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetPhotometryByIDAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetControlsListResponse VisualProductDataServiceSoap.GetControlsList(GetControlsListRequest request)
		{
			return Channel.GetControlsList(request);
		}

		public ArrayOfControlListItem GetControlsList(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, SortOrderTypes sortOrder, string appKey)
		{
			GetControlsListRequest inValue = new GetControlsListRequest();
			inValue.Body = new GetControlsListRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.optionValues = optionValues;
			inValue.Body.searchText = searchText;
			inValue.Body.maxResultCount = maxResultCount;
			inValue.Body.sortOrder = sortOrder;
			inValue.Body.appKey = appKey;
			GetControlsListResponse retVal = ((VisualProductDataServiceSoap)(this)).GetControlsList(inValue);
			return retVal.Body.GetControlsListResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetControlsListResponse> VisualProductDataServiceSoap.GetControlsListAsync(GetControlsListRequest request)
		{
			return Channel.GetControlsListAsync(request);
		}

		public System.Threading.Tasks.Task<GetControlsListResponse> GetControlsListAsync(int seriesID, ArrayOfOptionValue optionValues, string searchText, int maxResultCount, SortOrderTypes sortOrder, string appKey)
		{
			GetControlsListRequest inValue = new GetControlsListRequest();
			inValue.Body = new GetControlsListRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.optionValues = optionValues;
			inValue.Body.searchText = searchText;
			inValue.Body.maxResultCount = maxResultCount;
			inValue.Body.sortOrder = sortOrder;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetControlsListAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetControlResponse VisualProductDataServiceSoap.GetControl(GetControlRequest request)
		{
			return Channel.GetControl(request);
		}

		public controlItem GetControl(int controlID, bool IncludeFileAttributes, string appKey)
		{
			GetControlRequest inValue = new GetControlRequest();
			inValue.Body = new GetControlRequestBody();
			inValue.Body.controlID = controlID;
			inValue.Body.IncludeFileAttributes = IncludeFileAttributes;
			inValue.Body.appKey = appKey;
			GetControlResponse retVal = ((VisualProductDataServiceSoap)(this)).GetControl(inValue);
			return retVal.Body.GetControlResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetControlResponse> VisualProductDataServiceSoap.GetControlAsync(GetControlRequest request)
		{
			return Channel.GetControlAsync(request);
		}

		public System.Threading.Tasks.Task<GetControlResponse> GetControlAsync(int controlID, bool IncludeFileAttributes, string appKey)
		{
			GetControlRequest inValue = new GetControlRequest();
			inValue.Body = new GetControlRequestBody();
			inValue.Body.controlID = controlID;
			inValue.Body.IncludeFileAttributes = IncludeFileAttributes;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetControlAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetProductZipFileResponse VisualProductDataServiceSoap.GetProductZipFile(GetProductZipFileRequest request)
		{
			return Channel.GetProductZipFile(request);
		}

		public byte[] GetProductZipFile(string BrandAcronym, string ProductType, string WebPageName, string DownloadType)
		{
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
		System.Threading.Tasks.Task<GetProductZipFileResponse> VisualProductDataServiceSoap.GetProductZipFileAsync(GetProductZipFileRequest request)
		{
			return Channel.GetProductZipFileAsync(request);
		}

		public System.Threading.Tasks.Task<GetProductZipFileResponse> GetProductZipFileAsync(string BrandAcronym, string ProductType, string WebPageName, string DownloadType)
		{
			GetProductZipFileRequest inValue = new GetProductZipFileRequest();
			inValue.Body = new GetProductZipFileRequestBody();
			inValue.Body.BrandAcronym = BrandAcronym;
			inValue.Body.ProductType = ProductType;
			inValue.Body.WebPageName = WebPageName;
			inValue.Body.DownloadType = DownloadType;
			return ((VisualProductDataServiceSoap)(this)).GetProductZipFileAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetProductImageResponse VisualProductDataServiceSoap.GetProductImage(GetProductImageRequest request)
		{
			return Channel.GetProductImage(request);
		}

		public byte[] GetProductImage(int seriesID, int webpageID, int pixelSize, string appKey)
		{
			GetProductImageRequest inValue = new GetProductImageRequest();
			inValue.Body = new GetProductImageRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.webpageID = webpageID;
			inValue.Body.pixelSize = pixelSize;
			inValue.Body.appKey = appKey;
			GetProductImageResponse retVal = ((VisualProductDataServiceSoap)(this)).GetProductImage(inValue);
			return retVal.Body.GetProductImageResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetProductImageResponse> VisualProductDataServiceSoap.GetProductImageAsync(GetProductImageRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetProductImage(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetProductImageResponse> GetProductImageAsync(int seriesID, int webpageID, int pixelSize, string appKey)
		{
			GetProductImageRequest inValue = new GetProductImageRequest();
			inValue.Body = new GetProductImageRequestBody();
			inValue.Body.seriesID = seriesID;
			inValue.Body.webpageID = webpageID;
			inValue.Body.pixelSize = pixelSize;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetProductImageAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetProductImagesResponse VisualProductDataServiceSoap.GetProductImages(GetProductImagesRequest request)
		{
			return Channel.GetProductImages(request);
		}

		public ArrayOfImageItem GetProductImages(string brandAcronym, ArrayOfInt webPageIDs, int pixelSize, string appKey)
		{
			GetProductImagesRequest inValue = new GetProductImagesRequest();
			inValue.Body = new GetProductImagesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.webPageIDs = webPageIDs;
			inValue.Body.pixelSize = pixelSize;
			inValue.Body.appKey = appKey;
			GetProductImagesResponse retVal = ((VisualProductDataServiceSoap)(this)).GetProductImages(inValue);
			return retVal.Body.GetProductImagesResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetProductImagesResponse> VisualProductDataServiceSoap.GetProductImagesAsync(GetProductImagesRequest request)
		{
			return System.Threading.Tasks.Task.Run(() => Channel.GetProductImages(request)); // Mono cannot run Task operations of a channel
		}

		public System.Threading.Tasks.Task<GetProductImagesResponse> GetProductImagesAsync(string brandAcronym, ArrayOfInt webPageIDs, int pixelSize, string appKey)
		{
			GetProductImagesRequest inValue = new GetProductImagesRequest();
			inValue.Body = new GetProductImagesRequestBody();
			inValue.Body.brandAcronym = brandAcronym;
			inValue.Body.webPageIDs = webPageIDs;
			inValue.Body.pixelSize = pixelSize;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetProductImagesAsync(inValue);
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		GetServiceRequestResponse VisualProductDataServiceSoap.GetServiceRequest(GetServiceRequestRequest request)
		{
			return Channel.GetServiceRequest(request);
		}

		public string GetServiceRequest(string parameters, string appKey)
		{
			GetServiceRequestRequest inValue = new GetServiceRequestRequest();
			inValue.Body = new GetServiceRequestRequestBody();
			inValue.Body.parameters = parameters;
			inValue.Body.appKey = appKey;
			GetServiceRequestResponse retVal = ((VisualProductDataServiceSoap)(this)).GetServiceRequest(inValue);
			return retVal.Body.GetServiceRequestResult;
		}

		[System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
		System.Threading.Tasks.Task<GetServiceRequestResponse> VisualProductDataServiceSoap.GetServiceRequestAsync(GetServiceRequestRequest request)
		{
			return Channel.GetServiceRequestAsync(request);
		}

		public System.Threading.Tasks.Task<GetServiceRequestResponse> GetServiceRequestAsync(string parameters, string appKey)
		{
			GetServiceRequestRequest inValue = new GetServiceRequestRequest();
			inValue.Body = new GetServiceRequestRequestBody();
			inValue.Body.parameters = parameters;
			inValue.Body.appKey = appKey;
			return ((VisualProductDataServiceSoap)(this)).GetServiceRequestAsync(inValue);
		}
	}
}
