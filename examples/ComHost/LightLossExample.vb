' `ComHost.exe llf [lampType detail]`: creates WellaRa.LLFformCOM (009_WellaRa) by its ProgId, as a COM host does, and calls
' ShowForm, which shows the light loss factor dialog and returns the factor chosen (0 when cancelled); the factor is printed.
' With a lamp type and detail given, the user's part is played: those rows are picked once the dialog is up and OK is pressed.
Module LightLossExample

    Public Sub Run(args As String())
        Dim llf As Object = CreateObject("WellaRa.LLFformCOM")
        If args.Length > 2 Then
            Dim timer As New Windows.Forms.Timer With {.Interval = 200}
            AddHandler timer.Tick,
                Sub()
                    If Windows.Forms.Application.OpenForms.Count = 0 Then Return
                    timer.Stop()
                    Dim dialog As Windows.Forms.Form = Windows.Forms.Application.OpenForms(0)
                    Pick(dialog, "listLamps", args(1))
                    Pick(dialog, "listLampDetail", args(2))
                    CType(dialog.Controls.Find("btnOK", True)(0), Windows.Forms.Button).PerformClick()
                End Sub
            timer.Start()
        End If
        Dim factor As Double = llf.ShowForm(IntPtr.Zero)
        Console.WriteLine("light loss factor: " & factor.ToString(Globalization.CultureInfo.InvariantCulture))
    End Sub

    Private Sub Pick(dialog As Windows.Forms.Form, list As String, text As String)
        For Each item As Windows.Forms.ListViewItem In CType(dialog.Controls.Find(list, True)(0), Windows.Forms.ListView).Items
            If item.Text.Trim() = text Then item.Selected = True
        Next
    End Sub

End Module
