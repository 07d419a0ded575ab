' Edits an image graphic on a design surface: it routes string commands for cropping, scaling,
' caption text and font, border and image replacement, and it runs interactive crop and two-point
' scale calibration through mouse events. Command sets EditMode, then MouseDown, MouseMove and
' MouseUp share tempCrop, tempPoint1, tempPoint2 and tempPointCount across one gesture, and Draw
' reads the same fields to paint the selection rectangle or measuring line. A crop fixes a corner
' on MouseDown, grows the rectangle on MouseMove and turns it into image pixels on MouseUp. Scale
' calibration takes two MouseDown clicks and then a dialog for the real distance. Changes are
' reported to the surface through ObjectEditorChanged events and bracketed by undo points.
Option Strict Off
Imports CYRINO.GraphicObjects
Imports System.Windows.Forms
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.Imaging
Namespace GraphicObjects.Editors

    Public Class ImageGraphicEditor
        Inherits BaseEditor

        ''' <summary>
        ''' Set True by MouseUp and MouseClick; MouseClick only hit-tests the caption while it is
        ''' True.
        ''' </summary>
        Protected m_ClickBounce As Boolean = False
        ''' <summary>
        ''' Caption interaction state: Hot while the pointer is over the caption, Down once the
        ''' inline text editor is opened, which stops MouseMove from changing it and stops Draw from
        ''' painting the hover highlight.
        ''' </summary>
        Protected capState As Enums.controlStates = Enums.controlStates.Normal
        Public EditMode As EditModes = EditModes.None
        ''' <summary>
        ''' Holds surface coordinates while a crop drag is in progress; MouseUp shifts it to
        ''' object-relative coordinates, uses it, and then resets it to empty.
        ''' </summary>
        Protected tempCrop As Rectangle
        ''' <summary>
        ''' 0 means the first calibration point is still awaited; 1 means tempPoint1 is set and
        ''' MouseMove and Draw track tempPoint2.
        ''' </summary>
        Protected tempPointCount As Integer
        ''' <summary>
        ''' Both points are stored relative to the image object's X and Y, so they stay valid if the
        ''' object moves; Draw adds the offset back.
        ''' </summary>
        Protected tempPoint1, tempPoint2 As Point
        Public cropPen As Pen
        Public croppen2 As Pen
        Public cropPenSize As Integer = 1
        Public cropDashStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid
        Public cropPenColor As Color = Color.Black
        Public cropPenColor2 As Color = Color.Wheat

        ''' <summary>
        ''' CType throws if the edited object is not an ImageGraphic, so this editor only works for
        ''' image graphics.
        ''' </summary>
        Public Sub New(ByVal Obj As GraphicObject, ByVal DS As CYRINO.DesignSurface.DesignSurface)
            MyBase.New(Obj, DS)
            ToolTip = "Press SHIFT+ENTER to complete or click on outter area."
            m_Image = CType(Me.GraphicObject, ImageGraphic)
            m_Name = "text"
        End Sub

#Region "Properties"
        Public Property ImageOBJ As ImageGraphic
            Get
                Return Me.m_Image
            End Get
            Set(ByVal value As ImageGraphic)
                Me.m_Image = value
            End Set
        End Property
#End Region

        ''' <summary>
        ''' Interactive modes entered through Command or set elsewhere; MouseUp returns MouseScale
        ''' and a completed Crop to None.
        ''' </summary>
        Public Enum EditModes
            None
            Crop
            SetScale
            MouseScale
        End Enum


        ''' <summary>
        ''' The base Command runs first for every string. The return value tells whether a change
        ''' was applied: True triggers the refresh, Changed event and invalidate at the end, while
        ''' unknown commands and entering scale mode return False.
        ''' </summary>
        Public Overloads Overrides Function Command(ByVal strCMD As String, ByVal bState As Boolean, Optional ByVal IData As Object = Nothing) As Boolean
            MyBase.Command(strCMD, bState)
            Dim bReturn As Boolean = True
            Dim strStatus As String = ""

            Select Case strCMD.ToLower
                Case "showscale"
                    ' Works as a toggle: an image that shows a non-zero scale has its scale
                    ' removed; otherwise the editor enters SetScale mode and waits for two clicks.
                    If ImageOBJ.ShowScale AndAlso ImageOBJ.ScaleTo <> 0 Then
                        ImageOBJ.ShowScale = False
                        ImageOBJ.ScaleTo = 0
                        Application.DoEvents()
                        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Started, GraphicObject, strStatus, False))
                        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Updating, GraphicObject, strStatus, False))
                        DesignSurface.Invalidate()
                        strStatus = "Scale removed. Click Scale again to rescale image."
                        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.UpdateStatus, GraphicObject, strStatus, False))
                    Else
                        ' Resetting the count means the next MouseDown records the first point,
                        ' even if a previous calibration was left half done.
                        tempPointCount = 0
                        EditMode = EditModes.SetScale
                        strStatus = "Click first of two points on the image to set a scale."
                        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.UpdateStatus, GraphicObject, strStatus, False))
                        ImageOBJ.DesignSurface.Cursor = Cursors.Cross
                        bReturn = False
                    End If
                    ImageOBJ.UpdateScaleCaption()

                    DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Invalidate, GraphicObject, strStatus, False))
                Case "scaleto"
                    ' IData must convert to Single. A metric value is changed to inches, so 2
                    ' meters becomes 78.74, and feet and inch values pass through unchanged.
                    Dim dScale As Single = CType(IData, Single)
                    If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Meters Then
                        dScale *= 39.3701 'convert meters to inches
                    ElseIf DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Feet Or DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Inches Then
                        'do nothing
                    End If
                    ImageOBJ.SetScaleTo(dScale)
                Case "crop"
                    EditMode = EditModes.Crop
                    strStatus = "Click and select an area to crop the view."
                Case "removecrop"
                    With ImageOBJ
                        .CropData.isCropped = False
                        .CropData.rect = New Rectangle(0, 0, 0, 0)
                        ' The ratio comes from the full image rather than the cropped one, and the
                        ' height is derived from the current width. For an 800x400 image the ratio
                        ' is 2, so a width of 300 gives a height of 150.
                        .m_Ratio = .Image.Width / .Image.Height
                        .CropImage = Nothing
                        .Height = .Width / .m_Ratio
                        ' A scale set before the crop is reapplied at the restored size.
                        If .m_ScaleTo > 0 Then .SetScaleTo2(.m_ScaleTo)
                        .UpdateImageView(True)
                        .InvalidateObject()
                    End With
                Case "text"
                    ImageOBJ.Text = CType(IData, String)
                Case "aligncenter"
                    If IsNothing(ImageOBJ) Then Exit Select
                    ImageOBJ.TextAlign = Enums.TextAlignments.Center
                Case "alignright"
                    If IsNothing(ImageOBJ) Then Exit Select
                    ImageOBJ.TextAlign = Enums.TextAlignments.Right
                Case "alignleft"
                    If IsNothing(ImageOBJ) Then Exit Select
                    ImageOBJ.TextAlign = Enums.TextAlignments.Left
                Case "setfontname"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Dim fnt As Font = ImageOBJ.TextFont
                    ' The font is rebuilt because Font is immutable; only the name changes and the
                    ' size and style flags are copied from the current font.
                    ImageOBJ.TextFont = BuildFont(CType(IData, String), fnt.Size, fnt.Bold, fnt.Underline, fnt.Italic, fnt.Strikeout)
                Case "setfontsize"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Dim fnt As Font = ImageOBJ.TextFont
                    ImageOBJ.TextFont = BuildFont(fnt.Name, CInt(IData), fnt.Bold, fnt.Underline, fnt.Italic, fnt.Strikeout)
                Case "setbold"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Dim fnt As Font = ImageOBJ.TextFont
                    ' The new bold flag is the inverse of bState, and the other style flags are
                    ' kept. The underline and italic cases below follow the same pattern.
                    ImageOBJ.TextFont = BuildFont(fnt, Not bState, fnt.Underline, fnt.Italic, fnt.Strikeout)
                Case "setunderline"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Dim fnt As Font = ImageOBJ.TextFont
                    ImageOBJ.TextFont = BuildFont(fnt, fnt.Bold, Not bState, fnt.Italic, fnt.Strikeout)
                Case "setitalic"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Dim fnt As Font = ImageOBJ.TextFont
                    ImageOBJ.TextFont = BuildFont(fnt, fnt.Bold, fnt.Underline, Not bState, fnt.Strikeout)
                Case "lineweight"
                    ' Non-numeric data is ignored; otherwise the value is converted to Integer and
                    ' stored as the border style.
                    If Not IsNumeric(IData) Then Exit Select
                    ImageOBJ.BorderStyle = CInt(IData)
                Case "textcolor"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Try
                        ' Option Strict Off lets IData be assigned without a cast; any failure
                        ' during the assignment is swallowed and the command still reports
                        ' success.
                        ImageOBJ.TextColor = IData
                    Catch ex As Exception

                    End Try
                Case "bordercolor"
                    If IsNothing(ImageOBJ) Then Exit Select
                    Try
                        ImageOBJ.BorderColor = IData
                    Catch ex As Exception

                    End Try

                Case "modifyimage"
                    ' False opens the image editor on the current image without showing the browse
                    ' dialog first.
                    ShowImageDialog(False)
                    If IsNothing(ImageOBJ) Then Exit Select
                Case "insertimage"
                    ShowImageDialog(True)
                    If IsNothing(ImageOBJ) Then Exit Select
                Case "clearimage"
                    If IsNothing(ImageOBJ) Then Exit Select
                    ImageOBJ.ClearImage()
                    ' Clearing the reference as well as the bitmap means ShowImageDialog finds no
                    ' file path for this image afterward.
                    ImageOBJ.ImageRef = ""
                Case Else
                    bReturn = False
            End Select
            If bReturn Then
                ' Refresh everything.
                RefreshEditor()
                DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                DesignSurface.Invalidate()
            End If
            ' The status text is sent whether or not the command reported a change, so entering
            ' scale mode still shows its instruction.
            If strStatus <> "" Then
                ImageOBJ.DesignSurface.UpdateStatus(strStatus)
            End If
            Return bReturn
        End Function

        ''' <summary>
        ''' Opens an undo point before the image editor is shown and commits it only if an image
        ''' came back, so a cancelled dialog records no change.
        ''' </summary>
        Private Function ShowImageDialog(ByVal OpenBrowseDialogFirst As Boolean) As Boolean
            Dim ds = ImageOBJ.DesignSurface
            ds.Undo_StartPoint("Modify Image")
            ' The original size is kept so a change of dimensions can be detected after the new
            ' image is assigned.
            Dim oSize As New Size(ImageOBJ.Width, ImageOBJ.Height)
            ' Display the graphics form.
            Dim strBrowseDir As String = ds.InitialBrowseDir
            Dim strImageRef As String = ""
            Dim img As Image = OpenImageEditor(ImageOBJ.Image, OpenBrowseDialogFirst, strBrowseDir, strImageRef)
            If img IsNot Nothing Then
                ' The folder the user browsed to is remembered on the surface for the next dialog.
                ds.InitialBrowseDir = strBrowseDir
                ImageOBJ.Image = img
                With ImageOBJ
                    If (.Width = oSize.Width And .Height = oSize.Height) = False Then
                        ImageOBJ.ImageHasChanges()
                    End If
                End With
                ' When a reference comes back, the file named by the object's ImageRef under the
                ' working directory is deleted and rewritten as a BMP of the new image; errors
                ' during this are swallowed.
                If strImageRef <> "" Then
                    Dim strImageFullPath As String = ds.WorkingDirectory & ImageOBJ.ImageRef
                    If IO.File.Exists(strImageFullPath) Then
                        Try
                            IO.File.Delete(strImageFullPath)
                            ImagingUtility.SaveImageAsBMP(strImageFullPath, ImageOBJ.Image)
                        Catch ex As Exception

                        End Try
                    End If
                End If
                ds.Undo_CommitPoint("Modify Image")
            End If
        End Function

        Private Sub RefreshEditor()
            ImageOBJ.InvalidateObject()
        End Sub

        Public Overrides Sub CancelEdit()
            MyBase.CancelEdit()
            ' The base cancel runs first, then any crop or scale gesture in progress is abandoned
            ' by returning to None.
            EditMode = EditModes.None
        End Sub
        Public Overrides Sub EndEdit()
            MyBase.EndEdit()
        End Sub

        Public Overrides Function Show() As System.Windows.Forms.DialogResult
            ' Never waits for input: it only announces that editing started, with the tooltip as
            ' status text, and always reports OK.
            Dim DR As Integer = DialogResult.OK
            DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Started, GraphicObject, ToolTip, False))
            Return CType(DR, System.Windows.Forms.DialogResult)
        End Function

        Public Overrides Sub DoubleClick()
            ' A double-click is routed through Command, so it gets the same refresh and Changed
            ' event as the toolbar command.
            Command("modifyimage", True)
        End Sub


        Public Overloads Overrides Function MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            ' Hover tracking is frozen while the caption is Down so that an open text editor is
            ' not redrawn with a hover highlight.
            If capState <> Enums.controlStates.Down Then
                If ImageOBJ.CaptionHitTest(dragPoint, 1.04) Then
                    capState = Enums.controlStates.Hot
                Else
                    capState = Enums.controlStates.Normal
                End If
            End If


            If EditMode = EditModes.Crop Then
                If e.Button = MouseButtons.Left Then
                    Dim zoom As Single = ImageOBJ.DesignSurface.Zoom
                    ' The rectangle is only resized when the pointer has left the current corner.
                    ' Width and height become negative when dragging up or left of the start
                    ' point.
                    If Not (dragPoint.X - tempCrop.X = tempCrop.Width) Or Not (dragPoint.Y - tempCrop.Y = tempCrop.Height) Then
                        tempCrop.Height = dragPoint.Y - tempCrop.Y
                        Dim y As Integer = dragPoint.Y
                        Dim y2 As Integer = tempCrop.Y
                        tempCrop.Width = dragPoint.X - tempCrop.X
                        Dim x As Integer = e.X
                        Dim x2 As Integer = tempCrop.X
                    End If
                    ImageOBJ.DesignSurface.Invalidate()
                End If
                ImageOBJ.DesignSurface.Cursor = Cursors.Cross
                ' Returning True while a mode is active marks the move as handled by this editor;
                ' False is returned only when neither Crop nor SetScale is active.
                Return True
            ElseIf EditMode = EditModes.SetScale Then
                ImageOBJ.DesignSurface.Cursor = Cursors.Cross
                If tempPointCount > 0 Then
                    drawCount = 0
                    ' Tracks the second point live so Draw can show the line. For example, points
                    ' 200 pixels apart give a status label built by GetScaleLabel_H from that
                    ' distance.
                    tempPoint2.X = CInt(dragPoint.X - ImageOBJ.X)
                    tempPoint2.Y = CInt(dragPoint.Y - ImageOBJ.Y)
                    Dim d As Single = DesignSurface.Surface.GetDistanceInPixels(tempPoint1, tempPoint2)

                    Dim strStatus As String = "Click second of two points on the image to set a scale." & " Current: " & DesignSurface.Surface.GetScaleLabel_H(d)
                    tempPointCount = 1
                    ImageOBJ.DesignSurface.UpdateStatus(strStatus)
                    ImageOBJ.DesignSurface.Invalidate()
                End If
                Return True
            End If
            Return False

        End Function

        Dim drawCount As Integer = 0
        ''' <summary>
        ''' Runs for every button release; tempCrop is first shifted to object-relative coordinates,
        ''' used by the crop branch, then cleared at the end whatever the mode.
        ''' </summary>
        Public Overloads Overrides Function MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As CYRINO.GraphicObjects.Enums.EditorStates
            m_ClickBounce = True 'reset click bounce...
            tempCrop.X -= ImageOBJ.X
            tempCrop.Y -= ImageOBJ.Y
            If EditMode = EditModes.Crop Then
                With ImageOBJ
                    ' Measures against the current cropped bitmap if there is one, so a crop of a
                    ' crop is mapped into the cropped image's pixels.
                    Dim imgSize As Size = .Image.Size
                    If IsNothing(.CropImage) = False Then
                        imgSize = .CropImage.Size
                    End If
                    Dim zoom As Single = .DesignSurface.Zoom
                    Dim wr As Single = imgSize.Width / .Image_ThumbNail.Width
                    Dim hr As Single = imgSize.Height / .Image_ThumbNail.Height
                    ' Maps the selection from thumbnail coordinates to image pixels. For a
                    ' 2000-pixel-wide image with a 500-pixel thumbnail at zoom 1, an offset of 40
                    ' becomes 4 * 40 = 160 pixels.
                    Dim ix As Integer = (imgSize.Width / .Image_ThumbNail.Width) * (tempCrop.X * zoom)
                    Dim iy As Integer = (imgSize.Height / .Image_ThumbNail.Height) * (tempCrop.Y * zoom)
                    Dim iw As Integer = (imgSize.Width / .Image_ThumbNail.Width) * (tempCrop.Width * zoom)
                    Dim ih As Integer = (imgSize.Height / .Image_ThumbNail.Height) * (tempCrop.Height * zoom)

                    ' A selection of 50 image pixels or less in either direction is ignored and
                    ' Crop mode stays active, so a plain click or a drag up or left does nothing.
                    If iw > 50 AndAlso ih > 50 Then
                        ' The commit before the change and the new start point after it bracket
                        ' the edit; the scale branches below use the same sequence.
                        DesignSurface.Undo_CommitPoint("Crop image")
                        .SetCropData(True, New Rectangle(ix, iy, iw, ih), tempCrop)
                        .UpdateImageView(True)
                        .InvalidateObject()
                        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                        .DesignSurface.Invalidate()
                        EditMode = EditModes.None
                        DesignSurface.Undo_StartPoint("Crop image")
                    End If
                End With
            ElseIf EditMode = EditModes.SetScale Then
                ' Snaps to the closest scale match only while the object reports it is resizing
                ' and a positive match exists.
                If ImageOBJ.IsResizing Then
                    If ImageOBJ.m_ClosestScaleMatch > 0 Then
                        DesignSurface.Undo_CommitPoint("Scale image")
                        ImageOBJ.SetScaleTo2(ImageOBJ.m_ClosestScaleMatch)
                        DesignSurface.Undo_StartPoint("Scale image")
                    End If
                End If
            ElseIf EditMode = EditModes.MouseScale Then
                If ImageOBJ.IsResizing Then
                    If ImageOBJ.m_ClosestScaleMatch > 0 Then
                        DesignSurface.Undo_CommitPoint("Scale image")
                        ImageOBJ.SetScaleTo2(ImageOBJ.m_ClosestScaleMatch)
                        DesignSurface.Undo_StartPoint("Scale image")
                    End If
                End If
                ' MouseScale always ends on release; SetScale stays active until MouseDown
                ' finishes the two-point calibration.
                EditMode = EditModes.None
            End If

            tempCrop = New Rectangle(0, 0, 0, 0)
            Return Enums.EditorStates.Finished
        End Function

        ''' <summary>
        ''' bReturn is never assigned, so this returns False; Started and Updating events and an
        ''' invalidate are raised on every press in any mode.
        ''' </summary>
        Public Overloads Overrides Function MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            Dim bReturn As Boolean
            Dim strStatus As String = "Modify Image"
            If EditMode = EditModes.Crop AndAlso e.Button = MouseButtons.Left Then
                ' Only the corner is set here; the size comes from MouseMove, and a crop drawn
                ' earlier is reset by MouseUp.
                tempCrop.X = dragPoint.X
                tempCrop.Y = dragPoint.Y
            ElseIf EditMode = EditModes.SetScale AndAlso e.Button = MouseButtons.Left Then
                If tempPointCount = 0 Then
                    ' The first click is stored relative to the object so it matches tempPoint2
                    ' and the distance check.
                    tempPoint1.X = CInt(dragPoint.X - ImageOBJ.X)
                    tempPoint1.Y = CInt(dragPoint.Y - ImageOBJ.Y)
                    strStatus = "Click second of two points on the image to set a scale."
                    tempPointCount = 1
                    ImageOBJ.DesignSurface.UpdateStatus(strStatus)
                    DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Notification, GraphicObject, strStatus, False))
                Else
                    drawCount = 0
                    tempPoint2.X = CInt(dragPoint.X - ImageOBJ.X)
                    tempPoint2.Y = CInt(dragPoint.Y - ImageOBJ.Y)
                    ' The count is reset and the mode ended before the dialog opens, so a
                    ' cancelled dialog leaves the editor out of scale mode.
                    tempPointCount = 0
                    EditMode = EditModes.None
                    strStatus = "Set actual distance..."
                    ImageOBJ.DesignSurface.UpdateStatus(strStatus)
                    Dim DF As New frmTemplateSave
                    DF.surface = DesignSurface
                    DF.img = ImageOBJ
                    DF.selectedPixelValue = DesignSurface.Surface.GetDistanceInPixels(tempPoint1, tempPoint2)
                    ' AndAlso keeps the dialog from opening when the two clicks are one pixel or
                    ' less apart, and a zero or negative answer is ignored.
                    If DF.selectedPixelValue > 1 AndAlso DF.ShowDialog = DialogResult.OK AndAlso DF.actualSizeInInches > 0 Then
                        Dim actualInInches As Single = DF.actualSizeInInches
                        Dim SRs As String() = DesignSurface.Surface.GetArchScaleToValues()
                        For i As Integer = 0 To SRs.Length - 1
                            ' The ratio does not depend on the loop index. For a real size of 240
                            ' inches and a width of 480, 480 / 96 = 5, 240 / 5 = 48 and 48 / 12 =
                            ' 4.
                            Dim sr As Single = (actualInInches / (ImageOBJ.Width / 96)) / 12
                            ' With Option Strict Off the string entry is compared as a number. The
                            ' first entry greater than the ratio is applied, so the order of
                            ' GetArchScaleToValues decides the result; if no entry is greater, no
                            ' scale is set.
                            If SRs(i) > sr Then
                                ImageOBJ.actualSizeInInches = DF.actualSizeInInches
                                ImageOBJ.SetScaleTo(SRs(i))
                                Exit For
                            End If
                        Next
                    End If
                    DF.Dispose()
                    strStatus = ""
                End If
            End If
            DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Started, GraphicObject, strStatus, False))
            DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Updating, GraphicObject, strStatus, False))
            DesignSurface.Invalidate()
            Return bReturn
        End Function

        Public Overloads Overrides Function MouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            ' On a caption hit the inline text editor opens and the caption is marked Down; any
            ' other click resets the caption to Normal.
            If m_ClickBounce Then
                If ImageOBJ.CaptionHitTest(dragPoint, 1.04) Then
                    SetTextEditor()
                    capState = Enums.controlStates.Down
                Else
                    capState = Enums.controlStates.Normal
                End If
            Else
                If IsNothing(ImageOBJ.Image) Then
                End If
            End If
            ' Restores the default cursor that the crop and scale modes switched to a cross.
            ImageOBJ.DesignSurface.Cursor = Cursors.Default
            m_ClickBounce = True
        End Function

        Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
            MyBase.Draw(g)

            ' The hover highlight is only drawn for a non-empty caption that is not being edited.
            If ImageOBJ.CaptionRectangle.Width > 0 AndAlso capState <> Enums.controlStates.Down Then
                If capState = Enums.controlStates.Hot Then
                    DesignSurface.DrawingHelper.DrawSelectionRectangle(g, ImageOBJ.CaptionRectangle, DesignSurface.Zoom, DrawGDIHelper.colorTypes.Hovered, -1)
                End If
            End If
            If EditMode <> EditModes.None Then
                Dim dp As Single() = New Single() {4, 4}
                ' Both pens are rebuilt on every paint so the color and size fields take effect at
                ' once; the old pens are disposed first.
                If cropPen IsNot Nothing Then cropPen.Dispose()
                cropPen = New Pen(cropPenColor, cropPenSize)
                cropPen.DashStyle = Drawing2D.DashStyle.Dash
                cropPen.DashPattern = dp
                If croppen2 IsNot Nothing Then croppen2.Dispose()
                croppen2 = New Pen(cropPenColor2, cropPenSize)
                croppen2.DashStyle = Drawing2D.DashStyle.Dash
                croppen2.DashPattern = dp
                ' The pattern is 4 on and 4 off in pen-width units, and the offset of 4 puts the
                ' second pen's dashes in the first pen's gaps. At width 1 the edge alternates
                ' black and wheat every 4 pixels.
                croppen2.DashOffset = 4
                If EditMode = EditModes.Crop Then
                    ' A rectangle with a negative width or height, from dragging up or left, is
                    ' not painted.
                    If tempCrop.Width > 1 AndAlso tempCrop.Height > 1 Then
                        Dim bg = Color.FromArgb(100, Color.White)
                        Using bgBrush As New SolidBrush(bg)
                            ' The translucent white fill lightens the selected area under the
                            ' dashed outline.
                            g.FillRectangle(bgBrush, tempCrop)
                        End Using
                        g.DrawRectangle(cropPen, tempCrop)
                        g.DrawRectangle(croppen2, tempCrop)
                    End If
                ElseIf EditMode = EditModes.SetScale Then

                    If tempPointCount > 0 Then
                        Dim tp1 As New Point(tempPoint1.X + ImageOBJ.X, tempPoint1.Y + ImageOBJ.Y)
                        Dim tp2 As New Point(tempPoint2.X + ImageOBJ.X, tempPoint2.Y + ImageOBJ.Y)
                        ' The line is drawn only when both points lie strictly right of and below
                        ' the object's top-left corner.
                        If tp1.X > ImageOBJ.X And tp1.Y > ImageOBJ.Y And tp2.X > ImageOBJ.X And tp2.Y > ImageOBJ.Y Then
                            Using linePen As New Pen(Color.DarkRed, 1)
                                g.DrawLine(linePen, tp1, tp2)
                            End Using
                        End If
                        drawCount += 1
                    End If
                End If
            End If
        End Sub

        Private Sub SetTextEditor()
            ' The caption is moved to object-relative coordinates and given 4 extra pixels of
            ' height before scaling.
            Dim ibounds As Rectangle = New Rectangle(CInt(ImageOBJ.CaptionRectangle.X - ImageOBJ.X), CInt(ImageOBJ.CaptionRectangle.Y - ImageOBJ.Y), ImageOBJ.CaptionRectangle.Width, ImageOBJ.CaptionRectangle.Height + 4)
            Dim screenBounds As New Rectangle()
            ' The bounds are scaled by zoom with a 2-pixel inset on each side. A caption 100 wide
            ' at zoom 1.5 gives an editor 146 wide.
            screenBounds.Width = CInt(ibounds.Width * DesignSurface.Zoom - 4)
            screenBounds.Height = CInt(ibounds.Height * DesignSurface.Zoom - 4)
            screenBounds.X = CInt(ibounds.X * DesignSurface.Zoom + 2)
            screenBounds.Y = CInt(ibounds.Y * DesignSurface.Zoom + 2)
            With ImageOBJ
                Dim oldFont As Font = .TextFont
                ' The font is scaled by zoom so the editor text matches the drawn caption; a
                ' 10-point font at zoom 1.5 becomes 15 points.
                Dim iFSize As Single = oldFont.Size * DesignSurface.Zoom
                Dim newFont As Font = New Font(oldFont.FontFamily, iFSize, oldFont.Style)
                ImageOBJ.DesignSurface.Surface.SetTextEditor(ImageOBJ, .Text, newFont, screenBounds, .TextAlign, Enums.VerticalAlignments.Near, Enums.TextOrientations.Horizontal, SurfaceHelper.EditorTypes.SimpleText, "", 200, 200, 0)
            End With
        End Sub
    End Class
End Namespace
