''' <summary>
''' Holds copies of the DataClass raw arrays (lhorA, lVertA, lData) in the inherited Horizontals,
''' Verticals and Candelas, and computes total and blockage lumens from DC.C.
''' </summary>
Public Class OWLPhotometry
    Inherits BasePhotometry
    Protected DC As DataClass
    Protected mGainRange As Single = 1.0!
    Protected mFineGain As Single = 1.0!
    Protected mOriginalPhotometryType As Enums.FormatTypes
    Protected mOriginalPhotometryString As String
    Property OriginalPhotometryType As Enums.FormatTypes
        Get
            Return mOriginalPhotometryType
        End Get
        Set(value As Enums.FormatTypes)
            mOriginalPhotometryType = value
        End Set
    End Property
    Property GainRange As Single
        Get
            Return mGainRange
        End Get
        Set(ByVal value As Single)
            mGainRange = value
        End Set
    End Property

    Property FineGain As Single
        Get
            Return mFineGain
        End Get
        Set(ByVal value As Single)
            mFineGain = value
        End Set
    End Property

    Enum BlockageTypes
        AsTested
        Upper
        Lower
    End Enum

    Property DataClass As DataClass
        Get
            Return DC
        End Get
        Set(ByVal value As DataClass)
            DC = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputes the horizontal averages and lumen sums from DC.C on every call; the chosen sum is
    ''' rounded to 2 decimals. If TotalLumenSum exits early the sums stay 0 and 0 is returned.
    ''' </summary>
    Function GetBlockage(ByVal BlockageType As BlockageTypes) As Single
        GetBlockage = 0
        Dim lumenSum, upperBlockageLumenSum, lowerBlockageLumenSum As Single
        Dim HzAvg() As Single

        'get horizontal average values
        HorizontalAverage(DC.C, HzAvg)
        'get total lumen sum, upper blockage lumen sum, lower blockage lumen sum
        TotalLumenSum(DC.C, HzAvg, lumenSum, upperBlockageLumenSum, lowerBlockageLumenSum)

        Select Case BlockageType
            Case BlockageTypes.AsTested
                GetBlockage = lumenSum
            Case BlockageTypes.Upper
                GetBlockage = upperBlockageLumenSum
            Case BlockageTypes.Lower
                GetBlockage = lowerBlockageLumenSum
        End Select
        Return Math.Round(GetBlockage, 2)
    End Function

    Function MinusStrayLight(ByVal StrayLightTest As DataClass) As Boolean
        MinusStrayLight = True
        ' A VerticalCount of 0 is taken to mean the stray light test has not been calculated yet.
        If StrayLightTest.C.VerticalCount = 0 Then StrayLightTest.RunCalculations(False, False)
        Dim testCd As Single
        Dim i, j As Integer
        For i = 0 To DC.lHorNum - 1
            For j = 0 To DC.lVertNum - 1
                ' Only DC.lData is changed, in place. CInt rounds halves to the even integer, so
                ' 12.5 becomes 12 and 13.5 becomes 14. The function always returns True.
                testCd = DC.lData(j, i) - StrayLightTest.C.GetCAFromC(DC.lVertA(j), DC.lhorA(i))
                If testCd < 0 Then testCd = 0
                DC.lData(j, i) = CInt(testCd)
            Next
        Next
    End Function

    ''' <summary>
    ''' Writes this object's arrays back into DC and restores the photometry type saved by
    ''' CopyDataClassArrays. ReDim without Preserve discards DC's previous arrays, so each count is
    ''' set before the ReDim that uses it.
    ''' </summary>
    Public Function RestoreMyDataClass() As Boolean
        RestoreMyDataClass = True

        DC.lHorNum = HorizontalCount
        ReDim DC.lhorA(DC.lHorNum)

        Dim i, j As Integer
        For i = 0 To DC.lHorNum - 1
            DC.lhorA(i) = Horizontals(i)
        Next

        DC.lVertNum = VerticalCount
        ReDim DC.lVertA(DC.lVertNum - 1)

        For j = 0 To DC.lVertNum - 1
            DC.lVertA(j) = Verticals(j)
        Next

        ReDim DC.lData(DC.lVertNum - 1, DC.lHorNum - 1)

        Dim tempCd As Single
        For i = 0 To DC.lHorNum - 1
            For j = 0 To DC.lVertNum - 1
                tempCd = Candelas(j, i)
                DC.lData(j, i) = tempCd
            Next
        Next

        DC.PhotometryType = mOriginalPhotometryType
        DC.PhotometryTypeStr = mOriginalPhotometryString
    End Function

    Public Sub CopyDataClassArrays()
        CopyDataClassArrays(DC.OWL)
    End Sub

    ''' <summary>
    ''' Copies into owl, with the photometry type and string that RestoreMyDataClass puts back.
    ''' </summary>
    Public Sub CopyDataClassArrays(ByVal owl As OWLPhotometry)
        Dim i, j As Integer
        Dim tempCd As Single
        'make arrays same size.
        owl.HorizontalCount = DC.lHorNum
        ReDim owl.Horizontals(owl.HorizontalCount - 1)
        For i = 0 To DC.lHorNum - 1
            owl.Horizontals(i) = DC.lhorA(i)
        Next

        owl.VerticalCount = DC.lVertNum
        ReDim owl.Verticals(DC.lVertNum - 1)

        For j = 0 To DC.lVertNum - 1
            owl.Verticals(j) = DC.lVertA(j)
        Next

        ReDim owl.Candelas(DC.lVertNum - 1, DC.lHorNum - 1)

        For i = 0 To DC.lHorNum - 1
            For j = 0 To DC.lVertNum - 1
                tempCd = DC.lData(j, i)
                owl.Candelas(j, i) = tempCd
            Next
        Next
        owl.mOriginalPhotometryType = DC.PhotometryType
        owl.mOriginalPhotometryString = DC.PhotometryTypeStr
    End Sub
    Sub New(ByVal myDataClass As DataClass)
        DC = myDataClass
    End Sub
    ''' <summary>
    ''' MemberwiseClone is shallow; the clone shares reference members with this instance until they
    ''' are replaced.
    ''' </summary>
    Public Overridable Function Clone(ByVal dc As DataClass) As Object
        ' Makes a duplicate of this instance
        Dim owl As OWLPhotometry = CType(MyBase.MemberwiseClone(), OWLPhotometry)
        owl.DC = dc
        ' CopyDataClassArrays runs on this instance, so the copied arrays come from this
        ' instance's DC, not from dc.
        CopyDataClassArrays(owl)
        dc.OWL.DataClass = dc
        Return owl
    End Function

    '*******************************************************************************
    ' * Sub:		TotalLumenSum                                                      *
    ' *                                                                             *
    ' * Purpose:	To calculate the total lumens and the upper and lower blockage	*
    ' * in lumens.                                                                  *
    ' *******************************************************************************
    Public Sub TotalLumenSum(ByVal C As CPhotometry, ByVal xf_HzAverage() As Single, ByRef xf_TotalLumens As Single, ByRef xf_UpperBlockageLumenSum As Single, ByRef xf_LowerBlockageLumenSum As Single)
        ' Needs at least two verticals, three when the first vertical is between 0 and 10 degrees,
        ' with xf_HzAverage indexed like C.Verticals. Each zone's lumens are cd * 2 * pi *
        ' (cos(lower) - cos(upper)); 1000 cd over 0 to 10 degrees gives about 95.5 lm.
        Dim FlagForUBTDCalculated As Long = 0
        Dim i As Long

        ' * Use a four point algorithm to calculate the total lumens given the
        ' * assumption that the intensity curve between any two adjacent vertical
        ' * planes is a smooth one.

        Dim lowAngle, highAngle, lumenSum As Single
        Dim lumenSumTo60, lumenSumTo90, lumenSumTo120 As Single

        'the following procedure defines the line segments as the following:

        '-------------------------------------------------------------------------
        '                      |
        '               c      |                  g
        '                      |  b         f
        '           ___________|______a__e____________________
        '                      |
        '                     d|
        '
        ' ac is the first part of the original curve for which  lumen = Ha(bcd)
        ' cg is the second part of the original curve for which lumens = Ha(fcg)
        '
        ' [lumen = area of bcd + area of fcg = Ha(bcd) + Ha(fcg)]
        '
        ' The adjusted peak value is: Ha(cf)
        '
        ' Total lumen = Ha(bcd) + Ha(fcg) + Ha(cf)
        '-------------------------------------------------------------------------

        Dim voffset As Single
        ' voffset is the first vertical index the loop handles. Its First_angle equals the upper
        ' edge of the rings already summed, so no zone is counted twice.
        If C.Verticals(0) = 0 Then
            ' * Sum the data between 0-deg. and half of the first vertical step.
            xf_TotalLumens = ((xf_HzAverage(0) - xf_HzAverage(1)) / 4! + xf_HzAverage(0)) * 2 * Math.PI * (Math.Cos(C.Verticals(0) * Math.PI / 180) - Math.Cos(C.Verticals(1) / 2! * Math.PI / 180))
            voffset = 1.0!
        ElseIf (C.Verticals(0) < 10) Then
            'Handle a vertical range without symmetry where the 0 to X-deg. has no data
            Dim tld As Single
            ' Example: with verticals 2.5, 10, 20 the first ring is 0 to 5 degrees and the second
            ' runs from 5 to 15 degrees, so the loop starts at index 2.
            If (C.Verticals(0) * 2 < C.Verticals(1)) Then
                'X is less than half the first vertical step, so integrate the ring from 0 - 2X,
                'then the ring from 2X to the midpoint of the 2nd and 3rd verticals
                xf_TotalLumens = xf_HzAverage(0) * 2 * Math.PI * (Math.Cos(0) - Math.Cos(2 * C.Verticals(0) * Math.PI / 180))
                tld = xf_HzAverage(0) + ((xf_HzAverage(1) - xf_HzAverage(0)) * (C.Verticals(0) / (C.Verticals(1) - C.Verticals(0))))
                tld = (tld + (xf_HzAverage(1) + xf_HzAverage(2)) / 2) / 2
                xf_TotalLumens += tld * 2 * Math.PI * (Math.Cos(2 * C.Verticals(0) * Math.PI / 180) - Math.Cos(((C.Verticals(2) + C.Verticals(1)) / 2) * Math.PI / 180))
                voffset = 2.0!
            Else
                'integrate the ring from 0 to the midpoint of the first two verticals
                xf_TotalLumens = xf_HzAverage(0) * 2 * Math.PI * (Math.Cos(0) - Math.Cos(((C.Verticals(1) + C.Verticals(0)) / 2) * Math.PI / 180))

                voffset = 1.0!
            End If
        Else
            ' Shows a dialog and leaves the ByRef outputs unchanged.
            MsgBox("1st vertical angle must be close to 0-deg to calc lumen sum")
            Exit Sub
        End If

        For i = voffset To C.VerticalCount - 2
            ' * First_angle is defined at the point that crosses the X-axis between
            ' * point b and e.
            ' * Second_angle is defined at the point that crosses the X-axis between
            ' * point e and f.
            Dim First_angle, Second_angle As Single
            First_angle = (C.Verticals(i) + C.Verticals(i - 1)) / 2
            Second_angle = (C.Verticals(i + 1) + C.Verticals(i)) / 2

            Dim average_vertical_angle As Single = (First_angle + Second_angle) / 2
            Dim CandelasForAverageAngle As Single

            ' The zone midpoint equals Verticals(i) only for even spacing; with verticals 10, 20,
            ' 40 the zone is 15 to 30 and its midpoint 22.5 is interpolated between 20 and 40.
            If (average_vertical_angle = C.Verticals(i)) Then
                ' * If the average_vertical_angle is the same as the current vertical
                ' * angle, just assign the cd value to the average cd value.
                CandelasForAverageAngle = xf_HzAverage(i)

            ElseIf (average_vertical_angle > C.Verticals(i)) Then
                ' * Otherwise the value at the average vertical angle is interpolated
                ' * from the neighbouring vertical angles.
                CandelasForAverageAngle = ((average_vertical_angle - C.Verticals(i)) / (C.Verticals(i + 1) - C.Verticals(i))) * (xf_HzAverage(i + 1) - xf_HzAverage(i)) + xf_HzAverage(i)

            Else
                CandelasForAverageAngle = ((average_vertical_angle - C.Verticals(i - 1)) / (C.Verticals(i) - C.Verticals(i - 1))) * (xf_HzAverage(i) - xf_HzAverage(i - 1)) + xf_HzAverage(i - 1)

            End If

            ' * Lumens of the zone between First_angle and Second_angle
            lumenSum = CandelasForAverageAngle * 2 * Math.PI * (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(Second_angle * Math.PI / 180))

            ' The flag steps 0, 1, 2, 3 so the sums to 60, 90 and 120 degrees are each taken once,
            ' in that order, and at most one per zone. Each adds the part of this zone's lumens
            ' lying below the boundary, in cos terms, to the total before this zone. If the data
            ' stops short of a boundary, that sum stays 0.
            If (Second_angle >= 120 And FlagForUBTDCalculated = 2) Then
                lumenSumTo120 = xf_TotalLumens + lumenSum * (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(120 * Math.PI / 180)) / (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(Second_angle * Math.PI / 180))
                FlagForUBTDCalculated = 3

            ElseIf (Second_angle >= 90 And FlagForUBTDCalculated = 1) Then
                lumenSumTo90 = xf_TotalLumens + lumenSum * (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(90 * Math.PI / 180)) / (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(Second_angle * Math.PI / 180))
                FlagForUBTDCalculated = 2
            ElseIf (Second_angle >= 60 And FlagForUBTDCalculated = 0) Then
                lumenSumTo60 = xf_TotalLumens + lumenSum * (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(60 * Math.PI / 180)) / (Math.Cos(First_angle * Math.PI / 180) - Math.Cos(Second_angle * Math.PI / 180))
                FlagForUBTDCalculated = 1
            End If

            xf_TotalLumens += lumenSum

        Next i

        ' * Add the area between the midpoint of the last two verticals and the last vertical
        lowAngle = (C.Verticals(C.VerticalCount - 2) + C.Verticals(C.VerticalCount - 1)) / 2
        highAngle = C.Verticals(C.VerticalCount - 1)
        lumenSum = ((xf_HzAverage(C.VerticalCount - 2) - xf_HzAverage(C.VerticalCount - 1)) / 4 + xf_HzAverage(C.VerticalCount - 1)) * 2 * Math.PI * (Math.Cos(lowAngle * Math.PI / 180) - Math.Cos(highAngle * Math.PI / 180))
        xf_TotalLumens += lumenSum

        ' * calculate the upper and lower blockage from the lumen sums at 60, 90 and 120-deg.
        If ((lumenSumTo90 - lumenSumTo60) * lumenSumTo60 <> 0) Then
            ' Extrapolates from the three partial sums; the guard avoids division by zero. With
            ' sums 400, 700 and 900 the upper value is 900 + 200 / 300 * 400, about 1167, before
            ' clamping.
            xf_UpperBlockageLumenSum = lumenSumTo120 + (lumenSumTo120 - lumenSumTo90) / (lumenSumTo90 - lumenSumTo60) * lumenSumTo60
        Else
            xf_UpperBlockageLumenSum = 0.0!
        End If

        If ((lumenSumTo120 - lumenSumTo90) * (xf_TotalLumens - lumenSumTo120) <> 0) Then
            xf_LowerBlockageLumenSum = xf_TotalLumens - lumenSumTo60 + (lumenSumTo90 - lumenSumTo60) / (lumenSumTo120 - lumenSumTo90) * (xf_TotalLumens - lumenSumTo120)
        Else
            xf_LowerBlockageLumenSum = 0.0!
        End If
        ' Both results are clamped to between the total and 3% above it; a total of 1000 gives
        ' 1000 to 1030.
        If (xf_UpperBlockageLumenSum < xf_TotalLumens) Then xf_UpperBlockageLumenSum = xf_TotalLumens
        If (xf_LowerBlockageLumenSum < xf_TotalLumens) Then xf_LowerBlockageLumenSum = xf_TotalLumens
        If xf_UpperBlockageLumenSum > xf_TotalLumens * 1.03 Then
            xf_UpperBlockageLumenSum = xf_TotalLumens * 1.03
        End If
        If xf_LowerBlockageLumenSum > xf_TotalLumens * 1.03 Then
            xf_LowerBlockageLumenSum = xf_TotalLumens * 1.03
        End If

    End Sub
    '*******************************************************************************
    ' * sub: HorizontalAverage                                                      *
    ' *                                                                             *
    ' * Purpose:	To calculate the horizontal average value for each		*
    ' * 		vertical angle 						 	*
    ' *******************************************************************************
    Public Sub HorizontalAverage(ByVal C As CPhotometry, ByRef xf_HzAverage() As Single)
        Dim h, v As Long
        Dim deltaMu As Single
        ' * Define the horizontal average array
        ReDim xf_HzAverage(C.VerticalCount)
        ' * Calculate the horizontal average value for each vertical angle
        For v = 0 To C.VerticalCount - 1
            ' * The average is weighted by deltaMu, the horizontal span each plane
            ' * covers; the range of horizontal angles is assumed to cover the
            ' * entire 360 degrees.
            If ((C.HorizontalCount = 1)) Then
                ' A single plane is used as the average unchanged.
                xf_HzAverage(v) = C.Candelas(v, 0)
            Else
                ' Each plane is weighted by the span from its previous to its next neighbour,
                ' wrapping at the ends. The weights always sum to 720, each span counting twice,
                ' hence the divide. With 0, 90, 180, 270 each weight is 180; with 0, 45, 90 they
                ' are 315, 90, 315, so the end planes dominate when data does not cover the full
                ' circle.
                deltaMu = 360.0! - C.Horizontals(C.HorizontalCount - 1) + C.Horizontals(1)
                xf_HzAverage(v) = C.Candelas(v, 0) * deltaMu
                For h = 1 To C.HorizontalCount - 2
                    deltaMu = C.Horizontals(h + 1) - C.Horizontals(h - 1)
                    xf_HzAverage(v) = xf_HzAverage(v) + C.Candelas(v, h) * deltaMu
                Next
                deltaMu = 360.0! + C.Horizontals(0) - C.Horizontals(C.HorizontalCount - 2)
                xf_HzAverage(v) = xf_HzAverage(v) + C.Candelas(v, C.HorizontalCount - 1) * deltaMu
                xf_HzAverage(v) = xf_HzAverage(v) / 720
            End If

        Next v

    End Sub

End Class
