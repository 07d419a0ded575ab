' Builds an HTML table of glare values for fixed room widths and lengths, five ceiling/wall/floor
' reflectance sets and two luminaire orientations. WriteGlareTable stores the DataClass, fills the
' room lengths in Init, and runs UnifiedGlareRating. That method calls LuminaireData and RoomData,
' then sums a contrast term over the luminaire grid into mf_Glare for each room set, reflectance
' set and orientation. RoomData turns the DataClass lumen zones into mf_Illum using UK_UGICalcs
' zonal multipliers and transfer factors. Results pass between methods through class fields, so
' each must run after the one that fills what it reads.
Option Strict Off
Option Explicit On

Partial Public Class UK_UGITable
#Region "Class Variables"
    Private _Title As String = "Uncorrected Glare Indices"
    Private DC As DataClass
    Private Calcs As New UK_UGICalcs()
    Private DataOps As PhotoDataOps

    ''' <summary>
    ''' The room-set loops in RoomData, UnifiedGlareRating and GlareIndex run over this many entries
    ''' of ml_Width and ml_Length.
    ''' </summary>
    Private ml_NumRoomSets As Long = 4
    Private ml_Width() As Long = {2, 4, 8, 12}
    Private ml_Length() As Long
    Private ml_Height As Long

    Private ml_NumLumsWide As Long
    Private ml_NumLumsLong As Long

    ''' <summary>
    ''' Luminaire grid data indexed by column across the width and row along the length; intensity
    ''' and area add a third index for orientation.
    ''' </summary>
    Private mudt_LumLocation(,) As modGlobal.type_3D
    Private md_LumIntensity(,,) As Double
    Private mf_LumArea(,,) As Single

    Private mf_LumDistance(,) As Single
    Private mf_PositionIndex(,) As Single

    Private mf_Illum(,) As Single
    Public mf_Glare(,,) As Single
    Private mf_TR() As Single = New Single(0 To 30) {}
    Private mf_HR() As Single = New Single(0 To 19) {}
    Private md_PI(30, 19) As Double

    Dim RoomHeight As Single = 2
    Dim NumRefl As Integer = 5
    ''' <summary>
    ''' Percent values; the same index across the three arrays forms one reflectance set, and
    ''' RoomData divides by 100 before passing them on.
    ''' </summary>
    Dim CeilingRefl() As Single = {70, 70, 50, 50, 30}
    Dim WallRefl() As Single = {50, 30, 30, 30, 30}
    Dim FloorRefl() As Single = {20, 20, 20, 20, 20}
    Dim NumLumOrients As Integer = 2
    Dim LumOrientation() As Single = {0, 90}
    Dim LumOrientationText() As String = {"Viewed Endwise", "Viewed Crosswise"}
    Dim NumWidths As Integer = 4
    Dim RoomWidths() As Single = {2, 4, 8, 12}
    ''' <summary>
    ''' Filled by Init: RoomLengthCount(w) says how many entries of RoomLengths(w, ·) are printed
    ''' for width index w.
    ''' </summary>
    Dim RoomLengthCount(3) As Integer
    Dim RoomLengths(3, 6) As Single



