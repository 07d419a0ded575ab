namespace LightLossFactorForm
{
  partial class ldd_IndustrialHardCode
  {
    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    #region Component Designer generated code

    private void InitializeComponent()
    {
      this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
      this.checkBoxX1 = new DevComponents.DotNetBar.Controls.CheckBoxX();
      this.itemPanel2 = new DevComponents.DotNetBar.ItemPanel();
      this.itemPanel3 = new DevComponents.DotNetBar.ItemPanel();
      this.listCleaning = new DevComponents.DotNetBar.Controls.ListViewEx();
      this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
      this.labelX4 = new DevComponents.DotNetBar.LabelX();
      this.labelX1 = new DevComponents.DotNetBar.LabelX();
      this.labelX2 = new DevComponents.DotNetBar.LabelX();
      this.tableLayoutPanel1.SuspendLayout();
      this.SuspendLayout();
      // 
      // tableLayoutPanel1
      // 
      this.tableLayoutPanel1.ColumnCount = 3;
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33333F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
      this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 33.33334F));
      this.tableLayoutPanel1.Controls.Add(this.labelX2, 2, 0);
      this.tableLayoutPanel1.Controls.Add(this.labelX1, 1, 0);
      this.tableLayoutPanel1.Controls.Add(this.labelX4, 0, 0);
      this.tableLayoutPanel1.Controls.Add(this.listCleaning, 2, 1);
      this.tableLayoutPanel1.Controls.Add(this.itemPanel2, 0, 1);
      this.tableLayoutPanel1.Controls.Add(this.itemPanel3, 1, 1);
      this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
      this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
      this.tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
      this.tableLayoutPanel1.Name = "tableLayoutPanel1";
      this.tableLayoutPanel1.RowCount = 2;
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
      this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
      this.tableLayoutPanel1.Size = new System.Drawing.Size(609, 431);
      this.tableLayoutPanel1.TabIndex = 0;
      // 
      // checkBoxX1
      // 
      this.checkBoxX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.checkBoxX1.Location = new System.Drawing.Point(5, 3);
      this.checkBoxX1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
      this.checkBoxX1.Name = "checkBoxX1";
      this.checkBoxX1.Size = new System.Drawing.Size(188, 28);
      this.checkBoxX1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.checkBoxX1.TabIndex = 8;
      this.checkBoxX1.Text = "I";
      // 
      // itemPanel2
      // 
      this.itemPanel2.BackgroundStyle.Class = "ItemPanel";
      this.itemPanel2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.itemPanel2.ContainerControlProcessDialogKey = true;
      this.itemPanel2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.itemPanel2.DragDropSupport = true;
      this.itemPanel2.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
      this.itemPanel2.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.itemPanel2.Location = new System.Drawing.Point(3, 26);
      this.itemPanel2.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
      this.itemPanel2.Name = "itemPanel2";
      this.itemPanel2.ShowToolTips = false;
      this.itemPanel2.Size = new System.Drawing.Size(196, 402);
      this.itemPanel2.TabIndex = 2;
      this.itemPanel2.Text = "itemPanel2";
      // 
      // itemPanel3
      // 
      this.itemPanel3.BackgroundStyle.Class = "ItemPanel";
      this.itemPanel3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.itemPanel3.ContainerControlProcessDialogKey = true;
      this.itemPanel3.Dock = System.Windows.Forms.DockStyle.Fill;
      this.itemPanel3.DragDropSupport = true;
      this.itemPanel3.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
      this.itemPanel3.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.itemPanel3.Location = new System.Drawing.Point(205, 26);
      this.itemPanel3.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
      this.itemPanel3.Name = "itemPanel3";
      this.itemPanel3.Size = new System.Drawing.Size(197, 402);
      this.itemPanel3.TabIndex = 3;
      this.itemPanel3.Text = "itemPanel3";
      // 
      // listCleaning
      // 
      this.listCleaning.BackColor = System.Drawing.SystemColors.Window;
      this.listCleaning.Border.Class = "ListViewBorder";
      this.listCleaning.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.listCleaning.CheckBoxes = true;
      this.listCleaning.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader4});
      this.listCleaning.DisabledBackColor = System.Drawing.Color.Empty;
      this.listCleaning.Dock = System.Windows.Forms.DockStyle.Fill;
      this.listCleaning.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.listCleaning.FullRowSelect = true;
      this.listCleaning.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
      this.listCleaning.Location = new System.Drawing.Point(408, 26);
      this.listCleaning.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
      this.listCleaning.MultiSelect = false;
      this.listCleaning.Name = "listCleaning";
      this.listCleaning.Scrollable = false;
      this.listCleaning.Size = new System.Drawing.Size(198, 402);
      this.listCleaning.TabIndex = 9;
      this.listCleaning.UseCompatibleStateImageBehavior = false;
      this.listCleaning.View = System.Windows.Forms.View.Details;
      this.listCleaning.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listCleaning_ItemChecked);
      this.listCleaning.SelectedIndexChanged += new System.EventHandler(this.listCleaning_SelectedIndexChanged);
      // 
      // columnHeader4
      // 
      this.columnHeader4.Text = "Cleaning Interval";
      this.columnHeader4.Width = 400;
      // 
      // labelX4
      // 
      this.labelX4.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(201, 224, 255);
      this.labelX4.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(248, 251, 255);
      this.labelX4.BackgroundStyle.BackColorGradientAngle = 270;
      this.labelX4.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX4.BackgroundStyle.BorderBottomWidth = 1;
      this.labelX4.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
      this.labelX4.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX4.BackgroundStyle.BorderLeftWidth = 1;
      this.labelX4.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX4.BackgroundStyle.BorderRightWidth = 1;
      this.labelX4.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX4.BackgroundStyle.BorderTopWidth = 1;
      this.labelX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.labelX4.Dock = System.Windows.Forms.DockStyle.Top;
      this.labelX4.Location = new System.Drawing.Point(3, 3);
      this.labelX4.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.labelX4.Name = "labelX4";
      this.labelX4.PaddingLeft = 3;
      this.labelX4.PaddingRight = 3;
      this.labelX4.Size = new System.Drawing.Size(196, 23);
      this.labelX4.TabIndex = 10;
      this.labelX4.Text = "Category";
      // 
      // labelX1
      // 
      this.labelX1.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(201, 224, 255);
      this.labelX1.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(248, 251, 255);
      this.labelX1.BackgroundStyle.BackColorGradientAngle = 270;
      this.labelX1.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX1.BackgroundStyle.BorderBottomWidth = 1;
      this.labelX1.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
      this.labelX1.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX1.BackgroundStyle.BorderLeftWidth = 1;
      this.labelX1.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX1.BackgroundStyle.BorderRightWidth = 1;
      this.labelX1.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX1.BackgroundStyle.BorderTopWidth = 1;
      this.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.labelX1.Dock = System.Windows.Forms.DockStyle.Top;
      this.labelX1.Location = new System.Drawing.Point(205, 3);
      this.labelX1.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.labelX1.Name = "labelX1";
      this.labelX1.PaddingLeft = 3;
      this.labelX1.PaddingRight = 3;
      this.labelX1.Size = new System.Drawing.Size(197, 23);
      this.labelX1.TabIndex = 11;
      this.labelX1.Text = "Environment";
      // 
      // labelX2
      // 
      this.labelX2.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(201, 224, 255);
      this.labelX2.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(248, 251, 255);
      this.labelX2.BackgroundStyle.BackColorGradientAngle = 270;
      this.labelX2.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX2.BackgroundStyle.BorderBottomWidth = 1;
      this.labelX2.BackgroundStyle.BorderColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.BarBackground;
      this.labelX2.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX2.BackgroundStyle.BorderLeftWidth = 1;
      this.labelX2.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX2.BackgroundStyle.BorderRightWidth = 1;
      this.labelX2.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid;
      this.labelX2.BackgroundStyle.BorderTopWidth = 1;
      this.labelX2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.labelX2.Dock = System.Windows.Forms.DockStyle.Fill;
      this.labelX2.Location = new System.Drawing.Point(408, 3);
      this.labelX2.Margin = new System.Windows.Forms.Padding(3, 3, 3, 0);
      this.labelX2.Name = "labelX2";
      this.labelX2.PaddingLeft = 3;
      this.labelX2.PaddingRight = 3;
      this.labelX2.Size = new System.Drawing.Size(198, 23);
      this.labelX2.TabIndex = 12;
      this.labelX2.Text = "Cleaning Interval";
      // 
      // ldd_IndustrialHardCode
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(7F, 16F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.tableLayoutPanel1);
      this.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
      this.Name = "ldd_IndustrialHardCode";
      this.Size = new System.Drawing.Size(609, 431);
      this.tableLayoutPanel1.ResumeLayout(false);
      this.ResumeLayout(false);

    }

    #endregion

    private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
    private DevComponents.DotNetBar.Controls.CheckBoxX checkBoxX1;
    private DevComponents.DotNetBar.ItemPanel itemPanel2;
    private DevComponents.DotNetBar.ItemPanel itemPanel3;
    private DevComponents.DotNetBar.Controls.ListViewEx listCleaning;
    private System.Windows.Forms.ColumnHeader columnHeader4;
    private DevComponents.DotNetBar.LabelX labelX1;
    private DevComponents.DotNetBar.LabelX labelX4;
    private DevComponents.DotNetBar.LabelX labelX2;
  }
}
