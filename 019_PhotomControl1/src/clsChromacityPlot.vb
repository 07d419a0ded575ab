Imports System.Drawing

Public Class PlotGraphics

    Public Sub New()
        MyBase.New()
    End Sub

End Class

' Gamma function can be:
' 1. Different for each color component (r, g, b)
' 2. Different for each target color system (NTSC, HDTV, SMPTE, etc.)
' 3. The same for all targets colors and all color components.
'    **This is the simplest and most commonly used.  It is used in this
'    example program.

Friend Class clsChromacityPlot
    Inherits clsPlot

    Private Const ScaleFactor As Single = 200         'Size in pixels (2 x ScaleFactor wide, ScaleFactor high).
    Private Const Gamma As Single = 0.45!             'Normal monitor/camera gamma function.

    ''' <summary>
    ''' After load_CIE_COORDS this holds one row per table entry, with columns X, Y, Z.
    ''' </summary>
    Private cie_colour_match(,) As Single     '2 degree colour matching function
    Private GamutOnly As Boolean 'turn this off to get only target color area the circle within the gamut.

    ' Monitor phosphors. (1993 HDTV - Poynton)
    Private XR, YR, ZR As Single
    Private XG, YG, ZG As Single
    Private XB, YB, ZB As Single

    ''' <summary>
    ''' Holds a chromaticity triple, where z is meant to be 1 - (x + y).
    ''' </summary>
    Private Structure COORDS 'Cartesian coordinates
        Dim x As Single
        Dim y As Single
        Dim z As Single
    End Structure

    Private Structure POINTAPI
        Dim x As Integer
        Dim y As Integer
    End Structure

    Private Declare Function CreatePolygonRgn Lib "gdi32" (ByVal lpPoint() As POINTAPI, ByVal nCount As Integer, ByVal nPolyFillMode As Integer) As IntPtr
    Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer
    Declare Function PtInRegion Lib "gdi32" (ByVal hRgn As Long, ByVal x As Long, ByVal y As Long) As Long

    Const DegSymb As String = "°"

    Private cnt As Integer = 0      'keep track of first time for each plot 
    Private LastY As Single
    Private LastX As Single

    Private gVertAngMax As Single
    Private gVertAngMin As Single
    Private gCenterY As Single
    Private gCenterX As Single
    Private lDiv As Single
    Private gScaleMax As Single
    Private gImgWidth As Integer = 290
    Private gImgHeight As Integer = 305
    Private gIsFirstPlot As Boolean

    Private gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes

    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    Private gPlotrect As Rectangle
    Private g As Graphics

    Private dashValues As Single() = {3, 3}
    Private PlotPen As Pen = New Pen(Color.Red, 1)

    Public Function DrawPlot(ByVal CCT As Single, ByVal MyTitle As String, ByVal PlotWidth As Integer) As Image

        If PlotWidth > 50 Then gImgWidth = PlotWidth
        ' The height tracks the width so the square plot and the title both fit. With the default
        ' width of 290 this gives 300, replacing the initial 305. A PlotWidth of 50 or less keeps
        ' the width from the previous call.
        gImgHeight = gImgWidth + 10
        gScaleMax = 0

        gScaleMax = 0.9
        If gScaleMax = 0 Then
            Err.Raise(vbObjectError, "gMyScaleMax", "Plot scale max cannot equal zero")
        End If

        Dim h1Width As Single
        Dim v1Width As Single


        ' An empty title gets the default. "NONE" in any letter case suppresses the title.
        If MyTitle = "" Then
            MyTitle = "Chromacity Diagram"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        Dim plotimage As New Bitmap(gImgWidth, gImgHeight)
        g = Graphics.FromImage(plotimage)
        SetDrawQuality(g)
        Dim sformat As New StringFormat ' Define format options for the title
        Dim horzLabelWidth As Single = 30
        Dim plotRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
        Dim titleRect As New RectangleF(0, 1, gImgWidth - 1, 15)

        Dim formatRight As New StringFormat
        formatRight.Alignment = StringAlignment.Far
        Dim tmp As Integer
        ' The left label column is always at least as wide as the text "10000".
        If ToPrettyNumber(gScaleMax, 0).Length < 4 Then
            h1Width = g.MeasureString("10000", gdTextFont, tmp, formatRight).Width + 1
        Else
            h1Width = g.MeasureString(ToPrettyNumber(gScaleMax, 0), gdTextFont, tmp, formatRight).Width + 1
        End If
        v1Width = g.MeasureString("10", gdTextFont, tmp, formatRight).Width
        ' The plot area is square and fills what the label columns leave. Because both axes span 0
        ' to 0.9, x and y share one pixel scale.
        tmp = (plotRect.Width - (h1Width + v1Width))
        gPlotrect = New Rectangle(CInt(h1Width), CInt(titleRect.Bottom), tmp, tmp)
        gCenterX = gPlotrect.Width / 2 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2 + gPlotrect.Top
        ' Pixels per chromaticity unit from the plot centre to its edge. For example, a 240 px
        ' plot with gScaleMax 0.9 gives 120 / 0.9, about 133.3.
        lDiv = gPlotrect.Width / 2 / gScaleMax

        Dim linGrBrush As New System.Drawing.Drawing2D.LinearGradientBrush(plotRect, ss.gc_TopGrad, ss.gc_BottomGrad, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
        Dim linGrBrushWin As New System.Drawing.Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
        g.FillRectangle(linGrBrush, plotRect)
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, plotRect)
        End Using
        g.FillRectangle(linGrBrushWin, gPlotrect)
        Using gridBorderPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(gridBorderPen, gPlotrect)
        End Using

        'PLOT THE TITLE
        sformat.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, _
                     titleBrush, titleRect, sformat)
        End Using

        'PLOT THE GRID..........................................
        Dim I As Integer
        Dim divcnt As Single = 9
        Dim GridLinePen As New Pen(Color.FromArgb(80, ss.gc_GridLine), 1)

        'draw the horizontal gridlines
        Dim DivValH As Single = gScaleMax / divcnt
        Dim TmpCoord As Single
        ' locy comes from the height but also spaces the vertical gridlines. This only works
        ' because gPlotrect is square.
        Dim locy As Single = (gPlotrect.Bottom - gPlotrect.Top) / divcnt

        Dim myicon As Image = My.Resources.ColorScope
        Dim myiconH As Single = 1
        Dim botY As Single = GetTopCoord(0.83)                 ' <------ adjust this to set the top line of the icon.

        Dim myiconL As Single = GetLeftCoord(0.01)
        Dim myiconR As Single = GetLeftCoord(0.743)
        Dim myiconT As Single = GetTopCoord(0.01)
        ' This is the icon height in pixels, spanning chromaticity y from 0.83 down to 0.01. The
        ' width follows from the image's aspect ratio.
        Dim myiconWpix As Single = myiconT - botY
        Dim myiconRatio As Single = myicon.Width / myicon.Height
        Dim myiconW As Single = myiconWpix * myiconRatio
        Dim myiconRectangle As Rectangle = New Rectangle(gPlotrect.Left + 3, botY - 1, myiconW + 5, myiconWpix + 4)
        g.DrawImage(myicon, myiconRectangle)
        For I = 1 To divcnt - 1
            TmpCoord = locy * I + gPlotrect.Top
            g.DrawLine(GridLinePen, gPlotrect.Left, TmpCoord, gPlotrect.Right, TmpCoord)
        Next

        'vertical gridlines
        For I = 1 To divcnt - 1
            TmpCoord = locy * I + gPlotrect.Left
            g.DrawLine(GridLinePen, TmpCoord, gPlotrect.Top, TmpCoord, gPlotrect.Bottom)
        Next

        'draw the left side labels and numbers for the horizontal gridlines and axis labels
        For I = 1 To divcnt 'vertical
            TmpCoord = locy * I + gPlotrect.Top
            ' Labels count down from the top. With 9 divisions, I = 1 gives 0.80 and I = 9 gives
            ' 0.00 at the bottom edge, so 0.90 at the top edge has no label.
            Dim lab As String = ToPrettyNumber(CSng(gScaleMax - (gScaleMax / divcnt) * I), 2)
            g.DrawString(lab, gdTextFont, ss.Brush_Text, _
                New RectangleF(0, TmpCoord - 6, h1Width, 10), formatRight)
        Next

        ' GetLeftCoord, cCoord, DrawPoint and DrawPointTarget all divide by gVertAngMax. It must
        ' be nonzero before the curve and points are drawn.
        gVertAngMax = 0.9
        gVertAngMin = 0
        Dim DivValH1 As Single = (gVertAngMax - gVertAngMin) / divcnt
        formatRight.Alignment = StringAlignment.Center
        For I = 0 To divcnt - 1 'horizontal
            TmpCoord = locy * I + gPlotrect.Left
            ' Labels run 0.00 to 0.80 across the first 9 columns. The right edge at 0.90 has no
            ' label.
            Dim lab As String = ToPrettyNumber(CSng((gScaleMax / divcnt) * I), 2)
            g.DrawString(lab, gdTextFont, ss.Brush_Text, _
             New RectangleF(TmpCoord - 9, gPlotrect.Bottom + 8, 26, 10), formatRight)
        Next

        'set the default pen
        PlotPen.Color = gc_Blue
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid

        ' This makes the first cCoord call of this plot start a new line instead of joining to the
        ' last point of a previous plot.
        gIsFirstPlot = True
        Dim tpr As SpectralRad = New SpectralRad
        Dim xy As SpectralRad.Coord = New SpectralRad.Coord

        ' The temperatures are in descending order because cCoord joins each point to the one
        ' before it. Reordering this list changes the drawn curve.
        Dim bbtemps() As String = {100000, 20000, 10000, 8000, 7000, 6000, 5000, _
                                   4300, 4000, 3800, 3500, 3200, 3000, 2800, 2500, _
                                    2300, 2000, 1700, 1500, 1400, 1300, 1200, 1000}

        Dim bbtempsPoint() As String = {10000, 6000, 4000, 3000, 2500, 2000, 1500}

        Dim i1 As Integer
        Dim nt As Integer = bbtemps.Length - 1
        For i1 = 0 To nt 'iteration. i = temp
            xy = tpr.GetXYFromColorTemp(bbtemps(i1))
            cCoord(xy.X, xy.Y)
        Next

        'put a dot on the curve at these temperatures
        nt = bbtempsPoint.Length - 1
        For i1 = 0 To nt 'iteration. i = temp
            xy = tpr.GetXYFromColorTemp(bbtempsPoint(i1))
            DrawPoint(xy.X, xy.Y, bbtempsPoint(i1))
        Next


        'this point is the selected color temperature
        xy = tpr.GetXYFromColorTemp(CCT)
        DrawPointTarget(xy.X, xy.Y, CCT)

        ' MakeLegend switches PlotPen to red, so it has to run after the target cross has been
        ' drawn in blue.
        MakeLegend()
        linGrBrush.Dispose()
        linGrBrushWin.Dispose()
        GridLinePen.Dispose()
        g.Dispose()
        Return plotimage
    End Function

    ''' <summary>
    ''' This maps chromaticity y to a pixel row, with y growing upward. For example, with a 240 px
    ''' plot, y = 0.45 lands 120 px above the bottom.
    ''' </summary>
    Private Function GetTopCoord(ByVal val As Single) As Single
        'val = 0 to .75... the value of y in chromaticity diagram
        GetTopCoord = gPlotrect.Bottom - val * (gPlotrect.Height / gScaleMax)
    End Function

    ''' <summary>
    ''' This maps chromaticity x to a pixel column from the plot's left edge, using gVertAngMax as
    ''' the full-width value.
    ''' </summary>
    Private Function GetLeftCoord(ByVal val As Single) As Single
        'val = 0 to .9 this is the value of x in chromaticity diagram
        GetLeftCoord = val * (gPlotrect.Width / gVertAngMax) + gPlotrect.Left
    End Function

    Private Sub cCoord(ByVal X As Single, ByVal Y As Single)
        Dim tmpy As Single
        Dim tmpx As Single
        tmpx = X * (gPlotrect.Width / gVertAngMax) + gPlotrect.Left
        tmpy = gPlotrect.Bottom - Y * (gPlotrect.Height / gScaleMax)

        ' Points above the image are clamped to row 0 of the image, not to the top of the plot.
        If tmpy <= 0 Then tmpy = 0
        ' The first point only records a position, and no line is drawn. Each later point draws a
        ' segment from the previous one.
        If gIsFirstPlot Then
            LastX = gPlotrect.Left
            LastY = tmpy
            gIsFirstPlot = False
        Else
            Dim LinePen As New Pen(Color.FromArgb(100, Color.Black), 1)
            g.DrawLine(LinePen, LastX, LastY, tmpx, tmpy)
            LinePen.Dispose()
        End If
        LastX = tmpx
        LastY = tmpy
    End Sub

    Private Sub DrawPoint(ByVal X As Single, ByVal Y As Single, ByVal Temp As Single)
        Dim tmpy As Single
        Dim tmpx As Single
        tmpx = X * (gPlotrect.Width / gVertAngMax) + gPlotrect.Left
        tmpy = gPlotrect.Bottom - Y * (gPlotrect.Height / gScaleMax)
        Dim Ft10 As New Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel)
        Dim LinePen As New Pen(Color.Black, 1)
        Dim PtSize As Integer = 4
        ' The dot is centred on the point, extending PtSize / 2 = 2 px each way.
        Dim r As New Rectangle(CInt(tmpx - PtSize / 2), CInt(tmpy - PtSize / 2), PtSize, PtSize)

        'plot the temp label: rotated text uses a 3x3 matrix and uses psi and theta only. phi must be set to zero.
        Dim strOut As String = ToPrettyNumber(Temp, 0) & "°K"
        Dim lenText As Single = g.MeasureString(strOut, Ft10).Width

        Using dotBrush As New SolidBrush(Color.FromArgb(100, Color.Black))
            g.FillEllipse(dotBrush, r)
        End Using

        'draw the text at an angle
        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
        ' The text runs upward from this origin, which is lenText + 14 px below the dot, so the
        ' label sits under the dot.
        g.TranslateTransform(tmpx - 5, tmpy + lenText + 14, Drawing2D.MatrixOrder.Append)
        Using textBrush As New SolidBrush(Color.Black)
            g.DrawString(strOut, Ft10, textBrush, 0, 0)
        End Using
        g.ResetTransform()
        Ft10.Dispose()
        LinePen.Dispose()

    End Sub

    Private Sub DrawPointTarget(ByVal X As Single, ByVal Y As Single, ByVal Temp As Single)
        Dim tmpy As Single
        Dim tmpx As Single

        tmpx = X * (gPlotrect.Width / gVertAngMax) + gPlotrect.Left
        tmpy = gPlotrect.Bottom - Y * (gPlotrect.Height / gScaleMax)

        Dim LinePen As New Pen(Color.Black, 1)

        ' Each arm of the cross reaches PtSize / 2 = 9 px from the point.
        Dim PtSize As Integer = 18
        Dim r As New Rectangle(CInt(tmpx - PtSize / 2), CInt(tmpy - PtSize / 2), PtSize, PtSize)

        ' PlotPen must still be the blue set in DrawPlot when this runs.
        g.DrawLine(PlotPen, CInt(tmpx), CInt(tmpy - PtSize / 2), CInt(tmpx), CInt(tmpy + PtSize / 2))
        g.DrawLine(PlotPen, CInt(tmpx - PtSize / 2), CInt(tmpy), CInt(tmpx + PtSize / 2), CInt(tmpy))

        Dim Ft10 As New Font("Tahoma", 9, FontStyle.Regular, GraphicsUnit.Pixel)

        'plot the temp label: rotated text uses a 3x3 matrix and uses psi and theta only. phi must be set to zero.
        Dim strOut As String = ToPrettyNumber(Temp, 0) & "°K"
        ' A fixed offset is used here rather than a measured width. The label starts 14 px above
        ' the cross centre and runs upward, which keeps it clear of the 9 px cross arm.
        Dim lenText As Single = 14

        'draw the text at an angle
        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(tmpx - 8, tmpy - lenText, Drawing2D.MatrixOrder.Append)
        Using textBrush As New SolidBrush(Color.Blue)
            g.DrawString(strOut, Ft10, textBrush, 0, 0)
        End Using
        g.ResetTransform()
        Ft10.Dispose()
        LinePen.Dispose()

    End Sub

    Private Function MakeLegend() As Single

        Dim s As String
        Dim legTop1 As Single
        Dim leftx As Single
        Dim legTop2 As Single

        legTop1 = gPlotrect.Bottom + 32
        leftx = gPlotrect.Left

        Dim LineBrush As New SolidBrush(gc_Blue)
        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid

        legTop2 = gPlotrect.Top + gCenterY - 21
        leftx = 5
        s = "Y"
        g.DrawString(s, gdLegFont, ss.Brush_Legend, leftx, legTop2)

        legTop2 = gPlotrect.Bottom + 25
        leftx = gCenterY - 2
        s = "X"
        g.DrawString(s, gdLegFont, ss.Brush_Legend, leftx + 13, legTop2 - 2)
        LineBrush.Dispose()

    End Function

    Public Sub New(ByVal setting As SessionSettings)
        MyBase.New(Nothing, setting)
    End Sub

    ''' <summary>
    ''' This draws a 200 x 200 px diagram at the origin of g. Calling load_CIE_COORDS also resets
    ''' the primaries to gamut 2.
    ''' </summary>
    Private Sub CIE_diagram(ByVal g As Graphics)
        Dim px, py, xy_meet, iz As Long
        Dim CIE_coord As COORDS

        'get cie the colour match value, in the form of a text string
        load_CIE_COORDS()

        Dim region_list() As POINTAPI
        ReDim region_list(3)
        region_list = outline_CIE()

        Dim gpa As System.Drawing.Drawing2D.GraphicsPath
        gpa = New System.Drawing.Drawing2D.GraphicsPath
        Dim PreviousPoint, ThesePoints As Point
        ' The path links consecutive outline points into one open figure. The Region treats it as
        ' closed, so the last point joins back to the first.
        PreviousPoint = New Point(region_list(0).x, region_list(0).y) 'set the first point

        For cnt As Integer = 1 To region_list.Length - 1
            ThesePoints = New Point(region_list(cnt).x, region_list(cnt).y)
            gpa.AddLine(PreviousPoint, ThesePoints)
            PreviousPoint = ThesePoints 'each point is placed
        Next

        Dim MyRegion As New Region(gpa)

        'write the outline of CIE diagram
        Dim Score As IntPtr = CreatePolygonRgn(region_list, region_list.Length, 1) 'Outlining, Score is not used to clip

        ' Each loop takes 201 steps, so about 40,401 pixels are tested against the outline region.
        For iy As Single = 0 To 1 Step 0.005 'half percent interval
            For ix As Single = 0 To 1 Step 0.005 'half percent interval
                'z = 1.0 - (x + y)
                iz = CLng(1 - (ix + iy))

                'only points on spectral locus are calculated, so the sum of the y distance and z distance
                'is always equal to 100% tristimulus value. This principle can be represented as,
                '   y + x + z = tristimulus value      '(1)
                xy_meet = CLng(ix + iy + iz)

                ' to calculate xyz from a chromaticity or wavelength, equation(1) can be rearranged as ...
                '   x = x / (xy_meet)
                '   y = y / (xy_meet)
                '   z = z / (xy_meet)
                CIE_coord.x = ix / xy_meet
                px = CLng(ScaleFactor * ix)
                CIE_coord.y = iy / xy_meet
                ' Rows are flipped because screen y grows downward. This matches the y mapping in
                ' outline_CIE, so IsVisible tests the same pixel space.
                py = CLng(ScaleFactor * (1 - iy))
                CIE_coord.z = iz / xy_meet

                Dim rtangl As Rectangle = New Rectangle(px, py, 1, 1)
                Dim rel_loc As Color = Color.Red
                ' Only pixels inside the spectral outline receive a color.
                If MyRegion.IsVisible(px, py) Then
                    rel_loc = xyz_to_rgb2(CIE_coord)
                    g.DrawRectangle(New Pen(rel_loc, 1), rtangl)
                End If
            Next
        Next
        DeleteObject(Score)

    End Sub

    ''' <summary>
    ''' The value must use the Win32 layout, with red in the low byte, as RGB produces.
    ''' </summary>
    Public Function ColorFromLong(ByVal longColor As Long) As Color
        Return System.Drawing.ColorTranslator.FromWin32(CType(longColor, Integer))
    End Function

    Private Sub pSet(ByVal xx As Integer, ByVal yy As Integer, ByVal g As Graphics, ByVal c As Color)
        Dim rtangl As Rectangle = New Rectangle(xx, yy, 1, 1)
        g.DrawRectangle(New Pen(c, 1), rtangl)
    End Sub

    Private Function outline_CIE() As POINTAPI()

        Dim X, Y, Z As Double
        Dim S As Double
        Dim cnt As Integer
        Dim region_list() As POINTAPI

        'size of polygon region array
        ReDim region_list(60)

        'extract table colour match data and place in region list array

        'loop frequency from 380 to 780nm, region points at every 10nm
        For cnt = 0 To 60
            'get the data for the plot here.
            'the line outlining the visible tristimulus coordinates is
            'plot with visual frequencies
            X = cie_colour_match(cnt, 0)
            Y = cie_colour_match(cnt, 1)
            Z = cie_colour_match(cnt, 2)

            ' S is the row's tristimulus sum. Rows 0 to 60 all have nonzero sums, so the divisions
            ' below are defined.
            S = X + Y + Z

            ' Chromaticity x = X / S, scaled to ScaleFactor pixels. For example, row 0 (0.0014,
            ' 0.0000, 0.0065) gives S = 0.0079, x ≈ 0.177, px 35, and py 200.
            region_list(cnt).x = CLng((ScaleFactor * X) / S)
            region_list(cnt).y = CLng(ScaleFactor * (1 - (Y / S)))
        Next

        Return region_list

    End Function

    Private Function xy2coords(ByVal x As Long, ByVal y As Long) As COORDS

        Dim a As COORDS
        'calculate the 2D (x,y) --> (x,y,z) --> (X,Y,Z) to 3D tristimulus value

        'calculate if tristimulus value is < 1; a third dimension, z can be calculated from x and y
        Dim z As Long
        Dim ScaleutiVal As Long

        'a.z = 1.0 - (a.x + a.y )
        z = (1 - (x + y)) 'convert to real number cooridinates, scale from 0 - 1.0
        ' ScaleutiVal always equals 1, because z is defined as 1 - (x + y).
        ScaleutiVal = x + y + z  'scale the tisti-value to at most 1.0 or less
        a.x = x / ScaleutiVal 'calculate new X value from the scale
        a.y = y / ScaleutiVal 'calculate new Y value from the scale

        'then calculate z value from the scale
        a.z = z / ScaleutiVal

        xy2coords = a
    End Function

    Private Function xyz_to_rgb(ByVal CIE_xyz As COORDS) As Long

        'CIE colour match, all color are found on the spectral locus. 
        'Similarly in CIE-RGB, all colors are on a line.
        'Chromaticity is independent of luminance.

        Dim x, y, z As Double
        Dim rr, gg, bb As Double
        Dim w As Double
        Dim Max As Double

        Const lowest = 0.0000000001
        ' Get input values
        x = CIE_xyz.x
        y = CIE_xyz.y
        z = CIE_xyz.z
        ' Convert to RGB
        w = (XR * YG - XG * YR) * ZB +
            (XB * YR - XR * YB) * ZG +
            (XG * YB - XB * YG) * ZR
        rr = ((x * YG - XG * y) * ZB +
             (XG * YB - XB * YG) * z +
             (XB * y - x * YB) * ZG) / w
        gg = ((XR * y - x * YR) * ZB +
             (XB * YR - XR * YB) * z +
             (x * YB - XB * y) * ZR) / w
        bb = ((XR * YG - XG * YR) * z +
             (x * YR - XR * y) * ZG +
             (XG * y - x * YG) * ZR) / w
        ' Constrain x, y or z to valid range of colors
        Max = lowest
        If rr < 0 Then rr = 0
        If rr > 1 Then rr = 1
        If rr > Max Then Max = rr
        If gg < 0 Then gg = 0
        If gg > 1 Then gg = 1
        If gg > Max Then Max = gg
        If bb < 0 Then bb = 0
        If bb > 1 Then bb = 1
        If bb > Max Then Max = bb
        ' Apply gamma function and scale to range 0 to 255
        rr = 255 * (rr / Max) ^ Gamma
        gg = 255 * (gg / Max) ^ Gamma
        bb = 255 * (bb / Max) ^ Gamma

        ' Generate RGB value
        Return RGB(rr, gg, bb)
    End Function

    Private Function xyz_to_rgb2(ByVal CIE_xyz As COORDS) As Color
        Dim x, y, z As Double
        Dim rr, gg, bb As Double
        Dim w As Double
        Dim Max As Double
        Const lowest = 0.0000000001
        ' Get input values
        x = CIE_xyz.x
        y = CIE_xyz.y
        z = CIE_xyz.z
        ' Convert to RGB
        w = (XR * YG - XG * YR) * ZB +
            (XB * YR - XR * YB) * ZG +
            (XG * YB - XB * YG) * ZR
        rr = ((x * YG - XG * y) * ZB +
             (XG * YB - XB * YG) * z +
             (XB * y - x * YB) * ZG) / w
        gg = ((XR * y - x * YR) * ZB +
             (XB * YR - XR * YB) * z +
             (x * YB - XB * y) * ZR) / w
        bb = ((XR * YG - XG * YR) * z +
             (x * YR - XR * y) * ZG +
             (XG * y - x * YG) * ZR) / w
        ' Constrain x, y or z to valid range of colors
        Max = lowest
        If rr < 0 Then rr = 0
        If rr > 1 Then rr = 1
        If rr > Max Then Max = rr
        If gg < 0 Then gg = 0
        If gg > 1 Then gg = 1
        If gg > Max Then Max = gg
        If bb < 0 Then bb = 0
        If bb > 1 Then bb = 1
        If bb > Max Then Max = bb
        ' Apply gamma function and scale to range 0 to 255
        rr = 255 * (rr / Max) ^ Gamma
        gg = 255 * (gg / Max) ^ Gamma
        bb = 255 * (bb / Max) ^ Gamma

        ' Generate RGB value
        Return Color.FromArgb(rr, gg, bb)
    End Function

    Public Sub load_CIE_COORDS()

        '10 degree colour matching coordinates

        Dim wvlgth_380_to_550, wvlgth_560_to_780, wvlgth_790_to_830 As String
        wvlgth_380_to_550 = _
            "0.0014, 0.0000, 0.0065," & _
                "0.0022, 0.0001, 0.0105," & _
                "0.0042, 0.0001, 0.0201," & _
                "0.0076, 0.0002, 0.0362," & _
                "0.0143, 0.0004, 0.0679," & _
                "0.0232, 0.0006, 0.1102," & _
                "0.0435, 0.0012, 0.2074," & _
                "0.0776, 0.0022, 0.3713," & _
                "0.1344, 0.0040, 0.6456," & _
                "0.2148, 0.0073, 1.0391," & _
                "0.2839, 0.0116, 1.3856," & _
                "0.3285, 0.0168, 1.6230," & _
                "0.3483, 0.0230, 1.7471," & _
                "0.3481, 0.0298, 1.7826," & _
                "0.3362, 0.0380, 1.7721," & _
                "0.3187, 0.0480, 1.7441," & _
                "0.2908, 0.0600, 1.6692," & _
                "0.2511, 0.0739, 1.5281," & _
                "0.1954, 0.0910, 1.2876," & _
                "0.1421, 0.1126, 1.0419," & _
                "0.0956, 0.1390, 0.8130," & _
                "0.0580, 0.1693, 0.6162," & _
                "0.0320, 0.2080, 0.4652," & _
                "0.0147, 0.2586, 0.3533," & _
                "0.0049, 0.3230, 0.2720,"

        wvlgth_560_to_780 = _
          "0.0024, 0.4073, 0.2123," & _
          "0.0093, 0.5030, 0.1582," & _
          "0.0291, 0.6082, 0.1117," & _
          "0.0633, 0.7100, 0.0782," & _
          "0.1096, 0.7932, 0.0573," & _
          "0.1655, 0.8620, 0.0422," & _
          "0.2257, 0.9149, 0.0298," & _
          "0.2904, 0.9540, 0.0203," & _
          "0.3597, 0.9803, 0.0134," & _
          "0.4334, 0.9950, 0.0087," & _
          "0.5121, 1.0000, 0.0057," & _
          "0.5945, 0.9950, 0.0039," & _
          "0.6784, 0.9786, 0.0027," & _
          "0.7621, 0.9520, 0.0021," & _
          "0.8425, 0.9154, 0.0018," & _
          "0.9163, 0.8700, 0.0017," & _
          "0.9786, 0.8163, 0.0014," & _
          "1.0263, 0.7570, 0.0011," & _
          "1.0567, 0.6949, 0.0010," & _
          "1.0622, 0.6310, 0.0008," & _
          "1.0456, 0.5668, 0.0006," & _
          "1.0026, 0.5030, 0.0003," & _
          "0.9384, 0.4412, 0.0002," & _
          "0.8544, 0.3810, 0.0002," & _
          "0.7514, 0.3210, 0.0001,"

        wvlgth_790_to_830 = _
          "0.6424, 0.2650, 0.0000," & _
          "0.5419, 0.2170, 0.0000," & _
          "0.4479, 0.1750, 0.0000," & _
          "0.3608, 0.1382, 0.0000," & _
          "0.2835, 0.1070, 0.0000," & _
          "0.2187, 0.0816, 0.0000," & _
          "0.1649, 0.0610, 0.0000," & _
          "0.1212, 0.0446, 0.0000," & _
          "0.0874, 0.0320, 0.0000," & _
          "0.0636, 0.0232, 0.0000," & _
          "0.0468, 0.0170, 0.0000," & _
          "0.0329, 0.0119, 0.0000," & _
          "0.0227, 0.0082, 0.0000," & _
          "0.0158, 0.0057, 0.0000," & _
          "0.0114, 0.0041, 0.0000," & _
          "0.0081, 0.0029, 0.0000," & _
          "0.0058, 0.0021, 0.0000," & _
          "0.0041, 0.0015, 0.0000," & _
          "0.0029, 0.0010, 0.0000," & _
          "0.0020, 0.0007, 0.0000," & _
          "0.0014, 0.0005, 0.0000," & _
          "0.0010, 0.0004, 0.0000," & _
          "0.0007, 0.0002, 0.0000," & _
          "0.0005, 0.0002, 0.0000," & _
          "0.0003, 0.0001, 0.0000,"

        Dim wvlgth_832_to_842 As String
        wvlgth_832_to_842 = _
          "0.0002, 0.0001, 0.0000," & _
          "0.0002, 0.0001, 0.0000," & _
          "0.0001, 0.0000, 0.0000," & _
          "0.0001, 0.0000, 0.0000," & _
          "0.0001, 0.0000, 0.0000," & _
          "0.0000, 0.0000, 0.0000,"

        ' Every block ends with a comma, so joining them never fuses the last value of one block
        ' with the first value of the next. getArray needs a comma after each value.
        Dim tabledata As String = _
        wvlgth_380_to_550 & _
        wvlgth_560_to_780 & _
        wvlgth_790_to_830 & _
        wvlgth_832_to_842

        'take the data and put it into the array
        cie_colour_match = getArray(tabledata, 80, 2)

        'set the default system
        load_gamut(2)

    End Sub

    ''' <summary>
    ''' system must be 0 to 5. Any other value leaves gamut as Nothing, and the reads below then
    ''' fail.
    ''' </summary>
    Private Sub load_gamut(ByVal system As Byte)
        Dim gamut As Array = Nothing

        'Note: All values between 0 and 1.
        'Each set: red x, red y, green x, green y, blue x, blue y, white x, white y
        Select Case system
            Case 0
                gamut = New Double() {0.625, 0.34, 0.275, 0.605, 0.15, 0.065, 0.3127, 0.3291}
            Case 1 'NTSC
                gamut = New Double() {0.67, 0.33, 0.21, 0.71, 0.14, 0.08, 0.3101, 0.3162}
            Case 2 'CIE
                gamut = New Double() {0.64, 0.33, 0.29, 0.6, 0.15, 0.06, 0.3127, 0.3291}
            Case 3 'SMPTE
                gamut = New Double() {0.63, 0.34, 0.31, 0.595, 0.155, 0.07, 0.3127, 0.3291}
            Case 4 'proposed HDTV (1990)
                gamut = New Double() {0.61, 0.35, 0.29, 0.59, 0.15, 0.063, 0.3101, 0.3162}
            Case 5 'broadband Internet communications
                gamut = New Double() {0.62, 0.33, 0.21, 0.685, 0.15, 0.063, 0.3101, 0.3162}
        End Select

        XR = gamut(0)
        YR = gamut(1)
        ' z is derived from x + y + z = 1. For example, case 2 red (0.64, 0.33) gives ZR 0.03.
        ZR = 1.0 - (XR + YR)
        XG = gamut(2)
        YG = gamut(3)
        ZG = 1.0 - (XG + YG)
        XB = gamut(4)
        YB = gamut(5)
        ZB = 1.0 - (XB + YB)

    End Sub

    Function getArray(ByVal s As String, ByVal bound1 As Long, ByVal bound2 As Long) As Single(,)

        Dim tmp As Integer
        Dim ptr1 As Integer
        Dim text As String
        Dim number As Single
        Dim icolumn, irow As Long
        Dim cie_colour_match(,) As Single

        ' The bounds are inclusive upper indices. (80, 2) gives 81 rows of 3 values (X, Y, Z),
        ' which matches the 81 table rows.
        ReDim cie_colour_match(bound1, bound2)

        ptr1 = 1         'set the start of the text string
        icolumn = 0
        irow = 0

        Do
            tmp = s.IndexOf(",", ptr1, s.Length - ptr1 - 1)

            ' Parsing stops when no further comma is found or once the row index passes bound1.
            ' Surplus values are ignored.
            If ((tmp = 0) Or (tmp = -1) Or (irow > bound1)) Then   'if there is no comma in the line of text
                Exit Do
            End If

            text = s.Substring(ptr1, tmp - ptr1)

            number = Single.Parse(text, System.Globalization.CultureInfo.InvariantCulture)
            cie_colour_match(irow, icolumn) = number

            Try
            Catch e As Exception
                'ignore any text not available in the array. Advance search ptr over it.
            End Try
            ptr1 = tmp + 1  'set search point forward by 1
            icolumn = icolumn + 1 'keep track of which column we are at

            'if this is the last column, increment the row counter and set the column counter to 0
            If (icolumn = bound2 + 1) Then
                irow = irow + 1         'set the next row
                icolumn = 0             'set the column back to 0
            End If
        Loop

        Return cie_colour_match

    End Function

End Class
