' Draws an iso-illuminance plot of a luminaire's candela data into a bitmap and returns it.
' DrawPlot sets the shared fields and the Graphics surface `g`, draws the frame, title and grid,
' then calls DeterminePlots to parse the contour levels and Load_C_Data to fill a grid of
' illuminance values from the candela table. After that it draws, in order, the optional gray
' shading, the roadway bands, the contour pixels, the 50%-of-peak-candela trace, the max-candela
' crosshair, the street labels and the legend. The helper methods all draw through `g` and
' `gPlotrect`, so they only work while DrawPlot is running and before it disposes `g`.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Friend Class clsIsoFC
    Inherits clsPlot


    ''' <summary>
    ''' PlotVal holds the contour levels parsed by DeterminePlots, and PlotColor holds the colour
    ''' for each slot. At most eight slots get values and the rest stay 0, which MakeLegend reads as
    ''' an empty slot.
    ''' </summary>
    Private PlotVal(9) As Single, PlotColor(9) As Color
    Private PlotCount As Integer
    Private gMyScaleMax As Single
    ''' <summary>
    ''' gMaxCD is the largest interpolated candela found in Load_C_Data. gMaxCDH and gMaxCDV are
    ''' that cell's column and row in grid units, and they place the max-candela crosshair.
    ''' </summary>
    Private gMaxCD, gMaxCDH, gMaxCDV As Single
    ''' <summary>
    ''' Largest illuminance in the grid. It scales the gray shading and decides whether anything can
    ''' be plotted.
    ''' </summary>
    Private gMaxFc As Single
    ''' <summary>
    ''' cDataTable holds illuminance per cell, indexed (row, column). cDataTableCD holds 1 where the
    ''' candela reaches half of peak. DrawPlot sizes both to gdScale+2 per side, so the +1 neighbour
    ''' reads in the scans stay in range.
    ''' </summary>
    Private cDataTable(0, 0) As Single, cDataTableCD(0, 0) As Single
    ''' <summary>
    ''' Number of grid cells across the plot. The luminaire sits at cell gdScale/2 in both
    ''' directions.
    ''' </summary>
    Private gdScale As Integer
    Private gdWidth As Single
    Private gdUseRoadway As Boolean
    Private gUserPlot As Single
    Private _ShowLinearShade As Boolean
    Private _MaxCdLine As Boolean
    Private _PlotHalfCdLine As Boolean
    Private _ShowISOLines As Boolean
    Private gdScaleWidth As Single
    Private gMirrorType As Integer
    ''' <summary>
    ''' gdMH is the mounting height divided by DistMult and feeds the distance math. gdMHScale is
    ''' the height shown in the legend and may be lowered by Load_C_Data. gdMHOriginal keeps the
    ''' caller's value for the legend when no data is plotted.
    ''' </summary>
    Private gdMH, gdMHScale, gdLLF, gdMHOriginal As Single
    ''' <summary>
    ''' Number of mounting heights from the centre to each edge of the plot.
    ''' </summary>
    Private gdGridWidthINT As Integer
    Private gdPlotLines As String
    Private gCenterY, gCenterX As Single
    Private gScaleMax As Single
    ''' <summary>
    ''' WidthInt and HeightInt are the last column and row that Load_C_Data computes. The rest of
    ''' the grid is filled by mirroring.
    ''' </summary>
    Private m_Height, WidthInt, HeightInt As Integer
    Private gdCD50Percent As Single
    ''' <summary>
    ''' Square plot area in pixels. Every grid-to-pixel mapping scales gdScale cells onto its width
    ''' and height.
    ''' </summary>
    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Drawing surface of the bitmap being built by DrawPlot. It is shared by every helper and
    ''' disposed at the end of DrawPlot.
    ''' </summary>
    Private g As Graphics
    Private gTextFormat As New StringFormat
    Private _RoadTextColor As Color
    Private _CDTraceColor As Color = Color.Black
    ''' <summary>
    ''' Set once any 50% trace pixel is drawn, so MakeLegend adds the trace swatch.
    ''' </summary>
    Private gdIsCdTrace As Boolean
    Private _RoadwayTextColor As Color = Color.Black
    Private _RoadwayBrush As SolidBrush
    Private gdHasData As Boolean = True
    Private gTiltAngle As Single = 15
    ''' <summary>
    ''' Shared dashed pen. Each user sets its colour before drawing, because the previous use leaves
    ''' its own colour in place.
    ''' </summary>
    Private DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))
    Private dashValues As Single() = {3, 3}
    Private _bColor As bColor
    Private minWidth_FullLegend As Integer = 200


    ''' <summary>
    ''' Direction of the gray ramp in MakePlotLines_Gray. Black makes the peak darkest, and White
    ''' makes it brightest.
    ''' </summary>
    Enum bColor
        White
        Black
    End Enum

#Region " Make Title "
    ''' <summary>
    ''' Tries font sizes until the title fits across Width, draws it centred in a band at the top,
    ''' and returns that band.
    ''' </summary>
    Public Function MakeTitle(ByVal title As String, Width As Integer, g As Graphics) As RectangleF
        ' An empty, missing or "none" title draws nothing and returns a 1x1 rectangle.
        If IsNothing(title) OrElse title = "" OrElse title.ToLower = "none" Then
            Return New RectangleF(1, 1, 1, 1)
        End If

        Dim titlefmt As New StringFormat()
        titlefmt.Alignment = StringAlignment.Center

        Dim f As Font
        ' Starts three points below the title font and steps down one point at a time; the first
        ' size narrower than Width wins. For example, a 14 pt title font tries 11, then 10, and so
        ' on.
        For i As Integer = gdTitleFont.Size - 3 To 1 Step -1
            Dim FS As FontStyle = FontStyle.Bold
            ' Keeps bold only when the configured title font is bold.
            If Not gdTitleFont.Bold Then FS = FontStyle.Regular

            f = New Font(gdTitleFont.FontFamily, i, FS)
            Dim sz As SizeF = g.MeasureString(title, f)

            If (sz.Width < Width) Then
                Dim r As New RectangleF(1, 1, Width, sz.Height)

                Using br As New SolidBrush(ss.Color_TextTitle)
                    g.DrawString(title, f, br, r, titlefmt)
                End Using
                f.Dispose()
                Return r
            End If
            f.Dispose()
        Next
    End Function
#End Region


#Region " DrawPlot "
    ''' <summary>
    ''' Builds the whole image. It computes layout and options, then calls the helpers in a fixed
    ''' order, because each one draws over the previous layers.
    ''' </summary>
    Public Function DrawPlot(ByRef MyTitle As String, ByRef MH As Single,
                             ByRef GridWidthINT As Integer, ByRef PlotLines As String, ByRef ShowISOLines As Boolean,
                             ByRef ShowLinearShade As Boolean, ByRef ShowRoadway As Boolean, ByVal LLF As Single,
                             ShadeColorINT As bColor, ByVal ShowMaxCd As Boolean,
                             ByVal PlotHalfCdLine As Boolean) As Image

        ' ShowRoadway is ByRef, so turning it off for radiometric data also changes the caller's
        ' variable.
        If DC.IsRadiometricData Then
            ShowRoadway = False
            ShowMaxCd = False
            PlotHalfCdLine = False
        End If

#Region " Initial settings "
        Dim mColor As Color = ss.Color_Border

        If Not mShowTicks Then m_Height = mWidth
        _ShowLinearShade = ShowLinearShade
        ' The grid is 260 cells per side, so the centre is cell 130.
        gdScale = 260
        _bColor = ShadeColorINT
        _PlotHalfCdLine = PlotHalfCdLine
        gdIsCdTrace = False

        ' Symmetry decides how much of the grid Load_C_Data computes. Quad-symmetric data covers
        ' columns and rows 0..130, symmetric data covers columns 0..130 with all rows, and other
        ' data covers the whole 0..260 grid; the rest is mirrored.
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

        _ShowISOLines = ShowISOLines
        gdLLF = LLF
        gdMHScale = MH
        gdMHOriginal = MH

        ' The distance math uses MH divided by DistMult, while gdMHScale keeps MH as given for the
        ' legend.
        gdMH = MH / DistMult
        gdPlotLines = PlotLines
        _MaxCdLine = ShowMaxCd
        gdUseRoadway = ShowRoadway
        gdHasData = True

        ' The roadway overlay needs at least 150 px of width. A zero or negative width falls back
        ' to 290.
        If mWidth < 150 Then gdUseRoadway = False
        If mWidth <= 0 Then mWidth = 290

        ' Roadway mode fixes six mounting heights per side, because the band and line positions
        ' below are hard-coded in grid widths.
        If gdUseRoadway Then
            gdWidth = gdMH * 6
            gdGridWidthINT = 6
            PlotHalfCdLine = True
        Else
            gdGridWidthINT = GridWidthINT
            gdWidth = gdMH * gdGridWidthINT
        End If

        ' This threshold is compared with each interpolated candela to fill cDataTableCD.
        gdCD50Percent = DC.C.Candelas(DC.C.MaxCdVertIndex, DC.C.MaxCdHorIndex) * 0.5             'Calculate 50% of peak CD

        _RoadwayBrush = New SolidBrush(ss.Color_TextLegend)
        _RoadTextColor = ss.Color_TextData

        ' Indices run 0..261, one past gdScale, so the scans can read cell y+1 when y reaches
        ' gdScale-1.
        ReDim cDataTable(gdScale + 1, gdScale + 1)
        ReDim cDataTableCD(gdScale + 1, gdScale + 1)

        If MyTitle = "" Then MyTitle = DC.Report.ISOIlluminanceText
#End Region

#Region " Setup for drawing "
        ' The bitmap starts 400 px tall and is replaced below if the computed layout needs more.
        m_Height = 400
        Dim MyPlot As New Bitmap(1, 1)
        MyPlot = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(MyPlot)
        g.Clear(Color.Transparent)
        SetDrawQuality(g)

        Dim MyTitleHeight, MyLegendHeight As Single, LegendFontHeight = 12
        MyLegendHeight = 60

        Dim r2 As Rectangle
        r2 = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        gTextFormat.Alignment = StringAlignment.Near

        'Plot area rect
        Dim plotSide As Integer, top As Integer, width_ As Integer, height_ As Integer
        Dim sideMargin As Single                                'left and right margin between plot and edge of graph 
        sideMargin = 13
        Dim extraMargin As Single = 2
        ' 26 px at the top leaves room for the title and the column labels.
        top = 26

        ' Without ticks the plot starts at the left edge and spans the full width. The top gap is
        ' kept only when there is a title.
        If mShowTicks = False Then
            top = 0
            sideMargin = 0
            extraMargin = 0
            plotSide = mWidth - 1
            If MyTitle <> "" Then top = 15
        Else
            plotSide = r2.Width - (sideMargin + extraMargin)
        End If

        Dim showTk As Boolean = mShowTicks
        Dim showLg As Boolean = mShowLegend

        'Actual plot calc
        gPlotrect = New Rectangle(sideMargin, top, plotSide, plotSide)
        ' gPlotrect is square with side plotSide. At mWidth 290 with ticks, plotSide = 289 - 15 = 274, so
        ' the plot is 274 px at (13, 26).
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top

        ' Total height is top margin plus 60 px of legend plus the plot. At mWidth 400 with ticks,
        ' plotSide is 384 and the height is 26+60+384+1 = 471, which exceeds 400, so a new bitmap
        ' is made. At 290 the height is 361 and the first bitmap is kept.
        m_Height = top + MyLegendHeight + gPlotrect.Height + 1
        r2 = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        If m_Height > MyPlot.Height Then
            g.Dispose()
            MyPlot.Dispose()
            MyPlot = New Bitmap(mWidth, m_Height)
            g = Graphics.FromImage(MyPlot)
            g.Clear(Color.Transparent)
            SetDrawQuality(g)
        End If

        'Draw background
        Dim wrk As Integer, row As Integer, col As Integer
        Dim GridWidth As Single, VPos As Single, HPos As Single

        ' A transparent plot skips both gradient fills and keeps the cleared background.
        If Not mTransParent Then
            Dim brush As New LinearGradientBrush(r2, ss.gc_TopGrad, ss.gc_BottomGrad,
                                      LinearGradientMode.BackwardDiagonal)
            Dim bGrd As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin,
                                      LinearGradientMode.BackwardDiagonal)

            g.FillRectangle(brush, r2)
            g.FillRectangle(bGrd, gPlotrect)
        End If

        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        If mShowTicks Then g.DrawRectangle(New Pen(ss.Color_Border), r2)
        ' The title is drawn across the top band. The rectangle it returns is not used here.
        MakeTitle(MyTitle, mWidth, g)
#End Region

#Region " Draw Grid "
        Dim GridPen As New Pen(ss.gc_GridLine, 1), labelStr As String

        ' Pixels per mounting height, found by dividing half the plot height by the grid count.
        ' With a 274 px plot and 6 heights, this is 137/6 ≈ 22.83 px.
        GridWidth = (gCenterY - gPlotrect.Top) / gdGridWidthINT
        Dim s As String, Start As Single, MyWidth As Integer
        Dim Width As Single
        Dim ptypeStr As Integer = 0
        labelStr = ""

        ' Without a downlight there is nothing to compute. The image is returned with the message,
        ' background, frame and title only.
        If Not DC.C.HasDownlight Then
            WriteERRORMsg("No downlight to plot.")
            g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
            g.Dispose()
            Return MyPlot
        End If

        ' DeterminePlots must run first because Load_C_Data reads the last level. The shading
        ' needs gMaxFc from Load_C_Data, and it is drawn before the grid lines so they stay
        ' visible on top.
        DeterminePlots()
        Load_C_Data()

        If _ShowLinearShade Then
            MakePlotLines_Gray()

            ' In White mode the trace and roadway text colours change so they stand out against
            ' the light gray ramp.
            If _bColor = bColor.White Then
                _CDTraceColor = Color.SpringGreen
                GridPen.Color = Color.FromArgb(99, ss.gc_GridLine.R, ss.gc_GridLine.G, ss.gc_GridLine.B)
                GridPen.Color = ss.gc_GridLine
                _RoadwayTextColor = Color.Yellow
                _RoadwayBrush = New SolidBrush(_RoadwayTextColor)
            End If
        End If

        gTextFormat.Alignment = StringAlignment.Far
        ' Draws 2N+1 horizontal lines with labels counting down to 0 at the centre and back up.
        ' For N=6 the labels are 6..1, 0, 1..6, right-aligned in the side margin.
        For wrk = 0 To gdGridWidthINT * 2
            Start = gPlotrect.Top + GridWidth * wrk
            s = "" & gdGridWidthINT - wrk
            If wrk > gdGridWidthINT Then s = "" & wrk - gdGridWidthINT

            'horizontal grid lines
            g.DrawLine(GridPen, gPlotrect.Left, Start, gPlotrect.Right, Start)
            g.DrawString(s, gdTextFont, ss.Brush_Text, New RectangleF(0, Start - 6, sideMargin - 1, 10), gTextFormat)
        Next

        gTextFormat.Alignment = StringAlignment.Center
        ' Only the inner vertical lines are drawn, because the frame supplies the outer edges.
        ' Their labels sit just above the plot.
        For wrk = 1 To gdGridWidthINT * 2 - 1
            Start = gPlotrect.Left + GridWidth * wrk
            g.DrawLine(GridPen, Start, gPlotrect.Top, Start, gPlotrect.Bottom)

            ptypeStr = 0
            s = ToPrettyNumber(Width, ptypeStr)
            s = "" & gdGridWidthINT - wrk                    'for imperial measure with units of gdMHscale values
            If wrk > gdGridWidthINT Then s = "" & wrk - gdGridWidthINT
            g.DrawString(s, gdTextFont, ss.Brush_Text, New RectangleF(Start - 9, gPlotrect.Top - 11, sideMargin - 1, 10), gTextFormat)
        Next

#End Region

#Region " Draw Roadway "
        If gdUseRoadway Then
            Dim MyColor As Color = ss.gc_BottomGradWin
            Dim MyTextColor As Color = ss.Color_TextData
            Dim TransAlpha As Long = 85
            Dim TransAlphaType4 As Long = 40
            Dim gTransColor As Color

            DashPen.DashStyle = DashStyle.Custom
            DashPen.DashPattern = dashValues
            DashPen.Color = gc_Red

            Start = gPlotrect.Top + GridWidth * 6
            g.DrawString("Type I", gdLegFont, _RoadwayBrush, gPlotrect.Left + 3, Start + 2)

            Start = gPlotrect.Top + GridWidth * 7
            g.DrawLine(DashPen, gPlotrect.Left, Start, gPlotrect.Right, Start)

            Dim gMyRect As RectangleF
            gMyRect = New RectangleF(gPlotrect.Left, Start, gPlotrect.Width, GridWidth * 0.75)
            ' Each band fades horizontally from alpha 85 to alpha 40 of its line colour.
            gTransColor = Color.FromArgb(TransAlphaType4, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
            Dim MyBrush As LinearGradientBrush = _
             New LinearGradientBrush(gMyRect, Color.FromArgb(TransAlpha, DashPen.Color.R, DashPen.Color.G,
                                                             DashPen.Color.B), gTransColor, LinearGradientMode.Horizontal)
            g.FillRectangle(MyBrush, gMyRect)

            g.DrawString("Type II", gdLegFont, _RoadwayBrush, gPlotrect.Left + 3, Start + 2)

            DashPen.Color = gc_Green
            Start = gPlotrect.Top + GridWidth * 7.75
            g.DrawLine(DashPen, gPlotrect.Left, Start, gPlotrect.Right, Start)

            gMyRect = New RectangleF(gPlotrect.Left, Start, gPlotrect.Width, GridWidth * 1)
            gTransColor = Color.FromArgb(TransAlphaType4, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
            MyBrush = New LinearGradientBrush(gMyRect, Color.FromArgb(TransAlpha, DashPen.Color.R, DashPen.Color.G,
                                                                      DashPen.Color.B), gTransColor,
                                              LinearGradientMode.Horizontal)
            g.FillRectangle(MyBrush, gMyRect)

            g.DrawString("Type III", gdLegFont, _RoadwayBrush, gPlotrect.Left + 3, Start + 2)

            DashPen.Color = gc_Blue
            Start = gPlotrect.Top + GridWidth * 8.75
            g.DrawLine(DashPen, gPlotrect.Left, Start, gPlotrect.Right, Start)

            gMyRect = New RectangleF(gPlotrect.Left, Start, gPlotrect.Width, GridWidth * 3.25)
            gTransColor = Color.FromArgb(TransAlphaType4, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
            MyBrush = _
             New LinearGradientBrush(gMyRect, Color.FromArgb(TransAlpha, DashPen.Color.R, DashPen.Color.G,
                                                             DashPen.Color.B),
                                     gTransColor, LinearGradientMode.Horizontal)
            g.FillRectangle(MyBrush, gMyRect)

            g.DrawString("Type IV", gdLegFont, _RoadwayBrush, gPlotrect.Left + 3, Start + 2)
            DashPen.Color = MyTextColor
            Dim HWidth As Single

            ' Dashed verticals sit at 1, 2.25 and 3.75 mounting heights from the centre. They go
            ' on the left when the max-candela horizontal angle exceeds 180, and on the right
            ' otherwise.
            If DC.C.MaxCdHorizontalAngle > 180 Then
                HWidth = gCenterX - GridWidth * 1
            Else
                HWidth = gCenterX + GridWidth * 1
            End If

            g.DrawLine(DashPen, HWidth, gPlotrect.Top, HWidth, gPlotrect.Bottom)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                HWidth = gCenterX - GridWidth * 2.25
            Else
                HWidth = gCenterX + GridWidth * 2.25
            End If

            g.DrawLine(DashPen, HWidth, gPlotrect.Top, HWidth, gPlotrect.Bottom)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                HWidth = gCenterX - GridWidth * 3.75
            Else
                HWidth = gCenterX + GridWidth * 3.75
            End If

            g.DrawLine(DashPen, HWidth, gPlotrect.Top, HWidth, gPlotrect.Bottom)
            Dim MyShift As Single = 2.5
            Dim MyHorAng As Single = DC.C.MaxCdHorizontalAngle
            ' Rotating by 270 and then translating to (HWidth, plot bottom) makes the text run
            ' upward from the bottom edge, and ResetTransform keeps the transforms from piling up
            ' between labels.
            g.ScaleTransform(1, 1)
            g.RotateTransform(270, MatrixOrder.Append)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                ' On the left, "Very Short" is moved GridWidth-2 px left of the centre so it sits
                ' between the centre and the first line.
                HWidth = gCenterX - (GridWidth - 2)
            Else
                HWidth = gCenterX
            End If

            g.TranslateTransform(HWidth, gPlotrect.Bottom, MatrixOrder.Append)
            g.DrawString("Very Short", gdLegFont, _RoadwayBrush, 0, 0)
            g.ResetTransform()

            g.ResetTransform()
            g.ScaleTransform(1, 1)
            g.RotateTransform(270, MatrixOrder.Append)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                ' Rotated text extends to the right of its origin, so on the left side the font
                ' height plus 2 px is subtracted to keep the label left of its line.
                HWidth = gCenterX - GridWidth * 1 - gdLegFont.Height - 2
            Else
                HWidth = gCenterX + GridWidth * 1
            End If

            g.TranslateTransform(HWidth, gPlotrect.Bottom, MatrixOrder.Append)
            g.DrawString("Short", gdLegFont, _RoadwayBrush, 0, 0)
            g.ResetTransform()

            g.ScaleTransform(1, 1)
            g.RotateTransform(270, MatrixOrder.Append)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                HWidth = gCenterX - GridWidth * 2.25 - gdLegFont.Height - 2
            Else
                HWidth = gCenterX + GridWidth * 2.25
            End If

            g.TranslateTransform(HWidth, gPlotrect.Bottom, MatrixOrder.Append)
            g.DrawString("Medium", gdLegFont, _RoadwayBrush, 0, 0)
            g.ResetTransform()

            g.ScaleTransform(1, 1)
            g.RotateTransform(270, MatrixOrder.Append)

            If DC.C.MaxCdHorizontalAngle > 180 Then
                HWidth = gCenterX - GridWidth * 3.75 - gdLegFont.Height - 2
            Else
                HWidth = gCenterX + GridWidth * 3.75
            End If

            g.TranslateTransform(HWidth, gPlotrect.Bottom, MatrixOrder.Append)
            g.DrawString("Long", gdLegFont, _RoadwayBrush, 0, 0)
            g.ResetTransform()
        End If
#End Region

        ' Contours are drawn after the shading and roadway bands so they stay on top.
        If _ShowISOLines Then MakePlotLines()
        ' Roadway mode draws the 50% trace even when it was not requested, but only when the grid
        ' holds data.
        If (_PlotHalfCdLine Or gdUseRoadway) AndAlso gdHasData Then MakeHalfCDLines()
        If _MaxCdLine Or gdUseRoadway Then
            Dim sSpot As Single = gMaxCDH
            ' For symmetric data only columns 0..130 are computed, so the max column is mirrored
            ' to gdScale - gMaxCDH; for example, 100 becomes 160. The row is flipped because row 0
            ' is drawn at the bottom.
            If DC.Symmetry = Enums.Symmetry.Symmetrical Then
                Dim p As Integer = CInt(gdScale / 2)
                sSpot = (p - gMaxCDH) + p
            End If
            ' A zero row or column leaves out the crosshair. Clearing _MaxCdLine also removes the
            ' Max entry from the legend.
            If sSpot <> 0 AndAlso gMaxCDV <> 0 Then
                MakeTraceLine(sSpot, gdScale - gMaxCDV, gc_Red)
            Else
                _MaxCdLine = False
            End If
        End If

        If gdUseRoadway = True Then MakeStreetLabels()
        If ShowLegend Then MakeLegend()

        ' The frame is redrawn last so shading and contour pixels at the edge do not cover it.
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        g.Dispose()
        Return MyPlot
    End Function
#End Region

    ''' <summary>
    ''' Fills cDataTable from the candela table. Each cell is turned into a horizontal angle and a
    ''' vertical angle from the luminaire, candela is interpolated between the nearest table angles,
    ''' and the inverse-square cosine law is applied. The 50% flags, the peak values and the
    ''' max-candela cell are recorded along the way.
    ''' </summary>
    Private Sub Load_C_Data()
        Dim i As Integer, j As Integer
        Dim Theta As Single, Phi As Single, R As Single, Ang As Single, RatioX As Single, Ratio As Single
        Dim CD1 As Single, CD2 As Single, CDRatio As Single, CD3 As Single, CD4 As Single
        Dim Iso As Single, Dist As Single, GridPercent As Single, SideDist As Single, Temp As Single, VPos As Single
        Dim Ang1 As Integer, Ang2 As Integer, HPos As Integer, HPos2 As Integer
        Dim MaxCdInXIndex As Integer, MaxCdInYIndex As Integer, CdMax As Integer, WorkCD As Single
        Dim CD50Percent As Single, RowMax As Integer, ColMax As Integer
        Dim InnerVal As Single
        Dim vRatio As Single, hRatio As Single

        ' Outside roadway mode, the code checks whether MaxCdValue/gdMH² times the cosine of the
        ' max-candela vertical angle reaches the last contour level. If it does not, smaller
        ' mounting heights are tried.
        If Not gdUseRoadway Then        'If gdUseRoadWay then distance is set for four mounting heights
            Dim cdVal As Single = (DC.C.MaxCdValue / Math.Pow(gdMH, 2)) * Math.Cos(DC.C.Verticals(DC.C.MaxCdVertIndex) / 57.32)

            If cdVal <= PlotVal(PlotCount - 1) Then
                Dim bestDist As Single = Single.MaxValue
                Dim distList As New List(Of Single)
                Dim counter As Integer

                ' The candidate heights run in descending order: multiples of 5 below gdMHScale,
                ' then 4, 2 and 1. For gdMHScale 30 this gives 25, 20, 15, 10, 5, 4, 2, 1.
                For counter = gdMHScale / 5 - 1 To 1 Step -1
                    distList.Add(5 * counter)
                Next

                distList.Add(4)
                distList.Add(2)
                distList.Add(1)
                counter = 0

                ' The first, largest, height that passes decides the result, and the entry three
                ' places further down the list is taken. If 20 (index 1) passes first, index 4
                ' gives 5. If fewer than three entries remain, the out-of-range read throws and
                ' the passing height is kept; for example, 2 gives 2.
                For Each distVal As Single In distList
                    cdVal = (DC.C.MaxCdValue / Math.Pow(distVal / DistMult, 2)) * Math.Cos(DC.C.Verticals(DC.C.MaxCdVertIndex) / 57.32)
                    If cdVal > PlotVal(PlotCount - 1) Then
                        If bestDist > distVal Then
                            Try
                                Dim md As Single = distList(counter + 3)
                                bestDist = md
                            Catch ex As Exception
                                bestDist = distVal
                            End Try
                        End If
                        Exit For
                    End If

                    counter += 1
                Next

                ' The height changes only when some candidate passed. Otherwise the caller's
                ' height stands.
                If bestDist <> Single.MaxValue Then
                    gdMHScale = bestDist
                    gdMH = gdMHScale / DistMult
                End If
            End If
        End If

        Dim lxo As Single = gdScale / 2
        Dim lyo As Single = lxo
        Dim lxt As Single = lyo
        gMaxFc = 0
        gMaxCD = 0
        gMaxCDH = 0
        gMaxCDV = 0
        ' R is the horizontal distance per cell, because gdGridWidthINT mounting heights span 130
        ' cells. With a grid of 6 and gdMH 20, R = 240/260 ≈ 0.923 per cell.
        R = gdGridWidthINT * gdMH * 2 / gdScale

        For j = 0 To HeightInt
            For i = 0 To WidthInt
                ' Ang is the horizontal angle around the centre cell. It is 0 toward row 0 along
                ' the centre column, 90 toward higher columns, 180 toward higher rows and 270
                ' toward lower columns, and Phi is the radius in cells. The centre cell itself
                ' gets Ang 0 and Phi 0.
                If i >= lxo And j <= lyo Then
                    If i = lxo And j <= lyo Then
                        Ang = 0
                        Phi = lyo - j
                    ElseIf i > lxo And j = lyo Then
                        Ang = 90
                        Phi = i - lxo
                    Else
                        ' 57.32 converts radians to degrees. Cell (row 120, column 140) gives
                        ' atan(10/10) ≈ 45 degrees and Phi ≈ 14.14.
                        Ang = Math.Atan((i - lxo) / (lyo - j)) * 57.32
                        Phi = Math.Sqrt(((i - lxo) ^ 2) + ((lyo - j) ^ 2))  'get C
                    End If
                ElseIf i > lxo And j >= lyo Then
                    Ang = (Math.Atan((j - lyo) / (i - lxo))) * 57.32 + 90
                    Phi = Math.Sqrt(((i - lxo) ^ 2) + ((j - lyo) ^ 2))  'get C
                ElseIf i <= lxo And j >= lyo Then
                    If i = lxo And j > lyo Then
                        Ang = 180
                        Phi = j - lyo
                    ElseIf i < lxo And j = lyo Then
                        Ang = 270
                        Phi = lxo - i
                    Else
                        Ang = Math.Atan((lxo - i) / (j - lyo)) * 57.32 + 180
                        Phi = Math.Sqrt(((lxo - i) ^ 2) + ((j - lyo) ^ 2))  'get C
                    End If
                ElseIf i < lxo And j < lyo Then
                    Ang = 360 - Math.Atan((lxo - i) / (lyo - j)) * 57.32
                    Phi = Math.Sqrt(((lyo - j) ^ 2) + ((lxo - i) ^ 2))  'get C
                End If

                ' Phi becomes a horizontal distance, Dist the slant distance to the point, and
                ' Theta the angle from straight down. When Phi equals gdMH, Theta is about 45.
                Phi = Phi * R
                Dist = Math.Sqrt(((gdMH ^ 2)) + ((Phi ^ 2)))  'get distance to point.
                Theta = Math.Atan(Phi / gdMH) * 57.32  'get vertical angle to point.
                RatioX = -1
                vRatio = -1

                ' Finds the vertical angles around Theta. An exact match sets RatioX to 1, and a
                ' bracket sets the fraction between the two angles. When neither is found, RatioX
                ' stays -1 and the cell is skipped, leaving 0.
                For GridY = 0 To DC.C.VerticalCount - 2 'Get Vertical Ratios 'throws a -1 if we forgot a vertical value
                    If DC.C.Verticals(GridY) = Theta Then   'no ratio, exact value
                        RatioX = 1
                        vRatio = Theta
                        MaxCdInYIndex = GridY
                        CdMax = GridY + 1
                        Exit For
                    End If

                    If DC.C.Verticals(GridY) < Theta And DC.C.Verticals(GridY + 1) > Theta Then
                        RatioX = (Theta - DC.C.Verticals(GridY)) / (DC.C.Verticals(GridY + 1) - DC.C.Verticals(GridY))
                        MaxCdInYIndex = GridY
                        CdMax = GridY + 1
                        Exit For
                    End If
                Next

                Ratio = -1

                ' With one horizontal angle the light is treated as the same in all directions, so
                ' column 0 is used everywhere.
                If DC.C.HorizontalCount = 1 Then   'One C
                    Ang = DC.C.Horizontals(0)
                    Ratio = 1
                    Ang1 = 0
                ElseIf Ang < DC.C.Horizontals(0) Or Ang > DC.C.Horizontals(DC.C.HorizontalCount - 1) Then
                    If Ang > 270 Then
                        If DC.Symmetry <> Enums.Symmetry.Asymmetrical Then
                            If DC.C.Quadrants(2) Then
                                Ang = 360 - Ang + 180
                            ElseIf DC.C.Quadrants(0) Then
                                Ang = 360 - Ang
                            ElseIf DC.C.Quadrants(1) Then
                                Ang = 360 - (Ang - 90)
                            End If
                        End If
                    ElseIf Ang > 180 And Ang <= 270 Then
                        If DC.C.Quadrants(1) Then
                            Ang = 180 - (Ang - 180)
                        ElseIf DC.C.Quadrants(0) Then
                            Ang = Ang - 180
                        End If
                    ElseIf Ang > 90 And Ang <= 180 Then
                        Ang = 90 - (Ang - 90)
                    ElseIf Ang <= 90 Then
                        If Not DC.C.Quadrants(0) Then
                            Ang = 180 - Ang
                        End If
                    End If
                End If

                ' An exact match on either end of a pair gives Ratio 1, and a bracket gives the
                ' fraction. When no earlier test matched and the last angle is above 270, the
                ' angle is interpolated toward 360 using column 0, wrapping the circle: last 337.5
                ' and Ang 350 give 12.5/22.5 ≈ 0.556.
                Try
                    'Get Horizontal Ratios 'throws a -1 if we forgot a horizontal value
                    For GridCol = 0 To DC.C.HorizontalCount - 2
                        If DC.C.Horizontals(GridCol) = Ang Then   'no ratio, exact value
                            Ratio = 1
                            Ang1 = GridCol
                            Ang2 = GridCol + 1
                            Exit For
                        End If

                        If DC.C.Horizontals(GridCol + 1) = Ang Then
                            Ratio = 1
                            Ang1 = GridCol + 1
                            Ang2 = GridCol + 1
                            Exit For
                        End If

                        If DC.C.Horizontals(GridCol) < Ang And DC.C.Horizontals(GridCol + 1) > Ang Then
                            Ratio = (Ang - DC.C.Horizontals(GridCol)) / (DC.C.Horizontals(GridCol + 1) - DC.C.Horizontals(GridCol))
                            Ang1 = GridCol
                            Ang2 = GridCol + 1
                            Exit For
                        End If

                        If (GridCol + 1 = DC.C.HorizontalCount - 1) And (DC.C.Horizontals(GridCol) > 270) Then 'The value falls between the last entry and a value of 360 degrees
                            Ratio = (Ang - DC.C.Horizontals(GridCol)) / (360 - DC.C.Horizontals(GridCol))
                            Ang1 = GridCol
                            Ang2 = 0
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    ' Any failure in the horizontal search is re-raised as a single error and the
                    ' grid stays partly filled.
                    Err.Raise(vbObjectError, "ISOFc", "Horizontal Nums Maxed")
                    Exit Sub
                End Try

                ' Only points below the horizon with both ratios found get a value. The four
                ' branches handle: exact on both axes, vertical only, horizontal only, and a full
                ' bilinear case that interpolates each column vertically and then blends
                ' horizontally.
                If Theta < 90 And Ratio > -1 And RatioX > -1 Then
                    If RatioX = 1 And Ratio = 1 Then
                        WorkCD = DC.C.Candelas(MaxCdInYIndex, Ang1)
                    ElseIf RatioX <> 1 And Ratio = 1 Then
                        WorkCD = GetRatio(DC.C.Candelas(MaxCdInYIndex, Ang1), DC.C.Candelas(CdMax, Ang1), RatioX)
                    ElseIf RatioX = 1 And Ratio <> 1 Then
                        WorkCD = GetRatio(DC.C.Candelas(MaxCdInYIndex, Ang1), DC.C.Candelas(MaxCdInYIndex, Ang2), Ratio)
                    Else
                        CD3 = GetRatio(DC.C.Candelas(MaxCdInYIndex, Ang1),
                                       DC.C.Candelas(CdMax, Ang1), RatioX)
                        CD4 = GetRatio(DC.C.Candelas(MaxCdInYIndex, Ang2),
                                       DC.C.Candelas(CdMax, Ang2), RatioX)

                        WorkCD = GetRatio(CD3, CD4, Ratio)
                    End If

                    ' Illuminance is I·cosθ/d² times the unit multiplier and LLF. For example,
                    ' 1000 cd straight down at distance 20 gives 2.5 before the multipliers.
                    Iso = (WorkCD / (Dist ^ 2)) * Math.Cos(Theta / 57.32) * DC.Report.IllumMult * gdLLF

                    If Iso >= gMaxFc Then gMaxFc = Iso
                    cDataTable(j, i) = Iso
                    ' The half-peak flags are mirrored exactly as the illuminance is, so the trace
                    ' matches the plotted area.
                    If WorkCD >= gdCD50Percent Then
                        cDataTableCD(j, i) = 1

                        If DC.Symmetry > 0 Then
                            cDataTableCD(j, gdScale - i) = 1
                            If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
                                ' lxo + (lxo - j) equals gdScale - j, the mirrored row.
                                cDataTableCD(lxo + (lxo - j), i) = 1
                                cDataTableCD(lxo + (lxo - j), lxo + (lxo - i)) = 1
                            End If
                        End If
                    End If

                    'pick MaBpoint for entire graph with each switch taken into account
                    If WorkCD > gMaxCD And (i >= gdScale / 2 Or DC.Symmetry = Enums.Symmetry.Symmetrical) Then
                        ' The strict > keeps the first cell in scan order among equal candelas.
                        ' Only the right half counts unless the data is symmetric.
                        gMaxCDH = i
                        gMaxCDV = j
                        gMaxCD = WorkCD
                    End If

                    'showed data on 1st half and symetrical data on gdScale half
                    If DC.Symmetry > 0 Then
                        ' For any Symmetry value above zero the column is mirrored to gdScale - i.
                        ' Quad symmetry also mirrors the row and the diagonal.
                        cDataTable(j, gdScale - i) = Iso
                        If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
                            cDataTable(lxo + (lxo - j), i) = Iso
                            cDataTable(lxo + (lxo - j), lxo + (lxo - i)) = Iso
                        End If
                    End If
                End If
            Next
        Next

        ' The grid counts as empty when even its peak is below the last listed level.
        If gMaxFc < PlotVal(PlotCount - 1) Then
            WriteERRORMsg("No data plotted, check mounting height.")
            gdHasData = False
        End If
    End Sub

#Region " Plot routines "
#Region " DeterminePlots "
    ''' <summary>
    ''' Splits the comma-separated levels into PlotVal and assigns fixed colours to the slots.
    ''' </summary>
    Private Sub DeterminePlots()
        Dim Vals() As String, counter As Integer

        Vals = Split(gdPlotLines, ",")
        PlotCount = Vals.Length

        ' At most eight levels are used, so slot 8 always stays 0. MakeLegend relies on this for
        ' the trace swatch.
        If PlotCount > 8 Then PlotCount = 8
        If PlotCount = 0 Then
            Err.Raise(100, , "No desired footcandle values available.")
        ElseIf PlotCount > 9 Then
            Err.Raise(100, , "Too many desired footcandle values available, 9 allowed.")
        End If

        ' Clearing the slots stops levels from an earlier call from showing up in the legend.
        Array.Clear(PlotVal, 0, PlotVal.Length)
        For counter = 0 To PlotCount - 1
            ' A leading "." gets a 0, and USEnglish makes "." the decimal separator. An entry that
            ' fails to parse leaves its slot at 0.
            If Vals(counter).StartsWith(".") Then Vals(counter) = "0" & Vals(counter)
            Dim val As Single

            If [Single].TryParse(Vals(counter), Globalization.NumberStyles.Float, USEnglish, val) Then PlotVal(counter) = val
        Next

        ' Each slot has a fixed colour. A contour pixel takes the colour of the first level in
        ' list order that it matches.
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
    End Sub
