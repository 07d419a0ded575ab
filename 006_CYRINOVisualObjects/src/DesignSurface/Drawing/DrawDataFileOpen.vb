' Reads a binary geometry file into a DrawData drawing, and for project files also into calc zones
' and shared background-image resources. The first Int32 selects the layout: 0 for a project, 1
' for a source, 2 for a result. Each section starts with a count and is read in a fixed order,
' with items appended to the polyline, polygon, point, text and image collections of the DrawData.
' Because the stream has no section markers, every read (including values that are discarded) must
' stay in step with the writer's layout. Progress goes out through the StatusChanged event, and
' ReadCount guards counts against the bytes left in the stream.
Imports CYRINO.CHelpers
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.DesignSurface.Drawing.Common
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Enums

Namespace DesignSurface.Drawing
    ''' <summary>
    ''' Keeps no state between calls apart from its event subscribers, so one instance can load
    ''' several files one after another.
    ''' </summary>
    Public Class DrawDataFileOpen

        ''' <summary>
        ''' Message-only overload with an empty body, so the "Loading project/source/point" messages
        ''' raise no StatusChanged event.
        ''' </summary>
        Private Sub UpdateStatus(ByVal msg As String)

        End Sub
        ''' <summary>
        ''' Progress is reported as a fixed step out of a total of 10 for each project section, not
        ''' as a count of items read.
        ''' </summary>
        Public Event StatusChanged(ByVal msg As String, ByVal ProgressCount As Integer, ByVal ProgressTotal As Integer)


        Private Sub UpdateStatus(ByVal msg As String, ByVal ProgressCount As Integer, ByVal ProgressTotal As Integer)
            RaiseEvent StatusChanged(msg, ProgressCount, ProgressTotal)
        End Sub

        ''' <summary>
        ''' Returns False only when the file does not exist. Any read or format error escapes as an
        ''' exception, and the DrawData keeps whatever was added before the failure. CalcZones is
        ''' always replaced, even on the False path. ProjectResources decides the image mode: when
        ''' it is Nothing, background images are loaded from disk and it is filled; otherwise the
        ''' images it already holds are reused by path.
        ''' </summary>
        Public Function LoadGeometryFile(ByRef dd As DrawData, ByVal GeoFile As String, ByRef CalcZones As Illustration_CalcZones, ByRef ProjectResources As IllustrationGraphicResources) As Boolean
            ' Replaced before the existence check, so a caller that gets False still receives an
            ' empty zone set rather than its old one.
            CalcZones = New Illustration_CalcZones

            If Not IO.File.Exists(GeoFile) Then
                LoadGeometryFile = False
                Exit Function
            End If

            Dim br As IO.BinaryReader = Nothing
            ' Opened before the Try, so a failure to open leaves nothing to close. FileShare.Read
            ' lets other readers open the file but blocks writers while it loads.
            br = New IO.BinaryReader(New IO.FileStream(GeoFile, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read))
            Try
            Dim i As Integer
            Dim j As Integer
            Dim l_ModuleType As Integer
            Dim l_NumPointCollections As Long
            Dim l_ColorValue As Long
            Dim l_LineColor As Color
            ' Starting label font for grid axes. It is replaced later (after the first axis label,
            ' and by each calc-point collection), and later text collections take whatever font
            ' was last assigned.
            Dim l_fnt As New Font("Arial", 8, FontStyle.Regular)
            Dim l_TextOffsetX As Long = 0
            Dim l_TextOffsetY As Long = 0
            Dim l_LayerID As Integer
            Dim l_Type As Long
            Dim l_FillType As Long
            Dim l_FillColor As Long
            Dim l_Color As Color
            Dim s_File As String
            Dim l_CalcSurface As Integer
            Dim l_InSurf As Long
            Dim bo_UseElevation As Boolean

            ' The drawing is emptied before the header is read, so even an unknown module type
            ' returns True with an empty drawing.
            dd.Clear()

            ' Module type 0 has the full project layout, 1 a source outline and 2 a single result
            ' polyline. Any other value reads nothing more.
            l_ModuleType = br.ReadInt32
            Select Case l_ModuleType
                Case 0
                    Dim l_CalcZoneIDCounter As Long
                    Dim l_CalcZoneCount As Integer
                    'Project Graphics
                    Me.UpdateStatus("Geometry - Loading project...")


                    ' Axis section: for each axis there is a type, a colour, fill type and fill
                    ' colour, two 3D end points (six singles), then a counted list of label lines.
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " axis...", 1, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_LineColor = dd.CollectionPolyline.ColorFromLong(br.ReadInt32)
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        Dim udt_StartPt As type_3D = New type_3D
                        Dim udt_EndPt As type_3D = New type_3D
                        udt_StartPt.X = br.ReadSingle
                        udt_StartPt.Y = br.ReadSingle
                        udt_StartPt.Z = br.ReadSingle
                        udt_EndPt.X = br.ReadSingle
                        udt_EndPt.Y = br.ReadSingle
                        udt_EndPt.Z = br.ReadSingle
                        ' The axis line itself goes on layer id 0. Only its label lines get fresh
                        ' ids below.
                        dd.CollectionPolyline.AddLine(udt_StartPt, udt_EndPt, l_LineColor, l_FillType, l_Type, 0, DrawData.EntityTypes.ModelGridAxis, DrawData.LayerTypes.ModelGrid)

                        ' Each label record is at least six singles (24 bytes) plus a 4-byte
                        ' string length, hence a minimum of 28 bytes per label for the bounds
                        ' check.
                        Dim l_AxisLabelCount As Integer = ReadCount(br, 28)
                        ' Takes l_LayerID as it stands before this axis's labels are read. That is
                        ' 0 for the first axis, then the id given to the previous axis's last
                        ' label line. The font is Arial 8 for the first axis and Arial 9.5 for
                        ' later ones.
                        dd.CollectionText.CreateNewTextCollection(l_AxisLabelCount, l_fnt, l_LineColor, TextAlignments.Left, VerticalAlignments.Bottom, 0, l_Type, l_LayerID, DrawData.EntityTypes.ModelGridLine, False, DrawData.LayerTypes.ModelGrid)

                        Dim k As Integer
                        Dim s_Label As String
                        For k = 0 To l_AxisLabelCount - 1
                            Dim udt_AxisLabelPt_Start As type_3D = New type_3D
                            Dim udt_AxisLabelPt_End As type_3D = New type_3D
                            udt_AxisLabelPt_Start.X = br.ReadSingle
                            udt_AxisLabelPt_Start.Y = br.ReadSingle
                            udt_AxisLabelPt_Start.Z = br.ReadSingle
                            udt_AxisLabelPt_End.X = br.ReadSingle
                            udt_AxisLabelPt_End.Y = br.ReadSingle
                            udt_AxisLabelPt_End.Z = br.ReadSingle
                            s_Label = GetStringFromBytes(br)

                            ' Every label line gets its own id, one above what CreateNewId
                            ' returns.
                            l_LayerID = dd.CreateNewId() + 1
                            dd.CollectionPolyline.AddLine(udt_AxisLabelPt_Start, udt_AxisLabelPt_End, l_LineColor, l_FillType, l_Type, l_LayerID, DrawData.EntityTypes.ModelGridLine, DrawData.LayerTypes.ModelGrid)

                            l_fnt = New Font("Arial", 9.5, FontStyle.Regular)
                            Dim l_AxisLabelRot As Integer = 0
                            Dim l_AxisLabelDist As Integer = 0
                            ' The label text is anchored at the end point of its line, at index k
                            ' in the text collection created for this axis.
                            dd.CollectionText.AddText(k, s_Label, udt_AxisLabelPt_End, l_AxisLabelRot, l_AxisLabelDist, TextAlignments.Middle, VerticalAlignments.Middle)
                        Next
                    Next j

                    ' The next six sections (arcs, circles, polylines, polygons, text, solids)
                    ' share one record head: type, colour, fill type and fill colour. The entity
                    ' body is then read by the collection's own stream reader, which must consume
                    ' exactly its record.
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " arcs...", 1, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        ' Arcs are stored as polylines, and circles and polygons as polygons, all
                        ' on layer id 0.
                        dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                    Next j
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " circles...", 3, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                    Next j
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " polylines...", 2, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                    Next j
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " polygons...", 3, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                    Next j
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " text...", 4, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        ' Text entities are read as polyline collections, tagged with the Text
                        ' entity type.
                        dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, 0, DrawData.EntityTypes.Text, DrawData.LayerTypes.Geometry)
                    Next j
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " solids...", 5, 10)
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Solids)
                    Next j

                    ' Counts calc points across all zones. It is reset to 0 before the boundary
                    ' section.
                    l_CalcSurface = 0

                    'Database graphics :: (CALC ZONES)
                    l_CalcZoneCount = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & l_CalcZoneCount & " calc zones...", 6, 10)
                    ' Calc-zone record: type, an elevation flag, an optional elevation vector, the
                    ' zone polygon, calc-point collections, surfaces, exterior outlines, one
                    ' discarded-looking Int32 and building-object event lines. Everything in one
                    ' zone shares the zone's layer id.
                    For j = 0 To l_CalcZoneCount - 1
                        l_Type = br.ReadInt32
                        ' Only the value 1 enables elevation. Any other value means no vector
                        ' follows and udt_dBDistance stays as a new type_3D.
                        bo_UseElevation = br.ReadInt32 = 1
                        Dim udt_dBDistance As type_3D = New type_3D
                        If bo_UseElevation = True Then
                            udt_dBDistance.X = br.ReadSingle
                            udt_dBDistance.Y = br.ReadSingle
                            udt_dBDistance.Z = br.ReadSingle
                        End If

                        ' The id created here ties the CalcZones entry to every polygon, point,
                        ' text and line read for this zone.
                        l_LayerID = dd.CreateNewId() + 1
                        CalcZones.AddCalcZone(l_LayerID, bo_UseElevation, udt_dBDistance)


                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_LayerID, DrawData.EntityTypes.Grid, DrawData.LayerTypes.Zones)

                        'Calc points (points in polygons)

                        Dim s_ReadStep As String = ""
                        ' Each step updates s_ReadStep, so the rethrown error names the point collection
                        ' and count being read when it failed. Only the original message is kept,
                        ' not its exception type or stack.
                        Try
                            ' For each point collection the minimum size per point is three
                            ' singles plus a 4-byte label length (16 bytes), which is what
                            ' ReadCount checks against.
                            Dim l_PointCollectionCount As Integer = br.ReadInt32
                            For k As Integer = 0 To l_PointCollectionCount - 1
                                Dim l_BreakPointCount As Integer = ReadCount(br, 16)
                                ' The Zone value in this message is the total zone count read
                                ' above, not the index of the current zone.
                                s_ReadStep = "Stack Start - Zone:" & l_CalcZoneCount & " NumPointCol:" & l_PointCollectionCount & ", NumPoints:" & l_BreakPointCount

                                ' A collection with zero points has no header at all, so the next
                                ' Int32 already belongs to the next collection.
                                If l_BreakPointCount > 0 Then
                                    Dim l_PointColor As Long
                                    Dim l_Col As Color
                                    Dim l_LineType As Long
                                    Dim l_LineDistance As Long
                                    Dim l_LabelName As String
                                    Dim l_LabelSize As Single
                                    Dim l_LabelFore As Color
                                    Dim l_LabelBack As Long
                                    Dim l_LabelAngle As Long
                                    Dim lTextAlignment As TextAlignments = TextAlignments.Middle
                                    Dim lVerticalTextAlignment As VerticalAlignments = VerticalAlignments.Middle

                                    l_PointColor = br.ReadInt32
                                    l_Col = dd.CollectionPoint.ColorFromLong(l_PointColor)
                                    l_LineDistance = br.ReadInt32
                                    l_LineType = br.ReadInt32
                                    l_LabelName = GetStringFromBytes(br)
                                    ' Label size is read as a single and enlarged by half a pixel,
                                    ' since the font below is built in GraphicsUnit.Pixel.
                                    l_LabelSize = br.ReadSingle + 0.5
                                    l_LabelFore = dd.CollectionPoint.ColorFromLong(br.ReadInt32)
                                    l_LabelBack = br.ReadInt32
                                    l_LabelAngle = br.ReadInt32
                                    ' Read only to move past a single-precision field in the
                                    ' header; its value is not kept.
                                    br.ReadSingle()

                                    l_TextOffsetX = br.ReadInt32
                                    l_TextOffsetY = br.ReadInt32

                                    ' A negative offset moves the collection's alignment away from
                                    ' the default Middle/Middle. For example, a Y offset of -3
                                    ' gives Bottom, and an X offset of -3 gives Left.
                                    If l_TextOffsetY < 0 Then lVerticalTextAlignment = VerticalAlignments.Bottom
                                    If l_TextOffsetX < 0 Then lTextAlignment = TextAlignments.Left

                                    ' The line distance read from the stream is replaced by 16
                                    ' before the point collection is created.
                                    l_LineDistance = 16

                                    ' The font family name comes from the label-name field of the
                                    ' header, and this font also carries over to the
                                    ' building-object labels later in the zone.
                                    l_fnt = New Font(l_LabelName, l_LabelSize, FontStyle.Regular, GraphicsUnit.Pixel)

                                    s_ReadStep = "BreakPoint1 - NumPointCol:" & l_PointCollectionCount & ", NumPoints:" & l_BreakPointCount
                                    ' One point collection and one text collection of the same
                                    ' size are created, so index m addresses matching entries in
                                    ' both.
                                    dd.CollectionPoint.CreateNewPointCollection(l_BreakPointCount, l_Col, l_LineDistance, l_LineType, 1, l_Type, l_LayerID, DrawData.EntityTypes.PolyLine, DrawData.LayerTypes.Zones)
                                    dd.CollectionText.CreateNewTextCollection(l_BreakPointCount, l_fnt, l_LabelFore, lTextAlignment, lVerticalTextAlignment, 0, l_Type, l_LayerID, DrawData.EntityTypes.PolyLineLabel, False, DrawData.LayerTypes.CalcPoints)
                                    Dim m As Integer

                                    For m = 0 To l_BreakPointCount - 1
                                        ' Each point record is the 3D position, its label string,
                                        ' then a polyline body that the polyline collection reads
                                        ' itself.
                                        udt_dBDistance.X = br.ReadSingle
                                        udt_dBDistance.Y = br.ReadSingle
                                        udt_dBDistance.Z = br.ReadSingle


                                        l_LabelName = GetStringFromBytes(br)

                                        s_ReadStep = "BreakPoint2 - NumPointCol:" & l_PointCollectionCount & ", NumPoints:" & l_BreakPointCount
                                        dd.CollectionPolyline.AddSingleFromStream(br, l_PointColor, 1, 0, l_Type, l_LayerID, DrawData.EntityTypes.PolyLine, DrawData.LayerTypes.Zones)
                                        s_ReadStep = "BreakPoint3 - NumPointCol:" & l_PointCollectionCount & ", NumPoints:" & l_BreakPointCount
                                        dd.CollectionPoint.AddSingle(m, udt_dBDistance)
                                        s_ReadStep = "BreakPoint4 - NumPointCol:" & l_PointCollectionCount & ", NumPoints:" & l_BreakPointCount
                                        dd.CollectionText.AddText(m, l_LabelName, udt_dBDistance, l_TextOffsetX, l_TextOffsetY, TextAlignments.Middle, VerticalAlignments.Middle)
                                        ' Counts every calc point read, across all zones.
                                        l_CalcSurface += 1
                                    Next m
                                End If
                            Next k
                        Catch ex As Exception
                            Throw New Exception(s_ReadStep & ", " & "Error: " & ex.Message)
                        End Try

                        'get surfaces measured from zone
                        i = br.ReadInt32
                        'get surfaces from zone
                        For k As Integer = 0 To i - 1
                            ' Surface and exterior-outline polygons are read with the same record
                            ' head, but tagged as Surfaces or as ZoneOutline on the Zones layer.
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_LayerID, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Surfaces)
                        Next k

                        'get exterior base (control the living space visibility)
                        i = br.ReadInt32
                        For k As Integer = 0 To i - 1
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_LayerID, DrawData.EntityTypes.ZoneOutline, DrawData.LayerTypes.Zones)
                        Next k

                        'get temperature points
                        l_InSurf = br.ReadInt32

                        'get in surface values (ie. number of building objects)
                        i = br.ReadInt32

                        l_TextOffsetX = l_TextOffsetX + 0
                        l_TextOffsetY = l_TextOffsetY + 0

                        ' Building objects: colour, label string, then n line records. Each line
                        ' record holds a polyline body, then a counted list of label positions
                        ' (three singles each, hence 12 bytes minimum) that all repeat the
                        ' object's label.
                        For k As Integer = 0 To i - 1
                            l_ColorValue = br.ReadInt32
                            l_Color = dd.CollectionPoint.ColorFromLong(l_ColorValue)
                            s_File = GetStringFromBytes(br)
                            Dim n As Integer = br.ReadInt32

                            Dim m As Integer
                            Dim l_LabelPositionCount As Integer
                            For m = 0 To n - 1
                                ' Drawn with a fixed fill type of 2 and fill colour 0, on the
                                ' Events layer under the zone's id.
                                dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, 2, 0, l_Type, l_LayerID, DrawData.EntityTypes.GridElevation, DrawData.LayerTypes.Events)
                                l_LabelPositionCount = ReadCount(br, 12)
                                dd.CollectionText.CreateNewTextCollection(l_LabelPositionCount, l_fnt, l_Color, TextAlignments.Left, VerticalAlignments.Bottom, 0, l_Type, l_LayerID, DrawData.EntityTypes.GridElevation, False, DrawData.LayerTypes.Events)
                                Dim d As Integer
                                For d = 0 To l_LabelPositionCount - 1
                                    udt_dBDistance.X = br.ReadSingle
                                    udt_dBDistance.Y = br.ReadSingle
                                    udt_dBDistance.Z = br.ReadSingle
                                    dd.CollectionText.AddText(d, s_File, udt_dBDistance, l_TextOffsetX, l_TextOffsetY, TextAlignments.Middle, VerticalAlignments.Middle)
                                Next d
                            Next m
                        Next k
                    Next j

                    'Add the sources
                    Dim fnt As New Font("Tahoma", 9, FontStyle.Bold, GraphicsUnit.Pixel)
                    ' Source record: type, name, label-placement code, footprint parts, an
                    ' optional node shape and the distance paths, all on one layer id.
                    i = br.ReadInt32
                    UpdateStatus("Geometry - Loading " & i & " sources...", 8, 10)
                    Dim SourceCount As Integer = 0
                    For j = 0 To i - 1
                        l_Type = br.ReadInt32
                        ' Unlike the zones, the offset here is the source index j, not 1. For j =
                        ' 2 the id is CreateNewId() + 2.
                        l_LayerID = dd.CreateNewId() + j
                        s_File = GetStringFromBytes(br)
                        Dim SourceCenterType As Integer = br.ReadInt32

                        Dim PointCount As Integer = dd.CollectionPolygon.mudt_Collection.Count
                        Dim pc As Integer = br.ReadInt32
                        ' Each footprint part is two polygon collections that differ only in the
                        ' Boolean argument, then a polyline collection. An optional centreline
                        ' follows when the flag Int32 equals 1, then one skipped Int32, then the
                        ' model-element polylines.
                        For k As Integer = 0 To pc - 1
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_LayerID, DrawData.EntityTypes.SourceFootprint, DrawData.LayerTypes.CalcSurfaces)
                            dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, True, l_Type, l_LayerID, DrawData.EntityTypes.SourceFootprint, DrawData.LayerTypes.CalcSurfaces)
                            dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, l_LayerID, DrawData.EntityTypes.SourceFootprint, DrawData.LayerTypes.CalcSurfaces)
                            If br.ReadInt32 = 1 Then
                                'add true source line on sources layer
                                dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, l_LayerID, DrawData.EntityTypes.SourceCenterlineBack, DrawData.LayerTypes.CalcSurfaces)
                                SourceCount = SourceCount + 1
                            End If
                            ' Read only to keep the stream in step; the value is not used.
                            br.ReadInt32()
                            dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, l_LayerID, DrawData.EntityTypes.ModelElement, DrawData.LayerTypes.ModelElements)
                        Next k

                        Dim SourceCenter As New type_3D
                        Dim textAlign As TextAlignments = TextAlignments.Middle
                        Dim vertAlign As VerticalAlignments = VerticalAlignments.Middle
                        ' Placement codes 1 to 4 choose the alignment of the one-entry label
                        ' collection. Any other code keeps Middle/Middle.
                        Select Case SourceCenterType
                            Case 1
                                textAlign = TextAlignments.Left
                                vertAlign = VerticalAlignments.Middle
                            Case 2
                                textAlign = TextAlignments.Left
                                vertAlign = VerticalAlignments.Bottom
                            Case 3
                                textAlign = TextAlignments.Middle
                                vertAlign = VerticalAlignments.Bottom
                            Case 4
                                textAlign = TextAlignments.Center
                                vertAlign = VerticalAlignments.Center
                        End Select
                        ' The colour comes from the last l_ColorValue read in the footprint loop.
                        ' With zero parts, it is the value left by the preceding section.
                        dd.CollectionText.CreateNewTextCollection(1, fnt, dd.CollectionText.ColorFromLong(l_ColorValue), textAlign, vertAlign, 0, l_Type, l_LayerID, DrawData.EntityTypes.SourceLabelLoc, True, DrawData.LayerTypes.CalcSurfaces)
                        ' The alignments chosen above live on the collection; the entry itself is
                        ' added with Middle/Middle and zero offsets.
                        dd.CollectionText.AddText(0, s_File, SourceCenter, 0, 0, TextAlignments.Middle, VerticalAlignments.Middle)

                        ' The optional node shape is placed on layer id 0, not on the source's
                        ' layer.
                        If br.ReadInt32 = 1 Then
                            'add true source line on sources layer
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, 0, DrawData.EntityTypes.SourceNode, DrawData.LayerTypes.CalcSurfaces)
                            dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, l_Type, 0, DrawData.EntityTypes.SourceNode, DrawData.LayerTypes.CalcSurfaces)
                        End If

                        'look up distance path
                        i = br.ReadInt32
                        ' Each path has a colour and a count of point records, and each record is
                        ' a polyline read from the stream with fill type 1 and the last fill
                        ' colour read.
                        For k As Integer = 0 To i - 1
                            l_ColorValue = br.ReadInt32
                            Dim l_PathPointCount As Integer = br.ReadInt32
                            For m As Integer = 0 To l_PathPointCount - 1
                                dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, 1, l_FillColor, l_Type, l_LayerID, DrawData.EntityTypes.SourcePath, DrawData.LayerTypes.Calc_Paths)
                            Next m
                        Next k
                    Next j

                    ' Model elements: each group stores its polygon shapes once, then a list of
                    ' element instances. Each instance has its own 4x4 matrix and is drawn as a
                    ' transformed copy of every shape.
                    i = br.ReadInt32
                    For j = 0 To i - 1
                        l_Type = 1
                        l_ColorValue = &HFF0000
                        l_FillType = 1
                        l_FillColor = 1
                        ' Each shape needs at least its own 4-byte vertex count, and each vertex
                        ' needs three singles (12 bytes). These are the minimums passed to
                        ' ReadCount.
                        Dim l_PolygonCount As Integer = ReadCount(br, 4)
                        ' VB array bounds are inclusive, so this gives l_PolygonCount + 1 slots,
                        ' and only indexes 0 to l_PolygonCount - 1 are filled. The same holds for
                        ' the vertex arrays.
                        Dim udt_Polygon(l_PolygonCount) As type_Polygon
                        For l As Integer = 0 To l_PolygonCount - 1
                            Dim m As Integer = ReadCount(br, 12)
                            udt_Polygon(l).l_NumberVertices = m
                            ReDim udt_Polygon(l).udt_Vertex(m)
                            For x As Integer = 0 To m - 1
                                udt_Polygon(l).udt_Vertex(x).X = br.ReadSingle
                                udt_Polygon(l).udt_Vertex(x).Y = br.ReadSingle
                                udt_Polygon(l).udt_Vertex(x).Z = br.ReadSingle
                            Next x
                        Next l
                        Dim l_ElementCount As Integer = br.ReadInt32
                        For l As Integer = 0 To l_ElementCount - 1
                            l_Type = br.ReadInt32
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            ' Sized 0..5 in each dimension, but filled 1-based from 16 singles in
                            ' row order to match the indexes VectorTransform uses.
                            Dim udt_Trans(5, 5) As Single

                            udt_Trans(1, 1) = br.ReadSingle
                            udt_Trans(1, 2) = br.ReadSingle
                            udt_Trans(1, 3) = br.ReadSingle
                            udt_Trans(1, 4) = br.ReadSingle
                            udt_Trans(2, 1) = br.ReadSingle
                            udt_Trans(2, 2) = br.ReadSingle
                            udt_Trans(2, 3) = br.ReadSingle
                            udt_Trans(2, 4) = br.ReadSingle
                            udt_Trans(3, 1) = br.ReadSingle
                            udt_Trans(3, 2) = br.ReadSingle
                            udt_Trans(3, 3) = br.ReadSingle
                            udt_Trans(3, 4) = br.ReadSingle
                            udt_Trans(4, 1) = br.ReadSingle
                            udt_Trans(4, 2) = br.ReadSingle
                            udt_Trans(4, 3) = br.ReadSingle
                            udt_Trans(4, 4) = br.ReadSingle
                            ' A fresh array for each instance keeps the shared templates
                            ' untouched, so later instances transform the original vertices.
                            Dim udt_PolygonTS(l_PolygonCount) As type_Polygon
                            For m As Integer = 0 To l_PolygonCount - 1
                                Dim n As Integer
                                n = udt_Polygon(m).l_NumberVertices
                                udt_PolygonTS(m).l_NumberVertices = n
                                ReDim udt_PolygonTS(m).udt_Vertex(n)
                                For x As Integer = 0 To n - 1
                                    udt_PolygonTS(m).udt_Vertex(x) = VectorTransform(udt_Polygon(m).udt_Vertex(x), udt_Trans)
                                Next x
                            Next m
                            dd.CollectionPolyline.AddCollectionFromPolyLine(udt_PolygonTS, l_PolygonCount, l_ColorValue, l_FillType, l_FillColor, l_Type, 0, DrawData.EntityTypes.ModelElement, DrawData.LayerTypes.ModelElements)
                        Next l
                    Next j

                    Dim l_BGImageCount As Integer = br.ReadInt32
                    Dim s_FileLabel As String
                    Dim l_Transparent As Single = 0
                    Dim bln_FirstPass As Boolean = False
                    Dim BgImage As Bitmap

                    ' ProjectResources being Nothing marks the first load. Only then are images
                    ' read from disk and stored; later loads look them up by path in the lists
                    ' built here.
                    If IsNothing(ProjectResources) Then
                        bln_FirstPass = True
                        ProjectResources = New IllustrationGraphicResources
                        ProjectResources.bgImageFilesNames = New List(Of String)
                        ProjectResources.bgImages = New List(Of Image)
                    End If

                    ' The whole path is lowercased before the file name is removed, so built paths
                    ' are lowercase. For example, "C:\Proj\Geo\Project.geo" gives "c:\proj\geo\".
                    Dim geoShort As String = GeoFile.ToLower.Replace("project.geo", "")
                    'load bg images
                    For j = 0 To l_BGImageCount - 1
                        s_FileLabel = GetStringFromBytes(br)
                        l_LayerID = br.ReadInt32
                        l_Transparent = br.ReadSingle
                        Dim s_ImagePath As String = ""
                        Try
                            s_ImagePath = geoShort & s_FileLabel
                            ' An empty label takes the first file that GetFiles lists in the
                            ' BGImages folder, two GoUpOneDirectory steps above the geometry
                            ' folder. If that folder is empty, the path stays at the geometry
                            ' folder itself.
                            If String.IsNullOrEmpty(s_FileLabel) Then
                                Dim dir As String = FileIO.GoUpOneDirectory(FileIO.GoUpOneDirectory(geoShort))
                                Dim files As String() = System.IO.Directory.GetFiles(dir & "BGImages\")
                                For Each p As String In files
                                    s_ImagePath = p
                                    Exit For
                                Next
                            End If
                            ' Fallbacks in order: the label inside BGImages, then any .bmp there
                            ' whose file name matches the label's file name, ignoring case.
                            If Not IO.File.Exists(s_ImagePath) Then
                                'when the file does not match what is in geo file- look in BG images for a match
                                Dim newDir As String = FileIO.GoUpOneDirectory(geoShort)
                                newDir = FileIO.GoUpOneDirectory(newDir)
                                newDir += "BGImages\"

                                s_ImagePath = newDir & s_FileLabel
                                If Not IO.File.Exists(s_ImagePath) Then
                                    Dim files As String() = System.IO.Directory.GetFiles(newDir, "*.bmp")
                                    For Each f In files
                                        If String.Equals(System.IO.Path.GetFileName(f), System.IO.Path.GetFileName(s_FileLabel), StringComparison.OrdinalIgnoreCase) Then
                                            s_ImagePath = f
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            BgImage = Nothing
                            If bln_FirstPass = True Then
                                ' Only the first pass requires the file to exist. The message is
                                ' wrapped by the Catch below, so a missing image aborts the whole
                                ' load.
                                If Not IO.File.Exists(s_ImagePath) Then Throw New Exception("Background image missing from: " & s_ImagePath)
                                BgImage = New Bitmap(s_ImagePath)
                                ' A value of exactly 1.0 leaves the bitmap as loaded. Otherwise
                                ' the opacity passed on is 1 minus the value, so 0.25 gives 0.75.
                                If l_Transparent <> 1.0 Then
                                    BgImage = CYRINO.CHelpers.Drawing.ChangeImageOpacity(BgImage, 1 - l_Transparent)
                                End If

                                'Add to project resources
                                ProjectResources.bgImageFilesNames.Add(s_ImagePath)
                                ProjectResources.bgImages.Add(BgImage)

                            Else
                                'we have already added the ProjectResources - skip on load and get reference to image for object
                                Dim imageIndex As Integer = 0
                                ' No early exit, so if a path appears more than once the last
                                ' matching image wins. With no match, BgImage stays Nothing.
                                For Each e In ProjectResources.bgImageFilesNames
                                    If e = s_ImagePath Then
                                        BgImage = ProjectResources.bgImages.Item(imageIndex)
                                    End If
                                    imageIndex += 1
                                Next
                            End If

                            ' Called on both passes because it consumes the rest of the image
                            ' record from the stream. Skipping it would misalign every read that
                            ' follows.
                            dd.CollectionImage.AddImageFromStream(BgImage, l_LayerID, br)
                        Catch ex As Exception
                            ' Every failure in this record, including a missing BGImages folder
                            ' from GetFiles, is rethrown with the resolved path in the message.
                            Throw New Exception("Cannot open image from geometry file '" & s_ImagePath & "' " & ex.Message)
                        End Try
                    Next j

                    'get calc zone boundaries
                    Try
                        ' The boundary section is optional. Any error, including reaching the end
                        ' of the stream, is swallowed, and polygons added before the error stay in
                        ' the drawing.
                        l_CalcSurface = 0
                        i = br.ReadInt32
                        UpdateStatus("Geometry - Loading " & i & " calc zones...", 9, 10)
                        For j = 0 To i - 1
                            l_Type = br.ReadInt32
                            ' The outer boundary and each of its inner point-collection polygons
                            ' share this one id.
                            l_CalcZoneIDCounter = dd.CreateNewId() + 1
                            l_ColorValue = br.ReadInt32
                            l_FillType = br.ReadInt32
                            l_FillColor = br.ReadInt32
                            dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_CalcZoneIDCounter, DrawData.EntityTypes.Grid, DrawData.LayerTypes.Zones)
                            l_NumPointCollections = br.ReadInt32

                            For k As Integer = 0 To l_NumPointCollections - 1
                                l_ColorValue = br.ReadInt32
                                l_FillType = br.ReadInt32
                                l_FillColor = br.ReadInt32
                                dd.CollectionPolygon.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, l_Type, l_CalcZoneIDCounter, DrawData.EntityTypes.Grid, DrawData.LayerTypes.Zones)
                            Next k
                        Next j
                    Catch ex As Exception
                        'no calc zones with boundary
                    End Try

                Case 1
                    'Source graphics
                    Me.UpdateStatus("Geometry - Loading source type...")
                    'get source boundary
                    Dim n As Integer = br.ReadInt32
                    ' Source files have no header beyond the count. Each part repeats the project
                    ' footprint pattern (two polygon collections, a polyline collection and a
                    ' flagged optional polyline), all with type and layer 0.
                    For i = 0 To n - 1
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                        dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, True, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                        dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Sketch)
                        If br.ReadInt32 = 1 Then
                            'add true source line on sources layer
                            dd.CollectionPolyline.AddSingleFromStream(br, l_ColorValue, l_FillType, l_FillColor, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                        End If
                    Next i
                    ' An optional node shape follows when the flag equals 1, in the same form as
                    ' in the project layout.
                    If br.ReadInt32 = 1 Then
                        'add true source line on sources layer
                        l_ColorValue = br.ReadInt32
                        l_FillType = br.ReadInt32
                        l_FillColor = br.ReadInt32
                        dd.CollectionPolygon.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, False, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Geometry)
                        dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Sketch)
                    End If

                Case 2
                    'Result graphics
                    Me.UpdateStatus("Geometry - Loading point...")
                    ' A result file holds one record head and a single polyline collection.
                    l_ColorValue = br.ReadInt32
                    l_FillType = br.ReadInt32
                    l_FillColor = br.ReadInt32
                    dd.CollectionPolyline.AddCollectionFromStream(br, l_ColorValue, l_FillType, l_FillColor, 0, 0, DrawData.EntityTypes.Sketch, DrawData.LayerTypes.Sketch)

            End Select
            Finally
                ' Runs on success and on every exception, closing the reader along with the
                ' FileStream it wraps.
                br.Close()
            End Try

            Return True
        End Function


        ''' <summary>
        ''' Strings are stored as an Int32 length followed by one byte per character. ChrW maps each
        ''' byte 0 to 255 to the code point of the same value, so multi-byte encodings are not
        ''' decoded. A zero or negative length returns an empty string.
        ''' </summary>
        Private Function GetStringFromBytes(br As IO.BinaryReader) As String
            'read the length of the string (32bit signed)
            Dim nLen As Int32 = ReadCount(br, 1)
            Dim s As String = ""     'String to hold the string data.

            'read each char from the reader
            For i As Int32 = 0 To nLen - 1
                Dim c As Char = ChrW(br.ReadByte()) 'convert the byte back to a char.
                s = s & c                           'concat the char into the string.
            Next

            Return s
        End Function

        ''' <summary>
        ''' Reads an Int32 count and rejects it when count times the minimum item size is more than
        ''' the bytes left in the stream. For example, 10 items of 12 bytes need 120 bytes, so with
        ''' 100 bytes left it throws. Zero and negative counts are returned unchanged, and loops up
        ''' to count - 1 then run no times.
        ''' </summary>
        Private Function ReadCount(br As IO.BinaryReader, itemSize As Integer) As Integer
            Dim n As Integer = br.ReadInt32()
            Dim remaining As Long = br.BaseStream.Length - br.BaseStream.Position
            ' The product is taken as Long so a large count such as 100,000,000 times 28 cannot
            ' overflow Integer before the comparison.
            If n > 0 AndAlso CLng(n) * itemSize > remaining Then
                Throw New IO.InvalidDataException("Count exceeds the remaining geometry data.")
            End If
            Return n
        End Function

#Region " MATHEMATIC "

        ''' <summary>
        ''' Applies the rows 1 to 3 of a 1-based matrix as an affine transform: three rotation/scale
        ''' columns plus translation in column 4. For example, the identity with t(1,4) = 10 maps
        ''' (1, 2, 3) to (11, 2, 3).
        ''' </summary>
        Public Function VectorTransform(ByVal vec As type_3D, ByVal t As Single(,)) As type_3D
            VectorTransform.X = vec.X * t(1, 1) + vec.Y * t(1, 2) + vec.Z * t(1, 3) + t(1, 4)
            VectorTransform.Y = vec.X * t(2, 1) + vec.Y * t(2, 2) + vec.Z * t(2, 3) + t(2, 4)
            VectorTransform.Z = vec.X * t(3, 1) + vec.Y * t(3, 2) + vec.Z * t(3, 3) + t(3, 4)
        End Function


#End Region

    End Class
End Namespace
