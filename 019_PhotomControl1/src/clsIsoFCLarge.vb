' Renders a fixed 430 × 370 image of an isoilluminance plot for the photometry in DC.C. All
' drawing goes through the shared Graphics g. DrawPlot sets the per-call fields and draws the
' frame and grid. When there is enough downlight, it then calls DeterminePlots to parse the
' contour values and Load_C_Data to fill cDataTable with illuminance per cell. After that it calls
' the Make* helpers for contours, legend, labels, markers and luminaire; these read fields set
' earlier in that sequence. Table rows count upward from the plot bottom, so MakePlot and the
' max-point marker flip the row, and g is disposed before DrawPlot returns.
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Class clsIsoFCLarge
  Inherits clsPlot

  ''' <summary>
  ''' Contour values parsed by DeterminePlots; only the first PlotCount slots come from the current
  ''' list.
  ''' </summary>
  Dim PlotVal(9) As Single
  ''' <summary>
  ''' Colour for each contour slot, set by list position in DeterminePlots.
  ''' </summary>
  Dim PlotColor(9) As Color
  Dim PlotCount As Integer

  Dim gMyScaleMax As Single

  Dim gMaxFc As Single
  ''' <summary>
  ''' Column and row of the cell with the highest candela, recorded by Load_C_Data.
  ''' </summary>
  Dim gMaxFcH As Single
  Dim gMaxFcV As Single

  ''' <summary>
  ''' Illuminance per cell, indexed (row, column) with row 0 at the plot bottom; resized and zeroed
  ''' in each DrawPlot call.
  ''' </summary>
  Dim cDataTable(0, 0) As Single

  ''' <summary>
  ''' Highest candela seen; decides which cell Load_C_Data records as the max point.
  ''' </summary>
  Dim gMaxCD As Single

  ''' <summary>
  ''' Cells across the table; DrawPlot sets it to 301, so 301 cells span the 300-pixel plot.
  ''' </summary>
  Dim gdScale As Integer
  Dim gdWidth As Single
  Dim gdLabels As Boolean
  Dim gdMaxCDLine As Boolean
  Dim gUserPlot As Single
  Dim gdShowPinLine As Boolean

  Dim gdScaleWidth As Single
  Dim gMirrorType As Integer
  Dim gdMH As Single
  Dim gdMHScale As Single
  Dim gdLLF As Single

  Dim gdPlotLines As String

  Dim gCenterY As Single
  Dim gCenterX As Single
  Dim gScaleMax As Single
  Dim gImgWidth As Integer = 430
  Dim gImgHeight As Integer = 370
  Dim _Tilt As Single
  ''' <summary>
  ''' Arrive as image pixel coordinates; DrawPlot converts them to plot offsets with Y measured up
  ''' from the plot bottom.
  ''' </summary>
  Dim _fcPinX As Single
  Dim _fcPinY As Single
  Dim _fcPinValue As Single
  Dim _nPinX As Single
  Dim _nPinY As Single
  Dim gPlotrect As Rectangle
  ''' <summary>
  ''' Graphics of the bitmap being built, shared by every drawing helper and valid only while
  ''' DrawPlot runs.
  ''' </summary>
  Dim g As Graphics
  Dim WidthInt As Integer
  Dim HeightInt As Integer
  Dim gTextFormat As New StringFormat
  Dim gTitleFormat As New StringFormat
  Dim LegBrush As New SolidBrush(gc_Blue)
  ''' <summary>
  ''' Shared by the legends and trace markers, which each set its colour before drawing.
  ''' </summary>
  Dim DashPen As New Pen(Color.FromArgb(120, 0, 0, 250))
  Dim dashValues() As Single = New Single() {3, 3}
  Dim gdGridWidthINT As Integer
  Dim gdLocationINT As Integer

  Public Function DrawPlot(Optional ByRef MyTitle As String = "",
                           Optional ByRef jMountHeight As Single = 10,
                           Optional ByRef GridWidthINT As Integer = 6,
                           Optional ByRef PlotLines As String = "20, 10, 5, 1, 0.5, 0.1",
                           Optional ByVal Tilt As Single = 0,
                           Optional ByVal LocationINT As Single = 6,
                           Optional ByVal fcPinX As Single = -1,
                           Optional ByVal fcPinY As Single = -1,
                           Optional ByRef jUseStreetLabels As Boolean = False,
                           Optional ByRef UseMaxCDLine As Boolean = False,
                           Optional ByVal LLF As Single = 1.0F) As Image

    'default values (prior to any user changes)
    gdScale = 301
    gdLLF = LLF
    gdMHScale = jMountHeight
    ' gdMH is the height used by the calculation, gdMHScale the value shown in the legend;
    ' Load_C_Data may lower both together.
    gdMH = jMountHeight / DistMult
    gdPlotLines = PlotLines
    gdMaxCDLine = UseMaxCDLine
    gdLocationINT = CInt(LocationINT)
    gdLabels = jUseStreetLabels
    _Tilt = Tilt
    _fcPinX = fcPinX
    _fcPinY = fcPinY

    If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
      WidthInt = gdScale / 2
      HeightInt = gdScale / 2
    ElseIf DC.Symmetry = Enums.Symmetry.Symmetrical Then
      WidthInt = gdScale / 2
      HeightInt = gdScale
    Else
      WidthInt = gdScale
      HeightInt = gdScale
    End If

    WidthInt = gdScale
    HeightInt = gdScale
    gdGridWidthINT = GridWidthINT

    ' Half the plot spans gdGridWidthINT mounting heights, so with gdMH 10 and 6 steps gdWidth is
    ' 60 and gdScaleWidth 30; Load_C_Data maps half the table width onto gdWidth.
    gdWidth = gdMH * gdGridWidthINT
    gdScaleWidth = gdWidth / 2

    ' Indices run to gdScale + 1 so MakePlotLines can read one row past gdScale - 1; cells
    ' Load_C_Data skips stay zero.
    ReDim cDataTable(gdScale + 1, gdScale + 1)

    ' Values above 30 raise an error; 30 itself is accepted.
    If GridWidthINT > 30 Then
      Call Err.Raise(vbObjectError, "fcplot", "GridWidth must be in mounting heights and less than 30.")
    End If

    ' An empty title picks a default from the illumination type, and "none" in any letter case
    ' removes it. MyTitle is ByRef, so a variable passed by the caller sees the change.
    If MyTitle = "" Then
      If IllumType = Enums.IlluminationTypes.FootCandle Then
        MyTitle = "Isofootcandle Plot"
      Else
        MyTitle = "Isolux Plot"
      End If
    ElseIf UCase(MyTitle) = "NONE" Then
      MyTitle = ""
    End If

    'Set up Graphics Workspace
    'Set up image area (with background color)
    Dim ImagePTR As New Bitmap(gImgWidth, gImgHeight)

    ' Kept in a field so the Make* helpers draw on this same bitmap.
    g = System.Drawing.Graphics.FromImage(ImagePTR)
    Call SetDrawQuality(g)
    Dim SF As New StringFormat
    Dim ImageXOffset As Single = 50

    'base ImgRect and plot rect
    Dim ImgRect As New Rectangle(0, 0, gImgWidth - 1, gImgHeight - 1)
    Dim TitleRect As New RectangleF(0, 1, gImgWidth - 1, 16)

    'set text format to standard
    gTextFormat.Alignment = StringAlignment.Near
    Dim LeftTextWidth As Single
    Dim BorderWidth As Single
    Dim PlotSize As Integer
    Dim Plot2Size As New SizeF
    LeftTextWidth = g.MeasureString(gdScaleWidth & DistTag & "-", gdTextFont, PlotSize, gTextFormat).Width + 1

    LeftTextWidth = 22
    BorderWidth = 4
    PlotSize = 300
    'Plot internal area set
    gPlotrect = New Rectangle(CInt(LeftTextWidth), CInt(TitleRect.Bottom + 9), PlotSize, PlotSize)

    ' With the plot at left 22, top 26 (title bottom 17 plus 9) and 300 pixels square, the centre
    ' is (172, 176).
    gCenterX = (gPlotrect.Width / 2 + gPlotrect.Left)
    gCenterY = (gPlotrect.Height / 2 + gPlotrect.Top)

    Dim ImgGradientbrush As New LinearGradientBrush(ImgRect, ss.gc_TopGrad, ss.gc_BottomGrad, LinearGradientMode.BackwardDiagonal)
    Dim PlotBrush As New LinearGradientBrush(gPlotrect, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
    g.FillRectangle(ImgGradientbrush, ImgRect)
    g.DrawRectangle(New Pen(ss.Color_Border), ImgRect)
    g.FillRectangle(PlotBrush, gPlotrect)
    g.DrawRectangle(New Pen(ss.gc_GridLine), gPlotrect)
    SF.Alignment = StringAlignment.Center
    'Write Title
    g.DrawString(MyTitle, gdTitleFont, New SolidBrush(ss.Color_TextTitle), TitleRect, SF)

    'set up grid values
    Dim GridWidth As Single

    'Set up label values
    Dim TextVal As String
    Dim LabelHeight As Single = 10
    Dim jj As Integer

    'get gridwith in pixels
    Dim GridLinePen As New Pen(ss.gc_GridLine, 1)

    ' Pixels between grid lines: half the plot over the step count, e.g. 150 / 6 = 25, giving 13
    ' horizontal lines.
    GridWidth = (gCenterY - gPlotrect.Top) / gdGridWidthINT


    gTextFormat.Alignment = StringAlignment.Far
    'Get small grids 

    gTextFormat.Alignment = StringAlignment.Far
    Dim nlt2 As Single
    Dim nlx2 As Single
    Dim nlfc As Single
    For jj = 0 To gdGridWidthINT * 2
      nlt2 = gPlotrect.Top + GridWidth * jj
      ' Labels count steps away from the centre line: with 6 steps, jj = 0 gives 6, jj = 6 gives 0
      ' and jj = 8 gives 2.
      TextVal = CStr(gdGridWidthINT - jj)
      If jj > gdGridWidthINT Then
        TextVal = CStr(jj - gdGridWidthINT)
      End If

      g.DrawLine(GridLinePen, gPlotrect.Left, nlt2, gPlotrect.Right, nlt2)
      'write numbers on grid
      g.DrawString(TextVal, gdTextFont, ss.Brush_Text, New RectangleF(0, nlt2 - 6, LeftTextWidth - 1, 10), gTextFormat)

    Next

    gTextFormat.Alignment = StringAlignment.Center
    'Get small grids 
    For jj = 1 To gdGridWidthINT * 2
      ' The loop starts at 1, leaving the left edge to the plot rectangle's border; labels sit 11
      ' pixels above the plot top.
      nlx2 = gPlotrect.Left + GridWidth * jj
      g.DrawLine(GridLinePen, nlx2, gPlotrect.Top, nlx2, gPlotrect.Bottom)
      'write numbers on grid
      TextVal = ToPrettyNumber(nlfc, 0)
      TextVal = CStr(gdGridWidthINT - jj)
      If jj > gdGridWidthINT Then
        TextVal = CStr(jj - gdGridWidthINT)
      End If
      g.DrawString(TextVal, gdTextFont, ss.Brush_Text, New RectangleF(nlx2 - 9, gPlotrect.Top - 11, LeftTextWidth - 1, 10), gTextFormat)
    Next


    ' Without downlight, or with under 10% of lumens going down, only a message is drawn and no
    ' contours are computed.
    If DC.C.HasDownlight = False Then
      WriteERRORMsg("No downlight to plot.")
    ElseIf DC.C.LumensDownPercent < 10 Then
      WriteERRORMsg("Note: Luminaire downlight is only " & Format(DC.C.LumensDownPercent, "0.0") & "%")
    Else
      'this is important plot values stored to globalcalls
      DeterminePlots()


      ' Image coordinates become plot offsets with Y up from the bottom: a pin at (172, 76)
      ' becomes (150, 250). The default -1 gives X = -23, which hides the pin line.
      _fcPinX = CInt(_fcPinX - gPlotrect.Left)
      _fcPinY = CInt(gPlotrect.Height - (_fcPinY - gPlotrect.Top))

      ' The pin line shows only when both offsets lie inside the 0 to 300 square, edges included.
      gdShowPinLine = _fcPinX >= 0 And _fcPinY >= 0 And _fcPinX <= gPlotrect.Width And _fcPinY <= gPlotrect.Height
      System.Diagnostics.Debug.WriteLine("X:" & _fcPinX)
      System.Diagnostics.Debug.WriteLine("Y:" & _fcPinY)
      System.Diagnostics.Debug.WriteLine("Width:" & gPlotrect.Width)

      ' Must follow DeterminePlots, since its height search and final check read PlotVal(PlotCount
      ' - 1); it also reads the pin at the converted offsets.
      Load_C_Data()

      ' Reads gMaxFc and _fcPinValue, so it has to come after Load_C_Data.
      MakeLegend()
      MakePlotLines()
      If gdLabels Then MakeStreetLabels()

      ' gMaxFcV is a row counted from the bottom; gdScale - gMaxFcV turns it into a row from the
      ' top for MakeTraceLine.
      If gdMaxCDLine Then MakeTraceLine(gMaxFcH, gdScale - gMaxFcV, Color.Red)

      MakeLuminaire()
      ' The pin marker takes plot-pixel offsets, not table cells.
      If gdShowPinLine Then MakeTraceLine2(_fcPinX, _fcPinY, Color.Purple)


    End If


    'Show side box with tilt angle
    If Not _Tilt = 0 Then
      ' The tilt diagram sits 4 pixels right of the plot and 12 below its top.
      MakeSideBox(gPlotrect.Top + 12, gPlotrect.Right + 4, _Tilt, "Tilt Angle: " & _Tilt & "°")
    End If

    ' g is disposed here, so the helpers cannot draw after DrawPlot returns; the bitmap goes to
    ' the caller undisposed.
    ImgGradientbrush.Dispose()
    PlotBrush.Dispose()
    GridLinePen.Dispose()
    g.Dispose()

    Return ImagePTR

  End Function

  ''' <summary>
  ''' Fills cDataTable with illuminance for each cell, with the luminaire at the centre column and
  ''' at a row set by gdLocationINT. For each cell it finds the horizontal angle around the
  ''' luminaire and the vertical angle from straight down. It then interpolates candela between the
  ''' surrounding table angles and applies the inverse-square and cosine law. It also records the
  ''' peak-candela cell and reads the pin's value.
  ''' </summary>
  Public Sub Load_C_Data()
    Dim jj As Integer
    Dim jjX As Integer
    Dim jjY As Integer
    Dim HAngle As Single
    Dim VAngle As Single
    Dim Dist As Single
    Dim Hyp As Single
    Dim Cd1 As Single
    Dim Cd2 As Single
    Dim Cd As Single
    Dim Fc As Single
    Dim H1 As Integer
    Dim H2 As Integer
    Dim V1 As Integer
    Dim V2 As Integer
    Dim VPerc As Single
    Dim HPerc As Single
    Dim PixelSize As Single
    Dim MidX As Single
    Dim CenterX As Single
    Dim CenterY As Single
    ' Kept so the height can be restored if the search below drops under 1.
    Dim OrigMH As Single = gdMH
    Dim LumY As Single

    'lower mount height until the lowest requested value is reached
    For jj = CInt(gdMH) To 1 Step -1
      ' Illuminance straight below the peak candela at the current height, using the cosine law
      ' with 57.32 as degrees per radian. Example: 10000 cd at 0° and a height of 20 gives 10000 /
      ' 400 = 25. Each pass that does not exceed PlotVal(PlotCount - 1) truncates the height to a
      ' whole number and lowers it by one.
      Fc = DC.C.MaxCdValue / gdMH ^ 2 * Math.Cos(DC.C.Verticals(DC.C.MaxCdVertIndex) / 57.32)
      If Fc > PlotVal(PlotCount - 1) Then
        Exit For
      End If
      gdMH = CInt(gdMH) - 1
      gdMHScale = gdMH * DistMult
    Next

    ' If the search ends below 1, the height passed in is used unchanged.
    If gdMH < 1 Then
      gdMH = OrigMH
      gdMHScale = gdMH * DistMult
    End If

    MidX = gdScale / 2
    CenterX = MidX
    ' Luminaire row counted from the bottom: 301 - 6 × (301 / 12) = 150.5 for location 6 with 6
    ' steps, the centre; CenterX is 150.5 whenever gdScale is 301.
    LumY = gdScale - gdLocationINT * (gdScale / (gdGridWidthINT * 2))
    CenterY = LumY
    ' With gdWidth 60 this is about 0.2; doubled at the distance step, a cell 150.5 from the
    ' centre lies 60 units out, the full gdWidth.
    PixelSize = gdWidth / gdScale
    gMaxFc = 0

    For jjY = 0 To HeightInt
      For jjX = 0 To WidthInt
        'horizontal angle and distance from the luminaire
        If jjX >= CenterX And jjY <= CenterY Then
          ' HAngle runs counterclockwise as drawn: 0 toward lower rows (the plot bottom), 90 to
          ' the right, 180 up and 270 to the left.
          If jjX = CenterX And jjY <= CenterY Then
            HAngle = 0
            Dist = CenterY - jjY
          ElseIf jjX > CenterX And jjY = CenterY Then
            HAngle = 90
            Dist = jjX - CenterX
          Else
            ' A cell 10 columns right and 10 rows lower than the luminaire gives atan(1) × 57.32 ≈
            ' 45.
            HAngle = Math.Atan((jjX - CenterX) / (CenterY - jjY)) * 57.32
            Dist = Math.Sqrt((jjX - CenterX) ^ 2 + (CenterY - jjY) ^ 2)
          End If
        ElseIf jjX > CenterX And jjY >= CenterY Then
          ' Right of the luminaire and on or above its row the angle continues from 90: 10 right
          ' and 10 up gives 135.
          HAngle = Math.Atan((jjY - CenterY) / (jjX - CenterX)) * 57.32 + 90
          Dist = Math.Sqrt((jjX - CenterX) ^ 2 + (jjY - CenterY) ^ 2)
        ElseIf jjX <= CenterX And jjY >= CenterY Then
          If jjX = MidX And jjY > CenterY Then
            HAngle = 180
            Dist = jjY - CenterY
          ElseIf jjX < CenterX And jjY = CenterY Then
            HAngle = 270
            Dist = CenterX - jjX
          Else
            HAngle = Math.Atan((CenterX - jjX) / (jjY - CenterY)) * 57.32 + 180
            Dist = Math.Sqrt((CenterX - jjX) ^ 2 + (jjY - CenterY) ^ 2)
          End If
        ElseIf jjX < CenterX And jjY < CenterY Then
          ' Left of and below the luminaire the angle counts back from 360: the diagonal gives
          ' 315.
          HAngle = 360 - Math.Atan((CenterX - jjX) / (CenterY - jjY)) * 57.32
          Dist = Math.Sqrt((CenterY - jjY) ^ 2 + (CenterX - jjX) ^ 2)
        End If

        ' Cell distance becomes a distance in the calculation's units; with gdMH 10, a cell 75
        ' from the centre lies about 30 out.
        Dist *= PixelSize * 2
        Hyp = Math.Sqrt(gdMH ^ 2 + Dist ^ 2)
        ' A distance equal to gdMH gives 45°; Hyp is the slant distance used in the inverse-square
        ' step.
        VAngle = Math.Atan(Dist / gdMH) * 57.32

        'find vertical bins
        VPerc = -1
        ' Finds the vertical angles around VAngle and the fraction between them: with 0, 5, 10 and
        ' VAngle 7, V1 = 1, V2 = 2 and VPerc = 0.4. An exact match sets VPerc to 1. If nothing
        ' brackets VAngle, VPerc stays -1 and the cell keeps zero.
        For jj = 0 To DC.C.VerticalCount - 2
          If DC.C.Verticals(jj) = VAngle Then
            VPerc = 1
            V1 = jj
            V2 = jj + 1
            Exit For
          End If
          If DC.C.Verticals(jj) < VAngle And DC.C.Verticals(jj + 1) > VAngle Then
            VPerc = (VAngle - DC.C.Verticals(jj)) / (DC.C.Verticals(jj + 1) - DC.C.Verticals(jj))
            V1 = jj
            V2 = jj + 1
            Exit For
          End If
        Next

        'find horizontal bins
        HPerc = -1
        ' With one horizontal angle every cell uses column 0 whatever its direction.
        If DC.C.HorizontalCount = 1 Then
          HAngle = DC.C.Horizontals(0)
          HPerc = 1
          H1 = 0
        Else
          ' Angles outside the measured range are folded back by mirroring, depending on the
          ' quarter and which Quadrants flags are set. For example, 135 becomes 45, and 200
          ' becomes 160 when Quadrants(1) is set or 20 when only Quadrants(0) is.
          If HAngle < DC.C.Horizontals(0) Or HAngle > DC.C.Horizontals(DC.C.HorizontalCount - 1) Then
            If HAngle > 270 Then
              If DC.Symmetry <> 0 Then
                If DC.C.Quadrants(2) Then
                  HAngle = 360 - HAngle + 180
                ElseIf DC.C.Quadrants(0) Then
                  HAngle = 360 - HAngle
                ElseIf DC.C.Quadrants(1) Then
                  HAngle = 360 - (HAngle - 90)
                End If
              End If
            ElseIf HAngle > 180 And HAngle <= 270 Then
              If DC.C.Quadrants(1) Then
                HAngle = 180 - (HAngle - 180)
              ElseIf DC.C.Quadrants(0) Then
                HAngle -= 180
              End If
            ElseIf HAngle > 90 And HAngle <= 180 Then
              HAngle = 90 - (HAngle - 90)
            ElseIf HAngle <= 90 Then
              ' Below the first horizontal angle, an unset Quadrants(0) mirrors across 90: 30
              ' becomes 150.
              If Not DC.C.Quadrants(0) Then HAngle = 180 - HAngle
            End If
          End If
        End If

        ' Any exception in the horizontal search is turned into an error raised from this routine.
        Try
          For jj = 0 To DC.C.HorizontalCount - 2
            If DC.C.Horizontals(jj) = HAngle Then
              HPerc = 1
              H1 = jj
              H2 = jj + 1
              Exit For
            End If
            ' A match on the upper angle of a pair sets both H1 and H2 to it, so the last
            ' horizontal angle is also found exactly.
            If DC.C.Horizontals(jj + 1) = HAngle Then
              HPerc = 1
              H1 = jj + 1
              H2 = jj + 1
              Exit For
            End If
            If DC.C.Horizontals(jj) < HAngle And DC.C.Horizontals(jj + 1) > HAngle Then
              HPerc = (HAngle - DC.C.Horizontals(jj)) / (DC.C.Horizontals(jj + 1) - DC.C.Horizontals(jj))
              H1 = jj
              H2 = jj + 1
              Exit For
            End If
            ' On reaching the last pair when its upper angle is above 270, interpolation wraps
            ' toward column 0 across 360: last angle 337.5 and HAngle 350 give HPerc = 12.5 / 22.5
            ' ≈ 0.56.
            If jj + 1 = DC.C.HorizontalCount - 1 And DC.C.Horizontals(jj + 1) > 270 Then
              HPerc = (HAngle - DC.C.Horizontals(jj + 1)) / (360 - DC.C.Horizontals(jj + 1))
              H1 = jj + 1
              H2 = 0
              Exit For
            End If
          Next
        Catch ex As Exception
          Err.Raise(vbObjectError, "ISOFc", "Horizontal array has been exceeded")
          Exit Sub
        End Try

        ' Cells at or past 90° vertical, or where either search failed, are skipped and stay zero.
        If VAngle < 90 And HPerc > -1 And VPerc > -1 Then
          ' Chooses plain lookup, or one-way or two-way linear interpolation through GetRatio:
          ' vertical first at H1 and H2, then between those by HPerc.
          If VPerc = 1 And HPerc = 1 Then
            Cd = DC.C.Candelas(V1, H1)
          ElseIf Not VPerc = 1 And HPerc = 1 Then
            Cd = GetRatio(DC.C.Candelas(V1, H1), DC.C.Candelas(V2, H1), VPerc)
          ElseIf VPerc = 1 And Not HPerc = 1 Then
            Cd = GetRatio(DC.C.Candelas(V1, H1), DC.C.Candelas(V1, H2), HPerc)
          Else
            Cd1 = GetRatio(DC.C.Candelas(V1, H1), DC.C.Candelas(V2, H1), VPerc)
            Cd2 = GetRatio(DC.C.Candelas(V1, H2), DC.C.Candelas(V2, H2), VPerc)
            Cd = GetRatio(Cd1, Cd2, HPerc)
          End If

          ' Example: 1000 cd at gdMH 10 and Dist 10 gives 1000 / 200 × cos 45° ≈ 3.54, then scaled
          ' by IllumMult and the light loss factor.
          Fc = Cd / Hyp ^ 2 * Math.Cos(VAngle / 57.32) * IllumMult * gdLLF
          cDataTable(jjY, jjX) = Fc

          ' The recorded point is the cell of highest candela, and gMaxFc is that cell's
          ' illuminance, not the highest illuminance in the table.
          If Cd > gMaxCD Then
            gMaxFcH = jjX
            gMaxFcV = jjY
            gMaxFc = Fc
            gMaxCD = Cd
          End If

          If DC.Symmetry > 0 Then
            If DC.Symmetry = Enums.Symmetry.QuadSymmetrical Then
            End If
          End If
        End If
      Next
    Next

    ' Pin offsets index the table directly as row and column; offsets outside it, such as the
    ' default, land in the Catch and give -1.
    Try
      _fcPinValue = cDataTable(CInt(_fcPinY), CInt(_fcPinX))
    Catch ex As Exception
      _fcPinValue = -1
    End Try

    ' Warns when the illuminance at the peak-candela cell is below the last listed contour value.
    If gMaxFc < PlotVal(PlotCount - 1) Then WriteERRORMsg("No sufficient fc found, check mount height.")

  End Sub


  ''' <summary>
  ''' Parses gdPlotLines, a comma-separated list, into PlotVal and sets the colour order. It must
  ''' run before Load_C_Data, MakePlotLines and MakeLegend, which read PlotCount and PlotVal.
  ''' </summary>
  Private Sub DeterminePlots()

    Dim ValArray() As String = Split(gdPlotLines, ",")
    PlotCount = ValArray.Length()

    ' More than nine entries raise an error; the default list has six.
    If PlotCount = 0 Then
      Call Err.Raise(100, , "Must request at least one footcandle values.")
    ElseIf PlotCount > 9 Then
      Call Err.Raise(100, , "Too many footcandle values requested, 9 allowed.")
    End If


    ' Colours follow list position, so the first value listed is drawn in gc_Red.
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

    Dim jj As Integer
    Dim jVal As Single
    'validate and set data
    For jj = 0 To PlotCount - 1
      ' A leading point such as ".5" gets a zero in front. NumberStyles.Float allows surrounding
      ' spaces, so " 10" parses as 10. An entry that fails to parse leaves its slot as it was.
      If ValArray(jj).StartsWith(".") Then ValArray(jj) = "0" & ValArray(jj)

      If Single.TryParse(ValArray(jj), Globalization.NumberStyles.Float, USEnglish, jVal) Then
        PlotVal(jj) = jVal
      End If
    Next


  End Sub

  ''' <summary>
  ''' Draws contours as single pixels. For each pair of neighbouring cells, if a contour value lies
  ''' strictly between their illuminances, a pixel of that value's colour goes half a cell between
  ''' them. The first matching value in list order wins, and a value exactly equal to a cell is not
  ''' marked.
  ''' </summary>
  Private Sub MakePlotLines()
    Dim jjX As Integer
    Dim jjY As Integer

    Dim jj As Integer
    Dim g1 As Single
    Dim g2 As Single

    For jjX = 0 To gdScale - 1
      For jjY = 0 To (gdScale - 1)
        g1 = cDataTable(jjY, jjX)
        g2 = cDataTable(jjY + 1, jjX)

        For jj = 0 To PlotCount - 1
          ' Cells 4.8 and 5.2 around the value 5 put a pixel at row jjY + 0.5 in column jjX.
          If (PlotVal(jj) > g1 And PlotVal(jj) < g2) Or (PlotVal(jj) < g1 And PlotVal(jj) > g2) Then
            MakePlot((jjX), jjY + 0.5, PlotColor(jj))
            Exit For
          End If
        Next

        ' Same test with indices swapped, walking along a row so contours crossing between columns
        ' are marked too.
        g1 = cDataTable(jjX, jjY) 'reverse horizontal and vertical check
        g2 = cDataTable(jjX, jjY + 1)

        For jj = 0 To PlotCount
          If (PlotVal(jj) < g1 And PlotVal(jj) > g2) Or (PlotVal(jj) > g1 And PlotVal(jj) < g2) Then
            MakePlot(jjY + 0.5, jjX, PlotColor(jj))
            Exit For
          End If
        Next

      Next

    Next


  End Sub

  ''' <summary>
  ''' Maps table coordinates to a pixel at 300 / 301 pixels per cell, flipping the row so row 0
  ''' lands at the plot bottom; (150.5, 150.5) maps to (150, 150) from the plot's top-left.
  ''' </summary>
  Public Sub MakePlot(ByVal xVal As Single, ByVal yVal As Single, ByVal MyColor As Color)
    'pass in x & y values
    'add to point to graph
    Dim DX As Single
    Dim DY As Single

    yVal = gdScale - yVal

    DY = (gPlotrect.Height / gdScale) * yVal
    DX = (gPlotrect.Width / gdScale) * xVal
    Using PixelBrush As New SolidBrush(MyColor)
      g.FillRectangle(PixelBrush, gPlotrect.Left + DX, gPlotrect.Top + DY, 1, 1)
    End Using

  End Sub

  ''' <summary>
  ''' Linear interpolation from v1 toward v2 by Perc; both branches equal v1 + (v2 - v1) × Perc.
  ''' Example: 100 and 200 at 0.25 give 125; 200 and 100 at 0.25 give 175.
  ''' </summary>
  Public Function GetRatio(ByVal v1 As Single, ByVal v2 As Single, ByVal Perc As Single) As Single
    'used to extrap ratio from 2 points
    Dim V3 As Single
    If v1 = v2 Then
      V3 = v1
    ElseIf v1 > v2 Then
      V3 = (v1 - v2) * Perc
      V3 = v1 - V3
    Else
      V3 = (v2 - v1) * Perc
      V3 = v1 + V3
    End If

    Return V3

  End Function

  ''' <summary>
  ''' Draws a red message 20 pixels above the plot centre on g, so it works only while DrawPlot
  ''' holds a live Graphics.
  ''' </summary>
  Private Sub WriteERRORMsg(ByVal s As String)
    Dim rr2 As New RectangleF(gPlotrect.Left, gCenterY - 20, gPlotrect.Right, 15)
    gTextFormat.Alignment = StringAlignment.Center
    g.DrawString(s, gdLegFont, New SolidBrush(Color.Red), rr2, gTextFormat)
  End Sub

  ''' <summary>
  ''' Draws the contour key below the plot, the max and pin legends to its right, and mounting
  ''' height, grid width and LLF beside the plot.
  ''' </summary>
  Public Sub MakeLegend()
    '3 legends on top
    'legend notices for CD circle, input pin max cd pin
    'mounting height, box width, LLF

    Dim LegLeft As Single
    Dim LegTop As Single
    Dim jj As Integer
    Dim s As String
    Dim LegTopStart As Single = gPlotrect.Bottom + 7
    Dim LegLeftStart As Single = gPlotrect.Left - 16

    'top information
    'Start Legend 
    LegTop = LegTopStart
    ' Three rows of up to three swatches 65 pixels apart, row jj showing values jj, jj + 3 and jj
    ' + 6; the default list gives rows 20 and 1, 10 and 0.5, 5 and 0.1. Values of zero or less are
    ' left out.
    For jj = 0 To 2
      If PlotVal(jj) > 0 Then
        LegLeft = LegLeftStart
        g.FillRectangle(New SolidBrush(PlotColor(jj)), LegLeft, LegTop, 9, 9)
        g.DrawString(PlotVal(jj) & IllumTag, gdLegFont, ss.Brush_Legend, LegLeft + 11, LegTop - 2)
      End If
      If PlotVal(jj + 3) > 0 Then
        LegLeft = LegLeft + 65
        g.FillRectangle(New SolidBrush(PlotColor(jj + 3)), LegLeft, LegTop, 9, 9)
        g.DrawString(PlotVal(jj + 3) & IllumTag, gdLegFont, ss.Brush_Legend, LegLeft + 11, LegTop - 2)
      End If
      If PlotVal(jj + 6) > 0 Then
        LegLeft = LegLeft + 65
        g.FillRectangle(New SolidBrush(PlotColor(jj + 6)), LegLeft, LegTop, 9, 9)
        g.DrawString(PlotVal(jj + 6) & IllumTag, gdLegFont, ss.Brush_Legend, LegLeft + 11, LegTop - 2)
      End If
      LegTop += 12
    Next

    'add notice above top right for max point dash line
    ' and user selected pin point

    LegTop = LegTopStart
    LegLeft = 190

    Dim v As New Rectangle(CInt(LegLeft), CInt(LegTop), 21, 13)

    'Max Fc object
    If gdMaxCDLine Then
      ' Precision shrinks with size: above 9 one decimal, above 1 two, otherwise three.
      s = "Point of Max " & UCase(IllumTag.Trim) & ": " & ToPrettyNumber(gMaxFc, 3)
      If gMaxFc > 9 Then
        s = "Point of Max " & UCase(IllumTag.Trim) & ": " & ToPrettyNumber(gMaxFc, 1)
      ElseIf gMaxFc > 1 Then
        s = "Point of Max " & UCase(IllumTag.Trim) & ": " & ToPrettyNumber(gMaxFc, 2)
      End If
      DashPen.DashStyle = Drawing2D.DashStyle.Custom
      DashPen.DashPattern = dashValues
      ' used as cd legend
      DashPen.Color = Color.Red

      g.DrawLine(DashPen, v.Left, CSng(v.Top + (v.Height / 2)), v.Right, CSng(v.Top + (v.Height / 2)))
      g.DrawString(s, gdLegFont, ss.Brush_Legend, LegLeft + 28, LegTop)
    End If

    'USER point
    'pin on graph

    If gdShowPinLine Then

      ' The pin legend sits one 12-pixel row below the max legend.
      LegTop = LegTopStart + 12
      LegLeft = 190
      Dim s2 As String = ToPrettyNumber(_fcPinValue, 3)
      If _fcPinValue > 9 Then
        s2 = ToPrettyNumber(_fcPinValue, 1)
      ElseIf _fcPinValue > 1 Then
        s2 = ToPrettyNumber(_fcPinValue, 2)
      End If
      s = "User Defined " & UCase(IllumTag.Trim) & " Point: " & s2

      'dash line for second value 
      DashPen.Color = Color.Purple

      v = New Rectangle(CInt(LegLeft), CInt(LegTop), 21, 13)

      g.DrawLine(DashPen, v.Left, CSng(v.Top + (v.Height / 2)), v.Right, CSng(v.Top + (v.Height / 2)))
      g.DrawString(s, gdLegFont, ss.Brush_Legend, LegLeft + 28, LegTop)
    End If


    'B Text section

    LegTop = gCenterY + 60
    ' Right-aligned in 100-pixel boxes from the plot's right edge, starting 60 pixels below the
    ' plot centre.
    gTitleFormat.Alignment = StringAlignment.Far 'end

    Dim rr As RectangleF

    rr = New RectangleF(gPlotrect.Right, LegTop, 100, 15)

    g.DrawString("Mount Height: " & Math.Round(gdMHScale, 1) & DistTag, gdLegFont, New SolidBrush(ss.Color_TextLegend), rr, gTitleFormat)
    LegTop += 15

    rr = New RectangleF(gPlotrect.Right, LegTop, 100, 15)
    ' Shows gdWidth, the centre-to-edge distance used by Load_C_Data.
    g.DrawString("Grid Width: " & Math.Round(gdScaleWidth * 2, 1) & DistTag, gdLegFont, New SolidBrush(ss.Color_TextLegend), rr, gTitleFormat)

    LegTop += 30
    rr = New RectangleF(gPlotrect.Right, LegTop, 100, 15)
    g.DrawString("Total LLF: " & CStr(gdLLF), gdLegFont, New SolidBrush(ss.Color_TextLegend), rr, gTitleFormat)

  End Sub

  ''' <summary>
  ''' Draws two translucent boxes at the plot's left: House Side at the top and Street Side at the
  ''' bottom, the direction Load_C_Data treats as HAngle 0.
  ''' </summary>
  Public Sub MakeStreetLabels()
    'draw box on street and house side.
    Dim ImgRect As RectangleF
    Dim PW As Single = 66.0F
    Const PH As Single = 14
    Dim Placement As Integer
    Dim s As StringFormat

    'write text
    s = New StringFormat

    Placement = gPlotrect.Left + 8
    s.Alignment = StringAlignment.Center
    ImgRect = New RectangleF(Placement, gPlotrect.Top + 8, PW, PH)


    Dim gradientbrush As New LinearGradientBrush(ImgRect, Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), LinearGradientMode.Vertical)
    Dim BC As New Pen(Color.FromArgb(140, ss.gc_GridLine.R, ss.gc_GridLine.G, ss.gc_GridLine.B))
    g.FillRectangle(gradientbrush, ImgRect)
    g.DrawRectangle(BC, ImgRect.Left, ImgRect.Top, ImgRect.Width, ImgRect.Height)

    g.DrawString("House Side", gdLegFont, LegBrush, ImgRect, s)

    'Second one bottom
    ImgRect = New RectangleF(Placement, gPlotrect.Bottom - 12 - 8, PW, PH)

    gradientbrush = New LinearGradientBrush(ImgRect, Color.FromArgb(90, ss.gc_TopGrad.R, ss.gc_TopGrad.G, ss.gc_TopGrad.B), Color.FromArgb(120, ss.gc_BottomGrad.R, ss.gc_BottomGrad.G, ss.gc_BottomGrad.B), LinearGradientMode.Vertical)
    g.FillRectangle(gradientbrush, ImgRect)
    g.DrawRectangle(BC, ImgRect.Left, ImgRect.Top, ImgRect.Width, ImgRect.Height)
    g.DrawString("Street Side", gdLegFont, LegBrush, ImgRect, s)

  End Sub

  ''' <summary>
  ''' Draws a tilt diagram: a 90 × 45 box under the title, a dashed centre line, a red dashed line
  ''' at the tilt angle from the top middle, and a small square rotated about that point.
  ''' </summary>
  Public Sub MakeSideBox(ByVal t As Single, ByVal l As Single, ByVal ang As Single, ByVal Title As String)


    'this goes on side of graph and holds the angled panels

    Dim StartHeight As Single = 50
    Const BoxWidth As Single = 90
    Dim rrTitle As New RectangleF(l, t, 90, 18)
    Dim rr As New Rectangle(CInt(l), CInt(t + 21), CInt(BoxWidth), 45)
    Dim MidX As Single = (rr.Width / 2 + rr.Left)
    Dim MidY As Single = (rr.Height / 2 + rr.Top)
    Dim ColorGrad As LinearGradientBrush

    ColorGrad = New LinearGradientBrush(rr, ss.gc_TopGradWin, ss.gc_BottomGradWin, LinearGradientMode.BackwardDiagonal)
    gTitleFormat.Alignment = StringAlignment.Center
    'add title to box
    g.DrawString(Title, gdLegFont, New SolidBrush(ss.Color_TextLegend), rrTitle, gTitleFormat)

    g.FillRectangle(ColorGrad, rr)
    g.DrawRectangle(New Pen(ss.gc_GridLine), rr)
    'middle line and center pt
    Dim GridLinePen As New Pen(ss.gc_GridLine, 1)
    Dim dValues() As Single = New Single() {2, 2}
    GridLinePen.DashStyle = Drawing2D.DashStyle.Custom
    GridLinePen.DashPattern = dValues
    l = rr.Left + (rr.Width / 2)
    g.DrawLine(GridLinePen, l, rr.Top, l, rr.Bottom)

    GridLinePen.DashStyle = Drawing2D.DashStyle.Solid
    g.DrawRectangle(GridLinePen, rr)
    t = rr.Top
    'mid top point
    'create square and put color inside
    Dim pen1 As New Pen(Color.Blue, 1) 'b
    Dim penTan As New Pen(Color.Red, 1)
    Dim dLen As Single = 10

    t = rr.Top + dLen / 2
    l = MidX + dLen / 2

    Dim myMatrix As New Drawing2D.Matrix
    Dim RotPoint As New PointF(MidX, rr.Top)
    Dim Square As New Rectangle(CInt(l), CInt(t), dLen, dLen)
    Dim ColorGradC2 As LinearGradientBrush

    ColorGradC2 = New LinearGradientBrush(Square, Color.LightGray, Color.SlateGray, LinearGradientMode.Vertical)


    ' Horizontal run of the tilt line over the box height: 45 × tan 30° ≈ 26 for a 30° tilt.
    Dim HypFeet As Single = rr.Height * Math.Tan(Math.Abs(ang) / 57.29578F)
    GridLinePen.DashStyle = Drawing2D.DashStyle.Custom
    GridLinePen.DashPattern = dValues
    GridLinePen.Color = Color.Red

    'to handle 0-90
    If ang >= 0 Then

      ' If the run fits in half the width the line ends on the bottom edge. Otherwise it ends on
      ' the side at depth half-width × tan(90 - angle): for 60° that is 45 × tan 30° ≈ 26.
      If HypFeet <= rr.Width / 2 Then
        g.DrawLine(GridLinePen, MidX, rr.Top, MidX + HypFeet, rr.Bottom)
      Else

        HypFeet = (rr.Width / 2) * Math.Tan((90 - ang) / 57.29578F)

        g.DrawLine(GridLinePen, MidX, rr.Top, rr.Right, rr.Top + HypFeet)
      End If

      ' The square turns by -ang about the top middle; for a negative angle, 360 - ang is the same
      ' turn.
      myMatrix.RotateAt(-ang, RotPoint, MatrixOrder.Append)
    Else
      If HypFeet <= rr.Width / 2 Then
        g.DrawLine(GridLinePen, MidX, rr.Top, MidX - HypFeet, rr.Bottom)
      Else
        HypFeet = (rr.Width / 2) * Math.Tan((90 - Math.Abs(ang)) / 57.29578F)
        g.DrawLine(GridLinePen, MidX, rr.Top, rr.Left, rr.Top + HypFeet)
      End If
      myMatrix.RotateAt(360 - ang, RotPoint, MatrixOrder.Append)

    End If


    g.Transform = myMatrix
    g.FillRectangle(ColorGradC2, MidX - (dLen / 2), rr.Top - (dLen / 2), dLen, dLen)
    g.DrawRectangle(New Pen(Color.SlateGray), MidX - (dLen / 2), rr.Top - (dLen / 2), dLen, dLen)
    ' Resetting right after the square keeps later drawing on g unrotated.
    g.ResetTransform()

  End Sub

  ''' <summary>
  ''' Draws the luminaire square centred across the plot and gdLocationINT steps of 301 / (2 ×
  ''' gdGridWidthINT) down from the top; location 6 with 6 steps centres it near 150 pixels.
  ''' </summary>
  Public Sub MakeLuminaire()
    Dim StartHeight As Single = 50
    Dim PenGen As New Pen(ss.gc_GridLine, 1)

    Dim rr As Rectangle
    Dim dLen As Single = 10
    Dim y1, x1 As Single
    Dim yGridw As Single = gdScale / (gdGridWidthINT * 2)

    y1 = gPlotrect.Top + (gdLocationINT * yGridw) - (dLen / 2)


    x1 = gPlotrect.Left + (gPlotrect.Width / 2) - (dLen / 2)

    'create square and put color inside

    rr = New Rectangle(CInt(x1), CInt(y1), CInt(dLen), CInt(dLen))
    Dim ColorGradC2 As LinearGradientBrush

    ColorGradC2 = New LinearGradientBrush(rr, Color.LightGray, Color.SlateGray, LinearGradientMode.Vertical)

    g.FillRectangle(ColorGradC2, x1, y1, dLen, dLen)
    g.DrawRectangle(New Pen(Color.SlateGray), x1, y1, dLen, dLen)


  End Sub

  ''' <summary>
  ''' Marks a point given in table cells, already counted from the top, scaled by 300 / 301 like
  ''' MakePlot, with a 26-pixel dashed cross and a filled dot.
  ''' </summary>
  Private Sub MakeTraceLine(ByVal MyX As Single, ByVal MyY As Single, ByVal MyColor As Color)
    'make lines on percentage line start and stop
    DashPen.Color = MyColor
    DashPen.DashStyle = Drawing2D.DashStyle.Custom
    DashPen.DashPattern = dashValues

    Dim DX As Single
    Dim DY As Single

    DY = (gPlotrect.Height / gdScale) * MyY
    DX = (gPlotrect.Width / gdScale) * MyX

    g.DrawLine(DashPen, gPlotrect.Left + DX - 13, gPlotrect.Top + DY, gPlotrect.Left + DX + 13, gPlotrect.Top + DY)
    g.DrawLine(DashPen, gPlotrect.Left + DX, gPlotrect.Top + DY - 13, gPlotrect.Left + DX, gPlotrect.Top + DY + 13)

    Dim v As New Rectangle(CInt(gPlotrect.Left + DX - 2), CInt(gPlotrect.Top + DY - 2), 5, 5)
    g.FillEllipse(New SolidBrush(MyColor), v)
  End Sub
  ''' <summary>
  ''' Marks a point given in plot pixels with Y up from the bottom. Dashed lines run from the left
  ''' edge and from the top edge to 10 pixels past the point, and a dot is drawn on it.
  ''' </summary>
  Private Sub MakeTraceLine2(ByVal MyX As Single, ByVal MyY As Single, ByVal MyColor As Color)
    'make lines on percentage line start and stop
    DashPen.Color = MyColor
    DashPen.DashStyle = Drawing2D.DashStyle.Custom
    DashPen.DashPattern = dashValues

    Dim DY As Single
    Dim DX As Single

    ' Undoes the upward Y from DrawPlot: pin Y 250 lands 50 pixels below the top.
    DY = gPlotrect.Height - MyY
    DX = MyX

    g.DrawLine(DashPen, gPlotrect.Left, gPlotrect.Top + DY, gPlotrect.Left + DX + 10, gPlotrect.Top + DY)
    g.DrawLine(DashPen, gPlotrect.Left + DX, gPlotrect.Top, gPlotrect.Left + DX, gPlotrect.Top + DY + 10)

    Dim v As New Rectangle(CInt(gPlotrect.Left + DX - 2), CInt(gPlotrect.Top + DY - 2), 4, 4)
    g.FillEllipse(New SolidBrush(MyColor), v)
  End Sub

  ''' <summary>
  ''' Euclidean distance; absolute differences make argument order irrelevant, e.g. (0, 0) and (3,
  ''' 4) give 5.
  ''' </summary>
  Public Function Points_DistBetween(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As Single
    'distance between two points using pythagoriums theory
    Dim HDist As Single
    Dim VDist As Single

    If X1 < X2 Then
      HDist = X2 - X1
    Else
      HDist = X1 - X2
    End If

    If Y1 < Y2 Then
      VDist = Y2 - Y1
    Else
      VDist = Y1 - Y2
    End If

    Return CSng(Math.Sqrt((HDist ^ 2) + (VDist ^ 2)))

  End Function

  Public Sub New(ByVal Data As DataClass, ByVal setting As SessionSettings)

    MyBase.New(Data, setting)
  End Sub


End Class
