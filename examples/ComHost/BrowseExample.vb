' `ComHost.exe browse <dataFolder> <projectFolder>`: creates TelsaTra.Interop.InterOpManager (014_TelsaTra) by its ProgId, as
' the host program does, and calls InitializeDialogs; then opens the product browse dialog (TelsaTra.frmBrowseDialog) on the
' brand databases in <dataFolder>\ProductData (sample: 022_NormeVio/data) with local product data, prints ReturnedFiles (the
' .ies files written under <projectFolder>\products\) and calls the wrapper's other per-product methods on them.
Module BrowseExample

    Public Sub Run(args As String())
        Dim data As String = IO.Path.GetFullPath(args(1)), project As String = IO.Path.GetFullPath(args(2)) & "\"
        Dim iom As Object = CreateObject("TelsaTra.Interop.InterOpManager")
        iom.SetDirectoryLocations(data)
        iom.InitializeDialogs()
        ' A host opens the dialog later, on a user's request: wait for the preload's hidden pass to end (modMain.fMain set
        ' by it, then disposed), as a dialog opened while that one is being shown can miss its timer under Mono.
        Dim preload = GetType(TelsaTra.frmBrowseDialog).Assembly.GetType("TelsaTra.modMain").GetField("fMain")
        For i = 1 To 200
            If preload.GetValue(Nothing) IsNot Nothing AndAlso preload.GetValue(Nothing).IsDisposed Then Exit For
            Threading.Thread.Sleep(50)
        Next
        iom.CheckForProductUpdatesWithProdDir(True, data)

        ' The dialog's settings (Settings.NET.ini in the user data folder): local brand databases, no cloud prompt for now.
        Dim ini As New CYRINO.CHelpers.clsINIFile(CYRINO.ProductSelection.ProductDataBase.AppDataINIFile())
        ini.WriteString("productselection", "UseCloudData", "False")
        ini.WriteString("productselection", "LastUpdateNagDate", Date.Now.AddDays(14).ToString())

        Dim dlg As Object = CreateObject("TelsaTra.frmBrowseDialog")
        dlg.AppDataPath = data
        dlg.ProjectDirectory = project
        Try
            dlg.ShowDialog()
        Catch ex As Exception
            Console.WriteLine("browse dialog: " & ex.Message)
        End Try
        Console.WriteLine("ReturnedFiles: " & dlg.ReturnedFiles)
        For Each file As String In (dlg.ReturnedFiles & "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Console.WriteLine(file & ": thumbnail " & iom.GetLuminaireThumbnailFile(file, project) & ", distribution '" & iom.GetDistributionFromKeyword(file) & "'")
        Next
        Console.WriteLine("screen DPI: " & iom.GetWindowsDPI())
    End Sub

End Module
