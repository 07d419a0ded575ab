namespace IXRARIX.BaseDesigner.PropertyPanel
{
    partial class CoordProperty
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
            this.panel1 = new System.Windows.Forms.Panel();
            this.txtY = new SubValueTextBox();
            this.txtX = new SubValueTextBox();
            this.lblZ = new System.Windows.Forms.Label();
            this.txtZ = new SubValueTextBox();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.Add(this.txtY);
            this.panel1.Controls.Add(this.txtX);
            this.panel1.Location = new System.Drawing.Point(128, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(169, 33);
            this.panel1.TabIndex = 8;
            this.panel1.SizeChanged += new System.EventHandler(this.panel1_SizeChanged);
            // 
            // txtY
            // 
            this.txtY.BackColor = System.Drawing.Color.White;
            this.txtY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtY.FieldName = "Y :";
            this.txtY.FieldWidth = 20;
            this.txtY.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtY.Location = new System.Drawing.Point(84, 2);
            this.txtY.Name = "txtY";
            this.txtY.Size = new System.Drawing.Size(74, 23);
            this.txtY.TabIndex = 1;
            // 
            // txtX
            // 
            this.txtX.BackColor = System.Drawing.Color.White;
            this.txtX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtX.FieldName = "X :";
            this.txtX.FieldWidth = 20;
            this.txtX.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtX.Location = new System.Drawing.Point(4, 2);
            this.txtX.Name = "txtX";
            this.txtX.Size = new System.Drawing.Size(74, 23);
            this.txtX.TabIndex = 0;
            // 
            // lblZ
            // 
            this.lblZ.AutoSize = true;
            this.lblZ.ForeColor = System.Drawing.Color.Gray;
            this.lblZ.Location = new System.Drawing.Point(80, 36);
            this.lblZ.Name = "lblZ";
            this.lblZ.Size = new System.Drawing.Size(46, 15);
            this.lblZ.TabIndex = 12;
            this.lblZ.Text = "Height ";
            this.lblZ.TextAlign = System.Drawing.ContentAlignment.TopRight;
            this.lblZ.Visible = false;
            // 
            // txtZ
            // 
            this.txtZ.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtZ.BackColor = System.Drawing.Color.White;
            this.txtZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtZ.FieldName = "Height :";
            this.txtZ.FieldWidth = 49;
            this.txtZ.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtZ.Location = new System.Drawing.Point(128, 34);
            this.txtZ.Name = "txtZ";
            this.txtZ.Size = new System.Drawing.Size(170, 23);
            this.txtZ.TabIndex = 13;
            // 
            // CoordProperty
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.txtZ);
            this.Controls.Add(this.lblZ);
            this.Controls.Add(this.panel1);
            this.Name = "CoordProperty";
            this.Size = new System.Drawing.Size(301, 63);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.Controls.SetChildIndex(this.lblZ, 0);
            this.Controls.SetChildIndex(this.txtZ, 0);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label lblZ;
        private SubValueTextBox txtZ;
        private SubValueTextBox txtY;
        private SubValueTextBox txtX;
    }
}
