''' <summary>
''' Holds background image file names and the loaded images.
''' </summary>
Public Class IllustrationGraphicResources

    Public bgImageFilesNames As List(Of String)
    Public bgImages As List(Of Drawing.Image)

End Class
