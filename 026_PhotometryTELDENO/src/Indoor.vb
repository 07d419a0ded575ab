''' <summary>
''' Spacing criteria are computed on first read from DC.C candela data; -1 means not computed or
''' undefined.
''' </summary>
Public Class Indoor
    Protected DC As DataClass
    Protected SC_0 As Single = -1
    Protected SC_90 As Single = -1
    Protected SC_180 As Single = -1
    Public ReadOnly Property SpacingCriteria_0() As Single
        Get
            ' Calculation runs only while both SC_0 and SC_90 are -1, so a luminaire whose result
            ' is -1 for both is recalculated on every read.
            If SC_0 = -1.0F And SC_90 = -1.0F Then
                CalcSpacingCriteria()
            End If
            Return SC_0
        End Get
    End Property
    Public ReadOnly Property SpacingCriteria_90() As Single
        Get
            If SC_0 = -1.0F And SC_90 = -1.0F Then
                CalcSpacingCriteria()
            End If
            Return SC_90
        End Get
    End Property
    Public ReadOnly Property SpacingCriteria_180() As Single
        Get
            If SC_0 = -1.0F And SC_90 = -1.0F Then
                CalcSpacingCriteria()
            End If
            Return SC_180
        End Get
    End Property

    Public Sub CalcSpacingCriteria()
        'Calculate Spacing criteria from photometry
        SC_0 = -1
        SC_90 = -1
        SC_180 = -1  'do we need a 180 SC ?

        ' Luminaires with almost no downward light get 0, which also stops repeated recalculation.
        If DC.C.LumensDownPercent <= 0.01 Then
            SC_0 = 0
            SC_90 = 0
            SC_180 = 0
            Exit Sub
        End If
        Dim hIndex, X, hIndex3, SCSum, Hindex2 As Single
        Dim A() As Single
        Dim X2, i As Integer

        ReDim A(DC.C.VerticalCount)

        ' A HorizontalType with no case here leaves SC_0 and SC_90 at -1.
        Select Case DC.C.HorizontalType
            Case Enums.HorTypes.SinglePlane
                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, 0) 'Single plane luminaire, data can be 0-deg to 180-deg. or 0-deg. to 90-deg
                Next
                SC_0 = CalcSingleSC(A, 2)
                SC_90 = SC_0
            Case Enums.HorTypes.QUAD_90
                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, 0) 'Use both 0 and 90 horizontals
                Next
                SC_0 = CalcSingleSC(A, 2)
                For i = 0 To DC.C.VerticalCount - 1
                    ' For QUAD_90 the last horizontal plane is used as the 90-degree plane.
                    A(i) = DC.C.Candelas(i, DC.C.HorizontalCount - 1)
                Next
                SC_90 = CalcSingleSC(A, 2)
            Case Enums.HorTypes.BI_180
                '----------------------------------
                ' Bilateral symmetry, Two 0-180,90-three td's
                '----------------------------------
                'The 90-deg plane may be missing; then the index lookup throws
                'and the 90-deg SC is left undefined.
                Try
                    X = DC.C.GetHorizontalIndex(90)
                    For i = 0 To DC.C.VerticalCount - 1
                        A(i) = DC.C.Candelas(i, X)
                    Next
                    SC_90 = CalcSingleSC(A, 2)
                Catch ex As Exception
                    SC_90 = -1
                End Try

                hIndex = DC.C.GetHorizontalIndex(0)
                Hindex2 = DC.C.GetHorizontalIndex(180)

                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, hIndex)
                Next

                SCSum = CalcSingleSC(A, 2)

                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, Hindex2)
                Next
                Dim Sp180 As Single = CalcSingleSC(A, 2)
                If SCSum = -1 Or Sp180 = -1 Then SC_0 = -1 Else SC_0 = (SCSum + Sp180) / 2
            Case Enums.HorTypes.ASYM_360
                '----------------------------------
                ' Symmetry, Asym. ,Two 0-180,90-90,three or four td's
                '----------------------------------
                hIndex = DC.C.GetHorizontalIndex(0)
                Hindex2 = DC.C.GetHorizontalIndex(180)

                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, hIndex)
                Next

                SCSum = CalcSingleSC(A, 2)

                For i = 0 To DC.C.VerticalCount - 1
                    A(i) = DC.C.Candelas(i, Hindex2)
                Next
                SCSum += CalcSingleSC(A, 2)
                SC_0 = SCSum / 2
                SCSum = 0
                X2 = 0
                Dim NF As Boolean = False

                Try
                    X = DC.C.GetHorizontalIndex(90)
                    For i = 0 To DC.C.VerticalCount - 1
                        A(i) = DC.C.Candelas(i, X)
                    Next
                    Dim R As Single = CalcSingleSC(A, 2)
                    If R = -1 Then
                        NF = True
                    Else
                        SCSum = R
                        X2 += 1
                    End If
                Catch ex As Exception
                End Try
                Try
                    hIndex3 = DC.C.GetHorizontalIndex(270)
                    For i = 0 To DC.C.VerticalCount - 1
                        A(i) = DC.C.Candelas(i, hIndex3)
                    Next
                    Dim R As Single = CalcSingleSC(A, 2)
                    If R = -1 Then
                        NF = True
                    Else
                        SCSum += R
                        X2 += 1
                    End If
                Catch ex As Exception
                End Try

                ' X2 counts the planes among 90 and 270 with a result. With neither, SC_90 ends
                ' as -1 when a search found no crossing, and as 0 when neither plane was found.
                If X2 = 2 Then
                    SC_90 = SCSum / 2
                ElseIf X2 = 0 And NF Then
                    SC_90 = -1
                Else
                    SC_90 = SCSum
                End If

        End Select
        ' Results above 1000 come from a crossing near 90 degrees and are treated as undefined; 2
        ' * tan(89.95 deg) is about 2292.
        If SC_0 > 1000 Then SC_0 = -1
        If SC_90 > 1000 Then SC_90 = -1

    End Sub

    ''' <summary>
    ''' Finds the angle where cd * cos^3, the relative horizontal illuminance under a point source,
    ''' falls to half (or a quarter) of the nadir value and returns 2 * tan of that angle; a
    ''' crossing at 45 degrees gives 2.0. 0.017453292 converts degrees to radians.
    ''' </summary>
    Private Function CalcSingleSC(a() As Single, t2or4 As Single) As Single
        'Given a horizontal plane of cd. values, find the spacing criteria(s) at the nadir
        'The worst case is the max SC, also SC returned could be a T2 or T4 depending
        'upon t2or4 param.
        'Always search from SC = zero.
        Dim i As Integer
        Dim X As Single
        Dim SC, SC_t2, SC_t4, mTest, cd1, cd2 As Single
        SC_t2 = -1
        SC_t4 = -1
        ' a(0) is used unweighted, which matches its cos^3 value only when Verticals(0) is 0.
        cd1 = a(0)
        mTest = cd1

        'Test t2 first
        'find the first vertical angle whose cd * cos^3 is less than 1/2 cd(0)
        For i = 1 To DC.C.VerticalCount - 1
            cd2 = a(i) * Math.Cos(DC.C.Verticals(i) * DTR) ^ 3

            If 2 * cd2 < cd1 Then Exit For
            mTest = cd2
        Next
        ' A loop that ends without Exit For leaves i at VerticalCount, which marks that no
        ' crossing was found.
        If i > DC.C.VerticalCount - 1 Then  'no vertical angle falls below the threshold
            Return -1
        End If


        ' Linear interpolation between the last value above and the first below the threshold:
        ' with cd1 = 1000, mTest = 600 and cd2 = 400, X = 0.5, halfway between the two verticals.
        X = (((cd1 / 2) - mTest) / (cd2 - mTest))
        SC_t2 = DC.C.Verticals(i - 1) + (X * (DC.C.Verticals(i) - DC.C.Verticals(i - 1)))
        SC_t2 = 2 * Math.Tan(SC_t2 * DTR)
        SC = SC_t2

        If t2or4 = 2 Then Return SC

        'Now test t4
        cd1 = a(0)
        mTest = cd1
        For i = 1 To DC.C.VerticalCount - 1
            cd2 = a(i) * Math.Cos(DC.C.Verticals(i) * DTR) ^ 3

            If 4 * cd2 < cd1 Then Exit For
            mTest = cd2
        Next
        If i > DC.C.VerticalCount - 1 Then  'no vertical angle falls below the threshold
            Return SC
        End If

        X = (((cd1 / 4) - mTest) / (cd2 - mTest))
        SC_t4 = DC.C.Verticals(i - 1) + (X * (DC.C.Verticals(i) - DC.C.Verticals(i - 1)))
        ' Example: a quarter point at 45 degrees gives 2 * 1 * 0.7071 = 1.414.
        SC_t4 = 2 * Math.Tan(SC_t4 * DTR) * 0.7071067 '2 * tangent(td) / Sqr(2)
        If SC_t4 < SC_t2 Then SC = SC_t4 'Select worst case, vert SC for 1/4 max < vert SC for 1/2 max
        Return SC
    End Function

    Public ReadOnly Property CIEClass() As String
        Get
            ' Dl is the downward share of up plus down light, in percent; 80 down and 20 up gives
            ' 80, Semi-Direct. With both at 0 Dl is NaN, every test fails and an empty string is
            ' returned.
            Dim Dl As Single = (DC.C.LumensDownPercent / (DC.C.LumensDownPercent + DC.C.LumensUpPercent)) * 100
            Dim Ret As String = ""
            If Dl > 90 Then
                Ret = "Direct"
            ElseIf Dl > 60 And Dl <= 90 Then
                Ret = "Semi-Direct"
            ElseIf Dl > 40 And Dl <= 60 Then
                Ret = "General Diffuse"
            ElseIf Dl > 10 And Dl <= 40 Then
                Ret = "Semi-Indirect"
            ElseIf Dl <= 10 Then
                Ret = "Indirect"
            End If

            Return Ret
        End Get
    End Property

    Public Sub New(ByVal MyDataClass As DataClass)
        DC = MyDataClass
        SC_0 = -1
        SC_90 = -1
    End Sub
End Class
