Imports System.IO

Namespace DesignSurface
Public Class CustomCursor
    Private Declare Unicode Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileW" (ByVal filename As String) As IntPtr

    Public Function CursorFromResource(ByVal cursorResource As Byte()) As Cursor
        Try
            Dim tempPath = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
            Dim tempFile = New FileInfo(tempPath)

            Dim tempStream = tempFile.Create()
            tempStream.Write(cursorResource, 0, cursorResource.Length)
            tempStream.Close()

            ' The cursor is loaded from a file path, so the bytes are written to a temporary
            ' file first.
            Dim loadedCursor = New Cursor(tempPath)

            tempFile.Delete()

            Return loadedCursor
        Catch
        End Try

        ' Any failure returns Nothing.
        Return Nothing
    End Function
End Class
End Namespace
