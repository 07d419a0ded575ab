' Turns a maximum data value into a chart axis: a top value, a number of steps and the size of one
' step. GetEvenScale first tidies the value by magnitude and then looks for a step count that
' divides it exactly. The DataClass from the constructor supplies only the unit setting.
Option Strict Off
Option Explicit On 

Public Class ChartScales
    Dim dc As DataClass
    Sub New(ByVal myDC As DataClass)
        dc = myDC
    End Sub
    ''' <summary>
    ''' Max is the axis top, Increments the step count and OneIncrement one step; Max equals their
    ''' product whenever a candidate divides evenly.
    ''' </summary>
    Structure ScaleType
        Dim Max As Single
        Dim min As Single
        Dim OneIncrement As Single
        Dim Increments As Integer
    End Structure

    Function GetEvenScale(ByVal val As Single) As ScaleType

        '= Search for increment value
        Dim myOne As Single = -1 '.11
        Dim myInc As Integer = 6 '.02

        If val > 1000 Then
        ElseIf val > 100 Then
        ElseIf val > 20 Then
            val = MakeEven(val) '.03
        ElseIf val > 1 Then
            If dc.UOM = Enums.DistanceTypes.Feet Then
                val = CInt(val) '.04
            End If
        ElseIf val < 1 Then

            val = Math.Round(val, 1)
            myOne = Math.Round(val / myInc, 1) '.02

        End If

        ' The value becomes the step count with steps of 1 unless the loop below finds a divisor:
        ' 4 keeps 4 steps of 1, but 10 becomes 5 steps of 2.
        If val > 3 And val < 13 Then
            myOne = 1
            myInc = val
        End If
        ' The first exact divisor wins: 26 (25 after MakeEven) fails 5 through 11 and gives 13
        ' steps of 2, while 120 stops at 5 steps of 24.
        Dim myIncs() As Integer = {5, 6, 7, 8, 9, 11, 13}
        For q As Integer = 0 To myIncs.Length - 1
            If val / myIncs(q) Mod 1 = 0 Then
                myInc = myIncs(q)
                myOne = val / myIncs(q)
                Exit For
            End If
        Next

        ' If no candidate divided evenly, 6 steps are kept. The step is the value divided by 6,
        ' so it may be fractional.
        If myOne = -1 Then myOne = val / myInc
        Dim mySc As New ScaleType
        With mySc
            .Max = val
            .Increments = myInc
            .OneIncrement = myOne
        End With
        Return mySc
    End Function
    Function GetEvenScale_KeepValue(ByVal val As Single) As ScaleType

        '= Search for increment value
        Dim myOne As Integer = 0 '.11
        Dim myInc As Integer = 6 '.02

        Dim mySc As New ScaleType
        With mySc
            .Max = val
            .Increments = myInc
            .OneIncrement = myOne
        End With
        Return mySc
    End Function
    ''' <summary>
    ''' For positive values this rounds num up to a multiple: 23 with 5 gives (23+5-1)\5*5 = 25, and
    ''' 25 stays 25. multiple must not be zero.
    ''' </summary>
    Function RoundUp(ByVal num As Integer, ByVal multiple As Integer) As Single

        Dim Numsign As Integer = multiple / Math.Abs(multiple)
        Dim RoundedNumber As Single = ((num + multiple - Numsign) \ multiple) * multiple
        Return RoundedNumber
    End Function
    ''' <summary>
    ''' Odd values go up by one, so 25 becomes 26 and 26 is unchanged.
    ''' </summary>
    Function MakeEven(ByVal num As Integer) As Single
        Dim myNum As Single = num
        If num Mod 2 = 0 Then
            '.03
        Else
            myNum = num + 1
        End If
        Return myNum
    End Function
End Class
