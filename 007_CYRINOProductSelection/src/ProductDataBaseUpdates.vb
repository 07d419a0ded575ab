''' <summary>
''' Drives product-data updates for a shared ProductDataBase: IsUpdateScheduled decides from the
''' last-check date and interval in Settings.NET.ini, read through clsINIFile, whether a check is
''' due, and ShowDialog opens frmProductDownloads with a mode, brand and the same database object.
''' Unreadable settings are reset to defaults and count as due, so a check stays due until a
''' last-check date is written.
''' </summary>
Public Class ProductDataBaseUpdates
    Public cDataBase As ProductDataBase
    Public Sub New(ByVal cDB As ProductDataBase)
        cDataBase = cDB
    End Sub
    ''' <summary>
    ''' Writes an empty last-check date and a 7-day interval; converting the empty date to Date
    ''' fails, so IsUpdateScheduled keeps reporting due.
    ''' </summary>
    Private Sub DefaultRegistry()
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile)
        Dim iniSection As String = "productselection"
        Try
            iniFile.WriteString(iniSection, "ChkProductUpdatesLast", "")
            iniFile.WriteString(iniSection, "ChkProductUpdatesIncrement", "7")
        Catch ex As Exception
        End Try
    End Sub
    Private Sub SetNextCheckDate(ByVal dt As Date)
        Try
            Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile)
            Dim iniSection As String = "productselection"
            ' Stored as a culture-dependent short date, which IsUpdateScheduled converts back
            ' under the current culture.
            iniFile.WriteString(iniSection, "ChkProductUpdatesLast", dt.ToShortDateString)
        Catch ex As Exception
            MsgBox("Cannot update ini file. SRC: CYRINO.ProductUpdates")
        End Try
    End Sub
    Public Function IsUpdateScheduled() As Boolean
        Dim isDue As Boolean = True
        Dim iniFile As New clsINIFile(ProductDataBase.AppDataINIFile)
        Dim iniSection As String = "productselection"

        Try
            Dim lastChk As Date = iniFile.GetString(iniSection, "ChkProductUpdatesLast", "")
            Dim incr As Integer = iniFile.GetString(iniSection, "ChkProductUpdatesIncrement", "7")
            ' Due again from incr - 1 days after the last check: with 7, a check made on day 0 is
            ' due from midnight of day 6.
            Dim nextChkDate As Date = lastChk.AddDays(incr - 1)
            If nextChkDate > Now Then
                isDue = False
            End If
            iniFile = Nothing
        Catch ex As Exception
            DefaultRegistry()
            isDue = True
        End Try
        Return isDue
    End Function
    ''' <summary>
    ''' Without WaitForComplete, the form is shown modeless, the ByRef values are not updated, and
    ''' False is returned. Called with the brand alone, it waits for a Manual dialog with no
    ''' reminder choice (ReminderInDays -1 hides it).
    ''' </summary>
    Public Function ShowDialog(ByVal brandAcronym As String, Optional ByVal StartDownloads As Boolean = False, Optional ByVal Silent As Boolean = False, Optional ByVal WaitForComplete As Boolean = True, Optional ByRef ReminderInDays As Integer = -1, Optional ByRef Title As String = "", Optional ByRef UseCloudData As Boolean = False) As Boolean
        Dim frm As New frmProductDownloads
        If StartDownloads Then
            frm.UpdateMode = frmProductDownloads.UpdateModes.Auto
        ElseIf Silent Then
            frm.UpdateMode = frmProductDownloads.UpdateModes.Silent
        Else
            frm.UpdateMode = frmProductDownloads.UpdateModes.Manual
        End If
        ' Silent wins over StartDownloads, so Auto is used only when StartDownloads is True and
        ' Silent is False.
        If Silent Then
            frm.UpdateMode = frmProductDownloads.UpdateModes.Silent
        End If
        frm.ReminderInDays = ReminderInDays
        frm.SelectedBrand = brandAcronym
        frm.UseCloudData = UseCloudData
        frm.cDataBase = Me.cDataBase
        If Not Title = "" Then
            frm.Title = Title
        End If
        If WaitForComplete Then
            Dim res = frm.ShowDialog
            ReminderInDays = frm.ReminderInDays
            UseCloudData = frm.UseCloudData
            frm.Dispose()
            Return res = Windows.Forms.DialogResult.OK
        Else
            frm.Show()
        End If
    End Function
    Public Function CheckAndShowUpdates() As Boolean

    End Function
End Class
