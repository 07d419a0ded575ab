' Holds one cut-section entry as public fields: an object ID, an area rectangle, a title, and
' vertical and horizontal angles.
Imports System.Drawing

Namespace GraphicObjects

  Public Class CutSectionChild
    Public ObjectID As Integer
    Public AreaRect As Rectangle
    Public Title As String
    Public VertAngle As Single
    Public HorAngle As Single

  End Class

End Namespace
