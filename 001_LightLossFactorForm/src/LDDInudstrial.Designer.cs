namespace LightLossFactorForm {
    partial class LDDInudstrial {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.listCleaning = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.listDirt = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.listCategory = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // listCleaning
            // 
            // 
            // 
            // 
            this.listCleaning.Border.Class = "ListViewBorder";
            this.listCleaning.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listCleaning.BackColor = System.Drawing.SystemColors.Window;
            this.listCleaning.CheckBoxes = true;
            this.listCleaning.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader4});
            this.listCleaning.DisabledBackColor = System.Drawing.Color.Empty;
            this.listCleaning.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listCleaning.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.listCleaning.FullRowSelect = true;
            this.listCleaning.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listCleaning.Location = new System.Drawing.Point(517, 3);
            this.listCleaning.MultiSelect = false;
            this.listCleaning.Name = "listCleaning";
            this.listCleaning.Scrollable = false;
            this.listCleaning.Size = new System.Drawing.Size(123, 252);
            this.listCleaning.TabIndex = 8;
            this.listCleaning.UseCompatibleStateImageBehavior = false;
            this.listCleaning.View = System.Windows.Forms.View.Details;
            this.listCleaning.SelectedIndexChanged += new System.EventHandler(this.list_SelectedIndexChanged);
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Cleaning Cycle";
            this.columnHeader4.Width = 400;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.White;
            this.tableLayoutPanel1.ColumnCount = 2;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 80F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            this.tableLayoutPanel1.Controls.Add(this.listCategory, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.listCleaning, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.listDirt, 0, 1);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 150F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(643, 408);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // listDirt
            // 
            // 
            // 
            // 
            this.listDirt.Border.Class = "ListViewBorder";
            this.listDirt.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listDirt.BackColor = System.Drawing.SystemColors.Window;
            this.listDirt.CheckBoxes = true;
            this.listDirt.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2});
            this.tableLayoutPanel1.SetColumnSpan(this.listDirt, 2);
            this.listDirt.DisabledBackColor = System.Drawing.Color.Empty;
            this.listDirt.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listDirt.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.listDirt.FullRowSelect = true;
            this.listDirt.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listDirt.Location = new System.Drawing.Point(3, 261);
            this.listDirt.MultiSelect = false;
            this.listDirt.Name = "listDirt";
            this.listDirt.Scrollable = false;
            this.listDirt.Size = new System.Drawing.Size(637, 144);
            this.listDirt.TabIndex = 10;
            this.listDirt.UseCompatibleStateImageBehavior = false;
            this.listDirt.View = System.Windows.Forms.View.Details;
            this.listDirt.SelectedIndexChanged += new System.EventHandler(this.list_SelectedIndexChanged);
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Environment";
            this.columnHeader2.Width = 300;
            // 
            // listCategory
            // 
            // 
            // 
            // 
            this.listCategory.Border.Class = "ListViewBorder";
            this.listCategory.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listCategory.BackColor = System.Drawing.SystemColors.Window;
            this.listCategory.CheckBoxes = true;
            this.listCategory.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.listCategory.DisabledBackColor = System.Drawing.Color.Empty;
            this.listCategory.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listCategory.Font = new System.Drawing.Font("Tahoma", 9.75F);
            this.listCategory.FullRowSelect = true;
            this.listCategory.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.listCategory.Location = new System.Drawing.Point(3, 3);
            this.listCategory.MultiSelect = false;
            this.listCategory.Name = "listCategory";
            this.listCategory.Scrollable = false;
            this.listCategory.Size = new System.Drawing.Size(508, 252);
            this.listCategory.TabIndex = 11;
            this.listCategory.UseCompatibleStateImageBehavior = false;
            this.listCategory.View = System.Windows.Forms.View.Details;
            this.listCategory.SelectedIndexChanged += new System.EventHandler(this.listCategory_SelectedIndexChanged);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Category";
            this.columnHeader1.Width = 300;
            // 
            // LDDInudstrial
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "LDDInudstrial";
            this.Size = new System.Drawing.Size(643, 408);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private DevComponents.DotNetBar.Controls.ListViewEx listCleaning;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.ListViewEx listDirt;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private DevComponents.DotNetBar.Controls.ListViewEx listCategory;
        private System.Windows.Forms.ColumnHeader columnHeader1;
    }
}
