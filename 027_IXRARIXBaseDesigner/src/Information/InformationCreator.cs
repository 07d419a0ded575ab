/*
 * Builds report data about products, wires and zones in a design. ProductCount pairs a product
 * with a quantity and the zones, rooms and designs it was found in, and gives its fields and
 * comma-joined location names for listings. WireInstanceInfo shows a wire's ConnectionNode in a
 * property grid, and its ComponentModel attributes control the display. Zone holds product inserts
 * and outline IDs. Its AddZoneLable writes the zone label into each insert's "Zone" attribute and
 * drops inserts the designer no longer holds.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Common;
using IXRARIX.Project;
using Newtonsoft.Json.Linq;

namespace IXRARIX.BaseDesigner.Information
{
	/// <summary>
	/// Most properties read and write straight through to the wrapped product, so setters change
	/// that product.
	/// </summary>
	public class ProductCount : IComparable<ProductCount>
	{
		public Product product;
		public List<ProductInsert> Instances { get; set; } = new List<ProductInsert>(); 
		private int count;

		//these are referenced PRODUCT COUNT
		private Dictionary<int, Zone> zones;
		private Dictionary<int, Room> rooms;
		/// <summary>
		/// Created lazily by AddDesign, so it stays null until the first call; DesignNames allows
		/// for that.
		/// </summary>
		private Dictionary<int, BaseDesigner> designs;

		public ProductCount(Product prod, int count)
		{
			product = prod;
			this.count = count;
			zones = new Dictionary<int, Zone>();
			rooms = new Dictionary<int, Room>();
		}

		/// <summary>
		/// When LettersFromDirtyString returns the same value for both labels, the
		/// IntFromDirtyString values decide the order; otherwise the letter values are compared as
		/// strings.
		/// </summary>
		public int CompareTo(ProductCount other)
		{
			if(StringHelper.LettersFromDirtyString(Label) == StringHelper.LettersFromDirtyString(other.Label))
			{
				return StringHelper.IntFromDirtyString(Label).CompareTo(StringHelper.IntFromDirtyString(other.Label));
			}
			else
			{
				return StringHelper.LettersFromDirtyString(Label).CompareTo(StringHelper.LettersFromDirtyString(other.Label));
			}
		}

		public int Quantity 
		{
			get { return count; }
			internal set { count = value; }
		}

		public int ProductID
		{
			get { return product.ID; }
		}

		public string Label
		{
			get { return product.Label; }
			set { product.Label = value; }
		}

		public string Manufacturer
		{
			get { return product.Manufacturer; }
			set { product.Manufacturer = value; }
		}

		public string Catalog
		{
			get { return product.Catalog; }
			set { product.Catalog = value; }
		}

		public string Category
		{
			// Returns "" rather than null when the product has no category.
			get { return product.Category ?? ""; }
			set { product.Category = value; }
		}

		public string Description
		{
			get { return product.ShortDescription; }
			set { product.ShortDescription = value; }
		}

		public string WebsiteURL
		{
			get { return product.ProductPageURL; } 
			set { product.ProductPageURL = value; }
		}


		/// <summary>
		/// Returns -1 when the product has no LuminaireProperties or its ParentProductID is
		/// negative.
		/// </summary>
		public int ParentProductID
		{
			get
			{
				var l = product.GetProperty<LuminaireProperties>();
				if(l != null)
				{
					if(l.ParentProductID >= 0)
					{
						return l.ParentProductID;
					}
				}
				return -1;
			}
		}

		public bool IsParentProduct
		{
			get
			{
				var l = product.GetProperty<LuminaireProperties>();
				if(l != null)
				{
					return l.IsParent;
				}
				return false;
			}
		}

		/// <summary>
		/// Each read loads a new Image from disk, and the caller owns it; a missing file gives
		/// null.
		/// </summary>
		public Image Image
		{
			get
			{
				if(File.Exists(product.ImageFile))
					return Image.FromFile(product.ImageFile);
				
				return null;
			}
		}

		public Entity[] ImageSymbol
		{
			get { return product.Image;}
		}

		public Entity[] Model2D
		{
			get { return product.Model2D.Symbol; }
		}

		public IXRARIX.BaseDesigner.Drawing.Rectangle Model2DBounds
		{
			get { return product.Model2D.GetBounds(); }
		}

		/// <summary>
		/// A null list and null entries are skipped. Zones are keyed by ID, so a zone added twice
		/// is stored once.
		/// </summary>
		public void AddZone(List<Zone> z)
		{

			if(z != null)
			{
				foreach(Zone zone in z)
				{
					if(zone != null)
						zones[zone.ID] = zone;
				}
			}
		}


		public void AddZone(Zone z)
		{

			if(z != null)
			{
				zones[z.ID] = z;
			}
		}


		public void AddRoom(Room r)
		{
			if(r != null)
			{
				rooms[r.ID] = r;
			}
		}

		public void AddDesign(BaseDesigner d)
		{
			if(designs == null)
			{
				designs = new Dictionary<int, BaseDesigner>();
			}
			if(d != null)
			{
				designs[d.DesignerID] = d;
			}
		}

		/// <summary>
		/// Returns "Not in Room" when no rooms were added, otherwise the room labels joined with ",
		/// " in dictionary order.
		/// </summary>
		public string RoomNames
		{
			get
			{
				string names = "";

				if(rooms.Count == 0)
				{
					return "Not in Room";
				}

				foreach(var v in rooms)
				{
					if(names.Length > 0)
					{
						names += ", ";
					}
					names += v.Value.Label;
				}

				return names;
			}
		}

		/// <summary>
		/// Returns "Not Zoned" when no zones were added, otherwise the zone labels joined with ",
		/// ".
		/// </summary>
		public string ZoneNames
		{
			get
			{
				string names = "";
				if(zones.Count == 0)
				{
					return "Not Zoned";
				}


				foreach(var v in zones)
				{
					if(names.Length > 0)
					{
						names += ", ";
					}
					names += v.Value.Label;
				}

				return names;
			}
		}


		/// <summary>
		/// Returns an empty string when AddDesign has never been called.
		/// </summary>
		public string DesignNames
		{
			get
			{
				string names = "";
				if(designs != null)
				{
					foreach(var v in designs)
					{
						if(names.Length > 0)
						{
							names += ", ";
						}
						if(!string.IsNullOrEmpty(v.Value.Title))
						{
							names += v.Value.Title;
						}
					}
				}

				return names;
			}
		}

		public Dictionary<double, int> QuantityDetail { get; set; }


	}


	/// <summary>
	/// The grid shows ProductID as the visible Product row; GetProduct and SetProduct route it to
	/// Node.WireTypeID.
	/// </summary>
	[System.ComponentModel.DisplayName("Wire")]
	public class WireInstanceInfo : BaseInstanceInfo
	{
		public WireInstanceInfo(Entity ent)
			: base(ent)
		{

		}

		public override int GetProduct()
		{
			return WireProductID;
		}

		public override int SetProduct(int id)
		{
			return WireProductID = id;
		}

		/// <summary>
		/// Hidden from the grid; the grid reaches this value only through ProductID.
		/// </summary>
		[System.ComponentModel.Browsable(false)]
		[System.ComponentModel.DisplayName("Product2")]
		[System.ComponentModel.Editor("combo", "products")]
		public int WireProductID
		{
			get { return Node.WireTypeID; }
			set { Node.WireTypeID = value; }
		}

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.ReadOnly(true)]
		[System.ComponentModel.DisplayName("Start Device")]
		public string ParentProduct { get; set; }

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.ReadOnly(true)]
		[System.ComponentModel.DisplayName("End Device")]
		public string NextProduct { get; private set; }

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.DisplayName("Linear Distance ~")]
		[System.ComponentModel.ReadOnly(true)]
		public double StrightLineDistance
		{
			// Returns -1 when no Node is set.
			get { return Node?.LinearDistance ?? -1; }
		}

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.DisplayName("Distance Override")]
		public double UserDistance
		{
			get { return Node?.UserDistanceToParent ?? -1; }
			// Negative values are ignored, so reading -1 and writing it back changes nothing.
			set
			{
				if(value >= 0)
					Node.UserDistanceToParent = value;
			}
		}

		/// <summary>
		/// Looks up labels in the given ProductManager: NextProduct comes from the node's own
		/// product and ParentProduct from its parent's product. A failed lookup leaves the earlier
		/// text in place.
		/// </summary>
		public void SetConnectedNames(ProductManager schedule)
		{
			//parent next product
			if(Node != null && Node.Product != null)
			{
				var prod = schedule.GetProduct(Node.Product.ProductID);

				if(prod != null)
				{
					NextProduct = prod.Label;
				}
			}
			if(Node != null && Node.Parent != null && Node.Parent.Product != null)
			{
				var prod = schedule.GetProduct(Node.Parent.Product.ProductID);
				if(prod != null)
				{
					ParentProduct = prod.Label;
				}
			}



		}

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.DisplayName("Product")]
		[System.ComponentModel.Editor("combo", "products")]
		[System.ComponentModel.ReadOnly(true)]
		public override int ProductID
		{
			get { return GetProduct(); }
			set { SetProduct(value); }
		}

		[System.ComponentModel.Browsable(true)]
		[System.ComponentModel.ReadOnly(true)]
		[System.ComponentModel.Category("DEBUG")]
		public int ConnectionID
		{
			// Returns -1 when no Node is set.
			get { return Node?.ID ?? -1; }
		}


		public ConnectionNode Node { get; set; }

	}


	/// <summary>
	/// Contained inserts are keyed by insert ID, so adding the same insert again replaces it.
	/// </summary>
	public class Zone
	{
		/// <summary>
		/// A new zone starts with the label "Name" and GroupID -1.
		/// </summary>
		public Zone(int id, int drawingID)
		{
			ID = id;
			Label = "Name";
			DrawingID = drawingID;
			ContainedProducts = new Dictionary<int, ProductInsert>();
			OutlineIDs = new List<int>();
			GroupID = -1;
		}

		private Zone()
		{
			OutlineIDs = new List<int>();
			ContainedProducts = new Dictionary<int, ProductInsert>();
		} 

		public int ID { get; private set; }
		public string Label { get; set; }
		public int GroupID { get; set; }
		public string Description { get; set; }
		public Dictionary<int, ProductInsert> ContainedProducts { get; set; }
		public List<int> OutlineIDs { get; set; }
		public int DrawingID { get; set; }
		public Color HightlightColor { get; set; }
		public LineStyle LineStyle { get; set; }
		public string UserLoadDescription { get; set; }
		public double UserLoadOverride { get; set; }

		/*
		*Report
		*/
		public int[] ProductIDsInZone
		{
			get { return ContainedProducts.Keys.ToArray(); }
		}

		public ProductInsert[] ProductsInZone
		{
			get { return ContainedProducts.Values.ToArray(); }
		}

		public void AddToZone(ProductInsert node)
		{
			ContainedProducts[node.ID] = node;
		}

		public void AddToZone(IList<ProductInsert> nodes)
		{
			foreach(var c in nodes)
				AddToZone(c);
		}

		public void RemoveFromZone(int id)
		{
			if(ContainedProducts.ContainsKey(id))
				ContainedProducts.Remove(id);
		}

		/// <summary>
		/// Compares trimmed comma-separated entries exactly and case-sensitively. Example: value
		/// "Zone 1, 3" with part "3" gives true, because " 3" trims to "3".
		/// </summary>
		private static bool ZoneValueHas(string value, string part)
		{
			return value.Split(',').Any(p => p.Trim() == part.Trim());
		}


		/// <summary>
		/// Updates each insert's "Zone" attribute. An empty value becomes Label, and a different
		/// non-empty value gets Label appended after a comma unless it is already listed.
		/// </summary>
		public List<Entity> AddZoneLable(bool visible, float height, BaseDesigner designer)
		{
			List<Entity> ents = new List<Entity>();
			List<int> remove = new List<int>();
			foreach(var prod in ContainedProducts.Values)
			{
				if(prod.Attributes.ContainsKey("Zone"))
				{
					if(prod.Attributes["Zone"].Value != Label)
					{
						if(string.IsNullOrEmpty(prod.Attributes["Zone"].Value))
						{
							prod.Attributes["Zone"].Value = Label;
						}
						else
						{
							//make sure the zone is last
							if(Label.ToLowerInvariant().Contains("zone"))
							{
								// Drops the first "zone" found in any letter case. Example: Label
								// "Zone 3" gives " 3", so an attribute of "Zone 1" becomes "Zone
								// 1, 3"; the check also stops " 3" from being added twice.
								string withoutzone = Label.Remove(Label.ToLowerInvariant().IndexOf("zone"), 4);
								if(!ZoneValueHas(prod.Attributes["Zone"].Value, Label) && !ZoneValueHas(prod.Attributes["Zone"].Value, withoutzone))
									prod.Attributes["Zone"].Value += "," + withoutzone;
							}
							else if(!ZoneValueHas(prod.Attributes["Zone"].Value, Label))
							{
								prod.Attributes["Zone"].Value += "," + Label;
							}
						}
					}
					// Visibility and height are set even when the value already equals Label. A
					// zone that has outlines then forces the label hidden.
					prod.Attributes["Zone"].Visible = visible;
					prod.Attributes["Zone"].TextHeight = height;
					//make sure the labels are turned off
					if(OutlineIDs != null && OutlineIDs.Count > 0)
					{
					    prod.Attributes["Zone"].Visible = false;
					}
				}
				else
				{
					// An insert without the attribute gets one at the bottom, and ResetAttLocation
					// places it using the product's block definition from SensorPatternMgr.
					var att = prod.AddAttribute("Zone", Label, height, BlockAttribute.Position.Bottom);
					att.Visible = visible;
					prod.ResetAttLocation(BlockAttribute.Position.Bottom,
						designer.designManager.Entities.SensorPatternMgr.GetProductBlockDef(prod.ProductID));
					//make sure the labels are turned off
					if(OutlineIDs != null && OutlineIDs.Count > 0)
					{
						att.Visible = false;
					}
				}
				// Inserts the designer no longer holds are removed after the loop, because a
				// Dictionary can't change while it is being enumerated. Their attributes were
				// still updated above.
				if(designer.designManager.Entities.GetProductInstance(prod.ID) == null)
				{
					remove.Add(prod.ID);
				}
				else
				{
					ents.Add(prod);
				}
				
			}

			foreach(var r in remove)
			{
				RemoveFromZone(r);
			}

			// Contains only the inserts the designer still holds.
			return ents;
		}
	}
}
