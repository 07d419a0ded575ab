''' <summary>
''' Edits a luminaire candela table stored on a shared DataClass: horizontal angles lhorA (lHorNum
''' of them), vertical angles lVertA (lVertNum of them) and a grid lData indexed (vertical,
''' horizontal). Most public operations copy DC's counts and arrays into locals, build or change a
''' table, and pass it to CopyToDataClass, which reallocates DC's arrays, copies the data in and
''' usually calls DC.InvalidateCalculations. Tilt and Rotate first call CreateFullSphereOfData to
''' widen the table to a full sphere. They then resample it, Tilt with bilinear interpolation at
''' rotated angles and Rotate with a periodic cubic spline along each vertical row. The zero-out,
''' scaling, rounding and single-value edits instead write DC.lData in place and do not invalidate
''' anything. Many operations require the horizontal set to end at 360, 180 or 90 and throw
''' otherwise, so the order of calls matters.
''' </summary>
Public Class WebTransorms
    ''' <summary>
    ''' Every method reads and replaces this object's lHorNum, lVertNum, lhorA, lVertA and lData, so
    ''' operations on one instance affect each other.
    ''' </summary>
    Private DC As DataClass

    ''' <summary>
    ''' All later operations act on the DataClass passed here; no arrays are copied at construction.
    ''' </summary>
    Sub New(ByVal Data As DataClass)
        DC = Data
    End Sub


    ''' <summary>
    ''' Swaps each horizontal column i with column lHorNum-1-i, for i below the index DC.C reports
    ''' for 180. This reflects the table across the 0/180 plane. For example, with horizontals
    ''' 0,90,180,270,360 and a reported index of 2, columns 0↔360 and 90↔270 are swapped and 180
    ''' stays in place.
    ''' </summary>
    Public Sub FlipPhotometry()
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim lData(,) As Single = DC.lData

        ' Pairing column i with lHorNum-1-i only mirrors about 180 when the set spans 0..360, so
        ' any other ending is rejected before anything is changed.
        If lhorA(lHorNum - 1) <> 360 Then
            Throw New Exception("Horizontal angle set must end with '360'.")
        End If

        Dim i As Integer
        Dim j As Integer
        Dim LCD(,) As Single
        ' lData is the same array object as DC.lData, so the swap reads both partners from this
        ' snapshot; each write then uses pre-flip values even though the partner column was
        ' already overwritten.
        ReDim LCD(DC.lVertNum - 1, DC.lHorNum - 1)
        For i = 0 To DC.lHorNum - 1 'copy into 'LCD' as local work placeholder
            For j = 0 To DC.lVertNum - 1
                LCD(j, i) = DC.lData(j, i)
            Next
        Next

        'OK, lets flip the work from LCD back onto the data.
        Dim CdLeft, CdRight As Single
        For i = 0 To DC.C.GetHorizontalIndex(180) - 1
            Dim angleLeft As Single = DC.lhorA(i)
            Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

            For j = 0 To lVertNum - 1
                CdLeft = LCD(j, i)
                CdRight = LCD(j, lHorNum - 1 - i)

                ' Both columns of a pair are written from LCD, which makes the swap symmetric.
                ' Running the flip twice restores the original table.
                lData(j, lHorNum - 1 - i) = CdLeft
                lData(j, i) = CdRight
            Next
        Next i

        ' Passing DC's own arrays is allowed because CopyToDataClass ReDims DC's fields to new
        ' arrays before reading its parameters, which still point at the old arrays.
        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, lData, True)
    End Sub

    ''' <summary>
    ''' Makes the table symmetric about the 0/180 plane by copying one side over the other.
    ''' RightToLeft overwrites the columns below 180 with their mirror partners; LeftToRight
    ''' overwrites the columns above 180. Column pairing is i with lHorNum-1-i, up to the index DC.C
    ''' reports for 180.
    ''' </summary>
    Public Sub MirrorPhotometry(ByVal Symmetry As MirrorTypes)
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        ' These locals refer to DC's own arrays, so the column writes in the cases below change
        ' DC.lData directly; the final CopyToDataClass then reallocates and invalidates
        ' calculations.
        Dim lData(,) As Single = DC.lData

        Dim i As Integer
        Dim j As Integer
        Select Case Symmetry
            Case MirrorTypes.RightToLeft
                If lhorA(lHorNum - 1) <> 360 Then
                    Throw New Exception("Horizontal angle set must end with '360'.")
                End If
                Dim CdLeft, CdRight, CdCenter As Single
                ' Only indices below the reported 180 index are visited, so the 180 column itself
                ' is never changed; each visited left column gets its mirrored right column.
                For i = 0 To DC.C.GetHorizontalIndex(180) - 1
                    Dim angleLeft As Single = DC.lhorA(i)
                    Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

                    For j = 0 To lVertNum - 1
                        CdLeft = lData(j, i)
                        CdRight = lData(j, lHorNum - 1 - i)

                        CdCenter = (CdLeft + CdRight) / 2

                        ' A left column is replaced by its partner at 360 minus its angle,
                        ' assuming the set is symmetric about 180; for example, 90 receives 270's
                        ' values.
                        lData(j, i) = CdRight
                    Next
                Next i

            Case MirrorTypes.LeftToRight
                If lhorA(lHorNum - 1) <> 360 Then
                    Throw New Exception("Horizontal angle set must end with '360'.")
                End If
                Dim CdLeft, CdRight, CdCenter As Single
                For i = 0 To DC.C.GetHorizontalIndex(180) - 1
                    Dim angleLeft As Single = DC.lhorA(i)
                    Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

                    For j = 0 To lVertNum - 1
                        CdLeft = lData(j, i)
                        CdRight = lData(j, lHorNum - 1 - i)

                        CdCenter = (CdLeft + CdRight) / 2

                        ' A right column is replaced by its left partner, so 270 receives 90's
                        ' values and 360 receives 0's.
                        lData(j, lHorNum - 1 - i) = CdLeft
                    Next
                Next i

            ' An unrecognised symmetry value returns without copying or invalidating, leaving DC
            ' unchanged.
            Case Else
                Exit Sub
        End Select


        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, lData, True)
    End Sub

    ''' <summary>
    ''' Swaps column i with column lHorNum-1-i, starting at i = 1 so the first and last columns (0
    ''' and 360) keep their values. The swap is done into a new grid and committed without
    ''' invalidating calculations. It does nothing unless there are at least two horizontals and the
    ''' last one is 360.
    ''' </summary>
    Public Sub MirrorCdTableFor1991()
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim lData(,) As Single = DC.lData

        If lHorNum <= 1 Then Exit Sub

        ' Allocating a fresh lData breaks the link with DC.lData, so the swaps below can read
        ' originals from DC.lData while writing into this copy.
        ReDim lData(lVertNum - 1, lHorNum - 1)

        Dim i As Integer
        Dim j As Integer
        For i = 0 To DC.lHorNum - 1 'copy into 'lData' as local work placeholder
            For j = 0 To DC.lVertNum - 1
                lData(j, i) = DC.lData(j, i)
            Next
        Next

        'OK, lets mirror the work.
        If lhorA(lHorNum - 1) = 360 Then
            Dim Cd1, Cd2 As Single
            ' The upper bound comes from DC.GetHorizontalIndex(180), not from this class's
            ' GetHorizontalIndex, and the loop skips i = 0.
            For i = 1 To DC.GetHorizontalIndex(180) - 1
                Dim angleLeft As Single = DC.lhorA(i)
                Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

                For j = 0 To lVertNum - 1
                    Cd1 = DC.lData(j, i)
                    Cd2 = DC.lData(j, lHorNum - 1 - i)

                    ' Both values come from the untouched DC.lData, so each pair is a true
                    ' exchange; with 0,90,180,270,360 the 90 and 270 columns trade places.
                    lData(j, i) = Cd2
                    lData(j, lHorNum - 1 - i) = Cd1
                Next
            Next i

            ' InvalidateCalcs is False here, so cached results on DC survive this swap, unlike the
            ' other mirror operations.
            CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, lData, False)

        End If
    End Sub

    ''' <summary>
    ''' Linear scan for an exact floating-point match in DC.lhorA. It returns the first matching
    ''' index, or -1 when the angle is absent; 89.999 will not match 90.
    ''' </summary>
    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        For i As Integer = 0 To DC.lHorNum - 1
            If DC.lhorA(i) = Angle Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Reduces the table to a symmetric subset. Axial averages all horizontals into one column.
    ''' Bilateral averages each pair about 180 and keeps 0..180. Quadrilateral does Bilateral and
    ''' then averages each pair about 90, keeping 0..90. Asymmetric recommits the table unchanged
    ''' with invalidation. Any other value exits without committing.
    ''' </summary>
    Public Sub CreateSymmetry(ByVal Symmetry As SymmetryTypes)
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim lData(,) As Single = DC.lData

        Dim i As Integer
        Dim j As Integer
        Select Case Symmetry
            Case SymmetryTypes.Axial
                Dim average As Single
                ' Each vertical row is collapsed independently: all lHorNum columns, including
                ' both 0 and 360 when present, are summed and divided by the count.
                For j = 0 To lVertNum - 1
                    average = 0
                    For i = 0 To lHorNum - 1
                        average = lData(j, i) + average
                    Next
                    ' For example, a row of 100, 200, 300 gives 600 / 3 = 200, stored in column 0
                    ' of the shared array.
                    lData(j, 0) = average / lHorNum
                Next

                'unit is now axially symmetric.  Move into the datatable
                lHorNum = 1
                ' With lHorNum set to 1, CopyToDataClass copies only column 0, so the averaged
                ' values become the whole table at horizontal 0.
                ReDim lhorA(0)
                lhorA(0) = 0

            Case SymmetryTypes.Quadrilateral
                ' Any exception from the Bilateral pass is discarded, so data that already ends at
                ' 180 goes straight to the 180 check below instead of failing on the 360 check.
                Try
                    CreateSymmetry(SymmetryTypes.Bilateral)
                Catch ex As Exception

                End Try

                ' The recursive call replaced DC's arrays, so the locals are reloaded to see the
                ' bilateral result and its shorter horizontal set.
                lHorNum = DC.lHorNum
                lVertNum = DC.lVertNum
                lhorA = DC.lhorA
                lData = DC.lData

                If lhorA(lHorNum - 1) <> 180 Then
                    Throw New Exception("Horizontal angle set must end with '180'.")
                End If

                Dim average As Single
                Dim Cd1, Cd2 As Single
                ' The averaging pairs column i with lHorNum-1-i for i from 1 to below the index
                ' DC.C reports for 90. In a 0..180 set this pairs angles mirrored about 90, for
                ' example 45 with 135.
                Dim x90 As Single = DC.C.GetHorizontalIndex(90)
                For i = 1 To x90 - 1
                    For j = 0 To lVertNum - 1
                        Cd1 = lData(j, i)
                        Cd2 = lData(j, lHorNum - 1 - i)

                        average = (Cd1 + Cd2) / 2

                        ' Only the lower member of each pair receives the average; the upper half
                        ' is discarded by the count change below.
                        lData(j, i) = average
                    Next
                Next i

                ' Keeping x90 + 1 columns retains 0 through 90. The new angle values are taken by
                ' index from DC.C.Horizontals, not from DC.lhorA.
                lHorNum = x90 + 1
                ReDim lhorA(lHorNum)
                For i = 0 To lHorNum

                    lhorA(i) = DC.C.Horizontals(i)
                Next i

            Case SymmetryTypes.Bilateral
                ' Bilateral pairing about 180 needs a 0..360 set; other sets throw here.
                ' Quadrilateral catches this throw.
                If lhorA(lHorNum - 1) <> 360 Then
                    Throw New Exception("Horizontal angle set must end with '360'.")
                End If

                Dim average As Single
                Dim Cd1, Cd2 As Single
                Dim x180 As Single = DC.C.GetHorizontalIndex(180)
                ' Example: horizontals 0,90,180,270,360 and a reported 180 index of 2 give i = 1
                ' only, so column 1 becomes (Cd@90 + Cd@270) / 2. Columns 0 and 180 keep their
                ' values.
                For i = 1 To x180 - 1
                    Dim angleLeft As Single = DC.lhorA(i)
                    Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

                    For j = 0 To lVertNum - 1
                        Cd1 = lData(j, i)
                        Cd2 = lData(j, lHorNum - 1 - i)

                        average = (Cd1 + Cd2) / 2

                        lData(j, i) = average
                    Next
                Next i

                ' x180 + 1 columns keep 0 through 180, angles again read by index from
                ' DC.C.Horizontals.
                lHorNum = x180 + 1
                ReDim lhorA(lHorNum)
                For i = 0 To lHorNum

                    lhorA(i) = DC.C.Horizontals(i)
                Next i
            ' Asymmetric has no body, so control reaches CopyToDataClass and the table is
            ' recommitted unchanged with calculations invalidated.
            Case SymmetryTypes.Asymmetric
            Case Else
                Exit Sub
        End Select

        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, lData, True)
    End Sub

    ''' <summary>
    ''' Averages columns for data whose horizontal set ends at 90. Column i is paired with
    ''' lHorNum-1-i for i from 1 up to the index DC.B reports for 0, and the average is written to
    ''' both, so the table keeps its size and angle list.
    ''' </summary>
    Public Sub CreateSymmetry_TypeB(ByVal Symmetry As SymmetryTypes)
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim lData(,) As Single = DC.lData

        Dim i As Integer
        Dim j As Integer
        Select Case Symmetry
            Case SymmetryTypes.Quadrilateral
                'First, bilateral for symmetry lines at 0 and 90
                CreateSymmetry_TypeB(SymmetryTypes.Bilateral)

                ' The locals were captured before the recursive call, which averaged that same
                ' array in place before swapping DC's arrays. The checks and averaging below
                ' therefore work on the already-averaged data.
                If lhorA(lHorNum - 1) <> 90 Then
                    Throw New Exception("Horizontal angle set must end with '180'.")
                End If

                Dim average As Single
                Dim Cd1, Cd2 As Single
                ' The pairing and bounds match the Bilateral case, so the second pass runs over
                ' the same pairs on the averaged data.
                For i = 1 To DC.B.GetHorizontalIndex(0) - 1
                    For j = 0 To lVertNum - 1
                        Cd1 = lData(j, i)
                        Cd2 = lData(j, lHorNum - 1 - i)

                        average = (Cd1 + Cd2) / 2

                        lData(j, i) = average
                        ' Writing the average to both members keeps both sides of the set, unlike
                        ' CreateSymmetry, which drops the upper half.
                        lData(j, lHorNum - 1 - i) = average
                    Next
                Next i

            Case SymmetryTypes.Bilateral
                If lhorA(lHorNum - 1) <> 90 Then
                    Throw New Exception("Horizontal angle set must end with '90'.")
                End If

                Dim average As Single
                Dim Cd1, Cd2 As Single
                ' For example, horizontals -90,-45,0,45,90 with a reported 0 index of 2 give i =
                ' 1, so -45 and 45 both become their average. The loop starts at 1, so the -90 and
                ' 90 columns keep their values.
                For i = 1 To DC.B.GetHorizontalIndex(0) - 1
                    Dim angleLeft As Single = DC.lhorA(i)
                    Dim angleRight As Single = DC.lhorA(lHorNum - 1 - i)

                    For j = 0 To lVertNum - 1
                        Cd1 = lData(j, i)
                        Cd2 = lData(j, lHorNum - 1 - i)

                        average = (Cd1 + Cd2) / 2

                        lData(j, i) = average
                        lData(j, lHorNum - 1 - i) = average
                    Next
                Next i

            ' As in CreateSymmetry, Asymmetric recommits the unchanged table with invalidation,
            ' while unknown values exit without committing.
            Case SymmetryTypes.Asymmetric
            Case Else
                Exit Sub
        End Select

        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, lData, True)
    End Sub

    ''' <summary>
    ''' Commits a table to DC. It sets the counts, allocates new DC arrays of exactly that size, and
    ''' copies the first lHorNum angles, the first lVertNum angles and the lVertNum×lHorNum block of
    ''' data. Source arrays may be larger, as many callers allocate one extra row or column, and the
    ''' extra elements are ignored. Smaller sources make the copy throw an index error.
    ''' </summary>
    Public Sub CopyToDataClass(ByVal lHorNum As Integer, ByVal lVertNum As Single, ByVal lVertA() As Single, ByVal lHorA() As Single, ByVal lData(,) As Single, Optional ByVal InvalidateCalcs As Boolean = True)
        'Copy w/e to dataclass arrays
        DC.lHorNum = lHorNum
        ' ReDim without Preserve gives DC.lhorA a new array, so a lHorA argument that was DC's own
        ' array is still readable for the copy.
        ReDim DC.lhorA(DC.lHorNum - 1)
        For i As Integer = 0 To DC.lHorNum - 1
            DC.lhorA(i) = lHorA(i)
        Next
        DC.lVertNum = lVertNum
        ReDim DC.lVertA(DC.lVertNum - 1)
        For j As Integer = 0 To DC.lVertNum - 1
            DC.lVertA(j) = lVertA(j)
        Next
        ' The grid is rebuilt at the new size before the copy, so DC.lData never keeps stale
        ' dimensions from an earlier shape.
        ReDim DC.lData(DC.lVertNum - 1, DC.lHorNum - 1)
        For i As Integer = 0 To DC.lHorNum - 1
            For j As Integer = 0 To DC.lVertNum - 1
                DC.lData(j, i) = lData(j, i)
            Next
        Next

        ' Defaults to True; only MirrorCdTableFor1991 passes False and so skips
        ' DC.InvalidateCalculations.
        If InvalidateCalcs Then
            DC.InvalidateCalculations()
        End If

    End Sub

    ''' <summary>
    ''' Tilts the distribution about the horizontal axis through 0/180. It widens the table to a
    ''' full sphere and computes, for every grid point, the horizontal and vertical angles the point
    ''' came from under the tilt. It then fills the grid by interpolating the pre-tilt table at
    ''' those angles, so the angle lists stay the same and only candela values change.
    ''' </summary>
    Public Sub Tilt(ByVal angle As Single)
        ' Values above 359 or below -359 are rejected; anything in that range, negative tilts
        ' included, is used as given.
        If angle > 359 Then
            Throw New Exception("Tilt must be less than 360 deg")
        ElseIf angle < -359 Then
            Throw New Exception("Tilt must be greater than -360 deg")
        End If
        Dim L_X As Single = angle
        Dim NoMirror As Boolean = False

        ' A single-column table is axially symmetric; this flag lets a 180-degree tilt be
        ' collapsed back to one column at the end.
        If DC.lHorNum = 1 Then
            NoMirror = True 'Axially symmetric luminaire.  Must re-symm.
        End If


        ' Expansion runs first because the resampling reads the whole sphere; an input with
        ' verticals ending at 90 gets the 90–180 rows added with zero candela.
        CreateFullSphereOfData(True)


        ' The sign is inverted so the loop computes where each output direction came from, not
        ' where input directions go; then degrees become radians.
        angle *= -1
        angle = angle * Pi / 180        'Convert to radians

        Dim Zns As Long
        Dim Ang As Long
        Dim X As Single, Y As Single, Z As Single
        Dim SPHFIA0 As Single
        Dim radius As Single
        Dim theta As Single
        Dim cA0 As Single

        Dim cFIA0 As Single
        Dim cSA0 As Single

        Dim SA0 As Single
        ' Dim runs at this point, after CreateFullSphereOfData, so the arrays use the expanded
        ' counts; the extra row and column from the upper bounds are never read.
        Dim xf_NewHzAngle(DC.lVertNum, DC.lHorNum) As Single
        Dim xf_NewVtAngle(DC.lVertNum, DC.lHorNum) As Single
        Dim xf_NewCandela(DC.lVertNum, DC.lHorNum) As Single
        Dim I_Flip As Integer
        Dim cp As modGlobal.type_3D

        For Ang = 0 To DC.lHorNum - 1
            cA0 = DC.lhorA(Ang) * Pi / 180

            For Zns = 0 To DC.lVertNum - 1
                '*******************************************************************
                'Calc cartesal of conventional
                SPHFIA0 = Pi - DC.lVertA(Zns) * Pi / 180

                ' The vertical angle is measured from nadir, so π minus it gives a polar angle
                ' with 0° vertical mapping to Z = -1 (down) and 180° to Z = +1. Components under
                ' 1e-6 are snapped to 0 so sin(π) round-off does not flip sign tests below.
                X = Math.Sin(SPHFIA0) * Math.Cos(cA0)
                Y = Math.Sin(SPHFIA0) * Math.Sin(cA0)
                Z = Math.Cos(SPHFIA0)

                'Zero out eronious values here of x,y,z
                If Math.Abs(X) < 0.000001 Then X = 0
                If Math.Abs(Y) < 0.000001 Then Y = 0
                If Math.Abs(Z) < 0.000001 Then Z = 0

                '*******Calc phi here aswell.
                radius = (X ^ 2 + Z ^ 2) ^ 0.5

                ' theta is the angle of (X, Z) from +Z within the tilt plane, in 0..π. Z = 0 gives
                ' π/2 directly to avoid dividing by zero.
                If Z > 0 Then
                    theta = Math.Atan(Math.Abs(X / Z))
                ElseIf Z < 0 Then
                    theta = Pi - (Math.Atan(Math.Abs(X / Z)))
                Else
                    theta = Pi / 2
                End If

                'Move theta to IESNA style
                If X >= 0 Then
                    ' For points on the +X side, theta minus the tilt is folded back into 0..π.
                    ' I_Flip records whether the rotated point ends up on the -X side, so the sign
                    ' can be restored when X is rebuilt.
                    I_Flip = 1 '-1 reverses the normal stuff
                    cFIA0 = theta - angle
                    If cFIA0 < 0 Then
                        If cFIA0 > -Pi Then
                            cFIA0 = Math.Abs(cFIA0)
                            I_Flip = -1
                        Else
                            cFIA0 = 2 * Pi + cFIA0
                        End If
                    ElseIf cFIA0 > 2 * Pi Then
                        cFIA0 -= 2 * Pi
                    End If

                    If cFIA0 > Pi Then
                        cFIA0 = (2 * Pi - cFIA0)
                        I_Flip = -1
                    End If

                Else
                    ' The -X side is handled with theta plus the tilt, since theta is measured
                    ' from +Z on that side as well. The same folding into 0..π applies with the
                    ' flip sense reversed.
                    I_Flip = -1 'Multiply by -1 reverses the normal stuff
                    cFIA0 = theta + angle
                    If cFIA0 > Pi Then
                        If cFIA0 < 2 * Pi Then
                            cFIA0 = 2 * Pi - cFIA0
                            I_Flip = 1
                        Else
                            cFIA0 -= 2 * Pi
                        End If
                    ElseIf cFIA0 < 0 Then
                        If cFIA0 > -Pi Then
                            cFIA0 = Math.Abs(cFIA0)
                            I_Flip = 1
                        Else
                            cFIA0 = 2 * Pi + cFIA0

                        End If
                    End If

                End If

                'Calc Theta
                If cFIA0 > Pi / 2 Then
                    ' The rotated (X, Z) is rebuilt from the folded angle and the radius in the XZ
                    ' plane; Y is unchanged because the tilt axis is Y.
                    cp.X = Math.Sin(Pi - cFIA0) * radius * I_Flip
                    cp.Z = (-1 * Math.Cos(Pi - cFIA0) * radius)

                    If Math.Abs(cp.Z) < 0.000001 Then cp.Z = 0

                    If cp.Z <> 0 Then
                        ' For Z < 0 the arctangent is negative, and adding π puts the polar angle
                        ' from +Z in π/2..π.
                        cSA0 = Math.Atan(((cp.X ^ 2 + Y ^ 2) ^ 0.5) / cp.Z) + Pi
                    Else
                        cSA0 = Pi / 2
                    End If
                Else
                    cp.X = (Math.Sin(cFIA0) * radius) * I_Flip
                    cp.Z = (1 * Math.Cos(cFIA0) * radius)

                    If Math.Abs(cp.Z) < 0.000001 Then cp.Z = 0

                    If cp.Z <> 0 Then
                        cSA0 = Math.Atan(((cp.X ^ 2 + Y ^ 2) ^ 0.5) / cp.Z)
                    Else
                        cSA0 = Pi / 2
                    End If

                End If

                If cSA0 > Pi Or cSA0 < 0 Then
                    cSA0 = cSA0

                End If

                'Calc phi
                If cp.X > 0 Then
                    ' The azimuth is built quadrant by quadrant from cp.X and Y into 0..2π,
                    ' matching a 0–360 horizontal set.
                    If Y >= 0 Then
                        SA0 = Math.Atan(Y / cp.X)
                    Else
                        SA0 = (2 * Pi) - Math.Atan(Math.Abs(Y / cp.X))
                    End If
                ElseIf cp.X < 0 Then
                    If Y >= 0 Then
                        SA0 = Pi - Math.Atan(Math.Abs(Y / cp.X))
                    Else
                        SA0 = Pi + Math.Atan(Math.Abs(Y / cp.X))
                    End If
                Else
                    If Y > 0 Then
                        SA0 = (Pi / 2)
                    ElseIf Y < 0 Then
                        SA0 = ((3 * Pi) / 2)
                    Else
                        ' A point on the Z axis has no defined azimuth, so it keeps its original
                        ' horizontal angle.
                        SA0 = cA0


                    End If
                End If

                'Slide the FIO valus back to deg and save
                xf_NewHzAngle(Zns, Ang) = ((Int(SA0 * 180 / Pi * 100 + 0.5)) / 100)
                ' Angles are stored in degrees rounded to 0.01 by Int(v*100+0.5)/100, so 12.345
                ' becomes 12.35. The vertical angle is converted back to nadir = 0. Example:
                ' Tilt(10) at vertical 0, horizontal 0 gives X=0, Z=-1, theta=π. Then
                ' cFIA0=π+0.1745 folds to π-0.1745 with I_Flip=-1, so cp.X=-0.174 and cp.Z=-0.985.
                ' The polar angle is 170°, so the vertical is 10 and the horizontal is 180.
                xf_NewVtAngle(Zns, Ang) = ((Int((180 - cSA0 * 180 / Pi) * 100 + 0.5)) / 100)

            Next Zns
        Next Ang

        'OK, we have the new location values.  Now it's time to interpolate our data.
        'Interpolate Cd
        CandelaInterpolation(xf_NewHzAngle, xf_NewVtAngle)


        ' A single-column source tilted exactly 180 degrees is re-averaged to one column; other
        ' tilts keep the expanded 37-column table.
        If NoMirror And L_X = 180 Then
            CreateSymmetry(SymmetryTypes.Axial)
        End If

        ' Called here because CandelaInterpolation writes DC.lData directly instead of going
        ' through CopyToDataClass.
        DC.InvalidateCalculations()

    End Sub

