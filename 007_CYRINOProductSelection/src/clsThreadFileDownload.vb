' Downloads one file over HTTP on a BackgroundWorker, streaming it to disk in 4096-byte chunks and
' reporting status text and percent to the owning form; DownloadFileFromUrl is a separate blocking
' WebClient download. StartWorker stores the file and flags, starts the worker with the structure
' as its argument and arms a 40-second watchdog timer. DoWork never touches the form but passes
' status strings through ReportProgress. The string it leaves in e.Result decides, in
' RunWorkerCompleted, between a completion call and an error. tmrTimeOutCount is shared: each
' chunk and each progress report raise it, and every timer tick clears it.
Imports CYRINO.CHelpers
Imports System.IO
Imports System.Math
Imports System.Net

Public Class clsThreadFileDownload

    ''' <summary>
    ''' Only URL and dlFileName are read in this class: the first is the request address, the second
    ''' the save path and the existence check on completion.
    ''' </summary>
    Public Structure structDownloads
        Public URL As String ' the URL to download from
        Public Name As String 'the pretty name of the file to download
        Public Param As String ' the param (schema command) to run the file's SQL on
        Public dlFileName As String ' the path and filename in which to save the downloaded file
        Public dlParam As String ' the param (schema command) to run the file's SQL on
        Public LatestDate As String
        Public Acronym As String
    End Structure

    Protected WithEvents threadWorker As System.ComponentModel.BackgroundWorker
    Protected WithEvents tmrTimeOut As New Timer()
    Protected tmrTimeOutCount As Integer = 0
    ''' <summary>
    ''' Set by the constructor and used by StartWorker, so the class must be built with a form
    ''' before StartWorker is called.
    ''' </summary>
    Protected mainForm As frmProductDownloads
    Protected intProgressValue As Integer
    Protected FileCaption As String
    Protected isDownloading As Boolean = False
    Protected isCancelled As Boolean = False
    Protected m_isUpdateScript As Boolean
    ''' <summary>
    ''' Kept so RunWorkerCompleted can check the saved file and name the URL in its error message
    ''' after the worker is done.
    ''' </summary>
    Private m_file As clsThreadFileDownload.structDownloads


    Public Sub StartWorker(ByVal file As structDownloads, ByVal caption As String, ByVal isUpdateScript As Boolean)
        m_isUpdateScript = isUpdateScript
        m_file = file
        FileCaption = caption

        mainForm.SetStatus("Downloading...")
        intProgressValue = 0

        threadWorker = New System.ComponentModel.BackgroundWorker
        threadWorker.WorkerReportsProgress = True
        threadWorker.WorkerSupportsCancellation = True
        ' The timer is reset after the worker starts. A chunk read or ProgressChanged must raise
        ' tmrTimeOutCount within each 40-second window, or the download times out.
        threadWorker.RunWorkerAsync(file)
        tmrTimeOutCount = 0
        tmrTimeOut.Interval = 40000
        tmrTimeOut.Enabled = True
    End Sub


    ''' <summary>
    ''' Example: length 1048576, position 512000, percent 49 and speed 20480 give "Downloaded 500 KB
    ''' of 1024 KB (49%)" and "Speed: 20 KB/s"; a speed of -1 means no measurement has been taken
    ''' yet.
    ''' </summary>
    Private Function ChangeTexts(ByVal caption As String, ByVal length As Long, ByVal position As Integer, ByVal percent As Integer, ByVal speed As Double) As String
        Dim strSpeed As String
        If speed = -1 Then
            strSpeed = "Speed: calculating..."
        Else
            strSpeed = "Speed: " & Round(speed / 1024, 0) & " KB/s"
        End If
        Return "Downloaded " & Round(position / 1024, 0) & " KB of " & Round(length / 1024, 0) & " KB (" & percent & "%)" & vbCrLf & strSpeed
    End Function


    Private Sub threadWorker_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles threadWorker.DoWork

        Dim progressInterval As Integer = 0
        ' progressInterval starts at this value, so the first chunk is reported at once and later
        ' reports come every 40 chunks.
        Dim progressIntervalSetting As Integer = 40
        Dim file As structDownloads = CType(e.Argument, structDownloads)
        Dim retCaption As String
        Dim strStatus As String

        retCaption = ""
        strStatus = ""

        If Not (System.IO.Directory.Exists((System.IO.Path.GetDirectoryName(file.dlFileName)))) Then
            System.IO.Directory.CreateDirectory((System.IO.Path.GetDirectoryName(file.dlFileName)))
        End If

        Dim flName As String
        flName = Path.GetFileName(file.dlFileName)

        progressInterval = progressIntervalSetting

        'get http web response
        Dim stopWatch As New System.Diagnostics.Stopwatch
        Dim breakLoop As Integer = 0
        Dim lastSpeed As Double = -1.0
        Dim cnt As Integer = 0
        Dim percent As Integer = 0
        Dim request As HttpWebRequest
        Dim response As HttpWebResponse
        Try
            ' A failure to connect or get a response ends DoWork here with the message in
            ' e.Result, before any file is created.
            request = CType(WebRequest.Create(file.URL), HttpWebRequest)
            request.KeepAlive = False 'non persistent connection
            request.ProtocolVersion = HttpVersion.Version10 'http/1.0
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As Exception
            Dim strError As String = _
                "An error occurred while downloading file. Possible causes:" & vbCrLf & _
                "1. File does not exist" & vbCrLf & _
                "2. Remote server error" & vbCrLf & _
                "Error: " & ex.Message & "URL: " & file.URL & vbCrLf
            e.Result = strError
            Exit Sub
        End Try

        Dim fWstream As FileStream = Nothing
        Try
            Dim length As Long = response.ContentLength

            ' FileMode.Create replaces any existing file at this path.
            fWstream = New FileStream(file.dlFileName, FileMode.Create)

            'read
            Dim read As Long
            Dim posit As Long

            Do
                ' isDownloading turns True only once the response has arrived, so the watchdog
                ' cannot fire while GetResponse is still waiting.
                isDownloading = True
                'check if cancelled
                If (threadWorker.CancellationPending) Then
                    Exit Do
                End If

                stopWatch.Start()
                ' create buffer
                Dim buffer() As Byte = New Byte(4095) {}

                ' fill buffer from the response stream
                read = response.GetResponseStream().Read(buffer, 0, buffer.Length)

                'position
                posit += read
                System.Threading.Interlocked.Increment(tmrTimeOutCount)

                ' report progress
                If progressInterval >= progressIntervalSetting Then
                    Try
                        ' An unknown or zero length keeps the previous percent. The empty
                        ' Catch keeps the previous percent.
                        If length > 0 Then percent = CInt(((posit * 100) / length))
                    Catch ex As Exception

                    End Try
                    strStatus = ChangeTexts(retCaption, length, CInt(posit), percent, lastSpeed)
                    threadWorker.ReportProgress(percent, strStatus)
                    progressInterval = 0
                End If
                ' The empty read that ends the stream exits before writing, so the last report may
                ' show less than 100.
                If (read = 0) Then Exit Do ' done

                'write buffer contents
                fWstream.Write(buffer, 0, CInt(read))
                stopWatch.Stop()
                ' After the first window, each speed sample covers five reads, and 20480 is five
                ' full 4096-byte buffers divided by the seconds measured; a zero elapsed time
                ' gives Infinity, which is skipped so the previous speed is kept.
                If cnt >= 5 Then
                    Dim bytesPerSecond As Double
                    bytesPerSecond = 20480 / (stopWatch.ElapsedMilliseconds / 1000)
                    If Not Double.IsInfinity(bytesPerSecond) Then
                        lastSpeed = bytesPerSecond
                    End If
                    stopWatch.Reset()
                    cnt = 0
                End If
                cnt += 1

                ' progress
                progressInterval += 1
                breakLoop += 1
            Loop

            ' clean up
            response.GetResponseStream().Close()
            fWstream.Close()
        Catch ex As Exception
            ' A non-empty e.Result makes RunWorkerCompleted pass this message to SetError.
            If fWstream IsNot Nothing Then fWstream.Close()
            response.Close()
            Dim errorText As String
            errorText = ex.Message
            e.Result = errorText
            ' e.Cancel stays False so RunWorkerCompleted can read e.Result.
            Return
        End Try


        isDownloading = False
        'The BackgroundWorker object stops the thread for us
        If (threadWorker.CancellationPending) Then
            ' The partly written file is removed when the user cancelled.
            System.IO.File.Delete(file.dlFileName)
            isDownloading = False
            e.Result = "Download cancelled download by user."
            e.Cancel = True

        ElseIf breakLoop < 1 Then
            'during connection errors
            System.IO.File.Delete(file.dlFileName)
            isDownloading = False
        Else
            e.Result = ""
        End If
    End Sub

    Private Sub threadWorker_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles threadWorker.ProgressChanged
        Dim myParentForm As frmProductDownloads = mainForm

        myParentForm.SetStatus("Downloading: " & FileCaption & vbCrLf & e.UserState.ToString)
        myParentForm.ProgressBar1.Value = e.ProgressPercentage
        ' A progress report also counts as activity for the watchdog.
        tmrTimeOutCount += 1

    End Sub

    Private Sub threadWorker_RunWorkerCompleted(ByVal sender As System.Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles threadWorker.RunWorkerCompleted
        Try
            ' When DoWork set e.Cancel or threw, reading e.Result raises an exception that the
            ' empty Catch swallows, so no message is shown.
            tmrTimeOut.Enabled = False
            isDownloading = False
            Dim myParentForm As frmProductDownloads = mainForm
            If e.Result = "" Then

                If File.Exists(m_file.dlFileName) = True Then

                    myParentForm.SetStatus("Download(s) complete")

                    If m_isUpdateScript Then
                        myParentForm.UpdateScriptReady()
                    Else
                        myParentForm.DownloadComplete()
                    End If

                Else
                    myParentForm.SetError("Server could not download the requested file. Server may be full or disconnected." & _
                                                                              vbCrLf & vbCrLf & m_file.URL, False)
                End If
            Else
                'an error occured
                myParentForm.SetError(CType(e.Result, String), False)
            End If
            myParentForm = Nothing

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Asks the worker to stop and polls up to 101 times with 100 ms sleeps, about ten seconds in
    ''' all. DoEvents lets the form's queued handlers run while it waits. The worker checks for
    ''' cancellation only between chunks, so a blocked read delays it.
    ''' </summary>
    Public Sub CancelWorker()
        isCancelled = True
        tmrTimeOut.Enabled = False
        If Not (IsNothing(threadWorker)) Then
            Dim blnBusy As Boolean = threadWorker.IsBusy()
            Dim intLoop As Integer = 0
            Do
                If threadWorker.IsBusy = False Then
                    Exit Do
                Else
                    threadWorker.CancelAsync()
                    System.Threading.Thread.Sleep(100)
                    mainForm.SetStatus("Waiting to cancel " & intLoop & "...")
                    Application.DoEvents()
                End If
                intLoop += 1

            Loop Until intLoop > 100

        End If
    End Sub

    ''' <summary>
    ''' Runs on the calling thread and returns True, or throws on any download failure; it uses
    ''' neither the worker nor the timer.
    ''' </summary>
    Public Function DownloadFileFromUrl(ByVal url As String, ByVal localFile As String) As Boolean

        If Not (System.IO.Directory.Exists((localFile))) Then
            System.IO.Directory.CreateDirectory((System.IO.Path.GetDirectoryName(localFile)))
        End If

        Dim client As New WebClient()

        client.Credentials = CredentialCache.DefaultNetworkCredentials


        ' SecurityProtocol is a process-wide setting, so it also applies to later requests made
        ' anywhere in the process.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12

        url = url.Replace("http:", "https:")


        client.DownloadFile(url, localFile)

        Return True
    End Function

    Public Sub New(ByVal myMainForm As frmProductDownloads)
        mainForm = myMainForm

    End Sub


    Private Sub tmrTimeOut_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTimeOut.Tick
        ' This times out only if no data arrived during the last interval while a
        ' download was running.
        If tmrTimeOutCount = 0 And isDownloading = True Then
            Dim strError As String = "Connection timed out. Please check you internet connection and fire wall settings and try again."
            mainForm.SetError(strError, False)
            CancelWorker()
            tmrTimeOut.Enabled = False
        End If
        tmrTimeOutCount = 0
    End Sub


End Class
