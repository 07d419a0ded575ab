' Keeps a list of images placed on a design surface and carries them from stored coordinates to
' the screen. Each item is either a plain rectangle (AddImage) or a set of 3D vertices read from a
' binary stream (AddImageFromStream). SetViewSystem3D projects the vertices into logical 2D points
' with Convert3DtoLogicalCoordinate. UpdateViewSystem3D then maps them to viewport pixels, fills
' DrawingPoints and, when a clipping region is given, builds a cropped bitmap. Draw paints each
' visible item, and MinCoordinate2D/MaxCoordinate2D scan the projected bounds for extents, so the
' calls must run in that order because each one reads arrays the previous one fills.
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Drawing.Drawing2D
Imports Common

Namespace DesignSurface.Drawing
#Region "NAMESPACE CYRINO.DesignSurface.Drawing TYPES"

#End Region
    ''' <summary>
    ''' ml_NumberCollections, ml_CurrentCollection and mudt_ViewSystem come from the base class;
    ''' every loop here uses ml_NumberCollections as its bound, so it must stay equal to
    ''' mudt_Collection.Count.
    ''' </summary>
    <Serializable()> Public Class UDT_ImageCollection
        Inherits UDT_BaseCollection
        Implements ICloneable

#Region "EXTERNAL VARIABLE DECLARATIONS"


#End Region

#Region "TYPE Declarations"

        '
        'internal structure for one image on the drawing surface
        '
        <Serializable()> Public Class type_ImageCollection
            ''' <summary>
            ''' Stays 0 when AddImage is called with the default layer of -1.
            ''' </summary>
            Public LayerID As Integer
            Public Image As Image
            Public CropImage As Image   'this image is used when Actual size screen ratio < image ratio!
            Public CropRect As Rectangle
            Public Bounds3D As Rectangle
            ''' <summary>
            ''' Draw falls back to this rectangle when VerticesCount is 0.
            ''' </summary>
            Public Bounds As Rectangle  'THIS IS WHAT GETS DRAWN FOR ACTUAL SIZE
            Public Rotation As Integer 'in degrees
            ''' <summary>
            ''' Length of Points3D, Points2D, Bounding3D and Bounding2D; 0 means the item is drawn
            ''' from Bounds instead of DrawingPoints.
            ''' </summary>
            Public VerticesCount As Integer
            Public Points3D() As type_3D
            Public Points2D() As POINTAPI
            Public Bounding3D() As type_3D
            Public Bounding2D() As POINTAPI
            ''' <summary>
            ''' Holds one entry fewer than the vertices, because the three-point Graphics.DrawImage
            ''' overload maps the image to upper-left, upper-right and lower-left points; four
            ''' vertices give three drawing points.
            ''' </summary>
            Public DrawingPoints() As Point
            Public Visible As Boolean

        End Class

#End Region

#Region "DATA MEMBER Declarations"
        ' list of image data types
        Public mudt_Collection As New List(Of type_ImageCollection)
        Private lastWidth As Integer = 0
        Private lastHeight As Integer = 0
