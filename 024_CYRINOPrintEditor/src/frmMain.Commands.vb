' Routes ribbon commands to their actions, opens and closes projects, and keeps the print-setup,
' snap, zoom, caption and notification controls of the main form in step with the selected page.
' AppCommand_Executed passes a button's command name, checked state and Tag to ExecuteCommand.
' ExecuteCommand lets the selected page's objects veto the command, closes text editing, then runs
' the matching branch or forwards the command to the active layout window. isStartingUp, set
' through LockUI, and IsUpdating make the handlers ignore input. Printer and paper changes set the
' print and export preview dirty flags. Option Compare Text makes = string comparisons in this
' file case-insensitive.
Option Compare Text

Imports System.Windows.Forms
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.ExportUtility
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Globalization
Imports System.Threading
Imports DevComponents

Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

    ''' <summary>
    ''' Returns -1 when the user cancels the dialog, otherwise the value from
    ''' clsFileOpen.OpenProject. An empty Filename shows the dialog; a supplied name skips it.
    ''' </summary>
    Public Function ProjectOpen(Optional ByVal Filename As String = "") As Integer
        If Filename = "" Then
            Dim finddlg As New OpenFileDialog
            With finddlg
                .Title = "Open File"
                .Multiselect = False

                ' GetFullPath resolves a relative ProjectDirectory against the current working
                ' directory, so the dialog opens in an absolute folder.
                .InitialDirectory = System.IO.Path.GetFullPath(ProjectDirectory)
                .Filter = "Data Files (*.xml)|*.xml|All files (*.*)|*.*"
                .AddExtension = True
                If .ShowDialog(Me) = DialogResult.Cancel Then Return -1

                Filename = .FileName
            End With
            finddlg.Dispose()
            finddlg = Nothing
        End If

        Dim p As New clsFileOpen

        ' ProjectXMLFile is set before opening so that later save commands write back to this same
        ' file.
        ProjectXMLFile = Filename
        Dim i As Integer = p.OpenProject(Filename, False)
        ' The loaded project is marked clean whatever OpenProject returned.
        IsDirty = False

        Return i
    End Function

    ''' <summary>
    ''' Passing True disables the ribbon and pages panel and shows a wait cursor. Setting
    ''' isStartingUp also makes ExecuteCommand ignore every command until LockUI(False) is called.
    ''' </summary>
    Public Sub LockUI(ByVal lock As Boolean)
        isStartingUp = lock
        Me.ribbonControl1.Enabled = Not lock
        Me.pagesPanel.Enabled = Not lock
        If lock Then
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' Empties the page list and the layout's pages, then replaces the page form with a new
    ''' frmLayout. It always returns True.
    ''' </summary>
    Public Function ProjectClose() As Boolean
        'close down existing project files?
        pagesList.Items.Clear()
        PageForm.Pages.Clear()
        fMain.PageForm = New frmLayout


        Return True
    End Function

    ''' <summary>
    ''' State carries a button's checked state and ref its Tag text. Both are only passed on to the
    ''' object hooks or the layout form.
    ''' </summary>
    Public Sub ExecuteCommand(ByVal CommandString As String, ByVal State As Boolean, Optional ByVal ref As String = "")
        Try


            If isStartingUp Then Exit Sub
            ' The selected page's objects can veto a command. When TaskRequested returns False
            ' nothing runs, including TaskComplete at the end.
            If Not IsNothing(SelectedPage) AndAlso Not SelectedPage.DS.Objects.TaskRequested(CommandString, SelectedPage.DS, ref) Then Exit Sub

            ' Column, copy and paste commands leave an open text editor alone; every other command
            ' closes it first. Contains is case-sensitive, while the = tests are not.
            If Not (CommandString.Contains("column_") Or CommandString = "copy" Or CommandString = "paste") Then
                StopEditing()
            End If

            ' LCase makes the branch choice case-insensitive, so "Save" and "SAVE" take the same
            ' branch.
            Select Case LCase(CommandString)
                Case "refreshgeo"
                    GeometryRequestStart()

                Case "refreshproj"
                    GeometryChangedComplete()

                ' Saves to the current file without asking for a new name, then notifies the
                ' external host. Exit Sub skips the closing TaskComplete call, as the other save,
                ' close and open branches do.
                Case "saveas"
                    ProjectSave(ProjectXMLFile)
                    SendExternalCommand("SAVEASCOMPLETE")
                    Exit Sub

                Case "save"
                    ProjectSave(ProjectXMLFile)
                    WaitingForVisualToSave()
                    Exit Sub

                ' Clearing promptToSave before Close stops the closing path from asking to save a
                ' project that was just saved.
                Case "saveclose", "saveclose2", "save2"
                    ProjectSave(ProjectXMLFile)
                    promptToSave = False 'dont prompt for save again when we formclose.
                    WaitingForVisualToSave()
                    Me.Close()
                    Exit Sub

                Case "exit", "close"
                    SendExternalCommand("close")
                    Me.Close()
                    Exit Sub
                ' ProjectOpen returns -1 on cancel, and that value still reaches Page_Select.
                Case "openproject"
                    'open existing file from xmlfile
                    Dim pageToSelect As Integer = ProjectOpen()
                    PageForm.Page_Select(pageToSelect)
                    Exit Sub

                Case "newproject"
                    ProjectNew()
                Case "export"
                    Dim p As New clsExport
                    p.ExportWizard()
                Case "tempmanpages"
                    With New frmTemplateManager
                        .TemplateTypeName = "Page"
                        .TemplateIconIndex = 0
                        .TemplateDirectory = UserPagesDir
                        .ShowDialog()
                    End With

                Case "tempmanuser"
                    With New frmTemplateManager
                        .TemplateTypeName = "User"
                        .TemplateIconIndex = 1
                        .TemplateDirectory = UserObjectsDir
                        .ShowDialog()
                    End With

                Case "tempmannote"
                    With New frmTemplateManager
                        .TemplateTypeName = "Note"
                        .TemplateIconIndex = 1
                        .TemplateDirectory = UserNotesDir
                        .ShowDialog()
                    End With

                Case "tempmantb"
                    With New frmTemplateManager
                        .TemplateTypeName = "Title Block"
                        .TemplateIconIndex = 1
                        .TemplateDirectory = UserTitleBlocksDir
                        .ShowDialog()
                    End With


                ' Toggles the project flag and copies it to both ribbon buttons so they stay in
                ' step.
                Case "synctitleblocks"
                    ProjectProps.SyncTitleBlocks = Not ProjectProps.SyncTitleBlocks
                    btnSyncTitleBlocks.Checked = ProjectProps.SyncTitleBlocks
                    btnSyncTitleBlocks2.Checked = ProjectProps.SyncTitleBlocks
                Case "notefromfile"
                    ToolBox.ExecuteNoteTool()
                Case "showprops"
                    fMain.ShowDockPanel(frmMain.DockPanels.props)
                Case "changesnap"
                    SaveSnapSettings()

                ' lstRibbon records the active ribbon tab: 1 for the page tab and 0 for the insert
                ' tab.
                Case "pagetab"
                    lstRibbon = 1
                Case "inserttab"
                    lstRibbon = 0

                ' Other commands go to the active MDI child only when it is a frmLayout. With no
                ' active child the method exits before TaskComplete.
                Case Else
                    ' ok pass it to active MDI object
                    If IsNothing(Me.ActiveMdiChild) Then Exit Sub
                    If TypeOf Me.ActiveMdiChild Is frmLayout Then
                        CType(Me.ActiveMdiChild, frmLayout).ExecuteCommand(CommandString, State, ref)
                    End If
            End Select

            ' Reached only by branches that do not exit early, so the page's objects can react
            ' after the command has run.
            If Not IsNothing(SelectedPage) Then SelectedPage.DS.Objects.TaskComplete(CommandString, SelectedPage.DS, ref)
        Catch ex As Exception
            ' Any exception is reported with the command and ref text instead of reaching the
            ' ribbon event.
            ErrorHandle("Cannot execute command.", ex, "cmd=" & CommandString & ", ref=" & ref, "", False, True)

        End Try

    End Sub
    ''' <summary>
    ''' Preselects the current page's paper on the chosen printer and opens the printer properties
    ''' dialog. It then copies the resulting paper and margins into the print-setup fields, saves
    ''' them and refreshes the paper display.
    ''' </summary>
    Private Sub Print_ShowPrintDialog()


        btnPrintSetup.Expanded = False

        Me.Cursor = Cursors.WaitCursor

        Dim pd As New PrintDocument

        Try
            Dim P As New clsPrintAPI


            With PageForm.SelectedPage.PageProps
                ' With no printer selected, SelectedIndex is -1 and Items(-1) throws. The Catch
                ' below reports the error and the method exits before saving.
                Dim PrinterSelected As String = cmbPrintersSelect.Items(cmbPrintersSelect.SelectedIndex).ToString
                pd.DefaultPageSettings.PrinterSettings.PrinterName = PrinterSelected


                pd.DefaultPageSettings.PrinterSettings.DefaultPageSettings.Landscape = (.PageOrientation = PageProperties.PageOrients.LandScape)
                ' A Nothing paper name becomes "", so ToLower below cannot fail.
                Dim PaperName As String = If(.PaperName, "")
                Dim w As Single = .PageWidth
                Dim h As Single = .PageHeight
                Dim X As Integer
                For X = 0 To pd.DefaultPageSettings.PrinterSettings.PaperSizes.Count - 1
                    Dim paperSizeName As String = pd.DefaultPageSettings.PrinterSettings.PaperSizes(X).PaperName
                    Dim paperHeight As Single = pd.DefaultPageSettings.PrinterSettings.PaperSizes(X).Height
                    Dim paperWidth As Single = pd.DefaultPageSettings.PrinterSettings.PaperSizes(X).Width
                    ' Takes the first printer paper whose width and height both equal the page's,
                    ' or whose name matches. With no match the printer's default paper stays
                    ' selected.
                    If (paperWidth = w AndAlso paperHeight = h) Or PaperName.ToLower = paperSizeName.ToLower Then
                        pd.DefaultPageSettings.PrinterSettings.DefaultPageSettings.PaperSize = pd.DefaultPageSettings.PrinterSettings.PaperSizes(X)
                        Exit For
                    End If

                Next
            End With

            ' The block below reads the dialog's results back from pd's printer settings.
            P.OpenPrinterPropertiesDialog2(pd.DefaultPageSettings.PrinterSettings, Me)


        Catch ex As Exception
            ErrorHandle("Cannot open printer properties dialog.", ex, "", "", False, True)
            Exit Sub
        End Try
        Try

            With pd.DefaultPageSettings.PrinterSettings.DefaultPageSettings
                Me.PrinterPaper.Name = .PaperSize.PaperName
                Me.PrinterPaper.Kind = .PaperSize.Kind
                Me.PrinterPaper.Width = .PaperSize.Width
                Me.PrinterPaper.Height = .PaperSize.Height

                ' PaperSize is measured in hundredths of an inch, so dividing by 100 gives inches
                ' before the page converts the value to its display distance.
                Me.txtPrintWidth.Text = modMain.fMain.PageForm.SelectedPage.PageProps.GetDistanceFromPixels(.PaperSize.Width / 100)
                Me.txtPrintHeight.Text = modMain.fMain.PageForm.SelectedPage.PageProps.GetDistanceFromPixels(.PaperSize.Height / 100)
                ' Margin adds 2 hundredths of an inch to each non-printable edge. Example: an
                ' 850-wide portrait sheet with PrintableArea Left 25 and Width 800 gives left
                ' (25+2)/100 = 0.27 and right (850-(800+25-2))/100 = 0.27.
                Dim Margin As Single = 2
                If Not .Landscape Then
                    Me.txtLeft.Text = (.PrintableArea.Left + Margin) / 100
                    Me.txtRight.Text = (.PaperSize.Width - (.PrintableArea.Width + .PrintableArea.Left - Margin)) / 100
                    Me.txtTop.Text = (.PrintableArea.Top + Margin) / 100
                    Me.txtBottom.Text = (.PaperSize.Height - (.PrintableArea.Height + .PrintableArea.Top - Margin)) / 100
                    Me.radPortrait.Checked = True
                Else
                    ' In landscape the code maps PrintableArea's horizontal offsets to the top and
                    ' bottom margins and its vertical offsets to left and right.
                    Me.txtTop.Text = (.PrintableArea.Left + Margin) / 100
                    Me.txtLeft.Text = (.PrintableArea.Top + Margin) / 100
                    Me.txtRight.Text = (.PaperSize.Height - (.PrintableArea.Height + .PrintableArea.Top - Margin)) / 100
                    Me.txtBottom.Text = (.PaperSize.Width - (.PrintableArea.Width + .PrintableArea.Left - Margin)) / 100
                    Me.radLandScape.Checked = True
                End If
            End With


            ' Each margin is raised to at least 0.25, so a computed 0.12 becomes 0.25. CDbl throws
            ' on non-numeric text, and the outer handler catches it.
            Dim smallest As Single = 0.25F
            If CDbl(Me.txtTop.Text) < smallest Then Me.txtTop.Text = smallest
            If CDbl(Me.txtLeft.Text) < smallest Then Me.txtLeft.Text = smallest
            If CDbl(Me.txtRight.Text) < smallest Then Me.txtRight.Text = smallest
            If CDbl(Me.txtBottom.Text) < smallest Then Me.txtBottom.Text = smallest
            ' Rounds each margin to three decimals. A failed conversion here is ignored and leaves
            ' the unrounded text.
            Try
                Me.txtTop.Text = Math.Round(CDbl(Me.txtTop.Text), 3)
                Me.txtBottom.Text = Math.Round(CDbl(Me.txtBottom.Text), 3)
                Me.txtLeft.Text = Math.Round(CDbl(Me.txtLeft.Text), 3)
                Me.txtRight.Text = Math.Round(CDbl(Me.txtRight.Text), 3)
            Catch ex As Exception

            End Try

        Catch ex As Exception
            ErrorHandle("Could not load new settings from Printer dialog.", ex, "", "", False, True)

        End Try

        pd = Nothing
        ' Saving and refreshing still run after a failure in the second block, but not after a
        ' failure in the dialog block.
        PrinterSettings_Save()
        UpdatePrinterPaper()
        btnPrintSetup.Expanded = True
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Marks both previews stale and shows the page's paper name, or "Custom" when custom paper is
    ''' checked. A missing page or paper name is swallowed and leaves the old text.
    ''' </summary>
    Public Sub UpdatePrinterPaper()
        _isDirtyPrintPreview = True
        _isDirtyExportPreview = True
        Try
            If Not chkCustomPaper.Checked Then
                txtPaperName.Text = fMain.PageForm.SelectedPage.PageProps.PaperName.ToString()
            Else
                txtPaperName.Text = "Custom"
            End If

        Catch ex As Exception

        End Try

        UpdatePrinterStatus(PageForm.SelectedPageIndex)

    End Sub
    ''' <summary>
    ''' With snapping on, checks the submenu entry whose numeric value equals the surface snap value
    ''' and copies its caption to the button. With snapping off, the button shows the first entry's
    ''' caption.
    ''' </summary>
    Public Sub UpdateSnap()

        With New FromXMLUtility
            If SelectedPage.DS.Surface.SnapToGrid Then
                For X As Integer = 0 To btnSnapSelection.SubItems.Count - 1

                    Dim S As DotNetBar.ButtonItem = btnSnapSelection.SubItems(X)
                    ' GetSingle turns each caption into a number, which is then compared with
                    ' SnapValue.
                    Dim TestVal As String = .GetSingle(btnSnapSelection.SubItems(X).Text)
                    S.Checked = False
                    If TestVal = SelectedPage.DS.Surface.SnapValue Then
                        S.Checked = True
                        btnSnapSelection.Text = S.Text
                    End If

                Next
            Else
                btnSnapSelection.Text = fMain.btnSnapSelection.SubItems(0).Text
            End If
        End With

    End Sub
    ''' <summary>
    ''' Does nothing while IsUpdating is set; otherwise flags the print and export previews for
    ''' rebuilding. pageIndex must be a valid index into PageForm.Pages.
    ''' </summary>
    Public Sub UpdatePrinterStatus(pageIndex As Integer)

        If IsUpdating Then
            Exit Sub
        End If

        With PageForm.Pages(pageIndex)
        End With
        _isDirtyPrintPreview = True
        _isDirtyExportPreview = True
    End Sub

    ''' <summary>
    ''' Custom paper shows the size combo in place of the name box and enables the size, margin and
    ''' orientation inputs; standard paper does the reverse.
    ''' </summary>
    Public Sub UpdatePageSetupEnabled()
        ' standardPaper is the inverse of the check box: True means custom paper is not checked.
        Dim standardPaper As Boolean = Not chkCustomPaper.Checked
        Me.btnPaperSelect.Visible = standardPaper
        If standardPaper = False Then
            ' Puts the combo 5 pixels above the name box and makes it as wide as the printer
            ' combo, so it takes the hidden box's place.
            Me.cPaperSizes.Location = New Point(txtPaperName.Location.X, txtPaperName.Location.Y - 5)
            Me.cPaperSizes.Width = Me.cmbPrintersSelect.Width
        End If
        ' An empty paper name defaults to "Letter" before the name box may be shown.
        If String.IsNullOrEmpty(Me.txtPaperName.Text) Then Me.txtPaperName.Text = "Letter"
        Me.txtPaperName.Visible = standardPaper
        Me.cPaperSizes.Visible = Not standardPaper
        Me.txtPrintWidth.Enabled = Not standardPaper
        Me.txtPrintHeight.Enabled = Not standardPaper
        Me.lblHeight.Enabled = Not standardPaper
        Me.MarginPanel.Enabled = Not standardPaper
        Me.OreintPanel.Enabled = Not standardPaper

        ' Runs the paper-size selection handler once after the visibility and enabled states
        ' change.
        cPaperSizes_SelectedIndexChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Parses the chosen snap size with a fixed culture instead of the user's, turns grid snapping
    ''' on and redraws the surface. Any failure, such as no selection or no page, is ignored.
    ''' </summary>
    Private Sub SaveSnapSettings()

        Try
            If IsUpdating Then Exit Sub

            Dim ds = fMain.SelectedPage.DS
            Dim snapText As String = cmbSnap.SelectedItem.ToString
            ds.Surface.SnapValue = Single.Parse(snapText, New CultureInfo("es-US"))
            ds.Surface.SnapToGrid = True
            ds.Invalidate()
        Catch ex As Exception

        End Try


    End Sub

    Public Sub ShowWarningBarYellow(msg As String, ShowButton As Boolean, ButtonText As String)
        With WarningBox1
            .Text = msg
            .OptionsButtonVisible = ShowButton
            .OptionsText = ButtonText
            .Show()
        End With
    End Sub
    Public Sub ShowWarningBarGreen(msg As String, ShowButton As Boolean, ButtonText As String)
        With WarningBox2
            .Text = msg
            .OptionsButtonVisible = ShowButton
            .OptionsText = ButtonText
            .Show()
        End With
    End Sub
    ''' <summary>
    ''' Unlike the yellow and green bars, which take button settings from the caller, the busy bar
    ''' always offers "Always Hide" and sets an auto-close timeout of 10.
    ''' </summary>
    Public Sub ShowWarningBarBusy(msg As String)
        With WarningBox3
            .AutoCloseTimeout = 10
            .Text = msg
            .OptionsButtonVisible = True
            .OptionsText = "Always Hide"
            .Show()
        End With
    End Sub
    ''' <summary>
    ''' Failures, such as having no selected page, are ignored, so ExecuteCommand can call this
    ''' before every command.
    ''' </summary>
    Public Sub StopEditing()
        Try
            SelectedPage.DS.Surface.CancelTextEditor(False)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A zoomPercent of 150 gives the tooltip "Zoom All (HOME) - 150%", which is shared by both
    ''' Zoom All buttons.
    ''' </summary>
    Public Sub UpdateZoomUI(zoomPercent As Single)
        btnZoomAll.Tooltip = "Zoom All (HOME) - " & zoomPercent & "%"
        btnZoomAllFromRibbon.Tooltip = btnZoomAll.Tooltip
        bIgnoreZoomHandle = True

    End Sub
    ''' <summary>
    ''' Builds the title from AppTitle, the version in parentheses when known, then "New Project" or
    ''' the upper-cased FileName. A "*" is appended while IsDirty is set. JustFileName decides the
    ''' case, but FileName is what is shown.
    ''' </summary>
    Public Sub UpdateCaption()
        'show current filename
        Dim S As String = ""
        Dim Ver As String = ""
        If Not String.IsNullOrEmpty(VisualVersion) Then Ver = String.Format(" ({0})", VisualVersion)

        If String.IsNullOrEmpty(ProjectProps.JustFileName) Then
            S = AppTitle & Ver & " - " & "New Project"
        Else
            S = AppTitle & Ver & " - " & ProjectProps.FileName.ToUpper
        End If

        If IsDirty Then
            S &= "*"
        End If
        ribbonControl1.TitleText = S
        Me.Text = S

    End Sub
    ''' <summary>
    ''' Shows the message for 3000 ms at the middle right of the form, on a blue background with a
    ''' translucent grey glow.
    ''' </summary>
    Public Sub ShowToastNote(msg As String)
        DotNetBar.ToastNotification.ToastBackColor = Color.FromArgb(47, 105, 200)
        DotNetBar.ToastNotification.CustomGlowColor = Color.FromArgb(28, Color.Gray)


        DotNetBar.ToastNotification.Show(Me, msg, Nothing, 3000, DotNetBar.eToastGlowColor.Custom, DotNetBar.eToastPosition.MiddleRight)
    End Sub

    ''' <summary>
    ''' Only string CommandParameters are handled. State and ref come from the sender when it is a
    ''' ButtonItem; otherwise the cast fails and they stay False and "".
    ''' </summary>
    Private Sub AppCommand_Executed(ByVal sender As Object, ByVal e As System.EventArgs) Handles AppCommand.Executed
        If IsUpdating Then Exit Sub

        Dim source As DotNetBar.ICommandSource = CType(sender, DotNetBar.ICommandSource)


        If TypeOf source.CommandParameter Is String Then
            ' lastCMD keeps the most recent command name before it runs.
            lastCMD = source.CommandParameter
            Dim state As Boolean = False
            Dim ref As String = ""
            Try
                Dim item As DotNetBar.ButtonItem = CType(sender, DotNetBar.ButtonItem)
                state = CType(sender, DotNetBar.ButtonItem).Checked
                ref = CType(item.Tag, String)
            Catch ex As Exception

            End Try

            Me.ExecuteCommand(source.CommandParameter, state, ref)
        End If
    End Sub
    ''' <summary>
    ''' Reads state and ref the same way as AppCommand_Executed, but hands the command to
    ''' ToolBox.InsertNEWToolItem. ExecuteCommand's veto, editor closing and TaskComplete steps
    ''' therefore do not apply.
    ''' </summary>
    Private Sub AppInsertCommand_Executed(ByVal sender As Object, ByVal e As System.EventArgs) Handles AppInsertCommand.Executed
        If IsUpdating Then Exit Sub
        Dim source As DotNetBar.ICommandSource = CType(sender, DotNetBar.ICommandSource)
        If TypeOf source.CommandParameter Is String Then
            Dim state As Boolean = False
            Dim ref As String = ""
            Try
                Dim item As DotNetBar.ButtonItem = CType(sender, DotNetBar.ButtonItem)
                ref = CType(item.Tag, String)
                state = CType(sender, DotNetBar.ButtonItem).Checked

            Catch ex As Exception

            End Try

            ToolBox.InsertNEWToolItem(source.CommandParameter, state, ref, "")
        End If
    End Sub

    ''' <summary>
    ''' Lists the installed printers, selects the system default by case-insensitive name, or the
    ''' first printer when the default is not listed. It then fills the paper-size combo from
    ''' clsPrintPageSizes.
    ''' </summary>
    Public Sub Printers_Initialize()

        Progress.ProgressUpdate("Loading Printer Settings...")
        Dim pd As New PrintDocument
        Dim Printer As String

        Dim SelPrinterDefault As Boolean

        Dim i As Integer
        ' A new PrintDocument starts with the system default printer, so its name is the one to
        ' preselect.
        Printer = pd.PrinterSettings.PrinterName
        Progress.ProgressUpdate("Loading Installed Printers...")
        Me.cmbPrintersSelect.SuspendLayout()

        cmbPrintersSelect.Items.Clear()
        Dim ps As String
        For Each ps In PrinterSettings.InstalledPrinters
            cmbPrintersSelect.Items.Add(ps)

        Next
        Progress.ProgressUpdate("Loading Printer Page Settings...")
        If SelPrinterDefault = False Then
            For i = 0 To cmbPrintersSelect.Items.Count - 1
                If LCase(Printer) = LCase(cmbPrintersSelect.Items(i).ToString) Then
                    cmbPrintersSelect.SelectedIndex = i
                    Exit For
                End If
            Next i
        End If
        ' If the default printer is not in the list, the first installed printer is used (when there is one).
        If cmbPrintersSelect.SelectedIndex = -1 AndAlso cmbPrintersSelect.Items.Count > 0 Then cmbPrintersSelect.SelectedIndex = 0

        Me.cmbPrintersSelect.SuspendLayout()


        Me.cPaperSizes.Items.Clear()
        Me.cPaperSizes.BeginUpdate()
        Dim pageSizes As New clsPrintPageSizes
        Dim p As PageItem
        For Each p In pageSizes
            Me.cPaperSizes.Items.Add(p.Name)
        Next
        ' Selecting index 0 throws if clsPrintPageSizes yields no entries.
        Me.cPaperSizes.SelectedIndex = 0
        pageSizes = Nothing

        Me.cPaperSizes.EndUpdate()
        Me.cmbPrintersSelect.EndUpdate()

    End Sub
End Class
