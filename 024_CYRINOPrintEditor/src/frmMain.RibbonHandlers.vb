' Handles the main editor window's ribbon, status-bar and page-tab events. Page-setup controls
' write paper size, orientation and margins into the selected page's properties, or into every
' page's. Font, color, snap and scale controls pass their values to the ToolBars command
' dispatcher as named commands. Many handlers return at once while the shared IsUpdating flag is
' set, so filling controls in code does not trigger a save. A timer polls the project directory
' for a lock file and a command file from another process, runs each command line and deletes the
' file. Option Compare Text makes the "=" string comparisons here case-insensitive, such as the
' printer-name match.
Option Compare Text

Imports System.Globalization
Imports System.IO
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.Rendering
Imports CYRINO.CHelpers
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.ErrorHandler
Imports CYRINO.PrintEditor.CEventArgs
Imports CYRINO.PrintEditor.clsToolBox
Imports CYRINO.PrintEditor.CustomEventArgs
Imports CYRINO.ProductSelection
Imports CYRINO.VisualObjects
Imports CYRINO.VisualObjects.Dimensions
Imports CYRINO.VisualObjects.DrawObjects
Imports CYRINO.VisualObjects.GraphicObjects
Imports PhotometryTELDENO

Partial Public Class frmMain
    Inherits DevComponents.DotNetBar.Office2007RibbonForm

