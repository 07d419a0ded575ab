' Edits an illustration graphic on the design surface. Ribbon commands toggle display options, set
' scale and view, and remove a crop. The "crop" and "crop2" commands put the editor into Crop
' mode. In that mode MouseDown anchors tempCrop, MouseMove stretches it while the left button is
' held, Draw paints it dashed, and MouseUp converts it to image coordinates and calls
' CreateCroppedIllustration. capState carries the caption's hover and pressed state from MouseMove
' and MouseClick to Draw. Every handled command raises an EndChanges notification and repaints the
' surface.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Editors
Imports CYRINO.GraphicObjects.GraphicObject
Imports CYRINO.GraphicObjects.Enums

Namespace GraphicObjects.Editors

  Public Class IllustrationGraphicEditor
    Inherits BaseEditor


    Protected m_Image As IllustrationGraphic
    ''' <summary>
    ''' Set to True by MouseClick and MouseUp; MouseClick hit-tests the caption only once this is
    ''' already True.
    ''' </summary>
    Protected m_ClickBounce As Boolean = False
    ''' <summary>
    ''' Normal, Hot while the pointer is over the caption, or Down after a click on it; Draw paints
    ''' a hover frame only for Hot.
    ''' </summary>
    Protected capState As controlStates = controlStates.Normal

    ''' <summary>
    ''' Crop from a "crop" or "crop2" command; MouseUp sets it back to None only on its non-crop
    ''' path.
    ''' </summary>
    Protected EditMode As IllustrationGraphicEditor.EditModes = EditModes.None
    ''' <summary>
    ''' Selection rectangle in surface coordinates: X/Y are set by MouseDown, Width/Height by
    ''' MouseMove, and MouseUp shifts it to be relative to the illustration.
    ''' </summary>
    Protected tempCrop As Rectangle
    ''' <summary>
    ''' Passed through to CreateCroppedIllustration; True only after the "crop2" command.
    ''' </summary>
    Protected CropToNewIllustration As Boolean = False

    ''' <summary>
    ''' Draw disposes and rebuilds both crop pens on every paint, using the size and colour fields
    ''' below.
    ''' </summary>
    Public cropPen As Pen
    Public croppen2 As Pen
    Public cropPenSize As Integer = 1
    Public cropDashStyle As DashStyle = DashStyle.Solid
    Public cropPenColor As Color = Color.Black
    Public cropPenColor2 As Color = Color.Wheat

    ''' <summary>
    ''' CType throws InvalidCastException if the object is not an IllustrationGraphic, so the editor
    ''' needs one.
    ''' </summary>
    Sub New(Obj As GraphicObject, DS As Global.CYRINO.DesignSurface.DesignSurface)
      MyBase.New(Obj, DS)  'Passes back the original object to create the base editor
      ToolTip = ""
      m_Image = CType(GraphicObject, IllustrationGraphic)
      m_Name = "illustration"
    End Sub

    Public Property ImageOBJ() As IllustrationGraphic
      Get
        Return m_Image
      End Get
      Set(ByVal Value As IllustrationGraphic)
        m_Image = Value
      End Set
    End Property

    ''' <summary>
    ''' Matching uses the lowercased command, so names are case-insensitive. The display toggles
    ''' flip their current value and ignore bState; only "showscale" takes bState directly.
    ''' </summary>
    Public Overrides Function Command(strCMD As String, bState As Boolean, Optional IData As Object = Nothing) As Boolean
      ' The base receives Nothing rather than IData.
      MyBase.Command(strCMD, bState, Nothing)

      Dim bHandled As Boolean = True
      Dim statusMessage As String = ""

      'Override this method to trap and assign the property associated with the command
      Select Case strCMD.ToLower
        Case "crop"
          ' the crop tag in the ribbon has been selected. The designer is going to select a new area of the illustration to replace the current snap shot.
          'based on the new selected area.
          EditMode = EditModes.Crop
          CropToNewIllustration = False
          statusMessage = "Click and select an area create a new snap shot."
        Case "crop2"
          ' the crop on new tag in the ribbon has been selected. The designer is going to select a new area of the illumstration to produce a new snap shot based
          'on the new selected area. The current shot will not be changed. 
          EditMode = EditModes.Crop
          CropToNewIllustration = True
          statusMessage = "Click and select an area create a new snap shot."
        Case "removecrop"
          ' This is the delete button in the ribbon crop tab. It resets the image to its original size
          With ImageOBJ
            ' Clearing the crop restores the image's own aspect ratio, and the height follows from
            ' the width. For an 800x400 image, m_Ratio is 2, so a 300-wide illustration becomes
            ' 150 high.
            .SetCropData(False, New Rectangle(0, 0, 0, 0))
            .m_Ratio = CSng(.Image.Width / .Image.Height)
            .Height = .Width / .m_Ratio
            .Image_ThumbNail = Nothing ' reset thumbnail so it create a new one
            .UpdateViewSystem(True, IllustrationGraphic.ScaleModes.fromZoom, True)  'Loads and sets to full zoom so full image is displayed
            .InvalidateObject()
          End With
        Case "scaleto"
          ' CSng and CInt throw on non-numeric IData; Nothing converts to 0.
          ImageOBJ.ScaleTo = CSng(IData)
          RefreshEditor()
        Case "scalefrom"
          ImageOBJ.ScaleFrom = CStr(IData)
          RefreshEditor()
        Case "view"
          ImageOBJ.View = CInt(IData)
          RefreshEditor()
        Case "showscale"
          ImageOBJ.ShowScale = bState
          RefreshEditor()
        Case "showmasks"
          ImageOBJ.ShowMasks = Not ImageOBJ.ShowMasks
          RefreshEditor()
        Case "showcalcoutlines"
          ImageOBJ.ShowCalcZoneOutlines = Not ImageOBJ.ShowCalcZoneOutlines
          RefreshEditor()
        Case "showstatoutlines"
          ImageOBJ.ShowStatOutlines = Not ImageOBJ.ShowStatOutlines
          RefreshEditor()
        Case "showluminairelabels"
          ImageOBJ.ShowLuminaireLabels = Not ImageOBJ.ShowLuminaireLabels
          RefreshEditor()
        Case "showphotomweb"
          ImageOBJ.ShowPhotometricWebs = Not ImageOBJ.ShowPhotometricWebs
          RefreshEditor()
        Case "showcontours"
          ImageOBJ.ShowContours = Not ImageOBJ.ShowContours
          RefreshEditor()
        Case "showtemplates"
          ImageOBJ.ShowLuminaireTemplates = Not ImageOBJ.ShowLuminaireTemplates
          RefreshEditor()
        Case "showfillsymbols"
          ImageOBJ.ShowFilledSymbols = Not ImageOBJ.ShowFilledSymbols
          RefreshEditor()
        Case Else
          bHandled = False
      End Select

      ' Crop and crop2 only change the mode, yet they still count as handled. Unknown commands
      ' return False without notifying.
      If bHandled Then
        DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.EndChanges, GraphicObject, "", False))
        DesignSurface.Invalidate()
      End If

      ' Only the two crop commands set a status message.
      If Not statusMessage = "" Then
        DesignSurface.UpdateStatus(statusMessage)
      End If
      Return bHandled
    End Function

    Private Sub RefreshEditor()
      SaveTextEditor()
    End Sub

    Public Overrides Sub CancelEdit()
      MyBase.CancelEdit()
    End Sub

    Public Overrides Sub EndEdit()
      MyBase.EndEdit()
    End Sub

    Private Sub SaveTextEditor()
    End Sub

    ''' <summary>
    ''' Raises a showDialog notification carrying the title instead of opening a form here, and
    ''' always reports OK.
    ''' </summary>
    Public Overrides Function Show() As System.Windows.Forms.DialogResult
      Dim strTitle As String = "Illustration properties"

      DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.showDialog, GraphicObject, strTitle, True))

      Return DialogResult.OK
    End Function

    Public Overrides Sub DoubleClick()
      Show()
    End Sub

    Public Overrides Function MouseMove(e As System.Windows.Forms.MouseEventArgs, dragPoint As Point) As Boolean
      ' Once a click has taken the caption (Down), hovering no longer changes capState.
      If Not capState = controlStates.Down Then
        If ImageOBJ.CaptionHitTest(dragPoint, 1.04F) Then
          capState = controlStates.Hot
        Else
          capState = controlStates.Normal
        End If
      End If

      ' In crop mode the crosshair cursor is set and True is returned whether or not a button is
      ' down.
      If EditMode = EditModes.Crop Then
        If e.Button = Windows.Forms.MouseButtons.Left Then
          Dim zoom As Single = ImageOBJ.DesignSurface.Zoom
          ' The size is the distance from the anchor to the pointer. For an anchor at (100,50) and
          ' a pointer at (160,90) the rectangle is 60x40. Dragging up or left gives a negative
          ' size.
          If dragPoint.X - tempCrop.X = tempCrop.Width And dragPoint.Y - tempCrop.Y = tempCrop.Height Then
          Else
            tempCrop.Height = dragPoint.Y - tempCrop.Y
            tempCrop.Width = dragPoint.X - tempCrop.X
          End If
          ImageOBJ.DesignSurface.Invalidate()
        End If
        ImageOBJ.DesignSurface.Cursor = Cursors.Cross
        Return True
      End If
      Return False
    End Function

    ''' <summary>
    ''' The caption frame is drawn only when the caption has width and capState is Hot.
    ''' </summary>
    Public Overrides Sub Draw(g As Graphics)
      MyBase.Draw(g)
      If ImageOBJ.CaptionRectangle.Width > 0 Then
        If Not capState = controlStates.Down Then
          If capState = controlStates.Hot Then
            DesignSurface.DrawingHelper.DrawSelectionRectangle(g, ImageOBJ.CaptionRectangle, DesignSurface.Zoom, DrawGDIHelper.colorTypes.Hovered, -1)
          End If
        End If
      End If
      ' Both pens use 4-on/4-off dashes, and the second is offset by 4. The black and wheat dashes
      ' therefore alternate along the same outline.
      Dim dash() As Single = {4.0F, 4.0F}
      If cropPen IsNot Nothing Then cropPen.Dispose()
      cropPen = New Pen(cropPenColor, cropPenSize)
      cropPen.DashStyle = DashStyle.Dash
      cropPen.DashPattern = dash
      If croppen2 IsNot Nothing Then croppen2.Dispose()
      croppen2 = New Pen(cropPenColor2, cropPenSize)
      croppen2.DashStyle = DashStyle.Dash
      croppen2.DashPattern = dash
      croppen2.DashOffset = 4
      ' Nothing is drawn unless both sides exceed 1, so a rectangle with a negative size from an
      ' up-left drag stays invisible.
      If tempCrop.Width > 1 And tempCrop.Height > 1 Then
        ' Semi-transparent white (alpha 100) lightens the selected area under the dashed outline.
        Dim c As Color = Color.FromArgb(100, Color.White)
        Using fillBrush As New SolidBrush(c)
          g.FillRectangle(fillBrush, tempCrop)
        End Using
        g.DrawRectangle(cropPen, tempCrop)
        g.DrawRectangle(croppen2, tempCrop)
      End If

    End Sub


    ''' <summary>
    ''' The first click only resets the cursor and arms m_ClickBounce. Later clicks set capState to
    ''' Down on a caption hit and to Normal otherwise.
    ''' </summary>
    Public Overrides Function MouseClick(e As System.Windows.Forms.MouseEventArgs, dragPoint As Point) As Boolean
      If m_ClickBounce Then
        If ImageOBJ.CaptionHitTest(dragPoint, 1.04F) Then
          capState = controlStates.Down
        Else
          capState = controlStates.Normal
        End If
      Else
        If IsNothing(ImageOBJ.Image) Then

        End If
      End If
      ImageOBJ.DesignSurface.Cursor = Cursors.Default
      m_ClickBounce = True
    End Function

    Public Overrides Function MouseDown(e As System.Windows.Forms.MouseEventArgs, dragPoint As System.Drawing.Point) As Boolean
      ' Only a left press in crop mode moves the anchor; the width and height keep their earlier
      ' values until MouseMove updates them.
      If EditMode = EditModes.Crop Then
        If e.Button = Windows.Forms.MouseButtons.Left Then
          tempCrop.X = dragPoint.X
          tempCrop.Y = dragPoint.Y
        End If
      End If

      Dim strTitle As String = "Modify " & GraphicObject.TypeName

      ' Every press, in any mode, raises beginChanges and then PropertyChanged.
      DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.beginChanges, GraphicObject, strTitle, False))
      DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.PropertyChanged, GraphicObject, strTitle, False))
      DesignSurface.Invalidate()
    End Function

    Public Overrides Function MouseUp(e As System.Windows.Forms.MouseEventArgs, dragPoint As System.Drawing.Point) As EditorStates
      With ImageOBJ
        ' After a resize the view is rebuilt from the new size. The resize flag is cleared, an
        ' undo point is committed, and then CommitChanges is raised.
        If .IsResizing Then
          .InvalidateObject()
          .UpdateViewSystem(True, IllustrationGraphic.ScaleModes.fromSize, True)
          .DesignSurface.Invalidate()
          .DesignSurface.IsMouseResizing = False
          Dim strTitle As String = "Illustration resized"
          .DesignSurface.Undo_CommitPoint(strTitle)
          DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.CommitChanges, GraphicObject, strTitle, True))
          .DesignSurface.Invalidate()
        End If
      End With

      ImageOBJ.DesignSurface.Cursor = Cursors.Cross
      m_ClickBounce = True


      ' Moves the rectangle into illustration coordinates on every MouseUp. A selection at X 250
      ' on an illustration at X 200 becomes X 50.
      tempCrop.X = tempCrop.X - ImageOBJ.X
      tempCrop.Y = tempCrop.Y - ImageOBJ.Y

      If EditMode = EditModes.Crop Then
        With ImageOBJ
          Dim zoom As Single = .DesignSurface.Zoom
          ' Values are scaled up by zoom into integers and then divided by zoom and ScaleFactor.
          ' With zoom 2, ScaleFactor 0.5 and X 50, x is 100 and r.X is 100/2/0.5 = 100.
          Dim x As Integer = tempCrop.X * zoom
          Dim y As Integer = tempCrop.Y * zoom
          Dim w As Integer = tempCrop.Width * zoom
          Dim h As Integer = tempCrop.Height * zoom
          Dim r As New Rectangle(x, y, w, h)
          r.X = r.X / zoom / .DrawData.ScaleFactor
          r.Y = r.Y / zoom / .DrawData.ScaleFactor
          r.Width = r.Width / zoom / .DrawData.ScaleFactor
          r.Height = r.Height / zoom / .DrawData.ScaleFactor

          ' The size threshold uses the zoomed sizes, so a 10-unit drag at zoom 2 (20) passes.
          ' Smaller selections create nothing, and Exiting is still returned.
          If w > 15 Then
            If h > 15 Then
              .CreateCroppedIllustration(r, e.X, e.Y, CropToNewIllustration)
            End If
          End If
        End With
        Return EditorStates.Exiting
      End If
      ' Only the non-crop path clears the mode and the rectangle before reporting Exited.
      EditMode = EditModes.None
      tempCrop = New Rectangle(0, 0, 0, 0)
      Return EditorStates.Exited
    End Function

    Public Enum EditModes
      None
      Crop
    End Enum


  End Class

End Namespace
