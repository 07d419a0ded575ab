Imports System.IO

''Class for scanning IES files
Friend Class clsFileParse
#Region "Variables"
    Protected DC As DataClass 'Pointer to common data class
    ''Current charictor traces
    Private r, c As Integer
    Private IncNext As Short    'Working variable to hold previously parsed variable
    Private dp As Long
    Private Verts, cSlot, Hors, dps As Integer
    Private cRow As Integer
    Private rows As Integer     'Holds current row of textbox that is being parsed
    Private isFirstCAPoint As Boolean
    Private List() As String
    Private _ScaleMax As Single
    Private bUseMultFactor As Boolean
    Private m_InternalMultFactor As Single = 1
    Private m_InternalDistMult As Single = 1
    Private m_ParseComplete As Boolean = False
    Private CdIndex As Integer = 0
    Private m_ValueCapacity As Long = 0  'Upper bound on the number of values the current text can hold

#End Region
#Region "Functions"

    ''Opens photometric file from string
    Public Function OpenFile(ByVal MyFileName As String, Optional ByVal ParseComplete As Boolean = True, Optional ByVal SearchText As String = "", Optional ByVal UseMultFactor As Boolean = True) As String

        If Not System.IO.File.Exists(MyFileName) Or MyFileName = "" Then
            Throw New Exception("File '" & Path.GetFileName(MyFileName) & "' Not Found, not accessable. Cannot open file.")
        End If

        'Parse Eulumdat and OWL Files
        If MyFileName.ToUpper.EndsWith(".LDT") Or MyFileName.ToUpper.EndsWith(".ELD") Or MyFileName.ToUpper.EndsWith(".REL") Then
            Dim Eul As New clsFileEulumdat(DC)
            Return Eul.Openfile(MyFileName, ParseComplete, SearchText)
        End If

        If MyFileName.ToUpper.EndsWith(".PHO") Then
            Dim owl As New clsFileOWL(DC)
            Return owl.Openfile(MyFileName, ParseComplete, SearchText)
        End If

        'Parse IES Files
        If MyFileName.ToUpper.EndsWith(".IES") OrElse MyFileName.ToUpper.EndsWith(".SEN") OrElse MyFileName.ToUpper.EndsWith(".SKY") Then

            ''First Pass - Count number of lines
            Dim sLine As Integer
            ' The first pass only counts lines to size List.
            Dim iReader As StreamReader = System.IO.File.OpenText(MyFileName)
            ' Read file one line at a time and count lines.
            Do While iReader.Peek >= 0
                sLine += 1
                iReader.ReadLine()
            Loop
            ' Lines are stored from index 1, and index 0 is left Nothing.
            ReDim List(sLine + 1)
            iReader.Close()
            ''Second pass - Fill lines
            ''Opens a file and reads in each line one by one
            ''(more than large enough)
            Dim Reader As StreamReader = System.IO.File.OpenText(MyFileName)
            ' Read file one line at a time.
            rows = 0
            Do While Reader.Peek >= 0
                rows += 1
                List(rows) = Reader.ReadLine().Replace("�", "")
            Loop
            ''Once done with reader, destroy it
            iReader.Close()
            iReader = Nothing
            Reader.Close()
            Reader = Nothing

            DC.Filename = MyFileName
            Try
                ' If this read fails, FileString is left as it was, and parsing continues from
                ' List.
                DC.FileString = My.Computer.FileSystem.ReadAllText(MyFileName).Replace("�", "")
            Catch ex As Exception

            End Try

            Return ParseText(ParseComplete, SearchText, UseMultFactor)
        End If

        Throw New Exception("Not a valid photometric file: '" & Path.GetFileName(MyFileName) & "'. Cannot open file.")


    End Function

    Public Function OpenFileFromString(ByVal FileText As String, ByVal ParseComplete As Boolean, ByVal SearchText As String, ByVal UseMultFactor As Boolean, ByVal FileName As String) As String
        Dim sep() As String = {vbCrLf, vbLf, vbCr, Chr(10)}
        ' Empty lines are removed, so every entry is a line with text, starting at index 0.
        List = FileText.Split(sep, StringSplitOptions.RemoveEmptyEntries)

        ' rows is the last index used by the parse loop.
        rows = List.Length - 1

        DC.Filename = FileName

        DC.FileFormatType = FileFormatTypes.String
        DC.FileString = FileText
        Return ParseText(ParseComplete, SearchText, UseMultFactor)
    End Function


    ''The main parse function
    Private Function ParseText(ByVal ParseComplete As Boolean, Optional ByVal SearchText As String = "", Optional ByVal UseMultFactor As Boolean = True) As String
        ' Resets the candela counter for this parse.
        CdIndex = 0
        _ScaleMax = 0

        'Every value in the text takes at least one character, so the total
        'character count bounds how many values any count in the file can describe
        m_ValueCapacity = 0
        For Each sText As String In List
            If sText IsNot Nothing Then m_ValueCapacity += sText.Length
        Next

        bUseMultFactor = UseMultFactor
        m_ParseComplete = ParseComplete

        'Used to parse a file for specific text
        'In combination with the SearchText string,
        'It will return the line which contains the
        'searched for text to the Results() function
        Dim isSearching As Boolean
        Dim ReturnString As String

        isSearching = (SearchText <> "")
        Dim myString, PreviousKeyword As String
        PreviousKeyword = ""

        ''Initilize all variables
        isFirstCAPoint = True
        cSlot = 0
        Verts = 0
        Hors = 0
        dp = 0
        dps = 0
        IncNext = 0
        DC.TiltType = TiltTypes.None
        DC.IsAbsolutePhotometry = False
        DC.FileDir95Int = 1
        Dim sLine As Int16, x As Integer, ChangeText As String
        Dim p As Integer, Keyword As String, KeywordText As String

        'IsTILTParsed is used for scenarios where a color file is paired with the photometric file
        'in those cases, the header information is only contained in the first token
        'so the search for the TILT line would fail
        Dim IsTILTParsed As Boolean = False

        'Check Format header
        Try
            ' Lines from OpenFile start at index 1, with index 0 left Nothing. Lines from
            ' OpenFileFromString start at index 0. The Catch covers a list that has only index 0.
            myString = List(1).ToUpper()
        Catch ex As Exception
            myString = List(0).ToUpper()
        End Try
        ' A filled index 0 means the text came from OpenFileFromString, so its first line is the
        ' format header.
        If Not IsNothing(List(0)) Then
            myString = List(0).ToUpper()
        End If

        If myString.ToUpper.StartsWith("IESNA") Then
            ' FileDir95Int is -1 for the 2002 and 1995 formats and stays 1 otherwise.
            If InStr(myString, "2002") Then
                DC.FileFormatType = FileFormatTypes.Format2002
                DC.FileDir95Int = -1
            ElseIf InStr(myString, "2000") Then
                DC.FileFormatType = FileFormatTypes.Format2000
            ElseIf InStr(myString, "1995") Then
                DC.FileFormatType = FileFormatTypes.Format1995
                DC.FileDir95Int = -1
            ElseIf InStr(myString, "IESNA91") Then
                DC.FileFormatType = FileFormatTypes.Format1991
            Else    ''If its labeled as IESNA but not 86,91,95,2000, or 2002 then set it to basic 1991
                DC.FileFormatType = FileFormatTypes.Format1991
            End If
        Else    ''If its not labeled as IESNA, set it to 1986, but parse it as though it were 1991 (same as photometryWin)
            ' Text that does not start with IESNA is labelled 1986 but parsed with the same rules.
            DC.FileFormatType = FileFormatTypes.Format1986
        End If

        ''Parse File
        ''This preliminarily uses the information in the header
        ''This is the standard look for 1991 header information


        'break the original tokens into sub tokens
        'This procedure executes until the TILT value appears
        'After the TILT value appears, the manner in which the text is parsed changes
        Dim i As Integer
        For i = 0 To rows
            cRow = i

            'Switch to smaller field set parse
            ChangeText = UCase(Trim(List(i)))


            'Parse Search Text as Return Text
            If isSearching Then
                If InStr(1, List(i), SearchText) > 0 Then
                    ReturnString = Trim(List(i))
                    Return ReturnString
                End If

                'Return data within Keywords string
            ElseIf Left(Trim(List(i)), 1) = "[" Then
                ' The keyword is the text up to and including "]". A line without "]" gives an
                ' empty keyword and falls to the miscellaneous branch.
                p = InStr(List(i), "]")
                Keyword = UCase(Left(List(i), p))
                KeywordText = TrimString(Mid(List(i), p + 1, Len(List(i))))
                If Keyword = "[MANUFAC]" Then
                    DC.KeyWords.MANUFAC = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[LUMCAT]" Then
                    DC.KeyWords.LUMCAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[LUMINAIRE]" Then
                    ' Repeated LUMINAIRE lines are joined with a space.
                    If DC.KeyWords.LUMINAIRE = "" Then
                        DC.KeyWords.LUMINAIRE = KeywordText
                    Else
                        DC.KeyWords.LUMINAIRE &= " " & TrimString(KeywordText)
                    End If
                    PreviousKeyword = Keyword

                ElseIf Keyword = "[LAMPCAT]" Then
                    DC.KeyWords.LAMPCAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[LAMP]" Then
                    DC.KeyWords.LAMP = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[BALLAST]" Then
                    DC.KeyWords.BALLAST = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[BALLASTCAT]" Then
                    DC.KeyWords.BALLASTCAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[TEST]" Then
                    DC.KeyWords.TEST = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[DISTRIBUTION]" Or Keyword = "[_DISTRIBUTION]" Then
                    DC.KeyWords.DISTRIBUTION = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[MAINTCAT]" Then
                    DC.KeyWords.MAINTCAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[NEARFIELD]" Then
                    DC.KeyWords.NEARFIELD = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[COLORCONSTANT]" Then
                    DC.KeyWords.COLORCONSTANT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[LAMPPOSITION]" Then
                    DC.KeyWords.LAMPPOSITION = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[TESTDATE]" Then
                    DC.KeyWords.TESTDATE = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[DATE]" Then
                    DC.KeyWords.TESTDATE = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[TESTLAB]" Then
                    DC.KeyWords.TESTLAB = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[ISSUEDATE]" Then
                    DC.KeyWords.ISSUEDATE = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_PRODUCTID]" Then
                    DC.KeyWords.GUID = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_SCALED_TEST]" Then
                    'for some reason this keyword existed, discontinued, but may be used in legacy files
                    DC.KeyWords.SCALEDTEST = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[SEARCH]" Then
                    DC.KeyWords.SEARCH = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[FLASHAREA]" Then
                    DC.KeyWords.FLASHAREA = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[WEBLINK]" Then
                    ' A second WEBLINK goes to WEBLINK2, and any later one overwrites it. WEBLINK
                    ' and INFOLINK do not set PreviousKeyword, so a [MORE] after them extends the
                    ' keyword before them.
                    If DC.KeyWords.WEBLINK1 = "" Then
                        DC.KeyWords.WEBLINK1 = KeywordText
                    Else
                        DC.KeyWords.WEBLINK2 = KeywordText
                    End If
                ElseIf Keyword = "[_INFOLINK]" Then
                    DC.KeyWords.INFOLINK = KeywordText
                ElseIf Keyword = "[FAMILY]" Or Keyword = "[_FAMILY]" Then
                    DC.KeyWords.FAMILY = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_LER]" Then
                    DC.KeyWords.LER = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_LER_CAT]" Then
                    DC.KeyWords.LER_CAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_LER_BF]" Then
                    DC.KeyWords.LER_BF = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_LER_COST]" Then
                    DC.KeyWords.LER_COST = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_TER]" Then
                    DC.KeyWords.TER = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_TERCAT]" Then
                    DC.KeyWords.TERCAT = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[LAMPWATTAGE]" Or Keyword = "[_LAMPWATTAGE]" Or Keyword = "[_LAMP_WATTS]" Then
                    DC.KeyWords.LAMPWATTAGE = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[MOUNTING]" Then
                    DC.KeyWords.MOUNTING = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[UVC]" Or Keyword = "[_UVC]" Then
                    DC.KeyWords.UVC = KeywordText
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_INTENSITYUNITS]" Then
                    DC.IntensityUnits = FixUVCUnits(KeywordText)
                    If KeywordText.ToLower.Contains("mol") Then DC.IsPhotonUnits = True
                    DC.IsRadiometricData = True
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_RADIATIONTYPE]" Then
                    DC.IrradianceType = KeywordText
                    If KeywordText.ToLower.Contains("mol") Then DC.IsPhotonUnits = True
                    DC.IsRadiometricData = True
                    PreviousKeyword = Keyword
                ElseIf Keyword = "[_PHYSICALDIMENSIONS]" Or Keyword = "[_LUMINAIREDIMENSIONS]" Then
                    Try
                        ' Expects "length,width,height". With only two parts, length and width are
                        ' set, and the missing height raises an error that the Catch swallows.
                        Dim s As String() = KeywordText.Split(",")
                        If s.Length > 1 Then
                            DC.PhysicalLength = s(0)
                            DC.PhysicalWidth = s(1)
                            DC.PhysicalHeight = s(2)
                        End If
                    Catch ex As Exception

                    End Try

                ElseIf Keyword = "[OTHER]" Then
                    DC.KeyWords.OTHER &= KeywordText
                    PreviousKeyword = Keyword

                ElseIf Keyword = "[MORE]" Then

                    ' [MORE] with no keyword before it is kept with the miscellaneous keywords.
                    If PreviousKeyword = "" Then
                        DC.KeyWords.MISCFILEKEYWORDS &= " " & TrimString(KeywordText)

                    Else
                        ''Append continuation text to the previous keyword
