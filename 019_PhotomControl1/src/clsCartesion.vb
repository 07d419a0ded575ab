' Renders a Cartesian candela chart, with candela on the vertical axis against angle on the
' horizontal axis, for either Type C or Type B photometry held in the inherited data object.
' DrawPlot sizes a square plot area from the measured label widths. It paints the background,
' grid, title and axis labels, then calls MakeData to draw the curves and MakeLegend to label the
' ones that were drawn. MakeData feeds each curve point by point into cCoord, which joins
' consecutive points with the shared PlotPen; resetting gIsFirstPlot before each curve keeps one
' curve from joining onto the previous one. The IsPlotLine flags set by MakeData tell MakeLegend
' which entries to show, so MakeData must run first.
Option Strict On

Imports System.Drawing.Drawing2D
Imports System.Drawing


Friend Class clsCartesion : Inherits clsPlot
    Const DegSymb As String = "°"

    Private cnt As Integer
    ''' <summary>
    ''' Previous point of the curve being drawn; cCoord draws from here to the next point.
    ''' </summary>
    Private LastY, LastX As Single
    ''' <summary>
    ''' Angle in degrees at the right edge of the plot: 180 for Type B, or the last vertical angle
    ''' for Type C.
    ''' </summary>
    Private gVertAngMax As Long
    ''' <summary>
    ''' Center of the square plot area, used to place the max-candela legend entries.
    ''' </summary>
    Private gCenterY, gCenterX As Single, lDiv As Single
    Private m_ScaleMax As Single
    ''' <summary>
    ''' Bitmap height, recomputed by DrawPlot from the plot size, the title band and the legend
    ''' band.
    ''' </summary>
    Private m_Height As Integer
    Private gIsFirstPlot, gShowMaxCA As Boolean
    Private gCoordType As Enums.FormatTypes
    Private gMyScaleMax As Single
    Private gUseMirror As Boolean
    ''' <summary>
    ''' One flag per curve slot (0 to 4), set by MakeData and read by MakeLegend to decide which
    ''' legend entries to draw.
    ''' </summary>
    Private IsPlotLine(4) As Boolean
    Private gPlotrect As Rectangle
    Private g As Graphics
    ''' <summary>
    ''' Dash pattern of 3 pixels on and 3 off, used for the 180°/270° curves and the max-candela
    ''' curves.
    ''' </summary>
    Private dashValues() As Single = {3.0F, 3}
    ''' <summary>
    ''' Shared pen whose color and dash style are reset before each curve and each legend swatch.
    ''' </summary>
    Private PlotPen As New Pen(Color.Red, 1)

    ''' <summary>
    ''' Lays out and draws the whole chart and returns the Graphics it drew on. A title of "NONE"
    ''' (any case) suppresses the title and shrinks the title band to 8 pixels, a value that stays
    ''' in plotTop for later calls.
    ''' </summary>
    Public Function DrawPlot(ByVal GraphicsContext As Graphics, ByVal ShowMaxCA As Boolean, _
                                       ByVal MyTitle As String) As Graphics
        Dim fntPrintFont As Font
        Dim barValueLen As Single, NameLen As Single
        Dim l_StrN As Integer, prev_StrN As Integer
        Dim TextWidth As Single, TextHeight As Single
        Dim StrR As Rectangle, Y As Single, DivRgn As Single, RgnDist As Single
        Dim strText As String, i As Integer, j As Integer
        Dim leftMargin As Integer, rightMargin As Integer
        Dim topMargin As Integer, bottomMargin As Integer
        Dim Valstep As Single, PlotCnt As Single
        Dim lPen As Pen
        Dim VertAngstep As Single, startAngle As Single, aAngle As Single
        Dim br As Brush

    g = GraphicsContext
    gCoordType = DC.PhotometryType
    gShowMaxCA = ShowMaxCA

    ' 0 - Get the maximum candela value to set the chart window and make sure
    '     we have a value to start with.
    m_ScaleMax = CSng(IIf(gCoordType = Enums.FormatTypes.TypeC, DC.GetPlotExtentsFromCd(DC.C.MaxCdValue), DC.GetPlotExtentsFromCd(DC.B.MaxCdValue)))

    ' The tick values and the scaling in cCoord divide by this, so a zero maximum is rejected
    ' here.
    If m_ScaleMax = 0 Then
      Throw New Exception("Max Cd cannot equal zero.")
    End If

    ' An empty title gets the default candela caption for both photometry types.
    If MyTitle = "" And gCoordType = Enums.FormatTypes.TypeB Then
      MyTitle = modGlobal.CandelaText & " Distribution"
    ElseIf MyTitle = "" Then
      MyTitle = modGlobal.CandelaText & " Distribution"
    ElseIf UCase(MyTitle) = "NONE" Then
      MyTitle = ""
      Me.plotTop = 8
    End If

    ' Throwaway 1×1 bitmap that only supplies a Graphics for measuring text before the real size
    ' is known.
    Dim TempBitmap As New Bitmap(1, 1)
    Dim TempGraphics As Graphics = Graphics.FromImage(CType(TempBitmap, Image))

    Dim scaleWidth As Single
    Dim sf As New StringFormat
    Dim LegendWidth As Single = 22

    ' The legend band adds 22 pixels to the height only when the legend is shown.
    If mShowLegend = False Then LegendWidth = 0

    'Set up the drawing rectangle of the plot
    Dim m_ChartRect As New Rectangle(0, 0, mWidth - 1, m_Height - 1)

    ' Title band across the top of the bitmap, plotTop pixels high.
    Dim strRf As New RectangleF(0, 1, mWidth - 1, plotTop)


    Dim sfMaxLabelWidth As New StringFormat
    sfMaxLabelWidth.Alignment = StringAlignment.Far
    Dim l_LeftMargin As Integer, l_RightMargin As Integer
    Dim l_LeftAxisWidth As SizeF
    '
    ''''' Y Axis Value width
    l_LeftAxisWidth = Nothing

    'Create text for the longest Y axis labels and find the area they would cover
    If modGlobal.ToPrettyNumber(m_ScaleMax, 0).Length < 4 Then
      scaleWidth = TempGraphics.MeasureString("10000", modGlobal.gdTextFont, _
                                      l_RightMargin, sfMaxLabelWidth).Width + 1

    Else
      scaleWidth = TempGraphics.MeasureString(modGlobal.ToPrettyNumber(m_ScaleMax, 0), modGlobal.gdTextFont, _
                                      l_RightMargin, sfMaxLabelWidth).Width + 1
    End If
    '

    '''' Y Axis Text Width
    ''Create text for the longest X axis labels and find the area they would cover
    TextWidth = TempGraphics.MeasureString("10", modGlobal.gdTextFont, _
                                   l_RightMargin, sfMaxLabelWidth).Width


    ' Side length of the square plot: chart width minus the left label column and the right
    ' reserve, e.g. 289 − (40 + 12) = 237 pixels, used for both width and height.
    l_RightMargin = CInt(m_ChartRect.Width - (scaleWidth + TextWidth))
    gPlotrect = New Rectangle(CInt(scaleWidth), _
                          Me.plotTop, l_RightMargin, l_RightMargin)



    gCenterX = CSng(gPlotrect.Width / 2 + gPlotrect.Left)
    gCenterY = CSng(gPlotrect.Height / 2 + gPlotrect.Top)
    ' Pixels per candela across half the plot width.
    lDiv = CSng(gPlotrect.Width / 2 / m_ScaleMax)
    '''' Fix the height of the plot and let the width vary
    m_Height = CInt(Me.plotTop + LegendWidth + gPlotrect.Height + 12 + 6)
    m_ChartRect = New Rectangle(0, 0, mWidth - 1, m_Height - 1)

    'Create the final plot area
    TempGraphics.Dispose()
    TempBitmap.Dispose()
    ' Final bitmap at the computed size. It is drawn on only when no GraphicsContext was passed
    ' in; otherwise drawing goes to the caller's surface and RastorImage receives this bitmap
    ' undrawn.
    TempBitmap = New Bitmap(mWidth, m_Height)


    If IsNothing(g) Then
      g = Graphics.FromImage(CType(TempBitmap, Image))
    End If

    modGlobal.SetDrawQuality(g)
    Dim linGrBrush As LinearGradientBrush
    Dim l_linGrBrush As LinearGradientBrush

    ' Backgrounds are painted only when not transparent, and transparent is the base-class
    ' default.
    If mTransParent = False Then
      'Create gradient for the plot area
      linGrBrush = New LinearGradientBrush(m_ChartRect, ss.gc_TopGrad, _
                                ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
      l_linGrBrush = New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, _
                                ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)

      g.FillRectangle(linGrBrush, m_ChartRect)
      g.FillRectangle(l_linGrBrush, gPlotrect)
      linGrBrush.Dispose()
      l_linGrBrush.Dispose()
    End If

    Using borderPen As New Pen(ss.Color_Border), gridPen As New Pen(ss.gc_GridLine)
      g.DrawRectangle(borderPen, m_ChartRect)
      g.DrawRectangle(gridPen, gPlotrect)
    End Using

    ' Add overall title
    sf.Alignment = StringAlignment.Center
    Using titleBrush As New SolidBrush(ss.Color_TextTitle)
      g.DrawString(MyTitle, modGlobal.gdTitleFont, titleBrush, strRf, sf)
    End Using

    ' Plot tick Marks in the grid
    PlotCnt = 9
    ' Make sure we use and interval that is large enough
    lPen = New Pen(ss.gc_GridLine, 1)
    ' Nine divisions, giving candela per division and pixels per division.
    Valstep = m_ScaleMax / PlotCnt
    DivRgn = (gPlotrect.Bottom - gPlotrect.Top) / PlotCnt

    ' Eight inner horizontal grid lines; the outer edges come from the plot rectangle's border.
    For i = 1 To CInt(PlotCnt - 1)
      Y = CSng((DivRgn * i)) + gPlotrect.Top
      g.DrawLine(lPen, gPlotrect.Left, Y, gPlotrect.Right, Y)
    Next i

    ' The vertical lines reuse the vertical spacing, which works because the plot area is square.
    For i = 1 To CInt(PlotCnt - 1)
      Y = CSng((DivRgn * i)) + gPlotrect.Left
      g.DrawLine(lPen, Y, gPlotrect.Top, Y, gPlotrect.Bottom)
    Next i
    lPen.Dispose()
    ' Plot numbers at each PlotCnt point

    j = 0
    ' Maxima of 5 or less get one decimal place so the ten labels stay distinct.
    If m_ScaleMax <= 5 Then j = 1

    ' Ten labels run from the maximum at the top down to zero at the bottom. For example, a
    ' maximum of 900 gives 900, 800, … 0, and a label formatted as "0" reads "Cd: 0" to name the
    ' axis.
    For i = 0 To CInt(PlotCnt)
      Y = CSng((DivRgn * i)) + gPlotrect.Top
      strText = modGlobal.ToPrettyNumber(m_ScaleMax - (Valstep * i), j)
      If strText = "0" Then
        strText = "Cd: " & strText
      End If
      ' The 15-pixel box starts 6 pixels above the grid line so the text sits roughly centered on
      ' it.
      g.DrawString(strText, modGlobal.gdTextFont, ss.Brush_Text, New RectangleF(0, Y - 6, scaleWidth, 15), sfMaxLabelWidth)
    Next i

    ' Type B angles run from −90 to 90, so the axis spans 180 degrees in 20-degree steps labelled
    ' −70° to 90°. Type C spans 0 to the last vertical angle; a last angle of 90 gives labels 10°
    ' to 90°.
    If gCoordType = Enums.FormatTypes.TypeB Then
      VertAngstep = 20
      startAngle = -90

      gVertAngMax = 180
    Else
      gVertAngMax = CLng(DC.C.Verticals(DC.C.VerticalCount - 1))
      VertAngstep = CSng(gVertAngMax / PlotCnt)
      startAngle = 0
    End If
    sfMaxLabelWidth.Alignment = StringAlignment.Center
    ' Labels start at the first inner grid line, so the left edge (startAngle) is unlabelled;
    ' Valstep is reused here as each label's x position.
    For i = 1 To CInt(PlotCnt)
      Valstep = CSng((DivRgn * i)) + gPlotrect.Left
      g.DrawString(startAngle + (i * VertAngstep) & DegSymb, modGlobal.gdTextFont, ss.Brush_Text, New RectangleF(Valstep - 9, gPlotrect.Bottom + 2, 26, 10), sfMaxLabelWidth)
    Next i
    ' Anti-aliasing is switched on only for the curves; the legend is drawn in high-speed mode.
    g.SmoothingMode = SmoothingMode.HighQuality
    MakeData()
    g.SmoothingMode = SmoothingMode.HighSpeed

    If mShowLegend Then
      MakeLegend()

    End If

    Me.RastorImage = TempBitmap
    DrawPlot = g
  End Function

    ''' <summary>
    ''' Draws the curves, resetting gIsFirstPlot before each one so it starts fresh, and records
    ''' each drawn curve in IsPlotLine for the legend.
    ''' </summary>
    Private Sub MakeData()

        Dim i As Integer, l As Integer


    ' Type C draws one curve per horizontal plane: 0° blue, 90° red, 180° blue dashed and 270° red
    ' dashed. Each is drawn only if that plane exists (GetHorizontalIndex not −1), plotting
    ' candela against vertical angle.
    If gCoordType = Enums.FormatTypes.TypeC Then
      PlotPen.Color = modGlobal.gc_Blue
      PlotPen.DashStyle = DashStyle.Solid
      l = DC.C.GetHorizontalIndex(0)
      If l <> -1 Then
        gIsFirstPlot = True

        For i = 0 To DC.C.VerticalCount - 1
          Call cCoord(DC.C.Verticals(i), DC.C.Horizontals(l), DC.C.Candelas(i, l))
        Next i
        IsPlotLine(0) = True
      End If


      PlotPen.Color = modGlobal.gc_Red
      PlotPen.DashStyle = DashStyle.Solid
      l = DC.C.GetHorizontalIndex(90)
      If l <> -1 Then

        gIsFirstPlot = True

        For i = 0 To DC.C.VerticalCount - 1
          Call cCoord(DC.C.Verticals(i), DC.C.Horizontals(l), DC.C.Candelas(i, l))
        Next i
        IsPlotLine(1) = True
      End If
      PlotPen.Color = modGlobal.gc_Blue
      PlotPen.DashStyle = DashStyle.Custom
      PlotPen.DashPattern = dashValues
      l = DC.C.GetHorizontalIndex(180)
      If l <> -1 Then
        gIsFirstPlot = True

        For i = 0 To DC.C.VerticalCount - 1
          Call cCoord(DC.C.Verticals(i), DC.C.Horizontals(l), DC.C.Candelas(i, l))
        Next i

        IsPlotLine(2) = True
      End If


      PlotPen.Color = modGlobal.gc_Red
      PlotPen.DashStyle = DashStyle.Custom
      PlotPen.DashPattern = dashValues
      l = DC.C.GetHorizontalIndex(270)
      If l <> -1 Then
        gIsFirstPlot = True
        For i = 0 To DC.C.VerticalCount - 1
          Call cCoord(DC.C.Verticals(i), DC.C.Horizontals(l), DC.C.Candelas(i, l))
        Next i

        IsPlotLine(3) = True
      End If

      ' The purple max-candela plane is added only when it is not one of the four planes already
      ' drawn.
      If gShowMaxCA Then

        PlotPen.Color = modGlobal.gc_Purple
        PlotPen.DashStyle = DashStyle.Solid


        If (DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 0) Or _
                    (DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 90) Or _
                    (DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 180) Or _
                    (DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) = 270) Then
                    ' Don't do anything already plotted.

        Else
                    gIsFirstPlot = True

                    For i = 0 To DC.C.VerticalCount - 1
                        Call cCoord(DC.C.Verticals(i), DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)), _
                                DC.C.Candelas(i, CInt(DC.C.MaxCdHorIndex)))
                    Next i

                    IsPlotLine(4) = True

                End If
            Else
                ' With the option off, slot 4 is cleared so the legend omits it.
                IsPlotLine(4) = False
            End If
        Else

            ' In Type B both center curves are always drawn, so their legend flags are set up
            ' front.
            IsPlotLine(0) = True
            IsPlotLine(1) = True

            PlotPen.Color = modGlobal.gc_Blue
            PlotPen.DashStyle = DashStyle.Solid

            gIsFirstPlot = True

            ' Angles are shifted by 90 so the −90..90 range maps onto the 0..180 axis set in
            ' DrawPlot; this curve sweeps vertical angles at the center horizontal angle.
            For i = 0 To DC.B.VerticalCount - 1
                Call cCoord(90 + DC.B.Verticals(i), 90 + DC.B.Horizontals(DC.B.HorizontalCenterIndex), _
                            DC.B.Candelas(i, DC.B.HorizontalCenterIndex))
            Next i

            PlotPen.Color = modGlobal.gc_Red
            PlotPen.DashStyle = DashStyle.Solid

            gIsFirstPlot = True

            ' The red curve sweeps horizontal angles at the center vertical angle, so the x
            ' position here comes from the horizontal angle.
            For i = 0 To DC.B.HorizontalCount - 1
                Call cCoord(90 + DC.B.Horizontals(i), 90 + DC.B.Verticals(DC.B.VerticalCenterIndex), _
                  DC.B.Candelas(DC.B.VerticalCenterIndex, i))
            Next i

            ' Dashed curves through the max-candela angles are added only when they differ from
            ' the center curves already drawn.
            If ((DC.B.MaxCdHorIndex <> DC.B.HorizontalCenterIndex) And gShowMaxCA) Then

                PlotPen.Color = modGlobal.gc_Blue
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues

                gIsFirstPlot = True

                For i = 0 To DC.B.VerticalCount - 1
                    Call cCoord(90 + DC.B.Verticals(i), 90 + DC.B.Horizontals(CInt(DC.B.MaxCdHorIndex)), _
                                DC.B.Candelas(i, CInt(DC.B.MaxCdHorIndex)))
                Next i
                IsPlotLine(2) = True
            End If

            If ((DC.B.MaxCdVertIndex <> DC.B.VerticalCenterIndex) And gShowMaxCA) Then

                PlotPen.Color = modGlobal.gc_Red
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues

                gIsFirstPlot = True

                For i = 0 To DC.B.HorizontalCount - 1
                    Call cCoord(90 + DC.B.Horizontals(i), 90 + DC.B.Verticals(CInt(DC.B.MaxCdVertIndex)), _
                      DC.B.Candelas(CInt(DC.B.MaxCdVertIndex), i))

                Next i
                IsPlotLine(3) = True
            End If
        End If
    End Sub


  ''' <summary>
  ''' Maps an angle and a candela value to pixels and draws a segment from the previous point: x =
  ''' Va × width / gVertAngMax + Left and y = Bottom − CA × height / m_ScaleMax; the x position
  ''' comes from Va alone. With a 237-pixel plot, gVertAngMax 90, Va 45 and CA at half the scale
  ''' maximum, the point lands 118.5 pixels right of Left and 118.5 pixels above Bottom.
  ''' </summary>
  Private Sub cCoord(ByVal Va As Single, ByVal Ha As Single, ByVal CA As Single)
    Dim xNew As Single, yNew As Single

    'Translate the slope into the x and y coordinates to plot
    xNew = CSng(Va * (gPlotrect.Width / gVertAngMax) + gPlotrect.Left)
    yNew = gPlotrect.Bottom - (CA * (gPlotrect.Height / m_ScaleMax))
    ' Clamps to the bitmap top (y = 0), not to the plot top.
    If yNew <= 0 Then yNew = 0

    ' The first point of a curve only sets the starting position; no line is drawn until the
    ' second point.
    If gIsFirstPlot Then
      LastX = gPlotrect.Left
      LastY = yNew
      gIsFirstPlot = False
    Else
      g.DrawLine(PlotPen, LastX, LastY, xNew, yNew)
    End If
    'Now set the last coordinate to this one
    LastX = xNew
    LastY = yNew
  End Sub

  ''' <summary>
  ''' Draws legend swatches for the curves flagged in IsPlotLine, in two rows 12 pixels apart
  ''' starting 14 pixels below the plot. Solid curves get a filled square and dashed curves an
  ''' outlined square drawn with the dashed pen.
  ''' </summary>
  Private Function MakeLegend() As Single
    Dim lx As Single, ly As Single, s As String

    'Set the legend up depending on polor or cartesion

    Dim startY As Single = CSng(gPlotrect.Bottom + 14)
    Dim startX As Single = gPlotrect.Left
    ' The brush starts blue, which the first Type C entry relies on since it does not set a color.
    Dim br As New SolidBrush(modGlobal.gc_Blue)
    PlotPen.Color = modGlobal.gc_Red
    PlotPen.DashStyle = DashStyle.Solid

    If gCoordType = Enums.FormatTypes.TypeC Then 'Do the C type
      If IsPlotLine(0) Then
                ly = startY
                lx = startX
                s = "- 0° H"

                g.FillRectangle(br, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If IsPlotLine(1) Then
                ly = startY + 12
                lx = startX
                s = "- 90° H"
                br.Color = modGlobal.gc_Red
                g.FillRectangle(br, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If IsPlotLine(2) Then
                ly = startY
                ' A second column 60 pixels to the right holds the dashed planes.
                lx = startX + 60
                s = "- 180° H"
                PlotPen.Color = modGlobal.gc_Blue
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If IsPlotLine(3) Then
                ly = startY + 12
                lx = startX + 60
                s = "- 270° H"
                PlotPen.Color = modGlobal.gc_Red
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If gShowMaxCA And IsPlotLine(4) Then


                ly = startY + 12
                ' Max-candela entries sit near the horizontal center of the plot.
                lx = gCenterX + 9
                s = "- Max Cd: " & DC.C.Horizontals(CInt(DC.C.MaxCdHorIndex)) & DegSymb & " H"
                br.Color = modGlobal.gc_Purple

                g.FillRectangle(br, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
        Else
            If IsPlotLine(0) Then
                ly = startY
                lx = startX
                s = "- Vertical Axis"
                br.Color = modGlobal.gc_Blue
                g.FillRectangle(br, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If IsPlotLine(1) Then
                ly = startY + 12
                lx = startX

                s = "- Horizontal Axis"
                br.Color = modGlobal.gc_Red
                g.FillRectangle(br, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If gShowMaxCA And IsPlotLine(2) Then
                ly = startY
                lx = gCenterX - 9
                s = "- Max Cd: " & DC.B.Horizontals(CInt(DC.B.MaxCdHorIndex)) & DegSymb & " V"
                PlotPen.Color = modGlobal.gc_Blue
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
            End If
            If gShowMaxCA And IsPlotLine(3) Then

                ly = startY + 12
                lx = gCenterX - 9
                s = "- Max Cd: " & DC.B.Verticals(CInt(DC.B.MaxCdVertIndex)) & DegSymb & " H"
                PlotPen.Color = modGlobal.gc_Red
                PlotPen.DashStyle = DashStyle.Custom
                PlotPen.DashPattern = dashValues
                g.DrawRectangle(PlotPen, lx, ly, 9, 9)
                g.DrawString(s, modGlobal.gdLegFont, ss.Brush_Legend, lx + 13, ly - 2)
      End If
    End If
  End Function

  ''' <summary>
  ''' Bitmap assigned by the last DrawPlot call.
  ''' </summary>
  Public RastorImage As Image

  Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)
    MyBase.New(Data, setting)
  End Sub

End Class
