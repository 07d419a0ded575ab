Namespace My.Resources
    ''' <summary>
    ''' Pictures of the library, embedded from the Resources folder.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        ''' <summary>
        ''' Backdrop drawn behind the chromaticity diagram (clsChromacityPlot).
        ''' </summary>
        Friend ReadOnly Property ColorScope() As System.Drawing.Bitmap
            Get
                Using s As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("PhotometryTELDENO.ColorScope.png"),
                      b As New System.Drawing.Bitmap(s)
                    Return New System.Drawing.Bitmap(b)
                End Using
            End Get
        End Property
    End Module
End Namespace
