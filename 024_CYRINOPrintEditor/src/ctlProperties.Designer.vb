<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlProperties
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ObjLabel = New System.Windows.Forms.TextBox
        Me.AdvPropertyGrid1 = New DevComponents.DotNetBar.AdvPropertyGrid
        CType(Me.AdvPropertyGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ObjLabel
        '
        Me.ObjLabel.Location = New System.Drawing.Point(0, 3)
        Me.ObjLabel.Name = "ObjLabel"
        Me.ObjLabel.ReadOnly = True
        Me.ObjLabel.Size = New System.Drawing.Size(47, 20)
        Me.ObjLabel.TabIndex = 68
        '
        'AdvPropertyGrid1
        '
        Me.AdvPropertyGrid1.BackColor = System.Drawing.Color.White
        Me.AdvPropertyGrid1.GridLinesColor = System.Drawing.Color.LightGray
        Me.AdvPropertyGrid1.Location = New System.Drawing.Point(0, 29)
        Me.AdvPropertyGrid1.Name = "AdvPropertyGrid1"
        Me.AdvPropertyGrid1.Size = New System.Drawing.Size(136, 320)
        Me.AdvPropertyGrid1.TabIndex = 69
        Me.AdvPropertyGrid1.Text = "AdvPropertyGrid1"
        '
        'ctlProperties
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.AdvPropertyGrid1)
        Me.Controls.Add(Me.ObjLabel)
        Me.Name = "ctlProperties"
        Me.Size = New System.Drawing.Size(288, 349)
        CType(Me.AdvPropertyGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ObjLabel As System.Windows.Forms.TextBox
    Friend WithEvents AdvPropertyGrid1 As DevComponents.DotNetBar.AdvPropertyGrid

End Class
