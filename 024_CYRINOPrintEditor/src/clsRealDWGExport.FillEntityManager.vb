Imports GO = CYRINO.GraphicObjects

Partial Public Class clsRealDWGExport
    ''' <summary>
    ''' Hands every item of the page to the entity manager: a table as its frame and then its cell
    ''' texts (ExportTable), any other item (and a container's children) through its own drawing data.
    ''' </summary>
    Private Sub FillEntityManager(ByVal DS As DesignSurface.DesignSurface)
        For Each obj As GO.GraphicObject In DS.Objects
            Progress.ExportProgressUpdate("Exporting " & obj.Name & "...")
            If TypeOf obj Is GO.TableGraphic Then
                ExportTable(obj)
            Else
                GraphicObject_To_CAD(obj, obj.DrawData)
                If TypeOf obj Is GO.BaseContainer Then
                    For Each child As GO.GraphicObject In CType(obj, GO.BaseContainer).ObjectCollection
                        GraphicObject_To_CAD(child, child.DrawData)
                    Next
                End If
            End If
        Next
    End Sub
End Class