#Region " Print settings Code "


    ''' <summary>
    ''' Copies the ribbon print settings into the selected page, or into every page when
    ''' btnPrintApplyAll is checked. The typed size is clamped first, then each affected page's
    ''' surface is resized and refit. Any exception, such as a non-numeric entry or no printer
    ''' selected, ends in the single ErrorHandle message below.
    ''' </summary>
    Public Sub PrinterSettings_Save()
        ' Skipped while IsUpdating is set, so loading page values into the controls does not write
        ' them straight back.
        If Not IsUpdating Then
            'Only for update not creation
            If fMain.PageForm.SelectedPage.PageProps Is Nothing Then
                ' A page without properties, or print settings not yet marked ready, means there
                ' is nothing to update.
                Exit Sub
            End If
            If Not PageForm.IsPrintSettingsReady Then
                Exit Sub
            End If
            'We have a new selection in paper layout combo
            Try

                ' With no printer chosen, SelectedIndex is -1 and indexing throws. Control then
                ' jumps to the catch and its "select printer" message.
                Dim pn As String = cmbPrintersSelect.Items(cmbPrintersSelect.SelectedIndex).ToString
                'Save printer name

                'now check bounds of pagesize
                Dim maxImperialSize As Integer = 120
                Dim maxMetricSize As Integer = 3048
                ' Text is compared with numbers through implicit conversion. Imperial sizes are
                ' held between 4 and 120, metric sizes between 100 and 3048 (120 × 25.4). For
                ' example, 150 typed in imperial becomes 120, and 50 typed in metric becomes 100.
                If fMain.ProjectProps.UnitOfMesaure = CYRINO.VisualObjects.eUnitOfMeasure.Imperial Then
                    If txtPrintWidth.Text > maxImperialSize Then
                        txtPrintWidth.Text = maxImperialSize
                    End If
                    If txtPrintHeight.Text > maxImperialSize Then txtPrintHeight.Text = maxImperialSize
                    If txtPrintWidth.Text < 4 Then txtPrintWidth.Text = 4
                    If txtPrintHeight.Text < 4 Then txtPrintHeight.Text = 4
                Else
                    If txtPrintWidth.Text > maxMetricSize Then txtPrintWidth.Text = maxMetricSize
                    If txtPrintHeight.Text > maxMetricSize Then txtPrintHeight.Text = maxMetricSize
                    If txtPrintWidth.Text < 100 Then txtPrintWidth.Text = 100
                    If txtPrintHeight.Text < 100 Then txtPrintHeight.Text = 100
                End If


                For f As Integer = 0 To PageForm.Pages.Count - 1

                    ' Only the selected page is written unless apply-to-all is checked.
                    If btnPrintApplyAll.Checked Or f = PageForm.SelectedPageIndex Then
                        Dim ccPage As frmLayout.Page = PageForm.Pages(f)

                        'Save paper size
                        Dim PageProps As PageProperties = ccPage.PageProps


                        PageProps.PrinterName = pn

                        ' For printer paper the name comes from PrinterPaper. Its width and height
                        ' are overwritten by the text boxes just below, so the text boxes decide
                        ' the size in both branches.
                        If Not chkCustomPaper.Checked Then
                            PageProps.PaperName = PrinterPaper.Name
                            PageProps.PageWidth = PrinterPaper.Width
                            PageProps.PageHeight = PrinterPaper.Height
                        Else
                            PageProps.PaperName = cPaperSizes.SelectedItem.ToString
                        End If

                        ' Converts display units to stored page units. With text 8.5 and a
                        ' distMult of 1, the stored width is 8.5 × 100 / 1 = 850. A larger
                        ' distMult scales the stored value down in proportion.
                        PageProps.PageWidth = txtPrintWidth.Text * 100 / PageProps.distMult
                        PageProps.PageHeight = txtPrintHeight.Text * 100 / PageProps.distMult
                        PageProps.IsCustomPaperSize = chkCustomPaper.Checked


                        'Portrait or landscape
                        PageProps.PageOrientation = IIf(radPortrait.Checked, PageProperties.PageOrients.Portrait, PageProperties.PageOrients.Landscape)

                        'Save margins
                        PageProps.MarginBottom = txtBottom.Text * 100 / PageProps.distMult
                        PageProps.MarginTop = txtTop.Text * 100 / PageProps.distMult
                        PageProps.MarginLeft = txtLeft.Text * 100 / PageProps.distMult
                        PageProps.MarginRight = txtRight.Text * 100 / PageProps.distMult

                        ' When printer paper has no name, this finds the chosen printer and the
                        ' first of its paper sizes whose width and height exactly equal the stored
                        ' size. That paper's Kind then supplies the name. If no size matches
                        ' exactly, the name stays empty.
                        If Not chkCustomPaper.Checked Then
                            If String.IsNullOrEmpty(PageProps.PaperName) Then
                                For Each PrinterName As String In Printing.PrinterSettings.InstalledPrinters
                                    If PrinterName = PageProps.PrinterName Then
                                        ' A new PrinterSettings given this printer's name lists
                                        ' that printer's own paper sizes.
                                        Dim wd = New Printing.PrinterSettings
                                        wd.PrinterName = PrinterName
                                        Dim p As Printing.PaperSize
                                        For Each p In wd.PaperSizes()
                                            If PageProps.PageWidth = p.Width AndAlso PageProps.PageHeight = p.Height Then
                                                If String.IsNullOrEmpty(PageProps.PaperName) Then
                                                    PageProps.PaperName = p.Kind.ToString()
                                                End If
                                                If String.IsNullOrEmpty(p.Kind) Then
                                                    PageProps.PaperName = "Custom"
                                                End If
                                                PageProps.PageWidth = p.Width
                                                PageProps.PageHeight = p.Height
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If


                        ' After the properties are set, the design surface is resized. Pending
                        ' messages are processed, then surface actions are cancelled, and the page
                        ' is repainted and zoomed to fit. Its tab preview is refreshed so the
                        ' thumbnail matches the new size.
                        PageProps.UpDatePageSize(ccPage.DS)
                        System.Windows.Forms.Application.DoEvents()
                        ccPage.DS.CancelAllActions()
                        ccPage.DS.Invalidate()
                        ccPage.DS.ZoomToFit()
                        PageForm.Page_UpdateTabPreview(ccPage, True)
                        PageForm.Page_UpdateTabPreview(ccPage, True)
                    End If
                Next

                ' Runs once after all pages are written, not once per page.
                UpdatePrinterPaper()

            Catch ex As Exception
                ErrorHandle("Cannot save printer settings. Please select printer and try again.", ex, "", "", False, True)
            End Try

        End If
    End Sub


#End Region


