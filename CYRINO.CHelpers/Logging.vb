''' <summary>
''' Appends time-stamped lines to a log file of its scope, "Logs\&lt;Scope&gt;.log" under the user
''' data folder. Logging never throws: a line that cannot be written is dropped.
''' </summary>
Public Class Logging
    ''' <summary>
    ''' Which log the entries go to: the whole program (Domain), one program module such as the
    ''' print editor or design surface (Module), or the product browse dialog (bScopeBrowse).
    ''' </summary>
    Public Enum Scope As Integer
        Domain = 0
        [Module] = 1
        bScopeBrowse = 2
    End Enum

    Private ReadOnly m_Scope As Scope
    Private Shared ReadOnly m_Lock As New Object

    Public Sub New(ByVal logScope As Scope)
        m_Scope = logScope
    End Sub

    Public ReadOnly Property LogFile As String
        Get
            Return VisualPaths.GetUserDataPath() & "Logs\" & m_Scope.ToString & ".log"
        End Get
    End Property

    Public Sub LogEntry(ByVal message As String)
        Write("INFO", message)
    End Sub
    ''' <summary>
    ''' Writes "title: message".
    ''' </summary>
    Public Sub LogEntry(ByVal title As String, ByVal message As String)
        Write("INFO", title & ": " & message)
    End Sub
    Public Sub LogError(ByVal message As String)
        Write("ERROR", message)
    End Sub

    Private Sub Write(ByVal level As String, ByVal message As String)
        Try
            SyncLock m_Lock
                Dim f As String = LogFile
                Directory.CreateDirectory(Path.GetDirectoryName(f))
                File.AppendAllText(f, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & level & " " & message & Environment.NewLine)
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub
End Class
