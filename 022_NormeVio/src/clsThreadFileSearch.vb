' Searches a directory tree on a BackgroundWorker for .IES, .LDT and .SEN files whose name or
' content contains the search text. It fills the browse dialog's list with the results. Matches
' and status captions both travel through ReportProgress as UserState. ProgressChanged tells them
' apart by whether the string names an existing file, adding matches to the form and raising
' ResultFound, and otherwise raising UpdateProgress. The form must be supplied through New before
' StartWorker, and StopThread requests cancellation, which the recursion honours at each
' directory.
Imports System.ComponentModel
Imports System.IO

Public Class clsThreadFileSearch

    Protected WithEvents threadWorker As BackgroundWorker

    ''' <summary>
    ''' intFilesSearched counts only files with a photometric extension, and intFilesFoundCount
    ''' counts matches; StartWorker resets both for each run.
    ''' </summary>
    Protected intProgressValue, intFilesFoundCount, intFilesSearched As Integer
    Protected mainForm As frmBrowseDialog

    Public Delegate Sub UpdateProgressEventHandler(caption As String, progress As Integer)
    Public Event UpdateProgress As UpdateProgressEventHandler

    Public Delegate Sub ResultFoundEventHandler(FileName As String)
    Public Event ResultFound As ResultFoundEventHandler

    Public Delegate Sub CompleteEventHandler(msg As String)
    Public Event Complete As CompleteEventHandler

    Dim cc As PhotometryTELDENO.PhotomTeldeno

    Public Sub StartWorker(ByVal StartDirectory As String, ByVal SearchText As String, ByVal SelectedNodeName As String)

        'Declare our background worker
        intProgressValue = 0 : intFilesFoundCount = 0 : intFilesSearched = 0

        cc = New PhotometryTELDENO.PhotomTeldeno
        threadWorker = New BackgroundWorker
        threadWorker.WorkerReportsProgress = True
        threadWorker.WorkerSupportsCancellation = True

        'Configure the search
        Dim Search As New structSearch
        Search.SearchText = SearchText
        ' AddBackSlash trims and appends one backslash if needed, so " C:\Data " becomes
        ' "C:\Data\".
        Search.StartDir = AddBackSlash(StartDirectory)
        Search.SelectedNodeName = SelectedNodeName

        'Clear the form
        mainForm.BrowseList.Items.Clear()
        mainForm.ProgressShow(True, "Searching...")
        EnableUI(False)
        threadWorker.RunWorkerAsync(Search)
    End Sub

    Private Sub EnableUI(ByVal isEnable As Boolean)
    End Sub

    Private Sub threadWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles threadWorker.DoWork

        'Configure the search
        Dim Search As structSearch = CType(e.Argument, structSearch)

        RecurseDirectory(Search.StartDir, Search)
        e.Result = Search

    End Sub

    Private Sub threadWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles threadWorker.ProgressChanged
        Try
            ' A status caption is not an existing path, so File.Exists is False for it and the
            ' else branch shows it; a reported match is a real file path.
            If File.Exists(e.UserState) = True Then
                'Add the file to the browser list
                mainForm.AddFileToBrowseList(e.UserState, "filesearch")

                'Fire an event
                RaiseEvent ResultFound(e.UserState)
            Else
                'Update the progress bar
                RaiseEvent UpdateProgress(e.UserState, e.ProgressPercentage)
                mainForm.ProgressShow(True, e.UserState)
            End If
        Catch ex As Exception
            RaiseEvent UpdateProgress(e.UserState, e.ProgressPercentage)
            mainForm.ProgressShow(True, e.UserState)
        End Try

    End Sub

    Private Sub threadWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles threadWorker.RunWorkerCompleted
        EnableUI(True)

        Dim msg As String = "Copy is complete."
        ' Complete is raised whether or not the worker failed; only an exception escaping DoWork
        ' changes the message.
        If e.Error IsNot Nothing Then msg = "Search stopped: " & e.Error.Message

        RaiseEvent Complete(msg)
    End Sub

    Private Sub RecurseDirectory(ByVal SearchPath As String, ByVal Search As structSearch)

        ' Cancellation is checked once per directory, so after StopThread the files of the current
        ' directory are still processed.
        If threadWorker.CancellationPending = True Then Exit Sub

        Dim Files() As String
        Try
            ' A folder that is denied or has vanished is skipped with its whole subtree, and the
            ' search continues with its siblings.
            Files = Directory.GetFiles(SearchPath)
        Catch exUnauth As UnauthorizedAccessException

            Exit Sub
        Catch exNo As DirectoryNotFoundException

            Exit Sub
        End Try
        GetFiles(Files, SearchPath, Search)

        ' Exceptions from GetDirectories are not caught here, so they end the worker and reach
        ' RunWorkerCompleted as e.Error.
        Dim Directories() As String = Directory.GetDirectories(SearchPath)
        For Each _dir As String In Directories
            RecurseDirectory(_dir.ToString, Search)
        Next

    End Sub

    Private Sub GetFiles(ByVal files() As String, ByVal CurrentPath As String, ByVal Search As structSearch)
        If IsNothing(files) = False Then
            If files.Length > 0 Then
                'Point the progress bar to the current location
                threadWorker.ReportProgress(0, "Searching " & intFilesSearched & " photometrics files...")
                For Each strFile As String In files
                    ' Upper-casing makes the extension test case-insensitive, so "a.ies" and
                    ' "A.IES" both qualify.
                    If strFile.ToUpper.EndsWith(".IES") Or strFile.ToUpper.EndsWith(".LDT") Or strFile.ToUpper.EndsWith(".SEN") Then
                        intFilesSearched += 1
                        Dim intPos As Integer

                        ' InStr with vbTextCompare is case-insensitive and 1-based on the name
                        ' without extension: searching "panel" in "LED_Panel.ies" gives 5, which
                        ' counts as a match.
                        intPos = InStr(1, IO.Path.GetFileNameWithoutExtension(strFile), Search.SearchText, vbTextCompare)
                        If intPos > 0 Then
                            'It was found in the name
                            intFilesFoundCount += 1
                            ' The content search runs only when the name does not match, so each
                            ' file is reported at most once.
                            threadWorker.ReportProgress(0, strFile)

                        Else

                            'Search for it in the file
                            Try
                                ' Any non-empty returned string counts as a match; an exception
                                ' skips just this file.
                                Dim result As String = cc.SearchFile(strFile, Search.SearchText)
                                If result <> "" Then
                                    intFilesFoundCount += 1
                                    threadWorker.ReportProgress(0, strFile)
                                End If
                            Catch ex As Exception
                                'A corrupt file is skipped and the search goes on
                            End Try
                        End If
                    End If

                    Try

                    Catch ex As Exception
                        StopThread()
                    End Try

                Next
            End If
        End If
    End Sub
    ''' <summary>
    ''' Calling this before StartWorker leaves threadWorker as Nothing; the resulting exception is
    ''' caught, so the call does nothing.
    ''' </summary>
    Public Sub StopThread()
        Try
            threadWorker.CancelAsync()
        Catch ex As Exception

        End Try


        EnableUI(True)

    End Sub
    Public Function AddBackSlash(ByVal cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            Return cPath.Trim
        Else
            Return cPath.Trim & "\"
        End If
    End Function
    Public Sub New(ByVal myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub

    ''' <summary>
    ''' Passed to RunWorkerAsync as the worker argument and copied by value into each recursive
    ''' call.
    ''' </summary>
    Public Structure structSearch
        Dim StartDir As String
        Dim SearchText As String
        Dim SelectedNodeName As String
    End Structure

End Class
