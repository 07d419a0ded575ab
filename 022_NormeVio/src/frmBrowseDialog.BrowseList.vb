' Fills and manages the dialog's browse ListView and the panels around it: view switching, column
' layout and sorting, and loading local photometric files into list items whose Tag holds a
' PhotometricItem. The usual path is FillBrowseList or FillRecentList, then
' UIChangeBrowseListStyle to build the File columns, then AddFileToBrowseList for each matching
' file, then SetThreeColumnWidths, and optionally UpdateListGroups. AddFileToBrowseList parses
' through the shared cc object, so UILoadForm must run before any file is added. Sort state
' (lstColumnSorted1, lstColumnSortedType1) and the current style in BrowseList.Tag persist between
' calls and decide whether later calls do any work.
Option Strict Off
Option Explicit On
Imports System.IO
Imports IXRARIX.CloudServices.VisualPublicProdData
Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

#Region "Private Members"

    ''' <summary>
    ''' Declared WithEvents so Handles clauses in the form can attach to the events this search
    ''' object raises.
    ''' </summary>
    Private WithEvents threadFileSearch As clsThreadFileSearch

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The getter and the setter both try to create the folder; creation errors are ignored, so
    ''' callers can receive a path that does not exist.
    ''' </summary>
    Public Property ProjectDirectory As String
        Get

            ' The getter writes the fallback into the field, so the scratch folder stays in use
            ' until the setter is called.
            If String.IsNullOrEmpty(m_ProjectDirectory) Then
                m_ProjectDirectory = "C:\temp\ProdSelectionScratch\"
            End If

            Try
                If Not Directory.Exists(m_ProjectDirectory) Then
                    Directory.CreateDirectory(m_ProjectDirectory)
                End If
            Catch ex As Exception

            End Try


            Return m_ProjectDirectory
        End Get
        Set(value As String)
            ' The value is stored after passing through AddBackSlash, keeping the same form as the
            ' fallback, which ends in a backslash.
            m_ProjectDirectory = AddBackSlash(value)
            Try
                If Not Directory.Exists(m_ProjectDirectory) Then
                    Directory.CreateDirectory(m_ProjectDirectory)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Property MultiSelect As Boolean
        Get
            Return m_MultiSelect
        End Get
        Set(ByVal Value As Boolean)
            m_MultiSelect = Value
            ' Setting the ListView at the same time keeps the stored flag and the control's actual
            ' selection behaviour in step.
            BrowseList.MultiSelect = Value
        End Set
    End Property

    Public Property AppDataPath As String
        Get
            Return Me.m_ApplicationPath
        End Get
        Set(ByVal value As String)
            m_ApplicationPath = AddBackSlash(value)
        End Set
    End Property

    Public Property IsFirstLoad As Boolean
        Get
            Return m_IsFirstLoad
        End Get
        Set(ByVal value As Boolean)
            m_IsFirstLoad = value
        End Set
    End Property

    Public Property ReturnedFiles As String
        Get
            Return m_ReturnedFiles
        End Get
        Set(ByVal value As String)
            m_ReturnedFiles = value
        End Set
    End Property


#End Region




