Imports System.Net
Imports System.Net.Sockets

' The wrapper's session, log, error and project-tracking calls go through 017's ApplicationState to the cloud server
' stand-in (stubs/CloudServer) on 127.0.0.1, and GetLocations asks a geocoding server on 127.0.0.1. They run in an
' AppDomain whose config file points VisualServicesURL and GeolocationServiceUrl at them (left loaded: unloading
' it under Mono upsets later tests' SQLite and HTTP calls).
Public Class CloudCallTests

    Private Shared Sub HostCalls()
        ' The wrapper is a form: a WinForms context on this thread would be handed Mono's reply continuations of the
        ' service calls while the thread waits for them, and a call would then hang until its 25-minute timeout.
        Windows.Forms.WindowsFormsSynchronizationContext.AutoInstall = False
        Dim iom As New TelsaTra.Interop.InterOpManager
        Assert.True(iom.StartApplicationSession(5, 0, "", "1.0", "") > 0)
        iom.AddLogEntry("opened", "x=1", "browse")
        iom.PushLogEntries()
        iom.SendApplicationError("Saving failed", "frmBrowseDialog", "", False, True)
        iom.AddLuminaireToProjectTracking("", "NL-DL6", "NL", 2, 1, False)
        iom.SendProjectTracking(3, "Office", "office.vlp")
        iom.EndApplicationSession()
        Dim err As String = Nothing
        Assert.Equal({"Main St|1.5|2.5"}, iom.GetLocations2("Main", err))
        Assert.Equal("", err)
    End Sub

    <Fact>
    Public Sub SendsSessionLogErrorProjectTrackingAndLooksUpLocations()
        ' On its own thread: the service host leaves a finished ambient transaction behind on its thread, which
        ' later SQLite connections of that thread would try to join.
        Dim failure As Exception = Nothing
        Dim th As New Threading.Thread(Sub()
                                           Try
                                               Run()
                                           Catch ex As Exception
                                               failure = ex
                                           End Try
                                       End Sub)
        th.Start() : th.Join()
        If failure IsNot Nothing Then Throw failure
    End Sub

    Private Shared Sub Run()
        Dim records = Path.Combine(Path.GetTempPath(), "s022" & Guid.NewGuid.ToString("N"))
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start() : Dim port = CType(l.LocalEndpoint, IPEndPoint).Port : l.Stop()
        Using host As New CloudServer.CloudHost(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CloudServerData"), records)
            host.Start(port)
            Dim geo = ServeOnce("text/xml", System.Text.Encoding.UTF8.GetBytes("<GeocodeResponse><status>OK</status><result><formatted_address>Main St</formatted_address>" &
                "<geometry><location><lat>1.5</lat><lng>2.5</lng></location></geometry></result></GeocodeResponse>"))
            Dim config = Path.Combine(Directory.CreateDirectory(records).FullName, "test.config")
            File.WriteAllText(config, "<?xml version=""1.0""?><configuration><appSettings><add key=""VisualServicesURL"" value=""" &
                              host.VisualServicesURL & """/><add key=""GeolocationServiceUrl"" value=""" & geo.Url & "geocode/xml" & """/></appSettings></configuration>")
            Dim domain = AppDomain.CreateDomain("s022", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory, .ConfigurationFile = config})
            domain.DoCallBack(AddressOf HostCalls)
            Assert.Contains("address=Main", geo.Request.Result)
            For Each expected In {"session: ", "log: session ", "browse opened x=1", "error: ", "Saving failed | frmBrowseDialog", "project: 3 Office office items 1", "session end: "}
                Dim found = False
                For i = 1 To 100
                    SyncLock host.Records
                        found = host.Records.Any(Function(r) r.Contains(expected))
                    End SyncLock
                    If found Then Exit For
                    Threading.Thread.Sleep(50)
                Next
                Assert.True(found, expected)
            Next
        End Using
    End Sub
End Class
