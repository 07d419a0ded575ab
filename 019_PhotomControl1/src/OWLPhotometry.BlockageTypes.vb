' Selects which lumen figure GetBlockage returns: measured, upper or lower.
Partial Public Class OWLPhotometry
    Public Enum BlockageTypes As Integer
        AsTested
        Upper
        Lower
    End Enum

End Class
