namespace LightLossFactorForm
{
    partial class DirtDepreciationNonIndustrial
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DevComponents.DotNetBar.Controls.ListViewEx listCIE;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private DevComponents.DotNetBar.Controls.ListViewEx listEnvironment;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private DevComponents.DotNetBar.Controls.ListViewEx listVentilation;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private DevComponents.DotNetBar.Controls.ListViewEx listCleaning;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.Editors.ComboItem comboItem2;
        private DevComponents.Editors.ComboItem comboItem1;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.ListViewItem listViewItem1 = new System.Windows.Forms.ListViewItem("Direct");
            System.Windows.Forms.ListViewItem listViewItem2 = new System.Windows.Forms.ListViewItem("Semi-Direct");
            System.Windows.Forms.ListViewItem listViewItem3 = new System.Windows.Forms.ListViewItem("General Diffuse");
            System.Windows.Forms.ListViewItem listViewItem4 = new System.Windows.Forms.ListViewItem("Semi-Indirect");
            System.Windows.Forms.ListViewItem listViewItem5 = new System.Windows.Forms.ListViewItem("Indirect");
            System.Windows.Forms.ListViewItem listViewItem6 = new System.Windows.Forms.ListViewItem("Clean");
            System.Windows.Forms.ListViewItem listViewItem7 = new System.Windows.Forms.ListViewItem("Moderate");
            System.Windows.Forms.ListViewItem listViewItem8 = new System.Windows.Forms.ListViewItem("Dirty");
            System.Windows.Forms.ListViewItem listViewItem9 = new System.Windows.Forms.ListViewItem("Open / Unventilated");
            System.Windows.Forms.ListViewItem listViewItem10 = new System.Windows.Forms.ListViewItem("Other");
            System.Windows.Forms.ListViewItem listViewItem11 = new System.Windows.Forms.ListViewItem("6 Months");
            System.Windows.Forms.ListViewItem listViewItem12 = new System.Windows.Forms.ListViewItem("12 Months");
            System.Windows.Forms.ListViewItem listViewItem13 = new System.Windows.Forms.ListViewItem("18 Months");
            System.Windows.Forms.ListViewItem listViewItem14 = new System.Windows.Forms.ListViewItem("24 Months");
            System.Windows.Forms.ListViewItem listViewItem15 = new System.Windows.Forms.ListViewItem("30 Months");
            System.Windows.Forms.ListViewItem listViewItem16 = new System.Windows.Forms.ListViewItem("36 Months");
            System.Windows.Forms.ListViewItem listViewItem17 = new System.Windows.Forms.ListViewItem("42 Months");
            System.Windows.Forms.ListViewItem listViewItem18 = new System.Windows.Forms.ListViewItem("48 Months");
            this.listCIE = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.listEnvironment = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.listVentilation = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.listCleaning = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.comboItem2 = new DevComponents.Editors.ComboItem();
            this.comboItem1 = new DevComponents.Editors.ComboItem();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // listCIE
            // 
            // 
            // 
            // 
            this.listCIE.Border.Class = "ListViewBorder";
            this.listCIE.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listCIE.CheckBoxes = true;
            this.listCIE.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.listCIE.DisabledBackColor = System.Drawing.Color.Empty;
            this.listCIE.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listCIE.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listCIE.FullRowSelect = true;
            this.listCIE.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            listViewItem1.StateImageIndex = 0;
            listViewItem1.Tag = "0";
            listViewItem1.ToolTipText = "Up/Down 0-10 / 90-100";
            listViewItem2.StateImageIndex = 0;
            listViewItem2.Tag = "1";
            listViewItem2.ToolTipText = "Up/Down 10-40 / 60-90";
            listViewItem3.StateImageIndex = 0;
            listViewItem3.Tag = "2";
            listViewItem3.ToolTipText = "Up/Down 40-60 / 40-60";
            listViewItem4.StateImageIndex = 0;
            listViewItem4.Tag = "3";
            listViewItem4.ToolTipText = "Up/Down 60-90 / 10-40";
            listViewItem5.StateImageIndex = 0;
            listViewItem5.Tag = "4";
            listViewItem5.ToolTipText = "Up/Down 90-100 / 0-10";
            this.listCIE.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem1,
            listViewItem2,
            listViewItem3,
            listViewItem4,
            listViewItem5});
            this.listCIE.Location = new System.Drawing.Point(3, 3);
            this.listCIE.MultiSelect = false;
            this.listCIE.Name = "listCIE";
            this.listCIE.ShowGroups = false;
            this.listCIE.Size = new System.Drawing.Size(134, 294);
            this.listCIE.TabIndex = 3;
            this.listCIE.UseCompatibleStateImageBehavior = false;
            this.listCIE.View = System.Windows.Forms.View.Details;
            this.listCIE.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.list_ItemChecked);
            this.listCIE.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.list_ItemSelectionChanged);
            this.listCIE.SelectedIndexChanged += new System.EventHandler(this.list_SelectedIndexChanged);
            this.listCIE.Resize += new System.EventHandler(this.list_Resize);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "CIE Classification";
            this.columnHeader1.Width = 400;
            // 
            // listEnvironment
            // 
            this.listEnvironment.BackColor = System.Drawing.SystemColors.Window;
            // 
            // 
            // 
            this.listEnvironment.Border.Class = "ListViewBorder";
            this.listEnvironment.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listEnvironment.CheckBoxes = true;
            this.listEnvironment.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2});
            this.listEnvironment.DisabledBackColor = System.Drawing.Color.Empty;
            this.listEnvironment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listEnvironment.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listEnvironment.FullRowSelect = true;
            this.listEnvironment.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            listViewItem6.StateImageIndex = 0;
            listViewItem6.Tag = "0";
            listViewItem7.StateImageIndex = 0;
            listViewItem7.Tag = "1";
            listViewItem8.StateImageIndex = 0;
            this.listEnvironment.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem6,
            listViewItem7,
            listViewItem8});
            this.listEnvironment.Location = new System.Drawing.Point(143, 3);
            this.listEnvironment.MultiSelect = false;
            this.listEnvironment.Name = "listEnvironment";
            this.listEnvironment.Size = new System.Drawing.Size(134, 294);
            this.listEnvironment.TabIndex = 4;
            this.listEnvironment.UseCompatibleStateImageBehavior = false;
            this.listEnvironment.View = System.Windows.Forms.View.Details;
            this.listEnvironment.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.list_ItemChecked);
            this.listEnvironment.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.list_ItemSelectionChanged);
            this.listEnvironment.Resize += new System.EventHandler(this.list_Resize);
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Environment";
            this.columnHeader2.Width = 400;
            // 
            // listVentilation
            // 
            this.listVentilation.BackColor = System.Drawing.SystemColors.Window;
            // 
            // 
            // 
            this.listVentilation.Border.Class = "ListViewBorder";
            this.listVentilation.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.listVentilation.CheckBoxes = true;
            this.listVentilation.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader3});
            this.listVentilation.DisabledBackColor = System.Drawing.Color.Empty;
            this.listVentilation.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listVentilation.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.listVentilation.FullRowSelect = true;
            this.listVentilation.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            listViewItem9.StateImageIndex = 0;
            listViewItem9.Tag = "0";
            listViewItem10.StateImageIndex = 0;
            listViewItem10.Tag = "1";
            this.listVentilation.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem9,
            listViewItem10});
            this.listVentilation.Location = new System.Drawing.Point(283, 3);
            this.listVentilation.MultiSelect = false;
            this.listVentilation.Name = "listVentilation";
            this.listVentilation.Size = new System.Drawing.Size(134, 294);
            this.listVentilation.TabIndex = 5;
            this.listVentilation.UseCompatibleStateImageBehavior = false;
            this.listVentilation.View = System.Windows.Forms.View.Details;
            this.listVentilation.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.list_ItemChecked);
            this.listVentilation.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.list_ItemSelectionChanged);
            this.listVentilation.Resize += new System.EventHandler(this.list_Resize);
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Luminaire Ventilation";
            this.columnHeader3.Width = 400;
            // 
            // listCleaning
            // 
            this.listCleaning.BackColor = System.Drawing.SystemColors.Window;
            // 
            // 
            // 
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
            listViewItem11.StateImageIndex = 0;
            listViewItem11.Tag = "1";
            listViewItem12.StateImageIndex = 0;
            listViewItem13.StateImageIndex = 0;
            listViewItem14.StateImageIndex = 0;
            listViewItem15.StateImageIndex = 0;
            listViewItem16.StateImageIndex = 0;
            listViewItem17.StateImageIndex = 0;
            listViewItem18.StateImageIndex = 0;
            this.listCleaning.Items.AddRange(new System.Windows.Forms.ListViewItem[] {
            listViewItem11,
            listViewItem12,
            listViewItem13,
            listViewItem14,
            listViewItem15,
            listViewItem16,
            listViewItem17,
            listViewItem18});
            this.listCleaning.Location = new System.Drawing.Point(423, 3);
            this.listCleaning.MultiSelect = false;
            this.listCleaning.Name = "listCleaning";
            this.listCleaning.Size = new System.Drawing.Size(137, 294);
            this.listCleaning.TabIndex = 8;
            this.listCleaning.UseCompatibleStateImageBehavior = false;
            this.listCleaning.View = System.Windows.Forms.View.Details;
            this.listCleaning.ItemChecked += new System.Windows.Forms.ItemCheckedEventHandler(this.list_ItemChecked);
            this.listCleaning.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.list_ItemSelectionChanged);
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Cleaning Cycle";
            this.columnHeader4.Width = 400;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.White;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25F));
            this.tableLayoutPanel1.Controls.Add(this.listCleaning, 3, 0);
            this.tableLayoutPanel1.Controls.Add(this.listVentilation, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.listEnvironment, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.listCIE, 0, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 1;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(563, 300);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // comboItem2
            // 
            this.comboItem2.Text = "Industrial";
            this.comboItem2.Value = "1";
            // 
            // comboItem1
            // 
            this.comboItem1.Text = "Non-Industrial";
            this.comboItem1.Value = "0";
            // 
            // DirtDepreciationNonIndustrial
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "DirtDepreciationNonIndustrial";
            this.Size = new System.Drawing.Size(563, 300);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

    }
}
