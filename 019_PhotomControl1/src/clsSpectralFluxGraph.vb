' Draws a spectral flux plot, with flux against wavelength, into a new bitmap and returns it.
' DrawPlot sizes a square plot area, picks the vertical scale from the largest flux value, and
' paints the background, grid and axis labels. It then feeds each wavelength and flux pair to
' cCoord, which joins successive points with line segments. Last, MakeLegend adds the unit key and
' axis title. The Graphics object g, PlotPen and the scale fields are shared across these calls,
' and they are valid only during a DrawPlot call.
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Class clsSpectralFluxGraph
    Inherits clsPlot

#Region "Constructor"
    Sub New(ByVal setting As SessionSettings)
        MyBase.New(Nothing, setting)
        ss = setting
    End Sub
#End Region

#Region "Members"
    Private Const DegSymb As String = "°"
    Private cnt As Integer
    Private LastY, LastX As Single
    Private gVertAngMax, gVertAngMin As Long
    Private gCenterY, gCenterX, lDiv, gScaleMax As Single
    Private gImgWidth As Integer = 290
    Private gImgHeight As Integer = 305
    Private gIsFirstPlot, gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean  'to use mirror or not
    Private gPlotrect As Rectangle
    Private g As Graphics
    Private dashValues() As Single = {3, 3}
    Dim PlotPen As New Pen(Color.Red, 1)
    Dim digits As Integer = 2
#End Region

