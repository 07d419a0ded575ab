Namespace Global.LT.Controls
    ''' <summary>
    ''' CYRINO.Controls.ProgressManager under the library's older namespace, for files that still
    ''' import LT.Controls (TelsaTra's and NormeVio's InterOpManager and browse dialog).
    ''' </summary>
    Public Class ProgressManager
        Inherits Global.CYRINO.Controls.ProgressManager
    End Class
End Namespace
