' Draws selection outlines, rounded rectangles, and check box and button faces with GDI+.
' Selection drawing maps a colorTypes state to a color through GetSelectionColor, which reads the
' focus and hover colors held in fields. It draws with a hatched pen that widens when scale is
' below 1. Every rounded shape comes from GetPath, which takes its corner radius from
' adjustedCurve and can round the top corners, the bottom corners or both. Methods dispose the
' pens, brushes and paths they create locally once drawing is done.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.GraphicObjects.LTAttributes
Imports CYRINO.DesignSurface.LTTools
Imports CYRINO.CHelpers
Imports System.ComponentModel


Namespace DesignSurface.Drawing
Public Class DrawGDIHelper

    ''' <summary>
    ''' Backing fields for FocusColor and HoverColor; the constructor gives them their defaults, and
    ''' GetSelectionColor reads them.
    ''' </summary>
    Protected m_FocusColor As Color
    Protected m_HoverColor As Color
    Protected colorBase As Color

    Public Sub New()
        m_FocusColor = Color.FromArgb(63, 93, 132)
        m_HoverColor = Color.Orange
        colorBase = Color.FromArgb(224, 224, 224)
    End Sub

    Public Property FocusColor As Color
        Get
            Return m_FocusColor
        End Get
        Set(value As Color)
            m_FocusColor = value
        End Set
    End Property

    Public Property HoverColor As Color
        Get
            Return m_HoverColor
        End Get
        Set(value As Color)
            m_HoverColor = value
        End Set
    End Property

    Public Enum colorTypes
        Focused
        Selected
        Hovered
        Locked
    End Enum

    ''' <summary>
    ''' Selection pens hatch white over the given color in backward diagonals. The returned pen is
    ''' the caller's to dispose.
    ''' </summary>
    Public Overridable Function SelectionPen(Color As Color) As Pen
        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, System.Drawing.Color.White, Color)
        Return New Pen(hBrush, 2)
    End Function

    Public Overridable Function SelectionPen(Color As Color, PenWidth As Integer) As Pen
        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, System.Drawing.Color.White, Color)
        Return New Pen(hBrush, PenWidth)
    End Function

    ''' <summary>
    ''' Below a Scale of 1, the width becomes 2 / Scale, so the stroke is still 2 units once scaled
    ''' by Scale. For example, Scale 0.5 gives width 4.
    ''' </summary>
    Public Overridable Function SelectionPen(Color As Color, Scale As Single) As Pen
        Dim PenWidth As Single
        If Scale < 1 Then
            PenWidth = 2 / Scale
        Else
            PenWidth = 2
        End If
        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, System.Drawing.Color.White, Color)
        Return New Pen(hBrush, PenWidth)
    End Function

    Public Overridable Function SelectionPen(Color As Color, Scale As Single, BrushWidth As Integer) As Pen
        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, System.Drawing.Color.White, Color)
        Return New Pen(hBrush, BrushWidth)
    End Function

    ''' <summary>
    ''' Hovered gives HoverColor (orange by default), Locked light gray, Focused FocusColor, and
    ''' Selected or any other value blue.
    ''' </summary>
    Public Function GetSelectionColor(colorState As colorTypes) As Color
        Dim selectionColor As Color
        If colorState = colorTypes.Hovered Then
            selectionColor = m_HoverColor
        Else
            If colorState = colorTypes.Locked Then
                selectionColor = Color.LightGray
            Else
                If colorState = colorTypes.Focused Then
                    selectionColor = m_FocusColor
                Else
                    selectionColor = Color.Blue
                End If
            End If
        End If
        Return selectionColor
    End Function

    ''' <summary>
    ''' Outlines rect grown by rectOffset on every side. For example, rect (10,10,50,20) with offset
    ''' 3 becomes (7,7,56,26). The width follows the same 2 / scale rule as SelectionPen.
    ''' </summary>
    Public Sub DrawSelectionRectangle(g As Graphics, rect As Rectangle, scale As Single, state As colorTypes, rectOffset As Integer)

        Dim penColor As Color
        penColor = GetSelectionColor(state)

        Dim penWidth As Single
        If scale < 1 Then
            penWidth = 2 / scale
        Else
            penWidth = 2
        End If

        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.White, penColor)
        Dim myPen As Pen = New Pen(hBrush, penWidth)

        Dim rect2 As Rectangle
        rect2 = New Rectangle( _
        rect.X - rectOffset, _
        rect.Y - rectOffset, _
        rect.Width + (rectOffset * 2), _
         rect.Height + (rectOffset * 2))

        g.DrawRectangle(myPen, rect2)
        myPen.Dispose()
        hBrush.Dispose()


    End Sub

    ''' <summary>
    ''' The color depends only on IsHovered: the hover color when it is true, and the Selected blue
    ''' otherwise.
    ''' </summary>
    Public Sub DrawSelectionRectangle(g As Graphics, rect As Rectangle, obj As GraphicObject, scale As Single, rectOffset As Integer, IsHovered As Boolean)

        Dim penColor As Color = GetSelectionColor(If(IsHovered, colorTypes.Hovered, colorTypes.Selected))

        Dim penWidth As Single
        If scale < 1 Then
            penWidth = 2 / scale
        Else
            penWidth = 2
        End If

        Dim hBrush As HatchBrush = New HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.White, penColor)
        Dim myPen As Pen = New Pen(hBrush, penWidth)

        Dim rect2 As Rectangle
        rect2 = New Rectangle( _
        rect.X - rectOffset, _
        rect.Y - rectOffset, _
        rect.Width + (rectOffset * 2), _
         rect.Height + (rectOffset * 2))

        g.DrawRectangle(myPen, rect2)
        myPen.Dispose()
        hBrush.Dispose()

    End Sub

    ''' <summary>
    ''' The border is stroked before the fill, so the fill paints over the inner part of the stroke.
    ''' With DrawGradients, the fill blends BackColor1 into BackColor2 vertically. Otherwise it is
    ''' solid BackColor1.
    ''' </summary>
    Public Sub DrawRoundedRectangle(g As Graphics, rect As Rectangle, BorderColor As Color, BorderWidth As Integer, _
        BackColor1 As Color, BackColor2 As Color, Optional DrawGradients As Boolean = False, Optional Mode As Drawing2D.LinearGradientMode = Drawing2D.LinearGradientMode.Vertical)

        Dim myPen As Pen = New Pen(BorderColor, BorderWidth)

        Dim drawPath As Drawing2D.GraphicsPath = GetPath(rect, True, True)
        g.DrawPath(myPen, drawPath)
        myPen.Dispose()

        If DrawGradients Then
            Dim lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rect, BackColor1, BackColor2, Drawing2D.LinearGradientMode.Vertical)
            g.FillPath(lgBrush, drawPath)
            lgBrush.Dispose()

        Else
            Dim fillBrush As New SolidBrush(BackColor1)
            g.FillPath(fillBrush, drawPath)
            fillBrush.Dispose()
        End If
        drawPath.Dispose()
    End Sub

    ''' <summary>
    ''' Hot gives orange, Down dark orange, and any other state except Disabled gives white.
    ''' Disabled leaves fillColor at its default empty value, whose channels are all zero. The
    ''' gradient then runs from transparent to a faint dark tint over the white base.
    ''' </summary>
    Public Sub DrawChechBoxRectangle(g As Graphics, rect As Rectangle, state As Enums.controlStates)
        Dim fillColor As Color
        Dim myPen As Pen = New Pen(Color.FromArgb(129, 129, 129), 1)

        If state = Enums.controlStates.Hot Then
            fillColor = Color.Orange
        ElseIf state = Enums.controlStates.Down Then
            fillColor = Color.DarkOrange
        Else
            If Not state = Enums.controlStates.Disabled Then
                fillColor = Color.White
            End If
        End If
        g.FillRectangle(System.Drawing.Brushes.White, rect)
        Using lgBrush As New System.Drawing.Drawing2D.LinearGradientBrush(rect, fillColor, Color.FromArgb(100, fillColor), Drawing2D.LinearGradientMode.ForwardDiagonal)
            g.FillRectangle(lgBrush, rect)
        End Using

        g.DrawRectangle(myPen, rect)
        myPen.Dispose()

    End Sub

    ''' <summary>
    ''' The button face is built in layers. First comes a white fill of the whole outline. Next, the
    ''' lower half gets a gradient from alpha 110 to 50, rounded only at the bottom. Then the upper
    ''' half gets a gradient from alpha 15 to 85, rounded only at the top. Last, the gray outline is
    ''' drawn over everything.
    ''' </summary>
    Public Sub DrawButtonRectangle(g As Graphics, rect As Rectangle, state As Enums.controlStates)
        Dim fillColor As Color
        Dim myPen As Pen = New Pen(Color.FromArgb(129, 129, 129), 1)

        If state = Enums.controlStates.Hot Then
            fillColor = Color.DarkOrange
        ElseIf state = Enums.controlStates.Down Then
            fillColor = Color.LightBlue
        Else
            If Not state = Enums.controlStates.Disabled Then
                fillColor = Color.FromArgb(129, 129, 129)
            End If
        End If

        ' The lower half starts at the vertical midpoint. For example, rect (0,0,80,24) gives
        ' (0,12,81,13).
        Dim rect2 As Rectangle = New Rectangle(rect.X, CInt(rect.Y + (rect.Height / 2)), rect.Width + 1, CInt((rect.Height / 2) + 1))
        Dim drawPath As Drawing2D.GraphicsPath = GetPath(New Rectangle(rect.X, rect.Y, rect.Width + 1, rect.Height + 1), True, True)
        g.FillPath(System.Drawing.Brushes.White, drawPath)

        Dim fillPath As Drawing2D.GraphicsPath = GetPath(rect2, False, True)
        Using lowerBrush As New Drawing2D.LinearGradientBrush(rect2, Color.FromArgb(110, fillColor), Color.FromArgb(50, fillColor), Drawing2D.LinearGradientMode.Vertical)
            g.FillPath(lowerBrush, fillPath)
        End Using
        fillPath.Dispose()

        rect2.Y = rect.Y
        ' The upper half is two pixels taller than half the height, e.g. 14 for height 24. It
        ' therefore overlaps the lower half at the midpoint, leaving no gap.
        rect2.Height = CInt((rect.Height / 2) + 2)
        fillPath = GetPath(rect2, True, False)
        Using upperBrush As New Drawing2D.LinearGradientBrush(rect2, Color.FromArgb(15, fillColor), Color.FromArgb(85, fillColor), Drawing2D.LinearGradientMode.Vertical)
            g.FillPath(upperBrush, fillPath)
        End Using
        fillPath.Dispose()
        g.DrawPath(myPen, drawPath)
        myPen.Dispose()
        drawPath.Dispose()
    End Sub

    ''' <summary>
    ''' Strokes the fully rounded outline with the caller's pen, which the caller keeps and
    ''' disposes; nothing is filled.
    ''' </summary>
    Public Sub DrawRoundedRectangle(g As Graphics, rect As Rectangle, borderPen As Pen)
        Dim drawPath As Drawing2D.GraphicsPath = GetPath(rect, True, True)
        g.DrawPath(borderPen, drawPath)
    End Sub


    ''' <summary>
    ''' Builds four corner arcs clockwise from top-right, and CloseFigure joins them with straight
    ''' edges. Rounded corners use a diameter of twice adjustedCurve; the others use diameter 1,
    ''' which is nearly square. A radius of 0 gives a plain rectangle, and so does any exception
    ''' raised while building.
    ''' </summary>
    Protected Function GetPath(rect As Rectangle, UpperRounded As Boolean, LowerRounded As Boolean) As Drawing2D.GraphicsPath
        Dim path As Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath

        Try
            Dim adjustedRoundness As Integer = 0
            Dim borderOffset As Integer = 0
            adjustedRoundness = Me.adjustedCurve(rect)
            If adjustedRoundness = 0 Then
                path.AddRectangle(Rectangle.Inflate(rect, -borderOffset, -borderOffset))
            Else
                ' x is the right edge and y the bottom edge less one pixel. The arcs sit with
                ' their outer corners on these lines.
                Dim x As Integer = ((rect.Width) - borderOffset) + rect.X
                Dim y As Integer = ((rect.Height - 1) - borderOffset) + rect.Y
                Dim diameter As Integer = 1
                If (UpperRounded) Then
                    diameter = (adjustedRoundness * 2)
                Else
                    diameter = 1
                End If
                path.AddArc((x - diameter), ((rect.Y) + borderOffset), diameter, diameter, 270, 90)

                If LowerRounded Then
                    diameter = (adjustedRoundness * 2)
                Else
                    diameter = 1
                End If
                path.AddArc(x - diameter, y - diameter, diameter, diameter, 0, 90)

                If LowerRounded Then
                    diameter = (adjustedRoundness * 2)
                Else
                    diameter = 1
                End If
                path.AddArc((rect.X) + borderOffset, (y - diameter), diameter, diameter, 90, 90)


                If UpperRounded Then
                    diameter = (adjustedRoundness * 2)
                Else
                    diameter = 1
                End If
                path.AddArc((rect.X) + borderOffset, (((rect.Y) + borderOffset)), diameter, diameter, 180, 90)

                path.CloseFigure()
            End If
        Catch ex As Exception
            path.AddRectangle(rect)
        End Try
        Return path
    End Function

    ''' <summary>
    ''' Corner radius is 3, clamped first to half the width, then to half the height, and floored.
    ''' Example: width 4 and height 10 give 2. Width 1 gives 0, so GetPath draws a plain rectangle.
    ''' </summary>
    Private ReadOnly Property adjustedCurve(rect As Rectangle) As Integer
        Get
            Dim roundness As Integer = 3
            Dim adjusted_curve As Integer = 0

            If roundness > (rect.Width / 2) Then
                adjusted_curve = DoubleToInt((rect.Width / 2))
            Else
                adjusted_curve = roundness
            End If

            If (adjusted_curve > (rect.Height / 2)) Then
                adjusted_curve = DoubleToInt((rect.Height / 2))
            End If

            Return adjusted_curve
        End Get
    End Property

    ''' <summary>
    ''' Floors the value through its string form and Decimal, e.g. 2.5 gives 2 and -0.5 gives -1.
    ''' </summary>
    Public Shared Function DoubleToInt(value As Double) As Integer
        Return Decimal.ToInt32(Math.Floor(Decimal.Parse(value.ToString())))
    End Function

    ''' <summary>
    ''' The sine uses the negated angle, so with Y growing downward, angles run counter-clockwise.
    ''' Example: 90 degrees, radius 10 and origin (0,0) give about (0,-10), straight above the
    ''' origin.
    ''' </summary>
    Public Function DegreesToXY(degrees As Single, radius As Single, origin As Common.POINTAPI) As PointF
        Dim xy As System.Drawing.PointF = Nothing
        Dim radians As Double = degrees * System.Math.PI / 180
        xy.X = CSng((Math.Cos(radians) * radius) + origin.X)
        xy.Y = CSng((System.Math.Sin(-radians) * radius) + origin.Y)
        Return xy
    End Function

End Class
End Namespace
