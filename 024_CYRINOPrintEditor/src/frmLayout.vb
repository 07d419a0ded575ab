' Hosts the pages of a layout document: each Page value holds a design surface, page properties
' and an undo history. Every surface is docked into this form, and only the selected one is
' visible. Creating, selecting, renumbering and removing pages keep three things in step: the
' Pages list, each Page.Index, and the button items in fMain.pagesList, whose position and Tag
' match the index. ExecuteCommand takes command strings and dispatches them to page, clipboard,
' template, zoom and print helpers. Events from the surfaces and undo histories are mirrored onto
' fMain's controls, and are ignored while fMain.IsUpdating is set. Option Compare Text makes
' string comparisons with = and Select Case ignore letter case.
Option Compare Text

Imports CYRINO.DesignSurface
Imports CYRINO.GraphicObjects
Imports System.ComponentModel
Imports System.IO
Imports CYRINO.DesignSurface.Forms
Imports CYRINO.VisualObjects.GraphicObjects
Imports System.Drawing.Printing
Imports DevComponents.DotNetBar

Public Class frmLayout
#Region "Member Variables"
    ''' <summary>
    ''' One-shot flag. Page_Select runs ZoomToFit only while it is True and then clears it.
    ''' frmLayout_Activated also clears it, so whichever of the two runs first uses it up.
    ''' </summary>
    Public IsFirst As Boolean = True
    ''' <summary>
    ''' Cleared at the start of UpdatePrinterInfo and set again only after every print control has
    ''' been filled, so it stays False when that method fails.
    ''' </summary>
    Public IsPrintSettingsReady As Boolean = False
    ''' <summary>
    ''' Order matches the tab button order in fMain.pagesList. Page is a Structure, so items read
    ''' from this list are copies, and a changed copy must be assigned back by index.
    ''' </summary>
    Public Pages As New List(Of Page)
    ''' <summary>
    ''' Position in Pages of the page whose state is mirrored on fMain. SelectedPage falls back to
    ''' page 0 when this is out of range.
    ''' </summary>
    Public SelectedPageIndex As Integer = 0
    ''' <summary>
    ''' Starts at -1, so the first page created is labelled "Page 1" and its button gets Tag 0. It
    ''' is incremented on each creation and never decremented on removal, so UpdatePageNumbering
    ''' rewrites labels and tags from list positions afterwards.
    ''' </summary>
    Protected _PageCount As Integer = -1
    ''' <summary>
    ''' XML written by ObjectCopy and read by ObjectPaste. It is kept apart from the system
    ''' clipboard, which only receives an image or the object's own clipboard data. UpdatePasteMenu
    ''' enables pasting when this is not empty.
    ''' </summary>
    Protected _ClipBoardText As String
    Public mes As String = "new"
    ''' <summary>
    ''' Name of the system default printer. UpdatePrinterInfo looks it up once and reuses it for the
    ''' life of the form.
    ''' </summary>
    Private strDefPrinter As String
#End Region

