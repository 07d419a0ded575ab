Option Explicit On
Imports System.IO
''' <summary>
''' Reads IES-style photometric text into the shared DataClass. Keyword lines come first. Everything
''' after the TILT line is a stream of numbers, and SelectVar routes each one by the position
''' counter cSlot.
''' </summary>
Friend Class clsFileParse
    Protected DC As DataClass

    ''' <summary>
    ''' Candela table cursor used only by SelectVar. r is the vertical index and c the horizontal
    ''' column. ParseText and OpenFile declare their own local c, which hides this one.
    ''' </summary>
    Private r, c As Integer
    Private IncNext As Short
    ''' <summary>
    ''' Expected candela value count, set in slot 4 to vertical count times horizontal count. For
    ''' example, 37 verticals and 5 horizontals give 185.
    ''' </summary>
    Private dp As Long 'count size of total variables
    Private Verts As Integer 'count verticals - there must be {VertNum} of them
    Private cSlot As Integer ' internal ste index slot for file data
    Private Hors As Integer 'count horizontals - there must be {HorNum} of them
    Private dps As Integer ' smaller total variables retest
    Private cRow As Integer
    Private rows As Integer
    Private isFirstCAPoint As Boolean
    Private List() As String
    Private _ScaleMax As Single
    Private bUseMultFactor As Boolean
    ''' <summary>
    ''' Factor applied to every stored candela value. It stays 1 unless slot 2 supplies a multiplier
    ''' and UseMultFactor is True.
    ''' </summary>
    Private m_InternalMultFactor As Single = 1
    ''' <summary>
    ''' Stays 1 for feet. For any other unit it becomes feet per metre, so luminous dimensions are
    ''' always stored in feet.
    ''' </summary>
    Private m_InternalDistMult As Single = 1
    Private m_ParseComplete As Boolean = False
    Private CdIndex As Integer = 0
    Public Function OpenFile(ByVal MyFileName As String, _
                            Optional ByVal ParseComplete As Boolean = True, _
                            Optional ByVal SearchText As String = "", _
                            Optional ByVal UseMultFactor As Boolean = True) As String
        '--------------------------------------------------
        'Purpose: Initiates object for data parsing.
        'Called: Parse.openFiles
        'Inputs: {MyFileName} file to be parsed; {ParseComplete} false= parse only basic data, not complete CA set;
        '  Searching happens line by line, and returns the field (actually all the data in the next line.
        '  {SearchText}=field to search for; {UseMultFactor} false=Don't apply multiplier to CA data.
        'Outputs: Returns DataCollection object with all data, and DataMisc object with data parsed from TM-12 format.
        '   Returns zero length String="" if parse was successful;
        '   Returns error message from any tilt line processing errors.
        '--------------------------------------------------
        Dim c As Short
        ' An empty name fails here as well, because File.Exists returns False for it.
        If Not System.IO.File.Exists(MyFileName) Or MyFileName = "" Then
            Throw New System.Exception("File '" & System.IO.Path.GetFileName(MyFileName) & "' Not Found, not accessable. Cannot open file.")
        End If

        'Open pho file
        If MyFileName.ToUpper.EndsWith(".LDT") Or MyFileName.ToUpper.EndsWith(".ELD") Or MyFileName.ToUpper.EndsWith(".REL") Then '20070610 ELD files from LightMaster
            ' These extensions go to their own readers and return at once. None of the IES parsing
            ' below runs for them.
            Dim FpF As New clsFileEulumdat(DC)
            OpenFile = FpF.Openfile(MyFileName, ParseComplete, SearchText)
            FpF = Nothing
            Exit Function
        ElseIf MyFileName.ToUpper.EndsWith(".PHO") Then
            Dim FpF As New clsFileOWL(DC)
            OpenFile = FpF.Openfile(MyFileName, ParseComplete, SearchText)
            FpF = Nothing
            Exit Function
        ElseIf MyFileName.ToUpper.EndsWith(".IES") = False And MyFileName.ToUpper.EndsWith(".SEN") = False And MyFileName.ToUpper.EndsWith(".SKY") = False Then
            ' Only .IES, .SEN and .SKY files get past this point to the parser in this class.
            Throw New System.Exception("Not a valid photometric file: '" & System.IO.Path.GetFileName(MyFileName) & "'. Cannot open file.")
        End If

        ' The first pass only counts lines, so List can be sized before the second pass fills it.
        Dim streamNumOfLines As System.IO.StreamReader = System.IO.File.OpenText(MyFileName)
        While streamNumOfLines.Peek >= 0
            c = CShort(c + 1)
            streamNumOfLines.ReadLine()
        End While
        ' Lines are stored from index 1 up. Index 0 stays Nothing on this path, and ParseText
        ' relies on that to locate the first line.
        ReDim List(c + 1)
        streamNumOfLines.Close()

        Dim streamLines As System.IO.StreamReader = System.IO.File.OpenText(MyFileName)
        rows = 0
        While streamLines.Peek >= 0
            rows += 1
            ' This character is removed from every line before parsing. The same removal is
            ' applied to FileString.
            List(rows) = streamLines.ReadLine.Replace("Ż", "")
        End While
        streamNumOfLines.Close()
        streamNumOfLines = Nothing
        streamLines.Close()
        streamLines = Nothing

        DC.Filename = MyFileName
        Try
            ' A failed read leaves FileString as it was. Parsing continues from List either way.
            DC.FileString = My.Computer.FileSystem.ReadAllText(MyFileName).Replace("Ż", "")
        Catch ex As Exception
        End Try
        OpenFile = ParseText(ParseComplete, SearchText, UseMultFactor)
        Return OpenFile
    End Function
    ''' <summary>
    ''' Parses text already in memory. The first line sits at List(0) here, not at List(1) as in
    ''' OpenFile.
    ''' </summary>
    Public Function OpenFileFromString(ByVal FileText As String, ByVal ParseComplete As Boolean, ByVal SearchText As String, ByVal UseMultFactor As Boolean, ByVal FileName As String) As String
        List = Split(FileText, vbCrLf)
        ' A single element after the CRLF split means the text uses bare LF line endings.
        If List.Length = 1 Then
            List = Split(FileText, vbLf)
        End If
        ' The last index, so the For loop in ParseText covers every line.
        rows = List.Length - 1
        DC.Filename = FileName
        DC.FileFormatType = Enums.FileFormatTypes.String
        DC.FileString = FileText
        OpenFileFromString = ParseText(ParseComplete, SearchText, UseMultFactor)
        Return OpenFileFromString
    End Function
    ''' <summary>
    ''' Returns the matched line in search mode. In every other case it returns "". Structural
    ''' problems are raised through Err.Raise after a complete parse.
    ''' </summary>
    Private Function ParseText(ByVal ParseComplete As Boolean, Optional ByVal SearchText As String = "", Optional ByVal UseMultFactor As Boolean = True) As String
        Dim blnRef As Boolean
        Dim TLText As String
        ' The per-file counters are reset here, so a DataClass can be reloaded through the same
        ' parser.
        CdIndex = 0
        _ScaleMax = 0
        bUseMultFactor = UseMultFactor
        m_ParseComplete = ParseComplete
        Dim blnSearchValue As Boolean = SearchText <> ""

        Dim FirstLine As String
        Dim Section As String = ""
        Dim t As Integer
        Dim c As Short
        Dim HoldString As String ' variable for checking autofill data

        'Variables needed for ParseLine Call
        isFirstCAPoint = True
        ' Starts at 0 (lamp count) unless a TILT=INCLUDE line moves it to -4 so the tilt block is
        ' read first.
        cSlot = 0 'keeps track of position in data stream in key words that recognizes what Data field is being read
        Verts = 0
        Hors = 0
        dp = 0
        dps = 0
        IncNext = 0
        DC.TiltType = Enums.TiltTypes.None 'file comes with NO tilt angle data
        DC.IsAbsolutePhotometry = False 'true then load absolute data
        DC.FileDir95Int = 1
        Try
            ' List(1) is the first line when reading from a file. List(0) holds the first line
            ' when reading from a string.
            FirstLine = List(1).ToUpper
        Catch ex As Exception
            FirstLine = List(0).ToUpper
        End Try

        ' Overrides the value above only on the string path. On the file path List(0) is Nothing.
        If Not (IsNothing(List(0))) Then FirstLine = List(0).ToUpper
        ' A 2002 or 1995 marker sets FileDir95Int to -1, while every other format leaves it at 1.
        ' An IESNA header with no year counts as 1991, and a file with no IESNA header counts as 1986.
        If FirstLine.ToUpper.StartsWith("IESNA") Then
            If InStr(FirstLine, "2002") <> 0 Then
                DC.FileFormatType = Enums.FileFormatTypes.Format2002
                DC.FileDir95Int = -1
            ElseIf InStr(FirstLine, "2000") <> 0 Then
                DC.FileFormatType = Enums.FileFormatTypes.Format2000
            ElseIf InStr(FirstLine, "1995") <> 0 Then
                DC.FileFormatType = Enums.FileFormatTypes.Format1995
                DC.FileDir95Int = -1
            ElseIf InStr(FirstLine, "IESNA91") <> 0 Then
                DC.FileFormatType = Enums.FileFormatTypes.Format1991
            Else
                DC.FileFormatType = Enums.FileFormatTypes.Format1991
            End If
        Else
            DC.FileFormatType = Enums.FileFormatTypes.Format1986
        End If

        'step through each line of the file
        For c = 0 To CShort(rows)
            ' Line index of the TILT line, taken once the loop reaches it. The numeric stream
            ' begins at cRow + 1.
            cRow = c
            Dim s As String = UCase(Trim(List(c)))

            ' Search mode returns the first line containing SearchText, or "" once the TILT line
            ' is reached. No data is loaded into DC in this mode.
            If blnSearchValue Then '--------------------- SEARCH FUNCTION -----------------------so far JUST SEARCHES WHOLE LINE FOR A TEXT STRING
                If InStr(1, List(c), SearchText) > 0 Then
                    Return Trim(List(c)) 'and return the whole line value
                End If
            Else '--------------------- NORMAL FILE READ ---------------

                ' Bracketed keyword line. TLText is the uppercased tag including "]", and
                ' HoldString is the trimmed text after it.
                If Left(Trim(List(c)), 1) = "[" Then
                    t = InStr(List(c), "]")
                    TLText = UCase(Left(List(c), t))
                    HoldString = TrimString(Mid(List(c), t + 1, Len(List(c))))
                    If TLText = "[MANUFAC]" Then   '2 added manufac field = manufacturer name
                        DC.KeyWords.MANUFAC = HoldString
                        Section = TLText
                    ElseIf TLText = "[LUMCAT]" Then   '4 added lumcat field
                        DC.KeyWords.LUMCAT = HoldString
                        Section = TLText
                    ElseIf TLText = "[LUMINAIRE]" Then
                        ' Repeated [LUMINAIRE] lines are joined with a space rather than replaced.
                        If DC.KeyWords.LUMINAIRE = "" Then
                            DC.KeyWords.LUMINAIRE = HoldString
                        Else
                            DC.KeyWords.LUMINAIRE = DC.KeyWords.LUMINAIRE & " " & TrimString(HoldString)
                        End If
                        Section = TLText
                    ElseIf TLText = "[LAMPCAT]" Then   'lamp catalog field
                        DC.KeyWords.LAMPCAT = HoldString
                        Section = TLText
                    ElseIf TLText = "[LAMP]" Then   '11 added lamp field = lamp type
                        DC.KeyWords.LAMP = HoldString
                        Section = TLText
                    ElseIf TLText = "[BALLAST]" Then   '5 added ballast field = ballast type
                        DC.KeyWords.BALLAST = HoldString
                        Section = TLText
                    ElseIf TLText = "[BALLASTCAT]" Then   'ballast catalog field
                        DC.KeyWords.BALLASTCAT = HoldString
                        Section = TLText
                    ElseIf TLText = "[TEST]" Then   '3 added test field = test number
                        DC.KeyWords.TEST = HoldString
                        Section = TLText
                    ElseIf TLText = "[DISTRIBUTION]" Or TLText = "[_DISTRIBUTION]" Then   'distribution field
                        DC.KeyWords.DISTRIBUTION = HoldString
                        Section = TLText
                    ElseIf TLText = "[MAINTCAT]" Then 'maintenance category
                        DC.KeyWords.MAINTCAT = HoldString
                        Section = TLText
                    ElseIf TLText = "[NEARFIELD]" Then 'near field
                        DC.KeyWords.NEARFIELD = HoldString
                        Section = TLText
                    ElseIf TLText = "[COLORCONSTANT]" Then 'color constant
                        DC.KeyWords.COLORCONSTANT = HoldString
                        Section = TLText
                    ElseIf TLText = "[LAMPPOSITION]" Then 'lamp position
                        DC.KeyWords.LAMPPOSITION = HoldString
                        Section = TLText
                    ElseIf TLText = "[TESTDATE]" Then  '1 added testdate field
                        DC.KeyWords.TESTDATE = HoldString
                        Section = TLText
                    ElseIf TLText = "[DATE]" Then  '1 added testdate field
                        DC.KeyWords.TESTDATE = HoldString
                        Section = TLText
                    ElseIf TLText = "[TESTLAB]" Then  '2 added test lab field
                        DC.KeyWords.TESTLAB = HoldString
                        Section = TLText
                    ElseIf TLText = "[ISSUEDATE]" Then  '3 Added lum issue date
                        DC.KeyWords.ISSUEDATE = HoldString
                        Section = TLText
                    ElseIf TLText = "[_PRODUCTID]" Then  '8 ADDED GUID 11/4/2008
                        DC.KeyWords.GUID = HoldString
                        Section = TLText
                    ElseIf TLText = "[_SCALED_TEST]" Then  '9 ADDED 1/13/2009
                        DC.KeyWords.SCALEDTEST = HoldString
                        Section = TLText
                    ElseIf TLText = "[SEARCH]" Then  '4 Added SEARCH data
                        DC.KeyWords.SEARCH = HoldString
                        Section = TLText
                    ElseIf TLText = "[FLASHAREA]" Then 'flash area
                        DC.KeyWords.FLASHAREA = HoldString
                        Section = TLText
                    ElseIf TLText = "[WEBLINK]" Then 'web links
                        ' The first [WEBLINK] fills WEBLINK1. Every later one overwrites WEBLINK2.
                        ' This tag and [_INFOLINK] leave Section unchanged.
                        If DC.KeyWords.WEBLINK1 = "" Then
                            DC.KeyWords.WEBLINK1 = HoldString
                        Else
                            DC.KeyWords.WEBLINK2 = HoldString
                        End If
                    ElseIf TLText = "[_INFOLINK]" Then 'info link
                        DC.KeyWords.INFOLINK = HoldString
                    ElseIf TLText = "[FAMILY]" Or TLText = "[_FAMILY]" Then   '3 added Family field
                        DC.KeyWords.FAMILY = HoldString
                        Section = TLText
                    ElseIf TLText = "[_LER]" Then
                        DC.KeyWords.LER = HoldString
                        Section = TLText
                    ElseIf TLText = "[_LER_CAT]" Then
                        DC.KeyWords.LER_CAT = HoldString
                        Section = TLText
                    ElseIf TLText = "[_LER_BF]" Then
                        DC.KeyWords.LER_BF = HoldString
                        Section = TLText
                    ElseIf TLText = "[_LER_COST]" Then
                        DC.KeyWords.LER_COST = HoldString
                        Section = TLText
                    ElseIf TLText = "[_TER]" Then
                        DC.KeyWords.TER = HoldString
                        Section = TLText
                    ElseIf TLText = "[_TERCAT]" Then
                        DC.KeyWords.TERCAT = HoldString
                        Section = TLText

                    ElseIf TLText = "[LAMPWATTAGE]" Or TLText = "[_LAMPWATTAGE]" Or TLText = "[_LAMP_WATTS]" Then 'lamp wattage
                        DC.KeyWords.LAMPWATTAGE = HoldString
                        Section = TLText

                    ElseIf TLText = "[MOUNTING]" Then 'Mounting Type
                        DC.KeyWords.MOUNTING = HoldString
                        Section = TLText

                    ElseIf TLText = "[UVC]" Or TLText = "[_UVC]" Then 'UVC linkage
                        DC.KeyWords.UVC = HoldString
                        Section = TLText

                    ElseIf TLText = "[_PHYSICALDIMENSIONS]" Or TLText = "[_LUMINAIREDIMENSIONS]" Then  '15 Added physical dimensions field
                        ' Expects length, width and height separated by commas. Non-numeric text
                        ' is dropped by the empty Catch, and any dimension assigned before the
                        ' failure keeps its value.
                        Try
                            Dim StrArr() As String = HoldString.Split(","c)
                            If StrArr.Length > 1 Then
                                DC.PhysicalLength = CSng(StrArr(0))
                                DC.PhysicalWidth = CSng(StrArr(1))
                                DC.PhysicalHeight = CSng(StrArr(2))
                            End If
                        Catch ex As Exception

                        End Try
                    ElseIf TLText = "[OTHER]" Then  '13 added to catch other field
                        ' [OTHER] text is appended without a separator. Text added through [MORE]
                        ' gets a space.
                        DC.KeyWords.OTHER = DC.KeyWords.OTHER & HoldString
                        Section = TLText
                    ElseIf TLText = "[MORE]" Then
                        '14 Handles adding text to OTHER or other keyword strings
                        If Section = "" Then
                            ' With no earlier tag, continuation text goes to MISCFILEKEYWORDS.
                            DC.KeyWords.MISCFILEKEYWORDS = DC.KeyWords.MISCFILEKEYWORDS & " " & TrimString(HoldString)
                        Else
101:
                            ' Shared by [MORE] and by untagged lines, which jump to label 101.
                            ' Sections not listed here, such as [DISTRIBUTION] or [LAMPWATTAGE],
                            ' drop their continuation text.
                            Select Case Section
                                Case "[TEST]"
                                    DC.KeyWords.TEST = DC.KeyWords.TEST & " " & TrimString(HoldString)
                                Case "[DATE]", "[TESTDATE]" 'accept protos file
                                    DC.KeyWords.TESTDATE = DC.KeyWords.TESTDATE & " " & TrimString(HoldString)
                                Case "[TESTLAB]"
                                    DC.KeyWords.TESTLAB = DC.KeyWords.TESTLAB & " " & TrimString(HoldString)
                                Case "[NEARFIELD]"
                                    DC.KeyWords.NEARFIELD = DC.KeyWords.NEARFIELD & " " & TrimString(HoldString)
                                Case "[MANUFAC]"
                                    DC.KeyWords.MANUFAC = DC.KeyWords.MANUFAC & " " & TrimString(HoldString)
                                Case "[LUMCAT]"
                                    DC.KeyWords.LUMCAT = DC.KeyWords.LUMCAT & " " & TrimString(HoldString)
                                Case "[LUMINAIRE]"
                                    DC.KeyWords.LUMINAIRE = DC.KeyWords.LUMINAIRE & " " & TrimString(HoldString)
                                Case "[LAMPCAT]"
                                    DC.KeyWords.LAMPCAT = DC.KeyWords.LAMPCAT & " " & TrimString(HoldString)
                                Case "[LAMP]"
                                    DC.KeyWords.LAMP = DC.KeyWords.LAMP & " " & TrimString(HoldString)
                                Case "[BALLAST]"
                                    DC.KeyWords.BALLAST = DC.KeyWords.BALLAST & " " & TrimString(HoldString)
                                Case "[BALLASTCAT]"
                                    DC.KeyWords.BALLASTCAT = DC.KeyWords.BALLASTCAT & " " & TrimString(HoldString)
                                Case "[MAINTCAT]" 'Maintenance Category number
                                    DC.KeyWords.MAINTCAT = DC.KeyWords.MAINTCAT & " " & TrimString(HoldString)
                                Case "[ISSUEDATE]" 'accept protos file
                                    DC.KeyWords.ISSUEDATE = DC.KeyWords.ISSUEDATE & " " & TrimString(HoldString)
                                Case "[SEARCH]"
                                    DC.KeyWords.SEARCH = DC.KeyWords.SEARCH & " " & TrimString(HoldString)
                                Case "[OTHER]"
                                    DC.KeyWords.OTHER = DC.KeyWords.OTHER & " " & TrimString(HoldString)
                            End Select
                        End If
                        'do not clear section value fro more contintuation
                    Else
                        ' Each unrecognised tag line is stored whole, uppercased, and on its own
                        ' line.
                        If DC.KeyWords.MISCFILEKEYWORDS <> "" Then DC.KeyWords.MISCFILEKEYWORDS = DC.KeyWords.MISCFILEKEYWORDS & vbCrLf
                        DC.KeyWords.MISCFILEKEYWORDS = DC.KeyWords.MISCFILEKEYWORDS & " " & TrimString(s)
                    End If
                Else
                    s = UCase(Trim(List(c)))
                    ' Lines at index 0 and 1 are never treated as continuation text. On the file
                    ' path that is the first line only, and on the string path it is the first two
                    ' lines.
                    If c > 1 And Not s.StartsWith("TILT=") Then
                        If Section <> "" Then
                            ' The continuation text is uppercased, because s was built with UCase.
                            HoldString = s
                            GoTo 101
                        Else
                            DC.KeyWords.OTHER = DC.KeyWords.OTHER & " " & s
                        End If
                    ElseIf Left(s, 4) = "LAMP" Then
                        ' Only the first two entries reach this branch. A leading "LAMP" line
                        ' stores the text after the first five characters.
                        DC.KeyWords.LAMP = TrimString(Right(s, Len(s) - 5))
                    End If
                End If

            End If 'blnSearchValue

            ' The check is made on the raw line, so a path after "TILT=" keeps its case.
            If UCase(Left(Trim(List(c)), 5)) = "TILT=" Then 'back to use of .left to retain path entries "tilt=c:\res1.dat"
                ' Search mode stops here, so keyword text below the TILT line is never searched.
                If blnSearchValue Then Return "" 'do not parse beyond tilt line
                blnRef = True

                ' In 1986-style files the first line is the luminaire description, unless a
                ' keyword has already supplied one.
                If DC.KeyWords.LUMINAIRE = "" And Not FirstLine.StartsWith("IESNA") Then DC.KeyWords.LUMINAIRE = TrimString(FirstLine)

                'ok for first line assignment that the code handles from any file format 1986-1995-2000-2002 etc
                'current format start ies tilt line then angles and factors then num lamp line etc
                'any of 
                'photo filename
                'tilt=
                'tilt=[mount path,] "(file",:"incl" <filename><rotation factor>

                If List(c).ToUpper.Contains("INCLUDE") Then 'test file includes tilt data
                    ' INCLUDE is tested before NONE. A line containing both counts as an included
                    ' tilt block.
                    DC.TiltType = Enums.TiltTypes.Include
                    'lets assume tilt data is here and just parse it
                    ' the next lines of text to EOF contains tilt data
                    cSlot = -4
                ElseIf Not List(c).ToUpper.Contains("NONE") Then 'tilt data is in a separate file
                    ' Tilt data lives in the named file and is not read here. Numeric parsing
                    ' starts at the lamp count.
                    DC.TiltType = Enums.TiltTypes.File
                    cSlot = 0
                Else
                    DC.TiltType = Enums.TiltTypes.None
                    cSlot = 0
                End If

                ' Every line after TILT feeds the same value stream. A line break carries no
                ' meaning, because cSlot decides what each number is.
                For t = cRow + 1 To rows
                    ' False means SelectVar has read enough values. This happens after input watts
                    ' when ParseComplete is False, or after the last candela value.
                    If Not ParseLine(Trim(List(t)), False) Then Exit For
                Next
                blnRef = True
                Exit For

                'load file summary string up until tilt line
            Else
                ' FileSummaryString receives every line up to the TILT line. The tilt and lamp
                ' summaries follow from SelectVar.
                DC.FileSummaryString = DC.FileSummaryString & List(c) & cLine
            End If
        Next

        ' Covers text whose first line holds "TILT=NONE" followed by the numbers. cSlot is still
        ' 0, so the first value is the lamp count.
        If Not blnRef Then
            ' IndexOf > 0 means the marker must not begin the line. A line starting with TILT=NONE
            ' has already been handled in the loop.
            If List(0) IsNot Nothing AndAlso List(0).IndexOf("TILT=NONE") > 0 Then
                Dim d As Integer = List(0).LastIndexOf("TILT=NONE") + 9
                Dim adhoc As String = List(0).Substring(d)
                If Not ParseLine(Trim(adhoc), False) Then Return ""
                blnRef = True
            End If
        End If
        'ERROR DECLARATIONS
        If Not ParseComplete Then
            ' A basic parse returns before the 1991 mirror and the completeness checks.
            Return ""
        End If

        'Non-Fatal errors
        If DC.FileFormatType = Enums.FileFormatTypes.Format1991 And DC.PhotometryType = Enums.FormatTypes.TypeC Then
            'perform C0 mirror
            Dim AutoFillAll As String = ""
            ' 1991 Type C tables are mirrored after loading. That step must follow the full
            ' candela read.
            Dim WebTran As New WebTransorms(DC)
            WebTran.MirrorCdTableFor1991()
        End If

        ' _ScaleMax stays 0 when no candela value above 0 was read.
        If Not blnRef Then
            Err.Raise(vbObjectError, "Parse.ParseTILT", "IES parse cannot find TILT label in current file.") 'WARNING
        ElseIf _ScaleMax = 0 Then
            Err.Raise(vbObjectError, "Parse.ParseTILT", "File parse was unable to find or calculate CA table.") 'WARNING
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Splits one line into numbers and feeds them to SelectVar in order. It returns False as soon
    ''' as SelectVar signals the stream is done, and the caller then stops.
    ''' </summary>
    Private Function ParseLine(ByRef cText As String, ByRef IsInclude As Boolean) As Boolean
        'return True if parse completes sucessfully, return False if parse is not complete
        '--------------------------------------------------
        'Purpose: parse the data about the line
        'Called: Lamp_tilt.btnOK_Click; Lamp_tilt.btnCancel_Click; Parse.ParseTilt;
        'Inputs: {cText}=FileLine.Text value containing word address and fields to read
        'Outputs: DataClass and DataMisc stores values in functions called;
        '--------------------------------------------------
        'IsInclude true if tilt is read from the CA file (TILT=INCLUDE)
        Dim BitData As String = ""
        Dim BD As String = ""
        Dim i As Short
        'Must track when have returned to first line
        Dim datacount As Short
        Dim holdData As Single
        ' Separators are space, comma, tab and CR. The last token on a line has no separator after
        ' it and is handled after the loop.
        For i = 1 To CShort(Len(cText)) 'Check each character in the string
            BitData = Mid(cText, i, 1)
            BD = BD & BitData
            If BitData = " " Or BitData = "," Or BitData = vbTab Or BitData = "Ż " Or BitData = vbCr Then
                BD = Trim(Mid(BD, 1, Len(BD) - 1))

                If BD.Trim <> "" Then
                    Try
                        ' A leading zero is added to values like ".5" before parsing.
                        If BD.StartsWith(".") Then BD = "0" & BD
                        holdData = GetSingleFromString(BD)
                        If SelectVar(holdData) = False Then Return False
                    Catch ex As Exception
                        ' A bad token inside the line raises an error. A bad final token raises
                        ' the same error in the Catch below.
                        Err.Raise(vbObjectError, "FileParse.ParseLine", "A non-numeric value '" & BD & "' was detected following the TILT line.") 'WARNING
                    End Try

                    datacount = CShort(datacount + 1)
                End If
                BD = ""
            End If
        Next
        ' Handles the final token. A False from SelectVar here is returned, so the caller
        ' stops reading lines.
        If Not String.IsNullOrEmpty(BD.Trim) AndAlso BD <> " " Then
            If BD.StartsWith(".") Then
                BD = "0" & BD
            End If
            Try
                If SelectVar(GetSingleFromString(BD)) = False Then Return False
            Catch ex As Exception
                Err.Raise(vbObjectError, "FileParse.ParseLine", "A non-numeric value '" & BD & "' was detected following the TILT line.") 'WARNING
            End Try
            datacount = CShort(datacount + 1)
            BD = ""
        End If

        Return True

    End Function
    ''' <summary>
    ''' Tries the USEnglish format first, so a "." decimal parses under any culture. CSng then
    ''' follows the current culture.
    ''' </summary>
    Function GetSingleFromString(ByVal value As String) As Single
        Dim testVar As Single = 0
        If Single.TryParse(value, Globalization.NumberStyles.Float, USEnglish, testVar) Then
            Return testVar
        Else
            Try
                Return CSng(value)
            Catch ex As Exception
                value = value.Trim
                Try
                    Return CSng(value)
                Catch ex2 As Exception
                    Return CSng(value.Replace("Í", ""))
                End Try
            End Try
        End If
    End Function


    ''' <summary>
    ''' State machine keyed on cSlot. Slots -4 to -1 read the tilt block, 0 to 12 the lamp and
    ''' geometry header, 13 and 14 the angle lists, and 15 the candela values. Returning True
    ''' without reaching the end keeps cSlot on the same slot for the next value.
    ''' </summary>
    Private Function SelectVar(ByRef sValue As Single) As Boolean
        'proto file does not need to call this if not a tilt data file, does this whole routine
        'Protos files call this with ParseLine for comparitive files
        'All data in same format as IES File
        'Find section of IES file containing CA table, and use that data to set the variables.
        '# of tilt angles, angle value, multiplier.
        '# lamps, installed lumens/lamp; loss,; vert. #, horiz. #, CA quadrant;
        'Move through E variables, and then the list of BD:s
        '(vertical marker values from D - E)values in CA tables
        '(horizontal marker values)
        '(candlepower @ BD value for H angle marker)values in CA tables
        'BD is coded to handle direction increase such as when horizontal marker is decreasing...
        'Error checking: for appropriate values found & value ranges
        'This is the only place the pho.tiltTilt_data variable is assigned in the application. All other routines call it without changing the value.

        Dim sTemp As String
        Select Case cSlot
            Case -4  'read Tilt orientation value
                ' The first number after TILT=INCLUDE is the orientation.
                DC.TiltOrientate = CShort(Trim(CStr(sValue)))
                DC.FileSummaryString += "FILE: TILT IS INCLUDED IN THE FILE"
                DC.FileSummaryString = DC.FileSummaryString & "FILE: TILT ORIENTATION: " & CStr(sValue) & cLine
            Case -3  'read # of tilt angles value
                ' The count is checked before it sizes TiltAngles and TiltMultFactors.
                CheckCount(sValue)
                DC.TiltAngNum = CShort(Trim(CStr(sValue)))
                DC.FileSummaryString = DC.FileSummaryString & "FILE: # OF TILT ANGLES: " & CStr(sValue) & cLine
                ReDim DC.TiltAngles(DC.TiltAngNum)
                ReDim DC.TiltMultFactors(DC.TiltAngNum)
            Case -2
                ' Stays on slot -2 until the last angle is read. With 3 angles, indexes 0 and 1
                ' stay and index 2 moves on to the factors.
                If IncNext <> DC.TiltAngNum - 1 Then cSlot = cSlot - 1
                ' IncNext is TiltAngNum when the factors begin, so it restarts at 0 here.
                If IncNext = DC.TiltAngNum Then IncNext = 0
                DC.TiltAngles(IncNext) = sValue
                IncNext = CShort(IncNext + 1)
            Case -1
                If IncNext <> DC.TiltAngNum - 1 Then cSlot = cSlot - 1
                If IncNext = DC.TiltAngNum Then IncNext = 0
                DC.TiltMultFactors(IncNext) = sValue
                IncNext = CShort(IncNext + 1)
            Case 0
                DC.NumOfLamps = CSng(sValue)
            Case 1
                DC.LampRatedLU = CSng(sValue)
                ' A lumens value of -1 marks absolute photometry. Rated lumens is then stored as 0
                ' and LampLUTotal is not recalculated.
                If sValue = -1 Then
                    DC.FileSummaryString = DC.FileSummaryString & cLine & "FILE: CREATED USING ABSOLUTE PHOTOMETRY" & cLine
                    DC.IsAbsolutePhotometry = True 'True = there is a flag here
                    DC.LampRatedLU = 0 '=0 standard value
                Else
                    ' Total lumens is lamp count times rated lumens. For example, 2 lamps at 3200
                    ' give 6400.
                    DC.LampLUTotal = DC.LampRatedLU * DC.NumOfLamps 'May be =0
                End If
            Case 2 'multiplier
                ' The multiplier is always recorded, but it scales the table only when
                ' UseMultFactor is True.
                DC.CandelaMult = CSng(sValue)
                If bUseMultFactor Then
                    m_InternalMultFactor = DC.CandelaMult
                Else
                    m_InternalMultFactor = 1
                End If
                DC.FileSummaryString = DC.FileSummaryString & "FILE: " & CandelaText.ToUpper & " MULTIPLIER: " & CStr(sValue) & cLine

            Case 3
                ' The count is checked before ReDim so a corrupt count cannot allocate an
                ' oversized array.
                CheckCount(sValue)
                DC.lVertNum = CInt(sValue)
                ReDim DC.lVertA(DC.lVertNum)
            Case 4
                c = 0
                r = 0
                CheckCount(sValue)
                DC.lHorNum = CInt(sValue)
                ' The product is checked in Long so the table size is bounded by the text length.
                CheckCount(CLng(DC.lVertNum) * CLng(DC.lHorNum))
                ReDim DC.lhorA(DC.lHorNum)

                Dim ddpt As Long = CType(52345, Long)
                ddpt = CLng(DC.lVertNum * DC.lHorNum)
                dp = CLng(DC.lVertNum * DC.lHorNum)
                DC.FileSummaryString = DC.FileSummaryString & "FILE: VERTICAL ANGLES: " & CStr(DC.lVertNum) & ", HORIZONTAL ANGLES: " & CStr(DC.lHorNum) & cLine
            Case 5
                If sValue = "1" Then
                    DC.PhotometryTypeStr = "C"
                    DC.PhotometryType = Enums.FormatTypes.TypeC
                ElseIf sValue = "2" Then
                    DC.PhotometryTypeStr = "B"
                    DC.PhotometryType = Enums.FormatTypes.TypeB
                Else
                    DC.PhotometryTypeStr = "A"
                    DC.PhotometryType = Enums.FormatTypes.TypeC
                End If
                DC.FileSummaryString = DC.FileSummaryString & "FILE: COORDINATE SYSTEM: TYPE " & DC.PhotometryTypeStr & cLine
            Case 6
                DC.UOM = CType(CInt(sValue), Enums.DistanceTypes)
                ' Dimensions in non-feet units are converted. For example, 0.6 becomes about
                ' 1.9685.
                If DC.UOM = Enums.DistanceTypes.Feet Then
                    sTemp = "STANDARD"
                    m_InternalDistMult = 1
                Else
                    sTemp = "METRIC"
                    m_InternalDistMult = 3.28084
                End If
                DC.FileSummaryString = DC.FileSummaryString & "FILE: UNIT OF MEASURE: " & sTemp & cLine

            Case 7
                DC.LuminousWidth = CSng(sValue * m_InternalDistMult)
            Case 8
                DC.LuminousLength = CSng(sValue * m_InternalDistMult)
            Case 9
                DC.LuminousHeight = CSng(sValue * m_InternalDistMult)
            Case 10
                DC.BallastFactor = CSng(sValue)
                DC.FileSummaryString = DC.FileSummaryString & "FILE: BALLAST FACTOR: " & CStr(System.Math.Round(sValue, 1)) & cLine
            Case 11
            ' The value in this slot is read and discarded.
            Case 12
                'Wattage is the first data field in source file.
                DC.InputWattage = CSng(sValue)
                ' A basic parse ends after input watts, so angles and candela values are never
                ' loaded.
                If Not m_ParseComplete Then Return False '20050727 ADD FIX fro FX summary string file read
            ' The first lVertNum values after the header are vertical angles.
            Case 13 'Read the file vertical values
                DC.lVertA(Verts) = CSng(sValue)
                Verts = Verts + 1
                If Verts <> DC.lVertNum Then Return True
            ' The next lHorNum values are horizontal angles.
            Case 14 'read the file horizontal values 
                DC.lhorA(Hors) = CSng(sValue)
                Hors = Hors + 1
                If Hors <> DC.lHorNum Then Return True
            Case 15 'read CA value for last candelamarker
                'Called for all values and as soon as it is complete, return
                'r=quad column position, c=candela row position
                'Input: sValue=last candlepower value for Hmarker value
                If isFirstCAPoint Then CalcCAArray()
                ' Values fill one horizontal column over all verticals, then move to the next
                ' column.
                CdIndex += 1
                If r > DC.lVertNum - 1 Then
                    r = 0
                    c = c + 1
                End If
                ' The maximum is tracked before the multiplier is applied.
                If (sValue > _ScaleMax) Then _ScaleMax = sValue
                DC.lData(r, c) = sValue * m_InternalMultFactor
                r = r + 1
                dps = dps + 1

                ' Returns False after exactly lVertNum × lHorNum values, ending the parse. Any
                ' trailing numbers are ignored.
                If CdIndex = DC.lVertNum * DC.lHorNum Then Return False

                If dps <> dp Then Return True

        End Select
        'Move to next list list item and set next cSlot value
        cSlot = cSlot + 1
        Return True
    End Function
    'Create new Candela table entries, and set all data to Zero ready for values.
    'This routine should be passed nothing, but contains values from the file.
    Private Sub CalcCAArray()
        ' Allocates the candela table on the first candela value, once both counts are known. The
        ' bounds are lVertNum and lHorNum in VB style, so the arrays have one extra slot in each
        ' dimension.
        Dim VC As Short
        Dim hc As Short
        ReDim DC.lData(DC.lVertNum, DC.lHorNum)
        For hc = 0 To CShort(DC.lHorNum - 1)
            For VC = 0 To CShort(DC.lVertNum - 1)
                DC.lData(VC, hc) = 0
            Next
        Next
        isFirstCAPoint = False
    End Sub
    Private Sub CheckCount(ByVal count As Double)
        'A count read from the file cannot exceed the number of values the text can hold
        If count < 0 OrElse count > MaxValueCount() Then
            Err.Raise(vbObjectError, "FileParse.SelectVar", "A count of '" & CStr(count) & "' following the TILT line does not match the file data.") 'WARNING
        End If
    End Sub
    Private Function MaxValueCount() As Long
        Dim total As Long = 0
        ' With no text loaded, the limit is 0, so any positive count raises.
        If List Is Nothing Then Return 0
        For Each line As String In List
            ' The +1 counts the line break that Split or ReadLine removed.
            If line IsNot Nothing Then total += line.Length + 1
        Next
        Return total
    End Function
    Private Function TrimString(ByVal str As String) As String
        'Removes all spaces before & after the text
        Dim HoldString As String
        HoldString = Trim(str) 'removes all spaces before text, after text, but cannot not get rid of VbCrLf
        TrimString = HoldString
    End Function
    Sub New(ByVal Data As DataClass)
        DC = Data
    End Sub
#Region "Shared Methods"
    ''' <summary>
    ''' Re-encodes through the system default code page. Characters that code page cannot represent
    ''' do not survive the round trip.
    ''' </summary>
    Public Shared Function ReadFileAsUtf8(ByVal original As String) As String
        'converts a string using one of many single byte encoding to a multibyte-UTF-8 string
        'UTF8 handles all language chars accutately.

        ' 1) Identify original text's encoding scheme: defaults to ANSI
        ' This approach is only for Windows-based systems.

        Dim defaultEncoding As System.Text.Encoding = System.Text.Encoding.Default

        ' 2) Get the original text's bytes based on the original encoding scheme
        Dim originalBytes As Byte() = defaultEncoding.GetBytes(original)

        ' 3) Perform the byte-to-byte conversion.
        Dim convertedBytes As Byte() = System.Text.Encoding.Convert( _
            defaultEncoding, _
            System.Text.Encoding.UTF8, _
            originalBytes)

        ' Convert back to a string.
        Return System.Text.Encoding.UTF8.GetString(convertedBytes)
    End Function

#End Region
End Class
