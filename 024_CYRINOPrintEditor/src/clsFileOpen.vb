' Loads a saved project from its XML file into the main form's page window. It builds each page's
' design surface from its page node, then refreshes the project's product photometry data.
' OpenProject drives the load: it reads the project attributes and properties, creates a blank
' page for each page node, fills that page through CreatePageFromXML, and calls UpdateProductData
' once, after the first page exists. UpdateProductData keeps a Products folder in the working
' directory in step with the rows of the luminaire schedule: it copies photometry files, renders
' cached polar plots, unpacks extra product files and prunes folders that no row names. The
' needUpdateCount and brandString fields carry brands whose databases are missing from that pass
' to the prompt at its end, and Option Compare Text makes the = and <> string comparisons here
' ignore case.
Option Compare Text

Public Class clsFileOpen

    ''' <summary>
    ''' WithEvents lets cOpenDrawData_StatusChanged below receive this object's StatusChanged events
    ''' through its Handles clause.
    ''' </summary>
    Private WithEvents cOpenDrawData As New CYRINO.VisualObjects.DesignSurface.Drawing.DrawDataFileOpen


    ''' <summary>
    ''' Receives status text from each ObjectsFromXML reader that CreatePageFromXML creates and
    ''' hooks up, and passes it to the shared progress display.
    ''' </summary>
    Private Sub StatusTextChanged(ByVal sender As Object, ByVal e As CYRINO.DesignSurface.StatusTextEventArgs)
        Progress.ProgressUpdate(e.Text)
    End Sub


    ''' <summary>
    ''' Returns the page index stored in the pages node's selected attribute. It returns 0 when the
    ''' file is missing, has no pages node, or the user declines an older format, and the caller is
    ''' left to select that page.
    ''' </summary>
    Public Function OpenProject(FileName As String, Optional ShowPrompt As Boolean = False) As Integer
        ' IsUpdating and the UI lock are released again at the end, or before the early exit when
        ' the user declines an older format.
        fMain.IsUpdating = True
        fMain.isStartingUp = True
        fMain.PageForm.MdiParent = fMain
        ' Existing pages are cleared before anything is read, so a declined or failed load leaves
        ' the page window without the previous project's pages.
        fMain.PageForm.Pages.Clear()
        fMain.LockUI(True)
        Try
            ' If the page window cannot be shown, the function returns 0 at once, before the UI is
            ' unlocked.
            fMain.PageForm.Show()
        Catch ex As Exception
            Return False
        End Try
        fMain.PageForm.WindowState = FormWindowState.Maximized

        ' Lets the maximised page window paint before the slower XML work starts.
        Application.DoEvents()


        Dim PCount, ActivePageIndex As Integer
        PCount = 0
        ActivePageIndex = 0

        Dim PageError As String = ""

        ' Project properties are edited through this local reference during the load and written
        ' back to fMain.ProjectProps at the end.
        Dim oldProjectProps As ProjectProperties = fMain.ProjectProps
        If System.IO.File.Exists(FileName) Then
            Dim lastStep As String = "Init1"

            Dim xml As New System.Xml.XmlDocument
            Dim xn As System.Xml.XmlNode
            Dim xu As New CYRINO.GraphicObjects.Utility.FromXMLUtility
            xu.WorkingDirectory = fMain.ProjectDirectory
            xu.ApplicationDirectory = fMain.ApplicationPath

            Progress.ProgressStart("Loading Project", "Creating project...")
            fMain.Panel1("Loading Project...")

            xml.Load(FileName)

            'Load project data
            xn = xml.SelectSingleNode("/project")
            ' The comp attribute holds the format number the file was saved with. A missing
            ' project node or attribute raises here, outside any Try, so the exception leaves
            ' OpenProject.
            Dim ProjectVersion As Integer = xn.Attributes.GetNamedItem("comp").Value

            ' moddate becomes the last-open date. UpdateProductData compares the project's
            ' LastOpenDate with the current time to decide whether to ask about product downloads.
            oldProjectProps.LastOpenDate = xn.Attributes.GetNamedItem("moddate").Value


            ' A file saved with a lower number than intDocumentCompatability prompts before
            ' loading, for example comp 3 when 4 is expected. Answering No unlocks the UI and
            ' returns 0 with no pages loaded.
            If (ProjectVersion < fMain.intDocumentCompatability) Then
                If MessageBox.Show("The current document file is in an older format. Would you like to load the file anyway?", fMain.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = System.Windows.Forms.DialogResult.No Then
                    xu = Nothing
                    xml = Nothing
                    fMain.LockUI(False)
                    fMain.IsUpdating = False
                    Exit Function
                End If
            End If

            'Retrieve project properties such as Title Block Sync and title block info
            xn = xml.SelectSingleNode("/project/properties")
            ' A missing properties node or synctitleblocks element is ignored, leaving the
            ' previous sync setting and toolbar button as they were.
            Try
                oldProjectProps.SyncTitleBlocks = xu.GetBoolean(xu.GetElementValue("synctitleblocks", xn))
                fMain.btnSyncTitleBlocks.Checked = oldProjectProps.SyncTitleBlocks
            Catch ex As Exception

            End Try

            ' LoadGeometryFile does no work and returns True. The handler reports any error
            ' without stopping the load.
            Try
                'Load the geometry file
                LoadGeometryFile()
            Catch ex As Exception
                ErrorHandle("File open error at LoadGeometryFile", ex, "", "", False, True)
            End Try

            'load any pages
            xn = xml.SelectSingleNode("/project/pages")
            If Not xn Is Nothing Then
                ' Once a pages node exists its selected attribute is required; a missing one
                ' raises outside any Try and leaves OpenProject.
                ActivePageIndex = CInt(xn.Attributes("selected").Value)
                ' Each child node becomes one page. When a step throws, the page number and
                ' lastStep are added to PageError, the blank page stays created, and the loop goes
                ' on, so one bad page does not stop the rest.
                For Each xn2 As System.Xml.XmlNode In xn
                    Try
                        lastStep = "Start Page"
                        Dim p As frmLayout.Page
                        ' PCount counts every page node tried, failed ones included, so it drives
                        ' both the progress text and the blank-project check below. For example,
                        ' three nodes with the second failing still give PCount 3, and no extra
                        ' blank page is added.
                        PCount = PCount + 1
                        p = fMain.PageForm.Page_CreateBlankPage()
                        Progress.ProgressUpdate("Creating page " & PCount & " of " & xn.ChildNodes.Count)

                        ' Product data is refreshed once per load, on the first page, because
                        ' UpdateProductData takes its paths from the selected page's surface and
                        ' so needs a page to exist.
                        If PCount <= 1 Then UpdateProductData()

                        lastStep = "create page from XML"
                        CreatePageFromXML(p, xn2, xu)

                        ' IsLoading and BeginUpdate hold off redrawing while the page size is
                        ' applied. EndUpdate then shows the result, and ZoomToFit fits it to the
                        ' window.
                        p.DS.IsLoading = True
                        p.DS.BeginUpdate()
                        'Update page settings 
                        lastStep = "update page bounds"
                        p.PageProps.UpDatePageSize(p.DS)

                        lastStep = "setup ds"
                        p.Undo.PrepareUndoPoint("Modified Page")
                        p.DS.Visible = True
                        p.DS.EndUpdate()
                        p.DS.ZoomToFit()

                        'update graphic for page tab
                        lastStep = "update UI"
                        ' The tab preview is drawn twice: once after the first fit, and again
                        ' after illustrations and datasets are refreshed and the surface is fitted
                        ' again.
                        fMain.PageForm.Page_UpdateTabPreview(p, False)

                        lastStep = "update page illustrations"
                        fMain.PageForm.UpdatePageIllustrations(p)

                        lastStep = "update datasets"
                        fMain.PageForm.UpdateDatasets(p)

                        lastStep = "update UI2"
                        p.DS.ZoomToFit(True)
                        p.DS.IsLoading = False
                        fMain.PageForm.Page_UpdateTabPreview(p, False)

                        lastStep = "update products button"

                    Catch ex As Exception
                        ' Each entry starts on a new line, for example "Page 2 - <message>,
                        ' (create page from XML)", which names the step where page 2 stopped.
                        PageError = PageError & vbNewLine & String.Format("Page {0} - {1}, ({2})", PCount, ex.Message, lastStep)
                    End Try
                Next


            End If
            xn = Nothing
            xml = Nothing

        Else
            'Load the geometry file (for newly created projects)
            Try
                LoadGeometryFile()
            Catch ex As Exception
                ErrorHandle("File open error at LoadGeometryFile.OpenFile", ex, "", "", False, True)
            End Try
        End If

        ' All page failures are reported together in one message after the loop, and then the main
        ' window is brought back to the front.
        If PageError <> "" Then
            ErrorHandle("Some page items could not be loaded.", Nothing, PageError, "", False, True)
            Application.DoEvents()
            fMain.Activate()
        End If

        ' No page was attempted, either because the file was missing or because it had no pages
        ' node. A blank page is created so the editor has a page, and product data is refreshed
        ' against it.
        If PCount = 0 Then
            fMain.AddDebugMessage("openproj2")
            'There are no pages, create a blank one
            Try
                fMain.AddDebugMessage("L4")
                fMain.PageForm.Page_New(False, "", False)
                fMain.AddDebugMessage("L5")
                UpdateProductData()
            Catch ex As Exception
                ErrorHandle("File open error at UpdateProductData", ex, "", "", False, True)
            End Try
        End If

        ' This write-back also runs when the file did not exist, so a new project keeps the
        ' properties it already had.
        fMain.ProjectProps = oldProjectProps
        fMain.ProjectXMLFile = FileName
        fMain.ToolBox.EditEnable = True
        fMain.AddDebugMessage("L6")
        fMain.PageForm.UpdatePageNumbering()

        ' External command polling is switched on, on a 5000 millisecond interval, only after all
        ' pages have been built.
        fMain.tmrExternalCommands.Interval = 5000
        fMain.tmrExternalCommands.Enabled = True
        fMain.LockUI(False)

        UpDatePagePreviews()

        fMain.SuperTabControl1.SelectedTabIndex = 5

        fMain.stageIsActive = True

        Progress.UpdateStatus("Updating views...")
        fMain.ToolBox.BuildViewsGallery()
        Progress.UpdateStatus("Updaing product data...")
        fMain.ToolBox.BuildProductImagesSpecSheets()
        Progress.UpdateStatus("Updaing project folder...")
        ' Eight-character bitmap names in these two folders that the project resources do not list
        ' are removed; CleanProjectFolder decides which files are kept.
        CleanProjectFolder(fMain.ProjectDirectory & "resource\")
        CleanProjectFolder(fMain.ProjectDirectory & "import\")
        Progress.UpdateStatus("")

        Return ActivePageIndex
    End Function

    ''' <summary>
    ''' Deletes .bmp files whose base name is exactly 8 characters and whose full path matches no
    ''' entry in bgImageFilesNames, ignoring case. Nothing is deleted when there are no project
    ''' resources or the list is empty. For example, an unlisted "1a2b3c4d.bmp" is deleted, while
    ''' "logo.bmp" is always kept. GetFiles is outside the Try, so a missing folder raises to the
    ''' caller, and a file that cannot be deleted is skipped.
    ''' </summary>
    Private Sub CleanProjectFolder(ByVal path As String)
        If IsNothing(fMain.ProjectResources) OrElse fMain.ProjectResources.bgImageFilesNames.Count <= 0 Then
            Exit Sub
        End If
        For Each cfile In IO.Directory.GetFiles(path, "*.bmp")
            Dim filename = IO.Path.GetFileNameWithoutExtension(cfile)
            Dim noDelete As Boolean = False
            If filename.Length = 8 Then
                For Each resFilename In fMain.ProjectResources.bgImageFilesNames
                    If cfile.ToLower = resFilename.ToLower Then
                        noDelete = True
                        Exit For
                    End If
                Next
                If noDelete = False Then
                    Try
                        IO.File.Delete(cfile)
                    Catch ex As Exception

                    End Try
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Re-runs the product refresh for the open project, then redraws every page so illustrations
    ''' and datasets pick up the new product files. The external command timer is restarted on the
    ''' same interval used after a load.
    ''' </summary>
    Public Sub RefreshProjectFromData()

        Progress.ProgressStart("Reloading Project", "Updating product data...")

        UpdateProductData()
        LoadGeometryFile()

        UpdateAllIllustrations()

        fMain.tmrExternalCommands.Interval = 5000
        fMain.tmrExternalCommands.Enabled = True


    End Sub

    ''' <summary>
    ''' Fills an existing page from one page node. The node's attributes set surface units, snap,
    ''' lock, paper and margins, and then the page's objects are read from the same node. Any
    ''' failure is rethrown as "Cannot create page." plus the last step reached, which OpenProject
    ''' records per page. The surface's update block is ended on both paths, and success returns
    ''' True.
    ''' </summary>
    Public Function CreatePageFromXML(page As frmLayout.Page, sn As System.Xml.XmlNode, xu As CYRINO.GraphicObjects.Utility.FromXMLUtility) As Boolean
        Dim lastStep As String = "init"
        Dim xo As New CYRINO.GraphicObjects.Utility.ObjectsFromXML
        ' A fresh reader gets the handler on each call, so status text from object loading reaches
        ' the progress display.
        AddHandler xo.StatusTextChanged, AddressOf StatusTextChanged
        page.DS.BeginUpdate()

        ' Objects are cleared first so the page holds only what this node describes.
        page.DS.Objects.Clear()

        page.DS.WorkingDirectory = fMain.ProjectDirectory
        page.DS.ApplicationDirectory = fMain.ApplicationPath
        Try
            lastStep = "Page Properties"
            fMain.Logging.LogEntry("CreatePageFromXML", "Page Properties")
            ' Attributes read outside an inner Try are required. A missing one gives a null
            ' reference, which the outer Catch turns into "Cannot create page" with the step name.
            page.Text = sn.Attributes("name").Value
            page.DS.Surface.UnitOfMeasure = CInt(sn.Attributes("uom").Value)
            page.DS.Surface.SnapValue = xu.GetSingle(sn.Attributes("snap").Value)
            page.DS.Surface.SnapToGrid = xu.GetBoolean(sn.Attributes("usesnap").Value)
            page.DS.Locked = xu.GetBoolean(sn.Attributes("lock").Value)
            ' A snap value of 0 is replaced with 0.125 so snapping has a non-zero step.
            If page.DS.Surface.SnapValue = 0 Then
                page.DS.Surface.SnapValue = 0.125
            End If
            ' iscustompaper is optional; when it is missing, the page keeps its current
            ' custom-paper flag.
            Try
                page.PageProps.IsCustomPaperSize = xu.GetBoolean(sn.Attributes("iscustompaper").Value)
            Catch ex As Exception

            End Try
            page.PageProps.PrinterName = sn.Attributes("printername").Value
            page.PageProps.PaperName = sn.Attributes("papername").Value
            page.PageProps.PageWidth = xu.GetSingle(sn.Attributes("width").Value)
            page.PageProps.PageHeight = xu.GetSingle(sn.Attributes("height").Value)
            page.PageProps.PageOrientation = CInt(sn.Attributes("orient").Value)

            lastStep = "Page Margins"
            fMain.Logging.LogEntry("CreatePageFromXML", "Page Margins")
            page.PageProps.MarginTop = xu.GetSingle(sn.Attributes("margintop").Value)
            page.PageProps.MarginBottom = xu.GetSingle(sn.Attributes("marginbottom").Value)
            page.PageProps.MarginLeft = xu.GetSingle(sn.Attributes("marginleft").Value)
            page.PageProps.MarginRight = xu.GetSingle(sn.Attributes("marginright").Value)

            'Load page objects
            lastStep = "ObjectsFromXMLNode"
            fMain.Logging.LogEntry("CreatePageFromXML", "ObjectsFromXMLNode")
            lastStep = "ObjectsFromXMLNode"
            Try
                ' Object-loading errors are wrapped with their message and stack trace, and then
                ' wrapped again by the outer Catch with the step name.
                xo.ObjectsFromXMLNode(page.DS, False, sn, True, False)
            Catch ex As Exception
                Throw New Exception("Cannot get object from xml. " & ex.Message & ", " & ex.StackTrace)
            End Try


            lastStep = "RemoveEmpty Objects"
            fMain.Logging.LogEntry("CreatePageFromXML", "RemoveEmpty Objects")
            Dim i As Integer = 0
            ' Image objects that hold no image are removed. Removing an item during For Each
            ' invalidates the enumerator, so after each removal Continue Do restarts the scan from
            ' the first object, and a full pass with no removal reaches Exit Do. At most 31
            ' objects are removed: with 40 empty images the loop stops when i reaches 31, leaving
            ' 9.
            Do
