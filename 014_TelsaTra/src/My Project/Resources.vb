Namespace My.Resources
    ''' <summary>
    ''' The pictures of the browse dialog and its tree (blank placeholders in Resources\, embedded
    ''' as TelsaTra.&lt;name&gt;.png).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources
        ''' <summary>
        ''' Decodes TelsaTra.&lt;name&gt;.png, then copies it into a new Bitmap so that the stream
        ''' and the first Bitmap can be disposed without harming the result.
        ''' </summary>
        Private Function Picture(ByVal name As String) As System.Drawing.Bitmap
            Using s As System.IO.Stream = GetType(Resources).Assembly.GetManifestResourceStream("TelsaTra." & name & ".png"),
                  b As New System.Drawing.Bitmap(s)
                Return New System.Drawing.Bitmap(b)
            End Using
        End Function

        ''' <summary>
        ''' These are initialized properties of a Module, so each picture is loaded once, when the
        ''' module is first used, and every caller gets the same Bitmap instance. Callers must not
        ''' dispose these instances. A missing resource makes the module's initialization throw on
        ''' first use.
        ''' </summary>
        Friend ReadOnly Property ABL16 As System.Drawing.Bitmap = Picture("ABL16")
        Friend ReadOnly Property Blank_Error_48 As System.Drawing.Bitmap = Picture("Blank_Error_48")
        Friend ReadOnly Property Blank_Image_48 As System.Drawing.Bitmap = Picture("Blank_Image_48")
        Friend ReadOnly Property empty As System.Drawing.Bitmap = Picture("empty")
        Friend ReadOnly Property empty64 As System.Drawing.Bitmap = Picture("empty64")
        Friend ReadOnly Property error16 As System.Drawing.Bitmap = Picture("error16")
        Friend ReadOnly Property folder_horizontal As System.Drawing.Bitmap = Picture("folder_horizontal")
        Friend ReadOnly Property folder_horizontal_open As System.Drawing.Bitmap = Picture("folder_horizontal_open")
        Friend ReadOnly Property gnome_document_open_recent As System.Drawing.Bitmap = Picture("gnome_document_open_recent")
        Friend ReadOnly Property system_harddrive As System.Drawing.Bitmap = Picture("system_harddrive")
    End Module
End Namespace
