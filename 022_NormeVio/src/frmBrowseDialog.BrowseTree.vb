' Builds the browse dialog's navigation tree, first under a "Brightwave Fixtures" root and then as
' further top-level nodes. Brands come either from the cloud service (through GetBrandsAsync and
' GetBrandProdsAsync) or from a local brands XML file checked against installed databases. On-disk
' catalog folders, a Recent Selections entry and a local-file entry are added after the brands.
' The initContent flag separates the first build, which reopens the last-used brand from
' Settings.Items.LastBrand, from later rebuilds, which select the root node instead. m_StartupView
' decides whether the last brand or the last local folder is reopened.
Imports System.Runtime.InteropServices
Imports CYRINO.ProductSelection
Imports CYRINO.ProductSelection.cPS_Common
Imports IXRARIX.CloudServices
Imports System.Runtime.Remoting.Messaging
Imports ICSharpCode.SharpZipLib
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports LT.CHelpers
Imports System.Xml
Imports System.Globalization
Imports DevComponents
Imports CYRINO.ProductSelection.Classes
Imports LT.Geolocation
Imports CYRINO.Imaging
Imports DevComponents.AdvTree
Imports LT.Controls
Imports IXRARIX.CloudServices.VisualPublicProdData
Imports CYRINO.ProductSelection.cPS_Downloads

Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form


#Region "Content/Treeview"


#End Region

