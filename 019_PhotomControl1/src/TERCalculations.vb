''' <summary>
''' Computes efficiency factors (EEF) and TER figures from the photometric data held in a shared
''' DataClass. CalculateEEF selects one calculation by code: averaged CU values from COU, summed
''' roadway CU values, beam lumens, or lumens inside a square found by COMPUTE_LUMENS_IN_AN_AREA,
''' which numerically integrates illuminance over a grid. CalculateTER then scales an EEF by lamp
''' lumens, ballast factor and input watts. GetValidationString checks the inputs and a TER already
''' computed, so it must be called after CalculateTER. ARRAY_LOCATE and LINEAR_SEARCH_2D do bilinear
''' table lookup, and COMPUTE_BEAM_EFFICIENCY sums lumens in zones at or above half the peak
''' candela.
''' </summary>
Public Class TERCalculations
    ''' <summary>
    ''' Set only by the constructor and read by every method; the COU and WebConversions helpers
    ''' built below get this same instance, so their changes are seen here.
    ''' </summary>
    Protected DC As DataClass

    Public Function CalculateEEF(ByVal EEFCode As String) As Single
        Dim EEF As Single = 0
        Dim i As Integer = 0
        Dim len As Single = 0
        Dim MyCU As New COU(DC)

        Dim MyWeb As New WebConversions(DC)
        Dim flipped As Boolean = False

        ' Codes are matched after trimming and lowercasing, so " CU1MH_0_180" selects the same
        ' case as "cu1mh_0_180"; an unknown code throws rather than returning 0.
        Select Case EEFCode.Trim.ToLower
            Case "eff"
                EEF = DC.EfficiencyFromOriginal / 100
            Case "beameff"
                ' Multiplying by 100 and then dividing by 100 leaves a plain ratio, e.g. 600 beam
                ' lumens of 1000 gives 0.6.
                EEF = DC.B.LumensBeam * 100 / DC.LampLUTotal / 100
            ' Each CU pair case rounds two COMPUTE_CU_BY_RCR results to two decimals and averages
            ' them, e.g. 0.62 and 0.48 give 0.55; len only holds the running sum.
            Case "cu805020_3and7"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(3, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(7, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu805020_1and5"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(1, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(5, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu805020_1and4"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(1, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(4, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu503020_4and8"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(4, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(8, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu503020_1and8"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(1, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(8, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu503020_1and4"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(1, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(4, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                EEF = len / 2
            Case "cu30020_2and3"
                len = Math.Round(MyCU.COMPUTE_CU_BY_RCR(2, 0, 0.3, 0.2, 0, 0, 0), 2)
                len += Math.Round(MyCU.COMPUTE_CU_BY_RCR(3, 0, 0.3, 0.2, 0, 0, 0), 2)
                EEF = len / 2

                'OLD STREET/HOUSE TERS
            Case "cu1mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                ' Street and house sides are added, so this EEF can exceed either side's CU alone.
                EEF = MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.Street) + MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.House)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu4mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(4, Enums.RoadwayPlaneTypes.Street) + _
                      MyCU.GetRoadwayCUValue(4, Enums.RoadwayPlaneTypes.House)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            ' The street side reaches 1.75 mounting heights while the house side stays at 1.
            Case "cu-1_1.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(1.75, Enums.RoadwayPlaneTypes.Street) + _
                      MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.House)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu-1_2.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(2.75, Enums.RoadwayPlaneTypes.Street) + _
                      MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.House)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu-1_4mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(4, Enums.RoadwayPlaneTypes.Street) + _
                      MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.House)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu1mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(1, Enums.RoadwayPlaneTypes.Street)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu1.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(1.75, Enums.RoadwayPlaneTypes.Street)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu2.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(2.75, Enums.RoadwayPlaneTypes.Street)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "cu4.00mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = MyCU.GetRoadwayCUValue(4, Enums.RoadwayPlaneTypes.Street)
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If

                'LU TERs
            Case "lu4mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                ' With step 0.1, the square from -4 to 4 is sampled as 80 by 80 cells.
                EEF = modGlobal.GetPercent(COMPUTE_LUMENS_IN_AN_AREA(-4, 4, 0.1, -4, 4, 0.1), DC.LampLUTotal) / 100
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case "lu2.75mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    MyWeb.FlipC_Coords180aboutNadir()
                    flipped = True
                End If
                EEF = modGlobal.GetPercent(COMPUTE_LUMENS_IN_AN_AREA(-2.75, 2.75, 0.1, -2.75, 2.75, 0.1), DC.LampLUTotal) / 100
                If flipped Then
                    MyWeb.FlipC_Coords180aboutNadir()
                End If
            Case Else
                Throw New Exception("EEF Code of '" & EEFCode & "' is not valid.")
        End Select
        Return EEF
    End Function


    ''' <summary>
    ''' EEFValue is a string that is converted for the arithmetic. Example: EEF 0.5, 1000 lamp
    ''' lumens, ballast factor 1 and 20 input watts give 0.5*1000*1/20 = 25.00. Zero input wattage
    ''' gives a non-finite Single rather than an exception.
    ''' </summary>
    Public Function CalculateTER(ByVal EEFValue As String) As Single
        Dim tmp As Single = (EEFValue * DC.LampLUTotal * DC.BallastFactor) / DC.InputWattage
        Return Math.Round(tmp, 2)
    End Function

    ''' <summary>
    ''' Checks run in a fixed order and the first failure wins: on failure TER is set to -1 through
    ''' ByRef and a message is returned, and an empty string means valid. The TER passed in must
    ''' already be computed for the over-105 check to mean anything.
    ''' </summary>
    Public Function GetValidationString(ByRef TER As Single, ByVal Lamp As String, ByVal LampWattage As Single) As String
        If DC.InputWattage < 5 Then
            TER = -1
            Return "Input watts must be greater than 5, TER cannot calculate."


        ElseIf DC.LampRatedLU <= 0 Then
            TER = -1
            Return "Lamp lumens must be greater than 0 (Value = " & DC.LampRatedLU & ")"

        ElseIf DC.InputWattage = LampWattage Then
            Dim LampName As String = Lamp.ToUpper
            ' Only lamps whose uppercased name contains one of these words may have input watts
            ' equal to lamp watts; any other lamp with equal watts fails here.
            If LampName.Contains("CLEAR INC") Or LampName.Contains("QUARTZ") Or LampName.Contains("IF INC") Or _
               LampName.Contains("INCAND") Or LampName.Contains("MR16") Or LampName.Contains("CFL") Or _
               LampName.Contains("KRYPTON") Or LampName.Contains("HALOGEN") Or LampName.Contains("FLUORESCENT") Then
                'lamp type may have input watts equal to lamp watts
            Else
                TER = -1
                Return "InputWatts cannot equal LampWatts for TER calculations."
            End If

        ElseIf TER > 105 Then
            ' The message is built before TER is overwritten so it reports the rejected value.
            Dim HighTERMessage As String = "High TER Value of " & TER & ", cannot publish if over 105."
            TER = -1
            Return HighTERMessage

        ElseIf DC.BallastFactor <> 1 Then
            TER = -1
            Return "Ballast Factor is NOT = 1, TER cannot calculate."

        Else
            Return ""
        End If
    End Function


    Public Sub New(ByVal MyDataClass As DataClass)
        DC = MyDataClass
    End Sub



    ''' <summary>
    ''' Builds an HTML fragment with &lt;br&gt; breaks for reviewing intermediate values; the first
    ''' line shows the factor that CalculateTER multiplies the EEF by.
    ''' </summary>
    Public Function GetTestVales() As String
        Dim str As String
        Dim TestCU As New COU(DC)
        str = "TER = eef * " & DC.LampLUTotal * DC.BallastFactor / DC.InputWattage & "<br>"

        str &= "GetRoadwayCU @ 2.75MH: " & TestCU.GetRoadwayCUValue(2.75, Enums.RoadwayPlaneTypes.Street) & "<br>"

        str &= "LU Total Summed: " & DC.C.LumenZoneTotal & "<br>"
        Dim lut As Single
        str &= "LU Total trap entire area: " & lut & "<br><br>"
        str &= "Loss: " & 1 - lut / DC.C.LumenZoneTotal & "%<br>"

        ' A strip 20 mounting heights wide, running from under the luminaire to 2.75 mounting
        ' heights on one side.
        lut = COMPUTE_LUMENS_IN_AN_AREA(-10, 10, 0.1, 0, 2.75, 0.1)
        str &= "LU Total: " & lut & "<br>"
        str &= "Roadway CU: " & lut / DC.LampLUTotal & "<br>"
        Return str
    End Function

    ''' <summary>
    ''' Integrates a strip from -10 to 10 across by xmhHouse to xmhStreet deep, with 0.05 steps, and
    ''' divides by lamp lumens, so it returns a fraction of lamp output.
    ''' </summary>
    Public Function GetRoadwayCUValue(ByVal xmhHouse As Single, ByVal xmhStreet As Single) As Single
        Return COMPUTE_LUMENS_IN_AN_AREA(-10, 10, 0.05, xmhHouse, xmhStreet, 0.05) / DC.LampLUTotal
    End Function

    ''' <summary>
    ''' The luminaire sits at the origin, 1 unit above a work plane at 0, so all distances are in
    ''' mounting heights. Each cell's illuminance I*cos³θ/h² is multiplied by the cell area and
    ''' summed as lumens. Example: a cell at horizontal distance 1 has θ = 45°, cos³θ ≈ 0.354, and
    ''' with 0.1 steps adds about 0.00354*I.
    ''' </summary>
    Public Function COMPUTE_LUMENS_IN_AN_AREA(ByVal xmh1 As Single, ByVal xmh2 As Single, ByVal xstep As Single, _
                                     ByVal ymh1 As Single, ByVal ymh2 As Single, ByVal ystep As Single) As Single
        Dim lut As Single = 0
        Dim wp As Single = 0 ' height of the work plane
        Dim mh As Single = 0 ' luminaire position along x
        Dim md As Single = 0 ' luminaire position along y
        Dim mv As Single = 1 ' mounting height
        Dim beamangle, fieldangle, beam_value, cosine_factor As Single
        Dim lum_dis_mv, lum_dis_md, lum_dis_mh As Single
        Dim a, b As Double
        Const pi As Single = 3.14159265

        '------------------------------------------------------------
        '  calculate luminous intensity and total lumens
        '------------------------------------------------------------

        'each point is taken at the centre of its step
        For a = xmh1 + xstep / 2 To xmh2 - xstep / 2 Step xstep
            For b = ymh1 + ystep / 2 To ymh2 - ystep / 2 Step ystep
                lum_dis_mh = a - mh
                lum_dis_md = b - md
                lum_dis_mv = wp - mv
                ' Horizontal angle in degrees from the cell position, scaled by FileDir95Int and
                ' then moved into 0 to 360.
                beamangle = DC.FileDir95Int * (Math.Atan2(lum_dis_mh, lum_dis_md) / (pi / 180))
                If beamangle < 0 Then
                    beamangle += 360
                End If
                ' Angle from straight down: 0 directly below, 45 at one mounting height out.
                fieldangle = Math.Atan2(Math.Sqrt(lum_dis_mh ^ 2 + lum_dis_md ^ 2), -lum_dis_mv) / (pi / 180)
                ' Each symmetry type folds the horizontal angle into the range its candela table
                ' covers before the lookup.
                Select Case DC.C.HorizontalType
                    ' A single plane has no horizontal variation, so angle 0 is used everywhere.
                    Case Enums.HorTypes.SinglePlane
                        beamangle = 0
                        beam_value = DC.C.GetCAFromC(fieldangle, beamangle)
                        'the 'f-cubed' value accounts for the change in size of a foot-candle 'hypotenuse' as
                        ' the angle of incidents is changed
                        cosine_factor = xstep * ystep * beam_value * Math.Cos(fieldangle * (pi / 180)) ^ 3 / (lum_dis_mv) ^ 2
                    Case Enums.HorTypes.QUAD_90
                        ' Folds into 0 to 90: 250 becomes 110, then 70.
                        If beamangle > 180 Then
                            beamangle = 360 - beamangle
                        End If
                        If beamangle > 90 Then
                            beamangle = 180 - beamangle
                        End If
                        beam_value = DC.C.GetCAFromC(fieldangle, beamangle)
                        cosine_factor = xstep * ystep * beam_value * Math.Cos(fieldangle * (pi / 180)) ^ 3 / (lum_dis_mv) ^ 2
                    Case Enums.HorTypes.BI_180
                        ' Folds into 0 to 180: 250 becomes 110.
                        If beamangle > 180 Then
                            beamangle = 360 - beamangle
                        End If
                        beam_value = DC.C.GetCAFromC(fieldangle, beamangle)
                        cosine_factor = xstep * ystep * beam_value * Math.Cos(fieldangle * (pi / 180)) ^ 3 / (lum_dis_mv) ^ 2
                    Case Enums.HorTypes.BI_270
                        'beams that are pointed to the side are measured at beam angles 90 and 270...
                        '  so here,  when side distances are positive, assign 270...
                        '                    "                    "           negative,    "           90
                        If beamangle > 270 Then
                            beamangle = 540 - beamangle '270 deg. work
                        End If
                        If beamangle < 90 Then
                            beamangle = 180 - beamangle
                        End If

                        beam_value = DC.C.GetCAFromC(fieldangle, beamangle)
                        cosine_factor = xstep * ystep * beam_value * Math.Cos(fieldangle * (pi / 180)) ^ 3 / (lum_dis_mv) ^ 2
                    ' No folding; the full 0 to 360 data is used directly.
                    Case Enums.HorTypes.ASYM_360
                        beam_value = DC.C.GetCAFromC(fieldangle, beamangle)
                        cosine_factor = xstep * ystep * beam_value * Math.Cos(fieldangle * (pi / 180)) ^ 3 / (lum_dis_mv) ^ 2
                End Select

                lut += cosine_factor
            Next b
        Next a
        Return lut
    End Function


    ''' <summary>
    ''' a holds na values that must rise strictly. aerror is 0 on success, 1 if not ascending, 2 if
    ''' aa lies outside the array (aai and per are left unchanged) and 3 if no segment is found, as
    ''' when na is below 2. On success aai is the lower index and per the fraction along that
    ''' segment.
    ''' </summary>
    Sub ARRAY_LOCATE(ByVal a() As Single, ByVal na As Single, ByVal aa As Single, ByRef aai As Single, ByRef per As Single, ByRef aerror As Single, ByRef response As String)
        ' This routine checks an array to insure it contains values that are strictly
        '    ascending, checks if a value 'aa' is within the domain of the array and
        '    returns the data segment the value lies in and if reponses are play or not
        '    response is everything ok, param too high or low, or array is not ascending
        aerror = 0
        response = " "

        For i As Integer = 1 To na - 1
            ' The first pair that is equal or falling stops the routine, before any range test.
            If a(i - 1) >= a(i) Then
                response = "Routine given array not strictly ascending"
                aerror = 1
                Exit Sub
            End If
        Next
        If aa < a(0) Or aa > a(na - 1) Then
            response = "AA is out-of-range "
            'The above test may exclude the low segment's data,
            'so a recent change was the replace the original "<= ... >=" signs with "< ... >"
            aerror = 2
        Else
            For i As Integer = 1 To na - 1
                ' The first element at or above aa closes the segment. Example: a = {0,10,20}, aa
                ' = 15 gives aai = 1 and per = 0.5; aa = a(0) gives aai = 0 and per = 0.
                If a(i) >= aa Then
                    aai = i - 1
                    per = (aa - a(i - 1)) / (a(i) - a(i - 1))
                    Exit Sub
                End If
            Next
            aerror = 3
        End If
    End Sub


    ''' <summary>
    ''' Bilinear interpolation of table z at (xx, yy), with rows indexed by x() and columns by y().
    ''' The segment index and fraction from ARRAY_LOCATE go into ix/wx and iy/wy, and its error code
    ''' goes into resx/resy.
    ''' </summary>
    Sub LINEAR_SEARCH_2D(ByVal x() As Single, ByVal nx As Single, ByVal Y() As Single, _
                         ByVal ny As Single, ByVal z(,) As Single, ByVal xx As Single, _
                         ByVal yy As Single, ByRef zz As Single)

        Dim iw, ix, iy, wx, wy, za, zb As Single
        Dim resx, resy, msgx, msgy As String

        ' Search x() and y() array locations to get indexes for  searched points

        ARRAY_LOCATE(x, nx, xx, ix, wx, resx, msgx)
        ARRAY_LOCATE(Y, ny, yy, iy, wy, resy, msgy)

        ' A point outside either axis gives 0 instead of extrapolating.
        If resx = 2 Or resy = 2 Then
            zz = 0
            Exit Sub
        End If

        ' Other errors only show a message; interpolation still goes on with whatever indexes are
        ' held.
        If resx > 0 Then
            iw = MsgBox("2D Search (x array) found a problem ... see printer.")
        End If
        If resy > 0 Then
            iw = MsgBox("2D Search (y array) found a problem ... see printer.")
        End If

        ' Interpolates along x on the two bracketing columns, then along y between those results.
        ' Example: corners 10, 20 (x) and 30, 40 at the next y, with wx = 0.5 and wy = 0.5, give
        ' za = 15, zb = 35 and zz = 25.
        za = z(ix, iy) + wx * (z(ix + 1, iy) - z(ix, iy))
        zb = z(ix, iy + 1) + wx * (z(ix + 1, iy + 1) - z(ix, iy + 1))

        zz = za + wy * (zb - za)
    End Sub


    ''' <summary>
    ''' Sums the lumens of every candela point at or above half the peak, each spread over the solid
    ''' angle of the zone around it, and returns them as a percent of LumenZoneTotal. At least two
    ''' verticals are needed, and two horizontals unless the data is single plane.
    ''' </summary>
    Public Function COMPUTE_BEAM_EFFICIENCY() As Single
        Dim BE As Single = 0
        Dim SegmentBE, cv1, cv2, ch1, ch2, Total As Single
        For CV As Integer = 0 To DC.C.VerticalCount - 1
            ' Zone edges fall at midpoints between neighbouring angles, and the first and last
            ' zones stop at the end angles. With verticals 0, 5 and 10, the middle zone runs from
            ' 2.5 to 7.5.
            If CV = 0 Then
                cv1 = DC.C.Verticals(0)
                cv2 = (DC.C.Verticals(0) + DC.C.Verticals(1)) / 2
            Else
                If CV = DC.C.VerticalCount - 1 Then
                    cv1 = (DC.C.Verticals(CV - 1) + DC.C.Verticals(CV)) / 2
                    cv2 = DC.C.Verticals(CV)
                Else
                    cv1 = (DC.C.Verticals(CV - 1) + DC.C.Verticals(CV)) / 2
                    cv2 = (DC.C.Verticals(CV) + DC.C.Verticals(CV + 1)) / 2
                End If
            End If
            For CH As Integer = 0 To DC.C.HorizontalCount - 1
                If DC.C.Candelas(CV, CH) >= DC.C.MaxCdValue / 2 Then
                    ' Single plane data stands for the whole circle, so its zones span all 360
                    ' degrees.
                    If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then
                        ch1 = 0
                        ch2 = 360
                    Else
                        If CH = 0 Then
                            ch1 = DC.C.Horizontals(0)
                            ch2 = (DC.C.Horizontals(0) + DC.C.Horizontals(1)) / 2
                        Else
                            If CH = DC.C.HorizontalCount - 1 Then
                                ch1 = (DC.C.Horizontals(CH - 1) + DC.C.Horizontals(CH)) / 2
                                ch2 = DC.C.Horizontals(CH)
                            Else
                                ch1 = (DC.C.Horizontals(CH - 1) + DC.C.Horizontals(CH)) / 2
                                ch2 = (DC.C.Horizontals(CH) + DC.C.Horizontals(CH + 1)) / 2
                            End If
                        End If
                    End If


                    ' Solid angle of the zone in steradians: 2π(cos cv1 − cos cv2) times the share
                    ' of 360 degrees covered, with the constant converting degrees to radians. For
                    ' 2.5 to 7.5 over the full circle this is about 0.048 sr.
                    Total = 2 * Math.PI * (Math.Cos(cv1 * 0.017453292F) - Math.Cos(cv2 * 0.017453292F)) * (ch2 - ch1) / 360

                    SegmentBE = DC.C.Candelas(CV, CH) * Total
                    ' Symmetric data covers only part of the circle, so each zone is counted once
                    ' for every copy: four for quadrant data and two for the bilateral types.
                    If DC.C.HorizontalType = Enums.HorTypes.QUAD_90 Then SegmentBE *= 4
                    If DC.C.HorizontalType = Enums.HorTypes.BI_180 Then SegmentBE *= 2
                    If DC.C.HorizontalType = Enums.HorTypes.BI_270 Then SegmentBE *= 2
                    BE += SegmentBE
                End If
            Next
        Next
        Return 100 * BE / DC.C.LumenZoneTotal
    End Function
End Class
