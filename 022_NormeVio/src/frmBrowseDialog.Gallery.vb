Imports System.IO
Imports System.Data.SqlServerCe
Imports CYRINO.ProductSelection
Imports IXRARIX.CloudServices
Imports LT.CHelpers

Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a section header for the thumbnail gallery: a bold grey label with a rule along its
    ''' bottom edge. The second BorderType assignment wins, so the header gets that bottom line
    ''' rather than no border.
    ''' </summary>
    Public Function CreateHeaderItem(txt As String) As DevComponents.DotNetBar.LabelItem

        Dim galleryItem As New DevComponents.DotNetBar.LabelItem
        galleryItem.BorderType = DevComponents.DotNetBar.eBorderType.None
        galleryItem.FontBold = True
        galleryItem.Text = txt
        ' The width is read from the panel when the header is created, leaving 40 px of margin; an
        ' 800 px panel gives a 760 px header.
        galleryItem.Width = itPnlThumbnails.Width - 40
        galleryItem.BorderType = DevComponents.DotNetBar.eBorderType.SingleLine
        galleryItem.BorderSide = DevComponents.DotNetBar.eBorderSide.Bottom
        galleryItem.ForeColor = Color.FromArgb(128, 128, 128)
        galleryItem.PaddingLeft = 10
        galleryItem.PaddingTop = 10
        galleryItem.PaddingBottom = 3

        Return galleryItem

    End Function

    ''' <summary>
    ''' Builds a logo tile for a brand. The text goes only to the tooltip, so the tile shows the
    ''' image alone. The tag is the brand's tree node, which galleryItem_MouseDown later selects in
    ''' the tree.
    ''' </summary>
    Public Function CreateGalleryBrandItem(txt As String, img As Image, tag As Object) As DevComponents.DotNetBar.LabelItem

        Dim galleryItem As New DevComponents.DotNetBar.LabelItem
        galleryItem.Tooltip = txt
        galleryItem.Tag = tag
        galleryItem.ImagePosition = DevComponents.DotNetBar.eImagePosition.Top
        ' An image exactly 150 px high is used as given, in a box 50 px wider and 20 px shorter,
        ' so 200 x 150 gives 250 x 130. Any other height is first resampled with 150 as the
        ' target, and the box takes the resampled width and its height less 40.
        If img.Size.Height = 150 Then
            galleryItem.Image = img
            galleryItem.Width = galleryItem.Image.Size.Width + 50
            galleryItem.Height = galleryItem.Image.Size.Height - 20
        Else
            galleryItem.Image = IXRARIX.CloudServices.Common.Imaging.ResampleImage(img, 150)
            galleryItem.Width = galleryItem.Image.Size.Width
            galleryItem.Height = galleryItem.Image.Size.Height - 40
        End If

        galleryItem.MouseDownCapture = True

        galleryItem.ForeColor = Color.FromArgb(67, 196, 249)
        ' Each tile gets its own handlers. Enter and leave switch the form cursor between hand and
        ' default, and a mouse down runs the tag dispatch.
        AddHandler galleryItem.MouseEnter, AddressOf galleryItem_MouseEnter
        AddHandler galleryItem.MouseLeave, AddressOf galleryItem_MouseLeave
        AddHandler galleryItem.MouseDown, AddressOf galleryItem_MouseDown

        Return galleryItem

    End Function

    ''' <summary>
    ''' Builds a captioned tile 230 px wide that wraps its text. The height follows the image plus 4
    ''' px, so a 100 px thumbnail gives 104. Without an image it uses galleryThumbNailSize plus 4.
    ''' </summary>
    Public Function CreateGalleryItem(txt As String, ByVal img As Image, tag As Object) As DevComponents.DotNetBar.LabelItem

        Dim galleryItem As New DevComponents.DotNetBar.LabelItem
        galleryItem.Text = txt
        galleryItem.Tag = tag
        galleryItem.WordWrap = True
        galleryItem.TextLineAlignment = StringAlignment.Center
        galleryItem.Width = 230
        galleryItem.BorderType = DevComponents.DotNetBar.eBorderType.None


        If IsNothing(img) Then
            galleryItem.Height = galleryThumbNailSize + 4
        Else
            galleryItem.Height = img.Height + 4
            galleryItem.Image = img
        End If


        galleryItem.MouseDownCapture = True
        ' A new bold font is made for each tile from the form's font family and size.
        galleryItem.Font = New Font(Me.Font.FontFamily, Me.Font.Size, FontStyle.Bold)
        galleryItem.ForeColor = Color.FromArgb(67, 196, 249)
        AddHandler galleryItem.MouseEnter, AddressOf galleryItem_MouseEnter
        AddHandler galleryItem.MouseLeave, AddressOf galleryItem_MouseLeave
        AddHandler galleryItem.MouseDown, AddressOf galleryItem_MouseDown

        Return galleryItem

    End Function

    Private Sub galleryItem_MouseLeave(sender As Object, e As System.EventArgs) Handles galleryItem.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub galleryItem_MouseEnter(sender As Object, e As System.EventArgs) Handles galleryItem.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    ''' <summary>
    ''' Acts on the tile's Tag by type. A web page opens its cloud listing and a local family opens
    ''' its photometry listing. A tree node is selected and made visible, and setting SelectedNode
    ''' leads the tree's selection handler to load its content. A local brand opens the brand
    ''' gallery.
    ''' </summary>
    Private Sub galleryItem_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles galleryItem.MouseDown
        Dim itm As DevComponents.DotNetBar.LabelItem = CType(sender, DevComponents.DotNetBar.LabelItem)
        If TypeOf itm.Tag Is VisualPublicProdData.webPageItem Then
            SetWebPage_Cloud(CType(itm.Tag, VisualPublicProdData.webPageItem))
        ElseIf TypeOf (itm.Tag) Is LocalFamilyItem Then
            ShowPhotometryListing_Local(CType(itm.Tag, LocalFamilyItem))
        ElseIf TypeOf itm.Tag Is DevComponents.AdvTree.Node Then
            Dim nd As DevComponents.AdvTree.Node = CType(itm.Tag, DevComponents.AdvTree.Node)
            Me.AdvTree1.SelectedNode = nd
            ' The node's parent is expanded as well, so the selected node is not hidden inside a
            ' collapsed branch.
            nd.Parent.Expand()
            nd.Expand()
            nd.EnsureVisible()
        ElseIf TypeOf itm.Tag Is LocalBrandItem Then
            Dim lfItem As LocalBrandItem = CType(itm.Tag, LocalBrandItem)
            ' ablNode here is the form's field. Each child's Tag is cast to LocalBrandItem and
            ' matched by Acronym, and every match calls SetBrandGallery.
            For Each lnode As DevComponents.AdvTree.Node In ablNode.Nodes
                Dim lfItem2 As LocalBrandItem = CType(lnode.Tag, LocalBrandItem)
                If lfItem2.Acronym = lfItem.Acronym Then
                    SetBrandGallery(lnode)
                End If
            Next

        End If
    End Sub

