Imports System.Windows.Forms
Imports CYRINO.ErrorHandler

' The dialog is modal: timers that tick inside its message loop press its buttons, as a user would.
Public Class ErrorReportTests

    ''' <summary>
    ''' A one-shot timer: it stops itself before running the action, so the action runs once, 200 ms
    ''' after start, inside whatever message loop is running then.
    ''' </summary>
    Private Shared Sub Later(act As Action)
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               act()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Finds the single control whose text matches once &amp; mnemonic markers are removed, and
    ''' clicks it; Single throws if there is none or more than one.
    ''' </summary>
    Private Shared Sub Press(f As Form, text As String)
        DirectCast(f.Controls.Cast(Of Control)().Single(Function(c) c.Text.Replace("&", "") = text), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub ShowsReportOfThrownExceptionAndContinueReturnsOK()
        Dim ex As Exception = Nothing
        ' The exception is thrown and caught so that its Source and stack are filled in, which the
        ' report's Source line relies on.
        Try
            Throw New InvalidOperationException("Disk is full", New IOException("No space left"))
        Catch e As Exception
            ex = e
        End Try
        ' As 024's ErrorHandle does it.
        Using f As New ErrorReport(ex)
            f.FriendlyMessage = "Saving failed."
            f.ErrorSource = "clsFileSave"
            f.ErrorImage = ErrorReport.MessageImage.Mechanical
            ' The report text is built here, before the dialog is shown.
            f.CreateErrorReport()
            Dim shown As String = Nothing
            Later(Sub()
                      shown = f.Controls("txtDetails").Text
                      Press(f, "Continue")
                  End Sub)
            ' ShowDialog blocks until the timer's action presses Continue, which gives OK.
            Assert.Equal(DialogResult.OK, f.ShowDialog())
            Assert.Contains("Saving failed.", shown)
            Assert.Contains("Disk is full", shown)
            ' The source line joins the exception's Source with the method that threw it, which is
            ' this test itself.
            Assert.Contains("Source: " & ex.Source & "." & NameOf(ShowsReportOfThrownExceptionAndContinueReturnsOK), shown)
            Assert.Contains(" Inner Exception: No space left", shown)
            Assert.Contains("Location: clsFileSave", shown)
        End Using
    End Sub

    <Theory>
    <InlineData("Yes", DialogResult.Abort)>
    <InlineData("No", DialogResult.OK)>
    Public Sub CloseAsksAndReturnsAbortOnYes(answer As String, expected As DialogResult)
        Using f As New ErrorReport(New Exception("Disk is full"))
            Dim shown As String = Nothing
            Later(Sub()
                      shown = f.Controls("txtDetails").Text ' built on Shown: no CreateErrorReport call first, as 022 and 003 do
                      ' Close opens a modal Close Application box, so the answer is scheduled
                      ' before Close is pressed and then runs inside that box's message loop.
                      Later(Sub() Press(Application.OpenForms.Cast(Of Form)().Single(Function(o) o.Text = "Close Application"), answer))
                      Press(f, "Close")
                  End Sub)
            ' As the data rows set out, Yes ends the dialog with Abort and No with OK.
            Assert.Equal(expected, f.ShowDialog())
            Assert.Contains("Disk is full", shown)
        End Using
    End Sub
End Class
