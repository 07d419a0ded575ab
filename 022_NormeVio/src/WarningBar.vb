''' <summary>
''' Declares a public class with no members or behavior.
''' </summary>
Public Class WarningBar

End Class
