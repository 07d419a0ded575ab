Imports System.Drawing

#Region "Class Notes"
'===========================================
' Collect and provide access to SPD data
'=========================================== 

#End Region

Public Class LM79

#Region "** Plotting Functions"


    Public Function MakeSpectralFlufGraphToImage(ByVal wl() As Integer, ByVal flux() As Single, ByVal MyTitle As String, ByVal PlotWidth As Integer, ByVal ss As SessionSettings) As Image

        'Send back the image of the plot
        Dim oResult As System.Drawing.Image

        'Make an Instance of this object and send in plotting options
        Dim oGraph As New clsSpectralFluxGraph(ss)

        Try
            oResult = oGraph.DrawPlot(wl, flux, MyTitle, PlotWidth)
            ' The return value is taken before Finally runs, so clearing oResult there does not
            ' affect the caller.
            Return oResult
        Catch ex As Exception
            ' The original exception is not attached; only Err.Description carries its message.
            Throw New Exception("Error saving output, " & Err.Description)
        Finally
            oResult = Nothing
            oGraph = Nothing
        End Try

    End Function


    Public Function MakeChromacityPlotToImage(ByVal CCT As Single, ByVal MyTitle As String, ByVal PlotWidth As Integer, ByVal ss As SessionSettings) As Image

        Dim oResult As System.Drawing.Image

        Dim oGraph As New clsChromacityPlot(ss)

        'Send back the image of the plot
        oResult = oGraph.DrawPlot(CCT, MyTitle, PlotWidth)

        ' DrawPlot has already run above, outside this Try, so its failures reach the caller
        ' unwrapped.
        Try

            Return oResult

        Catch ex As Exception
            Throw New Exception("Error saving output, " & Err.Description)
        Finally
            oResult = Nothing
            oGraph = Nothing
        End Try

    End Function

#End Region

End Class
