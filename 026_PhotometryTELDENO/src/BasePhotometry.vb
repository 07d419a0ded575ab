''' <summary>
''' Angle sets and candela grid shared by the B, C and OWL photometry classes. Candelas is indexed
''' (vertical, horizontal).
''' </summary>
Public MustInherit Class BasePhotometry
    Public Horizontals() As Single = New Single(0) {}
    Public Verticals() As Single = New Single(0) {}
    Public Candelas(,) As Single = New Single(0, 0) {}
    Public HorizontalCount As Integer
    Public VerticalCount As Integer
End Class