#Region "Search Mode"



#End Region

#Region "Browse Mode"

    ''' <summary>
    ''' Fills the gallery with one logo per brand child of the given node. Children with another tag
    ''' type, or with no image, are skipped. The parameter hides the form field of the same name
    ''' within this method.
    ''' </summary>
    Public Sub ShowABLNode(ByVal ablNode As DevComponents.AdvTree.Node)
        ClearBrowseUI()
        UISetBrowseCaption(ablNode.Text, "")
        SwitchViewTab(Views.Thumbnails)
        ' The update settings link is shown only in local data mode.
        lnkShowUpdateSettings.Visible = cloudClient.CurrentDataMode = ProductDataClient.dataModes.local
        itPnlThumbnails.Items.Clear()
        itPnlThumbnails.BeginUpdate()
        itPnlThumbnails.HorizontalItemAlignment = DevComponents.DotNetBar.eHorizontalItemsAlignment.Center
        '######################################################################################################################
        If cloudClient.CurrentDataMode = ProductDataClient.dataModes.cloud Then
            ' This is measured once, before the loop. If the cloud logo cache is empty at the
            ' start, every brand in this call shows a loading caption and refreshes the gallery,
            ' so logos appear one by one while they download into the database folder.
            Dim isDataEmpty As Boolean = threadFillStructure.cloudBrandImages.Count = 0
            itPnlThumbnails.ItemSpacing = 50
            For Each nd As DevComponents.AdvTree.Node In ablNode.Nodes
                If TypeOf nd.Tag Is VisualPublicProdData.brandItem Then
                    Dim bItem As VisualPublicProdData.brandItem = CType(nd.Tag, VisualPublicProdData.brandItem)
                    If isDataEmpty Then UISetBrowseCaption(String.Format("Loading resources {0}...", bItem.BrandName), "")
                    Dim img As Image = threadFillStructure.GetBrandLogosFromCloud(bItem.BrandName, bItem.Acronym, bItem.LogoURL, cDataBase.DBDirectory)
                    If Not IsNothing(img) Then
                        Dim galleryItem = CreateGalleryBrandItem(bItem.BrandName, img, nd)
                        itPnlThumbnails.Items.Add(galleryItem)
                    End If
                    ' RefreshGallery ends the panel update and redraws it, so each logo added so
                    ' far is shown during the first load.
                    If isDataEmpty Then RefreshGallery()
                End If
            Next
            ' Restores the plain node caption after the per-brand loading messages.
            UISetBrowseCaption(ablNode.Text, "")
            '######################################################################################################################
        Else
            ' Local logos sit with no spacing, while cloud logos are spaced 50 px apart.
            itPnlThumbnails.ItemSpacing = 0
            For Each nd As DevComponents.AdvTree.Node In ablNode.Nodes
                If TypeOf nd.Tag Is LocalBrandItem Then
                    Dim bItem As LocalBrandItem = CType(nd.Tag, LocalBrandItem)
                    Dim brandName As String = bItem.Name
                    ' Brands that are not installed still get a tile, marked in the tooltip text.
                    If Not bItem.isInstalled Then brandName = brandName + " [NOT INSTALLED]"
                    If Not IsNothing(bItem.Image) Then
                        Dim galleryItem = CreateGalleryBrandItem(brandName, bItem.Image, nd)
                        itPnlThumbnails.Items.Add(galleryItem)
                    End If
                End If
            Next

        End If
        itPnlThumbnails.EndUpdate()

    End Sub

    ''' <summary>
    ''' Switches to the list view and hides the gallery before loading a cloud web page's listing.
    ''' It remembers the page in lstWebpageItem after the listing call.
    ''' </summary>
    Private Sub SetWebPage_Cloud(wp As VisualPublicProdData.webPageItem)
        SwitchViewTab(Views.Browse)
        itPnlThumbnails.Visible = False
        ' The sort state is reset to column -1 with the default order before the listing loads, so
        ' the new page does not keep the previous page's sort.
        lastSortColumn = -1 : lastSort = VisualPublicProdData.SortOrderTypes.defaultSortOrder

        ListViewItemComparer.SetSortIcons(BrowseList, -1, -1, lastSort)
        ShowPhotometryListing_Cloud(wp.BrandAcronym, wp.WebpageName, wp.WebpageID, "", Nothing, wp.WebsiteURL)
        lstWebpageItem = wp

    End Sub


#Region "Fill Browse Tree"


    ''' <summary>
    ''' Acts only when the sender is a ButtonItem. The tiles built in this file are LabelItems and
    ''' go through galleryItem_MouseDown instead. For a ButtonItem it uses the same tag dispatch.
    ''' </summary>
    Private Sub itPnlThumbnails_ItemClick(sender As Object, e As EventArgs) Handles itPnlThumbnails.ItemClick
        If Not TypeOf sender Is DevComponents.DotNetBar.ButtonItem Then Exit Sub
        Dim itm As DevComponents.DotNetBar.ButtonItem = CType(sender, DevComponents.DotNetBar.ButtonItem)
        If TypeOf itm.Tag Is VisualPublicProdData.webPageItem Then
            SetWebPage_Cloud(CType(itm.Tag, VisualPublicProdData.webPageItem))
        ElseIf TypeOf (itm.Tag) Is LocalFamilyItem Then
            ShowPhotometryListing_Local(CType(itm.Tag, LocalFamilyItem))
        ElseIf TypeOf itm.Tag Is DevComponents.AdvTree.Node Then
            Dim nd As DevComponents.AdvTree.Node = CType(itm.Tag, DevComponents.AdvTree.Node)
            Me.AdvTree1.SelectedNode = nd
            nd.Parent.Expand()
            nd.Expand()
            nd.EnsureVisible()
        ElseIf TypeOf itm.Tag Is LocalBrandItem Then
            Dim lfItem As LocalBrandItem = CType(itm.Tag, LocalBrandItem)
            For Each lnode As DevComponents.AdvTree.Node In ablNode.Nodes
                Dim lfItem2 As LocalBrandItem = CType(lnode.Tag, LocalBrandItem)
                If lfItem2.Acronym = lfItem.Acronym Then
                    SetBrandGallery(lnode)
                End If
            Next

        End If

        AdvTree1.EndUpdate()

    End Sub

#End Region


#End Region


#Region "Cloud Functions"

    ''' <summary>
    ''' Pressing Enter in the search box starts a search.
    ''' </summary>
    Private Sub txtCloudSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtCloudSearch.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Enter Then StartSearch()
    End Sub

    ''' <summary>
    ''' The trimmed term must be at least 3 characters: " ab " becomes "ab", which has length 2 and
    ''' only shows the warning bar. Cloud data is searched online, and otherwise the local databases
    ''' under ablNode are searched. The wait cursor covers the call, which runs on this thread.
    ''' </summary>
    Private Sub StartSearch()
        UIHideCommentBar()
        Dim searchTerm As String = txtCloudSearch.Text.Trim
        If searchTerm.Length > 2 Then
            Me.Cursor = Cursors.WaitCursor
            If cloudClient.UseCloudData Then
                SearchProducts_Cloud(searchTerm)

            Else
                threadFillFromWeb.SearchLocalDBs(searchTerm, ablNode, cDataBase)
            End If
            Me.Cursor = Cursors.Default
        Else
            UIShowCommentBar("Search length must be at least 3 characters", 10)
        End If
    End Sub

    ''' <summary>
    ''' Returns the gallery to the top and lays it out again. EndUpdate comes last and closes the
    ''' BeginUpdate made by the gallery builders before they add items.
    ''' </summary>
    Private Sub RefreshGallery()
        itPnlThumbnails.VerticalScroll.Value = 0
        itPnlThumbnails.Refresh()
        itPnlThumbnails.RecalcLayout()
        itPnlThumbnails.EndUpdate()
    End Sub

    ''' <summary>
    ''' Builds the results heading with the count first. A count of 1 gives the singular, e.g. "1
    ''' result for 'led'", while 0 or 2 keep "results".
    ''' </summary>
    Private Function GetSearchResultsTitle(search As String, count As Integer)
        Dim ss = String.Format("{0} results for '{1}'", count, search)
        If count = 1 Then ss = ss.Replace("results", "result")
        Return ss
    End Function

    ''' <summary>
    ''' Shows a local brand. If its database exists and the brand node still holds a single child
    ''' tagged "-1", the product structure is first loaded from the database. When that load returns
    ''' a family node, its listing is shown in place of the brand gallery. Brands without a database
    ''' get the download panel instead.
    ''' </summary>
    Public Sub SetBrandContent_Local(selNode As DevComponents.AdvTree.Node)

        UISetBrowseCaption(selNode.Text, "")
        Dim br As LocalBrandItem = CType(selNode.Tag, LocalBrandItem)
        Dim showBrandGallery As Boolean = True
        If cDataBase.DBExists(selNode.Text) Then
            If selNode.Nodes.Count = 1 AndAlso selNode.Nodes(0).Tag = "-1" Then
                AdvTree1.BeginUpdate()
                ' The tree update is suspended while the structure is filled, so the new nodes are
                ' drawn once.
                Dim ndFamily = threadFillStructure.FillProductStructure_Local(selNode, br, Settings.Items.LastWebpage, cDataBase.DBDirectory)
                AdvTree1.EndUpdate()
                If Not IsNothing(ndFamily) Then
                    showBrandGallery = False
                    ShowPhotometryListing_Local(CType(ndFamily.Tag, LocalFamilyItem))
                End If
            End If
            If showBrandGallery Then SetBrandGallery(selNode)
            SetWebBrandContent(br.Acronym, br.Name, "-1")
        Else
            ClearPreview()
            BrowseList.Items.Clear()
            Label2.Text = "Products for " + selNode.Text + " are not installed. " + vbCrLf + vbCrLf _
                              + "Downloading gives you access to product information such as: photometry, images, models, and specsheets. Products can be browsed by there Product Structure and are instantly searchable."
            ' The acronym stored here is what btnDownloadNow_Click passes to OpenProductUpdates.
            btnDownloadNow.Tag = br.Acronym
            With brandUpdatePanel
                .Visible = True : .BringToFront()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds SelectedItems from the list's current selection. Only items tagged PhotometricItem
    ''' count. An item is skipped when its text matches the LumCat of an item already added. A
    ''' failure on one item is swallowed, so the others are still processed.
    ''' </summary>
    Private Sub SetSelectedFiles(lst As ListView)

        SelectedItems.Clear()

        For Each itm As ListViewItem In lst.SelectedItems
            Try
                If TypeOf itm.Tag Is PhotometricItem Then
                    Dim fileFound As Boolean = False
                    For Each ph As PhotometricItem In SelectedItems
                        If ph.LumCat = itm.Text Then fileFound = True : Exit For
                    Next
                    If Not fileFound Then SelectedItems.Add(CType(itm.Tag, PhotometricItem))
                End If
            Catch ex As Exception

            End Try
        Next
        SetSelectedTextBox()
        ' An empty text box also clears the selection, so SelectedItems matches what the box
        ' shows.
        If String.IsNullOrEmpty(txtFiles.Text) Then SelectedItems.Clear()

    End Sub

    ''' <summary>
    ''' Joins display names with ", ". Items whose FamilyID is 0 show the file name from their path,
    ''' falling back to LumCat if it is empty. For names "A.ies" and "B", the box reads "A.ies, B"
    ''' and the tooltip "(2) - A.ies, B". A single item's tooltip is just its name.
    ''' </summary>
    Private Sub SetSelectedTextBox()
        Dim selFiles As String = ""
        Dim iCnt As Integer = 0
        Try


            For Each photoItem In SelectedItems
                Dim txt As String = photoItem.LumCat
                If photoItem.FamilyID = 0 Then
                    txt = Path.GetFileName(photoItem.File)
                    If String.IsNullOrEmpty(txt) Then txt = photoItem.LumCat
                End If
                If iCnt > 0 Then selFiles += ", "
                selFiles += txt
                iCnt += 1
            Next
        Catch ex As Exception

        End Try
        txtFiles.Text = selFiles.Trim.TrimEnd(";")
        If iCnt = 1 Then
            ToolTip1.SetToolTip(txtFiles, selFiles)
        Else
            ToolTip1.SetToolTip(txtFiles, "(" & iCnt & ") - " & selFiles)
        End If
    End Sub

    ''' <summary>
    ''' Stops any running file search, clears the returned files and sets Cancel. The form is
    ''' hidden, not closed, and the IsReadyToClose and WaitingForDownload flags are set for the
    ''' caller to read.
    ''' </summary>
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        If Not IsNothing(threadFileSearch) Then threadFileSearch.StopThread()
        ReturnedFiles = ""
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        IsReadyToClose = True : WaitingForDownload = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' WaitingForDownload stays set and the inputs stay disabled while the results file is created.
    ''' DoEvents lets the disabled controls repaint before that call starts. IsReadyToClose is set
    ''' only after it returns.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        IsReadyToClose = False : WaitingForDownload = True
        txtFiles.Enabled = False : btnOK.Enabled = False
        System.Windows.Forms.Application.DoEvents()
        Dim f As New clsMangeFiles(ProjectDirectory)
        Dim ok As Boolean = f.CreateResultsFile(Me, cloudClient)

        IsReadyToClose = True
        DialogResult = System.Windows.Forms.DialogResult.OK
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Lists a database folder's files in BrowseList, captions the view with the file count and
    ''' shows the brand's HTML summary in the browser. Any failure shows a prompt to update the
    ''' product data.
    ''' </summary>
    Private Sub SetDBFolderContent(caption As String, sPath As String, BrandName As String, BrandPath As String)

        Try

            SwitchViewTab(Views.Browse)

            FillBrowseList(sPath, BrowseList, False, "")

            ' The Integer count is converted to the optional String parameter, so a folder with 12
            ' files reads "Caption (12)".
            UISetBrowseCaption(caption, BrowseList.Items.Count)
            WebBrowser1.DocumentText = ReportWriter.WriteBrandContentFromDBFolder(sPath, BrandName, BrandPath)


        Catch ex As Exception
            ErrorHandle("Cannot display the folder content. Please update your product data and try again.", ex, "", "", False, True, "", True)
        End Try

    End Sub

    ''' <summary>
    ''' Places the yellow message bar over the list's top-left corner, sized like FileBannerPanel,
    ''' and closes it after AutoHideTime.
    ''' </summary>
    Public Sub UIShowCommentBar(mes As String, AutoHideTime As Integer)

        WarningBox1.Top = BrowseList.Top
        WarningBox1.Left = BrowseList.Left
        WarningBox1.Size = FileBannerPanel.Size
        WarningBox1.Text = mes
        ' The Tag and Image are cleared because ShowError leaves an exception and an error icon
        ' there.
        WarningBox1.Tag = Nothing
        WarningBox1.Image = Nothing
        WarningBox1.ColorScheme = DevComponents.DotNetBar.Controls.eWarningBoxColorScheme.Yellow
        WarningBox1.OptionsButtonVisible = False
        WarningBox1.AutoCloseTimeout = AutoHideTime
        WarningBox1.Show()
        WarningBox1.BringToFront()
    End Sub

    Public Sub UIHideCommentBar()
        WarningBox1.Hide()
    End Sub


#End Region


    ''' <summary>
    ''' Each selection change rebuilds the selected files and the text box.
    ''' </summary>
    Private Sub BrowseList_ItemSelectionChanged(sender As Object, e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles BrowseList.ItemSelectionChanged
        SetSelectedFiles(BrowseList)
    End Sub

    ''' <summary>
    ''' Releasing any key clears both modifier flags that BrowseList_KeyDown sets.
    ''' </summary>
    Private Sub BrowseList_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles BrowseList.KeyUp
        _ShiftDown = False : _ControlDown = False
    End Sub

    Private Sub btnDownloadNow_Click(sender As Object, e As System.EventArgs) Handles btnDownloadNow.Click
        OpenProductUpdates(btnDownloadNow.Tag, True)
    End Sub

    Private Sub BrowseList_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles BrowseList.KeyDown
        If e.Shift Then _ShiftDown = True
        If e.Control Then _ControlDown = True
    End Sub

    Private Sub btnSearchTab_Click(sender As System.Object, e As System.EventArgs)
        SwitchViewTab(Views.Search)
    End Sub

    Private Sub FolderPanel_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs) Handles FolderPanel.SplitterMoved
        frmBrowseDialog_Resize(Nothing, Nothing)
    End Sub


    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As System.Windows.Forms.SplitterEventArgs)
        frmBrowseDialog_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' LinkData is either a path or web address opened directly, or a comma list of kind, id and
    ''' two more values. The kinds "specsheet" and "model" are unpacked and cached under the temp
    ''' folder with a name such as "SpecSheet123". Any other kind leaves the path empty, so starting
    ''' it fails and the inner handler reports the error. A list with fewer than four parts fails on
    ''' indexing, and the outer handler reports it.
    ''' </summary>
    Private Sub lnkProdLinks_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkProdLinks.LinkClicked
        Dim s As String = e.Link.LinkData
        If s.Contains(",") Then
            Dim itms As String() = s.Split(",")
            ProgressShow2(True, "Downloading file...")
            Try
                Dim fp As String = ""
                Select Case itms(0).ToLower
                    Case "specsheet" : fp = cDataBase.UnPackFileAndCache(itms(1).Trim, "SpecSheet" & itms(1).Trim, AppDataPath & "temp\", itms(2).Trim, itms(3), 0, True)
                    Case "model" : fp = cDataBase.UnPackFileAndCache(itms(1).Trim, "Model" & itms(1).Trim, AppDataPath & "temp\", itms(2).Trim, itms(3), 0, True)
                End Select
                s = fp
                ProgressUpdate2("Opening file...")
                Try
                    ' An open failure is reported here, and execution still reaches the later
                    ' ProgressShow2 call. The outer handler instead hides the progress itself and
                    ' exits.
                    System.Diagnostics.Process.Start(s)
                Catch ex As Exception
                    ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "", "", False, True, "", True)
                End Try
            Catch ex As Exception
                ProgressShow2(False, "")
                ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "", "", False, True, "", True)
                Exit Sub
            End Try
            ProgressShow2(False, "")
        Else
            Try
                System.Diagnostics.Process.Start(s)
            Catch ex As Exception
                ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "", "", False, True, "", True)
            End Try
        End If
    End Sub

    Private Sub ButtonX2_Click_1(sender As System.Object, e As System.EventArgs) Handles ButtonX2.Click
        ' Opens product updates for all brands, started by the user rather than automatically.
        OpenProductUpdates("all", False)
    End Sub

    Private Sub tmrUpdates_Tick(sender As System.Object, e As System.EventArgs) Handles tmrUpdates.Tick
        ' This timer only switches itself off.
        tmrUpdates.Enabled = False

    End Sub

    ''' <summary>
    ''' A one-shot timer started by the Leave handler. It reactivates the form, resumes layout,
    ''' repaints and lays out the controls again.
    ''' </summary>
    Private Sub tmrActivate_Tick(sender As System.Object, e As System.EventArgs) Handles tmrActivate.Tick
        tmrActivate.Enabled = False
        ActivateMe()
        Me.ResumeLayout()
        Me.Invalidate()
        frmBrowseDialog_Resize(Nothing, Nothing)
    End Sub

    Private Sub frmBrowseDialog_Leave(sender As Object, e As System.EventArgs) Handles Me.Leave
        Try
            tmrActivate.Enabled = True
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Only the first activation clears the returned files and the list selection. If the caption
    ''' at that point contains "results" in any case, the option lookup starts for the last brand
    ''' and family, and the list is shown with the saved caption. Every activation ends with a fresh
    ''' layout.
    ''' </summary>
    Private Sub frmBrowseDialog_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If isFirstActivate Then
            isFirstActivate = False
            ReturnedFiles = "" : BrowseList.SelectedItems.Clear()
            Me.ResumeLayout()
            If Me.Label3.Text.ToLower.Contains("results") Then
                cloudClient.StartOptionValueLookup(lstBrandAcronym, lastCloudFamName)
                BrowseList.Visible = True : UISetBrowseCaption(defCaption, "")
            End If
        Else
            If isHidden Then


            End If
        End If
        frmBrowseDialog_Resize(Nothing, Nothing)

    End Sub

    Private Sub ButtonX1_Click(sender As System.Object, e As System.EventArgs)
        OpenProductUpdates("all", False)
    End Sub

    Private Sub WebBrowser1_NewWindow(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles WebBrowser1.NewWindow

    End Sub
End Class
