Namespace GraphicObjects
    Partial Public Class LineCalloutGraphic
        Protected m_lineColor As Color
        ''' <summary>
        ''' LineGraphic uses this width for both the line and its start-point marker.
        ''' </summary>
        Protected m_lineWidth As Integer
        Protected m_Dashed As Boolean
        ''' <summary>
        ''' Point style drawn at the first point. LineGraphic passes it with a marker size of 8.
        ''' </summary>
        Protected m_EndCap1 As Enums.PointStyles
        Protected m_RectH As Integer
        Protected m_Text As String
        Protected m_TextFont As Font
        Protected m_TextAlign As Enums.TextAlignments
        Protected m_TextColor As Color
        Protected m_FillColor As Color
        ''' <summary>Widest the caption box gets before its text wraps.</summary>
        Protected TextRectMaxWidth As Integer
    End Class
End Namespace
