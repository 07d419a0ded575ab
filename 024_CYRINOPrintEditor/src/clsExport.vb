' Exports a design surface page to a file the user chooses, either as a CAD drawing through
' clsRealDWGExport or as an image or metafile. ExportWizard collects the path and format, then
' calls ExportNow. ExportNow maps the 1-based dialog index to a FileType from GetFileTypes and
' dispatches on its extension. ExportNow stores the path in thisFileName before dispatching,
' because CreateTiff takes its output name from that field rather than from a parameter. Option
' Compare Text makes the Select Case on extensions and the MIME type comparison case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Drawing.Imaging
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.modSaveAsUtility
Imports CYRINO.DesignSurface.InteropRealDWG
Imports CYRINO.DesignSurface.Interop_IESCAD
Imports CYRINO.DesignSurface.clsDesignSurface
Imports LTools
Imports IXRARIX.CADExport
Imports System.IO

Public Class clsExport
    ''' <summary>
    ''' Path given to the latest ExportNow call; CreateTiff builds its .tif name from it.
    ''' </summary>
    Dim thisFileName As String = ""

#Region "Publish Wizard"

    ''' <summary>
    ''' Shows the save dialog, deletes any file already at the chosen path, remembers the format
    ''' and folder for next time, then exports the selected page to that file.
    ''' </summary>
    Public Sub ExportWizard()

        Try
            Dim fSave As New SaveFileDialog
            fSave.FilterIndex = 2
            fSave.Title = "Export as..."
            fSave.InitialDirectory = fMain.Settings.Items.LastExportDir
            fSave.SupportMultiDottedExtensions = True
            ' Suggests the project's file name without its extension; ExportNow adds the extension
            ' that matches the chosen format.
            fSave.FileName = IO.Path.GetFileNameWithoutExtension(fMain.ProjectProps.FileName)
            ' Built from GetFileTypes, which ExportNow and the backstage export page read the index by.
            fSave.Filter = String.Join("|", GetFileTypes.Select(Function(t) t.Name & "|*" & t.Extension))
            ' Restores the format used last time, replacing the index 2 set above; SaveFileDialog
            ' filter indexes are 1-based, like FileType.Index.
            fSave.FilterIndex = fMain.Settings.Items.LastExportFormat


            If fSave.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                Dim iFilterIndex As Integer = fSave.FilterIndex
                Dim sFileName As String = fSave.FileName
                ' An existing file is removed first; if it cannot be deleted, the export stops
                ' here rather than writing over it.
                If IO.File.Exists(sFileName) Then
                    Try
                        IO.File.Delete(sFileName)
                    Catch ex As Exception
                        MsgBox("Cannot delete the existing file. Maybe locked or in-use." & vbNewLine & "Try export with a different file name.", MsgBoxStyle.Critical, "Export")
                        Exit Sub
                    End Try
                End If

                ' Format and folder are stored before the export runs, so they are remembered even
                ' when the export fails.
                fMain.Settings.Items.LastExportFormat = iFilterIndex
                fMain.Settings.Items.LastExportDir = IO.Path.GetDirectoryName(sFileName)
                ExportNow(fMain.SelectedPage.DS, sFileName, iFilterIndex)
            End If

            fSave.Dispose()

            Exit Sub

        Catch ex As Exception
            ErrorHandle("Cannot export,", ex, "", "Export Wizard")
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Export"

    Public Function ExportNow(ds As CYRINO.DesignSurface.DesignSurface, Filename As String, FilterIndex As Integer) As Boolean

        Dim OK As Boolean = True
        Dim strExtension As String = ""
        Dim cadEnum As Integer = 25 '.dwg
        ' Example: index 2 finds the entry named AutoCAD 2000 Drawing, so strExtension is .dwg and
        ' cadEnum is 23.
        Dim ftype As FileType = GetFileTypes.Where(Function(x) x.Index = FilterIndex).Select(Function(x) x).FirstOrDefault
        strExtension = ftype.Extension
        cadEnum = ftype.CADEnum

        ' Must be set before the Select below, since the TIFF branch reads the path from this
        ' field.
        thisFileName = Filename

        ' Cancels pending actions on the surface and lets queued window messages run before
        ' rendering begins.
        ds.CancelAllActions()
        Application.DoEvents()

        'make sure file has the right extension
        If System.IO.Path.GetExtension(Filename).ToLower <> strExtension Then
            Filename &= strExtension
        End If

        Cursor.Current = Cursors.WaitCursor
        Try
            ' Checked after the extension is appended; a missing folder returns False before any
            ' writer is called.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(Filename)) Then
                MessageBox.Show("Directory does not exist. Please specify valid export filename.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If

            Select Case strExtension
                Case ".dwg"
                    OK = CreateCADFile(ds, Filename, cadEnum)
                Case ".dxf"
                    OK = CreateCADFile(ds, Filename, cadEnum)
                Case ".bmp"
                    ' Each raster branch renders the whole surface to a bitmap through
                    ' SaveAsUtility, saves it in the matching GDI+ format, and disposes it when
                    ' the Using block ends.
                    Using OutputBmp As Bitmap = ds.SaveAsUtility.ToImage(ds)
                        OutputBmp.Save(Filename, ImageFormat.Bmp)
                    End Using
                Case ".png"
                    Using OutputBmp As Bitmap = ds.SaveAsUtility.ToImage(ds)
                        OutputBmp.Save(Filename, ImageFormat.Png)
                    End Using
                Case ".gif"
                    Using OutputBmp As Bitmap = ds.SaveAsUtility.ToImage(ds)
                        OutputBmp.Save(Filename, ImageFormat.Gif)
                    End Using
                Case ".jpg", ".jpeg"
                    Using OutputBmp As Bitmap = ds.SaveAsUtility.ToImage(ds)
                        OutputBmp.Save(Filename, ImageFormat.Jpeg)
                    End Using
                Case ".tif", ".tiff"
                    ' CreateTiff does not take Filename; it writes to thisFileName with a .tif
                    ' extension.
                    CreateTiff(ds)
                Case ".pdf"
                    MessageBox.Show("Use the print command to export to PDF via a PDF print driver like Cute PDF (http://www.cutepdf.com/products/cutepdf/writer.asp).", "Export PDF", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    OK = False
                Case ".emf" 'Enhanced metafile
                    ds.SaveAsUtility.SaveAsMetafile(ds, Filename, EmfType.EmfPlusDual)
                Case ".wmf" 'Windows metafile
                    ds.SaveAsUtility.SaveAsMetafile(ds, Filename, EmfType.EmfPlusDual)
                Case Else
                    ErrorHandle("Cannot export file as type '" & strExtension & "'.", Nothing, "Type does not exist")
                    Progress.EndProgress()
            End Select
        Catch ex As Exception
            ErrorHandle("Cannot export file as type " & strExtension & ".", ex, "Please try again as a different filename.")
            Progress.EndProgress()
            OK = False
        End Try

        Cursor.Current = Cursors.Default
        Return OK

    End Function
    ''' <summary>
    ''' Re-records the given metafile into a new EMF backed by a memory stream and returns that
    ''' stream's bytes; the 1x1 bitmap only supplies the reference device context for the new
    ''' metafile.
    ''' </summary>
    Public Function MetafileToByteArray(ByVal meta As Metafile) As Byte()
        Dim byteMetafile As Byte()
        Dim stream As MemoryStream = New MemoryStream()
        Dim screenGraphics As Graphics = Graphics.FromImage(New Bitmap(1, 1, System.Drawing.Imaging.PixelFormat.Format32bppArgb))
        Dim dc As IntPtr = screenGraphics.GetHdc()
        Dim emf As New Metafile(stream, dc)
        Dim emfGraphics As Graphics = Graphics.FromImage(emf)

        emfGraphics.DrawImage(meta, 0, 0, meta.Width, meta.Height)
        ' Disposing the graphics and the metafile writes the recorded data to the stream.
        emfGraphics.Dispose()
        emf.Dispose()
        screenGraphics.ReleaseHdc(dc)
        stream.Close()
        ' MemoryStream.ToArray still returns the contents after the stream is closed.
        byteMetafile = stream.ToArray()
        Return byteMetafile

    End Function
    ''' <summary>
    ''' Builds a multi-page TIFF: the given surface becomes the first frame, then each page listed
    ''' in pagesList is rendered and appended as another frame of the same file.
    ''' </summary>
    Public Sub CreateTiff(DS As CYRINO.DesignSurface.DesignSurface)
        Try
            fMain.Panel1("Creating First layer...")
            Application.DoEvents()

            ' Example: thisFileName C:\Out\plan.dwg gives C:\Out\plan.tif.
            Dim FileName As String = IO.Path.GetDirectoryName(thisFileName) & IO.Path.DirectorySeparatorChar & IO.Path.GetFileNameWithoutExtension(thisFileName) & ".tif"

            Dim bmp1 As Bitmap

            bmp1 = DS.SaveAsUtility.ToImage(DS)

            Dim ImageCodecInfo As ImageCodecInfo
            Dim encoder As System.Drawing.Imaging.Encoder
            Dim encoderParameter As EncoderParameter
            Dim encoderParameters As EncoderParameters
            'Get the TIFF encoder
            ImageCodecInfo = GetEncoderInfo("image/tiff")
            'Create a collection of all parameters that we will pass to the encoder
            encoderParameters = New EncoderParameters(1)
            'Mark the first frame as the start of a multi-frame file
            encoder = System.Drawing.Imaging.Encoder.SaveFlag
            encoderParameter = New EncoderParameter(encoder, 18L)
            encoderParameters.Param(0) = encoderParameter
            bmp1.Save(FileName, ImageCodecInfo, encoderParameters)

            Dim k As Integer
            Dim NumPages As Integer = fMain.PageForm.Pages.Count
            ' A failure while adding a page ends the loop without a message, and bmp1 is still
            ' disposed below.
            Try
                For k = 1 To NumPages
                    fMain.Panel1("Creating layers...(" & k & ")")
                    Application.DoEvents()
                    ' The list item's Tag is the key used to look the page up in PageForm.Pages.
                    Dim frm As frmLayout.Page = fMain.PageForm.Pages(fMain.pagesList.Items(k).Tag)
                    Dim bmp2 As Bitmap = frm.DS.SaveAsUtility.ToImage(frm.DS)
                    ' Value 23 is EncoderValue.FrameDimensionPage, so SaveAdd appends bmp2 to the
                    ' open file as a new page.
                    encoderParameter = New EncoderParameter(encoder, 23L)
                    encoderParameters.Param(0) = encoderParameter
                    bmp1.SaveAdd(bmp2, encoderParameters)
                    bmp2.Dispose()
                Next
            Catch ex As Exception

            End Try
            bmp1.Dispose()

            fMain.Panel1("Tiff file created.")

        Catch ex As Exception
            ErrorHandle("Error creating tiff file. ", ex)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Passes the CAD version code, which is the FileType.CADEnum chosen in ExportNow, to
    ''' clsRealDWGExport; any exception is reported and yields False.
    ''' </summary>
    Public Function CreateCADFile(DS As CYRINO.DesignSurface.DesignSurface, Filename As String, FilterIndex As Integer) As Boolean

        Dim ok As Boolean = False
        Try
            Dim ex As New clsRealDWGExport
            ok = ex.ExportDesignSurface(DS, Filename, FilterIndex)
        Catch ex As Exception
            ErrorHandle("Cannot export CAD.", ex, , "CreateCADFile.ExportDesignSurface")
            Return False
        End Try

        Return ok

    End Function


    ''' <summary>
    ''' Linear search of the installed GDI+ encoders by MIME type; returns Nothing when none
    ''' matches.
    ''' </summary>
    Private Shared Function GetEncoderInfo(ByVal mimeType As String) As ImageCodecInfo

        Dim j As Integer
        Dim encoders As ImageCodecInfo()
        encoders = ImageCodecInfo.GetImageEncoders()
        For j = 0 To encoders.Length - 1
            If encoders(j).MimeType = mimeType Then Return encoders(j)
        Next
        Return Nothing

    End Function

