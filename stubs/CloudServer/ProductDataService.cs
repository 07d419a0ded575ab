// Stand-in for the product-data service (VisualProductDataServiceSoap): answers each operation
// from data/catalog.xml and the files beside it (photometry, page image, product zip).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Threading.Tasks;
using System.Xml.Linq;
using IXRARIX.CloudServices.VisualPublicProdData;

namespace CloudServer
{
    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Multiple)]
    public class ProductDataService : VisualProductDataServiceSoap
    {
        private readonly CloudHost host;
        private readonly XElement catalog;

        public ProductDataService(CloudHost host)
        {
            this.host = host;
            catalog = XDocument.Load(Path.Combine(host.DataFolder, "catalog.xml")).Root;
        }

        #region catalog lookups
        private static string A(XElement e, string name) { return (string)e.Attribute(name) ?? ""; }
        private static int I(XElement e, string name) { return (int?)e.Attribute(name) ?? 0; }
        private static bool Is(string filter, string value) { return string.IsNullOrEmpty(filter) || string.Equals(filter, value, StringComparison.OrdinalIgnoreCase); }
        private byte[] FileOf(XElement e, string attr) { string f = A(e, attr); return f == "" ? null : File.ReadAllBytes(Path.Combine(host.DataFolder, f)); }

        private XElement Brand(string acronym) { return catalog.Elements("brand").FirstOrDefault(b => Is(acronym, A(b, "acronym"))); }
        /// <summary>Pages of a brand (or of all brands when the acronym is empty).</summary>
        private IEnumerable<XElement> Pages(string acronym) { return catalog.Elements("brand").Where(b => Is(acronym, A(b, "acronym"))).Descendants("page"); }
        private XElement Page(int id) { return catalog.Descendants("page").FirstOrDefault(p => I(p, "id") == id); }
        private XElement PageByName(string acronym, string name) { return Pages(acronym).FirstOrDefault(p => Is(name, A(p, "name"))); }
        private XElement Photometry(Func<XElement, bool> match) { return catalog.Descendants("photometry").FirstOrDefault(match); }

        private static brandItem ToBrand(XElement b, brandItem item)
        {
            item.Acronym = A(b, "acronym"); item.BrandName = A(b, "name"); item.Description = A(b, "description");
            item.WebSite = A(b, "website"); item.LogoURL = A(b, "logo"); item.ProductType = ProductTypes.luminaire;
            item.isAvailableInVisual = true; item.CreatedDateTime = new DateTime(2020, 1, 1);
            return item;
        }

        private static webPageItem ToPage(XElement p)
        {
            return new webPageItem { WebpageID = I(p, "id"), WebpageName = A(p, "name"), BrandAcronym = A(p.Ancestors("brand").First(), "acronym"), PhotometryCount = p.Elements("photometry").Count(), WebsiteURL = A(p, "website") };
        }

        private ArrayOfProductGroup Groups(XElement b, string group, string type)
        {
            var groups = new ArrayOfProductGroup();
            foreach (var g in b.Elements("group").Where(g => Is(group, A(g, "name"))))
            {
                var types = new ArrayOfProductType();
                foreach (var t in g.Elements("type").Where(t => Is(type, A(t, "name"))))
                {
                    var pages = new ArrayOfWebPageItem();
                    pages.AddRange(t.Elements("page").Select(ToPage));
                    types.Add(new productType { ProductType = A(t, "name"), WebpageList = pages });
                }
                groups.Add(new productGroup { GroupName = A(g, "name"), ProductTypes = types });
            }
            return groups;
        }

        private photometryFile ToPhotometryFile(XElement f)
        {
            if (f == null) return null;
            XElement page = f.Parent, brand = page.Ancestors("brand").First();
            var docs = new ArrayOfDocumentListItem();
            docs.AddRange(page.Elements("document").Select(d => new documentListItem { DocID = I(d, "id"), DocType = (docTypes)Enum.Parse(typeof(docTypes), A(d, "type")), Name = A(d, "name"), URL = A(d, "url") }));
            return new photometryFile
            {
                PhotometryID = I(f, "id"), PhotometryGUID = A(f, "guid"), Catalog = A(f, "catalog"), Description = A(f, "description"),
                Lamp = A(f, "lamp"), LampLumens = (double?)f.Attribute("lumens") ?? 0, Distribution = A(f, "distribution"), Modified = new DateTime(2020, 1, 1),
                FileBlob = FileOf(f, "file"), Documents = docs, BrandAcronym = A(brand, "acronym"), Brand = A(brand, "name"),
                WebpageID = I(page, "id"), Webpage = A(page, "name"), WebsiteURL = A(page, "website"), IsValid = true,
            };
        }
        #endregion

        public GetBrandsResponse GetBrands(GetBrandsRequest request)
        {
            var list = new ArrayOfBrandItem();
            // A "VL_" key asks for the admin brand lists (022's browse tree); the sample data has none.
            if (!(request.Body.appKey ?? "").StartsWith("VL_"))
                list.AddRange(catalog.Elements("brand").Select(b => ToBrand(b, new brandItem())));
            return new GetBrandsResponse { Body = new GetBrandsResponseBody { GetBrandsResult = list } };
        }

        public GetBrandResponse GetBrand(GetBrandRequest request)
        {
            var b = Brand(request.Body.brandAcronym);
            return new GetBrandResponse { Body = new GetBrandResponseBody { GetBrandResult = b == null ? null : ToBrand(b, new brandItem()) } };
        }

        public GetBrandWithWebpagesResponse GetBrandWithWebpages(GetBrandWithWebpagesRequest request)
        {
            var q = request.Body;
            var b = Brand(q.brandAcronym);
            brandWithWebpages r = null;
            if (b != null) { r = (brandWithWebpages)ToBrand(b, new brandWithWebpages()); r.ProductGroups = Groups(b, q.productGroup, q.productType); }
            return new GetBrandWithWebpagesResponse { Body = new GetBrandWithWebpagesResponseBody { GetBrandWithWebpagesResult = r } };
        }

        public GetBrandProductTypesResponse GetBrandProductTypes(GetBrandProductTypesRequest request)
        {
            var q = request.Body;
            var b = Brand(q.brandAcronym);
            return new GetBrandProductTypesResponse { Body = new GetBrandProductTypesResponseBody { GetBrandProductTypesResult = b == null ? new ArrayOfProductGroup() : Groups(b, q.productGroup, q.productType) } };
        }

        public SearchWebpagesResponse SearchWebpages(SearchWebpagesRequest request)
        {
            var q = request.Body;
            string text = (q.searchText ?? "").ToLowerInvariant();
            var list = new ArrayOfWebPageItem();
            list.AddRange(Pages(q.brandAcronym).Where(p => (A(p, "name") + " " + A(p, "description")).ToLowerInvariant().Contains(text)).Take(q.maxResultCount > 0 ? q.maxResultCount : int.MaxValue).Select(ToPage));
            return new SearchWebpagesResponse { Body = new SearchWebpagesResponseBody { SearchWebpagesResult = list } };
        }

        public GetWebpageByNomenclatureResponse GetWebpageByNomenclature(GetWebpageByNomenclatureRequest request)
        {
            var p = PageByName(request.Body.brandAcronym, request.Body.nomenclature);
            return new GetWebpageByNomenclatureResponse { Body = new GetWebpageByNomenclatureResponseBody { GetWebpageByNomenclatureResult = p == null ? null : ToPage(p) } };
        }

        public GetWebpageByIDResponse GetWebpageByID(GetWebpageByIDRequest request)
        {
            var p = Page(request.Body.webpageID);
            return new GetWebpageByIDResponse { Body = new GetWebpageByIDResponseBody { GetWebpageByIDResult = p == null ? null : ToPage(p) } };
        }

        public GetSeriesDetailsAndAttributesByNomenclatureResponse GetSeriesDetailsAndAttributesByNomenclature(GetSeriesDetailsAndAttributesByNomenclatureRequest request)
        {
            var p = PageByName(request.Body.brandAcronym, request.Body.nomenclature);
            seriesDetails d = p == null ? null : new seriesDetails
            {
                BrandAcronym = A(p.Ancestors("brand").First(), "acronym"), SeriesName = A(p, "name"), Description = A(p, "description"),
                ShortDescription = A(p, "short"), Features = A(p, "features"), Website = A(p, "website"),
            };
            return new GetSeriesDetailsAndAttributesByNomenclatureResponse { Body = new GetSeriesDetailsAndAttributesByNomenclatureResponseBody { GetSeriesDetailsAndAttributesByNomenclatureResult = d } };
        }

        public GetDocumentsByNomenclatureResponse GetDocumentsByNomenclature(GetDocumentsByNomenclatureRequest request)
        {
            var q = request.Body;
            var list = new ArrayOfDocumentItem();
            var p = PageByName(q.brandAcronym, q.nomenclature);
            if (p != null)
                list.AddRange(p.Elements("document").Select(d => new documentItem { DocID = I(d, "id"), SeriesID = I(p, "id"), DocType = (docTypes)Enum.Parse(typeof(docTypes), A(d, "type")), Filename = A(d, "name"), URL = A(d, "url") })
                    .Where(d => q.documentType == docTypes.ALL || d.DocType == q.documentType));
            return new GetDocumentsByNomenclatureResponse { Body = new GetDocumentsByNomenclatureResponseBody { GetDocumentsByNomenclatureResult = list } };
        }

        public GetOptionValuesByNomenclatureResponse GetOptionValuesByNomenclature(GetOptionValuesByNomenclatureRequest request)
        {
            var list = new ArrayOfOptionValueGroup();
            var p = PageByName(request.Body.brandAcronym, request.Body.nomenclature);
            if (p != null)
                foreach (var g in p.Elements("option").GroupBy(o => A(o, "group")))
                {
                    var values = new ArrayOfOptionValue();
                    values.AddRange(g.Select((o, i) => new optionValue { ID = i + 1, SortOrder = i, Value = A(o, "value") }));
                    list.Add(new optionValueGroup { ID = list.Count + 1, SortOrder = list.Count, GroupName = g.Key, GroupShortName = g.Key, Values = values });
                }
            return new GetOptionValuesByNomenclatureResponse { Body = new GetOptionValuesByNomenclatureResponseBody { GetOptionValuesByNomenclatureResult = list } };
        }

        public GetPhotometryListResponse GetPhotometryList(GetPhotometryListRequest request)
        {
            var q = request.Body;
            string text = (q.searchText ?? "").ToLowerInvariant();
            var list = new ArrayOfPhotometryListItem();
            foreach (var f in catalog.Descendants("photometry").Where(f => q.seriesID == 0 || I(f.Parent, "id") == q.seriesID))
            {
                var pf = ToPhotometryFile(f);
                if ((pf.Catalog + " " + pf.Description).ToLowerInvariant().Contains(text))
                    list.Add(new photometryListItem { PhotometryID = pf.PhotometryID, BrandAcronym = pf.BrandAcronym, Catalog = pf.Catalog, Description = pf.Description, Lamp = pf.Lamp, LampLumens = pf.LampLumens, Distribution = pf.Distribution, Modified = pf.Modified, WebpageID = pf.WebpageID, Webpage = pf.Webpage, WebSiteURL = pf.WebsiteURL });
            }
            return new GetPhotometryListResponse { Body = new GetPhotometryListResponseBody { GetPhotometryListResult = list } };
        }

        public GetPhotometryByProductGUIDResponse GetPhotometryByProductGUID(GetPhotometryByProductGUIDRequest request)
        {
            var f = Photometry(x => string.Equals(A(x, "guid"), request.Body.GUID, StringComparison.OrdinalIgnoreCase));
            return new GetPhotometryByProductGUIDResponse { Body = new GetPhotometryByProductGUIDResponseBody { GetPhotometryByProductGUIDResult = ToPhotometryFile(f) } };
        }

        public GetPhotometryByIDResponse GetPhotometryByID(GetPhotometryByIDRequest request)
        {
            var f = Photometry(x => I(x, "id") == request.Body.photomID);
            return new GetPhotometryByIDResponse { Body = new GetPhotometryByIDResponseBody { GetPhotometryByIDResult = ToPhotometryFile(f) } };
        }

        public GetControlsListResponse GetControlsList(GetControlsListRequest request)
        {
            var list = new ArrayOfControlListItem();
            list.AddRange(catalog.Descendants("control").Where(c => request.Body.seriesID == 0 || I(c.Parent, "id") == request.Body.seriesID)
                .Select(c => new controlListItem { ControlID = I(c, "id"), Catalog = A(c, "catalog"), Description = A(c, "description") }));
            return new GetControlsListResponse { Body = new GetControlsListResponseBody { GetControlsListResult = list } };
        }

        public GetControlResponse GetControl(GetControlRequest request)
        {
            var c = catalog.Descendants("control").FirstOrDefault(x => I(x, "id") == request.Body.controlID);
            return new GetControlResponse { Body = new GetControlResponseBody { GetControlResult = c == null ? null : new controlItem { ControlID = I(c, "id"), Catalog = A(c, "catalog"), Description = A(c, "description") } } };
        }

        public GetProductZipFileResponse GetProductZipFile(GetProductZipFileRequest request)
        {
            var p = PageByName(request.Body.BrandAcronym, request.Body.WebPageName);
            return new GetProductZipFileResponse { Body = new GetProductZipFileResponseBody { GetProductZipFileResult = p == null ? null : FileOf(p, "zip") } };
        }

        public GetProductImageResponse GetProductImage(GetProductImageRequest request)
        {
            var p = Page(request.Body.webpageID) ?? Page(request.Body.seriesID);
            return new GetProductImageResponse { Body = new GetProductImageResponseBody { GetProductImageResult = p == null ? null : FileOf(p, "image") } };
        }

        public GetProductImagesResponse GetProductImages(GetProductImagesRequest request)
        {
            var ids = request.Body.webPageIDs;
            var list = new ArrayOfImageItem();
            list.AddRange(Pages(request.Body.brandAcronym).Where(p => ids == null || ids.Count == 0 || ids.Contains(I(p, "id")))
                .Select(p => new imageItem { SeriesID = I(p, "id"), ImageBlob = FileOf(p, "image") }));
            return new GetProductImagesResponse { Body = new GetProductImagesResponseBody { GetProductImagesResult = list } };
        }

        public GetServiceRequestResponse GetServiceRequest(GetServiceRequestRequest request)
        {
            host.Record("service request", request.Body.parameters);
            return new GetServiceRequestResponse { Body = new GetServiceRequestResponseBody { GetServiceRequestResult = "" } };
        }

        public Task<GetBrandsResponse> GetBrandsAsync(GetBrandsRequest r) { return Task.FromResult(GetBrands(r)); }
        public Task<GetBrandResponse> GetBrandAsync(GetBrandRequest r) { return Task.FromResult(GetBrand(r)); }
        public Task<GetBrandWithWebpagesResponse> GetBrandWithWebpagesAsync(GetBrandWithWebpagesRequest r) { return Task.FromResult(GetBrandWithWebpages(r)); }
        public Task<GetBrandProductTypesResponse> GetBrandProductTypesAsync(GetBrandProductTypesRequest r) { return Task.FromResult(GetBrandProductTypes(r)); }
        public Task<SearchWebpagesResponse> SearchWebpagesAsync(SearchWebpagesRequest r) { return Task.FromResult(SearchWebpages(r)); }
        public Task<GetWebpageByNomenclatureResponse> GetWebpageByNomenclatureAsync(GetWebpageByNomenclatureRequest r) { return Task.FromResult(GetWebpageByNomenclature(r)); }
        public Task<GetWebpageByIDResponse> GetWebpageByIDAsync(GetWebpageByIDRequest r) { return Task.FromResult(GetWebpageByID(r)); }
        public Task<GetSeriesDetailsAndAttributesByNomenclatureResponse> GetSeriesDetailsAndAttributesByNomenclatureAsync(GetSeriesDetailsAndAttributesByNomenclatureRequest r) { return Task.FromResult(GetSeriesDetailsAndAttributesByNomenclature(r)); }
        public Task<GetDocumentsByNomenclatureResponse> GetDocumentsByNomenclatureAsync(GetDocumentsByNomenclatureRequest r) { return Task.FromResult(GetDocumentsByNomenclature(r)); }
        public Task<GetOptionValuesByNomenclatureResponse> GetOptionValuesByNomenclatureAsync(GetOptionValuesByNomenclatureRequest r) { return Task.FromResult(GetOptionValuesByNomenclature(r)); }
        public Task<GetPhotometryListResponse> GetPhotometryListAsync(GetPhotometryListRequest r) { return Task.FromResult(GetPhotometryList(r)); }
        public Task<GetPhotometryByProductGUIDResponse> GetPhotometryByProductGUIDAsync(GetPhotometryByProductGUIDRequest r) { return Task.FromResult(GetPhotometryByProductGUID(r)); }
        public Task<GetPhotometryByIDResponse> GetPhotometryByIDAsync(GetPhotometryByIDRequest r) { return Task.FromResult(GetPhotometryByID(r)); }
        public Task<GetControlsListResponse> GetControlsListAsync(GetControlsListRequest r) { return Task.FromResult(GetControlsList(r)); }
        public Task<GetControlResponse> GetControlAsync(GetControlRequest r) { return Task.FromResult(GetControl(r)); }
        public Task<GetProductZipFileResponse> GetProductZipFileAsync(GetProductZipFileRequest r) { return Task.FromResult(GetProductZipFile(r)); }
        public Task<GetProductImageResponse> GetProductImageAsync(GetProductImageRequest r) { return Task.FromResult(GetProductImage(r)); }
        public Task<GetProductImagesResponse> GetProductImagesAsync(GetProductImagesRequest r) { return Task.FromResult(GetProductImages(r)); }
        public Task<GetServiceRequestResponse> GetServiceRequestAsync(GetServiceRequestRequest r) { return Task.FromResult(GetServiceRequest(r)); }
    }
}
