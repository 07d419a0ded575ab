Imports System.Drawing
Imports System.Drawing.Imaging
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class ImageExportTests
        <Fact>
        Public Sub SaveToFileWritesEachBitmapFormatAtPageSize()
            Dim ds As New TestSurface()
            ds.Place(New LabelGraphic With {.Text = "Export"}, 20, 20)
            Dim su As New SaveAsUtility
            ' Each extension is paired with the format the written file must decode as, compared
            ' by the format's GUID.
            For Each pair In {Tuple.Create(".bmp", ImageFormat.Bmp), Tuple.Create(".png", ImageFormat.Png), Tuple.Create(".gif", ImageFormat.Gif), Tuple.Create(".jpg", ImageFormat.Jpeg)}
                Dim f As String = ds.WorkingDirectory & "page" & pair.Item1
                Assert.True(su.SaveToFile(ds, f))
                Using img = Image.FromFile(f)
                    Assert.Equal(pair.Item2.Guid, img.RawFormat.Guid)
                    ' Every format is expected at the same 1100 by 850 pixel page size.
                    Assert.Equal(New Size(1100, 850), img.Size)
                End Using
            Next
            ' An extension outside the four bitmap formats makes SaveToFile return False.
            Assert.False(su.SaveToFile(ds, ds.WorkingDirectory & "page.txt"))
        End Sub

        <Fact>
        Public Sub ToImageDrawsTheItemsHighResKeepsPixelsAt600DpiAndThumbnailsFit()
            Dim ds As New TestSurface()
            ' An empty label with a solid red fill, so a pixel inside it is pure fill colour with
            ' no text drawn over it.
            Dim lbl = ds.Place(New LabelGraphic With {.Text = "", .FillColor = Color.Red, .FillStyle = Enums.FillStyles.Fill}, 100, 100)
            Dim su As New SaveAsUtility
            Using img = DirectCast(su.ToImage(ds), Bitmap)
                Assert.Equal(Color.Red.ToArgb(), img.GetPixel(110, 110).ToArgb())
                ' A point outside every item shows the white page background.
                Assert.Equal(Color.White.ToArgb(), img.GetPixel(5, 5).ToArgb())
            End Using
            Using hi = su.ToHighResImage(ds)
                Assert.Equal(600.0F, hi.HorizontalResolution)
                ' The high-resolution image is tagged 600 dpi but keeps the page's 1100-pixel
                ' width.
                Assert.Equal(1100, hi.Width)
            End Using
            Using th = su.ToThumbNailImage(ds, 200)
                ' The thumbnail is 200 wide and keeps the page's shape: 200 × 850 / 1100 is about
                ' 154.5, which becomes 155.
                Assert.Equal(New Size(200, 155), th.Size)
            End Using
        End Sub
    End Class
End Namespace
