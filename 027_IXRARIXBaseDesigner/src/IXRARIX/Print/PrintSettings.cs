/*
 * Holds one print job's page settings (printer, paper, orientation, size, margins, copies and unit
 * of measure) and saves or restores most of them as a printsettings XML element through XMLHelper.
 * The constructor sets fixed defaults and then checks whether the default printer offers a paper
 * of 3600 by 4800, which replaces the default paper when it is found. When the printer name is
 * empty, it resolves to the system default printer on first read.
 */
using System;
using System.Drawing.Printing;
using System.Xml;

using IXRARIX.Common;

namespace IXRARIX.Print
{
    public class PrintSettings
    {
        #region Logic Enums
        public enum PageOrients
        {
            Portrait, // Use page.PortraitWidth and page.PortraitHeight
            LandScape //Use page.LandscapeWidth and page.LandscapeHeight
        }

        public enum PageSelectionSources
        {
            PrinterPaper,
            Custom
        }

        public enum UOMs
        {
            English,
            Metric
        }
        #endregion

        #region Properties
        private string _PrinterName = "";
        public string PrinterName
        {
            get
            {
                // Because a null or empty name is replaced on the next read, assigning an empty
                // string means "use the default printer".
                if (string.IsNullOrEmpty(_PrinterName))
                    _PrinterName = GetDefaultPrinter();
                return _PrinterName;
            }
            set { _PrinterName = value; }
        }

        public string PaperName { get; set; }
        public bool CustomPaper { get; set; }
        public bool LandScape { get; set; }
        public int PageWidth { get; set; }
        public int PageHeight { get; set; }
        public int MarginTop { get; set; }
        public int MarginBottom { get; set; }
        public int MarginLeft { get; set; }
        public int MarginRight { get; set; }
        public int Copies { get; set; }

        /// <summary>
        /// Only this setter updates distMult and distAbbrv, so the field initialisers below must
        /// match English, which is the starting unit.
        /// </summary>
        protected UOMs m_UnitOfMesaure = UOMs.English;
        public UOMs UnitOfMesaure
        {
            get { return m_UnitOfMesaure; }
            set
            {
                m_UnitOfMesaure = value;
                switch(m_UnitOfMesaure){
                    case UOMs.Metric:
                        distMult = 25.4;	// set factor to convert screen pixels to inches.
                        distAbbrv = "mm";	// abbreviation or inches.
                        distAbbrv = "";	// abbreviation or inches.
                        break;
                    case UOMs.English:
                        distMult = 1.0;	// set factor to convert screen pixels to inches.
                        distAbbrv = "\"";	// abbreviation or inches.
                        break;
                }
            }
        }

        protected Int32 minMargin = 25;
        protected string distAbbrv = "\"";
        public double distMult = 1.0;
        #endregion

        #region Constructors
        public PrintSettings()
        {
            // These values remain if the printer has no matching paper: an E size sheet of 3400 by
            // 4400, in landscape, with one copy.
            LandScape = true;
            MarginTop = 25;
            MarginBottom = 25;
            MarginLeft = 25;
            MarginRight = 25;
            PaperName = "E Size Sheet";
            PageWidth = 3400;
            PageHeight = 4400;
            Copies = 1;
            System.Drawing.Printing.PrintDocument doc = new System.Drawing.Printing.PrintDocument();
            // The PrintDocument is used only to read the default printer's paper list; only the
            // values copied onto this object are kept.
            ForceArchEPaperSize(ref doc);
            doc = null;
        }
        #endregion

        #region Methods
        public string GetDefaultPrinter()
        {
            System.Drawing.Printing.PrintDocument pd = new System.Drawing.Printing.PrintDocument();
            return pd.PrinterSettings.PrinterName;
        }

