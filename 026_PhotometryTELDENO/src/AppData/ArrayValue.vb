Imports System.Runtime.CompilerServices

Namespace AppData
    ''' <summary>
    ''' Value(index) reads one element of an angle set or candela grid (used by clsSimplePolarPlot).
    ''' </summary>
    Friend Module ArrayValue
        <Extension()>
        Public Function Value(ByVal values() As Single, ByVal index As Integer) As Single
            Return values(index)
        End Function

        <Extension()>
        Public Function Value(ByVal values(,) As Single, ByVal vertIndex As Integer, ByVal horIndex As Integer) As Single
            Return values(vertIndex, horIndex)
        End Function
    End Module
End Namespace
