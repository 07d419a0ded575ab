Imports System.Text

''' <summary>
''' Builds the HTML fragments of the photometry report from the DataClass passed to the constructor.
''' Each Write method returns one table as a string, or an empty string where noted.
''' </summary>
Friend Class clsHTML
	''' <summary>
	''' Every Write method reads its angles, candela and lumen grids, totals and label text from
	''' this instance. It goes through the B and C members, the raw lData/lhorA/lVertA grid, Report
	''' and OutDoor.
	''' </summary>
	Private DC As DataClass

    ''' <summary>
    ''' Pairs a kept column's index in the Candelas array with its angle. Filtered type C columns
    ''' still read the right data column through it.
    ''' </summary>
    Private Structure horColumn
        ''' <summary>
        ''' Position in the second dimension of DC.C.Candelas. It can differ from the column's
        ''' position in the printed table.
        ''' </summary>
        Dim index As Integer
        ''' <summary>
        ''' Printed as the column header and passed to ClickHorizontal and ClickCandela.
        ''' </summary>
        Dim angle As Single
    End Structure

    ''' <summary>
    ''' Builds one candela table whose layout depends on Mytype: Type B, Type C, noquad (raw grid),
    ''' axial Type B, or a plain fallback grid for any other value. Mytype is ByRef but never
    ''' assigned. The increment arguments filter rows and columns by angle; values of 0 or less keep
    ''' every angle. IgnoreMultiplier divides each shown value by DC.CandelaMult. AddJavaScriptLinks
    ''' adds onclick attributes to headers and cells. The axial and fallback layouts ignore the
    ''' increments, links and multiplier.
    ''' </summary>
    Public Function WriteCATable(ByRef Mytype As Enums.CdTableTypes, Optional UseColors As Boolean = True, Optional UseTableHeader As Boolean = True, _
								Optional RoundCdValues As Boolean = True, Optional HorAngleIncrement As Single = -1, _
								Optional VertAngleIncrement As Single = -1, Optional AddJavaScriptLinks As Boolean = False, _
								Optional ByVal IgnoreMultiplier As Boolean = False) As String

		' Loop bounds are converted with CShort, so an angle count above 32767 raises an
		' OverflowException rather than truncating.
		Dim HorIndex As Short
		' lprec is the decimal count handed to ToPrettyNumber. CenterIndex and CenterVertical are
		' only set in the axial layout and default to 0.
		Dim lprec, CenterIndex, CenterVertical As Integer
		' Holds the class attribute for the current cell. It keeps its last value from cell to
		' cell and stays empty when UseColors is False.
		Dim CandelaText As String = ""
		' HorIG is the number of printed columns minus one, so a header colspan of HorIG + 2 spans
		' the angle label column plus every data column.
		Dim HorIG, VertIG As Short
		Dim HorAngle, VertAngle, Candela As Single
		' Holds an onclick attribute only when AddJavaScriptLinks is True; otherwise it stays
		' empty and adds nothing to the tags.
		Dim LinkText As String = ""
        ' Collects the whole table; the finished string is the method's return value.
        Dim myb As StringBuilder = New StringBuilder

        ' lprec starts at 0 and each lower threshold overrides the one before it. Example: a
        ' maximum of 3 cd ends at 4 decimals. Whole-number rounding below only happens while lprec
        ' is 0, that is when the maximum is at least 100.
        If DC.C.MaxCdValue < 100 Then lprec = 1
        If DC.C.MaxCdValue < 10 Then lprec = 3
        If DC.C.MaxCdValue < 5 Then lprec = 4

        ' Type B: rows are DC.B verticals and columns are DC.B horizontals, and Candelas is
        ' indexed (vertical, horizontal).
        If Mytype = Enums.CdTableTypes.TypeB Then
			If DC.B.Quadrants(1) = True Then
				VertIG = CShort(DC.B.VerticalCount - 1)
			Else
                VertIG = CShort((DC.B.VerticalCount - 1) / 2.0)
            End If
			' RoundCdValues is passed by value, so this only turns rounding off for this call.
			' Example: a Type B maximum of 400 with a Type C maximum of 300 leaves lprec 0 but no
			' rounding, so cells go through ToPrettyNumber with 0 decimals.
			If DC.B.MaxCdValue < 500 Then RoundCdValues = False
			VertIG = CShort(DC.B.VerticalCount - 1)
            ' Default column count before any increment filtering.
            HorIG = CShort(DC.B.HorizontalCount - 1)

            ' HorIG starts at -1 and rises once per kept angle, so it ends as kept columns minus
            ' one. Example: horizontals 0, 10, 20, 22.5 with increment 10 give HorIG 2 and a
            ' header colspan of 4.
            If HorAngleIncrement > 0 Then
                HorIG = -1
                For HorIndex = 0 To CShort(DC.B.HorizontalCount - 1)
                    ' Only angles that are exact multiples of the increment count. Example: with
                    ' increment 10, 22.5 leaves a non-zero remainder and its column is dropped.
                    If System.Math.IEEERemainder(DC.B.Horizontals(HorIndex), HorAngleIncrement) = 0 Then HorIG += 1
                Next HorIndex
            Else
                HorIG = CShort(DC.B.HorizontalCount - 1)
            End If

            ' Only the Type B table is stretched to full width.
            myb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' width='100%'>")
            If UseTableHeader Then
                ' The title row is followed by an empty corner cell that opens the angle header
                ' row.
                myb.AppendLine("<tr><th colspan='" & HorIG + 2 & "'><div class='bSectionHeader'>" & DC.Report.CandelaText & _
                                " Table - Type B</div></TH></tr>" & "<tr><td>&nbsp;</td>")
            Else
                ' Without a title, only the empty corner cell opens the header row.
                myb.AppendLine("<tr><td>&nbsp;</td>")
            End If
			' Without flood data, only the header row and a message are returned; no candela rows
			' follow.
			If DC.HasFloodData = False Then
                myb.AppendLine("<td NOWRAP class='bCAHeaderTop'>No Type B Data Available, check amount of down light.</td></tr></table>")
                Return myb.ToString
			End If

            ' Header cells use the same remainder test as the candela cells below, so each header
            ' lines up with its column.
            For HorIndex = 0 To CShort(DC.B.HorizontalCount - 1)
                Dim Writer As Boolean = True
				HorAngle = DC.B.Horizontals(HorIndex)
                If HorAngleIncrement > 0 And DC.B.HorizontalCount > 1 Then
                    If System.Math.IEEERemainder(HorAngle, HorAngleIncrement) <> 0 Then Writer = False
                End If
                ' The Type B layout never builds a horizontal link, and LinkText is still empty
                ' here, so these header cells have no onclick.
                If Writer = True Then myb.AppendLine("<td nowrap class='bCAHeaderTop'" & LinkText & ">" & HorAngle & "</td>")
            Next HorIndex
			Dim BreakOut As Boolean = False
			Dim BreakOutVert As Boolean = False
			' Rows are filtered like columns. IEEERemainder rounds the quotient to the nearest
			' even integer, so 35 with increment 10 gives -5 rather than 5; it is still non-zero
			' and the row is dropped.
			For VertIndex As Short = 0 To CShort(DC.B.VerticalCount - 1)
                BreakOutVert = True
				VertAngle = DC.B.Verticals(VertIndex)
                If VertAngleIncrement > 0 AndAlso System.Math.IEEERemainder(VertAngle, VertAngleIncrement) <> 0 Then BreakOutVert = False
                If BreakOutVert = True Then
                    If AddJavaScriptLinks = True Then LinkText = "onclick=""ClickVertical(" & VertAngle & ");"" "
                    ' Each row begins by closing the previous one. The first closing tag ends the
                    ' horizontal header row.
                    myb.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & LinkText & ">" & VertAngle & "</td>")
                    For HorIndex = 0 To CShort(DC.B.HorizontalCount - 1)
                        BreakOut = True
                        If HorAngleIncrement > 0 AndAlso System.Math.IEEERemainder(DC.B.Horizontals(HorIndex), HorAngleIncrement) <> 0 Then BreakOut = False
                        If BreakOut = True Then
                            ' Read at the original horizontal index, so dropped columns never
                            ' shift the data.
                            Candela = DC.B.Candelas(VertIndex, HorIndex)
                            ' Undoes the candela multiplier. Example: with CandelaMult 2, a stored
                            ' 1000 is shown as 500.
                            If IgnoreMultiplier = True Then Candela = Candela * (1 / DC.CandelaMult)
                            ' Colour classes compare against DC.B's own maximum and its beam and
                            ' field candela thresholds.
                            If UseColors Then
                                ' Thresholds are tried from highest to lowest and the first match
                                ' sets the class. With UseColors off, CandelaText stays empty and
                                ' cells get no class.
                                If Candela >= DC.B.MaxCdValue Then
                                    CandelaText = "class='bCAMax'"
                                ElseIf Candela >= DC.B.CandelaValue_Beam Then
                                    CandelaText = "class='bCABeam'"
                                ElseIf Candela >= DC.B.CandelaValue_Field Then
                                    CandelaText = "class='bCAField'"
                                Else
                                    CandelaText = "class='bCAOther'"
                                End If
                            End If
                            ' The link carries the candela before rounding, so the click handler
                            ' gets the full value rather than the printed one.
                            If AddJavaScriptLinks = True Then _
                                LinkText = "onclick=""ClickCandela(" & VertAngle & "," & DC.B.Horizontals(HorIndex) & "," & Candela & ");"" "
                            ' Rounding to whole candela happens only when the caller asked for it,
                            ' the Type B maximum is at least 500, and lprec is 0.
                            If RoundCdValues = True And lprec = 0 Then
                                ' CInt rounds halves to the nearest even number, so 2.5 prints as
                                ' 2.
                                Candela = CInt(Candela)
                            Else
                                ' The ToPrettyNumber result is stored back into the Single
                                ' Candela, so the cell prints that Single's default string form.
                                Candela = ToPrettyNumber(Candela, lprec)
                            End If
                            ' Append, not AppendLine, so all cells of a row follow each other
                            ' without line breaks.
                            myb.Append("<td " & CandelaText & LinkText & ">" & Candela & "</td>")
                        End If
                    Next HorIndex
                End If
            Next VertIndex

            ' Closes the last data row and the table.
            myb.AppendLine("</tr></table>")

        ElseIf Mytype = Enums.CdTableTypes.TypeC Then
            ' Type C: rows are DC.C verticals; columns come from the Columns list built below.
            HorIG = CShort(DC.C.HorizontalCount - 1)
            ' Same rounding cut-off as Type B, but tested against DC.C's maximum.
            If DC.C.MaxCdValue < 500 Then RoundCdValues = False

            ' Maps each printed column to its data index and angle. Header and cell loops both
            ' walk this list, so they always agree.
            Dim Columns As Generic.List(Of horColumn) = New Generic.List(Of horColumn)
            If HorAngleIncrement > 0 Then
                Dim c0 As horColumn
                c0.index = 0
                ' HorIndex is still 0 here, so the first column is always the first horizontal
                ' angle whatever the increment.
                c0.angle = DC.C.Horizontals(HorIndex)
                ' The first kept column is added before the thinning loop, so it is never subject
                ' to the spacing test.
                Columns.Add(c0)


                ' Overwritten from the list size once the columns are chosen.
                HorIG = 0
                ' The spacing is measured from 0, not from the first angle. This matters only when
                ' the horizontals do not start at 0.
                Dim nextHor As Single = 0
                ' Walks only the inner angles; the first and last are added separately. An angle
                ' is kept once it reaches the previous kept angle plus the increment, and 90 and
                ' 180 are always kept. Example: 0..180 by 10 with increment 25 keeps 0, 30, 60,
                ' 90, 120, 150, 180.
                For HorIndex = 1 To CShort(DC.C.HorizontalCount - 2)
                    ' The spacing rule follows the last kept angle rather than a fixed grid.
                    ' Example: 0..180 by 15 with increment 20 keeps 30 (at least 20), 60 (at least
                    ' 50), 90, 120 and 150. 165 is below 170, and 180 is added after the loop.
                    If DC.C.Horizontals(CInt(HorIndex)) >= (nextHor + HorAngleIncrement) Or DC.C.Horizontals(CInt(HorIndex)) = 90 Or DC.C.Horizontals(CInt(HorIndex)) = 180 Then
                        Dim ctmp As horColumn
                        ctmp.index = HorIndex
                        ctmp.angle = DC.C.Horizontals(CInt(HorIndex))
                        Columns.Add(ctmp)

                        ' Keeping 90 or 180 also resets the spacing from that angle.
                        nextHor = DC.C.Horizontals(CInt(HorIndex))
                    End If
                Next HorIndex

                Dim c1 As horColumn
                ' The last horizontal angle is prepared here so the final column always closes the
                ' range.
                c1.index = CInt(DC.C.HorizontalCount - 1)
                c1.angle = DC.C.Horizontals(CInt(DC.C.HorizontalCount - 1))
                ' The guard stops a single-angle set from listing index 0 twice.
                If (DC.C.HorizontalCount > 1) Then Columns.Add(c1)

                ' Colspan is based on the number of kept columns, not on the original angle count.
                HorIG = CShort(Columns.Count - 1)
            Else
                ' No increment: every horizontal becomes a column with index equal to its
                ' position.
                HorIG = CShort(DC.C.HorizontalCount - 1)
                For HorIndex = 0 To CShort(DC.C.HorizontalCount - 1)
                    Dim ctmp As horColumn
                    ctmp.index = HorIndex
                    ctmp.angle = DC.C.Horizontals(CInt(HorIndex))
                    Columns.Add(ctmp)
                Next HorIndex
            End If

            ' Unlike Type B, this table has no width attribute.
            myb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
            If UseTableHeader = True Then
                ' With a title, the corner cell gets the top-header class; without one, the corner
                ' cell below is unstyled.
                myb.AppendLine("<tr><th colspan='" & HorIG + 2 & "'><div class='bSectionHeader'>" & DC.Report.CandelaText & _
                                " Table - Type C</div></TH></tr>" & "<tr><td class='bCAHeaderTop'>&nbsp;</td>")
            Else
                myb.AppendLine("<tr><td>&nbsp;</td>")
            End If
            ' One header per Columns entry; with links on, each header calls ClickHorizontal with
            ' its angle.
            For HorIndex = 0 To CShort(Columns.Count - 1)
                HorAngle = Columns(CInt(HorIndex)).angle
                If AddJavaScriptLinks = True Then LinkText = "onclick=""ClickHorizontal(" & HorAngle & ");"" "
                myb.AppendLine("<td nowrap class='bCAHeaderTop'" & LinkText & ">" & HorAngle & "</td>")
            Next HorIndex

            Dim BreakOut As Boolean = False
            ' Vertical filtering uses the same IEEERemainder test as Type B; horizontal filtering
            ' was already done through Columns.
            For VertIndex As Short = 0 To CShort(DC.C.VerticalCount - 1)
                BreakOut = True
                VertAngle = DC.C.Verticals(VertIndex)
                If VertAngleIncrement > 0 AndAlso System.Math.IEEERemainder(VertAngle, VertAngleIncrement) <> 0 Then BreakOut = False
                If BreakOut = True Then
                    If AddJavaScriptLinks = True Then LinkText = "onclick=""ClickVertical(" & VertAngle & ");"" "
                    myb.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & LinkText & ">" & VertAngle & "</td>")
                    For HorIndex = 0 To CShort(Columns.Count - 1)
                        ' An index outside the Candelas array is shown as -1 instead of stopping
                        ' the whole table.
                        Try
                            ' Rows use the vertical position and columns use the stored data
                            ' index.
                            Candela = DC.C.Candelas(VertIndex, Columns(CInt(HorIndex)).index)
                        Catch ex As Exception
                            ' -1 is below any non-negative threshold, so a missing value is
                            ' coloured bCAOther.
                            Candela = -1
                        End Try
                        ' The -1 placeholder is divided too. Example: with CandelaMult 2 it shows
                        ' as -0.5.
                        If IgnoreMultiplier = True Then Candela = Candela * (1 / DC.CandelaMult)
                        If UseColors Then
                            ' The maximum comes from DC.C, but the beam and field thresholds come
                            ' from DC.B and apply only when flood data exists. Without flood data,
                            ' any cell below the maximum is bCAOther. And evaluates both operands,
                            ' so DC.B is read either way.
                            If Candela >= DC.C.MaxCdValue Then
                                CandelaText = "class='bCAMax'"
                            ElseIf Candela >= DC.B.CandelaValue_Beam And DC.HasFloodData Then
                                CandelaText = "class='bCABeam'"
                            ElseIf Candela >= DC.B.CandelaValue_Field And DC.HasFloodData Then
                                CandelaText = "class='bCAField'"
                            Else
                                CandelaText = "class='bCAOther'"
                            End If
                        End If
                        ' The link passes the kept column's angle and the candela before rounding.
                        If AddJavaScriptLinks = True Then _
                            LinkText = "onclick=""ClickCandela(" & VertAngle & "," & Columns(CInt(HorIndex)).angle & "," & Candela & ");"" "
                        ' Rounding follows the same rule as Type B, but uses the Type C cut-off
                        ' set above.
                        If RoundCdValues = True And lprec = 0 Then
                            Candela = CInt(Candela)
                        Else
                            Candela = ToPrettyNumber(Candela, lprec)
                        End If
                        ' Cells of one row are appended without line breaks.
                        myb.Append("<td " & CandelaText & LinkText & ">" & Candela & "</td>")
                    Next HorIndex
                End If
            Next VertIndex
            ' Closes the last row and the table.
            myb.AppendLine("</tr></table>")
        ElseIf Mytype = Enums.CdTableTypes.noquad Then

            ' The noquad layout prints the raw lData grid with every angle; the increment
            ' arguments are not applied.
            HorIG = CShort(DC.lHorNum)
            ' The header colspan HorIG + 2 equals lHorNum + 1: the vertical label column plus one
            ' column per lhorA angle.
            HorIG = CShort(DC.lHorNum - 1)
            myb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
            If UseTableHeader = True Then
                myb.AppendLine("<tr><th colspan='" & HorIG + 2 & "'><div class='bSectionHeader'>" & DC.Report.CandelaText & _
                                " Table - Type C</div></TH></tr>" & "<tr><td class='bCAHeaderTop'>&nbsp;</td>")
            Else
                myb.AppendLine("<tr><td>&nbsp;</td>")
            End If
            ' Every lhorA angle becomes a header, with ClickHorizontal links when requested.
            For HorIndex = 0 To CShort(DC.lHorNum - 1)
                HorAngle = DC.lhorA(CInt(HorIndex))
                If AddJavaScriptLinks = True Then LinkText = "onclick=""ClickHorizontal(" & HorAngle & ");"" "
                myb.AppendLine("<td nowrap class='bCAHeaderTop'" & LinkText & ">" & HorAngle & "</td>")
            Next
            ' One row per lVertA angle. lData is read as (vertical, horizontal) with no range
            ' guard, so its bounds must cover lVertNum by lHorNum.
            For VertIndex As Short = 0 To CShort(DC.lVertNum - 1)
                VertAngle = DC.lVertA(CInt(VertIndex))
                If AddJavaScriptLinks = True Then LinkText = "onclick=""ClickVertical(" & VertAngle & ");"" "
                myb.AppendLine("</tr><tr><td nowrap class='bCAHeaderLeft' " & LinkText & ">" & VertAngle & "</td>")
                For HorIndex = 0 To CShort(DC.lHorNum - 1)
                    Candela = DC.lData(VertIndex, HorIndex)
                    If IgnoreMultiplier = True Then Candela = Candela * (1 / DC.CandelaMult)
                    If UseColors = True Then
                        ' Colour rules match the Type C layout: C maximum, and B beam and field
                        ' thresholds only with flood data.
                        If Candela >= DC.C.MaxCdValue Then
                            CandelaText = "class='bCAMax'"
                        ElseIf Candela >= DC.B.CandelaValue_Beam And DC.HasFloodData Then
                            CandelaText = "class='bCABeam'"
                        ElseIf Candela >= DC.B.CandelaValue_Field And DC.HasFloodData Then
                            CandelaText = "class='bCAField'"
                        Else
                            CandelaText = "class='bCAOther'"
                        End If
                    End If
                    ' The link carries the angle pair and the unrounded candela.
                    If AddJavaScriptLinks = True Then _
                        LinkText = "onclick=""ClickCandela(" & VertAngle & "," & DC.lhorA(CInt(HorIndex)) & _
                            "," & Candela & ");"" "
                    ' Rounding uses lprec and the RoundCdValues argument as given. This layout has
                    ' no 500 cd cut-off.
                    If RoundCdValues = True And lprec = 0 Then
                        Candela = CInt(Candela)
                    Else
                        Candela = ToPrettyNumber(Candela, lprec)
                    End If
                    myb.Append("<td " & CandelaText & LinkText & ">" & Candela & "</td>")
                Next HorIndex
            Next VertIndex
            myb.AppendLine("</tr></table>")

        ElseIf Mytype = Enums.CdTableTypes.TypeBAxial Then
            ' Data index of the horizontal angle shown on the current row, counted from the end.
            Dim HorI As Integer

            ' The opening row is left open for the title cell or the no-data message.
            myb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' >" & "<tr>")
            ' Four columns: horizontal angle, its candela, vertical angle, its candela.
            If UseTableHeader = True Then _
                myb.AppendLine("<th colspan=" & 4 & "><div class='bSectionHeader'>" & "Axial " & DC.Report.CandelaText & " - Type B" & _
                                "</div></TH></tr>" & "<tr>")
            ' As in Type B, a missing flood data set ends the table with a message.
            If DC.HasFloodData = False Then
                myb.AppendLine("<td NOWRAP class='bCAHeaderTop'>No Type B Data Available, check amount of down light.</td></tr></table>")
                Return myb.ToString
            End If

            ' Column headings for the two angle and candela pairs.
            myb.AppendLine("<tr><td NOWRAP class='bCAHeaderTop'>Horizontal</td>")
            myb.AppendLine("<td NOWRAP class='bCAHeaderTop'>Candela</td>")
            myb.AppendLine("<td NOWRAP class='bCAHeaderTop'>Vertical</td>")
            myb.AppendLine("<td NOWRAP class='bCAHeaderTop'>Candela</td>")

            ' Row count is the longer of the two angle lists. The shorter side is padded with
            ' empty cells.
            If DC.B.HorizontalCount >= DC.B.VerticalCount Then
                ' VertIG is a row count here, not a count minus one. Example: 5 horizontals and 3
                ' verticals give 5 rows, and rows 3 and 4 leave the vertical pair blank. The
                ' counts are compared, but the array lengths set the size.
                VertIG = CShort(DC.B.Horizontals.Length)
            Else
                VertIG = CShort(DC.B.Verticals.Length)
            End If

            ' Finds the index of vertical 0 and horizontal 0. If either angle is absent, the index
            ' stays 0 and the first row or column is used.
            For HorIndex = 0 To CShort(DC.B.Verticals.Length - 1)
                ' The colon keeps the assignment and Exit For on the same single-line If, so only
                ' the first vertical equal to 0 is taken. HorIndex is reused as the vertical
                ' counter.
                If DC.B.Verticals(HorIndex) = 0 Then CenterVertical = HorIndex : Exit For
            Next HorIndex
            For HorIndex = 0 To CShort(DC.B.Horizontals.Length - 1)
                If DC.B.Horizontals(HorIndex) = 0 Then CenterIndex = HorIndex : Exit For
            Next HorIndex
            ' Each pass writes one row holding both pairs; either side may be padding.
            For VertIndex As Short = 0 To CShort(VertIG - 1)
                myb.AppendLine("</tr><tr>")
                ' Example: with 5 horizontals, row 0 shows index 4 and row 4 shows index 0.
                If VertIndex < DC.B.Horizontals.Length Then
                    ' Horizontal angles are listed from last to first, each paired with its
                    ' candela on the vertical-0 row.
                    HorI = DC.B.Horizontals.Length - VertIndex - 1
                    myb.AppendLine("<td NOWRAP class='bCAHeaderLeft'>" & DC.B.Horizontals(HorI) & "</td>")
                    ' All horizontal-side candelas come from the single row found for vertical 0.
                    Candela = DC.B.Candelas(CenterVertical, HorI)
                    If UseColors Then
                        If Candela >= DC.B.MaxCdValue Then
                            CandelaText = "class='bCAMax'"
                        ElseIf Candela >= DC.B.CandelaValue_Beam Then
                            CandelaText = "class='bCABeam'"
                        ElseIf Candela >= DC.B.CandelaValue_Field Then
                            CandelaText = "class='bCAField'"
                        Else
                            CandelaText = "class='bCAOther'"
                        End If
                    End If
                    ' This side prints either the whole-number value or the raw Single. It skips
                    ' ToPrettyNumber, so 123.456 prints unchanged when rounding is off.
                    If RoundCdValues = True AndAlso lprec = 0 Then
                        myb.Append("<td " & CandelaText & ">" & CInt(Candela) & "</td>")
                    Else
                        myb.Append("<td " & CandelaText & ">" & Candela & "</td>")
                    End If
                Else
                    ' Two empty cells keep the vertical pair in its own columns once the
                    ' horizontals run out.
                    myb.AppendLine("<TD>&nbsp;</td><TD>&nbsp;</td>")
                End If
                ' Vertical angles run in stored order, unlike the reversed horizontals.
                If VertIndex < DC.B.Verticals.Length Then
                    myb.AppendLine("<td NOWRAP class='bCAHeaderLeft'>" & DC.B.Verticals(CInt(VertIndex)) & "</td>")
                    Try
                        ' Vertical angles are listed in order, each paired with its candela in the
                        ' horizontal-0 column. An index out of range shows -1.
                        Candela = DC.B.Candelas(VertIndex, CenterIndex)
                    Catch ex As Exception
                        Candela = -1
                    End Try
                    If UseColors Then
                        If Candela >= DC.B.MaxCdValue Then
                            CandelaText = "class='bCAMax'"
                        ElseIf Candela >= DC.B.CandelaValue_Beam Then
                            CandelaText = "class='bCABeam'"
                        ElseIf Candela >= DC.B.CandelaValue_Field Then
                            CandelaText = "class='bCAField'"
                        Else
                            CandelaText = "class='bCAOther'"
                        End If
                    End If
                    ' The vertical side formats like the other layouts, so the two halves of a row
                    ' can show different precision.
                    If RoundCdValues = True And lprec = 0 Then
                        Candela = CInt(Candela)
                    Else
                        Candela = ToPrettyNumber(Candela, lprec)
                    End If
                    ' Each vertical-side candela cell is written on its own line, unlike the
                    ' horizontal side.
                    myb.AppendLine("<td " & CandelaText & ">" & Candela & "</td>")
                Else
                    ' Padding for rows beyond the last vertical angle.
                    myb.AppendLine("<TD>&nbsp;</td><TD>&nbsp;</td>")
                End If
            Next VertIndex
            ' Closes the last row and the axial table.
            myb.AppendLine("</tr></table>")

        Else

            ' Fallback layout: the raw lData grid with no colours, rounding or links.
            HorIG = CShort(DC.lHorNum - 1)
            ' This branch opens its first row together with the table tag.
            myb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr>")
            ' Colspan lHorNum + 1 covers the label column plus one column per angle.
            If UseTableHeader = True Then _
                myb.AppendLine("<th colspan='" & DC.lHorNum + 1 & "'><div class='bSectionHeader'>" & DC.Report.CandelaText & _
                            " Table" & "</div></TH></tr>" & "<tr><td>&nbsp;</td>")
            ' HorIG is lHorNum - 1, so the loop visits every lhorA entry.
            For HorIndex = 0 To HorIG
                myb.AppendLine("<td NOWRAP align='center' class='bCAHeaderTop'>" & CStr(DC.lhorA(HorIndex)) & "</td>")
            Next HorIndex
            For VertIndex As Short = 0 To CShort(DC.lVertNum - 1)
                myb.AppendLine("</tr><tr><td NOWRAP align='center' class='bCAHeaderLeft'>" & DC.lVertA(VertIndex) & "</td>")
                For HorIndex = 0 To HorIG
                    ' Values are printed as stored: no multiplier, rounding or ToPrettyNumber, and
                    ' every cell gets bCAOther.
                    myb.AppendLine("<td class='bCAOther'>" & DC.lData(VertIndex, HorIndex) & "</td>")
                Next HorIndex
            Next VertIndex
            myb.AppendLine("</tr></table>")
        End If
		Return myb.ToString
    End Function

    ''' <summary>
    ''' Builds the average luminance table from DC.C.AveLumValues. Only six vertical angles get
    ''' rows, and columns are thinned horizontals. Data rows are built first; the table tag and
    ''' title are put in front at the end. If every printed value rounds to 0, an empty string is
    ''' returned instead.
    ''' </summary>
    Public Function WriteAverageLuminanceTable(Optional ByVal UseTableHeader As Boolean = True) As String
        ' Caption text such as "Average <luminance> (<cd>/m2)" built from the report's labels.
        Dim TableHeader As String = "Average " & DC.Report.luminanceText & " (" & DC.Report.CandelaAbbrev & "/m2)"
		Dim LumTable As StringBuilder = New StringBuilder
		' a_Build is the current rounded cell; TableValue is the largest cell seen, and it decides
		' whether the table is returned at all.
		Dim a_Build As Single
		Dim TableValue As Single
		' Counts the header columns so the title colspan can be set after the loop.
		Dim NumCols As Integer

		Dim VertIndex As Short
		Dim HorIndex As Integer
		' Column step that keeps roughly a dozen columns. Example: 73 horizontals give step 1 +
		' Int(72/12) = 7, which shows indexes 0, 7, …, 70, that is 11 columns.
		Dim lColIncrement As Integer = CInt(1 + Int((DC.C.HorizontalCount - 1) / 12))

        ' The corner header cell is empty; the angles follow on this row.
        LumTable.AppendLine("<tr><td NOWRAP align=center class='bCAHeaderTop'></td>")
        ' The last horizontal is shown only when the step divides its index. Example: 37
        ' horizontals give step 1 + Int(36/12) = 4, so indexes 0, 4, ..., 36 appear as 10 columns
        ' including the last.
        For HorIndex = 0 To CInt(DC.C.HorizontalCount - 1) Step lColIncrement
            LumTable.AppendLine("<td NOWRAP align=center class='bCAHeaderTop'>" & CStr(DC.C.Horizontals(CInt(HorIndex))) & "</td>")
			NumCols += 1
		Next
        LumTable.Append("</tr>")
		For VertIndex = 0 To CShort(DC.C.VerticalCount - 1)
            ' Only these vertical angles get a row. Any other vertical is left out even if
            ' present.
            If (DC.C.Verticals(CInt(VertIndex)) = 0 Or DC.C.Verticals(CInt(VertIndex)) = 45 Or DC.C.Verticals(CInt(VertIndex)) = 55 Or DC.C.Verticals(CInt(VertIndex)) = 65 Or DC.C.Verticals(CInt(VertIndex)) = 75 Or DC.C.Verticals(CInt(VertIndex)) = 85) Then
                ' Row label is the vertical angle itself.
                LumTable.AppendLine("<tr><td NOWRAP align=center class='bCAHeaderLeft'>" & DC.C.Verticals(CInt(VertIndex)) & "</td>")
                ' Same start and step as the header, so each cell sits under its angle.
                For HorIndex = 0 To CInt(DC.C.HorizontalCount - 1) Step lColIncrement
                    ' Rounded to whole numbers with Math.Round, which rounds halves to even.
                    a_Build = CSng(System.Math.Round(DC.C.AveLumValues(CInt(VertIndex), CInt(HorIndex)), 0))
                    ' TableValue starts at 0, so negative averages never raise it; a table of only
                    ' negative or near-zero values is suppressed.
                    If a_Build > TableValue Then TableValue = a_Build
                    ' Each value is printed as a whole number.
                    LumTable.AppendLine("<td class=bAveLum>" & a_Build & "</td>")
                Next HorIndex
            End If
		Next VertIndex
		' If every shown value rounds to 0, the table is left out entirely.
		If TableValue = 0 Then Return ""
        ' The closing tag goes on now; the opening tag is put in front at the return.
        LumTable.Append("</table>")
        ' insert tableheader here


        Dim begintable As String = "<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>"
        ' The header is added last because its colspan needs NumCols, which is only known after
        ' the columns are counted.
        If UseTableHeader = True Then
            ' Colspan NumCols + 1 adds the vertical label column to the counted angle columns.
            begintable &= "<tr><th colspan=" & NumCols + 1 & "><div class='bSectionHeader'>" & TableHeader & "</div></TH></tr>"
        End If
        ' The table tag and optional title come first, followed by the header row, data rows and
        ' closing tag.
        Return begintable & LumTable.ToString
    End Function

    ''' <summary>
    ''' Builds the flood zonal lumen table from DC.B. Each cell is the lumens of the zone between
    ''' two neighbouring angles, labelled by its midpoints. Colours come from the zone's candela in
    ''' LumenCaData. A footer gives maximum, field and total lumens. Only the right half is shown
    ''' when quadrants 2 and 3 are both absent.
    ''' </summary>
    Public Function WriteLUTable_Flood(Optional ByVal UseColors As Boolean = True) As String
        ' Holds the current cell's class attribute. It is reused for every cell and stays empty
        ' when UseColors is False.
        Dim LuTableflood As String = ""
        Dim VertIndex, HorIndex As Short
        Dim Lumen, Candela As Single
        Dim VertEnd, HorEnd, HorStart As Short
        ' True when only the right half is tabulated; it switches the footer to its right-side
        ' wording.
        Dim skiph As Boolean = False
        Dim TableHeader As String = "Zonal " & DC.Report.LumenText & " Tabulation - Flood Type"

        If DC.B.Quadrants(1) = True Then
            VertEnd = CShort(DC.B.VerticalCount - 2)
        Else
            VertEnd = CShort((DC.B.VerticalCount - 3) / 2.0)
        End If
        ' VerticalCount - 2 is the last index that still has a next vertical to pair with for a
        ' midpoint.
        VertEnd = CShort(DC.B.VerticalCount - 2)

        ' If neither quadrant 2 nor 3 is present, only the right half from the horizontal centre
        ' is tabulated, and the footer labels its field and total lumens as right side.
        If (DC.B.Quadrants(2) = True) Or (DC.B.Quadrants(3) = True) Then
            HorStart = 0
            ' Full width: zones from the first horizontal up to the one before the last.
            HorEnd = CShort(DC.B.HorizontalCount - 2)
        Else
            ' Right half: zones start at the horizontal centre index.
            HorStart = CShort(DC.B.HorizontalCenterIndex)
            HorEnd = CShort(DC.B.HorizontalCount - 2)
            skiph = True
        End If
        Dim lumentext As StringBuilder = New StringBuilder

        ' Colspan counts the zones plus the label column. Example: HorStart 0 and HorEnd 8 give 9
        ' zones and a colspan of 10.
        lumentext.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th " &
                             "colspan=" & CShort(HorEnd - HorStart + 2) & "><div class='bSectionHeader'>" &
                             TableHeader & "</div></TH></tr>" & "<tr><TD>&nbsp;</td>")

        ' Each column and row is labelled with the midpoint between two neighbouring angles. That
        ' is why the end indexes stop one short of the last angle.
        For HorIndex = HorStart To HorEnd
            ' Header label is the midpoint of the zone's two bounding horizontals. Example: 10 and
            ' 20 give 15.
            lumentext.AppendLine("<td class='bCAHeaderTop' NOWRAP>" & _
                         GetMidPoint(DC.B.Horizontals(HorIndex + 1), DC.B.Horizontals(HorIndex)) & "</td>")
        Next
        ' Row labels follow the same midpoint rule on the verticals.
        For VertIndex = 0 To VertEnd
            lumentext.AppendLine("</tr><tr><td class='bCAHeaderLeft'>" & _
                    GetMidPoint(DC.B.Verticals(VertIndex + 1), DC.B.Verticals(VertIndex)) & "</td>")
            For HorIndex = HorStart To HorEnd
                ' The lumens shown are rounded to one decimal with Math.Round, which rounds halves
                ' to even.
                Lumen = CSng(System.Math.Round(DC.B.LumenData(VertIndex, HorIndex), 1))
                ' The zone's candela is rounded to one decimal and used only to pick the colour.
                Candela = CSng(System.Math.Round(DC.B.LumenCaData(VertIndex, HorIndex), 1))
                If UseColors Then
                    ' Max colouring needs exact equality with LumensMax on the unrounded value.
                    ' Beam and field colouring use the zone's candela, not its lumens.
                    If DC.B.LumenData(VertIndex, HorIndex) = DC.B.LumensMax Then
                        LuTableflood = "class=bCAMax"
                    ElseIf Candela >= DC.B.CandelaValue_Beam Then
                        LuTableflood = "class=bCABeam"
                    ElseIf Candela >= DC.B.CandelaValue_Field Then
                        LuTableflood = "class=bCAField"
                    Else
                        LuTableflood = "class=bCAOther"
                    End If
                End If

                ' Cells of one row are appended without line breaks.
                lumentext.Append("<td " & LuTableflood & ">" & Lumen & "</td>")
            Next HorIndex
            If VertIndex = DC.B.VerticalCenterIndex - 1 Then
                VertEnd = CShort(VertEnd + 1)
            End If
            VertEnd = CShort(VertEnd + 1)
        Next VertIndex
        ' The full-width footer reports maximum, field and total lumens unchanged.
        If skiph = False Then
            ' After the inner loop, HorIndex is one past HorEnd, and that value is used as the
            ' colspan.
            lumentext.AppendLine("</tr><tr><TD></td><td align=left colspan=" & HorIndex & ">" &
                "Maximum " & DC.Report.LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensMax, 1) & "<BR>" &
                "Field " & DC.Report.LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensField, 1) & "<BR>" &
                "Total " & DC.Report.LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensTotal, 1) & "</td></tr></table>")
        Else
            ' The right-side footer halves field and total lumens after ToPrettyNumber; the
            ' maximum is not halved.
            lumentext.AppendLine("</tr><tr><TD></td><td align=left colspan=" & HorIndex & ">" &
                "Maximum " & DC.Report.LumenAbbrev & ": " & ToPrettyNumber(DC.B.LumensMax, 1) & "<BR>" &
                "Field " & DC.Report.LumenAbbrev & " (Right Side): " & ToPrettyNumber(DC.B.LumensField, 1) / 2.0 & "<BR>" &
                "Total " & DC.Report.LumenAbbrev & " (Right Side): " & ToPrettyNumber(DC.B.LumensTotal, 1) / 2.0 & "</td></tr></table>")
        End If

        Return lumentext.ToString
    End Function

    ''' <summary>
    ''' Average of the two values whatever their order. Example: (10, 0) and (0, 10) both give 5.
    ''' </summary>
    Public Function GetMidPoint(ByRef v1 As Single, ByRef v2 As Single) As Single
        ' Both branches compute the smaller value plus half the gap, which equals (v1 + v2) / 2.
        ' Neither ByRef argument is written.
        If v1 > v2 Then
            Return (v2 + ((v1 - v2) / 2))
        Else
            Return v1 + ((v2 - v1) / 2)
        End If

    End Function

	''' <summary>
	''' Sums DC.C.LumenZones (10° zones) into fixed ranges. Each range is then expressed as a
	''' percentage of lamp lumens (DC.LampLUTotal) and of luminaire lumens (LumenZoneTotal). The
	''' summary table drops the lamp column for absolute photometry and drops upper-hemisphere rows
	''' when those were not tested. Row 6 (0-90) is always written, in footer style.
	''' </summary>
	Public Function WriteLUSummary_Indoor() As String
		' Ten slots indexed 0..9; only slots 0..8 get labels and rows.
		Dim RowLabel(9) As String
		Dim Lumens(9) As Single
		Dim LampPercent(9) As Single
        Dim LumPercent(9) As Single
        Dim gIndex As Short
		' lLastRow is 9, and both row loops stop at lLastRow - 1, that is 8.
		Dim lLastRow As Short = CShort(RowLabel.Length - 1)
		' Column count for the caption colspan, set again just below from the photometry type.
		Dim lTotalLamp As Integer = 4
		Dim lIndex As Short
		Dim ibuilder As StringBuilder
		Dim WriteRow As Boolean
        Dim lCaption As String = "Zonal " & DC.Report.LumenText & " Summary"

		' Absolute photometry has no lamp column, so the caption spans 3 columns instead of 4.
		If DC.IsAbsolutePhotometry = True Then
			lTotalLamp = 3
		Else
			lTotalLamp = 4
		End If
		' Labels pair with the Lumens slots summed below, index for index.
		RowLabel(0) = "0-30"
		RowLabel(1) = "0-40"
		RowLabel(2) = "0-60"
		RowLabel(3) = "60-90"
		RowLabel(4) = "70-100"
		RowLabel(5) = "90-120"
		RowLabel(6) = "0-90"
		RowLabel(7) = "90-180"
		RowLabel(8) = "0-180"
		' Each LumenZones entry is a 10° zone from nadir, so index 0 is 0-10 and 0..2 is 0-30. The
		' sums reach index 17, so at least 18 zones must exist.
		For lIndex = 0 To 2
			Lumens(0) = Lumens(0) + DC.C.LumenZones(lIndex)
		Next
		For lIndex = 0 To 3
			Lumens(1) = Lumens(1) + DC.C.LumenZones(lIndex)
		Next
		For lIndex = 0 To 5
			Lumens(2) = Lumens(2) + DC.C.LumenZones(lIndex)
		Next
        ' 60-90 covers zones 6..8.
        For lIndex = 6 To 8
            Lumens(3) = Lumens(3) + DC.C.LumenZones(lIndex)
		Next
        ' 70-100 covers zones 7..9 and so crosses into the upper hemisphere.
        For lIndex = 7 To 9
            Lumens(4) = Lumens(4) + DC.C.LumenZones(lIndex)
		Next
        ' 90-120 covers upper zones 9..11.
        For lIndex = 9 To 11
            Lumens(5) = Lumens(5) + DC.C.LumenZones(lIndex)
		Next
        ' 0-90 covers all nine downward zones, 90-180 covers zones 9..17, and 0-180 covers both.
        For lIndex = 0 To 8
            Lumens(6) = Lumens(6) + DC.C.LumenZones(lIndex)
		Next
        For lIndex = 9 To 17
            Lumens(7) = Lumens(7) + DC.C.LumenZones(lIndex)
		Next
        For lIndex = 0 To 17
            Lumens(8) = Lumens(8) + DC.C.LumenZones(lIndex)
		Next
		Lumens(9) = DC.C.LumenZoneTotal
		' Stops before the last slot; Lumens(9) is filled but never gets a row.
		For gIndex = 0 To CShort(lLastRow - 1)
            ' Each range is given as a share of lamp lumens and as a share of the zone total.
            LampPercent(gIndex) = modGlobal.GetPercent(Lumens(gIndex), DC.LampLUTotal)
			LumPercent(gIndex) = GetPercent(Lumens(gIndex), DC.C.LumenZoneTotal)
		Next
		ibuilder = New StringBuilder
        ibuilder.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
        ' The caption spans 4 columns, or 3 when there is no lamp column.
        ibuilder.AppendLine("<tr><th colspan=" & lTotalLamp & "><div class='bSectionHeader'>" & lCaption & "</div></TH></tr>")
        ibuilder.AppendLine("<tr><td class=bHeaderLeft>Zone</td>")
        ibuilder.AppendLine("<td class=bHeaderRight>" & DC.Report.LumensText & "</td>")
        ' The % Lamp heading is written only for relative photometry, matching the cell layout
        ' below.
        If DC.IsAbsolutePhotometry = False Then
            ibuilder.AppendLine("<td class=bHeaderRight>% Lamp</td>")
        End If
        ibuilder.AppendLine("<td class=bHeaderRight>% Luminaire</td></tr>")
        ' Rows 0..8 in label order; row 6 gets footer styling wherever it falls.
        For gIndex = 0 To CShort(lLastRow - 1)
            WriteRow = True
            ' Without the upper hemisphere, only rows 0-30 through 60-90 and the 0-90 total are
            ' written.
            If DC.C.HasUpperHemisphereTested = False Then
                ' Example: without upper data, rows 4 (70-100), 5 (90-120), 7 (90-180) and 8
                ' (0-180) are skipped; row 6 is restored just below.
                If gIndex > 3 Then WriteRow = False
                ' The 0-90 row is styled as a footer.
                If gIndex = 6 Then
                    WriteRow = True
                End If
            End If
            If WriteRow Then
                ' Absolute photometry rows have three cells: zone, lumens and % Luminaire.
                If DC.IsAbsolutePhotometry = True Then
                    If gIndex = 6 Then
                        ibuilder.AppendLine("<tr><td class=bFooterLeft NOWRAP>" & RowLabel(CInt(gIndex)) & _
                                            "</td><td class=bFooterRight>" & ToPrettyNumber(Lumens(CInt(gIndex)), 1) & _
                                            "</td><td class=bFooterRight>" & System.Math.Round(LumPercent(CInt(gIndex)), 1) & "%</td></tr>")
                    Else
                        ibuilder.AppendLine("<tr><td class=bValue NOWRAP>" & RowLabel(CInt(gIndex)) & _
                                            "</td><td class=bLumen>" & ToPrettyNumber(Lumens(CInt(gIndex)), 1) & _
                                            "</td><td class=bLumen>" & System.Math.Round(LumPercent(CInt(gIndex)), 1) & "%</td></tr>")
                    End If
                Else
                    ' Relative photometry rows add % Lamp between lumens and % Luminaire.
                    If gIndex = 6 Then
                        ibuilder.AppendLine("<tr><td class=bFooterLeft NOWRAP>" & RowLabel(CInt(gIndex)) & _
                                            "</td><td class=bFooterRight>" & ToPrettyNumber(Lumens(CInt(gIndex)), 1) & _
                                            "</td><td class=bFooterRight>" & System.Math.Round(LampPercent(CInt(gIndex)), 1) & _
                                            "%</td><td class=bFooterRight>" & System.Math.Round(LumPercent(CInt(gIndex)), 1) & "%</td></tr>")
                    Else
                        ibuilder.AppendLine("<tr><td class=bValue NOWRAP>" & RowLabel(CInt(gIndex)) & _
                                            "</td><td class=bLumen>" & ToPrettyNumber(Lumens(CInt(gIndex)), 1) & _
                                            "</td><td class=bLumen>" & System.Math.Round(LampPercent(CInt(gIndex)), 1) & _
                                            "%</td><td class=bLumen>" & System.Math.Round(LumPercent(CInt(gIndex)), 1) & "%</td></tr>")
                    End If
                End If
            End If
        Next gIndex
        ibuilder.AppendLine("</table>")
		Return ibuilder.ToString
	End Function

	''' <summary>
	''' The EU form of the zonal summary labels the totals DLOR, ULOR and LOR and prints percentages
	''' of lamp lumens only. The table always has four columns. It stops after the 0-90 row when the
	''' upper hemisphere was not tested; otherwise it adds a ULR footer.
	''' </summary>
	Public Function WriteLUSummary_Indoor_EU() As String
		Dim RowLabel(8) As String
        Dim RowLabel2(8) As String
        Dim Lumens(8) As Single
		Dim LampPercent(8) As Single
        Dim LumPercent(8) As Single
        Dim gIndex As Short
		Dim ibuilder As StringBuilder
        Dim lCaption As String = "Zonal " & DC.Report.LumenText & " Summary"

        ' The first four rows carry no row-group label in the first column.
        RowLabel(0) = ""
        RowLabel(1) = ""
        RowLabel(2) = ""
        RowLabel(3) = ""
        ' The first column labels the totals: DLOR on 0-90, ULOR on 90-180 and LOR on 0-180.
        RowLabel(4) = "DLOR"
        RowLabel(5) = "ULOR"
        RowLabel(6) = "LOR"

        ' Second-column zone labels, index-matched to the Lumens sums below.
        RowLabel2(0) = "0-30"
        RowLabel2(1) = "0-40"
        RowLabel2(2) = "0-60"
        RowLabel2(3) = "60-90"
        RowLabel2(4) = "0-90"
        RowLabel2(5) = "90-180"
        RowLabel2(6) = "0-180"

        ' Sums follow the same 10° zone indexing as the indoor summary, without the 70-100 and
        ' 90-120 ranges.
        For lIndex As Short = 0 To 2
            Lumens(0) = Lumens(0) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 0 To 3
            Lumens(1) = Lumens(1) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 0 To 5
            Lumens(2) = Lumens(2) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 6 To 8
            Lumens(3) = Lumens(3) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 0 To 8
            Lumens(4) = Lumens(4) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 9 To 17
            Lumens(5) = Lumens(5) + DC.C.LumenZones(lIndex)
        Next
        For lIndex As Short = 0 To 17
            Lumens(6) = Lumens(6) + DC.C.LumenZones(lIndex)
        Next
        ' Slot 7 holds the zone total; only slots 0..6 are printed.
        Lumens(7) = DC.C.LumenZoneTotal
		For gIndex = 0 To 7
            LampPercent(gIndex) = GetPercent(Lumens(gIndex), DC.LampLUTotal)
			LumPercent(gIndex) = GetPercent(Lumens(gIndex), DC.C.LumenZoneTotal)
		Next
        ibuilder = New StringBuilder
        ' Header is blank label column, Zone, lumens and % Lamp; no % Luminaire column here.
        ibuilder.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>" & _
                            "<tr><th colspan=4><div class='bSectionHeader'>" & lCaption & "</div></TH></tr>" & _
                            "<tr><td class=bHeaderRight WIDTH=50PX></td><td class=bHeaderLeft>Zone</td>" & _
                            "<td class=bHeaderRight>" & DC.Report.LumensText & "</td>" & _
                            "<td class=bHeaderRight>% Lamp</td></tr>")
        ' Rows 0..6 print the first-column label, zone, lumens and lamp percentage.
        For gIndex = 0 To 6
            ibuilder.AppendLine("<tr><td class=bValue NOWRAP>" & RowLabel(CInt(gIndex)) & "</td><td class=bValue NOWRAP>" &
                                RowLabel2(CInt(gIndex)) & "</td><td class=bLumen>" &
                        ToPrettyNumber(Lumens(CInt(gIndex)), 1) & "</td><td class=bLumen>" &
                        System.Math.Round(LampPercent(CInt(gIndex)), 1) & "%</td></tr>")
            ' Without the upper hemisphere, the table ends at the 0-90 DLOR row.
            If gIndex = 4 AndAlso DC.C.HasUpperHemisphereTested = False Then Exit For
        Next gIndex

        ' With the upper hemisphere, the 90-180 figures are written again as a ULR footer row.
        If DC.C.HasUpperHemisphereTested = True Then
            ' The footer repeats the slot-5 lumens and lamp percentage under the ULR label.
            ibuilder.AppendLine("<tr><td CLASS=bFooterLeft>ULR</td><td CLASS=bFooterLeft>90-180</td><td CLASS=bFooterRight>" & _
                                    ToPrettyNumber(Lumens(5), 1) & "</td><td CLASS=bFooterRight>" & _
                                    System.Math.Round(LampPercent(5), 1) & "%</td></tr>")
        End If
        ibuilder.AppendLine("</table>")
        Return ibuilder.ToString
    End Function

    ''' <summary>
    ''' Writes the LCS table from DC.OutDoor: BUG rating, forward and back light in four angle
    ''' bands, uplight bands when the upper hemisphere was tested, and trapped light. Lumens go
    ''' through ToPrettyNumber; percentages are printed as stored.
    ''' </summary>
    Public Function WriteLCSTable() As String
        ' Local alias of DC.OutDoor so the rows below read LCS fields directly.
        Dim Outdoor As Outdoor = DC.OutDoor
        Dim sb As StringBuilder = New StringBuilder
        sb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=3><div class='bSectionHeader'>LCS Table</div></TH></tr>")

        ' BUG rating and LCS figures come from DC.OutDoor. Percentages are printed exactly as
        ' stored.
        sb.AppendLine("<tr><td class=bValue><b>BUG Rating</b></td><td colspan=2 class='bHeaderCenter' align=center><b>" & _
                      Outdoor.GetBUGRatingString & "</b></td></tr>")

        ' Section heading row with the lumen and percentage column titles.
        sb.AppendLine("<tr><td class=bValue><b>Forward Light</b></td><td class=bValue>" & DC.Report.LumensText & "</td><td class=bValue>&nbsp;&nbsp;" & DC.Report.LumensText & " %</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Low(0-30): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.FL, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.FLPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Medium(30-60): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.FM, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.FMPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>High(60-80): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.FH, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.FHPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Very High(80-90): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.FVH, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.FVHPercent & "%</td></tr>")

        ' Back light heading row; its two value cells are blank.
        sb.AppendLine("<tr><td class=bValue><b>Back Light</b></td><td class=B.CandelasHeader> </td><td class=B.CandelasHeaderTop> </td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Low(0-30): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.BL, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.BLPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Medium(30-60): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.BM, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.BMPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>High(60-80): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.BH, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.BHPercent & "%</td></tr>")
        sb.AppendLine("<tr><td class=bLumen>Very High(80-90): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.BVH, 1) & _
                      "</td><td class=bLumen>" & Outdoor.LCS.BVHPercent & "%</td></tr>")

        ' Uplight rows are only meaningful when the upper hemisphere was tested. Trapped light is
        ' always written last.
        If DC.C.HasUpperHemisphereTested = True Then
            sb.AppendLine("<tr><td class=bValue><b>Uplight</b></td><td class=B.CandelasHeader> </td><td class=B.CandelasHeaderTop> </td></tr>")
            sb.AppendLine("<tr><td class=bLumen>Low(90-100): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.UL, 1) & _
                          "</td><td class=bLumen>" & Outdoor.LCS.ULPercent & "%</td></tr>")
            sb.AppendLine("<tr><td class=bLumen>High(100-180): </td><td class=bLumen>" & ToPrettyNumber(Outdoor.LCS.UH, 1) & _
                          "</td><td class=bLumen>" & Outdoor.LCS.UHPercent & "%</td></tr>")
        End If
		' Trapped light uses footer classes so it reads as the table's last line.
		sb.AppendLine("<tr><td class=bValue><b>Trapped Light: </b></td><td class=bFooterRight>" & ToPrettyNumber(Outdoor.LCS.TL, 1) & _
					  "</td><td class=bFooterRight>" & Outdoor.LCS.TLPercent & "%</td></tr>")

		sb.AppendLine("</table>")
		Return sb.ToString
	End Function

	''' <summary>
	''' Writes lumens per 10° zone in two side-by-side halves: 0-90 on the left and, when the upper
	''' hemisphere was tested, 90-180 on the right. Each cell shows the zone's lumens and its share
	''' of LumenZoneTotal.
	''' </summary>
	Public Function WriteLUZones_Indoor() As String
		' Nine labels for each half, matching LumenZones indexes 0..8 and 9..17.
		Dim zoneA(8) As String
		Dim zoneB(8) As String
		Dim ZoneIndex As Short
		Dim classname As String
		Dim lPer, lvalue As Single
		Dim sb As StringBuilder

		zoneA(0) = "0-10"
		zoneA(1) = "10-20"
		zoneA(2) = "20-30"
		zoneA(3) = "30-40"
		zoneA(4) = "40-50"
		zoneA(5) = "50-60"
		zoneA(6) = "60-70"
		zoneA(7) = "70-80"
		zoneA(8) = "80-90"
		zoneB(0) = "90-100"
		zoneB(1) = "100-110"
		zoneB(2) = "110-120"
		zoneB(3) = "120-130"
		zoneB(4) = "130-140"
		zoneB(5) = "140-150"
		zoneB(6) = "150-160"
		zoneB(7) = "160-170"
		zoneB(8) = "170-180"

        ' Six-column title; the three upper-zone headings are added only when those zones were
        ' measured.
        sb = New StringBuilder
        sb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th " &
                        "colspan=6><div class='bSectionHeader'>" & DC.Report.LumensText & " Per Zone</div></TH></tr>" &
                        "<tr><td class=bHeaderLeft>Zone</td><td class=bHeaderRight>" & DC.Report.LumensText & "</td>" &
                        "<td class=bHeaderRight>&nbsp;% Total</td>")
		' The second set of headings is the same three columns for the upper half.
		If DC.C.HasUpperHemisphereTested = True Then _
			sb.AppendLine("<td class=bHeaderLeft>&nbsp;&nbsp;Zone</td><td class=bHeaderRight>" & _
							DC.Report.LumensText & "</td><td class=bHeaderRight>% Total</td>")
		sb.AppendLine("<tr>")

		' One row per lower zone; LumenZones must hold at least 9 entries, or 18 with upper data.
		For ZoneIndex = 0 To 8
            ' Zones with no positive lumens get the lighter style.
            If DC.C.LumenZones(ZoneIndex) > 0 Then classname = "bLumen" Else classname = "bLumenLight"
            ' The lumens are formatted with ToPrettyNumber to one decimal.
            lvalue = DC.C.LumenZones(ZoneIndex)
            ' Share of the zone total; GetPercent decides what a zero total produces.
            lPer = GetPercent(lvalue, DC.C.LumenZoneTotal)
            ' Format keeps one decimal, so 5 prints as "5.0". Math.Round on the upper-zone side
            ' prints 5 as "5".
            sb.AppendLine("<tr><td class=bValue NOWRAP>" & zoneA(ZoneIndex) & "&nbsp;&nbsp;</td><td class=" & classname & ">" & ToPrettyNumber(lvalue, 1) & _
                                    "</td><td class=" & classname & ">" & Format(lPer, "0.0") & "%</td>")
            ' Upper zones 9..17 share a row with lower zones 0..8, so 90-100 sits beside 0-10.
            If DC.C.HasUpperHemisphereTested = True Then
                ' The upper zone's own value decides its style, independently of the lower zone in
                ' the same row.
                If DC.C.LumenZones((ZoneIndex + 9)) > 0 Then classname = "bLumen" Else classname = "bLumenLight"
                lvalue = DC.C.LumenZones((ZoneIndex + 9))
                lPer = GetPercent(lvalue, DC.C.LumenZoneTotal)
                ' Upper-zone labels get extra leading spaces to separate the two halves.
                sb.AppendLine("<td class=bValue NOWRAP>&nbsp;&nbsp;" & zoneB(ZoneIndex) & "&nbsp;&nbsp;</td><td class=" & classname & ">" & ToPrettyNumber(lvalue, 1) & _
                                        "</td><td class=" & classname & ">" & System.Math.Round(lPer, 1) & _
                                        "%</td>")
            End If

            sb.Append("</tr>")
		Next ZoneIndex
		sb.AppendLine("</table>")
		Return sb.ToString
	End Function

	''' <summary>
	''' Like the 10° zone table, but with 18 five-degree zones per hemisphere from
	''' DC.C.LumenZones_5Deg. Labels are generated in a loop instead of being listed.
	''' </summary>
	Public Function WriteLUZones_Indoor_5Deg() As String
		Dim zoneA(17) As String
		Dim zoneB(17) As String
		Dim classname As String
		Dim lPer, lvalue As Single
		Dim sb As StringBuilder

		For ZoneIndex As Integer = 0 To 17
			' Example: index 3 gives "15-20" and "105-110".
			zoneA(ZoneIndex) = (ZoneIndex * 5) & "-" & ((ZoneIndex + 1) * 5)
			' Upper labels are the lower range shifted by 90°, prefixed with spaces to separate
			' the halves.
			zoneB(ZoneIndex) = "&nbsp;&nbsp;" & ((ZoneIndex * 5) + 90) & "-" & (((ZoneIndex + 1) * 5) + 90)
		Next
		sb = New StringBuilder
        ' The title here sits in a td cell rather than a th cell.
        sb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><td " &
                        "colspan=6><div class='bSectionHeader'>" & DC.Report.LumensText & " Per Zone</div></td></tr>" &
                        "<tr><td class=bHeaderLeft>Zone</td><td class=bHeaderRight>" & DC.Report.LumensText & "</td>" &
                        "<td class=bHeaderRight>&nbsp;% Total</td>")
        If DC.C.HasUpperHemisphereTested = True Then _
			sb.AppendLine("<td class=bHeaderLeft>&nbsp;&nbsp;Zone</td><td class=bHeaderRight>" & _
							DC.Report.LumensText & "</td><td class=bHeaderRight>% Total</td>")
		sb.AppendLine("<tr>")
        ' zoneA.Length - 1 is 17, so 18 rows are written.
        For ZoneIndex As Short = 0 To CShort(zoneA.Length - 1)
            ' Zones with no positive lumens get the lighter style, as in the 10° table.
            If DC.C.LumenZones_5Deg(ZoneIndex) > 0 Then classname = "bLumen" Else classname = "bLumenLight"
            lvalue = DC.C.LumenZones_5Deg(ZoneIndex)
            ' Percentages are still taken against the 10° zone total, LumenZoneTotal.
            lPer = GetPercent(lvalue, DC.C.LumenZoneTotal)
            sb.AppendLine("<tr><td class=bValue NOWRAP>" & zoneA(ZoneIndex) & "</td><td class=" & classname & ">" & ToPrettyNumber(lvalue, 1) & _
                                    "</td><td class=" & classname & ">" & Format(lPer, "0.0") & "%</td>")
            If DC.C.HasUpperHemisphereTested = True Then
                ' Upper 5° zones are at index + 18, so LumenZones_5Deg needs 36 entries when the
                ' upper hemisphere was tested.
                If DC.C.LumenZones_5Deg((ZoneIndex + 18)) > 0 Then classname = "bLumen" Else classname = "bLumenLight"
                ' The upper zone's value and percentage are computed the same way as the lower
                ' one.
                lvalue = DC.C.LumenZones_5Deg((ZoneIndex + 18))
                lPer = GetPercent(lvalue, DC.C.LumenZoneTotal)
                sb.AppendLine("<td class=bValue NOWRAP>" & zoneB(ZoneIndex) & "</td><td class=" & classname & ">" & ToPrettyNumber(lvalue, 1) & _
                                        "</td><td class=" & classname & ">" & System.Math.Round(lPer, 1) & _
                                        "%</td>")
            End If
            sb.Append("</tr>")
        Next ZoneIndex
		sb.AppendLine("</table>")
		Return sb.ToString
	End Function

	''' <summary>
	''' Writes the flood summary from DC.B. Three rows give field, beam and total lumens with each
	''' one's share of lamp lumens, and field and beam rows add horizontal and vertical spreads.
	''' Each cell is built as a string first and then placed in a fixed five-column table.
	''' </summary>
	Public Function WriteFloodSummary() As String

		' lFoot holds efficiency percentages, lWatts lumens, ldistrib horizontal spreads and
		' lfielddistrib vertical spreads. Index 0 is field, 1 is beam and 2 is total.
		Dim lFoot(3) As String
		Dim lWatts(2) As String
		Dim ldistrib(1) As String
		Dim lfielddistrib(1) As String
		Dim lnum As Single

		' Efficiency as a share of lamp lumens. Example: 1200 field lumens from a 4000 lm lamp
		' gives 30%.
		lnum = DC.B.LumensField * 100 / DC.LampLUTotal
		' Efficiency is rounded to one decimal and suffixed with a percent sign.
		lFoot(0) = System.Math.Round(lnum, 1) & "%"
        lWatts(0) = ToPrettyNumber(DC.B.LumensField, 1)
        ' A spread of -1 is shown as "n/a".
        If DC.B.FieldSpreadHor = -1 Then ldistrib(0) = "n/a" Else _
            ldistrib(0) = System.Math.Round(DC.B.FieldSpreadHor, 1)
        If DC.B.FieldSpreadVert = -1 Then lfielddistrib(0) = "n/a" Else _
            lfielddistrib(0) = System.Math.Round(DC.B.FieldSpreadVert, 1)
        ' Beam efficiency uses the same share-of-lamp formula as the field row.
        lnum = DC.B.LumensBeam * 100 / DC.LampLUTotal
        lFoot(1) = System.Math.Round(lnum, 1) & "%"
        lWatts(1) = ToPrettyNumber(DC.B.LumensBeam, 1)
        If DC.B.BeamSpreadHor = -1 Then ldistrib(1) = "n/a" Else _
            ldistrib(1) = System.Math.Round(DC.B.BeamSpreadHor, 1)
        If DC.B.BeamSpreadVert = -1 Then lfielddistrib(1) = "n/a" Else _
            lfielddistrib(1) = System.Math.Round(DC.B.BeamSpreadVert, 1)
        ' Total efficiency has no spreads; its spread cells stay empty in the table.
        lnum = DC.B.LumensTotal * 100 / DC.LampLUTotal
        lFoot(2) = System.Math.Round(lnum, 1) & "%"
        lnum = DC.B.LumensTotal
        lWatts(2) = ToPrettyNumber(lnum, 1)

		Dim sb As StringBuilder = New StringBuilder
        ' Five columns: row label, efficiency, lumens, horizontal spread, vertical spread.
        sb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=5><div class='bSectionHeader'>Flood Summary</div></TH></tr>")
        sb.AppendLine("<td class='bName'> </td><td class='bHeaderCenter'>Efficiency</td><td class='bHeaderCenter'>" & DC.Report.LumensText & "</td><td class='bHeaderCenter'>Horizontal Spread</td><td class='bHeaderCenter'>Vertical Spread</td></tr><tr>")
		' The field row is labelled 10% and the beam row 50%.
		sb.AppendLine("<td class='bName' NOWRAP>Field (10%):</td><td class='bLumenCenter'>" & lFoot(0) & "</td><td class='bLumenCenter'>" & lWatts(0) & "</td><td class='bLumenCenter'>" & ldistrib(0) & "</td><td class='bLumenCenter'>" & lfielddistrib(0) & "</td></tr>")
		sb.AppendLine("<td class='bName' NOWRAP>Beam (50%):</td><td class='bLumenCenter'>" & lFoot(1) & "</td><td class='bLumenCenter'>" & lWatts(1) & "</td><td class='bLumenCenter'>" & ldistrib(1) & "</td><td class='bLumenCenter'>" & lfielddistrib(1) & "</td></tr>")
		sb.AppendLine("<td class='bName' NOWRAP>Total:</td><td class=bFooterCenter>" & lFoot(2) & "</td><td class=bFooterCenter>" & lWatts(2) & "</td><td class=bFooterCenter></td><td class=bFooterCenter></td></tr>")
		sb.AppendLine("</table>")
		Return sb.ToString
	End Function

	''' <summary>
	''' Builds the illuminance-at-a-distance table. A chart scale fitted to MountingHeight sets the
	''' heights. Each height gets the centre illuminance from the centre candela by the inverse
	''' square law. It also gets beam and field patch widths from the spread angles. A footer row
	''' shows the angles themselves.
	''' </summary>
	Public Function WriteIllAtaDistance(ByRef MountingHeight As Single) As String
		Dim cscale As ChartScales
		Dim scale As ChartScales.ScaleType
        cscale = New ChartScales(DC)
		' GetEvenScale turns the requested height into a scale whose Max and Increments drive
		' every row below.
		scale = cscale.GetEvenScale(MountingHeight)
		' MountingHeight is ByRef, so the caller gets back the rounded scale maximum instead of
		' the value it passed in.
		MountingHeight = scale.Max


		Dim lFoot(3) As String
		Dim lWatts(2) As String
		Dim ldistrib(1) As String
		Dim lfielddistrib(1) As String
		Dim lnum As Single

		lnum = DC.B.LumensField * 100 / DC.LampLUTotal
		lFoot(0) = System.Math.Round(lnum, 1) & "%"
        lWatts(0) = ToPrettyNumber(DC.B.LumensField, 1)
        If DC.B.FieldSpreadHor = -1 Then ldistrib(0) = "n/a" Else _
            ldistrib(0) = System.Math.Round(DC.B.FieldSpreadHor, 1)
        If DC.B.FieldSpreadVert = -1 Then lfielddistrib(0) = "n/a" Else _
            lfielddistrib(0) = System.Math.Round(DC.B.FieldSpreadVert, 1)
        lnum = DC.B.LumensBeam * 100 / DC.LampLUTotal
        lFoot(1) = System.Math.Round(lnum, 1) & "%"
        lWatts(1) = ToPrettyNumber(DC.B.LumensBeam, 1)
        If DC.B.BeamSpreadHor = -1 Then ldistrib(1) = "n/a" Else _
            ldistrib(1) = System.Math.Round(DC.B.BeamSpreadHor, 1)
        If DC.B.BeamSpreadVert = -1 Then lfielddistrib(1) = "n/a" Else _
            lfielddistrib(1) = System.Math.Round(DC.B.BeamSpreadVert, 1)
        lnum = DC.B.LumensTotal * 100 / DC.LampLUTotal
        lFoot(2) = System.Math.Round(lnum, 1) & "%"
        lnum = DC.B.LumensTotal
        lWatts(2) = ToPrettyNumber(lnum, 1)


        ' Decimal count for the patch widths passed to ToPrettyNumber.
        Dim index As Integer = 1
		' Per-row arrays indexed by height step; the loop fills positions 0 to Increments - 1.
		Dim tmpDistance(CInt(scale.Increments)) As Single
		Dim tmpIlluminance(CInt(scale.Increments)) As Single
		Dim tmpCandela(CInt(scale.Increments)) As Single
		Dim lBeamValuesH(CInt(scale.Increments)) As String
		Dim lBeamValuesV(CInt(scale.Increments)) As String
		Dim lFieldValuesH(CInt(scale.Increments)) As String
		Dim lFieldValuesV(CInt(scale.Increments)) As String
        ' The names are crossed over. CenterBeamSpread* hold the field spreads and CenterField*
        ' hold the beam spreads. Because the use sites are crossed the same way, the Beam columns
        ' still show beam spread and the Field columns show field spread.
        Dim CenterBeamSpreadVert As String = CStr(DC.B.FieldSpreadVert)
        Dim CenterBeamSpreadHor As String = CStr(DC.B.FieldSpreadHor)
        Dim CenterFieldSpreadVert As String = CStr(DC.B.BeamSpreadVert)
        Dim CenterFieldSpreadHor As String = CStr(DC.B.BeamSpreadHor)
		' Candela at the centre vertical and horizontal index. The centre-beam column at every
		' distance is derived from this single value.
		Dim CenterCandela As Single = DC.B.Candelas(DC.B.VerticalCenterIndex, DC.B.HorizontalCenterIndex)

        ' One pass per scale step, from the first increment up to Max.
        For HeightIndex As Integer = 0 To CInt(scale.Increments - 1)
            ' The first column is the height label, not an illuminance. Example: Max 40 with 4
            ' increments gives the rows 10, 20, 30 and 40.
            tmpIlluminance(HeightIndex) = scale.Max / scale.Increments * (HeightIndex + 1)
            ' Same height divided by DistMult, so the inverse-square step and the tangent step
            ' work in the data's own distance unit.
            tmpDistance(HeightIndex) = scale.Max / DistMult / scale.Increments * (HeightIndex + 1)
            ' Inverse square law. Example: 10000 cd at a distance of 10 gives 100. The value is
            ' scaled by IllumMult only when it is printed.
            tmpCandela(HeightIndex) = CenterCandela / (tmpDistance(HeightIndex) ^ 2)
            ' Width of the lit patch is 2·d·tan(angle/2). Dividing by 57.2958 turns degrees into
            ' radians for Math.Tan, and DistMult turns the width back into display units. Example:
            ' a 30° beam at d = 10 gives 2·10·tan 15° ≈ 5.36.
            If IsNumeric(CenterFieldSpreadHor) Then lBeamValuesH(HeightIndex) = ToPrettyNumber(CSng(2 * (tmpDistance(HeightIndex) * Math.Tan(CenterFieldSpreadHor / 2.0# / 57.295780181884766)) * DistMult), index)
            ' Vertical beam width uses the same formula with the vertical spread.
            If IsNumeric(CenterFieldSpreadVert) Then lBeamValuesV(HeightIndex) = ToPrettyNumber(CSng(2 * (tmpDistance(HeightIndex) * Math.Tan(CenterFieldSpreadVert / 2.0# / 57.295780181884766)) * DistMult), index)
            ' Field widths use the same formula with the field spreads, held in the crossed
            ' variables.
            If IsNumeric(CenterBeamSpreadHor) Then lFieldValuesH(HeightIndex) = ToPrettyNumber(CSng(2 * (tmpDistance(HeightIndex) * Math.Tan(CenterBeamSpreadHor / 2.0# / 57.295780181884766)) * DistMult), index)
            If IsNumeric(CenterBeamSpreadVert) Then lFieldValuesV(HeightIndex) = ToPrettyNumber(CSng(2 * (tmpDistance(HeightIndex) * Math.Tan(CenterBeamSpreadVert / 2.0# / 57.295780181884766)) * DistMult), index)
            ' A spread of -1 gives a negative width, which is blanked here. A width never set (its
            ' IsNumeric test failed) is still Nothing; CDbl reads it as 0, so it is also blanked.
            If (CDbl(lBeamValuesH(HeightIndex)) <= 0) Then lBeamValuesH(HeightIndex) = ""
            If (CDbl(lBeamValuesV(HeightIndex)) <= 0) Then lBeamValuesV(HeightIndex) = ""
            If (CDbl(lFieldValuesH(HeightIndex)) <= 0) Then lFieldValuesH(HeightIndex) = ""
            If (CDbl(lFieldValuesV(HeightIndex)) <= 0) Then lFieldValuesV(HeightIndex) = ""
        Next


		Dim ladj As StringBuilder = New StringBuilder
        ' Six columns: height, centre illuminance, then horizontal and vertical widths for beam
        ' and field.
        ladj.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'><tr><th colspan=6><div class='bSectionHeader'>" & DC.Report.IlluminanceText & " at a Distance</div></TH></tr>")
        ' Widths are labelled with DistTag; the two spread groups each span two columns.
        ladj.AppendLine("<td class='bLumenCenter'> </td><td class='bLumenCenter' NOWRAP>Center Beam</td><td class='bLumenCenter' NOWRAP colspan='2'>Beam Spread(" & _
                        DistTag & ")</td><td class='bLumenCenter' NOWRAP colspan='2'>Field Spread(" & DistTag & ")</td></tr>")
		' Second heading row names each column; the illuminance heading is the report's
		' foot-candle label.
		ladj.AppendLine("<td class='bHeaderCenter' NOWRAP>Height(" & DistTag & ")</td><td class='bHeaderCenter'>" & DC.Report.FootCandleText & "</td><td class='bHeaderCenter'>Horizontal&nbsp;</td><td class='bHeaderCenter'>Vertical&nbsp;</td><td class='bHeaderCenter'>Horizontal&nbsp;</td><td class='bHeaderCenter'>Vertical</td></tr>")
        ' Each row prints the height label, the centre illuminance scaled by IllumMult with its
        ' unit tag, and four widths. Blanked widths print as empty cells.
        For i As Integer = 0 To CInt(scale.Increments - 1)
            ' tmpIlluminance holds the height label and tmpCandela holds the illuminance, so the
            ' columns read height first, then light level.
            ladj.AppendLine("<tr><td class='bLumenCenter' NOWRAP><b>" & ToPrettyNumber(tmpIlluminance(i), 2) & _
                            "</b></td><td class='bLumenCenter'>" & ToPrettyNumber(CSng(tmpCandela(i) * DC.Report.IllumMult), 2) & _
                            " " & DC.Report.IllumTag & "</td><td class='bLumenCenter'>" & _
                            lBeamValuesH(i) & "</td><td class='bLumenCenter'>" & lBeamValuesV(i) & _
                            "</td></td><td class='bLumenCenter'>" & lFieldValuesH(i) & "</td><td class='bLumenCenter'>" & _
                            lFieldValuesV(i) & "</td></tr>")
        Next
		' Footer headings for the angle row below.
		ladj.AppendLine("<td class=''> </td><td class=''> </td><td class='bFooterCenter' colspan='2'>Beam Angle</td><td class='bFooterCenter' colspan='2'>Field Angle</td></tr>")
		' Zero or -1 spreads print "n/a". Any other value is printed to one decimal with a degree
		' sign.
		If CDbl(CenterBeamSpreadHor) <= 0 Then CenterBeamSpreadHor = "n/a" Else _
			CenterBeamSpreadHor = ToPrettyNumber(CenterBeamSpreadHor, 1) & "°"
		If CDbl(CenterBeamSpreadVert) <= 0 Then CenterBeamSpreadVert = "n/a" Else _
			CenterBeamSpreadVert = ToPrettyNumber(CenterBeamSpreadVert, 1) & "°"
		If CDbl(CenterFieldSpreadHor) <= 0 Then CenterFieldSpreadHor = "n/a" Else _
			CenterFieldSpreadHor = ToPrettyNumber(CenterFieldSpreadHor, 1) & "°"
		If CDbl(CenterFieldSpreadVert) <= 0 Then CenterFieldSpreadVert = "n/a" Else _
			CenterFieldSpreadVert = ToPrettyNumber(CenterFieldSpreadVert, 1) & "°"
        ' Beam Angle cells take CenterField*, which hold beam spreads; Field Angle cells take
        ' CenterBeam*, which hold field spreads. This matches the width columns above.
        ladj.AppendLine("<tr><td class='bLumenCenter' NOWRAP></td><td class='bLumenCenter'></td><td class='bLumenCenter'>" & CenterFieldSpreadHor & "</td><td class='bLumenCenter'>" & _
                CenterFieldSpreadVert & "</td></td><td class='bLumenCenter'>" & CenterBeamSpreadHor & "</td><td class='bLumenCenter'>" & CenterBeamSpreadVert & "</td></tr>")
		ladj.AppendLine("</table>")
		Return ladj.ToString
	End Function

	''' <summary>
	''' All Write methods read from this DataClass; nothing is copied at construction.
	''' </summary>
	Public Sub New(ByVal Data As DataClass)
        ' Only a reference is kept, so later changes to the DataClass show up in tables written
        ' afterwards.
        DC = Data
    End Sub

End Class
