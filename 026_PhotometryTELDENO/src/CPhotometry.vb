' Turns a candela grid, indexed by vertical angle then horizontal angle, into derived photometric
' figures. CalculatePhotometricWeb fills the web in DC.C, either by copying the raw C-type arrays
' held in DC or by passing B-type data to WebConversions. It then finds the peak, the quadrants
' present and the horizontal symmetry type, and calls CalculateLumenZones for the zonal, up and
' down lumen totals. The percent, efficiency and peak-string properties read those stored results,
' so they mean something only after that run. GetCAFromC interpolates a value at any angle pair,
' and Rotate uses it to turn the grid about the vertical axis. Average luminance and the RP-1
' label are built lazily on the first read of RP1String or AveLumValues, and each new web or zone
' calculation clears the flag so they are rebuilt.
Option Strict Off
Option Explicit On


Public Class CPhotometry
    Inherits BasePhotometry
#Region " A_ Public Members and Properties"
    ''' <summary>
    ''' Stays ASYM_360 until CalculatePhotometricWeb classifies the data by its last horizontal
    ''' angle.
    ''' </summary>
    Public HorizontalType As Enums.HorTypes = Enums.HorTypes.ASYM_360
    Public HorizontaltypeString As String
    ''' <summary>
    ''' Indexes into Horizontals and Verticals of the peak cell; the scan uses a strict
    ''' greater-than, so on a tie the first cell found in column order wins.
    ''' </summary>
    Public MaxCdHorIndex As Short
    Public MaxCdVertIndex As Short
    Public MaxCdValue As Single
    ''' <summary>
    ''' One flag per horizontal quadrant with a measured plane: 0 for angles below 90, 1 for above
    ''' 90 up to 180, 2 for above 180 up to 270, and 3 for above 270. A plane at exactly 90 sets no
    ''' flag.
    ''' </summary>
    Public Quadrants(3) As Boolean
    ''' <summary>
    ''' Nineteen 10-degree bins, indexes 0 to 18, filled by the midpoint of each slice in
    ''' CalculateLumenZones. Indexes 0 to 8 cover 0 to 90 degrees and count as down light; the rest
    ''' count as up light.
    ''' </summary>
    Public LumenZones(9 + 9) As Single 'From 0 - 10, 10 -20, ect.
    ''' <summary>
    ''' Thirty-seven 5-degree bins filled the same way; a slice whose midpoint falls past the last
    ''' bin is dropped instead of raising an error.
    ''' </summary>
    Public LumenZones_5Deg(9 + 9 + 18) As Single 'From 0 - 5, 5 -10, ect.
    Public LumenZoneTotal As Single
    Public LumensDown As Single
    Public LumensUp As Single
    ''' <summary>
    ''' Cache flag for CalculateAveLuminance; clearing it makes the next read of RP1String or
    ''' AveLumValues recalculate.
    ''' </summary>
    Protected m_IsAveLumCalced As Boolean = False
    Protected m_RP1String As String = ""

    ''' <summary>
    ''' Sized (VerticalCount, HorizontalCount) by CalculateAveLuminance and preset to -1, so a cell
    ''' left at -1 was never reached by the luminance loop.
    ''' </summary>
    Public m_AveLumValues(0, 0) As Single
    Public md_AverageIntensity() As Single
#End Region

    ''' <summary>
    ''' Shared data holder: it supplies the raw angle and candela arrays and lamp data, and the
    ''' calculated web is written into its C member.
    ''' </summary>
    Protected DC As DataClass
    ''' <summary>
    ''' When this is True, HasUpperHemisphereTested returns the cached value and does not rescan the
    ''' grid.
    ''' </summary>
    Protected didCalcHemispheres As Boolean = False
    Protected m_HasUpperHemisphereTested As Boolean

#Region " Construction Functions"

    Public Sub New(myDataClass As DataClass)
        DC = myDataClass
        m_IsAveLumCalced = False
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies array fields by reference, so the clone and the original share
    ''' Candelas and the other arrays, and an in-place change such as Rotate shows up in both.
    ''' </summary>
    Public Overridable Function Clone() As Object
        Return Me.MemberwiseClone
    End Function

#End Region