#Region "View Handling"

    ''' <summary>
    ''' Shows the dialog modally with an owner built by wrapping a native window handle, so a window
    ''' outside this .NET form can own it.
    ''' </summary>
    Public Sub ShowDialog2(Handle As IntPtr)
        ShowDialog(New WindowWrapper(Handle))
    End Sub
    ''' <summary>
    ''' Each switch first hides the brand update panel and the Clear All link, then shows the panels
    ''' the new view needs; only the Recent view reloads the list contents.
    ''' </summary>
    Public Sub SwitchViewTab(ByVal NewView As Views)

        brandUpdatePanel.Visible = False

        CurrentView = NewView
        lnkClearAll.Visible = False
        FileBannerPanel.Visible = True
        Select Case NewView
            Case Views.Browse
                pnlBrowsePanel.Visible = True
                itPnlThumbnails.Visible = False
                lnkShowUpdateSettings.Visible = False

            Case Views.Thumbnails
                pnlBrowsePanel.Visible = False
                itPnlThumbnails.ItemSpacing = 0
                itPnlThumbnails.Visible = True


            Case Views.Search

                pnlBrowsePanel.Visible = False
                ' The count shown is whatever BrowseList already holds, so search results must be
                ' loaded before switching to this view.
                UISetBrowseCaption("Search Results", BrowseList.Items.Count)


            Case Views.Brands
                pnlBrowsePanel.Visible = False

            Case Views.Recent

                ClearRightSideBrowsing()
                pnlBrowsePanel.Visible = True
                itPnlThumbnails.Visible = False
                lnkClearAll.Visible = True
                lstNavLevel = NavLevels.Files
                ' No sorting here, so recent files keep the order in which they appear in the
                ' recent file list.
                BrowseList.Sorting = System.Windows.Forms.SortOrder.None
                FillRecentList(cRecent.RecentFolder, BrowseList)
                UISetBrowseCaption("Recent", BrowseList.Items.Count)

                ' Clear All is only clickable when there is something to clear.
                lnkClearAll.Enabled = BrowseList.Items.Count > 0


        End Select

    End Sub


    ''' <summary>
    ''' Restores the last browse path and start view from Settings, then loads the umbrella content
    ''' once per form instance.
    ''' </summary>
    Public Sub InitNavigation(ByVal NewView As Views)

        CurrentView = NewView
        m_LastBrowsePath = Settings.Items.LastBrowsePath
        Try
            ' Any failure while reading the stored view falls back to ABLContent.
            m_StartupView = Settings.Items.SelectedView
        Catch ex As Exception
            m_StartupView = StartUpView.ABLContent
        End Try


        ' With no remembered path, ABLContent is forced even if settings named another view.
        If String.IsNullOrEmpty(m_LastBrowsePath) Then
            m_StartupView = StartUpView.ABLContent

        End If


        lstNavLevel = NavLevels.Files
        Try
            If Not isFileTabLoaded Then

                SetUmbrellaContent()

            End If
            ' The flag is set only if SetUmbrellaContent did not throw, so a failed load is tried
            ' again on the next call.
            isFileTabLoaded = True
        Catch ex As Exception
            ErrorHandle("Error setting navigation.", ex, "", "", False, True, "", True)
        End Try


        Logging.LogEntry("InitNav Complete", m_LastBrowsePath)
        ProgressShow(False, "")


    End Sub

#End Region