#End Region

#Region "FileTypes"
    ''' <summary>
    ''' One export format: Index is its 1-based position in the save dialog filter, and CADEnum is
    ''' the code passed to the CAD exporter, which is 0 for image formats.
    ''' </summary>
    Structure FileType
        Dim Name As String
        Dim Index As Integer
        Dim CADEnum As Integer 'CAD Filter Index
        Dim Extension As String
    End Structure
    ''' <summary>
    ''' Entries must stay in Index order starting at 1, because ExportWizard builds the filter from
    ''' list order while ExportNow finds the entry by Index.
    ''' </summary>
    Public Function GetFileTypes() As List(Of FileType)
        Dim filetypes As New List(Of FileType)
        filetypes.Add(createType(1, "AutoCAD 2008 Drawing", ".dwg", 27))
        filetypes.Add(createType(2, "AutoCAD 2000 Drawing", ".dwg", 23))
        filetypes.Add(createType(3, "AutoCAD R14 Drawing", ".dwg", 21))
        filetypes.Add(createType(4, "AutoCAD 2000 DXF", ".dxf", 23))
        filetypes.Add(createType(5, "AutoCAD R14 DXF", ".dxf", 21))
        filetypes.Add(createType(6, "JPeg Image", ".jpg", 0))
        filetypes.Add(createType(7, "PNG Image", ".png", 0))
        filetypes.Add(createType(8, "Bitmap Image", ".bmp", 0))
        Return filetypes
    End Function
    Private Function createType(ByVal index As Integer, ByVal name As String, ByVal ext As String, ByVal cadEnum As Integer) As FileType
        Dim ft As New FileType
        ft.Index = index
        ft.CADEnum = cadEnum
        ft.Name = name
        ft.Extension = ext
        Return ft
    End Function
#End Region

End Class
