' Holds one loaded photometric data set behind a single facade. The parse methods build a fresh
' DataClass from IES, Eulumdat or OWL text, and the save methods turn it back into IES or Eulumdat
' text. The report and plot methods pass that DataClass, with the shared session settings, to a
' new writer or plot object on each call. InitOK records whether the last parse returned an empty
' error string, and most plot methods return Nothing without it. Parsing and saving need a prior
' successful ValidateLicenseFile or ValidateLicenseGUID call. Units are re-applied after every
' parse because their setters read the newly loaded data.
Option Explicit On
Option Strict On


Imports System.Drawing
Imports System.IO
Imports Photometry = PhotometryTELDENO
Imports PhotometryTELDENO.Enums

Public Class PhotomTeldeno


    ''' <summary>
    ''' Session settings handed to every plot object built below; the SessionSettings property swaps
    ''' this instance, so later plots use the new settings.
    ''' </summary>
    Private ss As New SessionSettings
    ''' <summary>
    ''' Gate for the plot and flood/roadway report methods, which return Nothing or an empty string
    ''' while it is False. The DataClass setter sets it from non-null, and the parse methods then
    ''' overwrite it with the parse result.
    ''' </summary>
    Private InitOK As Boolean

    ''' <summary>
    ''' Builds an empty DataClass bound to this object before the unit properties are set; the order
    ''' matters because the illumination setter writes into DataClass.Report and would fail on a
    ''' null DataClass.
    ''' </summary>
    Sub New()
        DataClass = New DataClass(Me)
        UnitsOfDistance = Photometry.Enums.DistanceTypes.Feet
        UnitsOfIlumination = Photometry.Enums.IlluminationTypes.FootCandle
        ' HTML line break by default; the NewLineTextType getter reports HTML for any value other
        ' than CRLF.
        cLine = "<br/>"
    End Sub

    ''' <summary>
    ''' Wraps an already populated DataClass and marks it ready at once, with no parse step; units
    ''' and the newline style are left as they are.
    ''' </summary>
    Sub New(ByVal myDataClass As Photometry.DataClass)
        DataClass = myDataClass
        InitOK = True
    End Sub


    ''' <summary>
    ''' Reads and parses a file from disk into a new DataClass. The returned string is the parser's
    ''' error text, where empty means success. Example: a readable file gives "", so InitOK becomes
    ''' True and the plots work; any message leaves InitOK False.
    ''' </summary>
    Public Function ParseFile(ByVal FileName As String, ByVal ParseComplete As Boolean, Optional ByVal ApplyCdMultFactor As Boolean = True) As String
        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        MyDeBug = ""
        ' A new DataClass for every parse, so nothing from an earlier file carries over; the
        ' setter briefly sets InitOK True.
        Me.DataClass = New Photometry.DataClass(Me)
        ' Cleared straight after the assignment so a failing parse cannot leave the object marked
        ' ready.
        InitOK = False
        Dim objFileParse As New PhotometryTELDENO.clsFileParse(DataClass)
        Dim Ret As String = objFileParse.OpenFile(FileName, ParseComplete, "", ApplyCdMultFactor)
        InitOK = Ret = ""
        ' Pushes the current unit choices back through the property setters. This must come after
        ' parsing, because the setters test the new data's radiometric, photon and UVC flags and
        ' rebuild the report labels on it.
        UnitsOfIlumination = Photometry.IllumType
        UnitsOfDistance = Photometry.DistType

        Return Ret
    End Function


    ''' <summary>
    ''' Parses in-memory text with the parser chosen by FileType: IESNA91 uses clsFileParse,
    ''' Eulumdat uses clsFileEulumdat, and OWLPhotometry uses clsFileOWL. When FileName is empty, a
    ''' file name is also derived for the loaded data.
    ''' </summary>
    Public Function ParseFileFromString(ByVal Text As String, ByVal ParseComplete As Boolean, ByVal ApplyCdMultFactor As Boolean, ByVal FileType As Photometry.Enums.FileTypes, ByVal FileName As String) As String
        Dim ret As String = ""
        ' Extension used for a derived file name; the Eulumdat and OWL branches replace it with
        ' ".ldt" or ".pho".
        Dim ext As String = ".ies"
        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        MyDeBug = ""
        Me.DataClass = New Photometry.DataClass(Me)
        InitOK = False

        If FileType = Photometry.Enums.FileTypes.IESNA91 Then
            Dim objFileParse As New PhotometryTELDENO.clsFileParse(DataClass)
            ret = objFileParse.OpenFileFromString(Text, ParseComplete, "", ApplyCdMultFactor, FileName)
        ElseIf FileType = Photometry.Enums.FileTypes.Eulumdat Then
            Dim efile As New PhotometryTELDENO.clsFileEulumdat(DataClass)
            ret = efile.OpenFileFromString(Text, ParseComplete, "", ApplyCdMultFactor, FileName)
            ext = ".ldt"
        ElseIf FileType = Enums.FileTypes.OWLPhotometry Then
            Dim o As New PhotometryTELDENO.clsFileOWL(DataClass)
            ret = o.OpenFileFromString(Text, ParseComplete, "", ApplyCdMultFactor, FileName)
            ext = ".pho"
        End If

        Dim hp As New PhotometryTELDENO.clsFileHelper()
        ' Only an empty caller name triggers derivation, falling back through the LUMCAT keyword,
        ' then the TEST keyword, then "PhotometricFile". Example: Eulumdat text with no name and
        ' both keywords empty yields the normalized "PhotometricFile" plus ".ldt". A name the
        ' caller supplied is only passed to the parser.
        If String.IsNullOrEmpty(FileName) Then
            If String.IsNullOrEmpty(FileName) Then FileName = Me.DataClass.KeyWords.LUMCAT
            If String.IsNullOrEmpty(FileName) Then FileName = Me.DataClass.KeyWords.TEST
            If String.IsNullOrEmpty(FileName) Then FileName = "PhotometricFile"
            Me.DataClass.Filename = hp.NormalizeTextForFileName(FileName) & ext
        End If
        hp = Nothing

        InitOK = ret = ""
        UnitsOfIlumination = Photometry.IllumType
        UnitsOfDistance = Photometry.DistType

        Return ret
    End Function

    ''' <summary>
    ''' Parses text as IESNA only and then always overwrites DataClass.Filename. The name comes from
    ''' LUMCAT, else TEST, else "PhotometricFile", normalized, with ".ies" appended.
    ''' </summary>
    Public Function ParseFileFromString(ByVal Text As String, ByVal ParseComplete As Boolean, Optional ByVal ApplyCdMultFactor As Boolean = True) As String
        Dim ret As String = ""
        If Not IsValidated Then Throw New Exception("License information not found.(PhotomTELDENO.UserLicense)")
        MyDeBug = ""
        Me.DataClass = New Photometry.DataClass(Me)
        InitOK = False
        Dim objFileParse As New PhotometryTELDENO.clsFileParse(DataClass)

        ' The parser receives an empty file name, so the keyword-based name below is the only one
        ' the loaded data gets.
        ret = objFileParse.OpenFileFromString(Text, ParseComplete, "", ApplyCdMultFactor, "")


        Dim FileName As String = Me.DataClass.KeyWords.LUMCAT
        Dim hp As New PhotometryTELDENO.clsFileHelper()
        If String.IsNullOrEmpty(FileName) Then FileName = Me.DataClass.KeyWords.TEST
        If String.IsNullOrEmpty(FileName) Then FileName = "PhotometricFile"
        Me.DataClass.Filename = hp.NormalizeTextForFileName(FileName) & ".ies"
        hp = Nothing

        InitOK = ret = ""
        UnitsOfIlumination = Photometry.IllumType
        UnitsOfDistance = Photometry.DistType
        Return ret
    End Function

    ''' <summary>
    ''' Reports success without doing any work; both ByRef arguments are left as passed.
    ''' </summary>
    Public Function RunCalculations(ByRef OutDoor As Boolean, ByRef Flood As Boolean) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The loaded data that every report, plot and save method reads. Assigning it sets InitOK to
    ''' whether the value is non-null.
    ''' </summary>
    Public Property DataClass() As Photometry.DataClass
        Set(ByVal Value As DataClass)
            m_DataClass = Value
            InitOK = Not IsNothing(m_DataClass)
        End Set
        Get
            Return m_DataClass
        End Get
    End Property
    Private m_DataClass As Photometry.DataClass

    Public Property SessionSettings() As Photometry.SessionSettings
        Set(ByVal Value As SessionSettings)
            ss = Value
        End Set
        Get
            Return ss
        End Get
    End Property

    ''' <summary>
    ''' Opens a file with ParseComplete False and passes SearchText to the parser, returning the
    ''' parser's string. It replaces the loaded DataClass, makes no license check and does not reset
    ''' InitOK after the setter.
    ''' </summary>
    Public Function SearchFile(ByVal File As String, ByVal SearchText As String) As String
        Me.DataClass = New Photometry.DataClass(Me)
        Dim objFileParse As New PhotometryTELDENO.clsFileParse(DataClass)
        Return objFileParse.OpenFile(File, False, SearchText, True)
    End Function

    ''' <summary>
    ''' Writes the loaded data as IES text in the coordinate system and distance unit the caller
    ''' asks for. Failures surface as raised errors, so a normal return is always True.
    ''' </summary>
    Public Function SaveFile(ByVal FileName As String, ByVal CoordType As PhotometryTELDENO.Enums.CoordSystemTypes, Optional ByVal MeasureUnit As PhotometryTELDENO.Enums.DistanceTypes = Photometry.Enums.DistanceTypes.Feet) As Boolean
        ' Err.Raise throws, so nothing below runs when no license has been validated.
        If Not IsValidated Then Err.Raise(&H80040000, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuild As New PhotometryTELDENO.clsFileBuild(Me.DataClass)
        ' The cast converts CoordType to the builder's CoordSystem by its underlying numeric
        ' value, so the two enums must keep matching values.
        Dim sFile As String = FileBuild.BuildFile_IES(CType(CoordType, Photometry.clsFileBuild.CoordSystem), MeasureUnit)
        ' StreamWriter with a path creates the file or overwrites an existing one.
        Dim Writer As New StreamWriter(FileName)
        Writer.Write(sFile)
        Writer.Flush()
        Writer.Close()
        Return True
    End Function

    ''' <summary>
    ''' Writes IES text in the coordinate system and unit stored in the loaded data, so the output
    ''' follows the source's own layout.
    ''' </summary>
    Public Function SaveFile(ByVal FileName As String) As Boolean
        If Not IsValidated Then Err.Raise(&H80040000, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuild As New PhotometryTELDENO.clsFileBuild(Me.DataClass)
        Dim sFile As String = FileBuild.BuildFile_IES(CType(Me.DataClass.PhotometryType, Photometry.clsFileBuild.CoordSystem), Me.DataClass.UOM)
        Dim Writer As New StreamWriter(FileName)
        Writer.Write(sFile)
        Writer.Flush()
        Writer.Close()
        Return True
    End Function

    ''' <summary>
    ''' Returns the same IES text as the one-argument SaveFile without touching the disk.
    ''' </summary>
    Public Function SaveFileAsString() As String
        If Not IsValidated Then Err.Raise(&H80040000, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuild As New PhotometryTELDENO.clsFileBuild(Me.DataClass)
        Dim sFile As String = FileBuild.BuildFile_IES(CType(Me.DataClass.PhotometryType, Photometry.clsFileBuild.CoordSystem), Me.DataClass.UOM)
        Return sFile
    End Function

    ''' <summary>
    ''' Writes the loaded data in Eulumdat layout; the builder takes no coordinate or unit choice
    ''' for this format.
    ''' </summary>
    Public Function SaveFileAsEulumdatFile(ByVal FileName As String) As Boolean
        If Not IsValidated Then Err.Raise(&H80040000, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuild As New PhotometryTELDENO.clsFileBuild(Me.DataClass)
        Dim sFile As String = FileBuild.BuildFile_LDT()
        Dim Writer As New StreamWriter(FileName)
        Writer.Write(sFile)
        Writer.Flush()
        Writer.Close()
        Return True
    End Function

    ''' <summary>
    ''' Returns the Eulumdat text that SaveFileAsEulumdatFile would write.
    ''' </summary>
    Public Function SaveFileAsEulumdatString() As String
        If Not IsValidated Then Err.Raise(&H80040000, "PhotomTELDENO.UserLicense", "This feature is not supported by the current user license scheme.")
        Dim FileBuild As New PhotometryTELDENO.clsFileBuild(Me.DataClass)
        Dim sFile As String = FileBuild.BuildFile_LDT()
        Return sFile
    End Function

    ''' <summary>
    ''' Replaces CRLF pairs only; a lone line feed or carriage return stays as it is.
    ''' </summary>
    Public Function ToHTML(ByVal Text As String) As String
        Return Replace(Text, vbCrLf, "<br>")
    End Function

    Public ReadOnly Property Version() As String
        Get
            Return FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMajorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileMinorPart & "." & FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileBuildPart
        End Get
    End Property

    ''' <summary>
    ''' Saves an image in the format implied by the file extension. Any failure, including an
    ''' unsupported extension, comes back as a new Exception whose message starts with "Error saving
    ''' to file.".
    ''' </summary>
    Public Function ImageToFile(ByVal img As System.Drawing.Image, ByVal fileName As String) As Boolean
        Try
            'Resolve the image type for the image and 
            'call the save method with the resolved type
            img.Save(fileName, FormatFromFileName(fileName))

            Return True

        Catch exp As Exception

            Throw New Exception("Error saving to file. " & exp.Message)

        End Try
    End Function

    ''' <summary>
    ''' Reads a license file only while no license has been validated. The trimmed first line must
    ''' equal a fixed key; the next two lines are read and discarded. Read errors and a key mismatch
    ''' are both raised, so a normal return after a check means success.
    ''' </summary>
    Public Function ValidateLicenseFile(ByVal Filename As String) As Boolean
        If IsValidated = False Then
            Dim B As Boolean = False
            IsValidated = False
            Try
                Dim SR As StreamReader = File.OpenText(Filename)
                If Trim(SR.ReadLine) = "{5D322C81-CA6C-47c9-BA35-412BA9069617}" Then
                    B = True
                End If
                SR.ReadLine()
                SR.ReadLine()
                SR.Close()
            Catch ex As Exception
                ' Wraps any file error, such as a missing file or denied access, in a raised error
                ' that carries the original message.
                Err.Raise(&H80040000, "PhotomTELDENO.UserLicense.LicenseFile", "License information created an error. " & ex.Message)
            End Try
            IsValidated = B
            If IsValidated = False Then
                Err.Raise(&H80040000, "PhotomTELDENO.UserLicense.LicenseFile", "License information not found")
            End If
            Return B
        End If
    End Function

    ''' <summary>
    ''' Accepts exactly one of two fixed, concatenated key strings. IsValidated is cleared first, so
    ''' a wrong key also revokes an earlier validation.
    ''' </summary>
    Public Function ValidateLicenseGUID(ByVal GUIDstring As String) As Boolean
        Dim B As Boolean = False
        IsValidated = False
        B = (GUIDstring = "{B06754C9-5A2C-4230-B5E5-3FD4345B02CA}{69FDBED1-B8BE-43f4-883F-1BCA29C9F86E}")
        If B = False Then
            B = (GUIDstring = "{E673BA55-6223-4a76-BA4D-99E99EFC65C9}{98D1DF23-065A-431e-8790-D8119396F25C}")
        End If
        If B = False Then
            ' A mismatch raises instead of returning False, so the method only returns normally
            ' with True.
            Err.Raise(&H80040000, "PhotomTELDENO.UserLicense.GUID", "License key not found.")
        Else
            IsValidated = True
        End If
        Return B
    End Function

    ''' <summary>
    ''' Sets the distance unit and the multiplier and tag that reports use. Example: with metres,
    ''' DistMult is 0.3048, so a 10 ft length shows as 3.048 M.
    ''' </summary>
    Public Property UnitsOfDistance() As DistanceTypes
        Set(ByVal Value As DistanceTypes)
            ' A zero value, which is no named unit, falls back to feet.
            If Value = 0 Then Value = DistanceTypes.Feet
            DistType = Value
            If DistType = DistanceTypes.Feet Then
                DistMult = 1.0
                DistTag = "ft"
            Else
                DistMult = 0.3048
                DistTag = "M"
            End If
            ' Radiometric data always reports in metres, whatever unit was asked for; the test
            ' needs DataClass, so it is skipped while none is loaded.
            If Not IsNothing(DataClass) AndAlso DataClass.IsRadiometricData Then
                DistMult = 0.3048
                DistTag = "M"
            End If
        End Set
        Get
            Return DistType
        End Get
    End Property

    ''' <summary>
    ''' Chooses the line break written into text output: CRLF for plain text and "&lt;BR&gt;" for
    ''' HTML.
    ''' </summary>
    Public Property NewLineTextType() As NewLineTextTypes
        Get
            If cLine = vbCrLf Then
                Return NewLineTextTypes.PlainText
            Else
                Return NewLineTextTypes.HTML
            End If

        End Get
        Set(ByVal value As NewLineTextTypes)
            If value = NewLineTextTypes.PlainText Then
                cLine = vbCrLf
            Else
                cLine = "<BR>"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the illumination unit and rewrites the wording, abbreviations, multiplier and tag in
    ''' the loaded data's report. It needs a loaded DataClass, and a non-empty UVC keyword forces
    ''' UVC whatever was asked for.
    ''' </summary>
    Public Property UnitsOfIlumination() As IlluminationTypes
        Set(ByVal Value As IlluminationTypes)
            If DataClass.KeyWords.UVC <> "" Then
                Value = Photometry.Enums.IlluminationTypes.UVC
            End If
            With DataClass.Report
                ' Every label is reset to its photometric wording first, so switching units never
                ' leaves labels from an earlier choice.
                .luminanceText = "Luminance"
                .IlluminanceText = "Illuminance"
                .FootCandleText = "Footcandle"
                .CandelaText = "Candela"
                .CandelaAbbrev = "Cd"
                .LumenText = "Lumen"
                .LumensText = "Lumens"
                .LumenAbbrev = "lm"

                ' The radiometric branch replaces the labels and takes IllumTag from the data's
                ' irradiance units when present; it leaves IllumMult at its previous value.
                If Not IsNothing(DataClass) AndAlso DataClass.IsRadiometricData Then

                    'set up radiometric units
                    If Not String.IsNullOrEmpty(DataClass.IrradianceUnits) Then .IllumTag = DataClass.IrradianceUnits
                    If Not String.IsNullOrEmpty(DataClass.IntensityUnits) Then
                        .CandelaText = DataClass.IntensityUnits
                        .CandelaAbbrev = DataClass.IntensityUnits
                    End If

                    ' Derives the flux label from the intensity abbreviation by splitting on "/".
                    ' Photon units keep the first two parts, for example "umol/s/sr" becomes
                    ' "umol/s". Other units keep only the first part, so "W / sr" becomes "W".
                    ' Without a "/" the whole abbreviation is used.
                    Dim sTempLumenText As String = .CandelaAbbrev
                    If .CandelaAbbrev.Contains("/") Then
                        Dim Abb() As String = .CandelaAbbrev.Split(New Char() {"/"c})
                        If DataClass.IsPhotonUnits Then
                            sTempLumenText = String.Format("{0}/{1}", Abb(0).Trim, Abb(1).Trim)
                        Else
                            sTempLumenText = Abb(0).Trim
                        End If
                    End If

                    .LumenText = sTempLumenText
                    .LumensText = sTempLumenText
                    .LumenAbbrev = sTempLumenText

                    .LuminousText = "Radiant"
                    .PhotometricText = "Radiometric"
                    .PolarCandelaText = "Radiant Intensity"
                    .ISOCandelaText = .CandelaText
                    .ISOIlluminanceText = "Isoirradiance"
                    .FootCandleText = "Irradiance"
                    .IlluminanceText = "Irradiance"
                    .luminanceText = "Radiance"
                    ' Photon data gets photon wording for the polar and iso-irradiance titles on
                    ' top of the radiometric labels.
                    If DataClass.IsPhotonUnits Then
                        .PolarCandelaText = "Photosynthetic Photon Intensity"
                        .ISOIlluminanceText = "Photon Flux Density"
                    End If
                ElseIf Value = IlluminationTypes.FootCandle Then
                    .IllumMult = 1.0
                    .IllumTag = " fc"
                ElseIf Value = IlluminationTypes.UVC Then
                    .IllumMult = 1.0
                    .IllumTag = " fc"
                    .CandelaText = "Milliwatts/SR"
                    .CandelaAbbrev = "mW/SR"
                    .LumenText = "Milliwatt"
                    .LumensText = "Milliwatts"
                    .LumenAbbrev = "mW"
                Else
                    ' Any other value is lux: 1 fc equals 10.76391 lx, so 2 fc shows as about
                    ' 21.53 LUX.
                    .IllumMult = 10.76391
                    .IllumTag = " LUX"
                End If

            End With
            ' The stored value is the one after any UVC override, so the getter reports the unit
            ' that was actually applied.
            IllumType = Value
        End Set
        Get
            Return IllumType
        End Get
    End Property

    ''' <summary>
    ''' This and the following HTML report methods each build a new clsHTML over the current
    ''' DataClass and return its markup. They do not check InitOK.
    ''' </summary>
    Public Function WriteLUSummary_Indoor_HTML() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLUSummary_Indoor
    End Function

    Public Function WriteLUSummary_Indoor_HTML_EU() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLUSummary_Indoor_EU
    End Function

    Public Function WriteLUZones_Indoor_HTML() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLUZones_Indoor
    End Function

    Public Function WriteLUZones_Indoor5Deg_HTML() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLUZones_Indoor_5Deg()
    End Function

    Public Function WriteLCSTable() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLCSTable()
    End Function

    Public Function WriteIllAtaDistance(ByVal MountingHeight As Single) As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteIllAtaDistance(MountingHeight)
    End Function

    Public Function WriteFloodSummary_HTML() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteFloodSummary()
    End Function

    ''' <summary>
    ''' Builds the candela table as HTML. When the caller passes Default and IgnoreMultiplier is
    ''' False, the table type follows the data: Type C photometry gives a TypeC table, and any other
    ''' gives TypeB. With IgnoreMultiplier True, Default is passed on unchanged. A value of -1 for
    ''' either increment is forwarded as it is.
    ''' </summary>
    Public Function WriteCATable_Html(ByVal DataType As CdTableTypes,
                                      Optional UseColors As Boolean = True,
                                      Optional ByVal UseTableHeader As Boolean = True,
                                      Optional ByVal RoundCdValues As Boolean = True,
                                      Optional ByVal HorAngleIncrement As Single = -1,
                                      Optional ByVal VertAngleIncrement As Single = -1,
                                      Optional ByVal AddJavaScriptLinks As Boolean = False,
                                      Optional ByVal IgnoreMultiplier As Boolean = False) As String
        If IgnoreMultiplier = False Then
            If DataType = CdTableTypes.Default Then 'User did not supply a type
                If Me.DataClass.PhotometryType = CoordSystemTypes.TypeC Then
                    DataType = CdTableTypes.TypeC
                Else
                    DataType = CdTableTypes.TypeB
                End If
            End If
        End If

        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteCATable(DataType, UseColors, UseTableHeader, RoundCdValues, HorAngleIncrement, VertAngleIncrement, AddJavaScriptLinks, IgnoreMultiplier)
    End Function

    Public Function WriteAveLuminance_Html() As String
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteAverageLuminanceTable(True)
    End Function


    ''' <summary>
    ''' Returns an empty string unless a successful parse has loaded data that has flood data.
    ''' </summary>
    Public Function WriteFloodLUTable_HTML(Optional ByVal UseColors As Boolean = True) As String
        If Not InitOK Or Not DataClass.HasFloodData Then Return ""
        Dim Writer As New clsHTML(DataClass)
        Return Writer.WriteLUTable_Flood(UseColors)
    End Function

    ''' <summary>
    ''' The roadway distribution comes from the data's own OutDoor object instead of clsHTML; it
    ''' returns empty before a successful parse.
    ''' </summary>
    Public Function WriteRoadwayDist_HTML(Optional ByVal ShowCutoff As Boolean = True) As String
        If Not InitOK Then Return ""
        Return DataClass.OutDoor.WriteRoadwayDistHTML(ShowCutoff)
    End Function


    ''' <summary>
    ''' Builds the COU report object over the loaded data and returns its HTML table.
    ''' </summary>
    Public Function WriteCOUTable_Html() As String
        Dim oReport As New Photometry.COU(DataClass)
        Return oReport.WriteHTMLTable
    End Function

    ''' <summary>
    ''' The glare table object receives the data at write time, not at construction.
    ''' </summary>
    Public Function WriteGlareTable() As String
        Dim oReport As New Photometry.UK_UGITable
        Return oReport.WriteGlareTable(DataClass)
    End Function


    ''' <summary>
    ''' Maps a file extension to an image format without regard to case, so ".PNG" matches.
    ''' Extensions such as ".jpeg" or ".tif" reach Case Else and raise error 808.
    ''' </summary>
    Private Function FormatFromFileName(ByVal Filename As String) As System.Drawing.Imaging.ImageFormat
        Dim ext As String = LCase(IO.Path.GetExtension(Filename))
        Select Case ext
            Case ".png"
                Return System.Drawing.Imaging.ImageFormat.Png

            Case ".jpg"
                Return System.Drawing.Imaging.ImageFormat.Jpeg

            Case ".gif"
                Return System.Drawing.Imaging.ImageFormat.Gif

            Case ".bmp"
                Return System.Drawing.Imaging.ImageFormat.Bmp

            Case Else
                Err.Raise(808, "PhotomTELDENO.CheckFilename", "Specified filename not a valid image type.")
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Draws a polar candela plot. ShowOnlyRightSide picks the half-plot class, and otherwise the
    ''' full one is used; both are set up the same way. The three user angles keep their default of
    ''' -91 unless supplied and are forwarded as they are. Drawing errors are raised again as error
    ''' 808 with the description.
    ''' </summary>
    Public Function MakePolarPlotToImage(Title As String,
                                         ByVal CdMaxHor As Boolean,
                                         ByVal Cd0_180 As Boolean,
                                         ByVal Cd90_270 As Boolean,
                                         Optional ByVal CdUser1 As Single = -91,
                                         Optional ByVal CdUser2 As Single = -91,
                                         Optional ByVal CdUser3 As Single = -91,
                                         Optional ByVal ShowLegend As Boolean = True,
                                         Optional ByVal ShowTicks As Boolean = True,
                                         Optional ByVal Width As Integer = 290,
                                         Optional ByVal MakeXParent As Boolean = True,
                                         Optional ByVal ShowHorizontalAxis As Boolean = False,
                                         Optional ByVal ShowOnlyRightSide As Boolean = False) As Drawing.Image

        If Not InitOK Then Return Nothing

        If ShowOnlyRightSide = True Then
            Try
                Dim newPlot As New Photometry.clsPolarPlotHalf(Me.DataClass, ss)
                newPlot.Width = Width
                newPlot.ShowLegend = ShowLegend
                newPlot.Transparent = MakeXParent 'Default True
                newPlot.ShowTicks = ShowTicks

                Return newPlot.DrawPlot(Title, CdMaxHor, Cd0_180, Cd90_270, CdUser1, CdUser2, CdUser3, ShowHorizontalAxis)
            Catch
                Err.Raise(808, "PhotomTELDENO.MakePolarPlotToImage", "Error saving output(" & Err.Description & ")")
                Return Nothing
            End Try
        Else
            Try
                Dim newPlot As New Photometry.clsPolarPlot(Me.DataClass, ss)
                newPlot.Width = Width
                newPlot.ShowLegend = ShowLegend
                newPlot.Transparent = MakeXParent 'Default True
                newPlot.ShowTicks = ShowTicks

                Return newPlot.DrawPlot(Title, CdMaxHor, Cd0_180, Cd90_270, CdUser1, CdUser2, CdUser3, ShowHorizontalAxis)
            Catch
                Err.Raise(808, "PhotomTELDENO.MakePolarPlotToImage", "Error saving output(" & Err.Description & ")")
                Return Nothing
            End Try
        End If

    End Function

    ''' <summary>
    ''' Draws the simple polar plot. The local reference is released in Finally whether drawing
    ''' succeeds or fails.
    ''' </summary>
    Public Function MakeSimplePolarPlotToImage(ByVal LegendStyle As LegendStyle,
                                               ByVal BackColor As Drawing.Color,
                                               ByVal CdMaxHor As Boolean,
                                               ByVal Cd0_180 As Boolean,
                                               ByVal Cd90_270 As Boolean,
                                               Optional PlotWidth As Integer = 290,
                                               Optional ByVal ShowLegend As Boolean = True,
                                               Optional ByVal ShowTicks As Boolean = True,
                                               Optional ByVal Width As Integer = 290, 'this is talking about the outer shell. Ticks and plot images MUST be 290 UNLESS Plotwidth is set to match
                                               Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Then Return Nothing

        Dim newPlot As New Photometry.clsSimplePolarPlot(Me.DataClass, ss)
        Try
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            Return newPlot.DrawPlot(LegendStyle, BackColor, CdMaxHor, Cd0_180, Cd90_270, PlotWidth)
        Catch
            Err.Raise(808, "PhotomTELDENO.MakeSimplePolarPlot", "Error saving output(" & Err.Description & ")")
            Return Nothing
        Finally
            newPlot = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Renders the Cartesian candela chart to its own raster. With no Graphics given, the chart
    ''' draws internally, and the image is then read from RastorImage.
    ''' </summary>
    Public Function MakeLineChartToImage(ByVal ShowMaxCandela As Boolean,
                                         Optional ByVal GraphTitle As String = "",
                                         Optional ByVal ShowLegend As Boolean = True,
                                         Optional ByVal ShowTicks As Boolean = True,
                                         Optional ByVal Width As Integer = 290,
                                         Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Then Return Nothing
        Dim newPlot As New Photometry.clsCartesion(Me.DataClass, ss)
        Try
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            newPlot.DrawPlot(Nothing, ShowMaxCandela, GraphTitle)
            Return newPlot.RastorImage

        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLineChartToImage", "Error saving output(" & Err.Description & ")")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the same Cartesian chart onto the caller's Graphics and returns what the plot's
    ''' DrawPlot returns.
    ''' </summary>
    Public Function MakeLineChart(ByVal GraphicsContext As System.Drawing.Graphics,
                                  ByVal ShowMaxCandela As Boolean,
                                  Optional ByVal GraphTitle As String = "",
                                  Optional ByVal ShowLegend As Boolean = True,
                                  Optional ByVal ShowTicks As Boolean = True,
                                  Optional ByVal Width As Integer = 290,
                                  Optional ByVal MakeXParent As Boolean = True) As Drawing.Graphics
        If Not InitOK Then Return Nothing
        Dim newPlot As New Photometry.clsCartesion(Me.DataClass, ss)
        Try
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            Return newPlot.DrawPlot(GraphicsContext, ShowMaxCandela, GraphTitle)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLineChart", "Error saving output(" & Err.Description & ")")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Draws iso-candela lines at the given comma-separated percentages. It needs flood data, and
    ''' it has no handler, so drawing errors reach the caller as they are.
    ''' </summary>
    Public Function MakeISOCAChartToImage(Optional ByVal GraphTitle As String = "",
                                          Optional ByVal PlotLinesAsPercent As String = "90, 75 ,60, 50, 40, 30, 20, 10",
                                          Optional ByVal ShowMaxCdPoint As Boolean = False,
                                          Optional ByVal ShowLegend As Boolean = True,
                                          Optional ByVal ShowTicks As Boolean = True,
                                          Optional ByVal Width As Integer = 290,
                                          Optional ByVal MakeXParent As Boolean = True,
                                          Optional ByVal MaxAngle As Single = 90) As Drawing.Image
        If Not InitOK Or Not DataClass.HasFloodData Then Return Nothing
        Dim newPlot As New Photometry.clsIsoCA(Me.DataClass, ss)
        newPlot.Width = Width
        newPlot.ShowLegend = ShowLegend
        newPlot.Transparent = MakeXParent 'Default True
        newPlot.ShowTicks = ShowTicks
        Return newPlot.DrawPlot("", GraphTitle, PlotLinesAsPercent, ShowMaxCdPoint, MaxAngle)
    End Function

    ''' <summary>
    ''' Draws the COU curve for flood data; errors are raised again as error 808 carrying only the
    ''' original message.
    ''' </summary>
    Public Function MakeCOUCurveToImage(Optional ByVal GraphTitle As String = "",
                                        Optional ByVal ShowLegend As Boolean = True,
                                        Optional ByVal ShowTicks As Boolean = True,
                                        Optional ByVal Width As Integer = 290,
                                        Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Or Not DataClass.HasFloodData Then Return Nothing
        Dim newPlot As New Photometry.clsCOUCurve(Me.DataClass, ss)
        Try
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            Return newPlot.DrawPlot(GraphTitle)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeCOUCurve", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the iso-illuminance chart for a mounting height, grid width, contour list and light
    ''' loss factor, returning Nothing before a successful parse.
    ''' </summary>
    Public Function MakeISOFCChartToImage(Optional ByVal Title As String = "",
                                          Optional ByVal MH As Single = 10,
                                          Optional ByVal GridWidthINT As Single = 6,
                                          Optional ByVal PlotLines As String = "20, 10, 5, 1, 0.5, 0.1",
                                          Optional ByVal ShowISOLines As Boolean = True,
                                          Optional ByVal ShowLinearShade As Boolean = False,
                                          Optional ByVal ShowRoadway As Boolean = False,
                                          Optional ByVal LLF As Single = 1,
                                          Optional ByVal ShadeColorINT As Enums.ShadeStyles = Enums.ShadeStyles.WhiteToBack,
                                          Optional ByVal ShowMaxCd As Boolean = False,
                                          Optional ByVal PlotHalfCdLine As Boolean = False,
                                          Optional ByVal ShowLegend As Boolean = True,
                                          Optional ByVal ShowTicks As Boolean = True,
                                          Optional ByVal Width As Integer = 290,
                                          Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Then Return Nothing
        Try
            Dim newPlot As New Photometry.clsIsoFC(DataClass, ss)
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            ' The Single grid width is converted with VB rounding to the nearest integer, ties
            ' going to even. Example: 6.5 becomes 6, and 7.5 becomes 8.
            Dim intGWINT As Integer = CType(GridWidthINT, Integer)
            ' ShadeColorINT converts to the plot's bColor by numeric value, so both enums must
            ' keep matching values.
            Dim MyImage As Image = newPlot.DrawPlot(Title, MH, intGWINT, PlotLines, ShowISOLines, ShowLinearShade, ShowRoadway, LLF, CType(ShadeColorINT, Photometry.clsIsoFC.bColor), ShowMaxCd, PlotHalfCdLine)
            GridWidthINT = intGWINT
            Return MyImage
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeISOFCChartToImage", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the large iso-illuminance chart. A non-zero tilt is drawn from tilted copies of the
    ''' loaded B and C tables.
    ''' </summary>
    Public Function MakeISOFCChartLRGToImage(GraphTitle As String,
                                             Optional MountHeight As Single = 10,
                                             Optional ByVal GridWidthINT As Integer = 6,
                                             Optional ByVal PlotLines As String = "24, 20,15 ,10 ,5 ,2, 1, 0.5, 0.1",
                                             Optional ByVal TiltTB As Single = 0,
                                             Optional ByVal LocationINT As Single = 6,
                                             Optional ByVal fcPinX As Single = -1,
                                             Optional ByVal fcPinY As Single = -1,
                                             Optional ByVal UseStreetLabels As Boolean = False,
                                             Optional ByVal UseMaxFCLine As Boolean = False,
                                             Optional ByVal LLF As Single = 1,
                                             Optional ByVal ShowLegend As Boolean = True,
                                             Optional ByVal ShowTicks As Boolean = True,
                                             Optional ByVal Width As Integer = 290,
                                             Optional ByVal MakeXParent As Boolean = True
                                             ) As Drawing.Image
        If Not InitOK Then Return Nothing
        Dim myDataclass As DataClass
        Dim origB As Photometry.BPhotometry = Nothing
        Dim origC As Photometry.CPhotometry = Nothing
        ' myDataclass is the same object as Me.DataClass, so the tilt is applied to Clone results
        ' placed on it, and the loaded B and C references are kept aside for the restore below.
        If TiltTB <> 0 Then
            myDataclass = Me.DataClass
            origB = Me.DataClass.B
            origC = Me.DataClass.C
            myDataclass.B = CType(Me.DataClass.B.Clone, Photometry.BPhotometry)
            myDataclass.C = CType(Me.DataClass.C.Clone, Photometry.CPhotometry)
            ' The Type B table is tilted first and then converted to Type C, so the plot sees the
            ' tilt in both coordinate systems.
            myDataclass.B.TiltTypeBCdTable(TiltTB)
            Dim OW As New PhotometryTELDENO.WebConversions(myDataclass)
            OW.CovertBtoC()
        Else
            myDataclass = Me.DataClass
        End If

        Dim newPlot As New Photometry.clsIsoFCLarge(myDataclass, Me.ss)
        newPlot.Width = Width
        newPlot.ShowLegend = ShowLegend
        newPlot.Transparent = MakeXParent 'Default True
        newPlot.ShowTicks = ShowTicks
        ' Errors from DrawPlot reach the caller unwrapped; the loaded B and C are put back after a
        ' tilt.
        Try
            Return newPlot.DrawPlot(GraphTitle, MountHeight, GridWidthINT, PlotLines, TiltTB, LocationINT, fcPinX, fcPinY, UseStreetLabels, UseMaxFCLine, LLF)
        Finally
            ' Restores the saved tables only when a tilt swapped them in; without this, later
            ' reports would show the tilted data.
            If TiltTB <> 0 Then
                Me.DataClass.B = origB
                Me.DataClass.C = origC
            End If
        End Try

    End Function
    ''' <summary>
    ''' Draws the illuminance cone for a mounting height and beam or field angle. TargetFC is
    ''' forwarded as passed, with a default of 0.
    ''' </summary>
    Public Function MakeIllConePlotToImage(Optional GraphTitle As String = "",
                                           Optional MountHeight As Single = 10,
                                           Optional Angle As Photometry.Enums.FloodAngleTypes = Enums.FloodAngleTypes.Field,
                                           Optional ShowLegend As Boolean = True,
                                           Optional ByVal ShowTicks As Boolean = True,
                                           Optional ByVal Width As Integer = 290,
                                           Optional ByVal MakeXParent As Boolean = True,
                                           Optional TargetFC As Single = 0) As Drawing.Image
        If Not InitOK Then Return Nothing
        Try
            Dim newPlot As New Photometry.clsILLConePlot(Me.DataClass, ss)
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            Return newPlot.DrawPlot(GraphTitle, MountHeight, Angle, TargetFC)
        Catch E As Exception
            Err.Raise(808, "PhotomTELDENO.MakeIllConePlotToImage", "Error saving output(" & E.Message & ")")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the LCS graph; ScaleImageByValue, 255 by default, goes unchanged to the plot.
    ''' </summary>
    Public Function MakeLCSGraphToImage(Optional ByVal GraphTitle As String = "",
                                        Optional ByVal ShowMaxCd As Boolean = True,
                                        Optional ByVal ScaleImageByValue As Single = 255,
                                        Optional ByVal ShowLegend As Boolean = True,
                                        Optional ByVal ShowTicks As Boolean = True,
                                        Optional ByVal Width As Integer = 290,
                                        Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Then Return Nothing
        Try
            Dim newPlot As New Photometry.clsLCSGraph(Me.DataClass, ss)
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            newPlot.ShowTicks = ShowTicks
            Return newPlot.DrawPlot(ShowMaxCd, GraphTitle, ScaleImageByValue)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeLCSGraphToImage", "Error creating output(" & ex.Message & ")")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Draws the compact LCS graph. It sets no tick option, and Width serves both as the plot width
    ''' and as the drawing size argument.
    ''' </summary>
    Public Function MakeSimpleLCSGraphToImage(Optional ByVal GraphTitle As String = "",
                                              Optional ByVal ShowMaxCd As Boolean = True,
                                              Optional ByVal ShowLegend As Boolean = True,
                                              Optional ByVal Width As Integer = 180,
                                              Optional ByVal MakeXParent As Boolean = True) As Drawing.Image
        If Not InitOK Then Return Nothing
        'Declare a new instance of the plot object
        Try
            Dim newPlot As New Photometry.clsSimpleLCSPlot(Me.DataClass, ss)
            newPlot.Width = Width
            newPlot.ShowLegend = ShowLegend
            newPlot.Transparent = MakeXParent 'Default True
            Return newPlot.DrawPlot(ShowMaxCd, GraphTitle, Width)
        Catch ex As Exception
            Err.Raise(808, "PhotomTELDENO.MakeSimpleLCSGraphToImage", "Error creating output(" & ex.Message & ")")
            Return Nothing
        End Try
    End Function

End Class
