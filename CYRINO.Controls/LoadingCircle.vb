Imports System.ComponentModel

''' <summary>
''' A busy spinner: NumberSpoke spokes from InnerCircleRadius to OuterCircleRadius around the
''' centre; while Active, the bright spoke moves one step every RotationSpeed milliseconds and the
''' spokes behind it fade.
''' </summary>
Public Class LoadingCircle
    Inherits Control

    ''' <summary>
    ''' Custom is the default; only MacOSX changes any values.
    ''' </summary>
    Public Enum StylePresets
        Custom
        MacOSX
    End Enum

    Private WithEvents m_Timer As New Timer
    Private m_Active As Boolean
    Private m_Color As Color = Color.DarkGray
    Private m_Inner As Integer = 8
    Private m_Outer As Integer = 10
    Private m_Spokes As Integer = 10
    Private m_Thickness As Integer = 4
    ''' <summary>
    ''' Index of the brightest spoke, always from 0 to m_Spokes - 1.
    ''' </summary>
    Private m_Step As Integer
    Private m_Preset As StylePresets = StylePresets.Custom

    Public Sub New()
        ' UserPaint with double buffering lets OnPaint draw everything without flicker.
        ' ResizeRedraw is needed because the centre depends on the size.
        ' SupportsTransparentBackColor allows a transparent BackColor.
        SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
        m_Timer.Interval = 100
    End Sub

    ''' <summary>True starts the rotation, False stops it.</summary>
    Public Property Active As Boolean
        Get
            Return m_Active
        End Get
        Set(value As Boolean)
            m_Active = value
            ' When inactive, the timer stops and OnPaint draws every spoke at a flat alpha of 80.
            m_Timer.Enabled = value
            Invalidate()
        End Set
    End Property
    Public Property Color As Color
        Get
            Return m_Color
        End Get
        Set(value As Color)
            m_Color = value : Invalidate()
        End Set
    End Property
    Public Property InnerCircleRadius As Integer
        Get
            Return m_Inner
        End Get
        Set(value As Integer)
            m_Inner = value : Invalidate()
        End Set
    End Property
    Public Property OuterCircleRadius As Integer
        Get
            Return m_Outer
        End Get
        Set(value As Integer)
            m_Outer = value : Invalidate()
        End Set
    End Property
    Public Property NumberSpoke As Integer
        Get
            Return m_Spokes
        End Get
        Set(value As Integer)
            ' At least one spoke is kept because the tick and OnPaint divide by m_Spokes.
            m_Spokes = Math.Max(1, value) : Invalidate()
        End Set
    End Property
    Public Property SpokeThickness As Integer
        Get
            Return m_Thickness
        End Get
        Set(value As Integer)
            m_Thickness = Math.Max(1, value) : Invalidate()
        End Set
    End Property
    ''' <summary>Milliseconds per step.</summary>
    Public Property RotationSpeed As Integer
        Get
            Return m_Timer.Interval
        End Get
        Set(value As Integer)
            ' A value of zero or less is ignored and the interval stays as it was.
            If value > 0 Then m_Timer.Interval = value
        End Set
    End Property
    ''' <summary>
    ''' MacOSX sets 12 thin spokes (radii 5 to 11, thickness 2); Custom keeps the values set.
    ''' </summary>
    Public Property StylePreset As StylePresets
        Get
            Return m_Preset
        End Get
        Set(value As StylePresets)
            m_Preset = value
            If value = StylePresets.MacOSX Then
                ' The fields are set directly, so there is one repaint. Choosing Custom afterwards
                ' does not restore the earlier values.
                m_Inner = 5 : m_Outer = 11 : m_Spokes = 12 : m_Thickness = 2
            End If
            Invalidate()
        End Set
    End Property

    Public Overrides Function GetPreferredSize(proposedSize As Size) As Size
        ' The size fits the outer radius plus the thickness on each side, plus one. With the
        ' defaults that is (10 + 4) * 2 + 1 = 29.
        Return New Size((m_Outer + m_Thickness) * 2 + 1, (m_Outer + m_Thickness) * 2 + 1)
    End Function

    Private Sub m_Timer_Tick(sender As Object, e As EventArgs) Handles m_Timer.Tick
        ' The step wraps around: with 10 spokes it goes from 9 back to 0.
        m_Step = (m_Step + 1) Mod m_Spokes
        Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim cx As Single = Width / 2.0F, cy As Single = Height / 2.0F
        For i As Integer = 0 To m_Spokes - 1
            ' The spoke at m_Step is brightest; each one behind it is fainter.
            Dim age As Integer = (m_Step - i + m_Spokes) Mod m_Spokes
            ' Integer division applies after the multiplication. With 10 spokes, age 0 gives 255
            ' and age 9 gives 255 - 1800 \ 10 = 75, so no spoke disappears entirely.
            Dim alpha As Integer = If(m_Active, 255 - age * 200 \ m_Spokes, 80)
            ' Angle 0 points right. Because screen y points down, increasing i runs clockwise, so
            ' the bright spoke turns clockwise.
            Dim a As Double = 2 * Math.PI * i / m_Spokes
            Using p As New Pen(Color.FromArgb(alpha, m_Color), m_Thickness)
                p.StartCap = Drawing2D.LineCap.Round : p.EndCap = Drawing2D.LineCap.Round
                e.Graphics.DrawLine(p, CSng(cx + m_Inner * Math.Cos(a)), CSng(cy + m_Inner * Math.Sin(a)), CSng(cx + m_Outer * Math.Cos(a)), CSng(cy + m_Outer * Math.Sin(a)))
            End Using
        Next
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The timer is disposed only on an explicit dispose, not from the finalizer.
        If disposing Then m_Timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
