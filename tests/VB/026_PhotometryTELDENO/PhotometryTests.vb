Imports System.Drawing
Imports PhotometryTELDENO
Imports PhotometryTELDENO.Enums

' Tests of the photometry library (026) on three small files written here: a keyword-text file
' (.ies, LM-63 layout), a EULUMDAT file (.ldt) and an OWL file (.pho). Every test sets the
' licence flag itself (modGlobal.IsValidated) and so begins behind the licence check.
Public Class PhotometryTests
    ''' <summary>
    ''' Every test writes its input files to this one fixed folder under the temp path; Write
    ''' overwrites a file of the same name, so each test writes its file before it reads it.
    ''' </summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "photom026")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so the folder exists and the shared licence flag
    ''' is set before every test, even after PhotometryLicenceTests has cleared the flag.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(Dir)
        modGlobal.IsValidated = True
    End Sub

    <Fact>
    Public Sub TypeBFileReadsBackWithEachCandelaOnItsAngle()
        ' LM-63 header "1 1000 1 19 5 1 1 1 1 0" gives one 1000 lm lamp with 19 vertical and 5
        ' horizontal angles, photometric type C; "1 1 20" ends with 20 input watts. The
        ' horizontals run 0 to 360 in 90 degree steps, so this is a full-circle, asymmetric table.
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("IESNA:LM-63-2002").AppendLine("[TEST] TB").AppendLine("TILT=NONE").AppendLine("1 1000 1 19 5 1 1 1 1 0").AppendLine("1 1 20")
        sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) i * 10))).AppendLine("0 90 180 270 360")
        ' Each plane scales the cosine profile Cd(v, 0): for example 1.8 * 250 = 450 cd at 0
        ' degrees. The last factor repeats the first, so plane 360 matches plane 0.
        For Each f In {1.0, 1.2, 1.5, 1.8, 1.0}
            sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) Math.Round(f * Cd(i * 10, 0), 1))))
        Next
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFile(Write("asym.ies", sb.ToString), True))
        ' The B table is cloned before saving, so the comparison uses the values that were read
        ' rather than anything p holds after the save.
        Dim original = CType(p.DataClass.B.Candelas.Clone(), Single(,))
        Dim typeB = Path.Combine(Dir, "typeb.ies")
        ' Saving as TypeB writes the table in the B coordinate system; the file read back is
        ' compared cell by cell within 0.01 cd to allow for rounding in the written text.
        Assert.True(p.SaveFile(typeB, CoordSystemTypes.TypeB))
        Dim q As New PhotomTeldeno
        Assert.Equal("", q.ParseFile(typeB, True))
        ' The verticals must match first; otherwise the indices v and h below would not name the
        ' same angles in both tables.
        Assert.Equal(p.DataClass.B.Verticals, q.DataClass.B.Verticals)
        For v = 0 To original.GetLength(0) - 1
            For h = 0 To original.GetLength(1) - 1
                Assert.InRange(q.DataClass.B.Candelas(v, h), original(v, h) - 0.01F, original(v, h) + 0.01F)
            Next
        Next
    End Sub

    <Fact>
    Public Sub EulumdatSymmetricAboutC0C180KeepsThe180Plane()
        Dim lines As New List(Of String) From {"ACME", "1", "2", "4", "90", "4", "30", "R1", "EUL luminaire", "EUL-2", "sym.ldt", "2020",
            "600", "600", "80", "500", "500", "0", "0", "0", "0", "100", "80", "1", "0", "1", "1", "LED", "1000", "4000", "80", "25"}
        lines.AddRange(Enumerable.Repeat("0.5", 10))
        lines.AddRange({"0", "90", "180", "270", "0", "30", "60", "90"})
        ' The third block belongs to C180: 400, 250, 100 and 0 at gamma 0, 30, 60 and 90. That is
        ' why 250 is expected at gamma index 1 on the 180 plane.
        lines.AddRange({"400", "350", "200", "0", "400", "300", "150", "0", "400", "250", "100", "0"})
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFileFromString(String.Join(vbCrLf, lines) & vbCrLf, True, True, FileTypes.Eulumdat, "sym.ldt"))
        Dim c = p.DataClass.C
        Assert.Equal(250.0F, c.Candelas(1, Array.IndexOf(c.Horizontals, 180.0F)))
    End Sub

    <Fact>
    Public Sub EulumdatFullCircleKeepsItsLastPlaneAndClosesAt360()
        ' Symmetry 0 means that no plane is mirrored, so all 12 C planes at 30 degree steps are
        ' listed, each with the 2 gamma angles 0 and 90, which gives 24 intensities.
        Dim lines As New List(Of String) From {"ACME", "1", "0", "12", "30", "2", "90", "R1", "EUL luminaire", "EUL-3", "full.ldt", "2020",
            "600", "600", "80", "500", "500", "0", "0", "0", "0", "100", "80", "1", "0", "1", "1", "LED", "1000", "4000", "80", "25"}
        lines.AddRange(Enumerable.Repeat("0.5", 10))
        lines.AddRange(Enumerable.Range(0, 12).Select(Function(i) CStr(i * 30)))
        lines.AddRange({"0", "90"})
        For i = 0 To 11 ' C plane i * 30 holds 100 + 10 * i at both gamma angles
            lines.AddRange({CStr(100 + i * 10), CStr(100 + i * 10)})
        Next
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFileFromString(String.Join(vbCrLf, lines) & vbCrLf, True, True, FileTypes.Eulumdat, "full.ldt"))
        ' Turned by 270 degrees, C90 lands on 0, C330 on 240 and C60 on 330, and 360 repeats 0.
        Dim c = p.DataClass.C
        ' The parsed table holds 13 horizontals, 0 to 360, because a closing 360 plane is added
        ' after the 12 listed ones.
        Assert.Equal(Enumerable.Range(0, 13).Select(Function(i) CSng(i * 30)), c.Horizontals)
        ' Worked through the turn: h = 8 (240) takes C330, i = 11, so 100 + 110 = 210; h = 9 (270)
        ' takes C0, which is 100.
        Assert.Equal({130, 140, 150, 160, 170, 180, 190, 200, 210, 100, 110, 120, 130}, Enumerable.Range(0, 13).Select(Function(h) CInt(c.Candelas(1, h))))
    End Sub

    <Fact>
    Public Sub OwlTextWithoutAFinalLineBreakKeepsItsLastLine()
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFile(OwlFile(), True))
        ' The table is cloned because the second parse below loads into the same p.
        Dim fromFile = CType(p.DataClass.C.Candelas.Clone(), Single(,))
        ' TrimEnd removes the final CRLF, so the last DATA line ends the text with no line break
        ' after it.
        Assert.Equal("", p.ParseFileFromString(File.ReadAllText(OwlFile()).TrimEnd(), True, True, FileTypes.OWLPhotometry, "o.pho"))
        Assert.Equal(fromFile, p.DataClass.C.Candelas)
    End Sub

    <Fact>
    Public Sub BasicParseKeepsTheInputWattsAtTheEndOfTheirLine()
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFile(KeywordFile(), False))
        Assert.Equal(20.0F, p.DataClass.InputWattage)
    End Sub

    ''' <summary>
    ''' Cd(v, h) = 250 * cos(v) * (1 + h / 450), rounded to 0.1, and 0 from v = 90 down. For
    ''' example, Cd(30, 45) = 250 * 0.866 * 1.1 = 238.2 and Cd(0, 90) = 300.
    ''' </summary>
    Private Shared Function Cd(v As Integer, h As Integer) As Single
        Return If(v < 90, CSng(Math.Round(250 * Math.Cos(v * Math.PI / 180) * (1 + h / 450.0), 1)), 0)
    End Function

    ''' <summary>
    ''' This is a full LM-63 file with the keyword lines that the LUMCAT and search checks read.
    ''' Horizontals 0, 45 and 90 end at 90, which LM-63 treats as quadrant symmetry.
    ''' </summary>
    Private Function KeywordFile() As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("IESNA:LM-63-2002").AppendLine("[TEST] T100").AppendLine("[TESTLAB] LAB").AppendLine("[ISSUEDATE] 2020-01-01")
        sb.AppendLine("[MANUFAC] ACME").AppendLine("[LUMCAT] AC-1").AppendLine("[LUMINAIRE] Test downlight").AppendLine("[LAMP] LED")
        ' "19 3" in the header means 19 verticals (0 to 180 in 10 degree steps) and 3 candela
        ' rows, one for each horizontal.
        sb.AppendLine("TILT=NONE").AppendLine("1 1000 1 19 3 1 1 1 1 0").AppendLine("1 1 20")
        sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) i * 10)))
        sb.AppendLine("0 45 90")
        For Each h In {0, 45, 90}
            sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) Cd(i * 10, h))))
        Next
        Return Write("lum.ies", sb.ToString)
    End Function

    ''' <summary>
    ''' Symmetry 4 mirrors about both C0-C180 and C90-C270, so only C0 and C90 are stored: 2 planes
    ''' x 7 gammas (0 to 180 in 30 degree steps) = 14 intensities, scaled by the 2000 lm lamp.
    ''' </summary>
    Private Function EulumdatFile() As String
        Dim lines As New List(Of String) From {"ACME", "1", "4", "4", "90", "7", "30", "R1", "EUL luminaire", "EUL-1", "eul.ldt", "2020",
            "600", "600", "80", "500", "500", "0", "0", "0", "0", "100", "80", "1", "0", "1", "1", "LED", "2000", "4000", "80", "25"}
        lines.AddRange(Enumerable.Repeat("0.5", 10))
        lines.AddRange({"0", "90", "180", "270", "0", "30", "60", "90", "120", "150", "180"})
        lines.AddRange({"400", "350", "200", "0", "0", "0", "0", "400", "300", "150", "0", "0", "0", "0"})
        Return Write("eul.ldt", String.Join(vbCrLf, lines) & vbCrLf)
    End Function

    Private Function OwlFile() As String
        ' The OWL text is in sections. It has two planes (0 and 90) and eight angles round the
        ' full circle at 45 degree steps, with one DATA line per plane. The peak is 500 and the
        ' text ends with a CRLF.
        Dim t = "OWL GonioPhotometer" & vbCrLf & "[IDENTIFICATION]" & vbCrLf & "TestNo=OWL-T" & vbCrLf & "[LUMINAIRE]" & vbCrLf & "Manufacturer=ACME" & vbCrLf &
            "CatNo=OWL-1" & vbCrLf & "[LAMP]" & vbCrLf & "Type=LED" & vbCrLf & "Quantity=1" & vbCrLf & "[SETTINGS]" & vbCrLf & "FineGain=1" & vbCrLf &
            "GainRange=1" & vbCrLf & "[NOTES]" & vbCrLf & "owl note" & vbCrLf & vbCrLf & "[LIST-OF-PLANES]" & vbCrLf & "0,90" & vbCrLf & vbCrLf &
            "[LIST-OF-ANGLES]" & vbCrLf & "0,45,90,135,180,225,270,315" & vbCrLf & vbCrLf & "[DATA]" & vbCrLf &
            "Plane=0" & vbCrLf & "500,300,0,0,0,0,0,310" & vbCrLf & "Plane=90" & vbCrLf & "500,280,0,0,0,0,0,290" & vbCrLf
        Return Write("owl.pho", t)
    End Function

    Private Function Write(name As String, text As String) As String
        ' The file is overwritten on each call, and the full path is returned for the parser.
        Dim p = Path.Combine(Dir, name)
        File.WriteAllText(p, text)
        Return p
    End Function

    ''' <summary>
    ''' Each call writes lum.ies again and parses it into a new instance, so tests never share a
    ''' parsed object or its calculated results.
    ''' </summary>
    Private Function Loaded() As PhotomTeldeno
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFile(KeywordFile(), True, True))
        Return p
    End Function

    <Fact>
    Public Sub ReadsKeywordEulumdatAndOwlFilesAndSearches()
        Dim p = Loaded()
        Assert.Equal("AC-1", p.DataClass.KeyWords.LUMCAT)
        ' The C table is indexed (vertical, horizontal). So Candelas(3, 1) is vertical 30 and
        ' horizontal 45, which is Cd(30, 45) = 238.2.
        Assert.Equal({3, 19}, {p.DataClass.C.HorizontalCount, p.DataClass.C.VerticalCount})
        Assert.Equal(Cd(30, 45), p.DataClass.C.Candelas(3, 1))
        ' SearchFile returns the line of the file that holds the searched text.
        Assert.Equal("[MANUFAC] ACME", p.SearchFile(KeywordFile(), "ACME"))

        Assert.Equal("", p.ParseFile(EulumdatFile(), True))
        Assert.Equal("EUL-1", p.DataClass.KeyWords.LUMCAT)
        Assert.Equal(800.0F, p.DataClass.C.MaxCdValue) ' 400 cd/klm at 2000 lm

        Assert.Equal("", p.ParseFile(OwlFile(), True))
        Assert.Equal("OWL-1", p.DataClass.KeyWords.LUMCAT)
        Assert.Equal(500.0F, p.DataClass.C.MaxCdValue)

        ' The same object reads EULUMDAT again, this time from text with an explicit type and name
        ' instead of a path.
        Assert.Equal("", p.ParseFileFromString(File.ReadAllText(EulumdatFile()), True, True, FileTypes.Eulumdat, "e.ldt"))
        Assert.Equal("EUL-1", p.DataClass.KeyWords.LUMCAT)
    End Sub

    <Fact>
    Public Sub WrittenFilesReadBackToTheSameCandelaTable()
        Dim p = Loaded()
        Dim original = CType(p.DataClass.C.Candelas.Clone(), Single(,))
        Dim ies = Path.Combine(Dir, "saved.ies")
        Assert.True(p.SaveFile(ies))
        ' SaveFileAsString must produce exactly the text that SaveFile wrote to disk.
        Assert.Equal(p.SaveFileAsString(), File.ReadAllText(ies))
        Dim ldt = p.SaveFileAsEulumdatString()

        Dim q As New PhotomTeldeno
        Assert.Equal("", q.ParseFile(ies, True))
        ' An IES round trip keeps the table exactly. The EULUMDAT check below allows one decimal
        ' place, because that format stores intensities in cd/klm.
        Assert.Equal(original, q.DataClass.C.Candelas)
        Assert.Equal("", q.ParseFileFromString(ldt, True, True, FileTypes.Eulumdat, "r.ldt"))
        For v = 0 To 18
            For h = 0 To 2
                Assert.Equal(original(v, h), q.DataClass.C.Candelas(v, h), 1)
            Next
        Next
    End Sub

    <Fact>
    Public Sub RunsTheCalculations()
        Dim p = Loaded()
        Dim dc = p.DataClass
        ' The asserts that follow check ranges rather than exact values, because they come from
        ' the results that RunCalculations fills in.
        Assert.True(p.RunCalculations(True, True))
        Assert.InRange(dc.C.EfficiencyTotal, 80, 92)
        Assert.Equal(dc.C.LumenZoneTotal, dc.C.LumenZones.Sum(), 0)
        Assert.InRange(dc.B.BeamSpreadHor, 60, 150)
        Assert.NotEqual("", dc.B.NemaTypeString)
        Assert.StartsWith("B", dc.OutDoor.GetBUGRatingString())
        ' Cd is zero from 90 degrees onward, so no light leaves above the horizontal and the high
        ' uplight zone is exactly 0.
        Assert.Equal(0.0F, dc.OutDoor.LCS.UH)
        Assert.NotEqual("", dc.OutDoor.CutoffClassification)
        Assert.InRange(dc.InDoor.SpacingCriteria_0, 0.5, 3)
        Assert.NotEqual("", dc.InDoor.CIEClass)

        ' This is a 20 x 30 x 10 room with fixtures mounted at 9 and the workplane at 2.5, aiming
        ' for 50. Only plausible ranges of the result are checked.
        Dim room As New RoomEstimator(p) With {.RoomX = 20, .RoomY = 30, .RoomZ = 10, .Workplane = 2.5, .MH = 9, .CeilingReflectance = 0.8,
            .WallReflectance = 0.5, .FloorReflectance = 0.2, .LLF = 0.8, .IlluminationLevel = 50}
        room.GetResults()
        Assert.InRange(room.Result.CU, 0.3, 1)
        Assert.True(room.Result.NumOfFixtures > 0)

        Dim ter As New TERCalculations(dc)
        Assert.InRange(ter.CalculateEEF("cu805020_1and5"), 0.3, 1)

        Dim web As New WebTransorms(dc)
        ' The whole table is multiplied by 2. The peak, read after InvalidateCalculations, is
        ' expected at 2 x Cd(0, 90) = 2 x 300 = 600.
        web.MultipleCandelaTable(2)
        dc.InvalidateCalculations()
        Assert.Equal(2 * Cd(0, 90), dc.C.MaxCdValue, 1)
    End Sub

    <Fact>
    Public Sub DrawsThePlots()
        Dim p = Loaded()
        ' Thirteen images are made from one parsed file. The two LM79 graphs use a small spectrum
        ' of four points given here.
        Dim images As New List(Of Image) From {
            p.MakePolarPlotToImage("", True, True, True),
            p.MakePolarPlotToImage("", True, True, True, ShowOnlyRightSide:=True),
            p.MakeSimplePolarPlotToImage(LegendStyle.Horizontal_BelowPlot, Color.White, True, True, True, 100, True, True, 290, True),
            p.MakeLineChartToImage(True),
            p.MakeISOCAChartToImage(),
            p.MakeISOFCChartToImage(),
            p.MakeISOFCChartLRGToImage(""),
            p.MakeIllConePlotToImage(),
            p.MakeCOUCurveToImage(),
            p.MakeLCSGraphToImage(),
            p.MakeSimpleLCSGraphToImage(),
            New LM79().MakeSpectralFlufGraphToImage({400, 500, 600, 700}, {0.2F, 1, 0.6F, 0.1F}, "", 290, p.SessionSettings),
            New LM79().MakeChromacityPlotToImage(4000, "", 290, p.SessionSettings)}
        For Each img In images
            Assert.NotNull(img)
            Assert.True(img.Width > 50 AndAlso img.Height > 50)
        Next
        Dim png = Path.Combine(Dir, "polar.png")
        Assert.True(p.ImageToFile(images(0), png))
        ' Image.FromFile keeps the file open until the image is disposed, so the reload is wrapped
        ' in Using.
        Using saved = Image.FromFile(png)
            Assert.Equal(images(0).Size, saved.Size)
        End Using
        Dim roomPng = Path.Combine(Dir, "room.png")
        Assert.True(New RoomEstimator(p) With {.RoomX = 20, .RoomY = 30, .RoomZ = 10, .MH = 9}.MakeRoomGraphic(roomPng))
        Assert.True(File.Exists(roomPng))
    End Sub

    <Fact>
    Public Sub WritesTheHtmlReports()
        Dim p = Loaded()
        Assert.Contains("<table", p.WriteCATable_Html(CdTableTypes.Default), StringComparison.OrdinalIgnoreCase)
        Assert.Contains("<", p.WriteLUSummary_Indoor_HTML())
        Assert.Contains("<", p.WriteLUZones_Indoor_HTML())
        Assert.Contains("<", p.WriteLCSTable())
        Assert.Contains("<", p.WriteRoadwayDist_HTML())
        Assert.Contains("<", p.WriteCOUTable_Html())
        Dim glare = p.WriteGlareTable()
        Assert.Contains("CIBSE", glare)
        Assert.DoesNotContain(">NaN<", glare)
        ' The glare table must have exactly 19 + 7 = 26 rows.
        Assert.Equal(19 + 7, System.Text.RegularExpressions.Regex.Matches(glare, "<TR>").Count)
        ' Piece 7 is the text after the seventh <TR>. The pattern captures only cell texts that
        ' hold no '<', 'H' or '&', which leaves the value cells of that row.
        Dim row = System.Text.RegularExpressions.Regex.Matches(glare.Split({"<TR>"}, StringSplitOptions.None)(7), ">([^<H&]+)</TD>")
        Assert.NotEqual(row(2).Groups(1).Value, row(3).Groups(1).Value) ' the 50/50 and 50/30 columns
    End Sub

    ' --- Issue 33 (helper d): mends of 026 copied from 019 ---

    <Fact>
    Public Sub CandelaBetweenTheLastTwoPlanesOfAFullCircleIsInterpolatedBetweenThem()
        ' This builds a bare C table of 12 planes from 0 to 330 at 30 degree steps, where plane h
        ' holds h * 30 at vertical 0. Its two verticals are 0 and 90.
        Dim c As New CPhotometry(New DataClass) With {.VerticalCount = 2, .Verticals = New Single() {0, 90}, .HorizontalCount = 12,
            .Horizontals = Enumerable.Range(0, 12).Select(Function(i) CSng(i * 30)).ToArray(), .Candelas = New Single(1, 11) {}}
        For h = 0 To 11
            c.Candelas(0, h) = h * 30
        Next
        ' At 315 degrees the neighbours are plane 300 (value 300) and plane 330 (value 330), so
        ' linear interpolation between them gives 315.
        Assert.Equal(315.0F, c.GetCAFromC(0, 315), 1)
    End Sub

    <Fact>
    Public Sub LuxFromAFixtureCountGivesBackThatCount()
        ' The first pass computes the illuminance from 12 fixtures. The second pass asks how many
        ' fixtures give that illuminance, and the answer must be 12 to one decimal.
        Dim room As New RoomEstimator(Loaded()) With {.RoomX = 6, .RoomY = 9, .RoomZ = 3, .Workplane = 0.8, .MH = 2.7, .CeilingReflectance = 0.8,
            .WallReflectance = 0.5, .FloorReflectance = 0.2, .LLF = 0.8, .UnitsOfDistance = DistanceTypes.Meters,
            .UnitsOfIlumination = IlluminationTypes.Lux, .CalculationType = RoomCalculationTypes.byFixtureCount, .FixtureCount = 12}
        room.GetResults()
        room.CalculationType = RoomCalculationTypes.byIlluminanceLevel
        room.IlluminationLevel = room.Result.Illuminance
        room.GetResults()
        Assert.Equal(12, room.Result.NumOfFixtures, 1)
    End Sub

    <Fact>
    Public Sub GlareTableOfARoundLuminaireHasValues()
        Dim p As New PhotomTeldeno
        ' The width and length fields become -1, which LM-63 uses to mark a round luminous
        ' opening. The glare table must still have all its rows and no NaN cells.
        Assert.Equal("", p.ParseFile(Write("round.ies", File.ReadAllText(KeywordFile()).Replace("3 1 1 1 1 0", "3 1 1 -1 -1 0")), True, True))
        Dim glare = p.WriteGlareTable()
        Assert.Equal(19 + 7, System.Text.RegularExpressions.Regex.Matches(glare, "<TR>").Count)
        Assert.DoesNotContain(">NaN<", glare)
    End Sub

    <Fact>
    Public Sub MillimolePhotonDataGetsItsIntensityMultiplier()
        Dim dc As New DataClass With {.IsRadiometricData = True, .IntensityUnits = "mMol/s/sr"}
        Assert.NotEmpty(dc.IrradianceUnits) ' inferred from the intensity unit
        ' For mMol/s/sr the factor must be 1000 x 10.76391 = 10763.91, to two decimals.
        Assert.Equal(1000 * 10.76391, dc.RadioMetricScaleFactor, 2)
    End Sub

    <Fact>
    Public Sub AverageIntensityOfAUniformFullCircleIsThatIntensity()
        ' One vertical and 36 horizontals at 10 degree steps cover the full circle, each at 100
        ' cd, so the average at vertical index 0 must be 100.
        Dim c As New CPhotometry(New DataClass) With {.VerticalCount = 1, .Verticals = {0.0F}, .HorizontalCount = 36,
            .Horizontals = Enumerable.Range(0, 36).Select(Function(i) CSng(i * 10)).ToArray(), .Candelas = New Single(0, 35) {}}
        For h = 0 To 35
            c.Candelas(0, h) = 100
        Next
        c.CalcAverageIntensity()
        Assert.Equal(100.0F, c.md_AverageIntensity(0), 2)
    End Sub

    <Fact>
    Public Sub BeamAndFieldCandelaOfAPeakAbove65535AreHalfAndATenth()
        ' A peak of 70001 gives a beam value of 70001 / 2 = 35000.5 and a field value of 70001 /
        ' 10 = 7000.1.
        Dim c As New CPhotometry(New DataClass) With {.MaxCdValue = 70001}
        Assert.Equal(35000.5F, c.CandelaValue_Beam, 1)
        Assert.Equal(7000.1F, c.CandelaValue_Field, 1)
    End Sub

    <Fact>
    Public Sub CusAtRoomCavityRatio0AreEqualAcrossThe70CeilingBlock()
        Dim cou As New COU(Loaded().DataClass)
        ' COMPUTE_CUs fills cuArray. Row 0 is then compared at columns 4 and 7, to four decimals.
        cou.COMPUTE_CUs()
        Assert.Equal(cou.cuArray(0, 4), cou.cuArray(0, 7), 4)
    End Sub

    <Fact>
    Public Sub PointSourceShowsTheSameAreaFromBelowAndAbove()
        ' The DataClass is new and has no dimensions set. The apparent area must still be positive
        ' and the same at 0 and 180 degrees.
        Dim ops As New PhotoDataOps(New DataClass)
        Assert.True(ops.CalcApparentArea(0, 0) > 0)
        Assert.Equal(ops.CalcApparentArea(0, 0), ops.CalcApparentArea(0, 180), 6)
    End Sub

    ''' <summary>
    ''' This is a narrow, rotationally symmetric beam: 1000 * cos^20 for verticals below 90, the
    ''' same on all three planes. It gives 736.3 cd at 10, 288.2 at 20 and 56.3 at 30 degrees, so
    ''' 10% of the peak falls between 20 and 30.
    ''' </summary>
    Private Function NarrowBeam() As PhotomTeldeno
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine("IESNA:LM-63-2002").AppendLine("[TEST] NB").AppendLine("TILT=NONE").AppendLine("1 1000 1 19 3 1 1 1 1 0").AppendLine("1 1 20")
        sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) i * 10))).AppendLine("0 45 90")
        For h = 0 To 2
            sb.AppendLine(String.Join(" ", Enumerable.Range(0, 19).Select(Function(i) If(i < 9, Math.Round(1000 * Math.Cos(i * Math.PI / 18) ^ 20, 1), 0))))
        Next
        Dim p As New PhotomTeldeno
        Assert.Equal("", p.ParseFile(Write("narrow.ies", sb.ToString), True, True))
        Return p
    End Function

    <Fact>
    Public Sub IlluminanceConeOpensAtTheFieldAngle()
        Dim p = NarrowBeam()
        ' 600 px wide: the plot spans y 29 to 325 in six rows; y 93 and 240 lie above each row's text.
        Using img = CType(p.MakeIllConePlotToImage(Width:=600), Bitmap)
            ' The span counts the pixels of row y whose blue exceeds red by more than 30, skipping
            ' the outer columns. It returns the width of the drawn cone at that height.
            Dim span = Function(y As Integer) As Integer
                           Dim xs = Enumerable.Range(1, img.Width - 2).Where(Function(x) img.GetPixel(x, y).A > 0 AndAlso
                               CInt(img.GetPixel(x, y).B) - img.GetPixel(x, y).R > 30).ToList()
                           Return xs.Max() - xs.Min()
                       End Function
            ' Each edge moves out by half the growth in span per pixel of height. If both axes
            ' share one scale, that equals tan(half the field angle), which is checked within 5%.
            Dim slope = (span(240) - span(93)) / 2 / (240 - 93)
            Dim tangent = Math.Tan(p.DataClass.B.FieldSpreadVert / 2 * Math.PI / 180)
            Assert.InRange(slope, tangent * 0.95, tangent * 1.05)
        End Using
    End Sub

    <Fact>
    Public Sub IsocandelaContourReachesTheRightEdgeOfThePlot()
        Dim p = Loaded()
        Assert.True(p.DataClass.B.VerticalCount > 0)
        ' Within 40 degrees either side the 75% line leaves the plot at its left and right edges.
        Using img = CType(p.MakeISOCAChartToImage(PlotLinesAsPercent:="75", MaxAngle:=40), Bitmap)
            ' Gray picks grid pixels: opaque enough, red between 151 and 239, and red within 10 of
            ' blue.
            Dim gray = Function(c As Color) c.A > 100 AndAlso c.R > 150 AndAlso c.R < 240 AndAlso Math.Abs(CInt(c.R) - c.B) < 10
            ' The rightmost column, leaving out the last one, that has more than 100 grid pixels
            ' is taken as the plot's right border. A reddish pixel there shows that the contour
            ' reaches that edge.
            Dim right = Enumerable.Range(0, img.Width - 1).Last(Function(x) Enumerable.Range(0, img.Height).Count(Function(y) gray(img.GetPixel(x, y))) > 100)
            Assert.Contains(Enumerable.Range(0, img.Height), Function(y) CInt(img.GetPixel(right, y).R) - img.GetPixel(right, y).G > 100)
        End Using
    End Sub

    <Fact>
    Public Sub HalfPolarPlotDrawsItsAngleRaysInsideThePlot()
        Dim p = Loaded()
        Using img = CType(p.MakePolarPlotToImage("", False, False, False, ShowOnlyRightSide:=True), Bitmap)
            Dim gray = Function(x As Integer, y As Integer) img.GetPixel(x, y).A > 100 AndAlso img.GetPixel(x, y).R > 150 AndAlso
                                                           Math.Abs(CInt(img.GetPixel(x, y).R) - img.GetPixel(x, y).B) < 10
            ' The plot's top, centre and bottom lines are its longest grid rows. 20 px below the
            ' centre the rings and the rays cross, as runs of grid pixels: 7 with the rings alone.
            Dim lengths = Enumerable.Range(0, img.Height).Select(Function(y) Enumerable.Range(0, img.Width).Count(Function(x) gray(x, y))).ToList()
            Dim longest = Enumerable.Range(0, img.Height).Where(Function(y) lengths(y) >= lengths.Max() - 2).ToList()
            ' The centre line is the midpoint of the first and last of the longest rows. Integer
            ' division keeps it a pixel index.
            Dim centre = (longest.Min() + longest.Max()) \ 2
            ' A run is counted where a grid pixel follows a non-grid one. Starting x at 1 keeps x
            ' - 1 inside the image.
            Dim runs = Enumerable.Range(1, img.Width - 1).Count(Function(x) gray(x, centre + 20) AndAlso Not gray(x - 1, centre + 20))
            Assert.InRange(runs, 10, 16)
        End Using
    End Sub

    <Fact>
    Public Sub LumensOfASquareEqualThoseOfItsTwoHalves()
        Dim ter As New TERCalculations(Loaded().DataClass)
        ' The whole area and its two halves, split at 0.5 in the second range, use the same 0.1
        ' step. The sum of the halves must match the whole within 0.1%.
        Dim whole = ter.COMPUTE_LUMENS_IN_AN_AREA(0, 1, 0.1, 0, 1, 0.1)
        Dim halves = ter.COMPUTE_LUMENS_IN_AN_AREA(0, 1, 0.1, 0, 0.5, 0.1) + ter.COMPUTE_LUMENS_IN_AN_AREA(0, 1, 0.1, 0.5, 1, 0.1)
        Assert.InRange(halves, whole * 0.999, whole * 1.001)
    End Sub

    <Fact>
    Public Sub GlareTableDoesNotChangeWithTheRatedLampLumensAlone()
        Dim p As New PhotomTeldeno
        ' Only the rated lamp lumens change, from 1000 to 2000. The glare table must be identical
        ' to the one for the unchanged file.
        Assert.Equal("", p.ParseFile(Write("lamp2000.ies", File.ReadAllText(KeywordFile()).Replace("1 1000 1 19 3", "1 2000 1 19 3")), True, True))
        Assert.Equal(Loaded().WriteGlareTable(), p.WriteGlareTable())
    End Sub

    <Fact>
    Public Sub UnevenQuadrantAsEulumdatListsTheCPlanesItsHeaderCounts()
        Dim p As New PhotomTeldeno
        ' The leading line feed anchors the match to the start of the horizontal-angles line,
        ' giving uneven steps of 30 and 60.
        Assert.Equal("", p.ParseFile(Write("uneven.ies", File.ReadAllText(KeywordFile()).Replace(vbLf & "0 45 90", vbLf & "0 30 90")), True, True))
        Dim ldt = p.SaveFileAsEulumdatString().Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Dim mc = CInt(ldt(3)), ng = CInt(ldt(5))
        ' 42 header lines for one lamp set, then mc C angles, then the ng gamma angles
        Assert.Equal(p.DataClass.C.Verticals.Take(ng).Select(Function(v) CStr(v)), ldt.Skip(42 + mc).Take(ng))
    End Sub

    <Fact>
    Public Sub IncludedTiltOfOneAngleKeepsThePhotometry()
        Dim p As New PhotomTeldeno
        ' The TILT block gives geometry 1 and a single pair: angle 0 with multiplier 1. The
        ' candelas must stay as they were, for example Cd(30, 45) = 238.2.
        Dim tilt = "TILT=INCLUDE" & vbLf & "1" & vbLf & "1" & vbLf & "0" & vbLf & "1"
        Assert.Equal("", p.ParseFile(Write("tilt1.ies", File.ReadAllText(KeywordFile()).Replace("TILT=NONE", tilt)), True))
        Assert.Equal(Cd(30, 45), p.DataClass.C.Candelas(3, 1))
    End Sub

    <Fact>
    Public Sub FilesOfMoreThan32767LinesOpen()
        Dim p As New PhotomTeldeno
        ' 33000 empty lines after the data push both files past 32767 lines. The OWL file is then
        ' parsed into the same p, which is why its own peak of 500 is checked.
        Dim padding = String.Concat(Enumerable.Repeat(vbLf, 33000))
        Assert.Equal("", p.ParseFile(Write("long.ies", File.ReadAllText(KeywordFile()) & padding), True))
        Assert.Equal(Cd(30, 45), p.DataClass.C.Candelas(3, 1))
        Assert.Equal("", p.ParseFile(Write("long.pho", File.ReadAllText(OwlFile()) & padding), True))
        Assert.Equal(500.0F, p.DataClass.C.MaxCdValue)
    End Sub
End Class

' A wrong key clears the shared licence flag, so this runs alone, with no other test in parallel.
<CollectionDefinition("Photometry licence", DisableParallelization:=True)>
Public Class PhotometryLicenceCollection
End Class

''' <summary>
''' This class shares the non-parallel collection, so clearing the module-level flag cannot disturb
''' other tests while it runs.
''' </summary>
<Collection("Photometry licence")>
Public Class PhotometryLicenceTests
    <Fact>
    Public Sub ParsingNeedsTheLicenceAndAWrongKeyIsRefused()
        Dim p As New PhotomTeldeno
        ' The key must be refused with an exception, and the refusal also clears IsValidated.
        Assert.ThrowsAny(Of Exception)(Function() p.ValidateLicenseGUID("{00000000-0000-0000-0000-000000000000}"))
        Assert.False(modGlobal.IsValidated)
        ' Without the flag, parsing through the two-argument overload must throw. The flag is then
        ' set again for the tests that follow.
        Assert.ThrowsAny(Of Exception)(Function() p.ParseFileFromString("IESNA:LM-63-2002", True))
        modGlobal.IsValidated = True
    End Sub
End Class
