' Renders a spectral flux curve (flux against wavelength) into a new bitmap and returns it as an
' Image. DrawPlot sizes the image, picks a rounded vertical scale from the largest flux, draws the
' background, title, a 9 by 9 grid and both axis labels, then feeds each point to cCoord and
' finishes with MakeLegend. The Graphics object is kept in field g so cCoord and MakeLegend can
' draw on it. It is only valid between its creation and disposal inside DrawPlot, so those two
' helpers must not be called on their own. The curve's last pen position is carried between cCoord
' calls in LastX and LastY.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Class clsSpectralFluxGraph
    Inherits clsPlot

    Const DegSymb As String = "°"

    Private cnt As Integer
    Private LastY, LastX As Single
    Private gVertAngMax, gVertAngMin As Long
    Private gCenterY, gCenterX As Single
    Private lDiv As Single
    Private gScaleMax As Single
    ''' <summary>
    ''' Keeps its value between calls, so once a caller passes a width above 50, later calls with a
    ''' smaller width reuse it.
    ''' </summary>
    Private gImgWidth As Integer = 290
    Private gImgHeight As Integer = 305
    ''' <summary>
    ''' Set true before the curve loop so the first cCoord call only records a starting point
    ''' instead of drawing a segment.
    ''' </summary>
    Private gIsFirstPlot As Boolean
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    Private gPlotrect As Rectangle
    Private g As Graphics
    Private dashValues() As Single = {3, 3}   'Dot values
    Private PlotPen As New Pen(Color.Red, 1)
    Private digits As Integer = 2

    ''' <summary>
    ''' wl and flux are parallel arrays; the curve and the x range both stop at the second-to-last
    ''' element, so each array needs at least two entries.
    ''' </summary>
    Public Function DrawPlot(wl() As Integer, flux As Single(), MyTitle As String, PlotWidth As Integer) As Image
        'Draw and return a plot of spectral flux
        Dim lPW As Single
        Dim i As Integer
        Dim bm As Bitmap
        Dim LeftWid, RightWid As Single
        Dim sf As StringFormat
        Dim r As Rectangle
        Dim TitleRect As RectangleF
        Dim lblSF As StringFormat
        Dim RightMargin As Integer
        Dim bg, tg As Drawing2D.LinearGradientBrush
        Dim Label As String
        Dim LoopPnt As Integer
        Dim x, y As Single
        Dim GridPen As Pen

        If (PlotWidth > 50) Then gImgWidth = PlotWidth  'larger size for edit mode
        ' The image is 15 px taller than wide to leave room for the square plot area beneath the
        ' 15 px title band.
        gImgHeight = gImgWidth + 15
        gScaleMax = 0

        For i = 0 To flux.Length - 1
            If flux(i) > gScaleMax Then gScaleMax = flux(i)
        Next

        ' An all-zero or all-negative flux array leaves the maximum at 0, which would make every
        ' scale division a division by zero.
        If gScaleMax = 0 Then
            Err.Raise(vbObjectError, "gMyScaleMax", "Plot scale max cannot equal zero")
        Else
            'scale isn't zero
            'get size for plot extents clearing the bezel
            Dim D As DataClass = New DataClass()
            Dim j As Integer

            ' Small maxima snap to the smallest hundredth step from 0.09 down that still covers
            ' the data. For a maximum of 0.034 the loop accepts 0.09 through 0.04, stops at 0.03,
            ' and the scale becomes 0.04. A maximum between 0.09 and 0.1 keeps 0.1.
            If gScaleMax < 0.1 Then
                Dim k As Single
                k = 0.1
                For j = 9 To 1 Step -1
                    Dim kval As Double = j * 0.01
                    If kval >= gScaleMax Then
                        k = kval
                    Else
                        'exit to keep value
                        Exit For
                    End If
                Next
                gScaleMax = k
                digits = 3
            Else
                gScaleMax = D.GetPlotExtentsFromCd(gScaleMax)
                digits = 2
            End If
            D = Nothing

        End If

        If MyTitle = "" Then
            MyTitle = "Spectral Flux Graph"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        bm = New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(bm)
        SetDrawQuality(g)
        sf = New StringFormat
        r = New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        TitleRect = New RectangleF(0, 1, gImgWidth - 1, 15)
        lblSF = New StringFormat
        lblSF.Alignment = StringAlignment.Far

        ' The left margin is at least as wide as the text "10000", so small scales still get a
        ' stable label column.
        If ToPrettyNumber(gScaleMax) < 10000 Then
            LeftWid = g.MeasureString("10000", gdTextFont, RightMargin, lblSF).Width + 1
        Else
            LeftWid = g.MeasureString(ToPrettyNumber(gScaleMax), gdTextFont, RightMargin, lblSF).Width + 1
        End If

        RightWid = g.MeasureString("10", gdTextFont, RightMargin, lblSF).Width
        lPW = r.Width - (LeftWid + RightWid)
        ''extent rectangle with max div dimension
        gPlotrect = New Rectangle(LeftWid, TitleRect.Bottom, lPW, lPW)

        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top
        lDiv = (gPlotrect.Width / 2) / gScaleMax

        'Draw backgound
        bg = New Drawing2D.LinearGradientBrush(r, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
        tg = New Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)

        g.FillRectangle(bg, r) 'draw background
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, r) 'draw border
        End Using
        g.FillRectangle(tg, gPlotrect)
        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect) 'draw window rect
        End Using
        bg.Dispose()
        tg.Dispose()
        'draw title
        sf.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, TitleRect, sf)
        End Using

        Dim NumGrids As Single = 9
        GridPen = New Pen(ss.gc_GridLine, 1)

        'draw grid
        Dim Inc_Y As Single = gScaleMax / NumGrids
        ' With 9 divisions there are 8 interior lines in each direction; the plot border supplies
        ' the outer edges.
        Dim yGap As Single = (gPlotrect.Bottom - gPlotrect.Top) / NumGrids

        For i = 1 To NumGrids - 1
            y = yGap * i + gPlotrect.Top
            g.DrawLine(GridPen, gPlotrect.Left, y, gPlotrect.Right, y)
        Next
        'vertical grids
        For i = 1 To NumGrids - 1
            x = yGap * i + gPlotrect.Left
            g.DrawLine(GridPen, x, gPlotrect.Top, x, gPlotrect.Bottom)
        Next
        GridPen.Dispose()

        'draw vertical axis labels
        For i = 0 To NumGrids
            y = yGap * i + gPlotrect.Top
            If gScaleMax < 10 Then
                Label = ToPrettyNumber(gScaleMax - Inc_Y * i, digits)
            Else
                Label = ToPrettyNumber(gScaleMax - Inc_Y * i)
            End If

            ' Only the bottom label gets the axis caption, and only when it formats exactly as
            ' "0".
            If Label = "0" Then
                Label = "Flux: " & Label
            End If

            g.DrawString(Label, gdTextFont, ss.Brush_Text, New RectangleF(0, y - 6, LeftWid, 10), lblSF)
        Next

        ' The x range ends at the second-to-last wavelength, matching the last point the curve
        ' loop plots.
        gVertAngMax = wl(wl.Length - 2)
        gVertAngMin = wl(0)

        'draw horizontal (X) axis labels from min to max
        Dim xDegInc As Single = (gVertAngMax - gVertAngMin) / NumGrids
        lblSF.Alignment = StringAlignment.Center

        For i = 0 To NumGrids
            ' Inc_Y is reused here as the x position of each label, placed at the same spacing as
            ' the vertical grid lines.
            Inc_Y = yGap * i + gPlotrect.Left
            g.DrawString(CInt(gVertAngMin + i * xDegInc), gdTextFont, ss.Brush_Text, New RectangleF(Inc_Y - 9, gPlotrect.Bottom + 8, 26, 10), lblSF)
        Next

        PlotPen.Color = gc_Blue
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid

        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality  'for a smooth curve

        gIsFirstPlot = True
        For LoopPnt = 0 To wl.Length - 2
            ' The curve's x mapping starts at the first wavelength. With 350 to 780 and a 240 px
            ' plot, 565 nm lands (565-350)*240/430 = 120 px right of the left edge.
            cCoord(wl(LoopPnt) - gVertAngMin, flux(LoopPnt))
        Next LoopPnt

        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        MakeLegend()
        g.Dispose()
        sf.Dispose()
        lblSF.Dispose()

        Return bm

    End Function

    ''' <summary>
    ''' Va is the wavelength offset from the first wavelength, and CA is the flux. For example, with
    ''' a 0.04 scale and a 240 px plot, a flux of 0.02 maps to 120 px above the plot bottom.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal CA As Single)
        Dim sx, sy As Single
        'get scaled screen PlotLoc
        sx = CSng((Va * (gPlotrect.Width / (gVertAngMax - gVertAngMin)) + gPlotrect.Left))

        sy = CSng(gPlotrect.Bottom - (CA * (gPlotrect.Height / gScaleMax)))

        ' Clamping stops at the image top, not the plot top.
        If sy > 0 Then
        Else
            sy = 0
        End If

        'for first point, draw only if within curve range
        If gIsFirstPlot = True Then
            ' For the first point, this only seeds the line start; LastX and LastY are overwritten
            ' with sx and sy below, so no segment is drawn until the second point.
            LastX = gPlotrect.Left
            LastY = sy
            gIsFirstPlot = False
        Else
            g.DrawLine(PlotPen, LastX, LastY, sx, sy)
        End If

        LastX = sx
        LastY = sy
    End Sub

    Private Function MakeLegend() As Single
        Dim sw As Single
        Dim tYheight As Single
        Dim Label As String

        ' The legend sits 32 px below the plot, below the x-axis tick labels, which start 8 px
        ' below it.
        tYheight = gPlotrect.Bottom + 32
        sw = gPlotrect.Left

        Dim solidBrush As SolidBrush
        solidBrush = New SolidBrush(gc_Blue)

        'new label and line format, variables short label and- 100 character dash
        Dim Legend As String = "- uW/nm"

        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid

        Label = Legend
        ' The blue swatch matches the curve colour set before plotting.
        g.FillRectangle(solidBrush, sw, tYheight, 9, 9)
        solidBrush.Dispose()
        g.DrawString(Label, gdLegFont, ss.Brush_Legend, sw + 13, tYheight - 2)

        ' The axis caption is drawn 25 px below the plot and shifted left of centre by 40 px, then
        ' right by 13 px, so it roughly centres under the plot.
        tYheight = CSng(gPlotrect.Bottom) + 25
        sw = gCenterX - 40

        Label = "Wavelength (nm)"
        g.DrawString(Label, gdTextFont, ss.Brush_Text, sw + 13, tYheight - 2)
    End Function

    ''' <summary>
    ''' The base class receives Nothing plus the settings, and the settings are also kept in ss for
    ''' the colours and brushes used while drawing.
    ''' </summary>
    Public Sub New(setting As SessionSettings)
        MyBase.New(Nothing, setting)
        ss = setting
    End Sub

End Class
