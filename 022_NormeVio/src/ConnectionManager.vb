' Checks whether product data can be reached and keeps the client's data mode and the saved
' setting in line with it. Everything goes through the browse dialog passed to the constructor:
' its cloud client, status bar, error display and settings. CheckConnectionStatus relies on
' HasConnection to decide whether to offer a switch between cloud and local data, then saves the
' resulting mode.
Imports IXRARIX.CloudServices

Public Class ConnectionManager

    Private browseDialog As frmBrowseDialog


    Public Sub New(ByVal parent As frmBrowseDialog)
        browseDialog = parent

    End Sub

    ''' <summary>
    ''' In cloud mode a failed ping is retried three times, each after a one-second sleep on the
    ''' calling thread, before the user is offered local data with No as the default button.
    ''' Settings are saved only when changeMade is set.
    ''' </summary>
    Public Sub CheckConnectionStatus()
        Dim cloud = browseDialog.cloudClient
        Dim changeMade As Boolean = False

        If cloud.UseCloudData Then
            If Not HasConnection() Then
                browseDialog.UpdateStatusMessage("Checking connection (2)...")
                System.Threading.Thread.Sleep(1000)
                If HasConnection() Then Return
                browseDialog.UpdateStatusMessage("Checking connection (3)....")
                System.Threading.Thread.Sleep(1000)
                If HasConnection() Then Return
                browseDialog.UpdateStatusMessage("Checking connection (4).....")
                System.Threading.Thread.Sleep(1000)
                If HasConnection() Then Return
                Dim dr = MessageBox.Show("Cannot connect to Visual's product data." & Environment.NewLine & Environment.NewLine & "Would you like to use Visual's local product data?", "Visual Product Selection", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                If dr = System.Windows.Forms.DialogResult.Yes Then
                    cloud.SetDataMode(ProductDataClient.dataModes.Local)
                    changeMade = True
                End If
            End If
        Else
            ' An unparseable nag date, such as the empty default, switches to cloud without
            ' asking. A date that has passed leads to a prompt only if a ping also succeeds.
            Dim lastNotice As Date
            Dim wouldYouLikeToUseTheCloud As Boolean = False
            If Not Date.TryParse(browseDialog.Settings.Items.LastUpdateNagDate, lastNotice) Then
                cloud.SetDataMode(ProductDataClient.dataModes.Cloud)
                changeMade = True
                browseDialog.Settings.Items.LastUpdateNagDate = CStr(Date.Now.AddDays(14))

            Else
                If Date.Compare(lastNotice, Date.Now) < 0 AndAlso HasConnection() Then
                    wouldYouLikeToUseTheCloud = True
                End If
            End If


            If wouldYouLikeToUseTheCloud Then
                Dim result = MessageBox.Show("We noticed you have an internet connection." & Environment.NewLine & Environment.NewLine & "Would you like to use Visual's cloud based product selection?", "Visual Product Selection", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
                If result = DialogResult.Yes Then
                    cloud.SetDataMode(ProductDataClient.dataModes.Cloud)
                    changeMade = True
                End If
                ' The next prompt moves fourteen days ahead whatever the answer, but the new date
                ' reaches the INI file only if a mode change below calls SaveSettings.
                browseDialog.Settings.Items.LastUpdateNagDate = CStr(Date.Now.AddDays(14))
            End If

        End If

        If changeMade Then

            If cloud.CurrentDataMode = ProductDataClient.dataModes.Cloud Then
                browseDialog.Settings.Items.UseCloudData = True
            Else
                browseDialog.Settings.Items.UseCloudData = False
            End If
            browseDialog.Settings.SaveSettings()

        End If

    End Sub

    ''' <summary>
    ''' An empty errorMessage takes the exception's message. Text without "endpoint" is then
    ''' replaced by the inner exception's message when there is one. Example: callName "brands", an
    ''' empty message and an inner message "timed out" show "Cloud Error: Cannot get brands. timed
    ''' out".
    ''' </summary>
    Public Sub SetConnectionError(callName As String, errorMessage As String, ex As Exception)

        If String.IsNullOrEmpty(errorMessage) Then

            errorMessage = If(ex Is Nothing, String.Empty, ex.Message)
        End If
        If errorMessage.Contains("endpoint") Then

        Else
            If Not IsNothing(ex) AndAlso Not IsNothing(ex.InnerException) Then
                errorMessage = ex.InnerException.Message
            End If
        End If

        browseDialog.ShowError($"Cloud Error: Cannot get {callName}. {errorMessage}", ex, "")


    End Sub

    ''' <summary>
    ''' Any exception from the ping, such as an unresolvable host, counts as no connection.
    ''' </summary>
    Public Function HasConnection() As Boolean

        Try
            Return My.Computer.Network.Ping(My.MySettings.Default.ConnectionCheckHost)
        Catch ex As Exception
            Return False
        End Try

    End Function


End Class
