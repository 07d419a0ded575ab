Namespace GraphicObjects
    <Serializable()> Partial Public Class ImageGraphic
        ''' <summary>The cropped part of Image, drawn in its place while a crop is set.</summary>
        Public CropImage As Image
        ''' <summary>Real width of the image in inches, from the "Set Actual Scale" dialog.</summary>
        Public actualSizeInInches As Single
        ''' <summary>Scale-to value in use, and the same value as set before zooming.</summary>
        Friend m_ScaleTo As Single
        Protected m_ScaleToNoZoom As Single
    End Class
End Namespace
