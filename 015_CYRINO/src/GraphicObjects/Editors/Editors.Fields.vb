Namespace GraphicObjects.Editors
    Partial Public Class ImageGraphicEditor
        Protected m_Image As ImageGraphic
    End Class
    Partial Public Class LineCalloutEditor
        Protected m_Callout As LineCalloutGraphic
    End Class
    Partial Public Class TableGraphicEditor
        ''' <summary>
        ''' Typed as GraphicObject, so members specific to a table need a cast.
        ''' </summary>
        Protected m_Table As GraphicObject
    End Class
End Namespace
