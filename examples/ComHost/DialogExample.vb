' The host's part for 023 DrareVo: creates VisualNETDialog by its ProgId (its full name) with CreateObject,
' as a COM client does, and shows the file dialog. Arguments: open|save [owner window handle].
Module DialogExample
    Public Sub Run(args As String())
        Dim dialog As Object = CreateObject("DrareVo.VisualNETDialog")
        dialog.Filter = "All files (*.*)|*.*"
        dialog.FilterIndex = 1
        dialog.Title = "VisualNETDialog"
        dialog.CheckIfPathExists = True
        Dim dialogType As Integer = If(args.Length > 0 AndAlso args(0).ToLower() = "save", 1, 0)
        Dim ownerHwnd As Integer = If(args.Length > 1, CInt(args(1)), 0)
        Dim result As Object = dialog.ShowDialog(dialogType, ownerHwnd)
        Console.WriteLine(result.ToString() & " " & dialog.Filename)
    End Sub
End Module
