' Converts a point's X, Y, Z offsets into degrees: vertical and horizontal angles after rotating
' by TiltAngle about the X axis, an angle from vertical, and straight-line distance.
Imports System.Math

Class clsTilt
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public TiltAngle As Single

    Dim y2 As Single
    Dim x2 As Single
    Dim z2 As Single
    Dim V As Single

    Const Radian As Single = 180 / PI
    Dim i As Single
    Dim a As Single


    Public Function GetVerticalAngle() As Single
        x2 = X
        y2 = Y * Cos(TiltAngle / Radian) + Z * Sin(TiltAngle / Radian)
        z2 = -Y * Sin(TiltAngle / Radian) + Z * Cos(TiltAngle / Radian)
        V = Atan(y2 / -z2) * Radian
        GetVerticalAngle = V

    End Function

    ''' <summary>
    ''' Uses the y2 and x2 stored by GetVerticalAngle, so call that first with the same inputs.
    ''' </summary>
    Public Function GetHorizontalAngle() As Single
        GetHorizontalAngle = Atan(y2 / x2) * Radian
    End Function

    Public Function GetIncedentAngle() As Single
        GetIncedentAngle = 90.0! - Atan(Z / Sqrt(X ^ 2 + Y ^ 2)) * Radian
    End Function

    Public Function GetPointLength() As Single
        Dim ai As Single = Sqrt(X ^ 2 + Y ^ 2)
        Dim a34 As Single = Sqrt(ai ^ 2 + Z ^ 2)
        GetPointLength = a34
    End Function

End Class
