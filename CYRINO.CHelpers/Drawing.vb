Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Drawing
    ''' <summary>
    ''' Image helpers, called as CYRINO.CHelpers.Drawing.X.
    ''' </summary>
    Public Module ImageHelpers
        ''' <summary>
        ''' A new 32-bit copy of image with every pixel's alpha scaled by opacity (0 clear, 1 as is).
        ''' </summary>
        Public Function ChangeImageOpacity(ByVal image As Image, ByVal opacity As Single) As Bitmap
            Dim bmp As New Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb)
            Using g As Graphics = Graphics.FromImage(bmp), attr As New ImageAttributes
                Dim cm As New ColorMatrix With {.Matrix33 = opacity}
                attr.SetColorMatrix(cm, ColorMatrixFlag.Default, ColorAdjustType.Bitmap)
                g.DrawImage(image, New Rectangle(0, 0, bmp.Width, bmp.Height), 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attr)
            End Using
            Return bmp
        End Function
    End Module
End Namespace
