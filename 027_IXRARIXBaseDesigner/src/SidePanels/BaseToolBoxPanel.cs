/*
 * A side-panel control that shows product tools in collapsible groups, with a search box on top
 * and a results overlay beneath it. A ToolManager holds the ToolGroups. AddToolGroup creates or
 * refreshes a group, and UpdatePanelsGroups places the non-empty groups into propPanel. SetFilter
 * and SetView push filter text and view type into each group's selection control, then start a 10
 * ms one-shot timer that relays the groups out. Subclasses supply loading, saving, adding and
 * selection through virtual hooks such as LoadToolbox, SaveToolbox, AddClicked and ToolSelected.
 * Removal through the Remove Items popup or a group's ToolRemoved event ends in RemoveToolItem,
 * which marks the toolbox invalid and saves it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using DevComponents.DotNetBar;

using IXRARIX.BaseDesigner.Commands;
using IXRARIX.Project;

namespace IXRARIX.BaseDesigner.SidePanels
{
    public class BaseToolBoxPanel : UserControl
    {
        public BaseDesigner Designer { get; set; }
        /// <summary>
        /// Owns the ToolGroups that almost every method walks; it is created only by the project
        /// constructor, so it is null after the parameterless one.
        /// </summary>
        public ToolManager Tools;

        /// <summary>
        /// Products kept beside the groups; RemoveByLabel prunes this list by label along with the
        /// groups.
        /// </summary>
        public List<ToolItem> unusedProducts = new List<ToolItem>();
        public List<ToolItem> recentProducts = new List<ToolItem>();

        protected Project.Project project;
        public BaseToolboxSelector.viewTypes CurrentView;
        public Information.Product LastSelectedProduct { get; set; }
        public SearchModes SearchMode { get; set; }
        protected bool hasTools = false;
        /// <summary>
        /// Cleared by RemoveToolItem whenever a tool is removed, before SaveToolbox runs.
        /// </summary>
        protected bool isValid = true;
        /// <summary>
        /// True only while ClearSearch resets the search text; it is protected so subclasses can
        /// read it during that reset.
        /// </summary>
        protected bool isClearing = false;

        public enum SearchModes
        {
            search, filter
        }
        public enum groups
        {
            all, project, luminaires, recent
        }

        /// <summary>
        /// Remembers the last EnableTools value so ClearSearch restores propPanel's enabled state
        /// instead of forcing it on.
        /// </summary>
        bool _EnableTools = true;

        /// <summary>
        /// Builds no child controls and leaves Tools and project null, so members that touch them
        /// need the project constructor.
        /// </summary>
        public BaseToolBoxPanel()
        {
        }

        /// <summary>
        /// Builds the controls, turns on double-buffered user painting, hides the results overlay
        /// and cancel button, and wires the view buttons and the Remove Items popup.
        /// </summary>
        public BaseToolBoxPanel(Project.Project myProject)
        {
            InitializeComponent();
            this.SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer, true);
            project = myProject;
            Tools = new ToolManager(this);
            resultPanel.Visible = false;
            btnCancelSearch.Visible = false;
            btnDetails.Click += new EventHandler(btnDetails_Click);
            btnList.Click += new EventHandler(btnList_Click);
            btnLargeList.Click += new EventHandler(btnLargeList_Click);
            btnThumbs.Click += new EventHandler(btnThumbs_Click);
            // SearchBox is a public alias for the same txtSearch instance.
            SearchBox = txtSearch;
            // Opening the popup rebuilds its checklist from the current groups; closing it applies
            // whatever the user unchecked.
            btnRemove.PopupOpen += BtnRemove_PopupOpen;
            btnRemove.PopupClose += BtnRemove_PopupClose;

        }

        private void BtnRemove_PopupClose(object sender, EventArgs e)
        {
            UpdateGroupsByRemovalList();
        }
        private void BtnRemove_PopupOpen(object sender, DevComponents.DotNetBar.PopupOpenEventArgs e)
        {

            UpdateRemovalList();
        }
        public DevComponents.DotNetBar.Controls.TextBoxX SearchBox { get; set; }

        #region UI

        /// <summary>
        /// Pushes the user's colours onto the search bar, border, group titles and results overlay,
        /// then restores the search mode and view. The group title colours come from
        /// project.settings rather than the settings argument.
        /// </summary>
        public void ApplyUserSettings(ApplicationSettings settings)
        {
            this.BackColor = settings.PanelBackground;
            topPanel.BackColor = settings.PanelBackground;

            panelBorder.Style.BackColor1.Color = settings.PanelBackground;
            panelBorder.Style.BackColor2.Color = settings.PanelBackground;
            panelBorder.Style.BorderColor.Color = settings.PanelBackground;
            panelBorder.Style.ForeColor.Color = settings.FontColor;

            panelBorder.Style.BackColor1.ColorSchemePart = eColorSchemePart.Custom;
            panelBorder.Style.BackColor2.ColorSchemePart = eColorSchemePart.Custom;

            panelBorder.Style.BackColor1.Color = settings.PanelBackground;
            panelBorder.Style.BackColor2.Color = settings.PanelBackground;

            panelEx1.Style.BackColor1.ColorSchemePart = eColorSchemePart.Custom;
            panelEx1.Style.BackColor1.Color = settings.PanelBackground;
            panelEx1.Style.BackColor2.ColorSchemePart = eColorSchemePart.Custom;
            panelEx1.Style.BackColor2.Color = settings.PanelBackground;

            txtSearch.BackColor = settings.PanelBackground;
            txtSearch.ForeColor = settings.FontColor;
            txtSearch.Border.BackColor = settings.PanelBackground;
            txtSearch.Border.BackColor2 = settings.PanelBackground;
            txtSearch.Border.BorderColor = settings.PanelBackground;
            txtSearch.Border.BorderColor2 = settings.PanelBackground;
            txtSearch.BorderStyle = BorderStyle.FixedSingle;
            btnAdd.BackColor = settings.PanelBackground;
            btnSearchMode.BackColor = settings.PanelBackground;

            panelBorder.Style.BorderColor.Color = settings.BorderColor;
            panelBorder.Text = "";
            this.BackColor = settings.PanelBackground;
            propPanel.BackColor = settings.PanelBackground;
            txtSearch.BackColor = settings.PanelBackground;

            // Any exception while reading or applying the stored mode falls back to search mode.
            try
            {
                SetSearchMode((SearchModes)(settings.ProdSelection.ListViewmode));
            }
            catch (Exception)
            {
                SetSearchMode(SearchModes.search);
            }
            // Each SetView call pushes the view into every group, arms the relayout timer and
            // clears the search; the second call reapplies the remembered CurrentView.
            SetView(BaseToolboxSelector.viewTypes.list);
            SetView(CurrentView);
            if (Tools != null)
            {
                foreach (ToolGroup panel in Tools.ToolGroups)
                {
                    panel.GroupExpandPanel.TitlePanel.Style.ForeColor.Color = project.settings.FontColor;
                    panel.GroupExpandPanel.TitlePanel.Style.BackColor1.Color = project.settings.PanelBackground;
                    panel.GroupExpandPanel.TitlePanel.Style.BackColor2.Color = project.settings.PanelBackground;
                }
            }
            // Each call adds another Resize subscription to the same handler.
            panelBorder.Resize += new EventHandler(PanelBorder_Resize);

            searchResults.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;
            searchResults.BackgroundStyle.BackColor = project.settings.PanelBackground;
            searchResults.BackgroundStyle.BackColor2 = project.settings.PanelBackground;

            resultPanel.Style.BackColor1.Color = project.settings.PanelBackground;
            resultPanel.Style.BackColor2.Color = project.settings.PanelBackground;
            resultPanel.Style.BorderColor.Color = settings.AccentColor;

        }

        /// <summary>
        /// Keeps the results overlay 4 px under the search bar; with panelEx1 at Top 4 and Height
        /// 44 it lands at 52.
        /// </summary>
        private void PanelBorder_Resize(object sender, EventArgs e)
        {
            resultPanel.Top = panelEx1.Top + panelEx1.Height + 4;
        }

        #endregion

        #region virtual functions
        public virtual void LoadToolbox()
        {
        }
        public virtual void SaveToolbox()
        {
        }
        public virtual void SetToolboxDesigner(BaseDesigner myDesigner)
        {
            this.Designer = myDesigner;
        }
        public virtual void UpdateProjectTools()
        {
            UpdateTools(groups.project);
        }
        public virtual void UpdateTools(groups group)
        {
        }
        /// <summary>
        /// Passes an empty filter string to every group, which also re-evaluates each group's
        /// visibility from its item count.
        /// </summary>
        public virtual void UpdateToolBox()
        {
            SetFilter("");
        }
        /// <summary>
        /// Removes every tool whose product label matches, from unusedProducts and from all groups,
        /// then drops any group left empty. The ToList copies let the loops remove entries without
        /// disturbing the enumeration.
        /// </summary>
        public virtual void RemoveByLabel(string label)
        {
            foreach (var item in this.unusedProducts.ToList())
            {
                if (item.Product != null && item.Product.Label == label)
                {
                    this.unusedProducts.Remove(item);
                }
            }

            foreach (ToolGroup p in Tools.ToolGroups.ToList())
            {
                foreach (ToolItem item in p.Tools.ToList())
                {
                    if (item.Product !=null && item.Product.Label == label)
                    {
                        p.Tools.Remove(item);
                    }
                }

                //now remove the group 
                if (p.Tools.Count == 0)
                {
                    Tools.ToolGroups.Remove(p);
                }
            }
        }

        /// <summary>
        /// Returns one CommandArgs per tool that has a product, sorted by name. Duplicate labels
        /// across groups are kept, and an absent ToolManager yields an empty list.
        /// </summary>
        public virtual List<CommandArgs> ToCommandItemList()
        {
            List<CommandArgs> v = new List<CommandArgs>();

            if (Tools == null)
                return v;

            foreach (ToolGroup panel in Tools.ToolGroups)
            {
                foreach (ToolItem tool in panel.Tools)
                {
                    if (tool.Product != null)
                    {
                        CommandArgs c = new CommandArgs(0, CommandCategory.Product, tool.Product.Label, tool.Image16x16, tool);
                        v.Add(c);
                    }
                }

            }
            v.Sort((x, y) => string.Compare(x.Name, y.Name));
            return v;
        }
        /// <summary>
        /// Collects distinct products by Catalog, keeping the first tool seen for each, and sorts
        /// by Catalog. For example, tools with catalogs B, A and B give [A, B].
        /// </summary>
        public List<Information.Product> ToProductList()
        {
            List<Information.Product> v = new List<Information.Product>();

            foreach (ToolGroup panel in Tools.ToolGroups)
            {
                foreach (ToolItem tool in panel.Tools)
                {
                    if(tool.Product != null)
                    {
                        bool found = false;
                        foreach (Information.Product p in v)
                        {
                            if(p.Catalog == tool.Product.Catalog)
                            {
                                found = true;
                                break;
                            }
                        }
                        if (!found)
                        {
                            v.Add(tool.Product);
                        }

                    }
                }

            }
            v.Sort((x, y) => string.Compare(x.Catalog, y.Catalog));
            return v;
        }
        public virtual void ChooseTools()
        {
            ClearSearch();
        }
        public virtual void AddClicked()
        {
        }
        #endregion



        /// <summary>
        /// The Tools parameter shadows the field, so this.Tools is the manager and Tools is the
        /// incoming list. A group whose name matches gets the new list. Any group that is
        /// duplicated by name or empty is removed, so an empty incoming list removes the matching
        /// group and no new one is created.
        /// </summary>
        public void AddToolGroup(string name, List<ToolItem> Tools, int position, bool sortable)
        {
            bool found = false;
            foreach (ToolGroup Panel in this.Tools.ToolGroups.ToList())
            {
                if (name == Panel.Name)
                {
                    Panel.SetTools(Tools);

                    found = true;
                }

                int cnt = 0;
                // The count is taken from the live collection, so with two groups of the same name
                // the first is removed and the second, now counted once, survives.
                foreach (var item in this.Tools.ToolGroups.ToList())
                {
                    if (Panel.Name == item.Name)
                        cnt += 1;
                }
                //remove duplicate or empty groups
                if (cnt > 1 || Panel.Tools.Count ==0)
                {
                    this.Tools.ToolGroups.Remove(Panel);
                }
                
            }
            if (!found)
            {

                // No group of that name existed: build one styled from project.settings, borrowing
                // the hidden expandablePanel1's colour scheme, set to the current view, and wired
                // for selection and removal.
                ToolGroup g = new ToolGroup(name, Tools, project.settings, sortable);
                g.Position = position;
                g.CanSort = sortable;

                g.GroupExpandPanel.Dock = DockStyle.Top;
                g.GroupExpandPanel.TitlePanel.RefreshStyleSystemColors();
                g.GroupExpandPanel.TitlePanel.Style.ForeColor.Alpha = 255;
                g.GroupExpandPanel.ExpandOnTitleClick = true;
                g.GroupExpandPanel.ButtonImageExpand = Properties.Resources.expand16;
                g.GroupExpandPanel.ButtonImageCollapse = Properties.Resources.collapse16;
                g.GroupExpandPanel.ColorScheme = this.expandablePanel1.ColorScheme;
                g.GroupExpandPanel.TitlePanel.Font = new Font(this.Font.FontFamily, 9, FontStyle.Bold);
                g.GroupExpandPanel.TitlePanel.Style.ForeColor.Color = project.settings.FontColor;

                g.GroupExpandPanel.TitlePanel.Style.BackColor1.Color = project.settings.PanelBackground;
                g.GroupExpandPanel.TitlePanel.Style.BackColor2.Color = project.settings.PanelBackground;

                g.GroupExpandPanel.Style.Border = DevComponents.DotNetBar.eBorderType.None;
                g.GroupExpandPanel.TitlePanel.Font = new Font(this.Font.FontFamily, 9, FontStyle.Bold);
                g.GroupExpandPanel.ColorScheme = this.expandablePanel1.ColorScheme;

                g.SelectionControl.SetView(CurrentView, project.settings);
                g.SelectionControl.ToolSelected += Panel_ToolSelected;
                g.SelectionControl.ToolRemoved += SelectionControl_ToolRemoved;

                this.Tools.ToolGroups.Add(g);
            }
        }

        /// <summary>
        /// A group reported a tool removal: mark the toolbox invalid, save it, then reset the
        /// filter.
        /// </summary>
        private void SelectionControl_ToolRemoved(object sender, ToolItem tool)
        {
            RemoveToolItem(tool);
            this.UpdateToolBox();
        }

        /// <summary>
        /// Rebuilds propPanel from scratch, adding group panels in descending Position order and
        /// skipping groups that currently have no tools.
        /// </summary>
        public void UpdatePanelsGroups()
        {
            var orderedGroups = this.Tools.ToolGroups.OrderByDescending(x => x.Position);
            this.propPanel.Controls.Clear();

            foreach (ToolGroup tg in orderedGroups)
            {
                if (tg.Tools.Count > 0)
                {

                    this.propPanel.Controls.Add(tg.GroupExpandPanel);
                }
            }
        }
        /// <summary>
        /// Fills the Remove Items popup with a header per group except "luminaires", compared
        /// case-insensitively. Under each header goes one checked toggle per tool, with the
        /// ToolItem in Tag. AutoCollapseOnClick is off so several items can be toggled before the
        /// popup closes.
        /// </summary>
        protected void UpdateRemovalList()
        {
            btnRemove.SubItems.Clear();
            foreach (ToolGroup p in this.Tools.ToolGroups)
            {
                if (p.Name.ToLower() !="luminaires")
                {
                    DevComponents.DotNetBar.LabelItem l = (DevComponents.DotNetBar.LabelItem)this.lblViewHeader.Clone();
                 
                    l.Text = p.Name;

                    btnRemove.SubItems.Add(l);
                    foreach (ToolItem p1 in p.Tools)
                    {
                        ButtonItem b = new ButtonItem();
                        b.Text = p1.Name;
                        b.Tag = p1;
                        b.AutoCheckOnClick = true;
                        b.AutoCollapseOnClick = false;
                        b.Checked = true;
                        btnRemove.SubItems.Add(b);
                    }
                }
            }
            // An empty popup gets a placeholder label instead.
            if (btnRemove.SubItems.Count == 0)
            {
                DevComponents.DotNetBar.LabelItem l = new DevComponents.DotNetBar.LabelItem();
                l.Text = "No items to display";
                btnRemove.SubItems.Add(l);
            }
        }
        /// <summary>
        /// Runs when the popup closes: each unchecked toggle's tool is taken out of every group and
        /// passed to RemoveToolItem. Two unchecked items mean two SaveToolbox calls, then a single
        /// relayout.
        /// </summary>
        protected void UpdateGroupsByRemovalList()
        {
            int checkboxes = 0;
            foreach (Object item in btnRemove.SubItems)
            {
                if (item is ButtonItem && !((ButtonItem)item).Checked)
                {
                    checkboxes += 1;
                    ToolItem tool = ((ButtonItem)item).Tag as ToolItem;
                    foreach (ToolGroup p in this.Tools.ToolGroups)
                    {
                        p.Tools.Remove(tool);
                    }
                    RemoveToolItem(tool);
                };
            }
            if (checkboxes > 0)
            {
                UpdatePanelsGroups();
            }


        }
        /// <summary>
        /// Base behaviour for any removal path; overrides that skip the base call also skip the
        /// save.
        /// </summary>
        protected virtual void RemoveToolItem(ToolItem tool)
        {
            isValid = false;
            this.SaveToolbox();
        }

        /// <summary>
        /// Empties the search box, hides the results overlay and cancel button, restores
        /// propPanel's enabled state from _EnableTools and returns focus to the box.
        /// </summary>
        protected virtual void ClearSearch()
        {
            isClearing = true;
            txtSearch.Text = "";
            this.resultPanel.Hide();
            this.btnCancelSearch.Visible = false;
            this.propPanel.Enabled = _EnableTools;
            isClearing = false;
            this.txtSearch.Focus();
        }

        /// <summary>
        /// Stores the view, applies it to every group, arms the 10 ms relayout timer, repositions
        /// the results overlay and clears the search.
        /// </summary>
        public virtual void SetView(BaseToolboxSelector.viewTypes v)
        {
            CurrentView = v;

            foreach (ToolGroup panel in Tools.ToolGroups.ToList())
            {
                panel.SelectionControl.SetView(v, project.settings);
            }

            timer1.Interval = 10;
            timer1.Enabled = true;
            PanelBorder_Resize(null, null);
            this.ClearSearch();
        }
        public virtual void EnableTools(bool enabled)
        {
            this.propPanel.Enabled = enabled;
            _EnableTools = enabled;
        }
        /// <summary>
        /// Returns the total number of items matching the filter across all groups and hides groups
        /// with none. With groups of 3 and 0 matches, the first stays visible, the second is hidden
        /// and 3 is returned.
        /// </summary>
        public virtual int SetFilter(string s)
        {
            int cnt = 0;
            foreach (ToolGroup panel in Tools.ToolGroups.ToList())
            {
                panel.SelectionControl.SetFilter(s);
                int listcnt = panel.SelectionControl.ItemCount;
                if(listcnt > 0)
                {
                    panel.GroupExpandPanel.Visible = true;
                }
                else
                {
                    panel.GroupExpandPanel.Visible = false;
                }
                cnt += listcnt;
            }
            timer1.Interval = 10;
            timer1.Enabled = true;
            return cnt;
            
        }

        private void btnThumbs_Click(object sender, EventArgs e)
        {
            SetView(BaseToolboxSelector.viewTypes.thumbnails);
        }

        private void btnLargeList_Click(object sender, EventArgs e)
        {
            SetView(BaseToolboxSelector.viewTypes.largelist);
        }

        private void btnList_Click(object sender, EventArgs e)
        {
            SetView(BaseToolboxSelector.viewTypes.list);
        }

        private void btnDetails_Click(object sender, EventArgs e)
        {
            SetView(BaseToolboxSelector.viewTypes.details);
        }

        private void Panel_ToolSelected(object sender, ToolItem tool)
        {
            ToolSelected(tool);
        }
        /// <summary>
        /// Hook called when any group's selection control reports a selected tool; the base does
        /// nothing.
        /// </summary>
        public virtual void ToolSelected(ToolItem tool)
        {

        }

        private void btnProdSelection_Click(object sender, EventArgs e)
        {
            ChooseTools();
        }

        /// <summary>
        /// Deferred relayout: every group updates its layout, then the timer disables itself, so
        /// each arming produces a single pass.
        /// </summary>
        private void timer1_Tick_1(object sender, EventArgs e)
        {
            foreach (ToolGroup panel in Tools.ToolGroups.ToList())
            {
                panel.UpdateLayout();
            }
            timer1.Enabled = false;
        }

        public bool HasTool(string name)
        {
            foreach (ToolGroup panel in Tools.ToolGroups)
            {
                if (panel.HasTool(name))
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Matches only a group named exactly "Project", case-sensitively.
        /// </summary>
        public bool HasToolinProject(string name)
        {
            foreach (ToolGroup panel in Tools.ToolGroups)
            {
                if (panel.Name == "Project" && panel.HasTool(name))
                    return true;
            }
            return false;
        }


        #region winform
        /// <summary>
        /// Enter in the search box opens product selection.
        /// </summary>
        private void txtFilter_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                this.ChooseTools();
            }
        }
        private void btnAdd_Click(object sender, EventArgs e)
        {
            this.AddClicked();
        }
        private void btnProdSelection_Click_1(object sender, EventArgs e)
        {
            ChooseTools();
        }
        private void menuProdSelect_Click(object sender, EventArgs e)
        {
            ChooseTools();
        }
        /// <summary>
        /// Switches the watermark, the checked menu item and the mode icon, stores the mode, then
        /// clears the search.
        /// </summary>
        public void SetSearchMode(SearchModes mode)
        {
            if (mode == SearchModes.search)
            {
                txtSearch.WatermarkText = "Search Contoso Lighting...";
                this.menuFilterMode.Checked = false;
                this.menuAddProdMode.Checked = true;
                this.btnSearchMode.Image = Properties.Resources.search16;
            }
            else if (mode == SearchModes.filter)
            {
                txtSearch.WatermarkText = "Filter Products...";
                this.menuFilterMode.Checked = true;
                this.menuAddProdMode.Checked = false;
                this.btnSearchMode.Image = Properties.Resources.funnel_none;
            }
            this.SearchMode = mode;
            this.ClearSearch();
        }
        private void menuAddProdMode_Click(object sender, EventArgs e)
        {
            this.SetSearchMode(SearchModes.search);
        }

        private void menuFilterMode_Click(object sender, EventArgs e)
        {
            this.SetSearchMode(SearchModes.filter);
        }

        private void btnAdd_Click_1(object sender, EventArgs e)
        {
            ChooseTools();
        }

        /// <summary>
        /// Hides the results and empties the box, but unlike ClearSearch it leaves the cancel
        /// button and propPanel state alone.
        /// </summary>
        private void buttonX1_Click(object sender, EventArgs e)
        {
            this.resultPanel.Hide();
            txtSearch.Text = "";
            this.txtSearch.Focus();
        }

        private void btnCancelSearch_Click(object sender, EventArgs e)
        {
            this.ClearSearch();
        }
        /// <summary>
        /// Counts checked entries in the result list, calling AddClicked once per checked entry,
        /// and updates the add button. With 2 checked entries the button reads "Add (2)" and is
        /// enabled; with none it reads "Add" and is disabled.
        /// </summary>
        public virtual void HasSearchResults()
        {
            int checkboxes = 0;
            foreach (Object item in this.searchResults.Items)
            {
                if (((ButtonItem)item).Checked)
                {
                    this.AddClicked();
                    checkboxes += 1;
                };
            }
            this.btnAddTools.Text = "Add";
            if (checkboxes > 0)
            {
                this.btnAddTools.Text = string.Format("Add ({0})", checkboxes.ToString());
                
            }
            this.btnAddTools.Enabled = checkboxes > 0;
        }

        /// <summary>
        /// Toggles between the two modes; SetSearchMode clears the search, and the empty filter
        /// then shows every group's items again.
        /// </summary>
        private void btnSearchMode_Click(object sender, EventArgs e)
        {
            if (SearchMode == SearchModes.filter)
            {
                SetSearchMode(SearchModes.search);
            }
            else
            {
                SetSearchMode(SearchModes.filter);
            }
            this.SetFilter("");
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Builds the control tree. panelBorder fills the control and holds topPanel with the
        /// search bar, propPanel for the groups, and resultPanel as the search overlay. Most
        /// entries of the btnTools menu start hidden. Layout stays suspended until all properties
        /// are set.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseToolBoxPanel));
            this.propPanel = new PanelNoScroll();
            this.expandablePanel1 = new DevComponents.DotNetBar.ExpandablePanel();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.panelBorder = new DevComponents.DotNetBar.PanelEx();
            this.resultPanel = new DevComponents.DotNetBar.PanelEx();
            this.btnAddTools = new DevComponents.DotNetBar.ButtonX();
            this.btnTools = new DevComponents.DotNetBar.ButtonX();
            this.menuProdSelect = new DevComponents.DotNetBar.ButtonItem();
            this.btnRemove = new DevComponents.DotNetBar.ButtonItem();
            this.labelItem1 = new DevComponents.DotNetBar.LabelItem();
            this.lblViewHeader = new DevComponents.DotNetBar.LabelItem();
            this.btnDetails = new DevComponents.DotNetBar.ButtonItem();
            this.btnList = new DevComponents.DotNetBar.ButtonItem();
            this.btnLargeList = new DevComponents.DotNetBar.ButtonItem();
            this.btnThumbs = new DevComponents.DotNetBar.ButtonItem();
            this.labelItem3 = new DevComponents.DotNetBar.LabelItem();
            this.menuAddProdMode = new DevComponents.DotNetBar.ButtonItem();
            this.menuFilterMode = new DevComponents.DotNetBar.ButtonItem();
            this.searchResults = new DevComponents.DotNetBar.ItemPanel();
            this.topPanel = new System.Windows.Forms.Panel();
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.btnSearchMode = new DevComponents.DotNetBar.ButtonX();
            this.btnAdd = new DevComponents.DotNetBar.ButtonX();
            this.btnCancelSearch = new DevComponents.DotNetBar.ButtonX();
            this.txtSearch = new DevComponents.DotNetBar.Controls.TextBoxX();
            this.btnProdSelection = new DevComponents.DotNetBar.ButtonX();
            this.propPanel.SuspendLayout();
            this.panelBorder.SuspendLayout();
            this.resultPanel.SuspendLayout();
            this.topPanel.SuspendLayout();
            this.panelEx1.SuspendLayout();
            this.SuspendLayout();
            // 
            // propPanel
            // 
            this.propPanel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.propPanel.AutoScroll = true;
            this.propPanel.BackColor = System.Drawing.Color.FromArgb(45, 45, 48);
            this.propPanel.Controls.Add(this.expandablePanel1);
            this.propPanel.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.propPanel.ForeColor = System.Drawing.Color.White;
            this.propPanel.Location = new System.Drawing.Point(0, 52);
            this.propPanel.Margin = new System.Windows.Forms.Padding(9);
            this.propPanel.Name = "propPanel";
            this.propPanel.Size = new System.Drawing.Size(526, 652);
            this.propPanel.TabIndex = 3;
            // 
            // expandablePanel1
            // 
            this.expandablePanel1.CanvasColor = System.Drawing.SystemColors.Control;
            this.expandablePanel1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.expandablePanel1.DisabledBackColor = System.Drawing.Color.Empty;
            this.expandablePanel1.HideControlsWhenCollapsed = true;
            this.expandablePanel1.Location = new System.Drawing.Point(142, 434);
            this.expandablePanel1.Margin = new System.Windows.Forms.Padding(4);
            this.expandablePanel1.Name = "expandablePanel1";
            this.expandablePanel1.Size = new System.Drawing.Size(237, 120);
            this.expandablePanel1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.expandablePanel1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.ItemText;
            this.expandablePanel1.Style.GradientAngle = 90;
            this.expandablePanel1.TabIndex = 4;
            this.expandablePanel1.TitleHeight = 39;
            this.expandablePanel1.TitleStyle.Alignment = System.Drawing.StringAlignment.Center;
            this.expandablePanel1.TitleStyle.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.expandablePanel1.TitleStyle.Border = DevComponents.DotNetBar.eBorderType.RaisedInner;
            this.expandablePanel1.TitleStyle.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.expandablePanel1.TitleStyle.ForeColor.Color = System.Drawing.Color.Red;
            this.expandablePanel1.TitleStyle.GradientAngle = 90;
            this.expandablePanel1.TitleText = "Title Bar";
            this.expandablePanel1.Visible = false;
            // 
            // timer1
            // 
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick_1);
            // 
            // panelBorder
            // 
            this.panelBorder.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelBorder.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.panelBorder.Controls.Add(this.resultPanel);
            this.panelBorder.Controls.Add(this.topPanel);
            this.panelBorder.Controls.Add(this.propPanel);
            this.panelBorder.DisabledBackColor = System.Drawing.Color.Empty;
            this.panelBorder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelBorder.Location = new System.Drawing.Point(0, 0);
            this.panelBorder.Margin = new System.Windows.Forms.Padding(4);
            this.panelBorder.Name = "panelBorder";
            this.panelBorder.Size = new System.Drawing.Size(526, 714);
            this.panelBorder.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelBorder.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelBorder.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelBorder.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelBorder.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelBorder.Style.GradientAngle = 90;
            this.panelBorder.TabIndex = 4;
            this.panelBorder.Text = "panelEx1";
            // 
            // resultPanel
            // 
            this.resultPanel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.resultPanel.CanvasColor = System.Drawing.SystemColors.Control;
            this.resultPanel.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.resultPanel.Controls.Add(this.btnAddTools);
            this.resultPanel.Controls.Add(this.btnTools);
            this.resultPanel.Controls.Add(this.searchResults);
            this.resultPanel.DisabledBackColor = System.Drawing.Color.Empty;
            this.resultPanel.Location = new System.Drawing.Point(4, 74);
            this.resultPanel.Margin = new System.Windows.Forms.Padding(4);
            this.resultPanel.Name = "resultPanel";
            this.resultPanel.Size = new System.Drawing.Size(518, 458);
            this.resultPanel.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.resultPanel.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.resultPanel.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.resultPanel.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.resultPanel.Style.CornerDiameter = 4;
            this.resultPanel.Style.CornerType = DevComponents.DotNetBar.eCornerType.Rounded;
            this.resultPanel.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.resultPanel.Style.GradientAngle = 90;
            this.resultPanel.TabIndex = 5;
            // 
            // btnAddTools
            // 
            this.btnAddTools.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnAddTools.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnAddTools.Location = new System.Drawing.Point(76, 424);
            this.btnAddTools.Margin = new System.Windows.Forms.Padding(4);
            this.btnAddTools.Name = "btnAddTools";
            this.btnAddTools.Size = new System.Drawing.Size(112, 34);
            this.btnAddTools.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnAddTools.TabIndex = 5;
            this.btnAddTools.Text = "Add";
            this.btnAddTools.Visible = false;
            // 
            // btnTools
            // 
            this.btnTools.AccessibleRole = System.Windows.Forms.AccessibleRole.ButtonDropDown;
            this.btnTools.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.btnTools.AutoExpandOnClick = true;
            this.btnTools.BackColor = System.Drawing.Color.White;
            this.btnTools.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.btnTools.Image = ((System.Drawing.Image)(resources.GetObject("btnTools.Image")));
            this.btnTools.Location = new System.Drawing.Point(12, 424);
            this.btnTools.Margin = new System.Windows.Forms.Padding(9);
            this.btnTools.Name = "btnTools";
            this.btnTools.Size = new System.Drawing.Size(51, 33);
            this.btnTools.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnTools.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.menuProdSelect,
            this.btnRemove,
            this.lblViewHeader,
            this.btnDetails,
            this.btnList,
            this.btnLargeList,
            this.btnThumbs,
            this.labelItem3,
            this.menuAddProdMode,
            this.menuFilterMode});
            this.btnTools.TabIndex = 0;
            this.btnTools.Visible = false;
            // 
            // menuProdSelect
            // 
            this.menuProdSelect.GlobalItem = false;
            this.menuProdSelect.Image = ((System.Drawing.Image)(resources.GetObject("menuProdSelect.Image")));
            this.menuProdSelect.Name = "menuProdSelect";
            this.menuProdSelect.Text = "Browse Contoso Lighting Products";
            this.menuProdSelect.Click += new System.EventHandler(this.menuProdSelect_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.GlobalItem = false;
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.labelItem1});
            this.btnRemove.Text = "&Remove Items";
            // 
            // labelItem1
            // 
            this.labelItem1.BackColor = System.Drawing.Color.FromArgb(221, 231, 238);
            this.labelItem1.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom;
            this.labelItem1.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.labelItem1.ForeColor = System.Drawing.Color.FromArgb(0, 21, 110);
            this.labelItem1.Name = "labelItem1";
            this.labelItem1.PaddingBottom = 1;
            this.labelItem1.PaddingLeft = 10;
            this.labelItem1.PaddingTop = 1;
            this.labelItem1.SingleLineColor = System.Drawing.Color.FromArgb(197, 197, 197);
            this.labelItem1.Text = "No items to display";
            // 
            // lblViewHeader
            // 
            this.lblViewHeader.BackColor = System.Drawing.Color.FromArgb(221, 231, 238);
            this.lblViewHeader.BeginGroup = true;
            this.lblViewHeader.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom;
            this.lblViewHeader.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.lblViewHeader.ForeColor = System.Drawing.Color.FromArgb(0, 21, 110);
            this.lblViewHeader.Name = "lblViewHeader";
            this.lblViewHeader.PaddingBottom = 1;
            this.lblViewHeader.PaddingLeft = 10;
            this.lblViewHeader.PaddingTop = 1;
            this.lblViewHeader.SingleLineColor = System.Drawing.Color.FromArgb(197, 197, 197);
            this.lblViewHeader.Text = "View";
            this.lblViewHeader.Visible = false;
            // 
            // btnDetails
            // 
            this.btnDetails.Image = ((System.Drawing.Image)(resources.GetObject("btnDetails.Image")));
            this.btnDetails.Name = "btnDetails";
            this.btnDetails.Tag = "0";
            this.btnDetails.Text = "Details";
            this.btnDetails.Visible = false;
            // 
            // btnList
            // 
            this.btnList.Image = ((System.Drawing.Image)(resources.GetObject("btnList.Image")));
            this.btnList.Name = "btnList";
            this.btnList.Tag = "1";
            this.btnList.Text = "List";
            this.btnList.Visible = false;
            // 
            // btnLargeList
            // 
            this.btnLargeList.Image = ((System.Drawing.Image)(resources.GetObject("btnLargeList.Image")));
            this.btnLargeList.Name = "btnLargeList";
            this.btnLargeList.Tag = "2";
            this.btnLargeList.Text = "Large List";
            this.btnLargeList.Visible = false;
            // 
            // btnThumbs
            // 
            this.btnThumbs.Image = ((System.Drawing.Image)(resources.GetObject("btnThumbs.Image")));
            this.btnThumbs.Name = "btnThumbs";
            this.btnThumbs.Tag = "3";
            this.btnThumbs.Text = "Thumbnail";
            this.btnThumbs.Visible = false;
            // 
            // labelItem3
            // 
            this.labelItem3.BackColor = System.Drawing.Color.FromArgb(221, 231, 238);
            this.labelItem3.BeginGroup = true;
            this.labelItem3.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom;
            this.labelItem3.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.labelItem3.ForeColor = System.Drawing.Color.FromArgb(0, 21, 110);
            this.labelItem3.Name = "labelItem3";
            this.labelItem3.PaddingBottom = 1;
            this.labelItem3.PaddingLeft = 10;
            this.labelItem3.PaddingTop = 1;
            this.labelItem3.SingleLineColor = System.Drawing.Color.FromArgb(197, 197, 197);
            this.labelItem3.Text = "Search Mode";
            this.labelItem3.Visible = false;
            // 
            // menuAddProdMode
            // 
            this.menuAddProdMode.GlobalItem = false;
            this.menuAddProdMode.Image = ((System.Drawing.Image)(resources.GetObject("menuAddProdMode.Image")));
            this.menuAddProdMode.Name = "menuAddProdMode";
            this.menuAddProdMode.Text = "Add Products by Search";
            this.menuAddProdMode.Visible = false;
            this.menuAddProdMode.Click += new System.EventHandler(this.menuAddProdMode_Click);
            // 
            // menuFilterMode
            // 
            this.menuFilterMode.GlobalItem = false;
            this.menuFilterMode.Image = ((System.Drawing.Image)(resources.GetObject("menuFilterMode.Image")));
            this.menuFilterMode.Name = "menuFilterMode";
            this.menuFilterMode.Text = "Filter Current Selections";
            this.menuFilterMode.Visible = false;
            this.menuFilterMode.Click += new System.EventHandler(this.menuFilterMode_Click);
            // 
            // searchResults
            // 
            this.searchResults.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.searchResults.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(0, 255, 0, 0);
            this.searchResults.BackgroundStyle.Class = "ItemPanel";
            this.searchResults.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.searchResults.ContainerControlProcessDialogKey = true;
            this.searchResults.DragDropSupport = true;
            this.searchResults.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.searchResults.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.searchResults.Location = new System.Drawing.Point(12, 4);
            this.searchResults.Margin = new System.Windows.Forms.Padding(4);
            this.searchResults.Name = "searchResults";
            this.searchResults.ReserveLeftSpace = false;
            this.searchResults.Size = new System.Drawing.Size(494, 442);
            this.searchResults.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003;
            this.searchResults.TabIndex = 4;
            this.searchResults.Text = "itemPanel1";
            // 
            // topPanel
            // 
            this.topPanel.BackColor = System.Drawing.Color.FromArgb(45, 45, 48);
            this.topPanel.Controls.Add(this.panelEx1);
            this.topPanel.Controls.Add(this.btnProdSelection);
            this.topPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.topPanel.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.topPanel.ForeColor = System.Drawing.Color.White;
            this.topPanel.Location = new System.Drawing.Point(0, 0);
            this.topPanel.Margin = new System.Windows.Forms.Padding(9);
            this.topPanel.Name = "topPanel";
            this.topPanel.Size = new System.Drawing.Size(526, 48);
            this.topPanel.TabIndex = 3;
            // 
            // panelEx1
            // 
            this.panelEx1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.panelEx1.Controls.Add(this.btnSearchMode);
            this.panelEx1.Controls.Add(this.btnAdd);
            this.panelEx1.Controls.Add(this.btnCancelSearch);
            this.panelEx1.Controls.Add(this.txtSearch);
            this.panelEx1.DisabledBackColor = System.Drawing.Color.Empty;
            this.panelEx1.Location = new System.Drawing.Point(4, 4);
            this.panelEx1.Margin = new System.Windows.Forms.Padding(4);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(518, 44);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.Color = System.Drawing.Color.White;
            this.panelEx1.Style.BackColor2.Color = System.Drawing.Color.White;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.CornerDiameter = 4;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 5;
            this.panelEx1.Text = "panelEx1";
            // 
            // btnSearchMode
            // 
            this.btnSearchMode.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnSearchMode.BackColor = System.Drawing.Color.White;
            this.btnSearchMode.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.btnSearchMode.Image = ((System.Drawing.Image)(resources.GetObject("btnSearchMode.Image")));
            this.btnSearchMode.Location = new System.Drawing.Point(3, 6);
            this.btnSearchMode.Margin = new System.Windows.Forms.Padding(9);
            this.btnSearchMode.Name = "btnSearchMode";
            this.btnSearchMode.Size = new System.Drawing.Size(42, 33);
            this.btnSearchMode.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnSearchMode.TabIndex = 1;
            this.btnSearchMode.Tooltip = "Toggle between search/add products and  filter products";
            this.btnSearchMode.Click += new System.EventHandler(this.btnSearchMode_Click);
            // 
            // btnAdd
            // 
            this.btnAdd.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnAdd.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.btnAdd.BackColor = System.Drawing.Color.White;
            this.btnAdd.ColorTable = DevComponents.DotNetBar.eButtonColor.Flat;
            this.btnAdd.Image = ((System.Drawing.Image)(resources.GetObject("btnAdd.Image")));
            this.btnAdd.Location = new System.Drawing.Point(466, 6);
            this.btnAdd.Margin = new System.Windows.Forms.Padding(9);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(42, 33);
            this.btnAdd.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnAdd.TabIndex = 3;
            this.btnAdd.Tooltip = "Browse Contoso Lighting Products";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click_1);
            // 
            // btnCancelSearch
            // 
            this.btnCancelSearch.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnCancelSearch.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.btnCancelSearch.ColorTable = DevComponents.DotNetBar.eButtonColor.BlueWithBackground;
            this.btnCancelSearch.Location = new System.Drawing.Point(422, 6);
            this.btnCancelSearch.Margin = new System.Windows.Forms.Padding(4);
            this.btnCancelSearch.Name = "btnCancelSearch";
            this.btnCancelSearch.Size = new System.Drawing.Size(45, 34);
            this.btnCancelSearch.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnCancelSearch.Symbol = "\uF00D";
            this.btnCancelSearch.SymbolSize = 12F;
            this.btnCancelSearch.TabIndex = 6;
            this.btnCancelSearch.Visible = false;
            this.btnCancelSearch.Click += new System.EventHandler(this.btnCancelSearch_Click);
            // 
            // txtSearch
            // 
            this.txtSearch.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.txtSearch.BackColor = System.Drawing.Color.White;
            this.txtSearch.Border.BackColor = System.Drawing.Color.White;
            this.txtSearch.Border.BackColor2 = System.Drawing.Color.White;
            this.txtSearch.Border.BorderColor = System.Drawing.Color.White;
            this.txtSearch.Border.BorderColor2 = System.Drawing.Color.White;
            this.txtSearch.Border.BorderColorLight = System.Drawing.Color.White;
            this.txtSearch.Border.BorderColorLight2 = System.Drawing.Color.White;
            this.txtSearch.Border.Class = "TextBoxBorder";
            this.txtSearch.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square;
            this.txtSearch.DisabledBackColor = System.Drawing.Color.White;
            this.txtSearch.ForeColor = System.Drawing.Color.Black;
            this.txtSearch.Location = new System.Drawing.Point(45, 8);
            this.txtSearch.Margin = new System.Windows.Forms.Padding(4);
            this.txtSearch.Name = "txtSearch";
            this.txtSearch.PreventEnterBeep = true;
            this.txtSearch.Size = new System.Drawing.Size(404, 29);
            this.txtSearch.TabIndex = 2;
            // 
            // btnProdSelection
            // 
            this.btnProdSelection.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
            this.btnProdSelection.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.btnProdSelection.Location = new System.Drawing.Point(285, 64);
            this.btnProdSelection.Margin = new System.Windows.Forms.Padding(9);
            this.btnProdSelection.Name = "btnProdSelection";
            this.btnProdSelection.Size = new System.Drawing.Size(230, 33);
            this.btnProdSelection.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
            this.btnProdSelection.TabIndex = 4;
            this.btnProdSelection.Text = "Product Selection";
            this.btnProdSelection.Click += new System.EventHandler(this.btnProdSelection_Click_1);
            // 
            // BaseToolBoxPanel
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(144F, 144F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.panelBorder);
            this.Font = new System.Drawing.Font("Segoe UI", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(9);
            this.Name = "BaseToolBoxPanel";
            this.Size = new System.Drawing.Size(526, 714);
            this.propPanel.ResumeLayout(false);
            this.panelBorder.ResumeLayout(false);
            this.resultPanel.ResumeLayout(false);
            this.topPanel.ResumeLayout(false);
            this.panelEx1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// One-shot relayout timer armed by SetView and SetFilter and disarmed by its own Tick.
        /// </summary>
        private System.Windows.Forms.Timer timer1;
        /// <summary>
        /// Kept invisible; new groups copy its ColorScheme.
        /// </summary>
        private DevComponents.DotNetBar.ExpandablePanel expandablePanel1;
        private DevComponents.DotNetBar.PanelEx panelBorder;
        private System.Windows.Forms.Panel topPanel;
        public DevComponents.DotNetBar.ButtonX btnAdd;
        private DevComponents.DotNetBar.ButtonX btnTools;
        private DevComponents.DotNetBar.ButtonItem btnDetails;
        private DevComponents.DotNetBar.ButtonItem btnList;
        private DevComponents.DotNetBar.ButtonItem btnLargeList;
        private DevComponents.DotNetBar.ButtonItem btnThumbs;
        private DevComponents.DotNetBar.ButtonX btnProdSelection;
        private DevComponents.DotNetBar.ButtonItem menuProdSelect;
        private DevComponents.DotNetBar.ButtonItem menuAddProdMode;
        private DevComponents.DotNetBar.ButtonItem menuFilterMode;
        internal DevComponents.DotNetBar.LabelItem lblViewHeader;
        internal DevComponents.DotNetBar.LabelItem labelItem3;
        /// <summary>
        /// Holds the search result entries that HasSearchResults counts by their Checked state.
        /// </summary>
        public DevComponents.DotNetBar.ItemPanel searchResults;
        public DevComponents.DotNetBar.PanelEx resultPanel;
        /// <summary>
        /// Container into which UpdatePanelsGroups places each group's expand panel.
        /// </summary>
        public PanelNoScroll propPanel;
        public DevComponents.DotNetBar.ButtonX btnAddTools;
        private DevComponents.DotNetBar.PanelEx panelEx1;
        public DevComponents.DotNetBar.ButtonX btnSearchMode;
        private DevComponents.DotNetBar.ButtonItem btnRemove;
        private DevComponents.DotNetBar.LabelItem labelItem1;
        public DevComponents.DotNetBar.Controls.TextBoxX txtSearch;
        public DevComponents.DotNetBar.ButtonX btnCancelSearch;
    }
}
