' Searches every brand's local product database for a text and fills the browse dialog with the
' results. SearchLocalDBs walks the brand nodes of a tree and calls ThreadedSearchBrandDB directly
' for each brand whose database exists, so the search runs on the caller's thread one brand at a
' time. Each brand search first looks for matching families and looks for matching photometry rows
' only when fewer than two families are found. Results come back in a Results structure and are
' appended to running lists. After all brands are searched, more than one family overall switches
' the dialog to a thumbnail gallery; otherwise the photometric rows fill a detail list.
Imports System.ComponentModel, System.IO
Imports TelsaTra.frmBrowseDialog

Public Class clsThreadFillWebListBySearch

    Private Structure SearchArgs
        Dim SearchText As String
        Dim BrandName As String
    End Structure

    ''' <summary>
    ''' Caps each SQL query through TOP. The running photometric total reaching this value also
    ''' raises the large-result warning.
    ''' </summary>
    Protected recordLimit As Integer = 1000
    Protected recordLimitHit As Boolean = False

#Region " Barebones backgroundworker thread stuff "

    Protected WithEvents threadWorker As BackgroundWorker
    Protected mainForm As frmBrowseDialog
    Protected intProgressValue As Integer
    ''' <summary>
    ''' Writes progress text into the browse caption, leaving the second part empty.
    ''' </summary>
    Private Sub Status(txt As String)
        mainForm.UISetBrowseCaption(txt, "")
    End Sub

#End Region

#Region " Application-specific functions "

    ''' <summary>
    ''' Set during each brand search, so after SearchLocalDBs it reflects only the last brand
    ''' searched.
    ''' </summary>
    Protected returnedPhotometry As Boolean ' the comm Structure. Tells whether photometry or products matched the search

    ' Multi-thread launched function. Uses a private struct 'results' to package up items
    Private Structure Results
        Dim photoms As List(Of PhotometricItem)
        Dim fams As List(Of LocalFamilyItem)
    End Structure

    ' Technique that must be employed to pass arguments and retrieve arguments from the dowork event
    ' all because we really want to return a structure containing a list of Photometricitems

    Public Sub SearchLocalDBs(search As String, ablNode As DevComponents.AdvTree.Node, cDatabase As CYRINO.ProductSelection.ProductDataBase)
        ' Can cancel the worker thread like this: threadWorker.CancelAsync()
        intProgressValue = 0
        recordLimitHit = False

        Dim pmAll As New List(Of PhotometricItem)
        Dim famAll As New List(Of LocalFamilyItem)

        ' Each child node's Tag must be a LocalBrandItem. Brands without a database are skipped
        ' and leave the totals unchanged.
        For Each Pnode As DevComponents.AdvTree.Node In ablNode.Nodes
            Dim info As LocalBrandItem = Pnode.Tag
            If cDatabase.DBExists(info.Name) Then
                Dim familycount As Integer
                ' The shown count is the running family total, replaced by the photometric total
                ' when there are fewer than two families and some rows exist. So 1 family and 30
                ' rows gives "Search Name (30)...", 5 families gives (5), and no results gives no
                ' count.
                If famAll.Count > 0 Then
                    familycount = famAll.Count
                End If
                If famAll.Count < 2 Then ' photoms can only be searched if famall is 0 or 1
                    If pmAll.Count > 0 Then
                        familycount = pmAll.Count
                    End If
                End If
                If familycount > 0 Then
                    Status(String.Format("Search {0} ({1})...", info.Name, familycount))
                Else
                    Status(String.Format("Search {0}...", info.Name))
                End If
                ' use a structure here to send multiple items
                Dim tmpResults As Results = ThreadedSearchBrandDB(search, info.Name, cDatabase)
                pmAll.AddRange(tmpResults.photoms.ToArray)
                famAll.AddRange(tmpResults.fams.ToArray)
                ' Checked against the cumulative total, so several brands that are each under the
                ' limit can together set the flag, for example 600 rows plus 500 rows.
                If (pmAll.Count >= recordLimit) Then
                    recordLimitHit = True
                End If
            End If
        Next

        ' decide whether to display thumbnails or list, depending on the files returned
        Dim bRetFamilies As Boolean = famAll.Count > 1
        If bRetFamilies Then

            mainForm.UIChangeBrowseListStyle(BrowseListStyles.DBFile, mainForm.BrowseList)

            mainForm.SwitchViewTab(Views.Thumbnails)

            mainForm.itPnlThumbnails.BeginUpdate()
            mainForm.itPnlThumbnails.Items.Clear()
            ' Each brand's families were appended together, so a header is inserted whenever the
            ' brand changes. Starting from an empty string gives the first family a header.
            Dim LastBrand As String = ""
            For Each family As LocalFamilyItem In famAll
                If family.brand <> LastBrand Then
                    mainForm.itPnlThumbnails.Items.Add(modMain.fMain.CreateHeaderItem(family.brand))
                End If
                mainForm.itPnlThumbnails.Items.Add(modMain.fMain.CreateGalleryItem(family.name, family.FamImage, family))
                LastBrand = family.brand
            Next
            mainForm.itPnlThumbnails.EndUpdate()

            ' put browse list name in  total number
            mainForm.UISetBrowseCaption("Search Results", famAll.Count)

        Else

            mainForm.BrowseList.View = View.Details

            mainForm.SwitchViewTab(Views.Browse)

            mainForm.FillBrowseList(pmAll, mainForm.BrowseList)

            mainForm.SetThreeColumnWidths(mainForm.BrowseList)

            mainForm.UISetBrowseCaption("Search Results", pmAll.Count)

        End If

        ' Let users Know if a large number of results have been returned.
        If recordLimitHit Then
            mainForm.UIShowCommentBar("Search returned a large number of results. You may want to narrow your search.", 10)
        End If

        ' Reached on both paths, clearing the progress display once the results are placed.
        mainForm.ProgressShow(False, "")
    End Sub

#End Region

#Region " Search an individual product database "

    ''' <summary>
    ''' Returns empty lists rather than Nothing when the brand name is empty or its database is
    ''' missing, so the caller's AddRange calls always receive a list.
    ''' </summary>
    Private Function ThreadedSearchBrandDB(SearchText As String, BrandName As String, cDatabase As CYRINO.ProductSelection.ProductDataBase) As Results
        ' initialize the structure
        Dim ret As New Results
        ret.photoms = New List(Of PhotometricItem)
        ret.fams = New List(Of LocalFamilyItem)

        If String.IsNullOrEmpty(BrandName) Or Not cDatabase.DBExists(BrandName) Then
            Return ret ' nothing to process
        End If

        Dim cn As System.Data.SqlServerCe.SqlCeConnection = Nothing
        Dim realfiles As Integer = 0
        returnedPhotometry = False

        Try
            ' A failed connection leaves cn as Nothing, and the brand then contributes no results.
            cn = cDatabase.GetDBConnection(BrandName)
        Catch ex As Exception
            ' database file does not exist, do nothing
        End Try

        If cn IsNot Nothing Then
            Dim sqlComm As System.Data.SqlServerCe.SqlCeCommand = Nothing
            Dim readerFam As System.Data.SqlServerCe.SqlCeDataReader = Nothing
            ' There is no Catch here: query and conversion errors pass to SearchLocalDBs after
            ' Finally releases the reader, the command and the connection.
            Try
            Dim sqlQuery As String = "SELECT TOP (" & recordLimit & ") Structure.BrandAcronym, Structure.Family, Structure.FamilyID, Brands.Name, Files.FileBlob FROM Structure INNER JOIN Brands ON Structure.BrandAcronym = Brands.Acronym INNER JOIN Files ON Files.FileID = Structure.ThumbnailID WHERE Family LIKE @search OR Category LIKE @search OR FamilyDescription LIKE @search OR IntendedUse LIKE @search OR Features LIKE @search OR Keywords LIKE @search Order By ProductType, Category, Family"
            sqlComm = New System.Data.SqlServerCe.SqlCeCommand(sqlQuery, cn)
            ' The text is bound as a parameter wrapped in %, so every LIKE column matches it as a
            ' substring; for example, "led" becomes "%led%".
            sqlComm.Parameters.AddWithValue("@search", "%" & SearchText & "%")
            readerFam = sqlComm.ExecuteReader()
            While readerFam.Read()
                Dim familyItem As New LocalFamilyItem
                familyItem.name = readerFam("Family").ToString()
                familyItem.ID = CInt(readerFam("FamilyID").ToString())
                familyItem.BrandAcronym = readerFam("BrandAcronym").ToString()
                familyItem.Brand = readerFam("Name").ToString()
                Dim bytes As Byte() = readerFam.Item("FileBlob")
                Dim stream As New MemoryStream(bytes, 0, bytes.Length)
                stream.Write(bytes, 0, bytes.Length)
                stream.Position = 0
                Dim img As Image = Image.FromStream(stream, True)
                If img IsNot Nothing Then
                    familyItem.FamImage = img
                End If
                ' Add family to list that will be returned in published structure
                ret.fams.Add(familyItem)
                realfiles += 1
                ' Stops after the 51st family: realfiles reaches 51, which exceeds 50. At most 51
                ' families per brand are read, even though the query allows recordLimit rows.
                If realfiles > 50 Then
                    Exit While
                End If
            End While
            readerFam.Close()

            ' Photometry is searched only when this brand matched zero or one family; with two or
            ' more matches the returned photoms list stays empty.
            If ret.fams.Count < 2 Then
                returnedPhotometry = True
                sqlQuery = "SELECT TOP (" & recordLimit & ") GUID, LumCat, Luminaire, LampCat, LampLumens, Distribution, FamilyID, Manufac, BrandAcronym FROM Photometry WHERE LumCat LIKE @search OR Luminaire LIKE @search OR LampCat LIKE @search OR Distribution LIKE @search OR LampType LIKE @search Order By LumCat"
                Dim cnt As Integer = 0
                ' The first command is disposed before it is replaced, and the new command is
                ' disposed in Finally.
                sqlComm.Dispose()
                sqlComm = New System.Data.SqlServerCe.SqlCeCommand(sqlQuery, cn)
                sqlComm.Parameters.AddWithValue("@search", "%" & SearchText & "%")
                readerFam = sqlComm.ExecuteReader()
                Dim photoList As New List(Of PhotometricItem)
                While readerFam.Read()
                    Dim pm As New PhotometricItem
                    pm.GUID = readerFam("GUID").ToString()
                    pm.Manufac = readerFam("Manufac").ToString()
                    pm.BrandAcronym = readerFam("BrandAcronym").ToString()
                    pm.LumCat = readerFam("LumCat").ToString()
                    pm.Luminaire = readerFam("Luminaire").ToString()
                    pm.Lamp = readerFam("LampCat").ToString()
                    ' LampLumens is converted through its string form, so a non-numeric value
                    ' throws and ends this brand's search.
                    pm.LampLumens = CSng(readerFam("LampLumens").ToString())
                    pm.Distribution = readerFam("Distribution").ToString()
                    ' Tags each row with the search text; for example, searching "led" gives
                    ' "dbsearch_led".
                    pm.BrowseListID = "dbsearch_" & SearchText
                    pm.fileSource = FileSources.localDB
                    pm.FileNameOnly = ""
                    pm.File = ""
                    pm.FamilyID = readerFam("FamilyID").ToString()
                    If ret.photoms.Count <= recordLimit Then
                        ret.photoms.Add(pm)
                    End If
                    cnt += 1
                End While
                readerFam.Close()
            End If

            Finally
                ' Runs whether or not the queries succeed, releasing the reader, the command and
                ' the connection.
                If readerFam IsNot Nothing Then readerFam.Close()
                If sqlComm IsNot Nothing Then sqlComm.Dispose()
                cn.Close()
            End Try
        End If
        Return ret
    End Function

#End Region

#Region " Private structure to track search progress "


#End Region

    Public Sub New(myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub
End Class