        /// <summary>
        /// English returns the value unchanged. Metric multiplies by distMult and rounds with
        /// Convert.ToInt32, which rounds halves to even, so 2.0 gives 50.8 and returns 51.
        /// </summary>
        public double GetDistanceFromPixels(double dist)
        {
            if (UnitOfMesaure == UOMs.English) return dist;
            return Convert.ToInt32((double)(dist * distMult));
        }

        /// <summary>
        /// MemberwiseClone yields an independent copy, because every field is a value type or an
        /// immutable string.
        /// </summary>
        public virtual PrintSettings Clone()
        {
            return (PrintSettings)this.MemberwiseClone();
        }

        /// <summary>
        /// PaperSize dimensions are in hundredths of an inch, so this picks the first 36 by 48 inch
        /// paper, makes it the document's default and copies its name and size here. Nothing
        /// changes if the settings are invalid or no such size is listed.
        /// </summary>
        public void ForceArchEPaperSize(ref System.Drawing.Printing.PrintDocument doc)
        {
            if ((doc != null) && (doc.PrinterSettings != null) && doc.PrinterSettings.IsValid && (doc.PrinterSettings.PaperSizes != null))
            {
                foreach (PaperSize ps in doc.PrinterSettings.PaperSizes)
                {
                    if ((ps.Width == 3600) && (ps.Height == 4800))
                    {
                        doc.PrinterSettings.DefaultPageSettings.PaperSize = ps;
                        this.PaperName = ps.PaperName;
                        this.PageWidth = ps.Width;
                        this.PageHeight = ps.Height;
                        return;
                    }
                }
            }
        }
        #endregion

        #region XML Management
        /// <summary>
        /// PrinterName is read through its getter, so an empty name is saved as the default
        /// printer's name. Copies and UnitOfMesaure are not written, so they keep their current
        /// values after FromXMLNode. The element names must match those read in FromXMLNode.
        /// </summary>
        public XmlNode ToXMLNode(XmlDocument xd)
        {
            XmlElement returnvalue = xd.CreateElement("printsettings");
            XMLHelper.ToNode(returnvalue, xd, "printername", this.PrinterName);
            XMLHelper.ToNode(returnvalue, xd, "papername", this.PaperName);
            XMLHelper.ToNode(returnvalue, xd, "custompaper", this.CustomPaper);
            XMLHelper.ToNode(returnvalue, xd, "landscape", this.LandScape);
            XMLHelper.ToNode(returnvalue, xd, "pagewidth", this.PageWidth);
            XMLHelper.ToNode(returnvalue, xd, "pageheight", this.PageHeight);
            XMLHelper.ToNode(returnvalue, xd, "margingtop", this.MarginTop);
            XMLHelper.ToNode(returnvalue, xd, "margingbottom", this.MarginBottom);
            XMLHelper.ToNode(returnvalue, xd, "margingleft", this.MarginLeft);
            XMLHelper.ToNode(returnvalue, xd, "margingright", this.MarginRight);
            return returnvalue;
        }

        public void FromXMLNode(XmlNode rt)
        {
            this.PrinterName = XMLHelper.GetStringFromChildNode(rt, "printername");
            this.PaperName = XMLHelper.GetStringFromChildNode(rt, "papername");
            this.CustomPaper = XMLHelper.GetBoolFromChildNode(rt, "custompaper");
            this.LandScape = XMLHelper.GetBoolFromChildNode(rt, "landscape");
            this.PageWidth = XMLHelper.GetIntFromChildNode(rt, "pagewidth");
            this.PageHeight = XMLHelper.GetIntFromChildNode(rt, "pageheight");
            this.MarginTop = XMLHelper.GetIntFromChildNode(rt, "margingtop");
            this.MarginBottom = XMLHelper.GetIntFromChildNode(rt, "margingbottom");
            this.MarginLeft = XMLHelper.GetIntFromChildNode(rt, "margingleft");
            this.MarginRight = XMLHelper.GetIntFromChildNode(rt, "margingright");

        }

        #endregion
    }
}
