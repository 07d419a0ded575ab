' An abstract base for line-shaped drawing objects, defined by a start point and an end point
' rather than by a box. Each endpoint is kept twice: once in absolute surface coordinates, and
' once as an offset from the container origin that TranslateOutContainer returns. The StartPoint
' and EndPoint setters snap the point and refresh that offset. SetSizeFromContainerMove later
' rebuilds both endpoints from the offsets, so the line travels with its container. X and Y report
' the top-left corner of the box spanned by the endpoints, and hit testing works on either the
' stroke or the bounding box.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Namespace GraphicObjects
    <Serializable()> Public MustInherit Class BaseLine
        Inherits GraphicObject
        ''' <summary>
        ''' The default line runs 120 pixels to the right of the origin. The two in-container fields
        ''' start equal to the absolute points and must be updated together with them, because
        ''' container moves rely on the in-container values.
        ''' </summary>
        Protected m_point1 As Point = New Point(0, 0)
        Protected m_Point2 As Point = New Point(120, 0)
        Protected m_point1inContainer As Point = New Point(0, 0)
        Protected m_Point2inContainer As Point = New Point(120, 0)

        'Help us draw a little label that accompanies the dimension to show an offset information
        Protected m_CaptionAttach As Point
        Protected m_CaptionRectangle As Rectangle

        <CategoryAttribute("Object"),
         BrowsableAttribute(False),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DescriptionAttribute("")>
        Public Property CaptionRectangle() As Rectangle
            Get
                Return m_CaptionRectangle
            End Get
            Set(ByVal value As Rectangle)
                m_CaptionRectangle = value
            End Set
        End Property
        ''' <summary>
        ''' The point is tested against the caption rectangle exactly as stored, so the result
        ''' depends on m_CaptionRectangle already holding current surface coordinates.
        ''' </summary>
        Public Overridable Function CaptionHitTest(ByVal pt As Point, ByVal Zoom As Single) As Boolean
            Dim _Matrix As New System.Drawing.Drawing2D.Matrix
            Dim Path As New System.Drawing.Drawing2D.GraphicsPath
            Path.AddRectangle(m_CaptionRectangle)
            Path.Transform(_Matrix)
            If Path.IsVisible(pt) Then
                Return True
            Else
                Return False
            End If
        End Function
        <CategoryAttribute("Position"),
     BrowsableAttribute(True),
    DefaultValueAttribute("True"),
    ReadOnlyAttribute(False),
    BindableAttribute(False),
    DesignOnly(False),
    DescriptionAttribute("Line starting location."),
    DisplayName("Start Point")>
        Public Overridable Property StartPoint() As Point
            Get
                Return m_point1
            End Get
            Set(ByVal value As Point)
                ' Both coordinates are snapped through the design surface. If that call throws,
                ' the unsnapped value is kept, so assigning a point never fails here.
                Try
                    m_point1 = New Point(DesignSurface.Surface.FindSnap(value.X), DesignSurface.Surface.FindSnap(value.Y))
                Catch ex As Exception
                    m_point1 = value
                End Try
                ' The offset is taken from the snapped point. For example, a start of (150,80)
                ' inside a container whose origin is (100,50) stores (50,30).
                Dim Original As Point = TranslateOutContainer() 'only get it once
                m_point1inContainer.X = m_point1.X - Original.X
                m_point1inContainer.Y = m_point1.Y - Original.Y
            End Set
        End Property
        <CategoryAttribute("Position"),
        BrowsableAttribute(True),
        DefaultValueAttribute("True"),
        ReadOnlyAttribute(False),
        BindableAttribute(False),
        DesignOnly(False),
        DescriptionAttribute("Line end location."),
       DisplayName("End Point")>
        Public Overridable Property EndPoint() As Point
            Get
                Return m_Point2
            End Get
            Set(ByVal value As Point)
                ' Same snap-or-fallback rule as StartPoint.
                Try
                    m_Point2 = New Point(DesignSurface.Surface.FindSnap(value.X), DesignSurface.Surface.FindSnap(value.Y))
                Catch ex As Exception
                    m_Point2 = value
                End Try
                Dim Original As Point = TranslateOutContainer() 'only get it once
                m_Point2inContainer.X = m_Point2.X - Original.X
                m_Point2inContainer.Y = m_Point2.Y - Original.Y

            End Set
        End Property
        <CategoryAttribute("Position"),
     BrowsableAttribute(False),
    DefaultValueAttribute("True"),
    ReadOnlyAttribute(False),
    BindableAttribute(False),
    DesignOnly(False),
    DescriptionAttribute("Set position from the left edge")>
        Public Overrides Property X() As Single
            Get
                ' The left edge is the smaller X of the two endpoints, whichever one it belongs
                ' to. For example, start (200,10) and end (80,40) give X = 80.
                Return IIf(StartPoint.X < EndPoint.X, StartPoint.X, EndPoint.X)
            End Get
            Set(ByVal value As Single)
                ' Setting X stores m_X and its container offset only. Neither endpoint moves, so
                ' the getter keeps reporting the endpoints' minimum.
                m_X = value
                Dim NewValue As Single = TranslateOutContainer.X
                m_XinContainer = m_X - NewValue
            End Set
        End Property


        <CategoryAttribute("Position"),
    BrowsableAttribute(False),
   DefaultValueAttribute("True"),
   ReadOnlyAttribute(False),
   BindableAttribute(False),
    DesignOnly(False),
   DescriptionAttribute("Set position from the top edge")>
        Public Overrides Property Y() As Single
            Get
                ' The top edge is the smaller Y of the endpoints. With the same example it is 10.
                Return IIf(StartPoint.Y < EndPoint.Y, StartPoint.Y, EndPoint.Y)
            End Get
            Set(ByVal value As Single)
                m_Y = value
                Dim NewValue As Single = Me.TranslateOutContainer.Y
                m_YinContainer = m_Y - NewValue
            End Set
        End Property
        Protected Sub New()
            'default constructor
        End Sub

        ''' <summary>
        ''' The start point is assigned before the end point. Each setter snaps its own point and
        ''' recomputes its own offset on its own.
        ''' </summary>
        Public Overloads Sub SetPosition(ByVal StartValue As Point, ByVal EndValue As Point)
            StartPoint = StartValue
            EndPoint = EndValue
        End Sub

        Public Overrides Function HitTest(pt As Point) As GraphicObject
            ' A 20-pixel pen widens the hit area to about 10 pixels on each side of the line, so a
            ' thin or zero-width stroke can still be clicked.
            Using _path As New System.Drawing.Drawing2D.GraphicsPath, _matrix As New System.Drawing.Drawing2D.Matrix, _pen As New Pen(Color.Black, 20)

                _path.AddLine(StartPoint, EndPoint)

                _path.Transform(_matrix)
                If _path.IsOutlineVisible(pt, _pen) Then
                    Return Me
                End If
            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' Hits only when the line's whole bounding box lies inside rect, so a marquee selection
        ''' must enclose both endpoints. For a horizontal line the box has zero height.
        ''' </summary>
        Public Overrides Function HitTest(rect As Rectangle) As GraphicObject
            Using _path As New System.Drawing.Drawing2D.GraphicsPath, _matrix As New System.Drawing.Drawing2D.Matrix

                _path.AddLine(StartPoint, EndPoint)
                _path.Transform(_matrix)
                Dim r As Rectangle = Rectangle.Round(_path.GetBounds)

                If rect.Contains(r) Then
                    Return Me
                End If
            End Using

            Return Nothing
        End Function

        Public Overrides Sub CreateGripperSet()
            ' The list is cleared first so that repeated calls do not duplicate grips. A line gets
            ' two grips, one for each endpoint.
            GripperItems.Clear()
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Move_Start))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Move_End))
        End Sub

        ''' <summary>
        ''' NewPT is the container's new origin in absolute coordinates.
        ''' </summary>
        Public Overrides Sub SetSizeFromContainerMove(ByVal NewPT As Point)
            'Coordinates are in the container System ... not absolute
            SetPosition(New Point(NewPT.X + m_XinContainer, NewPT.Y + m_YinContainer))
            Dim Original As Point = Me.TranslateOutContainer

            ' Each endpoint is rebuilt from its stored offset. For example, moving the origin to
            ' (300,200) with offsets (50,30) and (170,30) gives a start of (350,230) and an end of
            ' (470,230). The setters then snap the points again and refresh the offsets.
            StartPoint = New Point(NewPT.X + m_point1inContainer.X, NewPT.Y + m_point1inContainer.Y)
            EndPoint = New Point(NewPT.X + m_Point2inContainer.X, NewPT.Y + m_Point2inContainer.Y)
        End Sub

    End Class
End Namespace
