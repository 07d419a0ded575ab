' Numerical helpers for room-lighting calculations: a bilinear table lookup built on a bisection
' search, interreflection transfer factors built on a floor-to-wall form factor, a quadrant
' solid-angle formula, and zonal-multiplier tables interpolated from a grid of standard room
' indexes. TableZonalMultipliers takes the largest room index and has StandardZonalMultipliers
' build the standard grid and its nine-zone table. It then interpolates each zone column at each
' room's index with InterpAL, replacing overshoots by straight-line interpolation.
' TransferFactors_Wall relies on FormFactor_FW, which relies on Hx.
Option Strict Off
Option Explicit On

Partial Public Class UK_UGICalcs


    ''' <summary>
    ''' Interpolates along axis 1 on rows y1 and y2Row, then between those two results along axis 2;
    ''' rows of the grid follow axis 2 and columns axis 1. Example: axes {0,1} and {0,1}, grid
    ''' (0,0)=0, (0,1)=10, (1,0)=20, (1,1)=30, targets 0.5 and 0.5: both searches give 0 and 1,
    ''' Term4 = 5, Term3 = 25, result = 5 + 20 × 0.5 = 15.
    ''' </summary>
    Function BilinearInterpolatedValue(ByVal xf_1DArray1() As Single, _
                                           ByVal xl_NumArray1 As Long, _
                                           ByVal xf_1DArray2() As Single, _
                                           ByVal xl_NumArray2 As Long, _
                                           ByVal xd_2DArray(,) As Single, _
                                           ByVal xf_Target1 As Single, _
                                           ByVal xf_Target2 As Single) As Double
        'ASSUMES that both arrays are sequentially monotonically increasing

        Dim lf_dx12 As Double
        Dim lf_Term1 As Double
        Dim lf_dx21 As Double
        Dim lf_Term2 As Double
        Dim lf_dxt2 As Double
        Dim lf_Term3 As Double
        Dim lf_Term4 As Double
        Dim ll_x2 As Long
        Dim ll_x1 As Long
        Dim ll_y2 As Long
        Dim ll_y1 As Long
        Dim ll_y2Row As Long

        ' A target at or above the last value leaves the high index equal to the array count,
        ' which is why the row index is clamped and x2 is tested against the count.
        Call LocateValueBoundary(xf_Target1, xf_1DArray1, xl_NumArray1, ll_x1, ll_x2)
        Call LocateValueBoundary(xf_Target2, xf_1DArray2, xl_NumArray2, ll_y1, ll_y2)
        ll_y2Row = Math.Min(ll_y2, xl_NumArray2 - 1)

        ' When x2 is past the end or the bracketing values are equal, no fraction can be formed,
        ' so column x1 is used unchanged for both rows.
        If ll_x2 < xl_NumArray1 AndAlso Not xf_1DArray1(ll_x2) = xf_1DArray1(ll_x1) Then
            lf_dx12 = xd_2DArray(ll_y2Row, ll_x2) - xd_2DArray(ll_y2Row, ll_x1)
            lf_dx21 = (xf_Target1 - xf_1DArray1(ll_x1)) / (xf_1DArray1(ll_x2) - xf_1DArray1(ll_x1))
            lf_Term3 = xd_2DArray(ll_y2Row, ll_x1) + (lf_dx12 * lf_dx21)
            lf_Term2 = xd_2DArray(ll_y1, ll_x2) - xd_2DArray(ll_y1, ll_x1)
            lf_Term4 = xd_2DArray(ll_y1, ll_x1) + (lf_Term2 * lf_dx21)
        Else
            lf_Term3 = xd_2DArray(ll_y2Row, ll_x1)
            lf_Term4 = xd_2DArray(ll_y1, ll_x1)
        End If
        lf_Term1 = lf_Term3 - lf_Term4
        ' Equal bracketing values on axis 2 return the lower-row result, avoiding a division by
        ' zero.
        If Not xf_1DArray2(ll_y2) = xf_1DArray2(ll_y1) Then
            lf_dxt2 = (xf_Target2 - xf_1DArray2(ll_y1)) / (xf_1DArray2(ll_y2) - xf_1DArray2(ll_y1))
            BilinearInterpolatedValue = lf_Term4 + (lf_Term1 * lf_dxt2)
        Else
            BilinearInterpolatedValue = lf_Term4
        End If

    End Function
    ''' <summary>
    ''' Bisection over an increasing array. A value below the first element ends with 0 and 1; a
    ''' value at or above the last ends with count − 1 and count.
    ''' </summary>
    Sub LocateValueBoundary(ByVal xf_SearchValue As Single, _
                            ByVal xf_KnownArray() As Single, _
                            ByVal xl_NumKnown As Long, _
                            ByRef xl_LoBound As Long, _
                            ByRef xl_HiBound As Long)
        'ASSUMES that the known values are sequentially monotonically increasing


        xl_LoBound = 0
        xl_HiBound = xl_NumKnown

        Do While (xl_HiBound - xl_LoBound) > 1
            Dim ll_MidBound As Long
            ' The Double quotient is converted to Long by rounding to even: lo 0 and hi 3 give
            ' 1.5, stored as 2; lo 0 and hi 5 give 2.5, stored as 2. The midpoint still falls
            ' strictly between bounds that differ by 2 or more, so the loop ends.
            ll_MidBound = (Int(xl_HiBound + xl_LoBound) / 2)
            If xf_KnownArray(ll_MidBound) > xf_SearchValue Then
                xl_HiBound = ll_MidBound
            Else
                xl_LoBound = ll_MidBound
            End If
        Loop

    End Sub
    ''' <summary>
    ''' Derives floor, wall and ceiling transfer factors from room index and reflectances given as
    ''' fractions. All three outputs share one denominator; a zero denominator yields infinite or
    ''' NaN values, since these are floating-point divisions.
    ''' </summary>
    Sub TransferFactors_Wall(ByVal xf_RI As Single, _
                            ByVal xf_pf As Single, _
                            ByVal xf_pc As Single, _
                            ByVal xf_pw As Single, _
                            ByRef xf_TF_F_W As Single, _
                            ByRef xf_TF_W_W As Single, _
                            ByRef xf_TF_C_W As Single)
        'xf_RI: Room index
        'xf_pf: floor reflectance
        'xf_pc: ceiling reflectance
        'xf_pw: wall reflectance

        Dim lf_FormFactor_FW As Single
        Dim lf_TFF_F As Single
        Dim lf_RFFW_F As Single
        Dim lf_TFF_C As Single
        Dim lf_RFFW_C As Single
        Dim lf_1MinusRho_W As Single
        Dim lf_TFW_W As Single
        Dim lf_TransferDenominator As Single

        'This sets the transfer factors for the interreflection calculations.
        lf_FormFactor_FW = FormFactor_FW(xf_RI)

        ' TFF is reflectance × form factor and RFFW the rest of the reflectance: reflectance 0.2
        ' with form factor 0.8 gives 0.16 and 0.04.
        lf_TFF_F = xf_pf * lf_FormFactor_FW
        lf_RFFW_F = xf_pf - lf_TFF_F
        lf_TFF_C = xf_pc * lf_FormFactor_FW
        lf_RFFW_C = xf_pc - lf_TFF_C
        lf_TFW_W = xf_pw * lf_FormFactor_FW * xf_RI / 2
        lf_1MinusRho_W = 1 - xf_pw + 2 * lf_TFW_W
        lf_TransferDenominator = (lf_1MinusRho_W * (1 - (lf_RFFW_F * lf_RFFW_C))) - (lf_TFW_W * _
        ((lf_TFF_F * (1 + lf_RFFW_C)) + (lf_TFF_C * (1 + lf_RFFW_F))))
        ' The floor and ceiling factors each add a direct term to one passing once via the other
        ' horizontal surface, e.g. floor: TFF_F + RFFW_F × TFF_C.
        xf_TF_F_W = ((lf_TFF_F + (lf_RFFW_F * lf_TFF_C)) / lf_TransferDenominator)
        xf_TF_W_W = (1 - (lf_RFFW_F * lf_RFFW_C)) / lf_TransferDenominator
        xf_TF_C_W = ((lf_TFF_C + (lf_TFF_F * lf_RFFW_C)) / lf_TransferDenominator)

    End Sub
    ''' <summary>
    ''' Fills one row per room and nine zone columns. Rooms with index below SHRNom / 2 get −1 in
    ''' every zone; all other entries end at 0 or above.
    ''' </summary>
    Public Sub TableZonalMultipliers(ByVal xf_SHRNom As Single, _
                                      ByVal xl_NumRI As Long, _
                                      ByRef xf_RI() As Single, _
                                      ByRef xf_ZonalMultipliers(,) As Single)
        'table of zonal multipliers to use with the old IES says use the standard room indexes & multipliers

        Dim ll_RICount As Long
        Dim ll_ZoneCount As Long
        Dim ll_RIMax As Single
        Dim lf_NumRI As Long
        Dim lf_ZM(,) As Single
        Dim llf_RIStandard() As Single
        Dim llf_ZMOneZone() As Single
        Dim lf_ThisZM As Single
        Dim ll_Temp As Long

        ll_RIMax = 0
        For ll_RICount = 0 To xl_NumRI - 1
            If xf_RI(ll_RICount) > ll_RIMax Then ll_RIMax = xf_RI(ll_RICount)
        Next
        'using RIMax, calculate the indexes to use in the table for zonal multipliers
        Call StandardZonalMultipliers(xf_SHRNom, ll_RIMax, lf_NumRI, llf_RIStandard, lf_ZM)

        ReDim xf_ZonalMultipliers(0 To xl_NumRI - 1, 0 To 8)

        For ll_ZoneCount = 0 To 8
            ' Copies this zone's column into a 1-D array because InterpAL takes one-dimensional Y
            ' values.
            ReDim llf_ZMOneZone(0 To lf_NumRI - 1)
            For ll_RICount = 0 To lf_NumRI - 1
                llf_ZMOneZone(ll_RICount) = lf_ZM(ll_RICount, ll_ZoneCount)
            Next
            For ll_RICount = 0 To xl_NumRI - 1

                If xf_RI(ll_RICount) < xf_SHRNom / 2 Then
                    xf_ZonalMultipliers(ll_RICount, ll_ZoneCount) = -1
                Else
                    'now we interpolate for the multiplier value
                    Call InterpAL(llf_RIStandard, llf_ZMOneZone, lf_NumRI, _
                        xf_RI(ll_RICount), lf_ThisZM, 0)
                    ' The grid's last value exceeds RIMax by more than a step, so this search
                    ' stops inside the array; when the room index is at least the first grid
                    ' value, ll_Temp − 1 is the entry at or below it.
                    ll_Temp = 0
                    Do While Not ((llf_RIStandard(ll_Temp) > xf_RI(ll_RICount)))
                        ll_Temp = ll_Temp + 1
                    Loop
                    ' And binds tighter than Or, so this tests whether the polynomial result is
                    ' above both neighbours or below both. A negative overshoot becomes 0;
                    ' otherwise a straight line is used: neighbours 0.40 at RI 1.0 and 0.50 at RI
                    ' 1.5, room RI 1.2 give 0.2 × (1.2 − 1.5) + 0.50 = 0.44.
                    If (llf_ZMOneZone(ll_Temp - 1) < lf_ThisZM And llf_ZMOneZone(ll_Temp) < lf_ThisZM Or llf_ZMOneZone(ll_Temp - 1) _
                      > lf_ThisZM And llf_ZMOneZone(ll_Temp) > lf_ThisZM) Then
                        If lf_ThisZM < 0 Then
                            lf_ThisZM = 0
                        Else
                            lf_ThisZM = (llf_ZMOneZone(ll_Temp) - llf_ZMOneZone(ll_Temp - 1)) / (llf_RIStandard(ll_Temp) - _
                              llf_RIStandard(ll_Temp - 1)) * (xf_RI(ll_RICount) - llf_RIStandard(ll_Temp)) + llf_ZMOneZone(ll_Temp)
                        End If
                    End If
                    If lf_ThisZM >= 0 Then
                        xf_ZonalMultipliers(ll_RICount, ll_ZoneCount) = lf_ThisZM
                    Else
                        xf_ZonalMultipliers(ll_RICount, ll_ZoneCount) = 0
                    End If
                End If
            Next
        Next
        Dim lstest As String
        lstest = "2"
    End Sub
    ''' <summary>
    ''' Builds the grid step, 2·step, … and passes it to ZonalMultipliers; the table has one more
    ''' row than the grid. Example: SHRNom 1 and RIMax 3 give step 0.5 and Int(6 + 2) = 8 entries,
    ''' 0.5 to 4.0.
    ''' </summary>
    Private Sub StandardZonalMultipliers(ByVal xf_SHRNom As Single, _
                                          ByVal xf_RIMax As Single, _
                                          ByRef xl_NumRI As Long, _
                                          ByRef xf_RIStandard() As Single, _
                                          ByRef xf_ZMStandard(,) As Single)

        'Finds the zonal multipliers for the standard Room Indexes.
        'It also sets the number of Room Indexes.  The standard Room Indexes extend from
        'SHRNom / 2 in increments of SHRNom / 2 up past XFRIMAX.  When more than 20
        'Room Indexes would be needed, the increment is widened so that about 20 remain.
        Dim ll_RICount As Long
        Dim lf_SmallestRI As Single
        Dim lf_RIIncrement As Long
        Dim ll_Increment As Long

        lf_SmallestRI = xf_SHRNom / 2

        xl_NumRI = Int((xf_RIMax / lf_SmallestRI) + 2)
        If xl_NumRI > 20 Then
            ' ll_Increment is a Long, so the step becomes a whole multiple of the base: RIMax 20
            ' with step 0.5 first asks for 42 entries, the ratio 2.22 rounds to 2, giving step 1
            ' and 22 entries. A ratio rounding to 1 leaves step and count unchanged.
            ll_Increment = (xf_RIMax / 18) / lf_SmallestRI
            lf_SmallestRI = lf_SmallestRI * ll_Increment
            xl_NumRI = Int((xf_RIMax / lf_SmallestRI) + 2)
        End If

        ReDim xf_RIStandard(0 To xl_NumRI - 1)
        For ll_RICount = 0 To xl_NumRI - 1
            xf_RIStandard(ll_RICount) = lf_SmallestRI * (ll_RICount + 1)
        Next
        ReDim xf_ZMStandard(0 To xl_NumRI, 0 To 8)

        Call ZonalMultipliers(xf_SHRNom, _
            xl_NumRI, _
            xf_RIStandard, _
            xf_ZMStandard)

    End Sub
    ''' <summary>
    ''' Selects a closed form by comparing tan(theta) with A, B and √(A² + B²). In the general
    ''' branch the band term (π/2)(1 − cos theta) is reduced by one correction for each limit that
    ''' tan(theta) exceeds.
    ''' </summary>
    Private Function QuadrantSolidAngle(ByVal xf_theta As Single, _
                                        ByVal xf_A As Single, _
                                        ByVal xf_B As Single) As Single
        'ASSUMES that theta is in radians and A & B are tangents

        Dim ll_Beta As Single
        Dim ll_GammaA As Single
        Dim ll_GammaB As Single

        If xf_theta = (Math.PI / 2) Then
            'if the azimuth is normal to the segment, then the full solid angle is subtended
            QuadrantSolidAngle = Math.Atan((xf_A * xf_B) / ((1 + (xf_A ^ 2) + (xf_B ^ 2)) ^ 0.5))
        ElseIf Math.Tan(xf_theta) < xf_A And Math.Tan(xf_theta) < xf_B Then
            'if the azimuth is greater than either of the room dimensions
            'the solid angle is the width of the ceiling segment
            QuadrantSolidAngle = (Math.PI / 2) * (1 - Math.Cos(xf_theta))
        ElseIf Math.Tan(xf_theta) > ((xf_A ^ 2) + (xf_B ^ 2)) ^ 0.5 Then
            'in this case none of the ceiling segment is visible
            QuadrantSolidAngle = Math.Atan((xf_A * xf_B) / ((1 + (xf_A ^ 2) + (xf_B ^ 2)) ^ 0.5))
        Else
            If Math.Tan(xf_theta) > xf_A Then
                ll_GammaA = Math.Atan((Math.Cos(xf_theta) * (((Math.Tan(xf_theta) ^ 2) - (xf_A ^ 2)) ^ 0.5)) / xf_A) - (Math.Cos(xf_theta) * Math.Atan((((Math.Tan(xf_theta) ^ 2) - (xf_A ^ 2)) ^ 0.5) / xf_A))
            Else
                ll_GammaA = 0
            End If
            If Math.Tan(xf_theta) > xf_B Then
                ll_GammaB = Math.Atan((Math.Cos(xf_theta) * (((Math.Tan(xf_theta) ^ 2) - (xf_B ^ 2)) ^ 0.5)) / xf_B) - (Math.Cos(xf_theta) * Math.Atan((((Math.Tan(xf_theta) ^ 2) - (xf_B ^ 2)) ^ 0.5) / xf_B))
            Else
                ll_GammaB = 0
            End If
            QuadrantSolidAngle = ((Math.PI / 2) * (1 - Math.Cos(xf_theta))) - ll_GammaA - ll_GammaB
        End If

    End Function
    ''' <summary>
    ''' Combines Hx at atan(2RI), π/4 and atan(2RI / √(4RI² + 1)), scaled by 4/π. Example: RI 0.5
    ''' gives angles π/4, π/4 and about 0.6155, Hx values 0.785, 0.785 and 0.943, so (4/π) × 0.628 ≈
    ''' 0.80. RI 0 makes Hx divide by tan 0 and yields NaN.
    ''' </summary>
    Private Function FormFactor_FW(ByVal xf_RI As Single) As Single
        'horizontal form factor

        Dim lf_FC As Single
        Dim lf_FF As Single
        Dim lf_FCF As Single

        lf_FC = Math.Atan(2 * xf_RI)
        lf_FF = Math.PI / 4
        lf_FCF = Math.Atan((2 * xf_RI) / ((4 * (xf_RI ^ 2) + 1) ^ 0.5))

        FormFactor_FW = (4 / Math.PI) * (Hx(lf_FC) + Hx(lf_FF) - Hx(lf_FCF))

    End Function
    ''' <summary>
    ''' Builds a Neville-style tableau: the estimate starts at the Y nearest NewX, and each of the n
    ''' − 1 columns adds one difference, upward or downward depending on where lf_Sign sits in the
    ''' shrinking column. The last correction is left in xf_Error. Equal X values give a zero
    ''' denominator.
    ''' </summary>
    Private Sub InterpAL(ByVal xf_XArray() As Single, _
                       ByVal xf_YArray() As Single, _
                       ByRef xl_NumElements As Long, _
                       ByRef xf_NewX As Single, _
                       ByRef xf_InterpY As Single, _
                       ByRef xf_Error As Single)
        'Performs Aitken nested interpolation on the array YARY, known as a function of XARY, at X=DX3

        Dim llf_YArray() As Single
        Dim llf_NewArray() As Single
        Dim lf_Sign As Single
        Dim ll_LineCount As Long
        Dim ll_ColCount As Long
        Dim lf_DX1 As Single
        Dim lf_DX2 As Single
        Dim lf_DY1 As Single
        Dim lf_DX As Single
        Dim lf_InterpY2 As Single
        Dim MyString43 As String
        Dim mystring433 As String

        ReDim llf_YArray(0 To xl_NumElements)
        ReDim llf_NewArray(0 To xl_NumElements)

        lf_Sign = 1

        ' lf_Sign records the index of the X closest to NewX; ties keep the earlier index.
        lf_DX = Math.Abs(xf_NewX - xf_XArray(0))
        For ll_LineCount = 0 To xl_NumElements - 1
            lf_InterpY2 = Math.Abs(xf_NewX - xf_XArray(ll_LineCount))
            If lf_InterpY2 < lf_DX Then
                lf_Sign = ll_LineCount
                lf_DX = lf_InterpY2
            End If
            llf_YArray(ll_LineCount) = xf_YArray(ll_LineCount)
            llf_NewArray(ll_LineCount) = xf_YArray(ll_LineCount)
        Next

        xf_InterpY = xf_YArray(lf_Sign)
        ' Stepping back one lets lf_Sign + 1 address the upward difference and lf_Sign the
        ' downward one.
        lf_Sign = lf_Sign - 1

        For ll_ColCount = 0 To xl_NumElements - 2
            For ll_LineCount = 0 To xl_NumElements - ll_ColCount - 2
                lf_DX1 = xf_XArray(ll_LineCount) - xf_NewX
                lf_DX2 = xf_XArray(ll_LineCount + ll_ColCount + 1) - xf_NewX
                lf_DY1 = llf_YArray(ll_LineCount + 1) - llf_NewArray(ll_LineCount)
                lf_InterpY2 = lf_DX1 - lf_DX2
                lf_InterpY2 = lf_DY1 / lf_InterpY2
                llf_NewArray(ll_LineCount) = lf_DX2 * lf_InterpY2
                llf_YArray(ll_LineCount) = lf_DX1 * lf_InterpY2
            Next
            If 2 * (lf_Sign + 1) < xl_NumElements - ll_ColCount - 1 Then
                xf_Error = llf_YArray(lf_Sign + 1)
            Else
                xf_Error = llf_NewArray(lf_Sign)
                lf_Sign = lf_Sign - 1
            End If
            xf_InterpY = xf_InterpY + xf_Error
        Next

        MyString43 = ""
        mystring433 = ""

    End Sub
    ''' <summary>
    ''' Evaluates A·cot A + ½(cot²A·ln cos A − ln sin A), which needs cos A and sin A positive. At
    ''' π/4 the logarithms cancel and the result is π/4.
    ''' </summary>
    Private Function Hx(ByVal xf_A As Single) As Single
        'Calculates the central function for the FCF, FF, and FC form factors
        Hx = xf_A * (1 / Math.Tan(xf_A)) + 0.5 * ((1 / Math.Tan(xf_A)) ^ 2 * Math.Log(Math.Cos(xf_A)) - Math.Log(Math.Sin(xf_A)))
    End Function
End Class
