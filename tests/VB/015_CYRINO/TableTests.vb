Imports System.Drawing
Imports CYRINO.GraphicObjects

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class TableTests
        ''' <summary>
        ''' Row 1 begins a group whose children are rows 2 and 3 (parentid 1); row 4 stands alone
        ''' outside the group.
        ''' </summary>
        Private Const Groups As String = "<dataset><row id='1' begingroup='1'><a>Group A</a></row><row id='2' parentid='1'><a>A1</a><b>3</b></row>" &
            "<row id='3' parentid='1'><a>A2</a><b>4</b></row><row id='4'><a>B</a><b>5</b></row></dataset>"

        <Fact>
        Public Sub LoadDataSetFillsRowsByColumnKeyAndHidesColumns()
            Dim ds As New TestSurface()
            ' Elements are placed by column key, not document order, so b before a still gives
            ' Lamp then 12; the columns block hides column a.
            Dim t = BoundTable(ds, "<dataset><columns><column><key>a</key><hidden>1</hidden></column></columns>" &
                                   "<row id='7'><b>12</b><a>Lamp</a></row><row id='8'><a>Pole</a></row></dataset>")
            Assert.Equal(2, t.Rows.Count)
            Assert.Equal({"Lamp", "12"}, t.Rows(0).Cells.Select(Function(c) c.Text).ToArray())
            ' The row ID comes from the row's id attribute.
            Assert.Equal(8, t.Rows(1).ID)
            Assert.False(t.Columns(0).Visible)
            ' A DataSource naming a file that does not exist makes LoadDataSet return False.
            Assert.False(New TableGraphic With {.DesignSurface = ds, .DataSource = "missing.xml"}.LoadDataSet(True))
        End Sub

        <Fact>
        Public Sub DrawLaysOutEveryRowAndGrowsTheTableToFit()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            Render(t).Dispose()
            Assert.Equal(3, t.lastRowIndex)
            Assert.True(t.LastRowVisible)
            ' The table grows to the sum of its column widths, 120 + 60 = 180.
            Assert.Equal(180.0, t.Width)
            ' The last row's bottom edge, scaled, must fit inside the grown height.
            Assert.True(t.Rows(3).Cells(0).Bounds.Bottom * t.Scale <= t.Height)
            Assert.Equal(1 + 2 + 4 * 2 + 1, t.DrawData.CollectionPolygon.ItemCount)
        End Sub

        <Fact>
        Public Sub FilterShowsOnlyRowsWhoseColumnHoldsTheText()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            ' FilterColumn names a column by its header text; a1 matches A1, so case is ignored,
            ' and Group A does not contain a1.
            t.FilterColumn = "Name"
            t.FilterText = "a1"
            Assert.Equal({"A1"}, t.Rows.Cast(Of TableRow).Where(Function(r) r.Visible).Select(Function(r) r.Cells(0).Text).ToArray())
            ' Clearing the filter text shows all four rows again.
            t.FilterText = ""
            Assert.Equal(4, t.Rows.CountVisibleRows)
        End Sub

        <Fact>
        Public Sub CollapsingAGroupHidesItsChildRowsFromView()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            Render(t).Dispose()
            ' Collapsing the group row leaves only the group row and B in view, while lastRowIndex
            ' still reaches the final row, 3.
            t.SetRowExpand(False, t.Rows(0))
            Render(t).Dispose()
            Assert.Equal(2, t.totalRowsInView)
            Assert.Equal(3, t.lastRowIndex)
            t.SetRowExpand(True, t.Rows(0))
            Render(t).Dispose()
            Assert.Equal(4, t.totalRowsInView)
        End Sub

        <Fact>
        Public Sub AForcedHeightShowsFewerRowsAndScrollsDown()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            ' With forceHeight set the table keeps the given height of 60 instead of growing, so
            ' some rows fall outside it.
            t.forceHeight = True
            t.Height = 60
            Render(t).Dispose()
            Assert.False(t.LastRowVisible)
            Dim inView As Integer = t.totalRowsInView
            Assert.InRange(inView, 1, 3)
            ' Scrolling down one step moves the position and lets the last row, index 3, be drawn.
            t.ScrollDown(1)
            Assert.True(t.ScrollPosition > 0)
            Render(t).Dispose()
            Assert.Equal(3, t.lastRowIndex)
        End Sub

        <Fact>
        Public Sub ACellSpanningTwoColumnsCoversOnlyTheNextCell()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            t.Columns.Add(New TableColumn With {.HeaderText = "Note", .ColumnKey = "c", .ColumnWidth = 60})
            Dim row = t.Rows(1)
            ' The added third column gets a cell in row 1 before the first cell is made to span
            ' two columns.
            row.AddCell("n")
            row.Cells(0).ColumnSpan = 2
            Using bmp As New Bitmap(10, 10), g = Graphics.FromImage(bmp)
                ' Measuring the spanning cell is the step that marks the cells it covers as
                ' hidden.
                row.Cells(0).GetCellHeight(g, 120, 0, row, t, True, 1)
            End Using
            Assert.True(row.Cells(1).Hidden)
            Assert.False(row.Cells(2).Hidden)
        End Sub

        <Fact>
        Public Sub ARowWithMoreCellsThanColumnsIsMeasured()
            Dim ds As New TestSurface()
            Dim t = BoundTable(ds, Groups)
            ' Row 1 now holds three cells against only two columns.
            t.Rows(1).AddCell("extra")
            Using bmp As New Bitmap(10, 10), g = Graphics.FromImage(bmp)
                Assert.True(t.Rows(1).GetRowHeight(g, t, 1) > 0)
            End Using
        End Sub
    End Class
End Namespace
