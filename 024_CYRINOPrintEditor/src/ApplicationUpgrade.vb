' Copies user data once into the current user data directory from an older-named sibling folder.
' The first existing candidate is used, and a marker file written after the copy makes later runs
' skip it.
Option Compare Text
Option Strict On
Imports System.IO

Public Class ApplicationUpgrade

    Public Shared Sub UpGradeVisual()

        ' Handle upgrade ...
        Dim path = CStr(fMain.UserDataDirectory)
        Dim old = path.Replace("Visual Lighting 2020", "Visual Lighting 2019")
        If Not Directory.Exists(old) Then
            old = path.Replace("Visual Lighting 2020", "Visual Lighting 2017")
        End If
        If Not Directory.Exists(old) Then
            old = path.Replace("Visual Lighting 2020", "Visual 2012")
        End If
        Dim doneFile = path + "upgrade2018.txt"
        ' old equals path when the replaced text is absent, so this test prevents copying the
        ' folder onto itself.
        If old <> path AndAlso Directory.Exists(old) AndAlso Not File.Exists(doneFile) Then
            Try
                CYRINO.CHelpers.FileIO.CopyDirectory(old, path)
                IO.File.WriteAllText(doneFile, "Upgraded from Visual 2017/2020")
            Catch ex As Exception
                ErrorHandle("Cannot upgrade from 2017/2020", ex, "", "", False, True)
            End Try
        End If


    End Sub

End Class