#Region "Browse List"
    ''' <summary>
    ''' The key goes into Tag, and UIChangeSortOrder matches on that key. Name comes from the
    ''' display text, e.g. "Catalog" gives "column_Catalog".
    ''' </summary>
    Public Function CreateColumn(ByVal key As String, ByVal text As String, ByVal defWidth As Integer, ByVal align As System.Windows.Forms.HorizontalAlignment, style As BrowseListStyles) As ColumnHeader
        Dim col As New ColumnHeader
        col.Text = text
        col.Name = "column_" & text
        col.Tag = key
        col.TextAlign = align
        col.Width = defWidth
        Return col
    End Function

    ''' <summary>
    ''' Finds the column whose Tag equals sortKey; if no column has that key, nothing changes. For
    ''' BrowseList, clicking the same column again flips the direction and a new column starts
    ''' descending. E.g. with column 2 not yet sorted: first call gives Descending (type 0), second
    ''' Ascending (type 1), third Descending again.
    ''' </summary>
    Public Sub UIChangeSortOrder(ByVal lst As System.Windows.Forms.ListView, ByVal sortKey As String)

        Dim changeSortOrder As Boolean = False
        Dim lastSortedCol As Integer = 0

        If lst Is BrowseList Then
            ' When BrowseList's remembered sorted column is 0 and the key is "catalog", the method
            ' returns without re-sorting.
            If lastSortedCol = 0 And lstColumnSorted1 = 0 And sortKey = "catalog" Then
                Exit Sub
            Else
                lastSortedCol = lstColumnSorted1
            End If

        Else
            lastSortedCol = lstColumnSorted2
        End If


        With lst
            Dim sortIndex As Integer = 0


            For Each col As ColumnHeader In lst.Columns

                If Not String.IsNullOrEmpty(col.Tag) Then
                    If col.Tag.ToString = sortKey Then
                        sortIndex = col.Index
                        changeSortOrder = True

                        Exit For

                    End If
                End If

            Next


            If changeSortOrder Then
                If lst Is BrowseList Then

                    If lstColumnSorted1 = sortIndex Then
                        If lstColumnSortedType1 = 0 Then
                            lstColumnSortedType1 = 1
                            .Sorting = Windows.Forms.SortOrder.Ascending

                        Else
                            lstColumnSortedType1 = 0
                            .Sorting = Windows.Forms.SortOrder.Descending

                        End If
                    Else
                        lstColumnSortedType1 = 0
                        .Sorting = Windows.Forms.SortOrder.Descending
                    End If
                    lstColumnSorted1 = sortIndex


                Else
                    ' For lists other than BrowseList, only the column index is remembered; the
                    ' Sorting property is left as it is.
                    lstColumnSorted2 = sortIndex


                End If

                ' A new comparer is built for each sort. The previous and new column indexes go to
                ' SetSortIcons so the header icon can move.
                Dim itmComp As New ListViewItemComparer(sortIndex, lst)
                .ListViewItemSorter = itmComp
                .Sort()
                itmComp.SetSortIcons(lst, lastSortedCol, sortIndex)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Acts only on a real change, then calls the resize handler directly so the layout is
    ''' recalculated with or without the preview pane.
    ''' </summary>
    Public Sub UIShowPreview(ByVal shown As Boolean)
        If shown <> showPreview Then
            showPreview = shown
            pnlPreview.Visible = shown
            frmBrowseDialog_Resize(Nothing, Nothing)

        End If

    End Sub

    ''' <summary>
    ''' The style name kept in Tag makes a repeated call with the same style return at once, so
    ''' columns and items are not rebuilt on every fill.
    ''' </summary>
    Public Sub UIChangeBrowseListStyle(ByVal style As BrowseListStyles, ByVal lst2 As ListView)
        With Me.BrowseList
            If Not IsNothing(.Tag) AndAlso .Tag.ToString = style.ToString Then
                Exit Sub

            End If
            ' isUpdating stays True while the columns are rebuilt, so other code can tell the
            ' changes are programmatic.
            isUpdating = True

            .BeginUpdate()
            .FullRowSelect = True

            Select Case style
                Case BrowseListStyles.File
                    .View = System.Windows.Forms.View.Details
                    .ShowGroups = False
                    .HeaderStyle = Windows.Forms.ColumnHeaderStyle.Clickable
                    .Columns.Clear()
                    .Columns.Add(CreateColumn("filename", "Filename", 100, HorizontalAlignment.Left, style))
                    .Columns.Add(CreateColumn("catalog", "Catalog", 130, HorizontalAlignment.Left, style))
                    .Columns.Add(CreateColumn("description", "Description", 120, HorizontalAlignment.Left, style))

                Case BrowseListStyles.DBFile
                    .View = System.Windows.Forms.View.Details
                    .ShowGroups = False
                    .HeaderStyle = Windows.Forms.ColumnHeaderStyle.Clickable
                    .Columns.Clear()
                    .Columns.Add(CreateColumn("catalog", "Catalog", 300, HorizontalAlignment.Left, style))
                    .Columns.Add(CreateColumn("description", "Description", 120, HorizontalAlignment.Left, style))
                    .Columns.Add(CreateColumn("distribution", "Distribution", 200, HorizontalAlignment.Left, style))

                ' Switching to thumbnails clears the items and removes the sorter; groups are
                ' turned on for the large-icon layout.
                Case BrowseListStyles.ThumbNail
                    'thumbnail

                    .View = System.Windows.Forms.View.LargeIcon
                    .ShowGroups = True
                    .Items.Clear()
                    .ListViewItemSorter = Nothing

                Case BrowseListStyles.Brands
                    .View = System.Windows.Forms.View.Details
                    .ShowGroups = False
                    .HeaderStyle = Windows.Forms.ColumnHeaderStyle.None
                    .Columns.Clear()
                    ' These columns are added without a Tag key, so UIChangeSortOrder never finds
                    ' a match for them.
                    .Columns.Add("Brand", 195, HorizontalAlignment.Left)
                    .Columns.Add("Status", 180, HorizontalAlignment.Left)

                Case BrowseListStyles.Umbrella
                    .FullRowSelect = True
                    .View = System.Windows.Forms.View.Details
                    .ShowGroups = False
                    .HeaderStyle = Windows.Forms.ColumnHeaderStyle.None
                    .Columns.Clear()
                    .Columns.Add("Brand", 195, HorizontalAlignment.Left)
                    .Columns.Add("Status", 210, HorizontalAlignment.Left)

            End Select

            .Tag = style.ToString
            lstStyle = style

            ' lstStyle and lstList record what is now shown, for use by other code in the form.
            lstList = BrowseList

            .EndUpdate()

        End With
        isUpdating = False

    End Sub

    ''' <summary>
    ''' Auto-sizes columns 0 and 2, then gives column 1 the rest of BrowseList's width minus an 18
    ''' px margin. E.g. width 600, column 0 at 123 and column 2 at 143: column 1 = 600 - 284 = 316.
    ''' BrowseList needs at least three columns, as the File style provides.
    ''' </summary>
    Sub SetThreeColumnWidths(ByVal lst As ListView)

        SetAutoColumnWidth(BrowseList, 0)
        SetAutoColumnWidth(BrowseList, 2)

        Dim colWidth1 As Integer = BrowseList.Columns(0).Width + BrowseList.Columns(2).Width + 18
        BrowseList.Columns(1).Width = BrowseList.Width - colWidth1

    End Sub
    ''' <summary>
    ''' Measures the cell text in the given column for the first items only: the check comes after
    ''' measuring, so at most 42 items are measured. It starts from 30 px, raises widths under 75 to
    ''' 75 and sets widths over 500 to 200, then adds 23. E.g. the longest text is 140 px, so the
    ''' column becomes 163.
    ''' </summary>
    Private Sub SetAutoColumnWidth(ByVal lst As ListView, ByVal colIndex As Integer)
        'AutoSize 
        If lst.Columns.Count = 0 Then
            Return
        End If


        Dim hdrWid As Integer = 30
        Dim g As Graphics = lst.CreateGraphics()
        Dim f As Font = lst.Font
        Dim wid As Integer
        Dim cellText As String = ""
        Dim maxCount As Integer = 40
        Dim count As Integer = 0

        For Each li As ListViewItem In lst.Items
            cellText = li.SubItems(colIndex).Text
            ' MeasureString returns a Single; with Option Strict Off it is rounded to an Integer
            ' when assigned.
            wid = g.MeasureString(cellText, f).Width
            If hdrWid < wid Then
                hdrWid = wid
            End If

            If count > maxCount Then
                Exit For
            End If
            count += 1

        Next
        g.Dispose()

        If hdrWid < 75 Then hdrWid = 75
        If hdrWid > 500 Then hdrWid = 200

        lst.Columns(colIndex).Width = hdrWid + 23

    End Sub

    ''' <summary>
    ''' Creates the parser that AddFileToBrowseList relies on and sets list defaults. It also blocks
    ''' drag-drop, the context menu and shortcuts in the preview browser.
    ''' </summary>
    Private Sub UILoadForm()

        cc = New PhotometryTELDENO.PhotomTeldeno()

        'browse list defaults
        With BrowseList
            .View = View.Details
            .MultiSelect = True
            .HeaderStyle = Windows.Forms.ColumnHeaderStyle.Clickable
            .FullRowSelect = True
            .GridLines = True
            .HideSelection = False

        End With

        'preview defaults
        With WebBrowser1
            .AllowWebBrowserDrop = False
            .IsWebBrowserContextMenuEnabled = False
            .WebBrowserShortcutsEnabled = False
        End With

        btnExport.Visible = showExport

    End Sub
    ''' <summary>
    ''' Parses one file with cc and copies its keywords into a PhotometricItem stored in the item's
    ''' Tag. Columns are the file name, the catalog, and either Sensor/Skylight or the luminaire
    ''' text. Any parse or read exception returns False and the item is not added.
    ''' </summary>
    Public Function AddFileToBrowseList(ByVal strFile As String, ByVal ListID As String) As Boolean
        Dim bSuccess As Boolean = True

        Dim ls As New ListViewItem
        Dim pItem As PhotometricItem
        ls.ImageIndex = clsRecentFiles.ImageIndex

        Dim PkgFile As Boolean = strFile.ToLower.EndsWith("prodpkg")

        Try
            cc.ParseFile(strFile, False, True)

            pItem = New PhotometricItem

            pItem.GUID = cc.DataClass.KeyWords.GUID
            pItem.LumCat = cc.DataClass.KeyWords.LUMCAT
            pItem.Luminaire = cc.DataClass.KeyWords.LUMINAIRE
            pItem.Lamp = cc.DataClass.KeyWords.LAMP
            pItem.LampLumens = cc.DataClass.LampRatedLU
            pItem.Distribution = cc.DataClass.KeyWords.DISTRIBUTION

            pItem.BrowseListID = Path.GetFileName(strFile)
            pItem.fileSource = FileSources.localFile

            If String.IsNullOrEmpty(cc.DataClass.KeyWords.MANUFAC) Then
                pItem.Manufac = ""

            Else
                pItem.Manufac = cc.DataClass.KeyWords.MANUFAC

            End If
            ' CRLF is replaced before a lone CR so that each pair becomes one space; the
            ' manufacturer text later becomes a single-line group header.
            pItem.Manufac = pItem.Manufac.Replace(vbCrLf, " ")
            pItem.Manufac = pItem.Manufac.Replace(vbTab, " ")
            pItem.Manufac = pItem.Manufac.Replace(vbCr, " ")
            pItem.FamilyName = cc.DataClass.KeyWords.FAMILY

            pItem.FileNameOnly = Path.GetFileName(strFile)
            pItem.File = strFile
            ' With no catalog keyword the file name is used instead, e.g. "ABC123.ies" gives
            ' "ABC123".
            If pItem.LumCat = "" Then
                pItem.LumCat = Path.GetFileNameWithoutExtension(strFile)

            End If
            ls.ToolTipText = strFile
            ls.Text = Path.GetFileName(strFile)
            ls.SubItems.Add(pItem.LumCat)

            ' Sensor and skylight files get a type label instead of luminaire text, and take their
            ' spec sheet link from INFOLINK.
            If strFile.ToLower.EndsWith(".sen") Or strFile.ToLower.EndsWith(".sky") Then
                If strFile.ToLower.EndsWith(".sen") Then
                    ls.SubItems.Add("Sensor")

                Else
                    ls.SubItems.Add("Skylight")

                End If
                pItem.SpecSheet = cc.DataClass.KeyWords.INFOLINK
            Else
                ls.SubItems.Add(pItem.Luminaire)
            End If


            ' UpdateListGroups casts every item's Tag to PhotometricItem, so each item added here
            ' must carry one.
            ls.Tag = pItem

            BrowseList.Items.Add(ls)

        Catch ex As Exception
            bSuccess = False

        End Try
        Return bSuccess

    End Function



