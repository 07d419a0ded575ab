' Supplies default behaviour for an object editor working on one graphic object on a design
' surface, so derived editors override only the events they handle. Most input handlers report
' "not handled" by returning False or NotUsed, or by leaving an empty body that returns the type's
' default. The constructor stores the object and the surface. CancelEdit and EndEdit use them to
' clear the object's editing flag and hide the editor, and only CancelEdit repaints and raises an
' Ended notification. Shared helpers build fonts from style flags, show message boxes and run the
' image editor dialog.
Option Strict On
Option Explicit On
Imports CYRINO.Imaging
Namespace GraphicObjects.Editors
Public Class BaseEditor : Implements IObjectEditor
	Protected m_Object As GraphicObject
	Protected m_Name As String
	Protected m_Tooltip As String
    ''' <summary>
    ''' Cleared by CancelEdit and EndEdit; nothing in this class sets it True, so a derived editor
    ''' must do that when it shows itself.
    ''' </summary>
    Protected m_Visible As Boolean
    Public Overridable Sub ForceEditStart() Implements IObjectEditor.ForceEditStart
    End Sub
    ''' <summary>
    ''' Repaints through the object's own surface but raises the Ended event through the
    ''' constructor-supplied surface, so both must be set before cancelling.
    ''' </summary>
    Public Overridable Sub CancelEdit() Implements IObjectEditor.CancelEdit
        Me.GraphicObject.IsEditing = False
        m_Visible = False
        GraphicObject.DesignSurface.Invalidate()
        Call Me.DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Ended, GraphicObject, "Edit Cancelled", False))
    End Sub
    ''' <summary>
    ''' Unlike CancelEdit, this neither repaints nor raises an event.
    ''' </summary>
    Public Overridable Sub EndEdit() Implements IObjectEditor.EndEdit
        Me.GraphicObject.IsEditing = False
        m_Visible = False
    End Sub
    Protected m_DS As CYRINO.DesignSurface.DesignSurface
    ''' <summary>
    ''' False means the command was not recognised; overrides call this and then decide for
    ''' themselves.
    ''' </summary>
    Public Overridable Function Command(strCMD As String, bState As Boolean, Optional IData As Object = Nothing) As Boolean Implements IObjectEditor.Command
        Return False
    End Function
	Public ReadOnly Property EditorName() As String Implements IObjectEditor.EditorName
		Get
			Return m_Name
		End Get
    End Property
    ''' <summary>
    ''' The empty body returns DialogResult.None.
    ''' </summary>
    Public Overridable Function Show() As System.Windows.Forms.DialogResult Implements IObjectEditor.Show
    End Function
    Public Sub New(ByVal GraphicObject As GraphicObject, DS As CYRINO.DesignSurface.DesignSurface)
        m_Object = GraphicObject
        m_DS = DS
    End Sub
    Public ReadOnly Property DesignSurface() As CYRINO.DesignSurface.DesignSurface Implements IObjectEditor.DesignSurface
        Get
            Return m_DS
        End Get
    End Property
    Public ReadOnly Property GraphicObject() As GraphicObject Implements IObjectEditor.GraphicObject
        Get
            Return m_Object
        End Get
    End Property
    ''' <summary>
    ''' The empty body returns False, so no key is consumed.
    ''' </summary>
    Public Overridable Function KeyPress(keyData As System.Windows.Forms.Keys) As Boolean Implements IObjectEditor.KeyPress
    End Function
    Public Overridable Function MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As Point) As Boolean Implements IObjectEditor.MouseMove
        Return False
    End Function
    ''' <summary>
    ''' NotUsed tells the caller this editor did not act on the release.
    ''' </summary>
    Public Overridable Function MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As Point) As Enums.EditorStates Implements IObjectEditor.MouseUp
        Return Enums.EditorStates.NotUsed
    End Function
    Public Overridable Function MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As Point) As Boolean Implements IObjectEditor.MouseDown
        Return False
    End Function
    Public Overridable Function MouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean Implements IObjectEditor.MouseClick
        Return False
	End Function
	Public Overridable Sub DoubleClick() Implements IObjectEditor.DoubleClick
    End Sub
    Public Property ToolTip() As String Implements IObjectEditor.ToolTip
        Get
            Return m_Tooltip
        End Get
        Set(ByVal Value As String)
            m_Tooltip = Value
        End Set
    End Property
    Public ReadOnly Property Visible() As Boolean Implements IObjectEditor.Visible
        Get
            Return m_Visible
        End Get
    End Property
    Public Overridable Sub Draw(g As Graphics) Implements IObjectEditor.Draw
    End Sub
    ''' <summary>
    ''' With obj named "Logo" and an exception message "X", the caption is "Logo Error" and the text
    ''' ends with a blank line and "(X)"; with no obj, the defaults "Page Item Error" and "page
    ''' item" are used.
    ''' </summary>
    Protected Sub ShowErrorMsg(txt As String, obj As GraphicObject, Optional Ex As Exception = Nothing)
        Dim sE As String = ""
        If Not IsNothing(Ex) Then sE = vbCrLf & vbCrLf & "(" & Ex.Message & ")"
        Dim sN As String = "Page Item Error", sO As String = "page item"
        If Not IsNothing(obj) Then sN = obj.Name & " Error" : sO = obj.Name
        MessageBox.Show("Error occured while editing a " & sO & ". " & vbCrLf & vbCrLf & txt & sE, sN, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' obj is not used, and the caption is always "Print Editor".
    ''' </summary>
    Protected Sub ShowMsg(txt As String, obj As GraphicObject)
        MessageBox.Show(txt, "Print Editor", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub
    ''' <summary>
    ''' Flags are OR'd onto an empty style, so any style of fnt that is not requested is dropped;
    ''' only the family and size are kept. Bold and Italic set gives Bold Or Italic.
    ''' </summary>
    Public Function BuildFont(fnt As Font, Bold As Boolean, Underline As Boolean, Italic As Boolean, Strikeout As Boolean) As Font
        Dim FontStyle As FontStyle
        If Bold Then FontStyle = FontStyle Or System.Drawing.FontStyle.Bold
        If Underline Then FontStyle = FontStyle Or System.Drawing.FontStyle.Underline
        If Italic Then FontStyle = FontStyle Or System.Drawing.FontStyle.Italic
        If Strikeout Then FontStyle = FontStyle Or System.Drawing.FontStyle.Strikeout
        Return New Font(fnt.FontFamily, fnt.Size, FontStyle)

	End Function
	''' <summary>
	''' Same as the overload above, but takes the family by name and the size directly.
	''' </summary>
	Public Function BuildFont(Family As String, Size As Single, Bold As Boolean, Underline As Boolean, Italic As Boolean, Strikeout As Boolean) As Font
		Dim FontStyle As FontStyle
		If Bold Then FontStyle = FontStyle Or System.Drawing.FontStyle.Bold
		If Underline Then FontStyle = FontStyle Or System.Drawing.FontStyle.Underline
		If Italic Then FontStyle = FontStyle Or System.Drawing.FontStyle.Italic
		If Strikeout Then FontStyle = FontStyle Or System.Drawing.FontStyle.Strikeout
        Return New Font(Family, Size, FontStyle)
    End Function
    ''' <summary>
    ''' Returns the chosen image, or Nothing. On success the ByRef directory and file name are
    ''' updated from the dialog; on a refused dialog only FileName is cleared; on an exception both
    ''' keep their values.
    ''' </summary>
    Public Function OpenImageEditor(InitialImage As Image, OpenBrowseDialogFirst As Boolean, ByRef InitialBrowseDir As String, ByRef FileName As String) As Image
        Dim img As Image = Nothing
        Try
            ' The image and names are read before Using disposes the dialog.
            Using dlgImageEditor As New ImageEditorDialog
            dlgImageEditor.ShowRenderTimes = False
            dlgImageEditor.HideScaleUI = True
            If dlgImageEditor.OpenFromDialog(m_DS, InitialImage, FileName, InitialBrowseDir, OpenBrowseDialogFirst, "") Then
                img = dlgImageEditor.MyImage
                InitialBrowseDir = dlgImageEditor.LastPathBrowsed
                FileName = dlgImageEditor.MyFileName
            Else
                FileName = ""
            End If
            End Using
        Catch ex As Exception
            MessageBox.Show("Cannot open file: " & FileName & ". " & ex.Message, "Image File")
        End Try
        Return img
    End Function
End Class
End Namespace
