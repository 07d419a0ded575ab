''' <summary>
''' Builds axis scales for charts. GetEvenScale adjusts a maximum value and picks a step count and
''' step size that divide it evenly where it can. GetEvenScale_KeepValue keeps the value unchanged,
''' with six steps and a step size of zero. The unit of measure on the shared DataClass decides
''' whether small values are cut to whole numbers. Neither function sets min, so it stays 0.
''' </summary>
Public Class ChartScales
    Private dc As DataClass

    Public Structure ScaleType
        Public Max As Single
        Public min As Single
        Public OneIncrement As Single
        Public Increments As Integer
    End Structure

    Public Sub New(ByVal myDC As DataClass)
        dc = myDC
    End Sub

    Public Function GetEvenScale(ByVal val As Single) As ScaleType
        ' Return X,Y, and increments

        Dim onestep As Single = -1
        Dim numOfSteps As Integer = 6

        If val <= 1000 Then
            If val <= 100 Then
                If val > 20 Then
                    ' MakeEven takes an Integer, so val is first rounded to a whole number and
                    ' then raised by one if odd: 45.3 becomes 45, then 46.
                    val = Me.MakeEven(val)
                ElseIf val > 1 Then
                    If dc.UOM = Enums.DistanceTypes.Feet Then
                        val = CInt(val)
                    End If
                ElseIf val < 1 Then
                    ' Values below 1 keep one decimal and get six steps: 0.47 becomes 0.5, with a
                    ' step of about 0.083.
                    val = Math.Round(val, 1)
                    onestep = val / numOfSteps
                End If
            End If
        End If

        If val > 3 And val < 13 Then
            onestep = 1
            numOfSteps = CInt(val)
        End If

        Dim arr() As Integer = {5, 6, 7, 8, 9, 11, 13}

        For l As Integer = 0 To arr.Length - 1
            ' The first divisor in arr that gives a whole step wins and overrides the one-unit
            ' steps chosen above. For example, 10 gives 5 steps of 2, 12 gives 6 steps of 2, and 7
            ' gives 7 steps of 1.
            If val / arr(l) Mod 1 = 0 Then
                numOfSteps = arr(l)
                onestep = val / arr(l)
                Exit For
            End If
        Next

        ' With no even divisor, the step is val / numOfSteps and may be fractional: 1003 gives 6
        ' steps of 167.17.
        If onestep = -1 Then
            onestep = val / numOfSteps
        End If

        Return New ScaleType() With
            {
            .Max = val,
            .Increments = numOfSteps,
            .OneIncrement = onestep
            }
    End Function

    Public Function GetEvenScale_KeepValue(ByVal val As Single) As ScaleType
        ' Return X,Y, and increments

        Dim onestep As Integer = 0
        Dim numOfSteps As Integer = 6

        Return New ScaleType() With
            {
            .Max = val,
            .Increments = numOfSteps,
            .OneIncrement = onestep
            }
    End Function

    Public Function RoundUp(ByVal num As Integer, ByVal multiple As Integer) As Single

        Dim Addition As Integer = multiple / Math.Abs(multiple) 'determine if negative or positive

        ' Rounds num up to the next multiple, with Addition as the sign of multiple: RoundUp(23,
        ' 5) is (23 + 4) \ 5 * 5 = 25.
        Return (num + (multiple - Addition)) \ multiple * multiple

    End Function

    Public Function MakeEven(ByVal num As Integer) As Single
        Dim retval As Single = num
        If num Mod 2 <> 0 Then retval = num + 1
        Return retval
    End Function
End Class
