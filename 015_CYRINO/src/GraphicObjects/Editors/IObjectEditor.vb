' Defines the contract a design surface uses to drive an interactive editor tied to one graphic
' object: drawing it, passing keyboard and mouse input to it, and starting, cancelling or ending
' an edit. Each input handler gets the mouse event plus a drag point; all but MouseUp return a
' Boolean, and MouseUp returns an editor state value instead.
Namespace GraphicObjects.Editors
Public Interface IObjectEditor
    ReadOnly Property GraphicObject As GraphicObject
    ReadOnly Property DesignSurface As CYRINO.DesignSurface.DesignSurface
    Property ToolTip As String
    ReadOnly Property EditorName As String
    ReadOnly Property Visible As Boolean

    Sub Draw(ByVal g As System.Drawing.Graphics)
    Function Show() As System.Windows.Forms.DialogResult

    Sub ForceEditStart()
    Sub CancelEdit()
    Sub EndEdit()

    Function KeyPress(ByVal keyData As System.Windows.Forms.Keys) As Boolean
    Function MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
    Function MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As Point) As Boolean
    Function MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Enums.EditorStates

    Function MouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
    Sub DoubleClick()
    ''' <summary>
    ''' Command takes a command string with an on/off state and optional extra data.
    ''' </summary>
    Function Command(ByVal CommandString As String, ByVal State As Boolean, Optional ByVal Data As Object = Nothing) As Boolean

End Interface
End Namespace
