''' <summary>
''' Builds the full text of two photometry file formats from the `DataClass` passed to the
''' constructor. `BuildFile_IES` writes an IESNA LM-63-2002 file from either the type C or the type
''' B data set, while `BuildFile_LDT` writes an Eulumdat file from the type C set. Both assemble
''' lines in a `StringBuilder` and pass numbers through `cString` so decimals always use a period.
''' `BuildFile_LDT` also calls `WebTransorms` and `clsFileEulumdat` on the same `DataClass` before
''' it reads the angles and candelas, so the data it writes can differ from what it found on entry.
''' `TrimChars` limits long descriptive text.
''' </summary>
Friend Class clsFileBuild

    ''' <summary>
    ''' The single data source read by both builders; it is set only in the constructor, so every
    ''' call works on the same instance.
    ''' </summary>
    Private dc As DataClass
    Sub New(ByVal Data As DataClass)
        dc = Data
    End Sub

    ''' <summary>
    ''' Chooses which data set `BuildFile_IES` writes (dc.C or dc.B) and the photometric type number
    ''' in its header: 1 for TypeC and 2 for TypeB.
    ''' </summary>
    Public Enum CoordSystem
        TypeC
        TypeB
    End Enum

    ''' <summary>
    ''' Generates the photometry data in an IES file.
    ''' </summary>
    ''' <param name="CoordType">The coordinate type (B or C)</param>
    ''' <param name="UOMType">The output distance units type</param>
    ''' <returns>The string containing the full IES file.</returns>
    Public Function BuildFile_IES(ByVal CoordType As CoordSystem, ByVal UOMType As Enums.DistanceTypes) As String
        Dim i, J As Integer, NewData As String, NewLineChar As String, MaxLineLength As Integer
        Dim Vert As Single, Horiz As Single, Cds As Single, lulength As Single, luwidth As Single, luheight As Single
        Dim iesType As Integer, TotNumVerts As Integer, TotNumHorizs As Integer, LumTotal As Single

        ' Despite its name, the separator between values is a space. A value line is flushed once
        ' its length reaches 76, so a line can run past 76 by the last value and its trailing
        ' space.
        NewLineChar = " "
        MaxLineLength = 76

        If CoordType = CoordSystem.TypeC Then iesType = 1 Else iesType = 2

        lulength = dc.LuminousLength
        luwidth = dc.LuminousWidth
        luheight = dc.LuminousHeight

        Dim sb As New System.Text.StringBuilder

        ' The format line comes first. TEST, TESTLAB, ISSUEDATE and MANUFAC are written even when
        ' empty; the other keywords appear only when they hold text.
        sb.AppendLine("IESNA:LM-63-2002")
        sb.AppendLine("[TEST] " & dc.KeyWords.TEST)
        If dc.KeyWords.TESTDATE <> "" Then sb.AppendLine("[TESTDATE] " & dc.KeyWords.TESTDATE)
        sb.AppendLine("[TESTLAB] " & dc.KeyWords.TESTLAB)
        sb.AppendLine("[ISSUEDATE] " & dc.KeyWords.ISSUEDATE)
        If dc.KeyWords.NEARFIELD <> "" Then sb.AppendLine("[NEARFIELD] " & dc.KeyWords.NEARFIELD)
        sb.AppendLine("[MANUFAC] " & dc.KeyWords.MANUFAC)
        If dc.KeyWords.LUMCAT <> "" Then sb.AppendLine("[LUMCAT] " & dc.KeyWords.LUMCAT)
        If dc.KeyWords.LUMINAIRE <> "" Then sb.AppendLine("[LUMINAIRE] " & dc.KeyWords.LUMINAIRE)
        If dc.KeyWords.LAMPCAT <> "" Then sb.AppendLine("[LAMPCAT] " & dc.KeyWords.LAMPCAT)
        If dc.KeyWords.LAMP <> "" Then sb.AppendLine("[LAMP] " & dc.KeyWords.LAMP)
        If dc.KeyWords.BALLAST <> "" Then sb.AppendLine("[BALLAST] " & dc.KeyWords.BALLAST)
        If dc.KeyWords.BALLASTCAT <> "" Then sb.AppendLine("[BALLASTCAT] " & dc.KeyWords.BALLASTCAT)

        ' The total is chosen by dc.PhotometryType, not by the CoordType argument. It is rounded
        ' to one decimal below, so 1234.56 is written as 1234.6.
        If dc.PhotometryType = Enums.FormatTypes.TypeC Then LumTotal = dc.C.TotalZonalLumens Else LumTotal = dc.B.LumensTotal

        If dc.KeyWords.MAINTCAT <> "" Then sb.AppendLine("[MAINTCAT] " & dc.KeyWords.MAINTCAT)
        If dc.KeyWords.DISTRIBUTION <> "" Then sb.AppendLine("[DISTRIBUTION] " & dc.KeyWords.DISTRIBUTION)
        If dc.KeyWords.FLASHAREA <> "" Then sb.AppendLine("[FLASHAREA] " & dc.KeyWords.FLASHAREA)
        If dc.KeyWords.COLORCONSTANT <> "" Then sb.AppendLine("[COLORCONSTANT] " & dc.KeyWords.COLORCONSTANT)
        If dc.KeyWords.LAMPPOSITION <> "" Then sb.AppendLine("[_LAMPPOSITION] " & dc.KeyWords.LAMPPOSITION)
        sb.AppendLine("[_TOTALLUMINAIRELUMENS] " & CStr(System.Math.Round(LumTotal, 1)))

        If dc.KeyWords.SEARCH <> "" Then sb.AppendLine("[SEARCH] " & dc.KeyWords.SEARCH)
        If dc.KeyWords.MISCFILEKEYWORDS <> "" Then
            ' Each extra keyword line is trimmed and written on its own. Any line containing
            ' _TOTALLUMINAIRELUMENS is skipped, so that keyword appears once, with the value
            ' computed above.
            Dim words() As String = dc.KeyWords.MISCFILEKEYWORDS.Split(vbCrLf)
            For i = 0 To words.Length - 1
                If Not words(i).Contains("_TOTALLUMINAIRELUMENS") Then sb.AppendLine(words(i).Trim)
            Next
        End If

        If dc.KeyWords.WEBLINK1 <> "" Then sb.AppendLine("[WEBLINK] " & dc.KeyWords.WEBLINK1)
        If dc.KeyWords.WEBLINK2 <> "" Then sb.AppendLine("[WEBLINK] " & dc.KeyWords.WEBLINK2)
        If dc.KeyWords.OTHER <> "" Then sb.AppendLine("[OTHER] " & dc.KeyWords.OTHER)
        If dc.KeyWords.GUID <> "" Then sb.AppendLine("[_PRODUCTID] " & dc.KeyWords.GUID)


        ' For TILT=INCLUDE the block is the orientation as an integer, the angle count, then the
        ' angles and the multiplying factors. Each list is built as one line from the first
        ' dc.TiltAngNum entries, so both arrays must hold at least that many.
        If dc.TiltType = Enums.TiltTypes.None Then
            sb.AppendLine("TILT=NONE")
        Else
            sb.AppendLine("TILT=INCLUDE")
            sb.AppendLine(Trim(CStr(CInt(dc.TiltOrientate))))
            sb.AppendLine(Trim(CStr(dc.TiltAngNum)))

            NewData = ""
            For i = 0 To dc.TiltAngNum - 1
                NewData = NewData & CStr(dc.TiltAngles(i)) & NewLineChar
                If NewData.Length >= MaxLineLength Then
                End If
            Next
            sb.AppendLine(NewData)
            NewData = ""
            NewData = ""
            For i = 0 To dc.TiltAngNum - 1
                NewData = NewData & CStr(dc.TiltMultFactors(i)) & NewLineChar
                If NewData.Length >= MaxLineLength Then
                End If
            Next
            sb.AppendLine(NewData)
            NewData = ""
        End If

        ' The counts come from the same data set whose angles and candelas are written below, so
        ' the header matches the lists.
        If CoordType = CoordSystem.TypeC Then
            TotNumVerts = dc.C.VerticalCount
            TotNumHorizs = dc.C.HorizontalCount
        Else
            TotNumVerts = dc.B.VerticalCount
            TotNumHorizs = dc.B.HorizontalCount
        End If

        ' Absolute photometry replaces the rated lamp lumens with -1, the LM-63 marker for
        ' absolute data.
        LumTotal = dc.LampRatedLU
        If dc.IsAbsolutePhotometry Then LumTotal = -1

        ' The first numeric line holds lamps, lumens per lamp, candela multiplier, vertical count,
        ' horizontal count, photometric type, units, then width, length and height in that order.
        ' UOMType is written as its numeric enum value.
        sb.AppendLine(cString(dc.NumOfLamps) & NewLineChar & cString(LumTotal) & NewLineChar & cString(dc.CandelaMult) & NewLineChar & _
                      CStr(TotNumVerts) & NewLineChar & CStr(TotNumHorizs) & NewLineChar & CStr(iesType) & NewLineChar & _
                      cString(UOMType) & NewLineChar & cString(luwidth) & NewLineChar & cString(lulength) & NewLineChar & cString(luheight))
        ' The second numeric line holds the ballast factor, a fixed 1 and the input watts.
        sb.AppendLine(cString(dc.BallastFactor) & NewLineChar & "1" & NewLineChar & cString(dc.InputWattage))

        If CoordType = CoordSystem.TypeC Then
            'Step 2****************************************************************
            'Vertical list (Gamma V)
            NewData = ""
            ' Values gather on a line until its length reaches 76; it is then written, and the
            ' leftover is written after the loop. Commas become periods so that a comma-decimal
            ' culture still yields point decimals.
            For i = 0 To dc.C.VerticalCount - 1
                Vert = dc.C.Verticals(i)
                NewData = NewData & CStr(Vert) & NewLineChar
                If NewData.Length >= MaxLineLength Then
                    NewData = NewData.Replace(",", ".")
                    sb.AppendLine(NewData)
                    NewData = ""
                End If
            Next
            NewData = NewData.Replace(",", ".")
            If NewData <> "" Then sb.AppendLine(NewData)

            'Horizontal list / Gamma H (Gamma h)
            NewData = ""
            For i = 0 To dc.C.HorizontalCount - 1
                Horiz = dc.C.Horizontals(i)
                NewData = NewData & CStr(Horiz) & NewLineChar
                If NewData.Length >= MaxLineLength Then
                    NewData = NewData.Replace(",", ".")
                    sb.AppendLine(NewData)
                    NewData = ""
                End If
            Next
            NewData = NewData.Replace(",", ".")
            If NewData <> "" Then sb.AppendLine(NewData)

            NewData = ""
            For i = 0 To dc.C.HorizontalCount - 1
                For J = 0 To dc.C.VerticalCount - 1
                    ' Candelas are indexed (vertical, horizontal) and divided by CandelaMult, so a
                    ' reader applying the header's multiplier recovers the stored value. For
                    ' example, 1500 with a multiplier of 2 is written as 750.
                    Cds = dc.C.Candelas(J, i) / dc.CandelaMult
                    Cds = CSng(Math.Round(Cds, 2))
                    NewData = NewData & CStr(Cds) & NewLineChar
                    If NewData.Length >= MaxLineLength Then
                        NewData = NewData.Replace(",", ".")
                        sb.AppendLine(NewData)
                        NewData = ""
                    End If
                Next
                ' Flushing after each horizontal angle makes every plane's candela list start on a
                ' new line.
                If NewData <> "" Then
                    NewData = NewData.Replace(",", ".")
                    sb.AppendLine(NewData)
                    NewData = ""
                End If
            Next
        Else
            ' The sign of the first vertical angle decides whether the type B verticals are
            ' written as stored or reversed. The candela loop below applies the same test, so each
            ' value stays paired with its angle. For example, stored 0, 45, 90 is written 90 45 0,
            ' and column J=0 takes Candelas(2, i).
            If dc.B.Verticals(0) < 0 Then
                'Step 2****************************************************************
                'Vertical list (Gamma V)
                NewData = ""
                For i = 0 To dc.B.VerticalCount - 1
                    NewData = NewData & CStr(dc.B.Verticals(i)) & NewLineChar
                    If NewData.Length >= MaxLineLength Then
                    End If
                Next
                NewData = NewData.Replace(",", ".")
                sb.AppendLine(NewData)
            Else
                'Reverse vertical list to output y = +90 to -90 
                NewData = ""
                For i = 0 To dc.B.VerticalCount - 1
                    Vert = dc.B.Verticals(dc.B.VerticalCount - 1 - i)
                    NewData = NewData & CStr(Vert) & NewLineChar
                    If NewData.Length >= MaxLineLength Then
                    End If
                Next
                NewData = NewData.Replace(",", ".")
                sb.AppendLine(NewData)
            End If

            'Horizontal list / Gamma H (Gamma h)
            NewData = ""
            NewData = ""
            ' Type B horizontal angles are written in stored order as one line.
            For i = 0 To dc.B.HorizontalCount - 1
                Horiz = dc.B.Horizontals(i)
                NewData = NewData & CStr(Horiz) & NewLineChar
                If NewData.Length >= MaxLineLength Then
                End If
            Next
            NewData = NewData.Replace(",", ".")
            sb.AppendLine(NewData)

            NewData = ""
            ' Each horizontal plane gets its own run of lines. Values are scaled by CandelaMult
            ' and rounded to two decimals, as in the type C branch.
            For i = 0 To dc.B.HorizontalCount - 1
                For J = 0 To dc.B.VerticalCount - 1
                    If dc.B.Verticals(0) < 0 Then
                        Cds = dc.B.Candelas(J, i) / dc.CandelaMult
                    Else
                        Cds = dc.B.Candelas(dc.B.VerticalCount - 1 - J, i) / dc.CandelaMult
                    End If
                    Cds = CSng(Math.Round(Cds, 2))
                    NewData = NewData & CStr(Cds) & NewLineChar
                    If NewData.Length >= MaxLineLength Then
                        NewData = NewData.Replace(",", ".")
                        sb.AppendLine(NewData)
                        NewData = ""
                    End If
                Next
                If NewData <> "" Then
                    NewData = NewData.Replace(",", ".")
                    sb.AppendLine(NewData)
                    NewData = ""
                End If
            Next
        End If

        Return sb.ToString
    End Function

    ''' <summary>
    ''' `CStr` follows the current culture, so 12.5 may come out as "12,5". The replace turns it
    ''' back into "12.5" for every number in both formats.
    ''' </summary>
    Private Function cString(ByVal number As Single) As String
        Dim s As String
        s = CStr(number)
        s = s.Replace(",", ".")
        Return s
    End Function

    ''' <summary>
    ''' Generates the photometry data in an LDT file.
    ''' </summary>
    ''' <returns>The string containing the full LDT file data.</returns>
    Public Function BuildFile_LDT() As String
        Dim i As Integer, NewLineChar As String, MaxLineLength As Integer
        Dim LumDown As Single, LampsNum As Integer, NumOfCandelaSets As Integer

        Dim lulength As Single, luwidth As Single, luheight As Single
        Dim lulength2 As Single, luwidth2 As Single, luheight2 As Single
        Dim luheightC90 As Single, luheightC180 As Single, luheightC270 As Single
        Dim physlength As Single, physwidth As Single, physheight As Single
        Dim LDTphyslength As Single, LDTphyswidth As Single, LDTphysheight As Single
        Dim Iso As Integer, LDTtype As Integer, NumCs As Integer, HorizAng As Single

        Dim outFile As String
        Dim LumensPerLamp As Single

        NewLineChar = " "
        MaxLineLength = 76

        ' Both counts start from dc.NumOfLamps, converted with CInt, which rounds to the nearest
        ' integer.
        LampsNum = CInt(dc.NumOfLamps)
        NumOfCandelaSets = CInt(dc.NumOfLamps)

        ' This holds rated lumens times lamp count, the total lamp lumens written in the lamp
        ' block below.
        LumensPerLamp = (dc.LampRatedLU * dc.NumOfLamps)

        outFile = ""
        ' The file-name field uses the base name of dc.Filename with .LDT, so "A123.ies" becomes
        ' "A123.LDT". With no file name, the luminaire catalog number is used instead.
        If dc.Filename = "" Then
            outFile = dc.KeyWords.LUMCAT & ".LDT"
        Else
            outFile = IO.Path.GetFileNameWithoutExtension(dc.Filename) & ".LDT"
        End If

        ' The string "-" & "2" converts back to the Integer -2, so the lamp count is written
        ' negative. Only one lamp set is declared, and the lumens are taken from the zonal total.
        If dc.IsAbsolutePhotometry Then
            LampsNum = "-" & CStr(LampsNum)
            NumOfCandelaSets = 1
            LumensPerLamp = dc.C.LumenZoneTotal
        End If

        ' This is the downward share as a percentage; for example, 800 of 1000 zonal lumens gives
        ' 80. A zero zonal total gives a non-finite ratio, which CInt cannot convert when the
        ' value is written.
        LumDown = ((dc.C.LumensDown / dc.C.LumenZoneTotal) * 100)


        lulength = Math.Abs(dc.LuminousLength)
        luwidth = Math.Abs(dc.LuminousWidth)
        luheight = Math.Abs(dc.LuminousHeight)

        ' Sizes are converted from feet to millimetres and rounded to two decimals; for example, 2
        ' ft becomes 609.6.
        lulength = Math.Round((lulength / 3.28084 * 1000), 2)
        luwidth = Math.Round((luwidth / 3.28084 * 1000), 2)
        luheight = Math.Round((luheight / 3.28084 * 1000), 2)

        ' With a negative luminous width, its magnitude moves into the length field and the width
        ' becomes 0. In both branches the three C-plane heights equal the luminous height.
        If dc.LuminousWidth < 0 Then
            lulength2 = System.Math.Abs(luwidth)
            luwidth2 = 0
            luheight2 = luheight
            luheightC90 = luheight
            luheightC180 = luheight
            luheightC270 = luheight
        Else
            lulength2 = lulength
            luwidth2 = luwidth
            luheight2 = luheight
            luheightC90 = luheight
            luheightC180 = luheight
            luheightC270 = luheight
        End If

        physlength = dc.PhysicalLength
        physwidth = dc.PhysicalWidth
        physheight = dc.PhysicalHeight

        ' A physical width of zero or less is written as 0. When all three physical sizes are
        ' zero, the converted luminous sizes are used instead, taken before the width-to-length
        ' move above.
        If physwidth <= 0 Then
            LDTphyslength = Math.Round((physlength / 3.28084 * 1000), 2)
            LDTphyswidth = 0
            LDTphysheight = Math.Round((physheight / 3.28084 * 1000), 2)
        Else
            LDTphyslength = Math.Round((physlength / 3.28084 * 1000), 2)
            LDTphyswidth = Math.Round((physwidth / 3.28084 * 1000), 2)
            LDTphysheight = Math.Round((physheight / 3.28084 * 1000), 2)
        End If
        If dc.PhysicalLength = 0 And dc.PhysicalWidth = 0 And dc.PhysicalHeight = 0 Then
            LDTphyslength = lulength
            LDTphyswidth = luwidth
            LDTphysheight = luheight
        End If

        If dc.PhysicalWidth < 0 Then LDTphyswidth = 0

        '****************************************************************
        'Set the Horizontal Angles (C-Planes)
        NumCs = dc.C.HorizontalCount
        HorizAng = 0.0
        Dim MaxDifference As Single
        Dim LastDifference As Single = 0.0
        Dim HorizStep As Single = 1.0
        Dim VertStep As Single = 1.0
        Dim TempDif As Single

        ' HorizAng keeps the common step only if every gap between neighbouring horizontal angles
        ' is equal; otherwise it is 0. For example, 0, 15, 30, 45 gives 15, while 0, 30, 90 gives
        ' 0. With exactly two angles the loop never compares, so HorizAng stays 0.
        For i = 0 To dc.C.HorizontalCount - 2
            TempDif = dc.C.Horizontals(i + 1) - dc.C.Horizontals(i)
            If i > 0 Then
                If TempDif = LastDifference Then
                    HorizAng = TempDif
                Else
                    HorizAng = 0.0
                    Exit For
                End If
            End If
            LastDifference = TempDif
        Next
        ' For uneven or two-angle sets the step written is the first gap, so 0, 30, 90 gives 30. A
        ' single plane gives 1.
        If HorizAng = 0.0 Then
            If dc.C.HorizontalCount = 1 Then
                HorizStep = 1.0
            Else
                HorizStep = dc.C.Horizontals(1) - dc.C.Horizontals(0)
            End If
        Else
            HorizStep = HorizAng
        End If
        '****************************************************************

        '****************************************************************
        'Set the Vertical Headers
        MaxDifference = 0.0
        LastDifference = 0.0
        ' Verticals use the same equal-gap test, falling back to the first gap. At least two
        ' vertical angles are needed because Verticals(1) is read.
        For i = 0 To dc.C.VerticalCount - 2
            TempDif = dc.C.Verticals(i + 1) - dc.C.Verticals(i)
            If i > 0 Then
                If TempDif = LastDifference Then
                    MaxDifference = TempDif
                Else
                    MaxDifference = 0.0
                    Exit For
                End If
            End If
            LastDifference = TempDif
        Next

        If MaxDifference = 0.0 Then
            VertStep = dc.C.Verticals(1) - dc.C.Verticals(0)
        Else
            VertStep = MaxDifference
        End If
        '****************************************************************

        Iso = 3
        LDTtype = 4
        NumCs = dc.C.HorizontalCount
        ' With a single horizontal plane, 24 planes at 15 degrees are declared. Four quadrants
        ' give 0 and 3. The first two quadrants are passed to `CreateFullSphereOfData` on the same
        ' data, and the plane count is read again afterwards. One quadrant gives 4 and 2, with
        ' (n-1)*4 planes, so 7 planes give 24. Other combinations keep 4 and 3.
        If dc.C.HorizontalCount = 1 Then
            LDTtype = 1
            Iso = 1
            NumCs = 24
            HorizAng = 15
            HorizStep = 15
            NumOfCandelaSets = 24
        Else
            If dc.C.Quadrants(0) And dc.C.Quadrants(1) And dc.C.Quadrants(2) And dc.C.Quadrants(3) Then
                LDTtype = 0
                Iso = 3
            ElseIf dc.C.Quadrants(0) And dc.C.Quadrants(1) And dc.C.Quadrants(2) = False And dc.C.Quadrants(3) = False Then
                Dim wt As New WebTransorms(dc)
                wt.CreateFullSphereOfData(False)
                LDTtype = 0
                Iso = 3
                NumCs = dc.C.HorizontalCount
            ElseIf dc.C.Quadrants(0) And dc.C.Quadrants(1) = False And dc.C.Quadrants(2) = False And dc.C.Quadrants(3) = False Then
                LDTtype = 4
                Iso = 2
                NumCs = (NumCs - 1) * 4
            End If
        End If

        ' Only type 0 rotates the C data. This must happen before the horizontal angles and
        ' candelas are read for output below.
        Dim efile As New clsFileEulumdat(dc)
        Select Case LDTtype
            Case 0
                efile.RotateTypeC(-270)
            Case 1
                'Do Nothing
            Case 2
                'Do Nothing
            Case 3
                'Do Nothing
            Case 4
                'Do Nothing
        End Select

        Dim CCT As String, CRI As String
        ' The CCT and CRI lines are written exactly as stored among the miscellaneous keywords.
        CCT = dc.GetMiscKeyword("_CCT")
        CRI = dc.GetMiscKeyword("_CRI")

        ' Fields are positional, so the order below must not change. Adding or dropping a line
        ' shifts every later field for a reader.
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(dc.KeyWords.MANUFAC)
        sb.AppendLine(CStr(Iso))
        sb.AppendLine(CStr(LDTtype))
        sb.AppendLine(CStr(NumCs))
        sb.AppendLine(cString(HorizStep))
        sb.AppendLine(CStr(CInt(dc.C.VerticalCount)))
        sb.AppendLine(cString(VertStep))
        sb.AppendLine(dc.KeyWords.TEST)
        sb.AppendLine(TrimChars(dc.KeyWords.LUMINAIRE))
        sb.AppendLine(TrimChars(dc.KeyWords.LUMCAT))
        sb.AppendLine(outFile)
        sb.AppendLine(dc.KeyWords.TESTDATE)
        sb.AppendLine(cString(Math.Abs(LDTphyslength)))
        sb.AppendLine(cString(Math.Abs(LDTphyswidth)))
        sb.AppendLine(cString(Math.Abs(LDTphysheight)))
        sb.AppendLine(cString(lulength2))
        sb.AppendLine(cString(luwidth2))
        sb.AppendLine(cString(luheight2))
        sb.AppendLine(cString(luheightC90))
        sb.AppendLine(cString(luheightC180))
        sb.AppendLine(cString(luheightC270))
        ' CInt rounds to the nearest integer, so 79.6 is written as 80.
        sb.AppendLine(CStr(CInt(LumDown)))
        sb.AppendLine(CStr(CInt(dc.C.EfficiencyTotal)))
        sb.AppendLine("1")
        sb.AppendLine("0")
        sb.AppendLine("1")
        sb.AppendLine(CStr(LampsNum))
        sb.AppendLine(TrimChars(dc.KeyWords.LAMPCAT))
        sb.AppendLine(cString(LumensPerLamp))
        sb.AppendLine(CCT)
        sb.AppendLine(CRI)
        sb.AppendLine(cString(dc.InputWattage))

        ' Ten fixed values of 1.00 fill a block of ten entries.
        For i = 0 To 9
            sb.AppendLine("1.00")
        Next

        ' Uneven spacing: the stored angles are written, then extended to NumCs angles by adding
        ' the last one, then its multiples, to each stored angle from the second onward, stopping
        ' at 360. For example, one quadrant of 0, 30, 90 adds 120, 180, 210, 270 and 300.
        If HorizAng = 0.0 Then
            For i = 0 To dc.C.HorizontalCount - 1
                sb.AppendLine(cString(dc.C.Horizontals(i)))
            Next
            Dim cycles As Integer = NumCs - dc.C.HorizontalCount
            Dim LastAngle As Single = dc.C.Horizontals(dc.C.HorizontalCount - 1)
            Dim b As Integer = 0
            For i = 0 To cycles - 1
                Try
                    Dim newAngle As Single = dc.C.Horizontals((i Mod (dc.C.HorizontalCount - 1)) + 1) + LastAngle * ((i \ (dc.C.HorizontalCount - 1)) + 1)
                    If newAngle <= 360 Then
                        sb.AppendLine(cString(newAngle))
                    End If
                Catch ex As Exception
                End Try
            Next
        Else
            ' Angles run from 0 in steps of HorizAng. With a step of 15, cycles is 24 and the loop
            ' gives 0 to 345. 360 is added only for type 0 or 2, giving 25 values.
            Dim cycles As Integer = CInt(360 / HorizAng)
            Dim ha As Single = 0
            For i = 0 To cycles
                If ha = 360 Then
                    If LDTtype = 0 Or LDTtype = 2 Then
                        sb.AppendLine(cString(ha))
                    End If
                Else
                    sb.AppendLine(cString(ha))
                End If
                ha = ha + HorizAng
            Next
        End If

        ' Vertical angles are written in stored order, after any rotation or expansion above.
        For i = 0 To dc.C.VerticalCount - 1
            sb.AppendLine(cString(dc.C.Verticals(i)))
        Next

        ' For Eulumdat sources the divisor is the candela multiplier. Otherwise it is lamp lumens
        ' per 1000, giving candela per 1000 lumens: 1200 cd with 3000 lamp lumens becomes 400.
        Dim Cd As Single = 0.0
        Dim cd2 As Single = dc.CandelaMult
        If dc.FileFormatType <> Enums.FileFormatTypes.Eulumdat Then cd2 = dc.LampLUTotal / 1000

        ' These loops read dc.C as it stands now, so any transform applied above is reflected in
        ' the values written.
        For x = 0 To dc.C.HorizontalCount - 1
            For y = 0 To dc.C.VerticalCount - 1
                Cd = dc.C.Candelas(y, x) / cd2
                Cd = Math.Round(Cd, 2)
                sb.AppendLine(cString(Cd))
            Next
        Next

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Text over 78 characters is cut to 75 plus "...", so 80 characters become 78. The length is
    ''' measured before each CRLF is replaced by " - ".
    ''' </summary>
    Private Function TrimChars(ByVal txt As String) As String
        Dim s As String = txt
        If s.Length > 78 Then
            s = s.Substring(0, 75) & "..."
        End If
        s = s.Replace(vbCrLf, " - ")
        Return s
    End Function

End Class
