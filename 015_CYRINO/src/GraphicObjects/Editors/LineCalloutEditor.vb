' Edits a line callout graphic on the design surface: string commands change its text, font,
' colors and line weight, and mouse events track whether the pointer is over the caption and open
' a text editor when a click lands on it. Command applies each change to the callout in m_Callout,
' which the constructor takes from the editor's GraphicObject. After a handled command it
' invalidates the callout, raises a Changed ObjectEditorChanged event and repaints the surface.
' MouseUp and MouseClick share the m_ClickBounce flag, and capState set to Down stops MouseMove
' from changing the hover state.
Namespace GraphicObjects.Editors
    Public Class LineCalloutEditor
        Inherits BaseEditor

        Protected m_MultiLine As Boolean = False
        ''' <summary>
        ''' Starts False and is only ever set to True, so MouseClick skips the caption test only
        ''' until the first MouseUp or MouseClick has run.
        ''' </summary>
        Protected m_ClickBounce As Boolean = False
        ''' <summary>
        ''' Normal, Hot (pointer over the caption) or Down (caption text editor opened by a click).
        ''' </summary>
        Protected capState As Enums.controlStates = Enums.controlStates.Normal

        Public Sub New(ByVal Obj As GraphicObject, ByVal DS As DesignSurface.DesignSurface)
            MyBase.New(Obj, DS)
            ToolTip = "Press SHIFT+ENTER to complete or click on outter area."
            ' Treats the edited object as a LineCalloutGraphic; every command below works on this
            ' reference.
            m_Callout = Me.GraphicObject
            m_Name = "text"
        End Sub
        Public Property CalloutLine() As LineCalloutGraphic
            Get
                Return m_Callout
            End Get
            Set(ByVal Value As LineCalloutGraphic)
                m_Callout = Value
            End Set
        End Property

        Public Overrides Function Command(ByVal strCMD As String, ByVal bState As Boolean, Optional ByVal IData As Object = Nothing) As Boolean
            ' The base command runs first without IData, and its result is ignored; bRes is
            ' decided only by the Select below.
            MyBase.Command(strCMD, bState)
            Dim bRes As Boolean = True

            ' Matching is done on the lowered command, so "SetBold" and "setbold" both land on the
            ' same case, and every case label must be lowercase to match.
            Select Case strCMD.ToLower
                Case "text"
                    CalloutLine.Text = CType(IData, String)
                Case "setfontname"
                    If IsNothing(CalloutLine) = False Then
                        ' Each font command rebuilds the font from the current one, changing a
                        ' single attribute; for example, setbold with True on an underlined font
                        ' keeps the name, size and underline and adds bold.
                        Dim font As Font = CalloutLine.TextFont
                        CalloutLine.TextFont = Me.BuildFont(CType(IData, String), font.Size, font.Bold, font.Underline, font.Italic, font.Strikeout)
                    End If
                Case "setfontsize"
                    If IsNothing(CalloutLine) = False Then
                        Dim font As Font = CalloutLine.TextFont
                        ' IData is converted to Integer, so a fractional size such as 10.6 becomes
                        ' 11.
                        CalloutLine.TextFont = Me.BuildFont(font.Name, CType(IData, Integer), font.Bold, font.Underline, font.Italic, font.Strikeout)
                    End If
                Case "setbold" 'note commands must be in Lowercase
                    If IsNothing(CalloutLine) = False Then
                        Dim font As Font = CalloutLine.TextFont
                        ' bState carries the new on or off value for the style flag; the other
                        ' style flags are copied from the current font.
                        CalloutLine.TextFont = Me.BuildFont(font, bState, font.Underline, font.Italic, font.Strikeout)
                    End If
                Case "setunderline" 'note commands must be in Lowercase
                    If IsNothing(CalloutLine) = False Then
                        Dim font As Font = CalloutLine.TextFont
                        CalloutLine.TextFont = Me.BuildFont(font, font.Bold, bState, font.Italic, font.Strikeout)
                    End If
                Case "setitalic"
                    If IsNothing(CalloutLine) = False Then
                        Dim font As Font = CalloutLine.TextFont
                        CalloutLine.TextFont = Me.BuildFont(font, font.Bold, font.Underline, bState, font.Strikeout)
                    End If
                Case "textcolor" 'note commands must be in Lowercase 
                    ' IData must hold a System.Drawing.Color, or the conversion throws.
                    CalloutLine.TextColor = CType(IData, System.Drawing.Color)
                Case "fillcolor" 'note commands must be in Lowercase 
                    CalloutLine.FillColor = CType(IData, System.Drawing.Color)
                Case "bordercolor" 'note commands must be in Lowercase 
                    CalloutLine.LineColor = CType(IData, System.Drawing.Color)
                Case "lineweight"
                    ' A non-numeric weight leaves the function at once, returning False with no
                    ' refresh, event or repaint.
                    If IsNumeric(IData) = False Then Exit Function
                    CalloutLine.LineWidth = CType(IData, Integer)
                ' Unknown commands return False and skip the refresh and notification.
                Case Else
                    bRes = False
            End Select
            ' Only handled commands reach this point: the callout is invalidated, listeners get a
            ' Changed event with an empty message, and the surface repaints.
            If bRes Then
                RefreshEditor()
                Me.DesignSurface.RaiseObjectEditorChanged(New DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                Me.DesignSurface.Invalidate()
            End If
            Return bRes
        End Function
        Private Sub RefreshEditor()
            'refresh obj view and paint
            CalloutLine.InvalidateObject()
        End Sub
        Public Overrides Function Show() As System.Windows.Forms.DialogResult
            ' Nothing converts to DialogResult.None, so callers get no dialog result.
            Return Nothing
        End Function
        Public Overrides Function KeyPress(ByVal keyData As System.Windows.Forms.Keys) As Boolean
            Select Case keyData
                ' Arrow keys report as handled; any other key falls through and the function
                ' returns its default of False.
                Case Keys.Right, Keys.Left, Keys.Up, Keys.Down
                    Return True
            End Select
        End Function
        Public Overrides Function MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            Dim Msg As String = "Modify Callout"
            ' Pressing the mouse tells listeners that the callout is being modified (Updating,
            ' with the message above) before the surface repaints.
            Me.DesignSurface.RaiseObjectEditorChanged(New DesignSurface.ObjectEditorChanged(CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Updating, Me.GraphicObject, Msg, False))
            Me.DesignSurface.Invalidate()
        End Function
        Public Overrides Function MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            'This determines the hot state of the caption
            'if we are not dragging the cap
            If capState <> Enums.controlStates.Down Then
                'if the cap is not down then test for caption hit 
                Dim bHot As Boolean = CalloutLine.CaptionHitTest(dragPoint, 1.04F)
                ' Runs only while the caption editor is not open, so hovering cannot drop the Down
                ' state; the same 1.04 factor is used for the hit test in MouseClick.
                If bHot Then
                    capState = Enums.controlStates.Hot
                Else
                    capState = Enums.controlStates.Normal
                End If
            End If
        End Function

        Public Overrides Function MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Enums.EditorStates
            ' Arms MouseClick to test the caption, and reports the editor as finished.
            m_ClickBounce = True
            Return Enums.EditorStates.Finished
        End Function
        Public Overrides Function MouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            ' A click opens the caption editor only when it falls on the caption; a click
            ' elsewhere resets the state to Normal.
            If m_ClickBounce Then
                If CalloutLine.CaptionHitTest(dragPoint, 1.04F) Then
                    SetTextEditor()
                    ' Down is set after the editor opens, so MouseMove stops switching between Hot
                    ' and Normal while the caption is being edited.
                    capState = Enums.controlStates.Down
                Else
                    capState = Enums.controlStates.Normal
                End If
            End If

            m_ClickBounce = True
        End Function
        Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
            MyBase.Draw(g)
            'If the text editor is visible it will set caption
            'to it's original state so don't draw it
            If CalloutLine.CaptionRectangle.Width > 0 Then
                If capState <> Enums.controlStates.Down Then
                    If capState = Enums.controlStates.Hot Then
                    Else
                    End If
                End If
            End If
        End Sub
        Private Sub SetTextEditor()
            ' The layout is relative to the callout origin and sits 10 units right of the caption,
            ' with a fixed size of 115 by 75; for example, a caption at X=200 and Width=50 on a
            ' callout at X=100 gives X=160.
            Dim editorLayout As New Rectangle(CalloutLine.CaptionRectangle.X - CalloutLine.X + CalloutLine.CaptionRectangle.Width + 10, _
             CalloutLine.CaptionRectangle.Y - CalloutLine.Y, 115, 75)

            Dim editorRec As New Rectangle
            ' Zoom scales the layout to screen units and insets it by 2 on each side; at zoom 2 a
            ' width of 115 becomes 226 and an X of 160 becomes 322.
            editorRec.Width = editorLayout.Width * Me.DesignSurface.Zoom - 4
            editorRec.Height = editorLayout.Height * Me.DesignSurface.Zoom - 4
            editorRec.X = (editorLayout.X * Me.DesignSurface.Zoom) + 2
            editorRec.Y = (editorLayout.Y * Me.DesignSurface.Zoom) + 2

            With CalloutLine
                ' The font size is scaled by the same zoom so the editor text matches the
                ' on-screen size; 12 points at zoom 1.5 becomes 18.
                Dim textfont As New Font(.TextFont.FontFamily, .TextFont.Size * Me.DesignSurface.Zoom, .TextFont.Style)
                ' Opens a dialog-type text editor titled "Callout Text" on the callout's current
                ' text, with horizontal orientation, near vertical alignment and the callout's own
                ' horizontal alignment.
                CalloutLine.DesignSurface.Surface.SetTextEditor(CalloutLine, .Text, textfont, editorRec, .TextAlign, _
                                                               Enums.VerticalAlignments.Near, Enums.TextOrientations.Horizontal, SurfaceHelper.EditorTypes.Dialog, _
                                                                "Callout Text", 200, 200, 0)
            End With
        End Sub
    End Class
End Namespace
