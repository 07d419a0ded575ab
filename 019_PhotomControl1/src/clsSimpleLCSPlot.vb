' Renders outdoor LCS zone percentages as a polar bitmap. DrawPlot creates the bitmap and a shared
' Graphics, lays out a square plot area, and then calls helpers that all draw through that
' Graphics and the geometry it stored. Each zone is drawn as a wedge whose radius is its percent
' divided by the LCS maximum percent. Back zones sit on the left, forward zones on the right, and
' the upper zone spans the top. The helpers only work after DrawPlot has set g, gPlotrect, the
' center and the scale fields, and g is disposed before the bitmap is returned.
Imports System.Drawing

Class clsSimpleLCSPlot
    Inherits clsPlot
    Const DegSymb As String = "°"
    Private cnt As Integer
    Private LastY As Single
    Private LastX As Single
    Private gVertAngMax As Long
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single
    Private gScaleMax As Single
    ''' <summary>
    ''' Default size only; DrawPlot overwrites the width with its argument and sets the height from
    ''' it.
    ''' </summary>
    Private gImgWidth As Integer = 490
    Private gImgHeight As Integer = 490
    Private gIsFirstPlot As Boolean
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    Private IsPlotLine(4) As Boolean
    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Shared drawing surface for every helper; it is valid only while DrawPlot runs.
    ''' </summary>
    Private g As Graphics
    Private dashValues() As Single = {3, 3}
    Private PlotPen As New Pen(Color.Red, 1)

    Private MyLinePen As New Pen(Color.DarkGray, 1)
    Private MyTrappedPen As New Pen(Color.DarkGray, 1)
    Private ShowTrappedLight As Boolean
    ''' <summary>
    ''' LCS maximum percent, which becomes the value of the outer circle; scaleMult is 100/scale, so
    ''' percent*scaleMult/100 gives a fraction of the plot radius.
    ''' </summary>
    Private scale As Single = 1
    Private scaleMult As Single

    Public Function DrawPlot(ByVal ShowMaxCA As Boolean, ByVal MyTitle As String, ByVal Width As Integer) As Image

        gCoordType = DC.PhotometryType
        gShowMaxCA = ShowMaxCA
        gScaleMax = IIf(gCoordType = Enums.FormatTypes.TypeC, DC.C.MaxCdValue, DC.B.MaxCdValue)
        MyLinePen = New Pen(ss.gc_GridLine, 1)
        ' A zero maximum candela value stops the plot with an error before anything is drawn.
        If gScaleMax = 0 Then
            Err.Raise(vbObjectError, "Plot.ScaleMax", "Plot scale max cannot equal zero")
            Return Nothing
        End If

        ' Both empty-title branches give "LCS", and "none" in any letter case suppresses the
        ' title.
        If MyTitle = "" And gCoordType = Enums.FormatTypes.TypeB Then
            MyTitle = "LCS"

        ElseIf MyTitle = "" Then
            MyTitle = "LCS"

        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""

        End If


        gImgWidth = Width
        ' The image is taller than it is wide by one title-font line, which leaves room for the
        ' legend text below the square plot.
        gImgHeight = gImgWidth + gdTitleFont.Height

        Dim bMap As New System.Drawing.Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(bMap)
        Call SetDrawQuality(g)

        Dim dx, dy, t As Single

        Dim sfmt As New StringFormat
        Dim MyWidth As Single = 50

        Dim imgRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)

        Dim Titlerect As New RectangleF(2, 1, gImgWidth - 1, gdTitleFont.Height)
        Dim R As Outdoor
        Dim sSpacer As New StringFormat
        sSpacer.Alignment = StringAlignment.Far

        'get the area outside the margins; this is the area we draw in
        dx = 3
        dy = dx
        ' Square side is the image width minus the two 3 px margins; for a width of 490 it is
        ' 489-6 = 483, so the square is at (3,0) with its center at (244.5, 241.5).
        t = imgRect.Width - (dx + dy)
        gPlotrect = New Rectangle(dx, 0, t, t)
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top

        If Not mTransParent Then
            Dim bBrush As New SolidBrush(Color.White)
            g.FillRectangle(bBrush, imgRect)
            bBrush.Dispose()
        End If


        sfmt.Alignment = StringAlignment.Near
        Using titleFont As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Pixel), titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, titleFont, titleBrush, Titlerect, sfmt)
        End Using

        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias

        ' Divider angles use the PointFromCenter convention: 0 points straight down, positive
        ' angles lie on the left (back) side and negative ones on the right (forward) side.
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

        R = DC.OutDoor

        scale = DC.OutDoor.LCS.MaxPercent
        ' Example: with a MaxPercent of 40, scaleMult is 2.5, so a zone at 20% reaches half the
        ' plot radius.
        scaleMult = 100 / scale


        Dim stemWidth As Single = 0.25


        ' Each wedge runs from its start angle to start plus sweep. UH covers 100 through 260,
        ' which passes over the top. UL is drawn twice, at -100..-90 and at 90..100, so it appears
        ' on both sides.
        DrawPie(100, 160, R.LCS.UHPercent, Color.Purple)
        DrawPie(-100, 10, R.LCS.ULPercent, Color.Red)
        DrawPie(-90, 10, R.LCS.FVHPercent, Color.Red)
        DrawPie(-80, 20, R.LCS.FHPercent, Color.Red)
        DrawPie(-60, 30, R.LCS.FMPercent, Color.Red)
        DrawPie(-30, 30, R.LCS.FLPercent, Color.Red)
        DrawPie(90, 10, R.LCS.ULPercent, Color.Blue)
        DrawPie(80, 10, R.LCS.BVHPercent, Color.Blue)
        DrawPie(60, 20, R.LCS.BHPercent, Color.Blue)
        DrawPie(30, 30, R.LCS.BMPercent, Color.Blue)
        DrawPie(0, 30, R.LCS.BLPercent, Color.Blue)

        ' The last argument is an inset in pixels from the plot diameter, which pulls each label
        ' toward the center by half that amount.
        DrawTextLabel(103, "UL", R.LCS.UL, R.LCS.ULPercent, 30)
        DrawTextLabel(90, "BVH", R.LCS.BVH, R.LCS.BVHPercent, 46)
        DrawTextLabel(70, "BH", R.LCS.BH, R.LCS.BHPercent, 40)
        DrawTextLabel(45, "BM", R.LCS.BM, R.LCS.BMPercent, 40)
        DrawTextLabel(15, "BL", R.LCS.BL, R.LCS.BLPercent, 40)
        DrawTextLabel(-103, "UL", R.LCS.UL, R.LCS.ULPercent, 40)
        DrawTextLabel(-90, "FVH", R.LCS.FVH, R.LCS.FVHPercent, 44)
        DrawTextLabel(-70, "FH", R.LCS.FH, R.LCS.FHPercent, 40)
        DrawTextLabel(-45, "FM", R.LCS.FM, R.LCS.FMPercent, 40)
        DrawTextLabel(-15, "FL", R.LCS.FL, R.LCS.FLPercent, 40)
        DrawTextLabel(-145, "UH", R.LCS.UH, R.LCS.UHPercent, 40)


        ' Scale circles are drawn after the wedges, so the grid stays visible on top of the filled
        ' areas.
        DrawScaleCircle(1)
        DrawScaleCircle(0.75)
        DrawScaleCircle(0.5)
        DrawScaleCircle(0.25)
        DrawLegend()


        ' The Graphics is released here, but the bitmap stays alive and is handed to the caller.
        g.Dispose()
        Return bMap


    End Function
    ''' <summary>
    ''' Draws one zone wedge centered on the plot, with a diameter equal to the plot size times
    ''' percent/scale. Zero or negative percents, and wedges that round to zero size, are skipped.
    ''' </summary>
    Private Sub DrawPie(ByVal ang As Single, ByVal ang2 As Single, ByVal percent As Single, ByVal bColor As Color)
        'adjust ang to come off 0 degrees crossing the y axis in upper left instead of lower left
        ang = 90 + ang

        If percent > 0 Then
            percent = (percent * scaleMult) / 100
            'create a line shade gradient brush equal to the percent
            Dim nc As Color = Color.WhiteSmoke
            nc = Color.FromArgb(255, CInt(nc.R), CInt(nc.G), CInt(nc.B))

            bColor = Color.FromArgb(255, CInt(bColor.R), CInt(bColor.G), CInt(bColor.B))

            Dim MyBrush As Drawing2D.LinearGradientBrush
            ' The gradient spans the whole plot rectangle, so a wedge's shade depends on its
            ' vertical position in the plot, not on its own extent.
            MyBrush = New Drawing2D.LinearGradientBrush(gPlotrect, nc, bColor, Drawing2D.LinearGradientMode.Vertical)
            Dim r As Rectangle = New Rectangle(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * percent / 2)), gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * percent / 2))), gPlotrect.Width * percent, gPlotrect.Height * percent)
            If r.Width > 0 And r.Height > 0 Then
                g.FillPie(MyBrush, r, ang, ang2)

                g.DrawPie(MyLinePen, r, ang, ang2)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Places a zone caption just inside the outer circle along the zone's angle. Example: a 483 px
    ''' plot with loc 40 puts the text anchor at a radius of 221.5.
    ''' </summary>
    Private Sub DrawTextLabel(ByVal ang As Single, ByVal txt As String, ByVal lu As Single, ByVal perc As Single, ByVal loc As Integer)


        Dim lp As Point

        'get a point for line ends
        lp = PointFromCenter(ang, gPlotrect.Width / 2)
        Dim dp As Point = PointFromCenter(ang, (gPlotrect.Width / 2) * 0.25)
        Dim afont As New Font("Tahoma", 10, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim sfm As New StringFormat
        sfm.Alignment = StringAlignment.Near


        ' Right-side labels grow rightward from the anchor, left-side labels end at it, and the
        ' one at 0 is centered. The UH label at -145 is also centered vertically.
        If ang < 0 Then
            sfm.Alignment = StringAlignment.Near
            If ang = -145 Then
                sfm.LineAlignment = StringAlignment.Center
            End If
        ElseIf ang > 0 Then
            sfm.Alignment = StringAlignment.Far
        Else
            sfm.Alignment = StringAlignment.Center
        End If
        Dim Factor As Integer = 1 / (90 / Math.Abs(ang))

        lp = PointFromCenter(ang, (gPlotrect.Width - loc) / 2)
        Using labelBrush As New SolidBrush(Color.Black)
            g.DrawString(txt, afont, labelBrush, lp.X, lp.Y, sfm)
        End Using
        afont.Dispose()
    End Sub
    ''' <summary>
    ''' Draws a grid circle at the given fraction of the plot diameter and writes its value at the
    ''' circle's top edge. Example: with a scale of 40 and mult 0.75 the label is "30%".
    ''' </summary>
    Private Sub DrawScaleCircle(ByVal mult As Single)


        g.DrawEllipse(MyLinePen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * mult / 2))), CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * mult / 2)))), gPlotrect.Width * mult, gPlotrect.Height * mult)

        Dim sText As String = CStr(CInt(mult * scale)) & "%"

        Dim sfmt As New StringFormat
        sfmt.Alignment = StringAlignment.Center
        Dim rf As New Rectangle(0, 0, 34, gdLegFont.Height)
        rf.X = gPlotrect.Left + (gPlotrect.Width / 2) - (rf.Width / 2)

        rf.Y = gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * mult / 2)))

        Dim clr As Color = MyLinePen.Color
        clr = Color.FromArgb(84, CInt(clr.R), CInt(clr.G), CInt(clr.B))


        Dim bclr As Color = Color.White
        bclr = Color.FromArgb(193, CInt(bclr.R), CInt(bclr.G), CInt(bclr.B))

        g.DrawString(sText, gdLegFont, ss.Brush_Text, rf, sfmt)
    End Sub
    ''' <summary>
    ''' Draws a dashed ring at a quarter of the trapped-light percent, scaled like the wedges. The
    ''' ring is drawn only when that fraction is at most 1, so it fits inside the plot.
    ''' </summary>
    Private Sub DrawTrappedlight()

        Dim percent As Single = DC.OutDoor.LCS.TLPercent / 4
        percent = (percent * scaleMult) / 100
        ShowTrappedLight = percent <= 1
        If ShowTrappedLight Then
            MyTrappedPen = New Pen(Color.Black, 2)
            MyTrappedPen.Brush = New Drawing2D.LinearGradientBrush(gPlotrect, Color.Gray, Color.Black, Drawing2D.LinearGradientMode.Vertical)
            MyTrappedPen.DashStyle = Drawing2D.DashStyle.Dash

            g.DrawEllipse(MyTrappedPen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - (gPlotrect.Width * percent / 2))), CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * percent / 2)))), gPlotrect.Width * percent, gPlotrect.Height * percent)
        End If

    End Sub
    ''' <summary>
    ''' Draws a spoke from a quarter of the radius out to the edge, which leaves the middle of the
    ''' plot clear.
    ''' </summary>
    Private Sub DrawAngleDivider(ByVal ang As Single)

        Dim lp As Point

        'get a point for line ends
        lp = PointFromCenter(ang, gPlotrect.Width / 2)
        Dim dp As Point = PointFromCenter(ang, (gPlotrect.Width / 2) * 0.25)
        g.DrawLine(MyLinePen, dp.X, dp.Y, lp.X, lp.Y)
        Dim sfm As New StringFormat
        sfm.Alignment = StringAlignment.Center

        Dim mn As Integer = 15 / (90 / Math.Abs(ang))
        lp = PointFromCenter(ang, (gPlotrect.Width / 2) + mn)

    End Sub
    ''' <summary>
    ''' Rotates the angle by 90 so that 0 points down in screen coordinates, where y grows downward.
    ''' Example: -90 becomes 0 degrees, giving (centerX + d, centerY), a point to the right. The
    ''' coordinates are converted to whole pixels.
    ''' </summary>
    Private Function PointFromCenter(ByVal realAngle As Single, ByVal DistFromCenter As Single) As Point

        realAngle = 90 + realAngle

        Dim g As Point
        g.X = gCenterX + (DistFromCenter * Math.Cos(realAngle * CSng(Math.PI / 180)))
        g.Y = gCenterY + (DistFromCenter * Math.Sin(realAngle * CSng(Math.PI / 180)))

        Return g
    End Function
    Private Sub DrawLegend()

        Dim sfmt As New StringFormat
        sfmt.Alignment = StringAlignment.Near
        Dim space As Integer = 5
        ' "Back" is anchored at the left edge and "Forward" is right-aligned at the image width,
        ' both 5 px below the last legend-font line of the plot square, which matches the side
        ' each group of zones occupies.
        g.DrawString("Back", gdLegFont, ss.Brush_Text, 2, gPlotrect.Y + gPlotrect.Height - gdLegFont.Height + space, sfmt)
        sfmt.Alignment = StringAlignment.Far
        g.DrawString("Forward", gdLegFont, ss.Brush_Text, gImgWidth - 0, gPlotrect.Y + gPlotrect.Height - gdLegFont.Height + space, sfmt)

        ' The optional scale note goes in a full-width band starting 3 px under the plot square.
        Dim rf As New Rectangle(0, gPlotrect.Y + gPlotrect.Height + 3, gImgWidth, gdTextFont.Height)

        If mShowLegend Then
            sfmt.Alignment = StringAlignment.Center

            'produce text
            g.DrawString("Scale = Max LCS %", gdLegFont, ss.Brush_Text, rf, sfmt)

        End If

    End Sub

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        ' All data and session settings are handed to clsPlot; DC, ss, the fonts and the display
        ' flags used above come from there.
        MyBase.New(Data, setting)
    End Sub

End Class