101:            For Each go As CYRINO.GraphicObjects.GraphicObject In page.DS.Objects
                    If TypeOf go Is CYRINO.GraphicObjects.ImageGraphic AndAlso CType(go, CYRINO.GraphicObjects.ImageGraphic).Image Is Nothing Then
                        page.DS.Objects.Remove(go)
                        i = i + 1
                        If i > 30 Then
                            Exit Do
                        End If
                        Continue Do
                    End If
                Next
                Exit Do
            Loop

            fMain.Logging.LogEntry("CreatePageFromXML", "DS.Update")

        Catch ex As Exception
            ' EndUpdate is called here and again after the Try rather than in a Finally, so each
            ' path ends the update block once before leaving.
            page.DS.EndUpdate()
            Throw New Exception("Cannot create page. " & ex.Message & "Source: " & lastStep)
        End Try
        page.DS.EndUpdate()
        xo = Nothing
        Return True

    End Function
    ''' <summary>
    ''' Reads the preview image from the previewimage element under a page file's page root. Any
    ''' failure, including a file with no page root, is rethrown with only the file name and method
    ''' name, without the original message.
    ''' </summary>
    Public Function GetPageImageFromXMLFile(Filename As String) As Image
        Dim img As Image = Nothing
        Dim xml As New System.Xml.XmlDocument
        Dim xn As System.Xml.XmlNode
        Dim xu As New CYRINO.GraphicObjects.Utility.FromXMLUtility
        xu.WorkingDirectory = fMain.ProjectDirectory
        xu.ApplicationDirectory = fMain.ApplicationPath
        Try
            xml.Load(Filename)
            xn = xml.SelectSingleNode("/page")
            img = xu.GetImage(xu.GetElementValue("previewimage", xn))
        Catch ex As Exception
            Throw New Exception("Cannot get image from xml file: " & Filename & ", " & "src: GetPageImageFromXMLFile")
        End Try

        xn = Nothing
        xml = Nothing
        Return img
    End Function
    ''' <summary>
    ''' Works like GetPageImageFromXMLFile, except that an objects root takes precedence. When that
    ''' root exists, the preview of its first child is used; otherwise the page root's preview is
    ''' read.
    ''' </summary>
    Public Function GetObjectImageFromXMLFile(Filename As String) As Image
        Dim img As Image = Nothing
        Dim xml As New System.Xml.XmlDocument
        Dim xn As System.Xml.XmlNode
        Dim xu As New CYRINO.GraphicObjects.Utility.FromXMLUtility
        xu.WorkingDirectory = fMain.ProjectDirectory
        xu.ApplicationDirectory = fMain.ApplicationPath
        Try
            xml.Load(Filename)
            xn = xml.SelectSingleNode("/objects")
            If Not xn Is Nothing Then
                img = xu.GetImage(xu.GetElementValue("previewimage", xn.ChildNodes(0)))
            Else
                xn = xml.SelectSingleNode("/page")
                img = xu.GetImage(xu.GetElementValue("previewimage", xn))
            End If
        Catch ex As Exception
            Throw New Exception("Cannot get image from xml file: " & Filename & ", " & "src: GetObjectImageFromXMLFile")
        End Try

        xn = Nothing
        xml = Nothing
        Return img
    End Function
    Public Function LoadGeometryFile() As Boolean
        'geometry is now loaded per page when a page is created.
        Return True
    End Function

    Public Sub UpDatePagePreviews()
        For Each p As frmLayout.Page In fMain.PageForm.Pages

        Next
    End Sub
    ''' <summary>
    ''' For each page, illustrations and datasets are refreshed first and the surface is then
    ''' redrawn through several refresh and invalidate calls. The tab preview is rebuilt last, from
    ''' the redrawn surface.
    ''' </summary>
    Public Function UpdateAllIllustrations() As Boolean

        For Each p As frmLayout.Page In fMain.PageForm.Pages
            fMain.PageForm.UpdatePageIllustrations(p)
            fMain.PageForm.UpdateDatasets(p)
            p.DS.Refresh()
            p.DS.ThrowPaintEvent()
            p.DS.InvalidateCanvas()
            p.DS.InvalidateNow()
            p.DS.Invalidate()

            fMain.PageForm.Page_UpdateTabPreview(p, False)
        Next
    End Function
    ''' <summary>
    ''' Counts schedule rows whose brand passes isABLBrand but has no local product database. It is
    ''' reset at the start of each UpdateProductData pass and zeroed again if the project was opened
    ''' recently.
    ''' </summary>
    Private needUpdateCount As Integer = 0
    ''' <summary>
    ''' Lists those brands separated by commas, built as "A, B, " during the pass and trimmed of the
    ''' final ", " before it is shown.
    ''' </summary>
    Private brandString As String = ""
    ''' <summary>
    ''' Runs only when "Luminaire Schedule.xml" exists in the selected page's working directory;
    ''' otherwise it returns without changing anything. Each row element names a photometry file,
    ''' and a row with no filename child falls back to iesfile. Failures in one row are swallowed so
    ''' the remaining rows still run.
    ''' </summary>
    Public Function UpdateProductData() As Boolean
        Dim DataSetFilename As String = fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Luminaire Schedule.xml", i As Integer, needs As Integer

        If System.IO.File.Exists(DataSetFilename) Then
            needs = 0
            Dim PDB As New CYRINO.ProductSelection.ProductDataBase(fMain.CommonRootDataDir)
            Dim xmlDataSet As New System.Xml.XmlDocument
            xmlDataSet.Load(DataSetFilename)

            Dim xu As New CYRINO.GraphicObjects.Utility.FromXMLUtility
            Dim photomTELDENO As New PhotometryTELDENO.PhotomTeldeno
            photomTELDENO.ValidateLicenseGUID("{00000000-0000-0000-0000-000000000000}{00000000-0000-0000-0000-000000000000}")
            ' Plot colours are applied before any parsing, so every polar plot rendered below uses
            ' them.
            SetImageStyles(photomTELDENO)

