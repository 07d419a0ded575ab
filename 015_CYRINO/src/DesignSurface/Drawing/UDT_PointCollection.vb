' Keeps a growing array of point sets, each with its own marker style, colour, size, layer and
' visibility flag, and draws every point as a small marker on a GDI+ surface. Points are stored as
' 3D coordinates: SetViewSystem3D projects them into the parallel POINTS2D array,
' UpdateViewSystem3D maps those to the viewport and can flag points outside a clipping rectangle,
' and Draw renders only visible sets and visible points. CreateNewInstance, AddSingle and
' CreateNewPointCollection each append a set and make it the current one, which the indexed
' AddSingle overload writes into. DrawPoint and ToPolygon share one four-point scratch array for
' marker outlines, and ToPolygon turns a marker into a scaled polygon with Y flipped.
Imports System.Drawing.Drawing2D
Namespace DesignSurface.Drawing
    <Serializable()> Public Class UDT_PointCollection
        Inherits UDT_BaseCollection
        Implements ICloneable

#Region " Members "
        ''' <summary>
        ''' One point set: display settings plus two parallel arrays, Points3D holding the source
        ''' coordinates and POINTS2D holding their projected screen positions and per-point
        ''' visibility.
        ''' </summary>
        <Serializable()> Public Class type_PointCollection
            Public Visible As Boolean
            Public LayerID As Integer
            Public EntityID As Integer
            Public EntityType As DrawData.EntityTypes
            Public LayerType As DrawData.LayerTypes
            Public LineColor As Color
            Public PointStyle As Integer
            Public NumberPixels As Integer
            Public POINTS2D() As Common.POINTAPI
            Public Points3D() As Common.type_3D
            ''' <summary>
            ''' Copies the scalar settings, sizes both new arrays from the length of Points3D, and
            ''' copies each vertex into new values, so the copy shares no array with its source.
            ''' </summary>
            Public Function Clone() As type_PointCollection
                Dim returnPointCollection As type_PointCollection = New type_PointCollection
                returnPointCollection.Visible = Me.Visible
                returnPointCollection.LayerID = Me.LayerID
                returnPointCollection.EntityID = Me.EntityID
                returnPointCollection.EntityType = Me.EntityType
                returnPointCollection.LayerType = Me.LayerType
                returnPointCollection.LineColor = Me.LineColor
                returnPointCollection.PointStyle = Me.PointStyle
                returnPointCollection.NumberPixels = Me.NumberPixels
                Dim numberUDT_Vertex As Integer = Me.Points3D.Length
                ReDim returnPointCollection.Points3D(numberUDT_Vertex - 1)
                ReDim returnPointCollection.POINTS2D(numberUDT_Vertex - 1)

                ' Any exception raised inside the loop is swallowed and the copy is still
                ' returned; entries from the failing index onward keep their default values.
                Try
                    For i As Integer = 0 To numberUDT_Vertex - 1
                        returnPointCollection.Points3D(i) = Common.Assign3D(Me.Points3D(i).X, Me.Points3D(i).Y, Me.Points3D(i).Z)
                        ' Only X and Y are passed to the new POINTAPI.
                        returnPointCollection.POINTS2D(i) = New Common.POINTAPI(Me.POINTS2D(i).X, Me.POINTS2D(i).Y)
                    Next
                Catch ex As Exception

                End Try
                Return returnPointCollection
            End Function
        End Class
        ''' <summary>
        ''' One entry per point set. Every loop stops at ml_NumberCollections - 1, so a spare slot
        ''' left at the end by the resizing code is never read.
        ''' </summary>
        Private mudt_Collection() As type_PointCollection
        ''' <summary>
        ''' Four-corner scratch outline shared by DrawPoint and ToPolygon; ReDimTempPointColl
        ''' reallocates it before each use, and ToPolygon reads it back right after filling it.
        ''' </summary>
        Private mudt_PointPolylines() As Common.POINTAPI = New Common.POINTAPI(0) {}
        ''' <summary>
        ''' Excluded from serialization, so on a deserialized instance it is Nothing until DrawPoint
        ''' creates it again.
        ''' </summary>
        <NonSerialized()> Private path As System.Drawing.Drawing2D.GraphicsPath = New Drawing2D.GraphicsPath
#End Region

#Region " Properties "
        Public ReadOnly Property NumberPointCollections() As Integer
            Get
                ' Counts point sets, not individual points.
                NumberPointCollections = ml_NumberCollections
            End Get
        End Property
        ''' <summary>
        ''' Returns the stored instance itself, so changes made through it, as UpdatePointSize
        ''' makes, alter the collection; an index outside the array throws.
        ''' </summary>
        Public Function PointCollection(ByVal xl_indexCollection As Integer) As type_PointCollection
            PointCollection = mudt_Collection(xl_indexCollection)
        End Function
#End Region

#Region " Methods "

        ''' <summary>
        ''' Appends an empty set and makes it current. The count goes up first, the array upper
        ''' bound is then set to the new count, and the set is stored at count - 1. LineWidth is not
        ''' stored.
        ''' </summary>
        Public Sub CreateNewInstance(ByVal xl_Color As Color, ByVal xl_NumberPixels As Integer, ByVal xl_PointStyle As GraphicObjects.Enums.PointStyles, ByVal LineWidth As Single, Optional ByVal xl_Layer As Integer = -1)

            ml_NumberCollections = ml_NumberCollections + 1
            ReDim Preserve mudt_Collection(ml_NumberCollections)
            ml_CurrentCollection = ml_NumberCollections - 1

            mudt_Collection(ml_CurrentCollection) = New type_PointCollection
            With mudt_Collection(ml_CurrentCollection)
                .LineColor = xl_Color
                .NumberPixels = xl_NumberPixels
                .PointStyle = xl_PointStyle
                .LayerID = xl_Layer
                .Visible = True
                ' ReDim to -1 gives zero-length arrays, so the set holds no points and the drawing
                ' and projection loops pass over it.
                ReDim .Points3D(-1)
                ReDim .POINTS2D(-1)
            End With


        End Sub
        ''' <summary>
        ''' Appends a set holding exactly one point taken from a pixel position. Z is set to 0 and
        ''' POINTS2D gets the same X and Y directly, so the point can be drawn before any
        ''' projection. The array is grown to an upper bound equal to the old count, which is
        ''' exactly the index written below.
        ''' </summary>
        Public Sub AddSingle(ByRef pt As System.Drawing.Point, ByVal xl_Color As System.Drawing.Color, ByVal xl_NumberPixels As Integer, ByVal xl_PointStyle As GraphicObjects.Enums.PointStyles,
                             ByVal l_LineWidth As Single, Optional ByVal xl_Layer As Integer = -1)

            ReDim Preserve mudt_Collection(ml_NumberCollections)
            Dim newCollection As type_PointCollection = New type_PointCollection
            With newCollection
                .LineColor = xl_Color
                .NumberPixels = xl_NumberPixels
                .PointStyle = xl_PointStyle
                .LayerID = xl_Layer
                .Visible = True
                ReDim .Points3D(0)
                ReDim .POINTS2D(0)
                With newCollection
                    .Points3D(0) = Common.Assign3D(pt.X, pt.Y, 0)
                    .POINTS2D(0) = New Common.POINTAPI(pt.X, pt.Y)
                End With
                ' The count and current index change only after the set is fully built, so the new
                ' set becomes current.
                ml_NumberCollections = ml_NumberCollections + 1
                ml_CurrentCollection = ml_NumberCollections - 1
                mudt_Collection(ml_CurrentCollection) = newCollection
            End With

        End Sub
        ''' <summary>
        ''' Writes one 3D point into the current set at pointIndex. The array must already be sized,
        ''' as CreateNewPointCollection does; otherwise the index is out of range. POINTS2D is left
        ''' alone, so the point shows only after SetViewSystem3D.
        ''' </summary>
        Public Sub AddSingle(ByVal pointIndex As Integer, ByRef pt As Common.type_3D)
            mudt_Collection(ml_CurrentCollection).Points3D(pointIndex) = Common.Assign3D(pt.X, pt.Y, pt.Z)
        End Sub
        ''' <summary>
        ''' Appends a set with room for NumberToAdd points and makes it current. The slots hold
        ''' default values until the caller fills Points3D through the indexed AddSingle and
        ''' projects them. Example: NumberToAdd 3 gives ReDim (2), so indices 0 to 2. LayerType is
        ''' what Draw later passes to Layers.IsLayerVisible.
        ''' </summary>
        Public Sub CreateNewPointCollection(ByVal NumberToAdd As Integer, ByVal xl_Color As Color, ByVal xl_NumberPixels As Integer,
                                            ByVal xl_PointStyle As GraphicObjects.Enums.PointStyles, ByVal l_LineWidth As Single,
                                            ByVal xl_Layer As Integer, ByVal EntityID As Integer, ByVal EntityType As DrawData.EntityTypes, Optional ByVal LayerType As DrawData.LayerTypes = DrawData.LayerTypes.IllBackGround)
            ReDim Preserve mudt_Collection(ml_NumberCollections)
            Dim newCollection As type_PointCollection = New type_PointCollection
            With newCollection
                .EntityID = EntityID
                .EntityType = EntityType
                .LayerType = LayerType
                .LayerID = xl_Layer
                .Visible = True
                .LineColor = xl_Color
                .NumberPixels = xl_NumberPixels
                .PointStyle = xl_PointStyle
                ReDim .Points3D(NumberToAdd - 1)
                ReDim .POINTS2D(NumberToAdd - 1)
                ml_NumberCollections = ml_NumberCollections + 1
                ml_CurrentCollection = ml_NumberCollections - 1
                mudt_Collection(ml_CurrentCollection) = newCollection
            End With


        End Sub
        ''' <summary>
        ''' Walks the sets in order. A set is drawn only when its Visible flag is set and, with
        ''' layer filtering on, when its LayerType is visible; within it, only points whose
        ''' isVisible flag is set are drawn. Each set's colour is put on the shared pen and brush
        ''' before its points are drawn.
        ''' </summary>
        Public Overrides Sub Draw(ByVal g As Graphics, isCropped As Boolean, cropRect As Rectangle, EnableDrawingLayers As Boolean, Layers As VSLLayers)

            ' Stays True when EnableDrawingLayers is off, so layers then hide nothing.
            Dim touchingPage As Boolean = True
            With Me
                For i As Integer = 0 To ml_NumberCollections - 1
                    With mudt_Collection(i)
                        If EnableDrawingLayers Then touchingPage = Layers.IsLayerVisible(.LayerType)
                        If .Visible Then
                            If touchingPage Then
                                ' Pen and brush are written only when they differ, which skips
                                ' needless property sets from one set to the next.
                                If myPen.Color <> .LineColor Then myPen.Color = .LineColor
                                ' A width of 0 makes GDI+ draw one-pixel lines whatever the
                                ' transform, so marker outlines stay thin.
                                If myPen.Width <> 0 Then myPen.Width = 0.0!
                                If myBrush.Color <> .LineColor Then myBrush.Color = .LineColor
                                For j As Integer = 0 To .POINTS2D.Length - 1
                                    ' isVisible is the flag the clipping branch of
                                    ' UpdateViewSystem3D sets.
                                    If .POINTS2D(j).isVisible Then
                                        DrawPoint(g, mudt_Collection(i), .POINTS2D(j))
                                    End If
                                Next
                            End If
                        End If
                    End With
                Next
            End With

        End Sub
        ''' <summary>
        ''' Gives every set the same marker size derived from text size, replacing the sizes given
        ''' at creation. Example: fontSize 10 and textScale 1.5 give 12 * 1.5 * 0.4 = 7.2, stored in
        ''' the Integer field as 7.
        ''' </summary>
        Public Sub UpdatePointSize(ByVal fontSize As Single, ByVal textScale As Single)
            With Me
                For i As Integer = 0 To .NumberPointCollections - 1
                    .PointCollection(i).NumberPixels = (fontSize + 2) * textScale * 0.4
                Next
            End With
        End Sub
        ''' <summary>
        ''' Allocates four fresh POINTAPI values. Each caller then writes all four X/Y pairs, so
        ''' nothing from the previous marker carries over.
        ''' </summary>
        Private Sub ReDimTempPointColl()
            ReDim mudt_PointPolylines(3)
            mudt_PointPolylines(0) = New Common.POINTAPI
            mudt_PointPolylines(1) = New Common.POINTAPI
            mudt_PointPolylines(2) = New Common.POINTAPI
            mudt_PointPolylines(3) = New Common.POINTAPI
        End Sub
        ''' <summary>
        ''' center is the projected point. The marker is sized from NumberPixels around it, and path
        ''' is reset on every call.
        ''' </summary>
        Private Sub DrawPoint(ByVal g As Graphics, ByRef xudt_PointCollection As type_PointCollection,
                              ByVal center As Common.POINTAPI)
            ' The Nothing branch covers a deserialized instance, whose non-serialized path was not
            ' restored.
            If path Is Nothing Then path = New Drawing2D.GraphicsPath Else path.Reset()
            With xudt_PointCollection
                ' Size captured before the Select; only the Point_and_Cross branch reads it.
                Dim h As Integer = .NumberPixels
                ' A style value not listed below draws nothing.
                Select Case .PointStyle
                    ' Two lines, each NumberPixels long, through the centre. Example: size 6 at
                    ' (100,50) gives (100,47)-(100,53) and (97,50)-(103,50).
                    Case GraphicObjects.Enums.PointStyles.Cross
                        .NumberPixels = .NumberPixels
                        g.DrawLine(myPen, CInt(center.X), CInt(center.Y - .NumberPixels / 2), CInt(center.X), CInt(center.Y + .NumberPixels / 2))
                        g.DrawLine(myPen, CInt(center.X - .NumberPixels / 2), CInt(center.Y), CInt(center.X + .NumberPixels / 2), CInt(center.Y))
                    ' Tips at top, right, bottom and left, half the size from the centre; three
                    ' lines plus CloseFigure make the fourth edge, and only the outline is drawn.
                    Case GraphicObjects.Enums.PointStyles.Diamond
                        ReDimTempPointColl()
                        mudt_PointPolylines(0).X = center.X
                        mudt_PointPolylines(0).Y = center.Y - .NumberPixels / 2
                        mudt_PointPolylines(1).X = center.X + .NumberPixels / 2
                        mudt_PointPolylines(1).Y = center.Y
                        mudt_PointPolylines(2).X = center.X
                        mudt_PointPolylines(2).Y = center.Y + .NumberPixels / 2
                        mudt_PointPolylines(3).X = center.X - .NumberPixels / 2
                        mudt_PointPolylines(3).Y = center.Y
                        path.AddLine(mudt_PointPolylines(0).X, mudt_PointPolylines(0).Y,
                                   mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y)
                        path.AddLine(mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y,
                                   mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y)
                        path.AddLine(mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y,
                                   mudt_PointPolylines(3).X, mudt_PointPolylines(3).Y)
                        path.CloseFigure()
                        g.DrawPath(myPen, path)

                    ' Square with half-side NumberPixels / 3, filled with the brush and then
                    ' outlined. Example: size 6 puts the corners 2 pixels from the centre on each
                    ' axis.
                    Case GraphicObjects.Enums.PointStyles.Point
                        ReDimTempPointColl()
                        mudt_PointPolylines(0).X = center.X - .NumberPixels / 3
                        mudt_PointPolylines(0).Y = center.Y - .NumberPixels / 3
                        mudt_PointPolylines(1).X = center.X - .NumberPixels / 3
                        mudt_PointPolylines(1).Y = center.Y + .NumberPixels / 3
                        mudt_PointPolylines(2).X = center.X + .NumberPixels / 3
                        mudt_PointPolylines(2).Y = center.Y + .NumberPixels / 3
                        mudt_PointPolylines(3).X = center.X + .NumberPixels / 3
                        mudt_PointPolylines(3).Y = center.Y - .NumberPixels / 3

                        path.AddLine(mudt_PointPolylines(0).X, mudt_PointPolylines(0).Y,
                                     mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y)
                        path.AddLine(mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y,
                                     mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y)
                        path.AddLine(mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y,
                                     mudt_PointPolylines(3).X, mudt_PointPolylines(3).Y)
                        path.CloseFigure()
                        g.FillPath(myBrush, path)
                        g.DrawPath(myPen, path)
                    ' Same corners as the Point style but drawn as an outline only, so the two
                    ' styles differ only by the fill.
                    Case GraphicObjects.Enums.PointStyles.Square
                        ReDimTempPointColl()
                        mudt_PointPolylines(0).X = center.X - .NumberPixels / 3
                        mudt_PointPolylines(0).Y = center.Y - .NumberPixels / 3
                        mudt_PointPolylines(1).X = center.X - .NumberPixels / 3
                        mudt_PointPolylines(1).Y = center.Y + .NumberPixels / 3
                        mudt_PointPolylines(2).X = center.X + .NumberPixels / 3
                        mudt_PointPolylines(2).Y = center.Y + .NumberPixels / 3
                        mudt_PointPolylines(3).X = center.X + .NumberPixels / 3
                        mudt_PointPolylines(3).Y = center.Y - .NumberPixels / 3

                        path.AddLine(mudt_PointPolylines(0).X, mudt_PointPolylines(0).Y,
                                     mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y)
                        path.AddLine(mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y,
                                     mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y)
                        path.AddLine(mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y,
                                     mudt_PointPolylines(3).X, mudt_PointPolylines(3).Y)
                        path.CloseFigure()
                        g.DrawPath(myPen, path)
                    ' Four spokes from the corners into the centre. AddLine joins each new segment
                    ' to the end of the previous one, so the joining lines run from the centre out
                    ' to the next corner and retrace the spokes; the result is still just the two
                    ' diagonals.
                    Case GraphicObjects.Enums.PointStyles.X
                        ReDimTempPointColl()
                        mudt_PointPolylines(0).X = center.X - .NumberPixels / 2
                        mudt_PointPolylines(0).Y = center.Y - .NumberPixels / 2
                        mudt_PointPolylines(1).X = center.X + .NumberPixels / 2
                        mudt_PointPolylines(1).Y = center.Y + .NumberPixels / 2
                        mudt_PointPolylines(2).X = center.X - .NumberPixels / 2
                        mudt_PointPolylines(2).Y = center.Y + .NumberPixels / 2
                        mudt_PointPolylines(3).X = center.X + .NumberPixels / 2
                        mudt_PointPolylines(3).Y = center.Y - .NumberPixels / 2

                        path.AddLine(mudt_PointPolylines(0).X, mudt_PointPolylines(0).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(3).X, mudt_PointPolylines(3).Y,
                                     center.X, center.Y)
                        g.DrawPath(myPen, path)
                    ' The X of the branch above plus the two lines of the Cross style, both sized
                    ' from h.
                    Case GraphicObjects.Enums.PointStyles.Point_and_Cross
                        ReDimTempPointColl()
                        mudt_PointPolylines(0).X = center.X - h / 2
                        mudt_PointPolylines(0).Y = center.Y - h / 2
                        mudt_PointPolylines(1).X = center.X + h / 2
                        mudt_PointPolylines(1).Y = center.Y + h / 2
                        mudt_PointPolylines(2).X = center.X - h / 2
                        mudt_PointPolylines(2).Y = center.Y + h / 2
                        mudt_PointPolylines(3).X = center.X + h / 2
                        mudt_PointPolylines(3).Y = center.Y - h / 2

                        path.AddLine(mudt_PointPolylines(0).X, mudt_PointPolylines(0).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(2).X, mudt_PointPolylines(2).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(1).X, mudt_PointPolylines(1).Y,
                                     center.X, center.Y)
                        path.AddLine(mudt_PointPolylines(3).X, mudt_PointPolylines(3).Y,
                                     center.X, center.Y)
                        g.DrawPath(myPen, path)
                        g.DrawLine(myPen, CInt(center.X), CInt(center.Y - h / 2), CInt(center.X), CInt(center.Y + h / 2))
                        g.DrawLine(myPen, CInt(center.X - h / 2), CInt(center.Y), CInt(center.X + h / 2), CInt(center.Y))
                End Select
            End With
        End Sub
        ''' <summary>
        ''' Builds a four-vertex polygon around point point2DIndex of set index, using the same
        ''' marker geometry as DrawPoint, then converts each vertex from screen position to page
        ''' coordinates. A PointStyle of -1 means the set's own style is used.
        ''' </summary>
        Public Function ToPolygon(ByVal index As Integer, ByVal point2DIndex As Integer,
                                            ByVal X As Single, ByVal Y As Single, ByVal maxExtents As Single,
                                            ByVal Scale As Single, ByVal pageScale As Single,
                                            Optional ByVal PointStyle As GraphicObjects.Enums.PointStyles = -1) As Common.type_Polygon

            With Me
                With .mudt_Collection(index)
                    Dim fromPoint As Common.POINTAPI = .POINTS2D(point2DIndex)
                    ToPolygon = New Common.type_Polygon
                    If PointStyle = -1 Then PointStyle = .PointStyle
                    Select Case PointStyle
                        ' Vertex order is top, bottom, left, right: the tips of the cross rather
                        ' than a convex outline.
                        Case GraphicObjects.Enums.PointStyles.Cross
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 2
                            mudt_PointPolylines(1).X = fromPoint.X
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(2).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(2).Y = fromPoint.Y
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(3).Y = fromPoint.Y

                        Case GraphicObjects.Enums.PointStyles.Diamond
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 2
                            mudt_PointPolylines(1).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(1).Y = fromPoint.Y
                            mudt_PointPolylines(2).X = fromPoint.X
                            mudt_PointPolylines(2).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(3).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(3).Y = fromPoint.Y


                        Case GraphicObjects.Enums.PointStyles.Point
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X - .NumberPixels / 3
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 3
                            mudt_PointPolylines(1).X = fromPoint.X - .NumberPixels / 3
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 3
                            mudt_PointPolylines(2).X = fromPoint.X + .NumberPixels / 3
                            mudt_PointPolylines(2).Y = fromPoint.Y + .NumberPixels / 3
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 3
                            mudt_PointPolylines(3).Y = fromPoint.Y - .NumberPixels / 3


                        Case GraphicObjects.Enums.PointStyles.Square
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X - .NumberPixels / 3
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 3
                            mudt_PointPolylines(1).X = fromPoint.X - .NumberPixels / 3
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 3
                            mudt_PointPolylines(2).X = fromPoint.X + .NumberPixels / 3
                            mudt_PointPolylines(2).Y = fromPoint.Y + .NumberPixels / 3
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 3
                            mudt_PointPolylines(3).Y = fromPoint.Y - .NumberPixels / 3


                        Case GraphicObjects.Enums.PointStyles.X
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 2
                            mudt_PointPolylines(1).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(2).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(2).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(3).Y = fromPoint.Y - .NumberPixels / 2

                        ' The cross tips are written first and then overwritten by the X corners,
                        ' so any other style yields the corners of the X.
                        Case Else
                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 2
                            mudt_PointPolylines(1).X = fromPoint.X
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 2

                            mudt_PointPolylines(2).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(2).Y = fromPoint.Y
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(3).Y = fromPoint.Y

                            ReDimTempPointColl()
                            mudt_PointPolylines(0).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(0).Y = fromPoint.Y - .NumberPixels / 2
                            mudt_PointPolylines(1).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(1).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(2).X = fromPoint.X - .NumberPixels / 2
                            mudt_PointPolylines(2).Y = fromPoint.Y + .NumberPixels / 2
                            mudt_PointPolylines(3).X = fromPoint.X + .NumberPixels / 2
                            mudt_PointPolylines(3).Y = fromPoint.Y - .NumberPixels / 2

                    End Select
                End With
                With ToPolygon
                    ' Taken from the scratch array, which ReDimTempPointColl leaves at four
                    ' entries.
                    .l_NumberVertices = mudt_PointPolylines.Length
                    ReDim .udt_Vertex(.l_NumberVertices)
                    For i As Integer = 0 To mudt_PointPolylines.Length - 1
                        ' Scales and offsets each vertex, multiplies by pageScale, and flips Y
                        ' against maxExtents. Example: X 10 and Y 4 with Scale 2, offsets 5 and 0,
                        ' maxExtents 100 and pageScale 1 give (25, 92).
                        .udt_Vertex(i) = Common.Assign3D((mudt_PointPolylines(i).X * Scale + X) * pageScale,
                                         (maxExtents - (mudt_PointPolylines(i).Y * Scale + Y)) * pageScale, 0)

                    Next
                End With
            End With
        End Function
        ''' <summary>
        ''' Resets both counters and leaves a single empty slot, the same state New produces; the
        ''' pen, brush and scratch array are left alone.
        ''' </summary>
        Public Overridable Sub Clear()
            ml_CurrentCollection = 0
            ml_NumberCollections = 0
            ReDim mudt_Collection(0)
        End Sub
        ''' <summary>
        ''' Projects every 3D point through LogicalWIndow.Convert3DtoLogicalCoordinate with the
        ''' current view system and overwrites POINTS2D, including the pixel positions AddSingle
        ''' stored directly. It writes POINTS2D by the index of Points3D, so it relies on the two
        ''' arrays having equal length, as every creation method here sets them.
        ''' </summary>
        Public Overrides Sub SetViewSystem3D()
            Dim udt_POINTAPI As Common.POINTAPI
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        For j As Integer = 0 To .Points3D.Length - 1
                            udt_POINTAPI = LogicalWIndow.Convert3DtoLogicalCoordinate(.Points3D(j), mudt_ViewSystem)
                            .POINTS2D(j) = udt_POINTAPI
                        Next
                    End With
                Next
            End With
        End Sub
        ''' <summary>
        ''' Maps each POINTS2D entry through MapToViewport and writes the result back in place, so
        ''' its input is whatever SetViewSystem3D or an earlier call left there.
        ''' </summary>
        Public Overrides Sub UpdateViewSystem3D(ClippingRegion As Rectangle)
            Dim udt_POINTAPIViewPort As Common.POINTAPI
            ' A zero width means no clipping region: no bounds test is made and isVisible is
            ' whatever MapToViewport returns.
            If ClippingRegion.Width = 0 Then
                For i As Integer = 0 To Me.ml_NumberCollections - 1
                    With Me.mudt_Collection(i)
                        For J As Integer = 0 To .POINTS2D.Length - 1
                            udt_POINTAPIViewPort = MapToViewport(.POINTS2D(J), Me.mudt_ViewSystem)
                            .POINTS2D(J) = udt_POINTAPIViewPort
                        Next
                    End With
                Next
            Else
                For i As Integer = 0 To Me.ml_NumberCollections - 1
                    With Me.mudt_Collection(i)
                        For J As Integer = 0 To .POINTS2D.Length - 1
                            udt_POINTAPIViewPort = MapToViewport(.POINTS2D(J), Me.mudt_ViewSystem)
                            ' Points outside ClippingRegion get isVisible cleared, and Draw then
                            ' skips them.
                            udt_POINTAPIViewPort.isVisible = PointIsInBounds(udt_POINTAPIViewPort, ClippingRegion)
                            .POINTS2D(J) = udt_POINTAPIViewPort
                        Next
                    End With
                Next
            End If
        End Sub
        ''' <summary>
        ''' Builds an independent copy: the pen and brush are cloned so drawing changes on one do
        ''' not touch the other, and each set is copied through type_PointCollection.Clone.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone

            Dim clonedCollection As UDT_PointCollection = New UDT_PointCollection
            clonedCollection.myPen = DirectCast(myPen.Clone(), System.Drawing.Pen)
            clonedCollection.myBrush = DirectCast(myBrush.Clone(), System.Drawing.SolidBrush)
            clonedCollection.ml_CurrentCollection = ml_CurrentCollection
            clonedCollection.ml_NumberCollections = ml_NumberCollections
            ' With no sets, the copy keeps the single empty slot its constructor made.
            If ml_NumberCollections > 0 Then
                ReDim clonedCollection.mudt_Collection(ml_NumberCollections - 1)
                For i As Integer = 0 To ml_NumberCollections - 1
                    clonedCollection.mudt_Collection(i) = mudt_Collection(i).Clone()
                Next
            End If

            Return clonedCollection
        End Function
        ''' <summary>
        ''' Returns the number of sets, not the number of points.
        ''' </summary>
        Public Overrides Function ItemCount() As Integer
            Return ml_NumberCollections
        End Function

        ''' <summary>
        ''' Folds the projected points of every visible set into the running minimum passed by
        ''' reference, so the caller must seed it first. Hidden sets are excluded, but the per-point
        ''' isVisible flag is not checked.
        ''' </summary>
        Public Sub MinCoordinate2D(ByRef xudt_Min As Common.POINTAPI)

            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        If .Visible Then
                            For J As Integer = 0 To .POINTS2D.Length - 1
                                LogicalWIndow.MinCoordinate2D(xudt_Min, .POINTS2D(J))
                            Next J
                        End If
                    End With
                Next
            End With
        End Sub
        ''' <summary>
        ''' Mirror of MinCoordinate2D: widens the running maximum passed by reference with the
        ''' projected points of every visible set.
        ''' </summary>
        Public Sub MaxCoordinate2D(ByRef xudt_Max As Common.POINTAPI)
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        If .Visible Then
                            For J As Integer = 0 To .POINTS2D.Length - 1
                                LogicalWIndow.MaxCoordinate2D(xudt_Max, .POINTS2D(J))
                            Next J
                        End If
                    End With
                Next
            End With
        End Sub
        ''' <summary>
        ''' Starts with one slot, so the first ReDim Preserve and the drawing loops always find an
        ''' allocated array.
        ''' </summary>
        Public Sub New()
            ReDim mudt_Collection(0)
        End Sub

#End Region

    End Class

End Namespace
