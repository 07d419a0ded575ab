''' <summary>
''' Builds and analyses a type B candela grid, stored as rows of vertical angles by columns of
''' horizontal angles, together with the results derived from it: peak, beam and field spreads,
''' zonal lumens and symmetry flags. CalculatePhotometricWeb fills DC.B from the raw arrays held by
''' the DataClass passed to the constructor, mirroring half or quarter type B data or handing type C
''' data to WebConversions. It then finds the peak, and only after that runs GetLUdata, GetHorSpread
''' and GetVertSpread, because all three read the peak and its thresholds. For type B input the
''' verticals end up descending and the horizontals ascending. The spread walks and GetCAFromB's
''' interpolation both depend on that order. The efficiency, spread and Nema properties only format
''' values stored by that call.
''' </summary>
Public Class BPhotometry
    Inherits BasePhotometry

    ''' <summary>
    ''' Row and column of the peak cell. They are written only when a cell exceeds the running
    ''' maximum, so they keep their earlier values if no cell is above 0.
    ''' </summary>
    Public MaxCdHorIndex As Int16
    Public MaxCdVertIndex As Int16
    Public MaxCdValue As Single
    ''' <summary>
    ''' Element 1 is set when the outer and near-center columns on the left and right sum
    ''' differently, element 2 when the matching rows do, and element 3 copies element 2.
    ''' </summary>
    Public Quadrants(3) As Boolean
    ''' <summary>
    ''' GetLUdata fills these totals. LumensTotal sums every patch, LumensBeam and LumensField sum
    ''' the patches whose blended candela reaches 50% or 10% of the peak, and LumensMax is the
    ''' largest single patch rather than a sum.
    ''' </summary>
    Public LumensTotal As Single
    Public LumensBeam As Single
    Public LumensField As Single
    Public LumensMax As Single

    ''' <summary>
    ''' -1 means no spread was found. The string properties then show "n/a", and the Nema properties
    ''' return -1 or an empty string.
    ''' </summary>
    Public BeamSpreadHor As Single = -1
    Public BeamSpreadVert As Single = -1

    Public FieldSpreadHor As Single = -1
    Public FieldSpreadVert As Single = -1

    ''' <summary>
    ''' New Single(1, 1) gives a 2x2 array. GetLUdata re-dims both arrays to the vertical count by
    ''' the horizontal count before filling them.
    ''' </summary>
    Public LumenData(,) As Single = New Single(1, 1) {}
    Public LumenCaData(,) As Single = New Single(1, 1) {}

    Protected b_UplightWasReversed As Boolean
    ''' <summary>
    ''' Set to True by CalculatePhotometricWeb when the type B vertical angles start at -180.
    ''' </summary>
    Protected b_HasUplightOnTypeB As Boolean

    Public Overridable Function Clone() As Object
        ' MemberwiseClone is shallow, so array fields such as LumenData and LumenCaData are
        ' shared. Writing an element through one object shows in the other, but re-dimming a field
        ' on one does not.
        Return DirectCast(MemberwiseClone(), BPhotometry)
    End Function

    Public ReadOnly Property IsAvailable() As Boolean
        Get
            ' A table with one cell or none counts as not available.
            Return Candelas.Length > 1
        End Get
    End Property

    Public Property UplightWasReversed() As Boolean
        Get
            Return b_UplightWasReversed
        End Get
        Set(ByVal value As Boolean)
            b_UplightWasReversed = value
        End Set
    End Property

    Public ReadOnly Property HasUplightOnTypeB() As Boolean
        Get
            Return b_HasUplightOnTypeB
        End Get
    End Property

    Public ReadOnly Property EfficiencyTotal() As Single
        Get
            ' Percentage of the lamp lumens. For example, 800 lm from 1000 lamp lumens gives 80,
            ' which EfficiencyTotalString shows as "80%".
            Return (LumensTotal * 100) / DC.LampLUTotal
        End Get
    End Property

    Public ReadOnly Property EfficiencyTotalString() As String
        Get
            Return Math.Round(EfficiencyTotal, 1) & "%"
        End Get
    End Property

    Public ReadOnly Property CdAtNadir() As Single
        Get
            ' Reads the cell at the middle row and column. In the mirrored tables built by
            ' CalculatePhotometricWeb, the middle column is the 0° horizontal.
            Return Candelas(VerticalCenterIndex, HorizontalCenterIndex)
        End Get
    End Property

    Public ReadOnly Property MaxCdString() As String
        Get
            Return ToPrettyNumber(MaxCdValue, 1) & " at Horizontal: " & Horizontals(MaxCdHorIndex) & "°, Vertical: " & Verticals(MaxCdVertIndex) & "°"
        End Get
    End Property

    Public ReadOnly Property MaxCdShortString() As String
        Get
            ' CInt rounds to a whole number, using banker's rounding at .5, where MaxCdString
            ' keeps one decimal.
            Return CInt(MaxCdValue) & " at H: " & Horizontals(MaxCdHorIndex) & "°, V: " & Verticals(MaxCdVertIndex) & "°"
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

    Public ReadOnly Property CandelaValue_Beam() As Single
        Get
            ' Beam threshold is half the peak and field threshold is a tenth. A peak of 2000 cd
            ' gives 1000 cd and 200 cd.
            Return MaxCdValue * 0.5
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Field() As Single
        Get
            Return MaxCdValue * 0.1
        End Get
    End Property

    Public ReadOnly Property VerticalCenterIndex() As Integer
        Get
            ' The `/` produces a Double that is rounded to Integer. 37 rows give 18, and an even
            ' count such as 4 gives 1.5, which rounds to even, so 2.
            Return (VerticalCount - 1) / 2
        End Get
    End Property

    Public ReadOnly Property HorizontalCenterIndex() As Integer
        Get
            Return (HorizontalCount - 1) / 2
        End Get
    End Property

    Public ReadOnly Property BeamEfficiencyString() As String
        Get
            ' LumensBeam as a percentage of the lamp lumens, rounded to one decimal.
            Return Math.Round((LumensBeam * 100) / DC.LampLUTotal, 1) & "%"
        End Get
    End Property

    Public ReadOnly Property BeamSpreadHorString() As String
        Get
            ' IIf evaluates both branches and returns an Object, which is converted to String on
            ' return.
            Return IIf(BeamSpreadHor = -1, "n/a", Math.Round(BeamSpreadHor, 1))
        End Get
    End Property

    Public ReadOnly Property BeamSpreadVertString() As String
        Get
            Return IIf(BeamSpreadVert = -1, "n/a", Math.Round(BeamSpreadVert, 1))
        End Get
    End Property

    Public ReadOnly Property FieldEfficiencyString() As String
        Get
            Return Math.Round((LumensField * 100) / DC.LampLUTotal, 1) & "%"
        End Get
    End Property

    Public ReadOnly Property FieldSpreadHorString() As String
        Get
            Return IIf(FieldSpreadHor = -1, "n/a", Math.Round(FieldSpreadHor, 1))
        End Get
    End Property

    Public ReadOnly Property FieldSpreadVertString() As String
        Get
            Return IIf(FieldSpreadVert = -1, "n/a", Math.Round(FieldSpreadVert, 1))
        End Get
    End Property

    Public ReadOnly Property NemaTypeString() As String
        Get
            ' Both field spreads must exist. Otherwise the result is empty rather than a partial
            ' "n X n".
            If FieldSpreadHor = -1 Or FieldSpreadVert = -1 Then Return ""
            ' GetNemaIndexFromAngle takes its argument ByRef, so passing these fields rounds
            ' FieldSpreadHor and FieldSpreadVert to one decimal in place. Spreads of 25° and 50°
            ' give "2 X 4".
            Return String.Format("{0} X {1}", GetNemaIndexFromAngle(FieldSpreadHor), GetNemaIndexFromAngle(FieldSpreadVert))
        End Get
    End Property

    Public ReadOnly Property NemaTypeIndex_Horizontal() As Integer
        Get
            If FieldSpreadHor = -1 Then Return -1
            Return GetNemaIndexFromAngle(FieldSpreadHor)
        End Get
    End Property

    Public ReadOnly Property NemaTypeIndex_Vertical() As Integer
        Get
            If FieldSpreadVert = -1 Then Return -1
            Return GetNemaIndexFromAngle(FieldSpreadVert)
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds Candelas as if every vertical angle were shifted by VertAngle, sampling the current
    ''' table through GetCAFromB.
    ''' </summary>
    Public Sub TiltTypeBCdTable(ByVal VertAngle As Single)
        Debug.WriteLine("Tilted B: " & VertAngle)

        Dim VI, HI As Integer
        Dim TempVAngle As Single
        ' The results go into a separate array so GetCAFromB keeps interpolating from the untilted
        ' Candelas until the whole grid is done.
        Dim NewCd(VerticalCount - 1, HorizontalCount - 1) As Single
        For VI = 0 To VerticalCount - 1
            For HI = 0 To HorizontalCount - 1
                TempVAngle = Verticals(VI) - VertAngle
                ' A shifted angle beyond 90 becomes 0 cd. With a tilt of 10, the 105° row samples
                ' 95°, so it is zeroed.
                If TempVAngle > 90 Then
                    NewCd(VI, HI) = 0
                Else
                    NewCd(VI, HI) = GetCAFromB(TempVAngle, Horizontals(HI))
                End If
            Next
        Next
        Candelas = NewCd
    End Sub

    ''' <summary>
    ''' Converts the raw data in DC into the DC.B grid and derives its peak, lumens, spreads and
    ''' symmetry. Returns DC.HasFloodData, and nothing after the conversion runs when it is False.
    ''' Unsupported type B layouts throw.
    ''' </summary>
    Public Function CalculatePhotometricWeb() As Boolean
        Dim i, u, k, VI, HI As Int16
        Dim OldCorners(3) As Single
        Dim OldVs(), OldHs(), OldCd(,) As Single

        If DC.PhotometryType = Enums.FormatTypes.TypeB Then 'Is already Elumdat type B.
            OldCorners(0) = DC.lhorA(0)
            OldCorners(1) = DC.lhorA(DC.lHorNum - 1)
            OldCorners(2) = DC.lVertA(0)
            OldCorners(3) = DC.lVertA(DC.lVertNum - 1)

            ' Both the first horizontal and the first vertical angle must be -180, -90 or 0. Any
            ' other start throws.
            If (OldCorners(0) = -180 Or OldCorners(0) = -90 Or OldCorners(0) = 0) And (OldCorners(2) = -180 Or OldCorners(2) = -90 Or OldCorners(2) = 0) Then    '(0,-180), (0, -90) accepted, (-180, 0), (-90, 0), (0,0)
            Else
                Throw New Exception("Type B coordinate system must start with 0, -90, or -180 vertical and horizontal.")
            End If
            b_HasUplightOnTypeB = False
            If OldCorners(2) = -180 Then b_HasUplightOnTypeB = True
            DC.HasFloodData = True

            ' Full web: horizontals run from -90 to 90 and verticals cover -90 or -180 to 90 or
            ' 180. The horizontals are copied as they are, while rows are copied in reverse.
            If (OldCorners(0) = -90 And OldCorners(1) = 90) And (OldCorners(2) = -90 Or OldCorners(2) = -180) And (OldCorners(3) = 90 Or OldCorners(3) = 180) Then
                DC.B.HorizontalCount = DC.lHorNum
                DC.B.VerticalCount = DC.lVertNum

                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                Dim CdValsHor As Int16 = DC.lHorNum - 1
                For HI = 0 To CdValsHor
                    DC.B.Horizontals(HI) = DC.lhorA(HI)
                Next

                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                Dim CdValsVert As Int16 = DC.B.VerticalCount - 1
                For VI = 0 To CdValsVert
                    ' Reversed, so Verticals(0) is the last raw angle and the vertical axis runs
                    ' descending.
                    DC.B.Verticals(VI) = DC.lVertA(DC.lVertNum - 1 - VI)
                Next

                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
                CdValsHor = DC.B.HorizontalCount - 1
                CdValsVert = DC.B.VerticalCount - 1
                For HI = 0 To CdValsHor
                    For VI = 0 To CdValsVert
                        ' The rows are reversed in the same way so each row still matches its
                        ' angle in Verticals.
                        DC.B.Candelas(VI, HI) = DC.lData(DC.lVertNum - 1 - VI, HI)
                    Next
                Next
            ElseIf ((OldCorners(0) = 0) And (OldCorners(2) = -90 Or OldCorners(2) = -180) And (OldCorners(3) = 90 Or OldCorners(3) = 180)) Then
                ' Half web mirrored about horizontal 0. Raw horizontals 0..90 in 19 steps give 37
                ' columns, from -90 to 90.
                DC.B.HorizontalCount = (DC.lHorNum - 1) * 2 + 1
                DC.B.VerticalCount = DC.lVertNum

                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)

                Dim CdValsVert As Int16 = DC.lVertNum - 1
                For VI = 0 To CdValsVert
                    DC.B.Verticals(VI) = DC.lVertA(DC.lVertNum - 1 - VI)
                Next

                HI = 0
                Dim CdValsHor As Int16 = DC.lHorNum - 1
                Dim tmp As Int16
                For VI = CdValsHor To 1 Step -1
                    ' Equals -lhorA(VI). Walking VI downward fills the left half with the negated
                    ' angles in ascending order.
                    DC.B.Horizontals(HI) = DC.lhorA(VI) - DC.lhorA(VI) * 2
                    CdValsVert = DC.B.VerticalCount - 1
                    For tmp = 0 To CdValsVert
                        DC.B.Candelas(tmp, HI) = DC.lData(tmp, VI)
                    Next
                    HI += 1
                Next

                HI = 0
                ' Starts at the center column, which is 18 for 37 columns, and copies the raw
                ' angles 0..90 unchanged. The center index is exact because the count is always
                ' odd here.
                For VI = (DC.B.HorizontalCount - 1) / 2 To DC.B.HorizontalCount - 1
                    DC.B.Horizontals(VI) = DC.lhorA(HI)
                    CdValsVert = DC.B.VerticalCount - 1
                    For tmp = 0 To CdValsVert
                        DC.B.Candelas(tmp, VI) = DC.lData(tmp, HI)
                    Next
                    HI += 1
                Next

                'Modifys the beam center to be at the end of the arrays.
                ReDim OldCd(0, 0)
                ' Sized one larger in each dimension. The table is copied, then its rows are
                ' flipped, because the loops above stored rows in raw order while Verticals is
                ' reversed.
                ReDim OldCd(DC.B.VerticalCount, DC.B.HorizontalCount)

                CdValsHor = DC.B.HorizontalCount - 1
                CdValsVert = DC.B.VerticalCount - 1
                For HI = 0 To CdValsHor
                    For VI = 0 To CdValsVert
                        OldCd(VI, HI) = DC.B.Candelas(VI, HI)
                    Next
                Next

                For HI = 0 To CdValsHor
                    For VI = 0 To CdValsVert
                        ' Row VI takes row CdValsVert - VI, mirroring the table top to bottom.
                        DC.B.Candelas(VI, HI) = OldCd(CdValsVert - VI, HI)
                    Next
                Next
            ElseIf (OldCorners(0) = 0) And (OldCorners(2) = 0) And (OldCorners(3) = 90) Then 'this works like a champ!
                ' Quarter web, verticals 0..90 with horizontals from 0. Both axes are mirrored, so
                ' 19 raw verticals become 37 rows running from 90 down to -90.
                DC.B.HorizontalCount = (DC.lHorNum - 1) * 2 + 1
                DC.B.VerticalCount = (DC.lVertNum - 1) * 2 + 1

                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)

                For VI = 0 To DC.lVertNum - 1
                    ' Negates by prefixing a minus sign to the text and parsing it back, which
                    ' relies on these raw angles being non-negative. Index lVertNum - 1 is written
                    ' twice, and both writes give 0.
                    DC.B.Verticals(VI + (DC.lVertNum - 1)) = CDbl("-" & DC.lVertA(VI))
                    DC.B.Verticals(VI) = DC.lVertA(DC.lVertNum - 1 - VI)
                Next

                HI = 0
                For VI = DC.lHorNum - 1 To 1 Step -1
                    DC.B.Horizontals(HI) = DC.lhorA(VI) - DC.lhorA(VI) * 2
                    For u = 0 To DC.lVertNum - 1
                        ' The raw data fills only the lower half of the rows, from the 0° row to
                        ' the -90° row.
                        DC.B.Candelas(DC.lVertNum + u - 1, HI) = DC.lData(u, VI)
                    Next
                    HI += 1
                Next

                HI = 0
                For VI = (DC.B.HorizontalCount - 1) / 2 To DC.B.HorizontalCount - 1
                    DC.B.Horizontals(VI) = DC.lhorA(HI)
                    For u = 0 To DC.lVertNum - 1
                        DC.B.Candelas(DC.lVertNum + u - 1, VI) = DC.lData(u, HI)
                    Next
                    HI += 1
                Next

                HI = 0
                ' Copies the lower half onto the upper half. Row 0 takes row 36, row 17 takes row
                ' 19, and so on. Once HI passes the middle, each row is overwritten with the copy
                ' it already holds, so those steps change nothing.
                For VI = DC.B.VerticalCount - 1 To 1 Step -1
                    For k = 0 To DC.B.HorizontalCount - 1
                        DC.B.Candelas(HI, k) = DC.B.Candelas(VI, k)
                    Next
                    HI += 1
                Next
            Else
                Throw New Exception("Symmetry not defined(B.CalculateypeB)")
            End If
        Else    'Type C (flooded), convert to type B.
            ' Reset first so a failed conversion leaves no flood data and skips all the analysis
            ' below.
            DC.HasFloodData = False
            Dim myWebConversions As New WebConversions(DC)
            DC.HasFloodData = myWebConversions.CovertCtoB()
            myWebConversions = Nothing
        End If
        If DC.HasFloodData Then
            ' Column-by-column scan with a strict >, so on a tie the first cell found keeps the
            ' peak.
            DC.B.MaxCdValue = 0
            Dim CdValsHor As Int16 = DC.B.HorizontalCount - 1
            Dim CdValsVert As Int16 = DC.B.VerticalCount - 1
            For HI = 0 To CdValsHor
                For VI = 0 To CdValsVert
                    If DC.B.Candelas(VI, HI) > DC.B.MaxCdValue Then
                        DC.B.MaxCdValue = DC.B.Candelas(VI, HI)
                        DC.B.MaxCdHorIndex = HI
                        DC.B.MaxCdVertIndex = VI
                    End If
                Next
            Next
            ' Must follow the peak search, because the lumen thresholds and both spread walks read
            ' MaxCdValue and its indices.
            GetLUdata()
            DC.B.BeamSpreadHor = GetHorSpread(DC.B.CandelaValue_Beam)
            DC.B.FieldSpreadHor = GetHorSpread(DC.B.CandelaValue_Field)

            DC.B.BeamSpreadVert = GetVertSpread(DC.B.CandelaValue_Beam)
            DC.B.FieldSpreadVert = GetVertSpread(DC.B.CandelaValue_Field)

            Quadrants(0) = True
            Dim CheckS(3) As Single

            ' An index error here, such as HorizontalCenterIndex - 1 being -1 for a single column,
            ' is swallowed and leaves the sums as far as they got.
            Try
                For VI = 0 To CdValsVert
                    ' Only four columns are compared: the first column and the one left of center,
                    ' against the last column and the one right of center.
                    CheckS(0) = CheckS(0) + DC.B.Candelas(VI, DC.B.HorizontalCenterIndex - 1) + DC.B.Candelas(VI, 0)
                    CheckS(1) = CheckS(1) + DC.B.Candelas(VI, DC.B.HorizontalCenterIndex + 1) + DC.B.Candelas(VI, DC.B.HorizontalCount - 1)
                Next
            Catch ex As Exception

            End Try
            ' Exact floating-point equality, so any difference in the sums marks the sides as
            ' different.
            DC.B.Quadrants(1) = Not (CheckS(0) = CheckS(1))
            For HI = 0 To CdValsHor
                CheckS(2) = CheckS(2) + DC.B.Candelas(DC.B.VerticalCenterIndex - 1, HI) + DC.B.Candelas(0, HI)
                CheckS(3) = CheckS(3) + DC.B.Candelas(DC.B.VerticalCenterIndex + 1, HI) + DC.B.Candelas(DC.B.VerticalCount - 1, HI)
            Next
            Quadrants(2) = Not (CheckS(2) = CheckS(3))
            ' Symmetry is written only for type B input. Matching row sums alone still count as
            ' UnSymmetrical.
            If DC.PhotometryType = Enums.FormatTypes.TypeB Then
                If CheckS(0) = CheckS(1) And CheckS(2) = CheckS(3) Then
                    DC.Symmetry = Enums.Symmetry.QuadSymmetrical
                ElseIf CheckS(0) = CheckS(1) Then
                    DC.Symmetry = Enums.Symmetry.Symmetrical 'vertical horizontal symmetry
                Else
                    DC.Symmetry = Enums.Symmetry.UnSymmetrical 'no horizontal, no vertical or quad symmetry - unsymmetrical!
                End If
            End If
            DC.B.Quadrants(3) = DC.B.Quadrants(2)
        End If
        Return DC.HasFloodData
    End Function

    ''' <summary>
    ''' Walks outward from the peak along its row, first to lower indices and then to higher ones.
    ''' Each side measures the angle to the first cell below TestCa and adds an interpolated part of
    ''' that last gap. Relies on ascending horizontals for positive distances.
    ''' </summary>
    Private Function GetHorSpread(ByRef TestCa As Single) As Single
        Dim ca, cb As Single
        Dim dh, da As Single
        Dim v As Int16 = DC.B.MaxCdVertIndex
        Dim h As Int16
        Dim cnt As Integer
        Dim FoundFirstChunk As Boolean
        'Find first angle.
        Dim FirstChunkAngle As Single = 0
        'left side
        For h = DC.B.MaxCdHorIndex To 0 Step -1
            ca = DC.B.Candelas(v, h)
            If ca >= TestCa Then
                FoundFirstChunk = True
                cnt += 1
            Else
                If cnt > 1 Then
                    ' More than one cell was at or above the threshold, so the span from the peak
                    ' to the last qualifying column is counted in full.
                    FirstChunkAngle = DC.B.Horizontals(DC.B.MaxCdHorIndex) - DC.B.Horizontals(h + 1)
                Else
                    'do nothing
                End If
                da = GetPercMult(TestCa, DC.B.Candelas(v, h), DC.B.Candelas(v, h + 1))
                cb = Math.Abs(DC.B.Horizontals(h + 1) - DC.B.Horizontals(h))
                ' The gap width minus its GetPercMult share is added. A 5° gap with a share of
                ' 0.25 adds 3.75°. If the walk reaches the table edge without falling below
                ' TestCa, this side adds nothing.
                FirstChunkAngle += cb - cb * da
                Exit For
            End If
        Next

        'do the same thing for the right side.
        Dim SecondChunkAngle As Single = 0
        cnt = 0
        FoundFirstChunk = False
        For h = DC.B.MaxCdHorIndex To DC.B.HorizontalCount - 1
            ca = DC.B.Candelas(v, h)
            If ca >= TestCa Then
                FoundFirstChunk = True
                cnt += 1
            Else
                If cnt > 1 Then
                    SecondChunkAngle = DC.B.Horizontals(h - 1) - DC.B.Horizontals(DC.B.MaxCdHorIndex)
                Else
                    'first value is the beam, which has been found.
                End If
                da = GetPercMult(TestCa, DC.B.Candelas(v, h), DC.B.Candelas(v, h - 1))
                cb = Math.Abs(DC.B.Horizontals(h) - DC.B.Horizontals(h - 1))
                SecondChunkAngle += cb - cb * da
                Exit For
            End If
        Next

        Dim BeamSpread As Single = FirstChunkAngle + SecondChunkAngle
        ' A total of zero or less becomes the -1 "not found" value.
        If BeamSpread <= 0 Then
            BeamSpread = -1
        End If
        Return BeamSpread
    End Function

    ''' <summary>
    ''' Same walk as GetHorSpread but down the peak's column. The distances are taken in the order
    ''' that gives positive values for descending verticals.
    ''' </summary>
    Private Function GetVertSpread(ByRef TestCa As Single) As Single
        Dim ca, cb As Single
        Dim dv, da As Single
        Dim h As Int16 = DC.B.MaxCdHorIndex
        Dim v As Int16
        Dim cnt As Integer
        Dim FoundFirstChunk As Boolean
        'Find first angle.
        Dim FirstChunkAngle As Single = 0
        For v = DC.B.MaxCdVertIndex To 0 Step -1
            ca = DC.B.Candelas(v, h)
            If ca >= TestCa Then
                FoundFirstChunk = True
                cnt += 1
            Else
                If cnt > 1 Then
                    ' With descending verticals, the row nearer index 0 has the larger angle, so
                    ' this difference is positive.
                    FirstChunkAngle = DC.B.Verticals(v + 1) - DC.B.Verticals(DC.B.MaxCdVertIndex)
                Else
                    'do nothing
                End If
                da = GetPercMult(TestCa, DC.B.Candelas(v, h), DC.B.Candelas(v + 1, h))
                cb = Math.Abs(DC.B.Verticals(v) - DC.B.Verticals(v + 1))
                FirstChunkAngle += cb - cb * da
                Exit For
            End If
        Next
        ' When the upward walk produced no angle, that side is taken to reach 90°. A peak at
        ' vertical 30 gives 60°.
        If FirstChunkAngle = 0 And FoundFirstChunk Then
            'no beam for type A photometry, type B photometry should be a complete circle
            'monitor this to see if beam == 0 and this is a type B vertically symmetrical photometry.
            FirstChunkAngle = 90 - DC.B.Verticals(DC.B.MaxCdVertIndex)
        End If
        'do the same thing for the right side.
        Dim SecondChunkAngle As Single = 0
        cnt = 0
        FoundFirstChunk = False
        For v = DC.B.MaxCdVertIndex To DC.B.VerticalCount - 1
            ca = DC.B.Candelas(v, h)
            If ca >= TestCa Then
                FoundFirstChunk = True
                cnt += 1
            Else
                If cnt > 1 Then
                    SecondChunkAngle = DC.B.Verticals(DC.B.MaxCdVertIndex) - DC.B.Verticals(v - 1)
                Else
                    'first value is the beam, which has been found.
                End If
                da = GetPercMult(TestCa, DC.B.Candelas(v, h), DC.B.Candelas(v - 1, h))
                cb = Math.Abs(DC.B.Verticals(v) - DC.B.Verticals(v - 1))
                SecondChunkAngle += cb - cb * da
                Exit For
            End If
        Next
        Dim BeamSpread As Single = FirstChunkAngle + SecondChunkAngle
        If BeamSpread <= 0 Then
            BeamSpread = -1
        End If
        Return BeamSpread
    End Function

    ''' <summary>
    ''' Maps a rounded spread angle to the index 1 to 7. Angles up to 18° give 1, and negative
    ''' values also give 1. A NaN passes every test and returns the Int16 default 0.
    ''' </summary>
    Public Function GetNemaIndexFromAngle(ByRef AngSpread As Single) As Int16
        AngSpread = Math.Round(AngSpread, 1)
        If AngSpread <= 10 Then
            Return 1
        ElseIf AngSpread > 10 And AngSpread <= 18 Then
            Return 1
        ElseIf AngSpread > 18 And AngSpread <= 29 Then
            Return 2
        ElseIf AngSpread > 29 And AngSpread <= 46 Then
            Return 3
        ElseIf AngSpread > 46 And AngSpread <= 70 Then
            Return 4
        ElseIf AngSpread > 70 And AngSpread <= 100 Then
            Return 5
        ElseIf AngSpread > 100 And AngSpread <= 130 Then
            Return 6
        ElseIf AngSpread > 130 Then
            Return 7
        End If
    End Function

    ''' <summary>
    ''' Exact floating-point match, returning the first equal index, or -1 when no angle matches.
    ''' GetVerticalIndex works the same way.
    ''' </summary>
    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        Dim i As Integer
        Dim n As Integer = -1
        For i = 0 To HorizontalCount - 1
            If Horizontals(i) = Angle Then
                Return i
            End If
        Next
        Return -1
    End Function

    Public Function GetVerticalIndex(ByVal Angle As Single) As Integer
        Dim i As Integer
        Dim n As Integer = -1
        For i = 0 To VerticalCount - 1
            If Verticals(i) = Angle Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Splits the grid into patches between neighbouring rows and columns. Each patch's candela is
    ''' blended from its four corners and multiplied by a zonal factor from CalcZoneK_B, then summed
    ''' into the lumen totals.
    ''' </summary>
    Private Sub GetLUdata()
        Dim h, v As Int16
        Dim Vi, Vm, Vj As Single
        Dim Ha, CdTl, CdTr, [CdBl], CdBr, CdLeft, CdRight, CdA, CdValue, CdVertAngle As Single
        Dim HIndex, VIndex, HorCount, VertCount As Int16

        ReDim DC.B.LumenData(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
        ReDim DC.B.LumenCaData(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
        ' Counts minus 2 because each patch uses index and index + 1. The last row and column of
        ' LumenData and LumenCaData stay 0.
        VertCount = DC.B.VerticalCount - 2
        HorCount = DC.B.HorizontalCount - 2

        Dim Lumens, LumensMax, LumensBeyondField, LumensBeyondBeam As Single
        For h = 0 To HorCount
            For v = 0 To VertCount
                CdTl = DC.B.Candelas(v, h)
                CdTr = DC.B.Candelas(v + 1, h)
                [CdBl] = DC.B.Candelas(v, h + 1)
                CdBr = DC.B.Candelas(v + 1, h + 1)
                Vm = CalcAngleInterval(DC.B.Verticals(v + 1), DC.B.Verticals(v))
                Ha = CalcZoneK_B(Vm, DC.B.Horizontals(h), DC.B.Horizontals(h + 1))
                CdLeft = GetRatio(CdTl, CdTr, 0.5)
                CdRight = GetRatio([CdBl], CdBr, 0.5)
                ' GetRatio at 0.5 blends each pair of vertical corners, then blends the two
                ' results.
                CdA = GetRatio(CdLeft, CdRight, 0.5)

                CdVertAngle = CdA * Ha
                Lumens += CdVertAngle
                If CdVertAngle > LumensMax Then LumensMax = CdVertAngle
                ' The beam test sits inside the field test, so every beam patch is also counted in
                ' the field total.
                If CdA >= DC.B.CandelaValue_Field Then 'get the lumen data for the field
                    LumensBeyondField += CdVertAngle
                    If CdA >= DC.B.CandelaValue_Beam Then
                        LumensBeyondBeam += CdVertAngle
                    End If
                End If
                ' HIndex follows the inner vertical loop and VIndex the outer horizontal loop.
                ' Entries therefore land in (vertical, horizontal) order, matching the array's
                ' dimensions.
                DC.B.LumenCaData(HIndex, VIndex) = CdA
                DC.B.LumenData(HIndex, VIndex) = CdVertAngle
                HIndex += 1
            Next
            HIndex = 0
            VIndex += 1
        Next
        DC.B.LumensTotal = Lumens
        DC.B.LumensBeam = LumensBeyondBeam
        DC.B.LumensField = LumensBeyondField
        DC.B.LumensMax = LumensMax
    End Sub

    ''' <summary>
    ''' Zonal factor for one patch: Vert_Interval × π × (sin Right − sin Left) / 180, with angles
    ''' converted from degrees. A 5° interval between 0° and 5° gives 5 × π × 0.08716 / 180 ≈
    ''' 0.0076.
    ''' </summary>
    Private Function CalcZoneK_B(ByRef Vert_Interval As Single, ByRef HorLeft As Single, ByRef HorRight As Single) As Single
        'multiply by horizontal interval.
        Dim Ht As Single = Vert_Interval * Math.PI * (Math.Sin(HorRight / 57.29578F) - Math.Sin(HorLeft / 57.29578F))
        CalcZoneK_B = Ht / 180
    End Function

    ''' <summary>
    ''' Interpolates the candela at vertical v and horizontal h from the current Candelas. Verticals
    ''' are assumed descending and horizontals ascending. A vertical outside the table returns 0.
    ''' </summary>
    Public Function GetCAFromB(ByRef v As Single, ByRef h As Single) As Single
        '*************************************************************
        'Date Created       : 04/22/05
        'Last modification  : 08/11/05
        'Id                 : 0006
        'Changes            : Upgraded to angles outside available angles. Does interpolation if 
        '                   : needed. If out of bounds it sets to cutoff. Do we need to do multiplication factor here?
        '05/30/06           : This works with the flip workaround where if we have a 0, 0-90 case we flip and create a 0, 90-180 case. Also when we flip we turn
        '                   : vertical angles beyond 90 into negatives, this will be dealt with in LoadB routine. LoadB routine will translate this to candela
        '                   : values of 0. IE. The angle of 1, -1, -2 are now opposing angles that were originally at 1, 89, 88. Essentially, anything
        '                   : higher than 90 should be at candela value of 0 since they are traveling into the floor. IE they are uplights. But since
        '                   : NW was created to allow symmetrical interpolation between NE and SE, this is what should happen:
        '                   : angle values of 0, -90, -180 for NE, NW, SW which is really -180, -90, 0 and 180, 90 (270) and 0 for SW, NW, NE. 
        '                   : Remember from the Photometric Toolbox: North is 0/360 degrees, East is 90 degrees, South is 180, West is 270 degrees.
        '*************************************************************
        Dim HIndex, VIndex As Int16
        Dim c1, c2, c3, c4, Ca1, Ca2, Perc_Vert, Perc_Horz As Single

        Perc_Vert = 1

        Dim v1 As Int16
        Dim v2 As Int16

        Dim v_index As Int16

        ' Looks for a row equal to v, or a pair of rows with v strictly between them. Perc_Vert
        ' stays 1 only on an exact match.
        For v_index = 1 To VerticalCount - 1
            v1 = v_index - 1
            v2 = v_index
            If Verticals(v1) = v Then
                Exit For
            ElseIf Verticals(v1) > v And Verticals(v2) < v Then
                ' Fraction of the way from row v1 to row v2. Verticals 10 and 5 with v = 8 give (8
                ' − 10) / (5 − 10) = 0.4.
                Perc_Vert = (v - Verticals(v1)) / (Verticals(v2) - Verticals(v1))
                Exit For
            End If
        Next
        ' With no match, the last row is still accepted if it equals v exactly. Any other angle
        ' gives 0 cd.
        If Not (Verticals(v1) = v Or (Verticals(v1) > v And Verticals(v2) < v)) Then
            If Verticals(VerticalCount - 1) <> v Then Return 0
            v1 = VerticalCount - 1
        End If
        If True Then
            Dim h1 As Int16
            Dim h2 As Int16

            Perc_Horz = -1

            Dim h_index As Int16

            ' Perc_Horz becomes 1 on an exact column match or the fraction between columns h1 and
            ' h2. It stays -1 when nothing matches.
            For h_index = 0 To HorizontalCount - 1
                h1 = h_index
                h2 = h_index + 1
                If Horizontals(h1) = h Then
                    Perc_Horz = 1
                    Exit For
                ElseIf Horizontals(h1) < h And Horizontals(h2) > h Then
                    ' Horizontals 0 and 10 with h = 2.5 give 0.25.
                    Perc_Horz = (h - Horizontals(h1)) / (Horizontals(h2) - Horizontals(h1))
                    Exit For
                End If
            Next
            If Perc_Horz <> -1 Or Perc_Vert <> -1 Then 'Horz -1 is invalid therefore a default value was not changed.
                Dim Ca As Single
                ' Chooses among a direct read, vertical-only, horizontal-only or two-way
                ' interpolation, depending on which fractions are exact.
                If Perc_Vert = 1 And Perc_Horz = 1 Then
                    'Both circles the same (ie no interpolation me both)
                    Ca = Candelas(v1, h1)
                ElseIf Perc_Vert <> 1 And Perc_Horz = 1 Then
                    'same circle'
                    'Candelas with vertical no change.
                    c1 = Candelas(v1, h1)
                    c2 = Candelas(v2, h1)
                    Ca = GetRatio(c1, c2, Perc_Vert)
                ElseIf Perc_Vert = 1 And Perc_Horz <> 1 Then
                    'same circle'
                    'Candelas with horizontal no change'
                    c1 = Candelas(v1, h1)
                    c2 = Candelas(v1, h2)
                    Ca = GetRatio(c1, c2, Perc_Horz)
                Else
                    'different vertical circles'
                    'Candelas with both vertical and horizontal interpolation.
                    c1 = Candelas(v1, h1)
                    c2 = Candelas(v2, h1)
                    Ca1 = GetRatio(c1, c2, Perc_Vert)
                    c1 = Candelas(v1, h2)
                    c2 = Candelas(v2, h2)
                    Ca2 = GetRatio(c1, c2, Perc_Vert)
                    ' Blends the two vertically interpolated columns by the horizontal fraction.
                    Ca = GetRatio(Ca1, Ca2, Perc_Horz)
                End If
                GetCAFromB = Ca
            End If
        End If
    End Function

#Region "New members"

    ''' <summary>
    ''' Every calculation reads the raw arrays and writes results through this DataClass, including
    ''' its B grid.
    ''' </summary>
    Public Sub New(ByVal myDataClass As DataClass)
        DC = myDataClass
    End Sub

    ''' <summary>
    ''' Shared DataClass whose B grid CalculatePhotometricWeb and its helpers fill.
    ''' </summary>
    Private DC As DataClass

#End Region 'New members

End Class
