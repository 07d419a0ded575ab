''' <summary>
''' Defines the Output enumeration, whose two values, Graphis and SVGGraphics, are numbered 0 and 1.
''' </summary>
Public Class SVGManager

    Public Enum Output
        Graphis = 0
        SVGGraphics = 1
    End Enum

End Class
