Public Class clsVisualHelpers

    ''' <summary>
    ''' For example, a StartupPath of C:\App\Tools reads C:\App\visualmain.exe.
    ''' </summary>
    Public Shared Function GetVisualVersion_FromEXE() As String
        ' read the product version of visualmain.exe, which is one dir up from the startup path
        Try
            Dim myFileLookingPath As String = System.Windows.Forms.Application.StartupPath
            Dim lastIndexCnt As Integer = myFileLookingPath.LastIndexOf("\")
            Dim workingDir As String = myFileLookingPath.Substring(0, lastIndexCnt)
            Dim strFullPath As String = workingDir & "\visualmain.exe"
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(strFullPath).ProductVersion
        Catch ex As Exception

        End Try

        ' Returned when the file is missing or StartupPath has no backslash, since Substring(0,
        ' -1) throws.
        Return ""

    End Function


    ''' <summary>
    ''' Same body as GetVisualVersion_FromEXE. It also reads the exe and returns "" on any failure.
    ''' </summary>
    Public Shared Function GetVisualVersion_FromDLL() As String
        ' read the product version of visualmain.exe, which is one dir up from the startup path
        Try
            Dim myFileLookingPath As String = System.Windows.Forms.Application.StartupPath
            Dim lastIndexCnt As Integer = myFileLookingPath.LastIndexOf("\")
            Dim workingDir As String = myFileLookingPath.Substring(0, lastIndexCnt)
            Dim strFullPath As String = workingDir & "\visualmain.exe"
            Return System.Diagnostics.FileVersionInfo.GetVersionInfo(strFullPath).ProductVersion
        Catch ex As Exception

        End Try

        Return ""
    End Function


End Class
