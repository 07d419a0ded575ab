''' <summary>
''' Estimates the lighting of a rectangular room from its size, mounting and work-plane heights,
''' surface reflectances, light loss factor and lamp data taken from a DataClass. The constructor
''' copies lamp lumens, wattage and catalogue keywords from the PhotomTeldeno instance. It then sets
''' feet and foot-candle units, whose setters fill the multipliers and tags that GetResults uses.
''' GetResults checks the inputs and derives cavity height and room cavity ratio. It gets a
''' utilisation coefficient from COU through GetRoomCUValue, then solves for fixture count or
''' illuminance and leaves every figure in Result. MakeRoomGraphic passes this object to
''' clsRoomGraphic for drawing.
''' </summary>
Public Class RoomEstimator
    Public DC As DataClass
    Public ss As SessionSettings
    ''' <summary>
    ''' Assigning Dist or Illum directly skips the unit property setters, so multipliers and tags
    ''' stay as they were; change units through UnitsOfDistance and UnitsOfIlumination instead.
    ''' </summary>
    Public Illum As Enums.IlluminationTypes = Enums.IlluminationTypes.FootCandle
    Public IllumMult As Single
    Public IllumMultOpp As Single
    Public IllumTag As String
    Public Dist As Enums.DistanceTypes = Enums.DistanceTypes.Feet
    ''' <summary>
    ''' Every length in GetResults is multiplied by this; it stays zero until UnitsOfDistance is
    ''' set, which the constructor does.
    ''' </summary>
    Public DistMult As Single
    Public DistMultOpp As Single
    Public DistTag As String
    ''' <summary>
    ''' Reads and writes the tag alone; setting it leaves DistMult unchanged, and the next
    ''' UnitsOfDistance assignment overwrites it.
    ''' </summary>
    Public Property DistanceString() As String
        Get
            DistanceString = DistTag
        End Get
        Set(value As String)
            DistTag = value
        End Set
    End Property

    Public Property IlluminanceString() As String
        Get
            IlluminanceString = IllumTag
        End Get
        Set(value As String)
            IllumTag = value
        End Set
    End Property


    Public IlluminationLevel As Single
    Public FixtureCount As Single

    Public CalculationType As Enums.RoomCalculationTypes = Enums.RoomCalculationTypes.byIlluminanceLevel

    Public RoomX As Single
    Public RoomY As Single
    Public RoomZ As Single
    Public Workplane As Single
    Public MH As Single

    Public WallReflectance As Single
    Public FloorReflectance As Single
    Public CeilingReflectance As Single

    Public LLF As Single
    Public MANUFAC As String
    Public LUMCAT As String
    Public LAMP As String
    Public TotalLampLumens As String
    Public NumOfLamps As String = 1
    Public InputWattage As String


    ''' <summary>
    ''' Results are zeroed first, so a caller that catches an error raised by a check below sees
    ''' every figure at zero. Checks run in order and the first one that fails stops the method.
    ''' Callers read the figures from Result; the returned string carries none of them.
    ''' </summary>
    Public Function GetResults() As String
        Result.CavityHeight = 0
        Result.CU = 0
        Result.Illuminance = 0
        Result.LPD = 0
        Result.NumOfFixtures = 0
        Result.RCR = 0

        If RoomX <= 0 Then Err.Raise(96, "Room Estimator", "Room X must be greater than zero.")
        If RoomY <= 0 Then Err.Raise(97, "Room Estimator", "Room Y must be greater than zero.")
        If RoomZ <= 0 Then Err.Raise(98, "Room Estimator", "Room Z must be greater than zero.")
        If Workplane < 0 Then Err.Raise(99, "Room Estimator", "Room work plane must be greater than or equal to zero.")
        If MH > RoomZ Or MH <= Workplane Then Err.Raise(100, "Room Estimator", "Luminaire mount height cannot be greater than the room z dimension or less than the work plane dimension.")
        If MH <= Workplane Then Err.Raise(101, "Room Estimator", "Luminaire mount height cannot be less than or equal to the room work plane.")
        If CeilingReflectance <= 0 Or CeilingReflectance >= 1 Then Err.Raise(101, "Room Estimator", "Ceiling reflectance must be greater than 0 and less than 1.")
        If WallReflectance <= 0 Or WallReflectance >= 1 Then Err.Raise(101, "Room Estimator", "Wall reflectance must be greater than 0 and less than 1.")
        If FloorReflectance <= 0 Or FloorReflectance >= 1 Then Err.Raise(101, "Room Estimator", "Floor reflectance must be greater than 0 and less than 1.")
        If LLF <= 0 Or LLF > 1 Then Err.Raise(101, "Room Estimator", "Maint. Factor(LLF) must be greater than 0 and less than or equal to 1.")
        If TotalLampLumens <= 0 Then Err.Raise(101, "Room Estimator", "Lamp lumens must be greater than 0 and less than or equal to 1.")

        ' Reduces to MH minus Workplane; RoomZ 10, MH 9 and work plane 2.5 give 6.5.
        Result.CavityHeight = RoomZ - Workplane - (RoomZ - MH)
        ' DistMult appears squared above and below the division and cancels, so RCR is 2.5 ×
        ' height × perimeter ÷ area in any unit: a 20 by 10 room with cavity height 8 gives 2.5 ×
        ' 8 × 60 ÷ 200 = 6.
        Result.RCR = 2.5 * (Result.CavityHeight * DistMult) * (((RoomX * DistMult + RoomX * DistMult) + (RoomY * DistMult + RoomY * DistMult))) / ((RoomX * DistMult) * (RoomY * DistMult))


        ' CInt rounds RCR to a whole number before the lookup, so 6.4 is looked up as 6; the lumen
        ' text is converted to Single for the call.
        Result.CU = GetRoomCUValue(FloorReflectance, WallReflectance, CeilingReflectance, CInt(Result.RCR), TotalLampLumens)

        If CalculationType = Enums.RoomCalculationTypes.byIlluminanceLevel Then
            If IlluminationLevel < 0 Or IlluminationLevel > 10000 Then Err.Raise(102, "Room Estimator", "Desired illumination must be between 0 and 10,000 " & IllumTag & ".")
            ' Lumens needed over the area divided by lumens each fixture delivers: a 20 by 10 ft
            ' room at 50 FC with 5000 lamp lumens, CU 0.5 and LLF 0.8 needs 200 × 50 ÷ 2000 = 5
            ' fixtures.
            Result.NumOfFixtures = (RoomX * DistMult * (RoomY * DistMult) * (IlluminationLevel * IllumMult)) / ((TotalLampLumens * Result.CU * LLF))
            ' Illuminance is recomputed from the count rounded by CInt, so it reports what a whole
            ' number of fixtures gives; 5.4 becomes 5.
            Result.Illuminance = (CInt(Result.NumOfFixtures)) / (((RoomX * DistMult) * (RoomY * DistMult)) / ((TotalLampLumens * Result.CU * LLF))) / IllumMult
        Else
            If FixtureCount < 1 Or FixtureCount > 10000 Then Err.Raise(102, "Room Estimator", "Desired fixture count must be between 1 and 10,000.")
            Result.Illuminance = (FixtureCount) / (((RoomX * DistMult) * (RoomY * DistMult)) / ((TotalLampLumens * Result.CU * LLF))) / IllumMult
            ' Inverts the line above, so NumOfFixtures returns FixtureCount apart from float
            ' rounding; this branch does not round the count.
            Result.NumOfFixtures = (RoomX * DistMult * (RoomY * DistMult) * (Result.Illuminance * IllumMult)) / ((TotalLampLumens * Result.CU * LLF))
        End If

        Try
            ' Watts per unit floor area from the rounded fixture count and the room dimensions as
            ' entered, without DistMult. If the wattage text cannot be converted, the error is
            ' swallowed and LPD keeps the zero set at the start.
            Result.LPD = (CInt(Result.NumOfFixtures) * InputWattage) / (RoomX * 1 * (RoomY * 1))
        Catch ex As Exception

        End Try
        Return "test"
    End Function

    ''' <summary>
    ''' Builds a new COU from DC on each call and returns its coefficient for the given floor, wall
    ''' and ceiling reflectances and RCR.
    ''' </summary>
    Public Function GetRoomCUValue(ByRef Pfc As Single, ByRef Pw As Single, ByRef Pcc As Single, ByRef RCR As Single, ByRef Ilamps As Single) As Single
        Dim jCOU As New COU(DC)
        GetRoomCUValue = jCOU.GetCUValue(Pfc, Pw, Pcc, RCR)
    End Function

    Public Structure Results
        Dim NumOfFixtures As Single
        Dim RCR As Single
        Dim CU As Single
        Dim Illuminance As Single
        Dim CavityHeight As Single
        Dim LPD As Single
    End Structure

    Public Result As Results

    ''' <summary>
    ''' An empty catalogue keyword makes LUMCAT fall back to the luminaire keyword and LAMP to the
    ''' lamp keyword. Setting the unit properties here readies the multipliers for GetResults. Any
    ''' failure is raised again with vbObjectError, joining message and stack trace with "::".
    ''' </summary>
    Public Sub New(ByVal PhotomTELDENOInstance As PhotomTeldeno)
        Try
            DC = PhotomTELDENOInstance.DataClass
            ss = PhotomTELDENOInstance.SessionSettings
            MANUFAC = DC.KeyWords.MANUFAC
            TotalLampLumens = DC.LampRatedLU
            NumOfLamps = DC.NumOfLamps
            InputWattage = DC.InputWattage
            LUMCAT = DC.KeyWords.LUMCAT
            If LUMCAT = "" Then LUMCAT = DC.KeyWords.LUMINAIRE
            LAMP = DC.KeyWords.LAMPCAT
            If LAMP = "" Then LAMP = DC.KeyWords.LAMP

            UnitsOfDistance = Enums.DistanceTypes.Feet
            UnitsOfIlumination = Enums.IlluminationTypes.FootCandle
        Catch ex As Exception
            Err.Raise(vbObjectError, ex.Source, ex.Message & "::" & ex.StackTrace)
        End Try
    End Sub

    Public Function MakeRoomGraphic(ByVal OutPutFileName As String, Optional ByRef GraphTitle As String = "") As Boolean
        Dim r As New clsRoomGraphic(DC, ss, Me)
        r.DrawPlot(OutPutFileName, GraphTitle, False)
        Return True
    End Function

    Public Property UnitsOfDistance() As Enums.DistanceTypes
        Get
            UnitsOfDistance = Dist
        End Get

        Set(ByVal value As Enums.DistanceTypes)
            Dist = value

            If value = Enums.DistanceTypes.Feet Then
                DistMult = 1
                DistMultOpp = 3.28084001799897
                DistTag = "FT"
            Else
                DistMult = 0.3048
                DistMultOpp = 1
                DistTag = "M"
            End If
        End Set
    End Property

    Public Property UnitsOfIlumination() As Enums.IlluminationTypes
        Get
            UnitsOfIlumination = Illum
        End Get
        Set(ByVal value As Enums.IlluminationTypes)
            Illum = value

            ' Any value other than FootCandle is treated as lux, with IllumMult as lux per
            ' foot-candle; this tag keeps its leading space.
            If value = Enums.IlluminationTypes.FootCandle Then
                IllumMult = 1
                IllumTag = "FC"
            Else
                IllumMult = 10.76391
                IllumTag = " LUX"
            End If
        End Set
    End Property

End Class
