Friend Class clsIsoCA
    Inherits clsPlot

    Private PlotVal(8) As Single
    Private PlotDetails(8) As String
    Private PlotColor(8) As System.Drawing.Color

    Private PlotCount As Integer
    Private gdPlotLines As String
    Private gdShowMaxCd As Boolean
    Private cDataTable(0, 0) As Single
    Private gCenterY As Single
    Private gCenterX As Single
    Private gScaleMax As Single
    Private m_Height As Integer
    Private gdScale As Integer = 260
    Private m_maxAngle As Single = 90
    Private gdMaxH As Integer
    Private gdMaxV As Integer
    Private WidthInt As Integer
    Private HeightInt As Integer


    Private gPlotrect As System.Drawing.Rectangle

    Private g As System.Drawing.Graphics
    ''' <summary>
    ''' Semi-transparent blue: alpha 120, blue 250.
    ''' </summary>
    Private DashPen As System.Drawing.Pen = New System.Drawing.Pen(Color.FromArgb(CType(120, Byte), CType(0, Byte), CType(0, Byte), CType(250, Byte)))
    ''' <summary>
    ''' The dash pattern is 3 units on, 3 units off, measured in pen widths.
    ''' </summary>
    Private dashValues() As Single = New Single() {3, 3}
    Private PlotPen As New System.Drawing.Pen(System.Drawing.Color.Red, 1)

    Private gTextFormat As New System.Drawing.StringFormat

    ''' <summary>
    ''' Creates Iso Candela Plot image
    ''' </summary>
    ''' <param name="FileName">path and filename to use when saving image</param>
    ''' <param name="MyTitle">Plot Title, use NONE for no title</param>
    ''' <param name="PlotLinesAsPercent">Candela values as percent of max candela</param>
    ''' <param name="MaxAngle">Helps set plot scaling so the overall plot 
    ''' doesn't show the highest levels</param>
    Public Function DrawPlot(ByVal FileName As String, _
                             ByVal MyTitle As String, _
                             ByVal PlotLinesAsPercent As String, _
                             ByVal ShowMaxCdPoint As Boolean, _
                             ByVal MaxAngle As Single) As System.Drawing.Image


        Dim PlotWidth As Integer
        Dim PlotAngle As Integer

        m_maxAngle = MaxAngle
        gdPlotLines = PlotLinesAsPercent
        gdShowMaxCd = ShowMaxCdPoint

        ' Holds indices 0..gdScale + 1, which covers the 0..gdScale rows and columns that
        ' Load_B_Data fills.
        ReDim cDataTable(gdScale + 1, gdScale + 1)


        ' Make sure B values correctly set
        'no check to see if we have cenetered prctly since we are only plotting in one plane 
        If Not DC.HasFloodData Then
            ' Raises before anything is drawn. With MaxCdValue 0, every contour level would be 0.
            Err.Raise(-2147221504, "IsoCA.Init", "File not converted to B format.")
        ElseIf DC.B.MaxCdValue = 0 Then
            Err.Raise(-2147221504, "IsoCA.B.MAXCD", "Plot scale max cannot equal zero")
        End If

        'Figure out title for the plot
        If MyTitle = "" Then
            'Default Title
            MyTitle = "Iso" & modGlobal.CandelaText & " Plot"
        ElseIf UCase(MyTitle) = "NONE" Then
            'Let the calling routine set the title
            MyTitle = ""
            ' With no title, the caption band shrinks to 3 pixels.
            plotTop = 3
        End If


        WidthInt = gdScale
        HeightInt = gdScale
        ' A throwaway 1x1 bitmap gives a Graphics object for measuring text before the final image
        ' size is known.
        Dim tBitmap As Bitmap = New Bitmap(1, 1)
        If g IsNot Nothing Then g.Dispose()
        g = Graphics.FromImage(tBitmap)

        'declare
        Dim PlotTextXPos As Single
        Dim PlotTextYPos As Single

        Dim PlotTitleF As New StringFormat

        'set
        Dim LegendHeight As Single = 62
        ' The 62 pixels reserved for the legend fit four 12-pixel rows plus the 13-pixel
        ' max-candela entry at offset 48.
        If Not (mShowLegend) Then LegendHeight = 0


        Dim orgRect As Rectangle
        ' Only the width of this rectangle matters here. The height is recomputed further down
        ' once the plot size is known.
        orgRect = New System.Drawing.Rectangle(0, 0, mWidth - 1, m_Height - 1)

        Dim Caption As RectangleF
        Caption = New RectangleF(0, 1, mWidth - 1, plotTop)
        gTextFormat.Alignment = StringAlignment.Near

        Dim sizeF1 As New SizeF

        ' The label column is sized to the width of "1000" in the text font, plus 1 pixel.
        PlotTextXPos = g.MeasureString(1000, gdTextFont, PlotWidth, gTextFormat).Width + 1
        PlotTextYPos = 4
        'Make Plotwidth square
        PlotWidth = CType(orgRect.Width - (PlotTextXPos + PlotTextYPos), Integer)

        ' Set plot area for candela values
        gPlotrect = New Rectangle(CType(PlotTextXPos, Integer), CType(Caption.Bottom + 9, Integer), CType(PlotWidth, Integer), CType(PlotWidth, Integer))
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top

        'set new Height
        m_Height = CType(plotTop + LegendHeight + gPlotrect.Height + 18, Integer)


        orgRect = New System.Drawing.Rectangle(0, 0, mWidth - 1, m_Height - 1)

        'set new bitmap
        Dim oBitmap As System.Drawing.Bitmap
        oBitmap = New Bitmap(mWidth, m_Height)

        g.Dispose()
        tBitmap.Dispose()
        g = Graphics.FromImage(oBitmap)
        modGlobal.SetDrawQuality(g)

        'Fill background
        If mTransParent = False Then
            Dim LinearBrush As New System.Drawing.Drawing2D.LinearGradientBrush(orgRect, ss.gc_TopGrad, ss.gc_BottomGrad, _
                        Drawing2D.LinearGradientMode.BackwardDiagonal)
            Dim LinearBrushWin As New System.Drawing.Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, _
                        Drawing2D.LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(LinearBrush, orgRect)
            g.FillRectangle(LinearBrushWin, gPlotrect)
            LinearBrush.Dispose()
            LinearBrushWin.Dispose()
        End If
        'draw borders 
        Using BorderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(BorderPen, orgRect)
        End Using
        Using PlotBorderPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(PlotBorderPen, gPlotrect)
        End Using

        'TITLE
        PlotTitleF.Alignment = StringAlignment.Center

        'Draw title at top-center
        Using TitleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, TitleBrush, Caption, PlotTitleF)
        End Using

        'declare

        Dim LabelText As String
        Dim FontSpacer As Single = 12
        Dim GridLinePen As New Pen(ss.gc_GridLine, 1)
        Dim NewPosition As Single
        Dim ActualSpacing As Single
        Dim ActualPosition As Single
        Dim SpacingDegrees As Single

        'set based on max value
        SpacingDegrees = CType(m_maxAngle / 4.5, Single)
        ActualSpacing = CType((gCenterY - gPlotrect.Top) / 4.5, Single)

        'set
        gTextFormat.Alignment = StringAlignment.Far

        ''left side
        For PlotAngle = 0 To 4
            ' Lines below the center are labelled as negative angles. The zero line is drawn twice
            ' but labelled only once.
            ActualPosition = gCenterY + (ActualSpacing * PlotAngle)

            ' Draw gridline
            g.DrawLine(GridLinePen, gPlotrect.Left, ActualPosition, gPlotrect.Right, ActualPosition)

            'draw negative horizontal label and so on
            If PlotAngle > 0 Then
                ' Vertical labels keep two decimals, while horizontal labels are rounded to whole
                ' degrees.
                LabelText = Math.Round(PlotAngle * SpacingDegrees, 2).ToString() & "°"
                g.DrawString("-" & LabelText, gdTextFont, ss.Brush_Text,
                    New RectangleF(0, ActualPosition - 6, PlotTextXPos - 1, 10), gTextFormat)
            End If

            'right side
            ActualPosition = gCenterY - ActualSpacing * PlotAngle
            'draw gridline
            g.DrawLine(GridLinePen, gPlotrect.Left, ActualPosition, gPlotrect.Right, ActualPosition)
            LabelText = Math.Round(PlotAngle * SpacingDegrees, 2).ToString() + "°"
            g.DrawString(LabelText, gdTextFont, ss.Brush_Text,
                New RectangleF(0, ActualPosition - 6, PlotTextXPos - 1, 10), gTextFormat)
        Next PlotAngle

        gTextFormat.Alignment = StringAlignment.Center

        'top/bottom
        For PlotAngle = 0 To 4
            NewPosition = gCenterX + (ActualSpacing * PlotAngle)
            g.DrawLine(GridLinePen, NewPosition, gPlotrect.Top, NewPosition, gPlotrect.Bottom)

            LabelText = Math.Round(PlotAngle * SpacingDegrees, 0).ToString() & "°"
            g.DrawString(LabelText, gdTextFont, ss.Brush_Text,
                New RectangleF(NewPosition - 9, CType(gPlotrect.Top - 12, Integer), PlotTextXPos - 1, 10), gTextFormat)

            NewPosition = gCenterX - (ActualSpacing * PlotAngle)
            'draw gridline
            g.DrawLine(GridLinePen, NewPosition, gPlotrect.Top, NewPosition, gPlotrect.Bottom)
            If PlotAngle > 0 Then
                LabelText = Math.Round(PlotAngle * SpacingDegrees, 0).ToString() & "°"
                g.DrawString("-" & LabelText, gdTextFont, ss.Brush_Text,
                    New RectangleF(NewPosition - 9, CType(gPlotrect.Top - 12, Integer), PlotTextXPos - 1, 10), gTextFormat)
            End If
        Next PlotAngle

        'corner ticks
        Dim TickLen As Single = 12
        ' Nine spacings span the plot, so the ticks at 1..8 cover every interior position,
        ' including the center.
        For PlotAngle = 1 To 8

            ' vertical tickmarks
            NewPosition = gPlotrect.Top + (PlotAngle * ActualSpacing)
            g.DrawLine(GridLinePen, gCenterX - (TickLen / 2), NewPosition, gCenterX + (TickLen / 2), NewPosition)

            ' horizontial tickmarks
            NewPosition = gPlotrect.Left + (PlotAngle * ActualSpacing)
            g.DrawLine(GridLinePen, NewPosition, gCenterY - (TickLen / 2), NewPosition, gCenterY + (TickLen / 2))
        Next PlotAngle
        GridLinePen.Dispose()

        Dim LblTop As Single = -32

        If Not DC.HasFloodData Then
            WriteERRORMsg("Type B Coords not available.")
        Else
            DeterminePlots()

            ' set drawing style to higher quality for these items
            g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighQuality

            ' Draw each data line (footcandle value) on the plot
            MakePlotLines()

            ' Set drawing style back to completely optimized
            g.SmoothingMode = Drawing.Drawing2D.SmoothingMode.HighSpeed

            If mShowLegend Then MakeLegend()

            MakeMaxLine()

            If DC.B.UplightWasReversed Then WriteERRORMsg("Plotting Uplight" & vbCrLf & "Test angles rotated 180 degrees.", gPlotrect.Top + 8)
        End If

        Return oBitmap

    End Function

    ''' <summary>
    ''' Draws a dashed line to the point of max candela
    ''' </summary>
    ''' <remarks>If Show Max Candela Point = True</remarks>
    Private Sub MakeMaxLine()

        If gdShowMaxCd Then

            ' Set up pen for marking point of maximum candela
            DashPen.DashStyle = Drawing2D.DashStyle.Custom
            DashPen.DashPattern = dashValues

            ' Draw dashed lines to point of maximum candela
            Dim ActualPosition As Single = CType((gPlotrect.Height / gdScale) *
                (gdScale - gdMaxV), Single)
            Dim NewPosition As Single = CType((gPlotrect.Width / gdScale) * gdMaxH, Single)

            g.DrawLine(DashPen, gPlotrect.Left, gPlotrect.Top + ActualPosition, gPlotrect.Right, gPlotrect.Top + ActualPosition)
            g.DrawLine(DashPen, gPlotrect.Left + NewPosition, gPlotrect.Top, gPlotrect.Left + NewPosition, gPlotrect.Bottom)

            ' draw small solid circle at intersection of dashed lines
            ' to identify point of maximum candela

            Dim SmallCircleRect As Rectangle = New Rectangle(CType(gPlotrect.Left + NewPosition - 2, Integer),
                CType(gPlotrect.Top + ActualPosition - 2, Integer), 4, 4)
            Using CircleBrush As New SolidBrush(Color.Blue)
                g.FillEllipse(CircleBrush, SmallCircleRect)
            End Using

        End If

    End Sub


    Private Sub DeterminePlots()
        Dim i As Integer

        Load_B_Data()


        'get desired plot lines
        Dim stringarray() As String
        stringarray = Split(gdPlotLines, ",")

        'store into PlotCount
        PlotCount = stringarray.Length

        'throw errors
        If PlotCount > 8 Then PlotCount = 8
        If PlotCount = 0 Then
            Err.Raise(100, , "No desired footcandle values available.")
        ElseIf PlotCount > 9 Then
            Err.Raise(100, , "Too many desired footcandle values available, 9 allowed.")
        End If

        For i = 0 To PlotCount - 1
            ' Each entry is a percent of peak candela. For example, "50" with a MaxCdValue of
            ' 12000 gives a 6000 cd level. A non-numeric entry fails the conversion and throws.
            PlotVal(i) = CType(stringarray(i) / 100 * DC.B.MaxCdValue, Single)
            ' Plots wider than 230 pixels show the candela value alongside the percent; narrower
            ' ones show only the percent.
            If mWidth > 230 Then
                PlotDetails(i) = "Cd: " & ToPrettyNumber(PlotVal(i), 0) & ", " &
                    ToPrettyNumber(CType(stringarray(i), Single), 0) & "%"
            Else
                PlotDetails(i) = "Cd: " & ToPrettyNumber(CType(stringarray(i), Single), 0) & "%"
            End If

        Next i

        'set plot colors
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
    ''' loop through candela data and set to candela circle
    ''' data array (cDataTable) for determining plot lines
    ''' </summary>
    Private Sub Load_B_Data()
        Dim Col As Integer
        Dim Row As Single


        Dim VAngle As Single
        Dim Hangle As Single
        Dim C1 As Single
        Dim C2 As Single
        Dim RowPrevious As Integer
        Dim RowNext As Integer
        Dim ColPrevious As Integer
        Dim ColNext As Integer
        Dim VPerc As Single
        Dim HPerc As Single
        Dim Col1Q1 As Single
        Dim Col1Q2 As Single
        Dim CurVal As Single
        Dim MaxVal As Single


        For Row = 0 To HeightInt
            ' Get vertical angle

            VAngle = CType((CType(Row, Single) / gdScale * (m_maxAngle * 2)) - m_maxAngle, Single)

            ' Look up vertical angle: Verical point may be bracketed by two angle meadurement

            ' determine ratio

            VPerc = -1

            ' Expects Verticals in descending order. A bracket is found only where Verticals(prev)
            ' > VAngle > Verticals(next).
            For i As Integer = 1 To DC.B.VerticalCount - 1
                RowPrevious = i - 1
                RowNext = i

                If (DC.B.Verticals(RowPrevious) = VAngle) Then
                    VPerc = 1
                    Exit For
                ElseIf (DC.B.Verticals(RowNext) = VAngle) Then
                    RowPrevious = RowNext
                    VPerc = 1
                    Exit For
                ElseIf DC.B.Verticals(RowPrevious) > VAngle And DC.B.Verticals(RowNext) < VAngle Then
                    ' This is the fraction of the way from the previous measured angle toward the
                    ' next. For example, with prev 10, next 0 and VAngle 7.5, it gives (7.5 - 10)
                    ' / (0 - 10) = 0.25.
                    VPerc = (VAngle - DC.B.Verticals(RowPrevious)) / (DC.B.Verticals(RowNext) - DC.B.Verticals(RowPrevious))
                    Exit For
                End If
            Next

            ' We have found values to use in interpolations
            For Col = 0 To WidthInt
                ' Get horizontal angle
                Hangle = CType(Col / gdScale * (m_maxAngle * 2) - m_maxAngle, Single)

                ' Look up horizontial angle (may or may not be bracketed between two angles

                ' Determine ratio
                HPerc = -1

                ' Expects Horizontals in ascending order, the opposite of the vertical search.
                For i As Integer = 0 To DC.B.HorizontalCount - 2
                    ColPrevious = i
                    ColNext = i + 1

                    If (DC.B.Horizontals(ColPrevious) = Hangle) Then
                        HPerc = 1
                        Exit For

                    ElseIf (DC.B.Horizontals(ColPrevious) < Hangle And DC.B.Horizontals(ColNext) > Hangle) Then
                        ' This is the same fraction as VPerc. With prev 0, next 10 and Hangle 2.5,
                        ' it gives 0.25.
                        HPerc = CType((Hangle - DC.B.Horizontals(ColPrevious)) / (DC.B.Horizontals(ColNext) - DC.B.Horizontals(ColPrevious)), Single)
                        Exit For
                    End If
                Next

                If Not (HPerc = -1) And Not (VPerc = -1) Then

                    If VPerc = 1 And HPerc = 1 Then
                        CurVal = DC.B.Candelas(RowPrevious, ColPrevious)

                    ElseIf (VPerc <> 1) And (HPerc = 1) Then

                        C1 = DC.B.Candelas(RowPrevious, ColPrevious)
                        C2 = DC.B.Candelas(RowNext, ColPrevious)

                        CurVal = GetRatio(C1, C2, VPerc)


                    ElseIf (VPerc = 1) And (HPerc <> 1) Then

                        C1 = DC.B.Candelas(RowPrevious, ColPrevious)
                        C2 = DC.B.Candelas(RowPrevious, ColNext)

                        CurVal = GetRatio(C1, C2, HPerc)


                    Else
                        ' Interpolate on vertical first

                        ' Left array
                        C1 = DC.B.Candelas(RowPrevious, ColPrevious)

                        C2 = DC.B.Candelas(RowNext, ColPrevious)
                        Col1Q1 = GetRatio(C1, C2, VPerc)


                        ' Right array
                        C1 = DC.B.Candelas(RowPrevious, ColNext)
                        C2 = DC.B.Candelas(RowNext, ColNext)
                        Col1Q2 = GetRatio(C1, C2, VPerc)


                        ' now interpolate horizontial

                        CurVal = GetRatio(Col1Q1, Col1Q2, HPerc)

                    End If
                    'If you make the plot wider, 
                    'you'd have to setup Center on the plot
                    If CurVal >= MaxVal Then
                        gdMaxH = Col
                        gdMaxV = CInt(Row)
                        MaxVal = CurVal
                    End If
                    cDataTable(Row, Col) = CurVal
                End If
            Next Col

        Next Row


    End Sub

    ''' <summary>
    ''' Draw each data line (footcandle value) on the plot
    ''' </summary>
    Private Sub MakePlotLines()
        Dim Col As Integer
        Dim Row As Integer
        Dim CdCount As Integer


        Dim RowLo As Single
        Dim RowHi As Single
        Dim CurRowMinusCdValue As Single
        Dim CurRowPlusCd As Single
        Dim ColLo As Single
        Dim ColHi As Single
        Dim CurColMinusCd As Single
        Dim CurColPlusCd As Single
        Dim CdValue As Single
        Dim CurMid As Single


        For Row = 0 To gdScale - 1
            ' Look for lines of constant row (vertical)
            For Col = 0 To gdScale - 2
                CurRowMinusCdValue = cDataTable(Col, Row)
                ' cDataTable's first index is the vertical-angle row filled by Load_B_Data. Here
                ' Col walks vertical angles and Row walks horizontal ones, so this compares two
                ' vertically adjacent cells.
                CurRowPlusCd = cDataTable(Col + 1, Row)
                RowLo = Col
                RowHi = Col + 1

                For CdCount = 0 To PlotCount - 1
                    CdValue = PlotVal(CdCount)
                    ' The tests are strict, so a cell exactly equal to a level produces no dot. A
                    ' crossing is drawn at the midpoint between the two cells, always Col + 0.5,
                    ' and is not interpolated.
                    If (CdValue > CurRowMinusCdValue And CdValue < CurRowPlusCd) Or
                            (CdValue < CurRowMinusCdValue And CdValue > CurRowPlusCd) Then

                        ' If value is between the two, then use the value calculated between the
                        ' two data points as an offset from current point
                        CurMid = ((RowHi - RowLo) / 2) + RowLo


                        ' Passes the horizontal index as x and the vertical index as y, matching
                        ' how MakeMaxLine places gdMaxH and gdMaxV.
                        MakePlot(Row, CurMid, PlotColor(CdCount))

                        ' Only allow one point per gridline at current resolution -- this speeds up
                        ' the realtime version and still provides adequate resolution
                        Exit For


                    End If

                Next CdCount
            Next Col

            ' Look for lines of constant column
            For Col = 0 To gdScale - 2
                CurColMinusCd = cDataTable(Row, Col)
                CurColPlusCd = cDataTable(Row, Col + 1)
                ColLo = Col
                ColHi = Col + 1

                For CdCount = 0 To PlotCount - 1
                    CdValue = PlotVal(CdCount)
                    If (CdValue < CurColMinusCd And CdValue > CurColPlusCd) Or
                            (CdValue > CurColMinusCd And CdValue < CurColPlusCd) Then

                        ' If value is between the two, then use the value calculated between the
                        ' two data points as an offset from current point
                        CurMid = ((ColLo - ColHi) / 2) + ColHi


                        MakePlot(CurMid, Row, PlotColor(CdCount))

                        ' Only allow one point per gridline at current resolution -- this speeds up
                        ' the realtime version and still provides adequate resolution
                        Exit For


                    End If
                Next CdCount
            Next Col
        Next Row

    End Sub

    ''' <summary>
    ''' draw dot on the plot image
    ''' </summary>
    ''' <param name="xVal">cd plane (vertical)</param>
    ''' <param name="yVal">"height plane' (horizontal)</param>
    ''' <param name="MyColor">Color of dot</param>
    ''' <remarks>plot dot to Manipulate such that the 
    ''' middle of the plot is the coord 0,0 the top is
    '''  90 degrees and the rt side is 90 degrees so cd values
    '''  have to be turned on there side
    ''' </remarks>
    Public Sub MakePlot(ByVal xVal As Single, ByVal yVal As Single, ByVal MyColor As System.Drawing.Color)
        'define a sngle dot


        Dim xCo As Single
        Dim yCo As Single

        ' Flips the vertical index so that higher vertical angles draw nearer the top of the plot.
        yVal = gdScale - yVal

        'determine where in the X/Y/Scale plan is the location
        yCo = CType((gPlotrect.Height / gdScale) * yVal, Single)
        xCo = CType((gPlotrect.Width / gdScale) * xVal, Single)
        Using DotBrush As New SolidBrush(MyColor)
            g.FillRectangle(DotBrush, gPlotrect.Left + xCo, gPlotrect.Top + yCo, 1, 1)
        End Using

    End Sub

    ''' <summary>
    ''' Returns an average of two given values relative to a percentage
    ''' </summary>
    ''' <param name="v1">a candela value</param>
    ''' <param name="v2">A Candela value relative to V1 </param>
    ''' <param name="Perc">a percentage between the measured values,
    ''' where 0 gives v1 and 1 gives v2</param>
    ''' <returns>a satistical average of V2 and V1 relative to a percentage</returns>
    Public Function GetRatio(ByVal v1 As Single, ByVal v2 As Single, ByVal Perc As Single) As Single
        Dim myVal As Single

        If v1 = v2 Then
            myVal = v1

        Else
            If v1 > v2 Then

                ' Both branches equal v1 + (v2 - v1) * Perc. For example, v1 = 100, v2 = 200 and
                ' Perc 0.25 give 125, while v1 = 200, v2 = 100 give 175.
                myVal = (v1 - v2) * Perc
                myVal = v1 - myVal
            Else
                myVal = (v2 - v1) * Perc
                myVal = v1 + myVal

            End If

        End If

        Return myVal

    End Function

    Private Sub WriteERRORMsg(ByVal s As String, Optional TextTop As Single = 0)
        ' A TextTop of 0 means use the default position 20 pixels above the center, so position 0
        ' itself cannot be requested.
        If TextTop = 0 Then TextTop = gCenterY - 20
        Dim Location As System.Drawing.RectangleF

        Location = New System.Drawing.RectangleF(gPlotrect.Left / 2, CSng(TextTop), gPlotrect.Right, 30)


        gTextFormat.Alignment = StringAlignment.Center
        Using MsgBrush As New SolidBrush(Color.Red)
            g.DrawString(s, gdLegFont, MsgBrush, Location, gTextFormat)
        End Using


    End Sub

    Public Sub MakeLegend()
        Dim LegX As Single 'Horizontal location
        Dim LegY As Single 'Vertical location
        Dim i As Integer
        Dim d As String

        ' plot & text rows top to bottom, cols from horizontal going rt
        ' Bottom of font is 10, plus gap = 15

        LegY = CType(gPlotrect.Bottom + 5, Single)

        LegX = CType(gPlotrect.Left, Single)

        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid

        Dim orgLeg As Single = LegY

        For i = 0 To PlotCount - 1
            'set Legx placement every 4 th item
            If i <= 3 Then LegX = gPlotrect.Left - 9 _
                Else LegX = gCenterX

            If i = 4 Then LegY = orgLeg

            'draw rect and details
            Using LegBrush As New SolidBrush(PlotColor(i))
                g.FillRectangle(LegBrush, LegX, LegY, 9, 9)
            End Using
            g.DrawString(PlotDetails(i), gdLegFont, ss.Brush_Legend, LegX + 11, LegY - 2)

            'increment to next
            LegY += 12
        Next i

        If gdShowMaxCd Then

            ' Places this entry below the four 12-pixel rows: 4 * 12 = 48.
            LegY = orgLeg + 48
            LegX = CType(gPlotrect.Left - 9, Single)
            d = "Point of Max " & CandelaAbbrev & ": " & ToPrettyNumber(DC.MaxCdFromOriginal, 1)

            ' Set up pen for marking point of maximum candela
            DashPen.DashStyle = Drawing2D.DashStyle.Custom
            DashPen.DashPattern = dashValues

            ' Draw dashed line segment for legend
            Dim RectSmall As New Rectangle(CType(LegX, Integer),
                CType(LegY, Integer), 21, 13)
            g.DrawLine(DashPen, RectSmall.Left, CType(RectSmall.Top + RectSmall.Height / 2, Integer),
                RectSmall.Right, CType(RectSmall.Top + RectSmall.Height / 2, Integer))

            g.DrawString(d, gdLegFont, ss.Brush_Legend, LegX + 24, LegY)

        End If


    End Sub

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)


    End Sub

End Class
