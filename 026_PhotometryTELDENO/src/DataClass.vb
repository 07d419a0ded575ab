' Holds one luminaire's photometric file data and exposes it through properties, several of which
' compute their value when read. That data includes the angle lists, the intensity table, lamp,
' tilt and dimension fields, and keywords. The Type C and Type B calculators are built from this
' instance the first time C or B is read, and most summary properties choose between them by
' PhotometryType. Radiometric units drive a unit-pair lookup that sets the intensity multiplier
' and writes into the shared ReportHelper and the global distance settings. Luminous-opening text
' is derived from the signs of the width, length and height fields and then cached. Clone copies
' the data arrays and resets the calculators so a copy recomputes from its own values.
Imports System.Drawing
Imports System.IO

Public Class DataClass
    Protected mFileString As String
    Protected FullOpeningStr As String
    Protected ShapeStr As String
    ''' <summary>
    ''' Luminous dimensions keep their sign: CalcLuminousOpening classifies the opening shape from
    ''' whether each of width, length and height is negative, zero or positive, and displays only
    ''' their absolute values.
    ''' </summary>
    Protected mWidth As Single
    Protected mHeight As Single
    Protected mLength As Single

    ''' <summary>
    ''' Physical fixture dimensions, reported through PhysicalDimensionString using absolute values
    ''' and the global distance multiplier.
    ''' </summary>
    Protected fixWidth As Single
    Protected fixHeight As Single
    Protected fixLength As Single

    Protected mOpeningType As Enums.LuminousOpeningTypes
    Protected mSymmetry As Enums.Symmetry
    Protected mFileName As String
    Protected mLampLUTotal As Single ' also TotalIntensity for Radiometric
    Protected mNumOfLamps As Single
    Protected mCandelaMult As Single
    Protected mLampRatedLU As Single
    Protected mInputWattage As Single
    Protected mBallastFactor As Single

    Protected mIntensityUnits As String = ""
    Protected mIrradianceUnits As String = ""
    Protected mIrradianceType As String = ""
    Protected mirradianceNotes As String = ""
    Protected mRadioMetricScaleFactor As Single = 0
    Protected mIsRadiometricData As Boolean = False
    Protected mIsPhotonUnits As Boolean = False
    Protected mFileSummaryString As String
    Protected mIsAbsolutePhotometry As Boolean = False
    Protected mHasFloodData As Boolean = False
    Protected mUOM As Single

    ''' <summary>
    ''' Tilt description; TiltAngles and TiltMultFactors are parallel arrays, with TiltAngNum giving
    ''' their expected length.
    ''' </summary>
    Public TiltType As Enums.TiltTypes = Enums.TiltTypes.None
    Public TiltOrientate As Short
    Public TiltAngNum As Short
    Public TiltAngles() As Single
    Public TiltMultFactors() As Single

    ' ** [This section is from SLCdata.vb in original PhotDemo.]
    Public lHorInc As Single
    Public lVertInc As Single

    ''' <summary>
    ''' Intensity table indexed (vertical, horizontal). It starts as a 2x2 array, so Length &lt;= 4
    ''' is what the lamp-lumen getters treat as data not yet loaded.
    ''' </summary>
    Public lData(,) As Single = New Single(1, 1) {}
    Public lhorA(1) As Single
    Public lHorNum As Integer
    Public lVertA(1) As Single
    Public lVertNum As Integer

    Public PhotometryType As Enums.FormatTypes
    Public PhotometryTypeStr As String
    Public FileFormatType As Enums.FileFormatTypes = Enums.FileFormatTypes.Format2002
    Public FileDir95Int As Integer = 1

    ''' <summary>
    ''' These flags, not the fields beside them, decide whether the C and B getters build a fresh
    ''' calculator; InvalidateCalculations and Clone clear them.
    ''' </summary>
    Protected mhasCInitialized As Boolean = False
    Protected mC As CPhotometry
    Protected mhasBInitialized As Boolean = False
    Protected mB As BPhotometry

    Public KeyWords As KeywordNames = Nothing

    ''' <summary>
    ''' Report is built with this instance; IrradianceUnits writes its IllumTag and IllumMult, and
    ''' LampOutputString reads its LumensText.
    ''' </summary>
    Public Report As New ReportHelper(Me)


    Protected mOutDoor As Outdoor = New Outdoor(Me)
    Protected mIndoor As Indoor = New Indoor(Me)
    Protected mOWL As OWLPhotometry
    Public PhotomInstance As PhotomTeldeno = Nothing

    Public LastMountingHeight As Single = 10F

    Public Event DebugStatusChanged(ByVal message As String, ByVal value As String, ByVal source As String)
    ''' <summary>
    ''' Raises DebugStatusChanged; with no handler attached the call does nothing.
    ''' </summary>
    Public Sub ThrowDebugMessage(ByVal Message As String, Optional ByVal Value As String = "", Optional Source As String = "")
        RaiseEvent DebugStatusChanged(Message, Value, Source)
    End Sub

    ''' <summary>
    ''' Set once LampRatedLU has forced a calculation, so that getter triggers at most one
    ''' calculation per instance.
    ''' </summary>
    Protected isCalced As Boolean = False

    ''' <summary>
    ''' On first read this builds a CPhotometry from the current data and runs its web calculation.
    ''' Later reads return the cached object until InvalidateCalculations clears the flag. A value
    ''' assigned through the setter while the flag is still False is replaced on the next read.
    ''' </summary>
    Public Property C() As CPhotometry
        Get
            If mhasCInitialized = False Then
                mhasCInitialized = True
                mC = New CPhotometry(Me) '  (if has not been used then calculate it's
                mC.CalculatePhotometricWeb() '  values)
            End If
            Return mC
        End Get
        Set(ByVal value As CPhotometry)
            mC = value
        End Set
    End Property
    ''' <summary>
    ''' Same lazy pattern as C, for Type B photometry.
    ''' </summary>
    Public Property B() As BPhotometry
        Get
            If mhasBInitialized = False Then
                mhasBInitialized = True
                mB = New BPhotometry(Me)
                mB.CalculatePhotometricWeb()
            End If
            Return mB
        End Get
        Set(ByVal value As BPhotometry)
            mB = value
        End Set
    End Property


    Public Property Indoor() As Indoor
        Get
            Return mIndoor
        End Get
        Set(ByVal value As Indoor)
            mIndoor = value
        End Set
    End Property
    Public Property OutDoor() As Outdoor
        Get
            Return mOutDoor
        End Get
        Set(ByVal value As Outdoor)
            mOutDoor = value
        End Set
    End Property
    Public Property OWL() As OWLPhotometry
        Get
            Return mOWL
        End Get
        Set(ByVal value As OWLPhotometry)
            mOWL = value
        End Set
    End Property


    ' Property to get/set if is Radiometric or not
    Public Property IsRadiometricData() As Boolean
        Get
            Return mIsRadiometricData
        End Get
        Set(ByVal value As Boolean)
            mIsRadiometricData = value
        End Set
    End Property
    Public Property IsPhotonUnits() As Boolean
        Get
            Return mIsPhotonUnits
        End Get
        Set(ByVal value As Boolean)
            mIsPhotonUnits = value
        End Set
    End Property
    Public Property IntensityUnits() As String
        Get
            Return mIntensityUnits
        End Get
        Set(ByVal value As String)
            mIntensityUnits = value
        End Set
    End Property
    Public Property IrradianceUnits() As String
        Get
            ' Supplies a default only when no irradiance units were set and intensity units are
            ' known. For example, intensity units "µMol/s/sr" contain "mol" (the test is
            ' case-insensitive) and give "µMol/s/m²"; any other non-empty units give "µW/cm²".
            If String.IsNullOrEmpty(mIrradianceUnits) Then
                If Not String.IsNullOrEmpty(mIntensityUnits) Then
                    mIrradianceUnits = "µW/cm²"
                    If mIntensityUnits.ToLower.Contains("mol") Then
                        mIrradianceUnits = "µMol/s/m²"
                    End If
                End If
            End If
            ' Every read also pushes the units, even an empty string, into the report's
            ' illumination tag.
            Report.IllumTag = mIrradianceUnits
            Return mIrradianceUnits
        End Get
        Set(ByVal value As String)
            mIrradianceUnits = value
            ' For radiometric data the report is switched to these units and to the scaled
            ' multiplier from RadioMetricScaleFactor, and all distances are switched to metres.
            ' Setting IntensityUnits first matters, because the multiplier lookup depends on it.
            If IsRadiometricData Then
                Report.IllumTag = mIrradianceUnits
                Report.IllumMult = RadioMetricScaleFactor
                modGlobal.DistMult = 0.3048F ' Convert to Meters, as all data is entered in Feet
                modGlobal.DistTag = "M"
            End If
        End Set
    End Property
    Public Property IrradianceType() As String
        Get
            Return mIrradianceType
        End Get
        Set(ByVal value As String)
            mIrradianceType = value
        End Set
    End Property

    ''' <summary>
    ''' One row of the radiometric unit table: an irradiance unit, an intensity unit, and the
    ''' multiplier applied for that pair.
    ''' </summary>
    Public Class uvcIrradItem

        Sub New(irradiance As String, intense As String, multiplier As Single)
            Irrad = irradiance
            Intens = intense
            Mult = multiplier
        End Sub

        Public Irrad As String
        Public Intens As String
        Public Mult As Single

    End Class

    ''' <summary>
    ''' The field holds the unscaled multiplier and the getter scales it on the way out, so the
    ''' setter expects an unscaled value. The lookup reads the field mIrradianceUnits rather than
    ''' the property, so the "µW/cm²" or "µMol/s/m²" default is not applied here unless
    ''' IrradianceUnits was read or set earlier.
    ''' </summary>
    Public Property RadioMetricScaleFactor() As Double
        Get
            ' The lookup runs only for radiometric data with known intensity units. The first row
            ' whose irradiance and intensity strings both match exactly gives the multiplier, for
            ' example "µW/cm²" with "mW/sr" gives 0.1.
            If IsRadiometricData And IntensityUnits <> "" Then
                Dim q = (From x As uvcIrradItem In (New List(Of uvcIrradItem) From {
                                 New uvcIrradItem("W/cm²", "W/sr", 0.0001),
                                 New uvcIrradItem("W/cm²", "mW/sr", 0.0000001),
                                 New uvcIrradItem("W/cm²", "µW/sr", 0.0000000001),
                                 New uvcIrradItem("mW/cm²", "W/sr", 0.1),
                                 New uvcIrradItem("mW/cm²", "mW/sr", 0.0001),
                                 New uvcIrradItem("mW/cm²", "µW/sr", 0.0000001),
                                 New uvcIrradItem("µW/cm²", "W/sr", 100),
                                 New uvcIrradItem("µW/cm²", "mW/sr", 0.1),
                                 New uvcIrradItem("µW/cm²", "µW/sr", 0.0001),
                                 New uvcIrradItem("W/m²", "W/sr", 1),
                                 New uvcIrradItem("W/m²", "mW/sr", 0.001),
                                 New uvcIrradItem("W/m²", "µW/sr", 0.000001),
                                 New uvcIrradItem("mW/m²", "W/sr", 1000),
                                 New uvcIrradItem("mW/m²", "mW/sr", 1),
                                 New uvcIrradItem("mW/m²", "µW/sr", 0.001),
                                 New uvcIrradItem("µW/m²", "W/sr", 1000000.0),
                                 New uvcIrradItem("µW/m²", "mW/sr", 1000),
                                 New uvcIrradItem("µW/m²", "µW/sr", 1),
                                 New uvcIrradItem("µW/m²", "W/sr", 1000000.0),
                                 New uvcIrradItem("µW/m²", "mW/sr", 1000),
                                 New uvcIrradItem("µW/m²", "µW/sr", 1),
                                 New uvcIrradItem("Mol/s/m²", "Mol/s/sr", 1.0),
                                 New uvcIrradItem("Mol/s/m²", "mMol/s/sr", 0.001),
                                 New uvcIrradItem("Mol/s/m²", "µMol/s/sr", 0.000001),
                                 New uvcIrradItem("µMol/s/m²", "Mol/s/sr", 1000000.0),
                                 New uvcIrradItem("µMol/s/m²", "mMol/s/sr", 1000),
                                 New uvcIrradItem("µMol/s/m²", "µMol/s/sr", 1)})
                         Where x.Irrad = mIrradianceUnits AndAlso x.Intens = IntensityUnits).Select(Function(x) x.Mult)
                ' No Multiplication necessary for "µMol/s/m²", "µMol/s/sr", 1
                Dim intfirst = q.FirstOrDefault
                ' FirstOrDefault yields 0 when no row matches. In that case the stored multiplier
                ' is left as it was and the notes record that the units could not be evaluated.
                If intfirst <> 0 Then
                    mRadioMetricScaleFactor = intfirst
                    mirradianceNotes = String.Format("Intensity multiplier of {0} applied based on radiometric units: {1}, {2}", intfirst, IntensityUnits, mIrradianceUnits)
                Else
                    mirradianceNotes = String.Format("No intensity multiplier applied. Radiometric units cannot be evaluated: {1}, {2}", intfirst, IntensityUnits, mIrradianceUnits)
                End If
            End If
            ' Zero or negative (including never set, or non-radiometric data) falls back to 1.
            If Not (mRadioMetricScaleFactor > 0) Then
                mRadioMetricScaleFactor = 1 ' If its not radiometric
            End If
            ' Worked example: multiplier 0.1 returns 0.1 * 10.76391 = 1.076391; with the fallback
            ' of 1 the result is 10.76391.
            Return mRadioMetricScaleFactor * 10.76391
            ' This should be fine if it is NOT radiometric, as we already
            '   multiply magintudes by 10.76391 for photometric
            '   Cd calcs also 
        End Get
        Set(ByVal value As Double)
            mRadioMetricScaleFactor = value
        End Set
    End Property
    Public Property IrradianceNotes() As String
        Get
            Return mirradianceNotes
        End Get
        Set(ByVal value As String)
            mirradianceNotes = value
        End Set
    End Property
    Public Property BallastFactor() As Single
        Get
            Return mBallastFactor
        End Get
        Set(ByVal value As Single)
            mBallastFactor = value
        End Set
    End Property
    Public Property InputWattage() As Single
        Get
            Return mInputWattage
        End Get
        Set(ByVal value As Single)
            mInputWattage = value
        End Set
    End Property
    Public Property LampRatedLU() As Single
        Get
            ' No loaded table means no calculation is attempted and the stored value is returned
            ' as is.
            If lData.Length <= 4 Then Return mLampRatedLU
            ' With absolute photometry and no rated lumens, one web calculation runs on the
            ' calculator for the file's type, and the field is read again afterwards. Reading C or
            ' B for the first time already runs a calculation, so this path can calculate twice.
            If (mLampRatedLU = 0) AndAlso mIsAbsolutePhotometry AndAlso isCalced = False Then
                If PhotometryType = Enums.FormatTypes.TypeC Then
                    C.CalculatePhotometricWeb()
                Else
                    B.CalculatePhotometricWeb()
                End If
                isCalced = True
            End If
            Return mLampRatedLU
        End Get
        Set(ByVal value As Single)
            mLampRatedLU = value
        End Set
    End Property
    Public Property UOM() As Enums.DistanceTypes
        Get
            ' Stored as a Single and converted through CInt in both directions.
            Return CInt(mUOM)
        End Get
        Set(ByVal value As Enums.DistanceTypes)
            mUOM = CInt(value)
        End Set
    End Property
    Public Property FileSummaryString() As String
        Get
            Return mFileSummaryString
        End Get
        Set(ByVal value As String)
            mFileSummaryString = value
        End Set
    End Property
    Public Property LampLUTotal() As Single
        Get
            ' Like LampRatedLU, an unloaded table short-circuits, here returning the rated-lumen
            ' field.
            If lData.Length <= 4 Then Return mLampRatedLU
            ' There is no once-only flag here, so while the total stays 0 with absolute photometry
            ' each read recalculates.
            If (mLampLUTotal = 0) AndAlso mIsAbsolutePhotometry Then
                If PhotometryType = Enums.FormatTypes.TypeC Then
                    C.CalculatePhotometricWeb()
                Else
                    B.CalculatePhotometricWeb()
                    ' Type B returns the calculator's own total directly; Type C falls through and
                    ' returns the stored field.
                    Return B.LumensTotal
                End If
            End If
            Return mLampLUTotal
        End Get
        Set(ByVal value As Single)
            mLampLUTotal = value
        End Set
    End Property
    Public Property NumOfLamps() As Single
        Get
            Return mNumOfLamps
        End Get
        Set(ByVal value As Single)
            mNumOfLamps = value
        End Set
    End Property
    Public Property CandelaMult() As Single
        Get
            Return mCandelaMult
        End Get
        Set(ByVal value As Single)
            mCandelaMult = value
        End Set
    End Property
    Public Property Filename() As String
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property
    Public ReadOnly Property FilenameOnly() As String
        Get
            Return Path.GetFileNameWithoutExtension(mFileName)
        End Get
    End Property
    Public ReadOnly Property LampOutputString() As String
        Get
            Dim LampPlural As String = " lamp"
            If NumOfLamps > 1 Then LampPlural &= "s"
            ' The total is rounded before division. For example, 5600 over 2 lamps with relative
            ' photometry gives "2 lamps, rated <lumens text>/lamp: 2800", and absolute photometry
            ' reports the whole total instead.
            Dim rlu As Single = Math.Round(LampLUTotal, 1)
            Dim s As String
            If IsAbsolutePhotometry = False Then
                If NumOfLamps > 0 Then
                    rlu /= NumOfLamps
                End If
                s = NumOfLamps & LampPlural & ", rated " & Report.LumensText & "/lamp: " & rlu
            Else
                s = "Total luminaire " & Report.LumensText & ": " & rlu
            End If
            Return s
        End Get
    End Property
    Public ReadOnly Property FileFormatText() As String
        Get
            Dim Addition As String
            ' Any format value not listed falls back to the 2002 label, which is also the field's
            ' default.
            Select Case FileFormatType
                Case Enums.FileFormatTypes.Format2000 : Addition = "LM-63-2000"
                Case Enums.FileFormatTypes.Format1995 : Addition = "LM-63-1995"
                Case Enums.FileFormatTypes.Format1991 : Addition = "LM-63-1991"
                Case Enums.FileFormatTypes.Format1986 : Addition = "LM-63-1986"
                Case Enums.FileFormatTypes.Format2002 : Addition = "LM-63-2002"
                Case Else : Addition = "LM-63-2002"
            End Select
            Return Addition.ToUpper
        End Get
    End Property
    Public ReadOnly Property SymbolOfIllumination() As String
        Get
            Return Report.IllumTag
        End Get
    End Property
    Public ReadOnly Property SymbolOfDistance() As String
        Get
            Return modGlobal.DistTag
        End Get
    End Property
    Public ReadOnly Property EfficiencyFromOriginal() As Single
        Get
            ' IIf evaluates both branches, so each of these Max/Efficiency properties reads both C
            ' and B and therefore builds and calculates both calculators on first use, whatever
            ' PhotometryType is.
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.EfficiencyTotal, B.EfficiencyTotal)
        End Get
    End Property
    Public ReadOnly Property MaxCdString() As String
        Get
            ' The HTML variants replace the degree sign with its entity; the _PlainText variants
            ' return the calculator string unchanged.
            Return CStr(IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdString, B.MaxCdString)).Replace("°", "&deg;")
        End Get
    End Property
    Public ReadOnly Property MaxCdString_PlainText() As String
        Get
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdString, B.MaxCdString)
        End Get
    End Property
    Public ReadOnly Property MaxCdShortString() As String
        Get
            Return CStr(IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdShortString, B.MaxCdShortString)).Replace("°", "&deg;")
        End Get
    End Property
    Public ReadOnly Property MaxCdShortString_PlainText() As String
        Get
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdShortString, B.MaxCdShortString)
        End Get
    End Property
    Public ReadOnly Property MaxCdFromOriginal() As Single
        Get
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdValue, B.MaxCdValue)
        End Get
    End Property
    Public ReadOnly Property MaxCdHorizontalAngle() As Single
        Get
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdHorizontalAngle, B.MaxCdHorizontalAngle)
        End Get
    End Property
    Public ReadOnly Property MaxCdVerticalAngle() As Single
        Get
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdVerticalAngle, B.MaxCdVerticalAngle)
        End Get
    End Property

    Public Property IsAbsolutePhotometry() As Boolean
        Get
            Return mIsAbsolutePhotometry
        End Get
        Set(ByVal value As Boolean)
            mIsAbsolutePhotometry = value
        End Set
    End Property

    Public Property HasFloodData() As Boolean
        Get
            Return mHasFloodData
        End Get
        Set(value As Boolean)
            mHasFloodData = value
        End Set
    End Property

    Public Property Symmetry() As Enums.Symmetry
        Get
            Return mSymmetry
        End Get
        Set(ByVal value As Enums.Symmetry)
            mSymmetry = value
        End Set
    End Property
    Public Property FileString() As String
        Get
            Return mFileString
        End Get
        Set(ByVal value As String)
            mFileString = value
        End Set
    End Property
    Public ReadOnly Property LuminousOpeningFullString() As String
        Get
            ' The opening text is computed once and cached. An unset string compares equal to ""
            ' in VB, so the first read triggers CalcLuminousOpening, and later changes to the
            ' luminous dimensions are not reflected.
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return FullOpeningStr
        End Get
    End Property
    Public ReadOnly Property LuminousOpeningShape() As String
        Get
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return ShapeStr
        End Get
    End Property
    Public ReadOnly Property LuminousOpeningType() As Enums.LuminousOpeningTypes
        Get
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return mOpeningType
        End Get
    End Property

    Public Property LuminousWidth() As Single
        Get
            Return mWidth
        End Get
        Set(ByVal Value As Single)
            mWidth = Value
        End Set
    End Property
    Public Property LuminousHeight() As Single
        Get
            Return mHeight
        End Get
        Set(ByVal Value As Single)
            mHeight = Value
        End Set
    End Property
    Public Property LuminousLength() As Single
        Get
            Return mLength
        End Get
        Set(ByVal Value As Single)
            mLength = Value
        End Set
    End Property


    Public Structure LampPositionType
        Public X As Single
        Public Y As Single
    End Structure
    
    Public Property PhysicalWidth() As Single
        Get
            Return fixWidth
        End Get
        Set(ByVal Value As Single)
            fixWidth = Value
        End Set
    End Property
    Public Property PhysicalHeight() As Single
        Get
            Return fixHeight
        End Get
        Set(ByVal Value As Single)
            fixHeight = Value
        End Set
    End Property
    Public Property PhysicalLength() As Single
        Get
            Return fixLength
        End Get
        Set(ByVal Value As Single)
            fixLength = Value
        End Set
    End Property
    Public ReadOnly Property PhysicalDimensionString() As String
        Get
            ' Each dimension is shown as its absolute value times the global distance multiplier,
            ' rounded to two decimals with the global distance tag appended. It switches to metres
            ' once radiometric units are set.
            Dim sLength As String = Math.Round(Math.Abs(fixLength) * modGlobal.DistMult, 2) & modGlobal.DistTag
            Dim sWidth As String = Math.Round(Math.Abs(fixWidth) * modGlobal.DistMult, 2) & modGlobal.DistTag
            Dim sHeight As String = Math.Round(Math.Abs(fixHeight) * modGlobal.DistMult, 2) & modGlobal.DistTag
            Return "L: " & sLength & ", W: " & sWidth & ", H: " & sHeight
        End Get
    End Property
    Public Overridable Function Clone() As Object
        ' MemberwiseClone shares every reference with this instance, including Report, KeyWords
        ' arrays and tilt arrays. Only Indoor, OutDoor, the angle lists, the intensity table and
        ' OWL are given their own copies below.
        Dim Copy As DataClass = CType(Me.MemberwiseClone, DataClass)
        ' Clearing the flags makes the copy build its own calculators from its own arrays on first
        ' read, even though mC and mB still reference the source's objects.
        Copy.mhasCInitialized = False
        Copy.mhasBInitialized = False
        Copy.mIndoor = New Indoor(Copy)
        Copy.mOutDoor = New Outdoor(Copy)

        Copy.lHorNum = Me.lHorNum
        ' When the count is 0 this creates an empty array, because the upper bound is -1.
        Copy.lhorA = New Single(Copy.lHorNum - 1) {}
        For i As Integer = 0 To Copy.lHorNum - 1
            Copy.lhorA(i) = Me.lhorA(i)
        Next
        Copy.lVertNum = Me.lVertNum

        Copy.lVertA = New Single(Copy.lVertNum - 1) {}
        For i As Integer = 0 To Copy.lVertNum - 1
            Copy.lVertA(i) = Me.lVertA(i)
        Next

        ' The table is rebuilt as (vertical, horizontal) from the counts, so only the cells within
        ' lVertNum x lHorNum are copied.
        Copy.lData = New Single(Copy.lVertNum - 1, Copy.lHorNum - 1) {}
        For i As Integer = 0 To Copy.lHorNum - 1
            For j As Integer = 0 To Copy.lVertNum - 1
                Copy.lData(j, i) = Me.lData(j, i)
            Next
        Next
        ' The OWL data is cloned against the new instance so it refers to the copy rather than the
        ' source.
        If Me.OWL IsNot Nothing Then Copy.OWL = CType(Me.OWL.Clone(Copy), PhotometryTELDENO.OWLPhotometry)
        Return Copy
    End Function
    ''' <summary>
    ''' The next read of C or B rebuilds and recalculates. isCalced is not reset, so LampRatedLU
    ''' will not force another calculation.
    ''' </summary>
    Public Sub InvalidateCalculations()
        mhasCInitialized = False
        mhasBInitialized = False
    End Sub

    Public Function RunCalculations(ByRef OutDoor As Boolean, ByRef Flood As Boolean) As Boolean
        Return True
    End Function

    ' Get Cd Level Peak X/Y plot dimensions
    Public Function GetPlotExtentsFromCd(ByVal Cd As Single) As Single
        ' Rounds a peak candela up to the next step of a band-dependent size. Examples: 0.43
        ' becomes 0.53 and rounds to 0.5, 3.2 gives 4, 47 gives 50, and 12345 gives 13000. An
        ' exact multiple still moves up one step, so 250 gives 260.
        Dim rtn As Single
        If Cd < 1 Then
            Cd = Cd + 0.1
            rtn = Math.Round(Cd, 1)
        ElseIf Cd < 5 Then
            rtn = Cd - (Cd Mod 1) + 1
        ElseIf Cd < 100 Then
            rtn = Cd - (Cd Mod 5) + 5
        ElseIf Cd < 1000 Then
            rtn = Cd - (Cd Mod 10) + 10
        ElseIf Cd < 10000 Then
            rtn = Cd - (Cd Mod 100) + 100
        Else
            rtn = Cd - (Cd Mod 1000) + 1000
        End If
        Return rtn
    End Function
    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        ' Exact floating-point equality; the first matching index is returned, and -1 means the
        ' angle is not in the list.
        For i As Integer = 0 To lHorNum - 1
            If lhorA(i) = Angle Then Return i
        Next
        Return -1
    End Function
    Public Structure KeywordNames
        Public TEST As String
        Public TESTDATE As String
        Public TESTLAB As String
        Public NEARFIELD As String
        Public MANUFAC As String
        Public LUMCAT As String
        Public LAMP As String
        Public LUMINAIRE As String
        Public LAMPCAT As String
        Public BALLAST As String
        Public BALLASTCAT As String
        Public LAMPWATTAGE As String
        Public MOUNTING As String
        Public MAINTCAT As String
        Public DISTRIBUTION As String
        Public FLASHAREA As String
        Public COLORCONSTANT As String
        Public LAMPPOSITION As String
        Public SEARCH As String
        Public OTHER As String
        Public INFOLINK As String
        Public WEBLINK1 As String
        Public WEBLINK2 As String
        Public ISSUEDATE As String
        Public MISCFILEKEYWORDS As String

        Public FAMILY As String
        Public LER As String
        Public LER_CAT As String
        Public LER_BF As String
        Public LER_COST As String
        Public TER As String
        Public TERCAT As String
        Public UVC As String
        Public GUID As String
        Public SCALEDTEST As String
    End Structure
    Public Function GetMiscKeyword(ByVal KeywordName As String) As String
        ' An unset keyword string compares equal to "" here, so it returns "" without parsing.
        ' Lines are split on CRLF only.
        If KeyWords.MISCFILEKEYWORDS <> "" Then
            Dim szAr() As String = Split(Me.KeyWords.MISCFILEKEYWORDS, vbCrLf)
            For k As Integer = 0 To szAr.Length - 1
                Dim szLine As String = szAr(k).Trim
                ' Expects lines shaped like "[NAME] value". For "[FOO] bar", pos is 5, the name is
                ' Mid(2, 3) = "FOO" and the value is "bar". The first character is skipped without
                ' checking it, and a "]" at position 1 or missing skips the line.
                Dim pos As Integer = InStr(szLine, "]")
                If pos > 1 Then
                    ' Names compare case-insensitively, and the first matching line wins.
                    If Mid(szLine, 2, pos - 2).Trim.ToUpper = KeywordName.ToUpper Then
                        Return Mid(szLine, pos + 1, szLine.Length).Trim
                    End If
                End If
            Next
        End If
        Return ""
    End Function

    Private Sub CalcLuminousOpening()
        Dim strShapeTitle As String
        Dim strDimensions As String
        Dim fixHStr As String
        Dim fixWStr As String
        Dim fixLStr As String
        ' With feet as the distance type, dimensions are scaled by 12 and given a double-quote
        ' suffix; otherwise they use the global multiplier and tag. For example, a width of -0.5
        ' in feet displays as 6".
        If modGlobal.DistType = Enums.DistanceTypes.Feet Then
            fixLStr = Math.Round(Math.Abs(mLength) * 12, 2) & """"
            fixWStr = Math.Round(Math.Abs(mWidth) * 12, 2) & """"
            fixHStr = Math.Round(Math.Abs(mHeight) * 12, 2) & """"
        Else
            fixLStr = Math.Round(Math.Abs(mLength) * modGlobal.DistMult, 2) & modGlobal.DistTag
            fixWStr = Math.Round(Math.Abs(mWidth) * modGlobal.DistMult, 2) & modGlobal.DistTag
            fixHStr = Math.Round(Math.Abs(mHeight) * modGlobal.DistMult, 2) & modGlobal.DistTag
        End If
        ' Branches are tested in order and the first match wins. A combination no branch covers
        ' keeps Undetermined, gets an empty shape title, and shows plain L/W/H values.
        mOpeningType = Enums.LuminousOpeningTypes.Undetermined
        ' All three dimensions zero is the only case classified as a point source, and it has no
        ' dimension text.
        If mHeight = 0 And mWidth = 0 And mLength = 0 Then
            ' luminous opening has no relivent area so can not be classified
            'due to undefined opening(s) in data set
            strShapeTitle = "Point"
            strDimensions = ""
            mOpeningType = Enums.LuminousOpeningTypes.PointSource
        ElseIf mHeight = 0 And mWidth > 0 And mLength > 0 Then
            strShapeTitle = "Rectangle"
            ' Category 1: Luminous opening consists of one rectangular or disk shaped area
            '     perpendicular to the optical axis in the (0, 0) Horizontal Angle direction
            strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Rectangular
        ElseIf mHeight > 0 And mWidth > 0 And mLength > 0 Then
            ' Category 2: Luminous opening consists of all side and top/bottom rectangles or
            '     ellipses perpendicular to the engineering coordinate system.
            strShapeTitle = "Rectangle w/Luminous Sides"
            strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ", H: " & fixHStr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Rectangular
        ElseIf mHeight < 0 And mWidth < 0 And mLength = 0 Then
            ' Category 3: Luminous opening consists of one circle or ellipse perpendicular to the
            '     optical axis in the (0,0) Horizontal Angle direction
            strShapeTitle = "Circular"
            ' This branch catches height and width both negative with length 0 before the
            ' width-only circular branch further down, so it shows two values.
            strDimensions = " (Dia: " & fixWStr & ", " & fixLStr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Circular
        ElseIf mHeight = 0 And mWidth < 0 And mLength < 0 Then
            ' Category 4: Luminous opening consists of one ellipse or circle perpendicular to the
            '     optical axis in the (0,0) Horizontal Angle direction.
            '     Ellipse has intensities in photometric plane 0 angle different from 90 angle.
            If mLength = mWidth Then       'length matches width
                strShapeTitle = "Circular"
                strDimensions = " (Dia: " & fixWStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Circular
            Else
                strShapeTitle = "Ellipse"
                strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Ellipse
            End If
        ElseIf mLength = 0 And mWidth < 0 Then
            ' Category 3: Luminous opening consists of one circle or ellipse perpendicular to the
            '     optical axis in the (0,0) Horizontal Angle direction
            strShapeTitle = "Circular"
            strDimensions = " (Dia: " & fixWStr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Circular
        ElseIf mHeight > 0 And mWidth < 0 And mLength < 0 Then
            ' Category 5: Luminous opening consists of one cylinder or ellipsoidal cylinder with
            '     axis of rotational symmetry parallel to Engineering coordinate Z-axis. Cylindrical
            '     side wall is luminous. Cylinder has intensities in photometric plane 0 angle
            '     different from 90 angle.
            If mWidth = mLength Then    '  width = length --> a Cylinder aligned vertically
                strShapeTitle = "Vertical Cylinder"
                strDimensions = " (Dia : " & fixWStr & ", H: " & fixHStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.VerticalCylinder
            Else
                strShapeTitle = "Vert Ellipsoidal Cylinder"
                strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ", H: " & fixHStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.VerticalEllipseCylinder
            End If
        ElseIf mHeight < 0 And mWidth < 0 And mLength < 0 Then
            ' Category 6: Luminous opening consists of one sphere or ellipsoidal sphere
            If (fixHStr <> fixWStr) And (fixHStr <> fixLStr) Then
                strShapeTitle = "Ellipsoidal Spheroid"
                strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ", H: " & fixHStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Sphere
            Else
                strShapeTitle = "Sphere"
                strDimensions = "  (Dia X: " & fixWStr & ", Dia Y: " & fixLStr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Sphere
            End If
        ElseIf mHeight < 0 And mWidth < 0 And mLength < 0 Then
            ' Category 6: Luminous opening consists of one sphere or ellipsoidal sphere.
            strShapeTitle = "Ellipsoidal Sphere"
            strDimensions = " (L: " & fixLStr & ", W: " & fixWStr & ", H: " & fixHStr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Sphere
        ElseIf mHeight < 0 And mWidth < 0 And mLength > 0 Then
            ' Category 7: Luminous opening consists of one horizontal cylinder along the
            '     engineering coordinate Y-axis. Cylinder has cross-section with axis of rotational
            '     symmetry in the engineering coordinate Z-axis and is infinitely long in the
            '     engineering coordinate X-axis direction. Because the luminous opening is infinitely
            '     deep, the vertical and horizontal angles in the range 0 to 360 should be specified.
            strShapeTitle = "Horiz Cylinder along Photometric Horizontal"
            ' This shape sets no opening type, so mOpeningType stays Undetermined.
            strDimensions = " (Dia X: " & fixWStr & ", Dia Y: " & fixLStr & ", H: " & fixHStr & ")"
        Else
            strShapeTitle = ""
            strDimensions = "(L: " & fixLStr & ", W: " & fixWStr & ", H: " & fixHStr & ")"
        End If
        ' ShapeStr holds the title alone; FullOpeningStr adds the dimension text and is the value
        ' the cache check looks at.
        ShapeStr = strShapeTitle
        FullOpeningStr = strShapeTitle & strDimensions
    End Sub
    ''' <summary>
    ''' Only links the owning PhotomTeldeno. KeyWords keeps its default, with every keyword unset,
    ''' and the field initializers still build Report, Indoor and Outdoor around this instance.
    ''' </summary>
    Public Sub New(ByVal photomClass As PhotomTeldeno)
        PhotomInstance = photomClass
    End Sub
    ''' <summary>
    ''' KeyWords starts as a blank structure, and both calculators are marked unbuilt so the first
    ''' read of C or B computes them.
    ''' </summary>
    Sub New()

        KeyWords = New KeywordNames
        mhasCInitialized = False
        mhasBInitialized = False
        OWL = Nothing
    End Sub

End Class
