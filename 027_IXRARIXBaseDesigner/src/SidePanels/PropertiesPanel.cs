/*
 * Property side panel that fills a DotNetBar AdvPropertyGrid with a CustomClass instance and then
 * reworks one row. SetProperties finds the row labelled Img, gives it a Symbol caption and an
 * image cell, and adds a tree node that hosts a vertical ItemPanel of twenty sample entries. The
 * label and border panel stacked in InitializeComponent are inherited from BasePropertiesPanel.
 */
using DevComponents.AdvTree;
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.Properties;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.SidePanels
{
    public class PropertiesPanel : BasePropertiesPanel
    {
        private IContainer components;
        private AdvPropertyGrid advPropertyGrid1;

        public PropertiesPanel(BaseDesigner myDesigner) : base(myDesigner)
        {
            InitializeComponent();
            designer = myDesigner;
        }
        public PropertiesPanel() : base()
        {
            InitializeComponent();
        }
        public override void SetProperties(object objClass)
        {
            CustomClass cd = new CustomClass();
            // The grid builds its rows from the object's properties, so the Img node can only be
            // found by the search below after this assignment.
            advPropertyGrid1.SelectedObject = cd;

            // Drill into the tree to locate the node you want to add
            // your custom panel to.
            Node img = advPropertyGrid1.PropertyTree.FindNodeByCellText("Img");
            if (img != null)
            {
                // Clearing the cells lets the node be rebuilt as a text caption followed by an
                // image cell.
                img.Cells.Clear();
                img.Cells.Add(new Cell("Symbol"));
                Cell iCell = new Cell();
                // Create an image to display in this cell.
                iCell.Images.Image = Resources.sesnor;
                iCell.ImageAlignment = eCellPartAlignment.MiddleLeft;
                img.Cells.Add(iCell);

                ItemPanel ipGuid = new ItemPanel();
                ipGuid.Width = 60;
                ipGuid.Height = 128;

                ipGuid.AutoSize = false;
                ipGuid.LayoutOrientation = eOrientation.Vertical;
                ipGuid.Dock = DockStyle.Fill;
                ipGuid.AutoScroll = true;

                // Each pass adds one container with a button image and two labels, so for i = 3
                // the labels read "Item 3" and "[ 3 ]".
                for (int i = 0; i < 20; i++)
                {
                    ItemContainer ic1 = new ItemContainer();
                    ButtonItem b = new ButtonItem();
                    b.ImageFixedSize = new Size(18, 18);
                    b.Image = Resources.sesnor;

                    ic1.SubItems.Add(b);

                    ic1.Size = new Size(96, 24);
                    ic1.ShowSubItems = true;
                    ic1.Stretch = true;
                    ic1.ItemAlignment = eItemAlignment.Far;
                    ic1.Expanded = true;
                    ic1.TitleVisible = false;
                    LabelItem li = new LabelItem();
                    li.Text = "Item " + i.ToString();
                    ic1.SubItems.Add(li);
                    LabelItem li1 = new LabelItem();
                    li1.Text = "[ " + i.ToString() + " ]";
                    ic1.SubItems.Add(li1);

                    ipGuid.Items.Add(ic1);
                }

                Node nGuid = new Node();
                nGuid.Cells.Clear();
                nGuid.Cells.Add(new Cell("Item Panel"));
                Cell cGuid = new Cell();
                cGuid.HostedControl = ipGuid;
                nGuid.Cells.Add(cGuid);
                // The hosting node goes among the tree's root nodes, not under the Img node.
                advPropertyGrid1.PropertyTree.Nodes.Add(nGuid);

            }




        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Each SetChildIndex call to index 0 brings that control to the front, so after the three
        /// calls panelBorder is front-most, then lblNoProperties, and the grid sits behind them.
        /// </summary>
        private void InitializeComponent()
        {
            this.advPropertyGrid1 = new DevComponents.DotNetBar.AdvPropertyGrid();
            this.panelBorder.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.advPropertyGrid1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblNoProperties
            // 
            this.lblNoProperties.Size = new System.Drawing.Size(289, 107);
            // 
            // propPanel
            // 
            this.propPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.propPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.propPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.propPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBorder;
            this.propPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedText;
            this.propPanel.Style.GradientAngle = 90;
            // 
            // panelBorder
            // 
            this.panelBorder.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelBorder.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBackground;
            this.panelBorder.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelBorder.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedBorder;
            this.panelBorder.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemPressedText;
            this.panelBorder.Style.GradientAngle = 90;
            // 
            // advPropertyGrid1
            // 
            this.advPropertyGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.advPropertyGrid1.BackColor = System.Drawing.Color.White;
            this.advPropertyGrid1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None;
            this.advPropertyGrid1.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.advPropertyGrid1.GridLinesColor = System.Drawing.Color.Transparent;
            this.advPropertyGrid1.Location = new System.Drawing.Point(0, 0);
            this.advPropertyGrid1.Margin = new System.Windows.Forms.Padding(0);
            this.advPropertyGrid1.Name = "advPropertyGrid1";
            this.advPropertyGrid1.PropertySort = DevComponents.DotNetBar.ePropertySort.Alphabetical;
            this.advPropertyGrid1.Size = new System.Drawing.Size(289, 405);
            this.advPropertyGrid1.SubPropertiesDefaultSort = DevComponents.DotNetBar.ePropertySort.Categorized;
            this.advPropertyGrid1.TabIndex = 0;
            this.advPropertyGrid1.Text = "advPropertyGrid1";
            // 
            // PropertiesPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.advPropertyGrid1);
            this.Name = "PropertiesPanel";
            this.Size = new System.Drawing.Size(289, 405);
            this.Controls.SetChildIndex(this.advPropertyGrid1, 0);
            this.Controls.SetChildIndex(this.lblNoProperties, 0);
            this.Controls.SetChildIndex(this.panelBorder, 0);
            this.panelBorder.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.advPropertyGrid1)).EndInit();
            this.ResumeLayout(false);

        }
    }
}
