// Message and data types of the product-data service, written from the operations of
// VisualProductDataServiceSoap and the members its callers use (types joined from 021 are in
// VisualProductDataService.Types.cs, Reference.cs and VisualProductDataService.Bodies.cs).
namespace IXRARIX.CloudServices.VisualPublicProdData {
    using System.Collections.Generic;
    using System.Runtime.Serialization;
    using System.ServiceModel;

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandsRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string appKey;
    }

    /// <summary>
    /// IsWrapped is false, so WCF adds no wrapper element of its own. The single body member below
    /// becomes the whole SOAP body, and its Name, the operation name plus "Response", is the
    /// element a reply has to carry.
    /// </summary>
    [MessageContract(IsWrapped=false)]
    public class GetBrandsResponse {
        /// <summary>
        /// Each message here carries exactly one body part, so Order 0 is the only position used.
        /// The field's data contract type supplies the child elements under this element.
        /// </summary>
        [MessageBodyMember(Name="GetBrandsResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandsResponseBody Body;
    }

    /// <summary>
    /// The serializer matches data members by field name, case included, inside this contract's
    /// namespace. Renaming GetBrandsResult in code changes the element it looks for, and a reply
    /// with the old name would leave the field null.
    /// </summary>
    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandsResponseBody {
        /// <summary>
        /// EmitDefaultValue is false, so a null list is left out entirely rather than written as a
        /// nil element. An empty list is still written as an element with no children.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfBrandItem GetBrandsResult;
    }

    /// <summary>
    /// The request element is named after the operation, GetBrand. The service therefore sees one
    /// element per call, holding brandAcronym and appKey as children.
    /// </summary>
    [MessageContract(IsWrapped=false)]
    public class GetBrandRequest {
        [MessageBodyMember(Name="GetBrand", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandRequestBody Body;
    }

    /// <summary>
    /// The Order values fix the sequence on the wire: brandAcronym first, then appKey. The data
    /// contract serializer reads members in this order, so swapping the numbers changes the XML
    /// layout the service receives.
    /// </summary>
    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetBrandResponse {
        [MessageBodyMember(Name="GetBrandResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandResponseBody Body;
    }

    /// <summary>
    /// GetBrandResult holds one brandItem, not a list. The member is optional, so a reply without
    /// that element deserializes with the field left null.
    /// </summary>
    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public brandItem GetBrandResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetBrandWithWebpagesRequest {
        [MessageBodyMember(Name="GetBrandWithWebpages", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandWithWebpagesRequestBody Body;
    }

    /// <summary>
    /// All four members are strings with EmitDefaultValue false. Passing null for productGroup or
    /// productType sends nothing for that field, instead of an empty element.
    /// </summary>
    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandWithWebpagesRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string productGroup;
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string productType;
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetBrandWithWebpagesResponse {
        [MessageBodyMember(Name="GetBrandWithWebpagesResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandWithWebpagesResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandWithWebpagesResponseBody {
        /// <summary>
        /// The result is a single brandWithWebpages object. It is null when the reply has no
        /// GetBrandWithWebpagesResult element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public brandWithWebpages GetBrandWithWebpagesResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetBrandProductTypesRequest {
        [MessageBodyMember(Name="GetBrandProductTypes", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandProductTypesRequestBody Body;
    }

    /// <summary>
    /// The members match GetBrandWithWebpagesRequestBody in both order and names: brandAcronym,
    /// productGroup, productType, appKey. It is still its own contract, so either operation's
    /// element set can change without touching the other.
    /// </summary>
    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandProductTypesRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string productGroup;
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string productType;
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetBrandProductTypesResponse {
        [MessageBodyMember(Name="GetBrandProductTypesResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetBrandProductTypesResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetBrandProductTypesResponseBody {
        /// <summary>
        /// Entries of the returned list are written as productGroup elements, as set by the
        /// ItemName of ArrayOfProductGroup.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfProductGroup GetBrandProductTypesResult;
    }

    /// <summary>
    /// The body type is SearchWebpagesRequestBody, which writes brandAcronym, attributes,
    /// searchText, maxResultCount and appKey in that order. maxResultCount lacks EmitDefaultValue
    /// false, so a value of 0 is still sent as an element.
    /// </summary>
    [MessageContract(IsWrapped=false)]
    public class SearchWebpagesRequest {
        [MessageBodyMember(Name="SearchWebpages", Namespace="http://www.photometry-data.example/", Order=0)]
        public SearchWebpagesRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class SearchWebpagesResponse {
        [MessageBodyMember(Name="SearchWebpagesResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public SearchWebpagesResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class SearchWebpagesResponseBody {
        /// <summary>
        /// The search yields a list of webPageItem entries. A reply with no matches may hold an
        /// empty list, or omit the element and leave this field null.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfWebPageItem SearchWebpagesResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetWebpageByNomenclatureRequest {
        [MessageBodyMember(Name="GetWebpageByNomenclature", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetWebpageByNomenclatureRequestBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetWebpageByNomenclatureRequestBody {
        /// <summary>
        /// nomenclature travels as a plain optional string between the brand and the key. A null
        /// nomenclature sends only brandAcronym and appKey.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string nomenclature;
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetWebpageByNomenclatureResponse {
        [MessageBodyMember(Name="GetWebpageByNomenclatureResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetWebpageByNomenclatureResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetWebpageByNomenclatureResponseBody {
        /// <summary>
        /// This lookup returns one webPageItem, the same type GetWebpageByIDResponseBody returns.
        /// Results of both webpage lookups therefore have the same shape.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public webPageItem GetWebpageByNomenclatureResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetWebpageByIDRequest {
        [MessageBodyMember(Name="GetWebpageByID", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetWebpageByIDRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetWebpageByIDResponse {
        [MessageBodyMember(Name="GetWebpageByIDResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetWebpageByIDResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetWebpageByIDResponseBody {
        /// <summary>
        /// The field is null when the reply omits the result element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public webPageItem GetWebpageByIDResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetSeriesDetailsAndAttributesByNomenclatureRequest {
        [MessageBodyMember(Name="GetSeriesDetailsAndAttributesByNomenclature", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetSeriesDetailsAndAttributesByNomenclatureRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetSeriesDetailsAndAttributesByNomenclatureResponse {
        [MessageBodyMember(Name="GetSeriesDetailsAndAttributesByNomenclatureResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetSeriesDetailsAndAttributesByNomenclatureResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetSeriesDetailsAndAttributesByNomenclatureResponseBody {
        /// <summary>
        /// The result is one seriesDetails object. Its members are all optional strings, so any of
        /// them may come back null.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public seriesDetails GetSeriesDetailsAndAttributesByNomenclatureResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetDocumentsByNomenclatureRequest {
        [MessageBodyMember(Name="GetDocumentsByNomenclature", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetDocumentsByNomenclatureRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetDocumentsByNomenclatureResponse {
        [MessageBodyMember(Name="GetDocumentsByNomenclatureResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetDocumentsByNomenclatureResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetDocumentsByNomenclatureResponseBody {
        /// <summary>
        /// Documents come back as a list of documentItem elements, as set by the ItemName of
        /// ArrayOfDocumentItem.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfDocumentItem GetDocumentsByNomenclatureResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetOptionValuesByNomenclatureRequest {
        [MessageBodyMember(Name="GetOptionValuesByNomenclature", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetOptionValuesByNomenclatureRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetOptionValuesByNomenclatureResponse {
        [MessageBodyMember(Name="GetOptionValuesByNomenclatureResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetOptionValuesByNomenclatureResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetOptionValuesByNomenclatureResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfOptionValueGroup GetOptionValuesByNomenclatureResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryListRequest {
        [MessageBodyMember(Name="GetPhotometryList", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryListRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryListResponse {
        [MessageBodyMember(Name="GetPhotometryListResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryListResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetPhotometryListResponseBody {
        /// <summary>
        /// The photometry list is a collection of ArrayOfPhotometryListItem entries. Null means the
        /// reply held no result element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfPhotometryListItem GetPhotometryListResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryByProductGUIDRequest {
        [MessageBodyMember(Name="GetPhotometryByProductGUID", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryByProductGUIDRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryByProductGUIDResponse {
        [MessageBodyMember(Name="GetPhotometryByProductGUIDResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryByProductGUIDResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetPhotometryByProductGUIDResponseBody {
        /// <summary>
        /// The lookup by product GUID and the lookup by photometry ID both return a photometryFile.
        /// One result type serves both calls.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public photometryFile GetPhotometryByProductGUIDResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryByIDRequest {
        [MessageBodyMember(Name="GetPhotometryByID", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryByIDRequestBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetPhotometryByIDRequestBody {
        /// <summary>
        /// photomID has no EmitDefaultValue false, so it is always written. For example, photomID 0
        /// with a null appKey serializes as a photomID element holding 0, and no appKey element at
        /// all.
        /// </summary>
        [DataMember(Order=0)]
        public int photomID;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetPhotometryByIDResponse {
        [MessageBodyMember(Name="GetPhotometryByIDResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetPhotometryByIDResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetPhotometryByIDResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public photometryFile GetPhotometryByIDResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetControlsListRequest {
        [MessageBodyMember(Name="GetControlsList", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetControlsListRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetControlsListResponse {
        [MessageBodyMember(Name="GetControlsListResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetControlsListResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetControlsListResponseBody {
        /// <summary>
        /// Entries of the returned list are controlListItem elements. The single-control lookup
        /// returns a controlItem instead.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfControlListItem GetControlsListResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetControlRequest {
        [MessageBodyMember(Name="GetControl", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetControlRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetControlResponse {
        [MessageBodyMember(Name="GetControlResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetControlResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetControlResponseBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public controlItem GetControlResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductZipFileRequest {
        [MessageBodyMember(Name="GetProductZipFile", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductZipFileRequestBody Body;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductZipFileResponse {
        [MessageBodyMember(Name="GetProductZipFileResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductZipFileResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetProductZipFileResponseBody {
        /// <summary>
        /// The serializer writes a byte array as base64 text, so the payload grows by about a
        /// third. A 3,000,000-byte zip travels as 4,000,000 characters. A null array produces no
        /// element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public byte[] GetProductZipFileResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductImageRequest {
        [MessageBodyMember(Name="GetProductImage", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductImageRequestBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetProductImageRequestBody {
        /// <summary>
        /// seriesID, webpageID and pixelSize are ints without EmitDefaultValue false, so all three
        /// are always sent. With seriesID 12, webpageID 0 and pixelSize 256, each appears as an
        /// element, the zero included.
        /// </summary>
        [DataMember(Order=0)]
        public int seriesID;
        [DataMember(Order=1)]
        public int webpageID;
        [DataMember(Order=2)]
        public int pixelSize;
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductImageResponse {
        [MessageBodyMember(Name="GetProductImageResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductImageResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetProductImageResponseBody {
        /// <summary>
        /// The image comes back as a base64-encoded byte array. A reply without the element leaves
        /// this field null.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public byte[] GetProductImageResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductImagesRequest {
        [MessageBodyMember(Name="GetProductImages", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductImagesRequestBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetProductImagesRequestBody {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string brandAcronym;
        /// <summary>
        /// webPageIDs serializes as one webPageIDs element with an int child per entry. The list 5,
        /// 9 becomes two int elements holding 5 and 9. A null list is omitted; an empty list gives
        /// an empty webPageIDs element.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=1)]
        public ArrayOfInt webPageIDs;
        /// <summary>
        /// pixelSize is always written, even when 0, because EmitDefaultValue is left at its
        /// default.
        /// </summary>
        [DataMember(Order=2)]
        public int pixelSize;
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetProductImagesResponse {
        [MessageBodyMember(Name="GetProductImagesResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetProductImagesResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetProductImagesResponseBody {
        /// <summary>
        /// The result is a list of imageItem entries. Each entry pairs a SeriesID with its image
        /// bytes.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public ArrayOfImageItem GetProductImagesResult;
    }

    [MessageContract(IsWrapped=false)]
    public class GetServiceRequestRequest {
        [MessageBodyMember(Name="GetServiceRequest", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetServiceRequestRequestBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetServiceRequestRequestBody {
        /// <summary>
        /// parameters is passed through as one string, and this contract sets no format for it.
        /// Null leaves the element out.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string parameters;
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string appKey;
    }

    [MessageContract(IsWrapped=false)]
    public class GetServiceRequestResponse {
        [MessageBodyMember(Name="GetServiceRequestResponse", Namespace="http://www.photometry-data.example/", Order=0)]
        public GetServiceRequestResponseBody Body;
    }

    [DataContract(Namespace="http://www.photometry-data.example/")]
    public class GetServiceRequestResponseBody {
        /// <summary>
        /// The reply is a single string. It is null when the element is missing.
        /// </summary>
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string GetServiceRequestResult;
    }

    /// <summary>
    /// CollectionDataContract makes the serializer treat this List subclass as a collection. Each
    /// entry is written as an element named by ItemName inside the member's own element. Name fixes
    /// the schema type name whatever the class is called.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfBrandItem", Namespace="http://www.photometry-data.example/", ItemName="brandItem")]
    public class ArrayOfBrandItem : List<brandItem> {
    }

    /// <summary>
    /// Entries are written as productGroup elements. ItemName must match the element name the
    /// service uses, or entries in a reply would not be read into the list.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfProductGroup", Namespace="http://www.photometry-data.example/", ItemName="productGroup")]
    public class ArrayOfProductGroup : List<productGroup> {
    }

    /// <summary>
    /// Entries are written as productType elements under the collection's member element.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfProductType", Namespace="http://www.photometry-data.example/", ItemName="productType")]
    public class ArrayOfProductType : List<productType> {
    }

    /// <summary>
    /// This collection carries the webPageItem entries used by the search result.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfWebPageItem", Namespace="http://www.photometry-data.example/", ItemName="webPageItem")]
    public class ArrayOfWebPageItem : List<webPageItem> {
    }

    [CollectionDataContract(Name="ArrayOfDocumentItem", Namespace="http://www.photometry-data.example/", ItemName="documentItem")]
    public class ArrayOfDocumentItem : List<documentItem> {
    }

    [CollectionDataContract(Name="ArrayOfControlListItem", Namespace="http://www.photometry-data.example/", ItemName="controlListItem")]
    public class ArrayOfControlListItem : List<controlListItem> {
    }

    [CollectionDataContract(Name="ArrayOfImageItem", Namespace="http://www.photometry-data.example/", ItemName="imageItem")]
    public class ArrayOfImageItem : List<imageItem> {
    }

    /// <summary>
    /// Both GetBrandWithSeriesRequestBody and SearchWebpagesRequestBody send this list as their
    /// attributes member. The Name and ItemName strings are compared literally, so they must stay
    /// exactly as written.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfAttributetItem", Namespace="http://www.photometry-data.example/", ItemName="attributetItem")]
    public class ArrayOfAttributetItem : List<attributetItem> {
    }

    /// <summary>
    /// The integer entries go out as elements named int. For example, the list 3, 7 becomes two int
    /// elements holding 3 and 7, in list order.
    /// </summary>
    [CollectionDataContract(Name="ArrayOfInt", Namespace="http://www.photometry-data.example/", ItemName="int")]
    public class ArrayOfInt : List<int> {
    }

    /// <summary>
    /// The DataContract Name fixes the contract name webPageItem, independent of the CLR class
    /// name. The auto-properties are read and set through their accessors during serialization.
    /// </summary>
    [DataContract(Name="webPageItem", Namespace="http://www.photometry-data.example/")]
    public class webPageItem {
        /// <summary>
        /// WebpageID and PhotometryCount are ints without EmitDefaultValue false, so they are
        /// always sent. A page with no photometry still shows PhotometryCount as 0.
        /// </summary>
        [DataMember(Order=0)]
        public int WebpageID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string WebpageName { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string BrandAcronym { get; set; }
        [DataMember(Order=3)]
        public int PhotometryCount { get; set; }
        [DataMember(EmitDefaultValue=false, Order=4)]
        public string WebsiteURL { get; set; }
        [DataMember(EmitDefaultValue=false, Order=5)]
        public string BrandName { get; set; }
    }

    /// <summary>
    /// Every member is an optional string written in Order 0 through 6. A reply that leaves out,
    /// say, Features deserializes with that property null, and the other properties are still
    /// filled.
    /// </summary>
    [DataContract(Name="seriesDetails", Namespace="http://www.photometry-data.example/")]
    public class seriesDetails {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string BrandAcronym { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string SeriesName { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string Description { get; set; }
        [DataMember(EmitDefaultValue=false, Order=3)]
        public string ShortDescription { get; set; }
        [DataMember(EmitDefaultValue=false, Order=4)]
        public string Features { get; set; }
        [DataMember(EmitDefaultValue=false, Order=5)]
        public string Website { get; set; }
        [DataMember(EmitDefaultValue=false, Order=6)]
        public string ImageURL { get; set; }
    }

    /// <summary>
    /// SeriesID is written even when 0. ImageBlob is omitted when null; otherwise it is base64
    /// text, which grows about a third over the raw bytes.
    /// </summary>
    [DataContract(Name="imageItem", Namespace="http://www.photometry-data.example/")]
    public class imageItem {
        [DataMember(Order=0)]
        public int SeriesID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public byte[] ImageBlob { get; set; }
    }

    /// <summary>
    /// The members match controlItem in names, types and order. Separate contract names keep the
    /// list entry and the single-control result as distinct schema types.
    /// </summary>
    [DataContract(Name="controlListItem", Namespace="http://www.photometry-data.example/")]
    public class controlListItem {
        [DataMember(Order=0)]
        public int ControlID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string Catalog { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string Description { get; set; }
    }

    /// <summary>
    /// This is the single-control result of the GetControl reply. ControlID is always sent, while
    /// Catalog and Description are dropped when null.
    /// </summary>
    [DataContract(Name="controlItem", Namespace="http://www.photometry-data.example/")]
    public class controlItem {
        [DataMember(Order=0)]
        public int ControlID { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string Catalog { get; set; }
        [DataMember(EmitDefaultValue=false, Order=2)]
        public string Description { get; set; }
    }

    /// <summary>
    /// A Name and Value pair is sent inside ArrayOfAttributetItem. Each string is optional: with
    /// Name set and Value null, only the Name element is written for that entry.
    /// </summary>
    [DataContract(Name="attributetItem", Namespace="http://www.photometry-data.example/")]
    public class attributetItem {
        [DataMember(EmitDefaultValue=false, Order=0)]
        public string Name { get; set; }
        [DataMember(EmitDefaultValue=false, Order=1)]
        public string Value { get; set; }
    }
}