#Region "Page Tabs"
    ''' <summary>
    ''' Builds a page with a new surface, properties and undo history, appends it to Pages and adds
    ''' a tab button at the end of fMain.pagesList. It does not select the page; callers follow up
    ''' with Page_Select. It marks the document dirty.
    ''' </summary>
    Public Function Page_CreateBlankPage() As Page
        Dim ThisPage As New Page

        ThisPage.DS = New DesignSurface.DesignSurface()
        ' Set before Pages.Add, so the index equals the page's final position. With two pages the
        ' new one gets 2, which is where Add puts it.
        ThisPage.Index = Pages.Count
        ThisPage.PageProps = New PageProperties
        ' The new page starts with the project's unit of measure; Page_Select copies it again each
        ' time the page is shown.
        ThisPage.PageProps.UnitOfMesaure = fMain.ProjectProps.UnitOfMesaure

        ThisPage.Undo = New clsUndo(ThisPage)

        ' The surface starts hidden so it does not cover the current page; Page_Select makes it
        ' visible.
        With ThisPage.DS
            .Location = New System.Drawing.Point(0, 0)
            .Dock = System.Windows.Forms.DockStyle.Fill
            .BorderStyle = System.Windows.Forms.BorderStyle.None
            .Visible = False
        End With

        'Add the page into the list
        Pages.Add(ThisPage)
        ' The surface becomes a child control of this form; Page_Remove takes it out again and
        ' disposes it.
        Me.Controls.Add(ThisPage.DS)

        ' Surface and undo events are wired here. Page_Select removes and re-adds the same
        ' handlers, so each event stays subscribed once.
        With ThisPage.DS
            AddHandler .ObjectEditorChanged, AddressOf DS_ObjectEditorChanged
            AddHandler .RequestEditor, AddressOf DS_RequestEditor
            AddHandler .SelectionChanged, AddressOf DS_SelectionChanged
            AddHandler .StatusTextChanged, AddressOf DS_StatusTextChanged
            AddHandler .StatusTextChanged2, AddressOf DS_StatusTextChanged2
            AddHandler .StatusUpdate, AddressOf DS_StatusUpdate
        End With
        AddHandler ThisPage.Undo.UndoStateChanged, AddressOf MyUndo_UndoStateChanged
        ThisPage.DS.WorkingDirectory = fMain.ProjectDirectory
        ' The label uses the counter before it is incremented. At -1 the first page reads "Page
        ' 1", and the increment then makes the counter 0, which matches the button Tag below.
        ThisPage.Text = "Page " & CStr(_PageCount + 1)
        _PageCount += 1
        ' The button is appended at the end, matching the page's position in Pages. Tag, tooltip
        ' and text all come from the incremented counter.
        With fMain.pagesList
            Dim newP2 As New ButtonItem
            With newP2
                .ImagePosition = eImagePosition.Top
                .ButtonStyle = eButtonStyle.ImageAndText
                .Tag = _PageCount
                .Tooltip = "Page " & CStr(_PageCount + 1)
                .Text = .Tooltip
            End With
            .Items.Add(newP2)
        End With
        fMain.IsDirty = True
        Return ThisPage
    End Function

    ''' <summary>
    ''' An index outside Pages raises an exception, and the first page is selected instead. With an
    ''' empty list the fallback throws too, and that exception is not caught.
    ''' </summary>
    Public Sub Page_Select(ByVal index As Integer)
        Try
            Page_Select(Pages(index))
        Catch ex As Exception
            Page_Select(Pages(0))
        End Try
    End Sub

    ''' <summary>
    ''' Shows the page's surface, hides the others and checks the matching tab button. Unless the
    ''' surface or fMain is updating, it then re-attaches the page's event handlers and pushes its
    ''' state to fMain: unit of measure, zoom, snap, title blocks, printer and undo buttons. It
    ''' relies on page.Index matching both the list position and the button position.
    ''' </summary>
    Public Sub Page_Select(ByVal page As Page)
        Dim pageSelectedIndex As Integer = 0

        Try
            ' The target is shown before the others are hidden. The loop expects pagesList to hold
            ' at least Pages.Count items; a mismatch throws, ErrorHandle reports it, and the code
            ' below still runs.
            Pages(page.Index).DS.Visible = True
            For ii As Integer = 0 To Pages.Count - 1
                Dim bi As ButtonItem = CType(fMain.pagesList.Items(ii), ButtonItem)
                bi.Checked = False
                If page.Index = ii Then
                    pageSelectedIndex = ii
                    bi.Checked = True
                Else
                    Pages(ii).DS.Visible = False
                End If
            Next
        Catch ex As Exception
            ErrorHandle("Cannot set selected page.", ex, "", "", False, True)
        End Try

        ' While the surface or fMain is updating, only visibility changes. SelectedPageIndex and
        ' the UI mirroring are then left untouched.
        With page.DS
            If .IsUpdating = False And fMain.IsUpdating = False Then
                ' RemoveHandler does not fail when the handler is not attached, so removing before
                ' adding leaves exactly one subscription per event, however many times a page is
                ' selected.
                RemoveHandler .ObjectEditorChanged, AddressOf DS_ObjectEditorChanged
                RemoveHandler .RequestEditor, AddressOf DS_RequestEditor
                RemoveHandler .SelectionChanged, AddressOf DS_SelectionChanged
                RemoveHandler .StatusTextChanged, AddressOf DS_StatusTextChanged
                RemoveHandler .StatusTextChanged2, AddressOf DS_StatusTextChanged2
                RemoveHandler .StatusUpdate, AddressOf DS_StatusUpdate
                AddHandler .ObjectEditorChanged, AddressOf DS_ObjectEditorChanged
                AddHandler .RequestEditor, AddressOf DS_RequestEditor
                AddHandler .SelectionChanged, AddressOf DS_SelectionChanged
                AddHandler .StatusTextChanged, AddressOf DS_StatusTextChanged
                AddHandler .StatusTextChanged2, AddressOf DS_StatusTextChanged2
                AddHandler .StatusUpdate, AddressOf DS_StatusUpdate
                ' The same remove-then-add pattern keeps a single undo-state subscription for this
                ' page.
                Dim myUndo As clsUndo = page.Undo
                RemoveHandler myUndo.UndoStateChanged, AddressOf MyUndo_UndoStateChanged
                AddHandler myUndo.UndoStateChanged, AddressOf MyUndo_UndoStateChanged

                .AllowDebug = DBug

                .ApplicationDirectory = fMain.ApplicationPath
                .InitialBrowseDir = fMain.InitialBrowseDir
                ' Any selection left on the surface is dropped, so no stale selection appears when
                ' switching back to a page.
                .SelectedItems.ClearSelections(True)

                ' Project units map to surface units: English stays English and every other value
                ' becomes Metric. The project's value is also written into the page properties, so
                ' all pages follow the project setting.
                If fMain.ProjectProps.UnitOfMesaure = ProjectProperties.UOMs.English Then
                    .Surface.UnitOfMeasure = CYRINO.GraphicObjects.Enums.UOMs.English
                Else
                    .Surface.UnitOfMeasure = CYRINO.GraphicObjects.Enums.UOMs.Metric
                End If
                page.PageProps.UnitOfMesaure = fMain.ProjectProps.UnitOfMesaure
                ' Cancels any half-finished edit or tool action on the surface before the toolbars
                ' are reset.
                .CancelEditing()
                .CancelAllActions()
                fMain.ToolBars.DisableTextBar()

                ' Zoom is a fraction and the UI shows percent: 0.75 becomes 75.
                fMain.UpdateZoomUI(.Zoom * 100)
                fMain.Panel1("")
                fMain.EnableMenu(True)

                fMain.ShowRibbonTab(frmMain.ToolPanels.home)
                SetSnapUI(.Surface.SnapToGrid)
                ' The search starts at item 1 because item 0 is the entry chosen when snapping is
                ' off. Matching is case-insensitive under Option Compare Text; if no item matches,
                ' the previous selection stays. Errors are ignored.
                Try
                    If (.Surface.SnapToGrid) Then
                        For ij As Integer = 1 To fMain.cmbSnap.Items.Count - 1
                            If (fMain.cmbSnap.Items(ij).ToString() = page.DS.Surface.SnapValue) Then
                                fMain.cmbSnap.SelectedIndex = ij
                            End If
                        Next
                    Else
                        fMain.cmbSnap.SelectedIndex = 0
                    End If
                Catch ex As Exception

                End Try

                ' Only the first page selection after startup zooms to fit, unless
                ' frmLayout_Activated has already cleared the flag.
                If IsFirst Then
                    .ZoomToFit()
                    IsFirst = False
                End If

                UpDateTitleBlockStatus()
                ' The index is recorded only in this guarded block, so helpers called below still
                ' see the previous value while they run; UpdatePrinterInfo is passed the new index
                ' directly.
                SelectedPageIndex = pageSelectedIndex
                fMain.UpdateSnap()
                fMain.UpdatePrinterStatus(pageSelectedIndex)
                ' Called with Nothing arguments to refresh the undo and redo buttons from this
                ' page's history.
                MyUndo_UndoStateChanged(Nothing, Nothing)

                ' A surface that cannot take focus is ignored.
                Try
                    page.DS.Focus()
                Catch ex As Exception

                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Asks for a new name and accepts it only when its trimmed length exceeds three characters:
    ''' "Pg 1" is accepted and "abc" is refused. Cancelling the InputBox returns an empty string,
    ''' which lands in the refusal message. The untrimmed text is stored, and the document is marked
    ''' dirty in every case.
    ''' </summary>
    Public Sub Page_Rename()
        Try
            Dim pg As Page = SelectedPage
            With pg
                Dim s As String = InputBox("Selected page name:", "Page Name", .Text)
                If s.Trim.Length > 3 Then
                    pg.Text = s
                    ' pg is a copy of a Structure, so the renamed copy must be written back into
                    ' Pages to take effect.
                    Pages(pg.Index) = pg
                Else
                    MessageBox.Show("Page name length must be greater than three letters/numbers.", "Page Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            End With
        Catch ex As Exception
            ErrorHandle("Cannot rename page.", ex, "", "", False, True)
        End Try

        fMain.IsDirty = True

    End Sub

    ''' <summary>
    ''' Creates a page in one of three ways and then selects it: from a template file, as a full
    ''' copy of the selected page, or blank. It then syncs title blocks, applies the user's default
    ''' printer settings where required, refreshes illustrations and renumbers all tabs. On failure
    ''' the busy flags, wait cursor and window lock are reset and the exception is rethrown; the
    ''' half-built page stays in Pages and in pagesList.
    ''' </summary>
    Public Sub Page_New(ByVal MakeCopyOfActive As Boolean, Optional ByVal TemplateFile As String = "", Optional ByVal JustBlank As Boolean = False)
        fMain.IsBuzyUI = True
        fMain.UseWaitCursor = True
        Progress.ProgressStart("", "Creating page...")
        Dim DefName As String

        Dim HasTemplate As Boolean = False

        Dim UserDef As Boolean = False
        Dim backupPageProperties As New PageProperties


        ' Any edit or tool action in progress on the current page is cancelled before the new page
        ' is built.
        If Not IsNothing(SelectedPage) Then

            If Pages.Count > 0 Then
                'Save page a origianl objects
                SelectedPage.DS.CancelEditing()
                SelectedPage.DS.CancelAllActions()
                backupPageProperties = CType(SelectedPage.PageProps.Clone, PageProperties)
            End If

        End If


        ' The page must exist before LockWindowUpdate, which needs the surface's handle. The lock
        ' suspends redrawing of that window until LockWindowUpdate(0) runs on either path below.
        Dim NewPage As Page = Page_CreateBlankPage()
        LockWindowUpdate(NewPage.DS.Handle)
        Try
        NewPage.DS.BeginUpdate()

        ' Template order: an existing TemplateFile first, then page.xml in UserDefDir, then
        ' page.xml in DefDir. Only the last choice sets UserDef, so a user's own default page
        ' keeps its stored printer settings. If no file exists, the page stays empty and
        ' HasTemplate stays False.
        If Not MakeCopyOfActive Then
            If JustBlank = False Then
                DefName = fMain.DefDir & "page.xml"
                'check user default location
                If File.Exists(TemplateFile) Then
                    DefName = TemplateFile
                ElseIf File.Exists(fMain.UserDefDir & "page.xml") Then
                    DefName = fMain.UserDefDir & "page.xml"
                ElseIf File.Exists(fMain.DefDir & "page.xml") Then
                    DefName = fMain.DefDir & "page.xml"
                    UserDef = True
                End If

                If File.Exists(DefName) Then
                    CreatePageFromFile(DefName, NewPage)
                    HasTemplate = True
                End If
            Else
                ' A blank page loads no template but still takes the default printer settings
                ' below.
                UserDef = True
            End If
        Else

            ' Copying serializes the selected page in PageFull mode into an XmlDocument and
            ' rebuilds it through CreatePageFromNode, the same route a template file takes.
            Dim SavePage As New clsFileSave
            Dim SaveDoc As New System.Xml.XmlDocument
            Dim SaveUtility As New GraphicObjects.Utility.ToXMLUtility(SaveDoc)
            Dim root As System.Xml.XmlElement
            root = SavePage.CreateNodeFromPage(SelectedPage, SaveDoc, SaveUtility, CYRINO.GraphicObjects.Enums.XMLSaveModes.PageFull)
            SaveDoc.AppendChild(root)
            CreatePageFromNode(root, NewPage)
            HasTemplate = True
            SaveDoc = Nothing
            SaveUtility = Nothing
        End If

        NewPage.DS.BeginUpdate()

        'synch titleblocks
        For Each g As GraphicObjects.GraphicObject In SelectedPage.DS.Objects
            ' SelectedPage is still the previously selected page here, because
            ' Page_Select(NewPage) runs later. Its first title block copies fields into every
            ' title block on the new page when project syncing is on; Exit For stops after that
            ' first one.
            If TypeOf (g) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                Dim thatTitleblock As TitleBlockGraphic = CType(g, TitleBlockGraphic)
                For Each gn As GraphicObjects.GraphicObject In NewPage.DS.Objects
                    If TypeOf (gn) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                        If fMain.ProjectProps.SyncTitleBlocks Then
                            thatTitleblock.CopyFieldsToTitleBlock(thatTitleblock, CType(gn, TitleBlockGraphic))
                        End If
                    End If
                Next
                Exit For
            End If
        Next

        ' Blank mode strips the loaded objects. Each non-title-block object is removed and the
        ' scan restarts at index 0. It stops when the only object left is a title block, and any
        ' exception, such as an index past the end, ends the pass silently.
        If JustBlank = True Then
            Try
                Dim ii As Integer = NewPage.DS.Objects.Count - 1
                Dim jj As Integer = 0
                Do While ii > 0
                    If TypeOf NewPage.DS.Objects(jj) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                        If NewPage.DS.Objects.Count = 1 Then
                            ii = 0
                        End If
                    Else
                        NewPage.DS.Objects.RemoveAt(jj)
                        jj = -1
                    End If
                    jj += 1
                Loop
            Catch ex As Exception
            End Try
        End If

        ' Defaults apply only when a default printer name is stored and both the default width and
        ' height exceed 4; otherwise the page keeps the values it already has.
        If UserDef Then
            With fMain.Settings.Items
                If Not String.IsNullOrEmpty(.defPrinterName) Then
                    If .defPageWidth > 4 Then
                        If .defPageHeight > 4 Then

                            NewPage.PageProps.PrinterName = .defPrinterName
                            NewPage.PageProps.PaperName = .defPaperName
                            NewPage.PageProps.PageWidth = .defPageWidth
                            NewPage.PageProps.PageHeight = .defPageHeight
                            NewPage.PageProps.MarginTop = .defMarginTop
                            NewPage.PageProps.MarginBottom = .defMarginBottom
                            NewPage.PageProps.MarginRight = .defMarginRight
                            NewPage.PageProps.MarginLeft = .defMarginLeft
                            NewPage.PageProps.PageOrientation = .defPageOrientation
                            NewPage.PageProps.IsCustomPaperSize = .defIsCustomPaperSize
                        End If
                    End If
                End If
            End With
        End If

        ' The page properties are applied to the surface before EndUpdate and ZoomToFit, so the
        ' fit uses the final page size.
        NewPage.PageProps.UpDatePageSize(NewPage.DS)
        NewPage.DS.EndUpdate()
        NewPage.DS.ZoomToFit(True)

        ' Illustrations are refreshed only when content came from a template or a copy; a blank
        ' page has none to refresh.
        If HasTemplate Then
            UpdatePageIllustrations(NewPage)
        End If

        Page_Select(NewPage)
        ' Renumbering after selection fixes every tab label, Tag and "n of N" string, including
        ' gaps left by earlier removals.
        UpdatePageNumbering()
        Progress.ProgressEnd()
        fMain.IsDirty = True
        fMain.IsBuzyUI = False
        ' Redrawing is unlocked before the final zoom and preview, so the thumbnail captures a
        ' painted surface.
        LockWindowUpdate(0)

        'update  zoom
        NewPage.DS.ZoomToFit(True)
        Page_UpdateTabPreview(NewPage, True)
        Threading.Thread.Sleep(100)
        NewPage.DS.ZoomToFit()
        Threading.Thread.Sleep(100)
        NewPage.DS.ZoomToFit()
        fMain.UseWaitCursor = False
        Catch ex As Exception
            ' Resets every UI flag set above before rethrowing, so the form is not left locked or
            ' showing a busy cursor.
            LockWindowUpdate(0)
            Progress.ProgressEnd()
            fMain.IsBuzyUI = False
            fMain.UseWaitCursor = False
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Refuses to remove the last page. A page with objects needs a Yes answer; an empty page is
    ''' removed without asking. Removal takes the tab button whose Tag equals the page index,
    ''' disposes the surface control, drops the list entry, renumbers, and selects the last page. It
    ''' cannot be undone.
    ''' </summary>
    Public Sub Page_Remove()
        Try
            If (Pages.Count = 1) Then
                MessageBox.Show("Cannot remove all pages of a document.", "Remove Page", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                Dim mbresult As MsgBoxResult = MsgBoxResult.Yes
                If SelectedPage.DS.Objects.Count > 0 Then
                    mbresult = MessageBox.Show("Are you sure you want to remove this page?" & vbCrLf & vbCrLf & "Note: This action cannot be undone.", "Remove Page", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If

                If (mbresult = MsgBoxResult.Yes) Then
                    For Each bi As ButtonItem In fMain.pagesList.Items
                        If bi.Tag = SelectedPage.Index Then
                            fMain.pagesList.Items.Remove(bi)
                            Exit For
                        End If
                    Next
                    fMain.pagesList.RecalcLayout()
                    Me.Controls.Remove(SelectedPage.DS)
                    SelectedPage.DS.Dispose()
                    ' Removing a Structure from a List matches by value: all fields are compared,
                    ' and the distinct DS reference makes only this page match.
                    Pages.Remove(SelectedPage)
                    UpdatePageNumbering()
                    ' After removal the last page is selected. Removing page 2 of 3 selects index
                    ' 1, which now holds the former page 3.
                    SelectedPageIndex = Pages.Count - 1
                    Page_Select(SelectedPageIndex)

                End If
            End If

        Catch ex As Exception
            ErrorHandle("Cannot remove the selected page.", ex, "", "", False, True)
        End Try

        ' Marked dirty even when the user declines or only one page exists.
        fMain.IsDirty = True
    End Sub
#End Region
#Region "Page Status"
    Public Sub UpdatePreview()
        Page_UpdateTabPreview(SelectedPage, False)
    End Sub

    ''' <summary>
    ''' Renders the whole surface into a bitmap at its control size and shrinks it to a thumbnail
    ''' bounded by 80% of the pages list width. The result becomes the image of the button at
    ''' page.Index, and the old image is disposed. Nothing happens while the surface is updating,
    ''' and any failure leaves the previous thumbnail in place.
    ''' </summary>
    Public Sub Page_UpdateTabPreview(ByVal page As Page, Optional ByVal InvalidateSize As Boolean = False)
        If page.DS.IsUpdating = False Then

            Try
                ' Assigning a Double to an Integer rounds: a 200-pixel list gives 160.
                Dim tabWidth As Integer = fMain.pagesList.Width * 0.8
                Dim ThisItem As ButtonItem = CType(fMain.pagesList.Items(page.Index), ButtonItem)
                Dim bmp_rect As New Rectangle(0, 0, page.DS.Width, page.DS.Height)
                Dim bm As New Bitmap(bmp_rect.Width, bmp_rect.Height)
                page.DS.DrawToBitmap(bm, bmp_rect)
                Dim piImage As Image = New CYRINO.Imaging.ImagingUtility(bm).CreateThumbNail(tabWidth, tabWidth)
                bm.Dispose()

                Dim oldImage As Image = ThisItem.Image
                ThisItem.Image = piImage
                ' The old image is disposed only when it is a different object, so the new
                ' thumbnail is never disposed while it is shown.
                If oldImage IsNot Nothing AndAlso oldImage IsNot piImage Then oldImage.Dispose()

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Rewrites from list positions each page's Index, its "n of N" page number string, and its
    ''' button's Tag and "Page n" label. Page.Text names set by Page_Rename are not touched.
    ''' pagesList must have at least as many items as Pages.
    ''' </summary>
    Public Sub UpdatePageNumbering()
        Dim NewText As String
        Dim pCount As Integer = Pages.Count
        With fMain.pagesList
            .BeginUpdate()
            For ii As Integer = 0 To pCount - 1
                NewText = "Page " & CStr(ii + 1)
                Dim pg As Page = Pages(ii)
                ' With three pages, the second gets "2 of 3"; UpdateTitleBlockFields copies this
                ' string into a title block's pages field.
                pg.DS.PageNumberString = String.Format("{0} of {1}", ii + 1, pCount)

                pg.Index = ii
                ' Written back because pg is a Structure copy; without this the new Index would be
                ' lost.
                Pages.Item(ii) = pg
                Dim newP2 As ButtonItem = CType(fMain.pagesList.Items(ii), ButtonItem)

                newP2.Tooltip = NewText
                newP2.Tag = ii
                newP2.Text = NewText
                newP2.Visible = True

            Next
            .EndUpdate()
        End With
    End Sub

    ''' <summary>
    ''' Returns the page at SelectedPageIndex, falling back to the first page when the index is
    ''' invalid. With an empty list it returns a default Page whose fields are Nothing.
    ''' </summary>
    Public Property SelectedPage() As Page
        Get
            Try
                Return Pages(SelectedPageIndex)
            Catch ex As Exception
                Try
                    Return Pages(0)
                Catch ex2 As Exception
                    Return New Page
                End Try

            End Try
        End Get
        Set(ByVal value As Page)

            Dim currentPage As Page = Pages(SelectedPageIndex)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs the Activated handler directly, with Nothing arguments, so the startup maximizing
    ''' happens without waiting for a real activation.
    ''' </summary>
    Public Sub Activate_StartUp()
        frmLayout_Activated(Nothing, Nothing)
    End Sub
#End Region
#Region "Form Control"
    ''' <summary>
    ''' Maximizes the page form and pumps pending messages with Application.DoEvents. The first
    ''' activation also clears IsFirst, which stops Page_Select from zooming to fit afterwards.
    ''' </summary>
    Private Sub frmLayout_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated

        fMain.PageForm.WindowState = FormWindowState.Maximized
        Application.DoEvents()

        If IsFirst = True Then

            IsFirst = False

            fMain.PageForm.WindowState = FormWindowState.Maximized

            'Allows to take in account the active Page change
            Application.DoEvents()

        End If

    End Sub

    ''' <summary>
    ''' The page form is maximized at load and again on each activation.
    ''' </summary>
    Private Sub frmLayout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        fMain.PageForm.WindowState = FormWindowState.Maximized

    End Sub
#End Region
#Region "Update Statuses"
    ''' <summary>
    ''' With title block syncing on, the first title block on the selected page copies its fields
    ''' into every title block on all other pages. Each page that receives the fields is repainted
    ''' and its thumbnail refreshed. Pages are skipped by comparing Index with SelectedPageIndex, so
    ''' indices must match list positions.
    ''' </summary>
    Public Sub UpDateTitleBlockStatus()
        Dim indexPage As Integer = SelectedPageIndex
        Dim g As GraphicObjects.GraphicObject = Nothing
        If fMain.ProjectProps.SyncTitleBlocks Then

            For Each g In SelectedPage.DS.Objects
                If TypeOf (g) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                    Dim thatTitleblock As TitleBlockGraphic = CType(g, TitleBlockGraphic)
                    For Each pg As Page In Pages
                        If pg.Index <> SelectedPageIndex Then
                            For Each gn As GraphicObjects.GraphicObject In pg.DS.Objects
                                If TypeOf (gn) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                                    If fMain.ProjectProps.SyncTitleBlocks Then
                                        thatTitleblock.CopyFieldsToTitleBlock(thatTitleblock, CType(gn, TitleBlockGraphic))
                                    End If
                                    pg.DS.Invalidate()
                                    Page_UpdateTabPreview(pg, False)
                                End If
                            Next
                        End If
                    Next
                    ' Only the first title block on the selected page is used as the source.
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Fills fMain's print controls from the selected page's properties and picks matching entries
    ''' in the printer and paper combos. curLoc records the current stage, so the ErrorHandle
    ''' message names where a failure happened. IsPrintSettingsReady becomes True only after fMain
    ''' has refreshed paper and setup state.
    ''' </summary>
    Public Sub UpdatePrinterInfo()

        Dim curLoc As String = "init"

        Try
            IsPrintSettingsReady = False
            Dim PP As PageProperties = SelectedPage.PageProps
            'Set the form ui to equal
            curLoc = "Set ui controls"

            fMain.radLandScape.Checked = PP.PageOrientation = PageProperties.PageOrients.LandScape
            ' Stored sizes are divided by 100 before conversion: a PageWidth of 850 is passed to
            ' GetDistanceFromPixels as 8.5.
            fMain.txtPrintWidth.Text = PP.GetDistanceFromPixels(PP.PageWidth / 100)
            fMain.txtPrintHeight.Text = PP.GetDistanceFromPixels(PP.PageHeight / 100)
            fMain.txtLeft.Text = PP.GetDistanceFromPixels(PP.MarginLeft / 100)
            fMain.txtRight.Text = PP.GetDistanceFromPixels(PP.MarginRight / 100)
            fMain.txtTop.Text = PP.GetDistanceFromPixels(PP.MarginTop / 100)
            fMain.txtBottom.Text = PP.GetDistanceFromPixels(PP.MarginBottom / 100)
            fMain.chkCustomPaper.Checked = PP.IsCustomPaperSize

            Dim PrinterFound As Boolean = False


            ' A new PrintDocument starts with the system default printer's settings, so its
            ' PrinterName gives the default printer; the name is cached in strDefPrinter.
            If strDefPrinter Is Nothing Then strDefPrinter = ""
            If String.IsNullOrEmpty(strDefPrinter) Then
                Dim defpd As New PrintDocument()
                strDefPrinter = defpd.PrinterSettings.PrinterName
                defpd = Nothing
            End If

            curLoc = "Get printer: " & strDefPrinter
            ' First looks for the printer saved with the page; Option Compare Text makes this
            ' match case-insensitive.
            For iCt As Integer = 0 To fMain.cmbPrintersSelect.Items.Count - 1
                If (fMain.cmbPrintersSelect.Items(iCt).ToString = PP.PrinterName) Then
                    fMain.cmbPrintersSelect.SelectedIndex = iCt
                    PrinterFound = True
                    Exit For
                End If
            Next

            'User does not have page selected
            'Give default
            curLoc = "if printer does not exist, get default"
            ' When the saved printer is not listed, the default printer is selected and its name
            ' is written into PP.PrinterName.
            If Not PrinterFound Then
                For iCt As Integer = 0 To fMain.cmbPrintersSelect.Items.Count - 1
                    If LCase(strDefPrinter) = LCase(fMain.cmbPrintersSelect.Items(iCt).ToString) Then
                        PP.PrinterName = strDefPrinter

                        fMain.cmbPrintersSelect.SelectedIndex = iCt
                        Exit For
                    End If
                Next
            End If

            ' Falls back to the first listed printer; with an empty list this throws and is
            ' reported through ErrorHandle.
            If (fMain.cmbPrintersSelect.SelectedIndex = -1) Then
                fMain.cmbPrintersSelect.SelectedIndex = 0
            End If


            curLoc = "Set custom paper size"
            ' No Exit For here, so if several entries match the paper name, the last one wins;
            ' with no match the first entry is selected.
            For iCt As Integer = 0 To fMain.cPaperSizes.Items.Count - 1
                If (fMain.cPaperSizes.Items(iCt).ToString = PP.PaperName) Then
                    fMain.cPaperSizes.SelectedIndex = iCt
                End If
            Next
            If (fMain.cPaperSizes.SelectedIndex = -1) Then
                fMain.cPaperSizes.SelectedIndex = 0
            End If

            PP = Nothing
            curLoc = "UpdatePrinterPaper"
            fMain.UpdatePrinterPaper()
            curLoc = "UpdatePageSetupEnabled"
            fMain.UpdatePageSetupEnabled()
            IsPrintSettingsReady = True

        Catch ex As Exception
            ErrorHandle("Error setting print config. Check your print settings to continue.", ex, "", curLoc, False, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a named command on the selected page. The command is lowercased, and matching is
    ''' case-insensitive anyway. Every listed case returns True. Any other command goes to
    ''' fMain.ToolBars.ExecuteCommand, but only while the surface is editing or has a selected
    ''' object; its result is returned, and False is returned otherwise or when that call throws.
    ''' </summary>
    Public Function ExecuteCommand(ByVal CommandString As String, ByVal State As Boolean, ByVal ref As String) As Boolean
        Dim readCommand As String = LCase(CommandString)
        Select Case readCommand
            ' test1 selects the topmost object, test2 the next one down from the current
            ' selection, and test5 opens an EditorProperties dialog and keeps its editor only when
            ' the dialog returns OK.
            Case "test1"
                Me.SelectedPage.DS.SelectedObject = Me.SelectedPage.DS.Objects.FindFirstObjectFromTop
            Case "test2"
                Me.SelectedPage.DS.SelectedObject = Me.SelectedPage.DS.Objects.FindNextObjectFromTop(Me.SelectedPage.DS.SelectedObject)
            Case "test5"
                If Not IsNothing(Me.SelectedPage.DS.SelectedObject) Then
                    Dim ed As EditorProperties = New EditorProperties(Me.SelectedPage.DS.SelectedObject.Editor)
                    If ed.ShowDialog(fMain) = Windows.Forms.DialogResult.OK Then
                        Me.SelectedPage.DS.SelectedObject.Editor = ed.Editor
                    End If
                    ed.Dispose()
                End If
            Case "arrow"
                SelectedPage.DS.CancelAllActions()

            Case "zoomin" : SelectedPage.DS.ZoomIn()
            Case "zoomout" : SelectedPage.DS.ZoomOut()
            Case "zoomwindow"
                ' The zoom window button is checked here and cleared again by DS_StatusUpdate when
                ' the zoom changes or a tool is cancelled.
                fMain.btnZoomWindow2.Checked = True
                SelectedPage.DS.StartZoomSelection()
            Case "zoomfit" : SelectedPage.DS.ZoomToFit()

            Case "fontreset" : ResetPageFonts()
            Case "objecteditor"
                fMain.ShowDockPanel(frmMain.DockPanels.props)
                fMain.PropertiesCTL.SetObject(SelectedPage.DS)
                ShowEditor(SelectedPage.DS.SelectedObject)

            Case "exporttable"
                fMain.ToolBox.ExecuteExportTableTool()

            ' pageadd loads a template, pagecopy duplicates the selected page, and pageaddblank
            ' starts from a blank page.
            Case "pageadd"
                Page_New(False, "", False)
            Case "pagecopy"
                Page_New(True, "", False)

            Case "pageaddblank"
                Page_New(False, "", True)

            Case "pageclear"
                SelectedPage.DS.ClearAllObjects(True)
            Case "pagerename"
                Page_Rename()
            Case "pageremove"
                Page_Remove()
            ' When the property grid or one of the surface's text boxes has focus, the keystroke
            ' is sent to that control through SendKeys, so text editing keeps working. Otherwise
            ' the selected graphic objects are copied. cut and paste below follow the same rule.
            Case "copy"
                If fMain.PropertiesCTL.isFocused Then
                    SendKeys.Send("^C")
                ElseIf fMain.SelectedPage.DS.TextBox1.Focused Or fMain.SelectedPage.DS.TextBox2.Focused Then
                    SendKeys.Send("^C")
                Else
                    ObjectCopy(False)
                End If
            Case "copy2"
                SelectedPage.DS.CopyAndPlaceObject()
            Case "cut"
                If fMain.PropertiesCTL.isFocused Then
                    SendKeys.Send("^X")
                ElseIf fMain.SelectedPage.DS.TextBox1.Focused Or fMain.SelectedPage.DS.TextBox2.Focused Then
                    SendKeys.Send("^X")
                Else
                    ObjectCopy(True)
                End If
            Case "paste"
                If fMain.PropertiesCTL.isFocused Then
                    SendKeys.Send("^V")
                ElseIf fMain.SelectedPage.DS.TextBox1.Focused Or fMain.SelectedPage.DS.TextBox2.Focused Then
                    SendKeys.Send("^V")
                Else
                    ObjectPaste()
                End If

            ' Tool actions are cancelled before the undo history is applied, then the thumbnail
            ' and dirty flag are updated; redo does the same.
            Case "undo"
                SelectedPage.DS.CancelAllActions()
                SelectedPage.Undo.ApplyUndo()
                Page_UpdateTabPreview(Me.SelectedPage, False)
                fMain.IsDirty = True
            Case "redo"
                SelectedPage.DS.CancelAllActions()
                SelectedPage.Undo.ApplyRedo()
                Page_UpdateTabPreview(Me.SelectedPage, False)
                fMain.IsDirty = True
            Case "sendtofront" : SelectedPage.DS.SelectedSendFront()
            Case "sendtoback" : SelectedPage.DS.SelectedSendBack()

            Case "delete" : SelectedPage.DS.DeleteSelectedObject(True)


            Case "saveobject"
                ObjectSaveAsTemplate(False)
            Case "setdefaultobject"
                ObjectSaveAsTemplate(True)
            Case "savepagetemplate"
                SavePageAsFile(False)
            Case "savepagedeftemplate"
                SavePageAsFile(True)
            Case "snaptoggle"
                With Me.SelectedPage.DS
                    .Surface.SnapToGrid = Not .Surface.SnapToGrid
                    SetSnapUI(.Surface.SnapToGrid)
                End With
            ' Flips Locked on each selected item separately, so a mixed selection ends up mixed
            ' the other way. The multi-selection is then cleared, the previous primary object is
            ' reselected, and both lock buttons show its state. With no primary object, reading
            ' Locked throws and the error box appears.
            Case "itemlock"
                Try

                    With SelectedPage.DS
                        Dim g As CYRINO.GraphicObjects.GraphicObject = .SelectedObject
                        For ii As Integer = 0 To .SelectedItems.Count - 1
                            Dim go As CYRINO.GraphicObjects.GraphicObject = .SelectedItems.Item(ii)

                            go.Locked = Not go.Locked
                        Next
                        .SelectedItems.Clear()

                        .SelectedObject = g
                        .Invalidate()
                        fMain.cLockObject.Checked = .SelectedObject.Locked
                        fMain.bLockItem.Checked = .SelectedObject.Locked
                    End With

                Catch ex As Exception
                    MessageBox.Show("Cannot lock selected page items. " & ex.Message, "Lock", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try


            Case "selectall" : SelectedPage.DS.SelectAll(True)
            ' pagelock does nothing but still returns True, as a recognised command.
            Case "pagelock"
            Case "pageorder"
                MessageBox.Show("To reorder the pages and order that they print, drag and drop the window tabs.", "Hint - Reorder", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' Title blocks, page numbers and printer settings are refreshed first, so the print
            ' stage shows current content; printpdf does the same before opening the modal PDF
            ' dialog.
            Case "print"
                UpDateTitleBlockStatus()
                UpdatePageNumbering()
                UpdatePrinterInfo()
                fMain.ShowPrintStage()

            Case "printsetup"
                fMain.ButtonFile.Expanded = False
                fMain.pageRibbonTab.Select()
                fMain.btnPrintSetup.Expanded = True
            Case "printpdf"
                UpDateTitleBlockStatus()
                UpdatePageNumbering()
                UpdatePrinterInfo()
                Dim frm As New frmPrint(SelectedPage, frmPrint.printTypes.PDF, ref) With {.ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
                frm.ShowDialog(fMain)
                frm.Dispose()
            Case Else
                Dim SendToToolbar As Boolean = False
                ' Only commands arriving while something is being edited or selected are passed on
                ' to the toolbars.
                If SelectedPage.DS.IsEditing = True Or SelectedPage.DS.SelectedObject IsNot Nothing Then

                    Try
                        SendToToolbar = fMain.ToolBars.ExecuteCommand(CommandString, State, ref)
                    Catch ex As Exception
                    End Try
                End If
                Return SendToToolbar

        End Select
        Return True
    End Function

    ''' <summary>
    ''' Turns surface status events into UI changes; nothing is done while fMain or the surface is
    ''' updating. Most types leave early. Right-click, ZoomWindow, EditProjectProps and the final
    ''' selection group fall through to the log entry at the end.
    ''' </summary>
    Private Sub DS_StatusUpdate(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.StatusUpdateEventArgs)
        If fMain.IsUpdating Then Exit Sub

        ' Also ignores events while the selected page has no surface, as with the default Page
        ' that SelectedPage returns when the list is empty.
        If SelectedPage.DS Is Nothing Then Exit Sub

        If SelectedPage.DS.IsUpdating = True Then
            Exit Sub
        End If

        ' The context menu opens at the cursor only if it is not already open.
        If e.Type = StatusUpdateType.MouseRightButtonDown Then
            If Not fMain.bContext.Expanded Then
                fMain.bContext.PopupMenu(Cursor.Position)
            End If
        End If
        If e.Type = StatusUpdateType.ZoomChange Then
            ' Amount is a fraction: 1.5 shows as 150%. Any zoom change also ends zoom-window mode
            ' on the button.
            fMain.UpdateZoomUI(CInt(e.Amount * 100))
            fMain.btnZoomWindow2.Checked = False
            Exit Sub
        End If
        If e.Type = StatusUpdateType.ZoomWindow Then
            ' An Amount of exactly 1 checks the zoom window button; any other value clears it.
            fMain.btnZoomWindow2.Checked = (e.Amount = 1)
        End If

        ' startUpRefreshCount makes only the first StartUpFinished after each StartUpBegin trigger a refresh.
        If e.Type = StatusUpdateType.StartUpBegin Then
            ' The counter is reset so that the next StartUpFinished triggers one refresh.
            startUpRefreshCount = 0
        End If
        If e.Type = StatusUpdateType.StartUpFinished Then
            If startUpRefreshCount = 0 Then
                ' RefreshFromThread marshals itself onto the form's thread when needed, so this
                ' also works when the event comes from another thread.
                RefreshFromThread("")
                startUpRefreshCount += 1
                Exit Sub
            End If
            Exit Sub
        End If

        ' Only the message is shown on Panel2; fMain.IsDirty is not changed by this event type.
        If e.Type = StatusUpdateType.IsDirty Then
            fMain.Panel2(e.Message)
            Exit Sub
        End If

        ' Commit points are ignored here; ObjectCopy creates one directly on the surface when
        ' cutting.
        If e.Type = StatusUpdateType.Undo_CommitPoint Then
            Exit Sub
        End If

        If (e.Type = StatusUpdateType.MessageDetail) Or (e.Type = StatusUpdateType.MessageMain) Then
            fMain.Panel2(e.Message)
            Exit Sub
        End If

        ' The view zooms to fit if it is zoomed below 100%, and the properties ribbon is hidden.
        ' There is no Exit Sub, so this event is also logged.
        If (e.Type = StatusUpdateType.EditProjectProps) Then
            Dim mag As Single = SelectedPage.DS.Zoom
            If mag < 1 Then
                SelectedPage.DS.ZoomToFit()
            End If
            fMain.propsRibbon.Visible = False
            fMain.propsRibbonTab.Visible = False
            fMain.IsDirty = True
        End If

        ' Prepare and save go to the selected page's clsUndo with the event message, not to the
        ' page that raised the event. Saving also refreshes the thumbnail and marks the document
        ' dirty.
        If e.Type = StatusUpdateType.Undo_PrepareUndoPoint Then
            SelectedPage.Undo.PrepareUndoPoint(e.Message)
            Exit Sub
        End If

        If (e.Type = StatusUpdateType.Undo_SaveUndoPoint) Then
            Page_UpdateTabPreview(Me.SelectedPage, False)
            SelectedPage.Undo.SaveUndoPoint(False, e.Message)
            fMain.IsDirty = True
            Exit Sub
        End If

        ' The surface's browse folder is copied to fMain when it is not empty; Page_Select copies
        ' fMain's folder back into each surface.
        If e.Type = StatusUpdateType.FileBrowseDir Then
            If SelectedPage.DS.InitialBrowseDir = "" Then Exit Sub
            fMain.InitialBrowseDir = SelectedPage.DS.InitialBrowseDir
            Exit Sub
        End If

        If e.Type = StatusUpdateType.SelectTemplateTool Then
            fMain.btnZoomWindow2.Checked = False
            fMain.PropertiesCTL.RefreshProperties()
            UpdatePreview()
        ElseIf (e.Type = StatusUpdateType.UpdateThumbPreview) Then
            UpdatePreview()
        ElseIf (e.Type = StatusUpdateType.CancelToolEdit) Then
            fMain.btnZoomWindow2.Checked = False
            fMain.PropertiesCTL.SetObject(Nothing, "")

        ElseIf (e.Type = StatusUpdateType.AddNewItem) Then
            ' A new image object without a picture opens its editor at once. Any result other than
            ' OK removes the object and cancels the placing action.
            If TypeOf e.SelectedObject Is ImageGraphic Then
                Dim img As ImageGraphic = CType(e.SelectedObject, ImageGraphic)
                If img.Image Is Nothing Then
                    If img.ShowEditor = Windows.Forms.DialogResult.OK Then
                    Else
                        SelectedPage.DS.Objects.Remove(img)
                        SelectedPage.DS.CancelAllActions()
                    End If

                End If

            End If
            ' The toolbar is switched to the new object's editor by name.
            fMain.ToolBars.UpdateToolBarStatus(e.SelectedObject.Editor.EditorName, e.SelectedObject, False)
        End If

        fMain.Logging.LogEntry(e.Type.ToString & " - StatusUpdate", e.Message)
    End Sub
    Private startUpRefreshCount As Integer = 0
    Private cnt As Integer = 0
    ''' <summary>
    ''' When called from another thread, BeginInvoke queues this same method on the form's thread
    ''' with the same argument and returns at once. On the form's thread it repaints the selected
    ''' surface immediately and refreshes its thumbnail under a wait cursor.
    ''' </summary>
    Public Sub RefreshFromThread(ByVal why As String)
        If (Me.InvokeRequired) Then
            Me.BeginInvoke(New myDelegate2(AddressOf RefreshFromThread), why)
        Else
            fMain.UseWaitCursor = True
            SelectedPage.DS.InvalidateNow()
            UpdatePreview()
            fMain.UseWaitCursor = False

        End If
    End Sub

    ''' <summary>
    ''' Delegate whose signature matches RefreshFromThread, so BeginInvoke can queue it.
    ''' </summary>
    Public Delegate Sub myDelegate2(ByVal why As String)

    ''' <summary>
    ''' Menus are always enabled and the property control is pointed at the selected page's surface,
    ''' not at the sender. When nothing is selected, the home ribbon tab returns and the status
    ''' texts are cleared. If reading the selection throws, it counts as no selection.
    ''' </summary>
    Private Sub DS_SelectionChanged(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.SelectionChangedEventArgs)
        If fMain.IsUpdating Then Exit Sub

        Dim pg As Page = Me.SelectedPage
        Dim hasSelection As Boolean = False
        Try
            hasSelection = Not IsNothing(pg.DS.SelectedObject)
        Catch ex As Exception

        End Try

        fMain.EnableMenu(True)
        fMain.PropertiesCTL.SetObject(pg.DS)

        If hasSelection = False Then
            fMain.ShowRibbonTab(frmMain.ToolPanels.home)
            fMain.ToolBars.statusMessage = ""
            fMain.Panel1("")
        End If
        pg = Nothing

    End Sub

#End Region
#Region "Update Toolbar Status"
    Public Sub AddScreenLog(ByVal message As String)
        SelectedPage.DS.AddLog(message)
    End Sub

    ''' <summary>
    ''' Creates one graphic object from an item name and places it on the selected page. It returns
    ''' False for an empty name, a missing template file, a bad table size, or a schema or data load
    ''' failure. Unexpected errors are rethrown with the last stage tag in `where`, and the Finally
    ''' block always clears the busy flag.
    ''' </summary>
    Public Function AddObjectFromString(ByVal Item As String, Optional ByVal PreLocateatMouse As Boolean = False, Optional ByVal x As Integer = 0, Optional ByVal y As Integer = 0, Optional ByVal sData As String = "", Optional ByVal extraParameter As String = "") As Boolean
        ' Nothing becomes an empty string, so the later Contains, = and Split calls on sData
        ' cannot fail on a null.
        If sData Is Nothing Then sData = ""
        If String.IsNullOrEmpty(Item) Then
            Return False
        End If
        ' A stage tag advanced as placement proceeds and appended to the rethrown message, for
        ' example "(102)".
        Dim where As String = "100"

        Dim schemaPath As String = ""
        fMain.IsBuzyUI = True
        fMain.Panel1("Creating new item from template...")
        With SelectedPage

            Try

                Dim newFont As New Font("Verdana", 8.0F, FontStyle.Regular, GraphicsUnit.Point)
                Dim loadedFromUserTemplate As Boolean = False

                'now we also need to check if we have a user tempalte file
                Dim newObject As GraphicObjects.GraphicObject = Nothing
                Dim o As New CYRINO.GraphicObjects.Utility.ObjectsFromXML
                Dim alternative As String = Item
                Dim isAlternativeTable As Boolean = False
                If Not String.IsNullOrEmpty(Item) Then

                    'Check for user template from map screen
                    If Item.ToLower = "template" Then
                        ' For "template", sData must be a path to an object XML file; the object
                        ' comes entirely from that file.
                        If File.Exists(sData) Then
                            newObject = o.GetObjectFromXMLFile(.DS, newObject, sData)
                            fMain.Panel1("Place new user template: " & newObject.Name)
                            loadedFromUserTemplate = True
                        Else
                            .DS.EndUpdate()
                            ErrorHandle("Could not load template from file '" & sData & "'. File not found.", Nothing, "", "", False, False)
                            Return False
                        End If

                    Else
                        Try

                            ' The name is normalized before lookup: "Title Block" becomes
                            ' "titleblock". Reading Name makes a Nothing result throw, so unknown
                            ' names land in the Catch block below.
                            newObject = .DS.Objects.CreateObjectFromName(Item.Replace(" ", "").ToLower)
                            Dim testnull As String = newObject.Name
                            alternative = Item
                        Catch ex As Exception
                            ' Unknown names fall back to a table created as "Light Level
                            ' Statistics". alternative keeps the original item text, which later
                            ' becomes the table title and data source.
                            Dim alternative2 As String = "Light Level Statistics"
                            newObject = .DS.Objects.CreateObjectFromName(alternative2.Replace(" ", "").ToLower)
                            isAlternativeTable = True
                        End Try
                        newObject.DesignSurface = .DS
                        ' A default in UserDefDir wins over one in DefDir: for Name "Note",
                        ' UserDefDir & "Note.xml" is tried first. For fallback tables with sData,
                        ' TableDir & sData replaces both.
                        Dim OtherPath As String = fMain.UserDefDir & newObject.Name & ".xml"
                        If Not File.Exists(OtherPath) Then
                            OtherPath = fMain.DefDir & newObject.Name & ".xml"
                        End If
                        If isAlternativeTable AndAlso (Not String.IsNullOrEmpty(sData)) Then
                            OtherPath = fMain.TableDir & sData
                        End If
                        If File.Exists(OtherPath) Then
                            ' If the default file fails to load, the object is kept with its
                            ' factory settings.
                            Try
                                newObject = o.GetObjectFromXMLFile(.DS, newObject, OtherPath)
                                fMain.Panel1("Place new default item: " & alternative)
                                loadedFromUserTemplate = True
                            Catch ex As Exception

                            End Try
                        Else
                            fMain.Panel1("Place new item: " & alternative)
                        End If
                    End If

                    ' Tables normally take their schema from TableDir & Name & ".xml". A fallback
                    ' table gets DataSource alternative & ".xml" and a title with underscores
                    ' turned into spaces: "Room_Summary" becomes "Room Summary". A non-empty sData
                    ' replaces the schema path.
                    schemaPath = fMain.TableDir & newObject.Name & ".xml"
                    If isAlternativeTable Then
                        newObject.DataSource = alternative & ".xml"

                        With CType(newObject, CYRINO.GraphicObjects.TableGraphic)
                            .TitleText = alternative.Replace("_", " ")

                            If Not String.IsNullOrEmpty(sData) Then
                                schemaPath = fMain.TableDir & sData
                                .SchemaFile = schemaPath
                            End If
                        End With
                    End If
                End If
skipSet:

                ' Tables that did not come from a template are loaded again from their schema
                ' file; the result replaces newObject.
                If TypeOf newObject Is CYRINO.GraphicObjects.TableGraphic And Not loadedFromUserTemplate Then
                    With CType(newObject, CYRINO.GraphicObjects.TableGraphic)
                        .SchemaFile = schemaPath
                        'make sure you get the object first.
                        Try

                            newObject = o.GetObjectFromXMLFile(.DesignSurface, newObject, .SchemaFile)

                            If isAlternativeTable Then
                                newObject.DataSource = alternative & ".xml"
                                .TitleText = alternative.Replace("_", " ")
                            End If
                            ' sData "cols,rows" sizes the table: "4,5" adds five rows and three
                            ' extra columns. If a part does not parse, its value stays 3.
                            If sData.Contains(",") Then

                                Dim sz As New Size(3, 3)
                                Try
                                    sz.Width = CInt(sData.Split(",")(0))
                                    sz.Height = CInt(sData.Split(",")(1))
                                Catch ex As Exception

                                End Try

                                ' A size below 1 in either direction cancels the add and returns
                                ' False.
                                If sz.Width < 1 Or sz.Height < 1 Then
                                    Return False
                                End If

                                For ii As Integer = 1 To sz.Height
                                    ' Each new row is a clone of the first row template when there
                                    ' is one, otherwise a plain row with the table's column count.
                                    Dim tr As New TableRow(.Columns.Count, .Rows)
                                    If .RowTemplates.Count > 0 Then
                                        tr = .RowTemplates.Item(0).Clone
                                    End If
                                    .Rows.Add(tr)
                                Next
                                Dim tbWidth As Integer = 0
                                ' Width - 1 columns are appended after the existing ones: a width
                                ' of 4 adds "Column 2" to "Column 4". The table width is then the
                                ' sum of all column widths.
                                For ii As Integer = 2 To sz.Width
                                    .InsertColumn(.Columns.Count, "Column " & ii)

                                Next
                                For ii As Integer = 0 To .Columns.Count - 1
                                    tbWidth += .Columns.Item(ii).ColumnWidth
                                Next

                                .Width = tbWidth
                                .SelectedColumn = Nothing

                            End If

                            .Scale = 1
                            .InvalidateObject()
                            loadedFromUserTemplate = True

                        Catch ex As Exception
                            ' A schema load failure closes the surface update, reports the schema
                            ' path and returns False.
                            SelectedPage.DS.EndUpdate()

                            ErrorHandle("Could not load template: " & newObject.Name & ".", ex, "Could not open template file: '" + .SchemaFile + "'.", "", False, True)
                            Return False
                        End Try
                    End With
                ElseIf TypeOf newObject Is TitleBlockGraphic Then

                    ' A page keeps a single title block. The first existing one hands its fields
                    ' to the new block when syncing is on and is then removed; the loop stops
                    ' right after the removal, so enumeration does not continue over the changed
                    ' collection. Without an existing block, fields come from the project
                    ' properties.
                    Dim tb As TitleBlockGraphic = CType(newObject, TitleBlockGraphic)
                    Dim hasTitleBlock As Boolean = False
                    'Check the selected Pag and remove other title blocks
                    For Each gg As CYRINO.GraphicObjects.GraphicObject In SelectedPage.DS.Objects
                        If TypeOf gg Is TitleBlockGraphic Then
                            Dim existing As TitleBlockGraphic = CType(gg, TitleBlockGraphic)
                            'gather the exist fields
                            'copy them into new object
                            If fMain.ProjectProps.SyncTitleBlocks Then
                                existing.CopyFieldsToTitleBlock(existing, tb)
                            End If
                            SelectedPage.DS.Objects.Remove(existing)

                            hasTitleBlock = True
                            Exit For
                        End If
                    Next
                    If Not hasTitleBlock Then
                        UpdateTitleBlockFields(tb)
                    End If

                ElseIf TypeOf newObject Is IllustrationGraphic Then


                    ' The illustration stays in updating state while its display flags take the
                    ' project defaults and its data is loaded. It is placed interactively through
                    ' the PlaceNew drag type.
                    Dim ill As IllustrationGraphic = CType(newObject, IllustrationGraphic)
                    ill.IsUpdating = True
                    ill.ShowLuminaireLabels = fMain.ProjectProps.DefShowLumLabels
                    ill.ShowLuminaireTemplates = fMain.ProjectProps.DefShowTemplates
                    ill.ShowMasks = fMain.ProjectProps.DefShowMaskOutlines
                    ill.ShowCalcZoneOutlines = fMain.ProjectProps.DefShowCalcOutlines
                    ill.ShowStatOutlines = fMain.ProjectProps.DefShowStatOutlines
                    ill.ShowLumLabelsAtAimPoint = fMain.ProjectProps.DefShowLumLabelsAtAimPoint

                    .DS.DragType = CYRINO.GraphicObjects.Enums.GripTypes.PlaceNew

                    ' A drawing views gallery item passes its IllustrationViews value as sData.
                    If IsNumeric(sData) Then ill.View = CType(CInt(sData), IllustrationGraphic.IllustrationViews)
                    If sData = "" Or sData = "0" Then
                        sData = fMain.ProjectDirectory & fMain.GeometryFile
                    End If

                    ' Geometry is loaded only if the project file exists and the illustration has
                    ' no polygons or polylines yet, as is the case when a template supplied none.
                    ' Calc zones are copied with Clone.
                    ill.DataSource = fMain.GeometryFile
                    Dim ipath As String = fMain.ProjectDirectory & ill.DataSource
                    If File.Exists(ipath) AndAlso ill.DrawData.CollectionPolygon.ItemCount = 0 AndAlso ill.DrawData.CollectionPolyline.ItemCount = 0 Then
                        ill.LoadDataSet(ipath, fMain.ProjectProps.CalcZones)
                    End If
                    If Not IsNothing(fMain.ProjectProps.CalcZones) Then
                        ill.CalcZones = fMain.ProjectProps.CalcZones.Clone()
                    End If

                    ' In the Template view the angles are rounded to whole numbers; CInt rounds
                    ' half to even, so 37.6 becomes 38 and 2.5 becomes 2.
                    If ill.View = IllustrationGraphic.IllustrationViews.Template Then
                        ill.AngleHorizontal = CInt(ill.AngleHorizontal)
                        ill.AngleVertical = CInt(ill.AngleVertical)
                    End If
                    ill.LoadNewLayersFromFile()
                    ill.UpdateFilledSymbols(ill.DrawData)
                    ill.SetViewData(ill.View)
                    ' When loaded from scale, views numbered above 4 get one default view update,
                    ' and the others get two FrontBack updates.
                    If ill.LoadedFromScale Then
                        ill.IsUpdating = False
                        If ill.View > 4 Then
                            ill.UpdateViewSystem()
                        Else
                            ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.FrontBack)
                            ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.FrontBack)
                        End If

                    Else
                        ill.IsUpdating = False
                        ill.UpdateViewSystem()
                    End If


                    ill.UpdateFontSizes(ill.DrawData)
                    ill.isInitialized = True
                    ' The illustration's resources are handed back to fMain, which
                    ' UpdateIllustration later passes to other illustrations.
                    fMain.ProjectResources = ill.ProjectResources
                    ill.DesignSurface.ThrowPaintEvent()
                ElseIf TypeOf newObject Is SnapShotGraphic Then
                    ' sData "a,b" names two files: "plan.png,x/y.png" gives AltDataSource
                    ' "views\plan.png", an image path "views\x-y.png" and text "plan". A non-empty
                    ' extraParameter replaces the text unless the path ends in "geo".
                    Dim s As SnapShotGraphic = CType(newObject, SnapShotGraphic)
                    Dim _altText As String = extraParameter
                    Dim _altPath As String = ""

                    If sData.Contains(",") Then
                        Dim values() As String = sData.Split(",")
                        _altPath = "views\" & values(0)
                        sData = "views\" & values(1).Replace("/", "-").Replace("\", "-")
                        _altText = Path.GetFileNameWithoutExtension(values(0))

                    End If

                    If Not (sData = "") Then
                        If Not sData.EndsWith("geo") Then
                            If extraParameter <> "" Then
                                _altText = extraParameter
                            End If
                        End If
                        ' The stored data path is lowercased and stripped of the project
                        ' directory, so it is saved relative to the project; the image is still
                        ' read from the unmodified sData.
                        Dim _data As String = sData.ToLower.Replace(fMain.ProjectDirectory.ToLower, "")
                        s.AltDataSource = _altPath
                        s.DataSource = _data

                        s.Text = _altText
                        s.ImageRef = _data
                        s.ImageIsReadonly = True

                        s.SetImageFromFile(sData, False)
                    End If

                ElseIf TypeOf newObject Is ImageGraphic Then
                    ' Image objects from a template keep their own picture. Otherwise an existing
                    ' file in sData sets the picture, a text equal to the file name without
                    ' extension, and a lowercased project-relative data source.
                    If Not loadedFromUserTemplate Then
                        Dim s As ImageGraphic = CType(newObject, ImageGraphic)
                        If Not (sData = "") AndAlso (File.Exists(sData)) Then
                            s.SetImageFromFile(sData, False)
                            s.Text = Path.GetFileNameWithoutExtension(sData)
                            Dim _data As String = sData.ToLower.Replace(fMain.ProjectDirectory.ToLower, "")
                            s.DataSource = _data
                        End If
                    End If
                ElseIf TypeOf newObject Is NoteGraphic Then
                    Try
                        Dim s As NoteGraphic = CType(newObject, NoteGraphic)
                        ' sData becomes the note text only when it is not an existing file path.
                        If Not (sData = "") And (Not File.Exists(sData)) Then

                            s.Text = sData
                        End If

                    Catch ex As Exception

                    End Try
                ElseIf TypeOf newObject Is BaseContainer Then

                    ' A new container gets its own object collection on the surface and starts
                    ' with one note placed at offset (5,5) inside it.
                    Dim newcon As BaseContainer = CType(newObject, BaseContainer)
                    Dim lbl As NoteGraphic = New NoteGraphic
                    newcon.ObjectCollection = New GraphicObjectCollection(.DS, newcon)
                    lbl.ContainerObject = newcon
                    lbl.DesignSurface = .DS
                    lbl.SetPositionInContainer(New Point(5, 5))
                    newcon.ObjectCollection.Add(lbl)
                End If

                ' Any object with a data source loads its data set with a False argument. A False
                ' result or an exception reports the data file path, and Exit Function then
                ' returns False without adding the object.
                If newObject.DataSource <> "" Then
                    If (newObject.DataSource = "") Then
                        newObject.DataSource = newObject.Name & ".xml"
                    End If
                    loadedFromUserTemplate = True
                    Dim trueLoad As Boolean = True
                    If loadedFromUserTemplate Then
                        trueLoad = False
                    End If
                    Try
                        If Not newObject.LoadDataSet(trueLoad) Then
                            .DS.EndUpdate()
                            ErrorHandle("Could not load data for " & newObject.Name & ".", Nothing, "Could not open data file: '" & fMain.ProjectDirectory & newObject.DataSource & "'.", "", False, True)
                            Exit Function
                        End If
                    Catch ex As Exception
                        ErrorHandle("Could not load data for " & newObject.Name & ".", ex, "Could not open data set: '" & fMain.ProjectDirectory & newObject.DataSource & "'.", "", False, True)
                        Exit Function
                    End Try

                End If

                ' A new Id replaces any Id carried in from template XML, so the object does not
                ' share an Id with an existing object.
                newObject.Id = newObject.CreateNewId()

                'Drop into canvas

                If PreLocateatMouse Then
                    ' With coordinates, the object is positioned at x,y, added and selected at
                    ' once. Otherwise InjectNewItem hands it to the surface, and title blocks then
                    ' have NewItemAdded reset to False.
                    where = "101"
                    newObject.X = x
                    newObject.Y = y

                    .DS.Objects.Add(newObject)

                    where = "101a"
                    .DS.SelectedObject = newObject
                    Me.Cursor = Cursors.Default
                Else

                    where = "102"

                    .DS.InjectNewItem(newObject)
                    If TypeOf newObject Is TitleBlockGraphic Then
                        .DS.NewItemAdded = False
                    End If
                End If
                where = "103"
                Me.Cursor = System.Windows.Forms.Cursors.Default
                ' Updating ends and a repaint is requested before the property control shows the
                ' new object.
                .DS.EndUpdate()
                .DS.Invalidate()

                where = "105"

                fMain.PropertiesCTL.SetObject(newObject, newObject.Name)
                fMain.IsBuzyUI = False
            Catch ex As Exception
                ' Wraps the error with the last stage tag reached.
                Throw New Exception("Add Object Error. " & ex.Message & "(" & where & ")")
            Finally
                fMain.IsBuzyUI = False
            End Try
        End With
        Return True
    End Function

    ''' <summary>
    ''' Copies project title, description, designer, drawing number, file name and date into the
    ''' title block's named fields. An empty project date is first set to today's short date. The
    ''' pages field comes from the selected page's number string, whatever page holds the title
    ''' block.
    ''' </summary>
    Public Sub UpdateTitleBlockFields(ByVal titleBlockGraphic As TitleBlockGraphic)

        Dim fileProps As ProjectProperties = fMain.ProjectProps

        If String.IsNullOrEmpty(fileProps.Date) Then
            fileProps.Date = Now.ToShortDateString

        End If
        titleBlockGraphic.SetFieldValue("title", fileProps.Title)
        titleBlockGraphic.SetFieldValue("description", fileProps.Description)
        titleBlockGraphic.SetFieldValue("designer", fileProps.Designer)
        titleBlockGraphic.SetFieldValue("drawingnumber", fileProps.DrawingNumber)
        titleBlockGraphic.SetFieldValue("filename", fileProps.FileName)
        titleBlockGraphic.SetFieldValue("date", fileProps.Date)
        titleBlockGraphic.SetFieldValue("pages", SelectedPage.DS.PageNumberString)
        fileProps = Nothing

    End Sub

    ''' <summary>
    ''' First counts the illustrations on the page, then refreshes each one, reporting progress as
    ''' "Page 2 - Updating illustrations 1 of 3...". A yellow warning is shown whenever an
    ''' illustration reports layer changes. Returning Nothing from a Boolean function yields False.
    ''' </summary>
    Public Function UpdatePageIllustrations(ByVal page As Page) As Boolean
        Dim ds As DesignSurface.DesignSurface = page.DS
        Dim total As Integer = 0
        Dim currIllCount As Integer = 0
        For ii As Integer = 0 To ds.Objects.Count - 1
            If TypeOf (ds.Objects.Item(ii)) Is CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic Then total += 1
        Next
        If total > 0 Then
            For ii As Integer = 0 To ds.Objects.Count - 1
                If TypeOf (ds.Objects.Item(ii)) Is CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic Then
                    Dim ill As IllustrationGraphic = CType(ds.Objects.Item(ii), IllustrationGraphic)
                    ' + binds tighter than &, so Index + 1 is computed before joining: Index 1
                    ' prints "Page 2".
                    Progress.ProgressUpdate("Page " & page.Index + 1 & " - Updating illustrations " & currIllCount + 1 & " of " & total & "...")

                    ill.ShowLumLabelsAtAimPoint = fMain.ProjectProps.DefShowLumLabelsAtAimPoint
                    Me.UpdateIllustration(ill)
                    ds.Invalidate()
                    currIllCount += 1
                    If ill.HasLayerChanges() Then fMain.ShowWarningBarYellow("<b>Warning:</b> Layers have been added or removed. Check illustrations for desired layers.", False, "")
                End If
            Next
        End If
        ds = Nothing
        Return Nothing
    End Function

    ''' <summary>
    ''' Reapplies current project geometry, calc zones, layers and resources to an existing
    ''' illustration. Template view angles are saved before loading and restored rounded, so
    ''' reloading does not reset them. IsUpdating is cleared before UpdateViewSystem, and every view
    ''' update here passes the extra True flag.
    ''' </summary>
    Public Sub UpdateIllustration(ByVal ill As IllustrationGraphic)

        Dim savedHO As Single = ill.AngleHorizontal
        Dim savedVE As Single = ill.AngleVertical
        ill.IsUpdating = True
        ill.ProjectResources = fMain.ProjectResources
        ill.DataSource = fMain.GeometryFile
        Dim ipath As String = fMain.ProjectDirectory & ill.DataSource
        If File.Exists(ipath) AndAlso ill.DrawData.CollectionPolygon.ItemCount = 0 AndAlso ill.DrawData.CollectionPolyline.ItemCount = 0 Then
            ill.LoadDataSet(ipath, fMain.ProjectProps.CalcZones)
        End If
        If Not IsNothing(fMain.ProjectProps.CalcZones) Then
            ill.CalcZones = fMain.ProjectProps.CalcZones.Clone()
        End If
        If ill.View = IllustrationGraphic.IllustrationViews.Template Then
            ill.AngleHorizontal = CInt(savedHO)
            ill.AngleVertical = CInt(savedVE)
        End If
        ill.LoadNewLayersFromFile()
        ill.UpdateFilledSymbols(ill.DrawData)
        ill.SetViewData(ill.View)
        If ill.LoadedFromScale Then
            ill.IsUpdating = False
            If ill.View > 4 Then
                ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.Normal, True)
            Else
                ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.FrontBack, True)
                ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.FrontBack, True)
            End If

        Else
            ill.IsUpdating = False
            ill.UpdateViewSystem(True, IllustrationGraphic.ScaleModes.Normal, True)
        End If

        ill.UpdateFontSizes(ill.DrawData, True)
        ill.isInitialized = True
        fMain.ProjectResources = ill.ProjectResources
        ill.DesignSurface.ThrowPaintEvent()
    End Sub

    ''' <summary>
    ''' Both paste buttons are enabled exactly when ObjectCopy has stored XML.
    ''' </summary>
    Public Sub UpdatePasteMenu()
        Dim canpaste As Boolean = (Not String.IsNullOrEmpty(_ClipBoardText))
        fMain.bPaste2.Enabled = canpaste
        fMain.bPaste3.Enabled = canpaste
    End Sub

    ''' <summary>
    ''' Reloads the data of every table on the page that has a data source, repainting as it goes
    ''' and reporting progress with the form's Text. Tables without a data source are left alone.
    ''' Returns Nothing, which is False.
    ''' </summary>
    Public Function UpdateDatasets(page As Page) As Boolean
        With page.DS
            For ii As Integer = 0 To .Objects.Count - 1
                If TypeOf .Objects.Item(ii) Is GraphicObjects.TableGraphic Then
                    With CType(.Objects.Item(ii), GraphicObjects.TableGraphic)
                        If .DataSource = "" Then
                        Else
                            Progress.ProgressUpdate(Me.Text & " - Updating " & .Name & "...")
                            .LoadDataSet(False)
                            .InvalidateObject()
                            page.DS.Invalidate()
                        End If
                    End With
                End If
            Next
        End With
        Return Nothing
    End Function
#End Region
#Region "Object, Page Templates"
    ''' <summary>
    ''' Saves the selected objects as an XML template. A single title block goes to
    ''' UserTitleBlocksDir and a single note to UserNotesDir; anything else goes to UserObjectsDir,
    ''' named after the object or, for three objects, "User Template_(3) Objects". As a default, no
    ''' dialog is shown and the file is written to UserDefDir under the first object's name, where
    ''' AddObjectFromString looks for defaults. The toolbox is reloaded afterwards.
    ''' </summary>
    Public Sub ObjectSaveAsTemplate(ByVal isDefault As Boolean)
        Dim objects As GraphicObjects.SelectedObjsCollection = SelectedPage.DS.SelectedItems
        If Not IsNothing(objects) And objects.Count <> 0 Then
            Try

                Dim templateTypeName As String = "User Template"
                Dim path As String = fMain.UserObjectsDir
                Dim titlen As String

                If objects.Count = 1 Then
                    titlen = objects.Item(0).Name
                    If TypeOf (objects.Item(0)) Is CYRINO.VisualObjects.GraphicObjects.TitleBlockGraphic Then
                        titlen = "Title Block"
                        path = fMain.UserTitleBlocksDir
                        templateTypeName = "Titleblock"
                    ElseIf TypeOf (objects.Item(0)) Is NoteGraphic Then
                        titlen = "Note"
                        path = fMain.UserNotesDir
                        templateTypeName = "Note"
                    End If
                Else
                    titlen = "User Template_(" & objects.Count & ") Objects"
                End If

                ' The target folder is created before the dialog, so it exists even if the user
                ' cancels.
                If Not Directory.Exists(path) Then
                    Directory.CreateDirectory(path)
                End If
                Dim allowSave As Boolean = isDefault
                If Not allowSave Then
                    Dim frm As New frmTemplateSave
                    frm.TemplateTypeName = templateTypeName
                    frm.TemplateDirectory = path
                    frm.TemplateName = titlen

                    ' The dialog may change the name; only an OK result allows saving.
                    allowSave = frm.ShowDialog() = Windows.Forms.DialogResult.OK
                    titlen = frm.TemplateName

                    frm.Dispose()
                End If
                If isDefault Then
                    titlen = objects.Item(0).Name
                    path = fMain.UserDefDir
                End If
                If allowSave Then
                    titlen = path & titlen & ".xml"
                    Dim SaveUtility As New GraphicObjects.Utility.ToXMLUtility
                    Progress.StartProcess("Saving...", 0, Progress.RenderIcons.Save)
                    Dim SaveDoc As New System.Xml.XmlDocument
                    ' The selection is serialized in PageOnly mode, parsed, and written back out
                    ' indented.
                    SaveDoc.LoadXml(SaveUtility.XMLStringFromObject(objects, Me.SelectedPage.DS, CYRINO.GraphicObjects.Enums.XMLSaveModes.PageOnly))
                    Progress.EndProgress()

                    SaveUtility = Nothing

                    Dim xmlWriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(titlen, Nothing)
                    xmlWriter.Formatting = System.Xml.Formatting.Indented
                    SaveDoc.Save(xmlWriter)
                    xmlWriter.Close()
                    xmlWriter = Nothing
                    fMain.ToolBox.ReInitailizeToolBox()
                    Progress.EndProgress()

                End If

            Catch ex As Exception
                ErrorHandle("Error saving User Template.", ex, "", "", False, True)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' After a Yes answer, writes the selected object in PageFull mode to TableDir &amp; Name &amp;
    ''' ".xml"; AddObjectFromString reads that path as a table's default schema. Write errors go to
    ''' ErrorHandle.
    ''' </summary>
    Public Sub ObjectSaveAsFactory()
        Dim Item As CYRINO.GraphicObjects.GraphicObject = SelectedPage.DS.SelectedObject
        If Not IsNothing(Item) Then

            Dim yesno As DialogResult = MessageBox.Show("Are you sure you want to save this object as the factory default?", "Defaults", MessageBoxButtons.YesNo)

            If (yesno = System.Windows.Forms.DialogResult.No) Then
                Exit Sub
            End If
            Dim SaveUtility As New CYRINO.GraphicObjects.Utility.ToXMLUtility
            Progress.StartProcess("Clipboard Copy", 0, Progress.RenderIcons.Copy)
            Dim SaveDoc As New System.Xml.XmlDocument
            SaveDoc.LoadXml(SaveUtility.XMLStringFromObject(Item, CYRINO.GraphicObjects.Enums.XMLSaveModes.PageFull))
            Progress.EndProgress()
            SaveUtility = Nothing

            Try

                Dim xmlWriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(fMain.TableDir & Item.Name & ".xml", Nothing)
                xmlWriter.Formatting = System.Xml.Formatting.Indented
                SaveDoc.Save(xmlWriter)
                xmlWriter.Close()
                SaveDoc = Nothing
                xmlWriter = Nothing
            Catch ex As Exception
                ErrorHandle("Error saving User Template.", ex, "", "", False, True)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Clears the selection and rebuilds objects from _ClipBoardText on the selected surface.
    ''' Pasted illustrations reload their geometry from the project directory and reapply their
    ''' view. Errors are reported, and the progress display and cursor are reset either way.
    ''' </summary>
    Public Sub ObjectPaste()
        Progress.StartProcess("Paste...", 0, Progress.RenderIcons.Paste)
        Try
            Dim pg As Page = SelectedPage
            pg.DS.SelectedItems.ClearSelections(True)
            If Not String.IsNullOrEmpty(_ClipBoardText) Then
                Dim f As New GraphicObjects.Utility.ObjectsFromXML
                Dim gs As GraphicObjects.GraphicObject() = f.ObjectsFromXMLString(pg.DS, True, _ClipBoardText)
                For Each g As GraphicObjects.GraphicObject In gs
                    If TypeOf (g) Is IllustrationGraphic Then
                        Dim ill As IllustrationGraphic = CType(g, IllustrationGraphic)
                        ill.LoadDataSet(fMain.ProjectDirectory & ill.DataSource, fMain.ProjectProps.CalcZones)
                        ill.SetViewData(ill.View)
                        pg.DS.Invalidate()
                    End If
                Next
            End If
            pg = Nothing
        Catch ex As Exception
            ErrorHandle("Cannot paste data.", ex, "", "", False, True)
        End Try
        Progress.EndProgress()
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Serializes the selected items in Clipboard mode and keeps the text only if it is longer than
    ''' 20 characters. The system clipboard gets an image of the whole surface when there is no
    ''' primary object, and that object's own clipboard data otherwise. A cut records an undo commit
    ''' point such as "Cut 3 Item(s)" and then disposes each selected item. Any exception shows
    ''' "Select objects to copy."
    ''' </summary>
    Public Sub ObjectCopy(ByVal Cut As Boolean)
        Try
            Dim s As String
            Dim pg As Page = SelectedPage
            If (pg.DS.SelectedItems.Count > 0) Then
                Dim SaveUtility As New GraphicObjects.Utility.ToXMLUtility
                Progress.StartProcess("Clipboard Copy...", 0, Progress.RenderIcons.Copy)
                s = SaveUtility.XMLStringFromObject(pg.DS.SelectedItems, pg.DS, CYRINO.GraphicObjects.Enums.XMLSaveModes.Clipboard)
                Progress.EndProgress()
                If s.Length > 20 Then
                    _ClipBoardText = s
                    If pg.DS.SelectedObject Is Nothing Then
                        Dim d As New DataObject
                        ' With autoConvert True the bitmap can be read in compatible formats, and
                        ' SetDataObject with True keeps it on the clipboard after the application
                        ' exits.
                        d.SetData(DataFormats.Bitmap, True, pg.DS.SaveAsUtility.ToImage(pg.DS))
                        Clipboard.SetDataObject(d, True)
                    Else
                        pg.DS.SelectedObject.ToClipBoard()
                    End If
                End If
                If (Cut) Then
                    pg.DS.Undo_CommitPoint("Cut " & pg.DS.SelectedItems.Count & " Item(s)")
                    For ii As Integer = 0 To pg.DS.SelectedItems.Count - 1
                        pg.DS.SelectedItems.Item(ii).Dispose()
                    Next
                    pg.DS.CancelAllActions()
                End If
                UpdatePasteMenu()
            End If
            pg = Nothing
        Catch ex As Exception
            MessageBox.Show("Select objects to copy.", "Copy")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' As default, writes the selected page to UserDefDir page.xml, which Page_New picks as the
    ''' user default page, after a Yes answer. Otherwise the proposed name joins the page text with
    ''' its size over 100: 850 by 1100 gives "Page 1 (8.5 X 11)". The dialog's name goes into
    ''' UserPagesDir. The page is saved in PageOnly mode and the toolbox is reloaded.
    ''' </summary>
    Public Function SavePageAsFile(ByVal IsDefault As Boolean) As Boolean
        Dim pageFileName As String = ""
        If IsDefault Then
            pageFileName = fMain.UserDefDir & "page.xml"
            If MessageBox.Show("Are you sure you want to save " & SelectedPage.Text & " as your default page?", "Default Page", MessageBoxButtons.YesNo) = System.Windows.Forms.DialogResult.No Then
                Exit Function
            End If

        Else
            With SelectedPage
                Dim pgname As String = .Text
                If String.IsNullOrEmpty(pgname) Then
                    pgname = "Page 1"
                End If
                pageFileName = pgname & " (" & (.PageProps.PageWidth / 100) & " X " & (.PageProps.PageHeight / 100) & ")"
            End With
            Dim frm As New frmTemplateSave
            frm.TemplateTypeName = "Page"
            frm.TemplateDirectory = fMain.UserPagesDir
            frm.TemplateName = pageFileName
            If frm.ShowDialog <> System.Windows.Forms.DialogResult.OK Then
                frm.Dispose()
                Exit Function
            End If
            pageFileName = fMain.UserPagesDir & frm.TemplateName & ".xml"
            frm.Dispose()
        End If

        If pageFileName <> "" Then

            Progress.StartProcess("Create template...", 2, Progress.RenderIcons.Export)
            Dim SaveDoc As New System.Xml.XmlDocument
            Dim SaveUtility As New GraphicObjects.Utility.ToXMLUtility(SaveDoc)
            Dim SavePage As New clsFileSave
            Dim root As System.Xml.XmlElement
            root = SavePage.CreateNodeFromPage(SelectedPage, SaveDoc, SaveUtility, CYRINO.GraphicObjects.Enums.XMLSaveModes.PageOnly)
            SaveDoc.AppendChild(root)
            SaveUtility = Nothing
            Try
                Dim xmlWriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(pageFileName, Nothing)
                xmlWriter.Formatting = System.Xml.Formatting.Indented
                SaveDoc.Save(xmlWriter)
                xmlWriter.Close()
                SaveDoc = Nothing
                xmlWriter = Nothing
                fMain.ToolBox.ReInitailizeToolBox()
            Catch ex As Exception
                ErrorHandle("Error saving page as a template.", ex, "File: " & pageFileName, "", False, True)
            End Try
            Progress.EndProgress()

        End If
    End Function

    ''' <summary>
    ''' Loads the XML file and passes its /page element to CreatePageFromNode. Load errors
    ''' propagate; Page_New's handler restores the UI and rethrows them.
    ''' </summary>
    Public Function CreatePageFromFile(ByVal Filename As String, ByVal blankPage As Page) As Boolean
        Dim d As New Xml.XmlDocument
        d.Load(Filename)
        Dim basenode As System.Xml.XmlNode = d.SelectSingleNode("/page")
        CreatePageFromNode(basenode, blankPage)
        basenode = Nothing
    End Function

    ''' <summary>
    ''' Reads the page through clsFileOpen with a reader set to the project and application
    ''' directories. If that succeeds, every title block is refilled from the project properties,
    ''' and every table reloads its data and resets its height. The return value is never set, so
    ''' callers get False.
    ''' </summary>
    Public Function CreatePageFromNode(ByVal rt As System.Xml.XmlNode, ByVal blankPage As Page) As Boolean
        Dim f As New CYRINO.GraphicObjects.Utility.FromXMLUtility
        f.WorkingDirectory = fMain.ProjectDirectory
        f.ApplicationDirectory = fMain.ApplicationPath

        Dim openPage As New clsFileOpen
        If openPage.CreatePageFromXML(blankPage, rt, f) Then
            For Each g As CYRINO.GraphicObjects.GraphicObject In blankPage.DS.Objects
                If TypeOf (g) Is TitleBlockGraphic Then
                    UpdateTitleBlockFields(CType(g, TitleBlockGraphic))
                ElseIf TypeOf (g) Is TableGraphic Then
                    Dim t As TableGraphic = CType(g, TableGraphic)
                    t.LoadDataSet(False)
                    t.ResetHeight()
                End If
            Next

        End If
    End Function
#End Region
#Region "Edit Object."
    ''' <summary>
    ''' The editor opens for the selected page's current object, whichever surface raised the
    ''' request.
    ''' </summary>
    Private Sub DS_RequestEditor(ByVal sender As Object, ByVal e As Object)
        If fMain.IsUpdating Then Exit Sub
        ShowEditor(SelectedPage.DS.SelectedObject)
    End Sub

    ''' <summary>
    ''' Any exception, including a Nothing object, is swallowed; with no Return the result is always
    ''' False.
    ''' </summary>
    Public Function ShowEditor(ByVal ThisObject As CYRINO.GraphicObjects.GraphicObject) As Boolean
        Try
            ThisObject.ShowEditor()

        Catch ex As Exception

        End Try
    End Function
#End Region
#Region "Object Undo Redo"
    ''' <summary>
    ''' Mirrors the selected page's undo history, not the sender's, onto the undo and redo buttons.
    ''' On Error Resume Next lets a failing line skip to the next one. The leading "&amp;" marks the
    ''' first letter as the menu access key.
    ''' </summary>
    Private Sub MyUndo_UndoStateChanged(ByVal sender As Object, ByVal e As Object)
        If fMain.IsUpdating Then Exit Sub
        On Error Resume Next
        With Me.SelectedPage.Undo
            fMain.bUndo.Enabled = .CanUndo
            fMain.bRedo.Enabled = .CanRedo
            fMain.bUndo.Text = "&" & .UndoText
            fMain.bRedo.Text = "&" & .RedoText
            fMain.bUndo.Tooltip = .UndoText
            fMain.bRedo.Tooltip = .RedoText
        End With
    End Sub
#End Region
#Region "Update Toolbar Status"
    Private Sub DS_StatusTextChanged(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.StatusTextEventArgs)
        If fMain.IsUpdating Then Exit Sub
        ' An empty status text restores the toolbar's stored message instead of blanking the
        ' panel.
        If e.Text = "" Then
            fMain.Panel1(fMain.ToolBars.statusMessage)
        Else
            fMain.Logging.LogEntry("Status", e.Text)
            fMain.Panel1(e.Text)
        End If
    End Sub

    Private Sub DS_StatusTextChanged2(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.StatusTextEventArgs)
        If fMain.IsUpdating Then Exit Sub
        fMain.Panel2(e.Text)
    End Sub

    ''' <summary>
    ''' Maps editor status events to the status panel and toolbars. New, completed and selected
    ''' items switch the toolbar to their editor's name, or to the lowercased object name when there
    ''' is no editor. Completion also refreshes the thumbnail and marks the document dirty. Unlisted
    ''' types disable the text bar and clear the panel, and every event is logged.
    ''' </summary>
    Private Sub DS_ObjectEditorChanged(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.ObjectEditorChanged)
        If fMain.IsUpdating Then Exit Sub
        If e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.Cancel_Tool_Edit Then
            fMain.Panel1(e.Message)
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.UserCancel Then
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.New_Item_Created Then
            Try
                fMain.ToolBars.UpdateToolBarStatus(e.SelectedObject.Editor.EditorName, e.SelectedObject, False)
            Catch ex As Exception

            End Try

            fMain.Panel1(e.Message)
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.UserComplete Then
            fMain.ToolBars.UpdateToolBarStatus(e.SelectedObject.Editor.EditorName, e.SelectedObject, False)
            Page_UpdateTabPreview(Me.SelectedPage, False)
            fMain.Panel1(e.Message)
            fMain.IsDirty = True
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.UserHover Then
            fMain.Panel1(e.Message)
            ' Hovering shows the resource image on the panel only when ImageIndex is 1.
            If e.ImageIndex = 1 Then
                fMain.sPanel1.Image = My.Resources.Image
            Else
                fMain.sPanel1.Image = Nothing
            End If
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.Selected Then
            If Not e.SelectedObject.Editor Is Nothing Then
                fMain.ToolBars.UpdateToolBarStatus(e.SelectedObject.Editor.EditorName, e.SelectedObject, False)
            Else
                fMain.ToolBars.UpdateToolBarStatus(e.SelectedObject.Name.ToLower, e.SelectedObject, False)
            End If
        ElseIf e.Type = DesignSurface.ObjectEditorChanged.StatusTypes.TextMessage Then
            fMain.ShowToastNote(e.Message)
        Else
            fMain.ToolBars.DisableTextBar()
            fMain.Panel1("")

        End If
        fMain.Logging.LogEntry(e.Type.ToString & " - ObjEditChnged", e.Message)
    End Sub
#End Region
#Region "Snap"
    ''' <summary>
    ''' The toggle button is never left checked; on and off are shown by swapping its image, and the
    ''' hover image always shows the checked state. The snap value combo and the snap-selection
    ''' button are enabled only while snapping is on.
    ''' </summary>
    Public Sub SetSnapUI(ByVal snapToGrid As Boolean)
        With fMain
            .btnSnapToggle.Checked = False
            .cmbSnap.Enabled = snapToGrid
            .btnSnapSelection.Enabled = snapToGrid

            .btnSnapToggle.HoverImage = My.Resources.Snap_24_Checked
            If snapToGrid Then
                .btnSnapToggle.Image = My.Resources.Snap_24_Checked
            Else
                .btnSnapToggle.Image = My.Resources.Snap_24
            End If
        End With
    End Sub
#End Region
#Region "Reset Fonts"
    ''' <summary>
    ''' Needs a table to be selected and a Yes answer. The new base size is the table's text font
    ''' size times its scale, rounded to one decimal: 8 pt at scale 1.25 gives 10.0. Each object on
    ''' the page, and each direct child of a container, then takes the table's scale or the new size
    ''' through ResetPageFont.
    ''' </summary>
    Private Sub ResetPageFonts()
        If SelectedPage.DS.SelectedObject Is Nothing OrElse Not TypeOf SelectedPage.DS.SelectedObject Is TableGraphic Then
            MsgBox("First select a schedule or table to set page fonts.", MsgBoxStyle.Information, "Page Fonts")
            Exit Sub
        End If
        Dim tbl As TableGraphic = CType(SelectedPage.DS.SelectedObject, TableGraphic)
        If MessageBox.Show("Would you like to make all fonts the same as this " & tbl.Name & "?", "Page Fonts", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.No Then Exit Sub
        Dim font1 As Font = tbl.TitleFont
        Dim font2 As Font = tbl.ColumnFont
        Dim fontT As Font = tbl.TextFont
        Dim oldscale As Single = CSng(tbl.Scale)
        Dim newSize As Single = CSng(Math.Round(fontT.Size * tbl.Scale, 1))
        Dim newFontBase As Font = New Font(fontT.FontFamily, newSize, fontT.Style)
        For Each gr As GraphicObjects.GraphicObject In SelectedPage.DS.Objects
            ResetPageFont(gr, oldscale, newFontBase)
            If TypeOf gr Is GraphicObjects.BaseContainer Then
                Dim container As GraphicObjects.BaseContainer = CType(gr, GraphicObjects.BaseContainer)
                For Each go As GraphicObjects.GraphicObject In container.ObjectCollection
                    ResetPageFont(go, oldscale, newFontBase)
                Next
            End If
        Next
        SelectedPage.DS.Invalidate()
        SelectedPage.DS.Invalidate()
        SelectedPage.DS.Invalidate()
    End Sub

    ''' <summary>
    ''' The first matching type wins. Tables take the scale; labels and images keep their font
    ''' family and style but take the new size. Any other object type is left unchanged and is not
    ''' invalidated.
    ''' </summary>
    Private Sub ResetPageFont(ByVal g As GraphicObjects.GraphicObject, ByVal scale As Single, ByVal newFont As Font)
        Dim invalidate As Boolean = False
        If TypeOf g Is GraphicObjects.TableGraphic Then
            CType(g, GraphicObjects.TableGraphic).Scale = scale
            invalidate = True
        ElseIf TypeOf g Is GraphicObjects.BaseLabel Then
            Dim lbl As GraphicObjects.BaseLabel = CType(g, GraphicObjects.BaseLabel)
            lbl.TextFont = New Font(lbl.TextFont.FontFamily, newFont.Size, lbl.TextFont.Style)
            invalidate = True
        ElseIf TypeOf g Is GraphicObjects.ImageGraphic Then
            Dim img As GraphicObjects.ImageGraphic = CType(g, GraphicObjects.ImageGraphic)
            img.TextFont = New Font(img.TextFont.FontFamily, newFont.Size, img.TextFont.Style)
            invalidate = True
        End If
        If invalidate Then g.InvalidateObject()

    End Sub
#End Region

    Private Sub frmLayout_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd

    End Sub

    Private Sub frmLayout_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged

    End Sub
    ''' <summary>
    ''' Runs once per start: refreshes the thumbnail and then stops the timer.
    ''' </summary>
    Private Sub tmrZoom_Tick(sender As Object, e As EventArgs) Handles tmrZoom.Tick
        UpdatePreview()
        tmrZoom.Enabled = False
        tmrZoom.Stop()
    End Sub

#Region "Structures"
    ''' <summary>
    ''' Value type: copies read from Pages carry their own Text and Index, so changes to those must
    ''' be assigned back, as Page_Rename and UpdatePageNumbering do. DS is a control added to the
    ''' form, so every copy shares the same surface.
    ''' </summary>
    Public Structure Page
        Dim Text As String
        Dim Index As Integer
        Dim DS As DesignSurface.DesignSurface
        Dim PageProps As PageProperties
        Dim Undo As clsUndo
    End Structure
#End Region
End Class
