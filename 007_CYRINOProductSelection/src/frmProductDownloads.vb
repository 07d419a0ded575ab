Imports CYRINO.CHelpers
Imports System
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Xml


''' <summary>
''' Checks a download server for newer product data and lets the user download and install it.
''' Loading arms tmrLoad, whose tick reads its paths from cDataBase and calls GetXMLScript; that
''' method downloads the update script on updateWorker. On success, UpdateScriptReady checks and
''' saves the script, and GetUpdatesFromScript fills ListView1 by comparing each entry's web date
''' with the local database date. OK runs StartDownloads, which queues the checked rows in dlItems
''' and hands them to threadDL one at a time. DownloadComplete runs each installer and moves
''' intDownload forward. UpdateMode decides whether the form waits for the user, starts downloading
''' by itself, or closes.
''' </summary>
Public Class frmProductDownloads

    ''' <summary>
    ''' Downloads only the update script; a new worker is created on every attempt, and WithEvents
    ''' attaches the DoWork and RunWorkerCompleted handlers to it.
    ''' </summary>
    Protected WithEvents updateWorker As BackgroundWorker
    ''' <summary>
    ''' Temp download target for the script, which is checked before it replaces sXMLFile.
    ''' </summary>
    Private sTempXMLFile As String
    Private sXMLFile As String
    Private DataDirectory As String
    ''' <summary>
    ''' Set to DBDirectory plus "temp\", so it ends with a backslash that file names are appended to
    ''' directly.
    ''' </summary>
    Private tempDir As String
    ''' <summary>
    ''' Manual waits for the user; Auto starts downloading if anything is checked; Silent does the
    ''' same minimised and also closes on errors and when nothing needs updating.
    ''' </summary>
    Public Enum UpdateModes As Integer
        Manual = 0
        Auto = 1
        Silent = 2
    End Enum
    ''' <summary>
    ''' Used for the package downloads and also, from updateWorker_DoWork, for the script download.
    ''' </summary>
    Private threadDL As New clsThreadFileDownload(Me)
    Private threadUpdates As New clsThreadFileDownload(Me)
    Private m_Title As String = ""
    Private m_SelectedBrand As String = ""
    ''' <summary>
    ''' Read on first activation to choose the ComboBox1 entry and written back on closing; a
    ''' negative value hides the combo.
    ''' </summary>
    Private m_ReminderInDays As Integer = 1

    ''' <summary>
    ''' Gives the data directory, the script file name, the download URLs and the local database
    ''' dates; tmrLoad_Tick reads all paths from it.
    ''' </summary>
    Public cDataBase As New ProductDataBase("")
    Public m_UpDateMode As UpdateModes = UpdateModes.Manual
    Private m_CloudData As Boolean
    ''' <summary>
    ''' Rebuilt by StartDownloads from the checked rows; intDownload is the index of the item being
    ''' processed.
    ''' </summary>
    Private dlItems As New List(Of clsThreadFileDownload.structDownloads)
    ''' <summary>
    ''' True while packages download, so Cancel stops the download instead of closing the form.
    ''' </summary>
    Private isWorking As Boolean
    Private intDownload As Integer
    ''' <summary>
    ''' bCheckChanged and bListChanged stop the select-all box and the item checks from setting each
    ''' other in a loop.
    ''' </summary>
    Private bCheckChanged As Boolean
    Private bListChanged As Boolean
    ''' <summary>
    ''' Keeps the combo from being filled twice, because Activated fires each time the form regains
    ''' focus.
    ''' </summary>
    Private isActivated As Boolean = False

    Public Property Title() As String
        Get
            Return m_Title
        End Get
        Set(ByVal Value As String)
            m_Title = Value
        End Set
    End Property
    Public Property UpdateMode() As UpdateModes
        Get
            Return m_UpDateMode
        End Get
        Set(ByVal Value As UpdateModes)
            m_UpDateMode = Value
        End Set
    End Property
    Public Property SelectedBrand() As String
        Get
            Return m_SelectedBrand
        End Get
        Set(ByVal Value As String)
            m_SelectedBrand = Value
        End Set
    End Property
    Public Property ReminderInDays() As Integer
        Get
            Return m_ReminderInDays
        End Get
        Set(ByVal Value As Integer)
            m_ReminderInDays = Value
        End Set
    End Property
    Public Property UseCloudData() As Boolean
        Get
            Return m_CloudData
        End Get
        Set(ByVal Value As Boolean)
            m_CloudData = Value
        End Set
    End Property
    ''' <summary>
    ''' Also called directly with Nothing arguments from GetUpdatesFromScript in Auto and Silent
    ''' modes.
    ''' </summary>
    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        lblCaption.Text = ""
        chkSelectAll.Visible = False
        bOK.Enabled = False
        StartDownloads()
    End Sub
    Private Sub bCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bCancel.Click
        ' While downloads run, Cancel aborts the current one and returns to the list without
        ' closing.
        If isWorking = True Then
            Try
                threadDL.CancelWorker()
                SetStatus("")
                isWorking = False
                ShowList()
            Catch ex As Exception
                SetStatus(ex.Message)
            End Try
            Exit Sub
        End If

        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' Maps the combo index back to days, the reverse of the table in Activated; an index of -1
    ''' falls to Case Else and stores 2.
    ''' </summary>
    Private Sub frmProductDownloads_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim intIndex As Integer = ComboBox1.SelectedIndex
        Dim iDays As Integer
        Select Case intIndex
            Case 0
                iDays = 1
            Case 1
                iDays = 2
            Case 2
                iDays = 7
            Case 3
                iDays = 14
            Case 4
                iDays = 30
            Case Else
                iDays = 2
        End Select
        ReminderInDays = iDays

    End Sub
    ''' <summary>
    ''' Handles both Activated and Shown; the isActivated guard makes the body run once.
    ''' </summary>
    Private Sub frmProductDownloads_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated, Me.Shown

        If isActivated = True Then Exit Sub
        isActivated = True

        With ComboBox1
            .Items.Add("Remind me every day")
            .Items.Add("Remind me every 2 days")
            .Items.Add("Remind me every week")
            .Items.Add("Remind me every 2 weeks")
            .Items.Add("Remind me every month")
            ' Index 2 (weekly) is kept when ReminderInDays is not 1, 2, 7, 14 or 30; for example,
            ' 5 shows "every week", and closing then stores 7.
            Dim IntSel As Integer = 2
            Select Case ReminderInDays
                Case 1
                    IntSel = 0
                Case 2
                    IntSel = 1
                Case 7
                    IntSel = 2
                Case 14
                    IntSel = 3
                Case 30
                    IntSel = 4
            End Select
            .SelectedIndex = IntSel
            ' A hidden combo still has index 2 selected, so a stored -1 comes back as 7 when the
            ' form closes.
            .Visible = ReminderInDays >= 0
        End With


    End Sub
    ''' <summary>
    ''' Only prepares the UI; the network work is left to tmrLoad so the form can paint first.
    ''' </summary>
    Private Sub frmProductImagesEdit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bRetry.Visible = False
        ' Retry sits exactly over OK; SetError shows Retry and hides OK, and a successful script
        ' download does the reverse.
        bRetry.Bounds = bOK.Bounds
        If m_Title <> "" Then lblCaption.Text = m_Title
        CenterMe()
        With ListView1
            .CheckBoxes = True
            .View = View.Details
            .FullRowSelect = True
            .Columns.Clear()
            .Columns.Add("Description", 210, HorizontalAlignment.Left)
            .Columns.Add("Last Downloaded", 130, HorizontalAlignment.Center)
            .Columns.Add("Updated on the Web", 130, HorizontalAlignment.Center)
            .HeaderStyle = ColumnHeaderStyle.Clickable
            Status1.Text = ""
            lblCaption.Enabled = False
            bOK.Enabled = False
            pnlDownload.Visible = False
            pnlError.Visible = False
            ListView1.Visible = True
            chkSelectAll.Visible = False
            Application.DoEvents()
            tmrLoad.Enabled = True
        End With


    End Sub
    Private Sub tmrLoad_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrLoad.Tick
        ' Disabled first so the tick runs only once.
        tmrLoad.Enabled = False

        isActivated = True
        AddStatus("Initializing updates...")
        ' Paths are built by plain concatenation, so DBDirectory must end with a backslash for
        ' these files to land inside it.
        sXMLFile = cDataBase.DBDirectory & cDataBase.DBXMlScriptFileName
        tempDir = cDataBase.DBDirectory & "temp\"
        DataDirectory = cDataBase.DBDirectory
        Me.Cursor = Cursors.WaitCursor
        GetXMLScript()
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Shared entry point for the first check, the Retry button and tmrRetry; the retry timer is
    ''' stopped so it can't fire while this attempt is pending.
    ''' </summary>
    Private Sub GetXMLScript()
        tmrRetry.Enabled = False
        Status1.Visible = True
        LoadingCircle2.Visible = True
        LoadingCircle2.Active = True

        AddStatus("Checking for product updates...")
        sTempXMLFile = tempDir & cDataBase.DBXMlScriptFileName

        ' Clears any earlier copy; errors, such as a missing temp folder, are ignored.
        Try
            File.Delete(sTempXMLFile)
        Catch ex As Exception

        End Try

        Dim dlItem As New clsThreadFileDownload.structDownloads
        ' The script URL is a fixed name plus the region tag and file type, turned into a URL by
        ' CreateDownloadURL.
        dlItem.URL = cDataBase.CreateDownloadURL("ABLUpdateScript" & cDataBase.DBRegionTag & cDataBase.DBFileType)
        dlItem.Name = "Update Script"
        dlItem.dlFileName = sTempXMLFile

        updateWorker = New BackgroundWorker
        updateWorker.WorkerReportsProgress = True
        updateWorker.WorkerSupportsCancellation = True
        ' dlItem becomes e.Argument in DoWork, which sets e.Result to "" on success or to an error
        ' text.
        updateWorker.RunWorkerAsync(dlItem)

    End Sub
    ''' <summary>
    ''' Called on the UI thread from RunWorkerCompleted; it checks the downloaded script before it
    ''' overwrites the saved one, then builds the list.
    ''' </summary>
    Public Sub UpdateScriptReady()
        Dim sErr As String = ""
        Try
            AddStatus("Getting file...")
            Dim sr As StreamReader = File.OpenText(sTempXMLFile)

            ' The last ReadLine returns Nothing, which adds nothing, so s holds all lines joined
            ' with no line breaks; for an empty file s is Nothing, s.Contains throws, and the
            ' Catch reports it.
            Dim sXML As String = sr.ReadLine()
            Dim s As String = sXML
            While sXML IsNot Nothing
                sXML = sr.ReadLine()
                s &= sXML
            End While
            sr.Close()
            ' This marker means a proxy page came back instead of the script.
            If s.Contains("(authentication_redirect_to_virtual_host)") Then
                sErr = "Firewall or proxy did not allow connection see: '(authentication_redirect_to_virtual_host)'"
                SetError(sErr, True)
                Exit Sub
            ElseIf s.ToLower.Contains("</brands>") = False Then
                sErr = "File content is corrupt, XML not valid."
                SetError(sErr, True)
                Exit Sub
            End If

            ' The copy is then overwritten with s, so the saved script is the joined single-line
            ' text plus one newline.
            File.Copy(sTempXMLFile, sXMLFile, True)
            Dim srw As StreamWriter = File.CreateText(sXMLFile)
            srw.WriteLine(s)
            srw.Close()
            ' The list is shown before it is filled so rows appear as GetUpdatesFromScript adds
            ' them.
            ShowList()
            GetUpdatesFromScript()
            s = Nothing
        Catch ex As Exception
            sErr = ex.Message
            If sErr.Contains("authentication_redirect_to_virtual_host") Then sErr = "Firewall or proxy did not allow connection see: '(authentication_redirect_to_virtual_host)'"

            ' Every failure here counts as a connection error, which arms the five-second
            ' automatic retry.
            SetError(sErr, True)
        End Try
        AddStatus("")
    End Sub
    ''' <summary>
    ''' Turns each child of the brands root into a list row that carries its structDownloads in Tag;
    ''' iCount counts rows that are not installed or have a newer web date.
    ''' </summary>
    Private Sub GetUpdatesFromScript()
        Dim iCount As Int32 = 0
        Dim bUpdateWebError As Boolean = False
        AddStatus("Checking for updates...")
        With ListView1

            Dim XMLDoc As New System.Xml.XmlDocument()
            ' With no resolver, Load fetches no external DTDs or entities.
            XMLDoc.XmlResolver = Nothing

            XMLDoc.Load(sXMLFile)

            ' Each child must carry name, acronym, url, dlname, param and datemodified attributes;
            ' a missing one, or a different root, throws and ends the whole scan through
            ' UpdateScriptReady's handler.
            Dim node As Xml.XmlNode = XMLDoc.SelectSingleNode("/brands")
            .BeginUpdate()
            For Each n As Xml.XmlNode In node
                Dim sName As String = n.Attributes("name").Value
                Dim sAcronym As String = n.Attributes("acronym").Value
                Dim dlItem As New clsThreadFileDownload.structDownloads
                dlItem.Name = sName
                dlItem.Acronym = sAcronym
                dlItem.URL = n.Attributes("url").Value
                dlItem.dlFileName = tempDir & n.Attributes("dlname").Value
                ' dlname comes from the downloaded script; an entry whose file would land outside
                ' tempDir, such as "..\setup.exe", is dropped without a message.
                If Not IsInsideFolder(tempDir, dlItem.dlFileName) Then Continue For
                ' The installer gets the script's own parameters plus /DIR= pointing at the data
                ' directory, quoted so spaces survive.
                Dim sPath As String = cDataBase.DBDirectory
                ' The folder goes without its closing backslash, which would escape the closing quote.
                dlItem.dlParam = n.Attributes("param").Value & " /DIR=" & Chr(34) & sPath.TrimEnd("\"c) & Chr(34)
                Dim sDateModified As String = n.Attributes("datemodified").Value
                ' LatestDate stays empty when datemodified is empty, and StartDownloads skips such
                ' items, so they can be listed but never downloaded.
                If Not String.IsNullOrEmpty(sDateModified) Then dlItem.LatestDate = sDateModified

                ' An installed brand with no web date still counts as not installed here.
                Dim bExists As Boolean = cDataBase.DBExists(sName) AndAlso sDateModified <> ""
                Dim item As ListViewItem = New ListViewItem(sName)
                item.Tag = dlItem
                ' Pre-checks a row whose acronym or name equals SelectedBrand, or every row when
                ' it is "all" in any case.
                If dlItem.Acronym = m_SelectedBrand Or dlItem.Name = m_SelectedBrand Or m_SelectedBrand.ToLower = "all" Then item.Checked = True
                ' Not-installed rows get only one date column and always count toward iCount.
                If bExists = False Then
                    item.SubItems.Add("Not Installed")
                    .Items.Add(item)
                    iCount += 1
                Else
                    Dim sDateCreated As String = ""
                    Dim p As New ProductDataBase.BrandProps
                    ' If the local properties can't be read, a message is shown and the row is
                    ' left out.
                    Try
                        p = cDataBase.GetDBProperties(sName)
                    Catch ex As Exception
                        MsgBox(sName & " product database not available. Cannot connect to local data. Error: " & ex.Message)
                        Continue For
                    End Try


                    Try
                        sDateCreated = CStr(p.DateCreated)
                        Dim dtVersionDate As DateTime
                        ' An unreadable local date becomes yesterday and an unreadable web date
                        ' becomes now, so either failure alone makes the web date newer and counts
                        ' the row as an update.
                        Try
                            dtVersionDate = DateTime.Parse(sDateCreated.Trim)
                        Catch ex As Exception
                            dtVersionDate = DateTime.Now.AddDays(-1)
                        End Try
                        Dim dtWebDate As DateTime
                        Try
                            dtWebDate = DateTime.Parse(dlItem.LatestDate.Trim)
                        Catch ex As Exception
                            dtWebDate = DateTime.Now
                        End Try

                        ' A newer row is auto-checked only when no brand was preselected; an
                        ' up-to-date row is unchecked even if it matched SelectedBrand.
                        If dtWebDate > dtVersionDate Then
                            If m_SelectedBrand = "" Then item.Checked = True
                            iCount += 1
                        Else
                            item.Checked = False
                        End If
                        ' The local column shows the parsed short date; the web column shows the
                        ' script's text unchanged.
                        item.SubItems.Add(dtVersionDate.ToShortDateString.ToString)
                        item.SubItems.Add(sDateModified)
                        .Items.Add(item)
                    Catch ex As Exception
                        ' A failure while building the date columns leaves this row out of the
                        ' list.
                        bUpdateWebError = True
                    End Try

                End If


            Next
            .EndUpdate()
            ' Mono's ListView raises no ItemChecked for items added checked, so OK is set from the checks here.
            UpdateListViewChecks()
            node = Nothing

            Try
                ' Records the time of this check in the script file's creation time, not its write
                ' time.
                File.SetCreationTime(sXMLFile, Now)
            Catch ex As Exception
                MsgBox("Cannot set create date: " & sXMLFile)
            End Try
            ' The check date goes to the INI file whether or not updates were found.
            UpDateRegistry(False)
        End With
        Me.Cursor = Cursors.Default
        ' Nothing to update: Manual stays open with OK enabled, Silent closes at once, Auto shows
        ' the message and lets tmrUnload close.
        If iCount = 0 Then
            Dim sMsg As String = "All product data is up to date."
            lblCaption.Text = sMsg
            bOK.Enabled = True
            ListView1.Visible = True
            chkSelectAll.Visible = False
            If m_UpDateMode <> UpdateModes.Manual Then
                If m_UpDateMode = UpdateModes.Silent Then
                    Me.Close()
                Else
                    SetNotifyText(sMsg, True)
                    tmrUnload.Enabled = True
                End If
            End If

        ElseIf m_UpDateMode = UpdateModes.Manual Then
            Try
                Me.Focus()
                MyBase.Select()
            Catch ex As Exception

            End Try


        ElseIf m_UpDateMode = UpdateModes.Auto Then
            ' bOK.Enabled was set by UpdateListViewChecks, so it means at least one row is
            ' checked; otherwise Auto closes with OK.
            If bOK.Enabled = True Then
                Me.ShowInTaskbar = True
                Me.WindowState = FormWindowState.Normal
                Me.CenterMe()
                bOK_Click(Nothing, Nothing)
            Else
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            End If

        ElseIf m_UpDateMode = UpdateModes.Silent Then
            ' When nothing is checked, Silent mode leaves the form open.
            If bOK.Enabled = True Then
                Me.WindowState = FormWindowState.Minimized
                Me.ShowInTaskbar = True
                bOK_Click(Nothing, Nothing)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Both paths are made absolute and the base ends with a separator, so "C:\db\temp2\a" does not
    ''' match base "C:\db\temp\"; the candidate must also be longer, which rejects the folder
    ''' itself.
    ''' </summary>
    Private Function IsInsideFolder(ByVal baseDir As String, ByVal candidate As String) As Boolean
        Try
            ' An empty base stands for the current directory.
            Dim sBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir))
            If Not sBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then sBase &= Path.DirectorySeparatorChar
            Dim sFull As String = Path.GetFullPath(candidate)
            ' The comparison ignores case; any exception, such as invalid path characters, returns
            ' False.
            Return sFull.Length > sBase.Length AndAlso sFull.StartsWith(sBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Centres on the full primary screen bounds; for example, a 600-wide form on a 1920-wide
    ''' screen gets Left 660.
    ''' </summary>
    Public Sub CenterMe()
        Dim screenWidth As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim screenHeight As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim leftMargin As Integer = screenWidth - Me.Width
        Dim topMargin As Integer = screenHeight - Me.Height
        Me.Location = New Point(CInt(leftMargin / 2), CInt(topMargin / 2))
    End Sub


    Private Sub ShowList()
        Status1.Visible = False
        LoadingCircle2.Visible = False
        LoadingCircle2.Active = False

        lblCaption.Enabled = True
        pnlDownload.Visible = False
        pnlError.Visible = False
        ListView1.Visible = True
        chkSelectAll.Visible = True

    End Sub
    ''' <summary>
    ''' Clears the temp folder, queues the checked rows that have a web date, and starts the first
    ''' download; with nothing queued the form closes with OK.
    ''' </summary>
    Private Sub StartDownloads()
        intDownload = 0
        isWorking = True
        pnlDownload.Bounds = ListView1.Bounds
        pnlDownload.Visible = True
        pnlError.Visible = False
        ListView1.Visible = False
        Application.DoEvents()
        SetStatus("Cleaning temp folder...")
        Try
            If Directory.Exists(tempDir) = False Then
                Directory.CreateDirectory(tempDir)
            End If
            ' Only files at the top of the temp folder are deleted; subfolders stay.
            Dim sfiles() As String = Directory.GetFiles(tempDir)
            For i As Integer = 0 To sfiles.Length - 1
                File.Delete(sfiles(i))
            Next
        Catch ex As Exception
            ' Any failure creating or clearing the folder stops here, before anything is queued.
            SetError("Cannot save downloaded data to: " & tempDir)
            Exit Sub
        End Try

        Dim s As String = "Downloading product updates..."
        SetStatus(s)
        SetNotifyText(s, True)

        dlItems.Clear()
        For Each item As ListViewItem In ListView1.Items
            If item.Checked = True Then
                Dim dlItem As clsThreadFileDownload.structDownloads = CType(item.Tag, clsThreadFileDownload.structDownloads)
                If String.IsNullOrEmpty(dlItem.LatestDate) = False Then dlItems.Add(dlItem)
            End If
        Next
        If dlItems.Count = 0 Then
            isWorking = False
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If
        ' The status reads like "1 of 3 files, " followed by the item name.
        threadDL.StartWorker(dlItems.Item(intDownload), (intDownload + 1).ToString & " of " & CStr(dlItems.Count) & " files, " & dlItems.Item(intDownload).Name, False)
    End Sub

    ''' <summary>
    ''' Handles the item at intDownload: removes its old database file, runs the downloaded
    ''' installer and waits for it, then starts the next item or finishes.
    ''' </summary>
    Public Sub DownloadComplete()
        lblCaption.Text = ""
        lblError.Text = ""
        PictureBox2.Visible = False


        Dim iPercentOver As Int32 = CInt(100 / dlItems.Count)
        Dim iPercentDone As Integer = 0

        Dim iVal As Integer = 0
        Dim dlItm As clsThreadFileDownload.structDownloads = dlItems.Item(intDownload)
        Dim iCount As Integer = 0
        iPercentDone = iVal * iPercentOver
        If iPercentDone > 100 Then iPercentDone = 100
        ProgressBar1.Value = iPercentDone
        iCount += 1

        ' The local database file is the item name plus ".sdf" in DBDirectory; it is deleted so
        ' the installer writes a new one, and delete errors are ignored.
        Dim sFile As String = cDataBase.DBDirectory & dlItm.Name & ".sdf"
        If File.Exists(sFile) Then
            Try
                File.Delete(sFile)
            Catch ex As Exception

            End Try
        End If
        ' If the downloaded file is missing, nothing is installed and the queue still moves on.
        If File.Exists(dlItm.dlFileName) Then
            SetStatus("Installing " & dlItm.Name & "...")
            SetNotifyText("Installing " & dlItm.Name & "...", False)
            Try
                Dim process As New Process()
                process.StartInfo.FileName = dlItm.dlFileName
                process.StartInfo.Arguments = dlItm.dlParam
                process.StartInfo.WindowStyle = ProcessWindowStyle.Minimized
                process.Start()
                ' WaitForExit blocks the UI thread until the installer ends; its exit code is not
                ' read.
                process.WaitForExit()
                process.Close()
                Try
                    ' Stamps the new database file; the error is ignored if the installer did not
                    ' create it.
                    File.SetCreationTime(sFile, Now)
                Catch ex As Exception

                End Try
                Try
                    File.Delete(dlItm.dlFileName)
                Catch ex As Exception

                End Try

            Catch ex As Exception
                MessageBox.Show("Could not install updates at: " & dlItm.dlFileName & " Error: " & ex.Message)
            End Try
        End If

        intDownload += 1
        ' After the last item, an empty lblError closes the form with OK; any text there is shown
        ' by SetError.
        If intDownload >= dlItems.Count Then
            If lblError.Text = "" Then
                SetCompleteMessage("Product updates are complete!")
                DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            Else
                SetError(lblError.Text)
            End If
            isWorking = False
        Else
            threadDL.StartWorker(dlItems.Item(intDownload), (intDownload + 1).ToString & " of " & CStr(dlItems.Count) & " files, " & dlItems.Item(intDownload).Name, False)
        End If

    End Sub

    ''' <summary>
    ''' Reuses the error panel for success, without the error picture.
    ''' </summary>
    Public Sub SetCompleteMessage(ByVal msg As String)

        PictureBox2.Visible = False
        lblError.Text = msg
        pnlError.Bounds = ListView1.Bounds
        pnlError.Visible = True
        pnlDownload.Visible = False
        ListView1.Visible = False
        lblCaption.Text = ""
        chkSelectAll.Visible = False
        SetNotifyText(msg, True)
        Status1.Visible = False
        LoadingCircle2.Visible = False
        LoadingCircle2.Active = False

    End Sub
    ''' <summary>
    ''' Swaps OK for Retry and shows the message panel; path-permission messages are reworded to
    ''' name DataDirectory, and connection errors get a checklist and rearm tmrRetry.
    ''' </summary>
    Public Sub SetError(ByVal msg As String, Optional ByVal isConnectionError As Boolean = False)
        AddStatus("")
        bOK.Enabled = False
        bRetry.Visible = True
        bRetry.Enabled = True
        ' Stopped first so that only the connection-error branch turns it back on.
        tmrRetry.Enabled = False
        PictureBox2.Visible = True
        Status1.Visible = False
        LoadingCircle2.Visible = False
        LoadingCircle2.Active = False

        If msg.ToLower.Contains("access to the path") Then
            lblError.Text = "You do not have permission to access the path: " & DataDirectory
        Else
            If isConnectionError = True Then
                lblError.Text = "Cannot connect to update server. Please check the following: " & vbCrLf & vbCrLf _
                    & "1. Internet connection" & vbCrLf _
                    & "2. Fire wall or user permissions" & vbCrLf _
                    & "3. Remote server not available or is blocked" & vbCrLf & vbCrLf _
                    & "Downloader will check connection in (5) seconds..." & vbCrLf & vbCrLf _
                    & "Error message: " & msg
                tmrRetry.Enabled = True

            Else
                lblError.Text = msg
            End If
        End If
        Me.Cursor = Cursors.Default
        pnlError.Visible = True
        pnlDownload.Visible = False
        ListView1.Visible = False
        lblCaption.Text = ""
        chkSelectAll.Visible = False
        isWorking = False
        pnlError.Bounds = ListView1.Bounds
        ' In Silent mode the form closes; the remaining lines still run on the closing form.
        If m_UpDateMode = UpdateModes.Silent Then
            Me.Close()

        End If
        bRetry.Visible = True
        bOK.Visible = False
    End Sub
    Public Sub SetStatus(ByVal msg As String)
        ' Errors from setting the label or pumping messages are ignored.
        Try

            lblStatus.Text = msg
            Application.DoEvents()

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Unlike the one-argument form, this does not catch errors; a percent outside ProgressBar1's
    ''' range throws.
    ''' </summary>
    Public Sub SetStatus(ByVal msg As String, ByVal percent As Integer)
        lblStatus.Text = msg
        ProgressBar1.Value = percent
        Application.DoEvents()
    End Sub
    Public Sub SetNotifyText(ByVal msg As String, ByVal pop As Boolean)

    End Sub
    Private Sub NotifyIcon1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.WindowState = FormWindowState.Normal
    End Sub
    ''' <summary>
    ''' Writes today's short date under key ChkProductUpdatesLast in section productselection of the
    ''' application INI file.
    ''' </summary>
    Private Sub UpDateRegistry(ByVal CreateDefaults As Boolean)
        Try
            Dim sIniFilename As String = ProductDataBase.AppDataINIFile()
            Dim w As CYRINO.CHelpers.clsINIFile
            w = New CYRINO.CHelpers.clsINIFile(sIniFilename)
            Dim sKey As String = "productselection"
            w.WriteString(sKey, "ChkProductUpdatesLast", Now.ToShortDateString)
        Catch ex As Exception
            MsgBox("Cannot update ini file. SRC: CYRINO.ProductUpdates")

        End Try
    End Sub

    Private Sub ListView1_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles ListView1.ItemChecked
        ' Skipped while the select-all box is pushing checks, which recounts once at the end
        ' instead.
        If bCheckChanged = False Then UpdateListViewChecks()
    End Sub
    ''' <summary>
    ''' Select-all is checked only when every row is checked, so an empty list also checks it while
    ''' OK stays disabled; bListChanged keeps that assignment from being pushed back to the rows.
    ''' </summary>
    Private Sub UpdateListViewChecks()

        Dim bCheckAll As Boolean = True
        Dim iCheckCount As Integer = 0
        For Each item As ListViewItem In ListView1.Items
            If item.Checked = True Then iCheckCount += 1

            If item.Checked = False Then
                bCheckAll = False
            End If
        Next
        bListChanged = True
        chkSelectAll.Checked = bCheckAll
        bListChanged = False
        bOK.Enabled = iCheckCount > 0
    End Sub

    ''' <summary>
    ''' Copies the select-all state to every row unless UpdateListViewChecks caused this change,
    ''' then recounts.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSelectAll.CheckedChanged
        bCheckChanged = True
        For Each item As ListViewItem In ListView1.Items
            If bListChanged = False Then item.Checked = chkSelectAll.Checked
        Next
        bCheckChanged = False
        UpdateListViewChecks()
    End Sub

    Private Sub ListView1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.SelectedIndexChanged


    End Sub
    ''' <summary>
    ''' Armed only after the "up to date" message in Auto mode.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUnload.Tick
        Close()
    End Sub

    ''' <summary>
    ''' Armed only by SetError for connection errors; GetXMLScript turns it off again.
    ''' </summary>
    Private Sub tmrRetry_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRetry.Tick
        GetXMLScript()
    End Sub
    ''' <summary>
    ''' Sets the text beside the spinner; DoEvents repaints it at once.
    ''' </summary>
    Private Sub AddStatus(ByVal msg As String)
        Status1.Text = msg
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Runs on a pool thread; any exception becomes a result string that includes the URL.
    ''' </summary>
    Private Sub updateWorker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles updateWorker.DoWork
        Dim p As clsThreadFileDownload.structDownloads = CType(e.Argument, clsThreadFileDownload.structDownloads)
        Try
            threadDL.DownloadFileFromUrl(p.URL, p.dlFileName)
            e.Result = ""
        Catch ex As Exception
            e.Result = ex.Message & ", URL: " & p.URL
        End Try

    End Sub
    ''' <summary>
    ''' Back on the UI thread; an empty result means the script file was saved.
    ''' </summary>
    Private Sub updateWorker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles updateWorker.RunWorkerCompleted
        If e.Result = "" Then
            UpdateScriptReady()
            bRetry.Visible = False
            bOK.Visible = True
        Else
            ' Passed without the connection flag, so no automatic retry is armed; only the Retry
            ' button tries again.
            SetError("Cannot check for updates. " & e.Result.ToString)
        End If
    End Sub

    Private Sub bRetry_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bRetry.Click
        GetXMLScript()
    End Sub
End Class