#End Region
#Region "P-INVOKE DECLARATIONS"
#End Region
        'ROUTINE: AddImage
        '
        'DESCRIPTION:   add an image with the given bounds to the
        '               image collection (mudt_Collection)
        Public Sub AddImage(ByVal img As Image, ByVal rect As RectangleF, Optional ByVal xl_Layer As Integer = -1)
            ' CInt rounds to the nearest even integer on halves, so 10.5 becomes 10 and 11.5
            ' becomes 12; note that the overload it calls takes the arguments in the opposite
            ' order.
            Me.AddImage(New Rectangle(CInt(rect.X), CInt(rect.Y), CInt(rect.Width), CInt(rect.Height)), img, xl_Layer)
        End Sub
        ''' <summary>
        ''' Items added here have no vertices, so the vertex loops in SetViewSystem3D and
        ''' UpdateViewSystem3D do nothing for them.
        ''' </summary>
        Public Sub AddImage(ByVal rect As Rectangle, ByVal img As Image, Optional ByVal xl_Layer As Integer = -1)
            Dim udt_Image As type_ImageCollection
            udt_Image = New type_ImageCollection

            'SET ASSOCIATED TYPE LIBRARY
            With udt_Image
                .Bounds3D = rect
                .Bounds = rect
                .Image = img
                .VerticesCount = 0
                .Visible = True
                ' -1 is the "no layer" sentinel and leaves LayerID at 0.
                If xl_Layer <> -1 Then .LayerID = xl_Layer
            End With

            ' The counter and the list must grow together; the new item becomes the current one at
            ' index count - 1.
            ml_NumberCollections = ml_NumberCollections + 1
            Me.ml_CurrentCollection = ml_NumberCollections - 1
            ' update the current image collection
            mudt_Collection.Add(udt_Image)
        End Sub
        '
        'ROUTINE: AddImageFromStream
        '
        'DESCRIPTION:   add an image whose points are read from a stream to the
        '               image collection (mudt_Collection)
        '
        Public Sub AddImageFromStream(ByVal img As Image, ByVal layerID As Integer, ByVal br As IO.BinaryReader)
            Dim udt_Image As New type_ImageCollection
            With udt_Image

                'SET ASSOCIATED TYPE LIBRARY
                .Image = img
                .VerticesCount = 0
                .LayerID = layerID
                .Visible = True

                'vers=2.11.0.0: populate point arrays
                .VerticesCount = br.ReadInt32
                ' On a seekable stream the count may not exceed the remaining bytes divided by 12;
                ' with 100 bytes left at most 8 vertices pass, so 9 throws. On a non-seekable
                ' stream only negative counts are caught here, and short data fails later inside
                ' ReadSingle.
                If .VerticesCount < 0 OrElse (br.BaseStream.CanSeek AndAlso .VerticesCount > (br.BaseStream.Length - br.BaseStream.Position) \ 12) Then
                    Throw New IO.InvalidDataException("Invalid image vertex count.")
                End If
                ' A count of 0 gives empty arrays. Index 3 is read below only when at least four
                ' vertices are present.
                ReDim .Points3D(.VerticesCount - 1)
                ' All point arrays share one length, so index j is valid in each of them in the
                ' later loops.
                ReDim .Points2D(.VerticesCount - 1)
                ReDim .DrawingPoints(.VerticesCount - 1)
                ReDim .Bounding3D(.VerticesCount - 1)
                ReDim .Bounding2D(.VerticesCount - 1)
                For i As Integer = 0 To .VerticesCount - 1
                    .Points3D(i).X = br.ReadSingle
                    .Points3D(i).Y = br.ReadSingle
                    .Points3D(i).Z = br.ReadSingle

                    ' Bounding3D keeps the coordinates as read; it feeds Bounding2D, which the
                    ' Min/Max scans use for the drawing extents.
                    .Bounding3D(i).X = .Points3D(i).X
                    .Bounding3D(i).Y = .Points3D(i).Y
                    .Bounding3D(i).Z = .Points3D(i).Z
                Next i
                Dim a = .Points3D
                ' With four vertices, index 2 now holds vertex 3 as read, so the first three
                ' points are vertices 0, 1 and 3; these become the three DrawingPoints.
                If .VerticesCount > 3 Then .Points3D(2) = .Points3D(3)
                .Bounds = .Bounds3D
            End With
            '
            ml_NumberCollections = ml_NumberCollections + 1
            Me.ml_CurrentCollection = ml_NumberCollections - 1
            ' update the current image collection
            mudt_Collection.Add(udt_Image)
        End Sub
        ''' <summary>
        ''' Reads the width as DrawingPoints(1).X, or as DrawingPoints(1).X minus DrawingPoints(2).X
        ''' when point 2's X is nonzero (the integer is read as a Boolean). For example, points
        ''' (100,50), (40,50), (100,150) give 40 - 100 = -60 and return True. Fewer than three
        ''' drawing points raise an exception that is caught, which returns False.
        ''' </summary>
        Public Function IsRotatedNeg90(img As type_ImageCollection) As Boolean
            Dim rect As New Rectangle
            Try
                rect = New Rectangle(img.DrawingPoints(0).X, img.DrawingPoints(0).Y, img.DrawingPoints(1).X, img.DrawingPoints(2).Y)
                If img.DrawingPoints(2).X Then rect.Width = img.DrawingPoints(1).X - img.DrawingPoints(2).X
                If img.DrawingPoints(0).Y Then rect.Height = img.DrawingPoints(2).Y - img.DrawingPoints(1).Y
                If rect.Width < 0 Then
                    Return True
                End If
            Catch ex As Exception
                rect = img.Bounds
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Builds the rectangle the same way as IsRotatedNeg90; a negative width is made positive
        ''' and Y is moved to point 1's Y. Any exception, for example too few drawing points, falls
        ''' back to Bounds.
        ''' </summary>
        Public Function BoundsToRectangle(img As type_ImageCollection) As Rectangle
            Dim rect As New Rectangle
            Try
                rect = New Rectangle(img.DrawingPoints(0).X, img.DrawingPoints(0).Y, img.DrawingPoints(1).X, img.DrawingPoints(2).Y)
                If img.DrawingPoints(2).X Then rect.Width = img.DrawingPoints(1).X - img.DrawingPoints(2).X
                If img.DrawingPoints(0).Y Then rect.Height = img.DrawingPoints(2).Y - img.DrawingPoints(1).Y
                If rect.Width < 0 Then
                    rect.Width = Math.Abs(rect.Width)
                    rect.Y = img.DrawingPoints(1).Y
                End If
            Catch ex As Exception
                rect = img.Bounds
            End Try
            Return rect
        End Function
        ''' <summary>
        ''' Projects both the vertices and the bounding vertices of every item into logical
        ''' coordinates; this must run before UpdateViewSystem3D, which maps Points2D further.
        ''' </summary>
        Public Overrides Sub SetViewSystem3D()
            Dim udt_2D As POINTAPI
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        For j As Integer = 0 To .VerticesCount - 1

                            'TRANSFORM TO THE PROPER LOGICAL/VIEW COORDINATE
                            udt_2D = Convert3DtoLogicalCoordinate(.Points3D(j), Me.mudt_ViewSystem)

                            ' Points2D stays in logical units only until UpdateViewSystem3D
                            ' overwrites it in place, so calling that method twice without this
                            ' one maps the already mapped values again.
                            .Points2D(j) = udt_2D

                            'AND ASSIGN THEM TO THE LOWER DATA STRUCTURE WHICH CONTAINS THE RESULTING BOUNDS
                            udt_2D = Convert3DtoLogicalCoordinate(.Bounding3D(j), Me.mudt_ViewSystem)
                            ' Bounding2D is never mapped to the viewport, so MinCoordinate2D and
                            ' MaxCoordinate2D report logical coordinates.
                            .Bounding2D(j) = udt_2D
                        Next
                    End With
                Next
            End With
        End Sub
        ''' <summary>
        ''' A zero-width ClippingRegion means no crop. CropRect and CropImage are then cleared,
        ''' so Draw treats the item as uncropped.
        ''' </summary>
        Public Overrides Sub UpdateViewSystem3D(ClippingRegion As Rectangle)
            Dim udt_2D As POINTAPI
            If ClippingRegion.Width = 0 Then
                With Me
                    For i As Integer = 0 To .ml_NumberCollections - 1
                        With .mudt_Collection(i)
                            .CropRect = Rectangle.Empty
                            If .CropImage IsNot Nothing Then .CropImage.Dispose()
                            .CropImage = Nothing
                            ' Math.Max keeps the upper bound at -1 for an item with no vertices,
                            ' giving an empty array; four vertices give a bound of 2, which is
                            ' three points.
                            ReDim .DrawingPoints(Math.Max(.VerticesCount - 2, -1))
                            For j As Integer = 0 To .VerticesCount - 1

                                'SCALE AND PAN THE LOGICAL/VIEW COORDINATE TO FIT INTO THE VIEWPORT
                                udt_2D = MapToViewport(.Points2D(j), Me.mudt_ViewSystem)
                                .Points2D(j) = udt_2D
                                ' DrawingPoints is one shorter than Points2D, so the last vertex
                                ' is mapped but not copied; with four vertices, indexes 0 to 2 are
                                ' copied.
                                If j < .Points2D.Length - 1 Then
                                    .DrawingPoints(j).X = CInt(udt_2D.X)
                                    .DrawingPoints(j).Y = CInt(udt_2D.Y)
                                End If
                            Next
                        End With
                    Next
                End With
            Else

                With Me
                    For i As Integer = 0 To .ml_NumberCollections - 1
                        With .mudt_Collection(i)
                            .CropRect = ClippingRegion
                            ReDim .DrawingPoints(.VerticesCount - 2)
                            For j As Integer = 0 To .VerticesCount - 1

                                'SCALE AND PAN THE LOGICAL/VIEW COORDINATE TO FIT INTO THE VIEWPORT
                                udt_2D = MapToViewport(.Points2D(j), Me.mudt_ViewSystem)
                                .Points2D(j) = udt_2D
                                If j < .Points2D.Length - 1 Then
                                    .DrawingPoints(j).X = CInt(udt_2D.X)
                                    .DrawingPoints(j).Y = CInt(udt_2D.Y)
                                End If
                            Next
                            'calculate the corresponding cropped percentage and apply to the cropImage
                            Dim rect = ClippingRegion

                            Dim fullRect = New Rectangle(0, 0, .DrawingPoints(1).Y, .DrawingPoints(2).X)
                            ' Each field of the clipping region is divided by 20 and rounded; a
                            ' 2000 by 1000 region gives a 100 by 50 rectangle, which sets the size
                            ' of the bitmap below.
                            Dim cropRect = New Rectangle(CInt(rect.X / 20), CInt(rect.Y / 20), CInt(rect.Width / 20), CInt(rect.Height / 20))
                            If Not (rect.X > fullRect.Right Or rect.Right < fullRect.X) Then
                                If rect.X < fullRect.X Then
                                    If rect.X < fullRect.X Then
                                        cropRect.X = fullRect.X - rect.X
                                    End If
                                End If
                            End If
                            If Not (rect.Y > fullRect.Bottom Or rect.Bottom < fullRect.Y) Then
                                If rect.Y < fullRect.Y Then
                                    If rect.Y < fullRect.Y Then
                                        cropRect.Y = fullRect.Y - rect.Y
                                    End If
                                End If
                            End If

                            If fullRect.Right < rect.Right Then
                                Dim right = rect.Right, fullRight = fullRect.Right
                            End If
                            If fullRect.Bottom < rect.Bottom Then
                                Dim bottom = rect.Bottom, fullBottom = fullRect.Bottom
                            End If

                            lastWidth = cropRect.Width
                            lastHeight = cropRect.Height

                            ' Ratio of image pixels to drawn width; an 800-pixel-wide image drawn
                            ' with point 1 at X 400 gives 2, so the source region is CropRect
                            ' scaled by 2.
                            Dim zoomX As Single = .DrawingPoints(1).X
                            Dim productRatio As Single = .Image.Width / zoomX

                            Dim cropped = .CropRect
                            ' The Bitmap constructor throws if cropRect has zero width or height,
                            ' which happens when the clipping region is smaller than 20 in either
                            ' direction.
                            Dim finalMask As New Bitmap(cropRect.Width, cropRect.Height)

                            Using g As Graphics = Graphics.FromImage(finalMask)
                            ' Any part of the mask that the source does not cover stays red.
                            g.Clear(Color.Red)

                            ' Copies the scaled CropRect area of the source image, in image
                            ' pixels, into a destination the size of CropRect at the origin;
                            ' anything beyond the bitmap's own size is cut off.
                            g.DrawImage(.Image, New Rectangle(0, 0, .CropRect.Width, .CropRect.Height), CInt(cropped.X * productRatio), CInt(cropped.Y * productRatio), CInt(cropped.Width * productRatio), CInt(cropped.Height * productRatio), GraphicsUnit.Pixel)

                            ' CropImage now owns this bitmap. The previous one is disposed.
                            If .CropImage IsNot Nothing Then .CropImage.Dispose()
                            .CropImage = finalMask

                            End Using

                        End With
                    Next
                End With
            End If
        End Sub
        ''' <summary>
        ''' The comparisons are strict, so a point on an edge counts as outside: with bounds
        ''' (0,0,10,10), the point (10,5) returns False, the function's default value.
        ''' </summary>
        Public Function ImageInBounds(pt As POINTAPI, bounds As Rectangle) As Boolean
            If pt.X > bounds.Left AndAlso pt.X < bounds.Right Then
                If pt.Y > bounds.Top AndAlso pt.Y < bounds.Bottom Then
                    Return True
                End If
            End If
        End Function
        ''' <summary>
        ''' The item's own CropImage and CropRect decide how it is drawn, giving four cases:
        ''' uncropped or cropped, each with or without vertices.
        ''' </summary>
        Public Overrides Sub Draw(g As Graphics, isCropped As Boolean, cropRect As Rectangle, EnableDrawingLayers As Boolean, Layers As VSLLayers)
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        If .Visible Then
                            ' An item is uncropped when it has no CropImage and CropRect has zero
                            ' width, which is what UpdateViewSystem3D leaves after a zero-width
                            ' clip.
                            If IsNothing(.CropImage) AndAlso .CropRect.Width = 0 Then
                                If .VerticesCount > 0 Then
                                    g.DrawImage(.Image, .DrawingPoints)
                                Else
                                    g.DrawImage(.Image, .Bounds)
                                End If
                            Else
                                ' Cropped items with vertices draw the full image clipped to
                                ' CropRect; CropImage is used only for items with no vertices.
                                If .VerticesCount > 0 Then
                                    ' SetClip replaces the clip on g; the earlier state is
                                    ' restored after this item is drawn.
                                    Dim state As GraphicsState = g.Save()
                                    g.SetClip(.CropRect)
                                    g.DrawImage(.Image, .DrawingPoints)
                                    g.Restore(state)
                                Else
                                    g.DrawImage(.CropImage, .Bounds)
                                End If
                            End If
                        End If
                    End With
                Next
            End With
        End Sub

        Public Overrides Function ItemCount() As Integer
            Return ml_NumberCollections
        End Function
        ''' <summary>
        ''' Produces a deep copy, so the clone's images and point arrays are not shared with this
        ''' instance.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim k As New UDT_ImageCollection
            ' MemberwiseClone copies fields only, so k gets its own list and copies of the items.
            k = CType(Me.MemberwiseClone, UDT_ImageCollection)
            ' The list is copied first so that it has the right count and the indexed assignment
            ' below stays in range.
            k.mudt_Collection = New List(Of type_ImageCollection)(mudt_Collection)
            Dim i As Integer
            If ml_NumberCollections > 0 Then
                i = 0
                For Each img As type_ImageCollection In mudt_Collection
                    k.mudt_Collection(i) = CopyItem(img)
                    i += 1
                Next
            End If
            Return k
        End Function

        ''' <summary>
        ''' src.Image must not be Nothing, because it is cloned without the null check that
        ''' CropImage and the arrays get.
        ''' </summary>
        Private Shared Function CopyItem(ByVal src As type_ImageCollection) As type_ImageCollection
            Dim dst As New type_ImageCollection
            With dst
                .LayerID = src.LayerID
                .Image = CType(src.Image.Clone, Image)
                .CropImage = If(src.CropImage Is Nothing, Nothing, CType(src.CropImage.Clone, Image))
                .CropRect = src.CropRect
                .Bounds3D = src.Bounds3D
                .Bounds = src.Bounds
                .Rotation = src.Rotation
                .VerticesCount = src.VerticesCount
                .Points3D = If(src.Points3D Is Nothing, Nothing, CType(src.Points3D.Clone, type_3D()))
                .Points2D = If(src.Points2D Is Nothing, Nothing, CType(src.Points2D.Clone, POINTAPI()))
                .Bounding3D = If(src.Bounding3D Is Nothing, Nothing, CType(src.Bounding3D.Clone, type_3D()))
                .Bounding2D = If(src.Bounding2D Is Nothing, Nothing, CType(src.Bounding2D.Clone, POINTAPI()))
                .DrawingPoints = If(src.DrawingPoints Is Nothing, Nothing, CType(src.DrawingPoints.Clone, Point()))
                .Visible = src.Visible
            End With
            Return dst
        End Function

        ''' <summary>
        ''' Resets both counters together with the list, so every loop that uses
        ''' ml_NumberCollections stops at zero.
        ''' </summary>
        Public Overridable Sub Clear()
            Me.ml_CurrentCollection = 0
            Me.ml_NumberCollections = 0
            Me.mudt_Collection.Clear()
        End Sub

        'UDT_BASE CLASS INTERFACE DECLARATIONS
        Public ReadOnly Property NumberImageCollections() As Integer
            Get
                Return Me.ml_NumberCollections
            End Get
        End Property
        ''' <summary>
        ''' The index must be between 0 and count - 1; the List indexer throws
        ''' ArgumentOutOfRangeException otherwise.
        ''' </summary>
        Public Function ImageCollection(ByVal xl_indexCollection As Integer) As type_ImageCollection
            Return Me.mudt_Collection(xl_indexCollection)
        End Function
        '
        'ROUTINE: MinCoordinate2D
        'DESCRIPTION: pass back the minimum coordinate
        Public Sub MinCoordinate2D(ByRef xudt_Min As POINTAPI)
            ' The caller seeds xudt_Min, and it can only go lower; hidden items are skipped. For
            ' example, a seed of (100,100) with points (20,150) and (80,40) gives (20,40).
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        If .Visible Then
                            For j As Integer = 0 To .VerticesCount - 1
                                LogicalWIndow.MinCoordinate2D(xudt_Min, .Bounding2D(j))
                            Next
                        End If
                    End With
                Next
            End With
        End Sub
        '
        'ROUTINE: MaxCoordinate2D
        'DESCRIPTION: pass back the maximum coordinate in 2D space
        Public Sub MaxCoordinate2D(ByRef xudt_Max As POINTAPI)
            ' The caller seeds xudt_Max, and each coordinate only rises, independently of the
            ' other; hidden items and items with no vertices add nothing.
            With Me
                For i As Integer = 0 To .ml_NumberCollections - 1
                    With .mudt_Collection(i)
                        If .Visible Then
                            For j As Integer = 0 To .VerticesCount - 1
                                LogicalWIndow.MaxCoordinate2D(xudt_Max, .Bounding2D(j))
                            Next
                        End If
                    End With
                Next
            End With
        End Sub

    End Class

End Namespace
