' Holds polygons that are read from a binary stream or built from rectangles. It projects their 3D
' vertices to 2D, maps them to the viewport with optional clipping, and draws them with the
' inherited pen and brush. The add methods append to mudt_Collection and raise
' ml_NumberCollections. SetViewSystem3D fills Points2D from Points3D. UpdateViewSystem3D then maps
' Points2D in place and builds DrawingPoints, which Draw renders. SetViewSystem3D must run before
' each UpdateViewSystem3D, because the update overwrites Points2D with viewport values. Clipped
' pieces are appended after the counted entries as temporary clones, so Draw renders them but the
' count, Clone and the extent methods ignore them.
Imports CYRINO.DesignSurface.Drawing.Common
Imports CYRINO.GraphicObjects
Imports System.IO
Namespace DesignSurface.Drawing
<Serializable()> Public Class UDT_PolygonCollection
    Inherits UDT_BaseCollection
    Implements ICloneable
    ''' <summary>
    ''' Entries 0 to ml_NumberCollections - 1 are the real polygons; any entries after them are
    ''' temporary clipped pieces added by UpdateViewSystem3D.
    ''' </summary>
    Public mudt_Collection As New List(Of type_PolygonCollection)
    ''' <summary>
    ''' Expects an Int32 shape count, then for each shape an Int32 vertex count followed by X, Y, Z
    ''' singles. One colour serves as both line and fill colour. The method returns True or throws:
    ''' InvalidDataException comes from ReadCount, and a truncated stream raises the BinaryReader's
    ''' end-of-stream error.
    ''' </summary>
    Public Function AddCollectionFromStream(br As BinaryReader, Color As Long, LineWidth As Long, LineStyle As Integer, IsFilled As Boolean, LayerID As Integer, EntityID As Integer,
                                              EntityType As DrawData.EntityTypes, Optional LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround) As Boolean
        ' Each shape takes at least 4 bytes (its own vertex count), so the count is checked
        ' against that size. For example, 11 shapes with 40 bytes left is 44 > 40 and is rejected.
        Dim numShapes As Integer = ReadCount(br, 4)
        Dim cl As Color = ColorFromLong(Color)
        For k = 0 To numShapes - 1
            Dim udt As New type_PolygonCollection
            With udt
                .LayerID = LayerID
                .EntityID = EntityID
                .EntityType = EntityType
                .LayerType = LayerType
                .Visible = True
                .Linecolor = cl
                .LineWidth = CInt(LineWidth)
                .LineStyle = CType(LineStyle, LineStyles)

                If IsFilled Then
                    .FillStyle = CYRINO.GraphicObjects.Enums.FillStyles.Fill
                    .FillColor = cl
                    ' An opacity of -1 makes Draw use FillColor unchanged rather than applying an
                    ' alpha.
                    .FillOpacity = -1
                Else
                    .FillStyle = CYRINO.GraphicObjects.Enums.FillStyles.None
                End If
                ' Each vertex is three 4-byte singles, 12 bytes. A count of zero gives empty
                ' arrays through ReDim (-1) and skips the loop.
                .VerticesCount = ReadCount(br, 12)
                ReDim .Points3D(.VerticesCount - 1)
                ReDim .Points2D(.VerticesCount - 1)
                For h = 0 To .VerticesCount - 1
                    .Points3D(h).X = br.ReadSingle
                    .Points3D(h).Y = br.ReadSingle
                    .Points3D(h).Z = br.ReadSingle
                    ' Points2D holds placeholders until SetViewSystem3D projects the 3D points.
                    .Points2D(h) = New POINTAPI
                Next
            End With
            ' ml_CurrentCollection ends pointing at the shape just added.
            ml_NumberCollections += 1
            ml_CurrentCollection = ml_NumberCollections - 1
            mudt_Collection.Add(udt)
        Next
        Return True
    End Function
    ''' <summary>
    ''' Reads one shape in the same layout as a single iteration of AddCollectionFromStream, without
    ''' the leading shape count.
    ''' </summary>
    Public Function AddSingleFromStream(br As BinaryReader, Color As Long, LineWidth As Long, LineStyle As Integer, IsFilled As Boolean, LayerID As Integer, EntityID As Integer,
                                              EntityType As DrawData.EntityTypes, LayerType As DrawData.LayerTypes) As Boolean
        Dim udt As New type_PolygonCollection
        With udt
            .EntityID = EntityID
            .LayerID = LayerID
            .EntityType = EntityType
            .LayerType = LayerType
            .Visible = True
            .Linecolor = ColorFromLong(Color)
            .LineWidth = CInt(LineWidth)
            .LineStyle = CType(LineStyle, LineStyles)
            If IsFilled Then
                .FillStyle = CYRINO.GraphicObjects.Enums.FillStyles.Fill
                .FillColor = ColorFromLong(Color)
                .FillOpacity = -1
            Else
                .FillStyle = CYRINO.GraphicObjects.Enums.FillStyles.None
            End If
            .LineWidth = CInt(LineWidth)
            .VerticesCount = ReadCount(br, 12)
            ReDim .Points3D(.VerticesCount - 1)
            ReDim .Points2D(.VerticesCount - 1)
            For h = 0 To .VerticesCount - 1
                .Points3D(h).X = br.ReadSingle
                .Points3D(h).Y = br.ReadSingle
                .Points3D(h).Z = br.ReadSingle
                .Points2D(h) = New POINTAPI
            Next
        End With
        ml_NumberCollections += 1
        ml_CurrentCollection = ml_NumberCollections - 1
        mudt_Collection.Add(udt)
        Return True
    End Function

    ''' <summary>
    ''' Projects Points3D of each counted polygon into logical 2D coordinates using mudt_ViewSystem.
    ''' This rebuilds Points2D from the source points and so undoes the in-place viewport mapping of
    ''' the previous update.
    ''' </summary>
    Public Overrides Sub SetViewSystem3D()
        If ml_NumberCollections = 0 Then Exit Sub
        Dim index As Integer, l_Index As Integer
        Dim pt As POINTAPI
        For index = 0 To ml_NumberCollections - 1
            If mudt_Collection.Count > 0 Then
                With mudt_Collection(index)
                    For l_Index = 0 To .VerticesCount - 1
                        pt = Convert3DtoLogicalCoordinate(.Points3D(l_Index), mudt_ViewSystem)
                        .Points2D(l_Index) = pt
                    Next l_Index
                End With
            End If
        Next index
    End Sub
    ''' <summary>
    ''' A ClippingRegion width of 0 means no clipping: every vertex is mapped and copied to
    ''' DrawingPoints. Otherwise each polygon is cut into pieces at the region's boundary.
    ''' </summary>
    Public Overrides Sub UpdateViewSystem3D(ClippingRegion As Rectangle, textCol As UDT_TextCollection)
        ' In this case, ClippingRegion is the ScaleRect
        If ml_NumberCollections = 0 Then Exit Sub
        Dim j As Integer, l_Index As Integer
        Dim pt As POINTAPI
        Dim poly As type_PolygonCollection
        If ClippingRegion.Width = 0 Then
            ' Drops the pieces from the previous update. Those were only ever appended after the
            ' counted entries, so indices 0 to ml_NumberCollections - 1 still address the real
            ' polygons.
            mudt_Collection.RemoveAll(Function(p) p.isTemporary)
            For j = 0 To ml_NumberCollections - 1
                poly = mudt_Collection(j)
                ' type_PolygonCollection is a class, so poly refers to the list entry itself and
                ' the changes need no write-back.
                poly.isBrokenLine = False
                ReDim poly.DrawingPoints(poly.VerticesCount - 1)
                For l_Index = 0 To poly.VerticesCount - 1
                    pt = MapToViewport(poly.Points2D(l_Index), mudt_ViewSystem)
                    poly.Points2D(l_Index) = pt
                    poly.DrawingPoints(l_Index).X = pt.X
                    poly.DrawingPoints(l_Index).Y = pt.Y
                Next
            Next j
            Exit Sub
        End If
        Dim collectionCount As Integer = 0
        Dim newCollection As type_PolygonCollection
        Dim ptOld As New POINTAPI
        Dim newPt As New POINTAPI
        ' Walks backwards so that RemoveAt does not shift entries that have not been visited yet.
        For i As Integer = mudt_Collection.Count - 1 To 0 Step -1
            If mudt_Collection(i).isTemporary Then
                mudt_Collection.RemoveAt(i)
            End If
        Next
        For j = 0 To ml_NumberCollections - 1
            newCollection = mudt_Collection(j)
            If Not newCollection.isTemporary Then
                With mudt_Collection(j)
                    collectionCount = 0
                    .isBrokenLine = False
                    ' Keeps one element (the old first point) until it is overwritten. A polygon
                    ' with no vertex inside the region is left with that single point, which Draw
                    ' skips because it needs more than one.
                    ReDim Preserve .DrawingPoints(0)
                    ' wasInBounds records whether the previous vertex was inside the region.
                    ' shapeStarted records that a piece has already left the region, so the next
                    ' entry must begin a new piece.
                    Dim wasInBounds As Boolean = False
                    Dim shapeStarted As Boolean = False
                    For l_Index = 0 To .VerticesCount - 1
                        pt = MapToViewport(.Points2D(l_Index), mudt_ViewSystem)
                        .Points2D(l_Index) = pt
                        If PointIsInBounds(pt, ClippingRegion) Then
                            If wasInBounds = False Then
                                ' A vertex that enters the region after an outside vertex gets the
                                ' boundary point between ptOld and pt as its piece's first point.
                                ' The first vertex has no predecessor and is added as is.
                                If l_Index > 0 Then
                                    CoordHelper.GetNewPoint(pt, ptOld, ClippingRegion, newPt)
                                    If shapeStarted Then
                                        ' Later pieces go into a temporary clone with fresh
                                        ' DrawingPoints. For example, vertices inside, outside,
                                        ' inside give the original entry [v0, exit point] and a
                                        ' clone [entry point, v2].
                                        newCollection = newCollection.Clone
                                        newCollection.isTemporary = True
                                        ReDim newCollection.DrawingPoints(0)
                                        collectionCount = 0
                                        mudt_Collection.Add(newCollection)
                                    End If
                                    AddToDrawCollection(newPt, collectionCount, ClippingRegion, newCollection, shapeStarted)
                                    collectionCount += 1
                                    ' Marks the piece as open so that Draw uses DrawLines and does
                                    ' not close it back to its first point.
                                    newCollection.isBrokenLine = True
                                End If
                            End If
                            AddToDrawCollection(pt, collectionCount, ClippingRegion, newCollection, shapeStarted)
                            collectionCount += 1
                            wasInBounds = True
                        Else
                            If wasInBounds Then
                                ' Leaving the region appends the boundary point as the end of the
                                ' current piece. If GetNewPoint returns False, wasInBounds stays
                                ' True and the next outside vertex tries again.
                                If CoordHelper.GetNewPoint(ptOld, pt, ClippingRegion, pt) Then
                                    AddToDrawCollection(pt, collectionCount, ClippingRegion, newCollection, shapeStarted)
                                    collectionCount += 1
                                    shapeStarted = True
                                    wasInBounds = False
                                    newCollection.isBrokenLine = True
                                End If
                            End If
                            ' A luminaire with any vertex outside the region marks its label
                            ' texts, matched by EntityID, as cropped.
                            If newCollection.EntityType = DrawData.EntityTypes.Luminiare Then
                                For index As Integer = 0 To textCol.NumberTextCollections - 1
                                    With textCol.TextCollection(index)
                                        If .EntityType = DrawData.EntityTypes.LuminaireLabel AndAlso .EntityID = newCollection.EntityID Then
                                            .isCropped = True
                                        End If
                                    End With
                                Next
                            End If
                        End If
                        ' Keeps a copy of this vertex as the start of the next segment for the
                        ' crossing calculations.
                        ptOld = New POINTAPI(pt.X, pt.Y)
                    Next l_Index
                End With
            End If
        Next j

    End Sub
    ''' <summary>
    ''' Reads an Int32 count and rejects negative values. On seekable streams it also rejects counts
    ''' whose minimum size exceeds the bytes left. CLng prevents count * bytesPerItem from
    ''' overflowing Int32. Non-seekable streams get only the sign check.
    ''' </summary>
    Friend Shared Function ReadCount(br As BinaryReader, bytesPerItem As Integer) As Integer
        Dim count As Integer = br.ReadInt32
        If count < 0 Then Throw New InvalidDataException("Invalid item count in drawing data.")
        If br.BaseStream.CanSeek AndAlso CLng(count) * bytesPerItem > br.BaseStream.Length - br.BaseStream.Position Then
            Throw New InvalidDataException("Item count exceeds the remaining drawing data.")
        End If
        Return count
    End Function
    ''' <summary>
    ''' Grows DrawingPoints to pointCount + 1 elements and writes the point at index pointCount.
    ''' Callers pass consecutive counts starting at 0.
    ''' </summary>
    Private Sub AddToDrawCollection(ByVal pt As POINTAPI, ByVal pointCount As Integer, ByVal ClippingRegion As Rectangle, ByRef poly As type_PolygonCollection, ByVal isNewCollection As Boolean)
        ReDim Preserve poly.DrawingPoints(pointCount)
        poly.DrawingPoints(pointCount).X = pt.X
        poly.DrawingPoints(pointCount).Y = pt.Y
    End Sub
    ''' <summary>
    ''' AlwaysFill makes Draw fill with the line colour when FillStyle is not Fill.
    ''' </summary>
    Public Sub SetFill(index As Integer, IsFilled As Boolean)
        Dim poly As type_PolygonCollection = mudt_Collection(index)
        poly.AlwaysFill = IsFilled
        mudt_Collection(index) = poly
    End Sub
    ''' <summary>
    ''' Removes temporary pieces as well, since the whole list is cleared.
    ''' </summary>
    Public Overridable Sub Clear()
        ml_CurrentCollection = 0
        ml_NumberCollections = 0
        mudt_Collection.Clear()
    End Sub
    ''' <summary>
    ''' Copies the pen and only the counted polygons, so temporary pieces are not carried over. The
    ''' copies have no DrawingPoints, so non-rectangle entries need UpdateViewSystem3D before Draw.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim polyColl As New UDT_PolygonCollection
        polyColl.myPen = CType(myPen.Clone, Pen)
        polyColl.ml_CurrentCollection = ml_CurrentCollection
        polyColl.ml_NumberCollections = ml_NumberCollections
        For j = 0 To ml_NumberCollections - 1
            polyColl.mudt_Collection.Add(mudt_Collection(j).Clone)
        Next
        Return polyColl
    End Function
    ''' <summary>
    ''' Points3D are the source vertices, and Points2D are their projection and then viewport
    ''' mapping. DrawingPoints are what Draw renders, except for rectangles, which use Bounds.
    ''' </summary>
    <Serializable()> Public Class type_PolygonCollection
        Public Visible As Boolean
        Public LayerID As Integer
        Public EntityID As Integer
        Public EntityType As DrawData.EntityTypes
        Public LayerType As DrawData.LayerTypes
        Public IsRectangle As Boolean
        Public Bounds As Rectangle
        Public LineStyle As LineStyles
        Public LineWidth As Integer
        Public Linecolor As Color
        Public FillColor As Color
        Public FillOpacity As Integer
        Public FillStyle As Enums.FillStyles
        Public VerticesCount As Integer
        Public Points3D() As type_3D
        Public Points2D() As POINTAPI
        Public DrawingPoints() As PointF
        Public AlwaysFill As Boolean
        Public isTemporary As Boolean
        Public isBrokenLine As Boolean
        ''' <summary>
        ''' Copies the vertex arrays into new arrays, but not DrawingPoints, isTemporary or
        ''' isBrokenLine. UpdateViewSystem3D sets those on the pieces it clones.
        ''' </summary>
        Public Function Clone() As type_PolygonCollection
            Dim poly As New type_PolygonCollection
            With poly
                .Visible = Visible
                .LayerID = LayerID
                .EntityID = EntityID
                .EntityType = EntityType
                .LayerType = LayerType
                .IsRectangle = IsRectangle
                .Bounds = Bounds
                .LineStyle = LineStyle
                .LineWidth = LineWidth
                .Linecolor = Linecolor
                .FillColor = FillColor
                .FillOpacity = FillOpacity
                .FillStyle = FillStyle
                .VerticesCount = VerticesCount
                .AlwaysFill = AlwaysFill
                ReDim .Points3D(VerticesCount - 1)
                ReDim .Points2D(VerticesCount - 1)
                For i = 0 To VerticesCount - 1
                    .Points3D(i) = Assign3D(Points3D(i).X, Points3D(i).Y, Points3D(i).Z)
                    .Points2D(i) = New POINTAPI(Points2D(i).X, Points2D(i).Y)
                Next
            End With
            Return poly
        End Function
    End Class

    ''' <summary>
    ''' Outline only: passing Nothing as the fill colour gives the default Color, and an opacity of
    ''' 255 leaves FillColor unaltered in Draw.
    ''' </summary>
    Public Sub AddRectangle(rect As Rectangle, xl_Color As Color, xl_LineWidth As Integer, Optional xl_Layer As Integer = -1)
        AddRectangle(rect, xl_Color, xl_LineWidth, Enums.FillStyles.None, Nothing, 255, xl_Layer)
    End Sub
    ''' <summary>
    ''' IsRectangle makes Draw use Bounds directly. Bounds is never changed by the view system
    ''' methods, so it stays in the given coordinates. The vertices are still stored for projection
    ''' and extents.
    ''' </summary>
    Public Sub AddRectangle(rect As Rectangle, xl_LineColor As Color, xl_LineWidth As Integer, xl_FillStyle As Enums.FillStyles, xl_FillColor As Color, xl_FillOpacity As Integer, Optional xl_Layer As Integer = -1)
        Dim udt_Polygon As type_Polygon = RectangleToPolygon(rect)
        Dim udt As New type_PolygonCollection
        With udt
            .Linecolor = xl_LineColor
            .LineWidth = xl_LineWidth
            .LayerID = xl_Layer
            .FillColor = xl_FillColor
            .FillStyle = xl_FillStyle
            .FillOpacity = xl_FillOpacity
            .Visible = True
            .FillOpacity = xl_FillOpacity
            .FillStyle = xl_FillStyle
            .Bounds = rect
            .IsRectangle = True
            .VerticesCount = udt_Polygon.l_NumberVertices
            ReDim .Points3D(.VerticesCount - 1)
            ReDim .Points2D(.VerticesCount - 1)
            ReDim .DrawingPoints(.VerticesCount - 1)
            For h = 0 To .VerticesCount - 1
                .Points3D(h) = udt_Polygon.udt_Vertex(h)
                .Points2D(h) = New POINTAPI(udt_Polygon.udt_Vertex(h).X, udt_Polygon.udt_Vertex(h).Y)
                .DrawingPoints(h) = New Point(CInt(.Points2D(h).X), CInt(.Points2D(h).Y))
            Next
        End With
        ml_NumberCollections += 1
        ml_CurrentCollection = ml_NumberCollections - 1
        mudt_Collection.Add(udt)
    End Sub
    ''' <summary>
    ''' Scales and offsets each 3D vertex and flips Y against maxExtents. For example, Scale 2, X
    ''' 10, Y 5, maxExtents 100 and point (3, 4) give (16, 100 - 13 = 87). The vertex array has one
    ''' slot more than l_NumberVertices, and the last slot keeps its default value.
    ''' </summary>
    Public Function ToPolygon(index As Integer, X As Single, Y As Single, maxExtents As Single, Scale As Single) As Drawing.Common.type_Polygon
        Dim polygon As New Drawing.Common.type_Polygon
        polygon.l_NumberVertices = mudt_Collection(index).VerticesCount
        ReDim Preserve polygon.udt_Vertex(polygon.l_NumberVertices)
        For i As Integer = 0 To polygon.l_NumberVertices - 1
            polygon.udt_Vertex(i) = Drawing.Common.Assign3D(mudt_Collection(index).Points3D(i).X * Scale + X, maxExtents - (mudt_Collection(index).Points3D(i).Y * Scale + Y), mudt_Collection(index).Points3D(i).Z)
        Next
        Return polygon
    End Function
    ''' <summary>
    ''' Corners run top-left, top-right, bottom-right, bottom-left for a Y-down rectangle, all with
    ''' Z = 0.
    ''' </summary>
    Public Function RectangleToPolygon(rect As Rectangle) As Drawing.Common.type_Polygon
        Dim udt_Polygon As Drawing.Common.type_Polygon
        udt_Polygon.l_NumberVertices = 4
        ReDim udt_Polygon.udt_Vertex(udt_Polygon.l_NumberVertices - 1)
        udt_Polygon.udt_Vertex(0).X = rect.X
        udt_Polygon.udt_Vertex(0).Y = rect.Y
        udt_Polygon.udt_Vertex(0).Z = 0

        udt_Polygon.udt_Vertex(1).X = rect.X + rect.Width
        udt_Polygon.udt_Vertex(1).Y = rect.Y
        udt_Polygon.udt_Vertex(1).Z = 0

        udt_Polygon.udt_Vertex(2).X = rect.X + rect.Width
        udt_Polygon.udt_Vertex(2).Y = rect.Y + rect.Height
        udt_Polygon.udt_Vertex(2).Z = 0

        udt_Polygon.udt_Vertex(3).X = rect.X
        udt_Polygon.udt_Vertex(3).Y = rect.Y + rect.Height
        udt_Polygon.udt_Vertex(3).Z = 0
        Return udt_Polygon
    End Function
    ''' <summary>
    ''' Forwards to the full overload with Fast set to False.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics,
                              ByVal isCropped As Boolean, ByVal cropRect As Rectangle, EnableDrawingLayers As Boolean, Layers As VSLLayers)
        Draw(g, False, isCropped, cropRect, EnableDrawingLayers, Layers)
    End Sub
    ''' <summary>
    ''' Iterates the whole list, so temporary clipped pieces are drawn too. The pen and brush are
    ''' reused across entries and only adjusted per polygon.
    ''' </summary>
    Public Overloads Sub Draw(ByVal g As Graphics, Fast As Boolean, ByVal isCropped As Boolean,
                    ByVal cropRect As Rectangle, EnableDrawingLayers As Boolean, Layers As VSLLayers)
        Dim j As Integer ' Collection counter
        Dim udt_PolyColl As type_PolygonCollection
        Dim drawLayer As Boolean = True
        For j = 0 To mudt_Collection.Count - 1
            udt_PolyColl = mudt_Collection(j)
            ' drawLayer is only reassigned when layers are enabled, so it otherwise stays True for
            ' every entry.
            If EnableDrawingLayers Then drawLayer = Layers.IsLayerVisible(udt_PolyColl.LayerType)

            With udt_PolyColl
                If .Visible = True Then
                    If drawLayer Then
                        If myPen.Color <> .Linecolor Then
                            myPen.Color = .Linecolor
                        End If

                        If .LineStyle = LineStyles.Mixed AndAlso myPen.DashStyle <> System.Drawing.Drawing2D.DashStyle.Solid Then
                            myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                        End If
                        ' Only background lines with no entity type and a width above 1 scale with
                        ' ScaleFactor. All others use their width as a pixel width.
                        If .LayerType = CYRINO.DesignSurface.Drawing.DrawData.LayerTypes.IllBackGround AndAlso
                            .EntityType = DrawData.EntityTypes.nil AndAlso .LineWidth > 1 Then
                            myPen.Width = .LineWidth * ViewSystem3D.ScaleFactor
                        Else
                            myPen.Width = .LineWidth
                        End If
                        myPen = SetPenStyle(myPen, .LineStyle, Me.ViewSystem3D.ScaleFactor)
                        If .FillStyle = Enums.FillStyles.Fill Then
                            ' Opacities from 0 to 254 become the alpha, so 128 gives a
                            ' half-transparent fill. -1 and 255 use FillColor as stored.
                            If .FillOpacity > -1 AndAlso .FillOpacity < 255 Then
                                myBrush.Color = Color.FromArgb(.FillOpacity, .FillColor)
                            Else
                                myBrush.Color = .FillColor
                            End If
                        Else
                            ' Without Fill, the brush is only recoloured for AlwaysFill entries.
                            ' Otherwise it keeps the colour from an earlier entry, and that colour
                            ' is not used.
                            If .AlwaysFill AndAlso Not myBrush.Color = .Linecolor Then
                                myBrush.Color = .Linecolor
                            End If
                        End If
                        If .IsRectangle Then
                            If .FillStyle = Enums.FillStyles.None Then
                                g.DrawRectangle(myPen, .Bounds)
                            Else
                                g.FillRectangle(myBrush, .Bounds)
                                ' Rectangles are filled first so that the outline stays on top.
                                If .LineWidth > 0 Then g.DrawRectangle(myPen, .Bounds)
                            End If
                        Else
                            If .DrawingPoints.Length > 1 Then
                                If .isBrokenLine Then
                                    g.DrawLines(myPen, .DrawingPoints)
                                ElseIf CBool(.FillStyle) Or .AlwaysFill Then
                                    g.DrawPolygon(myPen, .DrawingPoints)
                                    g.FillPolygon(myBrush, .DrawingPoints)
                                Else
                                    g.DrawPolygon(myPen, .DrawingPoints)
                                End If
                            End If
                        End If
                    End If
                End If
            End With
        Next j
    End Sub

    ''' <summary>
    ''' Counts only the real polygons, not the temporary clipped pieces.
    ''' </summary>
    Public ReadOnly Property NumberPolygonCollections() As Integer
        Get
            Return ml_NumberCollections
        End Get
    End Property
    Public Function PolygonCollection(ByVal xl_indexCollection As Integer) As type_PolygonCollection
        Return mudt_Collection(xl_indexCollection)
    End Function
    Public Overrides Function ItemCount() As Integer
        Return Me.ml_NumberCollections
    End Function
    ''' <summary>
    ''' Lowers xudt_Min to the smallest Points2D coordinates of the visible counted polygons, so the
    ''' caller must seed it. The coordinates are logical or viewport values, depending on whether
    ''' UpdateViewSystem3D has run since SetViewSystem3D.
    ''' </summary>
    Public Sub MinCoordinate2D(ByRef xudt_Min As Drawing.Common.POINTAPI)
        Dim j As Integer ' Collection counter
        Dim udt_PolyColl As type_PolygonCollection

        For j = 0 To ml_NumberCollections - 1
            udt_PolyColl = mudt_Collection(j)
            With udt_PolyColl
                If .Visible = True Then
                    For l_Index = 0 To .VerticesCount - 1
                        Drawing.LogicalWIndow.MinCoordinate2D(xudt_Min, .Points2D(l_Index))
                    Next
                End If

            End With
        Next
    End Sub
    ''' <summary>
    ''' Raises xudt_Max in the same way over the visible counted polygons, with the same dependence
    ''' on which view step ran last.
    ''' </summary>
    Public Sub MaxCoordinate2D(ByRef xudt_Max As Drawing.Common.POINTAPI)
        Dim j As Integer ' Collection counter
        Dim udt_PolyColl As type_PolygonCollection

        For j = 0 To ml_NumberCollections - 1
            udt_PolyColl = mudt_Collection(j)
            With udt_PolyColl
                If .Visible = True Then
                    For l_Index = 0 To .VerticesCount - 1
                        Drawing.LogicalWIndow.MaxCoordinate2D(xudt_Max, .Points2D(l_Index))
                    Next
                End If

            End With
        Next
    End Sub

End Class


End Namespace
