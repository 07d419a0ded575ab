' Draws an iso-illuminance contour image for a luminaire's photometric data on a fixed 430×370
' bitmap. DrawPlot copies its arguments into shared fields and draws the frame, title and
' mounting-height grid. When the luminaire has enough downlight, it then calls DeterminePlots,
' Load_C_Data, MakeLegend, MakePlotLines and the marker helpers in that order, because each step
' reads fields the one before it set. Load_C_Data fills a square table of point illuminances by
' interpolating DC.C candela values, and MakePlotLines marks where each requested level falls
' between neighbouring cells. Every helper draws through the Graphics field g, which DrawPlot
' creates and disposes, so the helpers only work during a DrawPlot call.
Imports System.Drawing

Friend Class clsIsoFCLarge
    Inherits clsPlot

    ''' <summary>
    ''' Requested contour levels in slots 0 to PlotCount - 1, parsed by DeterminePlots; PlotColor
    ''' gives the colour for the level in the same slot.
    ''' </summary>
    Dim PlotVal(9) As Single
    Dim PlotColor(9) As Color
    Dim PlotCount As Int32
    Dim gMyScaleMax As Single
    ''' <summary>
    ''' gMaxFcH and gMaxFcV are the column and row of the cell with the highest interpolated
    ''' candela; gMaxFc is the illuminance computed at that cell.
    ''' </summary>
    Dim gMaxFc, gMaxFcH, gMaxFcV As Single
    ''' <summary>
    ''' Indexed (row yn, column xn), with rows counting upward from the plot bottom because MakePlot
    ''' flips them; DrawPlot ReDims it to 302×302 so the neighbour reads at index gdScale stay in
    ''' range, and cells Load_C_Data skips stay 0.
    ''' </summary>
    Dim cDataTable(0, 0) As Single


    ''' <summary>
    ''' Running highest candela used to pick the max point; neither DrawPlot nor Load_C_Data resets
    ''' it, so it carries over between calls on the same instance.
    ''' </summary>
    Dim gMaxCD As Single
    ''' <summary>
    ''' Data cells per side of the table, set to 301 in DrawPlot and scaled onto the 300-pixel plot
    ''' square.
    ''' </summary>
    Dim gdScale As Integer
    Dim gdWidth As Single
    Dim gdLabels As Boolean
    Dim gdMaxCDLine As Boolean
    Dim gUserPlot As Single
    Dim gdShowPinLine As Boolean
    Dim gdScaleWidth As Single
    Dim gMirrorType As Integer
    Dim gdMH, gdMHScale, gdLLF As Single
    Dim gdPlotLines As String
    Dim gCenterY, gCenterX, gScaleMax As Single
    Dim gImgWidth As Int32 = 430
    Dim gImgHeight As Int32 = 370
    Dim _Tilt As Single
    ''' <summary>
    ''' _fcPinX and _fcPinY arrive as image pixel coordinates; DrawPlot turns them into
    ''' plot-relative coordinates with Y counted up from the plot bottom, and Load_C_Data stores the
    ''' illuminance there in _fcPinValue, or -1 when outside the table.
    ''' </summary>
    Dim _fcPinX As Single
    Dim _fcPinY As Single
    Dim _fcPinValue As Single
    Dim _nPinX As Single
    Dim _nPinY As Single
    Dim gPlotrect As Rectangle

    ''' <summary>
    ''' Created from the bitmap in DrawPlot and disposed before it returns; every Make* helper draws
    ''' through it.
    ''' </summary>
    Dim g As Graphics
    Dim WidthInt As Integer, HeightInt As Integer
    Dim gTextFormat As New StringFormat
    Dim gTitleFormat As New StringFormat
    Dim LegBrush As New SolidBrush(gc_Blue)
    ''' <summary>
    ''' Shared by the legend and trace-line helpers, each of which sets its own colour; dashValues
    ''' gives a 3-on, 3-off pattern.
    ''' </summary>
    Dim DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))
    Dim dashValues() As Single = {3, 3}


    Dim gdGridWidthINT As Int32
    Dim gdLocationINT As Int32
    ''' <summary>
    ''' Returns a new Bitmap that the caller owns. MyTitle and the ByRef values are stored in
    ''' fields; LocationINT places the luminaire in grid units from the plot top, and fcPinX/fcPinY
    ''' place an optional marker in image pixels, where the default -1 gives no marker.
    ''' </summary>
    Public Function DrawPlot(
        Optional ByRef MyTitle As String = "",
        Optional ByRef jMountHeight As Single = 10,
        Optional ByRef GridWidthINT As Integer = 6,
        Optional ByRef PlotLines As String = "20, 10, 5, 1, 0.5, 0.1",
        Optional ByVal Tilt As Single = 0,
        Optional LocationINT As Single = 6,
        Optional ByVal fcPinX As Single = -1,
        Optional ByVal fcPinY As Single = -1,
        Optional ByRef jUseStreetLabels As Boolean = False,
        Optional ByRef UseMaxCDLine As Boolean = False,
        Optional ByVal LLF As Single = 1) As Image


        ' Fixed table resolution: 301 cells per side for any GridWidthINT.
        gdScale = 301

        gdLLF = LLF
        gdMHScale = jMountHeight
        ' gdMH is the height used in the calculations; gdMHScale keeps the value as passed and is
        ' what the legend prints.
        gdMH = jMountHeight / DistMult
        gdPlotLines = PlotLines
        gdMaxCDLine = UseMaxCDLine
        gdLocationINT = LocationINT
        gdLabels = jUseStreetLabels

        _Tilt = Tilt
        _fcPinX = fcPinX
        _fcPinY = fcPinY
        If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
            WidthInt = gdScale / 2
            HeightInt = gdScale / 2
        ElseIf DC.Symmetry = Enums.Symmetry.Symmetrical Then
            WidthInt = gdScale / 2
            HeightInt = gdScale
        Else
            WidthInt = gdScale
            HeightInt = gdScale
        End If
        WidthInt = gdScale
        HeightInt = gdScale

        gdGridWidthINT = GridWidthINT
        ' Example: gdMH 10 and GridWidthINT 6 give gdWidth 60 and gdScaleWidth 30; gdWidth reaches
        ' from the centre to one edge of the plot.
        gdWidth = gdMH * gdGridWidthINT
        gdScaleWidth = gdWidth / 2

        ' Runs before the range check below, and re-zeroes the table on each call so no values
        ' from an earlier plot remain.
        ReDim cDataTable(gdScale + 1, gdScale + 1)
        If GridWidthINT > 30 Then
            Err.Raise(vbObjectError, "fcplot", "GridWidth must be in mounting heights and less than 30.")
        End If


        ' An empty title selects the report's default text; "none" in any letter case suppresses
        ' the title.
        If MyTitle = "" Then
            MyTitle = DC.Report.ISOIlluminanceText
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If
        Dim bm As New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(bm)
        Call SetDrawQuality(g)

        Dim LegendWidth As Single
        Dim TitleFormat As New StringFormat
        Dim gr As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        Dim TR1 As New RectangleF(0, 1, gImgWidth - 1, 16)
        gTextFormat.Alignment = StringAlignment.Near
        Dim plotSize As Int32
        LegendWidth = g.MeasureString(gdScaleWidth & DistTag & "-", gdTextFont, plotSize, gTextFormat).Width + 1
        LegendWidth = 22
        plotSize = 300
        ' With TR1.Bottom at 17 the plot square sits at (22, 26), 300 pixels on a side, so its
        ' centre is (172, 176).
        gPlotrect = New Rectangle(LegendWidth, TR1.Bottom + 9, plotSize, plotSize)
        gCenterX = CSng(gPlotrect.Width / 2) + gPlotrect.Left
        gCenterY = CSng(gPlotrect.Height / 2) + gPlotrect.Top

        Dim ImageBrush As New System.Drawing.Drawing2D.LinearGradientBrush(gr, ss.gc_TopGrad, ss.gc_BottomGrad, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
        Dim PlotBrush As New System.Drawing.Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)

        g.FillRectangle(ImageBrush, gr)
        g.DrawRectangle(New Pen(ss.Color_Border), gr)
        g.FillRectangle(PlotBrush, gPlotrect)
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        TitleFormat.Alignment = StringAlignment.Center
        g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), TR1, TitleFormat)

        Dim sLabel As String
        Dim i As Int32
        Dim Y1, X1, k As Single
        Dim GridSpace As Single
        Dim jMidY, jMidX As Single
        Dim aPen As New Pen(ss.gc_GridLine, 1)
        ' Pixels per mounting height: the 150-pixel half-plot divided by GridWidthINT, for example
        ' 150 / 6 = 25.
        GridSpace = (gCenterY - gPlotrect.Top) / gdGridWidthINT


        gTextFormat.Alignment = StringAlignment.Far
        gTextFormat.Alignment = StringAlignment.Far
        ' Horizontal lines top to bottom; labels count mounting heights away from the centre line,
        ' so a grid width of 6 gives 6, 5, ..., 0, 1, ..., 6.
        For i = 0 To gdGridWidthINT * 2
            Y1 = gPlotrect.Top + (GridSpace * i)
            sLabel = gdGridWidthINT - i
            If i > gdGridWidthINT Then sLabel = i - gdGridWidthINT
            g.DrawLine(aPen, CSng(gPlotrect.Left), Y1, CSng(gPlotrect.Right), Y1)
            g.DrawString(sLabel, gdTextFont, ss.Brush_Text, New RectangleF(0, Y1 - 6, LegendWidth - 1, 10), gTextFormat)
        Next
        gTextFormat.Alignment = StringAlignment.Center
        ' Starts at 1 because the plot border already forms the left edge; labels sit just above
        ' the plot top and use the same outward count.
        For i = 1 To gdGridWidthINT * 2
            X1 = gPlotrect.Left + (GridSpace * i)
            g.DrawLine(aPen, X1, CSng(gPlotrect.Top), X1, CSng(gPlotrect.Bottom))
            sLabel = ToPrettyNumber(k, 0)
            sLabel = gdGridWidthINT - i
            If i > gdGridWidthINT Then sLabel = i - gdGridWidthINT
            g.DrawString(sLabel, gdTextFont, ss.Brush_Text, New RectangleF(X1 - 9, gPlotrect.Top - 11, LegendWidth - 1, 10), gTextFormat)
        Next

        ' No contours are computed when there is no downlight or when it is under 10 percent; a
        ' red note is drawn on the plot instead.
        If DC.C.HasDownlight = False Then
            WriteERRORMsg("No downlight to plot.")
        ElseIf DC.C.LumensDownPercent < 10 Then
            WriteERRORMsg("Note: Luminaire downlight is only " & Format(DC.C.LumensDownPercent, "0.0") & "%")
        Else
            ' DeterminePlots must run before Load_C_Data, which tests PlotVal(PlotCount - 1), and
            ' Load_C_Data must run before MakeLegend and MakePlotLines, which read gMaxFc,
            ' _fcPinValue and the filled table.
            DeterminePlots()
            ' Example: an image pin at (172, 176) becomes (150, 150) inside the plot. The default
            ' -1 becomes -23, which fails the range test below and hides the pin.
            _fcPinX = CInt(_fcPinX - gPlotrect.Left)
            _fcPinY = CInt(gPlotrect.Height - (_fcPinY - gPlotrect.Top))
            gdShowPinLine = ((_fcPinX >= 0) And (_fcPinY >= 0) And (_fcPinX <= gPlotrect.Width) And (_fcPinY <= gPlotrect.Height))
            Load_C_Data()
            MakeLegend()
            MakePlotLines()
            If gdLabels = True Then MakeStreetLabels()
            ' gdScale - gMaxFcV turns the bottom-up table row back into a top-down row for
            ' MakeTraceLine.
            If gdMaxCDLine = True Then MakeTraceLine(gMaxFcH, (gdScale - gMaxFcV), Color.Red)

            MakeLuminaire()


            If gdShowPinLine = True Then MakeTraceLine2(_fcPinX, _fcPinY, Color.Purple)
        End If


        ' The tilt box is placed just right of the plot; its rotation is reset inside MakeSideBox,
        ' so later drawing is unaffected.
        If _Tilt <> 0 Then MakeSideBox(gPlotrect.Top + 12, gPlotrect.Right + 4, _Tilt, "Tilt Angle: " & _Tilt & "°")

        ' The bitmap itself is not disposed here, because the caller receives it.
        ImageBrush.Dispose()
        PlotBrush.Dispose()
        aPen.Dispose()
        g.Dispose()

        Return bm
    End Function

    ''' <summary>
    ''' For each table cell it finds the horizontal and vertical angle from the luminaire,
    ''' interpolates a candela value from DC.C, and stores the resulting horizontal illuminance. It
    ''' may lower gdMH first, and it sets gMaxFc, gMaxFcH, gMaxFcV and _fcPinValue for the legend
    ''' and markers.
    ''' </summary>
    Public Sub Load_C_Data()

        Dim i, xn, yn, Q As Integer
        Dim hHorizDegrees, hDirectDist, hDirectFC As Single
        Dim i1, C, MaxCD, RealDist, VertDegrees As Single
        Dim Ratio, Ratio1, Ratio2, ColorPerc, HorizPerc, VertPerc, MaxCD_Horiz, MaxCD_Vert As Single
        Dim Perc1, Perc2, MyCandela As Single
        Dim Spc As Single, HalfS1 As Single, Divby As Single, Dist$
        Dim fx1, fy1, xf, yf, XDist As Single, YDist As Single
        Dim iVert1 As Integer, iVert2 As Integer, iHoriz1 As Integer, iHoriz2 As Integer
        Dim PlotColor As Integer
        Dim fx2 As Single
        Dim fy2 As Single
        Dim yf2 As Single
        Dim xf2 As Single
        Dim ColorPercT As Single
        Dim gMinus1 As Single

        Dim TestFc As Single
        Dim gMountHeight As Single

        ' Saves the requested height so it can be restored if the lowering loop goes below 1.
        gMountHeight = gdMH
        ' Lowers the mounting height one unit at a time until the illuminance in the
        ' peak-candela direction exceeds PlotVal(PlotCount - 1). This needs DeterminePlots to have
        ' run first.
        For i = gdMH To 1 Step -1
            ' Inverse-square cosine estimate at the peak-candela vertical angle, without IllumMult
            ' or gdLLF; 57.32 converts degrees to radians. Example: 5000 cd at height 10 and 0°
            ' gives 50.
            TestFc = DC.C.MaxCdValue / (gdMH ^ 2) * Math.Cos(DC.C.Verticals(DC.C.MaxCdVertIndex) / 57.32)
            If TestFc > PlotVal(PlotCount - 1) Then Exit For
            gdMH = CInt(gdMH) - 1
            gdMHScale = gdMH * DistMult
        Next

        ' gdWidth is not recomputed after this, so the grid keeps the distance span set in
        ' DrawPlot while the legend shows the possibly lowered height.
        If gdMH < 1 Then
            gdMH = gMountHeight
            gdMHScale = gdMH * DistMult
        End If
        HalfS1 = gdScale / 2

        gMinus1 = 1
        XDist = HalfS1
        YDist = HalfS1
        ' Luminaire row, counted up from the bottom. Example: location 6 on a grid of 6 gives 301
        ' - 6 × 301 / 12 = 150.5, the centre.
        YDist = gdScale - (gdLocationINT * (gdScale / (gdGridWidthINT * 2)))
        ' Distance per cell, used with the factor 2 below. Example: gdWidth 60 gives about 0.199,
        ' so each cell spans about 0.4 and 150.5 cells span 60.
        Divby = gdWidth / gdScale

        ' Only gMaxFc is reset here; gMaxCD keeps its earlier value.
        gMaxFc = 0
        For yn = 0 To HeightInt
            For xn = 0 To WidthInt
                'Get the angle between the point and the center
                If xn >= XDist And yn <= YDist Then 'Upper Quad
                    If (xn = XDist) And (yn <= YDist) Then
                        hHorizDegrees = 0
                        hDirectDist = YDist - yn
                    ElseIf (xn > XDist) And (yn = YDist) Then
                        hHorizDegrees = 90
                        hDirectDist = (xn - XDist)
                    Else
                        hHorizDegrees = CSng(Math.Atan((xn - XDist) / (YDist - yn)) * 57.32)
                        hDirectDist = CSng(Math.Sqrt((xn - XDist) ^ 2 + (YDist - yn) ^ 2))
                    End If
                ElseIf (xn > XDist) And (yn >= YDist) Then 'Right 
                    hHorizDegrees = CSng(Math.Atan((yn - YDist) / (xn - XDist)) * 57.32 + 90)
                    hDirectDist = CSng(Math.Sqrt((xn - XDist) ^ 2 + (yn - YDist) ^ 2))
                ElseIf (xn <= XDist) And (yn >= YDist) Then
                    If (xn = HalfS1) And (yn > YDist) Then 'Lower quad
                        hHorizDegrees = 180
                        hDirectDist = (yn - YDist)
                    ElseIf (xn < XDist) And (yn = YDist) Then
                        hHorizDegrees = 270
                        hDirectDist = (XDist - xn)
                    Else
                        hHorizDegrees = CSng(Math.Atan((XDist - xn) / (yn - YDist)) * 57.32 + 180)
                        hDirectDist = CSng(Math.Sqrt((XDist - xn) ^ 2 + (yn - YDist) ^ 2))
                    End If
                ElseIf (xn < XDist) And (yn < YDist) Then 'Left 
                    hHorizDegrees = CSng(360 - Math.Atan((XDist - xn) / (YDist - yn)) * 57.32)
                    hDirectDist = CSng(Math.Sqrt((YDist - yn) ^ 2 + (XDist - xn) ^ 2))
                End If

                ' Converts the cell distance to real distance. Example: 50 cells × 0.199 × 2 is
                ' about 19.9 units from the point directly below the luminaire.
                hDirectDist = hDirectDist * Divby * 2
                ' This holds the slant distance from luminaire to point until it is replaced by
                ' the illuminance further down.
                hDirectFC = Math.Sqrt(gdMH ^ 2 + hDirectDist ^ 2)


                'Get the vertical angle
                VertDegrees = Math.Atan(hDirectDist / gdMH) * 57.32

                'Get the Candela Value based on the vertical and horizontal angles calculated above
                '************************
                'FIND OUT IF THE HORIZONTAL IS ON AN ARRAY EDGE
                '************************

                '*****Find the correct value index
                Perc1 = -1
                ' Finds the bracketing vertical angles. An exact match gives Perc1 = 1 and uses
                ' iVert1 alone; otherwise Perc1 is the fraction between the two. When no pair
                ' brackets the angle, Perc1 stays -1 and the cell is skipped.
                For i = 0 To DC.C.VerticalCount - 2
                    If DC.C.Verticals(i) = VertDegrees Then
                        Perc1 = 1
                        iVert1 = i
                        iVert2 = i + 1

                        Exit For
                    ElseIf (DC.C.Verticals(i) < VertDegrees And DC.C.Verticals(i + 1) > VertDegrees) Then
                        Perc1 = (VertDegrees - DC.C.Verticals(i)) / (DC.C.Verticals(i + 1) - DC.C.Verticals(i))
                        iVert1 = i
                        iVert2 = i + 1
                        Exit For
                    End If
                Next

                Perc2 = -1
                ' A single horizontal angle means the data is treated as round, so every direction
                ' uses column 0.
                If DC.C.HorizontalCount = 1 Then 'ROUND
                    hHorizDegrees = DC.C.Horizontals(0)
                    Perc2 = 1
                    iHoriz1 = 0
                ElseIf (hHorizDegrees < DC.C.Horizontals(0)) Or (hHorizDegrees > DC.C.Horizontals(DC.C.HorizontalCount - 1)) Then
                    If hHorizDegrees > 270 Then
                        If DC.Symmetry <> Enums.Symmetry.Asymmetrical Then
                            If DC.C.Quadrants(2) = True Then
                                hHorizDegrees = 360 - hHorizDegrees + 180
                            ElseIf DC.C.Quadrants(0) = True Then
                                hHorizDegrees = 360 - hHorizDegrees
                            ElseIf DC.C.Quadrants(1) = True Then
                                hHorizDegrees = 360 - (hHorizDegrees - 90)
                            End If
                        End If
                    ElseIf hHorizDegrees > 180 And hHorizDegrees <= 270 Then
                        If DC.C.Quadrants(1) = True Then
                            hHorizDegrees = 180 - (hHorizDegrees - 180)
                        ElseIf DC.C.Quadrants(0) = True Then
                            hHorizDegrees = hHorizDegrees - 180
                        End If
                    ElseIf (hHorizDegrees > 90 And hHorizDegrees <= 180) Then
                        hHorizDegrees = 90 - (hHorizDegrees - 90)
                    ElseIf (hHorizDegrees <= 90) Then
                        If DC.C.Quadrants(0) = False Then hHorizDegrees = 180 - hHorizDegrees
                    End If
                End If

                Try
                    ' Looks for an exact match at i or i + 1, then for a bracketing pair. When the
                    ' last horizontal angle is above 270, angles past it interpolate across 360
                    ' back to column 0.
                    For i = 0 To DC.C.HorizontalCount - 2
                        If DC.C.Horizontals(i) = hHorizDegrees Then
                            Perc2 = 1
                            iHoriz1 = i
                            iHoriz2 = i + 1
                            Exit For
                        ElseIf DC.C.Horizontals(i + 1) = hHorizDegrees Then
                            Perc2 = 1
                            iHoriz1 = i + 1
                            iHoriz2 = i + 1
                            Exit For
                        ElseIf (DC.C.Horizontals(i) < hHorizDegrees And DC.C.Horizontals(i + 1) > hHorizDegrees) Then
                            Perc2 = (hHorizDegrees - DC.C.Horizontals(i)) / (DC.C.Horizontals(i + 1) - DC.C.Horizontals(i))
                            iHoriz1 = i
                            iHoriz2 = (i + 1)
                            Exit For
                        ElseIf (i + 1 = DC.C.HorizontalCount - 1) And DC.C.Horizontals(i + 1) > 270 Then
                            ' Example: last angle 337.5 and an angle of 350 give (350 - 337.5) /
                            ' 22.5 ≈ 0.56 between the last column and column 0.
                            Perc2 = (hHorizDegrees - DC.C.Horizontals(i + 1)) / (360 - DC.C.Horizontals(i + 1))
                            iHoriz1 = i + 1
                            iHoriz2 = 0
                            Exit For
                        End If
                    Next
                Catch
                    Err.Raise(vbObjectError, "ISOFc", "Horizontal array has been exceeded")
                    Exit Sub
                End Try

                ' Only downward directions with both indexes found get a value; other cells keep
                ' 0.
                If VertDegrees < 90 And Perc2 > -1 And Perc1 > -1 Then
                    ' Uses a direct lookup, one-way interpolation or bilinear interpolation,
                    ' depending on which angles matched exactly.
                    If Perc1 = 1 And Perc2 = 1 Then
                        MyCandela = DC.C.Candelas(iVert1, iHoriz1)
                    ElseIf Perc1 <> 1 And Perc2 = 1 Then
                        MyCandela = GetRatio(DC.C.Candelas(iVert1, iHoriz1), DC.C.Candelas(iVert2, iHoriz1), Perc1)
                    ElseIf Perc1 = 1 And Perc2 <> 1 Then
                        MyCandela = GetRatio(DC.C.Candelas(iVert1, iHoriz1), DC.C.Candelas(iVert1, iHoriz2), Perc2)
                    Else
                        Ratio1 = GetRatio(DC.C.Candelas(iVert1, iHoriz1), DC.C.Candelas(iVert2, iHoriz1), Perc1)
                        Ratio2 = GetRatio(DC.C.Candelas(iVert1, iHoriz2), DC.C.Candelas(iVert2, iHoriz2), Perc1)
                        MyCandela = GetRatio(Ratio1, Ratio2, Perc2)
                    End If


                    'Calculate the trig to get the new foot-candle value
                    hDirectFC = CSng((MyCandela / ((hDirectFC) ^ 2)) * Math.Cos(VertDegrees / 57.32) * DC.Report.IllumMult * gdLLF)
                    cDataTable(yn, xn) = hDirectFC
                    ' The max point is the cell with the highest candela, not the highest
                    ' illuminance; gMaxFc is the illuminance at that cell.
                    If MyCandela > gMaxCD Then
                        gMaxFcH = xn
                        gMaxFcV = yn
                        gMaxFc = hDirectFC
                        gMaxCD = MyCandela
                    End If

                    If DC.Symmetry > 0 Then
                        If DC.Symmetry <> Enums.Symmetry.Asymmetrical Then
                        End If
                    End If
                End If
            Next
        Next

        Try
            ' The pin indexes the table directly by plot pixel; an out-of-range or negative index
            ' is caught and stored as -1 for the legend.
            _fcPinValue = cDataTable(_fcPinY, _fcPinX)
        Catch
            _fcPinValue = -1
        End Try
        ' Compares the illuminance at the max-candela point against the last requested level.
        If gMaxFc < PlotVal(PlotCount - 1) Then WriteERRORMsg("No sufficient fc found, check mount height.")

    End Sub


    ''' <summary>
    ''' Splits gdPlotLines on commas into PlotVal and assigns fixed colours by slot. More than 9
    ''' entries raises an error, and an entry that does not parse leaves its slot unchanged.
    ''' </summary>
    Private Sub DeterminePlots()

        Dim i As Single
        Dim MyStrings() As String = Split(gdPlotLines, ",")
        Dim j As Int32, k As Int32
        PlotCount = MyStrings.Length
        If PlotCount = 0 Then
            Err.Raise(100, , "Must request at least one footcandle values.")
        ElseIf PlotCount > 9 Then
            Err.Raise(100, , "Too many footcandle values requested, 9 allowed.")
        End If

        PlotColor(0) = gc_Red
        PlotColor(1) = gc_Purple
        PlotColor(2) = gc_Blue
        PlotColor(3) = gc_LightBlue
        PlotColor(4) = gc_Green
        PlotColor(5) = gc_LightGreen
        PlotColor(6) = gc_Orange
        PlotColor(7) = gc_DarkGray
        PlotColor(8) = gc_RedShade
        PlotColor(9) = gc_Yellow
        For k = 0 To PlotCount - 1
            ' Adds a leading zero so that ".5" reads as "0.5"; parsing uses USEnglish so that "."
            ' is the decimal separator.
            If MyStrings(k).StartsWith(".") = True Then MyStrings(k) = "0" & MyStrings(k)
            If Single.TryParse(MyStrings(k), Globalization.NumberStyles.Float, USEnglish, i) = True Then PlotVal(k) = i
        Next

    End Sub
    ''' <summary>
    ''' Plots one table cell as a single pixel. Example: cell (150, 150) gives yVal 151 and PlotY =
    ''' 300 / 301 × 151 ≈ 150.5.
    ''' </summary>
    Public Sub MakePlot(xVal As Single, yVal As Single, MyColor As Color)
        Dim PlotX As Single
        Dim PlotY As Single
        yVal = gdScale - yVal

        PlotY = CSng((gPlotrect.Height / gdScale) * yVal)
        PlotX = CSng((gPlotrect.Width / gdScale) * xVal)

        Using PixelBrush As New SolidBrush(MyColor)
            g.FillRectangle(PixelBrush, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY, 1, 1)
        End Using
    End Sub

    ''' <summary>
    ''' Scans each pair of neighbouring cells down columns and across rows. Where a requested level
    ''' lies strictly between the two values it plots a pixel halfway between them, so adjacent
    ''' crossings form the contour line.
    ''' </summary>
    Private Sub MakePlotLines()
        Dim i2, j2, k2 As Int32
        Dim FC0, FC1, FC2 As Single


        'Work through the table and plot the 
        For i2 = 0 To gdScale - 1
            For j2 = 0 To gdScale - 1
                ' Compares rows j2 and j2 + 1 in column i2; if several levels fall in the gap, the
                ' first listed level sets the colour.
                FC0 = cDataTable(j2, i2)
                FC1 = cDataTable(j2 + 1, i2)
                For k2 = 0 To PlotCount - 1
                    If ((PlotVal(k2) > FC0 And PlotVal(k2) < FC1) Or (PlotVal(k2) < FC0 And PlotVal(k2) > FC1)) Then
                        MakePlot(i2, j2 + 0.5, PlotColor(k2))
                        Exit For
                    End If
                Next
                ' Compares columns j2 and j2 + 1 in row i2, the horizontal counterpart of the
                ' check above.
                FC0 = cDataTable(i2, j2)
                FC1 = cDataTable(i2, j2 + 1)
                For k2 = 0 To PlotCount
                    If ((PlotVal(k2) < FC0 And PlotVal(k2) > FC1) Or (PlotVal(k2) > FC0 And PlotVal(k2) < FC1)) Then
                        MakePlot(j2 + 0.5, i2, PlotColor(k2))
                        Exit For
                    End If
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Linear interpolation from v1 toward v2 by Perc, with 0 giving v1 and 1 giving v2. Example:
    ''' 100, 60 and 0.25 give 100 - 40 × 0.25 = 90.
    ''' </summary>
    Public Function GetRatio(v1 As Single, v2 As Single, Perc As Single) As Single
        Dim diff As Single
        If v1 = v2 Then
            GetRatio = v1
        ElseIf v1 > v2 Then
            diff = (v1 - v2) * Perc
            GetRatio = v1 - diff
        Else
            diff = (v2 - v1) * Perc
            GetRatio = v1 + diff
        End If
    End Function

    ''' <summary>
    ''' Draws red centred text about 20 pixels above the plot centre; it leaves the shared
    ''' gTextFormat centre-aligned.
    ''' </summary>
    Private Sub WriteERRORMsg(s As String)
        Dim TR2 As New RectangleF(gPlotrect.Left, (gCenterY - 20), gPlotrect.Right, 15)
        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), TR2, gTextFormat)
    End Sub

    ''' <summary>
    ''' Lays out colour keys in three rows 12 pixels apart; row i shows slots i, i + 3 and i + 6 at
    ''' 65-pixel steps, and levels at or below 0 are left out. It then adds marker keys at x = 190
    ''' and height, grid width and LLF text to the right of the plot.
    ''' </summary>
    Public Sub MakeLegend()
        Dim XB, YB As Single
        Dim sLabel As String
        Dim i As Int32
        Dim jHalfWidth As Single
        Dim legendX As Single
        YB = gPlotrect.Bottom + 7
        XB = (gPlotrect.Left - 16)
        For i = 0 To 2
            If PlotVal(i) > 0 Then
                legendX = XB
                g.FillRectangle(New SolidBrush(PlotColor(i)), legendX, YB, 9, 9)
                g.DrawString(PlotVal(i) & " " & DC.Report.IllumTag, gdLegFont, ss.Brush_Legend, legendX + 11, YB - 2)
            End If

            If PlotVal(i + 3) > 0 Then
                legendX += 65
                g.FillRectangle(New SolidBrush(PlotColor(i + 3)), legendX, YB, 9, 9)
                g.DrawString(PlotVal(i + 3) & " " & DC.Report.IllumTag, gdLegFont, ss.Brush_Legend, legendX + 11, YB - 2)
            End If

            If PlotVal(i + 6) > 0 Then
                legendX += 65
                g.FillRectangle(New SolidBrush(PlotColor(i + 6)), legendX, YB, 9, 9)
                g.DrawString(PlotVal(i + 6) & " " & DC.Report.IllumTag, gdLegFont, ss.Brush_Legend, legendX + 11, YB - 2)
            End If

            YB += 12
        Next


        'IF MAX CD only here
        YB = gPlotrect.Bottom + 7
        XB = 190
        Dim sTitle As String
        Dim r1 As Rectangle = New Rectangle(XB, YB, 21, 13)
        If gdMaxCDLine = True Then
            ' Decimal places shrink as the value grows: 3 up to 1, 2 up to 9, then 1. Example:
            ' 12.345 shows with one decimal.
            sLabel = ToPrettyNumber(gMaxFc, 3)
            If gMaxFc > 9 Then
                sLabel = ToPrettyNumber(gMaxFc, 1)
            ElseIf gMaxFc > 1 Then
                sLabel = ToPrettyNumber(gMaxFc, 2)
            End If
            'Set up title and text fonts and brushes
            sTitle = "Point of Max " & UCase(DC.Report.IllumTag) & ": " & sLabel


            DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
            DashPen.DashPattern = dashValues

            DashPen.Color = Color.Red
            g.DrawLine(DashPen, r1.Left, CSng(r1.Top + (r1.Height / 2)), r1.Right, CSng(r1.Top + (r1.Height / 2)))

            g.DrawString(sTitle, gdLegFont, ss.Brush_Legend, XB + 28, YB)
        End If

        If gdShowPinLine Then
            YB = gPlotrect.Bottom + 7 + 12
            XB = 190
            sLabel = ToPrettyNumber(_fcPinValue, 3)
            If _fcPinValue > 9 Then
                sLabel = ToPrettyNumber(_fcPinValue, 1)
            ElseIf _fcPinValue > 1 Then
                sLabel = ToPrettyNumber(_fcPinValue, 2)
            End If
            'Set up title and text fonts and brushes
            sTitle = "User Defined " & UCase(DC.Report.IllumTag) & " Point: " & sLabel

            DashPen.Color = Color.Purple
            r1 = New Rectangle(XB, YB, 21, 13)

            g.DrawLine(DashPen, r1.Left, CSng(r1.Top + (r1.Height / 2)), r1.Right, CSng(r1.Top + (r1.Height / 2)))
            g.DrawString(sTitle, gdLegFont, ss.Brush_Legend, XB + 28, YB)
        End If
        ' These texts are right-aligned in a 100-pixel box that starts at the plot's right edge.
        YB = gCenterY + 60
        gTitleFormat.Alignment = StringAlignment.Far

        Dim rr1 As RectangleF
        rr1 = New RectangleF(gPlotrect.Right, YB, 100, 15)
        g.DrawString("Mount Height: " & Math.Round(gdMHScale, 1) & DistTag, gdLegFont, New SolidBrush(ss.Color_TextLegend), rr1, gTitleFormat)
        YB = YB + 15
        rr1 = New RectangleF(gPlotrect.Right, YB, 100, 15)
        ' gdScaleWidth × 2 equals gdWidth from DrawPlot, so this value is not affected by lowering
        ' in Load_C_Data.
        g.DrawString("Grid Width: " & Math.Round((gdScaleWidth * 2), 1) & DistTag, gdLegFont, New SolidBrush(ss.Color_TextLegend), rr1, gTitleFormat)

        YB = YB + 30

        rr1 = New RectangleF(gPlotrect.Right, YB, 100, 15)
        g.DrawString("Total LLF: " & gdLLF, gdLegFont, New SolidBrush(ss.Color_TextLegend), rr1, gTitleFormat)

    End Sub
    ''' <summary>
    ''' Draws translucent "House Side" and "Street Side" boxes inside the top and bottom of the
    ''' plot, matching the 180° and 0° horizontal directions used in Load_C_Data.
    ''' </summary>
    Public Sub MakeStreetLabels()
        Dim XB, YB, LMID As Single
        Dim LegendWidth As Single = 66
        Dim sLabel As String
        Dim i As Int32
        Dim jHalfWidth As Single
        Dim legendX As Single
        Dim WallFormat As New StringFormat

        YB = gPlotrect.Bottom + 7


        XB = (gPlotrect.Left + 8)
        LMID = XB + (LegendWidth \ 2)
        WallFormat.Alignment = StringAlignment.Center


        Dim GradientBox As New RectangleF(XB, gPlotrect.Top + 8, LegendWidth, 14)

        Dim LegLine As New System.Drawing.Drawing2D.LinearGradientBrush(GradientBox, Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        Dim gLegLineBorder As New Pen(Color.FromArgb(140, ss.gc_GridLine.R, ss.gc_GridLine.G, ss.gc_GridLine.B))

        g.FillRectangle(LegLine, GradientBox)
        g.DrawRectangle(gLegLineBorder, GradientBox.Left, GradientBox.Top, GradientBox.Width, GradientBox.Height)
        g.DrawString("House Side", gdLegFont, LegBrush, GradientBox, WallFormat)


        'street
        GradientBox = New RectangleF(XB, gPlotrect.Bottom - 12 - 8, LegendWidth, 14)
        LegLine = New System.Drawing.Drawing2D.LinearGradientBrush(GradientBox, Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), System.Drawing.Drawing2D.LinearGradientMode.Vertical)


        g.FillRectangle(LegLine, GradientBox)
        g.DrawRectangle(gLegLineBorder, GradientBox.Left, GradientBox.Top, GradientBox.Width, GradientBox.Height)
        g.DrawString("Street Side", gdLegFont, LegBrush, GradientBox, WallFormat)

    End Sub
    ''' <summary>
    ''' Returns the straight-line distance, which is never negative. Example: (0, 0) to (3, 4) gives
    ''' 5.
    ''' </summary>
    Public Function Points_DistBetween(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Single
        Dim xdist, ydist As Single
        If X1 < X2 Then
            xdist = X2 - X1
        Else
            xdist = X1 - X2
        End If

        'FIND YdIFF
        If Y1 < Y2 Then
            ydist = Y2 - Y1
        Else
            ydist = Y1 - Y2
        End If

        Points_DistBetween = CSng(Math.Sqrt(xdist ^ 2 + ydist ^ 2))
    End Function
    ''' <summary>
    ''' Draws a 90×45 side-view box below its title at (l, t), with a dashed vertical centre line, a
    ''' red dashed ray at the tilt angle from the top centre, and a small square rotated by the
    ''' tilt.
    ''' </summary>
    Public Sub MakeSideBox(t As Single, l As Single, ang As Single, Title As String)
        Dim THeight As Single
        Dim HorizScale As Single
        Dim gMaxFc As Single
        Dim x As Single, y As Single
        Dim XStart As Single, YStart As Single, XWidth As Single, RectAngle As Single, YHeight As Single
        Dim newX As Single, newY As Single, HalfX As Single, HalfY As Single
        Dim InnerWidth As Single
        Dim LeftEdge As Single, TopEdge As Single
        Dim TR1 As RectangleF = New RectangleF(l, t, 90, 18)
        Dim R2 As Rectangle = New Rectangle(l, t + 21, 90, 45)
        HalfX = CSng(R2.Width / 2) + R2.Left
        HalfY = CSng(R2.Height / 2) + R2.Top

        Dim BoxBrush As New System.Drawing.Drawing2D.LinearGradientBrush(R2, ss.gc_TopGradWin, ss.gc_BottomGradWin, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)

        'Set up title and text fonts and brushes
        gTitleFormat.Alignment = StringAlignment.Center
        g.DrawString(Title, gdLegFont, New SolidBrush(ss.Color_TextLegend), TR1, gTitleFormat)

        g.FillRectangle(BoxBrush, R2)
        g.DrawRectangle(New Pen(ss.gc_GridLine), R2)

        Dim aPen As New Pen(ss.gc_GridLine, 1)

        Dim dashValues() As Single = {2, 2}
        aPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        aPen.DashPattern = dashValues
        x = R2.Left + (CSng(R2.Width / 2))
        g.DrawLine(aPen, x, R2.Top, x, R2.Bottom)
        l = x
        aPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        g.DrawRectangle(aPen, R2)

        t = R2.Top
        Dim WhitePoint As New Pen(Color.Blue, 1)
        Dim blackPoint As New Pen(Color.Red, 1)


        Dim Dia As Single = 10
        t = R2.Top + (Dia / 2)
        l = HalfX + (Dia / 2)

        Dim m As New System.Drawing.Drawing2D.Matrix
        Dim mp As New System.Drawing.PointF(HalfX, R2.Top)
        Dim myRect As Rectangle = New Rectangle(l, t, Dia, Dia)


        Dim LuminaireBrush As New System.Drawing.Drawing2D.LinearGradientBrush(myRect, Color.LightGray, Color.SlateGray, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        Dim LuminWidth As Single
        ' The ray ends on the bottom edge when its 45-pixel drop stays within the 45-pixel half
        ' width, which is up to 45° with ang in degrees. Otherwise it ends on a side edge; for
        ' example, 60° gives a drop of 45 × tan 30° ≈ 26 pixels.
        LuminWidth = R2.Height * System.Math.Tan(System.Math.Abs(ang) / Radian)
        aPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        aPen.DashPattern = dashValues
        aPen.Color = Color.Red
        If ang >= 0 Then
            If LuminWidth <= (R2.Width / 2) Then
                g.DrawLine(aPen, HalfX, R2.Top, HalfX + LuminWidth, R2.Bottom)
            Else
                LuminWidth = (R2.Width / 2) * System.Math.Tan((90 - ang) / Radian)
                g.DrawLine(aPen, HalfX, R2.Top, R2.Right, R2.Top + LuminWidth)
            End If
            ' Both branches turn the square by -ang around the top centre, since 360 - ang is the
            ' same rotation for a negative ang.
            m.RotateAt(-ang, mp, Drawing2D.MatrixOrder.Append)
        Else
            If LuminWidth <= (R2.Width / 2) Then
                g.DrawLine(aPen, HalfX, R2.Top, HalfX - LuminWidth, R2.Bottom)
            Else
                LuminWidth = (R2.Width / 2) * System.Math.Tan((90 - Math.Abs(ang)) / Radian)
                g.DrawLine(aPen, HalfX, R2.Top, R2.Left, R2.Top + LuminWidth)
            End If
            m.RotateAt(360 - ang, mp, Drawing2D.MatrixOrder.Append)
        End If

        ' This replaces the Graphics transform, and ResetTransform below restores identity so that
        ' later drawing is not rotated.
        g.Transform = m

        g.FillRectangle(LuminaireBrush, HalfX - (Dia / 2), R2.Top - (Dia / 2), Dia, Dia)
        g.DrawRectangle(New Pen(Color.SlateGray), HalfX - (Dia / 2), R2.Top - (Dia / 2), Dia, Dia)

        g.ResetTransform()

    End Sub
    ''' <summary>
    ''' Draws the luminaire square centred horizontally and gdLocationINT data-grid steps from the
    ''' top, for example 6 × 301 / 12 - 5 ≈ 145.5 pixels, matching YDist in Load_C_Data.
    ''' </summary>
    Public Sub MakeLuminaire()
        Dim aPen As New Pen(ss.gc_GridLine, 1)
        Dim Dia As Single = 10
        Dim Y As Single
        Dim X As Single
        Dim GridSpc As Single
        GridSpc = (gdScale / (gdGridWidthINT * 2))
        Y = gPlotrect.Top + (gdLocationINT * GridSpc) - (Dia / 2)
        X = CSng(gPlotrect.Left + (gPlotrect.Width / 2) - (Dia / 2))

        Dim myRect As Rectangle = New Rectangle(X, Y, Dia, Dia)
        Dim LuminaireBrush As New System.Drawing.Drawing2D.LinearGradientBrush(myRect, Color.LightGray, Color.SlateGray, System.Drawing.Drawing2D.LinearGradientMode.Vertical)

        g.FillRectangle(LuminaireBrush, X, Y, Dia, Dia)
        g.DrawRectangle(New Pen(Color.SlateGray), X, Y, Dia, Dia)
    End Sub
    ''' <summary>
    ''' MyX and MyY are table coordinates with Y already top-down; it draws a dashed crosshair 13
    ''' pixels each way and a 5-pixel dot.
    ''' </summary>
    Private Sub MakeTraceLine(MyX As Single, MyY As Single, MyColor As Color)
        Dim PlotX As Single
        Dim PlotY As Single

        DashPen.Color = MyColor
        DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        DashPen.DashPattern = dashValues

        PlotY = CSng((gPlotrect.Height / gdScale) * MyY)
        PlotX = CSng((gPlotrect.Width / gdScale) * MyX)

        g.DrawLine(DashPen, gPlotrect.Left + PlotX - 13, gPlotrect.Top + PlotY, gPlotrect.Left + PlotX + 13, gPlotrect.Top + PlotY)
        g.DrawLine(DashPen, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY - 13, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY + 13)

        Dim Pnt As Rectangle = New Rectangle(gPlotrect.Left + PlotX - 2, gPlotrect.Top + PlotY - 2, 5, 5)

        g.FillEllipse(New SolidBrush(MyColor), Pnt)
    End Sub
    ''' <summary>
    ''' MyX and MyY are plot pixels with Y counted up from the bottom, as DrawPlot converts the pin.
    ''' It draws dashed lines from the left and top edges to 10 pixels past the point.
    ''' </summary>
    Private Sub MakeTraceLine2(MyX As Single, MyY As Single, MyColor As Color)
        Dim PlotX As Single
        Dim PlotY As Single


        DashPen.Color = MyColor
        DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        DashPen.DashPattern = dashValues


        PlotY = gPlotrect.Height - MyY
        PlotX = MyX

        g.DrawLine(DashPen, gPlotrect.Left, gPlotrect.Top + PlotY, gPlotrect.Left + PlotX + 10, gPlotrect.Top + PlotY)
        g.DrawLine(DashPen, gPlotrect.Left + PlotX, gPlotrect.Top, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY + 10)


        Dim Pnt As Rectangle = New Rectangle(gPlotrect.Left + PlotX - 2, gPlotrect.Top + PlotY - 2, 4, 4)

        g.FillEllipse(New SolidBrush(MyColor), Pnt)

    End Sub

    ''' <summary>
    ''' Passes the data and session settings to clsPlot; all drawing state is set later by DrawPlot.
    ''' </summary>
    Public Sub New(Data As DataClass, setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

End Class
