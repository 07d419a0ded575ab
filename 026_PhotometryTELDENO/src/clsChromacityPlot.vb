' Draws an xy chromaticity chart into a new bitmap. DrawPlot lays out a square plot with a grid
' and 0 to 0.9 axis labels, and places a reference image inside it. It then traces the blackbody
' locus through points from SpectralRad.GetXYFromColorTemp, labels a subset of temperatures, and
' marks the requested CCT with a crosshair. The drawing helpers share the class-level Graphics g
' and gPlotrect that DrawPlot sets up, so they only work while DrawPlot runs, before it disposes
' g. A separate gamut-fill path parses the colour-matching table, projects it to an xy outline
' used as a clip region, and colours each point inside it through xyz_to_rgb2.
Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D

Friend Class clsChromacityPlot
    Inherits clsPlot

    ''' <summary>
    ''' Pixel size of the unit square in the gamut-fill path: xy (1, 1) maps to 200 px. outline_CIE
    ''' and the scan in CIE_diagram both use it, which keeps the clip region and the scanned pixels
    ''' aligned.
    ''' </summary>
    Private Const ScaleFactor As Single = 200
    ''' <summary>
    ''' Exponent applied after each channel is normalised; for example a channel at 0.5 becomes
    ''' 0.5^0.45 ≈ 0.732 before scaling to 255.
    ''' </summary>
    Private Const Gamma As Single = 0.45 ' image gamma

    ''' <summary>
    ''' Holds an xyz chromaticity triple where z = 1 - x - y.
    ''' </summary>
    Private Structure COORDS
        Dim x As Single
        Dim y As Single
        Dim z As Single
    End Structure

    ''' <summary>
    ''' Two 32-bit integers per point, matching the GDI POINT layout so the array can be passed
    ''' straight to CreatePolygonRgn.
    ''' </summary>
    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    ''' <summary>
    ''' Filled by load_CIE_COORDS as 81 rows by 3 columns (indices 0..80, 0..2). outline_CIE reads
    ''' rows 0..60, so this must be loaded first.
    ''' </summary>
    Private cie_colour_match(,) As Single
    Private GamutOnly As Boolean
    ''' <summary>
    ''' x, y and z = 1 - x - y of each primary, set by load_gamut and read by both xyz_to_rgb
    ''' conversions.
    ''' </summary>
    Private XR, YR, ZR As Single ' RGB system
    Private XG, YG, ZG As Single
    Private XB, YB, ZB As Single
    Const DegSymb As String = "°"

    Private Declare Function CreatePolygonRgn Lib "gdi32" (ByVal lpPoint() As POINTAPI,
                                                           ByVal nCount As Integer,
                                                           ByVal nPolyFillMode As Integer) As IntPtr
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer

    ' Return 1 if (X, Y) is in region hRgn.
    Public Declare Function PtInRegion Lib "gdi32" (ByVal hRgn As Long,
         ByVal x As Long, ByVal y As Long) As Long
    Dim cnt As Integer
    Dim LastY As Single
    Dim LastX As Single

    Private gVertAngMax As Single
    Private gVertAngMin As Single
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single
    Private gScaleMax As Single
    ''' <summary>
    ''' Default size; DrawPlot replaces it when PlotWidth &gt; 50, and the new value persists to
    ''' later calls.
    ''' </summary>
    Private gImgWidth As Integer = 290
    Private gImgHeight As Integer = 305
    ''' <summary>
    ''' Tells cCoord that the next point only starts the polyline. DrawPlot sets it to True before
    ''' each locus.
    ''' </summary>
    Private gIsFirstPlot As Boolean
    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    ''' <summary>
    ''' Square plot area that every value-to-pixel mapping in this class is based on.
    ''' </summary>
    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Graphics for the bitmap being built. It is valid only between its creation and disposal
    ''' inside DrawPlot.
    ''' </summary>
    Private g As Graphics
    Private dashValues() As Single = {3, 3}
    ''' <summary>
    ''' Shared pen. DrawPlot sets it blue for the target crosshair; MakeLegend later sets it red,
    ''' and the next DrawPlot sets it back.
    ''' </summary>
    Private PlotPen As New Pen(Color.Red, 1)

    Sub New(setting As SessionSettings)
        MyBase.New(Nothing, setting)
    End Sub

    ''' <summary>
    ''' Returns a new bitmap that the caller owns. A PlotWidth of 50 or less keeps the previous
    ''' width, and the height is always width + 10. An empty title becomes "Chromacity Diagram", and
    ''' "none" in any case gives no title.
    ''' </summary>
    Public Function DrawPlot(ByVal CCT As Single, ByVal MyTitle As String,
                             ByVal PlotWidth As Integer) As Image
        Dim i As Rectangle
        Dim j As RectangleF
        Dim k As StringFormat
        Dim y As Integer
        Dim lblWidth As Single
        Dim wd As Single
        Dim idx As Integer


        If PlotWidth > 50 Then gImgWidth = PlotWidth
        gImgHeight = gImgWidth + 10
        gScaleMax = Nothing

        ' Both axes run from 0 to this fixed 0.9, so the zero check below cannot trigger with it.
        gScaleMax = 0.9

        If gScaleMax = 0 Then Err.Raise(vbObjectError, "gMyScaleMax", "Plot scale max cannot equal zero")
        If MyTitle = "" Then
            MyTitle = "Chromacity Diagram"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        Dim bm As New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(bm)
        SetDrawQuality(g)

        Dim sf As New StringFormat()
        i = New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        j = New RectangleF(0, 1, gImgWidth - 1, 15)
        k = New StringFormat()
        k.Alignment = StringAlignment.Far
        ' The left label column is at least as wide as the text "10000" plus one pixel.
        If CDbl(ToPrettyNumber(gScaleMax, 0)) < 10000 Then
            lblWidth = g.MeasureString("10000", gdTextFont, y, k).Width + 1
        Else
            lblWidth = g.MeasureString(ToPrettyNumber(gScaleMax, 0), gdTextFont, y, k).Width + 1
        End If
        wd = g.MeasureString("10", gdTextFont, y, k).Width
        ' Side of the square plot: the image width minus the label column minus room for "10" on
        ' the right. For example, 289 - (30 + 12) gives 247.
        y = (i.Width - (lblWidth + wd))
        'do diagram...

        gPlotrect = New Rectangle(lblWidth, j.Bottom, y, y)
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top
        lDiv = (gPlotrect.Width / 2) / gScaleMax

        Dim gbr As New Drawing2D.LinearGradientBrush(i, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
        Dim gbr2 As New Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(gbr, i) 'fill background
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, i)
        End Using
        g.FillRectangle(gbr2, gPlotrect) 'fill plot shell
        Using gridBorderPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(gridBorderPen, gPlotrect)
        End Using


        sf.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, j, sf)
        End Using
        Dim numDiv1 As Single = 9
        Dim gridColor As New Pen(Color.FromArgb(80, ss.gc_GridLine), 1)
        Dim yDiffScale As Single = gScaleMax / numDiv1
        ' Pixel gap between grid lines; with a side of 247 this is about 27.4 px.
        Dim yDiffCoord As Single = (gPlotrect.Bottom - gPlotrect.Top) / numDiv1
        Dim ty As Single
        Dim tx As Single
        Dim img As Image = My.Resources.ColorScope

        ' The ColorScope image spans y values 0.01 to 0.83. Its width follows the image's aspect
        ' ratio, and it sits just inside the plot's left edge.
        ty = GetTopCoord(0.83) 'make legend
        tx = GetLeftCoord(0.01)
        Dim x As Single = GetLeftCoord(0.743)
        Dim h As Single = GetTopCoord(0.01) - ty
        Dim ratio As Single = img.Width / img.Height
        Dim w As Single = h * ratio
        Dim rct As New Rectangle(gPlotrect.Left + 3, ty - 1, w + 5, h + 4)
        g.DrawImage(img, rct)

        For idx = 1 To numDiv1 - 1
            ty = yDiffCoord * idx + gPlotrect.Top
            g.DrawLine(gridColor, gPlotrect.Left, ty, gPlotrect.Right, ty) 'horizontal
        Next
        For idx = 1 To numDiv1 - 1
            ' The vertical lines reuse the vertical spacing, which works only because the plot is
            ' square.
            tx = yDiffCoord * idx + gPlotrect.Left
            g.DrawLine(gridColor, tx, gPlotrect.Top, tx, gPlotrect.Bottom) 'vertical
        Next
        Dim ar As Single
        'vert axis scale
        For idx = 1 To numDiv1
            ty = yDiffCoord * idx + gPlotrect.Top
            ar = gScaleMax - gScaleMax / numDiv1 * idx
            Dim s As String = ToPrettyNumber(ar, 2)
            g.DrawString(s, gdTextFont, ss.Brush_Text, New RectangleF(0, ty - 6, lblWidth, 10), k)
        Next
        gVertAngMax = 0.9
        gVertAngMin = 0
        Dim myDiv As Single = (gVertAngMax - gVertAngMin) / numDiv1

        'horiz axis scale
        k.Alignment = StringAlignment.Center
        ' Labels 0 to 0.8 run left to right; the 0.9 at the right edge gets no label.
        For idx = 0 To numDiv1 - 1
            tx = yDiffCoord * idx + gPlotrect.Left
            ar = gScaleMax / numDiv1 * idx
            Dim s As String = ToPrettyNumber(ar, 2)
            g.DrawString(s, gdTextFont, ss.Brush_Text, New RectangleF(tx - 9, gPlotrect.Bottom + 8, 26, 10), k)
        Next

        PlotPen.Color = gc_Blue
        PlotPen.DashStyle = DashStyle.Solid

        gIsFirstPlot = True
        Dim spec As New SpectralRad()
        Dim temp As SpectralRad.Coord
        ' The temperatures are held as strings and converted to numbers implicitly under Option
        ' Strict Off. Their descending order lets each segment join neighbouring points on the
        ' locus.
        Dim ctemp() As String = {100000, 20000, 10000, 8000, 7000, 6000, 5000, 4300, 4000, 3800, 3500, 3200, 3000, 2800, 2500, 2300, 2000, 1700, 1500, 1400, 1300, 1200, 1000}
        Dim dtemp() As String = {10000, 6000, 4000, 3000, 2500, 2000, 1500}
        For idx = 0 To ctemp.Length - 1
            temp = spec.GetXYFromColorTemp(ctemp(idx))
            cCoord(temp.X, temp.Y)
        Next
        ' Only this shorter list gets dots and text labels; the long list above draws just the
        ' line.
        For idx = 0 To dtemp.Length - 1
            temp = spec.GetXYFromColorTemp(dtemp(idx))
            DrawPoint(temp.X, temp.Y, dtemp(idx))
        Next
        ' The requested CCT is marked with a crosshair and a blue label.
        temp = spec.GetXYFromColorTemp(CCT)
        DrawPointTarget(temp.X, temp.Y, CCT)

        MakeLegend()
        gbr.Dispose()
        gbr2.Dispose()
        gridColor.Dispose()
        ' After this, the helpers that draw through g can no longer be used. The bitmap itself is
        ' returned undisposed.
        g.Dispose()

        Return bm

    End Function

    'get pixel coord from value
    Private Function GetTopCoord(ByVal val As Single) As Single
        ' Maps a y value to a pixel row, with larger values higher up. For example, with top 16,
        ' bottom 263 and height 247, 0.45 maps to 263 - 0.45 × 274.4 ≈ 139.5.
        GetTopCoord = (gPlotrect.Bottom - val * (gPlotrect.Height / gScaleMax))
    End Function
    Private Function GetLeftCoord(ByVal val As Single) As Single
        ' Maps an x value to a pixel column across gVertAngMax units. It gives a finite result
        ' only once that field is non-zero, which DrawPlot sets to 0.9.
        GetLeftCoord = (val * (gPlotrect.Width / gVertAngMax)) + gPlotrect.Left
    End Function

    ''' <summary>
    ''' Adds one locus point, drawing a segment from the previous point. It uses the same mapping as
    ''' GetLeftCoord and GetTopCoord.
    ''' </summary>
    Private Sub cCoord(ByVal X As Single, ByVal Y As Single)
        'get pixel coord from value
        Dim ty As Single
        Dim tx As Single

        tx = (X * (gPlotrect.Width / gVertAngMax)) + gPlotrect.Left
        ty = gPlotrect.Bottom - (Y * (gPlotrect.Height / gScaleMax))


        'make sure value is not higher than our max we charted...
        If Not (ty > 0) Then ty = 0

        ' The first call only records a start point and draws nothing. The values set in this
        ' branch are overwritten just below by this point's own coordinates.
        If gIsFirstPlot Then
            LastX = gPlotrect.Left
            LastY = ty
            gIsFirstPlot = False
        Else
            Dim gpen As New Pen(Color.FromArgb(100, Color.Black), 1)

            g.DrawLine(gpen, LastX, LastY, tx, ty)
            gpen.Dispose()
        End If
        LastX = tx
        LastY = ty
    End Sub
    ''' <summary>
    ''' Draws a 4 px dot and a "°K" label for a temperature, with the text rotated to read upward.
    ''' </summary>
    Private Sub DrawPoint(ByVal X As Single, ByVal Y As Single, ByVal Temp As Single)
        'get pixel coord from value
        Dim ty As Single
        Dim tx As Single

        tx = (X * (gPlotrect.Width / gVertAngMax)) + gPlotrect.Left
        ty = gPlotrect.Bottom - (Y * (gPlotrect.Height / gScaleMax))

        Dim fnt As New Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim penn As New Pen(Color.Black, 1)


        Dim l As Integer = 4
        Dim rct As New Rectangle(tx - (l / 2), ty - (l / 2), l, l)
        Dim s As String
        Dim width As Single
        s = ToPrettyNumber(Temp, 0) & "°K"
        width = g.MeasureString(s, fnt).Width

        Using dotBrush As New SolidBrush(Color.FromArgb(100, Color.Black))
            g.FillEllipse(dotBrush, rct)
        End Using
        ' Order matters: scale, then rotate 270°, then translate, all appended. Text drawn at the
        ' origin then runs upward from the translated point, with its glyph height extending to
        ' the right.
        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
        ' The text starts width + 14 px below the dot and runs upward, so it ends about 14 px
        ' below the dot. The 1.05 scale stretches it slightly past that.
        g.TranslateTransform(tx - 5, ty + width + 14, Drawing2D.MatrixOrder.Append)
        Using textBrush As New SolidBrush(Color.Black)
            g.DrawString(s, fnt, textBrush, 0, 0)
        End Using
        g.ResetTransform()
        fnt.Dispose()
        penn.Dispose()

    End Sub

    ''' <summary>
    ''' Marks the requested temperature with an 18 px crosshair in PlotPen and a rotated blue label.
    ''' </summary>
    Private Sub DrawPointTarget(ByVal X As Single, ByVal Y As Single, ByVal Temp As Single)
        'get pixel coord from value
        Dim ty As Single
        Dim tx As Single

        tx = (X * (gPlotrect.Width / gVertAngMax)) + gPlotrect.Left
        ty = gPlotrect.Bottom - (Y * (gPlotrect.Height / gScaleMax))

        Dim penn As New Pen(Color.Black, 1)

        Dim l As Integer = 18
        Dim rct As New Rectangle(tx - (l / 2), ty - (l / 2), l, l)
        ' The arms reach 9 px each way (integer division of 18) from the centre.
        g.DrawLine(PlotPen, tx, ty - l \ 2, tx, ty + l \ 2)
        g.DrawLine(PlotPen, tx - l \ 2, ty, tx + l \ 2, ty)

        Dim fnt As New Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim s As String
        Dim height As Single
        s = ToPrettyNumber(Temp, 0) & "°K"
        height = 14

        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
        ' The label starts 14 px above the crosshair centre and runs upward, 8 px left of it.
        g.TranslateTransform(tx - 8, ty - height, Drawing2D.MatrixOrder.Append)
        Using textBrush As New SolidBrush(Color.Blue)
            g.DrawString(s, fnt, textBrush, 0, 0)
        End Using
        g.ResetTransform()
        fnt.Dispose()
        penn.Dispose()
    End Sub
    ''' <summary>
    ''' Draws only the axis letters "Y" at the left margin and "X" below the plot. The function
    ''' never assigns a result, so it returns 0.
    ''' </summary>
    Private Function MakeLegend() As Single
        Dim y, x As Single

        ' Draw a simple legend.
        y = gPlotrect.Bottom + 32
        x = gPlotrect.Left

        ' The x scale label sample.
        Dim sampleBrush As New Drawing.SolidBrush(gc_Blue)

        PlotPen.Color = gc_Red
        PlotPen.DashStyle = DashStyle.Solid

        y = gPlotrect.Top + gCenterY - 21
        x = 5
        Dim s As String = "Y"
        g.DrawString(s, gdLegFont, ss.Brush_Legend, x, y)
        y = gPlotrect.Bottom + 25
        x = gCenterY - 2
        s = "X"
        g.DrawString(s, gdLegFont, ss.Brush_Legend, x + 13, y - 2)
        sampleBrush.Dispose()
    End Function

    ' Draw the diagram.
    Private Sub CIE_diagram(ByVal g As Graphics)
        Dim max_point(3) As POINTAPI
        Dim CIE_xyz As COORDS
        Dim xs As Long
        Dim ys As Long
        Dim new_sum As Single
        Dim z As Single

        ' Must run first: outline_CIE reads cie_colour_match, and xyz_to_rgb2 reads the primaries
        ' that this sets.
        load_CIE_COORDS()


        ' Get the outline points.
        Dim pts() As POINTAPI
        pts = outline_CIE()
        ' Make a data region to clip with.
        Dim my_path As New GraphicsPath
        Dim prev_point As New Point(pts(0).x, pts(0).y)
        Dim j As Integer
        ' Joins all 61 outline points with lines. The Region built from the path closes the shape
        ' back to the first point.
        For j = 1 To pts.Length - 1
            Dim this_point As New Point(pts(j).x, pts(j).y)
            my_path.AddLine(prev_point, this_point)
            prev_point = this_point
        Next j
        Dim my_region As New Region(my_path)
        ' A fill mode of 1 is GDI's alternate mode. The handle is released with DeleteObject after
        ' the scan.
        Dim hRgn As IntPtr = CreatePolygonRgn(pts, pts.Length, 1)

        ' Draw the color map.
        Dim y_xyz As Single
        Dim x_xyz As Single
        y_xyz = 0
        ' Outer loop over y and inner loop over x, each stepping 0.005 from 0 to about 1, roughly
        ' 201 × 201 tests.
        Do
            x_xyz = 0
            Do

                ' Compute the point in xy space.
                z = 1 - (x_xyz + y_xyz)
                new_sum = x_xyz + y_xyz + z
                CIE_xyz.x = x_xyz / new_sum
                ' Same pixel mapping as outline_CIE (200 px per unit, y flipped), so the region
                ' test lines up with the outline.
                xs = ScaleFactor * x_xyz
                CIE_xyz.y = y_xyz / new_sum
                ys = ScaleFactor * (1 - y_xyz)
                CIE_xyz.z = z / new_sum

                Dim rct As New Rectangle(xs, ys, 1, 1)
                Dim c As Color = Color.Red
                ' Only points inside the outline are drawn; the Color.Red default is never
                ' painted.
                If my_region.IsVisible(xs, ys) Then
                    c = xyz_to_rgb2(CIE_xyz)
                    Using pn As New Pen(c, 1)
                        g.DrawRectangle(pn, rct)
                    End Using
                End If

                x_xyz = x_xyz + 0.005
            Loop While x_xyz <= 1
            y_xyz = y_xyz + 0.005
        Loop While y_xyz <= 1
        DeleteObject(hRgn)

    End Sub

    ''' <summary>
    ''' Reads a Win32 COLORREF such as the value xyz_to_rgb returns from RGB() back into a Color.
    ''' </summary>
    Public Function ColorFromLong(ByVal longColor As Long) As System.Drawing.Color
        Return System.Drawing.ColorTranslator.FromWin32(CInt(longColor))
    End Function
    ''' <summary>
    ''' Draws a 1 by 1 rectangle outline at (xx, yy) in colour c, with a new pen for each call.
    ''' </summary>
    Private Sub pSet(ByVal xx As Integer, ByVal yy As Integer, g As Graphics, ByVal c As Color)

        Dim rct As New Rectangle(xx, yy, 1, 1)
        g.DrawRectangle(New Pen(c, 1), rct)
    End Sub


    ' Return the outline as an array of POINTAPIs.
    Private Function outline_CIE() As POINTAPI()
        Dim pts(60) As POINTAPI
        Dim i As Integer
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim divis As Double

        For i = 0 To 60
            X = cie_colour_match(i, 0)
            Y = cie_colour_match(i, 1)
            Z = cie_colour_match(i, 2)
            divis = (X + Y + Z)
            ' Assigning the Double result to an Integer field rounds it to the nearest pixel.
            pts(i).x = (ScaleFactor * X) / divis
            pts(i).y = ScaleFactor * (1 - (Y / divis))
        Next i

        outline_CIE = pts
    End Function

    ' Convert (x, y) coords to xyz.
    Private Function xy2coords(ByVal x As Long, ByVal y As Long) As COORDS
        Dim my_coord As COORDS
        Dim new_sum As Long
        Dim z As Long

        z = 1 - (x + y)
        new_sum = x + y + z
        my_coord.x = x / new_sum
        my_coord.y = y / new_sum
        my_coord.z = z / new_sum

        xy2coords = my_coord
    End Function

    ''' <summary>
    ''' Solves for the amounts of the three primaries that give the XYZ input, using Cramer's rule,
    ''' then clamps, normalises and gamma-corrects them into a COLORREF.
    ''' </summary>
    Private Function xyz_to_rgb(ByVal CIE_xyz As COORDS) As Long
        Dim red As Double
        Dim green As Double
        Dim blue As Double
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim denom As Double

        X = CDbl(CIE_xyz.x)
        Y = CDbl(CIE_xyz.y)
        Z = CDbl(CIE_xyz.z)
        ' Determinant of the primaries matrix; with gamut 2 it is about 0.2268. Each channel below
        ' replaces that primary's column with the input XYZ.
        denom = (XR * YG - XG * YR) * ZB + (XB * YR - XR * YB) * ZG + (XG * YB - XB * YG) * ZR
        red = ((X * YG - XG * Y) * ZB + (XG * YB - XB * YG) * Z + (XB * Y - X * YB) * ZG) / denom
        green = ((XR * Y - X * YR) * ZB + (XB * YR - XR * YB) * Z + (X * YB - XB * Y) * ZR) / denom
        blue = ((XR * YG - XG * YR) * Z + (X * YR - XR * Y) * ZG + (XG * Y - X * YG) * ZR) / denom

        ' Scale so the largest value <= 1.
        Dim max_value As Double
        ' This tiny starting value avoids dividing by zero when every channel clamps to 0, which
        ' gives black.
        max_value = 0.0000000001
        If red < 0 Then red = 0
        If red > 1 Then red = 1
        If red > max_value Then max_value = red
        If green < 0 Then green = 0
        If green > 1 Then green = 1
        If green > max_value Then max_value = green
        If blue < 0 Then blue = 0
        If blue > 1 Then blue = 1
        If blue > max_value Then max_value = blue

        ' Gamma correct and scale to between 0 and 255.
        red = 255 * ((red / max_value) ^ Gamma)
        green = 255 * ((green / max_value) ^ Gamma)
        blue = 255 * ((blue / max_value) ^ Gamma)

        ' Convert to RGB format.
        Return RGB(red, green, blue)
    End Function

    ''' <summary>
    ''' Same calculation as xyz_to_rgb but returns a Color. The Double channels are converted to
    ''' Integer implicitly under Option Strict Off.
    ''' </summary>
    Private Function xyz_to_rgb2(ByVal CIE_xyz As COORDS) As Color
        Dim red As Double
        Dim green As Double
        Dim blue As Double
        Dim X, Y, Z As Double
        Dim denom As Double

        X = CDbl(CIE_xyz.x)
        Y = CDbl(CIE_xyz.y)
        Z = CDbl(CIE_xyz.z)
        denom = ((XR * YG) - (XG * YR)) * ZB + ((XB * YR) - (XR * YB)) * ZG + ((XG * YB) - (XB * YG)) * ZR
        red = ((X * YG - XG * Y) * ZB + (XG * YB - XB * YG) * Z + (XB * Y - X * YB) * ZG) / denom
        green = ((XR * Y - X * YR) * ZB + (XB * YR - XR * YB) * Z + (X * YB - XB * Y) * ZR) / denom
        blue = ((XR * YG - XG * YR) * Z + (X * YR - XR * Y) * ZG + (XG * Y - X * YG) * ZR) / denom

        ' Scale so the largest value <= 1.
        Dim max_value As Double
        max_value = 0.0000000001
        If red < 0 Then red = 0
        If red > 1 Then red = 1
        If red > max_value Then max_value = red
        If green < 0 Then green = 0
        If green > 1 Then green = 1
        If green > max_value Then max_value = green
        If blue < 0 Then blue = 0
        If blue > 1 Then blue = 1
        If blue > max_value Then max_value = blue

        ' Gamma correct and scale to between 0 and 255.
        red = 255 * ((red / max_value) ^ Gamma)
        green = 255 * ((green / max_value) ^ Gamma)
        blue = 255 * ((blue / max_value) ^ Gamma)

        ' Convert to Color format.
        Return Color.FromArgb(red, green, blue)
    End Function

    ' Load the CIE data points.
    Public Sub load_CIE_COORDS()
        Dim s As String
        Dim s2 As String
        Dim s3 As String
        Dim s4 As String

        ' Load the color match functions.
        s = "0.0014, 0.0000, 0.0065," +
            "0.0022, 0.0001, 0.0105," +
            "0.0042, 0.0001, 0.0201," +
            "0.0076, 0.0002, 0.0362," +
            "0.0143, 0.0004, 0.0679," +
            "0.0232, 0.0006, 0.1102," +
            "0.0435, 0.0012, 0.2074," +
            "0.0776, 0.0022, 0.3713," +
            "0.1344, 0.0040, 0.6456," +
            "0.2148, 0.0073, 1.0391," +
            "0.2839, 0.0116, 1.3856," +
            "0.3285, 0.0168, 1.6230," +
            "0.3483, 0.0230, 1.7471," +
            "0.3481, 0.0298, 1.7826," +
            "0.3362, 0.0380, 1.7721," +
            "0.3187, 0.0480, 1.7441," +
            "0.2908, 0.0600, 1.6692," +
            "0.2511, 0.0739, 1.5281," +
            "0.1954, 0.0910, 1.2876," +
            "0.1421, 0.1126, 1.0419," +
            "0.0956, 0.1390, 0.8130," +
            "0.0580, 0.1693, 0.6162," +
            "0.0320, 0.2080, 0.4652," +
            "0.0147, 0.2586, 0.3533," +
            "0.0049, 0.3230, 0.2720,"

        s2 = "0.0024, 0.4073, 0.2123," +
             "0.0093, 0.5030, 0.1582," +
             "0.0291, 0.6082, 0.1117," +
             "0.0633, 0.7100, 0.0782," +
             "0.1096, 0.7932, 0.0573," +
             "0.1655, 0.8620, 0.0422," +
             "0.2257, 0.9149, 0.0298," +
             "0.2904, 0.9540, 0.0203," +
             "0.3597, 0.9803, 0.0134," +
             "0.4334, 0.9950, 0.0087," +
             "0.5121, 1.0000, 0.0057," +
             "0.5945, 0.9950, 0.0039," +
             "0.6784, 0.9786, 0.0027," +
             "0.7621, 0.9520, 0.0021," +
             "0.8425, 0.9154, 0.0018," +
             "0.9163, 0.8700, 0.0017," +
             "0.9786, 0.8163, 0.0014," +
             "1.0263, 0.7570, 0.0011," +
             "1.0567, 0.6949, 0.0010," +
             "1.0622, 0.6310, 0.0008," +
             "1.0456, 0.5668, 0.0006," +
             "1.0026, 0.5030, 0.0003," +
             "0.9384, 0.4412, 0.0002," +
             "0.8544, 0.3810, 0.0002," +
             "0.7514, 0.3210, 0.0001,"

        s3 = "0.6424, 0.2650, 0.0000," +
             "0.5419, 0.2170, 0.0000," +
             "0.4479, 0.1750, 0.0000," +
             "0.3608, 0.1382, 0.0000," +
             "0.2835, 0.1070, 0.0000," +
             "0.2187, 0.0816, 0.0000," +
             "0.1649, 0.0610, 0.0000," +
             "0.1212, 0.0446, 0.0000," +
             "0.0874, 0.0320, 0.0000," +
             "0.0636, 0.0232, 0.0000," +
             "0.0468, 0.0170, 0.0000," +
             "0.0329, 0.0119, 0.0000," +
             "0.0227, 0.0082, 0.0000," +
             "0.0158, 0.0057, 0.0000," +
             "0.0114, 0.0041, 0.0000," +
             "0.0081, 0.0029, 0.0000," +
             "0.0058, 0.0021, 0.0000," +
             "0.0041, 0.0015, 0.0000," +
             "0.0029, 0.0010, 0.0000," +
             "0.0020, 0.0007, 0.0000," +
             "0.0014, 0.0005, 0.0000," +
             "0.0010, 0.0004, 0.0000," +
             "0.0007, 0.0002, 0.0000," +
             "0.0005, 0.0002, 0.0000," +
             "0.0003, 0.0001, 0.0000,"

        s4 = "0.0002, 0.0001, 0.0000," +
             "0.0002, 0.0001, 0.0000," +
             "0.0001, 0.0000, 0.0000," +
             "0.0001, 0.0000, 0.0000," +
             "0.0001, 0.0000, 0.0000," +
             "0.0000, 0.0000, 0.0000,"

        s = s & s2 & s3 & s4
        ' Upper bounds of 80 and 2 give 81 rows of 3 columns, matching the table.
        cie_colour_match = getArray(s, 80, 2)

        ' Uses the primaries of case 2.
        load_gamut(2)
    End Sub
    ' Set XR, YR, ..., ZB to describe this system.
    Private Sub load_gamut(ByVal system As Byte)
        Dim coords() As Double

        ' coords contains Xr, Yr, Xg, Yg, Xb, Yb, X_white, Y_white
        Select Case system
            Case 0 ' SMPTE C
                coords = {0.625, 0.34, 0.275, 0.605, 0.15, 0.065, 0.3127, 0.3291}

            Case 1 ' ITU-TR.709
                coords = {0.67, 0.33, 0.21, 0.71, 0.14, 0.08, 0.3101, 0.3162}

            Case 2 ' ITU-TR
                coords = {0.64, 0.33, 0.29, 0.6, 0.15, 0.06, 0.3127, 0.3291}

            Case 3 ' ? (from table at http://www.oebu.co.jp/SECAM/secam.html)
                coords = {0.63, 0.34, 0.31, 0.595, 0.155, 0.07, 0.3127, 0.3291}

            Case 4 ' EBU
                coords = {0.61, 0.35, 0.29, 0.59, 0.15, 0.063, 0.3101, 0.3162}

            Case Else ' ITU-TR.709
                coords = {0.62, 0.33, 0.21, 0.685, 0.15, 0.063, 0.3101, 0.3162}
        End Select

        ' Save the values.
        XR = coords(0)
        YR = coords(1)
        ' Each z is 1 - x - y; for gamut 2, ZR = 0.03, ZG = 0.11 and ZB = 0.79.
        ZR = 1 - (XR + YR)
        XG = coords(2)
        YG = coords(3)
        ZG = 1 - (XG + YG)
        XB = coords(4)
        YB = coords(5)
        ZB = 1 - (XB + YB)
    End Sub

    ' Takes a comma-seperated array, and converts it to a 2-dimensional array
    ' along the x axis first, then the y axis.
    Public Function getArray(ByVal s As String, ByVal bound1 As Long, ByVal bound2 As Long) As Single(,)
        Dim values(,) As Single
        ReDim values(bound1, bound2)

        ' Get the number
        Dim comma_index As Integer
        Dim last_comma_index As Integer = 1
        Dim count As Long = 0
        Dim count_2 As Long = 0
        Do
            comma_index = s.IndexOf(",", last_comma_index, s.Length - last_comma_index - 1)
            ' Stops when no further comma is found or every row up to bound1 is filled, so nothing
            ' is written past the array.
            If comma_index = 0 Or comma_index = -1 Or count_2 > bound1 Then Exit Do
            Dim num As Single
            ' Each value after ", " has a leading space, which Single.Parse's default styles
            ' accept. The invariant culture makes "." the decimal separator under any locale.
            num = Single.Parse(s.Substring(last_comma_index, comma_index - last_comma_index), System.Globalization.CultureInfo.InvariantCulture)
            values(count_2, count) = num
            last_comma_index = comma_index + 1
            count += 1
            ' After bound2 + 1 values (3 here), parsing moves on to the next row.
            If count = bound2 + 1 Then
                count_2 += 1
                count = 0
            End If
        Loop
        Return values
    End Function

End Class
