' Holds program-wide state and small helpers for the drawing and photometry code: unit multipliers
' and tags, unit label strings, Tahoma fonts sized in pixels, a colour palette, angle constants
' and a debug text buffer. The helpers are independent functions for interpolation, percentages,
' sign changes, number formatting, polar-to-screen points, an angle conversion and
' aspect-preserving thumbnails; none of them reads the module's unit fields. Inside RoomEstimator,
' that class's own same-named unit fields take precedence over these module fields, so the two
' sets are separate.
Option Explicit On
Imports System.Drawing
Module modGlobal
    Public Enum drawTypes
        StraightLines
        CurvedLines
    End Enum
    ''' <summary>
    ''' A fixed en-US culture object, independent of the current thread culture.
    ''' </summary>
    Public USEnglish As New System.Globalization.CultureInfo("en-US")
    Public IllumType As Enums.IlluminationTypes = Enums.IlluminationTypes.FootCandle
    Public IllumMult As Single
    Public IllumMultOpp As Single
    Public IllumTag As String
    Public DistType As Enums.DistanceTypes = Enums.DistanceTypes.Feet
    Public DistMult As Single
    Public DistMultOpp As Single
    Public DistTag As String
    Public CandelaText As String = "Candela"
    Public CandelaAbbrev As String = "Cd"
    Public LumenText As String = "Lumen"
    Public LumenText2 As String = "Lumens"
    Public LumenAbbrev As String = "lm"
    ''' <summary>
    ''' Sizes are given in pixels, so the text keeps the same pixel height regardless of the target
    ''' device's DPI.
    ''' </summary>
    Public gdTitleFont As New Font("Tahoma", 11, FontStyle.Bold, GraphicsUnit.Pixel)
    Public gdLegFont As New Font("Tahoma", 11, FontStyle.Regular, GraphicsUnit.Pixel)
    Public gdTextFont As New Font("Tahoma", 10, FontStyle.Regular, GraphicsUnit.Pixel)
    Public Const DegSymb As String = "°"
    ''' <summary>
    ''' CircleEnd is -2π. Radian is degrees per radian (180/π), and DRadian and DTR are both radians
    ''' per degree (π/180).
    ''' </summary>
    Public Const CircleEnd As Single = -6.2831855 : Public Const Radian As Single = 57.29578 : Public Const DRadian As Single = 0.017453292 : Public Const DTR As Single = 0.017453292
    ''' <summary>
    ''' HTML non-breaking space entity.
    ''' </summary>
    Public Const htmlSpac As String = "&nbsp;"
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
    ''' <summary>
    ''' Accumulates the lines written by Bug; nothing in this module clears it.
    ''' </summary>
    Public MyDeBug As String = ""
    Public IsValidated As Boolean
    Public cLine As String
    Public Structure type_2D
        Public X As Single
        Public Y As Single
    End Structure 'type_2D
    Public Structure type_3D
        Public X As Single
        Public Y As Single
        Public Z As Single
    End Structure 'type_3D
    Public Function Assign2D(ByVal X As Single, ByVal Y As Single) As type_2D
        Assign2D.X = X : Assign2D.Y = Y
    End Function 'Assign2D
    Public Function Assign3D(ByVal X As Single, ByVal Y As Single, ByVal Z As Single) As type_3D
        Assign3D.X = X : Assign3D.Y = Y : Assign3D.Z = Z
    End Function 'Assign3D
    ''' <summary>
    ''' Favours speed over appearance, using single-bit grid-fitted text without antialiasing and
    ''' high-speed compositing.
    ''' </summary>
    Public Sub SetDrawQuality(ByVal g As Graphics)
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
        g.CompositingQuality = Drawing2D.CompositingQuality.HighSpeed
    End Sub 'SetDrawQuality
    ''' <summary>
    ''' Formats with thousands grouping in the current culture, then overrides small values. Below 9
    ''' with zero digits gives two decimals (5.5 becomes "5.50"); otherwise, below 0.009 gives
    ''' three. Zero also passes these tests, so it ends as "0.00" or "0.000", and every negative
    ''' number is caught by one branch or the other.
    ''' </summary>
    Public Function ToPrettyNumber(ByRef MyNumber As Single, ByRef NumofDigits As Integer) As String
        If MyNumber = 0 Then
            ToPrettyNumber = CType(0, String)
        Else
            ToPrettyNumber = FormatNumber(MyNumber, NumofDigits, TriState.True)
        End If
        If MyNumber < 9.0 AndAlso NumofDigits = 0 Then
            ToPrettyNumber = FormatNumber(MyNumber, 2, TriState.True)
        ElseIf MyNumber < 0.009 Then
            ToPrettyNumber = FormatNumber(MyNumber, 3, TriState.True)
        End If
    End Function 'ToPrettyNumber
    ''' <summary>
    ''' Angle 0 points along +Y, which is downward on screen: after 90° is added, cos gives X and
    ''' sin gives Y. Example: angle 0, distance 10 and centre (50,50) give (50,60), and angle 90
    ''' gives (40,50). Coordinates are converted to Integer.
    ''' </summary>
    Public Function PointFromCenter(ByVal realAngle As Single, ByVal DistFromCenter As Single, ByVal Center As Point) As Point
        realAngle = 90.0 + realAngle
        PointFromCenter.X = CType(Center.X + DistFromCenter * System.Math.Cos(realAngle * DTR), Integer)
        PointFromCenter.Y = CType(Center.Y + DistFromCenter * System.Math.Sin(realAngle * DTR), Integer)
    End Function 'PointFromCenter
    ''' <summary>
    ''' Appends a, b and c, joined by double underscores and followed by CR LF, to MyDeBug.
    ''' </summary>
    Public Sub Bug(Optional ByVal a As String = "", Optional ByVal b As String = "", Optional ByVal c As String = "")
        Dim ts As String = a & "__" & b & "__" & c
        MyDeBug &= ts & vbCrLf
    End Sub
    ''' <summary>
    ''' Num1 as a percentage of Num2, so 1 and 4 give 25. A zero Num2 yields infinity or NaN from
    ''' floating division rather than an error.
    ''' </summary>
    Public Function GetPercent(ByRef Num1 As Single, ByRef Num2 As Single) As Single
        On Error Resume Next
        Return (Num1 / Num2) * 100.0
    End Function 'GetPercent
    ''' <summary>
    ''' Absolute difference with no wrap-around, so 350 and 10 give 340, not 20.
    ''' </summary>
    Public Function CalcAngleInterval(ByRef Ang1 As Single, ByRef Ang2 As Single) As Single
        If Ang1 > Ang2 Then CalcAngleInterval = Ang1 - Ang2 Else CalcAngleInterval = Ang2 - Ang1
    End Function 'CalcAngleInterval
    ''' <summary>
    ''' Linear interpolation from v1 toward v2 by the fraction Perc; both branches equal v1 + (v2 -
    ''' v1) * Perc. Example: 10, 20, 0.25 gives 12.5, and 20, 10, 0.25 gives 17.5.
    ''' </summary>
    Public Function GetRatio(ByRef v1 As Single, ByRef v2 As Single, ByRef Perc As Single) As Single
        If v1 = v2 Then
            GetRatio = v1
        ElseIf v1 > v2 Then
            GetRatio = (v1 - v2) * Perc : GetRatio = v1 - GetRatio
        Else
            GetRatio = (v2 - v1) * Perc : GetRatio = v1 + GetRatio
        End If
    End Function 'GetRatio
    Public Function GetHalfRatio(ByRef v1 As Single, ByRef v2 As Single) As Single
        If v1 = v2 Then Return v1
        Return (v1 + v2) / 2.0
    End Function 'GetHalfRatio
    ''' <summary>
    ''' Gives where MyValue lies between the bounds as a fraction, measured from the smaller bound.
    ''' Low 0, high 10, value 2.5 gives 0.25, and low 10, high 0 also gives 0.25. Equal bounds
    ''' return 1 instead of dividing by zero.
    ''' </summary>
    Public Function GetPercMult(ByRef MyValue As Single, ByRef LowValue As Single, ByRef HighValue As Single) As Single
        If HighValue = LowValue Then
            GetPercMult = 1.0
        ElseIf HighValue > LowValue Then
            GetPercMult = (MyValue - LowValue) / (HighValue - LowValue)
        Else
            GetPercMult = (MyValue - HighValue) / (LowValue - HighValue)
        End If
    End Function 'GetPercMult
    Public Sub AddDataCol(ByRef t As Short)
    End Sub 'AddDataCol
    Public Sub AddDataRow(ByRef t As Short)
    End Sub 'AddDataRow
    Public Sub jDebug(ByRef r As Integer, ByRef c As Integer, ByRef v As Single, Optional ByRef cl As Integer = 0)
    End Sub 'jDebug
    ''' <summary>
    ''' Prefixes "-" to the string form of a positive value and parses it back. Zero and negatives
    ''' are returned unchanged, so the result is never positive.
    ''' </summary>
    Public Function MakeNeg(ByRef v As Single) As Single
        Dim ts As String
        If v > 0.0 Then ts = "-" & v Else ts = CStr(v)
        MakeNeg = CDbl(ts)
    End Function 'MakeNeg
    ''' <summary>
    ''' jValue - 2*jValue equals -jValue, so this returns the absolute value.
    ''' </summary>
    Public Function MakePositive(ByRef jValue As Single) As Single
        If jValue < 0.0 Then Return jValue - (jValue * 2) Else Return jValue
    End Function 'MakePositive
    ''' <summary>
    ''' Same interpolation as GetRatio, with an early return when the two ends are equal.
    ''' </summary>
    Public Function GetRatio_03(ByRef v1 As Single, ByRef v2 As Single, ByRef Perc As Single) As Single
        If v1 = v2 Then Return v1
        If v1 > v2 Then
            GetRatio_03 = (v1 - v2) * Perc : GetRatio_03 = v1 - GetRatio_03
        Else
            GetRatio_03 = (v2 - v1) * Perc : GetRatio_03 = v1 + GetRatio_03
        End If
    End Function 'GetRatio_03
    ''' <summary>
    ''' Converts an angle pair (v, h) into Vc and l, both in degrees. Angles above 90 are folded to
    ''' 180 minus themselves, and Vc is mirrored back at the end. After the sign flips, zp = -v and
    ''' xy = h - 90, so the unit vector is z = -sin v, x = cos v sin h, y = -cos v cos h. l is
    ''' assigned only when x &gt; 0 and z &lt;= 0; otherwise the caller's value is left as passed.
    ''' </summary>
    Public Sub GetCCoordsFromB(ByVal v As Single, ByVal h As Single, ByRef Vc As Single, ByRef l As Single)
        Dim x As Single, y As Single, z As Single, xy As Single, zp As Single, b As Boolean = False, c As Boolean = False
        If h > 90 Then b = True : h = 180 - h
        If v > 90 Then c = True : v = 180 - v
        h = -h
        v = -v
        v = -90 - v
        zp = -90 - v
        xy = -90 - h
        z = CType(Math.Sin(zp / Radian), Single)
        x = CType(Math.Cos(zp / Radian) * Math.Cos(xy / Radian), Single)
        y = CType(Math.Cos(zp / Radian) * Math.Sin(xy / Radian), Single)
        ' Example: v 30 and h 45 give z -0.5, x 0.612 and y -0.612, so l = atan(0.5/0.612) ≈ 39.2
        ' and Vc = atan(0.791/0.612) ≈ 52.2.
        If z < 0 And x > 0 Then
            l = Math.Abs(z) / x
            l = CType(Math.Atan(l) * Radian, Single)
        ElseIf z = 0 And x > 0 Then
            l = 0
        End If
        ' A negative y gives a Vc below 90, a positive y gives 180 minus the angle, and a y of
        ' exactly zero gives 90.
        If y < 0 Then
            Vc = CType(((z ^ 2) + (x ^ 2)) ^ 0.5, Single)
            Vc = Math.Abs(Vc / y)
            Vc = CType(Math.Atan(Vc) * Radian, Single)
        ElseIf y > 0 Then
            Vc = CType(-(((z ^ 2) + (x ^ 2)) ^ 0.5), Single)
            Vc = Math.Abs(Vc / y)
            Vc = CType(180 - Math.Atan(Vc) * Radian, Single)
        Else
            Vc = 90
        End If
        If b Or c Then Vc = 180 - Vc
    End Sub
    ''' <summary>
    ''' Landscape images take width w with a scaled height; portrait and square images take height h
    ''' with a scaled width. Example: 800x600 with w 100 gives 100x75. An image smaller than the box
    ''' is scaled up to w or h.
    ''' </summary>
    Public Function CreateThumbNailKeepRatio(ByVal inputImage As Image, ByVal w As Single, ByVal h As Single) As Image
        Dim myImage As Image = inputImage, TNW As Single, TNH As Single
        If myImage.Width > myImage.Height Then
            TNW = w
            If myImage.Width > TNW Then
                TNH = myImage.Height * (TNW / myImage.Width)
                Debug.WriteLine("0")
            Else
                Debug.WriteLine("1")
                Debug.WriteLine("w: " & w)
                Debug.WriteLine("h: " & h)
                If myImage.Width >= w Then
                    TNH = myImage.Height * (myImage.Width / TNW)
                Else
                    TNH = myImage.Height * (TNW / myImage.Width)
                End If
            End If
        Else
            TNH = h
            If myImage.Height > h Then
                Debug.WriteLine("2")
                TNW = myImage.Width * (TNH / myImage.Height)
            Else
                Debug.WriteLine("3")
                If myImage.Height >= h Then
                    TNW = myImage.Width * (myImage.Height / TNH)
                Else
                    TNW = myImage.Width * (TNH / myImage.Height)
                End If
            End If
        End If
        ' A zero-width or zero-height image is returned as it is. GetThumbnailImage receives no
        ' abort callback and a zero callback-data pointer.
        If myImage.Height > 0 And myImage.Width > 0 Then
            CreateThumbNailKeepRatio = inputImage.GetThumbnailImage(CType(TNW, Integer), CType(TNH, Integer), Nothing, Nothing)
        Else
            CreateThumbNailKeepRatio = inputImage
        End If
    End Function 'CreateThumbNailKeepRatio
End Module
