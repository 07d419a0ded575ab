/*
 * Keeps a placed product symbol's text attributes in a dictionary keyed by label and works out
 * where each label sits relative to the block's bounds. Placement runs from the public Add, Update
 * and Reset methods into the DetermineLabelLocationOnBounds overloads. The instance overloads pass
 * this insert's Orientation to the static overload, and one of them then stacks labels that share
 * an alignment. Methods that change placement set refreshSymbol so the symbol is redrawn.
 * CompareTo orders products by product ID, then by the parts of their Tag text, then by entity ID.
 * DeepCopy gives each copy its own attribute objects.
 */
using IXRARIX.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using static IXRARIX.BaseDesigner.Drawing.Text;

namespace IXRARIX.BaseDesigner.Drawing
{
    /// <summary>
    /// ProductInsert - the special block for a device (product)
    /// </summary>
    public class ProductInsert : BlockInsert, IComparable<ProductInsert>
    {

        #region Constructor
        /// <summary>
        /// Places the insert on layer 1 and starts it with an empty attribute dictionary.
        /// </summary>
        public ProductInsert(int id, int productID, Vector3 basepoint, BlockDefinition blockDef) : base(id, basepoint, blockDef)
        {
            ProductID = productID;
            Layer = 1;
            Basepoint = basepoint;
            Attributes = new Dictionary<string, BlockAttribute>();
        }

        /// <summary>
        /// Still creates an empty dictionary, so Attributes is not null for instances built this
        /// way.
        /// </summary>
        private ProductInsert()
        {
            Attributes = new Dictionary<string, BlockAttribute>();
        }

        #endregion

        #region Properties

        private int productID;
        [Browsable(false)]
        public int ProductID
        {
            get
            {
                return productID;
            }
            set
            {
                productID = value;
                refreshSymbol = true;
            }
        }

        [Browsable(false)]
        [DisplayName("Label Offset")]
        [Category("Label")]
        public Dictionary<string, BlockAttribute> Attributes { get; set; }

        /// <summary>
        /// Set by the ProductID setter, both ResetLableLocation overloads and ResetAttLocation.
        /// AddAttribute and UpdateAttribute do not set it.
        /// </summary>
        public bool refreshSymbol; // gets true if the symbol need to be refreshed all Attribute positions calculated automatically from center
        #endregion

        # region methods

        /// <summary>
        /// An existing label keeps its Basepoint and only has its text, height and alignments
        /// replaced. A new label is placed at the given basepoint, or at the bounds center if none
        /// is given. It is then pushed down by one text height for each attribute already in the
        /// dictionary.
        /// </summary>
        public BlockAttribute AddAttribute(string label, string value, float textHeight, BlockAttribute.Position alignment, Vector3? basepoint = null, HAlign halign = HAlign.Center, VAlign valign = VAlign.Top)
        {

            if (Attributes.ContainsKey(label))
            {
                Attributes[label].Value = value;
                Attributes[label].TextHeight = textHeight;
                Attributes[label].HorizontalAlignment = halign;
                Attributes[label].VerticalAlignment = valign;
                Attributes[label].Alignment = alignment;
            }
            else
            {
                Vector3 basePnt = new Vector3();
                if (basepoint != null)
                {
                    basePnt = basepoint.Value;
                }
                else
                {
                    basePnt = DetermineLabelLocationOnBounds(BlockAttribute.Position.Center);
                }
                // Count is read before the new entry is stored, so it excludes the new label. With
                // two attributes already present and textHeight 2, the new label sits 4 units
                // below the base point.
                Attributes[label] = new BlockAttribute(label, value, textHeight, new Vector3(basePnt.X, basePnt.Y - Attributes.Count * textHeight, basePnt.Z), halign, valign, alignment);
                Attributes[label].HorizontalAlignment = halign;
                Attributes[label].VerticalAlignment = valign;
                // Every attribute except the one named "Label" gets a wipeout.
                if (label != "Label")
                {
                    Attributes[label].Wipeout = true;
                }
            }
            return Attributes[label];
        }