#Region "Change ribbons"

    Private Sub chkCustomSize_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Re-evaluates which page-setup controls are enabled when the custom-size check changes.
        UpdatePageSetupEnabled()
    End Sub

    Private Sub groupPageSetup_LaunchDialog(ByVal sender As Object, ByVal e As EventArgs)
        ' Forwards the group's dialog launcher to the general "pagesetup" command.
        ExecuteCommand("pagesetup", False, "")

    End Sub

    Private Sub txt_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Enter or Tab commits the typed value at once.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Tab Then
            PrinterSettings_Save()
        End If
    End Sub

    Private Sub txt_LostFocus(ByVal sender As Object, ByVal e As EventArgs)

        ' Leaving a field also saves, so a value takes effect without Enter.
        PrinterSettings_Save()
    End Sub

    Private Sub updateSettings_Click(ByVal sender As Object, ByVal e As EventArgs)

        PrinterSettings_Save()

    End Sub


    Private Sub bTextColor_SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Color pickers pass the chosen Color as the argument of the matching command.
        ToolBars.ExecuteCommand("textcolor", True, bTextColor.SelectedColor)
    End Sub

    Private Sub bBackColor_SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)
        ToolBars.ExecuteCommand("fillcolor", True, bBackColor.SelectedColor)
    End Sub

    Private Sub bBorderColor_SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)

        ToolBars.ExecuteCommand("bordercolor", True, bLineColor.SelectedColor)
    End Sub

    Private Sub bSnap_SelectedColorChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The clicked snap menu item's text is the snap value itself. It is shown on the dropdown
        ' button and parsed with a fixed culture, so the decimal separator does not depend on the
        ' user's locale.
        Dim ic = DirectCast(sender, ButtonItem)
        btnSnapSelection.Text = ic.Text

        Dim ds As DesignSurface.DesignSurface = fMain.SelectedPage.DS
        ds.Surface.SnapValue = Single.Parse(ic.Text, New CultureInfo("es-US"))
        ' Choosing a snap value also turns grid snapping on.
        ds.Surface.SnapToGrid = True
        ds.Invalidate()

        UpdateSnap()

    End Sub

    Private Sub cmbIllustrationViews_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub TextBox1_LostFocus(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As EventArgs)

        Dim t = m_Updating

    End Sub

    Private Sub CommandFont_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles CommandFont.Executed
        ' The font combo's selected item text is the font name. Nothing is sent if there is no
        ' selection.
        Dim ic = DirectCast(sender, ComboBoxItem)
        If ic.SelectedItem IsNot Nothing Then
            ToolBars.ExecuteCommand("setfontname", True, ic.SelectedItem.ToString())
        End If
    End Sub

    Private Sub CommandFontSize_Executed(ByVal sender As Object, ByVal e As EventArgs)
        SetFontSize()
    End Sub
    ''' <summary>
    ''' Sends the font size to the toolbar. The dropdown's selected item is preferred. When that is
    ''' Nothing, ToString throws and the typed text is used instead. Only numeric text is sent: "12"
    ''' goes through, "abc" is ignored.
    ''' </summary>
    Public Sub SetFontSize()
        Dim cb = comboFontSize
        Dim sText As String = cb.Text
        Try
            sText = comboFontSize.ComboBoxEx.SelectedItem.ToString()
        Catch ex As Exception
            sText = cb.Text
        End Try

        If IsNumeric(sText) Then
            ToolBars.ExecuteCommand("setfontsize", True, sText)


        End If
    End Sub

#End Region


#Region "Startup/shutdown"

    ''' <summary>
    ''' Sets the form's shared state before InitializeComponent, then builds the data folders and
    ''' helper objects. Shared templates go under CommonApplicationData\&lt;AppName&gt;\Print
    ''' Editor\, and per-user templates go under ApplicationData with the same tail. Both bases end
    ''' in a backslash, so subfolder names are appended directly.
    ''' </summary>
    Public Sub New()
        m_AppModes = AppModes.StandAlone
        m_DebugMode = False
        windowInitialized = False
        promptToSave = True
        isFirstGeoLoad = False
        _isDirty = False
        _isDirtyPrintPreview = True
        _isDirtyExportPreview = True
        isStartingUp = True
        intDocumentCompatability = 1
        AppName = VisualPaths.GetApplicationName()
        AppTitle = "Visual Print Editor"
        VisualVersion = clsVisualHelpers.GetVisualVersion_FromEXE()
        CommonDataDirectory = AddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)) & AppName & "\Print Editor\"
        CommonRootDataDir = ""
        UserDataDirectory = AddBackSlash(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) & AppName & "\Print Editor\"
        DefDir = CommonDataDirectory & "Templates\Default\"
        TableDir = CommonDataDirectory & "Templates\Tables\"
        UserTitleBlocksDir = UserDataDirectory & "Templates\Titleblocks\"
        UserNotesDir = UserDataDirectory & "Templates\Notes\"
        UserDefDir = UserDataDirectory & "Templates\Default\"
        UserObjectsDir = UserDataDirectory & "Templates\Other\"
        UserPagesDir = UserDataDirectory & "Templates\Pages\"
        GeometryFile = "resource\Project.geo"
        InitialBrowseDir = ""
        ' The page form, project properties, toolbar, toolbox and settings helpers exist before
        ' the designer controls are created.
        PageForm = New frmLayout()
        ProjectProps = New ProjectProperties()
        ToolBars = New clsToolBarUtility()
        ToolBox = New clsToolBox()
        Settings = New clsSettings()
        Logging = New CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.Module)
        ExportBackStageClass = New clsBackStage_Export()
        PrintBackStageClass = New clsBackStage_Print()
        PrinterPaper = New udtPageSize()
        PageCount = 1
        IsFirst = True
        _IsFirstPrint = True
        lstRibbon = 0
        m_ColorSelected = False
        m_BaseColorScheme = eOffice2007ColorScheme.Blue
        lastDebug = ""
        lastCMD = ""
        isGeoChanged = False
        clearCount = 0
        isVisualBusy = False
        OpenCount = 0
        brandString = ""
        productPrompt = ""
        _firstLoad = True
        stageIsActive = False
        isFirstExpand = True

        ' This call is required by the Windows Form Designer.
        Application.DoEvents()
        Application.EnableVisualStyles()
        Application.DoEvents()
        Application.DoEvents()

        InitializeComponent()
        Application.DoEvents()
        Application.EnableVisualStyles()
        Application.DoEvents()
        Application.DoEvents()

        ' Add any initialization after the InitializeComponent() call.
        ' Note: Do not close any open templates, this gives viewer the option of looking at templates at start up

    End Sub


#End Region

#Region "Scale From/To"
    Private Sub cmbScaleFrom_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Ignored during programmatic updates so setting the combo in code does not send a
        ' command.
        If IsUpdating Then Exit Sub

        Dim s As String = ""


        ' Uses the selected item if there is one, else the typed text.
        If cmbScaleFrom.SelectedItem IsNot Nothing Then
            s = cmbScaleFrom.SelectedItem.ToString
        Else
            s = cmbScaleFrom.Text
        End If
        ' Hyphens are dropped. Text is accepted if it is numeric, or numeric once slashes are
        ' removed. For example, "1/4" tests as "14" and is passed on as "1/4". Other text makes
        ' ToolBars.Refresh restore the shown values.
        s = s.Replace("-", "")

        If IsNumeric(s) Or IsNumeric(s.Replace("/", "")) Then
            ToolBars.ExecuteCommand("scalefrom", True, s)
        Else
            'resets values
            ToolBars.Refresh()
        End If
        Return
    End Sub

    ''' <summary>
    ''' Same parsing as the scale-from combo, but sends "scaleto".
    ''' </summary>
    Private Sub cmbScaleTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)

        If IsUpdating Then Exit Sub
        Dim s As String = ""

        If cmbScaleTo.SelectedItem IsNot Nothing Then
            s = cmbScaleTo.SelectedItem.ToString
        Else
            s = cmbScaleTo.Text
        End If

        s = s.Replace("-", "")
        If IsNumeric(s) Or IsNumeric(s.Replace("/", "")) Then
            ToolBars.ExecuteCommand("scaleto", True, s)
        Else
            'resets values
            ToolBars.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' The image scale combo uses the same parsing and sends the same "scaleto" command as the page
    ''' scale combo.
    ''' </summary>
    Private Sub cmbScaleImageTo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        If IsUpdating Then Exit Sub
        Dim s As String = ""


        If cmbScaleImageTo.SelectedItem IsNot Nothing Then
            s = cmbScaleImageTo.SelectedItem.ToString
        Else
            s = cmbScaleImageTo.Text
        End If
        s = s.Replace("-", "")

        If IsNumeric(s) Or IsNumeric(s.Replace("/", "")) Then


            ToolBars.ExecuteCommand("scaleto", True, s)
        Else
            'resets values
            ToolBars.Refresh()
        End If

    End Sub


