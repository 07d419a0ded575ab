Imports System.Net
Imports System.Threading
Imports System.Windows.Forms
Imports CYRINO.ProductSelection

Public Class ProductDownloadsTests
    ''' <summary>
    ''' Auto update: the dialog reads the update script (a local file), finds the brand not
    ''' installed, downloads its installer from 127.0.0.1 and runs it with the script's parameters.
    ''' </summary>
    <Fact>
    Public Sub UpdateDialogReadsScriptDownloadsAndRunsInstaller()
        Dim root As String = Path.Combine(Path.GetTempPath(), "pdu" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(root)
        ' The installer: a small program writing its arguments to a file, padded past two 4 KB reads.
        Dim setup As String = Path.Combine(root, "setup.exe"), marker As String = Path.Combine(root, "installed.txt")
        Dim src As String = "class P { static string pad = """ & New String("x"c, 9000) & """; static void Main(string[] a) { System.IO.File.WriteAllText(@""" & marker & """, string.Join("" "", a)); } }"
        Dim built = New Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(New CodeDom.Compiler.CompilerParameters With {.GenerateExecutable = True, .OutputAssembly = setup}, src)
        Assert.False(built.Errors.HasErrors)

        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Using listener As New HttpListener
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Dim served As String = Nothing
            Dim server = Tasks.Task.Run(Sub()
                                            Dim ctx = listener.GetContext()
                                            served = ctx.Request.Url.AbsolutePath
                                            Dim bytes = File.ReadAllBytes(setup)
                                            ctx.Response.ContentLength64 = bytes.Length
                                            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length)
                                            ctx.Response.Close()
                                        End Sub)
            Dim script As String = Path.Combine(root, "script.xml")
            File.WriteAllText(script, "<brands><brand name=""BrandA"" acronym=""BA"" url=""http://127.0.0.1:" & port & "/setup.exe"" dlname=""BrandA_setup.exe"" param=""/VERYSILENT"" datemodified=""2024-05-01"" /></brands>")
            ProductDataBase.ProductInfoURL = New Uri(script).AbsoluteUri

            Dim ok As Boolean, days As Integer = 7
            OnUiThread(Sub() ok = New ProductDataBaseUpdates(New ProductDataBase(root)).ShowDialog("BA", True, False, True, days, ""))
            Assert.True(ok)
            Assert.Equal(7, days) ' the reminder list was filled and kept its choice
            Assert.Equal("/setup.exe", served)
            Assert.StartsWith("/VERYSILENT /DIR=" & root, File.ReadAllText(marker))
        End Using
        Directory.Delete(root, True)
    End Sub

    ''' <summary>Silent update: a downloaded script that is not the brands list (a proxy page) is refused and the local script kept.</summary>
    <Fact>
    Public Sub ACorruptDownloadedScriptLeavesTheLocalScriptAsItWas()
        Dim root As String = Path.Combine(Path.GetTempPath(), "pdu" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(root)
        Dim db As New ProductDataBase(root)
        Dim localScript As String = db.DBDirectory & db.DBXMlScriptFileName
        Directory.CreateDirectory(db.DBDirectory)
        File.WriteAllText(localScript, "<brands></brands>")
        Dim script As String = Path.Combine(root, "script.xml")
        File.WriteAllText(script, "<html>Proxy login</html>")
        ProductDataBase.ProductInfoURL = New Uri(script).AbsoluteUri
        OnUiThread(Sub() Call New ProductDataBaseUpdates(db).ShowDialog("BA", False, True, True))
        Assert.Equal("<brands></brands>", File.ReadAllText(localScript))
        Directory.Delete(root, True)
    End Sub

    ''' <summary>
    ''' Runs the dialog on a thread of its own. Mono's WindowsFormsSynchronizationContext posts to a control of the
    ''' thread that made the process's first control (another test's, if it ran first), so the dialog's
    ''' BackgroundWorkers post to this thread's control instead.
    ''' </summary>
    Private Shared Sub OnUiThread(work As Action)
        Dim ui As New Thread(Sub()
                                 Dim here As New Control
                                 here.CreateControl()
                                 Try
                                     PostingTo(here, work)
                                 Finally
                                     here.Dispose()
                                 End Try
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(60000), "dialog did not finish")
    End Sub

    ''' <summary>
    ''' Runs work with this thread's posts (and no WinForms context of its own) going to target's thread; the 022 and
    ''' 024 tests use it too.
    ''' </summary>
    Friend Shared Sub PostingTo(target As Control, work As Action)
        Dim auto As Boolean = WindowsFormsSynchronizationContext.AutoInstall, context = SynchronizationContext.Current
        SynchronizationContext.SetSynchronizationContext(New ControlContext(target))
        WindowsFormsSynchronizationContext.AutoInstall = False
        Try
            work()
        Finally
            WindowsFormsSynchronizationContext.AutoInstall = auto
            SynchronizationContext.SetSynchronizationContext(context)
        End Try
    End Sub

    ''' <summary>Posts to the thread of a control (the 024 tests use it too).</summary>
    Friend Class ControlContext
        Inherits SynchronizationContext
        Private ReadOnly target As Control
        Public Sub New(c As Control)
            target = c
        End Sub
        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            target.BeginInvoke(d, state)
        End Sub
    End Class
End Class
