Imports System.Net
Imports System.Xml

''' <summary>
''' Looks a place up by name at a geocoding web service and returns what it found.
''' </summary>
Public Class Locate
    ''' <summary>
    ''' The service address, from the appSettings key "GeolocationServiceUrl" of the program's
    ''' .config file; without one it is this machine (127.0.0.1).
    ''' </summary>
    Public Property ServiceUrl As String = If(System.Configuration.ConfigurationManager.AppSettings("GeolocationServiceUrl"), "http://127.0.0.1:8080/geocode/xml")

    ''' <summary>
    ''' Asks ServiceUrl?address=searchString and reads its XML answer (GeocodeResponse/result
    ''' elements with formatted_address and geometry/location/lat, lng). Returns one
    ''' "address|lat|lng" string per result, an empty array when none; a failed request or a
    ''' status other than OK throws.
    ''' </summary>
    Public Function GetLocation(ByVal searchString As String) As String()
        Dim xml As String
        Using client As New WebClient()
            client.Encoding = Text.Encoding.UTF8
            xml = client.DownloadString(ServiceUrl & "?address=" & Uri.EscapeDataString(searchString))
        End Using
        Dim doc As New XmlDocument With {.XmlResolver = Nothing}
        doc.LoadXml(xml)
        Dim status As String = doc.SelectSingleNode("/GeocodeResponse/status")?.InnerText
        If status IsNot Nothing AndAlso status <> "OK" AndAlso status <> "ZERO_RESULTS" Then Throw New Exception("Location service answered " & status)
        Dim found As New List(Of String)
        For Each r As XmlNode In doc.SelectNodes("/GeocodeResponse/result")
            found.Add(r.SelectSingleNode("formatted_address")?.InnerText & "|" & r.SelectSingleNode("geometry/location/lat")?.InnerText & "|" & r.SelectSingleNode("geometry/location/lng")?.InnerText)
        Next
        Return found.ToArray
    End Function
End Class
