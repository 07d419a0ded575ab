Partial Public Class UK_UGITable

    ''' <summary>
    ''' Sets up the standard glare rooms and the luminaire array seen by the observer. One room set
    ''' per printed table row (widths and lengths from Init, in mounting heights H above the eye).
    ''' Luminaires sit one per H square, H above the eye; the observer is at the middle of one wall
    ''' looking along the room. For each luminaire it stores the intensity towards the eye and the
    ''' apparent luminous area (from the DataClass photometry, areas in m²), the distance in metres
    ''' (H = RoomHeight) and the position index, for both luminaire orientations.
    ''' </summary>
    Private Sub LuminaireData()
        ml_NumRoomSets = 0
        For l_Width As Integer = 0 To RoomWidths.Length - 1
            ml_NumRoomSets += RoomLengthCount(l_Width)
        Next
        ReDim ml_Width(CInt(ml_NumRoomSets - 1))
        ReDim ml_Length(CInt(ml_NumRoomSets - 1))
        Dim l_Set As Integer = 0
        For l_Width As Integer = 0 To RoomWidths.Length - 1
            For l_Length As Integer = 0 To RoomLengthCount(l_Width) - 1
                ml_Width(l_Set) = CLng(RoomWidths(l_Width))
                ml_Length(l_Set) = CLng(RoomLengths(l_Width, l_Length))
                l_Set += 1
            Next
        Next
        ml_Height = 1
        ml_NumLumsWide = CLng(ml_Width.Max)
        ml_NumLumsLong = CLng(ml_Length.Max)

        ReDim mudt_LumLocation(CInt(ml_NumLumsWide - 1), CInt(ml_NumLumsLong - 1))
        ReDim md_LumIntensity(CInt(ml_NumLumsWide - 1), CInt(ml_NumLumsLong - 1), NumLumOrients - 1)
        ReDim mf_LumArea(CInt(ml_NumLumsWide - 1), CInt(ml_NumLumsLong - 1), NumLumOrients - 1)
        ReDim mf_LumDistance(CInt(ml_NumLumsWide - 1), CInt(ml_NumLumsLong - 1))
        ReDim mf_PositionIndex(CInt(ml_NumLumsWide - 1), CInt(ml_NumLumsLong - 1))

        Dim f_LastHor As Single = DC.C.Horizontals(DC.C.HorizontalCount - 1)
        For l_Col As Integer = 0 To CInt(ml_NumLumsWide - 1)
            For l_Row As Integer = 0 To CInt(ml_NumLumsLong - 1)
                ' X across the room, Y along the line of sight, Z above the eye, all in H.
                Dim udt_Lum As type_3D = Assign3D(l_Col - ml_NumLumsWide / 2.0F + 0.5F, l_Row + 0.5F, 1)
                mudt_LumLocation(l_Col, l_Row) = udt_Lum
                mf_LumDistance(l_Col, l_Row) = CSng(Math.Sqrt(udt_Lum.X ^ 2 + udt_Lum.Y ^ 2 + udt_Lum.Z ^ 2) * RoomHeight)
                mf_PositionIndex(l_Col, l_Row) = CSng(PositionIndex(udt_Lum.X, udt_Lum.Y, udt_Lum.Z))
                ' Direction from the luminaire to the eye, with Z towards nadir.
                Dim f_HAngle As Single, f_VAngle As Single
                SourceAngles(Assign3D(-udt_Lum.X, -udt_Lum.Y, udt_Lum.Z), f_HAngle, f_VAngle)
                For l_Orient As Integer = 0 To NumLumOrients - 1
                    Dim f_H As Single = (f_HAngle + LumOrientation(l_Orient)) Mod 360
                    mf_LumArea(l_Col, l_Row, l_Orient) = DataOps.CalcApparentArea(f_H, f_VAngle) * 0.09290304F
                    If f_H > f_LastHor AndAlso f_H > 180 Then f_H = 360 - f_H
                    If f_H > f_LastHor Then f_H = 180 - f_H
                    md_LumIntensity(l_Col, l_Row, l_Orient) = DC.C.GetCAFromC(f_VAngle, f_H)
                Next
            Next
        Next
    End Sub
End Class
