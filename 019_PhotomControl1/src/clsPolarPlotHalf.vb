' Renders a half polar candela plot as a new bitmap. DrawPlot sizes the image, draws the
' background, the semicircular grid, the magnitude and angle labels, then calls MakeData to trace
' the candela curves and DrawLegend to label them. The half circle is centred on the left edge of
' the plot rectangle: vertical angle 0° points down, 90° points right and 180° points up. DrawPlot
' sets gCenterX, gCenterY, lDiv and g before MakeData runs, and MakeData fills IsPlotLine, a and
' bColor for DrawLegend, so the three must run in that order.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Friend Class clsPolarPlotHalf
    Inherits clsPlot
    Private Const DegSymb As String = "°"
    Private cnt As Integer
    ''' <summary>
    ''' Offsets from the centre of the previous curve point. cCoord draws from here to the new point
    ''' and then overwrites them.
    ''' </summary>
    Private LastY, LastX As Single
    Private gCenterY, gCenterX As Single '### these values are used by many of the routines especially the MakeData() routines.
    ''' <summary>
    ''' Pixels per candela. A sample's radius is CA * lDiv.
    ''' </summary>
    Private lDiv As Single 'used in MakeData()
    ''' <summary>
    ''' Candela value at the outer arc and at the ends of the magnitude axis.
    ''' </summary>
    Private m_ScaleMax As Single
    Private m_Height As Integer
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes 'so we don't need to ask anymore. but the photom type may change.
    Private gUseMirror As Boolean 'used internally
    Private gIsVertCone As Boolean 'used internally
    ''' <summary>
    ''' Legend flags: 0 = 0° plane, 1 = 90°, 2 = 180°, 3 = 270°, 4 = max candela plane, 5 = any user
    ''' plane.
    ''' </summary>
    Private IsPlotLine(5) As Boolean
    Private gdCd0_180 As Boolean
    Private gdCd90_270 As Boolean
    Private gdCdMaxHor As Boolean
    Private gCdUser1 As Single
    Private gCdUser2 As Single
    Private gCdUser3 As Single
    Private gdShowOnlyUser As Boolean
    Private gPlotrect As Rectangle 'is set internally, not "from the outside"
    ''' <summary>
    ''' Graphics of the bitmap being built, shared by MakeData, cCoord and DrawLegend. It is
    ''' disposed at the end of DrawPlot, so those methods only work during a DrawPlot call.
    ''' </summary>
    Private g As Graphics
    Private dashValues() As Single = {4, 4}
    ''' <summary>
    ''' Its colour and dash style are set again before each curve is traced.
    ''' </summary>
    Private PlotPen As Pen = New Pen(Color.Red, 1)
    ''' <summary>
    ''' The three user horizontal angles as MakeData left them. An entry of -91 means that plane was
    ''' not drawn, and DrawLegend lists only entries that are 0 or above.
    ''' </summary>
    Private a(3) As Single
    Private bColor(3) As Color
    ''' <summary>
    ''' Builds and returns a new Bitmap that the caller owns. An empty Title gets a default caption,
    ''' and "NONE" (any case) draws no title and moves the plot up. Throws if the plot extents for
    ''' the maximum candela come out as zero.
    ''' </summary>
    Public Function DrawPlot(ByVal Title As String, ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, ByVal Cd90_270 As Boolean, _
    ByVal CdUser1 As Single, ByVal CdUser2 As Single, ByVal CdUser3 As Single, ByVal ShowHorAxis As Boolean) As Image
        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        gCdUser1 = CdUser1
        gCdUser2 = CdUser2
        gCdUser3 = CdUser3
        gCoordType = DC.PhotometryType
        ' The scale must be non-zero because it divides the plot width in lDiv and sets every grid
        ' label.
        m_ScaleMax = DC.GetPlotExtentsFromCd(DC.C.MaxCdValue)
        If (m_ScaleMax = 0) Then Throw New System.Exception("Max Cd cannot equal zero.")
        If (Title = "") Then
            Title = "Polar " & CandelaText & " Distribution"
        ElseIf UCase(Title) = "NONE" Then
            plotTop = 4
            Title = ""
        End If
        ' Room below the plot for the legend: 22 px, plus 12 when the horizontal axis is shown,
        ' and 1 px when there is no legend.
        Dim plotBottom As Single = 22
        If ShowHorAxis Then plotBottom += 12
        If Not mShowLegend Then plotBottom = 1

        If mWidth < 225 Then mShowTicks = False

        'temp img and rect to use with g
        Dim timg As New Bitmap(1, 1)
        ' The 1x1 bitmap only supplies a Graphics for measuring text before the final image size
        ' is known; it is replaced further down.
        g = Graphics.FromImage(timg)
        Dim format As New StringFormat
        Dim rect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        Dim format2 As New StringFormat
        format2.FormatFlags = StringFormatFlags.DirectionRightToLeft
        format2.Alignment = StringAlignment.Near

        Dim leftAxisW, rightAxisW As Single
        Dim plotWidth As Integer

        ' With ticks, the left margin fits the widest magnitude label and is at least as wide as
        ' "10000"; the right margin leaves room for the angle labels.
        If mShowTicks Then
            plotTop += 9
            ' determine the left and right axis widths.
            If ToPrettyNumber(m_ScaleMax, 0).Length < 4 Then
                leftAxisW = g.MeasureString("10000", gdTextFont, plotWidth, format2).Width + 1
            Else
                leftAxisW = g.MeasureString(ToPrettyNumber(m_ScaleMax, 0), gdTextFont, plotWidth, format2).Width + 1
            End If
            rightAxisW = g.MeasureString("1000", gdTextFont, plotWidth, format2).Width
            plotWidth = rect.Width - (leftAxisW + rightAxisW)
        Else
            plotTop = 0
            If Title <> "" Then plotTop = 15
            plotWidth = mWidth - 1
        End If
        'gPlotrect assigned
        gPlotrect = New Rectangle(leftAxisW, plotTop, plotWidth, plotWidth)
        gPlotrect.Width /= 2 'for polarPlotHalf
        gCenterX = gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top 'for polarPlotHalf
        ' Example: width 100 and scale 500 give 0.2 px per candela, so 250 cd lands 50 px from the
        ' centre.
        lDiv = gPlotrect.Width / m_ScaleMax
        ' Height is the title band, the legend band, the plot and 27 px of padding; the width is
        ' then derived from that height, not from the requested width.
        m_Height = plotTop + plotBottom + gPlotrect.Height + 12 + 12 + 3
        mWidth = m_Height / 2 + 18 'for polarPlotHalf
        rect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        g.Dispose()
        timg.Dispose()
        ' Final bitmap at the computed size; g now draws onto the image that is returned.
        timg = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(timg)
        SetDrawQuality(g)

        ' fill the draw rects
        Dim pbrush, pbrush2 As Drawing2D.LinearGradientBrush
        ' In transparent mode no background is painted, so the bitmap keeps its empty pixels.
        If (Not mTransParent) Then
            pbrush = New LinearGradientBrush(rect, ss.gc_TopGrad, ss.gc_BottomGrad, Drawing2D.LinearGradientMode.BackwardDiagonal)
            pbrush2 = New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, Drawing2D.LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(pbrush, rect)
            g.FillRectangle(pbrush2, gPlotrect)
            pbrush.Dispose()
            pbrush2.Dispose()
        End If
        'draw the "inside" rect
        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect)
        End Using
        'draw a border aroung everything
        If (mShowTicks) Then
            Using borderPen As New Pen(ss.Color_Border)
                g.DrawRectangle(borderPen, rect)
            End Using
        End If

        Dim titleRect As RectangleF
        If Title <> "" Then
            titleRect = New RectangleF(0, 1, mWidth - 1, plotTop)

            format.Alignment = StringAlignment.Center
            Using titleBrush As New SolidBrush(ss.Color_TextTitle)
                g.DrawString(Title, gdTitleFont, titleBrush, titleRect, format)
            End Using
        End If

        '####################################################################################
        '### horizontal and radius lines and labels
        Dim dx As Single
        Dim y As Integer
        Dim val As String
        ' The full height is split into 12 bands. The radius is half the height, so each band
        ' stands for m_ScaleMax / 6 candela.
        Dim vDiv As Single = 12
        Dim gridPen As Pen = New Pen(ss.gc_GridLine, 1)

        ' horizontals
        Dim yMag As Single
        dx = m_ScaleMax / vDiv
        yMag = (gPlotrect.Bottom - gPlotrect.Top) / vDiv
        For y = 1 To vDiv - 1
            Dim nx = yMag * y + gPlotrect.Top 'horizontal lines
            ' y = 6 is the centre row; the 90° line drawn after the labels covers it.
            If (y <> vDiv / 2) Then   'skip center line 
                g.DrawLine(gridPen, gPlotrect.Left, nx, gCenterX, nx)
            End If
        Next
        ' radius lines
        Dim xMag As Single
        ' Arcs of radius yMag * y for y = 1 to 6. Starting at 270 and sweeping 180 draws the right
        ' half, from top through right to bottom, so the outermost arc touches the rectangle's
        ' right edge.
        For y = 1 To vDiv / 2
            xMag = yMag * 2 * y 'radius lines
            g.DrawArc(gridPen, gCenterX - xMag / 2, gCenterY - xMag / 2, xMag, xMag, 270, 180)
        Next

        ' vertical labels
        Dim d As Integer = 0
        ' Scales of 5 or less get one decimal so the labels stay distinct.
        If m_ScaleMax <= 5 Then d = 1
        ' Labels run top to bottom and count down to 0 at the centre, then up again, because the
        ' axis crosses the centre. Example: scale 600 gives 600 at y=0, 300 at y=3, "CD: 0" at
        ' y=6, 300 at y=9 and 600 at y=12.
        For y = 0 To vDiv
            Dim newY As Single = yMag * y + gPlotrect.Top
            If (y < (vDiv / 2) + 1) Then
                val = ToPrettyNumber(m_ScaleMax - (dx * y * 2), d)
                If (val = "0") Then val = "CD: " & val
            Else
                val = ToPrettyNumber(dx * (y - (vDiv / 2)) * 2, d)
            End If
            If mShowTicks Then g.DrawString(val, gdTextFont, ss.Brush_Text, _
            New RectangleF(0, newY - 6, leftAxisW, 10), format2)
        Next

        '    ### angle lines and labels for polarPlotHalf

        Dim lr As Single = 0
        ' Horizontal line through the centre, the 90° direction.
        g.DrawLine(gridPen, gPlotrect.X, CSng(gPlotrect.Top + gPlotrect.Height / 2), gPlotrect.X + gPlotrect.Width, CSng(gPlotrect.Top + gPlotrect.Height / 2))

        'left upper quadrant
        For t As Integer = 0 To 4
            ' Each ray runs from one band out from the centre to the rectangle edge. l1r1 is the
            ' hypotenuse to the bottom edge, so l2 = (height/2) * tan(angle). Example: half-height
            ' 100 at 40° puts the ray's end and label about 84 px right of the centre.
            Dim l1t1 As Single = 10 * t / 57.3
            Dim l1r1 As Single = (gPlotrect.Height / 2) / Math.Cos(l1t1)
            Dim l2 As Single = Math.Sqrt(l1r1 ^ 2 - ((gPlotrect.Height / 2) ^ 2))
            Dim rPt As Point
            rPt = PointFromCenter2(10 * t, yMag, New Point(gCenterX, gCenterY))
            ' The 0° ray would lie along the left edge, so it is not drawn and has no label.
            If t = 0 Then
            Else
                g.DrawLine(gridPen, rPt.X, rPt.Y, gCenterX + l2, gPlotrect.Bottom + 0)
            End If
            If mShowTicks Then
                If t > 0 Then g.DrawString(CStr(lr) & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + l2 - 3, gPlotrect.Bottom + 2) '
            End If
            lr += 10
        Next

        'lower left quadrant
        For t As Integer = 5 To 9
            ' 50° to 90° rays end on the right edge. Their offset below the centre is (height/2) *
            ' tan(90° - angle); for example, 50° with half-height 100 gives about 84 px.
            Dim l1t1 As Single = (90 - 10 * t) / 57.3
            Dim l1r1 As Single = (gPlotrect.Height / 2) / Math.Cos(l1t1)
            Dim l2 As Single = Math.Sqrt(l1r1 ^ 2 - ((gPlotrect.Height / 2) ^ 2))
            Dim rPt As Point
            rPt = PointFromCenter2(10 * t, yMag, New Point(gCenterX, gCenterY))
            ' 90° is already drawn as the centre line; only its label is added.
            If t = 9 Then
            Else
                g.DrawLine(gridPen, rPt.X, rPt.Y, gPlotrect.Right, gCenterY + l2)
            End If
            If mShowTicks Then g.DrawString(CStr(lr) & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 2, gCenterY + l2 - 6)
            lr += 10
        Next


        'left lower quadrant
        For t As Integer = 10 To 13
            ' For 100° to 130° the angle passed to Cos is negative, which does not change the
            ' length; the end point is placed above the centre on the right edge instead.
            Dim l1t1 As Single = (90 - 10 * t) / 57.3
            Dim l1r1 As Single = (gPlotrect.Height / 2) / Math.Cos(l1t1)
            Dim l2 As Single = Math.Sqrt(l1r1 ^ 2 - ((gPlotrect.Height / 2) ^ 2))
            Dim rPt As Point
            rPt = PointFromCenter2(10 * t, yMag, New Point(gCenterX, gCenterY))
            g.DrawLine(gridPen, rPt.X, rPt.Y, gPlotrect.Right, gCenterY - l2)
            If mShowTicks Then g.DrawString(CStr(lr) & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 0, gCenterY - l2 - 6)
            lr += 10
        Next


        'upper left quadrant
        For t As Integer = 14 To 18
            ' 140° to 180° rays end on the top edge at |tan(angle)| * height/2 to the right, the
            ' mirror of the first loop.
            Dim l1t1 As Single = (10 * t) / 57.3
            Dim l1r1 As Single = (gPlotrect.Height / 2) / Math.Cos(l1t1)
            Dim l2 As Single = Math.Sqrt(l1r1 ^ 2 - ((gPlotrect.Height / 2) ^ 2))
            Dim rPt As Point
            rPt = PointFromCenter2(10 * t, yMag, New Point(gCenterX, gCenterY))
            If t = 18 Then
            Else
                g.DrawLine(gridPen, rPt.X, rPt.Y, gCenterX + l2, gPlotrect.Top)
            End If
            If mShowTicks Then
                ' 180° has no ray or label, and the 170° label is moved 2 px further left than the
                ' others.
                If t = 18 Then
                ElseIf t = 17 Then
                    g.DrawString(CStr(lr) & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + l2 - 8, gPlotrect.Top - 11)
                Else
                    g.DrawString(CStr(lr) & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + l2 - 6, gPlotrect.Top - 11)
                End If
            End If
            lr += 10
        Next
        '### End radial dimension lines
        '######################################################################################################
        g.SmoothingMode = SmoothingMode.HighQuality
        MakeData()
        g.SmoothingMode = SmoothingMode.HighSpeed
        ' do the legend
        If mShowLegend Then DrawLegend()
        ' The Graphics is released; the returned bitmap stays alive for the caller.
        g.Dispose()
        Return timg
    End Function

    ''' <summary>
    ''' Maps a plot angle (0° down, 90° right, 180° up) to pixel coordinates by using 90 - angle
    ''' with the standard cos/sin; 0.017453292 converts degrees to radians. The results are stored
    ''' in an integer Point.
    ''' </summary>
    Public Function PointFromCenter2(ByVal realAngle As Single, ByVal DistFromCenter As Single, ByVal Center As Point) As Point
        realAngle = 90 - realAngle
        PointFromCenter2.X = Center.X + DistFromCenter * Math.Cos(realAngle * 0.017453292F)
        PointFromCenter2.Y = Center.Y + DistFromCenter * Math.Sin(realAngle * 0.017453292F)
    End Function
    ''' <summary>
    ''' For each enabled plane, finds its horizontal index and passes every vertical sample in order
    ''' to cCoord, which joins consecutive points into a curve. It also sets the IsPlotLine flags
    ''' and the a/bColor entries that DrawLegend reads.
    ''' </summary>
    Private Sub MakeData()
        Dim vIndex As Integer
        Dim hIndex As Integer
        Dim hIndexOpp As Integer
        Dim maxHIndex As Single
        Dim ptIndex As Integer

        '### do the plots

        '### 90-270 Plane
        If gdCd90_270 Then
            ' A result of -1 means that horizontal angle is not in the data, and the plane is
            ' skipped.
            hIndex = DC.C.GetHorizontalIndex(90)
            If hIndex <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For vIndex = 0 To DC.C.VerticalCount - 1
                    ' Verticals are passed in index order because cCoord connects each point to
                    ' the one before it.
                    cCoord(DC.C.Verticals(vIndex), DC.C.Horizontals(hIndex), DC.C.Candelas(vIndex, hIndex))
                Next
                IsPlotLine(1) = True
            End If
            hIndexOpp = DC.C.GetHorizontalIndex(270)
            If hIndexOpp <> -1 Then
                PlotPen.Color = gc_Red
                For vIndex = 0 To DC.C.VerticalCount - 1
                Next
                IsPlotLine(3) = True
            Else
                If hIndex <> -1 Then
                    PlotPen.Color = gc_Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For vIndex = 0 To DC.C.VerticalCount - 1
                    Next
                    IsPlotLine(1) = True
                End If
            End If
        End If

        '### 0-180 Plane
        If gdCd0_180 Then
            hIndex = DC.C.GetHorizontalIndex(0)
            If hIndex <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For vIndex = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(vIndex), DC.C.Horizontals(hIndex), DC.C.Candelas(vIndex, hIndex))
                Next
                IsPlotLine(0) = True
            End If
            hIndexOpp = DC.C.GetHorizontalIndex(180)
            If hIndexOpp <> -1 Then
                PlotPen.Color = gc_Blue
                For vIndex = 0 To DC.C.VerticalCount - 1
                Next
                IsPlotLine(2) = True
            Else
                If hIndex <> -1 Then
                    PlotPen.Color = gc_Blue
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For vIndex = 0 To DC.C.VerticalCount - 1
                    Next
                End If
            End If
        End If

        '### MaxCd Plane
        If gShowMaxCA Then
            ' The max plane is not drawn again when its horizontal angle is already covered by an
            ' enabled standard plane or equals a user angle; IsPlotLine(4) then stays False and
            ' its legend line is hidden.
            If (gdCd0_180 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 0) Or _
            (gdCd90_270 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 90) Or _
            (gdCd0_180 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 180) Or _
            (gdCd90_270 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 270) Or _
            DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser1 Or _
            DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser2 Or _
            DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser3 Then
                IsPlotLine(4) = False
            Else
                hIndex = DC.C.MaxCdHorIndex
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For vIndex = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(vIndex), DC.C.Horizontals(hIndex), DC.C.Candelas(vIndex, hIndex))
                Next
                IsPlotLine(4) = True
                ' Used by the user-plane check below. When the max plane is not drawn here it
                ' stays 0, so that check compares against Horizontals(0).
                maxHIndex = hIndex
            End If
        End If

        '### User CA's
        bColor(0) = gc_Green
        bColor(1) = gc_Orange
        bColor(2) = gc_Gray
        a(0) = gCdUser1
        a(1) = gCdUser2
        a(2) = gCdUser3
        ' When the first two user planes are equal and the third is unset or the same, only the
        ' first is drawn, in red. ptIndex is
        ' still 0 here, so a(ptIndex) is a(0).
        If a(0) = a(1) _
        And a(0) <> -91 _
        And (a(2) = a(0) Or a(2) < 0) Then
            bColor(0) = gc_Red
            a(1) = -91
            a(2) = -91
            ' Example: user angles 45, 45, -1 become 45, -91, -91, so only 45° is traced and it
            ' appears in the legend with the red swatch.
            hIndex = DC.C.GetHorizontalIndex(CSng(a(ptIndex)))
            If hIndex <> -1 Then
                PlotPen.Color = Color.Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For vIndex = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(vIndex), DC.C.Horizontals(hIndex), DC.C.Candelas(vIndex, hIndex))
                Next
                IsPlotLine(5) = True
            Else
                ' The angle is not in the data, so its legend entry is dropped as well.
                a(ptIndex) = -91
            End If
        Else
            ' A second user angle equal to the first is dropped so the same curve is not drawn
            ' twice.
            If a(0) = a(1) Then a(1) = -91
            For ptIndex = 0 To 2
                ' Negative entries, such as -1 or -91, mean the user plane is unset.
                If a(ptIndex) >= 0 Then
                    ' A user angle already drawn by an enabled standard plane or the max plane is
                    ' marked -91. Example: with Cd0_180 on and user1 = 180, no green curve and no
                    ' green legend entry appear.
                    If (gdCd0_180 And a(ptIndex) = 0) _
                    Or (gdCd90_270 And a(ptIndex) = 90) _
                    Or (gdCd0_180 And a(ptIndex) = 180) _
                    Or (gdCd90_270 And a(ptIndex) = 270) _
                    Or a(ptIndex) = DC.C.Horizontals(CInt(maxHIndex)) Then
                        a(ptIndex) = -91
                    Else
                        hIndex = DC.C.GetHorizontalIndex(CSng(a(ptIndex)))
                        If hIndex <> -1 Then
                            PlotPen.Color = bColor(CInt(ptIndex))
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For vIndex = 0 To DC.C.VerticalCount - 1
                                cCoord(DC.C.Verticals(vIndex), DC.C.Horizontals(hIndex), DC.C.Candelas(vIndex, hIndex))
                            Next
                            IsPlotLine(5) = True
                        Else
                            a(ptIndex) = -91
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Turns one (vertical angle, candela) sample into a point at radius CA * lDiv. The vertical
    ''' offset is cos(Va) * r downward, and the horizontal offset sqrt(r² - adj²) = |sin(Va)| * r to
    ''' the right. Example: r = 100 at Va 60 gives 50 down and about 86.6 right; at Va 120 it gives
    ''' 50 up.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        Dim l1 As Single
        Dim rjlast As Single
        Dim l1t1, l1r1 As Single

        '### Dimensions
        l1 = CA * lDiv 'size
        l1t1 = Va / 57.3 'Reference angle (l1t1) in radians
        rjlast = Math.Cos(l1t1) * l1 'ADJ
        Dim l2 As Single = Math.Sqrt((l1 ^ 2) - (rjlast ^ 2)) 'Opposite  
        ' A sample at Va = 0, or one following a point at the centre, only records its position,
        ' so each curve starts at its first vertical instead of joining the previous curve.
        If Va > 0 Then
            If LastX > 0 OrElse LastY > 0 Then
                ' Segments are drawn only for horizontal angles up to 190.
                If Ha <= 90 + 100 Then
                    ' Rounding can make r² - adj² slightly negative, and Sqrt then returns NaN;
                    ' NaN > 0 is False, so the offset is reset to 0.
                    If Not (l2 > 0) Then l2 = 0
                    If Not (LastX > 0) Then LastX = 0
                    g.DrawLine(PlotPen, gCenterX + LastX, gCenterY + LastY, gCenterX + l2, gCenterY + rjlast)
                    If gUseMirror Then
                    End If
                End If
            End If
        End If
        ' Saved as the start of the next segment.
        LastX = l2
        LastY = rjlast
    End Sub
    ''' <summary>
    ''' Same computation as cCoord, but it mirrors the point to the left of the centre by
    ''' subtracting the horizontal offsets, and it has no horizontal angle limit.
    ''' </summary>
    Private Sub cCoord2(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        Dim l1 As Single
        Dim rjlast As Single
        Dim l1t1, l1r1 As Single

        '### Dimensions
        l1 = CA * lDiv 'size
        l1t1 = Va / 57.3 'Reference angle (l1t1) in radians
        rjlast = Math.Cos(l1t1) * l1 'ADJ
        Dim l2 As Single = Math.Sqrt((l1 ^ 2) - (rjlast ^ 2)) 'Opposite  
        If Va > 0 Then
            If LastX > 0 OrElse LastY > 0 Then
                If Not (l2 > 0) Then l2 = 0
                If Not (LastX > 0) Then LastX = 0
                g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - l2, gCenterY + rjlast)
            End If
        End If
        LastX = l2
        LastY = rjlast
    End Sub

    ''' <summary>
    ''' Draws the legend in two columns starting 14 px below the plot. Each entry is a 9x9 swatch
    ''' with text 13 px to its right, and entries are stacked 12 px apart.
    ''' </summary>
    Private Function DrawLegend() As Single
        Dim legendHeight As Single
        Dim totalHeight, yPos, xPos As Single
        Dim labeltext As String
        Dim legLineHeight As Single
        yPos = gPlotrect.Bottom + 14
        xPos = gPlotrect.Left
        legLineHeight = gPlotrect.Bottom + 14
        totalHeight = 0
        Dim legBrush As SolidBrush = New SolidBrush(gc_Blue)
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        ' Left column, in this order: max plane, 0° and 90°, each shown only if MakeData set its
        ' flag.
        If gShowMaxCA And IsPlotLine(4) Then
            xPos = xPos
            labeltext = "- Max Cd: " & CStr(DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex))) & "° H"
            legBrush.Color = gc_Purple
            g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
            g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
            totalHeight += 12
        End If
        If IsPlotLine(0) Then
            xPos = xPos
            labeltext = "- 0° H"
            legBrush.Color = gc_Blue
            g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
            g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
            totalHeight += 12
        End If
        If IsPlotLine(1) Then
            xPos = xPos
            labeltext = "- 90° H"
            legBrush.Color = gc_Red
            g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
            g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
            totalHeight += 12
        End If

        ' User planes go in a right column 54 px right of the centre, and only when the final
        ' width is at least 165.
        If mWidth < 165 Then
        Else   'code is here because its not neeeded for smaller images
            ' Restarts the stacking so the right column lines up with the first row of the left
            ' column.
            totalHeight = 0
            xPos = gCenterX + 54
            ' An entry needs both a user value other than -1 and an a() entry that MakeData left
            ' at 0 or above.
            If gCdUser1 <> -1 And a(0) >= 0 Then
                labeltext = "- " & CStr(gCdUser1) & "° H"
                legBrush.Color = bColor(0)
                g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
                g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
                totalHeight += 12
            End If
            If gCdUser2 <> -1 And a(1) >= 0 Then
                labeltext = "- " & CStr(gCdUser2) & "° H"
                legBrush.Color = bColor(1)
                g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
                g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
                totalHeight += 12
            End If
            If gCdUser3 <> -1 And a(2) >= 0 Then
                labeltext = "- " & CStr(gCdUser3) & "° H"
                legBrush.Color = bColor(2)
                g.FillRectangle(legBrush, xPos, legLineHeight + totalHeight, 9, 9)
                g.DrawString(labeltext, gdLegFont, ss.Brush_Legend, xPos + 13, legLineHeight + totalHeight - 2)
                totalHeight += 12
            End If
        End If
        Return legendHeight
    End Function
    ''' <summary>
    ''' Hands the data and session settings to the clsPlot constructor.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
