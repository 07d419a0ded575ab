' Picks a project folder for debug runs and returns its path, or an empty string if none is found.
' First it offers each subfolder of a fixed folder under local application data, one at a time in
' a Yes/No dialog. A subfolder is offered only if it holds at least one file and its name lacks
' "support" and "default". The chosen path plus "PrintEditor" is copied to the clipboard. Only
' when nothing is accepted does it read a folder name from debug.txt under the Documents "Print
' Editor Projects" folder, reporting through ErrorHandle if that folder or file is missing or
' unreadable.
Option Strict Off
Imports System.IO
Imports CYRINO.CHelpers

Public Class ApplicationDebug

    ''' <summary>
    ''' No return type is declared under Option Strict Off, so the result is an Object that holds a
    ''' String.
    ''' </summary>
    Public Shared Function GetDebugFolder()
        Dim JalrotraLoc = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\Jalrotra Brands\Visual Lighting\2_11\"
        Dim ProjLoc As String = ""
        Dim dirPick As String = ""
        Dim debugFile As String = ""

        'Use current folder if one exists
        '-----------------------------------------------
        If Directory.Exists(JalrotraLoc) Then
            Dim folders = Directory.GetDirectories(JalrotraLoc)
            For Each fd In folders
                dirPick = fd
                ' Lowercasing makes the "support"/"default" checks case-insensitive, and the
                ' lowercased path is the one returned.
                dirPick = dirPick.ToLower
                If Not dirPick.Contains("support") AndAlso Not dirPick.Contains("default") _
                    AndAlso Directory.GetFiles(dirPick).Length > 0 Then
                    ' The first Yes ends the loop; answering No to every folder leaves ProjLoc
                    ' empty, so the fallback below runs.
                    If MessageBox.Show(fMain, "Load project from: " + dirPick + "?", "Debug Mode", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        ProjLoc = dirPick + "\"
                        Clipboard.SetText(ProjLoc + "PrintEditor")
                        Exit For
                    End If
                End If
            Next
        End If

        'This is the intended file to draw the project from
        '-----------------------------------------------
        If String.IsNullOrEmpty(ProjLoc) Then
            JalrotraLoc = My.Computer.FileSystem.SpecialDirectories.MyDocuments + "\Print Editor Projects\"
            debugFile = JalrotraLoc + "\debug.txt"
            If Directory.Exists(JalrotraLoc) Then
                If File.Exists(debugFile) Then
                    Try
                        ' debug.txt holds a folder name relative to Print Editor Projects, and its
                        ' text is appended with surrounding whitespace removed.
                        ProjLoc = JalrotraLoc + File.ReadAllText(debugFile).Trim()
                    Catch ex As Exception
                        ErrorHandle("No project parameter found. " & ex.Message, Nothing, "", "", False, True)
                    End Try
                Else
                    ErrorHandle("No project parameter found. Also, debug selection file not found.", Nothing, "", "", False, True)
                End If
            Else
                ErrorHandle("No project parameter found. Also, debug directory not found.", Nothing, "", "", False, True)
            End If
        End If

        Return ProjLoc
    End Function


End Class
