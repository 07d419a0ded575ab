Imports System.Drawing
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.VisualObjects.GraphicObjects

Namespace CYRINO006
    ''' <summary>
    ''' Sharing the CYRINO006 xUnit collection keeps these tests from running in parallel with the
    ''' title block tests, which use the same kind of surface.
    ''' </summary>
    <Collection("CYRINO006")>
    Public Class ScheduleTests
        ''' <summary>Gives a schedule the columns and row templates its page template would, and places it.</summary>
        Private Shared Function Place(Of T As TableGraphic)(ds As Global.CYRINO.DesignSurface.DesignSurface, table As T, dataSource As String, keys As String(), ParamArray templates As String()) As T
            table.DesignSurface = ds
            table.DataSource = dataSource
            For Each k In keys
                ' Every column gets its key as both header text and column key, and a fixed width
                ' of 80.
                table.Columns.Add(New TableColumn With {.HeaderText = k, .ColumnKey = k, .ColumnWidth = 80})
            Next
            ' With no template names passed, DefaultIfEmpty still yields one row template named
            ' "default", so a table is never left without a template.
            For Each name In templates.DefaultIfEmpty("default")
                ' Each template row holds one cell per key and is built from the table's own font
                ' and Rows collection.
                table.RowTemplates.Add(New TableRow(keys.Length, table.TextFont, table.Rows) With {.Template = name})
            Next
            ds.Objects.Add(table)
            Return table
        End Function

        Private Shared Function Texts(table As TableGraphic, key As String) As String()
            ' The column is found by key, so the helper does not depend on where the key sits in
            ' the keys array.
            Dim i = table.GetColumnIndex(key)
            ' Reads that column's cell text from every row in row order, giving one string per
            ' row.
            Return table.Rows.Cast(Of TableRow).Select(Function(r) r.Cells(i).Text).ToArray()
        End Function

        <Fact>
        Public Sub BillsOfMaterialsListEachFixtureWithItsComponents()
            Dim ds = IllustrationTests.NewSurface()
            ' The first fixture's symbol names this file in its imageref, and the loaded table is
            ' expected to show it as an image.
            Call New Bitmap(20, 10).Save(ds.WorkingDirectory & "sym.png")
            ' Fixture A has two components. Fixture B has quantity 0 and no components, and the
            ' expected texts below give it no rows.
            File.WriteAllText(ds.WorkingDirectory & "Luminaire Schedule_Adv.xml",
                "<project><fixtures><fixture><quantity>2</quantity><type>A</type><symbol imageref='sym.png'/><packageimage/><components>" &
                "<component><catalog>LX-1</catalog><image/><description>Downlight</description></component>" &
                "<component><catalog>DR-2</catalog><image/><description>Driver</description></component></components></fixture>" &
                "<fixture><quantity>0</quantity><type>B</type><symbol/><packageimage/><components/></fixture></fixtures></project>")
            ' "symbol" is first, so column 0 is the symbol cell whose image is checked after
            ' loading.
            Dim keys = {"symbol", "type", "quantity", "packageimage", "image", "catalog"}
            For Each bom As TableGraphic In {Place(ds, New BomSchedule, "", keys, "fixture", "component", "component2"),
                                             Place(ds, New BomLuminaireSchedule, "", keys, "fixture", "component", "component2")}
                Assert.True(bom.LoadDataSet(True))
                ' Each of A's two components fills two rows of the catalog column, catalog then
                ' description, so 2 × 2 = 4 rows in all.
                Assert.Equal({"LX-1", "Downlight", "DR-2", "Driver"}, Texts(bom, "catalog"))
                Assert.Equal("2", Texts(bom, "quantity")(0))
                ' Fixture A's type cell spans all 4 of its component rows instead of repeating on
                ' each.
                Assert.Equal(4, bom.Rows(0).Cells(bom.GetColumnIndex("type")).RowSpan)
                Assert.NotNull(bom.Rows(0).Cells(0).Image)
            Next
        End Sub

        <Fact>
        Public Sub LuminaireScheduleLoadsItsRowsThenStopsAtThePhotometryLicence()
            Dim ds = IllustrationTests.NewSurface()
            File.WriteAllText(ds.WorkingDirectory & "Luminaire Schedule.xml",
                "<dataset><row id='1'><filename>Lamp A.ies</filename></row></dataset>")
            Dim sched = Place(ds, New LuminaireSchedule, "Luminaire Schedule.xml", {"filename", "distribution", "plot", "image", "manufacturer", "lumens", "lumensperlamp"})
            ' The flag is set to True first, so that loading can be seen to reset it.
            PhotometryTELDENO.modGlobal.IsValidated = True
            ' ThrowsAny accepts any exception type, so only the message is pinned down.
            Dim ex = Assert.ThrowsAny(Of Exception)(Function() sched.LoadDataSet(True))
            Assert.Contains("License key not found", ex.Message)
            Assert.False(PhotometryTELDENO.modGlobal.IsValidated)
            ' The file's single row is already in the table when the licence failure is raised.
            Assert.Equal({"Lamp A.ies"}, Texts(sched, "filename"))
        End Sub

        <Fact>
        Public Sub StatisticsAndLocationTablesFillFromTheirDatasets()
            Dim ds = IllustrationTests.NewSurface()
            For Each table As TableGraphic In {New LuminaireLocations, New SurfaceSchedule, New LightLevelStatistics, New PowerStatistics}
                ' Each table's Name serves both as the file name and as the data source. The last
                ' row is a "Total" row that is expected to load like any other row.
                File.WriteAllText(ds.WorkingDirectory & table.Name & ".xml", "<dataset><row id='1'><a>" & table.Name & "</a><b>1.5</b></row><row id='2'><a>Total</a><b>3</b></row></dataset>")
                Place(ds, table, table.Name & ".xml", {"a", "b"})
                Assert.True(table.LoadDataSet(True))
                Assert.Equal({table.Name, "Total"}, Texts(table, "a"))
            Next
        End Sub

        <Fact>
        Public Sub SnapShotKeepsItsViewImageReadOnlyAndRenamesItWhenEdited()
            Dim ds = IllustrationTests.NewSurface()
            ' An 80 × 40 bitmap gives an aspect ratio of 80 / 40 = 2.0 once it is loaded.
            Call New Bitmap(80, 40).Save(ds.WorkingDirectory & "plan.png")
            Dim snap As New SnapShotGraphic With {.DesignSurface = ds, .DataSource = "plan.png", .Text = "Plan"}
            ds.Objects.Add(snap)
            Assert.True(snap.LoadDataSet(True))
            Assert.Equal(2.0F, snap.AspectRatio)
            Dim doc As New Xml.XmlDocument
            Dim copy As New SnapShotGraphic With {.DesignSurface = ds}
            ' A full XML save and load into a fresh graphic must keep the read-only flag and the
            ' original image reference.
            copy.FromXMLNode(snap.ToXMLNode(doc, New ToXMLUtility(doc), Enums.XMLSaveModes.Full), New FromXMLUtility)
            Assert.True(copy.ImageIsReadonly)
            Assert.Equal("plan.png", copy.ImageRef)
            snap.ImageHasChanges()
            ' After an edit, the reference is rebuilt from Text and Id. With Text "Plan" and Id 5,
            ' it would be images\Plan5.png.
            Assert.Equal("images\Plan" & snap.Id & ".png", snap.ImageRef)
            ' The data source is cleared once the image is renamed.
            Assert.Equal("", snap.DataSource)
        End Sub
    End Class
End Namespace
