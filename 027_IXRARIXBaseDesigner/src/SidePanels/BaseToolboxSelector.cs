/*
 * Shows a list of ToolItem objects in one of four views: a list, a large list, thumbnails or a
 * details grid. Clicks are reported through ToolSelected, and clicks on a row's remove button
 * through ToolRemoved. SetView hides every view control, docks and shows the chosen one, records
 * it in CurrentView and reloads Tools through LoadTools, which sorts when Sortable is set and
 * hands the list to the loader for that view. Each loader clears its view, keeps only the tools
 * that pass the CurrentFilter substring test, builds items from hidden template buttons, tags each
 * item with its ToolItem so the click handlers can get it back, and counts them in ItemCount.
 * After a load, the control's own height is copied from a view control's height.
 */
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.Properties;
using IXRARIX.Project;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.SidePanels
{
    /// <summary>
    /// SetView, SetFilter, AutoSizePanel, LoadTools and the four per-view loaders are virtual, so a
    /// subclass can change how a view is filled and still reuse ShowToolItem, SelectTool and
    /// RemoveTool.
    /// </summary>
    public class BaseToolboxSelector : UserControl
    {

        #region Events

        /// <summary>
        /// Statndar delegate for tool selected
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="tool"></param>
        public delegate void ToolSelectedHandler(object sender, ToolItem tool);

        /// <summary>
        /// Fired by a controll when   a tool is selected
        /// /// </summary>
        public event ToolSelectedHandler ToolSelected;

        /// <summary>
        /// Fired by a controll when   a tool is removed
        /// /// </summary>
        public event ToolSelectedHandler ToolRemoved;
        #endregion

        #region Properties
        private IContainer components;
        /// <summary>
        /// Number of tools that passed the filter in the last load; each loader resets it to 0
        /// before counting.
        /// </summary>
        public int ItemCount { get; set; }
        /// <summary>
        /// When true, LoadTools sorts the list it receives in place, so the caller's list is
        /// reordered as well.
        /// </summary>
        public bool Sortable { get; set; } = false;
        public bool CanRemove { get; set; } = false;
        /// <summary>
        /// LoadTools_List compares this against "Recent" and "Luminaires" to choose each button's
        /// text.
        /// </summary>
        public string GroupName { get; set; } // if the control want to know it's GroupName

        /// <summary>
        /// The list last passed to LoadTools, held by reference; SetView and SetFilter reload from
        /// it.
        /// </summary>
        public List<ToolItem> Tools = new List<ToolItem>();
        #endregion

        /// <summary>
        /// Sets up the details grid with three columns of widths 40, 50 and 150, whole-row
        /// selection and clickable headers.
        /// </summary>
        public BaseToolboxSelector()
        {
            this.InitializeComponent();

            // The designer has already added three columns, so clearing first keeps the grid from
            // ending up with six.
            detailsListView.Columns.Clear();
            detailsListView.Columns.Add("Name", 40);
            detailsListView.Columns.Add("Descripion", 50);
            detailsListView.Columns.Add("Description2", 150);

            detailsListView.GridLines = true;
            detailsListView.HideSelection = true;
            detailsListView.FullRowSelect = true;
            detailsListView.HeaderStyle = ColumnHeaderStyle.Clickable;
            detailsListView.View = View.Details;
            detailsListView.BorderStyle = BorderStyle.None;

            detailsListView.SelectedIndexChanged += DetailsListView_SelectedIndexChanged;

        }

        /// <summary>
        /// Applies BackGroundColor to the control and the details grid, and PanelBackground to the
        /// backgrounds and borders of the three item panels. It also hides the panel that holds the
        /// template buttons.
        /// </summary>
        public void ApplyUserSettings(ApplicationSettings settings)
        {

            // examplePanel holds the template buttons the loaders clone; it stays among Controls
            // and is only hidden.
            examplePanel.Visible = false;

            this.listItemPanel.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;
            this.largeList.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;

            this.BackColor = settings.BackGroundColor;
            this.detailsListView.BackColor = settings.BackGroundColor;

            this.thumbItemPanel.BackgroundStyle.BorderColor = settings.PanelBackground;
            this.thumbItemPanel.BackgroundStyle.BorderColor2 = settings.PanelBackground;
            this.thumbItemPanel.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;
            this.thumbItemPanel.BackgroundStyle.BackColor = settings.PanelBackground;
            this.thumbItemPanel.BackgroundStyle.BackColor2 = settings.PanelBackground;


            this.listItemPanel.BackgroundStyle.BorderColor = settings.PanelBackground;
            this.listItemPanel.BackgroundStyle.BorderColor2 = settings.PanelBackground;
            this.listItemPanel.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;
            this.listItemPanel.BackgroundStyle.BackColor = settings.PanelBackground;
            this.listItemPanel.BackgroundStyle.BackColor2 = settings.PanelBackground;


            this.largeList.BackgroundStyle.BorderColor = settings.PanelBackground;
            this.largeList.BackgroundStyle.BorderColor2 = settings.PanelBackground;
            this.largeList.BackgroundStyle.Border = DevComponents.DotNetBar.eStyleBorderType.None;
            this.largeList.BackgroundStyle.BackColor = settings.PanelBackground;
            this.largeList.BackgroundStyle.BackColor2 = settings.PanelBackground;

            this.detailsListView.BackColor = settings.BackGroundColor;

        }

        /// <summary>
        /// Shared click handler for the buttons in the list, large-list and thumbnail views; each
        /// loader puts the ToolItem in the button's Tag.
        /// </summary>
        private void ListItemPanel_Click(object sender, EventArgs e)
        {
            ToolItem t = (ToolItem)((BaseItem)sender).Tag;
            SelectTool(t);

        }
        /// <summary>
        /// The remove button's Tag holds the same ToolItem as the main button in its row.
        /// </summary>
        private void ListItemPanelRemove_Click(object sender, EventArgs e)
        {
            ToolItem t = (ToolItem)(((BaseItem)sender).Tag);
            RemoveTool(t);
        }

        /// <summary>
        /// The grid raises this event both when a row is selected and when the selection is
        /// cleared. The early return skips the clearing case, including the clear this handler does
        /// at its end.
        /// </summary>
        private void DetailsListView_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (detailsListView.SelectedItems.Count == 0)
            {
                return;
            }
            // The tool is taken from the focused row, which for a mouse click is the row just
            // selected.
            ToolItem t = (ToolItem)detailsListView.FocusedItem.Tag;
            SelectTool(t);
            // Clearing the selection and focus lets a click on the same row select it anew and
            // raise ToolSelected again. The event this clear raises stops at the count check.
            detailsListView.SelectedItems.Clear();
            detailsListView.FocusedItem = null;
        }


        #region Selections

        /// <summary>
        /// Availale views
        /// </summary>
        public enum viewTypes { list, largelist, thumbnails, details }

        /// <summary>
        /// Returns the CurrentView
        /// </summary>
        protected viewTypes CurrentView { get; set; }

        /// <summary>
        /// The current Filter
        /// </summary>
        public string CurrentFilter { get; set; }


        /// <summary>
        /// Hides all extra controls and makes the appropriate visible
        /// </summary>
        /// <param name="v"></param>
        public virtual void SetView(viewTypes v, ApplicationSettings settings)
        {
            // Passing null switches the view without restyling.
            if (settings != null)
            {
                ApplyUserSettings(settings);
            }

            // Every view is hidden first so that only the chosen one stays visible.
            detailsListView.Visible = false;
            listItemPanel.Visible = false;
            largeList.Visible = false;
            thumbItemPanel.Visible = false;

            Control ctrl = null;
            switch (v)
            {
                case viewTypes.details:
                    ctrl = detailsListView;
                    break;
                case viewTypes.list:
                    ctrl = listItemPanel;
                    break;
                case viewTypes.largelist:
                    ctrl = largeList;
                    break;
                case viewTypes.thumbnails:
                    ctrl = thumbItemPanel;
                    break;
            }

            ctrl.Dock = DockStyle.Fill;
            ctrl.Visible = true;

            // CurrentView must be set before LoadTools, because LoadTools picks its loader from
            // it; in the other order the previous view would be filled.
            CurrentView = v;
            LoadTools(this.Tools);
            // Pumps pending window messages so layout from the reload can run before ctrl.Height
            // is read below.
            Application.DoEvents();
            Application.DoEvents();
            this.Height = ctrl.Height;
        }

        /// <summary>
        /// Applies a filter to the tools (Name, description, long description)
        /// </summary>
        /// <param name="s">empty to remove the filter</param>
        /// <returns>always 0</returns>
        public virtual int SetFilter(string s)
        {
            // rv is never changed, so 0 is returned.
            int rv = 0;

            // The filter is lowercased once here and each tool field is lowercased in
            // ShowToolItem, so matching ignores case: "Dimmer" becomes "dimmer" and matches a
            // Description of "LED DIMMER".
            this.CurrentFilter = s.ToLower();
            LoadTools(this.Tools);
            // Takes listItemPanel's height whatever CurrentView is; AutoSizePanel uses the control
            // of the current view instead.
            this.Height = listItemPanel.Height;

            return rv;
        }

        /// <summary>
        /// Uses the same view-to-control mapping as SetView but only resizes, without reloading or
        /// restyling.
        /// </summary>
        public virtual void AutoSizePanel()
        {
            Control ctrl = null;

            switch (CurrentView)
            {
                case viewTypes.details:
                    ctrl = detailsListView;
                    break;
                case viewTypes.list:
                    ctrl = listItemPanel;
                    break;
                case viewTypes.largelist:
                    ctrl = largeList;
                    break;
                case viewTypes.thumbnails:
                    ctrl = thumbItemPanel;
                    break;
            }
                
            this.Height = ctrl.Height;
        }


        /// <summary>
        /// A null or empty filter shows every tool. Otherwise a tool is shown when its Name,
        /// Description or LongDescription contains the filter: with filter "rc", a tool named "RC9"
        /// passes through its Name.
        /// </summary>
        protected bool ShowToolItem(ToolItem tool)
        {
            if (!string.IsNullOrEmpty(CurrentFilter) )
            {
                if (tool.Name.ToLower().Contains(CurrentFilter) ||
                    tool.Description.ToLower().Contains(CurrentFilter) ||
                    tool.LongDescription.ToLower().Contains(CurrentFilter))
                {
                    return true;
                }
                return false;
            }

            return true;
        }
        #endregion

        #region Filling and selecting Tools
        /// <summary>
        /// Raises ToolSelected at once on the calling thread, with this selector as sender.
        /// </summary>
        protected void SelectTool(ToolItem tool)
        {
             ToolSelected(this, tool);
        }

        /// <summary>
        /// Raises ToolRemoved the same way, for a click on a row's remove button.
        /// </summary>
        protected void RemoveTool(ToolItem tool)
        {
            ToolRemoved(this, tool);
        }

        public virtual void LoadTools(List<ToolItem> tools)
        {
            this.Tools = tools;

            if (Sortable)
            {
                // string.Compare compares using the current culture, and the sort changes both the
                // caller's list and Tools, since they are the same object.
                tools.Sort((x, y) => string.Compare(x.Name, y.Name));
            }

            switch (CurrentView)
            {
                case viewTypes.details:
                    LoadTools_Details(tools);
                    break;
                case viewTypes.largelist:
                    LoadTools_LargeList(tools);
                    break;
                case viewTypes.thumbnails:
                    LoadTools_Thumbs(tools);
                    break;
                case viewTypes.list:
                    LoadTools_List(tools);
                    break;
            }


        }



        /// <summary>
        /// Each row is an ItemDockContainer holding the main button and, for a tool whose own
        /// CanRemove is true, a remove button docked on the right.
        /// </summary>
        protected virtual void LoadTools_List (List<ToolItem> tools)
        {
            ItemCount = 0;
            listItemPanel.BeginUpdate();
            listItemPanel.Items.Clear();

            foreach (ToolItem tool in tools)
            {
                if (ShowToolItem(tool))
                {
                    // Cloning the template carries over the style set in the designer; the
                    // template itself stays hidden.
                    ButtonItem btn = (ButtonItem)exampleBTN_List.Clone();
                    ItemDockContainer container = new ItemDockContainer();
                    // The main button is added last, so with LastChildFill it takes the width the
                    // remove button leaves.
                    container.LastChildFill = true;
                    if (tool.CanRemove)
                    {
                       
                        ButtonItem rem = new ButtonItem();
                        rem.ImagePaddingHorizontal = 6;
                        // The remove button shows a blank image until the pointer is over it or
                        // over its row's main button.
                        rem.Image = Resources.Empty16;
                        rem.HoverImage = Resources.DeletePin16;

                        rem.Tag = tool;
                        rem.Tooltip =  string.Format("Remove {0} ?", tool.Name);
                        rem.ColorTable = eButtonColor.BlueOrb;
                        rem.Click += ListItemPanelRemove_Click;
                        rem.MouseLeave += PinButton_MouseLeave;
                        rem.MouseEnter += PinButton_MouseEnter;

                        
                        

                        // Each button points to the other through CommandParameter, so the hover
                        // handlers can restyle the partner button.
                        btn.CommandParameter = rem;
                        rem.CommandParameter = btn;

                        container.SetDock(rem, eItemDock.Right);
                        container.SubItems.Add(rem);
                    }
                   
                    // Text choice: a "Recent" tool with a null Tag shows its Catalog. A product
                    // outside "Luminaires" with SeriesID above 0, or DataPath
                    // "LuminaireSymbolsDefault", shows "Label : Catalog". Any other tool shows its
                    // Name.
                    if (GroupName == "Recent" && tool.Tag == null)
                    {
                        btn.Text = tool.Product.Catalog;
                    }
                    else if (tool.Product != null && 
                        (GroupName != "Luminaires") && 
                        ((tool.Product.SeriesID > 0) || (tool.Product.DataPath == "LuminaireSymbolsDefault")))
                    {
                        btn.Text = string.Format("{0} : {1}", tool.Product.Label, tool.Product.Catalog);
                    }
                    else
                    {
                        btn.Text = string.Format("{0}", tool.Name);
                    }
                    btn.Visible = true;
                    // The quantity is appended to whichever text was chosen: Label "A1", Catalog
                    // "X" and Quantity 3 give "A1 : X (3)".
                    if (tool.Quantity > 0)
                    {
                        btn.Text = string.Format("{0} ({1})", btn.Text, tool.Quantity);
                    }

                    btn.Tag = tool;

                    btn.ImageFixedSize = new Size(16, 16);
                    btn.ColorTable = eButtonColor.OrangeWithBackground;
                    // A missing image is replaced on the ToolItem itself, so the placeholder stays
                    // with the tool after the load.
                    if (tool.Image16x16 == null)
                    {
                        tool.Image16x16 = Resources.Empty16;
                    }
                    btn.Image = tool.Image16x16;
                    btn.Click += ListItemPanel_Click;
                    btn.MouseLeave += Btn_MouseLeave;
                    btn.MouseEnter += Btn_MouseEnter;

                    container.SetDock(btn, eItemDock.Fill);
                    container.SubItems.Add(btn);

                    listItemPanel.Items.Add(container);
                    ItemCount++;
                    
                }
            }
            listItemPanel.EndUpdate();
            // AutoSize is turned on after EndUpdate so the panel grows to fit its new rows.
            this.listItemPanel.AutoSize = true;
        }

        /// <summary>
        /// Hovering the main button shows the delete image on its partner remove button;
        /// Btn_MouseLeave puts the blank image back.
        /// </summary>
        private void Btn_MouseEnter(object sender, EventArgs e)
        {
            ButtonItem btn = (ButtonItem)sender;

            if (btn.CommandParameter != null)
            {
                ((ButtonItem)btn.CommandParameter).Image = Resources.DeletePin16;
            }
        }

        private void Btn_MouseLeave(object sender, EventArgs e)
        {
            ButtonItem btn = (ButtonItem)sender;

            if (btn.CommandParameter != null)
            {
                ((ButtonItem)btn.CommandParameter).Image = Resources.Empty16;
            }
            // Repaints the panel so the restored image is drawn.
            listItemPanel.Invalidate();
        }

        /// <summary>
        /// Hovering the remove button changes its partner main button to the Orange color table;
        /// PinButton_MouseLeave restores OrangeWithBackground.
        /// </summary>
        private void PinButton_MouseEnter(object sender, EventArgs e)
        {
            ButtonItem btn = (ButtonItem)sender;

            if (btn.CommandParameter != null)
            {
                ((ButtonItem)btn.CommandParameter).ColorTable = eButtonColor.Orange;
            }
        }

        private void PinButton_MouseLeave(object sender, EventArgs e)
        {
            ButtonItem btn = (ButtonItem)sender;

            if (btn.CommandParameter != null)
            {
                ((ButtonItem)btn.CommandParameter).ColorTable = eButtonColor.OrangeWithBackground;
            }
            listItemPanel.Invalidate();
        }

        /// <summary>
        /// Fills the large list with two-line markup buttons.
        /// </summary>
        protected virtual void LoadTools_LargeList(List<ToolItem> tools)
        {
            ItemCount = 0;
            largeList.BeginUpdate();
            largeList.Items.Clear();

            foreach (ToolItem tool in tools)
            {
                if (ShowToolItem(tool))
                {
                    ButtonItem btn = (ButtonItem)example_LargeList.Clone();
                    btn.Visible = true;
                    if (tool.Quantity > 0)
                    {
                        // With Quantity above 0, the first line shows Description and quantity and
                        // the gray line shows LongDescription: "Dimmer (2)" above "Wall mount".
                        btn.Text = string.Format("{0} ({1})<br/><font color='gray'>{2}</font>", tool.Description, tool.Quantity, tool.LongDescription);
                    }
                    else
                    {
                        // Without a quantity, the first line shows Name and the gray line shows
                        // Description.
                        btn.Text = string.Format("{0}<br/><font color='gray'>{1}</font>", tool.Name, tool.Description);
                    }
                    btn.Tag = tool;
                    if (tool.Image32x32 == null)
                    {
                        tool.Image32x32 = Resources.empty32;
                    }
                    btn.Image = tool.Image32x32;
                    btn.Click += ListItemPanel_Click;
                    largeList.Items.Add(btn);
                    ItemCount++;

                }
            }
            largeList.EndUpdate();
            this.largeList.AutoSize = true;
        }

        /// <summary>
        /// Fills the thumbnail panel from the thumbnail template; a tool's quantity is shown in red
        /// after its Name.
        /// </summary>
        protected virtual void LoadTools_Thumbs(List<ToolItem> tools)
        {
            thumbItemPanel.BeginUpdate();
            thumbItemPanel.Items.Clear();
            ItemCount = 0;
            foreach (ToolItem tool in tools)
            {
                if (ShowToolItem(tool))
                {
                    ButtonItem btn = (ButtonItem)this.example_thumb.Clone();
                    btn.Visible = true;
                    btn.Tag = tool;

                    if (tool.Image32x32 == null)
                    {
                        tool.Image32x32 = Resources.empty32;
                    }
                    btn.Image = tool.Image32x32;

                    if (tool.Quantity > 0)
                    {
                        btn.Text = string.Format("{0} <font color='red'>({1})</font>", tool.Name, tool.Quantity);
                    }
                    else
                    {
                        btn.Text = tool.Name;
                    }
                    btn.Click += ListItemPanel_Click;
                    thumbItemPanel.Items.Add(btn);
                    ItemCount++;
                }
            }
            thumbItemPanel.EndUpdate();
            // With no tool left after filtering, AutoSize is turned off and the height set to 0 so
            // the thumbnail view collapses.
            if (ItemCount > 0)
            {
                this.thumbItemPanel.AutoSize = true;
            }
            else
            {
                this.thumbItemPanel.AutoSize = false;
                this.thumbItemPanel.Height = 0;
            }
        }

        /// <summary>
        /// Adds one grid row per shown tool, with Name, Description and LongDescription in the
        /// three columns.
        /// </summary>
        protected virtual void LoadTools_Details(List<ToolItem> tools)
        {
            ItemCount = 0;
            detailsListView.BeginUpdate();
            detailsListView.Items.Clear();

            foreach (ToolItem tool in tools)
            {
                if (ShowToolItem(tool))
                {
                    ButtonItem btn = (ButtonItem)this.example_thumb.Clone();
                    btn.Visible = true;
                    btn.Text = tool.Name;
                    btn.Tag = tool;

                    if (tool.Image32x32 == null)
                    {
                        tool.Image32x32 = Resources.empty32;
                    }
                    btn.Image = tool.Image32x32;

                    // The tooltip starts with Name and adds Description and LongDescription on new
                    // lines, each only when it is not empty.
                    btn.Tooltip = tool.Name;

                    if (!string.IsNullOrEmpty(tool.Description))
                    {
                        btn.Tooltip += Environment.NewLine + tool.Description;
                    }
                    if (!string.IsNullOrEmpty(tool.LongDescription))
                    {
                        btn.Tooltip += Environment.NewLine + tool.LongDescription;
                    }

                    ListViewItem item = new ListViewItem(tool.Name);
                    item.Tag = tool;
                    // The row takes the tooltip assembled on the cloned button.
                    item.ToolTipText = btn.Tooltip;
                    item.SubItems.Add(tool.Description);
                    item.SubItems.Add(tool.LongDescription);

                    btn.Click += ListItemPanel_Click;
                    detailsListView.Items.Add(item);
                    ItemCount++;
                }

            }
            detailsListView.EndUpdate();

            this.detailsListView.AutoSize = true;
        }
        #endregion
        #region UC Stuff
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            // Managed components are released only when disposing is true; base.Dispose runs in
            // both cases.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseToolboxSelector));
            this.detailsListView = new DevComponents.DotNetBar.Controls.ListViewEx();
            this.columnHeader1 = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnHeader2 = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.columnHeader3 = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.listItemPanel = new DevComponents.DotNetBar.ItemPanel();
            this.thumbItemPanel = new DevComponents.DotNetBar.ItemPanel();
            this.largeList = new DevComponents.DotNetBar.ItemPanel();
            this.examplePanel = new DevComponents.DotNetBar.ItemPanel();
            this.exampleBTN_List = new DevComponents.DotNetBar.ButtonItem();
            this.example_LargeList = new DevComponents.DotNetBar.ButtonItem();
            this.example_thumb = new DevComponents.DotNetBar.ButtonItem();
            this.buttonItem1 = new DevComponents.DotNetBar.ButtonItem();
            this.SuspendLayout();
            // 
            // detailsListView
            // 
            this.detailsListView.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            // 
            // 
            // 
            this.detailsListView.Border.BackColor = System.Drawing.Color.White;
            this.detailsListView.Border.BackColor2 = System.Drawing.Color.White;
            this.detailsListView.Border.Class = "ListViewBorder";
            this.detailsListView.Border.CornerType = DevComponents.DotNetBar.eCornerType.Rectangular;
            this.detailsListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader3});
            this.detailsListView.DisabledBackColor = System.Drawing.Color.Empty;
            this.detailsListView.ForeColor = System.Drawing.Color.White;
            this.detailsListView.Location = new System.Drawing.Point(4, 63);
            this.detailsListView.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.detailsListView.Name = "detailsListView";
            this.detailsListView.Size = new System.Drawing.Size(278, 123);
            this.detailsListView.TabIndex = 0;
            this.detailsListView.UseCompatibleStateImageBehavior = false;
            // 
            // listItemPanel
            // 
            this.listItemPanel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            // 
            // 
            // 
            this.listItemPanel.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.listItemPanel.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.listItemPanel.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.listItemPanel.BackgroundStyle.BorderColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.listItemPanel.BackgroundStyle.Class = "ItemPanel";
            this.listItemPanel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rectangular;
            this.listItemPanel.ContainerControlProcessDialogKey = true;
            this.listItemPanel.DragDropSupport = true;
            this.listItemPanel.ForeColor = System.Drawing.Color.White;
            this.listItemPanel.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.listItemPanel.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.listItemPanel.Location = new System.Drawing.Point(4, 192);
            this.listItemPanel.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.listItemPanel.Name = "listItemPanel";
            this.listItemPanel.ReserveLeftSpace = false;
            this.listItemPanel.Size = new System.Drawing.Size(278, 144);
            this.listItemPanel.Style = DevComponents.DotNetBar.eDotNetBarStyle.Windows7;
            this.listItemPanel.TabIndex = 0;
            this.listItemPanel.Text = "itemPanel1";
            // 
            // thumbItemPanel
            // 
            this.thumbItemPanel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            // 
            // 
            // 
            this.thumbItemPanel.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.thumbItemPanel.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.thumbItemPanel.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.thumbItemPanel.BackgroundStyle.BorderColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.thumbItemPanel.BackgroundStyle.Class = "ItemPanel";
            this.thumbItemPanel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rectangular;
            this.thumbItemPanel.ContainerControlProcessDialogKey = true;
            this.thumbItemPanel.DragDropSupport = true;
            this.thumbItemPanel.ForeColor = System.Drawing.Color.White;
            this.thumbItemPanel.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.thumbItemPanel.Location = new System.Drawing.Point(4, 534);
            this.thumbItemPanel.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.thumbItemPanel.MultiLine = true;
            this.thumbItemPanel.Name = "thumbItemPanel";
            this.thumbItemPanel.ReserveLeftSpace = false;
            this.thumbItemPanel.ResizeItemsToFit = false;
            this.thumbItemPanel.Size = new System.Drawing.Size(278, 138);
            this.thumbItemPanel.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            this.thumbItemPanel.TabIndex = 2;
            this.thumbItemPanel.Text = "itemPanel2";
            // 
            // largeList
            // 
            this.largeList.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            // 
            // 
            // 
            this.largeList.BackgroundStyle.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.largeList.BackgroundStyle.BackColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.largeList.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.largeList.BackgroundStyle.BorderColor2 = System.Drawing.Color.FromArgb(((int)(((byte)(45)))), ((int)(((byte)(45)))), ((int)(((byte)(48)))));
            this.largeList.BackgroundStyle.Class = "ItemPanel";
            this.largeList.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rectangular;
            this.largeList.ContainerControlProcessDialogKey = true;
            this.largeList.DragDropSupport = true;
            this.largeList.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.largeList.ForeColor = System.Drawing.Color.White;
            this.largeList.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.largeList.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.largeList.Location = new System.Drawing.Point(4, 345);
            this.largeList.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.largeList.Name = "largeList";
            this.largeList.ReserveLeftSpace = false;
            this.largeList.Size = new System.Drawing.Size(278, 180);
            this.largeList.Style = DevComponents.DotNetBar.eDotNetBarStyle.VS2005;
            this.largeList.TabIndex = 3;
            this.largeList.Text = "itemPanel2";
            // 
            // examplePanel
            // 
            // 
            // 
            // 
            this.examplePanel.BackgroundStyle.BackColor = System.Drawing.Color.White;
            this.examplePanel.BackgroundStyle.BackColor2 = System.Drawing.Color.White;
            this.examplePanel.BackgroundStyle.Class = "ItemPanel";
            this.examplePanel.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Rectangular;
            this.examplePanel.ContainerControlProcessDialogKey = true;
            this.examplePanel.DragDropSupport = true;
            this.examplePanel.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.exampleBTN_List,
            this.example_LargeList,
            this.example_thumb});
            this.examplePanel.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
            this.examplePanel.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
            this.examplePanel.Location = new System.Drawing.Point(4, 682);
            this.examplePanel.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.examplePanel.Name = "examplePanel";
            this.examplePanel.ReserveLeftSpace = false;
            this.examplePanel.Size = new System.Drawing.Size(278, 195);
            this.examplePanel.TabIndex = 4;
            this.examplePanel.Text = "itemPanel1";
            // 
            // exampleBTN_List
            // 
            this.exampleBTN_List.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.exampleBTN_List.Image = ((System.Drawing.Image)(resources.GetObject("exampleBTN_List.Image")));
            this.exampleBTN_List.Name = "exampleBTN_List";
            this.exampleBTN_List.Text = " RPD1";
            this.exampleBTN_List.Visible = false;
            // 
            // example_LargeList
            // 
            this.example_LargeList.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.example_LargeList.Image = ((System.Drawing.Image)(resources.GetObject("example_LargeList.Image")));
            this.example_LargeList.ImageFixedSize = new System.Drawing.Size(32, 32);
            this.example_LargeList.Name = "example_LargeList";
            this.example_LargeList.Text = "<b>A1 - nCMPD</b><br/><font color=\'gray\'>WIRELESS WALL SITCH, LOAD CONTROLLER</fo" +
    "nt>";
            this.example_LargeList.Visible = false;
            // 
            // example_thumb
            // 
            this.example_thumb.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.example_thumb.Image = ((System.Drawing.Image)(resources.GetObject("example_thumb.Image")));
            this.example_thumb.ImageFixedSize = new System.Drawing.Size(56, 56);
            this.example_thumb.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
            this.example_thumb.Name = "example_thumb";
            this.example_thumb.Text = "RC9";
            this.example_thumb.Visible = false;
            // 
            // buttonItem1
            // 
            this.buttonItem1.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
            this.buttonItem1.Image = ((System.Drawing.Image)(resources.GetObject("buttonItem1.Image")));
            this.buttonItem1.Name = "buttonItem1";
            this.buttonItem1.Text = " RPD1";
            this.buttonItem1.Visible = false;
            // 
            // BaseToolboxSelector
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(144F, 144F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.White;
            this.Controls.Add(this.examplePanel);
            this.Controls.Add(this.largeList);
            this.Controls.Add(this.thumbItemPanel);
            this.Controls.Add(this.listItemPanel);
            this.Controls.Add(this.detailsListView);
            this.Font = new System.Drawing.Font("Segoe UI", 8.25F);
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.Name = "BaseToolboxSelector";
            this.Size = new System.Drawing.Size(286, 878);
            this.ResumeLayout(false);

        }

        private DevComponents.DotNetBar.Controls.ListViewEx detailsListView;
        private DevComponents.DotNetBar.ItemPanel listItemPanel;
        private DevComponents.DotNetBar.ItemPanel thumbItemPanel;
        /// <summary>
        /// These designer columns are removed from the grid by the constructor.
        /// </summary>
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private DevComponents.DotNetBar.ItemPanel largeList;
        private DevComponents.DotNetBar.ButtonItem buttonItem1;
        /// <summary>
        /// Holds the three template buttons and is hidden by ApplyUserSettings.
        /// </summary>
        private DevComponents.DotNetBar.ItemPanel examplePanel;
        /// <summary>
        /// Template cloned for each main button in the list view.
        /// </summary>
        private DevComponents.DotNetBar.ButtonItem exampleBTN_List;
        /// <summary>
        /// Template cloned for each button in the large-list view.
        /// </summary>
        private DevComponents.DotNetBar.ButtonItem example_LargeList;
        /// <summary>
        /// Template cloned by both the thumbnail and details loaders.
        /// </summary>
        private DevComponents.DotNetBar.ButtonItem example_thumb;

        #endregion

    }
}
