' Edits a title block graphic. Command handles italic, text, fill and border colour, and page
' border width. Text colour is applied to the title block and to each BaseLabel directly inside
' every PanelObject of its object collection. Several commands are accepted without changing
' anything, and they still count as handled. The mouse handlers hit-test the title block's
' children. A text box's key and focus events end or cancel the edit.
Imports System.Drawing
Imports System.Windows.Forms
Imports CYRINO.DesignSurface
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Editors
Imports CYRINO.GraphicObjects.Enums

Namespace GraphicObjects.Editors

  Public Class TitleBlockEditor
    Inherits BaseEditor

    Protected m_LabelObject As BaseLabel
    ''' <summary>
    ''' WithEvents wires the KeyUp and LostFocus handlers at the end of the class.
    ''' </summary>
    Protected WithEvents txtBox As New TextBox  'The textbox that is visible to the user
    Protected m_MultiLine As Boolean = False
    Protected m_ClickBounce As Boolean
    Protected m_TitleBlock As TitleBlockGraphic

    Sub New(Obj As GraphicObject, DS As Global.CYRINO.DesignSurface.DesignSurface)
      MyBase.New(Obj, DS)  'Passes back the original object to create the base editor
      ToolTip = "Press SHIFT+ENTER to complete or click on outter area."
      ' The cast throws if the object is not a TitleBlockGraphic.
      m_TitleBlock = CType(GraphicObject, TitleBlockGraphic)
      m_Name = "titleblock"
    End Sub

    Public Property TitleBlock() As TitleBlockGraphic
      Get
        Return m_TitleBlock
      End Get

      Set(ByVal Value As TitleBlockGraphic)
        m_TitleBlock = Value
      End Set
    End Property

    Public Property MultiLine() As Boolean
      Get
        Return m_MultiLine
      End Get
      Set(ByVal Value As Boolean)
        m_MultiLine = Value
        ' True shows both scroll bars, and False shows none.
        txtBox.ScrollBars = CInt(IIf(m_MultiLine, ScrollBars.Both, ScrollBars.None))
      End Set
    End Property

    Public Property NumericOnly() As Boolean
      Get
      End Get

      Set(ByVal Value As Boolean)
      End Set
    End Property

    ''' <summary>
    ''' Matching uses the lowercased command, so names are case-insensitive.
    ''' </summary>
    Public Overrides Function Command(strCMD As String, bState As Boolean, Optional IData As Object = Nothing) As Boolean
      MyBase.Command(strCMD, bState, Nothing)

      Dim bHandled As Boolean = True

      'Override this method to trap and assign the property associated with the command
      Select Case strCMD.ToLower
        Case "text"
          'NOTE: The caption is not converted to upper() or lower()
        Case "aligncenter"
        Case "alignright"
        Case "alignleft"
        Case "setfontname"
          RefreshEditor()
        Case "setfontsize"
          RefreshEditor()
        Case "setbold"
          RefreshEditor()
        Case "setunderline"
          RefreshEditor()
        Case "setitalic"
          If Not IsNothing(TitleBlock) Then
            With TitleBlock.TextFont
              ' Keeps bold, underline and strikeout from the current font and sets italic to the
              ' opposite of bState.
              TitleBlock.TextFont = BuildFont(TitleBlock.TextFont, .Bold, .Underline, Not bState, .Strikeout)
            End With
          End If
          RefreshEditor()
        Case "textcolor"
          If Not IsNothing(TitleBlock) Then
            ' Any exception, such as IData not being a Color, is caught and ignored, and any
            ' colour already assigned stays. A Nothing IData gives the default Color value.
            Try
              With TitleBlock
                .TextColor = If(IData Is Nothing, Nothing, CType(IData, Color))
                ' Goes one level deep: only labels held directly by a PanelObject are recoloured.
                For Each obj As GraphicObject In TitleBlock.ObjectCollection
                  If TypeOf obj Is PanelObject Then
                    For Each l As GraphicObject In CType(obj, PanelObject).ObjectCollection
                      If TypeOf l Is BaseLabel Then
                        CType(l, BaseLabel).TextColor = If(IData Is Nothing, Nothing, CType(IData, Color))
                      End If
                    Next
                  End If
                Next
              End With
            Catch ex As Exception

            End Try
          End If
        Case "fillcolor"
          ' Without a title block the command changes nothing but is still reported as handled.
          If IsNothing(m_TitleBlock) Then Exit Select
          Try
            With TitleBlock
              .FillColor = If(IData Is Nothing, Nothing, CType(IData, Color))
              RefreshEditor()
            End With
          Catch ex As Exception

          End Try
        Case "bordercolor"
          Try
            With TitleBlock
              .BorderColor = If(IData Is Nothing, Nothing, CType(IData, Color))
              RefreshEditor()
            End With
          Catch ex As Exception

          End Try
        Case "lineweight"
          ' Non-numeric data is ignored, and the command is still reported as handled.
          If Not IsNumeric(IData) Then Exit Select
          TitleBlock.PageBorderWidth = CInt(IData)
        Case Else
          bHandled = False
      End Select

      ' Every handled command, even one that changed nothing, invalidates the title block, raises
      ' EndChanges and repaints.
      If bHandled Then
        If Not IsNothing(TitleBlock) Then TitleBlock.Invalidate()
        RefreshEditor()
        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.EndChanges, GraphicObject, "", False))
        DesignSurface.Invalidate()
      End If
      Return bHandled
    End Function

    Private Sub RefreshEditor()
      SaveTextEditor()
    End Sub

    Public Overrides Sub CancelEdit()
      MyBase.CancelEdit()
    End Sub

    Public Overrides Sub EndEdit()
      MyBase.EndEdit()
    End Sub

    Private Sub SaveTextEditor()
    End Sub

    Public Overrides Function Show() As System.Windows.Forms.DialogResult

    End Function

    ''' <summary>
    ''' Arrow keys report True; every other key reports False.
    ''' </summary>
    Public Overrides Function KeyPress(keyData As System.Windows.Forms.Keys) As Boolean
      If keyData = Keys.Right Or keyData = Keys.Left Or keyData = Keys.Up Or keyData = Keys.Down Then
        Return True
      End If
      Return False
    End Function

    Public Overrides Function MouseMove(e As System.Windows.Forms.MouseEventArgs, dragPoint As Point) As Boolean
      ' Hit-tests each child at the raw mouse location rather than dragPoint, and discards the
      ' results.
      For Each obj As GraphicObject In TitleBlock.ObjectCollection
        obj.HitTest(e.Location)
      Next
      Return False
    End Function

    Public Overrides Function MouseDown(e As System.Windows.Forms.MouseEventArgs, dragPoint As Point) As Boolean
      Dim success As Boolean = False
      Dim panelObj As GraphicObject = Nothing
      ' When several children are hit, the last one in collection order is kept.
      For Each obj As GraphicObject In TitleBlock.ObjectCollection
        If Not obj.HitTest(e.Location) Is Nothing Then
          panelObj = obj
        End If
      Next
      ' PropertyChanged is raised on every press, whether or not a child was hit.
      DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.PropertyChanged, GraphicObject, "", True))
      DesignSurface.Invalidate()
      Return False
    End Function

    Public Overrides Function MouseUp(e As System.Windows.Forms.MouseEventArgs, dragPoint As System.Drawing.Point) As EditorStates
      m_ClickBounce = True
      Return EditorStates.Exited
    End Function


    ''' <summary>
    ''' Escape cancels and returns before the Enter check; Shift+Enter ends the edit, matching the
    ''' tooltip.
    ''' </summary>
    Private Sub txtBox_KeyUp(sender As Object, e As KeyEventArgs) Handles txtBox.KeyUp
      If e.KeyCode = Keys.Escape Then
        CancelEdit()
        Exit Sub
      End If

      If e.KeyCode = Keys.Enter And e.Shift Then
        EndEdit()
      End If
    End Sub

    ''' <summary>
    ''' Losing focus, for example on a click elsewhere, ends the edit.
    ''' </summary>
    Private Sub txtBox_LostFocus(sender As Object, e As EventArgs) Handles txtBox.LostFocus
      EndEdit()
    End Sub

  End Class

End Namespace
