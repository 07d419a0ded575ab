Imports System.Collections.ObjectModel
Imports System.Reflection
Imports System.Windows.Forms
Imports CYRINO.PrintEditor

''' <summary>
''' The Print Editor started the way its host starts it: the four folders on the command line,
''' then "updatecomplete" in the project folder's cmdfromvisual.txt (shipped with the data).
''' </summary>
Public Class PrintEditorStartTests

    Private Shared Function ShippedData() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until dir Is Nothing OrElse Directory.Exists(Path.Combine(dir, "024_CYRINOPrintEditor", "data"))
            dir = Path.GetDirectoryName(dir)
        Loop
        Return Path.Combine(dir, "024_CYRINOPrintEditor", "data")
    End Function

    Private Shared Sub CopyTree(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    <Fact>
    Public Sub StartOpensTheShippedProjectWithItsPages()
        Dim work As String = Path.Combine(Path.GetTempPath(), "pe024-" & Guid.NewGuid.ToString("N"))
        CopyTree(ShippedData(), work)
        ' My.Application.CommandLineArgs of the program: what AppStartUp reads.
        Dim myProject As Type = GetType(frmMain).Assembly.GetType("CYRINO.PrintEditor.My.MyProject")
        Dim app As Object = myProject.GetProperty("Application", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        app.GetType().GetProperty("InternalCommandLine", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .SetValue(app, New ReadOnlyCollection(Of String)({Path.Combine(work, "scratch"), Path.Combine(work, "common"), Path.Combine(work, "user"), "Visual Lighting"}))

        Dim main As New frmMain
        main.Show()
        Dim until As Date = Date.Now.AddSeconds(90)
        Do While main.PageForm.Pages.Count < 2 AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop

        Assert.Equal(2, main.PageForm.Pages.Count)
        Assert.Contains(main.PageForm.Pages(0).DS.Objects.Cast(Of Object), Function(o) TypeOf o Is CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic)
        Assert.False(File.Exists(Path.Combine(work, "scratch", "PrintEditor", "cmdfromvisual.txt")))
        main.Dispose()
    End Sub
End Class
