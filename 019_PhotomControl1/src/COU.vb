''' <summary>
''' Computes coefficients of utilization (CU) for a luminaire from the zonal lumens and the
''' lamp-lumen total held in DC. For roadway use it also sums candela lookups over ground strips.
''' The constructor fills the reflectance columns (CCR, WR) and the zonal constants (CUA, CUB).
''' COMPUTE_CUs then fills cuArray, with one row per room cavity ratio from 0 to 10 and one column
''' per ceiling/wall reflectance pair. WriteHTMLTable runs COMPUTE_CUs first and then renders the
''' result. COMPUTE_CU_BY_RCR and GetCUValue repeat the same cavity formulas for a single case, and
''' every result is divided by DC.LampLUTotal, so that total must be nonzero.
''' </summary>
Friend Class COU
    ''' <summary>
    ''' Supplies C, whose LumenZones, LumensDown, LumensUp and candela lookups feed every
    ''' calculation, and LampLUTotal, which normalises each result; it is set once in the
    ''' constructor.
    ''' </summary>
    Private DC As DataClass

    ''' <summary>
    ''' Floor cavity reflectance, used by COMPUTE_CUs as Pfc; the table header prints it as 20%, so
    ''' changing it means changing that text too.
    ''' </summary>
    Private Const cref As Single = 0.2

    ''' <summary>
    ''' Replaced in the constructor by a 12 by 19 array; COMPUTE_CUs writes rows 0 to 10 (one per
    ''' RCR) and columns 0 to 17, where each column's reflectances are CCR and WR at the same index.
    ''' </summary>
    Public cuArray(,) As Single = New Single(0, 0) {}

    'Constants
    Public CUA() As Double
    ''' <summary>
    ''' Per-zone constant pairs for zones 0 to 8: each zone's lumens are weighted by Exp(-CUA * RCR
    ''' ^ CUB), and zone 0 has A = 0, so its weight is always 1.
    ''' </summary>
    Public CUB() As Double

    'RCR Array
    Public WR() As Double
    ''' <summary>
    ''' Reflectance for each cuArray column, with WR for the wall and CCR for the ceiling cavity.
    ''' Columns 0–3 have ceiling 0.8 and columns 4–7 ceiling 0.7, then come groups of three for 0.5,
    ''' 0.3 and 0.1, and column 17 is 0 for both.
    ''' </summary>
    Public CCR() As Double

    ''' <summary>
    ''' Recomputes cuArray first, so the table reflects DC's current data, then lays out one outer
    ''' row of seven cells: a label column and one nested table per ceiling group. Each nested table
    ''' has a header row plus 11 rows for RCR 0 to 10, which matches the 12 label rows so that the
    ''' rows line up.
    ''' </summary>
    Public Function WriteHTMLTable() As String
        Dim j, k As Int16
        Dim lCount As Int16
        Dim lLampLU, des As Single
        Dim values(4) As Single
        lLampLU = DC.LampLUTotal
        COMPUTE_CUs()

        Dim sb As New System.Text.StringBuilder
        des = cref

        sb.AppendLine("<table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0'>")

        'We will write table in 6 parts
        '1 - 80,70,50,30,10,0
        '2 - 70,50,30,10
        '3 - 50,30,10
        '4 - 30
        '5 - 10
        '6 - 0

        '1 Header
        sb.AppendLine("<tr><th class='bSectionHeader' colspan='7'>Coefficients Of Utilization - Zonal Cavity Method</th></tr><tr><td align='right' colspan='7'>Effective Floor Cavity Reflectance:&nbsp;20%&nbsp;</td></tr>")
        sb.AppendLine("<tr><td class='bCUHeaderLeft' nowrap>RCC %:</td><td class='bCUHeader1'>80</td><td class='bCUHeader1'>70</td><td class='bCUHeader1'>50</td><td class='bCUHeader1'>30</td><td class='bCUHeader1'>10</td><td class='bCUHeader1'>0</td></tr>")
        sb.AppendLine("<tr><td valign='top'><table class='bSectionTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr><td class='bCUHeaderLeft' nowrap>RW %:</td></tr>")
        sb.AppendLine("<tr><td class='bCUHeaderLeft'>RCR: " & "0" & "</td></tr>")
        For j = 0 To 9
            sb.AppendLine("<tr><td class='bCUHeaderLeft' align='right'>" & j + 1 & "</td></tr>")
        Next
        sb.AppendLine("</table></td>")

        ' Wall headers for this group are stored as fractions and printed times 100, so 0.7 shows
        ' as 70.
        values(0) = 0.7
        values(1) = 0.5
        values(2) = 0.3
        values(3) = 0.1

        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For k = 0 To 3
            sb.Append("<td class='bCUHeader2'><u>" & values(k) * 100 & "</u></td>")
        Next
        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")
            For k = 0 To 3
                ' Columns 0 to 3 are the ceiling-80 group; the ranges in the later blocks (4–7,
                ' 8–10, 11–13, 14–16, 17) must stay in step with the CCR and WR layout set in the
                ' constructor.
                sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, k)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        'RCC=70
        values(0) = 0.7
        values(1) = 0.5
        values(2) = 0.3
        values(3) = 0.1

        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For k = 0 To 3
            sb.Append("<td class='bCUHeader2'><u>" & values(k) * 100 & "</u></td>")
        Next
        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")
            For k = 4 To 7
                sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, k)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        'RCC=50
        values(0) = 0.5
        values(1) = 0.3
        values(2) = 0.1
        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For k = 0 To 2
            sb.Append("<td class='bCUHeader2'><u>" & values(k) * 100 & "</u></td>")
        Next
        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")
            For k = 8 To 10
                sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, k)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        'RCC=30
        values(0) = 0.5
        values(1) = 0.3
        values(2) = 0.1
        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For k = 0 To 2
            sb.Append("<td class='bCUHeader2'><u>" & values(k) * 100 & "</u></td>")
        Next
        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")
            For k = 11 To 13
                sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, k)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        'RCC=10
        values(0) = 0.5
        values(1) = 0.3
        values(2) = 0.1
        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")
        For k = 0 To 2
            sb.Append("<td class='bCUHeader2'><u>" & values(k) * 100 & "</u></td>")
        Next
        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")
            For k = 14 To 16
                sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, k)) & "</td>")
            Next
            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        'RCC=0
        values(0) = 0
        sb.AppendLine("<td class='bCUData'><table class='bCUTable' cellSpacing='0' cellPadding='0' border='0' width='100%'><tr>")

        sb.Append("<td class='bCUHeader2'><u>" & values(0) * 100 & "</u></td>")

        sb.Append("</tr>")


        For lCount = 0 To 10
            sb.AppendLine("<tr>")

            ' The ceiling-0 group has a single wall value, so only column 17 is emitted, without
            ' an inner loop.
            sb.Append("<td class='bCUData'>" & FormatCuValue(cuArray(lCount, 17)) & "</td>")

            sb.AppendLine("</tr>")
        Next

        sb.AppendLine("</table></td>")

        sb.AppendLine("</table></td></table>")

        Return sb.ToString
    End Function

    ''' <summary>
    ''' The # placeholder prints no leading zero, so 0.456 shows as .46 and 1.2 as 1.20.
    ''' </summary>
    Private Function FormatCuValue(ByVal cu As Single) As String
        Return Format(cu, "#.00")
    End Function

    ''' <summary>
    ''' Sums the lumen share reaching ground strips in front of the pole on one side, weighting
    ''' candela lookups by each strip and band. For the house side it reads the mirrored horizontal
    ''' angle 180 - fVertHi. The sum is then doubled and divided by DC.LampLUTotal.
    ''' </summary>
    Public Function GetRoadwayCUValue(ByVal MHinFront As Single, ByVal PlaneSide As Enums.RoadwayPlaneTypes) As Single
        Dim iLastMountingHeight As Integer
        Dim iMountingHeightCount As Integer
        Dim iVertCount As Integer
        Dim fPercent As Single
        Dim fBetaHi As Single
        Dim fBeta As Single
        Dim fDeltaD As Single
        Dim fReturn As Single
        Dim fVertLo As Single
        Dim fVertHi As Single

        ' Strips are a tenth of a mounting height wide, so MHinFront = 1.5 gives 15 strips; CInt
        ' rounds halves to even, so 0.25 gives 2.
        iLastMountingHeight = CInt(MHinFront * 10)

        fReturn = 0.0!

        For iMountingHeightCount = 1 To iLastMountingHeight
            ' Vertical angle in degrees to the middle of strip i: for i = 1, Atan(10 / 0.5) is
            ' about 87.14°, so fBetaHi is about 2.86°.
            fBetaHi = CSng(90 - Math.Atan(10 / (iMountingHeightCount - 0.5)) * 57.295780181884766)
            ' Difference of the angles from nadir to the strip's two edges, in radians; for i = 1
            ' it is Atan(0.1) - 0 ≈ 0.0997.
            fDeltaD = CSng(Math.Atan(iMountingHeightCount / 10) - Math.Atan((iMountingHeightCount - 1) / 10))
            For iVertCount = 1 To 18
                fBeta = iVertCount * 5
                ' Weight for the 5° band that ends at fBeta: the difference of the sines of its
                ' edges times fDeltaD. For i = 1 and fBeta = 5 it is 0.0997 × 0.0872 ≈ 0.0087, and
                ' 57.29578 converts degrees to radians.
                fPercent = fDeltaD * (Math.Sin(fBeta / 57.29578!) - Math.Sin((fBeta - 5) / 57.29578!))

                ' Passes the band midpoint (fBeta - 2.5) and the strip angle; fVertLo and fVertHi
                ' are read straight after this call and are not set anywhere else in the loop.
                Call GetCCoordsFromB(fBeta - 2.5, fBetaHi, fVertLo, fVertHi)

                ' When the photometry has only one horizontal angle, that angle replaces fVertHi,
                ' so every band reads the same plane.
                If DC.C.HorizontalCount = 1 Then
                    fVertHi = DC.C.Horizontals(0)
                End If

                If PlaneSide = Enums.RoadwayPlaneTypes.Street Then
                    fReturn += DC.C.GetCAFromC(fVertLo, fVertHi) * fPercent
                Else
                    fReturn += DC.C.GetCAFromC(fVertLo, CSng(180 - fVertHi)) * fPercent
                End If
            Next iVertCount
        Next iMountingHeightCount

        Return (fReturn * 2) / DC.LampLUTotal
    End Function

    ''' <summary>
    ''' Works like the one-sided overload but covers both sides: strips in front read fVertHi
    ''' directly, and strips behind read 180 - fVertHi. Both loops add into one fReturn before the
    ''' shared doubling and the division by DC.LampLUTotal.
    ''' </summary>
    Public Function GetRoadwayCUValue(ByVal MHinFront As Single, ByVal MHBehind As Single) As Single
        Dim iLastMountingHeight As Integer
        Dim iMountingHeightCount As Integer
        Dim iVertCount As Integer
        Dim fPercent As Single
        Dim fBetaHi As Single
        Dim fBeta As Single
        Dim fDeltaD As Single
        Dim fReturn As Single
        Dim fVertLo As Single
        Dim fVertHi As Single

        iLastMountingHeight = CInt(MHinFront * 10)

        fReturn = 0.0!

        For iMountingHeightCount = 1 To iLastMountingHeight
            fBetaHi = CSng(90 - Math.Atan(10 / (iMountingHeightCount - 0.5)) * 57.295780181884766)
            fDeltaD = CSng(Math.Atan(iMountingHeightCount / 10) - Math.Atan((iMountingHeightCount - 1) / 10))
            For iVertCount = 1 To 18
                fBeta = iVertCount * 5
                fPercent = fDeltaD * (Math.Sin(fBeta / 57.29578!) - Math.Sin((fBeta - 5) / 57.29578!))

                Call GetCCoordsFromB(fBeta - 2.5, fBetaHi, fVertLo, fVertHi)

                If DC.C.HorizontalCount = 1 Then
                    fVertHi = DC.C.Horizontals(0)
                End If

                fReturn += DC.C.GetCAFromC(fVertLo, fVertHi) * fPercent

            Next iVertCount
        Next iMountingHeightCount

        ' The behind run covers MHBehind plus one mounting height, again in tenths, so MHBehind =
        ' 0.5 gives 15 strips.
        iLastMountingHeight = CInt((MHBehind + 1) * 10)

        For iMountingHeightCount = 1 To iLastMountingHeight
            fBetaHi = CSng(90 - Math.Atan(10 / (iMountingHeightCount - 0.5)) * 57.295780181884766)
            fDeltaD = CSng(Math.Atan(iMountingHeightCount / 10) - Math.Atan((iMountingHeightCount - 1) / 10))

            For iVertCount = 1 To 18
                fBeta = iVertCount * 5
                fPercent = fDeltaD * (Math.Sin(fBeta / 57.29578!) - Math.Sin((fBeta - 5) / 57.29578!))

                Call GetCCoordsFromB(fBeta - 2.5, fBetaHi, fVertLo, fVertHi)

                If DC.C.HorizontalCount = 1 Then
                    fVertHi = DC.C.Horizontals(0)
                End If

                fReturn += DC.C.GetCAFromC(fVertLo, CSng(180 - fVertHi)) * fPercent
            Next iVertCount
        Next iMountingHeightCount

        Return (fReturn * 2) / DC.LampLUTotal
    End Function

    ''' <summary>
    ''' Fills cuArray for each column 0–17 and each RCR from 0 to 10, with the floor reflectance
    ''' fixed at cref. The lumen fractions and per-RCR zonal factors are worked out once, before the
    ''' column loop reuses them.
    ''' </summary>
    Public Sub COMPUTE_CUs()
        ' Static arrays keep their storage between calls, but the entries read later (fLumens 0–17
        ' and fZTYHI 0–10) are rewritten on each call before use.
        Static fLumens(18) As Single
        Static fZTYHI(11) As Single
        Dim Pfc As Single
        Dim RCR As Integer
        Dim Pw As Single
        Dim Pcc As Single
        Dim SUM, SUMLO, SUMHI As Single
        Dim adjusted_ei As Single
        Dim CU_M As Single
        Dim XFORM_M As Single
        Dim ATM, BTM As Single
        Dim lLampLUTotal As Single
        Dim lZone, Zone2 As Integer

        Pfc = cref

        For lZone = 0 To 17
            fLumens(lZone) = DC.C.LumenZones(lZone)
        Next
        '  COMPUTE EFFECTIVE CAVITY REFLECTANCES

        SUMLO = 0#
        SUMHI = 0#
        ' SUMLO totals zones 0–8 and SUMHI totals zones 9–17; after the division below they are
        ' fractions, so 600 and 200 out of 1000 lamp lumens give 0.6 and 0.2.
        For lZone = 0 To 8
            Zone2 = lZone + 9
            SUMLO = SUMLO + fLumens(lZone)
            SUMHI = SUMHI + fLumens(Zone2)
        Next lZone

        lLampLUTotal = DC.LampLUTotal
        SUMLO = SUMLO / lLampLUTotal
        SUMHI = SUMHI / lLampLUTotal

        '  DETERMINE RECIPORICAL OF EFECTIVE CAVITY RATIO (1/EZI) BY ZONES

        For RCR = 0 To 10
            Zone2 = RCR
            fZTYHI(Zone2) = 0#
            For lZone = 0 To 8
                ' At RCR 0 every term is Exp(0) = 1, because 0 ^ B is 0 and zone 0 has A = 0, so
                ' fZTYHI(0) becomes 1. At RCR 1, zone 8 is weighted by Exp(-2.1) ≈ 0.12.
                adjusted_ei = Math.Exp(-CUA(lZone) * RCR ^ CUB(lZone))
                fZTYHI(Zone2) = fZTYHI(Zone2) + adjusted_ei * fLumens(lZone)
            Next lZone

            ' Dividing by the lumens in zones 0–8 makes fZTYHI a weighted fraction of them; when
            ' there are no lumens there, the factor is set to 0 rather than dividing by zero.
            If SUMLO > 0 Then
                fZTYHI(Zone2) = fZTYHI(Zone2) / (SUMLO * lLampLUTotal)
            Else
                fZTYHI(Zone2) = 0
            End If
        Next RCR

        ' The outer loop takes each column's wall (Pw) and ceiling cavity (Pcc) reflectances, and
        ' the inner loop fills that column's rows by RCR.
        For Zone2 = 0 To 17
            Pw = WR(Zone2)
            Pcc = CCR(Zone2)
            For RCR = 0 To 10
                lZone = RCR
                If RCR = 0 Then
                    ' RCR 0 has no wall term: with SUMLO 0.6, SUMHI 0.2, Pcc 0.8 and Pfc 0.2, the
                    ' cell is (0.6 + 0.16) / (1 - 0.16) ≈ 0.905.
                    cuArray(lZone, Zone2) = (SUMLO + Pcc * SUMHI) / (1 - Pcc * Pfc)
                Else

                    '   DETERMINE FORM FACTOR, CAVITY RATIOS AND TRANSFER RATIOS

                    XFORM_M = 0.026 + 0.503 * Math.Exp(-0.27 * RCR) + 0.47 * Math.Exp(-0.119 * RCR)
                    ' The fitted form factor XFORM_M reproduces the GetConst_FormFact table: RCR 1
                    ' gives 0.026 + 0.384 + 0.417 ≈ 0.827, and RCR 2 gives about 0.689. ATM, BTM
                    ' and CU_M are built from Pw, Pcc and Pfc, and their sum divides each of the
                    ' three terms added below. In column 17, Pw = 0 makes the first term zero,
                    ' while ATM stays finite because RCR * XFORM_M is nonzero.
                    ATM = (1 - Pw) * (1 - XFORM_M ^ 2) * RCR / (2.5 * Pw * (1 - XFORM_M ^ 2) + RCR * XFORM_M * (1 - Pw))
                    BTM = (1 - Pcc) * (1 + XFORM_M) / (1 + Pcc * XFORM_M)
                    CU_M = (1 - Pfc) * (1 + XFORM_M) / (1 + Pfc * XFORM_M)

                    SUM = ATM + BTM + CU_M

                    ' DETERMINE C.U. WITHOUT INTREFLECTANCE

                    cuArray(lZone, Zone2) = 2.5 * Pw * ATM * CU_M * (1 - fZTYHI(lZone)) * SUMLO / (RCR * (1 - Pw) * (1 - Pfc) * SUM)

                    ' ADD COMPONENT DUE TO INTERREFLECTANCE FROM ADMIRALTY DATA

                    cuArray(lZone, Zone2) = cuArray(lZone, Zone2) + Pcc * BTM * CU_M * SUMHI / ((1 - Pcc) * (1 - Pfc) * SUM)

                    ' ADD COMPONENT DUE TO INDIRECT LIGHTBEAM OR COEFFICIENT OF UTILIZATION
                    cuArray(lZone, Zone2) = cuArray(lZone, Zone2) + (1 - (Pfc * CU_M * (ATM + BTM) / ((1 - Pfc) * SUM))) * (fZTYHI(lZone) * SUMLO) / (1 - Pfc)
                End If

            Next RCR
        Next Zone2
    End Sub

    ''' <summary>
    ''' Computes one CU value for a given rcr, using P1, P2 and p3 where COMPUTE_CUs uses Pw, Pcc
    ''' and Pfc, and returns this_cu. From the same ratios it also builds two further sums, which
    ''' are stored in this_lcw and this_lccc.
    ''' </summary>
    Public Function COMPUTE_CU_BY_RCR(ByVal rcr As Integer, ByVal P1 As Single, ByVal P2 As Single, ByVal p3 As Single, ByVal this_cu As Single, ByVal this_lccc As Single, ByVal this_lcw As Single) As Single
        Static fLumensVB(17) As Single
        Static fZEI(10) As Single
        Dim sumlo, sumhi As Single
        Dim adjusted_ei As Single
        Dim suml As Single
        Dim lLampLUTotal As Single
        Dim i, z As Integer

        lLampLUTotal = DC.LampLUTotal

        For i = 0 To 17
            fLumensVB(i) = DC.C.LumenZones(i)
        Next

        '*** COMPUTE EFFECTIVE CAVITY REFLECTANCES
        sumlo = 0.0!
        sumhi = 0.0!
        adjusted_ei = 0.0!
        For i = 0 To 8
            z = i + 9
            sumlo = sumlo + fLumensVB(i)
            sumhi = sumhi + fLumensVB(z)
        Next 'i

        sumlo = sumlo / lLampLUTotal
        sumhi = sumhi / lLampLUTotal

        '*** DETERMINE RECIPORICAL OF EFECTIVE CAVITY RATIO (1/EZI) BY ZONES
        fZEI(0) = 0.0!
        ' Only fZEI(0) is used, holding the factor for the requested rcr; there is no separate rcr
        ' = 0 branch, and rcr appears as a divisor in the terms below.
        For i = 0 To 8
            adjusted_ei = Math.Exp(-CUA(i) * rcr ^ CUB(i))
            fZEI(0) = fZEI(0) + adjusted_ei * fLumensVB(i)
        Next 'i

        ' Uses the same zero-lumen handling as COMPUTE_CUs.
        If sumlo > 0 Then
            fZEI(0) = fZEI(0) / (sumlo * lLampLUTotal)
        Else
            fZEI(0) = 0
        End If

        '*** DETERMINE FORM FACTOR, CAVITY RATIOS AND TRANSFER RATIOS
        Dim xform_rcr, ati, bti, cti, ti As Single

        ' The same fitted form factor as in COMPUTE_CUs, evaluated at the requested rcr.
        xform_rcr = 0.026 + 0.503 * Math.Exp(-0.27 * rcr) + 0.47 * Math.Exp(-0.119 * rcr)
        ati = (1 - P1) * (1 - xform_rcr ^ 2) * rcr / (2.5 * P1 * (1 - xform_rcr ^ 2) + rcr * xform_rcr * (1 - P1))
        bti = (1 - P2) * (1 + xform_rcr) / (1 + P2 * xform_rcr)
        cti = (1 - p3) * (1 + xform_rcr) / (1 + p3 * xform_rcr)

        ti = ati + bti + cti

        '*** DETERMINE C.U. WITHOUT INTREFLECTANCE
        this_cu = 2.5 * P1 * ati * cti * (1 - fZEI(0)) * sumlo / (rcr * (1 - P1) * (1 - p3) * ti)
        '*** ADD COMPONENT DUE TO INTERREFLECTANCE FROM ADMIRALTY DATA
        this_cu = this_cu + P2 * bti * cti * sumhi / ((1 - P2) * (1 - p3) * ti)
        '*** ADD COMPONENT DUE TO INDIRECT LIGHTBEAM OR COEFFICIENT OF UTILIZATION
        this_cu = this_cu + (1 - (p3 * cti * (ati + bti) / ((1 - p3) * ti))) * (fZEI(0) * sumlo) / (1 - p3)

        this_cu = this_cu
        '*** DETERMINE C.U. WITHOUT INTREFLECTANCE
        suml = 2.5 * P1 * (1 - fZEI(0)) * sumlo / (rcr * (1 - P1))
        '*** TO MATCH CENTRAL LOUVRE(WET SHIELD) BLOCKAGE
        suml = suml * (1 - 2.5 * P1 * ati * (bti + cti) / (rcr * (1 - P1) * ti))
        '*** REFLECTANCE BLOCKAGE AND INTERREFLECTANCE FROM ADMIRALTY DATA
        suml = suml + 2.5 * P1 * P2 * ati * bti * sumhi / (rcr * (1 - P1) * (1 - P2) * ti)
        '*** LOUVRE(WET SHIELDS) BLOCKAGE
        suml = suml + 2.5 * P1 * p3 * ati * cti * fZEI(0) * sumlo / (rcr * (1 - P1) * (1 - p3) * ti)

        ' suml first collects the terms built around P1 and ati, then restarts for the terms built
        ' around P2 and bti.
        this_lcw = suml
        '*** TO MATCH CENTRAL LOUVRE(WET SHIELD) BLOCKAGE
        suml = 2.5 * P1 * P2 * ati * bti * (1 - fZEI(0)) * sumlo / (rcr * (1 - P1) * (1 - P2) * ti)
        '*** REFLECTANCE WITHOUT BLOCKAGE
        suml = suml + (P2 * sumhi / (1 - P2)) * (1 - (P2 * bti * (ati + cti)) / ((1 - P2) * ti))
        '*** CUSTODIAL COLOR TRANSMITTANCE WITH BLOCKAGE
        suml = suml + P2 * p3 * bti * cti * fZEI(0) * sumlo / ((1 - P2) * (1 - p3) * ti)
        this_lccc = suml

        Return this_cu

    End Function

    Public Function GetCUValueFromArray(ByRef Pc As Single, ByRef Pw As Single, ByRef RCR As Integer) As Single

        Dim lCol, lRow As Integer
        Dim bValidPc As Boolean = True

        lCol = 0
        lRow = 0

        ' Pc is matched as a whole percent, and lCol is the first cuArray column of that ceiling
        ' group (0, 4, 8, 11, 14 or 17), as laid out in the constructor.
        Select Case Pc
            Case 80

                lCol = 0
                Select Case Pw
                    Case 70
                        lRow = 0
                    Case 50
                        lRow = 1
                    Case 30
                        lRow = 2
                    Case 0
                        lRow = 3
                    Case Else
                        bValidPc = False
                End Select
            Case 70
                lCol = 4
                Select Case Pw
                    Case 70
                        lRow = 0
                    Case 50
                        lRow = 1
                    Case 30
                        lRow = 2
                    Case 0
                        lRow = 3
                    Case Else
                        bValidPc = False
                End Select
            Case 50
                lCol = 8
                Select Case Pw
                    Case 50
                        lRow = 0
                    Case 30
                        lRow = 1
                    Case 20
                        lRow = 2
                    Case Else
                        bValidPc = False
                End Select
            Case 30
                lCol = 11
            Case 10
                lCol = 14
            Case 0
                lCol = 17
            Case Else
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Computes a single CU without cuArray. The down and up fractions come from DC.C.LumensDown
    ''' and LumensUp, and the constants come from the GetConst lookups, which hold the same values
    ''' as CUA, CUB and the XFORM_M curve at whole RCRs.
    ''' </summary>
    Public Function GetCUValue(ByRef Pfc As Single, ByRef Pw As Single, ByRef Pcc As Single, ByRef RCR As Integer) As Single

        ' DECLARE LOCAL AND MODULE VARIABLES

        Dim lPw As Single
        Dim lPcc As Single
        Dim lPfc As Single
        Dim ei As Single
        Dim ati As Single
        Dim btm As Single
        Dim Cum As Single
        Dim ti As Single
        Dim xform_m As Single
        Dim adjusted_ei As Single
        Dim sumlo As Single
        Dim sumhi As Single
        Dim zone_index As Short

        sumlo = (1.0F / DC.LampLUTotal) * DC.C.LumensDown
        sumhi = (1.0F / DC.LampLUTotal) * DC.C.LumensUp

        '*** DETERMINE CAVITY REFLECTANCES

        lPw = Pw
        lPcc = Pcc
        lPfc = Pfc

        'Lookup ei for given RCR -  min RCR is 0, max RCR.

        If RCR = 0 Then
            ' The above reference to ei is within a special case -
            '   The Chart 2-A answer has been removed, since the
            '   result only creates a condition that the formula must
            '   handle to match it.

            '   This formula is taken from the IES Lighting Handbook
            '   Sixth Edition pg. 8-14, formula 8-11.

            GetCUValue = (sumlo + lPcc * sumhi) / (1 - lPcc * lPfc)
            Exit Function

        End If

        ' GetConst_A and GetConst_B are keyed 1 to 9, hence zone_index + 1; ei is a declared
        ' local, so it starts at 0.
        For zone_index = 0 To 8
            adjusted_ei = Math.Exp(-GetConst_A(zone_index + 1) * (RCR ^ GetConst_B(zone_index + 1)))
            ei = ei + adjusted_ei * DC.C.LumenZones(zone_index)
        Next

        ' With no downward lumens, ei is forced to 1, whereas COMPUTE_CUs uses 0 there; with sumlo
        ' = 0 the first and last terms below are zero anyway, because both are multiplied by
        ' sumlo.
        If sumlo = 0 Then
            ei = 1
        Else
            ei = (1.0! / (sumlo * DC.LampLUTotal)) * ei
        End If

        'Get Form factor based on given RCR.  The given RCR is rounded,
        'so the numbers between each lookup do not have a striclty correct answer
        ' 0.500 should lookup 0.579, but lookups less than 0.499999 would return 
        ' 0.689.  This /should/ lead to a very slight error in the result, but the
        ' error will probably never be detectable.
        xform_m = GetConst_FormFact(RCR)

        '  DETERMINE FORM FACTOR, CAVITY RATIOS AND TRANSFER RATIOS
        ati = (1 - lPw) * (1 - xform_m ^ 2) * RCR
        ' For RCR outside 0–10 the lookup gives xform_m = 0, which reduces ati to (1 - lPw) * RCR
        ' / (2.5 * lPw) and Cum to 1 - lPfc.
        ati = ati / (2.5 * lPw * (1 - xform_m ^ 2) + RCR * (xform_m * (1 - lPw)))
        btm = (1 - lPcc) * (1 + xform_m) / (1 + lPcc * xform_m)
        Cum = (1 - lPfc) * (1 + xform_m) / (1 + lPfc * xform_m)

        ti = ati + btm + Cum

        '  DETERMINE C.U. WITHOUT INTREFLECTANCE

        GetCUValue = (2.5 * lPw * ati * Cum) * (1 - ei) * sumlo / (RCR * (1 - lPw) * (1 - lPfc) * ti)

        '  ADD COMPONENT DUE TO INTERREFLECTANCE FROM ADMIRALTY DATA

        GetCUValue = GetCUValue + lPcc * btm * Cum * sumhi / ((1 - lPcc) * (1 - lPfc) * ti)

        '  ADD COMPONENT DUE TO INDIRECT LIGHTBEAM OR COEFFICIENT OF UTILIZATION

        GetCUValue = GetCUValue + (1 - (lPfc * Cum * (ati + btm) / ((1 - lPfc) * ti))) * (ei * sumlo / (1 - lPfc))

    End Function

    Private Function GetPercent(ByRef Num1 As Single, ByRef Num2 As Single) As Single
        'This function determines the net percent of one
        'number being used to another.
        On Error Resume Next
        ' For example, Num1 = 3 and Num2 = 12 give 25.
        GetPercent = (Num1 / Num2) * 100.0

    End Function

    ''' <summary>
    ''' Solid angle in steradians of the band between two vertical angles given in degrees:
    ''' VertSmall 0 and VertLarge 10 give 2π × (1 - 0.9848) ≈ 0.0955.
    ''' </summary>
    Private Function CalcZoneK_C(ByRef VertLarge As Single, ByRef VertSmall As Single) As Single
        'This function determines are value of the common region percentages

        CalcZoneK_C = Math.PI * 2 * (Math.Cos(VertSmall / 57.29578!) _
                                     - Math.Cos(VertLarge / 57.29578!))
    End Function

    'Find form factor, named "XFORM_M" in HALOS source code.
    Private Function GetConst_FormFact(ByRef N As Single) As Single
        ' CInt rounds N to the nearest whole value, with halves to even; any result outside 0–10
        ' matches no case and returns 0.
        Select Case CInt(N)
            Case 0 'This value is theoretical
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
    ''' One-based copy of CUA: N = 1 to 9 returns the value of CUA(N - 1), and any other N returns
    ''' 0.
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
    ''' One-based copy of CUB: N = 1 to 9 returns the value of CUB(N - 1), and any other N returns
    ''' 0.
    ''' </summary>
    Private Function GetConst_B(ByRef N As Single) As Single

        Select Case CInt(N)
            Case 1
                GetConst_B = 0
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
    ''' Stores the data source and sizes and fills the column and constant arrays, so COMPUTE_CUs
    ''' and the other calculations can run straight after construction.
    ''' </summary>
    Public Sub New(ByVal Data As DataClass)
        Dim lCount As Integer
        DC = Data
        ReDim CCR(18) : ReDim WR(18) : ReDim cuArray(11, 18)
        ReDim CUA(9) : ReDim CUB(9)

        'Cavity Color Reflectance
        For lCount = 0 To 2
            ' lCount 0–2 fills the first three columns of each ceiling group; columns 3 and 7, the
            ' fourth wall value of the 80 and 70 groups, are set after the loop.
            CCR(lCount) = 0.8
            CCR(lCount + 4) = 0.7
            CCR(lCount + 8) = 0.5
            CCR(lCount + 11) = 0.3
            CCR(lCount + 14) = 0.1
        Next

        CCR(3) = 0.8 : CCR(7) = 0.7
        CCR(17) = 0 '' This would be CCR 0.0, but with values of 45-50, there
        ' no values yet to test.

        'Wall Color Reflectance 
        For lCount = 0 To 4 Step 4
            ' lCount takes 0 and 4, giving walls 0.7, 0.5, 0.3 and 0.1 to the two four-column
            ' groups; the next loop takes 8, 11 and 14 for the three-column groups.
            WR(lCount) = 0.7
            WR(lCount + 1) = 0.5
            WR(lCount + 2) = 0.3
            WR(lCount + 3) = 0.1
        Next

        For lCount = 8 To 14 Step 3
            WR(lCount) = 0.5
            WR(lCount + 1) = 0.3
            WR(lCount + 2) = 0.1
        Next

        WR(17) = 0

        'Constants
        'CUA: IES constant "A" used in new zonal lumen method
        CUA(0) = 0.0 : CUA(1) = 0.041 : CUA(2) = 0.07
        CUA(3) = 0.1 : CUA(4) = 0.136 : CUA(5) = 0.19
        CUA(6) = 0.315 : CUA(7) = 0.64 : CUA(8) = 2.1

        'CUB: as of CUA.
        CUB(0) = 0.0 : CUB(1) = 0.98 : CUB(2) = 1.05
        CUB(3) = 1.12 : CUB(4) = 1.16 : CUB(5) = 1.25
        CUB(6) = 1.25 : CUB(7) = 1.25 : CUB(8) = 0.8
    End Sub
End Class
