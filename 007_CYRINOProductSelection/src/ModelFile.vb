' Reads the header block of a binary model file without loading the model itself. GetFileHeader
' reads fields in a fixed order through a BinaryReader and hands each text field to
' GetStringFromBytes. Any read or image-decode error is rethrown with a "Cannot load model."
' prefix.
Imports CYRINO.CHelpers
Imports System
Imports System.Security

Public Class ModelFile

    Public Structure ModelHeader
        Dim VersionMajor As Integer
        Dim VersionMinor As Integer
        Dim entityCount As Integer
        Dim Title As String
        Dim Description As String
        Dim Number As String
        Dim Company As String
        Dim Designer As String
        Dim Keywords As String
        Dim Comments As String
        Dim DateCreated As String
        Dim Image As Drawing.Image
        Dim ModelDataType As Integer
        Dim FileVersion As Integer
    End Structure

    Public Function GetFileHeader(vmFile As String) As ModelHeader
        'General function to read model file
        Dim result As New ModelHeader
        If IO.File.Exists(vmFile) Then
            Dim br As IO.BinaryReader = Nothing
            Try
                br = New IO.BinaryReader(New IO.FileStream(vmFile, IO.FileMode.Open, IO.FileAccess.Read))
                result = New ModelHeader
                ' The format has no field tags, so every read here must stay in this order;
                ' skipping or reordering one shifts all later fields.
                Dim ID As String = br.ReadChars(8)
                result.FileVersion = br.ReadInt32() 'version
                br.ReadInt32()   '0,1,0,0
                br.ReadInt32()    '0,1,0,0
                br.ReadInt32() '0,1,0,0 Writing version
                result.ModelDataType = br.ReadInt32() '0 Open Vent Model, 1 RASClient
                br.ReadInt32()     'Count up
                ' Eight length-prefixed strings follow in this fixed order, ending with Keywords.
                result.Title = GetStringFromBytes(br)
                result.DateCreated = GetStringFromBytes(br)
                result.Description = GetStringFromBytes(br)
                result.Number = GetStringFromBytes(br)
                result.Company = GetStringFromBytes(br)
                result.Designer = GetStringFromBytes(br)
                result.Comments = GetStringFromBytes(br)
                result.Keywords = GetStringFromBytes(br)
                br.ReadInt32() 'count up
                ' Byte length of the embedded image that follows two more Int32 fields.
                Dim imageSize As Integer = br.ReadInt32
                br.ReadInt32() 'count up
                br.ReadInt32() '0
                Dim memstream As New IO.MemoryStream(br.ReadBytes(imageSize))
                ' The MemoryStream is left open because GDI+ needs the source stream for as long
                ' as the Image is used.
                result.Image = Drawing.Image.FromStream(memstream)

                Return result
            Catch ex As Exception
                ' Callers get only the message text, not the original exception type.
                Throw New Exception("Cannot load model. " & ex.Message)
            Finally
                If br IsNot Nothing Then
                    If br.BaseStream IsNot Nothing Then
                        br.BaseStream.Dispose()
                    End If
                    br.Close()
                End If
            End Try
        Else
            Throw New Exception("Model file does not exist.")
        End If
    End Function


    Private Function GetStringFromBytes(br As IO.BinaryReader) As String
        ' Reads an Int32 length, then that many single bytes, each mapped to a char by ChrW. For
        ' example, 03 00 00 00 41 42 43 gives "ABC", and a count of zero or less gives an empty
        ' string.
        Dim count As Integer = br.ReadInt32
        Dim result As String = ""
        For i As Integer = 0 To count - 1
            Dim c As Char = ChrW(br.ReadByte)
            result &= c
        Next
        Return result
    End Function

End Class
