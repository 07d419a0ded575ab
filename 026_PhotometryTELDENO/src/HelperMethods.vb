' File and web utilities: downloading a URL to a local path, cleaning text for file names or XML,
' adding a trailing backslash to a path, and probing whether a URL answers. The methods share no
' state; the two text cleaners are Shared, and the rest need an instance.
Imports System.IO
Imports System.Net
Public Class HelperMethods
    ''' <summary>
    ''' Download failures surface as exceptions, so returning True only means no exception occurred.
    ''' The request uses the current user's default network credentials.
    ''' </summary>
    Function DownloadFileFromUrl(url As String, localFile As String) As Boolean
        Dim parentDir As String = Path.GetDirectoryName(localFile)
        ' The folder is created first because DownloadFile does not create directories; parentDir
        ' is empty for a bare file name, which then lands in the current directory.
        If Not String.IsNullOrEmpty(parentDir) AndAlso Not Directory.Exists(parentDir) Then
            Directory.CreateDirectory(parentDir)
        End If
        Using client As New WebClient()
            Dim credential As System.Net.NetworkCredential = CredentialCache.DefaultNetworkCredentials
            client.Credentials = credential
            client.DownloadFile(url, localFile)
        End Using
        Return True
    End Function

    Public Shared Function NormalizeTextForFileName(text As String) As String
        Dim endChar As Char = ChrW(34)
        Dim validText As String = ""
        ' Replacements run in order, e.g. " A/B: C?" trims to "A/B: C?", then becomes "A_B: C?",
        ' "A_B:_C?", "A_B-_C?" and finally "A_B-_C_".
        validText = text.Trim.Replace("/", "_").
            Replace(" · ", "-").Replace("·", "-").Replace(" • ", "-").Replace("•", "-").
            Replace("\", "_").Replace(" ", "_").Replace("""", "").
            Replace("'", "").Replace("*", "+").Replace(Chr(9), "").Replace(":", "-").
            Replace("?", "_").Replace("|", "-").Replace(">", ")").Replace("<", "(").
            Replace(Chr(13) & Chr(10), "").Replace(Chr(9), "").Replace("™ ", "").Replace(" ™", "").Replace("™", "").Replace("ō", "o")

        validText = validText.Replace(Convert.ToString(endChar), "''").Replace(Convert.ToString(endChar), "in")
        Return validText
    End Function
    Public Shared Function NormalizeTextForXML(text As String) As String
        Dim endChar As Char = ChrW(34)
        ' Null is turned into an empty string so the Trim below cannot throw.
        If String.IsNullOrEmpty(text) Then text = ""
        Dim validText As String = ""
        ' & is escaped before > and <, otherwise "&gt;" would turn into "&amp;gt;". Only CR LF
        ' pairs are removed; a lone CR or LF stays.
        validText = text.Trim.Replace("/", "_").
            Replace("""", "").
            Replace(Chr(9), "").Replace("&", "&amp;").Replace(">", "&gt;").Replace("<", "&lt;").
            Replace(Chr(13) & Chr(10), "")

        validText = validText.Replace(Convert.ToString(endChar), "''").Replace(Convert.ToString(endChar), "in")
        Return validText
    End Function
    ''' <summary>
    ''' The result is always trimmed, e.g. "C:\temp " gives "C:\temp\", while "C:\temp\" is returned
    ''' as is.
    ''' </summary>
    Public Function AddBackSlash(cPath As String) As String
        If cPath.Trim.EndsWith("\") Then
            AddBackSlash = cPath.Trim
        Else
            AddBackSlash = cPath.Trim & "\"
        End If
    End Function

    ''' <summary>
    ''' An empty link gives False, but a malformed one throws from New Uri outside the Try and
    ''' reaches the caller.
    ''' </summary>
    Public Function WebSiteIsAvailable(linkText As String) As Boolean
        If String.IsNullOrEmpty(linkText) Then Return False
        Dim uriName As New Uri(linkText)
        Dim usable As Boolean
        Try
            Dim wr As WebRequest = WebRequest.Create(uriName)
            ' Timeout is in milliseconds, so a server that takes longer than two seconds counts as
            ' unavailable.
            wr.Timeout = 2000
            ' Only reachability matters, so the response is closed at once; HTTP error statuses
            ' throw here and yield False.
            wr.GetResponse().Close()
            usable = True
        Catch
            usable = False
        Finally
            uriName = Nothing
        End Try
        Return usable
    End Function

End Class
