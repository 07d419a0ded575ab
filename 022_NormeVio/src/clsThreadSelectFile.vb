' Runs a background worker for one photometric item and shows its string result in the main form's
' web browser, or a fixed message when the result is empty. StartWorker requests cancellation of
' any running worker and starts a new one without waiting for the old one to finish.
Imports System.ComponentModel, System.IO
Imports TelsaTra.frmBrowseDialog

Public Class clsThreadSelectFile

#Region " Barebones backgroundworker thread stuff "

    Protected WithEvents threadWorker As BackgroundWorker
    Protected mainForm As frmBrowseDialog
    Protected intProgressValue As Integer
#End Region

    Public Sub StartWorker(arg As PhotometricItem)
        ' Can cancel the worker thread like this: threadWorker.CancelAsync()
        intProgressValue = 0

        If Not IsNothing(threadWorker) AndAlso threadWorker.IsBusy Then
            threadWorker.CancelAsync()
            Application.DoEvents()
        End If
        ' Replacing the WithEvents field moves the Handles binding to the new worker, so a
        ' cancelled worker no longer updates the browser.
        threadWorker = New BackgroundWorker()
        threadWorker.WorkerReportsProgress = True
        threadWorker.WorkerSupportsCancellation = True
        threadWorker.RunWorkerAsync(arg)
    End Sub

    Private Sub threadWorker_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles threadWorker.RunWorkerCompleted
        With mainForm
            If Not String.IsNullOrEmpty(e.Result) Then
                .WebBrowser1.DocumentText = e.Result
            Else
                .WebBrowser1.DocumentText = "Cannot open file data from web service."
            End If
        End With
    End Sub

    ''' <summary>
    ''' Classic technique to create a constructor to supply arguments to the class.
    ''' </summary>
    ''' <param name="myMainForm"></param>
    Sub New(myMainForm As frmBrowseDialog)
        mainForm = myMainForm
    End Sub
End Class
