Imports System.IO, System.Text, System.Drawing.Imaging
Imports DevComponents.DotNetBar, CYRINO.VisualObjects, CYRINO.DesignSurface
Imports LT.CHelpers
Imports System.Drawing.Printing
Imports PrintSimulator
Imports LT.Controls
Imports PhotometryTELDENO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO

Partial Public Class frmMain
    Inherits Office2007RibbonForm

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Dim SuperTooltipInfo5 As DevComponents.DotNetBar.SuperTooltipInfo = New DevComponents.DotNetBar.SuperTooltipInfo
        Me.ProgressBarX1.Size = New System.Drawing.Size(286, 23)
        Me.ProgressBarX1.TabIndex = 112
        Me.ProgressBarX1.Text = "123"
        Me.pnlPrintPreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or (System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right)), System.Windows.Forms.AnchorStyles)
        Me.pnlPrintPreview.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.pnlPrintPreview.CanvasColor = System.Drawing.SystemColors.Control
        Me.pnlPrintPreview.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.pnlPrintPreview.Controls.Add(Me.lblPrintInfo)
        Me.pnlPrintPreview.DisabledBackColor = System.Drawing.Color.Empty
        Me.pnlPrintPreview.Font = New System.Drawing.Font("Segoe UI", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.pnlPrintPreview.Location = New System.Drawing.Point(344, 3)
        Me.pnlPrintPreview.Name = "pnlPrintPreview"
        Me.pnlPrintPreview.Size = New System.Drawing.Size(926, 976)
        Me.pnlPrintPreview.Style.Alignment = System.Drawing.StringAlignment.Center
        Me.pnlPrintPreview.Style.BackColor1.Color = System.Drawing.Color.Transparent
        Me.pnlPrintPreview.Style.BackgroundImagePosition = DevComponents.DotNetBar.eBackgroundImagePosition.Center
        Me.pnlPrintPreview.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine
        Me.pnlPrintPreview.Style.BorderColor.Color = System.Drawing.Color.Silver
        Me.pnlPrintPreview.Style.BorderSide = DevComponents.DotNetBar.eBorderSide.Left
        Me.pnlPrintPreview.Style.ForeColor.Color = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.pnlPrintPreview.Style.GradientAngle = 90
        Me.pnlPrintPreview.TabIndex = 111
        Me.pnlPrintPreview.Text = "Creating preview..."
        '
        'lblPrintInfo
        '
        Me.lblPrintInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblPrintInfo.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.lblPrintInfo.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrintInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(122, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.lblPrintInfo.Location = New System.Drawing.Point(13, 919)
        Me.lblPrintInfo.Name = "lblPrintInfo"
        Me.lblPrintInfo.Size = New System.Drawing.Size(901, 56)
        Me.lblPrintInfo.TabIndex = 0
        Me.lblPrintInfo.Text = "LabelX7"
        Me.lblPrintInfo.TextLineAlignment = System.Drawing.StringAlignment.Far
        '
        'chkPrintSelectAll
        '
        Me.chkPrintSelectAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkPrintSelectAll.AutoSize = True
        Me.chkPrintSelectAll.BackColor = System.Drawing.Color.Transparent
        Me.chkPrintSelectAll.Location = New System.Drawing.Point(236, 633)
        Me.chkPrintSelectAll.Name = "chkPrintSelectAll"
        Me.chkPrintSelectAll.Size = New System.Drawing.Size(118, 32)
        Me.chkPrintSelectAll.TabIndex = 109
        Me.chkPrintSelectAll.Text = "&Select All"
        Me.chkPrintSelectAll.UseVisualStyleBackColor = False
        Me.chkPrintSelectAll.Visible = False
        '
        'listPrintPages
        '
        Me.listPrintPages.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.listPrintPages.BackColor = System.Drawing.SystemColors.Control
        Me.listPrintPages.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.listPrintPages.HideSelection = False
        Me.listPrintPages.Location = New System.Drawing.Point(20, 268)
        Me.listPrintPages.Name = "listPrintPages"
        Me.listPrintPages.Size = New System.Drawing.Size(316, 678)
        Me.listPrintPages.TabIndex = 110
        Me.listPrintPages.UseCompatibleStateImageBehavior = False
        '
        'LabelX3
        '
        Me.LabelX3.BackColor = System.Drawing.Color.Transparent
        Me.LabelX3.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Dash
        Me.LabelX3.BackgroundStyle.BorderBottomColor = System.Drawing.Color.Gray
        Me.LabelX3.BackgroundStyle.BorderBottomWidth = 1
        Me.LabelX3.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.LabelX3.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelX3.ForeColor = System.Drawing.Color.DimGray
        Me.LabelX3.Location = New System.Drawing.Point(22, 238)
        Me.LabelX3.Name = "LabelX3"
        Me.LabelX3.Size = New System.Drawing.Size(288, 23)
        Me.LabelX3.TabIndex = 10
        Me.LabelX3.Text = "Pages"
        '
        'linkPrintUpdateLayout
        '
        Me.linkPrintUpdateLayout.AutoSize = True
        Me.linkPrintUpdateLayout.BackColor = System.Drawing.Color.Transparent
        Me.linkPrintUpdateLayout.Location = New System.Drawing.Point(143, 95)
        Me.linkPrintUpdateLayout.Name = "linkPrintUpdateLayout"
        Me.linkPrintUpdateLayout.Size = New System.Drawing.Size(276, 28)
        Me.linkPrintUpdateLayout.TabIndex = 9
        Me.linkPrintUpdateLayout.TabStop = True
        Me.linkPrintUpdateLayout.Text = "Select Printer and Page Layout"
        '
        'labelX5
        '
        Me.labelX5.BackColor = System.Drawing.Color.Transparent
        Me.labelX5.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.labelX5.ForeColor = System.Drawing.Color.Black
        Me.labelX5.Location = New System.Drawing.Point(189, 56)
        Me.labelX5.Name = "labelX5"
        Me.labelX5.Size = New System.Drawing.Size(48, 19)
        Me.labelX5.TabIndex = 8
        Me.labelX5.Text = "Copies:"
        '
        'numPrintCopies
        '
        Me.numPrintCopies.BackgroundStyle.Class = "DateTimeInputBackground"
        Me.numPrintCopies.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.numPrintCopies.ButtonFreeText.Shortcut = DevComponents.DotNetBar.eShortcut.F2
        Me.numPrintCopies.Location = New System.Drawing.Point(244, 55)
        Me.numPrintCopies.Name = "numPrintCopies"
        Me.numPrintCopies.ShowUpDown = True
        Me.numPrintCopies.Size = New System.Drawing.Size(66, 34)
        Me.numPrintCopies.TabIndex = 7
        Me.numPrintCopies.Value = 1
        '
        'labelX4
        '
        Me.labelX4.BackColor = System.Drawing.Color.Transparent
        Me.labelX4.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Dash
        Me.labelX4.BackgroundStyle.BorderBottomColor = System.Drawing.Color.Gray
        Me.labelX4.BackgroundStyle.BorderBottomWidth = 1
        Me.labelX4.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.labelX4.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelX4.ForeColor = System.Drawing.Color.DimGray
        Me.labelX4.Location = New System.Drawing.Point(22, 14)
        Me.labelX4.Name = "labelX4"
        Me.labelX4.Size = New System.Drawing.Size(288, 23)
        Me.labelX4.TabIndex = 6
        Me.labelX4.Text = "Print"
        '
        'btnPrintNow
        '
        Me.btnPrintNow.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton
        Me.btnPrintNow.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground
        Me.btnPrintNow.Image = CType(resources.GetObject("btnPrintNow.Image"), System.Drawing.Image)
        Me.btnPrintNow.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        Me.btnPrintNow.Location = New System.Drawing.Point(22, 56)
        Me.btnPrintNow.Name = "btnPrintNow"
        Me.btnPrintNow.Size = New System.Drawing.Size(109, 101)
        Me.btnPrintNow.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.btnPrintNow.TabIndex = 5
        Me.btnPrintNow.Text = "Print"
        '
        'PrintStage
        '
        Me.PrintStage.AttachedControl = Me.SuperTabControlPanel3
        Me.PrintStage.CommandParameter = ""
        Me.PrintStage.GlobalItem = False
        Me.PrintStage.KeyTips = "P"
        Me.PrintStage.Name = "PrintStage"
        Me.PrintStage.Text = "Print"
        '
        'SuperTabControlPanel1
        '
        Me.SuperTabControlPanel1.BackgroundImagePosition = DevComponents.DotNetBar.eStyleBackgroundImage.BottomRight
        Me.SuperTabControlPanel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel1.Location = New System.Drawing.Point(236, 0)
        Me.SuperTabControlPanel1.Name = "SuperTabControlPanel1"
        Me.SuperTabControlPanel1.Size = New System.Drawing.Size(1274, 1010)
        Me.SuperTabControlPanel1.TabIndex = 1
        Me.SuperTabControlPanel1.TabItem = Me.SuperTabItem1
        Me.SuperTabControlPanel1.Visible = False
        '
        'SuperTabItem1
        '
        Me.SuperTabItem1.AttachedControl = Me.SuperTabControlPanel1
        Me.SuperTabItem1.GlobalItem = False
        Me.SuperTabItem1.KeyTips = "R"
        Me.SuperTabItem1.Name = "SuperTabItem1"
        Me.SuperTabItem1.Text = "Recent"
        Me.SuperTabItem1.Visible = False
        '
        'SuperTabControlPanel4
        '
        Me.SuperTabControlPanel4.BackgroundImagePosition = DevComponents.DotNetBar.eStyleBackgroundImage.BottomRight
        Me.SuperTabControlPanel4.Controls.Add(Me.itemPanel2)
        Me.SuperTabControlPanel4.Controls.Add(Me.labelX6)
        Me.SuperTabControlPanel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTabControlPanel4.Location = New System.Drawing.Point(236, 0)
        Me.SuperTabControlPanel4.Name = "SuperTabControlPanel4"
        Me.SuperTabControlPanel4.Size = New System.Drawing.Size(1274, 1010)
        Me.SuperTabControlPanel4.TabIndex = 4
        Me.SuperTabControlPanel4.TabItem = Me.HelpStage
        Me.SuperTabControlPanel4.Visible = False
        '
        'itemPanel2
        '
        Me.itemPanel2.AutoScroll = True
        Me.itemPanel2.BackColor = System.Drawing.Color.Transparent
        Me.itemPanel2.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.itemPanel2.ContainerControlProcessDialogKey = True
        Me.itemPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.itemPanel2.DragDropSupport = True
        Me.itemPanel2.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.ButtonItem23, Me.ButtonItem56, Me.ButtonItem57})
        Me.itemPanel2.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.itemPanel2.LicenseKey = "YOUR_DOTNETBAR_LICENSE_KEY"
        Me.itemPanel2.Location = New System.Drawing.Point(0, 23)
        Me.itemPanel2.Name = "itemPanel2"
        Me.itemPanel2.ReserveLeftSpace = False
        Me.itemPanel2.Size = New System.Drawing.Size(1274, 987)
        Me.itemPanel2.TabIndex = 4
        '
        'ButtonItem23
        '
        Me.ButtonItem23.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem23.Command = Me.AppCommandWebLink
        Me.ButtonItem23.CommandParameter = "http://www.vendor.example/"
        Me.ButtonItem23.ForeColor = System.Drawing.Color.Black
        Me.ButtonItem23.Image = CType(resources.GetObject("ButtonItem23.Image"), System.Drawing.Image)
        Me.ButtonItem23.Name = "ButtonItem23"
        Me.ButtonItem23.Text = "<b>www.vendor.example</b><br/>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Gray" & Global.Microsoft.VisualBasic.ChrW(34) & ">Visit our web" & _
            "site for product new and updates</font>"
        '
        'AppCommandWebLink
        '
        Me.AppCommandWebLink.Name = "AppCommandWebLink"
        '
        'ButtonItem56
        '
        Me.ButtonItem56.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem56.Command = Me.AppCommandWebLink
        Me.ButtonItem56.CommandParameter = "http://www.vendor.example/support/knowledgebase.aspx"
        Me.ButtonItem56.ForeColor = System.Drawing.Color.Black
        Me.ButtonItem56.Image = CType(resources.GetObject("ButtonItem56.Image"), System.Drawing.Image)
        Me.ButtonItem56.Name = "ButtonItem56"
        Me.ButtonItem56.Text = "<b>Visual Knowledge Base</b><br/>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Gray" & Global.Microsoft.VisualBasic.ChrW(34) & ">Search or browse our on" & _
            "line Knowledge Base.</font>"
        '
        'ButtonItem57
        '
        Me.ButtonItem57.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem57.Command = Me.AppCommandWebLink
        Me.ButtonItem57.CommandParameter = "http://www.vendor.example/support/TrainingVideos/2012.aspx"
        Me.ButtonItem57.ForeColor = System.Drawing.Color.Black
        Me.ButtonItem57.Image = CType(resources.GetObject("ButtonItem57.Image"), System.Drawing.Image)
        Me.ButtonItem57.Name = "ButtonItem57"
        Me.ButtonItem57.Text = "<b>Movie Tutorials</b><br/>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Gray" & Global.Microsoft.VisualBasic.ChrW(34) & ">Watch getting start" & _
            "ed online movie tutorials</font>"
        '
        'labelX6
        '
        Me.labelX6.BackColor = System.Drawing.Color.Transparent
        Me.labelX6.BackgroundStyle.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Dash
        Me.labelX6.BackgroundStyle.BorderBottomColor = System.Drawing.Color.Gray
        Me.labelX6.BackgroundStyle.BorderBottomWidth = 1
        Me.labelX6.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.labelX6.Dock = System.Windows.Forms.DockStyle.Top
        Me.labelX6.Font = New System.Drawing.Font("Segoe UI", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labelX6.ForeColor = System.Drawing.Color.DimGray
        Me.labelX6.Location = New System.Drawing.Point(0, 0)
        Me.labelX6.Name = "labelX6"
        Me.labelX6.Size = New System.Drawing.Size(1274, 23)
        Me.labelX6.TabIndex = 3
        Me.labelX6.Text = "   Support"
        '
        'HelpStage
        '
        Me.HelpStage.AttachedControl = Me.SuperTabControlPanel4
        Me.HelpStage.GlobalItem = False
        Me.HelpStage.KeyTips = "H"
        Me.HelpStage.Name = "HelpStage"
        Me.HelpStage.Text = "Help"
        '
        'ButtonItem5
        '
        Me.ButtonItem5.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem5.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.ButtonItem5.Command = Me.AppCommand
        Me.ButtonItem5.CommandParameter = "save"
        Me.ButtonItem5.Image = CType(resources.GetObject("ButtonItem5.Image"), System.Drawing.Image)
        Me.ButtonItem5.ImagePaddingHorizontal = 18
        Me.ButtonItem5.ImagePaddingVertical = 10
        Me.ButtonItem5.KeyTips = "S"
        Me.ButtonItem5.Name = "ButtonItem5"
        Me.ButtonItem5.Stretch = True
        Me.ButtonItem5.Text = "Save"
        '
        'ButtonItem24
        '
        Me.ButtonItem24.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem24.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.ButtonItem24.Command = Me.AppCommand
        Me.ButtonItem24.CommandParameter = "saveas"
        Me.ButtonItem24.Image = CType(resources.GetObject("ButtonItem24.Image"), System.Drawing.Image)
        Me.ButtonItem24.ImagePaddingHorizontal = 18
        Me.ButtonItem24.ImagePaddingVertical = 10
        Me.ButtonItem24.KeyTips = "S"
        Me.ButtonItem24.Name = "ButtonItem24"
        Me.ButtonItem24.Stretch = True
        Me.ButtonItem24.Text = "Save As"
        '
        'btnOpenProject
        '
        Me.btnOpenProject.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnOpenProject.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.btnOpenProject.Image = CType(resources.GetObject("btnOpenProject.Image"), System.Drawing.Image)
        Me.btnOpenProject.ImagePaddingHorizontal = 18
        Me.btnOpenProject.ImagePaddingVertical = 10
        Me.btnOpenProject.KeyTips = "O"
        Me.btnOpenProject.Name = "btnOpenProject"
        Me.btnOpenProject.Stretch = True
        Me.btnOpenProject.Text = "Open"
        '
        'ButtonItem53
        '
        Me.ButtonItem53.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem53.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.ButtonItem53.Image = CType(resources.GetObject("ButtonItem53.Image"), System.Drawing.Image)
        Me.ButtonItem53.ImagePaddingHorizontal = 18
        Me.ButtonItem53.ImagePaddingVertical = 10
        Me.ButtonItem53.KeyTips = "C"
        Me.ButtonItem53.Name = "ButtonItem53"
        Me.ButtonItem53.Stretch = True
        Me.ButtonItem53.Text = "Close"
        Me.ButtonItem53.Visible = False
        '
        'ButtonItem54
        '
        Me.ButtonItem54.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem54.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.ButtonItem54.Image = CType(resources.GetObject("ButtonItem54.Image"), System.Drawing.Image)
        Me.ButtonItem54.ImagePaddingHorizontal = 18
        Me.ButtonItem54.ImagePaddingVertical = 10
        Me.ButtonItem54.KeyTips = "T"
        Me.ButtonItem54.Name = "ButtonItem54"
        Me.ButtonItem54.Stretch = True
        Me.ButtonItem54.Text = "Options"
        Me.ButtonItem54.Visible = False
        '
        'ButtonItem55
        '
        Me.ButtonItem55.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.ButtonItem55.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.ButtonItem55.Command = Me.AppCommand
        Me.ButtonItem55.CommandParameter = "exit"
        Me.ButtonItem55.Image = CType(resources.GetObject("ButtonItem55.Image"), System.Drawing.Image)
        Me.ButtonItem55.ImagePaddingHorizontal = 18
        Me.ButtonItem55.ImagePaddingVertical = 10
        Me.ButtonItem55.KeyTips = "X"
        Me.ButtonItem55.Name = "ButtonItem55"
        Me.ButtonItem55.Stretch = True
        Me.ButtonItem55.Text = "Close"
        '
        'btnProjRefresh
        '
        Me.btnProjRefresh.ButtonStyle = DevComponents.DotNetBar.eButtonStyle.ImageAndText
        Me.btnProjRefresh.ColorTable = DevComponents.DotNetBar.eButtonColor.Blue
        Me.btnProjRefresh.Command = Me.AppCommand
        Me.btnProjRefresh.CommandParameter = "refreshproj"
        Me.btnProjRefresh.ImageFixedSize = New System.Drawing.Size(16, 16)
        Me.btnProjRefresh.ImagePaddingHorizontal = 18
        Me.btnProjRefresh.ImagePaddingVertical = 10
        Me.btnProjRefresh.KeyTips = "T"
        Me.btnProjRefresh.Name = "btnProjRefresh"
        Me.btnProjRefresh.Stretch = True
        Me.btnProjRefresh.Text = "Refresh Project"
        Me.btnProjRefresh.Visible = False
        '
        'pageRibbonTab
        '
        Me.pageRibbonTab.Command = Me.AppCommand
        Me.pageRibbonTab.CommandParameter = "pagetab"
        Me.pageRibbonTab.Name = "pageRibbonTab"
        Me.pageRibbonTab.Panel = Me.layoutRibbon
        Me.pageRibbonTab.Text = "Home"
        '
        'insertRibbonTab
        '
        Me.insertRibbonTab.Checked = True
        Me.insertRibbonTab.Command = Me.AppCommand
        Me.insertRibbonTab.CommandParameter = "inserttab"
        Me.insertRibbonTab.Name = "insertRibbonTab"
        Me.insertRibbonTab.Panel = Me.insertRibbon
        Me.insertRibbonTab.Text = "Insert"
        '
        'propsRibbonTab
        '
        Me.propsRibbonTab.Name = "propsRibbonTab"
        Me.propsRibbonTab.Panel = Me.propsRibbon
        Me.propsRibbonTab.Text = "Properties"
        '
        'buttonChangeStyle
        '
        Me.buttonChangeStyle.AutoCheckOnClick = True
        Me.buttonChangeStyle.AutoExpandOnClick = True
        Me.buttonChangeStyle.ItemAlignment = DevComponents.DotNetBar.eItemAlignment.Far
        Me.buttonChangeStyle.Name = "buttonChangeStyle"
        Me.buttonChangeStyle.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.buttonStyleOffice2007Silver, Me.buttonStyleOffice2007Blue, Me.buttonStyleOffice2007Black, Me.buttonStyleCustom})
        Me.buttonChangeStyle.Text = "Style"
        '
        'buttonStyleOffice2007Silver
        '
        Me.buttonStyleOffice2007Silver.AutoCheckOnClick = True
        Me.buttonStyleOffice2007Silver.Checked = True
        Me.buttonStyleOffice2007Silver.Command = Me.AppCommandTheme
        Me.buttonStyleOffice2007Silver.CommandParameter = "Silver"
        Me.buttonStyleOffice2007Silver.Name = "buttonStyleOffice2007Silver"
        Me.buttonStyleOffice2007Silver.Text = "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Silver" & Global.Microsoft.VisualBasic.ChrW(34) & "><b>Silver</b></font>"
        '
        'AppCommandTheme
        '
        Me.AppCommandTheme.Name = "AppCommandTheme"
        '
        'buttonStyleOffice2007Blue
        '
        Me.buttonStyleOffice2007Blue.Command = Me.AppCommandTheme
        Me.buttonStyleOffice2007Blue.CommandParameter = "Blue"
        Me.buttonStyleOffice2007Blue.Name = "buttonStyleOffice2007Blue"
        Me.buttonStyleOffice2007Blue.OptionGroup = "style"
        Me.buttonStyleOffice2007Blue.Text = "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Blue" & Global.Microsoft.VisualBasic.ChrW(34) & "><b>Blue</b></font>"
        '
        'buttonStyleOffice2007Black
        '
        Me.buttonStyleOffice2007Black.AutoCheckOnClick = True
        Me.buttonStyleOffice2007Black.Command = Me.AppCommandTheme
        Me.buttonStyleOffice2007Black.CommandParameter = "Black"
        Me.buttonStyleOffice2007Black.Name = "buttonStyleOffice2007Black"
        Me.buttonStyleOffice2007Black.OptionGroup = "style"
        Me.buttonStyleOffice2007Black.Text = "<font color=" & Global.Microsoft.VisualBasic.ChrW(34) & "Black" & Global.Microsoft.VisualBasic.ChrW(34) & "><b>Black</b></font>"
        '
        'buttonStyleCustom
        '
        Me.buttonStyleCustom.BeginGroup = True
        Me.buttonStyleCustom.Command = Me.AppCommandTheme
        Me.buttonStyleCustom.CommandParameter = ""
        Me.buttonStyleCustom.Name = "buttonStyleCustom"
        Me.buttonStyleCustom.Text = "Custom scheme"
        '
        'bSave
        '
        Me.bSave.Command = Me.AppCommand
        Me.bSave.CommandParameter = "save"
        Me.bSave.GlobalName = "save"
        Me.bSave.Image = CType(resources.GetObject("bSave.Image"), System.Drawing.Image)
        Me.bSave.KeyTips = "S"
        Me.bSave.Name = "bSave"
        Me.bSave.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlS)
        Me.bSave.Text = "&Save"
        Me.bSave.Tooltip = "Save print project"
        '
        'tPrint
        '
        Me.tPrint.Command = Me.AppCommand
        Me.tPrint.CommandParameter = "print"
        Me.tPrint.GlobalName = "print"
        Me.tPrint.Image = CType(resources.GetObject("tPrint.Image"), System.Drawing.Image)
        Me.tPrint.KeyTips = "P"
        Me.tPrint.Name = "tPrint"
        Me.tPrint.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlP)
        Me.tPrint.Text = "&Print"
        Me.tPrint.Tooltip = "Print single or multiple pages"
        '
        'bUndo
        '
        Me.bUndo.Command = Me.AppCommand
        Me.bUndo.CommandParameter = "undo"
        Me.bUndo.DisabledImage = CType(resources.GetObject("bUndo.DisabledImage"), System.Drawing.Image)
        Me.bUndo.GlobalName = "undo"
        Me.bUndo.Image = CType(resources.GetObject("bUndo.Image"), System.Drawing.Image)
        Me.bUndo.Name = "bUndo"
        Me.bUndo.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ)
        Me.bUndo.Text = "&Undo"
        Me.bUndo.Tooltip = "Undo"
        '
        'bRedo
        '
        Me.bRedo.Command = Me.AppCommand
        Me.bRedo.CommandParameter = "redo"
        Me.bRedo.DisabledImage = CType(resources.GetObject("bRedo.DisabledImage"), System.Drawing.Image)
        Me.bRedo.GlobalName = "redo"
        Me.bRedo.Image = CType(resources.GetObject("bRedo.Image"), System.Drawing.Image)
        Me.bRedo.Name = "bRedo"
        Me.bRedo.OptionGroup = "redo"
        Me.bRedo.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlR)
        Me.bRedo.Text = "&Redo"
        Me.bRedo.Tooltip = "Redo last undo"
        '
        'btnProjectRefresh
        '
        Me.btnProjectRefresh.Command = Me.AppCommand
        Me.btnProjectRefresh.CommandParameter = "refreshgeo"
        Me.btnProjectRefresh.Image = CType(resources.GetObject("btnProjectRefresh.Image"), System.Drawing.Image)
        Me.btnProjectRefresh.Name = "btnProjectRefresh"
        Me.btnProjectRefresh.Symbol = Global.Microsoft.VisualBasic.ChrW(&HF021)
        Me.btnProjectRefresh.SymbolSize = 14.0!
        Me.btnProjectRefresh.Text = "Refresh Project"
        Me.btnProjectRefresh.Tooltip = "Refresh Project"
        Me.btnProjectRefresh.Visible = False
        '
        'RibbonTabItemGroup1
        '
        Me.RibbonTabItemGroup1.Color = DevComponents.DotNetBar.eRibbonTabGroupColor.Orange
        Me.RibbonTabItemGroup1.GroupTitle = "Tab Group"
        Me.RibbonTabItemGroup1.Name = "RibbonTabItemGroup1"
        Me.RibbonTabItemGroup1.Style.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(159, Byte), Integer))
        Me.RibbonTabItemGroup1.Style.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(249, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(226, Byte), Integer))
        Me.RibbonTabItemGroup1.Style.BackColorGradientAngle = 90
        Me.RibbonTabItemGroup1.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup1.Style.BorderBottomWidth = 1
        Me.RibbonTabItemGroup1.Style.BorderColor = System.Drawing.Color.FromArgb(CType(CType(154, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.RibbonTabItemGroup1.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup1.Style.BorderLeftWidth = 1
        Me.RibbonTabItemGroup1.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup1.Style.BorderRightWidth = 1
        Me.RibbonTabItemGroup1.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup1.Style.BorderTopWidth = 1
        Me.RibbonTabItemGroup1.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonTabItemGroup1.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        Me.RibbonTabItemGroup1.Style.TextColor = System.Drawing.Color.Black
        Me.RibbonTabItemGroup1.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        '
        'RibbonTabItemGroup2
        '
        Me.RibbonTabItemGroup2.GroupTitle = "New Group"
        Me.RibbonTabItemGroup2.Name = "RibbonTabItemGroup2"
        Me.RibbonTabItemGroup2.Style.BackColor = System.Drawing.Color.FromArgb(CType(CType(174, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(148, Byte), Integer))
        Me.RibbonTabItemGroup2.Style.BackColor2 = System.Drawing.Color.FromArgb(CType(CType(144, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(123, Byte), Integer))
        Me.RibbonTabItemGroup2.Style.BackColorGradientAngle = 90
        Me.RibbonTabItemGroup2.Style.BorderBottom = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup2.Style.BorderBottomWidth = 1
        Me.RibbonTabItemGroup2.Style.BorderColor = System.Drawing.Color.FromArgb(CType(CType(154, Byte), Integer), CType(CType(58, Byte), Integer), CType(CType(59, Byte), Integer))
        Me.RibbonTabItemGroup2.Style.BorderLeft = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup2.Style.BorderLeftWidth = 1
        Me.RibbonTabItemGroup2.Style.BorderRight = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup2.Style.BorderRightWidth = 1
        Me.RibbonTabItemGroup2.Style.BorderTop = DevComponents.DotNetBar.eStyleBorderType.Solid
        Me.RibbonTabItemGroup2.Style.BorderTopWidth = 1
        Me.RibbonTabItemGroup2.Style.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.RibbonTabItemGroup2.Style.TextAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Center
        Me.RibbonTabItemGroup2.Style.TextColor = System.Drawing.Color.White
        Me.RibbonTabItemGroup2.Style.TextLineAlignment = DevComponents.DotNetBar.eStyleTextAlignment.Near
        Me.RibbonTabItemGroup2.Style.TextShadowColor = System.Drawing.Color.Black
        Me.RibbonTabItemGroup2.Style.TextShadowOffset = New System.Drawing.Point(1, 1)
        '
        'ContextMenuBar1
        '
        Me.ContextMenuBar1.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ContextMenuBar1.IsMaximized = False
        Me.ContextMenuBar1.Items.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.bTabMenu, Me.bContext})
        Me.ContextMenuBar1.Location = New System.Drawing.Point(150, 234)
        Me.ContextMenuBar1.Name = "ContextMenuBar1"
        Me.ContextMenuBar1.Size = New System.Drawing.Size(192, 27)
        Me.ContextMenuBar1.Stretch = True
        Me.ContextMenuBar1.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007
        Me.ContextMenuBar1.TabIndex = 113
        Me.ContextMenuBar1.TabStop = False
        Me.ContextMenuBar1.WrapItemsDock = True
        '
        'bTabMenu
        '
        Me.bTabMenu.AutoExpandOnClick = True
        Me.bTabMenu.Name = "bTabMenu"
        Me.bTabMenu.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cPageAddBlank, Me.mPageAdd, Me.mPageCopy, Me.mPageRename, Me.mPageRemove})
        Me.bTabMenu.Text = "bTabMenu"
        '
        'cPageAddBlank
        '
        Me.cPageAddBlank.GlobalName = "pageaddblank"
        Me.cPageAddBlank.Name = "cPageAddBlank"
        Me.cPageAddBlank.Text = "Add &Blank Page"
        '
        'mPageAdd
        '
        Me.mPageAdd.GlobalName = "pageadd"
        Me.mPageAdd.Name = "mPageAdd"
        Me.mPageAdd.Text = "<b>&Add Default Page</b>"
        '
        'mPageCopy
        '
        Me.mPageCopy.GlobalName = "pagecopy"
        Me.mPageCopy.Name = "mPageCopy"
        Me.mPageCopy.Text = "Du&plicate This Page"
        '
        'mPageRename
        '
        Me.mPageRename.BeginGroup = True
        Me.mPageRename.GlobalName = "pagerename"
        Me.mPageRename.Name = "mPageRename"
        Me.mPageRename.Text = "Re&name Page"
        '
        'mPageRemove
        '
        Me.mPageRemove.BeginGroup = True
        Me.mPageRemove.GlobalName = "pageremove"
        Me.mPageRemove.Name = "mPageRemove"
        Me.mPageRemove.Text = "&Delete Page"
        '
        'bContext
        '
        Me.bContext.AutoExpandOnClick = True
        Me.bContext.Name = "bContext"
        Me.bContext.SubItems.AddRange(New DevComponents.DotNetBar.BaseItem() {Me.cZoomSelection, Me.cmTableLabel, Me.cmColumnInsert, Me.cmColumnHide, Me.cmColumnHideGroup, Me.cmColumnDel, Me.cmRowsExpand, Me.cmRowsCollapse, Me.cSendToFront, Me.cSendToBack, Me.cLockObject, Me.cCut, Me.cCopy, Me.cCopy2, Me.cPaste, Me.ButtonItem20, Me.cDelete, Me.cSaveAsTemplate, Me.cSaveDefault, Me.btnShowPropPanel})
        Me.bContext.Text = "bContext"
        '
        'cZoomSelection
        '
        Me.cZoomSelection.GlobalName = "zoomwindow"
        Me.cZoomSelection.Image = CType(resources.GetObject("cZoomSelection.Image"), System.Drawing.Image)
        Me.cZoomSelection.Name = "cZoomSelection"
        Me.cZoomSelection.Text = "&Zoom Selection"
        '
        'cmTableLabel
        '
        Me.cmTableLabel.BackColor = System.Drawing.Color.FromArgb(CType(CType(217, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(236, Byte), Integer))
        Me.cmTableLabel.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        Me.cmTableLabel.BorderType = CType(4, DevComponents.DotNetBar.eBorderType)
        Me.cmTableLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(21, Byte), Integer), CType(CType(110, Byte), Integer))
        Me.cmTableLabel.Name = "cmTableLabel"
        Me.cmTableLabel.PaddingBottom = 1
        Me.cmTableLabel.PaddingLeft = 10
        Me.cmTableLabel.PaddingTop = 1
        Me.cmTableLabel.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer), CType(CType(197, Byte), Integer))
        Me.cmTableLabel.Text = "Table"
        '
        'cmColumnInsert
        '
        Me.cmColumnInsert.Command = Me.AppCommand
        Me.cmColumnInsert.CommandParameter = "columnadd"
        Me.cmColumnInsert.Name = "cmColumnInsert"
        Me.cmColumnInsert.Text = "&Add Column"
        Me.cmColumnInsert.Visible = False
        '
        'cmColumnHide
        '
        Me.cmColumnHide.Command = Me.AppCommand
        Me.cmColumnHide.CommandParameter = "column_"
        Me.cmColumnHide.FontBold = True
        Me.cmColumnHide.Name = "cmColumnHide"
        Me.cmColumnHide.Text = "&Hide Column"
        Me.cmColumnHide.Visible = False
        '
        'cmColumnHideGroup
        '
        Me.cmColumnHideGroup.Command = Me.AppCommand
        Me.cmColumnHideGroup.CommandParameter = "columngroup_"
        Me.cmColumnHideGroup.Name = "cmColumnHideGroup"
        Me.cmColumnHideGroup.Text = "&Hide Column2"
        Me.cmColumnHideGroup.Visible = False
        '
        'cmColumnDel
        '
        Me.cmColumnDel.Command = Me.AppCommand
        Me.cmColumnDel.CommandParameter = "columndelete"
        Me.cmColumnDel.Name = "cmColumnDel"
        Me.cmColumnDel.Text = "Delete Column"
        Me.cmColumnDel.Visible = False
        '
        'cmRowsExpand
        '
        Me.cmRowsExpand.Command = Me.AppCommand
        Me.cmRowsExpand.CommandParameter = "expandall"
        Me.cmRowsExpand.Name = "cmRowsExpand"
        Me.cmRowsExpand.Text = "Expand All Rows"
        Me.cmRowsExpand.Visible = False
        '
        'cmRowsCollapse
        '
        Me.cmRowsCollapse.Command = Me.AppCommand
        Me.cmRowsCollapse.CommandParameter = "collapseall"
        Me.cmRowsCollapse.Name = "cmRowsCollapse"
        Me.cmRowsCollapse.Text = "Collapse All Rows"
        Me.cmRowsCollapse.Visible = False
        '
        'cSendToFront
        '
        Me.cSendToFront.BeginGroup = True
        Me.cSendToFront.GlobalName = "sendtofront"
        Me.cSendToFront.Image = CType(resources.GetObject("cSendToFront.Image"), System.Drawing.Image)
        Me.cSendToFront.Name = "cSendToFront"
        Me.cSendToFront.Text = "&Bring to Front"
        '
        'cSendToBack
        '
        Me.cSendToBack.GlobalName = "sendtoback"
        Me.cSendToBack.Image = CType(resources.GetObject("cSendToBack.Image"), System.Drawing.Image)
        Me.cSendToBack.Name = "cSendToBack"
        Me.cSendToBack.Text = "Send to Back"
        '
        'cLockObject
        '
        Me.cLockObject.GlobalName = "itemlock"
        Me.cLockObject.Image = CType(resources.GetObject("cLockObject.Image"), System.Drawing.Image)
        Me.cLockObject.Name = "cLockObject"
        Me.cLockObject.Text = "&Lock Position"
        '
        'cCut
        '
        Me.cCut.BeginGroup = True
        Me.cCut.GlobalName = "cut"
        Me.cCut.Name = "cCut"
        Me.cCut.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX)
        Me.cCut.Tag = "cut"
        Me.cCut.Text = "Cu&t"
        '
        'cCopy
        '
        Me.cCopy.GlobalName = "copy"
        Me.cCopy.Image = CType(resources.GetObject("cCopy.Image"), System.Drawing.Image)
        Me.cCopy.Name = "cCopy"
        Me.cCopy.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC)
        Me.cCopy.Text = "&Copy"
        '
        'cCopy2
        '
        Me.cCopy2.GlobalName = "copy2"
        Me.cCopy2.Name = "cCopy2"
        Me.cCopy2.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlL)
        Me.cCopy2.Text = "Copy and Locate"
        '
        'cPaste
        '
        Me.cPaste.GlobalName = "paste"
        Me.cPaste.Image = CType(resources.GetObject("cPaste.Image"), System.Drawing.Image)
        Me.cPaste.Name = "cPaste"
        Me.cPaste.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
        Me.cPaste.Text = "&Paste"
        Me.cPaste.Tooltip = "Paste"
        '
        'ButtonItem20
        '
        Me.ButtonItem20.GlobalName = "selectall"
        Me.ButtonItem20.Name = "ButtonItem20"
        Me.ButtonItem20.Shortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA)
        Me.ButtonItem20.Text = "Select All"
        '
        'cDelete
        '
        Me.cDelete.GlobalName = "delete"
        Me.cDelete.Image = CType(resources.GetObject("cDelete.Image"), System.Drawing.Image)
        Me.cDelete.Name = "cDelete"
        Me.cDelete.Text = "&Delete"
        '
        'cSaveAsTemplate
        '
        Me.cSaveAsTemplate.BeginGroup = True
        Me.cSaveAsTemplate.GlobalName = "saveobject"
        Me.cSaveAsTemplate.Name = "cSaveAsTemplate"
        Me.cSaveAsTemplate.Text = "Save as User Template..."
        '
        'cSaveDefault
        '
        Me.cSaveDefault.GlobalName = "setdefaultobject"
        Me.cSaveDefault.Name = "cSaveDefault"
        Me.cSaveDefault.Text = "Save as Default"
        '
        'btnShowPropPanel
        '
        Me.btnShowPropPanel.Command = Me.AppCommand
        Me.btnShowPropPanel.CommandParameter = "showprops"
        Me.btnShowPropPanel.Name = "btnShowPropPanel"
        Me.btnShowPropPanel.Text = "&Properties"
        '
        'LabelItem13
        '
        Me.LabelItem13.Name = "LabelItem13"
        Me.LabelItem13.Text = "Text:"
        '
        'ItemContainer24
        '
        Me.ItemContainer24.BackgroundStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer24.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical
        Me.ItemContainer24.Name = "ItemContainer24"
        Me.ItemContainer24.TitleMouseOverStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        Me.ItemContainer24.TitleStyle.CornerType = DevComponents.DotNetBar.eCornerType.Square
        '
        'item_283
        '
        Me.item_283.GlobalName = "item_283"
        Me.item_283.ImageIndex = 0
        Me.item_283.Name = "item_283"
        Me.item_283.Text = "Refresh"
        '
        'item_284
        '
        Me.item_284.BeginGroup = True
        Me.item_284.GlobalName = "item_284"
        Me.item_284.ImageIndex = 1
        Me.item_284.Name = "item_284"
        Me.item_284.Text = "Show all Files"
        '
        'item_285
        '
        Me.item_285.BeginGroup = True
        Me.item_285.GlobalName = "item_285"
        Me.item_285.ImageIndex = 2
        Me.item_285.Name = "item_285"
        Me.item_285.Text = "Properties"
        '
        'DotNetBarManager1
        '
        Me.DotNetBarManager1.ApplyDocumentBarStyle = False
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlY)
        Me.DotNetBarManager1.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ)
        Me.DotNetBarManager1.BottomDockSite = Me.DockSite4
        Me.DotNetBarManager1.EnableFullSizeDock = False
        Me.DotNetBarManager1.LeftDockSite = Me.DockSite1
        Me.DotNetBarManager1.LicenseKey = "YOUR_DOTNETBAR_LICENSE_KEY"
        Me.DotNetBarManager1.MdiSystemItemVisible = False
        Me.DotNetBarManager1.ParentForm = Me
        Me.DotNetBarManager1.RightDockSite = Me.DockSite2
        Me.DotNetBarManager1.ShowResetButton = True
        Me.DotNetBarManager1.Style = DevComponents.DotNetBar.eDotNetBarStyle.StyleManagerControlled
        Me.DotNetBarManager1.ToolbarBottomDockSite = Me.DockSite8
        Me.DotNetBarManager1.ToolbarLeftDockSite = Me.DockSite5
        Me.DotNetBarManager1.ToolbarRightDockSite = Me.DockSite6
        Me.DotNetBarManager1.ToolbarTopDockSite = Me.DockSite7
        Me.DotNetBarManager1.TopDockSite = Me.DockSite3
        '
        'DockSite4
        '
        Me.DockSite4.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite4.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite4.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite4.Location = New System.Drawing.Point(5, 1010)
        Me.DockSite4.Name = "DockSite4"
        Me.DockSite4.Size = New System.Drawing.Size(1502, 0)
        Me.DockSite4.TabIndex = 171
        Me.DockSite4.TabStop = False
        '
        'DockSite1
        '
        Me.DockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite1.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite1.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite1.Location = New System.Drawing.Point(5, 156)
        Me.DockSite1.Name = "DockSite1"
        Me.DockSite1.Size = New System.Drawing.Size(0, 854)
        Me.DockSite1.TabIndex = 168
        Me.DockSite1.TabStop = False
        '
        'DockSite2
        '
        Me.DockSite2.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite2.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite2.Location = New System.Drawing.Point(1507, 156)
        Me.DockSite2.Name = "DockSite2"
        Me.DockSite2.Size = New System.Drawing.Size(0, 854)
        Me.DockSite2.TabIndex = 169
        Me.DockSite2.TabStop = False
        '
        'DockSite8
        '
        Me.DockSite8.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite8.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockSite8.Location = New System.Drawing.Point(5, 1010)
        Me.DockSite8.Name = "DockSite8"
        Me.DockSite8.Size = New System.Drawing.Size(1502, 0)
        Me.DockSite8.TabIndex = 175
        Me.DockSite8.TabStop = False
        '
        'DockSite5
        '
        Me.DockSite5.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite5.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockSite5.Location = New System.Drawing.Point(5, 1)
        Me.DockSite5.Name = "DockSite5"
        Me.DockSite5.Size = New System.Drawing.Size(0, 1009)
        Me.DockSite5.TabIndex = 172
        Me.DockSite5.TabStop = False
        '
        'DockSite6
        '
        Me.DockSite6.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite6.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockSite6.Location = New System.Drawing.Point(1507, 1)
        Me.DockSite6.Name = "DockSite6"
        Me.DockSite6.Size = New System.Drawing.Size(0, 1009)
        Me.DockSite6.TabIndex = 173
        Me.DockSite6.TabStop = False
        '
        'DockSite7
        '
        Me.DockSite7.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite7.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite7.Location = New System.Drawing.Point(5, 1)
        Me.DockSite7.Name = "DockSite7"
        Me.DockSite7.Size = New System.Drawing.Size(1502, 0)
        Me.DockSite7.TabIndex = 174
        Me.DockSite7.TabStop = False
        '
        'DockSite3
        '
        Me.DockSite3.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite3.Dock = System.Windows.Forms.DockStyle.Top
        Me.DockSite3.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite3.Location = New System.Drawing.Point(5, 1)
        Me.DockSite3.Name = "DockSite3"
        Me.DockSite3.Size = New System.Drawing.Size(1502, 0)
        Me.DockSite3.TabIndex = 170
        Me.DockSite3.TabStop = False
        '
        'SuperTooltip1
        '
        Me.SuperTooltip1.DefaultTooltipSettings = SuperTooltipInfo5
        Me.SuperTooltip1.LicenseKey = "YOUR_DOTNETBAR_LICENSE_KEY"
        '
        'tvIllLayers
        '
        Me.tvIllLayers.Location = New System.Drawing.Point(1219, 295)
        Me.tvIllLayers.Name = "tvIllLayers"
        Me.tvIllLayers.ShowLines = False
        Me.tvIllLayers.Size = New System.Drawing.Size(282, 439)
        Me.tvIllLayers.TabIndex = 2
        Me.tvIllLayers.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Layers 16x16.png")
        '
        'LabelItem3
        '
        Me.LabelItem3.Name = "LabelItem3"
        Me.LabelItem3.PaddingLeft = 2
        Me.LabelItem3.PaddingRight = 2
        Me.LabelItem3.SingleLineColor = System.Drawing.Color.FromArgb(CType(CType(59, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(156, Byte), Integer))
        Me.LabelItem3.Text = "X: 100     Y: 120"
        Me.LabelItem3.Width = 130
        '
        'pnlPrint
        '
        Me.pnlPrint.AutoSize = True
        Me.pnlPrint.BackColor = System.Drawing.SystemColors.Control
        Me.pnlPrint.Controls.Add(Me.btnPrintApplyAll)
        Me.pnlPrint.Controls.Add(Me.Button1)
        Me.pnlPrint.Controls.Add(Me.txtPrintHeight)
        Me.pnlPrint.Controls.Add(Me.txtPrintWidth)
        Me.pnlPrint.Controls.Add(Me.lblHeight)
        Me.pnlPrint.Controls.Add(Me.chkCustomPaper)
        Me.pnlPrint.Controls.Add(Me.cPaperSizes)
        Me.pnlPrint.Controls.Add(Me.btnPaperSelect)
        Me.pnlPrint.Controls.Add(Me.Label6)
        Me.pnlPrint.Controls.Add(Me.Label1)
        Me.pnlPrint.Controls.Add(Me.cmbPrintersSelect)
        Me.pnlPrint.Controls.Add(Me.MarginPanel)
        Me.pnlPrint.Controls.Add(Me.OreintPanel)
        Me.pnlPrint.Controls.Add(Me.txtPaperName)
        Me.pnlPrint.Location = New System.Drawing.Point(321, 295)
        Me.pnlPrint.Name = "pnlPrint"
        Me.pnlPrint.Size = New System.Drawing.Size(432, 297)
        Me.pnlPrint.TabIndex = 179
        Me.pnlPrint.Visible = False
        '
        'btnPrintApplyAll
        '
        Me.btnPrintApplyAll.AutoSize = True
        Me.btnPrintApplyAll.Location = New System.Drawing.Point(12, 259)
        Me.btnPrintApplyAll.Name = "btnPrintApplyAll"
        Me.btnPrintApplyAll.Size = New System.Drawing.Size(196, 32)
        Me.btnPrintApplyAll.TabIndex = 124
        Me.btnPrintApplyAll.Text = "&Apply to all pages"
        Me.btnPrintApplyAll.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.AutoSize = True
        Me.Button1.Image = CType(resources.GetObject("Button1.Image"), System.Drawing.Image)
        Me.Button1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Button1.Location = New System.Drawing.Point(333, 248)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(84, 41)
        Me.Button1.TabIndex = 123
        Me.Button1.Text = "&Print"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'txtPrintHeight
        '
        Me.txtPrintHeight.Location = New System.Drawing.Point(156, 79)
        Me.txtPrintHeight.Name = "txtPrintHeight"
        Me.txtPrintHeight.Size = New System.Drawing.Size(54, 34)
        Me.txtPrintHeight.TabIndex = 122
        '
        'txtPrintWidth
        '
        Me.txtPrintWidth.Location = New System.Drawing.Point(78, 79)
        Me.txtPrintWidth.Name = "txtPrintWidth"
        Me.txtPrintWidth.Size = New System.Drawing.Size(54, 34)
        Me.txtPrintWidth.TabIndex = 121
        '
        'lblHeight
        '
        Me.lblHeight.Location = New System.Drawing.Point(130, 81)
        Me.lblHeight.Name = "lblHeight"
        Me.lblHeight.Size = New System.Drawing.Size(26, 19)
        Me.lblHeight.TabIndex = 109
        Me.lblHeight.Text = "X"
        Me.lblHeight.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'chkCustomPaper
        '
        Me.chkCustomPaper.AutoSize = True
        Me.chkCustomPaper.Location = New System.Drawing.Point(78, 113)
        Me.chkCustomPaper.Name = "chkCustomPaper"
        Me.chkCustomPaper.Size = New System.Drawing.Size(235, 32)
        Me.chkCustomPaper.TabIndex = 119
        Me.chkCustomPaper.Text = "Use Custom paper size"
        Me.chkCustomPaper.UseVisualStyleBackColor = True
        '
        'cPaperSizes
        '
        Me.cPaperSizes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cPaperSizes.Items.AddRange(New Object() {"1", "2"})
        Me.cPaperSizes.Location = New System.Drawing.Point(303, 90)
        Me.cPaperSizes.Name = "cPaperSizes"
        Me.cPaperSizes.Size = New System.Drawing.Size(84, 36)
        Me.cPaperSizes.TabIndex = 107
        '
        'btnPaperSelect
        '
        Me.btnPaperSelect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPaperSelect.AutoSize = True
        Me.btnPaperSelect.Location = New System.Drawing.Point(267, 52)
        Me.btnPaperSelect.Name = "btnPaperSelect"
        Me.btnPaperSelect.Size = New System.Drawing.Size(149, 41)
        Me.btnPaperSelect.TabIndex = 118
        Me.btnPaperSelect.Text = "&Select Paper"
        Me.btnPaperSelect.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 57)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(65, 28)
        Me.Label6.TabIndex = 110
        Me.Label6.Text = "Paper:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 28)
        Me.Label1.TabIndex = 109
        Me.Label1.Text = "Printer:"
        '
        'cmbPrintersSelect
        '
        Me.cmbPrintersSelect.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPrintersSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPrintersSelect.Items.AddRange(New Object() {"1", "2"})
        Me.cmbPrintersSelect.Location = New System.Drawing.Point(78, 12)
        Me.cmbPrintersSelect.Name = "cmbPrintersSelect"
        Me.cmbPrintersSelect.Size = New System.Drawing.Size(338, 36)
    End Sub

#End Region

End Class
