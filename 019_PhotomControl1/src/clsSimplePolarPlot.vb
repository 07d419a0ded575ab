''' <summary>
''' Renders candela data as a half polar plot in a bitmap whose width is requested and whose height
''' adds room for legend rows. DrawPlot stores the options in fields and draws a square grid of
''' horizontal lines, semicircular range arcs and 10-degree spokes. It then calls MakeData to trace
''' the chosen horizontal planes, MakeHorAxis for an optional cone curve, and MakeLegend. Each curve
''' is traced point by point through cCoord, which draws right of the centre, or cCoord2, which
''' draws left of it. Both share the Graphics g, the pen PlotPen, the scale lDiv and the previous
''' point LastX/LastY. The IsPlotLine flags set while tracing decide what MakeLegend shows, so
''' MakeData must run before it.
''' </summary>
Friend Class clsSimplePolarPlot
    Inherits clsPlot
    Private Const DegSymb As String = "°"

    Private cnt As Integer
    ''' <summary>
    ''' Previous traced point as pixel offsets from the centre; shared by cCoord, cCoord2 and
    ''' MakeHorAxis, so each new curve begins from whatever point the last curve left here.
    ''' </summary>
    Private LastY As Single
    Private LastX As Single
    Private gCenterY As Single
    Private gCenterX As Single
    ''' <summary>
    ''' Pixels per candela: half the plot width divided by the scale maximum, so a value equal to
    ''' m_ScaleMax reaches the frame edge.
    ''' </summary>
    Private lDiv As Single
    Private m_ScaleMax As Single
    Private m_Height As Integer = 307
    Private m_LegendStyle As LegendStyle = LegendStyle.Full

    Private gShowMaxCA As Boolean
    Private gPolarStyle As PolarPlotStyles
    Private gCoordType As FormatTypes
    Private gUseMirror As Boolean
    Private gIsVertCone As Boolean
    ''' <summary>
    ''' Flags for curves actually drawn: 0 = 0° plane, 1 = 90°, 2 = 180°, 3 = 270°, 4 = peak-candela
    ''' plane, 5 = a user plane; set in MakeData and reset by DrawPlot.
    ''' </summary>
    Private IsPlotLine(5) As Boolean
    Private gdCd0_180 As Boolean
    Private gdCd90_270 As Boolean
    Private gdCdMaxHor As Boolean
    Private gCdUser1 As Single
    Private gCdUser2 As Single
    Private gCdUser3 As Single
    Private gdShowOnlyUser As Boolean
    Private gPlotrect As Rectangle
    Private g As System.Drawing.Graphics
    ''' <summary>
    ''' Custom dash pattern for the opposite-plane curves: four pen widths drawn, four left blank.
    ''' </summary>
    Private dashValues() As Single = {4, 4}
    Private PlotPen As New Pen(Color.Red, 1)

    ''' <summary>
    ''' Working copy of the three user plane angles; -91 marks an entry that is not drawn.
    ''' </summary>
    Private a(3) As Single
    ''' <summary>
    ''' Colours for the three user planes, index-matched to a().
    ''' </summary>
    Private bColor(3) As Color
    ''' <summary>
    ''' Returns a new bitmap that the caller owns; only the Graphics and grid pen are disposed here.
    ''' </summary>
    Public Function DrawPlot(ByVal LegendStyle As LegendStyle, ByVal BackColor As System.Drawing.Color, _
                ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, ByVal Cd90_270 As Boolean, _
                ByVal PlotWidth As Integer) As Image
        gCoordType = DC.PhotometryType
        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        m_LegendStyle = LegendStyle
        m_ScaleMax = DC.C.MaxCdValue
        mWidth = PlotWidth
        ' User planes are reset to -1 on every call, and the plot flags are cleared, so nothing
        ' from an earlier call is reused.
        gCdUser1 = -1
        gCdUser2 = -1
        gCdUser3 = -1
        Array.Clear(IsPlotLine, 0, IsPlotLine.Length)
        ' A zero maximum would make lDiv divide by zero, so it is rejected before any drawing.
        If m_ScaleMax = 0.0 Then Err.Raise(Number:=vbObjectError, Source:="ScaleMax", Description:="Plot scale max cannot equal zero")
        Dim i As Integer
        Dim Heading As Integer = 0
        ' Legend space is two font lines plus 2 pixels for Full, one line plus 2 for MaxCd, and
        ' none otherwise.
        If LegendStyle = Enums.LegendStyle.Full Then
            i = gdLegFont.Height * 2 + 2
        ElseIf LegendStyle = Enums.LegendStyle.MaxCd Then
            i = gdLegFont.Height + 2
        Else : i = 0
        End If
        ' Example: PlotWidth 300 with a Full legend and a 13-pixel font gives a height of 300 + 28
        ' = 328.
        m_Height = Heading + mWidth + i
        Dim tRect As Rectangle = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        Dim b As New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(b)
        SetDrawQuality(g)
        g.Clear(Color.White)
        Dim sFormat As New StringFormat
        sFormat.FormatFlags = StringFormatFlags.DirectionRightToLeft
        sFormat.Alignment = StringAlignment.Near
        ' The plot area is a square, one pixel narrower than the bitmap, at the top, with the
        ' legend below it.
        gPlotrect = New Rectangle(0, Heading, tRect.Width, tRect.Width)
        gCenterX = gPlotrect.Width / 2.0 + gPlotrect.Left
        gCenterY = gPlotrect.Height / 2.0 + gPlotrect.Top
        ' Example: width 300 gives a 299-pixel square, centre 149.5, and with MaxCdValue 1000 a
        ' scale of 0.1495 pixels per candela.
        lDiv = gPlotrect.Width / 2.0 / m_ScaleMax
        Dim vDiv As Single = 12
        Dim i2 As Integer
        Dim i3, tSep, tCenter, vSep, x, y, xLen As Single

        '\\ draw grid lines and boxes
        Dim Pen1 As New Pen(ss.gc_GridLine, 1)
        Dim HorIncrement As Single = m_ScaleMax / vDiv
        ' With 12 divisions, 11 horizontal lines run from the left edge to the centre only, across
        ' the half that holds the curves.
        vSep = (gPlotrect.Bottom - gPlotrect.Top) / vDiv
        For i2 = 1 To vDiv - 1
            tSep = vSep * i2 + gPlotrect.Top
            g.DrawLine(Pen1, gPlotrect.Left, tSep, gCenterX, tSep)

        Next i2
        ' Six semicircles, drawn from 270° clockwise through 0° to 90°, lie on the right half;
        ' each radius is vSep times i2, so the rings mark one sixth to six sixths of m_ScaleMax.
        For i2 = 1 To vDiv / 2
            tCenter = vSep * 2 * i2
            g.DrawArc(Pen1, gCenterX - tCenter / 2, gCenterY - tCenter / 2, tCenter, tCenter, 270, 180)
        Next i2
        i3 = 0
        ' Spokes every 10° are measured from straight down. The spoke reaches the frame where its
        ' offset along the edge is half the height times the tangent, obtained here as the square
        ' root of hypotenuse squared minus half height squared. 57.3 converts degrees to radians.
        ' 0° to 40° end on the bottom edge.
        For i2 = 0 To 4
            x = 10 * i2 / 57.3
            y = CSng(gPlotrect.Height / 2.0 / System.Math.Cos(x))
            xLen = CSng(Math.Sqrt((y ^ 2) - (gPlotrect.Height / 2.0) ^ 2))
            g.DrawLine(Pen1, gCenterX, gCenterY, gCenterX + xLen, gPlotrect.Bottom)
            i3 = i3 + 10
        Next i2
        ' Angles 50° to 90° end on the right edge below the centre; the value passed to Cos is the
        ' angle from horizontal, 40° down to 0°.
        For i2 = 5 To 9
            x = (90 - (10 * i2)) / 57.3
            y = CSng(gPlotrect.Height / 2.0 / Math.Cos(x))
            xLen = CSng(Math.Sqrt((y ^ 2) - (gPlotrect.Height / 2.0) ^ 2))
            g.DrawLine(Pen1, gCenterX, gCenterY, gPlotrect.Right, gCenterY + xLen)
            i3 = i3 + 10
        Next i2
        ' Angles 100° to 130° end on the right edge above the centre; Cos gets -10° to -40°, and
        ' the square root keeps the offset positive.
        For i2 = 10 To 13
            x = (90 - (10 * i2)) / 57.3
            y = CSng(gPlotrect.Height / 2.0 / Math.Cos(x))
            xLen = CSng(Math.Sqrt((y ^ 2) - (gPlotrect.Height / 2.0) ^ 2))
            g.DrawLine(Pen1, gCenterX, gCenterY, gPlotrect.Right, gCenterY - xLen)
            i3 = i3 + 10
        Next i2
        ' Angles 140° to 180° end on the top edge; Cos is negative here, but squaring y gives the
        ' offset from 40° down to 0°, so 180° points straight up.
        For i2 = 14 To 18
            x = (10 * i2) / 57.3
            y = CSng(gPlotrect.Height / 2.0 / Math.Cos(x))
            xLen = CSng(Math.Sqrt((y ^ 2) - (gPlotrect.Height / 2.0) ^ 2))
            g.DrawLine(Pen1, gCenterX, gCenterY, gCenterX + xLen, gPlotrect.Top)
            i3 = i3 + 10
        Next i2
        Using framePen As New Pen(ss.Color_Gridline)
            g.DrawRectangle(framePen, gPlotrect)
        End Using

        ' Curves use high-quality smoothing; the cone line and legend switch back to high speed.
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        '\\' make central lines of light distribution curve profile
        MakeData()
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        '\\' draw horizontal axis
        MakeHorAxis()
        ' MakeLegend reads the IsPlotLine flags and gIsVertCone, so it is called only after
        ' MakeData and MakeHorAxis.
        If LegendStyle <> Enums.LegendStyle.None Then MakeLegend()
        Pen1.Dispose()
        g.Dispose()
        Return b

    End Function
    ''' <summary>
    ''' Each selected plane is drawn solid on the right through cCoord. The plane opposite it
    ''' (+180°) is drawn dashed on the left through cCoord2. Without an opposite plane, the same
    ''' plane is mirrored solid on the left.
    ''' </summary>
    Private Sub MakeData()
        Dim i As Integer
        '\\ Plot 0 and 90 if selected

        Dim HorIndex As Integer
        Dim tHor As Integer
        Dim MaxH As Single
        Dim ivOff As Integer

        ' The 90° plane goes in red on the right side and sets flag 1.
        If gdCd90_270 Then
            HorIndex = DC.C.GetHorizontalIndex(90)
            If HorIndex <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                '\\' print
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
                IsPlotLine(1) = True
            End If

            ' 270° is drawn dashed on the left. If only 90° exists, the 90° data is mirrored solid
            ' on the left instead.
            tHor = DC.C.GetHorizontalIndex(270)
            If tHor <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(tHor), DC.C.Candelas(i, tHor))
                Next i
                IsPlotLine(3) = True
            ElseIf HorIndex <> -1 Then
                '\\'  print 
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
                IsPlotLine(1) = True
            End If
        End If

        ' The same pattern in blue for the 0° and 180° planes, using flags 0 and 2; the mirrored
        ' fallback sets no flag.
        If gdCd0_180 Then

            HorIndex = DC.C.GetHorizontalIndex(0)
            If HorIndex <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
                IsPlotLine(0) = True
            End If

            '\\ print 
            tHor = DC.C.GetHorizontalIndex(180)
            If tHor <> -1 Then
                '\\' print dashed
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = dashValues
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(tHor), DC.C.Candelas(i, tHor))
                Next i
                IsPlotLine(2) = True
            ElseIf HorIndex <> -1 Then
                '\\' print  
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
            End If

        End If

        ' The peak plane is the horizontal angle at MaxCdHorIndex; it gets a purple curve only if
        ' no other curve already shows that plane.
        If gShowMaxCA Then
            '\\ plot a line going from center to max point going up
            If (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 0 And gdCd0_180) Or _
               (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 90 And gdCd90_270) Or _
               (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 180 And gdCd0_180) Or _
               (DC.C.Horizontals(DC.C.MaxCdHorIndex) = 270 And gdCd90_270) Or _
               DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser1 Or _
               DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser2 Or _
               DC.C.Horizontals(DC.C.MaxCdHorIndex) = gCdUser3 Then
                ' The peak plane is skipped when it equals a selected 0, 90, 180 or 270 plane, or
                ' a user plane.
                IsPlotLine(4) = False
            Else
                HorIndex = DC.C.MaxCdHorIndex

                '\\' print 
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
                IsPlotLine(4) = True
                ' MaxH keeps the peak plane's index for the user-plane check below; if the peak
                ' plane was not drawn, it stays 0.
                MaxH = HorIndex
            End If

            If IsPlotLine(4) Then
                ' The opposite side uses the plane 180° away, or else the one 90° away. Failing
                ' both, the peak plane is mirrored, but only for single-plane or QUAD_90 data.
                tHor = DC.C.GetHorizontalIndex((DC.C.Horizontals(HorIndex)) + 180)
                If tHor = -1 Then tHor = DC.C.GetHorizontalIndex((DC.C.Horizontals(HorIndex)) + 90)
                If tHor <> -1 Then
                    '\\' print dashed
                    PlotPen.Color = gc_Purple
                    PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                    PlotPen.DashPattern = dashValues
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(tHor), DC.C.Candelas(i, tHor))
                    Next i
                ElseIf HorIndex <> -1 And (DC.C.HorizontalType = HorTypes.SinglePlane Or DC.C.HorizontalType = HorTypes.QUAD_90) Then
                    '\\' print 
                    PlotPen.Color = gc_Purple
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                    Next i
                End If
            End If

        End If

        '\\'  print User Array, if selected
        bColor(0) = gc_Green
        ' User planes take green, orange and gray unless the first two coincide.
        bColor(1) = gc_Orange
        bColor(2) = gc_Gray

        a(0) = gCdUser1
        a(1) = gCdUser2
        a(2) = gCdUser3

        ' When the first two user angles match, only one curve is drawn, in red, and planes 2 and
        ' 3 are cleared. ivOff is still 0 here, so a(ivOff) is the first plane. DrawPlot sets all
        ' three to -1, which makes them equal and sends the call down this branch.
        If a(0) = a(1) And a(0) <> -91.0! Then
            bColor(0) = gc_Red
            a(1) = -91
            a(2) = -91
            ' Example: with a(0) = 45, the 45° plane is drawn solid right; 225° is tried for the
            ' left, then 135°, then 45° mirrored.
            HorIndex = DC.C.GetHorizontalIndex(CSng(a(ivOff)))
            If HorIndex <> -1 Then
                '\\' print 
                PlotPen.Color = Color.Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                Next i
                IsPlotLine(5) = True
            Else
                ' A missing plane is marked -91 so the opposite-side step is skipped.
                a(ivOff) = -91
            End If
            If a(ivOff) <> -91 Then
                tHor = DC.C.GetHorizontalIndex(CSng(a(ivOff)) + 180)
                If tHor = -1 Then tHor = DC.C.GetHorizontalIndex(CSng(a(ivOff)) + 90)
                If tHor <> -1 Then
                    '\\' print dashed
                    PlotPen.Color = Color.Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                    PlotPen.DashPattern = dashValues
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(tHor), DC.C.Candelas(i, tHor))
                    Next i
                ElseIf HorIndex <> -1 Then
                    '\\' print 
                    PlotPen.Color = Color.Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                    Next i
                End If
            End If
        Else
            ' Only non-negative angles are considered; negative values, including the -1 default,
            ' draw nothing.
            For ivOff = 0 To 2
                If a(ivOff) >= 0 Then
                    ' Angles already drawn as fixed planes or as the peak plane are dropped to
                    ' avoid duplicate curves; when the peak plane was not drawn, MaxH is 0 and
                    ' this compares with Horizontals(0).
                    If a(ivOff) = 0 Or a(ivOff) = 90 Or a(ivOff) = 180 Or a(ivOff) = 270 Or a(ivOff) = DC.C.Horizontals(MaxH) Then
                        a(ivOff) = -91
                    Else
                        HorIndex = DC.C.GetHorizontalIndex(CSng(a(ivOff)))
                        If HorIndex <> -1 Then
                            '\\' print 
                            PlotPen.Color = bColor(ivOff)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                            Next i
                            IsPlotLine(5) = True
                        Else
                            a(ivOff) = -91
                        End If
                    End If
                    ' Right-side curve found: draw its opposite side with the same +180°, then
                    ' +90°, then mirror fallback as above.
                    If a(ivOff) <> -91 Then
                        tHor = DC.C.GetHorizontalIndex(CSng(a(ivOff)) + 180)
                        If tHor = -1 Then tHor = DC.C.GetHorizontalIndex(CSng(a(ivOff)) + 90)
                        If tHor <> -1 Then
                            '\\' print dashed
                            PlotPen.Color = bColor(ivOff)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                            PlotPen.DashPattern = dashValues
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals(i), DC.C.Horizontals(tHor), DC.C.Candelas(i, tHor))
                            Next i
                        ElseIf HorIndex <> -1 Then
                            '\\' print 
                            PlotPen.Color = bColor(ivOff)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals(i), DC.C.Horizontals(HorIndex), DC.C.Candelas(i, HorIndex))
                            Next i
                        End If
                    End If
                End If
            Next ivOff
        End If
    End Sub
    ''' <summary>
    ''' Va is the vertical angle in degrees from straight down and CA the candela value; the point
    ''' lies CA * lDiv pixels from the centre.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)

        Dim Rad As Single
        Dim tCoor, x, y As Single

        Rad = CA * lDiv
        tCoor = CSng(Va / 57.3)

        ' y is the downward offset and x the sideways distance, Rad times the sine's magnitude.
        ' Example: Rad 74.75 at 60° gives y 37.4 and x 64.7; past 90° y turns negative, so the
        ' point moves above the centre.
        y = CSng(Rad * Math.Cos(tCoor))
        x = CSng(Math.Sqrt((Rad ^ 2) - (y ^ 2)))
        ' No segment is drawn at Va = 0, so a series starting at 0° begins fresh rather than
        ' joining the previous series' last point.
        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            '\\' only from 270 to 90 (Ha to 180)
            If Ha <= 190 Then

                ' Clamping keeps both ends on the right of the centre line.
                If x <= 0 Then x = 0
                If LastX <= 0 Then LastX = 0
                g.DrawLine(PlotPen, gCenterX + LastX, gCenterY + LastY, gCenterX + x, gCenterY + y)
                If gUseMirror Then g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - x, gCenterY + y)
            End If
        End If
        ' The point is saved even when nothing was drawn, so the next call connects from it.
        LastX = x
        LastY = y

    End Sub
    ''' <summary>
    ''' Same geometry as cCoord, but it draws to the left of the centre line and has no limit on Ha.
    ''' </summary>
    Private Sub cCoord2(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)

        Dim Rad As Single
        Dim tCoor, x, y As Single

        Rad = CA * lDiv
        tCoor = CSng(Va / 57.3)
        y = CSng(Rad * Math.Cos(tCoor))
        x = CSng(Math.Sqrt((Rad ^ 2) - (y ^ 2)))
        ' As in cCoord, a segment needs a positive vertical angle and a non-origin previous point.
        If Va > 0 And (LastX > 0 Or LastY > 0) Then

            If x <= 0 Then x = 0
            If LastX <= 0 Then LastX = 0
            ' Subtracting x mirrors the point across the vertical axis onto the left half.
            g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - x, gCenterY + y)

        End If
        LastX = x
        LastY = y

    End Sub
    ''' <summary>
    ''' Traces the candela at the peak vertical angle against horizontal angle on the left half,
    ''' giving the gray cone curve.
    ''' </summary>
    Private Sub MakeHorAxis()
        Dim ivOff As Integer
        Dim Ha As Single
        Dim CA As Single
        Dim Rad As Single
        Dim SgnY As Integer
        Dim tCoor As Single
        Dim x As Single
        Dim y As Single


            ' Runs only for the ShowVertCone style, for data other than TypeB, and when there is
            ' more than one horizontal plane.
            If gPolarStyle <> PolarPlotStyles.ShowVertCone Or gCoordType = FormatTypes.TypeB Or DC.C.HorizontalCount <= 1 Then Exit Sub

            gIsVertCone = True
            ' Clears the shared previous point left by MakeData so the cone starts from the
            ' centre.
            LastX = 0 : LastY = 0
            Dim conePen As New Pen(gc_Gray)

            For ivOff = 0 To DC.C.HorizontalCount - 1
                Ha = DC.C.Horizontals(ivOff)

                If Ha <= 180 Then

                    ' The column fixed at MaxCdVertIndex gives one candela value per horizontal
                    ' plane.
                    CA = DC.C.Candelas(DC.C.MaxCdVertIndex, ivOff)
                    Rad = CA * lDiv
                    ' Here the horizontal angle plays the part of the polar angle, so 0° points
                    ' down and 180° up.
                    tCoor = CSng(Ha / 57.3)

                    y = CSng(Rad * Math.Cos(tCoor))
                    x = CSng(Math.Sqrt((Rad ^ 2) - (y ^ 2)))
                    If Ha > 0 And Ha <= 180 Then
                        '\\' only from 270 to 90 (Ha to 180)
                        If x <= 0 Then x = 0
                        If LastX <= 0 Then LastX = 0
                        g.DrawLine(conePen, gCenterX - LastX, gCenterY + LastY, gCenterX - x, gCenterY + y)
                    End If
                    LastX = x
                    LastY = y

                End If
            Next ivOff
            conePen.Dispose()
    End Sub


    ''' <summary>
    ''' Draws legend rows below the plot square, a 9-pixel colour swatch followed by text for each
    ''' curve flagged in IsPlotLine.
    ''' </summary>
    Private Function MakeLegend() As Single
        Dim tString As String
        Dim tWidth As Single
        Dim x As Single
        Dim y As Single
        Dim tRect As Rectangle
        Dim TextCenter As Single
        Dim i As Integer
        ' The first row starts 4 pixels under the plot; 0° goes at the left and 90° at the centre.
        TextCenter = gPlotrect.Bottom + 4
        x = gPlotrect.Left
        Dim sBrush As New SolidBrush(gc_Blue)
        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        If m_LegendStyle = Enums.LegendStyle.Full Then

            If IsPlotLine(0) Then
                y = TextCenter
                x = x + 5
                tString = "- 0° H"
                g.FillRectangle(sBrush, x, y, 9, 9)
                ' Text is raised 2 pixels to line up with the 9-pixel swatch.
                g.DrawString(tString, gdLegFont, ss.Brush_Legend, x + 13, y - 2)
            End If
            If IsPlotLine(1) Then
                y = TextCenter
                x = gCenterX
                tString = "- 90° H"
                sBrush.Color = gc_Red
                g.FillRectangle(sBrush, x, y, 9, 9)
                g.DrawString(tString, gdLegFont, ss.Brush_Legend, x + 13, y - 2)
            End If
            If gShowMaxCA Then
                If IsPlotLine(4) Then
                    ' The peak-plane row goes 14 pixels lower and shows its horizontal angle.
                    y = TextCenter + 14
                    x = 5
                    tString = "- Max Cd: " & DC.C.Horizontals(DC.C.MaxCdHorIndex) & DegSymb & " H"
                    sBrush.Color = gc_Purple
                    g.FillRectangle(sBrush, x, y, 9, 9)
                    g.DrawString(tString, gdLegFont, ss.Brush_Legend, x + 13, y - 2)
                End If
            End If

            If gIsVertCone Then
                y = TextCenter + 12
                x = gCenterX + 9
                tString = "- Max Vertical Plane"
                sBrush.Color = gc_Gray
                g.FillRectangle(sBrush, x, y, 9, 9)
                g.DrawString(tString, gdLegFont, ss.Brush_Legend, x + 13, y - 2)
            End If

        ElseIf m_LegendStyle = Enums.LegendStyle.MaxCd Then
            y = TextCenter
            x = 1
            sBrush.Color = gc_Purple
            If gShowMaxCA Then
                If IsPlotLine(4) Then
                End If
            Else
            End If
            ' The compact legend shows only the maximum candela from the original data, rounded by
            ' CInt.
            tString = "Max: " & CInt(DC.MaxCdFromOriginal) & "cd"
            g.DrawString(tString, gdLegFont, ss.Brush_Legend, x, y - 2)
        End If
        Return tWidth
    End Function
    ''' <summary>
    ''' All data and settings go to the base class; DC and the session colours used throughout come
    ''' from there.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)

    End Sub
End Class
