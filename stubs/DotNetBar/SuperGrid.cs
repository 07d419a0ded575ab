// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// the SuperGrid (panel, columns, rows, groups, cells, editors) shown through a WinForms
// DataGridView; visual styles are stored only.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar.SuperGrid.Style;

namespace DevComponents.DotNetBar.SuperGrid
{
    public enum ColumnAutoSizeMode { NotSet, None, DisplayedCellsExceptHeader, Fill, FillToFit }
    public enum ColumnResizeMode { Default, Grow }
    public enum ColumnSortMode { Single, None }
    public enum GridLines { None, Both }
    public enum RelativeRow { None, First }
    public enum RelativeSelection { None, First }
    public enum SelectionGranularity { Row, Cell }
    public enum NullValue { DBNull, Null }
    public enum CellEditMode { Modal, NonModal, InPlace }
    public enum StretchBehavior { None, Both }
    public enum ValueChangeBehavior { None, InvalidateRender }

    /// <summary>Shows PrimaryGrid in a DataGridView: a group is a bold header row followed by its rows.</summary>
    public class SuperGridControl : Control
    {
        internal readonly DataGridView View = new DataGridView
        {
            Dock = DockStyle.Fill, AllowUserToAddRows = false, AllowUserToDeleteRows = false, RowHeadersVisible = false,
            SelectionMode = DataGridViewSelectionMode.FullRowSelect, AutoGenerateColumns = false,
        };
        readonly List<GridRow> viewRows = new List<GridRow>();
        bool pending, filling;