#Region " Properties"
    Public ReadOnly Property IsAvailable() As Boolean
        Get
            ' Length counts every element of the grid, so a grid with only one candela value is
            ' reported as unavailable.
            Return Candelas.Length > 1
        End Get
    End Property

    Public ReadOnly Property HasDownlight() As Boolean
        Get
            ' True when more than 1% of the zonal lumens fall in the 0 to 90 degree zones.
            Return LumensDown / LumenZoneTotal > 0.01
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Beam() As Single
        Get
            ' Beam threshold is half the peak and the field threshold a tenth: a 70000 cd peak
            ' gives 35000 cd and 7000 cd.
            Return MaxCdValue * 0.5
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Field() As Single
        Get
            Return MaxCdValue * 0.1
        End Get
    End Property

    Public ReadOnly Property TotalZonalLumens() As Single
        Get
            ' Sums the bins straight from LumenZones, while LumenZoneTotal is a total stored
            ' during CalculateLumenZones.
            Dim i As Integer
            Dim sum As Single

            For i = 0 To LumenZones.Length - 1
                sum = sum + LumenZones(i)
            Next
            Return sum
        End Get
    End Property

    Public ReadOnly Property LumensDownPercent() As Single
        Get
            ' Gives a percentage of the lamp lumens and returns 0 when no positive lamp total is
            ' set.
            Return IIf(DC.LampLUTotal > 0, GetPercent(LumensDown, DC.LampLUTotal), 0)
        End Get
    End Property

    Public ReadOnly Property LumensUpPercent() As Single
        Get
            Return IIf(DC.LampLUTotal > 0, GetPercent(LumensUp, DC.LampLUTotal), 0)
        End Get
    End Property

    Public ReadOnly Property EfficiencyTotal() As Single
        Get
            ' Down and up percentages are added and then passed to ToPrettyNumber with 2 as its
            ' second argument.
            Return ToPrettyNumber(LumensDownPercent + LumensUpPercent, 2)
        End Get
    End Property

    Public ReadOnly Property Efficacy() As Single
        Get
            ' Lumens per input watt; for example, 5000 lm over 50 W gives 100.
            Return LumenZoneTotal / DC.InputWattage
        End Get
    End Property

    Public ReadOnly Property MaxCdString() As String
        Get
            Return ToPrettyNumber(MaxCdValue, 1) & " at Horizontal: " & Horizontals(MaxCdHorIndex) & "°, Vertical: " & Verticals(MaxCdVertIndex) & "°"
        End Get
    End Property

    Public ReadOnly Property MaxCdShortString() As String
        Get
            ' CInt rounds the peak to the nearest integer before it is formatted, so 1234.6 cd is
            ' shown as 1235Cd.
            Return CInt(MaxCdValue) & "Cd at H: " & Horizontals(MaxCdHorIndex) & "°, V: " & Verticals(MaxCdVertIndex) & "°"
        End Get
    End Property

    Public ReadOnly Property MaxCdHorizontalAngle() As Single
        Get
            Return Horizontals(MaxCdHorIndex)
        End Get
    End Property

    Public ReadOnly Property MaxCdVerticalAngle() As Single
        Get
            Return Verticals(MaxCdVertIndex)
        End Get
    End Property

    Public ReadOnly Property HasUpperHemisphereTested() As Boolean
        Get
            ' Outcome depends on the last vertical angle. At exactly 90, the result is False if
            ' any plane has a positive value there and True if all are zero. Above 90 the result
            ' is True. Below 90 the stored field is returned unchanged, which is False unless it
            ' was set earlier.
            If didCalcHemispheres Then Return m_HasUpperHemisphereTested

            If Verticals(VerticalCount - 1) = 90 Then
                For i As Integer = 0 To HorizontalCount - 1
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
        End Get
    End Property

    Public ReadOnly Property RP1String() As String
        Get
            ' CalculateAveLuminance sets the flag before it reads this property, so the call
            ' inside it does not recurse.
            If m_IsAveLumCalced = False Then CalculateAveLuminance()
            Return m_RP1String
        End Get
    End Property

    Public ReadOnly Property AveLumValues() As Single(,)
        Get
            If m_IsAveLumCalced = False Then CalculateAveLuminance()
            Return m_AveLumValues
        End Get
    End Property

#End Region

