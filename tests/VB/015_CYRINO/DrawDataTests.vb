Imports System.Drawing
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.DesignSurface.Drawing.Common
Imports CYRINO.GraphicObjects

Namespace CYRINO015
    ''' <summary>
    ''' The DrawData tests share the CYRINO015 collection with the design surface tests, so they
    ''' never run in parallel.
    ''' </summary>
    <Collection("CYRINO015")>
    Public Class DrawDataTests
        ''' <summary>
        ''' Writes the vertex count (values \ 3) as an Int32, then every value as a Single, and
        ''' rewinds the stream for reading. Nine values give a count of 3; no values give a count of
        ''' 0.
        ''' </summary>
        Private Shared Function Vertices(ParamArray xyz As Single()) As BinaryReader
            Dim ms As New MemoryStream
            Dim bw As New BinaryWriter(ms)
            bw.Write(xyz.Length \ 3)
            For Each v In xyz : bw.Write(v) : Next
            ms.Position = 0
            Return New BinaryReader(ms)
        End Function

        <Fact>
        Public Sub ViewSystemProjectsTheVerticesAndMapsThemToTheViewport()
            Dim dd As New DrawData(True)
            dd.CollectionPolygon.AddSingleFromStream(Vertices(1, 2, 0, 3, 4, 0, 5, 6, 5), &HFF, 1, 0, False, 0, 1, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
            Dim vs As New ViewSystem With {.HorizontalAngle = 90, .VerticalAngle = 0, .ScaleFactor = 2, .VPCenter = Assign2D(10, 5)}
            dd.ViewSystem3D = vs
            dd.UpdateViewSystem(Rectangle.Empty)
            Dim pts = dd.CollectionPolygon.PolygonCollection(0).DrawingPoints
            ' Turned 90 degrees, (x, y) projects to (-y, x): (1, 2) to (-2, 1), then ((-2 + 10) * 2, (1 - 5) * -2).
            Assert.Equal(16.0F, pts(0).X, 3)
            Assert.Equal(8.0F, pts(0).Y, 3)
            Assert.Equal(Color.Red.ToArgb(), dd.CollectionPolygon.PolygonCollection(0).Linecolor.ToArgb())
        End Sub

        <Fact>
        Public Sub AClippingRegionCutsLinesAtItsEdgeAndOpensCutPolygons()
            Dim dd As New DrawData(True)
            ' A horizontal line from x -50 to 50 at y 50.
            dd.CollectionPolyline.AddLine(Assign3D(-50, 50, 0), Assign3D(50, 50, 0), Color.Black, 1, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
            dd.CollectionPolygon.AddSingleFromStream(Vertices(-20, 20, 0, 20, 20, 0, 20, 80, 0, -20, 80, 0), 0, 1, 0, False, 0, 2, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
            ' With VPCenter (0, 100), y is mapped to (y - 100) × -1, so y 50 stays at 50 and x is
            ' kept.
            dd.ViewSystem3D = New ViewSystem With {.HorizontalAngle = 0, .VerticalAngle = 0, .VPCenter = Assign2D(0, 100)}
            dd.UpdateViewSystem(New Rectangle(0, 0, 100, 100))
            ' Clipped to the 0 to 100 viewport, the line starts at x 0 instead of -50.
            Assert.Equal({New PointF(0, 50), New PointF(50, 50)}, dd.CollectionPolyline.PolylineCollection(0).DrawingPoints)
            ' The square spans x -20 to 20, crosses the left edge, and is therefore drawn as an
            ' open, broken outline.
            Assert.True(dd.CollectionPolygon.PolygonCollection(0).isBrokenLine)
            Assert.Equal(1, dd.CollectionPolyline.NumberPolylineCollections)
            ' The geometry count covers both the line and the square.
            Assert.Equal(2, dd.GeometryCount)
        End Sub

        <Fact>
        Public Sub APolygonBackInsideTheClipIsDrawnClosedAgain()
            Dim dd As New DrawData(True)
            dd.CollectionPolygon.AddSingleFromStream(Vertices(-20, 20, 0, 20, 20, 0, 20, 80, 0, -20, 80, 0), 0, 1, 0, False, 0, 2, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
            Dim vs As New ViewSystem With {.HorizontalAngle = 0, .VerticalAngle = 0, .VPCenter = Assign2D(0, 100)}
            dd.ViewSystem3D = vs
            dd.UpdateViewSystem(New Rectangle(0, 0, 100, 100))
            ' The view system is assigned again before the second update with the wider rectangle.
            dd.ViewSystem3D = vs
            dd.UpdateViewSystem(New Rectangle(-50, 0, 150, 100))
            ' Once the clip runs from x -50, the whole square is inside again and it is no longer
            ' broken.
            Assert.False(dd.CollectionPolygon.PolygonCollection(0).isBrokenLine)
        End Sub

        <Fact>
        Public Sub AnImageWithNoVerticesLoadsAndTakesAViewUpdate()
            Dim dd As New DrawData(True)
            ' Vertices() writes a count of 0, so the image has no points at all.
            dd.CollectionImage.AddImageFromStream(New Bitmap(4, 4), 0, Vertices())
            dd.ViewSystem3D = New ViewSystem
            dd.UpdateViewSystem(Rectangle.Empty)
            Assert.Equal(1, dd.CollectionImage.ItemCount)
        End Sub

        <Fact>
        Public Sub CloneLeavesTheOriginalsCollectionsOnItsOwnViewSystem()
            Dim dd As New DrawData(True)
            dd.ViewSystem3D = New ViewSystem
            Dim c = DirectCast(dd.Clone(), DrawData)
            ' The original's collections still refer to its own view system after cloning, not to
            ' the clone's.
            Assert.Same(dd.ViewSystem3D, dd.CollectionPolygon.ViewSystem3D)
            Assert.Same(dd.ViewSystem3D, dd.CollectionText.ViewSystem3D)
            Assert.Same(c.ViewSystem3D, c.CollectionPolygon.ViewSystem3D)
        End Sub

        <Fact>
        Public Sub PlainTextStartsANewLineAtEachBreakAndACloneKeepsEveryLine()
            Dim tc As New UDT_TextCollection
            Dim font As New Font("Verdana", 10)
            Using bmp As New Bitmap(10, 10), g = Graphics.FromImage(bmp)
                ' Both the CR-LF pair and the lone CR start new lines, giving three lines.
                tc.AddPlainText("ab" & vbCrLf & "cd" & vbCr & "ef", New Rectangle(0, 0, 300, 100), font, Color.Black, Enums.TextAlignments.Left, Enums.VerticalAlignments.Near, 0, 0, g)
                Assert.Equal({"ab", "cd", "ef"}, tc.TextCollection(0).s_Text)
                Dim copy = DirectCast(tc.Clone(), UDT_TextCollection).TextCollection(0)
                Assert.Equal({"ab", "cd", "ef"}, copy.s_Text)
                Assert.Equal(tc.TextCollection(0).Points2D.Select(Function(p) p.Y), copy.Points2D.Select(Function(p) p.Y))
                Dim dd As New DrawData(False) With {.CollectionText = tc}
                Dim lines = DirectCast(dd.Clone(), DrawData).CollectionText.TextCollection(0).Points2D
                ' From the second point on, cloning the whole DrawData keeps each line's Y the
                ' same as cloning the text collection alone.
                Assert.Equal(copy.Points2D.Skip(1).Select(Function(p) p.Y), lines.Skip(1).Select(Function(p) p.Y))
                ' A lone LF also breaks lines: three lines make three font heights.
                Assert.Equal(CSng(font.Height * 3), tc.GetTextHeight("ab" & vbLf & "cd" & vbCr & "ef", g, font, 300, 100))
            End Using
        End Sub

        <Fact>
        Public Sub PointsStillDrawAfterABinarySaveAndLoad()
            Dim dd As New DrawData(False)
            dd.CollectionPoint.AddSingle(New Point(80, 20), Color.Green, 9, Enums.PointStyles.Point, 1)
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            ' A binary formatter round trip must keep the point drawable.
            Dim ms As New MemoryStream : bf.Serialize(ms, dd) : ms.Position = 0
            Dim dd2 = DirectCast(bf.Deserialize(ms), DrawData)
            Using bmp As New Bitmap(150, 120), g = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                dd2.Draw(g, 0, 0)
                Assert.Equal(Color.Green.ToArgb(), bmp.GetPixel(80, 20).ToArgb())
            End Using
        End Sub

        <Fact>
        Public Sub LoadGeometryFileReachesTheLoaderOfVisualObjectsByName()
            Dim dd As New DrawData(True)
            dd.CollectionPolyline.AddLine(New Point(0, 0), New Point(5, 5), Color.Black, 1, 0)
            Dim f As String = Path.GetTempFileName()
            ' The file holds only the Int32 3.
            File.WriteAllBytes(f, BitConverter.GetBytes(3))
            ' Module type 3 is none of project, source or result: the loader clears the drawing and reads no more.
            Assert.True(dd.LoadGeometryFile(f))
            Assert.Equal(0, dd.CollectionPolyline.ItemCount)
            ' A missing file makes the load return False.
            Assert.False(dd.LoadGeometryFile(f & ".missing"))
            File.Delete(f)
        End Sub

        <Fact>
        Public Sub DrawPaintsShapesPointsAndTextButSkipsHiddenLayers()
            Dim dd As New DrawData(False)
            dd.CollectionPolygon.AddRectangle(New Rectangle(10, 10, 30, 30), Color.Blue, 1, Enums.FillStyles.Fill, Color.Blue, 255)
            dd.CollectionPoint.AddSingle(New Point(80, 20), Color.Green, 9, Enums.PointStyles.Point, 1)
            Dim layers As New VSLLayers
            Using bmp As New Bitmap(150, 120), g = Graphics.FromImage(bmp)
                dd.CollectionText.AddPlainText("Tx", New Rectangle(60, 60, 60, 30), New Font("Verdana", 14), Color.Black, Enums.TextAlignments.Left, Enums.VerticalAlignments.Near, 0, 0, g)
                g.Clear(Color.White)
                dd.Draw(g, 0, 0)
                ' The blue filled rectangle covers (25, 25).
                Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(25, 25).ToArgb())
                Assert.Equal(Color.Green.ToArgb(), bmp.GetPixel(80, 20).ToArgb())
                ' Some dark text pixel must lie along y 70 between x 60 and 89.
                Assert.True(Enumerable.Range(60, 30).Any(Function(x) bmp.GetPixel(x, 70).R < 128))
                g.Clear(Color.White)
                ' Hiding the Illustration layer is expected to drop the rectangle from the
                ' drawing.
                layers.m_LayersList.First(Function(l) l.Type = DrawData.LayerTypes.Illustration).Visible = False
                dd.Draw(g, 0, 0, EnableDrawingLayers:=True, Layers:=layers)
                Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(25, 25).ToArgb())
                g.TranslateTransform(5, 5)
                Dim fresh As New DrawData(False)
                ' Drawing an empty DrawData at scale 0 must leave the graphics transform's offset
                ' of 5 in place.
                fresh.Draw(g, 0, 0, scale:=0)
                Assert.Equal(5.0F, g.Transform.OffsetX)
            End Using
        End Sub
    End Class
End Namespace
