/*
 * Wraps one placed product symbol (a ProductInsert) so a property grid can show and edit it, and
 * turns each edit into a change on that entity. Almost every property reads and writes through
 * Ent, so the entity holds the product id, tag, location, scale, orientation and label settings.
 * This class keeps only a little state of its own: the uid given to the constructor, the
 * connection flag, the connection Node and the list of zones. Attributes such as Browsable,
 * ReadOnly, Category and Editor decide which members the grid shows and how. The product id
 * travels ProductID → GetProduct/SetProduct → ControlProductID → Ent.ProductID.
 */
using System.Drawing;
using IXRARIX.BaseDesigner.Drawing;
using System.Collections.Generic;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Information
{
    public class InstanceInfo : BaseInstanceInfo
    {
        private int _productUID;

        /// <summary>
        /// Ent must be non-null. The constructor reads its ProductID, Color and Layer at once, and
        /// most getters dereference it later.
        /// </summary>
        public InstanceInfo(ProductInsert ent, int uid) : base(ent)
        {
            this.Ent = ent;
            // Goes down the setter chain to Ent.ProductID, so the entity's own id is written back
            // to it unchanged.
            this.ProductID = Ent.ProductID;
            this.Color = ent.Color;
            this.Layer = ent.Layer;
            this.isConnected = false;
            // Starts with an empty list so Zones returns "" for a new instance.
            this.InZones = new List<Zone>();
            // Fixed for the object's lifetime and shown read-only through ProductUID.
            this._productUID = uid;
        }

        public override int GetProduct()
        {
            return this.ControlProductID;
        }

        public override int SetProduct(int id)
        {
            // Returns the id just stored, which lets the assignment be used as a value.
            return this.ControlProductID = id;
        }

        [Browsable(false)]
        [TypeConverter(typeof(ExpandableObjectConverter))]
        public ProductInsert Ent { get; set; }

        [Browsable(true), ReadOnly(true), Category("DEBUG")]
        public int EntityID
        {
            get
            {
                return Ent.ID;
            }
        }

        [Browsable(true), ReadOnly(true), Category("DEBUG")]
        public int BlockID
        {
            get
            {
                return Ent.BlockID;
            }
        }

        [Browsable(true), ReadOnly(true), Category("Product"), DisplayName("ID#")]
        public int ProductUID
        {
            get
            {
                return _productUID;
            }
        }

        [Browsable(true), ReadOnly(true), Category("DEBUG"), DisplayName("Label Offset")]
        public Vector3 FirstAttributeBasepoint
        {
            get
            {
                // The Label attribute's basepoint is an offset from the insert point, so the sum
                // is an absolute position. For example, a Label at (1, 2, 0) on an insert at (10,
                // 10, 0) gives (11, 12, 0). With no attribute map or no Label entry, the result is
                // a zero vector.
                if (Ent.Attributes != null && Ent.Attributes.ContainsKey("Label"))
                {
                    return (Ent.Attributes["Label"].Basepoint + Ent.Basepoint);
                }
                return new Vector3();
            }
        }

        [Browsable(true), DisplayName("Product"), Category("Product"), Editor("combo", "products")]
        public override int ProductID { get { return GetProduct(); } set { SetProduct(value); } }

        [Browsable(true), DisplayName("Tag"), Category("Product")]
        public string Tag { get { return Ent.Name; } set { Ent.refreshSymbol = true; Ent.Name = value; } }

        [Browsable(true), DisplayName("Location"), Category("Product"), Editor("3d", "")]
        public Vector3 Basepoint { get { return Ent.Basepoint; } set { Ent.Basepoint = value; } }

        /// <summary>
        /// size of the symbol
        /// </summary>
        [Browsable(false), DisplayName("Scale"), Category("Product")]
        public double SymbolScale { get { return Ent.ShapeScale; } set { Ent.ShapeScale = value; } }

        /// <summary>
        /// orientation in degrees
        /// </summary>
        [Browsable(true), DisplayName("Orientation"), Category("Product")]
        public double SymbolOrientation { get { return Ent.Orientation; } set { var currLabel = ProductInsert.DetermineLabelLocationOnBounds(BlockAttribute.Position.Center, Ent.BlockReference, Ent);  Ent.Orientation = value; var unRotatedLabelUDist = ProductInsert.DetermineLabelLocationOnBounds(BlockAttribute.Position.Center, Ent.BlockReference, Ent) - currLabel; foreach (var id in Ent.Attributes.Values) Ent.Attributes[id.Label].Basepoint = Ent.Attributes[id.Label].Basepoint + unRotatedLabelUDist; } }

        [Browsable(false), DisplayName("Label Offset"), Category("Product"), Editor("2d", "")]
        public Vector3 LabelOffset { get { return Ent.Attributes.ContainsKey("Label") ? Ent.Attributes["Label"].Basepoint : new Vector3(); } set { if (Ent.Attributes.ContainsKey("Label")) Ent.Attributes["Label"].Basepoint = value; } }

        [Browsable(true), DisplayName("Label Wipeout"), Category("Product"), Editor("2d", "")]
        public bool LabelWipeout { get { return Ent.Attributes.ContainsKey("Label") ? Ent.Attributes["Label"].Wipeout : false; } set { if (Ent.Attributes.ContainsKey("Label")) Ent.Attributes["Label"].Wipeout = value; } }

        /// <summary>
        /// The one backing store for the product id. ProductID routes here, and this property is
        /// hidden so the id appears only once in the grid.
        /// </summary>
        [Browsable(false), DisplayName("Product"), Category("Product"), Editor("combo", "products")]
        public int ControlProductID { get { return Ent.ProductID; } set { Ent.ProductID = value; } }

        [Browsable(true), DisplayName("Connected"), ReadOnly(true), Category("nLight Connection")]
        public bool isConnected { get; set; }

        /// <summary>
        /// Returns -1 when no Node is attached; otherwise it returns the node's linear distance.
        /// </summary>
        [Browsable(true), DisplayName("Linear Distance ~"), ReadOnly(true), Category("nLight Connection")]
        public double StrightLineDistance { get { if (Node != null) return Node.LinearDistance; return -1; } }

        /// <summary>
        /// Writes are ignored when there is no Node or the value is negative. A -1 read back
        /// therefore means that no node is attached.
        /// </summary>
        [Browsable(true), DisplayName("Distance Override"), Category("nLight Connection")]
        public double UserDistance { get { if (Node != null) return Node.UserDistanceToParent; return -1; } set { if (Node != null && value >= 0) Node.UserDistanceToParent = value; } }

        public override void Move(Vector3 distance)
        {
        }

        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
        }

        public override void Rotate(Vector3 rotateAbout, double degreeAngle)
        {
        }

        /// <summary>
        /// Null until assigned from outside, and both distance properties fall back to -1 while it
        /// is null.
        /// </summary>
        public ConnectionNode Node { get; set; }

        [Browsable(true), DisplayName("In Zones"), Category("Zones")]
        public List<Zone> InZones { get; set; }

        [Browsable(false)]
        public string Zones { get { string zones = ""; foreach (var z in InZones) { if (zones.Length > 0) zones += ", "; zones += z.Label; } return zones; } }
    }
}
