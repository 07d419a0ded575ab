' Shows an exception to the user as a single text report in a Windows Forms dialog. Callers
' construct it with the exception, then set the friendly message, additional text, source,
' application name and image before showing it. The Shown and Activated handlers call
' CreateErrorReport, which builds the report from those fields and writes it into txtDetails. The
' close button asks for confirmation and returns Abort on Yes or OK on No, while the continue
' button returns OK, so the caller reads DialogResult to decide whether to end the program.
#Region "Imports"
Imports System.Windows.Forms.Form

#End Region
''' <summary>
''' Common error message box
''' </summary>
Public Class ErrorReport

    '' Default constructor
    Public Sub New(ex As Exception)
        ' InitializeComponent has to run before any property that writes to controls (ErrorImage,
        ' ShowEndProgramButton, ErrorTitle) is set, because those setters touch designer controls
        ' directly.
        MyBase.New()
        InitializeComponent()
        mEx = ex
        ShowInTaskbar = False
    End Sub

    Private mFriendlyMessage As String
    Private mTitle As String
    Private mMessageImage As MessageImage
    Private mApplicationName As String
    Private mSource As String
    Private mEx As Exception
    Private mAdditionalText As String
    Private mErrorTitle As String
    ''' <summary>
    ''' Because this starts as True, the report includes the exception, machine and memory sections
    ''' unless a caller turns them off.
    ''' </summary>
    Private mShowTechData As Boolean = True

#Region " Instance variables "
#End Region


#Region " Procedures "

    ''' <summary>
    ''' The text starts with a line break, then the friendly message, then three more breaks and the
    ''' optional additional text; everything after that is added only when ShowTechData is set. Each
    ''' lookup has its own Try, so one failing detail becomes a "not available" line or is dropped,
    ''' and the rest of the report is still built. The result is written to txtDetails and also
    ''' returned.
    ''' </summary>
    Public Function CreateErrorReport() As String
        Dim sReturn As String
        Dim sMessage As String
        sMessage = mFriendlyMessage
        sReturn = vbCrLf
        ' In VB, comparing a string with "" treats Nothing as empty, so an unset message is
        ' skipped instead of raising an error.
        If mFriendlyMessage <> "" Then
            sMessage = mFriendlyMessage
            sReturn &= mFriendlyMessage & " "
        End If

        sReturn &= vbCrLf & vbCrLf & vbCrLf

        If mAdditionalText <> "" Then
            sReturn &= vbCrLf & vbCrLf &
                    "Additional details: " & mAdditionalText & vbCrLf & vbCrLf
        End If
        If ShowTechData Then

            'Fetch some error details
            If IsNothing(MyException) = False Then
                If sMessage = "" Then
                    sMessage = MyException.Message
                End If
                Try
                    sReturn &= MyException.Message & vbCrLf & vbCrLf
                Catch ex As Exception
                    sReturn &= "Exception message not available." & vbCrLf & vbCrLf
                End Try
                Try
                    ' A stack trace can be missing, and the text then ends right after "An error
                    ' occurred ".
                    sReturn &= "An error occurred " &
                                Trim(MyException.StackTrace) & vbCrLf & vbCrLf
                Catch ex As Exception
                    sReturn &= "Stack details are not available." & vbCrLf & vbCrLf
                End Try

                Try
                    ' TargetSite can be Nothing, and reading .Name then throws; the catch below
                    ' writes the fallback line instead.
                    sReturn &= "Source: " & MyException.Source &
                    "." & MyException.TargetSite.Name & vbCrLf & vbCrLf
                Catch ex As Exception
                    sReturn &= "Source details are not available." & vbCrLf & vbCrLf
                End Try
                Try
                    ' InnerException is often Nothing; the resulting error is swallowed with no
                    ' fallback, so this section simply does not appear.
                    sReturn &= " Inner Exception: " &
                    MyException.InnerException.Message & vbCrLf & vbCrLf
                Catch ex2 As Exception
                End Try
            Else
                ' Reached when no exception was passed in or MyException was later set to Nothing.
                sReturn &= vbCrLf & "Exception details are not available. "

                sReturn &= "Stack details are not available. " & vbCrLf & vbCrLf

            End If

            If mSource <> "" Then
                sReturn &= "Location: " & mSource & vbCrLf
            End If

            ' The computer name, OS name and OS version lookups below each fail silently and leave
            ' out their own line.
            sReturn &= "Machine State:" & vbCrLf

            Try
                sReturn &= "Computer Name: " &
                     System.Windows.Forms.SystemInformation.ComputerName & vbCrLf & vbCrLf
            Catch ex As Exception
            End Try

            Try
                sReturn &= "OS Name: " &
                        My.Computer.Info.OSFullName & vbCrLf
            Catch ex As Exception
            End Try


            Try
                sReturn &= "OS Version: " &
                        My.Computer.Info.OSVersion.ToString & vbCrLf & vbCrLf
            Catch ex As Exception

            End Try

            ' If ApplicationName was never set, this line reads "Error summary for " with nothing
            ' after it.
            sReturn &= "Error summary for " & mApplicationName & vbCrLf & vbCrLf

            ' Byte counts are divided by 1,000,000, shown with no decimals and with digit
            ' grouping. For example, 17,179,869,184 bytes becomes "17,180 MB". One Try covers all
            ' four lines, so an error in one drops it and every line after it.
            Try
                sReturn &= "Physical Memory Total: " & vbTab &
                        FormatNumber(My.Computer.Info.TotalPhysicalMemory / 1000000,
                        0, TriState.UseDefault, TriState.True, TriState.True) &
                        " MB" & vbCrLf

                sReturn &= "Physical Memory Available: " & vbTab &
                        FormatNumber(My.Computer.Info.AvailablePhysicalMemory / 1000000,
                        0, TriState.UseDefault, TriState.True, TriState.True) &
                        " MB" & vbCrLf

                sReturn &= "Virtual Memory Total: " & vbTab &
                        FormatNumber(My.Computer.Info.TotalVirtualMemory / 1000000,
                        0, TriState.UseDefault, TriState.True, TriState.True) &
                        " MB" & vbCrLf

                sReturn &= "Virtual Memory Available: " & vbTab &
                        FormatNumber(My.Computer.Info.AvailableVirtualMemory / 1000000,
                        0, TriState.UseDefault, TriState.True, TriState.True) &
                        " MB" & vbCrLf

            Catch ex As Exception

            End Try

        End If
        txtDetails.Text = sReturn
        txtDetails.SelectedText = ""
        Return (sReturn)

    End Function

    Private Sub btnClose_Click(sender As Object, e As System.EventArgs) Handles btnClose.Click
        ' Button2 makes No the default, so pressing Enter keeps the program running instead of
        ' ending it.
        If MessageBox.Show("Clicking 'Close' will attempt to end the application." & vbCrLf &
            "Select Yes to close, or select No to continue with the" & vbCrLf &
            "program.", "Close Application", MessageBoxButtons.YesNo,
            MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            ' Abort only tells the caller that the user chose to end; this form does not exit the
            ' application itself.
            DialogResult = DialogResult.Abort
            Close()
        Else
            DialogResult = DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub btnViewDetails_Click(sender As System.Object, e As System.EventArgs) Handles btnViewDetails.Click
        If btnViewDetails.Text = "View Details" Then

        Else

        End If
    End Sub
#End Region

#Region " Interfaces "

    ''' <summary>
    ''' This is the same field the constructor fills; replacing it changes the report rebuilt on the
    ''' next activation.
    ''' </summary>
    Public Property MyException() As Exception
        Get
            Return mEx
        End Get
        Set(value As Exception)
            mEx = value
        End Set
    End Property

    ''' <summary>
    ''' Additional informational text
    ''' </summary>
    Public Property AdditionalText() As String
        Get
            Return mAdditionalText
        End Get
        Set(value As String)
            mAdditionalText = value
        End Set
    End Property

    '' Gets/sets the message to be displayed.
    Public Property FriendlyMessage() As String
        Get
            Return mFriendlyMessage
        End Get
        Set(value As String)
            mFriendlyMessage = value
        End Set
    End Property

    '' Gets/sets the message box title.
    Public Property ErrorTitle() As String
        Get
            Return mTitle
        End Get
        Set(value As String)
            ' The title also becomes the window caption; the getter returns the same value.
            mTitle = value
            '' Set it to the window title
            Text = mTitle
        End Set
    End Property

    '' Gets/sets the message box source.
    Public Property ErrorSource() As String
        Get
            Return (mSource)
        End Get
        Set(value As String)
            mSource = value
        End Set
    End Property

    Public Property ShowEndProgramButton As Boolean
        Get
            Return btnClose.Visible
        End Get
        Set(value As Boolean)
            ' Hiding Close relabels Continue as OK and moves View Details into Close's place.
            ' Setting True again only shows Close; the label and position stay changed.
            btnClose.Visible = value
            If value = False Then
                btnContinue.Text = "&OK"
                btnViewDetails.Location = btnClose.Location
            End If

        End Set
    End Property

    ''' <summary>
    ''' If set will show exception status, error location and localized machine settings
    ''' Defaults to true
    ''' </summary>
    Public Property ShowTechData As Boolean
        Get
            Return mShowTechData
        End Get
        Set(value As Boolean)
            mShowTechData = value
        End Set
    End Property

    '' Gets/sets the error image.
    Public Property ErrorImage() As MessageImage
        Get
            Return (mMessageImage)
        End Get
        Set(value As MessageImage)
            mMessageImage = value
            ' Mechanical, Error and any unlisted value fall to Case Else and use the same picture
            ' as Exclaim.
            Select Case mMessageImage
                Case MessageImage.Denied
                    picMsgPicture.Image = My.Resources.explorer_exe_Ico64_ico_Ico1
                Case MessageImage.Exclaim
                    picMsgPicture.Image = My.Resources.netplwiz_dll_Ico8_ico_Ico1
                Case MessageImage.Information
                    picMsgPicture.Image = My.Resources.explorer_exe_Ico52_ico_Ico1
                Case Else
                    picMsgPicture.Image = My.Resources.netplwiz_dll_Ico8_ico_Ico1
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The name of the application in which the error
    ''' is occurring.
    ''' </summary>
    Public Property ApplicationName As String
        Get
            Return mApplicationName
        End Get
        Set(value As String)
            mApplicationName = value
        End Set
    End Property

    '' The available message box images.
    Enum MessageImage
        Denied = 0
        Exclaim = 1
        Information = 2
        Mechanical = 3
        [Error] = 4
    End Enum


    ''' <summary>
    ''' Copies contents to system clipboard
    ''' </summary>
    Private Sub lnkCopy_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkCopy.LinkClicked
        Try
            ' If the clipboard cannot be written, the error is ignored and the link appears to do
            ' nothing.
            Clipboard.SetText(txtDetails.Text)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ErrorReport_Activated(sender As Object, e As EventArgs) Handles Me.Activated, Me.Shown
        ' This runs when the form is first shown (without a window manager no Activated comes) and on
        ' every activation. The text is rebuilt each time, so property changes made after the form
        ' opens show up the next time it is activated.
        CreateErrorReport()
        Try
            ' Focus goes to Continue after every rebuild, so Enter dismisses the dialog without
            ' offering to end the program.
            btnContinue.Focus()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ErrorReport_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Private Sub btnContinue_Click(sender As Object, e As EventArgs) Handles btnContinue.Click
        ' Continue returns OK, the same result as answering No in the close prompt.
        DialogResult = DialogResult.OK
        Close()
    End Sub

#End Region

End Class
