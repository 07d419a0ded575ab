Imports System.Drawing
Imports System.Reflection
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Editors

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class EditorTests
        <Fact>
        Public Sub LabelEditorCommandsSetFontAlignmentAndFill()
            Dim ds As New TestSurface()
            Dim lbl = ds.Place(New LabelGraphic, 48, 48)
            Dim ed As New LabelGraphicEditor(lbl, ds)
            Dim changes As Integer = 0
            ' Counts only Changed notifications from the surface, so the final total shows how
            ' many of the commands raised one.
            AddHandler ds.ObjectEditorChanged, Sub(s, e) If e.Type = CYRINO.DesignSurface.ObjectEditorChanged.StatusTypes.Changed Then changes += 1
            ' Command returns True when it recognizes the name; the second argument is False in
            ' every call here, and the third, where given, is the value the command applies.
            Assert.True(ed.Command("SetBold", False))
            Assert.True(ed.Command("aligncenter", False))
            ' Setting a fill colour is expected also to switch the fill style to Fill, which the
            ' assertions below check.
            Assert.True(ed.Command("fillcolor", False, Color.Yellow))
            Assert.True(lbl.TextFont.Bold)
            Assert.Equal(Enums.TextAlignments.Center, lbl.TextAlign)
            Assert.Equal(Enums.FillStyles.Fill, lbl.FillStyle)
            ' An unknown name returns False, and because the total below stays at 3 it also raises
            ' no Changed notification.
            Assert.False(ed.Command("nosuchcommand", False))
            Assert.Equal(3, changes)
        End Sub

        <Fact>
        Public Sub CalloutEditorCommandsSetTextAndLineWeight()
            Dim ds As New TestSurface()
            Dim c = ds.Place(New LineCalloutGraphic, 48, 48)
            Dim ed As New LineCalloutEditor(c, ds)
            Assert.True(ed.Command("text", False, "Note 2"))
            Assert.True(ed.Command("lineweight", False, 3))
            Assert.Equal("Note 2", c.Text)
            Assert.Equal(3, c.LineWidth)
        End Sub

        <Fact>
        Public Sub ImageEditorRemovesTheCropAndScalesToAnArchitecturalScale()
            Dim ds As New TestSurface()
            Dim img = ds.Place(New ImageGraphic With {.Image = New Bitmap(200, 100)}, 48, 48)
            img.SetCropData(True, New Rectangle(0, 0, 50, 50), New Rectangle(0, 0, 50, 50))
            ' Drawing once is what produces CropImage from the crop data, so the removal below has
            ' a cached crop image to clear.
            Render(img).Dispose()
            Assert.NotNull(img.CropImage)
            Dim ed As New ImageGraphicEditor(img, ds)
            ed.Command("removecrop", False)
            Assert.False(img.CropData.isCropped)
            Assert.Null(img.CropImage)
            ' Once the crop is gone the 200 by 100 bitmap's two-to-one shape returns, so the
            ' height is half the width.
            Assert.Equal(img.Width / 2, img.Height)
            ' With the real size set to 192 inches, scaling to 8 is expected to give a width of
            ' 192 and to record 8 as ScaleTo.
            img.actualSizeInInches = 192
            ed.Command("scaleto", False, 8.0F)
            Assert.Equal(192.0, img.Width)
            Assert.Equal(8.0F, img.ScaleTo)
        End Sub

        <Fact>
        Public Sub TableEditorAddsRowsAndColumnsAndHidesARow()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, "<dataset><row id='1'><a>x</a></row><row id='2'><a>y</a></row></dataset>")
            Render(t).Dispose()
            Dim ed As New TableGraphicEditor(t, ds)
            ' The new row is appended at index 2, after the two loaded rows, and starts with empty
            ' cells.
            ed.Command("addrow", False)
            Assert.Equal(3, t.Rows.Count)
            Assert.Equal("", t.Rows(2).Cells(0).Text)
            t.SelectedColumn = t.Columns(0)
            ' The column goes in just after the selected first column, so index 1 holds it and
            ' every row grows to three cells.
            ed.Command("columnadd", False)
            Assert.Equal("New Column", t.Columns(1).HeaderText)
            Assert.Equal(3, t.Rows(0).Cells.Length)
            ' The row argument is passed as text; hiding with "1" affects Rows(1), and the unhide
            ' call below makes that same row visible again.
            ed.Command("hidethisrow", False, "1")
            Assert.False(t.Rows(1).Visible)
            ed.Command("unhidethisrow", False, "-2")
            Assert.True(t.Rows(1).Visible)
        End Sub

        <Fact>
        Public Sub TableEditorColumnCommandsReportHandledAndLeaveOtherColumnsAlone()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, "<dataset><row id='1'><a>x</a><b>2</b></row></dataset>")
            Render(t).Dispose()
            Dim ed As New TableGraphicEditor(t, ds)
            t.SelectedColumn = t.Columns(1)
            ' With column 1 selected, a vertical alignment command must not reach the cells of
            ' column 0.
            ed.Command("valignbottom", False)
            Assert.NotEqual(Enums.VerticalAlignments.Far, t.Rows(0).Cells(0).TextVerticalAlign)
            ' A column_ command built from a column key hides that column and reports itself
            ' handled; the second case uses a column inserted after the editor was made.
            Assert.True(ed.Command("column_b", False))
            Assert.False(t.Columns(1).Visible)
            t.InsertColumn(2, "c")
            Assert.True(ed.Command("column_" & t.Columns(2).ColumnKey, False))
            Assert.False(t.Columns(2).Visible)
        End Sub

        <Fact>
        Public Sub SetActualScaleDialogTurnsFeetIntoInchesOverTheImageWidth()
            Dim ds As New TestSurface()
            Dim img = ds.Place(New ImageGraphic With {.Image = New Bitmap(800, 400)}, 48, 48)
            img.SetSize(New Size(800, 400), True)
            ' The dialog is set up as the host would set it: 200 pixels picked on an image 800
            ' pixels wide.
            Using f As New CYRINO.frmTemplateSave With {.surface = ds, .img = img, .selectedPixelValue = 200}
                f.Controls.Find("TextBox1", True)(0).Text = "2"
                ' The private OK handler is invoked by reflection, so no message loop is needed.
                f.GetType().GetMethod("bOK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(f, {Nothing, EventArgs.Empty})
                Assert.Equal(Windows.Forms.DialogResult.OK, f.DialogResult)
                ' Two feet is 24 inches over 200 pixels; the 800-pixel width is 4 times that, so
                ' 24 × 4 = 96 inches.
                Assert.Equal(96.0F, f.actualSizeInInches)
            End Using
        End Sub
    End Class
End Namespace