        public SuperGridControl()
        {
            PrimaryGrid = new GridPanel { SuperGridInternal = this };
            Controls.Add(View);
            View.CellValueChanged += (s, e) =>
            {
                var cell = CellAt(e.RowIndex, e.ColumnIndex);
                if (filling || cell == null) return;
                cell.SetValueQuiet(View.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
                CellValueChanged?.Invoke(this, new GridCellValueChangedEventArgs(PrimaryGrid, cell, cell.Value));
            };
            View.CellClick += (s, e) =>
            {
                var cell = CellAt(e.RowIndex, e.ColumnIndex);
                if (cell == null) return;
                // The button is always reported as Left here, and RowClick is raised right after
                // every CellClick. Clicks on group header rows raise neither event, because CellAt
                // finds a null entry for them in viewRows.
                CellClick?.Invoke(this, new GridCellClickEventArgs(PrimaryGrid, cell, MouseButtons.Left));
                RowClick?.Invoke(this, new GridRowClickEventArgs(PrimaryGrid, cell.GridRow, MouseButtons.Left));
            };
            View.CellDoubleClick += (s, e) =>
            {
                var cell = CellAt(e.RowIndex, e.ColumnIndex);
                if (cell != null) CellDoubleClick?.Invoke(this, new GridCellDoubleClickEventArgs(PrimaryGrid, cell, MouseButtons.Left));
            };
            View.SelectionChanged += (s, e) => { if (!filling) SelectionChanged?.Invoke(this, new GridEventArgs(PrimaryGrid)); };
        }

        public GridPanel PrimaryGrid { get; }
        public DefaultVisualStyles DefaultVisualStyles { get; } = new DefaultVisualStyles();
        public FilterColorTable FilterExprColors { get; } = new FilterColorTable();
        public bool EnableFastScrolling { get; set; }
        public bool TouchEnabled { get; set; }
        public string LicenseKey { get; set; }
        public IGridCellEditControl ActiveEditor { get; internal set; }
        /// <summary>
        /// This only forgets the editor; unlike SuperGrid, it neither ends nor cancels the edit, so
        /// the cell keeps its old value until the editor writes it back.
        /// </summary>
        public void DeactivateNonModalEditor() => ActiveEditor = null;

        public event EventHandler<GridCellClickEventArgs> CellClick;
        public event EventHandler<GridCellDoubleClickEventArgs> CellDoubleClick;
        public event EventHandler<GridCellValueChangedEventArgs> CellValueChanged;
        public event EventHandler<GridRowClickEventArgs> RowClick;
        public event EventHandler<GridEventArgs> SelectionChanged;

        /// <summary>The rows the user has selected.</summary>
        public List<GridElement> GetSelectedRows()
        {
            var list = new List<GridElement>();
            foreach (DataGridViewRow r in View.SelectedRows)
                if (r.Index < viewRows.Count && viewRows[r.Index] != null) list.Add(viewRows[r.Index]);
            return list;
        }
        internal int SelectedRowCount => GetSelectedRows().Count;
        internal void RaiseValueChanged(GridCell cell, object value) =>
            CellValueChanged?.Invoke(this, new GridCellValueChangedEventArgs(PrimaryGrid, cell, value));

        GridCell CellAt(int row, int col)
        {
            if (row < 0 || row >= viewRows.Count || viewRows[row] == null || col < 0) return null;
            var r = viewRows[row];
            return col < r.Cells.Count ? r.Cells[col] : null;
        }

        protected override void OnHandleCreated(EventArgs e) { base.OnHandleCreated(e); Rebuild(); }
        public override void Refresh() { Rebuild(); base.Refresh(); }

        internal void Changed()
        {
            if (!IsHandleCreated || pending) return;
            pending = true;
            // Every change to columns, rows or cell values rebuilds the whole DataGridView on the
            // next message-loop pass, so the user's selection is cleared. SuperGrid updates the
            // changed parts instead.
            BeginInvoke((MethodInvoker)(() => { if (pending && !IsDisposed) Rebuild(); }));
        }

        void Rebuild()
        {
            pending = false;
            filling = true;
            try
            {
                View.Rows.Clear();
                View.Columns.Clear();
                viewRows.Clear();
                foreach (var c in PrimaryGrid.Columns)
                {
                    // Only image editors get their own column type. Check box, combo box and label
                    // editors are all shown as plain text, whereas SuperGrid renders each cell
                    // with its column's editor.
                    bool image = c.EditorType == typeof(GridImageEditControl) || c.RenderType == typeof(GridImageEditControl);
                    DataGridViewColumn col = image ? new DataGridViewImageColumn { ImageLayout = DataGridViewImageCellLayout.Zoom }
                        : (DataGridViewColumn)new DataGridViewTextBoxColumn();
                    col.Name = c.Name; col.HeaderText = c.HeaderText ?? c.Name; col.Visible = c.Visible;
                    col.ReadOnly = !c.AllowEdit || image;
                    if (c.Width > 0) col.Width = c.Width;
                    View.Columns.Add(col);
                }
                if (View.Columns.Count == 0) return;
                AddRows(PrimaryGrid.Rows);
            }
            finally { filling = false; }
        }

        void AddRows(GridItemsCollection rows)
        {
            foreach (var el in rows)
            {
                if (el is GridGroup g)
                {
                    // A group becomes a read-only bold row whose text goes into the first visible
                    // text column. A collapsed group's rows are left out, and the user has no
                    // control here to expand or collapse it, unlike SuperGrid.
                    int i = View.Rows.Add();
                    foreach (DataGridViewColumn c in View.Columns)
                        if (c.Visible && !(c is DataGridViewImageColumn)) { View.Rows[i].Cells[c.Index].Value = g.Text; break; }
                    View.Rows[i].ReadOnly = true;
                    View.Rows[i].DefaultCellStyle.Font = new Font(View.Font, FontStyle.Bold);
                    viewRows.Add(null);
                    if (g.Expanded) AddRows(g.Rows);
                }
                else if (el is GridRow r)
                {
                    int i = View.Rows.Add();
                    var vr = View.Rows[i];
                    for (int c = 0; c < r.Cells.Count && c < View.Columns.Count; c++)
                    {
                        var v = r.Cells[c].Value;
                        vr.Cells[c].Value = View.Columns[c] is DataGridViewImageColumn ? v as Image : v;
                    }
                    if (r.RowHeight > 0) vr.Height = r.RowHeight;
                    viewRows.Add(r);
                    // Child rows are listed flat right after their parent row, with no indentation
                    // and no expand button, while SuperGrid nests them under the parent.
                    AddRows(r.Rows);
                }
            }
        }
    }

    public class FilterColorTable
    {
        public Color SysFunction { get; set; }
    }