100:
            needUpdateCount = 0
            brandString = ""
            Dim xn As System.Xml.XmlNode = xmlDataSet.SelectSingleNode("/dataset")
            Dim RowCounter As Integer = 0
            ' totalCount counts every child node, while RowCounter counts only row elements, so
            ' the "x of y" text can end below y when the dataset holds other elements.
            Dim totalCount As String = xn.ChildNodes.Count
            For Each xn2 As System.Xml.XmlNode In xn
                Try
                    If xn2.Name = "row" Then
                        Dim ProductFilename As String

                        Progress.ProgressUpdate("Updating photometry " & RowCounter + 1 & " of " & totalCount)
                        Try
                            ProductFilename = xu.GetNodeFromName("filename", xn2, -1).InnerText
                        Catch ex As Exception
                            ProductFilename = xu.GetNodeFromName("iesfile", xn2, -1).InnerText
                        End Try

                        ' The folder name is the sanitised base name. If that folder is missing,
                        ' the raw base name with "_" turned into "." is tried instead, so
                        ' "ABC_1_2.ies" gives "ABC.1.2". If that is missing too, the folder
                        ' takes the name that the pruning below keeps.
                        Dim DataFolder As String = fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Products\" & PDB.RemoveInvalidURLChars(IO.Path.GetFileNameWithoutExtension(ProductFilename), True) & "\"

                        If Not IO.Directory.Exists(DataFolder) Then
                            Dim productName As String = IO.Path.GetFileNameWithoutExtension(ProductFilename)
                            productName = productName.Replace("_", ".")
                            If IO.Directory.Exists(fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Products\" & productName & "\") Then
                                DataFolder = fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Products\" & productName & "\"
                            Else
                                DataFolder = fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Products\" & NormalizeTextForFileName(IO.Path.GetFileNameWithoutExtension(ProductFilename)) & "\"
                            End If
                        End If
                        Dim polarFilename As String = DataFolder & "polarplot.png"

                        ' A copy already inside the product folder is preferred; otherwise the
                        ' path from the schedule is used as given.
                        Dim Filename As String = DataFolder & System.IO.Path.GetFileName(ProductFilename)
                        If Not System.IO.File.Exists(Filename) Then
                            Filename = ProductFilename
                        End If

                        Dim fileExtension As String = IO.Path.GetExtension(Filename)
                        Try
                            ' A file with no extension is renamed to end in .ies. If the rename
                            ' fails, the error is ignored and Filename keeps the old name.
                            If fileExtension = "" Then
                                IO.File.Move(Filename, Filename & ".ies")
                                Filename = Filename & ".ies"
                            End If
                        Catch ex As Exception

                        End Try
                        ' If the file is still not found, the project folder is searched. That
                        ' folder is the working directory with its PrintEditor segment removed, so
                        ' "X\PrintEditor\" becomes "X\". The first .ies file whose name starts
                        ' with the schedule's base name replaces both names.
                        If Not System.IO.File.Exists(Filename) Then
                            Dim projectFolder As String = fMain.PageForm.SelectedPage.DS.WorkingDirectory.Replace("\PrintEditor\", "\")
                            Dim pfFilename As String = IO.Path.GetFileNameWithoutExtension(ProductFilename)
                            Dim fArray As String() = IO.Directory.GetFiles(projectFolder, "*.ies")
                            Dim fileNameCheck As Boolean = False
                            For Each tfile As String In fArray
                                If System.IO.Path.GetFileName(tfile).StartsWith(pfFilename) Then
                                    fileNameCheck = True
                                    ProductFilename = tfile
                                    Filename = ProductFilename
                                    Exit For
                                End If
                            Next
                        End If

                        If System.IO.File.Exists(Filename) Then

                            ' The stored name drops everything from the last "(", so "Lamp
                            ' (2).ies" is stored as "Lamp .ies"; a name without "(" is kept whole.
                            Dim validFilename As String = IO.Path.GetFileNameWithoutExtension(ProductFilename)
                            Dim sp As Integer = validFilename.LastIndexOf("(")
                            Try
                                If sp >= 0 Then validFilename = validFilename.Substring(0, sp)
                                validFilename = validFilename & IO.Path.GetExtension(ProductFilename)

                            Catch ex As Exception

                            End Try

                            ' The file is copied when the folder or the stored copy is missing,
                            ' overwriting any older copy. A failed copy is ignored.
                            If Not System.IO.Directory.Exists(DataFolder) Or Not System.IO.File.Exists(DataFolder & validFilename) Then
                                System.IO.Directory.CreateDirectory(DataFolder)
                                Try
                                    System.IO.File.Copy(ProductFilename, DataFolder & validFilename, True)
                                Catch ex As Exception

                                End Try

                            End If

                            Dim lumCat As String = ""
                            Dim Guid As String = ""
                            Dim Brand As String = ""
                            Try

                                ' Parsing supplies the catalogue number, GUID and manufacturer
                                ' keywords used below. If parsing fails they stay empty, and an
                                ' empty brand skips the update check for this row.
                                photomTELDENO.ParseFile(Filename, True, True)


                                lumCat = photomTELDENO.DataClass.KeyWords.LUMCAT
                                Guid = photomTELDENO.DataClass.KeyWords.GUID
                                Brand = photomTELDENO.DataClass.KeyWords.MANUFAC

                                ' The polar plot is rendered only when polarplot.png is absent, so
                                ' each product folder keeps its existing plot until that file is
                                ' deleted.
                                If Not System.IO.File.Exists(polarFilename) Then
                                    photomTELDENO.RunCalculations(True, True)
                                    Dim img As Image = photomTELDENO.MakeSimplePolarPlotToImage(PhotometryTELDENO.Enums.LegendStyle.Horizontal_BelowPlot, Color.White, True, True, True, 100, True, True, 290, True)
                                    Try
                                        photomTELDENO.ImageToFile(img, polarFilename)

                                    Catch ex As Exception

                                    End Try
                                    img.Dispose()
                                End If
                            Catch ex As Exception

                            End Try

                            'check if need update
                            Try
                                ' For a brand that passes isABLBrand and has a local database, the
                                ' photometry record is looked up by GUID and then by catalogue
                                ' number, and a found ID unpacks that record's extra files into
                                ' the product folder. When the brand's database is missing, the
                                ' brand is added to brandString if that string does not already
                                ' contain it, and the row is counted in needUpdateCount.
                                If Not String.IsNullOrEmpty(Brand) AndAlso PDB.isABLBrand(Brand) Then
                                    If PDB.DBExists(Brand) Then
                                        Dim pID As Integer = -1
                                        Try
                                            pID = PDB.GetPhotomIDByGUID(Brand, Guid)
                                            If pID = -1 Then
                                                pID = PDB.GetPhotomIDByLumCat(Brand, lumCat)
                                            End If
                                        Catch ex As Exception

                                        End Try

                                        If pID <> -1 Then
                                            PDB.UnPackExtraFiles(Brand, DataFolder, CStr(pID), False)
                                        End If
                                    Else
                                        If Not brandString.Contains(Brand) Then
                                            brandString += Brand & ", "
                                        End If
                                        needUpdateCount += 1

                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                        RowCounter += 1
                    End If
                Catch ex As Exception

                End Try
            Next
            ' The download prompt is suppressed if the project was last opened under 6 hours ago.
            ' For example, a date 2 hours old gives TotalHours 2 and zeroes the count. An
            ' unparsable date leaves the count, so the prompt stands.
            If needUpdateCount > 0 Then
                Try
                    Dim mdDate As DateTime = DateTime.Parse(fMain.ProjectProps.LastOpenDate)
                    If (DateTime.Now - mdDate).TotalHours < 6 Then
                        needUpdateCount = 0
                    End If
                Catch ex As Exception

                End Try
            End If

            If needUpdateCount > 0 And needs = 0 Then
                ' For example, brands "A" and "B" build "A, B, ", which becomes "A, B" for the
                ' message. This runs only after at least one non-empty brand was added, so the
                ' string has at least two characters to drop.
                brandString = brandString.Remove(brandString.Length - 2, 2)
                needs += 1
                Dim message As String = "Project contains luminaire product data from: " & "<b>" & brandString & "</b> Would you like to download additional content including images and specification sheets?"
                fMain.RequireProductUpdates(message, brandString)

            End If
            PDB = Nothing
            Dim ProductFolder = fMain.PageForm.SelectedPage.DS.WorkingDirectory & "Products\"
            Try
                ' A Products subfolder survives only if its name equals NormalizeTextForFileName
                ' of some row's base name, ignoring case; any other folder is deleted with its
                ' contents. A missing Products folder, or any failure, ends the pruning silently.
                For Each folder As String In System.IO.Directory.GetDirectories(ProductFolder)
                    Dim isFound As Boolean = False
                    Dim index As Integer = folder.LastIndexOf("\")
                    Dim pfolder As String = folder.Substring(index + 1, folder.Length - index - 1)

                    For Each xn2 As System.Xml.XmlNode In xn
                        If xn2.Name = "row" Then
                            Dim ProductFilename As String
                            Try
                                ProductFilename = xu.GetNodeFromName("filename", xn2, -1).InnerText
                            Catch ex As Exception
                                ProductFilename = xu.GetNodeFromName("iesfile", xn2, -1).InnerText
                            End Try
                            ProductFilename = IO.Path.GetFileNameWithoutExtension(ProductFilename)

                            If pfolder = NormalizeTextForFileName(ProductFilename) Then
                                isFound = True
                            End If

                        End If
                    Next

                    If Not isFound Then
                        Try
                            System.IO.Directory.Delete(folder, True)
                        Catch ex As Exception

                        End Try
                    End If

                Next
            Catch ex As Exception

            End Try
            ' The product panel is refreshed after pruning, so it lists only the folders that
            ' remain.
            fMain.ToolBox.RefreshProductUI()
            xn = Nothing
            xmlDataSet = Nothing
            xu = Nothing
            Return True
        End If


    End Function

    ''' <summary>
    ''' Turns a product name into a folder name by trimming it and replacing characters that Windows
    ''' file names reject, along with bullets, trademark signs and spaces. Replacements run in
    ''' order, so "A/B: C?" becomes "A_B:_C?" after the slash and space steps, then "A_B-_C_" after
    ''' the colon and question-mark steps.
    ''' </summary>
    Public Function NormalizeTextForFileName(text As String) As String

        Dim result As String = text.Trim.Replace("/", "_").Replace(" · ", "-").Replace("·", "-").Replace(" • ", "-").Replace("•", "-").Replace("\", "_").Replace(" ", "_").Replace("""", "").Replace("'", "").Replace("*", "+").Replace(vbTab, "") _
            .Replace(":", "-").Replace("?", "_").Replace("|", "-").Replace(">", ")").Replace("<", "(").Replace(vbNewLine, "").Replace(vbTab, "").Replace(ChrW(&H2122) & " ", "").Replace(" " & ChrW(&H2122), "").Replace(ChrW(&H2122), "").Replace("ō", "o")

        Dim doubleQuote As Char = Char.ConvertFromUtf32(34)
        result = result.Replace(Convert.ToString(doubleQuote), "''").Replace(Convert.ToString(doubleQuote), "in")
        Return result
    End Function
    ''' <summary>
    ''' Sets the colours the photometry library uses for plots in this session. Color_Border is set
    ''' twice, and the later value, white, is the one left in place.
    ''' </summary>
    Public Sub SetImageStyles(ByRef PhotomTELDENO As PhotometryTELDENO.PhotomTeldeno)
        'Set image options for photom display
        PhotomTELDENO.SessionSettings.Color_Border = Color.LightGray
        PhotomTELDENO.SessionSettings.Color_BottomGradient = Color.White
        PhotomTELDENO.SessionSettings.Color_TopGradient = Color.White
        PhotomTELDENO.SessionSettings.Color_TextData = Color.Black
        PhotomTELDENO.SessionSettings.Color_TextTitle = Color.Black
        PhotomTELDENO.SessionSettings.Color_TextLegend = Color.DarkBlue
        PhotomTELDENO.SessionSettings.Color_BottomGradientGrid = Color.White
        PhotomTELDENO.SessionSettings.Color_TopGradientGrid = Color.White
        PhotomTELDENO.SessionSettings.Color_Gridline = Color.LightGray
        PhotomTELDENO.SessionSettings.Color_Border = Color.White

    End Sub


    ''' <summary>
    ''' The Progress parameter hides the Progress module, so the module is reached through its
    ''' Global path. Only the message is shown; the two counts are not used.
    ''' </summary>
    Private Sub cOpenDrawData_StatusChanged(ByVal msg As String, ByVal Progress As Integer, ByVal ProgressTotal As Integer) Handles cOpenDrawData.StatusChanged
        Global.CYRINO.PrintEditor.Progress.ProgressUpdate("Loading " & msg)
    End Sub

End Class