#Region " Public Functions"

    ''' <summary>
    ''' Resamples each horizontal plane at its angle plus Angle, wrapping once past 360: with Angle
    ''' 90, the plane at 300 takes the values found at 390 - 360 = 30, and the plane at 0 takes
    ''' those at 90.
    ''' </summary>
    Public Sub Rotate(ByVal Angle As Single)
        'Rotate the horizontal angles
        Dim i As Integer
        Dim j As Integer
        ' All new values go into this buffer first, so every interpolation reads the unrotated
        ' grid; writing into Candelas during the first loop would mix rotated and original cells.
        Dim NewCandelas(VerticalCount, HorizontalCount) As Single
        Dim a As Single

        For i = 0 To HorizontalCount - 1
            'calculate new angle
            a = Horizontals(i)
            a = Horizontals(i) + Angle
            If a > 360 Then a = a - 360
            For j = 0 To VerticalCount - 1
                'get candela value for old angle and vertical angle
                NewCandelas(j, i) = GetCAFromC(Verticals(j), a)
            Next
        Next
        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                Candelas(j, i) = NewCandelas(j, i)
            Next
        Next
    End Sub

    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        Dim i As Integer

        For i = 0 To HorizontalCount - 1
            If Horizontals(i) = Angle Then Return i
        Next
        Return -1
    End Function

    Public Function GetVerticalIndex(ByVal Angle As Single) As Integer
        Dim i As Integer

        For i = 0 To VerticalCount - 1
            If Verticals(i) = Angle Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Interpolates between the four grid cells around (v, h), with Candelas indexed (vertical,
    ''' horizontal). Both arguments are ByRef, and for a single-plane grid h is overwritten in the
    ''' caller with Horizontals(0).
    ''' </summary>
    Public Function GetCAFromC(ByRef v As Single, ByRef h As Single) As Single
        'This function returns the candela value for vertical angle v and horizontal angle h
        Dim hEnd As Single
        Dim hStart As Single
        Dim vEnd As Single
        Dim vStart As Single
        Dim ra As Single 'ratio for vertical angle value
        Dim iPrev As Short
        Dim iNext As Short
        Dim jPrev As Short
        Dim jNext As Short
        Dim VertEqual As Short
        Dim HorEqual As Short
        Dim ll As Single 'lower lower ratio
        Dim lu As Single 'lower upper ratio
        Dim ul As Single
        Dim uu As Single
        Dim vr As Single
        Dim hr As Single
        Dim i As Short
        Dim j As Short
        'Get actual vertical and horizontal start and end angles as well as
        'corresponding indexes. Also the ratio between
        'find value for vertical angle
        If v > Verticals(VerticalCount - 1) Then 'outside of zone.
            ' Angles beyond the last measured vertical angle have no data and give 0.
            Return 0
        End If
        ' Stops at the first pair that either matches v exactly or brackets it. An exact match
        ' sets vr to 1 and leaves iPrev on the matching index; a bracket gives the fraction along
        ' the pair, so v = 25 between 20 and 30 gives vr = 0.5.
        For i = 1 To VerticalCount - 1
            iPrev = i - 1
            iNext = i
            If Verticals(iPrev) = v Then
                vStart = Verticals(iPrev)
                vEnd = vStart
                vr = 1
                Exit For
            End If
            If Verticals(iNext) = v Then
                iPrev = iNext
                vStart = Verticals(iPrev)
                vEnd = vStart
                vr = 1
                Exit For
            End If
            If Verticals(iPrev) < v And Verticals(iNext) > v Then
                vStart = Verticals(iPrev)
                vEnd = Verticals(iNext)
                vr = (v - vStart) / (vEnd - vStart)
                Exit For
            End If
        Next i
        'find value for horizontal angle
        'set no value in case first if is false
        hr = -1 'Setting to value.
        ' With one plane, that plane stands for every azimuth, so only the vertical direction is
        ' interpolated.
        If HorizontalCount = 1 Then
            h = Horizontals(0)
            hr = 1
        Else
            For j = 1 To HorizontalCount - 1
                jPrev = j - 1
                jNext = j
                If Horizontals(jPrev) = h Then
                    hStart = Horizontals(jPrev)
                    hEnd = hStart
                    hr = 1
                    Exit For
                End If
                If Horizontals(jNext) = h Then
                    jPrev = jNext
                    hStart = Horizontals(jPrev)
                    hEnd = hStart
                    hr = 1
                    Exit For
                End If
                ' If h lies past the last angle and that angle is above 270, h is bridged back to
                ' column 0 across 360: with a last angle of 350 and h = 355, hr = 5 / 10 = 0.5
                ' between the last column and column 0.
                If Horizontals(jPrev) < h And Horizontals(jNext) > h Then
                    hStart = Horizontals(jPrev)
                    hEnd = Horizontals(jNext)
                    hr = (h - hStart) / (hEnd - hStart)
                    Exit For
                ElseIf j = HorizontalCount - 1 And Horizontals(j) > 270 Then
                    'Go to 0 for asymmetrical
                    hr = (h - Horizontals(j)) / (360 - Horizontals(j))
                    jPrev = j
                    jNext = 0
                    Exit For
                End If
            Next j
        End If

        'First case
        If vr = 1 And hr = 1 Then
            Return Candelas(iPrev, jPrev)
        ElseIf vr <> 1 And hr = 1 Then
            'Going from 0 to vend value (ll to lu)
            ll = Candelas(iPrev, jPrev)
            lu = Candelas(iNext, jPrev)
            Return GetRatio_03(ll, lu, vr)
        ElseIf vr = 1 And hr <> 1 Then
            'Cd value from horizontal start to hend (ll to ul)
            ll = Candelas(iPrev, jPrev)
            ul = Candelas(iPrev, jNext)
            Return GetRatio_03(ll, ul, hr)
        Else
            ll = Candelas(iPrev, jPrev)
            lu = Candelas(iNext, jPrev)
            ul = GetRatio_03(ll, lu, vr)
            ll = Candelas(iPrev, jNext)
            lu = Candelas(iNext, jNext)
            uu = GetRatio_03(ll, lu, vr)
            Return GetRatio_03(ul, uu, hr)
        End If
    End Function

    ''' <summary>
    ''' Builds the web in DC.C from DC's raw arrays, then derives the peak, quadrants, type and
    ''' lumen zones. It returns False when the resulting grid is not available, and throws when
    ''' either angle count is zero.
    ''' </summary>
    Public Function CalculatePhotometricWeb() As Boolean
        Dim i As Short
        Dim j As Short

        ' Any earlier luminance results belong to the old grid, so they are marked stale before
        ' the grid is replaced.
        m_IsAveLumCalced = False
        If DC.lVertNum = 0 Or DC.lHorNum = 0 Then Throw New Exception("Cannot calculate, no angles defined.")

        If DC.PhotometryType = Enums.PhotometryType.Ctype Then
            'Structure
            DC.C.HorizontalCount = DC.lHorNum
            DC.C.VerticalCount = DC.lVertNum
            ReDim DC.C.Horizontals(DC.C.HorizontalCount - 1)
            For i = 0 To DC.lHorNum - 1
                DC.C.Horizontals(i) = DC.lhorA(i)
            Next
            Dim prevVert As Single
            prevVert = 0
            ReDim DC.C.Verticals(DC.C.VerticalCount - 1)
            For j = 0 To DC.lVertNum - 1
                DC.C.Verticals(j) = DC.lVertA(j)
                prevVert = DC.C.Verticals(j)
            Next
            'Candela array
            ReDim DC.C.Candelas(DC.C.VerticalCount - 1, DC.C.HorizontalCount - 1)
            For i = 0 To DC.C.HorizontalCount - 1
                For j = 0 To DC.C.VerticalCount - 1
                    ' lData is read with the vertical index first, the same layout as Candelas.
                    DC.C.Candelas(j, i) = DC.lData(j, i)
                Next
            Next i
            'Set symmetry
            If DC.C.Horizontals(DC.C.HorizontalCount - 1) = 90 Or DC.C.HorizontalCount = 1 Then
                DC.Symmetry = Enums.Symmetry.QuadSymmetrical
            ElseIf DC.C.Horizontals(DC.C.HorizontalCount - 1) = 180 Then
                DC.Symmetry = Enums.Symmetry.Symmetrical
            Else
                DC.Symmetry = Enums.Symmetry.UnSymmetrical
            End If
        Else
            'BType
            Dim web As WebConversions = New WebConversions(DC)
            web.CovertBtoC()
        End If


        'Get max candela info, total lumen zones and quadrants
        If Not DC.C.IsAvailable Then Return False
        ' The peak is reset to 0 before the scan, so an all-zero or all-negative grid keeps 0 and
        ' leaves both peak indexes as they were.
        DC.C.MaxCdValue = 0
        For i = 0 To DC.C.HorizontalCount - 1
            For j = 0 To DC.C.VerticalCount - 1
                If DC.C.Candelas(j, i) > DC.C.MaxCdValue Then
                    DC.C.MaxCdValue = DC.C.Candelas(j, i)
                    DC.C.MaxCdHorIndex = i
                    DC.C.MaxCdVertIndex = j
                End If
            Next
            If DC.C.Horizontals(i) > 270 Then
                DC.C.Quadrants(3) = True
            ElseIf DC.C.Horizontals(i) > 180 Then
                DC.C.Quadrants(2) = True
            ElseIf DC.C.Horizontals(i) > 90 Then
                DC.C.Quadrants(1) = True
            ElseIf DC.C.Horizontals(i) < 90 Then
                DC.C.Quadrants(0) = True
            End If
        Next i

        ' The last horizontal angle, turned into a string, is matched against the numeric cases: a
        ' grid of planes 0, 22.5, 45, 67.5 and 90 ends at 90 and becomes QUAD_90. A grid with one
        ' plane at another angle is SinglePlane; any other ending leaves the type unchanged.
        Select Case CStr(DC.C.Horizontals(DC.C.HorizontalCount - 1))
            Case 0
                DC.C.HorizontalType = Enums.HorTypes.SinglePlane
                DC.C.HorizontaltypeString = "Single Plane Ellipse"
            Case 90 'Quad Symmetric
                DC.C.HorizontalType = Enums.HorTypes.QUAD_90
                DC.C.HorizontaltypeString = "Quadralaterally Symmetric (0-90)"
            Case 180 'Bi symmetric
                DC.C.HorizontalType = Enums.HorTypes.BI_180
                DC.C.HorizontaltypeString = "Bilaterally Symmetric (0-180)"
            Case 270 'Bi symmetric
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

        ' Zones must come first because, for absolute photometry, the lamp's rated and total
        ' lumens are taken from the zonal total just below.
        Call CalculateLumenZones() 'Must come before todowright calc
        If DC.IsAbsolutePhotometry = True Then
            DC.LampRatedLU = DC.C.LumenZoneTotal
            DC.LampLUTotal = DC.LampRatedLU
        End If
        ' Outdoor is created last, after the zone totals and lamp lumens have been stored.
        DC.OutDoor = New Outdoor(DC)
        Return True
    End Function

    ''' <summary>
    ''' Works in two passes. The first averages each vertical angle over the horizontal planes. The
    ''' second turns each averaged row into lumens over its vertical band and spreads those lumens
    ''' into 10-degree and 5-degree bins.
    ''' </summary>
    Private Sub CalculateLumenZones()
        Dim ThetaLo As Single
        Dim ThetaHi As Single
        Dim PhiLo As Single
        Dim PhiHi As Single
        Dim PhiK As Single
        Dim CK As Single
        Dim ZoneK_C As Single
        Dim Index As Single
        Dim Index_5 As Single
        Dim a As Single
        Dim b As Single
        Dim gg As Single
        Dim ad_Average(VerticalCount) As Single
        Dim g As Single
        Dim h As Single
        Dim w As Single
        Dim wSum As Single
        Dim i As Integer
        Dim j As Integer

        m_IsAveLumCalced = False
        ' Both bin arrays are reallocated empty, so each run starts from zero and does not add to
        ' the previous totals.
        ReDim LumenZones(18)
        ReDim LumenZones_5Deg(36)
        'Initial values

        a = 0 : b = 0 : gg = 0
        'Calculate Average Luminance
        For i = 0 To VerticalCount - 1
            wSum = 0
            ad_Average(i) = 0
            If HorizontalCount > 1 Then
                For j = 0 To HorizontalCount - 1
                    ' Each plane's weight is the width of the azimuth span it stands for, running
                    ' from halfway to its neighbours and clipped at the first and last angles.
                    ' Planes 0, 45 and 90 get weights 22.5, 45 and 22.5, with a sum of 90.
                    If j = 0 Then
                        'calculate weight and average first to last
                        'calculated weight from the horizontals
                        g = Horizontals(j)
                        h = (Horizontals(j) + Horizontals(j + 1)) / 2
                    ElseIf j = HorizontalCount - 1 Then
                        g = (Horizontals(HorizontalCount - 2) + Horizontals(j)) / 2
                        h = Horizontals(j)
                    Else
                        g = (Horizontals(j - 1) + Horizontals(j)) / 2
                        h = (Horizontals(j) + Horizontals(j + 1)) / 2
                    End If
                    w = h - g
                    wSum = wSum + w
                    'Average on different planes
                    If Candelas(i, j) > 0 Then ad_Average(i) = ad_Average(i) + Candelas(i, j) * w
                Next j
                'Divide by vangle sum of weights to get average at that vertical angle.
                ad_Average(i) = ad_Average(i) / wSum
            Else
                ' A single plane is its own average at each vertical angle.
                ad_Average(i) = Candelas(i, 0)
            End If
        Next i

        'Calculate the zonal luminances
        For i = 0 To VerticalCount - 1
            ' The vertical band for each row runs between the midpoints to its neighbours, clipped
            ' at the end angles: for verticals 0, 5 and 10, row 0 covers 0 to 2.5 and row 1 covers
            ' 2.5 to 7.5.
            If i = 0 Then
                'calculate weight and average first to last
                'calculated weight from the verticals
                g = Verticals(i)
                h = (Verticals(i) + Verticals(i + 1)) / 2
            ElseIf i = VerticalCount - 1 Then
                g = (Verticals(VerticalCount - 2) + Verticals(i)) / 2
                h = Verticals(i)
            Else
                g = (Verticals(i - 1) + Verticals(i)) / 2
                h = (Verticals(i) + Verticals(i + 1)) / 2
            End If
            ' 2π(cos g - cos h) is the solid angle of the band, and multiplying it by the row's
            ' average intensity gives the band's lumens.
            CK = CSng(6.283185307179586 * (Math.Cos(g * DTR) - Math.Cos(h * DTR))) * ad_Average(i)
            'calculate totals for G and B beam to determine direct beting percentage
            a = a + CK
            If h <= 90 Then
                b = b + CK
            Else
                ' A band that crosses 90 degrees is split in proportion: a band from 85 to 95 puts
                ' half its lumens in b and half in gg.
                If g >= 90 Then
                    gg = gg + CK
                Else
                    PhiK = (90 - g) / (h - g)
                    b = b + (PhiK * CK)
                    gg = gg + ((1 - PhiK) * CK)
                End If
            End If
            'zonal lumen calc
            'now for the actual (should go from 0 to 90 total) should also = 90
            PhiK = (h - g) / 100
            For j = 1 To 100
                ThetaLo = g + (j - 1) * PhiK
                ThetaHi = ThetaLo + PhiK
                CK = CSng(6.283185307179586 * (Math.Cos(ThetaLo * DTR) - Math.Cos(ThetaHi * DTR))) * ad_Average(i)
                ZoneK_C = (ThetaLo + ThetaHi) / 2
                Index = Int(ZoneK_C / 10)
                Try
                    LumenZones(Index) = LumenZones(Index) + CK
                Catch ex As Exception
                    ' A midpoint at or beyond 190 degrees has no 10-degree bin and stops the
                    ' calculation with this message.
                    Throw New Exception("Index out of bounds. Cd array passed 180 deg.")
                End Try
                Index_5 = Int(ZoneK_C / 5)
                Try
                    LumenZones_5Deg(Index_5) = LumenZones_5Deg(Index_5) + CK
                Catch ex As Exception
                    'Index out of bounds...
                End Try
            Next j
        Next i

        'Calculate the sum for the zones
        LumenZoneTotal = 0 : LumensDown = 0 : LumensUp = 0
        ' The zone sums are added into the DC.C instance: bins 0 to 8 (0 to 90 degrees) make the
        ' down lumens and bins 9 to 18 make the up lumens.
        For i = 0 To 18
            DC.C.LumenZoneTotal = DC.C.LumenZoneTotal + DC.C.LumenZones(i)
        Next i
        For i = 0 To 8
            DC.C.LumensDown = DC.C.LumensDown + DC.C.LumenZones(i)
        Next i
        For i = 9 To 18
            DC.C.LumensUp = DC.C.LumensUp + DC.C.LumenZones(i)
        Next i
    End Sub

    ''' <summary>
    ''' Adds whole bins whose start angle is below HighestAngle, so 60 sums bins 0 to 5 and 65 also
    ''' includes the full 60 to 70 bin.
    ''' </summary>
    Public Function GetLumenSumFrom0To(ByVal HighestAngle As Single) As Single
        Dim Sum As Single
        Dim i As Integer

        Sum = 0
        For i = 0 To LumenZones.Length - 1
            If i * 10 >= HighestAngle Then Exit For
            Sum += LumenZones(i)
        Next
        Return Sum
    End Function

    ''' <summary>
    ''' Adds bins whose start angle lies in [LowestAngle, HighestAngle); the range 90 to 180 sums
    ''' bins 9 to 17.
    ''' </summary>
    Public Function GetLumenSumFromTo(ByVal LowestAngle As Single, ByVal HighestAngle As Single) As Single
        Dim Sum As Single
        Dim i As Integer
        Dim CurrentAngle As Single

        Sum = 0
        For i = 0 To LumenZones.Length - 1
            CurrentAngle = i * 10
            If CurrentAngle >= LowestAngle AndAlso CurrentAngle < HighestAngle Then Sum += LumenZones(i)
        Next
        Return Sum
    End Function

    Public Function GetLumenPercentSumFromTo(ByVal LowestAngle As Single, ByVal HighestAngle As Single) As Single
        Return GetPercent(GetLumenSumFromTo(LowestAngle, HighestAngle), DC.LampLUTotal)
    End Function

