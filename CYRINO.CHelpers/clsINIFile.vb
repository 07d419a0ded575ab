Imports System.Text

''' <summary>
''' Reads and writes "key=value" entries under "[section]" headers of one INI file. Every call
''' reads the file afresh, and every write saves it at once (creating file and folder).
''' Section and key names match regardless of case.
''' </summary>
Public Class clsINIFile
    Private ReadOnly m_File As String

    Public Sub New(ByVal fileName As String)
        m_File = fileName
    End Sub

    ''' <summary>
    ''' The value of key in section, or defaultValue when the file, section or key is missing.
    ''' </summary>
    Public Function GetString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
        If Not File.Exists(m_File) Then Return defaultValue
        Dim inSection As Boolean = False
        For Each raw As String In File.ReadAllLines(m_File)
            Dim line As String = raw.Trim
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                inSection = String.Equals(line.Substring(1, line.Length - 2).Trim, section, StringComparison.OrdinalIgnoreCase)
            ElseIf inSection Then
                Dim i As Integer = line.IndexOf("="c)
                If i > 0 AndAlso String.Equals(line.Substring(0, i).Trim, key, StringComparison.OrdinalIgnoreCase) Then Return line.Substring(i + 1).Trim
            End If
        Next
        Return defaultValue
    End Function

    ''' <summary>
    ''' The stored value (or defaultValue when missing) read as a Boolean: "True" or "1" in any
    ''' case is True, anything else False.
    ''' </summary>
    Public Function GetBooleanString(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As Boolean
        Dim v As String = GetString(section, key, defaultValue).Trim.ToLower
        Return v = "true" OrElse v = "1"
    End Function

    ''' <summary>
    ''' Sets key in section to value, adding the section or key when missing.
    ''' </summary>
    Public Sub WriteString(ByVal section As String, ByVal key As String, ByVal value As String)
        Dim lines As New List(Of String)
        If File.Exists(m_File) Then lines.AddRange(File.ReadAllLines(m_File))
        Dim sectionAt As Integer = -1, insertAt As Integer = -1
        For i As Integer = 0 To lines.Count - 1
            Dim line As String = lines(i).Trim
            If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                If sectionAt >= 0 Then Exit For
                If String.Equals(line.Substring(1, line.Length - 2).Trim, section, StringComparison.OrdinalIgnoreCase) Then sectionAt = i : insertAt = i + 1
            ElseIf sectionAt >= 0 Then
                Dim p As Integer = line.IndexOf("="c)
                If p > 0 AndAlso String.Equals(line.Substring(0, p).Trim, key, StringComparison.OrdinalIgnoreCase) Then
                    lines(i) = key & "=" & value
                    Save(lines)
                    Return
                End If
                If line <> "" Then insertAt = i + 1
            End If
        Next
        If sectionAt < 0 Then
            lines.Add("[" & section & "]")
            insertAt = lines.Count
        End If
        lines.Insert(insertAt, key & "=" & value)
        Save(lines)
    End Sub

    Private Sub Save(ByVal lines As List(Of String))
        Dim dir As String = Path.GetDirectoryName(m_File)
        If dir <> "" Then Directory.CreateDirectory(dir)
        File.WriteAllLines(m_File, lines.ToArray, Encoding.UTF8)
    End Sub
End Class
