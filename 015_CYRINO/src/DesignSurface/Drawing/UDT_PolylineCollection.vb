Imports CYRINO.DesignSurface.Drawing.Common
Imports System.IO
Namespace DesignSurface.Drawing
''' <summary>
''' Holds open polylines (lines and paths). Each one keeps its 3D points, their projection and the
''' points used for drawing; clipping splits a line into temporary pieces.
''' </summary>
<Serializable()> Public Class UDT_PolylineCollection
    Inherits UDT_BaseCollection
    Implements ICloneable

    ''' <summary>
    ''' Persistent lines come first in this list, followed by any temporary clip pieces.
    ''' ml_NumberCollections counts only the persistent lines, so every loop bounded by it skips the
    ''' pieces, while Draw walks the whole list.
    ''' </summary>
    Public mudt_Collection As New List(Of type_PolylineCollection)

    ''' <summary>
    ''' Each line keeps three sets of points: Points3D is the source, Points2D is its projection
    ''' (later mapped to the viewport in place), and DrawingPoints is what Draw renders.
    ''' </summary>
    <Serializable()> Public Class type_PolylineCollection
        Public Visible As Boolean
        Public LayerID As Integer
        Public EntityID As Integer
        Public EntityType As DrawData.EntityTypes
        Public LayerType As DrawData.LayerTypes
        Public LineStyle As LineStyles
        Public LineWidth As Integer
        Public LineColor As Color
        Public VerticesCount As Integer
        Public Points3D() As type_3D
        Public Points2D() As POINTAPI
        Public DrawingPoints() As PointF
        ''' <summary>
        ''' isTemporary marks a piece made by clipping. UpdateViewSystem3D removes all such pieces
        ''' at the start of each pass.
        ''' </summary>
        Public isTemporary As Boolean
        ''' <summary>
        ''' MemberwiseClone copies the scalar fields, and the arrays are then replaced so that the
        ''' clone shares no points with the original. Points2D is rebuilt from X and Y only, so
        ''' isVisible resets to True, and it must not be Nothing. DrawingPoints may be Nothing.
        ''' </summary>
        Public Function Clone() As type_PolylineCollection
            Dim p As type_PolylineCollection = DirectCast(MemberwiseClone(), type_PolylineCollection)
            p.Points3D = DirectCast(Points3D.Clone(), type_3D())
            p.Points2D = Points2D.Select(Function(q) New POINTAPI(q.X, q.Y)).ToArray()
            If DrawingPoints IsNot Nothing Then p.DrawingPoints = DirectCast(DrawingPoints.Clone(), PointF())
            Return p
        End Function
    End Class

    ''' <summary>
    ''' Allocates all three arrays with count entries and fills Points2D with new POINTAPIs so the
    ''' projection steps have objects to write into. A count of 0 gives empty arrays.
    ''' </summary>
    Private Function NewLine(color As Color, lineWidth As Integer, lineStyle As Integer, layerID As Integer, entityID As Integer, entityType As DrawData.EntityTypes, layerType As DrawData.LayerTypes, count As Integer) As type_PolylineCollection
        Dim p As New type_PolylineCollection With {.Visible = True, .LineColor = color, .LineWidth = lineWidth, .LineStyle = CType(lineStyle, LineStyles),
            .LayerID = layerID, .EntityID = entityID, .EntityType = entityType, .LayerType = layerType, .VerticesCount = count}
        ReDim p.Points3D(count - 1)
        ReDim p.Points2D(count - 1)
        ReDim p.DrawingPoints(count - 1)
        For i As Integer = 0 To count - 1
            p.Points2D(i) = New POINTAPI
        Next
        ' The counter is raised first, so the insert index equals the old count. The new line goes
        ' after the persistent lines and before any temporary pieces. Example: with 3 lines and 2
        ' pieces, the new line lands at index 3 and the pieces move to 4 and 5.
        ml_NumberCollections += 1
        ml_CurrentCollection = ml_NumberCollections - 1
        mudt_Collection.Insert(ml_CurrentCollection, p)
        Return p
    End Function

    ''' <summary>A line in page coordinates, drawable at once without a view update.</summary>
    Public Sub AddLine(pt1 As Point, pt2 As Point, color As Color, lineWidth As Integer, layer As Integer)
        AddLine(pt1.X, pt1.Y, pt2.X, pt2.Y, color, lineWidth, layer)
    End Sub
    ''' <summary>
    ''' Fills all three arrays directly from page coordinates, so Draw can render the line without
    ''' SetViewSystem3D or UpdateViewSystem3D.
    ''' </summary>
    Public Sub AddLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single, color As Color, lineWidth As Integer, layer As Integer)
        Dim p As type_PolylineCollection = NewLine(color, lineWidth, 0, layer, 0, DrawData.EntityTypes.none, DrawData.LayerTypes.Illustration, 2)
        p.Points3D(0) = Assign3D(x1, y1, 0) : p.Points3D(1) = Assign3D(x2, y2, 0)
        p.Points2D(0) = New POINTAPI(x1, y1) : p.Points2D(1) = New POINTAPI(x2, y2)
        p.DrawingPoints(0) = New PointF(x1, y1) : p.DrawingPoints(1) = New PointF(x2, y2)
    End Sub
    ''' <summary>A 3D line of a drawing; it is projected by SetViewSystem3D and UpdateViewSystem3D.</summary>
    Public Sub AddLine(pt1 As type_3D, pt2 As type_3D, color As Color, lineWidth As Integer, layerID As Integer, entityID As Integer, entityType As DrawData.EntityTypes, layerType As DrawData.LayerTypes)
        ' Only Points3D is set. Points2D and DrawingPoints stay at zero until SetViewSystem3D and
        ' then UpdateViewSystem3D run.
        Dim p As type_PolylineCollection = NewLine(color, lineWidth, 0, layerID, entityID, entityType, layerType, 2)
        p.Points3D(0) = pt1 : p.Points3D(1) = pt2
    End Sub
    ''' <summary>Reads a vertex count (Int32) and that many X, Y, Z singles.</summary>
    Public Function AddSingleFromStream(br As BinaryReader, Color As Long, LineWidth As Long, LineStyle As Integer, LayerID As Integer, EntityID As Integer,
                                        EntityType As DrawData.EntityTypes, Optional LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround) As Boolean
        ' Visual Basic evaluates arguments left to right, so the three ReadSingle calls below
        ' consume X, then Y, then Z in stream order.
        Dim count As Integer = UDT_PolygonCollection.ReadCount(br, 12)
        ' CInt throws an OverflowException if LineWidth does not fit in an Integer.
        Dim p As type_PolylineCollection = NewLine(ColorFromLong(Color), CInt(LineWidth), LineStyle, LayerID, EntityID, EntityType, LayerType, count)
        For h As Integer = 0 To count - 1
            p.Points3D(h) = Assign3D(br.ReadSingle, br.ReadSingle, br.ReadSingle)
        Next
        ' Returns True on every path that completes. A stream that ends early makes BinaryReader
        ' throw an EndOfStreamException instead.
        Return True
    End Function
    ''' <summary>Reads a line count (Int32) and then each line as AddSingleFromStream does.</summary>
    Public Function AddCollectionFromStream(br As BinaryReader, Color As Long, LineWidth As Long, LineStyle As Integer, LayerID As Integer, EntityID As Integer,
                                            EntityType As DrawData.EntityTypes, Optional LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround) As Boolean
        Dim count As Integer = UDT_PolygonCollection.ReadCount(br, 4)
        For k As Integer = 0 To count - 1
            AddSingleFromStream(br, Color, LineWidth, LineStyle, LayerID, EntityID, EntityType, LayerType)
        Next
        Return True
    End Function
    ''' <summary>Adds the first count polygons as open polylines.</summary>
    Public Function AddCollectionFromPolyLine(polygons() As type_Polygon, count As Integer, Color As Long, LineWidth As Long, LineStyle As Integer, LayerID As Integer, EntityID As Integer,
                                              EntityType As DrawData.EntityTypes, Optional LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround) As Boolean
        ' count must not exceed the length of polygons. Each polygon's udt_Vertex must hold at
        ' least l_NumberVertices points, or Array.Copy throws.
        For k As Integer = 0 To count - 1
            Dim p As type_PolylineCollection = NewLine(ColorFromLong(Color), CInt(LineWidth), LineStyle, LayerID, EntityID, EntityType, LayerType, polygons(k).l_NumberVertices)
            Array.Copy(polygons(k).udt_Vertex, p.Points3D, p.VerticesCount)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Projects Points3D into Points2D for the persistent lines only. It must run before each
    ''' UpdateViewSystem3D, which maps Points2D in place; running the update again without a fresh
    ''' projection would map points that are already mapped.
    ''' </summary>
    Public Overrides Sub SetViewSystem3D()
        For j As Integer = 0 To ml_NumberCollections - 1
            With mudt_Collection(j)
                For i As Integer = 0 To .VerticesCount - 1
                    .Points2D(i) = Convert3DtoLogicalCoordinate(.Points3D(i), mudt_ViewSystem)
                Next
            End With
        Next
    End Sub
    ''' <summary>
    ''' Maps the projected points to the viewport. With a clipping region, the parts of a line
    ''' outside it are cut off and each part inside becomes its own (temporary) piece.
    ''' </summary>
    Public Overrides Sub UpdateViewSystem3D(ClippingRegion As Rectangle, textCol As UDT_TextCollection)
        ' Drops the pieces from the previous pass first. Because the pieces sit after the
        ' persistent lines, indices 0 to ml_NumberCollections - 1 still refer to the persistent
        ' lines.
        mudt_Collection.RemoveAll(Function(p) p.isTemporary)
        For j As Integer = 0 To ml_NumberCollections - 1
            Dim line As type_PolylineCollection = mudt_Collection(j)
            For i As Integer = 0 To line.VerticesCount - 1
                line.Points2D(i) = MapToViewport(line.Points2D(i), mudt_ViewSystem)
            Next
            ' A clipping width of 0 means no clipping: the whole mapped line becomes
            ' DrawingPoints.
            If ClippingRegion.Width = 0 Then
                line.DrawingPoints = line.Points2D.Select(Function(q) New PointF(q.X, q.Y)).ToArray()
                Continue For
            End If
            ' Each run collects consecutive inside vertices, starting with the boundary crossing
            ' from the previous vertex and ending with the crossing to the next one whenever
            ' GetNewPoint finds them. Example: with A outside, B and C inside, D outside and E
            ' inside, the pieces are [AB cut, B, C, CD cut] and [DE cut, E]. A segment whose two
            ' ends both lie outside adds nothing.
            Dim pieces As New List(Of List(Of PointF))
            Dim run As List(Of PointF) = Nothing
            For i As Integer = 0 To line.VerticesCount - 1
                Dim pt As POINTAPI = line.Points2D(i)
                Dim inside As Boolean = PointIsInBounds(pt, ClippingRegion)
                Dim cut As New POINTAPI
                If inside Then
                    If run Is Nothing Then
                        run = New List(Of PointF)
                        pieces.Add(run)
                        If i > 0 AndAlso CoordHelper.GetNewPoint(line.Points2D(i - 1), pt, ClippingRegion, cut) Then run.Add(New PointF(cut.X, cut.Y))
                    End If
                    run.Add(New PointF(pt.X, pt.Y))
                Else
                    ' run is non-Nothing only after an inside vertex at an earlier index, so i - 1
                    ' is always valid here.
                    If run IsNot Nothing AndAlso CoordHelper.GetNewPoint(line.Points2D(i - 1), pt, ClippingRegion, cut) Then run.Add(New PointF(cut.X, cut.Y))
                    run = Nothing
                End If
            Next
            ' The first piece becomes the line's own DrawingPoints. With no pieces, the array is
            ' left empty, and Draw skips it.
            line.DrawingPoints = If(pieces.Count > 0, pieces(0).ToArray(), New PointF() {})
            ' Further pieces are appended as temporary clones. The outer loop is bounded by
            ' ml_NumberCollections, so these clones are not clipped again in this pass.
            For k As Integer = 1 To pieces.Count - 1
                Dim piece As type_PolylineCollection = line.Clone()
                piece.isTemporary = True
                piece.DrawingPoints = pieces(k).ToArray()
                mudt_Collection.Add(piece)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Walks every entry, including the temporary pieces. It skips hidden lines, lines with fewer
    ''' than two points (DrawLines needs at least two), and lines on hidden layers when layer
    ''' filtering is on.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics, ByVal isCropped As Boolean, ByVal cropRect As Rectangle, EnableDrawingLayers As Boolean, Layers As VSLLayers)
        For Each line As type_PolylineCollection In mudt_Collection
            If Not line.Visible OrElse line.DrawingPoints Is Nothing OrElse line.DrawingPoints.Length < 2 Then Continue For
            If EnableDrawingLayers AndAlso Not Layers.IsLayerVisible(line.LayerType) Then Continue For
            myPen.Color = line.LineColor
            myPen.Width = line.LineWidth
            ' The shared pen is reset to solid before SetPenStyle so that a dash style from the
            ' previous line does not carry over.
            myPen.DashStyle = Drawing2D.DashStyle.Solid
            myPen = SetPenStyle(myPen, line.LineStyle, ViewSystem3D.ScaleFactor)
            g.DrawLines(myPen, line.DrawingPoints)
        Next
    End Sub

    Public Overridable Sub Clear()
        ml_CurrentCollection = 0
        ml_NumberCollections = 0
        mudt_Collection.Clear()
    End Sub
    ''' <summary>
    ''' Copies only the persistent lines, so the clone holds no temporary pieces; its counters match
    ''' those lines. The pen is cloned so the two collections can change their pens separately.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim c As New UDT_PolylineCollection
        c.myPen = CType(myPen.Clone, Pen)
        c.ml_CurrentCollection = ml_CurrentCollection
        c.ml_NumberCollections = ml_NumberCollections
        For j As Integer = 0 To ml_NumberCollections - 1
            c.mudt_Collection.Add(mudt_Collection(j).Clone())
        Next
        Return c
    End Function
    Public ReadOnly Property NumberPolylineCollections() As Integer
        Get
            Return ml_NumberCollections
        End Get
    End Property
    ''' <summary>
    ''' Indexes the list directly. Indices from NumberPolylineCollections upward reach temporary
    ''' pieces, and indices past the end throw.
    ''' </summary>
    Public Function PolylineCollection(ByVal xl_indexCollection As Integer) As type_PolylineCollection
        Return mudt_Collection(xl_indexCollection)
    End Function
    Public Overrides Function ItemCount() As Integer
        Return ml_NumberCollections
    End Function
    ''' <summary>
    ''' MinCoordinate2D and MaxCoordinate2D fold the Points2D of each visible persistent line into
    ''' the caller's seed value. The result reflects the projection, or the viewport mapping if
    ''' UpdateViewSystem3D has run.
    ''' </summary>
    Public Sub MinCoordinate2D(ByRef xudt_Min As POINTAPI)
        For j As Integer = 0 To ml_NumberCollections - 1
            If mudt_Collection(j).Visible Then
                For Each pt As POINTAPI In mudt_Collection(j).Points2D
                    LogicalWIndow.MinCoordinate2D(xudt_Min, pt)
                Next
            End If
        Next
    End Sub
    Public Sub MaxCoordinate2D(ByRef xudt_Max As POINTAPI)
        For j As Integer = 0 To ml_NumberCollections - 1
            If mudt_Collection(j).Visible Then
                For Each pt As POINTAPI In mudt_Collection(j).Points2D
                    LogicalWIndow.MaxCoordinate2D(xudt_Max, pt)
                Next
            End If
        Next
    End Sub
End Class
End Namespace
