Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Forms
Imports CYRINO.PrintEditor

''' <summary>
''' Starts the Print Editor the way its host does, on a copy of the shipped data: the four folders on the
''' command line, then "updatecomplete" in the project folder's cmdfromvisual.txt (shipped with the data).
''' </summary>
Public Module PrintEditorRun

    Public Function ShippedData() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until dir Is Nothing OrElse Directory.Exists(Path.Combine(dir, "024_CYRINOPrintEditor", "data"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return Path.Combine(dir, "024_CYRINOPrintEditor", "data")
    End Function

    Public Sub CopyTree(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>Copies the shipped data to a new folder (returned in work), starts frmMain on it and waits for its pages.</summary>
    Public Function StartOnShippedData(ByRef work As String) As frmMain
        work = Path.Combine(Path.GetTempPath(), "pe024-" & Guid.NewGuid.ToString("N"))
        CopyTree(ShippedData(), work)
        ' My.Application.CommandLineArgs of the program: what AppStartUp reads.
        Dim myProject As Type = GetType(frmMain).Assembly.GetType("CYRINO.PrintEditor.My.MyProject")
        Dim app As Object = myProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(app, New ReadOnlyCollection(Of String)({Path.Combine(work, "scratch"), Path.Combine(work, "common"), Path.Combine(work, "user"), "Visual Lighting"}))

        Dim main As New frmMain
        main.Show()
        WaitFor(Function() main.PageForm.Pages.Count >= 2, 90)
        Return main
    End Function

    ''' <summary>A Friend or private member of an object (ribbon items, dialog controls).</summary>
    Public Function Member(owner As Object, name As String) As Object
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Dim p = owner.GetType().GetProperty(name, flags)
        Return If(p IsNot Nothing, p.GetValue(owner), owner.GetType().GetField(name, flags).GetValue(owner))
    End Function

    ''' <summary>Runs the message loop until the condition holds or the seconds pass.</summary>
    Public Sub WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30)
        Dim until As Date = Date.Now.AddSeconds(seconds)
        Do While Not condition() AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub

End Module