101:
                        Select Case PreviousKeyword
                            Case "[MANUFAC]"
                                DC.KeyWords.MANUFAC &= " " & TrimString(KeywordText)
                            Case "[LUMCAT]"
                                DC.KeyWords.LUMCAT &= " " & TrimString(KeywordText)
                            Case "[LUMINAIRE]"
                                DC.KeyWords.LUMINAIRE &= " " & TrimString(KeywordText)
                            Case "[LAMPCAT]"
                                DC.KeyWords.LAMPCAT &= " " & TrimString(KeywordText)
                            Case "[LAMP]"
                                DC.KeyWords.LAMP &= " " & TrimString(KeywordText)
                            Case "[BALLAST]"
                                DC.KeyWords.BALLAST &= " " & TrimString(KeywordText)
                            Case "[BALLASTCAT]"
                                DC.KeyWords.BALLASTCAT &= " " & TrimString(KeywordText)
                            Case "[TEST]"
                                DC.KeyWords.TEST &= " " & TrimString(KeywordText)
                            Case "[MAINTCAT]"
                                DC.KeyWords.MAINTCAT &= " " & TrimString(KeywordText)
                            Case "[NEARFIELD]"
                                DC.KeyWords.NEARFIELD &= " " & TrimString(KeywordText)
                            Case "[TESTDATE]", "[DATE]"
                                DC.KeyWords.TESTDATE &= " " & TrimString(KeywordText)
                            Case "[TESTLAB]"
                                DC.KeyWords.TESTLAB &= " " & TrimString(KeywordText)
                            Case "[ISSUEDATE]"
                                DC.KeyWords.ISSUEDATE &= " " & TrimString(KeywordText)
                            Case "[SEARCH]"
                                DC.KeyWords.SEARCH &= " " & TrimString(KeywordText)
                            Case "[OTHER]"
                                DC.KeyWords.OTHER &= " " & TrimString(KeywordText)
                        End Select
                    End If

                Else
                    ''Unrecognized keyword lines are kept as miscellaneous keywords
                    If DC.KeyWords.MISCFILEKEYWORDS <> "" Then DC.KeyWords.MISCFILEKEYWORDS &= vbCrLf
                    ' ChangeText is trimmed and upper-cased, so unknown keywords are stored in
                    ' upper case with their bracket tag.
                    DC.KeyWords.MISCFILEKEYWORDS &= " " & TrimString(ChangeText)
                End If

            Else
                ''Get lines (excluding tilt line) if one is in file
                ChangeText = UCase(Trim(List(i)))

                If i > 1 And Not ChangeText.StartsWith("TILT=") Then
                    If PreviousKeyword <> "" Then
                        KeywordText = ChangeText
                        ' Header lines without brackets, after the first two, count as
                        ' continuation of the last keyword. Only keywords listed in the Select at
                        ' label 101 keep that text.
                        GoTo 101
                    Else
                        DC.KeyWords.OTHER &= " " & ChangeText
                    End If
                Else
                    If Left(ChangeText, 4) = "LAMP" Then DC.KeyWords.LAMP = TrimString(Right(ChangeText, Len(ChangeText) - 5))
                End If


            End If

            ''After tilt is found, proceed to parse every line
            ''Note this must run for every line as it has to check if
            ''Tilt= is ever found again
            If UCase(Left(Trim(List(i)), 5)) = "TILT=" Then
                ' Search stops at the TILT line, so only header lines are searched. Reaching it
                ' means the text was not found.
                If isSearching Then
                    Return ""
                Else
                    IsTILTParsed = True

                    ''Used to build manufacturer, LumCat, etc if not set
                    If DC.KeyWords.LUMINAIRE = "" And Not myString.StartsWith("IESNA") Then
                        DC.KeyWords.LUMINAIRE = TrimString(myString)
                    End If

                    ' INCLUDE starts at slot -4, so orientation, count, angles and factors are
                    ' read before the lamp count. Any other value except NONE is treated as a tilt
                    ' file reference, and the data starts at slot 0.
                    If List(i).ToUpper.Contains("INCLUDE") Then
                        DC.TiltType = TiltTypes.Include
                        cSlot = -4
                    ElseIf Not List(i).ToUpper.Contains("NONE") Then
                        DC.TiltType = TiltTypes.File
                        cSlot = 0
                    Else
                        DC.TiltType = TiltTypes.None
                        cSlot = 0
                    End If
                    For x = cRow + 1 To rows
                        Dim IsIncludeAddition As Boolean = False
                        ' ParseLine returns False once a partial parse has read the input wattage,
                        ' or once the candela table is full. Either way, reading lines ends here.
                        If Not ParseLine(Trim(List(x)), IsIncludeAddition) Then Exit For
                    Next
                    IsTILTParsed = True
                    Exit For
                End If
            End If


            ' FileSummaryString collects the header lines read before TILT.
            DC.FileSummaryString &= List(i) & cLine
        Next i

        If Not IsTILTParsed Then
            ' This handles text where the whole header and TILT sit on one line. Nine is the
            ' length of "TILT=NONE", so the numbers after its last occurrence are parsed. A match
            ' at position 0 is not taken.
            If List(0) IsNot Nothing AndAlso List(0).IndexOf("TILT=NONE") > 0 Then
                Dim s As Integer = List(0).LastIndexOf("TILT=NONE") + 9
                Dim myText As String = List(0).Substring(s)
                Dim IsIncludeAddition As Boolean = False

                If Not ParseLine(Trim(myText), IsIncludeAddition) Then Return ""
                IsTILTParsed = True
            End If
        End If


        ' A partial parse skips mirroring and the TILT and table checks.
        If Not ParseComplete Then Return ""

        ''Pre File Mirror 1991 C- format
        If DC.FileFormatType = FileFormatTypes.Format1991 And DC.PhotometryType = FormatTypes.TypeC Then
            Dim obWebTransorms As New WebTransorms(DC)
            obWebTransorms.MirrorCdTableFor1991()
        End If

        ''Check to see is something exploded
        If Not IsTILTParsed Then
            Err.Raise(vbObjectError, "Parse.ParseTILT", "IES parse cannot find TILT label in current file.")
        Else
            If _ScaleMax = 0 Then
                Err.Raise(vbObjectError, "Parse.ParseTILT", "File parse was unable to find or calculate CA table.")
            End If

        End If

        Return ""

    End Function

    ''Parses individual lines of text to number values
    Private Function ParseLine(ByRef cText As String, ByRef IsInclude As Boolean) As Boolean

        Dim strTemp As String = ""
        Dim strFinal As String = ""
        Dim sTest As Short
        Dim q As Short
        Dim sValue As Single
        Dim strChar As String = ""

        For q = 1 To Len(cText)
            strChar = Mid(cText, q, 1)
            strFinal &= strChar
            ' Space, comma, tab and carriage return end a token. The delimiter was appended to
            ' strFinal above and is cut off here.
            If strChar = " " OrElse strChar = "," OrElse strChar = vbTab OrElse strChar = "� " OrElse strChar = Chr(13) Then
                ''Convert value to singles
                strFinal = Trim(Mid(strFinal, 1, (Len(strFinal) - 1)))
                If strFinal.Trim() <> "" Then
                    Try
                        ' A leading "." gets a "0" prefix before conversion, so ".5" becomes
                        ' "0.5".
                        If strFinal.StartsWith(".") Then strFinal = "0" & strFinal
                        sValue = GetSingleFromString(strFinal)
                        ''Parse number values for the information associated with it
                        If Not SelectVar(sValue) Then Return False

                        ''Catches malformed increments
                    Catch ExceptionInstance As Exception
                        ' The error names the token that failed to convert.
                        Err.Raise(vbObjectError, "FileParse.ParseLine", "A non-numeric value '" & strFinal & "' was detected following the TILT line.")
                    End Try
                    sTest = sTest + 1

                End If

                strFinal = ""
            End If

        Next
        ''Final Numerical Parse
        If Not String.IsNullOrEmpty(strFinal.Trim()) AndAlso strFinal <> " " Then
            If strFinal.StartsWith(".") Then strFinal = "0" & strFinal
            Try
                If Not SelectVar(GetSingleFromString(strFinal)) Then Return False
            Catch ex As Exception
                Err.Raise(vbObjectError, "FileParse.ParseLine", "A non-numeric value '" & strFinal & "' was detected following the TILT line.")
            End Try

            sTest = sTest + 1
        End If
        Return True
    End Function

    Public Function GetSingleFromString(ByVal value As String) As Single
        Dim result As Single = 0.0

        ' Try parsing in US english
        If Single.TryParse(value, Globalization.NumberStyles.Float, modGlobal.USEnglish, result) Then
            Return result
        End If
        ' Then strip control characters and try in the current culture
        value = Text.RegularExpressions.Regex.Replace(value, "\p{C}+", String.Empty)

        Try
            Return CSng(value)
        Catch ex As Exception
            value = value.Trim()
            Try
                Return CSng(value)
            Catch ex2 As Exception
                Return CSng(value.Replace("?", ""))
            End Try
        End Try
    End Function

    ''' <summary>
    ''' For a weird, barely know reason, certain engineering manufacurers decided to copy and past text for ASCII units
    ''' without consulting something like notepad or a character set UTF8 table. This strips out the weird text and replaces
    ''' it with a '² or µ character. Without copy and pasting weird symbols into a form, maybe this will work
    ''' </summary>
    ''' <param name="unit"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FixUVCUnits(unit As String) As String
        unit = unit.Replace("??M", "µM")
        unit = unit.Replace("??W", "µW")
        unit = unit.Replace("/m??", "/m²")
        unit = unit.Replace("/cm??", "/cm²")
        unit = unit.Replace("sr??", "sr²")
        ' Every "2" in the text becomes "²", so "W/m2" becomes "W/m²".
        Return unit.Replace("uM", "µM").Replace("uW", "µW").Replace("2", "²")
    End Function

    ''Selects the variable to be parsed for the given text line
    Private Function SelectVar(ByRef sValue As Single) As Boolean

        Dim sType As String   'Distance type (either Metric or Standard)

        ' cSlot follows the IES field order after TILT: 0 lamps, 1 lumens per lamp, 2 multiplier,
        ' 3 and 4 angle counts, 5 photometric type, 6 units, 7 to 9 dimensions, 10 ballast factor,
        ' 12 input watts, 13 to 15 the lists. Slot 11 has no case, so that value is skipped.
        ' Negative slots are used only for included tilt data.
        Select Case cSlot
            Case -4
                DC.TiltOrientate = Trim(sValue)
                DC.FileSummaryString &= "FILE: TILT IS INCLUDED IN THE FILE"
                DC.FileSummaryString &= "FILE: TILT ORIENTATION: " & sValue & cLine

            Case -3
                DC.TiltAngNum = Trim(sValue)
                If CLng(DC.TiltAngNum) > m_ValueCapacity Then
                    Err.Raise(vbObjectError, "FileParse.SelectVar", "The number of tilt angles (" & sValue & ") exceeds the data contained in the file.")
                End If
                DC.FileSummaryString &= "FILE: # OF TILT ANGLES: " & sValue & cLine
                ' ReDim(n) gives indexes 0 to n, one more than the number of tilt angles.
                ReDim DC.TiltAngles(DC.TiltAngNum)
                ReDim DC.TiltMultFactors(DC.TiltAngNum)

                'Next 2 Cases are defined above so that they iterate through every value following them
            Case -2
                ' In both tilt list slots the decrement cancels the increment at the end of the
                ' method, so cSlot stays put until IncNext reaches TiltAngNum - 1. With 3 tilt
                ' angles, indexes 0, 1 and 2 fill, then slot -1 resets IncNext to 0 and fills the
                ' factors the same way.
                If IncNext <> DC.TiltAngNum - 1 Then cSlot -= 1
                If IncNext = DC.TiltAngNum Then IncNext = 0
                DC.TiltAngles(IncNext) = sValue
                IncNext += 1

            Case -1
                If IncNext = DC.TiltAngNum Then IncNext = 0
                If IncNext <> DC.TiltAngNum - 1 Then cSlot -= 1
                DC.TiltMultFactors(IncNext) = sValue
                IncNext += 1

            Case 0
                DC.NumOfLamps = sValue

            Case 1
                DC.LampRatedLU = sValue
                ' A lumen value of -1 marks absolute photometry. Rated lumens are then stored as
                ' 0, and LampLUTotal is not computed.
                If sValue = -1 Then
                    DC.FileSummaryString &= cLine & "FILE: CREATED USING ABSOLUTE PHOTOMETRY" & cLine
                    DC.IsAbsolutePhotometry = True
                    DC.LampRatedLU = 0
                Else
                    ' Example: 2 lamps at 3000 lumens give 6000.
                    DC.LampLUTotal = DC.LampRatedLU * DC.NumOfLamps
                End If

            Case 2
                DC.CandelaMult = sValue

                ' When the multiplier is turned off, it is still stored in DC, but candela values
                ' are kept unscaled.
                If bUseMultFactor Then
                    m_InternalMultFactor = DC.CandelaMult
                Else
                    m_InternalMultFactor = 1
                End If

                DC.FileSummaryString &= "FILE: " & DC.Report.CandelaText.ToUpper & " MULTIPLIER: " & sValue & cLine

            Case 3
                DC.lVertNum = sValue
                ' The count is checked before ReDim, so a huge count in a small file raises an
                ' error instead of allocating the array.
                If CLng(DC.lVertNum) > m_ValueCapacity Then
                    Err.Raise(vbObjectError, "FileParse.SelectVar", "The number of vertical angles (" & sValue & ") exceeds the data contained in the file.")
                End If
                ReDim DC.lVertA(DC.lVertNum)

            Case 4
                c = 0
                r = 0
                DC.lHorNum = sValue
                ' The product is taken in Long so that two large counts cannot overflow Integer.
                ' For example, 181 vertical by 73 horizontal angles needs 13213 values, so the
                ' text must hold at least 13213 characters.
                If CLng(DC.lHorNum) > m_ValueCapacity OrElse CLng(DC.lVertNum) * CLng(DC.lHorNum) > m_ValueCapacity Then
                    Err.Raise(vbObjectError, "FileParse.SelectVar", "The number of horizontal angles (" & sValue & ") exceeds the data contained in the file.")
                End If
                ReDim DC.lhorA(DC.lHorNum)
                Dim cd As Long = DC.lVertNum * DC.lHorNum
                dp = DC.lVertNum * DC.lHorNum
                DC.FileSummaryString &= "FILE: VERTICAL ANGLES: " & DC.lVertNum & ", HORIZONTAL ANGLES: " & DC.lHorNum & cLine

            Case 5
                If sValue = 1 Then
                    DC.PhotometryTypeStr = "C" : DC.PhotometryType = FormatTypes.TypeC
                ElseIf sValue = 2 Then
                    DC.PhotometryTypeStr = "B" : DC.PhotometryType = FormatTypes.TypeB
                Else
                    DC.PhotometryTypeStr = "A" : DC.PhotometryType = FormatTypes.TypeC
                End If
                DC.FileSummaryString &= "FILE: COORDINATE SYSTEM: TYPE " & DC.PhotometryTypeStr & cLine

            Case 6
                DC.UOM = sValue
                If DC.UOM = DistanceTypes.Feet Then
                    sType = "STANDARD"
                    m_InternalDistMult = 1
                Else
                    sType = "METRIC"
                    ' Metric dimensions are converted at 3.28084 feet per metre, so 0.5 m becomes
                    ' about 1.64 ft in slots 7 to 9. Slot 6 must be read before these slots.
                    m_InternalDistMult = 3.28084
                End If
                DC.FileSummaryString &= "FILE: UNIT OF MEASURE: " & sType & cLine

            Case 7
                DC.LuminousWidth = sValue * m_InternalDistMult

            Case 8
                DC.LuminousLength = sValue * m_InternalDistMult

            Case 9
                DC.LuminousHeight = sValue * m_InternalDistMult

            Case 10
                DC.BallastFactor = sValue
                DC.FileSummaryString &= "FILE: BALLAST FACTOR: " & Math.Round(sValue, 1) & cLine

                'At this point in the file a value holding realtive photometric values for
                'an unfavorable mounting angle is found (currently uneeded).
            Case 12
                DC.InputWattage = sValue
                ' A partial parse stops after the input wattage, before the angle lists and the
                ' table.
                If Not m_ParseComplete Then Return False

            Case 13
                DC.lVertA(Verts) = sValue
                Verts += 1
                ' Returning before the cSlot increment keeps every following value in this slot
                ' until lVertNum angles are read.
                If Verts <> DC.lVertNum Then Return True

            Case 14
                DC.lhorA(Hors) = sValue
                Hors += 1
                If Hors <> DC.lHorNum Then Return True

            Case 15
                ' The first candela value allocates and zeroes the table, using the counts read in
                ' slots 3 and 4.
                If isFirstCAPoint Then CalcCAArray()

                'Process CD table as it is parsed
                CdIndex += 1

                ' The table is filled column by column. With 3 vertical angles, values 1 to 3 go
                ' to column 0, and the 4th goes to (0, 1).
                If r > DC.lVertNum - 1 Then
                    r = 0
                    c += 1
                End If

                ' _ScaleMax tracks the raw value before the multiplier. If no value above zero is
                ' ever read, ParseText raises the "CA table" error.
                If sValue > _ScaleMax Then _ScaleMax = sValue

                DC.lData(r, c) = sValue * m_InternalMultFactor

                r += 1
                dps += 1

                'Stop once the whole candela table has been read
                If CdIndex = DC.lVertNum * DC.lHorNum Then
                    Return False
                End If

                If dps <> dp Then
                    Return True
                End If

        End Select
        cSlot = cSlot + 1
        Return True

    End Function

    ''Calculate the CA array
    Private Sub CalcCAArray()

        ' The bounds are counts, so the array has one spare row and column beyond the indexes the
        ' table uses.
        ReDim DC.lData(DC.lVertNum, DC.lHorNum)
        ''Sets each point in the CD array to 0
        Dim x, y As Int16
        For y = 0 To (DC.lHorNum - 1)
            For x = 0 To DC.lVertNum - 1
                DC.lData(x, y) = 0
            Next
        Next

        isFirstCAPoint = False
    End Sub

    ''Removes trailing spaces from lamps lines
    Private Function TrimString(ByVal str As String) As String
        ' Trim removes both leading and trailing spaces.
        Return Trim(str)
    End Function

    Public Sub New(Data As DataClass)
        DC = Data
    End Sub

    Public Shared Function ReadFileAsUtf8(original As String) As String
        '' https://stackoverflow.com/a/18345582
        Dim DefaultEncoding = System.Text.Encoding.Default
        ' Characters the default code page cannot represent come back as substitute characters in
        ' the result.
        Dim ByteArray As Byte() = DefaultEncoding.GetBytes(original)
        Dim utf8Bytes As Byte() = System.Text.Encoding.Convert(DefaultEncoding, System.Text.Encoding.UTF8, ByteArray)
        Return System.Text.Encoding.UTF8.GetString(utf8Bytes)
    End Function

#End Region

End Class