#End Region

#Region "List Groups"
    ''' <summary>
    ''' Builds distinct upper-cased group titles from each item's manufacturer, adding " - " and the
    ''' family name when requested (e.g. "Abc" and "Line" give "ABC - LINE"). It sorts the titles,
    ''' creates one group per title keyed by that title, then assigns each item. Errors are
    ''' swallowed, and EndUpdate is still reached because it sits outside the Try.
    ''' </summary>
    Public Sub UpdateListGroups(ByVal lstView As ListView, ByVal UseFamilyInHeader As String)
        With lstView
            .BeginUpdate()
            .Groups.Clear()
            .ShowGroups = True

            Dim grpCount, i As Integer
            Dim grps(), groupTitle As String
            Dim groupExists As Boolean
            Try
                ' Starts with one empty slot; the first new title fills index 0 because grpCount
                ' starts at 0, and later titles grow the array by one.
                ReDim grps(0)
                For Each li As ListViewItem In .Items
                    groupExists = False
                    groupTitle = CType(li.Tag, PhotometricItem).Manufac.ToUpper
                    If UseFamilyInHeader Then
                        groupTitle = groupTitle & " - " & CType(li.Tag, PhotometricItem).FamilyName.ToUpper
                    End If

                    For i = 0 To grps.Length - 1
                        If groupTitle = grps(i) Then

                            groupExists = True
                            Exit For

                        End If
                    Next

                    If Not groupExists Then
                        ReDim Preserve grps(grpCount)
                        grps(grpCount) = groupTitle
                        grpCount += 1

                    End If
                Next

                ' The default string sort is culture-aware, so group order follows the current
                ' culture.
                Array.Sort(grps)

                For i = 0 To grps.Length - 1
                    .Groups.Add(grps(i), grps(i))
                Next

                For Each li As ListViewItem In .Items
                    groupTitle = CType(li.Tag, PhotometricItem).Manufac.ToUpper
                    If UseFamilyInHeader Then
                        groupTitle = groupTitle & " - " & CType(li.Tag, PhotometricItem).FamilyName.ToUpper
                    End If
                    ' The lookup uses the title as key, matching the key passed to Groups.Add
                    ' above.
                    li.Group = .Groups.Item(groupTitle)
                Next
            Catch ex As Exception

            End Try
        End With
        lstView.EndUpdate()
    End Sub

