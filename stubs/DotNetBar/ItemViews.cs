// Stand-in for the DevComponents DotNetBar suite, written from its callers in this tree:
// shows items as ToolStrip items a user can see and click, and the control base that hosts them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    internal static class ItemViews
    {
        static readonly Regex Markup = new Regex("<[^>]*>");
        internal static string Plain(string s) => s == null ? "" : Markup.Replace(s, "");

        /// <summary>Adds the views of the items to a ToolStrip collection; groups are laid in line.</summary>
        internal static void Fill(ToolStripItemCollection target, IEnumerable items, bool inMenu)
        {
            foreach (BaseItem it in items)
            {
                if (it.IsGroup)
                {
                    if (!it.Visible) continue;
                    if (it.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                    Fill(target, it.SubItems, inMenu);
                    continue;
                }
                var v = GetView(it, inMenu);
                if (it.BeginGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                target.Add(v);
            }
        }

        static ToolStripItem GetView(BaseItem it, bool inMenu)
        {
            var v = it.View;
            if (v == null || !it.ViewFits(v, inMenu))
            {
                v = it.CreateView(inMenu);
                // A view left behind by a rebuild must not dispose the item's own controls
                // (a control host's finalizer would dispose the hosted control under Mono).
                GC.SuppressFinalize(v);
                Hook(it, v);
                it.View = v;
            }
            Update(it, v);
            if (v is ToolStripDropDownItem dd && !(v is ToolStripControlHost))
            {
                dd.DropDownItems.Clear();
                if (it.ShowSubItems && !(it is ColorPickerDropDown)) Fill(dd.DropDownItems, it.SubItems, true);
            }
            return v;
        }

        static void Hook(BaseItem it, ToolStripItem v)
        {
            if (v is ToolStripControlHost) return;
            if (v is ToolStripSplitButton sb) sb.ButtonClick += (s, e) => it.DoClick();
            else v.Click += (s, e) => { if (!(v is ToolStripDropDownItem d && d.HasDropDownItems)) it.DoClick(); };
            v.MouseEnter += (s, e) => it.RaiseMouseEnter();
            v.MouseLeave += (s, e) => it.RaiseMouseLeave();
            v.MouseDown += (s, e) => it.RaiseMouseDown(e);
            if (v is ToolStripDropDownItem dd)
            {
                dd.DropDownOpening += (s, e) =>
                {
                    it.RaisePopupOpen(new PopupOpenEventArgs());
                    dd.DropDownItems.Clear();
                    Fill(dd.DropDownItems, it.SubItems, true);
                    // A control hidden on its form shows in the drop-down that hosts it. Mono's Clear can leave it out
                    // of the drop-down's controls (a layout in Clear gives the host its parent back before removing it).
                    foreach (ToolStripItem x in dd.DropDownItems) if (x is ToolStripControlHost h) { dd.DropDown.Controls.Add(h.Control); h.Control.Visible = true; }
                    it.Expanded = true;
                };
                dd.DropDownClosed += (s, e) => { it.Expanded = false; it.RaisePopupClose(); };
            }
        }

        /// <summary>Copies the item's state to its view.</summary>
        internal static void Update(BaseItem it, ToolStripItem v)
        {
            v.Available = it.Visible;
            if (it.Width > 0 && v is ToolStripProgressBar) { v.AutoSize = false; v.Width = it.Width; }
            v.Enabled = it.Enabled;
            v.ToolTipText = Plain(it.Tooltip);
            if (v is ToolStripControlHost) return;
            v.Name = it.Name;
            v.Text = Plain(it.Text);
            // A text that is only the designer's name for a new item (ButtonItem32) is no text: the item shows its image or nothing.
            if (Regex.IsMatch(v.Text, "^" + it.GetType().Name + @"\d+$", RegexOptions.IgnoreCase)) v.Text = "";
            Image img = null;
            bool top = false;
            Color fore = Color.Empty;
            if (it is ButtonItem b)
            {
                img = b.Image;
                fore = b.ForeColor;
                top = b.ImagePosition == eImagePosition.Top;
                if (v is ToolStripButton tb) tb.Checked = b.Checked;
                else if (v is ToolStripMenuItem mi) mi.Checked = b.Checked;
            }
            else if (it is CheckBoxItem c)
            {
                fore = c.TextColor;
                if (v is ToolStripButton tb) tb.Checked = c.Checked;
                else if (v is ToolStripMenuItem mi) mi.Checked = c.Checked;
            }
            else if (it is LabelItem l)
            {
                img = l.Image;
                fore = l.ForeColor;
                if (l.Font != null) v.Font = l.Font;
            }
            if (!fore.IsEmpty) v.ForeColor = fore;
            else if (it is RibbonTabItem r && v is ToolStripButton rb) rb.Checked = r.Checked;
            v.Image = img;
            v.DisplayStyle = img == null ? ToolStripItemDisplayStyle.Text
                : v.Text.Length == 0 ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText;
            v.TextImageRelation = top ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            if (it.Width > 0 && (v is ToolStripLabel || v is ToolStripProgressBar)) { v.AutoSize = false; v.Width = it.Width; }
        }

        /// <summary>All items (with sub items) a host control shows.</summary>
        internal static IEnumerable<BaseItem> AllItems(Control c)
        {
            var roots = new List<SubItemsCollection>();
            if (c is ItemHostControl h) roots.Add(h.Items);
            if (c is RibbonControl r) { roots.Add(r.Items); roots.Add(r.QuickToolbarItems); }
            if (c is SuperTabControl t) roots.Add(t.Tabs);
            if (c is ButtonX x) roots.Add(x.SubItems);
            var stack = new Stack<BaseItem>();
            foreach (var col in roots) foreach (BaseItem b in col) stack.Push(b);
            while (stack.Count > 0)
            {
                var b = stack.Pop();
                yield return b;
                foreach (BaseItem s in b.SubItems) stack.Push(s);
            }
        }
    }

    /// <summary>A control that shows its Items on a ToolStrip and rebuilds it when they change.</summary>
    public class ItemHostControl : ScrollableControl, IItemHost, System.ComponentModel.ISupportInitialize
    {
        internal readonly ToolStrip Strip = new ToolStrip { GripStyle = ToolStripGripStyle.Hidden, Dock = DockStyle.Fill, CanOverflow = true };
        bool pending;

        public ItemHostControl()
        {
            Items = new SubItemsCollection(this);
            SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            Controls.Add(Strip);
            // Mono lays the overflow drop-down out again over the places the strip's layout just gave the
            // items that came back from it; one more layout puts them back.
            Strip.LayoutCompleted += (s, e) =>
            {
                if (relayout || !Strip.IsHandleCreated) return;
                relayout = true;
                Strip.BeginInvoke((MethodInvoker)(() => { if (!Strip.IsDisposed) Strip.PerformLayout(); relayout = false; }));
            };
        }
        bool relayout;

        public SubItemsCollection Items { get; }
        public string LicenseKey { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public bool AntiAlias { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
        public void RecalcLayout() => Rebuild();

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            ShortcutFilter.Register(this);
            Rebuild();
        }

        internal virtual void Rebuild()
        {
            pending = false;
            Strip.SuspendLayout();
            Strip.Items.Clear();
            ItemViews.Fill(Strip.Items, Items, false);
            Strip.ResumeLayout(true);
        }

        void IItemHost.ItemsChanged()
        {
            if (!IsHandleCreated || pending) return;
            pending = true;
            BeginInvoke((MethodInvoker)(() => { if (pending && !IsDisposed) Rebuild(); }));
        }
        void IItemHost.ItemClicked(BaseItem item)
        {
            Strip.OverflowButton.HideDropDown(); // Mono leaves it open when an item of a drop-down in it is clicked
            OnItemClick(item);
        }
        void IItemHost.PopupOpening(BaseItem item, PopupOpenEventArgs e) => OnPopupOpen(item, e);

        public event EventHandler ItemClick;
        public event PopupOpenEventHandler PopupOpen;
        protected virtual void OnItemClick(BaseItem item) => ItemClick?.Invoke(item, EventArgs.Empty);
        protected virtual void OnPopupOpen(BaseItem item, PopupOpenEventArgs e) => PopupOpen?.Invoke(item, e);
    }
}
