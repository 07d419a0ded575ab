Imports System.Drawing
Imports System.Reflection
Imports System.Windows.Forms
Imports CYRINO.GraphicObjects
Imports CYRINO.PrintEditor
Imports CYRINO.VisualObjects.GraphicObjects

''' <summary>
''' The main window, the page commands and the property ribbon, run through frmMain.ExecuteCommand
''' (what AppCommand runs for a ribbon item) on the shipped project.
''' </summary>
Public Class PagesAndEditTests

    ''' <summary>Runs action and answers the modal dialogs it opens, in turn: "button" clicks that button, "text|button" types the text first.</summary>
    Private Shared Sub Answering(ByVal action As Action, ParamArray answers() As String)
        ' The answers are used in the order given, one per tick, so a dialog opened by an earlier
        ' answer's click gets the next answer in the list.
        Dim queue As New Queue(Of String)(answers)
        ' A Windows Forms timer ticks on this thread, and its ticks still run while the action
        ' sits in a modal dialog's message loop; that is how the answers reach dialogs the action
        ' is blocked on.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   ' InvokeRequired keeps to this thread's forms, and Modal plus
                                   ' Visible picks an open dialog. Once the queue is empty,
                                   ' further dialogs are left alone.
                                   If Not f.InvokeRequired AndAlso f.Modal AndAlso f.Visible AndAlso queue.Count > 0 Then
                                       ' "Lighting Plan|OK" splits into {"Lighting Plan", "OK"},
                                       ' and a plain "Yes" splits into {"Yes"}, so a.Last() is
                                       ' always the button's text.
                                       Dim a() As String = queue.Dequeue().Split("|"c)
                                       ' Only the first TextBox among the form's direct controls
                                       ' gets the text.
                                       If a.Length = 2 Then f.Controls.OfType(Of TextBox)().First().Text = a(0)
                                       ' The ampersand of a mnemonic is dropped, so "&OK" matches
                                       ' "OK". First throws when no direct child button has that
                                       ' text.
                                       f.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = a.Last()).PerformClick()
                                       ' Stopping after one dialog keeps to one answer per tick,
                                       ' and the click may close the form, which changes OpenForms
                                       ' during the loop.
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            ' The action runs on this thread, so any dialog it opens is answered by the ticks
            ' above.
            action()
        Finally
            ' Disposing in Finally stops the timer even when the action throws, so leftover
            ' answers can't reach the dialogs of later steps.
            t.Dispose()
        End Try
        ' An empty queue shows that every expected dialog appeared and was answered.
        Assert.Empty(queue)
    End Sub

    ''' <summary>A mouse event at a point of the page, as the surface gets it from the mouse.</summary>
    Private Shared Sub Mouse(ds As CYRINO.DesignSurface.DesignSurface, ev As String, x As Integer, y As Integer, Optional b As MouseButtons = MouseButtons.Left)
        ' The page point gets the surface's bounds offset, scaled by 0.96, and is then turned into
        ' surface coordinates by gocTogsc.
        Dim p As Point = ds.gocTogsc(x + ds.SurfaceBounds.X * 0.96, y + ds.SurfaceBounds.Y * 0.96)
        ' The protected handler named by ev (OnMouseDown, OnMouseMove or OnMouseUp) is called
        ' through reflection with one click and no wheel delta.
        GetType(Control).GetMethod(ev, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ds, {New MouseEventArgs(b, 1, p.X, p.Y, 0)})
    End Sub

    <Fact>
    Public Sub PageCommandsWorkOnTheShippedProject()
        Dim work As String = Nothing
        Dim main As frmMain = StartOnShippedData(work)
        Dim lay As frmLayout = main.PageForm
        Try
            ' Home's groups that don't fit are narrowed to their overflow, so the last (Zoom) lies within the ribbon.
            Dim zoomGroup As Control = Member(main, "groupZoom")
            ' The group's right edge must lie between 1 and the parent's client width.
            Assert.InRange(zoomGroup.Right, 1, zoomGroup.Parent.ClientSize.Width)
            main.ExecuteCommand("pageadd", False)
            ' The shipped project has two pages, so pageadd makes the third one.
            Assert.Equal(3, lay.Pages.Count)
            Assert.NotEmpty(lay.SelectedPage.DS.Objects)      ' the default page template's items
            main.ExecuteCommand("pageaddblank", False)
            ' Pages(3) is the fourth page, the blank one; the count is now 4.
            Assert.Empty(lay.Pages(3).DS.Objects)
            lay.Page_Select(0)
            main.ExecuteCommand("pagecopy", False)
            ' Copying page 0 makes 5 pages and selects the copy, which holds page 0's three items.
            Assert.Equal(5, lay.Pages.Count)
            Assert.Equal(3, lay.SelectedPage.DS.Objects.Count)
            Answering(Sub() main.ExecuteCommand("pagerename", False), "Lighting Plan|OK")
            Assert.Equal("Lighting Plan", lay.SelectedPage.Text)
            main.ExecuteCommand("pageclear", False)
            Assert.Empty(lay.SelectedPage.DS.Objects)
            main.ExecuteCommand("undo", False)
            Assert.Equal(3, lay.SelectedPage.DS.Objects.Count)
            ' After the rename, clear and undo, the "Yes" answer confirms the removal, which
            ' leaves 4 pages.
            Answering(Sub() main.ExecuteCommand("pageremove", False), "Yes")
            Assert.Equal(4, lay.Pages.Count)

            lay.Page_Select(0)
            Dim ds As CYRINO.DesignSurface.DesignSurface = lay.SelectedPage.DS
            Dim zoom As Single = ds.Zoom
            main.ExecuteCommand("zoomin", False)
            Assert.True(ds.Zoom > zoom)
            main.ExecuteCommand("zoomout", False)
            main.ExecuteCommand("zoomfit", False)
            ' In, out and fit come back to the start zoom to two decimals, so the shipped page
            ' opens at its fit zoom.
            Assert.Equal(zoom, ds.Zoom, 2)
            main.ExecuteCommand("zoomwindow", False)
            Assert.Equal(Enums.GripTypes.ZoomRectangle, ds.DragType)
            main.ExecuteCommand("arrow", False)

            Dim note As GraphicObject = ds.Objects.Cast(Of GraphicObject).First(Function(o) TypeOf o Is NoteGraphic)
            ds.SelectedObject = note
            main.ExecuteCommand("copy", False)
            main.ExecuteCommand("paste", False)
            ' Page 0 has 3 items, and the pasted note makes 4.
            Assert.Equal(4, ds.Objects.Count)
            main.ExecuteCommand("delete", False)            ' the pasted note, selected
            main.ExecuteCommand("undo", False)
            ' The delete took the count to 3 and the undo brings it back to 4; the redo button
            ' then offers that one step.
            Assert.Equal(4, ds.Objects.Count)
            Assert.StartsWith("&Redo up to 1 items", CType(Member(main, "bRedo"), DevComponents.DotNetBar.ButtonItem).Text)
            main.ExecuteCommand("redo", False)
            ' Redoing the delete takes the count back to 3.
            Assert.Equal(3, ds.Objects.Count)
            note = ds.Objects.Cast(Of GraphicObject).First(Function(o) TypeOf o Is NoteGraphic)
            ds.SelectedObject = note
            main.ExecuteCommand("cut", False)
            Assert.DoesNotContain(note, ds.Objects.Cast(Of GraphicObject))
            main.ExecuteCommand("paste", False)
            ' The pasted note is the selected object, which may not be the instance that was cut,
            ' so the test follows the selection.
            note = ds.SelectedObject
            Assert.IsType(Of NoteGraphic)(note)
            main.ExecuteCommand("sendtoback", False)
            ' Items are compared by Id, and the draw order runs from index 0 (back) to the last
            ' index (front).
            Assert.Equal(note.Id, ds.Objects(0).Id)
            main.ExecuteCommand("sendtofront", False)
            Assert.Equal(note.Id, ds.Objects(ds.Objects.Count - 1).Id)
            main.ExecuteCommand("itemlock", False)
            Assert.True(ds.SelectedObject.Locked)
            main.ExecuteCommand("selectall", False)
            Assert.Equal(ds.Objects.Count, ds.SelectedItems.Count)

            ' The shipped page snaps to the grid, so the toggle turns snapping off.
            main.ExecuteCommand("snaptoggle", False)
            Assert.False(ds.Surface.SnapToGrid)
            Dim snap As DevComponents.DotNetBar.ComboBoxItem = Member(main, "cmbSnap")
            snap.SelectedIndex = snap.Items.Count - 1
            main.ExecuteCommand("changesnap", False)
            Assert.True(ds.Surface.SnapToGrid)
            ' Invariant culture reads the combo's number with a dot, whatever the machine's
            ' locale.
            Assert.Equal(Single.Parse(snap.Items(snap.Items.Count - 1).ToString(), Globalization.CultureInfo.InvariantCulture), ds.Surface.SnapValue)
        Finally
            ' Disposing in Finally closes the window even after a failed assert.
            main.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PropertyRibbonEditsTheSelectedItem()
        Dim work As String = Nothing
        Dim main As frmMain = StartOnShippedData(work)
        Dim lay As frmLayout = main.PageForm
        Try
            Dim ds As CYRINO.DesignSurface.DesignSurface = lay.SelectedPage.DS
            Dim items As List(Of GraphicObject) = ds.Objects.Cast(Of GraphicObject).ToList()
            Dim note As NoteGraphic = items.OfType(Of NoteGraphic).First()
            ' Setting the selection stands for a click; it selects the property tab and the "text"
            ' editor.
            ds.SelectedObject = note                         ' a click on the note
            Assert.Equal("text", main.ToolBars.LastEditorKey)
            Assert.Same(Member(main, "propsRibbonTab"), CType(Member(main, "ribbonControl1"), DevComponents.DotNetBar.RibbonControl).SelectedRibbonTabItem)
            main.ExecuteCommand("setbold", False)
            main.ExecuteCommand("setitalic", False)
            main.ExecuteCommand("alignright", False)
            ' On a note, line weight "2" becomes BorderStyle 2.
            main.ExecuteCommand("lineweight", False, "2")
            main.ToolBars.ExecuteCommand("setfontname", True, "DejaVu Serif")
            main.ToolBars.ExecuteCommand("setfontsize", True, "14")
            main.ToolBars.ExecuteCommand("textcolor", True, Color.Red)
            main.ToolBars.ExecuteCommand("fillcolor", True, Color.Yellow)
            Assert.True(note.TextFont.Bold AndAlso note.TextFont.Italic)
            Assert.Equal("DejaVu Serif", note.TextFont.Name)
            Assert.Equal(14, note.TextFont.Size)
            Assert.Equal(Enums.TextAlignments.Right, note.TextAlign)
            Assert.Equal(2, note.BorderStyle)
            Assert.Equal(Color.Red.ToArgb(), note.TextColor.ToArgb())
            Assert.Equal(Color.Yellow.ToArgb(), note.FillColor.ToArgb())

            Dim tb As TitleBlockGraphic = items.OfType(Of TitleBlockGraphic).First()
            ds.SelectedObject = tb
            Assert.Equal("titleblock", main.ToolBars.LastEditorKey)
            main.ExecuteCommand("setitalic", False)
            ' On a title block, the same line-weight command sets PageBorderWidth instead.
            main.ExecuteCommand("lineweight", False, "3")
            Assert.True(tb.TextFont.Italic)
            Assert.Equal(3, tb.PageBorderWidth)

            Dim ill As IllustrationGraphic = items.OfType(Of IllustrationGraphic).First()
            ds.SelectedObject = ill
            Assert.Equal("illustration", main.ToolBars.LastEditorKey)
            Dim width As Single = ill.Width
            ' A 1/2 scale narrows the illustration.
            main.ToolBars.ExecuteCommand("scalefrom", True, "1/2")
            Assert.Equal("1/2", ill.ScaleFrom)
            Assert.True(ill.Width < width)
            ' The shipped illustration shows its scale, so this turns it off.
            main.ToolBars.ExecuteCommand("showscale", False, Nothing)
            Assert.False(ill.ShowScale)
            Dim masks As Boolean = ill.ShowMasks
            main.ExecuteCommand("showmasks", False)
            Assert.NotEqual(masks, ill.ShowMasks)
            main.ToolBars.ExecuteCommand("view", True, IllustrationGraphic.IllustrationViews.NE)
            Assert.Equal(IllustrationGraphic.IllustrationViews.NE, ill.View)
            ' A crop to a new view; the view follows the mouse and drops on the next click.
            Dim x As Integer = ill.X + ill.Width \ 4, y As Integer = ill.Y + ill.Height \ 4
            ' The click at a quarter of the way into the illustration selects it before the crop
            ' command.
            Mouse(ds, "OnMouseDown", x, y) : Mouse(ds, "OnMouseUp", x, y)
            main.ExecuteCommand("crop2", False)
            ' Dragging from (x, y) to (2x, 2y) marks the crop, and the new view is added last to
            ' the page's items.
            Mouse(ds, "OnMouseDown", x, y) : Mouse(ds, "OnMouseMove", x * 2, y * 2) : Mouse(ds, "OnMouseUp", x * 2, y * 2)
            Dim cropped As IllustrationGraphic = ds.Objects.OfType(Of IllustrationGraphic).Last()
            ' A move with no button pressed carries the new view along until the next click.
            Mouse(ds, "OnMouseMove", 300, 200, MouseButtons.None)
            Assert.NotEqual(New Point(0, 0), cropped.GetPosition())
            Mouse(ds, "OnMouseDown", 300, 200) : Mouse(ds, "OnMouseUp", 300, 200)
            Dim dropped As Point = cropped.GetPosition()
            Mouse(ds, "OnMouseMove", 50, 50, MouseButtons.None)
            ' After the drop, moving the mouse no longer moves the view.
            Assert.Equal(dropped, cropped.GetPosition())

            ' A table is added at (100, 600) from "3,2" and left selected.
            Assert.True(lay.AddObjectFromString("TableGraphic", True, 100, 600, "3,2"))
            Dim table As TableGraphic = CType(ds.SelectedObject, TableGraphic)
            Assert.Equal("table", main.ToolBars.LastEditorKey)
            Dim rows As Integer = table.Rows.Count, cols As Integer = table.Columns.Count
            main.ExecuteCommand("columnadd", False)
            main.ExecuteCommand("addrow", False)
            Assert.Equal(rows + 1, table.Rows.Count)
            Assert.Equal(cols + 1, table.Columns.Count)
            ' Each row has as many cells as the table has columns after the added column.
            Assert.All(table.Rows.Cast(Of TableRow), Sub(r) Assert.Equal(table.Columns.Count, r.Cells.Length))
            Answering(Sub() main.ExecuteCommand("fontreset", False), "Yes")
            ' After the confirmed reset, the note's size equals the table's font size times its
            ' scale, rounded to one decimal.
            Assert.Equal(Math.Round(table.TextFont.Size * table.Scale, 1), note.TextFont.Size, 1)

            Dim png As String = Path.Combine(work, "scratch", "PrintEditor", "views", "Perspective1.png")
            Assert.True(lay.AddObjectFromString("ImageGraphic", True, 500, 600, png))
            Dim image As ImageGraphic = CType(ds.SelectedObject, ImageGraphic)
            ' The crop data is set by hand, so removecrop has a 4×4 crop to clear.
            image.CropData = New CYRINO.DesignSurface.Drawing.Common.cropData With {.isCropped = True, .rect = New Rectangle(0, 0, 4, 4)}
            main.ExecuteCommand("removecrop", False)
            Assert.False(image.CropData.isCropped)
            ' The hidden "Product Images..." item's command reaches the image's editor, which has no case for it.
            Assert.False(lay.ExecuteCommand("updateproductimages", False, ""))
        Finally
            main.Dispose()
        End Try
    End Sub
End Class
