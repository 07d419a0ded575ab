' Exchanges plain-text commands with the host application "Visual" and keeps the editor's busy
' state, warning bars and project reload in step with it. Incoming command strings go through
' ExecuteExternalCommand; replies are written to cmdfromprinteditor.txt in the project directory,
' and a printeditor.lck file is present while work is under way. A geometry change either reloads
' at once or waits for the user to request an update, which runs GeometryRequestStart, then
' GeometryChangedComplete. The same form also refreshes the print and export backstage previews
' and switches the left-hand tabs, and modMain holds the shared form reference, error reporting
' and path helpers. Option Compare Text makes every string comparison here, including Select Case
' and tab-name checks, case-insensitive.
Option Compare Text

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices.Marshal
Imports DevComponents.DotNetBar
Imports System.IO
Imports CYRINO.DesignSurface
Imports CYRINO.Imaging
Imports LTV = CYRINO.VisualObjects
Imports CYRINO.CHelpers
Imports CYRINO.ProductSelection

Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm
#Region "Enums and Structures"
    Enum ToolPanels
        page = 0
        insert = 1
        props = 3
        home = 4
    End Enum
    Enum DockPanels
        pages = 0
        props = 1
    End Enum
    Enum AppModes
        VisualPrintEditor = 0
        StandAlone = 1
    End Enum
    Public Structure udtPageSize
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public Kind As Int16
    End Structure

#End Region

#Region "Public Structure"


#End Region

