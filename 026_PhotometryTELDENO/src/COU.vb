' Computes coefficients of utilization by the zonal cavity method from a luminaire's zonal lumens
' in DataClass, and renders them as an HTML table; it also integrates roadway utilization from
' intensities. The constructor fills CCR and WR with one ceiling cavity and wall reflectance per
' table column, and CUA and CUB with the per-zone direct-light coefficients. COMPUTE_CUs uses
' those to fill cuArray for RCR 0 to 10 with the floor cavity fixed at cref. WriteHTMLTable calls
' it and prints the columns in six blocks. COMPUTE_CU_BY_RCR and GetCUValue evaluate the same
' formulas for one RCR with reflectances the caller chooses.
Imports System.Text

Friend Class COU
    ''' <summary>
    ''' Supplies the zonal lumens, total lamp lumens and intensity lookups; every calculation reads
    ''' it, so it must hold the luminaire's data before any public method runs.
    ''' </summary>
    Private DC As DataClass
    ''' <summary>
    ''' COMPUTE_CUs uses this as the floor cavity reflectance, the role p3 plays in
    ''' COMPUTE_CU_BY_RCR. It does not label the wall columns of the HTML blocks.
    ''' </summary>
    Private Const cref As Single = 0.2F
    ''' <summary>
    ''' COMPUTE_CUs fills rows 0 to 10 (RCR) and columns 0 to 17 (reflectance pairs) of the 12 by 19
    ''' array the constructor allocates.
    ''' </summary>
    Public cuArray(,) As Single = New Single(0, 0) {}
    ''' <summary>
    ''' For downward zone w at room cavity ratio R, the direct share is exp(-CUA(w)*R^CUB(w)); index
    ''' 0 has CUA 0, so that zone always counts fully.
    ''' </summary>
    Public CUA() As Double
    Public CUB() As Double
    ''' <summary>
    ''' Wall and ceiling cavity reflectances as fractions; index k of WR and CCR together describe
    ''' cuArray column k.
    ''' </summary>
    Public WR As Double()
    ''' <summary>
    ''' Columns 0-3 hold 0.8, 4-7 hold 0.7, 8-10 hold 0.5, 11-13 hold 0.3, 14-16 hold 0.1 and 17
    ''' holds 0, matching the RCC header row.
    ''' </summary>
    Public CCR As Double()

