Imports System.Drawing
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.VisualObjects.GraphicObjects
Imports CYRINO.VisualObjects.GraphicObjects.Editors

Namespace CYRINO006
    ''' <summary>
    ''' This class is in the same xUnit collection as the schedule tests, so the two never run in
    ''' parallel.
    ''' </summary>
    <Collection("CYRINO006")>
    Public Class TitleBlockTests
        <Fact>
        Public Sub FieldsAndColourSurviveAnXmlRoundTrip()
            Dim ds = IllustrationTests.NewSurface()
            Dim tb As New TitleBlockGraphic With {.DesignSurface = ds}
            Dim panel As New PanelObject(ds) With {.DesignSurface = ds}
            panel.ObjectCollection.Add(New LabelGraphic With {.FieldName = "projectname", .DesignSurface = ds})
            tb.ObjectCollection.Add(panel)
            ds.Objects.Add(tb)
            ' The field is reached through the panel to the nested label that carries
            ' "projectname", and the call is expected to return True.
            Assert.True(tb.SetFieldValue("projectname", "Office 2"))
            Assert.True(New TitleBlockEditor(tb, ds).Command("textcolor", False, Color.Red))

            Dim doc As New Xml.XmlDocument
            Dim node = tb.ToXMLNode(doc, New ToXMLUtility(doc), Enums.XMLSaveModes.Full)
            Dim copy As New TitleBlockGraphic With {.DesignSurface = ds}
            copy.FromXMLNode(node, New FromXMLUtility)
            ' The copy rebuilds the panel and its label in their saved order, so index 0 inside
            ' index 0 finds the label again.
            Dim lbl = CType(CType(copy.ObjectCollection(0), PanelObject).ObjectCollection(0), LabelGraphic)
            Assert.Equal("Office 2", lbl.Text)
            Assert.Equal(Color.Red.ToArgb(), lbl.TextColor.ToArgb())
            Assert.Equal(tb.Dock, copy.Dock)

            ' The blank is loaded from the same node, then its field is changed so the copy of
            ' fields below has something to overwrite.
            Dim blank As New TitleBlockGraphic With {.DesignSurface = ds}
            blank.FromXMLNode(node, New FromXMLUtility)
            Assert.True(blank.SetFieldValue("projectname", "Other"))
            ' The method is called on tb with tb as the source, and writes "Office 2" back over
            ' "Other" in the blank.
            Assert.True(tb.CopyFieldsToTitleBlock(tb, blank))
            Assert.Equal("Office 2", CType(CType(blank.ObjectCollection(0), PanelObject).ObjectCollection(0), LabelGraphic).Text)

            ' A clone holds copies of the panels in a collection of its own; the source keeps its one panel.
            Dim twin = CType(tb.Clone(), TitleBlockGraphic)
            Assert.Equal(1, tb.ObjectCollection.Count)
            Assert.Equal(1, twin.ObjectCollection.Count)
            Assert.NotSame(panel, twin.ObjectCollection(0))
        End Sub

        <Fact>
        Public Sub FourSectionsDrawsItsVerticalSplitWhereSideBySideDoes()
            Dim ds = IllustrationTests.NewSurface()
            ' Builds a fresh title block for one split mode, computes its draw data, and returns
            ' the X of the first point of its first polyline.
            Dim splitX = Function(split As TitleBlockGraphic.PageSplits)
                             Dim tb As New TitleBlockGraphic With {.DesignSurface = ds, .PageSplit = split}
                             tb.UpdateDrawData(Nothing)
                             Return tb.DrawData.CollectionPolyline.PolylineCollection(0).DrawingPoints(0).X
                         End Function
            ' Four sections must place its vertical split at the same X as side by side.
            Assert.Equal(splitX(TitleBlockGraphic.PageSplits.SideBySide), splitX(TitleBlockGraphic.PageSplits.FourSections))
        End Sub
    End Class
End Namespace