#Region "UI Elements"


    ''' <summary>
    ''' An empty string is ignored. Every other command first clears the busy state, so an unknown
    ''' command falls to Case Else and sets busy again with the raw text as reason. For example,
    ''' "Exporting" shows "Visual is currently Exporting. The save command is unavailable."
    ''' </summary>
    Private Sub ExecuteExternalCommand(ByVal cmd As String)
        If Len(cmd) > 0 Then
            Me.VisualIsBusy(False, "")
            AddDebugMessage(cmd)
            Select Case cmd.ToLower
                Case Is = "save"
                    ExecuteCommand(cmd, False, "")
                Case Is = "saveclose"
                    ExecuteCommand(cmd, False, "")
                Case Is = "close"
                    ' The dirty flag is cleared before the shared close path runs.
                    Me.IsDirty = False
                    ExecuteCommand(cmd, False, "")
                ' The first geometry notice after start reloads straight away. Later ones only
                ' flag the change and prompt the user, so a reload never happens without consent.
                Case Is = "geometrychanged", "projectchanged"
                    btnProjectRefresh.Enabled = True
                    If isFirstGeoLoad Then
                        GeometryChangedComplete()
                    Else
                        isGeoChanged = True
                        GeometryHasChanged()
                    End If
                Case Is = "updatecomplete"
                    GeometryChangedComplete()
                ' The settings XML is read again after the host saves. Any failure to focus or
                ' activate the window is ignored.
                Case Is = "savecomplete"
                    Me.VisualIsBusy(False, "")
                    OpenSettingsXML(True)
                    Try
                        Me.Focus() : Me.Activate()
                    Catch ex As Exception
                    End Try
                ' This case needs no action beyond the busy reset done at the top.
                Case Is = "notbusy"
                Case Else
                    Me.VisualIsBusy(True, cmd)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' CreateText overwrites any existing file, so only the latest command is kept there.
    ''' ProjectDirectory is joined without a separator, so it must already end with one.
    ''' </summary>
    Private Sub SendExternalCommand(ByVal cmd As String)
        Try
            Dim sw As StreamWriter = File.CreateText(Me.ProjectDirectory & "cmdfromprinteditor.txt")
            sw.WriteLine(cmd)
            sw.Close()
            Me.Focus() : Me.Activate()
        Catch ex As Exception
            ErrorHandle("SendExternalCommand Error", ex)
        End Try

    End Sub
    ''' <summary>
    ''' The lock file's presence marks the editor as busy; its content is a single space. Creation
    ''' errors are ignored.
    ''' </summary>
    Private Sub SendBuzyCommand_Start()
        Try
            Dim sw As StreamWriter = File.CreateText(Me.ProjectDirectory & "printeditor.lck")
            sw.WriteLine(" ") : sw.Close()
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SendBuzyCommand_Done()
        Try
            File.Delete(Me.ProjectDirectory & "printeditor.lck")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The lock is removed before "savecomplete" is sent. The editor then shows "Visual is
    ''' currently saving project file" until the host answers, except in a test directory.
    ''' </summary>
    Private Sub WaitingForVisualToSave()
        SendBuzyCommand_Done()
        SendExternalCommand("savecomplete")
        If Not isTestDirectory Then Me.VisualIsBusy(True, "saving project file")
    End Sub

    ''' <summary>
    ''' Both save buttons and the refresh button follow the busy flag together. When busy arrives
    ''' while a geometry change is pending, the progress display and the yellow prompt are dropped,
    ''' since the update cannot proceed. The busy bar appears only while the ShowBuzyBar setting is
    ''' on, and WarningBox3's option turns that setting off.
    ''' </summary>
    Private Sub VisualIsBusy(ByVal busy As Boolean, ByVal reason As String)
        isVisualBusy = busy
        bSave.Enabled = Not busy
        btnSave3.Enabled = Not busy
        btnProjectRefresh.Visible = Not busy
        If busy Then
            If isGeoChanged Then
                Progress.ProgressEnd() : ribbonControl1.RecalcLayout() : WarningBox1.Hide()
            End If
            Dim str As String = "Visual is currently " & reason & ". The save command is unavailable."
            Me.Panel1(str)
            If Settings.Items.ShowBuzyBar Then ShowWarningBarBusy(str)
        Else
            Me.WarningBox3.Hide() : Me.Panel1("")
        End If
    End Sub

    Private Sub GeometryHasChanged()
        ' WarningBox1_OptionsClick resets this timeout to 16 once the user accepts.
        Me.WarningBox1.AutoCloseTimeout = 20
        Me.btnProjectRefresh.Enabled = True : Me.btnProjectRefresh.Visible = True
        Dim str As String = "The Visual project has changed. Do you want to save your print layout and update any project changes?"
        ' The "Update Project" option on this bar leads through WarningBox1_OptionsClick to
        ' GeometryRequestStart.
        ShowWarningBarYellow(str, True, "Update Project")
        ribbonControl1.Refresh()
    End Sub

    ''' <summary>
    ''' The refresh button stays disabled until GeometryChangedComplete, so the request cannot be
    ''' repeated mid-update. An incoming "updatecomplete" ends the wait.
    ''' </summary>
    Private Sub GeometryRequestStart()
        Me.btnProjectRefresh.Enabled = False
        Dim str As String = "Waiting for Visual to update the project..."
        Progress.ProgressStart("Project Changes", str)
        fMain.Panel1(str)
        SendExternalCommand("updateproject")
    End Sub

    ''' <summary>
    ''' The external-command timer is off for the whole reload, so DoEvents can pump UI messages
    ''' without new commands arriving mid-load. When OpenCount is 0, Project.xml is opened fresh and
    ''' the returned page index is selected; on later calls, settings are reread and the project is
    ''' refreshed from data. A pending product prompt is shown only after the reload finishes.
    ''' </summary>
    Public Sub GeometryChangedComplete()
        isFirstGeoLoad = False : isGeoChanged = False : Me.IsReLoading = True
        Me.WarningBox1.Hide()
        Me.tmrExternalCommands.Enabled = False : Application.DoEvents()
        If OpenCount > 0 Then
            AddDebugMessage("Opened count: " & OpenCount.ToString) : OpenSettingsXML(True)
            Dim fileOpen As New clsFileOpen
            fileOpen.RefreshProjectFromData()
        Else
            Dim xmlpath As String = Me.ProjectDirectory & "Project.xml"
            ' Commands queued before the first open are discarded so they are not replayed against
            ' the new project.
            ClearExternalCommands()
            Dim idx As Integer = Me.ProjectOpen(xmlpath)
            Me.IsUpdating = False
            Me.PageForm.Page_Select(idx)
        End If
        OpenCount += 1
        Me.IsUpdating = False
        Progress.ProgressEnd() : Me.IsReLoading = False
        fMain.Panel1("Project updated")
        Me.tmrExternalCommands.Enabled = False
        btnProjectRefresh.Visible = False
        btnProjectRefresh.Enabled = False
        Application.DoEvents()
        ' brandString comes from RequireProductUpdates; when it is empty, no product bar appears.
        If Len(brandString) > 0 Then
            ShowWarningBarGreen(productPrompt, True, "Update")
        End If
        Me.tmrExternalCommands.Enabled = True
    End Sub

    ''' <summary>
    ''' Only stores the prompt and brand list; nothing is shown until the next
    ''' GeometryChangedComplete.
    ''' </summary>
    Public Sub RequireProductUpdates(ByVal message As String, ByVal brands As String)
        productPrompt = message
        brandString = brands
    End Sub

    ''' <summary>
    ''' When the update dialog returns True, the project is reloaded so the changed product data
    ''' takes effect. The cursor is restored either way.
    ''' </summary>
    Public Sub ShowProductUpdates()
        Me.Cursor = Cursors.AppStarting
        Dim db As New ProductDataBase(fMain.CommonRootDataDir)
        Dim pu As New ProductDataBaseUpdates(db)
        pu.cDataBase = db
        If pu.ShowDialog(brandString) Then
            fMain.GeometryChangedComplete()
        End If
        Me.Cursor = Cursors.Default
        WarningBox2.Hide()
        Cursor = Cursors.Default
    End Sub

    Private Sub WarningBox2_CloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningBox2.CloseClick
        WarningBox2.Hide()
    End Sub

    Private Sub WarningBox2_OptionsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningBox2.OptionsClick
        ShowProductUpdates()
    End Sub

    Private Sub WarningBox1_CloseClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningBox1.CloseClick
        With WarningBox1
            .Text = ""
            .Hide()
            ' When the user dismisses the prompt with a change still pending, the refresh button
            ' pulses three times to point at the other way to update. Pulse errors are ignored.
            If isGeoChanged Then
                Try
                    btnProjectRefresh.Pulse(3)
                Catch ex As Exception
                End Try
            End If
        End With

    End Sub

    Private Sub WarningBox1_OptionsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningBox1.OptionsClick
        WarningBox1.Hide() : WarningBox1.AutoCloseTimeout = 16
        GeometryRequestStart()
    End Sub

    Private Sub WarningBox3_OptionsClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WarningBox3.OptionsClick
        Settings.Items.ShowBuzyBar = False : WarningBox3.Hide()
    End Sub

    Private Sub frmMain_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
    End Sub

    Private Sub tmrMonitorCheck_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMonitorCheck.Tick
        TestAndMoveToNextMonitor()
    End Sub

    Private Sub SuperTabControl1_TabItemOpen(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.SuperTabStripTabItemOpenEventArgs)

    End Sub

    Private Sub SuperTabControl1_SelectedTabChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperTabStripSelectedTabChangedEventArgs) Handles SuperTabControl1.SelectedTabChanged
        ' In a single-line If both statements are conditional, so the first event, or any event
        ' while updating, is skipped and the first-load flag is cleared.
        If _firstLoad Or m_Updating Then _firstLoad = False : Exit Sub
        If stageIsActive Then
            If e.NewValue Is ExportStage Then
                ' Each preview gets its dirty flag and then the flag is cleared, so later switches
                ' rebuild only after another change.
                ExportBackStageClass.UpDateUI(_isDirtyExportPreview)
                _isDirtyExportPreview = False
            ElseIf e.NewValue Is PrintStage Then
                PrintBackStageClass.UpDateUI(_isDirtyPrintPreview)
                _isDirtyPrintPreview = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' A string CommandParameter is handed to Process.Start; other parameter types and start
    ''' failures are ignored, as is any click while IsUpdating is set.
    ''' </summary>
    Private Sub AppCommandWebLink_Executed(ByVal sender As Object, ByVal e As System.EventArgs) Handles AppCommandWebLink.Executed
        If Not IsUpdating Then
            Dim cmd As DevComponents.DotNetBar.ICommandSource = sender
            If TypeOf cmd.CommandParameter Is String Then
                Try
                    Process.Start(cmd.CommandParameter)
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

#End Region


#Region "Print Backstage Methods"

#End Region


    Private Sub linkPrintUpdateLayout_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkPrintUpdateLayout.LinkClicked
        ExecuteCommand("printsetup", False, "")
    End Sub

    Public Sub ShowPrintStage()
        ButtonFile.Expanded = True
        Dim i As Integer = 0
        ' The index counts every tab, not only visible ones, so it matches SelectedTabIndex. Both
        ' previews are refreshed here, but only the print dirty flag is cleared.
        For Each tab As BaseItem In SuperTabControl1.Tabs
            If tab.Name = "PrintStage" Then
                'Select print tab
                SuperTabControl1.SelectedTabIndex = i
                'Update UI with current preview
                PrintBackStageClass.UpDateUI(_isDirtyPrintPreview)
                ExportBackStageClass.UpDateUI(_isDirtyExportPreview)
                _isDirtyPrintPreview = False
            End If
            i += 1
        Next
    End Sub

    Private Sub ButtonFile_ExpandChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonFile.ExpandChange
        ' On the first expansion the menu is forced open. Printer information is loaded once
        ' before the print stage is first shown.
        If isFirstExpand Then ButtonFile.Expanded = True
        If ButtonFile.Expanded Then
            If Me.isFirstExpand Then
                isFirstExpand = False
                PageForm.UpdatePrinterInfo()
                ShowPrintStage()
            ElseIf SuperTabControl1.SelectedTab.Name = "PrintStage" Then
                PrintBackStageClass.UpDateUI(_isDirtyPrintPreview)
                _isDirtyPrintPreview = False
            Else
                ExportBackStageClass.UpDateUI(_isDirtyExportPreview)
                _isDirtyExportPreview = False
            End If
        End If


    End Sub

#Region "Export/Print Layer Methods"
    Private Sub itemPanelExportLayers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub itemPanelExportLayers_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' With no focused item the property access throws, and the click is then ignored.
            itemPanelExportLayers.FocusedItem.Checked = Not itemPanelExportLayers.FocusedItem.Checked
        Catch ex As Exception
        End Try
    End Sub

    Private Sub itemPanelExportLayers_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)

    End Sub

    Private Sub chkPrintSelectAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                                                                                                                 chkPrintSelectAll.CheckedChanged

    End Sub

#End Region

    Private Sub ribbonControl1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ribbonControl1.Click

    End Sub

    Private Sub pageRibbonTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pageRibbonTab.Click

    End Sub


    Private Sub FrmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub TabPages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabPages.Click
        SetLeftTab("pages")
    End Sub

    Private Sub TabProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabProperties.Click
        SetLeftTab("properties")
    End Sub

    ''' <summary>
    ''' Any key other than "properties" shows the pages panel. Both tab captions are reset to grey
    ''' before the chosen one turns blue.
    ''' </summary>
    Private Sub SetLeftTab(ByVal tabKey As String)
        Dim tb As Button = tabPages
        tabProperties.ForeColor = Color.FromArgb(66, 66, 66)
        tabPages.ForeColor = tabProperties.ForeColor
        If tabKey = "properties" Then
            tb = tabProperties
            panelLeftTabHost.Controls.Add(PropertiesCTL)
            PropertiesCTL.Visible = True
            PropertiesCTL.Dock = DockStyle.Fill
            pagesPanel.Visible = False
        Else
            panelLeftTabHost.Controls.Add(pagesPanel)
            pagesPanel.Visible = True
            pagesPanel.Dock = DockStyle.Fill
            PropertiesCTL.Visible = False

        End If

        With tb
            picBlueLine.Left = .Left + 2
            picBlueLine.Width = .Width - 4
            picBlueLine.Top = .Top + .Height - (picBlueLine.Height + 2)
            picBlueLine.BringToFront()
            .ForeColor = Color.FromArgb(42, 87, 154)
        End With

    End Sub

    Private Sub ButtonItem30_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub btnScaledIllustration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScaledIllustration.Click
        ' The scale combos are usable only while scaling is checked. The checked state is passed
        ' on to the toolbar command.
        cmbScaleFrom.Enabled = btnScaledIllustration.Checked
        cmbScaleTo.Enabled = btnScaledIllustration.Checked
        ToolBars.ExecuteCommand("showscale", btnScaledIllustration.Checked, Nothing)
    End Sub
End Class
''' <summary>
''' fMain must be assigned before any module routine runs, because ErrorHandle and other callers
''' reach the form through it.
''' </summary>
Module modMain
    Public fMain As frmMain
    Public DBug As Boolean = False
    Public isTestDirectory As Boolean = False
    Private Declare Function LockWindowUpdateWin32 Lib "user32" Alias "LockWindowUpdate" (ByVal hwndLock As IntPtr) As Integer
    ''' <summary>
    ''' user32 is there only on Windows; elsewhere (Mono on Linux) painting is not held and 0 is returned.
    ''' </summary>
    Public Function LockWindowUpdate(ByVal hwndLock As Long) As Long
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return 0
        ' Passing 0 releases any lock, as the Win32 call defines.
        Return LockWindowUpdateWin32(hwndLock)
    End Function
    ''' <summary>
    ''' Busy UI is cleared and the report is built and logged before the modal dialog shows. If the
    ''' user chooses Abort, or ForceClose is set, the main form is closed. If the version lookup
    ''' fails, the title reads "Print Editor " with no version.
    ''' </summary>
    Public Sub ErrorHandle(ByVal MyMessage As String, ByVal ex As Exception, Optional ByVal AdditionalText As String = "", Optional ByVal Source As String = "", Optional ByVal ForceClose As Boolean = False, Optional ByVal AllowEndProgram As Boolean = True)
        Dim eForm As New CYRINO.ErrorHandler.ErrorReport(ex)
        fMain.IsBuzyUI = False
        eForm.FriendlyMessage = MyMessage
        eForm.AdditionalText = AdditionalText
        eForm.ErrorSource = Source
        eForm.ErrorTitle = "An Error Has Occurred"
        eForm.ShowEndProgramButton = AllowEndProgram
        eForm.ErrorImage = CYRINO.ErrorHandler.ErrorReport.MessageImage.Mechanical
        Dim versionString As String = ""
        Try
            versionString = System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
        Catch ex2 As Exception
        End Try
        eForm.ApplicationName = "Print Editor " & versionString
        eForm.CreateErrorReport()
        eForm.TopMost = True
        Dim m As String = MyMessage & vbNewLine & AdditionalText & vbNewLine & Source

        fMain.Logging.LogEntry(m)

        Dim reportResult As DialogResult = eForm.ShowDialog
        eForm.Dispose()
        Try
            fMain.Cursor = Cursors.Default
            If reportResult = Windows.Forms.DialogResult.Abort Or ForceClose Then
                fMain.Close()
            End If
        Catch ex3 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Trailing backslashes are removed, then everything up to the last one is dropped.
    ''' "C:\Data\Proj\" becomes "C:\Data\Proj", whose last backslash is at 7, giving "Proj". With no
    ''' backslash the whole string is returned.
    ''' </summary>
    Public Function GetLastDirectoryLevel(ByVal dir As String) As String
        Dim cDir As String = RemoveBackSlash(dir)
        Dim i As Integer = cDir.LastIndexOf("\")
        Return cDir.Remove(0, i + 1)
    End Function

    ''' <summary>
    ''' "C:\Data\Proj\" trims to "C:\Data\Proj"; removing from index 7 gives "C:\Data", returned as
    ''' "C:\Data\". A path without any backslash makes Remove throw.
    ''' </summary>
    Public Function GetDirectoryMinusOneLevel(ByVal dir As String) As String
        Dim cDir As String = RemoveBackSlash(dir)
        Dim i As Integer = cDir.LastIndexOf("\")
        Return AddBackSlash(cDir.Remove(i, cDir.Length - i))
    End Function

    ''' <summary>
    ''' For a path without surrounding spaces, every trailing backslash is removed: "C:\a\\" gives
    ''' "C:\a".
    ''' </summary>
    Public Function RemoveBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.TrimEnd("\")
        Else
            Return cPath.Trim
        End If
    End Function

    ''' <summary>
    ''' The result is trimmed and ends in one backslash: "C:\a" gives "C:\a\".
    ''' </summary>
    Public Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.Trim
        Else
            Return cPath.Trim & "\"
        End If
    End Function

    ''' <summary>
    ''' Only the top-left 16 by 16 pixels are sampled, and any alpha below 255 returns True. A
    ''' smaller image, or Nothing, throws inside the loop, and the caught error leaves the default
    ''' False.
    ''' </summary>
    Public Function IsAlphaBlended(ByVal img As Bitmap) As Boolean
        Try
            For x As Integer = 0 To 15
                For y As Integer = 0 To 15
                    If img.GetPixel(x, y).A < 255 Then Return True
                Next
            Next
        Catch ex As Exception
        End Try
    End Function
End Module
