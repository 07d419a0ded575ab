Imports System.ComponentModel
Imports System.Drawing.Drawing2D

''' <summary>
''' A panel painted with a fill (one colour, or a gradient from FillColor to FillColor2), rounded
''' corners of radius Curvature on the corners CurveMode names, and a BorderColor outline.
''' </summary>
Public Class PanelEX
    Inherits Panel

    ''' <summary>
    ''' None is 0 and each other member is one above the System.Drawing.Drawing2D.LinearGradientMode
    ''' value of the same name (Horizontal 0, Vertical 1, ForwardDiagonal 2, BackwardDiagonal 3),
    ''' which OnPaint relies on when it subtracts 1.
    ''' </summary>
    Public Enum LinearGradientMode
        None
        Horizontal
        Vertical
        ForwardDiagonal
        BackwardDiagonal
    End Enum

    ''' <summary>
    ''' The members are bits that combine with Or, and All (15) is the sum of the four corners; for
    ''' example, TopLeft Or BottomRight is 9 and rounds only those two opposite corners.
    ''' </summary>
    <Flags>
    Public Enum CornerCurveMode
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
        All = 15
    End Enum

    Private m_Fill As Color = Color.White
    Private m_Fill2 As Color = Color.White
    Private m_Border As Color = Color.Black
    Private m_Curvature As Integer = 0
    Private m_CurveMode As CornerCurveMode = CornerCurveMode.All
    Private m_Gradient As LinearGradientMode = LinearGradientMode.None

    Public Sub New()
        ' UserPaint with AllPaintingInWmPaint leaves all drawing to OnPaint, and double buffering
        ' keeps it from flickering. ResizeRedraw repaints the whole control on resize, because the
        ' outline and gradient depend on the size. SupportsTransparentBackColor lets a transparent
        ' BackColor show through outside the rounded corners.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    <DefaultValue(GetType(Color), "White")>
    Public Property FillColor As Color
        Get
            Return m_Fill
        End Get
        Set(value As Color)
            ' Every setter calls Invalidate, so a change shows at the next paint without the
            ' caller refreshing.
            m_Fill = value : Invalidate()
        End Set
    End Property
    <DefaultValue(GetType(Color), "White")>
    Public Property FillColor2 As Color
        Get
            Return m_Fill2
        End Get
        Set(value As Color)
            m_Fill2 = value : Invalidate()
        End Set
    End Property
    <DefaultValue(GetType(Color), "Black")>
    Public Property BorderColor As Color
        Get
            Return m_Border
        End Get
        Set(value As Color)
            m_Border = value : Invalidate()
        End Set
    End Property
    ''' <summary>Corner radius in pixels; 0 gives square corners.</summary>
    <DefaultValue(0)>
    Public Property Curvature As Integer
        Get
            Return m_Curvature
        End Get
        Set(value As Integer)
            ' Negative radii are stored as 0, so setting -5 gives square corners.
            m_Curvature = Math.Max(0, value) : Invalidate()
        End Set
    End Property
    <DefaultValue(CornerCurveMode.All)>
    Public Property CurveMode As CornerCurveMode
        Get
            Return m_CurveMode
        End Get
        Set(value As CornerCurveMode)
            m_CurveMode = value : Invalidate()
        End Set
    End Property
    <DefaultValue(LinearGradientMode.None)>
    Public Property GradientMode As LinearGradientMode
        Get
            Return m_Gradient
        End Get
        Set(value As LinearGradientMode)
            m_Gradient = value : Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' One pixel is taken off the width and height so the pen's right and bottom edges stay
        ' inside the client area: a 100 x 50 panel gives the rectangle 0, 0, 99, 49.
        Dim r As New Rectangle(0, 0, Width - 1, Height - 1)
        ' A panel 1 pixel or less across has nothing to paint, and returning here also keeps a
        ' zero-sized rectangle away from the brush and path code.
        If r.Width <= 0 OrElse r.Height <= 0 Then Return
        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
        Using p As GraphicsPath = Outline(r)
            Dim b As Brush
            If m_Gradient = LinearGradientMode.None Then
                b = New SolidBrush(m_Fill)
            Else
                ' Subtracting 1 maps Horizontal (1) here to Drawing2D Horizontal (0), and the same
                ' for the others. The gradient spans r, running from FillColor on one side to
                ' FillColor2 on the other.
                b = New LinearGradientBrush(r, m_Fill, m_Fill2, CType(m_Gradient - 1, Drawing2D.LinearGradientMode))
            End If
            e.Graphics.FillPath(b, p)
            b.Dispose()
            Using pen As New Pen(m_Border)
                e.Graphics.DrawPath(pen, p)
            End Using
        End Using
    End Sub

    Private Function Outline(r As Rectangle) As GraphicsPath
        Dim p As New GraphicsPath
        ' d is the side of each arc's bounding square, which is twice the radius, capped by the
        ' shorter side so the arcs fit. For example, Curvature 30 on a 99 x 49 rectangle gives
        ' Min(60, 49) = 49.
        Dim d As Integer = Math.Min(m_Curvature * 2, Math.Min(r.Width, r.Height))
        If d <= 0 OrElse m_CurveMode = CornerCurveMode.None Then
            p.AddRectangle(r)
            Return p
        End If
        ' The corners go clockwise from top left. Each one adds a 90-degree arc or, if unselected,
        ' a zero-length line at the corner point. The path joins consecutive pieces with straight
        ' lines, so those joins form the top, right and bottom sides, and an unselected corner
        ' stays square.
        If (m_CurveMode And CornerCurveMode.TopLeft) <> 0 Then p.AddArc(r.X, r.Y, d, d, 180, 90) Else p.AddLine(r.X, r.Y, r.X, r.Y)
        If (m_CurveMode And CornerCurveMode.TopRight) <> 0 Then p.AddArc(r.Right - d, r.Y, d, d, 270, 90) Else p.AddLine(r.Right, r.Y, r.Right, r.Y)
        If (m_CurveMode And CornerCurveMode.BottomRight) <> 0 Then p.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90) Else p.AddLine(r.Right, r.Bottom, r.Right, r.Bottom)
        If (m_CurveMode And CornerCurveMode.BottomLeft) <> 0 Then p.AddArc(r.X, r.Bottom - d, d, d, 90, 90) Else p.AddLine(r.X, r.Bottom, r.X, r.Bottom)
        ' Closing the figure draws the left side, from the bottom-left piece back to the top-left
        ' one.
        p.CloseFigure()
        Return p
    End Function
End Class