#End Region


#Region "Files"


    ''' <summary>
    ''' Lists the IES, LDT, SEN, SKY and PRODPKG files of a directory, and clears the list if the
    ''' directory is missing. selIndex receives the position of selectedFile among the files that
    ''' were added, or -1 if it is not found.
    ''' </summary>
    Public Sub FillBrowseList(ByVal MyDir As String, ByVal lstView As ListView, ByVal useGroups As Boolean, ByVal selectedFile As String)
        If Not Directory.Exists(MyDir) Then
            lstView.Items.Clear()
            Exit Sub

        End If

        selIndex = -1
        Dim count As Integer = 0
        ' Roughly the number of visible rows at 18 px each; CInt rounds half to even, so a height
        ' of 369 (20.5) gives 20.
        Dim showCount As Integer = CInt(BrowseList.Height / 18)
        UIChangeBrowseListStyle(BrowseListStyles.File, BrowseList)
        SetThreeColumnWidths(BrowseList)
        lstView.Groups.Clear()
        lstView.Items.Clear()

        lstView.Sorting = System.Windows.Forms.SortOrder.None
        Cursor.Current = Cursors.WaitCursor

        Try
            Dim dirFiles() As String = Directory.GetFiles(MyDir)
            Dim ext As String = ""


            For Each strFile In dirFiles
                ext = Path.GetExtension(strFile).ToLower

                If ext.EndsWith("ies") OrElse ext.EndsWith("ldt") OrElse ext.EndsWith("sen") OrElse ext.EndsWith("sky") _
                OrElse ext.EndsWith("prodpkg") Then
                    If AddFileToBrowseList(strFile, MyDir) Then
                        If strFile = selectedFile Then
                            selIndex = count
                        End If
                        count += 1
                        ' Once the visible rows are filled, the list is repainted once and
                        ' messages are pumped so the first screen appears, then BeginUpdate
                        ' batches the rest.
                        If count < showCount Then
                            'ok
                        ElseIf count = showCount Then
                            lstView.Invalidate()
                            Application.DoEvents()
                            lstView.BeginUpdate()

                        End If

                    End If
                End If

            Next

        Catch ex As Exception

            ErrorHandle("Cannot access files.", ex, "Path: " & MyDir, "FillBrowseList", False, True, "", True)

        End Try
        ' Widths are recalculated after filling because auto-sizing measures the loaded items.
        SetThreeColumnWidths(BrowseList)
        lstView.EndUpdate()

        BrowseListID = MyDir

        If useGroups Then
            ' Groups by manufacturer only, with no family name in the header.
            UpdateListGroups(lstView, False)
        End If

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Reads Recent.xml from MyDir, which is joined by plain concatenation and so must end with a
    ''' backslash. Under the recents root, the first child of each entry holds a file name relative
    ''' to MyDir. Any error, such as a malformed file or a missing root, is swallowed, leaving
    ''' whatever was already added.
    ''' </summary>
    Public Sub FillRecentList(ByVal MyDir As String, ByVal lstView As ListView)
        If Not Directory.Exists(MyDir) Then
            lstView.Items.Clear()
            Exit Sub
        End If

        Dim count As Integer = 0
        Dim showCount As Integer = CInt(BrowseList.Height / 18)
        UIChangeBrowseListStyle(BrowseListStyles.File, BrowseList)

        lstView.Groups.Clear()
        lstView.Items.Clear()

        Cursor.Current = Cursors.WaitCursor

        Try
            If File.Exists(MyDir & "Recent.xml") Then

                Dim xDoc As New System.Xml.XmlDocument
                ' With no resolver, loading does not fetch external resources referenced by the
                ' document.
                xDoc.XmlResolver = Nothing
                xDoc.Load(MyDir & "Recent.xml")

                Dim root As System.Xml.XmlNode = xDoc.SelectSingleNode("/recents")


                For Each xN As System.Xml.XmlNode In root.ChildNodes


                    Dim fileName As String = xN.ChildNodes.Item(0).InnerText
                    Dim strFile As String = MyDir & fileName
                    Dim ext As String = Path.GetExtension(strFile).ToLower

                    ' Only IES, LDT, SEN and SKY entries are listed here, and a file that fails to
                    ' parse is skipped silently.
                    If ext.EndsWith("ies") OrElse ext.EndsWith("ldt") OrElse ext.EndsWith("sen") OrElse ext.EndsWith("sky") Then
                        AddFileToBrowseList(strFile, MyDir)

                    End If

                Next


            End If

        Catch ex As Exception

        End Try

        lstView.EndUpdate()
        BrowseListID = MyDir
        SetThreeColumnWidths(lstView)
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Re-runs the listing with the option values remembered from the last brand/family listing.
    ''' </summary>
    Public Sub RefreshPhotometryList()
        ShowPhotometryListing(lastOTs)

    End Sub
    Public Sub ShowPhotometryListing(OTs As List(Of optionValue))

        ' A pending search text takes priority: the search runs with blank brand and family, and
        ' lastOTs is not updated on this path.
        If Not String.IsNullOrEmpty(lastSearch) Then
            ShowPhotometryListing_Cloud("", "", 0, lastSearch, OTs, "")
            Return
        End If

        ShowPhotometryListing_Cloud(lstBrandAcronym, lstFamily, lstFamilyID, "", OTs, "")
        lastOTs = OTs

    End Sub

#End Region

End Class
