''' <summary>
''' Holds one photometric data set, with horizontal and vertical angle arrays, a two-dimensional
''' candela grid, luminaire dimensions, lumen flux, and lamp, quadrant and symmetry fields.
''' </summary>
Friend Structure EulumdatData
    Dim Horizontals() As Single
    Dim Verticals() As Single
    Dim Candelas(,) As Single

    Dim Identifier As String
    Dim Length As Single
    Dim Width As Single
    Dim Height As Single
    Dim LumenFlux As Single
    Dim LampPosition As String
    Dim Quadrants() As Integer
    Dim NumOfLamps As Byte
    Dim ColorCode As Byte
    Dim SymmetryBool As Integer
    Dim nC As Integer
    Dim nG As Integer
    Dim LampOrLuminairePosition As List(Of Integer)
End Structure
