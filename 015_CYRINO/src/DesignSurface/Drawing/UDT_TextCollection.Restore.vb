Namespace DesignSurface.Drawing
    Partial Public Class UDT_TextCollection
        ''' <summary>The string format is not serialized; a loaded collection gets a new one.</summary>
        <Runtime.Serialization.OnDeserialized()> Private Sub RestoreFormat(ByVal context As Runtime.Serialization.StreamingContext)
            frm = New StringFormat
        End Sub
    End Class
End Namespace