#End Region

    ''' <summary>
    ''' Shades each cell by its ratio to the peak, in 2x2 blocks, skipping the outermost rows and
    ''' columns.
    ''' </summary>
    Private Sub MakePlotLines_Gray()
        Dim x As Integer, y As Integer
        Dim tColor As Integer
        Dim Cval As Single
        ' The ramp step is 10% of the peak, rounded to a whole number.
        Dim adjKLS As Single = CInt(gMaxFc * 0.1)

        For y = 2 To gdScale - 1
            For x = 1 To gdScale - 2
                Cval = cDataTable(y, x)
                ' Cells with near-zero illuminance, including ones that were never computed, are
                ' black in both modes.
                If Cval <= 0.0001 Then
                    MakePlot_Shaded(x + 0, y + 0, Color.Black)
                Else
                    Dim fac As Integer
                    Try
                        ' fac is the whole-number ratio of peak to cell, which is 1 at the peak
                        ' and grows as light falls off. With gMaxFc 50 (step 5) and Cval 10, fac
                        ' is 5 and the tone is 25 in Black mode or 230 in White mode.
                        fac = gMaxFc / Cval
                    Catch
                    End Try

                    If _bColor = bColor.Black Then
                        tColor = fac * adjKLS
                    Else
                        tColor = 255 - (fac * adjKLS)
                    End If
                    ' Keeps the tone within 0..255 for Color.FromArgb.
                    If tColor > 255 Then tColor = 255
                    If tColor < 0 Then tColor = 0

                    MakePlot_Shaded(x, y, Color.FromArgb(tColor, tColor, tColor))            'Create color flow in gdScale, trimmed to gdscale
                End If
            Next
        Next
    End Sub

    Private Sub MakePlotLines()
        Dim x As Integer, y As Integer, xx As Integer
        Dim cDV As Single, cDV2 As Single

        g.SmoothingMode = SmoothingMode.HighQuality

        ' Compares each pair of neighbouring cells in both directions. When a level lies strictly
        ' between the two values, a pixel is drawn halfway between them, and the first matching
        ' level wins. A cell exactly equal to a level draws nothing.
        For x = 0 To gdScale - 1
            For y = 0 To gdScale - 1
                'check side 1 of grid for PlotLines
                cDV = cDataTable(y, x)
                cDV2 = cDataTable(y + 1, x)

                For xx = 0 To PlotCount - 1
                    If (PlotVal(xx) > cDV And PlotVal(xx) < cDV2) Or (PlotVal(xx) < cDV And PlotVal(xx) > cDV2) Then
                        MakePlot(x, y + 0.5, PlotColor(xx))
                        Exit For
                    End If
                Next

                'check side 2 of grid for PlotLines
                cDV = cDataTable(x, y)
                cDV2 = cDataTable(x, y + 1)

                For xx = 0 To PlotCount - 1
                    If (PlotVal(xx) < cDV And PlotVal(xx) > cDV2) Or (PlotVal(xx) > cDV And PlotVal(xx) < cDV2) Then
                        MakePlot(y + 0.5, x, PlotColor(xx))
                        Exit For
                    End If
                Next
            Next
        Next

        g.SmoothingMode = SmoothingMode.HighSpeed
    End Sub


    ''' <summary>
    ''' Maps a grid position to a 1x1 pixel and flips rows so row 0 is at the bottom. On a 274 px
    ''' plot, cell (130, 130) lands 137 px from the left and top, the plot centre.
    ''' </summary>
    Public Sub MakePlot(xVal As Single, yVal As Single, MyColor As Color)
        Dim PlotX As Single, PlotY As Single

        yVal = gdScale - yVal
        PlotY = (gPlotrect.Height / gdScale) * yVal
        PlotX = (gPlotrect.Width / gdScale) * xVal
        g.FillRectangle(New SolidBrush(MyColor), gPlotrect.Left + PlotX, gPlotrect.Top + PlotY, 1, 1)
    End Sub

    ''' <summary>
    ''' Uses the same mapping with 2x2 blocks. At about 1.05 px per cell (274/260) this leaves no
    ''' gaps in the shading.
    ''' </summary>
    Public Sub MakePlot_Shaded(xVal As Single, yVal As Single, MyColor As Color)
        Dim PlotX As Single, PlotY As Single

        yVal = gdScale - yVal
        PlotY = (gPlotrect.Height / gdScale) * yVal
        PlotX = (gPlotrect.Width / gdScale) * xVal
        Using br As New SolidBrush(MyColor)
            g.FillRectangle(br, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY, 2, 2)
        End Using
    End Sub


