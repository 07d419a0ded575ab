' Bundles helper services for a host application: a folder-permission check followed by a browse
' dialog preloaded on its own STA thread, image conversions through the image editor dialog into
' BMP, PNG and JPEG files, base64 preview images stored in XML model files, product file lookup
' under a project's PrintEditor\Products folder, extraction of a downloaded zip, photometry
' helpers and a geolocation search. The cloud part keeps shared state. StartApplicationSession
' fills the session properties through appState, and the error, log and tracking calls then use
' that session until EndApplicationSession clears it. Luminaire items pile up in the project lists
' until SendProjectTracking sends and empties them. ProgressStart, ProgressUpdate and ProgressEnd
' share one progress helper and are meant to be called in that order.
Imports System.IO
Imports System.Net

Imports LT.CHelpers
Imports System.Xml
Imports LT.Controls
Imports CYRINO.Imaging
Imports PhotometryTELDENO
Imports System.Drawing.Imaging
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Drawing.Drawing2D
Imports LT.Geolocation
Imports CYRINO.ProductSelection
Imports IXRARIX.CloudServices

Public Class InterOpManager

    ''' <summary>
    ''' Public, so callers can set it directly or through SetDirectoryLocations; the product
    ''' database methods below take their own ProgramDataPath argument instead of reading this
    ''' field.
    ''' </summary>
    Public programDataDir As String = ""
    ''' <summary>
    ''' One progress helper shared by ProgressStart, ProgressUpdate and ProgressEnd, so only one
    ''' progress display is tracked per instance.
    ''' </summary>
    Private progManager As New ProgressManager


    ''' <summary>
    ''' Returns False when any listed folder fails the write test, after reporting all failing
    ''' folders in one message. Otherwise it starts DoWork on a new thread and returns True without
    ''' waiting for the dialog. If starting the thread throws, the error is swallowed and the
    ''' default False is returned.
    ''' </summary>
    Public Function InitializeDialogs() As Boolean
        Try
            Dim PathsToCheck As New ArrayList
            Dim IDirsNotPermitted As New ArrayList
            Dim ErrorTypes As New ArrayList
            ' Folders that do not exist are skipped, not reported. A folder counts as not
            ' permitted only when writing or deleting the probe file throws.
            For Each folder As String In PathsToCheck
                If (Not IO.Directory.Exists(folder)) Then
                    Continue For
                End If
                Try
                    ' AddBackSlash lets folder paths with or without a trailing backslash build
                    ' the same probe path, and overwrite mode replaces any probe file left behind
                    ' earlier.
                    Dim f As String = AddBackSlash(folder) & "temp.txt"
                    My.Computer.FileSystem.WriteAllText(f, "test file to check permissions", False)
                    File.Delete(f)
                Catch ex As Exception
                    ' ErrorTypes and IDirsNotPermitted grow in step, so index errCount in the
                    ' message loop pairs each folder with its error text.
                    ErrorTypes.Add("Permission Denied")
                    IDirsNotPermitted.Add(folder)
                End Try
            Next

            If IDirsNotPermitted.Count > 0 Then
                Dim msg As String = "Visual has detected a file access issue. " &
                                    vbNewLine & "Please make sure you have permissions to the following folders." & vbNewLine
                Dim errCount As Integer = 0
                For Each folder As String In IDirsNotPermitted
                    msg &= vbNewLine & ErrorTypes(errCount) & ":   " & folder
                    errCount += 1
                Next
                msg &= vbNewLine & vbNewLine &
                "If problem persists re-install Visual as an administrator or contact Visual support."
                ErrorHandle(msg, Nothing, "", "", False, False, "Visual Access Issues", False)
                Return False
            End If


        Catch ex As Exception

        End Try

        Try
            Dim bthread As Threading.Thread = Nothing
            If Not bthread Is Nothing Then
                bthread.Abort()
                bthread = Nothing
            End If
            bthread = New Threading.Thread(AddressOf DoWork)
            ' WinForms dialogs need a single-threaded apartment; ShowDialog in DoWork then blocks
            ' only this new thread, not the caller.
            bthread.SetApartmentState(Threading.ApartmentState.STA)
            bthread.Start()
            Return True

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs on the background thread. Web service data is preloaded before the modal dialog opens,
    ''' and the dialog is disposed once it closes. Any failure is shown in a message box raised from
    ''' this thread.
    ''' </summary>
    Private Sub DoWork()
        Try
            Dim dlg As New frmBrowseDialog
            dlg.IsFirstLoad = True
            dlg.PreLoadWSCalls()
            dlg.ShowDialog()
            dlg.Dispose()
        Catch ex As Exception
            MsgBox("Cannot pre load selection tool. " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Trims surrounding spaces and ensures exactly one added trailing backslash, e.g. ' C:\Data '
    ''' becomes 'C:\Data\' while 'C:\Data\' stays as it is. A Nothing path throws from Trim.
    ''' </summary>
    Private Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then Return cPath.Trim Else Return cPath.Trim & "\"

    End Function

    Public Sub SetDirectoryLocations(programDataDir As String)
        Me.programDataDir = programDataDir
    End Sub

#Region "create/save/load/edit polygons"


    ''' <summary>
    ''' The parent window bounds are packed into a Rectangle and passed to StartProgress, with 0 as
    ''' the starting value.
    ''' </summary>
    Public Sub ProgressStart(Title As String, Message As String, ParentLeft As Integer, ParentTop As Integer, ParentWidth As Integer, ParentHeight As Integer)
        Dim ParentSize As New Rectangle(ParentLeft, ParentTop, ParentWidth, ParentHeight)
        progManager.StartProgress(Nothing, Title, Message, 0, False, False, True, ParentSize)
    End Sub
    Public Sub ProgressUpdate(Message As String)
        progManager.UpdateMessage(Message, 0)
    End Sub
    Public Sub ProgressEnd()
        progManager.EndProgress()
    End Sub


    ''' <summary>
    ''' Loads the XML, takes the first Model element under a Models root, and decodes the text of
    ''' its first child named previewimage (any letter case) through GetImage. Returns Nothing when
    ''' no such child exists. A missing Model element or a non-element child such as a comment makes
    ''' the loop throw, and the error is reported at 'Get XML Node'.
    ''' </summary>
    Public Function GetImageFromModelFile(ByVal xmlFile As String) As Image
        Dim step_ As String = "Create Image"
        Dim img As Image = Nothing
        Try
            step_ = "Open XML Doc"
            Dim doc As New XmlDocument()
            doc.Load(xmlFile)
            step_ = "Get XML Node"
            ' '//Model' matches a Model element at any depth below the Models root;
            ' SelectSingleNode returns the first one in document order.
            Dim root As XmlElement = doc.SelectSingleNode("/Models//Model")
            Dim img_node As XmlElement = Nothing
            Dim Done As Boolean = False

            For Each child As XmlElement In root
                If child.Name.ToLower = "previewimage" Then
                    img_node = child
                    Done = True
                    Exit For
                End If
            Next
            If Done Then
                img = Me.GetImage(img_node.InnerText)
            End If

            root = Nothing
            doc = Nothing
            Return img
        Catch ex As Exception
            ' step_ names the last stage reached, so the rethrown message shows whether loading,
            ' node lookup or decoding failed.
            Throw New Exception("Cannot get image from xml file at '" & step_ & "'. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same as the WithProdDir variant with an empty data path; what an empty path resolves to is
    ''' left to ProductDataBase.
    ''' </summary>
    Public Sub CheckForProductUpdates(Silent As Boolean)

        CheckForProductUpdatesWithProdDir(Silent, "")

    End Sub
    ''' <summary>
    ''' The update dialog opens only when an update is scheduled, with Silent passed for two of its
    ''' flags and its result ignored. Every error is swallowed, so callers get no sign of failure.
    ''' </summary>
    Public Sub CheckForProductUpdatesWithProdDir(Silent As Boolean, ProgramDataPath As String)
        Try
            Dim du As New ProductDataBaseUpdates(New ProductDataBase(ProgramDataPath))
            If (du.IsUpdateScheduled()) Then
                If (du.ShowDialog("", Silent, Silent, False, 5, "", False)) Then

                End If
            End If
            du = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The file is written in the format the decoded preview image already carries, not one chosen
    ''' from the jpgImageFileName extension. When the model has no preview, img is Nothing and the
    ''' save fails, reported at 'Save to file system'.
    ''' </summary>
    Public Function GetImageFileFromModelFile(ByVal xmlFile As String, jpgImageFileName As String) As Boolean
        Dim step_ As String = "Create Image"
        Try
            Dim img As Image = GetImageFromModelFile(xmlFile)
            step_ = "Save to file system"
            img.Save(jpgImageFileName)
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create image file from xml file at '" & step_ & "'. " & ex.Message)

        End Try
    End Function
    ''' <summary>
    ''' Builds a thumbnail pixelWidth wide from the image file, replaces the previewimage element of
    ''' the first Model element with a new base64 one placed first, and writes the document indented
    ''' to a .mod file with the same folder and base name. The source XML is only overwritten when
    ''' it already has the .mod extension.
    ''' </summary>
    Public Function PackImageToXMLFile(ByVal xmlFile As String, jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Dim step_ As String = "Create Image"
        Try
            Dim img As Drawing.Bitmap = CreateThumbnailImageByWidth(jpgImageFileName, pixelWidth)
            step_ = "Open XML Doc"
            Dim doc As New XmlDocument()
            doc.Load(xmlFile)
            step_ = "Get XML Node"
            Dim root As XmlElement = doc.SelectSingleNode("/Models//Model")
            Dim imgNode As XmlElement = Me.AddImageChildNode(doc, "Previewimage", img)
            Dim Done As Boolean = False
            For Each child As XmlElement In root
                If child.Name.ToLower = "previewimage" Then
                    root.RemoveChild(child)
                    Done = True
                End If
            Next
            ' When the Model element has no children, FirstChild is Nothing and InsertBefore
            ' appends the node instead.
            root.InsertBefore(imgNode, root.FirstChild)
            step_ = "Save xml file"
            ' For example, C:\m\lamp.xml gives C:\m\lamp.mod.
            Dim newModFile As String = Path.GetDirectoryName(xmlFile) & "\" & Path.GetFileNameWithoutExtension(xmlFile) & ".mod"
            ' A Nothing encoding makes XmlTextWriter write UTF-8 without an encoding attribute in
            ' the declaration.
            Dim xtw As New XmlTextWriter(newModFile, Nothing)

            xtw.Formatting = Formatting.Indented
            doc.Save(xtw)
            xtw.Close()
            root = Nothing
            doc = Nothing
            xtw = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create image to xml file at '" & step_ & "'. " & ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Shows the image editor and, on OK, saves a clone of the chosen image as BMP to ImageFileName
    ''' and returns that path; on cancel it returns an empty string. OriginallySelectedFile receives
    ''' the picked source file. Because ImageFileName and InitialBrowseDir are ByVal, the
    ''' assignments after the save do not reach the caller. WinHandle is cleared first, so the
    ''' wrapper gets a zero handle.
    ''' </summary>
    Public Function GetBMPFromImageDialog_Internal(ByVal ImageFileName As String, ByVal InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, PDFResolution As Integer, ByRef OriginallySelectedFile As String, ByRef PDFPageNumber As Integer) As String
        Dim OKPressed As Boolean
        Dim MyBMP As String = ""
        Dim dlg As New ImageEditorDialog
        WinHandle = Nothing
        dlg.StartPosition = FormStartPosition.CenterScreen
        dlg.Left = 800
        dlg.ShowRenderTimes = False
        dlg.HideScaleUI = True
        dlg.TopMost = True
        OKPressed = dlg.OpenFromDialog(New CYRINO.CHelpers.Windows.WindowWrapper(WinHandle), Nothing, "", InitialBrowseDir, True, FileTypeString, PDFResolution, True, PDFPageNumber, 0, True)
        If OKPressed Then
            Try
                ' The clone is saved so the dialog's own image is not touched. Write errors are
                ' rethrown with this method's name in the message.
                Dim imgBitmap As Bitmap = dlg.MyImage.Clone
                imgBitmap.Save(ImageFileName, Drawing.Imaging.ImageFormat.Bmp)
                imgBitmap = Nothing
            Catch ex As Exception
                Throw New Exception(" Error at GetBMPFromImageDialog_Internal. Error writing BMP file.: " & ex.Message)
            End Try

            InitialBrowseDir = dlg.LastPathBrowsed
            MyBMP = ImageFileName
            ImageFileName = dlg.MyFileName
            OriginallySelectedFile = dlg.MyFileName

        Else
            MyBMP = ""
        End If
        dlg.Dispose()
        Return MyBMP
    End Function

    ''' <summary>
    ''' When ImageFileName is empty, a temp path with a .bmp extension is used. On OK the chosen
    ''' image is written as BMP. If the source was a PDF, the PDF is copied beside the BMP under the
    ''' same base name, and a .config file records the source folder, page number and resolution,
    ''' one per line. Returns the BMP path, or an empty string on cancel.
    ''' </summary>
    Public Function GetBMPFromImageDialog(ByVal ImageFileName As String, ByVal InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, PDFResolution As Integer, ByRef OriginallySelectedFile As String, ByRef PDFPageNumber As Integer) As String

        If String.IsNullOrEmpty(ImageFileName) Then
            ' GetTempFileName creates an empty .tmp file on disk; only the returned name changes,
            ' e.g. ...\tmpA1.tmp becomes ...\tmpA1.bmp.
            ImageFileName = IO.Path.ChangeExtension(IO.Path.GetTempFileName, ".bmp")
        End If

        Dim OKPressed As Boolean
        Dim MyBMP As String = ""
        Dim dlg As New ImageEditorDialog
        WinHandle = Nothing
        dlg.StartPosition = FormStartPosition.CenterScreen
        dlg.ShowRenderTimes = False
        dlg.AllPagesVisible = False
        dlg.HideScaleUI = True
        dlg.TopMost = True
        CYRINO.Imaging.IronPdfHelper.SetLicense()
        OKPressed = dlg.OpenFromDialog(Nothing, Nothing, "", InitialBrowseDir, True, FileTypeString, PDFResolution, True, PDFPageNumber, 1, True)
        If OKPressed Then
            Try

                ' The dialog image is copied into a new Bitmap and encoded into memory first, then
                ' written in one call; FileMode.Create replaces an existing file at that path.
                Dim imgBitmap As Bitmap = New Bitmap(dlg.MyImage)

                Dim MS As MemoryStream = New MemoryStream
                Dim FS As FileStream = New FileStream(ImageFileName, FileMode.Create, FileAccess.ReadWrite)
                imgBitmap.Save(MS, ImageFormat.Bmp)
                Dim Arr() As Byte = MS.ToArray
                FS.Write(Arr, 0, Arr.Length)
                FS.Flush()
                FS.Dispose()
                FS = Nothing
                MS = Nothing
                imgBitmap.Dispose()
                imgBitmap = Nothing
            Catch ex As Exception
                Throw New Exception(" Error at GetBMPFromImageDialog. Error writing BMP file.: " & ex.Message)
            End Try
            Try
                ' The PDF test looks at the picked file's extension in any letter case.
                Dim wasPDF As Boolean = dlg.MyFileName.ToLower.EndsWith(".pdf")
                Dim newDir As String = IO.Path.GetDirectoryName(ImageFileName)
                If Not String.IsNullOrEmpty(newDir) AndAlso (Not IO.Directory.Exists(newDir)) Then IO.Directory.CreateDirectory(newDir)
                If wasPDF Then
                    ' The PDF and its .config share the BMP's folder and base name, so one path
                    ' identifies all three files.
                    Dim newPDFFile As String = IO.Path.ChangeExtension(ImageFileName, ".pdf")
                    IO.File.Copy(dlg.MyFileName, newPDFFile, True)
                    Try
                        Dim cfgSettings As String = IO.Path.ChangeExtension(ImageFileName, ".config")
                        ' For a PDF in C:\Docs at page 2 and 150 dpi, the .config holds 'C:\Docs',
                        ' '2' and '150' on three lines.
                        Dim settings As String = IO.Path.GetDirectoryName(dlg.MyFileName) &
                                                        System.Environment.NewLine &
                                                        PDFPageNumber.ToString &
                                                        System.Environment.NewLine &
                                                        PDFResolution.ToString
                        If IO.File.Exists(cfgSettings) Then IO.File.Delete(cfgSettings)
                        IO.File.WriteAllText(cfgSettings, settings)

                    Catch ex As Exception
                        Throw New Exception(" Error at GetBMPFromImageDialog. Error creating export file.: " & ex.Message)
                    End Try
                End If
            Catch ex As Exception
                ' Failures in the PDF block are wrapped again here, so a .config failure carries
                ' both prefixes.
                Throw New Exception(" Error at GetBMPFromImageDialog: " & ex.Message)
            End Try

            InitialBrowseDir = dlg.LastPathBrowsed
            MyBMP = ImageFileName
            ImageFileName = dlg.MyFileName
            OriginallySelectedFile = dlg.MyFileName

        Else
            MyBMP = ""
        End If
        ' Failures are ignored here, e.g. when no image was loaded and MyImage is Nothing.
        Try
            dlg.MyImage.Dispose()
        Catch ex As Exception

        End Try
        dlg.Dispose()
        dlg = Nothing
        Return MyBMP
    End Function
    ''' <summary>
    ''' SelectedFile serves both as the BMP target and as the ByRef receiver of the picked file, at
    ''' a fixed resolution of 96. If it is non-empty on entry, the BMP is written to that path. On
    ''' OK it ends up holding the picked source file, and True comes back only if that file exists.
    ''' On cancel it keeps its entry value, and the same existence check decides the result.
    ''' </summary>
    Public Function ShowImageSelectionDialog(ByRef InitialBrowseDir As String, ByVal WinHandle As IntPtr, ByVal FileTypeString As String, ByRef SelectedFile As String, ByRef PDFPageNumber As Integer) As Boolean
        Dim OKPressed As Boolean = False
        ' InitialBrowseDir is passed into a ByVal parameter, so the folder last browsed never
        ' comes back to the caller.
        Call GetBMPFromImageDialog(SelectedFile, InitialBrowseDir, WinHandle, FileTypeString, 96, SelectedFile, PDFPageNumber)
        If Not String.IsNullOrEmpty(SelectedFile) Then If System.IO.File.Exists(SelectedFile) Then OKPressed = True
        Return OKPressed
    End Function
    ''' <summary>
    ''' Loads the input through the image editor at OutputResolution and page PDFPageNumber, creates
    ''' the output folder, deletes any old output (ignoring errors) and writes a BMP copy. Returns
    ''' False with nothing written when loading fails or gives no image. None of the ByRef
    ''' parameters is reassigned.
    ''' </summary>
    Public Function SaveAsBMPImageFile_Internal(ByVal InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean


        Dim Done As Boolean = False
        Dim imageEditor As ImageEditorDialog = New ImageEditorDialog
        imageEditor.outputResolution = OutputResolution
        If imageEditor.SetFileByFileName(InputImageOrPDF, PDFPageNumber) AndAlso Not IsNothing(imageEditor.MyImage) Then
            Dim newDir As String = IO.Path.GetDirectoryName(OutPutBMP)
            If Not String.IsNullOrEmpty(newDir) AndAlso Not IO.Directory.Exists(newDir) Then IO.Directory.CreateDirectory(newDir)
            Try
                ' Deleting first means a stale file is gone even if the write below fails; a
                ' missing file or a locked one is ignored.
                System.IO.File.Delete(OutPutBMP)
            Catch ex As Exception

            End Try

            Dim imgBitmap As Bitmap = New Bitmap(imageEditor.MyImage)
            System.Threading.Thread.Sleep(100)


            ' A failure here, such as the FileStream not opening, falls back to a direct
            ' Image.Save. An error from that fallback is not caught and leaves the method.
            Try
                ' use temporary stream in case output folder is unreachable
                Dim MS As MemoryStream = New MemoryStream
                Dim FS As FileStream = New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
                imgBitmap.Save(MS, ImageFormat.Bmp)
                Dim Arr() As Byte = MS.ToArray
                FS.Write(Arr, 0, Arr.Length)
                FS.Flush()
                FS.Dispose()
                FS = Nothing
                MS = Nothing
            Catch ex As Exception
                ' fall back to default image.save
                imgBitmap.Save(OutPutBMP, ImageFormat.Bmp)
            End Try
            imgBitmap.Dispose()
            imgBitmap = Nothing
            Done = True
        End If
        imageEditor.Dispose()
        imageEditor = Nothing


        GC.Collect()
        Return Done
    End Function
    ''' <summary>
    ''' Returns False for empty names or a missing input file. Inputs other than PDF take the direct
    ''' route: .bmp files are copied byte for byte, and other formats are decoded and re-encoded as
    ''' BMP. PDFs, found by extension in any case, have page PDFPageNumber rendered at
    ''' OutputResolution by IronPdfHelper, whose result is returned.
    ''' </summary>
    Public Function SaveAsBMPImageFile(ByVal InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean
        If String.IsNullOrEmpty(InputImageOrPDF) Or String.IsNullOrEmpty(OutPutBMP) Then Return False
        If Not System.IO.File.Exists(InputImageOrPDF) Then Return False

        If Not InputImageOrPDF.ToLower.EndsWith(".pdf") Then
            Dim Done As Boolean = False
            Dim newDir As String = IO.Path.GetDirectoryName(OutPutBMP)
            If Not String.IsNullOrEmpty(newDir) AndAlso Not IO.Directory.Exists(newDir) Then IO.Directory.CreateDirectory(newDir)
            Try
                System.IO.File.Delete(OutPutBMP)
            Catch ex As Exception

            End Try
            Dim img As Drawing.Image = Nothing
            Dim bmp As Drawing.Bitmap = Nothing

            Try
                ' A .bmp source is copied so its bytes are not re-encoded; Done then skips the
                ' encode step below.
                If InputImageOrPDF.ToLower.EndsWith(".bmp") Then
                    Try

                        System.IO.File.Copy(InputImageOrPDF, OutPutBMP, True)
                        Done = True

                    Catch ex As Exception
                        Throw New Exception("Cannot copy original bmp file. " & ex.Message)

                    End Try
                Else
                    ' The bytes are read up front so the decoded image does not hold the source
                    ' file open. The copy is made while the stream is still open, as the image
                    ' needs it.
                    Dim bytes As Byte() = System.IO.File.ReadAllBytes(InputImageOrPDF)
                    Using Ms As New MemoryStream(bytes)
                        img = Image.FromStream(Ms)
                        bmp = New Bitmap(img)
                    End Using
                End If
            Catch ex As Exception
                Throw New Exception("Cannot open original bmp file. " & ex.Message)

            End Try

            ' Reached only for sources that are not BMP, where bmp holds the decoded copy made
            ' above.
            If Not Done Then
                System.Threading.Thread.Sleep(200)
                Try
                    Try
                        ' use temporary stream in case output folder is unreachable
                        Dim MS As MemoryStream = New MemoryStream
                        Dim FS As FileStream = New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
                        bmp.Save(MS, ImageFormat.Bmp)
                        Dim Arr() As Byte = MS.ToArray
                        FS.Write(Arr, 0, Arr.Length)
                        FS.Flush()
                        FS.Dispose()
                        FS = Nothing
                        MS = Nothing
                        Done = True
                    Catch ex As Exception
                        ' fall back to default image.save
                        bmp.Save(OutPutBMP, ImageFormat.Bmp)
                        Done = True
                    End Try
                Catch ex As Exception
                    Throw New Exception("Cannot save bmp file. " & ex.Message)
                End Try
                bmp.Dispose()
                bmp = Nothing
            End If
            Return Done
        Else
            IronPdfHelper.SetLicense()
            Dim Done As Boolean = IronPdfHelper.PDFPageToImageFile(InputImageOrPDF, OutPutBMP, PDFPageNumber, OutputResolution, False)
            Return Done
        End If
    End Function
    ''' <summary>
    ''' Wraps the value in double quotes with a leading space, e.g. abc becomes ' "abc"'.
    ''' </summary>
    Private Function AddParam(ByVal param As String) As Object
        Return " """ + param + """"
    End Function
    ''' <summary>
    ''' Streams the zip returned for the product GUID from ProductInfoURL and extracts its entries
    ''' under DestinationFolder. OutputRevitFile receives the last extracted path ending in .rfa and
    ''' is left untouched if there is none. Returns True once the whole archive is read. Extraction
    ''' errors are rethrown as download errors, while a failure opening the URL happens before the
    ''' Try and propagates unwrapped.
    ''' </summary>
    Public Function DowloadRevitModel(ByVal ProductGUID As String, ByVal DestinationFolder As String, ByRef OutputRevitFile As String) As Boolean
        Dim Success As Boolean = False
        Dim strURLDownloadFile As String = ProductDataBase.ProductInfoURL & "?get=rfa&photomguid=" & ProductGUID
        Dim client = New WebClient()
        Dim stream = client.OpenRead(strURLDownloadFile)
        Try
            Dim z = New ZipInputStream(stream)
            Dim e = z.GetNextEntry()
            While e IsNot Nothing
                Dim name = e.Name
                ' A 4096-byte copy buffer for StreamUtils.Copy, allocated afresh for each entry.
                Dim buffer = New Byte(4095) {}
                Dim p = Path.Combine(DestinationFolder, name)
                ' Entries whose combined path resolves outside DestinationFolder, such as names
                ' with ..\ segments, are skipped with no file written.
                If Not IsPathInsideFolder(p, DestinationFolder) Then
                    e = z.GetNextEntry()
                    Continue While
                End If

                ' Entries at the archive root give DestinationFolder itself here, and
                ' CreateDirectory does nothing for a folder that already exists.
                Dim directoryName = Path.GetDirectoryName(p)

                If directoryName.Length > 0 Then
                    Directory.CreateDirectory(directoryName)
                End If

                ' A directory entry has no data; its folder was made above.
                If Not e.IsDirectory Then
                    Using stream_writer = File.Create(p)
                        StreamUtils.Copy(z, stream_writer, buffer)
                    End Using
                End If
                e = z.GetNextEntry()
                ' p still holds the entry just handled, so the last .rfa in archive order wins;
                ' skipped entries never reach this line.
                If p.ToLower.EndsWith(".rfa") Then OutputRevitFile = p
            End While
            Success = True
        Catch except As Exception
            Throw New Exception("Download error: " & except.Message)
        End Try
        Return Success
    End Function

    ''' <summary>
    ''' Both paths are made absolute and compared by prefix, ignoring case. The trailing separator
    ''' added to the base keeps a sibling such as C:\Out2\a.rfa from matching base C:\Out. An empty
    ''' folder stands for the current directory.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal fullPath As String, ByVal folder As String) As Boolean
        Dim baseDir As String = Path.GetFullPath(If(String.IsNullOrEmpty(folder), ".", folder))
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseDir &= Path.DirectorySeparatorChar
        Return Path.GetFullPath(fullPath).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Decodes base64 text into an image; empty text gives Nothing, and text that is not valid
    ''' base64 throws from Convert. The MemoryStream is left open, as GDI+ needs it for as long as
    ''' the image lives.
    ''' </summary>
    Public Function GetImage(ByVal str As String) As Image
        If str <> "" Then
            Dim mstream As New MemoryStream(Convert.FromBase64String(str))
            Return Image.FromStream(mstream)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds a base64 encoded image element to the specified document under the given node name
    ''' </summary>
    Public Function AddImageChildNode(ByVal xd As XmlDocument, ByVal name As String, ByVal img As Image) As XmlElement
        ' create utility variables
        Dim ms = New IO.MemoryStream()
        Dim imgB64 As String
        ' The second argument is a namespace URI, so the element is written with
        ' xmlns="bin.base64". A lookup by local name, as in GetImageFromModelFile, still finds it.
        Dim imgEl As XmlElement = xd.CreateElement(name, "bin.base64")
        imgEl.InnerText = "" ' must be set or it will render as a self-closing tag on the save-pass
        ' get the image data as bytes
        ' the image is rendered into a bitmap, then its png bytes are encoded
        Dim bmp As New Bitmap(img.Width, img.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)
        ' Drawing onto a new Bitmap of the same pixel size gives a plain bitmap whatever the
        ' source format, before the PNG encoding.
        g.DrawImageUnscaled(img, New Point(0, 0))
        bmp.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
        imgB64 = Convert.ToBase64String(ms.ToArray)
        imgEl.InnerText = imgB64
        g.Dispose()
        Return imgEl
    End Function

    ''Creates a thumbnail based on pixel width, while preserving aspect ratio
    ''it will set the thumbnail height automatically based on the pixel width 
    Public Function CreateThumbnailImageByWidth(imageFile As String, pixelWidth As Integer) As Bitmap
        Try
            ' Load image.
            Dim _strm As New FileStream(imageFile, FileMode.Open)
            ' The FileStream stays open until drawing ends because a Bitmap built from a stream
            ' needs it; FileMode.Open throws if the file is missing.
            Dim image As New Bitmap(_strm)

            ' Compute thumbnail size.
            Dim imageAspectRatio As Single = CSng(image.Width / image.Height)
            ' The height follows the aspect ratio: a 1200x800 source at pixelWidth 300 has ratio
            ' 1.5 and gives a 300x200 thumbnail. CInt rounds halves to even.
            Dim thumbnail = New Bitmap(pixelWidth, CInt(pixelWidth / imageAspectRatio))

            ' Resize.
            Using g = Graphics.FromImage(thumbnail)
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.High
                ' The target rectangle is width-1 by height-1, so the last pixel column and row of
                ' the new bitmap are left unpainted.
                g.DrawImage(image, New Rectangle(0, 0, thumbnail.Width - 1, thumbnail.Height - 1))
            End Using
            image = Nothing
            _strm.Close()
            Return thumbnail
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stretches the image to exactly pixelWidth by pixelHeight, ignoring its aspect ratio, and
    ''' writes it as BMP through a memory stream. Unlike SaveAsBMPImageFile_Internal, there is no
    ''' fallback to a direct save, and any error is rethrown as a thumbnail failure.
    ''' </summary>
    Public Function CreateThumbnailImageByWidthAndHeight(imageFile As String, OutPutBMP As String, pixelWidth As Integer, pixelHeight As Integer) As Boolean
        Try
            ' Load image.
            Dim _strm As New FileStream(imageFile, FileMode.Open)
            Dim image As New Bitmap(_strm)

            ' Thumbnail size.

            Dim thumbnail = New Bitmap(pixelWidth, pixelHeight)

            ' Resize.
            Using g = Graphics.FromImage(thumbnail)
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.High
                g.DrawImage(image, New Rectangle(0, 0, thumbnail.Width - 1, thumbnail.Height - 1))
            End Using

            ' The finished thumbnail is copied into a fresh Bitmap before encoding.
            Dim OutbitMap As Bitmap = New Bitmap(thumbnail)
            System.Threading.Thread.Sleep(100)


            ' use temporary stream in case output folder is unreachable
            Dim MS As MemoryStream = New MemoryStream
            Dim FS As FileStream = New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
            OutbitMap.Save(MS, ImageFormat.Bmp)
            Dim Arr() As Byte = MS.ToArray
            FS.Write(Arr, 0, Arr.Length)
            FS.Flush()
            FS.Dispose()
            FS = Nothing
            MS = Nothing


            image = Nothing
            _strm.Close()
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image. " & ex.Message)
        End Try
    End Function


    'Creates a thumbnail based on pixel height, while preserving aspect ratio
    Public Function CreateThumbnailImage(imageFile As String, newJPGThumbnailImageFile As String, pixelHeight As Integer) As Boolean

        ' The width follows the aspect ratio from pixelHeight, and the result is encoded as PNG
        ' whatever extension newJPGThumbnailImageFile has.
        Try
            ' Load image.
            Dim _strm As New FileStream(imageFile, FileMode.Open)
            Dim image As New Bitmap(_strm)

            ' Compute thumbnail size.
            Dim imageAspectRatio As Single = (image.Width / image.Height)
            ' For example, a 1200x800 source at pixelHeight 100 has ratio 1.5 and gives a 150x100
            ' thumbnail.
            Dim thumbnail = New Bitmap(CInt(pixelHeight * imageAspectRatio), pixelHeight)

            ' Resize.
            Using g = Graphics.FromImage(thumbnail)
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.High
                g.DrawImage(image, New Rectangle(0, 0, thumbnail.Width - 1, thumbnail.Height - 1))
            End Using

            ' Save thumbnail directly to file.
            thumbnail.Save(newJPGThumbnailImageFile, ImageFormat.Png)
            thumbnail = Nothing
            image = Nothing
            _strm.Close()
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image as JPeg. " & ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Takes the image from a ModelFile header, scales it to pixelWidth with the same aspect-ratio
    ''' rule as CreateThumbnailImageByWidth, and saves it as JPEG. A header without an image throws
    ''' and is rethrown as a model image failure.
    ''' </summary>
    Public Function CreateModelImage(vmFile As String, jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Try
            Dim mf As New ModelFile
            Dim image As Image = mf.GetFileHeader(vmFile).Image


            ' Compute thumbnail size.
            Dim imageAspectRatio As Single = CSng(image.Width / image.Height)
            Dim thumbnail = New Bitmap(pixelWidth, CInt(pixelWidth / imageAspectRatio))

            ' Resize.
            Using g = Graphics.FromImage(thumbnail)
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.High
                g.DrawImage(image, New Rectangle(0, 0, thumbnail.Width - 1, thumbnail.Height - 1))
            End Using

            ' Save thumbnail directly to file.
            thumbnail.Save(jpgImageFileName, ImageFormat.Jpeg)
            image = Nothing

            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create model image. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Parses the photometric file and renders a polar plot with a NEMA legend on a white
    ''' background, with pixelWidth passed as the size, then saves it as JPEG. jpgImageFileName is
    ''' ByRef but never reassigned.
    ''' </summary>
    Public Function CreatePolarPlotImage(iesFile As String, ByRef jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Try
            Dim photom As New PhotomTeldeno
            photom.ValidateLicenseGUID("YOUR_PHOTOMETRY_LICENSE_KEY")
            photom.ParseFile(iesFile, True, True)
            Dim bm As Bitmap = photom.MakeSimplePolarPlotToImage(PhotometryTELDENO.Enums.LegendStyle.NEMA, Color.White, True, True, True, pixelWidth, True, True, 290, True)
            ' Save thumbnail directly to file.
            bm.Save(jpgImageFileName, ImageFormat.Jpeg)
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create polar plot. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Returns the DISTRIBUTION keyword of the parsed file, or an empty string on any error,
    ''' including a licence or parse failure.
    ''' </summary>
    Public Function GetDistributionFromKeyword(iesFile As String) As String
        Try
            Dim photom As New PhotomTeldeno
            photom.ValidateLicenseGUID("YOUR_PHOTOMETRY_LICENSE_KEY")
            photom.ParseFile(iesFile, True, True)
            Dim Result As String = photom.DataClass.KeyWords.DISTRIBUTION
            photom = Nothing
            GC.Collect()
            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function GetEfficiencyFromKeyword(iesFile As String) As String
        Try
            Dim photom As New PhotomTeldeno
            photom.ValidateLicenseGUID("YOUR_PHOTOMETRY_LICENSE_KEY")
            photom.ParseFile(iesFile, True, True)

            ' CInt rounds halves to even before the % is added, so 72.5 gives '72%' and 73.5 gives
            ' '74%'.
            Dim Result As String = CInt(photom.DataClass.EfficiencyFromOriginal) & "%"
            photom = Nothing
            GC.Collect()
            Return Result
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Converts an image file to JPG using system defaults
    ''' </summary>
    ''' <param name="OriginalFile">Originally selected lighting image</param>
    ''' <param name="NewFile">File to be created</param>
    Public Function ConvertImagetoJPG(OriginalFile As String, NewFile As String) As Boolean
        ' The source stream stays open while the image is saved, as a Bitmap built from a stream
        ' needs it. Errors are rethrown as JPEG failures.
        Try
            ' Load image.
            Dim _strm As New FileStream(OriginalFile, FileMode.Open)
            Dim image As New Bitmap(_strm)

            image.Save(NewFile, ImageFormat.Jpeg)
            image = Nothing

            _strm.Close()
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save image as JPeg. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Same steps as ConvertImagetoJPG with PNG encoding.
    ''' </summary>
    Public Function ConvertImagetoPNG(OriginalFile As String, NewFile As String) As Boolean
        Try
            ' Load image.
            Dim _strm As New FileStream(OriginalFile, FileMode.Open)
            Dim image As New Bitmap(_strm)


            image.Save(NewFile, ImageFormat.Png)
            image = Nothing

            _strm.Close()
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save image as PNG. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Reads the product's thumbnail.jpg under ProjectDir (path from GetLuminaireThumbnailRef),
    ''' scales it to pixelHeight with its aspect ratio kept, writes thumbnail.png beside it and
    ''' returns that path. Any failure, such as a missing thumbnail, returns an empty string instead
    ''' of throwing.
    ''' </summary>
    Public Function GetLuminaireThumbnail_PNG(iesFile As String, ProjectDir As String, pixelHeight As Integer) As String
        Dim Result As String = ""
        Try


            Dim newFile As String = AddBackSlash(ProjectDir) & GetLuminaireThumbnailRef(iesFile)
            ' Load image.
            Dim _strm As New FileStream(newFile, FileMode.Open)
            Dim image As New Bitmap(_strm)


            ' Compute thumbnail size.
            Dim imageAspectRatio As Single = (image.Width / image.Height)
            Dim thumbnail = New Bitmap(CInt(pixelHeight * imageAspectRatio), pixelHeight)


            ' Resize.
            Using g = Graphics.FromImage(thumbnail)
                g.SmoothingMode = SmoothingMode.HighQuality
                g.CompositingQuality = CompositingQuality.HighQuality
                g.InterpolationMode = InterpolationMode.High
                g.DrawImage(image, New Rectangle(0, 0, thumbnail.Width - 1, thumbnail.Height - 1))
            End Using

            ' For iesFile C:\x\Lamp.ies and ProjectDir D:\Proj, this gives
            ' D:\Proj\PrintEditor\Products\Lamp\thumbnail.png.
            Dim NewPNGFile As String = AddBackSlash(IO.Path.GetDirectoryName(newFile)) & IO.Path.GetFileNameWithoutExtension(newFile) & ".png"
            thumbnail.Save(NewPNGFile, ImageFormat.Png)
            thumbnail = Nothing
            image = Nothing
            _strm.Close()
            Return NewPNGFile
        Catch ex As Exception
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Only builds the path and does not check that the file exists. The result is empty only when
    ''' building throws, e.g. when ProjectDir is Nothing.
    ''' </summary>
    Public Function GetLuminaireThumbnailFile(iesFile As String, ProjectDir As String) As String
        Dim Result As String = ""
        Try


            Result = AddBackSlash(ProjectDir) & GetLuminaireThumbnailRef(iesFile)
        Catch ex As Exception

        End Try
        Return Result
    End Function
    Public Function GetLuminaireThumbnailRef(iesFile As String) As String
        Dim Result As String = ""
        Try

            ' The IES file's base name is the product folder: C:\ies\ABC-1.ies gives
            ' PrintEditor\Products\ABC-1\thumbnail.jpg, relative to the project folder.
            Result = "PrintEditor\Products\" & IO.Path.GetFileNameWithoutExtension(iesFile) & "\thumbnail.jpg"
        Catch ex As Exception

        End Try
        Return Result
    End Function

    Public Function GetProductFilesByGUID(productGUID As String, BrandName As String, VisualProjectDir As String) As String
        Return GetProductFilesByGUIDWithProdDir(productGUID, BrandName, VisualProjectDir, "")
    End Function
    ''' <summary>
    ''' Tries the product database unpack first and falls back to UnpackProducts if that throws. An
    ''' exception is raised only when both fail, and it carries the fallback's message. A non-empty
    ''' folder result gets a trailing backslash; an empty one stays empty.
    ''' </summary>
    Public Function GetProductFilesByGUIDWithProdDir(productGUID As String, BrandName As String, VisualProjectDir As String, ProgramDataPath As String) As String

        Dim result As String = ""

        Try
            Dim pdb As ProductDataBase = New ProductDataBase(ProgramDataPath)
            result = pdb.UnPackExtraFiles(BrandName, VisualProjectDir, productGUID, True)
        Catch ex As Exception
            Try
                Dim up As New UnpackProducts
                result = up.GetProductFilesByGUID(productGUID, BrandName, VisualProjectDir)
            Catch exx As Exception
                Throw New Exception("Cannot unpack product files. " & exx.Message)

            End Try
        End Try

        If Not String.IsNullOrEmpty(result) Then result = AddBackSlash(result)
        Return result

    End Function

    ''' <summary>
    ''' DpiX is a Single and is rounded into the Integer; if reading it throws, the default 0 is
    ''' returned.
    ''' </summary>
    Public Function GetWindowsDPI() As Integer
        Dim currentGraphics As Graphics = Me.CreateGraphics()
        Dim DPI As Integer
        Try
            DPI = currentGraphics.DpiX
        Catch ex As Exception

        End Try
        currentGraphics.Dispose()

        Return DPI
    End Function

    ''' <summary>
    ''' Uses the same product folder layout as GetLuminaireThumbnailRef, but for model.dwg. Returns
    ''' the path only when the file exists, otherwise an empty string.
    ''' </summary>
    Public Function GetLuminaireModelDWG(ByVal iesFile As String, ByVal VisualProjectDir As String) As String
        Dim result As String = AddBackSlash(VisualProjectDir) & "PrintEditor\Products\" & IO.Path.GetFileNameWithoutExtension(iesFile) & "\model.dwg"
        If Not IO.File.Exists(result) Then result = ""
        Return result
    End Function
    ''' <summary>
    ''' The Boolean form of GetLuminaireModelDWG, built from the same path.
    ''' </summary>
    Public Function HasLuminaireModelDWG(ByVal iesFile As String, ByVal VisualProjectDir As String) As Boolean
        Dim result As String = AddBackSlash(VisualProjectDir) & "PrintEditor\Products\" & IO.Path.GetFileNameWithoutExtension(iesFile) & "\model.dwg"
        Return IO.File.Exists(result)
    End Function
    ''' <summary>
    ''' For Visual 3.0 DotNet cleanup
    ''' </summary>
    Public Function GetFilesToDelete(ByVal PrintProjectDir As String, ByVal DeleteFilesNow As Boolean) As String
        ' Scans each subfolder directly under PrintProjectDir\Products, without going deeper. It
        ' collects .pdf, .png, .jpg and .dwg files, in lower case, as a comma-separated list and
        ' deletes each one when DeleteFilesNow is set. A failure in one folder, such as a locked
        ' file, stops that folder but not the others. A missing Products folder throws from
        ' GetDirectories.
        Dim result As String = ""
        Dim printDir As String = AddBackSlash(PrintProjectDir) & "Products\"
        Dim folders() As String = IO.Directory.GetDirectories(printDir)
        For Each folder As String In folders
            Try
                Dim aFiles() As String = IO.Directory.GetFiles(folder)
                For Each aFile As String In aFiles
                    ' The lowercased path goes into the list; the delete uses the path as found.
                    Dim afileLower As String = aFile.ToLower
                    If afileLower.EndsWith(".pdf") Then
                        result &= afileLower & ","
                        If DeleteFilesNow Then IO.File.Delete(aFile)
                    End If
                    If afileLower.EndsWith(".png") Then
                        result &= afileLower & ","
                        If DeleteFilesNow Then IO.File.Delete(aFile)
                    End If
                    If afileLower.EndsWith(".jpg") Then
                        result &= afileLower & ","
                        If DeleteFilesNow Then IO.File.Delete(aFile)
                    End If
                    If afileLower.EndsWith(".dwg") Then
                        result &= afileLower & ","
                        If DeleteFilesNow Then IO.File.Delete(aFile)
                    End If
                Next

            Catch ex As Exception

            End Try

        Next
        ' Drops the final comma, e.g. 'a.pdf,b.png,' becomes 'a.pdf,b.png'; with no matches the
        ' result stays empty.
        If result.Length > 0 Then result = result.Remove(result.Length - 1, 1)
        Return result
    End Function
    ''' <summary>
    ''' Delegates entirely to the helper library; removeRootDir and errorMessage pass straight
    ''' through.
    ''' </summary>
    Public Function DeleteFolder(ByVal path As String, ByVal removeRootDir As Boolean, ByRef errorMessage As String) As Boolean
        Return CYRINO.CHelpers.FileIO.DeleteEntireDirectory(path, removeRootDir, errorMessage)
    End Function

#End Region
#Region "Geolocation"
    ''' <summary>
    ''' Pings the host from the app settings before searching. When offline or on error, the result
    ''' is a one-element array holding Nothing and errorMessage is set, so callers should check
    ''' errorMessage rather than the array length.
    ''' </summary>
    Public Function GetLocations(ByVal searchString As String, ByRef errorMessage As String) As String()
        Dim values(0) As String
        errorMessage = ""
        Try
            If My.Computer.Network.Ping(My.MySettings.Default.ConnectionCheckHost) Then
                Dim g As New CYRINO.Geolocation.Locate
                values = g.GetLocation(searchString)
            Else
                errorMessage = "Cannot connect to the internet."
            End If
        Catch ex As Exception
            errorMessage = ex.Message
        End Try
        Return values
    End Function
#End Region

    ''' <summary>
    ''' Returns the inner text of the first direct child whose name matches PropertyName in any
    ''' letter case. Gives Nothing when none matches, and an empty string only if the lookup throws,
    ''' e.g. when Node is Nothing.
    ''' </summary>
    Private Function GetElementValue(PropertyName As String, Node As XmlNode) As String
        Dim _PropertyName As String
        _PropertyName = PropertyName.ToLower
        Try
            For Each child As XmlNode In Node.ChildNodes
                If child.Name.ToLower = _PropertyName Then Return child.InnerText
            Next
        Catch ex As Exception
            Return ""
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the whole file into memory and uploads it with 0 as the first argument, returning the
    ''' service's integer reply. Files too long for CInt throw an overflow error, which is rethrown
    ''' as a photometry send failure.
    ''' </summary>
    Public Function UploadCloudFile(filePath As String) As Integer
        Try
            Dim fInfo As New FileInfo(filePath)
            Dim fStream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
            Dim bReader As New BinaryReader(fStream)
            Dim fileBytes() As Byte = bReader.ReadBytes(CInt(fInfo.Length))
            Dim ws As New WSVisual.Service
            Dim result As Integer = ws.UploadUserPhotometricFile(0, fileBytes)
            ws = Nothing
            bReader.Close()
            fStream.Close()
            Return result
        Catch ex As Exception
            Throw New Exception("Cannot send photometry. " & ex.Message)
        End Try
    End Function

#Region "WS007 webservices"


    ''' <summary>
    ''' Filled from the session response by StartApplicationSession. EndApplicationSession resets
    ''' SessionID, VisualUserID and Status to 0, while the other values keep their last content.
    ''' </summary>
    Public Property AppID As Integer
    Public Property AppName As String
    Public Property VisualUserID As Integer
    Public Property SessionID As Integer
    Public Property Status As Integer
    Public Property StatusMessage As String
    Public Property HasNewVersion As Boolean
    Public Property NewVersion As String
    Public Property DownloadURL As String
    Public Property ReleaseNotes As String
    ''' <summary>
    ''' The session object used by the logging, error reporting and project tracking methods below.
    ''' </summary>
    Public appState As New ApplicationState

    ''' <summary>
    ''' Starts an application session with the cloud services and stores the returned session details.
    ''' </summary>
    ''' <param name="appID">Application identifier at the cloud services.</param>
    ''' <param name="visualUserID">User identifier. Send 0 for unlicensed users</param>
    ''' <param name="appName">Not used.</param>
    ''' <param name="appVersion">Version of the calling application. You may pass an empty string or null.</param>
    ''' <param name="additionalDeviceInfo">Computer specific device info such as OS version, ram, cpu, gpu etc. You may pass an empty string or null.</param>
    ''' <returns>appSessionID if call success. 0 on error</returns>
    Public Function StartApplicationSession(ByVal appID As Integer, ByVal visualUserID As Integer, ByVal appName As String, appVersion As String, additionalDeviceInfo As String) As Integer
        ' Properties change only when a response arrives, so a Nothing response returns 0 and
        ' leaves the previous session values in place.
        Dim response As VisualServices.sessionResponse
        response = appState.StartApplicationSession(appID, visualUserID, appVersion, additionalDeviceInfo)
        If Not IsNothing(response) Then
            Me.AppID = appID
            Me.VisualUserID = visualUserID
            SessionID = response.SessionID
            Status = response.Status
            StatusMessage = response.StatusMessage
            HasNewVersion = response.HasNewerVersion
            NewVersion = response.NewVersion
            DownloadURL = response.DownloadURL
            ReleaseNotes = response.ReleaseNotes
            Return response.SessionID
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Closes the session. Should be called by the host app on exit.
    ''' </summary>
    Public Sub EndApplicationSession()
        appState.EndApplicationSession()
        SessionID = 0
        VisualUserID = 0
        Status = 0
    End Sub

    ''' <summary>
    ''' AddLogEntry and PushLogEntries both delegate to appState; this class keeps no log state of
    ''' its own.
    ''' </summary>
    Public Sub AddLogEntry(message As String, extraParameters As String, featureName As String)
        appState.AddLogEntry(message, extraParameters, featureName)
    End Sub

    Public Sub PushLogEntries()
        appState.PushLogEntries()
    End Sub

    ''' <summary>
    ''' Wraps the message in a new, never-thrown Exception tagged with source and reports it under
    ''' the current SessionID. That ID is 0 before StartApplicationSession succeeds or after
    ''' EndApplicationSession. The dialog is shown modeless, so the error code returns without
    ''' waiting for it.
    ''' </summary>
    Public Function SendApplicationError(message As String, source As String, otherInfo As String, showErrorDialog As Boolean, handled As Boolean) As String
        Dim ex As New Exception(message)
        ex.Source = source
        Dim result As ApplicationState.errorResult = appState.SendApplicationError(Me.SessionID, message, ex, source, otherInfo, handled)
        If showErrorDialog Then
            Dim dialog As New Dialogs.ErrorDialog
            dialog.SetError(message, ex, source, result)
            dialog.Show()
        End If
        Return result.ErrorCode
    End Function

    ''' <summary>
    ''' Same report as SendApplicationError, but under a session ID the caller supplies and with no
    ''' dialog.
    ''' </summary>
    Public Function SendApplicationErrorFromAnotherSession(sessionID As Integer, message As String, source As String, otherInfo As String, showErrorDialog As Boolean, handled As Boolean) As String
        Dim ex As New Exception(message)
        ex.Source = source
        Dim result As ApplicationState.errorResult = appState.SendApplicationError(sessionID, message, ex, source, otherInfo, handled)
        Return result.ErrorCode
    End Function
#End Region

#Region "Project Level Tracking"
    ''' <summary>
    ''' Product client in lighting library mode, used to turn photometry GUIDs into catalog details.
    ''' </summary>
    Private pdc As New ProductDataClient(ProductDataClient.dataModes.lightingLibraryMode)
    ''' <summary>
    ''' Items accumulate across calls until SendProjectTracking sends and clears both lists.
    ''' </summary>
    Dim projectLuminaires As New List(Of VisualServices.luminaireItem)
    Dim projectControls As New List(Of VisualServices.controlItem)

    ''' <summary>
    ''' With a GUID, catalog, manufacturer and IDs come from the product data lookup and the catalog
    ''' and manufac arguments are ignored. Without one, the passed values are used with IDs of 0.
    ''' Each call adds a new item, even for a repeated GUID.
    ''' </summary>
    Public Sub AddLuminaireToProjectTracking(photomGUID As String, catalog As String, manufac As String, quantity As Integer, quantityPer As Integer, hasPole As Boolean)
        Dim item As New VisualServices.luminaireItem
        If Not String.IsNullOrEmpty(photomGUID) Then
            Dim pdcItem = pdc.GetPhotometryFileByGUID(photomGUID)
            item.PhotometryID = pdcItem.PhotometryID
            item.Catalog = pdcItem.Catalog
            item.SeriesID = pdcItem.WebpageID
            item.Manufac = pdcItem.BrandAcronym

        Else
            item.PhotometryID = 0
            item.Catalog = catalog
            item.SeriesID = 0
            item.Manufac = manufac
        End If
        item.Quantity = quantity
        item.QuantityPer = quantityPer
        item.HasPole = hasPole
        projectLuminaires.Add(item)

    End Sub
    ''' <summary>
    ''' Sends nothing when both lists are empty. The lists are cleared only after SendProjectUpdates
    ''' returns, so if it throws, the items stay queued for the next call.
    ''' </summary>
    Public Sub SendProjectTracking(projectID As Integer, projectTitle As String, fileName As String)

        If projectLuminaires.Count = 0 AndAlso projectControls.Count = 0 Then
            Return
        End If
        appState.SendProjectUpdates(projectID, projectTitle, fileName, projectLuminaires, projectControls)
        projectLuminaires.Clear()
        projectControls.Clear()

    End Sub
#End Region

End Class
