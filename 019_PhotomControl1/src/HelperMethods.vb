''' <summary>
''' Standalone helpers for downloading a file, cleaning text for file names or XML, making sure a
''' path ends in a backslash, and probing whether a URL answers. The methods share no state. Only
''' the two text normalizers are Shared; the other methods need an instance.
''' </summary>
Public Class HelperMethods

    ''' <summary>
    ''' Downloads with the current user's default network credentials. Any WebClient error
    ''' propagates as an exception, so True is the only value ever returned.
    ''' </summary>
    Function DownloadFileFromUrl(url As String, localFile As String) As Boolean
        If Not IO.Directory.Exists(localFile) Then IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(localFile))

        Using wc = New System.Net.WebClient()
            wc.Credentials = System.Net.CredentialCache.DefaultNetworkCredentials
            wc.DownloadFile(url, localFile)
        End Using

        Return True
    End Function

    Public Shared Function NormalizeTextForFileName(text As String) As String
        ' Replacements run in the written order. The spaced bullet forms are handled before the
        ' bare characters and before spaces become underscores, so "A · B/C" becomes "A-B_C".
        Dim r As String = text.Trim.Replace("/", "_")
        r = r.Replace(" · ", "-")
        r = r.Replace("·", "-")
        r = r.Replace(" • ", "-")
        r = r.Replace("•", "-")
        r = r.Replace("\", "_")
        r = r.Replace(" ", "_")
        r = r.Replace("""", "")
        r = r.Replace("'", "")
        r = r.Replace("*", "+")
        r = r.Replace(vbTab, "")
        r = r.Replace(":", "-")
        r = r.Replace("?", "_")
        r = r.Replace("|", "-")
        r = r.Replace(">", ")")
        r = r.Replace("<", "(")
        ' Only a CR+LF pair is removed here; a lone CR or LF character survives.
        r = r.Replace(Chr(13) & Chr(10), "")
        r = r.Replace(Chr(9), "")
        r = r.Replace("™ ", "")
        r = r.Replace(" ™", "")
        r = r.Replace("™", "")
        r = r.Replace("ō", "o")

        Dim s As Char = Char.ConvertFromUtf32(34) ' " character
        r = r.Replace(Convert.ToString(s), "''")
        r = r.Replace(Convert.ToString(s), "in")
        Return r
    End Function

    Public Shared Function NormalizeTextForXML(text As String) As String
        ' Nothing is turned into "" so the Trim call below does not throw.
        If String.IsNullOrEmpty(text) Then text = ""
        Dim r As String = text.Trim.Replace("/", "_")
        r = r.Replace("""", "")
        r = r.Replace(Chr(9), "")
        ' Ampersands are escaped first so the ones added for &gt; and &lt; are not escaped again:
        ' "<" gives "&lt;", not "&amp;lt;".
        r = r.Replace("&", "&amp;")
        r = r.Replace(">", "&gt;")
        r = r.Replace("<", "&lt;")
        ' As in the file-name version, only complete CR+LF pairs are dropped.
        r = r.Replace(Chr(13) & Chr(10), "")
        Dim s As Char = Char.ConvertFromUtf32(34) ' " character
        r = r.Replace(Convert.ToString(s), "''")
        r = r.Replace(Convert.ToString(s), "in")
        Return r
    End Function

    Function AddBackSlash(ByVal cPath As String) As String
        Dim cRet As String
        ' Trims before testing, so "C:\data " becomes "C:\data\". A Nothing path throws on Trim.
        If cPath.Trim.EndsWith("\") Then cRet = cPath.Trim Else cRet = cPath.Trim & "\"
        Return cRet
    End Function

    Public Function WebSiteIsAvailable(linkText As String) As Boolean
        If String.IsNullOrEmpty(linkText) Then Return False
        ' The Uri is built outside the Try, so a non-empty but malformed string throws instead of
        ' returning False.
        Dim uriSite As New Uri(linkText)
        Dim request As System.Net.WebRequest
        Dim response As System.Net.WebResponse
        Dim isAvailable As Boolean
        Try
            request = System.Net.WebRequest.Create(uriSite)
            ' Waits at most 2000 ms. Any exception, including an HTTP error status raised by
            ' GetResponse, lands in the Catch and yields False.
            request.Timeout = 2000
            'Making the request
            response = request.GetResponse()
            response.Close()
            isAvailable = True
        Catch
            'If the site is not available / present
            isAvailable = False
        End Try
        response = Nothing
        request = Nothing
        uriSite = Nothing
        Return isAvailable
    End Function

End Class
