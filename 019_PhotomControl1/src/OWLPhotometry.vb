' Works with the raw candela arrays held by a DataClass (lHorNum, lhorA, lVertNum, lVertA, lData).
' CopyDataClassArrays snapshots them into the inherited Horizontals, Verticals and Candelas
' members and records the photometry type. MinusStrayLight then edits DC.lData in place, and
' RestoreMyDataClass writes the snapshot and type back. GetBlockage runs HorizontalAverage and
' then TotalLumenSum on DC.C, a zonal lumen sum that also estimates totals with upper or lower
' blockage from running sums at 60°, 90° and 120°. Restore only returns what was last copied, so
' the copy must happen before any edit that should be undoable.
Partial Public Class OWLPhotometry
    Inherits BasePhotometry

#Region "Variables and Properties"
    Protected DC As DataClass
    ''' <summary>
    ''' Both gains default to 1 and are only stored and returned here.
    ''' </summary>
    Protected mGainRange As Single = 1.0
    Protected mFineGain As Single = 1.0
    ''' <summary>
    ''' Written by CopyDataClassArrays and written back to the DataClass by RestoreMyDataClass.
    ''' </summary>
    Protected mOriginalPhotometryType As Enums.FormatTypes
    Protected mOriginalPhotometryString As String

    Public Property OriginalPhotometryType() As Enums.FormatTypes
        Get
            Return mOriginalPhotometryType
        End Get
        Set(ByVal value As Enums.FormatTypes)
            mOriginalPhotometryType = value
        End Set
    End Property

    Public Property GainRange As Single
        Get
            Return mGainRange
        End Get
        Set(value As Single)
            mGainRange = value
        End Set
    End Property

    Public Property FineGain As Single
        Get
            Return mFineGain
        End Get
        Set(value As Single)
            mFineGain = value
        End Set
    End Property

    Public Property DataClass As DataClass
        Get
            Return DC
        End Get
        Set(value As DataClass)
            DC = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Recomputes everything from DC.C on each call; nothing is cached between blockage types.
    ''' </summary>
    Public Function GetBlockage(ByVal BlockageType As BlockageTypes) As Single
        Dim fret As Single = 0

        Dim xf_TotalLumens As Single
        Dim xf_UpperBlockageLumenSum As Single
        Dim xf_LowerBlockageLumenSum As Single

        Dim xf_HzAverage() As Single
        HorizontalAverage(DC.C, xf_HzAverage)
        TotalLumenSum(DC.C, xf_HzAverage, xf_TotalLumens, xf_UpperBlockageLumenSum, xf_LowerBlockageLumenSum)

        Select Case BlockageType
            Case BlockageTypes.AsTested
                fret = xf_TotalLumens
            Case BlockageTypes.Upper
                fret = xf_UpperBlockageLumenSum
            Case BlockageTypes.Lower
                fret = xf_LowerBlockageLumenSum
        End Select

        ' Rounded to 2 decimals. If TotalLumenSum exits early, the locals are still 0 and 0 is
        ' returned.
        Return CSng(Math.Round(fret, 2))
    End Function

    ''' <summary>
    ''' Subtracts, point by point, the stray-light test's candela at the same vertical/horizontal
    ''' angle from DC.lData. The result is never below 0.
    ''' </summary>
    Public Function MinusStrayLight(ByVal StrayLightTest As DataClass) As Boolean
        Dim fret As Boolean = True

        'Calculate by vertical cuts
        Dim ip As Integer
        Dim ih As Integer
        Dim xf As Single

        ' A stray-light DataClass whose table has no verticals is calculated first, so GetCAFromC
        ' has data to look up.
        If StrayLightTest.C.VerticalCount = 0 Then StrayLightTest.RunCalculations(False, False)

        'subtract our observed data with the dummy bulb/tx test
        For ih = 0 To DC.lHorNum - 1
            For ip = 0 To DC.lVertNum - 1
                xf = DC.lData(ip, ih) - StrayLightTest.C.GetCAFromC(DC.lVertA(ip), DC.lhorA(ih))
                If xf < 0 Then xf = 0
                ' CInt rounds to the nearest integer, with halves going to the even neighbour.
                DC.lData(ip, ih) = CInt(xf)
            Next
        Next

        ' fret is never changed, so the result is always True.
        Return fret
    End Function

    ''' <summary>
    ''' Rebuilds DC's raw arrays from this object's snapshot, discarding their current contents,
    ''' then restores the recorded photometry type and string. Always returns True.
    ''' </summary>
    Public Function RestoreMyDataClass() As Boolean
        Dim fret As Boolean = True

        'reset data class arrays
        DC.lHorNum = HorizontalCount
        ReDim DC.lhorA(DC.lHorNum)
        Dim ih As Integer
        For ih = 0 To DC.lHorNum - 1
            DC.lhorA(ih) = Horizontals(ih)
        Next
        DC.lVertNum = VerticalCount
        ReDim DC.lVertA(DC.lVertNum - 1)
        Dim ip As Integer
        For ip = 0 To DC.lVertNum - 1
            DC.lVertA(ip) = Verticals(ip)
        Next
        Dim xf As Single

        ReDim DC.lData(DC.lVertNum - 1, DC.lHorNum - 1)
        For ih = 0 To DC.lHorNum - 1
            For ip = 0 To DC.lVertNum - 1
                xf = Candelas(ip, ih)
                DC.lData(ip, ih) = xf
            Next
        Next

        DC.PhotometryType = mOriginalPhotometryType
        DC.PhotometryTypeStr = mOriginalPhotometryString
        Return fret
    End Function

    Public Sub CopyDataClassArrays()
        ' The parameterless form snapshots into the OWLPhotometry attached to DC itself.
        CopyDataClassArrays(DC.OWL)
    End Sub

    Public Sub CopyDataClassArrays(owl As OWLPhotometry)
        ' Counts are narrowed to Short, so more than 32767 angles would overflow.
        owl.HorizontalCount = CShort(DC.lHorNum)
        ReDim owl.Horizontals(owl.HorizontalCount - 1)
        Dim ih As Integer
        Dim xf As Single
        For ih = 0 To DC.lHorNum - 1
            owl.Horizontals(ih) = DC.lhorA(ih)
        Next
        owl.VerticalCount = CShort(DC.lVertNum)
        ReDim owl.Verticals(DC.lVertNum - 1)
        Dim ip As Integer
        For ip = 0 To DC.lVertNum - 1
            owl.Verticals(ip) = DC.lVertA(ip)
        Next
        ' lData and Candelas share the same [vertical, horizontal] index order, so the copy is
        ' element for element.
        ReDim owl.Candelas(DC.lVertNum - 1, DC.lHorNum - 1)
        For ih = 0 To DC.lHorNum - 1
            For ip = 0 To DC.lVertNum - 1
                xf = DC.lData(ip, ih)
                owl.Candelas(ip, ih) = xf
            Next
        Next

        owl.mOriginalPhotometryType = DC.PhotometryType
        owl.mOriginalPhotometryString = DC.PhotometryTypeStr
    End Sub

    Public Sub New(ByVal myDataClass As DataClass)
        DC = myDataClass
    End Sub

    ''' <summary>
    ''' MemberwiseClone copies simple fields but would leave array references shared.
    ''' CopyDataClassArrays then gives the clone freshly allocated arrays filled from this
    ''' instance's DC, not from the dc argument.
    ''' </summary>
    Public Overridable Function Clone(ByVal dc As DataClass) As Object
        ' Call MemberwiseClone to copy simple members.
        Dim owl As OWLPhotometry = CType(MemberwiseClone(), OWLPhotometry)
        owl.DC = dc
        CopyDataClassArrays(owl)
        ' Points the OWL object of the passed DataClass back at that DataClass.
        dc.OWL.DataClass = dc
        Return owl
    End Function

    ''' <summary>
    ''' Zonal lumen method: each vertical zone runs between midpoints of adjacent angles, and its
    ''' flux is average intensity · 2π(cos low − cos high). Partial sums at 60°, 90° and 120° then
    ''' feed the blockage estimates. It needs at least three verticals with the first below 10°.
    ''' </summary>
    Public Sub TotalLumenSum(ByVal C As CPhotometry,
                             ByVal xf_HzAverage() As Single,
                             ByRef xf_TotalLumens As Single,
                             ByRef xf_UpperBlockageLumenSum As Single,
                             ByRef xf_LowerBlockageLumenSum As Single)
        Dim xi_status As Long = 0
        Dim xi_idx As Long
        Dim xf_ang_low As Single
        Dim xf_ang_hi As Single
        Dim xf_ang_mid As Single
        Dim xf_HzLumens As Single
        Dim xf_UpperBlkLumens_F60 As Single
        Dim xf_UpperBlkLumens_F90 As Single
        Dim xf_UpperBlkLumens_F120 As Single
        Dim xf_lumens_avg As Single
        Dim v_lumens As Single
        Dim xi_score As Single

        ' First vertical at 0: a cap from 0 to half of the second angle, with the intensity raised
        ' by a quarter of the drop to the next vertical.
        If C.Verticals(0) = 0 Then
            v_lumens = ((xf_HzAverage(0) - xf_HzAverage(1)) / 4 +
                        xf_HzAverage(0)) * 2 * Math.PI * (Math.Cos(C.Verticals(0) * Math.PI / 180) -
                        Math.Cos(C.Verticals(1) / 2 * Math.PI / 180))
            xi_score = 1
        ElseIf C.Verticals(0) < 10 Then
            ' When the first angle is less than half the second, a cap to twice the first angle is
            ' followed by a transition zone up to the midpoint of verticals 1 and 2, and the main
            ' loop starts at index 2.
            If C.Verticals(0) * 2 < C.Verticals(1) Then
                v_lumens = xf_HzAverage(0) * 2 * Math.PI * (Math.Cos(0) -
                                                            Math.Cos(2 * C.Verticals(0) * Math.PI / 180))
                xf_lumens_avg = xf_HzAverage(0) + (xf_HzAverage(1) - xf_HzAverage(0)) * (C.Verticals(0) / (C.Verticals(1) - C.Verticals(0)))
                xf_lumens_avg = (xf_lumens_avg + (xf_HzAverage(1) + xf_HzAverage(2)) / 2) / 2
                v_lumens = v_lumens + xf_lumens_avg * 2 * Math.PI * (Math.Cos(2 * C.Verticals(0) * Math.PI / 180) - Math.Cos((C.Verticals(2) + C.Verticals(1)) / 2 * Math.PI / 180))
                xi_score = 2
            Else
                v_lumens = xf_HzAverage(0) * 2 * Math.PI * (Math.Cos(0) - Math.Cos(((C.Verticals(1) + C.Verticals(0)) / 2) * Math.PI / 180))
                xi_score = 1
            End If
        Else
            ''================================================
            MsgBox("1st vertical angle must be close to 0-deg to calc lumen sum")
            Exit Sub
        End If

        '===========================================================================================================================
        For xi_idx = xi_score To C.VerticalCount - 2
            xf_ang_low = (C.Verticals(xi_idx) + C.Verticals(xi_idx - 1)) / 2
            xf_ang_hi = (C.Verticals(xi_idx + 1) + C.Verticals(xi_idx)) / 2
            xf_ang_mid = (xf_ang_low + xf_ang_hi) / 2
            ' The zone centre can differ from the stored angle when spacing is uneven, so
            ' intensity is interpolated from the neighbour on the centre's side.
            If xf_ang_mid = C.Verticals(xi_idx) Then
                xf_lumens_avg = xf_HzAverage(xi_idx)
            ElseIf xf_ang_mid > C.Verticals(xi_idx) Then
                xf_lumens_avg = (xf_ang_mid - C.Verticals(CInt(xi_idx))) / (C.Verticals(CInt(xi_idx + 1)) - C.Verticals(CInt(xi_idx))) * (xf_HzAverage(CInt(xi_idx + 1)) - xf_HzAverage(CInt(xi_idx))) + xf_HzAverage(xi_idx)
            Else
                xf_lumens_avg = (xf_ang_mid - C.Verticals(CInt(xi_idx - 1))) / (C.Verticals(CInt(xi_idx)) - C.Verticals(CInt(xi_idx - 1))) * (xf_HzAverage(CInt(xi_idx)) - xf_HzAverage(CInt(xi_idx - 1))) + xf_HzAverage(CInt(xi_idx - 1))

            End If
            ' Example: verticals 10, 15, 20 and 1000 cd at 15 give a 12.5°–17.5° zone of
            ' 1000·2π(0.97630−0.95372) ≈ 141.9 lm.
            xf_HzLumens = xf_lumens_avg * 2 * Math.PI * (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(xf_ang_hi * Math.PI / 180))

            ' xi_status steps 0→1→2→3, so each threshold is recorded once and in order: 60°, then
            ' 90°, then 120°. Each value is the running sum plus the fraction of this zone below
            ' the threshold, prorated by cosine difference.
            If xf_ang_hi >= 120 And xi_status = 2 Then
                xf_UpperBlkLumens_F120 = v_lumens + xf_HzLumens * (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(120 * Math.PI / 180)) / (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(xf_ang_hi * Math.PI / 180))
                xi_status = 3
            ElseIf xf_ang_hi >= 90 And xi_status = 1 Then
                xf_UpperBlkLumens_F90 = v_lumens + xf_HzLumens * (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(90 * Math.PI / 180)) / (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(xf_ang_hi * Math.PI / 180))
                xi_status = 2
            ElseIf xf_ang_hi >= 60 And xi_status = 0 Then
                xf_UpperBlkLumens_F60 = v_lumens + xf_HzLumens * (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(60 * Math.PI / 180)) / (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(xf_ang_hi * Math.PI / 180))
                xi_status = 1
            End If

            v_lumens = v_lumens + xf_HzLumens
        Next

        'Add last chunk from 166 deg. to 180/90 deg. 
        xf_ang_low = (C.Verticals(C.VerticalCount - 2) + C.Verticals(C.VerticalCount - 1)) / 2
        xf_ang_hi = C.Verticals(C.VerticalCount - 1)
        xf_HzLumens = ((xf_HzAverage(C.VerticalCount - 2) - xf_HzAverage(C.VerticalCount - 1)) / 4 + xf_HzAverage(C.VerticalCount - 1)) * 2 * Math.PI * (Math.Cos(xf_ang_low * Math.PI / 180) - Math.Cos(xf_ang_hi * Math.PI / 180))
        v_lumens = v_lumens + xf_HzLumens

        'move values to output parameters
        xf_TotalLumens = v_lumens
        ' The guards skip a division by zero and leave 0 instead.
        If (xf_UpperBlkLumens_F90 - xf_UpperBlkLumens_F60) * xf_UpperBlkLumens_F60 <> 0 Then
            xf_UpperBlockageLumenSum = xf_UpperBlkLumens_F120 + (xf_UpperBlkLumens_F120 - xf_UpperBlkLumens_F90) / (xf_UpperBlkLumens_F90 - xf_UpperBlkLumens_F60) * xf_UpperBlkLumens_F60
        Else
            xf_UpperBlockageLumenSum = 0
        End If
        If (xf_UpperBlkLumens_F120 - xf_UpperBlkLumens_F90) * (v_lumens - xf_UpperBlkLumens_F120) <> 0 Then
            xf_LowerBlockageLumenSum = v_lumens - xf_UpperBlkLumens_F60 + (xf_UpperBlkLumens_F90 - xf_UpperBlkLumens_F60) / (xf_UpperBlkLumens_F120 - xf_UpperBlkLumens_F90) * (v_lumens - xf_UpperBlkLumens_F120)
        Else
            xf_LowerBlockageLumenSum = 0
        End If
        ' Both estimates are clamped to [total, 1.03·total], so a 0 from the guards becomes the
        ' total. With total 1000, an estimate of 1050 becomes 1030 and 900 becomes 1000.
        If xf_UpperBlockageLumenSum < xf_TotalLumens Then xf_UpperBlockageLumenSum = xf_TotalLumens
        If xf_LowerBlockageLumenSum < xf_TotalLumens Then xf_LowerBlockageLumenSum = xf_TotalLumens
        If xf_UpperBlockageLumenSum > xf_TotalLumens * 1.03 Then xf_UpperBlockageLumenSum = xf_TotalLumens * 1.03
        If xf_LowerBlockageLumenSum > xf_TotalLumens * 1.03 Then xf_LowerBlockageLumenSum = xf_TotalLumens * 1.03
    End Sub

    ''' <summary>
    ''' Produces one intensity per vertical angle: a mean over the horizontal angles, weighted by
    ''' the angular span each horizontal covers.
    ''' </summary>
    Public Sub HorizontalAverage(ByVal C As CPhotometry, ByRef xf_HzAverage() As Single)
        '' Reimplement routine which calculates the horizontal average values, so that old and new versions
        '' of IAP produce the same individual horizontal average values.
        ''
        ReDim xf_HzAverage(C.VerticalCount)

        Dim xi_vert As Long
        Dim xi_hor As Long
        Dim xf_limit As Single       ' angle limit

        For xi_vert = 0 To C.VerticalCount - 1
            If C.HorizontalCount = 1 Then
                xf_HzAverage(xi_vert) = C.Candelas(xi_vert, 0)
            Else
                ' Each weight is the gap between a horizontal's two neighbours, wrapping through
                ' 360° at the ends, and the weights telescope to a sum of 720. With horizontals 0,
                ' 90, 180, 270, every weight is 180, giving a plain mean.
                xf_limit = (360 - C.Horizontals(C.HorizontalCount - 1) + C.Horizontals(1))
                xf_HzAverage(xi_vert) = C.Candelas(xi_vert, 0) * xf_limit
                For xi_hor = 1 To C.HorizontalCount - 2
                    xf_limit = (C.Horizontals(xi_hor + 1) - C.Horizontals(xi_hor - 1))
                    xf_HzAverage(xi_vert) = xf_HzAverage(xi_vert) + C.Candelas(xi_vert, xi_hor) * xf_limit
                Next
                xf_limit = (360 + C.Horizontals(0) - C.Horizontals(C.HorizontalCount - 2))
                xf_HzAverage(xi_vert) = xf_HzAverage(xi_vert) + C.Candelas(xi_vert, C.HorizontalCount - 1) * xf_limit
                xf_HzAverage(xi_vert) = xf_HzAverage(xi_vert) / 720
            End If
        Next
    End Sub

End Class
