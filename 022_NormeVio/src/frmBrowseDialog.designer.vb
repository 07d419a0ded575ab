Partial Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBrowseDialog))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Button3 = New System.Windows.Forms.Button()
        Me.btnSearchFiles = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.FolderPanel = New System.Windows.Forms.SplitContainer()
        Me.txtCloudSearch = New DevComponents.DotNetBar.Controls.TextBoxX()
        Me.AdvTree1 = New DevComponents.AdvTree.AdvTree()
        Me.Node1 = New DevComponents.AdvTree.Node()
        Me.ElementStyle1 = New DevComponents.DotNetBar.ElementStyle()
        Me.itPnlThumbnails = New DevComponents.DotNetBar.ItemPanel()
        Me.ItemContainer1 = New DevComponents.DotNetBar.ItemContainer()
        Me.galleryItem = New DevComponents.DotNetBar.LabelItem()
        Me.ButtonItem1 = New DevComponents.DotNetBar.ButtonItem()
        Me.brandUpdatePanel = New CYRINO.Controls.PanelEX()
        Me.btnUpdateAll2 = New DevComponents.DotNetBar.ButtonX()
        Me.btnDownloadNow = New DevComponents.DotNetBar.ButtonX()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.WarningBox1 = New DevComponents.DotNetBar.Controls.WarningBox()
        Me.btnSettings = New DevComponents.DotNetBar.ButtonX()
        Me.pnlBrowsePanel = New System.Windows.Forms.Panel()
        Me.pnlPreview = New CYRINO.Controls.PanelEX()
        Me.lnkProdLinks = New System.Windows.Forms.LinkLabel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.BrowseList = New DevComponents.DotNetBar.Controls.ListViewEx()
        Me.FileBannerPanel = New CYRINO.Controls.PanelEX()
        Me.swCloudSwitcher = New DevComponents.DotNetBar.Controls.SwitchButton()
        Me.lnkClearAll = New System.Windows.Forms.LinkLabel()
        Me.btnClearFilters = New DevComponents.DotNetBar.ButtonX()
        Me.OT8 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT7 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT0 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT6 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT1 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT5 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT2 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT4 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.OT3 = New DevComponents.DotNetBar.Controls.ComboBoxEx()
        Me.lnkShowUpdateSettings = New System.Windows.Forms.LinkLabel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ABLLogo = New System.Windows.Forms.PictureBox()
        Me.DalleNia = New System.Windows.Forms.PictureBox()
        Me.ButtonX2 = New DevComponents.DotNetBar.ButtonX()
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.Status1 = New System.Windows.Forms.Label()
        Me.FolderTree2 = New System.Windows.Forms.TreeView()
        Me.txtFiles = New System.Windows.Forms.TextBox()
        Me.tmrUpdates = New System.Windows.Forms.Timer(Me.components)
        Me.tmrActivate = New System.Windows.Forms.Timer(Me.components)
        Me.LoadingCircle1 = New DevComponents.DotNetBar.Controls.CircularProgress()
        Me.ButtonItem2 = New DevComponents.DotNetBar.ButtonItem()
        Me.btnSearch3 = New DevComponents.DotNetBar.ButtonX()
        Me.tmr_Progress = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.tmrDBMode = New System.Windows.Forms.Timer(Me.components)
        Dim NodeConnector1 As DevComponents.AdvTree.NodeConnector = New DevComponents.AdvTree.NodeConnector()
        CType(Me.FolderPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FolderPanel.Panel1.SuspendLayout()
        Me.FolderPanel.Panel2.SuspendLayout()
        Me.FolderPanel.SuspendLayout()
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.brandUpdatePanel.SuspendLayout()
        Me.pnlBrowsePanel.SuspendLayout()
        Me.pnlPreview.SuspendLayout()
        Me.FileBannerPanel.SuspendLayout()
        CType(Me.ABLLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'NodeConnector1
        '
        NodeConnector1.LineColor = System.Drawing.SystemColors.ControlText
        NodeConnector1.LineWidth = 0
        '
        'ToolTip1
        '
        Me.ToolTip1.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip1.ToolTipTitle = "Info"
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button3.Location = New System.Drawing.Point(142, 0)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(65, 22)
        Me.Button3.TabIndex = 17
        Me.Button3.Text = "&Search"
        Me.ToolTip1.SetToolTip(Me.Button3, "Search file sytem starting from the selected browse path.")
        Me.Button3.UseVisualStyleBackColor = True
        '
        'btnSearchFiles
        '
        Me.btnSearchFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearchFiles.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSearchFiles.Location = New System.Drawing.Point(142, 0)
        Me.btnSearchFiles.Name = "btnSearchFiles"
        Me.btnSearchFiles.Size = New System.Drawing.Size(65, 22)
        Me.btnSearchFiles.TabIndex = 17
        Me.btnSearchFiles.Text = "&Search"
        Me.ToolTip1.SetToolTip(Me.btnSearchFiles, "Search file sytem starting from the selected browse path.")
        Me.btnSearchFiles.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(1011, 40)
        Me.btnOK.Margin = New System.Windows.Forms.Padding(2)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(125, 32)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(1152, 40)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(2)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(125, 32)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'FolderPanel
        '
        Me.FolderPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderPanel.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.FolderPanel.Location = New System.Drawing.Point(9, 9)
        Me.FolderPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.FolderPanel.Name = "FolderPanel"
        '
        'FolderPanel.Panel1
        '
        Me.FolderPanel.Panel1.Controls.Add(Me.txtCloudSearch)
        Me.FolderPanel.Panel1.Controls.Add(Me.AdvTree1)
        '
        'FolderPanel.Panel2
        '
        Me.FolderPanel.Panel2.BackColor = System.Drawing.SystemColors.Control
        Me.FolderPanel.Panel2.Controls.Add(Me.itPnlThumbnails)
        Me.FolderPanel.Panel2.Controls.Add(Me.brandUpdatePanel)
        Me.FolderPanel.Panel2.Controls.Add(Me.WarningBox1)
        Me.FolderPanel.Panel2.Controls.Add(Me.btnSettings)
        Me.FolderPanel.Panel2.Controls.Add(Me.pnlBrowsePanel)
        Me.FolderPanel.Panel2.Controls.Add(Me.FileBannerPanel)
        Me.FolderPanel.Panel2.Controls.Add(Me.ABLLogo)
        Me.FolderPanel.Panel2.Controls.Add(Me.DalleNia)
        Me.FolderPanel.Panel2.Padding = New System.Windows.Forms.Padding(0, 0, 2, 2)
        Me.FolderPanel.Size = New System.Drawing.Size(1265, 659)
        Me.FolderPanel.SplitterDistance = 176
        Me.FolderPanel.SplitterWidth = 8
        Me.FolderPanel.TabIndex = 3
        Me.FolderPanel.TabStop = False
        '
        'txtCloudSearch
        '
        '
        '
        '
        Me.txtCloudSearch.Border.Class = "TextBoxBorder"
        Me.txtCloudSearch.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.txtCloudSearch.ButtonCustom.Image = CType(resources.GetObject("txtCloudSearch.ButtonCustom.Image"), System.Drawing.Image)
        Me.txtCloudSearch.ButtonCustom.SymbolColor = System.Drawing.Color.Silver
        Me.txtCloudSearch.ButtonCustom.Visible = True
        Me.txtCloudSearch.FocusHighlightEnabled = True
        Me.txtCloudSearch.Location = New System.Drawing.Point(2, 30)
        Me.txtCloudSearch.Margin = New System.Windows.Forms.Padding(2)
        Me.txtCloudSearch.Name = "txtCloudSearch"
        Me.txtCloudSearch.PreventEnterBeep = True
        Me.txtCloudSearch.Size = New System.Drawing.Size(140, 24)
        Me.txtCloudSearch.TabIndex = 64
        Me.txtCloudSearch.WatermarkText = "Search..."
        '
        'AdvTree1
        '
        Me.AdvTree1.AccessibleRole = System.Windows.Forms.AccessibleRole.Outline
        Me.AdvTree1.BackColor = System.Drawing.SystemColors.Window
        Me.AdvTree1.BackgroundStyle.Class = "TreeBorderKey"
        Me.AdvTree1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.AdvTree1.Indent = 9
        Me.AdvTree1.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.AdvTree1.Location = New System.Drawing.Point(32, 62)
        Me.AdvTree1.Margin = New System.Windows.Forms.Padding(2)
        Me.AdvTree1.Name = "AdvTree1"
        Me.AdvTree1.NodeHorizontalSpacing = 0
        Me.AdvTree1.Nodes.AddRange(New DevComponents.AdvTree.Node() {Me.Node1})
        Me.AdvTree1.NodesConnector = NodeConnector1
        Me.AdvTree1.NodeStyle = Me.ElementStyle1
        Me.AdvTree1.PathSeparator = ";"
        Me.AdvTree1.Size = New System.Drawing.Size(132, 138)
        Me.AdvTree1.Styles.Add(Me.ElementStyle1)
        Me.AdvTree1.TabIndex = 33
        Me.AdvTree1.Text = "AdvTree1"
        '
        'Node1
        '
        Me.Node1.Expanded = True
        Me.Node1.Name = "Node1"
        Me.Node1.Text = "Node1"
        '
        'ElementStyle1
        '
        Me.ElementStyle1.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ElementStyle1.Name = "ElementStyle1"
        Me.ElementStyle1.TextColor = System.Drawing.SystemColors.ControlText
        '
        'itPnlThumbnails
        '
        Me.itPnlThumbnails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.itPnlThumbnails.AutoScroll = True
        '
        '
        '
        Me.itPnlThumbnails.BackgroundStyle.BackColor = System.Drawing.Color.White
        Me.itPnlThumbnails.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.itPnlThumbnails.BackgroundStyle.BorderBottomWidth = 1
        Me.itPnlThumbnails.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.itPnlThumbnails.BackgroundStyle.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.itPnlThumbnails.BackgroundStyle.BorderLeftWidth = 1
        Me.itPnlThumbnails.BackgroundStyle.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.itPnlThumbnails.BackgroundStyle.BorderRightWidth = 1
        Me.itPnlThumbnails.BackgroundStyle.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.itPnlThumbnails.BackgroundStyle.BorderTopWidth = 1
        Me.itPnlThumbnails.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.itPnlThumbnails.BackgroundStyle.PaddingBottom = 1
        Me.itPnlThumbnails.BackgroundStyle.PaddingLeft = 1
        Me.itPnlThumbnails.BackgroundStyle.PaddingRight = 1
        Me.itPnlThumbnails.BackgroundStyle.PaddingTop = 1
        Me.itPnlThumbnails.ContainerControlProcessDialogKey = True
        Me.itPnlThumbnails.DragDropSupport = True
        Me.itPnlThumbnails.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer1, Me.ButtonItem1})
        Me.itPnlThumbnails.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.itPnlThumbnails.Location = New System.Drawing.Point(22, 132)
        Me.itPnlThumbnails.Margin = New System.Windows.Forms.Padding(2)
        Me.itPnlThumbnails.MultiLine = True
        Me.itPnlThumbnails.Name = "itPnlThumbnails"
        Me.itPnlThumbnails.ReserveLeftSpace = False
        Me.itPnlThumbnails.Size = New System.Drawing.Size(536, 252)
        Me.itPnlThumbnails.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.itPnlThumbnails.TabIndex = 59
        Me.itPnlThumbnails.Text = "ItemPanel1"
        '
        'ItemContainer1
        '
        '
        '
        '
        Me.ItemContainer1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer1.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer1.Name = "ItemContainer1"
        Me.ItemContainer1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.galleryItem})
        '
        '
        '
        Me.ItemContainer1.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        '
        '
        Me.ItemContainer1.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'galleryItem
        '
        Me.galleryItem.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.galleryItem.ForeColor = System.Drawing.Color.Blue
        Me.galleryItem.Image = My.Resources.Resources.empty64
        Me.galleryItem.Name = "galleryItem"
        Me.galleryItem.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(146, Byte), Integer), CType(CType(146, Byte), Integer), CType(CType(118, Byte), Integer))
        Me.galleryItem.Text = "EVO SQLW TUWH 4 Downlight"
        Me.galleryItem.TextLineAlignment = System.Drawing.StringAlignment.Near
        Me.galleryItem.Width = 160
        Me.galleryItem.WordWrap = True
        '
        'ButtonItem1
        '
        Me.ButtonItem1.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem1.FixedSize = New System.Drawing.Size(50, 120)
        Me.ButtonItem1.Image = My.Resources.Resources.Blank_Image_48
        Me.ButtonItem1.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.ButtonItem1.Name = "ButtonItem1"
        Me.ButtonItem1.Text = "EVO SQLW TUWH 4 Downlight"
        '
        'brandUpdatePanel
        '
        Me.brandUpdatePanel.BackColor = System.Drawing.Color.White
        Me.brandUpdatePanel.BorderColor = System.Drawing.SystemColors.ControlDark
        Me.brandUpdatePanel.Controls.Add(Me.btnUpdateAll2)
        Me.brandUpdatePanel.Controls.Add(Me.btnDownloadNow)
        Me.brandUpdatePanel.Controls.Add(Me.Label2)
        Me.brandUpdatePanel.CurveMode = CYRINO.Controls.PanelEX.CornerCurveMode.All
        Me.brandUpdatePanel.FillColor = System.Drawing.Color.White
        Me.brandUpdatePanel.FillColor2 = System.Drawing.Color.White
        Me.brandUpdatePanel.GradientMode = CYRINO.Controls.PanelEX.LinearGradientMode.Vertical
        Me.brandUpdatePanel.Location = New System.Drawing.Point(588, 132)
        Me.brandUpdatePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.brandUpdatePanel.Name = "brandUpdatePanel"
        Me.brandUpdatePanel.Size = New System.Drawing.Size(430, 198)
        Me.brandUpdatePanel.TabIndex = 46
        Me.brandUpdatePanel.Visible = False
        '
        'btnUpdateAll2
        '
        Me.btnUpdateAll2.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnUpdateAll2.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnUpdateAll2.Location = New System.Drawing.Point(162, 162)
        Me.btnUpdateAll2.Margin = New System.Windows.Forms.Padding(2)
        Me.btnUpdateAll2.Name = "btnUpdateAll2"
        Me.btnUpdateAll2.PulseSpeed = 5
        Me.btnUpdateAll2.Size = New System.Drawing.Size(132, 28)
        Me.btnUpdateAll2.TabIndex = 48
        Me.btnUpdateAll2.Text = "&See All Downloads"
        '
        'btnDownloadNow
        '
        Me.btnDownloadNow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnDownloadNow.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnDownloadNow.Location = New System.Drawing.Point(18, 165)
        Me.btnDownloadNow.Margin = New System.Windows.Forms.Padding(2)
        Me.btnDownloadNow.Name = "btnDownloadNow"
        Me.btnDownloadNow.PulseSpeed = 5
        Me.btnDownloadNow.Size = New System.Drawing.Size(132, 28)
        Me.btnDownloadNow.TabIndex = 3
        Me.btnDownloadNow.Text = "Download"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.Location = New System.Drawing.Point(18, 18)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(598, 128)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Label2"
        '
        'WarningBox1
        '
        Me.WarningBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(159, Byte), Integer))
        Me.WarningBox1.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Custom
        Me.WarningBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.WarningBox1.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WarningBox1.Image = CType(resources.GetObject("WarningBox1.Image"), System.Drawing.Image)
        Me.WarningBox1.Location = New System.Drawing.Point(0, 62)
        Me.WarningBox1.Margin = New System.Windows.Forms.Padding(5)
        Me.WarningBox1.Name = "WarningBox1"
        Me.WarningBox1.OptionsText = "Updates..."
        Me.WarningBox1.Size = New System.Drawing.Size(1079, 40)
        Me.WarningBox1.TabIndex = 57
        Me.WarningBox1.Text = "<b>Warning Box</b> control with <i>text-markup</i> support."
        Me.WarningBox1.Visible = False
        '
        'btnSettings
        '
        Me.btnSettings.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSettings.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnSettings.Image = CType(resources.GetObject("btnSettings.Image"), System.Drawing.Image)
        Me.btnSettings.Location = New System.Drawing.Point(766, 430)
        Me.btnSettings.Margin = New System.Windows.Forms.Padding(2)
        Me.btnSettings.Name = "btnSettings"
        Me.btnSettings.PulseSpeed = 5
        Me.btnSettings.Size = New System.Drawing.Size(30, 28)
        Me.btnSettings.TabIndex = 68
        Me.btnSettings.Visible = False
        '
        'pnlBrowsePanel
        '
        Me.pnlBrowsePanel.Controls.Add(Me.pnlPreview)
        Me.pnlBrowsePanel.Controls.Add(Me.BrowseList)
        Me.pnlBrowsePanel.Location = New System.Drawing.Point(205, 132)
        Me.pnlBrowsePanel.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlBrowsePanel.Name = "pnlBrowsePanel"
        Me.pnlBrowsePanel.Size = New System.Drawing.Size(328, 492)
        Me.pnlBrowsePanel.TabIndex = 63
        '
        'pnlPreview
        '
        Me.pnlPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPreview.BorderColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.pnlPreview.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPreview.Controls.Add(Me.lnkProdLinks)
        Me.pnlPreview.Controls.Add(Me.WebBrowser1)
        Me.pnlPreview.FillColor = System.Drawing.Color.White
        Me.pnlPreview.FillColor2 = System.Drawing.Color.White
        Me.pnlPreview.Location = New System.Drawing.Point(2, 162)
        Me.pnlPreview.Margin = New System.Windows.Forms.Padding(2)
        Me.pnlPreview.Name = "pnlPreview"
        Me.pnlPreview.Size = New System.Drawing.Size(325, 332)
        Me.pnlPreview.TabIndex = 32
        '
        'lnkProdLinks
        '
        Me.lnkProdLinks.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkProdLinks.BackColor = System.Drawing.Color.Transparent
        Me.lnkProdLinks.Location = New System.Drawing.Point(-330, 178)
        Me.lnkProdLinks.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lnkProdLinks.Name = "lnkProdLinks"
        Me.lnkProdLinks.Size = New System.Drawing.Size(125, 20)
        Me.lnkProdLinks.TabIndex = 57
        Me.lnkProdLinks.TabStop = True
        Me.lnkProdLinks.Text = "Website"
        Me.lnkProdLinks.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkProdLinks.Visible = False
        '
        'WebBrowser1
        '
        Me.WebBrowser1.AllowWebBrowserDrop = False
        Me.WebBrowser1.Location = New System.Drawing.Point(38, 78)
        Me.WebBrowser1.Margin = New System.Windows.Forms.Padding(2)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(25, 25)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(102, 92)
        Me.WebBrowser1.TabIndex = 49
        '
        'BrowseList
        '
        Me.BrowseList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.BrowseList.Border.Class = "ListViewBorder"
        Me.BrowseList.Border.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.BrowseList.DisabledBackColor = System.Drawing.Color.Empty
        Me.BrowseList.HideSelection = False
        Me.BrowseList.Location = New System.Drawing.Point(0, 2)
        Me.BrowseList.Margin = New System.Windows.Forms.Padding(2)
        Me.BrowseList.Name = "BrowseList"
        Me.BrowseList.Size = New System.Drawing.Size(325, 148)
        Me.BrowseList.TabIndex = 58
        Me.BrowseList.UseCompatibleStateImageBehavior = False
        Me.BrowseList.View = System.Windows.Forms.View.Details
        '
        'FileBannerPanel
        '
        Me.FileBannerPanel.BackColor = System.Drawing.Color.White
        Me.FileBannerPanel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(179, Byte), Integer), CType(CType(199, Byte), Integer), CType(CType(225, Byte), Integer))
        Me.FileBannerPanel.Controls.Add(Me.swCloudSwitcher)
        Me.FileBannerPanel.Controls.Add(Me.lnkClearAll)
        Me.FileBannerPanel.Controls.Add(Me.btnClearFilters)
        Me.FileBannerPanel.Controls.Add(Me.OT8)
        Me.FileBannerPanel.Controls.Add(Me.OT7)
        Me.FileBannerPanel.Controls.Add(Me.OT0)
        Me.FileBannerPanel.Controls.Add(Me.OT6)
        Me.FileBannerPanel.Controls.Add(Me.OT1)
        Me.FileBannerPanel.Controls.Add(Me.OT5)
        Me.FileBannerPanel.Controls.Add(Me.OT2)
        Me.FileBannerPanel.Controls.Add(Me.OT4)
        Me.FileBannerPanel.Controls.Add(Me.OT3)
        Me.FileBannerPanel.Controls.Add(Me.lnkShowUpdateSettings)
        Me.FileBannerPanel.Controls.Add(Me.Label3)
        Me.FileBannerPanel.CurveMode = CYRINO.Controls.PanelEX.CornerCurveMode.All
        Me.FileBannerPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.FileBannerPanel.FillColor = System.Drawing.Color.White
        Me.FileBannerPanel.FillColor2 = System.Drawing.Color.White
        Me.FileBannerPanel.GradientMode = CYRINO.Controls.PanelEX.LinearGradientMode.Vertical
        Me.FileBannerPanel.Location = New System.Drawing.Point(0, 0)
        Me.FileBannerPanel.Margin = New System.Windows.Forms.Padding(2)
        Me.FileBannerPanel.Name = "FileBannerPanel"
        Me.FileBannerPanel.Size = New System.Drawing.Size(1079, 62)
        Me.FileBannerPanel.TabIndex = 51
        '
        'swCloudSwitcher
        '
        Me.swCloudSwitcher.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.swCloudSwitcher.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.swCloudSwitcher.Location = New System.Drawing.Point(989, 5)
        Me.swCloudSwitcher.Margin = New System.Windows.Forms.Padding(2)
        Me.swCloudSwitcher.Name = "swCloudSwitcher"
        Me.swCloudSwitcher.OffText = "Local"
        Me.swCloudSwitcher.OnText = "Cloud"
        Me.swCloudSwitcher.Size = New System.Drawing.Size(88, 32)
        Me.swCloudSwitcher.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.swCloudSwitcher.TabIndex = 59
        '
        'lnkClearAll
        '
        Me.lnkClearAll.AutoSize = True
        Me.lnkClearAll.Location = New System.Drawing.Point(8, 35)
        Me.lnkClearAll.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lnkClearAll.Name = "lnkClearAll"
        Me.lnkClearAll.Size = New System.Drawing.Size(106, 17)
        Me.lnkClearAll.TabIndex = 3
        Me.lnkClearAll.TabStop = True
        Me.lnkClearAll.Text = "Clear recent files"
        Me.lnkClearAll.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkClearAll.Visible = False
        '
        'btnClearFilters
        '
        Me.btnClearFilters.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnClearFilters.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnClearFilters.Image = CType(resources.GetObject("btnClearFilters.Image"), System.Drawing.Image)
        Me.btnClearFilters.Location = New System.Drawing.Point(738, 30)
        Me.btnClearFilters.Margin = New System.Windows.Forms.Padding(2)
        Me.btnClearFilters.Name = "btnClearFilters"
        Me.btnClearFilters.PulseSpeed = 5
        Me.btnClearFilters.Size = New System.Drawing.Size(28, 28)
        Me.btnClearFilters.TabIndex = 66
        Me.btnClearFilters.TextAlignment = DevComponents.DotNetBar.eButtonTextAlignment.Left
        '
        'OT8
        '
        Me.OT8.DisplayMember = "Text"
        Me.OT8.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT8.FormattingEnabled = True
        Me.OT8.ItemHeight = 19
        Me.OT8.Location = New System.Drawing.Point(658, 28)
        Me.OT8.Margin = New System.Windows.Forms.Padding(2)
        Me.OT8.Name = "OT8"
        Me.OT8.Size = New System.Drawing.Size(72, 25)
        Me.OT8.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT8.TabIndex = 65
        '
        'OT7
        '
        Me.OT7.DisplayMember = "Text"
        Me.OT7.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT7.FormattingEnabled = True
        Me.OT7.ItemHeight = 19
        Me.OT7.Location = New System.Drawing.Point(578, 30)
        Me.OT7.Margin = New System.Windows.Forms.Padding(2)
        Me.OT7.Name = "OT7"
        Me.OT7.Size = New System.Drawing.Size(72, 25)
        Me.OT7.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT7.TabIndex = 64
        '
        'OT0
        '
        Me.OT0.DisplayMember = "Text"
        Me.OT0.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT0.FocusCuesEnabled = False
        Me.OT0.FormattingEnabled = True
        Me.OT0.ItemHeight = 19
        Me.OT0.Location = New System.Drawing.Point(8, 30)
        Me.OT0.Margin = New System.Windows.Forms.Padding(2)
        Me.OT0.Name = "OT0"
        Me.OT0.Size = New System.Drawing.Size(72, 25)
        Me.OT0.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT0.TabIndex = 57
        '
        'OT6
        '
        Me.OT6.DisplayMember = "Text"
        Me.OT6.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT6.FormattingEnabled = True
        Me.OT6.ItemHeight = 19
        Me.OT6.Location = New System.Drawing.Point(498, 30)
        Me.OT6.Margin = New System.Windows.Forms.Padding(2)
        Me.OT6.Name = "OT6"
        Me.OT6.Size = New System.Drawing.Size(72, 25)
        Me.OT6.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT6.TabIndex = 63
        '
        'OT1
        '
        Me.OT1.DisplayMember = "Text"
        Me.OT1.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT1.FormattingEnabled = True
        Me.OT1.ItemHeight = 19
        Me.OT1.Location = New System.Drawing.Point(92, 30)
        Me.OT1.Margin = New System.Windows.Forms.Padding(2)
        Me.OT1.Name = "OT1"
        Me.OT1.Size = New System.Drawing.Size(72, 25)
        Me.OT1.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT1.TabIndex = 58
        '
        'OT5
        '
        Me.OT5.DisplayMember = "Text"
        Me.OT5.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT5.FormattingEnabled = True
        Me.OT5.ItemHeight = 19
        Me.OT5.Location = New System.Drawing.Point(415, 30)
        Me.OT5.Margin = New System.Windows.Forms.Padding(2)
        Me.OT5.Name = "OT5"
        Me.OT5.Size = New System.Drawing.Size(72, 25)
        Me.OT5.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT5.TabIndex = 62
        '
        'OT2
        '
        Me.OT2.DisplayMember = "Text"
        Me.OT2.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT2.FormattingEnabled = True
        Me.OT2.ItemHeight = 19
        Me.OT2.Location = New System.Drawing.Point(172, 30)
        Me.OT2.Margin = New System.Windows.Forms.Padding(2)
        Me.OT2.Name = "OT2"
        Me.OT2.Size = New System.Drawing.Size(72, 25)
        Me.OT2.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT2.TabIndex = 59
        '
        'OT4
        '
        Me.OT4.DisplayMember = "Text"
        Me.OT4.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT4.FormattingEnabled = True
        Me.OT4.ItemHeight = 19
        Me.OT4.Location = New System.Drawing.Point(332, 30)
        Me.OT4.Margin = New System.Windows.Forms.Padding(2)
        Me.OT4.Name = "OT4"
        Me.OT4.Size = New System.Drawing.Size(72, 25)
        Me.OT4.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT4.TabIndex = 61
        '
        'OT3
        '
        Me.OT3.DisplayMember = "Text"
        Me.OT3.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.OT3.FormattingEnabled = True
        Me.OT3.ItemHeight = 19
        Me.OT3.Location = New System.Drawing.Point(252, 30)
        Me.OT3.Margin = New System.Windows.Forms.Padding(2)
        Me.OT3.Name = "OT3"
        Me.OT3.Size = New System.Drawing.Size(72, 25)
        Me.OT3.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeThemed
        Me.OT3.TabIndex = 60
        '
        'lnkShowUpdateSettings
        '
        Me.lnkShowUpdateSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkShowUpdateSettings.BackColor = System.Drawing.Color.White
        Me.lnkShowUpdateSettings.Location = New System.Drawing.Point(562, 12)
        Me.lnkShowUpdateSettings.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lnkShowUpdateSettings.Name = "lnkShowUpdateSettings"
        Me.lnkShowUpdateSettings.Size = New System.Drawing.Size(422, 25)
        Me.lnkShowUpdateSettings.TabIndex = 67
        Me.lnkShowUpdateSettings.TabStop = True
        Me.lnkShowUpdateSettings.Text = "Product updates"
        Me.lnkShowUpdateSettings.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lnkShowUpdateSettings.Visible = False
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(2, 5)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(594, 22)
        Me.Label3.TabIndex = 56
        Me.Label3.Text = "Label3"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ABLLogo
        '
        Me.ABLLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ABLLogo.Image = CType(resources.GetObject("ABLLogo.Image"), System.Drawing.Image)
        Me.ABLLogo.Location = New System.Drawing.Point(690, 358)
        Me.ABLLogo.Margin = New System.Windows.Forms.Padding(2)
        Me.ABLLogo.Name = "ABLLogo"
        Me.ABLLogo.Size = New System.Drawing.Size(188, 48)
        Me.ABLLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.ABLLogo.TabIndex = 50
        Me.ABLLogo.TabStop = False
        Me.ABLLogo.Visible = False
        '
        'DalleNia: the brand image of the preview (HTMLReportWriter), where ABLLogo sits
        '
        Me.DalleNia.Anchor = Me.ABLLogo.Anchor
        Me.DalleNia.Bounds = Me.ABLLogo.Bounds
        Me.DalleNia.Name = "DalleNia"
        Me.DalleNia.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.DalleNia.Visible = False
        '
        'ButtonX2
        '
        Me.ButtonX2.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.ButtonX2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonX2.ColorTable = DevComponents.DotNetBar.eButtonColor.Magenta
        Me.ButtonX2.Location = New System.Drawing.Point(637, 40)
        Me.ButtonX2.Margin = New System.Windows.Forms.Padding(2)
        Me.ButtonX2.Name = "ButtonX2"
        Me.ButtonX2.PulseSpeed = 5
        Me.ButtonX2.Size = New System.Drawing.Size(152, 32)
        Me.ButtonX2.TabIndex = 58
        Me.ButtonX2.Text = "Updates are available"
        Me.ButtonX2.Visible = False
        '
        'lblFiles
        '
        Me.lblFiles.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFiles.AutoSize = True
        Me.lblFiles.Location = New System.Drawing.Point(58, 10)
        Me.lblFiles.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblFiles.Name = "lblFiles"
        Me.lblFiles.Size = New System.Drawing.Size(89, 17)
        Me.lblFiles.TabIndex = 10
        Me.lblFiles.Text = "Selected files:"
        Me.lblFiles.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Status1
        '
        Me.Status1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Status1.AutoEllipsis = True
        Me.Status1.AutoSize = True
        Me.Status1.Font = New System.Drawing.Font("Segoe UI", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Status1.ForeColor = System.Drawing.Color.Navy
        Me.Status1.Location = New System.Drawing.Point(12, 52)
        Me.Status1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Status1.Name = "Status1"
        Me.Status1.Size = New System.Drawing.Size(21, 19)
        Me.Status1.TabIndex = 27
        Me.Status1.Text = "..."
        '
        'FolderTree2
        '
        Me.FolderTree2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FolderTree2.HideSelection = False
        Me.FolderTree2.LineColor = System.Drawing.Color.Empty
        Me.FolderTree2.Location = New System.Drawing.Point(0, 27)
        Me.FolderTree2.Name = "FolderTree2"
        Me.FolderTree2.ShowRootLines = False
        Me.FolderTree2.Size = New System.Drawing.Size(208, 64)
        Me.FolderTree2.TabIndex = 18
        '
        'txtFiles
        '
        Me.txtFiles.AllowDrop = True
        Me.txtFiles.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFiles.Location = New System.Drawing.Point(155, 5)
        Me.txtFiles.Margin = New System.Windows.Forms.Padding(2)
        Me.txtFiles.Name = "txtFiles"
        Me.txtFiles.Size = New System.Drawing.Size(1122, 24)
        Me.txtFiles.TabIndex = 30
        '
        'tmrUpdates
        '
        Me.tmrUpdates.Interval = 5000
        '
        'tmrActivate
        '
        Me.tmrActivate.Interval = 10
        '
        'LoadingCircle1
        '
        Me.LoadingCircle1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        '
        '
        '
        Me.LoadingCircle1.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LoadingCircle1.Location = New System.Drawing.Point(100, 35)
        Me.LoadingCircle1.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadingCircle1.Name = "LoadingCircle1"
        Me.LoadingCircle1.ProgressBarType = DevComponents.DotNetBar.eCircularProgressType.Line
        Me.LoadingCircle1.ProgressColor = System.Drawing.Color.FromArgb(CType(CType(41, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(86, Byte), Integer))
        Me.LoadingCircle1.Size = New System.Drawing.Size(42, 38)
        Me.LoadingCircle1.Style = DevComponents.DotNetBar.eDotNetBarStyle.OfficeXP
        Me.LoadingCircle1.TabIndex = 58
        Me.LoadingCircle1.Visible = False
        '
        'ButtonItem2
        '
        Me.ButtonItem2.GlobalItem = False
        Me.ButtonItem2.Name = "ButtonItem2"
        Me.ButtonItem2.Text = "ButtonItem2"
        '
        'btnSearch3
        '
        Me.btnSearch3.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnSearch3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSearch3.ColorTable = DevComponents.DotNetBar.eButtonColor.OrangeWithBackground
        Me.btnSearch3.Image = CType(resources.GetObject("btnSearch3.Image"), System.Drawing.Image)
        Me.btnSearch3.Location = New System.Drawing.Point(670, 4)
        Me.btnSearch3.Name = "btnSearch3"
        Me.btnSearch3.Size = New System.Drawing.Size(30, 20)
        Me.btnSearch3.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem2})
        Me.btnSearch3.TabIndex = 46
        '
        'tmr_Progress
        '
        Me.tmr_Progress.Interval = 170
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnExport)
        Me.Panel1.Controls.Add(Me.txtFiles)
        Me.Panel1.Controls.Add(Me.LoadingCircle1)
        Me.Panel1.Controls.Add(Me.ButtonX2)
        Me.Panel1.Controls.Add(Me.lblFiles)
        Me.Panel1.Controls.Add(Me.btnOK)
        Me.Panel1.Controls.Add(Me.Status1)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 673)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(1282, 80)
        Me.Panel1.TabIndex = 59
        '
        'btnExport
        '
        Me.btnExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnExport.Location = New System.Drawing.Point(882, 40)
        Me.btnExport.Margin = New System.Windows.Forms.Padding(2)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(125, 32)
        Me.btnExport.TabIndex = 59
        Me.btnExport.Text = "&Export"
        Me.btnExport.UseVisualStyleBackColor = True
        Me.btnExport.Visible = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.FolderPanel)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(1282, 673)
        Me.Panel2.TabIndex = 60
        '
        'tmrDBMode
        '
        Me.tmrDBMode.Interval = 1000
        '
        'frmBrowseDialog
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(1282, 753)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(1000, 800)
        Me.Name = "frmBrowseDialog"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Visual Product Selection"
        Me.FolderPanel.Panel1.ResumeLayout(False)
        Me.FolderPanel.Panel2.ResumeLayout(False)
        CType(Me.FolderPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FolderPanel.ResumeLayout(False)
        CType(Me.AdvTree1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.brandUpdatePanel.ResumeLayout(False)
        Me.pnlBrowsePanel.ResumeLayout(False)
        Me.pnlPreview.ResumeLayout(False)
        Me.FileBannerPanel.ResumeLayout(False)
        Me.FileBannerPanel.PerformLayout()
        CType(Me.ABLLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