#Region "Methods"
    ''' <summary>
    ''' The image is at least 290 wide unless PlotWidth is over 50, and it is always 15 pixels
    ''' taller than wide. The plot area is square, so one spacing value, IncValue, serves both grid
    ''' directions.
    ''' </summary>
    Public Function DrawPlot(ByVal wl() As Integer, ByVal flux() As Single, ByVal MyTitle As String, ByVal PlotWidth As Integer) As Image
        If PlotWidth > 50 Then gImgWidth = PlotWidth
        gImgHeight = gImgWidth + 15
        gScaleMax = 0
        Dim x As Integer
        For x = 0 To flux.Length - 1
            If flux(x) > gScaleMax Then gScaleMax = flux(x)
        Next
        ' The scan starts at zero, so an empty flux array or one with no positive value leaves
        ' gScaleMax at 0 and raises here. This also prevents the later divisions by gScaleMax.
        If gScaleMax = 0 Then Err.Raise(vbObjectError + 560, "gMyScaleMax", "Plot scale max cannot equal zero")

        Dim c As New DataClass
        ' Small maxima snap to the smallest hundredth that is not below them. For example, 0.043
        ' walks n from 9 down to 5, giving 0.05, and stops at n=4 because 0.04 < 0.043. Anything
        ' at or below 0.01 ends at 0.01. Labels then get 3 decimals.
        If gScaleMax < 0.1 Then
            Dim NewScaleMax As Object = 0.1
            For n As Integer = 9 To 1 Step -1
                If n * 0.01 < gScaleMax Then Exit For
                NewScaleMax = n * 0.01
            Next
            gScaleMax = CSng(NewScaleMax)
            digits = 3
        Else
            gScaleMax = c.GetPlotExtentsFromCd(gScaleMax)
            digits = 2
        End If
        c = Nothing
        ' An empty title gets the default, while "none" in any case suppresses the title.
        If MyTitle = "" Then
            MyTitle = "Spectral Flux Graph"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If
        Dim img As New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(img)
        SetDrawQuality(g)
        Dim TextFormat As New StringFormat
        Dim chop As Single = 30.0F

        Dim textWidth, ButtonBarPic As Single, w, h, RmargX, TmargY As Integer
        Dim TextRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        Dim TitleRect As New RectangleF(0, 1, gImgWidth - 1, 15)
        'number arrangement
        Dim StrFormat As StringFormat = New StringFormat
        StrFormat.Alignment = StringAlignment.Far

        With New SizeF
            ' The label column is at least as wide as "10000", so short scale labels still leave a
            ' stable margin.
            If (ToPrettyNumber(gScaleMax, 0)).Length < 4 Then
                textWidth = g.MeasureString("10000", gdTextFont, w, StrFormat).Width + 1
            Else
                textWidth = g.MeasureString(ToPrettyNumber(gScaleMax, 0), gdTextFont, w, StrFormat).Width + 1
            End If
            ButtonBarPic = g.MeasureString("10", gdTextFont, w, StrFormat).Width
        End With
        ' The plot side equals the image width minus the label column and a right margin the width
        ' of "10". The plot starts just under the 15-pixel title strip.
        w = TextRect.Width - (textWidth + ButtonBarPic)
        gPlotrect = New Rectangle(textWidth, TitleRect.Bottom, w, w) 'display well inside box

        gCenterX = (gPlotrect.Width / 2) + gPlotrect.Left
        gCenterY = (gPlotrect.Height / 2) + gPlotrect.Top
        lDiv = ((gPlotrect.Width / 2)) / gScaleMax

        Dim MyGridBrush As New LinearGradientBrush(TextRect, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
        Dim MyGraphBrush As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(MyGridBrush, TextRect)
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, TextRect)
        End Using
        g.FillRectangle(MyGraphBrush, gPlotrect)
        Using rectPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(rectPen, gPlotrect)
        End Using
        MyGridBrush.Dispose()
        MyGraphBrush.Dispose()
        '-----------Draws Plot background

        TextFormat.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, TitleRect, TextFormat)
        End Using

        'Vert Axis (scan range)
        Dim i As Integer
        Dim StrHeight As Single
        Dim cycles As Single = 9
        Dim mPen As New Pen(ss.gc_GridLine, 1)
        Dim j, GVSpacing, IncValue As Single
        GVSpacing = gScaleMax / cycles
        IncValue = (gPlotrect.Bottom - gPlotrect.Top) / cycles
        For i = 1 To CInt(cycles - 1)
            StrHeight = (IncValue * i) + gPlotrect.Top
            g.DrawLine(mPen, gPlotrect.Left, StrHeight, gPlotrect.Right, StrHeight)
        Next
        For i = 1 To CInt(cycles - 1) 'vertical lines
            StrHeight = (IncValue * i) + gPlotrect.Left
            g.DrawLine(mPen, StrHeight, gPlotrect.Top, StrHeight, gPlotrect.Bottom)
        Next
        mPen.Dispose()
        Dim MyText As String
        ' Ten labels run from gScaleMax at the top down to 0 in ninths. For example, a scale of
        ' 0.9 gives 0.9, 0.8, …, 0.
        For i = 0 To CInt(cycles) 'draw labels and tens

            StrHeight = (IncValue * i) + gPlotrect.Top
            If gScaleMax < 10 Then
                MyText = ToPrettyNumber(gScaleMax - (GVSpacing * i), digits)
            Else
                MyText = ToPrettyNumber(gScaleMax - (GVSpacing * i), 0)
            End If
            ' Only a bottom label that formats exactly as "0" carries the axis name.
            If MyText = "0" Then MyText = "Flux: " & MyText
            g.DrawString(MyText, gdTextFont, ss.Brush_Text, New RectangleF(0, StrHeight - 6, textWidth, 10), StrFormat)
        Next
        ' The horizontal range runs from the first wavelength to the second-to-last one. The
        ' plotting loop below also stops at that index.
        gVertAngMax = wl(wl.Length - 2)
        gVertAngMin = wl(0)
        Dim MHSpacing As Single = (gVertAngMax - gVertAngMin) / cycles
        StrFormat.Alignment = StringAlignment.Center
        ' Wavelength labels are rounded to whole numbers. For example, 350 to 750 gives steps of
        ' about 44.4, so the labels read 350, 394, 439, ….
        For i = 0 To CInt(cycles)
            GVSpacing = (IncValue * i) + gPlotrect.Left
            g.DrawString(CStr(CInt(gVertAngMin + (i * MHSpacing))), gdTextFont, ss.Brush_Text, New RectangleF(GVSpacing - 9, gPlotrect.Bottom + 8, 26, 10), StrFormat)
        Next
        PlotPen.Color = gc_Blue
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        ' High-quality smoothing applies only to the curve and is switched back afterwards.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        ' This must be reset before the loop so that the first cCoord call records a start point
        ' instead of drawing from the previous plot's last point.
        gIsFirstPlot = True
        For i = 0 To wl.Length - 2
            ' Wavelengths are passed as offsets from the first wavelength, the left edge used in cCoord.
            cCoord((wl(i) - gVertAngMin), flux(i))
        Next
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        MakeLegend()
        ' g is disposed only after MakeLegend, because MakeLegend draws through it.
        g.Dispose()
        TextFormat.Dispose()
        StrFormat.Dispose()
        Return img
    End Function

    ''' <summary>
    ''' Va is a wavelength offset from gVertAngMin, and CA is a flux value. Both are mapped into
    ''' gPlotrect, and a segment is drawn from the previous point.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal CA As Single)
        Dim GX, GY As Single
        ' For example, with gVertAngMin 350, gVertAngMax 750 and a width of 200, an offset of 200
        ' lands 100 pixels right of the left edge.
        GX = (Va * (gPlotrect.Width / (gVertAngMax - gVertAngMin))) + gPlotrect.Left
        ' For example, with a height of 200 and a scale of 0.05, a flux of 0.025 sits 100 pixels
        ' above the bottom.
        GY = gPlotrect.Bottom - (CA * (gPlotrect.Height / gScaleMax))
        ' Flux above the scale could give a negative Y. Such points are held at the image's top
        ' edge, not at the plot's top.
        If Not (GY > 0) Then GY = 0.0F
        ' The first call draws nothing and only seeds LastX and LastY, with X pinned to the plot's
        ' left edge.
        If gIsFirstPlot Then
            LastX = gPlotrect.Left
            LastY = GY
            gIsFirstPlot = False
        Else
            g.DrawLine(PlotPen, LastX, LastY, GX, GY)
        End If
        LastX = GX
        LastY = GY
    End Sub

    ''' <summary>
    ''' Draws a blue square with the unit text 32 pixels below the plot, and the axis title 25
    ''' pixels below it. It also leaves PlotPen red and solid for the next use.
    ''' </summary>
    Private Function MakeLegend() As Single
        Dim StrWidth As Single
        Dim StrHeight As Single = gPlotrect.Bottom + 32
        Dim GridLeft As Single = gPlotrect.Left
        Dim mybrush As New SolidBrush(gc_Blue)
        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        StrHeight = gPlotrect.Bottom + 32
        GridLeft = gPlotrect.Left
        Dim MyText As String = "- uW/nm"
        g.FillRectangle(mybrush, GridLeft, StrHeight, 9, 9)
        mybrush.Dispose()
        g.DrawString(MyText, gdLegFont, ss.Brush_Legend, GridLeft + 13, StrHeight - 2)

        StrHeight = gPlotrect.Bottom + 25
        GridLeft = gCenterY - 40
        MyText = "Wavelength (nm)"
        g.DrawString(MyText, gdTextFont, ss.Brush_Text, GridLeft + 13, StrHeight - 2)
    End Function
#End Region 'Methods
End Class
