/*
 * Shows the project's product schedule in a SuperGrid with one row per counted product, and lets
 * the user edit, copy, delete, favourite and export products. FillTable is the central path: it
 * asks the ProductManager for counts filtered by the Controls, Luminaires and Wiring toggles and
 * by the design filter in Included, then builds groups according to SortType. Cell edits are
 * written straight back to Product objects, and the selected row decides which ribbon buttons are
 * enabled. ExcelExport queries the schedule again in the same grouping and writes a workbook
 * through Excel automation.
 */
using IXRARIX.BaseDesigner.Commands;
using IXRARIX.BaseDesigner.Drawing;
using IXRARIX.BaseDesigner.Information;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.BaseDesigner.Properties;
using IXRARIX.Common;
using IXRARIX.Project;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.DotNetBar.SuperGrid.Style;
using Application = Microsoft.Office.Interop.Excel.Application;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
  /// <summary>
  /// ShowSymbolEditor and btnExportToAGILE_Click are virtual and empty here, so symbol
  /// double-clicks only drop cached images and the Agile XML entry does nothing unless they are
  /// overridden.
  /// </summary>
  public class BaseScheduleDesigner : BaseDesigner
  {
    /// <summary>
    /// The product schedule used for queries, cell edits and new custom products. Some handlers
    /// read project.ProductSchedule directly instead, and ActivateDesigner reassigns this field
    /// from the project.
    /// </summary>
    protected ProductManager schedule;
    /// <summary>
    /// Grouping read by FillTable, ExcelExport and EnableSelectionUI. In this class it is set only
    /// by drpGroupBy_SelectedIndexChanged, so changing it elsewhere needs a FillTable call to show.
    /// </summary>
    public ProductManager.SortingType SortType;

    /// <summary>
    /// Index of the chosen drpDesignSelect entry. It starts at 0, which is the All Designs entry,
    /// and SetDesignDropdown uses it to reselect the same position after a rebuild.
    /// </summary>
    private int SelectedDesign;
    /// <summary>
    /// Design filter passed to the schedule queries. Null means every design, and otherwise it is a
    /// one-design list built in drpDesignSelect_SelectedIndexChanged.
    /// </summary>
    public List<Design> Included;

    private IContainer components;
    /// <summary>
    /// Plan symbol bitmaps keyed by product ID. ProductSymbolImage creates this dictionary and
    /// riserImgs together on first use, so both are null before any image has been drawn.
    /// </summary>
    protected Dictionary<int, Image> layoutImgs;
    /// <summary>
    /// Riser symbol bitmaps keyed by product ID. Entries are removed when a Riser cell is
    /// double-clicked, so the next fill draws them again.
    /// </summary>
    protected Dictionary<int, Image> riserImgs;

    /// <summary>
    /// Holds the four ribbon groups and carries the merge settings: tab text PROJECT, group name
    /// Project and tab index 2. It is created hidden on the designer's own surface.
    /// </summary>
    private DevComponents.DotNetBar.RibbonBarMergeContainer ribbonBarMerge2;
    internal DevComponents.DotNetBar.RibbonBar groupLayout;
    internal DevComponents.DotNetBar.ButtonItem buttonItem14;
    internal DevComponents.DotNetBar.ButtonItem buttonItem20;
    internal DevComponents.DotNetBar.RibbonBar groupImport;
    internal DevComponents.DotNetBar.ButtonItem btnExportToAGILE;
    internal DevComponents.DotNetBar.RibbonBar ribbonBar1;
    private DevComponents.DotNetBar.ItemContainer itemContainer1;
    private DevComponents.DotNetBar.ComboBoxItem drpDesignSelect;
    private DevComponents.DotNetBar.ComboBoxItem drpGroupBy;
    private DevComponents.DotNetBar.Controls.DataGridViewX dataGridViewX3;
    internal DevComponents.DotNetBar.RibbonBar groupAddGeneral;
    internal DevComponents.DotNetBar.ButtonItem btnWebsite;
    internal DevComponents.DotNetBar.ButtonItem btnControls;
    internal DevComponents.DotNetBar.ButtonItem btnLuminaires;
    internal DevComponents.DotNetBar.ButtonItem btnWiring;
    private DevComponents.Editors.ComboItem comboItem1;
    private DevComponents.Editors.ComboItem comboItem2;
    private DevComponents.Editors.ComboItem comboItem3;
    private DevComponents.Editors.ComboItem comboItem4;
    private DevComponents.Editors.ComboItem comboItem5;
    private DevComponents.Editors.ComboItem comboItem6;
    private DevComponents.Editors.ComboItem comboItem7;
    private DevComponents.Editors.ComboItem comboItem8;
    private DevComponents.Editors.ComboItem comboItem9;
    private DevComponents.Editors.ComboItem comboItem10;
    private DevComponents.Editors.ComboItem comboItem11;
    internal DevComponents.DotNetBar.ButtonItem btnDelete;
    internal DevComponents.DotNetBar.ButtonItem btnAddCustom;
    private DevComponents.DotNetBar.ButtonItem btnNewRelay;
    private DevComponents.DotNetBar.ButtonItem btnNewSensor;
    private DevComponents.DotNetBar.ButtonItem btnButtonStation;
    private DevComponents.DotNetBar.ButtonItem btnNewLuminaire;
    internal DevComponents.DotNetBar.ButtonItem btnCopy;
    private DevComponents.DotNetBar.ButtonItem btnExcel;
    private DevComponents.DotNetBar.ButtonItem btnExcelImgs;
    private DevComponents.DotNetBar.ButtonItem btnAgile;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn1;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn2;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn3;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn4;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn5;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn6;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn7;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn8;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn9;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn10;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn11;
    internal DevComponents.DotNetBar.ButtonItem btnAddFavorite;
    private DevComponents.DotNetBar.SuperGrid.GridColumn colEM;
    private DevComponents.Editors.ComboItem comboItem12;
    private DevComponents.DotNetBar.SuperGrid.GridColumn gridColumn12;
    internal DevComponents.DotNetBar.ButtonItem btnRefreshFromPDM;
    /// <summary>
    /// The schedule grid. The order of Columns.Add in InitializeComponent is the positional order
    /// FillTable writes cell values in.
    /// </summary>
    public DevComponents.DotNetBar.SuperGrid.SuperGridControl superGridControl1;
    /// <summary>
    /// Options listed under the Update Info split button. All three, together with btnProperties,
    /// start checked and toggle on click.
    /// </summary>
    public DevComponents.DotNetBar.ButtonItem btnIncludeDescription;
    public DevComponents.DotNetBar.ButtonItem btnIncludeSymbols;
    public DevComponents.DotNetBar.ButtonItem btnIncludePDF;
    private DevComponents.DotNetBar.SuperGrid.GridColumn PDF;
    internal DevComponents.DotNetBar.ButtonItem btnConnectionSettings;
    public DevComponents.DotNetBar.ButtonItem btnProperties;
    /// <summary>
    /// Its submenu is cleared and rebuilt from the Sensor Patterns folder by LoadSensorPatternUI on
    /// every activation.
    /// </summary>
    internal DevComponents.DotNetBar.ButtonItem btnLoadSensorPattern;

    /// <summary>
    /// Stays true until the first ActivateDesigner call, which is the only call that forces the
    /// grouping dropdown to By Product.
    /// </summary>
    protected bool isFirstTimeRefreshed = true;

    /// <summary>
    /// Builds the controls only. This constructor assigns no project, schedule or undo controller
    /// itself, and ActivateDesigner, FillTable and the handlers all use those.
    /// </summary>
    public BaseScheduleDesigner()
    {
      this.InitializeComponent();
    }

    /// <summary>
    /// InitializeComponent runs before the PDF column's editor type is replaced below, because that
    /// column does not exist until it has run.
    /// </summary>
    public BaseScheduleDesigner(string title, string summary, int id, Design design, IXRARIX.Project.Project project)
      : base(title, summary, id, design, project)
    {
      this.InitializeComponent();
      this.DesignerName = "schedule";
      // Undo history for this designer, created with the same argument 20 that ProjectDesigner
      // passes.
      this.UndoRedo = new UndoController(this, 20);
      this.schedule = project.ProductSchedule;
      this.project = project;

      // Replaces the combo editor set in InitializeComponent. ApplyDesignerSettings casts the PDF
      // column's EditControl to GridProductEditControl and relies on this.
      superGridControl1.PrimaryGrid.Columns["PDF"].EditorType = typeof(GridProductEditControl);
    }

    /// <summary>
    /// Icon for this designer, taken from the embedded schedule resource.
    /// </summary>
    public override Image DesignerIcon16
    {
      get
      {
        return Resources.schedule;
      }
    }

    /// <summary>
    /// Save and open read and write nothing for this designer, whatever the scratch directory or
    /// template flag.
    /// </summary>
    public override void SaveDesigner(string ScratchDirectory, bool SaveAsTemplate)
    {
    }

    public override void OpenDesigner(string ScratchDirectory, bool FromTemplate)
    {
    }

    /// <summary>
    /// Applies the background colour, themes the grid and both dropdowns from the project settings,
    /// and then passes the products path and font colour to the PDF column's editor.
    /// </summary>
    public override void ApplyDesignerSettings(ApplicationSettings settings)
    {
      this.BackColor = settings.BackGroundColor;

      project.settings.ThemeSuperGrid(superGridControl1);
      project.settings.ThemeControl(drpDesignSelect);
      project.settings.ThemeControl(drpGroupBy);

      // Set the document path for the pdf column
      GridProductEditControl prd = superGridControl1.PrimaryGrid.Columns["PDF"].EditControl as GridProductEditControl;
      prd.ProjectDataPath = project.Properties.ProjectProductsPath;
      prd.TextColor = settings.FontColor;
    }

    /// <summary>
    /// Runs each time the designer becomes active. It refetches the schedule, shows the shared
    /// toolbox with tools disabled, clears the three status slots and the copy, paste and
    /// properties UI, and then rebuilds the design list, the favourite submenu and the sensor
    /// pattern submenu.
    /// </summary>
    public override void ActivateDesigner()
    {
      // The schedule is read from the project again on every activation instead of keeping the
      // reference taken in the constructor.
      schedule = project.ProductSchedule;
      base.ActivateDesigner();
      // The product toolbox is set as this designer's ToolBoxPanel with its tools disabled.
      // btnDelete_Click later removes entries from this same panel and updates it.
      project.ProductToolBox.EnableTools(false);
      this.ToolBoxPanel = project.ProductToolBox;

      UI.RaiseUpdateUIStatus1("");
      UI.RaiseUpdateUIStatus2("");
      UI.RaiseUpdateUIStatus3("");

      UI.SetCopyPasteUI(false, false, false);
      UI.SetPropertiesUI(false);
      // Raises the undo state event so listeners read this designer's UndoController rather than
      // the previously active designer's.
      this.UndoRedo.RaiseUndoStateChanged();

      // Only the first activation forces By Product grouping. Later activations keep the user's
      // grouping and only rebuild the design list so added or renamed designs appear.
      if (isFirstTimeRefreshed)
      {
        // On the first activation the grid can be filled twice. Selecting the design entry fires
        // drpDesignSelect_SelectedIndexChanged, which calls FillTable, and the grouping index
        // change that follows calls it again.
        SetDesignDropdown();
        // Setting index 0 fires drpGroupBy_SelectedIndexChanged, which sets SortType to ByProduct
        // and refills the grid.
        drpGroupBy.SelectedIndex = 0;
        isFirstTimeRefreshed = false;
      }
      else
      {
        SetDesignDropdown();
      }

      // Favourite groups and pattern files are read again on every activation, so groups added or
      // files dropped in the folder appear without a restart.
      SetupAddFavBtn();
      LoadSensorPatternUI();
    }

    /// <summary>
    /// Rebuilds the favourite submenu from FavManager's groups, one entry per group, each wired to
    /// AddFav_Click. When FavManager is null the button keeps its previous submenu and handlers.
    /// </summary>
    private void SetupAddFavBtn()
    {
      if (project.FavManager != null)
      {
        string[] groups = project.FavManager.GetGroups();
        // Old entries are cleared first, so renamed or removed groups do not linger in the menu.
        btnAddFavorite.SubItems.Clear();
        foreach (string grp in groups)
        {
          DevComponents.DotNetBar.ButtonItem item = new DevComponents.DotNetBar.ButtonItem(grp, grp);
          item.Click += AddFav_Click;
          btnAddFavorite.SubItems.Add(item);
        }
        // With no favourite groups there is no submenu, so the button's own click adds the
        // favourite. AddFav_Click spots that case by the sender's text.
        if (groups.Length == 0)
        {
          // Removing before adding keeps exactly one AddFav_Click attached, however many times
          // activation runs.
          btnAddFavorite.Click -= AddFav_Click;
          btnAddFavorite.Click += AddFav_Click;
        }
        else
        {
          // When groups exist the main button's own click is detached, so only the submenu entries
          // add favourites.
          btnAddFavorite.Click -= AddFav_Click;
        }
      }
    }

    public override void RefreshDesigner()
    {
    }

    public override void UnloadDesigner()
    {
    }

    public override bool ExecuteCommand(int CommandID, CommandArgs OptionalCommandArgs)
    {
      return true;
    }

    /// <summary>
    /// Adds one control with fixed label, catalog, description and manufacturer to the schedule
    /// without refilling the grid, so it appears only after the next FillTable.
    /// </summary>
    public void AddTest()
    {
      var sensor = schedule.CreateControl("A");
      sensor.Label = "A";
      sensor.Catalog = "n RM6";
      sensor.ShortDescription =
        "High Bay 360° Sensor - Recessed Mount, Low Voltage, Passive Infrared (PIR)";
      sensor.Manufacturer = "nLight";
    }

    /// <summary>
    /// Sets the Tag, Enabled state and tooltips of the product buttons from the first selected row.
    /// Passing false turns all of those buttons off without looking at the selection.
    /// </summary>
    private void EnableSelectionUI(bool enabled)
    {
      if (enabled)
      {
        // Only the first selected row drives the buttons, and callers must make sure at least one
        // row is selected. A row without a ProductCount tag disables everything.
        ProductCount item = (ProductCount) superGridControl1.GetSelectedRows()[0].Tag;
        if (item != null)
        {
          // btnWebsite_Click opens whatever this tag holds.
          btnWebsite.Tag = item.product.ProductPageURL;
          btnWebsite.Enabled = !string.IsNullOrEmpty(item.product.ProductPageURL);

          // Update from PDM is offered only for controls with a positive product ID.
          btnRefreshFromPDM.Enabled = item.ProductID > 0 && item.product.Type == Product.ObjectType.Control;

          btnDelete.Tag = item.ProductID;

          // The whole ProductCount is kept here because btnConnectionSettings_Click reads the
          // product back from this tag rather than from the grid.
          btnConnectionSettings.Tag = item;
          // Wires have no connection rules, and btnConnectionSettings_Click checks this again.
          btnConnectionSettings.Enabled = !(item.product.Type == Product.ObjectType.Wire);

          // Copy, delete and favourite are enabled only in By Product grouping. In the other
          // groupings the tooltips say why they are off.
          if (SortType == ProductManager.SortingType.ByProduct)
          {
            btnAddFavorite.Enabled = btnCopy.Enabled = btnDelete.Enabled = true;
            btnDelete.Tooltip = "Remove product from schedule and all designs";
            btnCopy.Tooltip = "Duplicate a product definition";
            if (item.product.Type == Product.ObjectType.Luminaire)
            {
              // Sensor patterns apply only to luminaires, which matches the Luminaire check in
              // btnLoadSensorPattern_Click.
              btnLoadSensorPattern.Enabled = true;
            }
            else
            {
              btnLoadSensorPattern.Enabled = false;
            }
          }
          else
          {
            btnAddFavorite.Enabled = btnCopy.Enabled = btnDelete.Enabled = false;
            btnDelete.Tooltip = "Products can only be deleted when schedule is sorted by product";
            btnCopy.Tooltip = "Products can only be copied when schedule is sorted by product";
          }
        }
        else
        {
          btnRefreshFromPDM.Enabled = false;
          btnWebsite.Enabled = false;
          btnConnectionSettings.Enabled = false;
          btnLoadSensorPattern.Enabled = false;
          btnAddFavorite.Enabled = btnCopy.Enabled = btnDelete.Enabled = false;
        }
      }
      else
      {
        btnRefreshFromPDM.Enabled = false;
        btnWebsite.Enabled = false;
        btnConnectionSettings.Enabled = false;
        btnLoadSensorPattern.Enabled = false;
        btnAddFavorite.Enabled = btnCopy.Enabled = btnDelete.Enabled = false;
      }
    }

    private void SetDesignDropdown(int selectedIndex)
    {
      SetDesignDropdown();
    }

    /// <summary>
    /// Refills drpDesignSelect with All Designs, tagged -1, followed by one entry per
    /// non-print-packet design, tagged with its DesignID. Because print packets are skipped,
    /// dropdown positions do not line up with indices in project.Designs.
    /// </summary>
    private void SetDesignDropdown()
    {
      drpDesignSelect.Items.Clear();
      ComboBoxItem item2 = new ComboBoxItem("All Designs");
      item2.Tag = -1;
      item2.Text = "All Designs";
      drpDesignSelect.Items.Add(item2);

      var sel = 1;
      foreach (Design design in project.Designs)
      {
        // Print packets are not offered as a filter.
        if (!design.isPrintPacket)
        {
          ComboBoxItem item = new ComboBoxItem(design.Title);
          item.Tag = design.DesignID;
          item.Text = design.Title;

          sel++;
          drpDesignSelect.Items.Add(item);
        }
      }
      // Restores the earlier choice only while that index still exists. When the index changes,
      // drpDesignSelect_SelectedIndexChanged rebuilds Included and refills the grid.
      if (SelectedDesign < drpDesignSelect.Items.Count)
        drpDesignSelect.SelectedIndex = SelectedDesign;
    }

    /// <summary>
    /// Changes only the window caption, and the grid is not filtered by it. For example, a Design
    /// titled Level 1 gives "Schedule - [Level 1]".
    /// </summary>
    public void SetFilter(object obj)
    {
      string label = "Entire Project";
      if (obj is Zone)
        label = ((Zone) obj).Label;
      else if (obj is Design)
        label = ((Design) obj).Title;

      // Falls back to "Entire Project" for anything that is not a Zone or Design, including null.
      Text = string.Format("Schedule - [{0}]", label);
    }

    /// <summary>
    /// Rebuilds every grid row from scratch. It chooses the quantity query by SortType, appends the
    /// wire schedule, and then walks the ProductCount list once, opening a new outer group whenever
    /// the room, zone or design text changes and nesting child products under a group for their
    /// parent.
    /// </summary>
    protected void FillTable()
    {
      // Docks the grid to fill the designer before rows are added.
      superGridControl1_Resize(null, null);
      GridPanel globalPanel = superGridControl1.PrimaryGrid;
      // Clearing first keeps groups from the previous grouping from mixing with the new ones.
      globalPanel.Rows.Clear();

      // Row headers, group underlines and alternate row colouring are switched off on every fill,
      // whatever the designer set.
      globalPanel.ShowRowHeaders = false;
      globalPanel.ShowGroupUnderline = false;
      superGridControl1.PrimaryGrid.UseAlternateRowStyle = false;


      int timesColumn = 8;
      int projectColumn = 9;
      // Index 5 is the Qty column in the order the columns are added.
      int qtyColumn = 5;
      List<ProductCount> table = new List<ProductCount>();

      // The ID column is only shown when debugging is enabled in the user settings.
      superGridControl1.PrimaryGrid.Columns[0].Visible =
        this.project.settings.User.DebugEnabled;

      superGridControl1.PrimaryGrid.Columns[projectColumn].Visible = true;
      superGridControl1.PrimaryGrid.Columns[timesColumn].Visible = true;
      // Each branch produces a list of ProductCount items. Only the by-design and by-product
      // results are sorted here, and room and zone results keep the order the query returns.
      switch (this.SortType)
      {
        case ProductManager.SortingType.ByRoom:
          table = this.schedule.GetProjectQuantitiesByRoom(Included, btnControls.Checked, btnLuminaires.Checked, btnWiring.Checked);
          superGridControl1.PrimaryGrid.Columns[timesColumn].Visible = false;
          superGridControl1.PrimaryGrid.Columns[qtyColumn].CellStyles.Default.TextColor = Color.Gray;
          break;
        case ProductManager.SortingType.ByZone:
          table = this.schedule.GetProjectQuantitiesByZone(Included, btnControls.Checked, btnLuminaires.Checked, btnWiring.Checked);
          superGridControl1.PrimaryGrid.Columns[projectColumn].Visible = false;
          superGridControl1.PrimaryGrid.Columns[qtyColumn].CellStyles.Default.TextColor = Color.Gray;
          break;
        case ProductManager.SortingType.ByDesign:
          // Each design's table is sorted on its own and appended in design order, so rows arrive
          // grouped by design. Designs without a layout designer add nothing. With no design
          // filter every project design is walked.
          foreach (Design design in Included != null ? Included : project.Designs)
          {
            BaseDesigner activeLayout = design.GetLayoutDesigner();
            if (activeLayout != null)
            {
              // Quantities are counted per layout designer ID, so each design's rows carry that
              // design's own counts.
              var tempTable = this.schedule.GetProjectQuantities(activeLayout.DesignerID, btnControls.Checked, btnLuminaires.Checked, btnWiring.Checked);
              tempTable.Sort();
              table.AddRange(tempTable);
            }
          }
          break;
        default:
          table = this.schedule.GetProjectQuantities(Included, btnControls.Checked, btnLuminaires.Checked, btnWiring.Checked, true);
          table.Sort();
          break;
      }

      // Wire rows are always appended after the product rows, whatever the grouping.
      if (btnWiring.Checked)
      {
        // WireSchedule2 is called here without an argument, while ExcelExport passes true.
        var wireTable = project.Connections.WireSchedule2();
        if (wireTable != null && wireTable.Count > 0)
        {
          table.AddRange(wireTable);
        }
      }

      // productGroup is the current room, zone or design group, and wireGroup collects every wire
      // other than CAT5e. productGroups maps a parent product ID to the group holding its children
      // inside the current outer group.
      GridGroup productGroup = null;
      GridGroup wireGroup = null;
      Dictionary<int, GridGroup> productGroups = new Dictionary<int, GridGroup>();
      foreach (ProductCount item in table)
      {
        // Parent products get no row of their own. Their children are gathered by AddLuminaire
        // under a group titled with the parent's label.
        if (!item.IsParentProduct)
        {
          // Cell values are positional and must follow the column order set up in
          // InitializeComponent: ID, Label, Symbol, Riser, Image, Qty, Category, Catalog,
          // Description, EM, Manufacturer, PDF, Rooms, Zone. Cell 0 must hold the product ID,
          // because editing, deleting, copying, favouriting and sensor patterns all read it back
          // from there.
          GridRow r1 = new GridRow(item.ProductID, item.Label, ProductSymbolImage(item.product, true, 48), ProductSymbolImage(item.product, false, 48), ResizeImage(item.Image, 48, 48), item.Quantity, item.Category, item.Catalog, item.Description, item.product.IsEmergency, item.Manufacturer, PDFColText(item.product), item.RoomNames, item.ZoneNames);
          // A 64-pixel row leaves room for the 48-pixel symbol and image cells plus their 5-pixel
          // top margin.
          r1.RowHeight = 64;
          // EnableSelectionUI and the symbol double-click read this ProductCount back from Tag,
          // while edits, deletes and copies read the ID from cell 0.
          r1.Tag = item;
          if (item.product.Type.Equals(Product.ObjectType.Wire))
          {
            // CAT5e stock with per-length quantities becomes its own group with one row per
            // length. A wire labelled "CAT5e" that fails this test gets no row at all.
            if (item.Label == "CAT5e" && item.Catalog == "CAT5e" && item.QuantityDetail != null)
            {
              // Each qualifying CAT5e item gets its own group, titled with its catalog, added at
              // panel level outside any room, zone or design group.
              GridGroup wGroup = MakeGridGroup(item.Catalog); 
              bool symSet = false;
              // Lengths are listed shortest first. Only the first row carries the symbol images
              // and the 64 pixel height, and later rows are 24 pixels high. A length of 10 gives
              // the description "10' Pre terminated cable".
              foreach (double l in (from x in item.QuantityDetail.Keys orderby x select x))
              {
                GridRow r2 = null;
                if (!symSet)
                {
                  r2 = new GridRow(item.ProductID, item.Label, ProductSymbolImage(item.product, true, 48), ProductSymbolImage(item.product, false, 48), ResizeImage(item.Image, 48, 48), item.QuantityDetail[l], item.Category, ProductManager.Cat5Catalogs(l), string.Format("{0}' Pre terminated cable", l), false,  "", "", "NA", "NA");
                  symSet = true;
                  r2.RowHeight = 64;
                }
                else
                {
                  r2 = new GridRow(item.ProductID, item.Label, null, null, ResizeImage(item.Image, 48, 48), item.QuantityDetail[l], item.Category, ProductManager.Cat5Catalogs(l), string.Format("{0}' Pre terminated cable", l), false, "", "", "NA", "NA");
                  r2.RowHeight = 24;
                }
                r2.Tag = item;
                wGroup.Rows.Add(r2);
              }
              globalPanel.Rows.Add(wGroup);
            }
            else if (item.Label != "CAT5e")
            {
              if (wireGroup == null)
              {
                // Created on the first wire, so no empty Wiring group appears when the list has no
                // such wires. It sits at panel level in every grouping.
                wireGroup = MakeGridGroup("Wiring");
                globalPanel.Rows.Add(wireGroup);
              }
              // Wire rows also go through AddLuminaire, so a wire with a parent ID nests under its
              // parent's group in the same way as a product.
              AddLuminaire(globalPanel, wireGroup, productGroups, r1, item);
            }
          }
          else
          {
            // The room, zone and design branches differ only in which text (RoomNames, ZoneNames
            // or DesignNames) serves as the group key.
            if (SortType == ProductManager.SortingType.ByRoom)
            {
              if (productGroup == null)
              {
                productGroup = MakeGridGroup(item.RoomNames);
                globalPanel.Rows.Add(productGroup);
              }

              // A new group starts whenever the room text differs from the current group's text,
              // so the table must already come ordered by room or one room shows up as several
              // groups. Clearing productGroups keeps a parent group from collecting children of a
              // later room.
              if (productGroup.Text != item.RoomNames)
              {
                productGroup = MakeGridGroup(item.RoomNames);
                productGroups.Clear();
                globalPanel.Rows.Add(productGroup);
              }
              AddLuminaire(globalPanel, productGroup, productGroups, r1, item);
            }
            else if (SortType == ProductManager.SortingType.ByZone)
            {
              if (productGroup == null)
              {
                productGroup = MakeGridGroup(item.ZoneNames);
                globalPanel.Rows.Add(productGroup);
              }

              if (productGroup.Text != item.ZoneNames)
              {
                productGroup = MakeGridGroup(item.ZoneNames);
                productGroups.Clear();
                globalPanel.Rows.Add(productGroup);
              }
              AddLuminaire(globalPanel, productGroup, productGroups, r1, item);
            }
            else if (SortType == ProductManager.SortingType.ByDesign)
            {
              if (productGroup == null)
              {
                productGroup = MakeGridGroup(item.DesignNames);
                globalPanel.Rows.Add(productGroup);
              }

              if (productGroup.Text != item.DesignNames)
              {
                productGroup = MakeGridGroup(item.DesignNames);
                productGroups.Clear();
                globalPanel.Rows.Add(productGroup);
              }
              AddLuminaire(globalPanel, productGroup, productGroups, r1, item);
            }
            else
            {
              // By Product grouping has no outer group, so rows and parent groups sit directly on
              // the panel.
              AddLuminaire(globalPanel, null, productGroups, r1, item);
            }
          }
          // Each added row switches the selection buttons off, and the same call after the loop
          // also covers an empty table.
          this.EnableSelectionUI(false);
        }
      }
      // Row order comes from the table built above, and the grid is not asked to keep it sorted.
      this.superGridControl1.PrimaryGrid.KeepRowsSorted = false;
      EnableSelectionUI(false);

      // Colouring runs once the rows exist, because it reads each PDF cell's text.
      SetPDFColCellStyles();
    }

    /// <summary>
    /// Paints a PDF cell red when its text contains the "not selected" marker, and in the project
    /// font colour otherwise, so the colours follow any text change made through
    /// UpdateSpecSheetCellText.
    /// </summary>
    private void SetPDFColCellStyles()
    {
      // Walks only the panel's direct rows. Group entries are not GridRow and are passed over.
      foreach (var element in superGridControl1.PrimaryGrid.Rows)
      {
        GridRow row = element as GridRow;
        if (row != null)
        {
          GridCell cell = row.GetCell("PDF");
          // The "not selected" test matches the "Not Selected!" text returned by PDFColText,
          // case-insensitively. Changing either string breaks the red highlight.
          if (cell != null && cell.Value != null && cell.Value.ToString().ToLowerInvariant().Contains("not selected"))
          {
            cell.CellStyles.Default.TextColor = Color.Red;
          }
          else if (cell != null)
          {
            cell.CellStyles.Default.TextColor = project.settings.FontColor;
          }
        }
      }
    }

    /// <summary>
    /// Text for the Spec Sheet column: the product's SpecSheetFile when the schedule reports a
    /// sheet is selected, otherwise the marker that SetPDFColCellStyles turns red.
    /// </summary>
    private string PDFColText(Product product)
    {
      if (schedule.ProductHasSpecSheetSelected(product))
      {
        return product.SpecSheetFile;
      }
      else
      {
        return "Not Selected!";
      }    
    }

    /// <summary>
    /// Example: two children with ParentProductID 7 in the same room share one group titled with
    /// product 7's label, and the first of them creates that group. The caller owns productGroups
    /// and clears it when a new outer group starts.
    /// </summary>
    private void AddLuminaire(GridPanel panel, GridGroup group, Dictionary<int, GridGroup> productGroups, GridRow r1,
      ProductCount item)
    {
      // A ParentProductID of -1 or below means the product stands alone. Otherwise one group per
      // parent ID is created on the first child met. It is put inside the current group, or at
      // panel level when there is none.
      if (item.ParentProductID > -1)
      {
        if (!productGroups.ContainsKey(item.ParentProductID))
        {
          productGroups[item.ParentProductID] = MakeGridGroup(item.ParentProductID);
          if (group != null)
            group.Rows.Add(productGroups[item.ParentProductID]);
          else
            panel.Rows.Add(productGroups[item.ParentProductID]);
        }
        productGroups[item.ParentProductID].Rows.Add(r1);
      }
      else
      {
        if (group != null)
          group.Rows.Add(r1);
        else
          panel.Rows.Add(r1);
      }
    }

    /// <summary>
    /// Groups start expanded so their rows show without a click.
    /// </summary>
    private GridGroup MakeGridGroup(string s)
    {
      GridGroup group = new GridGroup();
      group.Expanded = true;
      group.Text = s;
      return group;
    }

    private GridGroup MakeGridGroup(int parent)
    {
      // Falls back to a placeholder title when the parent ID is not in the schedule, so the
      // children still show.
      Product parentProd = project.ProductSchedule.GetProduct(parent);
      GridGroup group = new GridGroup();
      if (parentProd != null)
        group.Text = parentProd.Label;
      else
        group.Text = "No parent found?!?";
      group.Expanded = true;
      return group;
    }

    /// <summary>
    /// Only a non-empty selection updates the buttons. When the selection becomes empty they keep
    /// their previous state.
    /// </summary>
    private void superGridControl1_SelectionChanged(object sender, GridEventArgs e)
    {
      if (e.GridPanel.SelectedRowCount > 0)
        EnableSelectionUI(true);
    }

    /// <summary>
    /// Each filter toggle refills the grid from the current Checked states of all three toggles.
    /// </summary>
    private void btnControls_Click(object sender, EventArgs e)
    {
      FillTable();
    }

    private void btnLuminaires_Click(object sender, EventArgs e)
    {
      FillTable();
    }

    private void btnWiring_Click(object sender, EventArgs e)
    {
      FillTable();
    }

    private void drpGroupBy_SelectedIndexChanged(object sender, EventArgs e)
    {
      // Indices follow the items of drpGroupBy: 0 By Product, 1 By Room, 2 By Zone. Any other
      // index, including 3 By Design, groups by design.
      if (drpGroupBy.SelectedIndex == 1)
        this.SortType = ProductManager.SortingType.ByRoom;
      else if (drpGroupBy.SelectedIndex == 2)
        this.SortType = ProductManager.SortingType.ByZone;
      else if (drpGroupBy.SelectedIndex == 0)
        this.SortType = ProductManager.SortingType.ByProduct;
      else
        this.SortType = ProductManager.SortingType.ByDesign;

      FillTable();
    }

    private void drpDesignSelect_SelectedIndexChanged(object sender, EventArgs e)
    {
      // The index is kept so SetDesignDropdown can select the same entry after it rebuilds the
      // list.
      SelectedDesign = drpDesignSelect.SelectedIndex;
      object selectedItem = ((ComboBox) drpDesignSelect.ComboBoxEx).SelectedItem;
      // With nothing selected, Included keeps its previous value and the grid is still refilled.
      if (selectedItem != null)
      {
        ComboBoxItem combo = (ComboBoxItem) selectedItem;
        // The "All Designs" entry carries -1 and means no filter, with Included null. Every other
        // entry carries its DesignID.
        if ((int) combo.Tag == -1)
        {
          this.Included = null;
        }
        else
        {
          Design design = project.Designs.Where(x => x.DesignID == (int) combo.Tag).FirstOrDefault();
          // A tag that matches no design leaves Included unchanged.
          if (design != null)
          {
            this.Included = new List<Design>();
            this.Included.Add(design);
          }
        }
      }
      FillTable();
    }

    /// <summary>
    /// Static helper used for the grid's image cells and for pictures pasted into Excel. Each call
    /// returns a new bitmap, which the caller owns.
    /// </summary>
    public static Bitmap ResizeImage(Image image, int width, int height)
    {
      if (image != null)
      {
        System.Drawing.Rectangle destRect = new System.Drawing.Rectangle(0, 0, width, height);
        // The result is stretched to exactly width by height, and the aspect ratio is not kept.
        Bitmap destImage = new Bitmap(width, height);
        // The new bitmap takes over the source's resolution metadata.
        destImage.SetResolution(image.HorizontalResolution, image.VerticalResolution);
        using (Graphics graphics = Graphics.FromImage(destImage))
        {
          // SourceCopy writes the source pixels, alpha included, over the blank bitmap instead of
          // blending with it.
          graphics.CompositingMode = CompositingMode.SourceCopy;
          graphics.CompositingQuality = CompositingQuality.HighQuality;
          graphics.InterpolationMode = InterpolationMode.HighQualityBicubic;
          graphics.SmoothingMode = SmoothingMode.HighQuality;
          graphics.PixelOffsetMode = PixelOffsetMode.HighQuality;
          using (ImageAttributes attributes = new ImageAttributes())
          {
            // Mirrored wrapping keeps the bicubic filter from sampling outside the source image,
            // which would otherwise leave a faint border along the edges.
            attributes.SetWrapMode(WrapMode.TileFlipXY);
            graphics.DrawImage(image, destRect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
          }
        }
        return destImage;
      }
      else
      {
        // A blank bitmap of the requested size keeps image cells and pasted pictures the same size
        // when there is no source.
        return new Bitmap(width, height);
      }
    }

    /// <summary>
    /// Renders a product's plan symbol (planSymbol true) or riser symbol to a square bitmap on
    /// white, or returns null when neither model symbol exists. A plan request for a product
    /// without a 2D symbol falls through to the riser branch and returns, and caches, the riser
    /// image.
    /// </summary>
    public Image ProductSymbolImage(Product aProduct, bool planSymbol, int size)
    {
      // Both caches are keyed by product ID alone, so the size of the first render is reused for
      // later calls. Entries are removed when a label changes or a symbol is edited.
      if (layoutImgs == null)
      {
        layoutImgs = new Dictionary<int, Image>();
        riserImgs = new Dictionary<int, Image>();
      }

      // A cache hit returns the same Image instance every time, so callers must not dispose what
      // they get back.
      if (planSymbol && layoutImgs.ContainsKey(aProduct.ID))
        return layoutImgs[aProduct.ID];
      else if (!planSymbol && riserImgs.ContainsKey(aProduct.ID))
        return riserImgs[aProduct.ID];
      else if (planSymbol && aProduct.Model2D != null && aProduct.Model2D.Symbol != null)
      {
        List<Entity> ents = new List<Entity>();
        ents.AddRange(aProduct.Model2D.Symbol);
        // Wires get no label. Other products get their label centred on the symbol's base point,
        // or on the origin when there are no bounds.
        if (aProduct.Type != Product.ObjectType.Wire)
        {
          var bounds = aProduct.Model2D.GetBounds();
          Text txt = new Text(10000);
          var labelPoint = new Vector3();
          if (bounds != null)
            labelPoint = bounds.Basepoint;
          txt.Basepoint = new Vector3(labelPoint.X, labelPoint.Y, 10);
          txt.Content = aProduct.Label;
          txt.HorizontalAlignment = IXRARIX.BaseDesigner.Drawing.Text.HAlign.Center;
          txt.VerticalAlignment = IXRARIX.BaseDesigner.Drawing.Text.VAlign.Center;
          txt.Color = Color.Black;
          txt.Font = new Font("Arial", .66f);
          ents.Add(txt);
        }
        Bitmap btmp = ToGDIimageHelper.CreateEntityImage(ents.ToArray(), size, Color.White, 1);
        layoutImgs[aProduct.ID] = btmp;
        return btmp;
      }
      else if (aProduct.RiserModel != null && aProduct.RiserModel.Symbol != null)
      {
        Bitmap btmp = ToGDIimageHelper.CreateEntityImage(aProduct.RiserModel.Symbol, size, Color.White, 2);
        riserImgs[aProduct.ID] = btmp;
        return btmp;
      }
      return null;
    }

    /// <summary>
    /// Writes an edited cell back to the product whose ID sits in cell 0, choosing the property by
    /// column name. Columns not named in the switch change nothing.
    /// </summary>
    private void superGridControl1_CellValueChanged(object sender, GridCellValueChangedEventArgs e)
    {
      // Cell 0 is the ID column, filled with ProductCount.ProductID in FillTable. Rows whose ID is
      // not in the schedule are ignored.
      int productID = (int) e.GridCell.GridRow.Cells[0].Value;
      Product product = schedule.GetProduct(productID);
      if (product != null)
      {
        string colname = e.GridCell.GridColumn.Name;
        switch (colname)
        {
          case "Label":
            // Wire labels are not changed here. The FillTable below still runs and puts the stored
            // label back into the cell.
            if (product.Type != Product.ObjectType.Wire)
            {
              // Besides updating the cached image, SetRefreshFlag tells every layout designer to
              // redraw the placed copies of this product with the new label.
              product.Label = (string)e.NewValue;
              SetRefreshFlag(product);
              // The plan symbol has the label drawn into it, so the cached image is dropped to
              // force a redraw with the new text.
              this.layoutImgs.Remove(product.ID); 
            }
            FillTable();
            break;
          case "Catalog":
            product.Catalog = (string) e.NewValue;
            break;
          case "Description":
            product.ShortDescription = (string) e.NewValue;
            break;
          case "EM":
            // The EM column uses a check box editor, so its new value arrives as a bool.
            product.IsEmergency = (bool)e.NewValue;
            break;
          case "Manufacturer":
            product.Manufacturer = (string) e.NewValue;
            break;
          case "Category":
            product.Category = (string) e.NewValue;
            break;
          case "PDF":
            // "select file" matches the "Select File..." entry offered by SetUpPDFSelectCombo,
            // compared case-insensitively. A manual sheet is only offered to products with a
            // DataPath. Any other value is looked up by filename among the product's linked spec
            // sheets.
            if (e.NewValue.ToString().ToLowerInvariant().Contains("select file") && !string.IsNullOrEmpty(product.DataPath))
            {
              using (OpenFileDialog dlg = new OpenFileDialog())
              {
                dlg.Title = "Select Specsheet PDF File";
                dlg.Multiselect = false;
                dlg.Filter = "PDF Files (.PDF)|*.PDF;";

                if (dlg.ShowDialog() == DialogResult.OK)
                {
                  // SetManualSpecSheet reports success as a bool, and the warning below is the
                  // only feedback when it fails.
                  bool isSuccess = schedule.SetManualSpecSheet(product, dlg.FileName);
                  if (!isSuccess)
                  {
                    UI.ShowMessageBox
                    (
                      "Spec Sheet Not Copied",
                      "Unable to set Spec Sheet. Product may not support custom specsheets",
                      MessageBoxButtons.OK,
                      MessageBoxIcon.Warning,
                      MessageBoxDefaultButton.Button1
                    );
                  }
                }
              }
            }
            else if (product.LinkedSpecSheetFiles != null)
            {
              foreach (ProductWebDocument file in product.LinkedSpecSheetFiles)
              {
                // The combo lists file names, so the match is made on Filename and the first
                // matching linked sheet is the one used.
                if (file.Filename == (string) e.NewValue)
                {
                  // Setting a linked sheet runs on a worker task, and the continuation refreshes
                  // the cell text once it has finished.
                  Task.Run(() => schedule.SetLinkedSpecSheet(product, file))
                    .ContinueWith(x => UpdateSpecSheetCellText(product, e.GridCell), TaskScheduler.FromCurrentSynchronizationContext());
                  break;
                }
              }
            }
            // Runs at once for every PDF edit, including a cancelled file dialog. The cell goes
            // back to the product's real sheet name or "Not Selected!" rather than keeping the
            // picked menu text.
            UpdateSpecSheetCellText(product, e.GridCell);
            break;
        }
      }
    }

    /// <summary>
    /// Writes the product's current sheet text into cell and recolours the PDF column.
    /// </summary>
    private void UpdateSpecSheetCellText(Product product, GridCell cell)
    {
      // The handler is detached while the cell is written. Otherwise this programmatic value
      // change would come back into superGridControl1_CellValueChanged and be treated as a new
      // spec sheet choice.
      superGridControl1.CellValueChanged -= superGridControl1_CellValueChanged;
      cell.Value = PDFColText(product);
      SetPDFColCellStyles();
      superGridControl1.CellValueChanged += superGridControl1_CellValueChanged;
    }

    /// <summary>
    /// Marks prod for refresh in every layout designer's entities and redraws each of those
    /// designers straight away.
    /// </summary>
    private void SetRefreshFlag(Product prod)
    {
      foreach (BaseDesigner designer in project.GetLayoutDesigners())
      {
        designer.designManager.Entities.SetRefreshFlag(prod);
        designer.RefreshDesigner();
      }
    }

    private void btnWebsite_Click(object sender, EventArgs e)
    {
      try
      {
        // Tag holds the URL set by EnableSelectionUI. A failure to open it shows a notification
        // instead of throwing.
        System.Diagnostics.Process.Start(btnWebsite.Tag.ToString());
      }
      catch (Exception)
      {
        UI.ShowNotificationBar("Cannot open website: " + btnWebsite.Tag.ToString(), "", "", AppUIController.MessageStyle.Info);
      }
    }

    private void superGridControl1_RowClick(object sender, GridRowClickEventArgs e)
    {
    }

    /// <summary>
    /// Collects the selected products, asks once for all of them, then removes each by ID from the
    /// schedule and by label from the toolbox.
    /// </summary>
    private void btnDelete_Click(object sender, EventArgs e)
    {
      // A set, so a product selected in several rows is handled once. Wires are refused with a
      // message each and never removed.
      HashSet<Product> toRemove = new HashSet<Product>();
      foreach (GridRow row in superGridControl1.GetSelectedRows())
      {
        // The cast expects cell 0 to hold the int product ID that FillTable writes there.
        int productID = (int) row.Cells[0].Value;
        Product product = project.ProductSchedule.GetProduct(productID);
        if (product != null)
        {
          string message = "Are you sure you want to remove this product from the schedule and anywhere its placed";
          if (product.Type == Product.ObjectType.Wire)
          {
            message = "You cannot delete a wire type from the schedule";
            UI.ShowMessageBox("Cannot Delete", message, MessageBoxButtons.OK,
              MessageBoxIcon.Information, System.Windows.Forms.MessageBoxDefaultButton.Button1);
          }
          else
          {
            toRemove.Add(product);
          }
        }
      }
      if (toRemove.Count > 0)
      {
        // The list starts with a line break so each "Label-Catalog" pair sits on its own line, for
        // example "A-n RM6".
        var typeList = System.Environment.NewLine;
        foreach (var prod in toRemove)
        {
          typeList += prod.Label + "-" + prod.Catalog + System.Environment.NewLine;
        }
        string message = string.Format("Are you sure you want to remove type {0} from the schedule and anywhere its placed?", typeList);
        DialogResult result = UI.ShowMessageBox(
              "Delete Product",
              message,
              System.Windows.Forms.MessageBoxButtons.YesNo,
              MessageBoxIcon.Warning,
              MessageBoxDefaultButton.Button1);

        if (result == DialogResult.Yes)
        {
          foreach (var prod in toRemove)
          {
            project.ProductSchedule.RemoveItem(prod.ID);
            ToolBoxPanel.RemoveByLabel(prod.Label);
          }
          // After removal the host is told the designer's properties changed, the toolbox is
          // updated and the deletion is logged.
          UI.RaiseDesignerPropsChanged(this);
          this.ToolBoxPanel.UpdateProjectTools();
          this.ToolBoxPanel.UpdateProjectTools();
          this.ToolBoxPanel.UpdateProjectTools();
          UI.AddLogEntry("", "ScheduleDeleteProduct", "");
        }
      }
      // The grid is refilled whatever the answer.
      this.FillTable();
    }

    private void superGridControl1_CellClick(object sender, GridCellClickEventArgs e)
    {
    }

    /// <summary>
    /// Fills a PDF combo editor with the current sheet name and the "Select File..." entry and tags
    /// it with the product. Products without a DataPath leave the editor as it was.
    /// </summary>
    private void SetUpPDFSelectCombo(Product prd, GridComboBoxExEditControl ctrl)
    {
      if (ctrl != null && prd != null)
      {
        if (!string.IsNullOrEmpty(prd.DataPath))
        {
          // Set tag with current product
          ctrl.Tag = prd;
          // The list is cleared first, so it holds only these two entries after each call.
          ctrl.Items.Clear();
          ctrl.Items.Add(prd.SpecSheetFile);
          ctrl.Items.Add("Select File...");
        }
      }
    }

    /// <summary>
    /// Empty here, so double-clicking a Symbol or Riser cell only drops the cached image unless
    /// this method is overridden.
    /// </summary>
    protected virtual void ShowSymbolEditor(Product product, ProductManager.SymbolVariation type,
      BaseDesigner schedule)
    {
    }

    #region Actions

    protected virtual void btnExportToAGILE_Click(object sender, EventArgs e)
    {
    }

    #endregion Actions

    #region Settings

    /// <summary>
    /// Read-only views of the three filter toggles.
    /// </summary>
    protected bool IncludeLuminaires
    {
      get { return this.btnLuminaires.Checked; }
    }

    protected bool IncludeControls
    {
      get { return this.btnControls.Checked; }
    }

    protected bool IncludeWires
    {
      get { return this.btnWiring.Checked; }
    }

    #endregion

    /// <summary>
    /// Each New Custom entry adds a product through the schedule and refills the grid so the new
    /// row appears. Controls pass an OccupancySensorProperties or RelayProperties object, or null
    /// for a button station.
    /// </summary>
    private void btnNewLuminaire_Click(object sender, EventArgs e)
    {
      schedule.AddNewCustomLuminaire();
      FillTable();
    }

    private void btnButtonStation_Click(object sender, EventArgs e)
    {
      schedule.AddNewCustomControl(null);
      FillTable();
    }

    private void btnNewSensor_Click(object sender, EventArgs e)
    {
      schedule.AddNewCustomControl(new OccupancySensorProperties());
      FillTable();
    }

    private void btnNewRelay_Click(object sender, EventArgs e)
    {
      schedule.AddNewCustomControl(new RelayProperties());
      FillTable();
    }

    /// <summary>
    /// Duplicates each selected product once, even when it is selected in several rows, then
    /// renames the copy against the whole schedule so its label is unused.
    /// </summary>
    private void btnCopy_Click(object sender, EventArgs e)
    {
      HashSet<Product> toDuplicate = new HashSet<Product>();
      foreach (GridRow row in superGridControl1.GetSelectedRows())
      {
        int productID = (int) row.Cells[0].Value;
        Product product = project.ProductSchedule.GetProduct(productID);
        if (product != null)
        {
          toDuplicate.Add(product);
        }
      }
      foreach (var item in toDuplicate)
      {
        // AddNewScheduleItem returns the new product, whose label is then replaced by a free one.
        Product newItem = project.ProductSchedule.AddNewScheduleItem(item);
        newItem.Label = DetermineNewLabel(project.ProductSchedule.GetSchedule(), newItem.Label);
      }
      FillTable();
    }

    private string DetermineNewLabel(IList<Product> lums, string start)
    {
      // Appends " (copy)" until the label is unused: "A" becomes "A (copy)", then "A (copy)
      // (copy)" if that is taken too.
      while (lums.FirstOrDefault(x => x.Label == start) != null)
      {
        start = start + " (copy)";
      }
      return start;
    }

    /// <summary>
    /// Writes the schedule in the current grouping and filters to a new workbook and saves it as
    /// fileName. Every export starts its own Excel instance through COM and quits it at the end.
    /// </summary>
    protected void ExcelExport(string fileName, bool showImages)
    {
      Application xcelApp = new Application();
      Microsoft.Office.Interop.Excel.Workbook workbook = xcelApp.Workbooks.Add(Type.Missing);

      // Excel's Sheets collection is 1-based, so index 1 is the first worksheet of the new
      // workbook.
      Microsoft.Office.Interop.Excel.Worksheet xlWorkSheet = (Microsoft.Office.Interop.Excel.Worksheet) workbook.Sheets[1];

      List<ProductCount> table = new List<ProductCount>();
      switch (this.SortType)
      {
        case ProductManager.SortingType.ByRoom:
          // Wires are left out of these queries because the wire schedule is added in full below.
          table = this.schedule.GetProjectQuantitiesByRoom(Included, btnControls.Checked, btnLuminaires.Checked, false);
          break;
        case ProductManager.SortingType.ByZone:
          table = this.schedule.GetProjectQuantitiesByZone(Included, btnControls.Checked, btnLuminaires.Checked, false);
          break;
        case ProductManager.SortingType.ByDesign:
          foreach (Design design in Included != null ? Included : project.Designs)
          {
            BaseDesigner activeLayout = design.GetLayoutDesigner();
            if (activeLayout != null)
            {
              var tempTable = this.schedule.GetProjectQuantities(activeLayout.DesignerID, btnControls.Checked, btnLuminaires.Checked,
                false, true);
              tempTable.Sort();
              table.AddRange(tempTable);
            }
          }
          break;
        default:
          // By-product rows are written in the order the query returns them.
          table = this.schedule.GetProjectQuantities(Included, btnControls.Checked, btnLuminaires.Checked,
            false, true);
          break;
      }

      if (btnWiring.Checked)
      {
        var wireTable = project.Connections.WireSchedule2(true);
        if (wireTable != null && wireTable.Count > 0)
        {
          table.AddRange(wireTable);
        }
      }


      // iL is the next worksheet row, counted from 1 as Excel does, and i is the next column
      // within that row.
      int iL = 1;

      // Holds the group text of the previous item, so a title row is written only when the text
      // changes.
      string last = "";
      // Stays -1 until a product row is written, which skips the AutoFit below for tables that
      // hold only per-length items or nothing.
      int ident = -1;

      foreach (ProductCount item in table)
      {
        int i = 1;
        if (iL == 1)//sets our headers
        {
          xlWorkSheet.Cells[iL, i++] = "Label";
          // Header columns here must match the order data rows write below: Label, Block, Image,
          // Quantity, Catalog, Description, Manufacturer. Rooms follows unless grouped by room,
          // and Zones unless grouped by zone. An empty table writes no header at all.
          if (showImages)
          {
            xlWorkSheet.Cells[iL, i++] = "Block";
            xlWorkSheet.Cells[iL, i++] = "Image";
          }
          xlWorkSheet.Cells[iL, i++] = "Quantity";
          xlWorkSheet.Cells[iL, i++] = "Catalog";
          xlWorkSheet.Cells[iL, i++] = "Description";
          xlWorkSheet.Cells[iL, i++] = "Manufacturer";
          if (this.SortType != ProductManager.SortingType.ByRoom)
            xlWorkSheet.Cells[iL, i++] = "Rooms";
          if (this.SortType != ProductManager.SortingType.ByZone)
            xlWorkSheet.Cells[iL, i++] = "Zones";
          iL++;
          i = 1;
        }

        // A title row is written in column 1 each time the group key changes, so rows must already
        // come grouped.
        if (this.SortType == ProductManager.SortingType.ByRoom)
        {
          if (last != item.RoomNames)
          {
            xlWorkSheet.Cells[iL, 1] = item.RoomNames;
            iL++;
            last = item.RoomNames;
          }
        }
        else if (this.SortType == ProductManager.SortingType.ByZone)
        {
          if (last != item.ZoneNames)
          {
            xlWorkSheet.Cells[iL, 1] = item.ZoneNames;
            iL++;
            last = item.ZoneNames;
          }
        }
        else if (this.SortType == ProductManager.SortingType.ByDesign)
        {
          if (last != item.DesignNames)
          {
            xlWorkSheet.Cells[iL, 1] = item.DesignNames;
            iL++;
            last = item.DesignNames;
          }
        }

        // Write row
        if (item.QuantityDetail != null)
        {
          // Items with per-length quantities get a catalog title row, then one row per length,
          // shortest first.
          xlWorkSheet.Cells[iL, 1] = item.Catalog;
          iL += 1;
          bool symSet = false;
          foreach (double l in (from x in item.QuantityDetail.Keys orderby x select x))
          {
            i = 1;
            // Every length row repeats the item's label in column 1.
            xlWorkSheet.Cells[iL, i++] = item.Label;

            if (showImages)
            {
              if (!symSet)
              {
                // Only the first length row of an item is made taller to hold the picture.
                xlWorkSheet.Cells[iL, i].RowHeight = 48;
                Image big = this.ProductSymbolImage(item.product, true, 48) ?? ResizeImage(null, 48, 48);
                // Pictures go in through the clipboard, so an export with images replaces whatever
                // the user had copied.
                Clipboard.SetImage(big);
                // The symbol goes in the Block column. The extra increment skips Image so Quantity
                // lands under its header.
                xlWorkSheet.Paste((Microsoft.Office.Interop.Excel.Range) xlWorkSheet.Cells[iL, i++], big);
                i++;
                symSet = true;
              }
              else
              {
                // Later length rows skip both picture columns.
                i += 2;
              }
            }
            // Length rows fill Quantity, Catalog, Description and Manufacturer, and leave Rooms
            // and Zones empty.
            xlWorkSheet.Cells[iL, i++] = item.QuantityDetail[l];
            xlWorkSheet.Cells[iL, i++] = ProductManager.Cat5Catalogs(l);
            xlWorkSheet.Cells[iL, i++] = string.Format("{0}' Pre terminated cable", l);
            xlWorkSheet.Cells[iL, i++] = item.Manufacturer;
            iL += 1;
          }
        }
        else
        {
          xlWorkSheet.Cells[iL, i++] = item.Label;
          if (showImages)
          {
            // Product rows are set to 42 high for their pictures.
            xlWorkSheet.Cells[iL, i].RowHeight = 42;
            {
              // A product without a symbol still gets a blank 48 by 48 picture, so the Block
              // column holds a shape on every product row.
              Image big = this.ProductSymbolImage(item.product, true, 48) ?? ResizeImage(null, 48, 48);
              Clipboard.SetImage(big);
              xlWorkSheet.Paste((Microsoft.Office.Interop.Excel.Range) xlWorkSheet.Cells[iL, i++], big);
            }
            // Without a product image the Image column stays empty but is still counted.
            if (item.Image != null)
            {
              // The product picture is stretched to 48 by 48, the same way as in the grid.
              Bitmap b = ResizeImage(item.Image, 48, 48);
              Clipboard.SetImage(b);
              xlWorkSheet.Paste((Microsoft.Office.Interop.Excel.Range) xlWorkSheet.Cells[iL, i++], b);
            }
            else
            {
              i++;
            }
          }
          xlWorkSheet.Cells[iL, i++] = item.Quantity;
          xlWorkSheet.Cells[iL, i++] = item.Catalog;
          xlWorkSheet.Cells[iL, i++] = item.Description;
          // Remembers the Manufacturer column for AutoFit: column 5 without images, 7 with.
          ident = i;
          xlWorkSheet.Cells[iL, i++] = item.Manufacturer;
          if (this.SortType != ProductManager.SortingType.ByRoom)
            xlWorkSheet.Cells[iL, i++] = item.RoomNames;
          if (this.SortType != ProductManager.SortingType.ByZone)
            xlWorkSheet.Cells[iL, i++] = item.ZoneNames;
          iL++;
        }
      }

      // Shapes are 1-based. Each pasted picture is nudged 6 points right and down, off the cell
      // border.
      for (int w = 1; w < xlWorkSheet.Shapes.Count + 1; w++)
      {
        xlWorkSheet.Shapes.Item(w).Top += 6;
        xlWorkSheet.Shapes.Item(w).Left += 6;
      }

      // EntireColumn makes the row number irrelevant, and the whole Manufacturer column is fitted
      // to its widest cell.
      if (ident > 0)
        xlWorkSheet.Cells[2, ident].EntireColumn.AutoFit();

      string savefilename = fileName;
      // A locked target is not overwritten. "_1", "_2" and so on are added until a free name is
      // found, each step adding to the last: sched.xls, sched_1.xls, sched_1_2.xls. If the path
      // holds more than one dot the loop stops and the locked name is kept.
      if (IXRARIX.Common.FileIO.IsFileLocked(new FileInfo(fileName)))
      {
        int i = 1;
        while (File.Exists(savefilename))
        {
          var split = savefilename.Split('.'); //if there is an extra "." in the path

          if (split.Length > 2)
            break;
          savefilename = split[0] + "_" + i;

          if (split.Length > 1)
            savefilename += "." + split[1];
          i++;
        }
      }
      else
      {
        // An existing unlocked file is deleted first so SaveAs meets no existing file.
        IXRARIX.Common.FileIO.DeleteFile(fileName);
      }
      ((Microsoft.Office.Interop.Excel._Workbook) workbook).SaveAs(savefilename
        , Microsoft.Office.Interop.Excel.XlFileFormat.xlWorkbookNormal
        , Type.Missing, Type.Missing, Type.Missing, Type.Missing
        , Microsoft.Office.Interop.Excel.XlSaveAsAccessMode.xlNoChange);
      ((Microsoft.Office.Interop.Excel._Workbook) workbook).Close(true);

      // Quit closes the Excel instance started at the top of the method.
      xcelApp.Quit();
      // Releasing the COM objects after Quit lets the Excel process end.
      if (Marshal.IsComObject(xcelApp)) Marshal.ReleaseComObject(xcelApp);
      if (Marshal.IsComObject(workbook)) Marshal.ReleaseComObject(workbook);
      if (Marshal.IsComObject(xlWorkSheet)) Marshal.ReleaseComObject(xlWorkSheet);
    }

    /// <summary>
    /// Exports without pictures. The log entry is also written when the save dialog is cancelled.
    /// </summary>
    private void btnExcel_Click(object sender, EventArgs e)
    {
      ExcelExport(false);
      UI.AddLogEntry("", "ScheduleExcelExport", "");
    }

    private void btnExcelImgs_Click(object sender, EventArgs e)
    {
      ExcelExport(true);
      UI.AddLogEntry("", "ScheduleExcelExportImgs", "");
    }

    /// <summary>
    /// Asks for a target .xls path and exports to it. Cancelling the dialog exports nothing.
    /// </summary>
    private void ExcelExport(bool showImages)
    {
      SaveFileDialog dlg = new SaveFileDialog();
      dlg.Title = "Export to Excel";
      // The .xls filter matches the xlWorkbookNormal format passed to SaveAs.
      dlg.Filter = "XLS Files (.xls)|*.xls;";
      if (dlg.ShowDialog() == DialogResult.OK)
      {
        try
        {
          ExcelExport(dlg.FileName, showImages);
        }
        catch
        {
          // Any failure reaches the caller as one generic exception.
          throw new Exception("Unable to create excel file!");
        }
      }
    }

    /// <summary>
    /// Adds the selected products to the favourite group named by the clicked submenu entry, and
    /// counts only those that AddFavorite reports as added.
    /// </summary>
    private void AddFav_Click(object sender, EventArgs e)
    {
      List<Product> items = new List<Product>();
      ButtonItem item1 = (ButtonItem) sender;
      foreach (GridRow row in superGridControl1.GetSelectedRows())
      {
        int id = (int) row.Cells[0].Value;
        Product prod = project.ProductSchedule.GetProduct(id);
        if (prod != null)
          items.Add(prod);
      }

      // For a submenu entry, the entry's text is the group name.
      string groupLabel = item1.Text;

      // The sender is the main button, meaning no group was picked. A "Favorites" group is created
      // and the label it returns is used. Rebuilding the button then gives it a submenu.
      if (item1.Text == btnAddFavorite.Text)
      {
        groupLabel = project.FavManager.AddSchedule("Favorites", new ProductManager(project));
        SetupAddFavBtn();
      }

      if (project.FavManager != null)
      {
        int cnt = 0;
        foreach (Product prod in items)
        {
          if (project.FavManager.AddFavorite(groupLabel, prod))
          {
            cnt++;
          }
        }
        // For example, with three products selected of which AddFavorite accepts two, the message
        // reads "Added 2 new products to favorite group 'Favorites'".
        UI.ShowMessageBox("Added Favorite", string.Format("Added {0} new products to favorite group '{1}'", cnt, groupLabel), MessageBoxButtons.OK,
          MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);

        // Favourites are saved even when nothing new was added.
        project.FavManager.SaveFavorites();
      }

      // Logged whether or not anything was added.
      UI.AddLogEntry("", "AddFavorite", "");
    }

    /// <summary>
    /// Keeps the grid at the origin and docked to fill the designer. FillTable also calls this
    /// before it adds rows.
    /// </summary>
    private void superGridControl1_Resize(object sender, EventArgs e)
    {
      this.superGridControl1.Location = new System.Drawing.Point(0, 0);
      this.superGridControl1.Dock = DockStyle.Fill;
    }

    private void BaseScheduleDesigner_Resize(object sender, EventArgs e)
    {
      superGridControl1_Resize(sender, e);
    }

    /// <summary>
    /// Opens the connection rules dialog for the product stored in the button's Tag by
    /// EnableSelectionUI, preloads its panel and connectivity properties, and writes them back on
    /// OK.
    /// </summary>
    private void btnConnectionSettings_Click(object sender, EventArgs e)
    {
      if (btnConnectionSettings.Tag != null && btnConnectionSettings.Tag is ProductCount)
      {
        ProductCount count = (ProductCount)btnConnectionSettings.Tag;
        Product product = count.product;

        if (product.Type != Product.ObjectType.Wire)
        {
          using (frmProductConnectivity form = new frmProductConnectivity())
          {
            form.StartPosition = FormStartPosition.CenterParent;
            ConnectivityProperties properties = product.GetProperty<ConnectivityProperties>();
            form.Text = product.Label + " Connection Rules";
            form.SetPanelProperties(product.GetProperty<PanelProperties>());
            form.SetConnectionProperties(properties);
            form.ApplySettings(project.settings);
            // Passing this makes the designer the dialog's owner, so CenterParent centres it on
            // the designer.
            if (form.ShowDialog(this) == DialogResult.OK)
            {
              ConnectivityProperties setProps = form.GetConnectionProperties();
              if (setProps != null)
              {
                // The existing ConnectivityProperties object is updated field by field rather than
                // replaced, so the product keeps the same instance.
                properties.WireConnectionRules = setProps.WireConnectionRules;
                properties.IsNetworkLevel = setProps.IsNetworkLevel;
                properties.IsnLight = setProps.IsnLight;
                properties.IsnLightAir = setProps.IsnLightAir;
              }
              // Panel properties are worked out again when the form keeps them, and removed
              // otherwise.
              if (form.HasPanelProperties)
              {
                product.DeterminePanelProperties();
              }
              else
              {
                product.RemoveProperty<PanelProperties>();
              }
            }
          }
        }
      }
    }

    private void BaseScheduleDesigner_Load(object sender, EventArgs e)
    {

    }

    /// <summary>
    /// Applies the chosen pattern file, or its removal, to every selected luminaire, and flags
    /// their placed inserts in each layout designer so the symbols are refreshed.
    /// </summary>
    private void btnLoadSensorPattern_Click(object sender, EventArgs e)
    {
      // Get dwg file path
      var item = sender as ButtonItem;
      // Only the menu entries built by LoadSensorPatternUI carry a string Tag: a .dwg path, or ""
      // for Remove Pattern.
      if (item != null && item.Tag != null && item.Tag is string)
      {
        string path = item.Tag.ToString();

        // Get schedule item
        List<Product> toSave = new List<Product>();
        // Products are gathered through cell 0 of each selected row into a list, so a product
        // selected in two rows is processed twice.
        foreach (GridRow row in superGridControl1.GetSelectedRows())
        {
          int productID = (int)row.Cells[0].Value;
          Product product = project.ProductSchedule.GetProduct(productID);
          if (product != null)
          {
            toSave.Add(product);
          }
        }


        // For each sel Product
        List<Task> tasks = new List<Task>();

        foreach (Product prod in toSave)
        {
          // Load pattern into product
          if (prod.Type == Product.ObjectType.Luminaire)
          {
            // An empty path removes the pattern, and an existing file is loaded on a worker task.
            // Products that are not luminaires are ignored.
            if (string.IsNullOrEmpty(path))
            {
              prod.RemoveProperty<OccupancySensorProperties>();
            }
            else if (File.Exists(path))
            {
              tasks.Add(Task.Run(() => project.ProductSchedule.LoadSensorPatternToProduct(path, prod)));
            }

            // Find the insert for the sensor pattern and do update on it
            foreach (var designer in project.GetLayoutDesigners())
            {
              // Get all inserts 
              ProductInsert[] inserts = designer.designManager.Entities.GetProductsByProductID(prod.ID);
              // Saved symbols are cleared and inserts flagged in every layout designer, so placed
              // copies redraw with the new pattern.
              designer.designManager.Entities.SensorPatternMgr.ClearSavedProductSymbol(prod.ID);
              foreach (var insert in inserts)
              {
                insert.refreshSymbol = true;
              }
            }
          }
        }
      }
    }

    /// <summary>
    /// Handles double-clicks on the Symbol (layout) and Riser (schematic) columns only. Other
    /// columns are ignored.
    /// </summary>
    private void superGridControl1_CellDoubleClick_1(object sender, GridCellDoubleClickEventArgs e)
    {
      if (e.GridCell.GridColumn.Name == "Symbol" || e.GridCell.GridColumn.Name == "Riser")
      {
        var selectedRows = this.superGridControl1.GetSelectedRows();
        if (selectedRows.Count > 0)
        {
          var item = (ProductCount)selectedRows[0].Tag;
          if (item != null)
          {
            var vari = e.GridCell.GridColumn.Name == "Symbol"
              ? ProductManager.SymbolVariation.Layout
              : ProductManager.SymbolVariation.Schematic;
            var prod = this.project.ProductSchedule.GetProduct(item.ProductID);
            // Uses the first selected row, not the clicked cell. The cached image is dropped so
            // the edited symbol is drawn again on the next fill.
            if (vari == ProductManager.SymbolVariation.Layout && this.layoutImgs != null && this.layoutImgs.ContainsKey(prod.ID))
              this.layoutImgs.Remove(prod.ID);
            else if (vari == ProductManager.SymbolVariation.Schematic && this.riserImgs != null && this.riserImgs.ContainsKey(prod.ID))
              this.riserImgs.Remove(prod.ID);

            this.ShowSymbolEditor(prod, vari, this);
          }
        }
      }
    }

    /// <summary>
    /// Lists the .dwg files of the Sensor Patterns folder under the common products path as submenu
    /// entries. Each entry shows the file name without extension and keeps the full path in Tag for
    /// btnLoadSensorPattern_Click.
    /// </summary>
    private void LoadSensorPatternUI()
    {
      // Get list of dwg files in folder
      string folder = Path.Combine(project.Properties.CommonProductsPath, "Sensor Patterns");
      btnLoadSensorPattern.SubItems.Clear();
      if (Directory.Exists(folder))
      {
        string[] files = Directory.GetFiles(folder);
        if (files != null)
        {
          // Filter dwg files
          foreach (string file in files)
          {
            // The extension is compared in lower case, so .DWG files are listed too.
            if (Path.GetExtension(file).ToLowerInvariant() == ".dwg")
            {
              ButtonItem item = new ButtonItem();
              item.Text = Path.GetFileNameWithoutExtension(file);
              item.Tag = file;
              item.Click += btnLoadSensorPattern_Click;
              btnLoadSensorPattern.SubItems.Add(item);
            }
          }
        }
      }
      if (btnLoadSensorPattern.SubItems.Count > 0)
      {
        // Sorted before Remove Pattern is added, so that entry always stays last.
        btnLoadSensorPattern.SubItems.Sort();
        ButtonItem item = new ButtonItem();
        item.Text = "Remove Pattern";
        item.Tag = "";
        item.Click += btnLoadSensorPattern_Click;
        btnLoadSensorPattern.SubItems.Add(item);

        btnLoadSensorPattern.Visible = true;
      }
      else
      {
        // Hidden when the folder is missing or holds no .dwg files.
        btnLoadSensorPattern.Visible = false;
      }
    }

    #region WinForm generated code

    /// <summary>
    /// Disposes the components container when disposing is true, then lets the base class release
    /// the controls.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
      if (disposing && this.components != null)
        this.components.Dispose();
      base.Dispose(disposing);
    }
    #endregion

    #region WinForm generated code

    /// <summary>
    /// Creates the ribbon groups, filter toggles, dropdowns and the 14 grid columns, and wires the
    /// grid, button and dropdown events. The order of Columns.Add here fixes the cell positions
    /// that FillTable and the cell handlers rely on.
    /// </summary>
    private void InitializeComponent()
    {
      DevComponents.DotNetBar.SuperGrid.Style.Padding padding1 = new DevComponents.DotNetBar.SuperGrid.Style.Padding();
      DevComponents.DotNetBar.SuperGrid.Style.Padding padding2 = new DevComponents.DotNetBar.SuperGrid.Style.Padding();
      DevComponents.DotNetBar.SuperGrid.Style.Padding padding3 = new DevComponents.DotNetBar.SuperGrid.Style.Padding();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseScheduleDesigner));
      System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
      System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
      System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
      DevComponents.DotNetBar.SuperGrid.Style.Padding padding4 = new DevComponents.DotNetBar.SuperGrid.Style.Padding();
      this.gridColumn1 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn2 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn3 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn4 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn5 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn6 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn7 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn8 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn9 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn10 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.gridColumn11 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.ribbonBarMerge2 = new DevComponents.DotNetBar.RibbonBarMergeContainer();
      this.groupAddGeneral = new DevComponents.DotNetBar.RibbonBar();
      this.btnWebsite = new DevComponents.DotNetBar.ButtonItem();
      this.btnConnectionSettings = new DevComponents.DotNetBar.ButtonItem();
      this.btnRefreshFromPDM = new DevComponents.DotNetBar.ButtonItem();
      this.btnIncludeDescription = new DevComponents.DotNetBar.ButtonItem();
      this.btnIncludeSymbols = new DevComponents.DotNetBar.ButtonItem();
      this.btnIncludePDF = new DevComponents.DotNetBar.ButtonItem();
      this.btnProperties = new DevComponents.DotNetBar.ButtonItem();
      this.btnLoadSensorPattern = new DevComponents.DotNetBar.ButtonItem();
      this.ribbonBar1 = new DevComponents.DotNetBar.RibbonBar();
      this.btnControls = new DevComponents.DotNetBar.ButtonItem();
      this.btnLuminaires = new DevComponents.DotNetBar.ButtonItem();
      this.btnWiring = new DevComponents.DotNetBar.ButtonItem();
      this.itemContainer1 = new DevComponents.DotNetBar.ItemContainer();
      this.drpDesignSelect = new DevComponents.DotNetBar.ComboBoxItem();
      this.comboItem3 = new DevComponents.Editors.ComboItem();
      this.comboItem4 = new DevComponents.Editors.ComboItem();
      this.comboItem5 = new DevComponents.Editors.ComboItem();
      this.comboItem6 = new DevComponents.Editors.ComboItem();
      this.comboItem7 = new DevComponents.Editors.ComboItem();
      this.comboItem8 = new DevComponents.Editors.ComboItem();
      this.comboItem9 = new DevComponents.Editors.ComboItem();
      this.comboItem10 = new DevComponents.Editors.ComboItem();
      this.drpGroupBy = new DevComponents.DotNetBar.ComboBoxItem();
      this.comboItem1 = new DevComponents.Editors.ComboItem();
      this.comboItem2 = new DevComponents.Editors.ComboItem();
      this.comboItem11 = new DevComponents.Editors.ComboItem();
      this.comboItem12 = new DevComponents.Editors.ComboItem();
      this.groupLayout = new DevComponents.DotNetBar.RibbonBar();
      this.buttonItem14 = new DevComponents.DotNetBar.ButtonItem();
      this.buttonItem20 = new DevComponents.DotNetBar.ButtonItem();
      this.groupImport = new DevComponents.DotNetBar.RibbonBar();
      this.btnAddCustom = new DevComponents.DotNetBar.ButtonItem();
      this.btnButtonStation = new DevComponents.DotNetBar.ButtonItem();
      this.btnNewLuminaire = new DevComponents.DotNetBar.ButtonItem();
      this.btnNewRelay = new DevComponents.DotNetBar.ButtonItem();
      this.btnNewSensor = new DevComponents.DotNetBar.ButtonItem();
      this.btnExportToAGILE = new DevComponents.DotNetBar.ButtonItem();
      this.btnExcel = new DevComponents.DotNetBar.ButtonItem();
      this.btnExcelImgs = new DevComponents.DotNetBar.ButtonItem();
      this.btnAgile = new DevComponents.DotNetBar.ButtonItem();
      this.btnCopy = new DevComponents.DotNetBar.ButtonItem();
      this.btnDelete = new DevComponents.DotNetBar.ButtonItem();
      this.btnAddFavorite = new DevComponents.DotNetBar.ButtonItem();
      this.dataGridViewX3 = new DevComponents.DotNetBar.Controls.DataGridViewX();
      this.superGridControl1 = new DevComponents.DotNetBar.SuperGrid.SuperGridControl();
      this.gridColumn12 = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.colEM = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.PDF = new DevComponents.DotNetBar.SuperGrid.GridColumn();
      this.ribbonBarMerge2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.dataGridViewX3)).BeginInit();
      this.SuspendLayout();
      // 
      // gridColumn1
      // 
      this.gridColumn1.AllowEdit = false;
      this.gridColumn1.Name = "ID";
      this.gridColumn1.Width = 20;
      // 
      // gridColumn2
      // 
      this.gridColumn2.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.TopCenter;
      this.gridColumn2.Name = "Label";
      this.gridColumn2.Width = 70;
      // 
      // gridColumn3
      // 
      this.gridColumn3.AllowEdit = false;
      this.gridColumn3.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.MiddleCenter;
      padding1.Left = 8;
      padding1.Top = 5;
      this.gridColumn3.CellStyles.Default.Margin = padding1;
      this.gridColumn3.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None;
      this.gridColumn3.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridImageEditControl);
      this.gridColumn3.Name = "Symbol";
      this.gridColumn3.Width = 64;
      // 
      // gridColumn4
      // 
      this.gridColumn4.AllowEdit = false;
      padding2.Left = 8;
      padding2.Top = 5;
      this.gridColumn4.CellStyles.Default.Margin = padding2;
      this.gridColumn4.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None;
      this.gridColumn4.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridImageEditControl);
      this.gridColumn4.Name = "Riser";
      this.gridColumn4.Width = 64;
      // 
      // gridColumn5
      // 
      this.gridColumn5.AllowEdit = false;
      padding3.Left = 8;
      padding3.Top = 5;
      this.gridColumn5.CellStyles.Default.Margin = padding3;
      this.gridColumn5.ColumnSortMode = DevComponents.DotNetBar.SuperGrid.ColumnSortMode.None;
      this.gridColumn5.EditorType = null;
      this.gridColumn5.Name = "Image";
      this.gridColumn5.RenderType = typeof(DevComponents.DotNetBar.SuperGrid.GridImageEditControl);
      this.gridColumn5.Width = 64;
      // 
      // gridColumn6
      // 
      this.gridColumn6.AllowEdit = false;
      this.gridColumn6.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.TopCenter;
      this.gridColumn6.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridLabelXEditControl);
      this.gridColumn6.Name = "Qty";
      this.gridColumn6.Width = 50;
      // 
      // gridColumn7
      // 
      this.gridColumn7.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
      this.gridColumn7.MinimumWidth = 20;
      this.gridColumn7.Name = "Catalog";
      this.gridColumn7.Width = 200;
      // 
      // gridColumn8
      // 
      this.gridColumn8.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.FillToFit;
      this.gridColumn8.MinimumWidth = 100;
      this.gridColumn8.Name = "Description";
      this.gridColumn8.ResizeMode = DevComponents.DotNetBar.SuperGrid.ColumnResizeMode.Grow;
      // 
      // gridColumn9
      // 
      this.gridColumn9.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill;
      this.gridColumn9.HeaderText = "Manufacturer";
      this.gridColumn9.MinimumWidth = 25;
      this.gridColumn9.Name = "Manufacturer";
      this.gridColumn9.Width = 150;
      // 
      // gridColumn10
      // 
      this.gridColumn10.AllowEdit = false;
      this.gridColumn10.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridLabelXEditControl);
      this.gridColumn10.HeaderText = "Rooms";
      this.gridColumn10.Name = "Rooms";
      // 
      // gridColumn11
      // 
      this.gridColumn11.AllowEdit = false;
      this.gridColumn11.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridLabelXEditControl);
      this.gridColumn11.HeaderText = "Zones";
      this.gridColumn11.Name = "Zone";
      //
      // ribbonBarMerge2
      // 
      this.ribbonBarMerge2.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.ribbonBarMerge2.Controls.Add(this.groupAddGeneral);
      this.ribbonBarMerge2.Controls.Add(this.ribbonBar1);
      this.ribbonBarMerge2.Controls.Add(this.groupLayout);
      this.ribbonBarMerge2.Controls.Add(this.groupImport);
      this.ribbonBarMerge2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      this.ribbonBarMerge2.Location = new System.Drawing.Point(18, 19);
      this.ribbonBarMerge2.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
      this.ribbonBarMerge2.MergeRibbonGroupName = "Project";
      this.ribbonBarMerge2.MergeRibbonTabItemIndex = 2;
      this.ribbonBarMerge2.Name = "ribbonBarMerge2";
      this.ribbonBarMerge2.RibbonTabText = "PROJECT";
      this.ribbonBarMerge2.Size = new System.Drawing.Size(1410, 142);
      this.ribbonBarMerge2.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBarMerge2.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBarMerge2.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBarMerge2.TabIndex = 15;
      this.ribbonBarMerge2.Tag = "controls";
      this.ribbonBarMerge2.Visible = false;
      // 
      // groupAddGeneral
      // 
      this.groupAddGeneral.AutoOverflowEnabled = true;
      this.groupAddGeneral.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupAddGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupAddGeneral.ContainerControlProcessDialogKey = true;
      this.groupAddGeneral.Dock = System.Windows.Forms.DockStyle.Left;
      this.groupAddGeneral.DragDropSupport = true;
      this.groupAddGeneral.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnWebsite,
            this.btnConnectionSettings,
            this.btnRefreshFromPDM,
            this.btnLoadSensorPattern});
      this.groupAddGeneral.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.groupAddGeneral.Location = new System.Drawing.Point(927, 0);
      this.groupAddGeneral.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
      this.groupAddGeneral.Name = "groupAddGeneral";
      this.groupAddGeneral.Size = new System.Drawing.Size(356, 142);
      this.groupAddGeneral.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.groupAddGeneral.TabIndex = 58;
      this.groupAddGeneral.Text = "Product Links";
      this.groupAddGeneral.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupAddGeneral.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      // 
      // btnWebsite
      // 
      this.btnWebsite.AutoExpandOnClick = true;
      this.btnWebsite.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnWebsite.CommandParameter = "";
      this.btnWebsite.Image = ((System.Drawing.Image)(resources.GetObject("btnWebsite.Image")));
      this.btnWebsite.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnWebsite.Name = "btnWebsite";
      this.btnWebsite.Stretch = true;
      this.btnWebsite.SubItemsExpandWidth = 14;
      this.btnWebsite.Text = "Website";
      this.btnWebsite.Tooltip = "View Website";
      this.btnWebsite.Click += new System.EventHandler(this.btnWebsite_Click);
      // 
      // btnConnectionSettings
      // 
      this.btnConnectionSettings.AutoExpandOnClick = true;
      this.btnConnectionSettings.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnConnectionSettings.CommandParameter = "";
      this.btnConnectionSettings.Image = ((System.Drawing.Image)(resources.GetObject("btnConnectionSettings.Image")));
      this.btnConnectionSettings.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnConnectionSettings.Name = "btnConnectionSettings";
      this.btnConnectionSettings.Stretch = true;
      this.btnConnectionSettings.SubItemsExpandWidth = 14;
      this.btnConnectionSettings.Text = "Connection Rules";
      this.btnConnectionSettings.Tooltip = "How can a product be wired";
      this.btnConnectionSettings.Click += new System.EventHandler(this.btnConnectionSettings_Click);
      // 
      // btnRefreshFromPDM
      // 
      this.btnRefreshFromPDM.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnRefreshFromPDM.CommandParameter = "";
      this.btnRefreshFromPDM.Image = global::IXRARIX.BaseDesigner.Properties.Resources.database_refresh;
      this.btnRefreshFromPDM.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnRefreshFromPDM.Name = "btnRefreshFromPDM";
      this.btnRefreshFromPDM.SplitButton = true;
      this.btnRefreshFromPDM.Stretch = true;
      this.btnRefreshFromPDM.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnIncludeDescription,
            this.btnIncludeSymbols,
            this.btnIncludePDF,
            this.btnProperties});
      this.btnRefreshFromPDM.SubItemsExpandWidth = 14;
      this.btnRefreshFromPDM.Text = "Update Info";
      this.btnRefreshFromPDM.Tooltip = "Refresh Product info from PDM";
      // 
      // btnIncludeDescription
      // 
      this.btnIncludeDescription.AutoCheckOnClick = true;
      this.btnIncludeDescription.Checked = true;
      this.btnIncludeDescription.Name = "btnIncludeDescription";
      this.btnIncludeDescription.Text = "Descriptions";
      this.btnIncludeDescription.Tooltip = "Get category & description ";
      // 
      // btnIncludeSymbols
      // 
      this.btnIncludeSymbols.AutoCheckOnClick = true;
      this.btnIncludeSymbols.Checked = true;
      this.btnIncludeSymbols.Name = "btnIncludeSymbols";
      this.btnIncludeSymbols.Text = "Symbols";
      this.btnIncludeSymbols.Tooltip = "Get latest dwg files";
      // 
      // btnIncludePDF
      // 
      this.btnIncludePDF.AutoCheckOnClick = true;
      this.btnIncludePDF.Checked = true;
      this.btnIncludePDF.Name = "btnIncludePDF";
      this.btnIncludePDF.Text = "Spec Sheet";
      this.btnIncludePDF.Tooltip = "Get current pdf";
      // 
      // btnProperties
      // 
      this.btnProperties.AutoCheckOnClick = true;
      this.btnProperties.Checked = true;
      this.btnProperties.Name = "btnProperties";
      this.btnProperties.Text = "Connection Rules";
      this.btnProperties.Tooltip = "Reset connection rules";
      // 
      // btnLoadSensorPattern
      // 
      this.btnLoadSensorPattern.AutoExpandOnClick = true;
      this.btnLoadSensorPattern.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnLoadSensorPattern.CommandParameter = "";
      this.btnLoadSensorPattern.Image = ((System.Drawing.Image)(resources.GetObject("btnLoadSensorPattern.Image")));
      this.btnLoadSensorPattern.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnLoadSensorPattern.Name = "btnLoadSensorPattern";
      this.btnLoadSensorPattern.Stretch = true;
      this.btnLoadSensorPattern.SubItemsExpandWidth = 14;
      this.btnLoadSensorPattern.Text = "Sensor Pattern";
      this.btnLoadSensorPattern.Tooltip = "Add a sensor pattern to a luminaire";
      // 
      // ribbonBar1
      // 
      this.ribbonBar1.AutoOverflowEnabled = true;
      this.ribbonBar1.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBar1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBar1.ContainerControlProcessDialogKey = true;
      this.ribbonBar1.Dock = System.Windows.Forms.DockStyle.Left;
      this.ribbonBar1.DragDropSupport = true;
      this.ribbonBar1.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnControls,
            this.btnLuminaires,
            this.btnWiring,
            this.itemContainer1});
      this.ribbonBar1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.ribbonBar1.Location = new System.Drawing.Point(491, 0);
      this.ribbonBar1.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
      this.ribbonBar1.Name = "ribbonBar1";
      this.ribbonBar1.Size = new System.Drawing.Size(436, 142);
      this.ribbonBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.ribbonBar1.TabIndex = 57;
      this.ribbonBar1.Text = "Filter";
      this.ribbonBar1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.ribbonBar1.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      // 
      // btnControls
      // 
      this.btnControls.AutoCheckOnClick = true;
      this.btnControls.CanCustomize = false;
      this.btnControls.Checked = true;
      this.btnControls.Command = this.designerCommand1;
      this.btnControls.CommandParameter = "1803";
      this.btnControls.Image = global::IXRARIX.BaseDesigner.Properties.Resources.controls;
      this.btnControls.ImagePaddingHorizontal = 10;
      this.btnControls.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnControls.Name = "btnControls";
      this.btnControls.SubItemsExpandWidth = 14;
      this.btnControls.Text = "&Controls";
      this.btnControls.Tooltip = "Include Controls";
      this.btnControls.Click += new System.EventHandler(this.btnControls_Click);
      // 
      // btnLuminaires
      // 
      this.btnLuminaires.AutoCheckOnClick = true;
      this.btnLuminaires.AutoExpandOnClick = true;
      this.btnLuminaires.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnLuminaires.Checked = true;
      this.btnLuminaires.Command = this.designerCommand1;
      this.btnLuminaires.CommandParameter = "1802";
      this.btnLuminaires.Image = global::IXRARIX.BaseDesigner.Properties.Resources.luminaires;
      this.btnLuminaires.ImagePaddingHorizontal = 10;
      this.btnLuminaires.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnLuminaires.Name = "btnLuminaires";
      this.btnLuminaires.ShowSubItems = false;
      this.btnLuminaires.SubItemsExpandWidth = 14;
      this.btnLuminaires.Text = "&Luminaires";
      this.btnLuminaires.Tooltip = "Include Luminaires";
      this.btnLuminaires.Click += new System.EventHandler(this.btnLuminaires_Click);
      // 
      // btnWiring
      // 
      this.btnWiring.AutoCheckOnClick = true;
      this.btnWiring.AutoExpandOnClick = true;
      this.btnWiring.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText;
      this.btnWiring.Checked = true;
      this.btnWiring.CommandParameter = "pagecopy";
      this.btnWiring.Image = global::IXRARIX.BaseDesigner.Properties.Resources.wires;
      this.btnWiring.ImagePaddingHorizontal = 10;
      this.btnWiring.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnWiring.Name = "btnWiring";
      this.btnWiring.SubItemsExpandWidth = 14;
      this.btnWiring.Text = "&Wiring";
      this.btnWiring.Tooltip = "Include Wires";
      this.btnWiring.Click += new System.EventHandler(this.btnWiring_Click);
      // 
      // itemContainer1
      // 
      this.itemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.itemContainer1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical;
      this.itemContainer1.Name = "itemContainer1";
      this.itemContainer1.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.drpDesignSelect,
            this.drpGroupBy});
      this.itemContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.itemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      // 
      // drpDesignSelect
      // 
      this.drpDesignSelect.ComboWidth = 160;
      this.drpDesignSelect.DropDownHeight = 106;
      this.drpDesignSelect.IsStandalone = true;
      this.drpDesignSelect.ItemHeight = 24;
      this.drpDesignSelect.Items.AddRange(new object[] {
            this.comboItem3,
            this.comboItem4,
            this.comboItem5,
            this.comboItem6,
            this.comboItem7,
            this.comboItem8,
            this.comboItem9,
            this.comboItem10});
      this.drpDesignSelect.Name = "drpDesignSelect";
      this.drpDesignSelect.Text = "Design Select";
      this.drpDesignSelect.SelectedIndexChanged += new System.EventHandler(this.drpDesignSelect_SelectedIndexChanged);
      // 
      // comboItem3
      // 
      this.comboItem3.ForeColor = System.Drawing.Color.White;
      this.comboItem3.Text = "test";
      // 
      // comboItem4
      // 
      this.comboItem4.ForeColor = System.Drawing.Color.White;
      this.comboItem4.Text = "test";
      // 
      // comboItem5
      // 
      this.comboItem5.ForeColor = System.Drawing.Color.White;
      this.comboItem5.Text = "test";
      // 
      // comboItem6
      // 
      this.comboItem6.ForeColor = System.Drawing.Color.White;
      this.comboItem6.Text = "test";
      // 
      // comboItem7
      // 
      this.comboItem7.ForeColor = System.Drawing.Color.White;
      this.comboItem7.Text = "test";
      // 
      // comboItem8
      // 
      this.comboItem8.ForeColor = System.Drawing.Color.White;
      this.comboItem8.Text = "test";
      // 
      // comboItem9
      // 
      this.comboItem9.ForeColor = System.Drawing.Color.White;
      this.comboItem9.Text = "test";
      // 
      // comboItem10
      // 
      this.comboItem10.ForeColor = System.Drawing.Color.White;
      this.comboItem10.Text = "test";
      // 
      // drpGroupBy
      // 
      this.drpGroupBy.ComboWidth = 160;
      this.drpGroupBy.DropDownHeight = 106;
      this.drpGroupBy.IsStandalone = true;
      this.drpGroupBy.ItemHeight = 24;
      this.drpGroupBy.Items.AddRange(new object[] {
            this.comboItem1,
            this.comboItem2,
            this.comboItem11,
            this.comboItem12});
      this.drpGroupBy.Name = "drpGroupBy";
      this.drpGroupBy.Text = "Grouping";
      this.drpGroupBy.SelectedIndexChanged += new System.EventHandler(this.drpGroupBy_SelectedIndexChanged);
      // 
      // comboItem1
      // 
      this.comboItem1.Text = "By Product ";
      // 
      // comboItem2
      // 
      this.comboItem2.Text = "By Room";
      // 
      // comboItem11
      // 
      this.comboItem11.Text = "By Zone";
      // 
      // comboItem12
      // 
      this.comboItem12.Text = "By Design";
      // 
      // groupLayout
      // 
      this.groupLayout.AutoOverflowEnabled = true;
      this.groupLayout.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupLayout.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupLayout.ContainerControlProcessDialogKey = true;
      this.groupLayout.Dock = System.Windows.Forms.DockStyle.Left;
      this.groupLayout.DragDropSupport = true;
      this.groupLayout.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItem14});
      this.groupLayout.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.groupLayout.Location = new System.Drawing.Point(338, 0);
      this.groupLayout.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
      this.groupLayout.Name = "groupLayout";
      this.groupLayout.Size = new System.Drawing.Size(153, 142);
      this.groupLayout.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.groupLayout.TabIndex = 56;
      this.groupLayout.Text = "Layout";
      this.groupLayout.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupLayout.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupLayout.Visible = false;
      // 
      // buttonItem14
      // 
      this.buttonItem14.AutoCollapseOnClick = false;
      this.buttonItem14.AutoExpandOnClick = true;
      this.buttonItem14.Image = ((System.Drawing.Image)(resources.GetObject("buttonItem14.Image")));
      this.buttonItem14.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.buttonItem14.Name = "buttonItem14";
      this.buttonItem14.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItem20});
      this.buttonItem14.Text = "View";
      // 
      // buttonItem20
      // 
      this.buttonItem20.Name = "buttonItem20";
      this.buttonItem20.Text = "ButtonItem11";
      // 
      // groupImport
      // 
      this.groupImport.AutoOverflowEnabled = true;
      this.groupImport.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupImport.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupImport.ContainerControlProcessDialogKey = true;
      this.groupImport.Dock = System.Windows.Forms.DockStyle.Left;
      this.groupImport.DragDropSupport = true;
      this.groupImport.Items.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnAddCustom,
            this.btnExportToAGILE,
            this.btnCopy,
            this.btnDelete,
            this.btnAddFavorite});
      this.groupImport.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.groupImport.Location = new System.Drawing.Point(0, 0);
      this.groupImport.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
      this.groupImport.Name = "groupImport";
      this.groupImport.Size = new System.Drawing.Size(338, 142);
      this.groupImport.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled;
      this.groupImport.TabIndex = 52;
      this.groupImport.Text = "Schedule";
      this.groupImport.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      this.groupImport.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square;
      // 
      // btnAddCustom
      // 
      this.btnAddCustom.AutoExpandOnClick = true;
      this.btnAddCustom.CommandParameter = "";
      this.btnAddCustom.Image = ((System.Drawing.Image)(resources.GetObject("btnAddCustom.Image")));
      this.btnAddCustom.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnAddCustom.Name = "btnAddCustom";
      this.btnAddCustom.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnButtonStation,
            this.btnNewLuminaire,
            this.btnNewRelay,
            this.btnNewSensor});
      this.btnAddCustom.Text = "New Custom";
      this.btnAddCustom.Tooltip = "Create a custom type not avialable in database";
      // 
      // btnButtonStation
      // 
      this.btnButtonStation.Name = "btnButtonStation";
      this.btnButtonStation.Text = "Button Station";
      this.btnButtonStation.Click += new System.EventHandler(this.btnButtonStation_Click);
      // 
      // btnNewLuminaire
      // 
      this.btnNewLuminaire.Name = "btnNewLuminaire";
      this.btnNewLuminaire.Text = "Luminaire";
      this.btnNewLuminaire.Click += new System.EventHandler(this.btnNewLuminaire_Click);
      // 
      // btnNewRelay
      // 
      this.btnNewRelay.Name = "btnNewRelay";
      this.btnNewRelay.Text = "Relay";
      this.btnNewRelay.Click += new System.EventHandler(this.btnNewRelay_Click);
      // 
      // btnNewSensor
      // 
      this.btnNewSensor.Name = "btnNewSensor";
      this.btnNewSensor.Text = "Sensor";
      this.btnNewSensor.Click += new System.EventHandler(this.btnNewSensor_Click);
      // 
      // btnExportToAGILE
      // 
      this.btnExportToAGILE.AutoExpandOnClick = true;
      this.btnExportToAGILE.CommandParameter = "exporttable";
      this.btnExportToAGILE.Image = ((System.Drawing.Image)(resources.GetObject("btnExportToAGILE.Image")));
      this.btnExportToAGILE.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnExportToAGILE.Name = "btnExportToAGILE";
      this.btnExportToAGILE.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.btnExcel,
            this.btnExcelImgs,
            this.btnAgile});
      this.btnExportToAGILE.Text = "Export";
      // 
      // btnExcel
      // 
      this.btnExcel.Name = "btnExcel";
      this.btnExcel.Text = "Excel";
      this.btnExcel.Click += new System.EventHandler(this.btnExcel_Click);
      // 
      // btnExcelImgs
      // 
      this.btnExcelImgs.Name = "btnExcelImgs";
      this.btnExcelImgs.Text = "Excel with Images";
      this.btnExcelImgs.Click += new System.EventHandler(this.btnExcelImgs_Click);
      // 
      // btnAgile
      // 
      this.btnAgile.Name = "btnAgile";
      this.btnAgile.Text = "Agile XML";
      this.btnAgile.Click += new System.EventHandler(this.btnExportToAGILE_Click);
      // 
      // btnCopy
      // 
      this.btnCopy.CommandParameter = "";
      this.btnCopy.Image = ((System.Drawing.Image)(resources.GetObject("btnCopy.Image")));
      this.btnCopy.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnCopy.Name = "btnCopy";
      this.btnCopy.Text = "Copy";
      this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
      // 
      // btnDelete
      // 
      this.btnDelete.CommandParameter = "";
      this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
      this.btnDelete.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnDelete.Name = "btnDelete";
      this.btnDelete.Text = "Delete";
      this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
      // 
      // btnAddFavorite
      // 
      this.btnAddFavorite.AutoExpandOnClick = true;
      this.btnAddFavorite.CommandParameter = "exporttable";
      this.btnAddFavorite.Image = ((System.Drawing.Image)(resources.GetObject("btnAddFavorite.Image")));
      this.btnAddFavorite.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top;
      this.btnAddFavorite.Name = "btnAddFavorite";
      this.btnAddFavorite.Text = "Add Favorite";
      // 
      // dataGridViewX3
      // 
      this.dataGridViewX3.BackgroundColor = System.Drawing.Color.FromArgb(45, 45, 48);
      this.dataGridViewX3.BorderStyle = System.Windows.Forms.BorderStyle.None;
      dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
      dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
      dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      dataGridViewCellStyle1.ForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
      dataGridViewCellStyle1.SelectionForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
      this.dataGridViewX3.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
      this.dataGridViewX3.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
      dataGridViewCellStyle2.BackColor = System.Drawing.Color.FromArgb(45, 45, 48);
      dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      dataGridViewCellStyle2.ForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
      dataGridViewCellStyle2.SelectionForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
      this.dataGridViewX3.DefaultCellStyle = dataGridViewCellStyle2;
      this.dataGridViewX3.EnableHeadersVisualStyles = false;
      this.dataGridViewX3.GridColor = System.Drawing.Color.FromArgb(208, 215, 229);
      this.dataGridViewX3.Location = new System.Drawing.Point(22, 129);
      this.dataGridViewX3.Name = "dataGridViewX3";
      dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
      dataGridViewCellStyle3.BackColor = System.Drawing.Color.White;
      dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
      dataGridViewCellStyle3.ForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
      dataGridViewCellStyle3.SelectionForeColor = System.Drawing.Color.White;
      dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
      this.dataGridViewX3.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
      this.dataGridViewX3.Size = new System.Drawing.Size(766, 149);
      this.dataGridViewX3.TabIndex = 17;
      this.dataGridViewX3.Visible = false;
      // 
      // superGridControl1
      // 
      this.superGridControl1.BackColor = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.AlternateColumnCellStyles.Default.BorderColor.Bottom = System.Drawing.Color.Gray;
      this.superGridControl1.DefaultVisualStyles.AlternateColumnCellStyles.Default.BorderThickness.Bottom = 1;
      this.superGridControl1.DefaultVisualStyles.AlternateRowCellStyles.Default.Background.Color1 = System.Drawing.Color.WhiteSmoke;
      this.superGridControl1.DefaultVisualStyles.AlternateRowCellStyles.Default.BorderColor.Bottom = System.Drawing.Color.Silver;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.TopLeft;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.AllowWrap = DevComponents.DotNetBar.SuperGrid.Style.Tbool.True;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.Background.Color1 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.Background.Color2 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.BorderPattern.Bottom = DevComponents.DotNetBar.SuperGrid.Style.LinePattern.None;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.Font = new System.Drawing.Font("Segoe UI", 8.25F);
      padding4.Bottom = 1;
      padding4.Left = 1;
      padding4.Right = 1;
      padding4.Top = 1;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.Padding = padding4;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Default.TextColor = System.Drawing.Color.Black;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Selected.Background.BackFillType = DevComponents.DotNetBar.SuperGrid.Style.BackFillType.RadialFromCenter;
      this.superGridControl1.DefaultVisualStyles.CellStyles.Selected.Background.Color1 = System.Drawing.Color.FromArgb(255, 241, 193);
      this.superGridControl1.DefaultVisualStyles.CellStyles.Selected.Background.Color2 = System.Drawing.Color.FromArgb(254, 227, 134);
      this.superGridControl1.DefaultVisualStyles.CellStyles.Selected.TextColor = System.Drawing.Color.Black;
      this.superGridControl1.DefaultVisualStyles.ColumnHeaderStyles.Default.Background.Color1 = System.Drawing.Color.FromArgb(64, 64, 64);
      this.superGridControl1.DefaultVisualStyles.ColumnHeaderStyles.Default.Font = new System.Drawing.Font("Segoe UI", 9F);
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.Background.Color1 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.BorderPattern.Bottom = DevComponents.DotNetBar.SuperGrid.Style.LinePattern.None;
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.BorderPattern.Left = DevComponents.DotNetBar.SuperGrid.Style.LinePattern.None;
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.BorderPattern.Right = DevComponents.DotNetBar.SuperGrid.Style.LinePattern.None;
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.BorderPattern.Top = DevComponents.DotNetBar.SuperGrid.Style.LinePattern.None;
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.Font = new System.Drawing.Font("Segoe UI", 9F);
      this.superGridControl1.DefaultVisualStyles.GridPanelStyle.HorizontalLineColor = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.DefaultVisualStyles.GroupHeaderStyles.Default.Background.Color1 = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.DefaultVisualStyles.GroupHeaderStyles.Default.Font = new System.Drawing.Font("Segoe UI Semilight", 9.75F, System.Drawing.FontStyle.Bold);
      this.superGridControl1.DefaultVisualStyles.GroupHeaderStyles.Default.TextColor = System.Drawing.Color.FromArgb(64, 64, 64);
      this.superGridControl1.DefaultVisualStyles.HeaderStyles.Default.Background.Color1 = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.DefaultVisualStyles.HeaderStyles.Default.Background.Color2 = System.Drawing.Color.Silver;
      this.superGridControl1.DefaultVisualStyles.HeaderStyles.Default.BorderColor.Left = System.Drawing.Color.FromArgb(0, 122, 204);
      this.superGridControl1.DefaultVisualStyles.HeaderStyles.Default.BorderColor.Right = System.Drawing.Color.FromArgb(0, 122, 204);
      this.superGridControl1.DefaultVisualStyles.HeaderStyles.Default.TextColor = System.Drawing.Color.FromArgb(35, 35, 35);
      this.superGridControl1.DefaultVisualStyles.RowStyles.Empty.Background.Color1 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.RowStyles.Empty.Background.Color2 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.RowStyles.MouseOver.Background.Color1 = System.Drawing.Color.White;
      this.superGridControl1.DefaultVisualStyles.RowStyles.Selected.Background.Color1 = System.Drawing.Color.FromArgb(255, 255, 192);
      this.superGridControl1.DefaultVisualStyles.RowStyles.Selected.Background.Color2 = System.Drawing.SystemColors.Window;
      this.superGridControl1.EnableFastScrolling = false;
      this.superGridControl1.FilterExprColors.SysFunction = System.Drawing.Color.DarkRed;
      this.superGridControl1.Font = new System.Drawing.Font("Segoe UI", 10F);
      this.superGridControl1.ForeColor = System.Drawing.Color.Black;
      this.superGridControl1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F";
      this.superGridControl1.Location = new System.Drawing.Point(87, 200);
      this.superGridControl1.Margin = new System.Windows.Forms.Padding(0);
      this.superGridControl1.Name = "superGridControl1";
      this.superGridControl1.PrimaryGrid.AllowEmptyCellSelection = true;
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn1);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn2);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn3);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn4);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn5);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn6);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn12);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn7);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn8);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.colEM);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn9);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.PDF);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn10);
      this.superGridControl1.PrimaryGrid.Columns.Add(this.gridColumn11);
      this.superGridControl1.PrimaryGrid.DefaultRowHeight = 19;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.CellStyles.Default.ImageAlignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.MiddleCenter;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderRowStyles.Default.RowHeader.Background.Color1 = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderRowStyles.Default.RowHeader.TextColor = System.Drawing.Color.Black;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.BorderColor.Bottom = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.BorderColor.Left = System.Drawing.Color.Silver;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.BorderColor.Right = System.Drawing.Color.Silver;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.ColumnHeaderStyles.Default.BorderColor.Top = System.Drawing.Color.FromArgb(224, 224, 224);
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.HeaderStyles.Default.Background.Color1 = System.Drawing.Color.Silver;
      this.superGridControl1.PrimaryGrid.DefaultVisualStyles.HeaderStyles.Default.TextColor = System.Drawing.Color.Black;
      this.superGridControl1.PrimaryGrid.GridLines = DevComponents.DotNetBar.SuperGrid.GridLines.Both;
      this.superGridControl1.PrimaryGrid.InitialActiveRow = DevComponents.DotNetBar.SuperGrid.RelativeRow.First;
      this.superGridControl1.PrimaryGrid.InitialSelection = DevComponents.DotNetBar.SuperGrid.RelativeSelection.First;
      this.superGridControl1.PrimaryGrid.SelectionGranularity = DevComponents.DotNetBar.SuperGrid.SelectionGranularity.Cell;
      this.superGridControl1.PrimaryGrid.VirtualRowHeight = 50;
      this.superGridControl1.Size = new System.Drawing.Size(1341, 351);
      this.superGridControl1.TabIndex = 19;
      this.superGridControl1.Text = "superGridControl1";
      this.superGridControl1.TouchEnabled = false;
      this.superGridControl1.CellClick += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridCellClickEventArgs>(this.superGridControl1_CellClick);
      this.superGridControl1.CellDoubleClick += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridCellDoubleClickEventArgs>(this.superGridControl1_CellDoubleClick_1);
      this.superGridControl1.CellValueChanged += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridCellValueChangedEventArgs>(this.superGridControl1_CellValueChanged);
      this.superGridControl1.RowClick += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridRowClickEventArgs>(this.superGridControl1_RowClick);
      this.superGridControl1.SelectionChanged += new System.EventHandler<DevComponents.DotNetBar.SuperGrid.GridEventArgs>(this.superGridControl1_SelectionChanged);
      this.superGridControl1.Resize += new System.EventHandler(this.superGridControl1_Resize);
      // 
      // gridColumn12
      // 
      this.gridColumn12.Name = "Category";
      this.gridColumn12.Width = 80;
      // 
      // colEM
      // 
      this.colEM.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.MiddleCenter;
      this.colEM.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridCheckBoxXEditControl);
      this.colEM.Name = "EM";
      this.colEM.Width = 50;
      // 
      // PDF
      // 
      this.PDF.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.DisplayedCellsExceptHeader;
      this.PDF.CellStyles.Default.Alignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.TopLeft;
      this.PDF.CellStyles.Default.ImageAlignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.TopLeft;
      this.PDF.EditorType = typeof(DevComponents.DotNetBar.SuperGrid.GridComboBoxExEditControl);
      this.PDF.HeaderText = "Spec Sheet";
      this.PDF.InfoImageAlignment = DevComponents.DotNetBar.SuperGrid.Style.Alignment.MiddleCenter;
      this.PDF.Name = "PDF";
      this.PDF.RenderType = typeof(DevComponents.DotNetBar.SuperGrid.GridComboBoxExEditControl);
      this.PDF.Width = 60;
      // 
      // BaseScheduleDesigner
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.BackColor = System.Drawing.Color.FromArgb(45, 45, 45);
      this.ClientSize = new System.Drawing.Size(1502, 585);
      this.Controls.Add(this.superGridControl1);
      this.Controls.Add(this.ribbonBarMerge2);
      this.Margin = new System.Windows.Forms.Padding(6);
      this.Name = "BaseScheduleDesigner";
      this.Text = "ScheduleDesigner";
      this.Resize += new System.EventHandler(this.BaseScheduleDesigner_Resize);
      this.ribbonBarMerge2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.dataGridViewX3)).EndInit();
      this.ResumeLayout(false);

    }
    #endregion
  }
}
