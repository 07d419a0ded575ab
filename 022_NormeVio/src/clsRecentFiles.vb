' Counts and clears the recent-file records kept in one folder. The folder path is joined to file
' names with no separator added, so it must end in one.
Imports System.Windows
Imports System.Xml
Imports CYRINO.ProductSelection

Public Class clsRecentFiles

    Public RecentFolder As String = ""
    Private m_ListView As System.Windows.Forms.ListView

    Public Const ImageIndex As Integer = 5

    ''' <summary>
    ''' Returns the number of child nodes under /recents in Recent.xml. A missing file, unreadable
    ''' XML or a missing /recents element each give 0.
    ''' </summary>
    Public Function CountRecentFiles() As Integer
        Dim intCount As Integer = 0
        Try
            If System.IO.File.Exists(RecentFolder & "Recent.xml") = True Then
                Dim xml As New XmlDocument
                xml.Load(Me.RecentFolder & "Recent.xml")
                Dim xParent As System.Xml.XmlNode = xml.SelectSingleNode("/recents")
                intCount = xParent.ChildNodes.Count
            End If

        Catch ex As Exception

        End Try

        Return intCount
    End Function

    ''' <summary>
    ''' Deletes every file directly in RecentFolder but not its subfolders. The first failure
    ''' silently ends the loop and leaves the remaining files in place.
    ''' </summary>
    Public Sub ClearRecentFiles(ByVal frm As frmBrowseDialog)
        Try
            For Each strFile As String In System.IO.Directory.GetFiles(RecentFolder)
                System.IO.File.Delete(strFile)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Sub New(ByVal lst As System.Windows.Forms.ListView, ByVal MyRecentFolder As String)
        m_ListView = lst
        RecentFolder = MyRecentFolder
    End Sub

End Class