#Region "Public Methods"

    ''' <summary>
    ''' Recomputes cuArray, then writes a row-label column and six nested blocks, one per ceiling
    ''' cavity reflectance, each printing cuArray rows 0 to 10 for its column range. The wall
    ''' headers come from wArray and the 20% floor text is literal, so they must be changed along
    ''' with WR and cref.
    ''' </summary>
    Public Function WriteHTMLTable() As String

        Dim idx As Int16
        Dim ccIDX As Int16
        Dim I As Int16
        Dim wArray() As Single = New Single(4) {}
        Dim TotalLumens As Single = 0.0!

        TotalLumens = DC.LampLUTotal

        ' cuArray is refilled on every call, so the table follows the current DC data.
        Call COMPUTE_CUs()

        Dim output As StringBuilder = New StringBuilder


        output.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")
        output.AppendLine("<tr><th class='bSectionHeader' colspan='7'>Coefficients Of Utilization - Zonal Cavity Method</th></tr><tr><td align='right' colspan='7'>Effective Floor Cavity Reflectance:&nbsp;20%&nbsp;</td></tr>")
        output.AppendLine("<tr><td class='bCUHeaderLeft' nowrap>RCC %:</td><td class='bCUHeader1'>80</td><td class='bCUHeader1'>70</td><td class='bCUHeader1'>50</td><td class='bCUHeader1'>30</td><td class='bCUHeader1'>10</td><td class='bCUHeader1'>0</td></tr>")

        output.AppendLine("<tr><td valign='top'><table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr><td class='bCUHeaderLeft' nowrap>RW %:</td></tr>")
        output.AppendLine("<tr><td class='bCUHeaderLeft'>RCR: 0</td></tr>")

        ' Labels 1 to 10 follow the RCR 0 label, giving 11 rows that line up with cuArray rows 0
        ' to 10 in each block.
        For I = 0 To 9
            output.AppendLine("<tr><td class='bCUHeaderLeft' align='right'>" & (I + 1) & "</td></tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.7!
        wArray(1) = 0.5!
        wArray(2) = 0.3!
        wArray(3) = 0.1!
        ' Ceiling 80% block: columns 0 to 3, whose WR values 0.7, 0.5, 0.3 and 0.1 match these
        ' headers.
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For idx = 0 To 3
            output.Append("<td class='bCUHeader2'><u>" & (wArray(idx) * 100) & "</u></td>")
        Next
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            For idx = 0 To 3
                output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, idx)) & "</td>")
            Next idx
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.7!
        wArray(1) = 0.5!
        wArray(2) = 0.3!
        wArray(3) = 0.1!
        ' Ceiling 70% block: columns 4 to 7, with the same four wall values.
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For idx = 0 To 3
            output.Append("<td class='bCUHeader2'><u>" & (wArray(idx) * 100) & "</u></td>")
        Next
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            For idx = 4 To 7
                output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, idx)) & "</td>")
            Next idx
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.5!
        wArray(1) = 0.3!
        wArray(2) = 0.1!
        ' The 50%, 30% and 10% ceiling blocks have three wall values each (50, 30, 10) and read
        ' columns 8-10, 11-13 and 14-16.
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For idx = 0 To 2
            output.Append("<td class='bCUHeader2'><u>" & (wArray(idx) * 100) & "</u></td>")
        Next
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            For idx = 8 To 10
                output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, idx)) & "</td>")
            Next idx
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.5!
        wArray(1) = 0.3!
        wArray(2) = 0.1!
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For idx = 0 To 2
            output.Append("<td class='bCUHeader2'><u>" & (wArray(idx) * 100) & "</u></td>")
        Next
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            For idx = 11 To 13
                output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, idx)) & "</td>")
            Next idx
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.5!
        wArray(1) = 0.3!
        wArray(2) = 0.1!
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For idx = 0 To 2
            output.Append("<td class='bCUHeader2'><u>" & (wArray(idx) * 100) & "</u></td>")
        Next
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            For idx = 14 To 16
                output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, idx)) & "</td>")
            Next idx
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        '   Next Column Block
        wArray(0) = 0.0F
        ' Ceiling 0% block: only column 17, where WR is also 0.
        output.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        output.Append("<td class='bCUHeader2'><u>" & (wArray(0) * 100) & "</u></td>")
        output.Append("</tr>")
        ' For each row
        For ccIDX = 0 To 10
            output.AppendLine("<tr>")
            output.Append("<td class='bCUData'>" & FormatCuValue(cuArray(ccIDX, 17)) & "</td>")
            output.AppendLine("</tr>")
        Next
        output.AppendLine("</table></td>")

        output.AppendLine("</table></td></table>")
        Return output.ToString()
    End Function
    ''' <summary>
    ''' The '#' integer placeholder drops a leading zero, so 0.456 prints as .46, 1.234 as 1.23 and
    ''' zero as .00.
    ''' </summary>
    Private Function FormatCuValue(cu As Single) As String
        Dim returnVal As String

        returnVal = Format(cu, "#.00")

        Return returnVal
    End Function
    ''' <summary>
    ''' Integrates over a strip reaching MHinFront mounting heights to one side. Strip number limit
    ''' spans (limit-1)/10 to limit/10 mounting heights, and each strip is split into 18 lateral 5°
    ''' bands from 0 to 90°. Each patch adds the intensity from GetCAFromC times its solid angle,
    ''' and the total is doubled and divided by the lamp lumens. Any PlaneSide other than InFront
    ''' mirrors the plane to 180 - YAngle.
    ''' </summary>
    Public Function GetRoadwayCUValue(MHinFront As Single, PlaneSide As Enums.RoadwayPlaneTypes) As Single
        Dim limit As Int32
        Dim k As Int32
        Dim maxA As Single
        Dim zoneFactor As Single
        Dim HalfAngle As Single
        Dim AngleTrack As Single
        Dim Cand As Single
        Dim EndLimit As Int32
        Dim XAngle As Single
        Dim YAngle As Single


        ' The Single is rounded to Int32, so 2.5 mounting heights gives 25 strips, and anything
        ' under 0.05 gives no strips and a result of 0.
        EndLimit = MHinFront * 10

        For limit = 1 To EndLimit
            ' Angle from nadir to the strip's middle in degrees, since atan(10/(limit-0.5)) is its
            ' elevation from horizontal; for limit 1 that is 90 - 87.14 = 2.86°.
            HalfAngle = 90 - Math.Atan(10 / (limit - 0.5)) * Radian
            ' Angular width of the strip in radians, e.g. atan(0.1) - atan(0) = 0.0997 for limit
            ' 1.
            Cand = Math.Atan(limit / 10) - Math.Atan((limit - 1) / 10)

            For k = 1 To 18
                maxA = k * 5
                ' Solid angle of the patch: vertical width Cand times the sine difference of its
                ' lateral edges; for k = 1 on the first strip, 0.0997*sin 5° = 0.0087.
                zoneFactor = Cand * (Math.Sin(maxA / Radian) - Math.Sin((maxA - 5) / Radian))
                ' The patch centre, at lateral angle 5k - 2.5°, is converted to C-plane
                ' coordinates returned in XAngle and YAngle.
                GetCCoordsFromB(k * 5 - 2.5, HalfAngle, XAngle, YAngle)
                ' With only one horizontal angle in the data, every lookup uses that plane instead
                ' of the converted one.
                If DC.C.HorizontalCount = 1 Then YAngle = DC.C.Horizontals(0)
                If PlaneSide = Enums.RoadwayPlaneTypes.InFront Then
                    AngleTrack = AngleTrack + DC.C.GetCAFromC(XAngle, YAngle) * zoneFactor
                Else
                    AngleTrack = AngleTrack + DC.C.GetCAFromC(XAngle, 180 - YAngle) * zoneFactor
                End If
            Next k
        Next limit
        ' The factor 2 covers the lateral side from -90° to 0°, which the k loop does not visit.
        GetRoadwayCUValue = AngleTrack * 2 / DC.LampLUTotal
    End Function
    ''' <summary>
    ''' Same strip integration, but it adds the side in front out to MHinFront (plane YAngle) and
    ''' the side behind out to MHBehind (plane 180 - YAngle) into one total before doubling and
    ''' dividing.
    ''' </summary>
    Public Function GetRoadwayCUValue(MHinFront As Single, MHBehind As Single) As Single
        Dim limit As Int32
        Dim EndLimit As Int32
        Dim k As Int32
        Dim maxA As Single
        Dim zoneFactor As Single
        Dim HalfAngle As Single
        Dim AngleTrack As Single
        Dim Cand As Single
        Dim XAngle As Single
        Dim YAngle As Single


        EndLimit = MHinFront * 10

        For limit = 1 To EndLimit
            HalfAngle = 90 - Math.Atan(10 / (limit - 0.5)) * Radian
            Cand = Math.Atan(limit / 10) - Math.Atan((limit - 1) / 10)

            For k = 1 To 18
                maxA = k * 5
                zoneFactor = Cand * (Math.Sin(maxA / Radian) - Math.Sin((maxA - 5) / Radian))

                GetCCoordsFromB(k * 5 - 2.5, HalfAngle, XAngle, YAngle)
                If DC.C.HorizontalCount = 1 Then YAngle = DC.C.Horizontals(0)
                AngleTrack = AngleTrack + DC.C.GetCAFromC(XAngle, YAngle) * zoneFactor
            Next k
        Next limit

        ' The behind side reuses the strip geometry; only the plane angle is mirrored.
        EndLimit = MHBehind * 10
        For limit = 1 To EndLimit
            HalfAngle = 90 - Math.Atan(10 / (limit - 0.5)) * Radian
            Cand = Math.Atan(limit / 10) - Math.Atan((limit - 1) / 10)

            For k = 1 To 18
                maxA = k * 5
                zoneFactor = Cand * (Math.Sin(maxA / Radian) - Math.Sin((maxA - 5) / Radian))

                GetCCoordsFromB(k * 5 - 2.5, HalfAngle, XAngle, YAngle)
                If DC.C.HorizontalCount = 1 Then YAngle = DC.C.Horizontals(0)
                AngleTrack = AngleTrack + DC.C.GetCAFromC(XAngle, 180 - YAngle) * zoneFactor
            Next k
        Next limit
        GetRoadwayCUValue = AngleTrack * 2 / DC.LampLUTotal
    End Function
    ''' <summary>
    ''' Derives the downward and upward lumen fractions, then per RCR the share EA of downward light
    ''' reaching the work plane directly, then applies the zonal cavity formulas to each of the 18
    ''' columns. It needs 18 entries in DC.C.LumenZones and a nonzero DC.LampLUTotal; a zero total
    ''' gives NaN or infinity in Single arithmetic rather than an exception.
    ''' </summary>
    Public Sub COMPUTE_CUs()

        Dim ccIDX As Int32
        ' Static, so the buffer survives between calls, but entries 0 to 17 are rewritten before
        ' use.
        Static zoneArray(18) As Single
        Dim wIDX As Int32
        Dim ccRatio As Single = cref  ' 20% ccr
        Dim LumenFD As Single
        Dim LumenFU As Single
        Dim TotalLumens As Single = 0.0!
        Dim arrayIDX As Int32
        Static EA(11) As Single
        Dim cueffect As Single
        Dim zonalCavity As Single
        Dim TotalRCF As Single

        Dim cc_total As Single
        Dim cc_up As Single
        Dim ccc As Single
        Dim cum_k As Single
        Dim this_w As Single


        ' Assign lumens from Zonal Components to array (C classification ONLY)
        For ccIDX = 0 To 17
            zoneArray(ccIDX) = DC.C.LumenZones(ccIDX)
        Next

        LumenFD = 0.0!
        LumenFU = 0.0!

        ' Zones 0-8 are summed as downward light and 9-17 as upward light; both become fractions
        ' of the lamp lumens below.
        For ccIDX = 0 To 8
            arrayIDX = ccIDX + 9
            LumenFD = LumenFD + zoneArray(ccIDX)
            LumenFU = LumenFU + zoneArray(arrayIDX)
        Next

        TotalLumens = DC.LampLUTotal

        ' number of lumens in lower hemisphere
        LumenFD = LumenFD / TotalLumens
        LumenFU = LumenFU / TotalLumens

        ' for each cc then w then rcr compute cu
        For ccIDX = 0 To 10
            arrayIDX = ccIDX
            EA(arrayIDX) = 0

            For wIDX = 0 To 8
                ' compute cu coefficients
                cueffect = Math.Exp(-CUA(wIDX) * ccIDX ^ CUB(wIDX))
                EA(arrayIDX) = EA(arrayIDX) + cueffect * zoneArray(wIDX)
            Next

            ' adjust for fraction of lumens
            If LumenFD > 0 Then
                ' Dividing by the absolute downward lumens turns EA into a 0-to-1 share; with no
                ' downward light it is set to 0 instead.
                EA(arrayIDX) = EA(arrayIDX) / (LumenFD * TotalLumens)
            Else
                EA(arrayIDX) = 0.0!
            End If
        Next
        '
        ' compute total lumens on top/bottom
        '
        ' get total cc
        For arrayIDX = 0 To 17
            ' Each column takes its wall reflectance from WR and its ceiling cavity reflectance
            ' from CCR, as laid out in the constructor.
            TotalRCF = WR(arrayIDX)
            cc_total = CCR(arrayIDX)

            ' for each RCR
            For ccIDX = 0 To 10
                wIDX = ccIDX

                ' With no walls at RCR 0, CU = (down + ceiling*up)/(1 - ceiling*floor); with down
                ' 0.6, up 0.4, ceiling 0.8 and floor 0.2 that is 0.92/0.84 = 1.095, so a CU can
                ' exceed 1.
                If ccIDX = 0 Then
                    ' compute total lumens on top/bottom
                    cuArray(wIDX, arrayIDX) = (LumenFD + cc_total * LumenFU) / (1 - cc_total * ccRatio)
                Else

                    ' at this rcr
                    '
                    ' compute effective wall reflectance
                    zonalCavity = 0.026 + 0.503 * Math.Exp(-0.27 * ccIDX) + 0.47 * Math.Exp(-0.119 * ccIDX)
                    ' zonalCavity is a form factor fitted as a sum of exponentials: at RCR 1 it is
                    ' 0.026 + 0.384 + 0.417 = 0.827, matching GetConst_FormFact(1), and about
                    ' 0.202 at RCR 10. this_w is the wall term from that factor and WR; at wall
                    ' reflectance 0 it reduces to (1 - f squared)/f.
                    this_w = (1 - TotalRCF) * (1 - ((zonalCavity) ^ 2)) * ccIDX / (2.5 * TotalRCF * (1 - ((zonalCavity) ^ 2)) + ccIDX * (zonalCavity * (1 - TotalRCF)))

                    '
                    ' compute effective ccc
                    cc_up = (1 - cc_total) * (1 + zonalCavity) / (1 + cc_total * zonalCavity)
                    '
                    ' compute effective rcc
                    ccc = (1 - ccRatio) * (1 + zonalCavity) / (1 + ccRatio * zonalCavity)

                    ' cc_up uses the column's ceiling cavity reflectance and ccc uses the fixed
                    ' floor value; their sum with this_w is the shared denominator of all three CU
                    ' terms.
                    cum_k = this_w + cc_up + ccc
                    ' get cu on top/bottom
                    cuArray(wIDX, arrayIDX) = 2.5 * TotalRCF * this_w * ccc * (1 - EA(wIDX)) * LumenFD / (ccIDX * (1 - TotalRCF) * (1 - ccRatio) * cum_k)
                    ' This term carries upward light returned by the ceiling cavity, and it is 0
                    ' in column 17, where CCR is 0.
                    cuArray(wIDX, arrayIDX) = cuArray(wIDX, arrayIDX) + cc_total * cc_up * ccc * LumenFU / ((1 - cc_total) * (1 - ccRatio) * cum_k)

                    ' adjust for lumens above zones
                    cuArray(wIDX, arrayIDX) = cuArray(wIDX, arrayIDX) + (((1 - (ccRatio * ccc * (this_w + cc_up)) / ((1 - ccRatio) * cum_k)) * (EA(wIDX) * LumenFD) / (1 - ccRatio)))

                End If
            Next
        Next

        Return
    End Sub

    ''' <summary>
    ''' Evaluates the COMPUTE_CUs formula for one rcr, with wall, ceiling cavity and floor cavity
    ''' reflectances given as fractions, and also returns this_lcw and this_lccc by reference. The
    ''' incoming this_cu is overwritten. There is no RCR 0 branch here, and with rcr 0 the first
    ''' term evaluates to 0/0.
    ''' </summary>
    Public Function COMPUTE_CU_BY_RCR(ByVal rcr As Integer, _
                                      ByVal P1 As Single, _
                                      ByVal P2 As Single, _
                                      ByVal p3 As Single, _
                                      ByVal this_cu As Single, _
                                      ByRef this_lccc As Single, _
                                      ByRef this_lcw As Single) As Single

        '      P1 = Rw
        '      P2 = Rcc
        '      p3 = Rfc

        Dim ccIDX As Int32
        ' The static buffers are refilled on each call; only EA(0) is used, holding the direct
        ' share for this rcr.
        Static zoneArray(17) As Single
        Dim wIDX As Int32
        Dim LumenFD As Single
        Dim LumenFU As Single
        Dim TotalLumens As Single = 0.0!
        Dim arrayIDX As Int32
        Static EA(10) As Single
        Dim cueffect As Single
        Dim zonalCavity As Single

        Dim cc_up As Single
        Dim cum_k As Single
        Dim this_roomc As Single
        Dim this_roomw As Single


        TotalLumens = DC.LampLUTotal

        ' Assign lumens from Zonal Components to array (C classification ONLY)
        For ccIDX = 0 To 17
            zoneArray(ccIDX) = DC.C.LumenZones(ccIDX)
        Next

        LumenFD = 0.0!
        LumenFU = 0.0!
        cueffect = 0.0!

        For ccIDX = 0 To 8
            arrayIDX = ccIDX + 9
            LumenFD = LumenFD + zoneArray(ccIDX)
            LumenFU = LumenFU + zoneArray(arrayIDX)
        Next

        ' number of lumens in lower hemisphere
        LumenFD = LumenFD / TotalLumens
        LumenFU = LumenFU / TotalLumens

        ' for each cc then w then rcr compute cu
        EA(0) = 0.0

        For wIDX = 0 To 8
            ' compute cu coefficients
            cueffect = Math.Exp(-CUA(wIDX) * rcr ^ CUB(wIDX))
            EA(0) = EA(0) + cueffect * zoneArray(wIDX)
        Next

        ' adjust for fraction of lumens
        If LumenFD > 0 Then
            EA(0) = EA(0) / (LumenFD * TotalLumens)
        Else
            EA(0) = 0.0!
        End If

        ' compute total lumens on top/bottom
        ' get total cc
        ' compute effective wall reflectance
        zonalCavity = 0.026 + 0.503 * Math.Exp(-0.27 * rcr) + 0.47 * Math.Exp(-0.119 * rcr)
        ' Despite the names, this_roomc is the wall term built from P1, and this_roomw below is
        ' the floor cavity term built from p3; they match this_w and ccc in COMPUTE_CUs.
        this_roomc = (1 - P1) * (1 - Math.Pow((zonalCavity), 2)) * rcr / (2.5 * P1 * (1 - Math.Pow((zonalCavity), 2)) + rcr * zonalCavity * (1 - P1))

        '
        ' compute effective ccc
        cc_up = (1 - P2) * (1 + zonalCavity) / (1 + P2 * zonalCavity)

        '
        ' compute effective floor cavity
        this_roomw = (1 - p3) * (1 + zonalCavity) / (1 + p3 * zonalCavity)

        cum_k = this_roomc + cc_up + this_roomw
        '
        ' get cu on top/bottom
        this_cu = 2.5 * P1 * this_roomc * this_roomw * (1 - EA(0)) * LumenFD / (rcr * (1 - P1) * (1 - p3) * cum_k)
        ' Each denominator holds 1 - P1, 1 - P2 or 1 - p3, so all three reflectances must stay
        ' below 1.
        this_cu += P2 * cc_up * this_roomw * LumenFU / ((1 - P2) * (1 - p3) * cum_k)

        ' adjust for lumens above zones
        this_cu = this_cu + (((1 - (p3 * this_roomw * (this_roomc + cc_up)) / ((1 - p3) * cum_k)) * (EA(0) * LumenFD) / (1 - p3)))

        ' The result is set before the ByRef outputs are computed; the final Return only returns
        ' this value.
        COMPUTE_CU_BY_RCR = this_cu

        '
        '  compute lumens-weighted effective lccc and lcw
        '
        this_lcw = 2.5 * P1 * (1 - EA(0)) * LumenFD / (rcr * (1 - P1)) * (1 - 2.5 * P1 * this_roomc * (cc_up + this_roomw) / (rcr * (1 - P1) * cum_k))
        ' The first part of this_lcw uses the non-direct downward share (1 - EA(0))*LumenFD. This
        ' line adds the upward-light part, and the next line adds the direct-light part, each
        ' scaled by P1/(rcr*(1 - P1)).
        this_lcw += 2.5 * P1 * P2 * this_roomc * cc_up * LumenFU / (rcr * (1 - P1) * (1 - P2) * cum_k)
        this_lcw += 2.5 * P1 * p3 * this_roomc * this_roomw * EA(0) * LumenFD / (rcr * (1 - P1) * (1 - p3) * cum_k)

        ' this_lccc has the same three parts (non-direct downward, upward and direct light), each
        ' scaled by P2/(1 - P2).
        this_lccc = 2.5 * P1 * P2 * this_roomc * cc_up * (1 - EA(0)) * LumenFD / (rcr * (1 - P1) * (1 - P2) * cum_k)
        this_lccc += P2 * LumenFU / (1 - P2) * (1 - P2 * cc_up * (this_roomc + this_roomw) / ((1 - P2) * cum_k))
        this_lccc += P2 * p3 * cc_up * this_roomw * EA(0) * LumenFD / ((1 - P2) * (1 - p3) * cum_k)


        Return COMPUTE_CU_BY_RCR
    End Function
    Public Function GetCUValueFromArray(ByRef Pc As Single, _
                                      ByRef Pw As Single, _
                                      ByRef RCR As Integer) As Single

        Select Case Pc
            Case 80
                Select Case Pw
                    Case 70
                    Case 50
                    Case 30
                    Case 0
                End Select
            Case 70
                Select Case Pw
                    Case 70
                    Case 50
                    Case 30
                    Case 0
                End Select
            Case 50
                Select Case Pw
                    Case 50
                    Case 30
                    Case 20
                End Select
            Case 30
            Case 10
        End Select
    End Function
    ''' <summary>
    ''' Single-point zonal cavity CU that uses table constants instead of the fitted form factor,
    ''' and DC.C.LumensDown and LumensUp instead of summed zones. Pfc, Pw and Pcc enter the formulas
    ''' as fractions (0.2, not 20); the ByRef arguments are read and never changed.
    ''' </summary>
    Public Function GetCUValue(ByRef Pfc As Single, _
                                      ByRef Pw As Single, _
                                      ByRef Pcc As Single, _
                                      ByRef RCR As Integer) As Single


        Dim MolFD As Single
        Dim MolFU As Single
        Dim EValue As Single
        Dim I As Int16
        Dim ET As Single
        Dim DefaultFormFact As Single
        Dim k As Single
        Dim a As Single
        Dim kCCC As Single
        Dim kW As Single
        Dim cuRCR As Single
        Dim rW As Single
        Dim rccc As Single
        Dim rfc As Single


        MolFD = 1 / DC.LampLUTotal * DC.C.LumensDown
        MolFU = 1 / DC.LampLUTotal * DC.C.LumensUp
        rW = Pw
        rccc = Pcc
        rfc = Pfc

        ' RCR 0 uses the caller's floor reflectance, unlike COMPUTE_CUs, which fixes it at cref.
        If RCR = 0 Then
            cuRCR = (MolFD + rccc * MolFU) / (1 - rccc * rfc)
            GetCUValue = cuRCR
            Return cuRCR
        End If

        For I = 0 To 8
            ' GetConst_A and GetConst_B are 1-based, so I + 1 picks the same values as CUA(I) and
            ' CUB(I).
            EValue = Math.Exp(-GetConst_A(I + 1) * RCR ^ GetConst_B(I + 1))
            ET += EValue * DC.C.LumenZones(I)
        Next

        ' With no downward light ET is set to 1; every term using ET is also multiplied by MolFD,
        ' so it drops out either way.
        If MolFD = 0 Then
            ET = 1
        Else
            ET = (1 / (MolFD * DC.LampLUTotal)) * ET
        End If

        ' An RCR above 10 or below 0 matches no table case and gets form factor 0.
        DefaultFormFact = GetConst_FormFact(RCR)
        ' At RCR 1 with wall 0.5: f = 0.827, so 1 - f squared = 0.316 and k = 0.158/(0.395 +
        ' 0.414) = 0.195.
        k = (1 - rW) * (1 - DefaultFormFact ^ 2) * RCR
        k = k / (2.5 * rW * (1 - (DefaultFormFact ^ 2)) + (RCR * (DefaultFormFact * (1 - rW))))
        kCCC = (1 - rccc) * (1 + DefaultFormFact) / (1 + (rccc * DefaultFormFact))
        kW = (1 - rfc) * (1 + DefaultFormFact) / (1 + (rfc * DefaultFormFact))
        a = k + kCCC + kW
        cuRCR = (2.5 * rW * k * kW * (1 - ET) * MolFD) / (RCR * (1 - rW) * (1 - rfc) * a)
        cuRCR = cuRCR + ((rccc * kCCC * kW * MolFU) / ((1 - rccc) * (1 - rfc) * a))
        cuRCR = cuRCR + ((1 - (rfc * kW * (k + kCCC)) / ((1 - rfc) * a)) * ((ET * MolFD) / (1 - rfc)))

        GetCUValue = cuRCR
    End Function
#End Region

#Region "Private Methods"
    Private Function GetPercent(ByRef Num1 As Single, ByRef Num2 As Single) As Single
        On Error Resume Next
        GetPercent = (Num1 / Num2) * 100
    End Function
    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single

        ' function returns K in C classification
        ' from small to large angle K = 2*pi*(cos(theta2)-cos(theta1))
        ' pass in as degrees

        CalcZoneK_C = Math.PI * 2 * (Math.Cos(VertSmall / Radian) - Math.Cos(VertLarge / Radian))

    End Function
    ''' <summary>
    ''' Looks up the form factor for an RCR rounded by CInt; the values agree with the exponential
    ''' fit in COMPUTE_CUs (0.827 at 1, 0.202 at 10). Any other value returns 0.
    ''' </summary>
    Private Function GetConst_FormFact(ByRef N As Single) As Single

        Select Case CInt(N)
            Case 0
                GetConst_FormFact = 1
            Case 1
                GetConst_FormFact = 0.827
            Case 2
                GetConst_FormFact = 0.689
            Case 3
                GetConst_FormFact = 0.579
            Case 4
                GetConst_FormFact = 0.489
            Case 5
                GetConst_FormFact = 0.415
            Case 6
                GetConst_FormFact = 0.355
            Case 7
                GetConst_FormFact = 0.306
            Case 8
                GetConst_FormFact = 0.265
            Case 9
                GetConst_FormFact = 0.231
            Case 10
                GetConst_FormFact = 0.202
        End Select
    End Function
    ''' <summary>
    ''' Coefficient A for zones 1 to 9, equal to CUA(N - 1); any other N returns 0.
    ''' </summary>
    Private Function GetConst_A(ByRef N As Single) As Single

        Select Case CInt(N)
            Case 1
                GetConst_A = 0
            Case 2
                GetConst_A = 0.041
            Case 3
                GetConst_A = 0.07
            Case 4
                GetConst_A = 0.1
            Case 5
                GetConst_A = 0.136
            Case 6
                GetConst_A = 0.19
            Case 7
                GetConst_A = 0.315
            Case 8
                GetConst_A = 0.64
            Case 9
                GetConst_A = 2.1
        End Select
    End Function
    ''' <summary>
    ''' Exponent B for zones 1 to 9, equal to CUB(N - 1); any other N returns 0.
    ''' </summary>
    Private Function GetConst_B(ByRef N As Single) As Single

        Select Case CInt(N)
            Case 1
                GetConst_B = 0.0!
            Case 2
                GetConst_B = 0.98
            Case 3
                GetConst_B = 1.05
            Case 4
                GetConst_B = 1.12
            Case 5
                GetConst_B = 1.16
            Case 6
                GetConst_B = 1.25
            Case 7
                GetConst_B = 1.25
            Case 8
                GetConst_B = 1.25
            Case 9
                GetConst_B = 0.8
        End Select
    End Function
    ''' <summary>
    ''' Stores the data source and sizes the arrays; COMPUTE_CUs and the HTML layout depend on the
    ''' column reflectances set here.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass)
        DC = Data
        ReDim CCR(18)
        ReDim WR(18)
        ReDim cuArray(11, 18)
        ReDim CUA(9)
        ReDim CUB(9)
        Dim I As Int32

        ' One pass fills ceiling columns 0-2, 4-6, 8-10, 11-13 and 14-16; columns 3 and 7 then
        ' complete the four-wide 80% and 70% blocks.
        For I = 0 To 2
            CCR(I) = 0.8
            CCR(I + 4) = 0.7
            CCR(I + 8) = 0.5
            CCR(I + 11) = 0.3
            CCR(I + 14) = 0.1
        Next
        CCR(3) = 0.8
        CCR(7) = 0.7
        CCR(17) = 0
        For I = 0 To 4
            WR(I) = 0.7
            WR(I + 1) = 0.5
            WR(I + 2) = 0.3
            WR(I + 3) = 0.1
            I = I + 3
        Next

        For I = 8 To 14 Step 3
            WR(I) = 0.5
            WR(I + 1) = 0.3
            WR(I + 2) = 0.1
        Next
        WR(17) = 0

        ' Same values as GetConst_A and GetConst_B, indexed from zero here.
        CUA(0) = 0.0
        CUA(1) = 0.041
        CUA(2) = 0.07
        CUA(3) = 0.1
        CUA(4) = 0.136
        CUA(5) = 0.19
        CUA(6) = 0.315
        CUA(7) = 0.64
        CUA(8) = 2.1

        CUB(0) = 0.0
        CUB(1) = 0.98
        CUB(2) = 1.05
        CUB(3) = 1.12
        CUB(4) = 1.16
        CUB(5) = 1.25
        CUB(6) = 1.25
        CUB(7) = 1.25
        CUB(8) = 0.8
    End Sub


#End Region

End Class
