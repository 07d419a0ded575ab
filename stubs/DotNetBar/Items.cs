// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// items (BaseItem and kin), their collection, commands and shortcut dispatch. Items are shown
// as ToolStrip items by ItemViews (ItemViews.cs).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public interface ICommandSource
    {
        Command Command { get; set; }
        object CommandParameter { get; set; }
    }

    /// <summary>Runs its Executed handler with the item that was clicked as sender.</summary>
    public class Command : Component
    {
        public Command() { }
        public Command(IContainer container) { container?.Add(this); }
        readonly List<BaseItem> sources = new List<BaseItem>();
        string text;
        public string Name { get; set; }
        /// <summary>Setting it sets the Text of every item that uses this command.</summary>
        public string Text { get => text; set { text = value; foreach (var b in sources) b.Text = value; } }
        internal void Attach(BaseItem b) { if (!sources.Contains(b)) sources.Add(b); }
        internal void Detach(BaseItem b) => sources.Remove(b);
        public event EventHandler Executed;
        public void Execute(ICommandSource source) => Executed?.Invoke(source, EventArgs.Empty);
    }

    /// <summary>Something that shows items: told when they change or are clicked.</summary>
    internal interface IItemHost
    {
        void ItemsChanged();
        void ItemClicked(BaseItem item);
        void PopupOpening(BaseItem item, PopupOpenEventArgs e);
    }

    public class SubItemsCollection : CollectionBase
    {
        internal readonly object Owner;
        internal SubItemsCollection(object owner) { Owner = owner; }
        public BaseItem this[int index] { get => (BaseItem)List[index]; set => List[index] = value; }
        public BaseItem this[string name]
        {
            get { foreach (BaseItem b in InnerList) if (b.Name == name) return b; return null; }
        }
        public int Add(BaseItem item) => List.Add(item);
        public void AddRange(BaseItem[] items) { foreach (var i in items) List.Add(i); }
        public void Insert(int index, BaseItem item) => List.Insert(index, item);
        public void Remove(BaseItem item) => List.Remove(item);
        public bool Contains(BaseItem item) => List.Contains(item);
        public int IndexOf(BaseItem item) => List.IndexOf(item);
        public void Sort()
        {
            InnerList.Sort(Comparer<object>.Create((a, b) => string.Compare(((BaseItem)a).Text, ((BaseItem)b).Text, StringComparison.CurrentCulture)));
            Changed();
        }
        protected override void OnInsertComplete(int index, object value) { Adopt((BaseItem)value); Changed(); }
        protected override void OnSetComplete(int index, object oldValue, object newValue) { Adopt((BaseItem)newValue); Changed(); }
        protected override void OnRemoveComplete(int index, object value) { ((BaseItem)value).Release(this); Changed(); }
        protected override void OnClear() { foreach (BaseItem b in InnerList) b.Release(this); }
        protected override void OnClearComplete() => Changed();
        void Adopt(BaseItem b)
        {
            b.Parent = Owner as BaseItem;
            b.OwnerHost = Owner as IItemHost;
        }
        internal void Changed()
        {
            if (Owner is BaseItem p) p.NotifyChanged();
            else (Owner as IItemHost)?.ItemsChanged();
        }
    }

    public class BaseItem : Component, ICommandSource
    {
        string text, tooltip;
        bool visible = true, enabled = true, expanded;
        internal ToolStripItem View;
        internal IItemHost OwnerHost;

        public BaseItem() { SubItems = new SubItemsCollection(this); }
        public BaseItem(string name, string text) : this() { Name = name; this.text = text; }

        public string Name { get; set; }
        public string GlobalName { get; set; }
        public object Tag { get; set; }
        public virtual string Text { get => text ?? ""; set { text = value; Sync(); } }
        public string Tooltip { get => tooltip; set { tooltip = value; Sync(); } }
        public bool Visible { get => visible; set { if (visible == value) return; visible = value; Sync(); if (IsGroup) NotifyChanged(); } }
        public bool Enabled { get => enabled; set { enabled = value; Sync(); } }
        public string Description { get; set; }
        public string Category { get; set; }
        /// <summary>
        /// Stored only; no key tips appear when Alt is pressed, as they do in the library.
        /// </summary>
        public string KeyTips { get; set; }
        public bool BeginGroup { get; set; }
        public bool Stretch { get; set; }
        public bool CanCustomize { get; set; }
        public bool GlobalItem { get; set; }
        public bool ShowSubItems { get; set; } = true;
        public bool AutoCollapseOnClick { get; set; } = true;
        /// <summary>
        /// Stored only; every item takes its place in strip order, so Far does not push an item to
        /// the far end as the library does.
        /// </summary>
        public eItemAlignment ItemAlignment { get; set; }
        public eDotNetBarStyle Style { get; set; }
        Command command;
        public Command Command { get => command; set { command?.Detach(this); command = value; command?.Attach(this); } }
        public object CommandParameter { get; set; }
        public SubItemsCollection SubItems { get; }
        public BaseItem Parent { get; internal set; }
        public int Width { get; set; }
        public int Height { get; set; }

        public virtual bool Expanded
        {
            get => expanded;
            set { if (expanded == value) return; expanded = value; OnExpandChange(EventArgs.Empty); }
        }

        public event EventHandler Click;
        public event EventHandler ExpandChange;
        public event EventHandler MouseEnter;
        public event EventHandler MouseLeave;
        public event MouseEventHandler MouseDown;

        protected virtual void OnClick(EventArgs e) => Click?.Invoke(this, e);
        protected virtual void OnExpandChange(EventArgs e) => ExpandChange?.Invoke(this, e);

        /// <summary>A new item of the same type with the same properties, handlers and sub items.</summary>
        public BaseItem Clone()
        {
            var c = (BaseItem)Activator.CreateInstance(GetType());
            const System.Reflection.BindingFlags all = System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public
                | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.DeclaredOnly;
            for (var t = GetType(); t != typeof(Component); t = t.BaseType)
                foreach (var f in t.GetFields(all))
                    if (typeof(Delegate).IsAssignableFrom(f.FieldType)) f.SetValue(c, f.GetValue(this));
            foreach (var p in GetType().GetProperties(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public))
                if (p.CanRead && p.GetSetMethod() != null && p.GetIndexParameters().Length == 0)
                    try { p.SetValue(c, p.GetValue(this)); } catch (Exception) { }
            foreach (BaseItem s in SubItems) c.SubItems.Add(s.Clone());
            return c;
        }

        public void Refresh() => Sync();
        public void Focus() => View?.Select();

        internal virtual bool IsGroup => false;
        public override string ToString() => Text;

        internal IItemHost Host
        {
            get { BaseItem b = this; while (b.Parent != null) b = b.Parent; return b.OwnerHost; }
        }
        internal void Release(SubItemsCollection from)
        {
            if (from.Owner == Parent) Parent = null;
            if (from.Owner == OwnerHost) OwnerHost = null;
        }
        internal void NotifyChanged() => Host?.ItemsChanged();
        internal void Sync() { if (View != null) ItemViews.Update(this, View); }

        internal void RaiseMouseEnter() => MouseEnter?.Invoke(this, EventArgs.Empty);
        internal void RaiseMouseLeave() => MouseLeave?.Invoke(this, EventArgs.Empty);
        internal void RaiseMouseDown(MouseEventArgs e) => MouseDown?.Invoke(this, e);

        /// <summary>What a user's click does: check, Click, the command, the host's ItemClick.</summary>
        internal virtual void DoClick()
        {
            if (!Enabled) return;
            OnClick(EventArgs.Empty);
            Command?.Execute(this);
            Host?.ItemClicked(this);
        }

        internal virtual void RaisePopupOpen(PopupOpenEventArgs e) => Host?.PopupOpening(this, e);
        internal virtual void RaisePopupClose() { }

        internal virtual ToolStripItem CreateView(bool inMenu)
        {
            bool subs = ShowSubItems && SubItems.Count > 0;
            if (inMenu) return new ToolStripMenuItem();
            return subs ? new ToolStripDropDownButton() : (ToolStripItem)new ToolStripButton();
        }
        internal virtual bool ViewFits(ToolStripItem v, bool inMenu)
        {
            bool subs = ShowSubItems && SubItems.Count > 0;
            if (inMenu) return v is ToolStripMenuItem;
            return subs ? v is ToolStripDropDownButton : v is ToolStripButton;
        }
    }

    public class ImageItem : BaseItem
    {
        public ImageItem() { }
        public ImageItem(string name, string text) : base(name, text) { }
    }

    public class PopupItem : ImageItem
    {
        public PopupItem() { }
        public PopupItem(string name, string text) : base(name, text) { }
        public ePopupSide PopupSide { get; set; }
        public ePopupType PopupType { get; set; }
        public int PopupWidth { get; set; }
        public bool AutoExpandOnClick { get; set; }
        public event PopupOpenEventHandler PopupOpen;
        public event EventHandler PopupClose;

        ContextMenuStrip menu;
        bool opening;

        /// <summary>Shows the sub items as a menu at a screen point.</summary>
        public void PopupMenu(Point screen)
        {
            var e = new PopupOpenEventArgs();
            RaisePopupOpen(e);
            if (e.Cancel) return;
            if (menu != null) { menu.Items.Clear(); menu.Dispose(); }
            menu = new ContextMenuStrip();
            ItemViews.Fill(menu.Items, SubItems, true);
            menu.Closed += (s, a) => { Expanded = false; RaisePopupClose(); };
            Expanded = true;
            menu.Show(screen);
        }
        internal override void RaisePopupOpen(PopupOpenEventArgs e)
        {
            opening = true;
            PopupOpen?.Invoke(this, e);
            base.RaisePopupOpen(e);
        }
        internal override void RaisePopupClose() => PopupClose?.Invoke(this, EventArgs.Empty);
        public override bool Expanded
        {
            get => base.Expanded;
            set
            {
                if (!value && menu != null && menu.Visible) menu.Close();
                if (!value && View is ToolStripDropDownItem d && d.DropDown.Visible) d.HideDropDown();
                // Set from code (not by its opening popup), it drops the view's items down as a click does.
                bool show = value && !base.Expanded && !opening && View is ToolStripDropDownItem;
                opening = false;
                base.Expanded = value;
                if (show) ((ToolStripDropDownItem)View).ShowDropDown();
            }
        }
    }

    public class ButtonItem : PopupItem
    {
        Image image;
        bool isChecked;
        public ButtonItem() { }
        public ButtonItem(string name) : base(name, "") { }
        public ButtonItem(string name, string text) : base(name, text) { }

        public Image Image { get => image; set { image = value; Sync(); } }
        public virtual bool Checked { get => isChecked; set { if (isChecked == value) return; isChecked = value; Sync(); OnCheckedChanged(); } }
        /// <summary>
        /// HoverImage and DisabledImage are stored only; the view shows Image in every state, where
        /// the library shows HoverImage while the mouse is over the button and DisabledImage while
        /// it is disabled.
        /// </summary>
        public Image HoverImage { get; set; }
        public Image DisabledImage { get; set; }
        /// <summary>
        /// Stored only; no image list is consulted, so a button given only an ImageIndex shows no
        /// image in this stub, where the library takes the image from its container's image list.
        /// </summary>
        public int ImageIndex { get; set; } = -1;
        public Size ImageFixedSize { get; set; }
        public int ImagePaddingHorizontal { get; set; }
        public int ImagePaddingVertical { get; set; }
        public eImagePosition ImagePosition { get; set; }
        public eButtonStyle ButtonStyle { get; set; }
        public eButtonColor ColorTable { get; set; }
        public eHotTrackingStyle HotTrackingStyle { get; set; }
        public eOrientation Orientation { get; set; }
        public bool AutoCheckOnClick { get; set; }
        public string OptionGroup { get; set; }
        public bool SplitButton { get; set; }
        /// <summary>
        /// Stored only; the text is never drawn bold here, where the library draws it bold.
        /// </summary>
        public bool FontBold { get; set; }
        public Color ForeColor { get; set; }
        public int SubItemsExpandWidth { get; set; }
        public Size FixedSize { get; set; }
        /// <summary>Draws attention to the button; only its look, so nothing happens here.</summary>
        public void Pulse(int pulseBeatCount) { }
        /// <summary>
        /// NotificationMarkOffset, NotificationMarkText, Symbol and SymbolSize are stored only; no
        /// mark or symbol is drawn on the view, where the library draws them on the button.
        /// </summary>
        public Point NotificationMarkOffset { get; set; }
        public string NotificationMarkText { get; set; }
        public string Symbol { get; set; }
        public float SymbolSize { get; set; }
        public List<eShortcut> Shortcuts { get; } = new List<eShortcut>();
        public event EventHandler CheckedChanged;
        protected virtual void OnCheckedChanged() => CheckedChanged?.Invoke(this, EventArgs.Empty);

        internal override void DoClick()
        {
            if (!Enabled) return;
            if (AutoCheckOnClick)
            {
                if (string.IsNullOrEmpty(OptionGroup)) Checked = !Checked;
                else
                {
                    var siblings = Parent != null ? Parent.SubItems : null;
                    if (siblings != null)
                        foreach (BaseItem b in siblings)
                            if (b != this && b is ButtonItem o && o.OptionGroup == OptionGroup) o.Checked = false;
                    Checked = true;
                }
            }
            base.DoClick();
        }
        /// <summary>With sub items: a split button (its face clicks, its arrow drops down) unless
        /// a click should only drop the items down.</summary>
        bool Split => (SplitButton || !AutoExpandOnClick) && ShowSubItems && SubItems.Count > 0;
        internal override ToolStripItem CreateView(bool inMenu)
        {
            if (!inMenu && Split) return new ToolStripSplitButton();
            return base.CreateView(inMenu);
        }
        internal override bool ViewFits(ToolStripItem v, bool inMenu)
        {
            if (!inMenu && Split) return v is ToolStripSplitButton;
            return base.ViewFits(v, inMenu) && !(v is ToolStripSplitButton);
        }
    }

    public class LabelItem : BaseItem
    {
        Image image;
        public LabelItem() { }
        public LabelItem(string name, string text) : base(name, text) { }
        public Image Image { get => image; set { image = value; Sync(); } }
        public eImagePosition ImagePosition { get; set; }
        public int ImagePaddingHorizontal { get; set; }
        public eButtonStyle ButtonStyle { get; set; }
        /// <summary>
        /// BackColor, the border, padding, alignment and word-wrap settings, and ImagePosition are
        /// stored only; the view takes just the text, Image, ForeColor and Font, where the library
        /// paints the label with all of them.
        /// </summary>
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Color SingleLineColor { get; set; }
        public eBorderSide BorderSide { get; set; }
        public eBorderType BorderType { get; set; }
        public Font Font { get; set; }
        public bool FontBold { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public StringAlignment TextAlignment { get; set; }
        public StringAlignment TextLineAlignment { get; set; }
        public bool WordWrap { get; set; }
        public bool MouseDownCapture { get; set; }
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripLabel();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripLabel;
    }

    public class CheckBoxItem : BaseItem
    {
        bool isChecked;
        public CheckBoxItem() { }
        public CheckBoxItem(string name, string text) : base(name, text) { }
        public bool Checked { get => isChecked; set { if (isChecked == value) return; isChecked = value; Sync(); CheckedChanged?.Invoke(this, new CheckBoxChangeEventArgs()); } }
        /// <summary>
        /// Only changes what a click does (a radio style only checks, never unchecks); the view is
        /// a checkable button or menu item, where the library draws a check box or radio glyph
        /// beside the text. CheckBoxImageChecked and CheckBoxImageUnChecked are stored only.
        /// </summary>
        public eCheckBoxStyle CheckBoxStyle { get; set; }
        public Color TextColor { get; set; }
        public Image CheckBoxImageChecked { get; set; }
        public Image CheckBoxImageUnChecked { get; set; }
        public event CheckBoxChangeEventHandler CheckedChanged;
        internal override void DoClick()
        {
            if (!Enabled) return;
            if (CheckBoxStyle == eCheckBoxStyle.RadioButton) Checked = true; else Checked = !Checked;
            base.DoClick();
        }
        internal override ToolStripItem CreateView(bool inMenu) => inMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => inMenu ? v is ToolStripMenuItem : v is ToolStripButton;
    }

    public class CheckBoxChangeEventArgs : EventArgs { }
    public delegate void CheckBoxChangeEventHandler(object sender, CheckBoxChangeEventArgs e);

    public class ComboBoxItem : BaseItem
    {
        readonly Controls.ComboBoxEx combo = new Controls.ComboBoxEx();
        ToolStripControlHost host;
        public ComboBoxItem() { Wire(); }
        public ComboBoxItem(string name) : base(name, "") { Wire(); }
        public ComboBoxItem(string name, string text) : base(name, text) { Wire(); }
        void Wire()
        {
            combo.Width = 100;
            combo.SelectedIndexChanged += (s, e) => { SelectedIndexChanged?.Invoke(this, e); Command?.Execute(this); };
            combo.TextChanged += (s, e) => ComboBoxTextChanged?.Invoke(this, e);
            combo.LostFocus += (s, e) => LostFocus?.Invoke(this, e);
        }
        public Controls.ComboBoxEx ComboBoxEx => combo;
        public ComboBox.ObjectCollection Items => combo.Items;
        public int SelectedIndex { get => combo.SelectedIndex; set => combo.SelectedIndex = value; }
        public object SelectedItem { get => combo.SelectedItem; set => combo.SelectedItem = value; }
        public override string Text { get => combo.Text; set => combo.Text = value; }
        public string Caption { get; set; }
        public bool AlwaysShowCaption { get; set; }
        public int ComboWidth { get => combo.Width; set => combo.Width = value; }
        public int DropDownHeight { get => combo.DropDownHeight; set => combo.DropDownHeight = Math.Max(1, value); }
        public int DropDownWidth { get => combo.DropDownWidth; set => combo.DropDownWidth = Math.Max(1, value); }
        public ComboBoxStyle DropDownStyle { get => combo.DropDownStyle; set => combo.DropDownStyle = value; }
        public int ItemHeight { get => combo.ItemHeight; set => combo.ItemHeight = Math.Max(1, value); }
        bool fontCombo;
        /// <summary>Lists the installed font families.</summary>
        public bool FontCombo
        {
            get => fontCombo;
            set
            {
                fontCombo = value;
                if (!value || combo.Items.Count > 0) return;
                using (var fonts = new System.Drawing.Text.InstalledFontCollection())
                    foreach (var f in fonts.Families) combo.Items.Add(f.Name);
            }
        }
        public bool IsStandalone { get; set; }
        public Color LabelForeColor { get; set; }
        public event EventHandler SelectedIndexChanged;
        public event EventHandler ComboBoxTextChanged;
        public event EventHandler LostFocus;
        internal override ToolStripItem CreateView(bool inMenu) => host ?? (host = new ToolStripControlHost(combo));
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v == host;
    }

    public class TextBoxItem : BaseItem
    {
        readonly TextBox box = new TextBox { Width = 100 };
        ToolStripControlHost host;
        public TextBoxItem() { Wire(); }
        public TextBoxItem(string name, string text) : base(name, text) { Wire(); }
        void Wire() => box.LostFocus += (s, e) => LostFocus?.Invoke(this, e);
        public TextBox TextBox => box;
        public override string Text { get => box.Text; set => box.Text = value; }
        public event EventHandler LostFocus;
        internal override ToolStripItem CreateView(bool inMenu) => host ?? (host = new ToolStripControlHost(box));
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v == host;
    }

    /// <summary>A group of items; shown in line with its neighbours.</summary>
    public class ItemContainer : ImageItem
    {
        /// <summary>
        /// Stored only, like the size, alignment and style settings below; the container's items
        /// always show in line in the surrounding strip, so a vertical container's items are not
        /// stacked as the library stacks them.
        /// </summary>
        public eOrientation LayoutOrientation { get; set; }
        public int ItemSpacing { get; set; }
        public Size MinimumSize { get; set; }
        public Size Size { get; set; }
        public bool ResizeItemsToFit { get; set; }
        public bool TitleVisible { get; set; }
        public eVerticalItemsAlignment VerticalItemAlignment { get; set; }
        public eHorizontalItemsAlignment HorizontalItemAlignment { get; set; }
        public bool MultiLine { get; set; }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleMouseOverStyle { get; } = new ElementStyle();
        internal override bool IsGroup => true;
    }

    /// <summary>An item container whose items are docked to its sides; shown in line.</summary>
    public class ItemDockContainer : ItemContainer
    {
        readonly Dictionary<BaseItem, eItemDock> docks = new Dictionary<BaseItem, eItemDock>();
        /// <summary>
        /// The dock is stored only and nothing reads it, so items are not placed against the
        /// container's sides as the library places them; LastChildFill is likewise ignored.
        /// </summary>
        public void SetDock(BaseItem item, eItemDock dock) => docks[item] = dock;
        public bool LastChildFill { get; set; }
    }

    public class Separator : BaseItem
    {
        public eDesignMarkerOrientation SeparatorOrientation { get; set; }
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripSeparator();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripSeparator;
    }

    public class GalleryContainer : ItemContainer
    {
        /// <summary>
        /// The gallery shows its items in line like any container, with no scrolling gallery or
        /// popup as in the library; AutoExpand, EnableGalleryPopup and the size settings are stored
        /// only, and PopupGalleryItems belongs to no item or host, so adding to it changes nothing
        /// that is shown.
        /// </summary>
        public bool AutoExpand { get; set; }
        public Size DefaultSize { get; set; }
        public bool EnableGalleryPopup { get; set; }
        public bool PopupUsesStandardScrollbars { get; set; }
        public bool StretchGallery { get; set; }
        public SubItemsCollection PopupGalleryItems { get; } = new SubItemsCollection(null);
    }

    public class ControlContainerItem : ImageItem
    {
        Control control;
        ToolStripControlHost host;
        public ControlContainerItem() { }
        public ControlContainerItem(string name, string text) : base(name, text) { }
        public Control Control { get => control; set { control = value; host = null; NotifyChanged(); } }
        public bool AllowItemResize { get; set; }
        public eMenuVisibility MenuVisibility { get; set; }
        internal override ToolStripItem CreateView(bool inMenu)
        {
            if (control == null) return new ToolStripLabel();
            return host ?? (host = new Host(control));
        }
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => control == null ? v is ToolStripLabel : v == host;
        /// <summary>Shows the control at its own size; Mono's host takes the control's preferred size, which
        /// for a control that draws itself (no child controls) is next to nothing.</summary>
        sealed class Host : ToolStripControlHost
        {
            public Host(Control c) : base(c) { }
            public override Size GetPreferredSize(Size constrainingSize) => Control.Size;
        }
    }

    public class ProgressBarItem : ImageItem
    {
        int value, maximum = 100;
        public int Step { get; set; } = 1;
        public void PerformStep() => Value = Math.Min(maximum, value + Step);
        public int Value { get => value; set { this.value = value; if (View is ToolStripProgressBar p) p.Value = Math.Max(p.Minimum, Math.Min(p.Maximum, value)); } }
        public int Maximum { get => maximum; set { maximum = value; if (View is ToolStripProgressBar p) p.Maximum = value; } }
        public int ChunkGradientAngle { get; set; }
        public bool RecentlyUsed { get; set; }
        public eMenuVisibility MenuVisibility { get; set; }
        public ElementStyle BackStyle { get; } = new ElementStyle();
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripProgressBar { Maximum = maximum, Value = Math.Max(0, Math.Min(maximum, value)) };
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripProgressBar;
    }

    /// <summary>A button that opens a colour dialog; choosing a colour raises SelectedColorChanged
    /// and runs its command.</summary>
    public class ColorPickerDropDown : ButtonItem
    {
        Color selected = Color.Empty;
        public Color SelectedColor { get => selected; set { if (selected == value) return; selected = value; SelectedColorChanged?.Invoke(this, EventArgs.Empty); } }
        public Rectangle SelectedColorImageRectangle { get; set; }
        public event EventHandler SelectedColorChanged;
        public event ColorPreviewEventHandler ColorPreview;
        /// <summary>
        /// A click opens the standard colour dialog at once, where the library drops down a colour
        /// palette. ColorPreview fires once, just before SelectedColor is set, where the library
        /// raises it as the mouse moves over the palette's colours. Closing the dialog without OK
        /// raises nothing, not even Click.
        /// </summary>
        internal override void DoClick()
        {
            if (!Enabled) return;
            using (var d = new ColorDialog { Color = selected.IsEmpty ? Color.Black : selected })
            {
                if (d.ShowDialog() != DialogResult.OK) return;
                ColorPreview?.Invoke(this, new ColorPreviewEventArgs(d.Color));
                SelectedColor = d.Color;
            }
            OnClick(EventArgs.Empty);
            Command?.Execute(this);
            Host?.ItemClicked(this);
        }
        internal override ToolStripItem CreateView(bool inMenu) => inMenu ? new ToolStripMenuItem() : (ToolStripItem)new ToolStripButton();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => inMenu ? v is ToolStripMenuItem : v is ToolStripButton;
    }

    public class ColorPreviewEventArgs : EventArgs
    {
        public ColorPreviewEventArgs(Color c) { Color = c; }
        public Color Color { get; }
    }
    public delegate void ColorPreviewEventHandler(object sender, ColorPreviewEventArgs e);

    public class PopupOpenEventArgs : EventArgs
    {
        public bool Cancel { get; set; }
    }
    public delegate void PopupOpenEventHandler(object sender, PopupOpenEventArgs e);

    /// <summary>Dispatches the shortcut keys of items shown in the active form.</summary>
    internal sealed class ShortcutFilter : IMessageFilter
    {
        static ShortcutFilter installed;
        static readonly List<WeakReference> hosts = new List<WeakReference>();
        internal static void Register(Control host)
        {
            lock (hosts) hosts.Add(new WeakReference(host));
            if (installed == null) { installed = new ShortcutFilter(); Application.AddMessageFilter(installed); }
        }
        public bool PreFilterMessage(ref Message m)
        {
            if (m.Msg != 0x100 && m.Msg != 0x104) return false;
            var keys = (Keys)(int)m.WParam.ToInt64() | Control.ModifierKeys;
            if ((keys & Keys.Control) == 0 && (keys & Keys.Alt) == 0 && !((keys & Keys.KeyCode) >= Keys.F1 && (keys & Keys.KeyCode) <= Keys.F24)
                && (keys & Keys.KeyCode) != Keys.Delete && (keys & Keys.KeyCode) != Keys.Insert) return false;
            var form = Control.FromChildHandle(m.HWnd)?.FindForm() ?? Form.ActiveForm;
            if (form == null) return false;
            List<Control> live = new List<Control>();
            lock (hosts)
            {
                hosts.RemoveAll(w => !w.IsAlive);
                foreach (var w in hosts) if (w.Target is Control c && !c.IsDisposed && c.FindForm() == form) live.Add(c);
            }
            foreach (var c in live)
                foreach (BaseItem it in ItemViews.AllItems(c))
                    if (it is ButtonItem b && b.Enabled && b.Shortcuts.Contains((eShortcut)keys)) { b.DoClick(); return true; }
            return false;
        }
    }
}
