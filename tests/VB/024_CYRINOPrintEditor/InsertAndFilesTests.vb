Imports System.Reflection
Imports System.Windows.Forms
Imports CYRINO.GraphicObjects
Imports CYRINO.PrintEditor
Imports CYRINO.VisualObjects.GraphicObjects
Imports DevComponents.DotNetBar

''' <summary>
''' The Insert ribbon and save, reopen, close and templates on the shipped data,
''' through the program's own routing: AppInsertCommand / frmMain.ExecuteCommand / frmLayout.ExecuteCommand.
''' </summary>
Public Class InsertAndFilesTests
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic

    Private Shared Function Descendants(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(k) {k}.Concat(Descendants(k)))
    End Function

    ''' <summary>A left click at (x, y) on a control, as the mouse gives it (drops an item that follows the mouse).</summary>
    Private Shared Sub Click(target As Control, x As Integer, y As Integer)
        For Each m In {"OnMouseMove", "OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(m, Flags).Invoke(target, {New MouseEventArgs(If(m = "OnMouseMove", MouseButtons.None, MouseButtons.Left), 1, x, y, 0)})
        Next
    End Sub

    ''' <summary>After each test, a failed one too: its user stops answering and its windows close, so no later test meets them.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        User.Live.ToList().ForEach(Sub(u) u.Stop())
        Application.OpenForms.OfType(Of frmMain).Where(Function(m) Not m.InvokeRequired).ToList().ForEach(Sub(m) m.Dispose())
    End Sub

    ''' <summary>What the user does in each modal dialog the program opens on the test's thread (not another test's). A timer
    ''' on that thread finds the dialog; the answer runs from the message loop, so a dialog the answer opens is answered in its turn.</summary>
    Private Class User
        Public Shared ReadOnly Live As New List(Of User)
        Public FileName As String = "", TemplateName As String = "", PdfPage As Integer = 1, Reply As String = "Yes"
        Public ReadOnly Seen As New List(Of String)
        Private ReadOnly answered As New HashSet(Of Form), firstSeen As New Dictionary(Of Form, Date)
        Private ReadOnly timer As New Timer With {.Interval = 200}

        Public Sub New()
            AddHandler timer.Tick, AddressOf Look
            timer.Start()
            Live.Add(Me)
        End Sub

        Private Sub Look(sender As Object, e As EventArgs)
            For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) Not x.InvokeRequired AndAlso x.Modal AndAlso x.Visible AndAlso Not answered.Contains(x)).ToArray()
                Dim answer As Action = Nothing
                Select Case f.GetType().Name
                    Case "ErrorReport"
                        Dim r = CType(f, CYRINO.ErrorHandler.ErrorReport)
                        Seen.Add(r.FriendlyMessage & " " & r.MyException?.Message)
                        answer = AddressOf f.Close
                    Case "DialogForm" ' Mono's open file dialog: the name typed in, then Open (once its thumbnails are made:
                        ' Mono's dialog can deadlock when closed while it makes them)
                        If Not firstSeen.ContainsKey(f) Then firstSeen(f) = Date.Now
                        If Date.Now < firstSeen(f).AddSeconds(2) Then Continue For
                        Descendants(f).OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = FileName
                        answer = AddressOf Descendants(f).OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick
                    Case "ImageEditorDialog" ' it loads the file once activated; then the PDF page (rendered), then OK
                        Dim ok As Button = Member(f, "bOK"), pages As ComboBox = Member(Member(f, "cmbPageSelection"), "ComboBoxEx")
                        If Not ok.Enabled Then f.Activate() : Continue For
                        If CType(f, CYRINO.Imaging.ImageEditorDialog).SelectedPage <> PdfPage - 1 Then
                            If pages.SelectedIndex <> PdfPage - 1 Then f.BeginInvoke(Sub() pages.SelectedIndex = PdfPage - 1)
                            Continue For
                        End If
                        answer = AddressOf ok.PerformClick
                    Case "frmTemplateSave"
                        CType(Member(f, "ComboBox1"), ComboBox).Text = TemplateName
                        answer = AddressOf CType(Member(f, "bOK"), Button).PerformClick
                    Case "frmTemplateManager"
                        Seen.Add(f.Text & ": " & String.Join(",", CType(Member(f, "lvTemplates"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t)))
                        answer = AddressOf f.Close
                    Case Else ' a message box: Reply
                        answer = AddressOf Descendants(f).OfType(Of Button).First(Function(b) b.Text.Replace("&", "") = Reply).PerformClick
                End Select
                answered.Add(f)
                f.BeginInvoke(answer)
            Next
        End Sub

        Public Sub [Stop]()
            timer.Dispose()
            Live.Remove(Me)
        End Sub
    End Class

    ''' <summary>A PDF of 200 x 100 pt pages, each with a blue square (what the host's PDF import gets).</summary>
    Private Shared Sub WritePdf(fileName As String, pages As Integer)
        Dim objs As New List(Of String) From {"<</Type/Catalog/Pages 2 0 R>>",
            "<</Type/Pages/Count " & pages & "/Kids[" & String.Join(" ", Enumerable.Range(0, pages).Select(Function(i) (3 + 2 * i) & " 0 R")) & "]>>"}
        Dim draw As String = "0 0 1 rg 20 20 60 60 re f"
        For i = 0 To pages - 1
            objs.Add("<</Type/Page/Parent 2 0 R/MediaBox[0 0 200 100]/Contents " & (4 + 2 * i) & " 0 R>>")
            objs.Add("<</Length " & draw.Length & ">>stream" & vbLf & draw & vbLf & "endstream")
        Next
        Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf), offsets As New List(Of Integer)
        For i = 0 To objs.Count - 1
            offsets.Add(pdf.Length)
            pdf.Append((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
        Next
        Dim xref As Integer = pdf.Length
        pdf.Append("xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
        offsets.ForEach(Sub(o) pdf.Append(o.ToString("D10") & " 00000 n " & vbLf))
        pdf.Append("trailer<</Size " & (objs.Count + 1) & "/Root 1 0 R>>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
        File.WriteAllText(fileName, pdf.ToString(), Text.Encoding.ASCII)
    End Sub

    <Fact>
    Public Sub InsertRibbonPlacesEachItemWithItsData()
        Dim work As String = Nothing, main = StartOnShippedData(work), user As New User
        Dim ds = main.SelectedPage.DS, project As String = Path.Combine(work, "scratch", "PrintEditor")
        Dim last As Func(Of Object) = Function() ds.Objects.Item(ds.Objects.Count - 1)
        Dim insert As Func(Of Object, Object) = Function(item)
                                                    main.AppInsertCommand.Execute(CType(If(TypeOf item Is String, Member(main, item), item), ICommandSource))
                                                    Return last()
                                                End Function

        Assert.IsType(Of LabelGraphic)(insert("ButtonItem44"))
        Assert.IsType(Of NoteGraphic)(insert("btnToolsNotes"))
        user.FileName = Path.Combine(work, "note.txt")
        File.WriteAllText(user.FileName, "All fixtures at 8 ft.")
        main.ExecuteCommand("notefromfile", False)
        Assert.Equal("All fixtures at 8 ft.", CType(last(), NoteGraphic).Text)

        ' A 3 x 2 pick in the table size selector, which the Table button drops down whole.
        Dim selector As Control = Member(main, "TableSizeSelector1")
        CType(Member(main, "btnToolsTable"), ButtonItem).Expanded = True
        Assert.True(selector.Parent.ClientRectangle.Contains(selector.Bounds))
        Click(selector, 57, 38)
        Dim table = CType(last(), TableGraphic)
        Assert.Equal({3, 2}, {table.Columns.Count, table.Rows.Count})

        ' The schedules fill from the host's data sets in the project folder; the statistics gallery lists those files.
        Assert.Equal(3, CType(insert("ButtonItem27"), LuminaireLocations).Rows.Count)
        Assert.Equal(1, CType(insert("ButtonItem28"), PowerStatistics).Rows.Count)
        Assert.Equal(3, CType(insert("ButtonItem26"), SurfaceSchedule).Rows.Count)
        Dim stats = CType(Member(main, "btnStats"), ButtonItem).SubItems.Cast(Of BaseItem).Single(Function(i) i.Text = "Light Level Statistics")
        Assert.Equal(1, CType(insert(stats), LightLevelStatistics).Rows.Count)
        ' Without a validated photometry licence the luminaire schedule is refused with the licence message.
        Assert.IsNotType(Of LuminaireSchedule)(insert("ButtonItem29"))
        Assert.Contains("Could not load data for Luminaire Schedule. License key not found.", user.Seen)

        insert("btnTitleBlock")
        Assert.Single(ds.Objects.Cast(Of Object).OfType(Of TitleBlockGraphic))

        ' Drawing views: the gallery's direction reaches the new drawing, which draws the project geometry.
        Dim gallery = CType(CType(Member(main, "btnViews"), ButtonItem).SubItems(0), GalleryContainer)
        Dim east = CType(insert(gallery.SubItems.Cast(Of BaseItem).Single(Function(i) i.Text = "East")), IllustrationGraphic)
        Assert.Equal(IllustrationGraphic.IllustrationViews.East, east.View)
        Assert.True(east.DrawData.CollectionPolygon.ItemCount > 0)
        Click(ds, 250, 300)
        ' Views from views.xml: the snapshot of the host's view image, dropped low on the page.
        Dim view = CType(Member(main, "btnViewDropDown"), ButtonItem).SubItems.Cast(Of BaseItem).Single(Function(i) i.Text = "Perspective 1")
        GetType(BaseItem).GetMethod("OnClick", Flags).Invoke(view, {EventArgs.Empty})
        Dim snap = CType(last(), SnapShotGraphic)
        Assert.Equal("views\Perspective1.png", snap.AltDataSource)
        Assert.NotNull(snap.Image)
        Click(ds, 600, 520)

        ' Image and PDF page through the image editor dialog; the picked page is copied into the project.
        user.FileName = Path.Combine(work, "logo.png")
        Call New Drawing.Bitmap(40, 20).Save(user.FileName)
        Assert.Equal("import\logo.png", CType(insert("btnToolsImages"), ImageGraphic).ImageRef)
        user.FileName = Path.Combine(work, "sheet.pdf") : user.PdfPage = 2
        WritePdf(user.FileName, 2)
        Dim page = CType(insert("btnToolsPDF"), ImageGraphic)
        Assert.Equal("import\sheet_Page2.png", page.ImageRef)
        Assert.True(File.Exists(Path.Combine(project, "import", "sheet_Page2.png")))
        ' Browsing for the image leaves the default templates folder where it was.
        Assert.Equal(Path.Combine(work, "common") & "\Print Editor\Templates\Default\", main.DefDir)

        ' Every item on the page is drawn, also those after the drawings (Mono keeps no stale clip).
        Using bmp As New Drawing.Bitmap(ds.Width, ds.Height), g = Drawing.Graphics.FromImage(bmp)
            ds.GetType().GetMethod("DrawGrid", Flags).Invoke(ds, {g}) ' the page under the items, as the surface paints it
            Assert.Equal(ds.Objects.Count, ds.Objects.DrawObjects(g, ds.Zoom, False, ds.SurfaceBounds))
        End Using
        Assert.Single(user.Seen)
        user.Stop()
        main.Dispose()
    End Sub

    <Fact>
    Public Sub TableSizeGridCountsTheCellUnderThePointer()
        Dim t As New TableSizeSelector
        ' Cells are 16 px with 4 px spacing, so the second cell runs from 24 to 40.
        GetType(Control).GetMethod("OnMouseMove", Flags).Invoke(t, {New MouseEventArgs(MouseButtons.None, 0, 25, 25, 0)})
        Assert.Equal(New Drawing.Size(2, 2), t.TableSize)
        t.Dispose()
    End Sub

    <Fact>
    Public Sub DecliningAnOlderProjectLeavesTheEditorUsable()
        Dim work As String = Nothing, main = StartOnShippedData(work), user As New User With {.Reply = "No"}
        Dim older As String = Path.Combine(work, "older.xml")
        File.WriteAllText(older, File.ReadAllText(Path.Combine(main.ProjectDirectory, "Project.xml")).Replace("comp=""1""", "comp=""0"""))
        main.ProjectOpen(older)
        Assert.True(CType(Member(main, "ribbonControl1"), Control).Enabled)
        Assert.False(main.IsUpdating)
        user.Stop()
        main.Dispose()
    End Sub

    <Fact>
    Public Sub SaveReopenCloseAndTemplates()
        Dim work As String = Nothing, main = StartOnShippedData(work), user As New User
        Dim project As String = Path.Combine(work, "scratch", "PrintEditor"), templates As String = Path.Combine(work, "user", "Print Editor", "Templates")
        Dim sent As Func(Of String) = Function() File.ReadAllText(Path.Combine(project, "cmdfromprinteditor.txt")).Trim()
        Dim kinds As Func(Of frmMain, String()) = Function(m) m.PageForm.Pages.Cast(Of frmLayout.Page).Select(Function(p) String.Join(",", p.DS.Objects.Cast(Of Object).Select(Function(o) o.GetType().Name))).ToArray()

        main.AppInsertCommand.Execute(CType(Member(main, "ButtonItem44"), ICommandSource))
        Click(main.SelectedPage.DS, 400, 300)
        main.ExecuteCommand("synctitleblocks", False)
        Assert.False(main.ProjectProps.SyncTitleBlocks)
        main.ExecuteCommand("save", False)
        Assert.Equal("savecomplete", sent())
        Dim xml As String = File.ReadAllText(Path.Combine(project, "Project.xml"))
        Assert.Contains("<labelgraphic ", xml)
        Assert.Contains("<synctitleblocks>0</synctitleblocks>", xml)
        main.ExecuteCommand("saveas", False)
        Assert.Equal("SAVEASCOMPLETE", sent() & String.Concat(user.Seen)) ' with the report of a failed save, if there is one

        ' Templates: the selected label as a user template and as the default label; the page as a template and as the default page.
        main.SelectedPage.DS.SelectedObject = main.SelectedPage.DS.Objects.Item(main.SelectedPage.DS.Objects.Count - 1)
        user.TemplateName = "Room Label"
        main.PageForm.ExecuteCommand("saveobject", False, "")
        main.PageForm.ExecuteCommand("setdefaultobject", False, "")
        user.TemplateName = "Office Page"
        main.PageForm.ExecuteCommand("savepagetemplate", False, "")
        main.PageForm.ExecuteCommand("savepagedeftemplate", False, "")
        For Each f In {"Other/Room Label.xml", "Default/Label Graphic.xml", "Pages/Office Page.xml", "Default/page.xml"}
            Assert.True(File.Exists(Path.Combine(templates, f)), f)
        Next
        For Each c In {"tempmanpages", "tempmanuser", "tempmannote", "tempmantb"}
            main.ExecuteCommand(c, False)
        Next
        Assert.Equal({"Page Templates: Office Page,Plan with Notes", "User Templates: Room Label", "Note Templates: General Notes", "Title Block Templates: Border"}, user.Seen)

        ' Refresh: ask the host for an update, then reload the project from its data.
        main.ExecuteCommand("refreshgeo", False)
        Assert.Equal("updateproject", sent())
        Dim before = kinds(main)
        main.ExecuteCommand("refreshproj", False)
        Assert.Equal(before, kinds(main))

        ' Exit with changes: the user saves; the window closes.
        main.AppInsertCommand.Execute(CType(Member(main, "btnToolsNotes"), ICommandSource))
        Click(main.SelectedPage.DS, 100, 500)
        Dim pages = kinds(main)
        main.ExecuteCommand("exit", False)
        WaitFor(Function() main.IsDisposed, 10)
        Assert.True(main.IsDisposed)

        ' Reopened the way the host starts it again (its geometry and view files, then "updatecomplete"): the same pages and items.
        For Each d In {"resource", "views"}
            For Each f In Directory.GetFiles(Path.Combine(ShippedData(), "scratch", "PrintEditor", d))
                File.Copy(f, Path.Combine(project, d, Path.GetFileName(f)), True)
            Next
        Next
        File.WriteAllText(Path.Combine(project, "cmdfromvisual.txt"), "updatecomplete")
        main = New frmMain
        main.Show()
        WaitFor(Function() main.PageForm.Pages.Count >= 2, 90)
        Assert.Equal(pages, kinds(main))

        ' Save and close.
        main.ExecuteCommand("save2", False)
        WaitFor(Function() main.IsDisposed, 10)
        Assert.True(main.IsDisposed)
        Assert.Equal("savecomplete", sent())
        user.Stop()
    End Sub
End Class
