' Loads thumbnail images for the items of a browse ListView in the background. StartWorker copies
' each ListView item's family ID and brand into a list on the UI thread and hands that list to a
' BackgroundWorker. DoWork reads one thumbnail blob per family from the brand's local database and
' reports each item back. ProgressChanged runs on the UI thread, stores the image in the ImageList
' under the family ID, and updates the matching list and thumbnail-panel entries. The constructor
' must supply the main form before StartWorker is called, because both the cancel wait and the
' progress display use it.
Imports System.ComponentModel, System.IO, System.Threading
Imports TelsaTra.frmBrowseDialog

Public Class clsThreadFillFamilyImages

    ''' <summary>
    ''' One unit of work passed from the UI thread to the worker and back through ReportProgress;
    ''' being a structure, each report carries its own copy with the image filled in.
    ''' </summary>
    Protected Structure ImageItem
        Dim id As Integer
        Dim isVisible As Boolean ' this will be false if user has switched views as we are loading the images
        Dim BrandAcronym As String
        Dim Brand As String
        Dim listItem As ListViewItem
        Dim image As Image
    End Structure

    ''' <summary>
    ''' WithEvents binds the Handles clauses below to whichever worker is currently assigned, and
    ''' assigning a new worker detaches the old one.
    ''' </summary>
    Protected WithEvents threadWorker As BackgroundWorker
    Protected mainForm As frmBrowseDialog
    Protected intProgressValue As Integer
    Protected intProgressCnt As Integer

    Protected imgList As ImageList ' arguments
    Protected lstView As ListView ' arguments
    Protected frm As frmBrowseDialog ' arguments
    Protected sDataDirectory As String ' arguments

    ''' <summary>
    ''' Any previous load is cancelled and waited for before the list is copied, so only one worker
    ''' fills imgList at a time.
    ''' </summary>
    Public Sub StartWorker(frmBrowse As frmBrowseDialog, ListViewControl As ListView, ImageListControl As ImageList, DataDirectory As String)
        frm = frmBrowse
        imgList = ImageListControl
        lstView = ListViewControl
        sDataDirectory = DataDirectory
        intProgressCnt = 0

        ' Take all image items and launch asynch process
        Dim arg As New List(Of ImageItem)
        ' Must run before ProgressShow below: while waiting, the old worker's RunWorkerCompleted
        ' can hide the progress display, and the next call shows it again.
        CancelWorker()
        mainForm.ProgressShow(True, "Loading Family Images...")
        intProgressValue = 0
        ' ListView items are read here on the UI thread, and the worker only receives the list. An
        ' item whose Tag is neither type keeps id 0 and a Nothing brand.
        For Each item As ListViewItem In lstView.Items
            Dim inf As New ImageItem
            If TypeOf (item.Tag) Is LocalFamilyItem Then
                Dim fam As LocalFamilyItem = item.Tag
                inf.id = fam.ID
                inf.BrandAcronym = fam.BrandAcronym
                inf.Brand = fam.Brand
            ElseIf TypeOf (item.Tag) Is PhotometricItem Then
                Dim pm As PhotometricItem = item.Tag
                inf.id = pm.FamilyID
                inf.BrandAcronym = pm.BrandAcronym
                inf.Brand = pm.Manufac
            End If
            inf.listItem = item
            inf.isVisible = True
            arg.Add(inf)
        Next

        threadWorker = New BackgroundWorker()
        threadWorker.WorkerReportsProgress = True
        threadWorker.WorkerSupportsCancellation = True
        threadWorker.RunWorkerAsync(arg)
    End Sub

    ''' <summary>
    ''' Polls up to 101 times at 100 ms, so it blocks the UI for about ten seconds at most. DoEvents
    ''' lets the worker's queued progress and completion events run in the meantime. If the worker
    ''' is still busy after the last pass, the method returns anyway.
    ''' </summary>
    Public Sub CancelWorker()
        If Not IsNothing(threadWorker) Then
            If threadWorker.IsBusy Then
            End If
            For i As Integer = 0 To 100
                If Not threadWorker.IsBusy Then
                    Exit For
                End If
                threadWorker.CancelAsync()
                Thread.Sleep(100)
                mainForm.ProgressShow(True, "Waiting to cancel " & i & "...")
                Application.DoEvents()
            Next
        End If
    End Sub

    Private Sub threadWorker_DoWork(sender As Object, e As DoWorkEventArgs) Handles threadWorker.DoWork
        ' The thread will start at this routine.
        Try
            Dim DB As New CYRINO.ProductSelection.ProductDataBase(sDataDirectory)
            Dim cnLocal As System.Data.SqlServerCe.SqlCeConnection = Nothing
            Dim arg As List(Of ImageItem) = e.Argument
            Dim cnt As Integer = 0
            ' Starts with a value no brand is expected to match, so the first item opens a
            ' connection. A connection is kept while consecutive items share a brand; for example,
            ' items of brands A, A, B open two connections.
            Dim sLastBrand As String = "-"
            For Each inf As ImageItem In arg
                If threadWorker.CancellationPending() Then
                    Exit For
                End If
                If sLastBrand <> inf.Brand Then
                    Try
                        ' On the first switch cnLocal is still Nothing, and the empty Catch
                        ' absorbs the resulting exception.
                        cnLocal.Close()
                    Catch ex As Exception

                    End Try
                    cnLocal = DB.GetDBConnection(inf.Brand)
                End If
                If cnLocal IsNot Nothing Then
                    ' inf.id is an Integer, so only a number is concatenated into the SQL.
                    Dim sqlQuery As String = "SELECT Files.FileBlob FROM Files INNER JOIN Structure ON Structure.ThumbnailID = Files.FileID WHERE Structure.FamilyID = " & inf.id
                    Dim sqlComm As New System.Data.SqlServerCe.SqlCeCommand(sqlQuery, cnLocal)
                    Dim readerBLOB As System.Data.SqlServerCe.SqlCeDataReader = sqlComm.ExecuteReader()
                    Try
                        ' If no row matches, Read returns False and reading FileBlob throws. The
                        ' Catch leaves inf.image as Nothing, and the item is still reported.
                        readerBLOB.Read()
                        Dim bytes As Byte() = readerBLOB.Item("FileBlob")
                        Dim stream As New MemoryStream(bytes, 0, bytes.Length)
                        stream.Write(bytes, 0, bytes.Length)
                        ' Rewinds the stream so Image.FromStream decodes from the first byte.
                        stream.Position = 0
                        Dim img As Image = Image.FromStream(stream, True)
                        If img IsNot Nothing Then
                            inf.image = img
                        End If
                    Catch ex As Exception
                    End Try
                    readerBLOB.Close()
                    ' sLastBrand only advances when cnLocal is not Nothing, so a brand without a
                    ' connection is tried again for each of its items.
                    sLastBrand = inf.Brand
                End If
                cnt += 1
                ' The percentage is computed in floating point and converted to Integer: item 1 of
                ' 3 gives 33.33, which is reported as 33. inf goes out as UserState and carries
                ' the loaded image to the UI thread.
                threadWorker.ReportProgress(cnt / arg.Count * 100, inf)
            Next
            Try
                cnLocal.Close()
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' catch database not yet created
        End Try
    End Sub

    Private Sub threadWorker_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles threadWorker.ProgressChanged
        ' Update the UI. This routine is called using reportprogress and is running on the MAIN thread
        Dim inf As ImageItem = e.UserState
        Try
            ' The entry is keyed by the family ID as text, so the ImageList entry and the
            ' ListViewItem's ImageKey line up; for example, ID 42 uses the key "42".
            imgList.Images.Add(CStr(inf.id), inf.image)
            If inf.isVisible Then
                inf.listItem.ImageKey = CStr(inf.id)
            End If
        Catch ex As Exception
            Try ' can happen when families get resaved, leaving the images list with both copies. One will be blank
                ' The fallback puts a placeholder bitmap under the same key when adding the loaded
                ' image fails.
                imgList.Images.Add(CStr(inf.id), My.Resources.Blank_Error_48)
                If inf.isVisible Then
                    inf.listItem.ImageKey = CStr(inf.id)
                End If
            Catch
                ' eat it
            End Try
        End Try
        ' Now check if there is a browse panel of which we need to update the image
        For Each gItem As DevComponents.DotNetBar.ButtonItem In frm.itPnlThumbnails.Items
            ' Each thumbnail-panel button's Tag is converted to an Integer and compared with the
            ' family ID, and every matching button gets the same image.
            Dim ID As Integer = gItem.Tag
            If ID = inf.id Then
                gItem.Image = inf.image
            End If
        Next
        intProgressCnt += 1
    End Sub

    Private Sub threadWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles threadWorker.RunWorkerCompleted
        ' This is called when routine is completed, one way of handling or not needed.
        mainForm.ProgressShow(False, "")
    End Sub

    ''' <summary>
    ''' The form given here is used for the progress display; frm, set by StartWorker, is the form
    ''' whose thumbnail panel is updated.
    ''' </summary>
    Sub New(myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub
End Class
