' Estimates how many luminaires a rectangular room needs, or what illuminance a given fixture
' count yields, using the lumen method with a coefficient of utilization, and also holds a set of
' chart colours. A RoomEstimator is built from a PhotomTeldeno instance and copies lamp lumens,
' lamp count, wattage and catalogue text from its DataClass. Callers then fill in the room,
' reflectance, unit and target fields and call GetResults, which validates them, computes cavity
' height and room cavity ratio, asks COU for the CU, and fills Result. MakeRoomGraphic passes this
' whole object, with its shared DataClass and SessionSettings, to clsRoomGraphic.
Option Explicit On
Imports System.Drawing
Public Class RoomEstimator

#Region "Public Properties and Methods"
    ''' <summary>
    ''' Output of GetResults. Every field is reset to zero at the start of each call, so after a
    ''' validation error it reads as zeros rather than the previous room's values.
    ''' </summary>
    Public Structure Results
        Public NumOfFixtures As Single
        Public RCR As Single
        Public CU As Single
        Public Illuminance As Single
        Public CavityHeight As Single
        Public LPD As Single
    End Structure 'Results
    ''' <summary>
    ''' Taken from the PhotomTeldeno instance given to the constructor; the lamp data and the CU
    ''' lookup both read from it.
    ''' </summary>
    Public DC As DataClass
    Public ss As SessionSettings
    Public Illum As Enums.IlluminationTypes = Enums.IlluminationTypes.FootCandle
    ''' <summary>
    ''' Multiplied into IlluminationLevel on input and divided out of Result.Illuminance. It is 1
    ''' for foot-candles and 10.76391 otherwise, and is set by UnitsOfIlumination.
    ''' </summary>
    Public IllumMult As Single
    Public IllumMultOpp As Single
    Public IllumTag As String
    Public Dist As Enums.DistanceTypes = Enums.DistanceTypes.Feet
    ''' <summary>
    ''' Multiplied into every room dimension in GetResults; 1 for feet, 0.3048 otherwise, set by
    ''' UnitsOfDistance. RCR is cavity height times perimeter over area, so this factor cancels
    ''' there and only affects the area in the fixture and illuminance formulas.
    ''' </summary>
    Public DistMult As Single
    Public DistMultOpp As Single
    Public DistTag As String
    Public IlluminationLevel As Single
    Public FixtureCount As Single
    ''' <summary>
    ''' Chooses the GetResults branch: byIlluminanceLevel solves for fixtures from
    ''' IlluminationLevel, and any other value solves for illuminance from FixtureCount.
    ''' </summary>
    Public CalculationType As Enums.RoomCalculationTypes = Enums.RoomCalculationTypes.byIlluminanceLevel
    Public RoomX As Single
    Public RoomY As Single
    Public RoomZ As Single
    Public Workplane As Single
    ''' <summary>
    ''' Luminaire mount height, measured from the floor like Workplane; GetResults requires
    ''' Workplane &lt; MH &lt;= RoomZ.
    ''' </summary>
    Public MH As Single
    Public WallReflectance As Single
    Public FloorReflectance As Single
    Public CeilingReflectance As Single
    ''' <summary>
    ''' Light loss factor, 0 &lt; LLF &lt;= 1, which divides into every fixture count.
    ''' </summary>
    Public LLF As Single
    Public MANUFAC As String
    Public LUMCAT As String
    Public LAMP As String
    ''' <summary>
    ''' Lamp data is kept as strings and converted with CDbl or CType in GetResults. A non-numeric
    ''' value therefore throws a conversion error there instead of one of the numbered validation
    ''' errors.
    ''' </summary>
    Public TotalLampLumens As String
    Public NumOfLamps As String = CStr(1)
    Public InputWattage As String
    Public Result As Results
    ''' <summary>
    ''' Setting this writes only the tag and leaves the multipliers as they are; a later
    ''' UnitsOfDistance assignment overwrites the tag.
    ''' </summary>
    Public Property DistanceString() As String
        Get
            Return DistTag
        End Get
        Set(ByVal Value As String)
            DistTag = Value
        End Set
    End Property 'DistanceString
    Public Property IlluminanceString() As String
        Get
            Return IllumTag
        End Get
        Set(ByVal Value As String)
            IllumTag = Value
        End Set
    End Property 'IlluminanceString
    ''' <summary>
    ''' Returns a fixed string and leaves the real output in Result. Err.Raise throws at once, so
    ''' the caller receives the numbered error and the Exit Function after each check is not
    ''' reached.
    ''' </summary>
    Public Function GetResults() As String
        Result.CavityHeight = 0.0
        Result.CU = 0.0
        Result.Illuminance = 0.0
        Result.LPD = 0.0
        Result.NumOfFixtures = 0.0
        Result.RCR = 0.0
        If RoomX <= 0.0 Then Err.Raise(96, "Room Estimator", "Room X must be greater than zero.") : Exit Function
        If RoomY <= 0.0 Then Err.Raise(97, "Room Estimator", "Room Y must be greater than zero.") : Exit Function
        If RoomZ <= 0.0 Then Err.Raise(98, "Room Estimator", "Room Z must be greater than zero.") : Exit Function
        If Workplane < 0.0 Then Err.Raise(99, "Room Estimator", "Room work plane must be greater than or equal to zero.") : Exit Function
        If MH > RoomZ Or MH <= Workplane Then Err.Raise(100, "Room Estimator", "Luminaire mount height cannot be greater than the room z dimension or less than the work plane dimension.") : Exit Function
        If MH <= Workplane Then Err.Raise(101, "Room Estimator", "Luminaire mount height cannot be less than or equal to the room work plane.") : Exit Function
        If CeilingReflectance <= 0.0 Or CeilingReflectance >= 1.0 Then Err.Raise(101, "Room Estimator", "Ceiling reflectance must be greater than 0 and less than 1.") : Exit Function
        If WallReflectance <= 0.0 Or WallReflectance >= 1.0 Then Err.Raise(101, "Room Estimator", "Wall reflectance must be greater than 0 and less than 1.") : Exit Function
        If FloorReflectance <= 0.0 Or FloorReflectance >= 1.0 Then Err.Raise(101, "Room Estimator", "Floor reflectance must be greater than 0 and less than 1.") : Exit Function
        If LLF <= 0.0 Or LLF > 1.0 Then Err.Raise(101, "Room Estimator", "Maint. Factor(LLF) must be greater than 0 and less than or equal to 1.") : Exit Function
        If CDbl(TotalLampLumens) <= 0.0 Then Err.Raise(101, "Room Estimator", "Lamp lumens must be greater than 0 and less than or equal to 1.") : Exit Function
        ' Reduces to MH - Workplane, the height from the work plane up to the luminaires. Example:
        ' RoomZ 10, Workplane 2.5 and MH 9 give 6.5.
        Result.CavityHeight = RoomZ - Workplane - (RoomZ - MH)
        ' RCR = 5 * h * (X + Y) / (X * Y). Example: a 20 by 30 room with h 6.5 gives 5*6.5*50/600
        ' ≈ 2.71.
        Result.RCR = CType(2.5 * (Result.CavityHeight * DistMult) * (RoomX * DistMult + RoomX * DistMult + RoomY * DistMult + RoomY * DistMult) / (RoomX * DistMult * (RoomY * DistMult)), Single)
        ' CInt rounds the RCR to a whole number before the CU lookup, so 2.71 becomes 3. The
        ' argument is an expression, so the ByRef parameter gets a copy and Result.RCR keeps its
        ' fraction.
        Result.CU = GetRoomCUValue(FloorReflectance, WallReflectance, CeilingReflectance, CInt(Result.RCR), CType(TotalLampLumens, Single))
        If CalculationType = Enums.RoomCalculationTypes.byIlluminanceLevel Then
            If IlluminationLevel < 0.0 Or IlluminationLevel > 10000.0 Then Err.Raise(102, "Room Estimator", "Desired illumination must be between 0 and 10,000 " & IllumTag & ".") : Exit Function
            ' Lumen method: fixtures = area * target / (lamp lumens * CU * LLF). Example: 600 ft²
            ' at 50 FC with 10000 lm, CU 0.6 and LLF 0.8 gives 30000/4800 = 6.25.
            Result.NumOfFixtures = CType((RoomX * DistMult) * (RoomY * DistMult) * (IlluminationLevel * IllumMult) / (CDbl(TotalLampLumens) * Result.CU * LLF), Single)
            ' Recomputes illuminance from the rounded count so that it matches whole fixtures.
            ' Continuing the example, CInt(6.25) = 6, and 6 * 4800 / 600 = 48 FC.
            Result.Illuminance = CType(CInt(Result.NumOfFixtures) / (RoomX * DistMult * (RoomY * DistMult) / (CDbl(TotalLampLumens) * Result.CU * LLF)) / IllumMult, Single)
        Else
            If FixtureCount < 1.0 Or FixtureCount > 10000.0 Then Err.Raise(102, "Room Estimator", "Desired fixture count must be between 1 and 10,000.") : Exit Function
            ' Inverse of the lumen formula, using the requested count unrounded. The next
            ' statement recomputes the count from this illuminance, which gives FixtureCount back
            ' up to floating-point error.
            Result.Illuminance = CType(FixtureCount / (RoomX * DistMult * (RoomY * DistMult) / (CDbl(TotalLampLumens) * Result.CU * LLF)) / IllumMult, Single)
            Result.NumOfFixtures = CType((RoomX * DistMult * (RoomY * DistMult) * (Result.Illuminance * IllumMult)) / (CDbl(TotalLampLumens) * Result.CU * LLF), Single)
        End If
        ' Power density is the rounded fixture count times InputWattage over the raw RoomX*RoomY
        ' product. Any conversion failure is swallowed, leaving LPD at the zero set above.
        Try : Result.LPD = CType(CInt(Result.NumOfFixtures) * CDbl(InputWattage) / ((RoomX * 1.0F) * (RoomY * 1.0F)), Single) : Catch ex As Exception : End Try
        Return "test"
    End Function 'GetResults
    ''' <summary>
    ''' Builds a new COU over the shared DataClass on each call and returns its CU for the given
    ''' floor, wall and ceiling reflectances and RCR.
    ''' </summary>
    Public Function GetRoomCUValue(ByRef Pfc As Single, ByRef Pw As Single, ByRef Pcc As Single, ByRef RCR As Single, ByRef Ilamps As Single) As Single
        With New COU(DC)
            GetRoomCUValue = .GetCUValue(Pfc, Pw, Pcc, RCR)
        End With
    End Function 'GetRoomCUValue
    ''' <summary>
    ''' LUMCAT falls back to LUMINAIRE when empty, and LAMP uses LAMPCAT or else LAMP. Any failure
    ''' is re-raised with vbObjectError, joining the original message and stack trace with "::".
    ''' </summary>
    Public Sub New(ByVal PhotomTELDENOInstance As PhotomTeldeno)
        Try
            DC = PhotomTELDENOInstance.DataClass
            ss = PhotomTELDENOInstance.SessionSettings
            MANUFAC = DC.KeyWords.MANUFAC
            TotalLampLumens = CType(DC.LampRatedLU, String)
            NumOfLamps = CStr(DC.NumOfLamps)
            InputWattage = CStr(DC.InputWattage)
            Dim ts As String = DC.KeyWords.LUMCAT
            If ts = "" Then ts = DC.KeyWords.LUMINAIRE
            LUMCAT = ts
            ts = DC.KeyWords.LAMPCAT
            If ts = "" Then ts = DC.KeyWords.LAMP
            LAMP = ts
            ' Assigning through the properties rather than the fields is what sets DistMult,
            ' IllumMult and the tags. The field initializers set only the enum values, so without
            ' these calls the multipliers would stay zero and the RCR would come out as zero
            ' divided by zero.
            UnitsOfDistance = Enums.DistanceTypes.Feet
            UnitsOfIlumination = Enums.IlluminationTypes.FootCandle
        Catch ex As Exception
            Err.Raise(vbObjectError, ex.Source, ex.Message + "::" + ex.StackTrace)
        End Try
    End Sub 'New 
    ''' <summary>
    ''' Returns True once DrawPlot has returned.
    ''' </summary>
    Public Function MakeRoomGraphic(ByVal OutPutFileName As String, Optional ByRef GraphTitle As String = "") As Boolean
        With New clsRoomGraphic(DC, ss, Me)
            .DrawPlot(OutPutFileName, GraphTitle, False)
        End With
        Return True
    End Function 'MakeRoomGraphic
    Public Property UnitsOfDistance() As Enums.DistanceTypes
        Get
            Return Dist
        End Get
        Set(ByVal Value As Enums.DistanceTypes)
            Dist = Value
            ' Any value other than Feet takes the 0.3048 factor and the "M" tag.
            If Value = Enums.DistanceTypes.Feet Then
                DistMult = 1.0
                DistMultOpp = 3.28084
                DistTag = "FT"
            Else
                DistMult = 0.3048
                DistMultOpp = 1.0
                DistTag = "M"
            End If
        End Set
    End Property 'UnitsOfDistance
    Public Property UnitsOfIlumination() As Enums.IlluminationTypes
        Get
            Return Illum
        End Get
        Set(ByVal Value As Enums.IlluminationTypes)
            Illum = Value
            ' Any value other than FootCandle takes the 10.76391 factor and the tag " LUX", which
            ' has a leading space unlike "FC".
            If Value = Enums.IlluminationTypes.FootCandle Then
                IllumMult = 1.0
                IllumTag = "FC"
            Else
                IllumMult = 10.76391
                IllumTag = " LUX"
            End If
        End Set
    End Property 'UnitsOfIlumination
#End Region
End Class 'RoomEstimator

''' <summary>
''' Chart colours. Only the data-text and legend colours feed brushes; the others are exposed as
''' plain Color values.
''' </summary>
Public Class SessionSettings
    Public gc_GridLine As Color
    Protected gc_Border As Color
    Public gc_TopGrad As Color
    Public gc_BottomGrad As Color
    Public gc_TopGradWin As Color
    Public gc_BottomGradWin As Color
    Protected gc_TitleColor As Color
    Protected gc_LegendColor As Color
    Protected gc_DataText As Color
    Public Brush_Text As Brush
    Public Brush_Legend As Brush
    ''' <summary>
    ''' Rebuilds both brushes from the current data-text and legend colours. Every colour setter
    ''' calls it, including setters for colours that feed no brush.
    ''' </summary>
    Public Sub UpDateColorScheme()
        Brush_Text = New SolidBrush(gc_DataText)
        Brush_Legend = New SolidBrush(gc_LegendColor)
    End Sub 'UpDateColorScheme
    Public Property Color_Border() As Color
        Get
            Return gc_Border
        End Get
        Set(ByVal Value As Color)
            gc_Border = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_Border
    Public Property Color_Gridline() As Color
        Get
            Return gc_GridLine
        End Get
        Set(ByVal Value As Color)
            gc_GridLine = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_Gridline
    Public Property Color_TextTitle() As Color
        Get
            Return gc_TitleColor
        End Get
        Set(ByVal Value As Color)
            gc_TitleColor = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_TextTitle
    Public Property Color_TextLegend() As Color
        Get
            Return gc_LegendColor
        End Get
        Set(ByVal Value As Color)
            gc_LegendColor = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_TextLegend
    Public Property Color_TextData() As Color
        Get
            Return gc_DataText
        End Get
        Set(ByVal Value As Color)
            gc_DataText = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_TextData
    Public Property Color_TopGradient() As Color
        Get
            Return gc_TopGrad
        End Get
        Set(ByVal Value As Color)
            gc_TopGrad = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_TopGradient
    Public Property Color_BottomGradient() As Color
        Get
            Return gc_BottomGrad
        End Get
        Set(ByVal Value As Color)
            gc_BottomGrad = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_BottomGradient
    Public Property Color_TopGradientGrid() As Color
        Get
            Return gc_TopGradWin
        End Get
        Set(ByVal Value As Color)
            gc_TopGradWin = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_TopGradientGrid
    Public Property Color_BottomGradientGrid() As Color
        Get
            Return gc_BottomGradWin
        End Get
        Set(ByVal Value As Color)
            gc_BottomGradWin = Value
            UpDateColorScheme()
        End Set
    End Property 'Color_BottomGradientGrid
    ''' <summary>
    ''' Defaults are white gradients, light gray grid lines, and blue shades for the border and
    ''' text.
    ''' </summary>
    Public Sub New()
        gc_GridLine = Color.LightGray
        gc_Border = Color.FromArgb(132, 169, 255)
        gc_TopGrad = Color.White
        gc_BottomGrad = Color.White
        gc_TopGradWin = Color.White
        gc_BottomGradWin = Color.White
        gc_TitleColor = Color.FromArgb(0, 96, 191)
        gc_LegendColor = Color.FromArgb(0, 10, 32)
        gc_DataText = Color.FromArgb(0, 45, 149)
        Brush_Text = New SolidBrush(gc_DataText)
        Brush_Legend = New SolidBrush(gc_LegendColor)
        UpDateColorScheme()
    End Sub
End Class
