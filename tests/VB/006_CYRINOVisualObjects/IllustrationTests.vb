Imports System.Drawing
Imports System.Windows.Forms
Imports CYRINO.VisualObjects.GraphicObjects
Imports CYRINO.VisualObjects.GraphicObjects.Editors
Imports Views = CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic.IllustrationViews

Namespace CYRINO006
    ''' <summary>
    ''' This class shares the "CYRINO006" collection with GeometryFileTests, so tests in the two
    ''' classes run one at a time, never in parallel.
    ''' </summary>
    <Collection("CYRINO006")>
    Public Class IllustrationTests
        ''' <summary>
        ''' Each surface gets its own new temp folder ending in a separator, so callers can append a
        ''' file name directly, as Room does with "project.geo".
        ''' </summary>
        Friend Shared Function NewSurface() As Global.CYRINO.DesignSurface.DesignSurface
            Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "vo006_" & Guid.NewGuid().ToString("N"))).FullName & Path.DirectorySeparatorChar
            Return New Global.CYRINO.DesignSurface.DesignSurface With {.WorkingDirectory = dir}
        End Function

        ''' <summary>A 20 × 12 × 9 room placed as a new drawing view, the way the Print Editor inserts one.</summary>
        Private Shared Function Room(ds As Global.CYRINO.DesignSurface.DesignSurface, view As Views) As IllustrationGraphic
            ' The graphic is added to the surface's Objects before its data loads. The steps then
            ' follow in a fixed order: load the file, update the filled symbols, set the view
            ' data, and rebuild the view system.
            GeoFileWriter.WriteRoom(ds.WorkingDirectory & "project.geo", 20, 12, 9)
            Dim ill As New IllustrationGraphic(view) With {.DesignSurface = ds}
            ds.Objects.Add(ill)
            ill.LoadDataSet(ds.WorkingDirectory & "project.geo", ill.CalcZones)
            ill.UpdateFilledSymbols(ill.DrawData)
            ill.SetViewData(ill.View)
            ill.UpdateViewSystem()
            Return ill
        End Function

        Private Shared Function DarkPixels(ill As IllustrationGraphic) As Integer
            Dim bmp As New Bitmap(1100, 850)
            Using g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                ill.Draw(g)
            End Using
            ' This samples every fourth pixel of every fourth row: 1100 * 850 \ 16 = 58437
            ' samples. For a sample i, x = i * 4 Mod 1100 and the row is (i * 4 \ 1100) * 4, so i
            ' = 275 gives x 0 on row 4. The result counts sampled pixels darker than half
            ' brightness on the white background.
            Return Enumerable.Range(0, 1100 * 850 \ 16).Count(Function(i) bmp.GetPixel(i * 4 Mod 1100, i * 4 \ 1100 * 4).GetBrightness() < 0.5)
        End Function

        <Fact>
        Public Sub DrawsThePlanThenAnElevationAndACustomView()
            Dim ds = NewSurface()
            Dim ill = Room(ds, Views.Plan)
            ' With a precision of 1, both values are rounded to one decimal place, so the
            ' width-to-height ratio must come to 1.5.
            Assert.Equal(21 / 14, ill.Width / ill.Height, 1) ' the room and its grid axis, 1 to the left and 2 in front
            Assert.Contains("Scale - 1"" = ", CType(ill.ObjectCollection(0), Global.CYRINO.VisualObjects.IllustratationGraphicLabel).ScaleText)
            Assert.True(DarkPixels(ill) > 100)
            Dim zone = ill.CalcZones.CalcZones(0).EntityID
            Assert.False(ill.CalcZones.isEntityPerp(zone))
            ' Switching to the north elevation gives a width of 21 (the room plus its axis) and a
            ' height of 9, the room's height.
            Assert.True(New IllustrationGraphicEditor(ill, ds).Command("view", False, Views.North))
            Assert.Equal(21 / 9, ill.Width / ill.Height, 1)
            Assert.True(ill.CalcZones.isEntityPerp(zone)) ' the level zone is seen edge-on
            Assert.True(DarkPixels(ill) > 100)
            Assert.Equal("North View", CType(ill.ObjectCollection(0), Global.CYRINO.VisualObjects.IllustratationGraphicLabel).Title)
            ' Setting a horizontal angle by hand leaves every named view, and View becomes Custom.
            ill.AngleHorizontal = 45
            Assert.Equal(Views.Custom, ill.View)
            Assert.True(DarkPixels(ill) > 100)
        End Sub

        <Fact>
        Public Sub UncheckingALayerInTheTreeHidesItsGeometry()
            Dim ds = NewSurface()
            ' The file nests layer 2, "Lines", inside layer 1, "Room". WriteRoom puts its polyline
            ' on layer 2 and the room polygons on layer 1, so unchecking the child node should
            ' hide only the polyline.
            File.WriteAllText(ds.WorkingDirectory & "Layers.xml", "<layers><layer id='1' name='Room' visible='true'><layer id='2' name='Lines' visible='true'/></layer></layers>")
            Dim ill = Room(ds, Views.Plan)
            Dim trv As New TreeView
            ill.UpdateTreeViewWithLayers(trv)
            Assert.Equal("Lines", trv.Nodes(0).Nodes(0).Text)
            trv.Nodes(0).Nodes(0).Checked = False
            ' The check box change takes effect only once it is copied back from the tree into
            ' DrawData.
            ill.UpdateLayersFromTreeview(trv)
            Dim lines = ill.DrawData.CollectionPolyline
            ' Single also makes sure exactly one polyline sits on layer 2.
            Assert.False(Enumerable.Range(0, lines.NumberPolylineCollections).Select(Function(i) lines.PolylineCollection(i)).Single(Function(p) p.LayerID = 2).Visible)
            Assert.True(ill.DrawData.CollectionPolygon.PolygonCollection(0).Visible)
        End Sub

        <Fact>
        Public Sub CropToANewViewAddsItAndMarksTheSection()
            Dim ds = NewSurface()
            Dim ill = Room(ds, Views.Plan)
            Dim ed As New IllustrationGraphicEditor(ill, ds)
            ' "crop2" turns the following drag into a crop that makes a new view. The mouse points
            ' are offsets from the illustration's position, from (50, 50) to (250, 200).
            ed.Command("crop2", False)
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)
            ed.MouseDown(e, New Point(CInt(ill.X) + 50, CInt(ill.Y) + 50))
            ed.MouseMove(e, New Point(CInt(ill.X) + 250, CInt(ill.Y) + 200))
            ed.MouseUp(e, New Point(CInt(ill.X) + 250, CInt(ill.Y) + 200))
            Assert.Equal(2, ds.Objects.Count)
            Dim cut = CType(ds.Objects(1), IllustrationGraphic)
            Assert.True(cut.CropData.isCropped)
            Assert.Equal("A", ill.CutSectionList.Single().Title)
            ill.RenderMode = IllustrationGraphic.RenderModes.RenderToBitmap
            ' "crop" crops the existing view in place rather than adding one, and it is run here
            ' with the view rendering to a bitmap.
            ed.Command("crop", False) ' in place, on a bitmap-mode view
            ed.MouseDown(e, New Point(CInt(ill.X) + 50, CInt(ill.Y) + 50))
            ed.MouseMove(e, New Point(CInt(ill.X) + 250, CInt(ill.Y) + 200))
            ed.MouseUp(e, New Point(CInt(ill.X) + 250, CInt(ill.Y) + 200))
            Dim bmp As New Bitmap(1100, 850)
            Using g = Graphics.FromImage(bmp)
                ill.Draw(g)
            End Using
            ' Every pixel is checked, and any pixel with red above 150 and green below 80 counts
            ' as red.
            Assert.DoesNotContain(Enumerable.Range(0, 1100 * 850).Select(Function(i) bmp.GetPixel(i Mod 1100, i \ 1100)), Function(c) c.R > 150 AndAlso c.G < 80) ' no red text over the view
        End Sub
    End Class
End Namespace
