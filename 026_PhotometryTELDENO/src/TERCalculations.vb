Option Explicit On
Imports System.Math

Public Class TERCalculations
    Protected DC As DataClass
    ''' <summary>
    ''' Legacy. Here for references of old process.
    ''' Process:
    ''' BLUE data:
    '''   ConvertBeamAngleToEEF
    '''   ConvertEffToBeamEff
    '''   ConvertCu503020_1_4_ToCu305020_1_4   
    '''BLACK Codes
    ''' cu805020_3and7 BLACK EEF08052037
    ''' cu805020_1and5 BLACK EEF08052015
    ''' cu805020_1and4 BLACK EEF08052014
    ''' cu503020_4and8 BLACK EEF05032048
    ''' cu503020_1and8 BLACK EEF05032018
    ''' cu503020_1and4 BLACK EEF05032014
    ''' cu30020_2and3 BLACK     EEF03022023
    ''' </summary>
    Public Function CalculateEEF(ByVal EEFCode As String) As Single

        ' Cases that flip the candela data 180 degrees about nadir when downward lumens are under
        ' 5 percent must flip again before leaving, because a second flip restores the shared data
        ' that later calculations read.
        Dim ZEef As Single = 0
        Dim MyCOU As New COU(DC)
        Dim myWebEngine As New WebConversions(DC)
        Dim ROTATE_180 As Boolean = False

        ' Make EefCode lowercase for mcu portion
        Select Case EEFCode.Trim.ToLower  ' Do not call module RemoveBadChars (it will error as EEFCode is a symbol NOT related to Family Folder)
            Case "eff" 'efficiency from original file used for UplightOnly files
                ZEef = DC.EfficiencyFromOriginal / 100
            Case "beameff"
                'New Way 10/2018
                ZEef = DC.B.LumensBeam * 100 / DC.LampLUTotal / 100
            Case "cu805020_3and7" ' BLACK EEF08052037
                ' Each CU is rounded to 2 places before averaging. Example: 0.614 and 0.527 become
                ' 0.61 and 0.53, which average to 0.57.
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(3, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(7, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu805020_1and5" ' BLACK EEF08052015
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(1, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(5, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu805020_1and4" ' BLACK EEF08052014
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(1, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(4, 0.5, 0.8, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu503020_4and8" ' BLACK EEF05032048
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(4, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(8, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu503020_1and8" ' BLACK EEF05032018
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(1, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(8, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu503020_1and4" ' BLACK EEF05032014
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(1, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(4, 0.3, 0.5, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu30020_2and3" ' BLACK EEF03022023
                ZEef = Math.Round(MyCOU.COMPUTE_CU_BY_RCR(2, 0, 0.3, 0.2, 0, 0, 0), 2)
                ZEef = ZEef + Math.Round(MyCOU.COMPUTE_CU_BY_RCR(3, 0, 0.3, 0.2, 0, 0, 0), 2)
                ZEef = ZEef / 2
            Case "cu1mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ' The roadway result is the sum of the street side and the house side.
                ZEef = MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.Street)
                ZEef = ZEef + MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.House)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
                '   Multi-Ups Use a Different Process 03/24/2014
            Case "cu4mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(4, enums.RoadwayPlaneTypes.Street)
                ZEef = ZEef + MyCOU.GetRoadwayCUValue(4, enums.RoadwayPlaneTypes.House)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu-1_1.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(1.75, enums.RoadwayPlaneTypes.Street)
                ZEef = ZEef + MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.House)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu-1_2.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(2.75, enums.RoadwayPlaneTypes.Street)
                ZEef = ZEef + MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.House)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu-1_4mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(4, enums.RoadwayPlaneTypes.Street)
                ZEef = ZEef + MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.House)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu1mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(1, enums.RoadwayPlaneTypes.Street)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu1.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(1.75, enums.RoadwayPlaneTypes.Street)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu2.75mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(2.75, enums.RoadwayPlaneTypes.Street)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "cu4.00mh_0_180"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ZEef = MyCOU.GetRoadwayCUValue(4, enums.RoadwayPlaneTypes.Street)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
                '   Multi-Ups Use a Different Process 03/24/2014
            Case "lu4mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                ' Lumens on a square 4 mounting heights each way from the luminaire, converted to
                ' a fraction of lamp lumens.
                Dim Lu As Single = COMPUTE_LUMENS_IN_AN_AREA(-4, 4, 0.1, -4, 4, 0.1)
                ZEef = modGlobal.GetPercent(Lu, DC.LampLUTotal) / 100
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case "lu2.75mh_bothsides"
                If DC.C.LumensDownPercent < 5 Then
                    myWebEngine.FlipC_Coords180aboutNadir()
                    ROTATE_180 = True
                End If
                Dim Lu As Single = COMPUTE_LUMENS_IN_AN_AREA(-2.75, 2.75, 0.1, -2.75, 2.75, 0.1)
                ZEef = (modGlobal.GetPercent(Lu, DC.LampLUTotal) / 100)
                If ROTATE_180 = True Then myWebEngine.FlipC_Coords180aboutNadir()
            Case Else
                ' Codes are matched trimmed and lowercased. Anything else throws, and the message
                ' shows the code as passed.
                Throw New Exception("EEF Code of '" & EEFCode & "' is not valid.")
        End Select

        Return ZEef
    End Function
    Public Function CalculateTER(ByVal EEFValue As String) As Single
        ' TER = EEF * lamp lumens * ballast factor / input watts, rounded to 2 places. CDbl parses
        ' the text with the current culture. Example: 0.6 * 10000 * 1 / 100 = 60.
        Return Math.Round(CSng(CDbl(EEFValue) * DC.LampLUTotal * DC.BallastFactor / DC.InputWattage), 2)
    End Function

    Public Function GetValidationString(ByRef TER As Single, ByVal Lamp As String, ByVal LampWattage As Single) As String
        'From TER Section on Check List Form, to avoid standard error message.
        Dim response As String = ""
        ' The checks run in this order and only the first failure is reported; every failure sets
        ' the ByRef TER to -1 for the caller. An input of exactly 5 watts passes this check.
        If DC.InputWattage < 5 Then
            TER = -1
            response = "Input watts must be greater than 5, TER cannot calculate."
        ElseIf DC.LampRatedLU <= 0 Then
            TER = -1
            response = "Lamp lumens must be greater than 0 (Value = " & DC.LampRatedLU & ")"
        ElseIf DC.InputWattage = LampWattage Then
            ' For these lamp names the Case has no statements, so response stays empty, TER is
            ' left as passed, and the TER over 105 and ballast factor checks further down are
            ' never reached.
            Dim LookupName As String = Lamp.ToUpper
            Select Case True
                Case LookupName.Contains("CLEAR INC"),
                     LookupName.Contains("QUARTZ"),
                     LookupName.Contains("IF INC"),
                     LookupName.Contains("INCAND"),
                     LookupName.Contains("MR16"),
                     LookupName.Contains("CFL"),
                     LookupName.Contains("KRYPTON"),
                     LookupName.Contains("HALOGEN"),
                     LookupName.Contains("FLUORESCENT")
                    'Valid Incand and CFL type allowed to calculate equal watts.
                Case Else
                    TER = -1
                    response = "InputWatts cannot equal LampWatts for TER calculations."
            End Select
        ElseIf TER > 105 Then
            response = "High TER Value of " & TER & ", cannot publish if over 105."
            TER = -1
        ElseIf DC.BallastFactor <> 1 Then
            TER = -1
            response = "Ballast Factor is NOT = 1, TER cannot calculate."
        Else
            response = ""
        End If
        Return response
    End Function


    Public Sub New(ByVal MyDataClass As DataClass)
        DC = MyDataClass
    End Sub
    Public Function GetTestVales() As String
        Dim mycou As New COU(DC)
        Dim LuLoss As Single

        Dim TestString As String
        TestString = "TER = eef * " & DC.LampLUTotal * DC.BallastFactor / DC.InputWattage & "<br>"
        TestString = TestString & "GetRoadwayCU @ 2.75MH: " & mycou.GetRoadwayCUValue(2.75, enums.RoadwayPlaneTypes.Street) & "<br>"

        TestString = TestString & "LU Total Summed: " & DC.C.LumenZoneTotal & "<br>"
        TestString = TestString & "LU Total trap entire area: " & LuLoss & "<br><br>"
        TestString = TestString & "Loss: " & 1 - (LuLoss / DC.C.LumenZoneTotal) & "%" & "<br>"
        Dim LuTotal As Single
        ' The strip is 20 mounting heights long and 2.75 deep on one side.
        LuTotal = COMPUTE_LUMENS_IN_AN_AREA(-10, 10, 0.1, 0, 2.75, 0.1)
        TestString = TestString & "LU Total: " & LuTotal & "<br>"
        TestString = TestString & "Roadway CU: " & LuTotal / DC.LampLUTotal & "<br>"
        Return TestString
    End Function
    Public Function GetRoadwayCUValue(ByVal xmhHouse As Single, ByVal xmhStreet As Single) As Single
        ' Given a pair matched MH distances for house and street, this function initializes and returns the result
        Return COMPUTE_LUMENS_IN_AN_AREA(-10.0, 10.0, 0.05, xmhHouse, xmhStreet, 0.05) / DC.LampLUTotal
    End Function

    Public Function COMPUTE_LUMENS_IN_AN_AREA(ByVal xmh1 As Single, ByVal xmh2 As Single, ByVal xstep As Single, ByVal ymh1 As Single, ByVal ymh2 As Single, ByVal ystep As Single) As Single

        '  The goal of this routine is to integrate the LUMENS emitted into the Zone defined by X and Y.
        '  X and Y are the square grid XMH1 through XMH2 in the X and YMH1 through YMH2 in the Y

        Const DegToRad As Single = CSng(Math.PI / 180)
        Dim Verticals() As Single   ' Converted to Single in VB2005
        Dim vcount As Integer
        Dim z1 As Single
        Dim ah As Single
        Dim x As Double, y As Double, Rs As Single
        Dim dx As Single, dy As Single, dz As Single
        Dim I As Single

        ' Set Z total
        Dim ZTotal As Single = 0

        ' STEP 1: INITIALZIE LOOP
        ' Work plane at zero, luminaire one mounting height above the origin
        Dim PlaneZ As Single = 0
        ' Because the luminaire sits at height 1, every x and y in this routine is measured in
        ' mounting heights.
        Dim LumX As Single = 0
        Dim LumY As Single = 0
        Dim LumZ As Single = 1

        ' Step 2: BEGIN X LOOP
        Dim xstart As Double = xmh1 + xstep / 2
        Dim xend As Double = xmh2 - xstep / 4
        For x = xstart To xend Step xstep

            'STEP 3: Y LOOP > LUMEN TOTALS
            Dim ystart As Double = ymh1 + ystep / 2
            Dim yend As Double = ymh2 - ystep / 4
            For y = ystart To yend Step ystep

                ' STEP 4: SET DELTAS
                dx = x - LumX
                dy = y - LumY
                dz = PlaneZ - LumZ

                ' STEP 5: COMPUTE AND SET ROTATION AND ROTATION COMPLIMENT
                Rs = DC.FileDir95Int * (Math.Atan2(dx, dy) / DegToRad)
                If Rs < 0 Then Rs = Rs + (360)
                ' This is the vertical angle from nadir. Since -dz is positive, a point straight
                ' below gives 0.
                ah = Math.Atan2(Math.Sqrt(dx ^ 2 + dy ^ 2), -dz) / DegToRad

                ' STEP 6: LOCATE CANDELA AT THIS ROTATION: simply set equal
                Select Case DC.C.HorizontalType
                    Case Enums.HorTypes.SinglePlane
                        ReDim Verticals(DC.C.VerticalCount)
                        For vcount = 0 To DC.C.VerticalCount - 1
                            Verticals(vcount) = DC.C.Candelas(vcount, 0)
                        Next
                        ' A single plane holds one horizontal angle, so every direction reads
                        ' plane 0.
                        Rs = 0
                        z1 = DC.C.GetCAFromC(ah, Rs)
                        ' Lumens in one cell are the illuminance at the cell centre times the cell
                        ' area. Because dz is always -1, dz squared is 1. Example: a 0.1 by 0.1
                        ' cell straight below, under 1000 cd, gives 0.01 * 1000 * 1 = 10.
                        I = xstep * ystep * z1 * Math.Cos(ah * DegToRad) ^ 3 / dz ^ 2
                    Case Enums.HorTypes.QUAD_90
                        ' Folds the angle into the 0 to 90 quadrant that the data covers. Example:
                        ' 300 becomes 60 and 135 becomes 45.
                        If Rs > 180 Then Rs = 360 - Rs
                        If Rs > 90 Then Rs = 180 - Rs
                        z1 = DC.C.GetCAFromC(ah, Rs)
                        I = xstep * ystep * z1 * Math.Cos(ah * DegToRad) ^ 3 / dz ^ 2
                    Case Enums.HorTypes.BI_180
                        ' Mirrors the angle into 0 to 180. Example: 200 becomes 160.
                        If Rs > 180 Then Rs = 360 - Rs
                        z1 = DC.C.GetCAFromC(ah, Rs)
                        I = xstep * ystep * z1 * Math.Cos(ah * DegToRad) ^ 3 / dz ^ 2
                        'V3.5 added Bi-270
                    Case Enums.HorTypes.BI_270
                        ' Folds into the 90 to 270 range that the data covers. Example: 300
                        ' becomes 240 and 45 becomes 135.
                        If Rs > 270 Then Rs = 540 - Rs
                        If Rs < 90 Then Rs = 180 - Rs
                        z1 = DC.C.GetCAFromC(ah, Rs)
                        I = xstep * ystep * z1 * Math.Cos(ah * DegToRad) ^ 3 / dz ^ 2
                    Case Enums.HorTypes.ASYM_360
                        z1 = DC.C.GetCAFromC(ah, Rs)
                        I = xstep * ystep * z1 * Math.Cos(ah * DegToRad) ^ 3 / dz ^ 2
                End Select
                ZTotal = ZTotal + I

            Next y
        Next x

        Return ZTotal
    End Function
    Public Sub ARRAY_LOCATE(ByVal a() As Single, ByVal na As Single, ByVal aa As Single, ByRef aai As Single, ByRef per As Single, ByRef aerror As Single, ByRef response As String)

        aerror = 0
        response = " "

        ' TYPE OF SEARCH:  A bezier search.  This search assumes a sorted list in ascending order.  A complete check is made and
        ' if not sorted then an error is given.  If AA is outside of the range given by the ends of the array then an error is
        ' given.
        ' INPUT:          Array A
        '                 The number of points in A : NA
        '                 The value to be sorted for : AA
        ' OUTPUT:         Array Location (can be fractional) for interpolation AAI
        '                 AERROR has a value of zero if no errors. Otherwise, it is a failure.
        '                 Error 0: No Errors
        '                 Error 1: Array Not in Sequence
        '                 Error 2: Out-of-Range
        '                 Error 3: Failure

        ' DEFINITION OF VARIABLES
        ' A(i): A() represents the input array upon which the bezier search will be conducted. "A(i)" represents an item in that
        '       array.
        ' NA: NA represents the number of element in array A.

        '******************
        ' CODE STARTS HERE
        '******************
        Dim i As Integer 'Loop variable
        ' Rejects equal neighbours as well as descending ones, so the array must be strictly
        ' ascending.
        For i = 1 To na - 1
            If a(i - 1) >= a(i) Then
                response = "Routine given array not strictly ascending"
                aerror = 1
                Exit Sub
            End If
        Next
        ' CHECK TO SEE IF AA IS WITHIN BOUNDS OF A() ARRAY
        If aa < a(0) Or aa > a(na - 1) Then
            ' On any error aai and per keep whatever values the caller passed in.
            response = "AA is out-of-range "
            aerror = 2
            Exit Sub
        End If

        ' DO BEZIER SEARCH
        For i = 1 To na - 1
            If a(i) >= aa Then
                ' aai is the index just below aa and per is the fraction toward the next one.
                ' Example: with {0, 10, 20} and aa = 15, aai is 1 and per is 0.5.
                aai = i - 1                         ' RECORD POSITION LAST DEPTH
                per = (aa - a(i - 1)) / (a(i) - a(i - 1))
                Exit Sub
            End If
        Next

        aerror = 3 'Failed for come reason.

    End Sub
    Public Sub LINEAR_SEARCH_2D(ByVal x() As Single, ByVal nx As Single, ByVal Y() As Single, ByVal ny As Single, ByVal z(,) As Single, ByVal xx As Single, ByVal yy As Single, ByRef zz As Single)

        ' The follow routine finds the value of data in a 2D array given known coordinates x,y.  XX, YY.

        Dim response_x As String, response_y As String

        Dim xai As Single, xper As Single, xerror As String
        Dim yai As Single, yper As Single, yerror As String
        Dim z1 As Single, z2 As Single

        ' FIRST search 'X' and get back valid positions
        ARRAY_LOCATE(x, nx, xx, xai, xper, xerror, response_x)
        ' NEXT, search 'Y' and get position and % of array element
        ARRAY_LOCATE(Y, ny, yy, yai, yper, yerror, response_y)

        'Check to see if cu out of bounds.  Highest values are at maxhoz=90 and mvangd=180
        If xerror = 2 Or yerror = 2 Then zz = 0 : Exit Sub

        If xerror > 0 Then MsgBox("2D Search (x array) found a problem ... see printer.")
        If yerror > 0 Then MsgBox("2D Search (y array) found a problem ... see printer.")
        If xerror > 0 Or yerror > 0 Then zz = 0 : Exit Sub


        ' COMPUTE TOTAL
        z1 = z(xai, yai) + (xper * (z(xai + 1, yai) - z(xai, yai)))
        z2 = z(xai, yai + 1) + (xper * (z(xai + 1, yai + 1) - z(xai, yai + 1)))
        zz = z1 + (yper * (z2 - z1))
    End Sub

    Public Function COMPUTE_BEAM_EFFICIENCY() As Single
        'Computes coefff
        Const DegToRad As Single = CSng(Math.PI / 180)
        Dim Lumens, Total, v1, v2, ha, hb, cosfac As Single
        Dim h, v As Integer
        Total = 0

        For v = 0 To DC.C.verticalcount - 1
            If v = 0 Then
                ' Zone edges are the midpoints between neighbouring angles, with the first and
                ' last angles as the outer edges. This reads index 1, so at least two vertical
                ' angles are needed.
                v1 = DC.C.Verticals(0)
                v2 = (DC.C.Verticals(0) + DC.C.Verticals(1)) / 2
            ElseIf v = (DC.C.verticalcount - 1) Then
                v1 = (DC.C.Verticals(v - 1) + DC.C.Verticals(v)) / 2
                v2 = DC.C.Verticals(v)
            Else
                v1 = (DC.C.Verticals(v - 1) + DC.C.Verticals(v)) / 2
                v2 = (DC.C.Verticals(v) + DC.C.Verticals(v + 1)) / 2
            End If

            For h = 0 To DC.C.HorizontalCount - 1
                ' Only cells at or above half the peak candela count toward the beam.
                If DC.C.Candelas(v, h) >= (DC.C.MaxCdValue / 2) Then
                    If DC.C.HorizontalType = Enums.HorTypes.SinglePlane Then
                        ha = 0 : hb = 360
                    Else
                        If h = 0 Then
                            ' Also reads index 1, so a type other than single plane needs at least
                            ' two horizontal angles.
                            ha = DC.C.Horizontals(0)
                            hb = (DC.C.Horizontals(0) + DC.C.Horizontals(1)) / 2
                        ElseIf h = DC.C.HorizontalCount - 1 Then
                            ha = (DC.C.Horizontals(h - 1) + DC.C.Horizontals(h)) / 2
                            hb = DC.C.Horizontals(h)
                        Else
                            ha = (DC.C.Horizontals(h - 1) + DC.C.Horizontals(h)) / 2
                            hb = (DC.C.Horizontals(h) + DC.C.Horizontals(h + 1)) / 2
                        End If
                    End If

                    ' Zone solid angle is 2π(cos v1 - cos v2) times the share of 360 degrees
                    ' between ha and hb. Example: 0 to 5 degrees over a full 360 is about 0.0239
                    ' sr.
                    cosfac = (2 * Math.PI) * ((Math.Cos(v1 * DegToRad)) - (Math.Cos(v2 * DegToRad))) * (hb - ha) / 360
                    Lumens = DC.C.Candelas(v, h) * cosfac

                    'correct for up by 2
                    If DC.C.HorizontalType = Enums.HorTypes.QUAD_90 Then Lumens = Lumens * 4

                    ' These multipliers scale a partial distribution up to the full luminaire.
                    ' QUAD_90 is multiplied by 4, and BI_180 and BI_270 are multiplied by 2.
                    If DC.C.HorizontalType = Enums.HorTypes.BI_180 Then Lumens = Lumens * 2
                    If DC.C.HorizontalType = Enums.HorTypes.BI_270 Then Lumens = Lumens * 2
                    Total = Total + Lumens

                End If
            Next h
        Next v

        ' The result is a percentage of the zone lumen total, not a fraction.
        COMPUTE_BEAM_EFFICIENCY = (100 * Total) / DC.C.LumenZoneTotal
    End Function
End Class
