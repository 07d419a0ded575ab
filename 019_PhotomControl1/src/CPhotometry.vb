''' <summary>
''' Stores a type C candela grid indexed (vertical, horizontal) and derives photometric summaries
''' from it. These are the peak candela and where it lies, lumens in 10° and 5° vertical zones with
''' the up/down split, percentages against the lamp lumens held in the shared DataClass, average
''' luminance with a rating string, and a horizontally averaged intensity per vertical angle.
''' CalculatePhotometricWeb is the main path: it loads DC.C's angles and candelas from DC's raw
''' arrays, or hands type B data to WebConversions, then finds the peak and quadrants, classifies
''' the horizontal layout, runs CalculateLumenZones and builds DC.OutDoor. Both of those methods
''' write into DC.C rather than Me, so their results land on this object only when it is DC.C.
''' Average luminance is computed on the first read of RP1String or AveLumValues and cached until a
''' new web or zone calculation clears m_IsAveLumCalced. Rotate and GetCAFromC resample the grid by
''' interpolating between the nearest stored angles.
''' </summary>
Public Class CPhotometry : Inherits BasePhotometry

    ''' <summary>
    ''' Stays ASYM_360 until CalculatePhotometricWeb classifies the grid from its last horizontal
    ''' angle; a last angle outside 0, 90, 180, 270 and 360 on a multi-plane grid leaves the current
    ''' value unchanged.
    ''' </summary>
    Public HorizontalType As Enums.HorTypes = Enums.HorTypes.ASYM_360 'Matching Enum

    ''' <summary>
    ''' DEPRECATED- DO NOT USE (used to hold Horizontal enum type as string) FOR Horizontals- Does Not Work, Use HorizontalCount
    ''' </summary>
    ''' <remarks></remarks>
    Public HorizontaltypeString As String

    ''' <summary>
    ''' Indexes into Horizontals and Verticals for the peak, set by CalculatePhotometricWeb; the
    ''' strict comparison there keeps the first occurrence of a tied peak.
    ''' </summary>
    Public MaxCdHorIndex As Short
    Public MaxCdVertIndex As Short
    Public MaxCdValue As Single
    ''' <summary>
    ''' One flag per 90° quadrant, set from each horizontal angle: above 270 sets 3, above 180 sets
    ''' 2, above 90 sets 1, below 90 sets 0, so an angle of exactly 90 sets none. The shown code
    ''' only ever sets flags to True and never clears them.
    ''' </summary>
    Public Quadrants(3) As Boolean

    ''' <summary>
    ''' Ten-degree vertical bands: index n covers n*10 to n*10+10 degrees, so 0 to 8 lie below the
    ''' horizon and 9 to 18 above it, with 18 holding only light at 180° or beyond.
    ''' </summary>
    Public LumenZones() As Single = New Single(18) {}
    ''' <summary>
    ''' Five-degree bands on the same pattern, index n covering n*5 to n*5+5 degrees.
    ''' </summary>
    Public LumenZones_5Deg() As Single = New Single(36) {}
    Public LumenZoneTotal As Single
    Public LumensDown As Single
    Public LumensUp As Single

    ''' <summary>
    ''' Cache flag for CalculateAveLuminance; cleared whenever the web or the lumen zones are
    ''' recomputed.
    ''' </summary>
    Protected m_IsAveLumCalced As Boolean = False
    Protected m_RP1String As String = ""
    ''' <summary>
    ''' Indexed (vertical, horizontal); a value of -1 marks a cell whose luminance was not computed.
    ''' </summary>
    Public m_AveLumValues(,) As Single = New Single(0, 0) {}
    ''' <summary>
    ''' One average candela per vertical angle, filled by CalcAverageIntensity.
    ''' </summary>
    Public md_AverageIntensity As Single()
    Protected DC As DataClass
    Sub New(myDataClass As DataClass)
        DC = myDataClass
        m_IsAveLumCalced = False
    End Sub

    Public Overridable Function Clone() As Object
        ' MemberwiseClone is shallow, so the clone shares the candela, angle and zone arrays and
        ' DC with the original; changing an array element through one shows through the other.
        Return Me.MemberwiseClone()
    End Function

    Public ReadOnly Property IsAvailable() As Boolean
        Get
            ' Length of a two-dimensional array is its total element count, so a grid holding a
            ' single value counts as unavailable.
            Return Candelas.Length > 1
        End Get
    End Property

    ''' <summary>
    ''' True if lumens down percent or watt is greater than 1
    ''' </summary>
    Public ReadOnly Property HasDownlight As Boolean
        Get
            ' Fraction of zone lumens going down, e.g. 500 down of 10000 total gives 0.05 and
            ' True. With a zero total, Single division yields NaN (False) or infinity (True)
            ' instead of an exception.
            Dim downWattPercent As Single = LumensDown / LumenZoneTotal
            Return downWattPercent > 0.01
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Beam() As Single
        Get
            ' Beam threshold is half the peak and the field threshold a tenth: a 70000 cd peak
            ' gives 35000 cd and 7000 cd.
            CandelaValue_Beam = CSng(MaxCdValue * 0.5)
        End Get
    End Property
    Public ReadOnly Property CandelaValue_Field() As Single
        Get
            CandelaValue_Field = CSng(MaxCdValue * 0.1)
        End Get
    End Property
    ''' <summary>
    ''' Re-sums all 19 ten-degree zones on every read, unlike LumenZoneTotal, which is summed once
    ''' by CalculateLumenZones.
    ''' </summary>
    Public ReadOnly Property TotalZonalLumens() As Single
        Get
            Dim I As Integer
            Dim total As Single

            For I = 0 To LumenZones.Length - 1
                total = total + LumenZones(I)
            Next
            TotalZonalLumens = total
        End Get
    End Property
    Public ReadOnly Property LumensDownPercent() As Single
        Get
            ' IIf evaluates both arguments, so GetPercent runs even when LampLUTotal is not
            ' positive; only the choice of result is guarded.
            LumensDownPercent = CSng(IIf(DC.LampLUTotal > 0, GetPercent(LumensDown, DC.LampLUTotal), 0))
        End Get
    End Property
    Public ReadOnly Property LumensUpPercent() As Single
        Get
            LumensUpPercent = CSng(IIf(DC.LampLUTotal > 0, GetPercent(LumensUp, DC.LampLUTotal), 0))
        End Get
    End Property
    Public ReadOnly Property EfficiencyTotal() As Single
        Get
            EfficiencyTotal = ToPrettyNumber(LumensDownPercent + LumensUpPercent, 2)
        End Get
    End Property
    Public ReadOnly Property Efficacy() As Single
        Get
            ' Zone lumens per input watt, e.g. 8000 lm at 100 W gives 80.
            Efficacy = LumenZoneTotal / DC.InputWattage
        End Get
    End Property
    Public ReadOnly Property MaxCdString() As String
        Get
            ' Uses the indexes set by CalculatePhotometricWeb, so the angles are only meaningful
            ' after that call has run.
            MaxCdString = ToPrettyNumber(MaxCdValue, 1) & " at Horizontal: " & Horizontals(MaxCdHorIndex) & "°, Vertical: " & Verticals(MaxCdVertIndex) & "°"
        End Get
    End Property
    Public ReadOnly Property MaxCdShortString() As String
        Get
            ' CInt rounds to the nearest whole candela with banker's rounding, e.g. a peak of
            ' 1234.6 at H 0, V 45 gives "1235Cd at H: 0°, V: 45°".
            MaxCdShortString = CInt(MaxCdValue) & "Cd at H: " & Horizontals(MaxCdHorIndex) & "°, V: " & Verticals(MaxCdVertIndex) & "°"
        End Get
    End Property
    Public ReadOnly Property MaxCdHorizontalAngle() As Single
        Get
            MaxCdHorizontalAngle = Horizontals(MaxCdHorIndex)
        End Get
    End Property
    Public ReadOnly Property MaxCdVerticalAngle() As Single
        Get
            MaxCdVerticalAngle = Verticals(MaxCdVertIndex)
        End Get
    End Property

    Protected didCalcHemispheres As Boolean = False
    Protected m_HasUpperHemisphereTested As Boolean

    Public ReadOnly Property HasUpperHemisphereTested() As Boolean
        Get
            If didCalcHemispheres = True Then
                Return m_HasUpperHemisphereTested
            Else
                ' A grid ending exactly at 90° counts as True only when every candela in that last
                ' row is zero or less; any positive value there gives False. A grid ending above
                ' 90 gives True, and one ending below 90 returns the stored value, which defaults
                ' to False.
                If Verticals(VerticalCount - 1) = 90 Then
                    Dim i As Integer
                    For i = 0 To HorizontalCount - 1
                        If Candelas(VerticalCount - 1, i) > 0 Then
                            m_HasUpperHemisphereTested = False
                            Return False
                        End If
                    Next
                    m_HasUpperHemisphereTested = True
                ElseIf Verticals(VerticalCount - 1) > 90 Then
                    m_HasUpperHemisphereTested = True
                End If

                Return m_HasUpperHemisphereTested
            End If
        End Get

    End Property

    Public ReadOnly Property RP1String() As String
        Get
            ' CalculateAveLuminance sets the cache flag before it reads this property, so the
            ' getter does not call back into it.
            If m_IsAveLumCalced = False Then Call CalculateAveLuminance()
            RP1String = m_RP1String
        End Get
    End Property
    Public ReadOnly Property AveLumValues() As Single(,)
        Get
            If m_IsAveLumCalced = False Then Call CalculateAveLuminance()
            AveLumValues = m_AveLumValues
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the grid by sampling the current grid at each stored horizontal shifted by Angle.
    ''' Every sample is taken before any value is written back, so later samples never read already
    ''' rotated data. newC is one larger than needed in each dimension; only indexes below the
    ''' counts are used.
    ''' </summary>
    Public Sub Rotate(ByVal Angle As Single)
        Dim newC(VerticalCount, HorizontalCount) As Single
        Dim i As Integer
        Dim j As Integer
        Dim h As Single

        For i = 0 To HorizontalCount - 1
            h = Horizontals(i)
            h = Horizontals(i) + Angle
            ' Wraps once past 360, e.g. Angle 45 on 337.5 gives 22.5; a result of exactly 360 and
            ' negative results are kept as they are.
            If h > 360 Then
                h = Horizontals(i) + Angle - 360
                Debug.WriteLine("Hor: " & Horizontals(i) & ",--- NewHor: " & h)
            Else
                Debug.WriteLine("Hor: " & Horizontals(i) & ", NewHor: " & h)
            End If
            For j = 0 To VerticalCount - 1
                ' h is passed ByRef; for a single-plane grid GetCAFromC overwrites it with
                ' Horizontals(0).
                newC(j, i) = GetCAFromC(Verticals(j), h)
            Next
        Next
        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                Candelas(j, i) = newC(j, i)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Exact Single equality, so an angle must match a stored value bit for bit; the first match
    ''' wins and -1 means not found.
    ''' </summary>
    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer

        Dim i As Integer
        Dim index As Integer = -1
        For i = 0 To HorizontalCount - 1
            If Horizontals(i) = Angle Then
                GetHorizontalIndex = i
                Exit Function
            End If
        Next
        GetHorizontalIndex = -1

    End Function
    ''' <summary>
    ''' Same exact-match search over the vertical angles, returning -1 when no stored angle equals
    ''' Angle.
    ''' </summary>
    Public Function GetVerticalIndex(ByVal Angle As Single) As Integer
        Dim i As Integer
        Dim index As Integer = -1
        For i = 0 To VerticalCount - 1
            If Verticals(i) = Angle Then
                GetVerticalIndex = i
                Exit Function
            End If
        Next
        GetVerticalIndex = -1
    End Function

    ''' <summary>
    ''' Estimates the candela at (v, h) from the grid. It finds the bracketing pair of stored angles
    ''' in each direction and records the fraction of the way between them. Both parameters are
    ''' ByRef, so resetting h for a single-plane grid also changes the caller's variable.
    ''' </summary>
    Public Function GetCAFromC(ByRef v As Single, ByRef h As Single) As Single
        Dim i As Short
        Dim candelaFirst As Single
        Dim candelaSecond As Single
        Dim candelaSecondHor As Single
        Dim newCandela As Single
        Dim vIndexFirst As Short
        Dim hIndexFirst As Short
        Dim vIndexSecond As Short
        Dim hIndexSecond As Short
        Dim vIndexPercent As Single
        Dim hIndexPercent As Single

        ' Directions past the last measured vertical angle return zero candela.
        If v > Verticals(VerticalCount - 1) Then
            GetCAFromC = 0
            Exit Function
        End If

        ' A fraction of 1 marks an exact match, with vIndexFirst pointing at the matching angle.
        ' Otherwise it is the position between the pair, e.g. v 7.5 between 5 and 15 gives 0.25.
        ' The strict comparisons keep an interpolated fraction below 1, so the two cases stay
        ' apart.
        For i = 1 To VerticalCount - 1
            vIndexFirst = i - 1
            vIndexSecond = i
            If Verticals(vIndexFirst) = v Then
                vIndexPercent = 1
                Exit For
            End If
            If Verticals(vIndexSecond) = v Then
                vIndexFirst = vIndexSecond
                vIndexPercent = 1
                Exit For
            End If
            If Verticals(vIndexFirst) < v And Verticals(vIndexSecond) > v Then              '(6 <= 9.4 And 27.5 > 9.4) 
                vIndexPercent = (v - Verticals(vIndexFirst)) / (Verticals(vIndexSecond) - Verticals(vIndexFirst)) '.06
                Exit For
            End If
        Next
        ' Starts at -1 so a horizontal that no pair brackets is not taken as an exact match; in
        ' that case the indexes are left at the last pair.
        hIndexPercent = -1
        If HorizontalCount = 1 Then
            h = Horizontals(0)
            hIndexPercent = 1
        Else

            For i = 1 To HorizontalCount - 1
                hIndexFirst = i - 1
                hIndexSecond = i
                If Horizontals(hIndexFirst) = h Then
                    hIndexPercent = 1
                    Exit For
                End If
                If Horizontals(hIndexSecond) = h Then
                    hIndexFirst = hIndexSecond
                    hIndexPercent = 1
                    Exit For
                End If
                If Horizontals(hIndexFirst) < h And Horizontals(hIndexSecond) > h Then
                    hIndexPercent = (h - Horizontals(hIndexFirst)) / (Horizontals(hIndexSecond) - Horizontals(hIndexFirst))
                    Exit For
                End If
                ' Wraps across 360 when the data run past 270 without reaching 360. For example,
                ' with a last angle of 337.5 and h 350, the fraction is 12.5/22.5 ≈ 0.56, taken
                ' between the last plane and plane 0.
                If i = HorizontalCount - 1 And Horizontals(i) > 270 Then
                    hIndexPercent = (h - Horizontals(i)) / (360 - Horizontals(i))
                    hIndexFirst = i
                    hIndexSecond = 0
                    Exit For
                End If
            Next
        End If

        ' Chooses by which directions matched exactly. Two exact matches read the grid directly,
        ' and one exact match interpolates along the other direction only. Otherwise it
        ' interpolates along the vertical on both horizontal planes, then between those two
        ' results by the horizontal fraction.
        If vIndexPercent = 1 And hIndexPercent = 1 Then
            GetCAFromC = Candelas(vIndexFirst, hIndexFirst)
        ElseIf vIndexPercent <> 1 And hIndexPercent = 1 Then
            candelaFirst = Candelas(vIndexFirst, hIndexFirst)
            candelaSecond = Candelas(vIndexSecond, hIndexFirst)
            GetCAFromC = GetRatio_03(candelaFirst, candelaSecond, vIndexPercent)
        ElseIf vIndexPercent = 1 And hIndexPercent <> 1 Then
            candelaFirst = Candelas(vIndexFirst, hIndexFirst)
            candelaSecond = Candelas(vIndexFirst, hIndexSecond)
            GetCAFromC = GetRatio_03(candelaFirst, candelaSecond, hIndexPercent)
        Else
            candelaFirst = Candelas(vIndexFirst, hIndexFirst)
            candelaSecond = Candelas(vIndexSecond, hIndexFirst)
            candelaSecondHor = GetRatio_03(candelaFirst, candelaSecond, vIndexPercent)

            candelaFirst = Candelas(vIndexFirst, hIndexSecond)
            candelaSecond = Candelas(vIndexSecond, hIndexSecond)
            newCandela = GetRatio_03(candelaFirst, candelaSecond, vIndexPercent)
            GetCAFromC = GetRatio_03(candelaSecondHor, newCandela, hIndexPercent)
            Exit Function
        End If

    End Function
    Public Function CalculatePhotometricWeb() As Boolean

        Dim i As Short
        Dim j As Short
        Dim vert As Single
        ' Clears the luminance cache so the next read of RP1String or AveLumValues recomputes it
        ' from the new grid.
        m_IsAveLumCalced = False
        ' Both angle counts must be nonzero before anything is copied.
        If DC.lVertNum = 0 Or DC.lHorNum = 0 Then
            Throw New Exception("Cannot calculate, no angles defined.")
        End If

        ' Type C data are copied straight from DC's raw angle lists and candela table, with the
        ' table indexed (vertical, horizontal) to match Candelas.
        If DC.PhotometryType = Enums.FormatTypes.TypeC Then 'C Type
            DC.C.HorizontalCount = CShort(DC.lHorNum)
            DC.C.VerticalCount = CShort(DC.lVertNum)

            ReDim DC.C.Horizontals(DC.C.HorizontalCount - 1)
            For j = 0 To DC.lHorNum - 1
                DC.C.Horizontals(j) = DC.lhorA(j)
            Next

            vert = 0
            ReDim DC.C.Verticals(DC.C.VerticalCount - 1)
            For i = 0 To DC.lVertNum - 1
                DC.C.Verticals(i) = DC.lVertA(i)
                If vert > DC.C.Verticals(i) Then
                End If
                vert = DC.C.Verticals(i)
            Next

            ReDim DC.C.Candelas(DC.C.VerticalCount - 1, DC.C.HorizontalCount - 1)
            For j = 0 To DC.C.HorizontalCount - 1
                For i = 0 To DC.C.VerticalCount - 1
                    DC.C.Candelas(i, j) = CSng(DC.lData(i, j))
                Next
            Next
            ' The symmetry follows the last horizontal angle: 90, or a single plane, gives
            ' quadrilateral symmetry, 180 gives symmetrical, and anything else, including 270 and
            ' 360, gives unsymmetrical.
            If DC.C.Horizontals(DC.C.HorizontalCount - 1) = 90 Or DC.C.HorizontalCount = 1 Then
                DC.Symmetry = Enums.Symmetry.QuadSymmetrical
            ElseIf DC.C.Horizontals(DC.C.HorizontalCount - 1) = 180 Then
                DC.Symmetry = Enums.Symmetry.Symmetrical
            Else
                DC.Symmetry = Enums.Symmetry.UnSymmetrical
            End If
        Else 'B Type
            ' Other photometry types go through WebConversions.CovertBtoC, and the steps below
            ' read DC.C afterwards.
            Dim oCony As New WebConversions(DC)
            oCony.CovertBtoC()
            oCony = Nothing

        End If

        ' A grid with at most one value skips the peak search, zones, lamp lumen update and
        ' outdoor object entirely.
        If DC.C.IsAvailable = True Then
            DC.C.MaxCdValue = 0
            For j = 0 To DC.C.HorizontalCount - 1
                For i = 0 To DC.C.VerticalCount - 1
                    If DC.C.Candelas(i, j) > DC.C.MaxCdValue Then
                        DC.C.MaxCdValue = DC.C.Candelas(i, j)
                        DC.C.MaxCdHorIndex = j
                        DC.C.MaxCdVertIndex = i
                    End If
                Next
                If DC.C.Horizontals(j) > 270 Then
                    DC.C.Quadrants(3) = True
                ElseIf DC.C.Horizontals(j) > 180 Then
                    DC.C.Quadrants(2) = True
                ElseIf DC.C.Horizontals(j) > 90 Then
                    DC.C.Quadrants(1) = True
                ElseIf DC.C.Horizontals(j) < 90 Then
                    DC.C.Quadrants(0) = True
                End If
            Next
            ' The Single is converted to a String, and Select Case then compares it numerically
            ' against the integer cases, so "90" matches 90 while "22.5" falls to Case Else.
            Dim HorizontalString As String = DC.C.Horizontals(DC.C.HorizontalCount - 1)
            Select Case HorizontalString
                Case 0
                    DC.C.HorizontalType = Enums.HorTypes.SinglePlane
                    DC.C.HorizontaltypeString = "Single Plane Ellipse"
                Case 90
                    DC.C.HorizontalType = Enums.HorTypes.QUAD_90
                    DC.C.HorizontaltypeString = "Quadralaterally Symmetric (0-90)"
                Case 180
                    DC.C.HorizontalType = Enums.HorTypes.BI_180
                    DC.C.HorizontaltypeString = "Bilaterally Symmetric (0-180)"
                Case 270
                    DC.C.HorizontalType = Enums.HorTypes.BI_270
                    DC.C.HorizontaltypeString = "Bilaterally Symmetric (90-270)"
                Case 360
                    DC.C.HorizontalType = Enums.HorTypes.ASYM_360
                    DC.C.HorizontaltypeString = "Asymmetric (0-360)"
                Case Else
                    If DC.C.HorizontalCount = 1 Then
                        DC.C.HorizontalType = Enums.HorTypes.SinglePlane
                        DC.C.HorizontaltypeString = "Single Plane Ellipse"
                    End If
            End Select
            ' Runs before the absolute photometry step because that step copies LumenZoneTotal,
            ' which this call fills.
            CalculateLumenZones()
            If DC.IsAbsolutePhotometry = True Then
                ' For absolute photometry the measured zone total becomes the rated and total lamp
                ' lumens, so the up and down percentages are taken against the luminaire's own
                ' output.
                DC.LampRatedLU = DC.C.LumenZoneTotal
                DC.LampLUTotal = DC.LampRatedLU
            End If
            DC.OutDoor = New Outdoor(DC)
        End If
    End Function
    ''' <summary>
    ''' Converts the grid to zonal lumens in two passes. The first averages candela across
    ''' horizontal planes for each vertical angle. The second multiplies each vertical band's solid
    ''' angle by that average and spreads the result over the 10° and 5° zones. The zone arrays are
    ''' cleared by the ReDim calls, and at least two vertical angles are needed because Verticals(1)
    ''' is read.
    ''' </summary>
    Private Sub CalculateLumenZones()
        m_IsAveLumCalced = False
        ReDim LumenZones(18)
        ReDim LumenZones_5Deg(36)
        Dim total As Single = 0
        Dim up As Single = 0
        Dim down As Single = 0
        Dim vertLow As Single, vertHigh As Single, verthalf As Single, zone As Single, segment As Single, segmentHalf As Single, segLumens As Single, zoneHigh As Single
        Dim subVertLow As Single
        Dim subVertHigh As Single

        Dim vertInterval As Single
        Dim CA3 As Single

        Dim vertLowIndex As Integer
        Dim i As Integer
        Dim HorLow As Single
        Dim HorHigh As Single
        Dim intervalSum As Single
        Dim newInterval As Single

        ' Horizontally weighted average candela per vertical index; sized one above VerticalCount,
        ' and the spare slot stays 0.
        Dim Katz_C_HALF() As Single = New Single(VerticalCount) {}
        Dim x As Integer
        For vertLowIndex = 0 To VerticalCount - 1
            intervalSum = 0
            Katz_C_HALF(vertLowIndex) = 0

            If HorizontalCount > 1 Then
                ' Each plane is weighted by the span from the midpoints with its neighbours, the
                ' end planes taking only their inner half. For example, planes 0, 45 and 90 get
                ' weights 22.5, 45 and 22.5, and candelas 100, 200 and 300 average to 18000/90 =
                ' 200.
                For i = 0 To HorizontalCount - 1
                    If i = 0 Then
                        HorLow = Horizontals(0)
                        HorHigh = (Horizontals(0) + Horizontals(1)) / 2
                    Else
                        If i = HorizontalCount - 1 Then
                            HorLow = (Horizontals(HorizontalCount - 2) + Horizontals(HorizontalCount - 1)) / 2
                            HorHigh = Horizontals(HorizontalCount - 1)
                        Else
                            HorLow = (Horizontals(i - 1) + Horizontals(i)) / 2
                            HorHigh = (Horizontals(i) + Horizontals(i + 1)) / 2
                        End If
                    End If
                    newInterval = HorHigh - HorLow
                    intervalSum = intervalSum + newInterval
                    CA3 = Candelas(vertLowIndex, i)
                    ' Non-positive candelas add nothing, but their span still counts in
                    ' intervalSum, which pulls the average down.
                    If CA3 > 0 Then
                        Katz_C_HALF(vertLowIndex) = Katz_C_HALF(vertLowIndex) + CA3 * newInterval
                    End If
                Next
                ' intervalSum equals the last horizontal minus the first, e.g. 360 for a full 0 to
                ' 360 grid.
                Katz_C_HALF(vertLowIndex) = Katz_C_HALF(vertLowIndex) / intervalSum
            Else
                ' A single plane is taken as the average directly.
                Katz_C_HALF(vertLowIndex) = Candelas(vertLowIndex, 0)
            End If
        Next

        For vertLowIndex = 0 To VerticalCount - 1
            ' Each vertical owns the band between the midpoints with its neighbours; the first
            ' band starts at the first angle and the last band ends at the last angle.
            If vertLowIndex = 0 Then
                vertLow = Verticals(0)
                vertHigh = (Verticals(0) + Verticals(1)) / 2
            Else
                If vertLowIndex = VerticalCount - 1 Then
                    vertLow = (Verticals(VerticalCount - 2) + Verticals(VerticalCount - 1)) / 2
                    vertHigh = Verticals(VerticalCount - 1)
                Else
                    vertLow = (Verticals(vertLowIndex - 1) + Verticals(vertLowIndex)) / 2
                    vertHigh = (Verticals(vertLowIndex) + Verticals(vertLowIndex + 1)) / 2
                End If
            End If
            ' Solid angle of the band, 2π(cos low − cos high). For a band from 0 to 5° this is
            ' about 0.0239 sr, so an average of 1000 cd gives about 23.9 lm.
            segment = CSng((2 * Math.PI) * (Math.Cos(CDbl(vertLow * CSng(Math.PI / 180))) - Math.Cos(CDbl(vertHigh * CSng(Math.PI / 180)))))
            segLumens = segment * Katz_C_HALF(vertLowIndex)
            total = total + segLumens
            ' A band straddling 90° is split in proportion, e.g. a band from 87.5 to 92.5 gives
            ' segmentHalf 0.5. These local total, up and down sums are not written to any field;
            ' the fields come from the zone sums below.
            If vertHigh <= 90 Then
                down = down + segLumens
            Else
                If vertLow >= 90 Then
                    up = up + segLumens
                Else
                    segmentHalf = (90 - vertLow) / (vertHigh - vertLow)
                    down = down + segmentHalf * segLumens
                    up = up + (1 - segmentHalf) * segLumens
                End If
            End If
            ' Cuts the band into 100 slices and places each by its midpoint, so a band crossing a
            ' zone edge is shared between zones. For example, a band from 2.5 to 7.5 puts half its
            ' slices in 5° zone 0 and half in zone 1.
            vertInterval = (vertHigh - vertLow) / 100
            For i = 1 To 100
                subVertLow = vertLow + (i - 1) * vertInterval
                subVertHigh = subVertLow + vertInterval
                segment = CSng((2 * Math.PI) * (Math.Cos(CDbl(subVertLow * CSng(Math.PI / 180))) - Math.Cos(CDbl(subVertHigh * CSng(Math.PI / 180)))))
                segLumens = segment * Katz_C_HALF(vertLowIndex)
                verthalf = (subVertLow + subVertHigh) / 2
                ' Int floors, e.g. a midpoint of 47.3 goes to 10° zone 4 and 5° zone 9.
                zone = Int(verthalf / 10)
                Try
                    LumenZones(zone) = LumenZones(zone) + segLumens
                Catch ex As Exception
                    Throw New Exception("Index out of bounds. Cd array passed 180 deg.")
                End Try
                zoneHigh = Int(verthalf / 5)
                Try
                    LumenZones_5Deg(zoneHigh) = LumenZones_5Deg(zoneHigh) + segLumens
                Catch ex As Exception
                    Dim str As String = ""
                End Try
            Next
        Next
        ' The fields on Me are zeroed, while the sums below accumulate on DC.C: zones 0 to 8 (0 to
        ' 90°) as down and 9 to 18 as up.
        LumenZoneTotal = 0
        LumensDown = 0
        LumensUp = 0
        For x = 0 To 18
            DC.C.LumenZoneTotal += DC.C.LumenZones(x)
        Next x

        For x = 0 To 8
            DC.C.LumensDown += DC.C.LumenZones(x)
        Next x

        For x = 9 To 18
            DC.C.LumensUp += DC.C.LumenZones(x)
        Next x

    End Sub
    ''' <summary>
    ''' Adds whole 10° zones whose start is below HighestAngle, without splitting any zone;
    ''' HighestAngle 35 adds zones 0 to 3, covering 0 to 40°.
    ''' </summary>
    Public Function GetLumenSumFrom0To(ByVal HighestAngle As Single) As Single
        Dim total As Single = 0
        For i As Integer = 0 To LumenZones.Length - 1
            Dim minAngle As Single = i * 10
            If minAngle >= HighestAngle Then Exit For

            total += LumenZones(i)
        Next
        Return total
    End Function

    Public Function GetLumenSumFromTo(ByVal LowestAngle As Single, ByVal HighestAngle As Single) As Single
        Dim total As Single = 0
        For i As Integer = 0 To LumenZones.Length - 1
            Dim minAngle As Single = i * 10

            ' A zone counts when its starting angle lies in [LowestAngle, HighestAngle). So 60 to
            ' 80 adds the zones starting at 60 and 70, while a LowestAngle of 65 keeps only the
            ' zone starting at 70.
            If minAngle >= LowestAngle AndAlso minAngle < HighestAngle Then
                total += LumenZones(i)
            End If
        Next
        Return total
    End Function

    Public Function GetLumenPercentSumFromTo(ByVal LowestAngle As Single, ByVal HighestAngle As Single) As Single
        Dim sumTotal As Single = GetLumenSumFromTo(LowestAngle, HighestAngle)

        ' The percentage is taken against DC.LampLUTotal, not against the zone total.
        Return GetPercent(sumTotal, DC.LampLUTotal)
    End Function
    ' The average angular height of the solid.  Computed using the equation (2 * PI) * (Cos(smaller vertical angle
    ' * (PI / 180)) - Cos(greater vertical angle * (PI / 180))).
    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single
        Dim K As Single


        ' Dividing by 180/π converts degrees to radians; VertSmall 0 and VertLarge 90 give 2π ≈
        ' 6.283 sr, a full hemisphere.
        K = CSng((2 * Math.PI) * (Math.Cos(CDbl(VertSmall / CSng(180 / Math.PI))) - Math.Cos(CDbl(VertLarge / CSng(180 / Math.PI)))))

        Return K

    End Function

    ''' <summary>
    ''' Projected area of the luminous opening seen from (HAngle, VAngle), in the luminous
    ''' dimensions' own units because UnitConv is 1. It is the top area times cos V plus a side area
    ''' times sin V. Point sources and unknown types return 0.
    ''' </summary>
    Public Function GetLuminousArea(ByVal HAngle As Single, ByVal VAngle As Single) As Single 'Area at angle. Used for LAPS  Ave Cd formula. meters
        Dim Width As Single
        Dim Length As Single
        Dim Height As Single
        Dim tempLength As Single
        Dim UnitConv As Single = 1
        Dim LuminousArea As Single
        Dim area As Single


        Width = DC.LuminousWidth * UnitConv
        Length = DC.LuminousLength * UnitConv
        Height = DC.LuminousHeight * UnitConv

        Select Case DC.LuminousOpeningType
            Case Enums.LuminousOpeningTypes.PointSource
                Return LuminousArea

            Case Enums.LuminousOpeningTypes.Rectangular
                ' The side width seen from HAngle blends width and length, e.g. 0.6 by 1.2 with
                ' height 0.1 at H 0 and V 60 gives 0.72·0.5 + 0.1·0.6·0.866 ≈ 0.412.
                tempLength = CSng(Width * Math.Abs(Math.Cos(HAngle * CSng(Math.PI / 180))) + Length * Math.Abs(Math.Sin(HAngle * CSng(Math.PI / 180))))
                area = Width * Length
                LuminousArea = CSng(area * Math.Cos(VAngle * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(VAngle * CSng(Math.PI / 180)))

            Case Enums.LuminousOpeningTypes.Circular
                area = CSng(Math.PI * (Width / 2) ^ 2)
                LuminousArea = CSng(area * Math.Cos(VAngle * CSng(Math.PI / 180)) + Math.Abs(Height * Width * Math.Sin(VAngle * CSng(Math.PI / 180))))

            Case Enums.LuminousOpeningTypes.Ellipse, Enums.LuminousOpeningTypes.Ellipse0_180
                tempLength = CSng(Width + (Length - Width) * Math.Abs(Math.Sin(HAngle * CSng(Math.PI / 180))))
                area = CSng(Math.PI * Width * Length / 4)
                LuminousArea = CSng(area * Math.Cos(VAngle * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(VAngle * CSng(Math.PI / 180)))

            Case Enums.LuminousOpeningTypes.Ellipse90_270
                tempLength = CSng(Length + (Width - Length) * Math.Abs(Math.Cos(HAngle * CSng(Math.PI / 180))))
                area = CSng(Math.PI * Width * Length / 4)
                LuminousArea = CSng(area * Math.Cos(VAngle * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(VAngle * CSng(Math.PI / 180)))

            Case Enums.LuminousOpeningTypes.Sphere
                ' A sphere presents the same disc area from every direction.
                LuminousArea = CSng(Math.PI * (Width / 2) ^ 2)

            Case Enums.LuminousOpeningTypes.VerticalCylinder '3 angles
                area = CSng(Math.PI * (Width / 2) ^ 2)
                LuminousArea = CSng(area * Math.Cos(VAngle * CSng(Math.PI / 180)) + Math.Abs(Height * Width * Math.Sin(VAngle * CSng(Math.PI / 180))))

            Case Else
                Exit Function
        End Select

        Return LuminousArea
    End Function

    ''' <summary>
    ''' Fills m_AveLumValues with candela divided by projected area and grades the result into
    ''' m_RP1String. Dimensions in feet are converted to meters first. The rating starts at
    ''' "YES-INTENSIVE USE" and is changed only by cells at exactly 55, 65 or 75°, or from 85 to
    ''' 90°.
    ''' </summary>
    Private Function CalculateAveLuminance() As Boolean
        Dim i As Int32
        Dim j As Int32
        Dim area As Single
        Dim tempLength As Single
        Dim Veil As Single
        Dim Length As Single
        Dim Width As Single
        Dim Height As Single
        Dim conv As Single = 1

        ' Set first because the rating checks below read RP1String and AveLumValues, whose getters
        ' would otherwise call this method again.
        m_IsAveLumCalced = True

        ' One larger than the grid in each dimension; the extra row and column stay 0 because the
        ' -1 fill stops at the counts.
        ReDim m_AveLumValues(VerticalCount, HorizontalCount)
        m_RP1String = "YES-INTENSIVE USE"

        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                m_AveLumValues(j, i) = -1
            Next
        Next
        If DC.UOM = Enums.DistanceTypes.Feet Then conv = 0.3048

        Width = DC.LuminousWidth * conv
        Length = DC.LuminousLength * conv
        Height = DC.LuminousHeight * conv

        ' Without downlight, or for point source and unknown opening types, the method exits with
        ' "N/A" and leaves every cell at -1.
        If Me.HasDownlight = False Then
            m_RP1String = "N/A"
            Exit Function
        End If

        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                Select Case DC.LuminousOpeningType
                    Case Enums.LuminousOpeningTypes.PointSource
                        m_RP1String = "N/A"
                        Exit Function

                    Case Enums.LuminousOpeningTypes.Rectangular
                        tempLength = CSng(Width * Math.Abs(Math.Cos(Horizontals(i) * CSng(Math.PI / 180))) + Length * Math.Abs(Math.Sin(Horizontals(i) * CSng(Math.PI / 180))))
                        area = Width * Length
                        Veil = CSng(area * Math.Cos(Verticals(j) * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(Verticals(j) * CSng(Math.PI / 180)))

                    Case Enums.LuminousOpeningTypes.Circular
                        area = CSng(Math.PI * (Width / 2) ^ 2)
                        Veil = CSng(area * Math.Cos(Verticals(j) * CSng(Math.PI / 180)) + Math.Abs(Height * Width * Math.Sin(Verticals(j) * CSng(Math.PI / 180))))

                    Case Enums.LuminousOpeningTypes.Ellipse, Enums.LuminousOpeningTypes.Ellipse0_180
                        tempLength = CSng(Width + (Length - Width) * Math.Abs(Math.Sin(Horizontals(i) * CSng(Math.PI / 180))))
                        area = CSng(Math.PI * Width * Length / 4)
                        Veil = CSng(area * Math.Cos(Verticals(j) * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(Verticals(j) * CSng(Math.PI / 180)))

                    Case Enums.LuminousOpeningTypes.Ellipse90_270
                        tempLength = CSng(Length + (Width - Length) * Math.Abs(Math.Cos(Horizontals(i) * CSng(Math.PI / 180))))
                        area = CSng(Math.PI * Width * Length / 4)
                        Veil = CSng(area * Math.Cos(Verticals(j) * CSng(Math.PI / 180)) + Height * tempLength * Math.Sin(Verticals(j) * CSng(Math.PI / 180)))

                    Case Enums.LuminousOpeningTypes.Sphere
                        Veil = CSng(Math.PI * (Width / 2) ^ 2)

                    Case Enums.LuminousOpeningTypes.VerticalCylinder '3 angles
                        area = CSng(Math.PI * (Width / 2) ^ 2)
                        Veil = CSng(area * Math.Cos(Verticals(j) * CSng(Math.PI / 180)) + Math.Abs(Height * Width * Math.Sin(Verticals(j) * CSng(Math.PI / 180))))

                    Case Else
                        m_RP1String = "N/A"
                        Exit Function

                End Select
                ' A zero or negative projected area stores a luminance of 0.
                If Veil > 0 Then
                    m_AveLumValues(j, i) = CSng(Candelas(j, i) / Veil)
                Else
                    m_AveLumValues(j, i) = 0
                End If

                ' Matching uses exact Single equality, so only a grid holding exactly 55, 65 or 75
                ' is graded at those angles.
                If Verticals(j) = 55 Then
                    If m_AveLumValues(j, i) > 850 And RP1String <> "NON-CONFORMING" Then
                        m_RP1String = "YES-NORMAL USE"
                    End If
                End If

                ' Once "NON-CONFORMING" is set it sticks: the "YES-NORMAL USE" branches are
                ' skipped when it is already present. For example, 500 at 65° gives normal use,
                ' while 900 at 65° gives non-conforming.
                If Verticals(j) = 65 Then    '65 only uses one index, 2 nd curve
                    If m_AveLumValues(j, i) > 350 And RP1String <> "NON-CONFORMING" Then
                        m_RP1String = "YES-NORMAL USE"
                    End If
                    If AveLumValues(j, i) > 850 Then
                        m_RP1String = "NON-CONFORMING"
                    End If
                End If

                If Verticals(j) = 75 Then
                    If m_AveLumValues(j, i) > 175 And RP1String <> "NON-CONFORMING" Then
                        m_RP1String = "YES-NORMAL USE"
                    End If
                    If AveLumValues(j, i) > 350 Then
                        m_RP1String = "NON-CONFORMING"
                    End If
                End If

                ' Any cell from 85 to 90° above 175 marks the luminaire non-conforming, whatever
                ' earlier cells found.
                If Verticals(j) >= 85 And Verticals(j) <= 90 Then
                    If m_AveLumValues(j, i) > 175 Then
                        m_RP1String = "NON-CONFORMING"
                    End If
                End If
            Next
        Next

        CalculateAveLuminance = True

    End Function
    ''' <summary>
    ''' Averages candela across horizontal planes for each vertical angle. Each plane is weighted by
    ''' half the span to its neighbours and the sum is divided by the covered range of 90, 180 or
    ''' 360 degrees. Only grids starting at 0 or 90 are accepted, and the multi-plane branch needs
    ''' at least two horizontals.
    ''' </summary>
    Public Sub CalcAverageIntensity()
        Dim i, j As Long
        Dim TotalInterval As Single
        Dim Interval As Single
        Dim SumVert As Double
        ReDim Me.md_AverageIntensity(Me.VerticalCount - 1)
        If Me.Horizontals(0) <> 0 And Me.Horizontals(0) <> 90 Then
            Throw New Exception("CalcAverageIntensity: assumes starting angle 0 or 90 deg.")
        End If

        If Me.HorizontalCount = 1 Then
            For j = 0 To Me.VerticalCount - 1
                Me.md_AverageIntensity(j) = Me.Candelas(j, 0)
            Next
        Else
            For j = 0 To Me.VerticalCount - 1
                'average through symmetry
                If Me.Horizontals(Me.HorizontalCount - 1) = 90 Then
                    ' For 0 to 90, planes 0, 45 and 90 with 100, 200 and 300 cd get weights 22.5,
                    ' 45 and 22.5, giving 18000/90 = 200.
                    Interval = (Me.Horizontals(1) - Me.Horizontals(0)) / 2
                    SumVert = Me.Candelas(j, 0) * Interval
                    Interval = (Me.Horizontals(Me.HorizontalCount - 1) - Me.Horizontals(Me.HorizontalCount - 2)) / 2
                    SumVert = SumVert + Me.Candelas(j, Me.HorizontalCount - 1) * Interval
                    TotalInterval = 90
                ElseIf Me.Horizontals(Me.HorizontalCount - 1) = 180 Then
                    Interval = (Me.Horizontals(1) - Me.Horizontals(0)) / 2
                    SumVert = Me.Candelas(j, 0) * Interval
                    Interval = (Me.Horizontals(Me.HorizontalCount - 1) - Me.Horizontals(Me.HorizontalCount - 2)) / 2
                    SumVert = SumVert + Me.Candelas(j, Me.HorizontalCount - 1) * Interval
                    TotalInterval = 180
                ElseIf Me.Horizontals(0) = 90 And Me.Horizontals(Me.HorizontalCount - 1) = 270 Then
                    Interval = (Me.Horizontals(1) - Me.Horizontals(0)) / 2
                    SumVert = Me.Candelas(j, 0) * Interval
                    Interval = (Me.Horizontals(Me.HorizontalCount - 1) - Me.Horizontals(Me.HorizontalCount - 2)) / 2
                    SumVert = SumVert + Me.Candelas(j, Me.HorizontalCount - 1) * Interval
                    TotalInterval = 180
                Else
                    ' For a full circle, each end weight takes half the gap across 360 back to the
                    ' first angle plus half its inner interval.
                    Interval = (360 - Me.Horizontals(Me.HorizontalCount - 1) + Me.Horizontals(1)) / 2
                    SumVert = Me.Candelas(j, 0) * Interval
                    Interval = (360 + Me.Horizontals(0) - Me.Horizontals(Me.HorizontalCount - 2)) / 2
                    SumVert = SumVert + Me.Candelas(j, Me.HorizontalCount - 1) * Interval
                    TotalInterval = 360
                End If

                For i = 1 To Me.HorizontalCount - 2
                    Interval = (Me.Horizontals(i + 1) - Me.Horizontals(i - 1)) / 2
                    SumVert = SumVert + Me.Candelas(j, i) * Interval
                Next i

                ' SumVert is a Double, while the stored array element is a Single.
                SumVert = SumVert / TotalInterval
                Me.md_AverageIntensity(j) = SumVert
            Next
        End If
    End Sub

End Class
