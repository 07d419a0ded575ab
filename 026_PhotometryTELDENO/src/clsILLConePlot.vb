' Renders a side view of a floodlight's light cone, with the beam or field spread drawn as a
' triangle whose apex is at the top of the plot and which widens down six equal distance rows.
' Each row is labelled with its distance, the inverse-square illuminance on the beam centre and
' the cone width. DrawPlot runs everything in order: it picks the distance scale, fills the shared
' per-row arrays and draws the frame, then calls MakePlot, MakeData and MakeLegend, which read
' those arrays and the plot rectangle. The Graphics field is set and disposed inside DrawPlot, so
' the drawing helpers only work during that call.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Math
Imports System.Drawing.Text
Imports System.Drawing.Imaging
Imports System.IO

Friend Class clsILLConePlot
    Inherits clsPlot

    Private gShowHorizontal As Boolean
    Private gShowVertical As Boolean
    ''' <summary>
    ''' Row distances in internal units (display value divided by DistMult). DrawPlot resizes the
    ''' array to scale.Increments + 1 elements and fills only the first Increments.
    ''' </summary>
    Private pMH(5) As Single
    ''' <summary>
    ''' The same row distances in display units, used for the axis labels.
    ''' </summary>
    Private pMHDisplay(5) As Single
    ''' <summary>
    ''' Centre-beam illuminance per row: CenterCd over the squared row distance.
    ''' </summary>
    Private pFCCenter(5) As Single
    ''' <summary>
    ''' Full cone width per row in internal units; the last filled entry sets the triangle's base in
    ''' MakePlot.
    ''' </summary>
    Private pWidthHor(5) As Single
    Private pWidthVert(5) As Single

    ''' <summary>
    ''' Candela at the beam's centre point, the numerator of every row's illuminance.
    ''' </summary>
    Private CenterCd As Single = 0
    Private gCenterY As Single
    Private gCenterX As Single

    Private gScaleMax As Single

    ''' <summary>
    ''' Plot area inside the image, set by DrawPlot; every drawing helper positions against it.
    ''' </summary>
    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Surface for the bitmap being built. It is disposed at the end of DrawPlot, so helpers that
    ''' use it must run inside that call.
    ''' </summary>
    Private g As Graphics
    ''' <summary>
    ''' DrawPlot declares its own local PlotPen for the grid, so this field is not the pen it draws
    ''' with.
    ''' </summary>
    Private PlotPen As New Pen(Color.Red, 1)
    Private gTextFormat As New StringFormat
    Private gdAngle As Enums.FloodAngleTypes

    Private _AngleV As Single
    Private _AngleH As Single
    Private scale As ChartScales.ScaleType

    ''' <summary>
    ''' Alpha out of 255 for the cone fills, so a narrower cone drawn over a wider one lets the
    ''' wider one show through.
    ''' </summary>
    Private plotAlpha As Integer = 145

    ''' <summary>
    ''' When TargetFC is positive, the MountHeight passed in is replaced by the distance at which
    ''' the centre beam falls to TargetFC.
    ''' </summary>
    Public Function DrawPlot(ByVal MyTitle As String, ByVal MountHeight As Single, ByVal AngleType As Enums.FloodAngleTypes, ByVal TargetFC As Single) As Image

        Dim scales As New ChartScales(DC)
        CenterCd = DC.B.Candelas(DC.B.VerticalCenterIndex, DC.B.HorizontalCenterIndex)
        If Not TargetFC > 0 Then
            scale = scales.GetEvenScale(MountHeight)
        Else
            ' Inverse-square law solved for distance, d = sqrt(Cd / E): 9000 cd with a 10 fc
            ' target gives 30, rounded to one decimal, and the scale is built to keep that value.
            MountHeight = CSng(Round(Math.Sqrt(CenterCd / TargetFC), 1))
            scale = scales.GetEvenScale_KeepValue(MountHeight)
        End If

        gdAngle = AngleType
        If gdAngle = Enums.FloodAngleTypes.Field Then
            _AngleV = DC.B.FieldSpreadVert
            _AngleH = DC.B.FieldSpreadHor
        Else
            _AngleV = DC.B.BeamSpreadVert
            _AngleH = DC.B.BeamSpreadHor
        End If
        ' Fixed at six rows whatever the scale returned. The arrays get indices 0 to 6, and the
        ' rows use 0 to 5.
        scale.Increments = 6
        ReDim pMH(scale.Increments)
        ReDim pMHDisplay(scale.Increments)
        ReDim pFCCenter(scale.Increments)
        ReDim pWidthHor(scale.Increments)
        ReDim pWidthVert(scale.Increments)
        'criteria for generating an error
        If Not DC.HasFloodData Then
            Err.Raise(vbObjectError, "IsoCA.Init", "File not converted to B format.")
        ElseIf DC.B.MaxCdValue = 0 Then
            Err.Raise(vbObjectError, "IsoCA.B.MAXCD", "Plot scale max cannot equal zero")
        End If

        ' An empty title gets the default caption, while NONE in any letter case suppresses the
        ' title.
        If MyTitle = "" Then
            MyTitle = "Illuminance at a Distance"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        Dim FCTextWidth As Single

        Dim bf As New StringFormat()
        Dim rHeight As Single = 45
        Dim rTitle As New RectangleF(0, 1, (mWidth - 1), 17)
        Dim imageHeight As Integer = CInt(mWidth * 0.6)
        Dim rBody As New Rectangle(0, 0, mWidth - 1, imageHeight - 1)
        Dim b As New Bitmap(mWidth, imageHeight)
        g = Graphics.FromImage(b)
        SetDrawQuality(g)

        Dim rtext As New StringFormat() 'set up text format
        rtext.Alignment = StringAlignment.Far
        ' work with a right aligned format.
        Dim lT As Integer

        ' lT is still 0 here, so the sample string is measured unwrapped to size the left label
        ' column.
        Dim sigSize As SizeF = g.MeasureString(CStr(scale.Max) & DistTag & ".XXXXX", gdTextFont, lT, rtext)
        FCTextWidth = sigSize.Width - 8

        Dim spaceBot As Single = 4
        lT = CInt(rBody.Width - (FCTextWidth + spaceBot))

        ' The plot starts right of the label column and 11 px below the title, leaving 45 px
        ' beneath it for the legend. For a 500 px width the image is 300 px tall, giving top 29
        ' and height 299 - 63 = 236.
        gPlotrect = New Rectangle(CInt(FCTextWidth), CInt(rTitle.Bottom + 11), lT, CInt(rBody.Height - (rHeight + rTitle.Bottom)))
        gCenterX = CSng(((gPlotrect.Width / 2) + gPlotrect.Left))
        gCenterY = CSng(((gPlotrect.Height / 2) + gPlotrect.Top))

        ' Gradients are painted only for opaque output; otherwise the bitmap stays clear behind
        ' the borders.
        If mTransParent = False Then
            Dim lg As New LinearGradientBrush(rBody, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
            Dim PlotBrush As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(lg, rBody)
            g.FillRectangle(PlotBrush, gPlotrect)
            lg.Dispose()
            PlotBrush.Dispose()
        End If
        Using borderPen As New Pen(ss.Color_Border)
            g.DrawRectangle(borderPen, rBody)
        End Using

        Using gridPen As New Pen(ss.gc_GridLine)
            g.DrawRectangle(gridPen, gPlotrect)
        End Using

        bf.Alignment = StringAlignment.Center
        Using titleBrush As New SolidBrush(ss.Color_TextTitle)
            g.DrawString(MyTitle, gdTitleFont, titleBrush, rTitle, bf)
        End Using

        Dim PlotPen As New Pen(ss.gc_GridLine, 1)
        Dim R As Integer = 1

        ' Distances get two decimals in meters, and in other units only when the scale tops out at
        ' 5 or less.
        If DistType = Enums.DistanceTypes.Meters Then
            R = 2
        Else
            If scale.Max <= 5 Then
                R = 2
            End If
        End If
        ' Entry i is the distance at the bottom of row i+1. With Max 30 and six rows the display
        ' values are 5, 10 up to 30, and pMH holds the same values divided by DistMult.
        For i As Integer = 0 To scale.Increments - 1
            pMHDisplay(i) = CSng(Round((scale.Max / scale.Increments) * (i + 1), R))
            pMH(i) = CSng(Round(scale.Max / DistMult / scale.Increments * (i + 1), R))
        Next
        'use center as origin
        Dim lineX As Single = CSng(gPlotrect.Left + (gPlotrect.Width / 2))
        g.DrawLine(PlotPen, lineX, gPlotrect.Top, lineX, gPlotrect.Bottom)

        ' A separate horizontal cone is shown only when it differs from the vertical at two
        ' decimals and lies strictly between 0 and 178 degrees.
        gShowHorizontal = (ToPrettyNumber(_AngleH, 2) <> ToPrettyNumber(_AngleV, 2)) And _
            _AngleH > 0 And _AngleH < 178

        gShowVertical = ((_AngleV > 0) And (_AngleV < 178))

        'fc angle
        Try
            For i As Integer = 0 To scale.Increments - 1
                ' Illuminance falls with the square of distance, so 9000 cd at 30 gives 10.
                pFCCenter(i) = CSng(CenterCd / Math.Pow(pMH(i), 2))
                ' Width is 2 * d * tan(angle / 2). Tan takes radians, so the degree half-angle is
                ' divided by Radian; at d = 10 and 60 degrees the width is about 11.55.
                pWidthHor(i) = CSng(2 * _
                        (pMH(i) * (System.Math.Tan((_AngleH / 2) / Radian))))
                pWidthVert(i) = CSng(2 * _
                        (pMH(i) * (System.Math.Tan((_AngleV / 2) / Radian))))
            Next
        Catch
        End Try

        ' The cones are filled first so the labels and the row lines drawn afterwards sit on top
        ' of them.
        MakePlot()
        MakeData(R)
        MakeLegend()

        Dim rowSpace As Single = CSng(gPlotrect.Height / scale.Increments)
        Dim rowBottom As Single
        For i As Integer = 1 To scale.Increments - 1
            rowBottom = gPlotrect.Top + (rowSpace * i)
            g.DrawLine(PlotPen, gPlotrect.Left, rowBottom, gPlotrect.Right, rowBottom)
        Next
        ' i = 0 is the top edge and gets no label. Each later line shows the distance of the row
        ' ending there.
        For i As Integer = 0 To scale.Increments
            rowBottom = gPlotrect.Top + (rowSpace * i)
            If i > 0 Then 'lbls
                g.DrawString(ToPrettyNumber(pMHDisplay(i - 1), R) & DistTag, _
                gdTextFont, ss.Brush_Text, _
                New RectangleF(0, rowBottom - 6, (FCTextWidth - 1), 10), rtext)
            End If
        Next

        If DC.B.UplightWasReversed Then
            WriteERRORMsg("Plotting Uplight" & vbNewLine & "Test angles rotated 180 degrees.", _
            gPlotrect.Top + 8)
        End If
        ' Once g is disposed here, none of the helpers can draw until DrawPlot sets up a new
        ' surface.
        PlotPen.Dispose()
        g.Dispose()
        Return b

    End Function

    ''' <summary>
    ''' Writes the column headers above the plot and, for each row, the centre illuminance on the
    ''' left and the cone widths near the centre line.
    ''' </summary>
    Private Sub MakeData(roundTo As Integer)

        Dim i As Integer
        Dim recTop As Single = gPlotrect.Top - 14
        Dim recLeft As Single = gPlotrect.Left
        Dim g1AngText As String
        Dim rText As StringFormat
        Dim labelRect As RectangleF
        Dim recWidth As Integer = 100

        Dim fntFC3 As New Font("Tahoma", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        ' i is still 0, so this measures the row nearest the source, whose illuminance is the
        ' largest. The left column widens past 100 px only if that label needs it.
        Dim sizeFC As Integer = CInt(g.MeasureString(ToPrettyNumber(pFCCenter(i) * DC.Report.IllumMult, 2) & " " & DC.Report.IllumTag, fntFC3).Width)
        If sizeFC > recWidth Then recWidth = sizeFC

        rText = New StringFormat
        rText.Alignment = StringAlignment.Far

        labelRect = New RectangleF(gPlotrect.Left, recTop, recWidth, 13)
        g.DrawString("Center Beam " & DC.Report.IllumTag, gdLegFont, New SolidBrush(ss.Color_TextData), labelRect, rText)

        labelRect = New RectangleF(gCenterX, recTop, ((gPlotrect.Width / 2) - 35), 13)

        If gdAngle = Enums.FloodAngleTypes.Field Then
            g1AngText = "Field Width"
        Else
            g1AngText = "Beam Width"
        End If

        g.DrawString(g1AngText, gdLegFont, New SolidBrush(ss.Color_TextData), labelRect, rText)

        Dim leftStep As Single
        leftStep = CSng(gPlotrect.Height / scale.Increments)
        rText.Alignment = StringAlignment.Far

        For i = 0 To scale.Increments - 1
            ' Each label box is 13 px tall and ends on its row's bottom grid line, so the text
            ' rests just above the line.
            labelRect = New RectangleF(gPlotrect.Left, (gPlotrect.Top + (leftStep * (i + 1))) - 13, recWidth, 13)
            Dim fcValue As Single = pFCCenter(i) * DC.Report.IllumMult
            Dim decimalPlaces As Single = 0
            ' Precision drops as values grow: 7.456 shows 7.46, 45.67 shows 45.7, and 250.3 shows
            ' 250.
            If fcValue < 10 Then
                decimalPlaces = 2
            ElseIf fcValue < 100 Then
                decimalPlaces = 1
            End If
            fcValue = ToPrettyNumber(fcValue, decimalPlaces)
            g.DrawString(fcValue & " " & DC.Report.IllumTag, fntFC3, _
                   New SolidBrush(Color.DarkBlue), labelRect, rText)

            ' Width labels are right-aligned and converted to display units by DistMult. The
            ' horizontal label's right edge lies 55 px right of the vertical one's, so the two sit
            ' side by side.
            If pWidthVert(i) > 0 And gShowVertical Then
                labelRect = New RectangleF(gCenterX - 57, (gPlotrect.Top + (leftStep * (i + 1))) - 13, (gPlotrect.Width / 2), 13)
                g.DrawString(ToPrettyNumber(pWidthVert(i) * DistMult, roundTo) + " " + DistTag, fntFC3, New SolidBrush(gc_Blue), labelRect, rText)

            End If
            If pWidthHor(i) > 0 And gShowHorizontal Then
                labelRect = New RectangleF(gCenterX - 2, (gPlotrect.Top + (leftStep * (i + 1))) - 13, (gPlotrect.Width / 2), 13)
                g.DrawString(ToPrettyNumber(pWidthHor(i) * DistMult, roundTo) + " " + DistTag, fntFC3, New SolidBrush(gc_Red), labelRect, rText)

            End If
        Next
        fntFC3.Dispose()
    End Sub

    Private Sub MakePlot()
        ' Draw actual cone's width bars here

        Dim angleSpacing As Single

        ' Pixels per internal distance unit. The last row sits at the plot bottom, so the cone
        ' edge crosses each row line at that row's width: 240 px over 30 units gives 8 px per
        ' unit, and a width of 20 spans 80 px on each side.
        Dim PlotScale As Single = CSng(((gPlotrect.Height / (scale.Max / DistMult))))
        Dim lastRow As Integer = scale.Increments - 1

        ' The triangle width comes from the last distance, at the bottom of the plot.
        angleSpacing = pWidthHor(lastRow) / 2
        angleSpacing *= PlotScale
        ' The wider cone is filled first so the narrower one stays visible on top. Each triangle
        ' helper still checks its own show flag.
        If (pWidthVert(lastRow) > pWidthHor(lastRow)) Then 'bam angle wide, largest first
            angleSpacing = pWidthVert(lastRow) / 2
            angleSpacing *= PlotScale
            MakeVertTriangle(angleSpacing)
            If gShowHorizontal Then
                angleSpacing = pWidthHor(lastRow) / 2
                angleSpacing *= PlotScale
                MakeHorTriangle(angleSpacing)
            End If
        Else 'av angle wide, largest first
            If gShowHorizontal Then
                angleSpacing = pWidthHor(lastRow) / 2
                angleSpacing *= PlotScale
                MakeHorTriangle(angleSpacing)
            End If
            angleSpacing = pWidthVert(lastRow) / 2
            angleSpacing *= PlotScale
            MakeVertTriangle(angleSpacing)
        End If
    End Sub

    Private Sub WriteERRORMsg(ByVal s As String, Optional ByVal TextTop As Single = 0)
        ' A TextTop of 0 means no position was given, and the message is placed 20 px above the
        ' plot's middle.
        If TextTop = 0 Then
            TextTop = gCenterY - 20
        End If
        Dim re As New RectangleF(CSng(gPlotrect.Left / 2), TextTop, gPlotrect.Right, 30)
        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), re, gTextFormat)
    End Sub

    ''' <summary>
    ''' Draws up to two legend rows below the plot: a blue swatch for the vertical spread and, 13 px
    ''' lower, a red one for the horizontal spread.
    ''' </summary>
    Public Sub MakeLegend()
        Dim xpos, ypos As Single
        ' This local string hides the settings member ss, which is why the legend brush is reached
        ' through Me.ss.
        Dim ss As String

        Dim g2Top As Single = gPlotrect.Bottom + 8
        Dim g2Left As Single = gPlotrect.Left

        ' With a single cone the label names it Field or Beam Spread; with two cones it is tagged
        ' Vert. to pair with the Horiz. row.
        If Not gShowHorizontal Then 'label shows only degr. field
            If gdAngle = Enums.FloodAngleTypes.Field Then
                ss = "Field"
            Else
                ss = "Beam"
            End If
            ss += " Spread: " + ToPrettyNumber(_AngleV, 1) + "°"
        Else 'label shows horz and vert
            ss = "Vert.  Spread: " + ToPrettyNumber(_AngleV, 1) + "°"
        End If

        If gShowVertical Then
            ypos = g2Top
            xpos = g2Left
            g.FillRectangle(New SolidBrush(gc_Blue), xpos, ypos, 9, 9)
            g.DrawString(ss, gdLegFont, Me.ss.Brush_Legend, xpos + 10, ypos - 2)
        End If

        If gShowHorizontal Then
            ss = "Horiz. Spread: " + ToPrettyNumber(_AngleH, 1) + "°"
            ypos = g2Top + 13
            xpos = g2Left
            g.FillRectangle(New SolidBrush(gc_Red), xpos, ypos, 9, 9)
            g.DrawString(ss, gdLegFont, Me.ss.Brush_Legend, xpos + 10, ypos - 2)
        End If

    End Sub

    ''' <summary>
    ''' Fills the cone as two mirrored right triangles that share the centre line from the apex at
    ''' the plot top to the bottom edge, each reaching MyWidth pixels to its side.
    ''' </summary>
    Public Sub MakeHorTriangle(ByVal MyWidth As Single)
        If gShowHorizontal Then
            Dim iTop As Single = gPlotrect.Top
            Dim iLeft As Single = gCenterX
            Dim iBottomRight As Single = (gPlotrect.Width / 2)

            Dim P1 As PointF
            Dim P2 As PointF
            Dim P3 As PointF
            Dim aColor As Color
            Dim lg As Drawing2D.LinearGradientBrush

            ' Zero, negative or NaN widths collapse to 0, which gives a zero-area triangle.
            If Not MyWidth > 0 Then
                MyWidth = 0
            End If

            ' an actual triangle,
            P1 = New PointF(iLeft, iTop)
            P2 = New PointF(gCenterX - MyWidth, gPlotrect.Bottom)
            P3 = New PointF(iLeft, gPlotrect.Bottom)

            Dim p() As PointF = {P1, P2, P3}
            aColor = System.Drawing.Color.FromArgb(plotAlpha, 235, 143, 157)
            ' The gradient spans the whole plot rectangle vertically, so the colour at a given
            ' height is the same for both halves and for any width.
            lg = New Drawing2D.LinearGradientBrush(gPlotrect, aColor, Color.FromArgb(plotAlpha, 248, 211, 217), LinearGradientMode.Vertical)
            Dim fillmode As Drawing2D.FillMode
            fillmode = Drawing2D.FillMode.Winding
            g.FillPolygon(lg, p, fillmode)

            P1 = New PointF(iLeft, iTop)
            P2 = New PointF(gCenterX + MyWidth, gPlotrect.Bottom)
            P3 = New PointF(iLeft, gPlotrect.Bottom)
            Dim aP2() As PointF = {P1, P2, P3}
            g.FillPolygon(lg, aP2, fillmode)
        End If
    End Sub

    ''' <summary>
    ''' Same construction as MakeHorTriangle, but in blue and gated by gShowVertical.
    ''' </summary>
    Public Sub MakeVertTriangle(ByVal MyWidth As Single)
        If gShowVertical Then
            Dim iTop As Single = gPlotrect.Top
            Dim iLeft As Single = gCenterX
            Dim iBottomRight As Single = (gPlotrect.Width / 2)
            Dim P1 As PointF
            Dim P2 As PointF
            Dim P3 As PointF
            Dim aColor As Color
            Dim lg As Drawing2D.LinearGradientBrush

            If Not MyWidth > 0 Then
                MyWidth = 0
            End If

            ' an actual triangle,
            P1 = New PointF(iLeft, iTop)
            P2 = New PointF(gCenterX - MyWidth, gPlotrect.Bottom)
            P3 = New PointF(iLeft, gPlotrect.Bottom)

            Dim p() As PointF = {P1, P2, P3}
            aColor = System.Drawing.Color.FromArgb(plotAlpha, 14, 139, 252)
            lg = New Drawing2D.LinearGradientBrush(gPlotrect, aColor, Color.FromArgb(plotAlpha, 201, 232, 252), LinearGradientMode.Vertical)

            Dim fillmode As Drawing2D.FillMode
            fillmode = Drawing2D.FillMode.Winding
            g.FillPolygon(lg, p, fillmode)

            P1 = New PointF(iLeft, iTop)
            P2 = New PointF(gCenterX + MyWidth, gPlotrect.Bottom)
            P3 = New PointF(iLeft, gPlotrect.Bottom)
            Dim aP2() As PointF = {P1, P2, P3}
            g.FillPolygon(lg, aP2, fillmode)
        End If
    End Sub
    ''' <summary>
    ''' Passes the data and session settings to the base constructor.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

End Class
