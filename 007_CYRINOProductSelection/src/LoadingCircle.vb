''' <summary>
''' The suite's spinner (CYRINO.Controls.LoadingCircle) under this library's namespace, where the
''' download dialog's designer and LoadingCircleToolStripMenuItem name it.
''' </summary>
Public Class LoadingCircle
    Inherits CYRINO.Controls.LoadingCircle
End Class
