Imports CYRINO.DesignSurface
Imports CYRINO.Controls
Imports CYRINO.CHelpers
Imports CYRINO.VisualObjects
Imports DevComponents.DotNetBar.Controls

Partial Class frmMain
  Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region "  Private sub InitializeComponent Part II - init controls"

  <Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponentPart2()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
    '
    'ButtonItem26
    '
    Me.ButtonItem26.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem26.Name = "ButtonItem26"
    Me.ButtonItem26.Text = "Surface Schedule"
    Me.ButtonItem26.Tooltip = "Insert Surface Schedule"
    '
    'btnTitleBlock
    '
    Me.btnTitleBlock.Command = Me.AppInsertCommand
    Me.btnTitleBlock.CommandParameter = "titleblock"
    Me.btnTitleBlock.GlobalName = "titleblock"
    Me.btnTitleBlock.Image = CType(resources.GetObject("btnTitleBlock.Image"), System.Drawing.Image)
    Me.btnTitleBlock.ImagePaddingVertical = 0
    Me.btnTitleBlock.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnTitleBlock.Name = "btnTitleBlock"
    Me.btnTitleBlock.SplitButton = True
    Me.btnTitleBlock.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem14, Me.galUserTitleBlocks1, Me.btnSyncTitleBlocks2, Me.ButtonItem22})
    Me.btnTitleBlock.SubItemsExpandWidth = 14
    Me.btnTitleBlock.Text = "TitleBlock"
    Me.btnTitleBlock.Tooltip = "Insert Title Block"
    '
    'LabelItem14
    '
    Me.LabelItem14.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.LabelItem14.BeginGroup = True
    Me.LabelItem14.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
    Me.LabelItem14.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
    Me.LabelItem14.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
    Me.LabelItem14.Name = "LabelItem14"
    Me.LabelItem14.PaddingBottom = 1
    Me.LabelItem14.PaddingLeft = 10
    Me.LabelItem14.PaddingTop = 1
    Me.LabelItem14.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
    Me.LabelItem14.Text = "Select User Template"
    '
    'galUserTitleBlocks1
    '
    Me.galUserTitleBlocks1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galUserTitleBlocks1.BeginGroup = True
    Me.galUserTitleBlocks1.MinimumSize = New System.Drawing.Size(200, 200)
    Me.galUserTitleBlocks1.Name = "galUserTitleBlocks1"
    Me.galUserTitleBlocks1.Text = "GalleryContainer1"
    Me.galUserTitleBlocks1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galUserTitleBlocks1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnSyncTitleBlocks2
    '
    Me.btnSyncTitleBlocks2.BeginGroup = True
    Me.btnSyncTitleBlocks2.Command = Me.AppCommand
    Me.btnSyncTitleBlocks2.CommandParameter = "synctitleblocks"
    Me.btnSyncTitleBlocks2.Name = "btnSyncTitleBlocks2"
    Me.btnSyncTitleBlocks2.Text = "Keep all Titleblocks Synchronized"
    '
    'ButtonItem22
    '
    Me.ButtonItem22.Command = Me.AppCommand
    Me.ButtonItem22.CommandParameter = "tempmantb"
    Me.ButtonItem22.Name = "ButtonItem22"
    Me.ButtonItem22.Text = "&Manage Titleblock Templates"
    '
    'btnProducts
    '
    Me.btnProducts.AutoExpandOnClick = True
    Me.btnProducts.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnProducts.CommandParameter = " "
    Me.btnProducts.Image = CType(resources.GetObject("btnProducts.Image"), System.Drawing.Image)
    Me.btnProducts.ImagePaddingVertical = 1
    Me.btnProducts.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnProducts.Name = "btnProducts"
    Me.btnProducts.NotificationMarkOffset = New System.Drawing.Point(1, 1)
    Me.btnProducts.SubItemsExpandWidth = 14
    Me.btnProducts.Text = "Products"
    Me.btnProducts.Tooltip = "Product Images and Specification Sheets"
    '
    'layoutRibbon
    '
    Me.layoutRibbon.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.layoutRibbon.Controls.Add(Me.groupZoom)
    Me.layoutRibbon.Controls.Add(Me.groupSettings)
    Me.layoutRibbon.Controls.Add(Me.groupClipBoard3)
    Me.layoutRibbon.Controls.Add(Me.groupPages)
    Me.layoutRibbon.Controls.Add(Me.saveRibbon)
    Me.layoutRibbon.Dock = System.Windows.Forms.DockStyle.Fill
    Me.layoutRibbon.Location = New System.Drawing.Point(0, 55)
    Me.layoutRibbon.Name = "layoutRibbon"
    Me.layoutRibbon.Padding = New System.Windows.Forms.Padding(3, 0, 3, 2)
    Me.layoutRibbon.Size = New System.Drawing.Size(1502, 100)
    Me.layoutRibbon.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.layoutRibbon.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.layoutRibbon.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.layoutRibbon.TabIndex = 1
    Me.layoutRibbon.UseCustomStyle = True
    Me.layoutRibbon.Visible = False
    '
    'groupZoom
    '
    Me.groupZoom.AntiAlias = False
    Me.groupZoom.AutoOverflowEnabled = True
    Me.groupZoom.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupZoom.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupZoom.ContainerControlProcessDialogKey = True
    Me.groupZoom.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupZoom.DragDropSupport = True
    Me.groupZoom.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnZoomAllFromRibbon})
    Me.groupZoom.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupZoom.Location = New System.Drawing.Point(1050, 0)
    Me.groupZoom.Name = "groupZoom"
    Me.groupZoom.Size = New System.Drawing.Size(56, 98)
    Me.groupZoom.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupZoom.TabIndex = 44
    Me.groupZoom.Text = "Zoom"
    Me.groupZoom.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupZoom.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnZoomAllFromRibbon
    '
    Me.btnZoomAllFromRibbon.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnZoomAllFromRibbon.Command = Me.AppCommand
    Me.btnZoomAllFromRibbon.CommandParameter = "zoomfit"
    Me.btnZoomAllFromRibbon.Image = CType(resources.GetObject("btnZoomAllFromRibbon.Image"), System.Drawing.Image)
    Me.btnZoomAllFromRibbon.ImagePaddingHorizontal = 12
    Me.btnZoomAllFromRibbon.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnZoomAllFromRibbon.Name = "btnZoomAllFromRibbon"
    Me.btnZoomAllFromRibbon.Text = "Zoom All"
    Me.btnZoomAllFromRibbon.Tooltip = "Zoom All (HOME)"
    '
    'groupSettings
    '
    Me.groupSettings.AutoOverflowEnabled = True
    Me.groupSettings.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupSettings.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupSettings.ContainerControlProcessDialogKey = True
    Me.groupSettings.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupSettings.DragDropSupport = True
    Me.groupSettings.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnViews2, Me.btnViewDropDown, Me.ButtonItem9, Me.ButtonItem12, Me.ButtonItem46, Me.btnStats, Me.btnTitleBlock2, Me.btnProducts2, Me.LabelItem5, Me.galViews2})
    Me.groupSettings.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupSettings.Location = New System.Drawing.Point(414, 0)
    Me.groupSettings.Name = "groupSettings"
    Me.groupSettings.Size = New System.Drawing.Size(636, 98)
    Me.groupSettings.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupSettings.TabIndex = 43
    Me.groupSettings.Text = "Insert"
    Me.groupSettings.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupSettings.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnViews2
    '
    Me.btnViews2.AutoExpandOnClick = True
    Me.btnViews2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnViews2.Image = CType(resources.GetObject("btnViews2.Image"), System.Drawing.Image)
    Me.btnViews2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnViews2.Name = "btnViews2"
    Me.btnViews2.PopupSide = DevComponents.DotNetBar.ePopupSide.Bottom
    Me.btnViews2.Stretch = True
    Me.btnViews2.SubItemsExpandWidth = 14
    Me.btnViews2.Text = "Drawing"
    Me.btnViews2.Tooltip = "Insert a drawing view"
    '
    'btnViewDropDown
    '
    Me.btnViewDropDown.AutoExpandOnClick = True
    Me.btnViewDropDown.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnViewDropDown.Image = CType(resources.GetObject("btnViewDropDown.Image"), System.Drawing.Image)
    Me.btnViewDropDown.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnViewDropDown.Name = "btnViewDropDown"
    Me.btnViewDropDown.PopupSide = DevComponents.DotNetBar.ePopupSide.Bottom
    Me.btnViewDropDown.Stretch = True
    Me.btnViewDropDown.SubItemsExpandWidth = 14
    Me.btnViewDropDown.Text = "Views"
    Me.btnViewDropDown.Tooltip = "Insert a drawing view"
    '
    'ButtonItem9
    '
    Me.ButtonItem9.AutoExpandOnClick = True
    Me.ButtonItem9.Command = Me.AppInsertCommand
    Me.ButtonItem9.CommandParameter = "LuminaireSchedule"
    Me.ButtonItem9.Image = CType(resources.GetObject("ButtonItem9.Image"), System.Drawing.Image)
    Me.ButtonItem9.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem9.Name = "ButtonItem9"
    Me.ButtonItem9.SubItemsExpandWidth = 14
    Me.ButtonItem9.Text = "Schedule"
    Me.ButtonItem9.Tooltip = "Insert Schedule"
    '
    'ButtonItem12
    '
    Me.ButtonItem12.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.ButtonItem12.Command = Me.AppInsertCommand
    Me.ButtonItem12.CommandParameter = "LuminaireLocations"
    Me.ButtonItem12.Image = CType(resources.GetObject("ButtonItem12.Image"), System.Drawing.Image)
    Me.ButtonItem12.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem12.Name = "ButtonItem12"
    Me.ButtonItem12.Text = "Locations Schedule"
    Me.ButtonItem12.Tooltip = "Insert Locations Schedule"
    '
    'ButtonItem46
    '
    Me.ButtonItem46.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.ButtonItem46.Command = Me.AppInsertCommand
    Me.ButtonItem46.CommandParameter = "PowerStatistics"
    Me.ButtonItem46.Image = CType(resources.GetObject("ButtonItem46.Image"), System.Drawing.Image)
    Me.ButtonItem46.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem46.Name = "ButtonItem46"
    Me.ButtonItem46.Text = "Power Density"
    Me.ButtonItem46.Tooltip = "Insert Power Density"
    '
    'btnStats
    '
    Me.btnStats.AutoExpandOnClick = True
    Me.btnStats.Command = Me.AppInsertCommand
    Me.btnStats.CommandParameter = "LightLevelStatistics"
    Me.btnStats.Image = CType(resources.GetObject("btnStats.Image"), System.Drawing.Image)
    Me.btnStats.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnStats.Name = "btnStats"
    Me.btnStats.SubItemsExpandWidth = 14
    Me.btnStats.Text = "Statistics"
    Me.btnStats.Tooltip = "Insert Light Level Statistics"
    '
    'btnTitleBlock2
    '
    Me.btnTitleBlock2.Command = Me.AppInsertCommand
    Me.btnTitleBlock2.CommandParameter = "titleblock"
    Me.btnTitleBlock2.GlobalName = "titleblock"
    Me.btnTitleBlock2.Image = CType(resources.GetObject("btnTitleBlock2.Image"), System.Drawing.Image)
    Me.btnTitleBlock2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnTitleBlock2.Name = "btnTitleBlock2"
    Me.btnTitleBlock2.SplitButton = True
    Me.btnTitleBlock2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem15, Me.galUserTitleBlocks2, Me.btnSyncTitleBlocks, Me.ButtonItem33})
    Me.btnTitleBlock2.SubItemsExpandWidth = 14
    Me.btnTitleBlock2.Text = "TitleBlock"
    Me.btnTitleBlock2.Tooltip = "Insert Title Block"
    '
    'LabelItem15
    '
    Me.LabelItem15.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.LabelItem15.BeginGroup = True
    Me.LabelItem15.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
    Me.LabelItem15.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
    Me.LabelItem15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
    Me.LabelItem15.Name = "LabelItem15"
    Me.LabelItem15.PaddingBottom = 1
    Me.LabelItem15.PaddingLeft = 10
    Me.LabelItem15.PaddingTop = 1
    Me.LabelItem15.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
    Me.LabelItem15.Text = "Select User Template"
    '
    'galUserTitleBlocks2
    '
    Me.galUserTitleBlocks2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galUserTitleBlocks2.BeginGroup = True
    Me.galUserTitleBlocks2.MinimumSize = New System.Drawing.Size(200, 200)
    Me.galUserTitleBlocks2.Name = "galUserTitleBlocks2"
    Me.galUserTitleBlocks2.Text = "GalleryContainer1"
    Me.galUserTitleBlocks2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galUserTitleBlocks2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnSyncTitleBlocks
    '
    Me.btnSyncTitleBlocks.BeginGroup = True
    Me.btnSyncTitleBlocks.Command = Me.AppCommand
    Me.btnSyncTitleBlocks.CommandParameter = "synctitleblocks"
    Me.btnSyncTitleBlocks.GlobalName = "synctitleblocks"
    Me.btnSyncTitleBlocks.Name = "btnSyncTitleBlocks"
    Me.btnSyncTitleBlocks.Text = "Keep all Titleblocks Synchronized"
    '
    'ButtonItem33
    '
    Me.ButtonItem33.Command = Me.AppCommand
    Me.ButtonItem33.CommandParameter = "tempmantb"
    Me.ButtonItem33.Name = "ButtonItem33"
    Me.ButtonItem33.Text = "&Manage Titleblock Templates"
    '
    'btnProducts2
    '
    Me.btnProducts2.AutoExpandOnClick = True
    Me.btnProducts2.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnProducts2.CommandParameter = " "
    Me.btnProducts2.Image = CType(resources.GetObject("btnProducts2.Image"), System.Drawing.Image)
    Me.btnProducts2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnProducts2.Name = "btnProducts2"
    Me.btnProducts2.SubItemsExpandWidth = 14
    Me.btnProducts2.Text = "Products"
    Me.btnProducts2.Tooltip = "Insert product image or literature"
    '
    'LabelItem5
    '
    Me.LabelItem5.Name = "LabelItem5"
    Me.LabelItem5.Text = "  "
    '
    'galViews2
    '
    '
    '
    '
    Me.galViews2.BackgroundStyle.Class = "RibbonGalleryContainer"
    Me.galViews2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galViews2.DefaultSize = New System.Drawing.Size(200, 66)
    Me.galViews2.MinimumSize = New System.Drawing.Size(58, 58)
    Me.galViews2.Name = "galViews2"
    Me.galViews2.PopupGalleryItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem31, Me.ButtonItem50, Me.ButtonItem51})
    Me.galViews2.StretchGallery = True
    Me.galViews2.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem52})
    Me.galViews2.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.galViews2.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ButtonItem31
    '
    Me.ButtonItem31.BeginGroup = True
    Me.ButtonItem31.Image = CType(resources.GetObject("ButtonItem31.Image"), System.Drawing.Image)
    Me.ButtonItem31.Name = "ButtonItem31"
    Me.ButtonItem31.Text = "Search for Templates Online..."
    '
    'ButtonItem50
    '
    Me.ButtonItem50.Image = CType(resources.GetObject("ButtonItem50.Image"), System.Drawing.Image)
    Me.ButtonItem50.Name = "ButtonItem50"
    Me.ButtonItem50.Text = "Browse for Templates..."
    '
    'ButtonItem51
    '
    Me.ButtonItem51.Image = CType(resources.GetObject("ButtonItem51.Image"), System.Drawing.Image)
    Me.ButtonItem51.Name = "ButtonItem51"
    Me.ButtonItem51.Text = "Save Current Template..."
    '
    'ButtonItem52
    '
    Me.ButtonItem52.Image = CType(resources.GetObject("ButtonItem52.Image"), System.Drawing.Image)
    Me.ButtonItem52.Name = "ButtonItem52"
    Me.ButtonItem52.Text = "Apex"
    Me.ButtonItem52.Tooltip = "Apex"
    '
    'groupClipBoard3
    '
    Me.groupClipBoard3.AntiAlias = False
    Me.groupClipBoard3.AutoOverflowEnabled = True
    Me.groupClipBoard3.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupClipBoard3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupClipBoard3.ContainerControlProcessDialogKey = True
    Me.groupClipBoard3.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupClipBoard3.DragDropSupport = True
    Me.groupClipBoard3.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bPaste3, Me.ItemContainer1})
    Me.groupClipBoard3.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupClipBoard3.Location = New System.Drawing.Point(337, 0)
    Me.groupClipBoard3.Name = "groupClipBoard3"
    Me.groupClipBoard3.Size = New System.Drawing.Size(77, 98)
    Me.groupClipBoard3.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupClipBoard3.TabIndex = 41
    Me.groupClipBoard3.Text = "Edit"
    Me.groupClipBoard3.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupClipBoard3.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'bPaste3
    '
    Me.bPaste3.Command = Me.AppCommand
    Me.bPaste3.CommandParameter = "paste"
    Me.bPaste3.GlobalName = "paste"
    Me.bPaste3.Image = CType(resources.GetObject("bPaste3.Image"), System.Drawing.Image)
    Me.bPaste3.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.bPaste3.Name = "bPaste3"
    Me.bPaste3.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
    Me.bPaste3.Text = "&Paste"
    Me.bPaste3.Tooltip = "Paste page item(s)"
    '
    'ItemContainer1
    '
    Me.ItemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
    Me.ItemContainer1.Name = "ItemContainer1"
    Me.ItemContainer1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bCut3, Me.bCopy3})
    Me.ItemContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'bCut3
    '
    Me.bCut3.Command = Me.AppCommand
    Me.bCut3.CommandParameter = "cut"
    Me.bCut3.Enabled = False
    Me.bCut3.GlobalName = "cut"
    Me.bCut3.Image = CType(resources.GetObject("bCut3.Image"), System.Drawing.Image)
    Me.bCut3.Name = "bCut3"
    Me.bCut3.Text = "Cut"
    Me.bCut3.Tooltip = "Cut page item(s)"
    '
    'bCopy3
    '
    Me.bCopy3.Command = Me.AppCommand
    Me.bCopy3.CommandParameter = "copy"
    Me.bCopy3.Enabled = False
    Me.bCopy3.GlobalName = "copy"
    Me.bCopy3.Image = CType(resources.GetObject("bCopy3.Image"), System.Drawing.Image)
    Me.bCopy3.Name = "bCopy3"
    Me.bCopy3.Text = "Copy"
    Me.bCopy3.Tooltip = "Copy page item(s)"
    '
    'groupPages
    '
    Me.groupPages.AutoOverflowEnabled = True
    Me.groupPages.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupPages.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupPages.ContainerControlProcessDialogKey = True
    Me.groupPages.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupPages.DragDropSupport = True
    Me.groupPages.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem7, Me.ButtonItem17, Me.btnPageClear, Me.btnPageDelete})
    Me.groupPages.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupPages.Location = New System.Drawing.Point(137, 0)
    Me.groupPages.Name = "groupPages"
    Me.groupPages.Size = New System.Drawing.Size(200, 98)
    Me.groupPages.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupPages.TabIndex = 38
    Me.groupPages.Text = "Page"
    Me.groupPages.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupPages.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ButtonItem7
    '
    Me.ButtonItem7.CanCustomize = False
    Me.ButtonItem7.Command = Me.AppCommand
    Me.ButtonItem7.CommandParameter = "pageadd"
    Me.ButtonItem7.Image = CType(resources.GetObject("ButtonItem7.Image"), System.Drawing.Image)
    Me.ButtonItem7.ImagePaddingHorizontal = 10
    Me.ButtonItem7.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem7.Name = "ButtonItem7"
    Me.ButtonItem7.SplitButton = True
    Me.ButtonItem7.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem1, Me.GalleryContainer1, Me.btnPageAddBlank, Me.ButtonItem36, Me.ButtonItem37, Me.ButtonItem11})
    Me.ButtonItem7.SubItemsExpandWidth = 14
    Me.ButtonItem7.Text = "&New"
    Me.ButtonItem7.Tooltip = "Add a new page"
    '
    'LabelItem1
    '
    Me.LabelItem1.BackColor = System.Drawing.Color.FromArgb(CType(CType(221, Byte), Integer), CType(CType(231, Byte), Integer), CType(CType(238, Byte), Integer))
    Me.LabelItem1.BeginGroup = True
    Me.LabelItem1.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
    Me.LabelItem1.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
    Me.LabelItem1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
    Me.LabelItem1.Name = "LabelItem1"
    Me.LabelItem1.PaddingBottom = 1
    Me.LabelItem1.PaddingLeft = 10
    Me.LabelItem1.PaddingTop = 1
    Me.LabelItem1.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
    Me.LabelItem1.Text = "Select Page Template"
    '
    'GalleryContainer1
    '
    Me.GalleryContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.GalleryContainer1.BeginGroup = True
    Me.GalleryContainer1.MinimumSize = New System.Drawing.Size(200, 200)
    Me.GalleryContainer1.Name = "GalleryContainer1"
    Me.GalleryContainer1.Text = "GalleryContainer1"
    Me.GalleryContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.GalleryContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnPageAddBlank
    '
    Me.btnPageAddBlank.BeginGroup = True
    Me.btnPageAddBlank.Command = Me.AppCommand
    Me.btnPageAddBlank.CommandParameter = "pageaddblank"
    Me.btnPageAddBlank.Name = "btnPageAddBlank"
    Me.btnPageAddBlank.Text = "<b>Add a &blank page</b>"
    '
    'ButtonItem36
    '
    Me.ButtonItem36.Command = Me.AppCommand
    Me.ButtonItem36.CommandParameter = "savepagedeftemplate"
    Me.ButtonItem36.Image = CType(resources.GetObject("ButtonItem36.Image"), System.Drawing.Image)
    Me.ButtonItem36.Name = "ButtonItem36"
    Me.ButtonItem36.Text = "Save this page as the default page"
    '
    'ButtonItem37
    '
    Me.ButtonItem37.Command = Me.AppCommand
    Me.ButtonItem37.CommandParameter = "savepagetemplate"
    Me.ButtonItem37.Image = CType(resources.GetObject("ButtonItem37.Image"), System.Drawing.Image)
    Me.ButtonItem37.Name = "ButtonItem37"
    Me.ButtonItem37.Text = "Save this page as a template"
    '
    'ButtonItem11
    '
    Me.ButtonItem11.BeginGroup = True
    Me.ButtonItem11.Command = Me.AppCommand
    Me.ButtonItem11.CommandParameter = "tempmanpages"
    Me.ButtonItem11.Name = "ButtonItem11"
    Me.ButtonItem11.Text = "&Manage Page Templates"
    '
    'ButtonItem17
    '
    Me.ButtonItem17.AutoExpandOnClick = True
    Me.ButtonItem17.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.ButtonItem17.Command = Me.AppCommand
    Me.ButtonItem17.CommandParameter = "pagecopy"
    Me.ButtonItem17.Image = CType(resources.GetObject("ButtonItem17.Image"), System.Drawing.Image)
    Me.ButtonItem17.ImagePaddingHorizontal = 10
    Me.ButtonItem17.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem17.Name = "ButtonItem17"
    Me.ButtonItem17.SubItemsExpandWidth = 14
    Me.ButtonItem17.Text = "&Copy"
    Me.ButtonItem17.Tooltip = "Copy this page as a new page"
    '
    'btnPageClear
    '
    Me.btnPageClear.AutoExpandOnClick = True
    Me.btnPageClear.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnPageClear.Command = Me.AppCommand
    Me.btnPageClear.CommandParameter = "pageclear"
    Me.btnPageClear.Image = CType(resources.GetObject("btnPageClear.Image"), System.Drawing.Image)
    Me.btnPageClear.ImagePaddingHorizontal = 10
    Me.btnPageClear.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnPageClear.Name = "btnPageClear"
    Me.btnPageClear.SubItemsExpandWidth = 14
    Me.btnPageClear.Text = "&Clear"
    Me.btnPageClear.Tooltip = "Clear page contents"
    '
    'btnPageDelete
    '
    Me.btnPageDelete.AutoExpandOnClick = True
    Me.btnPageDelete.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnPageDelete.Command = Me.AppCommand
    Me.btnPageDelete.CommandParameter = "pageremove"
    Me.btnPageDelete.Image = CType(resources.GetObject("btnPageDelete.Image"), System.Drawing.Image)
    Me.btnPageDelete.ImagePaddingHorizontal = 10
    Me.btnPageDelete.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnPageDelete.Name = "btnPageDelete"
    Me.btnPageDelete.SubItemsExpandWidth = 14
    Me.btnPageDelete.Text = "&Delete"
    Me.btnPageDelete.Tooltip = "Delete page"
    '
    'saveRibbon
    '
    Me.saveRibbon.AutoOverflowEnabled = True
    Me.saveRibbon.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.saveRibbon.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.saveRibbon.ContainerControlProcessDialogKey = True
    Me.saveRibbon.Dock = System.Windows.Forms.DockStyle.Left
    Me.saveRibbon.DragDropSupport = True
    Me.saveRibbon.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnSave3, Me.btnPrint2, Me.btnPrintSetup})
    Me.saveRibbon.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.saveRibbon.Location = New System.Drawing.Point(3, 0)
    Me.saveRibbon.Name = "saveRibbon"
    Me.saveRibbon.Size = New System.Drawing.Size(134, 98)
    Me.saveRibbon.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.saveRibbon.TabIndex = 31
    Me.saveRibbon.Text = "Project"
    Me.saveRibbon.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.saveRibbon.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnSave3
    '
    Me.btnSave3.Command = Me.AppCommand
    Me.btnSave3.CommandParameter = "save2"
    Me.btnSave3.Image = CType(resources.GetObject("btnSave3.Image"), System.Drawing.Image)
    Me.btnSave3.ImagePaddingHorizontal = 10
    Me.btnSave3.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnSave3.Name = "btnSave3"
    Me.btnSave3.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlQ)
    Me.btnSave3.Text = "Save and Close"
    Me.btnSave3.Tooltip = "Save and close print project (CTL+Q)"
    '
    'btnPrint2
    '
    Me.btnPrint2.AutoExpandOnClick = True
    Me.btnPrint2.Command = Me.AppCommand
    Me.btnPrint2.CommandParameter = "print"
    Me.btnPrint2.Image = CType(resources.GetObject("btnPrint2.Image"), System.Drawing.Image)
    Me.btnPrint2.ImagePaddingHorizontal = 10
    Me.btnPrint2.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnPrint2.Name = "btnPrint2"
    Me.btnPrint2.SubItemsExpandWidth = 14
    Me.btnPrint2.Text = "&Print"
    Me.btnPrint2.Tooltip = "Print (CTL+P)"
    Me.btnPrint2.Visible = False
    '
    'btnPrintSetup
    '
    Me.btnPrintSetup.AutoExpandOnClick = True
    Me.btnPrintSetup.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnPrintSetup.Image = CType(resources.GetObject("btnPrintSetup.Image"), System.Drawing.Image)
    Me.btnPrintSetup.ImagePaddingHorizontal = 10
    Me.btnPrintSetup.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnPrintSetup.Name = "btnPrintSetup"
    Me.btnPrintSetup.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.contPrintSetup})
    Me.btnPrintSetup.SubItemsExpandWidth = 14
    Me.btnPrintSetup.Text = "Setup"
    Me.btnPrintSetup.Tooltip = "Setup page size and print options"
    '
    'contPrintSetup
    '
    Me.contPrintSetup.AllowItemResize = True
    Me.contPrintSetup.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways
    Me.contPrintSetup.Name = "contPrintSetup"
    Me.contPrintSetup.Text = "ControlContainerItem1"
    '
    'propsRibbon
    '
    Me.propsRibbon.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.propsRibbon.Controls.Add(Me.groupScaleImage)
    Me.propsRibbon.Controls.Add(Me.groupIllustration)
    Me.propsRibbon.Controls.Add(Me.groupTable)
    Me.propsRibbon.Controls.Add(Me.propGroupFormat)
    Me.propsRibbon.Controls.Add(Me.groupText)
    Me.propsRibbon.Controls.Add(Me.groupClipBoard2)
    Me.propsRibbon.Controls.Add(Me.groupExport)
    Me.propsRibbon.Dock = System.Windows.Forms.DockStyle.Fill
    Me.propsRibbon.Location = New System.Drawing.Point(0, 55)
    Me.propsRibbon.Name = "propsRibbon"
    Me.propsRibbon.Padding = New System.Windows.Forms.Padding(3, 0, 3, 2)
    Me.propsRibbon.Size = New System.Drawing.Size(1502, 100)
    Me.propsRibbon.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.propsRibbon.StyleMouseDown.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.propsRibbon.StyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.propsRibbon.TabIndex = 4
    Me.propsRibbon.Visible = False
    '
    'groupScaleImage
    '
    Me.groupScaleImage.AutoOverflowEnabled = True
    Me.groupScaleImage.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupScaleImage.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupScaleImage.ContainerControlProcessDialogKey = True
    Me.groupScaleImage.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupScaleImage.DragDropSupport = True
    Me.groupScaleImage.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnImageScale, Me.scaleContainer})
    Me.groupScaleImage.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupScaleImage.Location = New System.Drawing.Point(1423, 0)
    Me.groupScaleImage.Name = "groupScaleImage"
    Me.groupScaleImage.Size = New System.Drawing.Size(136, 98)
    Me.groupScaleImage.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupScaleImage.TabIndex = 57
    Me.groupScaleImage.Text = "Scale"
    Me.groupScaleImage.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupScaleImage.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnImageScale
    '
    Me.btnImageScale.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnImageScale.Command = Me.AppCommand
    Me.btnImageScale.CommandParameter = "showscale"
    Me.btnImageScale.Image = CType(resources.GetObject("btnImageScale.Image"), System.Drawing.Image)
    Me.btnImageScale.ImageFixedSize = New System.Drawing.Size(32, 32)
    Me.btnImageScale.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnImageScale.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Center
    Me.btnImageScale.Name = "btnImageScale"
    Me.btnImageScale.Text = "Scale"
    Me.btnImageScale.Tooltip = "Lock image to scale"
    '
    'scaleContainer
    '
    Me.scaleContainer.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.scaleContainer.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
    Me.scaleContainer.Name = "scaleContainer"
    Me.scaleContainer.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer11, Me.ItemContainer12, Me.ItemContainer10})
    Me.scaleContainer.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.scaleContainer.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ItemContainer11
    '
    Me.ItemContainer11.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer11.Name = "ItemContainer11"
    Me.ItemContainer11.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmbScaleImageFrom, Me.lblScaleFrom2})
    Me.ItemContainer11.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer11.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'cmbScaleImageFrom
    '
    Me.cmbScaleImageFrom.AlwaysShowCaption = True
    Me.cmbScaleImageFrom.ComboWidth = 70
    Me.cmbScaleImageFrom.DropDownHeight = 160
    Me.cmbScaleImageFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
    Me.cmbScaleImageFrom.IsStandalone = True
    Me.cmbScaleImageFrom.ItemHeight = 29
    Me.cmbScaleImageFrom.Name = "cmbScaleImageFrom"
    '
    'lblScaleFrom2
    '
    Me.lblScaleFrom2.Name = "lblScaleFrom2"
    Me.lblScaleFrom2.Text = """"
    '
    'ItemContainer12
    '
    Me.ItemContainer12.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer12.Name = "ItemContainer12"
    Me.ItemContainer12.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem58})
    Me.ItemContainer12.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer12.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ButtonItem58
    '
    Me.ButtonItem58.Enabled = False
    Me.ButtonItem58.Image = CType(resources.GetObject("ButtonItem58.Image"), System.Drawing.Image)
    Me.ButtonItem58.ImagePaddingHorizontal = 60
    Me.ButtonItem58.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem58.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
    Me.ButtonItem58.Name = "ButtonItem58"
    '
    'ItemContainer10
    '
    Me.ItemContainer10.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer10.Name = "ItemContainer10"
    Me.ItemContainer10.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmbScaleImageTo, Me.lblScaleTo2})
    Me.ItemContainer10.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer10.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'cmbScaleImageTo
    '
    Me.cmbScaleImageTo.AlwaysShowCaption = True
    Me.cmbScaleImageTo.ComboWidth = 70
    Me.cmbScaleImageTo.DropDownHeight = 160
    Me.cmbScaleImageTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
    Me.cmbScaleImageTo.IsStandalone = True
    Me.cmbScaleImageTo.ItemHeight = 29
    Me.cmbScaleImageTo.Name = "cmbScaleImageTo"
    '
    'lblScaleTo2
    '
    Me.lblScaleTo2.Name = "lblScaleTo2"
    Me.lblScaleTo2.Text = "ft"
    '
    'groupIllustration
    '
    Me.groupIllustration.AutoOverflowEnabled = False
    Me.groupIllustration.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupIllustration.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupIllustration.ContainerControlProcessDialogKey = True
    Me.groupIllustration.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupIllustration.DragDropSupport = True
    Me.groupIllustration.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnIllustrationViews, Me.btnScaledIllustration, Me.ItemContainer7, Me.btnShowContours, Me.btnShowLumLabels, Me.btnShowTemplates, Me.btnShowFilledSymbols, Me.btnShowPhotomWebs, Me.btnIllLayers, Me.btnOutlines})
    Me.groupIllustration.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupIllustration.Location = New System.Drawing.Point(1161, 0)
    Me.groupIllustration.Name = "groupIllustration"
    Me.groupIllustration.Padding = New System.Windows.Forms.Padding(0, 16, 0, 0)
    Me.groupIllustration.Size = New System.Drawing.Size(262, 98)
    Me.groupIllustration.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupIllustration.TabIndex = 55
    Me.groupIllustration.Text = "Drawing"
    Me.groupIllustration.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupIllustration.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'btnIllustrationViews
    '
    Me.btnIllustrationViews.AutoExpandOnClick = True
    Me.btnIllustrationViews.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnIllustrationViews.CommandParameter = " "
    Me.btnIllustrationViews.Image = CType(resources.GetObject("btnIllustrationViews.Image"), System.Drawing.Image)
    Me.btnIllustrationViews.ImageFixedSize = New System.Drawing.Size(32, 32)
    Me.btnIllustrationViews.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnIllustrationViews.Name = "btnIllustrationViews"
    Me.btnIllustrationViews.Text = "View"
    Me.btnIllustrationViews.Tooltip = "Select view"
    '
    'btnScaledIllustration
    '
    Me.btnScaledIllustration.AutoCheckOnClick = True
    Me.btnScaledIllustration.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnScaledIllustration.Command = Me.AppCommand
    Me.btnScaledIllustration.CommandParameter = "showscale"
    Me.btnScaledIllustration.Image = CType(resources.GetObject("btnScaledIllustration.Image"), System.Drawing.Image)
    Me.btnScaledIllustration.ImageFixedSize = New System.Drawing.Size(32, 32)
    Me.btnScaledIllustration.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnScaledIllustration.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Center
    Me.btnScaledIllustration.Name = "btnScaledIllustration"
    Me.btnScaledIllustration.Text = "Scale"
    Me.btnScaledIllustration.Tooltip = "Lock illustration to scale"
    '
    'ItemContainer7
    '
    Me.ItemContainer7.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer7.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
    Me.ItemContainer7.Name = "ItemContainer7"
    Me.ItemContainer7.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer13, Me.ItemContainer14, Me.ItemContainer15})
    Me.ItemContainer7.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer7.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ItemContainer13
    '
    Me.ItemContainer13.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer13.Name = "ItemContainer13"
    Me.ItemContainer13.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmbScaleFrom, Me.lblScaleFrom})
    Me.ItemContainer13.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer13.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'cmbScaleFrom
    '
    Me.cmbScaleFrom.AlwaysShowCaption = True
    Me.cmbScaleFrom.ComboWidth = 70
    Me.cmbScaleFrom.DropDownHeight = 160
    Me.cmbScaleFrom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
    Me.cmbScaleFrom.IsStandalone = True
    Me.cmbScaleFrom.ItemHeight = 29
    Me.cmbScaleFrom.Name = "cmbScaleFrom"
    '
    'lblScaleFrom
    '
    Me.lblScaleFrom.Name = "lblScaleFrom"
    Me.lblScaleFrom.Text = """"
    '
    'ItemContainer14
    '
    Me.ItemContainer14.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer14.Name = "ItemContainer14"
    Me.ItemContainer14.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem1})
    Me.ItemContainer14.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer14.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'ButtonItem1
    '
    Me.ButtonItem1.Enabled = False
    Me.ButtonItem1.Image = CType(resources.GetObject("ButtonItem1.Image"), System.Drawing.Image)
    Me.ButtonItem1.ImagePaddingHorizontal = 60
    Me.ButtonItem1.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.ButtonItem1.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
    Me.ButtonItem1.Name = "ButtonItem1"
    '
    'ItemContainer15
    '
    Me.ItemContainer15.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer15.Name = "ItemContainer15"
    Me.ItemContainer15.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmbScaleTo, Me.lblScaleTo})
    Me.ItemContainer15.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.ItemContainer15.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    '
    'cmbScaleTo
    '
    Me.cmbScaleTo.AlwaysShowCaption = True
    Me.cmbScaleTo.ComboWidth = 70
    Me.cmbScaleTo.DropDownHeight = 160
    Me.cmbScaleTo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
    Me.cmbScaleTo.IsStandalone = True
    Me.cmbScaleTo.ItemHeight = 29
    Me.cmbScaleTo.Name = "cmbScaleTo"
    '
    'lblScaleTo
    '
    Me.lblScaleTo.Name = "lblScaleTo"
    Me.lblScaleTo.Text = "ft"
    '
    'btnShowContours
    '
    Me.btnShowContours.BeginGroup = True
    Me.btnShowContours.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnShowContours.Command = Me.AppCommand
    Me.btnShowContours.CommandParameter = "showcontours"
    Me.btnShowContours.Image = CType(resources.GetObject("btnShowContours.Image"), System.Drawing.Image)
    Me.btnShowContours.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnShowContours.Name = "btnShowContours"
    Me.btnShowContours.Text = "Contours"
    '
    'btnShowLumLabels
    '
    Me.btnShowLumLabels.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnShowLumLabels.Command = Me.AppCommand
    Me.btnShowLumLabels.CommandParameter = "showluminairelabels"
    Me.btnShowLumLabels.Image = CType(resources.GetObject("btnShowLumLabels.Image"), System.Drawing.Image)
    Me.btnShowLumLabels.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnShowLumLabels.Name = "btnShowLumLabels"
    Me.btnShowLumLabels.Text = "Labels"
    '
    'btnShowTemplates
    '
    Me.btnShowTemplates.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnShowTemplates.Command = Me.AppCommand
    Me.btnShowTemplates.CommandParameter = "showtemplates"
    Me.btnShowTemplates.Image = CType(resources.GetObject("btnShowTemplates.Image"), System.Drawing.Image)
    Me.btnShowTemplates.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnShowTemplates.Name = "btnShowTemplates"
    Me.btnShowTemplates.Text = "Templates"
    '
    'btnShowFilledSymbols
    '
    Me.btnShowFilledSymbols.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnShowFilledSymbols.Command = Me.AppCommand
    Me.btnShowFilledSymbols.CommandParameter = "showfillsymbols"
    Me.btnShowFilledSymbols.Image = CType(resources.GetObject("btnShowFilledSymbols.Image"), System.Drawing.Image)
    Me.btnShowFilledSymbols.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnShowFilledSymbols.Name = "btnShowFilledSymbols"
    Me.btnShowFilledSymbols.Text = "Symbol"
    '
    'btnShowPhotomWebs
    '
    Me.btnShowPhotomWebs.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnShowPhotomWebs.Command = Me.AppCommand
    Me.btnShowPhotomWebs.CommandParameter = "showphotomweb"
    Me.btnShowPhotomWebs.Image = CType(resources.GetObject("btnShowPhotomWebs.Image"), System.Drawing.Image)
    Me.btnShowPhotomWebs.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnShowPhotomWebs.Name = "btnShowPhotomWebs"
    Me.btnShowPhotomWebs.Text = "Web"
    '
    'btnIllLayers
    '
    Me.btnIllLayers.BeginGroup = True
    Me.btnIllLayers.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnIllLayers.Image = CType(resources.GetObject("btnIllLayers.Image"), System.Drawing.Image)
    Me.btnIllLayers.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnIllLayers.Name = "btnIllLayers"
    Me.btnIllLayers.Text = "Layers"
    '
    'btnOutlines
    '
    Me.btnOutlines.AutoExpandOnClick = True
    Me.btnOutlines.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
    Me.btnOutlines.CommandParameter = "showmasks"
    Me.btnOutlines.Image = CType(resources.GetObject("btnOutlines.Image"), System.Drawing.Image)
    Me.btnOutlines.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
    Me.btnOutlines.Name = "btnOutlines"
    Me.btnOutlines.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.btnShowCalcOutlines, Me.btnShowMaskZones, Me.btnShowStatOutlines})
    Me.btnOutlines.Text = "Outlines"
    '
    'btnShowCalcOutlines
    '
    Me.btnShowCalcOutlines.Command = Me.AppCommand
    Me.btnShowCalcOutlines.CommandParameter = "showcalcoutlines"
    Me.btnShowCalcOutlines.Name = "btnShowCalcOutlines"
    Me.btnShowCalcOutlines.Text = "Display Calc Zone Outlines"
    '
    'btnShowMaskZones
    '
    Me.btnShowMaskZones.Command = Me.AppCommand
    Me.btnShowMaskZones.CommandParameter = "showmasks"
    Me.btnShowMaskZones.Name = "btnShowMaskZones"
    Me.btnShowMaskZones.Text = "Display Mask Zone Outlines"
    '
    'btnShowStatOutlines
    '
    Me.btnShowStatOutlines.Command = Me.AppCommand
    Me.btnShowStatOutlines.CommandParameter = "showstatoutlines"
    Me.btnShowStatOutlines.Name = "btnShowStatOutlines"
    Me.btnShowStatOutlines.Text = "Display Statistical Zone Outlines"
    '
    'groupTable
    '
    Me.groupTable.AntiAlias = False
    Me.groupTable.AutoOverflowEnabled = False
    Me.groupTable.BackgroundMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupTable.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupTable.ContainerControlProcessDialogKey = True
    Me.groupTable.Dock = System.Windows.Forms.DockStyle.Left
    Me.groupTable.DragDropSupport = True
    Me.groupTable.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.TableBar})
    Me.groupTable.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
    Me.groupTable.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
    Me.groupTable.Location = New System.Drawing.Point(1050, 0)
    Me.groupTable.Name = "groupTable"
    Me.groupTable.ResizeItemsToFit = False
    Me.groupTable.Size = New System.Drawing.Size(111, 98)
    Me.groupTable.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
    Me.groupTable.TabIndex = 54
    Me.groupTable.Text = "Table"
    Me.groupTable.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupTable.TitleStyleMouseOver.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.groupTable.VerticalItemAlignment = DevComponents.DotNetBar.eVerticalItemsAlignment.Middle
    '
    'TableBar
    '
    Me.TableBar.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
    Me.TableBar.Name = "TableBar"
    Me.TableBar.ResizeItemsToFit = False
    '
  End Sub

#End Region

End Class
