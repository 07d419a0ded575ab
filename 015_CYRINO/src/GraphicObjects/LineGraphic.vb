Namespace GraphicObjects
    ''' <summary>
    ''' A plain line from StartPoint to EndPoint with the callout's colour, width and start cap, but
    ''' no caption box.
    ''' </summary>
    <Serializable()> Public Class LineGraphic
        Inherits LineCalloutGraphic

        Public Sub New()
            MyBase.New()
            LineCap_Starting = Enums.PointStyles.Point
        End Sub

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Line"
            End Get
        End Property

        ''' <summary>Draws in coordinates relative to the corner the two points span, as the callout does.</summary>
        Public Overrides Sub Draw(g As Graphics)
            DrawData.Clear()
            DrawData.SetUpAntiAlias()
            Dim orig As New Point(Math.Min(m_point1.X, m_Point2.X), Math.Min(m_point1.Y, m_Point2.Y))
            Dim pt1 As New Point(m_point1.X - orig.X, m_point1.Y - orig.Y)
            Dim pt2 As New Point(m_Point2.X - orig.X, m_Point2.Y - orig.Y)
            DrawData.CollectionPolyline.AddLine(pt1, pt2, m_lineColor, m_lineWidth, 0)
            DrawData.CollectionPoint.AddSingle(pt1, m_lineColor, 8, m_EndCap1, m_lineWidth, -1)
            DrawData.Draw(g, Me.X, Me.Y, False, False, 1, False, False, New Rectangle(0, 0, 0, 0), False, Nothing)
            m_CaptionRectangle = Rectangle.Empty
        End Sub
    End Class
End Namespace
