Partial Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.ItemContainer9 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnZoomAll = New DevComponents.DotNetBar.ButtonItem()
        Me.AppCommand = New DevComponents.DotNetBar.Command(Me.components)
        Me.btnZoomWindow2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem8 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem6 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem13 = New DevComponents.DotNetBar.ButtonItem()
        Me.GalleryContainer2 = New DevComponents.DotNetBar.GalleryContainer()
        Me.LabelItem2 = New DevComponents.DotNetBar.LabelItem()
        Me.ribbonControl1 = New DevComponents.DotNetBar.RibbonControl()
        Me.insertRibbon = New DevComponents.DotNetBar.RibbonPanel()
        Me.groupAddGeneral = New DevComponents.DotNetBar.RibbonBar()
        Me.btnToolsImages = New DevComponents.DotNetBar.ButtonItem()
        Me.AppInsertCommand = New DevComponents.DotNetBar.Command(Me.components)
        Me.btnToolsNotes = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem12 = New DevComponents.DotNetBar.LabelItem()
        Me.galUserNotes = New DevComponents.DotNetBar.GalleryContainer()
        Me.ButtonItem32 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem15 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnToolShapes = New DevComponents.DotNetBar.ButtonItem()
        Me.btnToolsTable = New DevComponents.DotNetBar.ButtonItem()
        Me.btnToolTableContainer = New DevComponents.DotNetBar.ControlContainerItem()
        Me.ButtonItem44 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnToolsPDF = New DevComponents.DotNetBar.ButtonItem()
        Me.btnTemplates = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem11 = New DevComponents.DotNetBar.LabelItem()
        Me.galUserTemplates = New DevComponents.DotNetBar.GalleryContainer()
        Me.ButtonItem10 = New DevComponents.DotNetBar.ButtonItem()
        Me.groupViews = New DevComponents.DotNetBar.RibbonBar()
        Me.galViews = New DevComponents.DotNetBar.GalleryContainer()
        Me.ButtonItem18 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem19 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem21 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem16 = New DevComponents.DotNetBar.ButtonItem()
        Me.groupAddVisual = New DevComponents.DotNetBar.RibbonBar()
        Me.btnViews = New DevComponents.DotNetBar.ButtonItem()
        Me.snapshotGallery = New DevComponents.DotNetBar.GalleryContainer()
        Me.btnViewDropDown2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem29 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem27 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem28 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnStats2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem26 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnTitleBlock = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem14 = New DevComponents.DotNetBar.LabelItem()
        Me.galUserTitleBlocks1 = New DevComponents.DotNetBar.GalleryContainer()
        Me.btnSyncTitleBlocks2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem22 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnProducts = New DevComponents.DotNetBar.ButtonItem()
        Me.layoutRibbon = New DevComponents.DotNetBar.RibbonPanel()
        Me.groupZoom = New DevComponents.DotNetBar.RibbonBar()
        Me.btnZoomAllFromRibbon = New DevComponents.DotNetBar.ButtonItem()
        Me.groupSettings = New DevComponents.DotNetBar.RibbonBar()
        Me.btnViews2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnViewDropDown = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem9 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem12 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem46 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnStats = New DevComponents.DotNetBar.ButtonItem()
        Me.btnTitleBlock2 = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem15 = New DevComponents.DotNetBar.LabelItem()
        Me.galUserTitleBlocks2 = New DevComponents.DotNetBar.GalleryContainer()
        Me.btnSyncTitleBlocks = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem33 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnProducts2 = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem5 = New DevComponents.DotNetBar.LabelItem()
        Me.galViews2 = New DevComponents.DotNetBar.GalleryContainer()
        Me.ButtonItem31 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem50 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem51 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem52 = New DevComponents.DotNetBar.ButtonItem()
        Me.groupClipBoard3 = New DevComponents.DotNetBar.RibbonBar()
        Me.bPaste3 = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer()
        Me.bCut3 = New DevComponents.DotNetBar.ButtonItem()
        Me.bCopy3 = New DevComponents.DotNetBar.ButtonItem()
        Me.groupPages = New DevComponents.DotNetBar.RibbonBar()
        Me.ButtonItem7 = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem1 = New DevComponents.DotNetBar.LabelItem()
        Me.GalleryContainer1 = New DevComponents.DotNetBar.GalleryContainer()
        Me.btnPageAddBlank = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem36 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem37 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem11 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem17 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPageClear = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPageDelete = New DevComponents.DotNetBar.ButtonItem()
        Me.saveRibbon = New DevComponents.DotNetBar.RibbonBar()
        Me.btnSave3 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPrint2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnPrintSetup = New DevComponents.DotNetBar.ButtonItem()
        Me.contPrintSetup = New DevComponents.DotNetBar.ControlContainerItem()
        Me.propsRibbon = New DevComponents.DotNetBar.RibbonPanel()
        Me.groupScaleImage = New DevComponents.DotNetBar.RibbonBar()
        Me.btnImageScale = New DevComponents.DotNetBar.ButtonItem()
        Me.scaleContainer = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer11 = New DevComponents.DotNetBar.ItemContainer()
        Me.cmbScaleImageFrom = New DevComponents.DotNetBar.ComboBoxItem()
        Me.lblScaleFrom2 = New DevComponents.DotNetBar.LabelItem()
        Me.ItemContainer12 = New DevComponents.DotNetBar.ItemContainer()
        Me.ButtonItem58 = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer10 = New DevComponents.DotNetBar.ItemContainer()
        Me.cmbScaleImageTo = New DevComponents.DotNetBar.ComboBoxItem()
        Me.lblScaleTo2 = New DevComponents.DotNetBar.LabelItem()
        Me.groupIllustration = New DevComponents.DotNetBar.RibbonBar()
        Me.btnIllustrationViews = New DevComponents.DotNetBar.ButtonItem()
        Me.btnScaledIllustration = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer7 = New DevComponents.DotNetBar.ItemContainer()
        Me.ItemContainer13 = New DevComponents.DotNetBar.ItemContainer()
        Me.cmbScaleFrom = New DevComponents.DotNetBar.ComboBoxItem()
        Me.lblScaleFrom = New DevComponents.DotNetBar.LabelItem()
        Me.ItemContainer14 = New DevComponents.DotNetBar.ItemContainer()
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer15 = New DevComponents.DotNetBar.ItemContainer()
        Me.cmbScaleTo = New DevComponents.DotNetBar.ComboBoxItem()
        Me.lblScaleTo = New DevComponents.DotNetBar.LabelItem()
        Me.btnShowContours = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowLumLabels = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowTemplates = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowFilledSymbols = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowPhotomWebs = New DevComponents.DotNetBar.ButtonItem()
        Me.btnIllLayers = New DevComponents.DotNetBar.ButtonItem()
        Me.btnOutlines = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowCalcOutlines = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowMaskZones = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowStatOutlines = New DevComponents.DotNetBar.ButtonItem()
        Me.groupTable = New DevComponents.DotNetBar.RibbonBar()
        Me.TableBar = New DevComponents.DotNetBar.ItemContainer()
        Me.btnColumns = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem4 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnRows = New DevComponents.DotNetBar.ButtonItem()
        Me.btnNewRow = New DevComponents.DotNetBar.ButtonItem()
        Me.btnInsertRow = New DevComponents.DotNetBar.ButtonItem()
        Me.btnRemoveRow = New DevComponents.DotNetBar.ButtonItem()
        Me.btnExpandAllRows = New DevComponents.DotNetBar.ButtonItem()
        Me.btnCollapseAll = New DevComponents.DotNetBar.ButtonItem()
        Me.propGroupFormat = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer2 = New DevComponents.DotNetBar.ItemContainer()
        Me.bLineColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.bLineWeight = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem3 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem59 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem60 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem61 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem62 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem63 = New DevComponents.DotNetBar.ButtonItem()
        Me.bBackColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.btnTemplateSet = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSaveOBJ2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSaveOBJ1 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnAddImage = New DevComponents.DotNetBar.ButtonItem()
        Me.btnInsertImage = New DevComponents.DotNetBar.ButtonItem()
        Me.btnModifyImage = New DevComponents.DotNetBar.ButtonItem()
        Me.btnClearImage = New DevComponents.DotNetBar.ButtonItem()
        Me.btnProductImages = New DevComponents.DotNetBar.ButtonItem()
        Me.btnViewCrop = New DevComponents.DotNetBar.ButtonItem()
        Me.btnImageCrop = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem45 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnImageCropRemove = New DevComponents.DotNetBar.ButtonItem()
        Me.bSendToFront = New DevComponents.DotNetBar.ButtonItem()
        Me.bSendToBack = New DevComponents.DotNetBar.ButtonItem()
        Me.bLockItem = New DevComponents.DotNetBar.ButtonItem()
        Me.bProperties = New DevComponents.DotNetBar.ButtonItem()
        Me.groupText = New DevComponents.DotNetBar.RibbonBar()
        Me.ItemContainer23 = New DevComponents.DotNetBar.ItemContainer()
        Me.itemContainer3 = New DevComponents.DotNetBar.ItemContainer()
        Me.comboFont = New DevComponents.DotNetBar.ComboBoxItem()
        Me.CommandFont = New DevComponents.DotNetBar.Command(Me.components)
        Me.comboFontSize = New DevComponents.DotNetBar.ComboBoxItem()
        Me.ItemContainer6 = New DevComponents.DotNetBar.ItemContainer()
        Me.btnBold = New DevComponents.DotNetBar.ButtonItem()
        Me.btnItalic = New DevComponents.DotNetBar.ButtonItem()
        Me.btnUnderline = New DevComponents.DotNetBar.ButtonItem()
        Me.TextLeft = New DevComponents.DotNetBar.ButtonItem()
        Me.TextCenter = New DevComponents.DotNetBar.ButtonItem()
        Me.TextRight = New DevComponents.DotNetBar.ButtonItem()
        Me.btnTextvAlign = New DevComponents.DotNetBar.ButtonItem()
        Me.btnvAlignT = New DevComponents.DotNetBar.ButtonItem()
        Me.btnvAlignM = New DevComponents.DotNetBar.ButtonItem()
        Me.btnvAlignB = New DevComponents.DotNetBar.ButtonItem()
        Me.btnResetFonts = New DevComponents.DotNetBar.ButtonItem()
        Me.bTextColor = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.AppColorCommand = New DevComponents.DotNetBar.Command(Me.components)
        Me.groupClipBoard2 = New DevComponents.DotNetBar.RibbonBar()
        Me.bPaste2 = New DevComponents.DotNetBar.ButtonItem()
        Me.ItemContainer19 = New DevComponents.DotNetBar.ItemContainer()
        Me.bCut2 = New DevComponents.DotNetBar.ButtonItem()
        Me.bCopy2 = New DevComponents.DotNetBar.ButtonItem()
        Me.tDelete = New DevComponents.DotNetBar.ButtonItem()
        Me.groupExport = New DevComponents.DotNetBar.RibbonBar()
        Me.ButtonItem34 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonFile = New DevComponents.DotNetBar.Office2007StartButton()
        Me.SuperTabControl1 = New DevComponents.DotNetBar.SuperTabControl()
        Me.SuperTabControlPanel2 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.pnlExportPreview = New DevComponents.DotNetBar.PanelEx()
        Me.panelEx1 = New DevComponents.DotNetBar.PanelEx()
        Me.recentDocsItemPane = New DevComponents.DotNetBar.ItemPanel()
        Me.itemPanelExportLayers = New System.Windows.Forms.ListView()
        Me.LabelX2 = New DevComponents.DotNetBar.LabelX()
        Me.chkOpenExportFile = New DevComponents.DotNetBar.Controls.CheckBoxX()
        Me.lblExportStatus = New DevComponents.DotNetBar.LabelX()
        Me.circleExport = New DevComponents.DotNetBar.Controls.CircularProgress()
        Me.cmbExportType = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.btnExportNow = New DevComponents.DotNetBar.ButtonX()
        Me.btnExportFileName = New DevComponents.DotNetBar.ButtonX()
        Me.txtExportFileName = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.labelX1 = New DevComponents.DotNetBar.LabelX()
        Me.ExportStage = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel3 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.ProgressBarX1 = New DevComponents.DotNetBar.Controls.ProgressBarX()
        Me.pnlPrintPreview = New DevComponents.DotNetBar.PanelEx()
        Me.lblPrintInfo = New DevComponents.DotNetBar.LabelX()
        Me.chkPrintSelectAll = New System.Windows.Forms.CheckBox()
        Me.listPrintPages = New System.Windows.Forms.ListView()
        Me.LabelX3 = New DevComponents.DotNetBar.LabelX()
        Me.linkPrintUpdateLayout = New System.Windows.Forms.LinkLabel()
        Me.labelX5 = New DevComponents.DotNetBar.LabelX()
        Me.numPrintCopies = New DevComponents.Editors.IntegerInput()
        Me.labelX4 = New DevComponents.DotNetBar.LabelX()
        Me.btnPrintNow = New DevComponents.DotNetBar.ButtonX()
        Me.PrintStage = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel1 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.SuperTabItem1 = New DevComponents.DotNetBar.SuperTabItem()
        Me.SuperTabControlPanel4 = New DevComponents.DotNetBar.SuperTabControlPanel()
        Me.itemPanel2 = New DevComponents.DotNetBar.ItemPanel()
        Me.ButtonItem23 = New DevComponents.DotNetBar.ButtonItem()
        Me.AppCommandWebLink = New DevComponents.DotNetBar.Command(Me.components)
        Me.ButtonItem56 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem57 = New DevComponents.DotNetBar.ButtonItem()
        Me.labelX6 = New DevComponents.DotNetBar.LabelX()
        Me.HelpStage = New DevComponents.DotNetBar.SuperTabItem()
        Me.ButtonItem5 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem24 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnOpenProject = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem53 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem54 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem55 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnProjRefresh = New DevComponents.DotNetBar.ButtonItem()
        Me.pageRibbonTab = New DevComponents.DotNetBar.RibbonTabItem()
        Me.insertRibbonTab = New DevComponents.DotNetBar.RibbonTabItem()
        Me.propsRibbonTab = New DevComponents.DotNetBar.RibbonTabItem()
        Me.buttonChangeStyle = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonStyleOffice2007Silver = New DevComponents.DotNetBar.ButtonItem()
        Me.AppCommandTheme = New DevComponents.DotNetBar.Command(Me.components)
        Me.buttonStyleOffice2007Blue = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonStyleOffice2007Black = New DevComponents.DotNetBar.ButtonItem()
        Me.buttonStyleCustom = New DevComponents.DotNetBar.ColorPickerDropDown()
        Me.bSave = New DevComponents.DotNetBar.ButtonItem()
        Me.tPrint = New DevComponents.DotNetBar.ButtonItem()
        Me.bUndo = New DevComponents.DotNetBar.ButtonItem()
        Me.bRedo = New DevComponents.DotNetBar.ButtonItem()
        Me.btnProjectRefresh = New DevComponents.DotNetBar.ButtonItem()
        Me.RibbonTabItemGroup1 = New DevComponents.DotNetBar.RibbonTabItemGroup()
        Me.RibbonTabItemGroup2 = New DevComponents.DotNetBar.RibbonTabItemGroup()
        Me.ContextMenuBar1 = New DevComponents.DotNetBar.ContextMenuBar()
        Me.bTabMenu = New DevComponents.DotNetBar.ButtonItem()
        Me.cPageAddBlank = New DevComponents.DotNetBar.ButtonItem()
        Me.mPageAdd = New DevComponents.DotNetBar.ButtonItem()
        Me.mPageCopy = New DevComponents.DotNetBar.ButtonItem()
        Me.mPageRename = New DevComponents.DotNetBar.ButtonItem()
        Me.mPageRemove = New DevComponents.DotNetBar.ButtonItem()
        Me.bContext = New DevComponents.DotNetBar.ButtonItem()
        Me.cZoomSelection = New DevComponents.DotNetBar.ButtonItem()
        Me.cmTableLabel = New DevComponents.DotNetBar.LabelItem()
        Me.cmColumnInsert = New DevComponents.DotNetBar.ButtonItem()
        Me.cmColumnHide = New DevComponents.DotNetBar.ButtonItem()
        Me.cmColumnHideGroup = New DevComponents.DotNetBar.ButtonItem()
        Me.cmColumnDel = New DevComponents.DotNetBar.ButtonItem()
        Me.cmRowsExpand = New DevComponents.DotNetBar.ButtonItem()
        Me.cmRowsCollapse = New DevComponents.DotNetBar.ButtonItem()
        Me.cSendToFront = New DevComponents.DotNetBar.ButtonItem()
        Me.cSendToBack = New DevComponents.DotNetBar.ButtonItem()
        Me.cLockObject = New DevComponents.DotNetBar.ButtonItem()
        Me.cCut = New DevComponents.DotNetBar.ButtonItem()
        Me.cCopy = New DevComponents.DotNetBar.ButtonItem()
        Me.cCopy2 = New DevComponents.DotNetBar.ButtonItem()
        Me.cPaste = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem20 = New DevComponents.DotNetBar.ButtonItem()
        Me.cDelete = New DevComponents.DotNetBar.ButtonItem()
        Me.cSaveAsTemplate = New DevComponents.DotNetBar.ButtonItem()
        Me.cSaveDefault = New DevComponents.DotNetBar.ButtonItem()
        Me.btnShowPropPanel = New DevComponents.DotNetBar.ButtonItem()
        Me.LabelItem13 = New DevComponents.DotNetBar.LabelItem()
        Me.ItemContainer24 = New DevComponents.DotNetBar.ItemContainer()
        Me.item_283 = New DevComponents.DotNetBar.ButtonItem()
        Me.item_284 = New DevComponents.DotNetBar.ButtonItem()
        Me.item_285 = New DevComponents.DotNetBar.ButtonItem()
        Me.DotNetBarManager1 = New DevComponents.DotNetBar.DotNetBarManager(Me.components)
        Me.DockSite4 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite1 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite2 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite8 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite5 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite6 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite7 = New DevComponents.DotNetBar.DockSite()
        Me.DockSite3 = New DevComponents.DotNetBar.DockSite()
        Me.SuperTooltip1 = New DevComponents.DotNetBar.SuperTooltip()
        Me.tvIllLayers = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LabelItem3 = New DevComponents.DotNetBar.LabelItem()
        Me.pnlPrint = New System.Windows.Forms.Panel()
        Me.btnPrintApplyAll = New System.Windows.Forms.CheckBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.txtPrintHeight = New System.Windows.Forms.TextBox()
        Me.txtPrintWidth = New System.Windows.Forms.TextBox()
        Me.lblHeight = New System.Windows.Forms.Label()
        Me.chkCustomPaper = New System.Windows.Forms.CheckBox()
        Me.cPaperSizes = New System.Windows.Forms.ComboBox()
        Me.btnPaperSelect = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cmbPrintersSelect = New System.Windows.Forms.ComboBox()
        Me.MarginPanel = New System.Windows.Forms.GroupBox()
        Me.txtBottom = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtRight = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTop = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtLeft = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.OreintPanel = New System.Windows.Forms.GroupBox()
        Me.radLandScape = New System.Windows.Forms.RadioButton()
        Me.radPortrait = New System.Windows.Forms.RadioButton()
        Me.txtPaperName = New System.Windows.Forms.TextBox()
        Me.ItemContainer18 = New DevComponents.DotNetBar.ItemContainer()
        Me.LabelItem7 = New DevComponents.DotNetBar.LabelItem()
        Me.LabelItem4 = New DevComponents.DotNetBar.LabelItem()
        Me.pagesPanel = New System.Windows.Forms.Panel()
        Me.pagesList = New DevComponents.DotNetBar.ItemPanel()
        Me.sideToolBar = New DevComponents.DotNetBar.Bar()
        Me.sideAddPage = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem49 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem48 = New DevComponents.DotNetBar.ButtonItem()
        Me.ButtonItem47 = New DevComponents.DotNetBar.ButtonItem()
        Me.status = New DevComponents.DotNetBar.Bar()
        Me.ProgressBar1 = New DevComponents.DotNetBar.ProgressBarItem()
        Me.sPanel1 = New DevComponents.DotNetBar.LabelItem()
        Me.sPanel3 = New DevComponents.DotNetBar.LabelItem()
        Me.lblCoords = New DevComponents.DotNetBar.LabelItem()
        Me.status2 = New DevComponents.DotNetBar.Bar()
        Me.ItemContainer4 = New DevComponents.DotNetBar.ItemContainer()
        Me.cmbSnap = New DevComponents.DotNetBar.ComboBoxItem()
        Me.btnSnapToggle = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSnapSelection = New DevComponents.DotNetBar.ButtonItem()
        Me.StyleManager1 = New DevComponents.DotNetBar.StyleManager(Me.components)
        Me.tmrExternalCommands = New System.Windows.Forms.Timer(Me.components)
        Me.tmrShowHasChanges = New System.Windows.Forms.Timer(Me.components)
        Me.tmrMonitorCheck = New System.Windows.Forms.Timer(Me.components)
        Me.WarningBox3 = New DevComponents.DotNetBar.Controls.WarningBox()
        Me.WarningBox2 = New DevComponents.DotNetBar.Controls.WarningBox()
        Me.WarningBox1 = New DevComponents.DotNetBar.Controls.WarningBox()
        Me.panelLeftTabWell = New System.Windows.Forms.Panel()
        Me.panelLeftTabHost = New System.Windows.Forms.Panel()
        Me.tabProperties = New System.Windows.Forms.Button()
        Me.picBlueLine = New System.Windows.Forms.PictureBox()
        Me.tabPages = New System.Windows.Forms.Button()
        Me.TableSizeSelector1 = New CYRINO.PrintEditor.TableSizeSelector()
        Me.PropertiesCTL = New CYRINO.PrintEditor.ctlProperties()
        Me.ribbonControl1.SuspendLayout()
        Me.insertRibbon.SuspendLayout()
        Me.layoutRibbon.SuspendLayout()
        Me.propsRibbon.SuspendLayout()
        CType(Me.SuperTabControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControl1.SuspendLayout()
        Me.SuperTabControlPanel2.SuspendLayout()
        Me.panelEx1.SuspendLayout()
        Me.recentDocsItemPane.SuspendLayout()
        Me.SuperTabControlPanel3.SuspendLayout()
        Me.pnlPrintPreview.SuspendLayout()
        CType(Me.numPrintCopies, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuperTabControlPanel4.SuspendLayout()
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPrint.SuspendLayout()
        Me.MarginPanel.SuspendLayout()
        Me.OreintPanel.SuspendLayout()
        Me.pagesPanel.SuspendLayout()
        CType(Me.sideToolBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.status, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.status2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panelLeftTabWell.SuspendLayout()
        CType(Me.picBlueLine, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ItemContainer9
        '
        Me.ItemContainer9.BackgroundStyle.BorderLeftColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ItemContainer9.BackgroundStyle.BorderLeftWidth = 1
        Me.ItemContainer9.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer9.ItemSpacing = 0
        Me.ItemContainer9.Name = "ItemContainer9"
        Me.ItemContainer9.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnZoomAll, Me.btnZoomWindow2, Me.ButtonItem8, Me.ButtonItem6})
        Me.ItemContainer9.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer9.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer9.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
        '
        'btnZoomAll
        '
        Me.btnZoomAll.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnZoomAll.Command = Me.AppCommand
        Me.btnZoomAll.CommandParameter = "zoomfit"
        Me.btnZoomAll.ForeColor = System.Drawing.Color.Black
        Me.btnZoomAll.Image = CType(resources.GetObject("btnZoomAll.Image"), System.Drawing.Image)
        Me.btnZoomAll.ImagePaddingVertical = 2
        Me.btnZoomAll.Name = "btnZoomAll"
        Me.btnZoomAll.Tooltip = "Zoom All (HOME)"
        '
        'AppCommand
        '
        Me.AppCommand.Name = "AppCommand"
        '
        'btnZoomWindow2
        '
        Me.btnZoomWindow2.Command = Me.AppCommand
        Me.btnZoomWindow2.CommandParameter = "zoomwindow"
        Me.btnZoomWindow2.Image = CType(resources.GetObject("btnZoomWindow2.Image"), System.Drawing.Image)
        Me.btnZoomWindow2.ImagePaddingVertical = 2
        Me.btnZoomWindow2.Name = "btnZoomWindow2"
        Me.btnZoomWindow2.OptionGroup = " "
        Me.btnZoomWindow2.Tooltip = "Zoom to window"
        '
        'ButtonItem8
        '
        Me.ButtonItem8.Command = Me.AppCommand
        Me.ButtonItem8.CommandParameter = "zoomin"
        Me.ButtonItem8.Image = CType(resources.GetObject("ButtonItem8.Image"), System.Drawing.Image)
        Me.ButtonItem8.ImagePaddingVertical = 2
        Me.ButtonItem8.Name = "ButtonItem8"
        Me.ButtonItem8.Tooltip = "Zoom In"
        '
        'ButtonItem6
        '
        Me.ButtonItem6.Command = Me.AppCommand
        Me.ButtonItem6.CommandParameter = "zoomout"
        Me.ButtonItem6.Image = CType(resources.GetObject("ButtonItem6.Image"), System.Drawing.Image)
        Me.ButtonItem6.ImagePaddingVertical = 2
        Me.ButtonItem6.Name = "ButtonItem6"
        Me.ButtonItem6.Tooltip = "Zoom Out"
        '
        'ButtonItem13
        '
        Me.ButtonItem13.Name = "ButtonItem13"
        Me.ButtonItem13.Text = "ButtonItem13"
        '
        'GalleryContainer2
        '
        Me.GalleryContainer2.BackgroundStyle.Class = "RibbonFileMenuColumnTwoContainer"
        Me.GalleryContainer2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GalleryContainer2.EnableGalleryPopup = False
        Me.GalleryContainer2.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.GalleryContainer2.MinimumSize = New System.Drawing.Size(180, 240)
        Me.GalleryContainer2.MultiLine = False
        Me.GalleryContainer2.Name = "GalleryContainer2"
        Me.GalleryContainer2.PopupUsesStandardScrollbars = False
        Me.GalleryContainer2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.GalleryContainer2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'LabelItem2
        '
        Me.LabelItem2.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        Me.LabelItem2.BorderType = DevComponents.DotNetBar.eBorderType.Etched
        Me.LabelItem2.CanCustomize = False
        Me.LabelItem2.Name = "LabelItem2"
        '
        'ribbonControl1
        '
        Me.ribbonControl1.BackColor = System.Drawing.SystemColors.Control
        Me.ribbonControl1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ribbonControl1.CaptionVisible = True
        Me.ribbonControl1.Controls.Add(Me.insertRibbon)
        Me.ribbonControl1.Controls.Add(Me.layoutRibbon)
        Me.ribbonControl1.Controls.Add(Me.propsRibbon)
        Me.ribbonControl1.Dock = System.Windows.Forms.DockStyle.Top
        Me.ribbonControl1.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ribbonControl1.ForeColor = System.Drawing.Color.White
        Me.ribbonControl1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonFile, Me.pageRibbonTab, Me.insertRibbonTab, Me.propsRibbonTab, Me.buttonChangeStyle})
        Me.ribbonControl1.Location = New System.Drawing.Point(5, 1)
        Me.ribbonControl1.MdiSystemItemVisible = False
        Me.ribbonControl1.MinimumSize = New System.Drawing.Size(0, 130)
        Me.ribbonControl1.Name = "ribbonControl1"
        Me.ribbonControl1.QuickToolbarItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bSave, Me.tPrint, Me.bUndo, Me.bRedo, Me.btnProjectRefresh})
        Me.ribbonControl1.Size = New System.Drawing.Size(1502, 155)
        Me.ribbonControl1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.ribbonControl1.SystemText.MaximizeRibbonText = "&Maximize the Ribbon"
        Me.ribbonControl1.SystemText.MinimizeRibbonText = "Mi&nimize the Ribbon"
        Me.ribbonControl1.SystemText.QatAddItemText = "&Add to Quick Access Toolbar"
        Me.ribbonControl1.SystemText.QatCustomizeMenuLabel = "<b>Customize Quick Access Toolbar</b>"
        Me.ribbonControl1.SystemText.QatCustomizeText = "&Customize Quick Access Toolbar..."
        Me.ribbonControl1.SystemText.QatDialogAddButton = "&Add >>"
        Me.ribbonControl1.SystemText.QatDialogCancelButton = "Cancel"
        Me.ribbonControl1.SystemText.QatDialogCaption = "Customize Quick Access Toolbar"
        Me.ribbonControl1.SystemText.QatDialogCategoriesLabel = "&Choose commands from:"
        Me.ribbonControl1.SystemText.QatDialogOkButton = "OK"
        Me.ribbonControl1.SystemText.QatDialogPlacementCheckbox = "&Place Quick Access Toolbar below the Ribbon"
        Me.ribbonControl1.SystemText.QatDialogRemoveButton = "&Remove"
        Me.ribbonControl1.SystemText.QatPlaceAboveRibbonText = "&Place Quick Access Toolbar above the Ribbon"
        Me.ribbonControl1.SystemText.QatPlaceBelowRibbonText = "&Place Quick Access Toolbar below the Ribbon"
        Me.ribbonControl1.SystemText.QatRemoveItemText = "&Remove from Quick Access Toolbar"
        Me.ribbonControl1.TabGroupHeight = 12
        Me.ribbonControl1.TabGroups.AddRange(New DevComponents.DotNetBar.RibbonTabItemGroup() {Me.RibbonTabItemGroup1, Me.RibbonTabItemGroup2})
        Me.ribbonControl1.TabGroupsVisible = True
        Me.ribbonControl1.TabIndex = 0
        '
        'insertRibbon
        '
        Me.insertRibbon.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.insertRibbon.Controls.Add(Me.groupAddGeneral)
        Me.insertRibbon.Controls.Add(Me.groupViews)
        Me.insertRibbon.Controls.Add(Me.groupAddVisual)
        Me.insertRibbon.Dock = System.Windows.Forms.DockStyle.Fill
        Me.insertRibbon.Location = New System.Drawing.Point(0, 63)
        Me.insertRibbon.Name = "insertRibbon"
        Me.insertRibbon.Padding = New System.Windows.Forms.Padding(3, 0, 3, 2)
        Me.insertRibbon.Size = New System.Drawing.Size(1502, 92)
        Me.insertRibbon.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.insertRibbon.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.insertRibbon.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.insertRibbon.TabIndex = 5
        Me.insertRibbon.Visible = True
        '
        'groupAddGeneral
        '
        Me.groupAddGeneral.AutoOverflowEnabled = True
        Me.groupAddGeneral.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddGeneral.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddGeneral.ContainerControlProcessDialogKey = True
        Me.groupAddGeneral.Dock = System.Windows.Forms.DockStyle.Left
        Me.groupAddGeneral.DragDropSupport = True
        Me.groupAddGeneral.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnToolsImages, Me.btnToolsNotes, Me.btnToolShapes, Me.btnToolsTable, Me.ButtonItem44, Me.btnToolsPDF, Me.btnTemplates})
        Me.groupAddGeneral.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.groupAddGeneral.Location = New System.Drawing.Point(840, 0)
        Me.groupAddGeneral.Name = "groupAddGeneral"
        Me.groupAddGeneral.Size = New System.Drawing.Size(341, 90)
        Me.groupAddGeneral.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.groupAddGeneral.TabIndex = 12
        Me.groupAddGeneral.Text = "General"
        Me.groupAddGeneral.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddGeneral.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnToolsImages
        '
        Me.btnToolsImages.AutoExpandOnClick = True
        Me.btnToolsImages.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToolsImages.Command = Me.AppInsertCommand
        Me.btnToolsImages.CommandParameter = "newimage"
        Me.btnToolsImages.Image = CType(resources.GetObject("btnToolsImages.Image"), System.Drawing.Image)
        Me.btnToolsImages.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnToolsImages.Name = "btnToolsImages"
        Me.btnToolsImages.Stretch = True
        Me.btnToolsImages.SubItemsExpandWidth = 14
        Me.btnToolsImages.Text = "Image"
        Me.btnToolsImages.Tooltip = "Insert image"
        '
        'AppInsertCommand
        '
        Me.AppInsertCommand.Name = "AppInsertCommand"
        '
        'btnToolsNotes
        '
        Me.btnToolsNotes.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToolsNotes.CanCustomize = False
        Me.btnToolsNotes.Command = Me.AppInsertCommand
        Me.btnToolsNotes.CommandParameter = "notegraphic"
        Me.btnToolsNotes.Image = CType(resources.GetObject("btnToolsNotes.Image"), System.Drawing.Image)
        Me.btnToolsNotes.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnToolsNotes.Name = "btnToolsNotes"
        Me.btnToolsNotes.SplitButton = True
        Me.btnToolsNotes.Stretch = True
        Me.btnToolsNotes.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem12, Me.galUserNotes, Me.ButtonItem32, Me.ButtonItem15})
        Me.btnToolsNotes.SubItemsExpandWidth = 14
        Me.btnToolsNotes.Text = "Note"
        Me.btnToolsNotes.Tooltip = "Insert note"
        '
        'LabelItem12
        '
        Me.LabelItem12.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.LabelItem12.BeginGroup = True
        Me.LabelItem12.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        Me.LabelItem12.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.LabelItem12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LabelItem12.Name = "LabelItem12"
        Me.LabelItem12.PaddingBottom = 1
        Me.LabelItem12.PaddingLeft = 10
        Me.LabelItem12.PaddingTop = 1
        Me.LabelItem12.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.LabelItem12.Text = "Select Note Template"
        '
        'galUserNotes
        '
        Me.galUserNotes.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galUserNotes.BeginGroup = True
        Me.galUserNotes.MinimumSize = New System.Drawing.Size(200, 200)
        Me.galUserNotes.Name = "galUserNotes"
        Me.galUserNotes.Text = "GalleryContainer1"
        Me.galUserNotes.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galUserNotes.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ButtonItem32
        '
        Me.ButtonItem32.BeginGroup = True
        Me.ButtonItem32.Command = Me.AppCommand
        Me.ButtonItem32.CommandParameter = "notefromfile"
        Me.ButtonItem32.Name = "ButtonItem32"
        Me.ButtonItem32.Text = "Insert Note From File"
        '
        'ButtonItem15
        '
        Me.ButtonItem15.Command = Me.AppCommand
        Me.ButtonItem15.CommandParameter = "tempmannote"
        Me.ButtonItem15.Name = "ButtonItem15"
        Me.ButtonItem15.Text = "&Manage Note Templates"
        '
        'btnToolShapes
        '
        Me.btnToolShapes.AutoExpandOnClick = True
        Me.btnToolShapes.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToolShapes.CanCustomize = False
        Me.btnToolShapes.CommandParameter = ""
        Me.btnToolShapes.Image = CType(resources.GetObject("btnToolShapes.Image"), System.Drawing.Image)
        Me.btnToolShapes.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnToolShapes.Name = "btnToolShapes"
        Me.btnToolShapes.Stretch = True
        Me.btnToolShapes.SubItemsExpandWidth = 14
        Me.btnToolShapes.Text = "Shapes"
        Me.btnToolShapes.Tooltip = "Insert shapes"
        '
        'btnToolsTable
        '
        Me.btnToolsTable.AutoExpandOnClick = True
        Me.btnToolsTable.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToolsTable.CanCustomize = False
        Me.btnToolsTable.CommandParameter = ""
        Me.btnToolsTable.Image = CType(resources.GetObject("btnToolsTable.Image"), System.Drawing.Image)
        Me.btnToolsTable.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnToolsTable.Name = "btnToolsTable"
        Me.btnToolsTable.PopupType = DevComponents.DotNetBar.ePopupType.ToolBar
        Me.btnToolsTable.PopupWidth = 250
        Me.btnToolsTable.Stretch = True
        Me.btnToolsTable.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnToolTableContainer})
        Me.btnToolsTable.SubItemsExpandWidth = 14
        Me.btnToolsTable.Text = "Table"
        Me.btnToolsTable.Tooltip = "Insert empty table"
        '
        'btnToolTableContainer
        '
        Me.btnToolTableContainer.AllowItemResize = False
        Me.btnToolTableContainer.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways
        Me.btnToolTableContainer.Name = "btnToolTableContainer"
        Me.btnToolTableContainer.Text = "ControlContainerItem1"
        '
        'ButtonItem44
        '
        Me.ButtonItem44.AutoExpandOnClick = True
        Me.ButtonItem44.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem44.Command = Me.AppInsertCommand
        Me.ButtonItem44.CommandParameter = "labelgraphic"
        Me.ButtonItem44.Image = CType(resources.GetObject("ButtonItem44.Image"), System.Drawing.Image)
        Me.ButtonItem44.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.ButtonItem44.Name = "ButtonItem44"
        Me.ButtonItem44.Stretch = True
        Me.ButtonItem44.SubItemsExpandWidth = 14
        Me.ButtonItem44.Text = "Text"
        Me.ButtonItem44.Tooltip = "Insert text"
        '
        'btnToolsPDF
        '
        Me.btnToolsPDF.AutoExpandOnClick = True
        Me.btnToolsPDF.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnToolsPDF.CanCustomize = False
        Me.btnToolsPDF.Command = Me.AppInsertCommand
        Me.btnToolsPDF.CommandParameter = "newpdf"
        Me.btnToolsPDF.Image = CType(resources.GetObject("btnToolsPDF.Image"), System.Drawing.Image)
        Me.btnToolsPDF.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnToolsPDF.Name = "btnToolsPDF"
        Me.btnToolsPDF.Stretch = True
        Me.btnToolsPDF.SubItemsExpandWidth = 14
        Me.btnToolsPDF.Text = "PDF"
        Me.btnToolsPDF.Tooltip = "Insert PDF file"
        '
        'btnTemplates
        '
        Me.btnTemplates.AutoExpandOnClick = True
        Me.btnTemplates.BeginGroup = True
        Me.btnTemplates.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnTemplates.Image = CType(resources.GetObject("btnTemplates.Image"), System.Drawing.Image)
        Me.btnTemplates.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnTemplates.Name = "btnTemplates"
        Me.btnTemplates.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem11, Me.galUserTemplates, Me.ButtonItem10})
        Me.btnTemplates.SubItemsExpandWidth = 14
        Me.btnTemplates.Text = "Templates"
        Me.btnTemplates.Tooltip = "Insert user template"
        '
        'LabelItem11
        '
        Me.LabelItem11.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.LabelItem11.BeginGroup = True
        Me.LabelItem11.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        Me.LabelItem11.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.LabelItem11.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.LabelItem11.Name = "LabelItem11"
        Me.LabelItem11.PaddingBottom = 1
        Me.LabelItem11.PaddingLeft = 10
        Me.LabelItem11.PaddingTop = 1
        Me.LabelItem11.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.LabelItem11.Text = "Select User Template"
        '
        'galUserTemplates
        '
        Me.galUserTemplates.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galUserTemplates.BeginGroup = True
        Me.galUserTemplates.MinimumSize = New System.Drawing.Size(200, 200)
        Me.galUserTemplates.Name = "galUserTemplates"
        Me.galUserTemplates.Text = "GalleryContainer1"
        Me.galUserTemplates.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galUserTemplates.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ButtonItem10
        '
        Me.ButtonItem10.BeginGroup = True
        Me.ButtonItem10.Command = Me.AppCommand
        Me.ButtonItem10.CommandParameter = "tempmanuser"
        Me.ButtonItem10.Name = "ButtonItem10"
        Me.ButtonItem10.Text = "&Manage User Templates"
        '
        'groupViews
        '
        Me.groupViews.AutoOverflowEnabled = True
        Me.groupViews.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupViews.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupViews.ContainerControlProcessDialogKey = True
        Me.groupViews.Dock = System.Windows.Forms.DockStyle.Left
        Me.groupViews.DragDropSupport = True
        Me.groupViews.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.galViews})
        Me.groupViews.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.groupViews.Location = New System.Drawing.Point(490, 0)
        Me.groupViews.Name = "groupViews"
        Me.groupViews.Size = New System.Drawing.Size(350, 90)
        Me.groupViews.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.groupViews.TabIndex = 11
        Me.groupViews.Text = "Views"
        Me.groupViews.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupViews.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'galViews
        '
        Me.galViews.BackgroundStyle.Class = "RibbonGalleryContainer"
        Me.galViews.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galViews.DefaultSize = New System.Drawing.Size(200, 66)
        Me.galViews.MinimumSize = New System.Drawing.Size(58, 58)
        Me.galViews.Name = "galViews"
        Me.galViews.PopupGalleryItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem18, Me.ButtonItem19, Me.ButtonItem21})
        Me.galViews.StretchGallery = True
        Me.galViews.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem16})
        Me.galViews.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.galViews.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'ButtonItem18
        '
        Me.ButtonItem18.BeginGroup = True
        Me.ButtonItem18.Image = CType(resources.GetObject("ButtonItem18.Image"), System.Drawing.Image)
        Me.ButtonItem18.Name = "ButtonItem18"
        Me.ButtonItem18.Text = "Search for Templates Online..."
        '
        'ButtonItem19
        '
        Me.ButtonItem19.Image = CType(resources.GetObject("ButtonItem19.Image"), System.Drawing.Image)
        Me.ButtonItem19.Name = "ButtonItem19"
        Me.ButtonItem19.Text = "Browse for Templates..."
        '
        'ButtonItem21
        '
        Me.ButtonItem21.Image = CType(resources.GetObject("ButtonItem21.Image"), System.Drawing.Image)
        Me.ButtonItem21.Name = "ButtonItem21"
        Me.ButtonItem21.Text = "Save Current Template..."
        '
        'ButtonItem16
        '
        Me.ButtonItem16.Image = CType(resources.GetObject("ButtonItem16.Image"), System.Drawing.Image)
        Me.ButtonItem16.Name = "ButtonItem16"
        Me.ButtonItem16.Text = "Apex"
        Me.ButtonItem16.Tooltip = "Apex"
        '
        'groupAddVisual
        '
        Me.groupAddVisual.AutoOverflowEnabled = True
        Me.groupAddVisual.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddVisual.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddVisual.ContainerControlProcessDialogKey = True
        Me.groupAddVisual.Dock = System.Windows.Forms.DockStyle.Left
        Me.groupAddVisual.DragDropSupport = True
        Me.groupAddVisual.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnViews, Me.btnViewDropDown2, Me.ButtonItem29, Me.ButtonItem27, Me.ButtonItem28, Me.btnStats2, Me.ButtonItem26, Me.btnTitleBlock, Me.btnProducts})
        Me.groupAddVisual.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.groupAddVisual.Location = New System.Drawing.Point(3, 0)
        Me.groupAddVisual.Name = "groupAddVisual"
        Me.groupAddVisual.Size = New System.Drawing.Size(487, 90)
        Me.groupAddVisual.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.groupAddVisual.TabIndex = 8
        Me.groupAddVisual.Text = "Project Items"
        Me.groupAddVisual.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.groupAddVisual.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnViews
        '
        Me.btnViews.AutoExpandOnClick = True
        Me.btnViews.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnViews.Image = CType(resources.GetObject("btnViews.Image"), System.Drawing.Image)
        Me.btnViews.ImagePaddingVertical = 0
        Me.btnViews.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnViews.Name = "btnViews"
        Me.btnViews.PopupSide = DevComponents.DotNetBar.ePopupSide.Bottom
        Me.btnViews.Stretch = True
        Me.btnViews.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.snapshotGallery})
        Me.btnViews.SubItemsExpandWidth = 14
        Me.btnViews.Text = "Drawing"
        Me.btnViews.Tooltip = "Insert a drawing view"
        '
        'snapshotGallery
        '
        Me.snapshotGallery.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.snapshotGallery.EnableGalleryPopup = False
        Me.snapshotGallery.MinimumSize = New System.Drawing.Size(500, 250)
        Me.snapshotGallery.Name = "snapshotGallery"
        Me.snapshotGallery.Text = "GalleryContainer1"
        Me.snapshotGallery.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.snapshotGallery.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'btnViewDropDown2
        '
        Me.btnViewDropDown2.AutoExpandOnClick = True
        Me.btnViewDropDown2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnViewDropDown2.Image = CType(resources.GetObject("btnViewDropDown2.Image"), System.Drawing.Image)
        Me.btnViewDropDown2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnViewDropDown2.Name = "btnViewDropDown2"
        Me.btnViewDropDown2.PopupSide = DevComponents.DotNetBar.ePopupSide.Bottom
        Me.btnViewDropDown2.Stretch = True
        Me.btnViewDropDown2.SubItemsExpandWidth = 14
        Me.btnViewDropDown2.Text = "Views"
        Me.btnViewDropDown2.Tooltip = "Insert a drawing view"
        '
        'ButtonItem29
        '
        Me.ButtonItem29.AutoExpandOnClick = True
        Me.ButtonItem29.Command = Me.AppInsertCommand
        Me.ButtonItem29.CommandParameter = "LuminaireSchedule"
        Me.ButtonItem29.Image = CType(resources.GetObject("ButtonItem29.Image"), System.Drawing.Image)
        Me.ButtonItem29.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.ButtonItem29.Name = "ButtonItem29"
        Me.ButtonItem29.SubItemsExpandWidth = 14
        Me.ButtonItem29.Text = "Schedule"
        Me.ButtonItem29.Tooltip = "Insert Schedule"
        '
        'ButtonItem27
        '
        Me.ButtonItem27.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem27.Command = Me.AppInsertCommand
        Me.ButtonItem27.CommandParameter = "LuminaireLocations"
        Me.ButtonItem27.Image = CType(resources.GetObject("ButtonItem27.Image"), System.Drawing.Image)
        Me.ButtonItem27.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.ButtonItem27.Name = "ButtonItem27"
        Me.ButtonItem27.Text = "Locations Schedule"
        Me.ButtonItem27.Tooltip = "Insert Locations Schedule"
        '
        'ButtonItem28
        '
        Me.ButtonItem28.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem28.Command = Me.AppInsertCommand
        Me.ButtonItem28.CommandParameter = "PowerStatistics"
        Me.ButtonItem28.Image = CType(resources.GetObject("ButtonItem28.Image"), System.Drawing.Image)
        Me.ButtonItem28.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.ButtonItem28.Name = "ButtonItem28"
        Me.ButtonItem28.Text = "Power Density"
        Me.ButtonItem28.Tooltip = "Insert Power Density"
        '
        'btnStats2
        '
        Me.btnStats2.AutoExpandOnClick = True
        Me.btnStats2.Command = Me.AppInsertCommand
        Me.btnStats2.CommandParameter = "LightLevelStatistics"
        Me.btnStats2.Image = CType(resources.GetObject("btnStats2.Image"), System.Drawing.Image)
        Me.btnStats2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnStats2.Name = "btnStats2"
        Me.btnStats2.SubItemsExpandWidth = 14
        Me.btnStats2.Text = "Statistics"
        Me.btnStats2.Tooltip = "Insert Light Level Statistics"
        '
        'ButtonItem26
        '
        Me.ButtonItem26.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem26.Command = Me.AppInsertCommand
        Me.ButtonItem26.CommandParameter = "SurfaceSchedule"
        Me.ButtonItem26.Image = CType(resources.GetObject("ButtonItem26.Image"), System.Drawing.Image)
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
        InitializeComponentPart5()
    End Sub

End Class