#Region "Content sources"

    ''' <summary>
    ''' Being an Async Sub, callers cannot await it; the UI thread resumes between the awaited cloud
    ''' calls, so the tree fills in stages.
    ''' </summary>
    Public Async Sub SetUmbrellaContent()
        Try
            ' Only the first four characters of VisualVersion are used: "2.15.3" gives 2.15, which
            ' is at least 2.12 and turns on showProdPackages, while "2.10.1" gives 2.1 and leaves
            ' it as it was. A version shorter than four characters throws in Substring, and the
            ' empty Catch ignores it.
            If Not String.IsNullOrEmpty(VisualVersion) Then
                Dim verString As String = VisualVersion.Substring(0, 4)
                If IsNumeric(verString) Then
                    Dim verNumber As Double = Double.Parse(verString)
                    If verNumber >= 2.12 Then showProdPackages = True
                End If
            End If
        Catch ex As Exception
        End Try

        Me.Cursor = Cursors.WaitCursor
        UISetBrowseCaption("Initialize content...", "")
        UICaptionProgress(True)
        Dim webConnect As Boolean = cloudClient.UseCloudData

        'Get treenodes
        AdvTree1.Nodes.Clear()
        Me.AdvTree1.Visible = True
        Me.txtCloudSearch.Visible = True
        ' ablNode is the parent of every brand node; its string tag "abl" identifies it, and it is
        ' selected after rebuilds.
        ablNode = New Node("Brightwave Fixtures")
        ablNode.Tag = "abl"
        ablNode.Expanded = True
        ablNode.Image = My.Resources.ABL16
        AdvTree1.Nodes.Add(ablNode)

        AdvTree1.ExpandButtonType = DevComponents.AdvTree.eExpandButtonType.Image
        AdvTree1.ExpandWidth = 1
        AdvTree1.Indent = 9
        AdvTree1.FullRowSelect = True

        ' Holds the node whose acronym matches Settings.Items.LastBrand; when several match, the
        ' last one found wins, and an admin group can replace a regular brand.
        Dim lastBrandNode As Node = Nothing
        ' Set once any cloud admin group is added; it then suppresses the scan of local catalog
        ' folders further down.
        Dim allLocalBrandsInstalled As Boolean = False
        If cloudClient.UseCloudData Then 'if using cloud get cloud data
            UISetBrowseCaption("Initialize cloud brands..", "")

            Try
                Dim resp As ArrayOfBrandItem
                resp = Await GetBrandsAsync()

                Dim objBrandNode As Node

                Dim adminBrandNode As Node
                ' A one-item response is treated as an error report whose BrandName carries the
                ' message, so an Unavailable node replaces the brand list.
                If resp.Count = 1 Then
                    ablNode.Nodes.Add(New Node("Unavailable"))
                    ablNode.Expand()
                    connManager.SetConnectionError("brand list", "Error getting brand list. " & resp(0).BrandName, Nothing)
                Else
                    For Each brand As brandItem In resp
                        ' Only luminaire brands flagged as available in Visual get nodes; the
                        ' "Loading..." child exists so the node shows an expand button before its
                        ' products are fetched.
                        If brand.isAvailableInVisual AndAlso brand.ProductType = ProductTypes.luminaire Then
                            objBrandNode = New Node(brand.BrandName)
                            objBrandNode.Tag = brand
                            objBrandNode.Image = My.Resources.folder_horizontal
                            objBrandNode.ImageExpanded = My.Resources.folder_horizontal_open
                            Dim bpnode = New Node("Loading...")
                            objBrandNode.Nodes.Add(bpnode)
                            ablNode.Nodes.Add(objBrandNode)

                            If brand.Acronym = Settings.Items.LastBrand Then
                                lastBrandNode = objBrandNode
                            End If
                        End If

                    Next

                End If

                Dim adminResp As ArrayOfBrandItem
                UISetBrowseCaption("Initialize cloud components..", "")
                ' Admin groups come from the "VL_PRODUCTS_GUV" list, and each group's own acronym
                ' is then queried for its sub-brands. The requests are awaited one by one, and the
                ' groups are placed at the tree root rather than under ablNode.
                adminResp = Await GetBrandProdsAsync("VL_PRODUCTS_GUV")

                For Each brand As brandItem In adminResp
                    If brand.isAvailableInVisual Then
                        adminBrandNode = New Node(brand.BrandName)
                        adminBrandNode.Tag = brand
                        adminBrandNode.Image = My.Resources.ABL16
                        adminBrandNode.ImageExpanded = My.Resources.ABL16
                        Dim bpnode As Node
                        For Each bp As brandItem In Await GetBrandProdsAsync(brand.Acronym)
                            objBrandNode = New Node(bp.BrandName)
                            objBrandNode.Tag = bp
                            objBrandNode.Image = My.Resources.folder_horizontal
                            objBrandNode.ImageExpanded = My.Resources.folder_horizontal_open
                            bpnode = New Node("Loading...")
                            objBrandNode.Nodes.Add(bpnode)
                            adminBrandNode.Nodes.Add(objBrandNode)
                        Next
                        If brand.Acronym = Settings.Items.LastBrand Then
                            lastBrandNode = adminBrandNode
                        End If
                        Me.AdvTree1.Nodes.Add(adminBrandNode)
                        allLocalBrandsInstalled = True
                    End If
                Next

                ' Or evaluates both sides; the caption is cleared when no remembered brand will be
                ' opened.
                If IsNothing(lastBrandNode) Or Settings.Items.LastBrand = "" Then
                    UISetBrowseCaption("", "")
                End If
            Catch ex As Exception
                ' Any failure in the cloud steps, including a missing response, is reported
                ' through connManager; nodes added before the failure stay in the tree.
                Me.connManager.SetConnectionError("brand list", "", ex)
            End Try

            ' The last brand is opened automatically only on the first build and only when the
            ' dialog starts in ABL content view.
            If Not IsNothing(lastBrandNode) AndAlso Not initContent AndAlso m_StartupView = StartUpView.ABLContent Then
                SetBrandContent_Cloud(lastBrandNode)
            End If
        Else
            'Get installed brands data
            UISetBrowseCaption("Initialize local brands..", "")
            'Use local brand.xml data to create treenodes
            Dim updatesAvailable As Boolean = False
            Dim updateAvailableCnt As Integer = 0
            Dim updatedCheckedCnt As Integer = 0
            Dim installedCnt As Integer = 0
            Dim elemName As String
            Dim isUpdateNagDue As Boolean
            Dim status As String
            Const strXMLFileName As String = "Brightwave Fixtures.xml"
            Dim strCulture As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US")
            Dim elemDateModified As String
            Dim strXMLFullPath As String

            ' Every child element of /brands in this file must carry name, acronym, datemodified
            ' and url attributes, because their Value is read without a check.
            strXMLFullPath = cDataBase.DBDirectory & strXMLFileName
            If System.IO.File.Exists(strXMLFullPath) Then
                Dim ablBrandsXML As New System.Xml.XmlDocument
                ablBrandsXML.Load(strXMLFullPath)
                Dim AblCategoriesxmlNode As System.Xml.XmlNode = ablBrandsXML.SelectSingleNode("/brands")
                For Each elemBrand As System.Xml.XmlNode In AblCategoriesxmlNode
                    elemName = elemBrand.Attributes("name").Value
                    Dim elemAcronym As String = elemBrand.Attributes("acronym").Value
                    elemDateModified = elemBrand.Attributes("datemodified").Value
                    status = ""
                    Dim brandNode As New Node(elemName)


                    Dim bp As New LocalBrandItem
                    bp.isTopLevel = False
                    bp.Name = elemName
                    bp.Acronym = elemAcronym
                    bp.URL = elemBrand.Attributes("url").Value
                    bp.Image = ReportWriter.GetImageFromXMLString(ReportWriter.GetElementValue("image", elemBrand))
                    ' Parsed with en-US rules. If parsing fails, only a log entry is written and
                    ' LatestDate keeps its default.
                    Dim dateStringToDBParse = elemBrand.Attributes("datemodified").Value
                    If dateStringToDBParse <> "" Then
                        Try
                            bp.LatestDate = Date.Parse(dateStringToDBParse, strCulture)
                        Catch ex As Exception
                            cLogging.LogMessageToFile("Date error or " & dateStringToDBParse, ex.Message)
                        End Try
                    End If

                    Dim dbExists As Boolean = cDataBase.DBExists(elemName)
                    cLogging.LogMessageToFile("dbExists", elemName)

                    ' A brand without a database still gets a child node, here labelled "Not
                    ' installed", so it can be expanded; both child kinds carry the tag "-1".
                    If Not dbExists Then
                        brandNode.Tooltip = "Not installed"

                        Dim dbNode As New Node(brandNode.Tooltip)
                        dbNode.Tag = "-1"
                        brandNode.Nodes.Add(dbNode)
                    Else
                        Dim dbNode As New Node("Loading...")
                        dbNode.Tag = "-1"
                        brandNode.Nodes.Add(dbNode)
                        bp.isInstalled = True
                    End If

                    cLogging.LogMessageToFile("Load UI node...", elemAcronym)

                    brandNode.Tag = bp
                    brandNode.Image = My.Resources.folder_horizontal
                    brandNode.ImageExpanded = My.Resources.folder_horizontal_open
                    ablNode.Nodes.Add(brandNode)

                    ' updatedCheckedCnt counts brands with no database; it only matters when no
                    ' brand at all is installed.
                    If Not cDataBase.DBExists(elemName) Then
                        status = "Products not installed"
                        updatedCheckedCnt += 1
                    Else

                        If bp.Acronym = Settings.Items.LastBrand Then
                            lastBrandNode = brandNode
                        End If
                        installedCnt += 1

                        Try
                            ' A failure here, for example unreadable database properties, is
                            ' counted as an update too, so such a brand still raises the notice.
                            Dim dbLatest As Date = cDataBase.GetDBProperties(elemName).DateCreated
                            ' This parse uses en-US rules, like the parse above. An
                            ' empty datemodified always counts as an update. Otherwise, an XML
                            ' date later than the database creation date means updates are
                            ' available.
                            If String.IsNullOrEmpty(elemDateModified) OrElse Date.Parse(elemDateModified, strCulture) > dbLatest Then
                                status = "Updates available"
                                updatesAvailable = True
                                updateAvailableCnt += 1
                            Else
                                status = "Products are up to date"
                            End If
                        Catch ex As Exception
                            status = "Products not installed"
                            updatesAvailable = True
                            updateAvailableCnt += 1
                        End Try

                    End If

                Next
            End If

            ' Unlike the cloud path, the local path opens the last brand on the first build
            ' whatever the startup view is.
            If Not IsNothing(lastBrandNode) AndAlso Not initContent Then
                SetBrandContent_Local(lastBrandNode)
            End If

            If IsNothing(lastBrandNode) Then UISetBrowseCaption("", "")

            ' When nothing is installed, the notice counts the uninstalled brands instead; for
            ' example, three uninstalled brands give "Product updates are available for 3 brands".
            If installedCnt = 0 Then
                'show default
                updateAvailableCnt = updatedCheckedCnt
            End If

            If updateAvailableCnt > 0 Then
                'show update notice
                lnkShowUpdateSettings.Text = String.Format("Product updates are available for {0} brands", updateAvailableCnt)

                ' Makes the wording singular for exactly one brand: "...for 1 brand".
                If updateAvailableCnt = 1 Then
                    lnkShowUpdateSettings.Text = lnkShowUpdateSettings.Text.Replace("brands", "brand")
                End If

                isUpdateNagDue = False
                If Not String.IsNullOrEmpty(Settings.Items.LastUpdateNagDate) Then
                    Dim lastUpdate As Date
                    If Date.TryParse(Settings.Items.LastUpdateNagDate, lastUpdate) Then
                        Dim span = Date.Now - lastUpdate
                        If span.Days >= Settings.Items.ChkProductUpdatesIncrement Then
                            isUpdateNagDue = True
                        End If
                    End If
                End If
                isUpdateNagDue = True
            End If

        End If

        ' On rebuilds this repaints the tree with the brand nodes, then suspends painting again
        ' until the EndUpdate after the fixed nodes are added.
        If Not initContent Then
            Me.AdvTree1.EndUpdate()
            Me.AdvTree1.BeginUpdate()
        End If

        'get umbrella groupings and add to tree
        If Not allLocalBrandsInstalled Then 'only get local brand catalog data if all brands not installed
            Dim cLocalVersion = cDataBase.DBDirectory & "catalogs\"
            Me.UpdateStatusMessage("Initialize catalogs...")
            Me.UICaptionProgress(True)
            If (System.IO.Directory.Exists(cLocalVersion)) Then
                Dim fileCount As Integer = 0
                For Each dirbrand As String In System.IO.Directory.GetDirectories(cLocalVersion)
                    Dim strLocalVersionFolder As String = cDataBase.GetLastDirectoryLevel(dirbrand)
                    ' Folders whose last path level contains "catalogs" are skipped.
                    If strLocalVersionFolder.Contains("catalogs") Then Continue For
                    ' A trailing backslash is added so file and folder names can be appended to
                    ' the path directly.
                    dirbrand += "\"
                    Me.UpdateStatusMessage("Initialize " & strLocalVersionFolder & "...")
                    Dim umbrellaROOT As New Node(strLocalVersionFolder)
                    umbrellaROOT.Image = My.Resources.ABL16

                    Dim r As New folderDBUmbrella
                    r.Path = dirbrand

                    umbrellaROOT.Tag = r

                    For Each dir As String In System.IO.Directory.GetDirectories(dirbrand)
                        dir += "\"
                        Dim lastDir As String = cDataBase.GetLastDirectoryLevel(dir)
                        Dim bpath As String = dirbrand & "info.xml"


                        Dim node As New Node(lastDir)
                        node.Image = My.Resources.folder_horizontal
                        node.ImageExpanded = My.Resources.folder_horizontal_open

                        Dim newBrand As New folderDBBrandItem
                        newBrand.BrandName = lastDir
                        newBrand.Path = dir
                        newBrand.BrandPath = dir

                        node.Tag = newBrand

                        For Each fl As String In IO.Directory.GetDirectories(newBrand.Path)
                            RecurseDirectory(fl, node, lastDir, dir)
                        Next

                        umbrellaROOT.Nodes.Add(node)
                    Next


                    Me.AdvTree1.Nodes.Add(umbrellaROOT)
                    fileCount += 1
                Next
            End If
        End If


        UpdateStatusMessage("Initialize recents...")
        Dim recentTitle As String = "Recent Selections"
        ' The count is shown only when non-zero; five recent files give "Recent Selections (5) ".
        Dim recentCnt = cRecent.CountRecentFiles()
        If recentCnt > 0 Then
            recentTitle &= " (" & recentCnt & ") "
        End If
        Dim recentsNode As Node = New Node(recentTitle)
        recentsNode.Image = My.Resources.gnome_document_open_recent
        recentsNode.ImageExpanded = My.Resources.gnome_document_open_recent
        ' The fixed entries use string tags ("recent", "local"), while brand and folder nodes
        ' carry objects as tags.
        recentsNode.Tag = "recent"

        AdvTree1.Nodes.Add(recentsNode)

        'Also show local browse
        Dim localdata As New Node("Select local file... ")
        localdata.Image = My.Resources.system_harddrive
        localdata.ImageExpanded = My.Resources.system_harddrive
        localdata.Tag = "local"

        AdvTree1.Nodes.Add(localdata)

        Me.AdvTree1.EndUpdate()

        ' On rebuilds the root brand node is selected; DoEvents first lets pending UI messages
        ' run.
        If initContent Then
            Application.DoEvents()
            Me.AdvTree1.EndUpdate()
            AdvTree1.SelectedNode = ablNode
            Me.AdvTree1.EndUpdate()
        End If

        Me.Cursor = Cursors.Default
        _UpdatesInit = False
        ' Marks the first build as done, so later calls skip auto-opening the last brand and
        ' select the root instead.
        initContent = True
        UpdateStatusMessage("")
        UICaptionProgress(False)

        ' In local-folder startup view, the last browsed folder is listed again if one was saved.
        If m_StartupView = StartUpView.LocalFolder Then
            If Not String.IsNullOrEmpty(m_LastBrowsePath) Then SetLocalFilesByFolder(m_LastBrowsePath, "")
        End If

    End Sub

    ''' <summary>
    ''' Calls the cloud web service with the application key and unwraps the brand array from the
    ''' response body; exceptions propagate to the caller's Try block.
    ''' </summary>
    Private Async Function GetBrandsAsync() As Task(Of ArrayOfBrandItem)
        Dim brandsResponse = Await cloudClient.wsClient.GetBrandsAsync(cloudClient.APPKEY)
        Return brandsResponse.Body.GetBrandsResult
    End Function


#End Region

End Class