#End Region
#Region "Public Procedures"
    ''' <summary>
    ''' DC and DataOps are assigned first because RoomData, reached through UnifiedGlareRating,
    ''' reads DC; Init must run before the row loop reads RoomLengthCount.
    ''' </summary>
    Public Function WriteGlareTable(ByVal myDC As DataClass) As String
        DC = myDC
        DataOps = New PhotoDataOps(DC)

        Dim tableString As New System.Text.StringBuilder
        Dim numColumns As Integer

        Call Init()
        Call Me.UnifiedGlareRating()
        'numColumns is 2 for first 2 columns and 5 for the 5 reflectance values for each orientation
        numColumns = 2 + (NumLumOrients * NumRefl)
        tableString.AppendLine("<TABLE class='bSectionTable' cellSpacing='0' cellPadding='0' border=1><TR><TH class=bSectionHeader COLSPAN='" & numColumns & "'>" & _Title & "</TH></TR>")
        tableString.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Ceiling Cavity Reflectance</TD>")
        Dim LumOrient As Integer
        ' Each reflectance row repeats the five values once per orientation, filling the ten cells
        ' under the two orientation headers.
        For LumOrient = 0 To (NumLumOrients - 1)
            Dim CeilReflect As Integer
            For CeilReflect = 0 To NumRefl - 1
                tableString.AppendLine("<TD class='bLumenCenter'>" & CeilingRefl(CeilReflect) & "%</TD>")
            Next
        Next
        tableString.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Wall Cavity Reflectance</TD>")
        For LumOrient = 0 To (NumLumOrients - 1)
            Dim WallReflect As Integer
            For WallReflect = 0 To NumRefl - 1
                tableString.AppendLine("<TD class='bLumenCenter'>" & WallRefl(WallReflect) & "%</TD>")
            Next
        Next
        tableString.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Floor Cavity Reflectance</TD>")
        For LumOrient = 0 To (NumLumOrients - 1)
            Dim FloorReflect As Integer
            For FloorReflect = 0 To NumRefl - 1
                tableString.AppendLine("<TD class='bLumenCenter'>" & FloorRefl(FloorReflect) & "%</TD>")
            Next
        Next

        'output room dimensions
        tableString.AppendLine("<TR><TD colspan=2 class='bLumenCenter'>Room Dimensions</TD>")
        For LumOrient = 0 To NumLumOrients - 1
            tableString.AppendLine("<TD class='bLumenCenter' colspan='" & NumRefl & "'><b>" & LumOrientationText(LumOrient) & "</b></TD>")
        Next
        tableString.AppendLine("<TR><TD class='bLumenCenter'>Room Width</TD>")
        tableString.AppendLine("<TD class='bLumenCenter'>Room Length</TD>")
        For LumOrient = 0 To NumLumOrients - 1
            tableString.AppendLine("<TD class='bLumenCenter' colspan='" & NumRefl & "'>&nbsp;</TD>")
        Next
        Dim WidthCount As Integer
        Dim RefCount As Integer
        Dim LengthCount As Integer
        Dim RowCount As Integer = 0
        ' Init gives 6 + 6 + 4 + 3 = 19 rows; the width is printed only on the first row of each
        ' group.
        For WidthCount = 0 To RoomWidths.Length - 1
            For LengthCount = 0 To RoomLengthCount(WidthCount) - 1

                If LengthCount = 0 Then
                    tableString.AppendLine("<TR><TD class='bLumenCenter'>" & RoomWidths(WidthCount) & "H</TD>")
                Else
                    tableString.AppendLine("<TR><TD class='bLumenCenter'>&nbsp;</TD>")
                End If
                tableString.AppendLine("<TD class='bLumenCenter'>" & RoomLengths(WidthCount, LengthCount) & "H</TD>")
                'output glare values for this width & length set
                For LumOrient = 0 To NumLumOrients - 1
                    For RefCount = 0 To NumRefl - 1
                        If LengthCount = 4 And WidthCount = 0 Then
                            Dim ls As String
                            ls = ""
                        End If
                        If LengthCount = 3 And WidthCount = 1 Then
                            Dim ls As String
                            ls = ""
                        End If
                        ' RowCount runs across all printed rows and is the first index into
                        ' mf_Glare; values are rounded to two decimals.
                        tableString.AppendLine("<TD class='bLumenCenter'>" & Math.Round(mf_Glare(RowCount, RefCount, LumOrient), 2) & "</TD>")
                    Next
                Next
                RowCount += 1
                tableString.AppendLine("</TR>")
            Next

        Next
        tableString.AppendLine("<TR><TD colspan='" & 2 + (NumRefl * NumLumOrients) & "' class='bLumenCenter'>Calculated in accordance with CIBSE Technical Memorandum No. 10/1985</TD></TR>")
        tableString.AppendLine("</TABLE>")
        Return tableString.ToString
    End Function
