using DevComponents.DotNetBar;
using System.Drawing;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
	partial class ProductInfoControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProductInfoControl));
            this.labelX1 = new DevComponents.DotNetBar.LabelX();
            this.btnWeb = new DevComponents.DotNetBar.ButtonX();
            this.btnPDF = new DevComponents.DotNetBar.ButtonX();
            this.SuspendLayout();
            // 
            // labelX1
            // 
            this.labelX1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelX1.BackColor = System.Drawing.Color.Transparent;
            // 
            // 
            // 
            this.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.labelX1.Font = new System.Drawing.Font("Segoe UI", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.labelX1.Location = new System.Drawing.Point(3, -4);
            this.labelX1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.labelX1.Name = "labelX1";
            this.labelX1.Size = new System.Drawing.Size(73, 29);
            this.labelX1.TabIndex = 6;
            this.labelX1.Text = "labelX1";
            // 
            // btnWeb
            // 
            this.btnWeb.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnWeb.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnWeb.Image = ((System.Drawing.Image)(resources.GetObject("btnWeb.Image")));
            this.btnWeb.Location = new System.Drawing.Point(42, 34);
            this.btnWeb.Margin = new System.Windows.Forms.Padding(0);
            this.btnWeb.Name = "btnWeb";
            this.btnWeb.Size = new System.Drawing.Size(32, 32);
            this.btnWeb.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.btnWeb.TabIndex = 5;
            this.btnWeb.Tooltip = "Product Website";
            // 
            // btnPDF
            // 
            this.btnPDF.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnPDF.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPDF.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground;
            this.btnPDF.Image = ((System.Drawing.Image)(resources.GetObject("btnPDF.Image")));
            this.btnPDF.Location = new System.Drawing.Point(90, 0);
            this.btnPDF.Margin = new System.Windows.Forms.Padding(0);
            this.btnPDF.Name = "btnPDF";
            this.btnPDF.Size = new System.Drawing.Size(32, 32);
            this.btnPDF.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.btnPDF.TabIndex = 4;
            this.btnPDF.Tooltip = "View Spec Sheet";
            // 
            // ProductInfoControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.labelX1);
            this.Controls.Add(this.btnWeb);
            this.Controls.Add(this.btnPDF);
            this.Name = "ProductInfoControl";
            this.Size = new System.Drawing.Size(122, 78);
            this.ResumeLayout(false);

		}
		#endregion

		protected internal DevComponents.DotNetBar.LabelX labelX1;
		protected internal DevComponents.DotNetBar.ButtonX btnWeb;
		protected internal DevComponents.DotNetBar.ButtonX btnPDF;
	}
}
