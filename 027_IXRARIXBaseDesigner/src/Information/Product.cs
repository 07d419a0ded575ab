/*
 * Describes one catalog product: its identity, catalog metadata, drawing blocks and files, and a
 * list of typed DeviceProperties attached to it. Properties are added through Set methods that
 * reuse an existing entry of the same type, so a list built only through them holds at most one
 * entry of each type. ResetDeviceProperties clears that list and rebuilds it from Type, Catalog
 * and Manufacturer through the Determine methods. Copies are made by serializing with protobuf-net
 * under a runtime type model and reading the bytes back. Static helpers derive short two-letter
 * label codes and wallstation status from catalog strings.
 */
using System;
using System.Collections.Generic;

using System.IO;

using IXRARIX.BaseDesigner.Drawing;
using System.Xml.Linq;
using System.ComponentModel;
using ProtoBuf;
using System.Drawing;
using System.Linq;
using IXRARIX.Common;
using ProtoBuf.Meta;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.Information
{
    /// <summary>
    /// Ordering goes by Label through CompareTo, so sorting a product list orders it by label.
    /// </summary>
    public class Product : IComparable<Product>
    {
        public enum ObjectType
        {
            Control = 0,
            Luminaire,
            Wire,
            Device,
            Receptacle,
            Switch
        }

        string _label;

        /// <summary>
        /// The id is set only here or through CopyProduct, because its setter is private.
        /// </summary>
        public Product(int id, ObjectType type, string label)
        {
            this.ID = id;
            this.Type = type;
            this.Label = label;
            this.Properties = new List<DeviceProperties>();
            // Gives every new product a placeholder 2D symbol, so Model2D starts non-null.
            this.DefaultSymbols();
            if (type == ObjectType.Control)
            {
                // A Control always starts with connectivity properties that allow one child.
                SetConnectivityProperties(1);
            }

        }

        /// <summary>
        /// Sets up only Properties, so GetProperty and the Set methods work on an object built this
        /// way; Label, Model2D and the other members stay unset.
        /// </summary>
        Product()
        {
            Properties = new List<DeviceProperties>();
        }

        [Browsable(false)]
        public int ID { get; private set; }
        public int ProductID { get; set; }

        [Browsable(false)]
        public ObjectType Type { get; set; }

        /// <summary>
        /// Assigning null is ignored and keeps the previous label; any other value is stored
        /// trimmed, so " SW1 " becomes "SW1".
        /// </summary>
        [Browsable(true), DisplayName("Product Label"), ReadOnly(false)]
        public string Label { get { return _label; } set { if (value != null) _label = value.Trim(); } }

        [Browsable(true), ReadOnly(true), DisplayName("Catalog"), Description("Add a longer description here")]
        public string Catalog { get; set; }

        [Browsable(false), ReadOnly(true)]
        public string Manufacturer { get; set; }

        [Browsable(false)]
        public string Series { get; set; }

        [Browsable(false)]
        public int SeriesID { get; set; }

        [Browsable(false), DisplayName("Description 1")]
        public string ShortDescription { get; set; }

        [Browsable(false), DisplayName("Description 2"), Description("Add a longer description here")]
        public string LongDescription { get; set; }

        [Browsable(false)]
        public string SpecSheetFile { get; set; } = "specsheet.pdf";

        [Browsable(false)]
        public bool UseWipeoutPlan { get; set; } = true;

        public string ProductPageURL;


        [Browsable(false)]
        public string DataPath { get; set; }

        [Browsable(false)]
        public DateTime Modified { get; set; }

        [Browsable(false)]
        public Dictionary<string, string> AdditionalAttributes { get; set; }

        [Browsable(true)]
        public string Category { get; set; }

        [Browsable(false)]
        public BlockDefinition Model2D { get; set; }

        [Browsable(false)]
        public BlockDefinition Model3D { get; set; }

        [Browsable(false)]
        public string Model2DFile { get; set; }

        [Browsable(false)]
        public string Model3DFile { get; set; }

        [Browsable(false)]
        public string SpecSheetURL { get; set; }

        [Browsable(false)]
        public ProductWebDocument[] LinkedSpecSheetFiles { get; set; }

        public BlockDefinition RiserModel { get; set; }

        [Browsable(false)]
        public string RiserModelFile { get; set; }

        [Browsable(false)]
        public string RevitModelFile { get; set; }

        public Entity[] Image { get; set; }

        [Browsable(false)]
        public string ImageFile { get; set; }

        public LayerManager Model2DLayers { get; set; }

        public LayerManager Model3DLayers { get; set; }

        public LayerManager ModelRiserLayers { get; set; }
       
        [Browsable(true), DisplayName("Emergency")]
        public bool IsEmergency { get; set; }

        [Browsable(true)]
        public List<DeviceProperties> Properties { get; set; }

        /// <summary>
        /// Creates a new Product by copying the one passed in
        /// </summary>
        /// <param name="id">New ID for new Product</param>
        /// <param name="prod">Product to copy</param>
        public static Product CopyProduct(int id, Product prod)
        {
            // Round-trips through ToByteArray and byteToObject, so the copy shares no serialized
            // members with prod. It returns null when the bytes cannot be read back.
            Product newProduct = byteToObject(prod.ToByteArray());
            if (newProduct != null)
                newProduct.ID = id;
            return newProduct;
        }

        public byte[] ToByteArray()
        {
            // Rebuilds the product and entity type model on each call, with the current versions
            // of both.
            RuntimeTypeModel typeModel = ProductManager.DefineProductMetaInfo(null, ProductManager.CurrentVersion);
            EntityManager.EntityManager.DefineEntityMetaInfo(typeModel, EntityManager.EntityManager.CurrentVersion);

            using (MemoryStream stream = new MemoryStream())
            {
                try
                {
                    typeModel.Serialize(stream, this);
                }
                catch (Exception)
                {
                }
                // If Serialize throws, the exception is discarded and the bytes written so far are
                // returned, which may be an empty array.
                return stream.ToArray();
            }
        }

        public static Product byteToObject(byte[] arr)
        {
            RuntimeTypeModel typeModel = ProductManager.DefineProductMetaInfo(null, ProductManager.CurrentVersion);
            EntityManager.EntityManager.DefineEntityMetaInfo(typeModel, EntityManager.EntityManager.CurrentVersion);

            using (MemoryStream stream = new MemoryStream(arr))
            {
                try
                {
                    // Any exception while reading returns null, and CopyProduct passes that null
                    // on.
                    return ProtoBuf.Serializer.Deserialize<Product>(stream);
                }
                catch (Exception)
                {
                    return null;
                }
            }
        }


        private void DefaultSymbols()
        {
            List<Entity> mySymbol = new List<Entity>();
            // A single rectangle entity serves as the placeholder symbol; the block definition is
            // created with id -1.
            IXRARIX.BaseDesigner.Drawing.Rectangle r = new IXRARIX.BaseDesigner.Drawing.Rectangle(1, new Vector3(), 2, 2);
            r.Style = new LineStyle(2, LineStyle.openGLStyles.SOLID);
            mySymbol.Add(r);

            this.Model2D = new BlockDefinition(-1, mySymbol.ToArray());
        }

        public Polyline GetWireLineStyle()
        {
            // Returns a style only for Wire products whose first 2D symbol entity is a Polyline;
            // every other case returns null.
            if (Type != ObjectType.Wire || Model2D == null || Model2D.Symbol == null || Model2D.Symbol.Length == 0 || !(Model2D.Symbol[0] is Polyline))
                return null;

            return Model2D.Symbol[0] as Polyline;
        }

        public int CompareTo(Product other)
        {
            // If the letter parts that StringHelper extracts from both labels are equal, the
            // integer parts are compared; otherwise the letter parts are compared as strings.
            // other must be non-null.
            if (StringHelper.LettersFromDirtyString(this.Label) == StringHelper.LettersFromDirtyString(other.Label))
            {
                return StringHelper.IntFromDirtyString(this.Label).CompareTo(StringHelper.IntFromDirtyString(other.Label));
            }
            else
            {
                return StringHelper.LettersFromDirtyString(this.Label).CompareTo(StringHelper.LettersFromDirtyString(other.Label));
            }
        }

        public XElement CreateXML()
        {
            // Null strings are written as empty attributes. Modified is written with
            // DateTime.ToString, so its text follows the current culture.
            return new XElement("Product", new XAttribute("ID", ID), new XAttribute("Type", Type),
                new XAttribute("Label", Label ?? string.Empty),
                new XAttribute("Catalog", Catalog ?? string.Empty),
                new XAttribute("Manufacturer", Manufacturer ?? string.Empty),
                new XAttribute("Series", Series ?? string.Empty),
                new XAttribute("SeriesID", SeriesID),
                new XAttribute("ShortDescription", ShortDescription ?? string.Empty),
                new XAttribute("LongDescription", LongDescription ?? string.Empty),
                new XAttribute("ProductID", ProductID),
                new XAttribute("ProductPageURL", ProductPageURL ?? string.Empty),
                new XAttribute("DataPath", DataPath ?? string.Empty),
                new XAttribute("Model2DFile", Model2DFile ?? string.Empty),
                new XAttribute("RiserModelFile", RiserModelFile ?? string.Empty),
                new XAttribute("ImageFile", ImageFile ?? string.Empty),
                new XAttribute("Modified", Modified.ToString()));
        }

        public T GetProperty<T>() where T : DeviceProperties
        {
            // Returns the first entry in list order that is a T, including subclasses of T, or
            // null if none is.
            foreach(var p in Properties)
            {
                if (p is T)
                    return p as T;
            }
            return null;
        }

        public void RemoveProperty<T>() where T : DeviceProperties
        {
            foreach (var p in Properties)
            {
                if (p is T)
                {
                    // Only the first match is removed. Returning at once also stops the foreach
                    // from going on over a list it has just changed, which would throw.
                    Properties.Remove(p);
                    return;
                }
            }
        }

        public static string FrescoLabelFromCatalog(string catalog)
        {
            // A null catalog throws here.
            string cat = catalog.ToLowerInvariant();
            // The tests run in order and the first match wins. For example, "EZDIN 1" contains
            // "ezdin" and gives "IO" before the "ez" prefix test is reached.
            if (cat.Contains("rb"))
                return "SW";
            else if (cat.Contains("avi") || cat.Contains("ezdin"))
                return "IO";
            else if (cat.Contains("lmp") || cat.Contains("dxt"))
                return "PL";
            else if (cat.Contains("7tsn") || cat.Contains(" wm"))
                return "TS";
            else if (cat.StartsWith("ez"))
                return "TS";

            // Every unmatched catalog gives "TS", the same code as the last two branches.
            return "TS";
        }

        public static string LCandDLabelFromCatalog(string catalog)
        {
            string cat = catalog.ToLowerInvariant();
            // Only the "xpa" and "pcell 3wi" prefixes give something other than "SH"; a null
            // catalog throws.
            if (cat.StartsWith("xpa"))
                return "XP";
            else if (cat.StartsWith("pcell 3wi"))
                return "PC";
            else if (cat.StartsWith("gr2001"))
                return "SH";
            return "SH";
        }

        public static string LableFromCatalog(string catalog)
        {
            // A null or empty catalog is returned as it is.
            if(!string.IsNullOrEmpty(catalog))
            {
                string cat = catalog.ToLowerInvariant();
                // Catalogs starting with "n" go through ordered substring tests, and the earliest
                // matching branch decides the code.
                if (cat.StartsWith("n"))
                {
                    // "pod" gives a switch code unless "gfx" is also present; a catalog with both
                    // falls through to the later branches.
                    if((cat.Contains("pod") && !cat.Contains("gfx")))
                        return "SW";
                    else if (cat.Contains("es"))
                    {
                        if (cat.Contains("7"))
                            return "OS";
                        else
                            return "PC";
                    }
                    else if (cat.Contains("wsx")|| cat.Contains("wsd"))
                        return "SO";
                    else if (cat.Contains("mr") || cat.Contains("mb") || cat.Contains("wv") || cat.Contains("hw") || cat.Contains("cm") || cat.Contains("rm"))
                    {
                        // Within this group, a photocell marker gives "PO" if the catalog also has
                        // 6, 9 or 10, and "PC" otherwise; without the marker the result is "OS".
                        if (cat.Contains("adc") || cat.Contains("pc") || cat.Contains("adcx"))
                        {
                            if (cat.Contains("6") || cat.Contains("9") || cat.Contains("10"))
                                return "PO";
                            else
                                return "PC";
                        }
                        else
                            return "OS";
                    }
                    else if (cat.Contains("nadr"))
                        return "AD";
                    else if (cat.Contains("ngwy"))
                        return "GW";
                    else if (cat.Contains("necy"))
                    {
                        if (cat.Contains("air"))
                            return "BG";
                        else
                            return "SC";
                    }
                    else if (cat.Contains("nbrg"))
                        return "BG";
                    else if (cat.StartsWith("nethsw"))
                        return "NS";
                    else if (cat.Contains("npp")|| cat.Contains("5 480") || cat.Contains("5 2p") || cat.Contains("sp") || cat.Contains("mp"))
                    {
                        // In the power-pack group, "er" or "shunt" gives "DE" if a "d" is present
                        // and "PE" otherwise. Without either, the dimming markers give "DP" and
                        // everything else gives "PP".
                        if (cat.Contains("er") || cat.Contains("shunt"))
                        {
                            if (cat.Contains("d") || cat.Contains("ds") )
                                return "DE";
                            else
                                return "PE";
                        }
                        else if(cat.Contains("lvr") || cat.Contains("d") || cat.Contains("ds") || cat.Contains("pcd"))
                            return "DP";
                        else return "PP";
                    }
                    else if (cat.Contains("ps"))
                        return "PS";
                    else if (cat.Contains("panel") || cat.StartsWith("arp"))
                        return "PL";
                    else if (cat.Contains("nio") || cat.Contains("nar") || cat.Contains("nshade"))
                        return "NI";
                    else if(cat.Contains("gfx"))
                        return "GX";
                   

                }
                else
                {
                    // For catalogs that do not start with "n", a few direct prefixes are checked
                    // before the recursive retries below.
                    if (cat.StartsWith("arpa") || cat.StartsWith("lsa aps"))
                        return "PC";
                    else if (cat.StartsWith("arp"))
                        return "PL";
                    else if(cat.StartsWith("lvks"))
                        return "KS";
                    else if (cat.StartsWith("r"))
                    {
                        // Retries with the leading "r" replaced by "n". For example, "rmr adc"
                        // becomes "nmr adc", which matches the "mr" and "adc" branches and gives
                        // "PC". Each recursive call starts with "n", so it never recurses again.
                        string nSwappedLabel = LableFromCatalog("n" + cat.Substring(1));
                        // An unmatched recursive call returns its own argument. A length of 2 is
                        // therefore taken to mean that a code matched, which holds when the
                        // argument is longer than two characters.
                        if (nSwappedLabel.Length == 2)
                            return nSwappedLabel;
                    }
                    // Second retry: the catalog with "n" put in front, accepted under the same
                    // length rule.
                    string nPrefixedLabel = LableFromCatalog("n" + cat);
                    if(nPrefixedLabel.Length == 2)
                        return nPrefixedLabel;
                    if(cat.Contains("pts"))
                        return "SW";
                    // A catalog that does not start with "n" always ends with a two-letter-length
                    // result, with "OS" as the last fallback.
                    return "OS";
                }
                // An "n" catalog that matches no branch is returned in its original case.
                return catalog;
            }
            return catalog;
        }

        public void DetermineLuminaireProperties()
        {
            // Only luminaires get luminaire properties; for other types this does nothing.
            if (this.Type == ObjectType.Luminaire)
                SetLuminaireProperties();
        }

        public LuminaireProperties  SetLuminaireProperties()
        {
            // Reuses an existing entry, so repeated calls never add a second one.
            var prop = GetProperty<LuminaireProperties>();
            if (prop != null)
            {
                return prop;
            }

            LuminaireProperties properties = new LuminaireProperties();
            Properties.Add(properties);

            return properties;
        }

        public void DetermineIsEmergency()
        {
            // Acts only for one of two manufacturer names (compared in lower case) and a catalog
            // containing "er" or "shunt". It sets the flag but never clears it.
            if (Manufacturer != null && (Manufacturer.ToLowerInvariant() == "sensor switch" || Manufacturer.ToLowerInvariant() == "nlight") && Catalog != null)
                if(Catalog.ToLowerInvariant().Contains("er") || Catalog.ToLowerInvariant().Contains("shunt"))
                {
                    IsEmergency = true;
                    if (Model2D != null)
                        if (Model2D.Symbol != null)
                        {
                            foreach (Entity e in Model2D.Symbol)
                            {
                                // Every entity in the 2D symbol is recolored red to mark the
                                // emergency product.
                                e.Color = System.Drawing.Color.Red;
                            }
                        }
                }
        }

        public void DetermineRelayProperties()
        {
            if(this.Type == ObjectType.Control)
            {
                // Relay properties are added only for Control products whose catalog starts with
                // "npp" or "nsp", ignoring case.
                if (Catalog!=null && (Catalog.ToLowerInvariant().StartsWith("npp") || Catalog.ToLowerInvariant().StartsWith("nsp")))
                    SetRelayProperties();
            }
        }

        public void DeterminePanelProperties()
        {
            if (this.Type == ObjectType.Control)
            {
                // The "arp " prefix includes its trailing space, so "arpa" catalogs do not match
                // it.
                if (Catalog != null && (Catalog.ToLowerInvariant().StartsWith("npanel") || Catalog.ToLowerInvariant().StartsWith("arp ") || Catalog.ToLowerInvariant().StartsWith("lmp")))
                    SetPanelProperties();
            }
        }

        public ConnectivityProperties SetConnectivityProperties(int maxChildren, bool isNetwork = false, bool isnLight = true)
        {
            var prop = GetProperty<ConnectivityProperties>();
            if (prop != null)
            {
                // An existing entry is updated in place. Its advanced wire rules are recomputed
                // only when they are still null.
                prop.MaxChildren = maxChildren;
                prop.IsNetworkLevel = isNetwork;
                prop.IsnLight = isnLight;
                if (prop.WireConnectionRules == null)
                    DetermineConnectivityProperties.SetAdvConnectionProperties(this);
                return prop;
            }

            // Argument order here is isNetwork, maxChildren, isnLight, which differs from this
            // method's own parameter order.
            ConnectivityProperties properties = new ConnectivityProperties(isNetwork,maxChildren,isnLight);

            // Advanced rules are set after the new property is added, so
            // SetAdvConnectionProperties can find this instance through GetProperty.
            Properties.Add(properties);
            DetermineConnectivityProperties.SetAdvConnectionProperties(this);

            return properties;
        }

        public void ResetDeviceProperties()
        {
            // Clears every property first, so each Determine call below builds its entry fresh
            // instead of updating an old one.
            Properties.Clear();
            // Connectivity is determined first, before the relay, luminaire, panel and emergency
            // checks.
            DetermineConnectivityProperties.ForProduct(this);
            DetermineRelayProperties();
            DetermineLuminaireProperties();
            DeterminePanelProperties();
            // Sets IsEmergency only to true, so a product already flagged keeps the flag after a
            // reset.
            DetermineIsEmergency();
        }

        public bool IsNetworkLevel()
        {
            ConnectivityProperties properties = GetProperty<ConnectivityProperties>();
            // Returns false when the product has no connectivity properties.
            return properties != null && properties.IsNetworkLevel;
        }

        public bool IsnLightEnabled()
        {
            ConnectivityProperties properties = GetProperty<ConnectivityProperties>();
            return properties != null && properties.IsnLight;
        }

        public bool IsWallstation()
        {
            return IsWallstation(Catalog);
        }
        public static bool IsWallstation(string catalog)
        {
            // A null catalog throws here.
            var label = catalog.ToLower();

            // "wsx" and "wsd" match anywhere in the catalog, while "wv" and "nwv" must be
            // prefixes.
            if (label.Contains("wsx") || label.Contains("wsd"))
                return true;
            else if (label.StartsWith("wv") || label.StartsWith("nwv"))
                return true;
            return false;
        }

        public bool IsGateway()
        {
            ConnectivityProperties properties = GetProperty<ConnectivityProperties>();
            // The catalog is checked only for network-level products, so Catalog is read only in
            // that case.
            if (properties != null && properties.IsNetworkLevel)
            {
                var label = Catalog.ToLower();
                if (label.Contains("ngwy") || label.Contains("necy"))
                    return true;
            }
            return false;
        }

        public OccupancySensorProperties SetOccupancySensorProperties(Dictionary<int, Entity[]> ring, Dictionary<int, Entity[]> fieldOfView)
        {
            var prop = GetProperty<OccupancySensorProperties>();
            if (prop != null)
            {
                // An existing entry has both symbol dictionaries replaced, not merged.
                prop.RingSymbols = ring;
                prop.FieldOfViewSymbols = fieldOfView;
                return prop;
            }

            OccupancySensorProperties properties = new OccupancySensorProperties();
            properties.RingSymbols = ring;
            properties.FieldOfViewSymbols = fieldOfView;
            Properties.Add(properties);

            return properties;
        }

        public RelayProperties SetRelayProperties()
        {
            // Like the other Set methods, this returns the existing entry rather than adding a
            // duplicate.
            var prop = GetProperty<RelayProperties>();
            if (prop != null)
            {
                return prop;
            }

            RelayProperties properties = new RelayProperties();
            Properties.Add(properties);

            return properties;
        }

        public bool HasRelayProperty()
        {
            if (GetProperty<RelayProperties>() != null)
                return true;
            return false;
        }

        public bool HasPanelProperty()
        {
            if (GetProperty<PanelProperties>() != null)
                return true;
            return false;
        }

        PanelProperties SetPanelProperties()
        {
            // Private, and reached through DeterminePanelProperties; a product keeps at most one
            // panel entry when it is added this way.
            var prop = GetProperty<PanelProperties>();
            if (prop != null)
            {
                return prop;
            }

            PanelProperties properties = new PanelProperties();
            Properties.Add(properties);

            return properties;
        }
    }
}