#End Region

#Region "Toolbox"

    ''' <summary>
    ''' Inserts the toolbox item named by the clicked item's string CommandParameter and shows that
    ''' name in the status panel. Tag and Checked are read only when the sender is a ButtonItem. For
    ''' other senders the cast fails, and the defaults of False and "" are kept.
    ''' </summary>
    Private Sub RibbonBar7_ItemClick(ByVal sender As Object, ByVal e As EventArgs) 'To implicitly handle items on ribbonbar7
        If IsUpdating Then Exit Sub
        Dim ic = DirectCast(sender, ICommandSource)
        If TypeOf (ic.CommandParameter) Is String Then
            sPanel1.Text = ic.CommandParameter.ToString()
            Dim v As Boolean = False
            Dim ss As String = ""

            Try
                ss = DirectCast(sender, ButtonItem).Tag

                v = DirectCast(sender, ButtonItem).Checked
            Catch ex As Exception

            End Try
            ToolBox.InsertNEWToolItem(ic.CommandParameter, v, ss, "")

        End If
    End Sub
#End Region

#Region "Tabs"

    Private Sub ribbonControl1_SelectedRibbonTabChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ribbonControl1.SelectedRibbonTabChanged
        If ribbonControl1.SelectedRibbonTabItem IsNot propsRibbonTab Then
            Dim t = ribbonControl1.SelectedRibbonTabItem
        End If

    End Sub

#End Region


    Private Sub comboFontSize_ComboBoxTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboFontSize.ComboBoxTextChanged


    End Sub

    Private Sub comboFontSize_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles comboFontSize.LostFocus
        ' Skipped while the toolbar is refreshing, so filling the combo does not resend the size.
        If ToolBars.IsUpdating Then Exit Sub

        ' Lets pending combo events finish first so SetFontSize reads the final text.
        Application.DoEvents()
        SetFontSize()
        Application.DoEvents()
    End Sub


    Private Sub comboFontSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles comboFontSize.SelectedIndexChanged
        If ToolBars.IsUpdating Then Exit Sub

        Application.DoEvents()
        SetFontSize()

    End Sub


    Private Sub TableSizeSelector1_TableSizeSelectedCancel(ByVal sender As Object, ByVal e As EventArgs) Handles TableSizeSelector1.TableSizeSelectedCancel
        'Callback from Drawing Surface to close the popup
        btnToolsTable.Expanded = False
    End Sub


    Private Sub TableSizeSelector1_TableSizeSelectedOK(ByVal sender As Object, ByVal e As TableSizeEventArgs) Handles TableSizeSelector1.TableSizeSelectedOK
        'Callback to add table to visualview
        btnToolsTable.Expanded = False
        ToolBox.ExecuteTableCommand(e.NewTableSize)
    End Sub


    Private Sub cmbIllustrationViews_Click(ByVal sender As Object, ByVal e As EventArgs)


    End Sub

    Private Sub btnIllLayersCancel_Click(ByVal sender As Object, ByVal e As EventArgs)
        btnIllLayers.Expanded = False
    End Sub

    Private Sub btnIllLayersApply_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Copies the tree's checked layers into the selected object. The selected object must be
        ' an IllustrationGraphic, or the cast throws.
        DirectCast(SelectedPage.DS.SelectedObject, IllustrationGraphic).UpdateLayersFromTreeview(tvIllLayers)
        btnIllLayers.Expanded = False
    End Sub


    ''' <summary>
    ''' Checking a layer node checks or unchecks all its children to match and greys them when
    ''' unchecked. The layers are then pushed to the selected illustration and the preview updates.
    ''' IsUpdating is set during the work, so the child AfterCheck events this raises return at
    ''' once. A tree Tag of "1" suppresses the handler entirely.
    ''' </summary>
    Private Sub tvIllLayers_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvIllLayers.AfterCheck

        If IsUpdating Then Exit Sub

        If tvIllLayers.Tag = "1" Then
            Exit Sub
        End If
        IsUpdating = True
        Dim lastColor As Color = SystemColors.WindowText


        Dim nodeText = e.Node.Text
        ' The node shows "Updating..." while layers apply, and its own text is restored afterward.
        e.Node.Text = "Updating..."
        tvIllLayers.BeginUpdate()

        If e.Node.Checked = False Then lastColor = SystemColors.ControlDarkDark

        For Each ccNode As TreeNode In e.Node.Nodes
            ccNode.ForeColor = lastColor
            ccNode.Checked = e.Node.Checked
        Next
        Application.DoEvents()
        DirectCast(SelectedPage.DS.SelectedObject, IllustrationGraphic).UpdateLayersFromTreeview(tvIllLayers)

        e.Node.Text = nodeText
        tvIllLayers.EndUpdate()
        System.Windows.Forms.Application.DoEvents()
        PageForm.UpdatePreview()
        IsUpdating = False
    End Sub

#Region "Page and print setup"

    Private Sub btnPaperSelect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPaperSelect.Click
        ' Opens the print dialog instead of any paper selection.
        Print_ShowPrintDialog()
        Return

    End Sub


    Private Sub cPaperSizes_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cPaperSizes.SelectedIndexChanged
        ' Ignores a cleared selection and programmatic changes.
        If cPaperSizes.SelectedIndex = -1 Or IsUpdating Then Exit Sub

        Dim paperSizeName As String = LCase(cPaperSizes.Items(cPaperSizes.SelectedIndex).ToString)
        ' Any case of "custom" or "custom size" counts as custom paper.
        Dim bolCustom As Boolean = paperSizeName = "custom" Or paperSizeName = "custom size"


        ' clsPrintPageSizes is indexed by the same position as the combo. A zero width or height
        ' falls back to 850 or 1100.
        Dim psz As New clsPrintPageSizes
        If psz(cPaperSizes.SelectedIndex).Width = 0 Then psz(cPaperSizes.SelectedIndex).Width = 850
        If psz(cPaperSizes.SelectedIndex).Height = 0 Then psz(cPaperSizes.SelectedIndex).Height = 1100

        Dim ppPage As PageProperties = SelectedPage.PageProps
        If bolCustom Or chkCustomPaper.Checked Then
            ' Sizes are divided by 100 before conversion, so the 850 fallback becomes 8.5 passed
            ' to GetDistanceFromPixels. Text boxes are filled only for custom paper; otherwise the
            ' save uses whatever they already hold.
            txtPrintWidth.Text = ppPage.GetDistanceFromPixels(psz(cPaperSizes.SelectedIndex).Width / 100)
            txtPrintHeight.Text = ppPage.GetDistanceFromPixels(psz(cPaperSizes.SelectedIndex).Height / 100)
        End If
        ppPage = Nothing
        psz = Nothing
        PrinterSettings_Save()
    End Sub


    Private Sub cmbPrintersSelect_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPrintersSelect.SelectedIndexChanged
        If IsUpdating Or Not PageForm.IsPrintSettingsReady Then Exit Sub
        ' A new printer turns custom paper off, so the save takes the printer's paper name and
        ' size.
        chkCustomPaper.Checked = False
        PrinterSettings_Save()

    End Sub


    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' Closes the print-setup popup and lets it repaint away before printing starts.
        btnPrintSetup.Expanded = False
        System.Windows.Forms.Application.DoEvents()
        ExecuteCommand("print", True, "")

    End Sub


    Private Sub btnPrintSetup_ExpandChange(ByVal sender As Object, ByVal e As EventArgs)
        ' Printer information is refreshed only when the popup opens, not when it closes.
        If Not btnPrintSetup.Expanded Then Exit Sub
        PageForm.UpdatePrinterInfo()

    End Sub

#End Region




#Region "Page tab controls (Rename page not currently used )"
    Private Sub listPages_ItemClick(ByVal sender As Object, ByVal e As EventArgs) Handles pagesList.ItemClick
        Try
            ' The clicked tab's Tag is the key of its page in Pages. Errors, such as a missing
            ' key, are ignored and leave the selection unchanged.
            Dim btnSender As ButtonItem = DirectCast(sender, ButtonItem)

            Dim PageToSelect As frmLayout.Page
            PageToSelect = PageForm.Pages.Item(btnSender.Tag)

            PageForm.Page_Select(PageToSelect)

        Catch ex As Exception
        End Try
    End Sub


    Private Sub btnStatusPrintInfo_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Shows the page tab and toggles its print-setup popup.
        ShowRibbonTab(ToolPanels.page)

        btnPrintSetup.Expanded = Not btnPrintSetup.Expanded
    End Sub

    Private Sub AppColorCommand_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles AppColorCommand.Executed
        bTextColor.Visible = True

    End Sub

    ''' <summary>
    ''' Runs after the user drags page tabs into a new order. Each tab's Tag still holds its page's
    ''' old index, so pages are collected in the new visual order. Then tags, captions, tooltips, "n
    ''' of m" page numbers and page indexes are rewritten, and Pages is rebuilt in that order.
    ''' newPos tracks where the previously selected page landed. For example, with three pages, if
    ''' old page 0 is dragged to the end, its tag 0 is seen at f = 2, so selection moves to 2.
    ''' </summary>
    Private Sub pagesList_UserCustomize(ByVal sender As Object, ByVal e As EventArgs) Handles pagesList.UserCustomize

        ' Layout is recalculated first so Items reflects the dragged order.
        fMain.pagesList.PerformLayout()
        fMain.pagesList.RecalcLayout()

        Dim pglist As New List(Of frmLayout.Page)
        Dim tabcount As Integer = fMain.pagesList.Items.Count

        Dim newPos As Integer = PageForm.SelectedPageIndex
        Dim oldPos As Integer = newPos

        'reorder pages
        For f As Integer = 0 To tabcount - 1
            Dim ttip As String = "Page " & f + 1
            ' The page must be fetched by its old tag before the tag is overwritten and before
            ' Pages is cleared.
            Dim ccPage As frmLayout.Page = PageForm.Pages(fMain.pagesList.Items(f).Tag)
            If fMain.pagesList.Items(f).Tag = oldPos Then
                newPos = f
            End If
            ccPage.DS.PageNumberString = String.Format("{0} of {1}", f + 1, tabcount)
            fMain.pagesList.Items(f).Tooltip = ttip
            fMain.pagesList.Items(f).Tag = f
            fMain.pagesList.Items(f).Text = ttip
            DirectCast(fMain.pagesList.Items(f), ButtonItem).ButtonStyle = eButtonStyle.ImageAndText
            ccPage.Index = f
            pglist.Add(ccPage)

        Next

        ' Pages is replaced wholesale, so every page keeps its object and only its position
        ' changes.
        PageForm.Pages.Clear()
        For Each pgp As frmLayout.Page In pglist
            PageForm.Pages.Add(pgp)
        Next
        PageForm.SelectedPageIndex = newPos

    End Sub

