''' <summary>
''' Reads a EULUMDAT photometry file, from disk or from a string, into the shared DataClass as type
''' C photometry with dimensions in feet. Both entry points load the text into List so that List(n)
''' holds line n of the file. ParseText then reads header fields by fixed line number, works out how
''' many horizontal planes the symmetry keeps, and reads the angle lists and candela values in file
''' order; with ParseComplete false only the header and summary are filled. Symmetry 0 tables are
''' then turned by 270 degrees and symmetry 3 tables mirrored, both by resampling the grid through
''' GetCAFromC, which finds a candela value at any angle pair from DC's current arrays.
''' </summary>
Friend Class clsFileEulumdat
    Public DC As DataClass
    Private r As Integer
    Private c As Integer
    Private dp As Short
    Private Verts As Short
    Private cSlot As Short
    Private Hors As Short
    Private dps As Short
    ''' <summary>
    ''' Row of List being read by ParseText; it carries over from the horizontal angles into the
    ''' vertical scan and then into the candela values.
    ''' </summary>
    Private cRow As Long
    ''' <summary>
    ''' Highest filled index of List; Openfile advances it once per line read, counting on from its
    ''' current value.
    ''' </summary>
    Private rows As Long
    Private FirstCAPoint As Boolean
    ''' <summary>
    ''' File lines held 1-based: index 0 is left unused so List(n) is line n of the file, which the
    ''' fixed indexes in ParseText rely on.
    ''' </summary>
    Private List() As String

    ''' <summary>
    ''' Parses text already in memory; FileName is only recorded, never opened.
    ''' </summary>
    Public Function OpenFileFromString(FileText As String, ParseComplete As Boolean, SearchText As String, UseMultFactor As Boolean, FileName As String) As String
        ' The leading newline shifts every line up by one to give the 1-based layout. If splitting
        ' on CR LF yields only two pieces, the text had no CR LF of its own, so it is split again
        ' on LF alone; index 0 then holds a lone CR, which is never read.
        FileText = vbNewLine & FileText
        List = Split(FileText, vbNewLine)
        If List.Length = 2 Then List = Split(FileText, vbLf)
        rows = List.Length - 1
        DC.Filename = FileName
        DC.FileFormatType = Enums.FileFormatTypes.Eulumdat
        Return ParseText(ParseComplete, SearchText)
    End Function
    ''' <summary>
    ''' Reads the file twice: a first pass counts lines to size List, a second stores line k at
    ''' List(k). Any failure, including one thrown by ParseText, reaches the caller as a new
    ''' exception carrying the inner message.
    ''' </summary>
    Public Function Openfile(MyFileName As String, ParseComplete As Boolean, Optional SearchText As String = "") As String

        DC.Filename = MyFileName
        DC.FileSummaryString = DC.FileSummaryString & "FILE: Created from EULUMDAT: " & System.IO.Path.GetFileName(MyFileName) & cLine
        Try
            Dim inputFile As System.IO.StreamReader
            Dim rowCount As Integer
            inputFile = System.IO.File.OpenText(MyFileName)
            While inputFile.Peek >= 0
                rowCount += 1
                inputFile.ReadLine()
            End While
            ' ReDim takes an upper bound, so rowCount + 1 leaves room for the unused index 0 plus
            ' every line.
            ReDim List(rowCount + 1)
            inputFile.Close()
            inputFile = System.IO.File.OpenText(MyFileName)
            Do While inputFile.Peek >= 0
                rows += 1
                List(rows) = inputFile.ReadLine()
            Loop
            inputFile.Close()
            inputFile = Nothing
            FileClose(1)
            Return ParseText(ParseComplete, SearchText, True)
        Catch ex As Exception
            FileClose(1)
            Dim errstring As String = "Error Parsing LDT file @ OpenFile, " & Err.Description & "."
            Throw New Exception("Cannot open EULUMDAT file. " & errstring)
        End Try
    End Function
    Private Function ParseText(ParseComplete As Boolean, Optional SearchText As String = "", Optional UseMultFactor As Boolean = True) As String

        Dim cStep As String = "Start Parser"
        Debug.WriteLine("PARSE EULUMDAT**********************")
        Dim RecordMatch As Boolean
        Dim r As Integer
        Dim cc As Integer
        Dim st As String = ""
        Dim TestFlux As Long = 0
        Dim horCount As Integer

            RecordMatch = SearchText <> ""
            r = 0
            cc = 0

            DC.KeyWords.MISCFILEKEYWORDS = "[OTHER] Conv Eulumdat to IES-C"
            ' Feet, because every dimension read below is converted from millimetres to feet.
            DC.UOM = Enums.DistanceTypes.Feet
            DC.PhotometryTypeStr = "C"
            DC.PhotometryType = Enums.FormatTypes.TypeC
            DC.FileFormatType = Enums.FileFormatTypes.Eulumdat

            Try

                cStep = "keywords"
                DC.KeyWords.MANUFAC = List(1)
                Dim iSymmetry As Integer
                Dim symmetryHor As Single
                Dim symmetryHorInt As Integer
                iSymmetry = CInt(List(3))
                symmetryHor = CSng(List(4))
                symmetryHorInt = CInt(List(4))
                DC.lVertNum = CInt(List(6))
                DC.KeyWords.TEST = List(8)
                DC.KeyWords.LUMINAIRE = List(9)
                DC.KeyWords.LUMCAT = List(10)
                DC.KeyWords.TESTDATE = List(12)

                Try

                    DC.PhysicalLength = CSng(List(13))
                    ' Millimetres to feet: 600 mm gives 0.6 m times 3.28084, about 1.97 ft. A line
                    ' that fails to convert is swallowed by the empty Catch, which also skips the
                    ' remaining dimensions of this block, leaving them at their earlier values.
                    If DC.PhysicalLength <> 0 Then DC.PhysicalLength = DC.PhysicalLength / 1000 * 3.28084
                    DC.PhysicalWidth = CSng(List(14))
                    If DC.PhysicalWidth <> 0 Then DC.PhysicalWidth = DC.PhysicalWidth / 1000 * 3.28084
                    DC.PhysicalHeight = CSng(List(15))
                    If DC.PhysicalHeight <> 0 Then DC.PhysicalHeight = DC.PhysicalHeight / 1000 * 3.28084

                    'Mar.11.2019
                Catch ex As Exception
                End Try
                Try

                    ' Same millimetre-to-feet conversion as the physical sizes above.
                    DC.LuminousLength = CSng(List(16))
                    DC.LuminousWidth = CSng(List(17))
                    DC.LuminousHeight = CSng(List(18))
                    If DC.LuminousLength <> 0 Then DC.LuminousLength = DC.LuminousLength / 1000 * 3.28084
                    If DC.LuminousWidth <> 0 Then DC.LuminousWidth = DC.LuminousWidth / 1000 * 3.28084
                    If DC.LuminousHeight <> 0 Then DC.LuminousHeight = DC.LuminousHeight / 1000 * 3.28084

                    'Mar.11.2019
                Catch ex As Exception
                End Try
            DC.NumOfLamps = CSng(List(27))
            DC.LampRatedLU = CSng(List(29))
            DC.KeyWords.LAMPCAT = List(28)
            DC.InputWattage = CSng(List(32))

            DC.BallastFactor = 1.0#

            cStep = "calculate symmetry and angle arrays"
            Dim lampHor As Single
            Select Case iSymmetry
                Case 0
                    ' Planes kept per symmetry. Assigning a Double to an Integer rounds half to
                    ' even. For example, with 36 planes: case 2 gives 36/2 + 1 = 19.
                    ' Case 3 gives 21.6, then (21.6 + 36) / 2 + 1 = 29.8, which becomes 30.
                    ' Case 4 gives 36/4 + 1 = 10.
                    horCount = symmetryHorInt
                Case 1
                    ' One plane only: the distribution is the same in every direction, so a single
                    ' column of candelas follows.
                    horCount = 1
                Case 2
                    horCount = symmetryHorInt / 2 + 1
                    ' how to handle odd numbered sections?
                    If (horCount Mod 2) = 0 Then
                    Else
                    End If
                Case 3
                    'bottom section doesn't save incorrectly when this is replaced by int3. Coded int3 into original location
                    lampHor = 3 * symmetryHorInt / 5.0#
                    horCount = (lampHor + symmetryHorInt) / 2 + 1
                Case 4
                    horCount = symmetryHorInt / 4 + 1
            End Select
            DC.lHorNum = horCount
            System.Diagnostics.Debug.WriteLine("Symmetry: " & iSymmetry & "___" & horCount)
                System.Diagnostics.Debug.WriteLine("LAMP LU: " & DC.LampRatedLU)
                System.Diagnostics.Debug.WriteLine("# LAMPS: " & DC.NumOfLamps)
                ' File candelas are scaled per 1000 lumens of lamp flux: a total of 3000 lm gives
                ' a multiplier of 3, so a stored 150 becomes 450. The multiplier uses the total;
                ' LampRatedLU is divided afterwards, so with 2 lamps it ends as 1500 per lamp.
                DC.CandelaMult = DC.LampRatedLU / 1000
                DC.LampLUTotal = DC.LampRatedLU
                DC.LampRatedLU = DC.LampRatedLU / DC.NumOfLamps

                DC.FileSummaryString = DC.FileSummaryString & "FILE: Cd MULTIPLIER: " & DC.CandelaMult & cLine
                DC.FileSummaryString = DC.FileSummaryString & "FILE: VERTICAL ANGLES: " & DC.lVertNum & ", HORIZONTAL ANGLES: " & DC.lHorNum & cLine
                DC.FileSummaryString = DC.FileSummaryString & "FILE: SYMMETRY: " & iSymmetry & cLine

                ' Header-only mode stops here, before any angle or candela array is allocated.
                If Not ParseComplete Then Return ""
            r = 43
            ' ReDim sizes by upper bound, so each array gets one spare element past the last plane
            ' or angle.
            ReDim DC.lhorA(DC.lHorNum)
            ReDim DC.lVertA(DC.lVertNum)
            cStep = "Create angles arrays, horizontal"

            Dim maxting As Single

        ''Mar.18.2020
        maxting = 0.0#
        ' Reads the kept planes in file order, tracking the largest angle; cRow ends on the last
        ' one read.
        For cc = 0 To DC.lHorNum - 1
        cRow = r + cc
        DC.lhorA(cc) = CSng(List(cRow))
        If DC.lhorA(cc) > maxting Then
          maxting = DC.lhorA(cc)
        End If
        Next
        ' A table reaching past 300 degrees but short of 360 gets a closing 360 plane in the spare
        ' element after its last plane, which keeps its own angle, so it closes the full circle.
        ' C0's candelas are copied to it once they are read.
        If maxting > 300 And maxting < 360 Then DC.lhorA(DC.lHorNum) = 360


            cStep = "Create angles arrays, vertical"
            Dim curVal As Single
            ' The file lists every horizontal angle, but only horCount were read. Skip the rest by
            ' scanning for the first value lower than the one before it, where the ascending
            ' horizontal list gives way to the vertical list. If no drop is found within the scan,
            ' the vertical list starts right after all listed horizontal angles.
            curVal = CSng(List(cRow))
            For cc = cRow + 1 To r + symmetryHorInt
                If CDbl(List(cc)) < curVal Then
                    cRow = cc
                    Exit For
                Else
                    curVal = CSng(List(cc))
                End If
            Next cc
            If cc > r + symmetryHorInt Then cRow = r + symmetryHorInt
            ' r now marks the first vertical angle.
            r = cRow

            For cc = 0 To DC.lVertNum - 1
                cRow = r + cc

                DC.lVertA(cc) = CSng(List(cRow))
            Next

            ' The spare column matches the spare element of lhorA and can receive a copied closing
            ' plane.
            ReDim DC.lData(DC.lVertNum, DC.lHorNum)
            ' Steps past the last vertical angle to the first candela value.
            cRow += 1

            Dim zz As Single
            cStep = "Create Cd array"

            ' Candelas run plane by plane, every vertical value of one plane before the next, one
            ' per line. Invariant culture parsing expects a dot as decimal separator on any
            ' machine. A value that fails to parse leaves that cell at 0 from the ReDim, yet cRow
            ' still advances so later values stay aligned.
            For h = 0 To DC.lHorNum - 1
                For V = 0 To DC.lVertNum - 1
                    Try
                        zz = CSng(Double.Parse(List(cRow), System.Globalization.CultureInfo.InvariantCulture))
                        DC.lData(V, h) = zz * DC.CandelaMult
                    Catch ex As Exception
                    End Try
                    cRow += 1
                Next V
            Next h
            ' The spare element is 0 unless the closing plane was set, so C0 is copied only then,
            ' and lHorNum grows to count it as a real plane.
            If DC.lhorA(DC.lHorNum) = 360 Then
                For V = 0 To DC.lVertNum - 1
                    DC.lData(V, DC.lHorNum) = DC.lData(V, 0)
                Next V
                DC.lHorNum += 1
            End If
        ' Both transforms resample the finished lData through GetCAFromC; symmetries 1, 2 and 4
        ' keep the file's orientation.
        Select Case iSymmetry
            Case 0
                'Verify layout
                RotateOriginalCoords(270)
            Case 1
                'no rotation
            Case 2
                'no rotation
            Case 3
                'Copy of INT3 rotation
                Rotate_INT3()

            Case 4
                'no rotation
        End Select

            Debug.WriteLine("END EULUMDAT**********************")
            Return ""
        Catch ex As Exception
            ' cStep names the last stage reached, so the message shows where parsing stopped.
            Dim errstring As String = "Error Parsing LDT file @ " & cStep & ", " & Err.Description & "."
            Throw New Exception("Cannot open EULUMDAT file. " & errstring)
        End Try
    End Function

    ''' <summary>
    ''' Rotates the grid by Angle degrees: new plane h takes the candelas found at its own angle
    ''' minus Angle, wrapped into 0 to 360. With 270, plane 0 maps to -270 + 360 = 90 and plane 90
    ''' to 180. Samples go to a separate buffer and are copied back only after all are taken, since
    ''' GetCAFromC reads lData and in-place writes would feed rotated values into later samples.
    ''' </summary>
    Public Function RotateOriginalCoords(Angle As Single) As Boolean
        Dim h, v As Integer
        Dim newCandelas(DC.lVertNum, DC.lHorNum) As Single
        Dim tHor As Single
        For h = 0 To DC.lHorNum - 1
            tHor = DC.lhorA(h) - Angle
            If tHor < 0 Then
                tHor = tHor + 360
            End If
            If tHor = 360 Then
                tHor = 0
            ElseIf tHor >= 360 Then
                tHor = tHor - 360
            End If
            For v = 0 To DC.lVertNum - 1
                newCandelas(v, h) = GetCAFromC(DC.lVertA(v), tHor)
            Next v
        Next h
        For h = 0 To DC.lHorNum - 1
            For v = 0 To DC.lVertNum - 1
                DC.lData(v, h) = newCandelas(v, h)
            Next v
        Next h
    End Function
    ''' <summary>
    ''' Same wrap and buffer-then-copy order as RotateOriginalCoords, but over the angle lists and
    ''' candela grid in DC.C; each value still comes from GetCAFromC.
    ''' </summary>
    Public Function RotateTypeC(Angle As Single) As Boolean
        Dim h, v As Integer
        Dim newCandelas(DC.C.VerticalCount, DC.C.HorizontalCount) As Single
        Dim tHor As Single
        For h = 0 To DC.C.HorizontalCount - 1
            tHor = DC.C.Horizontals(h) - Angle
            If tHor < 0 Then
                tHor = tHor + 360
            End If
            If tHor = 360 Then
                tHor = 0
            ElseIf tHor >= 360 Then
                tHor = tHor - 360
            End If
            For v = 0 To DC.C.VerticalCount - 1
                newCandelas(v, h) = GetCAFromC(DC.C.Verticals(v), tHor)
            Next v
        Next h
        For h = 0 To DC.C.HorizontalCount - 1
            For v = 0 To DC.C.VerticalCount - 1
                DC.C.Candelas(v, h) = newCandelas(v, h)
            Next v
        Next h
    End Function

    ''' <summary>
    ''' Mirrors the grid: new plane h takes the candelas at 180 minus its angle, so 0 and 180 swap,
    ''' 90 stays, and 270 maps to -90 + 360 = 270. Vertical angles are unchanged, and the buffer
    ''' keeps every lookup reading the original values.
    ''' </summary>
    Public Function Rotate_INT3() As Boolean
        Dim h As Integer
        Dim v As Integer
        Dim newCandelas(DC.lVertNum, DC.lHorNum) As Single
        Dim tHor As Single
        Dim midPoint As Single
        Dim tVert As Single
        midPoint = 180
        For h = 0 To DC.lHorNum - 1
            tHor = midPoint - DC.lhorA(h)
            If tHor < 0 Then tHor = tHor + 360
            For v = 0 To DC.lVertNum - 1
                tVert = DC.lVertA(v)
                newCandelas(v, h) = GetCAFromC(tVert, tHor)
            Next v
        Next h
        For h = 0 To DC.lHorNum - 1
            For v = 0 To DC.lVertNum - 1
                DC.lData(v, h) = newCandelas(v, h)
            Next v
        Next h
    End Function
    ''' <summary>
    ''' Looks up a candela value at vertical angle v and horizontal angle h from lVertA, lhorA and
    ''' lData, both angle lists ascending. A ratio of 1 marks an exact match on the lower neighbour;
    ''' otherwise the ratio is the fraction between the bracketing angles, which GetRatio_03 applies
    ''' to the two neighbouring values.
    ''' </summary>
    Public Function GetCAFromC(ByRef v As Single, ByRef h As Single) As Single
        Dim pr As Short
        Dim pc As Short
        Dim ac As Single
        Dim aR As Single
        Dim hRat As Single
        Dim cdLow As Single
        Dim cdHigh As Single

        Dim r As Short
        Dim c As Short
        Dim R1 As Short
        Dim C1 As Short
        Dim rat As Single

        ' Finds the vertical pair around v: v = 5 with angles 0 and 10 gives rat 0.5, rows R1 = 0
        ' and C1 = 1.
        For r = 1 To DC.lVertNum - 1
            R1 = r - 1
            C1 = r
            If DC.lVertA(R1) = v Then
                rat = 1.0#
                Exit For
            Else
                If DC.lVertA(R1) < v And DC.lVertA(C1) > v Then
                    rat = (v - DC.lVertA(R1)) / (DC.lVertA(C1) - DC.lVertA(R1))
                    Exit For
                End If
            End If
        Next
        ' The loop tests only the lower angle of each pair for equality, so an exact match on the
        ' last vertical angle is caught here.
        If DC.lVertA(DC.lVertNum - 1) = v Then
            R1 = DC.lVertNum - 1
            rat = 1.0#
        End If
        ' Starting at -1 keeps an angle matched by no pair from counting as an exact hit.
        hRat = -1.0#
        For c = 1 To DC.lHorNum - 1
            pr = c - 1
            pc = c
            If DC.lHorNum = 1 Then
                h = DC.lhorA(0)
                hRat = 1.0#
                Exit For
            ElseIf DC.lhorA(pr) = h Then
                hRat = 1.0#
                Exit For
            ElseIf DC.lhorA(pr) < h And DC.lhorA(pc) > h Then
                hRat = (h - DC.lhorA(pr)) / (DC.lhorA(pc) - DC.lhorA(pr))
                Exit For
            End If
        Next
        ' Exact in both returns the stored value; one exact blends along the other axis only;
        ' neither exact blends vertically in planes pr and pc, then blends those two results with
        ' hRat, e.g. v = 5 between 0 and 10 and h = 45 between 30 and 60, both ratios 0.5.
        If rat = 1 And hRat = 1 Then
            GetCAFromC = DC.lData(R1, pr)
        ElseIf Not rat = 1 And hRat = 1 Then
            aR = DC.lData(R1, pr)
            ac = DC.lData(C1, pr)
            GetCAFromC = GetRatio_03(aR, ac, rat)
        ElseIf rat = 1 And Not hRat = 1 Then
            aR = DC.lData(R1, pr)
            ac = DC.lData(R1, pc)
            GetCAFromC = GetRatio_03(aR, ac, hRat)
        Else
            aR = DC.lData(R1, pr)
            ac = DC.lData(C1, pr)
            cdLow = GetRatio_03(aR, ac, rat)
            aR = DC.lData(R1, pc)
            ac = DC.lData(C1, pc)
            cdHigh = GetRatio_03(aR, ac, rat)
            GetCAFromC = GetRatio_03(cdLow, cdHigh, hRat)
        End If
    End Function
    Protected Function TrimMe(ByVal str As String) As String
        Return Trim(str)
    End Function
    ''' <summary>
    ''' Every parse and rotation result is written into the DataClass passed here.
    ''' </summary>
    Sub New(ByVal Data As DataClass)
        DC = Data
    End Sub
End Class
