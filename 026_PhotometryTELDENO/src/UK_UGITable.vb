' Computes a table of glare values for one luminaire over fixed room sizes, reflectance sets and
' two viewing orientations, and renders it as an HTML table. WriteGlareTable keeps the supplied
' data object and runs Init to fill the room length lists. It then runs UnifiedGlareRating, which
' calls LuminaireData and RoomData before summing per-luminaire terms into mf_Glare, and finally
' reads mf_Glare row by row. RoomData draws on UK_UGICalcs: TableZonalMultipliers uses InterpAL to
' interpolate zonal multipliers from a table built by StandardZonalMultipliers, and
' TransferFactors_Wall derives transfer factors through FormFactor_FW and Hx.
Partial Public Class UK_UGICalcs

#Region " * OTHER * "
    ''' <summary>
    ''' Interpolates xd_2DArray at (xf_Target1, xf_Target2), where the first index is a position in
    ''' xf_1DArray2 and the second a position in xf_1DArray1. It interpolates along array1 within
    ''' the two bracketing rows, then between those two results along array2. Example: array1
    ''' {0,10}, array2 {0,1}, rows {0,10} and {20,30}, targets 5 and 0.5: the rows give 5 and 25,
    ''' and the final value is 5 + 20*0.5 = 15.
    ''' </summary>
    Public Function BilinearInterpolatedValue(ByVal xf_1DArray1() As Single, ByVal xl_NumArray1 As Long, ByVal xf_1DArray2() As Single, ByVal xl_NumArray2 As Long, ByVal xd_2DArray(,) As Single, ByVal xf_Target1 As Single, ByVal xf_Target2 As Single) As Double
        Dim xd_FinalValue As Double
        Dim xd_OtherValue As Double
        Dim xd_Fraction1 As Double
        Dim xd_Slope1 As Double
        Dim xd_Temp1 As Double
        Dim xd_Fraction2 As Double
        Dim xd_Slope2 As Double
        Dim xd_Temp2 As Double

        Dim xl_LoBound1 As Long
        Dim xl_HiBound1 As Long
        Dim xl_LoBound2 As Long
        Dim xl_HiBound2 As Long
        Dim xl_HiRow2 As Long

        ' Both searches return adjacent bounds; when a target is at or past the last entry, the
        ' high bound equals the entry count, one past the last index.
        Call LocateValueBoundary(xf_Target1, xf_1DArray1, xl_NumArray1, xl_LoBound1, xl_HiBound1)
        Call LocateValueBoundary(xf_Target2, xf_1DArray2, xl_NumArray2, xl_LoBound2, xl_HiBound2)
        ' The row index is clamped so that a high bound equal to the count does not read past the
        ' last row.
        xl_HiRow2 = Math.Min(xl_HiBound2, xl_NumArray2 - 1)
        ' Interpolating along the first axis needs an upper column that exists and bracketing
        ' values that differ, which keeps the divisor of the fraction nonzero; otherwise both rows
        ' take the value at the low column.
        If xl_HiBound1 < xl_NumArray1 AndAlso (xf_1DArray1(xl_HiBound1) <> xf_1DArray1(xl_LoBound1)) Then
            'Interpolate the HiBound2 row
            xd_Slope1 = xd_2DArray(xl_HiRow2, xl_HiBound1) - xd_2DArray(xl_HiRow2, xl_LoBound1)
            xd_Fraction1 = (xf_Target1 - xf_1DArray1(xl_LoBound1)) / (xf_1DArray1(xl_HiBound1) - xf_1DArray1(xl_LoBound1))
            xd_Temp1 = xd_2DArray(xl_HiRow2, xl_LoBound1) + xd_Slope1 * xd_Fraction1

            'Interpolate the LoBound2 row
            xd_Slope2 = xd_2DArray(xl_LoBound2, xl_HiBound1) - xd_2DArray(xl_LoBound2, xl_LoBound1)
            xd_Temp2 = xd_2DArray(xl_LoBound2, xl_LoBound1) + xd_Slope2 * xd_Fraction1
        Else
            xd_Temp1 = xd_2DArray(xl_HiRow2, xl_LoBound1)
            xd_Temp2 = xd_2DArray(xl_LoBound2, xl_LoBound1)
        End If

        'Interpolate between the two interim values
        xd_OtherValue = xd_Temp1 - xd_Temp2
        ' Equal bracketing values on the second axis would divide by zero, so the lower-row result
        ' is returned unchanged.
        If (xf_1DArray2(xl_HiBound2) <> xf_1DArray2(xl_LoBound2)) Then
            xd_Fraction2 = (xf_Target2 - xf_1DArray2(xl_LoBound2)) / (xf_1DArray2(xl_HiBound2) - xf_1DArray2(xl_LoBound2))
            xd_FinalValue = xd_Temp2 + xd_OtherValue * xd_Fraction2
        Else
            xd_FinalValue = xd_Temp2
        End If

        BilinearInterpolatedValue = xd_FinalValue
    End Function

    ''' <summary>
    ''' Binary search over an ascending array that leaves xl_LoBound and xl_HiBound one apart, with
    ''' KnownArray(Lo) &lt;= value &lt; KnownArray(Hi) inside the range. Hi starts at the count, so
    ''' a value at or above the last entry ends with Hi equal to the count, and a value below the
    ''' first entry leaves Lo at 0. Example: {1,2,4,8}, count 4, value 3: midpoints 2 then 1 give Lo
    ''' 1, Hi 2.
    ''' </summary>
    Public Sub LocateValueBoundary(ByVal xf_SearchValue As Single, ByVal xf_KnownArray() As Single, ByVal xl_NumKnown As Long, ByRef xl_LoBound As Long, ByRef xl_HiBound As Long)
        'Assumes that the XArray column has values in ascending order and that XArray(1) < XValue < XArray(N)

        Dim xl_MidPoint As Long

        xl_LoBound = 0
        xl_HiBound = xl_NumKnown

        While (xl_HiBound - xl_LoBound > 1)
            ' The division yields a Double that is rounded when stored in the Long. Because the
            ' gap is at least 2 inside the loop, the midpoint always lies strictly between the
            ' bounds, so the range shrinks each pass and the loop ends.
            xl_MidPoint = Int(xl_HiBound + xl_LoBound) / 2
            If xf_KnownArray(xl_MidPoint) > xf_SearchValue Then
                xl_HiBound = xl_MidPoint
            Else
                xl_LoBound = xl_MidPoint
            End If
        End While
    End Sub

    ''' <summary>
    ''' Turns the room index and the floor, ceiling and wall reflectances, given as fractions, into
    ''' three transfer factors returned through the ByRef arguments. The form factor from
    ''' FormFactor_FW splits the floor and ceiling reflectances into a part rf or rc and a remainder
    ''' (xf_1minusrf = pf * (1 - FF)), and the three results share one denominator built from these
    ''' parts and xf_L.
    ''' </summary>
    Public Sub TransferFactors_Wall(ByVal xf_RI As Single, ByVal xf_pf As Single, ByVal xf_pc As Single, ByVal xf_pw As Single, ByRef xf_TF_F_W As Single, ByRef xf_TF_W_W As Single, ByRef xf_TF_C_W As Single)
        Dim xf_FF_FW As Single
        Dim xf_rf As Single
        Dim xf_1minusrf As Single
        Dim xf_rc As Single
        Dim xf_1minusrc As Single
        Dim xf_L As Single

        'From unified glare rating tables, calculate transfer factors
        xf_FF_FW = FormFactor_FW(xf_RI)
        xf_rf = xf_pf * xf_FF_FW
        xf_1minusrf = xf_pf - xf_rf
        xf_rc = xf_pc * xf_FF_FW
        xf_1minusrc = xf_pc - xf_rc
        ' xf_L scales the wall reflectance by the form factor and half the room index; it enters
        ' the shared denominator twice.
        xf_L = xf_pw * xf_FF_FW * xf_RI / 2
        'as = 1-pw straightangle
        xf_TF_F_W = (xf_rf + xf_1minusrf * xf_rc) / ((1 - xf_pw + (2 * xf_L)) * (1 - xf_1minusrf * xf_1minusrc) - xf_L * (xf_rf * (1 + xf_1minusrc) + xf_rc * (1 + xf_1minusrf)))
        xf_TF_W_W = (1 - xf_1minusrf * xf_1minusrc) / ((1 - xf_pw + (2 * xf_L)) * (1 - xf_1minusrf * xf_1minusrc) - xf_L * (xf_rf * (1 + xf_1minusrc) + xf_rc * (1 + xf_1minusrf))) ' = 1-ps
        xf_TF_C_W = (xf_rc + xf_rf * xf_1minusrc) / ((1 - xf_pw + (2 * xf_L)) * (1 - xf_1minusrf * xf_1minusrc) - xf_L * (xf_rf * (1 + xf_1minusrc) + xf_rc * (1 + xf_1minusrf)))
    End Sub

    ''' <summary>
    ''' Produces a zonal multiplier for each room index in xf_RI and each of nine zones (columns 0
    ''' to 8), replacing xf_ZonalMultipliers with a new array. A standard table is built up to the
    ''' largest room index, and each zone column is interpolated at every room index with InterpAL.
    ''' Results that fall outside both neighbouring table values are replaced by a straight-line
    ''' value or by 0. Rooms whose index is below half of xf_SHRNom get -1.
    ''' </summary>
    Public Sub TableZonalMultipliers(ByVal xf_SHRNom As Single, ByVal xl_NumRI As Long, ByRef xf_RI() As Single, ByRef xf_ZonalMultipliers(,) As Single)
    Dim l_Count1 As Long
    Dim l_Count2 As Long
    Dim l_NumInterims As Long
    Dim l_RIMaxIndex As Long
    Dim f_RIMax As Single
    Dim f_ZMStandard(,) As Single
    Dim f_ZM_Interim() As Single
    Dim f_RI_Interim() As Single
    Dim f_nz_NewZM As Single
    Dim f_error As Single

        ' The maximum starts at 0, so a set of zero or negative indices still yields a two-entry
        ' standard table.
        f_RIMax = 0
        For l_Count1 = 0 To xl_NumRI - 1
            If (xf_RI(l_Count1) > f_RIMax) Then f_RIMax = xf_RI(l_Count1)
        Next
        'Dimension raw array of Zonal multipliers for zonal rooms with length to width ratios for standard room indices
        Call StandardZonalMultipliers(xf_SHRNom, f_RIMax, l_RIMaxIndex, f_RI_Interim, f_ZMStandard)
        ReDim xf_ZonalMultipliers(xl_NumRI - 1, 8)
        For l_Count1 = 0 To 8
            ' Each zone's column is copied into a one-dimensional array because InterpAL takes a
            ' single Y array.
            ReDim f_ZM_Interim(l_RIMaxIndex - 1)
            For l_Count2 = 0 To l_RIMaxIndex - 1
                f_ZM_Interim(l_Count2) = f_ZMStandard(l_Count2, l_Count1)
            Next l_Count2
            For l_Count2 = 0 To xl_NumRI - 1
                ' The correction below needs a standard entry under the target. The first standard
                ' entry is xf_SHRNom / 2 when the interval is not widened, so smaller indices are
                ' marked -1 instead.
                If (xf_RI(l_Count2) < (xf_SHRNom / 2)) Then
                    xf_ZonalMultipliers(l_Count2, l_Count1) = -1
                Else
                    Call InterpAL(f_RI_Interim, f_ZM_Interim, l_RIMaxIndex, xf_RI(l_Count2), f_nz_NewZM, f_error)
                    'This is an attempt to correct the errors in the standard table.
                    l_NumInterims = 0
                    Do Until ((f_RI_Interim(l_NumInterims)) > xf_RI(l_Count2))
                        l_NumInterims = l_NumInterims + 1
                    Loop
                    ' A polynomial result above both neighbouring table values, or below both, is
                    ' treated as an overshoot and replaced.
                    If ((f_ZM_Interim(l_NumInterims - 1) < f_nz_NewZM And f_ZM_Interim(l_NumInterims) < f_nz_NewZM) Or (f_ZM_Interim(l_NumInterims - 1) > f_nz_NewZM And f_ZM_Interim(l_NumInterims) > f_nz_NewZM)) Then
                        If f_nz_NewZM < 0 Then
                            f_nz_NewZM = 0
                        Else
                            ' Straight line through the two neighbours, written from the upper
                            ' point. Example: neighbours (1.0, 0.4) and (1.5, 0.6) at target 1.2
                            ' give 0.4 * (-0.3) + 0.6 = 0.48.
                            f_nz_NewZM = (f_ZM_Interim(l_NumInterims) - f_ZM_Interim(l_NumInterims - 1)) / (f_RI_Interim(l_NumInterims) - f_RI_Interim(l_NumInterims - 1)) * (xf_RI(l_Count2) - f_RI_Interim(l_NumInterims)) + f_ZM_Interim(l_NumInterims)
                        End If
                    End If
                    ' Negative results are stored as 0, so the only negative value left in the
                    ' output is the -1 below-range marker.
                    If (f_nz_NewZM >= 0) Then
                        xf_ZonalMultipliers(l_Count2, l_Count1) = f_nz_NewZM
                    Else
                        xf_ZonalMultipliers(l_Count2, l_Count1) = 0
                    End If
                End If
            Next l_Count2
        Next l_Count1
    End Sub

    ''' <summary>
    ''' Builds an evenly spaced room index grid and its multiplier table. The interval starts at
    ''' half of xf_SHRNom, the entries are interval*(k+1), and the count Int(max/interval + 2)
    ''' places the last entry above xf_RIMax. Counts over 20 widen the interval by a whole-number
    ''' factor. Example: xf_SHRNom 1 and max 3 give 8 entries from 0.5 to 4.0; max 15 first gives
    ''' 32, the factor 15/18/0.5 rounds to 2, and the grid becomes 1 to 17 in 17 entries.
    ''' </summary>
    Private Sub StandardZonalMultipliers(ByVal xf_SHRNom As Single, ByVal xf_RIMax As Single, ByRef xl_NumRI As Long, ByRef xf_RIStandard() As Single, ByRef xf_ZMStandard(,) As Single)
        Dim xf_IntervalSize As Single
        Dim l_multiplier As Long
        Dim l_Counter1 As Long

        xf_IntervalSize = xf_SHRNom / 2
        xl_NumRI = Int(xf_RIMax / xf_IntervalSize + 2)
        If (xl_NumRI > 20) Then
            ' Assigning the quotient to a Long rounds it to a whole number.
            l_multiplier = xf_RIMax / 18 / xf_IntervalSize
            xf_IntervalSize = xf_IntervalSize * l_multiplier
            xl_NumRI = Int(xf_RIMax / xf_IntervalSize + 2)
        End If
        ReDim xf_RIStandard(xl_NumRI - 1)
        For l_Counter1 = 0 To xl_NumRI - 1
            xf_RIStandard(l_Counter1) = xf_IntervalSize * (l_Counter1 + 1)
        Next l_Counter1
        ' The table has one row more than the grid has entries, and nine columns, one per zone;
        ' xl_NumRI goes back to the caller as the usable row count.
        ReDim xf_ZMStandard(xl_NumRI, 8)
        Call ZonalMultipliers(xf_SHRNom, xl_NumRI, xf_RIStandard, xf_ZMStandard)
    End Sub

    ''' <summary>
    ''' Returns a solid angle from the cone half-angle xf_theta and the bounds xf_A and xf_B, which
    ''' are compared against tan theta. Below both bounds it returns the quarter-cone term (π/2)(1 -
    ''' cos theta). At exactly π/2, or beyond the diagonal sqrt(A² + B²), it returns atan(AB /
    ''' sqrt(1 + A² + B²)). In between, a term for each bound that is exceeded is subtracted from
    ''' the quarter cone. Example: theta = π/3 with A = B = 2 gives π/4.
    ''' </summary>
    Private Function QuadrantSolidAngle(ByVal xf_theta As Single, ByVal xf_A As Single, ByVal xf_B As Single) As Single
        Dim xf_Angle1 As Single
        Dim xf_Angle2 As Single

        If xf_theta = (Math.PI / 2) Then
            QuadrantSolidAngle = Math.Atan((xf_A * xf_B) / (Math.Pow((1 + Math.Pow(xf_A, 2) + Math.Pow(xf_B, 2)), 0.5)))
        ElseIf ((Math.Tan(xf_theta) < xf_A) And (Math.Tan(xf_theta) < xf_B)) Then
            QuadrantSolidAngle = (Math.PI / 2) * (1 - Math.Cos(xf_theta))
        ElseIf (Math.Tan(xf_theta) > Math.Pow((Math.Pow(xf_A, 2) + Math.Pow(xf_B, 2)), 0.5)) Then
            QuadrantSolidAngle = Math.Atan((xf_A * xf_B) / (Math.Pow((1 + Math.Pow(xf_A, 2) + Math.Pow(xf_B, 2)), 0.5)))
        Else
            If (Math.Tan(xf_theta) > xf_A) Then
                ' The term is applied only when tan theta exceeds xf_A, which keeps the square
                ' root argument non-negative; the same holds for xf_B below.
                xf_Angle1 = Math.Atan(Math.Cos(xf_theta) * (Math.Pow((Math.Pow(Math.Tan(xf_theta), 2) - Math.Pow(xf_A, 2)), 0.5)) / xf_A) - Math.Cos(xf_theta) * Math.Atan(Math.Pow((Math.Pow(Math.Tan(xf_theta), 2) - Math.Pow(xf_A, 2)), 0.5) / xf_A)
            Else
                xf_Angle1 = 0
            End If
            If (Math.Tan(xf_theta) > xf_B) Then
                xf_Angle2 = Math.Atan(Math.Cos(xf_theta) * (Math.Pow((Math.Pow(Math.Tan(xf_theta), 2) - Math.Pow(xf_B, 2)), 0.5)) / xf_B) - Math.Cos(xf_theta) * Math.Atan(Math.Pow((Math.Pow(Math.Tan(xf_theta), 2) - Math.Pow(xf_B, 2)), 0.5) / xf_B)
            Else
                xf_Angle2 = 0
            End If
            QuadrantSolidAngle = (Math.PI / 2) * (1 - Math.Cos(xf_theta)) - xf_Angle1 - xf_Angle2
        End If
    End Function

    ''' <summary>
    ''' Computes the form factor used by TransferFactors_Wall as (4/π) times (Hx(atan 2RI) + Hx(π/4)
    ''' - Hx(atan(2RI / sqrt(4RI² + 1)))). The room index must be positive, because an index of 0
    ''' gives angles of 0, where Hx divides by tan 0.
    ''' </summary>
    Private Function FormFactor_FW(ByVal xf_RI As Single) As Single
        Dim xf_Angle1 As Single
        Dim xf_Angle2 As Single
        Dim xf_Angle3 As Single

        xf_Angle1 = Math.Atan(2 * xf_RI)
        xf_Angle2 = Math.PI / 4
        xf_Angle3 = Math.Atan((2 * xf_RI) / Math.Pow((4 * Math.Pow(xf_RI, 2.0) + 1), 0.5))

        FormFactor_FW = (4 / Math.PI) * (Hx(xf_Angle1) + Hx(xf_Angle2) - Hx(xf_Angle3))
    End Function

    ''' <summary>
    ''' Polynomial interpolation through all xl_NumElements points using a correction tableau.
    ''' xf_DiffArray and xf_YArray2 hold the upward and downward corrections. The estimate starts at
    ''' the Y of the nearest X, and each tableau column adds one correction. xf_Error returns the
    ''' last correction added.
    ''' </summary>
    Private Sub InterpAL(ByVal xf_XArray() As Single, ByVal xf_YArray() As Single, ByRef xl_NumElements As Long, ByRef xf_NewX As Single, ByRef xf_InterpY As Single, ByRef xf_Error As Single)
        Dim xf_DiffArray() As Single
        Dim xf_YArray2() As Single
        Dim l_NearIndex As Single
        Dim l_Count1 As Long
        Dim l_Count2 As Long
        Dim f_deltax As Single
        Dim f_deltax2 As Single
        Dim f_denominator As Single

        ' Both work arrays get one spare slot beyond the points used.
        ReDim xf_DiffArray(xl_NumElements)
        ReDim xf_YArray2(xl_NumElements)

        l_NearIndex = 1
        f_deltax = Math.Abs(xf_NewX - xf_XArray(0))

        For l_Count1 = 0 To (xl_NumElements - 1)
            f_deltax2 = Math.Abs(xf_NewX - xf_XArray(l_Count1))
            If (f_deltax2 < f_deltax) Then
                l_NearIndex = l_Count1
                f_deltax = f_deltax2
            End If
            xf_DiffArray(l_Count1) = xf_YArray(l_Count1)
            xf_YArray2(l_Count1) = xf_YArray(l_Count1)
        Next
        xf_InterpY = xf_YArray(l_NearIndex)
        ' The index is moved down one so that the first step can take the correction either above
        ' or below the nearest point.
        l_NearIndex = l_NearIndex - 1

        For l_Count1 = 0 To xl_NumElements - 2
            For l_Count2 = 0 To xl_NumElements - l_Count1 - 2
                f_deltax = xf_XArray(l_Count2) - xf_NewX
                f_deltax2 = xf_XArray(l_Count2 + l_Count1 + 1) - xf_NewX
                Dim f_numerator As Single = xf_DiffArray(l_Count2 + 1) - xf_YArray2(l_Count2)
                f_denominator = f_deltax - f_deltax2
                ' The X values must be distinct; equal ones make this divisor zero.
                f_denominator = f_numerator / f_denominator
                xf_YArray2(l_Count2) = f_deltax2 * f_denominator
                xf_DiffArray(l_Count2) = f_deltax * f_denominator
            Next
            ' Takes the upward correction while there is room on that side of the path; otherwise
            ' it takes the downward one and moves the index down, which keeps the path centred on
            ' the nearest point.
            If (2 * (l_NearIndex + 1)) < (xl_NumElements - l_Count1 - 1) Then
                xf_Error = xf_DiffArray(l_NearIndex + 1)
            Else
                xf_Error = xf_YArray2(l_NearIndex)
                l_NearIndex = l_NearIndex - 1
            End If
            xf_InterpY = xf_InterpY + xf_Error
        Next
    End Sub


    'Trigonometry, nontrigonometry calculations
    Private Function Hx(ByVal xf_A As Single) As Single
        ' Evaluates A·cot A + ½(cot² A·ln cos A − ln sin A); the logarithms need A strictly
        ' between 0 and π/2. Example: Hx(π/4) = π/4, because the two log terms cancel.
        Hx = xf_A * (1 / Math.Tan(xf_A)) + 0.5 * ((Math.Pow((1 / Math.Tan(xf_A)), 2)) * Math.Log(Math.Cos(xf_A)) - Math.Log(Math.Sin(xf_A)))
    End Function
#End Region
End Class

Partial Public Class UK_UGITable

#Region "-------------  CIBSE Public -------------"
    ''' <summary>
    ''' Title text placed in the table's header row.
    ''' </summary>
    Private _Title As String = "Uncorrected Glare Indices"
    Private DC As DataClass

    ''' <summary>
    ''' Builds the glare table as an HTML string. The reflectance header rows repeat the five
    ''' reflectance sets once per orientation, so the column order is orientation first, then
    ''' reflectance set, and each room row reads mf_Glare in that same order.
    ''' </summary>
    Public Function WriteGlareTable(ByVal myDC As DataClass) As String
        'Main Method.  Client program calls this method to produce CIBSE Analysis
        DC = myDC
        ' A PhotoDataOps is built over the same data object before any calculation runs.
        DataOps = New PhotoDataOps(DC)

        ' Init has to run first, because the row loop below reads RoomLengthCount and RoomLengths,
        ' which Init fills.
        Call Init()
        ' Fills mf_Glare, which the room rows read.
        Call UnifiedGlareRating()

        Dim mySB As New System.Text.StringBuilder
        Dim l_NumHeaderCols As Integer
        ' Two label columns plus one per orientation and reflectance set: 2 + 2 * 5 = 12.
        l_NumHeaderCols = 2 + NumLumOrients * NumRefl
        mySB.AppendLine("<TABLE class='bSectionTable' cellSpacing='0' cellPadding='0' border=1><TR><TH class=bSectionHeader COLSPAN='" & l_NumHeaderCols & "'>" & _Title & "</TH></TR>")
        mySB.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Ceiling Cavity Reflectance</TD>")
        For l_norient As Integer = 0 To NumLumOrients - 1
            For l_refl As Integer = 0 To NumRefl - 1
                mySB.AppendLine("<TD class='bLumenCenter'>" & CeilingRefl(l_refl) & "%</TD>")
            Next
        Next
        mySB.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Wall Cavity Reflectance</TD>")
        For l_norient As Integer = 0 To NumLumOrients - 1
            For l_refl As Integer = 0 To NumRefl - 1
                mySB.AppendLine("<TD class='bLumenCenter'>" & WallRefl(l_refl) & "%</TD>")
            Next
        Next
        mySB.AppendLine("<TR><TD NOWRAP colspan=2 class='bLumenCenter'>Floor Cavity Reflectance</TD>")
        For l_norient As Integer = 0 To NumLumOrients - 1
            For l_refl As Integer = 0 To NumRefl - 1
                mySB.AppendLine("<TD class='bLumenCenter'>" & FloorRefl(l_refl) & "%</TD>")
            Next
        Next
        mySB.AppendLine("<TR><TD colspan=2 class='bLumenCenter'>Room Dimensions</TD>")
        For l_norient As Integer = 0 To NumLumOrients - 1
            mySB.AppendLine("<TD class='bLumenCenter' colspan='" & NumRefl & "'><b>" & LumOrientationText(l_norient) & "</b></TD>")
        Next
        mySB.AppendLine("<TR><TD class='bLumenCenter'>Room Width</TD>")
        mySB.AppendLine("<TD class='bLumenCenter'>Room Length</TD>")
        For l_norient As Integer = 0 To NumLumOrients - 1
            mySB.AppendLine("<TD class='bLumenCenter' colspan='" & NumRefl & "'>&nbsp;</TD>")
        Next
        ' l_ctr advances once per printed room row and serves as the first index into mf_Glare.
        Dim l_ctr As Integer = 0
        For l_RoomNo As Integer = 0 To RoomWidths.Length - 1
            For l_LengthNo As Integer = 0 To RoomLengthCount(l_RoomNo) - 1
                ' The width is printed only on the first length row of each width group; later
                ' rows get a blank cell.
                If l_LengthNo = 0 Then
                    mySB.AppendLine("<TR><TD class='bLumenCenter'>" & RoomWidths(l_RoomNo) & "H</TD>")
                Else
                    mySB.AppendLine("<TR><TD class='bLumenCenter'>&nbsp;</TD>")
                End If
                mySB.AppendLine("<TD class='bLumenCenter'>" & RoomLengths(l_RoomNo, l_LengthNo) & "H</TD>")
                For l_norient As Integer = 0 To NumLumOrients - 1
                    For l_refl As Integer = 0 To NumRefl - 1
                        ' Values are rounded to two decimals for display.
                        mySB.AppendLine("<TD class='bLumenCenter'>" & Math.Round(mf_Glare(l_ctr, l_refl, l_norient), 2) & "</TD>")
                    Next
                Next
                l_ctr += 1
                mySB.AppendLine("</TR>")
            Next
        Next
        mySB.AppendLine("<TR><TD colspan='" & (2 + NumRefl * NumLumOrients) & "' class='bLumenCenter'>Calculated in accordance with CIBSE Technical Memorandum No. 10/1985</TD></TR>")
        mySB.AppendLine("</TABLE>")
        Return mySB.ToString
    End Function

#End Region


#Region "--------------------  USER WRITES: PhotometryTELDENO Specific --------------------"
    Private Calcs As New UK_UGICalcs

    Private DataOps As PhotoDataOps

#Region " * DATA ARRAYS * "

    'Room Widths
    Private ml_NumRoomSets As Long = 4
    ''' <summary>
    ''' Widths per room set; the glare sums also use them to choose how many luminaire columns,
    ''' centred on the grid, are included.
    ''' </summary>
    Private ml_Width() As Long = {2, 4, 8, 12}

    'Room Length for each Width
    Private ml_Length() As Long

    'Room Height
    Private ml_Height As Long

    'Variables for Luminaires
    Private ml_NumLumsWide As Long
    Private ml_NumLumsLong As Long
    Private mudt_LumLocation(,) As type_3D
    Private md_LumIntensity(,,) As Double

    Private mf_LumArea(,,) As Single
    Private mf_LumDistance(,) As Single '(m_ColNo,m_RowNo) have same values
    Private mf_PositionIndex(,) As Single
    Private mf_Illum(,) As Single
    ''' <summary>
    ''' Glare results indexed by room set, reflectance set and orientation; WriteGlareTable reads
    ''' them.
    ''' </summary>
    Public mf_Glare(,,) As Single

    'RemapMatrix arrays
    Private mf_TR() As Single = New Single(30) {}
    Private mf_HR() As Single = New Single(19) {}
    Private md_PI(30, 19) As Double

#End Region

#End Region

#Region " * USER VARIABLES * "
    Private RoomHeight As Single = 2
    Private NumRefl As Integer = 5
    ''' <summary>
    ''' A reflectance set is read across the three arrays at the same index; for example, set 1 is
    ''' ceiling 70, wall 30 and floor 20. All three are percentages that RoomData divides by 100,
    ''' and each array needs NumRefl entries.
    ''' </summary>
    Private CeilingRefl() As Single = {70, 70, 50, 50, 30}
    Private WallRefl() As Single = {50, 30, 50, 30, 30}
    Private FloorRefl() As Single = {20, 20, 20, 20, 20}
    ''' <summary>
    ''' LumOrientation and LumOrientationText run parallel, with NumLumOrients entries each.
    ''' </summary>
    Private NumLumOrients As Integer = 2
    Private LumOrientation() As Single = {0, 90}
    Private LumOrientationText() As String = {"Viewed Endwise", "Viewed Crosswise"}
    Private NumWidths As Integer = 4
    Private RoomWidths() As Single = {2, 4, 8, 12}
    ''' <summary>
    ''' RoomLengthCount gives how many leading entries of each RoomLengths row are valid; Init never
    ''' fills the seventh slot of a row.
    ''' </summary>
    Private RoomLengthCount(3) As Integer
    Private RoomLengths(3, 6) As Single
#End Region

#Region " * INIT * "
    ''' <summary>
    ''' Fills the length list for each of the four widths and zeroes the unused slots, so running it
    ''' again gives the same table.
    ''' </summary>
    Private Sub Init()
        'UGR Table:
        RoomLengthCount(0) = 6 ' 2,3,4,6,8,12
        RoomLengths(0, 0) = 2
        RoomLengths(0, 1) = 3
        RoomLengths(0, 2) = 4
        RoomLengths(0, 3) = 6
        RoomLengths(0, 4) = 8
        RoomLengths(0, 5) = 12
        RoomLengthCount(1) = 6 ' 2,3,4,6,8,12
        RoomLengths(1, 0) = 2
        RoomLengths(1, 1) = 3
        RoomLengths(1, 2) = 4
        RoomLengths(1, 3) = 6
        RoomLengths(1, 4) = 8
        RoomLengths(1, 5) = 12
        RoomLengthCount(2) = 4 ' 4,6,8,12
        RoomLengths(2, 0) = 4
        RoomLengths(2, 1) = 6
        RoomLengths(2, 2) = 8
        RoomLengths(2, 3) = 12
        RoomLengths(2, 4) = 0
        RoomLengths(2, 5) = 0
        RoomLengthCount(3) = 3 ' 4,6,8
        RoomLengths(3, 0) = 4
        RoomLengths(3, 1) = 6
        RoomLengths(3, 2) = 8
        RoomLengths(3, 3) = 0
        RoomLengths(3, 4) = 0
        RoomLengths(3, 5) = 0
    End Sub
#End Region

#Region " * METHODS * "
    Private Sub StartMethods()
    End Sub

    ''' <summary>
    ''' Sums one term for each luminaire in the room's columns and rows. Each term raises intensity,
    ''' position index and distance to the power 1.6 and area to 0.8, and is divided by the room's
    ''' illuminance. The method stores 10·log10 of half the sum, floored at 0.
    ''' </summary>
    Private Function GlareIndex() As Single
        Dim l_m_RoomSet As Long
        Dim l_m_ReflSet As Long
        Dim l_m_LumOrient As Long
        Dim l_m_Col As Long
        Dim l_m_Row As Long
        Dim f_zonetotal As Single

        Call LuminaireData()
        Call RoomData()

        ReDim mf_Glare(ml_NumRoomSets, NumRefl, NumLumOrients)
        For l_m_RoomSet = 0 To ml_NumRoomSets - 1
            For l_m_ReflSet = 0 To NumRefl - 1
                For l_m_LumOrient = 0 To NumLumOrients - 1
                    f_zonetotal = 0
                    ' Takes ml_Width columns centred on the middle of the grid; for example, 12
                    ' columns wide and width 4 give columns 4 to 7.
                    For l_m_Col = ml_NumLumsWide / 2 - ml_Width(l_m_RoomSet) / 2 To ml_NumLumsWide / 2 + ml_Width(l_m_RoomSet) / 2 - 1
                        For l_m_Row = 0 To ml_Length(l_m_RoomSet) - 1
                            Dim f_zoneintensity As Single = CSng(2.827433388230814 / (Math.Pow(mf_PositionIndex(l_m_Col, l_m_Row), 1.6) * Math.Pow(mf_LumDistance(l_m_Col, l_m_Row), 1.6))) * Math.Pow(md_LumIntensity(l_m_Col, l_m_Row, l_m_LumOrient), 1.6) / Math.Pow(mf_LumArea(l_m_Col, l_m_Row, l_m_LumOrient), 0.8) / mf_Illum(l_m_RoomSet, l_m_ReflSet)
                            f_zonetotal = f_zonetotal + f_zoneintensity
                        Next l_m_Row
                    Next l_m_Col
                    ' Natural logs divided by ln 10 give a base-10 log; a zero sum gives negative
                    ' infinity, which the next line sets to 0.
                    mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) = 10 * Math.Log(0.5 * f_zonetotal) / Math.Log(10)
                    If mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) < 0 Then mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) = 0
                Next l_m_LumOrient
            Next l_m_ReflSet
        Next l_m_RoomSet
    End Function


    ''' <summary>
    ''' Fills mf_Glare for every room set, reflectance set and orientation. For each luminaire in
    ''' the room's centred columns and rows it adds I² / area / distance² / position index². It then
    ''' stores 8·log10(0.25 / (E/π) × sum), with E taken from mf_Illum. Example: E/π = 100 and a sum
    ''' of 40000 give 8·log10(100) = 16.
    ''' </summary>
    Private Function UnifiedGlareRating() As Single
        Dim l_m_RoomSet As Long
        Dim l_m_ReflSet As Long
        Dim l_m_LumOrient As Long
        Dim l_m_Col As Long
        Dim l_m_Row As Long
        Dim f_zonetotal As Single

        'this just sets up the mf_Illum array.
        Call LuminaireData()
        Call RoomData()

        ' Resized to exactly the loop ranges, which discards any earlier results.
        ReDim mf_Glare(ml_NumRoomSets - 1, NumRefl - 1, NumLumOrients - 1)
        For l_m_RoomSet = 0 To ml_NumRoomSets - 1
            For l_m_ReflSet = 0 To NumRefl - 1
                For l_m_LumOrient = 0 To NumLumOrients - 1
                    f_zonetotal = 0
                    For l_m_Col = ml_NumLumsWide / 2 + 0 - ml_Width(l_m_RoomSet) / 2 To ml_NumLumsWide / 2 + ml_Width(l_m_RoomSet) / 2 - 1
                        For l_m_Row = 0 To ml_Length(l_m_RoomSet) - 1
                            Dim f_zoneintensity As Single = (Math.Pow(md_LumIntensity(l_m_Col, l_m_Row, l_m_LumOrient), 2) / mf_LumArea(l_m_Col, l_m_Row, l_m_LumOrient)) / Math.Pow(mf_LumDistance(l_m_Col, l_m_Row), 2) / Math.Pow(mf_PositionIndex(l_m_Col, l_m_Row), 2)
                            f_zonetotal = f_zonetotal + f_zoneintensity
                        Next l_m_Row
                    Next l_m_Col
                    ' A zero argument would make the log negative infinity, so it maps to 0
                    ' instead; negative results are floored at 0 below.
                    If ((0.25 / (mf_Illum(l_m_RoomSet, l_m_ReflSet) / Math.PI)) * (f_zonetotal)) <> 0 Then
                        mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) = 8 * Math.Log((0.25 / (mf_Illum(l_m_RoomSet, l_m_ReflSet) / Math.PI)) * (f_zonetotal)) / Math.Log(10)
                    Else
                        mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) = 0
                    End If
                    If mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) < 0 Then mf_Glare(l_m_RoomSet, l_m_ReflSet, l_m_LumOrient) = 0
                Next l_m_LumOrient
            Next l_m_ReflSet
        Next l_m_RoomSet
    End Function

    ''' <summary>
    ''' Fills mf_Illum for each room set and reflectance set. Room indices W·L / ((W + L)·H) feed
    ''' TableZonalMultipliers. The nine zone lumens, weighted by those multipliers, and the
    ''' remainder of the zone total become three coefficients, which are combined with the transfer
    ''' factors of each reflectance set. Example: W 4, L 6, H 2 give 24 / 20 = 1.2.
    ''' </summary>
    Private Sub RoomData()
        Dim l_RoomSetCtr As Long
        Dim l_ReflSetCtr As Long
        Dim f_RI() As Single
        Dim UKUGITable As New UK_UGICalcs
        ReDim f_RI(ml_NumRoomSets - 1)
        For l_RoomSetCtr = 0 To ml_NumRoomSets - 1
            f_RI(l_RoomSetCtr) = (ml_Width(l_RoomSetCtr) * ml_Length(l_RoomSetCtr)) / ((ml_Width(l_RoomSetCtr) + ml_Length(l_RoomSetCtr)) * ml_Height)
        Next
        ' A ratio of 1 sets the standard grid interval to 0.5, so room indices below 0.5 come back
        ' as -1.
        Dim f_OUSFullRatio As Single = 1
        Dim f_ZonalMultipliers(,) As Single
        Call UKUGITable.TableZonalMultipliers(f_OUSFullRatio, ml_NumRoomSets, f_RI, f_ZonalMultipliers)

        Dim Zone_Coefficients() As Single
        Dim f_ZoneCoeffTotal As Single
        f_ZoneCoeffTotal = 0
        ReDim Zone_Coefficients(ml_NumRoomSets - 1)
        Dim l_ZoneCtr As Long
        ' Zones 0 to 8 match the nine multiplier columns; the zone total does not depend on the
        ' room set.
        For l_ZoneCtr = 0 To 8
            Dim f_ZonalCoeffIncrement As Single
            f_ZonalCoeffIncrement = DC.C.LumenZones(l_ZoneCtr)
            f_ZoneCoeffTotal = f_ZoneCoeffTotal + f_ZonalCoeffIncrement
            For l_RoomSetCtr = 0 To ml_NumRoomSets - 1
                'Direct illuminance coefficient * zonal multplier * luminaire zonal coefficient all summed.
                Zone_Coefficients(l_RoomSetCtr) = Zone_Coefficients(l_RoomSetCtr) + f_ZonalCoeffIncrement * (f_ZonalMultipliers(l_RoomSetCtr, l_ZoneCtr) * 1)
            Next
        Next
        Dim f_LumAveCandle As Single
        Dim f_CatTotal As Single
        f_LumAveCandle = DC.LampLUTotal
        f_CatTotal = DC.C.LumenZoneTotal
        Dim UpwardIlluminanceCoefficient() As Single
        ReDim UpwardIlluminanceCoefficient(ml_NumRoomSets - 1)
        Dim UpwardZonalCoefficient() As Single
        ReDim UpwardZonalCoefficient(ml_NumRoomSets - 1)
        Dim DownwardIlluminanceCoefficient() As Single
        ReDim DownwardIlluminanceCoefficient(ml_NumRoomSets - 1)
        For l_RoomSetCtr = 0 To ml_NumRoomSets - 1
            ' Dividing by a lamp total of zero gives infinity or NaN in Single arithmetic rather
            ' than an exception.
            UpwardIlluminanceCoefficient(l_RoomSetCtr) = Zone_Coefficients(l_RoomSetCtr) / f_LumAveCandle
            UpwardZonalCoefficient(l_RoomSetCtr) = (f_ZoneCoeffTotal / f_LumAveCandle) - UpwardIlluminanceCoefficient(l_RoomSetCtr)
            ' Floored at 0 when the room's weighted sum is larger than the plain zone total.
            If UpwardZonalCoefficient(l_RoomSetCtr) < 0 Then UpwardZonalCoefficient(l_RoomSetCtr) = 0
            ' The same for every room set: the lumens outside the nine zones, divided by the lamp
            ' total.
            DownwardIlluminanceCoefficient(l_RoomSetCtr) = (f_CatTotal - f_ZoneCoeffTotal) / f_LumAveCandle
        Next

        ' Indexed by room set and reflectance set, with a spare slot in each dimension.
        ReDim mf_Illum(ml_NumRoomSets, NumRefl)
        For l_RoomSetCtr = 0 To ml_NumRoomSets - 1
            ' Built from width, length, RoomHeight (used twice) and ml_Height; multiplied by lamp
            ' count and rated lumens, it turns the coefficient into the stored value.
            Dim f_CalcConstant1 As Single = ml_Width(l_RoomSetCtr) * ml_Length(l_RoomSetCtr) / (2 * RoomHeight * (ml_Width(l_RoomSetCtr) + ml_Length(l_RoomSetCtr)) * RoomHeight * ml_Height)
            Dim f_CalcConstant As Single = DC.NumOfLamps * DC.LampRatedLU * f_CalcConstant1
            For l_ReflSetCtr = 0 To NumRefl - 1
                Dim f_fback As Single
                Dim f_falong As Single
                Dim f_facross As Single
                ' Percentages become fractions here. f_fback receives xf_TF_F_W, f_falong receives
                ' xf_TF_W_W, and f_facross receives xf_TF_C_W.
                Call UKUGITable.TransferFactors_Wall(f_RI(l_RoomSetCtr), FloorRefl(l_ReflSetCtr) / 100, CeilingRefl(l_ReflSetCtr) / 100, WallRefl(l_ReflSetCtr) / 100, f_fback, f_falong, f_facross)
                Dim f_IllumCoeff As Single
                ' The along factor enters reduced by 1; each coefficient weights one transfer
                ' factor.
                f_IllumCoeff = UpwardIlluminanceCoefficient(l_RoomSetCtr) * f_fback + UpwardZonalCoefficient(l_RoomSetCtr) * (f_falong - 1) + DownwardIlluminanceCoefficient(l_RoomSetCtr) * f_facross
                mf_Illum(l_RoomSetCtr, l_ReflSetCtr) = f_IllumCoeff * f_CalcConstant
            Next
        Next
    End Sub

    ''' <summary>
    ''' Returns an exponential of the horizontal and vertical viewing angles in degrees. The
    ''' horizontal angle comes from |x| / |z|, the vertical one from the horizontal offset over |y|.
    ''' Example: x = 0 and z = y give 0 and 45 degrees, and exp(1.529 + 0.425) ≈ 7.06. If x and z
    ''' are both 0, the horizontal angle comes from 0/0 and is NaN.
    ''' </summary>
    Private Function PositionIndex(ByVal xf_XCoord As Single, ByVal xf_YCoord As Single, ByVal xf_ZCoord As Single) As Double
        'xf_XCoord and xf_ZCoord are in respective units of luminaire module, xf_YCoord is eye height.
        Dim xf_HAngle As Single
        Dim xf_VAngle As Single

        xf_HAngle = Math.Atan(Math.Abs(xf_XCoord) / Math.Abs(xf_ZCoord)) / CSng(Math.PI / 180)
        xf_VAngle = Math.Atan(Math.Sqrt(Math.Pow(xf_XCoord, 2) + Math.Pow(xf_ZCoord, 2)) / Math.Abs(xf_YCoord)) / CSng(Math.PI / 180)
        PositionIndex = Math.Exp((Math.Abs(35.2 - (0.31889 * xf_HAngle) - (1.22 * Math.Exp((-2 * xf_HAngle / 9)))) * xf_VAngle / 1000) + (Math.Abs(21 + (0.26667 * xf_HAngle) - (0.002963 * Math.Pow(xf_HAngle, 2))) * Math.Pow(xf_VAngle, 2) / 100000))
    End Function

    ''' <summary>
    ''' Converts a luminaire position into a horizontal angle in [0, 360) and a vertical angle in
    ''' [0, 180] degrees, returned through the ByRef arguments. When Y is 0, a positive X gives 270,
    ''' a negative X gives 90 and a zero X gives 0. For the vertical angle, Z &gt; 0 gives
    ''' atan(r/Z), below 90; Z = 0 gives 90; Z &lt; 0 adds 180 to a negative arctangent, which gives
    ''' 90 to 180.
    ''' </summary>
    Private Function SourceAngles(ByVal xf_Luminaire As type_3D, ByRef xf_HAngle As Single, ByRef xf_VAngle As Single) As Double
        Dim xf_New_Luminaire As type_3D
        xf_New_Luminaire.X = xf_Luminaire.X
        xf_New_Luminaire.Y = xf_Luminaire.Y
        xf_New_Luminaire.Z = xf_Luminaire.Z

        If xf_New_Luminaire.Y <> 0 Then
            xf_HAngle = Math.Atan(xf_New_Luminaire.X / xf_New_Luminaire.Y) / CSng(Math.PI / 180)
            ' Example: X = Y = 1 gives 315; X = -1, Y = 1 gives 45; X = 1, Y = -1 gives 225.
            If xf_New_Luminaire.Y > 0 Then
                If xf_New_Luminaire.X > 0 Then
                    xf_HAngle = 360 - xf_HAngle
                ElseIf xf_New_Luminaire.X < 0 Then
                    xf_HAngle = -xf_HAngle
                End If
            Else
                If xf_New_Luminaire.X = 0 Then
                    xf_HAngle = 180
                Else
                    xf_HAngle = 180 - xf_HAngle
                End If
            End If
        Else
            If xf_New_Luminaire.X > 0 Then
                xf_HAngle = 270
            ElseIf xf_New_Luminaire.X < 0 Then
                xf_HAngle = 90
            Else
                xf_HAngle = 0
            End If
        End If

        If xf_New_Luminaire.Z > 0 Then
            xf_VAngle = Math.Atan(Math.Pow((Math.Pow(xf_New_Luminaire.X, 2) + Math.Pow((xf_New_Luminaire.Y), 2)), 0.5) / xf_New_Luminaire.Z) / CSng(Math.PI / 180)
        ElseIf xf_New_Luminaire.Z = 0 Then
            xf_VAngle = 90
        Else
            xf_VAngle = 180 + Math.Atan(Math.Pow((Math.Pow(xf_New_Luminaire.X, 2) + Math.Pow((xf_New_Luminaire.Y), 2)), 0.5) / xf_New_Luminaire.Z) / CSng(Math.PI / 180)
        End If
    End Function
#End Region

End Class
