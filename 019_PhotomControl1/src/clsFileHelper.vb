' Cleans free text for use as a file name or as XML text by trimming it and then replacing or
' deleting characters one Replace call at a time. The order of the calls matters wherever one
' pattern contains another.
Option Strict On

Friend Class clsFileHelper

    ''' <summary>
    ''' Trim runs first so edge spaces never become underscores. Spaced separators such as " · " are
    ''' replaced before bare ones and before spaces turn into underscores, so "A · B" becomes "A-B",
    ''' not "A_-_B".
    ''' </summary>
    Public Function NormalizeTextForFileName(ByVal text As String) As String
        Dim FileText As String = text.Trim.Replace("/", "_")

        FileText = FileText.Replace(" · ", "-")
        FileText = FileText.Replace("·", "-")
        FileText = FileText.Replace(" • ", "-")
        FileText = FileText.Replace("•", "-")
        FileText = FileText.Replace("\", "_")
        FileText = FileText.Replace(" ", "_")
        FileText = FileText.Replace(ControlChars.Quote, "")
        FileText = FileText.Replace("'", "")
        FileText = FileText.Replace("*", "+")
        FileText = FileText.Replace(vbTab, "")
        FileText = FileText.Replace(":", "-")
        FileText = FileText.Replace("?", "_")
        FileText = FileText.Replace("|", "-")
        FileText = FileText.Replace(">", ")")
        FileText = FileText.Replace("<", "(")
        FileText = FileText.Replace(vbCrLf, "")
        FileText = FileText.Replace(vbTab, "")
        FileText = FileText.Replace("™ ", "")
        FileText = FileText.Replace(" ™", "")
        FileText = FileText.Replace("™", "")
        FileText = FileText.Replace("ō", "o")
        Dim inch As Char = CChar(Char.ConvertFromUtf32(34))
        FileText = FileText.Replace(System.Convert.ToString(inch), "''")
        FileText = FileText.Replace(System.Convert.ToString(inch), "in")
        Return FileText
    End Function

    ''' <summary>
    ''' Escapes the ampersand and angle brackets, drops double quotes and tabs, and keeps
    ''' apostrophes. Only the CR+LF pair is removed, so a lone line feed stays.
    ''' </summary>
    Public Function NormalizeTextForXML(ByVal text As String) As String
        Dim FileText As String = text.Trim.Replace("/", "_")
        FileText = FileText.Replace(ControlChars.Quote, "")
        FileText = FileText.Replace("|", "-")
        FileText = FileText.Replace(vbTab, "")
        ' Ampersands must be escaped before < and >, or the & inside &gt; and &lt; would be
        ' escaped a second time.
        FileText = FileText.Replace("&", "&amp;")
        FileText = FileText.Replace(">", "&gt;")
        FileText = FileText.Replace("<", "&lt;")
        FileText = FileText.Replace(vbCrLf, "")
        Dim inch As Char = CChar(Char.ConvertFromUtf32(34))
        FileText = FileText.Replace(System.Convert.ToString(inch), "''")

        FileText = FileText.Replace(System.Convert.ToString(inch), "in")
        
        Return FileText

    End Function
End Class
