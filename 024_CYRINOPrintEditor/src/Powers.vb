''' <summary>
''' Window helpers of the main form.
''' </summary>
Public Class Powers
    ''' <summary>
    ''' Keeps an open modal dialog in front: while the owner is disabled by a modal dialog and is
    ''' itself the active window, the dialog is activated instead.
    ''' </summary>
    Public Shared Sub CheckModal(ByVal owner As Form)
        If owner.Enabled OrElse Form.ActiveForm IsNot owner Then Return
        For Each f As Form In Application.OpenForms
            If f IsNot owner AndAlso f.Modal AndAlso f.Visible Then
                f.Activate()
                Return
            End If
        Next
    End Sub
End Class
