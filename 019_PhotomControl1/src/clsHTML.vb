''' <summary>
''' Builds HTML table fragments from the photometric data in the DataClass given to the constructor:
''' candela grids, average luminance, zonal lumen tables and summaries, an LCS table, a flood
''' summary and illuminance at a distance. Each Write method reads the shared DC field, appends
''' markup to a StringBuilder or string, and returns the finished fragment. None of the methods
''' assigns anything to DC, so the methods can be called in any order once the instance exists.
''' Colouring comes only from CSS class names such as bCAMax, bCABeam, bCAField and bCAOther, which
''' the host page has to define. WriteIllAtaDistance is the one method that writes back to an
''' argument.
''' </summary>
Friend Class clsHTML
    ''' <summary>
    ''' Every Write method reads its data through this field, and it is assigned only in New, so it
    ''' has to hold an object before any method runs or the first DC member access throws a
    ''' NullReferenceException.
    ''' </summary>
    Private DC As DataClass

    ''' <summary>
    ''' One kept column of the Type C grid. index points back into the DC.C candela matrix and angle
    ''' is the label shown, so thinning the columns never loses the link to the right matrix column.
    ''' </summary>
    Private Structure horColumn
        Dim index As Integer
        Dim angle As Single
    End Structure


    ''' <summary>
    ''' Mytype picks one of five layouts: TypeB, TypeC, Original, TypeBAxial, or a plain fallback
    ''' grid. An increment of zero or less means no filtering. A positive increment keeps only the
    ''' angles that pass the branch's test. With AddJavaScriptLinks on, cells get onclick calls to
    ''' ClickVertical, ClickHorizontal or ClickCandela, which the host page must provide. The tables
    ''' are row-major: each data row opens with "&lt;/tr&gt;&lt;tr&gt;", which closes the previous
    ''' row, and a final "&lt;/tr&gt;&lt;/table&gt;" closes the last one.
    ''' </summary>
    Public Function WriteCATable(ByRef Mytype As Enums.CdTableTypes, Optional UseColors As Boolean = True, Optional UseTableHeader As Boolean = True, Optional RoundCdValues As Boolean = True, Optional HorAngleIncrement As Single = -1, Optional VertAngleIncrement As Single = -1, Optional AddJavaScriptLinks As Boolean = False, Optional IgnoreMultiplier As Boolean = False) As String
        Dim decPrecision As Integer = 0
        Dim Style As String = ""
        Dim HorNum As Short
        Dim I As Short, j As Short
        Dim VertNum As Short
        Dim Cd As Single
        Dim AddString As String = ""
        Dim R As New System.Text.StringBuilder()

        ' The three tests run in order, so the smallest matching threshold wins. A maximum of 200
        ' leaves 0, 50 gives 1, 7 gives 3 and 3 gives 4. Only a precision of 0 allows integer
        ' rounding in the cell code below.
        If DC.C.MaxCdValue < 100 Then decPrecision = 1
        If DC.C.MaxCdValue < 10 Then decPrecision = 3
        If DC.C.MaxCdValue < 5 Then decPrecision = 4

        If Mytype = Enums.CdTableTypes.TypeB Then


            'determine half Number:
            If DC.B.Quadrants(1) Then
                VertNum = DC.B.VerticalCount - 1
            Else
                VertNum = (DC.B.VerticalCount - 1) / 2
            End If
            ' For a grid whose peak is under 500 cd, integer rounding is turned off, so every cell
            ' goes through ToPrettyNumber with decPrecision instead of CInt. This overrides the
            ' caller's RoundCdValues only inside this call.
            If DC.B.MaxCdValue < 500 Then RoundCdValues = False

            VertNum = DC.B.VerticalCount - 1
            HorNum = DC.B.HorizontalCount - 1

            ' HorNum here ends as the last index among the angles that are exact multiples of the
            ' increment; it is only used for the header colspan.
            If HorAngleIncrement > 0 Then
                'count number of horizontal angles with the specified increment from the file:
                HorNum = -1
                ' IEEERemainder returns 0 only for exact multiples. With horizontals 0,5,...,90
                ' and an increment of 10, only 0,10,...,90 count. That gives ten hits, so HorNum
                ' ends at 9.
                For j = 0 To DC.B.HorizontalCount - 1
                    If System.Math.IEEERemainder(DC.B.Horizontals(j), HorAngleIncrement) = 0 Then HorNum += 1
                Next
            Else
                HorNum = DC.B.HorizontalCount - 1
            End If


            ' This is the only grid given width 100%. The Type C and Original grids size to their
            ' content.
            R.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' width='100%'>")
            If UseTableHeader Then
                ' The colspan is HorNum + 2, which covers the angle-label column plus HorNum + 1
                ' kept columns. In the 0..90 by 10 example that is 11.
                R.AppendLine("<tr><th colspan='" & HorNum + 2 & "'><div class='bSectionHeader'>" & CandelaText & " Table - Type B</div></TH></tr><tr><td>&nbsp;</td>")
            Else
                R.AppendLine("<tr><td>&nbsp;</td>")
            End If

            ' This check comes after the table start and header row are already written. The
            ' message cell is added to that open row, the table is closed, and the method returns
            ' before any angles are written.
            If DC.HasFloodData = False Then
                R.AppendLine("<td NOWRAP class='bCAHeaderTop'>No Type B Data Available, check amount of down light.</td></tr></table>")
                Return R.ToString()
            End If

            ' AddString is still its initial empty string here, because in this branch it is set
            ' only inside the row loop below. The Type B header cells therefore carry no onclick.
            For j = 0 To DC.B.HorizontalCount - 1
                Dim useH As Boolean = True
                Dim Hor As Single = DC.B.Horizontals(j)
                ' When there is only one horizontal angle the filter is skipped, so that single
                ' header column is kept even if it is not a multiple of the increment.
                If HorAngleIncrement > 0 And DC.B.HorizontalCount > 1 Then
                    If System.Math.IEEERemainder(Hor, HorAngleIncrement) = 0 = False Then useH = False
                End If
                If useH Then
                    If AddJavaScriptLinks Then
                    End If
                    R.AppendLine("<td nowrap class='bCAHeaderTop'" & AddString & ">" & Hor & "</td>")
                End If
            Next
            ' UseVert and UseHorizontal are reset at the top of each pass, so a rejected angle
            ' never carries over to the next row or column.
            Dim UseVert As Boolean = False, UseHorizontal As Boolean = False
            For I = 0 To DC.B.VerticalCount - 1
                UseVert = True
                Dim Vert As Single = DC.B.Verticals(I)
                ' Rows use the same exact-multiple test as the columns. With verticals every 2.5
                ' degrees and an increment of 10, rows 0, 10, 20 and so on are kept.
                If VertAngleIncrement > 0 Then
                    If System.Math.IEEERemainder(Vert, VertAngleIncrement) = 0 = False Then UseVert = False
                End If
                If UseVert Then
                    'CLICKABLE ROW:
                    If AddJavaScriptLinks Then AddString = "onclick=""ClickVertical(" & Vert & ");"" "
                    ' Once links are on, AddString keeps the last value assigned, which is this
                    ' row handler for the label cell and the candela handler for each data cell.
                    ' When links are off it stays empty for the whole method.
                    R.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & AddString & ">" & Vert & "</td>")

                    For j = 0 To DC.B.HorizontalCount - 1
                        UseHorizontal = True

                        If HorAngleIncrement > 0 Then
                            If System.Math.IEEERemainder(DC.B.Horizontals(j), HorAngleIncrement) = 0 = False Then UseHorizontal = False
                        End If

                        If UseHorizontal Then
                            'pick up cd value:
                            Cd = DC.B.Candelas(I, j)
                            ' Dividing by DC.CandelaMult undoes the multiplier. With a multiplier
                            ' of 2, a stored 1000 shows as 500. The colour tests below then
                            ' compare the adjusted value.
                            If IgnoreMultiplier Then Cd = Cd * (1 / DC.CandelaMult)
                            ' Thresholds are tested from highest to lowest, so each cell gets the
                            ' first class it reaches. A value equal to MaxCdValue is bCAMax even
                            ' if it also clears the beam level. If UseColors is off, Style keeps
                            ' its initial empty string and no class attribute is written.
                            If UseColors Then
                                If Cd >= DC.B.MaxCdValue Then
                                    Style = "class='bCAMax'"
                                ElseIf Cd >= DC.B.CandelaValue_Beam Then
                                    Style = "class='bCABeam'"
                                ElseIf Cd >= DC.B.CandelaValue_Field Then
                                    Style = "class='bCAField'"
                                Else
                                    Style = "class='bCAOther'"
                                End If
                            End If
                            ' The onclick passes the candela after the multiplier adjustment but
                            ' before rounding, so the handler sees the unrounded figure.
                            If AddJavaScriptLinks Then AddString = "onclick=""ClickCandela(" & Vert & "," & DC.B.Horizontals(j) & "," & Cd & ");"" "
                            ' CInt rounds half to even, so 1234.5 becomes 1234 and 1235.5 becomes
                            ' 1236. Either result is stored back into the Single Cd, so the cell
                            ' text is the Single's default string form.
                            If RoundCdValues And decPrecision = 0 Then
                                Cd = CInt(Cd)
                            Else
                                Cd = ToPrettyNumber(Cd, decPrecision)
                            End If
                            ' Append rather than AppendLine keeps all cells of a row on one source
                            ' line. The browser renders it the same either way.
                            R.Append("<td " & Style & AddString & ">" & Cd & "</td>")
                        End If
                    Next
                End If
            Next
            R.AppendLine("</tr></table>")
        ElseIf Mytype = Enums.CdTableTypes.TypeC Then

            ' The Type C branch builds an explicit list of kept columns (HorA) up front. The
            ' header and every row then walk that list, so they stay the same width.
            HorNum = DC.C.HorizontalCount - 1

            ' Same 500 cd rule as Type B, this time using the DC.C peak.
            If DC.C.MaxCdValue < 500 Then RoundCdValues = False

            'we want to reduce the amount of columns by adding only every n-degree column..
            Dim HorA As New List(Of horColumn)
            ' Columns are thinned by distance from the last kept angle, not by exact multiples.
            ' For horizontals 0..180 every 5 degrees and an increment of 20, the kept angles are
            ' 0,20,40,60,80,90,110,130,150,170,180.
            If HorAngleIncrement > 0 Then
                Dim HC As horColumn
                HC.index = 0
                ' j has not been used yet in this branch, so it is still 0. The first kept column
                ' is therefore always index 0.
                HC.angle = DC.C.Horizontals(j)
                HorA.Add(HC)
                HorNum = 0
                Dim dd As Single = 0
                ' The loop stops at HorizontalCount - 2 so the last angle is added exactly once,
                ' by HC2 below, whatever its distance from the previous kept angle.
                For j = 1 To DC.C.HorizontalCount - 2
                    ' The 90 and 180 tests force those planes in even when they are closer than
                    ' the increment. After such a forced angle, dd restarts from it, which is why
                    ' 110 follows 90 in the example above.
                    If DC.C.Horizontals(j) >= dd + HorAngleIncrement Or DC.C.Horizontals(j) = 90 Or DC.C.Horizontals(j) = 180 Then
                        Dim HCc As horColumn
                        HCc.index = j
                        HCc.angle = DC.C.Horizontals(j)
                        HorA.Add(HCc)
                        dd = DC.C.Horizontals(j)
                    End If
                Next
                Dim HC2 As horColumn
                HC2.index = DC.C.HorizontalCount - 1
                HC2.angle = DC.C.Horizontals(DC.C.HorizontalCount - 1)
                ' When there is a single angle, index 0 was already added above, so adding HC2
                ' again would duplicate the column.
                If DC.C.HorizontalCount > 1 Then HorA.Add(HC2)
                ' Here HorNum is the last index of the kept columns, so the colspan below covers
                ' the label column and the kept columns, as in the unfiltered case.
                HorNum = HorA.Count - 1
            Else
                ' Without an increment, every horizontal index is copied into HorA in order, so
                ' the row code below can use the same list in both cases.
                HorNum = DC.C.HorizontalCount - 1
                For j = 0 To DC.C.HorizontalCount - 1
                    Dim HC As horColumn
                    HC.index = j
                    HC.angle = DC.C.Horizontals(j)
                    HorA.Add(HC)
                Next
            End If
            R.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
            If UseTableHeader Then
                R.AppendLine("<tr><th colspan='" & HorNum + 2 & "'><div class='bSectionHeader'>" & CandelaText & " Table - Type C</div></TH></tr><tr><td class='bCAHeaderTop'>&nbsp;</td>")
            Else
                R.AppendLine("<tr><td>&nbsp;</td>")
            End If


            ' Header cells come from HorA, and with links on each one calls ClickHorizontal with
            ' its angle.
            For j = 0 To HorA.Count - 1
                Dim Hor As Single = HorA(j).angle
                If AddJavaScriptLinks Then AddString = "onclick=""ClickHorizontal(" & Hor & ");"" "
                R.AppendLine("<td nowrap class='bCAHeaderTop'" & AddString & ">" & Hor & "</td>")
            Next
            Dim UseVert As Boolean = False, UseHorizontal As Boolean = False
            For I = 0 To DC.C.VerticalCount - 1
                UseVert = True
                Dim Vert As Single = DC.C.Verticals(I)
                If VertAngleIncrement > 0 Then
                    If System.Math.IEEERemainder(Vert, VertAngleIncrement) = 0 = False Then UseVert = False
                End If
                If UseVert Then
                    'CLICKABLE ROW:
                    If AddJavaScriptLinks Then AddString = "onclick=""ClickVertical(" & Vert & ");"" "
                    R.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & AddString & ">" & Vert & "</td>")

                    For j = 0 To HorA.Count - 1
                        UseHorizontal = True

                        If HorAngleIncrement > 0 And DC.C.HorizontalCount > 1 Then
                        End If

                        If UseHorizontal Then
                            'pick up cd value:
                            Try
                                ' The candela is read through the kept column's stored index. If
                                ' the read throws, the cell shows -1 instead of aborting the whole
                                ' table.
                                Cd = DC.C.Candelas(I, HorA(j).index)
                            Catch ex As Exception
                                Cd = -1
                            End Try
                            If IgnoreMultiplier Then Cd = Cd * (1 / DC.CandelaMult)
                            If UseColors Then
                                ' The peak comes from DC.C, but the beam and field levels come
                                ' from DC.B and apply only when flood data exists. Without flood
                                ' data, any value under the DC.C peak is styled bCAOther.
                                If Cd >= DC.C.MaxCdValue Then
                                    Style = "class='bCAMax'"
                                ElseIf Cd >= DC.B.CandelaValue_Beam And DC.HasFloodData Then
                                    Style = "class='bCABeam'"
                                ElseIf Cd >= DC.B.CandelaValue_Field And DC.HasFloodData Then
                                    Style = "class='bCAField'"
                                Else
                                    Style = "class='bCAOther'"
                                End If
                            End If
                            If AddJavaScriptLinks Then AddString = "onclick=""ClickCandela(" & Vert & "," & HorA(j).angle & "," & Cd & ");"" "
                            If RoundCdValues And decPrecision = 0 Then
                                Cd = CInt(Cd)
                            Else
                                Cd = ToPrettyNumber(Cd, decPrecision)
                            End If
                            R.Append("<td " & Style & AddString & ">" & Cd & "</td>")
                        End If
                    Next

                End If
            Next
            R.AppendLine("</tr></table>")
        ElseIf Mytype = Enums.CdTableTypes.Original Then
            ' HorNum is assigned twice, and the second assignment leaves lHorNum - 1. The header
            ' colspan is then lHorNum + 1: one label column plus every stored column.
            HorNum = DC.lHorNum 'total possible
            HorNum = DC.lHorNum - 1
            '3.7.46:
            R.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
            If UseTableHeader Then
                R.AppendLine("<tr><th colspan='" & HorNum + 2 & "'><div class='bSectionHeader'>" & CandelaText & " Table - Type C</div></TH></tr><tr><td class='bCAHeaderTop'>&nbsp;</td>")
            Else
                R.AppendLine("<tr><td>&nbsp;</td>")
            End If

            ' This branch draws straight from the lhorA, lVertA and lData arrays with no
            ' filtering. Both increment arguments are ignored here.
            For j = 0 To DC.lHorNum - 1
                Dim Hor As Single = DC.lhorA(j)
                If AddJavaScriptLinks Then AddString = "onclick=""ClickHorizontal(" & Hor & ");"" "
                R.AppendLine("<td nowrap class='bCAHeaderTop'" & AddString & ">" & Hor & "</td>")
            Next
            Dim UseVert As Boolean = False, UseHor As Boolean = False
            For I = 0 To DC.lVertNum - 1
                UseVert = True
                Dim Vert As Single = DC.lVertA(I)
                UseVert = True
                If UseVert Then
                    'CLICKABLE ROW:
                    If AddJavaScriptLinks Then AddString = "onclick=""ClickVertical(" & Vert & ");"" "
                    R.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & AddString & ">" & Vert & "</td>")

                    For j = 0 To DC.lHorNum - 1
                        UseHor = True


                        If UseHor Then
                            'pick up cd value:
                            Cd = DC.lData(I, j)
                            If IgnoreMultiplier Then Cd = Cd * (1 / DC.CandelaMult)
                            If UseColors Then
                                If Cd >= DC.C.MaxCdValue Then
                                    Style = "class='bCAMax'"
                                ElseIf Cd >= DC.B.CandelaValue_Beam And DC.HasFloodData Then
                                    Style = "class='bCABeam'"
                                ElseIf Cd >= DC.B.CandelaValue_Field And DC.HasFloodData Then
                                    Style = "class='bCAField'"
                                Else
                                    Style = "class='bCAOther'"
                                End If
                            End If
                            If AddJavaScriptLinks Then AddString = "onclick=""ClickCandela(" & Vert & "," & DC.lhorA(j) & "," & Cd & ");"" "
                            If RoundCdValues And decPrecision = 0 Then
                                Cd = CInt(Cd)
                            Else
                                Cd = ToPrettyNumber(Cd, decPrecision)
                            End If
                            R.Append("<td " & Style & AddString & ">" & Cd & "</td>")
                        End If
                    Next

                End If
            Next
            R.AppendLine("</tr></table>")
        ElseIf Mytype = Enums.CdTableTypes.TypeBAxial Then
            'we show 90/180 axis for type B:
            R.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' >" & "<tr>")
            ' A colspan of 4 matches the four columns of the axial layout: horizontal, candela,
            ' vertical, candela.
            If UseTableHeader Then
                R.AppendLine("<th colspan=" & 4 & "><div class='bSectionHeader'>Axial " & CandelaText & " - Type B</div></TH></tr><tr>")
            End If
            ' Same early exit as the Type B grid when there is no flood data.
            If DC.HasFloodData = False Then
                R.AppendLine("<td NOWRAP class='bCAHeaderTop'>No Type B Data Available, check amount of down light.</td></tr></table>")
                Return R.ToString()
            End If
            R.AppendLine("<tr><td NOWRAP class='bCAHeaderTop'>Horizontal</td>")
            R.AppendLine("<td NOWRAP class='bCAHeaderTop'>Candela</td>")
            R.AppendLine("<td NOWRAP class='bCAHeaderTop'>Vertical</td>")
            R.AppendLine("<td NOWRAP class='bCAHeaderTop'>Candela</td>")
            ' The row count is the length of the longer axis. With 37 horizontals and 19 verticals
            ' there are 37 rows, and rows 19 to 36 get blank cells on the vertical side.
            If DC.B.HorizontalCount >= DC.B.VerticalCount Then
                VertNum = DC.B.Horizontals.Length
            Else
                VertNum = DC.B.Verticals.Length
            End If
            Dim VertIndex, HorIndex As Integer
            ' The search finds the index of the 0-degree vertical and, in the next loop, the
            ' 0-degree horizontal. If no exact 0 is present, the index keeps the Integer default
            ' of 0.
            For j = 0 To DC.B.Verticals.Length - 1
                If DC.B.Verticals(j) = 0 Then VertIndex = j : Exit For
            Next
            For j = 0 To DC.B.Horizontals.Length - 1
                If DC.B.Horizontals(j) = 0 Then HorIndex = j : Exit For
            Next
            'write row: Horizontal/candela pair high on list on the left, and vertical/candela axial pair high on the
            'list on the right next to it. So, one row for top half, one row for bottom....
            For I = 0 To VertNum - 1
                R.AppendLine("</tr><tr>")
                Dim HorIndex2 As Integer
                'Horizontal left side: 1st column:
                If I < DC.B.Horizontals.Length Then
                    ' The horizontals are listed in reverse, so row 0 shows the last horizontal
                    ' angle. Each is paired with its candela on the 0-degree vertical found above.
                    HorIndex2 = DC.B.Horizontals.Length - I - 1
                    Debug.WriteLine(HorIndex2)
                    'display: 180-x, x
                    '180, 0
                    '170,10
                    '160,20 etc.
                    R.AppendLine("<td NOWRAP class='bCAHeaderLeft'>" & DC.B.Horizontals(HorIndex2) & "</td>")
                    'display candela at horizontal side:
                    Cd = DC.B.Candelas(VertIndex, HorIndex2)
                    ' The horizontal-side colours use the same Type B thresholds as the full grid.
                    ' Style keeps its last value when UseColors is off.
                    If UseColors Then
                        If Cd >= DC.B.MaxCdValue Then
                            Style = "class='bCAMax'"
                        ElseIf Cd >= DC.B.CandelaValue_Beam Then
                            Style = "class='bCABeam'"
                        ElseIf Cd >= DC.B.CandelaValue_Field Then
                            Style = "class='bCAField'"
                        Else
                            Style = "class='bCAOther'"
                        End If
                    End If
                    ' On this side the value is either CInt-rounded or written raw. It does not go
                    ' through ToPrettyNumber, so non-rounded values show the Single's full text.
                    If RoundCdValues = True AndAlso decPrecision = 0 Then
                        R.Append("<td " & Style & ">" & CInt(Cd) & "</td>")
                    Else
                        R.Append("<td " & Style & ">" & Cd & "</td>")
                    End If

                Else
                    ' The two blank cells keep the row at four columns once the horizontal side
                    ' runs out.
                    R.AppendLine("<TD>&nbsp;</td><TD>&nbsp;</td>")
                End If
                'Horizontal right side: 3rd column:
                If I < DC.B.Verticals.Length Then
                    R.AppendLine("<td NOWRAP class='bCAHeaderLeft'>" & DC.B.Verticals(I) & "</td>")
                    Debug.WriteLine(VertIndex & "___" & DC.B.Verticals.Length)
                    Try
                        ' This reads the candela on the 0-degree horizontal at vertical I. An
                        ' out-of-range read shows -1.
                        Cd = DC.B.Candelas(I, HorIndex)
                    Catch
                        Cd = -1
                    End Try
                    If UseColors Then
                        If Cd >= DC.B.MaxCdValue Then
                            Style = "class='bCAMax'"
                        ElseIf Cd >= DC.B.CandelaValue_Beam Then
                            Style = "class='bCABeam'"
                        ElseIf Cd >= DC.B.CandelaValue_Field Then
                            Style = "class='bCAField'"
                        Else
                            Style = "class='bCAOther'"
                        End If
                    End If
                    ' Unlike the left side, the vertical side is formatted through ToPrettyNumber
                    ' when not rounded, which matches the grid branches.
                    If RoundCdValues And decPrecision = 0 Then
                        Cd = CInt(Cd)
                    Else
                        Cd = ToPrettyNumber(Cd, decPrecision)
                    End If
                    R.AppendLine("<td " & Style & ">" & Cd & "</td>")
                Else
                    R.AppendLine("<TD>&nbsp;</td><TD>&nbsp;</td>")
                End If
            Next
            R.AppendLine("</tr></table>")

        Else
            ' The fallback is a plain grid from the l arrays, with no colours, links, filtering,
            ' multiplier or rounding.
            HorNum = DC.lHorNum - 1
            '3.7.46:
            R.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr>")
            If UseTableHeader Then
                ' lHorNum + 1 spans the label column plus all lHorNum angle columns.
                R.AppendLine("<th colspan='" & DC.lHorNum + 1 & "'><div class='bSectionHeader'>" & CandelaText & " Table</div></TH></tr><tr><td>&nbsp;</td>")
            End If

            For j = 0 To HorNum
                R.AppendLine("<td NOWRAP align='center' class='bCAHeaderTop'>" & DC.lhorA(j) & "</td>")
            Next
            For I = 0 To DC.lVertNum - 1
                R.AppendLine("</tr><tr><td NOWRAP align='center' class='bCAHeaderLeft'>" & DC.lVertA(I) & "</td>")
                For j = 0 To HorNum
                    ' lData values are written exactly as stored.
                    R.AppendLine("<td class='bCAOther'>" & DC.lData(I, j) & "</td>")
                Next
            Next
            R.AppendLine("</tr></table>")
        End If
        Return R.ToString()
    End Function
    ''' <summary>
    ''' The body is built first and the table start is prepended at the end, because the header
    ''' colspan depends on ColNum, which is known only after the column loop.
    ''' </summary>
    Public Function WriteAverageLuminanceTable(Optional UseTableHeader As Boolean = True) As String
        Dim title As String = "Average Luminance (cd/m2)"
        Dim HeaderLine As String
        Dim AveNum As Integer
        Dim ColNum As Integer
        Dim str As New System.Text.StringBuilder
        Dim j As Integer
        Dim v As Single, VMax As Single

        AveNum = DC.lHorNum - 1

        'to adjust to our needs:
        Dim jIncrement As Integer = 1 + Int((DC.C.HorizontalCount - 1) / 12)

        ' jIncrement, set above, keeps the grid near a dozen columns. With 37 horizontals it is 1
        ' + Int(36/12) = 4, giving columns 0,4,...,36, which is 10 columns. Any count up to 12
        ' gives a step of 1.
        str.AppendLine("<tr><td NOWRAP align=center class='bCAHeaderTop'></td>")
        'columns:
        For j = 0 To DC.C.HorizontalCount - 1 Step jIncrement
            str.AppendLine("<td NOWRAP align=center class='bCAHeaderTop'>" & DC.C.Horizontals(j) & "</td>")
            ' ColNum counts the columns actually written, so the header colspan later is ColNum +
            ' 1 for the label column.
            ColNum += 1
        Next
        str.Append("</tr>")
        'rows:
        For I As Integer = 0 To DC.C.VerticalCount - 1
            ' Only the verticals exactly equal to 0, 45, 55, 65, 75 and 85 get a row. Other
            ' angles, including values that only print as one of these, are skipped.
            Dim allow As Boolean = False
            If DC.C.Verticals(I) = 0 Then allow = True
            If DC.C.Verticals(I) = 45 Then allow = True
            If DC.C.Verticals(I) = 55 Then allow = True
            If DC.C.Verticals(I) = 65 Then allow = True
            If DC.C.Verticals(I) = 75 Then allow = True
            If DC.C.Verticals(I) = 85 Then allow = True
            If allow = False Then Continue For
            str.AppendLine("<tr><td NOWRAP align=center class='bCAHeaderLeft'>" & DC.C.Verticals(I) & "</td>")
            For j = 0 To DC.C.HorizontalCount - 1 Step jIncrement
                ' Values are rounded to whole cd/m2 before display, and VMax tracks the largest
                ' rounded value shown.
                v = CSng(Math.Round(DC.C.AveLumValues(I, j), 0))
                If v > VMax Then VMax = v
                str.AppendLine("<td class=bAveLum>" & v & "</td>")
            Next
        Next
        ' If nothing shown rounds above 0, the method returns an empty string instead of an
        ' all-zero table.
        If VMax = 0 Then Return ""
        str.Append("</table>")
        ' HeaderLine opens the table and, if asked, adds the title row. Joining it in front of str
        ' produces the complete table.
        HeaderLine = "<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>"
        If UseTableHeader Then
            HeaderLine &= "<tr><th colspan=" & ColNum + 1 & "><div class='bSectionHeader'>" & title & "</div></TH></tr>"
        End If
        Return HeaderLine & str.ToString()

    End Function
    ''' <summary>
    ''' Each cell is the lumen value of the band between two adjacent horizontal angles and two
    ''' adjacent vertical angles. Rows and columns are therefore labelled with the midpoints of
    ''' neighbouring angles.
    ''' </summary>
    Public Function WriteLUTable_Flood(Optional UseColors As Boolean = True) As String
        Dim [myClass] As String = ""
        Dim lVert As Short
        Dim Lu, Cd2 As Single
        Dim VertNum, HorNum, n, HorGap As Short
        Dim ignore As Boolean
        Dim lHeader As String = "Zonal " & LumenText & " Tabulation - Flood Type"
        Dim str As New System.Text.StringBuilder


        'determine half Number:
        If DC.B.Quadrants(1) Then
            VertNum = DC.B.VerticalCount - 2
        Else
            VertNum = (DC.B.VerticalCount - 3) / 2
        End If

        ' VertNum is assigned here after the quadrant test. The rows run over every adjacent
        ' vertical pair: with 19 verticals, lVert goes from 0 to 17 and reads Verticals up to
        ' index 18.
        VertNum = DC.B.VerticalCount - 2


        ' With data on both sides, columns start at 0. Otherwise they start at
        ' HorizontalCenterIndex, and ignore marks the footer to report half-values for the right
        ' side only.
        If DC.B.Quadrants(2) Or DC.B.Quadrants(3) Then
            'both sides:
            HorNum = 0
            HorGap = DC.B.HorizontalCount - 2
        Else
            'one side: skip 90 column:
            HorNum = DC.B.HorizontalCenterIndex
            HorGap = DC.B.HorizontalCount - 2
            ignore = True
        End If

        ' HorGap - HorNum + 1 columns are written, plus one label column, so the span is HorGap -
        ' HorNum + 2.
        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=" & HorGap - HorNum + 2 & "><div class='bSectionHeader'>" & lHeader & "</div></TH></tr><tr><TD>&nbsp;</td>")

        'Write Header:
        For n = HorNum To HorGap
            ' Each header is the midpoint of a neighbouring pair. Angles 10 and 20 give 15. n + 1
            ' reaches HorizontalCount - 1, the last index.
            str.AppendLine("<td class='bCAHeaderTop' NOWRAP>" & GetMidPoint(DC.B.Horizontals(n + 1), DC.B.Horizontals(n)) & "</td>")
        Next
        For lVert = 0 To VertNum
            'write left vert header:
            str.AppendLine("</tr><tr><td class='bCAHeaderLeft'>" & GetMidPoint(DC.B.Verticals(lVert + 1), DC.B.Verticals(lVert)) & "</td>")
            For n = HorNum To HorGap
                ' Lumens and candela are rounded to one decimal for display and for the beam and
                ' field tests.
                Lu = CSng(Math.Round(DC.B.LumenData(lVert, n), 1)) 'Lumens
                Cd2 = CSng(Math.Round(DC.B.LumenCaData(lVert, n), 1))

                If UseColors Then
                    ' The peak test compares the unrounded stored lumen value with LumensMax
                    ' exactly. The beam and field tests use the rounded candela Cd2. With
                    ' UseColors off, myClass stays empty.
                    If DC.B.LumenData(lVert, n) = DC.B.LumensMax Then
                        [myClass] = "class=bCAMax"
                    ElseIf Cd2 >= DC.B.CandelaValue_Beam Then
                        [myClass] = "class=bCABeam"
                    ElseIf Cd2 >= DC.B.CandelaValue_Field Then
                        [myClass] = "class=bCAField"
                    Else
                        [myClass] = "class=bCAOther"
                    End If
                End If

                str.Append("<td " & [myClass] & ">" & Lu & "</td>")
            Next
            ' A VB For loop evaluates its upper bound once at the start, so these changes to
            ' VertNum do not change how many rows are written.
            If lVert = DC.B.VerticalCenterIndex - 1 Then
                VertNum += 1
            End If
            VertNum += 1
        Next
        ' After the inner loop, n is HorGap + 1. With 37 horizontals and HorNum 0 that is 36,
        ' which the footer uses as its colspan.
        If ignore = False Then
            str.AppendLine("</tr><tr><TD></td><td align=left colspan=" & n & ">Maximum " & LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensMax) & "<BR>Field " & LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensField) & "<BR>Total " & LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensTotal) & "</td></tr></table>")
        Else
            ' When only one side is present, the field and total figures are halved and labelled
            ' as right side only.
            str.AppendLine("</tr><tr><TD></td><td align=left colspan=" & n & ">Maximum " & LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensMax) & "<BR>Field " & LumenAbbrev & " (Right Side): " & ToPrettyNumber(DC.B.LumensField) / 2 & "<BR>Total " & LumenAbbrev & " (Right Side): " & ToPrettyNumber(DC.B.LumensTotal) / 2 & "</td></tr></table>")
        End If

        Return str.ToString()
    End Function
    ''' <summary>
    ''' Returns the average of the two values whatever their order: 20 and 10 give 15. The ByRef
    ''' arguments are only read.
    ''' </summary>
    Public Function GetMidPoint(ByRef v1 As Single, ByRef v2 As Single) As Single
        If v1 > v2 Then
            Return v2 + (v1 - v2) / 2
        Else
            Return v1 + (v2 - v1) / 2
        End If
    End Function
    Public Function WriteLUSummary_Indoor() As String
        Dim zone(9) As String, zoneLumens(9) As Single, zonePltL(9) As Single, zonePltS(9) As Single
        Dim zoneCandela(9) As String, zoneFc(9) As String
        Dim s, c, i As Short
        Dim Info(4) As String
        Dim writeLine As Boolean
        ' Max is 9, and the loops below stop at Max - 1. zone(9) and zoneLumens(9) are therefore
        ' never written to the table.
        Dim Max As Short = zone.Length - 1
        Dim TotalCells As Integer = 4
        ' With absolute photometry the % Lamp column is dropped, so the header spans three cells
        ' instead of four.
        If DC.IsAbsolutePhotometry Then TotalCells -= 1

        zone(0) = "0-30"
        zone(1) = "0-40"
        zone(2) = "0-60"


        zone(3) = "60-90"
        zone(4) = "70-100"
        zone(5) = "90-120"

        zone(6) = "0-90"
        zone(7) = "90-180"
        zone(8) = "0-180"


        ' LumenZones uses the 10-degree indexing labelled in WriteLUZones_Indoor, where index c
        ' covers c*10 to (c+1)*10. So 0-30 sums indices 0, 1 and 2, and 0-40 adds index 3.
        For c = 0 To 2
            zoneLumens(0) += DC.C.LumenZones(c)
        Next

        For c = 0 To 3
            zoneLumens(1) += DC.C.LumenZones(c)
        Next
        For c = 0 To 5
            zoneLumens(2) += DC.C.LumenZones(c)
        Next

        ' 60-90 sums indices 6 to 8, 70-100 sums 7 to 9, and 90-120 sums 9 to 11. Index 9,
        ' covering 90-100, is counted in both of the last two.
        For c = 6 To 8
            zoneLumens(3) += DC.C.LumenZones(c)
        Next
        For c = 7 To 9
            zoneLumens(4) += DC.C.LumenZones(c)
        Next
        For c = 9 To 11
            zoneLumens(5) += DC.C.LumenZones(c)
        Next

        For c = 0 To 8
            zoneLumens(6) += DC.C.LumenZones(c)
        Next
        For c = 9 To 17
            zoneLumens(7) += DC.C.LumenZones(c)
        Next
        For c = 0 To 17
            zoneLumens(8) += DC.C.LumenZones(c)
        Next

        zoneLumens(9) = DC.C.LumenZoneTotal

        ' zonePltL is a share of the lamp lumens and zonePltS a share of the measured zonal total.
        ' For example, 300 lm out of 1000 gives 30.
        For s = 0 To Max - 1
            zonePltL(s) = GetPercent(zoneLumens(s), DC.LampLUTotal)
            zonePltS(s) = GetPercent(zoneLumens(s), DC.C.LumenZoneTotal)
        Next

        Dim str As New System.Text.StringBuilder()
        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
        str.AppendLine("<tr><th colspan=" & TotalCells & "><div class='bSectionHeader'>Zonal " & LumenText & " Summary</div></TH></tr>")

        str.AppendLine("<tr><td class=bHeaderLeft>Zone</td>")
        str.AppendLine("<td class=bHeaderRight>" & LumenText2 & "</td>")
        If DC.IsAbsolutePhotometry = False Then str.AppendLine("<td class=bHeaderRight>% Lamp</td>")
        str.AppendLine("<td class=bHeaderRight>% Luminaire</td></tr>")
        For i = 0 To Max - 1
            writeLine = True
            ' Without upper-hemisphere data, only rows 0 to 3 and row 6 (0-90) are written. Every
            ' other row reaches past 90 degrees.
            If DC.C.HasUpperHemisphereTested = False Then
                'exclude uplight portion:
                If i > 3 Then writeLine = False
                If i = 6 Then writeLine = True
            End If
            If writeLine Then
                If DC.IsAbsolutePhotometry Then
                    ' Row 6 (0-90) uses footer classes to stand out. The absolute-photometry rows
                    ' omit the % Lamp cell to match the three-cell header.
                    If i = 6 Then
                        str.AppendLine("<tr><td class=bFooterLeft NOWRAP>" & zone(i) & "</td><td class=bFooterRight>" & ToPrettyNumber(zoneLumens(i)) & "</td><td class=bFooterRight>" & Math.Round(zonePltS(i), 1) & "%</td></tr>")
                    Else
                        str.AppendLine("<tr><td class=bValue NOWRAP>" & zone(i) & "</td><td class=bLumen>" & ToPrettyNumber(zoneLumens(i)) & "</td><td class=bLumen>" & Math.Round(zonePltS(i), 1) & "%</td></tr>")
                    End If
                Else
                    If i = 6 Then
                        str.AppendLine("<tr><td class=bFooterLeft NOWRAP>" & zone(i) & "</td><td class=bFooterRight>" & ToPrettyNumber(zoneLumens(i)) & "</td><td class=bFooterRight>" & Math.Round(zonePltL(i), 1) & "%</td><td class=bFooterRight>" & Math.Round(zonePltS(i), 1) & "%</td></tr>")
                    Else
                        str.AppendLine("<tr><td class=bValue NOWRAP>" & zone(i) & "</td><td class=bLumen>" & ToPrettyNumber(zoneLumens(i)) & "</td><td class=bLumen>" & Math.Round(zonePltL(i), 1) & "%</td><td class=bLumen>" & Math.Round(zonePltS(i), 1) & "%</td></tr>")
                    End If
                End If
            End If
        Next
        If DC.IsAbsolutePhotometry Then
        Else
        End If

        str.AppendLine("</table>")
        Return str.ToString
    End Function
    ''' <summary>
    ''' This is the same zonal summation as WriteLUSummary_Indoor. Rows 4 to 6 carry the DLOR, ULOR
    ''' and LOR labels, and only the % Lamp share is shown.
    ''' </summary>
    Public Function WriteLUSummary_Indoor_EU() As String
        Dim zone(8) As String, range(8) As String, zoneLumens(8) As Single, zonePltL(8) As Single, zonePltS(8) As Single
        Dim zoneCandela(8) As String, zoneFc(8) As String
        Dim s, c, i As Short
        Dim Info(4) As String
        zone(0) = ""
        zone(1) = ""
        zone(2) = ""
        zone(3) = ""
        ' Only rows 4 to 6 get a label in the first column. Rows 0 to 3 show an empty cell beside
        ' their range.
        zone(4) = "DLOR"
        zone(5) = "ULOR"
        zone(6) = "LOR" 'Labeled LOR= downward LOR + upward LOR respectively.
        'see "Combination of photometric data when luminaires
        'are operated in upward and downward mode" CIE 121-1996.

        range(0) = "0-30"
        range(1) = "0-40"
        range(2) = "0-60"
        range(3) = "60-90"
        range(4) = "0-90"
        range(5) = "90-180"
        range(6) = "0-180"

        'add lumens in each zone:
        For c = 0 To 2
            zoneLumens(0) += DC.C.LumenZones(c)
        Next
        For c = 0 To 3
            zoneLumens(1) += DC.C.LumenZones(c)
        Next
        For c = 0 To 5
            zoneLumens(2) += DC.C.LumenZones(c)
        Next

        ' 60-90 sums indices 6 to 8. The following loops give 0-90 (indices 0 to 8), 90-180 (9 to
        ' 17) and 0-180 (0 to 17).
        For c = 6 To 8
            zoneLumens(3) += DC.C.LumenZones(c)
        Next
        For c = 0 To 8
            zoneLumens(4) += DC.C.LumenZones(c)
        Next
        For c = 9 To 17
            zoneLumens(5) += DC.C.LumenZones(c)
        Next
        For c = 0 To 17
            zoneLumens(6) += DC.C.LumenZones(c)
        Next

        zoneLumens(7) = DC.C.LumenZoneTotal

        ' Index 7 holds the measured total and gets percentages too, but the row loop below stops
        ' at 6, so it is not shown.
        For s = 0 To 7
            zonePltL(s) = GetPercent(zoneLumens(s), DC.LampLUTotal)
            zonePltS(s) = GetPercent(zoneLumens(s), DC.C.LumenZoneTotal)
        Next

        Dim str As New System.Text.StringBuilder()

        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & "<tr><th colspan=4><div class='bSectionHeader'>Zonal " & LumenText & " Summary</div></TH></tr>" & "<tr><td class=bHeaderRight WIDTH=50PX></td><td class=bHeaderLeft>Zone</td>" & "<td class=bHeaderRight>" & LumenText2 & "</td><td class=bHeaderRight>% Lamp</td></tr>")
        Dim maxNum As Short = 6
        ' Rows 0 to 6 are written in order. Without upper-hemisphere data the loop exits right
        ' after row 4, so the 90-180 and 0-180 rows are dropped.
        For i = 0 To maxNum
            str.AppendLine("<tr><td class=bValue NOWRAP>" & zone(i) & "</td>" & "<td class=bValue NOWRAP>" & range(i) & "</td>" & "<td class=bLumen>" & ToPrettyNumber(zoneLumens(i)) & "</td>" & "<td class=bLumen>" & Math.Round(zonePltL(i), 1) & "%</td></tr>")
            'exclude uplight portion:
            If i = 4 AndAlso DC.C.HasUpperHemisphereTested = False Then Exit For
        Next
        ' The extra ULR footer row repeats the 90-180 figures from row 5, in footer style.
        If DC.C.HasUpperHemisphereTested Then
            str.AppendLine("<tr><td CLASS=bFooterLeft>ULR</td><td CLASS=bFooterLeft>90-180</td><td CLASS=bFooterRight>" & ToPrettyNumber(zoneLumens(5)) & "</td><td CLASS=bFooterRight>" & Math.Round(zonePltL(5), 1) & "%</td></tr>")
        End If
        str.AppendLine("</table>")

        Return str.ToString
    End Function
    Public Function WriteLCSTable() As String
        ' All figures come from the Outdoor object's LCS member. The percentage fields are printed
        ' as stored, with only a % appended.
        Dim LCS As Outdoor = DC.OutDoor
        Dim str As New System.Text.StringBuilder()
        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & "<tr><th colspan=3><div class='bSectionHeader'>LCS Table</div></TH></tr>")

        ' The BUG rating string spans both value columns.
        str.AppendLine("<tr><td class=bValue><b>BUG Rating</b></td><td colspan=2 class='bHeaderCenter' align=center><b>" & LCS.GetBUGRatingString() & "</b></td></tr>")

        str.AppendLine("<tr><td class=bValue><b>Forward Light</b></td><td class=bValue>" & LumenText2 & "</td><td class=bValue>&nbsp;&nbsp;" & LumenText2 & " %</td></tr>")
        str.AppendLine("<tr><td class=bLumen>Low(0-30): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.FL) & "</td><td class=bLumen>" & LCS.LCS.FLPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>Medium(30-60): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.FM) & "</td><td class=bLumen>" & LCS.LCS.FMPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>High(60-80): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.FH) & "</td><td class=bLumen>" & LCS.LCS.FHPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>Very High(80-90): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.FVH) & "</td><td class=bLumen>" & LCS.LCS.FVHPercent & "%</td></tr>")

        str.AppendLine("<tr><td class=bValue><b>Back Light</b></td><td class=B.CandelasHeader> </td><td class=B.CandelasHeaderTop> </td></tr>")
        str.AppendLine("<tr><td class=bLumen>Low(0-30): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.BL) & "</td><td class=bLumen>" & LCS.LCS.BLPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>Medium(30-60): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.BM) & "</td><td class=bLumen>" & LCS.LCS.BMPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>High(60-80): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.BH) & "</td><td class=bLumen>" & LCS.LCS.BHPercent & "%</td></tr>")
        str.AppendLine("<tr><td class=bLumen>Very High(80-90): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.BVH) & "</td><td class=bLumen>" & LCS.LCS.BVHPercent & "%</td></tr>")
        ' The uplight rows appear only when the upper hemisphere was measured. The forward, back
        ' and trapped rows are always written.
        If DC.C.HasUpperHemisphereTested Then

            str.AppendLine("<tr><td class=bValue><b>Uplight</b></td><td class=B.CandelasHeader> </td><td class=B.CandelasHeaderTop> </td></tr>")
            str.AppendLine("<tr><td class=bLumen>Low(90-100): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.UL) & "</td><td class=bLumen>" & LCS.LCS.ULPercent & "%</td></tr>")
            str.AppendLine("<tr><td class=bLumen>High(100-180): </td><td class=bLumen>" & ToPrettyNumber(LCS.LCS.UH) & "</td><td class=bLumen>" & LCS.LCS.UHPercent & "%</td></tr>")

        End If

        str.AppendLine("<tr><td class=bValue><b>Trapped Light: </b></td><td class=bFooterRight>" & ToPrettyNumber(LCS.LCS.TL) & "</td><td class=bFooterRight>" & LCS.LCS.TLPercent & "%</td></tr>")

        str.AppendLine("</table>")

        Return str.ToString()
    End Function
    ''' <summary>
    ''' This two-sided layout puts 0-90 in 10-degree bands on the left and, when measured, the
    ''' matching 90-180 band on the right of the same row.
    ''' </summary>
    Public Function WriteLUZones_Indoor() As String
        Dim lZnStr(8), lZnStr2(8) As String
        Dim str As New System.Text.StringBuilder()
        Dim c As Short


        lZnStr(0) = "0-10"
        lZnStr(1) = "10-20"
        lZnStr(2) = "20-30"
        lZnStr(3) = "30-40"
        lZnStr(4) = "40-50"
        lZnStr(5) = "50-60"
        lZnStr(6) = "60-70"
        lZnStr(7) = "70-80"
        lZnStr(8) = "80-90"

        lZnStr2(0) = "&nbsp;&nbsp;90-100"
        lZnStr2(1) = "&nbsp;&nbsp;100-110"
        lZnStr2(2) = "&nbsp;&nbsp;110-120"
        lZnStr2(3) = "&nbsp;&nbsp;120-130"
        lZnStr2(4) = "&nbsp;&nbsp;130-140"
        lZnStr2(5) = "&nbsp;&nbsp;140-150"
        lZnStr2(6) = "&nbsp;&nbsp;150-160"
        lZnStr2(7) = "&nbsp;&nbsp;160-170"
        lZnStr2(8) = "&nbsp;&nbsp;170-180"


        ' The second Zone, lumen and % header cells are added only when upper-hemisphere data
        ' exists, matching the cells each row adds.
        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & "<tr><th colspan=6><div class='bSectionHeader'>" & LumenText2 & " Per Zone</div></TH></tr>" & "<tr><td class=bHeaderLeft>Zone</td>" & "<td class=bHeaderRight>" & LumenText2 & "</td>" & "<td class=bHeaderRight>&nbsp;% Total</td>")
        If DC.C.HasUpperHemisphereTested Then str.AppendLine("<td class=bHeaderLeft>&nbsp;&nbsp;Zone</td>" & "<td class=bHeaderRight>" & LumenText2 & "</td>" & "<td class=bHeaderRight>% Total</td>")
        str.AppendLine("<tr>")
        ' Index c feeds the left column and index c + 9 the right, so the nine rows cover
        ' LumenZones 0 to 17.
        For c = 0 To 8
            Dim scClass As String
            ' A zone with zero or negative lumens gets the bLumenLight class.
            If DC.C.LumenZones(c) > 0 Then
                scClass = "bLumen"
            Else
                scClass = "bLumenLight"
            End If

            Dim Lu As Single = DC.C.LumenZones(c)
            Dim Ltv As Single = GetPercent(Lu, DC.C.LumenZoneTotal)
            ' The left share is formatted with "0.0", so 5 prints as "5.0". The right share uses
            ' Math.Round, which prints 5 as "5", so the two columns can differ in decimals.
            str.AppendLine("<tr><td class=bValue NOWRAP>" & lZnStr(c) & "</td><td class=" & scClass & ">" & ToPrettyNumber(Lu) & "</td>" & "<td class=" & scClass & ">" & Format(Ltv, "0.0") & "%</td>")

            If DC.C.HasUpperHemisphereTested Then
                If DC.C.LumenZones(c + 9) > 0 Then
                    scClass = "bLumen"
                Else
                    scClass = "bLumenLight"
                End If
                Lu = DC.C.LumenZones(c + 9)
                Ltv = GetPercent(Lu, DC.C.LumenZoneTotal)

                str.AppendLine("<td class=bValue NOWRAP>" & lZnStr2(c) & "</td><td class=" & scClass & ">" & ToPrettyNumber(Lu) & "</td>" & "<td class=" & scClass & ">" & Math.Round(Ltv, 1) & "%</td>")
            End If
            str.Append("</tr>")
        Next
        str.AppendLine("</table>")

        Return str.ToString
    End Function
    Public Function WriteLUZones_Indoor_5Deg() As String

        Dim lZnStr(17), lZnStr2(17) As String
        Dim c As Short
        For c = 0 To 17
            ' The labels are generated rather than listed. c = 3 gives "15-20" on the left and
            ' "105-110" on the right.
            lZnStr(c) = c * 5 & "-" & (c + 1) * 5
            lZnStr2(c) = "&nbsp;&nbsp;" & (c * 5) + 90 & "-" & ((c + 1) * 5) + 90
        Next

        Dim str As New System.Text.StringBuilder
        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & "<tr><td colspan=6><div class='bSectionHeader'>" & LumenText2 & " Per Zone</div></td></tr>" & "<tr><td class=bHeaderLeft>Zone</td>" & "<td class=bHeaderRight>" & LumenText2 & "</td>" & "<td class=bHeaderRight>&nbsp;% Total</td>")
        If DC.C.HasUpperHemisphereTested Then str.AppendLine("<td class=bHeaderLeft>&nbsp;&nbsp;Zone</td>" & "<td class=bHeaderRight>" & LumenText2 & "</td>" & "<td class=bHeaderRight>% Total</td>")
        str.AppendLine("<tr>")

        Dim scClass As String

        ' There are 18 rows of 5-degree bands. The right side reads LumenZones_5Deg(c + 18), which
        ' covers indices 18 to 35.
        For c = 0 To lZnStr.Length - 1

            If DC.C.LumenZones_5Deg(c) > 0 Then
                scClass = "bLumen"
            Else
                scClass = "bLumenLight"
            End If

            Dim Lu As Single = DC.C.LumenZones_5Deg(c)
            Dim Ltv As Single = GetPercent(Lu, DC.C.LumenZoneTotal)
            str.AppendLine("<tr><td class=bValue NOWRAP>" & lZnStr(c) & "</td><td class=" & scClass & ">" & ToPrettyNumber(Lu) & "</td>" & "<td class=" & scClass & ">" & Format(Ltv, "0.0") & "%</td>")

            If DC.C.HasUpperHemisphereTested Then
                If DC.C.LumenZones_5Deg(c + 18) > 0 Then
                    scClass = "bLumen"
                Else
                    scClass = "bLumenLight"
                End If
                Lu = DC.C.LumenZones_5Deg(c + 18)
                Ltv = GetPercent(Lu, DC.C.LumenZoneTotal)

                str.AppendLine("<td class=bValue NOWRAP>" & lZnStr2(c) & "</td><td class=" & scClass & ">" & ToPrettyNumber(Lu) & "</td>" & "<td class=" & scClass & ">" & Math.Round(Ltv, 1) & "%</td>")
            End If

            str.Append("</tr>")

        Next c
        str.AppendLine("</table>")

        Return str.ToString
    End Function
    Public Function WriteFloodSummary() As String

        Dim Perc As Single

        Dim Eff(3) As String, Lum(2) As String, HSpread(1) As String, VSpread(1) As String
        ' Efficiency is the field lumens as a share of the lamp lumens. 800 lm of 2000 gives 40,
        ' shown as "40%".
        Perc = DC.B.LumensField * 100 / DC.LampLUTotal
        Eff(0) = Math.Round(Perc, 1) & "%"
        Lum(0) = ToPrettyNumber(DC.B.LumensField)
        ' A spread of -1 is shown as "n/a". Any other value is rounded to one decimal and stored
        ' as text.
        If DC.B.FieldSpreadHor = -1 Then HSpread(0) = "n/a" Else HSpread(0) = Math.Round(DC.B.FieldSpreadHor, 1)
        If DC.B.FieldSpreadVert = -1 Then VSpread(0) = "n/a" Else VSpread(0) = Math.Round(DC.B.FieldSpreadVert, 1)

        Perc = DC.B.LumensBeam * 100 / DC.LampLUTotal
        Eff(1) = Math.Round(Perc, 1) & "%"
        Lum(1) = ToPrettyNumber(DC.B.LumensBeam)
        If DC.B.BeamSpreadHor = -1 Then HSpread(1) = "n/a" Else HSpread(1) = Math.Round(DC.B.BeamSpreadHor, 1)
        If DC.B.BeamSpreadVert = -1 Then VSpread(1) = "n/a" Else VSpread(1) = Math.Round(DC.B.BeamSpreadVert, 1)

        ' The total row shows only efficiency and lumens. Its two spread cells stay empty.
        Perc = DC.B.LumensTotal * 100 / DC.LampLUTotal
        Eff(2) = Math.Round(Perc, 1) & "%"
        Perc = DC.B.LumensTotal
        Lum(2) = ToPrettyNumber(Perc)

        Dim str As New System.Text.StringBuilder()

        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=5><div class='bSectionHeader'>Flood Summary</div></TH></tr>")
        str.AppendLine("<td class='bName'> </td><td class='bHeaderCenter'>Efficiency</td><td class='bHeaderCenter'>" & LumenText2 & "</td>" & "<td class='bHeaderCenter'>Horizontal Spread</td><td class='bHeaderCenter'>Vertical Spread</td></tr><tr>")

        str.AppendLine("<td class='bName' NOWRAP>Field (10%):</td><td class='bLumenCenter'>" & Eff(0) & "</td><td class='bLumenCenter'>" & Lum(0) & "</td><td class='bLumenCenter'>" & HSpread(0) & "</td><td class='bLumenCenter'>" & VSpread(0) & "</td></tr>")

        str.AppendLine("<td class='bName' NOWRAP>Beam (50%):</td><td class='bLumenCenter'>" & Eff(1) & "</td><td class='bLumenCenter'>" & Lum(1) & "</td><td class='bLumenCenter'>" & HSpread(1) & "</td><td class='bLumenCenter'>" & VSpread(1) & "</td></tr>")

        str.AppendLine("<td class='bName' NOWRAP>Total:</td>" & "<td class=bFooterCenter>" & Eff(2) & "</td>" & "<td class=bFooterCenter>" & Lum(2) & "</td>" & "<td class=bFooterCenter></td>" & "<td class=bFooterCenter></td></tr>")

        str.AppendLine("</table>")
        Return str.ToString
    End Function
    Public Function WriteIllAtaDistance(ByRef MountingHeight As Single) As String
        ' MountingHeight is passed ByRef and replaced below by the chosen scale's Max, so the
        ' caller sees the evened height after the call.
        Dim scales As New ChartScales(DC)
        Dim scale As ChartScales.ScaleType = scales.GetEvenScale(MountingHeight)


        'BeamDist/LuxData setup:
        MountingHeight = scale.Max

        Dim Perc As Single

        Dim Eff(3) As String, Lum(2) As String, HSpread(1) As String, VSpread(1) As String
        Perc = DC.B.LumensField * 100 / DC.LampLUTotal
        Eff(0) = Math.Round(Perc, 1) & "%"
        Lum(0) = ToPrettyNumber(DC.B.LumensField)
        If DC.B.FieldSpreadHor = -1 Then HSpread(0) = "n/a" Else HSpread(0) = Math.Round(DC.B.FieldSpreadHor, 1)
        If DC.B.FieldSpreadVert = -1 Then VSpread(0) = "n/a" Else VSpread(0) = Math.Round(DC.B.FieldSpreadVert, 1)

        Perc = DC.B.LumensBeam * 100 / DC.LampLUTotal
        Eff(1) = Math.Round(Perc, 1) & "%"
        Lum(1) = ToPrettyNumber(DC.B.LumensBeam)
        If DC.B.BeamSpreadHor = -1 Then HSpread(1) = "n/a" Else HSpread(1) = Math.Round(DC.B.BeamSpreadHor, 1)
        If DC.B.BeamSpreadVert = -1 Then VSpread(1) = "n/a" Else VSpread(1) = Math.Round(DC.B.BeamSpreadVert, 1)

        Perc = DC.B.LumensTotal * 100 / DC.LampLUTotal
        Eff(2) = Math.Round(Perc, 1) & "%"
        Perc = DC.B.LumensTotal
        Lum(2) = ToPrettyNumber(Perc)


        Dim SQFT As Integer = 1
        Dim LuxDist() As Single, BeamDistData() As Single, LuxData() As Single
        Dim BeamHorText() As String, BeamVertText() As String, FieldHorText() As String, FieldVertText() As String
        Dim BeamVertAngle As String, BeamHorAngle As String, FieldVertAngle As String, FieldHorAngle As String

        ' The arrays hold Increments + 1 slots, but the loops fill and read only 0 to Increments -
        ' 1.
        ReDim LuxDist(scale.Increments), BeamDistData(scale.Increments), LuxData(scale.Increments)
        ReDim BeamHorText(scale.Increments), BeamVertText(scale.Increments), FieldHorText(scale.Increments), FieldVertText(scale.Increments)

        ' The angles are kept as text so the IsNumeric and CDbl tests below can work on them. A -1
        ' spread becomes the text "-1".
        FieldVertAngle = DC.B.FieldSpreadVert
        FieldHorAngle = DC.B.FieldSpreadHor
        BeamVertAngle = DC.B.BeamSpreadVert
        BeamHorAngle = DC.B.BeamSpreadHor

        ' The centre-beam candela is read at the two centre indices and used for every distance.
        Dim Clen As Single = DC.B.Candelas(DC.B.VerticalCenterIndex, DC.B.HorizontalCenterIndex)

        ' Heights step evenly up to the scale maximum. A Max of 50 with 5 increments gives 10, 20,
        ' 30, 40 and 50.
        For I As Integer = 0 To scale.Increments - 1
            BeamDistData(I) = scale.Max / scale.Increments * (I + 1)

            ' The distance is divided by DistMult for the calculation, and widths are multiplied
            ' back by DistMult. The illuminance that follows uses the inverse-square law, candela
            ' over distance squared: 10000 cd at 10 gives 100.
            LuxDist(I) = scale.Max / DistMult / scale.Increments * (I + 1)

            'center beam illuminance at this distance:
            LuxData(I) = Clen / (LuxDist(I) ^ 2)

            'spread widths at this distance:
            If IsNumeric(BeamHorAngle) Then BeamHorText(I) = ToPrettyNumber(2 * (LuxDist(I) * Math.Tan(CDbl(BeamHorAngle) / 2 / 57.29578F)) * DistMult, SQFT)
            ' The width is 2·d·tan(angle/2), where dividing by 57.29578 turns degrees into
            ' radians. A 60-degree beam at d = 10 is about 11.55 before DistMult is applied.
            If IsNumeric(BeamVertAngle) Then BeamVertText(I) = ToPrettyNumber(2 * (LuxDist(I) * Math.Tan(CDbl(BeamVertAngle) / 2 / 57.29578F)) * DistMult, SQFT)
            If IsNumeric(FieldHorAngle) Then FieldHorText(I) = ToPrettyNumber(2 * (LuxDist(I) * Math.Tan(CDbl(FieldHorAngle) / 2 / 57.29578F)) * DistMult, SQFT)
            If IsNumeric(FieldVertAngle) Then FieldVertText(I) = ToPrettyNumber(2 * (LuxDist(I) * Math.Tan(CDbl(FieldVertAngle) / 2 / 57.29578F)) * DistMult, SQFT)

            ' A -1 angle gives a negative tangent and so a negative width. Any width of zero or
            ' less is blanked.
            If CDbl(BeamHorText(I)) <= 0 Then BeamHorText(I) = ""
            If CDbl(BeamVertText(I)) <= 0 Then BeamVertText(I) = ""
            If CDbl(FieldHorText(I)) <= 0 Then FieldHorText(I) = ""
            If CDbl(FieldVertText(I)) <= 0 Then FieldVertText(I) = ""
        Next

        Dim str As New System.Text.StringBuilder()

        'TABULATED DATA OPTION:

        str.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=6><div class='bSectionHeader'>" & "Illuminance at a Distance" & "</div></TH></tr>")
        str.AppendLine("<td class='bLumenCenter'> </td><td class='bLumenCenter' NOWRAP>Center Beam</td><td class='bLumenCenter' NOWRAP colspan='2'>Beam Spread(" & DistTag & ")</td><td class='bLumenCenter' NOWRAP colspan='2'>Field Spread(" & DistTag & ")</td></tr>")
        str.AppendLine("<td class='bHeaderCenter' NOWRAP>Height(" & DistTag & ")</td><td class='bHeaderCenter'>" & "Footcandle</td><td class='bHeaderCenter'>Horizontal&nbsp;</td><td class='bHeaderCenter'>Vertical&nbsp;</td><td class='bHeaderCenter'>" & "Horizontal&nbsp;</td><td class='bHeaderCenter'>Vertical</td></tr>")
        ' Each row shows the height, the centre-beam value scaled by IllumMult with IllumTag
        ' appended, and the four spread widths.
        For I As Integer = 0 To scale.Increments - 1
            str.AppendLine("<tr><td class='bLumenCenter' NOWRAP><b>" & ToPrettyNumber(BeamDistData(I), 2) & "</b></td>" & "<td class='bLumenCenter'>" & ToPrettyNumber(LuxData(I) * IllumMult, 2) & IllumTag & "</td>" & "<td class='bLumenCenter'>" & BeamHorText(I) & "</td>" & "<td class='bLumenCenter'>" & BeamVertText(I) & "</td>" & "</td><td class='bLumenCenter'>" & FieldHorText(I) & "</td>" & "<td class='bLumenCenter'>" & FieldVertText(I) & "</td></tr>")
        Next
        str.AppendLine("<td class=''> </td><td class=''> </td><td class='bFooterCenter' colspan='2'>Beam Angle</td><td class='bFooterCenter' colspan='2'>Field Angle</td></tr>")
        ' In the footer, angles of zero or less show "n/a", and the others get one decimal and a
        ' degree sign.
        If CDbl(FieldHorAngle) <= 0 Then FieldHorAngle = "n/a" Else FieldHorAngle = ToPrettyNumber(CSng(FieldHorAngle), 1) & "°"
        If CDbl(FieldVertAngle) <= 0 Then FieldVertAngle = "n/a" Else FieldVertAngle = ToPrettyNumber(CSng(FieldVertAngle), 1) & "°"
        If CDbl(BeamHorAngle) <= 0 Then BeamHorAngle = "n/a" Else BeamHorAngle = ToPrettyNumber(CSng(BeamHorAngle), 1) & "°"
        If CDbl(BeamVertAngle) <= 0 Then BeamVertAngle = "n/a" Else BeamVertAngle = ToPrettyNumber(CSng(BeamVertAngle), 1) & "°"
        str.AppendLine("<tr><td class='bLumenCenter' NOWRAP></td><td class='bLumenCenter'></td><td class='bLumenCenter'>" & BeamHorAngle & "</td><td class='bLumenCenter'>" & BeamVertAngle & "</td></td><td class='bLumenCenter'>" & FieldHorAngle & "</td><td class='bLumenCenter'>" & FieldVertAngle & "</td></tr>")
        str.AppendLine("</table>")

        Return str.ToString()
    End Function

    ''' <summary>
    ''' Keeps a reference to the data object that every Write method reads from.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass)
        DC = Data
    End Sub
End Class
