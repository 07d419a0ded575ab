''' <summary>
''' Cleans text with chained Replace calls. NormalizeTextForFileName swaps characters that cannot
''' appear in file names, such as / \ : ? | &lt; &gt; and *, and drops quotes, tabs and line breaks.
''' NormalizeTextForXML escapes &amp;, &lt; and &gt; for XML text.
''' </summary>
Friend Class clsFileHelper

    Public Sub New()


    End Sub

    Public Function NormalizeTextForFileName(ByVal text As String) As String

        ' Trim runs before spaces become underscores, so edge spaces are dropped instead of being
        ' turned into underscores. The spaced bullet forms are replaced before the bare ones, so "
        ' · " becomes one dash, not "_-_".
        Dim retval As String = text.Trim.Replace("/", "_").Replace(" · ", "-").Replace("·", "-").Replace(" • ", "-") _
                                   .Replace("•", "-").Replace("\", "_").Replace(" ", "_") _
                                   .Replace(Chr(34), "").Replace("'", "").Replace("*", "+").Replace(vbTab, "") _
                                   .Replace(":", "-").Replace("?", "_").Replace("|", "-").Replace(">", ")") _
                                   .Replace("<", "(").Replace(vbCrLf, "").Replace(vbTab, "").Replace("™ ", "").Replace(" ™", "").Replace("™", "").Replace("ō", "o")

        Return retval.Replace(Convert.ToString(ChrW(34)), "''").Replace(Convert.ToString(Chr(34)), "in")

    End Function

    Public Function NormalizeTextForXML(ByVal text As String) As String

        ' "&" must be escaped before ">" and "<", or the ampersands of "&gt;" and "&lt;" would be
        ' escaped again.
        Dim retval As String = text.Trim.Replace("/", "_").Replace("""", "").Replace("|", "-") _
                                   .Replace(vbTab, "").Replace("&", "&amp;").Replace(">", "&gt;").Replace("<", "&lt;").Replace(vbCrLf, "")

        Return retval.Replace(Convert.ToString(ChrW(34)), "''").Replace(Convert.ToString(Chr(34)), "in")

    End Function

End Class
