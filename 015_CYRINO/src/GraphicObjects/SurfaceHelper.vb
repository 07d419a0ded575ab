' Serves a design surface with unit conversion, grid snapping, measurement labels and an in-place
' text editor. Conversions rest on a fixed 96 pixels per standard unit. m_DistMult turns that unit
' into inches, feet, millimetres or metres for labels and distances, and GetDistanceAbbrev sets it
' as a side effect when UnitOfMeasure changes. SnapValue keeps the grid step both in standard
' units and in pixels, and FindSnap works on the pixel copy. SetTextEditor,
' RecalcTextEditorLocation and CancelTextEditor share IsTextEditing and a saved inner offset and
' drive the surface's TextBox1, TextBox2 and PanelEditor1, so an edit opened by SetTextEditor is
' committed or dropped by CancelTextEditor.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Math
Imports System.Globalization
Imports CYRINO.DesignSurface

Namespace GraphicObjects
    Public Class SurfaceHelper

        'This helper class is designed to help with scaling objects and text
        'and to provide accurate scaling for the design surface

        'CONSTRUCTORS
        '************************************************************************************************************
        Protected ds As DesignSurface.DesignSurface
        ''' <summary>
        ''' ds is the only link to the surface; the editor methods read and change its controls,
        ''' Zoom, SurfaceBounds and SelectedObject through it.
        ''' </summary>
        Public Sub New(ByVal MyDesignSurface As DesignSurface.DesignSurface)
            ds = MyDesignSurface
        End Sub

        'HELPER PROPERTIES
        '************************************************************************************************************
        Protected m_SnapValue As Integer = 12
        ''' <summary>
        ''' The grid step is kept twice, m_SnapValueFT in standard units and m_SnapValue in pixels;
        ''' the defaults agree, since 0.125 times 96 is 12.
        ''' </summary>
        Protected m_SnapValueFT As Single = 0.125
        Protected m_UseSnap As Boolean = True
        Protected m_AllowLayoutChanges As Boolean = True
        ''' <summary>
        ''' m_DistMult converts standard units into the current unit, and m_DistTag is the suffix
        ''' shown after values, Chr(34) being the inch mark.
        ''' </summary>
        Protected m_UOM As Enums.UOMs = Enums.UOMs.Inches    'Inches
        Protected m_DistMult As Single = 1
        Public m_DistTag As String = Chr(34)
        Protected m_SurfaceMargins As Rectangle
        ''' <summary>
        ''' Offset of the editor inside the object, saved by SetTextEditor so
        ''' RecalcTextEditorLocation can reapply it.
        ''' </summary>
        Protected m_lstInnerEditorPos As Point

        Public Overridable Property AllowLayoutChanges() As Boolean
            Get
                Return m_AllowLayoutChanges
            End Get
            Set(ByVal Value As Boolean)
                m_AllowLayoutChanges = Value
            End Set
        End Property

        Public Overridable Property InternalSurfaceMargins() As Rectangle
            Get
                Return m_SurfaceMargins
            End Get
            Set(ByVal Value As Rectangle)
                m_SurfaceMargins = Value
            End Set
        End Property

        Public Overridable Property SnapValue() As Single
            Get
                Return m_SnapValueFT
            End Get
            Set(ByVal Value As Single)
                ' Setting the snap updates both copies; the pixel result goes into an Integer
                ' field, so 0.1 gives 9.6 and then 10 pixels.
                Try
                    m_SnapValueFT = Value
                    m_SnapValue = GetScaleToPixel_H(Value)
                Catch ex As Exception

                End Try
            End Set
        End Property

        Public Overridable Property SnapToGrid() As Boolean
            Get
                Return m_UseSnap
            End Get
            Set(ByVal Value As Boolean)
                m_UseSnap = Value
            End Set
        End Property

        Public Property UnitOfMeasure() As Enums.UOMs
            Get
                Return m_UOM
            End Get
            Set(ByVal Value As Enums.UOMs)
                m_UOM = Value
                ' GetDistanceAbbrev also resets m_DistMult, so changing the unit changes all later
                ' labels and distances.
                m_DistTag = GetDistanceAbbrev(Value)
            End Set
        End Property

        Public Overridable Property DistanceMult() As Single
            Get
                Return m_DistMult
            End Get
            Set(ByVal Value As Single)
                m_DistMult = Value
            End Set
        End Property

        'HELPER METHODS
        '************************************************************************************************************
        Public IsTextEditing As Boolean = False
        ''' <summary>
        ''' Opens an editor over an object's text. The simple style reuses TextBox1 sized to the
        ''' text area, and the dialog style shows PanelEditor1 with TextBox2 and a title.
        ''' </summary>
        Public Sub SetTextEditor(ByVal obj As GraphicObject, ByVal txt As String, ByVal fnt As Font, ByVal InnerBounds As Rectangle, ByVal Align As Enums.TextAlignments, ByVal vAlign As Enums.VerticalAlignments, ByVal Orientation As Enums.TextOrientations, _
                                 Optional ByVal EditStyle As EditorTypes = EditorTypes.SimpleText, _
                                 Optional ByVal EditTitle As String = "", Optional ByVal EditorWidth As Integer = 200, Optional ByVal EditorHeight As Integer = 200, Optional ByVal EditorTop As Integer = 0)
            Dim lstBox As TextBox = ds.TextBox1
            IsTextEditing = True

            'Save for later use
            m_lstInnerEditorPos.X = InnerBounds.X
            m_lstInnerEditorPos.Y = InnerBounds.Y

            'Convert the inmer text bounds into real bounds, ZOOM and accounts for the inner area offset
            InnerBounds.X += (obj.X + ds.SurfaceBounds.X * 0.96) * ds.Zoom
            ' Both axes map the object-relative text area to control coordinates: object position
            ' plus surface offset times 0.96, all multiplied by Zoom, e.g. obj.Y 50,
            ' SurfaceBounds.Y 100 and Zoom 2 add (50 + 96) × 2 = 292 to Y.
            InnerBounds.Y += (obj.Y + ds.SurfaceBounds.Y * 0.96) * ds.Zoom

            ' A negative top is pulled back to 10 pixels, and a positive EditorTop then overrides
            ' the top entirely.
            If InnerBounds.Y < 0 Then InnerBounds.Y = 10

            If EditorTop > 0 Then InnerBounds.Y = EditorTop

            'Calc screen relative positioning
            If Orientation <> Enums.TextOrientations.Horizontal Then
                ' Rotated text gets a fixed-size editor whose right edge lines up with the text
                ' area's right edge, e.g. X 300 and width 120 with EditorWidth 200 give X 220; the
                ' dialog style is forced for it.
                Dim temp As Rectangle = InnerBounds
                InnerBounds.Width = EditorWidth
                InnerBounds.Height = EditorHeight
                InnerBounds.X = temp.X + temp.Width - EditorWidth
                EditStyle = EditorTypes.Dialog
            End If

            If EditStyle = EditorTypes.Dialog Then
                ' The dialog style edits in TextBox2, so the With block below configures it
                ' instead of TextBox1.
                lstBox = ds.TextBox2
                If EditTitle = "" Then EditTitle = "Edit Text"
            End If

            'Create and modify the text editor
            With lstBox
                .SuspendLayout()
                .BorderStyle = BorderStyle.None
                If Orientation <> Enums.TextOrientations.Horizontal Then .BorderStyle = BorderStyle.FixedSingle
                Select Case vAlign
                    Case Enums.VerticalAlignments.Near
                    Case Enums.VerticalAlignments.Center
                    Case Enums.VerticalAlignments.Far
                End Select
                Select Case Align
                    Case Enums.TextAlignments.Left
                        .TextAlign = HorizontalAlignment.Left
                    Case Enums.TextAlignments.Center
                        .TextAlign = HorizontalAlignment.Center
                    Case Enums.TextAlignments.Right
                        .TextAlign = HorizontalAlignment.Right
                End Select
                If EditStyle = EditorTypes.SimpleText Then
                    ' Only the simple editor takes the text bounds and font; the dialog places the
                    ' panel instead and leaves its text box as laid out inside it.
                    .Bounds = InnerBounds
                    .Font = fnt
                Else
                    ds.PanelEditor1.Bounds = InnerBounds
                    ds.PanelEditor1.BringToFront()
                    ds.PanelEditor1.Visible = True
                    ds.Label1.Text = EditTitle
                    ds.TextBox2.BorderStyle = BorderStyle.FixedSingle
                End If
                .Text = txt
                .ScrollBars = ScrollBars.None
                .Visible = True
                .BringToFront()
                .ResumeLayout()
                ' The caret goes after the last character before focus, so typing appends.
                .SelectionStart = .TextLength
                .Focus()
            End With
        End Sub

        ''' <summary>
        ''' Ends whichever editor is visible; unless Cancelled, its text goes to the selected
        ''' object's editor as a "text" command and the surface repaints, and errors from that
        ''' commit are swallowed so the editor still closes.
        ''' </summary>
        Public Sub CancelTextEditor(Optional ByVal Cancelled As Boolean = False)
            With ds.TextBox1
                If .Visible Then
                    If Cancelled = False Then
                        Try
                            ds.SelectedObject.Editor.Command("text", True, .Text)
                            ds.Objects.InvalidateObjects()
                            ds.ThrowPaintEvent()
                            ds.ThrowPaintEvent()
                        Catch ex As Exception

                        End Try
                    End If
                    ' Clearing and hiding happen on both commit and cancel.
                    .Text = ""
                    .Visible = False
                    ds.Focus()
                End If
            End With

            With ds.PanelEditor1
                If .Visible Then
                    If Cancelled = False Then
                        Try
                            ds.SelectedObject.Editor.Command("text", True, ds.TextBox2.Text)
                            ds.Objects.InvalidateObjects()
                            ds.ThrowPaintEvent()
                            ds.ThrowPaintEvent()
                        Catch ex As Exception

                        End Try
                    End If
                    .Text = ""
                    .Visible = False
                    ds.Focus()
                End If
                ' Hidden again even when it was not visible, so the panel ends hidden in every
                ' case before IsTextEditing drops to False.
                .Visible = False
            End With
            IsTextEditing = False
        End Sub

        Public Sub RecalcTextEditorLocation()
            'Re-calc the positioning of the text editor if shown
            If ds.TextBox1.Visible Then
                Dim newPt As Point
                ' Same mapping as SetTextEditor with the current Zoom and the saved inner offset;
                ' only TextBox1 is moved, the dialog panel is not.
                newPt.X = (ds.SelectedObject.X + ds.SurfaceBounds.X * 0.96) * ds.Zoom
                newPt.Y = (ds.SelectedObject.Y + ds.SurfaceBounds.Y * 0.96) * ds.Zoom
                newPt.X += m_lstInnerEditorPos.X
                newPt.Y += m_lstInnerEditorPos.Y
                ds.TextBox1.Location = newPt
            End If
        End Sub

        Public Enum EditorTypes
            SimpleText
            Dialog
        End Enum

        ''' <summary>
        ''' Returns the suffix for a unit and sets m_DistMult from inches: 1 for inches, 1/12 for
        ''' feet, 25.4 for mm, 0.0254 for metres; any other value gets the inch mark and leaves
        ''' m_DistMult as it was.
        ''' </summary>
        Public Function GetDistanceAbbrev(ByVal UOM As Enums.UOMs) As String
            Select Case UOM
                Case Enums.UOMs.Inches
                    m_DistMult = 1
                    Return Chr(34)
                Case Enums.UOMs.Feet
                    m_DistMult = 1 / 12
                    Return " ft"
                Case Enums.UOMs.Millimeters
                    m_DistMult = 25.4
                    Return " mm"
                Case Enums.UOMs.Meters
                    m_DistMult = 0.0254
                    Return " M"
            End Select
            'Default
            Return Chr(34)
        End Function

        ''' <summary>
        ''' Absolute difference, e.g. 3 and 7 give 4 in either order.
        ''' </summary>
        Public Function GetCoordDiff(ByVal c1 As Single, ByVal c2 As Single) As Single
            If c1 > c2 Then
                Return c1 - c2
            Else
                Return c2 - c1
            End If
        End Function

        Public Function GetDistanceInPixels(ByVal startPoint As Point, ByVal endPoint As Point) As Single
            ' Straight-line pixel distance; (0,0) to (3,4) gives 5.
            Return Math.Sqrt((Math.Abs(endPoint.X - startPoint.X) ^ 2) + (Math.Abs(endPoint.Y - startPoint.Y) ^ 2))
        End Function

        Public Function GetDistanceInUnits(ByVal startPoint As Point, ByVal endPoint As Point) As Single
            ' Pixels become standard units at 96 per unit and then the current unit, e.g. 192
            ' pixels is 2 inches or 50.8 mm.
            Return GetDistanceInPixels(startPoint, endPoint) / 96 * m_DistMult
        End Function

        Public Function GetArchScaleToValues() As String()
            ' Imperial units share one list and metric units the other; the numeric literals, 1/4
            ' included, are converted to strings as the arrays are built.
            If m_UOM = Enums.UOMs.Feet Or m_UOM = Enums.UOMs.Inches Then
                Dim tics() As String = {1 / 4, 1 / 2, 1, 2, 4, 5, 8, 10, 12, 14, 16, 20, 25, 30, 35, 40, 50, 60, 80, 100, 150, 200, 300, 400, 600, 800, 1000, 1500, 2000, 3000, 4000, 5000, 6000, 8000, 10000, 15000, 20000, 30000, 50000}
                Return tics
            Else
                Dim tics() As String = {1, 2, 5, 10, 12, 14, 16, 20, 25, 30, 32, 40, 50, 60, 75, 80, _
                                        100, 125, 150, 200, 250, 300, 400, 500, 600, 750, 800, _
                                        1000, 2000, 4000, 5000, 10000, 20000, 50000, 80000, 100000, 150000, 200000, 250000, 300000, 400000, 500000, 600000, 700000, 800000, _
                                        1000000}
                Return tics
            End If
        End Function

        Public Function GetScaleLabel_H(ByVal PixelValue As Single) As String
            ' Both axes use the same scale, so the horizontal label delegates to the vertical one.
            Return GetScaleLabel_V(PixelValue)
        End Function

        Public Function GetScaleLabel_V(ByVal PixelValue As Single) As String
            'Useful for converting pixels to a label in the current unit of measure
            Dim val As Single = PixelValue / 96 * m_DistMult
            If m_UOM = Enums.UOMs.Feet Then
                Return val.ToString("0.00") + m_DistTag
            ElseIf m_UOM = Enums.UOMs.Millimeters Then
                Return CInt(val) & m_DistTag
            ElseIf m_UOM = Enums.UOMs.Inches Then
                Return val.ToString("0.00") & m_DistTag
            ElseIf m_UOM = Enums.UOMs.Meters Then
                Return val.ToString("0.000") + m_DistTag
            End If
            ' A unit not matched above returns the bare number with no suffix.
            Return val
        End Function

        Public Function MultiplyRectangle(ByVal rect As Rectangle, ByVal scale As Single) As Rectangle
            Dim ret As Rectangle
            ' Each component is scaled and then stored back as an Integer, so fractional results
            ' are rounded.
            ret.X = rect.X * scale
            ret.Y = rect.Y * scale
            ret.Width = rect.Width * scale
            ret.Height = rect.Height * scale
            Return ret
        End Function

        ''' <summary>
        ''' Pixel to standard conversion at 96 pixels per unit, rounded to two decimals, e.g. 100
        ''' pixels gives 1.04.
        ''' </summary>
        Public Function GetScaleFromPixel_H(ByVal PixelValue As Single) As Single
            'Useful for converting pixels to the standard scale
            Return Math.Round(PixelValue / 96, 2)
        End Function

        Public Function GetScaleFromPixel_V(ByVal PixelValue As Single) As Single
            'Useful for converting pixels to the standard scale
            Return Math.Round(PixelValue / 96, 2)
        End Function

        ''' <summary>
        ''' The inverse, also rounded to two decimals, e.g. 1.5 gives 144; a round trip can drift,
        ''' since 100 pixels becomes 1.04 and then 99.84.
        ''' </summary>
        Public Function GetScaleToPixel_H(ByVal StandardValue As Single) As Single
            'Useful for converting the standard scale to pixels
            Return Math.Round(StandardValue * 96, 2)
        End Function
        Public Function GetScaleToPixel_V(ByVal StandardValue As Single) As Single
            'Useful for converting the standard scale to pixels
            Return Math.Round(StandardValue * 96, 2)
        End Function

        'PIXEL SNAP METHODS
        'Pass this function a pixel value
        'This function will return the nearest value divisible by snap
        Public Function FindSnap(ByVal Value As Single) As Single
            ' Snapping is skipped when turned off, and zero, negative or already aligned values
            ' come back as given.
            If Not m_UseSnap Then Return Value
            If Value < 0 Then Return Value
            If Value = 0 Then Return Value
            If Value Mod m_SnapValue = 0 Then Return Value

            If m_SnapValue = 0 Then Return Value
            Try
                'Find closest snap
                Dim i As Single = CInt(Value)
                ' Value is first rounded to a whole pixel, and if that already sits on the grid it
                ' is used.
                If i Mod m_SnapValue = 0 Then Return i
                Dim count As Integer = 0
                ' IEEERemainder gives a signed distance from the nearest multiple, deciding
                ' whether to step up or down one pixel at a time: with a 12-pixel step, 30.4 has
                ' remainder -5.6 and climbs to 36, while 26 has remainder 2 and falls to 24.
                If Math.IEEERemainder(Value, m_SnapValue) < 0.5 Then
                    'Round Up
                    Do
                        i += 1
                        count += 1
                        ' After 500 steps the search stops and returns the value reached, which
                        ' need not lie on the grid.
                        If count > 500 Then
                            'Big snapvalue emergency out
                            Return i
                        End If
                    Loop Until i Mod m_SnapValue = 0
                Else
                    'Round Down
                    Do
                        i -= 1
                        count += 1
                        If count > 500 Then
                            'Big snapvalue emergency out
                            Return i
                        End If
                    Loop Until i Mod m_SnapValue = 0
                End If
                'Return the new value
                Return i
            Catch ex As Exception

            End Try
        End Function



        'DECIMAL TO FRACTION CONVERSION

        Public Shared Function GetFraction(ByVal d As Double) As String
            ' Turns the digits after the decimal point of d into a reduced fraction; the
            ' whole-number part is not included.
            Dim iDecimalPlaces As Integer
            Try
                ' The invariant-culture text is split at the point, and a whole number has no
                ' second part, so the index fails and the plain number is returned. Otherwise
                ' iDecimalPlaces becomes 10 raised to the digit count, e.g. 100 for 0.75.
                Dim temp As String() = d.ToString(CultureInfo.InvariantCulture).Split(New [Char]() {"."c})
                iDecimalPlaces = 1 * Math.Pow(10, temp(1).Length)
            Catch ex As Exception
                Return d.ToString()
            End Try

            ' iWholeNumber holds the digits after the point as an integer, 75 for 0.75.
            Dim iWholeNumber As Integer = CInt(d.ToString(CultureInfo.InvariantCulture).Split(New [Char]() {"."c})(1))
            Dim iGCD As Integer = iWholeNumber
            Dim iDivisor As Integer = iDecimalPlaces

            'Get the greatest common denomenator
            Do While iDivisor <> 0
                ' Euclid's algorithm: 75 and 100 go through remainders 75, 25 and 0, leaving 25 in
                ' iGCD.
                Dim temp As Integer = iDivisor
                iDivisor = iGCD Mod iDivisor
                iGCD = temp
            Loop

            ' Dividing both parts by the common divisor gives "3/4" for 0.75, and 1.5 gives "1/2".
            Return (iWholeNumber / iGCD) & "/" & (iDecimalPlaces / iGCD)
        End Function

    End Class
End Namespace
