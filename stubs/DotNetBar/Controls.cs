// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// single controls, each on the nearest WinForms control; style properties are stored only.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>A button; with sub items a click drops them down as a menu.</summary>
    public class ButtonX : Button, IItemHost
    {
        ContextMenuStrip menu;
        public ButtonX() { SubItems = new SubItemsCollection(this); }
        public SubItemsCollection SubItems { get; }
        public bool AutoCheckOnClick { get; set; }
        public bool AutoExpandOnClick { get; set; }
        public bool Checked { get; set; }
        public eButtonColor ColorTable { get; set; }
        public eImagePosition ImagePosition { get; set; }
        public int PulseSpeed { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public string Symbol { get; set; }
        public Color SymbolColor { get; set; }
        public float SymbolSize { get; set; }
        public eButtonTextAlignment TextAlignment { get; set; }
        public string Tooltip { get; set; }
        public event EventHandler PopupClose;

        protected override void OnClick(EventArgs e)
        {
            if (AutoCheckOnClick) Checked = !Checked;
            base.OnClick(e);
            if (SubItems.Count > 0)
            {
                if (menu != null) { menu.Items.Clear(); menu.Dispose(); }
                menu = new ContextMenuStrip();
                ItemViews.Fill(menu.Items, SubItems, true);
                menu.Closed += (s, a) => PopupClose?.Invoke(this, EventArgs.Empty);
                menu.Show(this, new Point(0, Height));
            }
        }
        void IItemHost.ItemsChanged() { }
        void IItemHost.ItemClicked(BaseItem item) { }
        void IItemHost.PopupOpening(BaseItem item, PopupOpenEventArgs e) { }
    }

    public class LabelX : Label
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public StringAlignment TextLineAlignment { get; set; }
    }

    public class PanelEx : Panel
    {
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color DisabledBackColor { get; set; }
        public ItemStyle Style { get; } = new ItemStyle();
        public void RefreshStyleSystemColors() { }
        /// <summary>Style.BackgroundImage is drawn centred; a new Text repaints the panel.</summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Image i = Style.BackgroundImage;
            if (i != null) e.Graphics.DrawImage(i, (Width - i.Width) / 2, (Height - i.Height) / 2, i.Width, i.Height);
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); Invalidate(); }
    }

    /// <summary>A panel with a title bar; clicking the title collapses it to the title.</summary>
    public class ExpandablePanel : Panel
    {
        readonly Label title = new Label { Dock = DockStyle.Top, Height = 26, TextAlign = ContentAlignment.MiddleLeft };
        bool expanded = true;
        int fullHeight;
        public ExpandablePanel()
        {
            Controls.Add(title);
            title.Click += (s, e) => { if (ExpandOnTitleClick) Expanded = !Expanded; };
            TitlePanel = new PanelEx();
        }
        public bool Expanded
        {
            get => expanded;
            set
            {
                if (expanded == value) return;
                expanded = value;
                if (!value) { fullHeight = Height; Height = title.Height; }
                else if (fullHeight > 0) Height = fullHeight;
                if (HideControlsWhenCollapsed) foreach (Control c in Controls) if (c != title) c.Visible = value;
            }
        }
        public string TitleText { get => title.Text; set => title.Text = value; }
        public int TitleHeight { get => title.Height; set => title.Height = value; }
        /// <summary>
        /// TitlePanel is not the visible title here: the label above carries TitleText and
        /// TitleHeight, while in the suite TitlePanel is the title bar itself.
        /// </summary>
        public PanelEx TitlePanel { get; }
        public ItemStyle Style { get; } = new ItemStyle();
        public ItemStyle TitleStyle { get; } = new ItemStyle();
        public Image ButtonImageCollapse { get; set; }
        public Image ButtonImageExpand { get; set; }
        public Color CanvasColor { get; set; }
        public eDotNetBarStyle ColorScheme { get; set; }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public Color DisabledBackColor { get; set; }
        /// <summary>
        /// No expand button exists in this stub, so ExpandButtonVisible and the button images
        /// change nothing; only a title click toggles Expanded.
        /// </summary>
        public bool ExpandButtonVisible { get; set; }
        public bool ExpandOnTitleClick { get; set; }
        public bool HideControlsWhenCollapsed { get; set; }
    }

    /// <summary>A button that opens a colour dialog.</summary>
    public class ColorPickerButton : ButtonX
    {
        Color selected = Color.Empty;
        public Color SelectedColor { get => selected; set { if (selected == value) return; selected = value; SelectedColorChanged?.Invoke(this, EventArgs.Empty); } }
        public Rectangle SelectedColorImageRectangle { get; set; }
        public event EventHandler SelectedColorChanged;
        /// <summary>
        /// A click goes straight to the system colour dialog, where the suite first drops down a
        /// palette of colours.
        /// </summary>
        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            using (var d = new ColorDialog { Color = selected.IsEmpty ? Color.Black : selected })
                if (d.ShowDialog(this) == DialogResult.OK) SelectedColor = d.Color;
        }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public class TextBoxX : TextBox
    {
        public ElementStyle Border { get; } = new ElementStyle();
        /// <summary>
        /// ButtonCustom never shows a button and ButtonCustomClick is never raised; the suite shows
        /// that button inside the box when its Visible is set.
        /// </summary>
        public InputButtonSettings ButtonCustom { get; } = new InputButtonSettings();
        public Color DisabledBackColor { get; set; }
        public bool FocusHighlightEnabled { get; set; }
        public bool PreventEnterBeep { get; set; }
        /// <summary>
        /// WatermarkText is not drawn, where the suite shows it while the box is empty.
        /// </summary>
        public string WatermarkText { get; set; }
        public event EventHandler ButtonCustomClick;
    }

    public class InputButtonSettings
    {
        public Image Image { get; set; }
        public Color SymbolColor { get; set; }
        public bool Visible { get; set; }
        public eShortcut Shortcut { get; set; }
    }

    public class ComboBoxEx : ComboBox
    {
        public bool FocusCuesEnabled { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public string WatermarkText { get; set; }
        /// <summary>Owner-drawn items get their text drawn here, as the suite draws them, before DrawItem runs.</summary>
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            if (e.Index >= 0) TextRenderer.DrawText(e.Graphics, GetItemText(Items[e.Index]), e.Font, e.Bounds, e.ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.Left);
            base.OnDrawItem(e);
        }
    }

    public class CheckBoxX : CheckBox
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public Image CheckBoxImageChecked { get; set; }
        public eCheckBoxStyle CheckBoxStyle { get; set; }
        public object CheckValue { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }

    public class ListViewEx : ListView
    {
        public ElementStyle Border { get; } = new ElementStyle();
        public Color DisabledBackColor { get; set; }
    }

    /// <summary>A bar with a message, an options link and a close button.</summary>
    public class WarningBox : Panel
    {
        readonly PictureBox picture = new PictureBox { Dock = DockStyle.Left, Width = 24, SizeMode = PictureBoxSizeMode.CenterImage };
        readonly Label text = new Label { Dock = DockStyle.Fill, TextAlign = ContentAlignment.MiddleLeft };
        readonly LinkLabel options = new LinkLabel { Dock = DockStyle.Right, AutoSize = true, TextAlign = ContentAlignment.MiddleRight };
        readonly Button close = new Button { Dock = DockStyle.Right, Width = 24, Text = "x", FlatStyle = FlatStyle.Flat };
        readonly Timer timer = new Timer();
        protected override Size DefaultSize => new Size(300, 30);
        public WarningBox()
        {
            Controls.Add(text); Controls.Add(options); Controls.Add(close); Controls.Add(picture);
            options.LinkClicked += (s, e) => OptionsClick?.Invoke(this, EventArgs.Empty);
            close.Click += (s, e) => { CloseClick?.Invoke(this, EventArgs.Empty); };
            timer.Tick += (s, e) => { timer.Stop(); Hide(); };
        }
        public override string Text { get => text.Text; set => text.Text = value; }
        public Image Image { get => picture.Image; set => picture.Image = value; }
        public string OptionsText { get => options.Text; set => options.Text = value; }
        public bool OptionsButtonVisible { get => options.Visible; set => options.Visible = value; }
        public eWarningBoxColorScheme ColorScheme { get; set; }
        /// <summary>Seconds after being shown before it hides itself (0: never).</summary>
        public int AutoCloseTimeout { get; set; }
        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            timer.Stop();
            if (Visible && AutoCloseTimeout > 0) { timer.Interval = AutoCloseTimeout * 1000; timer.Start(); }
        }
        public event EventHandler CloseClick;
        public event EventHandler OptionsClick;
    }

    /// <summary>A busy indicator; here a marquee progress bar.</summary>
    public class CircularProgress : ProgressBar
    {
        public CircularProgress() { base.Style = ProgressBarStyle.Marquee; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eCircularProgressType ProgressBarType { get; set; }
        public Color ProgressColor { get; set; }
        public new eDotNetBarStyle Style { get; set; }
        /// <summary>
        /// IsRunning is stored only and the marquee animates regardless; in the suite it starts and
        /// stops the indicator.
        /// </summary>
        public bool IsRunning { get; set; }
    }

    public class ProgressBarX : ProgressBar
    {
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        /// <summary>
        /// Text is stored only and not painted even with TextVisible set, while the suite draws it
        /// over the bar.
        /// </summary>
        public override string Text { get; set; }
        public bool TextVisible { get; set; }
        /// <summary>A value outside Minimum..Maximum is kept at the nearer end.</summary>
        public new int Value { get => base.Value; set => base.Value = Math.Max(Minimum, Math.Min(Maximum, value)); }
    }

    /// <summary>An on/off switch; a click flips Value.</summary>
    public class SwitchButton : CheckBox
    {
        /// <summary>
        /// A toggle button captioned with OnText or OffText, not the suite's sliding switch.
        /// </summary>
        public SwitchButton() { Appearance = Appearance.Button; CheckedChanged += (s, e) => ValueChanged?.Invoke(this, EventArgs.Empty); }
        public bool Value { get => Checked; set => Checked = value; }
        public string OnText { get; set; }
        public string OffText { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public eDotNetBarStyle Style { get; set; }
        public event EventHandler ValueChanged;
        protected override void OnCheckedChanged(EventArgs e) { base.OnCheckedChanged(e); base.Text = Checked ? OnText : OffText; }
    }

    public class DataGridViewX : DataGridView { }
}

namespace DevComponents.Editors
{
    /// <summary>An entry of a ComboBoxEx; shows its Text.</summary>
    public class ComboItem
    {
        public ComboItem() { }
        public ComboItem(string text) { Text = text; }
        public string Text { get; set; }
        public object Value { get; set; }
        public System.Drawing.Color ForeColor { get; set; }
        public override string ToString() => Text ?? "";
    }

    /// <summary>A whole-number input with up/down buttons.</summary>
    public class IntegerInput : System.Windows.Forms.NumericUpDown
    {
        public IntegerInput() { Minimum = int.MinValue; Maximum = int.MaxValue; }
        public new int Value { get => (int)base.Value; set => base.Value = value; }
        public int MinValue { get => (int)Minimum; set => Minimum = value; }
        public int MaxValue { get => (int)Maximum; set => Maximum = value; }
        /// <summary>
        /// ShowUpDown is stored only: the NumericUpDown buttons always show, while the suite shows
        /// them only when it is true.
        /// </summary>
        public bool ShowUpDown { get; set; }
        public DevComponents.DotNetBar.ElementStyle BackgroundStyle { get; } = new DevComponents.DotNetBar.ElementStyle();
        public DevComponents.DotNetBar.Controls.InputButtonSettings ButtonFreeText { get; } = new DevComponents.DotNetBar.Controls.InputButtonSettings();
        public eHorizontalAlignment InputHorizontalAlignment { get; set; }
    }
}

namespace DevComponents.DotNetBar
{
    public class ListBoxAdv : ListBox { }
}