#Region "Interpolation"
    ''' <summary>
    ''' Selects how MergeCdTable combines another table: replace at or above the merge angle,
    ''' replace at or below it, half-and-half average, or sum.
    ''' </summary>
    Public Enum MergeTypes
        UpperHemiSphere
        LowerHemiSphere
        AverageAll
        AddTogether
    End Enum

    ''' <summary>
    ''' Side that is copied over its mirror in MirrorPhotometry.
    ''' </summary>
    Public Enum MirrorTypes
        RightToLeft
        LeftToRight
    End Enum

    ''' <summary>
    ''' Target symmetry for CreateSymmetry and CreateSymmetry_TypeB; the TypeB version has no Axial
    ''' case, so Axial exits there without changes.
    ''' </summary>
    Public Enum SymmetryTypes
        Axial
        Quadrilateral
        Bilateral
        Asymmetric
    End Enum


    ''' <summary>
    ''' Index pair filled by HiLo: the lower and upper bracketing positions in an angle array.
    ''' </summary>
    Public Structure type_Boundary
        Dim l_Min As Long
        Dim l_Max As Long
    End Structure

    Public Structure type_2DBoundary
        Dim Dimension1 As type_Boundary
        Dim Dimension2 As type_Boundary
    End Structure

    ''' <summary>
    ''' The angle values at a type_Boundary's indices, used as the interpolation interval in
    ''' Interpolation2D.
    ''' </summary>
    Public Structure type_dBoundary
        Public d_Min As Double
        Public d_Max As Double
    End Structure

    Public Structure type_2DdBoundary
        Dim Dimension1 As type_dBoundary
        Dim Dimension2 As type_dBoundary
    End Structure
    ''' <summary>
    ''' Tilt converts degrees to radians with this ten-digit value of π.
    ''' </summary>
    Public Const Pi As Double = 3.141592654
    Public Const c_DTR As Double = 0.017453293
    Public Const c_RTD As Double = 57.29577951
    Private Const e_lo As Integer = 1
    Private Const e_hi As Integer = 2

    ''' <summary>
    ''' Overwrites each DC.lData cell with a bilinear interpolation of a snapshot of the table. The
    ''' value is taken at that cell's (xf_NewHzAngle, xf_NewVtAngle), and negative results are
    ''' clamped to 0. Both angle arrays must cover at least lVertNum×lHorNum cells.
    ''' </summary>
    Private Sub CandelaInterpolation(ByVal xf_NewHzAngle(,) As Single, ByVal xf_NewVtAngle(,) As Single)
        'Interpolate the new values from 'OD' array into 'D' array.
        'Record locations on both arrays will not change.  Some or all of data on the target,
        'Will change.
        'Interpolate primarily in the 0 to 90 degree quadrant and if beyond, 'fix' in
        'subsequent routine(s).

        Dim ll_Zns As Integer
        Dim ll_Ang As Integer
        Dim lSingle_OldCandela(,) As Single

        ' The snapshot is needed because DC.lData is written cell by cell below, and later cells
        ' must still read pre-resampling values.
        ReDim lSingle_OldCandela(DC.lVertNum - 1, DC.lHorNum - 1)

        'Copy OD array into local array to preserve OD array.
        For ll_Ang = 0 To DC.lHorNum - 1
            For ll_Zns = 0 To DC.lVertNum - 1
                lSingle_OldCandela(ll_Zns, ll_Ang) = DC.lData(ll_Zns, ll_Ang)
            Next
        Next

        Dim xudt_Location As type_2DdBoundary
        Dim xudt_OriginalLocation As type_2DBoundary
        ' Only indices 1 and 2 are used, with the first index for the vertical bracket and the
        ' second for the horizontal one; index 0 is left unused.
        Dim xd2a_Data(2, 2) As Double
        'Interpolate
        For ll_Ang = 0 To DC.lHorNum - 1
            For ll_Zns = 0 To DC.lVertNum - 1
                'Old hor angles are not in hor order from 0 to 90 CCW.
                'Find Hi and Lo horizontal anle for this pass HiLo Search
                'NOTE: returns Lo and Hi (not necessarily sequential)
                HiLo(DC.lHorNum, DC.lhorA, xf_NewHzAngle(ll_Zns, ll_Ang), xudt_OriginalLocation.Dimension1.l_Min, xudt_OriginalLocation.Dimension1.l_Max)
                ' HiLo brackets the target horizontal angle in DC.lhorA; the bracket's indices
                ' select data and its angle values define the interpolation interval.
                xudt_Location.Dimension1.d_Max = DC.lhorA(xudt_OriginalLocation.Dimension1.l_Max)
                xudt_Location.Dimension1.d_Min = DC.lhorA(xudt_OriginalLocation.Dimension1.l_Min)

                'Vertical angles.
                HiLo(DC.lVertNum, DC.lVertA, xf_NewVtAngle(ll_Zns, ll_Ang), xudt_OriginalLocation.Dimension2.l_Min, xudt_OriginalLocation.Dimension2.l_Max)
                xudt_Location.Dimension2.d_Max = DC.lVertA(xudt_OriginalLocation.Dimension2.l_Max)
                xudt_Location.Dimension2.d_Min = DC.lVertA(xudt_OriginalLocation.Dimension2.l_Min)

                'OK, set the datapattern found around area of interest.
                xd2a_Data(1, 1) = lSingle_OldCandela(xudt_OriginalLocation.Dimension2.l_Min, xudt_OriginalLocation.Dimension1.l_Min)
                ' Corners: (1,1) is lower vertical and lower horizontal, (1,2) is lower vertical
                ' and upper horizontal, (2,1) is upper vertical and lower horizontal, (2,2) is
                ' upper on both.
                xd2a_Data(1, 2) = lSingle_OldCandela(xudt_OriginalLocation.Dimension2.l_Min, xudt_OriginalLocation.Dimension1.l_Max)
                xd2a_Data(2, 1) = lSingle_OldCandela(xudt_OriginalLocation.Dimension2.l_Max, xudt_OriginalLocation.Dimension1.l_Min)
                xd2a_Data(2, 2) = lSingle_OldCandela(xudt_OriginalLocation.Dimension2.l_Max, xudt_OriginalLocation.Dimension1.l_Max)

                Dim dd_InterpolatedData As Double
                Interpolation2D(xf_NewHzAngle(ll_Zns, ll_Ang), xf_NewVtAngle(ll_Zns, ll_Ang), xudt_Location, xd2a_Data, dd_InterpolatedData)

                ' Extrapolation outside the bracket or a negative corner can give a negative
                ' value, so the stored candela is clamped at 0.
                If dd_InterpolatedData >= 0 Then
                    DC.lData(ll_Zns, ll_Ang) = dd_InterpolatedData
                Else
                    DC.lData(ll_Zns, ll_Ang) = 0
                End If

            Next
        Next


    End Sub

    ''' <summary>
    ''' Bisection over the first Num entries of an ascending angle array. It leaves Hi - Lo &lt;= 1
    ''' with Angles(Lo) &lt;= NewAngle &lt; Angles(Hi) when NewAngle is inside the range. Below the
    ''' first angle it returns 0 and 1; at or above the last it returns Num-2 and Num-1. With Num =
    ''' 1 both are 0.
    ''' </summary>
    Private Sub HiLo(ByVal Num As Int64, ByVal Angles() As Single, ByVal NewAngle As Single, ByRef Lo As Long, ByRef Hi As Long)
        'Does HiLo by interval halfing
        'Used to find lowest and highest  index for an angle set
        'Also used to find lowest and highest index for making a R A G table

        Num = Num - 1

        Lo = 0
        Hi = Num

        Do
            If Hi - Lo <= 1 Then Exit Do
            ' "/" yields a Double, and assigning it to Long rounds half to even, so Lo=0, Hi=3
            ' gives 1.5 → 2. Mid is still strictly between Lo and Hi whenever the gap is at least
            ' 2, so the loop ends.
            Dim Mid As Long = (Hi + Lo) / 2
            ' An exact match moves Lo, not Hi. For 0,10,20,30 and target 25, the search goes 0/3 →
            ' Mid 2 → Lo 2, giving the bracket 20..30.
            If Angles(Mid) > NewAngle Then
                Hi = Mid
            Else
                Lo = Mid
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Bilinear interpolation. It first interpolates along dimension 1 (horizontal) on the upper
    ''' and lower vertical rows, then along dimension 2 between those two results. Example: corners
    ''' 100 (V0,H0), 200 (V0,H90), 300 (V10,H0), 500 (V10,H90) at H=45, V=5. The rows give 400 and
    ''' 150, and the vertical step gives 150 + 250×0.5 = 275.
    ''' </summary>
    Private Sub Interpolation2D(ByVal xd_Dim1Target As Double, ByVal xd_Dim2Target As Double, ByVal xudt_Location As type_2DdBoundary, ByVal d_Data(,) As Double, ByRef xd_InterpolatedData As Double)

        'This subroutin will interpolate in 2 dimensional space.
        'Lo and Hi 'Data' each dimention is where yours presumably falls.
        'The boundaries need not be sequential as when interpolating an 'OA' to a 'real location.
        'Trivial case allawed ...ie. 'no interpolation needed (DimMax = DimMin)
        'Method:
        'Interpolate in Dim 1 direction.

        Dim dd_NewRange As Double
        Dim d_NewRangeTargetRatio As Double
        Dim dd_InterpolatedArray1 As Double
        Dim dd_InterpolatedArray2 As Double
        Dim d_DataRange As Double

        ' When both horizontal bounds are the same angle, no ratio is formed, which avoids
        ' dividing by zero, and the lower-horizontal corners are used as they stand.
        If xudt_Location.Dimension1.d_Max <> xudt_Location.Dimension1.d_Min Then
            'Load different vars for clarity.
            d_DataRange = d_Data(2, 2) - d_Data(2, 1)
            d_NewRangeTargetRatio = (xd_Dim1Target - xudt_Location.Dimension1.d_Min) / (xudt_Location.Dimension1.d_Max - xudt_Location.Dimension1.d_Min)
            dd_InterpolatedArray1 = d_Data(2, 1) + (d_DataRange * d_NewRangeTargetRatio)

            'other line
            d_DataRange = d_Data(1, 2) - d_Data(1, 1)
            dd_InterpolatedArray2 = d_Data(1, 1) + (d_DataRange * d_NewRangeTargetRatio)
        Else
            'Copy results
            dd_InterpolatedArray1 = d_Data(2, 1)
            dd_InterpolatedArray2 = d_Data(1, 1)

        End If

        'Now, interpolate between these 2 angles.  It's a little easier here to follow the works if we
        '*Think of the row by row interpolation from above as taking you from a line to a complex point.
        If xudt_Location.Dimension2.d_Max <> xudt_Location.Dimension2.d_Min Then
            dd_NewRange = dd_InterpolatedArray1 - dd_InterpolatedArray2
            ' Ratios outside 0..1 extrapolate linearly when the target lies outside the bracket,
            ' as HiLo gives at the ends of the range.
            d_NewRangeTargetRatio = (xd_Dim2Target - xudt_Location.Dimension2.d_Min) / (xudt_Location.Dimension2.d_Max - xudt_Location.Dimension2.d_Min)
            xd_InterpolatedData = dd_InterpolatedArray2 + (dd_NewRange * d_NewRangeTargetRatio)
        Else
            xd_InterpolatedData = dd_InterpolatedArray2

        End If


    End Sub
