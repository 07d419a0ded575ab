// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// the AdvTree tree control, on the WinForms TreeView, and its nodes and cells.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;

namespace DevComponents.AdvTree
{
    public class AdvTree : TreeView, ISupportInitialize
    {
        public AdvTree() { HideSelection = false; }
        public new Node SelectedNode { get => base.SelectedNode as Node; set => base.SelectedNode = value; }
        public bool AllowExternalDrop { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool DragDropEnabled { get; set; }
        public eExpandButtonType ExpandButtonType { get; set; }
        public int ExpandWidth { get; set; }
        public bool HScrollBarVisible { get; set; }
        public string LicenseKey { get; set; }
        public int NodeHorizontalSpacing { get; set; }
        public ElementStyle NodeStyle { get; set; }
        public NodeConnector NodesConnector { get; set; }
        public List<ElementStyle> Styles { get; } = new List<ElementStyle>();

        /// <summary>The first node (depth first) with a cell or text equal to the given text.</summary>
        public Node FindNodeByCellText(string text)
        {
            var stack = new Stack<TreeNode>();
            for (int i = Nodes.Count - 1; i >= 0; i--) stack.Push(Nodes[i]);
            while (stack.Count > 0)
            {
                var n = stack.Pop();
                if (n is Node a && (a.Text == text || a.Cells.Exists(c => c.Text == text))) return a;
                for (int i = n.Nodes.Count - 1; i >= 0; i--) stack.Push(n.Nodes[i]);
            }
            return null;
        }

        public event TreeNodeMouseEventHandler NodeClick;
        public event EventHandler SelectionChanged;
        protected override void OnNodeMouseClick(System.Windows.Forms.TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseClick(e);
            if (e.Node is Node n) NodeClick?.Invoke(this, new TreeNodeMouseEventArgs(n, e.Button, e.Clicks, e.X, e.Y));
        }
        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            SelectionChanged?.Invoke(this, EventArgs.Empty);
        }
        public void BeginInit() { }
        public void EndInit() { }
    }

    public class Node : TreeNode
    {
        public Node() { }
        public Node(string text) : base(text) { }
        public new Node Parent => base.Parent as Node;
        public bool Expanded { get => IsExpanded; set { if (value) Expand(); else Collapse(); } }
        /// <summary>
        /// Image and ImageExpanded are stored only and never drawn, while the suite draws them
        /// beside the node.
        /// </summary>
        public Image Image { get; set; }
        public Image ImageExpanded { get; set; }
        public string Tooltip { get => ToolTipText; set => ToolTipText = value; }
        /// <summary>
        /// Cells starts empty and is kept apart from Text; in the suite a node's first cell holds
        /// the node's own text.
        /// </summary>
        public CellCollection Cells { get; } = new CellCollection();
    }

    public class CellCollection : List<Cell> { }

    public class Cell
    {
        public Cell() { }
        public Cell(string text) { Text = text; }
        public string Text { get; set; }
        /// <summary>
        /// HostedControl is stored only, whereas the suite places that control inside the cell.
        /// </summary>
        public Control HostedControl { get; set; }
        public CellImages Images { get; } = new CellImages();
        public eCellPartAlignment ImageAlignment { get; set; }
    }

    public class CellImages
    {
        public Image Image { get; set; }
    }

    public class NodeConnector
    {
        public Color LineColor { get; set; }
        public int LineWidth { get; set; }
    }

    public class TreeNodeMouseEventArgs : EventArgs
    {
        public TreeNodeMouseEventArgs(Node node, MouseButtons button, int clicks, int x, int y)
        { Node = node; Button = button; Clicks = clicks; X = x; Y = y; }
        public Node Node { get; }
        public MouseButtons Button { get; }
        public int Clicks { get; }
        public int X { get; }
        public int Y { get; }
    }
    public delegate void TreeNodeMouseEventHandler(object sender, TreeNodeMouseEventArgs e);

    public enum eExpandButtonType { Rectangle, Image }
    public enum eCellPartAlignment { Default, MiddleLeft }
}
