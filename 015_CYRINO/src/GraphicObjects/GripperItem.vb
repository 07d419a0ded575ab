' Represents one interactive handle drawn on the design canvas for an owning GraphicObject, such
' as a resize, move, lock, line-endpoint, editor, button, checkbox or scroll handle. The
' constructor picks the cursor, status text, colors, image and size for the grip type.
' DrawgGripper paints the handle through the owner's design surface helpers. For the default
' renderer it first recomputes Bounds with CalcGripperRect from the owner's geometry and the zoom
' scale. HitTest later tests mouse points against that same Bounds, so a handle that has not been
' drawn in its current position hit-tests against stale bounds.
Imports System.Drawing.Drawing2D
Imports CYRINO.DesignSurface
Namespace GraphicObjects
<Serializable()> Public Class GripperItem
    ''' <summary>
    ''' Selects how DrawgGripper paints the item: Gripper uses the computed handle shape, Button and
    ''' CheckBox use the surface's control drawing, and VerticalScroll grips are painted as a
    ''' gradient bar whatever this value is.
    ''' </summary>
    Public Enum renderTypes
        Gripper
        Button
        CheckBox
        TextOrImage_Square
    End Enum
    Public Bounds As Rectangle 'Bounding rect for gripper on canvas

    Private m_Shape As Enums.GripperShapes = Enums.GripperShapes.Square
    Private m_BorderStyle As Enums.BorderStyles = Enums.BorderStyles.Thin
    Private m_Backcolor As Color = Color.White
    Private m_Backcolor2 As Color = Color.White
    Private m_BorderColor As Color = Color.Red
    Private m_HasBackColor As Boolean = False
    ''' <summary>
    ''' Handle size in canvas units; CalcGripperRect divides it by the zoom scale, and Move and
    ''' Locked grips replace it with their icon's pixel size.
    ''' </summary>
    Private m_Size As New Size(10, 10)

    Protected m_GripType As Enums.GripTypes 'Type of gripper
    Protected m_Renderer As renderTypes = renderTypes.Gripper
    Protected Obj As GraphicObject 'Owner of this gripper
    Protected m_Image As Image
    Protected m_Cursor As Cursor = Cursors.Hand
    Protected m_StatusText As String
    Protected m_CustomID As String
    Protected m_CustomAction As String = ""
    Protected m_Visible As Boolean = True
    Protected m_Enabled As Boolean = True
    Protected m_State As Enums.controlStates = Enums.controlStates.Normal
    Protected m_CustomText As String 'For CheckBox/Buttons
    ''' <summary>
    ''' When True, CalcGripperRect leaves Bounds untouched, so the caller must position the grip
    ''' itself.
    ''' </summary>
    Protected m_IsCustom As Boolean

    Public Property Renderer As renderTypes
        Get
            Return m_Renderer
        End Get
        Set(value As renderTypes)
            m_Renderer = value
        End Set
    End Property
    Public Property GripType As Enums.GripTypes
        Get
            Return m_GripType
        End Get
        Set(value As Enums.GripTypes)
            m_GripType = value
        End Set
    End Property
    Public Property IsCustom As Boolean
        Get
            Return m_IsCustom
        End Get
        Set(value As Boolean)
            m_IsCustom = value
        End Set
    End Property
    Public Property Visible As Boolean
        Get
            Return m_Visible
        End Get
        Set(value As Boolean)
            m_Visible = value
        End Set
    End Property
    Public Property Enabled As Boolean
        Get
            Return m_Enabled
        End Get
        Set(value As Boolean)
            m_Enabled = value
        End Set
    End Property
    Public Property State As Enums.controlStates
        Get
            Return m_State
        End Get
        Set(value As Enums.controlStates)
            m_State = value
        End Set
    End Property

    Public Property Shape As Enums.GripperShapes
        Get
            Return m_Shape
        End Get
        Set(value As Enums.GripperShapes)
            m_Shape = value
        End Set
    End Property

    Public Property Image As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value
        End Set
    End Property

    Public Property Cursor As Cursor
        Get
            Return m_Cursor
        End Get
        Set(ByVal value As Cursor)
            m_Cursor = value
        End Set
    End Property

    Public Property StatusText As String
        Get
            Return m_StatusText
        End Get
        Set(ByVal value As String)
            m_StatusText = value
        End Set
    End Property


    Public Property CustomAction As String
        Get
            Return m_CustomAction
        End Get
        Set(value As String)
            m_CustomAction = value
        End Set
    End Property
    Public Property CustomID As String
        Get
            Return m_CustomID
        End Get
        Set(value As String)
            m_CustomID = value
        End Set
    End Property
    Public Property CustomText As String
        Get
            Return m_CustomText
        End Get
        Set(value As String)
            m_CustomText = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a color also records that a background color was set explicitly.
    ''' </summary>
    Public Property Backcolor As Color
        Get
            Return m_Backcolor
        End Get
        Set(value As Color)
            m_Backcolor = value
            m_HasBackColor = True
        End Set
    End Property
    Public Property Backcolor2 As Color
        Get
            Return m_Backcolor2
        End Get
        Set(value As Color)
            m_Backcolor2 = value
        End Set
    End Property
    Public Property BorderColor As Color
        Get
            Return m_BorderColor
        End Get
        Set(value As Color)
            m_BorderColor = value
        End Set
    End Property

    Public Property BorderStyle As Enums.BorderStyles
        Get
            Return m_BorderStyle
        End Get
        Set(value As Enums.BorderStyles)
            m_BorderStyle = value
        End Set
    End Property

    Public Property GraphObj As GraphicObject
        Get
            Return Obj
        End Get
        Set(value As GraphicObject)
            Obj = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults are set first (resize status text, Hand cursor, white/red colors, 10x10 square) and
    ''' each grip type then overrides only what differs. Size grips change only the cursor, picking
    ''' the two-headed arrow that matches their axis. The Button case reads the owner's design
    ''' surface, so SelectedObj must not be Nothing for that type.
    ''' </summary>
    Public Sub New(SelectedObj As GraphicObject, Type As Enums.GripTypes)
        Me.GripType = Type
        Me.Obj = SelectedObj
        Me.StatusText = "Select and drag to resize object"
        Select Case Type
            Case Enums.GripTypes.Move
                Me.m_Cursor = Cursors.NoMove2D
                Me.StatusText = "Click and drag to move"
                Me.m_Image = My.Resources.Resources.Move
                ' Move and Locked grips take their size from the icon so the icon is drawn and
                ' hit-tested at its natural size.
                Me.m_Size.Width = Me.m_Image.Width
                Me.m_Size.Height = Me.m_Image.Height
            Case Enums.GripTypes.Locked
                Me.m_Cursor = Cursors.Hand
                Me.StatusText = "Click to unlock page item"
                Me.m_Image = My.Resources.Resources.LockIcon
                Me.m_Size.Width = Me.m_Image.Width
                Me.m_Size.Height = Me.m_Image.Height
            Case Enums.GripTypes.Size_N, Enums.GripTypes.Size_S
                Me.m_Cursor = Cursors.SizeNS
            Case Enums.GripTypes.Size_E, Enums.GripTypes.Size_W
                Me.m_Cursor = Cursors.SizeWE
            Case Enums.GripTypes.Size_NW, Enums.GripTypes.Size_SE
                Me.m_Cursor = Cursors.SizeNWSE
            Case Enums.GripTypes.Size_NE, Enums.GripTypes.Size_SW
                Me.m_Cursor = Cursors.SizeNESW
            Case Enums.GripTypes.Move_Start, Enums.GripTypes.Move_End
                Me.m_Cursor = Cursors.Hand
                Me.StatusText = "Drag line end point"
            Case Enums.GripTypes.Editor
                Me.m_Cursor = Cursors.Hand
                Me.m_Backcolor = Color.LimeGreen
                Me.m_Backcolor2 = Color.White
                Me.m_BorderColor = Color.Green
                Me.m_Shape = Enums.GripperShapes.Square
                Me.StatusText = "Click to open editor dialog"
            Case Enums.GripTypes.Button
                Me.m_Cursor = Cursors.Hand
                Me.m_Backcolor = Color.Gray
                Me.m_Backcolor2 = Color.White
                Me.m_BorderColor = Obj.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused)
                Me.m_Shape = Enums.GripperShapes.Square
                Me.StatusText = "Click to access additional object features. '" & m_CustomAction.ToUpper & "'"
            Case Enums.GripTypes.VerticalScroll
                Me.m_Cursor = Cursors.Hand
                Me.StatusText = "Vertical Scroll"
                Me.m_Image = Nothing
                Me.m_BorderStyle = Enums.BorderStyles.Thin
                ' The scroll grip is tagged with a fixed id so other code can find it among the
                ' owner's grips.
                Me.m_CustomID = "verticalscroll"
        End Select
    End Sub
    ''' <summary>
    ''' True when the point falls inside Bounds; for a Move grip, a point within the 4-pixel-wide
    ''' band drawn around the owner's rectangle, inflated by 2 on each side, also counts, so the
    ''' move handle can be grabbed anywhere along the object's outline. Any other point ends the
    ''' function with its default False. Hidden grips never hit.
    ''' </summary>
    Public Overridable Function HitTest(ByVal pt As Point) As Boolean
        If Not m_Visible Then Return False
        Using gPath As New Drawing2D.GraphicsPath, matrix As New Drawing2D.Matrix

        'First try to see if they clicked on the bounds of the item
        gPath.AddRectangle(Bounds)
        If gPath.IsVisible(pt) Then Return gPath.IsVisible(pt)

        'If not then see if it is a move handle and if so get its edges as well
        If Me.GripType = Enums.GripTypes.Move Then
            ' Objects without a positive width get no outline band, leaving only the icon itself
            ' clickable.
            If Obj.Width > 0 Then
                gPath.AddRectangle(New Rectangle(Obj.X - 2, Obj.Y - 2, Obj.Width + 4, Obj.Height + 4))
                gPath.Transform(matrix)
                Using outlinePen As New Pen(Color.Black, 4)
                    If gPath.IsOutlineVisible(pt, outlinePen) Then Return True
                End Using
            End If

        End If
        End Using

    End Function
    ''' <summary>
    ''' Places Bounds around the owner for the grip type, using the owner's X, Y, Width and Height.
    ''' sngHalfW holds the full handle width and w its height. At Scale 1 with no image the size
    ''' stays 10x10. At Scale 0.5 both become 6/0.5 = 12, so handles stay visible when zoomed out.
    ''' At Scale 2 the unscaled 10x10 is used. With an image, the image's size is used at any scale.
    ''' </summary>
    Private Sub CalcGripperRect(ByVal Scale As Single) 'Now figure out where to draw it
        If Not m_IsCustom Then
            Dim w As Single = m_Size.Height / Scale
            Dim sngHalfW As Single = m_Size.Width / Scale
            If Not IsNothing(m_Image) Then
                sngHalfW = m_Size.Width
                w = m_Size.Height
            ElseIf Scale < 1 Then
                sngHalfW = 6 / Scale
                w = 6 / Scale
            ElseIf Scale > 1 Then
                sngHalfW = m_Size.Width
                w = m_Size.Height
            End If


            ' Each edge handle is centred on its edge and pushed 2 units outward on that side. For
            ' example, Size_N on an object at X=100, Y=50, Width=40 with a 10x10 handle gives X =
            ' 100 + 20 - 5 = 115 and Y = 50 - 5 - 2 = 43. The eight resize cases apply only to the
            ' Gripper renderer; with another renderer they leave Bounds as it was.
            If Me.GripType = Enums.GripTypes.Size_N And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X + Obj.Width / 2 - (sngHalfW) / 2, Obj.Y - (w) / 2 - 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_S And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X + Obj.Width / 2 - (sngHalfW) / 2, Obj.Y + Obj.Height - w / 2 + 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_E And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X + Obj.Width - sngHalfW / 2 + 1, Obj.Y + Obj.Height / 2 - (w) / 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_W And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X - sngHalfW / 2 - 2, Obj.Y + Obj.Height / 2 - (w) / 2, sngHalfW, w)

            ElseIf Me.GripType = Enums.GripTypes.Size_NE And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X + Obj.Width - (sngHalfW) / 2 + 1, Obj.Y - (w) / 2 - 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_NW And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X - sngHalfW / 2 - 2, Obj.Y - (w) / 2 - 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_SE And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X + Obj.Width - (sngHalfW) / 2 + 1, Obj.Y + Obj.Height - w / 2 + 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Size_SW And Renderer = GripperItem.renderTypes.Gripper Then
                Bounds = New Rectangle(Obj.X - sngHalfW / 2 - 2, Obj.Y + Obj.Height - w / 2 + 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Move_Start Then
                ' Line endpoint grips require the owner to be a BaseLine. The cast throws for any
                ' other owner type.
                Dim pt As Point = DirectCast(Obj, BaseLine).StartPoint
                Bounds = New Rectangle(pt.X - sngHalfW / 2, pt.Y - w / 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Move_End Then
                Dim pt As Point = DirectCast(Obj, BaseLine).EndPoint
                Bounds = New Rectangle(pt.X - sngHalfW / 2, pt.Y - w / 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Editor Then
                ' The editor grip sits at the centre of the owner, nudged 1 unit up and left.
                Bounds = New Rectangle(Obj.X + (Obj.Width / 2) - (sngHalfW / 2) - 1, Obj.Y + (Obj.Height / 2) - (w / 2) - 1, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Move Then
                ' Move and Locked share the same spot above the top-left corner, half a handle
                ' width in from the left edge and straddling the top edge.
                Bounds = New Rectangle(Obj.X + sngHalfW / 2 + 1, Obj.Y - (w) / 2, sngHalfW, w)
            ElseIf Me.GripType = Enums.GripTypes.Locked Then
                Bounds = New Rectangle(Obj.X + sngHalfW / 2 + 1, Obj.Y - (w) / 2, sngHalfW, w)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Paints the grip according to its renderer. The VerticalScroll, CheckBox and Button paths use
    ''' Bounds as already set by the caller. Only the default path recomputes Bounds through
    ''' CalcGripperRect before drawing. The focus-colored pen is released in the Finally block even
    ''' when drawing throws.
    ''' </summary>
    Public Sub DrawgGripper(g As Graphics, Scale As Single)
        If Not m_Visible Then Exit Sub
        Dim pen As New Pen(Obj.DesignSurface.DrawingHelper.FocusColor, 1)
        Try

        If GripType = Enums.GripTypes.VerticalScroll Then
            ' Scroll, checkbox and button grips are hidden while the surface is dragging a move,
            ' so they do not float over a moving object.
            If Obj.DesignSurface.DragType = Enums.GripTypes.Move Then Exit Sub
            ' The gradient runs horizontally from the back color to a partly transparent (alpha
            ' 150) border color.
            Dim brush As LinearGradientBrush = New Drawing2D.LinearGradientBrush(Bounds, Backcolor, Color.FromArgb(150, BorderColor), Drawing2D.LinearGradientMode.Horizontal)
            g.FillRectangle(brush, Bounds)
            Using borderPen As New Pen(BorderColor, 1)
                g.DrawRectangle(borderPen, Bounds)
            End Using
            brush.Dispose()
            brush = Nothing

        ElseIf Renderer = renderTypes.CheckBox Then
            If Obj.DesignSurface.DragType = Enums.GripTypes.Move Then Exit Sub
            Obj.DesignSurface.DrawingHelper.DrawChechBoxRectangle(g, Bounds, m_State)
            If Not IsNothing(m_Image) Then
                Dim x As Single = Bounds.X + (Bounds.Width - m_Image.Width) / 2
                Dim y As Single = Bounds.Y + (Bounds.Height - m_Image.Height) / 2
                ' The image is stretched over the full checkbox bounds rather than centred.
                g.DrawImage(m_Image, Bounds.X, Bounds.Y, Bounds.Width, Bounds.Height)
            End If
        ElseIf Renderer = renderTypes.Button Then
            If Obj.DesignSurface.DragType = Enums.GripTypes.Move Then Exit Sub
            Obj.DesignSurface.DrawingHelper.DrawButtonRectangle(g, Bounds, m_State)
            ' Image and text layout: the image sits 2 right and 2 down, and the text fills the
            ' rest of the button. For example, with a 16-pixel-wide image, xoffset becomes 2 + 16
            ' + 1 = 19, so the text rectangle starts 19 in and is Bounds.Width - 20 wide.
            Dim xoffset As Integer = 0
            Dim yoffset As Integer = 1
            If Not IsNothing(m_Image) Then
                If Me.m_CustomText = "" Then
                    g.DrawImageUnscaled(m_Image, New Point(Bounds.X, Bounds.Y))
                Else
                    xoffset += 2
                    yoffset += 1
                    g.DrawImageUnscaled(m_Image, New Point(Bounds.X + xoffset, Bounds.Y + yoffset))
                    xoffset += m_Image.Width + 1
                    Dim rect As Rectangle = New Rectangle(Bounds.X + xoffset, Bounds.Y + yoffset - 1, Bounds.Width - (xoffset + 1), Bounds.Height - 2)
                    Using sf As StringFormat = New StringFormat(), textBrush As New SolidBrush(Obj.DesignSurface.DrawingHelper.FocusColor)
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center
                    g.DrawString(Me.m_CustomText, Obj.DesignSurface.Font, textBrush, rect, sf)
                    End Using
                End If
            ElseIf Me.m_CustomText <> "" Then
                yoffset += 1
                Using sf As StringFormat = New StringFormat(), textBrush As New SolidBrush(Obj.DesignSurface.DrawingHelper.FocusColor)
                sf.LineAlignment = StringAlignment.Center
                sf.Alignment = StringAlignment.Center
                g.DrawString(Me.m_CustomText, Obj.DesignSurface.Font, textBrush, Bounds, sf)
                End Using
            End If
        Else
            CalcGripperRect(Scale)
            ' The brush is built after CalcGripperRect so the gradient spans the new Bounds. It is
            ' used only for round handles.
            Dim brush As LinearGradientBrush = New Drawing2D.LinearGradientBrush(Bounds, Backcolor, Backcolor2, Drawing2D.LinearGradientMode.BackwardDiagonal)
            If Not IsNothing(m_Image) Then
                g.DrawImage(m_Image, Bounds)
            ElseIf m_Shape = Enums.GripperShapes.Square Then
                ' Square handles are drawn as a stretched background bitmap, 1 unit larger than
                ' Bounds so it meets the outline drawn next.
                Using bgImage As Image = My.Resources.bg_Hot10
                    g.DrawImage(bgImage, Bounds.X, Bounds.Y, Bounds.Width + 1, Bounds.Height + 1)
                End Using
                g.DrawRectangle(pen, Bounds)
            Else
                g.SmoothingMode = SmoothingMode.AntiAlias
                g.FillEllipse(brush, Bounds)
                g.DrawEllipse(pen, Bounds)
            End If
            brush.Dispose()
            brush = Nothing
        End If
        ' Disabled grips keep their normal look but are washed out with a semi-transparent white
        ' overlay (alpha 150).
        If Not m_Enabled Then
            g.FillRectangle(New SolidBrush(Color.FromArgb(150, Color.White)), Bounds)
        End If
        Finally
            pen.Dispose()
        End Try
        pen = Nothing
    End Sub

End Class

End Namespace
