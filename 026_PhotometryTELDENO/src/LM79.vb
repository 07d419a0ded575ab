' Gives callers images of a spectral flux curve or a chromaticity plot, passing session settings
' to each chart class. A spectral drawing error is rethrown as a new generic exception, while the
' chromaticity draw runs before its Try, so its exceptions propagate unchanged.
Imports System.Drawing
Public Class LM79
    Public Function MakeSpectralFlufGraphToImage(wl() As Integer, flux() As Single,
                       MyTitle As String, PlotWidth As Integer, ss As SessionSettings) As Image
        Dim SpectralFlux As New clsSpectralFluxGraph(ss)
        Dim MyChroma As Image
        Try
            MyChroma = SpectralFlux.DrawPlot(wl, flux, MyTitle, PlotWidth)
            Return MyChroma
        Catch ex As Exception
            ' The message comes from Err.Description, the caught error's text.
            Throw New Exception("Error saving output, " & Err.Description)
        Finally
            SpectralFlux = Nothing
        End Try
    End Function
    Public Function MakeChromacityPlotToImage(CCT As Single, MyTitle As String, PlotWidth As Integer, ss As SessionSettings) As Image

        Dim MyChromaP As New clsChromacityPlot(ss)
        Dim MyChroma As Image = MyChromaP.DrawPlot(CCT, MyTitle, PlotWidth)
        Try
            Return MyChroma
        Catch ex As Exception
            Throw New Exception("Error saving output, " & Err.Description)
        Finally
            MyChroma = Nothing
        End Try
    End Function
End Class
