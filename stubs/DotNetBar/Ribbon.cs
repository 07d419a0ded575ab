// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// the ribbon (tabs, panels, bars), the start button with its backstage, the ribbon form
// and the tab control used as backstage.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    /// <summary>
    /// The library's ribbon form draws its own title bar and frame around the ribbon; this stub is
    /// a plain Form with the system caption.
    /// </summary>
    public class Office2007RibbonForm : Form { }

    /// <summary>Tab buttons across the top; the selected tab's panel below them.</summary>
    public class RibbonControl : Control, IItemHost
    {
        readonly ToolStrip header = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top, CanOverflow = true };
        RibbonTabItem selected;
        bool pending;
        string titleText;

        public RibbonControl()
        {
            Items = new SubItemsCollection(this);
            QuickToolbarItems = new SubItemsCollection(this);
            Controls.Add(header);
        }

        public SubItemsCollection Items { get; }
        /// <summary>
        /// Quick access items go on the same strip as the tabs, after a separator (see Rebuild),
        /// not in a toolbar of their own above or below the ribbon as in the library.
        /// </summary>
        public SubItemsCollection QuickToolbarItems { get; }
        /// <summary>
        /// Contextual tab groups are only stored here: the collection has no host, and nothing
        /// draws the group headings that the library shows above their tabs.
        /// </summary>
        public SubItemsCollection TabGroups { get; } = new SubItemsCollection(null);
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public RibbonLocalization SystemText { get; } = new RibbonLocalization();
        public bool CaptionVisible { get; set; }
        public bool MdiSystemItemVisible { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public int TabGroupHeight { get; set; }
        public bool TabGroupsVisible { get; set; }
        public string TitleText
        {
            get => titleText;
            set { titleText = value; var f = FindForm(); if (f != null && CaptionVisible) f.Text = value; }
        }

        public RibbonTabItem SelectedRibbonTabItem
        {
            get => selected;
            set { if (value != null) Select(value); }
        }
        public event EventHandler SelectedRibbonTabChanged;
        public event EventHandler ItemClick;

        internal void Select(RibbonTabItem tab) => Select(tab, true);
        void Select(RibbonTabItem tab, bool raise)
        {
            bool changed = raise && selected != tab;
            selected = tab;
            foreach (BaseItem b in Items)
                if (b is RibbonTabItem t) { t.SetChecked(t == tab); t.Sync(); }
            ShowPanels();
            if (changed) SelectedRibbonTabChanged?.Invoke(this, EventArgs.Empty);
        }

        void ShowPanels()
        {
            foreach (BaseItem b in Items)
                if (b is RibbonTabItem t && t.Panel != null && t != selected) t.Panel.Visible = false;
            if (selected?.Panel != null)
            {
                var p = selected.Panel;
                if (p.Parent != this) Controls.Add(p);
                p.Dock = DockStyle.Fill;
                p.Visible = true;
                p.BringToFront();
            }
        }

        public void RecalcLayout() => Rebuild();

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ShortcutFilter.Register(this);
            Rebuild();
        }

        void Rebuild()
        {
            pending = false;
            header.SuspendLayout();
            header.Items.Clear();
            ItemViews.Fill(header.Items, Items, false);
            if (QuickToolbarItems.Count > 0)
            {
                header.Items.Add(new ToolStripSeparator());
                ItemViews.Fill(header.Items, QuickToolbarItems, false);
            }
            header.ResumeLayout(true);
            // Mono's ToolStrip keeps the height an auto-scaled form gave it, so it is set from the tabs.
            int h = 0;
            foreach (ToolStripItem i in header.Items) h = Math.Max(h, i.GetPreferredSize(Size.Empty).Height);
            header.AutoSize = false;
            header.Height = h + header.Padding.Vertical + 2;
            if (selected == null || !Items.Contains(selected)) SelectDefault(true);
            else ShowPanels();
        }

        /// <summary>Before the ribbon is shown, the checked (or first) tab is taken without an event.</summary>
        void SelectDefault(bool raise)
        {
            RibbonTabItem first = null, chk = null;
            foreach (BaseItem b in Items)
                if (b is RibbonTabItem t && t.Visible) { first = first ?? t; if (t.Checked) chk = chk ?? t; }
            if ((chk ?? first) != null) Select(chk ?? first, raise);
        }

        void IItemHost.ItemsChanged()
        {
            if (!IsHandleCreated && (selected == null || !Items.Contains(selected))) SelectDefault(false);
            if (!IsHandleCreated || pending) return;
            pending = true;
            BeginInvoke((MethodInvoker)(() => { if (pending && !IsDisposed) Rebuild(); }));
        }
        void IItemHost.ItemClicked(BaseItem item) => ItemClick?.Invoke(item, EventArgs.Empty);
        void IItemHost.PopupOpening(BaseItem item, PopupOpenEventArgs e) { }
    }

    public class RibbonLocalization
    {
        public string MaximizeRibbonText { get; set; }
        public string MinimizeRibbonText { get; set; }
        public string QatAddItemText { get; set; }
        public string QatCustomizeMenuLabel { get; set; }
        public string QatCustomizeText { get; set; }
        public string QatDialogAddButton { get; set; }
        public string QatDialogCancelButton { get; set; }
        public string QatDialogCaption { get; set; }
        public string QatDialogCategoriesLabel { get; set; }
        public string QatDialogOkButton { get; set; }
        public string QatDialogPlacementCheckbox { get; set; }
        public string QatDialogRemoveButton { get; set; }
        public string QatPlaceAboveRibbonText { get; set; }
        public string QatPlaceBelowRibbonText { get; set; }
        public string QatRemoveItemText { get; set; }
    }

    public class RibbonTabItem : BaseItem
    {
        bool isChecked;
        public RibbonTabItem() { }
        public RibbonPanel Panel { get; set; }
        public RibbonTabItemGroup Group { get; set; }
        public bool Checked
        {
            get => isChecked;
            set { isChecked = value; if (value && OwnerHost is RibbonControl r) r.Select(this); else Sync(); }
        }
        internal void SetChecked(bool v) => isChecked = v;
        public bool SuspendLayout { get; set; }
        public void Select() { if (OwnerHost is RibbonControl r) r.Select(this); else isChecked = true; }
        internal override void DoClick()
        {
            if (!Enabled) return;
            Select();
            base.DoClick();
        }
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripButton();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripButton;
    }

    public class RibbonTabItemGroup : BaseItem
    {
        public string GroupTitle { get; set; }
        public eRibbonTabGroupColor Color { get; set; }
        public new ElementStyle Style { get; } = new ElementStyle();
    }

    public class RibbonPanel : Panel
    {
        /// <summary>Groups in line that don't fit are narrowed from the right, each down to its overflow
        /// button, so the items they can't hold stay in reach in its drop-down.</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            int room = ClientSize.Width - Padding.Horizontal;
            foreach (Control c in Controls) if (c is RibbonBar b && b.Visible && b.Dock == DockStyle.Left) room -= b.FullWidth;
            foreach (Control c in Controls)
                if (c is RibbonBar b && b.Visible && b.Dock == DockStyle.Left)
                {
                    int w = Math.Max(Math.Min(b.FullWidth, 40), b.FullWidth + Math.Min(0, room));
                    room += b.FullWidth - w;
                    b.Width = w;
                }
            base.OnLayout(e);
        }
        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public new ElementStyle Style { get; } = new ElementStyle();
        public ElementStyle StyleMouseDown { get; } = new ElementStyle();
        public ElementStyle StyleMouseOver { get; } = new ElementStyle();
        public bool UseCustomStyle { get; set; }
    }

    /// <summary>A group of ribbon items with its title under them.</summary>
    public class RibbonBar : ItemHostControl
    {
        readonly Label title = new Label { Dock = DockStyle.Bottom, Height = 16, TextAlign = ContentAlignment.MiddleCenter };
        public RibbonBar()
        {
            Controls.Add(title);
            Strip.BringToFront();
        }
        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); title.Text = Text; }
        /// <summary>A group docked in its ribbon panel is as wide as its items or its title.</summary>
        internal override void Rebuild()
        {
            base.Rebuild();
            if (Dock == DockStyle.Left || Dock == DockStyle.Right)
                Width = FullWidth = Math.Max(Strip.GetPreferredSize(Size.Empty).Width, TextRenderer.MeasureText(title.Text, title.Font).Width + 8);
        }
        internal int FullWidth;
        /// <summary>
        /// Ignored in this stub: RibbonPanel narrows every visible left-docked bar whether or not
        /// this is set, while in the library a bar collapses to its overflow button only when this
        /// is enabled.
        /// </summary>
        public bool AutoOverflowEnabled { get; set; }
        public ElementStyle BackgroundMouseOverStyle { get; } = new ElementStyle();
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyle { get; } = new ElementStyle();
        public ElementStyle TitleStyleMouseOver { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public eOrientation LayoutOrientation { get; set; }
        public bool ResizeItemsToFit { get; set; }
        public eVerticalItemsAlignment VerticalItemAlignment { get; set; }
    }

    public class RibbonBarMergeContainer : RibbonPanel
    {
        public int MergeRibbonTabItemIndex { get; set; }
        public string MergeRibbonGroupName { get; set; }
        public string RibbonTabText { get; set; }
    }

    /// <summary>The ribbon's File button: opens and closes its backstage.</summary>
    public class Office2007StartButton : ButtonItem
    {
        SuperTabControl backstage;
        public SuperTabControl BackstageTab
        {
            get => backstage;
            set { backstage = value; if (value != null) value.BackstageOwner = this; }
        }
        public override bool Expanded
        {
            get => base.Expanded;
            set
            {
                if (backstage != null)
                {
                    backstage.Visible = value;
                    if (value) { backstage.BringToFront(); backstage.Focus(); }
                }
                base.Expanded = value;
            }
        }
        internal override void DoClick()
        {
            if (!Enabled) return;
            Expanded = !Expanded;
            OnClick(EventArgs.Empty);
            Command?.Execute(this);
        }
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripButton();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripButton;
    }

    /// <summary>Tabs on a strip (buttons may sit among them); each tab shows its panel.</summary>
    public class SuperTabControl : Control, IItemHost, ISupportInitialize
    {
        readonly ToolStrip strip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Top, CanOverflow = true };
        SuperTabItem selected;
        int selectedIndex = -1;
        eTabStripAlignment alignment = eTabStripAlignment.Top;
        bool pending;
        internal Office2007StartButton BackstageOwner;

        public SuperTabControl()
        {
            Tabs = new SubItemsCollection(this);
            Controls.Add(strip);
        }
        public SubItemsCollection Tabs { get; }
        public SuperTabControlBox ControlBox { get; } = new SuperTabControlBox();
        public ElementPadding ItemPadding { get; } = new ElementPadding();
        /// <summary>
        /// Stored only: tabs can't be dragged to a new place here, as the library allows when this
        /// is set.
        /// </summary>
        public bool ReorderTabsEnabled { get; set; }
        /// <summary>
        /// Both tab fonts are stored only; the tab buttons keep the strip's font, where the library
        /// draws its tabs with these.
        /// </summary>
        public Font SelectedTabFont { get; set; }
        public Font TabFont { get; set; }
        public int TabHorizontalSpacing { get; set; }
        public int TabVerticalSpacing { get; set; }
        public eSuperTabStyle TabStyle { get; set; }
        public eTabStripAlignment TabAlignment
        {
            get => alignment;
            set
            {
                alignment = value;
                bool side = value == eTabStripAlignment.Left || value == eTabStripAlignment.Right;
                strip.Dock = value == eTabStripAlignment.Left ? DockStyle.Left : value == eTabStripAlignment.Right ? DockStyle.Right
                    : value == eTabStripAlignment.Bottom ? DockStyle.Bottom : DockStyle.Top;
                strip.LayoutStyle = side ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.HorizontalStackWithOverflow;
            }
        }

        public SuperTabItem SelectedTab
        {
            get => selected;
            set { if (value != null) SelectedTabIndex = Tabs.IndexOf(value); }
        }
        public int SelectedTabIndex
        {
            get => selectedIndex;
            set
            {
                selectedIndex = value;
                if (value >= 0 && value < Tabs.Count && Tabs[value] is SuperTabItem t) Select(t);
            }
        }
        public event EventHandler<SuperTabStripSelectedTabChangedEventArgs> SelectedTabChanged;

        internal void Select(SuperTabItem tab)
        {
            var old = selected;
            selected = tab;
            selectedIndex = Tabs.IndexOf(tab);
            foreach (BaseItem b in Tabs)
                if (b is SuperTabItem t)
                {
                    if (t.View is ToolStripButton v) v.Checked = t == tab;
                    if (t.AttachedControl != null && t != tab) t.AttachedControl.Visible = false;
                }
            if (tab.AttachedControl != null)
            {
                tab.AttachedControl.Dock = DockStyle.Fill;
                tab.AttachedControl.Visible = true;
                tab.AttachedControl.BringToFront();
            }
            if (old != tab) SelectedTabChanged?.Invoke(this, new SuperTabStripSelectedTabChangedEventArgs(tab));
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ShortcutFilter.Register(this);
            Rebuild();
        }
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            if (keyData == Keys.Escape && BackstageOwner != null) { BackstageOwner.Expanded = false; return true; }
            return base.ProcessCmdKey(ref msg, keyData);
        }

        void Rebuild()
        {
            pending = false;
            strip.SuspendLayout();
            strip.Items.Clear();
            if (BackstageOwner != null)
            {
                var back = new ToolStripButton("< Back");
                back.Click += (s, e) => BackstageOwner.Expanded = false;
                strip.Items.Add(back);
            }
            ItemViews.Fill(strip.Items, Tabs, false);
            strip.ResumeLayout(true);
            if (selected == null && selectedIndex >= 0) SelectedTabIndex = selectedIndex;
            if (selected == null)
                foreach (BaseItem b in Tabs) if (b is SuperTabItem t && t.Visible) { Select(t); break; }
            if (selected != null) Select(selected);
        }

        void IItemHost.ItemsChanged()
        {
            if (selected == null && selectedIndex >= 0 && selectedIndex < Tabs.Count && Tabs[selectedIndex] is SuperTabItem t) Select(t);
            if (!IsHandleCreated || pending) return;
            pending = true;
            BeginInvoke((MethodInvoker)(() => { if (pending && !IsDisposed) Rebuild(); }));
        }
        void IItemHost.ItemClicked(BaseItem item)
        {
            if (item is SuperTabItem) return;
            if (BackstageOwner != null && item.AutoCollapseOnClick) BackstageOwner.Expanded = false;
        }
        void IItemHost.PopupOpening(BaseItem item, PopupOpenEventArgs e) { }
    }

    public class SuperTabControlBox : BaseItem
    {
        public BaseItem CloseBox { get; } = new BaseItem();
        public BaseItem MenuBox { get; } = new BaseItem();
    }

    public class ElementPadding
    {
        public int Left { get; set; }
        public int Right { get; set; }
        public int Top { get; set; }
        public int Bottom { get; set; }
    }

    public class SuperTabItem : BaseItem
    {
        public SuperTabControlPanel AttachedControl { get; set; }
        internal override void DoClick()
        {
            if (!Enabled) return;
            if (OwnerHost is SuperTabControl c) c.Select(this);
            base.DoClick();
        }
        internal override ToolStripItem CreateView(bool inMenu) => new ToolStripButton();
        internal override bool ViewFits(ToolStripItem v, bool inMenu) => v is ToolStripButton;
    }

    public class SuperTabControlPanel : Panel
    {
        public SuperTabItem TabItem { get; set; }
        public eStyleBackgroundImage BackgroundImagePosition { get; set; }
    }

    /// <summary>
    /// Only the newly selected tab is passed; the library's arguments also carry the tab that was
    /// selected before.
    /// </summary>
    public class SuperTabStripSelectedTabChangedEventArgs : EventArgs
    {
        public SuperTabStripSelectedTabChangedEventArgs(BaseItem newValue) { NewValue = newValue; }
        public BaseItem NewValue { get; }
    }

    public class SuperTabStripTabItemOpenEventArgs : EventArgs { }
}
