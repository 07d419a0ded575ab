''' <summary>
''' Units of the project (the values of ProjectProperties.UOMs): imperial is English.
''' </summary>
Public Enum eUnitType
    Imperial = 0
    Metric = 1
End Enum

Namespace Global.CYRINO.VisualObjects
    ''' <summary>
    ''' Units of the project (the values of ProjectProperties.UOMs): imperial is English.
    ''' </summary>
    Public Enum eUnitOfMeasure
        Imperial = 0
        Metric = 1
    End Enum
End Namespace
