' Holds one drawing as five collections (points, polylines, polygons, text and images) and paints
' them onto a GDI+ Graphics under one translation and scale. A view system given to this object is
' pushed into every collection, and UpdateViewSystem asks each collection to refresh against a
' clipping rectangle. CalculateGeometryBounds measures and caches the extents of every collection
' except text. It also leaves the extreme points in maxPoint and minPoint, which CenterViewport
' reads, so bounds must be calculated before centering. Crop data set here goes to every
' collection except text, and loading from a file is handed by reflection to a loader in another
' assembly.
Imports System.IO
Imports CYRINO.GraphicObjects

Namespace DesignSurface.Drawing

    <Serializable()> Public Class DrawData
        Implements ICloneable

        Private mcls_UDT_PointCollection As New UDT_PointCollection 'instantiate the point collection
        Private mcls_UDT_PolylineCollection As New UDT_PolylineCollection 'instantiate the polyline collection
        Private mcls_UDT_PolygonCollection As New UDT_PolygonCollection 'instantiate the polygon collection
        Private mcls_UDT_TextCollection As New UDT_TextCollection 'instantiate the text collection
        Private mcls_UDT_ImageCollection As New UDT_ImageCollection
        Public bgImageFiles As New List(Of String)
        ''' <summary>
        ''' Multiplies the scale passed to Draw; the ScaleFactor setter keeps it above zero and
        ''' Clear puts it back to 1.
        ''' </summary>
        Private m_ScaleFactor As Double = 1 'scale factor for geometry
        Private m_CropData As cropData
        ''' <summary>
        ''' none and nil share the value 0, so either name may come back when a 0 is turned into
        ''' text.
        ''' </summary>
        Enum EntityTypes
            none = 0
            ContourLine = 1
            Template = 2
            PhotomWeb = 3
            LuminaireLabel = 4
            LuminiareAimLine = 5
            Luminiare = 6
            MaskingRegion = 7
            CalcNumber = 8
            CalcPoint = 9
            LuminairePole = 10
            Axis = 11
            AxisTick = 12
            CalcRectangle = 13
            Text = 14
            nil = 0
            AimLine = 15
            AxisLine = 16
            CallPoint = 17
            Grid = 18
            GridElevation = 19
            Lamps = 20
            LightCoverage = 21
            LumLabel = 22
            LuminairePolar = 23
            MaskZone = 24
            ModelElement = 25
            ModelGridAxis = 26
            ModelGridLine = 27
            Outline = 28
            PolyLine = 29
            PolyLineLabel = 30
            Sketch = 31
            SourceCenterlineBack = 32
            SourceFootprint = 33
            SourceLabelLoc = 34
            SourceNode = 35
            SourcePath = 36
            Symbol = 37
            ZoneOutline = 38
        End Enum
        ''' <summary>
        ''' Every name after Tables is an alias of an earlier value, so layers share numbers:
        ''' Geometry, ModelElements, ModelGrid and Sketch are all 1, and CalcPoints, Events and
        ''' StatisticalLayer are all 3.
        ''' </summary>
        Enum LayerTypes
            Illustration = 0
            IllBackGround = 1
            IllCalcPoints = 2
            IllCalcValues = 3
            IllContours = 4
            IllLuminaires = 5
            IllPhotomWebs = 6
            IllSolids = 7
            IllTemplates = 8
            Titleblock = 9
            Notes = 10
            Markup = 11
            Images = 12
            Luminairelocations = 13
            Luminaireschedule = 14
            Surfaceschedule = 15
            Lightlevelstatistics = 16
            Powerstatistics = 17
            Tables = 18
            CalcPoints = IllCalcValues
            CalcSurfaces = IllLuminaires
            Calc_Paths = IllLuminaires
            Events = IllCalcValues
            Geometry = IllBackGround
            ModelElements = IllBackGround
            ModelGrid = IllBackGround
            Sketch = IllBackGround
            Solids = IllSolids
            StatisticalLayer = IllCalcValues
            Surfaces = IllCalcPoints
            Zones = IllCalcPoints

        End Enum
        ''' <summary>
        ''' The ten names run in the same order as the first ten of UDT_BaseCollection.LineStyles,
        ''' so the numbers 0 to 9 match between the two; only that one also has Mixed.
        ''' </summary>
        Enum LineStyles
            Solid
            Border
            Center
            DashDot
            Dashed
            Divide
            Dot
            Hidden
            Phantom
            WideDot

        End Enum
        ''' <summary>
        ''' Once calculated it holds only a width and height, because X and Y are set to 0; a width
        ''' of 0 means not yet calculated or invalidated.
        ''' </summary>
        Protected m_rectGeometry As hpRectangle 'bounds of the geometry
        ''' <summary>
        ''' Written by MaxCoordinate2D and MinCoordinate2D and read by both CenterViewport
        ''' overloads.
        ''' </summary>
        Protected maxPoint As New POINTAPI
        Protected minPoint As New POINTAPI
        Protected mudt_ViewSystem As New ViewSystem
        Protected m_IsHighQuality As Boolean = False
        ''' <summary>
        ''' Set at construction; decides whether Draw paints polylines before polygons or after
        ''' them.
        ''' </summary>
        Protected m_IsIllustration As Boolean = False
        ''' <summary>
        ''' Compares the packed ARGB values, so a named color and an unnamed color with the same
        ''' channels count as equal, which Color's own equality would not.
        ''' </summary>
        Public Function ColorIsEqual(ByVal Color1 As Color, ByVal Color2 As Color) As Boolean

            If Color1.ToArgb() = Color2.ToArgb Then
                Return True
            Else
                Return False
            End If

        End Function
        ''' <summary>
        ''' Gives a number from 10000 to 99998, because the upper bound of Random.Next is exclusive;
        ''' nothing here checks it against ids already in use, so repeats are possible.
        ''' </summary>
        Public Function CreateNewId() As Integer

            Return rn.Next(10000, 99999)

        End Function
        ''' <summary>
        ''' Draw writes a stage marker here (100 to 106, or 150 in fast mode) before each step, so
        ''' after an exception it holds the last stage entered.
        ''' </summary>
        Protected m_stackLine As Integer = 0
        ''' <summary>
        ''' Shared by all instances and created once, so ids for every drawing come from one
        ''' sequence.
        ''' </summary>
        Shared rn As New Random()
        ''' <summary>
        ''' Per-call drawing state kept between the start and end of Draw; not serialized.
        ''' </summary>
        <NonSerialized()> Dim gCon As Drawing2D.GraphicsContainer = Nothing
        <NonSerialized()> Dim myMatrix As Drawing2D.Matrix = Nothing

        Public Sub SetUpAntiAlias()
            m_IsHighQuality = True
        End Sub
        ''' <summary>
        ''' Paints images, then polygons and polylines, then points, then text, under a transform
        ''' that moves the origin to (x, y) and scales by scale times ScaleFactor; Fast skips
        ''' images, points and text, leaving only the line work.
        ''' </summary>
        Public Sub Draw(ByVal g As System.Drawing.Graphics, x As Double, y As Double, Optional ByVal ToImage As Boolean = False, Optional ByVal Fast As Boolean = False, Optional ByVal scale As Single = 1, Optional ByVal noText As Boolean = False, Optional ByVal isCropped As Boolean = False, Optional ByVal CropRect As Rectangle = Nothing, Optional ByVal EnableDrawingLayers As Boolean = False, Optional ByVal Layers As VSLLayers = Nothing)

            ' The same test is repeated before EndContainer, and because scale has by then been
            ' multiplied by a nonzero factor, EndContainer is reached only when a container was
            ' begun.
            If ScaleFactor <> 0 AndAlso scale <> 0 Then
                ' Example: a caller scale of 2 with ScaleFactor 0.5 gives an effective 1, so no
                ' Scale is applied and text takes its crop-aware overload.
                scale *= m_ScaleFactor

                ' The container saves the caller's transform and clip so that EndContainer can
                ' restore them.
                gCon = g.BeginContainer

                ' Graphics.Transform hands back a copy of the matrix, which is why the changed
                ' matrix is assigned back below.
                myMatrix = g.Transform
                myMatrix.Translate(x, y)

                If scale <> 1 Then
                    ' Prepending makes points scale before the translation, so x and y stay
                    ' unscaled: with scale 2 and x 10, a point at 5 lands at 20.
                    myMatrix.Scale(scale, scale, Drawing2D.MatrixOrder.Prepend)
                End If

                g.Transform = myMatrix
            End If

            m_stackLine = 100
            If Fast = False Then
                mcls_UDT_ImageCollection.Draw(g, isCropped, CropRect, EnableDrawingLayers, Layers)
            Else
                m_stackLine = 150
            End If

            ' Whatever is drawn later lands on top: illustrations put polygons over polylines,
            ' other drawings put polylines over polygons.
            If m_IsIllustration = True Then
                m_stackLine = 101
                mcls_UDT_PolylineCollection.Draw(g, isCropped, CropRect, EnableDrawingLayers, Layers)
                m_stackLine = 102
                mcls_UDT_PolygonCollection.Draw(g, False, isCropped, CropRect, EnableDrawingLayers, Layers)
            Else
                m_stackLine = 103
                mcls_UDT_PolygonCollection.Draw(g, False, isCropped, CropRect, EnableDrawingLayers, Layers) 'draw stuff to screen
                m_stackLine = 104
                mcls_UDT_PolylineCollection.Draw(g, isCropped, CropRect, EnableDrawingLayers, Layers)
            End If
            m_stackLine = 105
            If Fast = False Then
                mcls_UDT_PointCollection.Draw(g, isCropped, CropRect, EnableDrawingLayers, Layers)
            End If
            m_stackLine = 105
            m_stackLine = 106
            If Fast = False Then
                ' When scaled, the text collection gets the effective scale with zero offsets and
                ' none of the crop arguments; otherwise it gets the same crop arguments as the
                ' other collections.
                If scale <> 1 Then
                    mcls_UDT_TextCollection.Draw(g, scale, 0, 0, EnableDrawingLayers, Layers)
                Else
                    mcls_UDT_TextCollection.Draw(g, isCropped, CropRect, EnableDrawingLayers, Layers)
                End If
            End If
            If ScaleFactor <> 0 AndAlso scale <> 0 Then
                g.EndContainer(gCon)
                ' Under Mono the clip keeps this container's offset after EndContainer (later IsVisible tests
                ' fail); setting the restored transform again puts it back.
                g.Transform = g.Transform
            End If
        End Sub

        ''' <summary>
        ''' On Error Resume Next lets each later collection be cleared even if an earlier Clear
        ''' throws; the background file list, crop data, view system and cached bounds are left as
        ''' they are.
        ''' </summary>
        Public Sub Clear()

            On Error Resume Next

            mcls_UDT_PointCollection.Clear() 'clear the point collection
            mcls_UDT_PolylineCollection.Clear() 'clear the polyline collection
            mcls_UDT_PolygonCollection.Clear() 'clear the polygon collection
            mcls_UDT_TextCollection.Clear() 'clear the text collection
            mcls_UDT_ImageCollection.Clear()
            m_ScaleFactor = 1

        End Sub

        ''' <summary>
        ''' Returns True only when the loader reports success; an exception thrown while loading is
        ''' swallowed and gives False.
        ''' </summary>
        Public Function LoadGeometryFile(ByVal Filename As String) As Boolean

            ' The loader lives in CYRINO.VisualObjects, which builds on this assembly, so it is reached by name.
            Dim xcls_DrawDataFileOpen As Object = Activator.CreateInstance(Array.Find(Reflection.Assembly.Load("CYRINO.VisualObjects").GetTypes(), Function(t) t.Name = "DrawDataFileOpen")) 'setup file open class
            Dim ll_Return As Boolean = False
            ' Only this late-bound call, which needs Option Strict Off, sits in the Try; if the
            ' assembly or the type cannot be found, the lines above throw to the caller.
            Try
                ll_Return = xcls_DrawDataFileOpen.LoadGeometryFile(Me, Filename, Nothing, Nothing) 'open the file
            Catch ex As Exception

            End Try
            xcls_DrawDataFileOpen = Nothing 'destroy file open class

            Return ll_Return 'return result

        End Function


        ''' <summary>
        ''' MemberwiseClone copies every field by reference, so each collection and the view system
        ''' are then replaced with clones; bgImageFiles is not replaced and stays one List shared by
        ''' both objects.
        ''' </summary>
        Public Function Clone() As Object Implements System.ICloneable.Clone

            Dim n As DrawData = MemberwiseClone()

            n.CollectionPolygon = DirectCast(CollectionPolygon.Clone(), UDT_PolygonCollection)
            n.CollectionPolyline = DirectCast(CollectionPolyline.Clone(), UDT_PolylineCollection)
            n.CollectionPoint = DirectCast(CollectionPoint.Clone(), UDT_PointCollection)

            n.mcls_UDT_TextCollection = DirectCast(mcls_UDT_TextCollection.Clone(), UDT_TextCollection)
            n.mcls_UDT_ImageCollection = DirectCast(mcls_UDT_ImageCollection.Clone(), UDT_ImageCollection)
            ' Set last, so that the copy's own collections, not the original's, take its view system.
            n.ViewSystem3D = ViewSystem3D.Clone()
            Return n


        End Function

        ''' <summary>
        ''' Setting this goes through SetViewSystem, so each of the five collections receives the
        ''' new value too.
        ''' </summary>
        Public Property ViewSystem3D() As ViewSystem

            Get

                Return mudt_ViewSystem

            End Get
            Set(ByVal Value As ViewSystem)

                Call SetViewSystem(Value) 'set the view system

            End Set

        End Property


        Public Property CollectionText() As UDT_TextCollection
            Get
                ' return the property value
                Return mcls_UDT_TextCollection
            End Get
            Set(ByVal Value As UDT_TextCollection)
                ' save the property value
                mcls_UDT_TextCollection = Value
            End Set
        End Property

        Public Property CollectionImage() As UDT_ImageCollection
            Get
                Return mcls_UDT_ImageCollection
            End Get
            Set(value As UDT_ImageCollection)
                mcls_UDT_ImageCollection = value
            End Set
        End Property
        Public Property CollectionPolygon() As UDT_PolygonCollection
            Get
                ' return the property value
                Return mcls_UDT_PolygonCollection
            End Get
            Set(ByVal Value As UDT_PolygonCollection)
                ' save the property value
                mcls_UDT_PolygonCollection = Value
            End Set
        End Property

        Public Property CollectionPoint() As UDT_PointCollection
            Get
                ' return the property value
                Return mcls_UDT_PointCollection
            End Get
            Set(ByVal Value As UDT_PointCollection)
                ' save the property value
                mcls_UDT_PointCollection = Value
            End Set
        End Property

        Public Property CollectionPolyline() As UDT_PolylineCollection
            Get
                ' return the property value
                Return mcls_UDT_PolylineCollection
            End Get
            Set(ByVal Value As UDT_PolylineCollection)
                ' save the property value
                mcls_UDT_PolylineCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' Stored as Double but exposed as Single; values of zero or below are ignored, so setting
        ''' 0 or -2 keeps the old factor.
        ''' </summary>
        Public Property ScaleFactor() As Single
            Get
                Return m_ScaleFactor
            End Get
            Set(ByVal Value As Single)
                If Value > 0 And Value <> m_ScaleFactor Then
                    m_ScaleFactor = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is passed on to the polygon, polyline, point and image collections; the text
        ''' collection is not given it here.
        ''' </summary>
        Public Overridable Property CropData() As Common.cropData
            Get
                ' return the property value
                Return m_CropData
            End Get
            Set(ByVal Value As Common.cropData)
                ' save the property value
                m_CropData = Value
                mcls_UDT_PolygonCollection.CropData = Value
                mcls_UDT_PolylineCollection.CropData = Value
                mcls_UDT_PointCollection.CropData = Value
                mcls_UDT_ImageCollection.CropData = Value

            End Set
        End Property

        <Serializable()> Structure hpRectangle

            Dim X As Double

            ' X-coordinate of upper-left corner

            Dim Y As Double

            ' Y-coordinate of upper-left corner

            Dim Width As Double

            ' Width

            Dim Height As Double

            ' Height

        End Structure
        ''' <summary>
        ''' Returns the cache as it stands, all zero if CalculateGeometryBounds has not run since
        ''' construction or since InvalidateGeometryBounds.
        ''' </summary>
        Public ReadOnly Property GeometryBounds() As hpRectangle

            Get
                Return m_rectGeometry
            End Get

        End Property


        ''' <summary>
        ''' Sums the point, polygon, polyline and text collections; images are not counted.
        ''' </summary>
        Public ReadOnly Property GeometryCount() As Integer
            Get
                GeometryCount = CollectionPoint.NumberPointCollections + CollectionPolygon.NumberPolygonCollections + CollectionPolyline.NumberPolylineCollections + CollectionText.NumberTextCollections
            End Get
        End Property

        Public Sub SetViewSystem(ByVal view As ViewSystem)

            mudt_ViewSystem = view
            mcls_UDT_PointCollection.ViewSystem3D = view
            mcls_UDT_PolylineCollection.ViewSystem3D = view
            mcls_UDT_PolygonCollection.ViewSystem3D = view
            mcls_UDT_TextCollection.ViewSystem3D = view
            mcls_UDT_ImageCollection.ViewSystem3D = view

        End Sub

        ''' <summary>
        ''' Points go first, and text is updated after the polyline and polygon collections, which
        ''' each receive the text collection as an argument; images come last.
        ''' </summary>
        Public Sub UpdateViewSystem(ByVal ClippingRegion As Rectangle)

            mcls_UDT_PointCollection.UpdateViewSystem3D(ClippingRegion)
            mcls_UDT_PolylineCollection.UpdateViewSystem3D(ClippingRegion, mcls_UDT_TextCollection)
            mcls_UDT_PolygonCollection.UpdateViewSystem3D(ClippingRegion, mcls_UDT_TextCollection)
            mcls_UDT_TextCollection.UpdateViewSystem3D(ClippingRegion)
            mcls_UDT_ImageCollection.UpdateViewSystem3D(ClippingRegion)

        End Sub

        ''' <summary>
        ''' Assigning Nothing zeroes the width, which is what makes CalculateGeometryBounds measure
        ''' again.
        ''' </summary>
        Public Sub InvalidateGeometryBounds()

            m_rectGeometry = Nothing

        End Sub

        Public Function CalculateGeometryBounds() As hpRectangle

            ' The cache is used only when the width is positive, so a drawing whose extent has
            ' zero or negative width, such as an empty one, is measured again on every call.
            If m_rectGeometry.Width > 0 Then
                CalculateGeometryBounds = m_rectGeometry
            Else
                Dim xudt_MinPoint As New POINTAPI
                Dim xudt_MaxPoint As New POINTAPI

                ' The maximum starts at the lowest Single and the minimum at the highest; if no
                ' collection moves them, the width below comes out negative.
                xudt_MaxPoint.X = -Single.MaxValue
                xudt_MaxPoint.Y = -Single.MaxValue

                xudt_MinPoint.X = Single.MaxValue
                xudt_MinPoint.Y = Single.MaxValue

                ' These calls also set maxPoint and minPoint for CenterViewport; on a cache hit
                ' they are not refreshed.
                Call MaxCoordinate2D(xudt_MaxPoint) 'find the maximum point for the drawing
                Call MinCoordinate2D(xudt_MinPoint) 'find the minimum point for the drawing

                m_rectGeometry = Nothing
                m_rectGeometry.X = 0
                m_rectGeometry.Y = 0
                ' Example: min (10, 20) and max (110, 70) give X 0, Y 0, width 100 and height 50.
                m_rectGeometry.Width = xudt_MaxPoint.X - xudt_MinPoint.X 'set the base width
                m_rectGeometry.Height = xudt_MaxPoint.Y - xudt_MinPoint.Y 'set the base height
                CalculateGeometryBounds = m_rectGeometry
            End If
        End Function

        ''' <summary>
        ''' Picks a VPCenter that centers the last measured extents, dividing by the view scale,
        ''' which must not be zero; padding shrinks only the height used for vertical centering.
        ''' Example with minPoint (10, 20), maxPoint (110, 70), width 400, height 300, padding 0 and
        ''' scale 2: X = -10 + (200 - 100) * 0.5 = 40, Y = 150 - (-20 + (150 - 50) * 0.5) = 120;
        ''' MapToViewport then sends x 10 and 110 to 100 and 300, and y 70 and 20 to 100 and 200.
        ''' </summary>
        Public Function CenterViewport(ByVal boundsWidth As Single, ByVal boundsHeight As Single, ByVal padding As Single) As type_2D

            'center the drawing in the window
            CenterViewport = Assign2D(-minPoint.X + (boundsWidth / mudt_ViewSystem.ScaleFactor - (maxPoint.X - minPoint.X)) * 0.5, boundsHeight / mudt_ViewSystem.ScaleFactor - (-minPoint.Y + ((boundsHeight - padding) / mudt_ViewSystem.ScaleFactor - (maxPoint.Y - minPoint.Y)) * 0.5))
            mudt_ViewSystem.VPCenter = CenterViewport

        End Function

        ''' <summary>
        ''' Same centering without padding, with ShiftX and ShiftY then added in drawing units;
        ''' through MapToViewport each unit of shift moves the drawing right or down by the view
        ''' scale in pixels.
        ''' </summary>
        Public Function CenterViewport(ByVal boundsWidth As Double, ByVal boundsHeight As Double, ByVal ShiftX As Double, ByVal ShiftY As Double) As type_2D

            'center the drawing in the window
            CenterViewport = Assign2D(-minPoint.X + (boundsWidth / mudt_ViewSystem.ScaleFactor - (maxPoint.X - minPoint.X)) * 0.5 + ShiftX, boundsHeight / mudt_ViewSystem.ScaleFactor - (-minPoint.Y + (boundsHeight / mudt_ViewSystem.ScaleFactor - (maxPoint.Y - minPoint.Y)) * 0.5) + ShiftY)
            mudt_ViewSystem.VPCenter = CenterViewport

        End Function

        ''' <summary>
        ''' The same ByRef point passes through the image, polygon, polyline and point collections
        ''' in turn, so the caller must seed it; the result is also kept in maxPoint.
        ''' </summary>
        Public Sub MaxCoordinate2D(ByRef xudt_Max As POINTAPI)

            mcls_UDT_ImageCollection.MaxCoordinate2D(xudt_Max) 'find the extents of the generic object data
            mcls_UDT_PolygonCollection.MaxCoordinate2D(xudt_Max) 'find the extents of the generic object data
            mcls_UDT_PolylineCollection.MaxCoordinate2D(xudt_Max) 'find the extents of the generic object data
            mcls_UDT_PointCollection.MaxCoordinate2D(xudt_Max)
            maxPoint = xudt_Max

        End Sub

        ''' <summary>
        ''' Works like MaxCoordinate2D for the lower extent and keeps the result in minPoint.
        ''' </summary>
        Public Sub MinCoordinate2D(ByRef xudt_Min As POINTAPI)

            mcls_UDT_ImageCollection.MinCoordinate2D(xudt_Min) 'find the extents of the generic object data
            mcls_UDT_PolygonCollection.MinCoordinate2D(xudt_Min) 'find the extents of the generic object data
            mcls_UDT_PolylineCollection.MinCoordinate2D(xudt_Min) 'find the extents of the generic object data
            mcls_UDT_PointCollection.MinCoordinate2D(xudt_Min)
            minPoint = xudt_Min

        End Sub

        ''' <summary>
        ''' The illustration flag set here fixes the polygon and polyline layering that Draw uses.
        ''' </summary>
        Public Sub New(ByVal IsIllustration As Boolean)

            m_IsIllustration = IsIllustration
            ScaleFactor = 1


        End Sub

    End Class

End Namespace
