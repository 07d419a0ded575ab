/*
 * Keeps a tree of connections between product inserts: each node holds its product, the parent it
 * is connected from, the ID of the wire entity between them and a wire type, and numbers itself
 * among its siblings. The Polyline and Spline constructors write this node's ID into the wire's
 * ConnectionID, so node and wire refer to each other. ReParentNode changes only the parent and
 * wire link, so callers keep the Children lists in step. The copy constructor copies the product
 * and the subtree.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.BaseDesigner.Drawing;

namespace IXRARIX.BaseDesigner.Information
{
    public class ConnectionNode
    {
        public int ID;
        public ProductInsert Product;

        public int DrawingID;
        public int WireID;
        public double UserDistanceToParent;
        public ConnectionNode Parent;
        public int MaxChildren;
        public int ChildNumber;

        public List<ConnectionNode> Children;
        public int WireTypeID;

        /// <summary>
        /// WireID takes the polyline's ID and the polyline's ConnectionID takes this node's ID. The
        /// node is not added to parent.Children here, so the caller must add it before creating the
        /// next sibling; otherwise both get the same ChildNumber.
        /// </summary>
        public ConnectionNode(int id, ConnectionNode parent, ProductInsert product, Polyline pLine, int drawingID, int wireProductID)
        {
            this.ID = id;
            this.Parent = parent;
            this.Product = product;
            this.WireID = pLine.ID;
            pLine.ConnectionID = this.ID;
            this.DrawingID = drawingID;
            this.WireTypeID = wireProductID;
            this.Children = new List<ConnectionNode>();
            this.MaxChildren = 1;
            this.ChildNumber = DetermineChildNumber(parent);
        }

        public ConnectionNode(int id, ConnectionNode parent, ProductInsert product, Spline spline, int drawingID, int wireProductID)
        {
            this.ID = id;
            this.Parent = parent;
            this.Product = product;
            this.WireID = spline.ID;
            spline.ConnectionID = this.ID;
            this.DrawingID = drawingID;
            this.WireTypeID = wireProductID;
            this.Children = new List<ConnectionNode>();
            this.MaxChildren = 1;
            this.ChildNumber = DetermineChildNumber(parent);
        }

        /// <summary>
        /// For a physical connection with no drawn wire, WireID is -1, as after the wireless
        /// ReParentNode.
        /// </summary>
        public ConnectionNode(int id, ConnectionNode parent, ProductInsert product, int drawingID, int wireProductID)
        {
            this.ID = id;
            this.Parent = parent;
            this.Product = product;
            this.WireID = -1; // no wire from physical connection
            this.WireTypeID = wireProductID;
            this.DrawingID = drawingID;
            this.Children = new List<ConnectionNode>();
            this.MaxChildren = 1;
            this.ChildNumber = DetermineChildNumber(parent);
        }

        /// <summary>
        /// Copies the ID, wire and numbering fields and deep-copies the product. A non-null parent
        /// becomes a childless copy of it whose Children list then holds only this new node. With
        /// copyChildren true, each child is copied recursively with its own subtree.
        /// </summary>
        public ConnectionNode(ConnectionNode copy, bool copyChildren = true)
        {
            this.ID = copy.ID;
            if (copy.Parent != null)
            {
                this.Parent = new ConnectionNode(copy.Parent, copyChildren: false);
                Parent.Children.Add(this);
            }
            if (copy.Product != null) this.Product = (ProductInsert)copy.Product.DeepCopy();
            this.WireID = copy.WireID;
            this.DrawingID = copy.DrawingID;
            this.WireTypeID = copy.WireTypeID;

            this.Children = new List<ConnectionNode>();
            this.MaxChildren = copy.MaxChildren;
            this.ChildNumber = copy.ChildNumber;

            if (copy.Children != null && copyChildren)
            {
                foreach (ConnectionNode cn in copy.Children)
                {
                    this.Children.Add(new ConnectionNode(cn, true));
                }
            }
        }

        public bool HasChildren
        {
            get
            {
                return Children.Count() > 0;
            }
        }

        /// <summary>
        /// Leaves every field but Children at its default, so ID and ChildNumber are 0 and Parent
        /// is null.
        /// </summary>
        private ConnectionNode()
        {
            Children = new List<ConnectionNode>();
        }
        /// <summary>
        /// Adds the distance between the two basepoints in the XY plane to the height difference,
        /// rather than taking the straight 3D distance. Example: parent at (0,0,0) and this node at
        /// (3,4,2) give 5 + 2 = 7. Returns -1 when there is no parent or either product is null.
        /// </summary>
        public double LinearDistance
        {
            get
            {
                // Both this node's Product and the parent's Product are checked for null.
                if (this.Parent != null && this.Parent.Product != null && this.Product != null)
                {
                    double pDist = Vector3.Distance(
                        new Vector3(this.Parent.Product.Basepoint.X, this.Parent.Product.Basepoint.Y, 0),
                        new Vector3(this.Product.Basepoint.X, this.Product.Basepoint.Y, 0)
                    );
                    double zDist = Vector3.Distance(
                        new Vector3(0, 0, this.Parent.Product.Basepoint.Z),
                        new Vector3(0, 0, this.Product.Basepoint.Z)
                    );
                    return pDist + zDist;
                }
                else
                    return -1;
            }
        }

        /// <summary>
        /// Neither the old nor the new parent's Children list changes, and ChildNumber is kept, so
        /// the caller moves the node between lists. This overload sets WireID to -1 and leaves the
        /// old wire's ConnectionID as it was.
        /// </summary>
        internal void ReParentNode(ConnectionNode newParent)
        {
            this.Parent = newParent;
            this.WireID = -1;
        }

        internal void ReParentNode(ConnectionNode newParent, Spline wire)
        {
            this.Parent = newParent;
            this.WireID = wire.ID;
            wire.ConnectionID = this.ID;
        }

        internal void ReParentNode(ConnectionNode newParent, Polyline wire)
        {
            this.Parent = newParent;
            this.WireID = wire.ID;
            wire.ConnectionID = this.ID;
        }

        internal int GetChildCountForWireType(int wireType)
        {
            int c = 0;
            foreach (ConnectionNode child in this.Children)
            {
                if (child.WireTypeID == wireType)
                    c = c + 1;
            }
            return c;
        }

        /// <summary>
        /// Takes the first child's wire type as the reference and returns true at the first child
        /// that differs. No children or one child gives false.
        /// </summary>
        internal bool HasMultipleWireTypesInChildren()
        {
            int last = -1;
            foreach (ConnectionNode child in this.Children)
            {
                if (last < 0)
                {
                    last = child.WireTypeID;
                }
                else if (child.WireTypeID != last)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Compares each direct child with this node's own wire type, whereas
        /// HasMultipleWireTypesInChildren compares the children with one another.
        /// </summary>
        public bool HasChildWithDifferentWireType()
        {
            foreach (ConnectionNode child in this.Children)
            {
                if (child.WireTypeID != this.WireTypeID)
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns the lowest number from 1 upward that no sibling's ChildNumber uses, so numbers
        /// freed by removed children are reused. Examples: siblings {1,2,4} give 3, {2,3} give 1
        /// and {1,2} give 3. A null parent gives 0, and a parent with no children gives 1.
        /// </summary>
        internal static int DetermineChildNumber(ConnectionNode parent)
        {
            if (parent != null)
            {
                var Children = parent.Children;
                if (Children.Count == 0)
                    return 1;
                else
                {
                    HashSet<int> existingNumbers = new HashSet<int>();
                    foreach (var child in Children)
                    {
                        existingNumbers.Add(child.ChildNumber);
                    }
                    var array = existingNumbers.OrderBy(x => x).ToArray();
                    if (array[0] != 1)
                        return 1;
                    for (int i = 0; i < array.Length - 1; i++)
                    {
                        if (array[i + 1] - array[i] > 1)
                            return array[i] + 1;
                    }
                    return array[array.Length - 1] + 1;
                }
            }
            return 0;
        }
    }
}
