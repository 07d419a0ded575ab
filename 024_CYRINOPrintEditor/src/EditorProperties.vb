''' <summary>
''' Shows the properties of a graphic object's editor in a property grid; OK keeps the edits.
''' </summary>
Public Class EditorProperties
    Inherits Form

    Private ReadOnly m_Editor As CYRINO.GraphicObjects.Editors.IObjectEditor

    Public Sub New(ByVal editor As CYRINO.GraphicObjects.Editors.IObjectEditor)
        m_Editor = editor
        Text = "Editor Properties"
        ClientSize = New Size(360, 420)
        StartPosition = FormStartPosition.CenterParent
        Dim grid As New PropertyGrid With {.Dock = DockStyle.Fill, .SelectedObject = editor}
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
        Controls.Add(grid)
        Controls.Add(ok)
        AcceptButton = ok
    End Sub

    Public ReadOnly Property Editor As CYRINO.GraphicObjects.Editors.IObjectEditor
        Get
            Return m_Editor
        End Get
    End Property
End Class
