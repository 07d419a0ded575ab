' Renders a design surface or a single graphic object to images and files. Metafiles are created
' against a device context borrowed from a temporary bitmap sized like the source, and then the
' content is printed into the metafile's Graphics. Raster exports print the surface onto a white
' bitmap. Thumbnails are scaled so that the longer side equals the requested width. SaveToFile
' picks the format from the file extension and shows a wait cursor until it returns.
Imports CYRINO.GraphicObjects

Namespace GraphicObjects.Utility
Public Class SaveAsUtility
    ''' <summary>
    ''' Writes the surface to Filename as a metafile and always returns True, since failures surface
    ''' as exceptions.
    ''' </summary>
    Public Function SaveAsMetafile(ds As DesignSurface.DesignSurface, Filename As String, emfType As System.Drawing.Imaging.EmfType) As Boolean
        Dim bmp As System.Drawing.Bitmap
        bmp = New System.Drawing.Bitmap(ds.SurfaceBounds.Width, ds.SurfaceBounds.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
        ' The bitmap's device context only provides a reference for the metafile's resolution and
        ' size, and is released before drawing starts.
        Dim hgraphic As IntPtr = grp.GetHdc()
        Dim met As New System.Drawing.Imaging.Metafile(Filename, hgraphic, emfType)
        grp.ReleaseHdc(hgraphic)
        grp.Dispose()
        ' Drawing through this Graphics records into the metafile, and disposing the metafile
        ' afterwards finishes the file on disk.
        grp = System.Drawing.Graphics.FromImage(met)
        grp.Clear(System.Drawing.Color.White)
        ds.PrintObjects(grp, 1.04)
        grp.Dispose()
        met.Dispose()
        bmp.Dispose()
        Return True
    End Function

    Public Function SaveAsMetafile(obj As GraphicObject, Filename As String, emfType As System.Drawing.Imaging.EmfType) As Boolean
        Dim bmp As System.Drawing.Bitmap
        bmp = New System.Drawing.Bitmap(CInt(obj.Width), CInt(obj.Height), Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
        Dim hgraphic As IntPtr = grp.GetHdc()
        Dim met As New System.Drawing.Imaging.Metafile(Filename, hgraphic, emfType)
        grp.ReleaseHdc(hgraphic)
        grp.Dispose()
        grp = System.Drawing.Graphics.FromImage(met)
        grp.Clear(System.Drawing.Color.White)
        obj.Print(grp)
        grp.Dispose()
        met.Dispose()
        bmp.Dispose()
        Return True
    End Function


    ''' <summary>
    ''' Same recording as the first overload, but the metafile is returned open, so the caller owns
    ''' it and must dispose it.
    ''' </summary>
    Public Function SaveAsMetafile(ds As DesignSurface.DesignSurface, emfType As System.Drawing.Imaging.EmfType, filename As String) As System.Drawing.Imaging.Metafile
        Dim bmp As System.Drawing.Bitmap
        bmp = New System.Drawing.Bitmap(ds.SurfaceBounds.Width, ds.SurfaceBounds.Height, Drawing.Imaging.PixelFormat.Format32bppArgb)
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
        Dim hgraphic As IntPtr = grp.GetHdc()
        Dim met As New System.Drawing.Imaging.Metafile(filename, hgraphic, emfType)
        grp.ReleaseHdc(hgraphic)
        grp.Dispose()
        grp = System.Drawing.Graphics.FromImage(met)
        grp.Clear(System.Drawing.Color.White)
        ds.PrintObjects(grp, 1.04)
        grp.Dispose()
        Return met
    End Function

    ''' <summary>
    ''' Renders the full surface bounds onto a white bitmap the same size as the surface.
    ''' </summary>
    Public Function ToImage(ds As DesignSurface.DesignSurface) As Image
        Dim width As Single = ds.SurfaceBounds.Width
        Dim height As Single = ds.SurfaceBounds.Height
        Dim tmpBitmap As System.Drawing.Bitmap
        tmpBitmap = New System.Drawing.Bitmap(CInt(width), CInt(height))
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpBitmap)
        grp.Clear(System.Drawing.Color.White)
        ds.PrintObjects(grp, 1.04)
        grp.Dispose()
        Return tmpBitmap
    End Function

    Public Function ToHighResImage(ds As DesignSurface.DesignSurface) As Image
        Dim width As Single = ds.SurfaceBounds.Width
        Dim height As Single = ds.SurfaceBounds.Height
        Dim tmpBitmap As System.Drawing.Bitmap
        tmpBitmap = New System.Drawing.Bitmap(CInt(width), CInt(height))
        ' Only the stored resolution changes, so the pixel size is still that of the surface.
        tmpBitmap.SetResolution(600, 600)
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpBitmap)
        grp.Clear(System.Drawing.Color.White)
        ds.PrintObjects(grp, 1.04)
        grp.Dispose()
        Return tmpBitmap
    End Function

    Public Function ToThumbNailImage(ds As DesignSurface.DesignSurface, ThumbWidth As Integer) As Image
        ' The surface is rendered at 96% of its size. For example, an 800x600 surface gives a
        ' 768x576 bitmap.
        Dim width As Single = CSng(ds.SurfaceBounds.Width * 0.96)
        Dim height As Single = CSng(ds.SurfaceBounds.Height * 0.96)
        Dim tmpBitmap As System.Drawing.Bitmap
        tmpBitmap = New System.Drawing.Bitmap(CInt(width), CInt(height))
        Dim grp As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(tmpBitmap)
        grp.Clear(System.Drawing.Color.White)
        ' Drawing-only-in-view is turned off so that objects outside the current view also reach
        ' the thumbnail, and then it is turned back on.
        ds.DrawOnlyInView = False
        ds.Objects.DrawObjects(grp)
        ds.DrawOnlyInView = True
        'Now that we have the largest bounds for the current objects set, create a bitmap
        'from this.
        Dim newWidth As Integer = ThumbWidth
        ' Keeps the aspect ratio with the width fixed. Using 768x576 and ThumbWidth 200 gives a
        ' height of 150. A portrait 576x768 instead fixes the height at 200 and gives a width of
        ' 150.
        Dim newheight As Integer = CInt(height / width * newWidth)
        If height > width Then
            newheight = ThumbWidth
            newWidth = CInt(width / height * newheight)
        End If
        Dim iu As New CYRINO.Imaging.ImagingUtility(tmpBitmap)
        Dim tmpThumb As Image = iu.CreateThumbNail(newWidth, newheight)
        Dim retBitmap As New Drawing.Bitmap(newWidth, newheight)
        Dim tmpGraphic As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(retBitmap)
        tmpGraphic.DrawImage(tmpThumb, 0, 0)
        ' Shrinks the rectangle by 2 so that the 1-pixel border and shadow fit inside the bitmap.
        Dim r As New System.Drawing.Rectangle(0, 0, tmpThumb.Width - 2, tmpThumb.Height - 2)

        Using borderPen As New System.Drawing.Pen(System.Drawing.Color.Black, 1)
            tmpGraphic.DrawRectangle(borderPen, r)
        End Using
        ds.DrawDropShadow(tmpGraphic, r)
        tmpThumb.Dispose()
        tmpThumb = Nothing
        grp.Dispose()
        tmpBitmap.Dispose()
        tmpGraphic.Dispose()

        Return retBitmap
    End Function


    ''' <summary>
    ''' Draws the zoom window twice in red on OrigImage itself: once scaled by the image-to-surface
    ''' width ratio, and once at surface coordinates. For example, a 200-wide image of an 800-wide
    ''' surface uses a ratio of 0.25.
    ''' </summary>
    Public Function AddZoomRectangeToImage(ds As DesignSurface.DesignSurface, ByRef OrigImage As Image) As Image
        Dim tmpG As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(OrigImage)
        Dim ratio As Single = CType(OrigImage.Width / ds.SurfaceBounds.Width, Single)
        Dim r1 As Rectangle = ds.ZoomWindowRectangle
        tmpG.DrawRectangle(Pens.Red, New Rectangle(CInt(r1.X * ratio), CInt(r1.Y * ratio), CInt(r1.Width * ratio), CInt(r1.Height * ratio)))
        tmpG.DrawRectangle(Pens.Red, r1)
        tmpG.Dispose()
        Return OrigImage
    End Function

    Public Function ToThumbNailImage(obj As GraphicObject, ThumbWidth As Integer) As Image
        Dim tmpBitmap As Bitmap = CType(obj.ToImage, Bitmap)
        Dim width As Single = tmpBitmap.Width
        Dim height As Single = tmpBitmap.Height
        'Now that we have the largest bounds for the current objects set, create a bitmap
        'from this.
        Dim newWidth As Integer = ThumbWidth
        Dim newheight As Integer = CInt(height / width * newWidth)
        If height > width Then
            newheight = ThumbWidth
            newWidth = CInt(width / height * newheight)
        End If
        Dim iu As New CYRINO.Imaging.ImagingUtility(tmpBitmap)
        Return iu.CreateThumbNail(newWidth, newheight)
    End Function

    Public Function SaveToFile(ds As DesignSurface.DesignSurface, FileName As String) As Boolean
        ' Lower-casing makes the extension match case-insensitive, so ".PNG" is treated as ".png".
        Dim Ext As String = LCase(System.IO.Path.GetExtension(FileName))
        Cursor.Current = Cursors.WaitCursor
        Select Case Ext
            Case ".bmp" : SaveImage(ToImage(ds), FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            Case ".png" : SaveImage(ToImage(ds), FileName, System.Drawing.Imaging.ImageFormat.Png)
            Case ".gif" : SaveImage(ToImage(ds), FileName, System.Drawing.Imaging.ImageFormat.Gif)
            Case ".jpg", ".jpeg" : SaveImage(ToImage(ds), FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
            Case ".emf" : SaveAsMetafile(ds, FileName, Drawing.Imaging.EmfType.EmfPlusDual)
            Case ".wmf" : SaveAsMetafile(ds, FileName, Drawing.Imaging.EmfType.EmfPlusDual)
            ' Unknown extensions write nothing, reset the cursor and return False.
            Case Else
                Cursor.Current = Cursors.Default
                Return False
        End Select
        Cursor.Current = Cursors.Default
        Return True
    End Function

    Private Shared Sub SaveImage(img As Image, FileName As String, format As System.Drawing.Imaging.ImageFormat)
        ' The Using block disposes the rendered image once it has been saved.
        Using img
            img.Save(FileName, format)
        End Using
    End Sub

    Public Function SaveToFile(obj As GraphicObject, FileName As String) As Boolean
        Dim Ext As String = LCase(System.IO.Path.GetExtension(FileName))
        Cursor.Current = Cursors.WaitCursor
        Select Case Ext
            Case ".bmp" : CType(obj.ToImage, Bitmap).Save(FileName, System.Drawing.Imaging.ImageFormat.Bmp)
            Case ".png" : CType(obj.ToImage, Bitmap).Save(FileName, System.Drawing.Imaging.ImageFormat.Png)
            Case ".gif" : CType(obj.ToImage, Bitmap).Save(FileName, System.Drawing.Imaging.ImageFormat.Gif)
            Case ".jpg", ".jpeg" : CType(obj.ToImage, Bitmap).Save(FileName, System.Drawing.Imaging.ImageFormat.Jpeg)
            ' Unlike the surface overload, an object saved as .emf is recorded with EmfOnly.
            Case ".emf" : SaveAsMetafile(obj, FileName, Drawing.Imaging.EmfType.EmfOnly)
            Case ".wmf" : SaveAsMetafile(obj, FileName, Drawing.Imaging.EmfType.EmfPlusDual)
            Case Else
                Cursor.Current = Cursors.Default
                Return False
        End Select
        Cursor.Current = Cursors.Default
        Return True
    End Function
End Class
End Namespace
