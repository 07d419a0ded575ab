''' <summary>
''' The browse dialog's log: appends one dated line per message to BrowseDialog.log in the data
''' folder it is given.
''' </summary>
Public Class clsLog
    Private ReadOnly logFile As String

    Public Sub New(ByVal folder As String)
        logFile = IO.Path.Combine(folder, "BrowseDialog.log")
    End Sub

    Public Sub LogMessageToFile(ByVal title As String, ByVal message As String)
        IO.File.AppendAllText(logFile, Now.ToString("s") & " " & title & ": " & message & Environment.NewLine)
    End Sub
End Class
