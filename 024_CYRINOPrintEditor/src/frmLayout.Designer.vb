Partial Class frmLayout
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tmrZoom = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'frmLayout
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(560, 390)
        Me.Name = "frmLayout"
        Me.Text = "Page 1"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents LoadingCircle1 As CYRINO.Controls.LoadingCircle
    Friend WithEvents tmrZoom As System.Windows.Forms.Timer
End Class