    public abstract class GridElement
    {
        public object Tag { get; set; }
        public GridContainer Parent { get; internal set; }
        public GridPanel GridPanel { get { GridElement e = this; while (e != null && !(e is GridPanel)) e = e.Parent; return (GridPanel)e; } }
        public SuperGridControl SuperGrid { get { var p = GridPanel; return p?.SuperGridInternal; } }
        internal void Changed() => SuperGrid?.Changed();
    }

    public abstract class GridContainer : GridElement
    {
        protected GridContainer() { Rows = new GridItemsCollection(this); }
        public GridItemsCollection Rows { get; }
        public bool Expanded { get; set; } = true;
    }

    public class GridItemsCollection : List<GridElement>
    {
        readonly GridContainer owner;
        internal GridItemsCollection(GridContainer owner) { this.owner = owner; }
        public new void Add(GridElement e) { e.Parent = owner; base.Add(e); owner.Changed(); }
        public new void Clear() { base.Clear(); owner.Changed(); }
    }

    public class GridPanel : GridContainer
    {
        public GridPanel() { Columns = new GridColumnCollection(this); }
        internal SuperGridControl SuperGridInternal;
        public GridColumnCollection Columns { get; }
        public DefaultVisualStyles DefaultVisualStyles { get; } = new DefaultVisualStyles();
        public bool AllowEmptyCellSelection { get; set; }
        public int DefaultRowHeight { get; set; }
        public GridLines GridLines { get; set; }
        public RelativeRow InitialActiveRow { get; set; }
        public RelativeSelection InitialSelection { get; set; }
        public bool KeepRowsSorted { get; set; }
        public SelectionGranularity SelectionGranularity { get; set; }
        public bool UseAlternateRowStyle { get; set; }
        public int VirtualRowHeight { get; set; }
        public bool ShowRowHeaders { get; set; }
        public bool ShowGroupUnderline { get; set; }
        public NullValue NullValue { get; set; }
        public int SelectedRowCount => SuperGridInternal?.SelectedRowCount ?? 0;
    }

    public class GridColumnCollection : List<GridColumn>
    {
        readonly GridPanel owner;
        internal GridColumnCollection(GridPanel owner) { this.owner = owner; }
        public GridColumn this[string name] => Find(c => c.Name == name);
        public new void Add(GridColumn c) { c.Panel = owner; base.Add(c); owner.Changed(); }
    }

    public class GridColumn
    {
        public GridColumn() { }
        public GridColumn(string name) { Name = name; }
        internal GridPanel Panel;
        public string Name { get; set; }
        public string HeaderText { get; set; }
        public int Width { get; set; }
        public int MinimumWidth { get; set; }
        public bool AllowEdit { get; set; } = true;
        public bool Visible { get; set; } = true;
        public ColumnAutoSizeMode AutoSizeMode { get; set; }
        public ColumnSortMode ColumnSortMode { get; set; }
        public ColumnResizeMode ResizeMode { get; set; }
        public Type EditorType { get; set; }
        public Type RenderType { get; set; }
        public Alignment InfoImageAlignment { get; set; }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        /// <summary>An editor of EditorType made on first use.</summary>
        public IGridCellEditControl EditControl
        {
            get
            {
                if (editControl == null && EditorType != null) editControl = Activator.CreateInstance(EditorType) as IGridCellEditControl;
                return editControl;
            }
        }
        IGridCellEditControl editControl;
    }

    public class GridRow : GridContainer
    {
        public GridRow() { Cells = new GridCellCollection(this); }
        public GridRow(params object[] values) : this() { foreach (var v in values) Cells.Add(new GridCell(v)); }
        public GridCellCollection Cells { get; }
        public int RowHeight { get; set; }
        public GridCell GetCell(string name)
        {
            var cols = GridPanel?.Columns;
            if (cols == null) return null;
            int i = cols.FindIndex(c => c.Name == name);
            return i >= 0 && i < Cells.Count ? Cells[i] : null;
        }
    }

    public class GridCellCollection : List<GridCell>
    {
        readonly GridRow owner;
        internal GridCellCollection(GridRow owner) { this.owner = owner; }
        public new void Add(GridCell c) { c.GridRow = owner; base.Add(c); }
    }