#End Region

#Region "Rotate"
    ''' <summary>
    ''' Rotates the distribution about the vertical axis by the given degrees, after widening the
    ''' table to a full sphere and full 0–360 horizontals.
    ''' </summary>
    Public Sub Rotate(ByVal angle As Single)
        CreateFullSphereOfData(True)

        RotateIntensity(angle)


    End Sub

    ''' <summary>
    ''' Resamples every vertical row at its horizontal angles shifted by the rotation. It uses a
    ''' natural cubic spline over the horizontal angles extended by one point before 0 so the curve
    ''' wraps around. It assumes the horizontal set runs up to 360 with lHorNum of at least 2.
    ''' </summary>
    Private Sub RotateIntensity(ByVal xf_RotationAngle As Single)
        'Advance interpolate the data
        Dim xl_MatrixRow As Int64
        Dim Y2 As Double

        Dim xl_Angle As Integer
        Dim xl_Zns As Integer
        'Window the new hor angles from 0 to 360
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA

        Dim lSingle_OldCandela(lVertNum, lHorNum) As Single
        Dim xf2a_NewCandela(lVertNum, lHorNum) As Single
        Dim xf_Y2(lHorNum + 2) As Single

        ' Normalises the rotation into [0, 360); for example, -30 becomes 330 and 725 becomes 5.
        Do While xf_RotationAngle >= 360
            xf_RotationAngle -= 360
        Loop

        Do While xf_RotationAngle < 0
            xf_RotationAngle += 360
        Loop

        Dim xf_NewAngle(lHorNum - 1) As Single
        ' Each output column reads the source at its angle minus the rotation, wrapped once into
        ' range. With rotation 30, the 10° column reads from 340°.
        For xl_MatrixRow = 0 To lHorNum - 1
            xf_NewAngle(xl_MatrixRow) = lhorA(xl_MatrixRow) - xf_RotationAngle

            If xf_NewAngle(xl_MatrixRow) < 0 Then xf_NewAngle(xl_MatrixRow) += 360

        Next

        '*******Set the circular interpolation horizontal angle array (CIHA())
        '*******  This takes the data into the next 'band' either to the left
        '*******  or to the right, so when we calculate the spline and interpolate, it is
        '*******  done in a circular matrix.

        Dim cIha(lHorNum) As Single
        ' The extra leading knot is the second-to-last angle minus 360, so 0,10,…,360 gives -10
        ' followed by 0…360. Because 360 duplicates 0, this extends the curve across the seam.
        cIha(0) = lhorA(lHorNum - 2) - 360
        For xl_Angle = 0 To lHorNum - 1
            cIha(xl_Angle + 1) = lhorA(xl_Angle)
        Next

        '*******Next, create Spline of original data
        '*******Mirror it's values as stated above
        '*******Create circular data matrix
        '*******Output it to the original array
        For xl_Zns = 0 To lVertNum - 1
            Dim ciData(lHorNum + 1) As Double
            ' The leading knot takes the data of the second-to-last column, matching the angle -10
            ' ≡ 350, so the curve is continuous through 0.
            ciData(0) = DC.lData(xl_Zns, lHorNum - 2)
            For xl_Angle = 0 To lHorNum - 1
                ciData(xl_Angle + 1) = DC.lData(xl_Zns, xl_Angle)
            Next

            '*******Spline the circulat array
            Spline(cIha, ciData, lHorNum + 1, 1.0E+30, 1.0E+30, xf_Y2)

            '*******Intrpolate the data
            For xl_Angle = 0 To lHorNum - 1
                ' Spline is built once per row with lHorNum+1 knots and 1e30 end slopes, which
                ' selects zero second derivatives at both ends. Splint then evaluates it at each
                ' shifted angle.
                Splint(cIha, ciData, xf_Y2, lHorNum + 1, xf_NewAngle(xl_Angle), Y2)

                ' Spline overshoot near sharp drops can give negatives, so the stored value is
                ' clamped to 0.
                If Y2 < 0 Then
                    xf2a_NewCandela(xl_Zns, xl_Angle) = 0
                Else
                    xf2a_NewCandela(xl_Zns, xl_Angle) = Y2
                End If

            Next
        Next

        ' The angle lists are unchanged and only candela values move; afterwards the first
        ' vertical row and the 180 row are averaged across horizontals.
        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, xf2a_NewCandela)
        Average0and180Verticals()

    End Sub

    ''' <summary>
    ''' Evaluates a cubic spline at xf_KnownValue. It brackets the value in the first xl_NumElements
    ''' knots by bisection and combines the two end values with the second derivatives in xf_Y2A.
    ''' Knots must be strictly increasing, or the interval width is zero and the division fails.
    ''' </summary>
    Public Sub Splint(ByVal xf_KnownArray() As Single, ByVal xd_IntepolationArray() As Double, ByVal xf_Y2A() As Single, ByVal xl_NumElements As Long, ByVal xf_KnownValue As Single, ByRef xf_InterpolatedValue As Double)
        'Linear interpolation on known value to determin interpolated value.
        'Name and Title: Numerical Recipes in Fortran The Art of Scientific Computing, second edition
        'Page 115
        Dim ll_Lo As Long
        Dim ll_Hi As Long
        Dim ll_Middle As Long
        Dim xf_RangeKnown As Single
        Dim xf_PercentLo As Single
        Dim xf_PercentHi As Single

        ll_Lo = 0 'mimic index base 0 here.  Py dflt
        ll_Hi = xl_NumElements - 1

        Do
            ' Same bisection as HiLo, including half-to-even rounding of the midpoint.
            If ll_Hi - ll_Lo <= 1 Then Exit Do
            ll_Middle = (ll_Hi + ll_Lo) / 2
            If xf_KnownArray(ll_Middle) > xf_KnownValue Then
                ll_Hi = ll_Middle
            Else
                ll_Lo = ll_Middle
            End If
        Loop

        'Calculate the known range.
        xf_RangeKnown = xf_KnownArray(ll_Hi) - xf_KnownArray(ll_Lo)
        'Calculate the percentages of difference from either 'Hi' of 'Lo' as below
        'These percentage differences are found by doing an interval halving and
        'dividing the value of interest (xf_KnownValue) by difference element
        'values relative to the interval hafling (Hi - Hi/2 = Hi/2 etc ...)
        xf_PercentHi = (xf_KnownArray(ll_Hi) - xf_KnownValue) / xf_RangeKnown
        ' xf_PercentHi and xf_PercentLo are the weights of the lower and upper knots and sum to 1.
        ' Example: knots 0 and 10 with value 2.5 give 0.75 and 0.25. With data 100 and 200 the
        ' linear part is 125, and the cubic terms add the curvature correction scaled by h²/6.
        xf_PercentLo = (xf_KnownValue - xf_KnownArray(ll_Lo)) / xf_RangeKnown

        'See if there is no spline (or yp = 0)
        'if yes, do traditional interpolated array 'd', else do 'y2a' adjustment
        xf_InterpolatedValue = (xf_PercentHi * xd_IntepolationArray(ll_Lo)) + (xf_PercentLo * xd_IntepolationArray(ll_Hi)) + _
            ((xf_PercentHi ^ 3 - xf_PercentHi) * xf_Y2A(ll_Lo) + _
            (xf_PercentLo ^ 3 - xf_PercentLo) * xf_Y2A(ll_Hi)) * _
            xf_RangeKnown ^ 2 / 6

    End Sub

    ''' <summary>
    ''' Computes second derivatives for a cubic spline through xl_NumElements knots by solving the
    ''' tridiagonal system with a forward sweep and back substitution. xf_Y2 first holds the sweep's
    ''' multipliers and ends holding the second derivatives. It needs strictly increasing knots and
    ''' an xf_Y2 of at least xl_NumElements elements.
    ''' </summary>
    Public Sub Spline(ByVal xf_KnownArray() As Single, ByVal xd_IntepolationArray() As Double, ByVal xl_NumElements As Long, ByVal xf_YP1 As Single, ByVal xf_YPN As Single, ByRef xf_Y2() As Single)
        'Create cubic spline with first derivatives as specified.
        'Name and Title: Numerical Recipes in Fortran The Art of Scientific Computing, second edition
        'Page 113
        Dim ll_Element As Long
        Dim ll_ElementX As Long
        Dim xf_p As Single
        Dim xd_Dummy As Double
        Dim Qn As Double, Un As Double
        Dim xd_u() As Double
        ReDim xd_u(xl_NumElements)
        ' An end slope above 9.9e29 means a natural end: zero second derivative and no slope term.
        If xf_YP1 > 9.9E+29 Then
            xf_Y2(0) = 0
            xd_u(0) = 0
        Else
            xf_Y2(0) = -0.5
            xd_u(0) = (3 / (xf_KnownArray(2) - xf_KnownArray(1))) * ((xd_IntepolationArray(2) - xd_IntepolationArray(1)) / _
                (xf_KnownArray(2) - xf_KnownArray(1)) - xf_YP1)
        End If

        ' Forward elimination: xf_p is the left spacing's share of the two-interval span, and xd_u
        ' carries the eliminated right-hand side forward.
        For ll_Element = 1 To xl_NumElements - 2
            xf_p = (xf_KnownArray(ll_Element) - xf_KnownArray(ll_Element - 1)) / (xf_KnownArray(ll_Element + 1) - xf_KnownArray(ll_Element - 1))
            xd_Dummy = xf_p * xf_Y2(ll_Element - 1) + 2
            xf_Y2(ll_Element) = (xf_p - 1) / xd_Dummy
            xd_u(ll_Element) = (6 * ((xd_IntepolationArray(ll_Element + 1) - xd_IntepolationArray(ll_Element)) / _
                (xf_KnownArray(ll_Element + 1) - xf_KnownArray(ll_Element)) - (xd_IntepolationArray(ll_Element) - _
                xd_IntepolationArray(ll_Element - 1)) / (xf_KnownArray(ll_Element) - xf_KnownArray(ll_Element - 1))) / _
                (xf_KnownArray(ll_Element + 1) - xf_KnownArray(ll_Element - 1)) - xf_p * xd_u(ll_Element - 1)) / xd_Dummy
        Next

        ' The same natural-end sentinel applies at the last knot; RotateIntensity always passes
        ' 1e30, so Qn and Un are 0.
        If xf_YPN > 9.9E+29 Then
            Qn = 0
            Un = 0
        Else
            Qn = 0.5
            Un = (3 / (xf_KnownArray(xl_NumElements) - xf_KnownArray(xl_NumElements - 1))) / (xf_YPN - (xd_IntepolationArray(xl_NumElements) _
                - xd_IntepolationArray(xl_NumElements - 1)) / (xf_KnownArray(xl_NumElements) - xf_KnownArray(xl_NumElements - 1)))
        End If

        ' With Qn = 0 the last second derivative is Un, i.e. 0, and the loop below substitutes
        ' back to the first knot.
        xf_Y2(xl_NumElements - 1) = (Un - Qn * xd_u(xl_NumElements - 2)) / (Qn * xf_Y2(xl_NumElements - 2) + 1)

        For ll_ElementX = xl_NumElements - 2 To 0 Step -1
            xf_Y2(ll_ElementX) = xf_Y2(ll_ElementX) * xf_Y2(ll_ElementX + 1) + xd_u(ll_ElementX)
        Next


    End Sub