#Region " MakePlots "
    ''' <summary>
    ''' Runs the same neighbour scan on the 0/1 half-peak flags, so pixels mark the edge of the
    ''' region at or above 50% of peak candela.
    ''' </summary>
    Public Sub MakeHalfCDLines()
        Dim x As Integer, y As Integer

        g.SmoothingMode = SmoothingMode.HighQuality
        'check perpendicular grid 'z' lines for PlotLines
        For x = 0 To gdScale - 1
            For y = 0 To gdScale - 1
                'check side 1 of grid for PlotLines
                If cDataTableCD(x, y) <> cDataTableCD(x, y + 1) Then
                    MakeCDPlot(y + 0.5, x, _CDTraceColor)
                    gdIsCdTrace = True
                End If

                'check side 2 of grid for PlotLines
                If cDataTableCD(y, x) <> cDataTableCD(y + 1, x) Then
                    MakeCDPlot(x, y + 0.5, _CDTraceColor)
                    gdIsCdTrace = True
                End If
            Next
        Next

        g.SmoothingMode = SmoothingMode.HighSpeed
    End Sub

    ''' <summary>
    ''' Uses the same cell-to-pixel mapping and row flip as MakePlot.
    ''' </summary>
    Public Sub MakeCDPlot(xVal As Single, yVal As Single, MyColor As Color)
        Dim PlotX As Single, PlotY As Single
        yVal = gdScale - yVal
        PlotY = (gPlotrect.Height / gdScale) * yVal
        PlotX = (gPlotrect.Width / gdScale) * xVal
        g.FillRectangle(New SolidBrush(MyColor), gPlotrect.Left + PlotX, gPlotrect.Top + PlotY, 1, 1)
    End Sub
#End Region

#Region " GetRatio "
    ''' <summary>
    ''' Linear interpolation from v1 toward v2 by the fraction Perc; both branches equal v1 + (v2 -
    ''' v1)·Perc. (100, 60, 0.25) gives 90, and (60, 100, 0.25) gives 70.
    ''' </summary>
    Public Function GetRatio(v1 As Single, v2 As Single, Perc As Single) As Single
        Dim AdjCD As Single

        If v1 = v2 Then         'If they're equal just use CD1
            GetRatio = v1
        ElseIf v1 > v2 Then
            AdjCD = (v1 - v2) * Perc
            GetRatio = v1 - AdjCD
        Else
            AdjCD = (v2 - v1) * Perc
            GetRatio = v1 + AdjCD
        End If
    End Function
#End Region

#Region " WriteERRORMsg "
    ''' <summary>
    ''' Draws red text centred in a band 20 px above the plot centre. It needs gPlotrect and
    ''' gCenterY to be set already.
    ''' </summary>
    Private Sub WriteERRORMsg(s As String)
        Dim MyRect As RectangleF = New RectangleF(gPlotrect.Left / 2, gCenterY - 20, gPlotrect.Right, 15)

        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), MyRect, gTextFormat)
    End Sub
#End Region

#Region " Draw Legend "
    ''' <summary>
    ''' The level legend has three rows 12 px apart, starting 6 px below the plot. Row k shows
    ''' levels k, k+3 and k+6 in columns colGap apart, and zero slots are skipped.
    ''' </summary>
    Public Sub MakeLegend()
        Dim x As Single, wrk As Integer, y As Single
        Dim colGap As Integer
        Dim xPos, yPos, xLeft As Single
        Dim s As String

        xPos = gPlotrect.Bottom + 6
        xLeft = gPlotrect.Left
        yPos = xPos
        colGap = 62
        ' Unit tags longer than three characters get wider columns.
        If DC.Report.IllumTag.Length > 3 Then colGap = 90

        For wrk = 0 To 2                          '3 colors
            If PlotVal(wrk) > 0 Then
                x = xLeft
                g.FillRectangle(New SolidBrush(PlotColor(wrk)), x, yPos, 9, 9)
                s = PlotVal(wrk) & " " & DC.Report.IllumTag
                g.DrawString(s, gdLegFont, ss.Brush_Legend, x + 11, yPos - 2)
            End If

            If PlotVal(wrk + 3) > 0 Then
                x += colGap
                g.FillRectangle(New SolidBrush(PlotColor(wrk + 3)), x, yPos, 9, 9)
                s = PlotVal(wrk + 3) & " " & DC.Report.IllumTag
                g.DrawString(s, gdLegFont, ss.Brush_Legend, x + 11, yPos - 2)
            End If

            If PlotVal(wrk + 6) > 0 Then
                x += colGap
                g.FillRectangle(New SolidBrush(PlotColor(wrk + 6)), x, yPos, 9, 9)
                s = PlotVal(wrk + 6) & " " & DC.Report.IllumTag
                g.DrawString(s, gdLegFont, ss.Brush_Legend, x + 11, yPos - 2)
            End If

            yPos += 12
        Next

        ' The trace swatch takes the third row, third column, which slot 8 would otherwise fill.
        If gdIsCdTrace Then
            yPos = xPos + 24
            x = xLeft + colGap
            x += colGap
            g.FillRectangle(New SolidBrush(_CDTraceColor), x, yPos, 9, 9)
            g.DrawString("50% Max " & DC.Report.CandelaAbbrev, gdLegFont, ss.Brush_Legend, x + 11, yPos - 2)
        End If

        ' The LLF note appears only when LLF is not 1, at a fixed x of 192 and one row below the
        ' legend top.
        x = 182
        y = xPos

        y += 11
        If gdLLF <> 1 Then
            g.DrawString("Total LLF: " & gdLLF, gdLegFont, ss.Brush_Legend, x + 10, y)
        End If

        y += 27

        Dim MyMH As Single

        ' The Max entry sits 65 px in from the plot's right edge, 38 px below the legend top.
        If _MaxCdLine Then
            x = gPlotrect.Right - 65
            s = "Max " & DC.Report.CandelaAbbrev

            DashPen.DashStyle = DashStyle.Custom
            DashPen.DashPattern = dashValues
            DashPen.Color = Color.Red
            Dim pt As Rectangle = New Rectangle(x, y, 17, 13)
            g.DrawLine(DashPen, pt.Left, pt.Top + pt.Height / 2.0F, pt.Right, pt.Top + pt.Height / 2.0F)

            g.DrawString(s, gdLegFont, ss.Brush_Legend, x + 19, y)
        End If

        x = gPlotrect.Left
        MyMH = gdMHScale
        If Not gdHasData Then MyMH = gdMHOriginal
        ' Records the height the legend shows. This is the auto-chosen one, or the original when
        ' nothing was plotted.
        DC.LastMountingHeight = MyMH

        g.DrawString("Distance in units of mount height (" & Math.Round(MyMH, 1) & DistTag & ")", gdLegFont,
                     ss.Brush_Legend, x - 2, y)
    End Sub
#End Region

#Region " Draw Street Labels "
    ''' <summary>
    ''' Puts "House Side" at the top and "Street Side" at the bottom of the plot. They go on the
    ''' right when the max-candela angle exceeds 180, matching the side of the roadway lines.
    ''' </summary>
    Public Sub MakeStreetLabels()
        Dim waterText As Single = 66, left As Integer, sformat As New StringFormat
        Dim WaterBrush As LinearGradientBrush
        Dim WaterRect As RectangleF
        left = gPlotrect.Left + 8
        sformat.Alignment = StringAlignment.Center
        Dim clDet As Color = Color.FromArgb(140, ss.gc_GridLine.R, ss.gc_GridLine.G, ss.gc_GridLine.B)
        Dim Dpen As New Pen(clDet)

        If DC.C.MaxCdHorizontalAngle > 180 Then
            left = gPlotrect.Width + gPlotrect.Left - (waterText + 5)
        End If

        WaterRect = New RectangleF(left, gPlotrect.Top + 4, waterText, 14)
        WaterBrush = _
         New LinearGradientBrush(WaterRect,
                                 Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B),
                                 Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B),
                                 LinearGradientMode.Vertical)
        g.FillRectangle(WaterBrush, WaterRect)
        g.DrawString("House Side", gdLegFont, _RoadwayBrush, WaterRect, sformat)

        WaterRect = New RectangleF(left, gPlotrect.Bottom - 12 - 6, waterText, 14)
        WaterBrush = _
         New LinearGradientBrush(WaterRect, Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B),
                                 Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B),
                                 LinearGradientMode.Vertical)
        g.FillRectangle(WaterBrush, WaterRect)
        g.DrawString("Street Side", gdLegFont, _RoadwayBrush, WaterRect, sformat)
    End Sub
#End Region

#Region " Trace Line "
    ''' <summary>
    ''' Draws a dashed crosshair 13 px each way with a 5x5 dot. Coordinates are in grid units and
    ''' are not flipped here, so the caller passes a row that is already flipped.
    ''' </summary>
    Private Sub MakeTraceLine(MyX As Single, MyY As Single, MyColor As Color)
        Dim PlotX As Single, PlotY As Single

        DashPen.Color = MyColor
        DashPen.DashStyle = DashStyle.Custom
        DashPen.DashPattern = dashValues

        PlotY = (gPlotrect.Height / gdScale) * MyY
        PlotX = (gPlotrect.Width / gdScale) * MyX

        g.DrawLine(DashPen, gPlotrect.Left + PlotX - 13, gPlotrect.Top + PlotY, gPlotrect.Left + PlotX + 13,
                   gPlotrect.Top + PlotY)
        g.DrawLine(DashPen, gPlotrect.Left + PlotX, gPlotrect.Top + PlotY - 13, gPlotrect.Left + PlotX,
                   gPlotrect.Top + PlotY + 13)
        Dim gTMyRect As Rectangle = New Rectangle(gPlotrect.Left + PlotX - 2, gPlotrect.Top + PlotY - 2, 5, 5)
        g.FillEllipse(New SolidBrush(MyColor), gTMyRect)
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Hands the data and session settings to clsPlot.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
