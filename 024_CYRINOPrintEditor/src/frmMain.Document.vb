' Option Compare Text makes every string comparison here case-insensitive, including the ribbon
' text checks and the empty file name test. This part of the main form keeps document state: a
' dirty flag that marks print and export previews stale, project and template folders, and the
' IsUpdating and IsReLoading flags. It also drives the status bar, the context menu, the ribbon
' tabs and the theme commands. frmMain_Load runs AppStartUp, assigns fMain, sets IsUpdating and
' then loads settings before ApplicationInitialize. IsUpdating suppresses dirty notifications and
' activation refreshes, and closing sets it around cleanup. ProjectSave and ProjectNew both finish
' by clearing IsDirty.
Option Compare Text

Imports DD = CYRINO.Display.Designer
Imports DX = CYRINO.Display.DXFExporter
Imports CYRINO.DesignSurface
Imports CYRINO.GraphicObjects
Imports CYRINO.ProductSelection
Imports CYRINO.CADEditor
Imports CYRINO.Display
Imports CYRINO.PrintEditor.modMain
Imports CYRINO.Util
Imports DW = CYRINO.Display.DWGExporter
Imports DevComponents.DotNetBar
Imports System.IO
Imports System.Xml.Serialization
Imports CYRINO.Tool
Imports DevComponents.DotNetBar.Rendering
Imports CYRINO.GraphicObjects.modEnums

Partial Public Class frmMain
    Inherits Office2007RibbonForm

    ' BEGIN COMMAND HANDLING
#Region "Document"

    ''' <summary>
    ''' Strings on false/true toggles properties of the current project, and queue a re-render
    ''' </summary>
    ''' <remarks></remarks>
    Public Property IsDirty() As String
        Get
            ' The flag is exposed as a String, so callers get the stored value in string form and
            ' the setter converts back with CBool.
            Return _isDirty
        End Get
        Set(ByVal value As String)
            ' Any true assignment marks both previews stale, even when the project was already
            ' dirty, so a later print or export is rebuilt.
            If CBool(value) Then 'Being set willingly, renew the need for re-export and printing
                _isDirtyPrintPreview = True
                _isDirtyExportPreview = True
            End If
            ' The caption refresh and the "projectchanged" notice fire only on a real change and
            ' only while IsUpdating is False. For example, during frmMain_Load IsUpdating is True,
            ' so setting "True" only updates the field.
            If _isDirty <> CBool(value) AndAlso Not (IsUpdating) Then
                _isDirty = CBool(value)


                UpdateCaption()

                SendExternalCommand("projectchanged")
            End If

            ' The field is assigned again unconditionally, so the stored value follows the setter
            ' even when notifications were suppressed.
            _isDirty = CBool(value)
        End Set
    End Property


    Public Property ProjectDirectory() As String
        Get
            Return m_ProjectDirectory
        End Get
        Set(ByVal value As String)
            ' ProjectNew appends file names straight onto this value, so it is stored through
            ' AddBackSlash.
            m_ProjectDirectory = AddBackSlash(value)
        End Set
    End Property


    ''' <summary>
    ''' Stores the location reference on the hard drive where sources are kept
    ''' </summary>
    ''' <remarks></remarks>
    Public Property ApplicationPath() As String
        Get
            Return CommonDataDirectory
        End Get
        Set(ByVal value As String)
            CommonDataDirectory = value
            ' The template folders are built by plain concatenation, so the value needs a trailing
            ' separator. "...\Data\" gives "...\Data\Templates\Default\" and
            ' "...\Data\Templates\Tables\".
            DefDir = CommonDataDirectory & "Templates\Default\"
            TableDir = CommonDataDirectory & "Templates\Tables\"
        End Set
    End Property

    Public Property ApplicationMode() As Integer
        Get
            Return m_AppModes
        End Get
        Set(ByVal value As Integer)
            m_AppModes = value
        End Set
    End Property

    ''' <summary>
    ''' While this is True, IsDirty changes raise no caption or external notification, and
    ''' frmMain_Activated skips its paste menu refresh.
    ''' </summary>
    Public Property IsUpdating() As Boolean
        Get
            Return m_Updating
        End Get
        Set(ByVal value As Boolean)
            m_Updating = value

        End Set
    End Property

    Public Property IsReLoading() As Boolean
        Get
            Return m_Reloading
        End Get
        Set(ByVal value As Boolean)
            m_Reloading = value
        End Set
    End Property