    public class GridGroup : GridContainer
    {
        public string Text { get; set; }
    }

    public class GridCell
    {
        object value;
        Type editorType;
        IGridCellEditControl editControl;
        public GridCell() { }
        public GridCell(object value) { this.value = value; }
        public GridRow GridRow { get; internal set; }
        public GridPanel GridPanel => GridRow?.GridPanel;
        public bool IsValueExpression => value is string s && s.StartsWith("=");
        /// <summary>
        /// The expression text is returned unevaluated in this stub, whereas SuperGrid computes the
        /// value of a cell expression that starts with "=".
        /// </summary>
        public object GetExpValue(string expression) => expression;
        public void PaintEditorBackground(PaintEventArgs e, IGridCellEditControl editor) =>
            e.Graphics.Clear(CellStyles.Default.Background.Color1.IsEmpty ? SystemColors.Window : CellStyles.Default.Background.Color1);
        public GridColumn GridColumn { get { int i = GridRow?.Cells.IndexOf(this) ?? -1; var cols = GridRow?.GridPanel?.Columns; return cols != null && i >= 0 && i < cols.Count ? cols[i] : null; } }
        public SuperGridControl SuperGrid => GridRow?.SuperGrid;
        public object Value
        {
            get => value;
            set
            {
                var old = this.value;
                this.value = value;
                GridRow?.Changed();
                var g = SuperGrid;
                if (g != null && !Equals(old, value)) g.RaiseValueChanged(this, value);
            }
        }
        internal void SetValueQuiet(object v) => value = v;
        public bool ReadOnly { get; set; }
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public Rectangle Bounds { get; internal set; }
        public Type EditorType { get => editorType ?? GridColumn?.EditorType; set { editorType = value; editControl = null; } }
        public IGridCellEditControl EditControl
        {
            get
            {
                if (editorType == null) return GridColumn?.EditControl;
                return editControl ?? (editControl = Activator.CreateInstance(editorType) as IGridCellEditControl);
            }
        }
        /// <summary>
        /// Only the cell's own Default style is used, and only when its Font is set. Grid, column
        /// and state styles are not merged in as SuperGrid merges them; otherwise the system
        /// default font in black is used.
        /// </summary>
        public CellVisualStyle GetEffectiveStyle() => CellStyles.Default.Font != null ? CellStyles.Default
            : new CellVisualStyle { Font = SystemFonts.DefaultFont, TextColor = Color.Black };
        /// <summary>Starts editing with the cell's editor.</summary>
        public bool BeginEdit(bool selectAll, KeyEventArgs e)
        {
            var ed = EditControl;
            if (ed == null) return false;
            ed.InitializeContext(this, GetEffectiveStyle());
            var g = SuperGrid;
            if (g != null) g.ActiveEditor = ed;
            // The editor is initialised and recorded as ActiveEditor, but it is never placed over
            // the cell or shown.
            return ed.BeginEdit(selectAll);
        }
        /// <summary>Takes the editor's value into the cell.</summary>
        public void SetEditorDirty(IGridCellEditControl editor) => Value = editor.EditorValue;
    }

    public interface IGridCellEditControl
    {
        bool CanInterrupt { get; }
        CellEditMode CellEditMode { get; }
        GridCell EditorCell { get; set; }
        Bitmap EditorCellBitmap { get; set; }
        string EditorFormattedValue { get; }
        EditorPanel EditorPanel { get; set; }
        object EditorValue { get; set; }
        bool EditorValueChanged { get; set; }
        Type EditorValueType { get; }
        StretchBehavior StretchBehavior { get; set; }
        bool SuspendUpdate { get; set; }
        ValueChangeBehavior ValueChangeBehavior { get; }
        void InitializeContext(GridCell cell, CellVisualStyle style);
        Size GetProposedSize(Graphics g, GridCell cell, CellVisualStyle style, Size constraintSize);
        bool BeginEdit(bool selectAll);
        bool EndEdit();
        bool CancelEdit();
        void CellKeyDown(KeyEventArgs e);
        bool WantsInputKey(Keys key, bool gridWantsKey);
        void OnCellMouseMove(MouseEventArgs e);
        void OnCellMouseEnter(EventArgs e);
        void OnCellMouseLeave(EventArgs e);
        void OnCellMouseUp(MouseEventArgs e);
        void OnCellMouseDown(MouseEventArgs e);
        void CellRender(Graphics g);
    }

