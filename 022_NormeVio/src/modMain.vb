' Holds the main form reference and two shared helpers: an error reporter that logs through that
' form and then shows a modal error dialog, and a path helper that ensures a trailing backslash.
Imports System.Data.SqlClient
Imports Microsoft
Imports Microsoft.InteropFormTools


Module modMain
    Public fMain As frmBrowseDialog

    ''' <summary>
    ''' fMain must be set before any call, since the log entry goes through its Logging. When Title
    ''' is empty the dialog gets a fixed title, while the log text starts with an empty line.
    ''' </summary>
    Public Sub ErrorHandle(ByVal MyMessage As String, ByVal ex As Exception, Optional ByVal AdditionalText As String = "", Optional ByVal Source As String = "", Optional ByVal ForceClose As Boolean = False, Optional ByVal ShowClose As Boolean = True, Optional ByVal Title As String = "", Optional ByVal ShowTechData As Boolean = True)
        Dim err As New CYRINO.ErrorHandler.ErrorReport(ex)

        err.TopMost = True

        If ShowClose = False Then err.ShowEndProgramButton = False


        Dim errFile As String = ""

        err.FriendlyMessage = MyMessage
        err.AdditionalText = AdditionalText
        err.ErrorSource = Source
        If String.IsNullOrEmpty(Title) = False Then
            err.ErrorTitle = Title
        Else
            err.ErrorTitle = "An Error Has Occurred"
        End If

        err.ErrorImage = CYRINO.ErrorHandler.ErrorReport.MessageImage.Error
        err.ApplicationName = Application.ProductName & " " & Application.ProductVersion
        err.ShowTechData = ShowTechData
        Dim ErrorText As String = Title & vbCrLf & MyMessage & vbCrLf & AdditionalText & vbCrLf & Source
        fMain.Logging.LogEntry(ErrorText)

        Dim result As DialogResult = err.ShowDialog()

        err.Dispose()
    End Sub

    ''' <summary>
    ''' Trims before checking, so " C:\x " gives "C:\x\" and "C:\x\" is returned as is.
    ''' </summary>
    Public Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.Trim
        Else
            Return cPath.Trim & "\"
        End If
    End Function


End Module