#End Region

#Region "Visual UI"

    Public Property IsBuzyUI() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)
            ' Only the setter has an effect: it switches the form cursor between wait and default.
            If value Then
                Me.Cursor = Cursors.WaitCursor
            Else
                Me.Cursor = Cursors.Default
            End If
        End Set
    End Property

#End Region

#Region "Selected Objects"

    Public Property SelectedPage As frmLayout.Page
        Get
            Return PageForm.SelectedPage
        End Get
        Set(ByVal value As frmLayout.Page)
            PageForm.SelectedPage = value
        End Set
    End Property

    Public Sub EnableMenu(ByVal b As Boolean)
        On Error Resume Next
        ' With On Error Resume Next, a missing page or surface skips the failing lines. hasSelection then
        ' keeps its default False, so copy, cut and delete end up disabled.
        Dim no = IsNothing(Me.SelectedPage.DS.SelectedObject)
        ' And does not short-circuit, so the selection count is read even when b is False. The
        ' result is still False in that case.
        Dim hasSelection = b And Me.SelectedPage.DS.SelectedItems.Count > 0
        bCopy2.Enabled = hasSelection
        bCopy3.Enabled = hasSelection

        bCut2.Enabled = hasSelection
        bCut3.Enabled = hasSelection

        tDelete.Enabled = hasSelection

        ' Passing True leaves PropertiesCTL.Enabled unchanged; only False turns it off here.
        If b = False Then
            PropertiesCTL.Enabled = False
        End If

    End Sub

    Private Sub ContextMenuBar1_PopupOpen(sender As Object, e As PopupOpenEventArgs) Handles ContextMenuBar1.PopupOpen

        Dim mI As BaseItem = sender
        If Not mI Is Nothing Then

            ' Only the bContext popup is adjusted. The tab menu and any other popup keep their
            ' current item states.
            If Not mI Is bTabMenu Then

                If mI Is bContext Then

                    cCopy2.Visible = False
                    Dim hasSelection As Boolean

                    ' With no selected object, the table row and column commands are hidden. With
                    ' a selection they are not shown here, so they keep whatever visibility they
                    ' had before.
                    If IsNothing(Me.SelectedPage.DS.SelectedObject) Then

                        hasSelection = False
                        Me.cmRowsCollapse.Visible = False
                        Me.cmRowsExpand.Visible = False

                        Me.cmColumnHide.Visible = False
                        Me.cmColumnDel.Visible = False
                        Me.cmColumnInsert.Visible = False
                        Me.cmTableLabel.Visible = False

                    Else
                        Dim g As CYRINO.GraphicObjects.GraphicObject = Me.SelectedPage.DS.SelectedObject

                        ' The lock item mirrors the object's Locked state, and a locked object
                        ' cannot be copied through cCopy2.
                        cLockObject.Checked = g.Locked

                        hasSelection = True

                        cCopy2.Visible = True
                        cCopy2.Enabled = Not g.Locked
                    End If

                    cLockObject.Visible = hasSelection
                    cDelete.Visible = hasSelection
                    cSendToBack.Visible = hasSelection
                    cSendToFront.Visible = hasSelection
                    cCopy.Visible = hasSelection
                    cCut.Visible = hasSelection

                    ' Paste availability in the context menu and in bPaste3 follows bPaste2.
                    cPaste.Enabled = bPaste2.Enabled
                    bPaste3.Enabled = bPaste2.Enabled

                    cSaveDefault.Visible = False
                    cSaveAsTemplate.Visible = False

                End If
            End If

        End If

    End Sub

#End Region