#End Region

#Region " Private Functions"

    ''' <summary>
    ''' Solid angle of the band between two vertical angles, 2π(cos small - cos large), with the
    ''' angles divided by Radian before the cosine.
    ''' </summary>
    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single
        'Calculates a K_c when given a VertLarge and a VertSmall
        Return 6.283185307179586 * (System.Math.Cos(VertSmall / Radian) - System.Math.Cos(VertLarge / Radian))
    End Function

    ''' <summary>
    ''' Works out, for the chosen opening shape, the opening's own area from DC's width, length and
    ''' height, and returns that area. Sphere leaves it at 0, and PointSource or an unknown type
    ''' exits with the default 0.
    ''' </summary>
    Public Function GetLuminousArea(ByVal HAngle As Single, ByVal VAngle As Single) As Single
        Dim LuminousArea As Single
        Dim ProjectedArea As Single
        Dim a As Single
        Dim b As Single
        Dim w As Single
        Dim c As Single
        'luminous area
        'width and length values
        Dim tempDouble03 As Single = 1 '10.76 or 1, call constant
        a = DC.LuminousWidth * tempDouble03
        b = DC.LuminousLength * tempDouble03
        c = DC.LuminousHeight * tempDouble03
        'calc width value for each angle as well
        Select Case DC.LuminousOpeningType
            Case Enums.LuminousOpeningTypes.Rectangular
                ' Rectangle width seen from azimuth HAngle: a 0.6 by 1.2 opening shows 0.6 at 0
                ' degrees and 1.2 at 90 degrees.
                w = a * Math.Abs(Math.Cos(HAngle * DTR)) + b * Math.Abs(Math.Sin(HAngle * DTR))
                LuminousArea = a * b
                ProjectedArea = LuminousArea * Math.Cos(VAngle * DTR) + c * w * Math.Sin(VAngle * DTR)
            Case Enums.LuminousOpeningTypes.Circular
                LuminousArea = Math.PI * (a / 2) ^ 2
                ProjectedArea = LuminousArea * Math.Cos(VAngle * DTR) + Math.Abs(c * a * Math.Sin(VAngle * DTR))
            Case Enums.LuminousOpeningTypes.Ellipse, Enums.LuminousOpeningTypes.Ellipse0_180
                w = a + ((b - a) * Math.Abs(Math.Sin(HAngle * DTR)))
                LuminousArea = Math.PI * a * b / 4
                ProjectedArea = LuminousArea * Math.Cos(VAngle * DTR) + c * w * Math.Sin(VAngle * DTR)
            Case Enums.LuminousOpeningTypes.Ellipse90_270
                w = b + ((a - b) * Math.Abs(Math.Cos(HAngle * DTR)))
                LuminousArea = Math.PI * a * b / 4
                ProjectedArea = LuminousArea * Math.Cos(VAngle * DTR) + c * w * Math.Sin(VAngle * DTR)
            Case Enums.LuminousOpeningTypes.Sphere
                ProjectedArea = Math.PI * (a / 2) ^ 2
            Case Enums.LuminousOpeningTypes.VerticalCylinder
                LuminousArea = Math.PI * (a / 2) ^ 2
                ProjectedArea = LuminousArea * Math.Cos(VAngle * DTR) + Math.Abs(c * a * Math.Sin(VAngle * DTR))
            Case Enums.LuminousOpeningTypes.PointSource
                Exit Function
            Case Else
                Exit Function
        End Select
        Return LuminousArea
    End Function

#End Region

#Region " Asbuilt Functions"

    ''' <summary>
    ''' Calculates the Average Luminance and RP1 typing
    ''' </summary>
    ''' <remarks>
    ''' Uses values:
    ''' LuminousWidth, LuminousHeight, LuminousLength, LuminousOpeningType, Verticals, Horizontals, HorizontalCount, VerticalCount, HasDownLight, UOM, Candelas
    ''' Return values:
    ''' AveLumValues, RP1String
    ''' </remarks>
    Private Function CalculateAveLuminance() As Boolean
        'This function is used to calculate Average Luminance and RP-1 type
        Dim i As Integer
        Dim j As Integer
        Dim ProjectedArea As Single
        Dim m_Width As Single
        Dim m_Length As Single
        Dim m_Height As Single
        Dim a_Width As Single
        Dim b_Length As Single
        Dim c_Height As Single
        Dim w As Single
        Dim l As Single
        Dim tempDouble03 As Single = 1
        Dim tempDouble As Single = 1

        ' The flag is set first because the RP-1 tests below read the RP1String and AveLumValues
        ' properties, which would otherwise call this method again.
        m_IsAveLumCalced = True
        ReDim m_AveLumValues(VerticalCount, HorizontalCount)
        ' Starts at the most lenient label, and the angle tests below can only move it to
        ' YES-NORMAL USE or NON-CONFORMING.
        m_RP1String = "YES-INTENSIVE USE"
        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                m_AveLumValues(j, i) = -1
            Next j
        Next i
        'Calculate average luminance
        If DC.UOM = Enums.DistanceTypes.Feet Then tempDouble03 = 0.3048
        If DC.UOM = Enums.DistanceTypes.Meters Then tempDouble = 10.76
        m_Width = DC.LuminousWidth * tempDouble03
        b_Length = DC.LuminousLength * tempDouble03
        c_Height = DC.LuminousHeight * tempDouble03

        ' With no significant down light there is nothing to rate; every value stays -1 and the
        ' label is N/A.
        If HasDownlight = False Then
            m_RP1String = "N/A"
            Exit Function
        End If
        For i = 0 To HorizontalCount - 1
            For j = 0 To VerticalCount - 1
                Select Case DC.LuminousOpeningType
                    ' Point sources and unknown shapes stop at the first cell, so the whole array
                    ' stays -1 and the label is N/A.
                    Case Enums.LuminousOpeningTypes.PointSource
                        m_RP1String = "N/A"
                        Exit Function
                    Case Enums.LuminousOpeningTypes.Rectangular
                        w = m_Width * Math.Abs(Math.Cos(Horizontals(i) * DTR)) + b_Length * Math.Abs(Math.Sin(Horizontals(i) * DTR))
                        ' Projected area is the flat opening times cos(v) plus the side face
                        ' (height times the width seen from this azimuth) times sin(v); a 0.6 by
                        ' 1.2 opening with 0.1 height is 0.72 at v = 0.
                        ProjectedArea = m_Width * b_Length * Math.Cos(Verticals(j) * DTR) + c_Height * w * Math.Sin(Verticals(j) * DTR)
                    Case Enums.LuminousOpeningTypes.Circular
                        ProjectedArea = (CSng(Math.PI * (m_Width / 2) ^ 2) * Math.Cos(Verticals(j) * DTR)) + Math.Abs(c_Height * m_Width * Math.Sin(Verticals(j) * DTR))
                    Case Enums.LuminousOpeningTypes.Ellipse, Enums.LuminousOpeningTypes.Ellipse0_180
                        w = m_Width + (b_Length - m_Width) * Math.Abs(Math.Sin(Horizontals(i) * DTR))
                        ProjectedArea = (CSng(Math.PI * m_Width * b_Length / 4) * Math.Cos(Verticals(j) * DTR)) + c_Height * w * Math.Sin(Verticals(j) * DTR)
                    Case Enums.LuminousOpeningTypes.Ellipse90_270
                        l = b_Length + (m_Width - b_Length) * Math.Abs(Math.Cos(Horizontals(i) * DTR))
                        ProjectedArea = (CSng(Math.PI * m_Width * b_Length / 4) * Math.Cos(Verticals(j) * DTR)) + c_Height * l * Math.Sin(Verticals(j) * DTR)
                    Case Enums.LuminousOpeningTypes.Sphere
                        ProjectedArea = Math.PI * (m_Width / 2) ^ 2
                    Case Enums.LuminousOpeningTypes.VerticalCylinder
                        ProjectedArea = (CSng(Math.PI * (m_Width / 2) ^ 2) * Math.Cos(Verticals(j) * DTR)) + Math.Abs(c_Height * m_Width * Math.Sin(Verticals(j) * DTR))
                    Case Else
                        m_RP1String = "N/A"
                        Exit Function
                End Select
                ' Luminance is candela divided by projected area, and a non-positive area gives 0
                ' instead of a division.
                If ProjectedArea > 0 Then
                    m_AveLumValues(j, i) = Candelas(j, i) / ProjectedArea * tempDouble
                Else
                    m_AveLumValues(j, i) = 0
                End If
                ' The tests match only grid angles of exactly 55, 65, 75 and 85 to 90. Each
                ' downgrade to YES-NORMAL USE is skipped once the label reads NON-CONFORMING, so
                ' that label stays for the rest of the loop. A value of 900 at 65 degrees first
                ' sets YES-NORMAL USE and then NON-CONFORMING.
                If Verticals(j) = 55 AndAlso (m_AveLumValues(j, i) > 850 And RP1String <> "NON-CONFORMING") Then m_RP1String = "YES-NORMAL USE"
                If Verticals(j) = 65 Then
                    If m_AveLumValues(j, i) > 350 And RP1String <> "NON-CONFORMING" Then m_RP1String = "YES-NORMAL USE"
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
                If Verticals(j) >= 85 And Verticals(j) <= 90 Then
                    If m_AveLumValues(j, i) > 175 Then
                        m_RP1String = "NON-CONFORMING"
                    End If
                End If
            Next j
        Next i
        ' Only a full pass returns True; the early exits return the default False.
        Return True
    End Function


    ''' <summary>
    ''' Calculate Average Intensity per vertical angle, for horizontal angles starting at 0 or 90.
    ''' </summary>
    ''' <remarks>
    ''' Uses values:
    ''' Horizontals, HorizontalCount, Candelas, VerticalCount
    ''' Return values:
    ''' md_AverageIntensity
    ''' </remarks>
    Public Sub CalcAverageIntensity()
        ' Averages candela across the horizontal span at each vertical angle. Each plane is
        ' weighted by the azimuth it covers, and the weighted sum is divided by the span width c.
        Dim g, h As Single
        Dim i, j As Long
        Dim temp As Double
        Dim c As Single
        ReDim md_AverageIntensity(VerticalCount - 1)

        ' The weighting assumes the data start at 0 or 90 degrees, so any other first angle throws
        ' before anything is filled.
        If Horizontals(0) <> 0 And Horizontals(0) <> 90 Then
            Throw New Exception("CalcAverageIntensity: assumes starting angle 0 or 90 deg.")
        End If

        'Various cases
        'Starting at 0
        If HorizontalCount = 1 Then
            For i = 0 To VerticalCount - 1
                md_AverageIntensity(i) = Candelas(i, 0)
            Next i
            Exit Sub
        End If
        For i = 0 To VerticalCount - 1
            ' In half-span and quadrant data each end plane gets half of its single interval. For
            ' planes 0, 45 and 90, the ends weigh 22.5 each and the middle weighs 45; the total of
            ' 90 matches c.
            If Horizontals(HorizontalCount - 1) = 90 Then
                h = (Horizontals(1) - Horizontals(0)) / 2
                temp = Candelas(i, 0) * h
                h = (Horizontals(HorizontalCount - 1) - Horizontals(HorizontalCount - 2)) / 2
                temp = temp + (Candelas(i, HorizontalCount - 1)) * h
                c = 90
            ElseIf Horizontals(HorizontalCount - 1) = 180 Then
                h = (Horizontals(1) - Horizontals(0)) / 2
                temp = Candelas(i, 0) * h
                h = (Horizontals(HorizontalCount - 1) - Horizontals(HorizontalCount - 2)) / 2
                temp = temp + (Candelas(i, HorizontalCount - 1)) * h
                c = 180
            ElseIf Horizontals(0) = 90 And Horizontals(HorizontalCount - 1) = 270 Then
                h = (Horizontals(1) - Horizontals(0)) / 2
                temp = Candelas(i, 0) * h
                h = (Horizontals(HorizontalCount - 1) - Horizontals(HorizontalCount - 2)) / 2
                temp = temp + (Candelas(i, HorizontalCount - 1)) * h
                c = 180
            Else
                ' Full-circle data: the gap from the last angle round to 360 plus the first angle
                ' is split between column 0 and the last column, each also taking half of its
                ' inner interval. Angles 0 to 350 in steps of 10 give 10 here.
                h = (360 - Horizontals(HorizontalCount - 1) + Horizontals(1)) / 2
                temp = Candelas(i, 0) * h
                h = (360 + Horizontals(0) - Horizontals(HorizontalCount - 2)) / 2
                temp = temp + (Candelas(i, HorizontalCount - 1)) * h
                c = 360
            End If
            ' Interior planes weigh half the distance between their neighbours, so the weights
            ' together add up to the span c.
            For j = 1 To HorizontalCount - 2
                h = (Horizontals(j + 1) - Horizontals(j - 1)) / 2
                temp = temp + (Candelas(i, j)) * h
            Next j
            temp = temp / c
            md_AverageIntensity(i) = temp
        Next i
    End Sub

#End Region

End Class
