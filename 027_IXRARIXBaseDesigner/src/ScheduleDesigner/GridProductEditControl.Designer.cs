namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
	partial class GridProductEditControl
	{
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GridProductEditControl));

			this.SuspendLayout();
			// 
			// btnWeb
			// 
			this.btnWeb.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left)));
			this.btnWeb.Image = ((System.Drawing.Image)(resources.GetObject("btnWeb.Image")));
			this.btnWeb.Location = new System.Drawing.Point(47, 37);
			// 
			// btnPDF
			// 
			this.btnPDF.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Left)));
			this.btnPDF.Image = ((System.Drawing.Image)(resources.GetObject("btnPDF.Image")));
			this.btnPDF.Location = new System.Drawing.Point(4, 37);
			// 
			// labelX1
			// 
			this.labelX1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
			this.labelX1.Size = new System.Drawing.Size(199, 31);
			// 
			// GridProductEditControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
			this.Name = "GridProductEditControl";
			this.Size = new System.Drawing.Size(203, 67);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
