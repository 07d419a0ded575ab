' Keeps a resizable design-surface item that shows a 3D scene held in DrawData from a chosen
' viewing angle, either drawing vectors straight onto the surface at every paint or rendering once
' per update into a cached bitmap. Almost every change funnels into UpdateViewSystem: property
' setters, view changes, zoom ticks, crops and layer edits. It turns the item width, the
' scale-from value and the geometry extent into a drawing scale, item size, scale caption and crop
' clipping, which Draw and Print then use. Layer visibility, display flags and font sizes are
' pushed into DrawData's collections by the Update helpers before a view update, so the geometry
' bounds it measures match what is shown. The first child in ObjectCollection is treated
' everywhere as the title label, and FromXMLNode holds m_Updating for the whole load so that
' UpdateViewSystem returns at once until loading ends.
Imports System.Drawing.Imaging
Imports System.Timers
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.GraphicObjects
Imports CYRINO.VisualObjects.DesignSurface.Drawing
Imports CYRINO.VisualObjects.GraphicObjects.Editors

Namespace GraphicObjects

    ''' <summary>
    ''' Container item: its child objects, with the title label first, are hit-tested before the
    ''' illustration itself and are drawn and printed on top of it.
    ''' </summary>
    Public Class IllustrationGraphic
        Inherits BaseContainer
        Implements IGraphicObject

        Protected WithEvents threadWorker As System.ComponentModel.BackgroundWorker

        ''' <summary>
        ''' Returns Environment.TickCount, the milliseconds since system start, widened to Long;
        ''' UpdateViewSystem reads it when it starts.
        ''' </summary>
        Private Function timeGetTime() As Long
            Return Environment.TickCount
        End Function

        ''' <summary>
        ''' Decides which calculation-zone entities are shown; UpdateDrawDataFromLayers asks it per
        ''' entity, SetNamedView hides zones by viewing angle through it, and each cropped copy
        ''' receives its own clone.
        ''' </summary>
        Public CalcZones As New Illustration_CalcZones
        Public ProjectResources As IllustrationGraphicResources
        ''' <summary>
        ''' Zoom debounce state: while bTrmRunning is set, each tmrZoom tick counts up, and the tick
        ''' that finds intTmrCount already at intTmrTotalCount runs one zoom update. With the
        ''' default of 5 that is the sixth tick, about 300 ms after counting starts at 50 ms per
        ''' tick.
        ''' </summary>
        Protected bTrmRunning As Boolean = False
        Protected intTmrCount As Integer = 0
        Protected intTmrTotalCount As Integer = 5
        ''' <summary>
        ''' System.Timers.Timer raises Elapsed on a thread-pool thread when no SynchronizingObject
        ''' is set, and none is set here, so tmrZoom_Elapsed runs off the UI thread.
        ''' </summary>
        Protected WithEvents tmrZoom As New System.Timers.Timer(50)
        Protected m_IconImage As Image = My.Resources.ViewPLAN
        Protected m_BackColor As Color = Color.White
        ''' <summary>
        ''' Set by SetCropData, including the call in InitNew; until it is set, UpdateViewSystem
        ''' ignores fromZoom requests.
        ''' </summary>
        Public isInitialized As Boolean = False
        Protected updateCount As Integer

        Protected Enum m_FileEnums
            A
            B
            C
            D
        End Enum
        ''' <summary>
        ''' Bitmap produced by RenderCanvas in RenderToBitmap mode, 12 pixels wider and taller than
        ''' the drawing; Draw stretches it over the item bounds. It stays Nothing until a bitmap
        ''' render succeeds.
        ''' </summary>
        Protected m_Image As Image
        Protected m_Image2 As Image

        ''' <summary>
        ''' With the lock on, SetSize derives the height as width divided by m_Ratio, so only the
        ''' width follows the mouse; for example a ratio of 2 and a width of 600 give a height of
        ''' 300.
        ''' </summary>
        Protected m_LockAspectRatio As Boolean = True
        Public m_Ratio As Single = 1
        Protected m_ViewSystem As ViewSystem
        ''' <summary>
        ''' Set to True by SetNamedView only for Plan and the four compass elevations; it decides
        ''' whether a scale caption is built and whether a view change updates by scale value or by
        ''' size.
        ''' </summary>
        Protected m_HasScale As Boolean = False
        Protected m_ShowScale As Boolean = True
        Protected m_ShowLuminaireLabels As Boolean = True
        Protected m_ShowPhotometricWeb As Boolean = True
        Protected m_ShowTemplates As Boolean = True
        Protected m_ShowContours As Boolean = True
        Protected m_ShowMaskZoneOulines As Boolean = True
        Protected m_ShowCalcZoneOutLines As Boolean = True
        Protected m_ShowLumLabelsAtAimPoint As Boolean = False
        Protected m_ShowStatisticalOutlines As Boolean = True
        Protected m_ShowFilledSymbols As Boolean = True
        Protected m_ShowCropSelections As Boolean = False
        ''' <summary>
        ''' Pixels per geometry unit from the last update, taken as the smaller of the horizontal
        ''' and vertical factors so the whole geometry fits.
        ''' </summary>
        Public m_actualScale As Single = 1
        ''' <summary>
        ''' Multiplier UpdateFontSizes applies to the stored font sizes so labels keep a readable
        ''' size after the large internal drawing is shrunk by viewPortScale.
        ''' </summary>
        Public textScale As Single = 1
        ''' <summary>
        ''' Geometry extent in DrawData units, measured at each update; it relates item width to
        ''' drawing size in the scale, font and crop formulas, and a value of zero or less stops an
        ''' update.
        ''' </summary>
        Protected m_MaxExtents As Single
        Protected m_Padding As Integer = 6
        ''' <summary>
        ''' defInternalScale is the chosen default (20 for extents above maxInternalScale, 200 for
        ''' smaller ones); internalScale is the factor actually handed to DrawData's view system,
        ''' replaced during CAD export and restored from the default afterwards.
        ''' </summary>
        Protected defInternalScale As Single = 20
        Protected internalScale As Single = defInternalScale
        Protected maxInternalScale As Single = 40
        Protected hasPrompted As Boolean = False
        Protected isLoading As Boolean = False
        Protected internalFactor As Single = 1
        ''' <summary>
        ''' Ratio of item width in pixels to the internally scaled drawing width, m_Width /
        ''' (m_MaxExtents * internalScale); Draw passes it to DrawData so the internal drawing
        ''' shrinks to the item. For example width 500, extent 100 and internal scale 20 give 0.25.
        ''' </summary>
        Public viewPortScale As Single = 1
        ''' <summary>
        ''' Copy of viewPortScale taken at font updates that run outside an export.
        ''' </summary>
        Public textExportScale As Single = 1
        Protected m_Title As String = "Updating View..."
        Protected m_ErrorText As String
        ''' <summary>
        ''' m_ScaleTo is the working scale, divided by the canvas zoom and in some metric paths
        ''' multiplied by a conversion factor; m_ScaleToNoZoom is the user-facing value in the
        ''' imperial unit, which is saved to XML and shown in the caption. The ScaleTo property
        ''' converts it to and from millimetres on metric surfaces.
        ''' </summary>
        Protected m_ScaleTo As Single
        Protected m_ScaleToNoZoom As Single
        ''' <summary>
        ''' m_ScaleFromText keeps the user's text, such as "3/8", for the caption and ruler;
        ''' m_ScaleFrom holds its numeric value, 0.375, which UpdateViewSystem turns into pixels
        ''' through GetScaleToPixel_H.
        ''' </summary>
        Protected m_ScaleFromText As String = "1"
        Protected m_ScaleFrom As Single = 1
        ''' <summary>
        ''' -1 means no match; DrawScalingRuler stores the standard scale closest to the width being
        ''' dragged, and the next fromSize update with the scale shown adopts it once and resets it
        ''' to -1.
        ''' </summary>
        Protected m_ClosestScaleMatch As Single = -1
        Protected m_CalcPointFontSize As Single = 8.5
        Protected m_LumLabelFontSize As Single = 9.5
        Protected m_AxisFontSize As Single = 9.5
        ''' <summary>
        ''' Width after the previous update; 0 means no update has completed yet, in which case
        ''' UpdateViewSystem treats a fromScaleValue request as fromZoom. DrawScalingRuler measures
        ''' candidate scales against it while the current width changes under the mouse.
        ''' </summary>
        Protected m_LastWidth As Single = 0
        ''' <summary>
        ''' Size in device pixels of the rendered drawing, the item size times m_CanvasZoom;
        ''' RenderCanvas sizes its bitmap from these values.
        ''' </summary>
        Protected zoomWidth As Long
        Protected zoomHeight As Long
        Protected m_IsLabelAttached As Boolean = True
        ''' <summary>
        ''' Records, at the start of a CAD export, whether bitmap mode was active.
        ''' </summary>
        Protected shouldRender As Boolean = False
        ''' <summary>
        ''' True between SetSurfaceToCADRender and SetSurfaceToScreen; it stops UpdateFontSizes from
        ''' enlarging text and stops Draw from docking the title label.
        ''' </summary>
        Protected isRendering As Boolean = False
        ''' <summary>
        ''' Count of finished updates; zoom updates rebuild font sizes only while this is 0, 1 or 2,
        ''' and other modes rebuild them every time.
        ''' </summary>
        Protected fullRenderCount As Integer = 0
        Protected m_CropData As New Common.cropData
        ''' <summary>
        ''' Public field behind RenderMode; assigning it directly switches the mode without the crop
        ''' check and without an update, which export, Print and cropping use to switch modes
        ''' temporarily.
        ''' </summary>
        Public RenderModeNoAction As RenderModes = RenderModes.DrawToScreen
        Protected m_ScaleText As String = ""
        ''' <summary>
        ''' DrawToScreen draws vectors through DrawData on every paint; RenderToBitmap renders once
        ''' per update into m_Image, which Draw then stretches.
        ''' </summary>
        Public Enum RenderModes
            DrawToScreen
            RenderToBitmap
        End Enum

        ''' <summary>
        ''' Mode of the latest update; Draw treats fromSize as a reason for a threaded or
        ''' placeholder draw and then sets it to fromZoom so the following paint draws normally.
        ''' </summary>
        Protected lastUpdateType As ScaleModes

        Protected m_View As IllustrationViews
        Protected mTestCases As m_FileEnums = m_FileEnums.B

        Protected m_TitleDock As TitleDocks = TitleDocks.BottomCenter

        ''' <summary>
        ''' One entry of a flat layer array in which each top-level layer (ParentID 0) is followed
        ''' by its children, whose ParentID names that layer and whose ParentVisible copies its
        ''' visibility; ToXMLNode and the tree-view code rely on that order.
        ''' </summary>
        Public Structure Layer
            Dim ID As Integer
            Dim Name As String
            Dim Visible As Boolean
            Dim ChildLayers() As Layer
            Dim ParentID As Integer
            Dim ParentVisible As Boolean
            Dim Expanded As Boolean
        End Structure

        Protected m_Zoom As Single
        Public Enum TitleDocks
            BottomCenter
            BottomLeft
            BottomRight
            TopCenter
            TopLeft
            TopRight
            None
        End Enum
        Public Enum IllustrationViews
            Plan
            North
            South
            East
            West
            NE
            NW
            SE
            SW
            Custom
            Illustration_HiddenHidden
            ' Names the Print Editor uses for the views above.
            NorthWest = NW
            NorthEast = NE
            SouthEast = SE
            SouthWest = SW
            Template = Custom
        End Enum

        ''' <summary>
        ''' fromSize derives the scale from the item's width, fromScaleValue derives the width from
        ''' the chosen scale, and fromZoom keeps the size and scale and only re-renders for the
        ''' current canvas zoom.
        ''' </summary>
        Public Enum ScaleModes
            fromSize
            fromScaleValue
            fromZoom
            ' Names the Print Editor uses: fit to the item's size, or keep the chosen scale.
            Normal = fromSize
            FitToView = fromSize
            FrontBack = fromScaleValue
        End Enum

        Protected m_ScaleInches As String = "1"
        Protected m_ScaleFeet As String = "1"
        Protected m_ScaleFont As Font

        Protected m_ImageInputFile As String


        ''' <summary>
        ''' Backs IsResizing; DrawScalingRuler and Draw set it during mouse resizes and
        ''' UpdateViewSystem clears it.
        ''' </summary>
        Protected m_IsResized As Boolean = False
        Protected m_Resizing As Boolean = False
        ''' <summary>
        ''' Resize flags read by Draw: m_Bounce turns on while the surface reports a mouse resize,
        ''' and when m_Resizing is true on entry the whole paint is spent recomputing the view from
        ''' the new size.
        ''' </summary>
        Protected m_Bounce As Boolean
        ''' <summary>
        ''' While true, UpdateViewSystem returns immediately and the Show setters only store their
        ''' value; FromXMLNode holds it for the whole load, and Draw clears it after a vector draw.
        ''' </summary>
        Protected m_Updating As Boolean = False
        Protected m_IsWaiting As Boolean = False
        ''' <summary>
        ''' False until the first update finishes; until then Draw shows a refresh icon in place of
        ''' the illustration and keeps error text hidden.
        ''' </summary>
        Protected m_HasUpdated As Boolean = False
        ''' <summary>
        ''' Gates vector drawing in Draw; UpdateViewSystem clears it when the result is too small to
        ''' show.
        ''' </summary>
        Protected m_HadValidIllustration As Boolean = False

        ''' <summary>
        ''' Cleared by the first update and when child objects are loaded from XML.
        ''' </summary>
        Protected m_ShouldMoveNewLabel As Boolean = True
        ''' <summary>
        ''' Copy of the ShowScale flag read by FromXMLNode.
        ''' </summary>
        Public LoadedFromScale As Boolean = False
        ''' <summary>
        ''' Surface zoom captured by zoom updates; it is forced to 1 in DrawToScreen mode, so
        ''' zoomWidth equals the logical width there.
        ''' </summary>
        Public m_CanvasZoom As Single = 1

        ''' <summary>
        ''' Markers for crops taken from this illustration, stored in viewport-independent units
        ''' together with the view angles at the moment of the crop.
        ''' </summary>
        Public CutSectionList As New List(Of CutSectionChild)

        ''' <summary>
        ''' A 1x1 bitmap whose Graphics serves only MeasureString, so label sizes can be measured
        ''' outside a paint.
        ''' </summary>
        Private _labelBMP As New Bitmap(1, 1, PixelFormat.Format32bppArgb)
        Private _labelGraphics As Graphics = Graphics.FromImage(_labelBMP)

        ''' <summary>
        ''' Sets the defaults shared by both constructors and adds the title label as the first
        ''' child; every method that reads ObjectCollection(0) expects the label there. The
        ''' uncropped SetCropData call also marks the item initialized and valid, and it takes
        ''' InitialWidth from Width before the 800 default below is applied.
        ''' </summary>
        Private Sub InitNew()
            SetCropData(False, New Rectangle)
            Id = CreateNewId()
            Height = 800
            Width = 800
            SetPosition(New Point(10, 10))
            m_BorderStyle = Enums.BorderStyles.None
            m_ScaleFont = New Font("Verdana", 10, FontStyle.Regular, GraphicsUnit.Point)
            m_TitleDock = TitleDocks.BottomCenter

            Dim g As New IllustratationGraphicLabel
            g.Text = ""


            g.ContainerObject = Me
            g.DesignSurface = DesignSurface

            g.BorderColor = Color.White
            g.X = 0
            g.Y = 0

            Me.ObjectCollection.Add(g)

        End Sub


        Public Sub New()
            MyBase.new()
            InitNew()
        End Sub

        Public Sub New(MyView As IllustrationViews)
            ' Visual Basic calls the parameterless base constructor implicitly here. The view is
            ' only stored and given a title and icon; its angles, zone visibility and drawing are
            ' built later by SetNamedView, for example through the View property or SetViewData.
            InitNew()
            m_View = MyView
            SetTextandIcon(m_View)
        End Sub

        Public Overrides ReadOnly Property Name() As String Implements IGraphicObject.Name
            Get
                Return "Drawing"
            End Get
        End Property

        Public Overrides ReadOnly Property IconImage() As Image Implements IGraphicObject.IconImage
            Get
                Return m_IconImage
            End Get
        End Property

        Public Overrides ReadOnly Property HasEditor() As Boolean Implements IGraphicObject.HasEditor
            Get
                Return True
            End Get
        End Property

        <System.ComponentModel.Category("Appearance"),
        System.ComponentModel.Browsable(False),
        System.ComponentModel.ReadOnly(False),
        System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName(""),
       System.ComponentModel.Description("")>
        Public Property IsUpdating() As Boolean
            Get
                ' Setting this to True silences UpdateViewSystem until it is set back to False.
                Return m_Updating
            End Get
            Set(ByVal Value As Boolean)
                m_Updating = Value


            End Set
        End Property

        <System.ComponentModel.Category("Appearance"),
           System.ComponentModel.Browsable(False),
           System.ComponentModel.ReadOnly(False),
           System.ComponentModel.Bindable(False),
          System.ComponentModel.DefaultValue("True"),
          System.ComponentModel.DesignOnly(False),
          System.ComponentModel.DisplayName("Border Style"),
          System.ComponentModel.Description("Object border style.")>
        Public Overrides Property BorderStyle() As Enums.BorderStyles
            Get
                Return m_BorderStyle
            End Get
            Set(ByVal Value As Enums.BorderStyles)
                m_BorderStyle = Value
            End Set
        End Property

        <System.ComponentModel.Category("Appearance"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
        System.ComponentModel.DefaultValue("True"),
        System.ComponentModel.DesignOnly(False),
        System.ComponentModel.DisplayName("Border Color"),
        System.ComponentModel.Description("Object border line color")>
        Public Overrides Property BorderColor() As Color
            Get
                Return m_BorderColor
            End Get
            Set(ByVal Value As Color)
                m_BorderColor = Value
            End Set
        End Property

        <System.ComponentModel.Category("Appearance"),
           System.ComponentModel.Browsable(False),
           System.ComponentModel.ReadOnly(False),
           System.ComponentModel.Bindable(False),
          System.ComponentModel.DefaultValue("True"),
          System.ComponentModel.DesignOnly(False),
          System.ComponentModel.DisplayName("Fill Style"),
          System.ComponentModel.Description("Object back style.")>
        Public Overrides Property FillStyle() As Enums.FillStyles
            Get
                Return m_FillStyle
            End Get
            Set(ByVal Value As Enums.FillStyles)
                m_FillStyle = Value
            End Set
        End Property

        <System.ComponentModel.Category("Appearance"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
        System.ComponentModel.DefaultValue("True"),
        System.ComponentModel.DesignOnly(False),
        System.ComponentModel.DisplayName("Fill Color"),
        System.ComponentModel.Description("Page item fill color. Only if the fillstyle is Fill")>
        Public Overrides Property FillColor() As Color
            Get
                Return m_FillColor
            End Get
            Set(ByVal Value As Color)
                m_FillColor = Value
            End Set
        End Property

        <System.ComponentModel.Category("Appearance"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
        System.ComponentModel.DefaultValue("True"),
        System.ComponentModel.DesignOnly(False),
        System.ComponentModel.Description("Displays the object with as semi-transparent. 255 being non-transparent, 0 being almost invisble.")>
        Public Overrides Property Opacity() As Integer
            Get
                Return m_Opacity
            End Get
            Set(ByVal value As Integer)
                ' Clamps into 100..255, so 300 becomes 255 and 50 becomes 100; the item can never
                ' be made fully transparent.
                If value > 255 Then value = 255
                If value < 100 Then value = 100
                m_Opacity = value
            End Set
        End Property

        <System.ComponentModel.Category("Position"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.Description("")>
        Public Overrides Property Height() As Double
            Get
                ' A cropped item reports the crop rectangle's height scaled by the width change
                ' since the crop; with m_Width 400, InitialWidth 800 and a rect height of 300 the
                ' factor is 0.5 and the height is 150.
                If CropData.isCropped Then
                    Dim Factor As Single = m_Width / CropData.InitialWidth
                    Return CropData.rect.Height * Factor
                Else
                    Return m_Height
                End If
            End Get
            Set(ByVal Value As Double)
                ' Heights below 50 become 50.
                If Value < 50 Then Value = 50
                m_Height = Value
            End Set
        End Property

        <System.ComponentModel.Category("Position"),
          System.ComponentModel.Browsable(False),
          System.ComponentModel.ReadOnly(False),
          System.ComponentModel.Bindable(False),
          System.ComponentModel.DefaultValue("True"),
          System.ComponentModel.DesignOnly(False),
          System.ComponentModel.Description("")>
        Public Overrides Property Width() As Double
            Get
                ' A cropped item reports the crop rectangle's width scaled by m_Width /
                ' InitialWidth, so its visible width follows the uncropped width stored in
                ' m_Width.
                If CropData.isCropped Then
                    Dim Factor As Single = m_Width / CropData.InitialWidth
                    Return CropData.rect.Width * Factor
                Else
                    Return m_Width
                End If
            End Get
            Set(ByVal Value As Double)
                If Value < 50 Then Value = 50
                Try
                    If Not IsNothing(CropData) AndAlso CropData.isCropped Then
                        ' Inverse of the getter: the requested visible width is turned back into
                        ' an uncropped width. With InitialWidth 800 and a rect width of 100,
                        ' asking for 200 gives a factor of 2 and m_Width 1600, and the getter then
                        ' returns 100 * 1600 / 800 = 200.
                        Dim Factor As Single = value / CropData.rect.Width
                        m_Width = CropData.InitialWidth * Factor
                    Else
                        m_Width = Value
                    End If

                Catch ex As Exception

                End Try
            End Set
        End Property

        Public Overrides ReadOnly Property UseSystemScale() As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Resize path for the surface grips: the width is clamped to m_minSize, snapped to the
        ''' surface grid unless snapping is ignored, converted to an uncropped width when cropped,
        ''' and the height follows from the aspect ratio. The requested height only passes its
        ''' minimum clamp and is replaced when the ratio is locked.
        ''' </summary>
        Public Overrides Sub SetSize(ByVal Value As Size)
            If (Value.Width < m_minSize) Then Value.Width = m_minSize
            If (Value.Height < m_minSize) Then Value.Height = m_minSize
            If m_IgnoreSnap = False And Not IsNothing(DesignSurface) Then
                m_Width = DesignSurface.Surface.FindSnap(Value.Width)
            Else
                m_Width = Value.Width
            End If

            ' Same conversion as the Width setter, so a visible width of 200 on a crop with rect
            ' width 100 and InitialWidth 800 stores 1600.
            If CropData.isCropped Then
                Dim Factor As Single = m_Width / CropData.rect.Width
                m_Width = CropData.InitialWidth * Factor
            End If
            If m_LockAspectRatio = True Then
                m_Height = m_Width / m_Ratio
            End If
        End Sub
        Public Overrides Function GetBounds() As Rectangle
            ' Uses the crop-aware Width and Height, so the bounds of a cropped item cover only the
            ' visible crop.
            Return New Rectangle(CInt(X), CInt(Y), CInt(Width), CInt(Height))
        End Function
        <System.ComponentModel.Category("Position"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Size Height"),
         System.ComponentModel.Description("Object height scaled accordingly.")>
        Public Overrides Property SizeHeight() As Single
            Get
                ' Reports the height in surface units through the surface's pixel conversion; the
                ' setter converts back and goes through the Height setter with its minimum of 50.
                Return DesignSurface.Surface.GetScaleFromPixel_V(Height)
            End Get
            Set(ByVal Value As Single)
                Height = DesignSurface.Surface.GetScaleToPixel_V(Value)
            End Set
        End Property

        <System.ComponentModel.Category("Position"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Size Width"),
         System.ComponentModel.Description("Object width scaled accordingly.")>
        Public Overrides Property SizeWidth() As Single
            Get
                Return DesignSurface.Surface.GetScaleFromPixel_H(Width)
            End Get
            Set(ByVal Value As Single)
                Width = DesignSurface.Surface.GetScaleToPixel_H(Value)
            End Set
        End Property

        Public Overrides Property IsSelected() As Boolean
            Get
                Return MyBase.IsSelected
            End Get
            Set(ByVal Value As Boolean)
                ' Each assignment, selecting or deselecting, marks the item as editing and builds
                ' a new editor bound to the current surface.
                MyBase.IsSelected = Value
                MyBase.IsEditing = True
                Editor = New IllustrationGraphicEditor(Me, DesignSurface)
            End Set
        End Property
        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(True),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.Description("")>
        Public Property IsResizing() As Boolean
            Get
                IsResizing = m_IsResized
            End Get
            Set(ByVal Value As Boolean)
                m_IsResized = Value
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.Description("Specify the illustration view")>
        Public Property View() As IllustrationViews
            Get

                Return m_View
            End Get
            Set(ByVal Value As IllustrationViews)
                ' Setting the view rebuilds the angles, title, zone visibility and drawing through
                ' SetNamedView.
                If Not IsNothing(Value) Then
                    m_View = Value
                    SetNamedView(m_View)
                End If

            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(True),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue(GetType(Image), "None"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.Description("")>
        Public Overridable ReadOnly Property Image() As Image
            Get
                Image = m_Image
            End Get
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(True),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue(GetType(Image), "None"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.Description("")>
        Public Overridable Property Image_ThumbNail() As Image
            Get
                Image_ThumbNail = m_Image2
            End Get
            Set(ByVal Value As Image)
                m_Image2 = Value
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(False),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Render Mode"),
         System.ComponentModel.Description("Specify the screen render mode")>
        Public Property RenderMode() As RenderModes
            Get
                Return RenderModeNoAction
            End Get
            Set(ByVal Value As RenderModes)
                ' A cropped item stays in DrawToScreen mode; the update that follows re-renders at
                ' the current width, building the bitmap when bitmap mode is chosen.
                If CropData.isCropped Then
                    Value = RenderModes.DrawToScreen
                End If
                RenderModeNoAction = Value
                UpdateViewSystem(False, ScaleModes.fromSize)
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Title Location"),
         System.ComponentModel.Description("Title Location")>
        Public Property TitleLocation() As TitleDocks
            Get
                Return m_TitleDock
            End Get
            Set(ByVal Value As TitleDocks)
                ' Only stored; Draw moves the title label to the chosen dock on the next paint,
                ' and None leaves it where it is.
                m_TitleDock = Value

            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(True),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Scale To"),
         System.ComponentModel.Description("Specify the scale to value")>
        Public Property ScaleTo() As Single
            Get
                ' Metric surfaces show the stored imperial value times 25.4, rounded to a whole
                ' number; a stored 20 shows as 508.
                If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                    Return Math.Round(m_ScaleToNoZoom * 25.4, 0)
                Else
                    Return m_ScaleToNoZoom
                End If
            End Get
            Set(ByVal Value As Single)
                If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                    ' The inverse of the getter, so entering 508 on a metric surface stores 20.
                    ' Both the working and no-zoom values take the new scale, and the update
                    ' derives the width from it.
                    Value = Value / 25.4 ' convert from mm to inches.
                End If
                m_ScaleTo = Value
                m_ScaleToNoZoom = Value
                UpdateViewSystem(False, ScaleModes.fromScaleValue)
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(True),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Scale From"),
         System.ComponentModel.Description("Specify the scale from value")>
        Public Property ScaleFrom() As String
            Get
                Return m_ScaleFromText
            End Get
            Set(ByVal Value As String)
                Dim s_Error As String = ""
                Dim n_Numerator, n_Denominator, n_ScaleFTVal As Single
                ' Accepts a decimal above 0.01, rounded to two places, or a fraction: "1.234"
                ' gives 1.23 and keeps its text, "3/8" gives 0.375, and "0.005" or "abc" are
                ' rejected.
                If IsNumeric(Value) Then
                    If CDbl(Value) > 0.01 Then
                        n_ScaleFTVal = Math.Round(CSng(Value), 2)
                    Else
                        s_Error = "Value must be greater than .01""."
                    End If

                ElseIf Value.Contains("/") Then
                    Try
                        Dim vals() As String = Value.Split("/")
                        ' Only the first two parts are read; a part CInt cannot convert, or a
                        ' missing denominator, throws and is reported as an incomplete fraction.
                        ' The text is then rebuilt from the parsed integers.
                        n_Numerator = CInt(vals(0))
                        n_Denominator = CInt(vals(1))
                        n_ScaleFTVal = n_Numerator / n_Denominator
                        Value = String.Format("{0}/{1}", n_Numerator, n_Denominator)
                    Catch ex As Exception
                        s_Error = "Value as a fraction is incomplete."
                    End Try
                Else
                    s_Error = "Value must numeric or a fraction."
                End If

                ' On success the value and its text are stored and the width is recomputed from
                ' the scale; on failure a message box is shown and the previous values stay.
                If s_Error = "" Then
                    m_ScaleFrom = n_ScaleFTVal
                    m_ScaleFromText = Value
                    UpdateViewSystem(True, ScaleModes.fromScaleValue)

                Else
                    MsgBox("Error setting 'Scale From'. " & s_Error)
                End If

            End Set
        End Property


        <System.ComponentModel.Category("Font Size"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Axis Labels"),
         System.ComponentModel.Description("Specify the size of all axis line labels")>
        Public Property AxisLabelFontSize() As String
            Get
                Return m_AxisFontSize
            End Get
            Set(ByVal Value As String)
                ' Sizes below 2 become 2 and a non-numeric string makes CDbl throw.
                ' UpdateFontSizes notices the change by comparing with the sizes it applied last.
                If CDbl(Value) < 2 Then Value = 2
                m_AxisFontSize = CSng(Value)
                UpdateFontSizes(DrawData)
            End Set
        End Property
        <System.ComponentModel.Category("Font Size"),
       System.ComponentModel.Browsable(True),
       System.ComponentModel.ReadOnly(False),
       System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName("Calculation Points"),
       System.ComponentModel.Description("Specify the size of all calc points")>
        Public Property CalcPointFontSize() As String
            Get
                Return m_CalcPointFontSize
            End Get
            Set(ByVal Value As String)
                If CDbl(Value) < 2 Then Value = 2
                m_CalcPointFontSize = CSng(Value)
                UpdateFontSizes(DrawData)
            End Set
        End Property


        <System.ComponentModel.Category("Font Size"),
              System.ComponentModel.Browsable(True),
              System.ComponentModel.ReadOnly(False),
              System.ComponentModel.Bindable(False),
              System.ComponentModel.DefaultValue("True"),
              System.ComponentModel.DesignOnly(False),
              System.ComponentModel.DisplayName("Luminiare Labels"),
              System.ComponentModel.Description("Specify the size of all luminaire labels")>
        Public Property LuminaireLabelFontSize() As String
            Get
                Return m_LumLabelFontSize
            End Get
            Set(ByVal Value As String)
                If CDbl(Value) < 2 Then Value = 2
                m_LumLabelFontSize = CSng(Value)
                UpdateFontSizes(DrawData)
                ' Luminaire labels also get a zoom update, because that update re-places them with
                ' UpdateLuminaireLocations, which measures the label size.
                UpdateViewSystem(True, ScaleModes.fromZoom)
            End Set
        End Property
        <System.ComponentModel.Category(""),
       System.ComponentModel.Browsable(False),
       System.ComponentModel.ReadOnly(False),
       System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName(""),
       System.ComponentModel.Description("")>
        Public Overridable Property CropData() As Common.cropData
            Get
                CropData = m_CropData
            End Get
            Set(ByVal Value As Common.cropData)
                ' Mirrors the crop into DrawData so its drawing code receives the same crop
                ' settings.
                m_CropData = Value
                DrawData.CropData = Value
            End Set
        End Property
        ''' <summary>
        ''' Replaces the crop wholesale; InitialWidth records the current crop-aware Width as the
        ''' reference that rect is measured against, and the Width and Height getters later scale
        ''' rect by m_Width / InitialWidth. It also marks the item initialized and valid, which is
        ''' why InitNew calls it.
        ''' </summary>
        Public Sub SetCropData(IsCropped As Boolean, Rect As Rectangle)
            Dim crpData As New Common.cropData

            crpData.isCropped = IsCropped
            crpData.rect = Rect
            crpData.InitialWidth = Me.Width
            crpData.ScaleFactor = 1
            Me.CropData = crpData
            isInitialized = True
            Me.m_HadValidIllustration = True
        End Sub
        ''' <summary>
        ''' Rebases an existing crop on a new width: with InitialWidth 800 and a new width of 400
        ''' the factor is 0.5, so a 200-pixel-wide crop rect becomes 100 wide and InitialWidth
        ''' becomes 400. Uncropped items are left alone.
        ''' </summary>
        Public Sub SetCropData(newWidth As Single, oldWidth As Single)
            If CropData.isCropped Then
                Dim factor As Single = newWidth / CropData.InitialWidth
                Dim rect As Rectangle = Me.DesignSurface.MultiplyRectangle(CropData.rect, factor)
                CropData.rect = rect

                CropData.ScaleFactor = factor
                CropData.InitialWidth = newWidth
            End If
        End Sub
        Public Overrides ReadOnly Property Scale() As Long
            Get
                ' A NaN or infinite internal scale is reset to 1 before being returned as a Long.
                If Single.IsInfinity(internalScale) Or Single.IsNaN(internalScale) Then
                    internalScale = 1
                End If
                Return internalScale
            End Get
        End Property


        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Use Scale"),
         System.ComponentModel.Description("Allow the scale text to be visible")>
        Public Property ShowScale() As Boolean
            Get
                Return m_ShowScale
            End Get
            Set(ByVal Value As Boolean)
                ' Only the label's scale text changes, so no re-render is needed; the text is the
                ' caption built by the last update.
                m_ShowScale = Value
                Dim g As IllustratationGraphicLabel = Me.ObjectCollection(0)


                If Not g Is Nothing Then
                    If Value Then
                        g.ScaleText = m_ScaleText
                    Else
                        g.ScaleText = ""
                    End If


                End If
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Show Luminaire Labels"),
         System.ComponentModel.Description("Show Luminaire Labels")>
        Public Property ShowLuminaireLabels() As Boolean
            Get
                Return m_ShowLuminaireLabels
            End Get
            Set(ByVal Value As Boolean)
                m_ShowLuminaireLabels = Value
                ' While m_Updating is set the flag is only stored; otherwise label visibility is
                ' reapplied and a zoom update re-places and redraws them.
                If m_Updating = False Then
                    UpdateLuminaireLabels(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property
        <System.ComponentModel.Category("Content"),
            System.ComponentModel.Browsable(True),
            System.ComponentModel.ReadOnly(False),
            System.ComponentModel.Bindable(False),
            System.ComponentModel.DefaultValue("True"),
            System.ComponentModel.DesignOnly(False),
            System.ComponentModel.DisplayName("Show Luminaire Templates"),
            System.ComponentModel.Description("Show Luminaire Templates")>
        Public Property ShowLuminaireTemplates() As Boolean
            Get
                Return m_ShowTemplates
            End Get
            Set(ByVal Value As Boolean)
                m_ShowTemplates = Value
                If m_Updating = False Then
                    ' Templates, contours, masks, statistic outlines and calc-zone outlines are
                    ' all read inside UpdateDrawDataFromLayers, so each of those setters reruns
                    ' the full visibility pass before re-rendering.
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property


        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Show Filled Symbols"),
         System.ComponentModel.Description("Show Filled Luminaire Symbols")>
        Public Property ShowFilledSymbols() As Boolean
            Get
                Return m_ShowFilledSymbols
            End Get
            Set(ByVal Value As Boolean)
                m_ShowFilledSymbols = Value
                If m_Updating = False Then
                    ' Switches the fill on every Symbol polygon to match the flag before
                    ' re-rendering.
                    UpdateFilledSymbols(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property
        <System.ComponentModel.Category("Content"),
       System.ComponentModel.Browsable(True),
       System.ComponentModel.ReadOnly(False),
       System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName("Show Cropped Selections"),
       System.ComponentModel.Description("Show cropped selections as rectangles")>
        Public Property ShowCropSelections() As Boolean
            Get
                Return m_ShowCropSelections
            End Get
            Set(ByVal Value As Boolean)
                ' Only stored; DrawCropSections reads it on every paint and print.
                m_ShowCropSelections = Value

            End Set
        End Property
        <System.ComponentModel.Category("Content"),
        System.ComponentModel.Browsable(True),
        System.ComponentModel.ReadOnly(False),
        System.ComponentModel.Bindable(False),
        System.ComponentModel.DefaultValue("True"),
        System.ComponentModel.DesignOnly(False),
        System.ComponentModel.DisplayName("Show Contours"),
        System.ComponentModel.Description("Show Contours")>
        Public Property ShowContours() As Boolean
            Get
                Return m_ShowContours
            End Get
            Set(ByVal Value As Boolean)
                m_ShowContours = Value
                If m_Updating = False Then
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property


        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Show Mask Outlines"),
         System.ComponentModel.Description("Display Mask Zone OutLines")>
        Public Property ShowMasks() As Boolean
            Get
                Return m_ShowMaskZoneOulines
            End Get
            Set(ByVal Value As Boolean)
                m_ShowMaskZoneOulines = Value

                If m_Updating = False Then
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Show Statistic Outlines"),
         System.ComponentModel.Description("Show Statistic Outlines")>
        Public Property ShowStatOutlines() As Boolean
            Get
                Return m_ShowStatisticalOutlines
            End Get
            Set(ByVal Value As Boolean)
                m_ShowStatisticalOutlines = Value
                If m_Updating = False Then
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If
            End Set
        End Property
        <System.ComponentModel.Category("Content"),
             System.ComponentModel.Browsable(True),
             System.ComponentModel.ReadOnly(False),
             System.ComponentModel.Bindable(False),
             System.ComponentModel.DefaultValue("True"),
             System.ComponentModel.DesignOnly(False),
             System.ComponentModel.DisplayName("Show Calc Zone Outlines"),
             System.ComponentModel.Description("Show Calc Zone Outlines")>
        Public Property ShowCalcZoneOutlines() As Boolean
            Get
                Return m_ShowCalcZoneOutLines
            End Get
            Set(ByVal Value As Boolean)
                m_ShowCalcZoneOutLines = Value
                If m_Updating = False Then
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If

            End Set
        End Property
        <System.ComponentModel.Category("Content"),
             System.ComponentModel.Browsable(False),
             System.ComponentModel.ReadOnly(False),
             System.ComponentModel.Bindable(False),
             System.ComponentModel.DefaultValue("True"),
             System.ComponentModel.DesignOnly(False),
             System.ComponentModel.DisplayName("Show Labels at Aim Point"),
             System.ComponentModel.Description("Show Labels at Aim Point")>
        Public Property ShowLumLabelsAtAimPoint() As Boolean
            Get
                Return m_ShowLumLabelsAtAimPoint
            End Get
            Set(ByVal Value As Boolean)
                m_ShowLumLabelsAtAimPoint = Value
                If m_Updating = False Then
                    ' The flag itself is read during the update, when UpdateLuminaireLocations
                    ' decides whether labels sit at their aim-line end points.
                    UpdateDrawDataFromLayers(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If

            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Show Photometric Webs"),
         System.ComponentModel.Description("Show Photometric Webs")>
        Public Property ShowPhotometricWebs() As Boolean
            Get
                Return m_ShowPhotometricWeb
            End Get
            Set(ByVal Value As Boolean)
                m_ShowPhotometricWeb = Value
                If m_Updating = False Then
                    ' Reapplies photometric web visibility, which combines layer visibility with
                    ' this flag.
                    UpdateLuminairePhotomWeb(DrawData)
                    UpdateViewSystem(True, ScaleModes.fromZoom)
                End If

            End Set
        End Property


        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Angle Horizontal"),
         System.ComponentModel.Description("Set vertical viewing angle")>
        Public Property AngleHorizontal() As Integer
            Get
                Return Me.DrawData.ViewSystem3D.HorizontalAngle
            End Get
            Set(ByVal Value As Integer)
                ' The angle must be written before the view turns Custom: the View setter runs
                ' SetNamedView, whose Custom case keeps DrawData's angles and builds the title
                ' from them.
                DrawData.ViewSystem3D.HorizontalAngle = Value
                View = IllustrationViews.Custom
                SetNamedView(m_View)
            End Set
        End Property

        <System.ComponentModel.Category("Content"),
         System.ComponentModel.Browsable(True),
         System.ComponentModel.ReadOnly(False),
         System.ComponentModel.Bindable(False),
         System.ComponentModel.DefaultValue("True"),
         System.ComponentModel.DesignOnly(False),
         System.ComponentModel.DisplayName("Angle Vertical"),
         System.ComponentModel.Description("Set vertical viewing angle")>
        Public Property AngleVertical() As Integer
            Get
                Return DrawData.ViewSystem3D.VerticalAngle
            End Get
            Set(ByVal Value As Integer)
                DrawData.ViewSystem3D.VerticalAngle = Value
                Me.View = IllustrationViews.Custom
                SetNamedView(m_View)
            End Set
        End Property

        Public Overrides Sub ChildItemMoved(ByVal obj As GraphicObject)
            ' Once the user moves a child such as the title label, docking turns off so Draw stops
            ' repositioning it.
            TitleLocation = TitleDocks.None
        End Sub
        Public Overrides Sub CreateGripperSet()
            ' Offers move, one south-east size grip and an editor grip; sizing therefore always
            ' goes through SetSize.
            GripperItems.Clear()
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Move))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Size_SE))
            GripperItems.Add(New GripperItem(Me, Enums.GripTypes.Editor))
        End Sub
        Public Overrides Function HitTest(ByVal pt As Point) As GraphicObject

            ' Child objects win the hit test, so a click on the title label selects the label
            ' instead of the illustration.
            If Not IsNothing(ObjectCollection) Then
                Dim obj As GraphicObject = ObjectCollection.FindObjectAtPoint(pt)
                If Not IsNothing(obj) Then
                    Return obj
                End If
            End If
            Using myPath As New System.Drawing.Drawing2D.GraphicsPath, myMatrix As New System.Drawing.Drawing2D.Matrix
                myPath.AddRectangle(GetBounds)
                myPath.Transform(myMatrix)

                Try
                    ' Tests the point against the crop-aware bounds; a failure in the test is
                    ' treated as a miss.
                    If myPath.IsVisible(pt) = True Then
                        Return Me
                    End If
                Catch ex As Exception

                End Try
            End Using
            Return Nothing
        End Function

        Public Overrides Function ShowEditor() As System.Windows.Forms.DialogResult Implements IGraphicObject.ShowEditor
            IsEditing = True

            ' Reuses an existing editor, shows it without waiting, and reports OK at once.
            If Editor Is Nothing Then Editor = New IllustrationGraphicEditor(Me, DesignSurface)
            Editor.Show()
            Return System.Windows.Forms.DialogResult.OK
        End Function
        Public Function GetLogicalWidth() As Integer
            ' Item width in device pixels at the current surface zoom; 400 at zoom 1.5 gives 600.
            Return CInt(m_Width * DesignSurface.Zoom)
        End Function

        Public Function GetScaleForExport() As Single
            ' Ratio of the item width to the geometry drawn at the default internal scale; width
            ' 500, extent 100 and default 20 give 0.25.
            Return m_Width / (m_MaxExtents * defInternalScale)
        End Function
        ''' <summary>
        ''' Recomputes scale, size, caption, crop clipping and, in bitmap mode, the cached image.
        ''' fromSize derives the scale from the width, fromScaleValue derives the width from the
        ''' scale, and fromZoom keeps both and re-renders for the canvas zoom. ShowProgress and
        ''' AutoSetRenderMode let callers ask for quiet updates.
        ''' </summary>
        Public Sub UpdateViewSystem(Optional ShowProgress As Boolean = True, Optional ScaleMode As ScaleModes = ScaleModes.fromSize, Optional AutoSetRenderMode As Boolean = True)

            ' Returns early while loading or updating, without a surface, with an infinite width,
            ' or for zoom requests before the crop data has initialized the item.
            If m_Updating Then Return
            If IsNothing(DesignSurface) Then Exit Sub
            If Single.IsInfinity(m_Width) Then Return
            If Not isInitialized And ScaleMode = ScaleModes.fromZoom Then Exit Sub
            Dim startProgress As Long = timeGetTime()

            Try
                ' On the first update there is no previous width to keep, so a scale-value request
                ' is handled as a zoom update.
                If Me.m_LastWidth = 0 Then
                    If ScaleMode = ScaleModes.fromScaleValue Then ScaleMode = ScaleModes.fromZoom
                End If
                If ScaleMode = ScaleModes.fromZoom Then m_CanvasZoom = DesignSurface.Zoom

                Dim LastWidth As Single = m_LastWidth
                IsResizing = False
                lastUpdateType = ScaleMode
                updateCount += 1
                ' Vector drawing needs no zoom multiplier, so in DrawToScreen mode the zoom sizes
                ' equal the logical sizes.
                If RenderModeNoAction = RenderModes.DrawToScreen Then m_CanvasZoom = 1
                zoomWidth = CLng(m_Width * m_CanvasZoom)
                zoomHeight = CLng(m_Height * m_CanvasZoom)

                Dim vs As ViewSystem = DrawData.ViewSystem3D

                DrawData.ViewSystem3D = vs

                ' Labels are placed before the geometry bounds are measured, so their new
                ' positions count toward the extent.
                UpdateLuminaireLocations(DrawData, Me)

                Dim r As DrawData.hpRectangle = DrawData.CalculateGeometryBounds()
                ' Only an empty box in both directions ends the update; a flat drawing with zero
                ' height still continues. Exit Sub inside this Try leaves the whole method, so the
                ' bookkeeping after End Try is skipped on this and the other early exits.
                If r.Width <= 0 AndAlso r.Height <= 0 Then
                    Exit Sub
                End If

                Dim MaximgDimension As Single = CSng(zoomWidth)
                Dim PaddingFactor As Single = 0.96
                Dim ScaleFactor As Single = 0.96

                Dim ScaleExtent As Single = 0.0!
                Try
                    ' PaddingFactor becomes the pixel length of one scale-from unit; if the
                    ' surface cannot convert it the update stops.
                    PaddingFactor = DesignSurface.Surface.GetScaleToPixel_H(m_ScaleFrom)
                Catch ex As Exception
                    Exit Sub
                End Try

                PaddingFactor = PaddingFactor * internalFactor
                Dim ImgExtent As Single
                If r.Width > r.Height Then
                    m_MaxExtents = r.Width
                Else
                    m_MaxExtents = r.Width
                End If
                ScaleExtent = r.Width
                ImgExtent = r.Height

                If m_MaxExtents <= 0 Then Return
                If m_MaxExtents = 0 Then
                    m_Image = Nothing
                    m_ErrorText = "Project geometry is not available."
                    m_ScaleText = "(Not to Scale)"
                    m_HadValidIllustration = False
                    Exit Sub
                End If

                ' Small geometry (extent up to 40) is drawn at an internal scale of 200, larger
                ' geometry at 20. Switching from 20 to 200 also moves the live internalScale; an
                ' extent of 30 after 20 was in use gives 200 for both.
                If m_MaxExtents > maxInternalScale Then
                    defInternalScale = 20
                Else
                    Dim wasInternalScale20 As Boolean = False
                    If defInternalScale = 20 Then wasInternalScale20 = True
                    defInternalScale = 200
                    If wasInternalScale20 Then internalScale = defInternalScale
                End If

                If ScaleMode = ScaleModes.fromSize Then
                    ' Scale from size: extent / (pixels / pixels-per-unit). For an extent of 100,
                    ' a zoom width of 400 and 96 pixels per unit, 400 / 96 = 4.17 units fit and
                    ' the scale is 24.
                    m_ScaleTo = CSng(m_MaxExtents / (zoomWidth / PaddingFactor))
                    If Me.m_HasScale And m_ShowScale And ScaleMode = ScaleModes.fromSize Then
                        m_ScaleTo = CSng(m_MaxExtents / (m_Width / PaddingFactor))
                        m_ScaleTo = Math.Round(m_ScaleTo, 0)
                        If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                            'Convert to MM
                            m_ScaleTo = CSng(m_ScaleTo * 1.54844)
                        End If
                        ' Snaps down to a standard scale: the loop keeps the last value not above
                        ' the computed one and stops at the first larger value, so it expects the
                        ' list in ascending order. With 8, 16, 20 and 32, a computed 24 snaps to
                        ' 20, and if even the first value is larger, index 0 is used.
                        Dim vals As String() = DesignSurface.Surface.GetArchScaleToValues
                        Dim index As Integer = 0
                        For i As Integer = 0 To vals.Length - 1
                            If CDbl(vals(i)) <= m_ScaleTo Then
                                index = i
                            Else
                                Exit For
                            End If
                        Next

                        m_ScaleTo = CDbl(vals(index)) / m_CanvasZoom

                        ' A match chosen on the resize ruler overrides the snapped value once and
                        ' is then cleared.
                        If m_ClosestScaleMatch > 0 Then
                            m_ScaleTo = m_ClosestScaleMatch / m_CanvasZoom
                            If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                                'Convert to MM
                                m_ScaleTo = CSng(m_ClosestScaleMatch / 25.4 / m_CanvasZoom)
                            End If
                            m_ClosestScaleMatch = -1
                        End If
                        m_ScaleToNoZoom = m_ScaleTo * m_CanvasZoom

                        If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                            'Convert to MM
                            m_ScaleTo = CSng(m_ScaleTo * 0.64581)

                        End If
                        ' The width is recomputed from the snapped scale, so the item shrinks or
                        ' grows to an exact standard scale: extent 100 at scale 20 with 96 pixels
                        ' per unit gives 480 pixels.
                        zoomWidth = CLng(ScaleExtent / m_ScaleTo * PaddingFactor)
                        If Me.m_HasScale And ScaleMode = ScaleModes.fromSize Then
                            m_Width = ScaleExtent / m_ScaleTo * PaddingFactor / m_CanvasZoom
                        End If
                    Else
                        zoomWidth = CLng(ScaleExtent / m_ScaleTo * PaddingFactor)
                        If Me.m_HasScale And ScaleMode = ScaleModes.fromSize Then
                            m_Width = ScaleExtent / m_ScaleTo * PaddingFactor / m_CanvasZoom
                        End If

                    End If
                    ' The crop rectangle is rebased on the new width so it still covers the same
                    ' part of the drawing.
                    SetCropData(m_Width, LastWidth)

                ElseIf ScaleMode = ScaleModes.fromZoom Then
                    ' A zoom update keeps the current scale and the item's width and only
                    ' recomputes the pixel size for the new zoom.
                    m_CanvasZoom = DesignSurface.Zoom
                    zoomWidth = CLng(m_MaxExtents / m_ScaleTo * PaddingFactor)
                Else
                    ' With no scale yet, the largest drawing that fits is chosen: the loop walks
                    ' from the second-largest standard value downward, so the drawing grows, and
                    ' at the first value where the drawing would overflow the surface (less 190
                    ' pixels across or 50 down) it steps back to the next larger value. If nothing
                    ' overflows, index 0 is used.
                    If m_ScaleTo = 0 Then
                        Dim vals As String() = Me.DesignSurface.Surface.GetArchScaleToValues

                        Dim index As Integer = 0
                        Dim ScaleValue As Single = 1
                        For i As Integer = vals.Length - 2 To 0 Step -1
                            ScaleValue = CSng(vals(i))
                            Dim width As Single = CSng(r.Width / ScaleValue * PaddingFactor)
                            Dim height As Single = CSng(r.Height / ScaleValue * PaddingFactor)
                            If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                                'Convert to MM
                                width = CSng(r.Width * 1000 / ScaleValue / 25.4 * PaddingFactor)
                                height = CSng(r.Height * 1000 / ScaleValue / 25.4 * PaddingFactor)
                            End If
                            If width > Me.DesignSurface.SurfaceBounds.Width - 190 Then
                                index = i + 1
                                Exit For
                            ElseIf height > DesignSurface.SurfaceBounds.Height - 50 Then
                                index = i + 1
                                Exit For
                            End If
                        Next
                        ScaleValue = CSng(vals(index))
                        If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                            'Convert to MM
                            ScaleValue = vals(index) / 25.4
                        End If
                        m_ScaleTo = ScaleValue / m_CanvasZoom
                        m_ScaleToNoZoom = ScaleValue
                        zoomWidth = CLng(m_MaxExtents / m_ScaleTo * PaddingFactor)
                        m_Width = zoomWidth / m_CanvasZoom
                    ElseIf Me.m_HasScale Then
                        m_ScaleTo = m_ScaleToNoZoom / m_CanvasZoom
                        If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                            'Convert to MM
                            m_ScaleTo = CSng(m_ScaleTo * 0.64581)
                        End If
                        zoomWidth = CLng(m_MaxExtents / m_ScaleTo * PaddingFactor)
                        m_Width = zoomWidth / m_CanvasZoom
                    End If
                    m_Width = zoomWidth / m_CanvasZoom
                End If

                ' A width of 5 or less, from a tiny or degenerate result, is replaced by 150.
                If m_Width <= 5 Then
                    m_Width = 150
                End If

                Dim imgWidth As Single = zoomWidth
                ' Height always follows the geometry at the current scale; zoom updates compute
                ' the pixel height but leave the stored height alone.
                zoomHeight = CLng((r.Height / m_ScaleTo) * PaddingFactor)
                If ScaleMode <> ScaleModes.fromZoom Then
                    m_Height = zoomHeight / m_CanvasZoom
                End If

                m_Ratio = CSng(m_Width / m_Height)
                m_Ratio = 2
                m_LockAspectRatio = True


                Dim imgHeight As Single = zoomHeight

                ' Builds the caption; with scale-from text "1" and scale 20 the imperial form
                ' reads Scale - 1" = 20ft, and the metric form shows the scale times 25.4, so 20
                ' reads Scale - 1 : 508. Values above 1 are rounded to whole numbers.
                If Me.m_HasScale Then
                    Dim Separator As String = Chr(34)
                    Dim ShownScale As Single = Me.m_ScaleToNoZoom
                    Dim UOM As String = "ft"
                    If ShownScale > 1 Then
                        ShownScale = Math.Round(ShownScale, 0)
                    End If
                    If Me.DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                        Separator = ""
                        UOM = ""
                        ShownScale = CSng(m_ScaleToNoZoom * 25.4)
                        m_ScaleText = String.Format("Scale - {0}" & Separator & " : {1}" & UOM, m_ScaleFromText, ShownScale)
                    Else
                        m_ScaleText = String.Format("Scale - {0}" & Separator & " = {1}" & UOM, m_ScaleFromText, ShownScale)
                    End If

                Else
                    m_ScaleText = ""
                End If

                Dim x_factor As Single = CSng(imgWidth / r.Width)
                Dim y_Factor As Single = CSng(imgHeight / r.Height)
                Dim aFactor As Single
                If x_factor <= y_Factor Then
                    aFactor = x_factor
                Else
                    aFactor = y_Factor
                End If

                m_actualScale = aFactor
                ' DrawData draws at internalScale, and its viewport is centred on the geometry at
                ' that scale before clipping is applied.
                DrawData.ViewSystem3D.ScaleFactor = internalScale

                DrawData.CenterViewport(CSng(r.Width * internalScale), CSng(r.Height * internalScale), 0)

                ' Maps item-pixel crop coordinates into the internal drawing: extent 100, width
                ' 500 and internal scale 20 give 4, so a crop rect of 50, 50, 100, 100 clips at
                ' 200, 200, 400, 400.
                Dim factr As Double = (m_MaxExtents / (m_Width) * internalScale)

                CropData.ScaleFactor = factr
                CropData.ClippingRegion = New Rectangle(CropData.rect.X * factr, CropData.rect.Y * factr, CropData.rect.Width * factr, CropData.rect.Height * factr)
                DrawData.CropData = CropData
                DrawData.UpdateViewSystem(CropData.ClippingRegion)


                ' A result narrower than 16 pixels or with an empty zoom size is marked invalid
                ' and given a 200 by 200 placeholder size, so Draw stops drawing vectors for it.
                If m_Width > 15 AndAlso zoomWidth > 1 AndAlso zoomHeight > 1 Then
                    m_HadValidIllustration = True
                Else
                    m_Width = 200
                    m_Height = 200
                    m_HadValidIllustration = False
                End If

                ' Zeroing last_CalcPointFontSize forces UpdateFontSizes past its change check;
                ' zoom updates after the third completed update skip this rebuild.
                If ScaleMode <> ScaleModes.fromZoom OrElse fullRenderCount <= 2 Then
                    last_CalcPointFontSize = 0
                    UpdateFontSizes(DrawData, False)
                End If


                RenderCanvas(DrawData)

                ' Refreshes the title label's scale text and attaches the surface to a label that
                ' has none yet, such as one created before the item was placed.
                Dim g As IllustratationGraphicLabel = Me.ObjectCollection(0)
                If Not g Is Nothing Then
                    If IsNothing(g.DesignSurface) Then g.DesignSurface = DesignSurface
                    If m_ShowScale Then
                        g.ScaleText = m_ScaleText
                    Else
                        g.ScaleText = ""
                    End If

                    g.BorderColor = Color.White


                    If m_ShouldMoveNewLabel Then
                        m_ShouldMoveNewLabel = False

                    End If

                End If


            Catch ex As Exception
                ' Any failure in the update still records the width; the code after End Try then
                ' marks the update as done.
                m_LastWidth = m_Width
            End Try
            ' Zoom updates run often and stay quiet; other updates tell the surface the
            ' illustration changed.
            If ScaleMode <> ScaleModes.fromZoom Then
                DesignSurface.ThrowDoneEvent("Illustration Updated")
            End If

            ' m_LastWidth lets the next update tell a first run from later ones, and clearing
            ' bTrmRunning ends the zoom debounce's busy state.
            m_LastWidth = m_Width
            m_HasUpdated = True
            m_Invalidated = False
            bTrmRunning = False
            fullRenderCount += 1
        End Sub
        ''' <summary>
        ''' Sets the text of the title label, the first child.
        ''' </summary>
        Public Sub SetLabelGraphicText(text As String)
            Dim g As IllustratationGraphicLabel = Me.ObjectCollection(0)
            If Not g Is Nothing Then
                g.Text = text
            End If
        End Sub
        ''' <summary>
        ''' Renders the drawing into a new bitmap that replaces m_Image; in DrawToScreen mode it
        ''' does nothing because Draw paints vectors directly. Failures are kept in m_ErrorText.
        ''' </summary>
        Protected Sub RenderCanvas(dd As DrawData)
            If RenderModeNoAction = RenderModes.DrawToScreen Then
                Return
            End If

            Try

                Dim myIntPtr As IntPtr = IntPtr.Zero
                Dim bmpBase As Bitmap = Nothing
                Try
                    ' Six pixels of margin are added on every side; the crop offset below and
                    ' Draw's bounds adjustment of 6 use the same margin.
                    bmpBase = New Bitmap(CInt(zoomWidth + 12), CInt(zoomHeight + 12), 0, PixelFormat.Format32bppArgb, myIntPtr)
                Catch ex As Exception
                    ' If the requested size cannot be allocated, a 1000 by 1000 bitmap is used.
                    bmpBase = New Bitmap(1000, 1000, 0, PixelFormat.Format32bppArgb, myIntPtr)
                End Try

                Dim g As Graphics = Graphics.FromImage(bmpBase)
                g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.None
                g.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBilinear

                If CropData.isCropped Then

                    Dim cropRect As Rectangle = CropData.rect
                    Dim Factor As Single = 1
                    If CropData.InitialWidth > 0 Then
                        Factor = CSng(m_Width / CropData.InitialWidth)
                    End If
                    ' The crop rectangle is scaled by the surface zoom and by the width change
                    ' since the crop, then the drawing is shifted so the crop's corner lands at
                    ' the 6-pixel margin.
                    cropRect.X = CropData.rect.X * DesignSurface.Zoom * Factor
                    cropRect.Y = CropData.rect.Y * DesignSurface.Zoom * Factor
                    cropRect.Width = CropData.rect.Width * DesignSurface.Zoom * Factor
                    cropRect.Height = CropData.rect.Height * DesignSurface.Zoom * Factor
                    dd.Draw(g, -cropRect.X + 6, -cropRect.Y + 6, True, False, 1, True, CropData.isCropped, cropRect, DesignSurface.EnableDrawingLayers, DesignSurface.Layers)
                    If False Then
                        Dim fnt As New Font("Segue UI", 12, FontStyle.Bold)
                        Dim sf As New StringFormat
                        sf.Alignment = StringAlignment.Near
                        sf.LineAlignment = StringAlignment.Near
                        g.DrawString(Width & ", " & Scale & ", " & m_ScaleTo & ", crop: " & CropData.rect.ToString, fnt, New SolidBrush(Color.Red), Bounds, sf)
                    End If
                Else
                    dd.Draw(g, 0, 0, True, False, 1, True, False, New Rectangle, DesignSurface.EnableDrawingLayers, DesignSurface.Layers)
                End If

                g.Dispose()
                g = Nothing
                m_Image = bmpBase
            Catch ex As Exception
                m_ErrorText = "Illustration could not be rendered. " & ex.Message

            End Try

        End Sub


        ''' <summary>
        ''' Zoom changes re-render quietly while the surface's status line reads "Rendering
        ''' View...".
        ''' </summary>
        Public Overrides Function InvalidateZoom(Zoom As Single) As Boolean
            DesignSurface.UpdateStatus("Rendering View...")
            UpdateViewSystem(False, ScaleModes.fromZoom)
            DesignSurface.UpdateStatus("")
            Return True
        End Function
        ''' <summary>
        ''' Loads the layer list from the working directory's file only when none exists yet,
        ''' starting from a one-entry array, then builds the view.
        ''' </summary>
        Public Sub SetViewData(ByVal MyView As IllustrationViews)

            m_View = MyView
            If IsNothing(m_Layers) Then
                ReDim m_Layers(0)
                LoadNewLayersFromFile()
            End If
            SetNamedView(MyView)

        End Sub

        Public Overrides Function LoadDataSet(FirstTimeLoaded As Boolean) As Boolean
            Try
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Hands loading to Illustration3D with this item and reports True whatever it did.
        ''' </summary>
        Public Overloads Function LoadDataSet(Filename As String) As Boolean
            Dim ill As New Illustration3D
            ill.LoadGeometryFile(Filename, Me)

            Return True
        End Function
        Public Overloads Function LoadDataSet(Filename As String, ByRef CalcZones As Illustration_CalcZones) As Boolean
            Try
                Dim dfo As New DrawDataFileOpen
                ' A fresh DrawData replaces the current one before loading, so nothing from a
                ' previous data set remains; errors are rethrown with their stack trace in the
                ' message.
                DrawData = New DrawData(True)
                dfo.LoadGeometryFile(DrawData, Filename, CalcZones, ProjectResources)
            Catch ex As Exception
                Throw New Exception("Error at LoadDataSet. " & ex.Message & " " & ex.StackTrace)

            End Try
            Return True

        End Function

        Public Overrides Function TaskComplete(cmd As String, ds As CYRINO.DesignSurface.DesignSurface, params As String) As Boolean

            ' After a delete on the surface, crop markers whose cropped illustration no longer
            ' exists are dropped.
            Select Case cmd
                Case "delete"
                    RefreshCropSections()
            End Select
            Return True
        End Function
        ''' <summary>
        ''' Maps the current View to fixed angles: Plan looks from 0 and 0; North, South, East and
        ''' West use a vertical angle of 90 with horizontal 180, 0, -90 and 90; the four corner
        ''' views use 60 vertical. Only the first five get a scale. Custom keeps the current angles
        ''' and titles itself with them.
        ''' </summary>
        Private Sub SetNamedView(ByVal MyView As IllustrationViews)
            Dim horizontalAngle As Integer
            Dim verticalAngle As Integer
            Dim CustomView As Boolean = False
            m_HasScale = False
            Select Case View
                Case IllustrationViews.Plan
                    m_Title = "Plan View"
                    m_HasScale = True
                    horizontalAngle = 0
                    verticalAngle = 0
                Case IllustrationViews.North
                    m_Title = "North View"
                    m_HasScale = True
                    horizontalAngle = 180
                    verticalAngle = 90
                Case IllustrationViews.South
                    m_Title = "South View"
                    m_HasScale = True
                    horizontalAngle = 0
                    verticalAngle = 90
                Case IllustrationViews.East
                    m_Title = "East View"
                    m_HasScale = True
                    horizontalAngle = -90
                    verticalAngle = 90
                Case IllustrationViews.West
                    m_Title = "West View"

                    m_HasScale = True
                    horizontalAngle = 90
                    verticalAngle = 90
                Case IllustrationViews.NE
                    m_Title = "North East View"
                    horizontalAngle = -120
                    verticalAngle = 60
                Case IllustrationViews.SE
                    m_Title = "South East View"
                    horizontalAngle = -30
                    verticalAngle = 60
                Case IllustrationViews.NW
                    m_Title = "North West View"
                    horizontalAngle = 120
                    verticalAngle = 60
                Case IllustrationViews.SW
                    m_Title = "South West View"
                    horizontalAngle = 30
                    verticalAngle = 60
                Case Else
                    m_Title = String.Format("View - H: {0}, V: {1}", DrawData.ViewSystem3D.HorizontalAngle, DrawData.ViewSystem3D.VerticalAngle)
                    CustomView = True
            End Select

            Dim g As IllustratationGraphicLabel = Me.ObjectCollection(0)
            If Not g Is Nothing Then
                g.Title = m_Title
            End If

            ' Custom views leave DrawData's angles as the angle properties set them.
            If Not CustomView Then
                DrawData.ViewSystem3D.HorizontalAngle = horizontalAngle
                DrawData.ViewSystem3D.VerticalAngle = verticalAngle
            End If
            ' Zone hiding and layer visibility must follow the new angles before the update
            ' measures bounds; errors here are ignored so the update still runs.
            Try
                CalcZones.HideCalcZonesByViewingAngle(Me)

                UpdateDrawDataFromLayers(DrawData)
                UpdateAxisTicks(DrawData)
            Catch ex As Exception
            End Try


            ' Scaled views keep their chosen scale and adjust the width; unscaled views fit the
            ' scale to the current width.
            If m_HasScale Then
                UpdateViewSystem(True, ScaleModes.fromScaleValue)
            Else
                UpdateViewSystem(True, ScaleModes.fromSize)
            End If


        End Sub
        ''' <summary>
        ''' Picks the title and toolbox icon for the current View; unlisted views keep the current
        ''' icon.
        ''' </summary>
        Private Sub SetTextandIcon(ByVal MyView As IllustrationViews)
            Select Case View
                Case IllustrationViews.Plan
                    m_Title = "Plan View"
                    m_IconImage = My.Resources.ViewPLAN
                Case IllustrationViews.North
                    m_Title = "North View"
                    m_IconImage = My.Resources.ViewNorth
                Case IllustrationViews.South
                    m_Title = "South View"
                    m_IconImage = My.Resources.ViewSouth
                Case IllustrationViews.East
                    m_Title = "East View"
                    m_IconImage = My.Resources.ViewEast
                Case IllustrationViews.West
                    m_Title = "West View"
                    m_IconImage = My.Resources.ViewWest
                Case IllustrationViews.NE
                    m_Title = "North East View"
                    m_IconImage = My.Resources.ViewNE
                Case IllustrationViews.NW
                    m_Title = "North West View"
                    m_IconImage = My.Resources.ViewNW
                Case IllustrationViews.SE
                    m_Title = "South East View"
                    m_IconImage = My.Resources.ViewSE
                Case IllustrationViews.SW
                    m_Title = "South West View"
                    m_IconImage = My.Resources.ViewSW
                Case Else
                    m_Title = "Not Implemented"
            End Select

            Dim g As IllustratationGraphicLabel = Me.ObjectCollection(0)
            If Not g Is Nothing Then
                g.Title = m_Title
            End If

        End Sub

        ''' <summary>
        ''' Sets the working and no-zoom scale together, as a loaded value has no zoom applied.
        ''' </summary>
        Private Sub SetScaleTo(ByVal value As Single)
            m_ScaleTo = value
            m_ScaleToNoZoom = value
        End Sub

        ''' <summary>
        ''' Restores the item from XML in a fixed order: identity and position, size, appearance,
        ''' view and angles, scale and display flags, font sizes, crop, cut sections, layers and
        ''' child objects. Optional groups sit in their own Try blocks, so a missing element leaves
        ''' the rest of its group at defaults.
        ''' </summary>
        Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, _
                                         ByVal xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode


            m_Updating = True
            FieldName = xmlNode.Attributes("fieldname").Value
            DataSource = xmlNode.Attributes("datasource").Value
            Id = xU.GetInteger(xmlNode.Attributes("id").Value)
            ' An id of 0, as written when copying, gets a fresh id.
            If Id = 0 Then Id = CreateNewId()
            Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)

            SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))

            Dim s As New Size(xU.GetSize(xU.GetElementValue("size", xmlNode)))
            ' Size goes straight into the fields, bypassing the minimum clamps and the crop
            ' conversion, because the saved values are the uncropped fields.
            m_Width = s.Width
            m_Height = s.Height

            Try
                m_TitleDock = xU.GetElementValue("titledock", xmlNode)
            Catch ex As Exception
                m_TitleDock = TitleDocks.BottomCenter
            End Try
            m_BorderStyle = xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode))
            m_BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))

            m_View = xU.GetElementValue("view", xmlNode)

            ' Only Custom views store their own angles; named views get theirs from SetNamedView.
            If m_View = IllustrationViews.Custom Then
                Me.DrawData.ViewSystem3D.HorizontalAngle = xU.GetElementValue("horizontalangle", xmlNode)
                Me.DrawData.ViewSystem3D.VerticalAngle = xU.GetElementValue("verticalangle", xmlNode)
            End If

            m_ShowScale = xU.GetBoolean(xU.GetElementValue("showscale", xmlNode))
            Try
                SetScaleTo(xU.GetElementValue("scaleto", xmlNode))
                m_ScaleFrom = xU.GetElementValue("scalefrom", xmlNode)
                m_ScaleFromText = SurfaceHelper.GetFraction(m_ScaleFrom)
                LoadedFromScale = m_ShowScale
                m_ShowLuminaireLabels = xU.GetBoolean(xU.GetElementValue("showluminairelabels", xmlNode))
                m_ShowContours = xU.GetBoolean(xU.GetElementValue("showcontours", xmlNode))
                m_ShowTemplates = xU.GetBoolean(xU.GetElementValue("showtemplates", xmlNode))
                m_ShowPhotometricWeb = xU.GetBoolean(xU.GetElementValue("showphotomwebs", xmlNode))
                m_ShowMaskZoneOulines = xU.GetBoolean(xU.GetElementValue("showmasks", xmlNode))
                m_ShowCalcZoneOutLines = xU.GetBoolean(xU.GetElementValue("showcalcoutlines", xmlNode))
                m_ShowStatisticalOutlines = xU.GetBoolean(xU.GetElementValue("showstatoutlines", xmlNode))
                Me.RenderModeNoAction = xU.GetInteger(xU.GetElementValue("rendermode", xmlNode))
                Me.m_ShowCropSelections = xU.GetBoolean(xU.GetElementValue("showcropselections", xmlNode))
            Catch ex As Exception
            End Try

            Dim f As Single
            Try
                m_ShowFilledSymbols = xU.GetBoolean(xU.GetElementValue("showfillsymbols", xmlNode))
                ' A font size of zero or less keeps the default.
                f = xU.GetSingle(xU.GetElementValue("calcpointfontsize", xmlNode))
                If f > 0 Then m_CalcPointFontSize = f
                f = xU.GetSingle(xU.GetElementValue("lumlabelfontsize", xmlNode))
                If f > 0 Then m_LumLabelFontSize = f
                f = xU.GetSingle(xU.GetElementValue("axisfontsize", xmlNode))
                If f > 0 Then m_AxisFontSize = f
            Catch ex As Exception

            End Try

            Try
                CropData.rect = xU.GetRectangle(xU.GetElementValue("croprectangle", xmlNode))
                ' A crop counts as active only when its saved rectangle has a positive width.
                CropData.isCropped = CropData.rect.Width > 0

                CropData.InitialWidth = xU.GetSingle(xU.GetElementValue("cropinitialwidth", xmlNode))
                CropData.ParentID = xU.GetSingle(xU.GetElementValue("cropparentid", xmlNode))
            Catch ex As Exception

            End Try


            Dim CutSectionsElement As System.Xml.XmlElement = xU.GetNodeFromName("cutsections", xmlNode, -1)
            If Not IsNothing(CutSectionsElement) Then
                ' Each cut section is read in its own Try, so one malformed entry is skipped
                ' without losing the others.
                For Each cutElement As Xml.XmlElement In CutSectionsElement
                    Dim cutSect As New CutSectionChild
                    Try
                        cutSect.ObjectID = cutElement.Attributes("id").Value
                        cutSect.Title = cutElement.Attributes("title").Value
                        cutSect.AreaRect = xU.GetRectangle(cutElement.Attributes("rect").Value)
                        cutSect.HorAngle = xU.GetSingle(cutElement.Attributes("horangle").Value)
                        cutSect.VertAngle = xU.GetSingle(cutElement.Attributes("vertangle").Value)
                        CutSectionList.Add(cutSect)
                    Catch ex As Exception

                    End Try
                Next
            End If

            ' Layers are flattened into parent-then-children order, one level deep; each child
            ' takes its parent's id and visibility.
            ReDim m_Layers(0)
            Dim LayersElement As System.Xml.XmlElement = xU.GetNodeFromName("layers", xmlNode, -1)
            If Not IsNothing(LayersElement) Then
                Dim parentID As Integer = 0 : Dim ParentVisible As Boolean = True
                Dim arrayCount As Integer = 0, ArraySize As Integer = 0
                Dim Layers() As Layer = Nothing
                For Each xmlLayer As Xml.XmlElement In LayersElement
                    ReDim Preserve Layers(arrayCount)
                    Layers(arrayCount).ID = xmlLayer.Attributes("id").Value
                    Layers(arrayCount).Name = xmlLayer.Attributes("name").Value
                    Layers(arrayCount).Visible = CBool(xmlLayer.Attributes("visible").Value)
                    Layers(arrayCount).ParentID = 0
                    Layers(arrayCount).ParentVisible = True
                    parentID = Layers(arrayCount).ID
                    ParentVisible = Layers(arrayCount).Visible

                    arrayCount += 1
                    If xmlLayer.HasChildNodes Then
                        For Each child As System.Xml.XmlNode In xmlLayer.ChildNodes
                            ReDim Preserve Layers(arrayCount)
                            Layers(arrayCount).ID = child.Attributes("id").Value
                            Layers(arrayCount).Name = child.Attributes("name").Value
                            Layers(arrayCount).Visible = CBool(child.Attributes("visible").Value)
                            Layers(arrayCount).ParentID = parentID
                            Layers(arrayCount).ParentVisible = ParentVisible
                            arrayCount += 1
                        Next

                    End If


                Next
                m_Layers = Layers
            End If

            Dim ObjectsElement As System.Xml.XmlElement = xU.GetNodeFromName("objects", xmlNode, -1)
            If Not IsNothing(ObjectsElement) Then
                m_ShouldMoveNewLabel = False
                ' The collection is rebuilt from the saved objects, replacing the label InitNew
                ' added, so the first saved object becomes the one methods read as the title
                ' label. Objects that fail to load are skipped.
                ObjectCollection = New GraphicObjectCollection(DesignSurface, Me)
                For Each xmlObject As Xml.XmlElement In ObjectsElement
                    Try
                        Dim obj As GraphicObject = ObjectCollection.CreateObjectFromName(xmlObject.Name)

                        obj.ContainerObject = Me
                        obj.DesignSurface = DesignSurface
                        obj.FromXMLNode(xmlObject, xU)

                        ObjectCollection.Add(obj)

                    Catch ex As Exception

                    End Try

                Next

            End If


            ' Lifting the flag lets the next UpdateViewSystem call run with the restored values.
            m_Updating = False

        End Sub
        ''' <summary>
        ''' Writes the state FromXMLNode reads back, with cut sections, layers and child objects as
        ''' nested elements.
        ''' </summary>
        Public Overrides Function ToXMLNode(ByVal xmlDocument As Xml.XmlDocument, ByVal xU As Utility.ToXMLUtility, ByVal Mode As Enums.XMLSaveModes) As Xml.XmlNode Implements IGraphicObject.ToXMLNode
            Dim Element As Xml.XmlElement = xmlDocument.CreateElement(TypeName.ToLower)
            xU.AddAttribute(Element, "datasource", DataSource)
            xU.AddAttribute(Element, "fieldname", FieldName)
            Dim objID As Integer = Id
            ' Copies are written with id 0 so the loader assigns a new id.
            If Mode = Enums.XMLSaveModes.Copy Then objID = 0
            xU.AddAttribute(Element, "id", objID)
            xU.AddAttribute(Element, "lock", xU.FromBoolean(Locked))


            xU.AddChildNode(Element, "location", xU.FromPoint(GetPosition))
            ' The uncropped stored width and height are written, matching how FromXMLNode restores
            ' them.
            xU.AddChildNode(Element, "size", xU.FromSize(New System.Drawing.Size(m_Width, m_Height)))
            xU.AddChildNode(Element, "showscale", xU.FromBoolean(m_ShowScale))
            xU.AddChildNode(Element, "scalefrom", xU.FromSingle(m_ScaleFrom))
            ' The no-zoom scale is saved, independent of the zoom at save time.
            xU.AddChildNode(Element, "scaleto", xU.FromSingle(m_ScaleToNoZoom))
            xU.AddChildNode(Element, "croprectangle", xU.FromRectangle(CropData.rect))
            xU.AddChildNode(Element, "cropparentid", xU.FromSingle(CropData.ParentID))
            xU.AddChildNode(Element, "cropinitialwidth", xU.FromSingle(CropData.InitialWidth))
            xU.AddChildNode(Element, "titledock", m_TitleDock)
            xU.AddChildNode(Element, "borderstyle", BorderStyle)
            xU.AddChildNode(Element, "bordercolor", xU.FromRGBColor(BorderColor))
            xU.AddChildNode(Element, "view", View)
            xU.AddChildNode(Element, "horizontalangle", AngleHorizontal)
            xU.AddChildNode(Element, "verticalangle", AngleVertical)
            xU.AddChildNode(Element, "showluminairelabels", xU.FromBoolean(m_ShowLuminaireLabels))
            xU.AddChildNode(Element, "showmasks", xU.FromBoolean(m_ShowMaskZoneOulines))
            xU.AddChildNode(Element, "showcalcoutlines", xU.FromBoolean(m_ShowCalcZoneOutLines))
            xU.AddChildNode(Element, "showstatoutlines", xU.FromBoolean(m_ShowStatisticalOutlines))
            xU.AddChildNode(Element, "showcontours", xU.FromBoolean(m_ShowContours))
            xU.AddChildNode(Element, "showtemplates", xU.FromBoolean(m_ShowTemplates))
            xU.AddChildNode(Element, "showphotomwebs", xU.FromBoolean(m_ShowPhotometricWeb))
            xU.AddChildNode(Element, "showfillsymbols", xU.FromBoolean(m_ShowFilledSymbols))
            xU.AddChildNode(Element, "showcropselections", xU.FromBoolean(m_ShowCropSelections))
            xU.AddChildNode(Element, "calcpointfontsize", xU.FromSingle(m_CalcPointFontSize))
            xU.AddChildNode(Element, "lumlabelfontsize", xU.FromSingle(m_LumLabelFontSize))
            xU.AddChildNode(Element, "axisfontsize", xU.FromSingle(m_AxisFontSize))
            xU.AddChildNode(Element, "rendermode", xU.FromSingle(RenderModeNoAction))

            Dim cutSectionXmlElement As Xml.XmlElement = xmlDocument.CreateElement("cutsections")
            For Each section As CutSectionChild In CutSectionList
                Dim sectionChild As Xml.XmlNode = xmlDocument.CreateElement("cutsection")
                xU.AddAttribute(sectionChild, "id", section.ObjectID)
                xU.AddAttribute(sectionChild, "title", section.Title)
                xU.AddAttribute(sectionChild, "rect", xU.FromRectangle(section.AreaRect))
                xU.AddAttribute(sectionChild, "horangle", section.HorAngle)
                xU.AddAttribute(sectionChild, "vertangle", section.VertAngle)
                cutSectionXmlElement.AppendChild(sectionChild)
            Next
            Element.AppendChild(cutSectionXmlElement)

            Dim layersXmlElement As Xml.XmlElement = xmlDocument.CreateElement("layers")
            Dim lastParentXmlNode As Xml.XmlNode = Nothing
            If Not IsNothing(m_Layers) Then
                For a As Integer = 0 To m_Layers.Length - 1
                    Dim lyr As Layer = m_Layers(a)
                    Dim xmlLayer As Xml.XmlNode = xmlDocument.CreateElement("layer")
                    xU.AddAttribute(xmlLayer, "id", lyr.ID)
                    xU.AddAttribute(xmlLayer, "name", lyr.Name)
                    xU.AddAttribute(xmlLayer, "visible", lyr.Visible)
                    xU.AddAttribute(xmlLayer, "expanded", lyr.Expanded)
                    ' Rebuilds nesting from the flat order: a top-level layer becomes the new
                    ' parent, and a child is appended to the parent last seen, so a child before
                    ' any top-level entry has no parent node to join.
                    If lyr.ParentID = 0 Then
                        lastParentXmlNode = xmlLayer
                        layersXmlElement.AppendChild(xmlLayer)
                    Else
                        lastParentXmlNode.AppendChild(xmlLayer)
                    End If
                Next
            End If
            Element.AppendChild(layersXmlElement)

            If Not IsNothing(ObjectCollection) Then
                Dim ObjectsElement As System.Xml.XmlElement = xmlDocument.CreateElement("objects")
                For Each obj As GraphicObject In ObjectCollection
                    ObjectsElement.AppendChild(obj.ToXMLNode(xmlDocument, xU, Mode))
                Next
                Element.AppendChild(ObjectsElement)
            End If

            Return Element
        End Function
        ''' <summary>
        ''' Runs the delayed zoom update: while an update is in progress the timer is stopped,
        ''' otherwise ticks count up until the debounce threshold, then the timer stops, the zoom
        ''' update runs and the surface repaints.
        ''' </summary>
        Private Sub tmrZoom_Elapsed(sender As Object, e As ElapsedEventArgs) Handles tmrZoom.Elapsed

            If m_Updating Then
                tmrZoom.Enabled = False
                Return
            End If
            If bTrmRunning And intTmrCount >= intTmrTotalCount Then
                intTmrCount = 0
                tmrZoom.Enabled = False
                UpdateViewSystem(False, ScaleModes.fromZoom)
                DesignSurface.Invalidate()
            Else
                intTmrCount += 1
            End If
        End Sub


        Public Sub UpdateAxisTicks(dd As DrawData)
            Dim PolylineID As Integer
            Dim Points2D As Common.POINTAPI
            Dim EndPoint2D As Common.POINTAPI

            Dim LumText As UDT_TextCollection.type_TextCollection

            With dd.CollectionPolyline
                For PolyCount As Integer = 0 To .NumberPolylineCollections - 1
                    If Not .PolylineCollection(PolyCount).EntityType = DrawData.EntityTypes.AxisLine Then
                        Continue For
                    End If
                    PolylineID = .PolylineCollection(PolyCount).EntityID
                    Points2D = .PolylineCollection(PolyCount).Points2D(0)
                    EndPoint2D = .PolylineCollection(PolyCount).Points2D(1)
                    Dim matchFound As Boolean = False
                    With dd.CollectionText
                        For I As Integer = 0 To .NumberTextCollections - 1
                            LumText = .TextCollection(I)

                            If LumText.EntityID = PolylineID Then
                                matchFound = True
                                Exit For
                            End If

                        Next
                    End With
                Next
            End With


        End Sub
        ''' <summary>
        ''' Records a crop marker on this illustration; the area is divided by the current view
        ''' scale factor so DrawCropSections can multiply it back at any later scale, and the view
        ''' angles are kept so the marker only appears in the same view.
        ''' </summary>
        Public Sub CreateNewCutSelectChild(id As Integer, areaRect As Rectangle, title As String)
            Dim cutSectionChild As New CutSectionChild

            cutSectionChild.ObjectID = id
            cutSectionChild.AreaRect = Me.DesignSurface.DivideRectangle(areaRect, Me.DrawData.ViewSystem3D.ScaleFactor)
            cutSectionChild.Title = title
            cutSectionChild.HorAngle = Me.DrawData.ViewSystem3D.HorizontalAngle
            cutSectionChild.VertAngle = Me.DrawData.ViewSystem3D.VerticalAngle

            CutSectionList.Add(cutSectionChild)
        End Sub
        ''' <summary>
        ''' Draws each crop marker for the current view angles as an orange outline with a
        ''' translucent orange fill (alpha 60), offset by the item's position; nothing is drawn
        ''' while ShowCropSelections is off.
        ''' </summary>
        Public Sub DrawCropSections(g As Graphics)
            If Not ShowCropSelections Then Exit Sub
            For Each cutSect As CutSectionChild In CutSectionList
                If cutSect.HorAngle <> Me.DrawData.ViewSystem3D.HorizontalAngle Then Continue For
                If cutSect.VertAngle <> Me.DrawData.ViewSystem3D.VerticalAngle Then Continue For

                Dim areaRect As Rectangle = Me.DesignSurface.MultiplyRectangle(cutSect.AreaRect, Me.DrawData.ViewSystem3D.ScaleFactor)

                Dim rect As Rectangle = New Rectangle(Me.X + areaRect.X, Me.Y + areaRect.Y, areaRect.Width, areaRect.Height)
                g.DrawRectangle(Me.DesignSurface.DrawingHelper.SelectionPen(Color.Orange, 2), rect)
                g.FillRectangle(New SolidBrush(Color.FromArgb(60, Color.Orange)), rect)
            Next
        End Sub
        ''' <summary>
        ''' Walks backwards so RemoveAt does not shift entries that are still to be checked.
        ''' </summary>
        Public Sub RefreshCropSections()
            For i As Integer = CutSectionList.Count - 1 To 0 Step -1
                Dim section As CutSectionChild = CutSectionList(i)
                Dim obj As GraphicObject = Me.DesignSurface.Objects.FindObjectFromID(section.ObjectID)
                If obj Is Nothing Then
                    CutSectionList.RemoveAt(i)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Returns the first letter from A to Z, character codes 65 to 90, not yet used as a
        ''' cut-section title, or an empty string once all 26 are taken.
        ''' </summary>
        Public Function createCropViewTitle() As String
            Dim c As Integer = 1
            For i As Integer = 65 To 90
                Dim isUsed As Boolean = False
                For Each cutSect As CutSectionChild In CutSectionList
                    If cutSect.Title = Chr(i) Then
                        isUsed = True
                        Exit For
                    End If
                Next
                If Not isUsed Then
                    Return Chr(i)
                End If
                c += 1
            Next
            Return ""
        End Function
        ''' <summary>
        ''' Crops either in place or into a new illustration. The new one is a clone with its own
        ''' calc zones and freshly loaded data, drawn as vectors with no scale, titled with the next
        ''' free letter, and injected into the surface. This illustration keeps a marker for the
        ''' area; an in-place crop refreshes visibility and re-renders.
        ''' </summary>
        Public Sub CreateCroppedIllustration(Rect As Rectangle, mouseX As Integer, _
                                              mouseY As Integer, CropToNewIllustration As Boolean)
            Dim newCropData As New Common.cropData

            newCropData.isCropped = True
            newCropData.rect = Rect
            newCropData.InitialWidth = Me.Width
            If CropToNewIllustration Then
                Dim newIllust As New IllustrationGraphic
                newIllust = Me.Clone
                newIllust.Locked = False
                newIllust.ProjectResources = ProjectResources
                newIllust.DataSource = DataSource
                newIllust.m_TitleDock = TitleDocks.BottomCenter
                newIllust.DesignSurface = DesignSurface
                ' Layers and calc zones are cloned so the new view's visibility changes do not
                ' affect this one.
                newIllust.m_Layers = Me.m_Layers.Clone

                newIllust.CalcZones = CalcZones.Clone
                newIllust.LoadDataSet(Me.DesignSurface.WorkingDirectory & newIllust.DataSource, newIllust.CalcZones)

                newIllust.ShowScale = False
                newIllust.RenderModeNoAction = RenderModes.DrawToScreen
                ' The crop is applied after loading, so it uses the new item's crop-aware width as
                ' its reference.
                newIllust.SetCropData(True, Rect)
                Dim NewTitle = createCropViewTitle()

                Dim f As Double = (m_MaxExtents / (m_Width) * internalScale) * 2
                ' The marker rect is scaled from item pixels into the internal drawing before
                ' CreateNewCutSelectChild divides it by the view scale factor.
                CreateNewCutSelectChild(newIllust.Id, New Rectangle(Rect.X * f, Rect.Y * f, Rect.Width * f, Rect.Height * f), NewTitle)
                ' The copy starts with no markers of its own.
                newIllust.CutSectionList = New List(Of CutSectionChild)
                newIllust.SetLabelGraphicText(NewTitle)

                newIllust.m_Layers = Me.m_Layers.Clone
                newIllust.UpdateDrawDataFromLayers(newIllust.DrawData)
                DesignSurface.InjectNewItem(newIllust)
                ' The new item is fitted by size once it is on the surface, so its width follows
                ' from the crop.
                newIllust.UpdateViewSystem(False, ScaleModes.fromSize)
                DesignSurface.InvalidateNow()

                Exit Sub
            End If

            ' In-place crop: fill and label visibility are reapplied before the zoom update
            ' redraws at the crop.
            SetCropData(True, Rect)
            UpdateDrawDataFromLayers(DrawData)

            UpdateFilledSymbols(DrawData)
            UpdateLuminaireLabels(DrawData)

            UpdateViewSystem(True, ScaleModes.fromZoom)
            DesignSurface.InvalidateNow()
            DesignSurface.InvalidateNow()


        End Sub
        ''' <summary>
        ''' Moves each luminaire label next to its symbol: the label's point is set from the
        ''' bounding box of the symbol geometry that shares its entity id and colour, offset by half
        ''' a label height according to the label's alignment, or placed at the aim point when that
        ''' option is on. Errors are rethrown with the method name.
        ''' </summary>
        Public Sub UpdateLuminaireLocations(dd As DrawData, ill As IllustrationGraphic)
            Dim scl As Single = 1

            Dim Points3D As Common.type_3D
            Dim blnReset As Boolean

            Dim Points2D As Common.POINTAPI
            Dim LumTextID As Integer
            Dim LowestValue As Integer = Integer.MinValue
            Dim HighestValue As Integer = Integer.MaxValue

            Dim aLine As Integer
            Dim h_Align As Enums.TextAlignments
            Dim v_Align As Enums.VerticalAlignments
            Dim LumSize As System.Drawing.SizeF
            Dim Color As System.Drawing.Color
            Dim Font As System.Drawing.Font = Nothing
            Dim Str As String = ""

            Dim count As Integer = 0

            Try
                For I As Integer = 0 To dd.CollectionText.NumberTextCollections - 1
                    With dd.CollectionText.TextCollection(I)

                        If .EntityType = DrawData.EntityTypes.LumLabel Then
                            LumTextID = .EntityID
                            Points3D.X = LowestValue
                            Points3D.Y = HighestValue
                            Points3D.Z = HighestValue
                            h_Align = .TextAlign
                            v_Align = .TextvAlign
                            Color = .TextColor
                            blnReset = False
                            Str = .s_Text(0)
                            If Str Is Nothing Then Str = ""
                            Dim minY As Single = HighestValue
                            Dim minX As Single = HighestValue
                            Dim maxY As Single = LowestValue
                            Dim maxX As Single = LowestValue
                            Dim mn_x As Single = 0
                            Dim mn_y As Single = 0
                            Dim doneSearching As Boolean = False
                            ' The font and label height are measured once, from the first label,
                            ' and reused for all; scl is that pixel height in drawing units.
                            If count = 0 Then
                                Font = New System.Drawing.Font(.TextFont.FontFamily, .TextFont.Size, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
                                LumSize = Me._labelGraphics.MeasureString(Str, Font)
                                scl = CSng(LumSize.Height / Me.DrawData.ViewSystem3D.ScaleFactor)
                            End If
                            ' Placement stops after 5000 labels placed by symbol; labels placed at
                            ' aim points do not count.
                            If count = 5000 Then Exit For


                            ' In aim-point mode the label moves to the end point of a visible aim
                            ' line with the same entity id; if one is found, the symbol search
                            ' below is skipped.
                            If ill.ShowLumLabelsAtAimPoint Then
                                For Each poly As UDT_PolylineCollection.type_PolylineCollection In dd.CollectionPolyline.mudt_Collection
                                    If poly.EntityType = DrawData.EntityTypes.AimLine Then
                                        If poly.Visible AndAlso poly.EntityID = LumTextID Then
                                            Points3D.Y = poly.Points2D(1).Y
                                            Points3D.X = poly.Points2D(1).X
                                            doneSearching = True
                                            Exit For

                                        End If
                                    End If
                                Next
                                .Points2D(0).X = Points3D.X
                                .Points2D(0).Y = Points3D.Y
                            End If
                            If Not doneSearching Then
                                Dim pyCount As Integer = 0

                                For PolyCount As Integer = 0 To dd.CollectionPolygon.NumberPolygonCollections - 1
                                    With dd.CollectionPolygon.PolygonCollection(PolyCount)
                                        ' Matching polygons are expected to sit together in the
                                        ' collection: after the first match, the first
                                        ' non-matching entry ends the search. The box grows over
                                        ' the vertices of every matching polygon.
                                        If .EntityID = LumTextID AndAlso .EntityType = DrawData.EntityTypes.Symbol _
                                AndAlso .Visible AndAlso .Linecolor = Color Then
                                            blnReset = True
                                            For V As Integer = 0 To .VerticesCount - 1
                                                Points2D = .Points2D(V)
                                                If Points2D.X > maxX Then
                                                    maxX = Points2D.X
                                                End If
                                                If Points2D.X <= minX Then
                                                    minX = Points2D.X
                                                End If
                                                If Points2D.Y > maxY Then
                                                    maxY = Points2D.Y
                                                End If
                                                If Points2D.Y <= minY Then
                                                    minY = Points2D.Y
                                                End If
                                            Next

                                            pyCount += 1
                                        ElseIf blnReset Then
                                            Exit For
                                        End If
                                    End With
                                Next


                                ' Without matching polygons the polylines are searched the same
                                ' way, remembering the middle vertex of the last match.
                                If pyCount = 0 Then
                                    Dim basePoint As Common.POINTAPI = .Points2D(0)
                                    For aLine = 0 To dd.CollectionPolyline.NumberPolylineCollections - 1
                                        With dd.CollectionPolyline.PolylineCollection(aLine)
                                            If .EntityID = LumTextID AndAlso .EntityType = DrawData.EntityTypes.Symbol AndAlso _
                                    .Visible AndAlso .LineColor = Color Then
                                                blnReset = True
                                                Dim total As Integer = .VerticesCount

                                                basePoint = .Points2D(CInt(.VerticesCount / 2))
                                                For V As Integer = 0 To .VerticesCount - 1
                                                    Points2D = .Points2D(V)
                                                    If Points2D.X > maxX Then
                                                        maxX = Points2D.X
                                                    End If
                                                    If Points2D.X <= minX Then
                                                        minX = Points2D.X
                                                    End If
                                                    If Points2D.Y > maxY Then
                                                        maxY = Points2D.Y
                                                    End If
                                                    If Points2D.Y <= minY Then
                                                        minY = Points2D.Y
                                                    End If
                                                Next
                                                pyCount += 1
                                            ElseIf blnReset Then
                                                Exit For
                                            End If
                                        End With
                                    Next
                                    ' A single matching polyline collapses the box to its middle
                                    ' vertex and centres the label on it.
                                    If pyCount = 1 Then
                                        With dd.CollectionPolyline.PolylineCollection(0)
                                            Dim half As Integer = CInt(.VerticesCount / 2)
                                            Dim t As Integer = .VerticesCount

                                            minX = basePoint.X
                                            minY = basePoint.Y

                                            maxX = basePoint.X
                                            maxY = basePoint.Y
                                            h_Align = Enums.TextAlignments.taCenter
                                            v_Align = Enums.VerticalAlignments.vtMiddle
                                        End With
                                    End If
                                End If
                                ' Labels not centred in both directions are measured again with
                                ' their own text; left-aligned text gets two extra characters so
                                ' it keeps a gap from the symbol.
                                If h_Align <> Enums.TextAlignments.taCenter OrElse _
                                 v_Align <> Enums.VerticalAlignments.vtMiddle Then
                                    If h_Align = Enums.TextAlignments.taLeft Then
                                        LumSize = Me._labelGraphics.MeasureString(Str & "xx", Font)
                                    Else
                                        LumSize = Me._labelGraphics.MeasureString(Str, Font)
                                    End If

                                End If
                                ' With a box from x 10 to 20, label height 2 and width 6: centre
                                ' alignment puts the label at 21, just right of the box; left
                                ' alignment at 10 - 6 + 1 = 5; any other value centres it at 15 -
                                ' 3 = 12.
                                If h_Align = Enums.TextAlignments.taCenter Then
                                    mn_x = maxX + (scl / 2)
                                ElseIf h_Align = Enums.TextAlignments.taLeft Then
                                    Dim wid As Single = CSng(LumSize.Width / Me.DrawData.ViewSystem3D.ScaleFactor)
                                    mn_x = minX - wid + scl / 2
                                Else
                                    Dim wid As Single = CSng(LumSize.Width / Me.DrawData.ViewSystem3D.ScaleFactor)
                                    mn_x = maxX + (minX - maxX) / 2 - wid / 2
                                End If

                                ' With a box from y 5 to 9 and label height 2: top alignment gives
                                ' 11, middle alignment 4, and any other value the box middle plus
                                ' 1, that is 8.
                                If v_Align = Enums.VerticalAlignments.vtTop Then
                                    mn_y = minY + (maxY - minY) + (scl)

                                ElseIf v_Align = Enums.VerticalAlignments.vtMiddle Then
                                    mn_y = maxY - (maxY - minY) - scl / 2
                                Else
                                    mn_y = maxY + (minY - maxY) / 2 + scl / 2
                                End If

                                .Points2D(0).X = mn_x
                                .Points2D(0).Y = mn_y
                                .Points3D(0).X = mn_x
                                .Points3D(0).Y = mn_y
                                count += 1
                            End If
                        End If

                    End With

                Next
            Catch ex As Exception
                Throw New Exception("UpdateLuminaireLocations error. " & ex.Message)
            End Try

        End Sub
        ''' <summary>
        ''' Set by LoadNewLayersFromFile when a layer file with a different number of layers
        ''' replaces an existing list of more than one layer.
        ''' </summary>
        Dim _HasLayerChanges As Boolean = False
        <System.ComponentModel.Category("Content"),
       System.ComponentModel.Browsable(False),
       System.ComponentModel.ReadOnly(False),
       System.ComponentModel.Bindable(False),
       System.ComponentModel.DefaultValue("True"),
       System.ComponentModel.DesignOnly(False),
       System.ComponentModel.DisplayName(""),
       System.ComponentModel.Description("")>
        Public ReadOnly Property HasLayerChanges() As Boolean
            Get
                Return _HasLayerChanges
            End Get

        End Property
        ''' <summary>
        ''' Flat layer list in parent-then-children order; the per-entity visibility passes search
        ''' it by layer id.
        ''' </summary>
        Protected m_Layers() As Layer
        Public cdat As String = "9"
        ''' <summary>
        ''' Reads Layers.xml from the working directory, merges it with the current list and
        ''' reapplies visibility; nothing happens when the file is missing. A list read earlier
        ''' keeps its visibility, parent visibility and expansion for every id still present, and
        ''' new ids take the file's values.
        ''' </summary>
        Function LoadNewLayersFromFile() As Boolean

            Dim layerFile As String
            layerFile = DesignSurface.WorkingDirectory & "Layers.xml"
            If System.IO.File.Exists(layerFile) Then

                Try
                    Dim xmlDoc As New Xml.XmlDocument
                    ' With no resolver, external resources referenced by the file are not fetched.
                    xmlDoc.XmlResolver = Nothing


                    Dim xU As New CYRINO.GraphicObjects.Utility.FromXMLUtility
                    xmlDoc.Load(layerFile)
                    Dim LayersElement As Xml.XmlNode = xmlDoc.SelectSingleNode("/layers")
                    Dim parentID As Integer = 0 : Dim ParentVisible As Boolean = True
                    Dim arrayCount As Integer = 0, ArraySize As Integer = 0
                    Dim Layers() As Layer = Nothing
                    For Each xmlLayer As Xml.XmlNode In LayersElement.ChildNodes
                        ReDim Preserve Layers(arrayCount)
                        Layers(arrayCount).ID = xmlLayer.Attributes("id").Value
                        Layers(arrayCount).Name = xmlLayer.Attributes("name").Value
                        ' Only the text "false", in any case, hides a layer; any other value shows
                        ' it.
                        If (xmlLayer.Attributes("visible").Value.ToLower = "false") Then
                            Layers(arrayCount).Visible = False
                        Else
                            Layers(arrayCount).Visible = True
                        End If

                        Layers(arrayCount).ParentID = 0
                        Layers(arrayCount).ParentVisible = True
                        parentID = Layers(arrayCount).ID

                        ParentVisible = Layers(arrayCount).Visible
                        arrayCount += 1


                        If xmlLayer.HasChildNodes Then
                            For Each child As System.Xml.XmlNode In xmlLayer.ChildNodes
                                ReDim Preserve Layers(arrayCount)
                                Layers(arrayCount).ID = child.Attributes("id").Value
                                Layers(arrayCount).Name = child.Attributes("name").Value
                                If (child.Attributes("visible").Value.ToLower = "false") Then
                                    Layers(arrayCount).Visible = False
                                Else
                                    Layers(arrayCount).Visible = True
                                End If
                                Layers(arrayCount).ParentID = parentID
                                Layers(arrayCount).ParentVisible = ParentVisible
                                arrayCount += 1
                            Next

                        End If
                    Next
                    cdat = Me.m_Layers.Length & " = " & arrayCount
                    ' The one-entry list created by SetViewData never counts as a change, so the
                    ' first load does not set the flag.
                    If m_Layers.Length > 1 AndAlso m_Layers.Length <> arrayCount Then
                        _HasLayerChanges = True
                    End If
                    For I As Integer = 0 To Layers.Length - 1
                        For C As Integer = 0 To m_Layers.Length - 1
                            If Me.m_Layers(C).ID = Layers(I).ID Then
                                Layers(I).Visible = Me.m_Layers(C).Visible
                                Layers(I).ParentVisible = Me.m_Layers(C).ParentVisible
                                Layers(I).Expanded = Me.m_Layers(C).Expanded
                                Exit For
                            End If
                        Next
                    Next

                    m_Layers = Layers

                    LayersElement = Nothing
                Catch ex As Exception
                    Throw New Exception("Cannot load Visual layers file.", ex)
                End Try
                Me.UpdateDrawDataFromLayers(Me.DrawData)
            End If

        End Function

        Public Sub UpdateFilledSymbols(dd As DrawData)
            For C2 As Integer = 0 To dd.CollectionPolygon.mudt_Collection.Count - 1
                If dd.CollectionPolygon.PolygonCollection(C2).EntityType = DrawData.EntityTypes.Symbol Then
                    dd.CollectionPolygon.SetFill(C2, m_ShowFilledSymbols)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Fills the tree with one node per layer, children under the last top-level node, check
        ''' marks from visibility; Tag holds "1" for the duration of the rebuild and "" afterwards.
        ''' </summary>
        Public Sub UpdateTreeViewWithLayers(trv As TreeView)
            Dim layerTreeView As TreeView = trv
            layerTreeView.Tag = "1"
            layerTreeView.BeginUpdate()
            layerTreeView.Nodes.Clear()
            layerTreeView.CheckBoxes = True

            Dim IsExpanded As Boolean = False
            Dim topLevelCount As Integer = 0
            Dim parent As TreeNode = Nothing
            For I As Integer = 0 To Me.m_Layers.Length - 1
                Dim lyr As Layer = Me.m_Layers(I)
                Dim tn As New TreeNode(lyr.Name, 0, 0)
                tn.Tag = lyr.ID

                tn.Checked = lyr.Visible


                If lyr.ParentID = 0 Then
                    Dim layerID As Integer = lyr.ID
                    layerTreeView.Nodes.Add(tn)
                    parent = tn
                    If lyr.Expanded Then
                        IsExpanded = True
                    End If

                    ' The first top-level layer is always expanded, and once IsExpanded turns on
                    ' it stays on, so later parents with children are expanded too.
                    If topLevelCount = 0 Then IsExpanded = True
                    topLevelCount += 1
                Else

                    ' A child whose parent was hidden unchecks that parent, and children of an
                    ' unchecked parent are greyed.
                    If Not lyr.ParentVisible Then parent.Checked = False
                    If Not parent.Checked Then
                        tn.ForeColor = SystemColors.ControlDarkDark
                    End If
                    parent.Nodes.Add(tn)
                    If IsExpanded Then parent.ExpandAll()
                End If
            Next
            layerTreeView.Tag = ""
            layerTreeView.EndUpdate()
            layerTreeView = Nothing


        End Sub
        ''' <summary>
        ''' Copies check and expansion state from a two-level tree back into the layers, with each
        ''' child taking its parent's check state as ParentVisible, then reapplies visibility,
        ''' re-measures the geometry, updates the view in the mode matching ShowScale, repaints and
        ''' records an undo point.
        ''' </summary>
        Public Sub UpdateLayersFromTreeview(trv As TreeView)
            For Each node As TreeNode In trv.Nodes
                Dim layerID As Integer = CInt(node.Tag)
                Dim checked As Boolean = node.Checked
                Dim txt As String = node.Text

                For I As Integer = 0 To Me.m_Layers.Length - 1
                    If layerID = Me.m_Layers(I).ID Then
                        Me.m_Layers(I).Visible = node.Checked
                        Me.m_Layers(I).Expanded = node.IsExpanded
                        Exit For
                    End If

                Next

                For Each nd As TreeNode In node.Nodes
                    For i As Integer = 0 To Me.m_Layers.Length - 1
                        layerID = nd.Tag
                        If layerID = Me.m_Layers(i).ID Then
                            Me.m_Layers(i).Visible = nd.Checked
                            Me.m_Layers(i).ParentVisible = checked
                            Me.m_Layers(i).Expanded = nd.IsExpanded

                            Exit For
                        End If
                    Next
                Next
            Next
            Me.UpdateDrawDataFromLayers(Me.DrawData)
            DrawData.InvalidateGeometryBounds()
            If ShowScale Then
                UpdateViewSystem(True, ScaleModes.fromScaleValue)

            Else
                UpdateViewSystem(True, ScaleModes.fromSize)
            End If
            Me.InvalidateObject()
            DesignSurface.Invalidate()
            DesignSurface.Undo_CommitPoint("Layers turned on/off")
        End Sub
        ''' <summary>
        ''' Decides visibility for every point, text, polyline, polygon and image in DrawData: a
        ''' hidden layer hides the entity, a visible layer with a hidden parent hides it, and an
        ''' entity whose layer is not listed stays visible. Display flags and calc-zone rules then
        ''' hide more, and webs and labels are reapplied last.
        ''' </summary>
        Public Sub UpdateDrawDataFromLayers(dd As DrawData)
            Dim bln_Visible As Boolean = True
            Dim lastLayer, ID_Entity As Integer
            With dd.CollectionPoint
                For M As Integer = 0 To .NumberPointCollections - 1
                    bln_Visible = True
                    lastLayer = .PointCollection(M).LayerID
                    ID_Entity = .PointCollection(M).EntityID

                    For I As Integer = 0 To Me.m_Layers.Length - 1
                        If Me.m_Layers(I).ID = lastLayer Then

                            If Not Me.m_Layers(I).Visible Then
                                bln_Visible = False
                                Exit For
                            End If
                            If Me.m_Layers(I).ParentVisible Then
                                Exit For
                            Else
                                bln_Visible = False
                                Exit For
                            End If

                        End If

                    Next

                    ' Points belonging to a calc zone that CalcZones does not show are hidden
                    ' whatever their layer says.
                    If ID_Entity > 0 AndAlso Not Me.CalcZones.isEntityShown(ID_Entity) Then
                        bln_Visible = False
                    End If

                    .PointCollection(M).Visible = bln_Visible
                Next
            End With

            With dd.CollectionText
                For M As Integer = 0 To .NumberTextCollections - 1
                    bln_Visible = True
                    lastLayer = .TextCollection(M).LayerID
                    ID_Entity = .TextCollection(M).EntityID
                    For I As Integer = 0 To Me.m_Layers.Length - 1
                        If Me.m_Layers(I).ID = lastLayer Then
                            If Not Me.m_Layers(I).Visible Then
                                bln_Visible = False
                                Exit For
                            End If
                            If Me.m_Layers(I).ParentVisible Then
                                Exit For
                            Else
                                bln_Visible = False
                                Exit For
                            End If

                        End If

                    Next
                    ' Outline text for entities that are not calc zones follows the contour flag,
                    ' but only when its layer left it visible.
                    If ID_Entity > 0 AndAlso Not CalcZones.isEntityACalcZone(ID_Entity) Then

                        If .TextCollection(M).EntityType = DrawData.EntityTypes.Outline Then
                            If bln_Visible = True Then
                                bln_Visible = ShowContours
                            End If

                        End If
                    End If

                    .TextCollection(M).Visible = bln_Visible
                Next
            End With

            With dd.CollectionPolyline
                For M As Integer = 0 To .NumberPolylineCollections - 1
                    bln_Visible = True
                    lastLayer = .PolylineCollection(M).LayerID
                    ID_Entity = .PolylineCollection(M).EntityID
                    For I As Integer = 0 To Me.m_Layers.Length - 1
                        If Me.m_Layers(I).ID = lastLayer Then
                            If Not Me.m_Layers(I).Visible Then
                                bln_Visible = False
                                Exit For
                            End If
                            If Me.m_Layers(I).ParentVisible Then
                                Exit For
                            Else
                                bln_Visible = False
                                Exit For
                            End If
                        End If

                    Next

                    ' Light coverage lines follow the calc-zone outline flag, and templates with
                    ' an entity id follow the template flag.
                    If .PolylineCollection(M).EntityType = DrawData.EntityTypes.LightCoverage AndAlso Not ShowCalcZoneOutlines Then
                        bln_Visible = False
                    End If

                    If .PolylineCollection(M).EntityID > 0 AndAlso .PolylineCollection(M).EntityType = DrawData.EntityTypes.Template AndAlso Not ShowLuminaireTemplates Then
                        bln_Visible = False
                    End If

                    If ID_Entity > 0 AndAlso Not CalcZones.isEntityACalcZone(ID_Entity) Then

                        If .PolylineCollection(M).EntityType = DrawData.EntityTypes.Outline Then
                            If bln_Visible = True Then
                                bln_Visible = ShowContours
                            End If
                        End If
                    End If


                    .PolylineCollection(M).Visible = bln_Visible
                Next
            End With
            With dd.CollectionPolygon
                Dim p As UDT_PolygonCollection.type_PolygonCollection
                For M As Integer = 0 To .NumberPolygonCollections - 1
                    p = dd.CollectionPolygon.PolygonCollection(M)
                    bln_Visible = True
                    For I As Integer = 0 To Me.m_Layers.Length - 1
                        If Me.m_Layers(I).ID = p.LayerID Then
                            If Not Me.m_Layers(I).Visible Then
                                bln_Visible = False
                                Exit For
                            End If
                            If Me.m_Layers(I).ParentVisible Then
                                Exit For
                            Else
                                bln_Visible = False
                                Exit For
                            End If
                        End If
                    Next



                    ' For polygons with an entity id, light coverage follows the calc-zone outline
                    ' flag, statistical layers the statistic outline flag, and mask zones the mask
                    ' flag.
                    If p.EntityID > 0 Then
                        If p.EntityType = DrawData.EntityTypes.LightCoverage AndAlso Not ShowCalcZoneOutlines Then
                            bln_Visible = False
                        ElseIf p.LayerType = DrawData.LayerTypes.StatisticalLayer AndAlso Not Me.ShowStatOutlines Then
                            bln_Visible = False
                        ElseIf p.EntityType = DrawData.EntityTypes.MaskZone AndAlso Not ShowMasks Then
                            bln_Visible = False
                        End If
                    End If

                    p.Visible = bln_Visible
                Next
            End With
            With dd.CollectionImage
                For M As Integer = 0 To .NumberImageCollections - 1
                    bln_Visible = True
                    lastLayer = .ImageCollection(M).LayerID
                    For I As Integer = 0 To Me.m_Layers.Length - 1
                        If Me.m_Layers(I).ID = lastLayer Then
                            If Not Me.m_Layers(I).Visible Then
                                bln_Visible = False
                                Exit For
                            End If
                            If Me.m_Layers(I).ParentVisible Then
                                Exit For
                            Else
                                bln_Visible = False
                                Exit For
                            End If

                        End If

                    Next
                    .ImageCollection(M).Visible = bln_Visible
                Next
            End With


            ' Webs and labels are reapplied after the layer pass so their own flags win, and the
            ' bounds are invalidated because the next update measures only what is visible.
            Me.UpdateLuminairePhotomWeb(DrawData)
            Me.UpdateLuminaireLabels(Me.DrawData)
            DrawData.InvalidateGeometryBounds()
        End Sub


        ''' <summary>
        ''' Photometric web polylines are shown only when their layer is visible and the web flag is
        ''' on; the last layer looked up is cached, so runs of entries on one layer skip the search.
        ''' </summary>
        Public Sub UpdateLuminairePhotomWeb(dd As DrawData)
            Dim lastLayer As Integer = 0, layerVisible As Boolean
            With dd.CollectionPolyline
                For ix As Integer = 0 To .NumberPolylineCollections - 1
                    With .PolylineCollection(ix)
                        If .EntityType = DrawData.EntityTypes.LuminairePolar Then
                            If .LayerID <> lastLayer Then
                                For I As Integer = 0 To Me.m_Layers.Length - 1
                                    If Me.m_Layers(I).ID = .LayerID Then
                                        lastLayer = Me.m_Layers(I).ID : layerVisible = Me.m_Layers(I).Visible
                                    End If
                                Next
                            End If
                            .Visible = layerVisible And m_ShowPhotometricWeb

                        End If
                    End With

                Next
            End With
        End Sub
        ''' <summary>
        ''' 3D text follows its layer's visibility and the luminaire label flag, with the same
        ''' last-layer cache.
        ''' </summary>
        Public Sub UpdateLuminaireLabels(dd As DrawData)
            Dim lastLayer As Integer = 0, layerVisible As Boolean
            With dd.CollectionText

                For ix As Integer = 0 To .NumberTextCollections - 1
                    With .TextCollection(ix)
                        If .is3DText Then
                            If .LayerID <> lastLayer Then
                                For I As Integer = 0 To Me.m_Layers.Length - 1
                                    If Me.m_Layers(I).ID = .LayerID Then
                                        lastLayer = Me.m_Layers(I).ID : layerVisible = Me.m_Layers(I).Visible
                                    End If
                                Next

                            End If

                            .Visible = layerVisible And m_ShowLuminaireLabels

                        End If
                    End With

                Next

            End With
        End Sub
        ''' <summary>
        ''' Sizes applied by the last font update; UpdateFontSizes skips its work while all three
        ''' still match.
        ''' </summary>
        Private last_CalcPointFontSize As Single = 0
        Private last_LumLabelFontSize As Single = 0
        Private last_AxisFontSize As Single = 0

        ''' <summary>
        ''' Rescales labels so they keep a readable size on screen: when the drawing is shrunk to
        ''' the item, text is enlarged by the inverse of viewPortScale. It runs only when a stored
        ''' size differs from the last applied one, or after Rebuild or a caller zeroes the calc
        ''' point value.
        ''' </summary>
        Public Sub UpdateFontSizes(dd As DrawData, Optional Rebuild As Boolean = False)

            'The following code changes the font sizes of the call point labels based on the size of the illustration when rendered.
            If Rebuild Then
                Me.last_CalcPointFontSize = 0
            End If
            If m_CalcPointFontSize <> last_CalcPointFontSize OrElse m_LumLabelFontSize <> last_LumLabelFontSize OrElse _
                m_AxisFontSize <> last_AxisFontSize Then
                If m_MaxExtents > 0 And Not Single.IsInfinity(viewPortScale) Then
                    textScale = 1
                    ' With width 500, extent 100 and internal scale 20 the drawing is shown at
                    ' 0.25, so text is scaled by 4 and an 8.5 calc label is set to 34 internally,
                    ' which appears at 8.5 on screen.
                    viewPortScale = CSng(Me.m_Width / (m_MaxExtents * internalScale))

                    If Not updatingForExport Then
                        textExportScale = viewPortScale
                    End If
                    If viewPortScale < 1 And Not Me.isRendering Then
                        textScale = 1 / viewPortScale
                    Else
                        textScale = 1
                    End If
                    ' Geometry smaller than 25 units uses the inverse scale enlarged by 1.3, even
                    ' during rendering.
                    If m_MaxExtents < 25 Then textScale = 1 / viewPortScale * 1.3
                    Dim SizeF As SizeF
                    With dd.CollectionText
                        For I As Integer = 0 To .NumberTextCollections - 1
                            With .TextCollection(I)
                                If .EntityType = DrawData.EntityTypes.CallPoint OrElse _
                            .EntityType = DrawData.EntityTypes.Outline Then
                                    dd.CollectionText.SetFontSize(I, m_CalcPointFontSize * textScale)
                                    If .EntityType = DrawData.EntityTypes.CallPoint Then
                                        If .TextvAlign = Enums.VerticalAlignments.vtTop Then
                                            ' Calc point labels aligned to the top move up by
                                            ' their size plus 10, and left-aligned ones move left
                                            ' by their measured width plus 7 plus the font size,
                                            ' keeping the text clear of the point.
                                            .l_2DOffsetY = -(m_CalcPointFontSize * textScale + 10)
                                        End If
                                        If .TextAlign = Enums.TextAlignments.taLeft Then
                                            SizeF = Me._labelGraphics.MeasureString(.s_Text(0).Trim, .TextFont)
                                            .l_2DOffsetX = -(SizeF.Width + 7 + m_CalcPointFontSize)
                                        End If
                                    End If
                                ElseIf .EntityType = DrawData.EntityTypes.LumLabel Then
                                    dd.CollectionText.SetFontSize(I, m_LumLabelFontSize * textScale)
                                ElseIf .EntityType = DrawData.EntityTypes.AxisLine Then
                                    dd.CollectionText.SetFontSize(I, m_AxisFontSize * textScale)
                                End If
                            End With
                        Next
                    End With

                    ' Point markers are resized with the same scale as their labels.
                    dd.CollectionPoint.UpdatePointSize(m_CalcPointFontSize, textScale)
                    last_LumLabelFontSize = m_LumLabelFontSize
                    last_CalcPointFontSize = m_CalcPointFontSize
                    last_AxisFontSize = m_AxisFontSize
                End If
            End If
        End Sub
        ''' <summary>
        ''' Draws the scale caption above the item and a ruler that brackets the current width
        ''' between two standard scales, and records the nearer scale in m_ClosestScaleMatch for the
        ''' next size update to adopt.
        ''' </summary>
        Public Sub DrawScalingRuler(g As Graphics)
            ' The label size is divided by the surface zoom: 12 pixels at zoom 1, 6 at zoom 2.
            Dim textsize As Integer = CInt(12 * (1 / Me.DesignSurface.Zoom))
            Dim font As New Font("Verdana", textsize, FontStyle.Bold, GraphicsUnit.Pixel)

            Dim fontBold As Font = font
            Dim sf As New StringFormat
            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center

            Dim selectColor As Color = Me.DesignSurface.DrawingHelper.GetSelectionColor(DrawGDIHelper.colorTypes.Selected)
            Dim sep As String = Chr(34)
            Dim uom As String = "ft"
            If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                sep = ""
                uom = ""
            End If

            Dim t As String = "Scale: " & Me.m_ScaleFromText & sep & " = "
            Dim myColor As Color = DesignSurface.DrawingHelper.GetSelectionColor(DrawGDIHelper.colorTypes.Selected)

            Dim Size As SizeF = g.MeasureString(t, font, New PointF(0, 0), sf)
            Dim r As New Rectangle(CInt(Me.X + 1), CInt(Me.Y - (Size.Height + 8)), CInt(Size.Width + 10), CInt(Size.Height + 4))
            DesignSurface.DrawingHelper.DrawRoundedRectangle(g, r, myColor, 1, myColor, myColor, False, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
            g.DrawString(t, font, Brushes.White, r, sf)

            Try

                Dim vals() As String = DesignSurface.Surface.GetArchScaleToValues
                Dim iw As Single = 0
                Dim iw_l As Single = 0
                Dim textf_height As Single = font.Height + 4
                Dim imgWidth As Single = CSng(m_Width)
                Dim bounds As New Rectangle(CInt(Me.X - 1), CInt(Me.Y - (textf_height + 3)), CInt(m_Width), CInt(textf_height))
                Dim IsDone As Boolean = False

                Dim ScaleFactor As Single = 0.96
                Dim ScaleExtent As Single
                Dim scaleToPixel As Single = DesignSurface.Surface.GetScaleToPixel_H(m_ScaleFrom)
                ScaleExtent = m_MaxExtents
                Dim x As Single = ScaleExtent / (imgWidth / 96)

                Dim AbsScale As Single = m_ScaleToNoZoom

                Dim blackPen As Pen
                Dim RedPen As Pen
                If DesignSurface.Surface.UnitOfMeasure = Enums.UOMs.Metric Then
                    x = CSng(x * 25.4)
                    AbsScale = CSng(AbsScale * 25.4)

                End If

                ' Walks from the largest standard scale down; iw is the width the item would have
                ' at that scale, measured against the width of the last update. With no-zoom scale
                ' 20, last width 480, a current width of 500 and values 16, 20 and 32: 32 gives
                ' 300 and 20 gives 480, both within 500, and 16 gives 600, which brackets the
                ' width between 20 and 16.
                For I As Integer = vals.Length - 1 To 0 Step -1
                    Dim layerwidth As Single = Me.m_LastWidth
                    iw = AbsScale / CDbl(vals(I)) * layerwidth
                    If iw > bounds.Width Then
                        If Me.CropData.isCropped Then
                            layerwidth = CropData.rect.Width / Me.m_LastWidth * Me.m_LastWidth
                            iw = AbsScale / CDbl(vals(I)) * layerwidth
                        End If
                        Dim J As Integer = I + 1
                        Dim I2 As Integer = I
                        Dim maxTextWidth As Single = CDbl(vals(J)) - x
                        Dim maxWidth2 As Integer = CInt(x - CDbl(vals(I)))
                        Dim startPercent As Single = 1
                        Dim percentOfCurrSpaces As Single = CSng(vals(J) / CDbl(vals(I)))
                        Dim percentDiff As Single = startPercent + ((percentOfCurrSpaces) - startPercent) / 2
                        Dim currNum As Single = CSng(x / CDbl(vals(I)))
                        Dim midpoint As Single = iw_l + ((iw) - iw_l) / 2
                        ' Compares the current width with the midpoint of the bracket: in the
                        ' example the midpoint is 540, so 500 picks 20, while dragging to 560
                        ' would pick 16; the chosen value's label is drawn in bold.
                        If imgWidth > midpoint Then
                            Me.m_ClosestScaleMatch = vals(I2)
                            font = New Font("Verdana", textsize, FontStyle.Regular, GraphicsUnit.Pixel)
                            fontBold = New Font("Verdana", textsize, FontStyle.Bold, GraphicsUnit.Pixel)
                        Else
                            Me.m_ClosestScaleMatch = vals(J)
                            font = New Font("Verdana", textsize, FontStyle.Bold, GraphicsUnit.Pixel)
                            fontBold = New Font("Verdana", textsize, FontStyle.Regular, GraphicsUnit.Pixel)
                        End If

                        t = vals(J) & uom
                        Size = g.MeasureString(t, New Font("Verdana", textsize, FontStyle.Regular, GraphicsUnit.Pixel), New PointF(0, 0), sf)
                        Size.Width = Size.Width + 16
                        r = New Rectangle(CInt(Me.X + iw_l - (Size.Width / 2) - 4), CInt(Me.Y + 2), CInt(Size.Width + 10), CInt(Size.Height + 4))
                        DesignSurface.DrawingHelper.DrawRoundedRectangle(g, r, myColor, 1, myColor, myColor, False, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
                        g.DrawString(t, font, Brushes.White, r, sf)


                        t = vals(I2) & uom
                        Size = g.MeasureString(t, New Font("Verdana", textsize, FontStyle.Regular, GraphicsUnit.Pixel), New PointF(0, 0), sf)
                        Size.Width = Size.Width + 16
                        r = New Rectangle(CInt(Me.X + iw - (Size.Width / 2) - 4), CInt(Me.Y + 1), CInt(Size.Width + 10), CInt(Size.Height + 4))
                        DesignSurface.DrawingHelper.DrawRoundedRectangle(g, r, myColor, 1, myColor, myColor, False, System.Drawing.Drawing2D.LinearGradientMode.Horizontal)
                        g.DrawString(t, fontBold, Brushes.White, r, sf)

                        IsDone = True

                    End If

                    If IsDone Then Exit For
                    iw_l = iw

                Next

                blackPen = DesignSurface.DrawingHelper.SelectionPen(DesignSurface.DrawingHelper.GetSelectionColor(DrawGDIHelper.colorTypes.Selected), 1, 2)
                RedPen = New Pen(DesignSurface.DrawingHelper.GetSelectionColor(DrawGDIHelper.colorTypes.Selected), 2)
                ' The ruler line runs from the item's left edge to the smaller scale's width, with
                ' ticks at both bracketing widths.
                g.DrawLine(blackPen, Me.X - 1, Me.Y - 2, Me.X + iw + 1, Me.Y - 2)

                g.DrawLine(RedPen, Me.X + iw + 1, Me.Y - 3, Me.X + iw + 1, Me.Y + 2)
                g.DrawLine(RedPen, Me.X + iw_l + 1, Me.Y - 3, Me.X + iw_l + 1, Me.Y + 2)


            Catch ex As Exception
                Me.m_ErrorText = "Illustration error: " & ex.Message & vbCrLf & "Source: DrawScalingRuler()"
            End Try

            Me.IsResizing = True
        End Sub
        Private updatingForExport As Boolean = False
        ''' <summary>
        ''' Switches the item into CAD export mode: the drawing is set to the export viewport scale,
        ''' text enlargement is suppressed, fonts are rebuilt, and bitmap mode is turned off before
        ''' a zoom update. SetSurfaceToScreen is the matching step that undoes the scale change.
        ''' </summary>
        Public Sub SetSurfaceToCADRender()
            updatingForExport = True
            Me.shouldRender = Me.RenderModeNoAction = RenderModes.RenderToBitmap
            Me.isRendering = True
            Me.viewPortScale = CSng(Me.m_Width / (m_MaxExtents) * 1.041602)

            Me.internalScale = Me.viewPortScale

            Me.last_CalcPointFontSize = 0
            Me.RenderModeNoAction = RenderModes.DrawToScreen
            Me.UpdateFontSizes(Me.DrawData)
            Me.UpdateViewSystem(False, ScaleModes.fromZoom)
            updatingForExport = False
        End Sub
        ''' <summary>
        ''' Restores screen drawing after an export: the default internal scale comes back,
        ''' viewPortScale and DrawData's scale factor follow from it, and fonts are rebuilt before a
        ''' zoom update.
        ''' </summary>
        Public Sub SetSurfaceToScreen()
            Me.isRendering = False


            Me.internalScale = Me.defInternalScale
            Me.viewPortScale = CSng(Me.m_Width / ((m_MaxExtents) * (internalScale)))


            Me.DrawData.ViewSystem3D.ScaleFactor = Me.internalScale
            Me.RenderModeNoAction = RenderModes.DrawToScreen
            Me.UpdateFontSizes(Me.DrawData, True)
            Me.UpdateViewSystem(False, ScaleModes.fromZoom)
        End Sub
        ''' <summary>
        ''' Prints as vectors whatever the mode: bitmap mode is switched off for a quiet zoom update
        ''' and restored at the end, without a new bitmap render.
        ''' </summary>
        Public Overrides Sub Print(g As Graphics)

            Dim wasBitmapMode As Boolean = Me.RenderModeNoAction = RenderModes.RenderToBitmap
            If wasBitmapMode Then
                Me.RenderModeNoAction = RenderModes.DrawToScreen
                UpdateViewSystem(False, ScaleModes.fromZoom, False)
            End If

            Dim boundsAdjust As Integer = 0

            ' Same ratio as viewPortScale, computed fresh so printing works after an export
            ' changed the internal scale; the drawing is offset by the crop's corner so the
            ' cropped part lands at the item's position.
            Dim pScale As Double = Me.m_Width / (Me.m_MaxExtents * Me.internalScale)
            Me.DrawData.Draw(g, m_X - Me.CropData.rect.X - boundsAdjust, m_Y - Me.CropData.rect.Y - boundsAdjust, False, False, CSng(pScale), False, Me.CropData.isCropped, Me.CropData.rect, Me.DesignSurface.EnableDrawingLayers, Me.DesignSurface.Layers)

            If m_BorderStyle <> Enums.BorderStyles.None Then
                g.DrawRectangle(New Pen(m_BorderColor, _
                    CType(m_BorderStyle, Integer)), X, Y, CSng(Width), CSng(Height))
            End If

            Dim Enumerator As GraphicObjectCollection.GraphicObjectEnumerator
            Enumerator = ObjectCollection.GetEnumerator
            Do While Enumerator.MoveNext
                Enumerator.Current.Print(g)
            Loop
            DrawCropSections(g)

            If wasBitmapMode Then
                Me.RenderModeNoAction = RenderModes.RenderToBitmap
            End If
        End Sub

        ''' <summary>
        ''' Paints the illustration as vectors or as the cached bitmap, then the crop markers,
        ''' border, docked title label, children, an "Updating view..." badge and, while the item is
        ''' being resized, the scale ruler. A resize noticed at the start of a paint only recomputes
        ''' the view and requests another paint.
        ''' </summary>
        Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
            Me.isLoading = False
            Dim doThreadDraw As Boolean = False
            Dim bounds As New Rectangle(CInt(X), CInt(Y), CInt(Width), CInt(Height))
            ' The paint is spent refitting the view to the new size and notifying the editor;
            ' drawing resumes on the repaint requested here.
            If m_Resizing Then
                m_Resizing = False
                m_Bounce = False

                Me.UpdateViewSystem(True, ScaleModes.fromSize)
                Me.UpdateDrawData(g)
                Me.DesignSurface.Invalidate()
                DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.objectUpdated, Me, "Illustration resized", False))
                Exit Sub
            End If
            If Me.IsFocused AndAlso m_Bounce AndAlso Not DesignSurface.IsMouseButtonDown AndAlso _
                Me.DesignSurface.Cursor <> Cursors.NoMove2D Then
                m_Resizing = True
                m_Bounce = False

                m_Resizing = False
            ElseIf Me.DesignSurface.IsMouseResizing Then
                ' Marks that a mouse resize is under way.
                m_Bounce = True
            ElseIf Me.m_Invalidated Then

                m_Resizing = True
                m_Bounce = False
                m_Resizing = False
            End If
            Dim IsMouseButtonDown As Boolean = Me.DesignSurface.IsMouseButtonDown

            If RenderModeNoAction = RenderModes.DrawToScreen Then
                If Me.m_HadValidIllustration = True Then
                    Me.m_ErrorText = ""

                    Try
                        ' After a size update, or while the surface is zooming or drawing outside
                        ' the view, the vectors are drawn with DrawData's thread option and the
                        ' next paint draws normally.
                        If lastUpdateType = ScaleModes.fromSize Or Me.DesignSurface.DragType = CYRINO.DesignSurface.DesignSurface.DragTypes.Zoom Or DesignSurface.ZoomIsWaitingForComplete Or Not Me.DesignSurface.DrawOnlyInView Then

                            isLoading = True
                            doThreadDraw = True
                            lastUpdateType = ScaleModes.fromZoom
                        End If
                        Dim boundsAdjust As Integer = 0
                        Dim maxExtentsValue As Single = m_MaxExtents
                        Dim maxScaleN As Single = maxInternalScale
                        Dim r As New Rectangle
                        If Me.CropData.isCropped Then

                            ' The crop clip is scaled into the internal drawing with the same
                            ' factor as in UpdateViewSystem.
                            Dim factr As Double = (m_MaxExtents / (m_Width) * internalScale)
                            CropData.ScaleFactor = factr * internalScale

                            r = New Rectangle(CropData.rect.X * factr, CropData.rect.Y * factr, CropData.rect.Width * factr, CropData.rect.Height * factr)
                        End If

                        Me.DrawData.Draw(g, m_X - Me.CropData.rect.X - boundsAdjust, m_Y - Me.CropData.rect.Y - boundsAdjust, False, doThreadDraw, viewPortScale, False, Me.CropData.isCropped, r, Me.DesignSurface.EnableDrawingLayers, Me.DesignSurface.Layers)

                    Catch ex As Exception
                        m_ErrorText = "Illustration could not be drawn. " & ex.Message
                        Me.m_ScaleText = "(Not to Scale)"
                        ' Drawing errors are shown in red over the bounds only after the first
                        ' update, so a new item does not flash an error.
                        If m_HasUpdated Then
                            Dim sf As StringFormat = New StringFormat
                            sf.Alignment = StringAlignment.Center
                            sf.LineAlignment = StringAlignment.Center
                            g.DrawString(m_ErrorText, SystemFonts.DefaultFont, Brushes.Red, Me.Bounds, sf)
                            g.DrawRectangle(New Pen(Color.Red, 1), Me.Bounds)
                        End If
                    End Try
                    m_Updating = False
                End If
            Else
                If Not m_Image Is Nothing Then
                    Dim b1 As Rectangle = Me.Bounds
                    Dim b2 As Rectangle = Me.Bounds
                    Dim zoom As Single = Me.DesignSurface.Zoom
                    Dim rect As New Rectangle(0, 0, b1.Width * zoom, b1.Height * zoom)

                    ' While the surface is zooming or after a size update, a checkerboard is laid
                    ' over the bounds when the surface is not updating.
                    If (lastUpdateType = ScaleModes.fromSize Or Me.DesignSurface.DragType = CYRINO.DesignSurface.DesignSurface.DragTypes.Zoom Or DesignSurface.ZoomIsWaitingForComplete Or Not Me.DesignSurface.DrawOnlyInView) Then
                        If Not Me.DesignSurface.IsUpdating Then
                            lastUpdateType = ScaleModes.fromZoom
                            Dim b As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LargeCheckerBoard, Color.FromArgb(80, Color.Black), Color.FromArgb(80, Color.Gray))
                            g.FillRectangle(b, Me.GetBounds)

                        End If
                        isLoading = True
                    Else
                        Dim iview As New Rectangle(0, 0, Me.m_Image.Width, Me.m_Image.Height)
                    End If

                    Dim BoundsAdjustment As Integer = 6
                    Dim x As Integer = (DesignSurface.SurfaceBounds.X * DesignSurface.Zoom * 0.96) + ((Me.X - BoundsAdjustment) * Me.DesignSurface.Zoom)
                    Dim y As Integer = (DesignSurface.SurfaceBounds.Y * DesignSurface.Zoom * 0.96) + ((Me.Y - BoundsAdjustment) * Me.DesignSurface.Zoom)
                    Dim w As Integer = CInt(Me.Width * Me.DesignSurface.Zoom)
                    Dim h As Integer = CInt(Me.Height * Me.DesignSurface.Zoom)

                    ' The cached bitmap, including its 6-pixel margins, is stretched over the
                    ' crop-aware item bounds.
                    g.DrawImage(Me.m_Image, Me.X, Me.Y, CInt(Me.Width), CInt(Me.Height))
                    Me.m_IsWaiting = False

                ElseIf Not (Me.m_Updating Or Me.m_IsWaiting) AndAlso m_ErrorText <> "" And m_HasUpdated Then

                    Dim sf As StringFormat = New StringFormat
                    sf.Alignment = StringAlignment.Center
                    sf.LineAlignment = StringAlignment.Center

                    'This removes the red box when the graphic is being updated.
                    g.DrawString(m_ErrorText, SystemFonts.DefaultFont, Brushes.Red, Me.Bounds, sf)
                    g.DrawRectangle(New Pen(Color.Red, 1), Me.Bounds)

                End If
            End If
            ' Until the first update finishes, a 32 by 32 refresh icon marks the centre of the
            ' item.
            If Not m_HasUpdated Then
                Dim r As New Rectangle(CInt(bounds.X + ((bounds.Width / 2) - 16)), CInt(bounds.Y + ((bounds.Height / 2) - 16)), 32, 32)
                g.DrawImage(My.Resources.Refresh, r)
                g.DrawRectangle(New Pen(Color.LightGray, 1), Me.Bounds)
            End If
            DrawCropSections(g)
            If m_BorderStyle <> Enums.BorderStyles.None Then
                g.DrawRectangle(New Pen(m_BorderColor, _
                    CType(m_BorderStyle, Integer)), X, Y, CSng(Width), CSng(Height))
            End If

            ' Docks the title label 5 pixels outside the chosen edge; for BottomCenter on an item
            ' at 100, 100 sized 400 by 300, a 120-wide label goes to 240, 405. None leaves the
            ' label where it is, and no docking happens during export rendering.
            Dim label As IllustratationGraphicLabel = Me.ObjectCollection(0)
            If Not label Is Nothing AndAlso Not Me.isRendering Then
                If m_TitleDock = TitleDocks.BottomCenter Then
                    label.Y = CSng(Me.Y + Me.Height + 5)
                    label.X = CSng(Me.X + Me.Width / 2 - label.Width / 2)

                ElseIf m_TitleDock = TitleDocks.BottomLeft Then
                    label.Y = CSng(Me.Y + Me.Height + 5)
                    label.X = Me.X

                ElseIf m_TitleDock = TitleDocks.BottomRight Then
                    label.Y = CSng(Me.Y + Me.Height + 5)
                    label.X = CSng(Me.X + (Me.Width - label.Width))


                ElseIf m_TitleDock = TitleDocks.TopCenter Then
                    label.Y = CSng(Me.Y - label.Height - 5)
                    label.X = CSng(Me.X + Me.Width / 2 - label.Width / 2)

                ElseIf m_TitleDock = TitleDocks.TopLeft Then
                    label.Y = CSng(Me.Y - label.Height - 5)
                    label.X = Me.X

                ElseIf m_TitleDock = TitleDocks.TopRight Then
                    label.Y = CSng(Me.Y - label.Height - 5)
                    label.X = CSng(Me.X + (Me.Width - label.Width))

                End If
            End If
            Me.ObjectCollection.DrawObjects(g)
            ' The badge shows while a load or update holds m_Updating or the zoom debounce is
            ' running.
            If m_Updating Or bTrmRunning Then
                Dim t As String = "Updating view..."
                Dim sf As StringFormat = New StringFormat
                sf.Alignment = StringAlignment.Center
                sf.LineAlignment = StringAlignment.Center
                Dim txtSize As SizeF = g.MeasureString(t, SystemFonts.CaptionFont, New PointF(0, 0), sf)
                Dim rect As New Rectangle(CInt(Me.X + 10), CInt(Me.Y + 10), _
                CInt(txtSize.Width + 10), CInt(txtSize.Height + 10))
                DesignSurface.DrawingHelper.DrawRoundedRectangle(g, rect, _
                 SystemColors.ControlDarkDark, 1, SystemColors.ControlDarkDark, SystemColors.ControlDark, True, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
                g.DrawString(t, SystemFonts.CaptionFont, Brushes.White, rect, sf)

            End If
            ' The ruler is drawn only for the selected, focused item being resized, and only when
            ' it has a scale that is shown.
            If Me.DesignSurface.IsMouseResizing And Me.DesignSurface.SelectedObject Is Me Then
                Me.IsResizing = True

                If Me.IsFocused And m_ShowScale And m_HasScale Then
                    DrawScalingRuler(g)
                End If
            End If

        End Sub
    End Class
End Namespace
