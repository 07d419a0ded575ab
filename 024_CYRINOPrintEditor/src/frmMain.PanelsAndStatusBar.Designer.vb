Partial Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponentPart5()

        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.cmbPrintersSelect.TabIndex = 108
        '
        'MarginPanel
        '
        Me.MarginPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MarginPanel.Controls.Add(Me.txtBottom)
        Me.MarginPanel.Controls.Add(Me.Label4)
        Me.MarginPanel.Controls.Add(Me.txtRight)
        Me.MarginPanel.Controls.Add(Me.Label5)
        Me.MarginPanel.Controls.Add(Me.txtTop)
        Me.MarginPanel.Controls.Add(Me.Label3)
        Me.MarginPanel.Controls.Add(Me.txtLeft)
        Me.MarginPanel.Controls.Add(Me.Label2)
        Me.MarginPanel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.MarginPanel.Location = New System.Drawing.Point(142, 148)
        Me.MarginPanel.Name = "MarginPanel"
        Me.MarginPanel.Size = New System.Drawing.Size(274, 99)
        Me.MarginPanel.TabIndex = 104
        Me.MarginPanel.TabStop = False
        Me.MarginPanel.Text = "Margins"
        '
        'txtBottom
        '
        Me.txtBottom.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBottom.Items.AddRange(New Object() {"0", ".25", ".5", ".75", "1"})
        Me.txtBottom.Location = New System.Drawing.Point(204, 64)
        Me.txtBottom.Name = "txtBottom"
        Me.txtBottom.Size = New System.Drawing.Size(54, 36)
        Me.txtBottom.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(116, 64)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(86, 20)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Bottom:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtRight
        '
        Me.txtRight.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRight.Items.AddRange(New Object() {"0", ".25", ".5", ".75", "1"})
        Me.txtRight.Location = New System.Drawing.Point(204, 28)
        Me.txtRight.Name = "txtRight"
        Me.txtRight.Size = New System.Drawing.Size(54, 36)
        Me.txtRight.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.Location = New System.Drawing.Point(119, 28)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(83, 20)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Right:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtTop
        '
        Me.txtTop.Items.AddRange(New Object() {"0", ".25", ".5", ".75", "1"})
        Me.txtTop.Location = New System.Drawing.Point(56, 64)
        Me.txtTop.Name = "txtTop"
        Me.txtTop.Size = New System.Drawing.Size(54, 36)
        Me.txtTop.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(46, 20)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Top:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtLeft
        '
        Me.txtLeft.Items.AddRange(New Object() {"0", ".25", ".5", ".75", "1"})
        Me.txtLeft.Location = New System.Drawing.Point(56, 28)
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.Size = New System.Drawing.Size(54, 36)
        Me.txtLeft.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 28)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(46, 20)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Left:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'OreintPanel
        '
        Me.OreintPanel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OreintPanel.Controls.Add(Me.radLandScape)
        Me.OreintPanel.Controls.Add(Me.radPortrait)
        Me.OreintPanel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.OreintPanel.Location = New System.Drawing.Point(12, 148)
        Me.OreintPanel.Name = "OreintPanel"
        Me.OreintPanel.Size = New System.Drawing.Size(124, 99)
        Me.OreintPanel.TabIndex = 105
        Me.OreintPanel.TabStop = False
        Me.OreintPanel.Text = "Oreintation"
        '
        'radLandScape
        '
        Me.radLandScape.AutoSize = True
        Me.radLandScape.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radLandScape.Location = New System.Drawing.Point(8, 64)
        Me.radLandScape.Name = "radLandScape"
        Me.radLandScape.Size = New System.Drawing.Size(145, 33)
        Me.radLandScape.TabIndex = 88
        Me.radLandScape.Text = "&Landscape"
        '
        'radPortrait
        '
        Me.radPortrait.AutoSize = True
        Me.radPortrait.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radPortrait.Location = New System.Drawing.Point(8, 28)
        Me.radPortrait.Name = "radPortrait"
        Me.radPortrait.Size = New System.Drawing.Size(119, 33)
        Me.radPortrait.TabIndex = 87
        Me.radPortrait.Text = "&Portrait"
        '
        'txtPaperName
        '
        Me.txtPaperName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtPaperName.BackColor = System.Drawing.SystemColors.Control
        Me.txtPaperName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtPaperName.Location = New System.Drawing.Point(79, 57)
        Me.txtPaperName.Name = "txtPaperName"
        Me.txtPaperName.Size = New System.Drawing.Size(221, 27)
        Me.txtPaperName.TabIndex = 120
        '
        'ItemContainer18
        '
        Me.ItemContainer18.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer18.Name = "ItemContainer18"
        Me.ItemContainer18.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.LabelItem7, Me.LabelItem4})
        Me.ItemContainer18.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer18.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'LabelItem7
        '
        Me.LabelItem7.Name = "LabelItem7"
        Me.LabelItem7.Text = " X"
        '
        'LabelItem4
        '
        Me.LabelItem4.Name = "LabelItem4"
        Me.LabelItem4.Text = "Printer:"
        '
        'pagesPanel
        '
        Me.pagesPanel.BackColor = System.Drawing.Color.FromArgb(CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer), CType(CType(200, Byte), Integer))
        Me.pagesPanel.Controls.Add(Me.pagesList)
        Me.pagesPanel.Controls.Add(Me.sideToolBar)
        Me.pagesPanel.Location = New System.Drawing.Point(768, 295)
        Me.pagesPanel.Name = "pagesPanel"
        Me.pagesPanel.Size = New System.Drawing.Size(191, 222)
        Me.pagesPanel.TabIndex = 184
        Me.pagesPanel.Visible = False
        '
        'pagesList
        '
        Me.pagesList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pagesList.BackColor = System.Drawing.Color.White
        '
        '
        '
        Me.pagesList.BackgroundStyle.BackColor = System.Drawing.Color.White
        Me.pagesList.BackgroundStyle.BorderBottomWidth = 1
        Me.pagesList.BackgroundStyle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(157, Byte), Integer), CType(CType(185, Byte), Integer))
        Me.pagesList.BackgroundStyle.BorderLeftWidth = 1
        Me.pagesList.BackgroundStyle.BorderRightWidth = 1
        Me.pagesList.BackgroundStyle.BorderTopWidth = 1
        Me.pagesList.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.pagesList.BackgroundStyle.PaddingBottom = 1
        Me.pagesList.BackgroundStyle.PaddingLeft = 1
        Me.pagesList.BackgroundStyle.PaddingRight = 1
        Me.pagesList.BackgroundStyle.PaddingTop = 1
        Me.pagesList.ContainerControlProcessDialogKey = True
        Me.pagesList.DragDropSupport = True
        Me.pagesList.EnableDragDrop = True
        Me.pagesList.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pagesList.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.pagesList.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.pagesList.Location = New System.Drawing.Point(0, 33)
        Me.pagesList.Name = "pagesList"
        Me.pagesList.ReserveLeftSpace = False
        Me.pagesList.Size = New System.Drawing.Size(191, 189)
        Me.pagesList.TabIndex = 193
        Me.pagesList.Text = "ItemPanel1"
        '
        'sideToolBar
        '
        Me.sideToolBar.AccessibleDescription = "Bar1 (Bar1)"
        Me.sideToolBar.AccessibleName = "Bar1"
        Me.sideToolBar.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        '
        '
        '
        Me.sideToolBar.AntiAlias = True
        Me.sideToolBar.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.sideToolBar.IsMaximized = False
        Me.sideToolBar.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.sideAddPage, Me.ButtonItem49, Me.ButtonItem48, Me.ButtonItem47})
        Me.sideToolBar.Location = New System.Drawing.Point(0, -4)
        Me.sideToolBar.Margin = New System.Windows.Forms.Padding(0)
        Me.sideToolBar.Name = "sideToolBar"
        Me.sideToolBar.PaddingBottom = 8
        Me.sideToolBar.PaddingLeft = 0
        Me.sideToolBar.PaddingRight = 0
        Me.sideToolBar.PaddingTop = 5
        Me.sideToolBar.RoundCorners = False
        Me.sideToolBar.SingleLineColor = System.Drawing.Color.Transparent
        Me.sideToolBar.Size = New System.Drawing.Size(183, 42)
        Me.sideToolBar.Stretch = True
        Me.sideToolBar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.sideToolBar.TabIndex = 192
        Me.sideToolBar.TabStop = False
        Me.sideToolBar.Text = "Bar1"
        '
        'sideAddPage
        '
        Me.sideAddPage.Command = Me.AppCommand
        Me.sideAddPage.CommandParameter = "pageadd"
        Me.sideAddPage.Image = CType(resources.GetObject("sideAddPage.Image"), System.Drawing.Image)
        Me.sideAddPage.Name = "sideAddPage"
        Me.sideAddPage.SplitButton = True
        Me.sideAddPage.Text = "Add"
        '
        'ButtonItem49
        '
        Me.ButtonItem49.Command = Me.AppCommand
        Me.ButtonItem49.CommandParameter = "pagecopy"
        Me.ButtonItem49.Image = CType(resources.GetObject("ButtonItem49.Image"), System.Drawing.Image)
        Me.ButtonItem49.Name = "ButtonItem49"
        Me.ButtonItem49.Text = "ButtonItem49"
        '
        'ButtonItem48
        '
        Me.ButtonItem48.Command = Me.AppCommand
        Me.ButtonItem48.CommandParameter = "pageclear"
        Me.ButtonItem48.Image = CType(resources.GetObject("ButtonItem48.Image"), System.Drawing.Image)
        Me.ButtonItem48.Name = "ButtonItem48"
        Me.ButtonItem48.Text = "ButtonItem48"
        '
        'ButtonItem47
        '
        Me.ButtonItem47.Command = Me.AppCommand
        Me.ButtonItem47.CommandParameter = "pageremove"
        Me.ButtonItem47.Image = CType(resources.GetObject("ButtonItem47.Image"), System.Drawing.Image)
        Me.ButtonItem47.Name = "ButtonItem47"
        Me.ButtonItem47.Text = "ButtonItem47"
        '
        'status
        '
        Me.status.AccessibleDescription = "DotNetBar Bar (status)"
        Me.status.AccessibleName = "DotNetBar Bar"
        Me.status.AccessibleRole = System.Windows.Forms.AccessibleRole.StatusBar
        '
        '
        '
        Me.status.AntiAlias = True
        Me.status.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.status.BarType = DevComponents.DotNetBar.eBarType.StatusBar
        '
        '
        '
        Me.status.ColorScheme.BarBackground = System.Drawing.Color.FromArgb(CType(CType(184, Byte), Integer), CType(CType(184, Byte), Integer), CType(CType(184, Byte), Integer))
        Me.status.ColorScheme.BarBackground2 = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.status.ColorScheme.CustomizeBackground = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.status.ColorScheme.CustomizeBackground2 = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.status.ColorScheme.ExplorerBarBackground = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.status.ColorScheme.MenuUnusedBackground = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.status.ColorScheme.PanelBackground = System.Drawing.Color.White
        Me.status.ColorScheme.PanelBackground2 = System.Drawing.Color.Maroon
        Me.status.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.status.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.status.GrabHandleStyle = DevComponents.DotNetBar.eGrabHandleStyle.Caption
        Me.status.IsMaximized = False
        Me.status.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ProgressBar1, Me.sPanel1, Me.lblCoords})
        Me.status.ItemSpacing = 2
        Me.status.Location = New System.Drawing.Point(5, 979)
        Me.status.MinimumSize = New System.Drawing.Size(0, 27)
        Me.status.Name = "status"
        Me.status.PaddingBottom = 0
        Me.status.PaddingTop = 2
        Me.status.SingleLineColor = System.Drawing.SystemColors.Control
        Me.status.Size = New System.Drawing.Size(1502, 31)
        Me.status.Stretch = True
        Me.status.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.status.TabIndex = 187
        Me.status.TabStop = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.BackStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ProgressBar1.ChunkGradientAngle = 0.0!
        Me.ProgressBar1.Height = 20
        Me.ProgressBar1.MenuVisibility = DevComponents.DotNetBar.eMenuVisibility.VisibleAlways
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.RecentlyUsed = False
        Me.ProgressBar1.Width = 240
        '
        'sPanel1
        '
        Me.sPanel1.ForeColor = System.Drawing.Color.Black
        Me.sPanel1.Name = "sPanel1"
        Me.sPanel1.PaddingLeft = 2
        Me.sPanel1.PaddingRight = 2
        Me.sPanel1.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.sPanel1.Stretch = True
        Me.sPanel1.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.sPanel3})
        Me.sPanel1.Text = "..."
        '
        'sPanel3
        '
        Me.sPanel3.Name = "sPanel3"
        Me.sPanel3.PaddingLeft = 2
        Me.sPanel3.PaddingRight = 2
        Me.sPanel3.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.sPanel3.Text = "..."
        Me.sPanel3.Width = 100
        '
        'lblCoords
        '
        Me.lblCoords.ForeColor = System.Drawing.Color.Black
        Me.lblCoords.Name = "lblCoords"
        Me.lblCoords.PaddingLeft = 4
        Me.lblCoords.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.lblCoords.Text = "X: 100     Y: 120"
        Me.lblCoords.Width = 200
        '
        'status2
        '
        Me.status2.AccessibleDescription = "DotNetBar Bar (Bar1)"
        Me.status2.AccessibleName = "DotNetBar Bar"
        Me.status2.AccessibleRole = System.Windows.Forms.AccessibleRole.ToolBar
        '
        '
        '
        Me.status2.AntiAlias = True
        Me.status2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.status2.CanAutoHide = False
        Me.status2.CanUndock = False
        Me.status2.Dock = System.Windows.Forms.DockStyle.Top
        Me.status2.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.status2.IsMaximized = False
        Me.status2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ItemContainer9, Me.ItemContainer4, Me.btnSnapToggle, Me.btnSnapSelection})
        Me.status2.Location = New System.Drawing.Point(5, 156)
        Me.status2.Name = "status2"
        Me.status2.PaddingBottom = 2
        Me.status2.PaddingLeft = 2
        Me.status2.PaddingTop = 2
        Me.status2.SingleLineColor = System.Drawing.Color.Transparent
        Me.status2.Size = New System.Drawing.Size(1502, 35)
        Me.status2.Stretch = True
        Me.status2.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.status2.TabIndex = 188
        Me.status2.TabStop = False
        '
        'ItemContainer4
        '
        Me.ItemContainer4.BackgroundStyle.BorderLeftColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ItemContainer4.BackgroundStyle.BorderLeftWidth = 1
        Me.ItemContainer4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer4.BeginGroup = True
        Me.ItemContainer4.ItemSpacing = 0
        Me.ItemContainer4.MinimumSize = New System.Drawing.Size(300, 0)
        Me.ItemContainer4.Name = "ItemContainer4"
        Me.ItemContainer4.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cmbSnap})
        Me.ItemContainer4.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer4.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'cmbSnap
        '
        Me.cmbSnap.Command = Me.AppCommand
        Me.cmbSnap.CommandParameter = "changesnap"
        Me.cmbSnap.DropDownHeight = 106
        Me.cmbSnap.ItemHeight = 30
        Me.cmbSnap.Name = "cmbSnap"
        Me.cmbSnap.Visible = False
        '
        'btnSnapToggle
        '
        Me.btnSnapToggle.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnSnapToggle.Command = Me.AppCommand
        Me.btnSnapToggle.CommandParameter = "snaptoggle"
        Me.btnSnapToggle.HotTrackingStyle = DevComponents.DotNetBar.eHotTrackingStyle.Image
        Me.btnSnapToggle.HoverImage = CType(resources.GetObject("btnSnapToggle.HoverImage"), System.Drawing.Image)
        Me.btnSnapToggle.Image = CType(resources.GetObject("btnSnapToggle.Image"), System.Drawing.Image)
        Me.btnSnapToggle.ImagePaddingVertical = 2
        Me.btnSnapToggle.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnSnapToggle.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.btnSnapToggle.Name = "btnSnapToggle"
        Me.btnSnapToggle.OptionGroup = " "
        Me.btnSnapToggle.Tooltip = "Snap On/Off"
        '
        'btnSnapSelection
        '
        Me.btnSnapSelection.ImagePaddingVertical = 2
        Me.btnSnapSelection.Name = "btnSnapSelection"
        Me.btnSnapSelection.Text = "Snap"
        '
        'StyleManager1
        '
        Me.StyleManager1.ManagerColorTint = System.Drawing.Color.Silver
        Me.StyleManager1.ManagerStyle = DevComponents.DotNetBar.eStyle.OfficeMobile2014
        Me.StyleManager1.MetroColorParameters = New DevComponents.DotNetBar.Metro.ColorTables.MetroColorGeneratorParameters(System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer)), System.Drawing.Color.FromArgb(CType(CType(42, Byte), Integer), CType(CType(87, Byte), Integer), CType(CType(154, Byte), Integer)))
        '
        'tmrShowHasChanges
        '
        Me.tmrShowHasChanges.Interval = 3000
        '
        'tmrMonitorCheck
        '
        Me.tmrMonitorCheck.Enabled = True
        Me.tmrMonitorCheck.Interval = 10000
        '
        'WarningBox3
        '
        Me.WarningBox3.AutoCloseTimeout = 15
        Me.WarningBox3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.WarningBox3.Dock = System.Windows.Forms.DockStyle.Top
        Me.WarningBox3.ForeColor = System.Drawing.Color.Black
        Me.WarningBox3.Image = CType(resources.GetObject("WarningBox3.Image"), System.Drawing.Image)
        Me.WarningBox3.Location = New System.Drawing.Point(5, 257)
        Me.WarningBox3.Margin = New System.Windows.Forms.Padding(4)
        Me.WarningBox3.Name = "WarningBox3"
        Me.WarningBox3.Size = New System.Drawing.Size(1502, 33)
        Me.WarningBox3.TabIndex = 194
        Me.WarningBox3.Text = "<b>Warning Box</b> control with <i>text-markup</i> support."
        '
        'WarningBox2
        '
        Me.WarningBox2.AutoCloseTimeout = 15
        Me.WarningBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(198, Byte), Integer), CType(CType(229, Byte), Integer), CType(CType(184, Byte), Integer))
        Me.WarningBox2.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Green
        Me.WarningBox2.Dock = System.Windows.Forms.DockStyle.Top
        Me.WarningBox2.ForeColor = System.Drawing.Color.Black
        Me.WarningBox2.Image = CType(resources.GetObject("WarningBox2.Image"), System.Drawing.Image)
        Me.WarningBox2.Location = New System.Drawing.Point(5, 224)
        Me.WarningBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.WarningBox2.Name = "WarningBox2"
        Me.WarningBox2.Size = New System.Drawing.Size(1502, 33)
        Me.WarningBox2.TabIndex = 192
        Me.WarningBox2.Text = "<b>Warning Box</b> control with <i>text-markup</i> support."
        '
        'WarningBox1
        '
        Me.WarningBox1.AutoCloseTimeout = 16
        Me.WarningBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(230, Byte), Integer), CType(CType(159, Byte), Integer))
        Me.WarningBox1.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Yellow
        Me.WarningBox1.Dock = System.Windows.Forms.DockStyle.Top
        Me.WarningBox1.ForeColor = System.Drawing.Color.Black
        Me.WarningBox1.Image = CType(resources.GetObject("WarningBox1.Image"), System.Drawing.Image)
        Me.WarningBox1.Location = New System.Drawing.Point(5, 191)
        Me.WarningBox1.Margin = New System.Windows.Forms.Padding(4)
        Me.WarningBox1.Name = "WarningBox1"
        Me.WarningBox1.Size = New System.Drawing.Size(1502, 33)
        Me.WarningBox1.TabIndex = 190
        Me.WarningBox1.Text = "<b>Warning Box</b> control with <i>text-markup</i> support."
        '
        'panelLeftTabWell
        '
        Me.panelLeftTabWell.Controls.Add(Me.panelLeftTabHost)
        Me.panelLeftTabWell.Controls.Add(Me.tabProperties)
        Me.panelLeftTabWell.Controls.Add(Me.picBlueLine)
        Me.panelLeftTabWell.Controls.Add(Me.tabPages)
        Me.panelLeftTabWell.Location = New System.Drawing.Point(965, 295)
        Me.panelLeftTabWell.Name = "panelLeftTabWell"
        Me.panelLeftTabWell.Size = New System.Drawing.Size(248, 439)
        Me.panelLeftTabWell.TabIndex = 198
        Me.panelLeftTabWell.Visible = False
        '
        'panelLeftTabHost
        '
        Me.panelLeftTabHost.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panelLeftTabHost.BackColor = System.Drawing.Color.Silver
        Me.panelLeftTabHost.Location = New System.Drawing.Point(0, 36)
        Me.panelLeftTabHost.Name = "panelLeftTabHost"
        Me.panelLeftTabHost.Size = New System.Drawing.Size(248, 403)
        Me.panelLeftTabHost.TabIndex = 122
        '
        'tabProperties
        '
        Me.tabProperties.FlatAppearance.BorderSize = 0
        Me.tabProperties.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tabProperties.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabProperties.ForeColor = System.Drawing.Color.DimGray
        Me.tabProperties.Location = New System.Drawing.Point(87, 4)
        Me.tabProperties.Name = "tabProperties"
        Me.tabProperties.Size = New System.Drawing.Size(78, 29)
        Me.tabProperties.TabIndex = 121
        Me.tabProperties.Text = "Properties"
        Me.tabProperties.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.tabProperties.UseVisualStyleBackColor = False
        '
        'picBlueLine
        '
        Me.picBlueLine.Image = CType(resources.GetObject("picBlueLine.Image"), System.Drawing.Image)
        Me.picBlueLine.InitialImage = CType(resources.GetObject("picBlueLine.InitialImage"), System.Drawing.Image)
        Me.picBlueLine.Location = New System.Drawing.Point(159, 3)
        Me.picBlueLine.Name = "picBlueLine"
        Me.picBlueLine.Size = New System.Drawing.Size(100, 3)
        Me.picBlueLine.TabIndex = 120
        Me.picBlueLine.TabStop = False
        '
        'tabPages
        '
        Me.tabPages.FlatAppearance.BorderSize = 0
        Me.tabPages.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.tabPages.Font = New System.Drawing.Font("Segoe UI", 9.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tabPages.ForeColor = System.Drawing.Color.FromArgb(CType(CType(66, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(66, Byte), Integer))
        Me.tabPages.Location = New System.Drawing.Point(3, 3)
        Me.tabPages.Name = "tabPages"
        Me.tabPages.Size = New System.Drawing.Size(78, 29)
        Me.tabPages.TabIndex = 119
        Me.tabPages.Text = "Pages"
        Me.tabPages.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.tabPages.UseVisualStyleBackColor = True
        '
        'TableSizeSelector1
        '
        Me.TableSizeSelector1.BackColor = System.Drawing.SystemColors.Window
        Me.TableSizeSelector1.CellSpacing = 4
        Me.TableSizeSelector1.DisplayCellSize = 16
        Me.TableSizeSelector1.DisplaySize = New System.Drawing.Size(8, 8)
        Me.TableSizeSelector1.ForeColor = System.Drawing.SystemColors.Control
        Me.TableSizeSelector1.Location = New System.Drawing.Point(150, 319)
        Me.TableSizeSelector1.MaxTableSize = New System.Drawing.Size(0, 0)
        Me.TableSizeSelector1.Name = "TableSizeSelector1"
        Me.TableSizeSelector1.OutlineRectColor = System.Drawing.SystemColors.ControlDark
        Me.TableSizeSelector1.SelectedRectColor = System.Drawing.SystemColors.Highlight
        Me.TableSizeSelector1.Size = New System.Drawing.Size(165, 194)
        Me.TableSizeSelector1.TabIndex = 177
        Me.TableSizeSelector1.TextColor = System.Drawing.SystemColors.ControlText
        Me.TableSizeSelector1.Visible = False
        '
        'PropertiesCTL
        '
        Me.PropertiesCTL.BackColor = System.Drawing.SystemColors.Control
        Me.PropertiesCTL.EditEnable = True
        Me.PropertiesCTL.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PropertiesCTL.IsVisible = False
        Me.PropertiesCTL.Location = New System.Drawing.Point(19, 299)
        Me.PropertiesCTL.Margin = New System.Windows.Forms.Padding(5)
        Me.PropertiesCTL.Name = "PropertiesCTL"
        Me.PropertiesCTL.Size = New System.Drawing.Size(123, 160)
        Me.PropertiesCTL.TabIndex = 155
        Me.PropertiesCTL.Visible = False
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(11.0!, 28.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = False
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(1512, 1012)
        Me.Controls.Add(Me.SuperTabControl1)
        Me.Controls.Add(Me.panelLeftTabWell)
        Me.Controls.Add(Me.WarningBox3)
        Me.Controls.Add(Me.WarningBox2)
        Me.Controls.Add(Me.WarningBox1)
        Me.Controls.Add(Me.status2)
        Me.Controls.Add(Me.status)
        Me.Controls.Add(Me.pagesPanel)
        Me.Controls.Add(Me.pnlPrint)
        Me.Controls.Add(Me.tvIllLayers)
        Me.Controls.Add(Me.TableSizeSelector1)
        Me.Controls.Add(Me.DockSite2)
        Me.Controls.Add(Me.DockSite1)
        Me.Controls.Add(Me.PropertiesCTL)
        Me.Controls.Add(Me.ContextMenuBar1)
        Me.Controls.Add(Me.ribbonControl1)
        Me.Controls.Add(Me.DockSite3)
        Me.Controls.Add(Me.DockSite4)
        Me.Controls.Add(Me.DockSite5)
        Me.Controls.Add(Me.DockSite6)
        Me.Controls.Add(Me.DockSite7)
        Me.Controls.Add(Me.DockSite8)
        Me.Font = New System.Drawing.Font("Segoe UI", 8.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MinimumSize = New System.Drawing.Size(39, 71)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Print Editor"
        Me.ribbonControl1.ResumeLayout(False)
        Me.ribbonControl1.PerformLayout()
        Me.insertRibbon.ResumeLayout(False)
        Me.layoutRibbon.ResumeLayout(False)
        Me.propsRibbon.ResumeLayout(False)
        CType(Me.SuperTabControl1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControl1.ResumeLayout(False)
        Me.SuperTabControlPanel2.ResumeLayout(False)
        Me.panelEx1.ResumeLayout(False)
        Me.recentDocsItemPane.ResumeLayout(False)
        Me.SuperTabControlPanel3.ResumeLayout(False)
        Me.SuperTabControlPanel3.PerformLayout()
        Me.pnlPrintPreview.ResumeLayout(False)
        CType(Me.numPrintCopies, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SuperTabControlPanel4.ResumeLayout(False)
        CType(Me.ContextMenuBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPrint.ResumeLayout(False)
        Me.pnlPrint.PerformLayout()
        Me.MarginPanel.ResumeLayout(False)
        Me.OreintPanel.ResumeLayout(False)
        Me.OreintPanel.PerformLayout()
        Me.pagesPanel.ResumeLayout(False)
        CType(Me.sideToolBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.status, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.status2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panelLeftTabWell.ResumeLayout(False)
        CType(Me.picBlueLine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
