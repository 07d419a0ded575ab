Imports System.Runtime.InteropServices
Imports System.Xml

''' <summary>
''' Class used by the PrintEditor to save print projects
''' </summary>
''' <remarks>Project files are written out as an XML formated document</remarks>
Public Class clsFileSave

    Private xd As New Xml.XmlDocument

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Saves the current project to disk
    ''' </summary>
    ''' <param name="FileName">The file to save the project to. Full path needed</param>
    ''' <remarks>The default file extension is .pprj</remarks>
    Public Sub Save(ByVal FileName As String)
        Progress.ProgressStart("Saving...", "Creating file...")
        ' Lets the progress window paint before the save blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()

        ' cStage is updated before each step and passed to ErrorHandle, so a failure report names
        ' the step that was running.
        Dim cStage As String = "Init Save"

        Try
            fMain.PageForm.UpDateTitleBlockStatus()
            ' The project file name is set before writing and stays set even if a later step
            ' fails.
            fMain.ProjectXMLFile = FileName

            cStage = "Start XML generator"

            xd.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><project></project>") 'create a new xml doc
            Dim pProject As System.Xml.XmlElement = CType(xd.SelectSingleNode("/project"), Xml.XmlElement)
            pProject.SetAttribute("xmlns:dt", "urn:schemas-microsoft-com:datatypes")
            cStage = "Save project properties"
            Dim x As New CYRINO.GraphicObjects.Utility.ToXMLUtility(xd)

            With fMain.ProjectProps
                pProject.SetAttribute("ver", System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString())
                pProject.SetAttribute("comp", fMain.intDocumentCompatability)
                ' Now.ToString follows the current culture, so the moddate text format depends on
                ' the machine's regional settings.
                pProject.SetAttribute("moddate", Now.ToString)

                pProject.AppendChild(xd.CreateElement("properties"))
                pProject.AppendChild(xd.CreateElement("pages"))

                'save out the project properties
                pProject = CType(xd.SelectSingleNode("/project/properties"), Xml.XmlElement)

                x.AddChildNode(pProject, "title", .Title)
                x.AddChildNode(pProject, "description", .Description)
                x.AddChildNode(pProject, "number", .DrawingNumber)
                x.AddChildNode(pProject, "company", .CompanyName)
                x.AddChildNode(pProject, "designer", .Designer)
                x.AddChildNode(pProject, "comments", .Comments)
                x.AddChildNode(pProject, "synctitleblocks", x.FromBoolean(.SyncTitleBlocks))

                'save out the pages
                Dim lPages As Xml.XmlNode = xd.SelectSingleNode("/project/pages")
                x.AddAttribute(lPages, "selected", fMain.PageForm.SelectedPageIndex)
                For Each p As frmLayout.Page In fMain.PageForm.Pages
                    ' Index is zero-based, so page index 0 of 3 shows as "page 1 of 3".
                    Progress.ProgressUpdate("Saving page " & (p.Index + 1) & " of " & fMain.PageForm.Pages.Count & "...")
                    lPages.AppendChild(CreateNodeFromPage(p, xd, x, CYRINO.GraphicObjects.Enums.XMLSaveModes.File))
                Next
            End With

            'save out the file
            Dim xmlWriter As New XmlTextWriter(FileName, Nothing)
            Try
                xmlWriter.Formatting = Xml.Formatting.Indented
                xd.Save(xmlWriter)
            Finally
                xmlWriter.Close()
            End Try

            ' Change flags are cleared only after the file itself has been written.
            For Each p As frmLayout.Page In fMain.PageForm.Pages
                For Each GO As CYRINO.GraphicObjects.GraphicObject In p.DS.Objects
                    GO.HasChanges = False
                Next
            Next

            'clean up
            xd = Nothing
            xmlWriter = Nothing
            x = Nothing

        Catch ex As Exception
            ' Errors are reported here and not rethrown, so the progress end and the "Project
            ' Saved" panel text run whether or not the save succeeded.
            ErrorHandle("Error while saving the print project.", ex, "", cStage, False, True)
        End Try
        Progress.ProgressEnd()
        fMain.Panel1("Project Saved")
    End Sub
    ''' <summary>
    ''' Creates a node from the passed page and DesignSurface in the document
    ''' </summary>
    ''' <param name="page">The page to create the node form </param>
    ''' <param name="xd">The System.Xml.XmlDocument to use to create the node</param>
    ''' <returns>System.Xml.XmlElement that contains the new node</returns>
    ''' <remarks>The node is created with the passed document and returned so the caller can add it. Also stores the objects in the DesignSurface</remarks>
    Public Function CreateNodeFromPage(ByRef page As frmLayout.Page, ByVal xd As System.Xml.XmlDocument, ByVal xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, ByVal Mode As CYRINO.GraphicObjects.Enums.XMLSaveModes) As System.Xml.XmlElement
        ' The element is created in the passed document but not appended; the caller adds it.
        Dim xElement As System.Xml.XmlElement = xd.CreateElement("page")

        xU.AddAttribute(xElement, "name", page.Text)

        xU.AddAttribute(xElement, "uom", page.DS.Surface.UnitOfMeasure)
        xU.AddAttribute(xElement, "snap", xU.FromSingle(page.DS.Surface.SnapValue))
        xU.AddAttribute(xElement, "usesnap", xU.FromBoolean(page.DS.Surface.SnapToGrid))
        xU.AddAttribute(xElement, "lock", xU.FromBoolean(page.DS.Locked))

        'Add the page properties
        xU.AddAttribute(xElement, "iscustompaper", xU.FromBoolean(page.PageProps.IsCustomPaperSize))
        xU.AddAttribute(xElement, "printername", page.PageProps.PrinterName)
        xU.AddAttribute(xElement, "papername", page.PageProps.PaperName)
        xU.AddAttribute(xElement, "width", page.PageProps.PageWidth)
        xU.AddAttribute(xElement, "height", page.PageProps.PageHeight)
        xU.AddAttribute(xElement, "orient", page.PageProps.PageOrientation)
        xU.AddAttribute(xElement, "marginleft", page.PageProps.MarginLeft)
        xU.AddAttribute(xElement, "marginright", page.PageProps.MarginRight)
        xU.AddAttribute(xElement, "margintop", page.PageProps.MarginTop)
        xU.AddAttribute(xElement, "marginbottom", page.PageProps.MarginBottom)

        ' Preview thumbnails are only embedded in Painting mode; File mode saves no page image.
        If Mode = CYRINO.GraphicObjects.Enums.XMLSaveModes.Painting Then
            Dim i As Image = page.DS.SaveAsUtility.ToThumbNailImage(page.DS, 120)
            xU.AddImageChildNode(xElement, "previewimage", i, False)
            i.Dispose()
        End If

        Dim xChildNode As System.Xml.XmlNode
        For Each g As CYRINO.GraphicObjects.GraphicObject In page.DS.Objects
            xChildNode = g.ToXMLNode(xd, xU, Mode)
            xElement.AppendChild(xChildNode)
            ' Table data goes to a side file only in File mode, named after the object. For
            ' example, ProjectDirectory "C:\proj\" and name "Table1" give "C:\proj\Table1.xml".
            ' ProjectDirectory must therefore end with a separator, and tables sharing a name
            ' overwrite each other's file.
            If Mode = CYRINO.GraphicObjects.Enums.XMLSaveModes.File AndAlso TypeOf g Is CYRINO.GraphicObjects.TableGraphic Then
                CType(g, CYRINO.GraphicObjects.TableGraphic).SaveDataSet(fMain.ProjectDirectory & g.Name & ".xml")
            End If
        Next

        Return xElement

    End Function

    ''' <summary>
    ''' The node belongs to the new document created here, so a caller must ImportNode it before
    ''' appending it to any other XmlDocument.
    ''' </summary>
    Public Function SaveObjectWithPreviewImage(g As CYRINO.GraphicObjects.GraphicObject, ByVal DS As CYRINO.DesignSurface.DesignSurface) As System.Xml.XmlNode
        Dim xd As New Xml.XmlDocument
        Dim xU As New CYRINO.GraphicObjects.Utility.ToXMLUtility(xd)
        Dim xN As Xml.XmlNode = g.ToXMLNode(xd, xU, CYRINO.GraphicObjects.Enums.XMLSaveModes.Painting)

        Dim i As Image = DS.SaveAsUtility.ToThumbNailImage(g, 120)
        xU.AddImageChildNode(CType(xN, Xml.XmlElement), "previewimage", i, False)
        i.Dispose()

        Dim str As String = xN.InnerXml

        xU = Nothing
        xd = Nothing
        Return xN

    End Function


End Class
