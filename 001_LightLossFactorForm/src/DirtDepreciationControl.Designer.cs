namespace LightLossFactorForm
{
    partial class DirtDepreciationControl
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
            this.chkNon = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.chkIndustrial = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.chkOutdoor = new DevComponents.DotNetBar.Controls.CheckBoxX();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.White;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 81F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Controls.Add(this.chkNon, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.chkIndustrial, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.chkOutdoor, 2, 0);
            this.tableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 2;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(732, 429);
            this.tableLayoutPanel1.TabIndex = 0;
            // 
            // chkNon
            // 
            this.chkNon.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkNon.CheckBoxImageChecked = global::LightLossFactorForm.Properties.Resources.checked_14;
            this.chkNon.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.chkNon.Checked = true;
            this.chkNon.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkNon.CheckValue = "Y";
            this.chkNon.Dock = System.Windows.Forms.DockStyle.Fill;
            this.chkNon.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkNon.Location = new System.Drawing.Point(3, 3);
            this.chkNon.Name = "chkNon";
            this.chkNon.Size = new System.Drawing.Size(104, 18);
            this.chkNon.Style = (DevComponents.DotNetBar.eDotNetBarStyle)9;
            this.chkNon.TabIndex = 1;
            this.chkNon.Text = "Non-Industrial";
            this.chkNon.CheckedChanged += new System.EventHandler(this.chkNon_CheckedChanged);
            // 
            // chkIndustrial
            // 
            this.chkIndustrial.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkIndustrial.CheckBoxImageChecked = global::LightLossFactorForm.Properties.Resources.checked_14;
            this.chkIndustrial.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.chkIndustrial.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkIndustrial.Location = new System.Drawing.Point(113, 3);
            this.chkIndustrial.Name = "chkIndustrial";
            this.chkIndustrial.Size = new System.Drawing.Size(75, 18);
            this.chkIndustrial.Style = (DevComponents.DotNetBar.eDotNetBarStyle)9;
            this.chkIndustrial.TabIndex = 0;
            this.chkIndustrial.Text = "Industrial";
            this.chkIndustrial.CheckedChanged += new System.EventHandler(this.chkIndustrial_CheckedChanged);
            // 
            // chkOutdoor
            // 
            this.chkOutdoor.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.chkOutdoor.CheckBoxImageChecked = global::LightLossFactorForm.Properties.Resources.checked_14;
            this.chkOutdoor.CheckBoxStyle = DevComponents.DotNetBar.eCheckBoxStyle.RadioButton;
            this.chkOutdoor.Font = new System.Drawing.Font("Tahoma", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.chkOutdoor.Location = new System.Drawing.Point(194, 3);
            this.chkOutdoor.Name = "chkOutdoor";
            this.chkOutdoor.Size = new System.Drawing.Size(83, 18);
            this.chkOutdoor.Style = (DevComponents.DotNetBar.eDotNetBarStyle)9;
            this.chkOutdoor.TabIndex = 2;
            this.chkOutdoor.Text = "Outdoor";
            this.chkOutdoor.CheckedChanged += new System.EventHandler(this.chkOutdoor_CheckedChanged);
            // 
            // DirtDepreciationControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "DirtDepreciationControl";
            this.Size = new System.Drawing.Size(732, 429);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private DevComponents.DotNetBar.Controls.CheckBoxX chkNon;
        private DevComponents.DotNetBar.Controls.CheckBoxX chkIndustrial;
        private DevComponents.DotNetBar.Controls.CheckBoxX chkOutdoor;
    }
}
