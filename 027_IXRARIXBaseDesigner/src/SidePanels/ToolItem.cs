using System;
using System.Linq;
using System.Xml.Linq;
using System.ComponentModel;



using System.Drawing;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// A toolbox entry. ID links it to its entity, and Category is reset to the owning group's name
    /// when the group loads it.
    /// </summary>
    public class ToolItem
    {
        /// <summary>
        /// ID for the Tool.  This is used to equate the ToolItem with its Entity.
        /// </summary>
        public int ID;

        /// <summary>
        /// The name of the Tool.  This will be displayed in the Toolbox and in the
        /// Properties Panel.
        /// </summary>
        public string Name = "";

        /// <summary>
        /// Brief description of the Tool.
        /// </summary>
        public string Description = "";

        /// <summary>
        /// The tool's category
        /// </summary>
        public string Category = "";

        public string LongDescription = "";

        /// <summary>
        /// Used to allow or disallow insertion of Tools
        /// </summary>
        public string Tag = null;

        /// <summary>
        /// Tool will not be displayed in the Toolbox if this = false.
        /// Generally, this should be true.
        /// </summary>
        public bool Visible;

        /// <summary>
        /// How many of this Tool are in the project?  This is associated with
        /// the Statistics Panel.  If this value gets displayed, have to make
        /// some way to keep it accurate.
        /// </summary>
        public int Quantity = 0;

        /// <summary>
        /// Should this Tool be allowed to be dragged from the Toolbox?
        /// This is used when a LiteralEntity is added to the Toolbox.
        /// </summary>
        public bool CanRemove = false;

        /// <summary>
        /// The 16x16 image assocatied with this Tool.  Currently unused.
        /// </summary>
        public System.Drawing.Image Image16x16;

        /// <summary>
        /// The 32x32 image assocatied with this tool.  Displayed in the
        /// Toolbox.
        /// </summary>
        public System.Drawing.Image Image32x32;

        /// <summary>
        /// The time this Tool was created.
        /// </summary>
        public DateTime Created;

        /// <summary>
        /// Only this constructor sets Visible to true; the parameterless one leaves Visible false,
        /// ID at 0 and Created at DateTime.MinValue.
        /// </summary>
        public ToolItem(string name, string desc, string desc2, System.Drawing.Image image16, System.Drawing.Image image32)
        {
            Name = name;
            Description = desc;
            LongDescription = desc2;
            Visible = true;
            Image16x16 = image16;
            Image32x32 = image32;
        }

        /// <summary>
        /// Default constructor
        /// </summary>
        public ToolItem()
        {
        }

        public IXRARIX.BaseDesigner.Information.Product Product;

        /// <summary>
        /// Create and return an XML Element containing the data about this Tool.
        /// </summary>
        /// <returns>XML Data about Tool.</returns>
        public XElement CreateXML()
        {
            // Name is written as is, so it must not be null: XAttribute rejects null values, which
            // is why the other strings fall back to empty. Created is written in the current
            // culture's date format.
            return new XElement("Tool",
                    new XAttribute("ID", ID),
                    new XAttribute("Name", Name),
                    new XAttribute("Description", Description != null ? Description : string.Empty),
                    new XAttribute("LongDescription", LongDescription != null ? LongDescription : string.Empty),
                    new XAttribute("Category", Category != null ? Category : string.Empty),
                    new XAttribute("Created", Created.ToString()),
                    Product.CreateXML());
        }
    }
}
