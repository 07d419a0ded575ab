' Draws a candela distribution as a half polar chart: a semicircular grid on the right of a pole
' at the left edge's middle, with 0° pointing down and 180° up, into a new bitmap sized from the
' requested width. DrawPlot lays out and draws the grid, labels and title, then calls MakeData and
' finally DrawLegend. MakeData picks the horizontal planes to show and hands each vertical sample
' to cCoord. cCoord joins successive samples through the shared LastX/LastY fields. MakeData
' records in IsPlotLine, a and bColor which planes were drawn and in what colour, and DrawLegend
' reads those records.
Option Explicit On
Imports System.Drawing.Drawing2D
Friend Class clsPolarPlotHalf
    Inherits clsPlot

    Private Const DegSymb As String = "°"


    Private cnt As Integer
    ''' <summary>
    ''' Offsets from the pole of the previous sample passed to cCoord, kept between calls so each
    ''' call can draw a segment from it.
    ''' </summary>
    Private LastY, LastX As Single
    ''' <summary>
    ''' Pixel position of the pole (left edge, vertical middle of the plot area) and the number of
    ''' pixels per candela.
    ''' </summary>
    Private gCenterY, gCenterX, lDiv As Single

    ''' <summary>
    ''' Candela value at the outermost ring; the arcs and labels divide it into sixths.
    ''' </summary>
    Private m_ScaleMax As Single
    Private m_Height As Integer

    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gUseMirror As Boolean
    Private gIsVertCone As Boolean
    ''' <summary>
    ''' Index 0 records the 0° plane, 1 the 90° plane, 4 the maximum-candela plane and 5 any user
    ''' plane; DrawLegend reads 0, 1 and 4.
    ''' </summary>
    Private IsPlotLine(5) As Boolean 'Look in function DrawLegend to see how to add more lines
    Private gdCd0_180 As Boolean
    Private gdCd90_270 As Boolean
    Private gdCdMaxHor As Boolean
    Private gCdUser1 As Single
    Private gCdUser2 As Single
    Private gCdUser3 As Single
    Private gdShowOnlyUser As Boolean

    Private gPlotrect As Rectangle
    Private g As Graphics
    Private dashValues() As Single = {4, 4} ' This defines the dash and space interval 
    Private PlotPen As New Pen(Color.Red, 1)
    ''' <summary>
    ''' Angles of the three user planes; -91 marks a plane that is not drawn, and DrawLegend only
    ''' lists entries that are 0 or more.
    ''' </summary>
    Private a(3) As Single
    ''' <summary>
    ''' Swatch colour for each user plane, set in MakeData and reused by DrawLegend.
    ''' </summary>
    Private bColor(3) As Color

    Public Function DrawPlot( _
        ByVal Title As String, _
            ByVal CdMaxHor As Boolean, _
            ByVal Cd0_180 As Boolean, _
            ByVal Cd90_270 As Boolean, _
            ByVal CdUser1 As Single, _
            ByVal CdUser2 As Single, _
            ByVal CdUser3 As Single, _
            ByVal ShowHorAxis As Boolean) _
            As Image


        ' Throw-away canvas, used only so text can be measured before the final size is known; it
        ' is disposed once the layout is settled.
        Dim NewBitMap As New Bitmap(100, 100)
        g = Graphics.FromImage(NewBitMap)

        Dim LegHt As Single

        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        gCdUser1 = CdUser1
        gCdUser2 = CdUser2
        gCdUser3 = CdUser3
        gCoordType = DC.PhotometryType

        m_ScaleMax = DC.GetPlotExtentsFromCd(DC.C.MaxCdValue)

        ' lDiv divides by this value, so a zero maximum would give an infinite pixel scale.
        If m_ScaleMax = 0.0 Then Throw New Exception("Max Cd cannot equal zero.")

        Title = FormatTitle(Title, "Polar " & DC.Report.CandelaText & " Distribution", DC)

        If String.IsNullOrEmpty(Title) Then
            plotTop = 4
        End If

        ' Room for two legend rows of 11 px, plus one more row when the horizontal axis is shown;
        ' with no legend it shrinks to 1 px.
        LegHt = 11 * 2

        If ShowHorAxis Then LegHt += 12
        If mShowLegend = False Then LegHt = 1

        If mWidth < 225 Then mShowTicks = False

        Dim sf As New StringFormat

        Dim rect As Rectangle
        rect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        Dim sf2 As New StringFormat
        sf2.FormatFlags = StringFormatFlags.DirectionRightToLeft
        sf2.Alignment = StringAlignment.Near
        Dim AxLblWidth As Integer
        Dim YAxisLblWidth, YAxisTickLblWidth As Single
        Dim CanvasIsHalf As Bitmap
        If mShowTicks Then
            plotTop += 9
            ' Short maxima are measured as "10000" so the label column keeps a minimum width;
            ' longer ones use their own formatted text.
            If ToPrettyNumber(m_ScaleMax).Length < 4 Then
                YAxisLblWidth = g.MeasureString("10000", gdTextFont, AxLblWidth, sf2).Width + 1
            Else
                YAxisLblWidth = g.MeasureString(ToPrettyNumber(m_ScaleMax), gdTextFont, AxLblWidth, sf2).Width + 1
            End If
            YAxisTickLblWidth = g.MeasureString("1000", gdTextFont, AxLblWidth, sf2).Width
            ' What is left after the two label columns becomes the side of the square plot area.
            AxLblWidth = rect.Width - (YAxisLblWidth + YAxisTickLblWidth)
        Else
            plotTop = 0
            If Title <> "" Then plotTop = 15
            AxLblWidth = mWidth - 1
        End If

        ' The square is halved in width, so only the right half of the circle is drawn, and its
        ' radius equals the half-width.
        gPlotrect = New Rectangle(CInt(YAxisLblWidth), plotTop, AxLblWidth, AxLblWidth)

        gPlotrect.Width = CInt((gPlotrect.Width / 2))
        gCenterX = gPlotrect.Left
        gCenterY = (gPlotrect.Height / 2) + gPlotrect.Top

        lDiv = gPlotrect.Width / m_ScaleMax
        ' Final height is title band plus legend plus plot plus 27 px for the angle labels and
        ' margins. The width is then rebuilt from this height, so the requested mWidth is
        ' overwritten. For example, with no ticks, an empty title and a legend without the axis
        ' row, mWidth 200 gives a plot side of 199, a half-width of 100, a height of 22+199+27=248
        ' and a new width of 124+18=142.
        m_Height = plotTop + LegHt + gPlotrect.Height + 12 + 12 + 3
        mWidth = (m_Height / 2) + 18
        rect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        g.Dispose()
        NewBitMap.Dispose()
        CanvasIsHalf = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(CanvasIsHalf)

        SetDrawQuality(g)

        ' Gradient fills are drawn only for an opaque image, so a transparent plot keeps only the
        ' grid, text and curves.
        If mTransParent = False Then
            Dim lgBrush As New LinearGradientBrush(rect, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
            Dim lgBrush2 As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)

            g.FillRectangle(lgBrush, rect)
            g.FillRectangle(lgBrush2, gPlotrect)
            lgBrush.Dispose()
            lgBrush2.Dispose()
        End If

        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect)
        End Using

        If mShowTicks = True Then
            Using borderPen As New Pen(ss.Color_Border)
                g.DrawRectangle(borderPen, rect)
            End Using
        End If

        If Title <> "" Then
            ' The title is centred in the band above the plot, whose height is plotTop.
            Dim TitleRect As New RectangleF(0, 1, mWidth - 1, plotTop)
            sf.Alignment = StringAlignment.Center
            Using titleBrush As New SolidBrush(ss.Color_TextTitle)
                g.DrawString(Title, gdTitleFont, titleBrush, TitleRect, sf)
            End Using
        End If

        Dim DivCnt As Single = 12
        Dim lCDLabels As String

        Dim CircPen As New Pen(ss.gc_GridLine, 1)

        Dim lDeg As Single

        'draw horizontal lines
        Dim lCD As Single = m_ScaleMax / DivCnt
        ' Each of the 12 horizontal bands is one sixth of the radius, because the half-width
        ' equals half the height.
        Dim lPxlSizeV As Single = (gPlotrect.Bottom - gPlotrect.Top) / DivCnt
        Dim i3 As Integer
        Dim x, Rad As Single
        For i3 = 1 To DivCnt - 1
            x = ((lPxlSizeV) * (i3)) + gPlotrect.Top
            ' The middle line (i3 = 6) is left out here and drawn later across the full width.
            If i3 <> 6 Then
                g.DrawLine(CircPen, gPlotrect.Left, x, gCenterX, x)
            End If
        Next

        For i3 = 1 To DivCnt / 2
            ' Rad is a diameter of 2·i3 bands, so the arcs have radii of 1 to 6 bands. A start of
            ' 270° with a 180° sweep traces the right half, from top to bottom.
            Rad = (lPxlSizeV) * 2 * i3

            g.DrawArc(CircPen, gCenterX - Rad / 2.0!, gCenterY - Rad / 2.0!, Rad, Rad, 270, 180)
        Next
        Dim DecPlace As Integer = 0
        ' Small maxima get one decimal so the sixths stay distinct; for example, a maximum of 3
        ' gives 3, 2.5, 2 and so on.
        If m_ScaleMax <= 5 Then
            DecPlace = 1
        End If


        For i3 = 0 To DivCnt
            x = ((lPxlSizeV) * (i3)) + gPlotrect.Top
            Dim cdval As Single

            ' Labels run from the maximum at the top down to zero at the pole row, then back up to
            ' the maximum at the bottom, in steps of max/6. For example, a maximum of 1200 gives
            ' lCD = 100, a label of 800 at i3 = 2 and 600 at i3 = 9.
            If i3 < (DivCnt / 2) + 1 Then
                cdval = m_ScaleMax - lCD * i3 * 2
                lCDLabels = ToPrettyNumber(cdval, DecPlace)
                If lCDLabels = "0" Then
                    lCDLabels = "CD: " & lCDLabels
                End If
            Else
                cdval = lCD * (i3 - 6) * 2
                lCDLabels = ToPrettyNumber(cdval, DecPlace)
            End If
            If mShowTicks = True Then g.DrawString(lCDLabels, gdTextFont, ss.Brush_Text, New RectangleF(0, x - 6, YAxisLblWidth, 10), sf2)
        Next

        Dim angle1, NewDeg As Single

        lDeg = 0


        g.DrawLine(CircPen, gPlotrect.X, CSng(gPlotrect.Top + (gPlotrect.Height / 2)), gPlotrect.X + gPlotrect.Width, CSng(gPlotrect.Top + (gPlotrect.Height / 2)))

        For i3 = 0 To 4
            ' Dividing by 57.3 turns degrees into radians. NewDeg is (h/2)·tan(angle), the
            ' sideways distance at which a ray from the pole meets the bottom edge, h/2 below it;
            ' at 40° that is about 0.84·h/2, still inside the half-width.
            angle1 = (10 * (i3)) / 57.3
            NewDeg = (CSng(Math.Sqrt(Math.Pow(CSng((gPlotrect.Height / 2) / Math.Cos(angle1)), 2) - Math.Pow(gPlotrect.Height / 2, 2))))
            Dim rayAngle As Single = i3 * 10
            Dim Pt As Point = PointFromCenter2(rayAngle, lPxlSizeV, New Point(CInt(gCenterX), CInt(gCenterY)))

            ' Rays start on the first ring, not at the pole. The 0° ray is not drawn, and its
            ' label is skipped too.
            If i3 <> 0 Then g.DrawLine(CircPen, Pt.X, Pt.Y, gCenterX + NewDeg, gPlotrect.Bottom)
            If mShowTicks = True AndAlso i3 > 0 Then
                g.DrawString(lDeg & DegSymb, gdTextFont, ss.Brush_Text, (gCenterX + NewDeg) - 3, gPlotrect.Bottom + 2)
            End If

            lDeg += 10
        Next

        For i3 = 5 To 9
            ' From 50° to 90° the rays hit the right edge, so the complement angle gives the drop
            ' below the pole. At 90° this is zero and the ray lies on the centre line drawn
            ' earlier.
            angle1 = (90 - (10 * (i3))) / 57.3
            NewDeg = (CSng(Math.Sqrt(Math.Pow(CSng((gPlotrect.Height / 2) / Math.Cos(angle1)), 2) - Math.Pow(gPlotrect.Height / 2, 2))))
            Dim rayAngle As Single = i3 * 10
            Dim Pt As Point = PointFromCenter2(rayAngle, lPxlSizeV, New Point(CInt(gCenterX), CInt(gCenterY)))

            If i3 <> 9 Then g.DrawLine(CircPen, Pt.X, Pt.Y, gPlotrect.Right, gCenterY + NewDeg)
            If mShowTicks = True Then
                g.DrawString(lDeg & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 2, (gCenterY + NewDeg) - 6)
            End If
            lDeg += 10
        Next


        For i3 = 10 To 13
            ' For 100° to 130° the angle is negative, but cos is even, so NewDeg is still positive
            ' and is subtracted to place the end above the pole.
            angle1 = (90 - (10 * (i3))) / 57.3
            NewDeg = (CSng(Math.Sqrt(Math.Pow(CSng((gPlotrect.Height / 2) / Math.Cos(angle1)), 2) - Math.Pow(gPlotrect.Height / 2, 2))))
            Dim rayAngle As Single = i3 * 10
            Dim Pt As Point = PointFromCenter2(rayAngle, lPxlSizeV, New Point(CInt(gCenterX), CInt(gCenterY)))

            g.DrawLine(CircPen, Pt.X, Pt.Y, gPlotrect.Right, (gCenterY - NewDeg))

            If mShowTicks = True Then
                g.DrawString(lDeg & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 0, (gCenterY - NewDeg) - 6)
            End If
            lDeg += 10
        Next


        For i3 = 14 To 18
            ' For 140° to 180°, cos is negative but squared, so NewDeg is the sideways distance at
            ' which the ray meets the top edge. The 180° ray lies on the top of the left border
            ' and is skipped.
            angle1 = (10 * (i3)) / 57.3
            NewDeg = (CSng(Math.Sqrt(Math.Pow(CSng((gPlotrect.Height / 2) / Math.Cos(angle1)), 2) - Math.Pow(gPlotrect.Height / 2, 2))))
            Dim rayAngle As Single = i3 * 10
            Dim Pt As Point = PointFromCenter2(rayAngle, lPxlSizeV, New Point(CInt(gCenterX), CInt(gCenterY)))
            If i3 <> 18 Then g.DrawLine(CircPen, Pt.X, Pt.Y, gCenterX + NewDeg, gPlotrect.Top)
            If mShowTicks = True AndAlso i3 <> 18 Then
                ' The 170° label sits close to the pole, so it is shifted 8 px left instead of 6.
                If i3 = 17 Then
                    g.DrawString(lDeg & DegSymb, gdTextFont, ss.Brush_Text, (gCenterX + NewDeg) - 8, gPlotrect.Top - 11)
                Else
                    g.DrawString(lDeg & DegSymb, gdTextFont, ss.Brush_Text, (gCenterX + NewDeg) - 6, gPlotrect.Top - 11)
                End If

            End If

            lDeg += 10
        Next
        ' Only the data curves are drawn with anti-aliasing. The mode is switched back afterwards,
        ' before the legend is drawn.
        g.SmoothingMode = SmoothingMode.HighQuality
        MakeData()
        g.SmoothingMode = SmoothingMode.HighSpeed

        If mShowLegend = True Then LegHt = DrawLegend()
        CircPen.Dispose()
        g.Dispose()

        Return CanvasIsHalf
    End Function

    ''' <summary>
    ''' 0° points straight down, 90° to the right and 180° straight up, because screen y grows
    ''' downward. DTR is π/180.
    ''' </summary>
    Public Function PointFromCenter2(ByVal realAngle As Single, ByVal DistFromCenter As Single, ByVal Center As Point) As Point
        ' Converts the down-based angle to a standard one: an input of 90 becomes 0, so the point
        ' lies DistFromCenter to the right of Center; an input of 0 becomes 90 and lies below it.
        realAngle = 90.0! - realAngle
        PointFromCenter2.X = CInt((Center.X + DistFromCenter * Math.Cos(realAngle * DTR)))
        PointFromCenter2.Y = CInt((Center.Y + DistFromCenter * Math.Sin(realAngle * DTR)))
    End Function

    Private Sub MakeData()
        Dim i As Integer
        Dim HIdx As Integer
        Dim MaxHidx As Single


        ' Each selected plane sets the pen colour and style first, because cCoord draws with the
        ' shared PlotPen. The samples are then fed in vertical-angle order, so consecutive calls
        ' join into one curve.
        If gdCd90_270 Then
            HIdx = DC.C.GetHorizontalIndex(90.0!)
            If HIdx <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = DashStyle.Solid
                For i = 0 To (DC.C.VerticalCount - 1)
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HIdx), DC.C.Candelas(i, HIdx))
                Next
                IsPlotLine(1) = True
            End If

            If DC.C.GetHorizontalIndex(270.0!) <> -1 Then
                PlotPen.Color = gc_Red
                For i = 0 To (DC.C.VerticalCount - 1)
                Next
                IsPlotLine(3) = True
            Else
                If HIdx <> -1 Then
                    PlotPen.Color = gc_Red
                    PlotPen.DashStyle = DashStyle.Solid
                    For i = 0 To (DC.C.VerticalCount - 1)
                    Next
                    IsPlotLine(1) = True
                End If
            End If
        End If

        If gdCd0_180 Then
            HIdx = DC.C.GetHorizontalIndex(0.0!)
            If HIdx <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = DashStyle.Solid
                For i = 0 To (DC.C.VerticalCount - 1)
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HIdx), DC.C.Candelas(i, HIdx))
                Next
                IsPlotLine(0) = True
            End If

            If DC.C.GetHorizontalIndex(180.0!) <> -1 Then
                PlotPen.Color = gc_Blue
                For i = 0 To (DC.C.VerticalCount - 1)
                Next
                IsPlotLine(2) = True
            Else
                If HIdx <> -1 Then
                    PlotPen.Color = gc_Blue
                    PlotPen.DashStyle = DashStyle.Solid
                    For i = 0 To (DC.C.VerticalCount - 1)
                    Next
                End If
            End If
        End If

        ' The maximum plane is drawn in purple only when no other selected plane already shows the
        ' same horizontal angle; otherwise its legend entry is turned off.
        If gShowMaxCA Then
            If (gdCd0_180 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 0.0!) Or _
                    (gdCd90_270 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 90.0!) Or _
                    (gdCd0_180 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 180.0!) Or _
                    (gdCd90_270 And DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 270.0!) Or _
                    DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser1 Or _
                    DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser2 Or _
                    DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = gCdUser3 Then
                IsPlotLine(4) = False
            Else
                HIdx = DC.C.MaxCdHorIndex
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = DashStyle.Solid
                For i = 0 To (DC.C.VerticalCount - 1)
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HIdx), DC.C.Candelas(i, HIdx))
                Next
                IsPlotLine(4) = True
                ' Remembers the drawn maximum plane so that a user plane at the same angle is not
                ' drawn twice below.
                MaxHidx = HIdx
            End If

        End If

        bColor(0) = gc_Green
        bColor(1) = gc_Orange
        bColor(2) = gc_Gray

        a(0) = gCdUser1
        a(1) = gCdUser2
        a(2) = gCdUser3

        Dim j As Integer
        ' When the first two user planes are equal and the third is unset or the same, only the
        ' first is plotted, in red. j is still 0 here.
        If (a(0) = a(1) And a(0) <> -91 And (a(2) = a(0) Or a(2) < 0)) Then
            bColor(0) = gc_Red
            a(1) = -91
            a(2) = -91

            HIdx = DC.C.GetHorizontalIndex(a(j))

            If HIdx <> -1 Then

                PlotPen.Color = Color.Red
                PlotPen.DashStyle = DashStyle.Solid
                For i = 0 To (DC.C.VerticalCount - 1)
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HIdx), DC.C.Candelas(i, HIdx))
                Next
                IsPlotLine(5) = True
            Else
                a(j) = -91
            End If
        Else
            ' Duplicate user planes are drawn once. Any plane that matches a selected 0/90/180/270
            ' plane or the maximum plane, or that has no data, gets -91, which hides its legend
            ' entry.
            If a(0) = a(1) Then a(1) = -91
            For j = 0 To 2
                If a(j) >= 0 Then
                    If (gdCd0_180 And a(j) = 0.0!) Or _
                       (gdCd90_270 And a(j) = 90.0!) Or _
                       (gdCd0_180 And a(j) = 180.0!) Or _
                       (gdCd90_270 And a(j) = 270.0!) Or _
                       a(j) = DC.C.Horizontals(CInt(MaxHidx)) Then
                        a(j) = -91
                    Else
                        HIdx = DC.C.GetHorizontalIndex(a(j))

                        If HIdx <> -1 Then

                            PlotPen.Color = bColor(j)
                            PlotPen.DashStyle = DashStyle.Solid

                            For i = 0 To (DC.C.VerticalCount - 1)
                                cCoord(DC.C.Verticals(i), DC.C.Horizontals(HIdx), DC.C.Candelas(i, HIdx))
                            Next
                            IsPlotLine(5) = True
                        Else
                            a(j) = -91
                        End If
                    End If

                End If

            Next
        End If


    End Sub


    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        Dim lAng As Single

        Dim CAAdj, Yval, Xval As Single
        ' The candela value scaled to a radius in pixels. Y is r·cos(Va), downward for Va below
        ' 90°, and X is r·|sin Va|, which is never negative and so always lies right of the pole.
        ' For example, 600 cd at 0.2 px/cd gives r = 120; at Va = 60°, Y = 60 and X ≈ 103.9.
        CAAdj = CA * lDiv
        lAng = (Va / 57.3)
        Yval = CSng(CAAdj * Math.Cos(lAng))
        Xval = CSng(Math.Sqrt(Math.Pow(CAAdj, 2) - Math.Pow(Yval, 2)))

        ' A segment is drawn only from a previous point that is not at the pole, and only when Va
        ' > 0. A call at Va = 0 therefore just sets the start of a new curve.
        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            ' Planes beyond 190° horizontal are still tracked through LastX/LastY but are not
            ' drawn.
            If Ha <= 190 Then
                If Xval <= 0 Then Xval = 0
                If LastX <= 0 Then LastX = 0
                g.DrawLine(PlotPen, gCenterX + LastX, (gCenterY + LastY), (gCenterX + Xval), (gCenterY + Yval))
            End If
        End If
        LastX = Xval
        LastY = Yval
    End Sub

    Private Sub cCoord2(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        Dim lAng As Single

        Dim CAAdj, Yval, Xval As Single
        CAAdj = CA * lDiv
        lAng = (Va / 57.3)
        ' Same geometry as cCoord, but the points are mirrored to the left of the pole and there
        ' is no limit on the horizontal angle.
        Yval = CSng(CAAdj * Math.Cos(lAng))
        Xval = CSng(Math.Sqrt(Math.Pow(CAAdj, 2) - Math.Pow(Yval, 2)))

        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            If Xval <= 0 Then Xval = 0
            If LastX <= 0 Then LastX = 0
            g.DrawLine(PlotPen, gCenterX - LastX, (gCenterY + LastY), (gCenterX - Xval), (gCenterY + Yval))
        End If
        LastX = Xval
        LastY = Yval
    End Sub

    Private Function DrawLegend() As Single
        Const PlotRectH As Integer = 9
        Dim ys, ypos, xs As Single
        Dim Lg As String

        ' The left legend column starts 14 px below the plot, with 12 px rows of a 9 px swatch and
        ' its text. The order is maximum plane, then 0°, then 90°.
        xs = gPlotrect.Left
        ys = gPlotrect.Bottom + 14

        Dim b As New SolidBrush(gc_Blue)

        PlotPen.DashStyle = DashStyle.Solid

        If gShowMaxCA = True And IsPlotLine(4) = True Then
            Lg = "- Max Cd: " & DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) & DegSymb & " H"
            b.Color = gc_Purple
            g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)

            g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
            ypos += 11 + 1
        End If

        If IsPlotLine(0) Then
            Lg = "- 0" & DegSymb & " H"
            b.Color = gc_Blue
            g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)
            g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
            ypos += 11 + 1
        End If

        If IsPlotLine(1) Then
            Lg = "- 90" & DegSymb & " H"
            b.Color = gc_Red
            g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)
            g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
            ypos += 11 + 1
        End If

        ' User planes get a second column 54 px right of the pole, which starts again at the top.
        ' It is drawn only on images at least 165 px wide.
        If mWidth >= 165 Then
            ypos = 0
            xs = gCenterX + 54
            ' An entry needs both a set angle (not -1) and a kept plane from MakeData (a(j) ≥ 0).
            ' Its swatch uses bColor, so a single collapsed user plane shows in red.
            If gCdUser1 <> -1 And a(0) >= 0 Then
                Lg = "- " & gCdUser1 & DegSymb & " H"
                b.Color = bColor(0)
                g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)
                g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
                ypos += 11 + 1
            End If


            If gCdUser2 <> -1 And a(1) >= 0 Then
                Lg = "- " & gCdUser2 & DegSymb & " H"
                b.Color = bColor(1)
                g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)
                g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
                ypos += 11 + 1
            End If

            If gCdUser3 <> -1 And a(2) >= 0 Then
                Lg = "- " & gCdUser3 & DegSymb & " H"
                b.Color = bColor(2)
                g.FillRectangle(b, xs, ys + ypos, PlotRectH, PlotRectH)
                g.DrawString(Lg, gdLegFont, ss.Brush_Legend, xs + PlotRectH + 4, ys + ypos - 2)
                ypos += 11 + 1
            End If

        End If
        b.Dispose()

    End Function

#Region " New  "

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

#End Region

End Class
