/*
 * Edits a product cell in a SuperGrid: it shows the product text through the inherited label, and
 * a click swaps the cell to a CustomGridComboEdit listing spec-sheet files. The product comes from
 * the row's Tag when it is a ProductCount. ProjectDataPath, the product's DataPath and its
 * SpecSheetFile together form the spec-sheet path, which decides whether the PDF button shows and
 * which file it opens. Most members use the cell without null checks, so InitializeContext or the
 * EditorCell setter must bind a cell first. Cell drawing and dropdown items both go through
 * RenderItem.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using IXRARIX.BaseDesigner.Information;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using System.Drawing;
using DevComponents.DotNetBar.Controls;
using IXRARIX.BaseDesigner.Products;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
	[ToolboxItem(false)]
	public partial class GridProductEditControl : ProductInfoControl, IGridCellEditControl
	{
		#region Private Instance Fields

		/// <summary>
		/// Null until InitializeContext or the EditorCell setter assigns it.
		/// </summary>
		private GridCell _Cell = null;
		private EditorPanel _EditorPanel = null;
		private Bitmap _EditorCellBitmap = null;
		/// <summary>
		/// The combo entries built by LaunchCombo, kept so the owner-draw handler can look up text
		/// by item index.
		/// </summary>
		private String[] dropDownItems;

		private bool _ValueChanged = false;
		private bool _SuspendUpdate;

		#endregion

		#region Public Instance Properties 

		public Color TextColor { get; set; }

		public Product Product
		{
			get
			{
				// Null when the row's Tag is missing or is not a ProductCount.
				var t = EditorCell.GridRow.Tag as ProductCount;
				if (t != null) return t.product;
				return null;
			}
		}

		public string ProjectDataPath { get; set; }

		#endregion
		#region Constructor

		/// <summary>
		/// Contructor
		/// </summary>
		public GridProductEditControl()
		{
			base.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			// Both the label and the control body open the combo editor on a single Click.
			labelX1.Click += new EventHandler(ContentDoubleClick);
			Click += new EventHandler(ContentDoubleClick);
			btnPDF.Click += new EventHandler(BtnPDFClick);
			btnWeb.Click += new EventHandler(btnWebClick);
		}


		/// <summary>
		/// The PDF button shows only when all three path parts are non-empty and the combined file
		/// exists. For example, "C:\Proj", "Lum\A" and "a.pdf" give C:\Proj\Lum\A\a.pdf. The web
		/// button is always hidden here. This runs on each mouse enter, so the file check happens
		/// on every hover.
		/// </summary>
		private void SetButtonVisibility()
		{
			if (Product != null 
				&& !String.IsNullOrEmpty(Product.DataPath) 
				&& !String.IsNullOrEmpty(ProjectDataPath) 
				&& !String.IsNullOrEmpty(Product.SpecSheetFile) 
				&& System.IO.File.Exists(System.IO.Path.Combine(ProjectDataPath, System.IO.Path.Combine(Product.DataPath, Product.SpecSheetFile))))
			{
				btnPDF.Visible = true;
			}
			else
			{
				btnPDF.Visible = false;
			}
			btnWeb.Visible = false;
		}
		#endregion

		#region Event Handlers

		/// <summary>
		/// The same existence check runs again at click time, so Process.Start only gets a path
		/// that exists at that moment.
		/// </summary>
		protected void BtnPDFClick(object sender, EventArgs e)
		{
			if (Product != null 
				&& !String.IsNullOrEmpty(Product.DataPath) 
				&& !String.IsNullOrEmpty(ProjectDataPath) 
				&& !String.IsNullOrEmpty(Product.SpecSheetFile) 
				&& System.IO.File.Exists(System.IO.Path.Combine(ProjectDataPath, System.IO.Path.Combine(Product.DataPath, Product.SpecSheetFile))))
			{

				System.Diagnostics.Process.Start(System.IO.Path.Combine(ProjectDataPath, System.IO.Path.Combine(Product.DataPath, Product.SpecSheetFile)));
			}
		}

		protected void btnWebClick(object sender, EventArgs e)
		{
			if (Product != null && !String.IsNullOrEmpty(Product.ProductPageURL))
			{
				System.Diagnostics.Process.Start(Product.ProductPageURL);
			}
		}

		/// <summary>
		/// Opens the combo only when no grid editor is active, so a click does not start a second
		/// edit while one is open.
		/// </summary>
		protected virtual void ContentDoubleClick(object sender, EventArgs e)
		{
			if (EditorCell.SuperGrid.ActiveEditor == null) this.LaunchCombo(null);
		}

		public void OpenEditor()
		{
			if (EditorCell.SuperGrid.ActiveEditor == null) this.LaunchCombo(null);
		}

		/// <summary>
		/// The editor type must be set before EditControl is read so the grid supplies a
		/// CustomGridComboEdit. Items are the main spec sheet, then linked files other than the
		/// main one, then "Select File...". For example, main "a.pdf" with linked "a.pdf" and
		/// "b.pdf" gives a.pdf, b.pdf, Select File....
		/// </summary>
		private void LaunchCombo(KeyEventArgs e)
		{
			// Build internal dropdown panel
			EditorCell.EditorType = typeof(CustomGridComboEdit);

			CustomGridComboEdit comboControl = EditorCell.EditControl as CustomGridComboEdit;
			if (comboControl != null)
			{
				comboControl.DisableInternalDrawing = true;
				comboControl.DropDownStyle = ComboBoxStyle.DropDownList;

				comboControl.Items.Clear(); // Clear any previous dropDown items

					var ItemString = new List<string>();

					if (Product!=null && !String.IsNullOrEmpty(Product.SpecSheetFile))
					{
						ItemString.Add(Product.SpecSheetFile);
					}

					//Add additional files
					if (Product != null && Product.LinkedSpecSheetFiles != null)
					{
						foreach (var item in Product.LinkedSpecSheetFiles)
						{
							if (item.Filename != Product.SpecSheetFile) ItemString.Add(item.Filename);
						}
					}

					ItemString.Add( "Select File...");

					dropDownItems = ItemString.ToArray();

					foreach (string sValue in ItemString)
					{
						comboControl.Items.Add(sValue);
					}

					comboControl.DrawItem += new DrawItemEventHandler(GridClipControlDrawItem);
				}

			// Any open non-modal editor is closed before this cell begins editing. e is null when
			// a click starts the edit.
			EditorCell.SuperGrid.DeactivateNonModalEditor();
			EditorCell.BeginEdit(true, e);
		}

		protected override void OnPaintBackground(PaintEventArgs e)
		{
			_Cell.PaintEditorBackground(e, this);
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Returns "" for null, and for DBNull when the panel's NullValue is DBNull. For expression
		/// cells the value must be a string, which is evaluated before conversion.
		/// </summary>
		public virtual string GetValue(object value)
		{
			GridPanel panel = _Cell.GridPanel;
			if (value == null || (panel.NullValue == NullValue.DBNull && value == System.DBNull.Value))
				return "";

			if (_Cell.IsValueExpression)
				value = _Cell.GetExpValue((string)value);
			return Convert.ToString(value);
		}
		
		private void SetValue(string s)
		{
			Text = s;
		}
		#endregion

		#region IGridCellEditControl Implementation
		public bool CanInterrupt
		{
			get { return true; }
		}
		
		public CellEditMode CellEditMode
		{
			get { return CellEditMode.NonModal; }
		}
		
		public GridCell EditorCell
		{
			get { return _Cell; }
			set { _Cell = value; }
		}

		public Bitmap EditorCellBitmap
		{
			get { return _EditorCellBitmap; }
			set
			{
				// The previous bitmap is disposed on replacement, so the control owns any bitmap
				// assigned to it.
				if (_EditorCellBitmap != null) _EditorCellBitmap.Dispose();
				_EditorCellBitmap = value;
			}
		}

		public virtual string EditorFormattedValue
		{
			get { return Text; }
		}
		
		public EditorPanel EditorPanel
		{
			get { return _EditorPanel; }
			set { _EditorPanel = value; }
		}
		
		public virtual object EditorValue
		{
			get { return Text; }
			set { SetValue(GetValue(value)); }
		}
		
		public virtual bool EditorValueChanged
		{
			get { return _ValueChanged; }
			// Only a change to true marks the cell dirty. Resetting to false notifies nothing.
			set
			{
				if (_ValueChanged != value)
				{
					_ValueChanged = value;
					if (value == true)
						_Cell.SetEditorDirty(this);
				}
			}
		}

		public virtual Type EditorValueType
		{
			get { return typeof(string); }
		}

		private StretchBehavior _StretchBehavior = StretchBehavior.Both;
		public virtual StretchBehavior StretchBehavior
		{
			get { return _StretchBehavior; }
			set { _StretchBehavior = value; }
		}

		public bool SuspendUpdate
		{
			get { return _SuspendUpdate; }
			set { _SuspendUpdate = value; }
		}

		public virtual ValueChangeBehavior ValueChangeBehavior
		{
			get { return ValueChangeBehavior.InvalidateRender; }
		}

		/// <summary>
		/// Setting the value goes through the Text override, which also updates the label.
		/// Read-only cells disable the control. The dirty flag is cleared last so each newly bound
		/// cell starts unchanged.
		/// </summary>
		public virtual void InitializeContext(GridCell cell, DevComponents.DotNetBar.SuperGrid.Style.CellVisualStyle style)
		{
			_Cell = cell;
			this.SetValue(this.GetValue(_Cell.Value));
			this.Enabled = !_Cell.ReadOnly;
			if (style != null)
			{
				this.Font = style.Font;
				this.ForeColor = style.TextColor;
			}
			_ValueChanged = false;
		}
		public virtual Size GetProposedSize(Graphics g, GridCell cell, DevComponents.DotNetBar.SuperGrid.Style.CellVisualStyle style, Size constraintSize)
		{
			return this.Size;
		}
		
		/// <summary>
		/// BeginEdit, EndEdit and CancelEdit all return false. Editing happens in the combo that
		/// LaunchCombo installs.
		/// </summary>
		public virtual bool BeginEdit(bool selectAll)
		{
			return false;
		}
		public virtual bool EndEdit()
		{
			return false;
		}

		public virtual bool CancelEdit()
		{
			return false;
		}

		public virtual void CellKeyDown(KeyEventArgs e)
		{
			OnKeyDown(e);
		}

		/// <summary>
		/// Takes a key only when the grid does not want it.
		/// </summary>
		public virtual bool WantsInputKey(Keys key, bool gridWantsKey)
		{
			return !gridWantsKey;
		}
		
		public virtual void OnCellMouseMove(MouseEventArgs e)
		{
			OnMouseMove(e);
		}
		public virtual void OnCellMouseEnter(EventArgs e)
		{
			OnMouseEnter(e);
			// The spec-sheet path may have changed, so button visibility is recomputed on each
			// entry.
			SetButtonVisibility();
		}
		public virtual void OnCellMouseLeave(EventArgs e)
		{
			Refresh();
		}
		public virtual void OnCellMouseUp(MouseEventArgs e)
		{
			OnMouseUp(e);
		}
		public virtual void OnCellMouseDown(MouseEventArgs e)
		{
			OnMouseDown(e);
		}
		#endregion 

		/// <summary>
		/// Text is inset 4 px from the left and the height grows by 1. Bounds (10,20,100,18) become
		/// (14,20,96,19).
		/// </summary>
		public void CellRender(Graphics g)
		{
			Rectangle r = EditorCell.Bounds;
			r.X += 4;
			r.Width -= 4;
			r.Height += 1;
			this.RenderItem(g, r, this.Text);
		}

		private void GridClipControlDrawItem(object sender, DrawItemEventArgs e)
		{
			
			if (e.Index >= 0)
			{
				e.DrawBackground();
				
				if (sender is ComboBoxEx)
				{
					// The modulo keeps the lookup inside the array. With 3 items, index 3 maps to
					// 0.
					RenderItem(e.Graphics, e.Bounds, dropDownItems[e.Index % dropDownItems.Length]);
				}
			}
		}

		/// <summary>
		/// Draws with TextColor, not the style's text color, in the cell's effective font. The
		/// caller's smoothing mode is restored afterwards.
		/// </summary>
		private void RenderItem(Graphics g, Rectangle bounds, string text)
		{
			CellVisualStyle aSTyle = EditorCell.GetEffectiveStyle();
			using (StringFormat aFormat = new StringFormat())
			{
				SmoothingMode prevMode = g.SmoothingMode;
				g.SmoothingMode = SmoothingMode.AntiAlias;
				aFormat.LineAlignment = StringAlignment.Near;
				using (Brush aBrush = new SolidBrush(TextColor))
				{
					g.DrawString(text, aSTyle.Font, aBrush, bounds, aFormat);
				}
				g.SmoothingMode = prevMode;
			}
		}
		
	}

}
