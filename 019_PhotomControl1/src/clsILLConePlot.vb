Imports System
Imports System.Drawing
Imports System.Drawing.Drawing2D

''' <summary>
''' Plots centre-beam illuminance and spread widths at six evenly spaced distances, with cones for
''' both spreads.
''' </summary>
Friend Class clsILLConePlot
    Inherits clsPlot

    Private gShowHorizontal As Boolean
    Private gShowVertical As Boolean
    Private pMH(5) As Single, pMHDisplay(5) As Single, pFCCenter(5) As Single 'Dimmed for each test distance 
    Private pWidthHor(5) As Single, pWidthVert(5) As Single
    Private CenterCd As Single = 0

    Private gCenterY As Single 'Variables for Image details:
    Private gCenterX As Single
    Private gScaleMax As Single
    Private gPlotrect As Rectangle
    Private g As Graphics
    Private PlotPen As New Pen(Color.Red, 1) 'for now
    Private gTextFormat As New StringFormat()
    Private gdAngle As Enums.FloodAngleTypes
    Private _AngleV As Single
    Private _AngleH As Single
    Private scale As ChartScales.ScaleType
    Private plotAlpha As Integer = 145

    ''' <summary>
    ''' Returns a new bitmap of mWidth by 0.6·mWidth. A positive TargetFC replaces MountHeight.
    ''' </summary>
    Public Function DrawPlot(ByVal MyTitle As String, ByVal MountHeight As Single, ByVal AngleType As Enums.FloodAngleTypes, _
                             ByVal TargetFC As Single) As Image
        Dim scaler As New ChartScales(DC)

        'First we'll get an idea of the size of our plot
        'We need to find how wide the plot is in comparison to the height.
        'in this case, the axis is the CD value at the center point of the test.
        CenterCd = DC.B.Candelas(DC.B.VerticalCenterIndex, DC.B.HorizontalCenterIndex)

        '--------------
        ' Code added to force the Mount Height to equal the user-selected Target FC level
        ' So that the Test Distancess will start at the minimum hieights to obtain that FC.

        If TargetFC > 0 Then
            'we need to calculate MH from CD and FC
            MountHeight = CSng(Math.Round(Math.Sqrt(CenterCd / TargetFC), 1))
            ' Inverse-square law solved for distance, d = sqrt(cd / fc), rounded to 0.1. With
            ' 10000 cd and a target of 25 fc this is sqrt(400) = 20, and the scale is built so
            ' that this value is kept.
            scale = scaler.GetEvenScale_KeepValue(MountHeight)
        Else
            scale = scaler.GetEvenScale(MountHeight)
        End If
        gdAngle = AngleType

        If gdAngle = Enums.FloodAngleTypes.Field Then
            _AngleV = DC.B.FieldSpreadVert
            _AngleH = DC.B.FieldSpreadHor
        Else
            _AngleV = DC.B.BeamSpreadVert
            _AngleH = DC.B.BeamSpreadHor
        End If

        ' Six increments are always used, whatever the scale chooser returned. MakePlot reads
        ' index 4, so this must stay at least 5.
        scale.Increments = 6

        'One array member for each test height
        ReDim pMH(scale.Increments), pMHDisplay(scale.Increments), pFCCenter(scale.Increments)
        ReDim pWidthHor(scale.Increments), pWidthVert(scale.Increments)
        ' Err.Raise throws, so no bitmap is created for data without flood format or with zero max
        ' candela.
        If Not DC.HasFloodData Then
            Err.Raise(vbObjectError, "IsoCA.Init", "File not converted to B format.")
        ElseIf DC.B.MaxCdValue = 0 Then
            Err.Raise(vbObjectError, "IsoCA.B.MAXCD", "Plot scale max cannot equal zero")
        End If
        
        ' An empty title gets the default. "NONE" in any case gives no title.
        If MyTitle = "" Then
            MyTitle = "Illuminance at a Distance"
        ElseIf UCase(MyTitle) = "NONE" Then
            MyTitle = ""
        End If

        Dim strFormat As New StringFormat
        Dim angle As Single = 45.0F
        
        Dim TitleRect As New RectangleF(0, 1, mWidth - 1, 17)
        Dim plotHeight As Integer = CInt(mWidth * 0.6)
        Dim bounds As New Rectangle(0, 0, mWidth - 1, plotHeight - 1) '-1 offset for 1 button frame

        Dim b As New Bitmap(mWidth, plotHeight)
        g = Graphics.FromImage(b)
        SetDrawQuality(g)

        ' Find the width of the y-axis labels.
        Dim format As New StringFormat()
        Dim leftMargin As Single
        Dim margin As Single
        Dim plotWidth As Integer
        Dim sizeax As New SizeF

        format.Alignment = StringAlignment.Far
        ' ".XXXXX" pads the measured label for decimals and unit text. The 8 px trim pulls the
        ' plot closer to the labels.
        leftMargin = g.MeasureString(scale.Max & DistTag & ".XXXXX", gdTextFont, plotWidth, format).Width - 8.0F
        margin = 4

        'Compute the rectangle that bounds the plot area.
        'Width of the plot - the width of the labels - space between the labels and the plot
        plotWidth = CInt(bounds.Width - (leftMargin + margin))

        ' The bottom leaves 45 px plus the title height free for the legend. With mWidth 500 the
        ' plot spans y 29 to 265.
        gPlotrect = New Rectangle( _
                leftMargin, _
                CInt(TitleRect.Bottom + 11), _
                plotWidth, _
                CInt(bounds.Height - (angle + TitleRect.Bottom)))
        gCenterX = CSng(gPlotrect.Width / 2 + gPlotrect.Left)
        gCenterY = CSng(gPlotrect.Height / 2 + gPlotrect.Top)

        'Fill the plot rectangle with a gradient.
        If Not mTransParent Then
            Dim plotBrush As New LinearGradientBrush( _
                bounds, _
                ss.gc_TopGrad, _
                ss.gc_BottomGrad, _
                LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(plotBrush, bounds)
            'also fill the gridded window
            plotBrush = New LinearGradientBrush( _
                gPlotrect, _
                ss.gc_TopGradWin, _
                ss.gc_BottomGradWin, _
                LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(plotBrush, gPlotrect)
        End If
        'Outline the plot rectangle.
        g.DrawRectangle(New Pen(ss.Color_Border), bounds)
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)

        ' Center the title.
        strFormat.Alignment = StringAlignment.Center

        ' Draw the title.
        g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), TitleRect, strFormat)

        'Draw the grid lines for the Vertical position lines.
        Dim i As Integer
        Dim y As Single
        Dim dy As Single
        Dim gridPen As New Pen(ss.gc_GridLine, 1)
        ' Draw the vertical grid lines.

        Dim roundTo As Integer = 1
        If DistType = Enums.DistanceTypes.Meters Then
            roundTo = 2
        Else
            ' Metres, or a scale max of 5 or less, get 2 decimals; otherwise 1.
            If scale.Max <= 5 Then roundTo = 2
        End If

        For i = 0 To scale.Increments - 1
            pMHDisplay(i) = Math.Round(scale.Max / scale.Increments * (i + 1), roundTo)
            ' pMHDisplay holds display units for labels. pMH is divided by DistMult back to base
            ' units for the photometric math. With scale.Max 60 the display values are 10, 20, ...
            ' 60.
            pMH(i) = Math.Round(scale.Max / DistMult / scale.Increments * (i + 1), roundTo)
        Next i
        ' y holds an x coordinate here, the centre line shared by both cones.
        y = CSng(gPlotrect.Left + gPlotrect.Width / 2)
        g.DrawLine(gridPen, y, gPlotrect.Top, y, gPlotrect.Bottom)

        ' The horizontal cone appears only when it differs from the vertical at 2 decimals. Angles
        ' at or beyond 178° are dropped because tan(angle/2) grows without bound near 180°.
        gShowHorizontal = ToPrettyNumber(_AngleH, 2) <> ToPrettyNumber(_AngleV, 2) And _AngleH > 0 And _AngleH < 178

        gShowVertical = (_AngleV > 0 And _AngleV < 178)

        'Plot the Foot-candle density which will be constant for that beam.
        Try
            For i = 0 To scale.Increments - 1
                ' Inverse-square law, E = I / d². 10000 cd at 20 gives 25. A zero distance yields
                ' Infinity rather than an exception.
                pFCCenter(i) = CSng(CenterCd / Math.Pow(pMH(i), 2)) 'foot-candles at the center of the beam.
                ' 57.29578 is degrees per radian. Width = 2·d·tan(spread/2), so a 40° spread at 20
                ' gives about 14.56.
                pWidthHor(i) = CSng(2 * (pMH(i) * Math.Tan(_AngleH / 2 / 57.29578F)))
                pWidthVert(i) = CSng(2 * (pMH(i) * Math.Tan(_AngleV / 2 / 57.29578F)))
            Next i
        Catch
        End Try

        ' The cones are drawn before the data text and horizontal grid lines, so text and lines
        ' sit over the shading.
        Call MakePlot()
        Call MakeData(roundTo)
        Call MakeLegend()
        dy = CSng(gPlotrect.Height / scale.Increments)
        For i = 1 To scale.Increments - 1
            y = gPlotrect.Top + dy * i
            g.DrawLine(gridPen, _
                gPlotrect.Left, y, _
                gPlotrect.Right, y)
        Next i
        ' Draw the axis labels.
        For i = 0 To scale.Increments
            ' Row boundary i carries distance i/Increments of the maximum. The top edge, distance
            ' zero, has no label.
            y = gPlotrect.Top + dy * i
            ' Draw the y-axis labels.
            If i > 0 Then
                System.Diagnostics.Debug.WriteLine(ToPrettyNumber(pMHDisplay(i - 1), roundTo) & DistTag)
                g.DrawString(ToPrettyNumber(pMHDisplay(i - 1), roundTo) & DistTag, _
                    gdTextFont, _
                    ss.Brush_Text, _
                    New RectangleF(0, y - 6, leftMargin - 1, 10), _
                    format)
            End If
        Next i
        'IsoCA.Init flags the error to occur
        If DC.B.UplightWasReversed Then WriteERRORMsg("Plotting Uplight" & vbCrLf & "Test angles rotated 180 degrees.", gPlotrect.Top + 8)
        g.Dispose()
        Return b
    End Function
    Private Sub MakeData(ByVal roundTo As Integer)
        Dim i As Integer
        Dim yoff As Single = gPlotrect.Top - 14
        Dim xoff As Single = gPlotrect.Left
        Dim width As Integer = 100
        'draw the small FC and spread data in the boxes:
        'Just leave them evenly spread down the gridded window.
        'broken this way as follows:
        ' Center Beam    Beam Spread
        Dim Gfont As New Font("Tahoma", 11, FontStyle.Bold, GraphicsUnit.Pixel)
        ' i is still 0 here, so the nearest and highest illuminance sets the column width. That
        ' width is never below 100.
        Dim temp As Integer = CInt(g.MeasureString(ToPrettyNumber(pFCCenter(i) * IllumMult, 2) & IllumTag, Gfont).Width)
        If temp > width Then width = temp

        Dim format As New StringFormat()
        format.Alignment = StringAlignment.Far
        Dim legendBox As New RectangleF(gPlotrect.Left, yoff, width, 13)
        g.DrawString("Center Beam " & Trim(IllumTag), gdLegFont, _
            New SolidBrush(ss.Color_TextData), legendBox, format)
        legendBox = New RectangleF(gCenterX, yoff, CSng(gPlotrect.Width / 2 - 35), 13)
        Dim testtext As String
        If gdAngle = Enums.FloodAngleTypes.Field Then
            testtext = "Field Width"
        Else
            testtext = "Beam Width"
        End If
        g.DrawString(testtext, gdLegFont, _
            New SolidBrush(ss.Color_TextData), legendBox, format)
        Dim dy As Single = CSng(gPlotrect.Height / scale.Increments)
        format.Alignment = StringAlignment.Far

        'draw candlepower data
        For i = 0 To scale.Increments - 1
            legendBox = New RectangleF(gPlotrect.Left, gPlotrect.Top + dy * (i + 1) - 13, width, 13)
            Dim MyVar As Single = pFCCenter(i) * IllumMult
            Dim myround As Object = 0
            ' Decimals shrink as the value grows: 2 below 10, 1 below 100, none from 100 up.
            If MyVar < 10 Then
                myround = 2
            ElseIf MyVar < 100 Then
                myround = 1
            End If
            Dim NewVal As String = ToPrettyNumber(MyVar, myround)
            ' The rounded text is parsed back to Single, so the shown text uses default Single
            ' formatting.
            MyVar = CSng(NewVal)

            Dim txt As String = MyVar & IllumTag
            g.DrawString(txt, _
                Gfont, New SolidBrush(Color.DarkBlue), legendBox, format)

            'Draw the vertical plot number:
            If pWidthVert(i) > 0 And gShowVertical Then
                ' The offsets put the vertical width left of the horizontal width, both
                ' right-aligned in half-width boxes.
                legendBox = New RectangleF(gCenterX - 57, gPlotrect.Top + dy * (i + 1) - 13, CSng(gPlotrect.Width / 2), 13)
                g.DrawString(ToPrettyNumber(pWidthVert(i) * DistMult, roundTo) & " " & DistTag, _
                     Gfont, New SolidBrush(gc_Blue), legendBox, format)
            End If

            'draw spread data
            If pWidthHor(i) > 0 And gShowHorizontal Then
                legendBox = New RectangleF(gCenterX - 2, gPlotrect.Top + dy * (i + 1) - 13, CSng(gPlotrect.Width / 2), 13)
                g.DrawString(ToPrettyNumber(pWidthHor(i) * DistMult, roundTo) & " " & DistTag, _
                     Gfont, New SolidBrush(gc_Red), legendBox, format)
            End If
        Next i
        Gfont.Dispose()
    End Sub


    Private Sub MakePlot()
        Dim MyScale As Single 'number of screen pixels to equal one unit (feet or meters)
        Dim MyWidth As Single 'width of triangle

        ' Pixels per base distance unit, used to turn the computed widths into cone half-widths.
        MyScale = CSng(gPlotrect.Height / (scale.Max / DistMult))

        MyWidth = pWidthHor(4) / 2
        MyWidth = MyWidth * MyScale 'for now just paint a big cone
        ' The wider cone is painted first so the narrower, translucent one stays visible on top of
        ' it.
        If pWidthVert(4) > pWidthHor(4) Then
            MyWidth = pWidthVert(4) / 2
            MyWidth = MyWidth * MyScale
            Call MakeVertTriangle(MyWidth)
            If gShowHorizontal Then
                MyWidth = pWidthHor(4) / 2
                MyWidth = MyWidth * MyScale
                Call MakeHorTriangle(MyWidth)
            End If
        Else
            If gShowHorizontal Then
                MyWidth = pWidthHor(4) / 2
                MyWidth = MyWidth * MyScale
                Call MakeHorTriangle(MyWidth)
            End If
            MyWidth = pWidthVert(4) / 2
            MyWidth = MyWidth * MyScale
            Call MakeVertTriangle(MyWidth)
        End If
    End Sub

    Private Sub WriteERRORMsg(ByVal s As String, Optional ByVal TextTop As Single = 0)
        '50% of gl_PLotAreaHeight = centerline
        If TextTop = 0 Then TextTop = gCenterY - 20
        Dim plotBox As New RectangleF((gPlotrect.Left / 2), TextTop, gPlotrect.Right, 30)
        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), plotBox, gTextFormat)
    End Sub
    Public Sub MakeLegend()
        'Finally, put the labels on at the switch height (actually just place them in the bottom right.
        Dim myTop, myleft As Single
        Dim tempstring As String
        myTop = gPlotrect.Bottom + 8
        myleft = gPlotrect.Left
        ' With the horizontal cone hidden, one entry labelled Beam or Field covers the spread.
        If Not gShowHorizontal Then
            If gdAngle = Enums.FloodAngleTypes.Field Then
                tempstring = "Field"
            Else
                tempstring = "Beam"
            End If
            tempstring &= " Spread: " & ToPrettyNumber(_AngleV, 1) & "°"
        Else
            tempstring = "Vert.  Spread: " & ToPrettyNumber(_AngleV, 1) & "°"
        End If
        If gShowVertical Then
            g.FillRectangle(New SolidBrush(gc_Blue), myleft, myTop, 9, 9)
            g.DrawString(tempstring, gdLegFont, ss.Brush_Legend, myleft + 10, myTop - 2)
        End If
        ' The horizontal entry sits 13 px below the vertical one.
        If gShowHorizontal Then
            tempstring = "Horiz. Spread: " & ToPrettyNumber(_AngleH, 1) & "°"
            myTop = myTop + 13
            g.FillRectangle(New SolidBrush(gc_Red), myleft, myTop, 9, 9)
            g.DrawString(tempstring, gdLegFont, ss.Brush_Legend, _
                myleft + 10, myTop - 2)
        End If
    End Sub

    Public Sub MakeHorTriangle(ByVal MyWidth As Single)
        ' Hidden cones draw nothing even though MakePlot still computes their widths.
        If Not gShowHorizontal Then Exit Sub
        Dim myTop, myleft As Single
        Dim myWindowWidth As Single
        Dim myBrush As Brush
        Dim myFillMode As FillMode = FillMode.Winding
        Dim myPoints(2) As PointF 'Allocate three points
        System.Diagnostics.Debug.WriteLine("Test Width: " & MyWidth)
        myleft = gCenterX
        myTop = gPlotrect.Top
        myWindowWidth = CSng(gPlotrect.Width / 2)

        'Then put it in the middle of the horizontal space
        'Then extend the edges by the width
        If MyWidth <= 0 Then
            MyWidth = 0
        End If

        ' Each cone is two right triangles mirrored about the centre line, with the apex at
        ' distance zero on the top edge.
        myPoints(0) = New PointF(gCenterX, myTop)
        myPoints(1) = New PointF(gCenterX - MyWidth, gPlotrect.Bottom)
        myPoints(2) = New PointF(gCenterX, gPlotrect.Bottom)
        ' Alpha 145 of 255 lets overlapping cones and grid show through.
        myBrush = New LinearGradientBrush(gPlotrect, _
                Color.FromArgb(plotAlpha, 235, 143, 157), _
                    Color.FromArgb(plotAlpha, 248, 211, 217), _
                System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        g.FillPolygon(myBrush, myPoints, myFillMode)

        myPoints(0) = New PointF(gCenterX, myTop)
        myPoints(1) = New PointF(gCenterX + MyWidth, gPlotrect.Bottom)
        myPoints(2) = New PointF(gCenterX, gPlotrect.Bottom)
        g.FillPolygon(myBrush, myPoints, myFillMode)
    End Sub
    Public Sub MakeVertTriangle(ByVal MyWidth As Single)
        If Not gShowVertical Then Exit Sub
        Dim myTop, myleft As Single
        Dim myWindowWidth As Single
        Dim myBrush As Brush
        Dim myFillMode As FillMode = FillMode.Winding
        Dim myPoints(2) As PointF 'Allocate three points

        System.Diagnostics.Debug.WriteLine("Test Width: " & MyWidth)
        myleft = gCenterX
        myTop = gPlotrect.Top
        myWindowWidth = CSng(gPlotrect.Width / 2)

        'Then put it in the middle of the horizontal space
        'Then extend the edges by the width
        If MyWidth <= 0 Then
            MyWidth = 0
        End If

        myPoints(0) = New PointF(gCenterX, myTop)
        myPoints(1) = New PointF(gCenterX - MyWidth, gPlotrect.Bottom)
        myPoints(2) = New PointF(gCenterX, gPlotrect.Bottom)
        myBrush = New LinearGradientBrush(gPlotrect, _
                Color.FromArgb(plotAlpha, 14, 139, 252), _
                    Color.FromArgb(plotAlpha, 201, 232, 252), _
                System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        g.FillPolygon(myBrush, myPoints, myFillMode)

        myPoints(0) = New PointF(gCenterX, myTop)
        myPoints(1) = New PointF(gCenterX + MyWidth, gPlotrect.Bottom)
        myPoints(2) = New PointF(gCenterX, gPlotrect.Bottom)
        g.FillPolygon(myBrush, myPoints, myFillMode)
    End Sub

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub
End Class
