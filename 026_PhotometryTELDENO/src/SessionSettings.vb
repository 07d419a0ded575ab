' Holds the colours and text brushes used when drawing graphs. Each colour property setter stores
' its value and calls UpDateColorScheme, which rebuilds the data-text and legend brushes from the
' current colours. Brushes therefore follow any change made through the properties. The public gc_
' fields can also be assigned directly, which rebuilds nothing. Of all the colours, only data-text
' and legend feed a brush.
Imports System.Drawing
Public Class SessionSettings
    Public gc_GridLine As Color = Color.LightGray
    ''' <summary>
    ''' Border, title, legend and data-text colours are protected, reachable from outside only
    ''' through the Color_ properties.
    ''' </summary>
    Protected gc_Border As Color = Color.FromArgb(132, 169, 255)
    Public gc_TopGrad As Color = Color.White
    Public gc_BottomGrad As Color = Color.White
    Public gc_TopGradWin As Color = Color.White
    Public gc_BottomGradWin As Color = Color.White
    Protected gc_TitleColor As Color = Color.FromArgb(0, 96, 191)
    Protected gc_LegendColor As Color = Color.FromArgb(0, 10, 32)
    Protected gc_DataText As Color = Color.FromArgb(0, 45, 149)

    ''' <summary>
    ''' Field initialisers run in declaration order, so both colours already hold their values here;
    ''' the constructor then rebuilds both brushes again.
    ''' </summary>
    Public Brush_Text As Brush = New SolidBrush(gc_DataText)
    Public Brush_Legend As Brush = New SolidBrush(gc_LegendColor)

    ''' <summary>
    ''' Replaces both brushes with new objects, so a brush fetched earlier keeps the old colour.
    ''' </summary>
    Public Sub UpDateColorScheme()
        Brush_Text = New SolidBrush(gc_DataText)
        Brush_Legend = New SolidBrush(gc_LegendColor)
    End Sub


    Public Property Color_Border As Color
        Get
            Color_Border = gc_Border
        End Get
        Set(value As Color)
            gc_Border = value
            UpDateColorScheme()
        End Set
    End Property

    ''' <summary>
    ''' Gridline and gradient colours feed no brush; their setters rebuild the two text brushes from
    ''' unchanged colours.
    ''' </summary>
    Public Property Color_Gridline As Color
        Get
            Color_Gridline = gc_GridLine
        End Get
        Set(value As Color)
            gc_GridLine = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_TextTitle As Color
        Get
            Color_TextTitle = gc_TitleColor
        End Get
        Set(value As Color)
            gc_TitleColor = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_TextLegend As Color
        Get
            Color_TextLegend = gc_LegendColor
        End Get
        Set(value As Color)
            gc_LegendColor = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_TextData As Color
        Get
            Color_TextData = gc_DataText
        End Get
        Set(value As Color)
            gc_DataText = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_TopGradient As Color
        Get
            Color_TopGradient = gc_TopGrad
        End Get
        Set(value As Color)
            gc_TopGrad = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_BottomGradient As Color
        Get
            Color_BottomGradient = gc_BottomGrad
        End Get
        Set(value As Color)
            gc_BottomGrad = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_TopGradientGrid As Color
        Get
            Color_TopGradientGrid = gc_TopGradWin
        End Get
        Set(value As Color)
            gc_TopGradWin = value
            UpDateColorScheme()
        End Set
    End Property

    Public Property Color_BottomGradientGrid As Color
        Get
            Color_BottomGradientGrid = gc_BottomGradWin
        End Get
        Set(value As Color)
            gc_BottomGradWin = value
            UpDateColorScheme()
        End Set
    End Property

    Sub New()
        UpDateColorScheme()
    End Sub
End Class
