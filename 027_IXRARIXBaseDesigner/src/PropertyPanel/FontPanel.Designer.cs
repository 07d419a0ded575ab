namespace IXRARIX.BaseDesigner.PropertyPanel
{
    partial class FontPanel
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FontPanel));
            this.cmbFamily = new DevComponents.DotNetBar.Controls.ComboBoxEx();
            this.btnBold = new DevComponents.DotNetBar.ButtonX();
            this.btnItalic = new DevComponents.DotNetBar.ButtonX();
            this.txtSize = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.SuspendLayout();
            // 
            // cmbFamily
            // 
            this.cmbFamily.DisplayMember = "Text";
            this.cmbFamily.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cmbFamily.FormattingEnabled = true;
            this.cmbFamily.ItemHeight = 17;
            this.cmbFamily.Location = new System.Drawing.Point(6, 9);
            this.cmbFamily.Name = "cmbFamily";
            this.cmbFamily.Size = new System.Drawing.Size(141, 23);
            this.cmbFamily.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.cmbFamily.TabIndex = 2;
            // 
            // btnBold
            // 
            this.btnBold.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnBold.AutoCheckOnClick = true;
            this.btnBold.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnBold.Image = ((System.Drawing.Image)(resources.GetObject("btnBold.Image")));
            this.btnBold.Location = new System.Drawing.Point(222, 9);
            this.btnBold.Name = "btnBold";
            this.btnBold.Size = new System.Drawing.Size(38, 23);
            this.btnBold.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnBold.TabIndex = 6;
            this.btnBold.Click += new System.EventHandler(this.btnBold_Click);
            // 
            // btnItalic
            // 
            this.btnItalic.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnItalic.AutoCheckOnClick = true;
            this.btnItalic.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnItalic.Image = ((System.Drawing.Image)(resources.GetObject("btnItalic.Image")));
            this.btnItalic.Location = new System.Drawing.Point(266, 9);
            this.btnItalic.Name = "btnItalic";
            this.btnItalic.Size = new System.Drawing.Size(38, 23);
            this.btnItalic.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnItalic.TabIndex = 7;
            this.btnItalic.Click += new System.EventHandler(this.btnItalic_Click);
            // 
            // txtSize
            // 
            this.txtSize.BackColor = System.Drawing.Color.White;
            this.txtSize.Border.Class = "TextBoxBorder";
            this.txtSize.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtSize.DisabledBackColor = System.Drawing.Color.White;
            this.txtSize.ForeColor = System.Drawing.Color.Black;
            this.txtSize.Location = new System.Drawing.Point(153, 9);
            this.txtSize.Name = "txtSize";
            this.txtSize.PreventEnterBeep = true;
            this.txtSize.Size = new System.Drawing.Size(63, 23);
            this.txtSize.TabIndex = 8;
            // 
            // FontPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(45)))));
            this.Controls.Add(this.txtSize);
            this.Controls.Add(this.btnItalic);
            this.Controls.Add(this.btnBold);
            this.Controls.Add(this.cmbFamily);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "FontPanel";
            this.Size = new System.Drawing.Size(313, 41);
            this.ResumeLayout(false);

        }

        private DevComponents.DotNetBar.Controls.ComboBoxEx cmbFamily;
        private DevComponents.DotNetBar.ButtonX btnBold;
        private DevComponents.DotNetBar.ButtonX btnItalic;
        private DevComponents.DotNetBar.Controls.TextBoxX txtSize;
    }
}
