/*
 * Defines the property objects that can be attached to products, each tagged by its constructor
 * with a Kind and a display name. It also holds the rule type used in per-wire rule tables and a
 * small store of PDF document choices keyed by lowercased catalog. LogPDFSelection loads its JSON
 * file once in the constructor and changes its dictionary in memory through SaveSelection. It
 * writes the dictionary back only when Save is called, so selections with no later Save are not
 * kept. If loading fails the dictionary stays null, and the store's methods then do nothing or
 * return null.
 */
using System.Collections.Generic;
using IXRARIX.BaseDesigner.Drawing;
using System.ComponentModel;
using System;

namespace IXRARIX.BaseDesigner.Products
{
    /// <summary>
    /// Base of all extensible properties on the instance info
    /// </summary>
    public abstract class DeviceProperties
    {
        /// <summary>
        /// Every device property must have one of these values. When deserializing the properties on load, the reader will look for a certain one of these kinds and instantiate the matching property object
        /// </summary>
        public enum Kind
        {
            Electrical,
            Connectivity,
            Occupancy,
            /// <summary>
            /// NLSP
            /// </summary>
            Relay,
            Luminaire,
            Wire,
            RiserAttributes,
            Panel
        };
        /// <summary>
        /// The type of device property object that this is. Used to determine which properties should be instnatiated at load time
        /// </summary>
        public Kind PropertyType;
        /// <summary>
        /// The human readable name used to identify what kind of property this is
        /// </summary>
        public string Name = "Unknown";
        protected DeviceProperties()
        {

        }
    }
    /// <summary>
    /// PDF catalog selections
    /// </summary>
    public class LogPDFSelection : IPDFSelectionLogger
    {
        private string jsonFile;
        private Dictionary<string, ProductWebDocument> lookup;
        public LogPDFSelection(string jsonLocation)
        {
            // The location is joined by plain concatenation, so it must end with its own path
            // separator.
            jsonFile = jsonLocation + @"pdfSelections.json";
            Open();
        }
        public void SaveSelection(string catalog, ProductWebDocument doc)
        {
            if (lookup != null)
            {
                if (!string.IsNullOrEmpty(catalog) && doc != null)
                {
                    lookup[catalog.ToLowerInvariant()] = doc;
                }
            }
        }
        public ProductWebDocument GetLastSelection(string catalog)
        {
            // catalog must be non-null because it is lowercased before the lookup. Keys were
            // lowercased when saved, so the lookup ignores case.
            if (lookup != null && lookup.ContainsKey(catalog.ToLowerInvariant()))
            {
                return lookup[catalog.ToLowerInvariant()];
            }
            return null;
        }
        /// <summary>
        /// A missing file, or one that deserializes to null, starts an empty dictionary. A read or
        /// parse exception leaves lookup null.
        /// </summary>
        private void Open()
        {
            if (!string.IsNullOrEmpty(jsonFile))
            {
                if (System.IO.File.Exists(jsonFile))
                {
                    try
                    {
                        using (System.IO.StreamReader read = new System.IO.StreamReader(jsonFile))
                        {
                            Dictionary<string, ProductWebDocument> temp = Newtonsoft.Json.JsonConvert.DeserializeObject<Dictionary<string, ProductWebDocument>>(read.ReadToEnd());
                            if (temp != null)
                            {
                                lookup = temp;
                            }
                            else
                            {
                                lookup = new Dictionary<string, ProductWebDocument>();
                            }
                        }
                    }
                    catch
                    {
                        lookup = null;
                    }
                }
                else
                {
                    lookup = new Dictionary<string, ProductWebDocument>();
                }
            }
            else
            {
                lookup = new Dictionary<string, ProductWebDocument>();
            }
        }
        public void Save()
        {
            try
            {
                // Deletes the old file and writes the whole current dictionary in its place. Any
                // exception is swallowed, so the caller gets no sign that the write failed.
                if (!string.IsNullOrEmpty(jsonFile) && lookup != null)
                {
                    if (System.IO.File.Exists(jsonFile))
                    {
                        System.IO.File.Delete(jsonFile);
                    }
                    using (System.IO.StreamWriter write = System.IO.File.CreateText(jsonFile))
                    {
                        Newtonsoft.Json.JsonSerializer ser = new Newtonsoft.Json.JsonSerializer();
                        ser.Serialize(write, lookup);
                    }
                }
            }
            catch
            {

            }
        }
    }
    public class LuminaireProperties : DeviceProperties
    {
        public LuminaireProperties()
        {
            // Defaults are LLF 1.0, empty photo data and GUID, and ParentProductID -1. Of the
            // properties below, only HasPole is browsable in the grid.
            PropertyType = Kind.Luminaire;
            Name = "Luminaire";
            LLF = 1.0;
            PhotoFileBase64 = string.Empty;
            VisualProductGUID = string.Empty;
            ParentProductID = -1;
        }
        [Browsable(false)]
        [DisplayName("Light Loss Factor")]
        [Category("Luminaire")]
        public double LLF { get; set; }
        [Browsable(false)]
        public int VisualID { get; set; }

