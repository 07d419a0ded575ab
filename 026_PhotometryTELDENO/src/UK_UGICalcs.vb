Partial Public Class UK_UGICalcs

    ''' <summary>
    ''' Fills xf_ZMStandard(RI index, zone) with the zonal multipliers of square rooms of the given
    ''' room indexes: for each 10 degree zone from 0-10 to 80-90, the share of a zone's flux (uniform
    ''' intensity within the zone) that reaches the working plane directly, averaged over a regular
    ''' array at spacing xf_SHRNom times the mounting height. The room side is 2 * RI mounting heights,
    ''' so the array holds 2 * RI / xf_SHRNom luminaires a side.
    ''' </summary>
    Private Sub ZonalMultipliers(ByVal xf_SHRNom As Single, ByVal xl_NumRI As Long, ByRef xf_RI() As Single, ByRef xf_ZM(,) As Single)
        For l_RI As Long = 0 To xl_NumRI - 1
            Dim f_Side As Single = 2 * xf_RI(l_RI)
            Dim l_NumLums As Long = Math.Max(1, CLng(Math.Round(f_Side / xf_SHRNom)))
            Dim f_Spacing As Single = f_Side / l_NumLums
            For l_Zone As Long = 0 To 8
                Dim f_Theta1 As Single = CSng(l_Zone * 10 * Math.PI / 180)
                ' Just under 90 degrees: QuadrantSolidAngle then counts the whole floor quadrant.
                Dim f_Theta2 As Single = CSng(Math.Min(l_Zone * 10 + 10, 89.99) * Math.PI / 180)
                Dim d_ZoneSolidAngle As Double = 2 * Math.PI * (Math.Cos(f_Theta1) - Math.Cos(f_Theta2))
                Dim d_Sum As Double = 0
                For l_X As Long = 0 To l_NumLums - 1
                    For l_Y As Long = 0 To l_NumLums - 1
                        Dim f_X As Single = (l_X + 0.5F) * f_Spacing
                        Dim f_Y As Single = (l_Y + 0.5F) * f_Spacing
                        d_Sum += FloorSolidAngle(f_Theta2, f_X, f_Y, f_Side) - FloorSolidAngle(f_Theta1, f_X, f_Y, f_Side)
                    Next
                Next
                xf_ZM(l_RI, l_Zone) = CSng(d_Sum / (l_NumLums * l_NumLums) / d_ZoneSolidAngle)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Solid angle of the cone of half-angle xf_theta below a luminaire at (xf_X, xf_Y) that falls
    ''' on a square floor of side xf_Side one mounting height below, summed over the four quadrants.
    ''' </summary>
    Private Function FloorSolidAngle(ByVal xf_theta As Single, ByVal xf_X As Single, ByVal xf_Y As Single, ByVal xf_Side As Single) As Double
        If xf_theta <= 0 Then Return 0
        Return QuadrantSolidAngle(xf_theta, xf_X, xf_Y) + QuadrantSolidAngle(xf_theta, xf_Side - xf_X, xf_Y) +
               QuadrantSolidAngle(xf_theta, xf_X, xf_Side - xf_Y) + QuadrantSolidAngle(xf_theta, xf_Side - xf_X, xf_Side - xf_Y)
    End Function
End Class
