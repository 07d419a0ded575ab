' Resamples a candela table between two angular grids held on DC, converting in either direction.
' CovertBtoC builds a vertical and horizontal angle set on DC.C, sized from the finest vertical
' step in DC.B. It fills each cell by folding its angles into 0 to 90, mapping them through
' GetCCoords_B and reading the value from DC.B.GetCAFromB. CovertCtoB picks a preset angle list
' through MakeAnglesForB, mirrors it into signed DC.B angle arrays, and fills four blocks of
' DC.B.Candelas from DC.C.GetCAFromC. The private arrays and counts are shared state that
' MakeAnglesForB must fill before the loops read them, and CovertCtoB may flip DC.C with
' FlipC_Coords180aboutNadir and flips it back at its end.
Imports System.Math
Public Class WebConversions

    ''' <summary>
    ''' Set once by the constructor; every conversion reads from and overwrites arrays on this
    ''' object in place rather than returning new data.
    ''' </summary>
    Protected DC As DataClass

#Region " Privates "

#Region "convert_C_to_B"
    ''' <summary>
    ''' MakeAnglesForB fills this in descending order, with index 0 holding the largest angle (90 or
    ''' 180) and the last index holding 0; CovertCtoB mirrors it into DC.B.Verticals.
    ''' </summary>
    Private sVerticals() As Single 'holds B candella values, also holds B vertical angles
    ''' <summary>
    ''' Uses the same descending order; the 90-degree presets copy sVerticals into it, and
    ''' Zeroto180SmallInc copies only the 90-to-0 tail.
    ''' </summary>
    Private sHorizontals() As Single 'holds B candella values, also holds B horizontal agles

    ''' <summary>
    ''' Highest valid index, so the array holds intVAngleCount+1 entries and the mirrored DC.B
    ''' arrays get twice this plus one; for example, 42 gives 43 entries and 85 DC.B verticals.
    ''' </summary>
    Private intVAngleCount As Integer 'number of possible angles minus 1 - for ease of looping
    ''' <summary>
    ''' Highest valid index of sHorizontals; DC.B.HorizontalCount becomes twice this plus one.
    ''' </summary>
    Private intHAngleCount As Integer

#End Region

#End Region 'privates

    ''' <summary>
    ''' Only stores the shared data object; nothing is computed until a Covert method is called.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass)
        DC = Data
    End Sub

#Region " Web Conversions "

#Region " CONVERT B to C"


    '
    ' Conversion Code from type b to type c.
    '
    ' Original coordinate system defined with Ver of 0 - 180 and Hor -90 to + 90
    ' Quadrant I : All values of zero
    ' Quadrant IV: Negative horizontal values
    ' Quadrant III: Negative vertical and horizontal values
    ' Quadrant II: Negative vertical values.
    Public Function CovertBtoC() As Boolean
        Dim bRetVal As Boolean

        Dim cX, cY As Single
        Dim horIndex, vertIndex As Int16
        Dim CXCoordinate As Single
        Dim incr As Single
        Dim values As Single
        Dim maxHor As Integer


        ' The smallest DC.B vertical step sets the resolution: 0.5 or finer selects a half-degree
        ' vertical grid and 2-degree horizontals, and anything coarser selects a fixed list and
        ' 5-degree horizontals.
        incr = GetMinVertIncrement_TypeB()
        ' HasUplightOnTypeB widens the vertical span from 0-90 to 0-180.
        If DC.B.HasUplightOnTypeB Then
            If incr <= 0.5 Then
                MakeVerticalAnglesForC(CAngleTypes.Zeroto180atHalfDegree)
            Else
                MakeVerticalAnglesForC(CAngleTypes.Zerpto180Normal)
            End If

        Else
            If incr <= 0.5 Then
                MakeVerticalAnglesForC(CAngleTypes.Zeroto90atHalfDegree)
            Else
                MakeVerticalAnglesForC(CAngleTypes.Zeroto90Standard)
            End If
        End If

        Dim horincr As Single
        ' maxHor stays at 360 unless Quadrants(1) is set without both Quadrants(2) and
        ' Quadrants(3).
        horincr = 5 : maxHor = 360
        If incr <= 0.5 Then horincr = 2.0#
        If DC.B.Quadrants(2) And DC.B.Quadrants(3) Then
            maxHor = 360
        ElseIf DC.B.Quadrants(1) Then
            maxHor = 180
        End If

        ' The count includes both ends: 360/5+1 gives 73 angles from 0 to 360, 360/2+1 gives 181,
        ' and 180/5+1 gives 37.
        DC.C.HorizontalCount = CShort((maxHor / horincr) + 1)

        ReDim DC.C.Horizontals(DC.C.HorizontalCount - 1)

        ' values serves as a loop counter here and is reused below as the second output of
        ' GetCCoords_B; at the 5-degree step, index 3 becomes 15.
        For values = 0 To DC.C.HorizontalCount - 1
            DC.C.Horizontals(values) = values * horincr
        Next

        ' Rows are verticals and columns are horizontals; VerticalCount comes from
        ' MakeVerticalAnglesForC above, so that call must come first.
        ReDim DC.C.Candelas(DC.C.VerticalCount - 1, DC.C.HorizontalCount - 1)

        For vertIndex = 0 To DC.C.VerticalCount - 1
            For horIndex = 0 To DC.C.HorizontalCount - 1
                cX = System.Math.Abs(DC.C.Horizontals(horIndex))
                cY = System.Math.Abs(DC.C.Verticals(vertIndex))

                ' Each branch folds the C horizontal into 0-90 before calling GetCCoords_B, then
                ' restores the quadrant through signs. The second branch negates the first output,
                ' the third negates both outputs, and the fourth negates the second output.
                If cX >= 0 And cX <= 90 Then
                    '1st Quardant

                    Call GetCCoords_B(cY, cX, CXCoordinate, values)
                    DC.C.Candelas(vertIndex, horIndex) = DC.B.GetCAFromB(CXCoordinate, values)

                ElseIf cX > 90 And cX <= 180 Then
                    ' Mirrors about 90, so 120 becomes 60.
                    cX = 90 - (cX - 90)
                    Call GetCCoords_B(cY, cX, CXCoordinate, values)

                    '2nd  
                    CXCoordinate = -CXCoordinate
                    DC.C.Candelas(vertIndex, horIndex) = DC.B.GetCAFromB(CXCoordinate, values)

                ElseIf cX > 180 And cX <= 270 Then
                    ' This yields a negative value, for example 200 becomes -20. GetCCoords_B
                    ' treats it like 20 because cosine is even and Hb takes an absolute value.
                    cX = 180 - cX

                    Call GetCCoords_B(cY, cX, CXCoordinate, values)
                    CXCoordinate = -CXCoordinate
                    values = -values

                    '3rd              
                    DC.C.Candelas(vertIndex, horIndex) = DC.B.GetCAFromB(CXCoordinate, values)

                ElseIf cX > 270 Then
                    '4th Quadrant

                    cX = 270 - (cX - 90)
                    ' The line above maps 300 to 270-210 = 60 and 360 to 0.
                    Call GetCCoords_B(cY, cX, CXCoordinate, values)
                    values = -values

                    DC.C.Candelas(vertIndex, horIndex) = DC.B.GetCAFromB(CXCoordinate, values)

                End If
            Next

        Next

        Return bRetVal

    End Function

    ''' <summary>
    ''' Selects the vertical list built by MakeVerticalAnglesForC; the two coarse values pick fixed
    ''' lists and the half-degree values compute steps.
    ''' </summary>
    Public Enum CAngleTypes
        Zeroto90Standard = 0
        Zeroto90atHalfDegree = 1
        Zerpto180Normal = 2
        Zeroto180atHalfDegree = 3
    End Enum

    Public Enum CAngleTypes_Hor
        Standard = 0
        Small = 1
    End Enum

    ''' <summary>
    ''' Sets DC.C.VerticalCount and fills DC.C.Verticals in ascending order from 0; the caller must
    ''' run this before sizing DC.C.Candelas.
    ''' </summary>
    Private Sub MakeVerticalAnglesForC(ByRef index As CAngleTypes)
        Select Case index
            Case CAngleTypes.Zeroto90Standard
                Dim icounter As Integer
                Dim array() As Single = {0, 1.0, 2.5, 3, 5.0, 7.5, 10.0, 12.5, 15.0, 17.5, 20.0, 22.5, 25.0, 27.5, 30.0, 32.5, 35.0, 37.5, 40.0, 42.5, 45.0, 47.5, 50.0, 52.5, 55.0, 57.5, 60.0, 62.5, 65.0, 67.5, 70.0, 72.5, 75.0, 77.5, 80.0, 82.5, 85.0, 87.5, 90.0}
                DC.C.VerticalCount = array.Length

                ReDim DC.C.Verticals(DC.C.VerticalCount)
                For icounter = 0 To array.Length - 1
                    DC.C.Verticals(icounter) = array(icounter)
                Next

            Case CAngleTypes.Zerpto180Normal
                Dim icounter As Integer
                Dim array() As Single = {0, 1.0, 2.5, 5.0, 7.5, 10.0, 12.5, 15.0, 17.5, 20.0, 22.5, 25.0, 27.5, 30.0, 32.5, 35.0, 37.5, 40.0, 42.5, 45.0, 47.5, 50.0, 52.5, 55.0, 57.5, 60.0, 62.5, 65.0, 67.5, 70.0, 72.5, 75.0, 77.5, 80.0, 82.5, 85.0, 87.5, 90.0, 92.5, 95.0, 97.5, 100.0, 102.5, 105.0, 107.5, 110.0, 113.5, 115.0, 117.5, 120.0, 122.5, 125.0, 127.5, 130.0, 132.5, 135.0, 137.5, 140.0, 142.5, 145.0, 147.5, 150.0, 152.5, 155.0, 157.5, 160.0, 162.5, 165.0, 167.5, 170.0, 172.5, 175.0, 177.5, 180.0}
                DC.C.VerticalCount = array.Length
                ReDim DC.C.Verticals(DC.C.VerticalCount)
                For icounter = 0 To array.Length - 1
                    DC.C.Verticals(icounter) = array(icounter)
                Next

            Case CAngleTypes.Zeroto90atHalfDegree
                Dim incrmt As Single = 0.5
                Dim icounter As Int32
                ' 90/0.5+1 gives 181 angles: 0, 0.5, ..., 90.
                DC.C.VerticalCount = CShort(90 / incrmt + 1)
                ReDim DC.C.Verticals(DC.C.VerticalCount)
                For icounter = 0 To DC.C.VerticalCount - 1
                    DC.C.Verticals(icounter) = icounter * incrmt
                Next
                incrmt = incrmt
            Case CAngleTypes.Zeroto180atHalfDegree
                Dim incrmt As Single = 0.5
                Dim icounter As Int32
                ' 180/0.5+1 gives 361 angles up to 180.
                DC.C.VerticalCount = CShort(180 / incrmt + 1)
                ReDim DC.C.Verticals(DC.C.VerticalCount)
                For icounter = 0 To DC.C.VerticalCount - 1
                    DC.C.Verticals(icounter) = icounter * incrmt
                Next
                incrmt = incrmt

        End Select

    End Sub

    ''' <summary>
    ''' Takes the absolute difference of each adjacent pair of DC.B.Verticals, so the array may run
    ''' in either direction; for example, -90, -87.5, -85 gives 2.5. With fewer than two verticals
    ''' the result stays Single.MaxValue, which makes CovertBtoC pick the coarse grids.
    ''' </summary>
    Private Function GetMinVertIncrement_TypeB() As Single

        Dim vertIndex As Integer
        Dim Incr As Single
        Dim x, y As Single

        GetMinVertIncrement_TypeB = Single.MaxValue
        For vertIndex = 0 To DC.B.VerticalCount - 2
            y = DC.B.Verticals(vertIndex)
            x = DC.B.Verticals(vertIndex + 1)
            Incr = DC.B.Verticals(vertIndex + 1) - DC.B.Verticals(vertIndex)
            If y > x Then
                Incr = y - x
            Else
                Incr = x - y
            End If
            If Incr < GetMinVertIncrement_TypeB Then
                GetMinVertIncrement_TypeB = Incr
            End If
        Next
    End Function

    ''' <summary>
    ''' Converts the C vertical Vc and folded horizontal l (both in degrees; 57.29578 is degrees per
    ''' radian) into B angles returned ByRef in Vb and Hb. It builds unit-sphere components
    ''' cosAngle, Hc and value, then takes arctangents of their ratios. For example, Vc=45 and l=0
    ''' give Vb=45 and Hb=0, while Vc=45 and l=90 give Vb near 0 and Hb=45.
    ''' </summary>
    Private Sub GetCCoords_B(ByRef Vc As Single, ByRef l As Single, ByRef Vb As Single, ByRef Hb As Single)
        Dim Hc As Single
        Dim value As Single
        Dim cosAngle As Single

        ' This is the component along the polar axis; Vb uses its Abs so that verticals above 90
        ' give the same magnitude, and the mirror at the end of the method restores the side.
        cosAngle = Cos(Vc / 57.29578F)
        Hc = Sin(Vc / 57.29578F) * Cos(l / 57.29578F)
        value = (Sin(Vc / 57.29578F) * Sin(l / 57.29578F))

        ' Avoids dividing by zero when Vc is 0.
        If Hc = 0 Then
            Vb = 0
        Else
            Vb = Abs(cosAngle) / Hc
            Vb = Atan(Vb) * 57.29578F
            Vb = 90 - Vb
        End If

        If value = 0 Then
            Hb = 0
        Else
            ' This is the length of the point's projection off the value component; 90 minus the
            ' arctangent of its ratio to |value| gives Hb. For Vc=45 and l=90: sqrt(0.5)/0.707 =
            ' 1, atan gives 45, and 90-45 = 45.
            Hb = Math.Pow(Math.Pow(cosAngle, 2) + Math.Pow(Hc, 2), 0.5)
            Hb = System.Math.Abs(Hb / value) 'abs needed here in case Vc is > 90
            Hb = Atan(Hb) * 57.29578F

            Hb = 90 - Hb
        End If

        ' Atan only yields 0 to 90, so points past the horizontal (Vc > 90) are mirrored into 90 to
        ' 180.
        If Vc > 90 Then
            Vb = 180 - Vb
        End If
    End Sub

#End Region

#Region " convert C to B "

    '
    ' Conversion code from c to b. NOTE: if there is a question on which direction rotate CCW or CW, then always rotate
    ' in the direction which will keep the max value with the vertical highest in the array. Also, there is a rotation
    ' when front of lamp is special transformation NOT a spin (CCW or CW).
    '
    Public Function CovertCtoB() As Boolean
        ' Reset on every call so a flag from an earlier call cannot survive; it becomes True only
        ' after a flip.
        DC.B.UplightWasReversed = False


        'a number of objects have been pulled into webconversions.

        'FLIP all coords IF special positive coord where the uplight, has 180 degree
        If DC.C.HasDownlight = False Then
            ' Without downlight, conversion goes on only if the last C vertical is 180; otherwise
            ' the function leaves early with its default False result and the DC.B arrays
            ' untouched.
            If Not (DC.C.Verticals(DC.C.VerticalCount - 1) = 180) Then Exit Function
            If FlipC_Coords180aboutNadir() = False Then Exit Function
            ' Records the flip so the end of the function flips DC.C back; it also sends the angle
            ' choice below into the step-size scan.
            DC.B.UplightWasReversed = True
        End If

        Dim htrig As Single
        Dim VTrig As Single
        Dim CxH As Single
        Dim CyH As Single
        Dim cHorz As Integer
        Dim cVert As Integer

        '----------------------------------------GET ANGLES
        '
        If DC.B.UplightWasReversed = False AndAlso DC.C.LumensUpPercent > 0.01 Then
            ' The small-increment preset is used whenever there is more than 0.01 up-lumen
            ' percentage and no flip occurred.
            MakeAnglesForB(BAngleTypes.Zeroto90SmalllInc)
        Else
            ' The starting value of 10 caps the result. The scan stops after the first vertical
            ' above 30, so only the spacing near 0 matters: 0, 2.5, 5 gives 2.5 and the Standard
            ' preset, while 0, 1, 2 gives 1 and the small-increment preset.
            Dim incr As Single = 10
            Dim myvert As Integer
            For myvert = 0 To DC.C.VerticalCount - 2
                Dim vincr As Single
                vincr = DC.C.Verticals(myvert + 1) - DC.C.Verticals(myvert)
                If vincr < incr Then incr = vincr
                If DC.C.Verticals(myvert) > 30 Then Exit For
            Next
            If incr >= 2.5 Then
                MakeAnglesForB(BAngleTypes.Zeroto90Standard)
            Else
                MakeAnglesForB(BAngleTypes.Zeroto90SmalllInc)
            End If

        End If
        '-------------------------------------BUT IN B ANGLE
        '
        'calculate the coordinates
        'See code after next comment
        'if both, do not allow for angles differences.
        DC.B.HorizontalCount = intHAngleCount * 2 + 1
        ' Mirrored sizes: with the Standard preset, 36 gives 73 verticals running from 90 to -90.
        DC.B.VerticalCount = intVAngleCount * 2 + 1
        ReDim DC.B.Horizontals(0 To DC.B.HorizontalCount - 1)
        ReDim DC.B.Verticals(0 To DC.B.VerticalCount - 1)

        'get from array bttype from C
        ReDim DC.B.Candelas(0 To DC.B.VerticalCount - 1, 0 To DC.B.HorizontalCount - 1)

        'ASSUMPTION - uses the same values, for all horizontal angles
        'but is needed for the quadrant II - III 
        For cVert = 0 To intVAngleCount
            ' Indices 0..count receive 90 down to 0, and indices count..2count receive the negated
            ' reversed list, 0 down to -90. Index count is written twice, both times as 0.
            DC.B.Verticals(cVert) = sVerticals(cVert)
            DC.B.Verticals(intVAngleCount + cVert) = -sVerticals(intVAngleCount - cVert)
        Next

        'Now just do the horizontals for top half
        'ASSUMPTION!-all other horizontals, the same 
        For cHorz = 0 To intHAngleCount
            ' Indices 0..count run from -90 up to 0.
            DC.B.Horizontals(cHorz) = -sHorizontals(cHorz)  'these will be negative at this point
        Next

        For cHorz = 0 To intHAngleCount
            ' Indices count..2count run from 0 up to 90, so horizontals ascend from -90 to 90
            ' while verticals descend from 90 to -90.
            DC.B.Horizontals(intHAngleCount + cHorz) = sHorizontals(intHAngleCount - cHorz)
        Next

        'Now fix the angles in the first Quad, Angles are the same as in C.
        For cVert = 0 To intVAngleCount
            ' First block: rows with verticals 90 to 0 and columns with horizontals -90 to 0.
            ' Every block passes absolute angles, so GetCCoordsFromB always gets first-quadrant
            ' inputs. The DC.C.Quadrants flags then move its returned CxH into the quadrant that
            ' DC.C.GetCAFromC is asked for.
            For cHorz = 0 To intHAngleCount
                htrig = CSng(Abs(DC.B.Horizontals(cHorz)))
                VTrig = CSng(Abs(DC.B.Verticals(cVert)))

                GetCCoordsFromB(htrig, VTrig, CyH, CxH)

                'Need to map special C into central C and make it the same
                'as the other B Coords!
                If Not DC.C.Quadrants(3) Then

                    ' Test order sets priority. For CxH=30: Quadrants(0) keeps 30, otherwise
                    ' Quadrants(2) gives 210, otherwise Quadrants(1) gives 180-30 = 150; with none
                    ' set, 30 passes through.
                    If DC.C.Quadrants(0) Then
                        CxH = CxH
                    ElseIf DC.C.Quadrants(2) Then
                        CxH = CxH + 180
                    ElseIf DC.C.Quadrants(1) Then
                        CxH = 90 - CxH + 90
                    End If
                Else
                    ' Quadrants(3) outranks the others here; 90-CxH+270 is 360-CxH, so 30 becomes
                    ' 330.
                    CxH = 90 - CxH + 270
                End If

                DC.B.Candelas(cVert, cHorz) = DC.C.GetCAFromC(CyH, CxH)

            Next
        Next

        'Just as above fix the top half
        For cVert = intVAngleCount To intVAngleCount * 2
            For cHorz = 0 To intHAngleCount
                htrig = CSng(Abs(DC.B.Horizontals(cHorz)))
                VTrig = CSng(Abs(DC.B.Verticals(cVert)))
                GetCCoordsFromB(htrig, VTrig, CyH, CxH)


                If Not DC.C.Quadrants(2) Then
                    If DC.C.Quadrants(1) Then
                        CxH = 90 - CxH + 90
                    ElseIf DC.C.Quadrants(3) Then
                        CxH = (90 - CxH) + 270
                    End If
                Else
                    CxH = CxH + 180
                End If

                DC.B.Candelas(cVert, cHorz) = DC.C.GetCAFromC(CyH, CxH)

            Next
        Next

        ' Third block: upper rows and right columns (horizontals 0 to 90). Column count is shared
        ' with the first block and is overwritten; only Quadrants(1) without Quadrants(0) changes
        ' CxH, to 180-CxH.
        For cVert = 0 To intVAngleCount
            For cHorz = intHAngleCount To intHAngleCount * 2
                htrig = CSng(Abs(DC.B.Horizontals(cHorz)))
                VTrig = CSng(Abs(DC.B.Verticals(cVert)))

                GetCCoordsFromB(htrig, VTrig, CyH, CxH)

                If Not DC.C.Quadrants(0) Then
                    If DC.C.Quadrants(1) Then
                        CxH = 90 - CxH + 90
                    End If
                End If
                DC.B.Candelas(cVert, cHorz) = DC.C.GetCAFromC(CyH, CxH)
            Next
        Next

        ' Starts at count+1, so the vertical-0 row keeps the third block's values; Quadrants(1)
        ' mirrors CxH to 180-CxH, and otherwise CxH is unchanged.
        For cVert = intVAngleCount + 1 To intVAngleCount * 2
            For cHorz = intHAngleCount To intHAngleCount * 2
                htrig = CSng(Abs(DC.B.Horizontals(cHorz)))
                VTrig = CSng(Abs(DC.B.Verticals(cVert)))

                GetCCoordsFromB(htrig, VTrig, CyH, CxH)

                If Not DC.C.Quadrants(1) Then
                    If DC.C.Quadrants(0) Then
                        CxH = CxH
                    End If
                Else
                    CxH = 90 - CxH + 90
                End If
                DC.B.Candelas(cVert, cHorz) = DC.C.GetCAFromC(CyH, CxH)

            Next
        Next

        'AT this point, we need to flip everything (vertically) about the 
        'horizontal axis.
        Dim TmpA(DC.B.VerticalCount, DC.B.HorizontalCount) As Single
        ' Reverses each row's column order, which mirrors about horizontal 0 because the
        ' horizontals run symmetrically from -90 to 90; with 73 columns, new column 0 takes old
        ' column 72. A temporary array is needed because an in-place swap would overwrite values
        ' not yet read.
        For cVert = 0 To DC.B.VerticalCount - 1
            For cHorz = 0 To DC.B.HorizontalCount - 1
                TmpA(cVert, cHorz) = DC.B.Candelas(cVert, DC.B.HorizontalCount - 1 - cHorz)
            Next
        Next

        ' Copies back into the existing DC.B.Candelas so its dimensions stay as sized above; TmpA
        ' is one larger in each direction and its extra slots are ignored.
        For cVert = 0 To DC.B.VerticalCount - 1
            For cHorz = 0 To DC.B.HorizontalCount - 1
                DC.B.Candelas(cVert, cHorz) = TmpA(cVert, cHorz)
            Next
        Next

        'FLIP the C coords back
        If DC.B.UplightWasReversed = True Then FlipC_Coords180aboutNadir()

        ' Reached only after the early exits are passed, so a True result means DC.B was fully
        ' rebuilt.
        Return True
    End Function

    ''' <summary>
    ''' Preset selector for MakeAnglesForB; CovertCtoB only ever chooses Zeroto90Standard or
    ''' Zeroto90SmalllInc.
    ''' </summary>
    Public Enum BAngleTypes
        Zeroto90Standard = 0
        Zeroto90SmalllInc = 1
        Zeroto180SmallInc = 2
        Zeroto180at1Degree = 3
        Zeroto180at2Degree = 4
        Zeroto180atHalfDegree = 5
    End Enum

    ''' <summary>
    ''' Every case sets intVAngleCount and intHAngleCount, then writes the two private arrays from
    ''' the largest angle at index 0 down to 0 at the last index. CovertCtoB relies on that order
    ''' when it mirrors them.
    ''' </summary>
    Private Sub MakeAnglesForB(ByRef index As BAngleTypes)
        'Takes the number of defined horMinusVert angles and the types and turns into the definitive
        'values for the Verticals and horizontal arrays. It also resets the HorizontalCount and 
        'VerticalCOunt global variables
        Dim iloop As Integer

        'Here we start at the top (180, 90 except for case 5.) and we want the arrays to begin
        'with 90 or 180?
        Select Case index
            ' Produces 43 unevenly spaced verticals, finer near 0, and copies them into the
            ' horizontals.
            Case BAngleTypes.Zeroto90SmalllInc
                Dim icounter As Integer

                'Verticals
                'Incr = 1
                intVAngleCount = 42
                intHAngleCount = intVAngleCount

                ReDim sVerticals(intVAngleCount)

                ReDim sHorizontals(intHAngleCount)
                sVerticals(42) = 0
                sVerticals(41) = 1
                sVerticals(40) = 2
                sVerticals(39) = 2.5
                sVerticals(38) = 3.5
                sVerticals(37) = 4
                sVerticals(36) = 5

                sVerticals(35) = 7.5
                sVerticals(34) = 10
                sVerticals(33) = 12.5
                sVerticals(32) = 15
                sVerticals(31) = 16
                sVerticals(30) = 17.5
                sVerticals(29) = 19.5
                sVerticals(28) = 20
                sVerticals(27) = 22.5

                sVerticals(26) = 25
                sVerticals(25) = 27.5
                sVerticals(24) = 30
                sVerticals(23) = 32.5
                sVerticals(22) = 35
                sVerticals(21) = 37.5
                sVerticals(20) = 40
                sVerticals(19) = 42.5
                sVerticals(18) = 45
                sVerticals(17) = 47.5

                sVerticals(16) = 50
                sVerticals(15) = 52.5
                sVerticals(14) = 55
                sVerticals(13) = 57.5
                sVerticals(12) = 60
                sVerticals(11) = 62.5
                sVerticals(10) = 65
                sVerticals(9) = 67.5
                sVerticals(8) = 70
                sVerticals(7) = 72.5
                sVerticals(6) = 75
                sVerticals(5) = 77.5
                sVerticals(4) = 80
                sVerticals(3) = 82.5
                sVerticals(2) = 85
                sVerticals(1) = 87.5
                sVerticals(0) = 90


                For icounter = 0 To intHAngleCount
                    sHorizontals(icounter) = sVerticals(icounter)
                Next

            Case BAngleTypes.Zeroto90Standard
                Dim icounter As Integer
                ' 3*CInt(12) = 36, giving 37 entries at 2.5-degree steps from 90 down to 0.
                intVAngleCount = 3 * CInt((90 / 7.5))
                intHAngleCount = CInt(intVAngleCount)
                ReDim sVerticals(intVAngleCount)
                ReDim sHorizontals(intHAngleCount)
                sVerticals(36) = 0
                sVerticals(35) = 2.5
                sVerticals(34) = 5
                sVerticals(33) = 7.5
                sVerticals(32) = 10
                sVerticals(31) = 12.5
                sVerticals(30) = 15
                sVerticals(29) = 17.5
                sVerticals(28) = 20
                sVerticals(27) = 22.5
                sVerticals(26) = 25
                sVerticals(25) = 27.5
                sVerticals(24) = 30
                sVerticals(23) = 32.5
                sVerticals(22) = 35
                sVerticals(21) = 37.5
                sVerticals(20) = 40
                sVerticals(19) = 42.5
                sVerticals(18) = 45
                sVerticals(17) = 47.5

                sVerticals(16) = 50
                sVerticals(15) = 52.5
                sVerticals(14) = 55
                sVerticals(13) = 57.5
                sVerticals(12) = 60
                sVerticals(11) = 62.5
                sVerticals(10) = 65
                sVerticals(9) = 67.5
                sVerticals(8) = 70
                sVerticals(7) = 72.5
                sVerticals(6) = 75
                sVerticals(5) = 77.5
                sVerticals(4) = 80
                sVerticals(3) = 82.5
                sVerticals(2) = 85
                sVerticals(1) = 87.5
                sVerticals(0) = 90

                ' Makes the horizontal set identical to the vertical set.
                For icounter = 0 To intHAngleCount
                    sHorizontals(icounter) = sVerticals(icounter)
                Next

            Case BAngleTypes.Zeroto180SmallInc

                Dim horicnt As Integer
                ' 80 gives 81 entries from 180 down to 0, packed densely around 90.
                intVAngleCount = 16 * 5

                ReDim sVerticals(intVAngleCount)

                sVerticals(80) = 0
                sVerticals(79) = 2.5
                sVerticals(78) = 5
                sVerticals(77) = 7.5
                sVerticals(76) = 10
                sVerticals(75) = 12.5
                sVerticals(74) = 15
                sVerticals(73) = 16
                sVerticals(72) = 17.5
                sVerticals(71) = 19.5
                sVerticals(70) = 20
                sVerticals(69) = 22.5
                sVerticals(68) = 25
                sVerticals(67) = 27.5
                sVerticals(66) = 30
                sVerticals(65) = 32.5
                sVerticals(64) = 35
                sVerticals(63) = 37.5
                sVerticals(62) = 40
                sVerticals(61) = 42.5
                sVerticals(60) = 45
                sVerticals(59) = 47.5

                sVerticals(58) = 50
                sVerticals(57) = 52.5
                sVerticals(56) = 55
                sVerticals(55) = 57.5
                sVerticals(54) = 60
                sVerticals(53) = 62.5
                sVerticals(52) = 65
                sVerticals(51) = 67.5
                sVerticals(50) = 70
                sVerticals(49) = 72.5
                sVerticals(48) = 75
                sVerticals(47) = 77.5

                sVerticals(46) = 80
                sVerticals(45) = 81
                sVerticals(44) = 82
                sVerticals(43) = 83
                sVerticals(42) = 84
                sVerticals(41) = 84.5
                sVerticals(40) = 85
                sVerticals(39) = 85.5
                sVerticals(38) = 86
                sVerticals(37) = 86.5

                sVerticals(36) = 87
                sVerticals(35) = 87.5
                sVerticals(35) = 88
                sVerticals(34) = 88.5
                sVerticals(33) = 89
                sVerticals(32) = 89.5

                sVerticals(31) = 90
                sVerticals(30) = 90.5
                sVerticals(29) = 91
                sVerticals(28) = 91.5
                sVerticals(27) = 92
                sVerticals(26) = 92.5
                sVerticals(25) = 93
                sVerticals(24) = 93.5
                sVerticals(23) = 94
                sVerticals(22) = 94.5
                sVerticals(21) = 95

                sVerticals(20) = 95.5
                sVerticals(19) = 96
                sVerticals(18) = 97
                sVerticals(17) = 98
                sVerticals(16) = 99
                sVerticals(15) = 101
                sVerticals(14) = 103
                sVerticals(13) = 105
                sVerticals(12) = 107
                sVerticals(11) = 109.5
                sVerticals(10) = 112.5


                sVerticals(9) = 119
                sVerticals(8) = 123
                sVerticals(7) = 127.5
                sVerticals(6) = 132.5
                sVerticals(5) = 137.5

                sVerticals(4) = 145

                sVerticals(3) = 155
                sVerticals(2) = 165
                sVerticals(1) = 175
                sVerticals(0) = 180
                'Now we have horizontal angles
                horicnt = 0

                ' sVerticals(31) is 90 and sVerticals(80) is 0, so the 50 entries copied by the
                ' loop below fill indices 0 to 49 from 90 down to 0.
                intHAngleCount = 49 '31 * 2 - 1

                ReDim sHorizontals(intHAngleCount)

                For iloop = 31 To 80
                    sHorizontals(horicnt) = sVerticals(iloop)

                    horicnt += 1
                Next


            Case BAngleTypes.Zeroto180at1Degree

                Dim incr As Integer
                incr = 1
                ' 180/1 gives 181 verticals from 180 to 0; the horizontals get half the count, 91
                ' entries from 90 to 0.
                intVAngleCount = CInt(180 / incr)
                ReDim sVerticals(intVAngleCount)

                For iloop = 0 To intVAngleCount
                    sVerticals(iloop) = (180 - (iloop * incr))
                Next

                'now for the horizonals
                intHAngleCount = CInt(intVAngleCount / 2)

                ReDim sHorizontals(intHAngleCount)

                For iloop = 0 To intHAngleCount
                    sHorizontals(iloop) = (90 - (iloop * incr))
                Next

            Case BAngleTypes.Zeroto180atHalfDegree
                Dim incr As Single
                incr = 0.5
                ' 180/0.5 = 360 gives 361 verticals from 180 down to 0; intHAngleCount of 180
                ' gives 181 horizontals from 90 down to 0 in 0.5 steps.
                intVAngleCount = CInt(180 / incr)
                ReDim sVerticals(intVAngleCount)


                For iloop = 0 To intVAngleCount
                    sVerticals(iloop) = (180 - (iloop * incr))
                Next


                'no for the horizonals
                intHAngleCount = CInt(intVAngleCount / 2)
                ReDim sHorizontals(intHAngleCount)

                For iloop = 0 To intHAngleCount
                    sHorizontals(iloop) = (90 - (iloop * incr))
                Next

        End Select

    End Sub

    ''' <summary>
    ''' Turns the DC.C vertical axis end over end by mapping each new vertical to 180 minus the
    ''' mirrored old one and reversing the candela rows. Verticals 90, 135, 180 become 0, 45, 90,
    ''' and a second call restores 90, 135, 180, which is how CovertCtoB undoes its flip.
    ''' Horizontals in DC.C are left as they were.
    ''' </summary>
    Public Function FlipC_Coords180aboutNadir() As Boolean

        Dim cVert As Integer
        Dim cHorz As Integer

        'array, for temp use.
        Dim tmpResults(1, 1) As Single
        Dim oldhors(1) As Single

        Dim hCount As Short
        Dim oldverts(1) As Single

        hCount = DC.C.HorizontalCount
        ReDim oldhors(hCount - 1)
        Dim vCount As Short
        For cHorz = 0 To hCount - 1
            oldhors(cHorz) = DC.C.Horizontals(cHorz)
        Next
        'Next do the same with verticals
        vCount = DC.C.VerticalCount
        ReDim oldverts(vCount - 1)
        For cVert = 0 To vCount - 1
            ' Reading from the end keeps the result ascending when the input ascends.
            oldverts(cVert) = 180 - DC.C.Verticals(DC.C.VerticalCount - 1 - cVert)
        Next
        'Get the new verts
        ReDim tmpResults(vCount - 1, hCount - 1)

        'Get the old candelas in flipped format
        For cHorz = 0 To hCount - 1
            For cVert = 0 To vCount - 1
                ' Rows are gathered into a temporary array first because writing them in place
                ' would overwrite rows still to be read.
                tmpResults(cVert, cHorz) = DC.C.Candelas(vCount - cVert - 1, cHorz)
            Next
        Next

        For cVert = 0 To vCount - 1
            DC.C.Verticals(cVert) = CSng(oldverts(cVert))
        Next

        'Lastly, assign the candelas() object values
        For cHorz = 0 To hCount - 1
            For cVert = 0 To vCount - 1
                DC.C.Candelas(cVert, cHorz) = tmpResults(cVert, cHorz)
            Next
        Next
        ' Returns True once the verticals and candelas have both been rewritten.
        Return True

    End Function

#End Region

#End Region

End Class
