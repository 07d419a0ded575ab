using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.EntityManager;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.Project;
using ProtoBuf;
using ProtoBuf.Meta;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace IXRARIX.BaseDesigner.Information
{
	/// <summary>
	/// This object will handle all the information about connecting inserted
	/// products to one another as well as tracking wire length (based on the resulting connections and wire lengths of wires before version 13.0.0).
	/// </summary>
	/// <remarks>
	/// This class is used in serialization of the project type.
	/// It must remain compatible with previous version formats.
	/// Modifications to this class should include serialization wrangling 
	/// to ensure that newer project types can continue to be deserialized
	/// with older versions.
	/// </remarks>
	[ProtoContract(SkipConstructor = false)]
	public class Connection
	{
		#region Fields

		public List<ConnectionNode> ConnectionTree;

		/// <summary>
		/// The object that will handle ID creation for unique connections.
		/// </summary>
		IDManager IDs;

		/// <summary>
		/// For quick searching of ConnectionMap this dictionary will keep track
		/// of all the ConnectionMap nodes in the ConnectionMap Tree.
		/// This will avoid needing to do a depth first search on the tree so O(logn)
		/// lookups.
		/// </summary>
		Dictionary<int, ConnectionNode> lookUp;

		/// <summary>
		/// For quick searching of ConnectionMap based on a product.
		/// This dictionary will keep track of all the ConnectionMap nodes
		/// for items used in product connections, useful for functions like 
		/// collision detection, removal of wires, remove room assignments, etc.
		/// </summary>
		Dictionary<int, Dictionary<int, List<ConnectionNode>>> productLookUp = null;

		DateTime ProductLookUpLastRefresh;

		string lastConnectErrorMessage = "";

		int Cat5ProductID = -1;

		#endregion Fields

		#region Constructors

		/// <summary>
		/// The base constructor for the Connection class.
		/// </summary>
		public Connection(Project.Project project)
		{
			this.project = project;
			ConnectionTree = new List<ConnectionNode>();
			IDs = new IDManager(1);
			lookUp = new Dictionary<int, ConnectionNode>();
		}

		/// <summary>
		/// For serialization purposes only, do not use
		/// </summary>
		public Connection()
		{
			ConnectionTree = new List<ConnectionNode>();
			IDs = new IDManager(1);
			lookUp = new Dictionary<int, ConnectionNode>();
		}

		#endregion Constructors

		/// <summary>
		/// Keeping a reference to the project handles some automated clean up operations.
		/// </summary>
		public Project.Project project { get; set; }

		[ProtoAfterDeserialization]
		protected void OnDeserialized()
		{
			// The ID manager must start above the highest stored ID before any new node is
			// created, or new nodes would reuse existing IDs. GetHighestID also fills in
			// missing Parent links, which the later steps rely on.
			this.IDs = new IDManager(GetHighestID());
			BuildLookUp(this.ConnectionTree);
			foreach (var astart in ConnectionTree)
			{
				AddChildNumbersIfMissing(astart);
				AddWireTypeIDIfMissing(astart);
			}
		}

		/// <summary>
		/// This function will walk through the Connection nodes looking for wires that have been deleted and 
		/// removing orphaned connection nodes and other similar clean up operations.
		/// </summary>
		public string Cleanup()
		{
			StringBuilder sb = new StringBuilder();
			List<ConnectionNode> toDelete = new List<ConnectionNode>();
			foreach (ConnectionNode start in this.ConnectionTree)
				CleanupDeletedNodes(start, ref toDelete, ref sb);
			if (toDelete.Count() > 0)
			{
				foreach (ConnectionNode node in toDelete)
					DeleteNode(node);
			}
			sb.Append(CleanupWiresThatReferenceDeadConnections());
			if (sb.Length > 0)
				sb.AppendLine(Environment.NewLine + "This clean up was performed automatically to fix issues" + Environment.NewLine + "that may have been caused by bugs in previous versions." + Environment.NewLine + "If you see this message often contact us.");
			return sb.ToString();
		}

		/// <summary>
		/// Removes a node and attempts to build new connections to the childen of the removed node.
		/// </summary>
		/// <param name="node"></param>
		private void DeleteNode(ConnectionNode node)
		{
			// Children that have their own children become top-level nodes. Leaf children are
			// dropped, because a node alone is not a connection.
			if (node.HasChildren)
			{
				foreach (var child in node.Children)
				{
					child.Parent = null;
					if (child.HasChildren)
						this.ConnectionTree.Add(child);
				}
			}
			if (node.Parent != null)
			{
				node.Parent.Children.Remove(node);
				// A top-level parent with no other children is no longer a connection, so it is
				// removed from the tree.
				if (node.Parent.Children.Count == 0)
					this.ConnectionTree.Remove(node.Parent);
			}
			this.RemoveFromLookUps(node);
			this.ConnectionTree.Remove(node);
		}

		/// <summary>
		/// Child numbers need to be created starting version 13.0.0.16, for existing ConnectionTree
		/// children we need to add them as lists are ordered already.
		/// </summary>
		/// <param name="node"></param>
		private void AddChildNumbersIfMissing(ConnectionNode node)
		{
			if (node != null && node.HasChildren)
			{
				int lastUsed = 0;
				foreach (var child in node.Children)
				{
					if (child.ChildNumber > lastUsed)
						lastUsed = child.ChildNumber;
				}
				// Numbers are assigned only when no child has one. Example: three unnumbered
				// children get 1, 2 and 3. Numbering does not continue below a node that already
				// has a numbered child.
				if (lastUsed == 0)
				{
					for (int i = 0; i < node.Children.Count; i++)
					{
						node.Children[i].ChildNumber = i + 1;
						AddChildNumbersIfMissing(node.Children[i]);
					}
				}
			}
		}

		/// <summary>
		/// We need to look for orphaned connection nodes and 
		/// remove this connection nodes and the entities attached 
		/// to it.  This should only be called as a clean up step at
		/// design load.
		/// </summary>
		private void CleanupDeletedNodes(ConnectionNode node,
									ref List<ConnectionNode> toDelete,
									ref StringBuilder sb)
		{
			if (node != null && node.Product != null)
			{
				BaseDesigner p = project.GetDrawing(node.DrawingID);
				if (p != null)
				{
					IXRARIX.BaseDesigner.Drawing.Entity e = p.designManager.Entities.GetEntity(node.Product.ID);
					if (e == null)
					{
						toDelete.Add(node);
						// If this node is deleted forcefully delete the insert wires
						// so the clean up can finish
						IXRARIX.BaseDesigner.Drawing.Entity[] ents = p.designManager.Entities.GetEntitiesByConnectionID(node.ID, true);
						if (ents != null && ents.Count() > 0)
						{
							p.designManager.Entities.RemoveEntities(ents);
							sb.AppendLine($@"Removed connection node and {ents.Count()} associated wires on {p.Title}: product location does not exist");
						}
						else
							sb.AppendLine($@"Removed connection node: product does on exist on {p.Title}");
					}
					else
					{
						if (project.ProductSchedule.GetProduct(node.Product.ProductID) == null)
						{
							// Remove node & delete product
							toDelete.Add(node);
							p.designManager.Entities.RemoveEntity(e.ID);
							sb.AppendLine($@"Removed node & insert: No Product Schedule Match {node.Product.ProductID}");
						}
						if (node.WireID > 0)
						{
							IXRARIX.BaseDesigner.Drawing.Entity e2 = p.designManager.Entities.GetEntity(node.WireID);
							// A node is not deleted for a missing wire if its parent is already
							// being deleted, because removing the parent already handles it.
							if (e2 == null && !toDelete.Contains(node.Parent))
							{
								// Remove node with missing wire
								toDelete.Add(node);
								sb.AppendLine($@"Removed node: missing wire on {p.Title}");
							}
						}
					}
				}
				else
				{
					toDelete.Add(node);
					sb.AppendLine($@"Removed connection node: drawing does not exist");
				}

				//Check Children
				if (node.HasChildren)
				{
					foreach (ConnectionNode child in node.Children)
					{
						// Once this node is marked for deletion, each child's wires are removed
						// before the child is checked.
						if (p != null && toDelete.Contains(node))
						{
							// Delete wires from deleted nodes
							IXRARIX.BaseDesigner.Drawing.Entity[] ents = p.designManager.Entities.GetEntitiesByConnectionID(child.ID, true);
							if (ents != null && ents.Count() > 0)
							{
								p.designManager.Entities.RemoveEntities(ents);
							}
						}
						CleanupDeletedNodes(child, ref toDelete, ref sb);
					}
				}
			}
			else if (node != null && node.Product == null)
			{

				toDelete.Add(node);
				sb.AppendLine($@"Removed node: No Product");
			}
		}

		/// <summary>
		/// A wire goes missing, create a straight wire to fill it in.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="sb"></param>
		private void RebuildMissingWires(ConnectionNode node, ref StringBuilder sb)
		{
			if (node != null && node.Product != null)
			{
				BaseDesigner p = project.GetDrawing(node.DrawingID);
				if (p != null)
				{
					IXRARIX.BaseDesigner.Drawing.Entity e = p.designManager.Entities.GetEntity(node.Product.ID);
					if (e != null)
					{
						if (node.WireID > 0)
						{
							IXRARIX.BaseDesigner.Drawing.Entity e2 = p.designManager.Entities.GetEntity(node.WireID);
							if (e2 == null)
							{
								// Missing wire rebuild with straight line
								RebuildWire(node, p);
								sb.AppendLine($@"Rebuilt missing wire {p.Title}");
							}
						}
					}
				}

				//Check Children
				if (node.HasChildren)
				{
					foreach (ConnectionNode child in node.Children)
					{
						RebuildMissingWires(child, ref sb);
					}
				}
			}
		}

		/// <summary>
		/// Removes wires whose connection ID no longer matches a connection
		/// that touches their design.
		/// </summary>
		private string CleanupWiresThatReferenceDeadConnections()
		{
			StringBuilder sb = new StringBuilder();

			var designers = project.GetLayoutDesigners();

			foreach (var design in designers)
			{
				var wiresToBeRemoved = new List<Entity>();

				var allWires = design.designManager.Entities.GetAllWires();
				foreach (var wire in allWires)
				{
					if (wire is IConnectable)
					{
						var connectableWire = (IConnectable)wire;
						if (connectableWire.ConnectionID > 0)
						{
							var con = FindNode(null, connectableWire.ConnectionID);
							// A wire may be on a drawing other than its node's only if the node's
							// parent or one of its children is on that drawing, which makes it a
							// bridge wire.
							if (con != null && con.DrawingID != design.DesignerID)
							{
								// Connection requested outside this designer so check if it's a valid crossdrawing connection
								bool foundOtherDesignID = false;

								if (con.Parent != null && con.Parent.DrawingID == design.DesignerID)
									foundOtherDesignID = true;
								foreach (var child in con.Children)
								{
									if (child.DrawingID == design.DesignerID)
									{
										foundOtherDesignID = true;
										break;
									}
								}
								if (!foundOtherDesignID)
									con = null;
							}
							if (con == null)
							{
								wiresToBeRemoved.Add(wire);
							}
						}
					}
				}
				if (wiresToBeRemoved.Count > 0)
				{
					design.designManager.Entities.RemoveEntities(wiresToBeRemoved);
					sb.AppendLine($@"Removed {wiresToBeRemoved.Count()} wire(s) on {design.Title}: connection does not exist in connection data");
				}
			}
			return sb.ToString();
		}

		/// <summary>
		/// AutoAdd Cable doesn't always update the wire type ID on all levels
		/// </summary>
		/// <param name="node"></param>
		private void AddWireTypeIDIfMissing(ConnectionNode node)
		{
			// Only a node with exactly one child takes that child's wire type.
			if (node.WireTypeID < 0 && node.Children.Count == 1)
			{
				if (node.Children[0].WireTypeID > 0)
					node.WireTypeID = node.Children[0].WireTypeID;
			}
		}

		/// <summary>
		/// Replaces the existing contents of this map with the contents of the given map.
		/// Rebuilds the lookUps and IDManager as well.
		/// </summary>
		/// <param name="connectionMgr"></param>
		public void SetConnectionTree(Connection connectionMgr, BaseDesigner designer)
		{
			// The tree is shared with the other Connection object, not copied.
			this.ConnectionTree = connectionMgr.ConnectionTree;
			this.IDs = new IDManager(GetHighestID());
			this.lookUp.Clear();
			BuildLookUp(this.ConnectionTree);
			UpdateProductInsertReferences(designer);
		}

		protected int GetHighestID()
		{
			int count = 1;
			if (ConnectionTree != null)
			{
				foreach (ConnectionNode node in this.ConnectionTree)
				{
					if (node.ID > count)
						count = node.ID;
					GetMaxID(node, ref count);
					SetParent(node);
				}
			}
			return count;
		}

		protected void GetMaxID(ConnectionNode n, ref int maxID)
		{
			foreach (ConnectionNode node in n.Children)
			{
				if (node.ID > maxID)
					maxID = node.ID;
				if (node.HasChildren)
					GetMaxID(node, ref maxID);
			}
		}

		protected void SetParent(ConnectionNode n)
		{
			foreach (ConnectionNode node in n.Children)
			{
				if (node.Parent == null)
					node.Parent = n;
				if (node.HasChildren)
					SetParent(node);
			}
		}


		public ConnectionNode[] GetNetworkBackBone()
		{
			var networkProducts = project.ProductSchedule.GetProductsNetworkLevel();
			var nodes = new List<ConnectionNode>();
			foreach (var node in this.ConnectionTree)
			{
				var prod = project.ProductSchedule.GetProduct(node.Product.ProductID);
				if (prod != null && networkProducts.Contains(prod))
				{
					// Works on a copy so the pruning below does not change the live tree. DeepCopy
					// returns null if serialization fails.
					var copy = DeepCopy(node);
					RemoveNonNetworkNodes(copy, networkProducts);
					nodes.Add(copy);
				}
			}
			return nodes.ToArray();
		}

		private void RemoveNonNetworkNodes(ConnectionNode start, List<Product> networkProducts)
		{
			var ToBeRemoved = new List<ConnectionNode>();
			foreach (var child in start.Children)
			{
				bool networkProduct = false;
				if (child.Product != null)
				{
					var prod = project.ProductSchedule.GetProduct(child.Product.ProductID);
					if (prod != null && networkProducts.Contains(prod))
					{
						networkProduct = true;
					}
				}
				if (!networkProduct)
					ToBeRemoved.Add(child);
				else
					RemoveNonNetworkNodes(child, networkProducts);
			}
			// Any non-network child is removed along with everything below it, even network
			// products further down.
			start.Children.RemoveAll(x => ToBeRemoved.Contains(x));
		}

		/// <summary>
		/// Walk the connection tree to find all of the nodes in the specified drawing
		/// </summary>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		public ConnectionNode[] GetConnectionNodesByDrawingID(int drawingID)
		{
			var found = new List<ConnectionNode>();
			SearchForNodesByDrawing(this.ConnectionTree, drawingID, ref found);
			return found.ToArray();
		}

		/// <summary>
		/// Recursively collects the topmost nodes that belong to the given drawing.
		/// </summary>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		private List<ConnectionNode> SearchForNodesByDrawing(IList<ConnectionNode> nodes,
			int drawingID, ref List<ConnectionNode> found)
		{
			foreach (var node in nodes)
			{
				// Once a node matches, its subtree is not searched, so only the topmost matches
				// are returned.
				if (node.DrawingID == drawingID)
				{
					found.Add(node);
				}
				else if (node.HasChildren)
				{
					SearchForNodesByDrawing(node.Children, drawingID, ref found);
				}
			}
			return found;
		}

		/// <summary>
		/// Finds all nodes that contain at least one product in this room.
		/// This function uses roomID to find all the dmx inserts that exist 
		/// in this room then finds their ConnectionNode and using this root node
		/// trims off all children that don't exist in this room.
		/// </summary>
		/// <param name="drawingID">
		/// Used to avoid issues where different designs use the same ID as an
		/// instance id.
		/// </param>
		/// <param name="roomID">
		/// used to link node back to a room in the DesignManager
		/// </param>
		/// <returns></returns>
		public ConnectionNode[] GetConnectionNodesByRoom(int drawingID, int roomID, bool trimToRoom = true)
		{
			var conn = new List<ConnectionNode>();
			var designer = project.GetDrawing(drawingID);
			if (designer != null)
			{
				var roomProducts = designer.designManager.Entities.GetRoomProducts(roomID);
				// remove all network products
				if (roomProducts != null)
				{
					var nonNetworkProducts = new List<ProductInsert>();
					var usedProducts = new List<int>();
					foreach (var insert in roomProducts)
					{
						// Network-level inserts are marked as used, so they are never returned as
						// the start of a room run.
						if (!project.ProductSchedule.GetProduct(insert.ProductID).IsNetworkLevel())
							nonNetworkProducts.Add(insert);
						else
							usedProducts.Add(insert.ID);
					}
					roomProducts = nonNetworkProducts;
					if (roomProducts != null && roomProducts.Count > 0)
					{
						foreach (var dmx in roomProducts)
						{
							// First find the correct Connection
							var match = this.FindProductConnection(dmx.ID, drawingID);
							if ( match != null && !usedProducts.Contains(dmx.ID))
							{
								// Starting from this root node remove all children that don't
								// touch this room.
								var node = this.FindRoomConnectionString(match, roomProducts, usedProducts, trimToRoom);
								// The returned node doesn't have a parent by default, in this context
								// this is the desired behavior.
								if (node != null)
								{
									conn.Add(node);
								}
							}
						}
						// Reduce nodes to remove duplicates and any nodes that are a sub set of another.
						if (conn.Count() > 1)
						{
							var reducedConnections = new List<ConnectionNode>();
							foreach (var rootNode in conn)
							{
								// Check the root nodes run for the this roots ID.
								bool foundMatch = true;
								// Drops any root that lies inside another root's run, and drops
								// duplicate instances.
								foreach (var otherNode in conn)
								{
									if (otherNode.ID != rootNode.ID
										&& this.CheckIfRunContainsNode(otherNode, rootNode.ID))
									{
										foundMatch = false;
										break;
									}
								}
								if (foundMatch && !reducedConnections.Contains(rootNode))
									reducedConnections.Add(rootNode);
							}
							conn = reducedConnections;
						}
						return conn.ToArray();
					}
				}
			}
			return null;
		}

		bool CheckIfRunContainsNode(ConnectionNode start, int searchNodeID)
		{
			if (start.ID == searchNodeID)
				return true;
			if (start.HasChildren)
			{
				foreach (var child in start.Children)
				{
					if (this.CheckIfRunContainsNode(child, searchNodeID))
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Finds all nodes that contain at least one product in this zone.
		/// This function uses zoneID to find all the dmx inserts that exist 
		/// in this zone then finds their ConnectionNode and using this root node
		/// trims off all children that don't exist in this zone.
		/// </summary>
		/// <param name="drawingID">
		/// Used to avoid issues where different designs use the same ID as an
		/// instance id.
		/// </param>
		/// <param name="zoneID">Zone to find navigate connections.</param>
		/// <returns></returns>
		public ConnectionNode[] GetConnectionNodesByZone(int drawingID, int zoneID)
		{
			var conn = new List<ConnectionNode>();
			var designer = project.GetDrawing(drawingID);
			var zone = project.ZoneManager.GetZone(zoneID);
			if (designer != null && zone != null && zone.ProductsInZone != null)
			{
				var roomProducts = zone.ProductsInZone.ToList();
				var nonNetworkProducts = new List<ProductInsert>();
				var usedProducts = new List<int>();
				foreach (var insert in zone.ProductsInZone)
				{
					if (!project.ProductSchedule.GetProduct(insert.ProductID).IsNetworkLevel())
						nonNetworkProducts.Add(insert);
					else
						usedProducts.Add(insert.ID);
				}
				roomProducts = nonNetworkProducts;
				if (roomProducts != null && roomProducts.Count > 0)
				{
					foreach (var dmx in roomProducts)
					{
						var match = this.FindProductConnection(dmx.ID, drawingID);
						if ( match != null && !usedProducts.Contains(dmx.ID))
						{
							// Starting from this root node remove all children that don't
							// touch this room.
							var node = this.FindRoomConnectionString(match, roomProducts, usedProducts, false);
							// The returned node doesn't have a parent by default, in this context
							// this is the desired behavior.
							if (node != null)
							{
								conn.Add(node);
							}
						}
					}
					return conn.ToArray();
				}
			}
			return null;
		}

		/// <summary>
		/// Returns a list of strings representing all of the Rooms a given connection path passes through, 
		/// </summary>
		/// <param name="drawingID"></param>
		/// <param name="roomID"></param>
		/// <returns></returns>
		public List<string> GetAllRoomsOnRun(int drawingID, int roomID)
		{
			var designer = project.GetDrawing(drawingID);
			var connections = GetConnectionNodesByRoom(drawingID, roomID, false);
			var allProducts = new List<ProductInsert>();

			if (connections != null)
			{
				foreach (var conn in connections)
				{
					GetRunInserts(conn, ref allProducts);
				}
			}

			Dictionary<Room, List<ProductInsert>> groupedProducts = designer.designManager.Entities.GetProductsGroupedByRoom();
			var roomNames = new HashSet<string>();

			foreach (ProductInsert prod in allProducts)
			{
				foreach (Room room in groupedProducts.Keys)
				{
					if (groupedProducts[room].Where(x => x.ID == prod.ID).FirstOrDefault() != null)
					{
						roomNames.Add(room.Label);
						break;
					}
				}
			}
			return roomNames.ToList();
		}

		/// <summary>
		/// Walk the connection tree to find all instances of products
		/// with N as a top level in drawingID 
		/// </summary>
		/// <param name="drawingID"></param>
		/// <param name="wireID"></param>
		/// <returns></returns>
		public ConnectionNode[] GetConnectionNodesByWireTypeID(int drawingID, int wireID)
		{
			var found = new List<ConnectionNode>();
			SearchForNodesByDrawingAndWire(this.ConnectionTree, drawingID, wireID, ref found);
			List<ConnectionNode> tl = new List<ConnectionNode>();
			foreach (var node in found)
			{
				// Moves up to the highest ancestor that has the same wire type. Several matches
				// can lead to the same root, and that root then appears more than once.
				tl.Add(WalkUpNodeOnWireType(node, wireID));
			}
			return tl.ToArray();
		}
		private ConnectionNode WalkUpNodeOnWireType(ConnectionNode start, int wire)
		{
			if (start.Parent != null && start.Parent.WireTypeID == wire)
				return WalkUpNodeOnWireType(start.Parent, wire);
			else
				return start;
		}

		private List<ConnectionNode> SearchForNodesByDrawingAndWire(IList<ConnectionNode> nodes,
			int drawingID, int wireID, ref List<ConnectionNode> found)
		{
			foreach (var node in nodes)
			{
				if (node.DrawingID == drawingID && node.WireTypeID == wireID)
				{
					found.Add(node);
				}
				else if (node.HasChildren)
				{
					SearchForNodesByDrawingAndWire(node.Children, drawingID, wireID, ref found);
				}
			}
			return found;
		}

		/// <summary>
		/// Recursively walks this run add new dmx inserts to the found list.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="found"></param>
		private void GetRunInserts(ConnectionNode node, ref List<ProductInsert> found)
		{
			found.Add(node.Product);
			if (node.HasChildren)
			{
				foreach (var child in node.Children)
					GetRunInserts(child, ref found);
			}
		}

		/// <summary>
		/// Given a root node that contains a dmx instance walks its Connection map and
		/// removes all nodes that resulted in dmx products leaving a chain of nodes
		/// that leaf products that are part of the unique dmx string.
		/// </summary>
		/// <param name="firstNode">Node dmx instance is stored by reference</param>
		/// <param name="roomProducts"></param>
		/// <returns></returns>
		private ConnectionNode FindRoomConnectionString(ConnectionNode firstNode,
			List<ProductInsert> roomProducts, List<int> usedProducts, bool trimToRoom)
		{
			if (firstNode != null)
			{
				var rootRun = SearchRoomProductParents(firstNode, roomProducts);
				if (rootRun != null)
				{
					// Works on a copy of the run; it is trimmed to the room and then given the
					// original parent reference.
					var node = new ConnectionNode(rootRun, true);
					RemoveNodesNotInRoom(null, node, roomProducts, usedProducts, trimToRoom);
					node.Parent = rootRun.Parent;
					return node;
				}
			}
			return null;
		}

		/// <summary>
		/// Recursively walk up a nodes Parents until we find a node
		/// that has a product parent that is not in the room.
		/// When we find a node with a product in a room we return
		/// its parent.  In the case where someone passes in a node
		/// that has a top level ancestor that is not in the room
		/// we will continue to move back down the tree until we
		/// find a node that is in the room and return this node.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="roomProducts"></param>
		/// <returns></returns>
		private ConnectionNode SearchRoomProductParents(ConnectionNode node, List<ProductInsert> roomProducts)
		{
			if (node.Parent != null && roomProducts.Contains(node.Parent.Product))
			{
				var parentNode = SearchRoomProductParents(node.Parent, roomProducts);
				if (parentNode != null)
				{
					// Stops below a network-level ancestor so a run never starts at a network
					// device.
					if (project.ProductSchedule.GetProduct(parentNode.Product.ProductID).IsNetworkLevel())
						return node;
					else
						return parentNode;
				}
			}
			else
			{
				return node;
			}
			return null;
		}

		/// <summary>
		/// Method guarantees that the run we are about to save
		/// does not exit the user defined boundaries of the DMX product.
		/// Recursive method that removes all nodes that don't exist in
		/// the list of roomProducts.  Method will recurse and remove all
		/// branches that split from this run and only travel through product
		/// instances contained in this room.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="roomProducts"></param>
		private bool RemoveNodesNotInRoom(ConnectionNode parent, ConnectionNode node,
			 List<ProductInsert> roomProducts, List<int> usedProducts, bool trimToRoom)
		{
			// Node is within this room so recurse past node
			if (roomProducts.Where(x => x.ID == node.Product.ID).FirstOrDefault() != null)
			{
				usedProducts.Add(node.Product.ID);
				if (node.HasChildren)
				{
					foreach (var child in node.Children)
					{
						// The first branch that is trimmed ends the walk, so any later children of
						// that node are left untrimmed.
						if (!RemoveNodesNotInRoom(node, child, roomProducts, usedProducts, trimToRoom))
							return false;
					}
				}
			}
			// Node is no longer within this room, remove node and stop recursing
			else if (parent != null)
			{
				if (trimToRoom)
				{
					parent.Children.Remove(node);
					return false;
				}
				else
				{
					usedProducts.Add(node.Product.ID);
					if (node.HasChildren)
					{
						foreach (var child in node.Children)
						{
							if (!RemoveNodesNotInRoom(node, child, roomProducts, usedProducts, trimToRoom))
								return false;
						}
					}
				}
			}
			return true;
		}

		/// <summary>
		/// After we call this method newCopy holds an exact but distinct copy
		/// of previous.
		/// </summary>
		public ConnectionNode DeepCopy(ConnectionNode copy)
		{
			// Serializes with the registered model, which includes the ConnectionNode fields, and
			// deserializes into a separate object tree. Any serializer failure gives null.
			RuntimeTypeModel model = DefineConnectionMetaInfo(null, -1);
			using (MemoryStream ms = new MemoryStream())
			{
				try
				{
					model.Serialize(ms, copy);
				}
				catch (Exception)
				{ }
				using (MemoryStream ms2 = new MemoryStream(ms.ToArray()))
				{
					try
					{
						return Serializer.Deserialize<ConnectionNode>(ms2);
					}
					catch (Exception)
					{
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Total up the distance between two nodes.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		public double DistanceToBridge(ConnectionNode node)
		{
			double distance = 0;
			DistanceToParent(node, ref distance);
			return distance;
		}

		private void DistanceToParent(ConnectionNode node, ref double distance)
		{
			if (node.Product != null && !project.ProductSchedule.IsNetworkControl(node.Product.ProductID))
			{
				double d = node.LinearDistance;
				// Stops at the first node without a positive length, at a network-control product,
				// or at the root.
				if (d > 0)
				{
					distance += d;
					if (node.Parent != null)
						DistanceToParent(node.Parent, ref distance);
				}
			}
		}

		private void ReverseNode(ConnectionNode chain, ConnectionNode toBeReverse,
				ref List<Entity> reversed)
		{
			if (toBeReverse.Parent != null)
			{
				// Creates a copy of the old parent under the chain. It takes the parent's node ID
				// and the child's wire, so existing wires keep their connection ID.
				ConnectionNode reversedParent = new ConnectionNode(toBeReverse.Parent.ID, chain,
					toBeReverse.Parent.Product, toBeReverse.DrawingID, toBeReverse.WireTypeID);
				reversedParent.WireID = toBeReverse.WireID;
				// A node reached for reversal must already have a wire, because its spline is
				// re-pointed and reversed.
				if (reversedParent.WireID == 0)
					throw new Exception("Node does not have a valid wireID");
				Spline s = (Spline)project.GetDrawing(toBeReverse.DrawingID)
					.designManager.Entities.GetEntity(reversedParent.WireID);
				if (s != null)
				{
					reversed.Add(s.DeepCopy());
					s.ConnectionID = reversedParent.ID;
					s.Reverse();
				}

				reversedParent.Children.Clear();

				// Overwrites the old parent's lookup entry with the copy, since both have the same
				// ID.
				this.lookUp[reversedParent.ID] = reversedParent;
				chain.Children.Add(reversedParent);
				ReverseNode(reversedParent, toBeReverse.Parent, ref reversed);
			}
			else
			{
				// The old root has been copied into the chain, so it leaves the top level of the
				// tree.
				this.ConnectionTree.Remove(toBeReverse);
			}
		}

		private ConnectionNode ReverseChainRecursive(ConnectionNode Forwards,
					ConnectionNode lastBackwards, ref List<Entity> reversed,
					ConnectionNode endOfBackwards = null)
		{
			// Reversal creates new nodes, so the product index is cleared. It is rebuilt the next
			// time it is requested.
			if (this.productLookUp != null)
				this.productLookUp.Clear();
			if (Forwards.Children.Count == 1)
			{
				// continue forwards
				ConnectionNode nw = new ConnectionNode(IDs.GetNewID(), null,
									Forwards.Product, Forwards.DrawingID, Forwards.Children[0].WireTypeID);
				nw.WireID = Forwards.Children[0].WireID;

				if (lastBackwards != null)
				{
					// The previously built node becomes the child of this one. Its spline is
					// reversed so the first knot stays at the parent end, and the original spline
					// is kept in a copy in reversed.
					nw.Children.Add(lastBackwards);
					Spline s = (Spline)project.GetDrawing(lastBackwards.DrawingID)
						.designManager.Entities.GetEntity(lastBackwards.WireID);
					if (s != null)
					{
						reversed.Add(s.DeepCopy());
						s.Reverse();
						lastBackwards.ReParentNode(nw, s);
					}
					else
					{
						lastBackwards.ReParentNode(nw);
					}
				}
				this.lookUp[nw.ID] = nw;

				// Remembers the first new node, which was built for the old root, so it can be
				// returned at the end of the chain.
				return ReverseChainRecursive(Forwards.Children[0], nw, ref reversed,
									lastBackwards == null ? nw : endOfBackwards);
			}
			else if (Forwards.Children.Count == 0)
			{
				// endpoint, start going backwards
				ConnectionNode nw = new ConnectionNode(IDs.GetNewID(), null,
									Forwards.Product, Forwards.DrawingID, Forwards.WireTypeID);
				nw.WireID = -1;

				if (lastBackwards != null)
				{
					nw.Children.Add(lastBackwards);
					Spline s = (Spline)project.GetDrawing(lastBackwards.DrawingID)
						.designManager.Entities.GetEntity(lastBackwards.WireID);
					if (s != null)
					{
						reversed.Add(s.DeepCopy());
						s.Reverse();
						lastBackwards.ReParentNode(nw, s);
					}
					else
					{
						lastBackwards.ReParentNode(nw);
					}
				}

				this.lookUp[nw.ID] = nw;
				this.ConnectionTree.Add(nw);

				// Reaching the old leaf makes it the new root of the tree. The return value is the
				// new node for the old root, which is now the end of the chain and where the next
				// product is attached.
				return endOfBackwards;
			}
			// A node with more than one child cannot be reversed, so null tells the caller the
			// reversal failed.
			return null;
		}

		private void AddConnectionToTree(ConnectionNode node)
		{
			this.ConnectionTree.Add(node);
		}

		private List<ConnectionNode> GetConnectionTree(int wiretypeID)
		{
			return this.ConnectionTree;
		}

		/// <summary>
		/// Adds a chain of MDX products in the order in their appear in the
		/// MDX chain where the first product in the array is the root node.
		/// Adds wire entities associated with these connection, again the
		/// first wire is the one running from the root node and on down the chain.
		/// A dmx chain can be on multiple drawings by adding the wire that crosses
		/// design boundaries set its connectionID field to the ID of the
		/// last connection in the previous drawing, then add the next ProductInsert
		/// and set its DrawingID to the new drawing.
		/// </summary>
		public ConnectionNode AddConnections2(ProductInsert[] products,
											 List<Spline> wires, int drawingID, int WireProductID,
											 ref List<Entity> reversed, bool CanTryReverse = true)
		{
			if (CanTryReverse)
			{
				this.lastConnectErrorMessage = "";
			}
			if (products.Length > 1)
			{
				ConnectionNode conn;
				ConnectionNode root = FindNode(GetConnectionTree(WireProductID),
						products[0], drawingID, WireProductID);
				if (root != null)
				{
					// When we get here it means the chain starts from the root of
					// an existing line

					// Preserve root node and gracefully remove everything past it
					try
					{
						conn = ConnectNext(root, products[1], wires[0], WireProductID, drawingID, ref reversed);
					}
					catch (Exception e)
					{
						if (this.lastConnectErrorMessage != e.Message)
						{
							this.lastConnectErrorMessage += e.Message;
						}
						conn = null;
					}
					if (conn == null)
					{
						if (CanTryReverse)
						{
							// Retries once with the products and wires in reverse order.
							// CanTryReverse=false stops a second retry, and the error message is
							// kept so it can add to the first error.
							var reverseChain = Enumerable.Reverse(products);
							// List.Reverse changes the caller's list in place, so after the retry
							// the caller sees the wires in reverse order.
							wires.Reverse();
							return AddConnections2(reverseChain.ToArray(),
															 wires, drawingID, WireProductID,
															 ref reversed, false);
						}
						// couldn't connect second product, bail immediately
						wires.Clear();
						throw new Exception(this.lastConnectErrorMessage);
					}
				}
				else
				{
					// in this case we are starting from an empty place and
					// trying to add a full chain, here we need to build
					// new custom connection then policy rules.
					var p = this.project.ProductSchedule.GetProduct(products[0].ProductID);

					ConnectionNode start = new ConnectionNode(IDs.GetNewID(), null,
						products[0], drawingID, WireProductID);
					// The new root goes into the lookup before ConnectNext but joins the tree only
					// if the first link succeeds.
					this.lookUp[start.ID] = start;

					try
					{
						conn = ConnectNext(start, products[1], wires[0], WireProductID, drawingID, ref reversed);
					}
					catch (Exception e)
					{
						if (this.lastConnectErrorMessage != e.Message)
						{
							this.lastConnectErrorMessage += e.Message;
						}
						conn = null;
					}
					if (conn != null)
					{
						AddConnectionToTree(start);
					}
					else
					{
						if (CanTryReverse)
						{
							var reverseChain = Enumerable.Reverse(products);
							wires.Reverse();
							return AddConnections2(reverseChain.ToArray(),
															 wires, drawingID, WireProductID,
															 ref reversed, false);
						}
						// couldn't connect second product, bail immediately
						wires.Clear();
						throw new Exception(this.lastConnectErrorMessage);
					}
				}

				// After we've created are root nodes start adding children
				// starting from the third product we know we have a successful
				// root hook up.
				int len = products.Length;
				// Wire i-1 joins products i-1 and i. Example: three products use wires 0 and 1.
				for (int i = 2; i < len; i++)
				{
					try
					{
						conn = ConnectNext(conn, products[i], wires[i - 1], WireProductID, drawingID, ref reversed);
					}
					catch (Exception ex1)
					{
						if (this.lastConnectErrorMessage != ex1.Message)
						{
							this.lastConnectErrorMessage += ex1.Message;
						}
						// Destroy rest of wires, return partial connection
						wires.RemoveRange(i - 1, wires.Count - (i - 1));
						throw new Exception(this.lastConnectErrorMessage);
					}
					if (conn == null)
					{
						// Destroy rest of wires, return partial connection
						wires.RemoveRange(i - 1, wires.Count - (i - 1));
						throw new Exception(this.lastConnectErrorMessage);
					}
				}
				this.lastConnectErrorMessage = "";
				return conn;
			}
			return null;
		}

		/// <summary>
		/// Given a ProductInsert appends it as a child to the given last node.
		/// The method first checks if the node already exists as a child to
		/// another node.  If so then the method examines whether the node is
		/// a top level node of a separate node, if so it appends this product to
		/// the end of this product.  If the node is not a top level node, the
		/// method will try to reverse the chain from here to the top.  Reversing
		/// the top down product string makes the previous product the parent node
		/// of any subsequent node.  After we successfully reverse the top down
		/// chain we check if we meet the requirements for adding a nrew node as the
		/// parent of this node.  If we can't reverse this chain, old chain stays the
		/// same and new chain is not connected.
		///
		/// Finally, if the node is not already in a chain we check to see if last
		/// has reached its socket limit and that we are not a top level product.
		/// </summary>
		private ConnectionNode ConnectNext(ConnectionNode last, ProductInsert prod,
			Spline wire, int WireProductID, int drawingID, ref List<Entity> reversed)
		{
			Product targetProduct = this.project.ProductSchedule.GetProduct(prod.ProductID);
			Product sourceProduct = this.project.ProductSchedule.GetProduct(last.Product.ProductID);
			// On the default wire, a gateway may only be connected below another gateway or a
			// product whose catalog starts with "nethsw".
			if (WireProductID == project.ProductSchedule.GetDefaultWireType().ID &&
					!sourceProduct.Catalog.ToLowerInvariant().StartsWith("nethsw") &&
					targetProduct.IsGateway() && !sourceProduct.IsGateway())
			{
				throw new Exception(" System controller products must be at the top level");
			}
			if (targetProduct.IsGateway() && sourceProduct.IsGateway())
			{
				throw new Exception("Can not directly connect two gateway/system controllers");
			}
			if (!GetProductAllowedParents(prod, WireProductID))
			{
				throw new Exception(" Can not be connected on this type of wire");
			}
			int maxChildren = GetProductMaxChildren(last.Product, WireProductID);
			bool cat5 = this.WireIsCat5(WireProductID);
			// The names are swapped: sourceProps holds the target product's properties and
			// targetProps holds the source's. The check below compares the two, so the swap does
			// not change it.
			ConnectivityProperties sourceProps = targetProduct.GetProperty<ConnectivityProperties>();
			ConnectivityProperties targetProps = sourceProduct.GetProperty<ConnectivityProperties>();
			if (cat5)
			{
				// If Cat5 wire requested make sure both products are the same Cat5 type
				if (sourceProps != null && targetProps != null && sourceProps.IsnLight != targetProps.IsnLight)
				{
					throw new Exception(" Product is not nlight compatible");
				}
				else if (sourceProps == null || targetProps == null)
				{
					throw new Exception(" Product connectivity information missing");
				}
			}
			if (maxChildren > 0)
			{
				ConnectionNode curNode = FindNode(GetConnectionTree(WireProductID), prod, drawingID, WireProductID);
				// Flattens the wire to Z=0 before it is attached.
				for (var i = 0; i < wire.CombinedKnotsCps.Length; ++i)
				{
					wire.CombinedKnotsCps[i].Z = 0.0;
				}
				for (var i = 0; i < wire.Knots.Length; ++i)
				{
					wire.Knots[i].Z = 0.0;
				}
				if ( curNode != null )
				{
					if (curNode.Parent == null)
					{
						// Attaching the head of a run to the end of that same run would close a
						// loop on the same drawing.
						if (this.FindRunStartProduct(last).ID == prod.ID &&
							last.DrawingID == drawingID)
						{
							this.lastConnectErrorMessage = " Connection would create loop";
							return null;
						}
						else if (last.GetChildCountForWireType(WireProductID) < maxChildren )
						{
							// The child number is assigned before the node is added, because
							// DetermineChildNumber reads the parent's existing children.
							curNode.ChildNumber = ConnectionNode.DetermineChildNumber(last);
							last.Children.Add(curNode);
							curNode.WireTypeID = WireProductID;
							curNode.ReParentNode(last, wire);
							GetConnectionTree(WireProductID).Remove(curNode);
							this.lookUp[curNode.ID] = curNode;
							return curNode;
						}
						else if (this.RunCanBeReversed(curNode, true))
						{
							// The parent has no free port, so the target's run is reversed and the
							// call is repeated with the new arrangement.
							if (ReverseChainRecursive(curNode, null, ref reversed, null) != null)
							{
								GetConnectionTree(WireProductID).Remove(curNode);
								return ConnectNext(last,
										prod, wire, WireProductID, drawingID, ref reversed);
							}
							else
								throw new Exception(" Failed attempting to reverse node, connection structure compromised, we recommend you revert to last save");
						}
					}
					else
					{
						int targetMaxChildren = GetProductMaxChildren(curNode.Product, WireProductID);

						if (this.RunCanBeReversed(curNode, true) &&
							curNode.GetChildCountForWireType(WireProductID) < targetMaxChildren &&
							last.GetChildCountForWireType(WireProductID) < maxChildren)
						{
							ConnectionNode newNode = new ConnectionNode(IDs.GetNewID(), last,
								curNode.Product, wire, drawingID, WireProductID);
							last.Children.Add(newNode);
							this.lookUp[newNode.ID] = newNode;
							// The target is in the middle of a run. A new node for it is added
							// under last, and its old ancestors are copied below it in reverse
							// order.
							ReverseNode(newNode, curNode, ref reversed);
							return newNode;
						}
						else if (curNode.GetChildCountForWireType(WireProductID) >= targetMaxChildren)
						{
							throw new Exception(" Could not reverse run, end node couldn't accept another child connection.");
						}
						else if (last.GetChildCountForWireType(WireProductID) > maxChildren)
						{
							throw new Exception(" Start node couldn't accept another child connection.");
						}
						else
						{
							throw new Exception(" Could not reverse run because its in middle of a run or connected to the network");
						}
					}
				}
				else
				{
					if ( last.GetChildCountForWireType( WireProductID ) < maxChildren )
					{
						ConnectionNode newNode = new ConnectionNode( IDs.GetNewID(), last, prod, wire, drawingID, WireProductID );
						last.Children.Add( newNode );
						this.lookUp[newNode.ID] = newNode;
						return newNode;
					}
					else if ( this.RunCanBeReversed( last, true ) )
					{
						// last is full, so its chain is reversed and the connection is retried
						// from the returned node.
						ConnectionNode newLast = this.ReverseChainRecursive(last, null, ref reversed, null);
						if ( newLast != null )
						{
							GetConnectionTree(WireProductID).Remove( last );
							this.RemoveFromLookUps( last );
							return this.ConnectNext( newLast, prod, wire, WireProductID, drawingID, ref reversed );
						}
						else
							throw new Exception(" Failed attempting to reverse node, connection structure compromised, we recommend you revert to last save");
					}
				}
				// Clears the saved message so only this error text is shown.
				this.lastConnectErrorMessage = "";
				throw new Exception(" Product couldn't accept another connection on this wire");
			}
			throw new Exception(" Product doesn't accept connection on this wire");
		}

		/// <summary>
		/// Recursively searches a chain until the start is found.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		private ProductInsert FindRunStartProduct(ConnectionNode node)
		{
			if (node.Parent != null)
				return this.FindRunStartProduct(node.Parent);
			else
				return node.Product;
		}

		private bool WireIsCat5( int wireID )
		{
			// The first wire whose catalog contains "cat" is cached for later calls. Other Cat
			// wire products still go through the catalog lookup.
			if (this.Cat5ProductID > 0 && this.Cat5ProductID == wireID)
				return true;
			Product wire = project.ProductSchedule.GetProduct( wireID );
			if (wire != null && wire.Type == Product.ObjectType.Wire)
			{
				if (wire.Catalog.ToLowerInvariant().Contains("cat"))
				{
					this.Cat5ProductID = wire.ID;
					return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Walks up the run from the given node and tests whether the run is a
		/// simple single-path chain on one drawing that can be reversed.
		/// </summary>
		/// <param name="node"></param>
		/// <returns></returns>
		private bool RunCanBeReversed( ConnectionNode node, bool topLevel = true )
		{
			// Only a leaf or a root can start a reversal. A node in the middle of a run with
			// children cannot.
			if ( topLevel && node.HasChildren && node.Parent != null )
				return false;
			if ( node.Product != null && GetProductMaxChildren( node.Product, node.WireTypeID ) > 1 )
				return false;
			if ( node.Children.Count > 1 )
				return false;
			if ( node.Parent != null )
			{
				// A run that crosses drawings is never reversed.
				if (node.Parent.DrawingID != node.DrawingID)
				{
					return false;
				}
				if (node.Parent.Product != null)
				{
					if (GetProductMaxChildren(node.Parent.Product, node.Parent.WireTypeID) > 1)
						return false;
					if (node.Parent.Children.Count > 1)
						return false;
					return RunCanBeReversed(node.Parent, false);
				}
				return false;
			}
			return true;
		}

		/// <summary>
		/// Checks if the product exists in any way in this run.
		/// </summary>
		/// <param name="node"></param>
		/// <param name="insertID"></param>
		/// <param name="insertDrawing"></param>
		/// <returns></returns>
		private bool InsertAlreadyInRun( ConnectionNode node, int insertID, int insertDrawing )
		{
			if ( node.Product != null && node.Product.ID == insertID
						&& node.DrawingID == insertDrawing )
			{
				return true;
			}
			else if ( node.HasChildren )
			{
				foreach ( var child in node.Children )
				{
					if ( this.InsertAlreadyInRun( child, insertID, insertDrawing ) )
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Given a product this method looks up the things its allowed
		/// to connect to and gets the maximum allowed number of direct
		/// products that can connect to a given chain.
		/// </summary>
		/// <param name="instance"></param>
		/// <returns></returns>
		public int GetProductMaxChildren( ProductInsert instance, int wireID )
		{
			var prod = project.ProductSchedule.GetProduct(instance.ProductID);
			if ( prod != null )
			{
				var prop = prod.GetProperty<ConnectivityProperties>();
				if ( prop != null )
				{
					return prop.GetMaxChildrenForWire( GetWireType( wireID ) );
				}
			}
			return 0;
		}
		/// <summary>
		/// Checks whether the product may be connected on the given wire type
		/// according to its connection rules.
		/// </summary>
		/// <param name="instance"></param>
		/// <returns></returns>
		public bool GetProductAllowedParents( ProductInsert instance, int wireID )
		{
			var prod = project.ProductSchedule.GetProduct(instance.ProductID);
			if ( prod != null )
			{
				var prop = prod.GetProperty<ConnectivityProperties>();
				if ( prop != null )
				{
					// With no rule table, every wire type is allowed.
					if ( prop.WireConnectionRules == null )
						return true;
					if ( prop.WireConnectionRules.ContainsKey( GetWireType( wireID ) ) )
						return true;
				}
			}
			return false;
		}

		/// <summary>
		/// Converts a wire product ID to its wire connection type.
		/// </summary>
		/// <param name="ProductID"></param>
		/// <returns></returns>
		public WireConnectionRule.ConnectionWire GetWireType( int ProductID )
		{
			var prod = project.ProductSchedule.GetProduct(ProductID);
			if ( prod != null )
			{
				if (!string.IsNullOrEmpty(prod.Catalog))
				{
					var catalog = prod.Catalog.ToLowerInvariant();
					if (catalog.Contains("cat5"))
						return WireConnectionRule.ConnectionWire.CAT5;
					else if (catalog.Contains("dmx"))
						return WireConnectionRule.ConnectionWire.DMX;
					else if (catalog.Contains("a4"))
						return WireConnectionRule.ConnectionWire.A4;
					else if (catalog.Contains("lv") || catalog.Contains("low"))
						return WireConnectionRule.ConnectionWire.LowVoltage;
					else if (catalog.Contains("line"))
						return WireConnectionRule.ConnectionWire.LineVoltage;
					else if (catalog.Contains("usb"))
						return WireConnectionRule.ConnectionWire.USB;
				}
			}
			// Catalogs with no matching keyword, and unknown products, are treated as CAT5. Checks
			// run in order, so "cat5" wins over later keywords in the same catalog.
			return WireConnectionRule.ConnectionWire.CAT5;
		}

		/// <summary>
		/// Adds a bridge between to chains.  The parent must have its first
		/// parent set to an inserts point in another design.  Also notes the
		/// drawingID that the parent came from.
		/// </summary>
		/// <param name="parentDrawing"></param>
		/// <param name="parentInsert"></param>
		/// <param name="child"></param>
		/// <param name="childDrawing"></param>
		public ConnectionNode AddBridgeConnections2( int parentDrawing, 
										int parentInsert,
										ProductInsert child, 
										int childDrawing, 
										int wireType, 
										ref List<Entity> reversed)
		{
			Entity e = this.project.GetDrawing(parentDrawing)
								.designManager.Entities.GetProductInstance(parentInsert);
			if ( e != null )
			{
				ProductInsert parent = (ProductInsert)e;
				int maxChildren = GetProductMaxChildren(parent, wireType);
				ConnectionNode parentNode = FindNode(ConnectionTree, parent, parentDrawing, wireType);
				ConnectionNode childNode = FindNode(ConnectionTree, child, childDrawing, wireType);
				var childProduct = project.ProductSchedule.GetProduct(child.ProductID);
				var parentProduct = project.ProductSchedule.GetProduct(parent.ProductID);
				if (!parentProduct.Catalog.ToLowerInvariant().StartsWith("nethsw") &&
						childProduct.IsGateway() && !parentProduct.IsGateway())
				{
					throw new Exception("System controller products must be at the top level, select bridge then select the controller from the dropdown");
				}
				if (childProduct.IsGateway() && parentProduct.IsGateway())
				{
					throw new Exception("Cannot directly connect system controllers/gateways");
				}
				ConnectivityProperties sourceProps = childProduct.GetProperty<ConnectivityProperties>();
				if (sourceProps != null && wireType == project.ProductSchedule.GetDefaultWireType().ID && !sourceProps.IsnLight)
				{
					// Only the default wire type is tested here
					throw new Exception(" Product is not nlight compatible");
				}
				else if (sourceProps == null)
				{
					throw new Exception(" Product connectivity information missing");
				}

				if (parentNode == null)
				{
					ConnectionNode cnn = new ConnectionNode(IDs.GetNewID(), null,
											parent, parentDrawing, wireType);
					this.lookUp[cnn.ID] = cnn;
					// This overload does not take a wire and creates nodes with wire type 0, so
					// bridge links get no managed wire ID.
					ConnectionNode conn = ConnectNext(cnn, child, childDrawing, wireType, ref reversed);
					if (conn != null)
					{
						ConnectionTree.Add(cnn);
						return conn;
					}
				}
				else
				{
					// The child is already somewhere under the parent's run on that drawing, so
					// connecting it again would form a loop.
					if (this.InsertAlreadyInRun(parentNode, child.ID, childDrawing))
					{
						throw new Exception(" Connection would create loop.");
					}
					ConnectionNode conn = ConnectNext(parentNode, child, 
															childDrawing, wireType, ref reversed);
					if (conn != null)
					{
						return conn;
					}
				}
			}
			return null;
		}
		private ConnectionNode ConnectNext( ConnectionNode last, ProductInsert prod, 
							int drawingID, int wireType, ref List<Entity> reversed )
		{
			int maxChildren = this.GetProductMaxChildren( last.Product, wireType );
			ConnectionNode curNode = this.FindNode( ConnectionTree, prod, drawingID, wireType );
			if (!GetProductAllowedParents(prod, wireType))
			{
				throw new Exception(" Can not be connected on this type of wire");
			}
			if ( curNode != null )
			{
				if ( curNode.Parent == null )
				{
					if ( this.FindRunStartProduct( last ).ID == prod.ID &&
						 last.DrawingID == drawingID )
					{
						throw new Exception("Connection would create loop");
					}
					else if ( last.GetChildCountForWireType( wireType ) < maxChildren )
					{
						curNode.ChildNumber = ConnectionNode.DetermineChildNumber( last );
						last.Children.Add( curNode );
						curNode.ReParentNode( last );
						this.ConnectionTree.Remove( curNode );
						this.lookUp[ curNode.ID ] = curNode;
						return curNode;
					}
					else if ( this.RunCanBeReversed( curNode, true ) )
					{
						if ( ReverseChainRecursive( curNode, null, ref reversed, null ) != null )
						{
							this.ConnectionTree.Remove( curNode );
							return ConnectNext( last, prod, drawingID, wireType, ref reversed );
						}
						else
							throw new Exception(" Failed attempting to reverse node, connection structure compromised, we recommend you revert to last save");
					}
					else
					{
						throw new Exception(" Start node has no more free ports");
					}
				}
				else
				{
					int targetMaxChildren = GetProductMaxChildren(curNode.Product, wireType);

					if (this.RunCanBeReversed(curNode, true) &&
						curNode.GetChildCountForWireType(wireType) < targetMaxChildren &&
						last.GetChildCountForWireType(wireType) < maxChildren)
					{
						ConnectionNode newNode = new ConnectionNode(IDs.GetNewID(), last,
							curNode.Product, drawingID, 0);
						last.Children.Add(newNode);
						this.lookUp[newNode.ID] = newNode;
						ReverseNode(newNode, curNode, ref reversed);
						return newNode;
					}
					else if (curNode.GetChildCountForWireType(wireType) >= targetMaxChildren)
					{
						throw new Exception(" Could not reverse run, end node couldn't accept another child connection.");
					}
					else if (last.GetChildCountForWireType(wireType) > maxChildren)
					{
						throw new Exception(" Start node couldn't accept another child connection.");
					}
					else
					{
						throw new Exception(" Could not reverse run because its in middle of a run or connected to the network");
					}
				}
			}
			else
			{
				if ( last.GetChildCountForWireType( wireType ) < maxChildren )
				{
					ConnectionNode newNode = new ConnectionNode( IDs.GetNewID(), last, prod, drawingID, 0 );
					last.Children.Add( newNode );
					this.lookUp[newNode.ID] = newNode;
					return newNode;
				}
				else if ( last.GetChildCountForWireType( wireType ) >= maxChildren )
				{
					throw new Exception(" Start node couldn't accept another child connection.");
				}
			}
			return null;
		}

		private ConnectionNode FindNode(List<ConnectionNode> children, ProductInsert start, int drawingID, int wireTypeID)
		{
			return this.FindProductNode(children, start.ID, drawingID, wireTypeID);
		}
		public List<ConnectionNode> FindNodeAllWires(ProductInsert start, int drawingID )
		{
			if (this.ConnectionTree != null)
			{
				var found = new List<ConnectionNode>();
				this.FindNodeAllWiresWorker(this.ConnectionTree, start, drawingID, ref found);
				return found;
			}
			else
				return null;
		}

		private void FindNodeAllWiresWorker(List<ConnectionNode> children, ProductInsert start, int drawingID,
											ref List<ConnectionNode> found)
		{
			if (children != null)
			{
				foreach (var child in children)
				{
					if (child.Product.ID == start.ID && child.DrawingID == drawingID)
					{
						found.Add(child);
					}
					else
						FindNodeAllWiresWorker(child.Children, start, drawingID, ref found);
				}
			}
		}

		/// <summary>
		/// Walks the entire connectionmap tree and shoves everything into the hashmap lookup
		/// tree for faster lookups!
		/// </summary>
		/// <param name="children"></param>
		private void BuildLookUp(List<ConnectionNode> children)
		{
			if (children != null)
			{
				foreach (var child in children)
				{
					this.lookUp[child.ID] = child;
					if (child.HasChildren)
						BuildLookUp(child.Children);
				}
			}
		}

		/// <summary>
		/// Walks the lookups and removes the specified node. This also clears
		/// the node from product lookup based on the nodes DrawingID and Product Ref.
		/// </summary>
		/// <param name="node"></param>
		private void RemoveFromLookUps(ConnectionNode node)
		{
			if (this.lookUp != null && this.lookUp.ContainsKey(node.ID))
			{
				this.lookUp.Remove(node.ID);
			}
			if (productLookUp != null && productLookUp.ContainsKey(node.DrawingID))
			{
				if (node.Product != null && productLookUp[node.DrawingID] != null
						&& productLookUp[node.DrawingID].ContainsKey(node.Product.ID))
					productLookUp[node.DrawingID].Remove(node.Product.ID);
			}
		}

		/// <summary>
		/// Recursively walks the connection tree and creates a new index of 
		/// all ProductInsert references, stored hierarchically by design and 
		/// their product ID.
		/// </summary>
		/// <param name="children"></param>
		private void BuildProductLookUp(List<ConnectionNode> children)
		{
			if (this.productLookUp == null)
				this.productLookUp = new Dictionary<int, Dictionary<int, List<ConnectionNode>>>();
			if (children != null)
			{
				foreach (var child in children)
				{
					if (child.Product != null)
					{
						if (!this.productLookUp.ContainsKey(child.DrawingID))
							this.productLookUp[child.DrawingID] = new Dictionary<int, List<ConnectionNode>>();
						if (!this.productLookUp[child.DrawingID].ContainsKey(child.Product.ID))
							this.productLookUp[child.DrawingID][child.Product.ID] = new List<ConnectionNode>();
						this.productLookUp[child.DrawingID][child.Product.ID].Add(child);
					}
					if (child.HasChildren)
						BuildProductLookUp(child.Children);
				}
			}
			this.ProductLookUpLastRefresh = DateTime.Now;
		}

		/// <summary>
		/// Returns this connection managers Product Lookup categoried by connection file linkage.
		/// If this result has not been computed it will be computed before returning.
		/// </summary>
		/// <returns></returns>
		public Dictionary<int, Dictionary<int, List<ConnectionNode>>> GetProductLookup()
		{
			if (this.productLookUp != null)
				return this.productLookUp;
			else
			{
				this.BuildProductLookUp(this.ConnectionTree);
				return this.productLookUp;
			}
		}

		/// <summary>
		/// Wipes the existing productLookUp dictionary and regenerates it, used
		/// when there are key collisions with productID.
		/// </summary>
		public void RefreshProductLookup()
		{
			if (this.productLookUp != null)
				this.productLookUp.Clear();
			this.BuildProductLookUp(this.ConnectionTree);
		}

		/// <summary>Use this to use the product lookup cache if its there and has been refreshed in the specified
		/// duration, otherwise this function will refresh product lookup.</summary>
		/// <param name="milliseconds"></param>
		public void GetRecentProductLookup(int milliseconds)
		{
			if (this.productLookUp == null)
			{
				this.BuildProductLookUp(this.ConnectionTree);
				return;
			}
			// Age is measured from the last rebuild. Math.Abs covers a clock that has gone
			// backwards, so the cache is still rebuilt.
			if (Math.Abs((int)(this.ProductLookUpLastRefresh - DateTime.Now).TotalMilliseconds) > milliseconds)
			{
				this.productLookUp.Clear();
				this.BuildProductLookUp(this.ConnectionTree);
			}
		}
		/// <summary>Returns the nodes of the given insert on the given drawing, using a product
		/// lookup that is at most one minute old.</summary>
		/// <param name="productID"></param>
		/// <param name="drawingID"></param>
		public List<ConnectionNode> QuickFindProductNodes(int productID, int drawingID)
		{
			// Product lookup data may be up to one minute old, so nodes changed within that time
			// may not show up here.
			this.GetRecentProductLookup(60000);

			if (this.productLookUp.ContainsKey(drawingID) && this.productLookUp[drawingID].ContainsKey(productID))
				return this.productLookUp[drawingID][productID];
			return null;
		}

		private ConnectionNode FindNode(List<ConnectionNode> children, int connectionID)
		{
			// The lookup is used first. A tree walk is the fallback, and it caches every node it
			// passes.
			if (this.lookUp.ContainsKey(connectionID))
				return this.lookUp[connectionID];
			if (children != null)
			{
				foreach (var child in children)
				{
					this.lookUp[child.ID] = child;
					if (child.ID == connectionID)
						return child;
					else
					{
						var retval = this.FindNode(child.Children, connectionID);
						if (retval != null)
							return retval;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Every time a line is deleted this method is called checking if the line
		/// deleted was used in product connections.  If the line was the middle of
		/// a chain we attempt to reform the chain by drawning a new wire
		/// </summary>
		/// <param name="ents"></param>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		public PerDesignEntityChanges WireDeleted( Entity[] ents, int drawingID )
		{
			List<Entity> toBeDeleted = new List<Entity>();
			List<Entity> wires = new List<Entity>();
			List<Text> texts = new List<Text>();
			List<Entity> products = new List<Entity>();

			foreach( var e in ents )
			{
				if ( e is Spline || e is Text )
				{
					// Only wires and text that carry a connection ID count; product inserts are
					// handled separately below.
					if ( e is Spline spline && spline.ConnectionID > 0 )
						wires.Add( spline ); 
					else if ( e is Text )
					{
						var txt = ( Text )e;
						if ( txt.ConnectionID > 0 )
						{
							wires.Add( txt );
							texts.Add( txt );
						}
					}
				}
				else if ( e is ProductInsert )
				{
					products.Add( e );
				}
			}

			toBeDeleted.AddRange( wires );
			toBeDeleted.AddRange( products );

			HashSet<int> handledNodes = new HashSet<int>();
			List<ConnectionNode> nodesToReset = new List<ConnectionNode>();
			PerDesignEntityChanges changes = new PerDesignEntityChanges();
			changes.ShiftEntitiesToModified = false;

			foreach ( var ent in toBeDeleted )
			{
				int connectionID = 0;
				if ( ent is Arc )
					connectionID = ( (Arc)ent ).ConnectionID;
				else if ( ent is Polyline )
					connectionID = ( (Polyline)ent ).ConnectionID;
				else if ( ent is Spline )
					connectionID = ( (Spline)ent ).ConnectionID;
				else if ( ent is Text )
					connectionID = ( (Text)ent ).ConnectionID;

				// Each connection is handled only once, even when its wire and its tag are both
				// deleted.
				if ( connectionID > 0 && !handledNodes.Contains( connectionID ) )
				{
					var node = this.FindNode( this.ConnectionTree, connectionID );
					if ( node != null )
					{
						handledNodes.Add( connectionID );
						EntityManager.EntityManager emgr = this.project.GetDrawing( node.DrawingID )
							.designManager.Entities;
						Entity[] cents = emgr.GetEntitiesByConnectionID( connectionID );
						changes.RemovedEnts( node.DrawingID, cents );
						emgr.RemoveEntities( cents );

						if ( node.Parent != null )
						{
							// A parent that keeps other children is added to nodesToReset.
							if ( node.Parent.HasChildren && node.Parent.Children.Count > 1 )
							{
								nodesToReset.Add( node.Parent );
							}
							this.RemoveFromLookUps( node );
							node.Parent.Children.Remove( node );
							if ( node.Parent.DrawingID != node.DrawingID )
							{
								EntityManager.EntityManager emgr2 = this.project.GetDrawing( node.Parent.DrawingID )
									.designManager.Entities;
								Entity[] cents2 = emgr2.GetEntitiesByConnectionID( connectionID );
								emgr2.RemoveEntities( cents2 );
								changes.RemovedEnts( node.Parent.DrawingID, cents2 );
							}
							if ( node.Parent.Parent == null 
									&& node.Parent.Children.Count == 0 )
							{
								this.RemoveFromLookUps( node.Parent );
								this.ConnectionTree.Remove( node.Parent );
							}
							// The remaining subtree becomes its own top-level run, but only while
							// its product still exists on the drawing.
							if ( node.HasChildren )
							{
								node.Parent = null;
								node.WireID = 0;
								EntityManager.EntityManager emgr2 = this.project.GetDrawing( node.DrawingID )
									.designManager.Entities;
								Entity[] cents2 = emgr2.GetEntitiesByConnectionID( connectionID );
								emgr2.RemoveEntities( cents2 );
								changes.RemovedEnts( node.DrawingID, cents2 );
								if ( emgr2.GetProductInstance( node.Product.ID ) != null )
								{
									this.ConnectionTree.Add( node );
								}
							}
						}
						else
						{
							if ( node.HasChildren )
							{
								// Deleting a root's wire makes each child a new root without a
								// wire.
								foreach ( var child in node.Children )
								{
									child.Parent = null;
									child.WireID = 0;
									this.ConnectionTree.Add( child );
								}
							}
							this.RemoveFromLookUps( node );
							this.ConnectionTree.Remove( node );
						}
					}
				}
				else if ( ent is ProductInsert )
				{
					HandleInsertDelete( (ProductInsert)ent, drawingID, ref changes );
				}
			}

			return changes;
		}

		/// <summary>
		/// When a product is deleted we need to restitch its children to the
		/// parents, and we have to recreate any lines that required for the
		/// chain to reform properly
		/// </summary>
		/// <param name="insert"></param>
		private void HandleInsertDelete( ProductInsert insert, int drawingID,
										ref PerDesignEntityChanges changes )
		{
			var wires = this.FindNodeAllWires( insert, drawingID );

			foreach ( var node in wires )
			{
				bool canDeleteJustInsert = true;

				//For safety only delete when when we draw on the same schematic level
				//as the deleted wire
				if ( node.Parent == null )
				{
					canDeleteJustInsert = false;
				}

				// The insert alone is deleted, and its chain rejoined, only for a simple single
				// chain on one drawing: it needs a parent, a single child, no multi-port parent or
				// insert, and no drawing changes.
				if ( canDeleteJustInsert
					&& node.Parent.DrawingID != node.DrawingID )
				{
					canDeleteJustInsert = false;
				}
				if ( canDeleteJustInsert && node.Parent != null && node.Parent.Product != null &&
					this.GetProductMaxChildren( node.Parent.Product, node.WireTypeID ) > 1 )
				{
					canDeleteJustInsert = false;
				}
				if ( canDeleteJustInsert &&
					this.GetProductMaxChildren( insert, node.WireTypeID ) > 1 )
				{
					canDeleteJustInsert = false;
				}

				// Don't allow these to be deleted
				if ( canDeleteJustInsert && node.Children.Count > 1 )
				{
					canDeleteJustInsert = false;
				}

				if ( canDeleteJustInsert && node.Children.Count > 0 && node.Children[0] != null
					&& node.Children[0].DrawingID != node.DrawingID )
				{
					canDeleteJustInsert = false;
				}

				if ( canDeleteJustInsert )
				{
					//Copy downstream wires to parent
					EntityManager.EntityManager emgr = this.project.GetDrawing( node.DrawingID ).designManager.Entities;
					Entity[] ents = emgr.GetEntitiesByConnectionID( node.ID, false );
					if ( ents != null )
						changes.RemovedEnts( node.DrawingID, emgr.RemoveEntities( ents ) );
					var children = node.Children;
					for ( int i = 0; i < children.Count; ++i )
					{
						emgr = this.project.GetDrawing( children[i].DrawingID ).designManager.Entities;
						Entity[] cen = emgr.GetEntitiesByConnectionID( children[i].ID, false );
						if ( cen != null )
							changes.RemovedEnts( children[i].DrawingID, emgr.RemoveEntities( cen ) );
						node.Parent.Children.Add( children[i] );

						// A replacement straight wire is drawn only when the removed node had
						// exactly one wire entity.
						if ( ents != null && ents.Length == 1 )
						{
							var wire = emgr.CreateSplineWire(node.Parent.Product.Basepoint,
												children[i].Product.Basepoint,
												this.project.settings.User.DynamicWireHeight,
												this.project.settings.User.DefaultWireHeight,
												this.project.ProductSchedule.GetWireColor( node.Parent.WireTypeID ),
												this.project.ProductSchedule.GetWireStyle( node.Parent.WireTypeID ),
												ents[0].Layer );

							changes.AddedEnt( children[i].DrawingID, wire );
							children[i].ReParentNode( node.Parent, wire );
						}
						else
							children[i].ReParentNode( node.Parent );
					}
					this.RemoveFromLookUps( node );
					node.Parent.Children.Remove( node );
				}
				else
				{
					//Remove child nodes
					EntityManager.EntityManager emgr = this.project.GetDrawing( node.DrawingID ).designManager.Entities;
					Entity[] ents = emgr.GetEntitiesByConnectionID( node.ID, false );
					if ( ents != null )
						changes.RemovedEnts( node.DrawingID, emgr.RemoveEntities( ents ) );
					var children = node.Children;
					for ( int i = 0; i < children.Count; ++i )
					{
						emgr = this.project.GetDrawing( children[i].DrawingID ).designManager.Entities;
						Entity[] cen = emgr.GetEntitiesByConnectionID( node.ID, false );
						if ( cen != null && cen.Count() > 0)
							changes.RemovedEnts( children[i].DrawingID, emgr.RemoveEntities( cen ) );
						Entity[] cen2 = emgr.GetEntitiesByConnectionID( children[i].ID, false );
						if ( cen2 != null && cen2.Count() > 0 )
							changes.RemovedEnts( children[i].DrawingID, emgr.RemoveEntities( cen2 ) );
						emgr = this.project.GetDrawing( node.DrawingID ).designManager.Entities;
						Entity[] ccn = emgr.GetEntitiesByConnectionID( children[i].ID, false );
						if ( ccn != null && ccn.Count() > 0)
							changes.RemovedEnts( node.DrawingID, emgr.RemoveEntities( ccn ) );
						// Otherwise each child becomes a new root without a wire.
						children[i].WireID = -1;
						children[i].Parent = null;
						this.ConnectionTree.Add( children[i] );
					}
					if ( node.Parent != null )
					{
						emgr = this.project.GetDrawing( node.Parent.DrawingID ).designManager.Entities;
						Entity[] ccn = emgr.GetEntitiesByConnectionID( node.ID, false );
						if ( ccn != null && ccn.Count() > 0)
							changes.RemovedEnts( node.Parent.DrawingID, emgr.RemoveEntities( ccn ) );
						this.RemoveFromLookUps( node );
						node.Parent.Children.Remove( node );
					}
					else
					{
						this.ConnectionTree.Remove( node );
						this.RemoveFromLookUps( node );
					}
				}
			}
		}

		/// <summary>
		/// Used to get entities that need to be deleted based on deleting an
		/// insert.  Returns a map of drawingID to Entities that can be deleted.
		/// </summary>
		/// <param name="ents"></param>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		public PerDesignEntityChanges GetImmediateConnections(IList<Entity> ents, int drawingID)
		{
			PerDesignEntityChanges changes = new PerDesignEntityChanges();
			changes.RemovedEnts(drawingID, ents);
			foreach (var sele in ents)
			{
				BaseDesigner p = project.GetDrawing(drawingID);
				if (p != null)
				{
					EntityManager.EntityManager emgr = p.designManager.Entities;
					if (emgr != null)
					{
						if (sele is ProductInsert)
						{
							var wires = this.FindNodeAllWires((ProductInsert)sele, drawingID);
							// remove all children
							foreach (var wire in wires)
							{
								emgr = project.GetDrawing(wire.DrawingID).designManager.Entities;
								Entity[] ewire = emgr.GetEntitiesByConnectionID(wire.ID);
								if (ewire != null)
									changes.RemovedEnts(drawingID, ewire);
								if (wire.HasChildren)
								{
									var children = wire.Children;
									for (int i = 0; i < children.Count; ++i)
									{
										if (children[i].DrawingID != wire.DrawingID)
										{
											emgr = project.GetDrawing(wire.DrawingID).designManager.Entities;
											Entity[] went = emgr.GetEntitiesByConnectionID(children[i].ID);
											if (went != null)
												changes.RemovedEnts(wire.DrawingID, went);
										}
										emgr = project.GetDrawing(children[i].DrawingID).designManager.Entities;
										Entity[] cwire = emgr.GetEntitiesByConnectionID(children[i].ID);
										if (cwire != null)
											changes.RemovedEnts(children[i].DrawingID, cwire);
									}
								}
								if (wire.Parent != null && wire.Parent.DrawingID != wire.DrawingID)
								{
									emgr = project.GetDrawing(wire.Parent.DrawingID).designManager.Entities;
									Entity[] pwire = emgr.GetEntitiesByConnectionID(wire.ID);
									if (pwire != null)
										changes.RemovedEnts(wire.Parent.DrawingID, pwire);
								}
							}
						}
						else if (sele is IConnectable)
						{
							var c = (IConnectable)sele;
							foreach (var dp in project.GetLayoutDesigners())
							{
								emgr = dp.designManager.Entities;
								changes.RemovedEnts(dp.DesignerID, emgr.GetEntitiesByConnectionID(c.ConnectionID));
							}
						}
					}
				}
			}
			return changes;
		}

		/// <summary>
		/// Used to get entities that need to be deleted based on deleting an
		/// insert.  Returns a list of connected wires without removing them
		/// </summary>
		/// <param name="ents"></param>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		public Entity[] GetConnectedWires(IList<Entity> ents, int drawingID)
		{
			HashSet<Entity> wireEnts = new HashSet<Entity>();
			BaseDesigner d = project.GetDrawing(drawingID);
			if (d != null)
			{
				EntityManager.EntityManager emgr = d.designManager.Entities;
				if (emgr != null)
				{
					foreach (var ent in ents)
					{
						if (ent is ProductInsert)
						{
							var nodes = this.FindNodeAllWires((ProductInsert)ent, drawingID);
							// remove all children
							foreach (var node in nodes)
							{
								Entity[] wires = emgr.GetEntitiesByConnectionID(node.ID);
								if (wires != null)
								{
									foreach (var w in wires)
									{
										wireEnts.Add(w.DeepCopy());
									}
								}

								WalkUpWires(node, wireEnts, emgr);
								WalkDownWires(node, wireEnts, emgr);
							}
						}
						else if (ent is IConnectable)
						{
							var c = (IConnectable)ent;
							var cwires = emgr.GetEntitiesByConnectionID(c.ConnectionID);
							if (cwires != null)
							{
								foreach (var cwire in cwires)
								{
									wireEnts.Add(cwire);
								}
							}
						}
					}
				}
			}
			return wireEnts.ToArray();
		}

		private void WalkUpWires(ConnectionNode node, HashSet<Entity> wireEnts,
								EntityManager.EntityManager entMgr)
		{
			if (node != null)
			{
				if (node.Parent != null && node.DrawingID == node.Parent.DrawingID)
				{
					var wires = entMgr.GetEntitiesByConnectionID(node.Parent.ID, false);
					if (wires != null)
					{
						foreach (var w in wires)
						{
							wireEnts.Add(w.DeepCopy());
						}
					}
					WalkUpWires(node.Parent, wireEnts, entMgr);
				}
			}
		}

		private void WalkDownWires(ConnectionNode node, HashSet<Entity> wireEnts,
								EntityManager.EntityManager entMgr)
		{
			if (node != null && node.HasChildren)
			{
				foreach (var child in node.Children)
				{
					if (child.DrawingID == node.DrawingID)
					{
						var wires = entMgr.GetEntitiesByConnectionID(child.ID, false);
						if (wires != null)
						{
							foreach (var w in wires)
							{
								wireEnts.Add(w.DeepCopy());
							}
						}
						WalkDownWires(child, wireEnts, entMgr);
					}
				}
			}
		}

		/// <summary>
		/// This should be called whenever all instance products are moved within
		/// the bounds of the given block.  This updates each wire based
		/// on the stored connectionID so that wires follow their instances.
		/// </summary>
		/// <param name="drawingID"></param>
		public List<Entity> UpdateConnectionEndPoints(int drawingID, IList<Entity> selected = null)
		{
			BaseDesigner d = project.GetDrawing(drawingID);
			Entity[] wires = d.designManager.Entities.GetAllWires();
			Dictionary<int, Entity> modified = new Dictionary<int, Entity>();
			foreach (var wire in wires)
			{
				IConnectable wireConnect = (IConnectable)wire;
				// The result of this call is not used.
				d.designManager.Entities.GetEntitiesByConnectionID(wireConnect.ConnectionID, true);
				this.ResetWiresByID(wire, drawingID, wireConnect.ConnectionID, selected, ref modified);
			}

			// Catch case where user selected a product and does a move
			// update all wires connected to that product, this is required
			// because the user might have selected a product selection where
			// all connections endpoints would not be performed without
			// this step.
			if (selected != null)
			{
				foreach (var ent in selected)
				{
					if (ent is ProductInsert)
					{
						var p = (ProductInsert)ent;
						var nodes = d.project
								.Connections.FindNodeAllWires(p, d.DesignerID);
						foreach (var node in nodes)
						{
							var connectedEnts = d.designManager.Entities.GetEntitiesByConnectionID(node.ID, true);
							foreach (var connectedWire in connectedEnts)
							{
								this.ResetWiresByID(connectedWire, drawingID, node.ID, selected, ref modified);
							}
						}
					}
				}
			}
			return modified.Values.ToList();
		}

		/// <summary>
		/// Moves the ends of the wires with the given connection ID onto their
		/// connected products and records the wires that changed.
		/// </summary>
		/// <param name="wireEnt"></param>
		/// <param name="drawingID"></param>
		/// <param name="connectionID"></param>
		private void ResetWiresByID(Entity wireEnt, int drawingID, int connectionID,
						IList<Entity> selected, ref Dictionary<int, Entity> updatedWires)
		{
			var d = project.GetDrawing(drawingID);
			if (d != null)
			{
				Entity[] wires = d.designManager.Entities.GetEntitiesByConnectionID(connectionID, true);
				if (this.lookUp.ContainsKey(connectionID))
				{
					var node = this.lookUp[connectionID];
					if (wires != null && wires.Length == 1)
					{
						if (wires[0] is Spline)
						{
							var ws = (Spline)wires[0];
							var product = project.ProductSchedule.GetProduct(node.WireTypeID);
							if (product != null)
							{
								var ps = product.GetWireLineStyle();
								if (ps != null)
								{
									ws.Color = ps.Color;
									ws.Style = ps.Style;
								}
							}
							Vector3 parentOffset = new Vector3();
							Vector3 childOffset = new Vector3();
							if (node.Parent != null && node.Parent.Product != null
								&& node.Parent.DrawingID == node.DrawingID)
							{
								if (ws.Knots[0].X != node.Parent.Product.Basepoint.X
									|| ws.Knots[0].Y != node.Parent.Product.Basepoint.Y)
								{
									parentOffset = node.Parent.Product.Basepoint - ws.Knots[0];
									ws.Knots[0] = node.Parent.Product.Basepoint;
									ws.Knots[0].Z = 0.0;
									parentOffset.Z = 0.0;
								}
							}
							if (node.Product != null)
							{
								if (ws.Knots[ws.Knots.Count() - 1].X != node.Product.Basepoint.X
									|| ws.Knots[ws.Knots.Count() - 1].Y != node.Product.Basepoint.Y)
								{
									childOffset = node.Product.Basepoint - ws.Knots[ws.Knots.Count() - 1];
									ws.Knots[ws.Knots.Count() - 1] = node.Product.Basepoint;
									ws.Knots[ws.Knots.Count() - 1].Z = 0.0;
									childOffset.Z = 0.0;
								}
							}
							if (parentOffset + childOffset != new Vector3())
							{
								//calulate offsets
								if (parentOffset != new Vector3() && childOffset != new Vector3())
								{
									// When both ends moved by nearly the same amount and the wire
									// is in the selection, the whole wire moved with the products
									// and no reshaping is needed.
									if (Vector3.Distance(parentOffset, childOffset) < 0.1
										&& selected != null && selected.Contains(wireEnt))
									{
										parentOffset = childOffset = new Vector3(0, 0, 0);
									}
									else
									{
										// If both ends moved, the inner points shift by the
										// average of the two offsets. Example: offsets (2,0) and
										// (4,0) move the inner points by (3,0).
										Vector3 offset = (parentOffset + childOffset) / 2;
										for (int i = 0; i < ws.ControlPoints.Count(); ++i)
										{
											ws.ControlPoints[i] += offset;
										}
										for (int i = 1; i < ws.Knots.Count() - 1; ++i)
										{
											ws.Knots[i] += offset;
										}
									}
								}

								if (parentOffset != new Vector3() || childOffset != new Vector3())
								{
									d.designManager.Entities.WireReset(ref ws, ws.Knots[0], ws.Knots[ws.Knots.Count() - 1],
										project.settings.User.DynamicWireHeight, project.settings.User.DefaultWireHeight);
									updatedWires[ws.ID] = ws;
								}
							}
						}
						else if (wires[0] is Polyline)
						{
							var pl = (Polyline)wires[0];
							Vector3 p = new Vector3();
							Vector3 c = new Vector3();

							if (node.Parent != null && node.Parent.Product != null
								&& pl.Vertices[0] != node.Parent.Product.Basepoint)
							{
								p = node.Parent.Product.Basepoint - pl.Vertices[0];
								pl.Vertices[0] = node.Parent.Product.Basepoint;
							}
							if (node.Product != null
								&& pl.Vertices[pl.Vertices.Count() - 1] != node.Product.Basepoint)
							{
								c = node.Product.Basepoint - pl.Vertices[pl.Vertices.Count() - 1];
								pl.Vertices[pl.Vertices.Count() - 1] = node.Product.Basepoint;
							}
							if (p != new Vector3() && c != new Vector3())
							{
								Vector3 offset = (p + c) / 2;
								for (int i = 1; i < pl.Vertices.Count() - 1; ++i)
								{
									pl.Vertices[i] += offset;
								}
							}
							updatedWires[pl.ID] = pl;
						}
					}
					else if (wires.Length > 1)
					{
						//Text can't pass with another poly/spline wire
						this.ResetConnectionTag(wires, updatedWires, node, selected, d);
					}
				}
			}
		}

		/// <summary>
		/// Move the connection tag and make sure its still within the wire bounds,
		/// the array is expected to hold the tag text and its spline.
		/// </summary>
		/// <param name="ents"></param>
		private void ResetConnectionTag(Entity[] ents, Dictionary<int, Entity> updatedWires,
									ConnectionNode wire, IList<Entity> selected, BaseDesigner designer)
		{
			if (ents != null)
			{
				Text t = null;
				Spline s = null;
				foreach (var w in ents)
				{
					if (w is Text)
						t = (Text)w;
					else if (w is Spline)
					{
						s = (Spline)w;
						var product = project.ProductSchedule.GetProduct(wire.WireTypeID);
						if (product != null)
						{
							var ps = product.GetWireLineStyle();
							if (ps != null)
							{
								s.Color = ps.Color;
								s.Style = ps.Style;
							}
						}
					}
				}
				if (t != null && s != null)
				{
					Vector3 lowerOffset = new Vector3();
					Vector3 upperOffset = new Vector3();
					//Upper offset
					if (wire.Product != null)
					{
						ProductInsert productInsert = wire.Product;
						// On a drawing other than the node's, the tag's spline goes to the
						// parent's product.
						if (wire.DrawingID != designer.DesignerID && wire.Parent != null &&
							wire.Parent.DrawingID == designer.DesignerID)
						{
							productInsert = wire.Parent.Product;
						}
						if (s.Knots[s.Knots.Count() - 1].X != productInsert.Basepoint.X
							|| s.Knots[s.Knots.Count() - 1].Y != productInsert.Basepoint.Y)
						{
							upperOffset = productInsert.Basepoint - s.Knots[s.Knots.Count() - 1];
							s.Knots[s.Knots.Count() - 1] = productInsert.Basepoint;
							upperOffset.Z = 0.0;
							s.Knots[s.Knots.Count() - 1].Z = 0.0;
						}
					}
					//Lower Offset
					if (s.Knots[0].X != t.Basepoint.X
						|| s.Knots[0].Y != t.Basepoint.Y)
					{
						lowerOffset = t.Basepoint - s.Knots[0];
						s.Knots[0] = t.Basepoint;
						lowerOffset.Z = 0.0;
						s.Knots[0].Z = 0.0;
					}

					if (upperOffset != new Vector3() || lowerOffset != new Vector3())
					{
						// A tag that the user moved directly is not moved by the product offset.
						if (selected == null || !selected.Contains(t))
							t.Move(upperOffset);

						updatedWires[t.ID] = t;
						designer.designManager.Entities.WireBridgeReset(ref s, t.Basepoint,
							s.Knots[s.Knots.Count() - 1]);
						updatedWires[s.ID] = s;

						//Make sure X points are in right place
						if (t.Basepoint.X < s.Knots[s.Knots.Count() - 1].X)
						{
							t.HorizontalAlignment = Text.HAlign.Right;
						}
						else
						{
							t.HorizontalAlignment = Text.HAlign.Left;
						}
						t.VerticalAlignment = Text.VAlign.Center;
					}
				}
			}
		}

		private bool EndpointWithinBounds(Vector3 end, ProductInsert insert)
		{
			Rectangle bounds = null;
			if (insert != null && insert.BlockReference != null)
			{
				if (insert.BlockReference.Bounds != null)
				{
					bounds = insert.BlockReference.Bounds;
				}
				else
				{
					bounds = insert.BlockReference.GetBounds();
				}
			}
			return GeometryUtilities.IsPointInPolygon(GeometryUtilities.GetClosedLinePtsFromRectangle(bounds), end);
		}

		/// <summary>
		/// Walks all the connections in this design and recalculates all
		/// the ID tags.
		/// </summary>
		/// <param name="drawingID"></param>
		public EntityChanges SyncBridgeTags( int drawingID )
		{
			EntityChanges changes = new EntityChanges();
			BaseDesigner d = this.project.GetDrawing( drawingID );
			if ( d != null )
			{
				ConnectionNode[] roots = this.GetConnectionNodesByDrawingID( drawingID );
				ProductInsert[] p
					 = d.designManager.Entities.GetInsertsThatCanHaveMultipleChildren().ToArray();
				foreach ( var prod in p )
				{
					ConnectionNode node = this.FindProductConnection( prod.ID, drawingID );
					if ( node != null )
					{
						foreach ( var child in node.Children )
						{
							Entity[] ents = d.designManager.Entities
								.GetEntitiesByConnectionID( child.ID );
							foreach ( var sp in ents )
							{
								if ( sp is Text )
								{
									var text = (Text)sp;
									var scheduleProduct = d.project.ProductSchedule.GetProduct( prod.ProductID );
									// Tag text is "<name> P<child number>". It uses the insert
									// name and falls back to the product label, or to "BR" when no
									// product is found.
									string newtext = string.Format( "{0} P{1}",
										string.IsNullOrEmpty( prod.Name ) ? "BR" : prod.Name,
										child.ChildNumber );
									if ( scheduleProduct != null )
									{
										newtext = string.Format( "{0} P{1}",
											string.IsNullOrEmpty( prod.Name ) ? scheduleProduct.Label : prod.Name,
											child.ChildNumber );
									}
									if ( text.Content != newtext )
									{
										text.Content = newtext;
										changes.ModifiedEnt( text );
									}
								}
							}
						}
					}
				}
			}
			return changes;
		}

		/// <summary>
		/// If two designs are the same we don't need to copy their connection
		/// maps.  If they differ we need to rebuild their maps because these
		/// got lost during a copy ent serialization.
		/// </summary>
		/// <param name="sourceDesign"></param>
		/// <param name="destinationDesign"></param>
		public void CopyDesignConnections( int sourceDesign, int destinationDesign )
		{
			ConnectionNode[] designConns = this.GetConnectionNodesByDrawingID( sourceDesign );
			Dictionary<int, ConnectionNode> copymap = new Dictionary<int, ConnectionNode>();
			List<int> leftovers = new List<int>(); //Lone wires with connection ID but no ConnectionNode... i.e., unused connection tags
			foreach ( var node in designConns )
			{
				this.BuildCopyMap( node, sourceDesign, destinationDesign, copymap );
			}

			BaseDesigner d = this.project.GetDrawing( destinationDesign );
			if ( d != null )
			{
				foreach ( var wire in d.EntManager.GetAllWires() )
				{
					IConnectable c = (IConnectable)wire;
					if ( copymap.ContainsKey( c.ConnectionID ) )
					{
						// Wires copied to the destination are re-pointed to the new node IDs.
						// Wires without a mapped node are removed at the end.
						c.ConnectionID = copymap[c.ConnectionID].ID;
					}
					else {
						leftovers.Add( wire.ID );
					}
				}
			}
			foreach ( var node in designConns )
			{
				if ( copymap.ContainsKey( node.ID ) )
					this.ConnectionTree.Add( copymap[node.ID] );
			}
			foreach ( var node in copymap.Values )
			{
				if ( node.Parent == null && !ConnectionTree.Contains( node ) )
				{
					this.ConnectionTree.Add( node );
				}
				Entity[] wires = d
									.EntManager
									.GetEntitiesByConnectionID( node.ID );
				if ( wires != null && wires.Count() == 1 )
					node.WireID = wires[0].ID;
			}

			this.BuildLookUp( this.ConnectionTree );
			this.UpdateProductInsertReferences( d );
			// Remove lone wires
			d.EntManager.RemoveEntities( leftovers.ToArray() );
		}
		private void BuildCopyMap( ConnectionNode node, int sourceDesign,
								   int destinationDesign,
								   Dictionary<int, ConnectionNode> copymap )
		{
			if ( node.DrawingID == sourceDesign )
			{
				if ( node.Parent == null )
				{
					copymap[node.ID] = new ConnectionNode( this.IDs.GetNewID(), null,
											 node.Product,
											 destinationDesign, node.WireTypeID );
				}
				else if ( node.Parent != null && node.Parent.DrawingID == sourceDesign )
				{
					if ( copymap.ContainsKey( node.Parent.ID ) )
					{
						copymap[node.ID] = new ConnectionNode( this.IDs.GetNewID(),
											 copymap[node.Parent.ID],
											 node.Product,
											 destinationDesign, node.WireTypeID );
						copymap[node.Parent.ID].Children.Add( copymap[node.ID] );
					}
					else
					{
						// The parent lies outside the copied drawing, so a stand-alone parent node
						// with no wire type is created as the copy's root.
						ConnectionNode p = new ConnectionNode( this.IDs.GetNewID(), null,
											 node.Parent.Product,
											 destinationDesign, -1 );
						copymap[node.ID] = new ConnectionNode( this.IDs.GetNewID(), p,
											 node.Product,
											 destinationDesign, node.WireTypeID );
						p.Children.Add( copymap[node.ID] );
						copymap[p.ID] = p;
					}
				}
			}
			if ( node.HasChildren )
			{
				foreach ( var child in node.Children )
				{
					this.BuildCopyMap( child, sourceDesign, destinationDesign, copymap );
				}
			}
		}

		/// <summary>
		/// Grabs the exact midpoint of a side on the given insert instance
		/// </summary>
		/// <param name="side">
		/// 0: bottom, 1: right, 2: top, 3: left
		/// </param>
		/// <param name="insert"></param>
		/// <returns></returns>
		public static Vector3 MidPointOnSymbolBounds( int side, ProductInsert insert )
		{
			if ( side >= 0 && side < 4 )
			{
				Rectangle bounds = null;
				if ( insert.BlockReference.Bounds != null )
				{
					bounds = insert.BlockReference.Bounds;
				}
				else
				{
					bounds = insert.BlockReference.GetBounds();
				}
				if ( bounds != null )
				{
					Vector3[] line = GeometryUtilities
										.GetClosedLinePtsFromRectangle( bounds );
					// The side index selects edge (side, side+1) of the closed rectangle outline,
					// and its midpoint is offset by the insert base point.
					return Midpoint( line[side + 1], line[side] ) + insert.Basepoint;
				}
			}
			return insert.Basepoint;

		}

		private static Vector3 Midpoint( Vector3 v1, Vector3 v2 )
		{
			Vector3 diff = v2 - v1;
			return v1 + ( diff / 2.0 );
		}

		public void UpdateProductInsertReferences( BaseDesigner designer )
		{
			foreach ( var node in this.lookUp.Values )
			{
				BaseDesigner d = designer;
				// Replaces each node's Product with the drawing's current insert object with the
				// same ID. Nodes on drawings that cannot be found keep their old reference.
				if ( node.DrawingID != designer.DesignerID )
				{
					d = designer.project.GetDrawing( node.DrawingID );
				}
				if (d != null)
				{
					Entity e = d.designManager.Entities.GetEntity( node.Product.ID );
					if ( e != null && e is ProductInsert )
					{
						node.Product = ( ProductInsert )e;
					}
				}
			}
		}

		/// <summary>
		/// If a design is going left unsaved, we need to sync our connection tree with
		/// all the left unsaved products so they can easily be removed.
		/// </summary>
		/// <param name="designer"></param>
		public void RebuildDesignFromConnectionMgr( BaseDesigner designer )
		{
			Entity[] wires = designer.designManager.Entities.GetAllWires();
			ProductInsert[] products = designer.designManager.Entities.GetAllProducts();
			// Every wire and product is removed and then rebuilt from the tree, so the tree
			// decides what the drawing contains.
			designer.designManager.Entities.RemoveEntities( wires );
			designer.designManager.Entities.RemoveEntities( products );

			//Handle multidesign nodes, check if a node has parent in different
			//designer and add it to the root tree if so
			HashSet<ConnectionNode> crossDesignNodes = new HashSet<ConnectionNode>();
			foreach ( var node in this.ConnectionTree )
			{
				FindCrossDesignNodes( node, ref crossDesignNodes );
			}
			// Nodes that cross drawings become wire-less roots, because their wires cannot be
			// rebuilt on a single drawing.
			foreach ( var n in crossDesignNodes )
			{
				if ( n.Parent != null )
				{
					n.Parent.Children.Remove( n );
				}
				n.Parent = null;
				n.WireID = -1;
				this.ConnectionTree.Add( n );
			}

			//Rebuild the products
			foreach ( var node in this.lookUp.Values )
			{
				BaseDesigner d = designer;
				if ( node.DrawingID != designer.DesignerID )
				{
					d = designer.project.GetDrawing( node.DrawingID );
				}
				if (d != null)
				{
					d.designManager.Entities.TakeUndoRedoEnts(
					new Entity[] { node.Product });
				}
			}
			// Completely rebuild ID Manager to handle situation where multiple
			// layers were manipulated and on on a single method call
			// we have an ID Collision.
			designer.designManager.Entities.ResetMaxID();

			this.CreateAllWiresFromConnectionMgr( designer );

		}

		public void CreateAllWiresFromConnectionMgr( BaseDesigner designer )
		{
			foreach ( var node in this.ConnectionTree )
			{
				this.RebuildWire( node, designer );
			}
		}

		private void FindCrossDesignNodes( ConnectionNode node, 
									   ref HashSet<ConnectionNode> xDesign )
		{
			foreach ( var child in node.Children )
			{
				if ( child.DrawingID != node.DrawingID )
				{
					xDesign.Add( child );
				}
				FindCrossDesignNodes( child, ref xDesign );
			}
		}

		private void RebuildWire( ConnectionNode node, BaseDesigner designer )
		{
			foreach (ConnectionNode child in node.Children)
			{
				// Only links where both ends are on this drawing get a straight spline. The
				// default layer ID is 2, replaced by the layer named after the wire product when
				// it exists.
				if (node.DrawingID == designer.DesignerID &&
					child.DrawingID == designer.DesignerID &&
					node.Product != null && child.Product != null)
				{
					Product wireProd = project.ProductSchedule.GetProduct(node.WireTypeID);
					LineStyle wireStyle = project.ProductSchedule.GetWireStyle(node.WireTypeID);
					var wireColor = project.ProductSchedule.GetWireColor(node.WireTypeID);
					int layerID = (int)LayerManager.SystemLayers.Connections;
					if (wireProd != null)
					{
						Layer wireLayer = designer.designManager.Entities.Layers.FindLayer(wireProd.Label, null);
						if (wireLayer != null)
						{
							layerID = wireLayer.ID;
						}
					}
					Spline s = designer.designManager.Entities.CreateSpline(new Vector3[] { node.Product.Basepoint, child.Product.Basepoint }, wireColor, wireStyle, layerID);
					child.WireID = s.ID;
					s.ConnectionID = child.ID;
					designer.designManager.Entities.WireReset(ref s, s.Knots[0], s.Knots[s.Knots.Length - 1], project.settings.User.DynamicWireHeight, project.settings.User.DefaultWireHeight);
				}
				this.RebuildWire(child, designer);
			}
		}

		/// <summary>
		/// Finds the node of the given insert on the default wire type.
		/// </summary>
		/// <param name="instanceID"></param>
		/// <param name="drawingID"></param>
		/// <returns></returns>
		public ConnectionNode FindProductConnection( int instanceID, int drawingID )
		{
			//Default to the default wire type when no wire id was specified
			int defaultId = project.ProductSchedule.GetDefaultWireType().ID;
			return this.FindProductNode( this.ConnectionTree, instanceID, drawingID, defaultId );
		}
		public ConnectionNode FindProductNode( int instanceID, int drawingID, int wireTypeID )
		{
			return this.FindProductNode( this.ConnectionTree, instanceID, drawingID, wireTypeID );
		}

		public ConnectionNode FindConnectionByID( int connectionID )
		{
			return this.FindNode( this.ConnectionTree, connectionID );
		}
		private ConnectionNode FindProductNode( List<ConnectionNode> children,
												int productID, int drawingID,
												int wireTypeID )
		{
			if ( children != null )
			{
				foreach ( var child in children )
				{
					if ( child.Product.ID == productID && child.DrawingID == drawingID )
					{
						// A node with a positive WireTypeID matches only when the wire type
						// matches. A node without one matches any wire type, and so does the first
						// node found with that insert and drawing.
						var requestManagedWire = child.WireTypeID > 0;
						if ( requestManagedWire && child.WireTypeID == wireTypeID ) return child;
						if ( requestManagedWire ) continue;
						return child;
					}
					else
					{
						var retval = this.FindProductNode( child.Children,
												productID, drawingID, wireTypeID );
						if ( retval != null )
							return retval;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Computes all the cables required to wire together all the products.
		/// </summary>
		public List<ProductCount> WireSchedule( bool AllowUserLengths,
		                                        double multiplier = 1.0,
		                                        int DrawingID = -1)
		{
			var retval = new List<ProductCount>();
			var lengths = new Dictionary<int, double>();
			this.MeasureWireLength( this.ConnectionTree, lengths, AllowUserLengths, multiplier, DrawingID);
			foreach ( var pair in lengths )
			{
				Product p = this.project.ProductSchedule.GetProduct( pair.Key );
				if ( p != null )
				{
					// The total is truncated to an int, so 12.9 is reported as 12.
					var pc = new ProductCount( p, (int)( pair.Value ) );
					retval.Add( pc );
				}
			}
			return retval;
		}

		/// <summary>
		/// Computes all the cables required to wire together all the products
		/// taking into account the generally available lengths of cat5 cable.
		/// The returned quantity for each ProductCount is used to report the
		/// total length of cable
		/// </summary>
		public List<ProductCount> WireSchedule2(bool cat5Only = false, bool AllowUserLengths = true, 
												double multiplier = 1.0, int DrawingID = -1 )
		{
			var retval = new List<ProductCount>();
			var lengths = new Dictionary<int, Dictionary<double, int>>();
			this.MeasureWireLength2(this.ConnectionTree, lengths, 
									AllowUserLengths, multiplier, DrawingID);
			foreach ( var pair in lengths )
			{
				Product p = this.project.ProductSchedule.GetProduct( pair.Key );
				if ( p != null )
				{
					// quantity is the total
					double quantity = 0;
					string qd = "";
					foreach ( var kvp in lengths[pair.Key].OrderBy( x => x.Key ) )
					{
						// The total is the sum of each stock length times its count. Example: two
						// 50s and one 10 gives 110.
						quantity += ( kvp.Key * ( lengths[pair.Key] )[kvp.Key] );
						qd += String.Format( "({0}) {1}'" + Environment.NewLine,
							lengths[pair.Key][kvp.Key], kvp.Key );

					}
					var pc = new ProductCount( p, (int)( quantity ) );
					if ( p.Catalog.ToLowerInvariant().Contains( "cat5" ) )
					{
						pc.QuantityDetail = lengths[pair.Key];
						if (cat5Only)
							retval.Add(pc);
					}
					if (!cat5Only)
						retval.Add(pc);
				}
			}
			return retval;
		}

		/// <summary>
		/// Sums the wire length per wire type over the given nodes and their children.
		/// </summary>
		/// <param name="children"></param>
		/// <param name="totals"></param>
		private ConnectionNode MeasureWireLength(List<ConnectionNode> children,
										Dictionary<int, double> totals, bool userLengths, double multiplier, int DrawingID)
		{
			if (children != null)
			{
				foreach (var child in children)
				{
					if (DrawingID <= 0 || DrawingID == child.DrawingID)
					{
						var len = child.LinearDistance;
						len = len > 0 ? len : 0;
						if (totals.ContainsKey(child.WireTypeID))
						{
							double total = totals[child.WireTypeID];
							if (userLengths && child.UserDistanceToParent > 0)
							{
								totals[child.WireTypeID] = total + child.UserDistanceToParent;
							}
							else
							{
								totals[child.WireTypeID] = total + (len * multiplier);
							}
						}
						else
						{
							// The first entry for a wire type takes the user length or the
							// multiplier by the same rule as later entries.
							totals[child.WireTypeID] = userLengths && child.UserDistanceToParent > 0 ? child.UserDistanceToParent : len * multiplier;
						}
					}
					if (child.HasChildren)
						this.MeasureWireLength(child.Children, totals, userLengths, multiplier, DrawingID);
				}
			}
			return null;
		}
		/// <summary>
		/// Computes all the cables required to wire together all the products
		/// taking into account the generally available lengths of cat5 cable.
		/// </summary>
		/// <param name="children"></param>
		/// <param name="totals"></param>
		private ConnectionNode MeasureWireLength2(List<ConnectionNode> children,
										Dictionary<int, Dictionary<double, int>> totals, bool userLengths, double multiplier, int DrawingID)
		{
			if ( children != null )
			{
				foreach ( var child in children )
				{
					if (DrawingID <= 0 || DrawingID == child.DrawingID)
					{
						double clen = child.LinearDistance * multiplier;

						if ( userLengths && child.UserDistanceToParent > 0 )
							clen = child.UserDistanceToParent;
						// Splits a run into stock cable lengths until nothing is left. Example: 60
						// becomes 75 by NearestLength, leaving -15, so one 75 is counted and the
						// loop ends. A run of 400 takes 300 first and then loops on the remaining
						// 100.
						while ( clen > 0 )
						{
							clen = this.ApplyMinimumWireLength( child, clen );
							double len = this.NearestLength( clen );
							len = len > 0 ? len : 0;

							if ( len > 0 )
							{
								if ( totals.ContainsKey( child.WireTypeID ) )
								{
									if ( totals[child.WireTypeID].ContainsKey( len ) )
									{
										totals[child.WireTypeID][len] += 1;
									}
									else
										totals[child.WireTypeID].Add( len, 1 );
								}
								else
								{
									totals[child.WireTypeID] = new Dictionary<double, int>();
									if ( len > 0 )
										totals[child.WireTypeID].Add( len, 1 );
								}
							}
							// Decrement the total length to account for the 
							// computed value.
							clen -= len;
						}
					}
					if ( child.HasChildren )
						this.MeasureWireLength2( child.Children, totals, userLengths, multiplier, DrawingID );
				}
			}
			return null;
		}

		/// <summary>
		/// Checks if the parent of this leaf is: 
		/// Child to a product, Parent to a leaf, Connection to another class and adjusts down length accordingly
		/// </summary>
		/// <param name="leaf"></param>
		private double ApplyMinimumWireLength( ConnectionNode leaf, double distance )
		{
			double singleClassLength = 49.9;
			double doubleClassLength = 99.9;
			double ret = 0;
			// This assumes the leaf has a parent. Top-level nodes reach this call whenever they
			// have a positive length.
			Product leafParent = project.ProductSchedule.GetProduct(leaf.Parent.Product.ProductID);
			Product leafChild = project.ProductSchedule.GetProduct(leaf.Product.ProductID);
			if ( leafParent != null && leafChild != null )
			{
				bool lp = leafParent.IsNetworkLevel();
				bool lc = leafChild.IsNetworkLevel();
				if (lp || lc)
				{
					ret = singleClassLength;
					if ( lp && lc )
					{
						ret = doubleClassLength;
					}
				}
				// Raises a short run to the minimum when either end is network level: 49.9 for one
				// end and 99.9 for both. Example: a 20 run between two network products is counted
				// as 99.9, which NearestLength turns into 100.
				if ( ret > distance )
				{
					distance = ret;
				}
			}
			return distance;
		}

		/// <summary>
		/// Given a value take the nearest length for a cat5 cable
		/// </summary>
		/// <param name="val"></param>
		/// <returns></returns>
		private double NearestLength( double val )
		{
			double retVal = 0;
			// If val is less than 0 then return 0
			if ( val < 0 )
				return retVal;
			foreach ( var len in CableLengths )
			{
				// Walks the ascending list of stock lengths. A value between two lengths rounds up
				// to the larger one, a value equal to a length keeps that length, and a value
				// above 300 returns 300 so the caller loops on the remainder.
				if ( val > len ) retVal = len;
				else if ( val <= len )
					return len;
			}
			return retVal;
		}

		private static double[] CableLengths = new double[] { 0.5, 1, 2, 5, 8, 10,
													 15, 20, 25, 30, 35, 40,
													 50, 75, 100, 150, 200,
													 250, 300 };
		public static int CurrentVersion = 1;
		#region Protobuf

		/// <summary>
		/// Assign this to OnBeforeSerialization([ProtoBeforeSerialization])
		/// if you ever need to upgrade the ConnectionMap type instance to a new 
		/// version.
		/// </summary>
		/// <param name="model"></param>
		/// <param name="version"></param>
		public static RuntimeTypeModel DefineConnectionMetaInfo(RuntimeTypeModel model,
														  int version)
		{
			if ( model == null )
				model = RuntimeTypeModel.Default;

			model = MetaInfoVersion1( model );
			return model;
		}

		/// <summary>
		/// This version defines the base class with no child classes.
		/// </summary>
		/// <param name="model"></param>
		/// <returns></returns>
		public static RuntimeTypeModel MetaInfoVersion1( RuntimeTypeModel model )
		{
			// Registration runs only once per model; a second call with the same model returns it
			// unchanged. Field numbers 1 to 8 are the stored format and must keep their meaning
			// for saved projects to load.
			if ( !model.IsDefined( typeof( ConnectionNode ) ) )
			{
				MetaType t = model.Add( typeof( Connection ), false );
				t.Add( 1, "ConnectionTree" );
				// Registers OnDeserialized as the after-deserialize callback, so the ID manager
				// and lookups are rebuilt whenever this model deserializes a Connection.
				t.SetCallbacks( null, null, null, "OnDeserialized" );
				MetaType tnode = model.Add( typeof( ConnectionNode ), false );
				tnode.Add( 1, "ID" );
				tnode.Add( 2, "Product" );
				tnode.Add( 3, "DrawingID" );
				tnode.Add( 4, "WireID" );
				tnode.Add( 5, "UserDistanceToParent" );
				tnode.Add( 6, "Children" );
				tnode.Add(7, "WireTypeID");
				tnode.Add(8, "ChildNumber");
			}
			return model;
		}

		#endregion
	}
}
