' Renders a polar candela plot of photometric data into a new bitmap. The plot has a square grid
' of half-circle arcs and spokes every 10 degrees over the right half, the curves of the selected
' horizontal planes, and an optional legend strip below. DrawPlot sizes the bitmap and draws the
' grid, then calls MakeData, MakeHorAxis and MakeLegend in that order, all painting through the
' shared Graphics field g. Each plane is traced point by point by cCoord on the right half or
' cCoord2 on the left, joining each point to the one before through the LastX/LastY fields, so
' calls for a plane must follow its vertical angles in order. MakeData records which lines it drew
' in IsPlotLine so that MakeLegend lists only those.
Imports System.Drawing.Drawing2D
Imports PhotometryTELDENO.AppData


''' <summary>
''' Drawing state lives in fields so the helper methods can share it during a DrawPlot call; only
''' what DrawPlot assigns at its start is reset between calls.
''' </summary>
Friend Class clsSimplePolarPlot
    Inherits clsPlot
    Const DegSymb As String = "°"

    '---Local data
    Dim cnt As Int32


#Region " Properties"
    Dim m_ScaleMax As Single
    ''' <summary>
    ''' The initial 307 is replaced on every DrawPlot by the plot width plus the legend height.
    ''' </summary>
    Dim m_Height As Int32 = 307
    Dim m_LegendStyle As Enums.LegendStyle = enums.LegendStyle.Full

#End Region
#Region "Globals"
    ''' <summary>
    ''' Offsets from the plot center of the previous curve point, X sideways and Y downward; cCoord,
    ''' cCoord2 and MakeHorAxis each read and overwrite them, which is how successive points get
    ''' joined.
    ''' </summary>
    Dim LastY As Single, LastX As Single
    Dim gCenterY As Single, gCenterX As Single
    ''' <summary>
    ''' Pixels per candela, chosen so the scale maximum reaches the plot's half-width.
    ''' </summary>
    Dim lDiv As Single
    Dim gShowMaxCA As Boolean
    Dim gPolarStyle As Enums.PolarPlotStyles
    Dim gCoordType As Enums.FormatTypes
    Dim gUseMirror As Boolean
    Dim gIsVertCone As Boolean
    ''' <summary>
    ''' Flags read by MakeLegend: 0 and 1 mark the 0 and 90 degree planes, 2 and 3 the 180 and 270
    ''' planes, 4 the max candela plane and 5 any user plane.
    ''' </summary>
    Dim IsPlotLine(5) As Boolean
    Dim gdCd0_180 As Boolean, gdCd90_270 As Boolean, gdCdMaxHor As Boolean
    ''' <summary>
    ''' User plane angles; DrawPlot sets each to -1 before MakeData runs, and MakeData uses -91 in
    ''' its working copies to mark a line as off.
    ''' </summary>
    Dim gCdUser1 As Single, gCdUser2 As Single
    Dim gCdUser3 As Single, gdShowOnlyUser As Boolean
    Dim gPlotrect As Rectangle  'Global value of the rectangle used for borders

#End Region

    'Global declarations

    Dim g As Graphics  'graphics object for plot

    '--- Variables for the Plot-----
    Private dashValues As Single() = {4.0F, 4.0F}
    ''' <summary>
    ''' One pen serves every data curve; each block in MakeData sets its color and dash style before
    ''' drawing, so a block that left the style alone would inherit the previous one.
    ''' </summary>
    Private PlotPen As Pen = New Drawing.Pen(System.Drawing.Color.Red, 1)   'Make a new pen
    ''' <summary>
    ''' Working copies of the three user angles and their colors, rebuilt by MakeData on each run.
    ''' </summary>
    Dim a(3) As Single
    Dim bColor(3) As System.Drawing.Color

    ''' <summary>
    ''' Hands the data and session settings to clsPlot.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub

    ''' <summary>
    ''' Builds and returns a new bitmap mWidth wide and mWidth plus legend height tall, which the
    ''' caller then owns. It raises an error before drawing when the max candela value is zero,
    ''' because the pixels-per-candela factor divides by it. Example: PlotWidth 300, Full legend and
    ''' a 12-pixel font give 300 by 326.
    ''' </summary>
    Function DrawPlot(ByVal LegendStyle As Enums.LegendStyle, ByVal BackColor As Color, ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, _
            ByVal Cd90_270 As Boolean, ByVal PlotWidth As Int32) As Image
        Dim tmpImage As Bitmap = New Bitmap(100, 100)
        Dim bmp As Bitmap
        Dim FramePlotArea As Rectangle
        Dim LinePen As Pen
        Dim PlotHeight As Int32, LegendHeight As Int32
        Dim X As Single, Y As Single
        Dim LinePenPts() As PointF
        Dim VertGridLines As Single, VertGridDivs As Single
        Dim HorGridLines As Int32, HorGridDivs As Single
        Dim HorGridLinePen As Pen
        Dim VertGridLineSpacing As Single
        Dim HorGridLineSpacing As Single
        Dim i As Int32
        Dim SF As StringFormat

        Dim iCount As Int32, HGridCount As Int32

        Dim DiameterGrid As Int32
        Dim rangeGrid As Int32

        Static XGridLineTot As Single
        Dim HPlane As Single
        Dim newx As Single
        Dim cosval As Double

        Static LastX As Single
        Static lastY As Single

        ' A throwaway 100 by 100 bitmap supplies a Graphics until the real size is known; both are
        ' disposed once bmp exists.
        g = Graphics.FromImage(tmpImage)   '---Make an instance of the plot class
        '---Read global data into the local structure
        gCoordType = DC.PhotometryType
        gShowMaxCA = CdMaxHor
        gdCd0_180 = Cd0_180
        gdCd90_270 = Cd90_270
        m_LegendStyle = LegendStyle
        m_ScaleMax = DC.C.MaxCdValue
        mWidth = PlotWidth 'Width
        ' Resetting the user angles and IsPlotLine means every call starts with no user planes and
        ' an empty legend set.
        gCdUser1 = -1
        gCdUser2 = -1
        gCdUser3 = -1
        Array.Clear(IsPlotLine, 0, IsPlotLine.Length)

        If m_ScaleMax = 0 Then
            Err.Raise(vbObjectError, "ScaleMax", "Plot scale max cannot equal zero")
        End If

        'Compute the height of the plot plus the legend
        PlotHeight = 0
        LegendHeight = 0
        If LegendStyle = Enums.LegendStyle.Full Then LegendHeight = (gdLegFont.Height * 2) + 2
        If LegendStyle = Enums.LegendStyle.MaxCd Then LegendHeight = gdLegFont.Height + 2
        ' PlotHeight is 0, so the plot square takes the full width and the legend sits directly
        ' beneath it.
        m_Height = PlotHeight + mWidth + LegendHeight

        'Setup rectangles for the plot areas
        FramePlotArea = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        bmp = New Bitmap(mWidth, m_Height)
        g.Dispose()
        tmpImage.Dispose()
        g = Graphics.FromImage(bmp)

        'smoothing and Draw Quality settings for the graphics object
        SetDrawQuality(g)

        g.Clear(Color.White)  'Erases the image and sets the background color

        SF = New StringFormat()
        SF.FormatFlags = StringFormatFlags.DirectionRightToLeft
        SF.Alignment = StringAlignment.Near

        ' The plot square has side mWidth - 1, taken from FramePlotArea's width, so the frame fits
        ' inside the bitmap.
        gPlotrect = New Rectangle(FramePlotArea.X, PlotHeight, FramePlotArea.Width, FramePlotArea.Width)
        gCenterX = CSng(gPlotrect.Width / 2 + gPlotrect.Left)
        gCenterY = CSng(gPlotrect.Height / 2 + gPlotrect.Top)
        ' Worked: mWidth 300 gives a 299-pixel square with its center at 149.5; with a scale max
        ' of 1000 cd, lDiv is 0.1495 px per cd, so 1000 cd lands on the frame edge.
        lDiv = CSng(gPlotrect.Width / 2 / m_ScaleMax)

        'Get the number of grid lines for each axis
        VertGridLines = 12

        'Draw the vertical grid lines & scale factors for each
        LinePen = New Pen(ss.gc_GridLine, 1)
        VertGridDivs = m_ScaleMax / VertGridLines
        ' Twelve equal bands over the height; the 11 inner horizontal lines run only from the left
        ' edge to the center, leaving the right half to the arcs.
        VertGridLineSpacing = (gPlotrect.Bottom - gPlotrect.Top) / VertGridLines
        For i = 1 To VertGridLines - 1
            Y = (VertGridLineSpacing * i) + gPlotrect.Top
            g.DrawLine(LinePen, gPlotrect.Left, Y, gCenterX, Y)
        Next i
        'figure the height of the arc
        Dim ArcHeight As Single
        Dim ArcY, ArcX As Single
        Dim tmp As Int32 = CInt(VertGridLines / 2)
        ' Six half circles with diameter 2*i bands, starting at 270 degrees and sweeping 180
        ' clockwise in GDI+ terms, which is the right half from top through right to bottom; the
        ' sixth touches the frame top and bottom.
        For i = 1 To tmp
            ArcHeight = ((i * 2) * VertGridLineSpacing)
            g.DrawArc(LinePen, gCenterX - (ArcHeight / 2), gCenterY - (ArcHeight / 2), ArcHeight, ArcHeight, 270, 180)
        Next

        '----------Draw the reference lines-----------

        '-----Vertical Lines----
        Dim XRef2, YRef2 As Single, YRefEnd As Single
        Dim j As Int32, xtot As Single
        Dim RefAngle As Single
        Dim RefAngleRad As Single

        'top half
        xtot = 0
        ' Spokes leave the center every 10 degrees, with 0 meaning straight down. YRefEnd is the
        ' hypotenuse to the frame edge, so XRef2 is half the height times the absolute tangent,
        ' the distance along that edge. This loop covers 0 to 40 degrees and ends on the bottom
        ' edge; 30 degrees with half height 149.5 ends 86.3 px right of center.
        For j = 0 To 4
            RefAngle = (j * 10) / 57.3
            YRefEnd = (gPlotrect.Height / 2) / Math.Cos(RefAngle)  'center to top of plot
            XRef2 = CSng(Math.Sqrt((YRefEnd ^ 2) - ((gPlotrect.Height / 2) ^ 2)))
            g.DrawLine(LinePen, gCenterX, gCenterY, gCenterX + XRef2, gPlotrect.Bottom)
            xtot = xtot + 10
        Next

        'bottom half right
        For j = 5 To 9
            ' 50 to 90 degrees: the angle is now measured from the horizontal (40 down to 0), and
            ' the spoke ends on the right edge, XRef2 below center.
            RefAngle = ((90 - (j * 10)) / 57.3)
            YRefEnd = (gPlotrect.Height / 2) / Math.Cos(RefAngle)  'center to top of plot
            XRef2 = CSng(Math.Sqrt((YRefEnd ^ 2) - ((gPlotrect.Height / 2) ^ 2)))
            g.DrawLine(LinePen, gCenterX, gCenterY, gPlotrect.Right, gCenterY + XRef2)
            xtot = xtot + 10
        Next

        'bottom half left
        For j = 10 To 13
            ' 100 to 130 degrees: the angle goes negative, but the square root still yields a
            ' positive XRef2, which is subtracted so the spoke ends on the right edge above
            ' center.
            RefAngle = ((90 - (j * 10)) / 57.3)
            YRefEnd = (gPlotrect.Height / 2) / Math.Cos(RefAngle)  'center to top of plot
            XRef2 = CSng(Math.Sqrt((YRefEnd ^ 2) - ((gPlotrect.Height / 2) ^ 2)))
            g.DrawLine(LinePen, gCenterX, gCenterY, gPlotrect.Right, gCenterY - XRef2)
            xtot = xtot + 10
        Next

        'bottom half
        For j = 14 To 18
            ' 140 to 180 degrees, ending on the top edge; the cosine is negative, but squaring
            ' drops the sign, so 140 degrees gives 149.5 times tan 40, about 125.4 px right of
            ' center.
            RefAngle = (j * 10) / 57.3
            YRefEnd = (gPlotrect.Height / 2) / Math.Cos(RefAngle)  'center to top of plot
            XRef2 = CSng(Math.Sqrt((YRefEnd ^ 2) - ((gPlotrect.Height / 2) ^ 2)))
            g.DrawLine(LinePen, gCenterX, gCenterY, gCenterX + XRef2, gPlotrect.Top)
            xtot = xtot + 10
        Next

        Using framePen As New Pen(ss.Color_Gridline)
            g.DrawRectangle(framePen, gPlotrect)
        End Using

        '-------Put the data on the chart-----
        g.SmoothingMode = SmoothingMode.HighQuality

        ' Data curves get high-quality smoothing; the cone curve and the legend drawn after them
        ' use high speed.
        MakeData()
        g.SmoothingMode = SmoothingMode.HighSpeed
        MakeHorAxis()
        If LegendStyle <> Enums.LegendStyle.None Then
            MakeLegend()
        End If
        LinePen.Dispose()
        g.Dispose()

        ' g is disposed above, but bmp stays open and passes to the caller.
        DrawPlot = bmp


    End Function
    ''' <summary>
    ''' Draws the chosen planes in a fixed order: 90/270 in red, 0/180 in blue, the max candela
    ''' plane in purple, then the user planes. Each plane goes on the right with cCoord and its
    ''' opposite on the left, dashed, with cCoord2; when the opposite plane is absent, the same
    ''' plane is mirrored solid. A plane that GetHorizontalIndex cannot find (-1) is skipped.
    ''' </summary>
    Private Sub MakeData()
        'For each horizontal axis with data in it, draw the verticals
        Dim i As Int32, iHor As Int32, iHor2 As Int32
        Dim CurrentHor As Single
        Dim CoeffHor As Single
        'Handle max CA and user lines and check if any are duplicates
        Dim tmp As Single
        Dim j As Int32

        If gdCd90_270 Then
            iHor = DC.C.GetHorizontalIndex(90)
            If iHor <> -1 Then
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next
                IsPlotLine(1) = True
            End If
            iHor2 = DC.C.GetHorizontalIndex(270)
            If iHor2 <> -1 Then
                PlotPen.Color = gc_Red
                ' The 4-on, 4-off dash pattern marks the opposite-half plane.
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = Me.dashValues
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor2), DC.C.Candelas.Value(i, iHor2))
                Next
                IsPlotLine(3) = True

            ElseIf iHor <> -1 Then    'If 270 not present, then mirror the 90 line
                PlotPen.Color = gc_Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next
                IsPlotLine(1) = True
            End If

        End If
        If gdCd0_180 Then
            iHor = DC.C.GetHorizontalIndex(0)
            If iHor <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next
                IsPlotLine(0) = True
            End If
            iHor2 = DC.C.GetHorizontalIndex(180)
            If iHor2 <> -1 Then
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                PlotPen.DashPattern = Me.dashValues
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor2), DC.C.Candelas.Value(i, iHor2))
                Next
                IsPlotLine(2) = True
            ElseIf iHor <> -1 Then    'If 180 not present, then mirror the 0 line
                PlotPen.Color = gc_Blue
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next

            End If

        End If
        ' The max candela plane is skipped when it coincides with a plane already chosen: 0 or 180
        ' with the blue pair on, 90 or 270 with the red pair on, or any user angle. IsPlotLine(4)
        ' then stays false and the legend leaves it out.
        If gShowMaxCA Then
            'See if the Max CA line falls on top of Another Line

            'See if the CA falls on top of a selected 0, 90, 180 or 270 plane or a user plane
            'If so, do not plot it.

            If (DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = 0 And gdCd0_180) Or (DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = 90 And gdCd90_270) Or _
               (DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = 180 And gdCd0_180) Or (DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = 270 And gdCd90_270) Or _
                DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = gCdUser1 Or DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = gCdUser2 Or _
                DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) = gCdUser3 Then
                IsPlotLine(4) = False
            Else
                iHor = DC.C.MaxCdHorIndex
                PlotPen.Color = gc_Purple
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next
                ' cCoord draws no plane above 190 degrees, so such a max plane is not listed.
                IsPlotLine(4) = (DC.C.Horizontals.Value(iHor) <= 190)
                ' CurrentHor keeps the max plane's index for the user-plane checks below; when the
                ' max plane is not drawn it stays 0, the first horizontal.
                CurrentHor = CSng(iHor)
            End If

            If IsPlotLine(4) = True Then

                'See if the line falls on top of the line that we just drew
                iHor2 = DC.C.GetHorizontalIndex(DC.C.Horizontals.Value(iHor) + 180)
                ' The partner half is looked up at angle plus 180, then at plus 90; a max plane at
                ' 30 pairs with 210, or with 120 when 210 is absent.
                If iHor2 = -1 Then iHor2 = DC.C.GetHorizontalIndex(DC.C.Horizontals.Value(iHor) + 90)
                If iHor2 <> -1 Then
                    PlotPen.Color = gc_Purple
                    PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                    PlotPen.DashPattern = Me.dashValues
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor2), DC.C.Candelas.Value(i, iHor2))
                    Next
                ElseIf iHor <> -1 And (DC.C.HorizontalType = Enums.HorTypes.SinglePlane Or DC.C.HorizontalType = Enums.HorTypes.QUAD_90) Then
                    ' With no partner plane, mirroring happens only for the SinglePlane and
                    ' QUAD_90 horizontal types; other layouts leave the left half empty for this
                    ' line.
                    PlotPen.Color = gc_Purple
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                    Next
                End If
            End If
        End If

        'Handle the user lines and check for duplicates
        bColor(0) = gc_Green
        bColor(1) = gc_Orange
        bColor(2) = gc_Gray
        a(0) = gCdUser1
        a(1) = gCdUser2
        a(2) = gCdUser3
        ' When the first two user angles match and are not the -91 off marker, only one line is
        ' drawn, in red, and the second and third are switched off. j is still 0 here, so a(j) is
        ' the first angle. DrawPlot's -1 defaults make the first two equal, so its calls take this
        ' branch.
        If a(0) = a(1) And a(0) <> -91 Then
            bColor(0) = gc_Red
            a(1) = -91
            a(2) = -91
            iHor = DC.C.GetHorizontalIndex(a(j))
            If iHor <> -1 Then

                PlotPen.Color = System.Drawing.Color.Red
                PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                For i = 0 To DC.C.VerticalCount - 1
                    cCoord(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                Next
                IsPlotLine(5) = True
            Else
                a(j) = -91   'turn off no good line
            End If
            'See if the line falls on top of the line that we just drew
            If a(j) <> -91 Then
                iHor2 = DC.C.GetHorizontalIndex(a(j) + 180)
                If iHor2 = -1 Then iHor2 = DC.C.GetHorizontalIndex(a(j) + 90)
                If iHor2 <> -1 Then
                    PlotPen.Color = System.Drawing.Color.Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                    PlotPen.DashPattern = Me.dashValues
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor2), DC.C.Candelas.Value(i, iHor2))
                    Next
                ElseIf iHor <> -1 Then
                    PlotPen.Color = System.Drawing.Color.Red
                    PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                    For i = 0 To DC.C.VerticalCount - 1
                        cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                    Next
                End If
            End If
        Else
            ' Each user angle of 0 or more is drawn in its own color unless it equals 0, 90, 180,
            ' 270 or the max plane's angle, which are left to the earlier blocks; those, and
            ' angles with no matching plane, are set to -91.
            For j = 0 To 2
                If a(j) >= 0 Then
                    If a(j) = 0 Or a(j) = 90 Or _
                       a(j) = 180 Or a(j) = 270 Or _
                        a(j) = DC.C.Horizontals(CInt(CurrentHor)) Then
                        a(j) = -91
                    Else
                        iHor = DC.C.GetHorizontalIndex(a(j))
                        If iHor <> -1 Then
                            PlotPen.Color = bColor(j)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                            Next
                            IsPlotLine(5) = True
                        Else
                            a(j) = -91   'turn off no good line
                        End If
                    End If
                    'See if the line falls on top of the line that we just drew
                    If a(j) <> -91 Then
                        iHor2 = DC.C.GetHorizontalIndex(a(j) + 180)
                        If iHor2 = -1 Then iHor2 = DC.C.GetHorizontalIndex(a(j) + 90)
                        If iHor2 <> -1 Then
                            PlotPen.Color = bColor(j)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Custom
                            PlotPen.DashPattern = Me.dashValues
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor2), DC.C.Candelas.Value(i, iHor2))
                            Next
                        ElseIf iHor <> -1 Then
                            PlotPen.Color = bColor(j)
                            PlotPen.DashStyle = Drawing2D.DashStyle.Solid
                            For i = 0 To DC.C.VerticalCount - 1
                                cCoord2(DC.C.Verticals.Value(i), DC.C.Horizontals.Value(iHor), DC.C.Candelas.Value(i, iHor))
                            Next
                        End If
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Turns one vertical angle and candela value into a point on the right half and joins it to
    ''' the previous point. vDist is the radius in pixels, vcos the downward offset (0 degrees
    ''' points straight down) and vSin the sideways offset, taken by square root so it is not
    ''' negative. Example: 500 cd with lDiv 0.1495 at 60 degrees gives radius 74.75, placing the
    ''' point 37.4 px down and 64.7 px right of center.
    ''' </summary>
    Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        '('Polar Coordinates
        '       for every angle (Va) move out and down
        Dim angle As Single
        Dim XBound As Single
        Dim YBound As Single
        Dim LastAngle As Single  'Negative last angle means positive sin value
        Dim vrad As Single
        Dim vcos As Single
        Dim vSin As Single
        Dim vDist As Single
        Dim CdDist As Single
        Dim YMax As Single  'Only sets to zero, not negative
        Dim XMax As Single

        vDist = CA * lDiv
        vrad = Va / 57.3
        vcos = vDist * Math.Cos(vrad)
        vSin = Math.Sqrt((vDist ^ 2) - (vcos ^ 2))

        ' Nothing is drawn at vertical 0, or when the previous point is neither right of nor below
        ' the center. A plane starting at 0 degrees therefore only seeds LastX/LastY, while a
        ' plane starting above 0 is joined to the point the previous curve left.
        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            ' Planes above 190 degrees draw nothing on the right half, though their points still
            ' update LastX/LastY.
            If Ha <= 190 Then
                If vSin <= 0 Then vSin = 0
                ' In this single-line If, both the clamp and XMax = 0 run only when LastX is not
                ' positive.
                If LastX <= 0 Then LastX = 0 : XMax = 0
                g.DrawLine(PlotPen, gCenterX + LastX, gCenterY + LastY, gCenterX + vSin, gCenterY + vcos)
                ' When gUseMirror is true, the same segment is repeated on the left half.
                If gUseMirror Then
                    'Still use the old LastY/LastX to catch the midpoint
                    g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - vSin, gCenterY + vcos)
                End If
            End If
        End If

        ' The point is stored even when nothing was drawn, so the next call starts from it.
        LastX = vSin
        LastY = vcos

    End Sub
    ''' <summary>
    ''' Uses the same conversion as cCoord but plots on the left half (center X minus the offset)
    ''' and applies no horizontal-angle limit. It shares LastX/LastY with cCoord, so the first
    ''' vertical of each plane seeds the start point in the same way.
    ''' </summary>
    Private Sub cCoord2(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
        '('Polar Coordinates
        '       for every angle (Va) move out and down
        Dim angle As Single
        Dim XBound As Single
        Dim YBound As Single
        Dim LastAngle As Single  'Negative last angle means positive sin value
        Dim vrad As Single
        Dim vcos As Single
        Dim vSin As Single
        Dim vDist As Single
        Dim CdDist As Single
        Dim YMax As Single  'Only sets to zero, not negative
        Dim XMax As Single
        Static i As Int32

        vDist = CA * lDiv
        vrad = Va / 57.3
        vcos = vDist * Math.Cos(vrad)
        vSin = Math.Sqrt((vDist ^ 2) - (vcos ^ 2))

        If Va > 0 And (LastX > 0 Or LastY > 0) Then
            If vSin <= 0 Then vSin = 0
            If LastX <= 0 Then LastX = 0 : XMax = 0
            g.DrawLine(PlotPen, gCenterX - LastX, gCenterY + LastY, gCenterX - vSin, gCenterY + vcos)
        End If
        LastX = vSin
        LastY = vcos
    End Sub

    ''' <summary>
    ''' Draws a gray curve on the left half only with the ShowVertCone style, data other than Type B
    ''' and more than one horizontal plane. The curve spans horizontal angles 0 to 180, using each
    ''' plane's candela at the vertical index of maximum candela, with the horizontal angle as the
    ''' polar angle. It resets LastX/LastY so the curve does not join the last data curve, and sets
    ''' gIsVertCone so the legend adds its entry.
    ''' </summary>
    Private Sub MakeHorAxis()

        'Draw the max vertical plane if in polar style plot
        If gPolarStyle = Enums.PolarPlotStyles.ShowVertCone Then
            If gCoordType <> Enums.FormatTypes.TypeB Then  'Can't do this for type B or there is no data!
                If DC.C.HorizontalCount > 1 Then  'Is 4-way data
                    Dim vHA, vHA1, vHA2 As Single
                    Dim LastAngle As Single  'Negative last angle means positive sin value
                    Dim vrad As Single
                    Dim vcos As Single
                    Dim vSin As Single
                    Dim vDist As Single
                    Dim CdDist As Single
                    Dim YMax As Single
                    Dim XMax As Single  'Only sets to zero, not negative
                    Dim LineColor As Color
                    Dim XBound As Single
                    Dim VertIndex As Int32
                    Dim j As Int32
                    Dim PlotPen As Pen
                    Dim i As Int32

                    gIsVertCone = True
                    LastX = 0
                    LastY = 0
                    Dim conePen As New Pen(gc_Gray)
                    For i = 0 To DC.C.HorizontalCount - 1
                        vHA = DC.C.Horizontals.Value(i)
                        ' Planes above 180 degrees are skipped entirely and do not move the start
                        ' point.
                        If vHA <= 180 Then
                            VertIndex = CInt(DC.C.MaxCdVertIndex)
                            vDist = DC.C.Candelas.Value(VertIndex, i) * lDiv
                            vrad = vHA / 57.3
                            vcos = vDist * Math.Cos(vrad)
                            vSin = Math.Sqrt((vDist ^ 2) - (vcos ^ 2))

                            ' The 0 degree plane only seeds the start point.
                            If vHA > 0 And vHA <= 180 Then 'No line at zero
                                If vSin <= 0 Then vSin = 0
                                If LastX <= 0 Then LastX = 0 : XMax = 0
                                g.DrawLine(conePen, gCenterX - LastX, gCenterY + LastY, gCenterX - vSin, gCenterY + vcos)
                            End If

                            LastX = vSin
                            LastY = vcos
                        End If
                    Next
                    conePen.Dispose()

                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the legend strip under the plot square from IsPlotLine, gShowMaxCA and gIsVertCone,
    ''' so it must run after MakeData and MakeHorAxis. Full style places colored 9-pixel squares
    ''' with labels in two rows; MaxCd style writes a single line with the max candela value. The
    ''' second-row offsets are fixed pixels (14 and 12), while DrawPlot sized the strip from
    ''' gdLegFont.Height.
    ''' </summary>
    Private Function MakeLegend() As Single
        Dim Y, X, XOld As Single
        Dim LegendTop As Single, LegendLeft As Single
        Dim Txt As String
        Dim Brush As New SolidBrush(gc_Blue)
        Dim TotalNamesWidth As Single
        Dim cntNamesWidth As Single, cntName As Int32
        Dim StringX As Single
        Dim CurrentDescString As String
        Dim TxtX As Single
        Dim NameX(), TextWidth(), LineX(), names() As Single
        Dim NameString() As String
        Dim ColorDraw() As String
        Dim NameCount As Int32
        Dim TextWidthTot As Single
        Dim CloneBrush As Drawing2D.PathGradientBrush
        Dim CloneBrush2A As LinearGradientBrush
        Dim CloneBrushC As LinearGradientBrush
        Dim CloneBrush4A As LinearGradientBrush
        Dim i As Int32
        Dim arrow1(), arrow2() As Point
        Dim arrowLine As GraphicsPath
        Dim TestStringSizeBrush As Brush
        Dim TestStringSize As SizeF


        ' Four pixels of gap below the frame.
        LegendTop = gPlotrect.Bottom + 4  'Plus a little bit
        LegendLeft = gPlotrect.Left

        'Always draw angle lines first --------------------
        PlotPen.Color = gc_Red
        PlotPen.DashStyle = Drawing2D.DashStyle.Solid
        If m_LegendStyle = Enums.LegendStyle.Full Then

            'Draw 0 if drawn
            If IsPlotLine(0) Then
                Y = LegendTop
                X = LegendLeft + 5
                Txt = "- 0°" & " H"
                g.FillRectangle(Brush, X, Y, 9, 9)
                ' Labels sit 13 px right of their square and 2 px higher so the text lines up with
                ' it.
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X + 13, Y - 2)
            End If

            'Draw 90 if drawn
            If IsPlotLine(1) Then
                Y = LegendTop
                X = gCenterX
                Txt = "- 90°" & " H"
                Brush.Color = gc_Red
                g.FillRectangle(Brush, X, Y, 9, 9)
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X + 13, Y - 2)
            End If

            If gShowMaxCA And IsPlotLine(4) Then
                Y = LegendTop + 14
                X = 5
                ' The label takes its angle from the max candela plane, e.g. "- Max Cd: 45° H".
                Txt = "- Max Cd: " & DC.C.Horizontals.Value(CInt(DC.C.MaxCdHorIndex)) & "° H"
                Brush.Color = gc_Purple
                g.FillRectangle(Brush, X, Y, 9, 9)
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X + 13, Y - 2)
            End If
            ' gIsVertCone is set only by MakeHorAxis.
            If gIsVertCone Then
                Y = LegendTop + 12
                X = gCenterX + 9
                Txt = "- Max Vertical Plane"
                Brush.Color = gc_Gray
                g.FillRectangle(Brush, X, Y, 9, 9)
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X + 13, Y - 2)
            End If

        ElseIf m_LegendStyle = Enums.LegendStyle.MaxCd Then
            Y = LegendTop
            X = 1
            ' CInt rounds the max candela to a whole number, to nearest with ties to even, so
            ' 1234.5 becomes 1234.
            Txt = "Max: " & CInt(DC.MaxCdFromOriginal) & "cd"
            Brush.Color = gc_Purple
            If gShowMaxCA And IsPlotLine(4) Then
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X, Y - 2)
            Else
                g.DrawString(Txt, gdLegFont, ss.Brush_Legend, X, Y - 2)
            End If
        End If

        ' The brush is the only drawing resource this method creates.
        Brush.Dispose()

    End Function

End Class
