' Renders an isocandela plot as a bitmap by interpolating photometric candela data onto a square
' grid and tracing contour levels over an angle grid. DrawPlot sizes a square plot area from the
' output width and the text font, then paints the background, borders, title and angle grid.
' DeterminePlots fills the cDataTable grid through Load_B_Data and turns the requested percentages
' into candela levels. MakePlotLines then scans that grid and dots the contours, followed by the
' legend and the max candela crosshair. The Graphics g, plot rectangle, center point and
' cDataTable are shared fields, so DrawPlot must set them before it calls the helpers in that
' order.
Option Explicit On 
Imports System.Drawing.Drawing2D
Imports System.Drawing

Class clsIsoCA
    Inherits clsPlot

    ''' <summary>
    ''' Candela level for each contour, filled by DeterminePlots from the requested percentages;
    ''' only indexes 0 to PlotCount-1 are read, and PlotCount is capped at 8.
    ''' </summary>
    Private PlotVal(8) As Single
    ''' <summary>
    ''' Legend text for each level, built alongside PlotVal.
    ''' </summary>
    Private PlotDetails(8) As String
    Private PlotColor(8) As Color
    Private PlotCount As Integer
    ''' <summary>
    ''' Comma-separated percentages of max candela, for example "10,50,90", stored by DrawPlot for
    ''' DeterminePlots.
    ''' </summary>
    Private gdPlotLines As String
    Private gdShowMaxCd As Boolean

    ''' <summary>
    ''' Interpolated candela grid indexed (row, column); row is the vertical-angle step and column
    ''' the horizontal-angle step, each 0 to gdScale mapping -m_maxAngle to +m_maxAngle. It is
    ''' recreated each DrawPlot, so cells outside the data stay 0.
    ''' </summary>
    Private cDataTable(0, 0) As Single

    Private gCenterY As Single          'Graph center
    Private gCenterX As Single          'Graph center
    Private gScaleMax As Single         'Maximum value plus 10% rounded
    Private m_Height As Integer
    ''' <summary>
    ''' Number of sampling steps across each axis of cDataTable, and the divisor that converts grid
    ''' indexes to pixels in MakePlot and MakeMaxLine.
    ''' </summary>
    Private gdScale As Integer = 260    'Scaling factor: plot coorinate modifier; +1 perimeter line
    ''' <summary>
    ''' Half the angle span shown; each axis runs from -m_maxAngle to +m_maxAngle.
    ''' </summary>
    Private m_maxAngle As Single = 90
    ''' <summary>
    ''' Grid column and row of the highest value found by Load_B_Data; MakeMaxLine reads them.
    ''' </summary>
    Private gdMaxH As Integer           'Max Cd H angle integer (0=Center)
    Private gdMaxV As Integer           'Max Cd V angle integer (0=Center)
    Private WidthInt As Integer
    Private HeightInt As Integer
    Private gPlotrect As Rectangle

    Private g As System.Drawing.Graphics

    ''' <summary>
    ''' Semi-transparent blue pen used for the max candela crosshair and its legend sample.
    ''' </summary>
    Private DashPen As Pen = New Pen(Color.FromArgb(120, 0, 0, 250))

    ''' <summary>
    ''' Dash pattern of 3 on and 3 off, in pen widths.
    ''' </summary>
    Private dashValues() As Single = {3, 3}
    Private PlotPen As New Pen(Color.Red, 1)
    Private gTextFormat As New StringFormat
   ''' <summary>
   ''' Returns a new bitmap mWidth wide with a height computed here. It raises an error before
   ''' drawing if there is no B-format data or if max candela is zero, because every level is a
   ''' percentage of it. MaxAngle sets the span of both axes.
   ''' </summary>
   Function DrawPlot( _
          ByVal FileName As String, _
          ByVal MyTitle As String, _
          ByVal PlotLinesAsPercent As String, _
          ByVal ShowMaxCdPoint As Boolean, _
          ByVal MaxAngle As Single) _
          As System.Drawing.Image

        m_maxAngle = MaxAngle
        gdPlotLines = PlotLinesAsPercent
        gdShowMaxCd = ShowMaxCdPoint
        ' The grid is recreated on every call so values from an earlier plot cannot carry over;
        ' the loops fill indexes 0 to gdScale.
        ReDim cDataTable(gdScale + 1, gdScale + 1)

        If DC.HasFloodData() = False Then
            Err.Raise(&H80040000, "IsoCA.Init", "File not converted to B format.")
        ElseIf DC.B.MaxCdValue = 0 Then
            Err.Raise(&H80040000, "IsoCA.B.MAXCD", "Plot scale max cannot equal zero")
        End If

        ' An empty title takes the report default; "none" in any case means no title, and plotTop
        ' shrinks so the plot starts near the top.
        If MyTitle = "" Then
            MyTitle = DC.Report.ISOCandelaText
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
            plotTop = 3
        End If

        WidthInt = gdScale
        HeightInt = gdScale

        '---------------------------------------------
        ' Need to pre-measure plot border so we can
        ' set the font sizes appropriately.
        '---------------------------------------------

        Dim plotImage As Bitmap
        Dim MyStringFormat As New StringFormat
        Dim plotwidth As Single
        Dim plotheight As Single
        Dim LegendHeight As Single = 62

        ' With no legend, no space is reserved for it below the plot.
        If mShowLegend = False Then LegendHeight = 0

        Dim BorderRect As Rectangle = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        Dim TitleRect As New RectangleF(0, 1, mWidth - 1, plotTop)
        Dim y_Offset As Single

        '---------------------------------------------------------------
        ' hold off on left margin yAxis width so we don't have
        ' to scale the graph twice. 'This Bitmap is just a throw-away.
        '---------------------------------------------------------------

        plotImage = New Bitmap(1, 1)
        ' Any Graphics left from a previous call is released before a measuring one is made on the
        ' 1x1 bitmap.
        If g IsNot Nothing Then g.Dispose()
        g = Graphics.FromImage(plotImage)

        gTextFormat.Alignment = StringAlignment.Near

        Dim buf As Integer
        ' The left margin is the width of the text 1000 plus one pixel, enough for the angle
        ' labels; plotheight is only reused as a 4 pixel right margin.
        plotwidth = g.MeasureString(1000, gdTextFont, buf, gTextFormat).Width + 1
        plotheight = 4

        '-------------------------------------------
        ' Determine plotrect size, any shape, now.
        '-------------------------------------------

        buf = CInt(BorderRect.Width - (plotwidth + plotheight))
        ' The plot area is square, its side being the border width minus both margins, placed 9
        ' pixels below the title; for example mWidth 300 with a 25 pixel margin gives 299 - 29 =
        ' 270.
        gPlotrect = New Rectangle( _
           CInt(plotwidth), CInt(TitleRect.Bottom + 9), _
           buf, buf)

        gCenterX = CSng((gPlotrect.Width / 2) + gPlotrect.Left)
        gCenterY = CSng((gPlotrect.Height / 2) + gPlotrect.Top)

        '------------------------------- -----------------
        ' Adjust height as necessary to accommodate squareness
        ' and room for legend
        y_Offset = 18

        ' Final height is title plus legend plus plot plus 18 pixels, and the real bitmap is
        ' created at that size.
        m_Height = CInt(plotTop + LegendHeight + gPlotrect.Height + y_Offset)
        BorderRect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        g.Dispose()
        plotImage.Dispose()
        plotImage = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(plotImage)
        SetDrawQuality(g)

        '--------------------------------------------
        ' Paint bottom border to server as background
        ' for consistency left to right. Rect to plot
        ' must not be 1 less.
        '--------------------------------------------

        If mTransParent = False Then
            ' Gradients are painted only for an opaque image: first the whole border, then the
            ' plot area over it.
            Dim myBrush As New LinearGradientBrush( _
                  BorderRect, _
                  ss.gc_TopGrad, _
                  ss.gc_BottomGrad, _
                  LinearGradientMode.BackwardDiagonal)

            Dim myBrushSmallR As New LinearGradientBrush( _
                  gPlotrect, _
                  ss.gc_TopGradWin, _
                  ss.gc_BottomGradWin, _
                  LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(myBrush, BorderRect)
            g.FillRectangle(myBrushSmallR, gPlotrect)
            myBrush.Dispose()
            myBrushSmallR.Dispose()
        End If

        ' With 9 we got a 1 pixel high line at bottom

        '--------------------------------------------------
        ' Now we can paint proper transparency over things
        '--------------------------------------------------
        Using BorderPen As New Pen(ss.Color_Border)
            ' Borders are drawn in both transparent and opaque modes.
            g.DrawRectangle(BorderPen, BorderRect)
        End Using
        Using PlotBorderPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(PlotBorderPen, gPlotrect)
        End Using
       
        MyStringFormat.Alignment = StringAlignment.Center

        '------------------------------------------------------
        ' K Now we know plot values and an idea of size needed
        '------------------------------------------------------
        Using TitleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, _
              TitleBrush, TitleRect, MyStringFormat)
        End Using

        '-------------------------------------------------------
        ' Now set up vertical grid lines and get info for plots
        '-------------------------------------------------------

        Dim PlotPen As New Pen(ss.gc_GridLine, 1)
        Dim mytext As String
        Dim LineSpacingSingleVert As Single
        Dim s, t As Single
        Dim i As Integer
        Dim AngleVert As Single

        ' Half the plot side is split into 4.5 steps, giving four grid lines each side of center
        ' plus a half step to the edge; with MaxAngle 90 each step is 20 degrees and the edge
        ' falls at 90.
        AngleVert = m_maxAngle / 4.5
        LineSpacingSingleVert = CSng((gCenterY - gPlotrect.Top) / 4.5)
        gTextFormat.Alignment = StringAlignment.Far

        '--------------------------
        ' Horizontal grid
        '--------------------------
        For i = 0 To 4
            ' Lines below center (larger pixel y) carry negative labels; at i = 0 this is the
            ' center line, which is labelled 0 once, by the upper-half call.
            s = gCenterY + (LineSpacingSingleVert * i)
            g.DrawLine(PlotPen, gPlotrect.Left, s, gPlotrect.Right, s)

            If i > 0 Then
                ' Horizontal-line labels keep up to 2 decimals and are right-aligned in the left
                ' margin.
                mytext = Math.Round(i * AngleVert, 2).ToString & "°"
                g.DrawString("-" & mytext, gdTextFont, _
                       ss.Brush_Text, _
                       New RectangleF(0, s - 6, plotwidth - 1, 10), _
                       gTextFormat)
            End If

            s = gCenterY - (LineSpacingSingleVert * i)
            g.DrawLine(PlotPen, gPlotrect.Left, s, gPlotrect.Right, s)
            mytext = Math.Round(i * AngleVert, 2).ToString & "°"
            g.DrawString(mytext, gdTextFont, _
                       ss.Brush_Text, _
                       New RectangleF(0, s - 6, plotwidth - 1, 10), _
                       gTextFormat)
        Next

        gTextFormat.Alignment = StringAlignment.Center

        '---------------------------
        ' Vertical grid, top part
        '---------------------------

        For i = 0 To 4
            ' Vertical lines use the same spacing because the plot is square; right of center is
            ' positive, with labels centered 12 pixels above the plot and rounded to whole
            ' degrees.
            t = gCenterX + (LineSpacingSingleVert * i)
            g.DrawLine(PlotPen, t, gPlotrect.Top, t, gPlotrect.Bottom)
            mytext = Math.Round(i * AngleVert, 0).ToString & "°"
            g.DrawString(mytext, gdTextFont, _
                         ss.Brush_Text, _
                         New RectangleF(t - 9, _
                                        gPlotrect.Top - 12, _
                                        plotwidth - 1, 10), _
                         gTextFormat)

            t = gCenterX - (LineSpacingSingleVert * i)
            g.DrawLine(PlotPen, t, gPlotrect.Top, t, gPlotrect.Bottom)
            If i > 0 Then
                mytext = Math.Round(i * AngleVert, 0).ToString & "°"
                g.DrawString("-" & mytext, gdTextFont, _
                             ss.Brush_Text, _
                             New RectangleF(t - 9, _
                                            gPlotrect.Top - 12, _
                                            plotwidth - 1, 10), _
                             gTextFormat)

            End If

        Next

        '-----------------------------------------------
        ' Paint tick marks every 22.5°, at gridlines
        '-----------------------------------------------

        Dim TickSize As Single = 12                   'Same width regardless of font size

        For i = 1 To 8
            ' Ticks sit at whole steps from the top and left edges, which falls halfway between
            ' grid lines because the center is 4.5 steps in; with MaxAngle 90 they mark ±10, ±30,
            ' ±50 and ±70 degrees.
            s = gPlotrect.Top + i * LineSpacingSingleVert
            g.DrawLine(PlotPen, _
                       CSng(gCenterX - (TickSize / 2)), s, _
                       CSng(gCenterX + (TickSize / 2)), s)

            t = gPlotrect.Left + i * LineSpacingSingleVert
            g.DrawLine(PlotPen, t, _
                       CSng(gCenterY - (TickSize / 2)), t, _
                       CSng(gCenterY + (TickSize / 2)))
        Next
        PlotPen.Dispose()

        If DC.HasFloodData = False Then
            WriteERRORMsg("Type B Coords not available.", 0)
        Else
            ' DeterminePlots must fill cDataTable and PlotVal before MakePlotLines reads them;
            ' smoothing is raised only while the dots are drawn.
            DeterminePlots()
            g.SmoothingMode = SmoothingMode.HighQuality

            MakePlotLines()

            g.SmoothingMode = SmoothingMode.HighSpeed
            If mShowLegend = True Then
                MakeLegend()
            End If

            ' Returns at once unless the max point was requested.
            MakeMaxLine()

            ' When the data reports an uplight reversal, a notice is written 8 pixels below the
            ' plot top.
            If DC.B.UplightWasReversed Then
                WriteERRORMsg("Plotting Uplight" & vbNewLine & _
                              "Test angles rotated 180 degrees.", _
                              gPlotrect.Top + 8)
            End If
        End If

        g.Dispose()
        ' g is disposed, but the bitmap goes to the caller.
        Return plotImage

    End Function

    ''' <summary>
    ''' Draws dashed horizontal and vertical lines across the plot through the grid cell Load_B_Data
    ''' found as the maximum, plus a 4 pixel blue dot there; the row is flipped as in MakePlot so
    ''' row 0 lies at the bottom.
    ''' </summary>
    Private Sub MakeMaxLine()

        If gdShowMaxCd = False Then Exit Sub

        Dim q As Rectangle
        DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
        DashPen.DashPattern = dashValues

        ' Example: a 260 pixel plot with gdMaxV 130 gives y = 1 * 130, the center line.
        Dim y As Single = CSng(((gPlotrect.Height / gdScale) * (gdScale - (gdMaxV))))
        Dim x As Single = CSng(((gPlotrect.Width / gdScale) * (gdMaxH)))

        g.DrawLine(DashPen, CSng(gPlotrect.Left), CSng(gPlotrect.Top + y), CSng(gPlotrect.Right), CSng(gPlotrect.Top + y))
        g.DrawLine(DashPen, CSng(gPlotrect.Left + x), CSng(gPlotrect.Top), CSng(gPlotrect.Left + x), CSng(gPlotrect.Bottom))


        ' The 4x4 dot is offset by 2 pixels so it is centered on the crossing.
        q = New Rectangle(CInt(gPlotrect.Left + x - 2), _
                      CInt(gPlotrect.Top + y - 2), _
                      4, 4)

        Using CircleBrush As New SolidBrush(Color.Blue)
            g.FillEllipse(CircleBrush, q)
        End Using


    End Sub

    ''' <summary>
    ''' Fills the grid first, then turns each percentage into a candela level of DC.B.MaxCdValue;
    ''' for example "25" with a max of 4000 cd gives a level of 1000. Entries past the eighth are
    ''' ignored.
    ''' </summary>
    Private Sub DeterminePlots()
        'Note:  Because clsIso keeps track of the angle additions
        '       in determining proper direction to sweep surface plot
        '       We can treat 0 to 90° the same as 180° to 270°
        '       The origin is always, always 360°, I hope!

        Dim i As Integer
        Load_B_Data()

        ' Each entry is parsed with CDbl, so every item in the list must be numeric.
        Dim p() As String = Split(gdPlotLines, ",")
        PlotCount = p.Length
        If PlotCount > 8 Then PlotCount = 8

        If PlotCount = 0 Then
            Err.Raise(100, , "No desired footcandle values available.")
        ElseIf PlotCount > 9 Then
            Err.Raise(100, , "Too many desired footcandle values available, 9 allowed.")
        End If

        For i = 0 To PlotCount - 1
            PlotVal(i) = CSng((CDbl(p(i)) / 100) * DC.B.MaxCdValue)
            ' Above 230 pixels wide the label shows both the candela value and the percent;
            ' narrower plots show only the percent.
            If mWidth > 230 Then
                PlotDetails(i) = DC.Report.CandelaAbbrev & ": " & ToPrettyNumber(PlotVal(i), 0) & _
                                    ", " & ToPrettyNumber(CSng(p(i)), 0) & "%"
            Else
                PlotDetails(i) = DC.Report.CandelaAbbrev & ": " & ToPrettyNumber(CSng(p(i)), 0) & "%"
            End If

        Next i

        ' Eight fixed colors; index i pairs with PlotVal(i) and PlotDetails(i).
        PlotColor(0) = gc_Red
        PlotColor(1) = gc_Orange
        PlotColor(2) = gc_LightBlue
        PlotColor(3) = gc_Blue
        PlotColor(4) = gc_LightGreen
        PlotColor(5) = gc_Green
        PlotColor(6) = gc_LightPurple
        PlotColor(7) = gc_Purple

    End Sub

    ''' <summary>
    ''' Samples the photometric table onto the square grid by linear interpolation in vertical and
    ''' horizontal angle, and records the cell with the highest value in gdMaxH and gdMaxV. Cells
    ''' whose angles the table does not bracket are left unchanged.
    ''' </summary>
    Private Sub Load_B_Data()
        Dim i As Integer
        Dim y As Single
        Dim x As Integer
        Dim xLow As Integer, xHigh As Integer
        Dim sweepAngleV1 As Single
        Dim sweepAngleH1 As Single
        Dim linhv As Single, linvh As Single, linhh As Single
        Dim y1 As Single
        Dim yLow As Integer, yHigh As Integer
        Dim yRatio As Single, xRatio As Single
        Dim ma As Single
        ' maxFound starts at 0, and the >= test means that among equal maxima the last cell
        ' scanned (highest row, then column) wins.
        Dim maxFound As Single
        

        ' Rows run from -m_maxAngle at y = 0 to +m_maxAngle at y = gdScale; with MaxAngle 90, y =
        ' 65 gives 65/260*180 - 90 = -45 degrees.
        For y = 0 To HeightInt
            '------------------------------------------
            ' Vertical sweep angle
            '------------------------------------------

            sweepAngleV1 = y / gdScale * (m_maxAngle * 2) - m_maxAngle
            ' xRatio = 1 marks an exact hit on a vertical angle. If no pair brackets the angle, it
            ' stays -1 and the row is not plotted.
            xRatio = -1
            ' Interpolation needs Verticals(yLow) above and Verticals(yHigh) below the angle. For
            ' example Verticals 10 then 0 with angle 7.5 gives (7.5-10)/(0-10) = 0.25, the
            ' fraction from yLow toward yHigh. The strict tests keep that fraction between 0 and
            ' 1, so 1 signals an exact hit.
            For i = 1 To DC.B.VerticalCount - 1
                yLow = i - 1
                yHigh = i
                If DC.B.Verticals(yLow) = sweepAngleV1 Then     'Right on
                    xRatio = 1
                    Exit For
                ElseIf DC.B.Verticals(yHigh) = sweepAngleV1 Then
                    ' On an exact hit at the upper point, yLow is moved there so the later
                    ' Candelas lookups use the matching row.
                    yLow = yHigh
                    xRatio = 1
                    Exit For
                ElseIf DC.B.Verticals(yLow) > sweepAngleV1 And _
                       DC.B.Verticals(yHigh) < sweepAngleV1 Then

                    xRatio = (sweepAngleV1 - DC.B.Verticals(yLow)) / (DC.B.Verticals(yHigh) - DC.B.Verticals(yLow))
                    Exit For
                End If

            Next i

            For x = 0 To WidthInt
                '------------------------------------------
                ' horizontal sweep angle
                '------------------------------------------
                sweepAngleH1 = CSng(x / gdScale * (m_maxAngle * 2) - m_maxAngle)
                yRatio = -1

                '---------------------------------------------------------
                ' For horizontal lines, use both H1 and H2 candela points
                ' in order to find intermediate Vertical step
                '---------------------------------------------------------

                For i = 0 To DC.B.HorizontalCount - 2
                    ' Horizontals are bracketed in ascending order, the opposite of the vertical
                    ' test; only the lower point is checked for an exact hit, so the last angle is
                    ' handled after the loop.
                    xLow = i
                    xHigh = i + 1

                    If DC.B.Horizontals(xLow) = sweepAngleH1 Then
                        yRatio = 1
                        Exit For            'Right on; xHigh corresponds perfectly
                    ElseIf DC.B.Horizontals(xLow) < sweepAngleH1 And _
                           DC.B.Horizontals(xHigh) > sweepAngleH1 Then
                        ' Example: Horizontals 0 and 22.5 with angle 9 give a yRatio of 0.4.
                        yRatio = (sweepAngleH1 - DC.B.Horizontals(xLow)) / (DC.B.Horizontals(xHigh) - DC.B.Horizontals(xLow))
                        Exit For
                    End If
                Next i

                ' An exact match on the final horizontal angle is caught here, since the loop
                ' never tests it as xLow.
                If yRatio = -1 AndAlso DC.B.Horizontals(DC.B.HorizontalCount - 1) = sweepAngleH1 Then
                    xLow = DC.B.HorizontalCount - 1
                    yRatio = 1
                End If

                ' A cell is written only when both angles are covered by the table.
                If yRatio <> -1 And xRatio <> -1 Then

                    ' Candelas is indexed (vertical, horizontal). Exact hits are read directly,
                    ' and a single fraction interpolates along one axis. Two fractions give
                    ' bilinear interpolation: first along the vertical at both bracketing
                    ' horizontals, then between those two results.
                    If xRatio = 1 And yRatio = 1 Then
                        'Right on both
                        linvh = DC.B.Candelas(yLow, xLow)
                    ElseIf xRatio <> 1 And yRatio = 1 Then
                        'Right on H1/2, but APA is between H1 and H2, v1 and Hv2
                        linhh = DC.B.Candelas(yLow, xLow)
                        linhv = DC.B.Candelas(yHigh, xLow)
                        linvh = GetRatio(linhh, linhv, xRatio)
                    ElseIf xRatio = 1 And yRatio <> 1 Then
                        'Right on v1/2, but APA is between H1 and H2
                        linhh = DC.B.Candelas(yLow, xLow)
                        linhv = DC.B.Candelas(yLow, xHigh)
                        linvh = GetRatio(linhh, linhv, yRatio)
                    Else
                        'APA is in between all points
                        linhh = DC.B.Candelas(yLow, xLow)        'H1V1
                        linhv = DC.B.Candelas(yHigh, xLow)       'H1V2
                        y1 = GetRatio(linhh, linhv, xRatio)
                        linhh = DC.B.Candelas(yLow, xHigh)       'H2V1
                        linhv = DC.B.Candelas(yHigh, xHigh)      'H2V2
                        ma = GetRatio(linhh, linhv, xRatio)
                        linvh = GetRatio(y1, ma, yRatio)
                    End If

                    If linvh >= maxFound Then
                        gdMaxH = x
                        gdMaxV = CInt(y)
                        maxFound = linvh
                    End If

                    ' Stored as (row, column), the layout MakePlotLines and MakePlot expect.
                    cDataTable(CInt(y), x) = linvh

                End If

            Next x

        Next y

    End Sub
    ''' <summary>
    ''' Traces contours as dots. For each pair of neighbouring cells, first down every column and
    ''' then along every row, a level strictly between the two values gets a 1 pixel dot midway
    ''' between them. Only the first matching level in list order is drawn for a pair, and a cell
    ''' exactly equal to a level marks nothing.
    ''' </summary>
    Private Sub MakePlotLines()

        Dim x As Integer, y As Integer
        Dim yLessT As Single, yMoreT As Single     'Points to be tested
        Dim xLessT As Single, xMoreT As Single
        Dim tVal As Single
        Dim p As Integer                           'index of PlotVal entry
        Dim R As Single

        '-----------------------
        ' perform horizontals
        '-----------------------

        For x = 0 To gdScale
            For y = 0 To gdScale - 1
                '--------------------
                ' Get the test set
                '--------------------
                yLessT = cDataTable(y, x)
                yMoreT = cDataTable(y + 1, x)
                xLessT = y
                xMoreT = y + 1
                For p = 0 To PlotCount - 1
                    tVal = PlotVal(p)
                    If (tVal > yLessT And tVal < yMoreT) Or _
                       (tVal < yLessT And tVal > yMoreT) Then
                        ' Midpoint of the two rows; for example values 900 and 1100 at rows 40 and
                        ' 41 put a 1000 cd dot at row 40.5 in column x.
                        R = (((xMoreT - xLessT) / 2) + xLessT)
                        MakePlot(x, R, PlotColor(p))
                        Exit For        'Since p is forced to exit on failure: 9.3.08
                    End If
                Next p
            Next y

            '-------------------------
            ' Now do the verticals
            '-------------------------

            For y = 0 To gdScale - 1
                '--------------------
                ' Get the test set
                '--------------------
                yLessT = cDataTable(x, y)            'Wrong order introduced error
                ' In this pass x acts as the row and y as the column, so neighbours are compared
                ' along a row.
                yMoreT = cDataTable(x, y + 1)
                xLessT = y
                xMoreT = y + 1

                For p = 0 To PlotCount - 1
                    tVal = PlotVal(p)
                    If (tVal < yLessT And tVal > yMoreT) Or _
                       (tVal > yLessT And tVal < yMoreT) Then
                        ' This is the same midpoint, y + 0.5, written the other way round; it is
                        ' passed as the column, with x as the row.
                        R = ((xLessT - xMoreT) / 2) + xMoreT
                        MakePlot(R, x, PlotColor(p))
                        Exit For
                    End If                                          'R is proper
                Next p

            Next y

        Next x

    End Sub

    ''' <summary>
    ''' Converts grid coordinates (column, row) to pixels and fills one pixel. The row is flipped so
    ''' row 0, the most negative vertical angle, lands at the bottom; in a 300 pixel plot, row 130
    ''' becomes 130 * 300/260 = 150 pixels down, the center.
    ''' </summary>
    Sub MakePlot(ByVal xVal As Single, ByVal yVal As Single, ByVal MyColor As Color)

        ' Objective:  To place a point on an x y plot that has 0,0 at bottom left
        ' Test this by calling the routine several times with a graph with 0,0 at lower left
        ' In this case it'll be topleft 0,0 and we'll reverse y coordinates.
        yVal = gdScale - yVal
        Dim y As Single = CSng(((gPlotrect.Height / gdScale) * (yVal)))
        Dim x As Single = CSng(((gPlotrect.Width / gdScale) * (xVal)))
        Using DotBrush As New SolidBrush(MyColor)
            g.FillRectangle(DotBrush, CSng(gPlotrect.Left + x), _
                            CSng(gPlotrect.Top + y), 1, 1)
        End Using

    End Sub

    ''' <summary>
    ''' Linear interpolation from v1 toward v2 by the fraction Perc; both unequal branches work out
    ''' to v1 + (v2 - v1) * Perc. For example v1 200, v2 100 and Perc 0.25 give 175, while v1 100
    ''' and v2 200 give 125.
    ''' </summary>
    Function GetRatio(ByVal v1 As Single, _
                      ByVal v2 As Single, _
                      ByVal Perc As Single) As Single

        ' Given 2 values and a percent, this function returns the
        ' appropriate larger value, because the ratio is within the the
        '   bounds of the higher and low number.
        ' 1202: Added test for difference.  If 2 are equal, return immediately.
        ' 1203: Repaired mathematical formula

        If v1 = v2 Then
            GetRatio = v1
        ElseIf v1 > v2 Then
            GetRatio = CSng((v1 - v2) * Perc)
            GetRatio = v1 - GetRatio
        Else
            GetRatio = CSng((v2 - v1) * Perc)
            GetRatio = v1 + GetRatio            'Mathematically, it's the same as + or -
        End If

    End Function
    ''' <summary>
    ''' A TextTop of 0, including one passed explicitly, means 20 pixels above the plot center. The
    ''' text is red in the legend font, centered in a 30 pixel high box starting at half the left
    ''' margin. This sets the shared gTextFormat alignment to center.
    ''' </summary>
    Private Sub WriteERRORMsg(ByVal s As String, _
                                     Optional ByVal TextTop As Single = 0)
        If TextTop = 0 Then TextTop = gCenterY - 20
        Dim TT As New RectangleF(CSng(gPlotrect.Left / 2), TextTop, gPlotrect.Right, 30)

        gTextFormat.Alignment = StringAlignment.Center
        Using MsgBrush As New SolidBrush(Color.Red)
            g.DrawString(s, gdLegFont, _
                   MsgBrush, TT, gTextFormat)
        End Using

    End Sub

    ''' <summary>
    ''' Lays out two columns of up to four entries: entries 0 to 3 start just left of the plot and 4
    ''' to 7 at the plot center. Each row is 12 pixels lower and has a 9 pixel color square with the
    ''' text beside it, inside the 62 pixels DrawPlot reserved.
    ''' </summary>
    Sub MakeLegend()

        Dim i As Integer
        Dim x, y As Single              'Location within legend
        Dim S As String

        Dim legendTop As Single = gPlotrect.Bottom + 5
        Dim legendLeft As Single = gPlotrect.Left
        PlotPen.Color = gc_Red
        PlotPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        Dim lines As Integer = PlotCount - 1
        y = legendTop

        For i = 0 To PlotCount - 1

            If i <= 3 Then
                x = legendLeft - 9
            Else
                x = gCenterX
            End If

            If i = 4 Then y = legendTop

            Using LegBrush As New SolidBrush(PlotColor(i))
                g.FillRectangle(LegBrush, x, y, 9, 9)
            End Using
            g.DrawString(PlotDetails(i), gdLegFont, ss.Brush_Legend, x + 11, y - 2)

            y += 12
        Next i

        If gdShowMaxCd = True Then

            ' The max candela entry takes the fifth row slot (4 x 12 pixels) of the left column,
            ' below the color entries, with a 21 pixel dashed sample drawn at the middle of a 13
            ' pixel box.
            y = legendTop + 48
            x = CSng(gPlotrect.Left - 9)

            ' The value comes from DC.MaxCdFromOriginal, shown with one decimal.
            S = "Point of Max " & DC.Report.CandelaAbbrev & ": " & _
                ToPrettyNumber(DC.MaxCdFromOriginal, 1)

            DashPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Custom
            DashPen.DashPattern = dashValues
            Dim q As New Rectangle(CInt(x), CInt(y), 21, 13)

            g.DrawLine(DashPen, q.Left, CInt(q.Top + (q.Height / 2)), q.Right, CInt(q.Top + (q.Height / 2)))
            g.DrawString(S, gdLegFont, ss.Brush_Legend, x + 24, y)

        End If

    End Sub

    ''' <summary>
    ''' All data and session settings go to clsPlot; DrawPlot does the per-plot setup.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, _
                      ByVal setting As SessionSettings)

        MyBase.New(Data, setting)

    End Sub

End Class
