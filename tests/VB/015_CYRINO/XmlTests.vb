Imports System.Drawing
Imports System.Xml
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility

Namespace CYRINO015
    <Collection("CYRINO015")>
    Public Class XmlTests
        ''' <summary>
        ''' Builds one item of each kind; the panel holds a label of its own, and the bound table is
        ''' already placed on the surface by BoundTable.
        ''' </summary>
        Private Shared Function Items(ds As TestSurface) As GraphicObject()
            Dim pic As New Bitmap(40, 20)
            Dim panel As New PanelObject(ds)
            panel.ObjectCollection.Add(New LabelGraphic With {.Text = "in panel"})
            Return {New LabelGraphic With {.Text = "label"}, New NoteGraphic With {.Text = "note"},
                    New LineCalloutGraphic With {.Text = "callout"}, New LineGraphic,
                    New ImageGraphic With {.Image = pic}, New IconGraphicObject With {.Image = pic},
                    panel, BoundTable(ds, "<dataset><row id='1'><a>x</a><b>2</b></row></dataset>")}
        End Function

        <Fact>
        Public Sub EveryItemTypeComesBackFromXmlStringAsTheSameType()
            Dim ds As New TestSurface()
            Dim tu As New ToXMLUtility
            For Each item In Items(ds)
                ' Only items not yet on a surface are placed, so the table is not added a second
                ' time.
                If item.DesignSurface Is Nothing Then ds.Place(item, 48, 96)
                ' Each item is drawn before it is written, so its drawn state exists when it is
                ' serialized.
                Render(item).Dispose()
                Dim xml As String = tu.XMLStringFromObject(item, Enums.XMLSaveModes.Full)
                Dim doc As New XmlDocument : doc.LoadXml(xml)
                ' The written XML has an objects root; the first item read back from it is
                ' compared with the original.
                Dim back As GraphicObject = New ObjectsFromXML().ObjectsFromXMLNode(ds, False, doc.SelectSingleNode("/objects"), False)(0)
                Assert.IsType(item.GetType(), back)
                ' Position must survive the round trip; the message names the type and where it
                ' came back.
                Assert.True(item.X = back.X AndAlso item.Y = back.Y, item.TypeName & " at " & back.X & "," & back.Y)
                ' Select Case True runs only the first case whose type test holds.
                Select Case True
                    Case TypeOf item Is LabelGraphic : Assert.Equal(DirectCast(item, LabelGraphic).Text, DirectCast(back, LabelGraphic).Text)
                    Case TypeOf item Is LineCalloutGraphic : Assert.Equal(DirectCast(item, LineCalloutGraphic).Text, DirectCast(back, LineCalloutGraphic).Text)
                    Case TypeOf item Is ImageGraphic : Assert.Equal(New Size(40, 20), DirectCast(back, ImageGraphic).Image.Size)
                    Case TypeOf item Is PanelObject : Assert.Equal("in panel", DirectCast(DirectCast(back, PanelObject).ObjectCollection(0), LabelGraphic).Text)
                    Case TypeOf item Is TableGraphic : Assert.Equal("x", DirectCast(back, TableGraphic).Rows(0).Cells(0).Text)
                End Select
            Next
        End Sub

        <Fact>
        Public Sub AnIconBoundToADataSourceGetsItsImageBackFromXml()
            Dim ds As New TestSurface()
            Using pic As New Bitmap(30, 20) : pic.Save(ds.WorkingDirectory & "logo.png", Drawing.Imaging.ImageFormat.Png) : End Using
            Dim icon = ds.Place(New IconGraphicObject With {.Image = New Bitmap(30, 20), .DataSource = "logo.png"}, 48, 48)
            Dim doc As New XmlDocument
            ' A panel or title block reads its items this way, without reloading their data sources.
            Dim copy As New IconGraphicObject With {.DesignSurface = ds}
            ' The copy reads the XML directly, so the 30 by 20 image has to come from the XML
            ' itself.
            copy.FromXMLNode(icon.ToXMLNode(doc, New ToXMLUtility(doc), Enums.XMLSaveModes.Full), New FromXMLUtility)
            Assert.Equal(New Size(30, 20), copy.Image.Size)
        End Sub

        <Fact>
        Public Sub AnImageBoundToAMissingFileReportsItsDataNotLoaded()
            Dim ds As New TestSurface()
            Using pic As New Bitmap(30, 20) : pic.Save(ds.WorkingDirectory & "logo.png", Drawing.Imaging.ImageFormat.Png) : End Using
            Dim img = ds.Place(New ImageGraphic With {.DataSource = "missing.png"}, 48, 48)
            ' A DataSource naming a missing file makes LoadDataSet return False.
            Assert.False(img.LoadDataSet(False))
            ' With no views.xml beside the page either, the copy loads and shows the placeholder.
            Dim doc As New XmlDocument
            Dim copy As New ImageGraphic With {.DesignSurface = ds}
            copy.FromXMLNode(img.ToXMLNode(doc, New ToXMLUtility(doc), Enums.XMLSaveModes.Full), New FromXMLUtility)
            Assert.Null(copy.Image)
            ' Once the DataSource names the saved PNG, loading succeeds.
            img.DataSource = "logo.png"
            Assert.True(img.LoadDataSet(False))
        End Sub

        <Fact>
        Public Sub ObjectsFromXmlFileAndStringAddTheItemsToTheSurface()
            Dim ds As New TestSurface()
            Dim lbl = ds.Place(New LabelGraphic With {.Text = "from file"}, 10, 10)
            Dim f As String = ds.WorkingDirectory & "items.xml"
            File.WriteAllText(f, New ToXMLUtility().XMLStringFromObject(lbl, Enums.XMLSaveModes.Full))
            ' Reading from the file appends the label to the surface, which then holds the
            ' original and the loaded copy at index 1.
            Dim loaded = New ObjectsFromXML().ObjectsFromXMLFile(ds, False, f)
            Assert.Equal(2, ds.Objects.Count)
            Assert.Same(loaded(0), ds.Objects(1))
            ' GetObjectFromXMLFile returns the item without adding it to the surface, as the count
            ' of 3 after the paste below shows.
            Assert.Equal("from file", DirectCast(New ObjectsFromXML().GetObjectFromXMLFile(ds, Nothing, f), LabelGraphic).Text)
            ' Reading from a string with the flag set adds a third item, sets NewItemAdded and
            ' selects the pasted item.
            Dim pasted = New ObjectsFromXML().ObjectsFromXMLString(ds, True, File.ReadAllText(f))
            Assert.Equal(3, ds.Objects.Count)
            Assert.True(ds.NewItemAdded)
            Assert.Same(pasted(0), ds.SelectedObject)
        End Sub
    End Class
End Namespace