#End Region

#Region "External Commands"

    ''' <summary>
    ''' Polls the project directory. A lock file marks the other process busy and shows the busy
    ''' state; its removal clears that state. When the command file exists, the timer is stopped
    ''' while it is read and executed, so ticks cannot overlap. Afterward the timer restarts at 1100
    ''' ms.
    ''' </summary>
    Private Sub tmrExternalCommands_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrExternalCommands.Tick
        Dim cmdFile As String = fMain.ProjectDirectory & "cmdfromvisual.txt"
        Dim lockFile As String = fMain.ProjectDirectory & "visual.lck"
        Dim isLocked As Boolean = False
        Dim hasCommands As Boolean = False
        Dim isClose As Boolean = False

        If File.Exists(lockFile) Then
            If Not isVisualBusy Then
                VisualIsBusy(True, "busy")
            End If
            isLocked = True
        ElseIf isVisualBusy Then
            VisualIsBusy(False, "")
        End If

        If File.Exists(cmdFile) Then
            tmrExternalCommands.Enabled = False
            Dim commands As New ArrayList
            Try
                Using reader As New StreamReader(cmdFile)
                    Dim line As String = reader.ReadLine()
                    ' A first line of "close", in any case, is held back and run after every other
                    ' command.
                    If line.ToLower() = "close" Then
                        isClose = True
                    ElseIf Not isLocked Then
                        commands.Add(line)
                        hasCommands = True
                    End If
                    Do While line IsNot Nothing
                        ' The final ReadLine returns Nothing and that is added too. The empty
                        ' check below skips it, along with blank lines.
                        line = reader.ReadLine()
                        If Not isLocked Then commands.Add(line)
                    Loop
                End Using

                If hasCommands Then
                    ClearExternalCommands()
                End If

                For Each cmd As String In commands
                    If Not String.IsNullOrEmpty(cmd) Then
                        ' Each command fails on its own. An error is reported and the remaining
                        ' commands still run.
                        Try
                            ExecuteExternalCommand(cmd)
                            AddDebugMessage(cmd)
                        Catch cmdEx As Exception
                            ErrorHandle("Cannot execute external command: " & cmd, cmdEx, "", "", False, True)
                        End Try
                    End If
                Next

                If isClose Then
                    ExecuteExternalCommand("close")
                End If
            Catch ex As Exception
            End Try
            tmrExternalCommands.Interval = 1100
            tmrExternalCommands.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Ignores the file name and returns a new DrawData built with True.
    ''' </summary>
    Public Function LoadGemoetry(ByVal filename) As DrawData

        Return New DrawData(True)
    End Function

    ''' <summary>
    ''' Deletes the command file so its commands are not run twice. The timer is re-enabled only
    ''' after a successful delete, and success resets the failure count. Each failed delete is
    ''' counted. On the tenth consecutive failure the timer stays off and an error is shown.
    ''' </summary>
    Public Sub ClearExternalCommands()
        tmrExternalCommands.Enabled = False
        Dim tempFile As String = fMain.ProjectDirectory & "cmdfromvisual.txt"
        Try
            If File.Exists(tempFile) Then
                File.Delete(tempFile)
                tmrExternalCommands.Enabled = True
                clearCount = 0
                AddDebugMessage("clear ext CMD")
            End If

        Catch ex As Exception
            AddDebugMessage("Cannot clear cmd file from visual count: " & clearCount)
            clearCount += 1
            If clearCount = 10 Then
                tmrExternalCommands.Enabled = False
                ErrorHandle("Cannot  remove temp files from user's app data folder.", ex, "", "", False, True)

            End If

        End Try
    End Sub
    ''' <summary>
    ''' Stops the command, monitor and change timers and deletes the command file, ignoring any
    ''' error. None of the timers is restarted here.
    ''' </summary>
    Public Sub ClearExternalCommands_NoWait()
        tmrExternalCommands.Enabled = False
        tmrMonitorCheck.Enabled = False
        tmrShowHasChanges.Enabled = False
        Dim tempFile As String = fMain.ProjectDirectory & "cmdfromvisual.txt"
        Try
            If File.Exists(tempFile) Then
                File.Delete(tempFile)

            End If

        Catch ex As Exception

        End Try
    End Sub


#End Region

End Class
