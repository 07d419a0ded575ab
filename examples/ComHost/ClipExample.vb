' `ComHost.exe clip`: creates FenroNix.ClipperWrapper (010_ClipperLibrary) by its name, as a COM host does, and clips one line:
' the line crosses a 10 x 10 boundary and a 2 x 2 mask inside it; the pieces left are printed.
Module ClipExample

    Public Sub Run(args As String())
        Dim wrapper As Object = CreateObject("FenroNix.ClipperWrapper")

        Dim stream As New IO.MemoryStream()
        Dim w As New IO.BinaryWriter(stream)
        w.Write(1) ' lines
        WriteShape(w, {-5.0F, 5, 0}, {15.0F, 5, 0})
        w.Write(1) ' masks
        WriteShape(w, {4.0F, 4, 0}, {6.0F, 4, 0}, {6.0F, 6, 0}, {4.0F, 6, 0})
        WriteShape(w, {0.0F, 0, 0}, {10.0F, 0, 0}, {10.0F, 10, 0}, {0.0F, 10, 0}) ' boundary
        w.Flush()
        Dim bytes As Byte() = stream.ToArray()

        Dim result As Byte() = wrapper.ClipBytes(bytes)

        Dim r As New IO.BinaryReader(New IO.MemoryStream(result))
        Dim count As Integer = r.ReadInt32()
        Console.WriteLine("line (-5, 5, 0)-(15, 5, 0), boundary (0, 0)-(10, 10), mask (4, 4)-(6, 6): " & count & " segment(s)")
        For i As Integer = 1 To count
            Dim points As New Collections.Generic.List(Of String)
            For j As Integer = 1 To r.ReadInt32()
                points.Add(String.Format(Globalization.CultureInfo.InvariantCulture, "({0:0.###}, {1:0.###}, {2:0.###})", r.ReadSingle(), r.ReadSingle(), r.ReadSingle()))
            Next
            Console.WriteLine("segment " & i & ": " & String.Join(" - ", points))
        Next
    End Sub

    Private Sub WriteShape(w As IO.BinaryWriter, ParamArray points As Single()())
        w.Write(points.Length)
        For Each p In points
            w.Write(p(0)) : w.Write(p(1)) : w.Write(p(2))
        Next
    End Sub

End Module
