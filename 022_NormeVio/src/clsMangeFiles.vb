Imports System.Data.SqlServerCe
Imports System.Xml
Imports System.IO
Imports System.Text

''' <summary>
''' Copies the photometric files picked in a browse dialog into per-product folders under the
''' project directory, from one of three sources: a blob in a local SQL CE database, a cloud product
''' record, or a file already on disk. CreateResultsFile drives a loop over the selection. For each
''' item it writes the main file, mirrors it into a shared "recent" folder through SaveToRecent,
''' unpacks or queues related images, spec sheets and models, and appends the path to the dialog's
''' ReturnedFiles. Remote extras gather in m_FileDownloads, which SaveExtraFiles also fills; the
''' queue is handed to the dialog's download worker at the end, and whether it is empty decides if
''' the dialog closes now. ExportIESFiles is a separate path that writes database blobs into a
''' folder under My Documents.
''' </summary>
Public Class clsMangeFiles
    ''' <summary>
    ''' Queue of URL and local-file pairs. CreateResultsFile recreates it before its loop and passes
    ''' the whole list to the download worker, so SaveExtraFiles adds to it only after that reset.
    ''' </summary>
    Private m_FileDownloads As List(Of clsThreadFileDownload.structDownloads)
    Private m_ProjectDirectory As String
    ''' <summary>
    ''' Set by InitLicenseFile; it becomes True only when the license's track text is exactly
    ''' "True". If license.xml or one of its elements is missing, these fields keep the defaults
    ''' shown here.
    ''' </summary>
    Private m_ShouldTrack As Boolean = False
    Private m_LicenseNumber As String = ""
    Private m_SubLicenseID As Integer = 0

    ''' <summary>
    ''' Sends one ping to the configured host with a 1000 ms timeout and returns its result.
    ''' </summary>
    Public Function PingWebsite() As Boolean
        If My.Computer.Network.Ping(My.MySettings.Default.ConnectionCheckHost, 1000) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Paths are built by plain concatenation with "products\", so ProjDir must end in a backslash.
    ''' For example, "C:\Proj\" gives "C:\Proj\products\&lt;name&gt;\".
    ''' </summary>
    Public Sub New(ProjDir As String)
        m_ProjectDirectory = ProjDir
    End Sub

    ''' <summary>
    ''' Returns True when nothing is queued for download and the dialog has been closed. Returns
    ''' False when downloads were handed to the worker thread, and also when the selection is empty,
    ''' because Exit Function leaves the default False.
    ''' </summary>
    Public Function CreateResultsFile(frm As frmBrowseDialog, cloudClient As IXRARIX.CloudServices.ProductDataClient) As Boolean
        If frm.SelectedItems.Count = 0 Then Exit Function

        ' Reads the license fields from license.xml next to the database folder before any item is
        ' processed.
        InitLicenseFile(frm.cDataBase.DBDirectory)

        Dim filesList As New List(Of String)
        Dim EnableTracking As Boolean = False
        ' Rebuilt as a list where each path ends in ";", for example
        ' "C:\P\products\A\A.ies;C:\P\products\B\B.ies;".
        frm.ReturnedFiles = ""

        m_FileDownloads = New List(Of clsThreadFileDownload.structDownloads)

        Dim savedUrlList As New List(Of frmBrowseDialog.PhotometricItem)

        ' Counts processed items for the progress text, which shows the count one-based.
        Dim i = 0
        frm.ProgressShow2(True, "Saving files...")
        For Each item In frm.SelectedItems
            frm.ProgressUpdate2("Acquiring photometry (" & i + 1 & ")...")
            ' This catalog-based default is replaced inside each source branch below. The value
            ' left at the end of the branch is also the target folder for the unpacking pass
            ' further down.
            Dim directoryName As String = m_ProjectDirectory & "products\" & frm.cDataBase.RemoveInvalidURLChars(item.LumCat, True) & "\"
            If item.fileSource = frmBrowseDialog.FileSources.localDB Then
                frm.Settings.Items.LastPhotomGUID = item.GUID
                Dim SQLCon As SqlCeConnection = Nothing
                Dim SQLDR As SqlCeDataReader = Nothing
                Try
                    SQLCon = frm.cDataBase.GetDBConnection(item.Manufac)
                    Dim SQLStr = "SELECT FileBlob, Filename FROM Photometry WHERE GUID = @guid"
                    Dim SQLCmd As New SqlCeCommand(SQLStr, SQLCon)
                    SQLCmd.Parameters.AddWithValue("@guid", item.GUID)
                    SQLDR = SQLCmd.ExecuteReader
                    ' The result of Read is not checked. When no row matches the GUID, the field
                    ' access below throws, the Catch reports the item, and the loop moves on to
                    ' the next one.
                    SQLDR.Read()
                    item.FileNameOnly = SQLDR("Filename").ToString()

                    ' Database items get a folder named after the stored Filename, not the
                    ' catalog. The file therefore lands at products\<Filename>\<Filename>.ies.
                    directoryName = m_ProjectDirectory & "products\" & item.FileNameOnly & "\"
                    item.File = directoryName & item.FileNameOnly & ".ies"
                    Try
                        ' Errors from creating the directory are swallowed here; a real failure
                        ' surfaces at WriteAllBytes and reaches the outer Catch.
                        If Not Directory.Exists(directoryName) Then
                            Directory.CreateDirectory(directoryName)
                        End If
                    Catch ex As Exception
                    End Try

                    File.WriteAllBytes(item.File, CType(SQLDR("FileBlob"), Byte()))
                    SaveToRecent(item.File, frm.cDataBase.DBDirectory)
                    SaveToHistory(frm.cDataBase.DBDirectory, item.GUID, item.BrandAcronym)
                    SQLDR.Close()
                    SQLCon.Close()
                Catch ex As Exception
                    ErrorHandle("Cannot save photometric file from database, file: '" & item.LumCat & "'", ex, "", "", False, True, "", True)
                Finally
                    ' Runs even after the explicit Close calls above; closing an already closed
                    ' reader or connection has no effect.
                    If SQLDR IsNot Nothing Then SQLDR.Close()
                    If SQLCon IsNot Nothing Then SQLCon.Close()
                End Try

            ElseIf item.fileSource = frmBrowseDialog.FileSources.cloudService Then
                'the user is browsing with Internet draging
                'download the photom
                Dim prodData = cloudClient.GetPhotometryFileByID(item.PhotometryID, item.BrandAcronym, item.File)
                ' A missing cloud record shows an error, and Continue For skips the rest of the
                ' iteration. The item is then neither added to ReturnedFiles nor counted in i.
                If IsNothing(prodData) Then
                    frm.ShowError(String.Format("Cannot find product data by: {0}, {1}", item.LumCat, item.BrandAcronym), Nothing, "")
                    Continue For
                End If

                If Not IsNothing(prodData) Then
                    item.FileNameOnly = prodData.Catalog

                    Dim b3DFile = False
                    ' The folder and file prefix come from the catalog: " - " becomes "_" before
                    ' normalization. For example, "ABC - 12" becomes "ABC_12", which is then
                    ' passed through NormalizeTextForFileName.
                    Dim filePrefix = prodData.Catalog.Replace(" - ", "_")
                    filePrefix = PhotometryTELDENO.HelperMethods.NormalizeTextForFileName(filePrefix)
                    directoryName = m_ProjectDirectory & "products\" & filePrefix & "\"

                    ' A Lamp value that starts with a dot is used as the file extension. For
                    ' example, ".ldt" gives products\<prefix>\<prefix>.ldt, and the file is
                    ' flagged so it skips the recent and history steps.
                    If prodData.Lamp.StartsWith(".") Then
                        item.File = directoryName & filePrefix & prodData.Lamp
                        b3DFile = True
                    Else
                        item.File = directoryName & filePrefix & ".ies"
                    End If

                    'create any needed directories
                    Try
                        If Not Directory.Exists(directoryName) Then
                            Directory.CreateDirectory(directoryName)
                        End If
                    Catch ex As Exception
                    End Try

                    'download ies content
                    frm.ProgressUpdate2(prodData.Catalog & " downloading additional content...")
                    If b3DFile Then
                        File.WriteAllBytes(item.File, prodData.FileBlob)
                    Else
                        File.WriteAllBytes(item.File, prodData.FileBlob)
                        SaveToRecent(item.File, frm.cDataBase.DBDirectory)
                        SaveToHistory(frm.cDataBase.DBDirectory, prodData.PhotometryGUID, item.BrandAcronym)
                    End If


                    ' The image is queued for the worker rather than downloaded here. Its
                    ' extension comes from the URL, so ".../pic.png" becomes image.png, and a URL
                    ' with no extension gives just "image".
                    If Not System.String.IsNullOrEmpty(prodData.ImageURL) Then
                        Dim structDownloads = New clsThreadFileDownload.structDownloads
                        structDownloads.URL = prodData.ImageURL
                        Dim ext = Path.GetExtension(prodData.ImageURL)
                        structDownloads.LocalFile = directoryName & "image" & ext
                        m_FileDownloads.Add(structDownloads)
                    End If


                    ' Each known document type maps to a fixed local name. Two documents of the
                    ' same type therefore queue the same local file; types not listed are ignored.
                    If Not IsNothing(prodData.Documents) Then
                        For Each doc In prodData.Documents
                            If doc.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.SPEC_SHEET Then
                                Dim structDownloads = New clsThreadFileDownload.structDownloads
                                structDownloads.URL = doc.URL
                                structDownloads.LocalFile = directoryName & "specsheet.pdf"
                                m_FileDownloads.Add(structDownloads)
                            ElseIf doc.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.DOCTYPE_3DMOD Then
                                Dim structDownloads = New clsThreadFileDownload.structDownloads
                                structDownloads.URL = doc.URL
                                structDownloads.LocalFile = directoryName & "model.dwg"
                                m_FileDownloads.Add(structDownloads)
                            ElseIf doc.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.DOCTYPE_2DMOD Then
                                Dim structDownloads = New clsThreadFileDownload.structDownloads
                                structDownloads.URL = doc.URL
                                structDownloads.LocalFile = directoryName & "model2d.dwg"
                                m_FileDownloads.Add(structDownloads)
                            ElseIf doc.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.DOCTYPE_RSRMOD Then
                                ' Names supplied by the document are queued only when the resolved
                                ' path stays inside the product folder. A name like "..\x.dat"
                                ' resolves outside it and is dropped.
                                If IsPathInsideFolder(directoryName, directoryName & doc.Name) Then
                                    Dim structDownloads = New clsThreadFileDownload.structDownloads
                                    structDownloads.URL = doc.URL
                                    structDownloads.LocalFile = directoryName & doc.Name
                                    m_FileDownloads.Add(structDownloads)
                                End If
                            ElseIf doc.DocType = IXRARIX.CloudServices.VisualPublicProdData.docTypes.performance3D Then
                                If IsPathInsideFolder(directoryName, directoryName & doc.Name) Then
                                    Dim structDownloads = New clsThreadFileDownload.structDownloads
                                    structDownloads.URL = doc.URL
                                    structDownloads.LocalFile = directoryName & doc.Name
                                    m_FileDownloads.Add(structDownloads)
                                End If
                            End If
                        Next
                    End If

                End If
            Else
                'find project directory
                directoryName = m_ProjectDirectory & "products\" & Path.GetFileNameWithoutExtension(item.File) & "\"
                Try
                    Try
                        If Not Directory.Exists(directoryName) Then
                            Directory.CreateDirectory(directoryName)
                        End If
                    Catch ex As Exception
                    End Try
                    Dim destFile As String = directoryName & Path.GetFileName(item.File)
                    File.Copy(item.File, destFile, True)
                    SaveToRecent(destFile, frm.cDataBase.DBDirectory)
                    ' For disk files, history gets an empty GUID together with the manufacturer
                    ' and catalog.
                    SaveToHistory(frm.cDataBase.DBDirectory, "", item.Manufac, item.LumCat)

                    ' SaveExtraFiles searches the folder of the original source file, not the new
                    ' copy, for companion files.
                    SaveExtraFiles(item.File, directoryName, frm, item.SpecSheet)
                Catch ex As Exception
                    ErrorHandle("Cannot save photometric file: '" & item.File & "'", ex, "", "", False, True, "", True)
                End Try
            End If

            ' A second pass, only for database items, that reads the related file IDs through
            ' inner joins and unpacks the extras into the directoryName chosen above. Any error in
            ' this pass is silently ignored.
            If item.fileSource = frmBrowseDialog.FileSources.localDB Then
                frm.ProgressUpdate2("Saving additional content...")
                Dim SQLCon As SqlCeConnection = Nothing
                Try
                    SQLCon = frm.cDataBase.GetDBConnection(item.Manufac)

                    Dim SQLStr = "SELECT Photometry.PhotometryID, Brands.Name, Photometry.FileBlob, Structure.Family, Photometry.ImageLargeID, Photometry.ImageSmallID, Photometry.ModelID, Photometry.SpecSheetID FROM Photometry INNER JOIN Brands ON Photometry.BrandAcronym = Brands.Acronym INNER JOIN Structure on Photometry.FamilyID=Structure.FamilyID WHERE Photometry.GUID = @guid"
                    Dim SQLCmd As New SqlCeCommand(SQLStr, SQLCon)
                    SQLCmd.Parameters.AddWithValue("@guid", item.GUID)
                    Dim SQLDR As SqlCeDataReader = SQLCmd.ExecuteReader()
                    SQLDR.Read()

                    Dim goodRead As Boolean = True
                    Dim thumbnailID As Integer
                    Try
                        ' The field is concatenated with "" and then converted to Integer. If that
                        ' conversion fails, goodRead becomes False and none of this item's extras
                        ' are unpacked.
                        thumbnailID = SQLDR("ImageSmallID") & ""
                    Catch exT As Exception
                        goodRead = False
                    End Try

                    If goodRead Then
                        Dim imageID As Integer
                        Try
                            ' Unlike the thumbnail, a failed conversion here only leaves the ID at
                            ' 0 and the other extras are still attempted. The same holds for
                            ' specSheetID and modelID.
                            imageID = SQLDR("ImageLargeID") & ""
                        Catch ex As Exception
                        End Try

                        Dim specSheetID As Integer
                        Try
                            specSheetID = SQLDR("SpecSheetID") & ""
                        Catch ex As Exception
                        End Try

                        Dim modelID As Integer
                        Try
                            modelID = SQLDR("ModelID") & ""
                        Catch ex As Exception
                        End Try

                        Dim luminaireName As String = SQLDR("Name").ToString()
                        Dim familyName As String = SQLDR("Family").ToString()

                        ' The reader is closed before the unpack calls, all of which are given
                        ' this same connection.
                        SQLDR.Close()

                        Dim results As String

                        Try
                            ' Each unpack sits in its own Try, so one failure does not stop the
                            ' rest. The returned results are not read afterwards.
                            results = frm.cDataBase.UnpackFile(thumbnailID, "thumbnail", directoryName, SQLCon, False)
                        Catch ex As Exception

                        End Try

                        Try
                            results = frm.cDataBase.UnpackFile(imageID, "image", directoryName, SQLCon, False)
                        Catch ex As Exception

                        End Try

                        'SpecSheet
                        Try
                            ' The spec sheet goes through the caching variant, which also receives
                            ' the brand and family names.
                            results = frm.cDataBase.UnPackFileAndCache(specSheetID, "specsheet", directoryName, SQLCon, luminaireName, familyName, 0, False)
                        Catch ex As Exception

                        End Try

                        'Model
                        Try
                            results = frm.cDataBase.UnpackFile(modelID, "model", directoryName, SQLCon, False)
                        Catch ex As Exception

                        End Try

                        'Check for Model2D file, if so copy it too
                        Dim SQLDR2 As SqlCeDataReader = Nothing
                        Try
                            Dim model2DID As Integer = 0
                            ' The 2D model ID is read through a separate SELECT *. If the column
                            ' or its value cannot be read as an Integer, model2DID stays 0 and
                            ' nothing is unpacked.
                            SQLStr = "SELECT * FROM Photometry WHERE Photometry.GUID = @guid"
                            SQLCmd = New SqlCeCommand(SQLStr, SQLCon)
                            SQLCmd.Parameters.AddWithValue("@guid", item.GUID)
                            SQLDR2 = SQLCmd.ExecuteReader()
                            SQLDR2.Read()

                            Try
                                model2DID = SQLDR2("Model2DID") & ""
                            Catch exT As Exception
                            End Try

                            If model2DID > 0 Then
                                results = frm.cDataBase.UnpackFile(model2DID, "model2d", directoryName, SQLCon, False)
                            End If
                            SQLDR2.Close()

                        Catch ex As Exception
                            ' On failure, both readers are closed; the first one is already closed
                            ' at this point, so closing it again has no effect.
                            SQLDR.Close()
                            If SQLDR2 IsNot Nothing Then SQLDR2.Close()
                        End Try


                    End If

                    SQLDR.Close()
                    SQLCon.Close()


                Catch ex As Exception
                Finally
                    If SQLCon IsNot Nothing Then SQLCon.Close()
                End Try
            ElseIf item.fileSource = frmBrowseDialog.FileSources.cloudService Then


            End If

            ' The path is appended even when the branch above caught an error, so ReturnedFiles
            ' may name a file that was never written.
            frm.ReturnedFiles = frm.ReturnedFiles & item.File & ";"
            savedUrlList.Add(item)
            i += 1
        Next

        'empty temp directory
        If Directory.Exists(frm.AppDataPath + "temp\") Then
            frm.ProgressShow2(True, "Removing temp files...")
            For Each f In Directory.GetFiles(frm.AppDataPath + "temp\", "*.*")
                Try
                    File.Delete(f)
                Catch ex As Exception

                End Try
            Next
        End If

        frm.ProgressShow2(False, "")
        ' With downloads queued, the worker receives the list and the dialog stays open with its
        ' selection intact.
        If m_FileDownloads.Count > 0 Then
            frm.threadDownloadFile.StartWorker(m_FileDownloads)
            Return False 'Return True if it finished and this isn't needed.  FALSE means it is downloading in the thread
        Else
            ' With nothing to download, the selection and focus are cleared and the dialog closes
            ' right away.
            frm.WaitingForDownload = False
            frm.SelectedItems.Clear()
            frm.BrowseList.SelectedItems.Clear()
            frm.BrowseList.FocusedItem = Nothing
            frm.Close()

            Return True 'returns true if it finished and this isn't needed (no files are downloading in the thread).  FALSE means it is downloading in the thread
        End If
    End Function

    ''' <summary>
    ''' Both paths are resolved to absolute form, and the folder gets a trailing separator. Without
    ''' that separator, "C:\a\b" would wrongly match "C:\a\bc\f". The prefix test ignores case, and
    ''' any path error returns False.
    ''' </summary>
    Private Function IsPathInsideFolder(folder As String, filePath As String) As Boolean
        Try
            Dim fullFolder = Path.GetFullPath(folder)
            If Not fullFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then fullFolder &= Path.DirectorySeparatorChar
            Return Path.GetFullPath(filePath).StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub SaveToRecent(SourceFilePathandName As String, DBDirectory As String)
        Dim newPath As String = ""
        Try
            ' The copy goes to a "recent" folder under the database directory, keeping the source
            ' file name.
            Dim projectDir = AddBackSlash(DBDirectory) & "recent\"
            newPath = projectDir & Path.GetFileName(SourceFilePathandName)
            Dim filename As String = Path.GetFileName(SourceFilePathandName)
            ' Case-insensitive check: nothing is done when the source already is the file in
            ' recent, since copying onto itself is skipped.
            If SourceFilePathandName.ToLower <> newPath.ToLower Then

                If Not Directory.Exists(projectDir) Then
                    Directory.CreateDirectory(projectDir)
                End If
                File.Copy(SourceFilePathandName, newPath, True)

                Dim doc As XmlDocument = New XmlDocument
                ' Recent.xml is rebuilt from scratch each time, with the newly saved file as the
                ' first entry.
                doc.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><recents></recents>")
                Dim docElem As XmlElement = doc.SelectSingleNode("/recents")
                AddRecentNode(doc, docElem, Path.GetFileName(SourceFilePathandName))

                Dim i As Integer = 0
                If IO.File.Exists(projectDir & "Recent.xml") Then
                    Dim doc2 As XmlDocument = New XmlDocument
                    doc2.Load(projectDir & "Recent.xml")
                    Dim docElem2 As XmlNode = doc2.SelectSingleNode("/recents")

                    ' Old entries follow the new one, and entries with the new file's name are
                    ' left out. Old entries at index 0 to 30 are kept; from index 31 on, their
                    ' files are deleted from the folder and they leave the list. At most 32 names
                    ' remain.
                    For Each node As XmlNode In docElem2.ChildNodes
                        ' Relies on the filename element being the first child, which is the order
                        ' AddRecentNode writes.
                        Dim namesstring = node.ChildNodes(0).InnerText
                        If i > 30 AndAlso filename <> namesstring Then
                            Try
                                File.Delete(projectDir & namesstring)
                            Catch ex As Exception

                            End Try
                        Else
                            If filename <> namesstring Then AddRecentNode(doc, docElem, namesstring)
                        End If
                        i += 1
                    Next

                End If

                ' With no encoding given, XmlTextWriter writes UTF-8. Any error anywhere in this
                ' method is swallowed, leaving the recent state as it was at that point.
                Dim xmlWriter As XmlTextWriter = New XmlTextWriter(projectDir & "Recent.xml", Nothing)
                xmlWriter.Formatting = Formatting.Indented
                doc.Save(xmlWriter)
                xmlWriter.Close()
                doc = Nothing
                xmlWriter = Nothing

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends &lt;recent&gt;&lt;filename/&gt;&lt;date/&gt;&lt;/recent&gt; to parent, with the date
    ''' in the current culture's Now.ToString format, and returns the filename element.
    ''' </summary>
    Public Function AddRecentNode(doc As XmlDocument, parent As XmlElement, filename As String) As XmlNode
        Dim nodeRecent As XmlNode = doc.CreateElement("recent")  ' Create a node.
        Dim nodeFilename As XmlNode = doc.CreateElement("filename")
        nodeFilename.InnerText = filename
        nodeRecent.AppendChild(nodeFilename)

        Dim nodeDate As XmlNode = doc.CreateElement("date")
        nodeDate.InnerText = Now.ToString
        nodeRecent.AppendChild(nodeDate)

        parent.AppendChild(nodeRecent)
        Return nodeFilename
    End Function

    Public Sub SaveToHistory(DBDirectory As String, guid As String, manufac As String, Optional lumcat As String = "")
    End Sub

    Private Sub InitLicenseFile(DBDirectory)
        ' The license file sits one level above a ProductData folder. For example,
        ' "C:\App\ProductData\" gives "C:\App\license.xml"; the text is removed wherever it
        ' appears in the path.
        Dim projectDir = AddBackSlash(DBDirectory).Replace("ProductData\", "")
        Dim filename As String = projectDir & "license.xml"
        Dim doc As XmlDocument = New XmlDocument
        Dim docElem As XmlElement
        Try
            If File.Exists(filename) Then
                doc.Load(filename)

                ' If an element is missing, SelectSingleNode returns Nothing and reading InnerText
                ' throws. The outer Catch then stops the load, and later fields keep their
                ' defaults.
                docElem = doc.SelectSingleNode("/license/licensenumber")
                m_LicenseNumber = docElem.InnerText

                docElem = doc.SelectSingleNode("/license/subid")
                Try
                    ' A subid that does not convert to Integer is ignored, leaving m_SubLicenseID
                    ' at 0.
                    m_SubLicenseID = docElem.InnerText
                Catch ex As Exception

                End Try

                docElem = doc.SelectSingleNode("/license/track")
                m_ShouldTrack = docElem.InnerText = "True"

                doc = Nothing
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks for auxillary files that follow the naming convention: image.jpg and specsheet.pdf
    ''' </summary>
    Public Function SaveExtraFiles(iesFileName As String, newDir As String, frm As frmBrowseDialog, specSheet As String) As Boolean
        ' srcDir has no trailing separator, hence the "\" added before each companion file name.
        Dim srcDir = Path.GetDirectoryName(iesFileName)

        'copy the small image file
        Dim srcImage = srcDir & "\image.jpg"
        Dim dstImage = newDir & "image.jpg"
        ' Falls back to image.png. Whichever image is found is re-encoded as JPEG twice, to
        ' image.jpg and to thumbnail.jpg at the same size.
        If Not File.Exists(srcImage) Then srcImage = srcDir & "\image.png"
        If File.Exists(srcImage) Then
            Try
                Using bm As New Bitmap(srcImage)
                bm.Save(newDir & "image.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                bm.Save(newDir & "thumbnail.jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End Using
            Catch ex As Exception
            End Try
        End If

        'copy the spec sheet, if it's a PDF file
        Dim spec = specSheet
        ' A pdf element in info.xml replaces the specSheet argument. If the element is absent,
        ' spec becomes Nothing, which VB compares as equal to "", so nothing is queued.
        Dim infoFile = srcDir & "\info.xml"
        If File.Exists(infoFile) Then
            Dim infDoc = New XmlDocument()
            infDoc.Load(infoFile)
            Dim infNode = infDoc.SelectSingleNode("/info")
            spec = GetElementValue("pdf", infNode)
            infNode = Nothing
            infDoc = Nothing
        End If

        If spec <> "" Then
            If Not spec.Contains("http://") AndAlso Not spec.Contains("https://") Then spec = "http://" & spec
            spec = spec.Replace("&amp;", "&")
            Dim structDownloads = New clsThreadFileDownload.structDownloads
            structDownloads.URL = spec
            structDownloads.LocalFile = newDir & "specsheet.pdf"
            ' Adds to the shared download queue, which CreateResultsFile must have created before
            ' this call.
            m_FileDownloads.Add(structDownloads)

        End If


        ' For .sky files, companion files are named in keywords of the parsed file. Parse errors
        ' are ignored and the keywords are read regardless.
        If iesFileName.ToLower.EndsWith(".sky") Then
            Dim folderDir As String = System.IO.Path.GetDirectoryName(iesFileName) & "\"
            Dim ctrl As New PhotometryTELDENO.PhotomTeldeno()
            ctrl.ValidateLicenseGUID("{PHOTOMETRY-LICENSE-GUID-PLACEHOLDER}")
            Try
                ctrl.ParseFile(iesFileName, True, True)
            Catch ex As Exception
            End Try
            'Grab _KEYWORD fields
            Dim Model2D As String = ctrl.DataClass.GetMiscKeyword("_MODEL2D")
            Dim Model3D As String = ctrl.DataClass.GetMiscKeyword("_MODEL3D")
            Dim DiffuserData As String = ctrl.DataClass.GetMiscKeyword("_DIFFUSERDATA")
            Dim RawIesfile As String = ctrl.DataClass.GetMiscKeyword("_DIFFUSERDATA")

            ' Keyword values are relative to the source folder. An empty value gives the folder
            ' path itself, for which File.Exists is False, so nothing is copied.
            If File.Exists(folderDir & Model2D) Then
                File.Copy(folderDir & Model2D,
                          newDir & "model2d.dwg", True)
            End If
            If File.Exists(folderDir & Model3D) Then
                File.Copy(folderDir & Model3D,
                          newDir & "model.dwg", True)
            End If

            ' These companions keep their own names in the new folder and overwrite existing
            ' copies.
            If File.Exists(folderDir & DiffuserData) Then
                File.Copy(folderDir & DiffuserData, newDir & DiffuserData,
                              True)
            End If

            If File.Exists(folderDir & RawIesfile) Then
                File.Copy(folderDir & RawIesfile, newDir & RawIesfile, True)
            End If

        End If

    End Function

    ''' <summary>
    ''' Case-insensitive search over the direct children of Node that returns the first match's
    ''' InnerText, or Nothing when there is no match. An error, for example a Nothing node, shows a
    ''' message box and returns Nothing.
    ''' </summary>
    Public Function GetElementValue(PropertyName As String, Node As XmlNode) As String
        Dim lstring As String = PropertyName.ToLower
        Try
            For Each n As XmlNode In Node.ChildNodes
                If n.Name.ToLower = lstring Then
                    Return n.InnerText
                End If
            Next
        Catch ex As Exception
            MsgBox("Cannot load data type at element: " & PropertyName & ", from node: " & If(Node Is Nothing, "", Node.Value) & "." & vbCrLf & ex.Message, MsgBoxStyle.OkOnly, "GetElementValue")
            Return Nothing
        End Try
        Return Nothing
    End Function

    Public Sub ExportIESFiles(frm As frmBrowseDialog, list As List(Of frmBrowseDialog.PhotometricItem))
        If list.Count = 0 Then
            MessageBox.Show("Nothing selected to export")
            Exit Sub
        End If

        ' The connection and export folder come from the first item only. Every item is therefore
        ' looked up in that manufacturer's database and written under that family's folder.
        Dim manufac = list(0).Manufac
        Dim familyname = list(0).FamilyName
        Dim SQLCon As SqlCeConnection = frm.cDataBase.GetDBConnection(manufac)
        Dim sFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        ' Target folder: My Documents\<export folder>\<manufacturer>\<family>\.
        Dim ExportFolder = String.Format("{0}\Jalrotra Brands Photometry Export\{1}\{2}\", sFolder, manufac, familyname)

        Dim i = 0
        For Each item In list
            frm.ProgressUpdate2("Acquiring photometry (" & i + 1 & ")...")
            Try
                Dim SQLStr = "SELECT FileBlob, Filename FROM Photometry WHERE GUID = @guid"
                Dim SQLCmd As New SqlCeCommand(SQLStr, SQLCon)
                SQLCmd.Parameters.AddWithValue("@guid", item.GUID)
                Dim SQLDR As SqlCeDataReader = SQLCmd.ExecuteReader
                ' When no row matches, the field access throws and the item is reported through
                ' ErrorHandle; the remaining items still run.
                SQLDR.Read()

                ' The export name comes from the catalog with invalid characters removed plus
                ' ".ies", not from the stored Filename.
                item.FileNameOnly = frm.cDataBase.RemoveInvalidURLChars(item.LumCat, True) & ".ies"
                item.File = ExportFolder & item.FileNameOnly
                Try
                    If Not Directory.Exists(ExportFolder) Then
                        Directory.CreateDirectory(ExportFolder)
                    End If
                Catch ex As Exception

                End Try
                File.WriteAllBytes(item.File, CType(SQLDR("FileBlob"), Byte()))
                SQLDR.Close()
            Catch ex As Exception
                ErrorHandle("Cannot export photometric file from database, file: '" & item.LumCat & "'", ex, "", "", False, True, "", True)
            End Try

            i += 1
        Next

        frm.ProgressUpdate2("")
        ' The message appears even when some items failed to export.
        MessageBox.Show("Exported to: " & ExportFolder)
        SQLCon.Close()
    End Sub


End Class
