Imports CYRINO.Util
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip


''' <summary>
''' Zips and unzips folders with SharpZipLib.
''' </summary>
Public Class clsFileCompression

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Recurses into subdirectories; the archive keeps the folder structure under dir.
    ''' </summary>
    Public Sub ZipDirectory2(dir As String, filename As String)
        Dim fZip = New ICSharpCode.SharpZipLib.Zip.FastZip
        fZip.CreateZip(filename, dir, True, "", "")
    End Sub

    ''' <summary>
    ''' Extracts the archive at filename into dir.
    ''' </summary>
    Public Sub UnZipDirectory2(dir As String, filename As String)
        Dim fZip = New ICSharpCode.SharpZipLib.Zip.FastZip
        fZip.ExtractZip(filename, dir, "")
    End Sub

    ''' <summary>
    ''' Shows a message box and stops when dir is empty or missing or filename is empty. Only files
    ''' directly in dir are stored, not subfolders, and each file is read whole into memory.
    ''' </summary>
    Public Sub ZipDirectory(dir As String, filename As String)

        Dim dirName As String = dir

        If dirName.Length = 0 Then
            MessageBox.Show("Please specify a directory")
            Exit Sub
        End If

        If Not IO.Directory.Exists(dirName) Then
            MessageBox.Show(dirName, "Directory not found")
            Exit Sub
        End If

        Dim ZipFileName As String = filename
        If ZipFileName.Length = 0 Then
            MessageBox.Show("No name specified", "Zip file name error")
            Exit Sub
        End If

        ' Depending on the directory this could be very large and would require more attention
        ' in a commercial package.
        Dim fileNames As String() = IO.Directory.GetFiles(dirName)

        Dim OutStream As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(IO.File.Create(ZipFileName))

        Try
            OutStream.SetLevel(9) ' 0-9, 9 being the highest level of compression

            ' Compress each file in the selected folder
            Dim fi As String
            For Each fi In fileNames
                Dim FileStream As IO.FileStream = IO.File.OpenRead(fi)

                ' Read the file to the end of the stream
                Dim StreamContents(CType(FileStream.Length - 1, Integer)) As Byte
                FileStream.Read(StreamContents, 0, StreamContents.Length)

                ' The entry is named by the file's name alone, as it lies directly in dir.
                Dim entry As ICSharpCode.SharpZipLib.Zip.ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(IO.Path.GetFileName(fi))
                entry.DateTime = DateTime.Now
                ' Size is taken before the file stream is closed.
                entry.Size = FileStream.Length
                FileStream.Close()

                ' Write the entry to the zip stream
                OutStream.PutNextEntry(entry)
                OutStream.Write(StreamContents, 0, StreamContents.Length)
            Next

            ' Finish the zip operation and close the zip stream
            OutStream.Finish()
        Finally
            OutStream.Close()
        End Try

        MessageBox.Show("Operation complete")
    End Sub



End Class
