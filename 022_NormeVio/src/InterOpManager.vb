Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Xml

Imports LT.CHelpers
Imports LT.CHelpers.Windows
Imports System.Reflection
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports PhotometryTELDENO.Enums
Imports System.Text.RegularExpressions
Imports System.Threading
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Net
Imports LT.Geolocation
Imports IXRARIX.CloudServices
Imports IXRARIX.CloudServices.VisualPublicProdData
Imports IXRARIX.CloudServices.VisualServices

<Microsoft.InteropFormTools.InteropForm()>
Partial Public Class InterOpManager
    ''' <summary>
    ''' Holds the folder passed to SetDirectoryLocations, which is the only shown code that assigns
    ''' it.
    ''' </summary>
    Public programDataDir As String = ""
    ''' <summary>
    ''' One progress manager is shared by ProgressStart, ProgressUpdate and ProgressEnd, so callers
    ''' are expected to start a progress display before updating or ending it.
    ''' </summary>
    Private progManager As New CYRINO.Controls.ProgressManager
    ''' <summary>
    ''' Session, log, error and project-tracking calls in this class all go through this single
    ''' ApplicationState instance, so they share one session context.
    ''' </summary>
    Public appState As New ApplicationState()

    ''' <summary>
    ''' Checks each folder in pathList for write access, and returns False after reporting any
    ''' folder that fails. If every folder passes, it starts a separate STA thread that preloads and
    ''' shows the browse dialog, then returns True without waiting for that dialog. If the thread
    ''' start throws, execution falls through both Try blocks to the end of the Function, which in
    ''' VB returns the default False.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    <STAThread()>
    Public Function InitializeDialogs() As Boolean
        Try
            Dim pathList As New ArrayList

            ' stuckPaths and pathErrors are parallel lists. Entry i of one belongs with entry i of
            ' the other, and the message loop below depends on that pairing.
            Dim stuckPaths As New ArrayList
            Dim pathErrors As New ArrayList
            For Each path As String In pathList
                ' Folders that do not exist are skipped rather than reported, so the message lists
                ' only folders that exist but could not be written to.
                If Not IO.Directory.Exists(path) Then
                    Continue For
                End If

                Try
                    'File access permissions need to be checked
                    Dim randomFile As String = AddBackSlash(path) & "temp.txt"

                    ' Writing a real file and then deleting it tests both create and delete
                    ' rights. If either step throws, the Catch marks the folder.
                    My.Computer.FileSystem.WriteAllText(randomFile, "test file to check permissions", False)
                    IO.File.Delete(randomFile)
                Catch ex As Exception
                    ' Every failure gets the same label, whatever exception was actually raised.
                    pathErrors.Add("Permission Denied")
                    stuckPaths.Add(path)
                End Try
            Next
            If stuckPaths.Count > 0 Then
                Dim msgBoxMsg As String = "Visual has detected a file access issue. " & vbCrLf &
                    "Please make sure you have permissions to the following folders." & vbCrLf

                ' pathDex moves through pathErrors in step with the For Each over stuckPaths, so
                ' each path is printed with its own label.
                Dim pathDex As Integer = 0
                For Each path As String In stuckPaths
                    msgBoxMsg = msgBoxMsg & vbCrLf & pathErrors(pathDex) & ":   " & path
                    pathDex += 1
                Next

                msgBoxMsg = msgBoxMsg & vbCrLf & vbCrLf & "If problem persists re-install Visual as an administrator or contact Visual support."
                ' The issue is reported through modMain.ErrorHandle. Returning False here means
                ' the dialog preload thread is never started.
                modMain.ErrorHandle(msgBoxMsg, Nothing, "", "", False, False, "Visual Access Issues", False)
                Return False
            End If
        Catch ex As Exception

        End Try

        Try
            Dim thread1 As System.Threading.Thread = Nothing
            If (thread1 IsNot Nothing) Then
                thread1.Abort()
                thread1 = Nothing
            End If

            ' DoWork shows a modal form, and WinForms forms need a single-threaded apartment. The
            ' apartment state must therefore be set before Start, because it cannot be changed
            ' once the thread is running.
            thread1 = New System.Threading.Thread(AddressOf DoWork)
            thread1.SetApartmentState(Threading.ApartmentState.STA)
            ' ShowDialog runs its own message loop on the new thread, so this call returns as soon
            ' as the thread starts.
            thread1.Start()
            Return True
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Runs on the background thread. It creates the browse dialog, marks it as a first load, runs
    ''' its web-service preloading, then shows it modally and disposes it once it closes. Any
    ''' failure appears as a message box on this thread and does not reach InitializeDialogs.
    ''' </summary>
    Private Sub DoWork()
        Try
            Dim DlgPreLoad = New frmBrowseDialog
            DlgPreLoad.IsFirstLoad = True

            DlgPreLoad.PreLoadWSCalls()
            DlgPreLoad.ShowDialog()
            DlgPreLoad.Dispose()
        Catch ex As Exception
            MsgBox("Cannot pre load selection tool. " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Trims surrounding spaces and ensures exactly one trailing backslash. For example, " C:\Data
    ''' " becomes "C:\Data\", while "C:\Data\" is returned unchanged. An empty string becomes "\",
    ''' and Nothing throws on Trim.
    ''' </summary>
    Private Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then Return cPath.Trim
        Return cPath.Trim & "\"
    End Function

    Public Sub SetDirectoryLocations(ByVal programDataDir As String)
        ' The parameter has the same name as the field, so Me is needed to reach the field.
        Me.programDataDir = programDataDir
    End Sub

    ''' <summary>
    ''' Packs the caller's window bounds into a Rectangle so the progress window can be placed
    ''' against that window. For example, (100, 50, 800, 600) describes a parent at x=100, y=50 that
    ''' is 800 by 600.
    ''' </summary>
    Public Sub ProgressStart(ByVal Title As String, ByVal Message As String, ByVal ParentLeft As Integer, ByVal ParentTop As Integer, ByVal ParentWidth As Integer, ByVal ParentHeight As Integer)
        Dim parentRect As Rectangle = New Rectangle(ParentLeft, ParentTop, ParentWidth, ParentHeight)
        progManager.StartProgress(Nothing, Title, Message, 0, False, False, True, parentRect)
    End Sub

    Public Sub ProgressUpdate(ByVal Message As String)
        progManager.UpdateMessage(Message, 0)
    End Sub

    Public Sub ProgressEnd()
        progManager.EndProgress()
    End Sub
    ''' <summary>
    ''' Loads the XML and takes the first Model element found at any depth under a root Models
    ''' element. It scans that element's direct children for one named previewimage, ignoring case,
    ''' and decodes its Base64 text through GetImage. It returns Nothing when there is no such
    ''' child. failPoint records the stage reached, so the wrapped exception says where the load
    ''' stopped.
    ''' </summary>
    Public Function GetImageFromModelFile(xmlFile As String) As Image
        Dim failPoint As String = "Create Image"
        Dim newImage As Image = Nothing
        Try

            failPoint = "Open XML Doc"
            Dim xmlDoc As New System.Xml.XmlDocument()
            xmlDoc.Load(xmlFile)

            failPoint = "Get XML Node"
            ' SelectSingleNode gives only the first match. If no Model exists, testNode is
            ' Nothing, the loop below throws, and the error is reported at the "Get XML Node"
            ' stage.
            Dim testNode As XmlElement = xmlDoc.SelectSingleNode("/Models//Model")
            Dim imageNode As XmlElement = Nothing
            Dim hasPreviewNode As Boolean = False

            ' Each direct child is cast to XmlElement, so the Model element is expected to contain
            ' only element children. A text or comment node there throws and is wrapped like any
            ' other failure.
            For Each node As XmlElement In testNode
                If node.Name.ToLower = "previewimage" Then
                    imageNode = node
                    hasPreviewNode = True
                    Exit For
                End If
            Next

            If hasPreviewNode Then
                newImage = GetImage(imageNode.InnerText)
            End If

            testNode = Nothing
            xmlDoc = Nothing
            Return newImage
        Catch ex As Exception
            Throw New Exception("Cannot get image from xml file at '" & failPoint & "'. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the update check against the product database opened with an empty data path.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub CheckForProductUpdates(Silent As Boolean)
        CheckForProductUpdatesWithProdDir(Silent, "")
    End Sub

    ''' <summary>
    ''' Opens the product database at ProgramDataPath and shows the update dialog only when an
    ''' update is scheduled. Silent is passed to two of the dialog's arguments. Every exception is
    ''' swallowed, so a failed check never reaches the caller.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub CheckForProductUpdatesWithProdDir(Silent As Boolean, ProgramDataPath As String)
        Try
            Dim pdbu As New CYRINO.ProductSelection.ProductDataBaseUpdates(New CYRINO.ProductSelection.ProductDataBase(ProgramDataPath))
            If pdbu.IsUpdateScheduled Then
                If pdbu.ShowDialog("", Silent, Silent, False, 5, "", False) Then
                End If
            End If
            pdbu = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Extracts the preview embedded in a model XML file and writes it to disk. Save with no format
    ''' argument keeps the image's own encoding, so the extension of jpgImageFileName does not
    ''' choose the format. When the file has no preview, newImage is Nothing and the save fails at
    ''' the "Save to file system" stage.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetImageFileFromModelFile(xmlFile As String, jpgImageFileName As String) As Boolean
        Dim failPoint As String = "Create Image"
        Dim newImage As Image = Nothing
        Try
            newImage = GetImageFromModelFile(xmlFile)

            failPoint = "Save to file system"
            newImage.Save(jpgImageFileName)
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create image file from xml file at '" & failPoint & "'. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Resizes the image file to pixelWidth and encodes it as a Base64 PNG element. It then removes
    ''' any existing previewimage children of the first Model element and inserts the new element as
    ''' that Model's first child. The result is written next to the source with a .mod extension.
    ''' For example, C:\m\lamp.xml produces C:\m\lamp.mod, and a source that is already .mod is
    ''' overwritten.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function PackImageToXMLFile(xmlFile As String, jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Dim failPoint As String = "Create Image"
        Try
            Dim newImage As Image = CreateThumbnailImageByWidth(jpgImageFileName, pixelWidth)

            failPoint = "Open XML Doc"
            Dim xmlDoc As New System.Xml.XmlDocument()
            xmlDoc.Load(xmlFile)

            failPoint = "Get XML Node"
            Dim testNode As XmlElement = xmlDoc.SelectSingleNode("/Models//Model")

            ' The element is created in the bin.base64 namespace by AddImageChildNode, and its
            ' name is given here in mixed case. The case-insensitive name test below therefore
            ' also matches elements written by earlier runs.
            Dim childNode As XmlElement = AddImageChildNode(xmlDoc, "Previewimage", newImage)
            Dim hasPreviewNode As Boolean = False

            For Each node As XmlElement In testNode
                If node.Name.ToLower = "previewimage" Then
                    testNode.RemoveChild(node)
                    hasPreviewNode = True
                End If
            Next

            ' If Model has no children, FirstChild is Nothing, and XmlNode.InsertBefore with a
            ' null reference node appends the element at the end. The preview is therefore added
            ' in both cases.
            testNode.InsertBefore(childNode, testNode.FirstChild)

            failPoint = "Save xml file"
            Dim newXmlFileName As String = Path.GetDirectoryName(xmlFile) & "\" & Path.GetFileNameWithoutExtension(xmlFile) & ".mod"

            ' Passing Nothing as the encoding makes XmlTextWriter write UTF-8 and leave the
            ' encoding attribute out of the XML declaration. Indented formatting puts each element
            ' on its own line.
            Dim tw As New XmlTextWriter(newXmlFileName, Nothing)
            tw.Formatting = Formatting.Indented
            xmlDoc.Save(tw)
            tw.Close()

            testNode = Nothing
            xmlDoc = Nothing
            tw = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create image to xml file at '" & failPoint & "'. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Runs the image editor's file-open dialog inside this process. When the user confirms, it
    ''' clones the editor's current image, writes it as a BMP to ImageFileName, and returns that
    ''' path. It returns "" when the dialog is cancelled. OriginallySelectedFile returns the name of
    ''' the file the editor opened.
    ''' </summary>
    Public Function GetBMPFromImageDialog_Internal(ImageFileName As String, InitialBrowseDir As String, WinHandle As IntPtr,
                                          FileTypeString As String, PDFResolution As Integer, ByRef OriginallySelectedFile As String,
                                          ByRef PDFPageNumber As Integer) As String
        Dim ReturnFile As String = ""

        Dim ImageEditor As New CYRINO.Imaging.ImageEditorDialog
        WinHandle = Nothing

        ImageEditor.StartPosition = FormStartPosition.CenterScreen
        ImageEditor.Left = 800
        ImageEditor.ShowRenderTimes = False
        ImageEditor.HideScaleUI = True
        ' TopMost keeps the editor dialog above the caller's windows while it is open.
        ImageEditor.TopMost = True
        If ImageEditor.OpenFromDialog(New CYRINO.CHelpers.Windows.WindowWrapper(WinHandle), Nothing, "", InitialBrowseDir, True, FileTypeString, PDFResolution, True, PDFPageNumber, 0.0, True) Then

            Try
                ' Cloning gives a bitmap separate from the editor's own image, because the editor
                ' is disposed at the end of this method.
                Dim NewBitMap As System.Drawing.Bitmap = ImageEditor.MyImage.Clone
                NewBitMap.Save(ImageFileName, System.Drawing.Imaging.ImageFormat.Bmp)
                NewBitMap = Nothing
            Catch ex As Exception
                Throw New Exception("Error writing BMP file. " & ex.Message)
            End Try

            InitialBrowseDir = ImageEditor.LastPathBrowsed
            ReturnFile = ImageFileName
            ImageFileName = ImageEditor.MyFileName
            OriginallySelectedFile = ImageEditor.MyFileName
        Else
            ReturnFile = ""
        End If
        ImageEditor.Dispose()
        Return ReturnFile
    End Function

    ''' <summary>
    ''' Delegates the image dialog to the rasterizer executable that sits in this assembly's folder,
    ''' then reads the outcome from files. An existing BMP means success. A .pdf with the same base
    ''' name means the pick was a PDF, and a matching .config supplies its page and resolution. If
    ''' the BMP is missing but the parameter file exists, that file holds the error text. If neither
    ''' exists, the call counts as a cancel and returns "".
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetBMPFromImageDialog(ImageFileName As String, InitialBrowseDir As String, WinHandle As IntPtr,
                                          FileTypeString As String, PDFResolution As Integer, ByRef OriginallySelectedFile As String,
                                          ByRef PDFPageNumber As Integer) As String

        ' GetTempFileName creates an empty .tmp file, and ChangeExtension derives a sibling name
        ' from it. For example, tmpA1.tmp gives tmpA1.bmp, a file that does not yet exist for the
        ' helper to write.
        If String.IsNullOrEmpty(ImageFileName) Then ImageFileName = Path.ChangeExtension(Path.GetTempFileName, ".bmp")
        Dim s = IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & "\LT.Imaging.PDFRasterizer.exe"
        ' The .txt name is derived the same way, so it does not exist until the helper creates it.
        ' Its existence later is therefore a signal from the helper.
        Dim paramFile As String = Path.ChangeExtension(Path.GetTempFileName, ".txt")
        ' The helper reads these arguments by position: verb, parameter file, output BMP, original
        ' file, file types, resolution and page. Reordering them here would break that contract.
        Dim paramString As String = AddParam("getbmpfromimagedialog") & AddParam(paramFile) & AddParam(ImageFileName) & AddParam(OriginallySelectedFile) & AddParam(FileTypeString) & AddParam(PDFResolution) & AddParam(PDFPageNumber)
        Dim psi As New ProcessStartInfo(s, paramString)
        psi.WindowStyle = ProcessWindowStyle.Hidden
        Dim p As Process = Process.Start(psi)

        ' 1,800,000 ms is 30 minutes. WaitForExit returns False when that time runs out, and the
        ' call then throws a timeout.
        Dim MaxMilleSeconds As Integer = 1800000
        If p.WaitForExit(MaxMilleSeconds) = False Then
            Throw New Exception("Timeout, operation took too long.")
        End If

        If System.IO.File.Exists(ImageFileName) Then
            OriginallySelectedFile = ImageFileName
            Dim pdfFile As String = Path.ChangeExtension(ImageFileName, ".pdf")
            If System.IO.File.Exists(pdfFile) = True Then
                OriginallySelectedFile = pdfFile
                Dim configFile As String = Path.ChangeExtension(ImageFileName, ".config")
                If System.IO.File.Exists(configFile) Then
                    Dim lines As String() = System.IO.File.ReadAllLines(configFile)
                    ' Only the second and third lines of the config are read, as the page and the
                    ' resolution. A config with fewer than three lines throws an index error. The
                    ' page number reaches the caller through the ByRef parameter.
                    PDFPageNumber = CInt(lines(1))
                    PDFResolution = CInt(lines(2))
                End If
            End If
        Else
            If System.IO.File.Exists(paramFile) Then
                ' The parameter file carries the helper's error text, which becomes part of the
                ' exception message.
                Throw New Exception("File not created." & Environment.NewLine & IO.File.ReadAllText(paramFile))
            Else
                ' With neither an output image nor an error file, the run is treated as cancelled
                ' and the method returns an empty path.
                ImageFileName = ""
            End If
        End If
        Return ImageFileName
    End Function

    ''' <summary>
    ''' Uses SelectedFile both as the requested output path and as the ByRef original-file slot.
    ''' After a successful run it holds the BMP path, or the PDF path when a PDF was picked.
    ''' Resolution is fixed at 96. The method returns True only when SelectedFile is non-empty and
    ''' that file exists.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function ShowImageSelectionDialog(ByRef InitialBrowseDir As String, WinHandle As IntPtr, FileTypeString As String, ByRef SelectedFile As String, ByRef PDFPageNumber As Integer) As Boolean
        Dim ReturnValue As Boolean = False
        GetBMPFromImageDialog(SelectedFile, InitialBrowseDir, WinHandle, FileTypeString, 96, SelectedFile, PDFPageNumber)
        If String.IsNullOrEmpty(SelectedFile) = False Then
            If System.IO.File.Exists(SelectedFile) = True Then
                ReturnValue = True
            End If
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Converts a file in-process through the image editor. It loads the file, using PDFPageNumber
    ''' for PDFs, then writes the editor's image as a BMP to OutPutBMP, creating the folder and
    ''' removing any old file first. It returns False when the editor cannot load the file or has no
    ''' image.
    ''' </summary>
    Public Function SaveAsBMPImageFile_Internal(ByVal InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean
        Dim ReturnValue As Boolean = False

        Dim ImageEditor As New CYRINO.Imaging.ImageEditorDialog
        ImageEditor.outputResolution = OutputResolution

        If ImageEditor.SetFileByFileName(InputImageOrPDF, PDFPageNumber) Then
            If IsNothing(ImageEditor.MyImage) = False Then
                Dim directoryName = IO.Path.GetDirectoryName(OutPutBMP)
                If Not String.IsNullOrEmpty(directoryName) AndAlso System.IO.Directory.Exists(directoryName) = False Then System.IO.Directory.CreateDirectory(directoryName)
                Try
                    ' Errors from deleting an old file, such as a lock, are ignored here. A real
                    ' write problem then shows up when the new file is written.
                    System.IO.File.Delete(OutPutBMP)
                Catch ex As Exception

                End Try
                ' The Bitmap(Image) constructor copies the pixels into a separate bitmap, so B
                ' stays usable after the editor is disposed.
                Dim B As New Bitmap(ImageEditor.MyImage)
                Thread.Sleep(100)
                Try
                    ' The BMP is first encoded into memory and then written to the file in one
                    ' block. If any step throws, the Catch falls back to saving straight to the
                    ' path.
                    Dim MS = New System.IO.MemoryStream()
                    Dim FS As New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
                    B.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                    Dim bytes = MS.ToArray
                    FS.Write(bytes, 0, bytes.Length)
                    FS.Flush()
                    FS.Dispose()

                    FS = Nothing
                    MS = Nothing
                Catch ex As Exception
                    B.Save(OutPutBMP, System.Drawing.Imaging.ImageFormat.Bmp)
                End Try

                B.Dispose()
                B = Nothing
                ReturnValue = True
            End If
        End If

        ImageEditor.Dispose()
        ImageEditor = Nothing
        ' Forcing a collection after disposing the editor tells the runtime to reclaim the large
        ' image objects released above right away.
        GC.Collect()
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Chooses one of three routes. A .bmp input is copied byte for byte. Any other non-PDF image
    ''' is decoded and re-encoded as BMP in this process. A PDF is rasterized by the external helper
    ''' at OutputResolution and PDFPageNumber. Extensions are compared after ToLower, so "Plan.PDF"
    ''' takes the helper route.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function SaveAsBMPImageFile(InputImageOrPDF As String, ByRef OutputResolution As Integer, ByRef OutPutBMP As String, ByRef PDFPageNumber As Integer) As Boolean
        ' Or evaluates both tests, which is harmless because IsNullOrEmpty accepts Nothing. Empty
        ' arguments or a missing input return False before any file is touched.
        If String.IsNullOrEmpty(InputImageOrPDF) = True Or String.IsNullOrEmpty(OutPutBMP) = True Then Return False
        If System.IO.File.Exists(InputImageOrPDF) = False Then Return False

        If InputImageOrPDF.ToLower.EndsWith(".pdf") = False Then
            Dim ReturnValue As Boolean = False
            Dim directoryName = IO.Path.GetDirectoryName(OutPutBMP)
            If Not String.IsNullOrEmpty(directoryName) AndAlso System.IO.Directory.Exists(directoryName) = False Then System.IO.Directory.CreateDirectory(directoryName)
            Try
                System.IO.File.Delete(OutPutBMP)
            Catch ex As Exception

            End Try
            Dim OriginalImage As System.Drawing.Image = Nothing
            Dim B As System.Drawing.Bitmap = Nothing
            Try
                If InputImageOrPDF.ToLower.EndsWith(".bmp") Then
                    Try
                        ' Copying with overwrite sets ReturnValue to True, which skips the
                        ' re-encode block below.
                        System.IO.File.Copy(InputImageOrPDF, OutPutBMP, True)
                        ReturnValue = True
                    Catch ex As Exception
                        Throw New Exception("Cannot copy original bmp file. " & ex.Message)
                    End Try
                Else
                    ' Reading the whole file first means the source is not held open.
                    ' Image.FromStream needs its stream for as long as the image lives, so the
                    ' pixels are copied into B before the Using block closes the MemoryStream.
                    Dim bytes As Byte() = System.IO.File.ReadAllBytes(InputImageOrPDF)
                    Using ms As System.IO.MemoryStream = New IO.MemoryStream(bytes)
                        OriginalImage = System.Drawing.Image.FromStream(ms)
                        B = New Bitmap(OriginalImage)
                    End Using
                End If
            Catch ex As Exception
                Throw New Exception("Cannot open original bmp file. " & ex.Message)
            End Try
            If ReturnValue = False Then
                Thread.Sleep(200)
                Try
                    Try
                        Dim MS = New System.IO.MemoryStream()
                        Dim FS As New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
                        B.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
                        Dim bytes = MS.ToArray
                        FS.Write(bytes, 0, bytes.Length)
                        FS.Flush()
                        FS.Dispose()

                        FS = Nothing
                        MS = Nothing
                        ReturnValue = True
                    Catch ex As Exception
                        ' This fallback writes directly to the path with GDI+ when the
                        ' memory-then-file write fails. Either way the method counts as successful
                        ' unless this save also throws.
                        B.Save(OutPutBMP, System.Drawing.Imaging.ImageFormat.Bmp)
                        ReturnValue = True
                    End Try
                Catch ex As Exception
                    Throw New Exception("Cannot save bmp file. " & ex.Message)
                End Try

                B.Dispose()
                B = Nothing
            End If
            Return ReturnValue
        End If

        Dim RetVal As Boolean = False

        ' The PDF route uses the same helper, but the argument order is verb, parameter file,
        ' input, resolution, output BMP, page. It runs with a normal window instead of a hidden
        ' one.
        Dim s = IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & "\LT.Imaging.PDFRasterizer.exe"
        Dim paramFile As String = Path.ChangeExtension(Path.GetTempFileName, ".txt")
        Dim paramString As String = AddParam("SaveAsBMPImageFile") & AddParam(paramFile) & AddParam(InputImageOrPDF) & AddParam(OutputResolution) & AddParam(OutPutBMP) & AddParam(PDFPageNumber)
        Dim psi As New ProcessStartInfo(s, paramString)
        psi.WindowStyle = ProcessWindowStyle.Normal
        Dim p As Process = Process.Start(psi)

        Dim MaxMilleSeconds As Integer = 1800000
        If p.WaitForExit(MaxMilleSeconds) = False Then
            Throw New Exception("Timeout, operation took too long.")
        End If

        ' Success depends only on whether the output file now exists. A parameter file written by
        ' the helper turns a missing output into an exception that carries its text.
        If System.IO.File.Exists(OutPutBMP) = True Then
            RetVal = True
        Else
            If System.IO.File.Exists(paramFile) Then
                Throw New Exception("Output file not found at: " & OutPutBMP & Environment.NewLine & IO.File.ReadAllText(paramFile))
            Else
                RetVal = False
            End If
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Quotes one argument using the Windows command-line rules. Backslashes that come before a
    ''' quote are doubled and the quote is escaped. Trailing backslashes are doubled so they do not
    ''' escape the closing quote. For example, C:\Dir\ becomes "C:\Dir\\", and x\"y becomes
    ''' "x\\\"y". Concatenating with "" turns Nothing and numbers into text. The leading space keeps
    ''' chained arguments separate.
    ''' </summary>
    Private Function AddParam(ByVal param As String)
        Dim escaped As String = Regex.Replace(param & "", "(\\*)""", "$1$1\""")
        escaped = Regex.Replace(escaped, "(\\+)$", "$1$1")
        Return " " & Chr(34) & escaped & Chr(34)
    End Function

    ''' <summary>
    ''' Downloads a zip for the product GUID from the product info web service and extracts its
    ''' entries under DestinationFolder. The path of the .rfa entry seen last is reported through
    ''' OutputRevitFile. Errors while reading the archive are wrapped as download errors. The
    ''' OpenRead call comes before the Try, so a connection failure reaches the caller unwrapped.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function DowloadRevitModel(ProductGUID As String, DestinationFolder As String, ByRef OutputRevitFile As String) As Boolean
        Dim ReturnValue As Boolean = False

        Dim remoteUri As String = "http://www.products.example/Tools/ProductInfo.aspx?get=rfa&photomguid=" & ProductGUID

        Dim myWebClient As New WebClient()

        Dim myStream As Stream = myWebClient.OpenRead(remoteUri)

        Try
            Dim stream As New ZipInputStream(myStream)

            Dim theEntry As ZipEntry = stream.GetNextEntry()

            Do While Not theEntry Is Nothing
                Dim directoryName As String = theEntry.Name

                ' This 4096-byte array (indices 0 to 4095) is the buffer StreamUtils.Copy uses to
                ' move each entry's data.
                Dim data As Byte() = New Byte(4095) {}

                Dim fileName As String = Path.Combine(DestinationFolder, directoryName)
                ' Entries whose names climb out of the target, such as ..\..\x.dll, are skipped.
                ' So are rooted names, which Path.Combine returns unchanged. Both resolve outside
                ' DestinationFolder.
                If Not IsInsideFolder(DestinationFolder, fileName) Then
                    theEntry = stream.GetNextEntry()
                    Continue Do
                End If
                Dim theDirectory As String = Path.GetDirectoryName(fileName)

                ' For a directory entry such as sub/, the combined path is dest\sub/, and
                ' GetDirectoryName gives dest\sub. The folder is therefore created even though
                ' nothing is written for that entry.
                If theDirectory.Length > 0 Then
                    Directory.CreateDirectory(theDirectory)
                End If

                If Not theEntry.IsDirectory Then
                    Using streamWriter As FileStream = File.Create(fileName)
                        ' ZipInputStream reads only to the end of the current entry, so the copy
                        ' stops at that entry's last byte.
                        StreamUtils.Copy(stream, streamWriter, data)
                    End Using
                End If

                theEntry = stream.GetNextEntry()

                ' fileName still refers to the entry just written, even though the stream has
                ' already moved on. With no .rfa entry, OutputRevitFile keeps its incoming value.
                ' With several, the last one wins.
                If fileName.ToLower.EndsWith(".rfa") Then
                    OutputRevitFile = fileName
                End If
            Loop

            ReturnValue = True
        Catch ex As Exception
            Throw New Exception("Download error: " & ex.Message)
        End Try


        Return ReturnValue
    End Function

    ''' <summary>
    ''' Resolves both paths to full form and checks whether the file path starts with the base. The
    ''' separator appended to the base means C:\Out does not match C:\Outside\f.txt. An empty base
    ''' means the current directory. The comparison ignores case, as Windows paths do.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseFolder As String, ByVal filePath As String) As Boolean
        Dim fullBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseFolder), ".", baseFolder))
        If Not fullBase.EndsWith(Path.DirectorySeparatorChar.ToString()) Then fullBase &= Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(filePath)
        Return fullPath.StartsWith(fullBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Decodes Base64 text into an image. Empty text gives Nothing, and malformed Base64 throws a
    ''' FormatException. The MemoryStream is left open because Image.FromStream needs it for the
    ''' image's lifetime.
    ''' </summary>
    Public Function GetImage(ByVal str As String) As Image
        If str <> "" Then
            Dim MemStream As New System.IO.MemoryStream(System.Convert.FromBase64String(str))
            Return System.Drawing.Image.FromStream(MemStream)
        Else : Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Draws img unscaled at the origin onto a new bitmap of the same size, which by default is
    ''' 32-bit ARGB, and encodes the result as PNG. The PNG bytes become Base64 text in an element
    ''' created in the bin.base64 namespace. The source's own pixel format and encoding therefore do
    ''' not carry over.
    ''' </summary>
    Public Function AddImageChildNode(ByVal xd As XmlDocument, ByVal name As String, ByVal img As Image) As XmlElement
        Dim xe As XmlElement = xd.CreateElement(name, "bin.base64")
        xe.InnerText = ""
        Dim tmpMemStream As New System.IO.MemoryStream
        Dim tmpImg As Image = New Bitmap(img.Width, img.Height)
        Dim tg As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpImg)
        tg.DrawImageUnscaled(img, New Point(0, 0))
        tmpImg.Save(tmpMemStream, System.Drawing.Imaging.ImageFormat.Png)
        Dim strIMG As String = System.Convert.ToBase64String(tmpMemStream.ToArray)
        xe.InnerText = strIMG
        tg.Dispose()
        Return xe
    End Function


    ''' <summary>
    ''' Scales the image to pixelWidth and derives the height from the aspect ratio. For example, a
    ''' 1600x1200 source has ratio 1.333, so a width of 400 gives CInt(300) = 300 rows. The
    ''' FileStream stays open until drawing is finished, because a Bitmap built from a stream reads
    ''' from it.
    ''' </summary>
    Public Function CreateThumbnailImageByWidth(imageFile As String, pixelWidth As Integer) As Bitmap

        Try
            Dim loadedImage As New FileStream(imageFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            Dim aspectRatio As Single = originalImage.Width / originalImage.Height
            Dim thumbnailImage As New Bitmap(pixelWidth, CInt(pixelWidth / aspectRatio))
            Using thumbnailGraph As Graphics = Graphics.FromImage(thumbnailImage)

                thumbnailGraph.SmoothingMode = SmoothingMode.HighQuality
                thumbnailGraph.CompositingQuality = CompositingQuality.HighQuality
                thumbnailGraph.InterpolationMode = InterpolationMode.High

                ' The destination rectangle is one pixel short on each axis, so the last column
                ' and row of the thumbnail keep the blank background.
                Dim imageRectangle As New Rectangle(0, 0, thumbnailImage.Width - 1, thumbnailImage.Height - 1)
                thumbnailGraph.DrawImage(originalImage, imageRectangle)

            End Using


            originalImage = Nothing
            loadedImage.Close()

            Return thumbnailImage
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Stretches the image to exactly pixelWidth by pixelHeight without keeping its aspect ratio.
    ''' For example, 1600x1200 scaled to 200x200 is squeezed horizontally. The result is copied and
    ''' written as BMP through a memory buffer, and True is returned only after the write.
    ''' </summary>
    Public Function CreateThumbnailImageByWidthAndHeight(imageFile As String, OutPutBMP As String, pixelWidth As Integer, pixelHeight As Integer) As Boolean

        Try
            Dim loadedImage As New FileStream(imageFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            Dim thumbnailImage As New Bitmap(pixelWidth, pixelHeight)
            Using thumbnailGraph As Graphics = Graphics.FromImage(thumbnailImage)

                thumbnailGraph.SmoothingMode = SmoothingMode.HighQuality
                thumbnailGraph.CompositingQuality = CompositingQuality.HighQuality
                thumbnailGraph.InterpolationMode = InterpolationMode.High

                Dim imageRectangle As New Rectangle(0, 0, thumbnailImage.Width - 1, thumbnailImage.Height - 1)
                thumbnailGraph.DrawImage(originalImage, imageRectangle)

            End Using
            Dim bmp As New Bitmap(thumbnailImage)
            System.Threading.Thread.Sleep(100)
            Dim MS = New System.IO.MemoryStream()
            Dim FS As New FileStream(OutPutBMP, FileMode.Create, FileAccess.ReadWrite)
            bmp.Save(MS, System.Drawing.Imaging.ImageFormat.Bmp)
            Dim bytes = MS.ToArray
            FS.Write(bytes, 0, bytes.Length)
            FS.Flush()
            FS.Dispose()

            FS = Nothing
            MS = Nothing
            originalImage = Nothing
            loadedImage.Close()

            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Scales the image to pixelHeight and derives the width from the aspect ratio. For example, a
    ''' 1600x1200 source at height 150 gives CInt(200) = 200 columns. The file is encoded as PNG,
    ''' whatever extension newJPGThumbnailImageFile carries.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function CreateThumbnailImage(imageFile As String, newJPGThumbnailImageFile As String, pixelHeight As Integer) As Boolean

        Try
            Dim loadedImage As New FileStream(imageFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            Dim aspectRatio As Single = originalImage.Width / originalImage.Height
            Dim thumbnailImage As New Bitmap(CInt(pixelHeight * aspectRatio), pixelHeight)
            Using thumbnailGraph As Graphics = Graphics.FromImage(thumbnailImage)

                thumbnailGraph.SmoothingMode = SmoothingMode.HighQuality
                thumbnailGraph.CompositingQuality = CompositingQuality.HighQuality
                thumbnailGraph.InterpolationMode = InterpolationMode.High

                Dim imageRectangle As New Rectangle(0, 0, thumbnailImage.Width - 1, thumbnailImage.Height - 1)
                thumbnailGraph.DrawImage(originalImage, imageRectangle)

            End Using

            'Save the new thumbnail.
            thumbnailImage.Save(newJPGThumbnailImageFile, ImageFormat.Png)

            thumbnailImage = Nothing
            originalImage = Nothing
            loadedImage.Close()

            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save thumbnail image as JPeg. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads the model file's header image through ModelFile.GetFileHeader, scales it to pixelWidth
    ''' with the height derived from its aspect ratio, and saves it as JPEG. A header without an
    ''' image throws on the ratio calculation, and the error is wrapped.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function CreateModelImage(vmFile As String, jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Try
            Dim img As Image

            Dim mf As New CYRINO.ProductSelection.ModelFile()
            Dim mfh As CYRINO.ProductSelection.ModelFileHeader = mf.GetFileHeader(vmFile)
            img = mfh.Image

            Dim aspectRatio As Single = img.Width / img.Height
            Dim previewImage As New Bitmap(pixelWidth, CInt(pixelWidth / aspectRatio))
            Using previewGraph As Graphics = Graphics.FromImage(previewImage)

                previewGraph.SmoothingMode = SmoothingMode.HighQuality
                previewGraph.CompositingQuality = CompositingQuality.HighQuality
                previewGraph.InterpolationMode = InterpolationMode.High

                Dim imageRectangle As New Rectangle(0, 0, previewImage.Width - 1, previewImage.Height - 1)
                previewGraph.DrawImage(img, imageRectangle)

            End Using

            previewImage.Save(jpgImageFileName, ImageFormat.Jpeg)

            img = Nothing
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create model image. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Validates the license, parses the photometric file, renders a simple polar plot pixelWidth
    ''' wide and saves it as JPEG. Any failure is rethrown with a "Cannot create polar plot" prefix.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function CreatePolarPlotImage(iesFile As String, ByRef jpgImageFileName As String, pixelWidth As Integer) As Boolean
        Try
            Dim pc As New PhotometryTELDENO.PhotomTeldeno
            pc.ValidateLicenseGUID("{PHOTOMETRYCTL-LICENSE-GUID-PLACEHOLDER}")
            pc.ParseFile(iesFile, True, True)
            Dim polarImage As Bitmap = CType(pc.MakeSimplePolarPlotToImage(LegendStyle.EasyByCandelas, Color.White, True, True,
                                            True, pixelWidth, True, True, 290, True), Bitmap)

            polarImage.Save(jpgImageFileName, ImageFormat.Jpeg)
            Return True
        Catch ex As Exception
            Throw New Exception("Cannot create polar plot. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Parses the photometric file and returns the value of its DISTRIBUTION keyword. Any failure,
    ''' including a parse error, returns "" instead of throwing.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetDistributionFromKeyword(iesFile As String) As String
        Try
            Dim pc As New PhotometryTELDENO.PhotomTeldeno
            pc.ValidateLicenseGUID("{PHOTOMETRYCTL-LICENSE-GUID-PLACEHOLDER}")
            pc.ParseFile(iesFile, True, True)

            Dim distro As String = pc.DataClass.KeyWords.DISTRIBUTION

            pc = Nothing
            GC.Collect()

            Return distro
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Converts the efficiency taken from the original data to an integer percentage. VB's CInt
    ''' rounds halves to the even number, so 72.5 gives "72%" and 73.5 gives "74%". Any failure
    ''' returns "".
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetEfficiencyFromKeyword(iesFile As String) As String
        Try
            Dim pc As New PhotometryTELDENO.PhotomTeldeno
            pc.ValidateLicenseGUID("{PHOTOMETRYCTL-LICENSE-GUID-PLACEHOLDER}")
            pc.ParseFile(iesFile, True, True)

            Dim eff As String = CInt(pc.DataClass.EfficiencyFromOriginal) & "%"

            pc = Nothing
            GC.Collect()

            Return eff
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Decodes the file and re-encodes it as JPEG. The source stream is closed only after Save,
    ''' because the Bitmap reads from it until then.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function ConvertImagetoJPG(OriginalFile As String, NewFile As String) As Boolean
        Try
            Dim loadedImage As New FileStream(OriginalFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            originalImage.Save(NewFile, ImageFormat.Jpeg)
            originalImage = Nothing
            loadedImage.Close()

            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save image as JPeg. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Decodes the file and re-encodes it as PNG. The source stream is closed only after Save, for
    ''' the same reason as in ConvertImagetoJPG.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function ConvertImagetoPNG(OriginalFile As String, NewFile As String) As Boolean
        Try
            Dim loadedImage As New FileStream(OriginalFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            originalImage.Save(NewFile, ImageFormat.Png)
            originalImage = Nothing
            loadedImage.Close()

            Return True
        Catch ex As Exception
            Throw New Exception("Cannot save image as PNG. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Finds the product's thumbnail.jpg under ProjectDir and writes a PNG copy beside it, scaled
    ''' to pixelHeight. For example, iesFile C:\x\ABC-12.ies with ProjectDir D:\Proj reads
    ''' D:\Proj\PrintEditor\Products\ABC-12\thumbnail.jpg and writes thumbnail.png in the same
    ''' folder. It returns the PNG path, or "" on any failure.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetLuminaireThumbnail_PNG(iesFile As String, ProjectDir As String, pixelHeight As Integer) As String
        Dim ret As String = ""
        Dim thumbnailFile As String = ""

        Try
            Dim SourceFile As String = AddBackSlash(ProjectDir) & GetLuminaireThumbnailRef(iesFile)

            Dim loadedImage As New FileStream(SourceFile, FileMode.Open)
            Dim originalImage As New Bitmap(loadedImage)

            Dim aspectRatio As Single = originalImage.Width / originalImage.Height
            Dim thumbnailImage As New Bitmap(CInt(pixelHeight * aspectRatio), pixelHeight)
            Using thumbnailGraph As Graphics = Graphics.FromImage(thumbnailImage)

                thumbnailGraph.SmoothingMode = SmoothingMode.HighQuality
                thumbnailGraph.CompositingQuality = CompositingQuality.HighQuality
                thumbnailGraph.InterpolationMode = InterpolationMode.High

                Dim imageRectangle As New Rectangle(0, 0, thumbnailImage.Width - 1, thumbnailImage.Height - 1)
                thumbnailGraph.DrawImage(originalImage, imageRectangle)

            End Using

            Dim newThumbFileName As String = AddBackSlash(Path.GetDirectoryName(SourceFile)) & Path.GetFileNameWithoutExtension(SourceFile) & ".png"
            'Save the new thumbnail.
            thumbnailImage.Save(newThumbFileName, ImageFormat.Png)

            thumbnailImage = Nothing
            originalImage = Nothing
            loadedImage.Close()

            thumbnailFile = newThumbFileName
            ret = thumbnailFile

        Catch
            ret = ""
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Builds the full thumbnail path without checking that the file exists.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetLuminaireThumbnailFile(iesFile As String, ProjectDir As String) As String

        Dim ret As String = ""
        Try
            ret = AddBackSlash(ProjectDir) & GetLuminaireThumbnailRef(iesFile)
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Builds a path relative to the project from the IES file's base name alone, so its folder and
    ''' extension play no part. For example, any path ending in ABC-12.ies maps to
    ''' PrintEditor\Products\ABC-12\thumbnail.jpg.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetLuminaireThumbnailRef(iesFile As String) As String

        Dim ret As String = ""
        Try
            ret = "PrintEditor\Products\" & Path.GetFileNameWithoutExtension(iesFile) & "\thumbnail.jpg"
        Catch ex As Exception

        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Unpacks the product files using the product database opened with an empty data path.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetProductFilesByGUID(productGUID As String, BrandName As String, VisualProjectDir As String) As String
        Return GetProductFilesByGUIDWithProdDir(productGUID, BrandName, VisualProjectDir, "")
    End Function

    ''' <summary>
    ''' Tries the product database's unpacker first. If it throws, for any reason, it falls back to
    ''' UnpackProducts, and only a failure of both reaches the caller. A non-empty result always
    ''' ends with a backslash.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetProductFilesByGUIDWithProdDir(productGUID As String, BrandName As String, VisualProjectDir As String, ProgramDataPath As String) As String
        Dim returnDir As String = ""
        Try
            Dim pdb As New CYRINO.ProductSelection.ProductDataBase(ProgramDataPath)
            returnDir = pdb.UnPackExtraFiles(BrandName, VisualProjectDir, productGUID, True)
        Catch
            Try
                Dim up As New UnpackProducts
                returnDir = up.GetProductFilesByGUID(productGUID, BrandName, VisualProjectDir)
            Catch ex As Exception
                Throw New Exception("Cannot unpack product files. " & ex.Message)
            End Try
        End Try
        If String.IsNullOrEmpty(returnDir) = False Then
            returnDir = AddBackSlash(returnDir)
        End If
        Return returnDir
    End Function
    ''' <summary>
    ''' Reads the horizontal DPI from a Graphics object created for this form and rounds it to an
    ''' Integer. If reading DpiX fails, the Integer keeps its default of 0.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetWindowsDPI() As Integer
        Dim g As Graphics = Me.CreateGraphics()
        Dim dpi As Integer
        Try
            dpi = CInt(g.DpiX)
        Catch ex As Exception

        End Try
        g.Dispose()
        Return dpi
    End Function
    ''' <summary>
    ''' Uses the same product folder layout as the thumbnail lookup, but for model.dwg. It returns
    ''' the path only when the file exists, and "" otherwise.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetLuminaireModelDWG(iesFile As String, VisualProjectDir As String) As String

        Dim newDwgFile As String = AddBackSlash(VisualProjectDir) & "PrintEditor\Products\" & Path.GetFileNameWithoutExtension(iesFile) & "\model.dwg"

        If Not File.Exists(newDwgFile) Then
            newDwgFile = ""
        End If

        Return newDwgFile
    End Function

    ''' <summary>
    ''' Checks the same model.dwg path as GetLuminaireModelDWG, but reports only whether it exists.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function HasLuminaireModelDWG(iesFile As String, VisualProjectDir As String) As Boolean

        Dim newDwgFile As String = AddBackSlash(VisualProjectDir) & "PrintEditor\Products\" & Path.GetFileNameWithoutExtension(iesFile) & "\model.dwg"

        Dim exists As Boolean = File.Exists(newDwgFile)

        Return exists
    End Function

    ''' <summary>
    ''' Looks only at the files directly inside each immediate subfolder of
    ''' PrintProjectDir\Products. It lists every .pdf, .png, .jpg and .dwg file and deletes them as
    ''' well when DeleteFilesNow is True. An error in one subfolder abandons the rest of that folder
    ''' but not the others. A missing Products folder throws from GetDirectories.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function GetFilesToDelete(PrintProjectDir As String, DeleteFilesNow As Boolean) As String
        Dim fileString As String = ""
        Dim productFileDir As String = AddBackSlash(PrintProjectDir) & "Products\"
        Dim dirs As String() = Directory.GetDirectories(productFileDir)

        For Each productDir In dirs
            Try
                Dim subFiles As String() = Directory.GetFiles(productDir)

                For Each subFile In subFiles
                    ' Lowercasing makes the extension tests match any case. The returned list
                    ' therefore holds lowercased paths, which Windows still resolves for deletion.
                    Dim sf As String = subFile.ToLower
                    If sf.EndsWith(".pdf") Then
                        fileString = fileString & sf & ","
                        If DeleteFilesNow Then
                            File.Delete(sf)
                        End If
                    End If
                    If sf.EndsWith(".png") Then
                        fileString = fileString & sf & ","
                        If DeleteFilesNow Then
                            File.Delete(sf)
                        End If
                    End If
                    If sf.EndsWith(".jpg") Then
                        fileString = fileString & sf & ","
                        If DeleteFilesNow Then
                            File.Delete(sf)
                        End If

                    End If
                    If sf.EndsWith(".dwg") Then
                        fileString = fileString & sf & ","
                        If DeleteFilesNow Then
                            File.Delete(sf)
                        End If
                    End If
                Next
            Catch
            End Try

        Next

        ' Drops the trailing comma, so "a.pdf,b.png," becomes "a.pdf,b.png". An empty result stays
        ' "".
        If fileString.Length > 0 Then
            fileString = fileString.Remove(fileString.Length - 1, 1)
        End If


        Return fileString

    End Function

    Public Function DeleteFolder(path As String, removeRootDir As Boolean, ByRef errorMessage As String) As Boolean
        Return CYRINO.CHelpers.FileIO.DeleteEntireDirectory(path, removeRootDir, errorMessage)

    End Function

    ''' <summary>
    ''' Pings a public host before looking up the search text. If the ping fails or an exception
    ''' occurs, errorMessage is set and the returned array is the initial one, with a single Nothing
    ''' element. Callers should check errorMessage rather than the array length.
    ''' </summary>
    Public Function GetLocations(ByVal searchString As String, ByRef errorMessage As String) As String()
        Dim locations(0) As String
        errorMessage = ""

        Try
            If My.Computer.Network.Ping("www.google.com") Then
                Dim locate As New CYRINO.Geolocation.Locate
                locations = locate.GetLocation(searchString)
            Else
                errorMessage = "Cannot connect to the internet."
            End If
        Catch ex As Exception
            errorMessage = ex.Message
        End Try

        Return locations
    End Function
    ''' <summary>
    ''' Returns the text of the first child whose name matches PropertyName, ignoring case. No match
    ''' gives Nothing, while an exception during the scan, for example when Node is Nothing, gives
    ''' "". Callers can tell the two cases apart.
    ''' </summary>
    Private Function GetElementValue(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As String
        Dim pn As String = PropertyName.ToLower
        Try
            For Each ele As System.Xml.XmlNode In Node.ChildNodes
                If ele.Name.ToLower = pn Then
                    Return ele.InnerText
                End If
            Next
        Catch
            Return ""
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Reads the entire file into memory and uploads it through the web service, with 0 as the
    ''' first argument. It returns the ID the service assigns. ReadBytes takes an Integer count, so
    ''' a file longer than Integer.MaxValue bytes fails the conversion and is reported as a send
    ''' error.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function UploadCloudFile(filePath As String) As Integer
        Try
            Dim fi As New FileInfo(filePath)
            Dim fs As New FileStream(filePath, FileMode.Open, FileAccess.Read)
            Dim br As New BinaryReader(fs)

            Dim byte_array() As Byte = br.ReadBytes(fi.Length)

            Dim ws As New WSVisual.Service
            Dim userFileID As Integer = ws.UploadUserPhotometricFile(0, byte_array)
            ws = Nothing

            br.Close()
            fs.Close()

            Return userFileID
        Catch ex As Exception
            Throw New Exception("Cannot send photometry. " & ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' These session properties are filled by StartApplicationSession. EndApplicationSession resets
    ''' SessionID, VisualUserID and Status, and leaves the version and download fields holding their
    ''' last values.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property AppID As Integer

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property AppName As String

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property VisualUserID As Integer

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property SessionID As Integer

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property Status As Integer

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property StatusMessage As String

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property HasNewVersion As Boolean

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property NewVersion As String

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property DownloadURL As String

    <Microsoft.InteropFormTools.InteropFormProperty()>
    Public Property ReleaseNotes As String

    ''' <summary>
    ''' Resolves photometry GUIDs to product details against production data.
    ''' </summary>
    Private pdc As New ProductDataClient(ProductDataClient.dataModes.Production)
    ''' <summary>
    ''' Luminaires and controls build up here across calls and are sent and cleared together by
    ''' SendProjectTracking.
    ''' </summary>
    Private projectLuminaires As New List(Of IXRARIX.CloudServices.VisualServices.luminaireItem)
    Private projectControls As New List(Of IXRARIX.CloudServices.VisualServices.controlItem)

    ''' <summary>
    ''' Starts a session through appState and copies the response into the properties above for the
    ''' caller to read. It returns the new session ID, or 0 when no response came back, in which
    ''' case the properties keep their earlier values.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function StartApplicationSession(applicationID As Integer, userID As Integer, appName As String, appVersion As String, additionalDeviceInfo As String) As Integer
        Dim response As IXRARIX.CloudServices.VisualServices.sessionResponse = appState.StartApplicationSession(applicationID, userID, appVersion, additionalDeviceInfo)
        If Not IsNothing(response) Then
            AppID = applicationID
            VisualUserID = userID
            SessionID = response.SessionID
            Status = response.Status
            StatusMessage = response.StatusMessage
            HasNewVersion = response.HasNewerVersion
            NewVersion = response.NewVersion
            DownloadURL = response.DownloadURL
            ReleaseNotes = response.ReleaseNotes
            Return response.SessionID
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Ends the session through appState and clears the session, user and status values, so later
    ''' calls see no active session.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub EndApplicationSession()
        appState.EndApplicationSession()
        SessionID = 0
        VisualUserID = 0
        Status = 0
    End Sub

    ''' <summary>
    ''' Hands each entry to appState. PushLogEntries is the separate call that asks appState to push
    ''' them.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub AddLogEntry(message As String, extraParameters As String, featureName As String)
        appState.AddLogEntry(message, extraParameters, featureName)
    End Sub

    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub PushLogEntries()
        appState.PushLogEntries()
    End Sub

    ''' <summary>
    ''' Builds an exception that is never thrown to carry the message and source. It sends the
    ''' exception under the current SessionID and returns the error code from the result. When
    ''' showErrorDialog is True, the error dialog is shown without blocking, so the code is returned
    ''' while the dialog is still open.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function SendApplicationError(message As String, source As String, otherInfo As String, showErrorDialog As Boolean, handled As Boolean) As String
        Dim ex As New Exception(message)
        ex.Source = source
        Dim result As ApplicationState.errorResult = appState.SendApplicationError(SessionID, message, ex, source, otherInfo, handled)
        If showErrorDialog Then
            Dim errDialog As New IXRARIX.CloudServices.Dialogs.ErrorDialog
            errDialog.SetError(message, ex, source, result)
            errDialog.Show()
        End If
        Return result.ErrorCode
    End Function

    ''' <summary>
    ''' Works like SendApplicationError but reports under another session's ID and never shows a
    ''' dialog.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Function SendApplicationErrorFromAnotherSession(otherSessionID As Integer, message As String, source As String, otherInfo As String, showErrorDialog As Boolean, handled As Boolean) As String
        Dim ex As New Exception(message)
        ex.Source = source
        Dim result As ApplicationState.errorResult = appState.SendApplicationError(otherSessionID, message, ex, source, otherInfo, handled)
        Return result.ErrorCode
    End Function

    ''' <summary>
    ''' When a GUID is given, the photometry ID, catalog, series and brand come from the product
    ''' data lookup, and the catalog and manufac arguments are ignored. Without a GUID, those
    ''' arguments are used and both IDs are 0. Each call appends a new item, so repeated products
    ''' are not merged.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub AddLuminaireToProjectTracking(photomGUID As String, catalog As String, manufac As String, quantity As Integer, quantityPer As Integer, hasPole As Boolean)
        Dim item As New IXRARIX.CloudServices.VisualServices.luminaireItem
        If Not String.IsNullOrEmpty(photomGUID) Then
            Dim photomFile As IXRARIX.CloudServices.VisualPublicProdData.photometryFile = pdc.GetPhotometryFileByGUID(photomGUID)
            item.PhotometryID = photomFile.PhotometryID
            item.Catalog = photomFile.Catalog
            item.SeriesID = photomFile.WebpageID
            item.Manufac = photomFile.BrandAcronym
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
    ''' Does nothing when both lists are empty. The lists are cleared only after the send returns,
    ''' so if SendProjectUpdates throws, the collected items stay for the next attempt.
    ''' </summary>
    <Microsoft.InteropFormTools.InteropFormMethodAttribute()>
    Public Sub SendProjectTracking(projectID As Integer, projectTitle As String, fileName As String)
        If projectLuminaires.Count = 0 AndAlso projectControls.Count = 0 Then Return
        appState.SendProjectUpdates(projectID, projectTitle, fileName, projectLuminaires, projectControls)
        projectLuminaires.Clear()
        projectControls.Clear()
    End Sub
End Class
