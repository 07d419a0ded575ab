' Downloads a list of files one after another on a BackgroundWorker, copies each successful
' download to an optional second path, and shows a cycling caption on the browse dialog meanwhile.
' StartWorker hands the list to DoWork, which reports a caption per file. ProgressChanged and
' RunWorkerCompleted then update the form and close it when it reports it is ready.
' DownloadFileFromUrl does each transfer, and DownloadImageFileToImage is a separate synchronous
' helper that returns an image or Nothing.
Imports System.ComponentModel
Imports System.IO


Public Class clsThreadFileDownload


    Protected WithEvents threadWorker As BackgroundWorker
    Protected mainForm As frmBrowseDialog


    Protected intProgressValue As Integer


    ''' <summary>
    ''' One download job: URL is fetched into LocalFile, and when CopyOfFile is not empty the
    ''' downloaded file is then copied there, overwriting any file already at that path.
    ''' </summary>
    Public Structure structDownloads
        Dim URL As String
        Dim LocalFile As String
        Dim CopyOfFile As String
    End Structure

    Public Sub New(ByVal myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub

    ''' <summary>
    ''' Each call creates a fresh BackgroundWorker, whose events reach the handlers below through
    ''' WithEvents; the form's progress display is shown before the work starts.
    ''' </summary>
    Public Sub StartWorker(ByVal files As List(Of structDownloads))

        mainForm.ProgressShow(True, "Downloading...")
        intProgressValue = 0
        threadWorker = New BackgroundWorker
        threadWorker.WorkerReportsProgress = True
        threadWorker.WorkerSupportsCancellation = True

        threadWorker.RunWorkerAsync(files)

    End Sub
    Private Sub threadWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles threadWorker.DoWork
        Dim intProgressValue As Integer
        Dim strCaption As String = "Downloading product"

        Dim files As List(Of structDownloads) = e.Argument

        For Each fileItem As structDownloads In files
            ' The caption grows by one dot per file and resets after four: with a counter of 0, 1,
            ' 2, 3 the captions get 1 to 4 dots, and at counter 4 it resets to 0 and one dot
            ' again.
            If intProgressValue > 3 Then intProgressValue = 0 : strCaption = "Downloading product"
            strCaption = strCaption & "."

            Dim strFileName As String = Path.GetFileName(fileItem.LocalFile)
            threadWorker.ReportProgress(intProgressValue, strCaption)
            Try

                If Directory.Exists(Path.GetDirectoryName(fileItem.LocalFile)) = False Then
                    Directory.CreateDirectory(Path.GetDirectoryName(fileItem.LocalFile))
                End If

                ' Only a True result from DownloadFileFromUrl leads to the copy, so a failed
                ' download never overwrites CopyOfFile.
                If DownloadFileFromUrl(fileItem.URL, fileItem.LocalFile) = True Then
                    'This was successful and it can be copied to the user's disk
                    If fileItem.CopyOfFile <> "" Then

                        If Directory.Exists(Path.GetDirectoryName(fileItem.CopyOfFile)) = False Then
                            Directory.CreateDirectory(Path.GetDirectoryName(fileItem.CopyOfFile))
                        End If

                        File.Copy(fileItem.LocalFile, fileItem.CopyOfFile, True)
                    End If
                End If
            Catch ex As Exception

            End Try
            ' Any exception for one item is swallowed above, so the loop moves on to the next item
            ' and the counter still advances.
            intProgressValue += 1
        Next
        e.Result = intProgressValue

    End Sub

    ''' <summary>
    ''' The worker raises this on the thread that started it, so the form can be updated here
    ''' directly with the caption passed as UserState.
    ''' </summary>
    Private Sub threadWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles threadWorker.ProgressChanged
        With mainForm
            .ProgressShow(True, e.UserState.ToString)
        End With

    End Sub

    ''' <summary>
    ''' The progress display is hidden first; the dialog is closed with OK only when the form says
    ''' it is ready, and WaitingForDownload is cleared before Close is called.
    ''' </summary>
    Private Sub threadWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles threadWorker.RunWorkerCompleted
        With mainForm
            .ProgressShow(False, "")
            If .IsReadyToClose = True Then
                .DialogResult = DialogResult.OK
                .WaitingForDownload = False
                .Close()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Any file already at the target is deleted and missing folders are created before the
    ''' transfer; an exception at any step, including the delete, makes the result False instead of
    ''' propagating.
    ''' </summary>
    Shared Function DownloadFileFromUrl(ByVal url As String, ByVal localFile As String) As Boolean
        Try

            If File.Exists(localFile) Then
                File.Delete(localFile)
            End If

            'Test to see if the directory exists
            Dim strDirectory As String = Path.GetDirectoryName(localFile)
            If Directory.Exists(strDirectory) = False Then
                Directory.CreateDirectory(strDirectory)
            End If


            Dim wc As New System.Net.WebClient
            ' This sets the process-wide protocol for all later requests, not just this WebClient.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            wc.DownloadFile(url, localFile)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The bytes are read into memory and the stream is left open, as Image.FromStream needs for
    ''' the life of the image; any failure yields Nothing.
    ''' </summary>
    Public Function DownloadImageFileToImage(ByVal url As String) As Image
        Try
            Dim wc As New System.Net.WebClient
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            Dim bytes As New MemoryStream(wc.DownloadData(url))
            Return Image.FromStream(bytes)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