#Region "Themes"

    Private Sub AppCommandTheme_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles AppCommandTheme.Executed
        Try
            Dim commandSource As ICommandSource = CType(sender, ICommandSource)

            ' A String parameter names an eOffice2007ColorScheme member, which is parsed by name.
            ' A Color parameter tints m_BaseColorScheme, which is captured when the custom color
            ' menu expands. Any exception is swallowed.
            If TypeOf commandSource.CommandParameter Is String Then
                buttonStyleOffice2007Black.Checked = False
                buttonStyleOffice2007Blue.Checked = False
                buttonStyleOffice2007Silver.Checked = False

                CType(sender, ButtonItem).Checked = True
                Dim colorScheme As Integer = CType([Enum].Parse(GetType(eOffice2007ColorScheme), DirectCast(commandSource.CommandParameter, String).ToString()), Integer)
                RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, CType(colorScheme, eOffice2007ColorScheme), Color.Empty)

                ApplyColorChange()

            ElseIf TypeOf commandSource.CommandParameter Is Color Then
                RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, m_BaseColorScheme, DirectCast(commandSource.CommandParameter, Color))
                ApplyColorChange()
            End If
            Me.Invalidate()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub buttonStyleCustom_ExpandChange(sender As Object, e As EventArgs) Handles buttonStyleCustom.ExpandChange
        ' Expanding records the current scheme as the base for previews and clears
        ' m_ColorSelected. Collapsing without a pick falls through to ApplyColorChange.
        If buttonStyleCustom.Expanded Then
            m_ColorSelected = False
            m_BaseColorScheme = CType(GlobalManager.Renderer, Office2007Renderer).ColorTable.InitialColorScheme
        ElseIf Not m_ColorSelected Then
            ' Color change was initiated without using color picker, apply now
            ApplyColorChange()
        End If
    End Sub

    Private Sub buttonStyleCustom_ColorPreview(sender As Object, e As ColorPreviewEventArgs) Handles buttonStyleCustom.ColorPreview
        ' The picker's hover color is previewed live over the recorded base scheme.
        RibbonPredefinedColorSchemes.ChangeOffice2007ColorTable(Me, m_BaseColorScheme, e.Color)
    End Sub

    Private Sub buttonStyleCustom_SelectedColorChanged(sender As Object, e As EventArgs) Handles buttonStyleCustom.SelectedColorChanged
        ' Color was picked using color picker apply it now
        m_ColorSelected = True
        ' The chosen Color becomes the CommandParameter, so when AppCommandTheme runs it takes its
        ' Color branch.
        buttonStyleCustom.CommandParameter = buttonStyleCustom.SelectedColor
    End Sub

    Private Sub ApplyColorChange()
        Dim renderer As Office2007Renderer = GlobalManager.Renderer
    End Sub

#End Region

    ''' <summary>
    ''' Text is the constant used to get or set certain ribbon panels such as properties or inserts
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ribbonControl1_ItemClick(sender As Object, e As EventArgs) Handles ribbonControl1.ItemClick

        Dim b As BaseItem = sender
        ' The ribbon item's text selects the tab. "properties" matches but does nothing.
        Dim t As String = b.Text.ToLower

        If t = "insert" Then
            ShowRibbonTab(ToolPanels.insert)
        ElseIf t = "home" Then
            ShowRibbonTab(ToolPanels.page)
        ElseIf t = "properties" Then
        End If

    End Sub

    ''' <summary>
    ''' Menu items are routed by GlobalName to ExecuteCommand. Items that are not ButtonItems always
    ''' pass False as their checked state.
    ''' </summary>
    Private Sub DM_ItemClick(sender As Object, e As EventArgs)

        Dim objItem As BaseItem = CType(sender, BaseItem)
        Dim isChecked As Boolean

        If TypeOf (objItem) Is ButtonItem Then

            isChecked = CType(objItem, ButtonItem).Checked

        End If

        ExecuteCommand(objItem.GlobalName, isChecked, "")

    End Sub

    Private Sub DM_MouseEnter(sender As Object, e As EventArgs)
        On Error Resume Next
        Dim b As BaseItem = sender
        If b Is Nothing Then Exit Sub
        ' The hovered item's tooltip is shown in the status panel, and DM_MouseLeave clears it
        ' again.
        Me.sPanel1.Text = b.Tooltip

    End Sub

    Private Sub ContextMenuBar1_ItemClick(sender As Object, e As EventArgs) Handles ContextMenuBar1.ItemClick

        If TypeOf sender Is ButtonItem Then

            Dim b As ButtonItem = sender
            If Not b Is Nothing Then

                ExecuteCommand(b.GlobalName, b.Checked, "")
            End If

        End If

    End Sub

    Private Sub DM_MouseLeave(sender As Object, e As EventArgs)

        On Error Resume Next
        Me.sPanel1.Text = ""

    End Sub

