''' <summary>
''' Holds the data read from one IES photometric file: the candela table and its angle arrays, the
''' tilt data, the lamp and ballast figures, the keyword strings, and the luminous-opening and
''' fixture dimensions. Derived values come from CPhotometry or BPhotometry objects that are built
''' on first read of C or B, and PhotometryType decides which one most summary properties use.
''' InvalidateCalculations clears both built flags, so the next read rebuilds from the current
''' table. The Indoor and Outdoor helpers are built with this instance as their owner. Clone copies
''' the angle and candela arrays so a copy can be edited without changing the original.
''' </summary>
Public Class DataClass
    'apparent file data
    Protected mFileString As String
    ''' <summary>
    ''' Cached shape and dimension text; an empty value makes the luminous-opening properties run
    ''' CalcLuminousOpening.
    ''' </summary>
    Protected FullOpeningStr As String
    Protected ShapeStr As String

    ''' <summary>
    ''' Signed LUMOPEN values: a negative value marks a curved dimension, and CalcLuminousOpening
    ''' picks the shape from the sign pattern.
    ''' </summary>
    Protected mWidth As Single            'luminous opening dims
    Protected mHeight As Single
    Protected mLength As Single

    Protected fixWidth As Single             'physical opening dimensions (as stated in the file)
    Protected fixHeight As Single
    Protected fixLength As Single

    ''' <summary>
    ''' Set only by CalcLuminousOpening, so read it through LuminousOpeningType.
    ''' </summary>
    Protected mOpeningType As Enums.LuminousOpeningTypes

    Protected mSymmetry As Enums.Symmetry

    Protected mFileName As String               'full path name of originating ies file
    Protected mLampLUTotal As Single
    Protected mNumOfLamps As Single
    Protected mCandelaMult As Single
    Protected mLampRatedLU As Single
    Protected mInputWattage As Single
    Protected mBallastFactor As Single
    Protected mFileSummaryString As String
    ''' <summary>
    ''' Selects the lumen text in LampOutputString and allows LampRatedLU and LampLUTotal to
    ''' recalculate when they are zero.
    ''' </summary>
    Protected mIsAbsolutePhotometry As Boolean = False
    Protected mHasFloodData As Boolean = False
    ''' <summary>
    ''' Holds a DistanceTypes value as a Single; the UOM property casts it back to the enum.
    ''' </summary>
    Protected mUOM As Single

    'tilt degrees and multipliers
    Public TiltType As Enums.TiltTypes = Enums.TiltTypes.None
    Public TiltOrientate As Short               'table orientation (portrait = 1, landscape = 2)
    Public TiltAngNum As Short                  '# of TILT='INCLUDE' lines
    Public TiltAngles() As Single                   'array of angles for a tilt line
    Public TiltMultFactors() As Single              'tilts multipliers for above angles

    Public lHorInc As Single                    'horizontal increment, 0 if variable
    Public lVertInc As Single                   'vertical increment
    ''' <summary>
    ''' Indexed (vertical, horizontal), as Clone copies it; the default 2x2 size gives Length 4,
    ''' which the lumen getters treat as the special absolute-data case.
    ''' </summary>
    Public lData(1, 1) As Single                'full candela values table

    Public lhorA(1) As Single                   'horizontal angle measurements
    Public lHorNum As Int32                     'number of horizontal measurements
    Public lVertA(1) As Single                  'vertical angle measurements
    Public lVertNum As Int32                    'number of vertical measurements

    Public PhotometryType As Enums.FormatTypes            'after reading file, what photometry style was found (CandMult or CandRelative numbers)
    Public PhotometryTypeStr As String          'string name of Type-C,B,A photometry
    Public FileFormatType As Enums.FileFormatTypes = Enums.FileFormatTypes.Format2002           'which version of the IES file format specification (LM-63, 1986, 1995, etc)
    Public FileDir95Int As Int32 = 1            '1=no fileinclude pathes.  

    ''' <summary>
    ''' Each flag is set before its object is built, so a nested read of C or B during construction
    ''' or calculation returns the current field instead of starting another build.
    ''' </summary>
    Protected mhasCInitialized As Boolean = False  'only initialize the C.Classes when it is being accessed, not at any other time
    Protected mC As CPhotometry                 'values from Type-C calulations using the above data (AbslVert, AbslHoriz, AbslTotal, ect)
    Protected mhasBInitialized As Boolean = False  'only initialize the B.Classes when it is being accessed, not at any other time
    Protected mB As BPhotometry                 'values from Type-B calulations using the above data  

    Structure LampPositionType
        Dim X As Single
        Dim Y As Single
    End Structure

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
    ''' <summary>
    ''' KeywordNames is a structure, so MemberwiseClone in Clone gives the copy its own keyword
    ''' values.
    ''' </summary>
    Public KeyWords As New KeywordNames

    ''' <summary>
    ''' Lazy getter: the first read builds a CPhotometry bound to this instance and runs its web
    ''' calculation. Later reads return the same object until InvalidateCalculations clears the
    ''' flag. The setter stores the object but leaves the flag as it is.
    ''' </summary>
    Public Property C() As CPhotometry
        Get
            If mhasCInitialized = False Then
                mhasCInitialized = True
                mC = New CPhotometry(Me)
                mC.CalculatePhotometricWeb() 'recalc totals if necessary
            End If
            Return mC
        End Get
        Set(ByVal value As CPhotometry)
            mC = value
        End Set
    End Property
    ''' <summary>
    ''' Works like C, but for Type-B calculations through BPhotometry.
    ''' </summary>
    Public Property B() As BPhotometry
        Get
            If mhasBInitialized = False Then
                mhasBInitialized = True
                mB = New BPhotometry(Me)
                mB.CalculatePhotometricWeb() 'recalc totals if necessary
            End If
            Return mB
        End Get
        Set(ByVal value As BPhotometry)
            mB = value
        End Set
    End Property

    ''' <summary>
    ''' Field initializers pass Me, so each helper is tied to this instance; Clone replaces both
    ''' helpers so a copy never writes into the original.
    ''' </summary>
    Protected mOutDoor As New Outdoor(Me)
    Public Property Indoor() As Indoor
        Get
            Return mIndoor
        End Get
        Set(ByVal value As Indoor)
            mIndoor = value
        End Set
    End Property
    Protected mIndoor As New Indoor(Me)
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
    Protected mOWL As OWLPhotometry

    Protected isCalced As Boolean = False


    Public Event DebugStatusChanged(ByVal message As String, ByVal value As String, ByVal source As String)
    Public Sub New()
        KeyWords = New KeywordNames
        mhasCInitialized = False
        mhasBInitialized = False
        ' OWL starts as Nothing, and Clone copies it only when it is set.
        OWL = Nothing
    End Sub
    ''' <summary>
    ''' Forwards diagnostic text to DebugStatusChanged subscribers; Value and Source default to
    ''' empty strings.
    ''' </summary>
    Public Sub ThrowDebugMessage(ByVal Message As String, Optional ByVal Value As String = "", Optional ByVal Source As String = "")
        RaiseEvent DebugStatusChanged(Message, Value, Source)
    End Sub

    Public Property BallastFactor() As Single
        Get
            Return mBallastFactor
        End Get
        Set(ByVal Value As Single)
            mBallastFactor = Value
        End Set
    End Property                            'ballast factor (default =1)
    Public Property InputWattage() As Single
        Get
            Return mInputWattage
        End Get
        Set(ByVal Value As Single)
            mInputWattage = Value
        End Set
    End Property                            'input watts
    Public Property LampRatedLU() As Single     'Lumens per lamp
        Get
            ' A table of four or fewer cells is the special absolute-data case, so the stored
            ' value is returned without any calculation.
            If lData.Length <= 4 Then
                Return mLampRatedLU
            Else
                ' The first read that finds zero lumens on absolute photometry runs the matching
                ' web calculation once. isCalced stops repeat runs, even when the value stays
                ' zero.
                If mLampRatedLU = 0 AndAlso mIsAbsolutePhotometry AndAlso isCalced = False Then
                    'not calced for some reason
                    If PhotometryType = Enums.FormatTypes.TypeC Then
                        ' Reading C for the first time already runs CalculatePhotometricWeb, so on
                        ' a first access this line runs the calculation a second time.
                        C.CalculatePhotometricWeb()
                    Else
                        B.CalculatePhotometricWeb()
                    End If
                    isCalced = True
                End If
                Return mLampRatedLU
            End If
        End Get
        Set(ByVal Value As Single)
            mLampRatedLU = Value
        End Set
    End Property
    Public Property UOM() As Enums.DistanceTypes
        Get
            Return CType(mUOM, Enums.DistanceTypes)
        End Get
        Set(ByVal value As Enums.DistanceTypes)
            mUOM = value
        End Set
    End Property
    Public Property FileSummaryString() As String
        Get
            Return mFileSummaryString
        End Get
        Set(ByVal Value As String)
            mFileSummaryString = Value
        End Set
    End Property
    Public Property LampLUTotal() As Single     'total lumens of all lamps
        Get
            ' The special absolute case reports the rated lamp lumens as the total.
            If Me.lData.Length <= 4 Then    'special abs data
                Return Me.mLampRatedLU
            ElseIf mLampLUTotal = 0 AndAlso mIsAbsolutePhotometry Then
                'not calced for some reason
                If PhotometryType = Enums.FormatTypes.TypeC Then
                    C.CalculatePhotometricWeb()
                Else
                    B.CalculatePhotometricWeb()
                    ' For Type-B the total comes straight from BPhotometry.LumensTotal; for
                    ' Type-C, mLampLUTotal is returned after the calculation.
                    Return B.LumensTotal
                End If
                Return mLampLUTotal
            Else
                Return mLampLUTotal
            End If
        End Get
        Set(ByVal Value As Single)
            mLampLUTotal = Value
        End Set
    End Property
    Public Property NumOfLamps() As Single                  'number of lamps
        Get
            Return mNumOfLamps
        End Get
        Set(ByVal Value As Single)
            mNumOfLamps = Value
        End Set
    End Property
    Public Property CandelaMult() As Single                 'candela mulitplier
        Get
            Return mCandelaMult
        End Get
        Set(ByVal Value As Single)
            mCandelaMult = Value
        End Set
    End Property
    Public Property Filename() As String                   'file name
        Get
            Return mFileName
        End Get
        Set(ByVal Value As String)
            mFileName = Value
        End Set
    End Property
    Public ReadOnly Property FilenameOnly() As String
        Get
            ' Removes the folder and extension from the stored path.
            Return System.IO.Path.GetFileNameWithoutExtension(mFileName)
        End Get
    End Property
    Public ReadOnly Property LampOutputString() As String
        Get
            Dim LampText As String = " lamp"
            If NumOfLamps > 1 Then LampText &= "s"
            ' The total is rounded to one decimal before the per-lamp division, so the division
            ' result is not rounded: a total of 3200.04 with 3 lamps rounds to 3200 and then gives
            ' 1066.6667 per lamp.
            Dim LU As Single = LampLUTotal
            LU = Math.Round(LU, 1)
            If IsAbsolutePhotometry = False Then
                ' When NumOfLamps is zero or negative the division is skipped and the full total
                ' is shown as the per-lamp figure.
                If NumOfLamps > 0 Then LU /= NumOfLamps
                'LampLUTotal is the total of all lamps, so it is divided by the number of lamps to give the rating per lamp
                Return NumOfLamps & LampText & ", rated " & LumenText2 & "/lamp: " & LU
            Else
                Return "Total luminaire " & LumenText2 & ": " & LU
            End If
        End Get
    End Property
    Public ReadOnly Property FileFormatText() As String
        Get
            Dim S As String
            ' Format2002 and any value not listed here both fall to Case Else and get the 2002
            ' label.
            Select Case FileFormatType
                Case Enums.FileFormatTypes.Format2000
                    S = "LM-63-2000"
                Case Enums.FileFormatTypes.Format1995
                    S = "LM-63-1995"
                Case Enums.FileFormatTypes.Format1991
                    S = "LM-63-1991"
                Case Enums.FileFormatTypes.Format1986
                    S = "LM-63-1986"
                Case Else
                    S = "LM-63-2002"
            End Select
            Return S.ToUpper()

        End Get
    End Property
    Public ReadOnly Property SymbolOfIllumination() As String
        Get
            Return IllumTag
        End Get
    End Property
    Public ReadOnly Property SymbolOfDistance() As String
        Get
            Return DistTag
        End Get
    End Property

    Public ReadOnly Property EfficiencyFromOriginal() As Single
        'Based on the absolute data in the ies file (through the Type-C or Type-B calculations),
        'not on the multiplier setting alone

        Get
            ' IIf evaluates both branches, so reading this builds and calculates both C and B
            ' whatever the photometry type; the Object result is converted to Single.
            Return IIf(PhotometryType = Enums.FormatTypes.TypeC, C.EfficiencyTotal, B.EfficiencyTotal)
        End Get
    End Property

    Public ReadOnly Property MaxCdString() As String
        Get
            Dim s As String = IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdString, B.MaxCdString)
            ' The HTML entity replaces the degree sign so the text can go into HTML; the
            ' _PlainText variants keep the symbol.
            s = s.Replace("°", "&deg;")
            Return s
        End Get
    End Property
    Public ReadOnly Property MaxCdString_PlainText() As String
        Get
            Dim s As String = IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdString, B.MaxCdString)
            Return s
        End Get
    End Property
    Public ReadOnly Property MaxCdShortString() As String
        Get
            Dim s As String = IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdShortString, B.MaxCdShortString)
            s = s.Replace("°", "&deg;")
            Return s
        End Get
    End Property
    Public ReadOnly Property MaxCdShortString_PlainText() As String
        Get
            Dim s As String = IIf(PhotometryType = Enums.FormatTypes.TypeC, C.MaxCdShortString, B.MaxCdShortString)
            Return s
        End Get
    End Property

    Public ReadOnly Property MaxCdFromOriginal() As Single
        Get
            ' Like EfficiencyFromOriginal, IIf makes both C and B initialize before the Type-C or
            ' Type-B value is picked.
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
        Set(ByVal Value As Boolean)
            mIsAbsolutePhotometry = Value
        End Set
    End Property
    Public Property HasFloodData() As Boolean
        Get
            Return mHasFloodData
        End Get
        Set(ByVal Value As Boolean)
            mHasFloodData = Value
        End Set
    End Property
    Public Property Symmetry() As Enums.Symmetry                      'symmetry designation
        Get
            Return mSymmetry
        End Get
        Set(ByVal Value As Enums.Symmetry)
            mSymmetry = Value
        End Set
    End Property

    Public Property FileString() As String                  'unmodified low-level keyword/values of ies file
        Get
            Return mFileString
        End Get
        Set(ByVal Value As String)
            mFileString = Value
        End Set
    End Property

    ''' <summary>
    ''' On first read, and whenever the cached text is empty, the text is built. The dimension
    ''' setters do not clear the cache, so a changed LUMOPEN value is not shown once text exists.
    ''' </summary>
    Public ReadOnly Property LuminousOpeningFullString() As String 'luinous opening string
        Get
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return FullOpeningStr
        End Get
    End Property
    Public ReadOnly Property LuminousOpeningShape() As String 'luminous opening shape
        Get
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return ShapeStr
        End Get
    End Property
    Public ReadOnly Property LuminousOpeningType() As Enums.LuminousOpeningTypes 'type of luinous opening (rect, circ, ellipse, etc)
        Get
            If FullOpeningStr = "" Then
                CalcLuminousOpening()
            End If
            Return mOpeningType
        End Get
    End Property
    Public Property LuminousWidth() As Single 'width of luinous opening (LUMOPEN W term)
        Get
            Return mWidth
        End Get
        Set(ByVal Value As Single)
            mWidth = Value
        End Set
    End Property
    Public Property LuminousHeight() As Single   'height of luinous opening (LUMOPEN H term)
        Get
            Return mHeight
        End Get
        Set(ByVal Value As Single)
            mHeight = Value
        End Set
    End Property
    Public Property LuminousLength() As Single   'length of luinous opening ( LUMOPEN L term)
        Get
            Return mLength
        End Get
        Set(ByVal Value As Single)
            mLength = Value
        End Set
    End Property
    Public Property PhysicalWidth() As Single     'width of fixture (fix W keyword)
        Get
            Return fixWidth
        End Get
        Set(ByVal Value As Single)
            fixWidth = Value
        End Set
    End Property
    Public Property PhysicalHeight() As Single   'height of fixture (FIX H keyword)
        Get
            Return fixHeight
        End Get
        Set(ByVal Value As Single)
            fixHeight = Value
        End Set
    End Property
    Public Property PhysicalLength() As Single   'length of fixture (FIX L keyword)
        Get
            Return fixLength
        End Get
        Set(ByVal Value As Single)
            fixLength = Value
        End Set
    End Property
    Public ReadOnly Property PhysicalDimensionString() As String 'fixture dimensions (L, W, H)
        Get
            Dim S As String = "n/a"
            ' Absolute values are used because negative signs only mark curved shapes in the file.
            ' DistMult and DistTag convert the stored value to display units and add the unit
            ' label.
            Dim l As String = Math.Round(Math.Abs(fixLength) * DistMult, 2) & DistTag
            Dim W As String = Math.Round(Math.Abs(fixWidth) * DistMult, 2) & DistTag
            Dim h As String = Math.Round(Math.Abs(fixHeight) * DistMult, 2) & DistTag
            S = "L: " & l & ", W: " & W & ", H: " & h
            Return S
        End Get
    End Property
    ''' <summary>
    ''' Rounds a peak candela up to the next step of a scale that grows with the value. Examples:
    ''' 3.2 gives 4, 47 gives 50, 730 gives 740, 2350 gives 2400, 12345 gives 13000. An exact
    ''' multiple still moves up one step: 45 gives 50.
    ''' </summary>
    Public Function GetPlotExtentsFromCd(ByVal Cd As Single) As Single
        If Cd < 1 Then
            ' Below 1 it adds 0.1 and rounds to one decimal: 0.43 becomes 0.53, then 0.5.
            Cd += 0.1
            Return Math.Round(Cd, 1)
        ElseIf Cd < 5 Then
            Return Cd - (Cd Mod 1) + 1
        ElseIf Cd < 100 Then
            Return Cd - (Cd Mod 5) + 5
        ElseIf Cd < 1000 Then
            Return Cd - (Cd Mod 10) + 10
        ElseIf Cd < 10000 Then
            Return Cd - (Cd Mod 100) + 100
        Else
            Return Cd - (Cd Mod 1000) + 1000
        End If
    End Function 'automatically returns plot nominal value for a given candela value

    Public Overridable Function Clone() As Object
        Dim lT As DataClass

        Dim lC, lR As Int32
        ' MemberwiseClone copies references, so the arrays below are allocated again to give the
        ' copy its own angle and candela data. TiltAngles and TiltMultFactors are not reallocated,
        ' so they stay shared with the original.
        lT = MemberwiseClone()

        ' Clearing the flags makes the copy build its own C and B on first read instead of using
        ' the original's objects, which are still referenced by the copied fields.
        lT.mhasCInitialized = False
        lT.mhasBInitialized = False
        lT.mIndoor = New Indoor(lT)
        lT.mOutDoor = New Outdoor(lT)

        lT.lHorNum = lHorNum
        ' ReDim to a count minus one gives the exact size; a count of zero gives an empty array.
        ReDim lT.lhorA(lT.lHorNum - 1)  'horiz angles
        For lC = 0 To lT.lHorNum - 1
            lT.lhorA(lC) = lhorA(lC)
        Next

        lT.lVertNum = lVertNum
        ReDim lT.lVertA(lT.lVertNum - 1)  'vert angles
        For lC = 0 To lT.lVertNum - 1
            lT.lVertA(lC) = lVertA(lC)
        Next

        ' The candela table is rebuilt with the vertical count as the first dimension, matching
        ' the (vertical, horizontal) layout of lData.
        ReDim lT.lData(lT.lVertNum - 1, lT.lHorNum - 1)
        For lC = 0 To lT.lHorNum - 1
            For lR = 0 To lT.lVertNum - 1
                lT.lData(lR, lC) = lData(lR, lC)
            Next
        Next


        If OWL IsNot Nothing Then
            ' OWL is cloned against the new instance so its owner reference points at the copy.
            lT.OWL = OWL.Clone(lT)
        End If

        Return lT
    End Function
    ''' <summary>
    ''' Call this after editing the table or angles; the next read of C or B then builds and
    ''' recalculates from the current data.
    ''' </summary>
    Public Sub InvalidateCalculations()
        mhasCInitialized = False
        mhasBInitialized = False
    End Sub
    Public Function RunCalculations(ByRef OutDoor As Boolean, ByRef Flood As Boolean) As Boolean
        ' Returns True and leaves both ByRef arguments unchanged.
        Return True
    End Function

    ''' <summary>
    ''' Uses exact Single equality, so a value that differs only by rounding is not found. The first
    ''' matching column is returned, or -1 when there is no match.
    ''' </summary>
    Public Function GetHorizontalIndex(ByVal Angle As Single) As Integer
        'find which column matches the angle
        Dim i As Int32
        Dim Index As Int32 = -1
        For i = 0 To lHorNum - 1
            If lhorA(i) = Angle Then
                Return i
            End If
        Next
        Return Index
    End Function
    Public Function GetMiscKeyword(ByVal KeywordName As String) As String
        If KeyWords.MISCFILEKEYWORDS <> "" Then

            ' MISCFILEKEYWORDS holds one keyword per line, in the form [NAME] value.
            Dim K() As String = Split(KeyWords.MISCFILEKEYWORDS, vbNewLine)
            For i As Int32 = 0 To K.Length - 1
                Dim s As String = K(i).Trim
                Dim Rval As String
                ' InStr is 1-based, so e > 1 requires a closing bracket after the first character.
                ' The first character is skipped without being checked.
                Dim e As Int32 = InStr(s, "]")
                If e > 1 Then
                    ' For "[COLOR] red", e is 7, so Mid(s, 2, 5) gives "COLOR" and the text after
                    ' the bracket trims to "red". Names are compared without case, and the first
                    ' match wins.
                    Rval = Mid(s, 2, e - 2).Trim
                    If Rval.ToUpper = KeywordName.ToUpper Then
                        Return Mid(s, e + 1, s.Length).Trim
                    End If
                End If
            Next
        End If
        Return ""
    End Function

    Private Sub CalcLuminousOpening()
        'determine the type of luninous opening from height, width , and length numbers
        '   a point, height = width = length = 0
        '  a non-tilted rectangle, widthxlength
        'a rectangle with sides, widthxlengthxheight
        ' a non-tilted circule:  width = -diameter
        ' a non-tilted ellipse: width = -widthdiameter, length = -lengthdiamter
        ' vertical cylinder: height > 0, width < 0
        ' vertical ellipse wall, height >0, width<0, length <0
        'sphere - diameter heightdiameterx -lengthdiameter x -widthdiameter
        'ellipsoidal sphere: height <0, width <0, length <0
        ' horizontal cylinder along the photometric horizontal:  height < 0, width<0 length >0
        'tilted rectangle - fixture can also be tilted (TILT=) to show the orientation
        'must check whether LumOpen is actually = fixture.  If not the tilt property must be interogated
        'unknown -- any other combo of positive and negative height, width,length is technically an unknown shape

        Dim ShapeString As String
        Dim DimensionStr As String
        Dim Lstr As String, Wstr As String, Hstr As String

        ' Feet are shown as inches with a double-quote mark: a stored 0.5 becomes 6". Other unit
        ' types use DistMult and DistTag.
        If DistType = Enums.DistanceTypes.Feet Then
            Lstr = Math.Round(Math.Abs(mLength) * 12, 2) & """"
            Wstr = Math.Round(Math.Abs(mWidth) * 12, 2) & """"
            Hstr = Math.Round(Math.Abs(mHeight) * 12, 2) & """"
        Else
            Lstr = Math.Round(Math.Abs(mLength) * DistMult, 2) & DistTag
            Wstr = Math.Round(Math.Abs(mWidth) * DistMult, 2) & DistTag
            Hstr = Math.Round(Math.Abs(mHeight) * DistMult, 2) & DistTag
        End If

        ' Stays Undetermined for the horizontal-cylinder case and the unmatched case, because
        ' neither sets a type.
        mOpeningType = Enums.LuminousOpeningTypes.Undetermined
        ' The branch order matters. Each sign pattern takes the first test it passes, so a later
        ' test never sees a case an earlier one has already handled.
        If mHeight = 0 And mWidth = 0 And mLength = 0 Then
            ShapeString = "Point"
            DimensionStr = ""
            mOpeningType = Enums.LuminousOpeningTypes.PointSource
        ElseIf mHeight = 0 And mWidth > 0 And mLength > 0 Then
            ShapeString = "Rectangle"
            DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Rectangular
        ElseIf mHeight > 0 And mWidth > 0 And mLength > 0 Then
            ShapeString = "Rectangle w/Luminous Sides"
            DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ", H: " & Hstr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Rectangular
        ElseIf mHeight < 0 And mWidth < 0 And mLength = 0 Then
            ShapeString = "Circular"
            DimensionStr = " (Dia: " & Wstr & ", " & Lstr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Circular
        ElseIf mHeight = 0 And mWidth < 0 And mLength < 0 Then
            ' Equal negative length and width mean a circle: W = L = -0.5 in feet gives Circular
            ' (Dia: 6").
            If mLength = mWidth Then
                ShapeString = "Circular"
                DimensionStr = " (Dia: " & Wstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Circular
            Else
                ShapeString = "Ellipse"
                DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Ellipse
            End If
        ElseIf mLength = 0 And mWidth < 0 Then
            ShapeString = "Circular"
            DimensionStr = " (Dia: " & Wstr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Circular
        ElseIf mHeight > 0 And mWidth < 0 And mLength < 0 Then
            ' Equal negative width and length give a round cylinder; unequal values give an
            ' elliptical one.
            If mWidth = mLength Then
                ShapeString = "Vertical Cylinder"
                DimensionStr = " (Dia : " & Wstr & ", H: " & Hstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.VerticalCylinder
            Else
                ShapeString = "Vert Ellipsoidal Cylinder"
                DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ", H: " & Hstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.VerticalEllipseCylinder
            End If

        ElseIf mHeight < 0 And mWidth < 0 And mLength < 0 Then
            ' Compares the formatted strings, so dimensions that round to the same text count as
            ' equal. Height must differ from both width and length to count as an ellipsoid; if it
            ' matches either, the shape is labelled a sphere.
            If Hstr <> Wstr And Hstr <> Lstr Then
                ShapeString = "Ellipsoidal Spheroid"
                DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ", H: " & Hstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Sphere
            Else
                'just show dia_x = diamax, dia_y = diamin
                ShapeString = "Sphere"
                DimensionStr = "  (Dia X: " & Wstr & ", Dia Y: " & Lstr & ")"
                mOpeningType = Enums.LuminousOpeningTypes.Sphere
            End If
        ElseIf mHeight < 0 And mWidth < 0 And mLength < 0 Then
            ShapeString = "Ellipsoidal Sphere"
            DimensionStr = " (L: " & Lstr & ", W: " & Wstr & ", H: " & Hstr & ")"
            mOpeningType = Enums.LuminousOpeningTypes.Sphere
        ElseIf mHeight < 0 And mWidth < 0 And mLength > 0 Then
            ShapeString = "Horiz Cylinder along Photometric Horizontal"
            DimensionStr = " (Dia X: " & Wstr & ", Dia Y: " & Lstr & ", H: " & Hstr & ")"
        Else
            ' Any other sign combination gets no shape name, and its dimension text has no leading
            ' space.
            ShapeString = ""
            DimensionStr = "(L: " & Lstr & ", W: " & Wstr & ", H: " & Hstr & ")"
        End If

        Me.ShapeStr = ShapeString
        ' Filling FullOpeningStr stops the properties from rebuilding this text. A Point result
        ' gives just "Point".
        Me.FullOpeningStr = ShapeString & DimensionStr
    End Sub
End Class
