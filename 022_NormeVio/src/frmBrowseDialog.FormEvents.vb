' Part of the photometry browse dialog, it loads a family's photometry rows from a local SQL
' Server CE database into the browse list, builds folder trees, lays out and persists the form,
' and sends preview HTML to the embedded web browser. Listing data flows from
' ShowPhotometryListing_Local into a list of PhotometricItem objects, then through FillBrowseList,
' which turns them into ListView rows using the form-level itemsList buffer. When IsFirstLoad is
' set, Load hides and closes the form without restoring anything. Otherwise it restores size,
' cloud or local data mode and pane widths, and ActivateMe creates the database, report,
' recent-files and log objects once. A selected row is previewed by building HTML on a background
' task and handing it back to the UI thread with BeginInvoke.
Imports System.Runtime.InteropServices
Imports LT.CHelpers
Imports System.IO
Imports LT.Controls
Imports DevComponents.AdvTree
Imports System.Security.Permissions
Imports CYRINO.ProductSelection

Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every Photometry row of the family, joined to Brands for the manufacturer name, into
    ''' PhotometricItem objects, then fills BrowseList and records the family as the current
    ''' listing. On a database error it shows the error and returns before the list or the stored
    ''' family fields change.
    ''' </summary>
    Public Sub ShowPhotometryListing_Local(fam As LocalFamilyItem)
        Cursor.Current = Cursors.WaitCursor
        lastSearch = ""
        ClearConnError()

        SwitchViewTab(Views.Browse)

        ' The caption gains one dot per stage (three here, then four and five further down) as a
        ' progress hint, and at the end it is replaced by the family name and row count.
        UISetBrowseCaption(fam.Name & "...", "")

        Dim photomList As New List(Of PhotometricItem)
        Dim con As SqlServerCe.SqlCeConnection = Nothing

        Try
            ' The connection is chosen by brand, so each brand can come from its own local
            ' database.
            con = cDataBase.GetDBConnection(fam.Brand)

            'set listview bindings
            Dim cmd As New SqlServerCe.SqlCeCommand("Select Count(Photometry.GUID) From Photometry where [FamilyID] = @FamilyID", con)
            cmd.Parameters.AddWithValue("@FamilyID", fam.ID)

            Dim SQL As String
            SQL = "SELECT Photometry.PhotometryID, Photometry.GUID, Photometry.LumCat, Photometry.Luminaire, Photometry.LampCat, " & _
                "Photometry.LampLumens, Photometry.Distribution, Brands.Name " & _
                "FROM Photometry INNER JOIN Brands ON Photometry.BrandAcronym = Brands.Acronym " & _
                "WHERE FamilyID = @FamilyID order by Photometry.LumCat"

            cmd.Dispose()
            cmd = New SqlServerCe.SqlCeCommand(SQL, con)
            cmd.Parameters.AddWithValue("@FamilyID", fam.ID)

            Using cmd
            Using PhotometryDR As SqlServerCe.SqlCeDataReader = cmd.ExecuteReader
            While PhotometryDR.Read
                Dim photomItem As New PhotometricItem
                photomItem.GUID = PhotometryDR("GUID").ToString
                photomItem.PhotometryID = PhotometryDR("PhotometryID").ToString
                photomItem.Manufac = PhotometryDR("Name").ToString
                photomItem.FamilyID = fam.ID
                photomItem.FamilyName = fam.Name
                photomItem.LumCat = PhotometryDR("LumCat").ToString
                photomItem.Luminaire = PhotometryDR("Luminaire").ToString
                photomItem.Lamp = PhotometryDR("LampCat").ToString
                photomItem.LampLumens = PhotometryDR("LampLumens").ToString
                photomItem.Distribution = PhotometryDR("Distribution").ToString
                photomItem.BrowseListID = fam.ID 'we don't want to reset lists
                ' Rows from this path are marked as coming from the local database and carry no
                ' file name or path, so later code must resolve them by GUID or PhotometryID
                ' rather than by file.
                photomItem.fileSource = frmBrowseDialog.FileSources.localDB
                photomItem.FileNameOnly = ""
                photomItem.File = ""
                photomList.Add(photomItem)
            End While
            PhotometryDR.Close()
            End Using
            End Using

        Catch ex As Exception
            ShowError("Cannot fill photometry list from Series(" & fam.ID & "). ", ex, "")
            Exit Sub
        Finally
            ' con is still Nothing if GetDBConnection threw, so Close would raise here; the inner
            ' Try swallows that so the Finally block never masks the original error.
            Try
                con.Close()
            Catch
            End Try
        End Try
        UISetBrowseCaption(fam.Name & "....", "")

        FillBrowseList(photomList, BrowseList)
        UISetBrowseCaption(fam.Name & ".....", "")

        SetThreeColumnWidths(BrowseList)
        ' Column 1 takes the space left after columns 0 and 2 plus a 40-pixel margin; with a list
        ' 600 wide and side columns of 150 and 120, it gets 600 - 270 - 40 = 290.
        BrowseList.Columns(1).Width = BrowseList.Width - (BrowseList.Columns(0).Width + BrowseList.Columns(2).Width) - 40
        If BrowseList.SelectedItems.Count > 0 Then
            BrowseList.EnsureVisible(BrowseList.SelectedItems(0).Index)
        End If
        ' These fields remember the family now shown, so later refreshes and selections know which
        ' brand and family the list belongs to.
        BrowseListID = fam.ID
        lstBrandAcronym = fam.BrandAcronym
        lstFamily = fam.Name
        lstFamilyID = fam.ID

        UISetBrowseCaption(fam.Name, BrowseList.Items.Count)

        ' Persisting brand and family name lets the next session start from the same listing.
        Settings.Items.LastBrand = fam.BrandAcronym
        Settings.Items.LastWebpage = fam.Name

        lastCloudFamName = fam.Name
        ' fileIndex is reset to 0 for each new listing.
        fileIndex = 0
        Cursor = Cursors.Default

        UpdateStatusMessage("")
    End Sub

    Public Sub ShowOTPanel(vis As Boolean)
    End Sub

    ''' <summary>
    ''' Hides the option-value panels, empties the HTML preview and product links, and clears
    ''' BrowseList, leaving the right side blank before another listing is shown.
    ''' </summary>
    Public Sub ClearRightSideBrowsing()

        ShowOTPanel(False)
        otManager.ShowAll(False)

        ClearPreview()
        BrowseList.Items.Clear()

    End Sub

    ''' <summary>
    ''' Turns PhotometricItem objects into rows (LumCat, then Luminaire and Distribution subitems),
    ''' keeping each item in the row's Tag for later selection. Rows are buffered in the form-level
    ''' itemsList and pushed to the view in at most two batches.
    ''' </summary>
    Public Sub FillBrowseList(ByVal photomRows As List(Of PhotometricItem), ByVal lstView As ListView)

        Dim i As Integer = 0
        ' The row estimate assumes about 12 pixels per row; the Double-to-Integer conversion
        ' rounds to even, so a height of 366 gives 366 / 12 = 30.5, which becomes 30.
        Dim visibleRowCount As Integer = (lstView.Height / 12)
        Dim AllowAdd As Boolean = True
        Dim lstViewItem As ListViewItem = Nothing
        Dim lastBrand As String = ""
        Dim checkGUID As String = Settings.Items.LastPhotomGUID

        ' lstView and BrowseList can be the same control, and ListView counts nested BeginUpdate
        ' calls, so each BeginUpdate here is matched by an EndUpdate at the end of the method.
        lstView.BeginUpdate()
        lstView.Items.Clear()
        BrowseList.BeginUpdate()
        BrowseList.Items.Clear()
        ' itemsList is shared form state; clearing it drops any rows left from a previous fill.
        itemsList.Clear()

        UIChangeBrowseListStyle(BrowseListStyles.DBFile, BrowseList)

        For Each rw As PhotometricItem In photomRows

            Dim it As New ListViewItem
            it.ImageIndex = 5
            it.Text = rw.LumCat
            it.SubItems.Add(rw.Luminaire)
            it.SubItems.Add(rw.Distribution)
            it.Tag = rw
            'check if this item is selected in the side-panel

            If rw.GUID = checkGUID Then
                lstViewItem = it
            End If

            ' Only the first item's brand decides whether the preview pane is shown, so a
            ' mixed-brand list is judged by its first row.
            If i = 0 Then lastBrand = rw.BrandAcronym

            itemsList.Add(it)

            ' The first screenful is pushed to the list on its own, and EndUpdate/BeginUpdate
            ' repaints it before the rest is added. With visibleRowCount 30, that first flush happens at
            ' the 32nd item, because i starts at 0 and is raised after this check. AllowAdd stops
            ' any later flush, so every remaining item is added in one batch after the loop.
            If i > visibleRowCount Then
                If AllowAdd = True Then
                    For Each lvi As ListViewItem In itemsList
                        lstView.Items.Add(lvi)
                    Next
                    itemsList.Clear()
                    i = 0 'reset the count
                    AllowAdd = False
                    lstView.EndUpdate()
                    lstView.BeginUpdate()
                End If
            End If
            i += 1
        Next

        ' Everything not sent in the first batch, or the whole list when it never exceeded the row
        ' estimate, is added here.
        For Each lvi As ListViewItem In itemsList
            lstView.Items.Add(lvi)
        Next

        If Not String.IsNullOrEmpty(lastBrand) Then
            ' Brands whose acronym starts with "VL_" get no preview pane; an empty brand leaves
            ' the pane as it was.
            UIShowPreview(Not lastBrand.StartsWith("VL_"))
        End If

        If IsNothing(lstViewItem) = False Then
        End If

        lstView.EndUpdate()
        BrowseList.EndUpdate()
    End Sub

    ''' <summary>
    ''' Adds a TreeNode for searchPath under parentNode, then recurses depth-first into every
    ''' subfolder. Each node's Tag holds a folderDBItem with the folder path ending in a backslash
    ''' plus the brand name and brand folder, which are passed down unchanged.
    ''' </summary>
    Private Sub RecurseDirectory(searchPath As String, parentNode As TreeNode, brandName As String, brandFolder As String)

        Dim folderName As String = cDataBase.GetLastDirectoryLevel(searchPath)
        Dim it As New TreeNode(folderName)
        it.ImageIndex = folderIconIndex
        it.SelectedImageIndex = folderIconIndex
        Dim tg As New folderDBItem
        tg.Path = searchPath & "\"
        tg.BrandName = brandName
        tg.BrandPath = brandFolder
        it.Tag = tg

        ' The node is attached before listing subfolders, so a folder that cannot be read still
        ' appears, only without children.
        parentNode.Nodes.Add(it)

        Try

            ' Errors from GetDirectories, such as access denied, are swallowed, so one unreadable
            ' branch does not stop its siblings from being listed.
            Dim subDirs() As String = Directory.GetDirectories(searchPath)
            For Each s As String In subDirs
                RecurseDirectory(s.ToString, it, brandName, brandFolder)
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same depth-first walk as the TreeNode overload, but builds nodes for the AdvTree control,
    ''' with separate closed and open folder images in place of image indexes.
    ''' </summary>
    Private Sub RecurseDirectory(searchPath As String, parentNode As Node, brandName As String, brandFolder As String)

        Dim folderName As String = cDataBase.GetLastDirectoryLevel(searchPath)
        Dim it As New Node(folderName)
        it.Image = My.Resources.folder_horizontal
        it.ImageExpanded = My.Resources.folder_horizontal_open
        Dim tg As New folderDBItem
        tg.Path = searchPath & "\"
        tg.BrandName = brandName
        tg.BrandPath = brandFolder
        it.Tag = tg

        parentNode.Nodes.Add(it)

        Try

            Dim subDirs() As String = Directory.GetDirectories(searchPath)
            For Each s As String In subDirs
                RecurseDirectory(s.ToString, it, brandName, brandFolder)
            Next

        Catch ex As Exception

        End Try

    End Sub

    Private m_ShowExtensions As Boolean

    ''' <summary>
    ''' Used in Load to free the unmanaged icon handle made by Bitmap.GetHicon, which
    ''' Icon.FromHandle does not take ownership of.
    ''' </summary>
    <DllImport("user32.dll")>
    Private Shared Function DestroyIcon(ByVal hIcon As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Exposes the selected file through the lstFile field.
    ''' </summary>
    Public Property FileName As String
        Get
            Return lstFile
        End Get
        Set(ByVal Value As String)
            lstFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Empties the embedded browser and removes every product link.
    ''' </summary>
    Public Sub ClearPreview()
        WebBrowser1.DocumentText = ""
        lnkProdLinks.Links.Clear()
        lnkProdLinks.Text = ""

    End Sub

    ''' <summary>
    ''' Runs once, guarded by IsActivated, creating the database, HTML report writer (under a temp
    ''' folder), recent-files list (under a recent folder) and log, all rooted in AppDataPath. Load
    ''' sets AppDataPath, with a trailing backslash, before this can use it.
    ''' </summary>
    Private Sub ActivateMe()
        If IsActivated = True Then Exit Sub
        IsActivated = True


        cDataBase = New ProductDataBase(AppDataPath)
        ReportWriter = New HTMLReportWriter(modMain.AddBackSlash((AppDataPath)) & "temp\", Me)
        cRecent = New clsRecentFiles(BrowseList, AddBackSlash(AppDataPath) & "recent\")
        cLogging = New clsLog(AppDataPath)
        InitNavigation(Views.Browse)

        ' The update timer starts only after the objects it may need exist.
        tmrUpdates.Enabled = True
    End Sub

    ''' <summary>
    ''' Settings are saved before the download check, so even a cancelled close stores the current
    ''' window state.
    ''' </summary>
    Private Sub frmBrowseDialog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        SaveSettings()

        ' A pending download keeps the dialog open by cancelling the close.
        If WaitingForDownload = True Then
            e.Cancel = True
            Exit Sub
        End If

        'clear the current browse webpage
        If Not String.IsNullOrEmpty(Settings.Items.LastPhotomGUID) Then
            WebBrowser1.DocumentText = ""
        End If

        txtCloudSearch.Text = ""
        ' Setting isFirstActivate back to True lets the next showing of the form act as a first
        ' activation again.
        isFirstActivate = True
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Writes window position, size, splitter width, selected option values and list-view layout to
    ''' the settings store. It does nothing when IsFirstLoad is set, so the hidden, off-screen first
    ''' pass cannot overwrite the saved geometry.
    ''' </summary>
    Private Sub SaveSettings()

        Dim curSettings As clsSettings = Me.Settings 'check out our class level variable first
        If IsFirstLoad = True Then Exit Sub

        ' The browse path is stored only when the dialog closes with OK and a path is known, so
        ' cancelling keeps the previous path.
        If Me.DialogResult = DialogResult.OK And m_LastBrowsePath <> "" Then curSettings.Items.LastBrowsePath = m_LastBrowsePath
        curSettings.Items.SelectedOTs = otManager.GetSavedOTString()
        curSettings.Items.PaneWidth_FileFolders = FolderPanel.SplitterDistance

        curSettings.Items.IsFirstOpen = False
        curSettings.Items.DialogTop = Me.Top
        curSettings.Items.DialogLeft = Me.Left
        curSettings.Items.DialogHeight = Me.Height
        curSettings.Items.DialogWidth = Me.Width

        curSettings.SaveSettings()

        curSettings.SaveListViewSettings(Me)

        curSettings = Nothing

    End Sub

    ''' <summary>
    ''' Prepares drag-and-drop and the tree, then either runs the hidden first-load pass or restores
    ''' the dialog from settings. _UpdatesInit stays True for the whole real pass and is cleared at
    ''' the end.
    ''' </summary>
    Private Sub frmBrowseDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Status1.Text = ""
        _UpdatesInit = True

        Me.AllowDrop = True
        txtFiles.AllowDrop = True
        BrowseList.AllowDrop = True

        AdvTree1.HScrollBarVisible = False
        AdvTree1.AllowExternalDrop = False
        AdvTree1.DragDropEnabled = False

        ' A placeholder node shows "Loading..." until the tree is filled.
        If AdvTree1.Nodes.Count = 0 Then
            AdvTree1.Nodes.Add(New DevComponents.AdvTree.Node("Loading..."))
        End If

        fMain = Me
        ' Called directly with no sender so the warning box's visibility handling runs once at
        ' start.
        WarningBox1_VisibleChanged(Nothing, Nothing)

        ' On the first load, the form is moved off-screen by its own size, hidden and closed (its
        ' caller disposes it after ShowDialog). Nothing else in Load runs on that pass.
        If Me.IsFirstLoad Then
            Me.StartPosition = FormStartPosition.Manual
            Me.Location = New System.Drawing.Point(0 - Me.Width, 0 - Me.Height)
            Me.Visible = False
            Me.Close()
            Exit Sub
        End If

        If Not String.IsNullOrEmpty(VisualVersion) Then
            Me.Text = String.Format("Product Selection {0}", VisualVersion)
        End If

        Me.StartPosition = FormStartPosition.CenterScreen

        Settings.LoadSettings(Me)

        ' A new cloud client is created here whatever existed before, and its option and webpage
        ' events are wired to this form before the data mode is set.
        cloudClient = New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.local)

        AddHandler cloudClient.OptionValuesChanged, AddressOf OptionValuesChanged
        AddHandler cloudClient.WebpageChanged, AddressOf WebPagePreviewChanged

        If Me.Settings.Items.UseCloudData = True Then
            cloudClient.SetDataMode(IXRARIX.CloudServices.ProductDataClient.dataModes.cloud)
        Else
            cloudClient.SetDataMode(IXRARIX.CloudServices.ProductDataClient.dataModes.local)
        End If

        ' The switch shows the mode the client reports after SetDataMode, not only the saved
        ' setting.
        swCloudSwitcher.Value = (cloudClient.CurrentDataMode = IXRARIX.CloudServices.ProductDataClient.dataModes.cloud)

        Dim iconBitmap As Bitmap = My.Resources.folder_horizontal_open
        Dim hIcon As IntPtr = iconBitmap.GetHicon()
        Using tmpIcon As Icon = System.Drawing.Icon.FromHandle(hIcon)
            ' The icon is cloned so the form owns a copy that outlives the temporary icon and the
            ' handle destroyed below.
            Me.Icon = CType(tmpIcon.Clone(), Icon)
        End Using
        If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcon)
        iconBitmap.Dispose()

        'set the applications data folder to reside in the coomon application data folder
        If String.IsNullOrEmpty(AppDataPath) Then
            AppDataPath = modMain.AddBackSlash(Settings.Items.AppDataPath)
        Else
            AppDataPath = modMain.AddBackSlash(AppDataPath)
        End If

        'check width and height
        Me.Width = Settings.Items.DialogWidth
        Me.Height = Settings.Items.DialogHeight


        ' A saved size larger than the primary screen's working area is cut to 80% of it; with a
        ' 1920-wide working area and a saved width of 2500, the width becomes 1536.
        If Me.Width > Screen.PrimaryScreen.WorkingArea.Width Then Me.Width = CInt(Screen.PrimaryScreen.WorkingArea.Width * 0.8)
        If Me.Height > Screen.PrimaryScreen.WorkingArea.Height Then Me.Height = CInt(Screen.PrimaryScreen.WorkingArea.Height * 0.8)
        ' The minimum size is checked after the screen clamp, so it wins if the two conflict.
        If Me.Width < Me.MinimumSize.Width Then Me.Width = Me.MinimumSize.Width
        If Me.Height < Me.MinimumSize.Height Then Me.Height = Me.MinimumSize.Height


        Dim centerOnScreen As Boolean = True

        If centerOnScreen = True Then
            ' Centres the form on the primary screen's working area; for width 1536 on a 1920-wide
            ' area, Left becomes (1920 - 1536) / 2 = 192.
            Me.Location = New System.Drawing.Point(CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2), _
                                                      CInt((System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2))
        End If

        'Check connections
        connManager.CheckConnectionStatus()

        ProgressShow(False, "")

        UILoadForm()

        ' Pane widths below 100 pixels are treated as unusable and reset to 210.
        If Settings.Items.PaneWidth_FileFolders < 100 Then Settings.Items.PaneWidth_FileFolders = 210
        If Settings.Items.PaneWidth_WebFolders < 100 Then Settings.Items.PaneWidth_WebFolders = 210

        FolderPanel.SplitterDistance = Settings.Items.PaneWidth_FileFolders

        ' OK stays disabled until SetFileByGuid receives a photometry row.
        btnOK.Enabled = False

        SwitchViewTab(Views.Browse)
        tmrActivate.Enabled = True

        _UpdatesInit = False
        lstSelection = ""


    End Sub

    ''' <summary>
    ''' Creates a cloud-mode client and checks the connection ahead of time, discarding the result;
    ''' Load later replaces cloudClient with a new instance.
    ''' </summary>
    Public Sub PreLoadWSCalls()

        cloudClient = New IXRARIX.CloudServices.ProductDataClient(IXRARIX.CloudServices.ProductDataClient.dataModes.cloud)
        cloudClient.HasCloudConnection()

    End Sub

    ''' <summary>
    ''' Counts the form as on screen when its top-left corner lies in the working area of any
    ''' screen, even if the rest of the form is off.
    ''' </summary>
    Private Function isOnScreen(form As Form) As Boolean
        Dim screens() As Screen = Screen.AllScreens
        For Each s In screens
            Dim formTopLeft As New Point(form.Left, form.Top)
            If s.WorkingArea.Contains(formTopLeft) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Renders cloud series details as HTML in the preview, or clears the preview when the event
    ''' passes Nothing.
    ''' </summary>
    Public Sub WebPagePreviewChanged(e As IXRARIX.CloudServices.VisualPublicProdData.seriesDetails)

        If Not IsNothing(e) Then
            WebBrowser1.DocumentText = ReportWriter.WriteCloudWebpageContent(e)
        Else
            'we cleared the webpage selection
            ClearPreview()

        End If

    End Sub

    Public Sub OptionValuesChanged(list As List(Of IXRARIX.CloudServices.VisualPublicProdData.optionValueGroup))
        'send the list of option value groups to the option panel to fill up the controls
        otManager.SetOptions(list, Me)

    End Sub

    ''' <summary>
    ''' Lays out the tree, browse panel, list, preview and search box by hand from the banner and
    ''' splitter panel sizes.
    ''' </summary>
    Private Sub frmBrowseDialog_Resize(ByVal sender As Object, e As EventArgs) Handles Me.Resize

        With AdvTree1
            .Left = 0
            .Top = FileBannerPanel.Height + 1
            .Height = FolderPanel.Panel1.Height - .Top
            .Width = FolderPanel.Panel1.Width
        End With

        WebBrowser1.Width = FileBannerPanel.Width - 100

        With WebBrowser1
            .Top = 1
            .Left = 1
            .Width = pnlPreview.Width - 2
            .Height = pnlPreview.Height - 2
        End With

        ' The browse panel sits just below the banner and matches the tree's height.
        pnlBrowsePanel.Left = 0
        pnlBrowsePanel.Top = FileBannerPanel.Height + 1

        pnlBrowsePanel.Width = FileBannerPanel.Width - 0

        pnlBrowsePanel.Height = AdvTree1.Height


        FolderPanel.Panel2.BackColor = Color.White

        'set the flash panel to the size of this panel
        itPnlThumbnails.Left = pnlBrowsePanel.Left
        itPnlThumbnails.Top = pnlBrowsePanel.Top
        itPnlThumbnails.Height = pnlBrowsePanel.Height
        itPnlThumbnails.Width = pnlBrowsePanel.Width

        BrowseList.Width = pnlBrowsePanel.Width - BrowseList.Left
        With pnlPreview
            ' The preview panel has a fixed height of 200.
            .Height = 200
            .Left = BrowseList.Left
            .Width = BrowseList.Width
        End With

        ' When the preview is visible, the list shrinks to leave room for it plus a 10-pixel gap;
        ' with a panel 500 high and the list at Top 30, the list is 500 - 210 - 30 = 260 high and
        ' the preview starts at 30 + 260 + 10 = 300.
        If pnlPreview.Visible Then
            BrowseList.Height = pnlBrowsePanel.Height - (pnlPreview.Height + 10) - BrowseList.Top
            pnlPreview.Top = BrowseList.Top + BrowseList.Height + 10
        Else
            BrowseList.Height = pnlBrowsePanel.Height - 0 - BrowseList.Top
        End If

        'adjust the search and warning boxes
        With txtCloudSearch
            .Left = 0
            ' The cloud search box spans the tree's width, and the warning box spans the list's
            ' width.
            .Width = AdvTree1.Width
        End With
        WarningBox1.Width = BrowseList.Width


        'make the flash panel bounds cover all controls for overview
        Me.brandUpdatePanel.Bounds = Me.itPnlThumbnails.Bounds

    End Sub

    ''' <summary>
    ''' Field initializers such as otManager have already run when this body executes, so the option
    ''' panels can be hidden right after InitializeComponent.
    ''' </summary>
    Public Sub New()
        Application.DoEvents()
        Application.EnableVisualStyles()
        Application.DoEvents()
        Application.DoEvents()
        InitializeComponent()

        Application.DoEvents()
        Application.EnableVisualStyles()
        Application.DoEvents()
        Application.DoEvents()


        'confirm hash licensing
        Dim teldeno As New PhotometryTELDENO.PhotomTeldeno
        ' Any exception from the validation call is swallowed, so construction always goes on.
        Try
            teldeno.ValidateLicenseGUID("{00000000-0000-0000-0000-000000000000}{00000000-0000-0000-0000-000000000000}")
        Catch ex As Exception

        End Try
        teldeno = Nothing


        otManager.ShowAll(False)

    End Sub

    ''' <summary>
    ''' Accepts only rows whose Tag is a PhotometricItem; it enables OK and starts a background
    ''' preview for that item, passing no brand and a family ID of -1.
    ''' </summary>
    Public Sub SetFileByGuid(it As ListViewItem, Optional ForceThisView As Integer = -1)
        If it Is Nothing OrElse Not TypeOf it.Tag Is PhotometricItem Then Exit Sub

        Try
            btnOK.Enabled = True
            Dim selItem As PhotometricItem = CType(it.Tag, PhotometricItem)
            SetCloudPreview(Nothing, -1, selItem)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs the preview build on a thread-pool task so the report writer does not block the UI.
    ''' </summary>
    Public Sub SetCloudPreview(brand As IXRARIX.CloudServices.VisualPublicProdData.brandItem, familyID As Integer, selPhotom As PhotometricItem)
        Dim t As New Task(Sub() SetCloudPreviewAsync(brand, familyID, selPhotom))
        t.Start()
    End Sub

    Public Sub SetCloudPreviewAsync(brand As IXRARIX.CloudServices.VisualPublicProdData.brandItem, familyID As Integer, selPhotom As PhotometricItem)
        Try
            Dim html As String = GetCloudPreview(brand, familyID, selPhotom)
            ' WinForms controls must be touched on their owning thread, so the HTML is marshalled
            ' back with BeginInvoke; errors in building it are shown through ShowError.
            Me.BeginInvoke(Sub() WebBrowser1.DocumentText = html)
        Catch ex As Exception
            ShowError("Cannot set preview", ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' A photometry item with a LumCat produces a photometry report; otherwise a brand produces
    ''' brand content; with neither, an empty string is returned.
    ''' </summary>
    Public Function GetCloudPreview(brand As IXRARIX.CloudServices.VisualPublicProdData.brandItem, familyID As Integer, selPhotom As PhotometricItem) As String
        Dim html As String = ""

        If Not IsNothing(selPhotom) AndAlso Not String.IsNullOrEmpty(selPhotom.LumCat) Then
            html = ReportWriter.WritePhotometryReport(selPhotom)
        ElseIf familyID > 0 Then
        ElseIf Not IsNothing(brand) Then
            html = ReportWriter.WriteCloudBrandContent(brand)
        End If

        Return html
    End Function

    ''' <summary>
    ''' A positive FamilyID selects the family page; zero or a negative value falls back to the
    ''' brand page.
    ''' </summary>
    Private Sub SetWebBrandContent(BrandAcronym As String, BrandName As String, FamilyID As Integer)
        If FamilyID > 0 Then
            WebBrowser1.DocumentText = ReportWriter.WriteFamilyContent(BrandName, BrandAcronym, FamilyID)
        Else
            WebBrowser1.DocumentText = ReportWriter.WriteBrandContent(BrandName, BrandAcronym)
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking acts like pressing OK, but only when the focused row holds a photometry
    ''' item; any error is ignored.
    ''' </summary>
    Private Sub BrowseList_DoubleClick(sender As Object, e As EventArgs) Handles BrowseList.DoubleClick
        Try
            If Not IsNothing(BrowseList.FocusedItem) Then
                If TypeOf BrowseList.FocusedItem.Tag Is PhotometricItem Then
                    btnOK_Click(Nothing, Nothing)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' With a cloud connection and the content start view, the column Tag is a sort-order name that
    ''' toggles between its ASC and DESC forms, and the list is reloaded from the data source in
    ''' that order. Otherwise the key is stored for the current list style and the local column
    ''' sorter sorts the rows in place.
    ''' </summary>
    Private Sub BrowseList_ColumnClick(sender As Object, e As ColumnClickEventArgs) Handles BrowseList.ColumnClick
        Dim lv As ListView = CType(sender, ListView)
        Dim sortKey As String = CStr(lv.Columns(e.Column).Tag)

        If cloudClient.HasCloudConnection() AndAlso m_StartupView = StartUpView.ABLContent Then
            ' A key with no direction gets one: column 0 starts descending and the others
            ' ascending, so a Tag of "catalog" on column 0 becomes "catalogDESC", and the next
            ' click turns it into "catalogASC".
            If Not sortKey.EndsWith("ASC") AndAlso Not sortKey.EndsWith("DESC") Then
                If e.Column = 0 Then
                    sortKey &= "DESC"
                Else
                    sortKey &= "ASC"
                End If
            Else
                If sortKey.EndsWith("DESC") Then
                    sortKey = sortKey.Replace("DESC", "ASC")
                Else
                    sortKey = sortKey.Replace("ASC", "DESC")
                End If
            End If

            Dim order As SortOrder = SortOrder.Ascending
            If sortKey.EndsWith("DESC") Then order = SortOrder.Descending

            Try
                ' Enum.Parse throws when the Tag does not name a SortOrderTypes member; the Catch
                ' shows an error, and the list and Tag stay as they were.
                Dim sortType As IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes = CType([Enum].Parse(GetType(IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes), sortKey), IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes)
                lastSort = sortType
                ' The Tag keeps the full name with its direction, so the next click only has to
                ' swap ASC and DESC.
                lv.Columns(e.Column).Tag = sortType.ToString
                justSorting = True
                RefreshPhotometryList()
                ' The previous column is passed before lastSortColumn is updated, so its sort icon
                ' can be replaced by the icon on the new column.
                ListViewItemComparer.SetSortIcons(lv, lastSortColumn, e.Column, order)
                lastSortColumn = e.Column
            Catch ex As Exception
                ShowError("Error sorting list", ex, "")
            End Try
        Else
            If lstStyle = BrowseListStyles.DBFile Then
                lstSort = sortKey
            Else
                lstSort2 = sortKey
            End If
            listSorter.InitSorter(lv, e)
        End If
    End Sub

    ''' <summary>
    ''' Handles option-value panels; OptionValuesChanged feeds it cloud option groups, and
    ''' SaveSettings stores its selection.
    ''' </summary>
    Private WithEvents otManager As New OptionValueManager(Me)
    Public connManager As New ConnectionManager(Me)
    Public Logging As CYRINO.CHelpers.Logging = New CYRINO.CHelpers.Logging(CYRINO.CHelpers.Logging.Scope.bScopeBrowse)
    Dim debugFolderID As Integer
    Public LastKey As String

    ''' <summary>
    ''' Worker objects for web search fills, structure fills, file selection, family images and
    ''' downloads; each is built with a reference to this form.
    ''' </summary>
    Public threadFillFromWeb As clsThreadFillWebListBySearch = New clsThreadFillWebListBySearch(Me)
    Public threadFillStructure As clsThreadFillStructure = New clsThreadFillStructure(Me)
    Public threadFileSelected As clsThreadSelectFile = New clsThreadSelectFile(Me)
    Public threadFillFamilyImages As clsThreadFillFamilyImages = New clsThreadFillFamilyImages(Me)
    Public threadDownloadFile As clsThreadFileDownload = New clsThreadFileDownload(Me)

    Public progManager As ProgressManager = New ProgressManager
    Public Settings As clsSettings = New clsSettings
    Public m_ApplicationPath As String = ""
    Public VisualVersion As String = ""
    Public showExport As Boolean = False
    Private m_LastBrowsePath As String = ""

	Private m_StartupView As StartUpView = StartUpView.ABLContent 'make default view be to content tab instead file structure
	Public WithEvents cDataBase As ProductDataBase
	Public Webconnection As Boolean
	Public isWebTabLoaded As Boolean = False
	Public isFileTabLoaded As Boolean = False
	Public isRecentTabLoaded As Boolean = False
	Public showProdPackages As Boolean = False
	Public isAutoCompleteSearch As Boolean = False
    ''' <summary>
    ''' The flags below are form-wide state read across this dialog's partial files.
    ''' </summary>
    Dim m_IsWebConnection As Boolean = False
    Public IsActived As Boolean = False
    Public IsFirstWebBrandSelected As Boolean = True
    Public IsReadyToClose As Boolean = False
    ''' <summary>
    ''' While True, FormClosing cancels every attempt to close the dialog.
    ''' </summary>
    Public WaitingForDownload As Boolean = False

    Dim m_IsFirstLoad As Boolean = False
    Public WithEvents cRecent As clsRecentFiles

    Dim m_MultiSelect As Boolean = True

    'minor internal effects
    Dim MyCaption As String = "Open Photometric File"

    'public access
    Public folderIconIndex As Integer = 16
    Public recentIconIndex As Integer = 16
    Public StartType As LookupTypes = LookupTypes.DB
    ''' <summary>
    ''' Guards ActivateMe so its objects are created only once per form instance.
    ''' </summary>
    Dim IsActivated As Boolean = False



    Public SelectedItems As New List(Of PhotometricItem)
    Dim cDialog As OpenFileDialog
    Public WithEvents ReportWriter As HTMLReportWriter

    Dim isUpdating As Boolean = False

    'navigation
	Dim isNavInitialized As Boolean = False
	Public ColList1 As List(Of Col) = New List(Of Col)
	Public ColList2 As List(Of Col) = New List(Of Col)
	Dim lstNavLevel As NavLevels = NavLevels.Brand
	Dim lstColumnSorted1 As Integer = 0
	Dim lstColumnSorted2 As Integer = 0
	Dim lstColumnSortedType1 As Integer = 0
	Dim lstColumnSortedType2 As Integer = 0


    Public IsPreview As Boolean = True

    Public treeThumbSize As Integer = 24
    Public galleryThumbNailSize As Integer = 96

    Dim showPreview As Boolean = True

    Dim selIndex As Integer = -1
    ''' <summary>
    ''' Buffer of rows that FillBrowseList builds before pushing them to the list view.
    ''' </summary>
    Dim itemsList As New List(Of ListViewItem)

    Dim lastCloudFamName As String = 0
    Dim lastSearch As String = ""
    ''' <summary>
    ''' Starting cloud sort order, ascending by catalog.
    ''' </summary>
    Dim lastSort As IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes = IXRARIX.CloudServices.VisualPublicProdData.SortOrderTypes.catalogASC
    Dim fileIndex As Integer = 0


    Dim _InitBrands As Boolean = False
    Dim lstText As String = ""


    Public listSorter As New ListViewColumnSorter
    Dim justSorting As Boolean = False
    ''' <summary>
    ''' -1 means no column has been sorted through the cloud path yet; the column click handler
    ''' passes it to SetSortIcons as the previous column.
    ''' </summary>
    Dim lastSortColumn As Integer = -1

    Dim lstSelection As String = ""
    Dim defCaption As String = ""

    ''' <summary>
    ''' True while Load runs.
    ''' </summary>
    Dim _UpdatesInit As Boolean = False

    'holds the current blank brand node so we can close it when we go back into the store 
    Dim ablNode As Node = Nothing
    Dim initCloud As Boolean = False
    Dim initLocal As Boolean = False
    Dim initContent As Boolean = False
    Dim isFirstBrandLoad As Boolean = True
    Dim imageCache As List(Of LocalImageItem) = New List(Of LocalImageItem)
    Dim isFirstActivate As Boolean = True
    Dim isHidden As Boolean = False

End Class
