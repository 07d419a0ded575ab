Imports System.IO

Friend Class clsFileEulumdat
    'Class for Eulumdat format
    '3/13/09 TypeC introduced
    '10/26/11
    '   -Tranfers made to this class so tranfers of v from one variable to another is not double precision
    '   -Also moved conversion from To ToSingle(List(r) to (float)double.Parse(List(r).ToString(System.Globalization.CultureInfo.InvariantCulture))
    '   -This should allow the use of a comma when used in the euludmat candle data sections
    '   This done in clsFileEulumdat only as of it are problematic

    Public DC As DataClass
#Region " Variables"

    ' Only Public variables are for the Class Property Procedure
    'Integer variables used within the class

    Dim r As Integer

    Dim c As Integer
    Dim dp As Short
    Dim Verts As Short

    Dim cSlot As Short

    Dim Hors As Short
    Dim dps As Short
    'long variables used within the class
    Dim cRow As Long


    Dim rows As Long

    Dim FirstCAPoint As Boolean
    Dim List() As String

#End Region
    Public Function OpenFileFromString(ByVal FileText As String, ByVal ParseComplete As Boolean, ByVal SearchText As String, ByVal UseMultFactor As Boolean, ByVal FileName As String) As String
        ' The leading line break leaves List(0) empty, so List(n) is file line n, which the fixed
        ' row numbers in ParseText rely on.
        FileText = vbCrLf & FileText
        List = Split(FileText, vbCrLf)
        ' Falls back to bare line feeds when the text holds no CRLF.
        If List.Length = 2 Then List = Split(FileText, vbLf)
        rows = List.Length - 1
        DC.Filename = FileName
        DC.FileFormatType = FileFormatTypes.Eulumdat
        OpenFileFromString = ParseText(ParseComplete, SearchText)
    End Function

    Public Function Openfile(ByVal MyFileName As String, ByVal ParseComplete As Boolean, Optional ByVal SearchText As String = "") As String

        'Attempt To Open photometric file
        'Open OBJECT file in read mode
        'This sub completly sets up the memory array
        Dim r As Integer

        Dim MultFactor As Single = 1
        DC.Filename = MyFileName

        'ID that file was created with ldtcreate
        DC.FileSummaryString = DC.FileSummaryString & "FILE: Created from EULUMDAT: " & System.IO.Path.GetFileName(MyFileName) & cLine


        Try

            'determine number of lines
            Dim ts As System.IO.StreamReader = File.OpenText(MyFileName)
            Do While ts.Peek() >= 0
                r = r + 1
                ts.ReadLine()
            Loop

            ReDim List(r + 1)

            ts.Close()


            'Open OBJECT file in read mode
            Dim Ts1 As System.IO.StreamReader
            Ts1 = File.OpenText(MyFileName)

            Do While Ts1.Peek() >= 0
                rows = rows + 1
                List(rows) = Ts1.ReadLine()
            Loop
            Ts1.Close()
            ts = Nothing

            FileClose(1)
            Openfile = ParseText(ParseComplete, SearchText)
        Catch
            FileClose(1)
            Dim ErrDesc As String = "Error Parsing LDT file @ OpenFile, " & Err.Description & "."
            Throw New System.Exception("Cannot open EULUMDAT file. " & ErrDesc)
        End Try


    End Function

    Private Function ParseText(Optional ByVal ParseComplete As Boolean = True, Optional ByVal SearchText As String = "", Optional ByVal UseMultFactor As Boolean = True) As String

        'Parse string from Openfile

        Dim r As Integer
        Dim c As Integer
        Dim L As Integer
        Dim ErrNum As Integer
        Dim Multfactor As Single = 1
        Dim HorAStart As Integer
        Dim LastA As Single

        Dim Symmetry As Integer
        Dim SampledHorAngles As Integer

        'used to concatenate string
        Dim lN As Integer
        Dim z As Integer

        Dim Vang As Single
        Dim Hang As Single

        Dim VarC As Single

        ' Names the current stage so that the rethrown error shows where parsing stopped.
        Dim rowStr As String = "Start Parser"
        If SearchText = "" Then

        End If

        r = 0 : L = 0

        'MISC KEYWORDS
        DC.KeyWords.MISCFILEKEYWORDS = "[OTHER] Conv Eulumdat to IES-C"

        'intialiaze some variables

        DC.UOM = DistanceTypes.Feet

        DC.PhotometryTypeStr = "C"
        DC.PhotometryType = FormatTypes.TypeC

        DC.FileFormatType = FileFormatTypes.Eulumdat

        Try

            'parse to symmetry and number of vertical/horizontal angles
            'determine if Iliad with characters, ignore for now

            'line 2 MANUFAC
            rowStr = "keywords"
            DC.KeyWords.MANUFAC = List(1)

            Symmetry = List(3)
            Dim MCmult As Single = List(4)

            'Number Of sampled Horizontal angles
            SampledHorAngles = List(4)

            DC.lVertNum = List(6) 'Number of sampled vertical angles
            DC.KeyWords.TEST = List(8)
            DC.KeyWords.LUMINAIRE = List(9)
            DC.KeyWords.LUMCAT = List(10)
            DC.KeyWords.TESTDATE = List(12)

            '3/28/2014
            Try
                'Convert from mm to feet
                DC.PhysicalLength = List(13)
                If DC.PhysicalLength <> 0 Then DC.PhysicalLength = CSng(DC.PhysicalLength / 1000 * 3.28084)
                DC.PhysicalWidth = List(14)
                If DC.PhysicalWidth <> 0 Then DC.PhysicalWidth = CSng(DC.PhysicalWidth / 1000 * 3.28084)
                DC.PhysicalHeight = List(15)
                If DC.PhysicalHeight <> 0 Then DC.PhysicalHeight = CSng(DC.PhysicalHeight / 1000 * 3.28084)
            Catch ex As Exception

            End Try

            Try
                DC.LuminousLength = List(16)
                DC.LuminousWidth = List(17)
                DC.LuminousHeight = List(18)
                'Convert from mm to feet
                If DC.LuminousLength <> 0 Then DC.LuminousLength = CSng(DC.LuminousLength / 1000 * 3.28084)
                If DC.LuminousWidth <> 0 Then DC.LuminousWidth = CSng(DC.LuminousWidth / 1000 * 3.28084)
                If DC.LuminousHeight <> 0 Then DC.LuminousHeight = CSng(DC.LuminousHeight / 1000 * 3.28084)
            Catch ex As Exception

            End Try

            DC.NumOfLamps = List(27)
            DC.LampRatedLU = List(29)
            DC.KeyWords.LAMPCAT = List(28)

            DC.InputWattage = List(32)

            DC.BallastFactor = 1

            '31 rows

            'Get number of horizontal A
            rowStr = "calculate symmetry and angle arrays"
            ' Sets how many C-planes are stored for each symmetry code, using VB's banker's
            ' rounding in CInt. E.g. with 24 planes: code 3 gives CInt(20.2) = 20, code 4 gives 24
            ' / 4 + 1 = 7, and code 2 gives 24 / 2 + 1 = 13.
            Select Case Symmetry
                Case 0
                    lN = SampledHorAngles
                Case 1
                    lN = 1
                Case 2
                    lN = CInt(SampledHorAngles / 2 + 1)
                    If lN Mod 2 = 0 Then

                    End If
                Case 3
                    lN = CInt((CSng(3 * SampledHorAngles / 5) + SampledHorAngles) / 2 + 1)
                Case 4
                    lN = CInt(((SampledHorAngles / 4)) + 1)
            End Select

            'if total symmetry use full array

            DC.lHorNum = lN

            ' EULUMDAT intensities are given per 1000 lamp lumens, so the multiplier is the lamp
            ' flux in kilolumens; e.g. 3000 lm gives 3, and 120 cd/klm becomes 360 cd.
            DC.CandelaMult = DC.LampRatedLU / (1000.0!)

            'Adjust if number of lamps used is > 1
            DC.LampLUTotal = DC.LampRatedLU
            DC.LampRatedLU = DC.LampRatedLU / DC.NumOfLamps


            DC.FileSummaryString = DC.FileSummaryString & "FILE: Cd MULTIPLIER: " & DC.CandelaMult & cLine
            DC.FileSummaryString = DC.FileSummaryString & "FILE: VERTICAL ANGLES: " & DC.lVertNum & ", HORIZONTAL ANGLES: " & DC.lHorNum & cLine

            DC.FileSummaryString = DC.FileSummaryString & "FILE: SYMMETRY: " & Symmetry & cLine

            'put anglars in array
            If ParseComplete = False Then ParseText = "" : Exit Function

            HorAStart = 43
            ReDim DC.lhorA(DC.lHorNum)
            ReDim DC.lVertA(DC.lVertNum)
            '9 horizontals in 1 line each

            'create horizontal angles array
            rowStr = "Create angles arrays, horizontal"
            Dim tempH As Single
            tempH = 0
            For r = 0 To DC.lHorNum - 1
                cRow = HorAStart + r
                DC.lhorA(r) = List(cRow)
                If DC.lhorA(r) > tempH Then tempH = DC.lhorA(r)
            Next r


            '3/30/2014 fix for weird symmetry
            ' A full circle that stops short of 360 gets a closing 360 plane in the spare element
            ' after its last plane, which keeps its own angle. C0's candelas are copied to it below.
            If tempH > 300 And tempH < 360 Then
                DC.lhorA(DC.lHorNum) = 360.0
            End If

            '45 is last line, vertical start at line 46 (0 ref)'
            rowStr = "Create angles arrays, vertical"

            ' Only lHorNum of the file's C angles are read, but the file lists all of them. The
            ' scan walks on while values keep rising and stops at the first drop, which is taken
            ' as the first gamma angle. Without a drop, the gamma angles start right after all
            ' listed C angles.
            LastA = List(cRow)

            For r = cRow + 1 To HorAStart + SampledHorAngles
                If CDbl(List(r)) < LastA Then
                    cRow = r
                    Exit For
                End If
                LastA = List(r)
            Next r
            If r > HorAStart + SampledHorAngles Then cRow = HorAStart + SampledHorAngles

            'assign current points to the LDT arrays
            'get candela array
            '2/5/2014

            HorAStart = cRow

            'create Vertical angles array
            For r = 0 To DC.lVertNum - 1

                cRow = HorAStart + r
                DC.lVertA(r) = List(cRow)

            Next r
            ReDim DC.lData(DC.lVertNum, DC.lHorNum)
            ' cRow is on the last gamma angle here, so the next row is the first intensity.
            cRow = cRow + 1

            'create candela array
            rowStr = "Create Cd array"
            For c = 0 To DC.lHorNum - 1
                For r = 0 To DC.lVertNum - 1
                    Try
                        ' Intensities are read C-plane by C-plane, lVertNum gamma values per
                        ' plane, so a plane's values sit in consecutive rows and fill one column
                        ' of lData.
                        Vang = Double.Parse(List(cRow), System.Globalization.CultureInfo.InvariantCulture)
                        DC.lData(r, c) = Vang * DC.CandelaMult
                    Catch ex As Exception

                    End Try
                    cRow = cRow + 1

                Next r
            Next c
            If DC.lhorA(DC.lHorNum) = 360 Then
                For r = 0 To DC.lVertNum - 1
                    DC.lData(r, DC.lHorNum) = DC.lData(r, 0)
                Next r
                DC.lHorNum = DC.lHorNum + 1
            End If

            Select Case Symmetry
                Case 0
                    ' Files with no symmetry are turned 270 degrees to match the -180 to 180
                    ' system.
                    RotateOriginalCoords(270)
                Case 1

                Case 2

                Case 3
                    'Rotate Type C Depending on symmetry type
                    Rotate_INT3()
                Case 4

            End Select

            ParseText = ""
        Catch ex As Exception
            Dim ErrDesc As String = "Error Parsing LDT file @ " & rowStr & ", " & Err.Description & "."
            Throw New System.Exception("Cannot open EULUMDAT file. " & ErrDesc)
        End Try


    End Function

    Public Function RotateOriginalCoords(ByVal Angle As Single) As Boolean
        'This function will rotate the Original 0-360 coordinate system to -180 to 180
        'Simular to Type C rotation
        'Used to handle different LDT (Int2) coord systems
        ' LDT uses a C0->0-359.x system, IES uses -180 180
        'LDT horizontal angles start at 90 degrees east (i.e. TInt3 or IES 90 degrees)
        'Int0 start at front meaning 90 east plus 90 clockwise for 180

        Dim tempData(DC.lVertNum, DC.lHorNum) As Single
        Dim I As Integer
        Dim J As Integer

        Dim tH As Single

        'Process Horizontal angles first
        For J = 0 To DC.lHorNum - 1

            'Determine the Horizontal angle
            tH = DC.lhorA(J) - Angle

            If tH < 0 Then tH += 360.0!

            If tH = 360 Then
                tH = 0.0!
            ElseIf tH >= 360 Then
                tH -= 360
            End If

            'Loop through all the vertical angles for each Horizontal angle
            For I = 0 To DC.lVertNum - 1

                'Take the current candela and set it to new location in temp array
                tempData(I, J) = GetCAFromC(DC.lVertA(I), tH)

            Next I

        Next J

        'Angles are processed so data is set
        For J = 0 To DC.lHorNum - 1
            For I = 0 To DC.lVertNum - 1
                DC.lData(I, J) = tempData(I, J)
            Next I
        Next J

    End Function

    Public Function RotateTypeC(ByVal Angle As Single) As Boolean
        'This function will rotate the Original -180 to 180 coordinate system to what LDT uses
        Dim tempData(DC.C.VerticalCount, DC.C.HorizontalCount) As Single
        Dim I As Integer
        Dim J As Integer

        Dim tH As Single

        'Process Horizontal angles first
        For J = 0 To DC.C.HorizontalCount - 1

            'Determine the Horizontal angle
            tH = DC.C.Horizontals(J) - Angle

            If tH < 0 Then tH += 360.0!

            If tH = 360 Then
                tH = 0.0!
            ElseIf tH >= 360 Then
                tH -= 360
            End If

            'Loop through all the vertical angles for each Horizontal angle
            For I = 0 To DC.C.VerticalCount - 1

                'Take the current candela and set it to new location in temp array
                tempData(I, J) = GetCAFromC(DC.C.Verticals(I), tH)

            Next I

        Next J

        'Angles are processed so data is set
        For J = 0 To DC.C.HorizontalCount - 1
            For I = 0 To DC.C.VerticalCount - 1
                DC.C.Candelas(I, J) = tempData(I, J)
            Next I
        Next J

    End Function
    Public Function Rotate_INT3() As Boolean
        'This function will rotate the Eulumdat to have 0 in east

        Dim tempData(DC.lVertNum, DC.lHorNum) As Single
        Dim I As Integer
        Dim J As Integer

        Dim tH As Single

        'Process Horizontal angles first
        For J = 0 To DC.lHorNum - 1

            '180- Horizontal
            tH = 180 - DC.lhorA(J)
            If tH < 0 Then tH += 360.0!

            'Loop through all the vertical angles for each Horizontal angle
            For I = 0 To DC.lVertNum - 1

                'Take the current candela and set it to new location in temp array
                tempData(I, J) = GetCAFromC(DC.lVertA(I), tH)

            Next I

        Next J

        'Angles are processed so data is set
        For J = 0 To DC.lHorNum - 1
            For I = 0 To DC.lVertNum - 1
                DC.lData(I, J) = tempData(I, J)
            Next I
        Next J

    End Function
    Public Function GetCAFromC(ByRef v As Single, ByRef h As Single) As Single

        Dim X As Short
        Dim VLow As Single
        Dim VHigh As Single
        Dim vRatio As Single

        Dim HLow As Single
        Dim HHigh As Single
        Dim HRatio As Single

        Dim tL As Single
        Dim tH As Single
        Dim ctValue As Single

        Dim VLIndex As Short
        Dim VHIndex As Short
        Dim HLIndex As Short
        Dim HHIndex As Short

        Dim Temp As Single
        Dim HRatioT As Single

        ' A ratio of 1 means an exact match at the low index, not the high one. Otherwise the
        ' ratio is the fraction of the way from the low angle to the high one.
        For X = 1 To DC.lVertNum - 1

            VLIndex = X - 1
            VHIndex = X
            If DC.lVertA(VLIndex) = v Then
                vRatio = 1
                Exit For
            End If
            If DC.lVertA(VLIndex) < v And DC.lVertA(VHIndex) > v Then

                vRatio = (v - DC.lVertA(VLIndex)) / (DC.lVertA(VHIndex) - DC.lVertA(VLIndex))
                Exit For
            End If
        Next X
        If DC.lVertA(DC.lVertNum - 1) = v Then
            VLIndex = DC.lVertNum - 1
            vRatio = 1
        End If

        ' Starts at -1 so that a missing horizontal match is never taken as an exact hit.
        HRatio = -1

        For X = 1 To DC.lHorNum - 1

            HLIndex = X - 1
            HHIndex = X
            If DC.lHorNum = 1 Then
                h = DC.lhorA(0)
                HRatio = 1

                Exit For
            End If

            If DC.lhorA(HLIndex) = h Then
                HRatio = 1
                Exit For
            End If
            If DC.lhorA(HLIndex) < h And DC.lhorA(HHIndex) > h Then

                HRatio = (h - DC.lhorA(HLIndex)) / (DC.lhorA(HHIndex) - DC.lhorA(HLIndex))
                Exit For
            End If
        Next X


        If vRatio = 1 And HRatio = 1 Then
            ctValue = DC.lData(VLIndex, HLIndex)
        ElseIf vRatio <> 1 And HRatio = 1 Then
            tL = DC.lData(VLIndex, HLIndex)
            tH = DC.lData(VHIndex, HLIndex)
            ctValue = GetRatio_03(tL, tH, vRatio)
        ElseIf vRatio = 1 And HRatio <> 1 Then
            tL = DC.lData(VLIndex, HLIndex)
            tH = DC.lData(VLIndex, HHIndex)

            ctValue = GetRatio_03(tL, tH, HRatio)
        Else    'both are ratios, will need to bilinear interp
            tL = DC.lData(VLIndex, HLIndex)
            tH = DC.lData(VHIndex, HLIndex)

            Temp = GetRatio_03(tL, tH, vRatio)

            tL = DC.lData(VLIndex, HHIndex)
            tH = DC.lData(VHIndex, HHIndex)

            HRatioT = GetRatio_03(tL, tH, vRatio)

            'Now have the values on the 2 other sides of the square, now get the ratio
            ctValue = GetRatio_03(Temp, HRatioT, HRatio)

        End If
        GetCAFromC = ctValue
    End Function

    Protected Function TrimMe(ByVal str As String) As String

        TrimMe = Trim(str)

    End Function

    Public Sub New(ByVal Data As DataClass)
        MyBase.New()
        DC = Data
    End Sub

End Class
