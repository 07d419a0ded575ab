Imports CYRINO.GraphicObjects

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class SurfaceFileTests
        <Fact>
        Public Sub SaveToFileThenLoadFromFileKeepsTheItems()
            Dim ds As New TestSurface()
            ds.Place(New LabelGraphic With {.Text = "Hello"}, 40, 50)
            Dim f As String = ds.WorkingDirectory & "page.bin"
            ' The surface is written to a binary file and then read into a fresh surface.
            ds.SaveToFile(f)
            Dim ds2 As New TestSurface()
            ds2.LoadFromFile(f)
            Dim lbl = DirectCast(ds2.Objects(0), LabelGraphic)
            Assert.Equal("Hello", lbl.Text)
            Assert.Equal(New Drawing.Point(40, 50), lbl.GetPosition())
            ' The loaded label is attached to the surface that read it, not to the one that saved
            ' it.
            Assert.Same(ds2, lbl.DesignSurface)
            Render(lbl).Dispose()
        End Sub

        <Fact>
        Public Sub LoadFromFileReadsSavedItemsButRefusesAFileNamingAnotherType()
            Dim ds As New TestSurface()
            ds.Place(New ImageGraphic With {.Image = New Drawing.Bitmap(8, 8)}, 10, 10)
            Dim t = BoundTable(ds, "<dataset><row id='1'><a>Lamp</a><b>2</b></row></dataset>")
            Dim f As String = ds.WorkingDirectory & "page.bin"
            ds.SaveToFile(f)
            Dim ds2 As New TestSurface()
            ds2.LoadFromFile(f)
            Assert.Equal("Lamp", DirectCast(ds2.Objects(1), TableGraphic).Rows(0).Cells(0).Text)
            ' Giving the table a StringBuilder field value puts a type into the saved file that
            ' the loader will not accept.
            t.FieldValue = New Text.StringBuilder("x")
            ds.SaveToFile(f)
            Dim ex = Assert.Throws(Of ApplicationException)(Sub() ds2.LoadFromFile(f))
            ' LoadFromFile reports the refusal as an ApplicationException that wraps the
            ' SerializationException.
            Assert.IsType(Of Runtime.Serialization.SerializationException)(ex.InnerException)
        End Sub
    End Class
End Namespace
