Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.VisualObjects
Imports CYRINO.VisualObjects.DesignSurface.Drawing

Namespace CYRINO006
    ''' <summary>
    ''' The xUnit collection name is the same as IllustrationTests', so tests in the two classes do
    ''' not run in parallel with each other.
    ''' </summary>
    <Collection("CYRINO006")>
    Public Class GeometryFileTests
        <Fact>
        Public Sub LoadsAProjectAndAResultFileReportingProgress()
            ' Each run gets a new folder named with a GUID, so files from other runs cannot
            ' collide with this one.
            Dim dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "geo006_" & Guid.NewGuid().ToString("N"))).FullName
            Dim geo = Path.Combine(dir, "project.geo")
            GeoFileWriter.WriteRoom(geo, 20, 12, 9)
            Dim dd As New DrawData(True)
            Dim loader As New DrawDataFileOpen
            Dim steps As New List(Of String)
            AddHandler loader.StatusChanged, Sub(m, c, t) steps.Add(m)
            Dim zones As Illustration_CalcZones = Nothing
            ' zones is Nothing before the call and is read right after it, so a successful load
            ' has to hand back the calc zones through this argument.
            Assert.True(loader.LoadGeometryFile(dd, geo, zones, Nothing))
            Assert.Equal(1, zones.CalcZoneCount)
            Assert.Equal(7, dd.CollectionPolygon.ItemCount) ' 5 surfaces, the zone outline, the source footprint
            Assert.Contains("Geometry - Loading 1 sources...", steps)
            Assert.Contains(Enumerable.Range(0, dd.CollectionText.NumberTextCollections), Function(i) dd.CollectionText.TextCollection(i).s_Text.Contains("30.0"))

            Dim res = Path.Combine(dir, "result.geo")
            ' This writes a file of module type 2. It holds one colour &HFF record with its
            ' integer fields, followed by a single two-point shape from (0, 0, 0) to (5, 5, 0),
            ' which is expected to load as one polyline.
            Using g As New GeoFileWriter(res, 2)
                g.Ints(&HFF, 1, 0, 1) : g.Shape(0, 0, 0, 5, 5, 0)
            End Using
            Assert.True(dd.LoadGeometryFile(res)) ' the design surface reaches the loader by name
            Assert.Equal(1, dd.CollectionPolyline.ItemCount)
            ' A file that does not exist is expected to make the loader return False rather than
            ' throw.
            Assert.False(loader.LoadGeometryFile(dd, Path.Combine(dir, "none.geo"), Nothing, Nothing))
        End Sub
    End Class
End Namespace
