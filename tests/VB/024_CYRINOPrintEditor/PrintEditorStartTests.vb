Imports CYRINO.PrintEditor

''' <summary>
''' The Print Editor started the way its host starts it: the four folders on the command line,
''' then "updatecomplete" in the project folder's cmdfromvisual.txt (shipped with the data).
''' </summary>
Public Class PrintEditorStartTests

    <Fact>
    Public Sub StartOpensTheShippedProjectWithItsPages()
        Dim work As String = Nothing
        Dim main As frmMain = PrintEditorRun.StartOnShippedData(work)

        Assert.Equal(2, main.PageForm.Pages.Count)
        Assert.Contains(main.PageForm.Pages(0).DS.Objects.Cast(Of Object), Function(o) TypeOf o Is CYRINO.VisualObjects.GraphicObjects.IllustrationGraphic)
        Assert.False(File.Exists(Path.Combine(work, "scratch", "PrintEditor", "cmdfromvisual.txt")))
        main.Dispose()
    End Sub
End Class
