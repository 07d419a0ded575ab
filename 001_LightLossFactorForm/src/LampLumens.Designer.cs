namespace LightLossFactorForm
{
    partial class LampLumens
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
            this.listLamps = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.colHeader = new System.Windows.Forms.ColumnHeader();
            this.listLampDetail = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.White;
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50F));
            this.tableLayoutPanel1.Controls.Add(this.listLamps, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.listLampDetail, 1, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(568, 383);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // listLamps
            // 
            this.listLamps.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.listLamps.Border.Class = "ListViewBorder";
            this.listLamps.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listLamps.CheckBoxes = true;
            this.listLamps.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colHeader});
            this.listLamps.DisabledBackColor = System.Drawing.Color.Empty;
            this.listLamps.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listLamps.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listLamps.FullRowSelect = true;
            this.listLamps.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listLamps.Location = new System.Drawing.Point(3, 3);
            this.listLamps.MultiSelect = false;
            this.listLamps.Name = "listLamps";
            this.listLamps.Scrollable = false;
            this.listLamps.Size = new System.Drawing.Size(278, 377);
            this.listLamps.TabIndex = 0;
            this.listLamps.UseCompatibleStateImageBehavior = false;
            this.listLamps.View = System.Windows.Forms.View.Details;
            this.listLamps.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listLamps_ItemChecked_1);
            this.listLamps.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.listLamps_ItemSelectionChanged);
            this.listLamps.Resize += new System.EventHandler(this.listLampDetail_Resize);
            // 
            // colHeader
            // 
            this.colHeader.Text = "Lamp Types";
            this.colHeader.Width = 400;
            // 
            // listLampDetail
            // 
            this.listLampDetail.Activation = System.Windows.Forms.ItemActivation.OneClick;
            this.listLampDetail.Border.Class = "ListViewBorder";
            this.listLampDetail.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listLampDetail.CheckBoxes = true;
            this.listLampDetail.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.listLampDetail.DisabledBackColor = System.Drawing.Color.Empty;
            this.listLampDetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listLampDetail.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listLampDetail.FullRowSelect = true;
            this.listLampDetail.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listLampDetail.Location = new System.Drawing.Point(287, 3);
            this.listLampDetail.MultiSelect = false;
            this.listLampDetail.Name = "listLampDetail";
            this.listLampDetail.Scrollable = false;
            this.listLampDetail.Size = new System.Drawing.Size(278, 377);
            this.listLampDetail.TabIndex = 2;
            this.listLampDetail.UseCompatibleStateImageBehavior = false;
            this.listLampDetail.View = System.Windows.Forms.View.Details;
            this.listLampDetail.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.listLampDetail_ItemChecked);
            this.listLampDetail.ItemMouseHover += new System.Windows.Forms.ListViewItemMouseHoverEventHandler(this.listLampDetail_ItemMouseHover);
            this.listLampDetail.SelectedIndexChanged += new System.EventHandler(this.listLampDetail_SelectedIndexChanged);
            this.listLampDetail.Resize += new System.EventHandler(this.listLampDetail_Resize);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Detail";
            this.columnHeader1.Width = 400;
            // 
            // LampLumens
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "LampLumens";
            this.Size = new System.Drawing.Size(568, 383);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.ListViewEx listLamps;
        private System.Windows.Forms.ColumnHeader colHeader;
        private DevComponents.DotNetBar.Controls.ListViewEx listLampDetail;
        private System.Windows.Forms.ColumnHeader columnHeader1;
    }
}
