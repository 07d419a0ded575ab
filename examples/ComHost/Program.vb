' Example COM host: `ComHost.exe <subcommand> [args]` creates one of the suite's COM-hosted classes by its ProgId and calls it.
' There is no COM registry here: the class libraries beside this exe are loaded first, which is what registration gives a real host.
Module Program

    Sub Main(args As String())
        For Each f In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            Try
                Reflection.Assembly.LoadFrom(f)
            Catch
            End Try
        Next
        Select Case If(args.Length > 0, args(0).ToLowerInvariant(), "")
            Case "clip" : ClipExample.Run(args)
            Case "llf" : LightLossExample.Run(args)
            Case "dialog" : DialogExample.Run(args.Skip(1).ToArray())
            Case "license" : LicenseExample.Run(args)
            Case "browse" : BrowseExample.Run(args)
            Case Else
                Console.WriteLine("usage: ComHost.exe <subcommand> [args]")
        End Select
    End Sub

End Module
