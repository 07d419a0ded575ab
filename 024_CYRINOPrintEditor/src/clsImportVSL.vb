''' <summary>
''' Class exposing OpenVSLPrintData, which takes a file name and returns a Boolean.
''' </summary>
Public Class clsImportVSL

    Public Function OpenVSLPrintData(Filename As String) As Boolean

    End Function

End Class
