Imports System.IO
Imports System.Drawing.Imaging
Imports System.Security.Cryptography
Imports Microsoft.InteropFormTools
Imports DevComponents.DotNetBar
Imports System.Runtime.InteropServices
Imports CYRINO.ProductSelection
Imports LT.CHelpers
Imports ICSharpCode
Imports IXRARIX.CloudServices
Imports IXRARIX.CloudServices.VisualPublicProdData

Partial Public Class frmBrowseDialog
    Inherits System.Windows.Forms.Form

    Public Sub WebBrowser1_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        'Respond when a link is clicked on in the preivew window
        'open all http or www links in default browser
        If e.Url.ToString.Contains("www.") Then
            e.Cancel = True
            If IsWebAddress(e.Url.ToString) Then System.Diagnostics.Process.Start(e.Url.ToString)
            Exit Sub
        End If

        ' For example, "about:blank" becomes "blank", and "about:specsheet,12,a,b" becomes
        ' "specsheet,12,a,b".
        Dim url As String = e.Url.ToString.Replace("about:", "")
        ' Exits without setting Cancel, so the control's own blank page still loads.
        If url = "blank" Then Exit Sub
        e.Cancel = True
        ' A link like "specsheet,12,a,b" splits into four parts: the kind, then three values
        ' passed to UnPackFileAndCache. A link with fewer than four parts throws on indexing, and
        ' the outer Catch reports it.
        If url.Contains(",") Then
            Dim s() = url.Split(","c)
            'get the spec file and display in default program
            ProgressShow2(True, "Downloading file...")
            Try
                Dim FileLoc As String = "n/a"
                ' The kind is lowercased, so "SpecSheet" and "specsheet" match alike. s(1) and
                ' s(2) are trimmed but s(3) is passed as is.
                Select Case s(0).ToLower
                    Case "specsheet"
                        ' An unrecognised kind leaves FileLoc as "n/a". That text is still handed
                        ' to Process.Start, and any failure there goes to the inner Catch.
                        FileLoc = cDataBase.UnPackFileAndCache(s(1).Trim, "SpecSheet" & s(1).Trim, AppDataPath & "temp\", s(2).Trim, s(3), 0, True)
                    Case "model"
                        FileLoc = cDataBase.UnPackFileAndCache(s(1).Trim, "Model" & s(1).Trim, AppDataPath & "temp\", s(2).Trim, s(3), 0, True)
                End Select
                ' url is reused so the error details below show the resolved file location rather
                ' than the raw link.
                url = FileLoc
                ProgressUpdate2("Opening file...")
                Try
                    System.Diagnostics.Process.Start(url)
                Catch ex As Exception
                    ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "File Link: " & url)
                End Try
            Catch ex As Exception
                ProgressShow2(False)
                ' The progress display is hidden on this path before returning. The success and
                ' inner-Catch paths hide it at the end instead.
                ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "File Link: " & url)
                Exit Sub
            End Try
            ProgressShow2(False)
        Else
            If Not IsWebAddress(url) Then Exit Sub
            Try
                System.Diagnostics.Process.Start(url)
            Catch ex As Exception
                ErrorHandle("Cannot open file or web address. Please update your product data and try again.", ex, "Link: " & url)
            End Try
        End If
    End Sub
    Private Shared Function IsWebAddress(address As String) As Boolean
        Dim target As Uri = Nothing
        Return Uri.TryCreate(address, UriKind.Absolute, target) AndAlso
            (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps)
    End Function
    Private Sub WarningBox1_CloseClick(sender As Object, e As EventArgs) Handles WarningBox1.CloseClick
        'hide the error box
        WarningBox1.Tag = Nothing
        WarningBox1.Visible = False
    End Sub
    Private Sub WarningBox1_OptionsClick(sender As Object, e As EventArgs) Handles WarningBox1.OptionsClick
        Dim curEx As Exception
        ' Only an Exception in Tag opens the error dialog. Nothing or any other value is treated
        ' as a data-update problem, and the settings are shown instead.
        If TypeOf (WarningBox1.Tag) Is Exception Then
            'there is an expcetion to look at
            curEx = CType(WarningBox1.Tag, Exception)
            Dim eDialog As New IXRARIX.CloudServices.Dialogs.ErrorDialog
            eDialog.SetError(WarningBox1.Text, curEx, "", Nothing)
            eDialog.Owner = Me
            eDialog.StartPosition = FormStartPosition.CenterScreen
            eDialog.Show(Me)
        Else
            'this is an update data error
            'show settings in data tab
            ButtonX1_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub btnClearFilters_Click(sender As Object, e As EventArgs) Handles btnClearFilters.Click
        otManager.ClearAll()
    End Sub

    Private Sub lnkShowUpdateSettings_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkShowUpdateSettings.LinkClicked
        ButtonX1_Click(Nothing, Nothing)
    End Sub

    Private Sub btnSettings_Click(sender As Object, e As EventArgs) Handles btnSettings.Click
        'show settings in data tab
        ButtonX1_Click(Nothing, Nothing)
    End Sub

    Private Sub WarningBox1_VisibleChanged(sender As Object, e As EventArgs) Handles WarningBox1.VisibleChanged
        ' Re-runs the form layout, so the other controls take up or give back the warning box's
        ' space when it shows or hides.
        Call frmBrowseDialog_Resize(Nothing, Nothing)
    End Sub

    Private Sub txtCloudSearch_ButtonCustomClick(sender As Object, e As EventArgs) Handles txtCloudSearch.ButtonCustomClick
        Call StartSearch()
    End Sub
    Private Sub txtCloudSearch_Enter(sender As Object, e As EventArgs) Handles txtCloudSearch.Enter
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click

        Dim fileManager As New clsMangeFiles(ProjectDirectory)
        Dim productList As New List(Of PhotometricItem)
        ' CType throws if a row's Tag holds something other than a PhotometricItem.
        For Each lItem As ListViewItem In BrowseList.Items
            productList.Add(CType(lItem.Tag, PhotometricItem))
        Next
        fileManager.ExportIESFiles(Me, productList)

    End Sub

    Private Sub txtFiles_DragEnter(sender As Object, e As DragEventArgs) Handles txtFiles.DragEnter
        ' Effect is left unchanged for other drag data, so only file drops are offered a copy.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then e.Effect = DragDropEffects.Copy
    End Sub
    Private Sub txtFiles_DragDrop(sender As Object, e As DragEventArgs) Handles txtFiles.DragDrop
        Dim ext As String

        Try
            Dim s() As String = e.Data.GetData(DataFormats.FileDrop)

            Dim i As Integer = 0
            For Each f As String In s
                ' GetExtension includes the dot, and lowercasing lets ".IES" match. If a.ies,
                ' b.txt and c.LDT are dropped, two items are added and i ends at 2.
                ext = IO.Path.GetExtension(f).ToLower
                If ext.EndsWith(".ies") Or ext.EndsWith(".ldt") Or ext.EndsWith(".pho") Or ext.EndsWith(".prodpkg") Then
                    ' The selection is cleared only when the first supported file is found. A drop
                    ' with only unsupported files leaves the previous selection and does not press
                    ' OK.
                    If i = 0 Then SelectedItems.Clear()
                    Dim item As New PhotometricItem()
                    item.File = f
                    item.FileNameOnly = Path.GetFileName(f)
                    item.LumCat = Path.GetFileName(f)
                    item.fileSource = FileSources.localFile
                    SelectedItems.Add(item)
                    i += 1
                End If
            Next
            If i > 0 Then
                SetSelectedTextBox()
                btnOK.Enabled = True
                Call btnOK_Click(Nothing, Nothing)
            End If
        Catch ex As Exception
            ErrorHandle("Cannot load the dropped files.", ex, "")
        End Try


    End Sub

    ''' <summary>
    ''' As an Async Sub, this returns to its caller at the first Await. It fetches the listing, maps
    ''' each row to a PhotometricItem and fills BrowseList. For an unfiltered, non-sorting load, it
    ''' also records the brand and page and may start the option-value and preview lookups. OTs
    ''' being Nothing marks an unfiltered load. With filters, the caption shows a count against
    ''' otManager.fileTotal instead.
    ''' </summary>
    Public Async Sub ShowPhotometryListing_Cloud(brandAcronym As String, FamName As String, FamID As Integer, searchText As String, OTs As List(Of optionValue), Optional path As String = "")
        Cursor.Current = Cursors.WaitCursor
        ClearConnError()
        Dim webpageIndex As Integer = 0
        Dim lastTempItemID As Integer = 0
        Dim isSearch As Boolean = False
        Dim photometryCount As Integer = 0
        ' A sort-only pass keeps lastSearch and the caption as they were.
        If justSorting Then
            UpdateStatusMessage("Sorting...")
        Else
            If Not String.IsNullOrEmpty(searchText) Then
                isSearch = True
                FamName = "Searching"
                lastSearch = searchText
            Else
                lastSearch = ""
            End If
            If IsNothing(OTs) AndAlso Not justSorting Then UISetBrowseCaption(FamName & "...", "")
        End If

        SwitchViewTab(Views.Browse)
        Dim photometricItems As New List(Of PhotometricItem)

        'make a list of photometricItem to store the file's info
        Try
            ' The filters are copied into the web service's ArrayOfOptionValue type. When OTs is
            ' Nothing, an empty array is sent.
            Dim otSend As New ArrayOfOptionValue
            If Not IsNothing(OTs) Then
                For Each ot As optionValue In OTs
                    otSend.Add(ot)
                Next
            End If

            Dim results = Await GetPhotometryAsync(FamID, brandAcronym, searchText, otSend, lastSort, path)

            'for each prodID we just need cat, lum name, lamp, lum type, weblink
            For Each r As photometryListItem In results
                Dim pItem As New PhotometricItem

                ' For a search, the first result's brand and page replace the arguments. Every
                ' item then takes that brand, and the caption and saved state match the results.
                If photometryCount = 0 AndAlso isSearch Then
                    brandAcronym = r.BrandAcronym
                    FamName = r.Webpage
                    'make sure the screen shows the right brand ang family info 
                    'In the case of special search mode like requested items and all new items
                    'since it is super confusing if the dialog title and brand/family info don't match
                End If
                With pItem
                    .GUID = ""
                    .PhotometryID = r.PhotometryID
                    .BrandAcronym = brandAcronym
                    .Manufac = ""
                    .LumCat = r.Catalog
                    .Luminaire = r.Description
                    .FamilyName = r.Webpage
                    .FamilyID = r.WebpageID
                    .Lamp = r.Lamp
                    .LampLumens = r.LampLumens
                    .Distribution = r.Distribution
                    .BrowseListID = FamID
                    .fileSource = FileSources.cloudService
                    .FileNameOnly = ""
                    ' File is set only when WebSiteURL starts with "services\", in any case.
                    If r.WebSiteURL.ToLower.StartsWith("services\") Then .File = r.WebSiteURL
                End With

                ' webpageIndex counts changes of WebpageID between consecutive rows. IDs 5, 5, 7
                ' give 1, and a single page or no rows leaves it 0, which gates the lookups below.
                If lastTempItemID > 0 AndAlso r.WebpageID <> lastTempItemID Then webpageIndex += 1
                lastTempItemID = r.WebpageID

                photometricItems.Add(pItem)
                photometryCount += 1
            Next
        Catch ex As Exception
            ' The error is reported and swallowed. The items built before the failure are still
            ' shown by FillBrowseList.
            ConnManager.SetConnectionError("photometry listing", "", ex)
        End Try

        If IsNothing(OTs) AndAlso Not justSorting Then UISetBrowseCaption(FamName & "....", "")
        FillBrowseList(photometricItems, BrowseList)

        If justSorting = False Then
            If IsNothing(OTs) Then
                If IsNothing(OTs) Then UISetBrowseCaption(FamName & ".....", "")
                Me.ToolTip1.SetToolTip(btnClearFilters, "Clear selection filters")
                SetThreeColumnWidths(BrowseList)
                ' Column 1 takes the remaining width less a 40-pixel margin. A list 600 wide with
                ' columns 0 and 2 at 100 and 150 gives 310.
                BrowseList.Columns(1).Width = BrowseList.Width - (BrowseList.Columns(0).Width + BrowseList.Columns(2).Width) - 40
                If BrowseList.SelectedItems.Count > 0 Then
                    BrowseList.EnsureVisible(BrowseList.SelectedItems(0).Index)
                End If
                If Not isSearch Then
                    BrowseListID = FamID
                    lstBrandAcronym = brandAcronym
                    lstFamily = FamName
                    lstFamilyID = FamID
                    UISetBrowseCaption(FamName, BrowseList.Items.Count)
                    Settings.Items.LastBrand = brandAcronym
                    Settings.Items.LastWebpage = FamName
                Else
                    'this is a general search of all data
                    UISetBrowseCaption("Search Results", BrowseList.Items.Count)
                End If
                ' Reopening the same page with the option controls hidden clears lastCloudFamName,
                ' so the lookup below runs again.
                If FamName = lastCloudFamName Then
                    If Not OT0.Visible Then
                        'this is a special case, last time we loaded the cloud doc then something happended to not update the list.... so it loaded option values locally. Option values are missing from cloud docs
                        'reset to trigger a cloud lookup to show proper OTs...
                        lastCloudFamName = ""
                    End If
                End If
                'errors occure when the user selects the size slider and hovers over ither pages results faster than the cloud doc can download
                If webpageIndex = 0 AndAlso FamName <> lastCloudFamName Then
                    ' Lookups start only when all results came from one page and that page differs
                    ' from the last one loaded. A search spanning pages skips them.
                    Try
                        cloudClient.StartOptionValueLookup(brandAcronym, FamName)
                        'generate cloud preview 
                        cloudClient.StartWebpagePreview(brandAcronym, FamName)
                    Catch ex As Exception
                        ConnManager.SetConnectionError("photometry preview", "", ex)
                    End Try
                End If
                ' This is set even if starting the lookups failed, so the same page is not retried
                ' unless the reset above applies.
                lastCloudFamName = FamName
            Else
                ' With filters applied, a shortfall shows as, for example, "12 of 40".
                If BrowseList.Items.Count = otManager.fileTotal Then
                    UISetBrowseCaption(FamName, BrowseList.Items.Count)
                Else
                    UISetBrowseCaption(FamName, BrowseList.Items.Count & " of " & otManager.fileTotal)
                End If
            End If
        End If
        fileIndex = 0 'reset the fileDialog. Fixes error with file path not be able to be acccessed sometimes when last folder browsed is not accessible anymore
        ' Clearing the flag makes the next call a normal load rather than a sort.
        justSorting = False
        Me.Cursor = Cursors.Default
        UpdateStatusMessage("")
    End Sub
    ''' <summary>
    ''' The row limit is fixed at 10000. The last argument joins acronym, path and APPKEY with
    ''' underscores, so acronym "ABC" with an empty path gives "ABC__" followed by the key.
    ''' </summary>
    Private Async Function GetPhotometryAsync(FamID As Integer, acronym As String, searchText As String, OTs As List(Of optionValue), sortOrder As SortOrderTypes, Optional path As String = "") As Task(Of ArrayOfPhotometryListItem)
        'get a photometry listing from the cloud web service
        Dim result As GetPhotometryListResponse = Await cloudClient.wsClient.GetPhotometryListAsync(FamID, OTs, searchText, 10000, sortOrder, acronym & "_" & path & "_" & cloudClient.APPKEY)
        Return result.Body.GetPhotometryListResult
    End Function

End Class
