''' <summary>
''' Derives indoor spacing criteria from the candela table of the attached DataClass and classifies
''' the luminaire by its down/up lumen split. The SpacingCriteria properties compute lazily through
''' CalcSpacingCriteria. That method picks vertical candela columns according to the horizontal
''' symmetry type and passes each one to CalcSingleSC for a half-value (and optionally
''' quarter-value) search. Results are cached in SC_0, SC_90 and SC_180, where -1 stands both for
''' "not computed yet" and for "no result found".
''' </summary>
Public Class Indoor

#Region "Variables and Properties"
    ''' <summary>
    ''' Because a failed calculation also leaves -1, reading a property while both SC_0 and SC_90
    ''' are still -1 reruns the whole calculation on every read.
    ''' </summary>
    Protected DC As DataClass
    Protected SC_0 As Single = -1
    Protected SC_90 As Single = -1
    Protected SC_180 As Single = -1

    Public ReadOnly Property SpacingCriteria_0() As Single
        Get
            If SC_0 = -1 And SC_90 = -1 Then CalcSpacingCriteria()
            Return SC_0
        End Get
    End Property

    Public ReadOnly Property SpacingCriteria_90() As Single
        Get
            If SC_0 = -1 And SC_90 = -1 Then CalcSpacingCriteria()
            Return SC_90
        End Get
    End Property

    Public ReadOnly Property SpacingCriteria_180() As Single
        Get
            If SC_0 = -1 And SC_90 = -1 Then CalcSpacingCriteria()
            Return SC_180
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Resets the cache first, so every call recomputes from the current DC.C data rather than
    ''' reusing old values.
    ''' </summary>
    Public Sub CalcSpacingCriteria()
        SC_0 = -1
        SC_90 = -1
        SC_180 = -1
        ' Luminaires with almost no downward light get 0 rather than -1, which also stops the lazy
        ' getters from recalculating.
        If DC.C.LumensDownPercent <= 0.01 Then
            SC_0 = 0
            SC_90 = 0
            SC_180 = 0
            Exit Sub
        End If
        Dim I As Integer

        Dim Lat0 As Single
        Dim Lat90 As Single
        Dim Lat180 As Single
        Dim Lat270 As Single
        Dim SpButton As Single

        Dim SideL As Single()
        ' One buffer is reused for each plane; it has VerticalCount+1 slots, but CalcSingleSC
        ' reads only indexes below VerticalCount.
        ReDim SideL(DC.C.VerticalCount)

        '================================================================
        'Do 90/270 plane
        '================================================================
        Select Case DC.C.HorizontalType
            ' A single plane uses column 0 with the quarter-value search enabled, and the same
            ' result serves both directions.
            Case Enums.HorTypes.SinglePlane
                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, 0)
                Next
                SC_0 = CalcSingleSC(SideL, 4)
                SC_90 = SC_0

            ' The 0° criterion uses the first horizontal column and the 90° criterion uses the
            ' last stored column.
            Case Enums.HorTypes.QUAD_90
                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, 0)
                Next
                SC_0 = CalcSingleSC(SideL)

                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, DC.C.HorizontalCount - 1)
                Next
                SC_90 = CalcSingleSC(SideL)

            Case Enums.HorTypes.BI_180
                ' If looking up or reading the 90° plane throws, SC_90 becomes -1 while SC_0 is
                ' still computed below.
                Try
                    Lat90 = DC.C.GetHorizontalIndex(90)
                    For I = 0 To DC.C.VerticalCount - 1
                        SideL(I) = DC.C.Candelas(I, CInt(Lat90))
                    Next
                    SC_90 = CalcSingleSC(SideL)
                Catch ex As Exception
                    SC_90 = -1
                End Try

                Lat0 = DC.C.GetHorizontalIndex(0)
                Lat180 = DC.C.GetHorizontalIndex(180)

                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, CInt(Lat0))
                Next
                SpButton = CalcSingleSC(SideL)

                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, CInt(Lat180))
                Next
                Dim Sp180 As Single = CalcSingleSC(SideL)

                ' Either side without a crossing makes SC_0 -1; otherwise the two are averaged, so
                ' 1.2 and 1.4 give 1.3.
                If SpButton = -1 Or Sp180 = -1 Then SC_0 = -1 Else SC_0 = (SpButton + Sp180) / 2

            ' SC_0 is the plain mean of the 0° and 180° results, taken without a -1 check.
            Case Enums.HorTypes.ASYM_360
                Lat0 = DC.C.GetHorizontalIndex(0)
                Lat180 = DC.C.GetHorizontalIndex(180)

                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, CInt(Lat0))
                Next
                SpButton = CalcSingleSC(SideL)

                For I = 0 To DC.C.VerticalCount - 1
                    SideL(I) = DC.C.Candelas(I, CInt(Lat180))
                Next
                SpButton += CalcSingleSC(SideL)

                SC_0 = SpButton / 2

                ' The accumulator is reused. NC counts planes that produced a value, and NF
                ' records that a plane was read but had no crossing.
                SpButton = 0.0
                Dim NC As Integer = 0
                Dim NF As Boolean = False
                Try
                    Lat90 = DC.C.GetHorizontalIndex(90)
                    For I = 0 To DC.C.VerticalCount - 1
                        SideL(I) = DC.C.Candelas(I, CInt(Lat90))
                    Next
                    Dim R As Single = CalcSingleSC(SideL)
                    If R = -1 Then
                        NF = True
                    Else
                        SpButton = R
                        NC += 1
                    End If
                Catch ex As Exception
                End Try
                Try
                    Lat270 = DC.C.GetHorizontalIndex(270)
                    For I = 0 To DC.C.VerticalCount - 1
                        SideL(I) = DC.C.Candelas(I, CInt(Lat270))
                    Next
                    Dim R As Single = CalcSingleSC(SideL)
                    If R = -1 Then
                        NF = True
                    Else
                        SpButton += R
                        NC += 1
                    End If
                Catch ex As Exception
                End Try

                ' Average when both 90 and 270 succeed, the single value when one does, -1 when
                ' neither does and a search found no crossing, and 0 otherwise.
                If NC = 2 Then
                    SC_90 = SpButton / 2
                ElseIf NC = 0 And NF Then
                    SC_90 = -1
                Else
                    SC_90 = SpButton
                End If

        End Select

        ' Results above 1000 are treated as no result; 2·tan grows without bound as the crossing
        ' angle nears 90°.
        If SC_0 > 1000 Then SC_0 = -1
        If SC_90 > 1000 Then SC_90 = -1

        Exit Sub

        '======================================================================================================
    End Sub


    ''' <summary>
    ''' Walks the column outward from nadir, weighting each candela by cos³ of its vertical angle
    ''' (the horizontal-plane illuminance shape). It finds where that value first drops below half
    ''' of the nadir value, interpolates the crossing angle linearly, and returns 2·tan(angle). With
    ''' the quarter-value option it also searches for 1/4 of nadir, scales that result by 1/√2 and
    ''' returns the smaller of the two. It returns -1 when no half-value crossing exists.
    ''' </summary>
    Private Function CalcSingleSC(ByVal a() As Single, Optional ByVal t2or4 As Single = 2) As Single
        Dim I As Integer
        Dim vert As Single
        Dim CurrValue As Single

        Dim SC As Single = -1
        Dim SC4 As Single = -1

        ' Index 0 is taken as the nadir value; cos 0 = 1, so it needs no weighting.
        Dim sp_min As Single = CSng(a(0))
        Dim sp_curr As Single = sp_min
        Dim sp_curr_p As Single
        Dim v As Single
        Dim vl As Single
        Dim minPercent As Single

        For I = 1 To DC.C.VerticalCount - 1
            CurrValue = CSng(a(I))
            ' The factor 0.017453292 converts degrees to radians.
            sp_curr_p = CSng(CurrValue * Math.Pow(Math.Cos(DC.C.Verticals(I) * 0.017453292F), 3))
            If 2 * sp_curr_p < sp_min Then Exit For
            sp_curr = sp_curr_p
        Next
        ' The loop ran to the end without dropping below half, so no crossing exists.
        If I >= DC.C.VerticalCount Then Return -1
        ' Example: nadir 1000, weighted 600 at 30° and 400 at 35°. Then minPercent =
        ' (500−600)/(400−600) = 0.5, vl = 32.5°, and SC = 2·tan 32.5° ≈ 1.27.
        minPercent = (sp_min / 2 - sp_curr) / (sp_curr_p - sp_curr)
        vl = CSng(DC.C.Verticals(I - 1) + minPercent * (DC.C.Verticals(I) - DC.C.Verticals(I - 1)))
        SC = CSng(2 * Math.Tan(vl * 0.017453292F))
        v = SC
        ' The default argument 2 stops after the half-value result; only 4 continues to the
        ' quarter-value search.
        If t2or4 = 2 Then Return v

        '================================================================================================================================
        'Do the quad
        '================================================================================================================================
        sp_min = CSng(a(0))
        sp_curr = sp_min
        For I = 1 To DC.C.VerticalCount - 1
            CurrValue = CSng(a(I))
            sp_curr_p = CSng(CurrValue * Math.Pow(Math.Cos(DC.C.Verticals(I) * 0.017453292F), 3))
            If 4 * sp_curr_p < sp_min Then Exit For
            sp_curr = sp_curr_p
        Next
        ' Returns the half-value result here when no quarter-value crossing is found.
        If I >= DC.C.VerticalCount Then Return v
        minPercent = (sp_min / 4 - sp_curr) / (sp_curr_p - sp_curr)
        vl = CSng(DC.C.Verticals(I - 1) + minPercent * (DC.C.Verticals(I) - DC.C.Verticals(I - 1)))
        ' 0.7071067 is 1/√2.
        SC4 = CSng(2 * Math.Tan(vl * 0.017453292F) * 0.7071067)
        ' The quarter-value result replaces the half-value one only when it is smaller.
        If SC4 < SC Then
            v = SC4
        End If

        Return v
    End Function

    ''' <summary>
    ''' Down share example: down 70 and up 30 give 70%, which is "Semi-Direct". If both are 0, pct
    ''' is NaN, every comparison fails and "" is returned.
    ''' </summary>
    Public ReadOnly Property CIEClass() As String
        'CIE 190-2010 Table 1 -- Levels of Direct-Indirect Lighting Luminaires
        Get
            Dim pct As Single = DC.C.LumensDownPercent / (DC.C.LumensDownPercent + DC.C.LumensUpPercent) * 100
            Dim s As String = ""
            If pct > 90 Then s = "Direct" _
            Else If pct > 60 And pct <= 90 Then s = "Semi-Direct" _
            Else If pct > 40 And pct <= 60 Then s = "General Diffuse" _
            Else If pct > 10 And pct <= 40 Then s = "Semi-Indirect" _
            Else If pct <= 10 Then s = "Indirect"
            Return s

        End Get
    End Property

    Public Sub New(ByVal MyDataclass As DataClass)
        DC = MyDataclass
        SC_0 = -1
        SC_90 = -1

    End Sub
End Class
