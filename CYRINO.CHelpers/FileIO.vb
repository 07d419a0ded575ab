''' <summary>
''' Folder helpers. Folder paths handed back end with "\".
''' </summary>
Public Class FileIO
    ''' <summary>
    ''' Trims the path and ensures one trailing backslash: " C:\A " gives "C:\A\".
    ''' </summary>
    Public Shared Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then Return cPath.Trim
        Return cPath.Trim & "\"
    End Function
    ''' <summary>
    ''' The parent of a folder: "C:\A\B\" (or "C:\A\B") gives "C:\A\".
    ''' </summary>
    Public Shared Function GoUpOneDirectory(ByVal dir As String) As String
        Dim d As String = dir.Trim.TrimEnd("\"c, "/"c)
        Dim i As Integer = d.LastIndexOfAny({"\"c, "/"c})
        If i < 0 Then Return ""
        Return d.Substring(0, i + 1)
    End Function
    ''' <summary>
    ''' Copies every file and sub folder of source into target (created when missing), overwriting
    ''' files of the same name.
    ''' </summary>
    Public Shared Sub CopyDirectory(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyDirectory(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub
    ''' <summary>
    ''' Deletes every file and sub folder of path, and path itself when removeRootDir is True.
    ''' Returns False with the reason in errorMessage when something could not be deleted.
    ''' </summary>
    Public Shared Function DeleteEntireDirectory(ByVal path As String, ByVal removeRootDir As Boolean, ByRef errorMessage As String) As Boolean
        errorMessage = ""
        Try
            If Not Directory.Exists(path) Then Return True
            For Each f As String In Directory.GetFiles(path)
                File.SetAttributes(f, FileAttributes.Normal)
                File.Delete(f)
            Next
            For Each d As String In Directory.GetDirectories(path)
                If Not DeleteEntireDirectory(d, True, errorMessage) Then Return False
            Next
            If removeRootDir Then Directory.Delete(path)
            Return True
        Catch ex As Exception
            errorMessage = ex.Message
            Return False
        End Try
    End Function
End Class
