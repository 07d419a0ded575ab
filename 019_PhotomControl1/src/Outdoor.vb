''' <summary>
''' Derives outdoor lighting classifications from the intensity grid and lamp lumen total reached
''' through DC. It produces zonal lumen sums, a B/U/G rating string, roadway distribution types,
''' cutoff classes, a utilization figure and an HTML summary table. CalculateLCSLumens integrates
''' the grid into ten angular zones plus a residual, caches them in mLumenCS and serves them lazily
''' through LCS. The rating, the nighttime check and the HTML table all read those sums.
''' CalculateRoadwayTypes fills mRoadAlong and mRoadAcross, GetBUGRatingString fills mBugRating, and
''' IsQuadrilateralSymmetric and both cutoff properties are recomputed on every read.
''' </summary>
Public Class Outdoor
    ''' <summary>
    ''' Set only by the constructor, and every method below reads through it, so whatever it refers
    ''' to must be loaded before any property here is read.
    ''' </summary>
    Protected DC As DataClass

    ''' <summary>
    ''' Both fields start empty. RoadClassAlong, RoadClassAcross and RoadClassString treat both
    ''' being empty together as not yet calculated, while GetBUGRatingString checks mRoadAcross
    ''' alone.
    ''' </summary>
    Protected mRoadAlong As String = ""
    Protected mRoadAcross As String = ""

    ''' <summary>
    ''' Guards the cached zone sums in mLumenCS. Nothing shown clears it after CalculateLCSLumens
    ''' runs, so later changes reached through DC are not picked up by LCS.
    ''' </summary>
    Protected mLCSCalced As Boolean = False

    ''' <summary>
    ''' Zone sums and percentages written by CalculateLCSLumens and read through LCS, which fills
    ''' the structure on first use.
    ''' </summary>
    Protected mLumenCS As Enums.LCSValues

    ''' <summary>
    ''' True only when all three tests hold: the upper hemisphere was tested, CutoffClassification
    ''' returns exactly "Full Cutoff", and GetPercent of the summed forward and back 80-to-90 degree
    ''' zones against DC.LampLUTotal is at most 10.
    ''' </summary>
    Public ReadOnly Property IsABLNighttimeFriendly() As Boolean
        Get
            If DC.C.HasUpperHemisphereTested Then
                If CutoffClassification = "Full Cutoff" Then
                    If GetPercent(LCS.BVH + LCS.FVH, DC.LampLUTotal) <= 10 Then Return True
                End If
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Runs CalculateLCSLumens on the first read, and that routine sets mLCSCalced itself, so later
    ''' reads return the stored structure without integrating again.
    ''' </summary>
    Public ReadOnly Property LCS() As Enums.LCSValues
        Get
            If mLCSCalced = False Then CalculateLCSLumens()
            Return mLumenCS
        End Get
    End Property
    ''' <summary>
    ''' Filled by GetBUGRatingString. mIsBugCalculated lets BugRating run that method only once per
    ''' instance.
    ''' </summary>
    Protected mBugRating As Enums.Bug
    Protected mIsBugCalculated As Boolean = False

    ''' <summary>
    ''' Only stores the reference and resets the lazy fields; no calculation happens until a
    ''' property or method is called.
    ''' </summary>
    Public Sub New(ByVal MyDataclass As DataClass)
        DC = MyDataclass
        mLCSCalced = False
        mRoadAcross = ""
        mRoadAlong = ""
    End Sub

    ''' <summary>
    ''' Sums grid values weighted by angular area over a strip on one side, StreetWidthByMH wide in
    ''' units where the vertical distance is 1, cut into slices a tenth of that unit deep. The swept
    ''' sum is doubled and divided by DC.LampLUTotal to give the returned b.
    ''' </summary>
    Public Function GetRoadwayCU(ByVal StreetWidthByMH As Single, ByVal Side As Enums.LuminaireSide) As Single


        Dim intVAngles(50) As Single
        Dim LumensByAngle(50) As Single

        Dim i As Integer
        Dim intNumSlices As Integer
        Dim sngLumensByArea As Single
        Dim sngPercentByArea As Single
        Dim sngVertval1 As Single
        Dim sngLumensInThisSegment As Single
        Dim sngArea As Single
        Dim sngTotalLumensSelected As Single
        Dim b As Single
        Dim SlicesOn10 As Integer
        Dim CU As Single
        Dim VertAngle As Single
        Dim HorAngle As Single
        Dim t As Single

        ' The house side looks up 180 − HorAngle, and the street-side branch below is otherwise
        ' identical, so any change to the slicing must be made in both.
        If Side = Enums.LuminaireSide.HouseSide Then
            sngTotalLumensSelected = 0
            ' Example: StreetWidthByMH 2.5 gives 25 slices. CInt rounds half to even, so 0.25
            ' gives 2.5 and then 2 slices, and anything under 0.05 gives 0 slices and a result of
            ' 0.
            SlicesOn10 = CInt(10 * StreetWidthByMH)
            For intNumSlices = 1 To SlicesOn10
                ' Vertical angle to the middle of slice n, in degrees, since 90 − atan(10/(n −
                ' 0.5)) equals atan((n − 0.5)/10). For n = 1 that is atan(0.05), about 2.86
                ' degrees; 57.29578 converts radians to degrees.
                sngVertval1 = CSng(90 - (Math.Atan(10 / (intNumSlices - 0.5))) * 57.29578F)
                ' Angular width of the slice in radians, from atan((n − 1)/10) to atan(n/10). For
                ' n = 1 it is atan(0.1) − 0, about 0.0997.
                sngArea = CSng((Math.Atan(intNumSlices / 10) - (Math.Atan((intNumSlices - 1) / 10))))
                ' Eighteen 5-degree steps sweep t from 5 to 90, and each step weights the slice by
                ' sin(t) − sin(t − 5), so the eighteen weights add up to sin 90 − sin 0 = 1.
                For i = 1 To 18
                    t = CSng(5 * i)
                    sngLumensInThisSegment = CSng(sngArea * (Math.Sin(t / 57.29578F) - Math.Sin((t - 5) / 57.29578F)))
                    ' Looks up the step's middle angle t − 2.5 paired with the slice angle; the
                    ' VertAngle and HorAngle read on the next lines come from this call.
                    modGlobal.GetCCoordsFromB((t - 2.5), sngVertval1, VertAngle, HorAngle)
                    ' With a single horizontal plane, that plane's own angle replaces whatever
                    ' horizontal angle the call produced.
                    If DC.C.HorizontalCount = 1 Then HorAngle = DC.C.Horizontals(0)
                    sngTotalLumensSelected = sngTotalLumensSelected + (DC.C.GetCAFromC(VertAngle, 180 - HorAngle)) * sngLumensInThisSegment
                Next i
            Next intNumSlices
            b = CSng(sngTotalLumensSelected * 2) / (DC.LampLUTotal)
            sngTotalLumensSelected = 0
        Else
            sngTotalLumensSelected = 0
            SlicesOn10 = CInt(10 * StreetWidthByMH)
            For intNumSlices = 1 To SlicesOn10
                sngVertval1 = CSng(90 - (Math.Atan(10 / (intNumSlices - 0.5))) * 57.29578F)
                sngArea = CSng((Math.Atan(intNumSlices / 10) - (Math.Atan((intNumSlices - 1) / 10))))
                For i = 1 To 18
                    t = CSng(5 * i)
                    sngLumensInThisSegment = CSng(sngArea * (Math.Sin(t / 57.29578F) - Math.Sin((t - 5) / 57.29578F)))
                    modGlobal.GetCCoordsFromB((t - 2.5), sngVertval1, VertAngle, HorAngle)
                    If DC.C.HorizontalCount = 1 Then HorAngle = DC.C.Horizontals(0)
                    ' The street side reads the grid at HorAngle unchanged, which is the only
                    ' difference from the house-side loop.
                    sngTotalLumensSelected = sngTotalLumensSelected + (DC.C.GetCAFromC(VertAngle, HorAngle)) * sngLumensInThisSegment
                Next i
            Next intNumSlices
            b = CSng(sngTotalLumensSelected * 2) / (DC.LampLUTotal)
            sngTotalLumensSelected = 0
        End If


        Return b
    End Function
    ''' <summary>
    ''' Rates three numbers from the LCS zone sums against fixed threshold tables, returns them as
    ''' "B{n} - U{n} - G{n}" and stores them in mBugRating. Each rating is the highest index any of
    ''' its lookups reaches. A lookup takes the first index whose threshold exceeds the zone value,
    ''' or 5 when none does.
    ''' </summary>
    Public Function GetBUGRatingString() As String

        Dim B, U, G, Temp As Integer

        Dim BLowAngle(5) As Integer
        Dim BMedAngle(5) As Integer
        Dim BHighAngle(5) As Integer


        Dim VHighDegree As Integer
        Dim GHighDegree, ForwDegree As Integer
        Dim UHighDegree As Integer

        ''**************************************************************************
        If mRoadAcross = "" Then CalculateRoadwayTypes()
        ''**************************************************************************

        BLowAngle = New Integer() {110, 500, 1000, 2500, 5000, 5000}
        BMedAngle = New Integer() {220, 1000, 2500, 5000, 8500, 8500}
        BHighAngle = New Integer() {110, 500, 1000, 2500, 5000, 5000}
        Dim UpperIntArr() As Integer = {0, 10, 50, 500, 1000, 1000}
        Dim UpperLowArr() As Integer = {0, 10, 50, 500, 1000, 1000}

        ' Temp is the last index, 5, and each table's last two entries are equal, so index 5 is
        ' reached only when the value is at least the final threshold. Example with LCS.BH = 600:
        ' 110 and 500 are not above it but 1000 is, so B = 2.
        Temp = BLowAngle.Length - 1
        For i = 0 To Temp
            ' This first loop assigns B outright. The two loops that follow only raise it, so B
            ' ends as the largest of the three lookups.
            If BLowAngle(i) > LCS.BH Then
                B = i
                Exit For
            ElseIf i = Temp Then
                If i > B Then B = i
            End If
        Next

        ' LCS.BM against BMedAngle. Example: a value of 3000 stops at 5000, index 3, which lifts B
        ' from 2 to 3.
        For i = 0 To Temp
            If BMedAngle(i) > LCS.BM Then
                If i > B Then B = i
                Exit For
            ElseIf i = Temp Then
                If i > B Then B = i
            End If
        Next

        ' LCS.BL is looked up in BHighAngle the same way and can only raise B.
        For i = 0 To Temp
            If BHighAngle(i) > LCS.BL Then
                If i > B Then B = i
                Exit For
            ElseIf i = Temp Then
                If i > B Then B = i
            End If
        Next


        ' U uses LCS.UH and then LCS.UL in the same way. A value of 0 yields index 0, because the
        ' first threshold of 0 is not above it. Example: UH = 30 stops at 50, index 2.
        Temp = UpperIntArr.Length - 1
        For i = 0 To Temp
            If UpperIntArr(i) > LCS.UH Then
                UHighDegree = i
                Exit For
            ElseIf LCS.UH = 0 Then
                UHighDegree = 0
                Exit For
            ElseIf i = Temp Then
                If i > UHighDegree Then UHighDegree = i
            End If
        Next

        For i = 0 To Temp
            If UpperLowArr(i) > LCS.UL Then
                If i > UHighDegree Then UHighDegree = i
                Exit For
            ElseIf LCS.UL = 0 Then
                If i > UHighDegree Then UHighDegree = i
                Exit For
            ElseIf i = Temp Then
                If i > UHighDegree Then UHighDegree = i
            End If
        Next

        ''************
        If IsQuadrilateralSymmetric = False Then
            ' For grids not judged symmetric, G is the largest index reached by LCS.FVH and
            ' LCS.BVH in the 10-to-750 table, by LCS.FH in the 660-to-12000 table and by LCS.BH in
            ' the 110-to-5000 table.
            Dim VHighDIntegArr() As Integer = {10, 100, 225, 500, 750, 750}
            Dim VHighBackArr() As Integer = {10, 100, 225, 500, 750, 750}
            Dim GHighIntegerAngle() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            Dim ForwIntegerAngle() As Integer = {110, 500, 1000, 2500, 5000, 5000}
            Temp = VHighDIntegArr.Length - 1

            For i = 0 To Temp
                If VHighDIntegArr(i) > LCS.FVH Then
                    VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If VHighBackArr(i) > LCS.BVH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If GHighIntegerAngle(i) > LCS.FH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If ForwIntegerAngle(i) > LCS.BH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next
        Else
            ' For symmetric grids, LCS.BH is looked up in the 660-to-12000 table instead, so the
            ' same BH can give a lower index here. The symmetry test itself is recomputed by this
            ' check.
            Dim VHighDIntegArr() As Integer = {10, 100, 225, 500, 750, 750}
            Dim VHighIArr() As Integer = {10, 100, 225, 500, 750, 750}
            Dim vhigharr1() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            Dim vhigharr2() As Integer = {660, 1800, 5000, 7500, 12000, 12000}
            Temp = VHighDIntegArr.Length - 1

            For i = 0 To Temp
                If VHighDIntegArr(i) > LCS.FVH Then
                    VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If VHighIArr(i) > LCS.BVH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If vhigharr1(i) > LCS.FH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next

            For i = 0 To Temp
                If vhigharr2(i) > LCS.BH Then
                    If i > VHighDegree Then VHighDegree = i
                    Exit For
                ElseIf i = Temp Then
                    If i > VHighDegree Then VHighDegree = i
                End If
            Next
        End If

        ' Marks the rating as stored so BugRating will not recompute it.
        mIsBugCalculated = True

        mBugRating.B = B
        ' Without an upper-hemisphere test, U is stored as "x" and the string shows Ux. B and G
        ' are still reported.
        If DC.C.HasUpperHemisphereTested Then
            mBugRating.U = UHighDegree
        Else
            mBugRating.U = "x"
            mBugRating.G = VHighDegree
            Return String.Format("B{0} - U{1} - G{2}", B, "x", VHighDegree)
        End If
        mBugRating.G = VHighDegree

        Return String.Format("B{0} - U{1} - G{2}", B, UHighDegree, VHighDegree)
    End Function
    ''' <summary>
    ''' Classifies the distribution from where the grid's peak lies and where the half-peak contour
    ''' reaches on the ground, in units where the vertical distance is 1. mRoadAlong comes from the
    ''' peak's sideways reach. mRoadAcross comes from MAX, the farthest forward half-peak reach
    ''' found inside the sideways band.
    ''' </summary>
    Public Sub CalculateRoadwayTypes()
        ' Defaults kept when the method exits early are along " " and across "Unclassified". A
        ' single space is not empty, so the RoadClass properties will not rerun this method.
        mRoadAlong = " "
        mRoadAcross = "Unclassified"


        ' A peak at or above 90 degrees vertical leaves both fields "Unclassified".
        If DC.C.Verticals(DC.C.MaxCdVertIndex) >= 90 Then
            mRoadAlong = "Unclassified"
            Exit Sub
        End If

        ' BI_270 grids keep the defaults set above.
        If DC.C.HorizontalType = Enums.HorTypes.BI_270 Then
            Exit Sub
        End If

        Dim FOCAng As Single = DC.C.Horizontals(DC.C.MaxCdHorIndex)
        Dim R, L1, L2, Ltotal, R1, R2, FOC As Single

        ' Folds the peak's horizontal angle into 0–180, so 250 becomes 70.
        If FOCAng > 180 Then FOCAng = FOCAng - 180

        ' R is the peak's sideways ground reach, tan(vertical) × sin(horizontal). Example: a peak
        ' at 70 degrees vertical and 90 horizontal gives 2.747 × 1 = 2.747, so the ladder below
        ' ends on MEDIUM with L1 = 2.25 and L2 = 3.75.
        R = CSng(System.Math.Tan(DC.C.Verticals(DC.C.MaxCdVertIndex) * 0.017453292F) * _
            System.Math.Sin(FOCAng * 0.017453292F))

        ' Each If overrides the one before it, so the band chosen is the highest threshold R
        ' exceeds. L1 and L2 bound the sideways strip used when picking MAX.
        mRoadAlong = "VERY SHORT"
        L1 = 0 : L2 = 1
        If (R > 1) Then mRoadAlong = "SHORT" : L1 = 1 : L2 = 2.25
        If (R > 2.25) Then mRoadAlong = "MEDIUM" : L1 = 2.25 : L2 = 3.75
        If (R > 3.75) Then mRoadAlong = "LONG" : L1 = 3.75 : L2 = 6
        If (R > 6) Then mRoadAlong = "VERY LONG" : L1 = 6 : L2 = 23

        R1 = 0.0#
        R2 = 0.0#


        ' FOC is half of DC.C.MaxCdValue, and the scans below look for where the grid crosses this
        ' level.
        FOC = CSng(0.5# * DC.C.MaxCdValue)
        mRoadAcross = "TYPE V"

        ' SinglePlane grids become TYPE V with along " ". Grids that IsQuadrilateralSymmetric
        ' accepts become "Type VS" with along empty. Both skip the scans, and because mRoadAcross
        ' is non-empty the lazy properties do not rerun.
        If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then
            mRoadAcross = "TYPE V"
            mRoadAlong = " "
            Exit Sub
        ElseIf IsQuadrilateralSymmetric Then
            mRoadAcross = "Type VS"
            mRoadAlong = ""
            Exit Sub
        End If

        Dim VertVal1, VertVal2, INTERP As Single
        Dim CDHigh, CDLow, VTemp, HTemp, VApprox, Xgrad, VXprod As Double
        Dim VILoop, HILoop, VL, VR, HL, HR As Integer

        Dim RR, II As Double
        Dim Diff, CandelaVal As Single

        ' MAX starts at 0 and only grows. ALY1 and ACY1 track the smallest and largest forward
        ' reach of the crossings, ALY2 and ACY2 the sideways reach, each starting from a seed
        ' value. ALY1 later becomes the start of the fallback search.
        Dim MAX As Single = 0.0#
        Dim ACY1 As Single = -2.0#
        Dim ACY2 As Single = 0.0#

        Dim ALY1 As Single = 6.0#
        Dim ALY2 As Single = 12.0#
        '***************************************************************
        'FIND (AR,ALY1) AND (AR,ALY2) AND (AR,ACY2) AND (AR,ACY2)
        'AND SET CU-ZONES
        For HILoop = 0 To DC.C.HorizontalCount - 1
            ' For each horizontal plane, walks adjacent vertical pairs looking for a pair whose
            ' values bracket FOC. Pairs with equal values are skipped, which also avoids dividing
            ' by zero.
            For VL = 0 To DC.C.VerticalCount - 2
                VR = VL + 1

                VertVal1 = DC.C.Candelas(VL, HILoop)
                VertVal2 = DC.C.Candelas(VR, HILoop)

                If VertVal2 < VertVal1 Then CDHigh = VertVal1 : CDLow = VertVal2 Else CDHigh = VertVal2 : CDLow = VertVal1

                If (FOC >= CDLow) And (FOC <= CDHigh) And (VertVal1 <> VertVal2) Then
                    'FOUND CONTROL PLANE
                    INTERP = CSng((FOC - VertVal1) / (VertVal2 - VertVal1))
                    ' Linear interpolation of the crossing angle. Example: values 1000 at 60
                    ' degrees and 400 at 65 with FOC 700 give INTERP (700 − 1000)/(400 − 1000) =
                    ' 0.5, so VTemp = 62.5.
                    VTemp = DC.C.Verticals(VL) + INTERP * (DC.C.Verticals(VR) - DC.C.Verticals(VL))
                    ' Crossings at or above 90 degrees would make tan unbounded or negative, so
                    ' they are skipped.
                    If VTemp >= 90 Then Continue For
                    VXprod = System.Math.Tan(VTemp * 0.017453292F)
                    ' Projects the crossing onto the ground: VApprox = tan(V)·cos(H) is the
                    ' forward reach, and Xgrad, computed below as tan(V)·sin(H), is the sideways
                    ' reach.
                    VApprox = VXprod * System.Math.Cos(DC.C.Horizontals(HILoop) * 0.017453292F)
                    If ALY1 > VApprox Then ALY1 = CSng(VApprox)
                    If ACY1 < VApprox Then ACY1 = CSng(VApprox)

                    Xgrad = VXprod * System.Math.Sin(DC.C.Horizontals(HILoop) * 0.017453292F)

                    If ALY2 > Xgrad Then ALY2 = CSng(Xgrad)
                    If ACY2 < Xgrad Then ACY2 = CSng(Xgrad)

                    ' MAX keeps the farthest forward reach among crossings whose sideways reach
                    ' lies strictly between L1 and L2.
                    If MAX < VApprox And (Xgrad > L1 And Xgrad < L2) Then
                        MAX = CSng(VApprox)
                    End If
                End If
            Next
        Next

        'FIND (ALY1,AC) AND (ALY2,AC)
        For VILoop = 0 To DC.C.VerticalCount - 1
            ' The second scan takes each vertical below 90, walks adjacent horizontal planes and
            ' interpolates the horizontal angle of the crossing instead. It catches contour points
            ' that fall between planes rather than between verticals.
            If DC.C.Verticals(VILoop) >= 90 Then Continue For
            For HL = 0 To DC.C.HorizontalCount - 2
                HR = HL + 1
                VertVal1 = DC.C.Candelas(VILoop, HL)
                VertVal2 = DC.C.Candelas(VILoop, HR)
                If VertVal2 < VertVal1 Then CDHigh = VertVal1 : CDLow = VertVal2 Else CDHigh = VertVal2 : CDLow = VertVal1
                If FOC >= CDLow And FOC <= CDHigh And VertVal1 <> VertVal2 Then
                    'FOUND CONTROL PLANE
                    INTERP = CSng((FOC - VertVal1) / (VertVal2 - VertVal1))
                    HTemp = DC.C.Horizontals(HL) + INTERP * (DC.C.Horizontals(HR) - DC.C.Horizontals(HL))

                    VXprod = System.Math.Tan(DC.C.Verticals(VILoop) * 0.017453292F)
                    VApprox = VXprod * System.Math.Cos(HTemp * 0.017453292F)

                    If ALY1 > VApprox Then ALY1 = CSng(VApprox)
                    If ACY1 < VApprox Then ACY1 = CSng(VApprox)
                    Xgrad = VXprod * System.Math.Sin(HTemp * 0.017453292F)

                    If ALY2 > Xgrad Then ALY2 = CSng(Xgrad)
                    If ACY2 < Xgrad Then ACY2 = CSng(Xgrad)
                    If MAX < VApprox And (Xgrad > L1 And Xgrad < L2) Then MAX = CSng(VApprox)

                End If
            Next
        Next

        'IF NO ANGLES CROSSED THEN SET DEFAULTS
        If ALY1 < -1.0# Then ALY1 = 1.0#
        ' These clamps apply when the scans left the seed values at extremes.
        If ALY2 < 0.0# Then ALY2 = 0.0#
        If ACY2 > 12.0# Then ACY2 = 12.0#

        ' Fallback used when no scanned crossing reached past 2.75. It searches in steps of 0.01
        ' from ALY1 to 23 forward and from L1 to L2 sideways, and stops at the first point beyond
        ' 2.75 whose value is above FOC. Example cost: ALY1 = 1 with the SHORT band 1–2.25 needs
        ' about 2200 × 125 = 275,000 lookups.
        If MAX <= 2.75# Then
            For RR = ALY1 To 23 Step 0.01
                For II = L1 To L2 Step 0.01
                    ' Converts the ground point (RR forward, II sideways) back to angles. The
                    ' horizontal angle is atan2(II, RR) and the vertical is the atan of the ground
                    ' distance; 0.017453292 is radians per degree.
                    HTemp = System.Math.Atan2(II, RR) / 0.017453292F
                    VTemp = System.Math.Atan(System.Math.Sqrt(RR ^ 2 + II ^ 2)) / 0.017453292F
                    CandelaVal = DC.C.GetCAFromC(VTemp, HTemp)
                    Diff = System.Math.Abs(CandelaVal - FOC)
                    If CandelaVal > FOC Then
                        If MAX < RR And (II > L1 And II < L2) Then
                            MAX = CSng(RR)
                            If MAX > 2.75# Then GoTo Part2
                        End If
                    End If
                Next II
            Next RR
        End If

Part2:
        ' Across type from MAX: up to 1 is TYPE I, over 1 is TYPE II, over 1.75 is TYPE III and
        ' over 2.75 is TYPE IV, each later If overriding. Example: MAX 2.0 gives TYPE III.
        If (MAX <= 1.0#) And (MAX >= -1.0#) Then mRoadAcross = "TYPE I"
        If MAX > 1.0# Then mRoadAcross = "TYPE II"
        If MAX > 1.75# Then mRoadAcross = "TYPE III"
        If MAX > 2.75# Then mRoadAcross = "TYPE IV"
    End Sub

    ''' <summary>
    ''' Recomputes only while both fields are still empty, which holds after construction. Any
    ''' non-empty result, even " ", keeps later reads cached.
    ''' </summary>
    Public ReadOnly Property RoadClassAlong() As String
        Get
            If mRoadAlong = "" AndAlso mRoadAcross = "" Then CalculateRoadwayTypes()
            Return mRoadAlong
        End Get
    End Property

    Public ReadOnly Property RoadClassAcross() As String
        Get
            If mRoadAlong = "" AndAlso mRoadAcross = "" Then CalculateRoadwayTypes()
            Return mRoadAcross
        End Get
    End Property

    ''' <summary>
    ''' Any across value containing "type v" in any case, such as TYPE V or Type VS, is returned
    ''' alone. Otherwise the result joins both, for example "TYPE III, MEDIUM".
    ''' </summary>
    Public ReadOnly Property RoadClassString() As String
        Get
            If mRoadAlong = "" And mRoadAcross = "" Then CalculateRoadwayTypes()
            If mRoadAcross.ToLower.Contains("type v") Then
                Return mRoadAcross
            End If
            Return mRoadAcross & ", " & mRoadAlong
        End Get
    End Property

    ''' <summary>
    ''' Runs GetBUGRatingString once for its side effect of filling mBugRating; the returned string
    ''' is discarded.
    ''' </summary>
    Public ReadOnly Property BugRating() As Enums.Bug
        Get
            If mIsBugCalculated = False Then Dim BUGStrin As String = Me.GetBUGRatingString()
            Return mBugRating
        End Get
    End Property

    ''' <summary>
    ''' Both of these figures are recomputed from the grid on every read.
    ''' </summary>
    Public ReadOnly Property MaxCdat90Derees() As Single
        Get
            Return FindCD_Max90Vert()
        End Get
    End Property

    Public ReadOnly Property MaxCdat80Derees() As Single
        Get
            Return FindCD_Max80to89Vert()
        End Get
    End Property

    ''' <summary>
    ''' Builds an HTML table with the optional cutoff class, the roadway class, the largest grid
    ''' values at 90 and at 80-to-under-90 degrees, and lumen splits. VertRanges slots 0–6 hold
    ''' forward down, back down, down total, forward up, back up, up total and overall total. Each
    ''' slot is shown as a number and as a percent of DC.LampLUTotal.
    ''' </summary>
    Public Function WriteRoadwayDistHTML(Optional ByVal ShowCutoff As Boolean = True) As String
        Dim VertRanges(6) As Single
        Dim strZoneVals(6) As String
        Dim strZonePer(6) As String

        Dim strHeader As String = "Roadway Summary"

        If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
            If DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
                VertRanges(0) = Me.GetLumenByZone(0, 90, 0, 90) + Me.GetLumenByZone(270, 360, 0, 90)
                VertRanges(3) = Me.GetLumenByZone(0, 90, 90, 180) + Me.GetLumenByZone(270, 360, 90, 180)
                VertRanges(1) = Me.GetLumenByZone(90, 270, 0, 90)
                VertRanges(4) = Me.GetLumenByZone(90, 270, 90, 180)
            Else
                VertRanges(0) = Me.GetLumenByZone(0, 90, 0, 90)
                VertRanges(3) = Me.GetLumenByZone(0, 90, 90, 180)
                VertRanges(1) = Me.GetLumenByZone(90, 180, 0, 90)
                VertRanges(4) = Me.GetLumenByZone(90, 180, 90, 180)
            End If
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then
            VertRanges(0) = Me.GetLumenByZone(0, 90, 0, 90) / 2
            VertRanges(3) = Me.GetLumenByZone(0, 90, 90, 180) / 2
            VertRanges(1) = VertRanges(0)
            VertRanges(4) = VertRanges(3)
        ElseIf DC.C.Quadrants(0) And Not DC.C.Quadrants(1) Then
            VertRanges(1) = Me.GetLumenByZone(90, 180, 0, 90) / 2
            VertRanges(4) = Me.GetLumenByZone(90, 180, 90, 180) / 2
            VertRanges(0) = VertRanges(1)
            VertRanges(3) = VertRanges(4)
        End If

        ' The rows shown are taken from the LCS sums. Forward and back each add their four
        ' downward zones, and the upward rows use the forward and back totals gathered above 90
        ' degrees.
        VertRanges(0) = Me.LCS.FL + Me.LCS.FM + Me.LCS.FH + Me.LCS.FVH
        VertRanges(1) = Me.LCS.BL + Me.LCS.BM + Me.LCS.BH + Me.LCS.BVH

        VertRanges(3) = Me.LCS.UForwardTotal
        VertRanges(4) = Me.LCS.UBackTotal


        VertRanges(2) = VertRanges(0) + VertRanges(1)
        VertRanges(5) = VertRanges(3) + VertRanges(4)

        ' The overall total adds only the four zone rows, so the residual TL is not included.
        VertRanges(6) = VertRanges(0) + VertRanges(1) + VertRanges(3) + VertRanges(4)


        For intCount = 0 To 6
            strZoneVals(intCount) = ToPrettyNumber(VertRanges(intCount), 1)
            ' Percent of lamp lumens to one decimal. Example: 2346 of 10000 gives 23.46, shown as
            ' 23.5%.
            strZonePer(intCount) = Math.Round((VertRanges(intCount) * 100) / DC.LampLUTotal, 1) & "%"
        Next intCount

        Dim strHTML As New System.Text.StringBuilder

        strHTML.AppendLine("<TABLE class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & _
                           "<TR><TH class=bSectionHeader COLSPAN=3>" & strHeader & "</TH></TR>" & "")

        ' ShowCutoff, True by default, controls only whether the CutoffClassification row is
        ' written.
        If ShowCutoff Then strHTML.AppendLine("<TR><TD class='bName'>Cutoff Classification:</TD><TD COLSPAN=2 class=bLumen>" & Me.CutoffClassification.ToUpper & "</TD></TR>")
        strHTML.AppendLine("<TR><TD class='bName'>Distribution:</TD><TD COLSPAN=2 class=bLumen>" & Me.RoadClassString & "</TD></TR>")

        strHTML.AppendLine("<TR><TD class='bName'>Max " & CandelaAbbrev & ", 90 Deg Vert:</TD><TD COLSPAN=2 class=bLumen>" & ToPrettyNumber(Me.FindCD_Max90Vert, 1) & "</TD></TR>")
        strHTML.AppendLine("<TR><TD class='bName'>Max " & CandelaAbbrev & ", 80 to <90 Deg:</TD><TD COLSPAN=2 class=bLumen>" & ToPrettyNumber(Me.FindCD_Max80to89Vert, 1) & "</TD></TR>")

        strHTML.AppendLine("<TR><TD class='bName'>&nbsp;</TD><TD class=bHeaderRight>" & LumenText2 & "</TD><TD width=70 class=bHeaderRight>% Lamp</TD></TR>")


        strHTML.AppendLine("<TR><TD class='bName' NOWRAP>Downward Street Side:</TD><TD class=bLumen>" & strZoneVals(0) & "</TD><TD class=bLumen>" & strZonePer(0) & "</TD></TR>")
        strHTML.AppendLine("<TR><TD class='bName'>Downward House Side:</TD><TD class=bLumen>" & strZoneVals(1) & "</TD><TD class=bLumen>" & strZonePer(1) & "</TD></TR>")
        strHTML.AppendLine("<TR><TD class='bName'>Downward Total:</TD><TD class=bLumen>" & strZoneVals(2) & "</TD><TD class=bLumen>" & strZonePer(2) & "</TD></TR>")
        ' Upward rows appear only when the upper hemisphere was tested, but the total row at the
        ' end still includes the upward values.
        If DC.C.HasUpperHemisphereTested Then

            strHTML.AppendLine("<TR><TD class='bName'>Upward Street Side:</TD><TD class=bLumen>" & strZoneVals(3) & "</TD><TD class=bLumen>" & strZonePer(3) & "</TD></TR>")
            strHTML.AppendLine("<TR><TD class='bName'>Upward House Side:</TD><TD class=bLumen>" & strZoneVals(4) & "</TD><TD class=bLumen>" & strZonePer(4) & "</TD></TR>")
            strHTML.AppendLine("<TR><TD class='bName'>Upward Total:</TD><TD class=bLumen>" & strZoneVals(5) & "</TD><TD class=bLumen>" & strZonePer(5) & "</TD></TR>")
        End If
        strHTML.AppendLine("<TR><TD class=bFooterRight>" & "Total " & LumenText2 & ":</TD><TD class=bFooterRight>" & strZoneVals(6) & "</TD><TD class=bFooterRight>" & strZonePer(6) & "</TD></TR>")
        strHTML.AppendLine("</TABLE>")

        Return strHTML.ToString
    End Function


    ''' <summary>
    ''' Sums flux over a box of horizontal and vertical angles. Each adjacent vertical pair inside
    ''' the vertical range contributes its combined grid value times the solid angle of that band.
    ''' In multi-plane grids, that value comes from the horizontal pairs inside the horizontal
    ''' range, each weighted by its share of the last horizontal angle.
    ''' </summary>
    Public Function GetLumenByZone(ByVal MinHAngle As Single, ByVal MaxHAngle As Single, _
   ByVal MinVAngle As Single, ByVal MaxVAngle As Single) As Single
        Dim VertLoop, HorLoop, RangeLoop, ZoneIndex As Short
        Dim VR, HR, VA, sngLumens, sngSums, sngTotalLum, sngCalcLum As Single
        Dim VertRange(DC.C.VerticalCount) As Single
        Dim SumByZone(18) As Single

        ' The divisor for the horizontal weights is the last horizontal angle, not 360. Example:
        ' with horizontals 0 to 180 in 22.5-degree steps, each pair weighs 22.5 / 180 = 0.125.
        sngTotalLum = DC.C.Horizontals(DC.C.HorizontalCount - 1)
        Dim Found As Boolean


        For VertLoop = 0 To DC.C.VerticalCount - 2
            sngSums = 0
            ' Both ends of a pair must lie inside the range, inclusive. A pair that straddles a
            ' bound is left out entirely rather than split.
            If DC.C.Verticals(VertLoop) >= MinVAngle And _
                DC.C.Verticals(VertLoop + 1) <= MaxVAngle Then
                ' Single-plane grids use the combined value of the two verticals, with no
                ' horizontal weighting and no horizontal range test.
                If DC.C.HorizontalCount = 1 Then
                    sngSums = sngSums + GetHalfRatio(DC.C.Candelas(VertLoop, 0), _
                    DC.C.Candelas(VertLoop + 1, 0))

                    Found = True
                Else
                    For HorLoop = 0 To DC.C.HorizontalCount - 2
                        If DC.C.Horizontals(HorLoop) >= MinHAngle And _
                            DC.C.Horizontals(HorLoop + 1) <= MaxHAngle Then
                            VA = modGlobal.GetHalfRatio(DC.C.Candelas(VertLoop, HorLoop), _
                                DC.C.Candelas(VertLoop + 1, HorLoop))
                            VR = modGlobal.GetHalfRatio(DC.C.Candelas(VertLoop, HorLoop + 1), _
                                DC.C.Candelas(VertLoop + 1, HorLoop + 1))
                            ' GetHalfRatio combines the two vertical pairs, and the result is
                            ' weighted by this horizontal pair's angular share.
                            sngSums = sngSums + GetHalfRatio(VA, VR) * _
                                ((DC.C.Horizontals(HorLoop + 1) - DC.C.Horizontals(HorLoop)) / sngTotalLum)
                        End If

                    Next
                End If
                ' Bins the pair by the GetHalfRatio of its two angles into 10-degree zones 0–18,
                ' where zone z takes values over 10z up to 10z + 10. A value of 25 lands in zone
                ' 2. A value of 0 or above 190 fits no zone and is dropped.
                VertRange(VertLoop) = modGlobal.GetHalfRatio(DC.C.Verticals(VertLoop), DC.C.Verticals(VertLoop + 1))
                ' CalcZoneK_C takes the larger angle first, so the band's solid angle comes out
                ' positive.
                sngSums = sngSums * CalcZoneK_C(DC.C.Verticals(VertLoop + 1), DC.C.Verticals(VertLoop))

                For ZoneIndex = 0 To 18
                    If (VertRange(VertLoop) > (ZoneIndex * 10)) And _
                        VertRange(VertLoop) <= (ZoneIndex + 1) * 10 Then
                        Try
                            SumByZone(ZoneIndex) = SumByZone(ZoneIndex) + sngSums
                        Catch ex As Exception

                        End Try
                        Exit For
                    End If
                Next ZoneIndex

            End If

        Next
        ' The zone totals are added back into one figure, so the binning only affects which pairs
        ' are dropped.
        For VertLoop = 0 To 18
            Try
                sngLumens = sngLumens + SumByZone(VertLoop)
            Catch
            End Try
        Next

        Return sngLumens
    End Function
    ''' <summary>
    ''' Solid angle of the band between two polar angles given in degrees, 2π(cos small − cos
    ''' large). Example: 0 to 90 gives 2π ≈ 6.283, and 0 to 180 gives 4π. Swapped arguments give a
    ''' negative result.
    ''' </summary>
    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single
        Dim sngR As Single


        sngR = CSng(2 * Math.PI * (System.Math.Cos(VertSmall / 57.29578F) - System.Math.Cos(VertLarge / 57.29578F)))

        Return sngR
    End Function

    ''' <summary>
    ''' Point value at a ground position. The position is shifted by 60 and rounded to whole units,
    ''' then turned into a horizontal angle by quadrant and a distance L from the centre. With a
    ''' fixed height [SET] of 10, the vertical angle is atan(L / 10). Returns 0 when that angle is
    ''' 90 or more or no bracketing pair is found.
    ''' </summary>
    Private Function GetFC(ByVal Xdist As Single, ByVal Ydist As Single, ByVal MinHangle As Single, _
                           ByVal MaxHangle As Single) As Single
        Dim VertLoop, HorizLoop As Integer
        Dim Fy, A, C As Single
        Dim coefFX As Single
        Dim Vangle, FC, C1, FV, FH, L1, L2, L, Hangle As Single
        Dim X, Y As Integer
        Dim Hloop1, Hloop2, Vloop1, Vloop2 As Integer

        Dim [SET] As Integer = 10, SBD As Integer = 60, SSD As Integer = 120
        Dim SSDHalf, Hhalf, VHalf As Single
        SSDHalf = CSng(SSD / 2)
        Hhalf = SSDHalf
        VHalf = SSDHalf
        ' coefFX is 60 / 120 = 0.5, so the later L *= coefFX * 2 leaves L unchanged.
        coefFX = CSng(SBD / SSD)

        X = CInt(Xdist + SSDHalf)
        Y = CInt(Ydist + SSDHalf)
        ' Horizontal angles run from the direction of smaller Y toward larger X, with 57.32 used
        ' as degrees per radian. Example: X = 70, Y = 50 gives atan(10 / 10) = 45 degrees and L ≈
        ' 14.14.
        If X >= Hhalf And Y <= VHalf Then
            If X = Hhalf And Y <= VHalf Then
                Hangle = 0
                L = VHalf - Y
            Else
                If X > Hhalf And Y = VHalf Then
                    Hangle = 90
                    L = X - Hhalf
                Else
                    Hangle = System.Math.Atan((X - Hhalf) / (VHalf - Y)) * 57.32
                    L = CSng(System.Math.Sqrt((X - Hhalf) ^ 2 + (VHalf - Y) ^ 2))
                End If
            End If
        Else
            If X > Hhalf And Y >= VHalf Then
                Hangle = CSng(System.Math.Atan((Y - VHalf) / (X - Hhalf)) * 57.32 + 90)
                L = CSng(System.Math.Sqrt((X - Hhalf) ^ 2 + (Y - VHalf) ^ 2))
            Else
                If X <= Hhalf And Y >= VHalf Then
                    If X = SSDHalf And Y > VHalf Then
                        Hangle = 180
                        L = Y - VHalf
                    Else
                        If X < Hhalf And Y = VHalf Then
                            Hangle = 270
                            L = Hhalf - X
                        Else
                            Hangle = CSng(System.Math.Atan((Hhalf - X) / (Y - VHalf)) * 57.32 + 180)
                            L = CSng(System.Math.Sqrt((Hhalf - X) ^ 2 + (Y - VHalf) ^ 2))
                        End If
                    End If
                Else
                    If X < Hhalf And Y < VHalf Then
                        Hangle = 360 - (System.Math.Atan((Hhalf - X) / (VHalf - Y))) * 57.32
                        L = CSng(System.Math.Sqrt((VHalf - Y) ^ 2 + (Hhalf - X) ^ 2))
                    End If
                End If
            End If
        End If
        L *= coefFX * 2
        L1 = CSng(System.Math.Sqrt([SET] ^ 2 + L ^ 2))
        ' Example: L = 10 gives a slant distance L1 of 14.14 and a vertical angle of atan(1),
        ' about 45 degrees.
        Vangle = CSng(System.Math.Atan(L / [SET]) * 57.32)
        FV = -1.0#
        ' Finds the vertical pair bracketing Vangle. FV stays −1 when none does, and an exact
        ' match sets FV to 1 as a flag meaning no vertical interpolation.
        For VertLoop = 0 To DC.C.VerticalCount - 2
            If DC.C.Verticals(VertLoop) = Vangle Then
                FV = 1.0#
                Vloop1 = VertLoop
                Vloop2 = VertLoop + 1
                Exit For
            Else
                If DC.C.Verticals(VertLoop) < Vangle And DC.C.Verticals(VertLoop + 1) > Vangle Then
                    FV = CSng((Vangle - (DC.C.Verticals(VertLoop))) / (DC.C.Verticals(VertLoop + 1) - DC.C.Verticals(VertLoop)))
                    Vloop1 = VertLoop
                    Vloop2 = VertLoop + 1
                    Exit For
                End If
            End If
        Next
        FH = -1.0#
        If DC.C.HorizontalCount = 1 Then
            Hangle = DC.C.Horizontals(0)
            FH = 1.0#
            Hloop1 = 0
        Else
            ' Folds angles outside the grid's horizontal span back into it using the quadrant
            ' flags. Example: 300 with quadrant 0 present but not quadrant 2 becomes 360 − 300 =
            ' 60.
            If Hangle < DC.C.Horizontals(0) Or Hangle > DC.C.Horizontals(DC.C.HorizontalCount - 1) Then
                If Hangle > 270 Then
                    If (DC.C.Quadrants(2)) Then
                        Hangle = (360 - Hangle) + 180
                    Else
                        If (DC.C.Quadrants(0)) Then
                            Hangle = 360 - Hangle
                        Else
                            If (DC.C.Quadrants(1)) Then
                                Hangle = 360 - (Hangle - 90)
                            End If
                        End If
                    End If
                Else
                    If Hangle > 180 And Hangle <= 270 Then
                        If DC.C.Quadrants(1) Then
                            Hangle = 180 - (Hangle - 180)
                        Else
                            If DC.C.Quadrants(0) Then
                                Hangle = Hangle - 180
                            End If
                        End If
                    Else
                        If Hangle > 90 And Hangle <= 180 Then
                            Hangle = 90 - (Hangle - 90)
                        Else
                            If Hangle <= 90 Then
                                If Not DC.C.Quadrants(0) Then Hangle = 180 - Hangle
                            End If
                        End If
                    End If
                End If
            End If
            Try
                For HorizLoop = 0 To DC.C.HorizontalCount - 2
                    ' An exact match at either end of a pair sets FH to 1, a flag meaning no
                    ' horizontal interpolation. Otherwise FH is the fraction across the strictly
                    ' bracketing pair.
                    If DC.C.Horizontals(HorizLoop) = Hangle Then
                        FH = 1.0#
                        Hloop1 = HorizLoop
                        Hloop2 = HorizLoop + 1
                        Exit For
                    Else
                        If DC.C.Horizontals(HorizLoop + 1) = Hangle Then
                            FH = 1.0#
                            Hloop1 = HorizLoop + 1
                            Hloop2 = HorizLoop + 1
                            Exit For
                        Else
                            If DC.C.Horizontals(HorizLoop) < Hangle And DC.C.Horizontals(HorizLoop + 1) > Hangle Then
                                FH = CSng(((Hangle - DC.C.Horizontals(HorizLoop))) / (DC.C.Horizontals(HorizLoop + 1) - DC.C.Horizontals(HorizLoop)))
                                Hloop1 = HorizLoop
                                Hloop2 = HorizLoop + 1
                                Exit For
                            End If
                        End If
                    End If
                Next
            Catch
                ' Any exception during the search is re-raised with vbObjectError and the source
                ' "ISOFc".
                Err.Raise(vbObjectError, "ISOFc", "Horizontal Nums Maxed")
                Exit Function
            End Try
        End If
        ' Interpolates only along the axes that did not match exactly, using GetRatio with the
        ' fractions found above. Because brackets are strict, a real fraction never equals the
        ' flag value 1.
        If Vangle < 90 And FH > -1 And FV > -1 Then
            If FV = 1 And FH = 1 Then
                C1 = DC.C.Candelas(Vloop1, Hloop1)
            Else
                If FV <> 1 And FH = 1 Then
                    C1 = modGlobal.GetRatio(DC.C.Candelas(Vloop1, Hloop1), DC.C.Candelas(Vloop2, Hloop1), FV)
                Else
                    If FV = 1 And FH <> 1 Then
                        C1 = modGlobal.GetRatio(DC.C.Candelas(Vloop1, Hloop1), DC.C.Candelas(Vloop1, Hloop2), FH)
                    Else
                        A = modGlobal.GetRatio(DC.C.Candelas(Vloop1, Hloop1), DC.C.Candelas(Vloop2, Hloop1), FV)
                        C = modGlobal.GetRatio(DC.C.Candelas(Vloop1, Hloop2), DC.C.Candelas(Vloop2, Hloop2), FV)
                        C1 = modGlobal.GetRatio(A, C, FH)
                    End If
                End If
            End If
            ' Inverse-square with a cosine factor: C1 / L1² × cos(V).
            Fy = CSng((C1 / System.Math.Pow(L1, 2)) * System.Math.Cos(Vangle / 57.32))
        End If
        GetFC = Fy
    End Function

    ''' <summary>
    ''' Compares the largest grid values at 90 degrees and above, and from 80 up to 90, against
    ''' percentages of DC.LampLUTotal. Example with 10000 lamp lumens: Max90Deg 200 and Max80Deg 900
    ''' are within 250 and 1000, so the result is "Cutoff".
    ''' </summary>
    Public ReadOnly Property CutoffClassification() As String
        Get
            Dim strClassification As String = "n/a"
            Dim blnUpperHemSuspect As Boolean
            Dim End_90, Start_90, End_80, Start_80, Max_90, Sum_80, SumLT_80, MAxAngle90, VerLoop, HorLoop, Lcnt, MaxZoneAngle As Integer
            Dim MAxAngle80 As Integer

            Dim MaxVAng1, MaxVAng2 As Single

            Dim Cand, MAX_CD_90, Upnum, Low80Num As Single

            Dim MaxDeg90, MaxDeg80 As String
            Dim Max90Deg, Max80Deg As Single
            Dim Lumens As Single


            MaxDeg90 = "NO"
            Max90Deg = -90
            ' Needs a vertical of exactly 90, and without one the result is "n/a". End_90 records
            ' its index so the 80-degree search stops before it.
            For VerLoop = 0 To DC.C.VerticalCount - 1
                If DC.C.Verticals(VerLoop) = 90 Then
                    MaxDeg90 = "YES"
                    Max90Deg = 0
                    End_90 = VerLoop
                    For HorLoop = 0 To DC.C.HorizontalCount - 1
                        For Lcnt = VerLoop To DC.C.VerticalCount - 1
                            If Max90Deg < DC.C.Candelas(Lcnt, HorLoop) Then Max90Deg = DC.C.Candelas(Lcnt, HorLoop)
                        Next
                    Next
                    Exit For
                End If
            Next

            If MaxDeg90 = "NO" Then Return strClassification

            MaxDeg80 = "NO"
            Max80Deg = -80
            ' Max80Deg covers the rows from the exact 80-degree vertical up to the row before 90.
            For VerLoop = 0 To DC.C.VerticalCount - 1
                If DC.C.Verticals(VerLoop) = 80.0# Then
                    MaxDeg80 = "YES"
                    Max80Deg = 0
                    For HorLoop = 0 To DC.C.HorizontalCount - 1
                        For Lcnt = VerLoop To End_90 - 1
                            If Max80Deg < DC.C.Candelas(Lcnt, HorLoop) Then Max80Deg = DC.C.Candelas(Lcnt, HorLoop)
                        Next
                    Next
                End If
            Next

            ' With no exact 80, the downward search stops at the last vertical below 80. If every
            ' vertical is 80 or above, the loop leaves VerLoop at −1 and the result is
            ' "Noncutoff"; otherwise the result is "n/a".
            If MaxDeg80 = "NO" Then
                For VerLoop = DC.C.VerticalCount - 1 To 0 Step -1
                    If DC.C.Verticals(VerLoop) < 80 Then Exit For
                Next
                If VerLoop = -1 Then Return "Noncutoff"

                For HorLoop = 0 To DC.C.HorizontalCount - 1
                    Cand = DC.C.Candelas(VerLoop, HorLoop)
                    If MaxVAng1 < Cand Then
                        MaxVAng1 = Cand
                        MaxVAng2 = DC.C.Candelas(VerLoop + 1, HorLoop)
                    End If
                Next
                Return strClassification
            End If

            Lumens = DC.LampLUTotal

            ' Full Cutoff additionally needs DC.C.LumensUpPercent at most 0 and no value above 0
            ' at 90 degrees or higher.
            If DC.C.LumensUpPercent <= 0 And Max90Deg = 0 And Max80Deg <= 0.1 * Lumens Then
                strClassification = "Full Cutoff"
            Else
                If Max90Deg <= 0.025 * Lumens And Max80Deg <= 0.1 * Lumens Then
                    strClassification = "Cutoff"
                Else
                    If Max90Deg <= 0.05 * Lumens And Max80Deg <= 0.2 * Lumens Then
                        strClassification = "Semicutoff"
                    Else
                        strClassification = "Noncutoff"
                    End If
                End If
            End If
            Return strClassification
        End Get
    End Property


    ''' <summary>
    ''' Classifies from DC.C.LumenZones rather than from peak values. q1 sums entries 9 to 18 and q2
    ''' sums entries 8 to 18, each divided by DC.LampLUTotal. Its labels are spelled "Semi-Cutoff"
    ''' and "Non-Cutoff", unlike those of CutoffClassification, which matters to any caller
    ''' comparing strings.
    ''' </summary>
    Public ReadOnly Property CutoffClassification2() As String
        Get
            Dim strClassification As String
            Dim i, hpart, zone9, zuplum, intSF As Integer
            Dim q1, q2 As Single


            q1 = 0
            q2 = 0

            For hpart = 9 To 18
                q1 = q1 + DC.C.LumenZones(hpart)
            Next

            For hpart = 8 To 18
                q2 = q2 + DC.C.LumenZones(hpart)
            Next


            q1 = q1 / DC.LampLUTotal

            q2 = q2 / DC.LampLUTotal

            Dim HasUpAngles As Single
            HasUpAngles = 0
            Dim HasUpperCandela As Boolean


            ' HasUpperCandela becomes True when any grid value at 90 degrees or above is positive,
            ' and only its absence allows Full Cutoff.
            For i = 0 To DC.C.HorizontalCount - 1
                For zone9 = 0 To DC.C.VerticalCount - 1
                    If DC.C.Verticals(zone9) >= 90 Then
                        If DC.C.Candelas(zone9, i) > 0 Then HasUpperCandela = True
                    End If
                Next
            Next

            Debug.WriteLine(q1)
            Debug.WriteLine(q2)


            ' Rounds the fractions to three places through ToPrettyNumber and back with CSng
            ' before applying the thresholds. Example: q1 0.03 and q2 0.15 fail Cutoff on q1 but
            ' pass Semi-Cutoff.
            q1 = CSng(ToPrettyNumber(q1, 3))
            q2 = CSng(ToPrettyNumber(q2, 3))

            If Not HasUpperCandela And (q2 <= 0.1) Then
                strClassification = "Full Cutoff"
            ElseIf q1 <= 0.025 And q2 <= 0.1 Then
                strClassification = "Cutoff"
            ElseIf q1 <= 0.05 And q2 <= 0.2 Then
                strClassification = "Semi-Cutoff"
            Else
                strClassification = "Non-Cutoff"
            End If

            Return strClassification
        End Get

    End Property

    ''' <summary>
    ''' Largest value in the row whose vertical exactly equals VertAngle. With no match, VertIndex
    ''' stays 0 and the first row is read. CDMax starts at 0, so the result is never negative.
    ''' </summary>
    Private Function FindCD_MaxAtVert(ByVal VertAngle As Single) As Single


        Dim CDMax As Single
        Dim VertVar, HorizVar, VertIndex As Integer


        For VertVar = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(VertVar) = VertAngle Then VertIndex = VertVar : Exit For
        Next

        For HorizVar = 0 To DC.C.HorizontalCount - 1
            If DC.C.Candelas(VertIndex, HorizVar) > CDMax Then CDMax = DC.C.Candelas(VertIndex, HorizVar)
        Next
        Return CDMax
    End Function

    ''' <summary>
    ''' Works like the exact-match search above, but uses −1 as a not-found marker and returns 0
    ''' when no vertical is exactly 90.
    ''' </summary>
    Private Function FindCD_Max90Vert() As Single


        Dim CDMax As Single
        Dim VertVar, HorizVar As Integer
        Dim VertIndex As Integer = -1


        For VertVar = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(VertVar) = 90 Then VertIndex = VertVar : Exit For
        Next
        If VertIndex = -1 Then Return CDMax

        For HorizVar = 0 To DC.C.HorizontalCount - 1
            If DC.C.Candelas(VertIndex, HorizVar) > CDMax Then CDMax = DC.C.Candelas(VertIndex, HorizVar)
        Next

        Return CDMax
    End Function

    ''' <summary>
    ''' Splits the vertical range 0–180 into 45-degree horizontal sectors over the quadrants the
    ''' grid covers, which gives 8, 6, 4 or 2 sectors. The test passes only if every sector's lumens
    ''' fall within 10 percent of their mean, with the bounds rounded to whole numbers. Nothing is
    ''' cached, so each read calls GetLumenByZone up to eight times.
    ''' </summary>
    Public ReadOnly Property IsQuadrilateralSymmetric() As Boolean
        Get
            Dim TimesTested As Integer = 0
            Dim ZoneValues(7) As Single
            Dim m As Integer
            For VertZone = 0 To 7
                ZoneValues(VertZone) = -1
            Next

            Dim AverageZoneValue, PODTwentyPercetValue As Single


            Debug.WriteLine("--------------------------------------")

            ' Single-plane grids count as symmetric without any testing.
            If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then
                Return True
            Else
                Dim VertVar As Integer
                VertVar = 0 : TimesTested = 0
                m = 180
                ' The quadrant flags are checked as prefixes: 0–3, then 0–2, then 0–1, then 0
                ' alone. A grid lacking quadrant 0 is not symmetric.
                If DC.C.Quadrants(0) And DC.C.Quadrants(1) And _
                            DC.C.Quadrants(2) And DC.C.Quadrants(3) Then
                    ZoneValues(0) = Me.GetLumenByZone(0, 45, VertVar, m)
                    ZoneValues(1) = Me.GetLumenByZone(45, 90, VertVar, m)
                    ZoneValues(2) = Me.GetLumenByZone(90, 135, VertVar, m)
                    ZoneValues(3) = Me.GetLumenByZone(135, 180, VertVar, m)
                    ZoneValues(4) = Me.GetLumenByZone(180, 225, VertVar, m)
                    ZoneValues(5) = Me.GetLumenByZone(225, 270, VertVar, m)
                    ZoneValues(6) = Me.GetLumenByZone(270, 315, VertVar, m)
                    ZoneValues(7) = Me.GetLumenByZone(315, 360, VertVar, m)
                ElseIf DC.C.Quadrants(0) And DC.C.Quadrants(1) And DC.C.Quadrants(2) Then
                    ZoneValues(0) = Me.GetLumenByZone(0, 45, VertVar, m)
                    ZoneValues(1) = Me.GetLumenByZone(45, 90, VertVar, m)
                    ZoneValues(2) = Me.GetLumenByZone(90, 135, VertVar, m)
                    ZoneValues(3) = Me.GetLumenByZone(135, 180, VertVar, m)
                    ZoneValues(4) = Me.GetLumenByZone(180, 225, VertVar, m)
                    ZoneValues(5) = Me.GetLumenByZone(225, 270, VertVar, m)
                ElseIf DC.C.Quadrants(0) And DC.C.Quadrants(1) Then
                    ZoneValues(0) = Me.GetLumenByZone(0, 45, VertVar, m)
                    ZoneValues(1) = Me.GetLumenByZone(45, 90, VertVar, m)
                    ZoneValues(2) = Me.GetLumenByZone(90, 135, VertVar, m)
                    ZoneValues(3) = Me.GetLumenByZone(135, 180, VertVar, m)
                ElseIf DC.C.Quadrants(0) Then
                    ZoneValues(0) = Me.GetLumenByZone(0, 45, VertVar, m)
                    ZoneValues(1) = Me.GetLumenByZone(45, 90, VertVar, m)
                Else
                    Return False
                End If

                Dim strOut As String = VertVar & vbTab

                Dim Sum As Single = 0

                For VertZone = 0 To 7
                    ' A value of −1 marks sectors that were not filled. Only filled sectors enter
                    ' the sum and the count TimesTested.
                    If ZoneValues(VertZone) <> -1 Then Sum += ZoneValues(VertZone)
                    strOut &= ZoneValues(VertZone) & vbTab
                    If ZoneValues(VertZone) <> -1 Then TimesTested += 1
                Next


                Debug.WriteLine(VertVar & vbTab & "Total: " & Sum)

                Sum = Sum / TimesTested

                ' Example: sectors of 100, 104, 96 and 100 average 100, which gives bounds of 110
                ' and 90, so the test passes. A sector at 115 would fail it.
                AverageZoneValue = CInt(Sum + (Sum * 0.1))
                PODTwentyPercetValue = CInt(Sum - (Sum * 0.1))
                Debug.WriteLine(VertVar & vbTab & "Ave: " & Sum & " - (" & AverageZoneValue & "  /  " & PODTwentyPercetValue & ")")
                Debug.WriteLine(strOut)

                For VertZone = 0 To 7
                    If ZoneValues(VertZone) = -1 Then
                    ElseIf ZoneValues(VertZone) > AverageZoneValue Or ZoneValues(VertZone) < PODTwentyPercetValue Then
                        Debug.WriteLine(VertVar & vbTab & "FAILED TEST")
                        Return False
                    End If
                Next

                Return True

            End If

        End Get
    End Property



    ''' <summary>
    ''' Largest value over every vertical from 80 up to but not including 90, across all planes.
    ''' Returns 0 when no such vertical exists or all its values are negative.
    ''' </summary>
    Private Function FindCD_Max80to89Vert() As Single


        Dim CDMax As Single
        Dim VertVar, HorizVar As Integer

        For VertVar = 0 To DC.C.VerticalCount - 1
            If DC.C.Verticals(VertVar) >= 80 And DC.C.Verticals(VertVar) < 90 Then
                For HorizVar = 0 To DC.C.HorizontalCount - 1
                    If DC.C.Candelas(VertVar, HorizVar) > CDMax Then
                        CDMax = DC.C.Candelas(VertVar, HorizVar)
                    End If
                Next
            End If
        Next

        Return CDMax
    End Function

    ''' <summary>
    ''' Integrates the whole grid over the sphere in 1-degree vertical bands and 2.5-degree
    ''' horizontal sectors, 180 × 144 cells. Each cell's midpoint value times the cell's solid angle
    ''' is added to one of ten zones by vertical band and by forward or back half. The sums are then
    ''' stored in mLumenCS along with percentages of DC.LampLUTotal.
    ''' </summary>
    Public Sub CalculateLCSLumens()
        mLCSCalced = True
        Dim UH, UL, FVH, BVH, FH, BH, FM, BM, FL, BL As Single
        Dim HndrForward As Single = 0
        Dim HndrBack As Single = 0

        UH = 0
        UL = 0
        FVH = 0
        BVH = 0
        FH = 0
        BH = 0
        FM = 0
        BM = 0
        FL = 0
        BL = 0

        Dim VertIndex, HorIndex As Integer
        Dim VertAngleMath As Single
        Dim AngleIncrement As Single = 2.5
        VertAngleMath = 1

        ' MaxAngle is 144 sectors and TopAngle is 180 bands; both serve as loop bounds despite
        ' their Single type.
        Dim MaxAngle As Single = 360 / AngleIncrement 'This we use for the loop
        Dim TopAngle As Single = 180 / VertAngleMath 'This for the top

        DC.ThrowDebugMessage("nzv", TopAngle, "")

        Dim BottomAngle, TopZoneAngle, FinalAngle, TopAngleMath As Single
        Dim BouttomHor, TopHor, FinalHorAngle As Single
        Dim PlaneCandela, STemp, AngleCandela, ZoneCandela As Single
        Dim ThisArray() As Single
        Dim Temp, MaxPer As Single

        For VertIndex = 1 To TopAngle
            BottomAngle = (VertIndex - 1) * VertAngleMath 'bottom angle
            TopZoneAngle = BottomAngle + VertAngleMath 'top angle
            FinalAngle = (BottomAngle + TopZoneAngle) / 2
            ' Per-cell solid angle, the band's 2π(cos bottom − cos top) shared equally among the
            ' 144 sectors. Example: the 0–1 degree band gives 2π × 0.000152 ≈ 0.000957, about
            ' 6.65e−6 per cell.
            TopAngleMath = CSng((2 * Math.PI * (System.Math.Cos(BottomAngle * 0.017453292F) - _
                    System.Math.Cos(TopZoneAngle * 0.017453292F))) / MaxAngle)

            For HorIndex = 1 To MaxAngle
                BouttomHor = (HorIndex - 1) * AngleIncrement
                TopHor = BouttomHor + AngleIncrement
                FinalHorAngle = (BouttomHor + TopHor) / 2

                ' Folds the sector midpoint into the horizontal range that the grid's type stores
                ' before looking the value up.
                Select Case DC.C.HorizontalType
                    Case Enums.HorTypes.SinglePlane
                        PlaneCandela = DC.C.GetCAFromC(FinalAngle, 0)
                        ZoneCandela = (PlaneCandela * TopAngleMath)
                    Case Enums.HorTypes.QUAD_90
                        ' QUAD_90 mirrors angles into 0–90, so 200 becomes 160 and then 20.
                        STemp = FinalHorAngle
                        If STemp > 180.0# Then STemp = 360.0# - STemp
                        If STemp > 90.0# Then STemp = 180.0# - STemp

                        AngleCandela = DC.C.GetCAFromC(FinalAngle, STemp)
                        ZoneCandela = (AngleCandela * TopAngleMath)
                    Case Enums.HorTypes.BI_180
                        ' BI_180 mirrors angles into 0–180, so 300 becomes 60.
                        STemp = FinalHorAngle
                        If STemp > 180.0# Then STemp = 360.0# - STemp

                        AngleCandela = DC.C.GetCAFromC(FinalAngle, STemp)
                        If FinalAngle > 90.0# Then DC.ThrowDebugMessage("V:" & FinalAngle, AngleCandela, STemp)

                        ZoneCandela = (AngleCandela * TopAngleMath)

                    Case Enums.HorTypes.BI_270
                        ' BI_270 reflects angles below 90 or above 270 about the 90–270 line.
                        ' Example: 45 becomes 135, and 300 becomes −120 and then 240.
                        STemp = FinalHorAngle
                        If STemp > 270.0# Or STemp < 90.0# Then STemp = 180.0# - STemp
                        If STemp < 0.0# Then STemp = 360.0# + STemp

                        AngleCandela = DC.C.GetCAFromC(FinalAngle, STemp)
                        ZoneCandela = (AngleCandela * TopAngleMath)

                    Case Enums.HorTypes.ASYM_360
                        STemp = FinalHorAngle
                        If STemp < 0.0# Then STemp = 360.0# + STemp

                        AngleCandela = DC.C.GetCAFromC(FinalAngle, STemp)
                        ZoneCandela = (AngleCandela * TopAngleMath)
                End Select


                ' Zones by vertical midpoint are under 30, 30 to 60, 60 to 80 and 80 to 90. A cell
                ' is forward when its horizontal midpoint is under 90 or over 270, otherwise back.
                ' Example: the cell at 0.5 and 1.25 degrees adds to FL.
                If FinalAngle < 30.0# Then
                    If FinalHorAngle < 90 Or FinalHorAngle > 270 Then
                        FL = FL + ZoneCandela
                    Else
                        BL = BL + ZoneCandela
                    End If
                Else
                    If FinalAngle < 60.0# Then
                        If FinalHorAngle < 90 Or FinalHorAngle > 270 Then
                            FM = FM + ZoneCandela
                        Else
                            BM = BM + ZoneCandela
                        End If
                    Else
                        If FinalAngle < 80.0# Then
                            If FinalHorAngle < 90 Or FinalHorAngle > 270 Then
                                FH = FH + ZoneCandela
                            Else
                                BH = BH + ZoneCandela
                            End If
                        Else
                            If FinalAngle < 90.0# Then
                                If FinalHorAngle < 90 Or FinalHorAngle > 270 Then
                                    FVH = FVH + ZoneCandela
                                Else
                                    BVH = BVH + ZoneCandela
                                End If
                            Else
                                ' Above 90 degrees there are only two bands, split at 100 degrees,
                                ' and forward and back upward totals are kept separately as well.
                                If FinalAngle < 100.0# Then
                                    UL = UL + ZoneCandela
                                Else
                                    UH = UH + ZoneCandela
                                End If

                                If FinalHorAngle < 90 Or FinalHorAngle > 270 Then
                                    HndrForward = HndrForward + ZoneCandela
                                Else
                                    HndrBack = HndrBack + ZoneCandela

                                End If
                            End If
                        End If
                    End If
                End If
            Next
        Next

        ReDim ThisArray(10)

        ThisArray(1) = UH
        ThisArray(2) = UL
        ThisArray(3) = FVH
        ThisArray(4) = BVH
        ThisArray(5) = FH
        ThisArray(6) = BH
        ThisArray(7) = FM
        ThisArray(8) = BM
        ThisArray(9) = FL
        ThisArray(10) = BL

        ' TL is whatever part of DC.LampLUTotal the ten zones do not account for, floored at 0.
        ' Example: 10000 lamp lumens with 9850 in the zones leaves 150.
        Temp = DC.LampLUTotal

        For VertIndex = 1 To 10
            Temp = Temp - ThisArray(VertIndex)
        Next
        If Temp < 0 Then Temp = 0

        mLumenCS.TL = Temp

        mLumenCS.BL = ThisArray(10)
        mLumenCS.FL = ThisArray(9)
        mLumenCS.BM = ThisArray(8)
        mLumenCS.FM = ThisArray(7)
        mLumenCS.BH = ThisArray(6)
        mLumenCS.FH = ThisArray(5)
        mLumenCS.BVH = ThisArray(4)
        mLumenCS.FVH = ThisArray(3)
        mLumenCS.UL = ThisArray(2)
        mLumenCS.UH = ThisArray(1)
        mLumenCS.UForwardTotal = HndrForward
        mLumenCS.UBackTotal = HndrBack


        ' Each percentage comes from GetPercent against DC.LampLUTotal, rounded to one decimal.
        mLumenCS.BLPercent = CSng(System.Math.Round(GetPercent(mLumenCS.BL, DC.LampLUTotal), 1))
        mLumenCS.BMPercent = CSng(System.Math.Round(GetPercent(mLumenCS.BM, DC.LampLUTotal), 1))
        mLumenCS.BHPercent = CSng(System.Math.Round(GetPercent(mLumenCS.BH, DC.LampLUTotal), 1))
        mLumenCS.BVHPercent = CSng(System.Math.Round(GetPercent(mLumenCS.BVH, DC.LampLUTotal), 1))

        mLumenCS.FLPercent = CSng(System.Math.Round(GetPercent(mLumenCS.FL, DC.LampLUTotal), 1))
        mLumenCS.FMPercent = CSng(System.Math.Round(GetPercent(mLumenCS.FM, DC.LampLUTotal), 1))
        mLumenCS.FHPercent = CSng(System.Math.Round(GetPercent(mLumenCS.FH, DC.LampLUTotal), 1))
        mLumenCS.FVHPercent = CSng(System.Math.Round(GetPercent(mLumenCS.FVH, DC.LampLUTotal), 1))

        mLumenCS.ULPercent = CSng(System.Math.Round(GetPercent(mLumenCS.UL, DC.LampLUTotal), 1))
        mLumenCS.UHPercent = CSng(System.Math.Round(GetPercent(mLumenCS.UH, DC.LampLUTotal), 1))
        mLumenCS.TLPercent = CSng(System.Math.Round(GetPercent(mLumenCS.TL, DC.LampLUTotal), 1))

        ' MaxPercent is the largest of the ten zone percentages; TLPercent is not considered.
        MaxPer = 0

        If mLumenCS.BLPercent > MaxPer Then MaxPer = mLumenCS.BLPercent
        If mLumenCS.BMPercent > MaxPer Then MaxPer = mLumenCS.BMPercent
        If mLumenCS.BHPercent > MaxPer Then MaxPer = mLumenCS.BHPercent
        If mLumenCS.BVHPercent > MaxPer Then MaxPer = mLumenCS.BVHPercent

        If mLumenCS.FLPercent > MaxPer Then MaxPer = mLumenCS.FLPercent
        If mLumenCS.FMPercent > MaxPer Then MaxPer = mLumenCS.FMPercent
        If mLumenCS.FHPercent > MaxPer Then MaxPer = mLumenCS.FHPercent
        If mLumenCS.FVHPercent > MaxPer Then MaxPer = mLumenCS.FVHPercent

        If mLumenCS.ULPercent > MaxPer Then MaxPer = mLumenCS.ULPercent
        If mLumenCS.UHPercent > MaxPer Then MaxPer = mLumenCS.UHPercent

        mLumenCS.MaxPercent = MaxPer

    End Sub
End Class
