' Renders the outdoor LCS zone percentages as a polar chart on a new bitmap. DrawPlot sizes a
' square plot area, then draws angle dividers, one gradient wedge per zone, zone labels, scale
' rings, a trapped-light ring and an optional legend. Each wedge's radius is the zone percentage
' divided by the largest LCS percentage. The helpers share state through class fields that
' DrawPlot assigns (g, gPlotrect, the center point, scale and scaleMult), so they are only
' meaningful inside a DrawPlot call after those assignments. Back-light wedges fall on the left
' half, forward-light wedges on the right and uplight across the top.
Imports System.Drawing

Friend Class clsLCSGraph
    Inherits clsPlot
#Region "Public Members"
    Const DegSymb As String = "°"
    Public Function DrawPlot(ShowMaxCA As Boolean, MyTitle As String, alpha As Single) As Image
        a = alpha
        gCoordType = DC.PhotometryType
        gShowMaxCA = ShowMaxCA
        ' The scale maximum comes from the C or B photometry data, chosen by the photometry type.
        gScaleMax = IIf(gCoordType = Enums.FormatTypes.TypeC, DC.C.MaxCdValue, DC.B.MaxCdValue)
        ' A zero maximum raises an error before any bitmap or Graphics object is created.
        If gScaleMax = 0 Then
            Err.Raise(vbObjectError, "Plot.ScaleMax", "Plot scale max cannot equal zero")
            Return Nothing
        End If
        ' An empty title becomes "LCS Graph" in both branches, and "none" in any letter case
        ' suppresses the title.
        If MyTitle = "" And gCoordType = Enums.FormatTypes.TypeB Then
            MyTitle = "LCS Graph"
        ElseIf MyTitle = "" Then
            MyTitle = "LCS Graph"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If
        ' With the width of 490, the image is 450 pixels high with a legend and 405 without; the
        ' legend rows are placed below the plot in that 45-pixel band.
        gImgHeight = gImgWidth - 40
        If Not mShowLegend Then gImgHeight = gImgHeight - 45
        Dim img As New Bitmap(gImgWidth, gImgHeight), Wtemp As Single, Htemp As Single
        g = Graphics.FromImage(img)
        SetDrawQuality(g)
        Dim ImgRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        Dim strfmtT As New StringFormat
        Dim TitleRect As New RectangleF(5, 5, gImgWidth - 1, 15)
        Dim strfmt As New StringFormat
        strfmt.Alignment = StringAlignment.Far
        Dim ImgGraphTop As Single = 12, LeftMargin As Single = 65, RightMargin As Single = 65, FullWidth As Single
        Wtemp = LeftMargin
        Htemp = RightMargin
        ' ImgRect is 489 wide, so FullWidth is 489 - 130 = 359, giving a 359-pixel square plot at
        ' (65,12) with center (244.5,191.5).
        FullWidth = ImgRect.Width - (Wtemp + Htemp)
        gPlotrect = New Rectangle(LeftMargin, ImgGraphTop, FullWidth, FullWidth)
        gCenterX = (gPlotrect.Width / 2) + gPlotrect.Left
        gCenterY = (gPlotrect.Height / 2) + gPlotrect.Top
        If Not mTransParent Then
            Dim GBrush As New Drawing2D.LinearGradientBrush(ImgRect, ss.gc_TopGrad, ss.gc_BottomGrad, Drawing2D.LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(GBrush, ImgRect)
        End If
        g.DrawRectangle(New Pen(ss.Color_Border), ImgRect)
        strfmtT.Alignment = StringAlignment.Near
        g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), TitleRect, strfmtT) 'Title
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Dividers are drawn before the wedges, so filled wedges cover them; only the 0 divider
        ' gets a text label.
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
        Dim o As Outdoor = DC.OutDoor
        Dim ImgOffSet As Single
        scale = DC.OutDoor.LCS.MaxPercent
        ' Example: with MaxPercent 40, scaleMult is 2.5, so a 40% zone fills the full plot radius
        ' and a 20% zone fills half of it.
        scaleMult = 100 / scale
        ImgOffSet = 0.25
        ' Angles are given relative to straight down; DrawPie adds 90. The two UL wedges both use
        ' ULPercent.
        DrawPie(100, 160, o.LCS.UHPercent, Color.Purple)
        DrawPie(-100, 10, o.LCS.ULPercent, Color.Red)
        DrawPie(-90, 10, o.LCS.FVHPercent, Color.Red)
        DrawPie(-80, 20, o.LCS.FHPercent, Color.Red)
        DrawPie(-60, 30, o.LCS.FMPercent, Color.Red)
        DrawPie(-30, 30, o.LCS.FLPercent, Color.Red)
        DrawPie(90, 10, o.LCS.ULPercent, Color.Blue)
        DrawPie(80, 10, o.LCS.BVHPercent, Color.Blue)
        DrawPie(60, 20, o.LCS.BHPercent, Color.Blue)
        DrawPie(30, 30, o.LCS.BMPercent, Color.Blue)
        DrawPie(0, 30, o.LCS.BLPercent, Color.Blue)
        DrawTextLabel(103, "UL 90-100°", o.LCS.UL, o.LCS.ULPercent)
        DrawTextLabel(90, "BVH 80-90°", o.LCS.BVH, o.LCS.BVHPercent)
        DrawTextLabel(70, "BH 60-80°", o.LCS.BH, o.LCS.BHPercent)
        DrawTextLabel(45, "BM 30-60°", o.LCS.BM, o.LCS.BMPercent)
        DrawTextLabel(15, "BL 0-30°", o.LCS.BL, o.LCS.BLPercent)
        DrawTextLabel(-103, "UL 90-100°", o.LCS.UL, o.LCS.ULPercent)
        DrawTextLabel(-90, "FVH 80-90°", o.LCS.FVH, o.LCS.FVHPercent)
        DrawTextLabel(-70, "FH 60-80°", o.LCS.FH, o.LCS.FHPercent)
        DrawTextLabel(-45, "FM 30-60°", o.LCS.FM, o.LCS.FMPercent)
        DrawTextLabel(-15, "FL 0-30°", o.LCS.FL, o.LCS.FLPercent)
        DrawTextLabel(-145, "UH 100-180°", o.LCS.UH, o.LCS.UHPercent)
        ' Rings and their percentage boxes are drawn after the wedges so they stay visible on top.
        DrawScaleCircle(1)
        DrawScaleCircle(3 / 4)
        DrawScaleCircle(1 / 2)
        DrawScaleCircle(1 / 4)
        ' This must run before DrawLegend, which reuses MyTrappedPen and ShowTrappedLight.
        DrawTrappedlight()
        If mShowLegend Then DrawLegend()
        ' Only the Graphics is disposed; the bitmap is handed to the caller.
        g.Dispose()
        Return img
    End Function
