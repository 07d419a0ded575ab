' Base for the collections that DrawData holds: it keeps counters, a view system, crop data and a
' pen and brush for subclasses, which supply ItemCount and Draw. Setting ViewSystem3D stores the
' value and then calls the overridable SetViewSystem3D hook, and both UpdateViewSystem3D overloads
' do nothing unless a subclass overrides them. Shared helpers turn line styles into dash patterns,
' convert units and Win32 colors, test points against a rectangle, and map drawing coordinates to
' the screen through the view system's VPCenter and ScaleFactor.
Imports CYRINO.GraphicObjects

Namespace DesignSurface.Drawing
    <Serializable()> Public MustInherit Class UDT_BaseCollection
        Protected ml_NumberCollections As Integer 'number of total polylines
        Protected ml_CurrentCollection As Integer 'number of active polylines
        Protected mudt_ViewSystem As New ViewSystem
        <NonSerialized()> Protected myPen As New Pen(Color.Black, 1) 'drawing pen
        <NonSerialized()> Protected myBrush As New SolidBrush(Color.LightBlue) ' drawing brush
        Protected m_CropData As Common.cropData

        Public MustOverride Function ItemCount() As Integer

        Public MustOverride Sub Draw(ByVal g As System.Drawing.Graphics, ByVal isCropped As Boolean, ByVal cropRect As Rectangle, ByVal EnableDrawingLayers As Boolean, ByVal Layers As VSLLayers)

        Public Enum LineStyles
            lsSolid
            lsBorder
            lsCenter
            lsDashDot
            lsDashed
            lsDivide
            lsDot
            lsHidden
            lsPhantom
            lsWideDot
            Mixed
        End Enum

        ''' <summary>
        ''' Changes and returns the pen passed in. GDI+ multiplies dash lengths by the pen width, so
        ''' dividing by the width here makes each length its pattern value times 100 / scaleFactor
        ''' whatever the width: with lsDashed, width 2 and scaleFactor 1, scale is 50, the pattern
        ''' is {2400, 600}, and the dash and gap come out at 4800 and 1200 units. A zero width or
        ''' scaleFactor divides by zero, and Mixed matches no case, leaving the pen as it was.
        ''' </summary>
        Public Function SetPenStyle(ByVal myPen As System.Drawing.Pen, ByVal style As LineStyles, ByVal scaleFactor As Double) As Pen
            Dim scale As Single = 100.0F / myPen.Width / scaleFactor
            Select Case style
                Case LineStyles.lsBorder
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom

                    myPen.DashPattern = New Single() {38 * scale, 13 * scale, 38 * scale, 13 * scale, 13 * scale, 13 * scale}
                Case LineStyles.lsCenter
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                    myPen.DashPattern = New Single() {64 * scale, 22 * scale, 22 * scale, 22 * scale}
                Case LineStyles.lsDashDot
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
                    myPen.DashPattern = New Single() {48 * scale, 12 * scale, 12 * scale, 12 * scale}
                Case LineStyles.lsDashed
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                    myPen.DashPattern = New Single() {48 * scale, 12 * scale}
                Case LineStyles.lsDivide
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot
                    myPen.DashPattern = New Single() {72 * scale, 12 * scale, 12 * scale, 12 * scale, 12 * scale, 12 * scale}
                Case LineStyles.lsDot
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
                    myPen.DashPattern = New Single() {12 * scale, 24 * scale}
                Case LineStyles.lsHidden
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
                    myPen.DashPattern = New Single() {24 * scale, 12 * scale}
                Case LineStyles.lsPhantom
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDotDot
                    myPen.DashPattern = New Single() {72 * scale, 12 * scale, 24 * scale, 12 * scale, 24 * scale, 12 * scale}
                Case LineStyles.lsSolid
                    myPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
            End Select

            Return myPen
        End Function


        ''' <summary>
        ''' The setter stores the value before calling SetViewSystem3D, so overrides already see the
        ''' new view system.
        ''' </summary>
        Public Overridable Property ViewSystem3D() As ViewSystem
            Get
                Return mudt_ViewSystem
            End Get
            Set(ByVal Value As ViewSystem)
                mudt_ViewSystem = Value
                SetViewSystem3D()
            End Set
        End Property

        Public Overridable Sub SetViewSystem3D()

        End Sub
        ''' <summary>
        ''' Both overloads are empty here; DrawData calls the second one on its polyline and polygon
        ''' collections.
        ''' </summary>
        Public Overridable Sub UpdateViewSystem3D(ByVal ClippingRegion As Rectangle)

        End Sub
        Public Overridable Sub UpdateViewSystem3D(ByVal ClippingRegion As Rectangle, ByVal textCol As UDT_TextCollection)

        End Sub
        Public Overridable Property CropData() As Common.cropData
            Get
                ' return the property value
                Return m_CropData
            End Get
            Set(ByVal Value As Common.cropData)
                m_CropData = Value
            End Set
        End Property

        ''' <summary>
        ''' obj must not be Nothing; the conversion is done by its design surface.
        ''' </summary>
        Public Function ScaleFromUnits(ByVal val As Double, ByVal obj As GraphicObject) As Double
            Return obj.DesignSurface.Surface.GetScaleToPixel_H(val)
        End Function
        ''' <summary>
        ''' Multiplies each component by 200, so (1, 2, 0) becomes (200, 400, 0).
        ''' </summary>
        Public Function ScaleFromUnits2(ByVal val As type_3D) As type_3D

            val.X *= 200
            val.Y *= 200
            val.Z *= 200

            Return val
        End Function
        ''' <summary>
        ''' Reads the value as a Win32 COLORREF with red in the low byte, so 255 gives red; the Long
        ''' is narrowed to Integer on the way, and a value outside Integer range throws
        ''' OverflowException.
        ''' </summary>
        Public Function ColorFromLong(ByVal longColor As Long) As Color

            Return System.Drawing.ColorTranslator.FromWin32(longColor)


        End Function
        ''' <summary>
        ''' Edges count as outside because every test is strict: with bounds (0, 0, 100, 50), the
        ''' point (100, 10) gives False, as does any point that fails a test, since the function
        ''' then ends without a Return.
        ''' </summary>
        Public Function PointIsInBounds(ByVal pt As POINTAPI, ByVal bounds As Rectangle) As Boolean

            If pt.X > bounds.Left And pt.X < bounds.Right Then
                If pt.Y > bounds.Top And pt.Y < bounds.Bottom Then
                    Return True
                End If
            End If

        End Function

        ''' <summary>
        ''' Example: with VPCenter (40, 120) and scale 2, the point (10, 70) maps to (100, 100); the
        ''' sign flip on Y makes larger drawing Y values appear higher on screen.
        ''' </summary>
        Public Function MapToViewport(ByRef logicalPoint As POINTAPI, ByRef viewSystem As ViewSystem) As POINTAPI

            With viewSystem
                'use this function during draw to translate the coordinates from the real world to the
                'viewport. new X=(oldX + translationX) * mapping scale
                MapToViewport = New POINTAPI With {
                .X = (logicalPoint.X + viewSystem.VPCenter.X) * viewSystem.ScaleFactor,
                .Y = (logicalPoint.Y - viewSystem.VPCenter.Y) * -viewSystem.ScaleFactor
            }
                ' new Y=(oldY - translationY) * mapping scale *-1 'y axis is inverted on screen


            End With

        End Function

        ''' <summary>
        ''' Protected, so only subclasses can construct one.
        ''' </summary>
        Protected Sub New()
            MyBase.New()
        End Sub

        ''' <summary>Pens and brushes are not serialized; a loaded collection gets new ones.</summary>
        <Runtime.Serialization.OnDeserialized()> Private Sub RestoreTools(ByVal context As Runtime.Serialization.StreamingContext)
            myPen = New Pen(Color.Black, 1)
            myBrush = New SolidBrush(Color.LightBlue)
        End Sub

    End Class

End Namespace
