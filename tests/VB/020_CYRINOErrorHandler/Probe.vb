Imports System.Windows.Forms
Imports CYRINO.ErrorHandler
Public Class Probe
    <Fact> Public Sub P()
        Using f As New ErrorReport(New Exception("x"))
            Dim log As New List(Of String)
            Dim t As New Timer With {.Interval = 300}
            Dim n = 0
            AddHandler t.Tick, Sub()
                                   n += 1
                                   For Each o As Form In Application.OpenForms
                                       log.Add(n & " form " & o.GetType().FullName & " '" & o.Text & "'")
                                       For Each c As Control In o.Controls
                                           log.Add("   " & c.GetType().Name & " " & c.Name & " '" & c.Text & "'")
                                       Next
                                   Next
                                   If n = 1 Then
                                       log.Add("details: " & f.Controls("txtDetails").Text.Length)
                                       CType(f.Controls("btnClose"), Button).PerformClick()
                                   End If
                                   If n > 6 Then t.Stop() : Throw New Exception(String.Join(vbLf, log))
                               End Sub
            t.Start()
            Dim r = f.ShowDialog()
            t.Stop()
            Throw New Exception(r.ToString & vbLf & String.Join(vbLf, log))
        End Using
    End Sub
End Class
