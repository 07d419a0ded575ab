' Edits a label graphic object in place. A click, Enter or Space, a double click or a forced start
' opens the surface's text editor over the label's text rectangle, scaled by the zoom. Changes
' come back through Command: "text" writes the edited string and notifies field-value listeners.
' The other recognised commands change alignment, font, border or colours, then close the text
' editor, raise a Changed notification and repaint. The isEditing flag tracks whether the inline
' editor is open, and KeyPress acts only while it is closed.
Option Strict On
Option Explicit On
Imports CYRINO.Controls
Imports CYRINO.Imaging
Imports CYRINO.GraphicObjects
Imports System.Drawing
Namespace GraphicObjects.Editors
Public Class LabelGraphicEditor : Inherits BaseEditor
    ''' <summary>
    ''' Holds the label's text as it was when the editor last opened.
    ''' </summary>
    Protected m_TempText As String = ""
    Protected m_LabelObject As BaseLabel
    Protected m_MultiLine As Boolean = False
    ''' <summary>
    ''' Starts False. MouseUp and MouseClick set it True, and MouseClick opens the editor only if it
    ''' was already True, so a click with no earlier MouseUp or click does not open it.
    ''' </summary>
    Protected m_ClickBounce As Boolean
	Sub New(Obj As GraphicObject, DS As CYRINO.DesignSurface.DesignSurface)
		MyBase.New(Obj, DS)
		ToolTip = "Click text or press ENTER to edit."
		' DirectCast throws if the object is not a BaseLabel; the label is kept in m_Label, which
		' Label and SetTextEditor use.
		m_Label = DirectCast(GraphicObject, BaseLabel)
		m_Name = "text"
	End Sub

    Public Property Label() As BaseLabel
        Get
            Return m_Label
        End Get
        Set(ByVal Value As BaseLabel)
            m_Label = Value
        End Set
    End Property

	Property MultiLine() As Boolean
		Get
			Return m_MultiLine
		End Get
		Set(ByVal Value As Boolean)
			m_MultiLine = Value
		End Set
	End Property

	''' <summary>
	''' Commands are matched in lower case, so "SetBold" and "setbold" are the same; the base call's
	''' result is ignored, and the method returns True only for recognised commands.
	''' </summary>
	Public Overrides Function Command(ByVal strCMD As String, ByVal bState As Boolean, Optional ByVal IData As Object = Nothing) As Boolean
		Call MyBase.Command(strCMD, bState)
		If IsNothing(Label) Then Return False
		Dim bReturn As Boolean = True
		Select Case strCMD.ToLower
			Case "text"
				' CStr(Nothing) gives "", so missing data clears the text. Unchanged text skips
				' the notifications but still ends editing, and this case returns before the
				' shared save, event and repaint below.
				If Label.Text <> CStr(IData) Then
					Label.Text = CStr(IData)
					Label.InvalidateObject()
					DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Changed, GraphicObject, "", False))
					Me.DesignSurface.FieldValueChanged(Label.FieldName, Label.FieldValue)
				End If
				isEditing = False
				Return True
			Case "aligncenter" : Label.TextAlign = Enums.TextAlignments.Center
			Case "alignright" : Label.TextAlign = Enums.TextAlignments.Right
			Case "alignleft" : Label.TextAlign = Enums.TextAlignments.Left
			Case "valigntop" : Label.TextVerticalAlign = Enums.VerticalAlignments.Near
			Case "valignmiddle" : Label.TextVerticalAlign = Enums.VerticalAlignments.Center
			Case "valignbottom" : Label.TextVerticalAlign = Enums.VerticalAlignments.Far

			Case "setfontname"
				Dim oldFnt As Font = Label.TextFont
				Label.TextFont = BuildFont(CStr(IData), oldFnt.Size, oldFnt.Bold, oldFnt.Underline, oldFnt.Italic, oldFnt.Strikeout)
			Case "setfontsize"
				Dim oldFnt As Font = Label.TextFont
				' CInt rounds to a whole size, using banker's rounding, so 10.5 becomes 10.
				Label.TextFont = BuildFont(oldFnt.Name, CInt(IData), oldFnt.Bold, oldFnt.Underline, oldFnt.Italic, oldFnt.Strikeout)
			' The new flag is Not bState, so bState True clears that style and False sets it; the
			' other flags, including strikeout, are copied from the current font.
			Case "setbold", "setunderline", "setitalic"
				Dim oldFnt As Font = Label.TextFont
				Dim bBold As Boolean = oldFnt.Bold, bUnderline As Boolean = oldFnt.Underline, bItalic As Boolean = oldFnt.Italic
				Select Case strCMD.ToLower
					Case "setbold" : Label.TextFont = BuildFont(oldFnt, Not bState, bUnderline, bItalic, oldFnt.Strikeout)
					Case "setunderline" : Label.TextFont = BuildFont(oldFnt, bBold, Not bState, bItalic, oldFnt.Strikeout)
					Case "setitalic" : Label.TextFont = BuildFont(oldFnt, bBold, bUnderline, Not bState, oldFnt.Strikeout)
				End Select
			Case "lineweight"
				' Non-numeric data changes nothing, but the command still counts as handled, so
				' the save, event and repaint below still run.
				If Not IsNumeric(IData) Then Exit Select
				Label.BorderStyle = CType(CInt(IData), Enums.BorderStyles)

			Case "textcolor"
                ' Data that is not a Color is swallowed, leaving the colour unchanged while still
                ' counting as handled.
                Try : Label.TextColor = DirectCast(IData, Color) : Catch Ex As Exception : End Try
			Case "bordercolor"
                Try
                    Label.BorderColor = DirectCast(IData, Color)
                    ' Giving a borderless label a border colour also makes the border visible with
                    ' the Thin style.
                    If Label.BorderStyle = Enums.BorderStyles.None Then Label.BorderStyle = Enums.BorderStyles.Thin
                Catch Ex As Exception
                End Try
			' There is no Try here, so data that is not a Color raises InvalidCastException to the
			' caller; the fill style is forced to Fill.
			Case "fillcolor"
                Label.FillColor = DirectCast(IData, Color)
                Label.FillStyle = Enums.FillStyles.Fill

			Case Else
				bReturn = False
		End Select
		' Reached by every recognised command except "text".
		If bReturn Then
			Call SaveTextEditor()
			DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Changed, GraphicObject, "", False))
			DesignSurface.Invalidate()
		End If
		Return bReturn
	End Function

	Public Overrides Sub CancelEdit()
		Me.DesignSurface.UpdateStatus("Text editor complete")
		MyBase.CancelEdit()
    End Sub
    ''' <summary>
    ''' Closes the surface's inline editor, passing False, and marks editing as ended.
    ''' </summary>
    Private Sub SaveTextEditor()
        Call m_Label.DesignSurface.Surface.CancelTextEditor(False)
        isEditing = False
    End Sub
    Protected m_Label As BaseLabel
    Public Overrides Function Show() As DialogResult
    End Function
    ''' <summary>
    ''' Set by SetTextEditor; cleared by the "text" command and by SaveTextEditor.
    ''' </summary>
    Protected isEditing As Boolean = False
    ''' <summary>
    ''' Enter or Space opens the editor and still returns False. The arrow keys return True, and
    ''' every other key, or any key while editing, returns False.
    ''' </summary>
    Public Overrides Function KeyPress(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If Not isEditing Then
            If keyData = Keys.Enter Or keyData = Keys.Space Then SetTextEditor()
            If keyData = Keys.Right Or keyData = Keys.Left Or keyData = Keys.Up Or keyData = Keys.Down Then Return True
        End If
    End Function
    Protected m_mouseLocation As Point
    ''' <summary>
    ''' Records the point and raises Updating with the tooltip as its message; returns False.
    ''' </summary>
    Public Overrides Function MouseDown(e As System.Windows.Forms.MouseEventArgs, dragPoint As System.Drawing.Point) As Boolean
        Me.m_mouseLocation = dragPoint
        Me.DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Updating, GraphicObject, ToolTip, False))
    End Function
    Public Overrides Function MouseUp(e As System.Windows.Forms.MouseEventArgs, dragPoint As System.Drawing.Point) As Enums.EditorStates
        m_ClickBounce = True
        Return Enums.EditorStates.Finished
    End Function
    Public Overrides Function MouseClick(ByVal e As MouseEventArgs, dragPoint As Point) As Boolean
        m_mouseLocation = dragPoint
        If m_ClickBounce Then Call SetTextEditor()
        m_ClickBounce = True

	End Function
    Public Overrides Sub DoubleClick()
        Call SetTextEditor()
	End Sub
	Public Overrides Sub ForceEditStart()
		Me.DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Updating, GraphicObject, ToolTip, False))
		SetTextEditor()
	End Sub
	''' <summary>
	''' Each part of textRect is multiplied by the zoom and rounded: (10, 20, 100, 30) at zoom 1.5
	''' becomes (15, 30, 150, 45). The font size scales the same way, so 10 pt becomes 15 pt.
	''' </summary>
	Private Sub SetTextEditor()
		isEditing = True
		Dim r As System.Drawing.Rectangle = m_Label.textRect
		Dim rF As New Rectangle
		rF.Width = CInt(r.Width * DesignSurface.Zoom)
		rF.Height = CInt(r.Height * DesignSurface.Zoom)
		rF.X = CInt(r.X * DesignSurface.Zoom)
		rF.Y = CInt(r.Y * DesignSurface.Zoom)
		Call Me.DesignSurface.UpdateStatus(rF.ToString())
		With m_Label
			Dim f As Font = .TextFont
			Dim fs As Single = f.Size * DesignSurface.Zoom
			' A zero or negative zoom would give a size the Font constructor rejects, so 4 is used
			' instead.
			If fs <= 0 Then fs = 4.0F
			Dim ft As Font = New Font(f.FontFamily, fs, f.Style)
			' Horizontal text gets the inline SimpleText editor with 200, 200; any other
			' orientation gets the Dialog editor with 350, 100.
			If .TextOrientation = Enums.Orientations.Horizontal Then
				m_Label.DesignSurface.Surface.SetTextEditor(m_Label, .Text, ft, rF, .TextAlign, .TextVerticalAlign, .TextOrientation, SurfaceHelper.EditorTypes.SimpleText, "", 200, 200, 0)
			Else
				m_Label.DesignSurface.Surface.SetTextEditor(m_Label, .Text, ft, rF, .TextAlign, .TextVerticalAlign, .TextOrientation, SurfaceHelper.EditorTypes.Dialog, "", 350, 100, 0)
            End If
			m_TempText = .Text
		End With
	End Sub

End Class
End Namespace