    public class EditorPanel : Control { }

    /// <summary>The cell editor part shared by the edit controls: the control takes a cell's value
    /// (EditorValue) and gives it back on EndEdit.</summary>
    internal sealed class EditorState
    {
        public GridCell Cell;
        public Bitmap Bitmap;
        public EditorPanel Panel;
        public bool Changed, Suspend;
        public StretchBehavior Stretch;
    }

    public class GridComboBoxExEditControl : Controls.ComboBoxEx, IGridCellEditControl
    {
        readonly EditorState st = new EditorState();
        public bool DisableInternalDrawing { get; set; }
        public bool CanInterrupt => true;
        public CellEditMode CellEditMode => CellEditMode.Modal;
        public GridCell EditorCell { get => st.Cell; set => st.Cell = value; }
        public Bitmap EditorCellBitmap { get => st.Bitmap; set => st.Bitmap = value; }
        public string EditorFormattedValue => Text;
        public EditorPanel EditorPanel { get => st.Panel; set => st.Panel = value; }
        public virtual object EditorValue { get => Text; set => Text = value?.ToString() ?? ""; }
        public bool EditorValueChanged { get => st.Changed; set => st.Changed = value; }
        public Type EditorValueType => typeof(string);
        public StretchBehavior StretchBehavior { get => st.Stretch; set => st.Stretch = value; }
        public bool SuspendUpdate { get => st.Suspend; set => st.Suspend = value; }
        public ValueChangeBehavior ValueChangeBehavior => ValueChangeBehavior.InvalidateRender;
        public void InitializeContext(GridCell cell, CellVisualStyle style) { st.Cell = cell; EditorValue = cell.Value; }
        public Size GetProposedSize(Graphics g, GridCell cell, CellVisualStyle style, Size constraintSize) => Size;
        public bool BeginEdit(bool selectAll) => true;
        public virtual bool EndEdit() { if (st.Cell != null) st.Cell.Value = EditorValue; return true; }
        public virtual bool CancelEdit() => true;
        public void CellKeyDown(KeyEventArgs e) => OnKeyDown(e);
        public bool WantsInputKey(Keys key, bool gridWantsKey) => !gridWantsKey;
        public void OnCellMouseMove(MouseEventArgs e) => OnMouseMove(e);
        public void OnCellMouseEnter(EventArgs e) => OnMouseEnter(e);
        public void OnCellMouseLeave(EventArgs e) => OnMouseLeave(e);
        public void OnCellMouseUp(MouseEventArgs e) => OnMouseUp(e);
        public void OnCellMouseDown(MouseEventArgs e) => OnMouseDown(e);
        /// <summary>
        /// Nothing is drawn here, while the SuperGrid editor paints itself into the cell.
        /// </summary>
        public void CellRender(Graphics g) { }
    }

    // Editor types the callers name for columns; the grid view shows their values itself.
    public class GridLabelXEditControl : LabelX { }
    /// <summary>
    /// In this stub, these classes do not implement IGridCellEditControl. The "as" casts in
    /// EditControl therefore give null for them, and BeginEdit returns false. In SuperGrid, these
    /// editors are real cell editors.
    /// </summary>
    public class GridCheckBoxXEditControl : Controls.CheckBoxX { }
    public class GridImageEditControl : PictureBox { }

