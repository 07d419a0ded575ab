' Draws a polar candela plot into a new bitmap: a square plot area with a right-facing half-circle
' grid, candela labels down the left, vertical-angle labels around the edge, a curve for each
' selected horizontal plane, an optional horizontal-axis trace and a legend. DrawPlot works out
' the layout on a throwaway surface, then creates the real bitmap and keeps its Graphics in g.
' MakeData, DrawHorizontalAxis and DrawLegend all draw through g and share the center and scale
' fields set by DrawPlot. cCoord and cCoord2 keep the previous point in LastX/LastY so that
' successive calls join into a polyline. MakeData records what it drew in IsPlotLine and
' gdCdsUser, so it must run before DrawLegend.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Friend Class clsPolarPlot
    Inherits clsPlot

    Const DegSymb As String = "°"
    Private cnt As Integer

    ''' <summary>
    ''' Pixel offsets of the previous curve point from the center, carried between cCoord, cCoord2
    ''' and DrawHorizontalAxis calls so successive points join into one line; LastX is the sideways
    ''' distance and LastY the downward distance.
    ''' </summary>
    Private LastY As Single
    Private LastX As Single
    Dim gCenterY As Single
    Dim gCenterX As Single
    ''' <summary>
    ''' Pixels per candela, set in DrawPlot from the plot radius and m_ScaleMax; every curve point
    ''' multiplies its candela value by it.
    ''' </summary>
    Dim lDiv As Single
    Dim m_ScaleMax As Single
    ''' <summary>
    ''' Bitmap height, computed in DrawPlot once the plot size is known.
    ''' </summary>
    Private m_Height As Integer
    Dim gShowMaxCA As Boolean
    Dim gCoordType As Enums.FormatTypes
    Dim gUseMirror As Boolean
    Dim gIsVertCone As Boolean
    ''' <summary>
    ''' Flags set by MakeData and read by DrawLegend: index 0 marks the 0° H plane, 1 the 90° H
    ''' plane, 2 the 180° plane, 3 the 270° plane, 4 the max-candela plane and 5 that a user plane
    ''' was drawn.
    ''' </summary>
    Dim IsPlotLine(5) As Boolean
    Dim gdCd0_180 As Boolean
    Dim gdCd90_270 As Boolean
    Dim gdCdMaxHor As Boolean
    Dim gCdUser1 As Single
    Dim gCdUser2 As Single
    Dim gCdUser3 As Single
    Dim gdShowOnlyUser As Boolean
    Dim gPlotrect As Rectangle
    ''' <summary>
    ''' Graphics of the bitmap being built; DrawPlot creates it and the drawing helpers use it, so
    ''' they only work during a DrawPlot call.
    ''' </summary>
    Dim g As Graphics
    Dim dashValues As Single() = {4, 4}

    ''' <summary>
    ''' One pen shared by all candela curves; MakeData recolors it before each plane so each curve
    ''' takes its plane's color.
    ''' </summary>
    Private PlotPen As New Pen(Color.Red, 1)
    ''' <summary>
    ''' User horizontal angles copied from gCdUser1..3; MakeData overwrites an entry with -91 when
    ''' it is not drawn, and DrawLegend lists only entries still at or above zero.
    ''' </summary>
    Dim gdCdsUser(3) As Single
    ''' <summary>
    ''' Curve color for each user angle, parallel to gdCdsUser.
    ''' </summary>
    Dim gdCdColor(3) As Color

    Public Function DrawPlot(Title As String,
                  CdMaxHor As Boolean,
                  Cd0_180 As Boolean,
                  Cd90_270 As Boolean,
                  CdUser1 As Single,
                  CdUser2 As Single,
                  CdUser3 As Single,
                  ShowHorAxis As Boolean) As Image

        ' The final height depends on measured label widths, so a throwaway 100x100 bitmap
        ' supplies a Graphics for MeasureString first.
        Dim b As New Bitmap(100, 100)
        g = Graphics.FromImage(b)

        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        gCdUser1 = CdUser1
        gCdUser2 = CdUser2
        gCdUser3 = CdUser3
        gCoordType = DC.PhotometryType

        m_ScaleMax = DC.GetPlotExtentsFromCd(DC.C.MaxCdValue)
        ' For a Single, comparing to Nothing compares to 0, so a zero scale throws here, before
        ' lDiv divides the radius by m_ScaleMax.
        If m_ScaleMax = Nothing Then Throw New Exception("Max Cd cannot equal zero.")
        ' The drawn title is the report's polar candela text; an empty one gives a 4-pixel title
        ' band.
        Title = DC.Report.PolarCandelaText
        If String.IsNullOrEmpty(Title) Then plotTop = 4

        ' Space below the plot for legend rows: 22 pixels, plus 12 when the horizontal-axis trace
        ' is shown, or 1 without a legend.
        Dim addToPlotHeight As Single = 22
        If ShowHorAxis = True Then
            addToPlotHeight = addToPlotHeight + 12
        End If

        If mShowLegend = False Then
            addToPlotHeight = 1
        End If

        ' Plots narrower than 225 pixels drop the tick labels and the outer border.
        If mWidth < 225 Then
            mShowTicks = False
        End If

        'calculate areas
        Dim FontFormat As New StringFormat()
        Dim fullrect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        Dim TitleArea As New RectangleF(0, 1, mWidth - 1, plotTop)

        Dim FLFormat As New StringFormat()
        FLFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
        FLFormat.Alignment = StringAlignment.Near

        Dim rightLabelWidth As Single
        Dim leftLabelWidth As Single
        Dim plotH As Integer


        ' With ticks, the left margin fits the widest candela label: "10000" when the top label is
        ' under 4 characters, otherwise the top label itself. The right margin fits degree labels
        ' about as wide as "1000", and the square plot takes the remaining width.
        If mShowTicks Then
            plotTop = plotTop + 9
            If ToPrettyNumber(m_ScaleMax, 0).Length < 4 Then
                leftLabelWidth = g.MeasureString("10000", gdTextFont, plotH, FLFormat).Width + 1
            Else
                leftLabelWidth = g.MeasureString(ToPrettyNumber(m_ScaleMax, 0), gdTextFont, plotH, FLFormat).Width + 1
            End If
            rightLabelWidth = g.MeasureString("1000", gdTextFont, plotH, FLFormat).Width
            plotH = fullrect.Width - (leftLabelWidth + rightLabelWidth)
        Else
            ' Without ticks there are no label margins, so the plot fills the width and only a
            ' 15-pixel band is kept for a title.
            plotTop = 0
            If Title <> "" Then plotTop = 15
            plotH = mWidth - 1
        End If

        ' The plot area is square, plotH by plotH, so a semicircle of radius plotH/2 touches its
        ' top, bottom and right edges.
        gPlotrect = New Rectangle(leftLabelWidth, plotTop, plotH, plotH)
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top

        ' Example: plotH 300 gives a radius of 150; with m_ScaleMax 2000, lDiv is 0.075, so a 1000
        ' cd value lies 75 pixels from the center.
        lDiv = (gPlotrect.Width / 2) / m_ScaleMax

        ' The height stacks the title band, the legend space, the plot, two 12-pixel rows and a
        ' 3-pixel margin; for example plotTop 24, addToPlotHeight 34 and a plot of 300 give 385.
        m_Height = plotTop + addToPlotHeight + gPlotrect.Height + 12 + 12 + 3
        fullrect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        Dim plot As Bitmap = Nothing
        ' Measuring is done, so the throwaway surface is released and a real bitmap of the
        ' computed size replaces it.
        g.Dispose()
        b.Dispose()
        plot = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(plot)

        SetDrawQuality(g)
        ' Transparent plots skip both gradient fills, so only lines and text are drawn.
        If mTransParent = False Then

            Dim BackPic As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(fullrect,
            ss.gc_TopGrad, ss.gc_BottomGrad, Drawing2D.LinearGradientMode.BackwardDiagonal)

            Dim BackPicWin As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(gPlotrect,
            ss.gc_TopGradWin, ss.gc_BottomGradWin, Drawing2D.LinearGradientMode.BackwardDiagonal)

            g.FillRectangle(BackPic, fullrect)
            g.FillRectangle(BackPicWin, gPlotrect)
            BackPic.Dispose()
            BackPicWin.Dispose()
        End If

        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect)
        End Using

        If mShowTicks Then
            Using borderPen As New Pen(ss.Color_Border)
                g.DrawRectangle(borderPen, fullrect)
            End Using
        End If


        If Title <> "" Then
            FontFormat.Alignment = StringAlignment.Center
            Using titleBrush As New SolidBrush(ss.Color_TextTitle)
                g.DrawString(Title, gdTitleFont, titleBrush, TitleArea, FontFormat)
            End Using
        End If


        ' The plot height is cut into 12 divisions, six per radius; rv is one twelfth of the
        ' scale, so one division spans 2 * rv candela.
        Dim ssmall As Single = 12
        Dim GridPen As New Pen(ss.gc_GridLine, 1)

        Dim rv As Single
        rv = m_ScaleMax / ssmall

        Dim difY As Single
        difY = (gPlotrect.Bottom - gPlotrect.Top) / ssmall


        Dim CrossLineY As Single

        Dim xww As Integer
        ' Horizontal grid lines run from the left edge to the center at every division; division 6
        ' is the center line, which is drawn full width further down.
        For xww = 1 To ssmall - 1
            CrossLineY = (difY * xww) + gPlotrect.Top

            If xww = 6 Then
                'skip center above
            Else
                g.DrawLine(GridPen, gPlotrect.Left, CrossLineY, gCenterX, CrossLineY)
            End If
        Next

        Dim lArcSize As Single
        ' Six rings of radius difY, 2*difY and so on up to 6*difY; starting at 270 and sweeping
        ' 180 draws only their right halves, and the outermost touches the plot edges.
        For xww = 1 To ssmall / 2
            lArcSize = (difY * 2) * xww
            g.DrawArc(GridPen, gCenterX - (lArcSize / 2), gCenterY - (lArcSize / 2), lArcSize, lArcSize, 270, 180)
        Next

        'Note: circle pts go from 6 to 0 on the left,
        'and from 0 to 6 on the right.
        'To create y coord the counter starts at 6 and
        'goes down to 0 thn starts back up 0 through 6
        'this describes the outer boundry circle
        'the quarter point on the left is 6 and the right is 0
        'on the bottom is 12

        Dim labelDecimals As Integer = 0
        ' Small scales get one decimal because the label step can be fractional; for example a
        ' scale of 3 steps by 0.5.
        If m_ScaleMax <= 5 Then
            labelDecimals = 1
        Else
            labelDecimals = 0
        End If

        Dim xw As Integer
        Dim lStr As String
        Dim biggerWidthStr As String
        ' Thirteen labels, one per division line: the top half counts down from m_ScaleMax to 0 at
        ' the center, and the bottom half counts back up. With m_ScaleMax 1200 (rv 100), xw 3
        ' gives 600, xw 6 gives 0 and xw 9 gives 600.
        For xw = 0 To ssmall
            CrossLineY = (difY * xw) + gPlotrect.Top
            If xw < (ssmall / 2 + 1) Then
                lStr = ToPrettyNumber(m_ScaleMax - (rv * xw * 2), labelDecimals)

                ' The center zero label carries the candela abbreviation as the axis name.
                If lStr = "0" Then
                    lStr = DC.Report.CandelaAbbrev & ": " & lStr
                End If
            Else
                lStr = ToPrettyNumber(rv * (xw - 6) * 2, labelDecimals)
            End If

            ' FLFormat is right-to-left, so Near alignment sets each label against the plot's left
            ' edge.
            If mShowTicks Then g.DrawString(lStr, gdTextFont, ss.Brush_Text,
                        New RectangleF(0, CrossLineY - 6, leftLabelWidth, 15), FLFormat)

        Next

        Dim lnAng As Single
        Dim sinAngs As Single
        Dim lV As Single
        Dim RingWidth As Single
        ' lV is the degree text for the next tick; the four loops below advance it by 10 from 0 to
        ' 180, giving 19 labels.
        lV = 0
        If mShowTicks Then
            g.DrawString("VA:", gdTextFont, ss.Brush_text, gCenterX - 22, gPlotrect.Bottom + 2)
        End If
        'horizontal line
        g.DrawLine(GridPen, gPlotrect.X, CSng(gPlotrect.Top + gPlotrect.Height / 2), gPlotrect.X + gPlotrect.Width, CSng(gPlotrect.Top + gPlotrect.Height / 2))

        'vertical line
        g.DrawLine(GridPen, CSng(gPlotrect.X + gPlotrect.Width / 2), gPlotrect.Top, CSng(gPlotrect.X + gPlotrect.Width / 2), gPlotrect.Top + gPlotrect.Height)
        Dim lCalcX As Single
        Dim lCalcY As Single

        '0 to 40 degrres.
        For xww = 0 To 4
            ' Angles count from straight down (0°) through right (90°) to up (180°). For 0° to 40°
            ' the radial ends on the bottom edge at r*tan(angle) right of center, since
            ' sqrt((r/cos a)^2 - r^2) equals r*tan a. Example: r 150 at 40° gives about 126
            ' pixels. 57.3 approximates degrees per radian.
            lnAng = (CSng(10 * xww) / (57.3))
            sinAngs = Math.Sqrt((CSng((gPlotrect.Height / 2) / Math.Cos(lnAng)) ^ 2) - ((gPlotrect.Height / 2) ^ 2))
            ' Each radial starts on the innermost ring (radius difY), which keeps the middle
            ' clear; the 0° line is skipped because the vertical center line already covers it.
            Dim lArcPt = PointFromCenter2((xww * 10), difY, New Point(gCenterX, gCenterY))

            If xww <> 0 Then g.DrawLine(GridPen, lArcPt.X, lArcPt.Y, gCenterX + sinAngs, gPlotrect.Bottom)
            If mShowTicks Then g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gCenterX + sinAngs - 3, gPlotrect.Bottom + 2)
            lV = lV + 10
        Next

        '50 to 90
        For xww = 5 To 9
            ' For 50° to 90° the radial ends on the right edge, r*tan(90° - angle) below center;
            ' 90° is the horizontal center line and is skipped.
            lnAng = (CSng(90 - (10 * xww)) / (57.3))
            sinAngs = Math.Sqrt((CSng((gPlotrect.Height / 2) / Math.Cos(lnAng)) ^ 2) - ((gPlotrect.Height / 2) ^ 2))
            Dim lArcPt = PointFromCenter2((xww * 10), difY, New Point(gCenterX, gCenterY))

            If xww <> 9 Then g.DrawLine(GridPen, lArcPt.X, lArcPt.Y, gPlotrect.Right, gCenterY + sinAngs)
            If mShowTicks Then g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gPlotrect.Right + 2, gCenterY + sinAngs - 6)
            lV = lV + 10
        Next

        '100 to 130
        For xww = 10 To 13
            ' Here 90° - angle is negative, but squaring makes the offset positive, so it is
            ' subtracted to place 100° to 130° above center on the right edge.
            lnAng = (CSng(90 - (10 * xww)) / (57.3))
            sinAngs = Math.Sqrt((CSng((gPlotrect.Height / 2) / Math.Cos(lnAng)) ^ 2) - ((gPlotrect.Height / 2) ^ 2))
            Dim lArcPt = PointFromCenter2((xww * 10), difY, New Point(gCenterX, gCenterY))

            g.DrawLine(GridPen, lArcPt.X, lArcPt.Y, gPlotrect.Right, gCenterY - sinAngs)
            If mShowTicks Then g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gPlotrect.Right + 0, gCenterY - sinAngs - 6)
            lV = lV + 10
        Next

        '140 to 180 bottom to top
        For xww = 14 To 18
            ' For 140° to 180° the cosine is negative but squared, giving r*tan(180° - angle) on
            ' the top edge; 180° falls on the vertical center line and is skipped.
            lnAng = (CSng(10 * xww) / (57.3))
            sinAngs = Math.Sqrt((CSng((gPlotrect.Height / 2) / Math.Cos(lnAng)) ^ 2) - ((gPlotrect.Height / 2) ^ 2))
            Dim lArcPt = PointFromCenter2((xww * 10), difY, New Point(gCenterX, gCenterY))

            If xww <> 18 Then g.DrawLine(GridPen, lArcPt.X, lArcPt.Y, gCenterX + sinAngs, gPlotrect.Top)
            If mShowTicks Then
                If xww = 18 Then
                    g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gCenterX + sinAngs - 10, gPlotrect.Top - 11)
                ElseIf xww = 17 Then
                    g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gCenterX + sinAngs - 8, gPlotrect.Top - 11)
                Else
                    g.DrawString(lV & "°", gdTextFont, ss.Brush_Text, gCenterX + sinAngs - 6, gPlotrect.Top - 11)
                End If
            End If
            lV = lV + 10
        Next

        ' Curves and the horizontal-axis trace are drawn antialiased; the smoothing mode goes back
        ' to high speed before the legend.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' MakeData fills IsPlotLine and gdCdsUser, which DrawLegend reads, so it must run before
        ' the legend.
        MakeData()

        If ShowHorAxis Then
            DrawHorizontalAxis()
        End If

        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        If mShowLegend Then
            DrawLegend()
        End If
        GridPen.Dispose()
        g.Dispose()

        Return plot
    End Function

    ''' <summary>
    ''' Rotating by 90° makes 0° point down and 90° point right on a screen whose Y grows downward.
    ''' Example: center (150,150) and distance 25 give (150,175) at 0° and (175,150) at 90°; the
    ''' coordinates are rounded to whole pixels.
    ''' </summary>
    Public Function PointFromCenter2(realAngle As Single,
                                     DistFromCenter As Single,
                                     Center As Point) As Point
        'You word call it an arc,
        'this tells the X and Y cordinates of a point on a circle.
        'center is the center of a circle.
        'realAngle is the angle of the point on the circle.
        'DistFromCenter is the radius of the circle.

        realAngle = 90 - realAngle
        Dim Answer As Point
        Answer.X = Center.X + DistFromCenter * Math.Cos(realAngle * CSng(Math.PI / 180))
        Answer.Y = Center.Y + DistFromCenter * Math.Sin(realAngle * CSng(Math.PI / 180))

        Return Answer
    End Function

    ''' <summary>
    ''' Draws each selected horizontal plane as two halves: the plane itself on the right through
    ''' cCoord, and its opposite plane on the left through cCoord2, mirroring the plane when no
    ''' opposite exists. Each loop walks the vertical angles in order and relies on LastX/LastY from
    ''' the previous point.
    ''' </summary>
    Private Sub MakeData()

        Dim hCount As Single
        Dim gdCdVal As Integer
        Dim gdHorIndex As Integer
        Dim gdVisibleIndex As Integer
        '-------------------------------------------------------------------
        'Draw Verticals for Cd90-270
        If gdCd90_270 = True Then
            ' The 90° H plane goes on the right in red; an index of -1 means the data has no such
            ' plane, and nothing is drawn.
            gdHorIndex = DC.C.GetHorizontalIndex(90)
            If gdHorIndex <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
                IsPlotLine(1) = True
            End If
            ' The 270° plane fills the left half; without it, the 90° data is mirrored onto the
            ' left so the curve still forms a full outline.
            gdVisibleIndex = DC.C.GetHorizontalIndex(270)
            If gdVisibleIndex <> -1 Then
                PlotPen.Color = gc_Red
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdVisibleIndex), DC.C.Candelas(gdCdVal, gdVisibleIndex))
                Next
                IsPlotLine(3) = True

            ElseIf gdHorIndex <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
                IsPlotLine(1) = True

            End If

        End If

        '-------------------------------------------------------------------
        'Draw Verticals for Cd0-180
        If gdCd0_180 Then
            ' Same scheme for the 0° plane on the right and the 180° plane on the left, in blue.
            gdHorIndex = DC.C.GetHorizontalIndex(0)
            If gdHorIndex <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
                IsPlotLine(0) = True
            End If
            gdVisibleIndex = DC.C.GetHorizontalIndex(180)
            If gdVisibleIndex <> -1 Then
                PlotPen.Color = gc_Blue
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdVisibleIndex), DC.C.Candelas(gdCdVal, gdVisibleIndex))
                Next
                IsPlotLine(2) = True
            ElseIf gdHorIndex <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
            End If

        End If

        '-------------------------------------------------------------------
        'Draw Verticals for Max Cd
        If gShowMaxCA = True Then
            ' The max plane is not drawn when its angle equals 0 or 180 with Cd0_180 on, 90 or 270
            ' with Cd90_270 on, or any user angle. IsPlotLine(4) then stays False and the legend
            ' leaves it out.
            If (gdCd0_180 And (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 0 Or
                DC.C.Horizontals(DC.C.MaxCdHorIndex) = 180)) Or
                (gdCd90_270 And (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 90 Or
                DC.C.Horizontals(DC.C.MaxCdHorIndex) = 270)) Or
                DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser1 Or
                DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser2 Or
                DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser3 Then

                IsPlotLine(4) = False
            Else

                ' The max-candela plane goes on the right in purple; hCount keeps its index so
                ' that user angles equal to it are skipped later.
                gdHorIndex = DC.C.MaxCdHorIndex
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
                IsPlotLine(4) = True
                hCount = gdHorIndex
            End If
            If IsPlotLine(4) Then
                ' The left half comes from the plane 180° away, or else 90° away; if neither
                ' exists, single-plane and QUAD_90 data mirror the max plane itself.
                gdVisibleIndex = DC.C.GetHorizontalIndex(DC.C.Horizontals(gdHorIndex) + 180)
                If gdVisibleIndex = -1 Then
                    gdVisibleIndex = DC.C.GetHorizontalIndex(DC.C.Horizontals(gdHorIndex) + 90)
                End If

                If gdVisibleIndex <> -1 Then
                    PlotPen.Color = gc_Purple
                    For gdCdVal = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdVisibleIndex), DC.C.Candelas(gdCdVal, gdVisibleIndex))
                    Next
                ElseIf gdHorIndex <> -1 And (DC.C.HorizontalType = Enums.HorTypes.SinglePlane Or DC.C.HorizontalType = Enums.HorTypes.QUAD_90) Then
                    PlotPen.Color = gc_Purple
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For gdCdVal = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                    Next
                End If
            End If

        End If
        '-------------------------------------------------------------------
        'Draw Verticals for Cd Unique
        Dim gdCdEntry As Integer

        gdCdColor(0) = gc_Green
        gdCdColor(1) = gc_Orange
        gdCdColor(2) = gc_Gray
        gdCdsUser(0) = gCdUser1
        gdCdsUser(1) = gCdUser2
        gdCdsUser(2) = gCdUser3

        ' When the first two user angles are equal and non-negative, only the first is drawn, in
        ' red, and entries 1 and 2 are set to -91 so the legend lists just one. gdCdEntry is still
        ' 0 here, so gdCdsUser(gdCdEntry) is the first angle.
        If (gdCdsUser(0) = gdCdsUser(1)) And gdCdsUser(0) >= 0 Then
            gdCdColor(0) = gc_Red
            gdCdsUser(1) = -91
            gdCdsUser(2) = -91

            gdHorIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry))
            If gdHorIndex <> -1 Then
                PlotPen.Color = Color.Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For gdCdVal = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                Next
                IsPlotLine(5) = True
            Else
                ' -91 marks an angle with no matching plane; DrawLegend leaves it out.
                gdCdsUser(gdCdEntry) = -91 'error
            End If

            If gdCdsUser(gdCdEntry) <> -91 Then
                gdVisibleIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry) + 180)
                If gdVisibleIndex = -1 Then
                    gdVisibleIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry) + 90)
                End If

                If gdVisibleIndex <> -1 Then
                    PlotPen.Color = Color.Red
                    For gdCdVal = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdVisibleIndex), DC.C.Candelas(gdCdVal, gdVisibleIndex))
                    Next
                ElseIf gdHorIndex <> -1 Then
                    PlotPen.Color = Color.Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For gdCdVal = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                    Next
                End If
            End If

        Else

            For gdCdEntry = 0 To 2
                ' Negative user angles are not drawn. An angle already shown by the 0/180 or
                ' 90/270 pairs, or equal to the max plane angle at hCount, is set to -91 so it
                ' neither draws nor reaches the legend.
                If gdCdsUser(gdCdEntry) >= 0 Then


                    If (gdCd0_180 And (gdCdsUser(gdCdEntry) = 0 Or gdCdsUser(gdCdEntry) = 180)) Or
                        (gdCd90_270 And (gdCdsUser(gdCdEntry) = 90 Or gdCdsUser(gdCdEntry) = 270)) Or
                        gdCdsUser(gdCdEntry) = DC.C.Horizontals(hCount) Then

                        gdCdsUser(gdCdEntry) = -91

                    Else

                        gdHorIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry))
                        If gdHorIndex <> -1 Then
                            PlotPen.Color = gdCdColor(gdCdEntry)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For gdCdVal = 0 To DC.C.VerticalCount - 1
                                cCoord(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                            Next
                            IsPlotLine(5) = True
                        Else
                            gdCdsUser(gdCdEntry) = -91 'error
                        End If
                    End If
                    ' The opposite side follows the max-plane order (+180, then +90, then a mirror
                    ' of the plane itself), but without the plane-type check.
                    If gdCdsUser(gdCdEntry) <> -91 Then

                        gdVisibleIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry) + 180)
                        If gdVisibleIndex = -1 Then
                            gdVisibleIndex = DC.C.GetHorizontalIndex(gdCdsUser(gdCdEntry) + 90)
                        End If

                        If gdVisibleIndex <> -1 Then
                            PlotPen.Color = gdCdColor(gdCdEntry)
                            For gdCdVal = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdVisibleIndex), DC.C.Candelas(gdCdVal, gdVisibleIndex))
                            Next
                        ElseIf gdHorIndex <> -1 Then
                            PlotPen.Color = gdCdColor(gdCdEntry)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For gdCdVal = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals(gdCdVal), DC.C.Horizontals(gdHorIndex), DC.C.Candelas(gdCdVal, gdHorIndex))
                            Next
                        End If
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Plots one candela point on the right half and joins it to the previous point. The radius
    ''' CA*lDiv splits into By = radius*cos(Va) downward and yPos = radius*|sin(Va)| to the right.
    ''' Example: lDiv 0.075, CA 2000 and Va 90 give a By near 0 and a yPos of 150, a point on the
    ''' right edge at center height.
    ''' </summary>
    Private Sub cCoord(Va As Single, Ha As Single, CA As Single)

        Dim xPos As Single
        Dim yPos As Single
        Dim Al As Single
        Dim By As Single
        xPos = (CA * lDiv)
        Al = (Va / 57.3) 'convert degrees to Radium
        By = (xPos * Math.Cos(Al))
        yPos = Math.Sqrt(xPos ^ 2 - By ^ 2)

        ' A point at Va 0, or one following an origin point, only sets the start; segments are
        ' drawn only for planes with Ha up to 190.
        If Va > 0 And (LastX > 0 Or LastY > 0) AndAlso Ha <= 190 Then
            ' Not (x > 0) is also true for NaN, so a square root of a slightly negative rounding
            ' result becomes 0 instead of a NaN coordinate.
            If Not (yPos > 0) Then yPos = 0
            If Not (LastX > 0) Then LastX = 0

            g.DrawLine(PlotPen, gCenterX + LastX, gCenterY + LastY, gCenterX + yPos, gCenterY + By)
            ' With gUseMirror set, the same segment is also drawn reflected to the left of center.
            If gUseMirror Then g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - yPos, gCenterY + By)
        End If

        ' Stored so that the next call draws from this point.
        LastX = yPos
        LastY = By

    End Sub

    ''' <summary>
    ''' Same conversion as cCoord, but drawn to the left of center and with no horizontal-angle
    ''' limit; it draws the opposite half of each plane.
    ''' </summary>
    Private Sub cCoord2(Va As Single, Ha As Single, CA As Single)

        Dim xPos As Single
        Dim yPos As Single
        Dim Al As Single
        Dim By As Single
        xPos = (CA * lDiv)
        Al = (Va / 57.3) 'convert degrees to Radium
        By = (xPos * Math.Cos(Al))
        yPos = Math.Sqrt(xPos ^ 2 - By ^ 2)


        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            If Not (yPos > 0) Then yPos = 0
            If Not (LastX > 0) Then LastX = 0

            g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - yPos, gCenterY + By)
        End If

        LastX = yPos
        LastY = By

    End Sub

    ''' <summary>
    ''' Traces, on the left half, the candela at the max-candela vertical angle across horizontal
    ''' angles 0° to 180°, using each horizontal angle as the polar angle.
    ''' </summary>
    Private Sub DrawHorizontalAxis()
        'Draw Vertical Cone
        If gCoordType = Enums.FormatTypes.TypeB Then Exit Sub
        ' A line needs at least two planes.
        If DC.C.HorizontalCount <= 1 Then Return
        Dim gdHALineY As Integer
        ' Tells DrawLegend to list the trace.
        gIsVertCone = True
        ' Reset so that the first segment starts at the center rather than at the last point of a
        ' plane curve.
        LastX = 0
        LastY = 0
        Dim Ha As Single
        Dim CrArr As Single
        Dim xPos As Single
        Dim yPos As Single
        Dim Al As Single
        Dim By As Single
        For gdHALineY = 0 To DC.C.HorizontalCount - 1
            Ha = DC.C.Horizontals(gdHALineY)
            ' Planes above 180° have no place on the half-circle.
            If Ha > 180 Then Continue For
            CrArr = DC.C.Candelas(DC.C.MaxCdVertIndex, gdHALineY)
            xPos = (CrArr * lDiv)
            Al = (Ha / 57.3)
            By = (xPos * Math.Cos(Al))
            yPos = Math.Sqrt(xPos ^ 2 - By ^ 2)

            ' Ha 0 only sets the start point; each later plane draws a segment from the previous
            ' point.
            If Ha > 0 And Ha <= 180 Then
                If Not (yPos > 0) Then yPos = 0
                If Not (LastX > 0) Then LastX = 0
                Using axisPen As New Pen(gc_Gray)
                    g.DrawLine(axisPen, gCenterX - LastX, gCenterY + LastY, gCenterX - yPos, gCenterY + By)
                End Using
            End If

            LastX = yPos
            LastY = By
        Next
    End Sub

    ''' <summary>
    ''' Draws legend rows 12 pixels apart, starting 14 pixels below the plot: the fixed planes in a
    ''' left column and the user angles in a second column from center + 32. Each row is a 9-pixel
    ''' color square followed by a label.
    ''' </summary>
    Private Function DrawLegend() As Single

        Dim XPos As Single = gPlotrect.Left
        Dim YPos As Single = gPlotrect.Bottom + 14

        Dim yoffset As Single = 0
        Dim llx As Single
        Dim lStr As String
        Dim lBrush As SolidBrush = New SolidBrush(gc_Blue)

        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        ' The max plane is listed only when MakeData actually drew it.
        If gShowMaxCA And IsPlotLine(4) = True Then
            llx = XPos
            lStr = "- Max " & DC.Report.CandelaAbbrev & ": " & DC.C.Horizontals(DC.C.MaxCdHorIndex) & "° H"
            lBrush.Color = gc_Purple
            g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
            g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
            yoffset = yoffset + 12
        End If

        If IsPlotLine(0) Then
            llx = XPos
            lStr = "- 0° H"
            lBrush.Color = gc_Blue
            g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
            g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
            yoffset = yoffset + 12
        End If
        If IsPlotLine(1) Then
            llx = XPos
            lStr = "- 90° H"
            lBrush.Color = gc_Red
            g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
            g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
            yoffset = yoffset + 12
        End If

        If gIsVertCone Then
            llx = XPos
            lStr = "- Max Vertical Plane"
            lBrush.Color = gc_Gray
            g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
            g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
            yoffset = yoffset + 12
        End If

        ' The user column needs at least 165 pixels of width and restarts at the top row. An angle
        ' is listed only when it is not -1 and its gdCdsUser entry survived MakeData, in the color
        ' MakeData left for it, which is red for a duplicated first pair.
        If mWidth >= 165 Then
            yoffset = 0
            llx = gCenterX + 32
            If gCdUser1 <> -1 And gdCdsUser(0) >= 0 Then
                lStr = "- " & gCdUser1 & "° H"
                lBrush.Color = gdCdColor(0)
                g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
                g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
                yoffset = yoffset + 12
            End If
            If gCdUser2 <> -1 And gdCdsUser(1) >= 0 Then
                lStr = "- " & gCdUser2 & "° H"
                lBrush.Color = gdCdColor(1)
                g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
                g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
                yoffset = yoffset + 12
            End If
            If gCdUser3 <> -1 And gdCdsUser(2) >= 0 Then
                lStr = "- " & gCdUser3 & "° H"
                lBrush.Color = gdCdColor(2)
                g.FillRectangle(lBrush, llx, YPos + yoffset, 9, 9)
                g.DrawString(lStr, gdLegFont, ss.Brush_Legend, llx + 13, YPos + yoffset - 2)
                yoffset = yoffset + 12
            End If
        End If
        lBrush.Dispose()

    End Function

    ''' <summary>
    ''' The data and session settings are handed to clsPlot.
    ''' </summary>
    Public Sub New(Data As DataClass, setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

End Class
