Imports System.Net
Imports System.Net.Sockets

' Shared by the 022/014 tests: a copy of the sample brand data (022_NormeVio/data) and a one-shot HTTP server on 127.0.0.1.
Friend Module Support
    ''' <summary>A fresh folder holding a copy of the sample ProductData folder (Northlight_sqlite.db and the brand XML).</summary>
    Friend Function SampleDataCopy() As String
        Dim d As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until Directory.Exists(Path.Combine(d.FullName, "022_NormeVio", "data"))
            d = d.Parent
        Loop
        Dim src = Path.Combine(d.FullName, "022_NormeVio", "data", "ProductData")
        Dim root = Path.Combine(Path.GetTempPath(), "nl" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "ProductData"))
        For Each f In Directory.GetFiles(src)
            File.Copy(f, Path.Combine(root, "ProductData", Path.GetFileName(f)))
        Next
        Return root
    End Function

    Friend Const SampleGuid As String = "{6F1C2A3B-0000-4000-8000-00000000A001}"

    ''' <summary>Serves one request on a free port of 127.0.0.1 with the given reply; returns the base URL and, once answered, the request body.</summary>
    Friend Function ServeOnce(contentType As String, reply As Byte()) As (Url As String, Request As Threading.Tasks.Task(Of String))
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim port = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Dim http As New HttpListener()
        http.Prefixes.Add("http://127.0.0.1:" & port & "/")
        http.Start()
        Dim served = Threading.Tasks.Task.Run(Function()
                                                 Dim c = http.GetContext()
                                                 Dim body = New StreamReader(c.Request.InputStream).ReadToEnd() & " " & Uri.UnescapeDataString(c.Request.RawUrl)
                                                 c.Response.ContentType = contentType
                                                 c.Response.KeepAlive = False ' else Mono may lose the reply when the listener stops
                                                 c.Response.ContentLength64 = reply.Length
                                                 c.Response.OutputStream.Write(reply, 0, reply.Length)
                                                 c.Response.Close()
                                                 http.Stop()
                                                 Return body
                                             End Function)
        Return ("http://127.0.0.1:" & port & "/", served)
    End Function
End Module