    public class GridEventArgs : EventArgs
    {
        public GridEventArgs(GridPanel panel) { GridPanel = panel; }
        public GridPanel GridPanel { get; }
    }
    public class GridCellClickEventArgs : GridEventArgs
    {
        public GridCellClickEventArgs(GridPanel panel, GridCell cell, MouseButtons button) : base(panel) { GridCell = cell; Button = button; }
        public GridCell GridCell { get; }
        public MouseButtons Button { get; }
    }
    public class GridCellDoubleClickEventArgs : GridCellClickEventArgs
    {
        public GridCellDoubleClickEventArgs(GridPanel panel, GridCell cell, MouseButtons button) : base(panel, cell, button) { }
    }
    public class GridRowClickEventArgs : GridEventArgs
    {
        public GridRowClickEventArgs(GridPanel panel, GridRow row, MouseButtons button) : base(panel) { GridRow = row; Button = button; }
        public GridRow GridRow { get; }
        public MouseButtons Button { get; }
    }
    public class GridCellValueChangedEventArgs : GridEventArgs
    {
        public GridCellValueChangedEventArgs(GridPanel panel, GridCell cell, object newValue) : base(panel) { GridCell = cell; NewValue = newValue; }
        public GridCell GridCell { get; }
        public object NewValue { get; }
    }
}

namespace DevComponents.DotNetBar.SuperGrid.Style
{
    public enum Alignment { NotSet, TopLeft, TopCenter, MiddleCenter }
    public enum Tbool { NotSet, True, False }
    public enum LinePattern { NotSet, None, Solid }
    public enum BackFillType { NotSet, RadialFromCenter }

    public class Background
    {
        public Color Color1 { get; set; }
        public Color Color2 { get; set; }
        public BackFillType BackFillType { get; set; }
    }
    public class BorderColor
    {
        public Color Top { get; set; }
        public Color Bottom { get; set; }
        public Color Left { get; set; }
        public Color Right { get; set; }
    }
    public class BorderPattern
    {
        public LinePattern Top { get; set; }
        public LinePattern Bottom { get; set; }
        public LinePattern Left { get; set; }
        public LinePattern Right { get; set; }
    }
    public class Thickness
    {
        public int Top { get; set; }
        public int Bottom { get; set; }
        public int Left { get; set; }
        public int Right { get; set; }
    }
    public class Padding : Thickness
    {
        public Padding() { }
        public Padding(int left, int right, int top, int bottom) { Left = left; Right = right; Top = top; Bottom = bottom; }
    }

    public class BaseVisualStyle
    {
        public Background Background { get; set; } = new Background();
        public BorderColor BorderColor { get; set; } = new BorderColor();
        public BorderPattern BorderPattern { get; set; } = new BorderPattern();
        public Thickness BorderThickness { get; set; } = new Thickness();
        public Font Font { get; set; }
        public Color TextColor { get; set; }
    }
    public class CellVisualStyle : BaseVisualStyle
    {
        public Alignment Alignment { get; set; }
        public Tbool AllowWrap { get; set; }
        public Padding Padding { get; set; } = new Padding();
        public Padding Margin { get; set; } = new Padding();
        public Alignment ImageAlignment { get; set; }
    }
    public class ColumnHeaderRowVisualStyle : CellVisualStyle
    {
        public CellVisualStyle RowHeader { get; set; } = new CellVisualStyle();
    }
    public class GridPanelVisualStyle : CellVisualStyle
    {
        public Color HorizontalLineColor { get; set; }
    }
    public class VisualStyles<T> where T : new()
    {
        public T Default { get; set; } = new T();
        public T Selected { get; set; } = new T();
        public T ReadOnly { get; set; } = new T();
        public T Empty { get; set; } = new T();
        public T MouseOver { get; set; } = new T();
    }
    public class CellVisualStyles : VisualStyles<CellVisualStyle> { }

    public class DefaultVisualStyles
    {
        public CellVisualStyles CellStyles { get; } = new CellVisualStyles();
        public CellVisualStyles AlternateColumnCellStyles { get; } = new CellVisualStyles();
        public CellVisualStyles AlternateRowCellStyles { get; } = new CellVisualStyles();
        public CellVisualStyles ColumnHeaderStyles { get; } = new CellVisualStyles();
        public VisualStyles<ColumnHeaderRowVisualStyle> ColumnHeaderRowStyles { get; } = new VisualStyles<ColumnHeaderRowVisualStyle>();
        public CellVisualStyles GroupHeaderStyles { get; } = new CellVisualStyles();
        public CellVisualStyles HeaderStyles { get; } = new CellVisualStyles();
        public CellVisualStyles RowStyles { get; } = new CellVisualStyles();
        public GridPanelVisualStyle GridPanelStyle { get; } = new GridPanelVisualStyle();
    }
}
