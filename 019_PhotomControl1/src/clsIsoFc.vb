' Renders an isofootcandle or isolux plot as a bitmap. The ground under a luminaire, out to a
' chosen number of mounting heights on each side, is divided into a 260 by 260 cell grid.
' Illuminance is computed per cell from the candela values read through DC.C, then drawn as a
' grid, optional gray shading, contour points, a 50%-of-maximum-candela outline, a max candela
' marker, roadway bands and a legend. DrawPlot is the entry point: it sets the shared fields and
' the Graphics object g, calls DeterminePlots to parse contour levels and Load_C_Data to fill
' cDataTable and cDataTableCD, then calls the drawing helpers that read those tables. The helpers
' draw through g and the cell-to-pixel mapping of gPlotrect, so they only work while DrawPlot
' holds an open g and after Load_C_Data has run.
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Class clsIsoFC 'Isofootcandle Plot
    Inherits clsPlot


#Region "Local Variables"
    ''' <summary>
    ''' Contour levels parsed by DeterminePlots in list order; slot z pairs with PlotColor(z), and
    ''' slots holding zero are left out of the legend.
    ''' </summary>
    Private PlotVal(9) As Single
    Private PlotColor(9) As Color
    ''' <summary>
    ''' Number of parsed levels, capped at 8; PlotVal(PlotCount - 1) is the level Load_C_Data tries
    ''' to reach when lowering the mount height.
    ''' </summary>
    Private PlotCount As Integer

    Private gMyScaleMax As Single
    ''' <summary>
    ''' Largest interpolated candela seen in Load_C_Data, with the grid column (H) and row (V) of
    ''' the cell where it occurred; DrawPlot places the max candela marker from that column and row,
    ''' and a zero in either turns the marker off.
    ''' </summary>
    Private gMaxCD, gMaxCDH, gMaxCDV As Single
    ''' <summary>
    ''' Highest illuminance over all computed cells; it scales the gray shading and is checked
    ''' against the last contour level.
    ''' </summary>
    Private gMaxFc As Single
    ''' <summary>
    ''' Illuminance per grid cell indexed (row, column), sized gdScale + 2 each way so that
    ''' neighbour lookups at index gdScale stay in range; cells that are never computed stay 0.
    ''' </summary>
    Private cDataTable(0, 0) As Single
    ''' <summary>
    ''' Mask of the same shape, holding 1 where the interpolated candela is at least gdCD50Percent;
    ''' MakeHalfCDLines traces the boundary between 1 and 0.
    ''' </summary>
    Private cDataTableCD(0, 0) As Single
    ''' <summary>
    ''' Cells per side of the grid, set to 260 by DrawPlot, with cell gdScale / 2 = 130 at the
    ''' luminaire.
    ''' </summary>
    Private gdScale As Integer
    Private gdWidth As Single
    Private gdUseRoadway As Boolean
    Private gUserPlot As Single
    Private _ShowLinearShade As Boolean
    Private _MaxCdLine As Boolean
    Private _PlotHalfCdLine As Boolean
    Private _ShowISOLines As Boolean

    Private gdScaleWidth As Single

    Private gMirrorType As Integer
    Private gdMH, gdMHScale, gdLLF As Single
    ''' <summary>
    ''' Mounting heights from the centre to each plot edge; forced to 6 when the roadway overlay is
    ''' shown.
    ''' </summary>
    Private gdGridWidthINT As Integer
    Private gdPlotLines As String

    Private gCenterY, gCenterX, gScaleMax As Single
    ''' <summary>
    ''' WidthInt and HeightInt bound the columns and rows Load_C_Data computes before mirroring.
    ''' </summary>
    Private m_Height, WidthInt, HeightInt As Integer
    ''' <summary>
    ''' Half of the DC.C.Candelas entry at the maximum indices; this is the threshold for the 50%
    ''' candela outline.
    ''' </summary>
    Private gdCD50Percent As Single

    Private gPlotrect As Rectangle
    ''' <summary>
    ''' Drawing surface shared by every Make method; it is created and disposed inside DrawPlot.
    ''' </summary>
    Private g As Graphics
    Private gTextFormat As New StringFormat
    Private _RoadTextColor As Color
    Private _CDTraceColor As Color = Color.Black
    Private gdIsCdTrace As Boolean
    Private _RoadwayTextColor As Color = Color.Black
    Private _RoadwayBrush As SolidBrush

    Private gTiltAngle As Single = 15
    ''' <summary>
    ''' Shared dashed pen whose colour and pattern are reassigned by the roadway drawing, the legend
    ''' and MakeTraceLine, so each user sets its own colour before drawing.
    ''' </summary>
    Private DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))


    Private dashValues() As Single = {3, 3}
    Private _bColor As bColor
    Public Enum bColor
        White
        Black
    End Enum
#End Region

#Region "Public Methods"


    ''' <summary>
    ''' Draws the title centred across Width. It tries sizes from the title font size minus 3 down
    ''' to 1, keeping the font's bold or regular style, and uses the first size that fits; the
    ''' returned rectangle is the title band. An empty title or "none" in any letter case draws
    ''' nothing and returns a 1 by 1 rectangle.
    ''' </summary>
    Public Function MakeTitle(ByVal title As String, ByVal Width As Integer, ByVal g As Graphics) As RectangleF
        If String.IsNullOrEmpty(title) OrElse _
            title.ToLower = "none" Then Return New RectangleF(1, 1, 1, 1)

        Dim fmt As New StringFormat
        fmt.Alignment = StringAlignment.Center

        ' With a 12 point title font the loop tries 9, 8, 7 and so on; a title still wider than
        ' Width at size 1 is not drawn.
        For i As Integer = CInt(gdTitleFont.Size - 3) To 1 Step -1
            Dim fstyle As FontStyle = FontStyle.Bold
            If Not gdTitleFont.Bold Then fstyle = FontStyle.Regular
            Using fnt As New Font(gdTitleFont.FontFamily, i, fstyle)
                Dim sz As SizeF
                sz = g.MeasureString(title, fnt)
                If sz.Width < Width Then
                    Dim InfoBox As New RectangleF(1, 1, Width, sz.Height)
                    Using br As New SolidBrush(ss.Color_TextTitle)
                        g.DrawString(title, fnt, br, InfoBox, fmt)
                    End Using
                    Return InfoBox
                End If
            End Using
        Next

    End Function

    ''' <summary>
    ''' Builds the whole plot image. It fixes the grid size and symmetry bounds, lays out the plot
    ''' square and fills the tables through DeterminePlots and Load_C_Data. It then draws shading,
    ''' grid, roadway overlay, contours, 50% outline, max candela marker, street labels and legend
    ''' in that order, so later layers paint over earlier ones. MyTitle is ByRef and receives the
    ''' default title when it comes in empty.
    ''' </summary>
    Public Function DrawPlot(ByRef MyTitle As String, ByRef MH As Single, ByRef GridWidthINT As Integer, _
                            ByRef PlotLines As String, ByRef ShowISOLines As Boolean, _
                            ByRef ShowLinearShade As Boolean, _
                        ByRef ShowRoadway As Boolean, ByVal LLF As Single, _
                        ByVal ShadeColorINT As bColor, _
                        ByVal ShowMaxCd As Boolean, ByVal PlotHalfCdLine As Boolean) As Image

        Dim GridColor As Color = ss.Color_Border

        If Not mShowTicks Then m_Height = mWidth

        _ShowLinearShade = ShowLinearShade
        gdScale = 260
        _bColor = ShadeColorINT
        _PlotHalfCdLine = PlotHalfCdLine

        ' Quad symmetric data needs only one quarter computed (130 by 130 cells) and symmetric
        ' data one half (130 columns by 260 rows); Load_C_Data mirrors the rest.
        If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
            WidthInt = CInt(gdScale / 2)
            HeightInt = CInt(gdScale / 2)
        ElseIf DC.Symmetry = Enums.Symmetry.Symmetrical Then
            WidthInt = CInt(gdScale / 2)
            HeightInt = gdScale
        Else
            WidthInt = gdScale
            HeightInt = gdScale
        End If

        _ShowISOLines = ShowISOLines
        gdLLF = LLF
        gdMHScale = MH
        ' gdMH is the mount height divided by DistMult and is the value the cell geometry uses;
        ' gdMHScale keeps the undivided value for the legend caption.
        gdMH = MH / DistMult
        gdPlotLines = PlotLines
        _MaxCdLine = ShowMaxCd
        gdUseRoadway = ShowRoadway

        ' The roadway overlay is dropped on images narrower than 150 pixels.
        If mWidth < 150 Then gdUseRoadway = False

        If Not mWidth > 0 Then mWidth = 290

        If ShowRoadway Then 'Throw off legend, but shoudl be able to run all ISO plots
            gdWidth = gdMH * 6
            gdGridWidthINT = 6
            PlotHalfCdLine = True
        Else
            gdGridWidthINT = GridWidthINT
            gdWidth = gdMH * gdGridWidthINT
        End If
        gdCD50Percent = CSng(DC.C.Candelas(DC.C.MaxCdVertIndex, DC.C.MaxCdHorIndex) * 0.5)
        _RoadwayBrush = New SolidBrush(ss.Color_TextLegend)
        _RoadTextColor = ss.Color_TextData

        ' The tables are resized on each call, which also clears them to zero.
        ReDim cDataTable(gdScale + 1, gdScale + 1)
        ReDim cDataTableCD(gdScale + 1, gdScale + 1)

        If MyTitle = "" Then
            If IllumType = Enums.IlluminationTypes.FootCandle Or IllumType = Enums.IlluminationTypes.UVC Then
                MyTitle = "Isofootcandle Plot"
            Else
                MyTitle = "Isolux Plot"
            End If
        End If

        ' The bitmap starts 400 pixels tall and is rebuilt below only when the laid-out height
        ' needs more; a shorter layout leaves transparent rows at the bottom.
        m_Height = 400
        Dim img As New Bitmap(1, 1)
        img = New Bitmap(mWidth, m_Height)
        g = Graphics.FromImage(img)
        g.Clear(Color.Transparent)
        SetDrawQuality(g)
        Dim leftside, rightside As Single
        Dim bottom As Single = 60

        Dim rect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)

        gTextFormat.Alignment = StringAlignment.Near
        leftside = 13
        rightside = 2

        Dim plottops As Integer = 26
        Dim plotsize As Integer
        ' Without ticks the plot square takes the full width with no margins and moves down 15
        ' pixels only when a title exists. With ticks, 13 pixels on the left hold the row labels
        ' and 26 on top hold the title and column labels; for mWidth 290 the square is 289 - 15 =
        ' 274 pixels.
        If Not mShowTicks Then
            plottops = 0
            leftside = 0
            rightside = 0
            plotsize = mWidth - 1
            If MyTitle <> "" Then
                plottops = 15
            End If
        Else
            plotsize = CInt(rect.Width - (leftside + rightside))
        End If

        If Not mShowLegend Then
        Else
        End If

        gPlotrect = New Rectangle(CInt(leftside), plottops, plotsize, plotsize)
        gCenterX = CSng(gPlotrect.Width / 2 + gPlotrect.Left)
        gCenterY = CSng(gPlotrect.Height / 2 + gPlotrect.Top)

        ' The final height is the top margin, the square and 60 pixels for the legend; for the 274
        ' pixel square this is 26 + 60 + 274 + 1 = 361, which fits the 400 pixel bitmap.
        m_Height = CInt(plottops + bottom + gPlotrect.Height + 1)
        rect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)
        If m_Height > img.Height Then
            g.Dispose()
            img.Dispose()
            img = New Bitmap(mWidth, m_Height)
            g = Graphics.FromImage(img)
            g.Clear(Color.Transparent)
            SetDrawQuality(g)
        End If

        If Not mTransParent Then
            Dim back As New LinearGradientBrush(rect, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
            Dim r2 As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)

            g.FillRectangle(back, rect)
            g.FillRectangle(r2, gPlotrect)
        End If

        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        If mShowTicks Then
            g.DrawRectangle(New Pen(ss.Color_Border), rect)
        End If

        Dim InfoBox As RectangleF = MakeTitle(MyTitle, mWidth, g)

        Dim Text As String
        Dim i As Integer
        Dim tPoint As Single
        Dim PointX As Single

        Dim pn As New Pen(ss.gc_GridLine, 1)

        ' Pixels per mounting height, found by dividing half the square by the grid width; a 274
        ' pixel square on a 6 unit grid gives 137 / 6 ≈ 22.8.
        Dim scalefactor As Single = (gCenterY - gPlotrect.Top) / gdGridWidthINT

        ' Without downlight data only the frame, title and message are drawn, and no tables are
        ' filled.
        If Not DC.C.HasDownlight Then
            WriteERRORMsg("No downlight to plot.")
        Else

            ' DeterminePlots must run first because Load_C_Data reads PlotVal(PlotCount - 1).
            DeterminePlots()

            Load_C_Data()

            ' Shading is drawn before the grid so the grid lines stay visible over it; in white
            ' mode the 50% outline and the roadway text switch colours for the shaded background.
            If _ShowLinearShade Then
                MakePlotLines_Gray()

                If _bColor = bColor.White Then
                    _CDTraceColor = Color.SpringGreen
                    pn.Color = Color.FromArgb(CInt(99), ss.gc_GridLine.R, ss.gc_GridLine.G, ss.gc_GridLine.B)
                    pn.Color = ss.gc_GridLine

                    _RoadwayTextColor = Color.Yellow
                    _RoadwayBrush = New SolidBrush(_RoadwayTextColor)
                End If
            End If

            gTextFormat.Alignment = StringAlignment.Far
            ' Horizontal grid lines run from the top edge down. Labels count mounting heights away
            ' from the centre, so a 6 unit grid reads 6, 5, ... 0 ... 5, 6 down the left margin.
            For i = 0 To gdGridWidthINT * 2
                tPoint = gPlotrect.Top + scalefactor * CInt(i)
                Text = gdGridWidthINT - i
                If i > gdGridWidthINT Then Text = i - gdGridWidthINT
                g.DrawLine(pn, gPlotrect.Left, tPoint, gPlotrect.Right, tPoint)

                g.DrawString(Text, gdTextFont, ss.Brush_Text, _
                            New RectangleF(0, tPoint - 6, leftside - 1, 10), gTextFormat)
            Next

            gTextFormat.Alignment = StringAlignment.Center
            ' Vertical lines skip both edges (i from 1 to 2n - 1) and carry the same distance
            ' labels above the square.
            For i = 1 To gdGridWidthINT * 2 - 1
                PointX = gPlotrect.Left + scalefactor * CInt(i)
                g.DrawLine(pn, PointX, gPlotrect.Top, PointX, gPlotrect.Bottom)
                Dim TestVal As Integer = 0
                Dim MySng As Single
                Text = ToPrettyNumber(MySng, TestVal)
                Text = gdGridWidthINT - i
                If i > gdGridWidthINT Then Text = i - gdGridWidthINT
                g.DrawString(Text, gdTextFont, ss.Brush_Text, _
                    New RectangleF(PointX - 9, gPlotrect.Top - 11, leftside - 1, 10), gTextFormat)
            Next

            If gdUseRoadway Then
                Dim rwTopColor As Color = ss.gc_BottomGradWin
                Dim rwBottomColor As Color = ss.Color_TextData
                Dim TopAlpha As Long = 85
                Dim BottomAlpha As Long = 40

                Dim ptT As Single
                Dim LRG As LinearGradientBrush
                Dim rc As RectangleF
                Dim c As Color
                DashPen.DashStyle = Drawing2D.DashStyle.Custom
                DashPen.DashPattern = dashValues

                DashPen.Color = gc_Red
                ptT = gPlotrect.Top + scalefactor * 6
                g.DrawString("Type I", gdLegFont, _RoadwayBrush, CSng(gPlotrect.Left + 3), ptT + 2)
                ptT = gPlotrect.Top + scalefactor * 7
                g.DrawLine(DashPen, gPlotrect.Left, ptT, gPlotrect.Right, ptT)

                '== Gradient
                rc = New RectangleF(gPlotrect.Left, ptT, gPlotrect.Width, scalefactor * 0.75)
                ' Each band fades horizontally from alpha 85 to alpha 40 in the pen's current
                ' colour.
                c = Color.FromArgb(BottomAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
                LRG = New LinearGradientBrush(rc, Color.FromArgb(TopAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B), c, LinearGradientMode.Horizontal)
                g.FillRectangle(LRG, rc)

                g.DrawString("Type II", gdLegFont, _RoadwayBrush, CSng(gPlotrect.Left + 3), ptT + 2)
                DashPen.Color = gc_Green
                ptT = CSng(gPlotrect.Top + (scalefactor * 7.75))
                g.DrawLine(DashPen, gPlotrect.Left, ptT, gPlotrect.Right, ptT)
                '==Gradient
                rc = New RectangleF(gPlotrect.Left, ptT, gPlotrect.Width, scalefactor * 1)
                c = Color.FromArgb(BottomAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
                LRG = New LinearGradientBrush(rc, Color.FromArgb(TopAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B), c, LinearGradientMode.Horizontal)
                g.FillRectangle(LRG, rc)

                g.DrawString("Type III", gdLegFont, _RoadwayBrush, CSng(gPlotrect.Left + 3), ptT + 2)
                DashPen.Color = gc_Blue
                ptT = CSng(gPlotrect.Top + (scalefactor * 8.75))
                g.DrawLine(DashPen, gPlotrect.Left, ptT, gPlotrect.Right, ptT)
                rc = New RectangleF(gPlotrect.Left, ptT, gPlotrect.Width, CSng(scalefactor * 3.25))
                c = Color.FromArgb(BottomAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B)
                LRG = New LinearGradientBrush(rc, Color.FromArgb(TopAlpha, DashPen.Color.R, DashPen.Color.G, DashPen.Color.B), c, LinearGradientMode.Horizontal)
                g.FillRectangle(LRG, rc)

                g.DrawString("Type IV", gdLegFont, _RoadwayBrush, CSng(gPlotrect.Left + 3), ptT + 2)
                ' Dashed vertical lines are drawn at 1, 2.25 and 3.75 mounting heights from the
                ' centre. They go on the right, or on the left when the maximum candela lies at a
                ' horizontal angle above 180 degrees.
                DashPen.Color = rwBottomColor
                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = gCenterX - (scalefactor)
                Else
                    PointX = gCenterX + (scalefactor)
                End If
                g.DrawLine(DashPen, PointX, gPlotrect.Top, PointX, gPlotrect.Bottom)

                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = CSng(gCenterX - (scalefactor * 2.25))
                Else
                    PointX = CSng(gCenterX + (scalefactor * 2.25))
                End If
                g.DrawLine(DashPen, PointX, gPlotrect.Top, PointX, gPlotrect.Bottom)

                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = CSng(gCenterX - (scalefactor * 3.75))
                Else
                    PointX = CSng(gCenterX + (scalefactor * 3.75))
                End If
                g.DrawLine(DashPen, PointX, gPlotrect.Top, PointX, gPlotrect.Bottom)

                Dim OrientX As Single = 0


                If DC.C.MaxCdHorizontalAngle > 180 Then

                End If

                ' Each label is rotated 270 degrees and then moved to the bottom edge at PointX,
                ' so its text runs upward from the bottom of the square with its height extending
                ' to the right. On the left side, the Short, Medium and Long labels are shifted
                ' left by the font height plus 2 so their text sits left of their lines.
                ' ResetTransform restores normal drawing for the next label.
                g.ScaleTransform(1, 1)
                g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = gCenterX - (scalefactor - 2)
                Else
                    PointX = gCenterX
                End If
                g.TranslateTransform(PointX, gPlotrect.Bottom, Drawing2D.MatrixOrder.Append)
                g.DrawString("Very Short", gdLegFont, _RoadwayBrush, OrientX, 0)
                g.ResetTransform()
                g.ResetTransform()

                g.ScaleTransform(1, 1)
                g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = gCenterX - (scalefactor * 1) - gdLegFont.Height - 2
                Else
                    PointX = gCenterX + (scalefactor * 1)
                End If
                g.TranslateTransform(PointX, gPlotrect.Bottom, Drawing2D.MatrixOrder.Append)
                g.DrawString("Short", gdLegFont, _RoadwayBrush, OrientX, 0)
                g.ResetTransform()

                g.ScaleTransform(1, 1)
                g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = CSng(gCenterX - (scalefactor * 2.25) - gdLegFont.Height - 2)
                Else
                    PointX = CSng(gCenterX + (scalefactor * 2.25))
                End If
                g.TranslateTransform(PointX, gPlotrect.Bottom, Drawing2D.MatrixOrder.Append)
                g.DrawString("Medium", gdLegFont, _RoadwayBrush, OrientX, 0)
                g.ResetTransform()

                g.ScaleTransform(1, 1)
                g.RotateTransform(270, Drawing2D.MatrixOrder.Append)
                If DC.C.MaxCdHorizontalAngle > 180 Then
                    PointX = CSng(gCenterX - (scalefactor * 3.75) - gdLegFont.Height - 2)
                Else
                    PointX = CSng(gCenterX + (scalefactor * 3.75))
                End If
                g.TranslateTransform(PointX, gPlotrect.Bottom, Drawing2D.MatrixOrder.Append)
                g.DrawString("Long", gdLegFont, _RoadwayBrush, OrientX, 0)
                g.ResetTransform()
            End If

            ' Contours, the 50% outline and the max candela marker are drawn over shading and
            ' grid; the roadway view always includes the outline and the marker.
            If _ShowISOLines Then MakePlotLines()
            If _PlotHalfCdLine Or gdUseRoadway Then MakeHalfCDLines()
            If _MaxCdLine Or gdUseRoadway Then
                ' For Symmetrical data the maximum was found in the computed left half, so its
                ' column is mirrored: column 100 becomes (130 - 100) + 130 = 160.
                Dim gdMirrorSide As Single = gMaxCDH
                If DC.Symmetry = Enums.Symmetry.Symmetrical Then
                    Dim gdMid As Integer = CInt(gdScale / 2)
                    gdMirrorSide = (gdMid - gMaxCDH) + gdMid
                End If

                ' The row is flipped with gdScale - gMaxCDV because MakeTraceLine does not flip y
                ' itself, unlike MakePlot. A zero column or row is treated as no maximum, and
                ' clearing _MaxCdLine also removes the legend entry.
                If gdMirrorSide <> 0 AndAlso gMaxCDV <> 0 Then
                    MakeTraceLine(gdMirrorSide, gdScale - gMaxCDV, gc_Red)
                Else
                    _MaxCdLine = False
                End If

            End If

#Region "Draw Roadway"

            If gdUseRoadway Then
                MakeStreetLabels()
            End If

#End Region

            ' The legend comes last because it reads gdIsCdTrace, which is set while tracing the
            ' 50% outline, and _MaxCdLine, which may have just been cleared.
            If ShowLegend Then
                MakeLegend()
            End If
        End If

        ' The frame is redrawn over everything. After g is disposed, the Make methods must not be
        ' called until DrawPlot creates a new surface.
        g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
        g.Dispose()

        Return CType(img, Image)

    End Function

#End Region

#Region "Private Methods"


    ''' <summary>
    ''' Fills cDataTable with illuminance for each cell in the computed part of the grid and
    ''' cDataTableCD with the 50% candela mask, mirrors both by symmetry, and records gMaxFc and the
    ''' maximum candela cell. For each cell it finds the horizontal angle and ground distance from
    ''' the centre, then converts that distance to a vertical angle at the mount height. It
    ''' interpolates a candela value between the nearest table entries and applies the
    ''' inverse-square cosine law. It may lower gdMH first, which changes both the geometry and the
    ''' legend caption.
    ''' </summary>
    Private Sub Load_C_Data()

        Dim Scalesng As Single
        Dim gdScalePos As Single
        Dim gdScaleHalfPos As Single

        Dim M As Integer
        Dim h, v, FoundH, FoundV, Dx, Dy, REAL_lC As Single
        Dim tPlaceV, tPlaceH As Integer
        Dim X, Y, D, Iangle, cRatio, P, Q, TRC_Dx, Bot_Dy As Single
        Dim C, LC As Integer
        Dim CellCnt, ScalePos, ScaleHalfPos, P1, P2, P3, P4, Ph1, Ph4, Pv1, Pv2 As Integer
        Dim f1, f2, f3, f4 As Single
        Dim tH, tV As Single
        Dim x2, v2 As Integer

        Dim OrgMH As Single = gdMH

        ' Lowers gdMH one whole unit at a time until the illuminance from the maximum candela at
        ' that height exceeds PlotVal(PlotCount - 1). 57.32 is close to degrees per radian, so
        ' dividing by it converts the vertical angle to radians.
        For M = CInt(gdMH) To 1 Step -1
            REAL_lC = CSng(DC.C.MaxCdValue / (gdMH ^ 2) * Cos(DC.C.Verticals(DC.C.MaxCdVertIndex) / 57.32))

            If REAL_lC > PlotVal(PlotCount - 1) Then
                Exit For
            End If
            ' After the first pass gdMH is a whole number. Example: with a maximum candela of
            ' 10000 straight down, a last level of 20 and a start height of 30, the value is 11.1
            ' at 30 and 18.9 at 23, so the loop stops at 22, where 10000 / 484 ≈ 20.7.
            gdMH = CInt(gdMH) - 1
            gdMHScale = gdMH * DistMult
        Next

        ' If no whole height down to 1 reaches the level, the original height is restored.
        If gdMH < 1 Then
            gdMH = OrgMH
            gdMHScale = gdMH * DistMult
        End If


        Scalesng = gdScale / 2
        gdScalePos = Scalesng
        gdScaleHalfPos = Scalesng

        gMaxFc = 0

        ' Dx is the ground distance per cell: the full span of 2 × grid width × mount height
        ' divided over 260 cells. For example, 6 units at height 20 gives 240 / 260 ≈ 0.92.
        Dx = gdGridWidthINT * gdMH * 2 / gdScale

        TRC_Dx = gdScalePos * Dx
        Bot_Dy = gdScaleHalfPos * Dx
        ' Cells are (row C, column LC) with the centre at 130, and rows above the centre count as
        ' up. Iangle is measured clockwise from up: 0 up, 90 right, 180 down, 270 left, and X is
        ' the distance from the centre in cells. For row 90, column 160 (40 up and 30 right), X =
        ' 50 cells and Iangle = atan(30 / 40) ≈ 36.9 degrees.
        For C = 0 To HeightInt
            For LC = 0 To WidthInt
                If LC >= gdScalePos And C <= gdScaleHalfPos Then
                    If LC = gdScalePos And C <= gdScaleHalfPos Then
                        Iangle = 0 'Straight up
                        X = gdScaleHalfPos - C
                    ElseIf LC > gdScalePos And C = gdScaleHalfPos Then
                        Iangle = 90
                        X = LC - gdScalePos
                    Else
                        Iangle = CSng(Atan((LC - gdScalePos) / (gdScaleHalfPos - C)) * 57.32)
                        X = CSng(Math.Sqrt((LC - gdScalePos) ^ 2 + (gdScaleHalfPos - C) ^ 2))
                    End If
                ElseIf LC > gdScalePos And C >= gdScaleHalfPos Then
                    Iangle = CSng(Atan((C - gdScaleHalfPos) / (LC - gdScalePos)) * 57.32 + 90)
                    X = CSng(Math.Sqrt((LC - gdScalePos) ^ 2 + (C - gdScaleHalfPos) ^ 2))
                ElseIf LC <= gdScalePos And C >= gdScaleHalfPos Then
                    If LC = Scalesng And C > gdScaleHalfPos Then
                        Iangle = 180
                        X = C - gdScaleHalfPos
                    ElseIf LC < gdScalePos And C = gdScaleHalfPos Then
                        Iangle = 270
                        X = gdScalePos - LC
                    Else
                        Iangle = CSng(Atan((gdScalePos - LC) / (C - gdScaleHalfPos)) * 57.32 + 180)
                        X = CSng(Math.Sqrt((gdScalePos - LC) ^ 2 + (C - gdScaleHalfPos) ^ 2))
                    End If
                ElseIf LC < gdScalePos And C < gdScaleHalfPos Then
                    Iangle = CSng(360 - Atan((gdScalePos - LC) / (gdScaleHalfPos - C)) * 57.32)
                    X = CSng(Math.Sqrt((gdScaleHalfPos - C) ^ 2 + (gdScalePos - LC) ^ 2))
                End If

                ' Continuing the example at height 20 with Dx ≈ 0.92: X ≈ 46.2, D ≈ 50.3 and the
                ' vertical angle h ≈ 66.6 degrees.
                X = X * Dx
                D = CSng(Math.Sqrt(gdMH ^ 2 + X ^ 2))
                h = CSng(Atan(X / gdMH) * 57.32)
                ' h is bracketed in the vertical angles. FoundH becomes 1 on an exact match, or
                ' the fraction between the two bracketing angles, e.g. 0.32 between 65 and 70. It
                ' stays -1 beyond the last angle, and the cell is then skipped and stays 0.
                FoundH = -1
                For M = 0 To DC.C.VerticalCount - 2
                    If DC.C.Verticals(M) = h Then
                        FoundH = 1
                        tPlaceH = M
                        tPlaceV = M + 1
                        Exit For
                    ElseIf DC.C.Verticals(M) < h And DC.C.Verticals(M + 1) > h Then
                        FoundH = CSng((h - DC.C.Verticals(M)) / (DC.C.Verticals(M + 1) - DC.C.Verticals(M)))
                        tPlaceH = M
                        tPlaceV = M + 1
                        Exit For
                    End If
                Next

                FoundV = -1
                ' A single horizontal angle means the same candela column is used in every
                ' direction.
                If DC.C.HorizontalCount = 1 Then
                    Iangle = DC.C.Horizontals(0)
                    FoundV = 1
                    ScalePos = 0
                Else
                    ' Angles outside the measured horizontal range are folded into the measured
                    ' quadrant using the DC.C.Quadrants flags; for example, 120 becomes 60 by
                    ' reflecting about 90. With no symmetry, angles above 270 are left unchanged.
                    If Iangle < DC.C.Horizontals(0) Or Iangle > DC.C.Horizontals(DC.C.HorizontalCount - 1) Then
                        If Iangle > 270 Then
                            Select Case DC.Symmetry
                                Case Enums.Symmetry.None ' "Whole Circle"
                                Case Else
                                    If DC.C.Quadrants(2) Then
                                        Iangle = 360 - Iangle + 180
                                    ElseIf DC.C.Quadrants(0) Then
                                        Iangle = 360 - Iangle
                                    ElseIf DC.C.Quadrants(1) Then
                                        Iangle = 360 - (Iangle - 90)
                                    End If
                            End Select
                        ElseIf Iangle > 180 And Iangle <= 270 Then
                            If DC.C.Quadrants(1) Then
                                Iangle = 180 - (Iangle - 180)
                            ElseIf DC.C.Quadrants(0) Then
                                Iangle = Iangle - 180
                            End If
                        ElseIf Iangle > 90 And Iangle <= 180 Then
                            Iangle = 90 - (Iangle - 90)

                        ElseIf Iangle <= 90 Then
                            If Not DC.C.Quadrants(0) Then
                                Iangle = 180 - Iangle
                            End If
                        End If

                    End If
                End If

                'Find Horizontal Angles for ScaleMiters.
                Try
                    ' Iangle is bracketed in the horizontal angles the same way, with ScalePos and
                    ' ScaleHalfPos as the lower and upper columns. The last branch wraps from a
                    ' final angle above 270 back to column 0 across the gap to 360. An error in
                    ' the search is raised as "Horizontal Nums Maxed".
                    For M = 0 To DC.C.HorizontalCount - 2
                        If DC.C.Horizontals(M) = Iangle Then
                            FoundV = 1
                            ScalePos = CInt(M)
                            ScaleHalfPos = CInt(M + 1)
                            Exit For
                        ElseIf DC.C.Horizontals(M + 1) = Iangle Then
                            FoundV = 1
                            ScalePos = CInt(M + 1)
                            ScaleHalfPos = CInt(M + 1)
                            Exit For
                        ElseIf DC.C.Horizontals(M) < Iangle And DC.C.Horizontals(M + 1) > Iangle Then
                            FoundV = CSng((Iangle - DC.C.Horizontals(M)) / (DC.C.Horizontals(M + 1) - DC.C.Horizontals(M)))
                            ScalePos = CInt(M)
                            ScaleHalfPos = CInt(M + 1)
                            Exit For
                        ElseIf M + 1 = DC.C.HorizontalCount - 1 And DC.C.Horizontals(M) > 270 Then
                            FoundV = CSng((Iangle - DC.C.Horizontals(M)) / (360 - DC.C.Horizontals(M)))
                            ScalePos = CInt(M)
                            ScaleHalfPos = 0
                            Exit For
                        End If
                    Next
                Catch
                    Err.Raise(vbObjectError, "ISOFc", "Horizontal Nums Maxed")
                    Exit Sub
                End Try


                ' A cell gets a value only when h is below 90 and both angles were bracketed. The
                ' four cases either use the exact value, or interpolate along one axis, or
                ' interpolate vertically in both horizontal columns (P and Q) and then between
                ' those two results.
                If h < 90 And FoundV > -1 And FoundH > -1 Then
                    If FoundH = 1 And FoundV = 1 Then
                        cRatio = DC.C.Candelas(tPlaceH, ScalePos)
                    ElseIf FoundH <> 1 And FoundV = 1 Then
                        cRatio = GetRatio(DC.C.Candelas(tPlaceH, ScalePos), DC.C.Candelas(tPlaceV, ScalePos), FoundH)
                    ElseIf FoundH = 1 And FoundV <> 1 Then
                        cRatio = GetRatio(DC.C.Candelas(tPlaceH, ScalePos), _
                                    DC.C.Candelas(tPlaceH, ScaleHalfPos), FoundV)
                    Else
                        P = GetRatio(DC.C.Candelas(tPlaceH, ScalePos), _
                                    DC.C.Candelas(tPlaceV, ScalePos), FoundH)
                        Q = GetRatio(DC.C.Candelas(tPlaceH, ScaleHalfPos), _
                                    DC.C.Candelas(tPlaceV, ScaleHalfPos), FoundH)
                        cRatio = GetRatio(P, Q, FoundV)
                    End If

                    ' Illuminance is candela / distance² × cos(vertical angle), scaled by
                    ' IllumMult and the loss factor.
                    REAL_lC = CSng(cRatio / (D ^ 2) * Cos(h / 57.32) * IllumMult * gdLLF)
                    If REAL_lC >= gMaxFc Then gMaxFc = REAL_lC
                    cDataTable(C, LC) = REAL_lC
                    '' Trace CD Ligne
                    If cRatio >= gdCD50Percent Then
                        ' The mask is mirrored by the same rules used for the illuminance below.
                        cDataTableCD(C, LC) = 1

                        If DC.Symmetry > Enums.Symmetry.None Then
                            cDataTableCD(C, (gdScale - LC)) = 1
                            If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
                                cDataTableCD(CInt(Scalesng + (Scalesng - C)), LC) = 1
                                cDataTableCD(CInt(Scalesng + (Scalesng - C)), CInt(Scalesng + (Scalesng - LC))) = 1
                            End If
                        End If
                    End If


                    ' The maximum is taken only from column 130 or greater, unless the data is
                    ' Symmetrical, whose computed half is the left one and is mirrored in
                    ' DrawPlot.
                    If cRatio > gMaxCD And (LC >= (gdScale / 2) Or DC.Symmetry = Enums.Symmetry.Symmetrical) Then
                        gMaxCDH = LC
                        gMaxCDV = C
                        gMaxCD = cRatio
                    End If

                    ' Symmetric data copies each value to column 260 - LC; quad symmetric data
                    ' also copies it to row 260 - C in both columns, filling all four quarters.
                    If DC.Symmetry > Enums.Symmetry.None Then
                        cDataTable(C, gdScale - LC) = REAL_lC
                        If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
                            cDataTable(CInt(Scalesng + (Scalesng - C)), LC) = REAL_lC
                            cDataTable(CInt(Scalesng + (Scalesng - C)), CInt(Scalesng + (Scalesng - LC))) = REAL_lC
                        End If
                    End If
                End If
            Next 'LC
        Next 'C

        ' The warning is drawn over the plot when even the brightest cell is below the last
        ' contour level.
        If gMaxFc < PlotVal(PlotCount - 1) Then
            WriteERRORMsg("No sufficient fc found, check mount height.")
        End If

    End Sub

    ''' <summary>
    ''' Parses the comma-separated contour levels into PlotVal using USEnglish number rules, then
    ''' assigns the colour order. Values after the eighth are ignored, and a leading dot gets a
    ''' zero, so ".5" becomes "0.5". A value that fails to parse leaves its slot as it was.
    ''' </summary>
    Private Sub DeterminePlots()
        Dim Perc As Single
        Dim sPlotVal() As String
        Dim i As Integer
        sPlotVal = Split(gdPlotLines, ",")
        PlotCount = sPlotVal.Length

        If PlotCount > 8 Then PlotCount = 8 '=== Was 9, but returned error when not enough values.

        If PlotCount = 0 Then
            Err.Raise(100, , "No desired footcandle values available.")
        ElseIf PlotCount > 9 Then
            Err.Raise(100, , "Too many desired footcandle values available, 9 allowed.")
        End If

        For i = 0 To PlotCount - 1
            If sPlotVal(i).StartsWith(".") Then sPlotVal(i) = "0" & sPlotVal(i)

            If Single.TryParse(sPlotVal(i), Globalization.NumberStyles.Float, USEnglish, Perc) Then
                PlotVal(i) = Perc
            End If

        Next

        ' Colours are fixed by position, so the first level is always red, the second purple, and
        ' so on.
        PlotColor(0) = gc_Red
        PlotColor(1) = gc_Purple
        PlotColor(2) = gc_Blue
        PlotColor(3) = gc_LightBlue
        PlotColor(4) = gc_Green
        PlotColor(5) = gc_LightGreen
        PlotColor(6) = gc_Orange
        PlotColor(7) = gc_DarkGray
        PlotColor(8) = gc_RedShade
        PlotColor(9) = gc_Yellow
    End Sub


    ''' <summary>
    ''' Shades each cell by its share of gMaxFc. ColorSt is the whole-number ratio gMaxFc / value,
    ''' and ColorMult is a tenth of gMaxFc rounded. With gMaxFc 50 and a cell value of 10 both are
    ''' 5, giving grey 25 in black mode or 230 in white mode, and results are clamped to 0..255. A
    ''' gMaxFc under 5 rounds ColorMult to 0, so every lit cell becomes 0 in black mode and 255 in
    ''' white mode.
    ''' </summary>
    Private Sub MakePlotLines_Gray()
        'Gray transparent shading using main data table.
        'Mono-chromatic shading: start light gray and max app is gray
        Dim i, j As Integer
        Dim Val As Single
        Dim ClrX As Integer
        Dim ColorSt As Integer

        Dim ColorMult As Single
        ColorMult = CInt(gMaxFc * 0.1)

        ' j is the row and i the column; they are passed as (x, y) to MakePlot_Shaded, which flips
        ' the row. The outer rows and columns are skipped, and cells at or below 0.0001 are drawn
        ' black.
        For j = 2 To gdScale - 1
            For i = 1 To gdScale - 2
                Val = cDataTable(j, i)
                If Val <= 0.0001 Then
                    MakePlot_Shaded(i, (j), Color.Black)
                Else
                    Try
                        ColorSt = CInt(gMaxFc / Val)
                    Catch
                    End Try

                    If _bColor = bColor.Black Then
                        ClrX = CInt(ColorSt * ColorMult)

                    Else
                        ClrX = CInt(255 - ColorSt * ColorMult)
                    End If
                    If ClrX > 255 Then ClrX = 255
                    If ClrX < 0 Then ClrX = 0
                    MakePlot_Shaded(i, (j), Color.FromArgb(ClrX, ClrX, ClrX))
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Draws contours as points. For each pair of neighbouring cells it checks the levels in order
    ''' and marks the first one that lies strictly between the two values, placing it half a cell
    ''' between them. The first check pairs a cell with the next row, and the second, with swapped
    ''' indices, pairs it with the next column, so both directions are covered. A level exactly
    ''' equal to a cell value produces no mark on its own.
    ''' </summary>
    Private Sub MakePlotLines()
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        Dim i, j, z As Integer
        Dim Val, nVal As Single

        For i = 0 To gdScale - 1
            For j = 0 To gdScale - 1
                Val = cDataTable(j, i)
                nVal = cDataTable(j + 1, i)
                For z = 0 To PlotCount - 1
                    If PlotVal(z) > Val And PlotVal(z) < nVal Or _
                        PlotVal(z) < Val And PlotVal(z) > nVal Then
                        MakePlot(i, j + 0.5, PlotColor(z))
                        Exit For
                    End If
                Next z

                Val = cDataTable(i, j)
                nVal = cDataTable(i, j + 1)

                For z = 0 To PlotCount
                    If PlotVal(z) < Val And PlotVal(z) > nVal Or _
                        PlotVal(z) > Val And PlotVal(z) < nVal Then
                        MakePlot(j + 0.5, i, PlotColor(z))
                        Exit For
                    End If
                Next
            Next j
        Next i
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

    End Sub


    ''' <summary>
    ''' Maps a cell coordinate to a 1 pixel dot. y is flipped, so row r draws at gdScale - r, and
    ''' both axes scale by plot size / 260; a 274 pixel square puts column 130 at 137 pixels from
    ''' the left.
    ''' </summary>
    Public Sub MakePlot(ByVal xVal As Single, ByVal yVal As Single, _
            ByVal MyColor As Color)

        Dim x As Single
        Dim y As Single


        yVal = gdScale - yVal
        y = CSng(gPlotrect.Height / gdScale * yVal)
        x = CSng(gPlotrect.Width / gdScale * xVal)

        g.FillRectangle(New SolidBrush(MyColor), gPlotrect.Left + x, _
            gPlotrect.Top + y, 1.0F, 1.0F)
    End Sub

    ''' <summary>
    ''' Uses the same mapping as MakePlot but draws 2 by 2 pixels, so at about 1.05 pixels per cell
    ''' adjacent cells overlap and the shading has no gaps.
    ''' </summary>
    Public Sub MakePlot_Shaded(ByVal xVal As Single, ByVal yVal As Single, _
            ByVal MyColor As Color)

        Dim x As Single
        Dim y As Single


        yVal = gdScale - yVal
        y = CSng(gPlotrect.Height / gdScale * yVal)
        x = CSng(gPlotrect.Width / gdScale * xVal)

        Using br As New SolidBrush(MyColor)
            g.FillRectangle(br, gPlotrect.Left + x, _
                gPlotrect.Top + y, 2.0F, 2.0F)
        End Using
    End Sub

    ''' <summary>
    ''' Outlines the 50% candela region by marking every place where the mask changes between
    ''' neighbouring cells in either direction. It records in gdIsCdTrace that something was drawn,
    ''' so the legend shows the entry.
    ''' </summary>
    Public Sub MakeHalfCDLines()
        '' Trace CD Ligne
        g.SmoothingMode = Drawing2D.SmoothingMode.HighQuality
        Dim j, i As Integer

        For j = 0 To gdScale - 1
            For i = 0 To gdScale - 1
                If Not cDataTableCD(j, i) = cDataTableCD(j, i + 1) Then
                    MakeCDPlot(i + 0.5, j, _CDTraceColor)
                    gdIsCdTrace = True
                End If

                If Not cDataTableCD(i, j) = cDataTableCD(i + 1, j) Then
                    MakeCDPlot(j, i + 0.5, _CDTraceColor)
                    gdIsCdTrace = True
                End If
            Next
        Next
        g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

    End Sub


    ''' <summary>
    ''' Uses the same mapping and dot size as MakePlot, in the outline colour.
    ''' </summary>
    Public Sub MakeCDPlot(ByVal xVal As Single, ByVal yVal As Single, ByVal MyColor As Color)

        Dim x As Single
        Dim y As Single

        yVal = gdScale - yVal
        y = CSng(gPlotrect.Height / gdScale * yVal)
        x = CSng(gPlotrect.Width / gdScale * xVal)

        g.FillRectangle(New SolidBrush(MyColor), gPlotrect.Left + x, _
            gPlotrect.Top + y, 1.0F, 1.0F)
    End Sub

    ''' <summary>
    ''' Linear interpolation from V1 toward V2 by the fraction Perc, split by which value is larger;
    ''' both branches equal V1 + (V2 - V1) × Perc. Example: V1 100, V2 60 and Perc 0.25 give 100 -
    ''' 40 × 0.25 = 90.
    ''' </summary>
    Public Function GetRatio(ByVal V1 As Single, ByVal V2 As Single, ByVal Perc As Single) As Single
        'Multiply Perc by the difference of the two values
        '   Return that value depending on greater with a less

        Dim MyV As Single
        If V1 = V2 Then
            MyV = V1
        ElseIf V1 > V2 Then
            MyV = V1 - V2
            MyV *= Perc
            MyV = V1 - MyV
        Else
            MyV = V2 - V1
            MyV *= Perc
            MyV = V1 + MyV
        End If
        Return MyV

    End Function

    ''' <summary>
    ''' Writes red centred text in a 15 pixel band just above the plot centre.
    ''' </summary>
    Private Sub WriteERRORMsg(ByVal s As String)
        Dim INFO As New RectangleF(CSng(gPlotrect.Left / 2), gCenterY - 20, _
                        gPlotrect.Right, 15)

        gTextFormat.Alignment = StringAlignment.Center
        g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), INFO, gTextFormat)

    End Sub

    ''' <summary>
    ''' Lays out up to nine level swatches in three rows and three columns 61 pixels apart: level i
    ''' in the first column, i + 3 in the second and i + 6 in the third, skipping zero levels. Below
    ''' the plot square it then adds the 50% outline entry, the loss factor when it is not 1, the
    ''' max candela sample and the distance caption.
    ''' </summary>
    Public Sub MakeLegend()

        Dim i As Integer
        Dim x As Single
        Dim y As Single
        Dim Text As String
        Dim StartY As Single
        Dim StartX As Single
        StartY = gPlotrect.Bottom + 6
        StartX = gPlotrect.Left
        y = StartY

        For i = 0 To 2
            If PlotVal(i) > 0 Then
                x = StartX
                g.FillRectangle(New SolidBrush(PlotColor(i)), x, y, 9, 9)
                g.DrawString(PlotVal(i) & IllumTag, gdLegFont, ss.Brush_Legend, x + 11, y - 2)
            End If

            '2nd set
            If PlotVal(i + 3) > 0 Then
                x = x + 61
                g.FillRectangle(New SolidBrush(PlotColor(i + 3)), x, y, 9, 9)
                g.DrawString(PlotVal(i + 3) & IllumTag, gdLegFont, ss.Brush_Legend, x + 11, y - 2)
            End If

            'Final set
            If PlotVal(i + 6) > 0 Then
                x = x + 61
                g.FillRectangle(New SolidBrush(PlotColor(i + 6)), x, y, 9, 9)
                g.DrawString(PlotVal(i + 6) & IllumTag, gdLegFont, ss.Brush_Legend, x + 11, y - 2)
            End If
            y = y + 12

        Next i

        If gdIsCdTrace Then

            ' The 50% entry goes in the third row at the third column position.
            y = StartY + 24

            x = StartX + 122
            g.FillRectangle(New SolidBrush(_CDTraceColor), x, y, 9, 9)
            g.DrawString("50% Max Cd", gdLegFont, ss.Brush_Legend, x + 11, y - 2)

        End If
        x = 182
        y = StartY

        y = y + 11

        If gdLLF <> 1 Then   'Since default is one, don't show an LLF
            g.DrawString("Total LLF: " & gdLLF, gdLegFont, ss.Brush_Legend, x + 10, y)
        End If

        y = y + 24
        ' The max candela sample is a 17 pixel dashed red segment near the right edge, on the same
        ' line as the distance caption.
        If _MaxCdLine Then
            x = gPlotrect.Right - 59
            Dim MaxCd As String = "Max Cd"
            DashPen.DashStyle = Drawing2D.DashStyle.Custom
            DashPen.DashPattern = dashValues
            DashPen.Color = Color.Red

            Dim r As Rectangle
            r = New Rectangle(CInt(x), CInt(y), 17, 13)
            g.DrawLine(DashPen, CInt(r.Left), CInt(r.Top + r.Height / 2), r.Right, CInt(r.Top + r.Height / 2))

            g.DrawString(MaxCd, gdLegFont, ss.Brush_Legend, x + 19, y)

        End If

        x = gPlotrect.Left
        ' The caption shows the mount height that Load_C_Data may have lowered, rounded to one
        ' decimal.
        g.DrawString("Distance in units of mount height (" & Math.Round(gdMHScale, 1) & DistTag & ")", gdLegFont, _
                    ss.Brush_Legend, x, y)
    End Sub

    ''' <summary>
    ''' Puts "House Side" at the top and "Street Side" at the bottom of the plot in 66 pixel boxes
    ''' with a translucent gradient. The boxes sit on the left edge, or on the right edge when the
    ''' maximum candela lies above 180 degrees, which is the side opposite the roadway lines.
    ''' </summary>
    Public Sub MakeStreetLabels()
        Dim width As Single = 66
        Dim x As Integer
        Dim format As New StringFormat

        x = gPlotrect.Left + 8
        format.Alignment = StringAlignment.Center

        Dim eP As New Pen(Color.FromArgb(140, _
            ss.gc_GridLine.R, _
            ss.gc_GridLine.G, _
            ss.gc_GridLine.B))

        If DC.C.MaxCdHorizontalAngle > 180 Then
            x = CInt(gPlotrect.Width + gPlotrect.Left - (width + 5))
        End If

        '=== House Side
        Dim rc As New RectangleF(x, gPlotrect.Top + 4, width, 14)
        Dim r2 As New LinearGradientBrush(rc, _
                                    Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), _
                                    Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), _
                                    LinearGradientMode.Vertical)
        g.FillRectangle(r2, rc)
        g.DrawString("House Side", gdLegFont, _RoadwayBrush, rc, format)

        '=== Street Side

        rc = New RectangleF(x, gPlotrect.Bottom - 12 - 6, width, 14)
        r2 = New LinearGradientBrush(rc, _
                                    Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), _
                                    Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), _
                                    LinearGradientMode.Vertical)
        g.FillRectangle(r2, rc)
        g.DrawString("Street Side", gdLegFont, _RoadwayBrush, rc, format)


    End Sub

    ''' <summary>
    ''' Draws a dashed cross 26 pixels wide and tall with a 5 pixel dot at a cell position. The
    ''' caller must pass y already flipped, as DrawPlot does with gdScale - gMaxCDV.
    ''' </summary>
    Private Sub MakeTraceLine(ByVal MyX As Single, ByVal MyY As Single, ByVal MyColor As System.Drawing.Color)
        'This function hides the way that the coords were previously being
        'done due to the new Plotting of the percent of CFs with the Y val
        'being negative.
        Dim x As Single
        Dim y As Single

        DashPen.Color = MyColor
        DashPen.DashStyle = Drawing2D.DashStyle.Custom
        DashPen.DashPattern = dashValues

        y = CSng(gPlotrect.Height / gdScale * MyY)
        x = CSng(gPlotrect.Width / gdScale * MyX)

        'Make Lines
        g.DrawLine(DashPen, gPlotrect.Left + x - 13, gPlotrect.Top + y, _
            gPlotrect.Left + x + 13, gPlotrect.Top + y)
        g.DrawLine(DashPen, gPlotrect.Left + x, gPlotrect.Top + y - 13, _
            gPlotrect.Left + x, gPlotrect.Top + y + 13)

        'MAKE Dot
        Dim rect As New Rectangle(CInt(gPlotrect.Left + x - 2), CInt(gPlotrect.Top + y - 2), 5, 5)
        g.FillEllipse(New SolidBrush(MyColor), rect)

    End Sub

#End Region

    ''' <summary>
    ''' The constructor only passes the data and settings to clsPlot; the drawing state is set up in
    ''' DrawPlot.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
        MyBase.New(Data, setting)
    End Sub


    Private minWidth_FullLegend As Integer = 200
End Class
