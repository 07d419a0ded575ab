' Renders a coefficient-of-utilization chart into a new bitmap. DrawPlot sizes the layout from the
' inherited width, then paints the background, frame and title. If the data passes its checks, it
' calls DrawPlotLines, which integrates house-side and street-side values over 50 distance steps,
' widens the y-axis scale to fit them, and then draws the grid and the curves through cCoord. The
' Graphics object, plot rectangle, scale and last-point fields are shared by these methods, so
' they only work while DrawPlot holds g open. The grid must be drawn after the scale is computed.
Imports System.Drawing

Friend Class clsCOUCurve
    Inherits clsPlot
    ''' <summary>
    ''' Total bitmap height, recomputed in DrawPlot from the plot rectangle, the title band and the
    ''' legend band.
    ''' </summary>
    Private m_Height As Integer
    ''' <summary>
    ''' Value at the top of the y-axis, between 0.5 and 1.0 in 0.1 steps; both the grid labels and
    ''' cCoord divide by it.
    ''' </summary>
    Private plotScale As Single = 0.5F
    Private gCenterY As Single
    Private gCenterX As Single
    ''' <summary>
    ''' Previous curve point in pixels, so cCoord can join each new point to the last one.
    ''' </summary>
    Private gLastY As Single
    Private gLastX As Single
    ''' <summary>
    ''' When True, the next cCoord call only records its point and draws nothing, so each curve
    ''' starts without a stray connecting line.
    ''' </summary>
    Private gIsFirstPlot As Boolean
    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Shared drawing surface, valid only between its creation and disposal inside DrawPlot.
    ''' </summary>
    Private g As Graphics
    ''' <summary>
    ''' Shared by the grid and the error text; each user sets Alignment before drawing.
    ''' </summary>
    Private gTextFormat As New StringFormat
    Public Function DrawPlot(ByVal MyTitle As String) As Image
        Dim b As Bitmap
        ' An empty title gets the default text; "none" in any case drops the title and shrinks the
        ' top band to 4 pixels.
        If MyTitle = "" Then MyTitle = "Roadway Utilization Curve"
        If MyTitle.ToLower = "none" Then
            MyTitle = ""
            plotTop = 4
        End If

        Dim newRect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)       'Entire map area
        Dim titleRect As New RectangleF(0, 1, mWidth - 1, plotTop)        '.Title area

        'Locate the base photo area (Gion rectangle)
        Dim G_Left! = 42
        Dim G_Right! = 5
        Dim G_Width! = newRect.Width - (G_Left + G_Right)
        ' The plot is 1.2 times as tall as it is wide, leaving 42 pixels on the left for y labels.
        ' For example, with mWidth 300, G_Width is 299-47 = 252 and the height is 302.
        gPlotrect = New Rectangle(G_Left, plotTop + 3, G_Width, G_Width + G_Width / 5)
        gCenterX = gPlotrect.Left + gPlotrect.Width / 2
        gCenterY = gPlotrect.Top + gPlotrect.Height / 2
        Dim f As Integer = 22 : If Not mShowLegend Then f = 0

        'The rest of map is..
        m_Height = plotTop + f + gPlotrect.Height + 12 + 12
        newRect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)         'Entire map area

        b = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(b)
        SetDrawQuality(g)

        'PAPER----- Draw base photograph --------------
        If Not mTransParent Then
            Dim br2 As New System.Drawing.Drawing2D.LinearGradientBrush(newRect, ss.gc_TopGrad, ss.gc_BottomGrad, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(br2, newRect)
            Dim br3 As New System.Drawing.Drawing2D.LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, System.Drawing.Drawing2D.LinearGradientMode.BackwardDiagonal)
            g.FillRectangle(br3, gPlotrect)
        End If

        g.DrawRectangle(New Pen(ss.Color_Border), newRect)         'Border
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        'Draw title..

        If MyTitle <> "" Then
            Dim sfVT As New System.Drawing.StringFormat
            sfVT.Alignment = StringAlignment.Center
            g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), titleRect, sfVT)
        End If


        ' Either failed check prints a message inside the plot and jumps past the curves and
        ' legend, so the bitmap still has its frame and title.
        If Not DC.C.HasDownlight Or DC.B.UplightWasReversed Then
            WriteERRORMsg("No downlight to plot.")
            GoTo BailOut
        End If
        If Not DC.HasFloodData Then
            WriteERRORMsg("Type B Coordinates are not available.")
            GoTo BailOut
        End If

        DrawPlotLines()

        If mShowLegend Then DrawLegend(g)

' g is disposed on both the normal and the bail-out paths; the bitmap itself is returned to the
' caller.
BailOut: : g.Dispose() : g = Nothing
        Return b
    End Function
    Private Sub DrawGridLines()
        Dim i As Integer
        Dim spacer As Single
        Dim gridPen As New Pen(ss.gc_GridLine, 1)
        Dim R As Rectangle
        ' Number of 0.1 steps on the y-axis, e.g. 5 for scale 0.5, giving labels 0.5 down to 0.0.
        Dim mS As Integer = plotScale * 10
        gTextFormat.Alignment = StringAlignment.Far

        'Horizontal Grid lines..
        spacer = gPlotrect.Height / mS                        'Horizontal Space
        For i = 0 To mS
            R = New Rectangle(0, gPlotrect.Top + spacer * i - 6, gPlotrect.Left - 1, 10)

            g.DrawString(Math.Round(plotScale - i * 0.1, 1).ToString, gdTextFont, ss.Brush_Text, R, gTextFormat)

        Next i

        ' Gridlines fall at every 0.05 of value, twice as dense as the labels.
        spacer = gPlotrect.Height / (mS * 2)       'Horizontal Space
        For i = 0 To mS * 2      'Distance Line   
            g.DrawLine(New Pen(ss.gc_GridLine, 1), gPlotrect.Left, gPlotrect.Top + spacer * i, gPlotrect.Right, gPlotrect.Top + spacer * i)
        Next

        gTextFormat.Alignment = StringAlignment.Near
        'Vertical Grid lines.. ------------------------
        spacer = gPlotrect.Width / 5 ' H lines..
        ' X labels run 0 to 5 (distance / mounting height), and the vertical lines below fall at
        ' every 0.5.
        For i = 0 To 5
            R = New Rectangle(gPlotrect.Left + spacer * i - 5, gPlotrect.Bottom + 3, gPlotrect.Left - 1, 10)
            g.DrawString(i, gdTextFont, ss.Brush_Text, R, gTextFormat)
        Next

        spacer = gPlotrect.Width / 10
        For i = 0 To 10
            g.DrawLine(gridPen, gPlotrect.Left + spacer * i, CSng(gPlotrect.Top), gPlotrect.Left + spacer * i, CSng(gPlotrect.Bottom))
        Next


    End Sub
    Private Sub DrawPlotLines()
        Dim F(50) As Single
        Dim B(50) As Single

        Dim kk As Integer
        Dim DeltaX As Single
        Dim B1 As Single
        Dim LastX As Single
        Dim cC As Single
        Dim cGamma As Single
        Dim p As Integer
        Dim dThe As Single
        Dim L As Single
        Dim j As Integer
        Dim doHouse As Boolean
        Dim doStreet As Boolean

        ' Reset so that a previous render's larger scale does not carry over.
        plotScale = 0.5F
        doHouse = DC.C.Quadrants(1)
        doStreet = DC.C.Quadrants(0)
        If doHouse Then
            LastX = 0
            ' For each distance kk/10 the sum restarts at strip 1, so F(kk) is the cumulative
            ' total out to that distance, not a single strip.
            For kk = 1 To 50
                For j = 1 To kk
                    ' Works out to atan((j-0.5)/10) in degrees, the angle to the middle of strip
                    ' j. For j=1 that is about 2.86.
                    B1 = 90 - Math.Atan(10 / (j - 0.5)) * 57.29578F
                    ' Angular width of strip j in radians. For j=1 this is atan(0.1), about
                    ' 0.0997.
                    DeltaX = Math.Atan(j / 10) - Math.Atan((j - 1) / 10)
                    For p = 1 To 18
                        dThe = p * 5   ' This is Theta
                        ' Weight of the 5-degree band ending at dThe. For j=1 and p=1 it is
                        ' 0.0997*(sin 5° - sin 0°), about 0.0087.
                        L = DeltaX * (Math.Sin(dThe / 57.29578F) - Math.Sin((dThe - 5) / 57.29578F))
                        ' The band midpoint dThe-2.5 is converted to the coordinates GetCAFromC
                        ' expects.
                        GetCCoordsFromB(dThe - 2.5, B1, cC, cGamma)
                        If DC.C.HorizontalCount = 1 Then cGamma = DC.C.Horizontals(0)
                        ' House side reads the mirrored angle 180-cGamma, while the street loop
                        ' below uses cGamma directly.
                        LastX = LastX + DC.C.GetCAFromC(cC, 180 - cGamma) * L
                    Next
                Next
                ' Normalised by the lamp total; any value above a tenth-step raises the axis top
                ' to the next 0.1, up to a maximum of 1.0.
                F(kk) = LastX * 2 / DC.LampLUTotal
                If F(kk) > 0.5 Then plotScale = Math.Max(plotScale, 0.6F)
                If F(kk) > 0.6 Then plotScale = Math.Max(plotScale, 0.7F)
                If F(kk) > 0.7 Then plotScale = Math.Max(plotScale, 0.8F)
                If F(kk) > 0.8 Then plotScale = Math.Max(plotScale, 0.9F)
                If F(kk) > 0.9 Then plotScale = Math.Max(plotScale, 1.0F)
                LastX = 0
            Next
        End If

        'FOR STREET SIDE
        If doStreet Then
            LastX = 0
            For kk = 1 To 50
                For j = 1 To kk
                    B1 = 90 - Math.Atan(10 / (j - 0.5)) * 57.29578F
                    DeltaX = Math.Atan(j / 10) - Math.Atan((j - 1) / 10)

                    For p = 1 To 18
                        dThe = p * 5   ' This is Theta
                        L = DeltaX * (Math.Sin(dThe / 57.29578F) - Math.Sin((dThe - 5) / 57.29578F))
                        GetCCoordsFromB(dThe - 2.5, B1, cC, cGamma)
                        If DC.C.HorizontalCount = 1 Then cGamma = DC.C.Horizontals(0)
                        LastX = LastX + DC.C.GetCAFromC(cC, cGamma) * L
                    Next
                Next
                B(kk) = LastX * 2 / DC.LampLUTotal
                If B(kk) > 0.5 Then plotScale = Math.Max(plotScale, 0.6F)
                If B(kk) > 0.6 Then plotScale = Math.Max(plotScale, 0.7F)
                If B(kk) > 0.7 Then plotScale = Math.Max(plotScale, 0.8F)
                If B(kk) > 0.8 Then plotScale = Math.Max(plotScale, 0.9F)
                If B(kk) > 0.9 Then plotScale = Math.Max(plotScale, 1.0F)
                LastX = 0
            Next
        End If

        ' Must come after both loops, because the labels depend on the final plotScale.
        DrawGridLines()
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality

        gIsFirstPlot = True
        ' Quadrants(0) feeds the street array B and Quadrants(1) the house array F; if neither is
        ' set, no curve is drawn.
        If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then

            cCoord(0, 0, gc_Blue, g)
            For kk = 1 To 50
                cCoord(kk / 10, F(kk), gc_Blue, g)
            Next
            '--Draw street totals 
            gIsFirstPlot = True
            cCoord(0, 0, gc_Red, g)
            For kk = 1 To 50
                cCoord(kk / 10, B(kk), gc_Red, g)
            Next
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then

            cCoord(0, 0, gc_Blue, g)
            For kk = 1 To 50
                ' With only one side available, both colours plot the same array, the blue one
                ' offset down by 0.001. If neither is set, no curve is drawn.
                cCoord(kk / 10, B(kk) - 0.001, gc_Blue, g)
            Next
            '--Draw street totals 
            gIsFirstPlot = True
            cCoord(0, 0, gc_Red, g)
            For kk = 1 To 50
                cCoord(kk / 10, B(kk), gc_Red, g)
            Next
        ElseIf Not DC.C.Quadrants(0) And DC.C.Quadrants(1) Then

            cCoord(0, 0, gc_Blue, g)
            For kk = 1 To 50
                cCoord(kk / 10, F(kk) - 0.001, gc_Blue, g)
            Next
            '--Draw street totals 
            gIsFirstPlot = True
            cCoord(0, 0, gc_Red, g)
            For kk = 1 To 50
                cCoord(kk / 10, F(kk), gc_Red, g)
            Next
        End If

    End Sub
    Private Sub cCoord(ByVal Distance As Single, ByVal COU As Single, ByVal LineColor As Color, ByVal g As Graphics)
        Dim NewY As Single
        Dim NewX As Single
        ' The value maps linearly from the bottom edge (0) to the top edge (plotScale). For
        ' example, COU 0.25 at scale 0.5 lands at mid-height.
        NewY = gPlotrect.Top + (gPlotrect.Height - COU / plotScale * gPlotrect.Height)
        ' Distance 5 reaches the right edge, since each unit spans a fifth of the width.
        NewX = Distance * (gPlotrect.Width / 5) + gPlotrect.Left
        ' Only clamps at the bitmap top, not the plot top.
        If NewY <= 0 Then NewY = 0
        If gIsFirstPlot Then
            gIsFirstPlot = False
        Else
            Using pn As New Pen(LineColor, 1)
                g.DrawLine(pn, gLastX, gLastY, NewX, NewY)
            End Using
        End If
        gLastX = NewX : gLastY = NewY
    End Sub
    Private Sub WriteERRORMsg(ByVal s As String)
        ' The band is centred 20 pixels above the plot's vertical middle and spans from half the
        ' left margin to the plot's right edge.
        Dim r1 As New RectangleF(gPlotrect.Left / 2, gCenterY - 20, gPlotrect.Right, 15)
        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), r1, gTextFormat)
    End Sub

    Private Sub DrawLegend(ByVal g As System.Drawing.Graphics)
        Dim lx!
        Dim ly!
        ly = gPlotrect.Bottom + 16
        lx = gPlotrect.Left
        ' The street swatch starts at the horizontal centre of the plot.
        Dim RightSide = gPlotrect.Left + gPlotrect.Width / 2

        lx = lx + 21

        g.DrawString("Street Width / Mounting Height", gdTextFont, ss.Brush_Text, lx + 10, ly - 2)
        ly += 12
        lx = gPlotrect.Left
        g.FillRectangle(New SolidBrush(gc_Blue), lx, ly, 9, 9)
        g.DrawString(" - House Side", gdLegFont, ss.Brush_Legend, lx + 10, ly - 2)
        lx = RightSide
        g.FillRectangle(New SolidBrush(gc_Red), lx, ly, 9, 9)
        g.DrawString(" - Street Side", gdLegFont, ss.Brush_Legend, lx + 10, ly - 2)

        ' The vertical axis title is drawn rotated to read bottom-to-top near the left edge, at a
        ' fixed y offset of 230 that does not follow the plot height. The transform is left in
        ' place, because g is disposed immediately after this call.
        g.ResetTransform()
        g.ScaleTransform(1.05, 1.05)
        g.RotateTransform(270.0F, Drawing2D.MatrixOrder.Append)
        g.TranslateTransform(1, 230, Drawing2D.MatrixOrder.Append)
        g.DrawString("Coefficient of Utilization", gdTextFont, ss.Brush_Text, 0, 0)

    End Sub

    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

End Class
