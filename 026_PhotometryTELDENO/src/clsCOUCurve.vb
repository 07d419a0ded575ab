Imports System.Drawing.Drawing2D

Friend Class clsCOUCurve
    Inherits clsPlot

    Private m_Height As Integer
    ''' <summary>
    ''' Top value of the Y axis. It is raised in steps of 0.1 up to 1.0 so that the largest computed
    ''' value fits, and it drives both the axis labels and the vertical scaling of every point.
    ''' </summary>
    Private plotScale As Single = 0.5
    Private gCenterY, gCenterX As Single
    ''' <summary>
    ''' Pixel position of the previous point. cCoord draws a segment from here to the next point.
    ''' </summary>
    Private gLastY, gLastX As Single
    ''' <summary>
    ''' When True, the next cCoord call only records its point, so each curve starts without a line
    ''' from the end of the previous curve.
    ''' </summary>
    Private gIsFirstPlot As Boolean
    Private gPlotrect As Rectangle
    Private g As Graphics
    Private gTextFormat As New StringFormat

    Public Function DrawPlot(ByVal MyTitle As String) As Image
        If MyTitle = "" Then MyTitle = "Roadway Utilization Curve"
        If MyTitle.ToLower = "none" Then MyTitle = "" : plotTop = 4

        ' Only the width of this rectangle is used before it is rebuilt below. m_Height may still
        ' hold the previous call's value, or zero on the first call.
        Dim myClientRect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        Dim myTitleRect As New RectangleF(0, 1, mWidth - 1, plotTop)

        'Border
        Dim myXBOffset As Single = 42
        Dim myXROffset As Single = 5
        Dim myPlotWidth As Single = myClientRect.Width - (myXBOffset + myXROffset)
        ' The plot area is 1.2 times as tall as it is wide. For example, a 300 px client width
        ' gives 253 px wide and 303 px high.
        Dim myPlotHeight As Single = myPlotWidth + myPlotWidth / 5
        gPlotrect = New Rectangle(CInt(myXBOffset), plotTop + 3, CInt(myPlotWidth), CInt(myPlotHeight))

        gCenterX = gPlotrect.Left + gPlotrect.Width / 2.0#
        gCenterY = gPlotrect.Top + gPlotrect.Height / 2.0#

        Const myLegendHeight As Integer = 22
        Dim legendHeight As Integer = myLegendHeight
        If Not mShowLegend Then legendHeight = 0

        ' The bitmap height is derived from the plot. Two 12 px bands are left below it for the
        ' X-axis numbers and spacing, so this must run before the bitmap is created.
        m_Height = plotTop + legendHeight + gPlotrect.Height + 12 + 12

        myClientRect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        Dim bitmap1 As New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(bitmap1)
        modGlobal.SetDrawQuality(g)

        'Background
        If Not mTransParent Then
            Dim myBrush1 As New LinearGradientBrush(myClientRect, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(myBrush1, myClientRect)

            Dim myBrush2 As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(myBrush2, gPlotrect)
        End If

        g.DrawRectangle(New Pen(ss.Color_Border), myClientRect)
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)

        'Plot
        If MyTitle <> "" Then
            Dim myTitleFormat As New StringFormat
            myTitleFormat.Alignment = StringAlignment.Center
            g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), myTitleRect, myTitleFormat)
        End If

        ' A curve is drawn only for a downlight whose uplight was not reversed, and only when Type
        ' B data exists. Otherwise a red message sits mid-plot and no grid is drawn.
        If Not DC.C.HasDownlight Or DC.B.UplightWasReversed Then
            WriteERRORMsg("No downlight to plot.")
        Else

            If Not DC.HasFloodData Then
                WriteERRORMsg("Type B Coordinates are not available.")
            Else

                DrawPlotLines()

                If mShowLegend Then DrawLegend(g)
            End If

        End If

        ' Disposing here invalidates g, so the helper methods must be called only from within
        ' DrawPlot.
        g.Dispose()
        g = Nothing
        Return bitmap1
    End Function


    Private Sub DrawGridLines()

        Dim GridPen As New Pen(ss.gc_GridLine, 1)
        Dim i As Integer

        Dim myClientRect As Rectangle

        Dim myFloatStep As Single
        ' One Y label every 0.1. For example, plotScale 0.7 gives j = 7, so labels run 0.7, 0.6,
        ' ..., 0.0 from top to bottom, with grid lines every 0.05.
        Dim j As Integer = CInt(plotScale * 10.0F)

        gTextFormat.Alignment = StringAlignment.Far
        myFloatStep = gPlotrect.Height / j
        For i = 0 To j
            myClientRect = New Rectangle(0, CInt(gPlotrect.Top + myFloatStep * i - 6), gPlotrect.Left - 1, 10)
            g.DrawString(Math.Round(plotScale - (i * 0.1), 1).ToString, gdTextFont, ss.Brush_Text, myClientRect, gTextFormat)
        Next i

        myFloatStep = gPlotrect.Height / CDbl(j * 2)
        For i = 0 To j * 2
            g.DrawLine(New Pen(ss.gc_GridLine, 1), gPlotrect.Left, gPlotrect.Top + myFloatStep * i, gPlotrect.Right, gPlotrect.Top + myFloatStep * i)
        Next i

        gTextFormat.Alignment = StringAlignment.Near
        ' The X axis spans ratios 0 to 5, with a label at each whole number and a vertical line at
        ' each half.
        myFloatStep = gPlotrect.Width / 5.0

        For i = 0 To 5
            myClientRect = New Rectangle(CInt(gPlotrect.Left + myFloatStep * i - 5), gPlotrect.Bottom + 3, gPlotrect.Left - 1, 10)
            g.DrawString(CStr(i), gdTextFont, ss.Brush_Text, myClientRect, gTextFormat)
        Next i

        myFloatStep = gPlotrect.Width / 10.0
        For i = 0 To 10
            g.DrawLine(GridPen, gPlotrect.Left + myFloatStep * i, gPlotrect.Top, gPlotrect.Left + myFloatStep * i, gPlotrect.Bottom)
        Next i

    End Sub

    Private Sub DrawPlotLines()
        Dim i As Integer

        Dim myAngle, myWidth, myC_Alpha, myValue, myStep As Single

        Dim haCrit, haNCrit As Single
        Dim CritPoint(50), NCritPoint(50) As Single

        ' Reset because the field keeps the enlarged value from an earlier call.
        plotScale = 0.5
        ' Index 1 is treated as the street side (CritPoint) and index 0 as the house side
        ' (NCritPoint), as the branches below show.
        Dim HaveCritQuad As Boolean = DC.C.Quadrants(1)
        Dim HaveNCritQuad As Boolean = DC.C.Quadrants(0)

        If HaveCritQuad Then
            'Number of Lumens per 1/10 of street width
            myStep = 0
            ' For each ratio j/10, the strips 1..j (each one tenth of mounting height wide) are
            ' summed from scratch, so CritPoint(j) is cumulative out to that width.
            For j = 1 To 50
                For i = 1 To j
                    ' Equals atan((i - 0.5)/10) in degrees, the vertical angle to the strip's
                    ' centre line.
                    myC_Alpha = 90.0 - Math.Atan(10.0 / (i - 0.5)) * modGlobal.gc_RtoD
                    ' Angular width, in radians, that strip i subtends as seen from the luminaire.
                    myWidth = CSng(Math.Atan(i / 10.0) - Math.Atan((i - 1) / 10.0))

                    For k = 1 To 18
                        myAngle = k * 5
                        ' Weight of a 5-degree band ending at myAngle. It uses the difference of
                        ' sines, so the 18 bands cover 0 to 90 degrees on one side.
                        myValue = myWidth * (Math.Sin(myAngle / modGlobal.gc_RtoD) - Math.Sin((myAngle - 5) / modGlobal.gc_RtoD))

                        ' Each band is sampled at its midpoint, for example 2.5 degrees for k = 1.
                        GetCCoordsFromB(myAngle - 2.5, myC_Alpha, haCrit, haNCrit)
                        If DC.C.HorizontalCount = 1 Then haNCrit = DC.C.Horizontals(0)

                        ' The street side looks up the mirrored angle 180 - haNCrit, while the
                        ' house side below uses haNCrit directly.
                        myStep += DC.C.GetCAFromC(haCrit, 180.0F - haNCrit) * myValue
                    Next k
                Next i

                ' The factor 2 accounts for the other half, 0 to -90 degrees, that the k loop does
                ' not cover. Dividing by the lamp lumen total gives a fraction.
                CritPoint(j) = (myStep * 2.0F) / DC.LampLUTotal
                ' plotScale becomes the next tenth above the largest value. For example, a peak of
                ' 0.63 sets 0.7. Values above 1.0 still cap it at 1.0.
                If CritPoint(j) > 0.5 Then plotScale = Math.Max(plotScale, 0.6F)
                If CritPoint(j) > 0.6 Then plotScale = Math.Max(plotScale, 0.7F)
                If CritPoint(j) > 0.7 Then plotScale = Math.Max(plotScale, 0.8F)
                If CritPoint(j) > 0.8 Then plotScale = Math.Max(plotScale, 0.9F)
                If CritPoint(j) > 0.9 Then plotScale = Math.Max(plotScale, 1.0F)
                myStep = 0
            Next j
        End If

        If HaveNCritQuad Then
            'Number of Lumens per 1/10 of street width
            myStep = 0
            For j = 1 To 50
                For i = 1 To j
                    myC_Alpha = 90.0 - Math.Atan(10.0 / (i - 0.5)) * modGlobal.gc_RtoD
                    myWidth = CSng(Math.Atan(i / 10.0) - Math.Atan((i - 1) / 10.0))

                    For k = 1 To 18
                        myAngle = k * 5
                        myValue = myWidth * (Math.Sin(myAngle / modGlobal.gc_RtoD) - Math.Sin((myAngle - 5) / modGlobal.gc_RtoD))

                        GetCCoordsFromB(myAngle - 2.5, myC_Alpha, haCrit, haNCrit)
                        If DC.C.HorizontalCount = 1 Then haNCrit = DC.C.Horizontals(0)

                        myStep += DC.C.GetCAFromC(haCrit, haNCrit) * myValue
                    Next k
                Next i

                NCritPoint(j) = (myStep * 2.0F) / DC.LampLUTotal
                If NCritPoint(j) > 0.5 Then plotScale = Math.Max(plotScale, 0.6F)
                If NCritPoint(j) > 0.6 Then plotScale = Math.Max(plotScale, 0.7F)
                If NCritPoint(j) > 0.7 Then plotScale = Math.Max(plotScale, 0.8F)
                If NCritPoint(j) > 0.8 Then plotScale = Math.Max(plotScale, 0.9F)
                If NCritPoint(j) > 0.9 Then plotScale = Math.Max(plotScale, 1.0F)
                myStep = 0
            Next j
        End If

        DrawGridLines()

        g.SmoothingMode = SmoothingMode.HighQuality

        gIsFirstPlot = True

        ' Each series begins with a (0, 0) point, so every curve starts at the origin.
        If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
            cCoord(0.0, 0.0, modGlobal.gc_Blue, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), NCritPoint(i), modGlobal.gc_Blue, g)
            Next i
            gIsFirstPlot = True

            cCoord(0.0, 0.0, modGlobal.gc_Red, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), CritPoint(i), modGlobal.gc_Red, g)
            Next i
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then 'House Side only
            cCoord(0.0, 0.0, modGlobal.gc_Blue, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), CSng(NCritPoint(i) - 0.001), modGlobal.gc_Blue, g)
            Next i

            gIsFirstPlot = True
            cCoord(0.0, 0.0, modGlobal.gc_Red, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), NCritPoint(i), modGlobal.gc_Red, g)
            Next i
        ElseIf Not DC.C.Quadrants(0) And DC.C.Quadrants(1) Then 'Street Side only
            cCoord(0.0, 0.0, modGlobal.gc_Blue, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), CSng(CritPoint(i) - 0.001), modGlobal.gc_Blue, g)
            Next i

            gIsFirstPlot = True
            cCoord(0.0, 0.0, modGlobal.gc_Red, g)
            For i = 1 To 50
                cCoord(CSng(i / 10.0), CritPoint(i), modGlobal.gc_Red, g)
            Next i
        End If

    End Sub

    Private Sub cCoord(ByVal Distance As Single, ByVal COU As Single, ByVal LineColor As Color, ByVal g As Graphics)
        ' For example, with plotScale 0.5, COU 0.25, top 20 and height 300, y = 20 + 300 - 150 =
        ' 170.
        Dim y As Single = gPlotrect.Top + (gPlotrect.Height - COU / plotScale * gPlotrect.Height)
        Dim x As Single = CSng(Distance * (gPlotrect.Width / 5.0) + gPlotrect.Left)
        ' Values above plotScale, which are possible only when the data exceed 1.0, are clamped to
        ' the bitmap top.
        If y <= 0 Then y = 0

        If gIsFirstPlot Then
            gIsFirstPlot = False
        Else
            Using pn As New Pen(LineColor, 1)
                g.DrawLine(pn, gLastX, gLastY, x, y)
            End Using
        End If

        gLastX = x
        gLastY = y
    End Sub

    Private Sub WriteERRORMsg(ByVal s As String)
        ' The message box starts at half the left margin, 20 px above the plot centre, and its
        ' width equals the plot's right edge.
        Dim myCRectF As New RectangleF(gPlotrect.Left / 2.0, gCenterY - 20, gPlotrect.Right, 15)
        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), myCRectF, gTextFormat)
    End Sub

    Private Sub DrawLegend(ByVal g As Graphics)

        Dim myX1, myY1 As Single
        ' The X-axis caption goes 16 px below the plot. The colour keys sit one 12 px row lower,
        ' at the plot's left edge and its horizontal midpoint.
        Dim myBaseY As Single = CSng(gPlotrect.Bottom + 16)

        myX1 = gPlotrect.Left
        Dim myX2 As Single = CSng(gPlotrect.Left + gPlotrect.Width / 2.0)

        myY1 = myBaseY
        myX1 += 21
        g.DrawString("Street Width / Mounting Height", gdTextFont, ss.Brush_Text, myX1 + 10, myY1 - 2)
        myY1 = myBaseY + 12
        myX1 = CSng(gPlotrect.Left)
        g.FillRectangle(New SolidBrush(gc_Blue), myX1, myY1, 9, 9)
        g.DrawString(" - House Side", gdLegFont, ss.Brush_Legend, myX1 + 10, myY1 - 2)
        myY1 = myBaseY + 12
        myX1 = myX2
        g.FillRectangle(New SolidBrush(gc_Red), myX1, myY1, 9, 9)
        g.DrawString(" - Street Side", gdLegFont, ss.Brush_Legend, myX1 + 10, myY1 - 2)

        'Draw Y Axis label
        g.ResetTransform()
        g.ScaleTransform(1.05F, 1.05F)
        g.RotateTransform(270, MatrixOrder.Append)
        g.TranslateTransform(1, 230, MatrixOrder.Append)

        g.DrawString("Coefficient of Utilization", gdTextFont, ss.Brush_Text, 0, 0)
    End Sub

    Public Sub New(ByVal Data As DataClass, ByVal Setting As SessionSettings)
        ' Data and settings are held by the base class and supply DC and ss used throughout.
        MyBase.New(Data, Setting)
    End Sub

End Class
