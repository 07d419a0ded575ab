/*
 * Reusable symbols: a BlockDefinition holds a set of entities and named BlockAttribute labels, and
 * a BlockInsert places a definition by reference at a Basepoint, keeping BlockID in step with it.
 * GetBounds walks the definition's entities, measuring nested inserts by calling their
 * definitions' GetBounds, and builds an axis-aligned box centered on its Basepoint.
 * GetBoundsWithAttributes widens that box by the attribute positions.
 * DetermineLabelLocationOnBounds reads the box that GetBounds leaves in Bounds. Transforming a
 * definition changes nothing, and its copies share entities but get their own attribute objects.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace IXRARIX.BaseDesigner.Drawing
{
    public class BlockAttribute
    {
        /// <summary>
        /// Only Top and Bottom get their own placement in DetermineLabelLocationOnBounds; every
        /// other value, NotSet included, resolves to the bounds center.
        /// </summary>
        public enum Position
        {
            Center,
            Top,
            Bottom,
            Left,
            Right,
            BottomRight,
            BottomLeft,
            TopRight,
            TopLeft,
            NotSet
        }


        /// <summary>
        /// Attributes built here get left and top text alignment with Center placement;
        /// DefaultValue, Width, Orientation and UserMoved keep their type defaults.
        /// </summary>
        public BlockAttribute(string label, string value, float textHeight, Vector3 basepoint)
        {
            Label = label;
            Value = value;
            Basepoint = basepoint;
            TextHeight = textHeight;
            Visible = true;
            Moveable = true;
            HorizontalAlignment = Text.HAlign.Left;
            VerticalAlignment = Text.VAlign.Top;
            Alignment = Position.Center;
            Wipeout = false;
        }
        public BlockAttribute(string label, string value, float textHeight, Vector3 basepoint, Text.HAlign halign, Text.VAlign valign, Position alignment)
        {
            Label = label;
            Value = value;
            Basepoint = basepoint;
            TextHeight = textHeight;
            Visible = true;
            Moveable = true;
            HorizontalAlignment = halign;
            VerticalAlignment = valign;
            Alignment = alignment;
            Wipeout = false;
        }
        private BlockAttribute()
        {
        }

        public Vector3 Basepoint
        {
            get;
            set;
        }

        public string Label
        {
            get;
            set;
        }

        public string Value
        {
            get;
            set;
        }
        public string DefaultValue
        {
            get;
            set;
        }
        public bool Visible
        {
            get;
            set;
        }

        public bool Moveable
        {
            get;
            set;
        }
        public float TextHeight
        {
            get;
            set;
        }

        public Text.HAlign HorizontalAlignment
        {
            get;
            set;
        }

        public Text.VAlign VerticalAlignment
        {
            get;
            set;
        }

        public double Width { get; set; }

        public Position Alignment { get; set; }

        public double Orientation { get; set; }

        public bool Wipeout
        {
            get;
            set;
        }

        public bool UserMoved { get; set; }
        /// <summary>
        /// A member-wise copy; BlockDefinition.DeepCopy uses it so that each definition copy holds
        /// its own attribute objects.
        /// </summary>
        public virtual BlockAttribute DeepCopy()
        {
            return (BlockAttribute)MemberwiseClone();
        }

        /// <summary>
        /// Compares every property except UserMoved; TextHeight, Width and Orientation are compared
        /// exactly, with no tolerance.
        /// </summary>
        public override bool Equals(object obj)
        {
            var other = obj as BlockAttribute;
            if (other == null)
                return false;
            return (other.Basepoint == Basepoint) &&
                (other.Label == Label) &&
                (other.Value == Value) &&
                (other.DefaultValue == DefaultValue) &&
                (other.Visible == Visible) &&
                (other.Moveable == Moveable) &&
                (other.TextHeight == TextHeight) &&
                (other.HorizontalAlignment == HorizontalAlignment) &&
                (other.VerticalAlignment == VerticalAlignment) &&
                (other.Width == Width) &&
                (other.Alignment == Alignment) &&
                (other.Orientation == Orientation) &&
                (other.Wipeout == Wipeout);

        }

        public override int GetHashCode()
        {
            return base.GetHashCode();
        }
    }


    // Stored in the symbol table.  Block inserts reference them
    public class BlockDefinition : Shape
    {
        /// <summary>
        /// The entities that make up the symbol; GetBounds enumerates this array, so it must be set
        /// before bounds are requested.
        /// </summary>
        public Entity[] Symbol;
        /// <summary>
        /// Keyed by name; DeepCopy writes each copy back under its attribute's Label, so keys are
        /// expected to equal labels.
        /// </summary>
        public Dictionary<string, BlockAttribute> Attributes;

        public BlockDefinition(int id, Entity[] symbol)
            : base(id)
        {
            Symbol = symbol;
            Attributes = new Dictionary<string, BlockAttribute>();
        }
        public BlockDefinition(int id)
            : base(id)
        {
            Symbol = null;
            Attributes = new Dictionary<string, BlockAttribute>();
        }

        public BlockDefinition(int id, Entity[] symbol, Dictionary<string, BlockAttribute> attributes)
            : base(id)
        {
            Symbol = symbol;
            Attributes = attributes;
        }
        /// <summary>
        /// Shares the other definition's entity array and attribute dictionary rather than copying
        /// them, so edits made through either definition show in both.
        /// </summary>
        public BlockDefinition(int id, BlockDefinition bd)
                        : base(id)
        {
            Symbol = bd.Symbol;
            Attributes = bd.Attributes;
        }

        private BlockDefinition()
        {
        }

        /// <summary>
        /// Move, Scale and Rotate are empty, so a definition's geometry never changes under
        /// transforms; GetBounds places nested definitions with each insert's Basepoint and
        /// ShapeScale instead.
        /// </summary>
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
        /// MemberwiseClone leaves Symbol shared with the original; only the attribute dictionary
        /// and its entries are replaced.
        /// </summary>
        public override Entity DeepCopy()
        {
            var x = (BlockDefinition)MemberwiseClone();
            if (Attributes != null)
            {
                x.Attributes = new Dictionary<string, BlockAttribute>(Attributes);
                // The values are copied into an array first, so the loop does not enumerate the
                // dictionary it writes to.
                var attAry = x.Attributes.Values.ToArray();
                for (int i = 0; i < attAry.Length; i++)
                {
                    x.Attributes[attAry[i].Label] = attAry[i].DeepCopy();
                }
            }

            return x;
        }

        /// <summary>
        /// Gets the bounds ([min], [max]) of the block definition
        /// </summary>
        /// <returns></returns>
        public Rectangle GetBounds()
        {
            // min starts at the largest double and max at the smallest, so the first point
            // examined sets both.
            var min = new Vector3(double.MaxValue, double.MaxValue, 0);
            var max = new Vector3(double.MinValue, double.MinValue, 0);

            var hasPoints = false;

            foreach (var e in Symbol)
            {
                //Test for polylines
                if (e is Polyline p)
                {
                    hasPoints = true;
                    foreach (var v in p.Vertices)
                    {
                        if (v.X < min.X) min.X = v.X;
                        if (v.Y < min.Y) min.Y = v.Y;

                        if (v.X > max.X) max.X = v.X;
                        if (v.Y > max.Y) max.Y = v.Y;
                    }
                    continue;
                }

                //Test for rectangles
                if (e is Rectangle r)
                {
                    // Text entities use the box from their own GetBounds rather than their
                    // rectangle fields.
                    if (e is Text t)
                        r = t.GetBounds();

                    hasPoints = true;

                    if (r != null)
                    {
                        foreach (var v in r.GetVerticies())
                        {
                            if (v.X < min.X) min.X = v.X;
                            if (v.Y < min.Y) min.Y = v.Y;

                            if (v.X > max.X) max.X = v.X;
                            if (v.Y > max.Y) max.Y = v.Y;
                        }
                    }
                    continue;
                }

                //Test for arcs
                if (e is Arc ar)
                {
                    // The box follows the eight points that ToLine spaces over the span, the last
                    // a step before EndAngle; for 0 to 90 degrees these run from 0 to 78.75.
                    hasPoints = true;
                    var points = ar.ToLine(8); // take 8 points

                    foreach (var v in points)
                    {
                        if (v.X < min.X) min.X = v.X;
                        if (v.Y < min.Y) min.Y = v.Y;

                        if (v.X > max.X) max.X = v.X;
                        if (v.Y > max.Y) max.Y = v.Y;
                    }
                    continue;
                }
                //Test for Blocks
                if (e is BlockInsert bi)
                {
                    //Test for clipped framed blocks first
                    if (bi.ClippingPath != null)
                    {
                        hasPoints = true;
                        // A clipping path replaces the referenced definition's extent, and its box
                        // is used as returned, with no offset by the insert's Basepoint.
                        var bounds = bi.ClippingPath.GetBounds();
                        if (bounds.Basepoint.X - bounds.Width / 2 < min.X) min.X = bounds.Basepoint.X - bounds.Width / 2;
                        if (bounds.Basepoint.Y - bounds.Length / 2 < min.Y) min.Y = bounds.Basepoint.Y - bounds.Length / 2;
                        if (bounds.Basepoint.X + bounds.Width / 2 > max.X) max.X = bounds.Basepoint.X + bounds.Width / 2;
                        if (bounds.Basepoint.Y + bounds.Length / 2 > max.Y) max.Y = bounds.Basepoint.Y + bounds.Length / 2;
                    }
                    else if (bi.BlockReference != null)
                    {
                        hasPoints = true;
                        // Nested definitions are measured by recursion. The box is then moved by
                        // Basepoint times ShapeScale and scaled by ShapeScale about its own
                        // Basepoint.
                        var bounds = bi.BlockReference.GetBounds();
                        bounds.Move(bi.Basepoint * bi.ShapeScale);
                        bounds.Scale(bounds.Basepoint, bi.ShapeScale, bi.ShapeScale);
                        //rectangles have basepoints at center. Bounds must use basepoint of 0,0
                        if (bounds.Basepoint.X - bounds.Width / 2 < min.X) min.X = bounds.Basepoint.X - bounds.Width / 2;
                        if (bounds.Basepoint.Y - bounds.Length / 2 < min.Y) min.Y = bounds.Basepoint.Y - bounds.Length / 2;
                        if (bounds.Basepoint.X + bounds.Width / 2 > max.X) max.X = bounds.Basepoint.X + bounds.Width / 2;
                        if (bounds.Basepoint.Y + bounds.Length / 2 > max.Y) max.Y = bounds.Basepoint.Y + bounds.Length / 2;


                        if (e is ProductInsert pi)
                        {
                            // attributes are also drawn at the bottom left of the block
                            if (pi.Attributes != null)
                            {
                                foreach (var a in pi.Attributes.Values)
                                {
                                    if (a.Visible)
                                    {
                                        // Each visible attribute adds only its anchor point,
                                        // offset by the insert's Basepoint; the extent of the text
                                        // itself is not included.
                                        if (bi.Basepoint.X + a.Basepoint.X < min.X) min.X = bi.Basepoint.X + a.Basepoint.X;
                                        if (bi.Basepoint.Y + a.Basepoint.Y < min.Y) min.Y = bi.Basepoint.Y + a.Basepoint.Y;

                                        if (bi.Basepoint.X + a.Basepoint.X > max.X) max.X = bi.Basepoint.X + a.Basepoint.X;
                                        if (bi.Basepoint.Y + a.Basepoint.Y > max.Y) max.Y = bi.Basepoint.Y + a.Basepoint.Y;
                                    }
                                }
                            }
                        }
                    }
                    continue;
                }
            }
            // The box takes the definition's ID and is centered between min and max: min (0,0) and
            // max (4,2) give Width 4, Length 2 and Basepoint (2,1).
            if (hasPoints)
            {
                var rect = new Rectangle(ID)
                {
                    Width = max.X - min.X,
                    Length = max.Y - min.Y,
                    Basepoint = new Vector3(min.X + ((max.X - min.X) / 2), min.Y + ((max.Y - min.Y) / 2), 0)
                };

                // The box is stored, not only returned: the method returns Bounds, and
                // DetermineLabelLocationOnBounds reads Bounds after calling GetBounds.
                bounds = rect;
            }
            else
            {
                // With nothing measurable, for example an empty Symbol or only circles and points,
                // the result is a zero-size rectangle.
                bounds = new Rectangle(ID, new Vector3(), 0, 0);
            }
            return Bounds;
        }

        /// <summary>
        /// Gets the frame extents of the block used to produce a boundary for headers and footers
        /// </summary>
        /// <returns></returns>
        public Rectangle GetBoundsWithAttributes()
        {
            var bounds = GetBounds();
            if (bounds != null)
            {
                var min = new Vector3(bounds.Basepoint.X - (bounds.Width / 2),
                                    bounds.Basepoint.Y - (bounds.Length / 2),
                                    0);
                var max = new Vector3(bounds.Basepoint.X + (bounds.Width / 2),
                                        bounds.Basepoint.Y + (bounds.Length / 2),
                                        0);
                // if block has attributes, include locations in bounds
                foreach (var attribute in Attributes.Values)
                {
                    // Attribute anchors are taken in the definition's own coordinates as single
                    // points; Attributes must not be null here.
                    if (attribute.Basepoint.X < min.X) min.X = attribute.Basepoint.X;
                    if (attribute.Basepoint.Y < min.Y) min.Y = attribute.Basepoint.Y;

                    if (attribute.Basepoint.X > max.X) max.X = attribute.Basepoint.X;
                    if (attribute.Basepoint.Y > max.Y) max.Y = attribute.Basepoint.Y;
                }
                // This box has ID -1 and does not replace Bounds. Example: bounds 0 to 4 by 0 to 2
                // with an attribute at (5,-1) give Width 5, Length 3 and center (2.5,0.5).
                return new Rectangle(-1) { Width = max.X - min.X, Length = max.Y - min.Y, Basepoint = new Vector3(min.X + ((max.X - min.X) / 2), min.Y + ((max.Y - min.Y) / 2), 0) };
            }
            return bounds;
        }

        public static Vector3 DetermineLabelLocationOnBounds(BlockAttribute.Position position, BlockDefinition blkDef)
        {
            //midpoints must start at origin for rotation of symbol to rotate label correctly.
            // Bounds start 0,0 to width,height
            // Block basepoints start from centre
            var pt = new Vector3();
            // A null definition yields the default-constructed point.
            if (blkDef != null)
            {
                // Called for its side effect of refreshing Bounds, which the switch then reads.
                blkDef.GetBounds();
                if (blkDef.Bounds != null)
                {
                    // Top and Bottom take the midpoint of the upper or lower edge: center (2,1)
                    // with Length 2 gives (2,2) or (2,0).
                    switch (position)
                    {
                        case BlockAttribute.Position.Top:
                            pt = new Vector3(blkDef.Bounds.Basepoint.X, blkDef.Bounds.Basepoint.Y + blkDef.Bounds.Length / 2, 0);
                            break;
                        case BlockAttribute.Position.Bottom:
                            pt = new Vector3(blkDef.Bounds.Basepoint.X, blkDef.Bounds.Basepoint.Y - blkDef.Bounds.Length / 2, 0);
                            break;
                        default:
                            pt = blkDef.Bounds.Basepoint;
                            break;
                    }
                }
            }
            return pt;
        }
    }

    [DisplayName("Block")]
    public class BlockInsert : Shape
    {
        private BlockDefinition blockReference;
        // For layout designer with assemblies to frame the block
        public Polyline ClippingPath;

        /// <summary>
        /// blockDef must not be null, since its ID is read.
        /// </summary>
        public BlockInsert(int id, Vector3 location, BlockDefinition blockDef)
            : base(id)
        {
            ID = id;
            Basepoint = location;
            BlockID = blockDef.ID;
            BlockReference = blockDef;
        }

        protected BlockInsert() { }

        [Browsable(false)]
        [DisplayName("Tag")]
        public string Name { get; set; }

        [Browsable(false)]
        public LineStyle Style { get; set; }

        [Browsable(false)]
        public override System.Drawing.Color Color { get; set; }

        [Browsable(false)]
        public int BlockID { get; set; }
        [Browsable(false)]
        public BlockDefinition BlockReference
        {
            get
            {
                return blockReference;
            }
            // Setting the reference copies its ID into BlockID so that the two stay in step; a
            // null value throws when the setter reads its ID.
            set
            {
                blockReference = value;
                BlockID = blockReference.ID;
            }
        }
    }
}
