' `ComHost.exe license [seconds]`: creates LicenseManagerCOMClient and UserLogin_Client (003_LTCloudClient29) by their ProgIds, as a
' COM host does, against the licence server that LicenseServiceURL in ComHost.exe.config names (the stand-in stubs/LicenseServer on
' 127.0.0.1, which refuses everything). Prints what HasValidLicense and Login answer, then runs the host's start check
' (HasValidLicense_Async), which shows the login form; with seconds given, open dialogs are closed after that long.
Module LicenseExample

    Public Sub Run(args As String())
        Dim config As String = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile
        If Not IO.File.Exists(config) OrElse Not IO.File.ReadAllText(config).Contains("LicenseServiceURL") Then
            Console.WriteLine("LicenseServiceURL is not set in " & config & "; it must point at the licence server (stubs/LicenseServer).")
            Return
        End If

        Dim client As Object = CreateObject("LT_Cloud_Client29.LicenseManagerCOMClient")
        Console.WriteLine("HasValidLicense: " & client.HasValidLicense("54", "1.0", False, True))

        Dim login As Object = CreateObject("LT_Cloud_Client29.UserLogin_Client")
        Dim lic As Object = login.Login("user@example.com", "secret")
        Console.WriteLine("Login: " & lic.Result.ToString() & " - " & lic.StatusMessage)

        Dim done As New Threading.ManualResetEvent(False)
        AddHandler DirectCast(client, LT_Cloud_Client29.LicenseManagerCOMClient).LicenseChanged,
            Sub(encLicense As String)
                Console.WriteLine("LicenseChanged: encrypted licence of " & encLicense.Length & " characters")
                done.Set()
            End Sub
        client.HasValidLicense_Async("54", "1.0", False, True, IntPtr.Zero, "")
        If args.Length > 1 Then
            Threading.Thread.Sleep(CInt(args(1)) * 1000)
            Dim open As Windows.Forms.FormCollection = Windows.Forms.Application.OpenForms
            Dim forms(open.Count - 1) As Windows.Forms.Form
            CType(open, Collections.ICollection).CopyTo(forms, 0)
            For Each f As Windows.Forms.Form In forms
                f.BeginInvoke(New Action(AddressOf f.Close))
            Next
        End If
        done.WaitOne()
        Console.WriteLine("HasValidLicense: " & client.HasValidLicense("54", "1.0", False, True))
    End Sub

End Module