#End Region
#Region "Private Members"
    Dim cnt As Integer, LastY As Single, LastX As Single, gVertAngMax As Long, gCenterY As Single, gCenterX As Single, lDiv As Single
    Dim gScaleMax As Single, gImgWidth As Integer = 430 + 60, gImgHeight As Integer, gIsFirstPlot As Boolean, gShowMaxCA As Boolean
    Dim gCoordType As Enums.FormatTypes, gMyScaleMax As Single, gUseMirror As Boolean, IsPlotLine(4) As Boolean, gPlotrect As Rectangle
    Dim g As Graphics, dashValues() As Single = {3.0F, 3.0F}, PlotPen As Pen = New Pen(Color.Red, 1.0F), MyLinePen As New Pen(Color.DarkGray, 1.0F)
    Dim MyTrappedPen As New Pen(Color.DarkGray, 1.0F), MyTrappedBrush As Drawing2D.LinearGradientBrush, ShowTrappedLight As Boolean, scale As Single = 1, scaleMult As Single, a As Single
    Private Sub DrawPie(ByVal ang As Single, ByVal ang2 As Single, ByVal percent As Single, ByVal bColor As Color)
        ' GDI+ measures pie angles clockwise from the positive x axis, so adding 90 makes 0 point
        ' straight down, and a positive sweep moves toward the left (back) side.
        ang = 90 + ang
        If percent > 0 Then
            ' Converts the zone percent to a radius fraction: e.g. 20% with scaleMult 2.5 gives
            ' 0.5 of the plot size.
            percent = (percent * scaleMult) / 100
            Dim startColor As Color = Color.WhiteSmoke
            startColor = Color.FromArgb(255, startColor.R, startColor.G, startColor.B)
            bColor = Color.FromArgb(255, bColor.R, bColor.G, bColor.B)
            Dim b As New Drawing2D.LinearGradientBrush(gPlotrect, startColor, bColor, Drawing2D.LinearGradientMode.Vertical)
            ' Builds a square centered on the plot center, scaled by that fraction; the Rectangle
            ' constructor truncates to whole pixels.
            Dim EllipseRect As New Rectangle(gPlotrect.X + ((gPlotrect.Width / 2) - ((gPlotrect.Width * percent) / 2)), gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * percent) / 2)), gPlotrect.Width * percent, gPlotrect.Height * percent)
            ' Very small fractions truncate to zero size, and such wedges are skipped.
            If EllipseRect.Width > 0 And EllipseRect.Height > 0 Then
                g.FillPie(b, EllipseRect, ang, ang2)
                g.DrawPie(MyLinePen, EllipseRect, ang, ang2)
            End If
            b.Dispose()
        End If
    End Sub
    Private Sub DrawTextLabel(ByVal ang As Single, ByVal txt As String, ByVal lu As Single, ByVal perc As Single)
        Dim pt As Point = PointFromCenter(ang, gPlotrect.Width / 2, New Point(gCenterX, gCenterY))
        Dim pt2 As Point = PointFromCenter(ang, (gPlotrect.Width / 2) * 0.25, New Point(gCenterX, gCenterY))
        txt &= vbNewLine & Math.Round(lu, 1) & " " & DC.Report.LumenAbbrev & vbNewLine & perc & "%"
        Dim strF As New StringFormat
        strF.Alignment = StringAlignment.Center
        ' Forward-side labels (negative angles) are left-aligned and back-side labels
        ' right-aligned, so the text grows away from the circle; the UH label is also centered
        ' vertically.
        If ang < 0 Then
            strF.Alignment = StringAlignment.Near
            If ang = -145 Then
                strF.LineAlignment = StringAlignment.Center
            End If
        ElseIf ang > 0 Then
            strF.Alignment = StringAlignment.Far
        Else
            strF.Alignment = StringAlignment.Center
        End If
        ' The outward offset grows with the angle: 7*|ang|/90 rounded, e.g. 45 gives 3.5, which
        ' rounds to 4, and 103 gives 8.
        Dim y As Integer = 7 / (90 / Math.Abs(ang))
        pt = PointFromCenter(ang, gPlotrect.Width / 2 + y, New Point(gCenterX, gCenterY))
        g.DrawString(txt, gdTextFont, ss.Brush_Text, pt.X, pt.Y, strF)
    End Sub
    Private Sub DrawScaleCircle(ByVal mult As Single)
        g.DrawEllipse(MyLinePen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - ((gPlotrect.Width * mult) / 2))), CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * mult) / 2))), gPlotrect.Width * mult, gPlotrect.Height * mult)
        ' The ring label is the fraction of the maximum percent: with scale 40 and mult 3/4 it
        ' reads "30%".
        Dim txt As String = CInt(mult * scale) & "%"
        Dim strF As New StringFormat
        strF.Alignment = StringAlignment.Center
        Dim rect As New Rectangle(0, 0, 34, gdLegFont.Height)
        rect.X = (gPlotrect.Left + (gPlotrect.Width / 2) - rect.Width / 2)
        ' The 34-pixel box is centered horizontally and straddles the top of the ring vertically.
        rect.Y = CInt(gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * mult) / 2))) - rect.Height / 2
        Dim fillColor As Color = MyLinePen.Color
        ' A translucent gray fill is drawn first, then a whiter translucent top half over it,
        ' before the text and outline.
        fillColor = Color.FromArgb(84, fillColor.R, fillColor.G, fillColor.B)
        g.FillRectangle(New SolidBrush(fillColor), rect)
        Dim fillColor2 As Color = Color.White
        fillColor2 = Color.FromArgb(193, fillColor2.R, fillColor2.G, fillColor2.B)
        g.FillRectangle(New SolidBrush(fillColor2), rect.X, rect.Y, rect.Width, CSng(rect.Height / 2))
        g.DrawString(txt, gdLegFont, ss.Brush_Text, rect, strF)
        g.DrawRectangle(MyLinePen, rect)
    End Sub
    Private Sub DrawTrappedlight()
        ' The ring radius is a quarter of the trapped percent on the same scale: TLPercent 20 with
        ' scaleMult 2.5 gives 0.125.
        Dim mult As Single = (DC.OutDoor.LCS.TLPercent / 4) * scaleMult / 100
        ' The ring is drawn only if it fits inside the plot; DrawLegend reads this flag to decide
        ' whether to show a matching swatch.
        ShowTrappedLight = mult <= 1
        If ShowTrappedLight Then
            ' The pen and brush are class fields that persist across DrawPlot calls, so the
            ' previous instances are disposed before being replaced.
            MyTrappedPen.Dispose()
            If MyTrappedBrush IsNot Nothing Then MyTrappedBrush.Dispose()
            MyTrappedPen = New Pen(Color.Black, 2.0)
            MyTrappedBrush = New Drawing2D.LinearGradientBrush(gPlotrect, Color.Gray, Color.Black, Drawing2D.LinearGradientMode.Vertical)
            MyTrappedPen.Brush = MyTrappedBrush
            MyTrappedPen.DashStyle = Drawing2D.DashStyle.Dash
            g.DrawEllipse(MyTrappedPen, CSng(gPlotrect.X + ((gPlotrect.Width / 2) - ((gPlotrect.Width * mult) / 2))), CSng(gPlotrect.Y + ((gPlotrect.Height / 2) - ((gPlotrect.Height * mult) / 2))), gPlotrect.Width * mult, gPlotrect.Height * mult)
        End If
    End Sub
    Private Sub DrawAngleDivider(ByVal ang As Single)
        Dim pt As Point = PointFromCenter(ang, gPlotrect.Width / 2, New Point(gCenterX, gCenterY))
        Dim pt2 As Point = PointFromCenter(ang, (gPlotrect.Width / 2) * 0.25, New Point(gCenterX, gCenterY))
        g.DrawLine(MyLinePen, pt2.X, pt2.Y, pt.X, pt.Y)
        Dim strF As New StringFormat
        strF.Alignment = StringAlignment.Center
        ' Uses the same angle-proportional offset as the labels; for angle 0 the division by zero
        ' yields infinity, so the offset is 0.
        Dim y As Integer = 15 / (90 / Math.Abs(ang))
        pt = PointFromCenter(ang, gPlotrect.Width / 2 + y, New Point(gCenterX, gCenterY))
        If ang = 0 Then
            g.DrawString(Math.Abs(ang) & DegSymb, gdTextFont, ss.Brush_Text, pt.X, pt.Y, strF)
        End If
    End Sub
    Private Sub DrawLegend()
        Dim strF As New StringFormat, txt As String
        strF.Alignment = StringAlignment.Near
        ' Legend rows start at the plot bottom (12 + 359 = 371) and are stacked at offsets 0, 35
        ' and 58.
        g.DrawString("Back Light", gdTitleFont, ss.Brush_Text, 5, gPlotrect.Y + gPlotrect.Height, strF)
        g.DrawString("Scale = Max LCS %", gdLegFont, ss.Brush_Text, 5, gPlotrect.Y + gPlotrect.Height + 35, strF)
        txt = "Trapped Light: " & Math.Round(DC.OutDoor.LCS.TL, 1) & DC.Report.LumenAbbrev & ", " & DC.OutDoor.LCS.TLPercent & "%"
        If ShowTrappedLight Then
            Dim r As New Rectangle(5, gPlotrect.Y + gPlotrect.Height + 58, 9, 9)
            g.DrawEllipse(MyTrappedPen, r)
            g.DrawString(txt, gdLegFont, ss.Brush_Text, r.X + r.Width + 4, r.Y, strF)
        Else
            g.DrawString(txt, gdLegFont, ss.Brush_Text, 5, gPlotrect.Y + gPlotrect.Height + 58, strF)
        End If
        strF.Alignment = StringAlignment.Far
        ' Right alignment at gImgWidth - 5 anchors the forward heading to the right edge.
        g.DrawString("Forward Light", gdTitleFont, ss.Brush_Text, gImgWidth - 5, gPlotrect.Y + gPlotrect.Height, strF)
    End Sub
#End Region

    ''' <summary>
    ''' All data and settings are passed through to clsPlot, which supplies DC, ss, the fonts and
    ''' the flags this class reads.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
