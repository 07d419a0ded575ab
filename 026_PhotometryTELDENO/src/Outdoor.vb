' Classifies outdoor luminaire photometry held by a DataClass into a cutoff class, a BUG rating, a
' roadway distribution type and zonal lumen totals, and renders an HTML roadway summary. LCS band
' lumens are integrated by CalculateLCSLumens on the first read of LCS and cached, and the BUG
' rating, the ABL check and the HTML table all read that cache. Roadway types come from
' CalculateRoadwayTypes, which the road-class getters start lazily while both road strings are
' empty; it calls IsQuadrilateralSymmetric, which in turn relies on GetLumenByZone. All angles,
' candela values, quadrant flags and the lamp-lumen base come from DC and DC.C, and the cached
' results are cleared nowhere but the constructor.
Imports System.Text
Imports System.Math

Public Class Outdoor

#Region "private Properties"

    ''' <summary>
    ''' Source of every photometric input: DC.C supplies the angle lists, candela grid, quadrant
    ''' flags and lumen zones, and DC.LampLUTotal is the lamp-lumen base for every percentage and
    ''' threshold in this class.
    ''' </summary>
    Protected DC As DataClass
    Protected mRoadAlong As String = ""    'determined by if and/or where the max lum is
    ''' <summary>
    ''' An empty string in both road fields means "not yet calculated" to the road-class getters;
    ''' CalculateRoadwayTypes always leaves mRoadAcross non-empty, so through those getters it runs
    ''' at most once.
    ''' </summary>
    Protected mRoadAcross As String = ""    'getter will call to calculate
    ''' <summary>
    ''' Set by CalculateLCSLumens before it fills mLumenCS; only the constructor sets it back to
    ''' False.
    ''' </summary>
    Protected mLCSCalced As Boolean = False
    ''' <summary>
    ''' Cached LCS band lumens and percentages, read through the LCS property so the integration has
    ''' run before first use.
    ''' </summary>
    Protected mLumenCS As Enums.LCSValues
    ''' <summary>
    ''' Filled by GetBUGRatingString; its U part holds "x" when the upper hemisphere was not tested.
    ''' </summary>
    Protected mBugRating As Enums.Bug
    ''' <summary>
    ''' Nothing in this class resets this flag, so BugRating keeps its first result unless
    ''' GetBUGRatingString is called again.
    ''' </summary>
    Protected mIsBugCalculated As Boolean = False
#End Region

#Region "IESNA Outdoor Ratings"
    ''Check to see if the ABL Nighttime Friendly criterion are met
    Public ReadOnly Property IsABLNighttimeFriendly As Boolean
        Get
            ' Requires upper-hemisphere data and a "Full Cutoff" result from the candela-based
            ' CutoffClassification, not from CutoffClassification2.
            If Me.DC.C.HasUpperHemisphereTested AndAlso Me.CutoffClassification = "Full Cutoff" Then
                ' Glare test: the back and front very-high bands together, as a percentage of lamp
                ' lumens, must be at most 10. Example: 10000 lamp lumens with BVH 300 and FVH 500
                ' gives 8, which passes.
                If modGlobal.GetPercent(Me.LCS.BVH + Me.LCS.FVH, Me.DC.LampLUTotal) <= 10 Then 'check to see if glare meets requirements
                    Return True
                End If
            End If
            Return False
        End Get
    End Property
    ''Get the Lumens found in each zone of the LCS Zonal lumen table of the loaded file
    Public ReadOnly Property LCS As Enums.LCSValues
        Get
            ' The first read runs CalculateLCSLumens, which sets mLCSCalced itself, so every later
            ' read returns the cached structure.
            If Not mLCSCalced Then CalculateLCSLumens()
            Return mLumenCS
        End Get
    End Property

    ''' <summary>
    ''' Candela-based cutoff class: finds the peak candela at and above the 90° vertical and between
    ''' 80° and 90°, then compares both with fractions of the lamp-lumen number. Gives "n/a" when no
    ''' vertical equals 90 exactly, or when 90 exists with no exact 80 but some vertical lies below
    ''' 80; gives "Noncutoff" when no vertical lies below 80.
    ''' </summary>
    Public ReadOnly Property CutoffClassification() As String
        Get
            Dim answer = "n/a" : Dim V90, Vunder180, HPoints As Integer
            Dim temp As Single = 0 'Used for full cutoff step
            Dim VLumens As Single
            Dim LumensAboveLumSource As Single 'Last Zone Value (in terms of lumens) at 80 Degrees
            ' The -90 and -80 starting values survive only while the matching vertical is missing;
            ' finding the angle resets its peak to 0, so a found peak is never negative.
            Dim LumensAboveLumSourceAt90 As Single = -90 'Last Zone Value at 90 degrees
            Dim Exists90Degrees As String = "NO"
            Dim Exists80Degrees As String
            ' Vert80Point receives the array index of the 90° vertical; the 80–90 search uses it
            ' as its exclusive upper bound.
            Dim Vert80Point, Vunder80 As Integer 'Vertical Array Number of the 90 and under 80 degree angles
            'Check for 90 degree vertical angle
            For V90 = 0 To DC.C.VerticalCount - 1
                ' Only the first vertical exactly equal to 90 is used, since the loop exits after
                ' it; angles such as 89.9 do not count.
                If DC.C.Verticals(V90) = 90 Then
                    Exists90Degrees = "YES"
                    LumensAboveLumSourceAt90 = 0
                    'Find the largest Candela between 90 deg vertical angle and the remaining horizontals
                    Vert80Point = V90 'Save the Vertical Point for comparison later along with the exists value
                    For HPoints = 0 To DC.C.HorizontalCount - 1
                        ' Scans every vertical from the 90° index to the last one, so
                        ' upper-hemisphere candela is included; the result is a candela peak
                        ' despite the variable's lumen name.
                        For Vunder180 = V90 To DC.C.VerticalCount - 1
                            If LumensAboveLumSourceAt90 < DC.C.Candelas(Vunder180, HPoints) Then LumensAboveLumSourceAt90 = DC.C.Candelas(Vunder180, HPoints)
                        Next
                    Next
                    Exit For
                End If
            Next
            If Exists90Degrees = "NO" Then ' No 90 degrees named, that means the highest Verticle Point is below 90 degrees
                Return answer 'And that means this cannot be a full cutoff fixture
            Else 'Find the largest Candela between 80 and 90 deg vertical angle and the remaining horizontals
                Exists80Degrees = "NO" 'Check if 80 Degree vertical angle exists in the data
                LumensAboveLumSource = -80 'set it to the most negitive value
                For V90 = 0 To DC.C.VerticalCount - 1 'Look for the 80 deg vertical angle
                    If DC.C.Verticals(V90) = 80 Then
                        Exists80Degrees = "YES"
                        LumensAboveLumSource = 0 'Set to min
                        'Find the largest Candela between 80 deg vertical angle and the 90 degree angle
                        For HPoints = 0 To DC.C.HorizontalCount - 1 'look for every horizontal field test
                            ' Covers indexes from the 80° entry up to but not including the 90°
                            ' entry, e.g. 80 and 85 when 90 follows; if the 80° entry lies at or
                            ' after the 90° one the range is empty and the peak stays 0.
                            For Vunder80 = V90 To Vert80Point - 1 'Look from 80 to 90
                                If LumensAboveLumSource < DC.C.Candelas(Vunder80, HPoints) Then LumensAboveLumSource = DC.C.Candelas(Vunder80, HPoints)
                            Next
                        Next
                    End If
                Next
            End If
            'See if a 80 degree vertical field exists
            If Exists80Degrees = "NO" Then 'Look for the max candela lower down in the vertical field
                ' No exact 80°: walk down from the highest vertical to the first angle below 80.
                ' When the loop runs out without exiting, VB leaves V90 at -1, which the next line
                ' reads as "every vertical is 80° or higher".
                For V90 = DC.C.VerticalCount - 1 To 0 Step -1
                    If DC.C.Verticals(V90) < 80 Then Exit For
                Next
                If V90 = -1 Then Return "Noncutoff" 'There are no other verticals below 80 degrees, so don't check it
                Dim candela As Single
                'Now look for the max lumens below the 80 degree angle
                For HPoints = 0 To DC.C.HorizontalCount - 1
                    candela = DC.C.Candelas(V90, HPoints)
                    If temp < candela Then
                        temp = candela
                        candela = DC.C.Candelas(V90 + 1, HPoints)
                    End If
                Next
                ' With a 90° vertical present but no exact 80° one, the class is not decided and
                ' "n/a" is returned.
                Return answer 'as "n/a"
            End If
            'Step 3
            VLumens = DC.LampLUTotal
            ' Thresholds compare candela peaks with fractions of the lamp-lumen number. Example
            ' with 10000 lamp lumens: 200 cd at or above 90° (limit 250) and 900 cd in 80–90°
            ' (limit 1000) give "Cutoff"; "Full Cutoff" also needs zero at or above 90° and
            ' LumensUpPercent at or below 0.
            If DC.C.LumensUpPercent <= 0 And LumensAboveLumSourceAt90 = 0 And LumensAboveLumSource <= 1 / 10 * VLumens Then
                answer = "Full Cutoff"
            ElseIf LumensAboveLumSourceAt90 <= 0.025 * VLumens And LumensAboveLumSource <= 1 / 10 * VLumens Then
                answer = "Cutoff"
            ElseIf LumensAboveLumSourceAt90 <= 0.05 * VLumens And LumensAboveLumSource <= 1 / 5 * VLumens Then
                answer = "Semicutoff"
            Else
                answer = "Noncutoff"
            End If

            Return answer

        End Get
    End Property

#Region "New Cutoff Classification Porperty"
    ''' <summary>
    ''' Lumen-based cutoff class from the zonal lumen table instead of candela peaks: R1 and R3
    ''' become fractions of lamp lumens, and full cutoff also needs no positive candela at any
    ''' vertical of 90° or more. Its labels "Semi-Cutoff" and "Non-Cutoff" are hyphenated unlike
    ''' CutoffClassification, so string comparisons must match the property used.
    ''' </summary>
    Public ReadOnly Property CutoffClassification2() As String
        Get
            Dim R1 As Single = 0
            Dim R3 As Single = 0
            Dim Answer As String = "n/a"

            'Total the Lumens of zones 10 to 19 as R1
            For a = 9 To 18
                ' LumenZones indexes 9 through 18 (ten entries) feed R1; the second loop also adds
                ' index 8, so R3 is at least R1 whenever the zones are non-negative.
                R1 += DC.C.LumenZones(a)
            Next
            'Total the Lumens of zones 9 to 19 as R3
            For a = 8 To 18
                R3 += DC.C.LumenZones(a)
            Next

            'Calculate the percentage
            R1 /= DC.LampLUTotal
            ' Example: 10000 lamp lumens with 200 lumens in indexes 9–18 and 600 in index 8 give
            ' R1 0.02 and R3 0.08.
            R3 /= DC.LampLUTotal

            ' Starts False; a positive candela at any vertical of 90° or more, in any horizontal
            ' plane, sets it and rules out full cutoff.
            Dim bHas90CandelaVert As Boolean
            For h As Integer = 0 To DC.C.HorizontalCount - 1
                For v As Integer = 0 To DC.C.VerticalCount - 1
                    If DC.C.Verticals(v) >= 90 Then
                        If DC.C.Candelas(v, h) > 0 Then bHas90CandelaVert = True
                    End If
                Next
            Next
            ' ToPrettyNumber is applied with 3 before the comparisons, so the limits below see its
            ' result, not the raw fraction.
            R1 = ToPrettyNumber(R1, 3)
            R3 = ToPrettyNumber(R3, 3)

            ' Continuing the example: R3 0.08 is within 0.1, so the class is "Full Cutoff" when
            ' nothing at 90° or above is lit; otherwise R1 0.02, within 0.025, makes it "Cutoff".
            If bHas90CandelaVert = False And R3 <= 0.1 Then
                Answer = "Full Cutoff"
            ElseIf R1 <= 0.025 And R3 <= 0.1 Then
                Answer = "Cutoff"
            ElseIf R1 <= 0.05 And R3 <= 0.2 Then
                Answer = "Semi-Cutoff"
            Else
                Answer = "Non-Cutoff"
            End If

            Return Answer
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Peak candela across all horizontal planes at the first vertical equal to VertAngle. With no
    ''' match the index stays 0 and the first vertical row is scanned; the result is never below 0
    ''' because MaxCandela starts at 0.
    ''' </summary>
    Private Function FindCD_MaxAtVert(VertAngle As Single) As Single
        Dim MaxCandela As Single
        Dim v As Integer, VAnglePosMax As Integer
        For v = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(v) = VertAngle Then
                VAnglePosMax = v
                Exit For
            End If
        Next
        For v = 0 To DC.C.HorizontalCount - 1
            If DC.C.Candelas(VAnglePosMax, v) > MaxCandela Then MaxCandela = DC.C.Candelas(VAnglePosMax, v)
        Next
        Return MaxCandela
    End Function

    ''' <summary>
    ''' Same lookup fixed at 90°. With no 90° vertical, 0 is returned.
    ''' </summary>
    Private Function FindCD_Max90Vert() As Single
        Dim MaxCandela As Single
        ' The -1 start tells a missing 90° entry apart from a match at index 0.
        Dim v As Integer, VAnglePosMax As Integer = -1
        For v = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(v) = 90 Then
                VAnglePosMax = v
                Exit For
            End If
        Next
        If VAnglePosMax = -1 Then Return MaxCandela
        For v = 0 To DC.C.HorizontalCount - 1
            ' Only values above the starting 0 replace it, so an all-zero or negative row also
            ' yields 0.
            If DC.C.Candelas(VAnglePosMax, v) > MaxCandela Then MaxCandela = DC.C.Candelas(VAnglePosMax, v)
        Next
        Return MaxCandela
    End Function

#Region "Quadrilateral Symmetry"
    ''' <summary>
    ''' IES Roadway Guidelines have a term called "Quadrilateral Symmetric".  This property checks any type of luminaire to compute that value.
    ''' "At least the following percentage difference of the total luminous flux in successive 45° horizontal zones for luminaires providing Quadrilateral symmetric light distribution." Return TRUE or FALSE.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsQuadrilateralSymmetric As Boolean
        Get
            ' Tests whether the lumens in each 45° horizontal slice stay within ±10% of the
            ' average slice. Slots that are not filled keep -1 and are skipped in both the average
            ' and the check.
            Dim AvgLumens, AvgLumens1e10, AvgLumens9e10 As Single
            Dim QuadZones As Integer = 0
            Dim QZoneArray(7) As Single
            For n As Integer = 0 To 7
                QZoneArray(n) = -1
            Next
            ' A single vertical plane has no horizontal variation, so it is reported symmetric
            ' without computing slices.
            If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then Return True

            Dim i, y As Integer
            i = 0
            QuadZones = 0
            y = 180
            ' The quadrant flags set how many 45° slices exist: 8 with all four quadrants, then 6,
            ' 4 or 2, each slice spanning verticals 0 to 180 through i and y. Without quadrant 0
            ' the luminaire is reported not symmetric.
            If DC.C.Quadrants(0) And DC.C.Quadrants(1) And DC.C.Quadrants(2) And DC.C.Quadrants(3) Then
                'Does asymmetrical 360 
                'All four Quadrants exist, then create 8 zones
                QZoneArray(0) = GetLumenByZone(0, 45, i, y) '1st
                QZoneArray(1) = GetLumenByZone(45, 90, i, y) '2nd
                QZoneArray(2) = GetLumenByZone(90, 135, i, y) '3rd
                QZoneArray(3) = GetLumenByZone(135, 180, i, y) '4th
                QZoneArray(4) = GetLumenByZone(180, 225, i, y) '5th
                QZoneArray(5) = GetLumenByZone(225, 270, i, y) '6th
                QZoneArray(6) = GetLumenByZone(270, 315, i, y) '7th
                QZoneArray(7) = GetLumenByZone(315, 360, i, y) '8th
            ElseIf DC.C.Quadrants(0) And DC.C.Quadrants(1) And DC.C.Quadrants(2) Then
                'Three Quadrants exist along the street
                'Create 6 zones
                QZoneArray(0) = GetLumenByZone(0, 45, i, y) '1st
                QZoneArray(1) = GetLumenByZone(45, 90, i, y) '2nd
                QZoneArray(2) = GetLumenByZone(90, 135, i, y) '3rd
                QZoneArray(3) = GetLumenByZone(135, 180, i, y) '4th
                QZoneArray(4) = GetLumenByZone(180, 225, i, y) '5th
                QZoneArray(5) = GetLumenByZone(225, 270, i, y) '6th
            ElseIf DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
                'Two Quadrants along the street
                'Create 4 zones
                QZoneArray(0) = GetLumenByZone(0, 45, i, y) '1st
                QZoneArray(1) = GetLumenByZone(45, 90, i, y) '2nd
                QZoneArray(2) = GetLumenByZone(90, 135, i, y) '3rd
                QZoneArray(3) = GetLumenByZone(135, 180, i, y) '4th
            ElseIf DC.C.Quadrants(0) Then
                'Just one quadrant along the street
                'Create 2 zones
                QZoneArray(0) = GetLumenByZone(0, 45, i, y) '1st
                QZoneArray(1) = GetLumenByZone(45, 90, i, y) '2nd
            Else
                Return False 'Quadilateral symmetric cannot be achieved
            End If

            Dim s = CStr(i) & vbTab
            AvgLumens = 0
            For r As Integer = 0 To 7
                ' Only filled slots contribute; QuadZones counts them and is at least 2 on every
                ' path that reaches here, so the division below never uses 0.
                If QZoneArray(r) <> -1 Then AvgLumens += QZoneArray(r)
                s &= CStr(QZoneArray(r)) & vbTab
                If QZoneArray(r) <> -1 Then QuadZones += 1
            Next

            AvgLumens /= QuadZones

            ' CInt rounds the ±10% bounds to whole lumens. Example: slices 1000, 1050, 980 and
            ' 1020 average 1012.5, giving bounds 1114 and 911, so all four pass and the result is
            ' True; any slice outside 911–1114 would return False.
            AvgLumens1e10 = CInt(AvgLumens + AvgLumens * 0.1)
            AvgLumens9e10 = CInt(AvgLumens - AvgLumens * 0.1)
            For r As Integer = 0 To 7
                If QZoneArray(r) <> -1 Then
                    If QZoneArray(r) > AvgLumens1e10 Or QZoneArray(r) < AvgLumens9e10 Then
                        Return False
                    End If
                End If
            Next

            Return True
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Classifies the half-maximum isocandela footprint into a lateral type in mRoadAcross (TYPE
    ''' I–V, Type VS or Unclassified) and a longitudinal class in mRoadAlong. Road distances are in
    ''' mounting heights: tan of the vertical angle times cos of the horizontal angle for the
    ''' lateral reach, times its sin for the longitudinal reach. BI_270 files skip the
    ''' classification and keep the "Unclassified" default.
    ''' </summary>
    Public Sub CalculateRoadwayTypes()

        ' Defaults are set before any exit, so mRoadAcross is non-empty from here on and the
        ' road-class getters do not recalculate.
        mRoadAlong = " "
        mRoadAcross = "Unclassified"
        ' A candela peak at or above horizontal (vertical 90° or more) cannot be projected onto
        ' the road, so both results become "Unclassified".
        If DC.C.Verticals(DC.C.MaxCdVertIndex) >= 90 Then
            mRoadAlong = "Unclassified"
            Exit Sub
        End If

        ' Step 1: determine type

        If DC.C.HorizontalType <> Enums.HorTypes.BI_270 Then ' normal case
            ' Horizontal angle of the candela maximum; values over 180 are reduced by 180, e.g.
            ' 270 becomes 90, so the sine below is taken in 0–180.
            Dim hm As Single = DC.C.Horizontals(DC.C.MaxCdHorIndex)
            ' the (rad) sideways distance associated with Cmax
            If hm > 180 Then hm = hm - 180 ' make hm ccw's angle from the 0- degree vertical plane (0 <= hm <= 180)
            Dim Dm As Single
            ' Dm is the longitudinal reach of the peak. Example: peak at vertical 70° and
            ' horizontal 75°: tan 70° ≈ 2.747 times sin 75° ≈ 0.966 gives Dm ≈ 2.65, which lands
            ' in MEDIUM with the band 2.25–3.75.
            Dm = Tan(DC.C.Verticals(DC.C.MaxCdVertIndex) * DTR) * Sin(hm * DTR)


            Dim alow As Single
            Dim ahigh As Single

            ' Each later test overrides the earlier one, so the highest boundary Dm exceeds wins;
            ' alow and ahigh keep that band's longitudinal limits for the lateral search below.
            mRoadAlong = "VERY SHORT"
            alow = 0
            ahigh = 1

            If Dm > 1 Then
                mRoadAlong = "SHORT"
                alow = 1
                ahigh = 2.25
            End If

            If Dm > 2.25 Then
                mRoadAlong = "MEDIUM"
                alow = 2.25
                ahigh = 3.75
            End If
            If Dm > 3.75 Then
                mRoadAlong = "LONG"
                alow = 3.75
                ahigh = 6
            End If
            If Dm > 6 Then
                mRoadAlong = "VERY LONG"
                alow = 6
                ahigh = 23
            End If

            Dim CBm As Single
            ' CBm is half the maximum candela; the lateral type follows where candela crosses this
            ' level.
            CBm = 0.5 * DC.C.MaxCdValue

            mRoadAcross = "TYPE V" ' start with default value

            ' Single-plane photometry gets TYPE V with a blank longitudinal class.
            If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then
                mRoadAcross = "TYPE V"
                mRoadAlong = " "
                Exit Sub
            End If

            ' Quadrilateral-symmetric distributions get "Type VS" with an empty longitudinal
            ' class; because mRoadAcross is set, the getters still treat the result as calculated.
            If IsQuadrilateralSymmetric Then
                mRoadAcross = "Type VS"
                mRoadAlong = ""
                Exit Sub
            End If

            ' initialize values
            Dim dtime As Single
            Dim XMax As Single
            Dim HSideMax As Single
            Dim XMin As Single
            Dim HSideMin As Single

            ' dtime is the farthest lateral reach found inside the longitudinal band and only ever
            ' grows from 0. XMin starts at 6 and XMax at -2 so the first crossing replaces them;
            ' HSideMin and HSideMax track the longitudinal extremes.
            dtime = 0 : XMax = -2 : HSideMax = 0 : XMin = 6 : HSideMin = 12

            Dim Cvert1 As Integer, VabovesCBm As Integer, h As Integer, c1 As Integer, c2 As Integer
            Dim C1Values As Single, C2Values As Single
            Dim biggerC As Double, smallerC As Double
            Dim Xvalue As Double, VAngle As Double, HAngle As Double, HSide As Double
            ' find Verticals above & below CBm...determine HAngle & VAngle,           ' ... & then Xvalue for each
            For h = 0 To DC.C.HorizontalCount - 1

                ' First pass: along each horizontal plane, check each pair of adjacent verticals
                ' for a crossing of CBm.
                For VabovesCBm = 0 To DC.C.VerticalCount - 2
                    c1 = VabovesCBm
                    c2 = VabovesCBm + 1

                    C1Values = DC.C.Candelas(c1, h)
                    C2Values = DC.C.Candelas(c2, h)

                    If C2Values < C1Values Then
                        biggerC = C1Values
                        smallerC = C2Values
                    Else
                        biggerC = C2Values
                        smallerC = C1Values
                    End If

                    ' Pairs with equal candela are skipped, which also keeps the denominator of t2
                    ' from being 0.
                    If CBm >= smallerC And CBm <= biggerC And C1Values <> C2Values Then
                        Dim t2 As Single = (CBm - C1Values) / (C2Values - C1Values)
                        ' Linear interpolation of the vertical angle. Example: verticals 60 and 65
                        ' with 900 and 1100 cd and CBm 1000 give t2 0.5 and VAngle 62.5.
                        VAngle = DC.C.Verticals(c1) + t2 * (DC.C.Verticals(c2) - DC.C.Verticals(c1))
                        ' determine if VAngle/Hside are in between the req. criterion
                        If (VAngle >= 90) Then GoTo Notin1

                        Dim dsguide As Double
                        ' Xvalue projects the crossing onto the lateral axis with cos of the
                        ' horizontal angle, and HSide onto the longitudinal axis with its sin.
                        dsguide = Tan(VAngle * 0.01745329238474369) ' convert to (rad)
                        Xvalue = dsguide * Cos(DC.C.Horizontals(h) * DTR)
                        If XMin > Xvalue Then XMin = Xvalue
                        If XMax < Xvalue Then XMax = Xvalue

                        HSide = dsguide * Sin(DC.C.Horizontals(h) * DTR)
                        If HSideMin > HSide Then HSideMin = HSide
                        If HSideMax < HSide Then HSideMax = HSide
                        ' A crossing counts only when its longitudinal position lies strictly
                        ' between alow and ahigh; dtime keeps the largest such lateral distance.
                        If dtime < Xvalue And (HSide > alow And HSide < ahigh) Then dtime = Xvalue
                    End If
Notin1:
                Next
            Next

            ' Second pass: for each vertical below 90°, interpolate the horizontal angle where
            ' candela crosses CBm between adjacent horizontal planes, finding crossings that lie
            ' between planes rather than between verticals.
            For Cvert1 = 0 To DC.C.VerticalCount - 1
                If Not DC.C.Verticals(Cvert1) >= 90 Then
                    For h = 0 To DC.C.HorizontalCount - 2
                        c1 = h
                        c2 = h + 1

                        C1Values = DC.C.Candelas(Cvert1, c1)
                        C2Values = DC.C.Candelas(Cvert1, c2)

                        If C2Values < C1Values Then
                            biggerC = C1Values
                            smallerC = C2Values
                        Else
                            biggerC = C2Values
                            smallerC = C1Values
                        End If
                        If CBm >= smallerC And CBm <= biggerC And C1Values <> C2Values Then
                            Dim t2 As Single = (CBm - C1Values) / (C2Values - C1Values)
                            HAngle = DC.C.Horizontals(c1) + t2 * (DC.C.Horizontals(c2) - DC.C.Horizontals(c1))

                            Dim dsguide As Double
                            dsguide = Tan(DC.C.Verticals(Cvert1) * DTR)
                            Xvalue = dsguide * Cos(HAngle * 0.01745329238474369)
                            If XMin > Xvalue Then XMin = Xvalue
                            If XMax < Xvalue Then XMax = Xvalue
                            HSide = dsguide * Sin(HAngle * 0.01745329238474369)
                            If HSideMin > HSide Then HSideMin = HSide
                            If HSideMax < HSide Then HSideMax = HSide

                            If dtime < Xvalue And (HSide > alow And HSide < ahigh) Then dtime = Xvalue
                        End If
                    Next
                End If
            Next
            ' check to see if C is too negative & if T is too large

            If XMin < -1 Then XMin = 1
            ' The longitudinal extremes are kept within 0 to 12 mounting heights.
            If HSideMin < 0 Then HSideMin = 0
            If HSideMax > 12 Then HSideMax = 12

            ' When the traced crossings reach no more than 2.75 mounting heights, a grid search
            ' over the road surface looks for farther points, since only TYPE IV depends on values
            ' above 2.75.
            If dtime <= 2.75 Then

                Dim X As Double
                Dim Y As Double
                X = XMin
                ' Grid: X from XMin to 23 and Y across the longitudinal band, both in steps of
                ' 0.01 mounting height. A band of 1–2.25 starting at X 0 means about 2300 × 126
                ' candela lookups.
                While X <= 23
                    Dim hmin As Double
                    hmin = alow
                    Dim hmax As Double
                    hmax = ahigh
                    Y = hmin
                    While Y <= hmax
                        ' Converts each road point back to photometric angles in degrees:
                        ' horizontal from Atan2(Y, X), vertical from Atan of the point's planar
                        ' distance.
                        HAngle = Atan2(Y, X) / 0.01745329238474369 ' units = deg
                        VAngle = Atan(Sqrt(X ^ 2 + Y ^ 2)) / 0.01745329238474369
                        Dim CdValue As Single = DC.C.GetCAFromC(VAngle, HAngle) '...& compare it to CBm
                        Dim guide1 As Double = Abs(CdValue - CBm)

                        ' A point brighter than half maximum inside the band extends dtime; Y
                        ' equal to alow never qualifies because the test is strict. The search
                        ' stops once dtime passes 2.75, where the type is already TYPE IV.
                        If CdValue > CBm Then
                            If dtime < X And (Y > alow And Y < ahigh) Then
                                dtime = X
                                If dtime > 2.75 Then GoTo dtimeexit
                            End If
                        End If
                        Y += 0.01
                    End While
                    X += 0.01
                End While
dtimeexit:

            End If

            ' Later lines override earlier ones, so the highest threshold exceeded wins, e.g.
            ' dtime 2.1 gives TYPE III. Because dtime starts at 0 and only grows, one of these
            ' lines always applies and replaces the TYPE V default.
            If dtime <= 1 And dtime >= -1 Then mRoadAcross = "TYPE I"
            If dtime > 1 Then mRoadAcross = "TYPE II"
            If dtime > 1.75 Then mRoadAcross = "TYPE III"
            If dtime > 2.75 Then mRoadAcross = "TYPE IV"
        End If
    End Sub

    Public ReadOnly Property BugRating() As Enums.Bug
        Get
            ' The first read runs GetBUGRatingString, which fills mBugRating and sets the flag;
            ' later reads return the cached value.
            If Not mIsBugCalculated Then GetBUGRatingString()
            Return mBugRating
        End Get
    End Property

    Public ReadOnly Property MaxCdat90Derees() As Single
        Get
            ' Peak candela at the exact 90° vertical across all horizontal planes, or 0 when that
            ' vertical is missing.
            Return FindCD_Max90Vert()
        End Get
    End Property

    Public ReadOnly Property MaxCdat80Derees() As Single
        Get
            ' Peak candela over verticals from 80° up to but not including 90°.
            Return FindCD_Max80to89Vert()
        End Get
    End Property

    ''' <summary>
    ''' For each band, finds the first limit-table index whose limit exceeds the band's LCS lumens;
    ''' each of B, U and G is the largest index over its bands. Runs the roadway classification
    ''' first while mRoadAcross is empty, stores the ratings in mBugRating and returns text such as
    ''' "B2 - U1 - G3".
    ''' </summary>
    Public Function GetBUGRatingString() As String
        Dim BRating, URating, GRating As Integer
        If mRoadAcross = "" Then CalculateRoadwayTypes()
        Dim UpperIndex As Integer

        'Backlight limits for the BH, BM and BL zones
        Dim BHLimits() As Integer = {110, 500, 1000, 2500, 5000, 5000}
        ' Each table has six entries for ratings 0–5 and its last two are equal, so a value at or
        ' above the fifth limit falls through to the UpperIndex check and rates 5.
        Dim BMLimits() As Integer = {220, 1000, 2500, 5000, 8500, 8500}
        Dim BLLimits() As Integer = {110, 500, 1000, 2500, 5000, 5000}
        UpperIndex = BHLimits.Length - 1
        Dim UHLimits(), ULLimits() As Integer
        ' Example: BH of 700 lumens is not below 110 or 500 but is below 1000, so BRating is 2;
        ' the BM and BL loops can only raise it.
        For n As Integer = 0 To UpperIndex
            If BHLimits(n) > LCS.BH Then
                BRating = n
                Exit For
            End If
            ' Reached only when no limit exceeded the value, so the rating becomes the top index
            ' 5.
            If n = UpperIndex AndAlso n > BRating Then BRating = n
        Next
        For n As Integer = 0 To UpperIndex
            If BMLimits(n) > LCS.BM Then
                If n > BRating Then BRating = n
                Exit For
            End If
            If n = UpperIndex AndAlso n > BRating Then BRating = n
        Next
        For n As Integer = 0 To UpperIndex
            If BLLimits(n) > LCS.BL Then
                If n > BRating Then BRating = n
                Exit For
            End If
            If n = UpperIndex AndAlso n > BRating Then BRating = n
        Next

        'Uplight limits for the UH and UL zones
        UHLimits = {0, 10, 50, 500, 1000, 1000}
        ' The uplight tables start at 0, so no positive value passes index 0: any uplight at all
        ' rates at least U1, and only exactly 0 rates U0 through the zero checks.
        ULLimits = {0, 10, 50, 500, 1000, 1000}
        UpperIndex = UHLimits.Length - 1
        For n As Integer = 0 To UpperIndex
            If UHLimits(n) > LCS.UH Then
                URating = n
                Exit For
            End If
            ' Zero uplight in this band ends the scan at rating 0.
            If LCS.UH = 0 Then
                URating = 0
                Exit For
            End If
            If n = UpperIndex AndAlso n > URating Then URating = n
        Next
        For n As Integer = 0 To UpperIndex
            If ULLimits(n) > LCS.UL Then
                If n > URating Then URating = n
                Exit For
            End If
            If LCS.UL = 0 Then
                If n > URating Then URating = n
                Exit For
            End If
            If n = UpperIndex AndAlso n > URating Then URating = n
        Next

        'Glare limits
        If Not IsQuadrilateralSymmetric Then
            ' Glare combines the front very-high, back very-high, front-high and back-high bands;
            ' for distributions that are not quadrilateral-symmetric the back-high limits equal
            ' the backlight BH table. IsQuadrilateralSymmetric is not cached, so the test above
            ' recomputes its zone lumens.
            Dim FVHLimits() As Integer = {10, 100, 225, 500, 750, 750}
            Dim BVHLimits() As Integer = {10, 100, 225, 500, 750, 750}
            Dim FHLimits() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            Dim BHGlareLimits() As Integer = {110, 500, 1000, 2500, 5000, 5000}
            UpperIndex = FVHLimits.Length - 1
            For n As Integer = 0 To UpperIndex
                If FVHLimits(n) > LCS.FVH Then
                    GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If BVHLimits(n) > LCS.BVH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If FHLimits(n) > LCS.FH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If BHGlareLimits(n) > LCS.BH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
        Else
            Dim FVHLimits() As Integer = {10, 100, 225, 500, 750, 750}
            Dim BVHLimits() As Integer = {10, 100, 225, 500, 750, 750}
            Dim FHLimits() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            ' For quadrilateral-symmetric distributions the back-high glare limits equal the
            ' larger front-high limits.
            Dim BHGlareLimits() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            UpperIndex = FVHLimits.Length - 1
            For n As Integer = 0 To UpperIndex
                If FVHLimits(n) > LCS.FVH Then
                    GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If BVHLimits(n) > LCS.BVH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If FHLimits(n) > LCS.FH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
            For n As Integer = 0 To UpperIndex
                If BHGlareLimits(n) > LCS.BH Then
                    If n > GRating Then GRating = n
                    Exit For
                End If
                If n = UpperIndex AndAlso n > GRating Then GRating = n
            Next
        End If

        ' The flag is set before the fields are filled, and B is stored on both paths.
        mIsBugCalculated = True
        mBugRating.B = CStr(BRating)
        If DC.C.HasUpperHemisphereTested Then
            mBugRating.U = CStr(URating)
        Else
            ' Without upper-hemisphere data, U is reported as "x" although URating was computed; G
            ' is still stored and returned.
            mBugRating.U = "x"
            mBugRating.G = CStr(GRating)
            Return String.Format("B{0} - U{1} - G{2}", BRating, "x", GRating)
        End If
        mBugRating.G = CStr(GRating)
        Return String.Format("B{0} - U{1} - G{2}", BRating, URating, GRating)
    End Function

    ''' <summary>
    ''' Lazy: the classification runs only while both road fields are still empty.
    ''' </summary>
    Public ReadOnly Property RoadClassAlong() As String
        Get
            'Calculate Road Type if it hasn't already been calculated
            If mRoadAlong = "" AndAlso mRoadAcross = "" Then CalculateRoadwayTypes()
            Return mRoadAlong
        End Get
    End Property

    Public ReadOnly Property RoadClassAcross() As String
        Get
            'Calculate Road Type if it hasn't already been calculated
            If mRoadAlong = "" AndAlso mRoadAcross = "" Then CalculateRoadwayTypes()
            Return mRoadAcross
        End Get
    End Property

    ''' <summary>
    ''' Lateral types containing "type v", case-insensitively, such as TYPE V and Type VS, are shown
    ''' alone; other results join lateral and longitudinal text, e.g. "TYPE III, MEDIUM" or
    ''' "Unclassified, Unclassified".
    ''' </summary>
    Public ReadOnly Property RoadClassString() As String
        Get
            'Calculate Road Type if it hasn't already been calculated
            If mRoadAlong = "" And mRoadAcross = "" Then CalculateRoadwayTypes()
            Dim roadClass As String
            If mRoadAcross.ToLower.Contains("type v") Then
                roadClass = mRoadAcross
            Else
                roadClass = mRoadAcross & ", " & mRoadAlong
            End If
            Return roadClass
        End Get
    End Property

#End Region

#Region "Outdoor Factors and Values"
    ''' <summary>
    ''' This function returns the CU value based upon the percentage of roadway width and luminare side
    ''' </summary>
    ''' <param name="StreetWidthByMH"></param>
    ''' <param name="Side"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetRoadwayCU(ByVal StreetWidthByMH As Single, ByVal Side As Enums.LuminaireSide) As Single

        Dim CU, x, Count As Single
        Dim Zone1, Zone2, KZone(50), LumZone(50), ZoneH, ZoneV As Single
        Dim i, p As Integer
        Dim a, b, alphax As Single
        Dim h As Single
        Dim CA1, CB1 As Single 'Used in the loop

        ' Both branches are identical except that the house side looks up candela at 180 - CB1,
        ' mirroring the horizontal angle to the back of the luminaire.
        If Side = Enums.LuminaireSide.HouseSide Then 'House Side
            Zone1 = 0
            ' Count is the number of strips one tenth of a mounting height wide: a width of 2
            ' gives 20 strips, and a width of 0 gives none and a CU of 0.
            Count = (StreetWidthByMH * 10) '(20/1)
            For i = 1 To Count
                ' h is the angle toward the strip's midpoint (i - 0.5)/10 mounting heights out:
                ' for i = 1, Atan(10 / 0.5) is about 87.14 degrees, so h is about 2.86.
                h = 90 - Atan(10 / (i - 1 / 2)) * Radian
                ' Zone2 is the angular width of strip i in radians, e.g. Atan(0.1) - Atan(0) ≈
                ' 0.0997 for the first strip.
                Zone2 = Atan(i / 10) - Atan((i - 1) / 10)
                ' Eighteen 5-degree slices cover alphax from 0 to 90; each slice weight a scales
                ' Zone2 by the difference of the sines at its edges.
                For p = 1 To 18
                    alphax = p * 5
                    'avg height method:
                    a = Zone2 * (Sin(alphax / Radian) - Sin((alphax - 5) / Radian))
                    ' CA1 and CB1 are read after this call as the C-plane angles of the slice
                    ' midpoint (alphax - 2.5) and h, then used for the candela lookup.
                    GetCCoordsFromB(alphax - 2.5, h, CA1, CB1)
                    ' Single-plane files have one horizontal angle, which replaces the computed
                    ' one.
                    If DC.C.HorizontalCount = 1 Then CB1 = DC.C.Horizontals(0)
                    Zone1 = Zone1 + (DC.C.GetCAFromC(CA1, 180 - CB1) * a)
                Next p
            Next i
            ' The summed candela-weight products are doubled and divided by lamp lumens, giving CU
            ' as a fraction of lamp lumens.
            CU = Zone1 * 2 / DC.LampLUTotal '(SUM OF CA's * A * Interval)
            Zone1 = 0
        Else 'Street Side
            Zone1 = 0
            Count = (StreetWidthByMH * 10) '(20/1)
            For i = 1 To Count
                h = 90 - Atan(10 / (i - 1 / 2)) * Radian
                Zone2 = Atan(i / 10) - Atan((i - 1) / 10)
                For p = 1 To 18
                    alphax = p * 5
                    'avg height method:
                    a = Zone2 * (Sin(alphax / Radian) - Sin((alphax - 5) / Radian))
                    GetCCoordsFromB(alphax - 2.5, h, CA1, CB1)
                    If DC.C.HorizontalCount = 1 Then CB1 = DC.C.Horizontals(0)
                    Zone1 = Zone1 + (DC.C.GetCAFromC(CA1, CB1) * a)
                Next p
            Next i
            CU = Zone1 * 2 / DC.LampLUTotal '(SUM OF CA's * A * Interval)
            Zone1 = 0
        End If
        Return CU
    End Function

    ''' <summary>
    ''' Builds an HTML table of downward and upward street-side and house-side lumens with their
    ''' share of lamp lumens, plus the cutoff class, distribution text and the 90° and 80–90°
    ''' candela peaks. Upward rows appear only when the upper hemisphere was tested.
    ''' </summary>
    Public Function WriteRoadwayDistHTML(Optional ByVal ShowCutoff As Boolean = True) As String
        Dim ZoneLumens(6) As Single
        Dim LumenText(6) As String
        Dim PercentText(6) As String
        Dim Title As String = "Roadway Summary"
        If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
            If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
                ZoneLumens(0) = GetLumenByZone(0, 90, 0, 90) + GetLumenByZone(270, 360, 0, 90)
                ZoneLumens(3) = GetLumenByZone(0, 90, 90, 180) + GetLumenByZone(270, 360, 90, 180)
                ZoneLumens(1) = GetLumenByZone(90, 270, 0, 90)
                ZoneLumens(4) = GetLumenByZone(90, 270, 90, 180)
            Else
                ZoneLumens(0) = GetLumenByZone(0, 90, 0, 90)
                ZoneLumens(3) = GetLumenByZone(0, 90, 90, 180)
                ZoneLumens(1) = GetLumenByZone(90, 180, 0, 90)
                ZoneLumens(4) = GetLumenByZone(90, 180, 90, 180)
            End If
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then
            ZoneLumens(0) = GetLumenByZone(0, 90, 0, 90) / 2
            ZoneLumens(3) = GetLumenByZone(0, 90, 90, 180) / 2
            ZoneLumens(1) = ZoneLumens(0)
            ZoneLumens(4) = ZoneLumens(3)
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then
            ZoneLumens(1) = GetLumenByZone(90, 180, 0, 90) / 2
            ZoneLumens(4) = GetLumenByZone(90, 180, 90, 180) / 2
            ZoneLumens(0) = ZoneLumens(1)
            ZoneLumens(3) = ZoneLumens(4)
        End If

        ' The displayed values come from the LCS bands: street side is the four forward bands,
        ' house side the four back bands, and the upward cells are the forward and back uplight
        ' totals; indexes 2, 5 and 6 are sums.
        ZoneLumens(0) = LCS.FL + LCS.FM + LCS.FH + LCS.FVH
        ZoneLumens(1) = LCS.BL + LCS.BM + LCS.BH + LCS.BVH
        ZoneLumens(3) = LCS.UForwardTotal
        ZoneLumens(4) = LCS.UBackTotal
        ZoneLumens(2) = ZoneLumens(0) + ZoneLumens(1)
        ZoneLumens(5) = ZoneLumens(3) + ZoneLumens(4)
        ' The grand total includes the upward values even when their rows are hidden.
        ZoneLumens(6) = ZoneLumens(0) + ZoneLumens(1) + ZoneLumens(3) + ZoneLumens(4)

        Dim sb As StringBuilder
        LumenText(0) = ToPrettyNumber(ZoneLumens(0), 1)
        LumenText(1) = ToPrettyNumber(ZoneLumens(1), 1)
        LumenText(2) = ToPrettyNumber(ZoneLumens(2), 1)
        LumenText(3) = ToPrettyNumber(ZoneLumens(3), 1)
        LumenText(4) = ToPrettyNumber(ZoneLumens(4), 1)
        LumenText(5) = ToPrettyNumber(ZoneLumens(5), 1)
        LumenText(6) = ToPrettyNumber(ZoneLumens(6), 1)

        ' Percentages are rounded to one decimal: 4523 of 10000 lamp lumens shows "45.2%".
        PercentText(0) = CStr(Round(ZoneLumens(0) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(1) = CStr(Round(ZoneLumens(1) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(2) = CStr(Round(ZoneLumens(2) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(3) = CStr(Round(ZoneLumens(3) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(4) = CStr(Round(ZoneLumens(4) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(5) = CStr(Round(ZoneLumens(5) * 100 / DC.LampLUTotal, 1)) & "%"
        PercentText(6) = CStr(Round(ZoneLumens(6) * 100 / DC.LampLUTotal, 1)) & "%"

        sb = New StringBuilder
        sb.AppendLine("<TABLE class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><TR><TH class=bSectionHeader COLSPAN=3>" & Title & "</TH></TR>")
        If ShowCutoff Then
            ' Uses the candela-based CutoffClassification, upper-cased, not CutoffClassification2.
            sb.AppendLine("<TR><TD class='bName'>Cutoff Classification:</TD><TD COLSPAN=2 class=bLumen>" & CutoffClassification.ToUpper & "</TD></TR>")
        End If
        sb.AppendLine("<TR><TD class='bName'>Distribution:</TD><TD COLSPAN=2 class=bLumen>" & RoadClassString & "</TD></TR>")
        sb.AppendLine("<TR><TD class='bName'>Max " & DC.Report.CandelaAbbrev & ", 90 Deg Vert:</TD><TD COLSPAN=2 class=bLumen>" & ToPrettyNumber(FindCD_Max90Vert(), 1) & "</TD></TR>")
        sb.AppendLine("<TR><TD class='bName'>Max " & DC.Report.CandelaAbbrev & ", 80 to <90 Deg:</TD><TD COLSPAN=2 class=bLumen>" & ToPrettyNumber(FindCD_Max80to89Vert(), 1) & "</TD></TR>")
        sb.AppendLine("<TR><TD class='bName'>&nbsp;</TD><TD class=bHeaderRight>" & DC.Report.LumensText & "</TD><TD width=70 class=bHeaderRight>% Lamp</TD></TR>")
        sb.AppendLine("<TR><TD class='bName' NOWRAP>Downward Street Side:</TD><TD class=bLumen>" & LumenText(0) & "</TD><TD class=bLumen>" & PercentText(0) & "</TD></TR>")
        sb.AppendLine("<TR><TD class='bName'>Downward House Side:</TD><TD class=bLumen>" & LumenText(1) & "</TD><TD class=bLumen>" & PercentText(1) & "</TD></TR>")
        sb.AppendLine("<TR><TD class='bName'>Downward Total:</TD><TD class=bLumen>" & LumenText(2) & "</TD><TD class=bLumen>" & PercentText(2) & "</TD></TR>")
        If DC.C.HasUpperHemisphereTested Then
            sb.AppendLine("<TR><TD class='bName'>Upward Street Side:</TD><TD class=bLumen>" & LumenText(3) & "</TD><TD class=bLumen>" & PercentText(3) & "</TD></TR>")
            sb.AppendLine("<TR><TD class='bName'>Upward House Side:</TD><TD class=bLumen>" & LumenText(4) & "</TD><TD class=bLumen>" & PercentText(4) & "</TD></TR>")
            sb.AppendLine("<TR><TD class='bName'>Upward Total:</TD><TD class=bLumen>" & LumenText(5) & "</TD><TD class=bLumen>" & PercentText(5) & "</TD></TR>")
        End If
        sb.AppendLine("<TR><TD class=bFooterRight>Total " & DC.Report.LumensText & ":</TD><TD class=bFooterRight>" & LumenText(6) & "</TD><TD class=bFooterRight>" & PercentText(6) & "</TD></TR>")
        sb.AppendLine("</TABLE>")
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Estimates lumens inside a window of horizontal and vertical angles. For each vertical pair
    ''' inside the window it combines corner candelas with GetHalfRatio, weights each horizontal
    ''' pair by its span over the last horizontal angle, multiplies by the band's solid angle from
    ''' CalcZoneK_C, bins the result into 10° zones by the band midpoint and sums the bins.
    ''' </summary>
    Public Function GetLumenByZone(ByVal MinHAngle As Single, ByVal MaxHAngle As Single, ByVal MinVAngle As Single, ByVal MaxVAngle As Single) As Single
        Dim v, h, z As Int16
        Dim CdRight, CdLeft, ZoneLumens As Single
        ' VMid has VerticalCount + 1 slots because VB array bounds are upper bounds, not
        ' lengths; ZoneSums has one slot per 10° zone.
        Dim VMid(DC.C.VerticalCount) As Single
        Dim ZoneSums(18) As Single
        Dim Total As Single
        Dim HMax As Single = DC.C.Horizontals(DC.C.HorizontalCount - 1)
        For v = 0 To DC.C.VerticalCount - 2
            ZoneLumens = 0
            ' A pair counts only when both ends lie inside the vertical window, so pairs
            ' straddling a limit are left out. Example: with verticals every 5°, the window 0–90
            ' takes pairs 0–5 through 85–90.
            If DC.C.Verticals(v) >= MinVAngle And DC.C.Verticals(v + 1) <= MaxVAngle Then
                ' With one horizontal plane the combined candela of the vertical pair is used
                ' directly, with no horizontal weighting.
                If DC.C.HorizontalCount = 1 Then
                    ZoneLumens += GetHalfRatio(DC.C.Candelas(v, 0), DC.C.Candelas(v + 1, 0))
                Else
                    For h = 0 To DC.C.HorizontalCount - 2
                        ' Horizontal pairs follow the same both-ends-inside rule. With horizontals
                        ' 0, 22.5, 45, 67.5 and 90, a 0–45 window keeps the first two pairs, each
                        ' weighted 22.5/90 = 0.25.
                        If DC.C.Horizontals(h) >= MinHAngle And DC.C.Horizontals(h + 1) <= MaxHAngle Then
                            CdLeft = GetHalfRatio(DC.C.Candelas(v, h), DC.C.Candelas(v + 1, h))
                            CdRight = GetHalfRatio(DC.C.Candelas(v, h + 1), DC.C.Candelas(v + 1, h + 1))
                            ' Dividing by HMax makes the whole measured horizontal range weigh 1,
                            ' so a window covering all of it uses the full ring's solid angle.
                            ZoneLumens += GetHalfRatio(CdLeft, CdRight) * ((DC.C.Horizontals(h + 1) - DC.C.Horizontals(h)) / HMax)
                        End If
                    Next
                End If
                VMid(v) = GetHalfRatio(DC.C.Verticals(v), DC.C.Verticals(v + 1))
                ' CalcZoneK_C takes the larger angle first, so the factor is positive when
                ' verticals increase.
                ZoneLumens *= CalcZoneK_C(DC.C.Verticals(v + 1), DC.C.Verticals(v))
                For z = 0 To 18
                    ' Bins are (10z, 10z + 10]; a midpoint of exactly 0 fits none of them and its
                    ' lumens are not counted.
                    If VMid(v) > z * 10 And VMid(v) <= (z + 1) * 10 Then
                        Try
                            ZoneSums(z) = ZoneSums(z) + ZoneLumens
                        Catch ex As Exception
                        End Try
                        Exit For
                    End If
                Next
            End If
        Next
        For v = 0 To 18
            Try
                Total += ZoneSums(v)
            Catch
            End Try
        Next
        ' The result is the sum over all nineteen bins.
        Return Total
    End Function

    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single
        ' Solid angle of the ring between two vertical angles; degree values are divided by Radian
        ' before Cos. Example: 0 to 10 gives 2π(1 - cos 10°) ≈ 0.0955 steradian.
        Return 2 * PI * (Cos(VertSmall / Radian) - Cos(VertLarge / Radian))
    End Function

#Region "GFC - Outdoor Specific Function"
    ''' <summary>
    ''' Illuminance at a point offset (Xdist, Ydist) from the luminaire: finds the point's azimuth
    ''' and horizontal distance, turns them into a vertical angle with GridSpacing as the height,
    ''' interpolates candela from the grid and applies the inverse-square cosine law. Points at or
    ''' beyond 90° vertical, or outside the measured angles, give 0.
    ''' </summary>
    Private Function GetFC(ByVal Xdist As Single, ByVal Ydist As Single, ByVal MinHangle As Single, ByVal MaxHangle As Single) As Single
        'Inputs: GetFC(Xdist, Ydist, HAngleMin, HAngleMax)
        'Outputs: FC of a point which is calculated inside this function
        'Description:
        'Determines the luminaire mounting height (vertical) and roadway width (horizontal)
        'Creates a grid of points to get ISOFootcandles.

        Dim GridSpacing As Integer = 10 '(20/1) ' 20 ft. spacing
        Dim ZoneHeight As Integer = 60
        Dim MLH As Integer = 120

        Dim MH, MX, MY, HStep As Single
        Dim AngleMh, DistanceM As Single
        Dim MXDistance, MYDistance As Integer
        Dim MHAngles As Single
        Dim CA As Single
        Dim VLimitCount, HLimitCount As Single
        Dim V1, V2, K1, K2 As Integer
        Dim CandelaX As Single
        Dim CHL, CHU As Single
        Dim i As Integer

        ' MH first serves as the origin offset of 60, so MX and MY mark the luminaire; below it is
        ' reassigned as the slant distance.
        MH = MLH / 2
        MX = MH
        MY = MH
        HStep = ZoneHeight / MLH

        ' The offset moves signed distances into the shifted frame: Xdist 10 and Ydist -10 give
        ' MXDistance 70 and MYDistance 50.
        MXDistance = Xdist + MH
        MYDistance = Ydist + MH


        ' Four quadrant branches give the azimuth AngleMh from 0 to 360 and the horizontal
        ' distance DistanceM. Continuing the example: both differences are 10, so AngleMh is about
        ' 45 and DistanceM about 14.14.
        If MXDistance >= MX And MYDistance <= MY Then

            If MXDistance = MX And MYDistance <= MY Then
                AngleMh = 0
                DistanceM = MY - MYDistance
            ElseIf MXDistance > MX And MYDistance = MY Then
                AngleMh = 90
                DistanceM = MXDistance - MX
            Else
                AngleMh = Atan((MXDistance - MX) / (MY - MYDistance)) * 57.32
                DistanceM = Sqrt((MXDistance - MX) ^ 2 + (MY - MYDistance) ^ 2)
            End If

        ElseIf MXDistance > MX And MYDistance >= MY Then
            AngleMh = Atan((MYDistance - MY) / (MXDistance - MX)) * 57.32 + 90
            DistanceM = Sqrt((MXDistance - MX) ^ 2 + (MYDistance - MY) ^ 2)
        ElseIf MXDistance <= MX And MYDistance >= MY Then

            If MXDistance = MH And MYDistance > MY Then
                AngleMh = 180
                DistanceM = MYDistance - MY

            ElseIf MXDistance < MX And MYDistance = MY Then
                AngleMh = 270
                DistanceM = MX - MXDistance

            Else
                AngleMh = Atan((MX - MXDistance) / (MYDistance - MY)) * 57.32 + 180
                DistanceM = Sqrt((MX - MXDistance) ^ 2 + (MYDistance - MY) ^ 2)
            End If


        ElseIf MXDistance < MX And MYDistance < MY Then
            AngleMh = 360 - Atan((MX - MXDistance) / (MY - MYDistance)) * 57.32
            DistanceM = Sqrt((MY - MYDistance) ^ 2 + (MX - MXDistance) ^ 2)
        End If


        ' With HStep at 0.5 the factor HStep * 2 is 1.
        DistanceM *= HStep * 2

        ' MH becomes the slant distance and MHAngles the vertical angle, with GridSpacing 10 as
        ' the height: DistanceM 14.14 gives MH ≈ 17.32 and MHAngles ≈ 54.7.
        MH = Sqrt(GridSpacing ^ 2 + DistanceM ^ 2)
        MHAngles = Atan(DistanceM / GridSpacing) * 57.32

        'SEARCH FOR VERTICAL ANGLE IN PHOTOMETRY AND SEND BACK VERTICAL VALUE

        VLimitCount = -1
        ' VLimitCount becomes 1 for an exact match or the fraction between bracketing verticals;
        ' it stays -1 when no pair brackets MHAngles, which makes the result 0.
        For i = 0 To DC.C.VerticalCount - 2
            If DC.C.Verticals(i) = MHAngles Then
                VLimitCount = 1
                V1 = i
                V2 = i + 1
                Exit For
            ElseIf DC.C.Verticals(i) < MHAngles And DC.C.Verticals(i + 1) > MHAngles Then
                VLimitCount = (MHAngles - DC.C.Verticals(i)) / (DC.C.Verticals(i + 1) - DC.C.Verticals(i))
                V1 = i
                V2 = i + 1
                Exit For
            End If
        Next

        'SEARCH FOR HORIZONTAL ANGLE IN PHOTOMETRY AND SEND BACK HORIZONTAL VALUE
        'HOWEVER ASSUMPTIONS HAVE BEEN MADE THAT AZIMUTHAL SYMMETRIC
        'LIGHT DISTRIBUTION WILL BE CALCULATED ONLY FOR ONE PLANE OR AT MOST ON
        'FOUR PLANES
        'FOR SINGLE PLANE LUMS HAVE BEEN ASSUMED TO BE UNCHANGED FOR DIFFERENT
        'HORIZONTAL VALUES

        HLimitCount = -1
        ' A single-plane file uses its only horizontal angle for every azimuth.
        If DC.C.HorizontalCount = 1 Then
            AngleMh = DC.C.Horizontals(0)
            HLimitCount = 1
            K1 = 0
        Else
            'Make sure that AngleMh is the actual direction that we're looking for
            If AngleMh < DC.C.Horizontals(0) Or AngleMh > DC.C.Horizontals(DC.C.HorizontalCount - 1) Then 'Not within the same quadrant then, but maybe it can be mirrored to the same quadrant
                ' Azimuths outside the measured horizontal range are mirrored into a measured
                ' quadrant according to the quadrant flags; an angle above 90 up to 180 is
                ' reflected about 90 without checking flags.
                If AngleMh > 270 Then
                    If DC.C.Quadrants(2) = True Then
                        AngleMh = 360 - AngleMh + 180
                    ElseIf DC.C.Quadrants(0) = True Then
                        AngleMh = 360 - AngleMh
                    ElseIf DC.C.Quadrants(1) Then
                        AngleMh = 360 - (AngleMh - 90)
                    End If
                ElseIf AngleMh > 180 And AngleMh <= 270 Then
                    If DC.C.Quadrants(1) = True Then
                        AngleMh = 180 - (AngleMh - 180)
                    ElseIf DC.C.Quadrants(0) = True Then
                        AngleMh = AngleMh - 180
                    End If
                ElseIf AngleMh > 90 And AngleMh <= 180 Then
                    AngleMh = 90 - (AngleMh - 90)
                ElseIf AngleMh <= 90 Then
                    If Not DC.C.Quadrants(0) Then AngleMh = 180 - AngleMh
                End If
            End If
            ' The bracket search matches the vertical one and also accepts an exact match at the
            ' upper end of a pair; HLimitCount stays -1 while AngleMh lies outside every pair.
            Try
                For i = 0 To DC.C.HorizontalCount - 2
                    If DC.C.Horizontals(i) = AngleMh Then
                        HLimitCount = 1
                        K1 = i
                        K2 = i + 1
                        Exit For
                    ElseIf DC.C.Horizontals(i + 1) = AngleMh Then
                        HLimitCount = 1
                        K1 = i + 1
                        K2 = i + 1
                        Exit For
                    ElseIf DC.C.Horizontals(i) < AngleMh And DC.C.Horizontals(i + 1) > AngleMh Then
                        HLimitCount = (AngleMh - DC.C.Horizontals(i)) / (DC.C.Horizontals(i + 1) - DC.C.Horizontals(i))
                        K1 = i
                        K2 = i + 1
                        Exit For
                    End If
                Next i
            Catch
                ' An exception during the search is raised again through Err.Raise with source
                ' "ISOFc".
                Err.Raise(-2147221504, "ISOFc", "Horizontal Nums Maxed")
                Exit Function
            End Try
        End If

        ' Exactly matched axes skip interpolation; otherwise GetRatio blends along the verticals
        ' first, then between the two horizontal planes.
        If MHAngles < 90 And HLimitCount > -1 And VLimitCount > -1 Then
            If VLimitCount = 1 And HLimitCount = 1 Then
                CandelaX = DC.C.Candelas(V1, K1)
            ElseIf VLimitCount <> 1 And HLimitCount = 1 Then
                CandelaX = GetRatio(DC.C.Candelas(V1, K1), DC.C.Candelas(V2, K1), VLimitCount)
            ElseIf VLimitCount = 1 And HLimitCount <> 1 Then
                CandelaX = GetRatio(DC.C.Candelas(V1, K1), DC.C.Candelas(V1, K2), HLimitCount)
            Else
                CHL = GetRatio(DC.C.Candelas(V1, K1), DC.C.Candelas(V2, K1), VLimitCount)
                CHU = GetRatio(DC.C.Candelas(V1, K2), DC.C.Candelas(V2, K2), VLimitCount)
                CandelaX = GetRatio(CHL, CHU, HLimitCount)
            End If
            ' Inverse-square cosine law: candela over the squared slant distance, times the cosine
            ' of the vertical angle. CA stays 0 when this block is skipped.
            CA = CandelaX / (MH ^ 2) * Cos(MHAngles / 57.32)
        End If

        GetFC = CA
        Exit Function

    End Function
#End Region

#End Region

    'Finds the maximum candela value between the 80 and 90 degree vertical angles
    Private Function FindCD_Max80to89Vert() As Single
        ' Scans every vertical in [80, 90) across all horizontal planes; the result is 0 when no
        ' such vertical exists or none is positive.
        Dim MaxCandela As Single
        Dim x As Integer, y As Integer
        For x = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(x) >= 80 And DC.C.Verticals(x) < 90 Then
                For y = 0 To DC.C.HorizontalCount - 1
                    If DC.C.Candelas(x, y) > MaxCandela Then MaxCandela = DC.C.Candelas(x, y)
                Next
            End If
        Next

        Return MaxCandela
    End Function

#Region "New IES LCS"

    ''' <summary>
    ''' Integrates candela over the whole sphere on a 2.5° horizontal by 1° vertical grid (144 × 180
    ''' cells), folding each cell's azimuth into the measured range by symmetry type, and sums cell
    ''' lumens into BUG bands split forward (azimuth below 90 or above 270) and back. Lamp lumens
    ''' left over after all bands become TL.
    ''' </summary>
    Public Sub CalculateLCSLumens()
        ' The flag is set first so the LCS getter will not start the calculation again.
        mLCSCalced = True
        'Linear calculation of LCS lumen values
        Dim LampPercent As Single

        Dim VHT, VLT, FLT, VFT, FMT, BMT, FHT, BLT, FVHT, BT As Single
        Dim UFT As Single = 0
        Dim UBkT As Single = 0

        VHT = 0
        VLT = 0
        FLT = 0
        VFT = 0
        FMT = 0
        BMT = 0
        FHT = 0
        BLT = 0
        FVHT = 0
        BT = 0

        Dim h, v As Integer

        ' These two step sizes set the grid resolution; halving HStepSize doubles HSteps and the
        ' cell count.
        Dim HStepSize As Single = 2.5 'Horizontal Degree Size
        Dim VStepSize As Single = 1 'Vertical Degree Size
        Dim HSteps As Single = 360 / HStepSize
        Dim VSteps As Single = 180 / VStepSize
        DC.ThrowDebugMessage("nzv", CStr(VSteps), "")
        Dim VerticalAngle, VerticalAngleStart, VerticalAngleStop _
            , HorizontalAngle, HorizontalAngleStart, HorizontalAngleStop _
            , ZoneT, VSurface As Single

        'check from zero to 360 because all symmetric cases are analyzed here 
        'Start with the vertical angles. For every vertical angle, do every horizontal angle
        For v = 1 To VSteps
            VerticalAngleStart = (v - 1) * VStepSize
            VerticalAngleStop = VerticalAngleStart + VStepSize
            VerticalAngle = (VerticalAngleStart + VerticalAngleStop) / 2
            ' Each cell's solid angle is the ring between its vertical edges split into HSteps
            ' equal parts. For the first row, 2π(1 - cos 1°)/144 ≈ 6.6e-6 steradian.
            VSurface = 2 * PI * (Cos(VerticalAngleStart * DTR) - Cos(VerticalAngleStop * DTR)) / HSteps

            For h = 1 To HSteps
                HorizontalAngleStart = (h - 1) * HStepSize
                HorizontalAngleStop = HorizontalAngleStart + HStepSize
                HorizontalAngle = (HorizontalAngleStart + HorizontalAngleStop) / 2
                Select Case DC.C.HorizontalType
                    Case Is = Enums.HorTypes.SinglePlane
                        ZoneT = DC.C.GetCAFromC(VerticalAngle, 0) * VSurface
                    ' QUAD_90 folds any azimuth into 0–90: 200 becomes 160, then 20.
                    Case Is = Enums.HorTypes.QUAD_90
                        Dim tm As Single = HorizontalAngle
                        If tm > 180 Then tm = 360 - tm
                        If tm > 90 Then tm = 180 - tm
                        Dim candela As Single = DC.C.GetCAFromC(VerticalAngle, tm)
                        ZoneT = (candela) * VSurface
                    ' BI_180 mirrors azimuths above 180 about 180: 200 becomes 160.
                    Case Is = Enums.HorTypes.BI_180
                        Dim tm As Single = HorizontalAngle
                        If tm > 180 Then tm = 360 - tm
                        Dim candela As Single = DC.C.GetCAFromC(VerticalAngle, tm)
                        If VerticalAngle > 90 Then
                            DC.ThrowDebugMessage("V:" & VerticalAngle, candela, tm)
                        End If
                        ZoneT = (candela) * VSurface
                    ' BI_270 reflects azimuths outside 90–270 about 180: 300 gives -120 and then
                    ' 240; 30 gives 150.
                    Case Is = Enums.HorTypes.BI_270
                        Dim tm As Single = HorizontalAngle
                        If tm > 270 Or tm < 90 Then tm = 180 - tm
                        If tm < 0 Then tm = 360 + tm
                        Dim candela As Single = DC.C.GetCAFromC(VerticalAngle, tm)
                        ZoneT = (candela) * VSurface
                    ' ASYM_360 uses the azimuth as it is; cell midpoints run from 1.25 to 358.75,
                    ' so none is negative.
                    Case Is = Enums.HorTypes.ASYM_360
                        Dim tm As Single = HorizontalAngle
                        If tm < 0 Then tm = 360 + tm
                        Dim candela As Single = DC.C.GetCAFromC(VerticalAngle, tm)
                        ZoneT = (candela) * VSurface
                End Select

                ' Downward bands by vertical angle are below 30, 30–60, 60–80 and 80–90; cells at
                ' 90° and above are uplight, split at 100 into low and high and also totalled
                ' forward and back.
                If VerticalAngle < 30 Then
                    If HorizontalAngle < 90 Or HorizontalAngle > 270 Then
                        FVHT += ZoneT
                    Else
                        BT += ZoneT
                    End If
                ElseIf VerticalAngle < 60 Then
                    If HorizontalAngle < 90 Or HorizontalAngle > 270 Then
                        FHT += ZoneT
                    Else
                        BLT += ZoneT
                    End If
                ElseIf VerticalAngle < 80 Then
                    If HorizontalAngle < 90 Or HorizontalAngle > 270 Then
                        FMT += ZoneT
                    Else
                        BMT += ZoneT
                    End If
                ElseIf VerticalAngle < 90 Then
                    If HorizontalAngle < 90 Or HorizontalAngle > 270 Then
                        FLT += ZoneT
                    Else
                        VFT += ZoneT
                    End If
                Else
                    If VerticalAngle < 100 Then '90 and 90-100
                        VLT += ZoneT
                    Else ' > 100
                        VHT += ZoneT
                    End If

                    If HorizontalAngle < 90 Or HorizontalAngle > 270 Then
                        UFT += ZoneT
                    Else
                        UBkT += ZoneT
                    End If
                End If
            Next
        Next

        ' Index table from the accumulators to the LCS fields: forward 0–30° ends in FL and back
        ' 0–30° in BL, 30–60° in FM and BM, 60–80° in FH and BH, 80–90° in FVH and BVH, 90–100° in
        ' UL and above 100° in UH.
        Dim LampLumens(10) As Single
        LampLumens(1) = VHT
        LampLumens(2) = VLT
        LampLumens(3) = FLT
        LampLumens(4) = VFT
        LampLumens(5) = FMT
        LampLumens(6) = BMT
        LampLumens(7) = FHT
        LampLumens(8) = BLT
        LampLumens(9) = FVHT
        LampLumens(10) = BT

        ' TL is the part of lamp lumens not assigned to any band, floored at 0 when the integrated
        ' bands exceed the lamp total.
        LampPercent = DC.LampLUTotal
        For v = 1 To 10
            LampPercent -= LampLumens(v)
        Next
        If LampPercent < 0 Then LampPercent = 0

        mLumenCS.TL = LampPercent
        mLumenCS.BL = LampLumens(10)
        mLumenCS.FL = LampLumens(9)
        mLumenCS.BM = LampLumens(8)
        mLumenCS.FM = LampLumens(7)
        mLumenCS.BH = LampLumens(6)
        mLumenCS.FH = LampLumens(5)
        mLumenCS.BVH = LampLumens(4)
        mLumenCS.FVH = LampLumens(3)
        mLumenCS.UL = LampLumens(2)
        mLumenCS.UH = LampLumens(1)
        mLumenCS.UForwardTotal = UFT
        mLumenCS.UBackTotal = UBkT

        ' Percentages come from GetPercent against lamp lumens, rounded to one decimal.
        mLumenCS.BLPercent = Round(GetPercent(mLumenCS.BL, DC.LampLUTotal), 1)
        mLumenCS.BMPercent = Round(GetPercent(mLumenCS.BM, DC.LampLUTotal), 1)
        mLumenCS.BHPercent = Round(GetPercent(mLumenCS.BH, DC.LampLUTotal), 1)
        mLumenCS.BVHPercent = Round(GetPercent(mLumenCS.BVH, DC.LampLUTotal), 1)

        mLumenCS.FLPercent = Round(GetPercent(mLumenCS.FL, DC.LampLUTotal), 1)
        mLumenCS.FMPercent = Round(GetPercent(mLumenCS.FM, DC.LampLUTotal), 1)
        mLumenCS.FHPercent = Round(GetPercent(mLumenCS.FH, DC.LampLUTotal), 1)
        mLumenCS.FVHPercent = Round(GetPercent(mLumenCS.FVH, DC.LampLUTotal), 1)

        mLumenCS.ULPercent = Round(GetPercent(mLumenCS.UL, DC.LampLUTotal), 1)
        mLumenCS.UHPercent = Round(GetPercent(mLumenCS.UH, DC.LampLUTotal), 1)

        mLumenCS.TLPercent = Round(GetPercent(mLumenCS.TL, DC.LampLUTotal), 1)

        'Find Max Percent - this is used for reporting
        Dim MaxLumens As Single = 0
        If (mLumenCS.BLPercent > MaxLumens) Then MaxLumens = mLumenCS.BLPercent
        If (mLumenCS.BMPercent > MaxLumens) Then MaxLumens = mLumenCS.BMPercent
        If (mLumenCS.BHPercent > MaxLumens) Then MaxLumens = mLumenCS.BHPercent
        If (mLumenCS.BVHPercent > MaxLumens) Then MaxLumens = mLumenCS.BVHPercent
        If (mLumenCS.FLPercent > MaxLumens) Then MaxLumens = mLumenCS.FLPercent
        If (mLumenCS.FMPercent > MaxLumens) Then MaxLumens = mLumenCS.FMPercent
        If (mLumenCS.FHPercent > MaxLumens) Then MaxLumens = mLumenCS.FHPercent
        If (mLumenCS.FVHPercent > MaxLumens) Then MaxLumens = mLumenCS.FVHPercent
        If (mLumenCS.ULPercent > MaxLumens) Then MaxLumens = mLumenCS.ULPercent
        If (mLumenCS.UHPercent > MaxLumens) Then MaxLumens = mLumenCS.UHPercent
        ' MaxPercent is the largest of the ten band percentages; TLPercent is not included.
        mLumenCS.MaxPercent = MaxLumens
    End Sub
#End Region


    ''' <summary>
    ''' Both road strings start empty and mLCSCalced False, so the first reads of LCS and of the
    ''' road-class properties trigger their calculations.
    ''' </summary>
    Public Sub New(ByVal MyDataclass As DataClass)
        DC = MyDataclass
        mLCSCalced = False
        mRoadAcross = ""
        mRoadAlong = ""
    End Sub
End Class