#End Region

#Region "Merge"
    ''' <summary>
    ''' Combines this table with values from mergeDC at every (vertical, horizontal) point of this
    ''' table's grid, then commits, averages the first vertical row and the 180 row across
    ''' horizontals, and rounds all values to integers. A table whose verticals end below 180 is
    ''' first widened upward, which throws unless it ends at 90.
    ''' </summary>
    Public Sub MergeCdTable(ByVal mergeDC As DataClass, ByVal MergeAs As MergeTypes, ByVal MergeAngle As Single)
        If DC.lVertA(DC.lVertNum - 1) < 180 Then
            CreateUpperHemiSphereOfData()
        End If

        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim l_Data(,) As Single
        ' One extra row and column are allocated; CopyToDataClass ignores them.
        ReDim l_Data(lVertNum, lHorNum)

        Dim i As Integer
        Dim j As Integer
        For i = 0 To DC.lHorNum - 1
            For j = 0 To DC.lVertNum - 1
                l_Data(j, i) = DC.lData(j, i)
            Next
        Next

        For i = 0 To DC.lHorNum - 1
            For j = 0 To DC.lVertNum - 1
                Dim angleHorizontal As Single = DC.lhorA(i)
                Dim angleVertical As Single = DC.lVertA(j)
                Dim Cd As Single

                Select Case MergeAs
                    Case MergeTypes.UpperHemiSphere
                        ' The boundary is inclusive in both modes, so a row exactly at MergeAngle
                        ' is replaced in UpperHemiSphere and LowerHemiSphere alike.
                        If angleVertical >= MergeAngle Then
                            Cd = mergeDC.C.GetCAFromC(angleVertical, angleHorizontal)

                            l_Data(j, i) = Cd
                        End If
                    Case MergeTypes.LowerHemiSphere
                        If angleVertical <= MergeAngle Then
                            Cd = mergeDC.C.GetCAFromC(angleVertical, angleHorizontal)

                            l_Data(j, i) = Cd
                        End If
                    Case MergeTypes.AverageAll
                        Cd = mergeDC.C.GetCAFromC(angleVertical, angleHorizontal)

                        ' Equal weighting: 400 here and 200 from mergeDC give 300. AddTogether
                        ' would give 600.
                        l_Data(j, i) = l_Data(j, i) * 0.5 + Cd * 0.5
                    Case MergeTypes.AddTogether
                        Cd = mergeDC.C.GetCAFromC(angleVertical, angleHorizontal)

                        l_Data(j, i) = l_Data(j, i) + Cd

                End Select
            Next
        Next

        ' Values are taken at this table's angles, so the merged table keeps this grid whatever
        ' angles mergeDC holds.
        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, l_Data)
        Average0and180Verticals()
        RoundCdTable()

    End Sub

