// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// bars, item panels, the context menu bar and the docking manager with its dock sites.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class Bar : ItemHostControl
    {
        public Bar() { }
        public Bar(string text) { Text = text; }
        /// <summary>
        /// AutoHide is stored only and AutoHideDisplay is never raised, so the bar stays open; the
        /// suite slides an auto-hide bar out of view.
        /// </summary>
        public bool AutoHide { get; set; }
        public int AutoHideAnimationTime { get; set; }
        public bool AutoHideVisible { get; set; }
        public eBarType BarType { get; set; }
        public bool CanAutoHide { get; set; }
        public bool CanDockBottom { get; set; }
        public bool CanDockTop { get; set; }
        public bool CanHide { get; set; }
        public bool CanUndock { get; set; }
        public bool CloseSingleTab { get; set; }
        public ColorScheme ColorScheme { get; } = new ColorScheme();
        public eTabStripAlignment DockTabAlignment { get; set; }
        public eBorderType DockedBorderStyle { get; set; }
        public int DockLine { get; set; }
        public eDockSide DockSide { get; set; }
        public eGrabHandleStyle GrabHandleStyle { get; set; }
        public bool IsMaximized { get; set; }
        public int ItemSpacing { get; set; }
        public eLayoutType LayoutType { get; set; }
        public int PaddingBottom { get; set; }
        public int PaddingLeft { get; set; }
        public int PaddingRight { get; set; }
        public int PaddingTop { get; set; }
        public eRenderMode RenderMode { get; set; }
        public Rendering.BaseRenderer Renderer { get; set; }
        public bool RoundCorners { get; set; }
        public int SelectedDockTab { get; set; }
        public Color SingleLineColor { get; set; }
        public bool Stretch { get; set; }
        public event AutoHideDisplayEventHandler AutoHideDisplay;

        /// <summary>A docking bar shows the control of its first dock container item.</summary>
        internal override void Rebuild()
        {
            // Only the first dock container item with a control is shown, and SelectedDockTab is
            // ignored; the suite shows a tab for each dock container item and the selected tab's
            // control.
            foreach (BaseItem b in Items)
                if (b is DockContainerItem d && d.Control != null)
                {
                    Strip.Visible = false;
                    if (d.Control.Parent != this) { d.Control.Dock = DockStyle.Fill; Controls.Add(d.Control); }
                    d.Control.BringToFront();
                    return;
                }
            base.Rebuild();
        }
    }

    public class AutoHideDisplayEventArgs : EventArgs { }
    public delegate void AutoHideDisplayEventHandler(object sender, AutoHideDisplayEventArgs e);

    public class DockContainerItem : ImageItem
    {
        Control control;
        public DockContainerItem() { }
        public DockContainerItem(string name, string text) : base(name, text) { }
        public Control Control { get => control; set { control = value; NotifyChanged(); } }
        public Size DefaultFloatingSize { get; set; }
    }

    /// <summary>Lays its items out in rows or a column; ItemClick names the clicked item.</summary>
    public class ItemPanel : ItemHostControl
    {
        eOrientation orientation;
        public ItemPanel()
        {
            Strip.Dock = DockStyle.Top;
            Strip.AutoSize = true;
            Strip.LayoutStyle = ToolStripLayoutStyle.Flow;
        }
        public eOrientation LayoutOrientation
        {
            get => orientation;
            set
            {
                orientation = value;
                bool vertical = value == eOrientation.Vertical;
                // a column grows downwards and the panel scrolls it; rows wrap at the panel's width
                Strip.Dock = vertical ? DockStyle.None : DockStyle.Top;
                Strip.LayoutStyle = vertical ? ToolStripLayoutStyle.VerticalStackWithOverflow : ToolStripLayoutStyle.Flow;
                Strip.CanOverflow = !vertical;
            }
        }
        public ElementStyle BackgroundStyle { get; } = new ElementStyle();
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public bool EnableDragDrop { get; set; }
        public eHorizontalItemsAlignment HorizontalItemAlignment { get; set; }
        public int ItemSpacing { get; set; }
        public bool MultiLine { get; set; }
        public bool ReserveLeftSpace { get; set; }
        public bool ResizeItemsToFit { get; set; }
        public bool ShowToolTips { get; set; } = true;
        public bool FadeEffect { get; set; }
        int updating;
        public void BeginUpdate() => updating++;
        public void EndUpdate() { if (--updating <= 0) { updating = 0; if (IsHandleCreated) Rebuild(); } }
        /// <summary>The item under the mouse, or the last one clicked.</summary>
        public BaseItem FocusedItem { get; private set; }
        protected override void OnItemClick(BaseItem item) { FocusedItem = item; base.OnItemClick(item); }
        internal override void Rebuild() { if (updating == 0) base.Rebuild(); }
        public event EventHandler UserCustomize;
    }

    /// <summary>Holds popup menus (its top items); never shown itself.</summary>
    public class ContextMenuBar : ItemHostControl
    {
        public ContextMenuBar() { base.Visible = false; }
        public bool IsMaximized { get; set; }
        public bool Stretch { get; set; }
        public bool WrapItemsDock { get; set; }
        protected override void SetVisibleCore(bool value) => base.SetVisibleCore(false);
    }

    public class DocumentDockContainer { }

    public class DocumentUIManager
    {
        readonly DockSite site;
        internal DocumentUIManager(DockSite site) { this.site = site; }
        /// <summary>Puts the bar into the site and sizes the site to it.</summary>
        public void Dock(Bar bar)
        {
            bar.Dock = DockStyle.Fill;
            site.Controls.Add(bar);
            if (site.Dock == DockStyle.Left || site.Dock == DockStyle.Right) site.Width = Math.Max(site.Width, bar.Width);
            else site.Height = Math.Max(site.Height, bar.Height);
        }
    }

    /// <summary>A docking area; it takes no room until a bar is docked in it.</summary>
    public class DockSite : Control
    {
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (Controls.Count == 0)
            {
                if (Dock == DockStyle.Left || Dock == DockStyle.Right) width = 0;
                if (Dock == DockStyle.Top || Dock == DockStyle.Bottom) height = 0;
            }
            base.SetBoundsCore(x, y, width, height, specified);
        }
        public DocumentDockContainer DocumentDockContainer { get; set; }
        public DocumentUIManager GetDocumentUIManager() => new DocumentUIManager(this);
        public void RecalcLayout() => PerformLayout();
    }

    /// <summary>The manager's bars, also found by name.</summary>
    public class BarCollection : List<Bar>
    {
        public Bar this[string name] => Find(b => b.Name == name);
    }

    public class DotNetBarManager : Component
    {
        public DotNetBarManager() { }
        public DotNetBarManager(IContainer container) { container?.Add(this); }
        public bool ApplyDocumentBarStyle { get; set; }
        /// <summary>
        /// No key in AutoDispatchShortcuts is dispatched in this stub; the suite's manager routes
        /// those shortcuts to its items.
        /// </summary>
        public List<eShortcut> AutoDispatchShortcuts { get; } = new List<eShortcut>();
        public BarCollection Bars { get; } = new BarCollection();
        public DockSite BottomDockSite { get; set; }
        public DockSite LeftDockSite { get; set; }
        public DockSite RightDockSite { get; set; }
        public DockSite TopDockSite { get; set; }
        public DockSite ToolbarBottomDockSite { get; set; }
        public DockSite ToolbarLeftDockSite { get; set; }
        public DockSite ToolbarRightDockSite { get; set; }
        public DockSite ToolbarTopDockSite { get; set; }
        public bool EnableFullSizeDock { get; set; }
        public string LicenseKey { get; set; }
        public bool MdiSystemItemVisible { get; set; }
        public Form ParentForm { get; set; }
        public bool ShowResetButton { get; set; }
        public eDotNetBarStyle Style { get; set; }
    }
}
