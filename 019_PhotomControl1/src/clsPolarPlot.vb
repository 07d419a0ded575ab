Imports System.Drawing

Friend Class clsPolarPlot
    Inherits clsPlot
    'Added 4/13/09
    'use this to get accurate plot that matches app notes
    Private Const DegSymb As String = "°"

    Private cnt As Integer
    Private LastY As Single
    Private LastX As Single
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single 'scale multiplier
    Private m_ScaleMax As Single 'used to define scale on plot
    Private m_Height As Integer

    'unique variables for specific options
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gUseMirror As Boolean
    Private gIsVertCone As Boolean
    Private IsPlotLine() As Boolean


    'bools for ca plots 
    Private gdCd0_180 As Boolean
    Private gdCd90_270 As Boolean
    Private gdCdMaxHor As Boolean
    Private gCdUser1 As Single
    Private gCdUser2 As Single
    Private gCdUser3 As Single
    Private gdShowOnlyUser As Boolean

    'plotarea rectangle
    Private gPlotrect As Rectangle

    'graphics
    Private g As Graphics

    Private dashValues() As Single = {4.0F, 4.0F}

    Private PlotPen As New Pen(Color.Red, 1)

    Public Function DrawPlot(ByVal Title As String, _
                            ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, _
                            ByVal Cd90_270 As Boolean, ByVal CdUser1 As Single, _
                            ByVal CdUser2 As Single, ByVal CdUser3 As Single, _
                            ByVal ShowHorAxis As Boolean) As Image

        Dim bmspace As Single

        'set plot options
        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        gCdUser1 = CdUser1
        gCdUser2 = CdUser2
        gCdUser3 = CdUser3

        gCoordType = DC.PhotometryType

        m_ScaleMax = DC.GetPlotExtentsFromCd(DC.C.MaxCdValue)

        'users shouldnt get this message...
        If m_ScaleMax = 0 Then
            ' m_ScaleMax is the divisor for lDiv below.
            Throw New Exception("Max Cd cannot equal zero.")
        End If

        'set plot title
        If Title = "" Then
            Title = "Polar " & CandelaText & " Distribution"
        ElseIf UCase(Title) = "NONE" Then
            ' "NONE" in any case drops the title. This top value only survives when ticks are
            ' shown, since the other branch resets plotTop.
            plotTop = 4 ' was 23 previous to 1.02.39
            Title = ""
        End If

        'set space below plot depending on legend width
        bmspace = 22
        If ShowHorAxis Then bmspace += 12
        ' Without a legend almost no space is kept below the plot.
        If mShowLegend = False Then bmspace = 1

        'turn off if small
        If mWidth < 225 Then mShowTicks = False

        'create inital bitmap to draw on
        Dim tBit As New Bitmap(1, 1)
        ' A 1x1 bitmap is enough to measure label text; the final size depends on those
        ' measurements, so the real bitmap is made after the layout.
        g = Graphics.FromImage(tBit)

        'rects and stringformats
        Dim sFormat As New StringFormat
        Dim sFormat2 As New StringFormat
        Dim dRect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        Dim rText As New RectangleF(0, 1, mWidth - 1, plotTop)

        'this is a bit of a problem in the pl  plot but move it there
        sFormat2.FormatFlags = StringFormatFlags.DirectionRightToLeft
        sFormat2.Alignment = StringAlignment.Near

        Dim lPlotw As Integer
        Dim lScaleOfsetM As Single 'so plot fits
        Dim lScaleOfsetP As Single
        Dim s As String

        'calc area for the plot
        Dim nvDiv As Single
        Dim nY As Single
        Dim nValue As Single

        'vars for vertical angles
        Dim GridPen As Pen
        Dim lnHrad As Single
        Dim lnHeight As Single
        Dim lnLBangle As Single


        'set plot width based on mshowtics
        If mShowTicks Then
            plotTop += 9

            'resize if large up to 1,000,000 must add space for this as well
            If ToPrettyNumber(m_ScaleMax).Length < 4 Then
                ' The left margin holds the value labels and is at least as wide as "10000", so
                ' small scales keep the same margin; longer labels widen it.
                lScaleOfsetM = g.MeasureString("10000", gdTextFont, lPlotw, sFormat2).Width + 1
            Else
                lScaleOfsetM = g.MeasureString(ToPrettyNumber(m_ScaleMax), gdTextFont, lPlotw, sFormat2).Width + 1
            End If

            ' The right margin fits angle labels such as "100°" drawn past the right edge.
            lScaleOfsetP = g.MeasureString("1000", gdTextFont, lPlotw, sFormat2).Width

            ' The plot is square: its side is the width left after both margins, and the bitmap
            ' height is derived from it.
            lPlotw = dRect.Width - (lScaleOfsetM + lScaleOfsetP)
        Else
            plotTop = 0
            If Title <> "" Then
                plotTop = 15
            End If

            lPlotw = mWidth - 1
        End If

        gPlotrect = New Rectangle(lScaleOfsetM, plotTop, lPlotw, lPlotw)

        'set center and div
        gCenterX = (gPlotrect.Width / 2) + gPlotrect.Left
        gCenterY = (gPlotrect.Height / 2) + gPlotrect.Top
        ' Pixels per candela, so the scale max reaches the edge of the square plot. Example: width
        ' 300 and scale max 1500 give 0.1, putting 1000 cd 100 px from the centre.
        lDiv = (gPlotrect.Width / 2) / m_ScaleMax

        'limit height
        m_Height = CInt(plotTop + bmspace + gPlotrect.Height + 12 + 12 + 3)

        'now create a bitmap with defined size - below plot put x labels to look like lum and leg

        'set dimensions for entire rectangle
        dRect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        'create final bitmap to draw on
        g.Dispose()
        tBit.Dispose()
        tBit = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(tBit)

        'set quality
        SetDrawQuality(g)

        ''fill rects if no background image selected
        If mTransParent = False Then

            'one rect for the main area
            Dim lbrush As New Drawing2D.LinearGradientBrush(dRect, ss.gc_TopGrad, ss.gc_BottomGrad, Drawing2D.LinearGradientMode.BackwardDiagonal)
            Dim lbrushPlot As New Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, Drawing2D.LinearGradientMode.BackwardDiagonal)

            g.FillRectangle(lbrush, dRect)
            g.FillRectangle(lbrushPlot, gPlotrect)

            lbrush.Dispose()
            lbrushPlot.Dispose()
        End If

        'draw rect around grid
        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect)
        End Using

        'draw rects and ticks
        If mShowTicks Then
            Using borderPen As New Pen(ss.Color_Border)
                g.DrawRectangle(borderPen, dRect)
            End Using
        End If

        'draw plot title
        If Title <> "" Then
            sFormat.Alignment = StringAlignment.Center
            Using titleBrush As New SolidBrush(ss.Color_TextTitle)
                g.DrawString(Title, gdTitleFont, titleBrush, rText, sFormat)
            End Using
        End If

        'here we have to add the scale to the left
        Dim nSubGridLines As Single = 12
        GridPen = New Pen(ss.gc_GridLine, 1)

        'vertical grid divisions for top half
        nvDiv = m_ScaleMax / nSubGridLines
        ' Twelve steps of nY span the plot height: six rings on the right half and a value label
        ' at every step.
        nY = ((gPlotrect.Bottom - gPlotrect.Top) / nSubGridLines)

        Dim i As Integer

        'start with the most vert lines
        For i = 1 To nSubGridLines - 1
            nValue = (nY * i) + gPlotrect.Top
            ' The middle line (i = 6) is left out because the horizontal cross line drawn later
            ' covers it.
            If Not i = 6 Then g.DrawLine(GridPen, gPlotrect.Left, nValue, gCenterX, nValue)
        Next

        'start with the most vert lines
        For i = 1 To nSubGridLines / 2
            nValue = (nY * (2 * i))
            ' GDI+ angles run clockwise from the positive x axis, so start 270 with sweep 180
            ' draws the right half from top to bottom. Diameter 2·nY·i makes the sixth ring touch
            ' the plot edges.
            g.DrawArc(GridPen, gCenterX - (nValue / 2), gCenterY - (nValue / 2), nValue, nValue, 270, 180)
        Next

        Dim dcount As Integer = 0
        If m_ScaleMax <= 5 Then dcount = 1

        For i = 0 To nSubGridLines
            nValue = (nY * (i)) + gPlotrect.Top
            If i < (nSubGridLines / 2) + 1 Then
                ' Labels fall from the scale max at the top to 0 at the centre, then rise again to
                ' the scale max at the bottom, in steps of scale max / 6. Example: 1200 gives
                ' 1200, 1000, … 0, 200, … 1200.
                s = ToPrettyNumber(CSng(m_ScaleMax - (nvDiv * i * 2)), dcount)
                ' Only the centre label is 0 here, so the value axis is named at the centre.
                If s = "0" Then s = "CD: " & s
            Else
                s = ToPrettyNumber(CSng(nvDiv * (i - 6) * 2), dcount)
            End If

            ' With DirectionRightToLeft, Near alignment puts each label against the right side of
            ' the left margin, next to the plot edge.
            If mShowTicks Then g.DrawString(s, gdTextFont, ss.Brush_Text, New RectangleF(0, nValue - 6, lScaleOfsetM, 15), sFormat2)
        Next


        'code to draw the vertical lines 0 to 90
        Dim lAngle As Single = 0

        'bottom left corner
        If mShowTicks Then g.DrawString("VA:", gdTextFont, ss.Brush_Text, gCenterX - 22, gPlotrect.Bottom + 2)

        'draw cross lines - this needs to be from left to right includes 180 and 270 lines
        g.DrawLine(GridPen, gPlotrect.X, CSng(gPlotrect.Top + (gPlotrect.Height / 2)), gPlotrect.X + gPlotrect.Width, CSng(gPlotrect.Top + (gPlotrect.Height / 2)))

        g.DrawLine(GridPen, CSng(gPlotrect.X + (gPlotrect.Width / 2)), gPlotrect.Top, CSng(gPlotrect.X + (gPlotrect.Width / 2)), gPlotrect.Top + gPlotrect.Height)

        ' The loops split the angles by the edge their line meets: 0–40 the bottom, 50–90 the
        ' right edge below the centre, 100–130 the right edge above it, 140–180 the top. The 90
        ' and 180 lines are not drawn because the cross lines cover them.
        For i = 0 To 4
            ' 57.3 is used as degrees per radian. lnHeight works out to half the plot height times
            ' |tan(angle)|, the distance along the edge from the centre line. Example: half height
            ' 150 and 30° give lnHrad 173.2 and lnHeight 86.6.
            lnLBangle = ((10 * i) / 57.3)
            lnHrad = (gPlotrect.Height / 2) / Math.Cos(lnLBangle)
            lnHeight = Math.Sqrt(Math.Pow(lnHrad, 2) - Math.Pow(gPlotrect.Height / 2, 2))
            ' Lines start one ring step (nY) out from the centre, not at the centre.
            Dim p As Point = PointFromCenter2(i * 10, nY, New Point(CInt(gCenterX), CInt(gCenterY)))
            If Not i = 0 Then g.DrawLine(GridPen, p.X, p.Y, gCenterX + lnHeight, gPlotrect.Bottom)
            If mShowTicks Then g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + lnHeight - 3, gPlotrect.Bottom + 2)
            lAngle += 10
        Next i


        For i = 5 To 9
            ' The angle is taken from 90, so the tangent gives the distance above or below the
            ' centre along the right edge.
            lnLBangle = (90 - (10 * i)) / 57.3  '(90 - angle) / 57.3
            lnHrad = (gPlotrect.Height / 2) / Math.Cos(lnLBangle)
            lnHeight = Math.Sqrt(Math.Pow(lnHrad, 2) - Math.Pow(gPlotrect.Height / 2, 2))
            Dim Pt As Point = PointFromCenter2(i * 10, nY, New Point(CInt(gCenterX), CInt(gCenterY)))
            If Not i = 9 Then g.DrawLine(GridPen, Pt.X, Pt.Y, gPlotrect.Right, gCenterY + lnHeight)
            If mShowTicks Then g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 2, gCenterY + lnHeight - 6)
            lAngle += 10
        Next i

        For i = 10 To 13
            lnLBangle = (90 - (10 * i)) / 57.3  '(90 - angle) / 57.3
            lnHrad = (gPlotrect.Height / 2) / Math.Cos(lnLBangle)
            lnHeight = Math.Sqrt(Math.Pow(lnHrad, 2) - Math.Pow(gPlotrect.Height / 2, 2))
            Dim Pt As Point = PointFromCenter2(i * 10, nY, New Point(CInt(gCenterX), CInt(gCenterY)))
            g.DrawLine(GridPen, Pt.X, Pt.Y, gPlotrect.Right, gCenterY - lnHeight)
            If mShowTicks Then g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gPlotrect.Right + 0, gCenterY - lnHeight - 6)
            lAngle += 10
        Next i
        
        For i = 14 To 18
            lnLBangle = ((10 * i) / 57.3)
            lnHrad = (gPlotrect.Height / 2) / Math.Cos(lnLBangle)
            lnHeight = Math.Sqrt(Math.Pow(lnHrad, 2) - Math.Pow(gPlotrect.Height / 2, 2))
            Dim Pt As Point = PointFromCenter2(i * 10, nY, New Point(CInt(gCenterX), CInt(gCenterY)))
            If Not i = 18 Then g.DrawLine(GridPen, Pt.X, Pt.Y, gCenterX + lnHeight, gPlotrect.Top)
            If mShowTicks Then
                If i = 18 Then
                    g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + lnHeight - 10, gPlotrect.Top - 11)
                ElseIf i = 17 Then
                    g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + lnHeight - 8, gPlotrect.Top - 11)
                Else
                    g.DrawString(lAngle & DegSymb, gdTextFont, ss.Brush_Text, gCenterX + lnHeight - 6, gPlotrect.Top - 11)
                End If
            End If

            lAngle += 10
        Next i

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        ' MakeData and DrawHorizontalAxis must run before DrawLegend: they fill IsPlotLine,
        ' SkipAngle, bColor and gIsVertCone, which choose the legend rows.
        MakeData()

        If ShowHorAxis Then DrawHorizontalAxis()

        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        If mShowLegend Then DrawLegend()

        GridPen = Nothing
        g.Dispose()

        'return the image
        Return tBit
    End Function

    ' this function calculates a point based on the center of the window
    ' notes RealAngle is based from the north position and only for polar 
    ' plots no range checking provided i.e if angle > = 90 you may see some 

    Public Function PointFromCenter2(ByVal realAngle As Single, ByVal DistFromCenter As Single, ByVal Center As Point) As Point

        ' Angles are measured from straight down. Screen Y grows downward, so 0 gives a point
        ' below the centre, 90 to the right and 180 above. Example: 90 at distance 50 from
        ' (100,100) gives (150,100).
        realAngle = 90 - realAngle
        Dim result As New Point
        result.X = CInt(Center.X + DistFromCenter * Math.Cos(realAngle * CSng(Math.PI / 180)))
        result.Y = CInt(Center.Y + DistFromCenter * Math.Sin(realAngle * CSng(Math.PI / 180)))
        Return result

    End Function
    
    Private Sub MakeData()

        Dim i As Integer
        Dim hPos As Integer
        Dim hPos2 As Integer

        Dim mxHAng As Single
        Dim j As Integer

        '---------------------------------------------------
        '---------------------------------------------------
        '---------------------------------------------------

        If gdCd90_270 Then
            ' Each plane is drawn on the right half and its opposite plane (+180) on the left
            ' half. When the opposite is missing, the same plane is reflected onto the left so
            ' single-plane data still shows a full curve.
            hPos = DC.C.GetHorizontalIndex(90)
            If hPos <> -1 Then
                ' PlotPen is shared by every plane, so colour and dash style are set before each
                ' loop; the 180 and 270 loops reuse the dash style left by their partner.
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                Next
                IsPlotLine(1) = True
            End If

            hPos2 = DC.C.GetHorizontalIndex(270)
            If hPos2 <> -1 Then
                PlotPen.Color = gc_Red
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos2), DC.C.Candelas(i, hPos2))
                Next

                IsPlotLine(3) = True
            Else 'Allow for one 90 plane
                If hPos <> -1 Then
                    'Set red pen options
                    PlotPen.Color = gc_Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid

                    'Do reflection
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                    Next

                    IsPlotLine(1) = True
                End If
            End If


        End If

        If gdCd0_180 Then


            hPos = DC.C.GetHorizontalIndex(0)
            If hPos <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                Next
                IsPlotLine(0) = True
            End If

            hPos2 = DC.C.GetHorizontalIndex(180)
            If hPos2 <> -1 Then
                PlotPen.Color = gc_Blue
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos2), DC.C.Candelas(i, hPos2))
                Next
                IsPlotLine(2) = True
            Else 'Allow for one 0 plane
                If hPos <> -1 Then
                    PlotPen.Color = gc_Blue
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                    Next
                End If
            End If

        End If

        ' The max plane is skipped when its angle equals 0 or 180 with Cd0_180 on, 90 or 270 with
        ' Cd90_270 on, or a user angle. A max plane at a fixed angle whose option is off is drawn
        ' here.
        If gShowMaxCA Then
            'Check to see if its already being displayed
            If (gdCd0_180 And (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 0 Or _
            DC.C.Horizontals(DC.C.MaxCdHorIndex) = 180)) Or _
            (gdCd90_270 And (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 90 Or _
            DC.C.Horizontals(DC.C.MaxCdHorIndex) = 270)) Or _
            DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser1 Or _
            DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser2 Or _
             DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser3 Then
                IsPlotLine(4) = False
            Else
                'plot the max plane
                hPos = DC.C.MaxCdHorIndex
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                Next
                IsPlotLine(4) = True
                ' mxHAng holds the index of the max plane, not its angle; the user loop reads it
                ' back through Horizontals(mxHAng). While the max plane is not drawn it stays 0.
                mxHAng = hPos
            End If

            'Also Plot Maxhor 180
            If IsPlotLine(4) Then
                ' The left-half partner is looked up at +180 first, then at +90. The max plane is
                ' reflected onto itself only for SinglePlane and QUAD_90 data.
                hPos2 = DC.C.GetHorizontalIndex(DC.C.Horizontals(hPos) + 180)
                If hPos2 = -1 Then hPos2 = DC.C.GetHorizontalIndex(DC.C.Horizontals(hPos) + 90)

                If hPos2 <> -1 Then
                    PlotPen.Color = gc_Purple
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos2), DC.C.Candelas(i, hPos2))
                    Next
                Else 'Allow for one 0 plane
                    'Only allow for 90 type planes if the 180 cannot be found
                    If hPos <> -1 And (DC.C.HorizontalType = Enums.HorTypes.SinglePlane Or _
                    DC.C.HorizontalType = Enums.HorTypes.QUAD_90) Then
                        PlotPen.Color = gc_Purple
                        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                        For i = 0 To DC.C.VerticalCount - 1
                            cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                        Next
                    End If
                End If

            End If
        End If

        '--------------------------- USER CD PLANES
        bColor(0) = gc_Green
        bColor(1) = gc_Orange
        bColor(2) = gc_Gray

        'set options
        SkipAngle(0) = gCdUser1
        SkipAngle(1) = gCdUser2
        SkipAngle(2) = gCdUser3

        'Check for like pairs -90 will not skip but will use
        'the next cd vale down in the array
        '-91 will skip this parameter
        If SkipAngle(0) = SkipAngle(1) And SkipAngle(0) <> -91 And SkipAngle(0) <> -1 Then
            ' When the first two user angles match, only the first is drawn, in red, and users 2
            ' and 3 are set to -91 so they are neither drawn nor listed. bColor(0) is changed so
            ' the legend square matches. j is still 0 here, so SkipAngle(j) is the first user
            ' angle.
            bColor(0) = gc_Red
            SkipAngle(1) = -91
            SkipAngle(2) = -91

            hPos = DC.C.GetHorizontalIndex(SkipAngle(j))
            If hPos <> -1 Then

                'Set red pen options
                PlotPen.Color = Color.Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid

                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                Next

                IsPlotLine(5) = True
            Else 'If no 0 180 pair is found set skip flag
                SkipAngle(j) = -91
            End If


            If SkipAngle(j) <> -91 Then
                hPos2 = DC.C.GetHorizontalIndex(SkipAngle(j) + 180)
                If hPos2 = -1 Then hPos2 = DC.C.GetHorizontalIndex(SkipAngle(j) + 90)

                If hPos2 <> -1 Then
                    'Set red pen options
                    PlotPen.Color = Color.Red

                    'Do reflection
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos2), DC.C.Candelas(i, hPos2))
                    Next
                Else 'Allow for one 0 plane
                    If hPos <> -1 Then
                        'Set red pen options
                        PlotPen.Color = Color.Red
                        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                        For i = 0 To DC.C.VerticalCount - 1
                            cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                        Next
                    End If
                End If
            End If

        Else
            ' Negative angles, including the -91 marker, are skipped. An angle already drawn as a
            ' fixed or max plane is set to -91 so the legend leaves it out.
            For j = 0 To 2
                'Add ability to plot up to 3 user defined planes - only plots if
                'horizontal angle is >=0 otherwise skipped
                If SkipAngle(j) >= 0 Then
                    'First check to see if its already being displayed
                    If (gdCd0_180 And (SkipAngle(j) = 0 Or SkipAngle(j) = 180)) Or _
                    (gdCd90_270 And (SkipAngle(j) = 90 Or SkipAngle(j) = 270)) Or _
                    SkipAngle(j) = DC.C.Horizontals(mxHAng) Then
                        SkipAngle(j) = -91
                    Else
                        hPos = DC.C.GetHorizontalIndex(SkipAngle(j))
                        If hPos <> -1 Then
                            PlotPen.Color = bColor(j)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid

                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                            Next
                            IsPlotLine(5) = True
                        Else 'If no 0 180 pair is found set skip flag
                            SkipAngle(j) = -91
                        End If
                    End If

                    If SkipAngle(j) <> -91 Then
                        hPos2 = DC.C.GetHorizontalIndex(SkipAngle(j) + 180)
                        If hPos2 = -1 Then hPos2 = DC.C.GetHorizontalIndex(SkipAngle(j) + 90)

                        If hPos2 <> -1 Then

                            PlotPen.Color = bColor(j)
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos2), DC.C.Candelas(i, hPos2))
                            Next
                        Else
                            If hPos <> -1 Then
                                PlotPen.Color = bColor(j)
                                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                                For i = 0 To DC.C.VerticalCount - 1
                                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(hPos), DC.C.Candelas(i, hPos))
                                Next
                            End If
                        End If
                    End If

                End If
            Next
        End If


    End Sub

    'Seperate sub for all angle positives
    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)

        Dim nM As Single
        Dim lang As Single
        Dim lx As Single
        Dim ly As Single

        ' Converts one sample to a screen offset. nM is the radius in pixels, lx the downward
        ' offset nM·cos(Va) and ly the sideways offset nM·|sin(Va)|, so ly is never negative and
        ' the curve lands right of the centre. Example: lDiv 0.1 and 1000 cd at Va 60 give nM 100,
        ' lx 50, ly 86.6.
        nM = CA * lDiv
        lang = Va / 57.3
        lx = nM * Math.Cos(lang)
        ly = Math.Sqrt(Math.Pow(nM, 2) - Math.Pow(lx, 2))

        'dont draw zero points and cords behind the max cd value - i.e. if verticle angle is less than hmc or greater than 180 - hmc
        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            ' Planes beyond 190 are not drawn on the right half.
            If Ha <= 190 Then

                If ly <= 0 Then ly = 0
                If LastX <= 0 Then LastX = 0

                g.DrawLine(PlotPen, gCenterX + LastX, gCenterY + LastY, gCenterX + ly, gCenterY + lx)
                If gUseMirror Then g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - ly, gCenterY + lx)
            End If
        End If
        LastX = ly
        LastY = lx

    End Sub

    'Seperate sub for all angle positives
    Private Sub cCoord2(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)

        Dim nM As Single
        Dim lang As Single
        Dim lx As Single
        Dim ly As Single

        ' Same conversion as cCoord, but drawn at gCenterX - ly, so this puts a plane on the left
        ' half, with no Ha limit and no mirror.
        nM = CA * lDiv
        lang = Va / 57.3
        lx = nM * Math.Cos(lang)
        ly = Math.Sqrt(Math.Pow(nM, 2) - Math.Pow(lx, 2))

        'dont draw zero points and cords behind the max cd value - i.e. if verticle angle is less than hmc or greater than 180 - hmc
        If Va > 0 And (LastX > 0 Or LastY > 0) Then

            If ly <= 0 Then ly = 0
            If LastX <= 0 Then LastX = 0
            g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - ly, gCenterY + lx)
        End If
        LastX = ly
        LastY = lx

    End Sub

    Private Sub DrawHorizontalAxis()

        Dim i As Integer
        Dim lFDC As Single
        Dim nM As Single
        Dim lang As Single
        Dim lx As Single
        Dim ly As Single


        'only allow non-generic polars to have vertical cone data
        If gCoordType = Enums.FormatTypes.TypeB Or DC.C.HorizontalCount <= 1 Then Exit Sub
        ' Turns on the "Max Vertical Plane" legend row.
        gIsVertCone = True

        ' Reset so the first horizontal angle does not connect to the end of the last plane from
        ' MakeData.
        LastX = 0
        LastY = 0

        For i = 0 To DC.C.HorizontalCount - 1
            lFDC = DC.C.Horizontals(i)

            'Only plot Ha from 0 to 180 on vertical 1 0 180 plot
            If lFDC <= 180 Then
                ' Takes the candelas at the max vertical angle across the horizontal angles, drawn
                ' on the left half with horizontal angle 0 at the bottom and 180 at the top.
                nM = DC.C.Candelas(DC.C.MaxCdVertIndex, i) * lDiv

                'get x and y distance
                lang = lFDC / 57.3
                lx = nM * Math.Cos(lang)
                ly = Math.Sqrt(Math.Pow(nM, 2) - Math.Pow(lx, 2))

                'dont draw zero points and cords behind the max cd value - i.e. if verticle angle is 0 to 180
                If lFDC > 0 And lFDC <= 180 Then
                    'trap instance where LX value is less than lastx from change over from positive to negative
                    'for instance Ha at -1 when ly is negative for 359.
                    If ly <= 0 Then ly = 0
                    If LastX <= 0 Then LastX = 0
                    Using axisPen As New Pen(gc_Gray)
                        g.DrawLine(axisPen, gCenterX - LastX, gCenterY + LastY, gCenterX - ly, gCenterY + lx)
                    End Using
                End If
                'ok save last without sign - and always positive or negative 
                LastX = ly
                LastY = lx
            End If


        Next i

    End Sub

    Private Function DrawLegend() As Single

        Dim lLegHor As Single
        Dim lLegVer As Single
        Dim lString As String
        Dim lLegPos As Single
        Dim brushh As SolidBrush
        brushh = New SolidBrush(gc_Blue)

        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        lLegPos = gPlotrect.Bottom + 14

        lLegHor = gPlotrect.Left
        lLegVer = gPlotrect.Bottom + 14

        Dim legoffset As Single = 0


        'start with max cd value on next line
        If gShowMaxCA And IsPlotLine(4) Then
            lLegHor = gPlotrect.Left
            lString = "- Max Cd: " & DC.C.Horizontals(DC.C.MaxCdHorIndex) & "° H"
            brushh.Color = gc_Purple
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If


        If IsPlotLine(0) Then
            lLegHor = gPlotrect.Left
            lString = "- 0° H"
            brushh.Color = gc_Blue
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        If IsPlotLine(1) Then
            lLegHor = gPlotrect.Left
            lString = "- 90° H"
            brushh.Color = gc_Red
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        If gIsVertCone Then
            lLegHor = gPlotrect.Left
            lString = "- Max Vertical Plane"
            brushh.Color = gc_Gray
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        '------------------------------------------- add text below for custom planes
        If mWidth < 165 Then Exit Function
        legoffset = 0
        ' User-plane rows go in a second column 32 px right of the centre, starting again at the
        ' top row.
        lLegHor = gCenterX + 32

        ' -1, and any angle marked -91 or negative, leave no row.
        If gCdUser1 <> -1 And SkipAngle(0) >= 0 Then
            lString = "- " & gCdUser1 & "° H"
            brushh.Color = bColor(0)
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        If gCdUser2 <> -1 And SkipAngle(1) >= 0 Then
            lString = "- " & gCdUser2 & "° H"
            brushh.Color = bColor(1)
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        If gCdUser3 <> -1 And SkipAngle(2) >= 0 Then
            lString = "- " & gCdUser3 & "° H"
            brushh.Color = bColor(2)
            g.FillRectangle(brushh, lLegHor, lLegVer + legoffset, 9, 9)
            g.DrawString(lString, gdLegFont, ss.Brush_Legend, lLegHor + 13, lLegVer + legoffset - 2)
            legoffset += 12
        End If

        brushh = Nothing


    End Function

    Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
        ' Six flags: 0 = 0°, 1 = 90°, 2 = 180°, 3 = 270°, 4 = max plane, 5 = any user plane. The
        ' legend reads only 0, 1 and 4, since 180 and 270 share the colours of 0 and 90.
        ReDim IsPlotLine(5)
        ' ReDim with 3 gives four elements; only 0 to 2 are used, one per user plane.
        ReDim SkipAngle(3)
        ReDim bColor(3)
    End Sub
    Dim SkipAngle() As Single
    Dim bColor() As Color
End Class