#End Region

    ''' <summary>
    ''' Replaces the first vertical row and the row DC.C reports for 180 with their averages across
    ''' all horizontals, so each pole has one value. Rounding uses the decimal count of
    ''' DC.lData(0,0) as text. Writes go straight to DC.lData with no invalidation.
    ''' </summary>
    Public Sub Average0and180Verticals()
        Dim Cd0 As Single = 0
        Dim Cd180 As Single = 0
        Dim o_vertical As Integer = DC.C.GetVerticalIndex(180)
        Dim NumDecimals As Integer = 2
        ' Decimals are counted after the last "." in the text form, so 123.45 gives 2 and 120
        ' gives 0. The text uses the current culture, so where the separator is not ".", nothing
        ' is found and the averages are rounded to whole numbers.
        Dim s As String = DC.lData(0, 0)
        Dim i As Integer = s.LastIndexOf(".")
        If i > 0 Then
            NumDecimals = s.Length - (i + 1)
        Else
            NumDecimals = 0
        End If
        ' Sums run over all lHorNum columns, including both 0 and 360 when present; for example,
        ' 100, 102 and 98 average to 100.
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            Cd0 += DC.lData(0, currentHorizontal)
            ' The 180 row is averaged only when its reported index is above 1; a result of -1 (not
            ' found), 0 or 1 leaves only row 0 changed.
            If o_vertical > 1 Then
                Cd180 += DC.lData(o_vertical, currentHorizontal)
            End If
        Next

        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            ' Math.Round with a digit count rounds half to even by default.
            DC.lData(0, currentHorizontal) = System.Math.Round(Cd0 / DC.lHorNum, NumDecimals)
            If o_vertical > 1 Then
                DC.lData(o_vertical, currentHorizontal) = System.Math.Round(Cd180 / DC.lHorNum, NumDecimals)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Returns whether every column holds the same value in row 0 and, when DC.C reports a 180 row
    ''' above index 0, in that row too. Comparisons use exact equality, and a single horizontal
    ''' counts as averaged.
    ''' </summary>
    Public Function Are0and180VerticalsAveraged() As Boolean
        ' The shortcut uses DC.C's horizontal count, not DC.lHorNum.
        If DC.C.HorizontalCount = 1 Then
            Return True
        End If

        Dim o_vertical As Integer = DC.C.GetVerticalIndex(180)
        Dim Cd0 As Single = DC.lData(0, 0)
        Dim cd180 As Single = -1
        ' cd180 keeps -1 when no 180 row is found, and the row check below is skipped in that
        ' case.
        If o_vertical > 0 Then
            cd180 = DC.lData(o_vertical, 0)
        End If

        For currentHorizontal As Integer = 1 To DC.lHorNum - 1
            If Cd0 <> DC.lData(0, currentHorizontal) Then
                Return False
            End If
            If o_vertical > 0 Then
                If cd180 <> DC.lData(o_vertical, currentHorizontal) Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

