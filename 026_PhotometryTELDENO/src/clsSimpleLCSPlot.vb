''' <summary>
''' Renders a polar chart of outdoor LCS zone percentages into a new bitmap whose size comes from
''' the requested width. DrawPlot sets up the Graphics object and the square plot area, keeps them
''' in fields, and then calls the helpers in drawing order: radial dividers, one filled wedge per
''' zone, zone labels, percentage rings and the Back/Forward legend. Every helper draws on the field
''' g, so they work only during DrawPlot, after g and gPlotrect are set and before g is disposed.
''' Angles are in degrees with 0 pointing straight down. Positive angles fall on the left (Back)
''' side and negative ones on the right (Forward).
''' </summary>
Friend Class clsSimpleLCSPlot
    Inherits clsPlot

    Private Const DegSymb As String = "°"
    Private cnt As Integer
    Private LastY, LastX As Single
    Dim gVertAngMax As Long
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single
    Private gScaleMax As Single
    Dim gImgWidth As Integer = 490
    Dim gImgHeight As Integer = 490

    Private gIsFirstPlot As Boolean
    Private gShowMaxCA As Boolean

    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean

    Private IsPlotLine(4) As Boolean
    Private gPlotrect As Rectangle
    Private g As Graphics
    Dim dashValues() As Single = {3, 3}
    Dim PlotPen As New Pen(Color.Red, 1)
    Dim MyLinePen As Pen = New Pen(Color.DarkGray, 1)
    Dim MyTrappedPen As Pen = New Pen(Color.DarkGray, 1)
    Dim ShowTrappedLight As Boolean
    ''' <summary>
    ''' Maximum LCS percent for the current plot. The outer ring stands for this value and the inner
    ''' rings label fractions of it.
    ''' </summary>
    Private scale As Single = 1
    ''' <summary>
    ''' Factor that turns a zone percent into a percent of the outer ring; a scale of 40 gives 2.5.
    ''' </summary>
    Private scaleMult As Single


    Public Function DrawPlot(ByVal ShowMaxCA As Boolean, ByVal MyTitle As String, ByVal Width As Integer) As Image
        Dim TitleRect As RectangleF

        Dim stTitleFmt As System.Drawing.StringFormat

        gCoordType = DC.PhotometryType
        gShowMaxCA = ShowMaxCA

        ' Picks the maximum candela of the active photometry type. Here it is only checked for
        ' zero, because ring sizes come from the LCS maximum instead.
        gScaleMax = IIf(gCoordType = Enums.FormatTypes.TypeC, DC.C.MaxCdValue, DC.B.MaxCdValue)

        MyLinePen = New Pen(ss.gc_GridLine, 1)
        If gScaleMax = 0 Then
            ' Err.Raise throws, so a zero maximum ends the call with an error instead of an image.
            Err.Raise(&H80040000, "Plot.ScaleMax", "Plot scale max cannot equal zero")
            Return Nothing
        End If

        ' An empty title becomes "LCS", and "none" in any letter case suppresses the title. Any
        ' other text is kept.
        If MyTitle = "" And gCoordType = Enums.FormatTypes.TypeB Then
            MyTitle = "LCS"
        ElseIf MyTitle = "" Then
            MyTitle = "LCS"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        gImgWidth = Width
        ' The bitmap is taller than it is wide by one title-font height, which leaves room for the
        ' legend line under the square plot.
        gImgHeight = gImgWidth + gdTitleFont.Height

        Dim Bmp As New Bitmap(gImgWidth, gImgHeight)

        g = Graphics.FromImage(Bmp)
        SetDrawQuality(g)
        stTitleFmt = New System.Drawing.StringFormat

        'define drawing bounds...
        Dim TitleMarginLeft As Single = 3
        Dim TitleMarginRight As Single = 3

        Dim MyPgRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        TitleRect = New RectangleF(2, 1, gImgWidth - 1, gdTitleFont.Height)

        Dim rhsFmt As StringFormat = New StringFormat
        rhsFmt.Alignment = StringAlignment.Far

        Dim TitleMargL As Single = TitleMarginLeft
        Dim TitleMargR As Single = TitleMarginRight
        Dim PlotW As Single

        PlotW = MyPgRect.Width - (TitleMargL + TitleMargR)

        ' The plot is a square as wide as the image minus the 3-pixel side margins, anchored at
        ' the top. Its center is cached for PointFromCenter.
        gPlotrect = New Rectangle(TitleMargL, 0, PlotW, PlotW)
        gCenterX = ((gPlotrect.Width / 2) + gPlotrect.Left)
        gCenterY = ((gPlotrect.Height / 2) + gPlotrect.Top)

        If Not mTransParent Then
            Dim b As New SolidBrush(Color.White)
            g.FillRectangle(b, MyPgRect)
            b.Dispose()
        End If
        stTitleFmt.Alignment = StringAlignment.Near
        Using titleFont As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Pixel), titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, titleFont, titleBrush, TitleRect, stTitleFmt)
        End Using

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Radial guide lines mark the zone boundaries on both sides. Angle 0 is the downward axis
        ' shared by BL and FL.
        DrawAngleDivider(30)
        DrawAngleDivider(60)
        DrawAngleDivider(80)
        DrawAngleDivider(90)
        DrawAngleDivider(100)

        DrawAngleDivider(0)
        DrawAngleDivider(-30)
        DrawAngleDivider(-60)
        DrawAngleDivider(-80)
        DrawAngleDivider(-90)
        DrawAngleDivider(-100)

        With DC.OutDoor
            ' With MaxPercent 40 and a zone at 20%, scaleMult is 2.5 and the wedge radius is half
            ' the plot radius, matching the ring that DrawScaleCircle labels 20%.
            scale = DC.OutDoor.LCS.MaxPercent
            scaleMult = 100 / scale
            ' Sweeps run clockwise on screen. A front zone is therefore given by its outer
            ' boundary (FL at -30 covers -30 to 0), and a back zone by its inner one (BM at 30
            ' covers 30 to 60). UH spans 100 to 260 across the top.
            DrawPie(100, 160, .LCS.UHPercent, Color.Purple)
            DrawPie(-100, 10, .LCS.ULPercent, Color.Red)

            DrawPie(-90, 10, .LCS.FVHPercent, Color.Red)
            DrawPie(-80, 20, .LCS.FHPercent, Color.Red)
            DrawPie(-60, 30, .LCS.FMPercent, Color.Red)
            DrawPie(-30, 30, .LCS.FLPercent, Color.Red)

            DrawPie(90, 10, .LCS.ULPercent, Color.Blue)
            DrawPie(80, 10, .LCS.BVHPercent, Color.Blue)
            DrawPie(60, 20, .LCS.BHPercent, Color.Blue)
            DrawPie(30, 30, .LCS.BMPercent, Color.Blue)
            DrawPie(0, 30, .LCS.BLPercent, Color.Blue)


            ' Labels sit near each zone's middle angle. The last argument moves the text inward so
            ' it lies that many pixels inside the outer ring's diameter.
            DrawTextLabel(103, "UL", .LCS.UL, .LCS.ULPercent, 30)
            DrawTextLabel(90, "BVH", .LCS.BVH, .LCS.BVHPercent, 46)
            DrawTextLabel(70, "BH", .LCS.BH, .LCS.BHPercent, 40)
            DrawTextLabel(45, "BM", .LCS.BM, .LCS.BMPercent, 40)
            DrawTextLabel(15, "BL", .LCS.BL, .LCS.BLPercent, 40)

            DrawTextLabel(-103, "UL", .LCS.UL, .LCS.ULPercent, 40)
            DrawTextLabel(-90, "FVH", .LCS.FVH, .LCS.FVHPercent, 44)
            DrawTextLabel(-70, "FH", .LCS.FH, .LCS.FHPercent, 40)
            DrawTextLabel(-45, "FM", .LCS.FM, .LCS.FMPercent, 40)
            DrawTextLabel(-15, "FL", .LCS.FL, .LCS.FLPercent, 40)
            DrawTextLabel(-145, "UH", .LCS.UH, .LCS.UHPercent, 40)

        End With
        ' Rings are drawn after the wedges so the grid and its percent labels stay visible over
        ' the fills.
        DrawScaleCircle(1)
        DrawScaleCircle(0.75)
        DrawScaleCircle(0.5)
        DrawScaleCircle(0.25)

        DrawLegend()

        ' Disposing g ends drawing, and the bitmap is returned to the caller.
        g.Dispose()
        Return Bmp

    End Function
    ''' <summary>
    ''' Fills a wedge from the plot center whose radius is the zone percent relative to scale. The
    ''' fill shades from near-white at the top of the plot area to bColor at its bottom.
    ''' </summary>
    Private Sub DrawPie(ByVal ang As Single, ByVal ang2 As Single, percent As Single, bColor As Color)
        ' Converts the chart angle to the GDI+ angle, which starts at the positive x axis and
        ' grows clockwise on screen, so 0 becomes straight down.
        ang = 90 + ang
        ' Zero or negative percents draw nothing.
        If percent > 0 Then
            percent = percent * scaleMult / 100
            Dim sColor As Color = Color.WhiteSmoke
            ' Alpha is forced to 255 so the gradient is opaque even if the passed color is not.
            sColor = Color.FromArgb(255, sColor.R, sColor.G, sColor.B)
            bColor = Color.FromArgb(255, bColor.R, bColor.G, bColor.B)
            Dim pieBrush As New Drawing2D.LinearGradientBrush(gPlotrect, sColor, bColor, Drawing2D.LinearGradientMode.Vertical)

            ' The rectangle's diameter is the plot width times the fraction, centered on the plot
            ' center.
            Dim r As New Rectangle(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * percent / 2)),
                                   gPlotrect.Y + ((gPlotrect.Height / 2) - (gPlotrect.Height * percent / 2)),
                                   gPlotrect.Width * percent,
                                   gPlotrect.Height * percent)

            ' Very small fractions can round to a zero-sized rectangle, and that case is skipped.
            If r.Width > 0 And r.Height > 0 Then
                g.FillPie(pieBrush, r, ang, ang2)
                g.DrawPie(MyLinePen, r, ang, ang2)
            End If
            pieBrush.Dispose()

        End If
    End Sub
    ''' <summary>
    ''' Writes a zone name at the given angle, (Width - loc)/2 from the center. Right-side labels
    ''' start at that point, left-side labels end there, and the label at angle 0 is centered on it.
    ''' </summary>
    Private Sub DrawTextLabel(ByVal ang As Single, ByVal txt As String, lu As Single, perc As Single, loc As Integer)
        Dim pt, pt2 As Point
        pt = PointFromCenter(ang, gPlotrect.Width / 2)
        pt2 = PointFromCenter(ang, ((gPlotrect.Width / 2) * 0.25))
        Dim fnt As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim StringF As New StringFormat
        StringF.Alignment = StringAlignment.Near
        If ang < 0 Then
            StringF.Alignment = StringAlignment.Near
            ' UH at -145 sits in the upper right and is vertically centered on its point.
            If ang = -145 Then StringF.LineAlignment = StringAlignment.Center
        ElseIf ang > 0 Then
            StringF.Alignment = StringAlignment.Far
        Else
            StringF.Alignment = StringAlignment.Center
        End If


        Dim MyDivs As Integer
        MyDivs = (1 / (90 / Math.Abs(ang)))
        pt = PointFromCenter(ang, (gPlotrect.Width - loc) / 2)

        Using labelBrush As New SolidBrush(Color.Black)
            g.DrawString(txt, fnt, labelBrush, pt.X, pt.Y, StringF)
        End Using
        fnt.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a ring of diameter plot width times mult around the center and writes its value at the
    ''' ring's top edge; mult 0.75 with scale 40 is labeled 30%.
    ''' </summary>
    Private Sub DrawScaleCircle(ByVal mult As Single)
        g.DrawEllipse(MyLinePen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * mult / 2))),
                              CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - (gPlotrect.Height * mult / 2))),
                              gPlotrect.Width * mult,
                              gPlotrect.Height * mult)
        ' CInt rounds, so ring labels are whole percents.
        Dim lbl As String = CInt(mult * scale) & "%"

        Dim StringF As New StringFormat
        StringF.Alignment = StringAlignment.Center
        Dim r As New Rectangle(0, 0, 34, gdLegFont.Height)

        r.X = gPlotrect.Left + (gPlotrect.Width / 2) - (r.Width / 2)
        r.Y = gPlotrect.Y + ((gPlotrect.Height / 2) - (gPlotrect.Height * mult / 2))
        Dim bc As Color = MyLinePen.Color
        bc = Color.FromArgb(84, bc.R, bc.G, bc.B)

        Dim wc As Color = Color.White
        wc = Color.FromArgb(193, wc.R, wc.G, wc.B)

        g.DrawString(lbl, gdLegFont, ss.Brush_Text, r, StringF)
    End Sub

    ''' <summary>
    ''' Outlines a dashed trapped-light ring at a quarter of TLPercent, scaled like the wedges. It
    ''' is drawn only when that ring fits inside the plot, that is, when the fraction is at most 1.
    ''' </summary>
    Private Sub DrawTrappedlight()
        Dim percent = DC.OutDoor.LCS.TLPercent / 4
        Dim mult As Single = percent * scaleMult / 100
        ShowTrappedLight = (mult <= 1)
        If ShowTrappedLight Then
            MyTrappedPen = New Pen(Color.Black, 2)
            MyTrappedPen.Brush = New Drawing2D.LinearGradientBrush(gPlotrect, Color.Gray, Color.Black, Drawing2D.LinearGradientMode.Vertical)
            MyTrappedPen.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawEllipse(MyTrappedPen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * mult / 2))),
                              CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - (gPlotrect.Height * mult / 2))),
                              gPlotrect.Width * mult,
                              gPlotrect.Height * mult)
        End If
    End Sub

    ''' <summary>
    ''' Draws a spoke from a quarter of the radius out to the outer ring, which leaves the center
    ''' clear.
    ''' </summary>
    Private Sub DrawAngleDivider(ByVal ang As Single)
        Dim pt, pt2 As Point
        pt = PointFromCenter(ang, gPlotrect.Width / 2)
        pt2 = PointFromCenter(ang, ((gPlotrect.Width / 2) * 0.25))
        g.DrawLine(MyLinePen, pt2.X, pt2.Y, pt.X, pt.Y)

        Dim StringF As New StringFormat

        StringF.Alignment = StringAlignment.Center

        Dim MyDivs As Integer
        MyDivs = 15 / (90 / Math.Abs(ang))
        pt = PointFromCenter(ang, (gPlotrect.Width / 2) + MyDivs)


    End Sub

    ''' <summary>
    ''' Returns the point at DistFromCenter along a chart angle, using the same +90 shift as
    ''' DrawPie. With y growing downward, 0 points straight down and 90 points left. The coordinates
    ''' are stored as whole pixels.
    ''' </summary>
    Private Function PointFromCenter(ByVal realAngle As Single, ByVal DistFromCenter As Single) As Point
        '   x = a + r cos x°
        '   y = b + r sin x°
        realAngle = 90 + realAngle
        PointFromCenter.X = gCenterX + ((DistFromCenter * Math.Cos(realAngle * DTR)))
        PointFromCenter.Y = gCenterY + ((DistFromCenter * Math.Sin(realAngle * DTR)))

    End Function

    ''' <summary>
    ''' Writes "Back" at the left and "Forward" right-aligned at the image edge, just above the
    ''' bottom of the plot. The scale note is added below the plot when mShowLegend is set.
    ''' </summary>
    Private Sub DrawLegend()
        '-----------------------------------------
        'size and place the text....
        '-----------------------------------------
        Dim StringF As New StringFormat
        StringF.Alignment = StringAlignment.Near

        Dim offSet As Integer = 5

        g.DrawString("Back", gdLegFont, ss.Brush_Text, 2, gPlotrect.Y + gPlotrect.Height - gdLegFont.Height + offSet, StringF)

        StringF.Alignment = StringAlignment.Far
        g.DrawString("Forward", gdLegFont, ss.Brush_Text, gImgWidth - 0, gPlotrect.Y + gPlotrect.Height - gdLegFont.Height + offSet, StringF)

        Dim r As New Rectangle(0, gPlotrect.Y + gPlotrect.Height + 3, gImgWidth, gdTextFont.Height)

        If mShowLegend = True Then
            StringF.Alignment = StringAlignment.Center
            g.DrawString("Scale = Max LCS %", gdLegFont, ss.Brush_Text, r, StringF)
        End If

    End Sub

    ''' <summary>
    ''' Only forwards the data and settings to the base constructor.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
