Imports CYRINO.GraphicObjects

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class SurfaceFileTests
        <Fact>
        Public Sub SaveToFileThenLoadFromFileKeepsTheItems()
            Dim ds As New TestSurface()
            ds.Place(New LabelGraphic With {.Text = "Hello"}, 40, 50)
            Dim f As String = ds.WorkingDirectory & "page.bin"
            ds.SaveToFile(f)
            Dim ds2 As New TestSurface()
            ds2.LoadFromFile(f)
            Dim lbl = DirectCast(ds2.Objects(0), LabelGraphic)
            Assert.Equal("Hello", lbl.Text)
            Assert.Equal(New Drawing.Point(40, 50), lbl.GetPosition())
            Assert.Same(ds2, lbl.DesignSurface)
            Render(lbl).Dispose()
        End Sub
    End Class
End Namespace
