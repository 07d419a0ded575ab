' Exports a design surface to a CAD drawing file by rebuilding its graphics as entities in a fresh
' entity manager and handing that manager to the RealDWG writer. ExportDesignSurface first mirrors
' the surface's layers into the manager and then calls FillEntityManager. GraphicObject_To_CAD and
' ExportTable turn each object's draw data into images, polylines, point marks and text through
' the *_To_CAD helpers. Those helpers share the current surface, the manager, the active manager
' layer id and the error tally. Every helper converts coordinates, mirrors Y about the surface
' height and divides by 100 before creating an entity. Errors that a helper catches are collected
' by BuildError; any recorded error makes the export report failure after the file is written.
Imports System.IO
Imports System.Math
Imports HCC = CYRINO.Util.ColorsAndConversions
Imports CYRINO.PrintEditor.modMain
Imports IXRARIX.CADImportExport
Imports IXRARIX.BaseDesigner.EntityManager
Imports CYRINO.DesignSurface
Imports IXRARIX.BaseDesigner
Imports IXRARIX.BaseDesigner.Drawing
Imports GO = CYRINO.GraphicObjects
Imports VGO = CYRINO.VisualObjects.GraphicObjects
Imports HC = CYRINO.Util.ColorsAndConversions
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports Rectangle = System.Drawing.Rectangle
Imports CYRINO.Imaging
#Region "CAD Utilities Class: clsCADUtilities"
Partial Public Class clsRealDWGExport


    ''' <summary>
    ''' Multiplies the exported coordinates and text heights; at its value of 1 it leaves them
    ''' unchanged.
    ''' </summary>
    Private gScale As Single = 1
    Private viewPortScale As Single = 1
    ''' <summary>
    ''' Numbers the bitmap files written beside the export file; it is incremented once per
    ''' Image_To_CAD call, so names run _image1, _image2 and so on.
    ''' </summary>
    Private intImageCount As Integer = 0
    ''' <summary>
    ''' Incremented by BuildError; any non-zero value makes ExportDesignSurface show the error list
    ''' and return False even when the writer succeeded.
    ''' </summary>
    Private intErrorCount As Integer = 0
    ''' <summary>
    ''' Error lines built by BuildError, newest first, shown to the user at the end of an export.
    ''' </summary>
    Private strError As String = ""
    ''' <summary>
    ''' Target file path; image bitmaps are named from it and saved in the same folder.
    ''' </summary>
    Private sExportFile As String
    Private illustrationTextScale As Single = 1


    ''' <summary>
    ''' Surface being exported; its layers, height and unit settings are read by every conversion
    ''' helper.
    ''' </summary>
    Private ds As DesignSurface.DesignSurface
    Private entMng As IXRARIX.BaseDesigner.EntityManager.EntityManager
    ''' <summary>
    ''' Layer id in the entity manager that each Create call uses; it is reset through
    ''' GetEntMngLayerID before each group of entities, so the order of SetCurrentLayer and lookup
    ''' matters.
    ''' </summary>
    Private entMnglayerID As Integer
    ''' <summary>
    ''' Collects one rectangle per placed image; entries are only added.
    ''' </summary>
    Dim imgBoundsList As New List(Of Rectangle)
    ''' <summary>
    ''' Builds a new entity manager for each call, so nothing from an earlier export carries over.
    ''' It writes the file and returns True only when the writer succeeds, no helper error was
    ''' recorded and the file exists on disk. When the writer itself returns False, no message is
    ''' shown and the result is False.
    ''' </summary>
    Public Function ExportDesignSurface(ByVal DS As DesignSurface.DesignSurface, ByVal FileName As String, ByVal fileFormatEnum As Integer) As Boolean

        Me.ds = DS

        ' Scratch folder under the project directory that the writer receives as its working
        ' folder; it is created on demand.
        Dim tFolder As String = fMain.ProjectDirectory & "temp\"

        If Not Directory.Exists(tFolder) Then
            Directory.CreateDirectory(tFolder)
        End If

        Dim rdwg As New RealDWGExport()
        sExportFile = FileName

        entMng = New IXRARIX.BaseDesigner.EntityManager.EntityManager
        ' The sensor pattern manager is attached before any entity is added.
        entMng.SensorPatternMgr = New IXRARIX.BaseDesigner.EntityManager.SensorPatternManager2(entMng, Nothing)

        'create layers like those in ds
        For Each L As VSLLayers.Layer In DS.Layers.m_LayersList
            ' Visible surface layers become editable manager layers and invisible ones become
            ' hidden layers. All of them get blue with the ByEntity color mode, so each entity
            ' carries the color passed to its Create call.
            Dim lmode As Layer.Modes
            If L.Visible Then
                lmode = Layer.Modes.Editable 'visible
            Else
                lmode = Layer.Modes.Hidden 'invisible 
            End If
            ' Layers are added by the surface layer's name, which is the key that GetEntMngLayerID
            ' later uses to find them.
            entMng.Layers.AddLayer(L.Name, Color.Blue, Layer.ColorModes.ByEntity, lmode, Nothing)
        Next


        ' Must run after the layers exist, because every conversion resolves its target layer by
        ' name through GetEntMngLayerID and falls back to id 0 when nothing matches.
        FillEntityManager(DS)

        Progress.ExportProgressUpdate("Writing file " & Path.GetFileName(FileName) & "...")
        ' Progress is closed before the potentially slow write, so only the final status text
        ' stays visible.
        Progress.ProgressEnd()

        ' Restores the cursors on the main form and on the selected page before the file is
        ' written.
        fMain.Cursor = Cursors.Default
        fMain.SelectedPage.DS.Cursor = Cursors.Default

        ' Extents are the page size divided by 100, with width and height swapped when the
        ' orientation is not Portrait. The conversion to Integer rounds: 1100 by 850 gives Size(11, 8),
        ' since 8.5 rounds to the even 8.
        If fMain.SelectedPage.PageProps.PageOrientation = PageProperties.PageOrients.Portrait Then
            rdwg.MaxExtents = New System.Drawing.Size(fMain.SelectedPage.PageProps.PageWidth / 100, fMain.SelectedPage.PageProps.PageHeight / 100)
        Else
            rdwg.MaxExtents = New System.Drawing.Size(fMain.SelectedPage.PageProps.PageHeight / 100, fMain.SelectedPage.PageProps.PageWidth / 100)
        End If
        ' The page size from the selected page bounds the drawing extents, whichever surface was
        ' passed in.
        If rdwg.RealDWGExportFile(FileName, tFolder, entMng, Nothing, fMain.VisualVersion, fileFormatEnum) Then
            ' Helper errors do not stop the writer, so they are checked only after a successful
            ' write.
            If intErrorCount = 0 Then
                If File.Exists(FileName) Then
                    Return True
                Else
                    ' The writer reported success but no file appeared at the target path.
                    MessageBox.Show("Export to CAD failed." & vbCrLf & "Filename: " & FileName & vbCrLf & vbCrLf & "Error: File never created. CAD export not registered. Contact Visual Support.", "CAD Export", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            Else
                MessageBox.Show("Export to CAD did not complete." & vbCrLf & "Filename: " & FileName & vbCrLf & vbCrLf & "See Export Errors(" & intErrorCount & "):" & vbCrLf & strError, "CAD Export W/Errors", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

        ' Reached after either error message, or directly when the writer returns False.
        Return False

    End Function

    ''' <summary>
    ''' Converts a table to cad table
    ''' From PDXExport
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ExportTable(ByVal obj As GO.GraphicObject)
        'first export the table frame
        GraphicObject_To_CAD(obj, obj.DrawData)
        'next export the REAL cell texts
        Dim TG As GO.TableGraphic = obj
        ' Hidden rows are skipped, and only rows between firstRowIndex and lastRowIndex are
        ' exported.
        For r = TG.firstRowIndex To TG.lastRowIndex
            Dim aRow As GO.TableRow = TG.Rows(r)
            If aRow.Hidden Then Continue For

            ' The cell index doubles as the column index, so each row's Cells array is assumed to
            ' line up with Columns.
            For c = 0 To aRow.Cells.Length - 1
                Dim aCol As GO.TableColumn = TG.Columns(c)
                Dim aCell As GO.TableCell = aRow.Cells(c)
                ' Cells without draw data and cells in invisible columns produce no text.
                If IsNothing(aCell.DrawData) Then Continue For
                If aCol.Visible = False Then Continue For
                With aCell
                    Dim s As Single = TG.Scale
                    'offset x,y with top, center, right justified 
                    'scale cell x,y by layer scale factor to get true x,y, mask, row heights

                    Dim myY As Single = .Bounds.Y * s
                    ' The geometry-height terms here and on the next adjustment cancel, leaving
                    ' adjCenterY equal to Bounds.Height*s/2. With Bounds.Y 10, Height 20 and s 2,
                    ' myY is 20 and the offset is 40, the cell's vertical centre.
                    Dim adjCenterY As Single = .DrawData.GeometryBounds.Height / 2 * .DrawData.ViewSystem3D.ScaleFactor * (s / 2)
                    Dim myHt As Single = .DrawData.GeometryBounds.Height * .DrawData.ViewSystem3D.ScaleFactor
                    'remove shift for Top justify, reduce shift for center justified, add shift for bottom justified
                    adjCenterY += (.Bounds.Height * s / 2) - ((myHt / 2) * (s / 2))

                    Dim myX As Single = .Bounds.X * s
                    ' Horizontally the same cancellation happens: with Bounds.X 5, Width 30 and s
                    ' 2, offsetX is 10 + 30 = 40, the cell's centre.
                    Dim adjCenterX As Single = .DrawData.GeometryBounds.Width / 2 * .DrawData.ViewSystem3D.ScaleFactor * (s / 2)
                    Dim myWd As Single = .DrawData.GeometryBounds.Width * .DrawData.ViewSystem3D.ScaleFactor
                    adjCenterX += (.Bounds.Width * s / 2) - ((myWd / 2) * (s / 2))
                    Dim offsetY As Single = myY + adjCenterY
                    Dim offsetX As Single = myX + adjCenterX
                    ' The table object supplies the position and layer, and the cell's draw data
                    ' supplies the geometry; the offsets are added to the table's X and Y inside
                    ' the conversion.
                    GraphicObject_To_CAD(obj, aCell.DrawData, offsetX, offsetY, obj)
                End With
            Next
        Next

    End Sub

    ''' <summary>
    ''' Converts one draw data set into entities in a fixed order: images, polygons, polylines,
    ''' points, then text. A point lands at (object position + offset + drawing point ×
    ''' drw.ScaleFactor) × UnitScale, with Y mirrored about the surface height. Illustration
    ''' graphics are switched to CAD rendering for the conversion and switched back to screen
    ''' rendering after it. Any exception not caught by a helper is rethrown with the last progress
    ''' text.
    ''' </summary>
    Private Sub GraphicObject_To_CAD(ByVal obj As GO.GraphicObject, ByVal drw As CYRINO.DesignSurface.Drawing.DrawData, Optional ByVal OffSetX As Single = 0, Optional ByVal OffSetY As Single = 0, Optional ByVal parent As GO.GraphicObject = Nothing)

        Dim i As Integer
        Dim scale As Single = drw.ScaleFactor
        ' With a DistanceMult of 1 on an imperial surface, a non-illustration object ends with
        ' UnitScale 1/0.96 ≈ 1.0417. A metric surface divides by 1000 first.
        Dim UnitScale As Single = ds.Surface.DistanceMult
        If ds.Surface.UnitOfMeasure = GO.Enums.UOMs.Metric Then
            UnitScale /= 1000
        End If

        Dim polygonCollectionCount As Integer
        Dim polylineCollectionCount As Integer
        Dim pointCollectionCount As Integer
        Dim textCollectionCount As Integer
        ' Y values are mirrored against this height; it is not multiplied by UnitScale.
        Dim normH As Single = ds.SurfaceBounds.Height
        Dim polyLineHolder As Integer
        Dim progressStatus As String
        ' Set per entity only for illustrations, when the entity's own layer is hidden on the
        ' surface.
        Dim isVisOff As Boolean = False
        ' Illustration images are exported only for the Illustration_HiddenHidden view; every
        ' other object type always passes this check.
        Dim isIllustrationObj As Boolean = True
        Dim IS_ILLUSTRATIONGRAPHIC As Boolean = False
        ' 1.0416666 is 1/0.96, so illustrations get on their object position the same factor that
        ' other objects get through UnitScale. It applies to polygons, polylines, points and text
        ' but not to images.
        Dim GoScalePOLYGON As Single = 1

        If TypeOf obj Is VGO.IllustrationGraphic Then
            IS_ILLUSTRATIONGRAPHIC = True
            With CType(obj, VGO.IllustrationGraphic)

                'Must set the unit scale for illustrations. Since the illustration canvas is Geometry based
                'we must scale our drawing to screen scale by changing the drawing scale, then 
                'applying a scale factor to the drawing operation (hence the 'noPaperscale' function)
                .SetSurfaceToCADRender()

                ' For illustrations the caller's offsets are replaced, so the crop origin is
                ' shifted back onto the object's origin.
                OffSetX = 0 - .CropData.rect.X
                OffSetY = 0 - .CropData.rect.Y

                isIllustrationObj = (.View = VGO.IllustrationGraphic.IllustrationViews.Illustration_HiddenHidden)

                viewPortScale = .textExportScale
                GoScalePOLYGON = 1.0416666F
            End With
        Else
            UnitScale /= 0.96
        End If
        progressStatus = ""
        Try
            'get the entity manager layer that matches the frame's layer
            ds.Layers.SetCurrentLayer(obj.Name)
            entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)

            'convert all underlying image objects to bitmaps for CAD export
            Dim imgCollections As DesignSurface.Drawing.UDT_ImageCollection = drw.CollectionImage
            Dim imgCollectionCount = imgCollections.NumberImageCollections

            progressStatus = $"Exporting {obj.Name} with {imgCollections.ItemCount} Images..."
            Progress.ExportProgressUpdate(progressStatus)

            'process images on this PDTolm
            If IS_ILLUSTRATIONGRAPHIC Then
                ' Illustration images always go to the Illustration layer instead of the object's
                ' layer.
                ds.Layers.SetCurrentLayer(DesignSurface.Drawing.DrawData.LayerTypes.Illustration)
                entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)
            End If
            For i = 0 To imgCollectionCount - 1
                Dim isRotated As Boolean = imgCollections.IsRotatedNeg90(imgCollections.ImageCollection(i))
                Dim imgRect As Rectangle = imgCollections.BoundsToRectangle(imgCollections.ImageCollection(i))

                If IS_ILLUSTRATIONGRAPHIC Then
                    Dim PreRotate As Integer = 0
                    ' Only illustrations pass a 270° pre-rotation, for images flagged as rotated
                    ' -90; all other images go out unrotated.
                    If isRotated Then
                        PreRotate = 270
                    End If

                    If isIllustrationObj Then
                        With CType(obj, VGO.IllustrationGraphic)

                            ' A cropped illustration image is placed at the object position
                            ' without offsets, and its crop rectangle is moved to 0,0 so only its
                            ' size is used.
                            If .CropData.isCropped Then
                                Dim rct As Rectangle = imgCollections.ImageCollection(i).CropRect
                                rct.X = 0
                                rct.Y = 0
                                Image_To_CAD(imgCollections.ImageCollection(i).CropImage, rct, (obj.X) * UnitScale, (obj.Y) * UnitScale, sExportFile, scale * UnitScale, PreRotate)
                            Else
                                Image_To_CAD(imgCollections.ImageCollection(i).Image, imgRect, (obj.X + OffSetX) * UnitScale, (obj.Y + OffSetY) * UnitScale, sExportFile, scale * UnitScale, PreRotate)
                            End If
                        End With
                    End If
                ElseIf TypeOf obj Is GO.ImageGraphic Then
                    Dim gImg As GO.ImageGraphic = obj
                    ' Image graphics use UnitScale alone as the scale, without drw.ScaleFactor.
                    If gImg.m_CropData.isCropped Then
                        Image_To_CAD(gImg.CropImage, imgRect, (obj.X + OffSetX) * UnitScale, (obj.Y + OffSetY) * UnitScale, sExportFile, UnitScale, 0)
                    Else
                        Image_To_CAD(gImg.Image, imgCollections.ImageCollection(i).Bounds, (obj.X + OffSetX) * UnitScale, (obj.Y + OffSetY) * UnitScale, sExportFile, UnitScale, 0)
                    End If
                Else
                    Image_To_CAD(imgCollections.ImageCollection(i).Image, imgCollections.ImageCollection(i).Bounds, (obj.X + OffSetX) * UnitScale, (obj.Y + OffSetY) * UnitScale, sExportFile, scale * UnitScale, 0)
                End If
            Next
            imgCollections = Nothing

            'polygons
            polygonCollectionCount = drw.CollectionPolygon.NumberPolygonCollections

            progressStatus = $"Exporting {obj.Name} with {drw.CollectionPolygon.ItemCount} Polygons..."
            Progress.ExportProgressUpdate(progressStatus)
            ' For illustrations, each polygon first selects its own layer and checks its
            ' visibility before it is converted.
            For i = 0 To polygonCollectionCount - 1
                With drw.CollectionPolygon.PolygonCollection(i)

                    With drw.CollectionPolygon.PolygonCollection(i)
                        If IS_ILLUSTRATIONGRAPHIC Then
                            isVisOff = False
                            If Not ds.Layers.IsLayerVisible(.LayerType) Then isVisOff = True
                            ds.Layers.SetCurrentLayer(.LayerType)
                            entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)
                        End If
                    End With
                    If .Visible And Not isVisOff Then
                        Dim convert_scale As Single = drw.ViewSystem3D.ScaleFactor

                        'Convert each polygon back into cad polyline
                        Dim vertexTotal As Integer = 0
                        polyLineHolder = 0
                        Dim PolygonHolder As New DesignSurface.Drawing.Common.type_Polygon
                        PolygonHolder.l_NumberVertices = drw.CollectionPolygon.PolygonCollection(i).DrawingPoints.Length
                        ' The vertex array is sized to the point count; an empty point list gives
                        ' an empty array.
                        ReDim PolygonHolder.udt_Vertex(PolygonHolder.l_NumberVertices - 1)
                        'notice that the iib stuff is not included. This is not BOX_VERTICES and is is intended for front or back sides. Vlab handles this with viewsystem3
                        Dim PolyIndex As Integer = 0
                        For j = 0 To drw.CollectionPolygon.PolygonCollection(i).DrawingPoints.Length - 1
                            ' Worked example with obj.X 100, no offset, point X 10, scale 2,
                            ' gScale 1 and UnitScale 1/0.96: X = (100 + 20)/0.96 = 125. With obj.Y
                            ' 100, point Y 10 and normH 1100, Y = 1100 − 125 = 975.
                            PolygonHolder.udt_Vertex(PolyIndex).X = (obj.X * GoScalePOLYGON + OffSetX + (drw.CollectionPolygon.PolygonCollection(i).DrawingPoints(j).X * scale)) * gScale * UnitScale
                            PolygonHolder.udt_Vertex(PolyIndex).Y = (normH - ((obj.Y * GoScalePOLYGON + OffSetY + (drw.CollectionPolygon.PolygonCollection(i).DrawingPoints(j).Y * scale)) * UnitScale)) * gScale
                            PolygonHolder.udt_Vertex(PolyIndex).Z = 0
                            PolyIndex += 1
                        Next j
                        vertexTotal = vertexTotal + drw.CollectionPolygon.PolygonCollection(i).VerticesCount
                        ' Broken polygons go out as open polylines and all others as closed ones,
                        ' because Polyline_To_CAD sets Closed to the inverse of this flag.
                        If .isBrokenLine Then
                            Polyline_To_CAD(ds, PolygonHolder, .Linecolor, True, .LayerType)
                        Else
                            Polyline_To_CAD(ds, PolygonHolder, .Linecolor, False, .LayerType)
                        End If

                        polyLineHolder += 1
                        If polyLineHolder = 300 Then
                            Progress.ExportProgressUpdate($"{progressStatus}{vbCrLf}So far: {i}")
                            polyLineHolder = 0
                        End If
                    End If
                End With
            Next

            'polylines
            polylineCollectionCount = drw.CollectionPolyline.NumberPolylineCollections

            progressStatus = $"Exporting {obj.Name} with {drw.CollectionPolyline.ItemCount} Polylines..."
            Progress.ExportProgressUpdate(progressStatus)
            For i = 0 To polylineCollectionCount - 1
                With drw.CollectionPolyline.PolylineCollection(i)
                    ' Layer selection happens in its own block before the visibility test, so
                    ' entMnglayerID is already set when the polyline is created.
                    If IS_ILLUSTRATIONGRAPHIC Then
                        Dim lt As DesignSurface.Drawing.DrawData.LayerTypes = .LayerType
                        isVisOff = False


                        If Not ds.Layers.IsLayerVisible(.LayerType) Then isVisOff = True
                        ds.Layers.SetCurrentLayer(.LayerType)
                        entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)
                    End If
                End With
                With drw.CollectionPolyline.PolylineCollection(i)
                    If .Visible And Not isVisOff Then
                        Dim vertexTotal As Integer = 0
                        Dim polyLineHolder_Integer As Integer = 0
                        'Convert each polyline back into cad polyline
                        Dim PolygonHolder As New DesignSurface.Drawing.Common.type_Polygon
                        PolygonHolder.l_NumberVertices = drw.CollectionPolyline.PolylineCollection(i).DrawingPoints.Length
                        ReDim PolygonHolder.udt_Vertex(PolygonHolder.l_NumberVertices - 1)
                        Dim PolyIndex As Integer = 0
                        ' Uses the same transform as polygons: the object position times
                        ' GoScalePOLYGON plus the offset and the scaled point, with Y mirrored
                        ' about normH.
                        For j = 0 To drw.CollectionPolyline.PolylineCollection(i).DrawingPoints.Length - 1
                            PolygonHolder.udt_Vertex(PolyIndex).X = (obj.X * GoScalePOLYGON + OffSetX + (drw.CollectionPolyline.PolylineCollection(i).DrawingPoints(j).X * scale)) * gScale * UnitScale
                            PolygonHolder.udt_Vertex(PolyIndex).Y = (normH - ((obj.Y * GoScalePOLYGON + OffSetY + (drw.CollectionPolyline.PolylineCollection(i).DrawingPoints(j).Y * scale)) * UnitScale)) * gScale
                            PolygonHolder.udt_Vertex(PolyIndex).Z = 0
                            PolyIndex += 1
                        Next j
                        vertexTotal = vertexTotal + drw.CollectionPolyline.PolylineCollection(i).VerticesCount
                        ' Polylines are always exported open.
                        Polyline_To_CAD(ds, PolygonHolder, .LineColor, True, .LayerType)

                        ' This counter is not reset between the polyline, point and text loops, so
                        ' a "So far" update appears after each 300 counted items across them.
                        polyLineHolder += 1
                        If polyLineHolder = 300 Then
                            Progress.ExportProgressUpdate($"{progressStatus}{vbCrLf}So far: {i}")
                            polyLineHolder = 0
                        End If
                    End If

                End With
            Next

            'handle "points"
            pointCollectionCount = drw.CollectionPoint.NumberPointCollections

            progressStatus = $"Exporting {obj.Name} with {drw.CollectionPoint.ItemCount} Points..."
            Progress.ExportProgressUpdate(progressStatus)
            For i = 0 To pointCollectionCount - 1
                isVisOff = False
                With drw.CollectionPoint.PointCollection(i)
                    If IS_ILLUSTRATIONGRAPHIC Then
                        isVisOff = False
                        If Not ds.Layers.IsLayerVisible(.LayerType) Then isVisOff = True
                        ds.Layers.SetCurrentLayer(.LayerType)
                        entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)
                    End If
                    If .Visible And Not isVisOff Then
                        Dim col = drw.CollectionPoint.PointCollection(i).LineColor
                        ' Each visible point becomes its own entity; a point is skipped when its
                        ' own isVisible flag is off.
                        For j = 0 To drw.CollectionPoint.PointCollection(i).POINTS2D.Length - 1
                            If drw.CollectionPoint.PointCollection(i).Visible And drw.CollectionPoint.PointCollection(i).POINTS2D(j).isVisible Then
                                'fake multi-layer point to look like VLAB viewport.

                                If .PointStyle = GO.Enums.PointStyles.ArcTarget Then
                                    ' ArcTarget has no direct CAD form and is drawn as two marks,
                                    ' a Target cross and a BoundCircle, built from the same point
                                    ' position.
                                    Dim pg As DesignSurface.Drawing.Common.type_Polygon = drw.CollectionPoint.ToPolygon(i, j, (obj.X * GoScalePOLYGON + OffSetX) * UnitScale, (obj.Y * GoScalePOLYGON + OffSetY) * UnitScale, normH, scale * UnitScale, gScale, GO.Enums.PointStyles.Target)
                                    Point_To_CAD(ds, pg, col, GO.Enums.PointStyles.Target, .LayerType)
                                    Dim pg2 As DesignSurface.Drawing.Common.type_Polygon = drw.CollectionPoint.ToPolygon(i, j, (obj.X * GoScalePOLYGON + OffSetX) * UnitScale, (obj.Y * GoScalePOLYGON + OffSetY) * UnitScale, normH, scale * UnitScale, gScale, GO.Enums.PointStyles.BoundCircle)
                                    Point_To_CAD(ds, pg2, col, GO.Enums.PointStyles.BoundCircle, .LayerType)
                                Else
                                    'convert vslab point to cad point
                                    'this assumes dwfexport layer is still current
                                    Dim pg As DesignSurface.Drawing.Common.type_Polygon = drw.CollectionPoint.ToPolygon(i, j, (obj.X * GoScalePOLYGON + OffSetX) * UnitScale, (obj.Y * GoScalePOLYGON + OffSetY) * UnitScale, normH, scale * UnitScale, gScale, -1)
                                    ' Other styles pass -1 to ToPolygon and are drawn according to
                                    ' the point's own style.
                                    Point_To_CAD(ds, pg, col, .PointStyle, .LayerType)
                                End If
                            End If
                        Next
                    End If
                End With
                ' Counts point collections, not single points, toward the progress interval.
                polyLineHolder += 1
                If polyLineHolder = 300 Then
                    Progress.ExportProgressUpdate($"{progressStatus}{vbCrLf}So far: {i}")
                    polyLineHolder = 0
                End If
            Next    'element

            Dim drwTextCollection As DesignSurface.Drawing.UDT_TextCollection = drw.CollectionText

            'text
            textCollectionCount = drwTextCollection.NumberTextCollections

            progressStatus = $"Exporting {obj.Name} with {drwTextCollection.ItemCount} Text..."
            Progress.ExportProgressUpdate(progressStatus)
            For i = 0 To textCollectionCount - 1
                With drwTextCollection.TextCollection(i)
                    If .Visible Then
                        isVisOff = False
                        If IS_ILLUSTRATIONGRAPHIC Then
                            isVisOff = False
                            If Not ds.Layers.IsLayerVisible(.LayerType) Then isVisOff = True
                            ds.Layers.SetCurrentLayer(.LayerType)
                            entMnglayerID = GetEntMngLayerID(ds.Layers.CurrentLayer.Type)
                        End If
                        ' Table text is forced to black; other text keeps its own color apart from
                        ' the white-to-black swap in Text_To_CAD.
                        Dim useCADFriendlyTextColor As Boolean = False
                        If TypeOf obj Is GO.TableGraphic Then useCADFriendlyTextColor = True
                        ' The position is passed without UnitScale; the text routine applies
                        ' unitScale to it itself.
                        If Not isVisOff Then GraphicObjectText_To_CADText(drw.CollectionText, i, drwTextCollection.TextCollection(i), obj.X * GoScalePOLYGON + OffSetX, obj.Y * GoScalePOLYGON + OffSetY, scale, UnitScale, useCADFriendlyTextColor)
                    End If
                End With
                polyLineHolder += 1
                If polyLineHolder = 300 Then
                    Progress.ExportProgressUpdate($"{progressStatus}{vbCrLf}So far: {i}")
                    polyLineHolder = 0
                End If
            Next
            drwTextCollection = Nothing

        Catch ex As Exception
            ' Only the message of the caught exception is kept, together with the last status text
            ' in progressStatus.
            Throw New Exception($"GraphicObject-To_CAD failed. {ex.Message}, Last status: {progressStatus}")
        End Try
        ' Restores screen rendering for illustrations after a successful conversion.
        If TypeOf obj Is VGO.IllustrationGraphic Then
            CType(obj, CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic).SetSurfaceToScreen()
        End If
    End Sub


    ''' <summary>
    ''' Saves the image as a numbered bitmap beside the export file and places an image frame that
    ''' references that file. The location is the image's lower-left corner: X = (X +
    ''' rect.X×Scale)×gScale/100 and Y = (surface height − (Y + (rect.Y +
    ''' rect.Height)×Scale))×gScale/100. With X 50, Y 50, rect (10,20,40,30), Scale 1 and height
    ''' 1100, the frame sits at (0.6, 10) and measures 0.4 by 0.3. It returns False after a recorded
    ''' error.
    ''' </summary>
    Public Function Image_To_CAD(ByVal img As Image, ByVal rect As Rectangle, ByVal X As Single, ByVal Y As Single, ByVal ExportPath As String, ByVal Scale As Single, ByVal preRotate As Integer) As Boolean

        Try
            Dim _imgFile As String
            ' The name uses the count plus one before the increment, so the first file is
            ' _image1.bmp; the count also advances when saving later fails.
            _imgFile = AddBackSlash(Path.GetDirectoryName(ExportPath)) & Path.GetFileNameWithoutExtension(ExportPath) & "_image" & intImageCount + 1 & ".bmp"

            intImageCount += 1
            Dim fullPath As String = _imgFile
            If Not Directory.Exists(Path.GetDirectoryName(fullPath)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(fullPath))
            End If

            Dim W As Single = img.Width
            Dim H As Single = img.Height
            Try
                ' The image is redrawn at its pixel size into a fresh bitmap, so the saved BMP has
                ' the same dimensions whatever the source format is.
                Using bmp As Bitmap = New Bitmap(CInt(W), CInt(H))
                    Using g As Graphics = Graphics.FromImage(bmp)
                        g.DrawImage(img, New Rectangle(0, 0, CInt(W), CInt(H)), 0.0F, 0.0F, W, H, GraphicsUnit.Pixel)
                    End Using
                    If preRotate > 0 Then
                        Dim iu As New ImagingUtility(bmp)
                        ' Only 270 triggers a rotation; any other positive value leaves the bitmap
                        ' as drawn.
                        If preRotate = 270 Then : bmp.RotateFlip(RotateFlipType.Rotate270FlipNone) : End If
                    End If

                    bmp.Save(fullPath, ImageFormat.Bmp)
                End Using
            Catch ex As Exception
                ' A failed save is recorded and no frame is created for this image.
                BuildError("Image_To_CAD.CreateImage", ex, "File may be locked: '" & fullPath & "'.")
                Return False
            End Try

            ' Lets the message loop handle pending events between images during a long export.
            Application.DoEvents()

            Dim Location As Vector3 = New Vector3()
            Location.X = ((X + (rect.X * Scale)) * gScale) / 100
            Location.Y = ((ds.SurfaceBounds.Height - (Y + (rect.Y + rect.Height) * Scale)) * gScale) / 100
            Location.Z = 0

            ' Width and height come from the rectangle scaled by Scale, not from the bitmap's
            ' pixel size.
            Dim imgW As Single = (rect.Width * Scale) / 100
            Dim imgH As Single = (rect.Height * Scale) / 100
            imgBoundsList.Add(New Rectangle(CInt(Location.X / 100), CInt(Location.Y / 100), CInt(imgW), CInt(imgH)))
            Dim img2 As ImageFrame = entMng.CreateImageFrame(Location, imgW, imgH, fullPath, entMnglayerID)
            img2.Orientation = 0
            img2.Fade = 0

            Return True

        Catch ex As Exception
            BuildError("Image_To_CAD", ex)
        End Try

    End Function

    ''' <summary>
    ''' Used to print polygon data to CAD
    ''' From PDXExport
    ''' </summary>
    ''' <param name="ds">The designsurface that the graphics objects belong to</param>
    ''' <param name="polygon">The polygon information</param>
    ''' <param name="color">The color of the polygon</param>
    ''' <remarks></remarks>
    Public Sub Polyline_To_CAD(ByVal ds As DesignSurface.DesignSurface, ByVal polygon As DesignSurface.Drawing.Common.type_Polygon, ByVal color As Color, ByVal isBroken As Boolean, ByVal layerType As Integer)

        Try
            Dim poly As New List(Of Vector3)
            With polygon
                ' Each vertex is divided by 100 to get drawing units. The entity goes on the layer
                ' held in entMnglayerID, whatever layerType is passed.
                For i = 0 To .l_NumberVertices - 1
                    Dim v As IXRARIX.BaseDesigner.Drawing.Vector3 = New IXRARIX.BaseDesigner.Drawing.Vector3
                    v.X = .udt_Vertex(i).X / 100
                    v.Y = .udt_Vertex(i).Y / 100
                    v.Z = .udt_Vertex(i).Z / 100
                    poly.Add(v)
                Next
            End With

            Dim ent As IXRARIX.BaseDesigner.Drawing.Polyline = entMng.CreateLine(poly.ToArray, color, Nothing, entMnglayerID)
            ' Closed unless the caller marks the shape as broken.
            ent.Closed = Not isBroken
        Catch ex As Exception
            BuildError("Polyline_To_CAD", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a two-point line from already transformed points, dividing each coordinate by 100
    ''' and placing it on the current manager layer.
    ''' </summary>
    Public Sub SingleLine_To_CAD(ByVal ds As DesignSurface.DesignSurface, ByVal xudt_Point1 As DesignSurface.Drawing.Common.type_3D, ByVal xudt_Point2 As DesignSurface.Drawing.Common.type_3D, ByVal Color As Color, ByVal layerType As Integer)
        Try
            Dim poly As New List(Of Vector3)
            Dim v As IXRARIX.BaseDesigner.Drawing.Vector3 = New IXRARIX.BaseDesigner.Drawing.Vector3
            v.X = xudt_Point1.X / 100
            v.Y = xudt_Point1.Y / 100
            v.Z = xudt_Point1.Z / 100
            poly.Add(v)

            Dim v2 As IXRARIX.BaseDesigner.Drawing.Vector3 = New IXRARIX.BaseDesigner.Drawing.Vector3
            v2.X = xudt_Point2.X / 100
            v2.Y = xudt_Point2.Y / 100
            v2.Z = xudt_Point2.Z / 100
            poly.Add(v2)


            Dim ent As IXRARIX.BaseDesigner.Drawing.Polyline = entMng.CreateLine(poly.ToArray, Color, Nothing, entMnglayerID)
        Catch ex As Exception
            BuildError("SingleLine_To_CAD", ex)
        End Try

    End Sub

    Public Sub Point_To_CAD(ByVal ds As DesignSurface.DesignSurface, ByVal xudt_Polygon As DesignSurface.Drawing.Common.type_Polygon, ByVal Color As Color, ByVal Shape As GO.Enums.PointStyles, ByVal layerType As Integer)
        Try
            ' Target, BoundCircle and ArcTarget are drawn as two separate segments, from vertex 0
            ' to 1 and from 2 to 3, so their polygon needs at least four vertices. Every other
            ' style becomes one closed polyline through all the vertices.
            Select Case Shape
                Case GO.Enums.PointStyles.Target, GO.Enums.PointStyles.BoundCircle, GO.Enums.PointStyles.ArcTarget
                    Call SingleLine_To_CAD(ds, xudt_Polygon.udt_Vertex(0), xudt_Polygon.udt_Vertex(1), Color, layerType)
                    Call SingleLine_To_CAD(ds, xudt_Polygon.udt_Vertex(2), xudt_Polygon.udt_Vertex(3), Color, layerType)
                Case Else
                    Polyline_To_CAD(ds, xudt_Polygon, Color, False, layerType)
            End Select
        Catch ex As Exception
            BuildError("Point_To_CAD", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Places each visible text of one text collection. The height is font size × dwgScale ×
    ''' unitScale × gScale. The position is the object position times unitScale plus the text point
    ''' times that same scale, with Y mirrored about the surface height. Each text has its own Try,
    ''' so one failure is recorded and the rest still export.
    ''' </summary>
    Private Sub GraphicObjectText_To_CADText(ByVal textCollections As DesignSurface.Drawing.UDT_TextCollection, ByVal textCollectionIndex As Integer, ByVal textCollection As DesignSurface.Drawing.UDT_TextCollection.type_TextCollection, ByVal X As Single, ByVal Y As Single, ByVal dwgScale As Single, ByVal unitScale As Single, ByVal useCADTextColor As Boolean)
        Dim s As Single
        Dim useTextHeight As Single
        Dim useRot As Single
        Dim useTempPt As DesignSurface.Drawing.Common.type_3D
        s = dwgScale * unitScale
        'For ImportEngine the the viewport scale is already applied. Don't apply here.
        'but if this is correct for CommanCAD, then it must be adjusted for the unit scale so DWG exports stay the same!
        useTextHeight = (textCollection.TextFont.Size * s) * gScale
        useRot = textCollection.TextRotation
        Dim _degTxt As Single = useRot
        ' Positive rotations are reversed: 90 becomes 270 and 30 becomes 330, while 0 and negative
        ' values pass through unchanged.
        If useRot > 0 Then _degTxt = (360 - useRot)
        For i = 0 To textCollection.l_NumberTexts - 1
            With textCollection
                Try
                    If .Visible And .Points2D(i).isVisible Then ' I don't know if this command is necessary, It does not work properly.
                        ' A cropped collection exports none of its texts.
                        If Not .isCropped Then
                            Dim useTextString As String = .s_Text(i)
                            ' The superscript in "ft²" is replaced with a plain 2.
                            If useTextString IsNot Nothing AndAlso useTextString.Contains("²") Then
                                useTextString = useTextString.Replace("ft²", "ft2").Replace("ft²", "ft2")
                            End If
                            Dim X1 As Single = .Points2D(i).X + .l_2DOffsetX
                            Dim Y1 As Single = .Points2D(i).Y + .l_2DOffsetY
                            ' For Lamps entities the Y offset is stretched by 1.3, so an offset of
                            ' 10 moves the text 13 units instead of 10.
                            If .EntityType = DesignSurface.Drawing.DrawData.EntityTypes.Lamps Then
                                'Text assigned to the highest y vertice, should also be adjusted upward to keep text spacing 
                                Y1 = .Points2D(i).Y + .l_2DOffsetY * 1.3
                            End If
                            ' Near-vertical text, at 45–135° or 225–315°, is nudged 2 units the
                            ' other way in Y. With Y1 20 and s 1 it uses 18, where other text uses
                            ' 22.
                            If (useRot > 45 And useRot < 135 Or useRot > 225 And useRot < 315) Then
                                useTempPt.X = ((X * unitScale) + CSng((X1 * s))) * gScale
                                useTempPt.Y = (ds.SurfaceBounds.Height - ((Y * unitScale) + CSng(((Y1 - 2) * s)))) * gScale
                            Else
                                useTempPt.X = ((X * unitScale) + CSng((X1 * s))) * gScale

                                useTempPt.Y = (ds.SurfaceBounds.Height - ((Y * unitScale) + CSng(((Y1 + 2) * s)))) * gScale
                            End If

                            Dim useColor = textCollection.TextColor
                            If useCADTextColor Then
                                useColor = Color.Black
                            End If
                            Text_To_CAD(ds, useTextString, useTempPt, useTextHeight, _degTxt, useColor, .TextAlign, .TextvAlign, .LayerType)
                        End If
                    End If
                Catch ex As Exception
                    BuildError("GraphicObjectText_To_CADText", ex)
                End Try
            End With
        Next
    End Sub


    ''' <summary>
    ''' Creates one text entity. The position and height are divided by 100, white text is turned
    ''' black, the rotation is set after creation, and a solid style of thickness 1 is applied. The
    ''' entity is created with Default horizontal and vertical alignment. Null or empty strings
    ''' produce nothing.
    ''' </summary>
    Public Sub Text_To_CAD(ByVal ds As DesignSurface.DesignSurface, ByVal textString As String, ByVal xudt_First As DesignSurface.Drawing.Common.type_3D, ByVal textHeight As Single, ByVal rotation As Single, ByVal textColor As Color, ByVal textAlignment As GO.Enums.TextAlignments, ByVal textVAlignment As GO.Enums.VerticalAlignments, ByVal layerType As Integer)

        Try
            'unit scale is done before this
            If String.IsNullOrEmpty(textString) Then Return
            Dim halign As IXRARIX.BaseDesigner.Drawing.Text.HAlign = IXRARIX.BaseDesigner.Drawing.Text.HAlign.Default
            Dim valign As IXRARIX.BaseDesigner.Drawing.Text.VAlign = IXRARIX.BaseDesigner.Drawing.Text.VAlign.Default
            Dim oStyle As New IXRARIX.BaseDesigner.Drawing.LineStyle
            oStyle.Thickness = 1
            oStyle.Style = IXRARIX.BaseDesigner.Drawing.LineStyle.openGLStyles.SOLID
            If textColor = Color.White Then textColor = Color.Black

            Dim xudt_First_Vector As IXRARIX.BaseDesigner.Drawing.Vector3 = New IXRARIX.BaseDesigner.Drawing.Vector3
            xudt_First_Vector.X = xudt_First.X / 100
            xudt_First_Vector.Y = xudt_First.Y / 100
            xudt_First_Vector.Z = xudt_First.Z / 100

            Dim scaleText As Single = textHeight / 100
            Dim tx As IXRARIX.BaseDesigner.Drawing.Text = entMng.CreateText(xudt_First_Vector, textString, textColor, scaleText, halign, valign, entMnglayerID, 0)
            tx.Orientation = rotation
            tx.Style = oStyle

        Catch ex As Exception
            BuildError("Text_To_CAD", ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepends a line of the form "message at source desc", so the newest error comes first.
    ''' </summary>
    Private Sub BuildError(ByVal source As String, ByVal ex As Exception, Optional ByVal desc As String = "")
        intErrorCount += 1
        strError = String.Format("{0} at {1} {2}", ex.Message, source, desc) & vbCrLf & strError
    End Sub

    ''' <summary>
    ''' Tries the manager layer named like the surface's current layer first. If none is found, it
    ''' takes the first surface layer of the requested type whose name exists in the manager. The
    ''' result is 0 when neither lookup succeeds.
    ''' </summary>
    Private Function GetEntMngLayerID(ByVal layerType As Integer) As Integer
        Dim entMnglayer As Layer = entMng.Layers.FindLayer(ds.Layers.CurrentLayer.Name, Nothing)
        If Not IsNothing(entMnglayer) Then
            Return entMnglayer.ID
        Else
            For Each L As VSLLayers.Layer In ds.Layers.m_LayersList
                If L.Type = layerType Then
                    entMnglayer = entMng.Layers.FindLayer(L.Name, Nothing)
                    If Not IsNothing(entMnglayer) Then
                        Return entMnglayer.ID
                    End If
                End If
            Next
        End If
        Return 0
    End Function
End Class
#End Region