        [Browsable(false)]
        [DisplayName("IES File")]
        [Category("Luminaire")]
        public string PhotoFileBase64 { get; set; }
        [Browsable(false)]
        public string VisualProductGUID { get; set; }
        [Browsable(true)]
        [DisplayName("Pole")]
        [Category("Luminaire")]
        public bool HasPole { get; set; }
        [Browsable(false)]
        public bool IsVisualSensor { get; set; }
        [Browsable(false)]
        public bool IsParent { get; set; }
        [Browsable(false)]
        public int ParentProductID { get; set; }
    }
    /// <summary>
    /// Used to keep track of each grid that is generated based off the catalog and fov/ring symbols
    /// </summary>
    public class OccupancySensorProperties : DeviceProperties
    {
        public OccupancySensorProperties()
        {
            PropertyType = Kind.Occupancy;
            Name = "Occupancy Sensor";
        }

        /// <summary>
        /// The constructor creates neither dictionary, so both are null until assigned.
        /// </summary>
        public Dictionary<int, Entity[]> RingSymbols;

        public Dictionary<int, Entity[]> FieldOfViewSymbols;
    }
    public class PanelProperties : DeviceProperties
    {
        public PanelProperties()
        {
            PropertyType = Kind.Panel;
            Name = "Panel";
        }
    }
    /// <summary>
    /// Stored as the dictionary values that LogPDFSelection serializes to and from JSON through
    /// these public properties.
    /// </summary>
    public class ProductWebDocument
    {
        /// <summary>
        /// Document ID on web
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// cleaned up version of filename.
        /// </summary>
        public string Filename { get; set; }
        /// <summary>
        /// URL on the web for the direct PDF download
        /// </summary>
        public string URL { get; set; }
    }
    /// <summary>
    /// Link to another relay
    /// </summary>
    public class RelayProperties : DeviceProperties
    {
        public RelayProperties()
        {
            PropertyType = Kind.Relay;
            Name = "Electrical Relay";
        }
    }
    public class RiserAttributeSetProperties : DeviceProperties
    {
        public enum AttributeSet
        {
            PN, PNLoad, PNLoadFixt, PNRelay4, PNPort8, ZoneTyp
        }
        public AttributeSet Attributes
        {
            get;
            set;
        }
        /// <summary>
        /// Only PNLoad has its own list, four zone names. Every other set, including either one the
        /// constructor can pick, gets PartNumber and Label.
        /// </summary>
        public string[] GetExpectedAttributes()
        {
            switch (Attributes)
            {
                case AttributeSet.PNLoad:
                    {
                        return new string[] { "Zone1", "Zone2", "Zone3", "Zone4" };
                    }
                default:
                    {
                        return new string[] { "PartNumber", "Label" };
                    }
            }
        }
        public RiserAttributeSetProperties(string catalog)
        {
            PropertyType = Kind.RiserAttributes;
            Name = "RiserAttributes";
            DetermineAttributeSetFromCatalog(catalog);
        }
        /// <summary>
        /// catalog must be non-null. The test is a lowercased substring match anywhere in the text,
        /// so "NBRG 8" gives PNPort8; every other catalog gets PN, and no other set is chosen here.
        /// </summary>
        private void DetermineAttributeSetFromCatalog(string catalog)
        {
            catalog = catalog.ToLowerInvariant();
            if (catalog.Contains("nbrg"))
            {
                Attributes = AttributeSet.PNPort8;
            }
            else
            {
                Attributes = AttributeSet.PN;
            }
        }
    }
    public class WireConnectionRule
    {
        public enum ConnectionTermination
        {
            Port, Splice
        }
        public enum ConnectionWire
        {
            CAT5, A4, DMX, LowVoltage, LineVoltage, USB
        }
        /// <summary>
        /// The initializer matters only for the private constructor; the public ones overwrite
        /// Count.
        /// </summary>
        public int Count { get; set; } = 1;

        /// <summary>
        /// Termination stays Port, the enum's first member, with this constructor.
        /// </summary>
        public WireConnectionRule(int count)
        {
            Count = count;
        }
        /// <summary>
        /// Being private, it leaves outside code to pass a count. An instance made through it keeps
        /// Count 1 and Termination Port.
        /// </summary>
        private WireConnectionRule() { }
        public WireConnectionRule(int count, ConnectionTermination termination)
        {
            Count = count;
            Termination = termination;
        }

        public ConnectionTermination Termination { get; set; }
        public string[] AllowedCatalogs { get; set; }
        public string[] DisallowedCatalogs { get; set; }
        public int DeviceDepthLimit { get; set; }
    }
}
