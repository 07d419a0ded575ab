Option Explicit On
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Class to abstract public members of the SDKPhotom.dll.
''' </summary>
''' <remarks></remarks>
Public Class PhotomTeldeno
    ''' <summary>
    ''' Replaced by a fresh instance on every parse or search, so any outside reference to the
    ''' previous DataClass keeps the previous data.
    ''' </summary>
    Private m_DataClass As DataClass
    Private ss As SessionSettings    'public only in that its required by iso crossing angle and iso foot candle curves, I plan to make the types seperate sub-classes of a new iso type. Leave it in.
    ''' <summary>
    ''' True once a non-null DataClass is assigned; a parse then resets it from whether the reader
    ''' returned an empty string. The chart methods return Nothing while it is False.
    ''' </summary>
    Private InitOK As Boolean
    ''' <summary>
    ''' Initializes a new instance of the <see cref="PhotomTeldeno"></see> class.
    ''' </summary>
    Public Sub New()
        ' Only this constructor creates SessionSettings and sets the default units and line break.
        ' Every chart helper below receives ss as its settings object.
        ss = New SessionSettings
        UnitsOfDistance = DistanceTypes.Feet
        UnitsOfIlumination = IlluminationTypes.FootCandle
        ' NewLineTextType reads this value as HTML, because only vbCrLf counts as plain text.
        cLine = "<br/>"
    End Sub
    ''' <summary>
    ''' Data used internally when the class is instantiated.
    ''' </summary>
    ''' <param name="myDataClass">The photometric data to be used.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal myDataClass As DataClass)
        Me.New()
        ' Goes through the property setter, so InitOK already follows whether myDataClass is
        ' Nothing.
        DataClass = myDataClass
        InitOK = True
    End Sub
    ''' <summary>
    ''' Reads the photometric data in the <paramref name="FileName"></paramref> file and populates the DataClass.
    ''' </summary>
    ''' <param name="FileName">The file path and name.</param>
    ''' <param name="ParseComplete">False(0) NOT required for most applications. Most data is parsed into the DataClass for every value photometric value.</param>
    ''' <param name="ApplyCdMultFactor">False(0) Do not Apply CdMultFactor to CandelaTables(required to show Grads measurements per lumens in photometric data sets using factored Cd units(EG LEDs)</param>
    ''' <returns>If successful, returns an empty string (""), Otherwise, returns an error message.</returns>
    ''' <remarks></remarks>
    Public Function ParseFile(ByVal FileName As String, ByVal ParseComplete As Boolean, Optional ByVal ApplyCdMultFactor As Boolean = True) As String
        'reads the file FileName and populates this instance with data. Helper Classes also may be populated if necessary.
        'Opens and Parses the text file return an object of type PhotometryData

        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        ' Cleared so debug text from an earlier parse does not carry over into this one.
        MyDeBug = ""
        ' A new DataClass is built before reading, so a failed parse leaves empty data rather than
        ' the previous file's. The license check above throws before this point, which leaves
        ' loaded data untouched.
        DataClass = New DataClass
        ' Must come after the DataClass assignment, because the property setter has just set
        ' InitOK to True for the empty instance.
        InitOK = False
        Dim FileReadResults As String
        Dim FileReader As New clsFileParse(DataClass)
        ' The empty third argument is the search-text slot that SearchFile fills; leaving it out
        ' asks for a normal parse.
        FileReadResults = FileReader.OpenFile(FileName, ParseComplete, , ApplyCdMultFactor)
        ' Any non-empty result is an error message, so InitOK is True only for a clean read.
        InitOK = FileReadResults = ""
        ' A UVC keyword switches the display units to UVC. Nothing here switches them back, so a
        ' later file without the keyword keeps whichever units were last set.
        If DataClass.KeyWords.UVC <> "" Then UnitsOfIlumination = IlluminationTypes.UVC
        FileReader = Nothing
        Return FileReadResults
    End Function
    ''' <summary>
    ''' Reads the photometric data in the <paramref name="Text"></paramref> string and populates the DataClass.
    ''' </summary>
    ''' <param name="text">The string containing the IES file.</param>
    ''' <param name="ParseComplete">False(0) NOT required for most applications. Most data is parsed into the DataClass for every value photometric value.</param>
    ''' <param name="ApplyCdMultFactor">False(0) Do not Apply CdMultFactor to CandelaTables(required to show Grads measurements per lumens in photometric data sets using factored Cd units(EG LEDs)</param>
    ''' <param name="FileType">The photometric file definition.</param>
    ''' <param name="FileName">The name of the file that the IES data was loaded from.</param>
    ''' <returns>If successful, returns an empty string (""), Otherwise, returns an error message.</returns>
    ''' <remarks></remarks>
    Public Function ParseFileFromString(ByVal Text As String, ByVal ParseComplete As Boolean, ByVal ApplyCdMultFactor As Boolean, ByVal FileType As FileTypes, ByVal FileName As String) As String
        'Opens and Parses the text file text return an object of type PhotometryData
        Dim FileReadResults As String = ""
        ' Default extension for a derived file name; the Eulumdat and OWL branches replace it.
        Dim myExtension As String = ".ies"
        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        MyDeBug = ""
        DataClass = New DataClass
        InitOK = False
        Dim FileReader As clsFileParse
        ' Each format has its own reader, and all of them write into the same new DataClass.
        If FileType = FileTypes.IESNA91 Then
            FileReader = New clsFileParse(DataClass)
            FileReadResults = FileReader.OpenFileFromString(Text, ParseComplete, , ApplyCdMultFactor, FileName)
            FileReader = Nothing
        ElseIf FileType = FileTypes.Eulumdat Then
            Dim FileReaderEuLumdat As New clsFileEulumdat(DataClass)
            FileReadResults = FileReaderEuLumdat.OpenFileFromString(Text, ParseComplete, , ApplyCdMultFactor, FileName)
            FileReaderEuLumdat = Nothing
            myExtension = ".ldt"
        ElseIf FileType = FileTypes.OWLPhotometry Then
            Dim FileReaderOWL As New clsFileOWL(DataClass)
            FileReadResults = FileReaderOWL.OpenFileFromString(Text, ParseComplete, , ApplyCdMultFactor, FileName)
            FileReaderOWL = Nothing
            myExtension = ".pho"
        End If
        Dim ch As New clsFileHelper
        ' A name is derived only when the caller gave none. Otherwise the given name goes to the
        ' reader, and DataClass.FileName is not set here.
        If String.IsNullOrEmpty(FileName) Then
            ' Fallback order is LUMCAT, then TEST, then a fixed name. For example, with LUMCAT
            ' empty and TEST set on a Eulumdat file, the name becomes
            ' NormalizeTextForFileName(TEST) followed by ".ldt".
            If String.IsNullOrEmpty(FileName) Then FileName = DataClass.KeyWords.LUMCAT
            If String.IsNullOrEmpty(FileName) Then FileName = DataClass.KeyWords.TEST
            If String.IsNullOrEmpty(FileName) Then FileName = "PhotometricFile"
            ' Runs whether or not the read succeeded, so a failed read still gets a derived file
            ' name.
            DataClass.FileName = ch.NormalizeTextForFileName(FileName) & myExtension
        End If
        ch = Nothing
        ' Same rule as ParseFile: only an empty result marks the data as usable.
        InitOK = FileReadResults = ""
        If DataClass.KeyWords.UVC <> "" Then UnitsOfIlumination = IlluminationTypes.UVC
        Return FileReadResults
    End Function
    ''' <summary>
    ''' Reads the photometric data in the <paramref name="Text"></paramref> file and populates the DataClass.
    ''' </summary>
    ''' <param name="Text">The string containing the IES file.</param>
    ''' <param name="ParseComplete">False(0) NOT required for most applications. Most data is parsed into the DataClass for every value photometric value.</param>
    ''' <param name="ApplyCdMultFactor">False(0) Do not Apply CdMultFactor to CandelaTables(required to show Grads measurements per lumens in photometric data sets using factored Cd units(EG LEDs)</param>
    ''' <returns>If successful, returns an empty string (""), Otherwise, returns an error message.</returns>
    ''' <remarks></remarks>
    Public Function ParseFileFromString(ByVal Text As String, ByVal ParseComplete As Boolean, Optional ByVal ApplyCdMultFactor As Boolean = True) As String
        'Opens and Parses the text file text return an object of type PhotometryData
        Dim FileReadResults As String = ""
        ' Throws before DataClass is replaced, so a license failure leaves the loaded data in
        ' place.
        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        MyDeBug = ""
        DataClass = New DataClass
        InitOK = False
        Dim FileReader As New clsFileParse(DataClass)
        ' The reader always gets an empty file name here. The name below is therefore always
        ' derived from LUMCAT, TEST or the fixed fallback, and it always ends in ".ies".
        FileReadResults = FileReader.OpenFileFromString(Text, ParseComplete, , ApplyCdMultFactor, "")
        FileReader = Nothing
        Dim FileName As String = DataClass.KeyWords.LUMCAT
        Dim ch As New clsFileHelper
        If String.IsNullOrEmpty(FileName) Then FileName = DataClass.KeyWords.TEST
        If String.IsNullOrEmpty(FileName) Then FileName = "PhotometricFile"
        DataClass.FileName = ch.NormalizeTextForFileName(FileName) & ".ies"
        ch = Nothing
        InitOK = FileReadResults = ""
        If DataClass.KeyWords.UVC <> "" Then UnitsOfIlumination = IlluminationTypes.UVC
        Return FileReadResults
    End Function

    ''' <summary>
    ''' This function is a place holder that preforms some partial calculations on the photometric data. It should be called after the file is read.
    ''' </summary>
    ''' <param name="OutDoor">Outdoor flag. Does the dataset contain OutDoor data.</param>
    ''' <param name="Flood">Flood flag. Does the dataset contain Flood data.</param>
    ''' <returns></returns>
    ''' <remarks>Currently does not return any values.</remarks>
    Public Function RunCalculations(ByRef OutDoor As Boolean, ByRef Flood As Boolean) As Boolean
        'preforms some partial calculations on the photometric data. It should be called after the file is read.
        Return True 'This Function Does Noting as needed functionality has been moved to code
    End Function
    ''' <summary>
    ''' Class containing the photometric data
    ''' </summary>
    ''' <remarks></remarks>
    Public Property DataClass() As DataClass
        Get
            Return m_DataClass
        End Get
        Set(ByVal value As DataClass)
            m_DataClass = value
            ' Assigning Nothing clears InitOK. The chart methods then return Nothing, and the
            ' flood and roadway writers return "".
            InitOK = Not (m_DataClass Is Nothing)
        End Set
    End Property
    ''' <summary>
    ''' Class for holding some global session settings. Will be phased to private usage in future releases.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SessionSettings() As SessionSettings
        Get
            Return ss
        End Get
        Set(ByVal value As SessionSettings)
            ' Only plots created after this call see the new object, since each chart method hands
            ' ss to a new plot instance.
            ss = value
        End Set
    End Property
    ''' <summary>
    ''' Searches the <paramref name="File"></paramref> file for the Text specified in <paramref name="SearchText"></paramref>. DataClass is not populated for this call
    ''' </summary>
    ''' <param name="File">The file path and name to search.</param>
    ''' <param name="SearchText">The string to search for in the file.</param>
    ''' <returns>Returns the string of text found in the file.</returns>
    ''' <remarks></remarks>
    Public Function SearchFile(ByVal File As String, ByVal SearchText As String) As String
        ' Discards any loaded data. Through the setter, InitOK becomes True for the new instance
        ' whatever the search finds.
        DataClass = New DataClass
        Dim FileReadResults As String
        Dim FileReader As New clsFileParse(DataClass)
        ' The third argument carries the search text. The fourth is the same Cd-multiplier flag as
        ' in ParseFile, fixed to True here.
        FileReadResults = FileReader.OpenFile(File, False, SearchText, True)
        FileReader = Nothing
        Return FileReadResults
    End Function
    ''' <summary>
    ''' Saves the data in the DataClass to the named file(FileName) using the type of coordinate system specified(CoordType). LumWatts values are not preserved.
    ''' </summary>
    ''' <param name="FileName">The fully qualified path and name of the file to save.</param>
    ''' <param name="CoordType">The type of coordinate system to save data in Horizontal,vertical, cartesion(not currently supported) and type 2 LCS types are available.</param>
    ''' <param name="MeasureUnit">Valid values are feet or meters.</param>
    ''' <returns>Returns whether the file was saved or not.</returns>
    ''' <remarks></remarks>
    Public Function SaveFile(ByVal FileName As String, ByVal CoordType As Enums.CoordSystemTypes, Optional ByVal MeasureUnit As DistanceTypes = DistanceTypes.Feet) As Boolean
        'Save a new file to disk, and create output matching that in the DataClass, that is raw values, no factors are applied to the saved values.
        'New management fucntions should be called to perform factor management changes, such as recalc Lamp lumens after changing units.
        If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        ' A license failure raises an error instead of returning False. Every path that completes
        ' returns True.
        Dim FileBuilder As New clsFileBuild(DataClass)
        ' The caller chooses CoordType and MeasureUnit here; the one-argument overload takes both
        ' from the loaded data.
        Dim strSave As String = FileBuilder.BuildFile_IES(CoordType, MeasureUnit)
        ' This StreamWriter constructor overwrites an existing file and writes UTF-8 without a
        ' byte order mark.
        Dim sw As New IO.StreamWriter(FileName)
        sw.Write(strSave)
        sw.Flush()
        sw.Close()
        sw = Nothing
        FileBuilder = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Saves the data in the DataClass to the named file(FileName) using the coordinate system that matches the current coordinate system used by the data in the DataClass. LumWatts values are not preserved.
    ''' </summary>
    ''' <param name="FileName">The fully qualified path and name of the file to save.</param>
    ''' <returns>Returns whether the file was saved or not.</returns>
    ''' <remarks></remarks>
    Public Function SaveFile(ByVal FileName As String) As Boolean
        'Save a new file to disk, and create output matching that in the DataClass, that is raw values, no factors are applied to the saved values.
        'New management fucntions should be called to perform factor management changes, such as recalc Lamp lumens after changing units.
        If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuilder As New clsFileBuild(DataClass)
        ' Uses the photometry type and unit of measure the data already carry, so the output keeps
        ' the loaded data's own coordinate type and unit.
        Dim strSave As String = FileBuilder.BuildFile_IES(DataClass.PhotometryType, DataClass.UOM)

        Dim sw As New IO.StreamWriter(FileName)
        sw.Write(strSave)
        sw.Flush()
        sw.Close()
        sw = Nothing
        FileBuilder = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Creates an IES file from the data in the DataClass and returns the file as a string.
    ''' </summary>
    ''' <returns>A complete IES file as a string.</returns>
    ''' <remarks>Values of LumWatts are not preserved.</remarks>
    Public Function SaveFileAsString() As String
        If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuilder As New clsFileBuild(DataClass)
        ' Same build call as SaveFile(FileName), so the returned string matches what that overload
        ' writes to disk.
        Dim Result As String = FileBuilder.BuildFile_IES(DataClass.PhotometryType, DataClass.UOM)
        FileBuilder = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Saves the data in the DataClass to the named file(FileName) in the EuLumdat format. LumWatts values are not preserved.
    ''' </summary>
    ''' <param name="FileName">The fully qualified path and name of the file to save.</param>
    ''' <returns>Returns whether the file was saved or not.</returns>
    ''' <remarks></remarks>
    Public Function SaveFileAsEulumdatFile(ByVal FileName As String) As Boolean
        If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuilder As New clsFileBuild(DataClass)
        ' Eulumdat output takes no coordinate or unit options.
        Dim strSave As String = FileBuilder.BuildFile_LDT()
        Dim sw As New IO.StreamWriter(FileName)
        sw.Write(strSave)
        sw.Flush()
        sw.Close()
        sw = Nothing
        FileBuilder = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Creates an EULumdat file from the data in the DataClass and returns the file as a string.
    ''' </summary>
    ''' <returns>A complete Eulumdat file as a string.</returns>
    ''' <remarks>Values of LumWatts are not currently supported.</remarks>
    Public Function SaveFileAsEulumdatString() As String
        If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuilder As New clsFileBuild(DataClass)
        Dim result As String = FileBuilder.BuildFile_LDT
        FileBuilder = Nothing
        Return result
    End Function
    ''' <summary>
    ''' Changes the line break type from plaintext(vbcrlf) to HTML(&lt;br&gt;)
    ''' </summary>
    ''' <param name="Text">The text to be converted from plaintext to HTML.</param>
    ''' <returns>The text converted.</returns>
    ''' <remarks></remarks>
    Public Function ToHTML(ByVal Text As String) As String
        ' Only CR LF pairs are replaced; a lone LF or CR stays as it is. The tag is always "<br>",
        ' whatever NewLineTextType is set to.
        Return Replace(Text, vbCrLf, "<br>")
    End Function
    ''' <summary>
    ''' Gets the version number of the assembly.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Version() As String
        Get
            ' Major, minor and build parts of the file version, with the revision left out. A file
            ' version of a.b.c.d gives "a.b.c".
            Return CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart) & "." & CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart) & "." & CStr(FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart)
        End Get
    End Property
    ''' <summary>
    ''' Saves an Image to file and returns a value indicating success.
    ''' </summary>
    ''' <param name="img">The Image object to save.</param>
    ''' <param name="fileName">The name of the file to save to.</param>
    ''' <returns>A value indicating success.</returns>
    ''' <remarks></remarks>
    Public Function ImageToFile(ByVal img As System.Drawing.Image, ByVal fileName As String) As Boolean
        Try
            ' The extension picks the format. An unsupported extension raises inside
            ' FormatFromFileName and is rethrown below with the prefix.
            img.Save(fileName, FormatFromFileName(fileName))
            Return True
        Catch ex As Exception
            ' Every failure is rewrapped as a plain Exception. Callers keep the original message
            ' but lose the original exception type.
            Throw New Exception("Error saving to file. " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Checks the license information stored in the license file.
    ''' </summary>
    ''' <param name="Filename">Path to the file to scan for the serial number.</param>
    ''' <returns>True if the license is verified and allowed, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function ValidateLicenseFile(ByVal Filename As String) As Boolean
        ' Once validated, the file is not read again.
        If Not IsValidated Then
            Dim res As String
            Dim Found As Boolean = False
            ' Cleared before reading, so an unreadable or non-matching file leaves the instance
            ' unvalidated.
            IsValidated = False
            Try
                Dim File As StreamReader = IO.File.OpenText(Filename)
                res = File.ReadLine
                ' Only the first line counts. Trim removes surrounding spaces, and the comparison
                ' is otherwise exact, including letter case.
                If Trim(res) = "{5D322C81-CA6C-47c9-BA35-412BA9069617}" Then Found = True
                File.ReadLine()
                res = File.ReadLine
                File.Close()
                File = Nothing
            Catch ex As Exception
                ' Err.Raise leaves the method here, so the Found check below is not reached after
                ' a read error.
                Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense.LicenseFile", "License information created an error. " & ex.Message)
            End Try
            IsValidated = Found
            ' A non-matching first line raises instead of returning False.
            If Not IsValidated Then Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense.LicenseFile", "License information not found")
            Return Found
        End If
    End Function
    ''' <summary>
    ''' Checks the license information stored in the GUID.
    ''' </summary>
    ''' <param name="GUIDstring">The GUIDString to Check</param>
    ''' <returns>True if the license is verified and allowed, false otherwise.</returns>
    ''' <remarks></remarks>
    Public Function ValidateLicenseGUID(ByVal GUIDstring As String) As Boolean
        Dim found As Boolean = False
        ' Reset first, so a failed call also revokes an earlier successful validation.
        IsValidated = False
        ' Exact, case-sensitive match against either of two accepted keys. Each key is two braced
        ' groups written back to back with nothing in between.
        found = GUIDstring = "{B06754C9-5A2C-4230-B5E5-3FD4345B02CA}{69FDBED1-B8BE-43f4-883F-1BCA29C9F86E}" 'Test the GUID
        If Not found Then found = GUIDstring = "{E673BA55-6223-4a76-BA4D-99E99EFC65C9}" & "{98D1DF23-065A-431e-8790-D8119396F25C}" 'Test the GUID
        If Not found Then
            ' The error leaves the method, so a caller sees an exception rather than a False
            ' result.
            Err.Raise(vbObjectError, "PhotomTELDENO.UserLicense.GUID", "License key not found.")
        Else
            IsValidated = True
        End If
        Return found
    End Function
    ''' <summary>
    ''' Sets the units of distance.(default units are feet)
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UnitsOfDistance() As DistanceTypes
        'Sets the units of distance (default units are feet)
        Get
            Return DistType
        End Get
        Set(ByVal Value As DistanceTypes)
            ' 0 is treated as unset and mapped to feet.
            If Value = 0 Then Value = DistanceTypes.Feet
            DistType = Value
            ' Read as multipliers, DistMult gives current units per foot and DistMultOpp gives
            ' current units per meter. In meter mode 10 ft gives 10 x 0.3048 = 3.048 M; in feet
            ' mode 3 M gives 3 x 3.28084 = 9.84 ft.
            If DistType = DistanceTypes.Feet Then
                DistMult = 1
                DistMultOpp = 3.28084
                DistTag = "ft"
            Else
                DistMult = 0.3048
                DistMultOpp = 1
                ' Any value other than Feet selects meters.
                DistTag = "M"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns or sets newline text type.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NewLineTextType() As NewLineTextTypes
        Get
            ' Any cLine other than vbCrLf reads as HTML, including the "<br/>" set by the
            ' constructor.
            If cLine = vbCrLf Then Return NewLineTextTypes.PlainText Else Return NewLineTextTypes.HTML
        End Get
        Set(ByVal Value As NewLineTextTypes)
            ' Choosing HTML stores "<BR>", not the constructor's "<br/>", so the break text
            ' changes after a set.
            If Value = NewLineTextTypes.PlainText Then cLine = vbCrLf Else cLine = "<BR>"
        End Set
    End Property
    ''' <summary>
    ''' Returns or sets the units of illumination.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property UnitsOfIlumination() As IlluminationTypes
        'Sets the units used to display illumination
        Get
            Return IllumType
        End Get
        Set(ByVal Value As IlluminationTypes)
            IllumType = Value
            ' The labels are reset to candela and lumen first, so leaving UVC restores them.
            CandelaText = "Candela"
            CandelaAbbrev = "Cd"
            LumenText = "Lumen"
            LumenText2 = "Lumens"
            LumenAbbrev = "lm"
            ' Any value other than FootCandle and UVC is treated as lux. As a multiplier, 5 fc x
            ' 10.76391 = 53.82 lux.
            If Value = IlluminationTypes.FootCandle Then
                IllumMult = 1
                IllumTag = " fc"
            ElseIf Value = IlluminationTypes.UVC Then
                ' UVC keeps the foot-candle multiplier and tag and only relabels the candela and
                ' lumen texts to milliwatt units.
                IllumMult = 1
                IllumTag = " fc"
                CandelaText = "Milliwatts/SR"
                CandelaAbbrev = "mW/SR"
                LumenText = "Milliwatt"
                LumenText2 = "Milliwatts"
                LumenAbbrev = "mW"
            Else
                ' divide lux by 10.76391 for fc
                IllumMult = 10.76391
                IllumTag = " LUX"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Returns the L-U Summary table for a Luminaire.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteLUSummary_Indoor_HTML() As String
        ' Each report builds a new clsHTML over the DataClass current at call time; these writers
        ' do not check InitOK.
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLUSummary_Indoor
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the L-U Summary table for a Candela Table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteLUSummary_Indoor_HTML_EU() As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLUSummary_Indoor_EU
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the L-U Zonal Multipliers table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteLUZones_Indoor_HTML() As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLUZones_Indoor
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the L-U Zonal Multipliers 5 Degree increment table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteLUZones_Indoor5Deg_HTML() As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLUZones_Indoor_5Deg
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the Fixture's Lighting Classification.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteLCSTable() As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLCSTable
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the Illumination and Cd at a distance in a table.
    ''' </summary>
    ''' <param name="MountingHeight">Distance's distance.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteIllAtaDistance(ByVal MountingHeight As Single) As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteIllAtaDistance(MountingHeight)
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns a table containing the Luminaire's flood summary data.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteFloodSummary_HTML() As String
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteFloodSummary
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the candela table of the photometric data.
    ''' </summary>
    ''' <param name="DataType">The type of candela table to write.</param>
    ''' <param name="UseColors">Flag for using colors in the table.</param>
    ''' <param name="UseTableHeader">Flag for writing the table header.</param>
    ''' <param name="RoundCdValues">Flag for rounding the candela values.</param>
    ''' <param name="HorAngleIncrement">Horizontal angle increment (-1 for the original angles).</param>
    ''' <param name="VertAngleIncrement">Vertical angle increment (-1 for the original angles).</param>
    ''' <param name="AddJavaScriptLinks">Flag for adding JavaScript links.</param>
    ''' <param name="IgnoreMultiplier">Flag for ignoring the candela multiplier.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteCATable_Html(ByVal DataType As CdTableTypes, Optional ByVal UseColors As Boolean = True, Optional ByVal UseTableHeader As Boolean = True, Optional ByVal RoundCdValues As Boolean = True, Optional ByVal HorAngleIncrement As Single = -1, Optional ByVal VertAngleIncrement As Single = -1, Optional ByVal AddJavaScriptLinks As Boolean = False, Optional ByVal IgnoreMultiplier As Boolean = False) As String
        ' Unless the multiplier is ignored, Original resolves to TypeC for Type C photometry and
        ' to TypeB for every other type. With IgnoreMultiplier, Original passes through unchanged.
        If Not IgnoreMultiplier Then
            If DataType = CdTableTypes.Original Then
                If DataClass.PhotometryType = FormatTypes.TypeC Then DataType = CdTableTypes.TypeC Else DataType = CdTableTypes.TypeB
            End If
        End If
        Dim myCalcs As New clsHTML(DataClass)
        Return myCalcs.WriteCATable(DataType, UseColors, UseTableHeader, RoundCdValues, HorAngleIncrement, VertAngleIncrement, AddJavaScriptLinks, IgnoreMultiplier)
    End Function
    ''' <summary>
    ''' Returns the Average Luminance table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteAveLuminance_Html() As String
        Dim myCalcs As New clsHTML(DataClass)
        Return myCalcs.WriteAverageLuminanceTable(True)
    End Function
    ''' <summary>
    ''' Returns the Flood Lumination table.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteFloodLUTable_HTML(Optional ByVal UseColors As Boolean = True) As String
        ' Returns an empty string when no data is loaded or the data have no flood section. OrElse
        ' keeps DataClass from being read when InitOK is False.
        If Not InitOK OrElse Not DataClass.HasFloodData Then Return ""
        Dim myCalcs As New clsHTML(DataClass)
        Dim Result As String = myCalcs.WriteLUTable_Flood(UseColors)
        myCalcs = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the Roadway distribution table.
    ''' </summary>
    ''' <param name="ShowCutoff">Flag for showing the cutoff classification.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteRoadwayDist_HTML(Optional ByVal ShowCutoff As Boolean = True) As String
        ' An empty string means no data is loaded.
        If Not InitOK Then Return "" Else Return DataClass.OutDoor.WriteRoadwayDistHTML(ShowCutoff)
    End Function
    ''' <summary>
    ''' Returns the data from the Coefficients Of Utilization (COU).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteCOUTable_Html() As String
        Dim myCOU As New COU(DataClass)
        Dim Result As String = myCOU.WriteHTMLTable
        myCOU = Nothing
        Return Result
    End Function
    ''' <summary>
    ''' Returns the fixture's Glare Ratings (when supported by the photometry).
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function WriteGlareTable() As String
        Dim obj As New UK_UGITable
        Dim Result As String = obj.WriteGlareTable(DataClass)
        obj = Nothing
        Return Result
    End Function
#Region "Helpers"


    ''' <summary>
    ''' Determine the ImageFormat to use for an image as defined by an image file.
    ''' </summary>
    ''' <param name="Filename">Path to the file.</param>
    ''' <returns>An ImageFomat or Nothing.</returns>
    ''' <remarks></remarks>
    Private Function FormatFromFileName(ByVal Filename As String) As ImageFormat
        ' LCase makes ".PNG" and ".png" equal. Only ".jpg" maps to JPEG; ".jpeg" is not accepted.
        Dim ext = LCase(Path.GetExtension(Filename))
        If ext = ".png" Then Return ImageFormat.Png
        If ext = ".jpg" Then Return ImageFormat.Jpeg
        If ext = ".gif" Then Return ImageFormat.Gif
        If ext = ".bmp" Then Return ImageFormat.Bmp
        ' Unlisted extensions, and names without an extension, raise error 808.
        Err.Raise(808, "PhotomTELDENO.CheckFilename", "Specified filename not a valid image type.")
        Return Nothing
    End Function

#End Region
#Region "Values"


    ''' <summary>
    ''' Graphs the value's polar plot to an Image object and returns it.
    ''' </summary>
    ''' <param name="Title">The chart's title.</param>
    ''' <param name="CdMaxHor">Flag to plot the CdMaxHor value.</param>
    ''' <param name="Cd0_180">Flag to plot the Cd0_180 value.</param>
    ''' <param name="Cd90_270">Flag to plot the Cd90_270 value.</param>
    ''' <param name="CdUser1">The user defined value to be plotted.</param>
    ''' <param name="CdUser2">The user defined value to be plotted.</param>
    ''' <param name="CdUser3">The user defined value to be plotted.</param>
    ''' <param name="ShowLegend">if set to <c>true</c> [show legend].</param>
    ''' <param name="ShowTicks">if set to <c>true</c> [show ticks].</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <param name="ShowHorizontalAxis">if set to <c>true</c> [show horizontal axis lines].</param>
    ''' <param name="ShowOnlyRightSide">if set to <c>true</c> [show only Right Side(0-180)].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakePolarPlotToImage(ByVal Title As String, ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, ByVal Cd90_270 As Boolean, Optional ByVal CdUser1 As Single = -91, Optional ByVal CdUser2 As Single = -91, Optional ByVal CdUser3 As Single = -91, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True, Optional ByVal ShowHorizontalAxis As Boolean = False, Optional ByVal ShowOnlyRightSide As Boolean = False) As Image
        'Create a new polar plot and return a bitmap.
        If Not InitOK Then Return Nothing
        Dim retImage As Image
        ' Both branches set up the plot the same way; only the plot class differs.
        If ShowOnlyRightSide Then
            Try
                Dim MyPolarPlot As New clsPolarPlotHalf(DataClass, ss)
                MyPolarPlot.Width = Width
                MyPolarPlot.ShowLegend = ShowLegend
                MyPolarPlot.Transparent = MakeXParent
                MyPolarPlot.ShowTicks = ShowTicks
                retImage = MyPolarPlot.DrawPlot(Title, CdMaxHor, Cd0_180, Cd90_270, CdUser1, CdUser2, CdUser3, ShowHorizontalAxis)
                MyPolarPlot = Nothing
                Return retImage
            Catch
                ' Err.Description holds the caught error's text, so the original message is kept
                ' inside the 808 error.
                Err.Raise(808, "PhotomTELDENO.MakePolarPlotToImage", "Error saving output(" & Err.Description & ")")
            End Try
        Else
            Try
                Dim MyPolarPlot As New clsPolarPlot(DataClass, ss)
                MyPolarPlot.Width = Width
                MyPolarPlot.ShowLegend = ShowLegend
                MyPolarPlot.Transparent = MakeXParent
                MyPolarPlot.ShowTicks = ShowTicks
                retImage = MyPolarPlot.DrawPlot(Title, CdMaxHor, Cd0_180, Cd90_270, CdUser1, CdUser2, CdUser3, ShowHorizontalAxis)
                MyPolarPlot = Nothing
                Return retImage
            Catch
                Err.Raise(808, "PhotomTELDENO.MakePolarPlotToImage", "Error saving output(" & Err.Description & ")")
            End Try
        End If
        retImage = Nothing
        Return Nothing
    End Function
    ''' <summary>
    ''' Makes the simple polar plot to an Image object and returns it.
    ''' </summary>
    ''' <param name="LegendStyle">The style of the legend.</param>
    ''' <param name="BackColor">Color of the back.</param>
    ''' <param name="CdMaxHor">if set to <c>true</c> [cd max hor].</param>
    ''' <param name="Cd0_180">if set to <c>true</c> [cd0_180].</param>
    ''' <param name="Cd90_270">if set to <c>true</c> [cd90_270].</param>
    ''' <param name="PlotWidth">Width of the polar plot.</param>
    ''' <param name="ShowLegend">if set to <c>true</c> [show legend].</param>
    ''' <param name="ShowTicks">if set to <c>true</c> [show ticks].</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make X parent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeSimplePolarPlotToImage(ByVal LegendStyle As LegendStyle, ByVal BackColor As Color, ByVal CdMaxHor As Boolean, ByVal Cd0_180 As Boolean, ByVal Cd90_270 As Boolean, Optional ByVal PlotWidth As Integer = 290, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        If Not InitOK Then Return Nothing
        Dim myPlot As New clsSimplePolarPlot(DataClass, ss)
        Dim retImage As Image
        Try
            myPlot.Width = Width
            myPlot.ShowLegend = ShowLegend
            myPlot.Transparent = MakeXParent
            myPlot.ShowTicks = ShowTicks
            retImage = myPlot.DrawPlot(LegendStyle, BackColor, CdMaxHor, Cd0_180, Cd90_270, PlotWidth)
            Return retImage
        Catch
            Err.Raise(808, "PhotomTELDENO.MakeSimplePolarPlot", "Error saving output(" & Err.Description & ")")
        Finally
            ' Clearing retImage here does not change the image already chosen by the Return in the
            ' Try block.
            retImage = Nothing
            myPlot = Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Graphs the value's line plot to an Image object and returns it.
    ''' </summary>
    ''' <param name="ShowMaxCandela">Flag to plot the MaximumCandela in the H-45 plane.</param>
    ''' <param name="GraphTitle">Graph's title data.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeLineChartToImage(ByVal ShowMaxCandela As Boolean, Optional ByVal GraphTitle As String = "", Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        If Not InitOK Then Return Nothing
        Dim MyGraph As New clsCartesion(DataClass, ss)
        Try
            MyGraph.Width = Width
            MyGraph.ShowLegend = ShowLegend
            MyGraph.Transparent = MakeXParent
            MyGraph.ShowTicks = ShowTicks
            ' DrawPlot runs first with no graphics context, and RastorImage is read only after it.
            MyGraph.DrawPlot(Nothing, ShowMaxCandela, GraphTitle)
            Return MyGraph.RastorImage
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLineChartToImage", "Error saving output(" & Err.Description & ")")
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Graphs the value's line plot to an Image object that inherits its image from Graphics object.
    ''' </summary>
    ''' <param name="GraphicsContext">The Graphics object context to draw on.</param>
    ''' <param name="ShowMaxCandela">Flag to plot the MaximumCandela in the H-45 plane.</param>
    ''' <param name="GraphTitle">Graph's title data.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    Public Function MakeLineChart(ByVal GraphicsContext As Graphics, ByVal ShowMaxCandela As Boolean, Optional ByVal GraphTitle As String = "", Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Graphics
        If Not InitOK Then Return Nothing
        Dim pc As New clsCartesion(DataClass, ss)
        Try
            pc.Width = Width
            pc.ShowLegend = ShowLegend
            pc.Transparent = MakeXParent
            pc.ShowTicks = ShowTicks
            ' Draws on the caller's Graphics; the Graphics returned is whatever DrawPlot returns.
            Return pc.DrawPlot(GraphicsContext, ShowMaxCandela, GraphTitle)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLineChart", "Error saving output(" & Err.Description & ")")
            Return Nothing
        End Try
    End Function
#End Region
#Region "Floodlight Values"
    ''' <summary>
    ''' Plots an iso crossing angle chart and view angle using Flood beam information.
    ''' </summary>
    ''' <param name="GraphTitle">Graph's Title data.</param>
    ''' <param name="PlotLinesAsPercent">Comma seperated list of percent lines to crossing data.</param>
    ''' <param name="ShowMaxCdPoint">Show candelea maximum point value.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <param name="MaxAngle">Maximum angle to graph (range between 10-90).</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeISOCAChartToImage(Optional ByVal GraphTitle As String = "", Optional ByVal PlotLinesAsPercent As String = "90, 75 ,60, 50, 40, 30, 20, 10", Optional ByVal ShowMaxCdPoint As Boolean = False, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True, Optional ByVal MaxAngle As Single = 90) As Image
        ' Needs flood data as well as loaded data, otherwise returns Nothing. There is no Try
        ' here, so drawing errors reach the caller unwrapped.
        If Not InitOK OrElse Not DataClass.HasFloodData Then Return Nothing
        Dim ICC As New clsIsoCA(DataClass, ss)
        ICC.Width = Width
        ICC.ShowLegend = ShowLegend
        ICC.Transparent = MakeXParent
        ICC.ShowTicks = ShowTicks
        ' MaxAngle is passed through as given; the 10-90 range in the documentation is not checked
        ' here.
        Return ICC.DrawPlot("", GraphTitle, PlotLinesAsPercent, ShowMaxCdPoint, MaxAngle)
    End Function
    ''' <summary>
    ''' Graphs the Coefficients of Utilization (COU) Curve to an Image object and returns it.
    ''' </summary>
    ''' <param name="GraphTitle">The grapsh title data.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeCOUCurveToImage(Optional ByVal GraphTitle As String = "", Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        ' Same flood-data requirement as the iso crossing angle chart.
        If Not InitOK OrElse Not DataClass.HasFloodData Then Return Nothing
        Dim COU As New clsCOUCurve(DataClass, ss)
        Try
            COU.Width = Width
            COU.ShowLegend = ShowLegend
            COU.Transparent = MakeXParent
            COU.ShowTicks = ShowTicks
            Return COU.DrawPlot(GraphTitle)
        Catch ex As Exception
            ' Only the message is kept; the 808 error replaces the original exception.
            Err.Raise(808, "PhotomTELDENO.MakeCOUCurve", ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Graphs the lighting contours/isolines using foot candle data to an Image object and returns it.
    ''' </summary>
    ''' <param name="Title">Title of the graph.</param>
    ''' <param name="MH">Mounting height.</param>
    ''' <param name="GridWidthINT">Delta falloff as integer.</param>
    ''' <param name="PlotLines">Comma seperated list of foot candle values for isolines to plot.</param>
    ''' <param name="ShowISOLines">Show the lightning contours/isolines as points with values or not.</param>
    ''' <param name="ShowLinearShade">Show the area under the curve as linear shade filled area (points instead of filled area)</param>
    ''' <param name="ShowRoadway">if set to <c>true</c> [show roadway].</param>
    ''' <param name="LLF">Loss Light Factor .1 to 1 provides more or less falloff visibility of the dropoff of the lightning contours/isolines (default 1).</param>
    ''' <param name="ShadeColorINT">Type of shade color to use(simular ot real aerial, BLACK to white etc.</param>
    ''' <param name="ShowMaxCd">Show maximum candela mark.</param>
    ''' <param name="PlotHalfCdLine">Plot .5*MaxFC line(.8*MaxFC for Wide Cones, 1.8 times degrees NEMA value for Narrow and Medium Cones).</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeISOFCChartToImage(Optional ByVal Title As String = "", Optional ByVal MH As Single = 10, Optional ByVal GridWidthINT As Single = 6, Optional ByVal PlotLines As String = "20, 10, 5, 1, 0.5, 0.1", Optional ByVal ShowISOLines As Boolean = True, Optional ByVal ShowLinearShade As Boolean = False, Optional ByVal ShowRoadway As Boolean = False, Optional ByVal LLF As Single = 1, Optional ByVal ShadeColorINT As Enums.ShadeStyles = ShadeStyles.WhiteToBack, Optional ByVal ShowMaxCd As Boolean = False, Optional ByVal PlotHalfCdLine As Boolean = False, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        ' Unlike the crossing angle and COU charts, this chart does not require flood data.
        If Not InitOK Then Return Nothing
        Try
            Dim MyIso As New clsIsoFC(DataClass, ss)
            MyIso.Width = Width
            MyIso.ShowLegend = ShowLegend
            MyIso.Transparent = MakeXParent
            MyIso.ShowTicks = ShowTicks
            Return MyIso.DrawPlot(Title, MH, GridWidthINT, PlotLines, ShowISOLines, ShowLinearShade, ShowRoadway, LLF, ShadeColorINT, ShowMaxCd, PlotHalfCdLine)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeISOFCChartToImage", ex.Message)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Graphs the lighting contours/isolines with Background image tilt compensation, ability to turn on or off contour labels and show only the mximum FC using foot candle data to an Image object, and returns it.
    ''' </summary>
    ''' <param name="GraphTitle">Title of the graph.</param>
    ''' <param name="MountHeight">Mounting height.</param>
    ''' <param name="GridWidthINT">Delta falloff as integer.</param>
    ''' <param name="PlotLines">Comma seperated list of foot candle values for isolines to plot.</param>
    ''' <param name="TiltTB">Tilt percentage as T-B pecent.</param>
    ''' <param name="LocationINT">Image Location-X-location along the tilt as a percent.</param>
    ''' <param name="fcPinX">X coordinate of point where TempFc is known.</param>
    ''' <param name="fcPinY">Y coordinate of point where TempFc is known.</param>
    ''' <param name="UseStreetLabels">if set to <c>true</c> [use roadway lables].</param>
    ''' <param name="UseMaxFCLine">if set to <c>true</c> [show MaxFc level].</param>
    ''' <param name="LLF">Loss Light Factor .1 to 1 provides more or less falloff visibility of the dropoff of the lightning contours/isolines (default 1).</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeISOFCChartLRGToImage(ByVal GraphTitle As String, Optional ByVal MountHeight As Single = 10, Optional ByVal GridWidthINT As Integer = 6, Optional ByVal PlotLines As String = "24, 20,15 ,10 ,5 ,2, 1, 0.5, 0.1", Optional ByVal TiltTB As Single = 0, Optional ByVal LocationINT As Single = 6, Optional ByVal fcPinX As Single = -1, Optional ByVal fcPinY As Single = -1, Optional ByVal UseStreetLabels As Boolean = False, Optional ByVal UseMaxFCLine As Boolean = False, Optional ByVal LLF As Single = 1, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        If Not InitOK Then Return Nothing
        Dim DC As DataClass
        ' Only a non-zero tilt goes through the tilt and conversion path; zero draws straight from
        ' the loaded data.
        Dim origB As BPhotometry = Nothing
        Dim origC As CPhotometry = Nothing
        If TiltTB <> 0 Then
            DC = DataClass
            origB = DataClass.B
            origC = DataClass.C
            DC.B = CType(DataClass.B.Clone, BPhotometry)
            DC.C = CType(DataClass.C.Clone, CPhotometry)
            ' The B table is tilted before CovertBtoC runs on the same DC, so the conversion works
            ' on the tilted table. The two steps must stay in this order.
            DC.B.TiltTypeBCdTable(TiltTB)
            Dim myWebConversion As New WebConversions(DC)
            myWebConversion.CovertBtoC()
        Else
            DC = DataClass
        End If

        Dim MyIso As New clsIsoFCLarge(DC, ss)
        MyIso.Width = Width
        MyIso.ShowLegend = ShowLegend
        MyIso.Transparent = MakeXParent
        MyIso.ShowTicks = ShowTicks
        ' TiltTB is also passed to DrawPlot, after the tables have already been tilted.
        Try
            Return MyIso.DrawPlot(GraphTitle, MountHeight, GridWidthINT, PlotLines, TiltTB, LocationINT, fcPinX, fcPinY, UseStreetLabels, UseMaxFCLine, LLF)
        Finally
            If TiltTB <> 0 Then
                DataClass.B = origB
                DataClass.C = origC
            End If
        End Try
    End Function
    ''' <summary>
    ''' Graphs the DataClass.AngleTypes.Field and .Beam cones to an image object cand returns it.
    ''' </summary>
    ''' <param name="GraphTitle">The graph's Title.</param>
    ''' <param name="MountHeight">Mounting height.</param>
    ''' <param name="Angle">The type of angle to graph.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <param name="TargetFC">The Target FC.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeIllConePlotToImage(Optional ByVal GraphTitle As String = "", Optional ByVal MountHeight As Single = 10, Optional ByVal Angle As Enums.FloodAngleTypes = FloodAngleTypes.Field, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True, Optional ByVal TargetFC As Single = 0) As Image
        If Not InitOK Then Return Nothing
        Try
            Dim MyCurve As New clsILLConePlot(DataClass, ss)
            MyCurve.Width = Width
            MyCurve.ShowLegend = ShowLegend
            MyCurve.Transparent = MakeXParent
            MyCurve.ShowTicks = ShowTicks
            Return MyCurve.DrawPlot(GraphTitle, MountHeight, Angle, TargetFC)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeIllConePlotToImage", "Error saving output(" & ex.Message & ")")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Graphs the Average Illumination on a Target Plane as LCS and returns it.
    ''' </summary>
    ''' <param name="GraphTitle">The title to be displayed on the graph.</param>
    ''' <param name="ShowMaxCd">Flag to turn on max candela.</param>
    ''' <param name="a">A Constant for plots by other standards, normaly 255(Default)</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="ShowTicks">Flag for showing tick marks.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeLCSGraphToImage(Optional ByVal GraphTitle As String = "", Optional ByVal ShowMaxCd As Boolean = True, Optional ByVal a As Single = 255, Optional ByVal ShowLegend As Boolean = True, Optional ByVal ShowTicks As Boolean = True, Optional ByVal Width As Integer = 290, Optional ByVal MakeXParent As Boolean = True) As Image
        If Not InitOK Then Return Nothing
        Try
            Dim MyCurve As New clsLCSGraph(DataClass, ss)
            MyCurve.Width = Width
            MyCurve.ShowLegend = ShowLegend
            MyCurve.Transparent = MakeXParent
            MyCurve.ShowTicks = ShowTicks
            Return MyCurve.DrawPlot(ShowMaxCd, GraphTitle, a)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLCSGraphToImage", "Error creating output(" & ex.Message & ")")
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Graphs the original Cd vs Lumen data as a line chart and returns an image.
    ''' </summary>
    ''' <param name="GraphTitle">The title to be displayed on the graph.</param>
    ''' <param name="ShowMaxCd">Flag to turn on max candela legend data.</param>
    ''' <param name="ShowLegend">Flag for showing a legend.</param>
    ''' <param name="Width">The width of the image.</param>
    ''' <param name="MakeXParent">if set to <c>true</c> [make the bitmap transparent].</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MakeSimpleLCSGraphToImage(Optional ByVal GraphTitle As String = "", Optional ByVal ShowMaxCd As Boolean = True, Optional ByVal ShowLegend As Boolean = True, Optional ByVal Width As Integer = 180, Optional ByVal MakeXParent As Boolean = True) As Image
        If Not InitOK Then Return Nothing
        Try
            Dim MyCurve As New clsSimpleLCSPlot(DataClass, ss)
            MyCurve.Width = Width
            MyCurve.ShowLegend = ShowLegend
            MyCurve.Transparent = MakeXParent
            ' Width is set on the plot and also passed to DrawPlot. This chart has no ShowTicks
            ' option.
            Return MyCurve.DrawPlot(ShowMaxCd, GraphTitle, Width)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeSimpleLCSGraphToImage", "Error creating output(" & ex.Message & ")")
        End Try
        Return Nothing
    End Function
#End Region
End Class