#Region "Create Data"
    ''' <summary>
    ''' Adds vertical rows above 90 up to about 180 using the last vertical spacing, with zero
    ''' candela in every added row. It requires the vertical set to end at exactly 90 and throws
    ''' otherwise. After committing it averages the pole rows.
    ''' </summary>
    Public Sub CreateUpperHemiSphereOfData()
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA

        'Create 'top' values to vertical table if less than <180 deg
        If lVertA(lVertNum - 1) <> 90 Then
            Throw New Exception("Vertical angle set must end with '90'.")
        End If

        '****Create the 'TOP' area (90 to 180 deg) data by
        '****Doubling expanding the 0 to 90 LED
        Dim xf_FirstInterval As Single
        xf_FirstInterval = lVertA(lVertNum - 1) - lVertA(lVertNum - 2)
        Dim xf_Distance As Integer
        ' The new count is the old count plus 90 / step, rounded to an Integer. Example: 0,5,…,90
        ' (19 rows) with step 5 gives 19 + 18 = 37 rows ending at 180. A step that does not divide
        ' 90, such as 7, gives 13 added angles ending at 181.
        xf_Distance = lVertNum + 90 / xf_FirstInterval

        'Create matrixes to stuff data to

        lVertNum = xf_Distance

        ' ReDim Preserve gives the local a new array with the old angles copied, so DC.lVertA is
        ' not changed until CopyToDataClass.
        ReDim Preserve lVertA(xf_Distance)
        ' The new grid starts at zero, so only the original rows get data and the added upper rows
        ' stay 0.
        Dim xf_CD_Existing(xf_Distance, lHorNum) As Single

        'xf_Cd_MS is (A x xf_Distance) x (D) matrix
        Dim xl_Vert As Integer
        Dim xl_Hor As Integer
        For xl_Hor = 0 To DC.lHorNum - 1
            For xl_Vert = 0 To DC.lVertNum - 1
                xf_CD_Existing(xl_Vert, xl_Hor) = DC.lData(xl_Vert, xl_Hor)
            Next
        Next

        Dim Cumm As Single = 90
        ' Added angles continue from 90 in steps of the last interval: 95, 100, … for a step of 5.
        For xl_Vert = DC.lVertNum To xf_Distance - 1
            Cumm = Cumm + xf_FirstInterval
            lVertA(xl_Vert) = Cumm
        Next

        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, xf_CD_Existing)
        ' The new 180 row is all zeros, so averaging leaves it 0 and mainly equalises row 0.
        Average0and180Verticals()
    End Sub

    ''' <summary>
    ''' Doubles the vertical count for a set that runs upward from 90. The original rows go into the
    ''' upper half, and the lower half gets mirrored angles 180 - V but zero candela. Example:
    ''' 90,135,180 becomes 0,45,90,90,135,180 with data only in rows 3–5, so 90 appears twice.
    ''' </summary>
    Public Sub CreateLowerHemiSphereOfData()
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single
        Dim lhorA() As Single = DC.lhorA

        Dim i As Integer
        Dim j As Integer

        Dim numVerts As Integer = lVertNum * 2
        lVertNum = numVerts
        ' lVertA has no array before this, so ReDim Preserve simply allocates 2n+1 elements; only
        ' the first 2n are committed.
        ReDim Preserve lVertA(numVerts)
        Dim xf_CandelaMirrored(numVerts, lHorNum) As Single

        Dim iesIndex As Integer = numVerts - 1
        Dim mirrorIndex As Integer = 0
        For i = DC.lVertNum - 1 To 0 Step -1
            Dim TMPa As Single = DC.lVertA(i)
            lVertA(iesIndex) = TMPa
            For j = 0 To DC.lHorNum - 1
                xf_CandelaMirrored(iesIndex, j) = DC.lData(i, j)
            Next
            ' Filling from both ends at once places 180 - V at the front as V is placed at the
            ' back, which keeps the list ascending.
            lVertA(mirrorIndex) = 180 - TMPa
            iesIndex -= 1
            mirrorIndex += 1
        Next

        ' Because the lower rows are zero, the table gains angles in 0..90 but no light there.
        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, xf_CandelaMirrored)
    End Sub

    ''' <summary>
    ''' Truncates the vertical set at 90, keeping rows up to and including it. Type B data is handed
    ''' to the Type B variant. It throws if DC.C reports no 90, and does nothing when the set
    ''' already ends at or below 90.
    ''' </summary>
    Public Sub RemoveUpperHemiSphereOfData()
        If DC.PhotometryType = Enums.FormatTypes.TypeB Then
            RemoveUpperHemiSphereOfDataTypeB()
            Return
        End If

        'remove vertical angles higher than 90 degrees
        Dim xl_IndexAt90 As Integer = DC.C.GetVerticalIndex(90)
        If xl_IndexAt90 = -1 Then
            'Bad
            Throw New Exception("Vertical angle 90 not found.")
        End If
        ' The found index becomes a row count: a 90 at index 18 (0,5,…,180) keeps 19 rows.
        xl_IndexAt90 += 1

        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA

        ' The 90 lookup comes first, so a set without 90 throws even when it ends below 90.
        If lVertA(lVertNum - 1) <= 90 Then
            Exit Sub
        End If

        '****Remove the upper hemisphere of data
        '****and reset the vertical information
        lVertNum = xl_IndexAt90
        ReDim Preserve lVertA(xl_IndexAt90)

        ' Only rows before the count are copied, which assumes the verticals ascend so every kept
        ' row lies at or below 90.
        Dim xf_CandelaMirrored(xl_IndexAt90, lHorNum) As Single
        Dim xl_Hor As Integer
        Dim xl_Zns As Integer
        For xl_Hor = 0 To DC.lHorNum - 1
            For xl_Zns = 0 To xl_IndexAt90 - 1
                xf_CandelaMirrored(xl_Zns, xl_Hor) = DC.lData(xl_Zns, xl_Hor)
            Next
        Next

        CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, xf_CandelaMirrored)
        DC.InvalidateCalculations()

    End Sub

    ''' <summary>
    ''' Rebuilds the table over the vertical angles in DC.lVertA from the index DC.B reports for 90
    ''' through the one for -90, inclusive. Each value is recomputed through DC.B.GetCAFromB, not
    ''' copied from lData. Missing 90 or -90 throws.
    ''' </summary>
    Public Sub RemoveUpperHemiSphereOfDataTypeB()
        'Type C 'removes los' at 90 degreess creating an 'open bottom fixture
        'Type B does this ia +90* to -90*
        Dim xl_Start As Integer = DC.B.GetVerticalIndex(90)
        Dim xl_Stop As Integer = DC.B.GetVerticalIndex(-90)
        Dim xf_Verticals() As Single = DC.lVertA

        If xl_Stop = -1 Then
            'Bad
            Throw New Exception("Vertical angle -90 not found in Type B.")
        End If

        If xl_Start = -1 Then
            'Bad
            Throw New Exception("Vertical angle 90 not found in Type B.")
        End If

        Dim lHorNum As Integer = DC.lHorNum
        Dim lhorA() As Single = DC.lhorA
        'Remove verticals from 90 to -90
        Dim newVerticalCount As Integer = 0
        Dim newVerticals(0) As Single
        Dim currentVerticalArrayIndex As Integer = 0
        ' If the 90 index is greater than the -90 index the loop runs zero times, and the
        ' committed table has no vertical rows.
        For i As Integer = xl_Start To xl_Stop
            If currentVerticalArrayIndex > 0 Then
                ReDim Preserve newVerticals(currentVerticalArrayIndex)
            End If
            newVerticals(currentVerticalArrayIndex) = DC.lVertA(i)
            currentVerticalArrayIndex += 1
            newVerticalCount += 1
        Next

        Dim CalculatedData(newVerticalCount, lHorNum) As Single

        For currentHori As Integer = 0 To lHorNum - 1
            For currentVerticalCount As Integer = 0 To newVerticalCount - 1
                Dim H As Single = lhorA(currentHori)
                Dim V As Single = newVerticals(currentVerticalCount)
                ' Values come from DC.B.GetCAFromB at each kept vertical and every existing
                ' horizontal, so the result depends on DC.B's state, not on DC.lData.
                CalculatedData(currentVerticalCount, currentHori) = DC.B.GetCAFromB(V, H)

            Next
        Next

        ' newVerticals grew by ReDim Preserve one element per kept angle, so it has exactly
        ' newVerticalCount entries here.
        CopyToDataClass(lHorNum, newVerticalCount, newVerticals, lhorA, CalculatedData)
        DC.InvalidateCalculations()
    End Sub

    ''' <summary>
    ''' Removes one vertical row whose angle equals vertAngle, shrinking the vertical count by one.
    ''' If the angle appears more than once, only its first occurrence is dropped. It throws if DC.C
    ''' reports no such vertical angle.
    ''' </summary>
    Public Sub RemoveHorizontalAngle(ByVal vertAngle As Single)
        If DC.C.GetVerticalIndex(vertAngle) = -1 Then
            'bad
            Throw New Exception("Vertical angle 90 not found.")
        End If
        Dim lHorNumNew As Integer = DC.lHorNum
        Dim lVertNumNew As Integer = DC.lVertNum - 1
        Dim lVertANew() As Single
        Dim lHorANew() As Single = DC.lhorA
        ReDim Preserve lVertANew(lVertNumNew)

        Dim l_Data(lVertNumNew, lHorNumNew) As Single
        Dim Count As Integer = 0
        For xl_Hor = 0 To DC.lHorNum - 1
            Count = 0
            Dim setLastToTrue As Boolean = False
            For xl_Zns As Integer = 0 To DC.lVertNum - 1
                ' Rows with other angles are copied in order, and Count packs them without the
                ' dropped row; lVertANew is rewritten with the same values for every column.
                If DC.lVertA(xl_Zns) <> vertAngle Then
                    lVertANew(Count) = DC.lVertA(xl_Zns)
                    l_Data(Count, xl_Hor) = DC.lData(xl_Zns, xl_Hor)
                    Count += 1
                Else
                    ' setLastToTrue marks that the first match was already skipped, so later rows
                    ' with the same angle are kept: 0,45,90,90 becomes 0,45,90.
                    If DC.lVertA(xl_Zns) = vertAngle AndAlso setLastToTrue <> False Then
                        lVertANew(Count) = DC.lVertA(xl_Zns)
                        l_Data(Count, xl_Hor) = DC.lData(xl_Zns, xl_Hor)
                        Count += 1
                    Else
                        If DC.lVertA(xl_Zns) = vertAngle AndAlso setLastToTrue = False Then
                            setLastToTrue = True
                        End If

                    End If
                End If

            Next
        Next

        CopyToDataClass(lHorNumNew, lVertNumNew, lVertANew, lHorANew, l_Data)
        DC.InvalidateCalculations()
    End Sub


    ''' <summary>
    ''' Widens the table to a full sphere. It adds upper rows when CreateUpper is set and the
    ''' verticals end below 180, adds lower rows when they start at 90, and fills horizontals to
    ''' 0..360 by copying or reflection. A horizontal set ending somewhere other than 90 or 180,
    ''' such as 360, is left as it is.
    ''' </summary>
    Public Sub CreateFullSphereOfData(ByVal CreateUpper As Boolean)
        'Add in rest of data to present vertical array in IESNA orientation
        Dim xl_HorizontalAngleCount As Integer
        Dim xl_VerticalAngleCount As Integer

        '****Create the 'TOP' area (90 to 180 deg) data by
        '****Doubling expanding the 0 to 90 LED if less than <180 deg
        If DC.lVertA(DC.lVertNum - 1) < 180 Then
            'Create Upper
            If CreateUpper Then
                CreateUpperHemiSphereOfData()
            End If

        End If

        'Create 'bottom' values to vertical table if starting at 90 to 0 deg
        If DC.lVertA(0) = 90 Then
            ' This check runs after the upper pass, so a set such as 90..180 gets its lower half
            ' here.
            CreateLowerHemiSphereOfData()
        End If

        '****Create the 'BOTTOM' area (0 to 180 deg) data by
        '****Creating a horizontal array for the 180 to 360 deg
        '****Adding an angle here actually creates a 3rd 2 deg interval
        Dim lHorNum As Integer = DC.lHorNum
        Dim lVertNum As Integer = DC.lVertNum
        Dim lVertA() As Single = DC.lVertA
        Dim lhorA() As Single = DC.lhorA
        Dim xl_Hor As Integer

        ' A single column is spread to 37 horizontals 0,10,…,360, each a copy of column 0, so the
        ' table stays axially symmetric.
        If lHorNum = 1 Then
            'need to create one, complete with at least 36 horizontal angles
            xl_HorizontalAngleCount = 37
            lHorNum = xl_HorizontalAngleCount
            ReDim Preserve lhorA(xl_HorizontalAngleCount)
            'calculation sampling is ever ten degrees

            Dim l_Data(lVertNum, xl_HorizontalAngleCount) As Single

            For xl_Ang = 0 To xl_HorizontalAngleCount - 1
                lhorA(xl_Ang) = xl_Ang * 10
                xl_VerticalAngleCount += 1
            Next

            For xl_Hor = 0 To lHorNum - 1
                'Fill top data.
                For xl_Zns = 0 To DC.lVertNum - 1
                    l_Data(xl_Zns, xl_Hor) = DC.lData(xl_Zns, 0)
                Next
            Next

            CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, l_Data)

        Else


            ' Builds four quadrants from 0..90: angles 0..90, then 180-a, 360-t and 540-t
            ' reflections. A parallel list keeps the measured angle each entry copies. With
            ' 0,45,90 the angles become 0,45,90,135,180,225,270,315,360 (4n-3 entries), and the
            ' source list is 0,45,90,45,0,45,90,45,0.
            If lhorA(lHorNum - 1) = 90 Then
                'need to end radial array
                'Ok, lets make a rebust function to take all radial angels from 90 - 360
                'and build a new one.

                Dim tempAngleList As New List(Of Single) 'first angle is 0.    This is the flattened array
                Dim actualAngles As New List(Of Single)  'first angle is 0     These are corresponding actual measured horizontals (the unique quarter)
                Dim newHorizontalCount As Integer = lHorNum * 3 - 3


                'Populate the first quardrant like normal
                For xl_Hor = 0 To DC.lHorNum - 1
                    tempAngleList.Add(lhorA(xl_Hor))
                    actualAngles.Add(lhorA(xl_Hor))
                Next

                Dim offset As Integer = lHorNum - 1
                'Populate the second
                For i As Integer = offset - 1 To 0 Step -1
                    Dim A As Single = lhorA(i)
                    Dim nA As Single = 90 - lhorA(i) + 90
                    Dim nACd As Single = lhorA(i)
                    tempAngleList.Add(nA)
                    actualAngles.Add(nACd)
                Next

                'Populate the third
                Dim offset2 As Integer = lHorNum * 2 - 2
                ' Reflects the second quadrant's angles about 180 (nA = 360 - t), reading them
                ' back from the list already built, with their source angles carried along.
                For i As Integer = offset2 - 1 To offset Step -1
                    Dim A As Single = tempAngleList(i)
                    Dim nA As Single = 180 - tempAngleList(i) + 180
                    Dim nACd As Single = actualAngles(i)
                    tempAngleList.Add(nA)
                    DC.C.GetHorizontalIndex(actualAngles(xl_Hor))
                    actualAngles.Add(nACd)
                Next

                'Populate the last quarter
                For i As Integer = (lHorNum * 3 - 3) - 1 To offset2 Step -1
                    Dim A As Single = tempAngleList(i)
                    Dim nA As Single = 270 - tempAngleList(i) + 270
                    Dim nACd As Single = actualAngles(i)
                    tempAngleList.Add(nA)
                    actualAngles.Add(nACd)
                Next

                Dim newDataArray(lVertNum, tempAngleList.Count) As Single

                'Just add in the dataset, binning what we need.
                'Use the existing binning since it will be close to existing step size that way.
                For i As Integer = 0 To tempAngleList.Count - 1

                    For j As Integer = 0 To DC.lVertNum - 1
                        Dim angleOfInterest As Single = actualAngles(i)
                        Dim dataIndex As Integer = -1
                        ' The first entry with the same source angle is always among the original
                        ' quarter, so each column copies measured data; the 135 column gets the 45
                        ' column's values.
                        For x As Integer = 0 To actualAngles.Count - 1
                            If (actualAngles(x) = angleOfInterest) Then
                                dataIndex = x
                                Exit For
                            End If
                        Next

                        If dataIndex >= 0 Then
                            newDataArray(j, i) = DC.lData(j, dataIndex)
                        End If

                    Next
                Next

                ' The angle list is passed whole, so CopyToDataClass takes all 4n-3 angles; the
                ' data grid has one spare row and column.
                CopyToDataClass(tempAngleList.Count, lVertNum, lVertA, tempAngleList.ToArray(), newDataArray, True)


            ElseIf lhorA(lHorNum - 1) = 180 Then
                'Data ends a 180 deg.  Add in values from 2 deg to 180 in descending order
                '*Properly handle additional members in the lHorAnglesA() table
                '*as more angles are added; size the table accordingly.
                xl_HorizontalAngleCount = (lHorNum * 2) - 1
                lHorNum = xl_HorizontalAngleCount
                ReDim Preserve lhorA(xl_HorizontalAngleCount)
                'Create the remaining table values.
                Dim x As Integer
                Dim y As Integer

                '****Create the 'BOTTOM' area (180 to 360 deg) DATA by
                '****mirroring the 180 to 0 data.
                'copy the old data into the new location.  zeros the unwindowed halfsphere
                Dim xf_CandelaMirrored(lVertNum, xl_HorizontalAngleCount) As Single

                ' Angles after 180 are 360 minus the earlier angles in reverse order, so 0,90,180
                ' becomes 0,90,180,270,360 (2n-1 entries).
                x = DC.lHorNum - 2
                For y = DC.lHorNum To xl_HorizontalAngleCount - 1
                    Dim nA As Single = 180 - DC.lhorA(x) + 180
                    lhorA(y) = nA
                    x -= 1
                Next

                For xl_Hor = 0 To DC.lHorNum - 1
                    For xl_Zns = 0 To DC.lVertNum - 1
                        xf_CandelaMirrored(xl_Zns, xl_Hor) = DC.lData(xl_Zns, xl_Hor)
                    Next
                Next

                'write copy of data into mirrored part of matrix
                x = DC.lHorNum - 2
                ' Mirrored columns take data from the same reversed source index, so 270 copies 90
                ' and 360 copies 0.
                For y = DC.lHorNum To xl_HorizontalAngleCount - 1

                    Dim nA As Single = lhorA(y)
                    For xl_Zns = 0 To DC.lVertNum - 1
                        xf_CandelaMirrored(xl_Zns, y) = DC.lData(xl_Zns, x)
                    Next
                    x -= 1

                Next

                CopyToDataClass(lHorNum, lVertNum, lVertA, lhorA, xf_CandelaMirrored)
            Else
                'Transaction verticals do nothing ...must end at 90 or 180.
                Dim lastAngle As Single = lhorA(lHorNum - 1)
            End If
        End If

    End Sub
#End Region

#Region "Converting"
    ''' <summary>
    ''' Has DC.B compute its web and loads DC's working arrays from it. The vertical angles are
    ''' stored in reverse order (DC.lVertA(x) takes DC.B.Verticals(VerticalCount-1-x)), and the
    ''' candela grid is copied index for index. Values are rounded to integers and the table is
    ''' marked as Type B. It always returns True.
    ''' </summary>
    Public Function ConvertOriginalToCalcedTypeB() As Boolean
        'Previous code did not handle IESNA type 1 or 2 cases
        'correctly when that situation arose.  It must be retro.
        Dim Retro As Boolean = True

        ' Called unconditionally, unlike the Type C path, which only calculates when no
        ' horizontals exist yet.
        DC.B.CalculatePhotometricWeb()

        Dim x As Integer

        DC.lHorNum = DC.B.HorizontalCount
        ReDim DC.lhorA(DC.lHorNum)
        For x = 0 To DC.lHorNum - 1
            DC.lhorA(x) = DC.B.Horizontals(x)
        Next
        DC.lVertNum = DC.B.VerticalCount

        ReDim DC.lVertA(DC.lVertNum - 1)
        Dim i As Integer = DC.lVertNum - 1
        For x = 0 To DC.lVertNum - 1
            DC.lVertA(x) = DC.B.Verticals(i)
            i -= 1
        Next
        ReDim DC.lData(DC.lVertNum - 1, DC.lHorNum - 1)
        'Note: Type B seemingly doubles the point count at each vertical.  Type C seemingly has half that count.
        Dim Cd As Single
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                ' Row x of DC.lData holds DC.B.Candelas row x, while DC.lVertA(x) holds the angle
                ' from the opposite end of DC.B.Verticals.
                Cd = DC.B.Candelas(currentVertical, currentHorizontal)
                DC.lData(currentVertical, currentHorizontal) = Cd
            Next
        Next
        ' RoundCdTable rounds half to even and throws OverflowException for values outside the
        ' Integer range.
        RoundCdTable()

        DC.PhotometryTypeStr = "B"
        DC.PhotometryType = Enums.FormatTypes.TypeB

        DC.InvalidateCalculations()

        Return True
    End Function
    ''' <summary>
    ''' Loads DC's working arrays from DC.C in the same order, rounds to integers, marks the table
    ''' as Type C and invalidates calculations. It always returns True.
    ''' </summary>
    Public Function ConvertOriginalToCalcedTypeC() As Boolean
        Dim Retro As Boolean = True

        'Force type 'C' calc
        If DC.C.HorizontalCount = 0 Then
            ' The web is calculated only when DC.C has no horizontals, so an existing DC.C result
            ' is reused as it is.
            DC.C.CalculatePhotometricWeb()
        End If

        DC.lHorNum = DC.C.HorizontalCount
        ReDim DC.lhorA(DC.lHorNum - 1)
        Dim x As Integer
        For x = 0 To DC.lHorNum - 1
            DC.lhorA(x) = DC.C.Horizontals(x)
        Next
        DC.lVertNum = DC.C.VerticalCount
        ReDim DC.lVertA(DC.lVertNum - 1)
        For i As Integer = 0 To DC.lVertNum - 1
            DC.lVertA(i) = DC.C.Verticals(i)
        Next

        ReDim DC.lData(DC.lVertNum - 1, DC.lHorNum - 1)

        Dim Cd As Single

        For currentHori As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                Cd = DC.C.Candelas(currentVertical, currentHori)
                DC.lData(currentVertical, currentHori) = Cd
            Next
        Next

        RoundCdTable()

        DC.PhotometryTypeStr = "C"
        DC.PhotometryType = Enums.FormatTypes.TypeC

        DC.InvalidateCalculations()

        Return True
    End Function
#End Region

#Region "matrix Math"
    ''' <summary>
    ''' Sets every cell whose vertical angle is at or below the given angle to 0, in place and
    ''' without invalidating calculations.
    ''' </summary>
    Public Sub ZeroOutCdAtAndBelowThisVertAngle(ByVal angle As Single)
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                If DC.lVertA(currentVertical) <= angle Then
                    DC.lData(currentVertical, currentHorizontal) = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Same as above for vertical angles at or above the given angle, boundary included.
    ''' </summary>
    Public Sub ZeroOutCdAtAndAboveThisVertAngle(ByVal angle As Single)
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                If DC.lVertA(currentVertical) >= angle Then
                    DC.lData(currentVertical, currentHorizontal) = 0
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Zeroes only rows whose angle exactly equals the given value; with no exact float match
    ''' nothing changes.
    ''' </summary>
    Public Sub ZeroOutCdAtThisVertAngle(ByVal angle As Single)
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                If DC.lVertA(currentVertical) = angle Then
                    DC.lData(currentVertical, currentHorizontal) = 0
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Scales every positive cell and sets non-positive cells to 0. The result is rounded to an
    ''' integer half to even, so 5 × 0.5 = 2.5 gives 2 and 151.5 gives 152. Writes are in place with
    ''' no invalidation.
    ''' </summary>
    Public Sub MultipleCandelaTable(ByVal mult As Single)
        Dim Cd As Single
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                Cd = DC.lData(currentVertical, currentHorizontal)
                If Cd <= 0 Then
                    DC.lData(currentVertical, currentHorizontal) = 0
                Else
                    DC.lData(currentVertical, currentHorizontal) = CInt(Cd * mult)
                End If
            Next
        Next

    End Sub
    ''' <summary>
    ''' Same scaling limited to rows whose vertical angle lies in the inclusive range; rows outside
    ''' keep their values, negatives included.
    ''' </summary>
    Public Sub MultipleCandelaTableInRange(ByVal mult As Single, ByVal startingVerticalAngle As Single, ByVal endingVerticalAngle As Single)
        Dim Cd As Single
        For currentHorizontal As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                If DC.lVertA(currentVertical) >= startingVerticalAngle AndAlso DC.lVertA(currentVertical) <= endingVerticalAngle Then
                    Cd = DC.lData(currentVertical, currentHorizontal)
                    If Cd <= 0 Then
                        DC.lData(currentVertical, currentHorizontal) = 0
                    Else
                        DC.lData(currentVertical, currentHorizontal) = CInt(Cd * mult)
                    End If
                End If
            Next
        Next
    End Sub

#End Region

#Region "RoundData"
    ''' <summary>
    ''' Rounds every cell to an integer with CInt, half to even, so 2.5 → 2 and 3.5 → 4. Values
    ''' beyond the Integer range throw OverflowException.
    ''' </summary>
    Sub RoundCdTable()
        '*******Take the CD Table and round it to integers
        For currentHori As Integer = 0 To DC.lHorNum - 1
            For currentVertical As Integer = 0 To DC.lVertNum - 1
                DC.lData(currentVertical, currentHori) = CInt(DC.lData(currentVertical, currentHori))
            Next
        Next
    End Sub
#End Region

#Region "Modify"
    ''' <summary>
    ''' Sets one cell addressed by exact angle values, using the first matching horizontal and
    ''' vertical. It returns False and changes nothing if either angle is missing. The write
    ''' bypasses CopyToDataClass, so calculations are not invalidated.
    ''' </summary>
    Public Function ModifyOriginalCdValue(ByVal vert As Single, ByVal hor As Single, ByVal Cd As Single) As Boolean
        'returns true if the modification occurred
        Dim ret As Boolean = False

        Dim ih As Integer = -1
        Dim iv As Integer = -1

        For y As Integer = 0 To DC.lHorNum - 1
            If DC.lhorA(y) = hor Then
                ih = y
                Exit For
            End If
        Next

        For y As Integer = 0 To DC.lVertNum - 1
            If DC.lVertA(y) = vert Then
                iv = y
                Exit For
            End If
        Next

        If ih >= 0 AndAlso iv >= 0 Then
            DC.lData(iv, ih) = Cd
            ret = True
        End If
        Return ret
    End Function
#End Region
End Class
