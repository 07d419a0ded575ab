' Drives the browse dialog's navigation: the tree on the left decides what the right side shows,
' whether a thumbnail gallery for brands, product groups and types, a file list for a local
' folder, or a cloud web page. AdvTree1_SelectionChanged routes each selected node by its Tag's
' type or string value to a content builder. The builders clear the preview, switch the view tab,
' fill itPnlThumbnails from child nodes and images in imageCache, and set the caption. Caption and
' status helpers write Label3 and Status1 and call Application.DoEvents so text repaints during
' long work, while tmr_Progress animates trailing dots on the caption. A cloud/local switch goes
' from swCloudSwitcher through a one-second tmrDBMode delay into SwitchModes, with _UpdatesInit
' blocking re-entry while a switch is pending.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports IXRARIX.CloudServices
Imports CYRINO.ProductSelection
Imports System.Linq
Imports DevComponents.DotNetBar.Controls
Imports DevComponents.DotNetBar
Imports DevComponents.AdvTree
Imports NormeVio.frmBrowseDialog

Partial Public Class frmBrowseDialog
    Inherits Form


    ''' <summary>
    ''' Loads the focused item only when its text differs from lstSelection, so repeated
    ''' index-change events for the same row do not reload it. AdvTree1_NodeClick sets lstSelection
    ''' to "..." to force the next pick to reload, and SetLocalFilesByFolder calls this handler
    ''' directly with Nothing as the event args.
    ''' </summary>
    Private Sub BrowseList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles BrowseList.SelectedIndexChanged
        Try
            Dim LV As ListViewItem = BrowseList.FocusedItem
            If Not IsNothing(LV) Then
                If Not LV.Text = lstSelection Then
                    SetFileByGuid(LV, -1)
                    lstSelection = LV.Text
                End If
            End If
        Catch ex As Exception
            ErrorHandle("Cannot navigate", ex, "", "BrowseList_SelectedIndexChanged", False, True, "", True)
        End Try
    End Sub

    ''' <summary>
    ''' With a count, the caption gets " (n)" appended and is also stored in defCaption, e.g.
    ''' ("C:\Data", "12") gives "C:\Data (12)". Calls without a count leave defCaption untouched.
    ''' SetLocalFilesByFolder passes an Integer count, which VB converts to a String.
    ''' </summary>
    Public Sub UISetBrowseCaption(ByVal txt As String, Optional ByVal fileCount As String = "")
        If Not fileCount = "" Then
            txt += " (" & fileCount & ")"
            defCaption = txt
        Else
            txt = txt
        End If
        Label3.Text = txt
        Label3.AutoSize = True
        ' The label sits at the top edge when otManager has items and the list is showing;
        ' otherwise it aligns just above lnkClearAll.
        If otManager.HasOTs AndAlso BrowseList.Visible Then
            Label3.Top = 2
        Else
            Label3.Top = lnkClearAll.Top - 2

        End If
        ' An empty caption also stops the dot animation, so a cleared label is not refilled with
        ' dots.
        If txt = "" Then UICaptionProgress(False)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Re-applies the current text only to rerun the positioning logic; the empty count keeps
    ''' defCaption unchanged.
    ''' </summary>
    Public Sub UIUpdateStatusLocation()
        UISetBrowseCaption(Label3.Text, "")
    End Sub

    ''' <summary>
    ''' Unlike ProgressShow, this writes regardless of Status1's color, so it can overwrite a
    ''' message shown in another color.
    ''' </summary>
    Public Sub UpdateStatusMessage(ByVal txt As String)
        Status1.Visible = True
        Status1.Text = txt
        If txt = "" Then UICaptionProgress(False)
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Writes only while Status1 is black. Text shown in any other color stays until ClearConnError
    ''' restores black.
    ''' </summary>
    Public Sub ProgressShow(ByVal shown As Boolean, Optional ByVal text As String = "")
        If Status1.ForeColor = Color.Black Then
            Status1.Visible = shown
            Status1.Text = text
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Hiding clears the text but leaves Status1 visible; exceptions are swallowed so progress
    ''' reporting never interrupts the caller.
    ''' </summary>
    Public Sub ProgressShow2(ByVal shown As Boolean, Optional ByVal text As String = "")
        Try
            If shown Then
                If Status1.ForeColor = Color.Black Then
                    Status1.Visible = True
                    Status1.Text = text
                End If
            Else
                If Status1.ForeColor = Color.Black Then
                    Status1.Text = ""
                End If
            End If

            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub ProgressUpdate2(ByVal text As String)
        progManager.UpdateMessage(text, 0)
        Application.DoEvents()
    End Sub

    Public Sub UICaptionProgress(ByVal shown As Boolean)
        tmr_Progress.Enabled = shown
    End Sub

    ''' <summary>
    ''' Cycles one to five trailing dots. "Loading." grows to "Loading.....", and the next tick
    ''' strips five dots and adds one, giving "Loading." again. Text with no trailing dot, such as
    ''' "C:\Data (12)", is left unchanged.
    ''' </summary>
    Private Sub tmr_Progress_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmr_Progress.Tick
        Dim text As String = Label3.Text
        ' Longer runs are tested first because "....." also ends with "....", "..." and "."; any
        ' other order would never wrap back.
        If text.EndsWith(".....") Then
            text = text.Substring(0, text.Length - 5) & "."
        ElseIf text.EndsWith("....") Then
            text = text & "."
        ElseIf text.EndsWith(("...")) Then
            text = text & "."
        ElseIf text.EndsWith("..") Then
            text = text & "."
        ElseIf text.EndsWith(".") Then
            text = text & "."
        Else
        End If
        Label3.Text = text
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Resets Status1 to black so ProgressShow and ProgressShow2 can write to it again, and blanks
    ''' the web preview.
    ''' </summary>
    Public Sub ClearConnError()
        Status1.Text = ""
        Status1.ForeColor = Color.Black
        WebBrowser1.DocumentText = ""
    End Sub

    ''' <summary>
    ''' cloudData keeps the mode from before the dialog. If useCloudData differs after ShowDialog,
    ''' SwitchModes applies the new mode. inc is also read back and saved only when it is not
    ''' negative.
    ''' </summary>
    Public Sub OpenProductUpdates(ByVal brandName As String, ByVal Auto As Boolean)
        Dim p As New ProductDataBaseUpdates(cDataBase)
        Cursor = Cursors.WaitCursor
        Dim inc As Integer = Settings.Items.ChkProductUpdatesIncrement
        Dim useCloudData As Boolean = cloudClient.UseCloudData
        Dim cloudData As Boolean = cloudClient.UseCloudData
        p.cDataBase = cDataBase
        If p.ShowDialog(brandName, Auto, False, True, inc, "",
                                    useCloudData) Then
            ' A True result from the dialog records today's date as a short date string.
            Settings.Items.LastUpdateNagDate = Date.Now.ToShortDateString
        End If

        If Not inc < 0 Then Settings.Items.ChkProductUpdatesIncrement = inc
        lnkShowUpdateSettings.Text = "Product Updates"
        If Not cloudData = useCloudData Then
            SwitchModes(useCloudData)
        End If

        ' Clearing SelectedNode and then reassigning it raises SelectionChanged again, so the view
        ' rebuilds from the updated data. A local brand stays selected; anything else falls back
        ' to ablNode.
        Dim prevNode As Node = AdvTree1.SelectedNode
        If Not IsNothing(prevNode) AndAlso TypeOf prevNode.Tag Is LocalBrandItem Then
            AdvTree1.SelectedNode = Nothing
            AdvTree1.SelectedNode = prevNode
        Else
            AdvTree1.SelectedNode = Nothing
            AdvTree1.SelectedNode = ablNode
        End If

        Cursor = Cursors.Default

        WarningBox1.Hide()
    End Sub


    ''' <summary>
    ''' Works on a WinForms TreeNode, not an AdvTree node. The caption becomes "Parent \ Node"
    ''' unless both texts match, e.g. "Indoor \ Downlights". A node without a parent throws inside
    ''' the Try, so the caption stays the node text alone. Each child node becomes one
    ''' LocalFamilyItem whose ID is the child's Tag.
    ''' </summary>
    Public Sub SetCategoryContent_Local(ByVal selNode As TreeNode, ByVal Brand As String)
        itPnlThumbnails.Items.Clear()
        lstNavLevel = NavLevels.Category
        Dim cap As String = selNode.Text
        Try
            If Not cap = selNode.Parent.Text Then cap = selNode.Parent.Text & " \ " & cap
        Catch ex As Exception
        End Try

        UISetBrowseCaption((cap))
        With Me.BrowseList
            UIChangeBrowseListStyle(BrowseListStyles.ThumbNail, Me.BrowseList)
            .Items.Clear()
            For Each FamilyNode As TreeNode In selNode.Nodes
                Dim fam As New LocalFamilyItem
                fam.ID = FamilyNode.Tag
                fam.Name = FamilyNode.Text
                fam.BrandAcronym = lstBrandAcronym
                fam.Brand = Brand
                itPnlThumbnails.Items.Add(CreateGalleryItem(fam.Name, fam.FamImage, fam))
            Next
        End With
    End Sub

    ''' <summary>
    ''' With nothing selected, nothing happens. Otherwise the view is reset to ABLContent and the
    ''' search text cleared before dispatching. Type checks come before the string checks, and those
    ''' string checks call ToString on whatever Tag holds.
    ''' </summary>
    Private Sub AdvTree1_SelectionChanged(sender As Object, e As EventArgs) Handles AdvTree1.SelectionChanged
        Dim selNode As Node = AdvTree1.SelectedNode
        If Not IsNothing(selNode) Then
            SetCurrentView(StartUpView.ABLContent)
            lnkClearAll.Visible = False
            ABLLogo.Visible = True
            txtCloudSearch.Text = ""

            ' Nodes without a Tag act only as groupings: they are expanded and nothing else
            ' changes.
            If IsNothing(selNode.Tag) Then
                selNode.Expand()
                Exit Sub
            End If

            ' lastNode is set only for web page and database folder nodes, so the previously
            ' opened series or folder collapses when another node is picked.
            If Not IsNothing(lastNode) Then
                lastNode.Collapse()
            End If

            If TypeOf selNode.Tag Is VisualPublicProdData.brandItem Then
                SetBrandContent_Cloud(selNode)
                selNode.Expand()
            ElseIf TypeOf selNode.Tag Is LocalBrandItem Then
                SetBrandContent_Local(selNode)
            ElseIf TypeOf selNode.Tag Is VisualPublicProdData.webPageItem Then
                SetWebPage_Cloud(selNode.Tag)
                lastNode = selNode
                selNode.Expand()
            ElseIf TypeOf selNode.Tag Is LocalFamilyItem Then
                ShowPhotometryListing_Local(selNode.Tag)
            ElseIf selNode.Tag.ToString = "recent" Then
                SwitchViewTab(Views.Recent)
            ElseIf selNode.Tag.ToString = "local" Then
                SelectLocalFiles()
            ElseIf selNode.Tag.ToString = "abl" Then
                ShowABLNode(selNode)

            ElseIf TypeOf selNode.Tag Is folderDBBrandItem Then
                Dim it As folderDBBrandItem = selNode.Tag
                otManager.ShowAll(False)
                SetDBFolderContent(selNode.Text, it.Path, it.BrandName, it.BrandPath)
                selNode.Expand()

            ElseIf TypeOf selNode.Tag Is folderDBItem Then
                Dim it As folderDBItem = selNode.Tag
                otManager.ShowAll(False)
                SetDBFolderContent(selNode.Parent.Text & " \ " & selNode.Text, it.Path, it.BrandName, it.BrandPath)
                lastNode = selNode
                selNode.Expand()

            ElseIf selNode.Tag.ToString = "prodgroup" Then
                ' Siblings are compared by Text, so a sibling with the same text as the selected
                ' node stays expanded.
                For Each nd As DevComponents.AdvTree.Node In selNode.Parent.Nodes
                    If Not nd.Text = selNode.Text Then
                        nd.Collapse()
                    End If
                Next

                selNode.Expand()
                SetCloudPDMGroup(selNode)
            ElseIf selNode.Tag.ToString = "prodtype" Then
                selNode.Expand()
                SetProductTypeGallery(selNode)
            Else
                ' Any other tag just toggles the node open or closed.
                If selNode.Expanded Then
                    selNode.Collapse()
                Else
                    selNode.Expand()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Resetting lstSelection to "..." makes the next BrowseList selection load even if it has the
    ''' same text as before. EndUpdate closes a tree update batch such as the one tmrDBMode_Tick
    ''' opens.
    ''' </summary>
    Private Sub AdvTree1_NodeClick(sender As Object, e As DevComponents.AdvTree.TreeNodeMouseEventArgs) Handles AdvTree1.NodeClick
        lstSelection = "..."

        If e.Node.Expanded Then
        Else
        End If

        If TypeOf e.Node.Tag Is VisualPublicProdData.brandItem Then
            If e.Node.Expanded Then
            End If
        End If

        AdvTree1.EndUpdate()
    End Sub

    ''' <summary>
    ''' Persists the view to settings and keeps it in m_StartupView; the cloud search box is enabled
    ''' only in the ABLContent view.
    ''' </summary>
    Private Sub SetCurrentView(ByVal view As StartUpView)
        Settings.Items.SelectedView = view
        m_StartupView = view
        txtCloudSearch.Enabled = view = StartUpView.ABLContent
    End Sub


    ''' <summary>
    ''' The second Multiselect assignment wins, so the dialog allows one file. It opens at the last
    ''' browse path, or at My Documents when none is stored. The tree selection is cleared first so
    ''' no tree view stays highlighted.
    ''' </summary>
    Public Sub SelectLocalFiles()
        Dim FDlg As New OpenFileDialog
        FDlg.Filter = "Photometric Files (*.ies, *.ldt, *.pho, *.prodpkg)|*.ies;*.ldt;*.pho;*.prodpkg;"
        FDlg.FilterIndex = 0
        FDlg.Multiselect = True
        FDlg.Title = "Select Photometric File..."
        FDlg.Multiselect = False
        If String.IsNullOrEmpty(m_LastBrowsePath) Then
            FDlg.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Else
            FDlg.InitialDirectory = m_LastBrowsePath
        End If
        AdvTree1.SelectedNode = Nothing
        If FDlg.ShowDialog <> Windows.Forms.DialogResult.Cancel AndAlso Not String.IsNullOrEmpty(FDlg.FileName) Then
            ' The extension test is lower-cased, so ".PRODPKG" also goes straight to
            ' SetLocalUVCFile. Other files open their whole folder with that file preselected.
            If FDlg.FileName.ToLower.EndsWith(".prodpkg") Then
                SetLocalUVCFile(FDlg.FileName)
            Else
                SetLocalFilesByFolder(IO.Path.GetDirectoryName(FDlg.FileName), FDlg.FileName)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the folder in both the settings and m_LastBrowsePath, so the next SelectLocalFiles
    ''' starts there. "Loading folder..." shows while FillBrowseList runs, then the caption becomes
    ''' the path with the item count, e.g. "C:\Photometry (8)".
    ''' </summary>
    Private Sub SetLocalFilesByFolder(ByVal path As String, ByVal selectedFile As String)
        ClearBrowseUI()
        Settings.Items.LastBrowsePath = path
        m_LastBrowsePath = path
        SetCurrentView(StartUpView.LocalFolder)
        SwitchViewTab(Views.Browse)
        UISetBrowseCaption("Loading folder...")
        FillBrowseList(path, BrowseList, False, selectedFile)
        UISetBrowseCaption(path, BrowseList.Items.Count)
        BrowseList.Sort()
        ' Sort runs before indexing, so selIndex must refer to the sorted order. _ControlDown is set
        ' only around the programmatic selection. The change handler is then called directly to
        ' load the selected file.
        If BrowseList.Items.Count > 0 AndAlso selIndex >= 0 Then
            _ControlDown = True
            BrowseList.Items(selIndex).Selected = True
            BrowseList.FocusedItem = BrowseList.Items(selIndex)
            _ControlDown = False
            BrowseList_SelectedIndexChanged(BrowseList, Nothing)
            BrowseList.EnsureVisible(selIndex)
        End If

    End Sub

    ''' <summary>
    ''' Builds a single PhotometricItem, replaces SelectedItems with it, and calls btnOK_Click
    ''' directly as if OK had been pressed. For "C:\x\A100.prodpkg", both FileNameOnly and LumCat
    ''' become "A100".
    ''' </summary>
    Private Sub SetLocalUVCFile(ByVal [file] As String)
        Dim it As New PhotometricItem

        it.fileSource = FileSources.localFile
        it.FileNameOnly = IO.Path.GetFileNameWithoutExtension([file])
        it.LumCat = it.FileNameOnly
        it.File = [file]
        SelectedItems.Clear()
        SelectedItems.Add(it)
        btnOK_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Resets the browse side to an empty list with the clear and update links hidden, no preview,
    ''' and the Browse tab showing.
    ''' </summary>
    Public Sub ClearBrowseUI()
        BrowseList.Items.Clear()
        lnkClearAll.Visible = False
        lnkShowUpdateSettings.Visible = False
        otManager.ShowAll(False)
        ClearPreview()
        SwitchViewTab(Views.Browse)
    End Sub


    ''' <summary>
    ''' Ignores changes while a switch is pending. Otherwise it disables the switch, shows the
    ''' AppStarting cursor, and defers the work to tmrDBMode after 1000 ms so the UI repaints first.
    ''' </summary>
    Private Sub swCloudSwitcher_ValueChanged(sender As Object, e As EventArgs) Handles swCloudSwitcher.ValueChanged
        If _UpdatesInit Then Exit Sub
        swCloudSwitcher.Enabled = False
        Me.tmrDBMode.Interval = 1000
        Cursor = Cursors.AppStarting
        _UpdatesInit = True
        Application.DoEvents()
        tmrDBMode.Enabled = True
    End Sub


    ''' <summary>
    ''' Runs once per switch because it disables its own timer straight away. The Click subscription
    ''' is removed while the tree is cleared and rebuilt, and added back at the end. _UpdatesInit is
    ''' cleared only after SwitchModes returns, and the thumbnail panel is scrolled back to the top.
    ''' </summary>
    Private Sub tmrDBMode_Tick(sender As Object, e As EventArgs) Handles tmrDBMode.Tick
        RemoveHandler swCloudSwitcher.Click, AddressOf swCloudSwitcher_ValueChanged
        tmrDBMode.Enabled = False
        _UpdatesInit = True
        Application.DoEvents()
        AdvTree1.BeginUpdate()
        AdvTree1.Nodes.Clear()
        SwitchModes(swCloudSwitcher.Value)
        swCloudSwitcher.Enabled = True
        _UpdatesInit = False
        itPnlThumbnails.AutoScroll = True
        itPnlThumbnails.AutoScrollPosition = New Point(0, 0)
        AddHandler swCloudSwitcher.Click, AddressOf swCloudSwitcher_ValueChanged
    End Sub

    ''' <summary>
    ''' mode is set explicitly only for local; for cloud, the default value of dataModes is passed.
    ''' Both the form's settings and Settings are saved before SetUmbrellaContent runs, with the
    ''' caption dots animating meanwhile.
    ''' </summary>
    Public Sub SwitchModes(ByVal cloud As Boolean)
        Dim mode As ProductDataClient.dataModes = Nothing
        If Not cloud Then mode = ProductDataClient.dataModes.local
        UICaptionProgress(True)
        swCloudSwitcher.Enabled = False
        Settings.Items.UseCloudData = cloud
        cloudClient.SetDataMode(mode)
        SaveSettings()
        Settings.SaveSettings()
        SetUmbrellaContent()
        UICaptionProgress(False)
        swCloudSwitcher.Enabled = True
    End Sub

    ''' <summary>
    ''' A message without an exception is wrapped in a new Exception, so WarningBox1.Tag always
    ''' holds one for the "More Info" option. The box closes on its own after the 30 set as
    ''' AutoCloseTimeout, and the resize handler re-lays out the form around it.
    ''' </summary>
    Public Sub ShowError(ByVal mes As String, Optional ByVal ex As Exception = Nothing, Optional ByVal moreInfo As String = "")
        ToolTip1.SetToolTip(WarningBox1, mes)
        WarningBox1.Text = mes

        If IsNothing(ex) Then
            ex = New Exception(mes)
        End If

        WarningBox1.Tag = ex
        WarningBox1.Image = My.Resources.error16
        WarningBox1.OptionsButtonVisible = True
        WarningBox1.OptionsText = "More Info"
        WarningBox1.AutoCloseTimeout = 30
        WarningBox1.Show()
        WarningBox1.BringToFront()
        frmBrowseDialog_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Recurses through non-web nodes until it reaches webPageItem nodes; children of those are not
    ''' visited. Every image whose SeriesID equals the page's WebpageID is added to imageCache, and
    ''' a missing blob caches the empty64 placeholder.
    ''' </summary>
    Private Sub AddImageToNode(ByVal node As Node, ByVal images As VisualPublicProdData.ArrayOfImageItem)
        If TypeOf node.Tag Is VisualPublicProdData.webPageItem Then
            Dim it As VisualPublicProdData.webPageItem = node.Tag
            For Each image As VisualPublicProdData.imageItem In images
                If image.SeriesID = it.WebpageID Then
                    Dim l As New LocalImageItem
                    l.brandAcronym = it.BrandAcronym
                    l.SeriesID = it.WebpageID

                    If Not IsNothing(image.ImageBlob) Then
                        l.Image = IXRARIX.CloudServices.Common.Imaging.ToImage(image.ImageBlob)
                        ' A square thumbnail of treeThumbSize; the callback and data arguments are
                        ' Nothing and IntPtr.Zero as GetThumbnailImage requires.
                        node.Image = l.Image.GetThumbnailImage(treeThumbSize, treeThumbSize, Nothing, System.IntPtr.Zero)
                    Else
                        l.Image = My.Resources.empty64
                    End If
                    imageCache.Add(l)
                End If
            Next
            ' A node with no matching image, or only blob-less ones, gets the empty icon; the same
            ' image is used when expanded.
            If IsNothing(node.Image) Then
                node.Image = My.Resources.empty
            End If
            node.ImageExpanded = node.Image
        Else
            For Each nd In node.Nodes
                AddImageToNode(nd, images)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prepends at most four ancestors joined by " / " and stops before the root, which is never
    ''' included. Tree "Cloud &gt; BrandA &gt; Indoor &gt; Downlights" gives "BrandA / Indoor /
    ''' Downlights". A root node has no parent, so the Try ends and only its text is returned.
    ''' </summary>
    Private Function GetNavigationPath(ByVal selNode As Node) As String
        Dim s As String
        s = selNode.Text
        Try
            Dim prev As Node = selNode.Parent
            For j As Integer = 0 To 3
                If IsNothing(prev.Parent) Then
                    Exit For
                End If
                s = prev.Text & " / " & s
                prev = prev.Parent
            Next
        Catch ex As Exception
        End Try


        ' An empty ancestor text yields "A /  / B", which this collapses to "A / B".
        s = s.Replace("/  /", "/")
        Return s
    End Function

    ''' <summary>
    ''' Cloud mode reads two levels. A child with a String tag is a subgroup, shown under a "Section
    ''' / Sub" header with its web page children. Other children are web pages shown under one
    ''' section header. Local mode gives one header per product node and one family item per
    ''' grandchild.
    ''' </summary>
    Private Sub SetBrandGallery(ByVal selNode As Node)
        Try
            AdvTree1.SelectedNode = selNode
            selNode.Expand()
            selNode.EnsureVisible()
            UISetBrowseCaption(selNode.Text)
            otManager.ShowAll(False)
            ClearPreview()
            SwitchViewTab(Views.Thumbnails)
            itPnlThumbnails.Items.Clear()
            itPnlThumbnails.BeginUpdate()
            itPnlThumbnails.HorizontalItemAlignment = eHorizontalItemsAlignment.Left
            itPnlThumbnails.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Horizontal


            If cloudClient.CurrentDataMode = ProductDataClient.dataModes.cloud Then
                For Each secNode As Node In selNode.Nodes
                    Dim c As Integer = 0
                    For Each nd As Node In secNode.Nodes
                        If TypeOf nd.Tag Is String Then
                            itPnlThumbnails.Items.Add(CreateHeaderItem(secNode.Text & " / " & nd.Text))

                            For Each nd1 As Node In nd.Nodes
                                Dim it As VisualPublicProdData.webPageItem = nd1.Tag
                                Dim img As Image = GetProductImage(it.WebpageID, it.BrandAcronym)
                                If Not IsNothing(img) Then
                                    itPnlThumbnails.Items.Add(CreateGalleryItem(it.WebpageName, img, it))
                                End If

                            Next

                        Else
                            Dim it As VisualPublicProdData.webPageItem = nd.Tag
                            ' Skipped nodes jump past the c increment, so the section header is
                            ' added before the first child actually shown. A subgroup child still
                            ' counts, though, so a section starting with a subgroup gets no plain
                            ' header.
                            If IsNothing(it) OrElse it.BrandAcronym.StartsWith("VL_") Then 'temporary test
                                Continue For
                            End If
                            Dim img As Image = GetProductImage(it.WebpageID, it.BrandAcronym)
                            If c = 0 Then
                                itPnlThumbnails.Items.Add(CreateHeaderItem(secNode.Text))
                            End If
                            ' Pages with no cached image are left out of the gallery rather than
                            ' shown blank.
                            If Not IsNothing(img) Then
                                itPnlThumbnails.Items.Add(CreateGalleryItem(it.WebpageName, img, it))
                            End If
                        End If
                        c += 1
                    Next
                Next

            Else
                lnkShowUpdateSettings.Visible = True
                For Each prodNode As Node In selNode.Nodes
                    itPnlThumbnails.Items.Add(CreateHeaderItem(prodNode.Text))
                    For Each prodgroupNode As Node In prodNode.Nodes
                        Dim it As LocalFamilyItem = prodgroupNode.Tag
                        itPnlThumbnails.Items.Add(CreateGalleryItem(it.Name, it.FamImage, it))
                    Next
                Next

            End If
            RefreshGallery()
        Catch ex As Exception
            ShowError("Cannot set brand gallery.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Covers a single level, unlike SetBrandGallery. Cloud pages without a cached image are
    ''' omitted, while local families are all shown. The caption is set again after RefreshGallery
    ''' so the navigation path is the last text written.
    ''' </summary>
    Private Sub SetProductTypeGallery(ByVal selNode As Node)
        Dim cap As String = GetNavigationPath(selNode)
        UISetBrowseCaption((cap))
        otManager.ShowAll(False)
        ClearPreview()
        SwitchViewTab(Views.Thumbnails)
        itPnlThumbnails.Items.Clear()
        itPnlThumbnails.BeginUpdate()
        itPnlThumbnails.HorizontalItemAlignment = eHorizontalItemsAlignment.Left
        If cloudClient.CurrentDataMode = ProductDataClient.dataModes.cloud Then
            For Each nd As Node In selNode.Nodes
                Dim it As VisualPublicProdData.webPageItem = nd.Tag
                Dim img As Image = GetProductImage(it.WebpageID, it.BrandAcronym)
                If Not IsNothing(img) Then
                    itPnlThumbnails.Items.Add(CreateGalleryItem(it.WebpageName, img, it))
                End If
            Next
        Else
            lnkShowUpdateSettings.Visible = True
            For Each prodgroupNode As Node In selNode.Nodes
                Dim it As LocalFamilyItem = prodgroupNode.Tag
                itPnlThumbnails.Items.Add(CreateGalleryItem(it.Name, it.FamImage, it))
            Next
        End If
        RefreshGallery()
        UISetBrowseCaption(GetNavigationPath(selNode))
    End Sub

    ''' <summary>
    ''' Prepares the caption and view and then calls SetBrandGallery, which repeats these steps and
    ''' also selects and expands the node; failures in either show the error box.
    ''' </summary>
    Private Sub SetCloudPDMGroup(ByVal selNode As Node)
        Try
            UISetBrowseCaption(selNode.Text)
            otManager.ShowAll(False)
            SwitchViewTab(Views.Thumbnails)
            ClearPreview()
            SetBrandGallery(selNode)
        Catch ex As Exception
            ShowError("Cannot set product group gallery.", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Does a linear search and returns the first entry matching both series ID and brand acronym,
    ''' or Nothing when the cache has none. Entries cached without a blob return the empty64
    ''' placeholder, so those pages still appear.
    ''' </summary>
    Private Function GetProductImage(ByVal seriesID As Integer, ByVal acronym As String) As Drawing.Image
        For Each cachedImage As LocalImageItem In imageCache
            If cachedImage.SeriesID = seriesID AndAlso cachedImage.brandAcronym = acronym Then
                Return cachedImage.Image
            End If
        Next

        Return Nothing
    End Function


    Private Sub SetBrandLogo(ByVal brand As LocalBrandItem)
    End Sub
End Class