#Region "Panel"

    ''' <summary>
    ''' Set the message in the Text panel at the bottom of the form
    ''' </summary>
    ''' <param name="str"></param>
    ''' <remarks></remarks>
    Public Sub Panel1(ByVal str As String)

        On Error Resume Next
        Me.sPanel1.Text = str

    End Sub

    ''' <summary>
    ''' Set the message in the Coords panel at the bottom of the form
    ''' </summary>
    ''' <param name="str"></param>
    ''' <remarks></remarks>
    Public Sub Panel2(ByVal str As String)

        On Error Resume Next
        Me.lblCoords.Text = str

    End Sub


#End Region

    ''' <summary>
    ''' Show, hide, or give focus to a panel
    ''' </summary>
    ''' <remarks></remarks>

    Public Sub ShowDockPanel(ByVal panel As frmMain.DockPanels)
        ' Selecting the properties tab also enables the property control and binds it to the
        ' current page's design surface.
        Me.Bar.SelectedDockTab = panel

        If panel = DockPanels.props Then
            PropertiesCTL.EditEnable = True
            PropertiesCTL.IsVisible = True
            PropertiesCTL.SetObject(SelectedPage.DS)
        End If
    End Sub


    Public Sub ShowRibbonTab(ByVal d As frmMain.ToolPanels)

        ' Home reopens whichever of the page or insert tab was used last, as recorded in
        ' lstRibbon.
        If d = ToolPanels.home Then
            d = lstRibbon


        End If

        If d <> ToolPanels.props Then
            ' The properties ribbon is hidden for other tabs when nothing is selected. An error
            ' from a missing page or surface is ignored.
            Try
                If Me.SelectedPage.DS.SelectedItems.Count = 0 Then
                    Me.propsRibbon.Visible = False 'This is a bug in DB2
                    Me.propsRibbonTab.Visible = False
                End If
            Catch ex As Exception

            End Try
        End If

        ' lstRibbon stores 0 or 1 for reuse by Home, so these numbers must match the ToolPanels
        ' values of the page and insert tabs.
        If d = ToolPanels.page Then
            Me.pageRibbonTab.Select()
            Me.lstRibbon = 0
        ElseIf d = ToolPanels.insert Then
            Me.insertRibbonTab.Select()
            Me.lstRibbon = 1
        ElseIf d = ToolPanels.props Then
            ' This goes through modMain.fMain, which frmMain_Load assigns to Me.
            modMain.fMain.ribbonControl1.SelectedRibbonTabItem = Me.propsRibbonTab

        End If


    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' IsUpdating stays True during ApplicationCleanup so no dirty notifications fire. If
        ' cleanup returns False, the close is cancelled and the flag is restored.
        Me.IsUpdating = True

        If ApplicationCleanup() = False Then

            Me.IsUpdating = False
            e.Cancel = True

            Exit Sub
        End If

    End Sub

    Private Sub frmMain_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Try
            ' Activation refreshes the paste menu and refocuses the page only outside updates.
            ' Exceptions are ignored.
            If IsUpdating = False Then
                PageForm.UpdatePasteMenu()
                PageForm.Focus()
                If isGeoChanged = True Then

                End If

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Panel1("Loading...")

        Logging.LogEntry("frmMain_Load")

        ' The ribbon tab is chosen before AppStartUp and before fMain is assigned. Home resolves
        ' to the page tab, so the fMain branch is not reached.
        ShowRibbonTab(ToolPanels.home)

        AppStartUp()


        Logging.LogEntry("frmMain_AppStartUp done")

        ' From here on IsUpdating is True, and nothing in this handler sets it back.
        IsUpdating = True

        fMain = Me

        buttonChangeStyle.Visible = False

        btnProjectRefresh.Enabled = False
        btnProjRefresh.Visible = isDebugMode

        lblPrintInfo.Text = ""
        WarningBox1.Hide()
        WarningBox2.Hide()
        WarningBox3.Hide()


        Panel1("Starting Load1...")

        CreateGrayTheme()

        Panel1("Starting Load2...")

        btnProjectRefresh.Visible = False

        If TypeOf DevComponents.DotNetBar.Rendering.GlobalManager.Renderer Is Office2007Renderer Then
            Dim officeRenderer As Office2007Renderer = CType(DevComponents.DotNetBar.Rendering.GlobalManager.Renderer, Office2007Renderer)
            Dim colors As Office2007WarningBoxColorTable = officeRenderer.ColorTable.WarningBox

            'New Warning Color

            colors.YellowWarningBackColor1 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(189, Byte), Integer))
            colors.YellowWarningBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(132, Byte), Integer))
            colors.YellowWarningBorderColor = Color.Gainsboro

            colors.WarningBackColor1 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(247, Byte), Integer), CType(CType(189, Byte), Integer))
            colors.WarningBackColor2 = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(239, Byte), Integer), CType(CType(132, Byte), Integer))
            colors.WarningBorderColor = Color.Gainsboro

            colors.BackColor = Color.Purple

        End If

        Panel1("Loading User Settings...")
        ' Settings must be loaded before btnPrintApplyAll reads Settings.Items.
        Settings.LoadSettings()

        Panel1("Loading Logging...")
        Logging.LogEntry("frmMain.OpenSettingsXML")

        Panel1("Loading Visual Settings...")

        Me.OpenSettingsXML(False)

        Panel1("Prepare UI Settings...")
        btnPrintApplyAll.Checked = Settings.Items.ApplyAllPrintSettings
        tvIllLayers.ImageList = ImageList1
        ProgressBar1.Visible = False

        Panel1("Preparing UI...")
        Logging.LogEntry("frmMain.ApplicationInitialize")

        Me.ApplicationInitialize()


        Me.IsFirst = False


    End Sub

    Public Sub ProjectSave(Optional ByVal Filename As String = "")

        SendBuzyCommand_Start()

        Dim mySFD As New SaveFileDialog

        ' An empty name opens a dialog seeded from the current ProjectXMLFile. Cancelling exits
        ' before IsDirty is cleared.
        If Filename = "" Then

            With mySFD
                .AddExtension = True
                .CheckPathExists = True
                .CreatePrompt = True
                .OverwritePrompt = True
                .Filter = "Data Files (*.xml)|*.xml|All files (*.*)|*.*"
                .DefaultExt = "xml"
                .FileName = System.IO.Path.GetFileName(ProjectXMLFile)
                .InitialDirectory = System.IO.Path.GetDirectoryName(ProjectXMLFile)
                .Title = "Save Current Project As..."
                .RestoreDirectory = True
            End With

            If mySFD.ShowDialog = DialogResult.OK Then ' Returns OK if user clicked Save 
                ProjectXMLFile = mySFD.FileName

                Dim fileSave As New clsFileSave

                fileSave.Save(mySFD.FileName)

            Else
                Exit Sub
            End If

        Else
            Dim fileSave As New clsFileSave
            ' ProjectXMLFile is updated before the save, so the new path is in place while
            ' clsFileSave runs.
            ProjectXMLFile = Filename
            fileSave.Save(Filename)
        End If

        ' Clearing the flag updates the caption and sends "projectchanged" unless IsUpdating is
        ' set.
        fMain.IsDirty = False

    End Sub

    Public Sub ProjectNew()

        Dim dir As String = ProjectDirectory

        If Not Directory.Exists(dir) Then
            Directory.CreateDirectory(dir)
        End If

        ' The first free name is chosen: "New Page.xml", then "New Page 1.xml" up to "New Page
        ' 101.xml". If every one exists, the name stays at "New Page 101.xml".
        Dim fileName = dir & "New Page.xml"

        If File.Exists(fileName) Then

            For i As Integer = 0 To 100

                fileName = dir & "New Page " & CStr(i + 1) & ".xml"

                If Not File.Exists(fileName) Then Exit For

            Next

        End If

        ' The new page is created only when ProjectClose returns True. The folder may already have
        ' been created either way.
        If ProjectClose() Then
            ProjectProps = New ProjectProperties

            AddDebugMessage("new proj")

            PageForm.Page_New(False, "", False)
            ProjectXMLFile = fileName

            ToolBox.EditEnable = True
            fMain.IsDirty = False
        End If

    End Sub


    Public Sub AddDebugMessage(ByVal mes As String)

        ' The newest message goes in front and the text is cut to 500 characters, so the oldest
        ' text is lost. For example, 498 stored characters plus "new proj | " gives 509, and the
        ' last 9 are dropped.
        lastDebug = mes & " | " & lastDebug

        If lastDebug.Length > 500 Then
            lastDebug = lastDebug.Substring(0, 500)
        End If

    End Sub


End Class
