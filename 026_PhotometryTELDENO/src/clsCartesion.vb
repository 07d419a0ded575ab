' Draws a rectangular candela chart for Type C or Type B photometry from the shared data object,
' with candela on the vertical axis and vertical angle on the horizontal axis. DrawPlot sizes a
' square grid from the configured width and paints the background, grid, title and axis labels. It
' then calls MakeData, which traces each selected plane through cCoord, and MakeLegend, which
' labels only the series MakeData flagged. cCoord draws with the graphics object and pen that
' DrawPlot and MakeData store in fields, so it works only during a DrawPlot call. Each series must
' set gIsFirstPlot before its first point.
Imports System.Drawing

Friend Class clsCartesion
    Inherits clsPlot

    Private cnt As Integer
    ''' <summary>
    ''' Pixel position of the previous point in the current series; cCoord draws from here to the
    ''' next point.
    ''' </summary>
    Private LastY As Single
    Private LastX As Single
    ''' <summary>
    ''' Bitmap sized to the finished chart, set at the end of DrawPlot; it holds the drawing only
    ''' when DrawPlot was given Nothing as its graphics context.
    ''' </summary>
    Public RastorImage As Image
    ''' <summary>
    ''' Vertical angle that maps to the right edge of the grid: 180 for Type B, the last vertical
    ''' angle for Type C.
    ''' </summary>
    Private gVertAngMax As Long
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single
    ''' <summary>
    ''' Candela value at the top of the grid, taken from the data's plot extents; cCoord divides by
    ''' it for vertical pixel scaling, hence the zero check in DrawPlot.
    ''' </summary>
    Private m_ScaleMax As Single
    ''' <summary>
    ''' Total image height, computed in DrawPlot once the grid size is known.
    ''' </summary>
    Private m_Height As Integer
    Private gIsFirstPlot As Boolean
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    ''' <summary>
    ''' Legend flags. For Type C, 0-3 are the 0, 90, 180 and 270 degree planes and 4 is the
    ''' maximum-candela plane; for Type B, 0-1 are the centre axes and 2-3 are the maximum-candela
    ''' lines.
    ''' </summary>
    Private IsPlotLine() As Boolean = New Boolean(4) {}
    Private Const DegSymb As String = "°"
    Private gPlotrect As Rectangle
    Private g As Graphics
    ''' <summary>
    ''' Custom dash of 3 on, 3 off in pen-width units, used for every dashed series and its legend
    ''' box.
    ''' </summary>
    Private dashValues() As Single = New Single() {3, 3}
    ''' <summary>
    ''' Shared pen whose colour and dash MakeData and MakeLegend reset before each series, because
    ''' cCoord always draws with it.
    ''' </summary>
    Private PlotPen As Pen = New Pen(System.Drawing.Color.Red, 1)

    ''' <summary>
    ''' Draws the whole chart and returns the graphics object used. A title of "NONE" in any letter
    ''' case removes the title and shrinks the top band to 8 pixels; an empty title takes the
    ''' report's polar candela text.
    ''' </summary>
    Friend Function DrawPlot(ByVal GraphicsContext As Graphics, ByVal ShowMaxCA As Boolean, ByVal MyTitle As String) As Graphics

        Dim XPlotStart As Integer, CANumbWidth As Single, AngleOffset As Single
        Dim CdLabel As String, AngleLabel As String
        Dim i As Single, NumTicks As Single, Increment As Single, StartAng As Single, DegAngWidth As Single 'X axis plot value
        Dim ia As Integer
        Dim sfL As New StringFormat
        Dim Legheight As Single = 22.0F
        Dim rArea As Rectangle
        Dim TextRect As RectangleF
        Dim BM As Bitmap
        Dim BMGraphic As Graphics
        g = GraphicsContext
        gCoordType = DC.PhotometryType
        gShowMaxCA = ShowMaxCA

        ' IIf evaluates both arguments, so both extents are computed; only the one for the active
        ' photometry type is kept.
        m_ScaleMax = IIf(gCoordType = Enums.FormatTypes.TypeC, DC.GetPlotExtentsFromCd(DC.C.MaxCdValue), DC.GetPlotExtentsFromCd(DC.B.MaxCdValue))

        If m_ScaleMax = 0 Then
            Throw New System.Exception("Max Cd cannot equal zero.")
        End If


        If MyTitle = "" And gCoordType = Enums.FormatTypes.TypeB Then
            MyTitle = DC.Report.PolarCandelaText()
        ElseIf MyTitle = "" Then
            MyTitle = DC.Report.PolarCandelaText()
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
            plotTop = 8
        End If


        ' A throwaway 1x1 bitmap supplies a Graphics for measuring text before the final image
        ' size is known.
        BM = New Bitmap(1, 1)
        BMGraphic = Graphics.FromImage(BM)


        If mShowLegend = False Then Legheight = 0.0!

        rArea = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        TextRect = New RectangleF(0, 1, mWidth - 1, plotTop)     'for the title
        Dim sfR As New StringFormat
        sfR.Alignment = StringAlignment.Far
        ' The left label column is at least as wide as "10000", or as wide as the top candela
        ' label when that label has four or more characters.
        If ToPrettyNumber(m_ScaleMax, 0).Length < 4 Then
            CANumbWidth = BMGraphic.MeasureString("10000", gdTextFont, XPlotStart, sfR).Width + 1
        Else
            CANumbWidth = BMGraphic.MeasureString(ToPrettyNumber(m_ScaleMax, 0), gdTextFont, XPlotStart, sfR).Width + 1
        End If
        DegAngWidth = BMGraphic.MeasureString("10", gdTextFont, XPlotStart, sfR).Width
        ' Grid side is the width left after the candela label column and room for the last angle
        ' label. Example: width 290 gives rArea width 289; with label widths 35 and 15 the side is
        ' 239, the grid is (35, 15, 239, 239) and its centre is (154.5, 134.5).
        XPlotStart = rArea.Width - (CANumbWidth + DegAngWidth)
        gPlotrect = New Rectangle(CANumbWidth, plotTop, XPlotStart, XPlotStart)
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top
        lDiv = gPlotrect.Width / 2 / m_ScaleMax

        ' Height is the title band, plus the legend band (22, or 0 without a legend), plus the
        ' grid, plus 12 for the angle-label row and 6 more below it; with the example above, 15 +
        ' 22 + 239 + 18 = 294.
        m_Height = plotTop + Legheight + gPlotrect.Height + 12 + 6
        rArea = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        BMGraphic.Dispose()
        BM.Dispose()
        BM = New Bitmap(mWidth, m_Height)

        ' When the caller supplies a graphics context, all drawing goes to it; the new bitmap is
        ' drawn on only when none is supplied.
        If IsNothing(g) Then g = Graphics.FromImage(BM)
        SetDrawQuality(g)

        ' Backgrounds are painted only when not transparent; the borders below are drawn either
        ' way.
        If mTransParent = False Then
            Dim BrushBK As New Drawing2D.LinearGradientBrush(rArea, ss.gc_TopGrad, ss.gc_BottomGrad, Drawing2D.LinearGradientMode.BackwardDiagonal)
            Dim BrushGridBK As New Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, Drawing2D.LinearGradientMode.BackwardDiagonal)

            'fills the end rect for the legend and title
            g.FillRectangle(BrushBK, rArea)

            'fills the grid area
            g.FillRectangle(BrushGridBK, gPlotrect)
            BrushBK.Dispose()
            BrushGridBK.Dispose()
        End If
        'border for the window
        Using borderPen As New Pen(ss.Color_Border), gridPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(borderPen, rArea)
            'border the grid area
            g.DrawRectangle(gridPen, gPlotrect)
        End Using

        sfL.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, TextRect, sfL)
        End Using

        ' Nine equal divisions on both axes. The loops draw the eight inner lines, and the grid
        ' border supplies the outer ones.
        NumTicks = 9
        Dim pen As Pen = New Pen(ss.gc_GridLine, 1)
        ' Candela step per division; for example, a scale of 900 gives labels 900, 800, ... 0 from
        ' top to bottom.
        Dim lVinc As Single = m_ScaleMax / NumTicks
        Increment = gPlotrect.Bottom - gPlotrect.Top
        Increment = Increment / NumTicks

        For ia = 1 To NumTicks - 1    'draw grid 
            i = Increment * ia + gPlotrect.Top
            g.DrawLine(pen, gPlotrect.Left, i, gPlotrect.Right, i)
        Next ia

        For ia = 1 To NumTicks - 1    'draw grid 
            i = Increment * ia + gPlotrect.Left
            g.DrawLine(pen, i, gPlotrect.Top, i, gPlotrect.Bottom)
        Next ia
        pen.Dispose()

        Dim DigitsBehind As Integer
        ' Scales of 5 or less show one decimal; for example, a scale of 4.5 gives steps of 0.5.
        If m_ScaleMax <= 5.0! Then DigitsBehind = 1 Else DigitsBehind = 0

        ' Ten labels, one per grid line including top and bottom, each centred on its line by the
        ' -6 offset; the bottom label "0" is prefixed with the candela abbreviation.
        For ia = 0 To NumTicks  'draw the labels and ticks
            i = Increment * ia + gPlotrect.Top
            CdLabel = ToPrettyNumber(CSng(m_ScaleMax - (lVinc * ia)), DigitsBehind)
            If CdLabel = "0" Then CdLabel = DC.Report.CandelaAbbrev & ": " & CdLabel
            g.DrawString(CdLabel, gdTextFont, ss.Brush_Text, New RectangleF(0, i - 6, CANumbWidth, 15), sfR)
        Next ia


        'get the plot value based on zero aling with the top of the grid area
        If gCoordType = Enums.FormatTypes.TypeB Then
            ' Type B angles run from -90 to 90 and are shifted by +90 in MakeData, so the axis
            ' spans 180 degrees and the labels read -70, -50, ... 90.
            StartAng = 20
            AngleOffset = -90
            gVertAngMax = 180  '&HB4&
        Else
            ' The Type C axis ends at the last vertical angle; a last angle of 90 gives labels 10,
            ' 20, ... 90. Labels are built by string concatenation, so non-integer steps show all
            ' their decimals.
            gVertAngMax = DC.C.Verticals(DC.C.VerticalCount - 1)
            StartAng = gVertAngMax / NumTicks
            AngleOffset = 0
        End If

        sfR.Alignment = StringAlignment.Center
        ' Angle labels start at the first inner grid line, so the left edge gets none. lVinc is
        ' reused here as the pixel x of each label.
        For ia = 1 To NumTicks
            lVinc = gPlotrect.Left + (Increment * ia)
            AngleLabel = (AngleOffset + (ia * StartAng)) & DegSymb
            g.DrawString(AngleLabel, gdTextFont, ss.Brush_Text, New RectangleF(lVinc - 9, gPlotrect.Bottom + 2, 26, 10), sfR)
        Next ia

        ' Smoothing is raised only for the data curves, then lowered for the legend.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        MakeData()
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        If mShowLegend Then MakeLegend()
        RastorImage = BM
        Return g
    End Function

    ''' <summary>
    ''' Plots each series as a polyline and sets its IsPlotLine flag for the legend. Pen colour,
    ''' dash and gIsFirstPlot are set before each series, so a series never joins onto the previous
    ''' one.
    ''' </summary>
    Private Sub MakeData()
        Dim IndexVal As Integer
        Dim VerInd As Integer
        ' For Type C, the 0 and 90 degree planes are solid blue and red, and the 180 and 270
        ' planes are dashed in the same colours. A plane missing from the data (index -1) is
        ' skipped, and its flag keeps its prior value.
        If gCoordType = Enums.FormatTypes.TypeC Then
            PlotPen.Color = gc_Blue
            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
            IndexVal = DC.C.GetHorizontalIndex(0)
            If IndexVal <> -1 Then
                gIsFirstPlot = True
                For VerInd = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(VerInd), DC.C.Horizontals(IndexVal), DC.C.Candelas(VerInd, IndexVal))
                Next VerInd
                IsPlotLine(0) = True
            End If

            PlotPen.Color = gc_Red
            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
            IndexVal = DC.C.GetHorizontalIndex(90)
            If IndexVal <> -1 Then
                gIsFirstPlot = True
                For VerInd = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(VerInd), DC.C.Horizontals(IndexVal), DC.C.Candelas(VerInd, IndexVal))
                Next VerInd
                IsPlotLine(1) = True
            End If

            PlotPen.Color = gc_Blue
            PlotPen.DashStyle = Drawing2D.DashStyle.Custom
            PlotPen.DashPattern = dashValues
            IndexVal = DC.C.GetHorizontalIndex(180)
            If IndexVal <> -1 Then
                gIsFirstPlot = True
                For VerInd = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(VerInd), DC.C.Horizontals(IndexVal), DC.C.Candelas(VerInd, IndexVal))
                Next VerInd
                IsPlotLine(2) = True
            End If

            PlotPen.Color = gc_Red
            PlotPen.DashStyle = Drawing2D.DashStyle.Custom
            PlotPen.DashPattern = dashValues
            IndexVal = DC.C.GetHorizontalIndex(270)
            If IndexVal <> -1 Then
                gIsFirstPlot = True
                For VerInd = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(VerInd), DC.C.Horizontals(IndexVal), DC.C.Candelas(VerInd, IndexVal))
                Next VerInd
                IsPlotLine(3) = True
            End If

            ' The maximum-candela plane is drawn in purple only when it is not one of the four
            ' planes already drawn; with ShowMaxCA off, its legend flag is cleared.
            If gShowMaxCA Then
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                If Not (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 0 Or DC.C.Horizontals(DC.C.MaxCdHorIndex) = 90 _
                   Or DC.C.Horizontals(DC.C.MaxCdHorIndex) = 180 Or DC.C.Horizontals(DC.C.MaxCdHorIndex) = 270) Then
                    gIsFirstPlot = True
                    For VerInd = 0 To DC.C.VerticalCount - 1
                        cCoord(DC.C.Verticals(VerInd), DC.C.Horizontals(DC.C.MaxCdHorIndex), DC.C.Candelas(VerInd, DC.C.MaxCdHorIndex))
                    Next VerInd
                    IsPlotLine(4) = True
                End If
            Else
                IsPlotLine(4) = False
            End If
        Else
            ' For Type B, both centre axes are always drawn and listed, with angles shifted by +90
            ' so that -90..90 maps onto the 0..180 x range.
            IsPlotLine(0) = True    'plases the vertical 0 or 180 value in the legend
            IsPlotLine(1) = True    'plases the horizontal 90 or 270 value in the legend

            PlotPen.Color = gc_Blue
            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
            gIsFirstPlot = True
            For VerInd = 0 To DC.B.VerticalCount - 1
                ' Vertical-axis curve: candela at each vertical angle in the horizontal centre
                ' column.
                cCoord(90 + DC.B.Verticals(VerInd), 90 + DC.B.Horizontals(DC.B.HorizontalCenterIndex), DC.B.Candelas(VerInd, DC.B.HorizontalCenterIndex))
            Next VerInd

            PlotPen.Color = gc_Red
            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
            gIsFirstPlot = True
            For VerInd = 0 To DC.B.HorizontalCount - 1
                ' Horizontal-axis curve: candela at each horizontal angle in the vertical centre
                ' row, plotted against the horizontal angle.
                cCoord(90 + DC.B.Horizontals(VerInd), 90 + DC.B.Verticals(DC.B.VerticalCenterIndex), DC.B.Candelas(DC.B.VerticalCenterIndex, VerInd))
            Next VerInd

            ' Dashed curves through the maximum-candela column and row are added only when
            ' ShowMaxCA is on and the maximum lies off the centre line.
            If Not DC.B.MaxCdHorIndex = DC.B.HorizontalCenterIndex And gShowMaxCA Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                gIsFirstPlot = True
                For VerInd = 0 To DC.B.VerticalCount - 1
                    cCoord(90 + DC.B.Verticals(VerInd), 90 + DC.B.Horizontals(DC.B.MaxCdHorIndex), DC.B.Candelas(VerInd, DC.B.MaxCdHorIndex))
                Next VerInd
                IsPlotLine(2) = True
            End If
            If Not DC.B.MaxCdVertIndex = DC.B.VerticalCenterIndex And gShowMaxCA Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                gIsFirstPlot = True
                For VerInd = 0 To DC.B.HorizontalCount - 1
                    cCoord(90 + DC.B.Horizontals(VerInd), 90 + DC.B.Verticals(DC.B.MaxCdVertIndex), DC.B.Candelas(DC.B.MaxCdVertIndex, VerInd))
                Next VerInd
                IsPlotLine(3) = True
            End If
        End If


    End Sub

    ''' <summary>
    ''' Maps one data point to pixels and draws a segment from the previous point. Example with grid
    ''' (35, 15, 239, 239), gVertAngMax 90 and scale 900: angle 45 at 450 cd gives x = 45 * 239 / 90
    ''' + 35 = 154.5 and y = 254 - 450 * 239 / 900 = 134.5, the grid centre.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        Dim x As Single, y As Single

        x = (Va * (gPlotrect.Width / gVertAngMax)) + gPlotrect.Left
        y = gPlotrect.Bottom - (CA * (gPlotrect.Height / m_ScaleMax))

        ' Values above the scale would fall above the image, so y is clamped to the image top, not
        ' to the grid top.
        If y <= 0 Then y = 0

        ' The first point of a series only records its position; each later call draws from the
        ' stored point.
        If gIsFirstPlot Then
            LastX = gPlotrect.Left
            LastY = y
            gIsFirstPlot = False
        Else
            g.DrawLine(PlotPen, LastX, LastY, x, y)
        End If

        LastX = x
        LastY = y
    End Sub

    ''' <summary>
    ''' Draws legend entries in two rows, 14 and 26 pixels below the grid. Columns sit at the grid's
    ''' left edge and 60 pixels to its right, and maximum-candela entries sit near the grid centre.
    ''' Solid series get a filled square and dashed series an outlined square drawn with the dashed
    ''' pen; only entries whose IsPlotLine flag is set appear.
    ''' </summary>
    Private Function MakeLegend() As Single
        Dim LegX As Single
        Dim LegY As Single
        Dim LegendText As String
        Dim posY As Single
        Dim posX As Single
        posY = gPlotrect.Bottom + 14
        posX = gPlotrect.Left
        Dim SolidBrush As New SolidBrush(gc_Blue)

        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        If gCoordType = Enums.FormatTypes.TypeC Then

            If IsPlotLine(0) Then
                LegY = posY
                LegX = posX
                LegendText = "- 0° H"
                g.FillRectangle(SolidBrush, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

            If IsPlotLine(1) Then
                LegY = posY + 12
                LegX = posX
                LegendText = "- 90° H"
                SolidBrush.Color = gc_Red
                g.FillRectangle(SolidBrush, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If


            If IsPlotLine(2) Then
                LegY = posY
                LegX = posX + 60
                LegendText = "- 180° H"
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

            If IsPlotLine(3) Then
                LegY = posY + 12
                LegX = posX + 60
                LegendText = "- 270° H"
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

            If gShowMaxCA And IsPlotLine(4) Then
                LegY = posY + 12
                LegX = gCenterX + 9
                ' The entry text reads the angle of the maximum plane from the data, so it matches
                ' the purple curve.
                LegendText = "- Max " & DC.Report.CandelaAbbrev & ": " & DC.C.Horizontals(DC.C.MaxCdHorIndex) & DegSymb & " H"
                SolidBrush.Color = gc_Purple
                g.FillRectangle(SolidBrush, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)

            End If


        Else

            If IsPlotLine(0) Then
                LegY = posY
                LegX = posX
                LegendText = "- Vertical Axis"
                SolidBrush.Color = gc_Blue
                g.FillRectangle(SolidBrush, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

            If IsPlotLine(1) Then
                LegY = posY + 12
                LegX = posX
                LegendText = "- Horizontal Axis"
                SolidBrush.Color = gc_Red
                g.FillRectangle(SolidBrush, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If


            If gShowMaxCA And IsPlotLine(2) Then
                LegY = posY
                LegX = gCenterX - 9
                ' Type B maximum entries show the horizontal angle of the maximum column and the
                ' vertical angle of the maximum row, matching the dashed curves drawn in MakeData.
                LegendText = "- Max " & DC.Report.CandelaAbbrev & ": " & DC.B.Horizontals(DC.B.MaxCdHorIndex) & DegSymb & " V"
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

            If gShowMaxCA And IsPlotLine(3) Then
                LegY = posY + 12
                LegX = gCenterX - 9
                LegendText = "- Max " & DC.Report.CandelaAbbrev & ": " & DC.B.Verticals(DC.B.MaxCdVertIndex) & DegSymb & " H"
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, LegX, LegY, 9.0!, 9.0!)
                g.DrawString(LegendText, gdLegFont, ss.Brush_Legend, LegX + 13L, LegY - 2L)
            End If

        End If
        SolidBrush.Dispose()

    End Function

    ''' <summary>
    ''' Passes the data and settings to clsPlot, which keeps them for DrawPlot.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