		/// <summary>
		/// A new attribute takes its text height from the "Label" attribute when that exists,
		/// otherwise 1.0. It is stacked below the bounds center in the same way as the fuller
		/// overload.
		/// </summary>
		public BlockAttribute AddAttribute(string label, string value)
		{
			if (Attributes.ContainsKey(label))
			{
				Attributes[label].Value = value;
			}
			else
			{
				var th = 1.0;
				if (Attributes.ContainsKey("Label"))
				{
					th = Attributes["Label"].TextHeight;
				}
				var location = DetermineLabelLocationOnBounds(BlockAttribute.Position.Center);
				Attributes[label] = new BlockAttribute(label, value, (float)th, new Vector3(location.X, location.Y - Attributes.Count * th, location.Z));
				if (label != "Label")
				{
					Attributes[label].Wipeout = true;
				}
			}
			return Attributes[label];
		}

        /// <summary>
        /// Resets the Label Location without disturbing the location of other lables
        /// </summary>
        /// <param name="AttName"></param>
        /// <param name="location"></param>
        public void ResetLableLocation(string AttName = "Label", BlockAttribute.Position location = BlockAttribute.Position.Center)
        {
            if (Attributes.ContainsKey(AttName))
            {
                Attributes[AttName].Alignment = location;

                // A label the user has dragged keeps its position. Only its alignment and text
                // anchoring change.
                if (!Attributes[AttName].UserMoved)
                {
                    Attributes[AttName].Basepoint = DetermineLabelLocationOnBounds(location);
                }

                // Top anchors the text at its bottom so it grows upward from the point. Bottom
                // anchors it at its top so it grows downward. Every other position centers it.
                switch (location)
                {
                    case BlockAttribute.Position.Top:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Bottom;
                            break;
                        }
                    case BlockAttribute.Position.Bottom:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Top;
                            break;
                        }
                    default:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Center;
                            break;
                        }
                }
                refreshSymbol = true;
            }
        }

        /// <summary>
        /// Compares two products based on thier type number then tag number
        /// </summary>
        /// <param name="other">The object to compare to</param>
        /// <returns>-1, 0, or 1 if this is less than, equal, or greater than other</returns>
        public int CompareTo(ProductInsert other)
        {
            /* Locale-sensitive & Case-sensitive & integer aware sort */

            if (this.ProductID == other.productID)
            {
                // Tags decide the order only when both products have a non-empty Tag. Otherwise
                // products with the same product ID are ordered by entity ID.
                if (Attributes.ContainsKey("Tag") && !string.IsNullOrEmpty(Attributes["Tag"].Value) && other.Attributes.ContainsKey("Tag") && !string.IsNullOrEmpty(other.Attributes["Tag"].Value) )
                {
                    string thistag = Attributes["Tag"].Value;
                    string othertag = other.Attributes["Tag"].Value;

                    // The letter parts of the tags are compared first. Only when those are equal
                    // does the integer part decide.
                    if (StringHelper.LettersFromDirtyString(thistag) == StringHelper.LettersFromDirtyString(othertag))
                    {
                        return StringHelper.IntFromDirtyString(thistag).CompareTo(StringHelper.IntFromDirtyString(othertag));
                    }
                    return StringHelper.LettersFromDirtyString(thistag).CompareTo(StringHelper.LettersFromDirtyString(othertag));
                }
                return this.ID.CompareTo(other.ID);
            }
            return this.ProductID.CompareTo(other.ProductID);
		}

        /// <summary>
        /// Usefull when changing a symbol to reflect the new position relative items indefinatly located
        /// </summary>
        /// <param name="location"></param>
        /// <param name="blkdef"></param>
        public void ResetAttLocation(BlockAttribute.Position location, BlockDefinition blkdef)
        {
            // This repositions every attribute that already has this alignment and was not moved
            // by the user. Only properties of existing entries change, so enumerating Values stays
            // valid.
            foreach (BlockAttribute att in Attributes.Values)
            {
                if (att.Alignment == location && !att.UserMoved)
                {
                    Attributes[att.Label].Alignment = location;
                    Attributes[att.Label].Basepoint = DetermineLabelLocationOnBounds(att, blkdef);
                    if (att.Label != "Label")
                    {
                        att.Wipeout = true;
                    }
                }
            }
            refreshSymbol = true;
        }

        /// <summary>
        /// Resets the Label Location without disturbing the location of other lables
        /// </summary>
        /// <param name="AttName">the label to move</param>
        /// <param name="location">the new location</param>
        public void ResetLableLocation(String AttName, BlockAttribute.Position location, BlockDefinition blkDef)
        {
            // This overload uses the stacking helper, so the label is also offset by its rank
            // among visible labels with the same alignment. The other overload places it exactly
            // on the bounds position.
            if (Attributes.ContainsKey(AttName))
            {
                Attributes[AttName].Alignment = location;
                if (!Attributes[AttName].UserMoved)
                {
                    Attributes[AttName].Basepoint = DetermineLabelLocationOnBounds(Attributes[AttName], blkDef);
                }

                switch (location)
                {
                    case BlockAttribute.Position.Top:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Bottom;
                            break;
                        }
                    case BlockAttribute.Position.Bottom:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Top;
                            break;
                        }
                    default:
                        {
                            Attributes[AttName].HorizontalAlignment = HAlign.Center;
                            Attributes[AttName].VerticalAlignment = VAlign.Center;
                            break;
                        }
                }
                refreshSymbol = true;
            }
        }

        /// <summary>
        /// An existing label gets a new value and, optionally, a new Basepoint. A missing label is
        /// created with text height 1 at the bounds center. It gets no stacking offset and no
        /// wipeout, unlike AddAttribute.
        /// </summary>
        public BlockAttribute UpdateAttribute(string label, string value, Vector3? basepoint = null)
        {
            if (Attributes.ContainsKey(label))
            {
                Attributes[label].Value = value;
                if (basepoint != null)
                {
                    Attributes[label].Basepoint = basepoint.Value;
                }
                return Attributes[label];
            }
            else
            {
                return Attributes[label] = new BlockAttribute(label, value, 1f, DetermineLabelLocationOnBounds(BlockAttribute.Position.Center));
            }
        }

		private Vector3 DetermineLabelLocationOnBounds(BlockAttribute.Position position = BlockAttribute.Position.Center)
		{
			// Without a block reference the location falls back to the origin.
			if(BlockReference != null)
				return DetermineLabelLocationOnBounds(position, BlockReference, this);
			return new Vector3();
		}

		/// <summary>
		/// Determines The location for the label in a block.
		/// </summary>
		/// <param name="position">Position.</param>
		/// <param name="blkDef">Blkdef.</param>
		public static Vector3 DetermineLabelLocationOnBounds(BlockAttribute.Position position, BlockDefinition blkDef, ProductInsert insert)
        {
            Vector3 location = new Vector3();
            if (blkDef != null)
            {
                location = BlockDefinition.DetermineLabelLocationOnBounds(position, blkDef);
                // Below half a degree of rotation, the unrotated location from BlockDefinition is
                // used as is.
                if (Math.Abs(insert.Orientation) > .5)
                {
                    var b = blkDef.Bounds;
                    // The bounds are rotated about the origin by the insert's Orientation, and the
                    // rotated center becomes the location.
                    b.Rotate(new Vector3(0, 0, 0), insert.Orientation);

                    location = b.Basepoint;

                    // Formula to determine the length of a rotated rectangle verticaly https://stackoverflow.com/questions/13681734/how-to-get-the-height-of-rotated-rectangle
                    //  h'=cos(a)J + sin(a)I
                    // where J and I are the original dims of the recatangle
                    // make H the new length

                    var w = Math.Abs((Math.Cos(insert.Orientation * Drawing.Entity.degreeToRadian)) * b.Length);
                    var l = Math.Abs((Math.Sin(insert.Orientation * Drawing.Entity.degreeToRadian)) * b.Width);

                    // The half extent is half the sum of the two projected sides.
                    // A 4 by 2 box at 90 degrees gives w ≈ 0 and l = 4, so the result is about 2.
                    l = Math.Abs(w + l);
                    l = l / 2.0;

                    // Only Top and Bottom are moved off the center, by half the rotated vertical
                    // extent. Every other position returns the rotated bounds center.
                    switch (position)
                    {
                        case BlockAttribute.Position.Top:
                            {
                                return new Vector3(0,l ,0) + location;
                            }
                        case BlockAttribute.Position.Bottom:
                            {
                                return new Vector3(0, -l, 0) + location;
                            }
                    }
                }
                
			}

			
			return location;
		}

        /// <summary>
        /// Determines the label location for a given attribute
        /// </summary>
        /// <param name="att"></param>
        /// <param name="blkdef"></param>
        /// <returns></returns>
        private Vector3 DetermineLabelLocationOnBounds(BlockAttribute att, BlockDefinition blkdef)
        {
            // Labels that share an alignment are stacked 1.5 text heights apart. Bottom labels
            // step downward and all others step upward. For example, the third of three visible
            // Top labels with height 2 sits 2 × 2 × 1.5 = 6 above the base position.
            var retval = DetermineLabelLocationOnBounds(att.Alignment, blkdef, this);

            var offset = 1;
            if (att.Alignment == BlockAttribute.Position.Bottom)
                offset = -1;
            retval.Y = retval.Y + VisibleAttsInLocation(att, this) * att.TextHeight * offset * 1.5;

            return retval;
        }

		/// <summary>
		/// Determines how many visable attributes will alrady be drawm in the same space
		/// </summary>
		/// <returns>The in location.</returns>
		/// <param name="source">Source.</param>
		/// <param name="prod">Product.</param>

		private static int VisibleAttsInLocation (BlockAttribute source, ProductInsert prod)
        {
			// This collects the labels of visible attributes that have the same alignment as
			// source. Sorting them by label text gives each one a fixed rank.
			List<string> ChildAtts = new List<string>();

			foreach (var prodatt in prod.Attributes.Values)
			{
				if (prodatt.Alignment == source.Alignment && prodatt.Visible)
				{
					ChildAtts.Add(prodatt.Label);
				}
			}

			// With one or no matching labels the rank is 0. If source is itself hidden while two
			// or more others match, IndexOf returns -1.
			if(ChildAtts.Count > 1) {
				ChildAtts.Sort();
				return ChildAtts.IndexOf (source.Label);
			}

			return 0;
        }

		#endregion

        public override Entity DeepCopy()
        {
            var retval = (ProductInsert)MemberwiseClone();
            // The new dictionary alone would still share the BlockAttribute objects. The loop
            // below replaces each one with its own copy. The loop iterates a snapshot array, so
            // assigning into the dictionary does not disturb the enumeration.
            retval.Attributes = new Dictionary<string, BlockAttribute>(Attributes);
            // The copy starts with no clipping path.
            retval.ClippingPath = null;

            var keys = retval.Attributes.Values.ToArray();
            foreach(var att in keys)
            {
                retval.Attributes[att.Label] = att.DeepCopy();
            }

            return retval;
        }

        /// <summary>
        /// Scales the Insert, used for snapping
        /// </summary>
        /// <param name="basepoint"></param>
        /// <param name="xScale"></param>
        /// <param name="yScale"></param>
        public override void Scale(Vector3 basepoint, double xScale, double yScale)
        {
            // Only the insertion point moves. Unlike Shape.Scale, ShapeScale is left unchanged.
            Basepoint = ScalePoint2D(basepoint, Basepoint, xScale, yScale);
        }
    }
}
