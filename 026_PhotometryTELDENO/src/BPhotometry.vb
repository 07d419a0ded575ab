Imports PhotometryTELDENO.Enums

Public Class BPhotometry : Inherits BasePhotometry

    Public MaxCdHorIndex As Short
    Public MaxCdVertIndex As Short
    Public MaxCdValue As Single
    Public Quadrants(3) As Boolean

    Public LumensTotal As Single
    Public LumensBeam As Single
    Public LumensField As Single
    Public LumensMax As Single
    Public BeamSpreadHor As Single = -1
    Public BeamSpreadVert As Single = -1
    Public FieldSpreadHor As Single = -1
    Public FieldSpreadVert As Single = -1
    Public LumenData(,) As Single = New Single(1, 1) {}

    Public LumenCaData(,) As Single = New Single(1, 1) {}

    Protected b_UplightWasReversed As Boolean

    Protected b_HasUplightOnTypeB As Boolean

    Private DC As DataClass

    Public Overridable Function Clone() As Object
        ' MemberwiseClone is shallow. The copy shares the same array objects with this
        ' instance, so changing an element in one shows in the other until either array is
        ' replaced with ReDim.
        Clone = CType(Me.MemberwiseClone, BPhotometry)
    End Function

    Public ReadOnly Property IsAvailable() As Boolean
        Get
            IsAvailable = Candelas.Length > 1
        End Get
    End Property

    Public Property UplightWasReversed() As Boolean
        Get
            Return Me.b_UplightWasReversed
        End Get
        Set(ByVal Value As Boolean)
            Me.b_UplightWasReversed = Value
        End Set
    End Property

    Public ReadOnly Property HasUplightOnTypeB() As Boolean
        Get
            Return Me.b_HasUplightOnTypeB
        End Get
    End Property

    Public ReadOnly Property EfficiencyTotal() As Single
        Get
            ' The division is floating point, so a LampLUTotal of 0 gives infinity or NaN
            ' instead of raising an exception.
            EfficiencyTotal = Me.LumensTotal * 100 / DC.LampLUTotal
        End Get
    End Property

    Public ReadOnly Property EfficiencyTotalString() As String
        Get
            EfficiencyTotalString = (Math.Round(Me.EfficiencyTotal, 1)) & "%"
        End Get
    End Property

    Public ReadOnly Property CdAtNadir() As Single
        Get
            ' Reads the center cell. That is the 0°, 0° point only when both angle sets are
            ' symmetric about zero.
            CdAtNadir = Candelas(Me.VerticalCenterIndex, Me.HorizontalCenterIndex)
        End Get
    End Property

    Public ReadOnly Property MaxCdString() As String
        Get
            MaxCdString = ToPrettyNumber(Me.MaxCdValue, 1) & " at Horizontal: " & _
                               Horizontals(Me.MaxCdHorIndex) & "°, " & _
                               "Vertical: " & Verticals(Me.MaxCdVertIndex) & "°"
        End Get
    End Property

    Public ReadOnly Property MaxCdShortString() As String
        Get
            ' CInt rounds half to even, so 2.5 cd shows as 2.
            MaxCdShortString = CInt(Me.MaxCdValue) & " at H: " & _
                               Horizontals(Me.MaxCdHorIndex) & "°, " & _
                               "V: " & Verticals(Me.MaxCdVertIndex) & "°"
        End Get
    End Property

    Public ReadOnly Property MaxCdHorizontalAngle() As Single
        Get
            MaxCdHorizontalAngle = Horizontals(Me.MaxCdHorIndex)
        End Get
    End Property
    Public ReadOnly Property MaxCdVerticalAngle() As Single
        Get
            MaxCdVerticalAngle = Verticals(Me.MaxCdVertIndex)
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Beam() As Single
        Get
            ' The beam threshold is 50% of the peak and the field threshold 10%: a 2000 cd
            ' peak gives 1000 cd and 200 cd.
            CandelaValue_Beam = Me.MaxCdValue * 0.5
        End Get
    End Property

    Public ReadOnly Property CandelaValue_Field() As Single
        Get
            CandelaValue_Field = Me.MaxCdValue * 0.1
        End Get
    End Property

    Public ReadOnly Property VerticalCenterIndex() As Integer
        Get
            ' The Double result is converted to Integer with banker's rounding. 181 rows give
            ' 90, while even counts land on an even index (4 gives 2, and 6 also gives 2).
            ' Only odd counts have a true center.
            VerticalCenterIndex = (Me.VerticalCount - 1) / 2
        End Get
    End Property

    Public ReadOnly Property HorizontalCenterIndex() As Integer
        Get
            HorizontalCenterIndex = (Me.HorizontalCount - 1) / 2
        End Get
    End Property

    Public ReadOnly Property BeamEfficiencyString() As String
        Get
            BeamEfficiencyString = (Math.Round(Me.LumensBeam * 100 / DC.LampLUTotal, 1)) & "%"
        End Get
    End Property
    Public ReadOnly Property BeamSpreadHorString() As String
        Get
            BeamSpreadHorString = CStr(IIf(Me.BeamSpreadHor = -1, "n/a", Math.Round(Me.BeamSpreadHor, 1)))
        End Get
    End Property
    Public ReadOnly Property BeamSpreadVertString() As String
        Get
            BeamSpreadVertString = CStr(IIf(Me.BeamSpreadVert = -1, "n/a", Math.Round(Me.BeamSpreadVert, 1)))
        End Get
    End Property

    Public ReadOnly Property FieldEfficiencyString() As String
        Get
            FieldEfficiencyString = (Math.Round(Me.LumensField * 100 / DC.LampLUTotal, 1)) & "%"
        End Get
    End Property
    Public ReadOnly Property FieldSpreadHorString() As String
        Get
            FieldSpreadHorString = CStr(IIf(Me.FieldSpreadHor = -1, "n/a", Math.Round(Me.FieldSpreadHor, 1)))
        End Get
    End Property
    Public ReadOnly Property FieldSpreadVertString() As String
        Get
            FieldSpreadVertString = CStr(IIf(Me.FieldSpreadVert = -1, "n/a", Math.Round(Me.FieldSpreadVert, 1)))
        End Get
    End Property
    Public ReadOnly Property NemaTypeString() As String
        Get
            If Me.FieldSpreadHor = -1 Or Me.FieldSpreadVert = -1 Then
                NemaTypeString = ""
            Else
                ' Example: field spreads of 25° horizontal and 50° vertical give "2 X 4".
                ' Reading this also rounds both spread fields to one decimal, through the
                ' ByRef argument.
                NemaTypeString = String.Format("{0} X {1}", GetNemaIndexFromAngle(Me.FieldSpreadHor), GetNemaIndexFromAngle(Me.FieldSpreadVert))
            End If
        End Get
    End Property
    Public ReadOnly Property NemaTypeIndex_Horizontal() As Integer
        Get
            If Me.FieldSpreadHor = -1 Then
                Return -1
            Else
                Return GetNemaIndexFromAngle(Me.FieldSpreadHor)
            End If
        End Get
    End Property
    Public ReadOnly Property NemaTypeIndex_Vertical() As Integer
        Get
            If Me.FieldSpreadVert = -1 Then
                Return -1
            Else
                Return GetNemaIndexFromAngle(Me.FieldSpreadVert)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Re-samples every cell at its vertical angle minus VertAngle, interpolating through
    ''' GetCAFromB.
    ''' </summary>
    Public Sub TiltTypeBCdTable(ByVal VertAngle As Single)
        Dim Hindex, Vindex As Integer
        Dim zeroisOK As Single
        Dim NewCd(VerticalCount - 1, HorizontalCount - 1) As Single
        For Vindex = 0 To VerticalCount - 1
            For Hindex = 0 To HorizontalCount - 1
                zeroisOK = Verticals(Vindex) - VertAngle
                ' Example: a cell at 30° with VertAngle 20 takes the value at 10°. A cell at
                ' 60° with VertAngle -40 maps to 100°, which is past 90, so it is set to 0.
                If zeroisOK > 90 Then
                    NewCd(Vindex, Hindex) = 0
                Else
                    NewCd(Vindex, Hindex) = GetCAFromB(zeroisOK, Horizontals(Hindex))
                End If

            Next Hindex
        Next Vindex
        Candelas = NewCd
    End Sub

    Public Function CalculatePhotometricWeb() As Boolean

        Dim AngChar(3) As Single
        Dim I1, I2, H As Short
        Dim TempData(,) As Single
        Dim CdHI, CdVI As Short

        If DC.PhotometryType = FormatTypes.TypeB Then
            AngChar(0) = DC.lhorA(0)
            AngChar(1) = DC.lhorA(DC.lHorNum - 1)
            AngChar(2) = DC.lVertA(0)
            AngChar(3) = DC.lVertA(DC.lVertNum - 1)

            ' Only the start angles are checked here. The branches below check the end angles,
            ' and any other combination reaches the exception at the end.
            If Not ((AngChar(0) = -180 Or AngChar(0) = -90 Or AngChar(0) = 0) And _
               (AngChar(2) = -180 Or AngChar(2) = -90 Or AngChar(2) = 0)) Then

                Throw New Exception("Type B coordinate system must start with 0, -90, or -180 vertical and horizontal.")

            End If

            ' Reset on every run so that a previous data set cannot leave the flag set.
            Me.b_HasUplightOnTypeB = False

            If AngChar(2) = -180 Then
                Me.b_HasUplightOnTypeB = True
            End If
            DC.HasFloodData = True
            If AngChar(0) = -90 And AngChar(1) = 90 And (AngChar(2) = -90 Or AngChar(2) = -180) And _
                    (AngChar(3) = 90 Or AngChar(3) = 180) Then

                'Set the same counts for all four photometry types
                DC.B.HorizontalCount = DC.lHorNum
                DC.B.VerticalCount = DC.lVertNum
                'Set the Horizontal angles set
                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                For CdHI = 0 To DC.lHorNum - 1
                    DC.B.Horizontals(CdHI) = DC.lhorA(CdHI)
                Next

                'Set the Vertical angles set
                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                For CdVI = 0 To DC.B.VerticalCount - 1
                    ' Verticals are stored in reverse source order, and the candela rows below
                    ' are reversed to match.
                    DC.B.Verticals(CdVI) = DC.lVertA(DC.lVertNum - 1 - CdVI)
                Next
                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)  ' B angle Vert
                For CdHI = 0 To DC.B.HorizontalCount - 1
                    For CdVI = 0 To DC.B.VerticalCount - 1
                        DC.B.Candelas(CdVI, CdHI) = DC.lData(DC.lVertNum - 1 - CdVI, CdHI)
                    Next
                Next

            ElseIf AngChar(0) = 0 And (AngChar(2) = -90 Or AngChar(2) = -180) And (AngChar(3) = 90 Or AngChar(3) = 180) Then

                'Set the same counts for all four photometry types
                DC.B.HorizontalCount = (DC.lHorNum - 1) * 2 + 1
                ' Mirroring a half set duplicates every angle except the shared 0° column: 91
                ' source angles from 0 to 90 become 181 from -90 to 90.
                DC.B.VerticalCount = DC.lVertNum
                'Set the Vertical angles and Candela set
                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                'Set the Horizontal angles and Candela set
                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                'reflect the Candela set from the right and add to the left
                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
                For CdVI = 0 To DC.lVertNum - 1
                    DC.B.Verticals(CdVI) = DC.lVertA(DC.lVertNum - 1 - CdVI)
                Next
                H = 0
                For I2 = DC.lHorNum - 1 To 1 Step -1
                    ' Subtracting twice the angle negates it, so 30 becomes -30. The loop
                    ' stops at index 1, which leaves the 0° column to the right-half loop.
                    DC.B.Horizontals(H) = DC.lhorA(I2) - DC.lhorA(I2) * 2
                    For I1 = 0 To DC.B.VerticalCount - 1
                        DC.B.Candelas(I1, H) = DC.lData(I1, I2)
                    Next
                    H = H + 1
                Next

                'The reflection is handled by the For-Next loop setting where it is
                'calculated and does not need to be coded as a function.  Just the
                'calculations and a bit of the setting calculations need to be done.

                'Set the Horizontal angles and Candela set
                H = 0
                ' The count is always odd here, so this start index is exact: a count of 181
                ' gives 90, the 0° column.
                For I2 = (DC.B.HorizontalCount - 1) / 2 To DC.B.HorizontalCount - 1
                    DC.B.Horizontals(I2) = DC.lhorA(H)
                    For I1 = 0 To DC.B.VerticalCount - 1
                        DC.B.Candelas(I1, I2) = DC.lData(I1, H)
                    Next
                    H = H + 1
                Next
                ReDim TempData(0, 0)
                ReDim TempData(DC.B.VerticalCount, DC.B.HorizontalCount)
                For I2 = 0 To DC.B.HorizontalCount - 1
                    For I1 = 0 To DC.B.VerticalCount - 1
                        TempData(I1, I2) = DC.B.Candelas(I1, I2)
                    Next
                Next
                ' Candela rows were copied in source order while Verticals was filled
                ' reversed; this flip lines each row up with its angle. Reading from the
                ' TempData copy keeps the flip from reading rows it has already overwritten.
                For I2 = 0 To DC.B.HorizontalCount - 1
                    For I1 = 0 To DC.B.VerticalCount - 1
                        DC.B.Candelas(I1, I2) = TempData(DC.B.VerticalCount - 1 - I1, I2)
                    Next
                Next

            ElseIf AngChar(0) = 0 And AngChar(2) = 0 And AngChar(3) = 90 Then

                'Set the same counts for all four photometry types
                DC.B.HorizontalCount = (DC.lHorNum - 1) * 2 + 1
                ' Both axes are mirrored here. A set of 91 verticals from 0 to 90 becomes 181
                ' rows running from 90 down to -90.
                DC.B.VerticalCount = (DC.lVertNum - 1) * 2 + 1
                'Set the Vertical angles and Candela set
                ReDim DC.B.Verticals(DC.B.VerticalCount - 1)
                'Set the Horizontal angles and Candela set
                ReDim DC.B.Horizontals(DC.B.HorizontalCount - 1)
                'reflect the Candela set from the right and add to the left
                ReDim DC.B.Candelas(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
                For I2 = 0 To DC.lVertNum - 1
                    ' Prefixing "-" and converting back to Single negates the angle, so 30
                    ' becomes -30. The center index is first written as -0 here, then
                    ' overwritten with 0 when I2 reaches lVertNum - 1.
                    DC.B.Verticals(I2 + (DC.lVertNum - 1)) = "-" & DC.lVertA(I2)
                    DC.B.Verticals(I2) = DC.lVertA(DC.lVertNum - 1 - I2)
                Next
                H = 0
                For I2 = DC.lHorNum - 1 To 1 Step -1
                    DC.B.Horizontals(H) = DC.lhorA(I2) - DC.lhorA(I2) * 2
                    For I1 = 0 To DC.lVertNum - 1
                        DC.B.Candelas(DC.lVertNum + I1 - 1, H) = DC.lData(I1, I2)
                    Next
                    H = H + 1
                Next
                'zeros are already done in the redim to fulfill the 180-270 area below horizon
                H = 0
                For I2 = (DC.B.HorizontalCount - 1) / 2 To DC.B.HorizontalCount - 1
                    DC.B.Horizontals(I2) = DC.lhorA(H)
                    For I1 = 0 To DC.lVertNum - 1
                        DC.B.Candelas(DC.lVertNum + I1 - 1, I2) = DC.lData(I1, H)
                    Next
                    H = H + 1
                Next
                'calculate zero interval data for below horizon (180-270 vertical)
                H = 0
                For I2 = DC.B.VerticalCount - 1 To 1 Step -1
                    For I1 = 0 To DC.B.HorizontalCount - 1
                        ' Rows fill from the bottom up: in a 181-row grid, row 0 (90°) takes
                        ' row 180 (-90°). Past the center row the source rows have already
                        ' been mirrored, so those copies leave rows unchanged and the grid
                        ' ends symmetric about the center row.
                        DC.B.Candelas(H, I1) = DC.B.Candelas(I2, I1)
                    Next
                    H = H + 1
                Next
            Else
                'Major program flaw
                Throw New Exception("Symmetry not defined(B.CalculateypeB)")

            End If
        Else
            'Not B so convert to B, TypeB has this handled
            DC.HasFloodData = False
            Dim W As New WebConversions(DC)
            DC.HasFloodData = W.CovertCtoB()
            W = Nothing
        End If

        If DC.HasFloodData Then
            'Find max candela value
            DC.B.MaxCdValue = 0
            For CdHI = 0 To DC.B.HorizontalCount - 1
                For CdVI = 0 To DC.B.VerticalCount - 1
                    ' Strict > keeps the first peak met in a column-by-column scan. If no cell
                    ' exceeds 0, MaxCdValue stays 0 and the index fields keep their previous
                    ' values.
                    If DC.B.Candelas(CdVI, CdHI) > DC.B.MaxCdValue Then
                        DC.B.MaxCdValue = DC.B.Candelas(CdVI, CdHI)
                        DC.B.MaxCdHorIndex = CdHI
                        DC.B.MaxCdVertIndex = CdVI
                    End If
                Next
            Next

            ' This must follow the peak search. GetLUdata and both spread functions use
            ' CandelaValue_Beam and CandelaValue_Field, which derive from MaxCdValue.
            GetLUdata()
            DC.B.BeamSpreadHor = GetHorSpread(DC.B.CandelaValue_Beam)
            DC.B.FieldSpreadHor = GetHorSpread(DC.B.CandelaValue_Field)

            'Determine Vertical Spread Angles
            DC.B.BeamSpreadVert = GetVertSpread(DC.B.CandelaValue_Beam)
            DC.B.FieldSpreadVert = GetVertSpread(DC.B.CandelaValue_Field)

            'Now do Quadrant evaluation
            Me.Quadrants(0) = True

            Dim QSum(3) As Single
            Try
                For CdVI = 0 To DC.B.VerticalCount - 1
                    ' With fewer than three columns the first access throws and the Catch
                    ' swallows it. Both sums then stay 0, and the data counts as left-right
                    ' symmetric.
                    QSum(0) = QSum(0) + DC.B.Candelas(CdVI, DC.B.HorizontalCenterIndex - 1) + DC.B.Candelas(CdVI, 0)
                    QSum(1) = QSum(1) + DC.B.Candelas(CdVI, DC.B.HorizontalCenterIndex + 1) + DC.B.Candelas(CdVI, DC.B.HorizontalCount - 1)
                Next CdVI
            Catch ex As Exception
                'Probably not centered but already done in Convert centering
            End Try

            ' This is exact Single equality, so any difference between the two side sums,
            ' however small, marks the sides as different.
            DC.B.Quadrants(1) = Not (QSum(0) = QSum(1))

            For CdHI = 0 To DC.B.HorizontalCount - 1
                ' This loop is not inside the Try, so a grid with fewer than three vertical
                ' rows throws out of this function.
                QSum(2) = QSum(2) + DC.B.Candelas(DC.B.VerticalCenterIndex - 1, CdHI) + DC.B.Candelas(0, CdHI)
                QSum(3) = QSum(3) + DC.B.Candelas(DC.B.VerticalCenterIndex + 1, CdHI) + DC.B.Candelas(DC.B.VerticalCount - 1, CdHI)
            Next CdHI
            Me.Quadrants(2) = Not (QSum(2) = QSum(3))
            ' Symmetry is set here only for Type B input. This method leaves it untouched for
            ' other types.
            If DC.PhotometryType = FormatTypes.TypeB Then
                If QSum(0) = QSum(1) And QSum(2) = QSum(3) Then
                    DC.Symmetry = Symmetry.QuadSymmetrical
                ElseIf QSum(0) = QSum(1) Then
                    DC.Symmetry = Symmetry.Symmetrical
                Else
                    DC.Symmetry = Symmetry.UnSymmetrical
                End If
            End If
            DC.B.Quadrants(3) = DC.B.Quadrants(2)

            'Note that the vertical spread is considered useless for sag or curve.
            'Reasoning: The maximum candela value
            'is not necessarily at the top of the lens, and is not at the bottom from the
            'top of the lens to the bottom of the lens.  The computer does not measure Type B,
            'it measures Type C, and rotates it into type B.  Thus it takes various geometer
            'algorhythms to actually extract a beam and field spread from a
            'B to B distribution caused by flared lenses (sag).  There are no
            'simple answers.
            '
            'There can only be two beams in the B distribution for asymmetrical tilt
            'distributions.  The center from a nadir view for the first beam isn't the
            'same center as the second beam from nadir.  The first beam vertical spread
            'probably won't be the same as the second beam.
        End If

        Return DC.HasFloodData

    End Function

    Private Function GetHorSpread(ByRef TestCa As Single) As Single
        '0.5 (Half Candela value) is '3 db down '?
        'NEMA protocal for horizontal beam spread
        'At the vertical beam center, find the angles from the horizontal beam center to
        'either side of the point where the candela reaches 50% of Max Cd. Add these two
        'angles and the answer is the horizontal beam spread.
        'This includes all of the light above 50% of the peak candela value.

        'Calculate (Horizontal) Beam Spread vert angle = vert angle of 0
        'Hor angle where 0.5 Max is on each side of the Max Cd for Hor angle
        'Then the Beam Spread Vert = absolute value of the (first Hor angle - second
        'Hor angle) multiplied by the ratio of the two Cds for the first interval
        Dim Vindex As Short = DC.B.MaxCdVertIndex
        Dim MaxHindex As Short
        Dim AngleInt, percentage As Single
        Dim Interval As Integer
        Dim TempLeft As Single = 0
        Dim TempRight As Single = 0
        Dim returnVal As Single

        'Go left from maximum
        For MaxHindex = DC.B.MaxCdHorIndex To 0 Step -1
            ' The walk starts at the peak, which always meets TestCa because TestCa is a
            ' fraction of a non-negative MaxCdValue. So the Else branch never runs on the
            ' first pass, and MaxHindex + 1 below is always a visited column.
            If DC.B.Candelas(Vindex, MaxHindex) >= TestCa Then
                'Keep going left
                Interval = Interval + 1
            Else
                'Add interval distance to difference 0.5 offset after first angle found
                If Interval > 1 Then
                    ' This spans from the peak to the last column at or above TestCa; the part
                    ' of the next step up to the crossing is added below. Example: with 5°
                    ' steps and columns at 0°, -5° and -10° passing, the result is 10 + 5 × (1
                    ' - percentage).
                    TempLeft = DC.B.Horizontals(DC.B.MaxCdHorIndex) - _
                               DC.B.Horizontals(MaxHindex + 1)
                End If

                percentage = GetPercMult(TestCa, DC.B.Candelas(Vindex, MaxHindex), _
                                         DC.B.Candelas(Vindex, MaxHindex + 1))
                AngleInt = Math.Abs(DC.B.Horizontals(MaxHindex + 1) - _
                                    DC.B.Horizontals(MaxHindex))

                'add TempLeft when the intervals are > 1
                '0.5 interval offset
                TempLeft = TempLeft + AngleInt - (AngleInt * percentage)
                Exit For
            End If
        Next MaxHindex

        ' Interval is reset for the right walk. If a walk reaches the grid edge without a
        ' value below TestCa, that side adds 0.
        Interval = 0
        For MaxHindex = DC.B.MaxCdHorIndex To DC.B.HorizontalCount - 1
            If DC.B.Candelas(Vindex, MaxHindex) >= TestCa Then
                Interval = Interval + 1
            Else
                'Calculate 0.5 offset before currently added to first angle found
                If Interval > 1 Then
                    TempRight = DC.B.Horizontals(MaxHindex - 1) - _
                                DC.B.Horizontals(DC.B.MaxCdHorIndex)
                End If
                percentage = GetPercMult(TestCa, DC.B.Candelas(Vindex, MaxHindex), _
                                         DC.B.Candelas(Vindex, MaxHindex - 1))
                AngleInt = Math.Abs(DC.B.Horizontals(MaxHindex) - _
                                    DC.B.Horizontals(MaxHindex - 1))

                'add tempRight when the intervals are > 1
                TempRight = TempRight + AngleInt - (AngleInt * percentage)
                Exit For

            End If
        Next MaxHindex

        returnVal = TempLeft + TempRight

        'no horizontal beam spread
        If returnVal <= 0 Then
            ' -1 is the no-spread sentinel. The ...String properties print it as n/a, and
            ' NemaTypeString treats it as missing.
            returnVal = -1
        End If

        Return returnVal
    End Function

    Private Function GetVertSpread(ByRef TestCa As Single) As Single
        Dim Hindex As Short = DC.B.MaxCdHorIndex
        Dim Vindex As Short = DC.B.MaxCdVertIndex
        Dim AngleInt, percentage As Single
        Dim Interval As Integer
        Dim TempLeft, tempright As Single
        Dim Op As Boolean = Nothing

        For Vindex = DC.B.MaxCdVertIndex To 0 Step -1
            If DC.B.Candelas(Vindex, Hindex) >= TestCa Then
                Op = True
                Interval = Interval + 1
            Else
                If Interval > 1 Then
                    TempLeft = DC.B.Verticals(Vindex + 1) - DC.B.Verticals(DC.B.MaxCdVertIndex)
                End If
                percentage = GetPercMult(TestCa, DC.B.Candelas(Vindex + 1, Hindex), _
                                         DC.B.Candelas(Vindex, Hindex))
                AngleInt = Math.Abs(DC.B.Verticals(Vindex) - DC.B.Verticals(Vindex + 1))
                TempLeft = TempLeft + AngleInt - (AngleInt * percentage)
                Exit For
            End If
        Next Vindex
        'If spread is still 0 but at least one Ca was found above
        'TestCa, then return the distance to the bottom
        'hemisphere.
        If TempLeft = 0 And Op Then
            ' Op is always set on the first pass because the peak meets TestCa, so this
            ' applies whenever TempLeft ends at 0. Example: a peak at vertical 30 gives 60.
            ' The other side has no such fallback.
            TempLeft = 90 - DC.B.Verticals(DC.B.MaxCdVertIndex)
        End If

        Interval = 0
        Op = False
        For Vindex = DC.B.MaxCdVertIndex To DC.B.VerticalCount - 1
            If DC.B.Candelas(Vindex, Hindex) >= TestCa Then
                Op = True
                Interval = Interval + 1
            Else
                If Interval > 1 Then
                    tempright = DC.B.Verticals(DC.B.MaxCdVertIndex) - DC.B.Verticals(Vindex - 1)
                End If
                percentage = GetPercMult(TestCa, DC.B.Candelas(Vindex, Hindex), _
                                         DC.B.Candelas(Vindex - 1, Hindex))
                AngleInt = Math.Abs(DC.B.Verticals(Vindex) - DC.B.Verticals(Vindex - 1))
                tempright = tempright + AngleInt - (AngleInt * percentage)
                Exit For
            End If
        Next
        Dim returnVal As Single = TempLeft + tempright

        'no vertical beam spread
        If returnVal <= 0 Then
            returnVal = -1
        End If
        Return returnVal
    End Function

    Public Function GetNemaIndexFromAngle(ByRef AngSpread As Single) As Short
        ' AngSpread is ByRef, so the caller's variable, including a field such as
        ' FieldSpreadHor, is rounded to one decimal in place. Spreads up to 18 map to 1 and
        ' those above 130 map to 7. 46.0 gives 3 and 46.1 gives 4. A NaN matches no branch,
        ' and the function returns 0.
        AngSpread = Math.Round(AngSpread, 1)
        If AngSpread <= 10 Then
            GetNemaIndexFromAngle = 1
        ElseIf AngSpread > 10 And AngSpread <= 18 Then
            GetNemaIndexFromAngle = 1
        ElseIf AngSpread > 18 And AngSpread <= 29 Then
            GetNemaIndexFromAngle = 2
        ElseIf AngSpread > 29 And AngSpread <= 46 Then
            GetNemaIndexFromAngle = 3
        ElseIf AngSpread > 46 And AngSpread <= 70 Then
            GetNemaIndexFromAngle = 4
        ElseIf AngSpread > 70 And AngSpread <= 100 Then
            GetNemaIndexFromAngle = 5
        ElseIf AngSpread > 100 And AngSpread <= 130 Then
            GetNemaIndexFromAngle = 6
        ElseIf AngSpread > 130 Then
            GetNemaIndexFromAngle = 7
        End If

    End Function

    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        Dim Hindex As Integer
        For Hindex = 0 To HorizontalCount - 1
            ' An exact Single comparison, so the angle must equal the stored value exactly. A
            ' result of -1 means no match.
            If Me.Horizontals(Hindex) = Angle Then
                GetHorizontalIndex = Hindex
                Exit Function
            End If
        Next Hindex
        'If we are here there is a problem!
        GetHorizontalIndex = -1
    End Function

    Public Function GetVerticalIndex(ByVal Angle As Single) As Integer
        Dim Vindex As Integer
        For Vindex = 0 To VerticalCount - 1
            If Me.Verticals(Vindex) = Angle Then
                GetVerticalIndex = Vindex
                Exit Function
            End If
        Next Vindex
        'If we are here there is a problem!
        GetVerticalIndex = -1
    End Function

    Private Sub GetLUdata()

        ReDim DC.B.LumenData(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
        ReDim DC.B.LumenCaData(DC.B.VerticalCount - 1, DC.B.HorizontalCount - 1)
        Dim ZoneK As Single
        Dim Hindex, Vindex, OldH, OldV As Short
        Dim VertInt, CaLeft, CaRight, CaUp, CaDown, CaTopInt, CaBotInt, CaFinal, Lumens As Single
        Dim MaxLumens, BeamLumens, FieldLumens, TotalLumens As Single
        OldH = 0 : OldV = 0

        ' Each zone spans two adjacent grid lines in each direction. With fewer than two rows
        ' or columns, no zone exists and all totals stay 0.
        For Hindex = 0 To DC.B.HorizontalCount - 2
            For Vindex = 0 To DC.B.VerticalCount - 2
                CaLeft = DC.B.Candelas(Vindex, Hindex)
                CaUp = DC.B.Candelas(Vindex + 1, Hindex)
                CaRight = DC.B.Candelas(Vindex, Hindex + 1)
                CaDown = DC.B.Candelas(Vindex + 1, Hindex + 1)

                'Get vertical interval
                VertInt = CalcAngleInterval(DC.B.Verticals(Vindex + 1), DC.B.Verticals(Vindex))
                'Get horizontal step per interval for B
                ZoneK = CalcZoneK_B(VertInt, DC.B.Horizontals(Hindex), DC.B.Horizontals(Hindex + 1))
                'Get the average Cd for both intervals, then multiply it by the zone constant
                CaTopInt = GetRatio(CaLeft, CaUp, 0.5)
                CaBotInt = GetRatio(CaRight, CaDown, 0.5)
                'Now get the average Cd for the ratio of the two
                CaFinal = GetRatio(CaTopInt, CaBotInt, 0.5)

                Lumens = CaFinal * ZoneK
                TotalLumens = TotalLumens + Lumens

                If Lumens > MaxLumens Then
                    MaxLumens = Lumens
                End If
                ' Beam lumens are always a subset of field lumens, because the beam threshold
                ' (50% of peak) is never below the field threshold (10%) when the peak is
                ' non-negative.
                If CaFinal >= DC.B.CandelaValue_Field Then
                    FieldLumens = FieldLumens + Lumens
                    If CaFinal >= DC.B.CandelaValue_Beam Then
                        BeamLumens = BeamLumens + Lumens
                    End If
                End If
                ' OldV and OldH track Vindex and Hindex, so each zone is stored at its
                ' first-corner index. The last row and column of both arrays stay 0.
                DC.B.LumenCaData(OldV, OldH) = CaFinal

                DC.B.LumenData(OldV, OldH) = Lumens
                OldV = OldV + 1
            Next Vindex
            OldV = 0 : OldH = OldH + 1
        Next Hindex

        DC.B.LumensTotal = TotalLumens
        DC.B.LumensBeam = BeamLumens
        DC.B.LumensField = FieldLumens
        DC.B.LumensMax = MaxLumens

    End Sub

    ''' <summary>
    ''' Solid angle of one Type B zone: the vertical interval in radians times the difference of
    ''' the sines of the two horizontal angles, with 57.29578 degrees per radian. Example: a 5°
    ''' vertical interval between horizontals 0° and 5° gives 0.08727 × 0.08716 ≈ 0.0076 sr.
    ''' </summary>
    Private Function CalcZoneK_B(ByRef Vert_Interval As Single, ByRef HorLeft As Single, ByRef HorRight As Single) As Single

        'steradian portions will change according  to VertInterval
        'This interval portion only would need to be calculated once for each VertAngle bin in
        'the second worksheet or betwen top ca and bottom ca
        Return CSng(Vert_Interval * Math.PI * (Math.Sin(HorRight / Radian) - Math.Sin(HorLeft / Radian))) / 180

    End Function

    ''' <summary>
    ''' Interpolates the candela at vertical v and horizontal h from the surrounding grid
    ''' points. The vertical bracket test expects Verticals in descending order, and the
    ''' horizontal one expects Horizontals ascending. A percent or VPct of exactly 1 marks an
    ''' exact hit on that row or column; a bracketed value is always strictly between 0 and 1.
    ''' Example: verticals 20 and 10 with v = 15 give percent 0.5, and horizontals 0 and 5 with
    ''' h = 2 give VPct 0.4.
    ''' </summary>
    Public Function GetCAFromB(ByRef v As Single, ByRef h As Single) As Single
        Dim percent, lft, rht, VPct, HPct, VCa, CaValue As Single
        Dim Index, VLow, VHigh, HLow, HHigh As Short
        GetCAFromB = 0
        percent = 1
        For Index = 1 To VerticalCount - 1
            VLow = Index - 1
            VHigh = Index
            If Verticals(VLow) = v Then Exit For
            If Verticals(VLow) > v And Verticals(VHigh) < v Then
                percent = (v - Verticals(VLow)) / (Verticals(VHigh) - Verticals(VLow))
                Exit For
            End If
        Next
        If Not (Verticals(VLow) = v Or (Verticals(VLow) > v And Verticals(VHigh) < v)) Then
            If Verticals(VerticalCount - 1) <> v Then Return 0
            VLow = VerticalCount - 1
        End If
        VPct = -1
        For Index = 0 To HorizontalCount - 1
            HLow = Index
            HHigh = Index + 1
            If Horizontals(HLow) = h OrElse HorizontalCount = 1 Then
                VPct = 1
                Exit For
            End If
            If Horizontals(HLow) < h And Horizontals(HHigh) > h Then
                VPct = (h - Horizontals(HLow)) / (Horizontals(HHigh) - Horizontals(HLow))
                Exit For
            End If
        Next
        If VPct <> -1 Or percent <> -1 Then 'Not VPct = NULL
            ' Here 1 is the exact-hit marker, so the single grid cell is used without
            ' blending.
            If percent = 1 And VPct = 1 Then
                CaValue = Candelas(VLow, HLow)
            Else
                If percent <> 1 And VPct = 1 Then
                    lft = Candelas(VLow, HLow)
                    rht = Candelas(VHigh, HLow)
                    CaValue = GetRatio(lft, rht, percent)
                Else
                    If percent = 1 And VPct <> 1 Then
                        lft = Candelas(VLow, HLow)
                        rht = Candelas(VLow, HHigh)
                        CaValue = GetRatio(lft, rht, VPct)
                    Else
                        lft = Candelas(VLow, HLow)
                        rht = Candelas(VHigh, HLow)
                        HPct = GetRatio(lft, rht, percent)
                        lft = Candelas(VLow, HHigh)
                        rht = Candelas(VHigh, HHigh)
                        VCa = GetRatio(lft, rht, percent)
                        CaValue = GetRatio(HPct, VCa, VPct)
                    End If
                End If
            End If
            GetCAFromB = CaValue
        End If
        Return GetCAFromB
    End Function

    Public Sub New(ByVal myDataClass As DataClass) 'Class: B type photometric data
        MyBase.New()
        ' Every calculation reads through DC, so it must be set here. A Nothing value fails
        ' with NullReferenceException on first use.
        Me.DC = myDataClass

    End Sub

End Class
