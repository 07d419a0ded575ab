' Shared drawing and photometric helpers: default units, fonts and named colours for graphs, and
' angle conversion constants. Small functions cover interpolation, percentages, sign changes,
' angle conversion, title text, number formatting and thumbnail scaling. Being module members,
' they are shared program-wide; MyDeBug keeps growing with every call to Bug.
Imports System.Drawing
Imports System.Globalization

Module modGlobal

    Public IllumType As Enums.IlluminationTypes = Enums.IlluminationTypes.FootCandle
    Public DistType As Enums.DistanceTypes = Enums.DistanceTypes.Feet
    Public USEnglish As New CultureInfo("en-US")  '<-- USES CULTURE SHORT to call a culture of "US_English".
    ''' <summary>
    ''' Inside RoomEstimator, its own DistMult and DistTag fields take precedence over these
    ''' module-level ones of the same names.
    ''' </summary>
    Public DistMult As Single
    Public DistTag As String
    Public IsValidated As Boolean
    Public cLine As String
    Public gdTitleFont As New Font("Tahoma", 11, FontStyle.Bold, GraphicsUnit.Pixel)
    Public gdLegFont As New Font("Tahoma", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    Public gdTextFont As New Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Public gc_Red As Color = Color.Red
    Public gc_Blue As Color = Color.Blue
    Public gc_LightBlue As Color = Color.LightBlue
    Public gc_Orange As Color = Color.Orange
    Public gc_Purple As Color = Color.Purple
    Public gc_LightPurple As Color = Color.Violet
    Public gc_Green As Color = Color.Green
    Public gc_LightGreen As Color = Color.LightGreen
    Public gc_Turq As Color = Color.Turquoise
    Public gc_DarkGray As Color = Color.DarkGray
    Public gc_Gray As Color = Color.Gray
    Public gc_Black As Color = Color.Black
    Public gc_Yellow As Color = Color.Yellow
    Public gc_Gold As Color = Color.Gold
    Public gc_RedShade As Color = Color.Pink
    Public MyDeBug As String = ""
    Public Const DegSymb As String = "°"
    ''' <summary>
    ''' Minus one full turn in radians; Radian and gc_RtoD are degrees per radian, and DRadian and
    ''' DTR the inverse.
    ''' </summary>
    Public Const CircleEnd As Single = -6.2831855
    Public Const Radian As Single = 57.29578
    Public Const gc_RtoD As Single = 57.29578
    Public Const DRadian As Single = 0.017453292
    Public Const DTR As Single = 0.017453292 '1 degree=0.01745329 radians 
    Public Const htmlSpac As String = "&nbsp;"

    Public Function Assign2D(X As Single, Y As Single) As type_2D
        Assign2D.X = X
        Assign2D.Y = Y
    End Function

    Public Function Assign3D(X As Single, Y As Single, Z As Single) As type_3D
        Assign3D.X = X
        Assign3D.Y = Y
        Assign3D.Z = Z
    End Function

    ''' <summary>
    ''' Favours speed over smoothness: grid-fitted one-bit text without antialiasing and high-speed
    ''' compositing.
    ''' </summary>
    Public Sub SetDrawQuality(ByVal g As Graphics)
        g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
    End Sub

    ''' <summary>
    ''' An empty title yields the default, and "none" in any letter case yields an empty title.
    ''' Otherwise the case-sensitive replacements run in order, with "lumcat" taking the LAMPCAT
    ''' keyword; the default title goes in last, so earlier replacements never alter its text.
    ''' </summary>
    Public Function FormatTitle(ByRef userTitle As String, ByVal defTitle As String, ByVal dc As DataClass) As String
        Dim titleOut = ""
        If userTitle = "" Then
            titleOut = defTitle
        ElseIf userTitle.ToLower = "none" Then
            titleOut = ""
        Else
            'Replace Keywords
            titleOut = userTitle.Replace("lumcat", dc.KeyWords.LAMPCAT).Replace("test", dc.KeyWords.TEST).Replace("{title}", defTitle)
        End If

        Return titleOut
    End Function

    ''' <summary>
    ''' Starts with the requested decimals and grouping, then overrides small values. Below 9 with
    ''' no decimals asked it shows two, so 5.678 gives "5.68" and zero gives "0.00"; otherwise
    ''' values below 0.009, negatives included, show three.
    ''' </summary>
    Public Function ToPrettyNumber(ByRef MyNumber As Single, Optional ByRef NumofDigits As Integer = 0) As String
        If MyNumber = 0 Then
            ToPrettyNumber = 0
        Else
            ToPrettyNumber = FormatNumber(MyNumber, NumofDigits, TriState.True)
        End If

        If MyNumber < 9 AndAlso NumofDigits = 0 Then
            ToPrettyNumber = FormatNumber(MyNumber, 2, TriState.True)
        Else
            If MyNumber < 0.009 Then
                ToPrettyNumber = FormatNumber(MyNumber, 3, TriState.True)
            End If
        End If
    End Function

    ''' <summary>
    ''' Degrees, shifted by 90 so angle 0 points straight down on screen where Y grows downward:
    ''' distance 10 from (100, 100) gives (100, 110) at 0 and (90, 100) at 90.
    ''' </summary>
    Public Function PointFromCenter(ByVal realAngle As Single, DistFromCenter As Single, Center As Point) As Point
        realAngle += 90
        PointFromCenter.X = Center.X + (DistFromCenter * Math.Cos(realAngle * DRadian))
        PointFromCenter.Y = Center.Y + (DistFromCenter * Math.Sin(realAngle * DRadian))
    End Function

    ''' <summary>
    ''' Appends the three parts joined by "__" as one line of MyDeBug, which this module never
    ''' clears.
    ''' </summary>
    Public Sub Bug(Optional a As String = "", Optional b As String = "", Optional c As String = "")
        Dim s As String = a & "__" & b & "__" & c
        MyDeBug &= (s) & vbCrLf
    End Sub

    Public Function GetPercent(ByRef Num1 As Single, ByRef Num2 As Single) As Single
        On Error Resume Next
        Return (Num1 / Num2) * 100
    End Function

    Public Function CalcAngleInterval(ByRef Ang1 As Single, ByRef Ang2 As Single) As Single
        Dim MyVal As Single
        If Ang1 > Ang2 Then
            MyVal = (Ang1 - Ang2)
        Else
            MyVal = (Ang2 - Ang1)
        End If
        CalcAngleInterval = MyVal
    End Function

    ''' <summary>
    ''' Linear interpolation from v1 toward v2 by the fraction Perc in either direction: 10 to 20 at
    ''' 0.25 gives 12.5, and 20 to 10 at 0.25 gives 17.5.
    ''' </summary>
    Public Function GetRatio(ByRef v1 As Single, ByRef v2 As Single, ByRef Perc As Single) As Single
        If v1 = v2 Then
            GetRatio = v1
        ElseIf v1 > v2 Then
            GetRatio = (v1 - v2) * Perc
            GetRatio = v1 - GetRatio
        Else
            GetRatio = (v2 - v1) * Perc
            GetRatio = v1 + GetRatio
        End If
    End Function
    Public Function GetHalfRatio(ByRef v1 As Single, ByRef v2 As Single) As Single
        If v1 = v2 Then
            Return v1
        End If
        Return (v1 + v2) / 2
    End Function
    ''' <summary>
    ''' Fraction of the way MyValue lies between the bounds, measured from the smaller one: 15
    ''' between 10 and 20 gives 0.5 in either order. Equal bounds return 1 instead of dividing by
    ''' zero.
    ''' </summary>
    Public Function GetPercMult(ByRef MyValue As Single, ByRef LowValue As Single, ByRef HighValue As Single) As Single
        If HighValue = LowValue Then
            GetPercMult = 1
        ElseIf HighValue > LowValue Then
            GetPercMult = (MyValue - LowValue) / (HighValue - LowValue)

        Else
            GetPercMult = (MyValue - HighValue) / (LowValue - HighValue)
        End If
    End Function

    Public Sub AddDataCol(ByRef t As Short)
    End Sub


    Public Sub AddDataRow(ByRef t As Short)
    End Sub

    Public Sub jDebug(ByRef r As Integer, ByRef c As Integer, ByRef v As Single, Optional ByRef cl As Integer = 0)
    End Sub

    ''' <summary>
    ''' Positive values are negated by prefixing "-" to their text and converting back to Single;
    ''' zero and negatives return unchanged.
    ''' </summary>
    Public Function MakeNeg(ByRef v As Single) As Single
        Dim jv As String
        If v > 0 Then
            jv = "-" & v
        Else
            jv = v
        End If
        Return jv
    End Function

    ''' <summary>
    ''' Subtracting twice a negative value flips its sign: -3 - (-6) = 3.
    ''' </summary>
    Public Function MakePositive(ByRef jValue As Single) As Single
        If jValue < 0 Then
            MakePositive = jValue - (jValue * 2)
        Else
            MakePositive = jValue
        End If
    End Function

    ''' <summary>
    ''' Same interpolation as GetRatio.
    ''' </summary>
    Public Function GetRatio_03(ByRef v1 As Single, ByRef v2 As Single, ByRef Perc As Single) As Single
        If v1 = v2 Then
            GetRatio_03 = v1
        ElseIf v1 > v2 Then
            GetRatio_03 = (v1 - v2) * Perc
            GetRatio_03 = v1 - GetRatio_03

        Else
            GetRatio_03 = (v2 - v1) * Perc
            GetRatio_03 = v1 + GetRatio_03
        End If
    End Function

    ''' <summary>
    ''' Folds angles above 90 to 180 minus the angle, builds a unit vector and reads two angles back
    ''' in degrees. l is written only when x is above zero and y at or below zero; otherwise the
    ''' caller's value stays. Vc spans 0 to 180 by the sign of z, mirrored if either input was
    ''' folded. v 30 and h 90 give y -0.5, x about 0.866 and z 0, so l is about 30 and Vc is 90.
    ''' </summary>
    Public Sub GetCCoordsFromB(ByVal v As Single, ByVal h As Single, ByRef Vc As Single, ByRef l As Single)

        Dim X, y, z, jz As Single
        Dim HignoreZ, vIgnorez As Boolean
        If h > 90 Then
            h = 180 - h
            HignoreZ = True
        End If

        If v > 90 Then
            v = 180 - v
            vIgnorez = True
        End If

        h = h - (h * 2)
        v = v - (v * 2)

        v = -90 - v

        jz = -90 - v 'Make h elevation this for single or vert sum calcs

        h = -90 - h

        y = Math.Sin(jz / Radian)

        X = Math.Cos(jz / Radian) * Math.Cos(h / Radian)
        z = Math.Cos(jz / Radian) * Math.Sin(h / Radian)
        If y < 0 And X > 0 Then 'MAKE X Y+
            l = Math.Abs(y) / X
            l = (Math.Atan(l)) * Radian

        ElseIf y = 0 And X > 0 Then 'h=0
            l = 0

        End If

        If z < 0 Then
            Vc = Math.Pow((y ^ 2 + X ^ 2), 0.5)
            Vc = Math.Abs(Vc / z)
            Vc = Math.Atan(Vc) * Radian

        ElseIf z > 0 Then
            Vc = -(Math.Pow((y ^ 2 + X ^ 2), 0.5))
            Vc = Math.Abs(Vc / z)
            Vc = (180 - Math.Atan(Vc) * Radian)
        Else
            Vc = 90
        End If

        If HignoreZ Or vIgnorez Then
            Vc = 180 - Vc
        End If

    End Sub


    ''' <summary>
    ''' Wide images are fitted to width w and others, squares included, to height h, the other side
    ''' scaled up or down to keep the ratio: 400 by 200 with w 100 gives 100 by 50. An image with a
    ''' zero side is returned as given.
    ''' </summary>
    Public Function CreateThumbNailKeepRatio(ByVal inputImage As Image, ByVal w As Single, ByVal h As Single) As Image
        Dim iThumbHeight As Single
        Dim iThumbWidth As Single
        Dim ji As Image
        ji = inputImage

        If ji.Width > ji.Height Then

            iThumbWidth = w
            If ji.Width > iThumbWidth Then
                iThumbHeight = (ji.Height * (iThumbWidth / ji.Width))
            ElseIf ji.Width >= w Then
                iThumbHeight = ji.Height * (ji.Width / iThumbWidth)
            Else
                iThumbHeight = (ji.Height * (iThumbWidth / ji.Width))
            End If
        Else
            iThumbHeight = h
            If ji.Height > iThumbHeight Then
                iThumbWidth = (ji.Width * (iThumbHeight / ji.Height))
            ElseIf ji.Height >= h Then
                iThumbWidth = ji.Width * (ji.Height / iThumbHeight)
            Else
                iThumbWidth = (ji.Width * (iThumbHeight / ji.Height))
            End If
        End If

        'make the new image from the original bitmap
        If ji.Height > 0 And ji.Width > 0 Then
            ji = ji.GetThumbnailImage(CInt(iThumbWidth), CInt(iThumbHeight), Nothing, IntPtr.Zero)
        Else
            ji = inputImage
        End If
        Return ji

    End Function


    Public Enum drawTypes
        StraightLines
        CurvedLines
    End Enum


    Public Structure type_2D
        Dim X As Single
        Dim Y As Single
    End Structure

    Public Structure type_3D
        Dim X As Single
        Dim Y As Single
        Dim Z As Single
    End Structure

End Module