#End Region
#Region "Private Procedures"

    ''' <summary>
    ''' Widths 2 and 4 get six lengths, 8 gets four and 12 gets three; slots set to 0 are never
    ''' printed because RoomLengthCount stops before them.
    ''' </summary>
    Private Sub Init()
        RoomLengthCount(0) = 6
        RoomLengths(0, 0) = 2
        RoomLengths(0, 1) = 3
        RoomLengths(0, 2) = 4
        RoomLengths(0, 3) = 6
        RoomLengths(0, 4) = 8
        RoomLengths(0, 5) = 12
        RoomLengthCount(1) = 6
        RoomLengths(1, 0) = 2
        RoomLengths(1, 1) = 3
        RoomLengths(1, 2) = 4
        RoomLengths(1, 3) = 6
        RoomLengths(1, 4) = 8
        RoomLengths(1, 5) = 12
        RoomLengthCount(2) = 4
        RoomLengths(2, 0) = 4
        RoomLengths(2, 1) = 6
        RoomLengths(2, 2) = 8
        RoomLengths(2, 3) = 12
        RoomLengths(2, 4) = 0
        RoomLengths(2, 5) = 0
        RoomLengthCount(3) = 3
        RoomLengths(3, 0) = 4
        RoomLengths(3, 1) = 6
        RoomLengths(3, 2) = 8
        RoomLengths(3, 3) = 0
        RoomLengths(3, 4) = 0
        RoomLengths(3, 5) = 0

    End Sub
    Private Sub StartMethods()
    End Sub

    ''' <summary>
    ''' For each room set, reflectance set and orientation, sums a term proportional to
    ''' intensity^1.6 / (area^0.8 × position index^1.6 × distance^1.6 × illuminance), then stores
    ''' 10·log10(half the sum).
    ''' </summary>
    Private Function GlareIndex() As Single
        Dim llf_Constants() As Single
        Dim ll_WidthCount As Long
        Dim ll_LengthCount As Long
        Dim ll_SolidAngle As Single

        Dim ll_ReflCount As Long
        Dim ll_ObserverCount As Long

        Dim ll_ColCount As Long
        Dim ll_LineCount As Long

        Dim lf_Contrast As Single
        Dim lf_ThisGI As Single
        Dim lf_SumContrast As Single
        Dim lf_ThisArea As Single

        Call LuminaireData()
        Call RoomData()

        ReDim mf_Glare(0 To ml_NumRoomSets, 0 To NumRefl, 0 To NumLumOrients)

        For ll_WidthCount = 0 To ml_NumRoomSets - 1
            For ll_ReflCount = 0 To NumRefl - 1
                For ll_ObserverCount = 0 To NumLumOrients - 1
                    lf_SumContrast = 0
                    ' ml_Width columns centred on ml_NumLumsWide / 2: for 24 columns and width 4
                    ' this runs from 10 to 13.
                    For ll_ColCount = (ml_NumLumsWide / 2) - (ml_Width(ll_WidthCount) / 2) To (ml_NumLumsWide / 2) + (ml_Width(ll_WidthCount) / 2) - 1
                        For ll_LineCount = 0 To ml_Length(ll_WidthCount) - 1
                            lf_ThisArea = mf_LumArea(ll_ColCount, ll_LineCount, ll_ObserverCount) / (mf_LumDistance(ll_ColCount, ll_LineCount) ^ 2)
                            ll_SolidAngle = 2.827433388230814 / ((mf_PositionIndex(ll_ColCount, ll_LineCount) ^ 1.6) * _
                                (mf_LumDistance(ll_ColCount, ll_LineCount) ^ 1.6))
                            lf_Contrast = ll_SolidAngle * (md_LumIntensity(ll_ColCount, ll_LineCount, ll_ObserverCount) ^ 1.6) / _
                                (mf_LumArea(ll_ColCount, ll_LineCount, ll_ObserverCount) ^ 0.8) / mf_Illum(ll_WidthCount, ll_ReflCount)
                            lf_SumContrast = lf_SumContrast + lf_Contrast
                        Next
                    Next
                    ' A zero sum gives −Infinity, which the clamp below turns into 0.
                    mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) = 10 * Math.Log(0.5 * lf_SumContrast) / Math.Log(10)
                    If mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) < 0 Then mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) = 0
                Next
            Next
        Next
    End Function

    ''' <summary>
    ''' Sums I² / (A × d² × p²), equal to L²ω / p² with luminance L = I / A and solid angle ω = A /
    ''' d², then stores 8·log10(0.25 / Lb × sum) with Lb = illuminance / π. Example: illuminance π
    ''' and sum 40 give 0.25 × 40 = 10 and a value of 8.
    ''' </summary>
    Private Function UnifiedGlareRating() As Single
        Dim ll_WidthCount As Long
        Dim ll_LengthCount As Long
        Dim ll_ReflCount As Long
        Dim ll_ObserverCount As Long
        Dim ll_WidthSegment As Long
        Dim ll_LengthSegment As Long

        Dim lf_Contrast As Single
        Dim lf_ThisGI As Single
        Dim lf_SumContrast As Single

        Call LuminaireData()
        Call RoomData()

        'ReDimed by room sets, reflectances and luminaire orientations
        ReDim mf_Glare(0 To ml_NumRoomSets - 1, 0 To NumRefl - 1, 0 To NumLumOrients - 1)

        For ll_WidthCount = 0 To ml_NumRoomSets - 1
            For ll_ReflCount = 0 To NumRefl - 1
                For ll_ObserverCount = 0 To NumLumOrients - 1
                    lf_SumContrast = 0
                    For ll_WidthSegment = (ml_NumLumsWide / 2) + 0 - (ml_Width(ll_WidthCount) / 2) To (ml_NumLumsWide / 2) + _
                      (ml_Width(ll_WidthCount) / 2) - 1
                        For ll_LengthSegment = 0 To ml_Length(ll_WidthCount) - 1
                            If mudt_LumLocation(ll_WidthSegment, ll_LengthSegment).X = -1 / 2 And mudt_LumLocation(ll_WidthSegment, _
                              ll_LengthSegment).Y = 1 / 2 Then
                                ll_LengthSegment = ll_LengthSegment
                            End If
                            lf_Contrast = (md_LumIntensity(ll_WidthSegment, ll_LengthSegment, ll_ObserverCount) ^ 2) / mf_LumArea(ll_WidthSegment, ll_LengthSegment, ll_ObserverCount) / _
                              (mf_LumDistance(ll_WidthSegment, ll_LengthSegment) ^ 2) / (mf_PositionIndex(ll_WidthSegment, ll_LengthSegment) ^ 2)
                            lf_SumContrast = lf_SumContrast + lf_Contrast
                        Next
                    Next
                    'avoid taking the log of zero here; mf_Illum is divided by pi
                    If .25 / (mf_Illum(ll_WidthCount, ll_ReflCount) / Math.PI) * lf_SumContrast <> 0 Then
                        mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) = 8 * Math.Log(0.25 / (mf_Illum(ll_WidthCount, _
                            ll_ReflCount) / Math.PI) * lf_SumContrast) / Math.Log(10)
                    Else
                        mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) = 0
                    End If

                    ' An argument below 1 gives a negative rating, stored as 0; with illuminance
                    ' π, any sum under 4 gives 0.
                    If mf_Glare(ll_WidthCount, ll_ReflCount, ll_ObserverCount) < 0 Then mf_Glare(ll_WidthCount, ll_ReflCount, _
                      ll_ObserverCount) = 0
                Next
            Next
        Next
        Dim lstest As String
        lstest = ""

    End Function
    ''' <summary>
    ''' Computes mf_Illum per room set and reflectance set: room indexes give zonal multipliers,
    ''' which weight the nine lumen zones into an upward part; transfer factors then combine the
    ''' upward, other-upward and internal-downward fractions, scaled by a room-flux figure.
    ''' </summary>
    Private Sub RoomData()

        Dim ll_WidthCount As Long
        Dim ll_LengthCount As Long
        Dim lf_RI() As Single
        Dim llf_ZonalMult(,) As Single
        Dim lf_SHRNom As Single
        Dim lf_DirectUP() As Single
        Dim lf_ThisLZ As Single
        Dim lf_LuminaireLL As Single
        Dim lf_SumIntensity As Single
        Dim lf_UpwardFlux() As Single
        Dim lf_OtherUpward() As Single
        Dim lf_InternalDown() As Single
        Dim lf_RhoC_Cst As Single
        Dim lf_RhoF As Single
        Dim lf_TF_F_W As Single
        Dim lf_RhoW_W As Single
        Dim lf_TF_W_W As Single
        Dim lf_TF_C_W As Single
        Dim lf_TotalLumens As Single
        Dim lf_LumenTotal As Single
        Dim lf_RoomDims As Single
        Dim lf_RoomSurfFlux As Single
        Dim lf_WallFlux As Single
        Dim lf_CeilingFlux As Single
        Dim lf_UpKE As Single, lstest As String
        ' This local instance shadows the Calcs field, so this method's calls go through it.
        Dim Calcs As New UK_UGICalcs()

        ReDim lf_RI(0 To ml_NumRoomSets - 1)
        For ll_WidthCount = 0 To ml_NumRoomSets - 1
            ' Room index W·L / ((W + L)·H): width 4, length 4, height 2 give 16 / 16 = 1.
            lf_RI(ll_WidthCount) = (ml_Width(ll_WidthCount) * (ml_Length(ll_WidthCount))) / ((ml_Width(ll_WidthCount) + ml_Length(ll_WidthCount)) * ml_Height)
            lf_RI(ll_WidthCount) = (ml_Width(ll_WidthCount) * (ml_Length(ll_WidthCount))) / ((ml_Width(ll_WidthCount) + ml_Length(ll_WidthCount)) * ml_Height)
        Next

        ' With lf_SHRNom 1, TableZonalMultipliers gives −1 to rooms with index below 0.5 and steps
        ' its grid by 0.5 unless over 20 entries are needed.
        lf_SHRNom = 1

        Call Calcs.TableZonalMultipliers(lf_SHRNom, ml_NumRoomSets, lf_RI, llf_ZonalMult)

        'NO INTERACTION BETWEEN SURFACES

        lf_SumIntensity = 0

        ReDim lf_DirectUP(0 To ml_NumRoomSets - 1)

        ' ll_LengthCount serves as the zone index 0 to 8, matching the nine columns of
        ' llf_ZonalMult; lf_SumIntensity takes the plain zone total and lf_DirectUP the weighted
        ' total per room set.
        For ll_LengthCount = 0 To 8
            lf_ThisLZ = DC.C.LumenZones(ll_LengthCount)
            lf_SumIntensity = lf_SumIntensity + lf_ThisLZ
            For ll_WidthCount = 0 To ml_NumRoomSets - 1
                lf_DirectUP(ll_WidthCount) = lf_DirectUP(ll_WidthCount) + (lf_ThisLZ * (llf_ZonalMult(ll_WidthCount, ll_LengthCount) * 1))
            Next
        Next
        lf_TotalLumens = DC.LampLUTotal
        lf_LumenTotal = DC.C.LumenZoneTotal

        'CALCULATE TOTAL AVERAGE UPWARD FLUX & DISTRIBUTION OF LUMENS BETWEEN SURFACES
        ReDim lf_UpwardFlux(0 To ml_NumRoomSets - 1)
        ReDim lf_OtherUpward(0 To ml_NumRoomSets - 1)
        ReDim lf_InternalDown(0 To ml_NumRoomSets - 1)

        For ll_WidthCount = 0 To ml_NumRoomSets - 1
            ' Fractions of lf_TotalLumens, e.g. lamp total 1000, zone sum 800, weighted sum 500
            ' and luminaire total 1000 give 0.5, 0.3 and 0.2. A zero total gives infinite or NaN
            ' fractions.
            lf_UpwardFlux(ll_WidthCount) = lf_DirectUP(ll_WidthCount) / lf_TotalLumens
            lf_OtherUpward(ll_WidthCount) = (lf_SumIntensity / lf_TotalLumens) - lf_UpwardFlux(ll_WidthCount)
            If lf_OtherUpward(ll_WidthCount) < 0 Then lf_OtherUpward(ll_WidthCount) = 0
            lf_InternalDown(ll_WidthCount) = (lf_LumenTotal - lf_SumIntensity) / lf_TotalLumens
        Next


        ReDim mf_Illum(0 To ml_NumRoomSets, 0 To NumRefl)
        For ll_WidthCount = 0 To ml_NumRoomSets - 1
            ' Width 4, length 4, RoomHeight 2 and ml_Height 2 give 16 / (2·2·8·2·2) = 16 / 128 =
            ' 0.125.
            lf_RoomDims = ml_Width(ll_WidthCount) * ml_Length(ll_WidthCount) / (2 * RoomHeight * (ml_Width(ll_WidthCount) + _
                ml_Length(ll_WidthCount)) * RoomHeight * ml_Height)

            lf_RoomSurfFlux = DC.NumOfLamps * DC.LampRatedLU * lf_RoomDims

            For ll_ReflCount = 0 To NumRefl - 1
                ' TransferFactors_Wall takes fractions, so the percentages are divided by 100;
                ' mf_Illum scales linearly with lf_RoomSurfFlux.
                Call Calcs.TransferFactors_Wall(lf_RI(ll_WidthCount), (FloorRefl(ll_ReflCount) / 100), (CeilingRefl(ll_ReflCount) / 100), _
                  (WallRefl(ll_ReflCount) / 100), lf_TF_F_W, lf_TF_W_W, lf_TF_C_W)
                lf_UpKE = ((lf_UpwardFlux(ll_WidthCount) * lf_TF_F_W) + (lf_OtherUpward(ll_WidthCount) * (lf_TF_W_W - 1)) + _
                (lf_InternalDown(ll_WidthCount) * lf_TF_C_W))
                mf_Illum(ll_WidthCount, ll_ReflCount) = lf_UpKE * lf_RoomSurfFlux
            Next
        Next
        lstest = ""
    End Sub


    ''' <summary>
    ''' Angles in degrees: θx = atan(|x| / |z|), θg = atan(√(x² + z²) / |y|); a and b depend on θx.
    ''' Example: x 0, y 1, z 1 give θx 0, θg 45, a 33.98, b 21, so exp(1.529 + 0.425) ≈ 7.06. x and
    ''' z both 0 make θx NaN.
    ''' </summary>
    Private Function PositionIndex(ByVal xf_XCoord As Single, _
                                    ByVal xf_YCoord As Single, _
                                    ByVal xf_ZCoord As Single) As Double

        'gives Position Index in terms of UGR assuming a small point source with uniform polar intenisty distribution
        Dim lf_thetax As Single
        Dim lf_thetag As Single  'position angles in degrees

        lf_thetax = Math.Atan(Math.Abs(xf_XCoord) / Math.Abs(xf_ZCoord)) / CSng(Math.PI / 180)   'dividing by (pi/180) converts radians to degrees
        lf_thetag = Math.Atan((Math.Sqrt((xf_XCoord ^ 2) + (xf_ZCoord ^ 2))) / (Math.Abs(xf_YCoord))) / CSng(Math.PI / 180)
        PositionIndex = Math.Exp((Math.Abs(35.2 - (0.31889 * lf_thetax) - (1.22 * Math.Exp((-2 * lf_thetax) / 9))) * lf_thetag / 1000) + _
       Math.Abs(21 + (0.26667 * lf_thetax) - (0.002963 * (lf_thetax ^ 2))) * (lf_thetag ^ 2) / 100000)

    End Function

    ''' <summary>
    ''' Results come back through the ByRef arguments. Horizontal angle runs from 0 on +Y towards
    ''' −X: (−1, 1) gives 45, (−1, 0) 90, (0, −1) 180, (1, 0) 270, (1, 1) 315. Vertical angle is
    ''' from +Z: horizontal distance 1 with Z −1 gives 180 − 45 = 135.
    ''' </summary>
    Private Function SourceAngles(ByVal xf_Luminaire As modGlobal.type_3D, _
                                   ByRef xf_HAngle As Single, _
                                   ByRef xf_VAngle As Single) As Double
        'calculates the horizontal and vertical angles of the source in degrees
        Dim ll_DistanceCount As Long
        Dim ll_LengthCount As Long
        Dim ldt_Luminaire As modGlobal.type_3D
        ldt_Luminaire.X = xf_Luminaire.X
        ldt_Luminaire.Y = xf_Luminaire.Y
        ldt_Luminaire.Z = xf_Luminaire.Z

        If Not ldt_Luminaire.Y = 0 Then
            xf_HAngle = (Math.Atan(ldt_Luminaire.X / ldt_Luminaire.Y) / CSng(Math.PI / 180))
            If ldt_Luminaire.Y > 0 Then
                If ldt_Luminaire.X > 0 Then
                    xf_HAngle = 360 - xf_HAngle
                ElseIf ldt_Luminaire.X < 0 Then
                    xf_HAngle = -xf_HAngle
                End If
            Else
                If ldt_Luminaire.X = 0 Then
                    xf_HAngle = 180
                Else
                    xf_HAngle = 180 - xf_HAngle
                End If
            End If
        Else
            If ldt_Luminaire.X > 0 Then
                xf_HAngle = 270
            ElseIf ldt_Luminaire.X < 0 Then
                xf_HAngle = 90
            Else
                xf_HAngle = 0
            End If
        End If
        If ldt_Luminaire.Z > 0 Then
            xf_VAngle = (Math.Atan(((ldt_Luminaire.X ^ 2) + (ldt_Luminaire.Y ^ 2)) ^ 0.5 / ldt_Luminaire.Z) / CSng(Math.PI / 180))
        ElseIf ldt_Luminaire.Z = 0 Then
            xf_VAngle = 90
        Else
            xf_VAngle = 180 + (Math.Atan(((ldt_Luminaire.X ^ 2) + (ldt_Luminaire.Y ^ 2)) ^ 0.5 / ldt_Luminaire.Z) / CSng(Math.PI / 180))
        End If

    End Function

#End Region
End Class
