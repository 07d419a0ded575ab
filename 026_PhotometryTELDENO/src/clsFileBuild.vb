Imports System.IO

Friend Class clsFileBuild

    Private dc As DataClass
    ''' <summary>
    ''' Initialize class and pass in DataClass object
    ''' </summary>
    Public Sub New(ByVal Data As DataClass)
        dc = Data
    End Sub

    Public Enum CoordSystem
        TypeC = 0
        TypeB = 1
    End Enum


    ''' <summary>
    ''' Build a formatted IES file text string
    ''' </summary>
    Public Function BuildFile_IES(ByVal CoordType As CoordSystem, ByVal UOMType As Enums.DistanceTypes) As String
        Dim LumSpacing As String = " "
        ' Wrapping threshold for the angle and candela rows. LumSpacing separates every value.
        Dim MaxCharLength As Integer = 76
        Dim PhotometricTypeCode As Integer


        ' LM-63 photometric type code: 1 for Type C, 2 for Type B.
        If CoordType = clsFileBuild.CoordSystem.TypeC Then
            PhotometricTypeCode = 1
        Else
            PhotometricTypeCode = 2
        End If

        Dim LuminousLength As Single = dc.LuminousLength
        Dim LuminousWidth As Single = dc.LuminousWidth
        Dim LuminousHeight As Single = dc.LuminousHeight

        Dim sb As New System.Text.StringBuilder
        Dim WorkString As String

        'Add standard header keywords
        sb.AppendLine("IESNA:LM-63-2002")
        ' TEST, TESTLAB, ISSUEDATE and MANUFAC are written even when empty, because LM-63-2002
        ' requires these keywords. The others are written only when they have a value.
        sb.AppendLine("[TEST] " & dc.KeyWords.TEST)
        If dc.KeyWords.TESTDATE <> "" Then sb.AppendLine("[TESTDATE] " & dc.KeyWords.TESTDATE)
        sb.AppendLine("[TESTLAB] " & dc.KeyWords.TESTLAB)
        sb.AppendLine("[ISSUEDATE] " & dc.KeyWords.ISSUEDATE)
        If dc.KeyWords.NEARFIELD <> "" Then sb.AppendLine("[NEARFIELD] " & dc.KeyWords.NEARFIELD)
        sb.AppendLine("[MANUFAC] " & dc.KeyWords.MANUFAC)

        'Other keywords
        If dc.KeyWords.LUMCAT <> "" Then sb.AppendLine("[LUMCAT] " & dc.KeyWords.LUMCAT)
        If dc.KeyWords.LUMINAIRE <> "" Then sb.AppendLine("[LUMINAIRE] " & dc.KeyWords.LUMINAIRE)
        If dc.KeyWords.LAMPCAT <> "" Then sb.AppendLine("[LAMPCAT] " & dc.KeyWords.LAMPCAT)
        If dc.KeyWords.LAMP <> "" Then sb.AppendLine("[LAMP] " & dc.KeyWords.LAMP)
        If dc.KeyWords.BALLAST <> "" Then sb.AppendLine("[BALLAST] " & dc.KeyWords.BALLAST)
        If dc.KeyWords.BALLASTCAT <> "" Then sb.AppendLine("[BALLASTCAT] " & dc.KeyWords.BALLASTCAT)

        'If this is a reflector file then we need to save luminaire lumen value not lamp
        Dim TotalLum As Single
        ' Reflector files report the Type C total zonal lumens. All other types report the Type B
        ' lumen total.
        If dc.PhotometryType = Enums.PhotometryTypes.Reflector Then
            TotalLum = dc.C.TotalZonalLumens
        Else
            TotalLum = dc.B.LumensTotal
        End If

        If dc.KeyWords.MAINTCAT <> "" Then sb.AppendLine("[MAINTCAT] " & dc.KeyWords.MAINTCAT)
        If dc.KeyWords.DISTRIBUTION <> "" Then sb.AppendLine("[DISTRIBUTION] " & dc.KeyWords.DISTRIBUTION)
        If dc.KeyWords.FLASHAREA <> "" Then sb.AppendLine("[FLASHAREA] " & dc.KeyWords.FLASHAREA)
        If dc.KeyWords.COLORCONSTANT <> "" Then sb.AppendLine("[COLORCONSTANT] " & dc.KeyWords.COLORCONSTANT)
        If dc.KeyWords.LAMPPOSITION <> "" Then sb.AppendLine("[_LAMPPOSITION] " & dc.KeyWords.LAMPPOSITION)
        sb.AppendLine("[_TOTALLUMINAIRELUMENS] " & CStr(Math.Round(TotalLum, 1)))
        If dc.KeyWords.SEARCH <> "" Then sb.AppendLine("[SEARCH] " & dc.KeyWords.SEARCH)
        If dc.KeyWords.MISCFILEKEYWORDS <> "" Then
            ' Split on CR only. Any LF left at the start of a piece is removed by Trim. An empty
            ' piece, such as the one after a trailing CR, still appends an empty line.
            Dim arrMisc() As String = dc.KeyWords.MISCFILEKEYWORDS.Split(CChar(vbCr))
            For I As Integer = 0 To arrMisc.Length - 1
                ' Skipped because _TOTALLUMINAIRELUMENS is already written above, and copying it
                ' here would give the keyword twice.
                If Not arrMisc(I).Contains("_TOTALLUMINAIRELUMENS") Then
                    sb.AppendLine(arrMisc(I).Trim)
                End If
            Next
        End If
        ' Both links are written under the same [WEBLINK] keyword, first link first.
        If dc.KeyWords.WEBLINK1 <> "" Then sb.AppendLine("[WEBLINK] " & dc.KeyWords.WEBLINK1)
        If dc.KeyWords.WEBLINK2 <> "" Then sb.AppendLine("[WEBLINK] " & dc.KeyWords.WEBLINK2)
        If dc.KeyWords.OTHER <> "" Then sb.AppendLine("[OTHER] " & dc.KeyWords.OTHER)
        If dc.KeyWords.GUID <> "" Then sb.AppendLine("[_PRODUCTID] " & dc.KeyWords.GUID)

        'Tilt file info

        If dc.TiltType = Enums.TiltTypes.None Then
            sb.AppendLine("TILT=NONE")
        Else
            sb.AppendLine("TILT=INCLUDE")
            ' Tilt block order: orientation, angle count, angle list, factor list. Both loops read
            ' TiltAngNum entries, so TiltAngles and TiltMultFactors must hold at least that many.
            ' These rows are not wrapped.
            sb.AppendLine(Trim(dc.TiltOrientate))
            sb.AppendLine(Trim(dc.TiltAngNum))
            WorkString = ""
            For I As Integer = 0 To dc.TiltAngNum - 1
                WorkString &= dc.TiltAngles(I) & LumSpacing
            Next
            'save remaing tilt angles in string
            sb.AppendLine(WorkString)

            WorkString = ""
            'Shift lamp to luminaire factors
            WorkString = ""
            For I As Integer = 0 To dc.TiltAngNum - 1
                WorkString &= dc.TiltMultFactors(I) & LumSpacing
            Next
            'save remaing multiplying factors in string
            sb.AppendLine(WorkString)
            WorkString = ""
        End If


        'Create TYPE B or TYPE C coords and dims
        Dim nVert As Integer
        Dim nHorz As Integer
        ' These counts go into the header and must match the number of angles and candela values
        ' written below.
        If CoordType = clsFileBuild.CoordSystem.TypeC Then
            nVert = dc.C.VerticalCount
            nHorz = dc.C.HorizontalCount
        Else
            nVert = dc.B.VerticalCount
            nHorz = dc.B.HorizontalCount
        End If

        Dim Verticals, Horizontals, CandelaValue As Single
        Dim LumenPerLampRating As Single

        LumenPerLampRating = dc.LampRatedLU
        ' A lumens-per-lamp value of -1 is the LM-63 marker for absolute photometry, so the rated
        ' lamp lumens are not written in that case.
        If dc.IsAbsolutePhotometry = True Then LumenPerLampRating = -1

        'Basic lamp data
        sb.AppendLine(cString(dc.NumOfLamps) & LumSpacing &
              cString(LumenPerLampRating) & LumSpacing &
              cString(dc.CandelaMult) & LumSpacing &
              CStr(nVert) & LumSpacing &
              CStr(nHorz) & LumSpacing &
              CStr(PhotometricTypeCode) & LumSpacing &
              cString(UOMType) & LumSpacing &
              cString(LuminousWidth) & LumSpacing &
              cString(LuminousLength) & LumSpacing &
              cString(LuminousHeight))

        'load ballast factors and lamp wattage
        sb.AppendLine(cString(dc.BallastFactor) & LumSpacing & "1" & LumSpacing & cString(dc.InputWattage))

        If CoordType = clsFileBuild.CoordSystem.TypeC Then
            'Type C
            'Get Verticals
            WorkString = ""
            For Z As Integer = 0 To dc.C.VerticalCount - 1
                Verticals = dc.C.Verticals(Z)
                WorkString &= CStr(Verticals) & LumSpacing
                ' The check runs after a value is appended, so a finished line can run past 76
                ' characters by up to one value plus its space.
                If WorkString.Length >= MaxCharLength Then
                    'Trim off extra characters and write to file
                    'Replace commas with decimals
                    WorkString = WorkString.Replace(",", ".")
                    sb.AppendLine(WorkString)
                    WorkString = ""
                End If
            Next
            'save remaing candela values in string
            WorkString = WorkString.Replace(",", ".")
            If WorkString <> "" Then sb.AppendLine(WorkString)

            'Get Horizontals
            WorkString = ""
            For X As Integer = 0 To dc.C.HorizontalCount - 1

                Horizontals = dc.C.Horizontals(X)
                WorkString &= CStr(Horizontals) & LumSpacing
                If WorkString.Length >= MaxCharLength Then
                    'Trim off extra characters and write to file
                    'Replace commas with decimals
                    WorkString = WorkString.Replace(",", ".")
                    sb.AppendLine(WorkString)
                    WorkString = ""
                End If
            Next
            'save remaing candela values in string
            WorkString = WorkString.Replace(",", ".")
            If WorkString <> "" Then sb.AppendLine(WorkString)


            'Get Candela Values
            WorkString = ""
            For X As Integer = 0 To dc.C.HorizontalCount - 1
                For Z As Integer = 0 To dc.C.VerticalCount - 1
                    CandelaValue = dc.C.Candelas(Z, X)
                    ' The header line above writes CandelaMult, and readers multiply it back in.
                    ' For example, 1200 cd with a multiplier of 2 is written as 600. A zero
                    ' multiplier gives Infinity or NaN here rather than an exception, because this
                    ' is Single division.
                    CandelaValue = (CandelaValue / dc.CandelaMult)
                    'round to 2 points
                    CandelaValue = Math.Round(CandelaValue, 2)

                    WorkString &= CandelaValue & LumSpacing
                    If WorkString.Length >= MaxCharLength Then
                        'Trim off extra characters and write to file
                        'Replace commas with decimals
                        WorkString = WorkString.Replace(",", ".")
                        sb.AppendLine(WorkString)
                        WorkString = ""
                    End If
                Next
                ' Flushes what is left after each horizontal angle, so the candela block of every
                ' horizontal plane starts on its own line.
                If WorkString <> "" Then
                    'save remaing candela values in string
                    WorkString = WorkString.Replace(",", ".")
                    sb.AppendLine(WorkString)
                    WorkString = ""
                End If
            Next
        Else
            'TYPE B

            If dc.B.Verticals(0) < 0 Then
                'counting from -90 up to 90
                'Get Verticals
                WorkString = ""
                ' These angles are written in stored order on a single line, without the
                ' 76-character wrapping.
                For Z As Integer = 0 To dc.B.VerticalCount - 1
                    Verticals = dc.B.Verticals(Z)
                    WorkString &= CStr(Verticals) & LumSpacing
                Next
                'save vertical values in string
                WorkString = WorkString.Replace(",", ".")
                sb.AppendLine(WorkString)

            Else
                'ies coordinate format counts from 90 down to 0 and is opposite of standard photometry coordinates
                WorkString = ""
                For Z As Integer = 0 To dc.B.VerticalCount - 1
                    ' Writes the angles last to first. For example, stored 0, 45, 90 is written as
                    ' 90 45 0.
                    Verticals = dc.B.Verticals(dc.B.VerticalCount - 1 - Z)
                    WorkString &= CStr(Verticals) & LumSpacing
                Next
                'save vertical values in string
                WorkString = WorkString.Replace(",", ".")
                sb.AppendLine(WorkString)
            End If

            WorkString = ""
            'Get Horizontals
            WorkString = ""
            For X As Integer = 0 To dc.B.HorizontalCount - 1
                Horizontals = dc.B.Horizontals(X)
                WorkString &= CStr(Horizontals) & LumSpacing
            Next
            'save horizontal values in string
            WorkString = WorkString.Replace(",", ".")
            sb.AppendLine(WorkString)
            WorkString = ""

            'Get Candela Values
            WorkString = ""
            For X As Integer = 0 To dc.B.HorizontalCount - 1
                For Z As Integer = 0 To dc.B.VerticalCount - 1

                    If dc.B.Verticals(0) < 0 Then
                        CandelaValue = dc.B.Candelas(Z, X)
                    Else
                        CandelaValue = dc.B.Candelas(dc.B.VerticalCount - 1 - Z, X)
                    End If
                    CandelaValue = (CandelaValue / dc.CandelaMult)
                    'round to 2 points
                    CandelaValue = Math.Round(CandelaValue, 2)

                    WorkString &= CandelaValue & LumSpacing
                    If WorkString.Length >= MaxCharLength Then
                        'Trim off extra characters and write to file
                        'Replace commas with decimals
                        WorkString = WorkString.Replace(",", ".")
                        sb.AppendLine(WorkString)
                        WorkString = ""
                    End If
                Next
                If WorkString <> "" Then
                    'save remaing candela values in string
                    WorkString = WorkString.Replace(",", ".")
                    sb.AppendLine(WorkString)
                    WorkString = ""
                End If
            Next
        End If

        Return sb.ToString


    End Function


    ''' <summary>
    ''' Any value sent through here loses culture-specific decimal commas, as in the angle and
    ''' candela rows.
    ''' </summary>
    Private Function cString(ByVal number As Single) As String
        'Converts to a string and replaces commas with periods
        Return CStr(number).Replace(",", ".")
    End Function

    Public Function BuildFile_LDT() As String
        Dim LDToutput As String
        Dim NumLampsReported As Integer = CInt(dc.NumOfLamps)
        Dim TotalLampRatedLumens As Single
        Dim LuminaireName As String
        Dim edt As clsFileEulumdat

        'get lamp lumens total
        TotalLampRatedLumens = dc.LampRatedLU * dc.NumOfLamps

        'Use lumcat if available for LDT FileBuild name
        Dim EulumdatFileName As String = ""
        ' Without a source filename, the LDT name comes from LUMCAT.
        If dc.Filename = "" Then
            EulumdatFileName = dc.KeyWords.LUMCAT & ".LDT"
        Else
            EulumdatFileName = Path.GetFileNameWithoutExtension(dc.Filename) & ".LDT"
        End If

        If dc.IsAbsolutePhotometry = True Then
            NumLampsReported = "-" & NumLampsReported
            ' For absolute photometry the lamp lumens field carries the zonal lumen total instead
            ' of rated lumens times lamp count.
            TotalLampRatedLumens = dc.C.LumenZoneTotal
        End If

        ' Share of zonal lumens going down, in percent. For example, 800 of 1000 gives 80.
        Dim UpPercent As Single = 100 * (dc.C.LumensDown / dc.C.LumenZoneTotal)

        'write test header data

        'Luminaire DimenstsionData
        Dim LuminaireLength As Single = Math.Abs(dc.LuminousLength)
        Dim LuminaireWidth As Single = Math.Abs(dc.LuminousWidth)
        Dim LuminaireHeight As Single = Math.Abs(dc.LuminousHeight)
        ' Converts feet to millimetres. For example, 2 ft / 3.28084 * 1000 gives 609.6. Math.Abs
        ' above turns negative inputs into positive sizes.
        LuminaireLength = Math.Round(((LuminaireLength / 3.28084) * 1000), 2)
        LuminaireWidth = Math.Round(((LuminaireWidth / 3.28084) * 1000), 2)
        LuminaireHeight = Math.Round(((LuminaireHeight / 3.28084) * 1000), 2)

        Dim EUL_U_Width As Single
        Dim EUL_U_Length As Single
        Dim EUL_U_Height1 As Single
        Dim EUL_U_Height2 As Single
        Dim EUL_U_Height3 As Single
        Dim EUL_U_Height4 As Single

        ' With a negative luminous width, the width value goes into the first slot and 0 into the
        ' second. Otherwise length goes into EUL_U_Width and width into EUL_U_Length, and they are
        ' written in that order.
        If dc.LuminousWidth < 0 Then
            'invalue value has been entered in photometric info
            EUL_U_Width = Math.Abs(LuminaireWidth)
            EUL_U_Length = 0
            EUL_U_Height1 = LuminaireHeight
            EUL_U_Height2 = LuminaireHeight
            EUL_U_Height3 = LuminaireHeight
            EUL_U_Height4 = LuminaireHeight
        Else
            EUL_U_Width = LuminaireLength
            EUL_U_Length = LuminaireWidth
            EUL_U_Height1 = LuminaireHeight
            EUL_U_Height2 = LuminaireHeight
            EUL_U_Height3 = LuminaireHeight
            EUL_U_Height4 = LuminaireHeight
        End If

        Dim PhyWidth As Single
        Dim PhyLength As Single
        Dim PhyHeight As Single

        PhyLength = dc.PhysicalLength
        PhyWidth = dc.PhysicalWidth
        PhyHeight = dc.PhysicalHeight

        'if these dims are not input then convert luminaire data and copy as default
        'physical dims should be in feet but entered as metric, so convert back to feet.
        If PhyWidth <= 0 Then
            PhyLength = Math.Round(((PhyLength / 3.28084) * 1000), 2)
            PhyWidth = 0
            PhyHeight = Math.Round(((PhyHeight / 3.28084) * 1000), 2)
        Else
            'for C planes convert physical ft or in to mm
            PhyLength = Math.Round(((PhyLength / 3.28084) * 1000), 2)
            PhyWidth = Math.Round(((PhyWidth / 3.28084) * 1000), 2)
            PhyHeight = Math.Round(((PhyHeight / 3.28084) * 1000), 2)
        End If

        ' Runs after the conversion, so the luminous values copied in are already in millimetres.
        ' It applies only when all three physical inputs are exactly zero.
        If dc.PhysicalLength = 0 And dc.PhysicalWidth = 0 And dc.PhysicalHeight = 0 Then
            PhyLength = LuminaireLength
            PhyWidth = LuminaireWidth
            PhyHeight = LuminaireHeight
        End If

        'check for negative values
        If dc.PhysicalWidth < 0 Then
            ' A negative physical width is always written as 0, even though Math.Abs is applied at
            ' output.
            PhyWidth = 0
        End If

        Dim HorzScatterAngle As Single = 0
        Dim LastHorzScatterAngle As Single = 0
        Dim HorzInterval As Single = 1.0 'needs to be a single precision value like 2.5 or 1.25
        Dim VertInterval As Single = 1.0 'needs to be a single precision value like 2.5 or 1.25

        Dim ScatterAngle As Single
        ' A common step is accepted only when at least three angles exist and every gap equals the
        ' previous one, compared exactly. For example, 0, 22.5, 45, 67.5 gives 22.5. For 0, 10, 30
        ' the result is 0, and the first gap of 10 is used.
        For i As Integer = 0 To dc.C.HorizontalCount - 2
            ScatterAngle = dc.C.Horizontals(i + 1) - dc.C.Horizontals(i)
            If i > 0 Then
                'this is not the first calc so see if the following angle is the same, then use in ldt file
                If ScatterAngle = LastHorzScatterAngle Then
                    HorzScatterAngle = ScatterAngle
                Else
                    HorzScatterAngle = 0
                    Exit For
                End If
            End If
            LastHorzScatterAngle = ScatterAngle
        Next
        If HorzScatterAngle = 0 Then
            If dc.C.HorizontalCount = 1 Then
                HorzInterval = 1
            Else
                HorzInterval = dc.C.Horizontals(1) - dc.C.Horizontals(0)
            End If
        Else
            HorzInterval = HorzScatterAngle
        End If

        'get the vertical scatter angle
        Dim VertScatterAngle As Single = 0
        Dim LastVertScatterAngle As Single = 0
        For i As Integer = 0 To dc.C.VerticalCount - 2
            ScatterAngle = dc.C.Verticals(i + 1) - dc.C.Verticals(i)
            If i > 0 Then
                'this is not the first calc so see if the following angle is the same, then use in ldt file
                If ScatterAngle = LastVertScatterAngle Then
                    VertScatterAngle = ScatterAngle
                Else
                    VertScatterAngle = 0
                    Exit For
                End If
            End If
            LastVertScatterAngle = ScatterAngle
        Next
        If VertScatterAngle = 0 Then
            ' This reads Verticals(1) even when VerticalCount is 1, because the single-angle case
            ' is handled only for horizontals.
            VertInterval = dc.C.Verticals(1) - dc.C.Verticals(0)
        Else
            VertInterval = VertScatterAngle
        End If

        Dim Symmetry As Integer = 3
        Dim PlaneCode As Integer = 4
        Dim NumOfCs As Integer = dc.C.HorizontalCount

        'Find out if luminaire is symmetrical and if so what type
        '------------------------------------------------------------------------
        If dc.C.HorizontalCount = 1 Then
            PlaneCode = 1 'the first plane has been measured with no defined symmetry
            Symmetry = 1  'no symmetry
            'change the number of C planes to 24 so an LDT file can be created for this file type
            NumOfCs = 24
            HorzScatterAngle = 15
            HorzInterval = 15
        ElseIf dc.C.Quadrants(0) And dc.C.Quadrants(1) And dc.C.Quadrants(2) And dc.C.Quadrants(3) Then
            'All quadrants with data therefore no Le is = Lw
            PlaneCode = 0 'the first plane has been measured with an C0-C180 symmetry
            Symmetry = 3
        ElseIf dc.C.Quadrants(0) And dc.C.Quadrants(1) And Not dc.C.Quadrants(2) And Not dc.C.Quadrants(3) Then
            Dim WebTransform As New WebTransorms(dc)
            WebTransform.CreateFullSphereOfData(False)
            PlaneCode = 0 'the first plane has been measured with an C0-C180 symmetry
            Symmetry = 3
            ' Read again after the call, so the count is the one left after
            ' CreateFullSphereOfData.
            NumOfCs = dc.C.HorizontalCount
        ElseIf dc.C.Quadrants(0) And Not dc.C.Quadrants(1) And Not dc.C.Quadrants(2) And Not dc.C.Quadrants(3) Then
            PlaneCode = 4 'the first plane has been measured with no defined symmetry
            Symmetry = 2 'create full sphere
            ' One quadrant from 0 to 90 is expanded to the full circle, sharing the 90 plane. For
            ' example, 7 planes at a 15-degree step give (7 - 1) * 4 = 24.
            NumOfCs = (NumOfCs - 1) * 4
        End If

        edt = New clsFileEulumdat(dc)

        ' Only PlaneCode 0 rotates the data. The other cases leave it unchanged.
        Select Case PlaneCode
            Case 0
                edt.RotateTypeC(-270)
            Case 1

            Case 2

            Case 3

            Case 4

        End Select

        'find kelvin term and strip out only numeric values, no need for '_KTEMP0 on beginning
        'DesignLight output should have _KTEMP0 in luminaire catelog
        'assume that NO_CCT and NO_CRI have been make NO_CCT NO_CRI or Value does not matter
        Dim CCT As String = dc.GetMiscKeyword("_CCT")
        Dim CRI As String = dc.GetMiscKeyword("_CRI")

        'create string builder objects for use in SectionB and SectionC
        '---------------------------------------------------------------------------------------------
        Dim sbLuminaireData As New System.Text.StringBuilder
        Dim Lumens As Single

        'Start writing header information to luminaire data---------------------------------------
        sbLuminaireData.AppendLine(dc.KeyWords.MANUFAC)

        sbLuminaireData.AppendLine(CStr(Symmetry))
        sbLuminaireData.AppendLine(CStr(PlaneCode))
        sbLuminaireData.AppendLine(CStr(NumOfCs))
        sbLuminaireData.AppendLine(cString(HorzInterval))
        sbLuminaireData.AppendLine(CStr(dc.C.VerticalCount))
        sbLuminaireData.AppendLine(cString(VertInterval))
        sbLuminaireData.AppendLine(dc.KeyWords.TEST)
        LuminaireName = TrimChars(dc.KeyWords.LUMINAIRE) 'use luminaire field for what eulumdat calls name
        sbLuminaireData.AppendLine(LuminaireName)

        'keep luminaire catlog code for IESNA call catalog, so to be helpful send lumcat in the luminaires field
        sbLuminaireData.AppendLine(TrimChars(dc.KeyWords.LUMCAT))

        'Append FileBuild name at the end of catalog field
        sbLuminaireData.AppendLine(EulumdatFileName)
        sbLuminaireData.AppendLine(dc.KeyWords.TESTDATE)

        sbLuminaireData.AppendLine(cString(Math.Abs(PhyLength)))
        sbLuminaireData.AppendLine(cString(Math.Abs(PhyWidth)))
        sbLuminaireData.AppendLine(cString(Math.Abs(PhyHeight)))

        'put in dimensional data
        sbLuminaireData.AppendLine(cString(EUL_U_Width))
        sbLuminaireData.AppendLine(cString(EUL_U_Length))
        sbLuminaireData.AppendLine(cString(EUL_U_Height1))
        sbLuminaireData.AppendLine(cString(EUL_U_Height2))
        sbLuminaireData.AppendLine(cString(EUL_U_Height3))
        sbLuminaireData.AppendLine(cString(EUL_U_Height4))

        ' CInt rounds to the nearest integer, with ties to even: 80.5 becomes 80. A zero
        ' LumenZoneTotal makes the ratio NaN or Infinity, and CInt then throws OverflowException.
        sbLuminaireData.AppendLine(CStr(CInt(UpPercent)))
        sbLuminaireData.AppendLine(CStr(CInt(dc.C.EfficiencyTotal)))
        sbLuminaireData.AppendLine("1")

        'append lamp count, lamp catalog para, total lamp lumens, CCT, CRI, lamp wattage
        'The Direct-Ratio FileBuild signatures are calc'd from the lamp catalog code
        '-------------------------------------------------------------------------------------------
        sbLuminaireData.AppendLine("0")
        sbLuminaireData.AppendLine("1")
        sbLuminaireData.AppendLine(CStr(NumLampsReported))
        sbLuminaireData.AppendLine(TrimChars(dc.KeyWords.LAMPCAT))
        sbLuminaireData.AppendLine(cString(TotalLampRatedLumens))
        sbLuminaireData.AppendLine(CCT)
        sbLuminaireData.AppendLine(CRI)
        sbLuminaireData.AppendLine(cString(dc.InputWattage))

        ' The ten direct ratio values are always written as 1.00.
        For i As Integer = 0 To 9
            sbLuminaireData.AppendLine("1.00")
        Next

        'create horizontals
        '----------------------------------------------------------------------------
        Dim FindVal As Single
        ' With uneven spacing, the stored angles are written first. The list is then continued
        ' to NumOfCs angles past the last angle by adding it, then its multiples, to each angle
        ' from the second onward, and only results up to 360 are kept. For example, one quadrant
        ' of 0, 30, 90 adds 120, 180, 210, 270 and 300.
        If HorzScatterAngle = 0 Then
            For i As Integer = 0 To dc.C.HorizontalCount - 1
                sbLuminaireData.AppendLine(cString(dc.C.Horizontals(i)))
            Next

            'create full spehere
            Dim AdjCount As Integer = NumOfCs - dc.C.HorizontalCount
            Dim LastVal As Single = dc.C.Horizontals(dc.C.HorizontalCount - 1)

            For i As Integer = 0 To AdjCount - 1
                Try
                    FindVal = dc.C.Horizontals((i Mod (dc.C.HorizontalCount - 1)) + 1) + LastVal * ((i \ (dc.C.HorizontalCount - 1)) + 1)
                    If FindVal <= 360 Then
                        sbLuminaireData.AppendLine(cString(FindVal))
                    End If
                Catch ex As Exception

                End Try
            Next
        Else
            ' For example, 15 degrees gives 24 intervals. The loop writes 0 through 345, plus 360
            ' only for PlaneCode 0 or 2.
            Dim HorzIntervals As Integer = CInt(360 / HorzScatterAngle)
            Dim Cangle As Single = 0
            For i As Integer = 0 To HorzIntervals
                If Cangle = 360 Then
                    If PlaneCode = 0 Or PlaneCode = 2 Then
                        sbLuminaireData.AppendLine(cString(Cangle))
                    End If
                Else
                    sbLuminaireData.AppendLine(cString(Cangle))
                End If


                Cangle += HorzScatterAngle
            Next
        End If
        For i As Integer = 0 To dc.C.VerticalCount - 1
            sbLuminaireData.AppendLine(cString(dc.C.Verticals(i)))
        Next

        ''create candelas that must be put in by horizontlas first then down verticals
        '------------------------------------------------------------------------------
        Lumens = 0.0
        Dim CandelaMultiplier As Single = dc.CandelaMult
        If dc.FileFormatType <> Enums.FileFormatTypes.Eulumdat Then
            ' Non-Eulumdat input is scaled to candela per 1000 lamp lumens. For example, 2000 cd
            ' with 4000 lamp lumens is written as 500. Zero lamp lumens gives Infinity or NaN.
            CandelaMultiplier = dc.LampLUTotal / 1000
        End If
        For HorzCount As Integer = 0 To dc.C.HorizontalCount - 1
            For VerCount As Integer = 0 To dc.C.VerticalCount - 1
                ' The horizontal plane is the outer loop and the vertical angle is the inner loop,
                ' so all values of one C plane are written together.
                Lumens = dc.C.Candelas(VerCount, HorzCount) / CandelaMultiplier
                Lumens = Math.Round(Lumens, 2)
                sbLuminaireData.AppendLine(cString(Lumens))
            Next
        Next

        LDToutput = sbLuminaireData.ToString

        Return LDToutput
    End Function

    ''' <summary>
    ''' Cuts text longer than 78 characters to 75 plus "...", which is 78 in total. The CR/LF
    ''' replacement runs afterwards, so each pair adds one character beyond that. Null or empty
    ''' input returns an empty string.
    ''' </summary>
    Private Function TrimChars(ByVal txt As String) As String
        Dim wstring As String = txt
        If String.IsNullOrEmpty(txt) Then Return ""
        '78 character limit, so leave 3 chars for "..." = 75
        If wstring.Length > 78 Then
            wstring = wstring.Substring(0, 75) & "..."
        End If

        'Remove CR/LF Pairs
        wstring = wstring.Replace(vbCrLf, " - ")
        Return wstring
    End Function


End Class
