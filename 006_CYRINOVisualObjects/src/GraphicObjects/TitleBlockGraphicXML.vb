' Builds a title block from saved XML and copies field values from one title block to another.
' When the node names a template, FromXMLNode reads layout from the template file and reads field
' values from the original node. It recreates each panel child through the title block's object
' collection. It then points every object at the title block's design surface.
' CopyFieldsToTitleBlock gathers name and value pairs from panel children and passes them to the
' other block's SetFieldValue.
Imports CYRINO.GraphicObjects.Utility
Imports System.Xml
Imports CYRINO.GraphicObjects
Imports System.Drawing.Drawing2D
Imports CYRINO.GraphicObjects.Enums
Namespace GraphicObjects
Public Class TitleBlockGraphicXML
    Protected m_TitleBlock As TitleBlockGraphic
    Public Sub New(ByVal TitleBlock As TitleBlockGraphic)
        Me.m_TitleBlock = TitleBlock
    End Sub

    Public Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As FromXMLUtility, ByVal TitleBlock As TitleBlockGraphic)
        Dim x As XmlElement = Nothing
        Dim baseTemplate As String = ""
        With TitleBlock
            ' A missing template attribute throws on .Value and is swallowed, so baseTemplate
            ' stays empty and the node itself is read.
            Try
                baseTemplate = xmlNode.Attributes("template").Value
            Catch ex As Exception
            End Try

            If baseTemplate <> "" Then
                ' Template names resolve under Templates\Default in the application directory, and
                ' a missing file stops the load with an ApplicationException.
                baseTemplate = .DesignSurface.ApplicationDirectory & "Templates\Default\" & baseTemplate
                If IO.File.Exists(baseTemplate) = False Then Throw New ApplicationException("The title block template '" & baseTemplate & "' does not exist.")
                If (True) Then
                    ' The original node is cloned before xmlNode is replaced by the template's
                    ' node, because field values are read from this copy further down.
                    x = CType(xmlNode.Clone, XmlElement)
                    Dim t As New XmlDocument
                    t.Load(baseTemplate)
                    xmlNode = t.SelectSingleNode("/objects/titleblockgraphic")
                End If
            End If

            .FieldName = xmlNode.Attributes("fieldname").Value
            .Id = xU.GetInteger(xmlNode.Attributes("id").Value)
            If .Id = 0 Then
                .Id = .CreateNewId
            End If
            .Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)
            .SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))
            .SetSize(xU.GetSize(xU.GetElementValue("size", xmlNode)))
            .PageBorderWidth = CType(xU.GetInteger(xU.GetElementValue("pageborderwidth", xmlNode)), BorderStyles)
            .BorderStyle = CType(xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode)), BorderStyles)
            Try
                .BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))
            Catch ex As Exception
            End Try
            Try
                .FillColor = xU.GetRGB(xU.GetElementValue("fillcolor", xmlNode))
            Catch ex As Exception
            End Try


            .Dock = CType(xU.GetInteger(xU.GetElementValue("dock", xmlNode)), TitleBlockGraphic.DockTypes)
            Try
                ' panelpadding sets both directions at once; if reading it throws, the exception
                ' is swallowed and both paddings keep their current values.
                .PaddingHorizontal = xU.GetInteger(xU.GetElementValue("panelpadding", xmlNode))
                .PaddingVertical = xU.GetInteger(xU.GetElementValue("panelpadding", xmlNode))
            Catch ex As Exception
            End Try
            'these need to supercede the panelpadding value
            If .PaddingVertical < 2 And .PaddingHorizontal < 2 Then
                ' With panelpadding 5, both paddings are 5 and this block is skipped. With
                ' panelpadding 0 or 1, both stay below 2, so the separate horizontal and vertical
                ' elements are read instead.
                .PaddingHorizontal = xU.GetInteger(xU.GetElementValue("paddinghorizontal", xmlNode))
                .PaddingVertical = xU.GetInteger(xU.GetElementValue("paddingvertical", xmlNode))
            End If


            Try
                .PageSplit = CType(xU.GetInteger(xU.GetElementValue("pagesplit", xmlNode)), TitleBlockGraphic.PageSplits)

                If baseTemplate = "" Then   'If creating from a template the new TitleBlock and this one will both have the same Illustration
                    .PageNote = xU.GetElementValue("pagenote", xmlNode)     'so using the same PageNote here will leave orphaned pagenotegrahphics.
                End If
            Catch ex As Exception
            End Try
            Try
                .SizeWidth = xU.GetElementValue("sizewidth", xmlNode)
            Catch ex As Exception
            End Try

            ' Each child element's tag is the name CreateObjectFromName uses to create the panel
            ' object.
            Dim panelsNode As XmlNode = xU.GetNodeFromName("panels", xmlNode, -1)
            For Each iXML As XmlNode In panelsNode
                Dim newObj As GraphicObject = .ObjectCollection.CreateObjectFromName(iXML.Name)
                ' Container and design surface are set before parsing so the child's FromXMLNode
                ' can reach them, and set again afterwards in case parsing changed them.
                newObj.ContainerObject = TitleBlock
                newObj.DesignSurface = TitleBlock.DesignSurface
                newObj.FromXMLNode(iXML, xU)
                newObj.ContainerObject = TitleBlock
                newObj.DesignSurface = TitleBlock.DesignSurface
                .ObjectCollection.Add(newObj)
            Next

            If baseTemplate <> "" Then
                ' Each element under fields in the original node names a field and holds its value
                ' as text, so the template supplies the layout and the saved node supplies the
                ' content.
                Dim fieldsNode As XmlNode = xU.GetNodeFromName("fields", CType(x, XmlNode), -1)
                For Each iXML As XmlNode In fieldsNode
                    Dim tagname As String = iXML.Name
                    Dim fieldValue As String = iXML.InnerText
                    .SetFieldValue(tagname, fieldValue)
                Next
            End If


            'reset the design surface
            For Each obj In TitleBlock.ObjectCollection
                obj.DesignSurface = TitleBlock.DesignSurface
            Next


        End With
    End Sub


    ''' <summary>
    ''' Returns True if NewTB's SetFieldValue accepts at least one collected value. For example,
    ''' three values of which only one matches gives True.
    ''' </summary>
    Public Function CopyFieldsToTitleBlock(ByVal ThisTB As TitleBlockGraphic, ByVal NewTB As TitleBlockGraphic) As Boolean
        Dim found As Boolean = False
        Dim fieldValues As New List(Of fItem)
        With ThisTB
            For Each obj In ThisTB.ObjectCollection
                Dim f As fItem
                If obj.FieldName <> "" Then
                    f.Field = obj.FieldName
                    f.Value = obj.FieldValue
                End If
                ' Only children of panel objects are collected, and any panel or child whose field
                ' name is pages is skipped.
                If TypeOf obj Is PanelObject And obj.FieldName <> "pages" Then
                    Dim t As PanelObject = CType(obj, PanelObject)
                    For Each iobj In t.ObjectCollection
                        If iobj.FieldName <> "" And iobj.FieldName <> "pages" Then
                            Dim g As New fItem
                            g.Field = iobj.FieldName
                            g.Value = iobj.FieldValue
                            fieldValues.Add(g)
                        End If
                    Next
                End If
            Next
        End With
        For Each newF In fieldValues
            If NewTB.SetFieldValue(newF.Field, newF.Value) Then
                found = True
            End If
        Next
        Return found
    End Function

    ''' <summary>
    ''' Carries one field name and its value from one title block to the other.
    ''' </summary>
    Public Structure fItem
        Dim Field As String
        Dim Value As Object
    End Structure

End Class
End Namespace
