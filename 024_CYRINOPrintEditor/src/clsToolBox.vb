' Builds and refreshes the insert ribbon's drop-down menus and galleries: shapes, a table size
' picker, compass views, page, note and title-block templates, product images and spec sheets,
' saved project views and statistics items. Most buttons keep a file path or view in Tag and send
' a CommandParameter key through fMain.AppInsertCommand. InsertNEWToolItem maps such keys to page
' actions, and ExecutePDFTool places images and PDF pages on the selected page. The products menu
' is rebuilt by a BackgroundWorker that moves itself onto the window thread, reads the luminaire
' schedule and deletes product folders no row refers to; its completion handler then mirrors the
' result into btnProducts2. Many menus are filled twice, into a main button and as Clone copies
' into a second one, and Option Compare Text makes every = and <> string test here ignore case.
Option Compare Text
Imports DevComponents.DotNetBar
Imports DevComponents.Tree
Imports System.IO
Imports System.Xml
Imports System.Text
Imports DevComponents.DotNetBar.Ribbon
Imports CYRINO.VisualObjects.GraphicObjects
Public Class clsToolBox

    ''' <summary>
    ''' Read only in BuildViewsGallery. While True, no empty-state button is created when the views
    ''' folder yields nothing.
    ''' </summary>
    Private showNewUI As Boolean = True
    ''' <summary>
    ''' Replaced by a new instance on every BuildProductImagesSpecSheets or RefreshProductUI call.
    ''' Reassigning a WithEvents field moves the Handles bindings to the new worker, so only the
    ''' newest run's events reach this class.
    ''' </summary>
    Protected WithEvents productsWorker As System.ComponentModel.BackgroundWorker

    Protected WithEvents viewsWorker As System.ComponentModel.BackgroundWorker

    ''' <summary>
    ''' Passed to RunWorkerAsync as the worker argument and returned as its Result. drawingButton is
    ''' the menu button to fill, and viewsGallery is carried through unchanged.
    ''' </summary>
    Private Structure argStructure

        Dim path As String
        Dim viewsGallery As GalleryContainer
        Dim drawingButton As ButtonItem
    End Structure

    ''' <summary>
    ''' Refills the products menu of arg.drawingButton from Luminaire Schedule.xml. Each distinct
    ''' catalog row is mapped to a Products subfolder, and each folder that has an image or a spec
    ''' sheet becomes a group with a header and one or two buttons. Groups are laid out three to a
    ''' row. The method then sets the count badge, enables or disables both product buttons and
    ''' deletes unreferenced product folders.
    ''' </summary>
    Private Sub productsWorker_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles productsWorker.DoWork
        ' The button and the form's buttons belong to the window's thread, so the work runs there.
        If fMain.InvokeRequired Then
            ' Invoke waits for the re-entered call to finish on the window thread, so e.Result is
            ' already set when this call returns. An exception thrown there comes back through
            ' Invoke and ends the worker with an error.
            fMain.Invoke(New MethodInvoker(Sub() productsWorker_DoWork(sender, e)))
            Exit Sub
        End If

        Dim arg = CType(e.Argument, argStructure)
        Dim btn = arg.drawingButton
        Dim ImagingUtil As New Imaging.ImagingUtility
        ' The subfolder name is appended directly, so ProjectDirectory must already end with a
        ' backslash, as it must everywhere else in this class.
        Dim productsPath = fMain.ProjectDirectory & "Products\"
        Dim notFoundImage = My.Resources.Resources.image16
        Dim ProductCount As Integer = 0
        ' Counts the groups in the current horizontal row, from 0 to 3, and drives the wrap to a
        ' new row.
        Dim itemsInRow As Integer = 0
        ' Both thumbnail calls pass this value for width and height.
        Dim ImageSize = 100
        Dim scale = 1.1
        ' This is the row being filled. When three groups fill it, a new container replaces it.
        ' specSheetContainer receives the cloned twin of each group in step with it.
        Dim individualProductCtn As New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}
        Dim specSheetContainer As New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}
        ' Full paths of the product folders that some schedule row maps to. The cleanup after the
        ' loop deletes every Products subfolder missing from this list.
        Dim productsDir As New List(Of String)
        Dim frmLs = New CYRINO.GraphicObjects.Utility.FromXMLUtility
        Dim xmlDoc As New XmlDocument
        ' Load throws if the schedule is missing or is not well-formed XML. Nothing here catches
        ' that, so the worker ends before the menu is cleared.
        xmlDoc.Load(fMain.ProjectDirectory & "Luminaire Schedule.xml")
        ' Only the direct children of the dataset root are read, and of those only elements named
        ' row.
        Dim ls As XmlNode = xmlDoc.SelectSingleNode("/dataset")

        With btn

            .AutoExpandOnClick = True
            .SplitButton = False
            .Tooltip = "Product Images and Specification Sheets"
            ' Every run starts from an empty menu, so repeated refreshes do not stack old groups.
            .SubItems.Clear()

            ' The first row container is attached before it is filled. Later rows are attached at
            ' the moment they are created at the wrap.
            .SubItems.Add(individualProductCtn)

            ' Catalog values already handled. Under Option Compare Text the duplicate check
            ' ignores case, so rows with catalogs A1 and a1 produce a single group.
            Dim catalogNumbers As New List(Of String)

            For Each Lum As XmlNode In ls.ChildNodes

                If Lum.Name = "row" Then
                    Dim AddCatalog As Boolean = True
                    Dim catalog As String = frmLs.GetElementValue("catalog", Lum)
                    ' Each row is compared with every earlier distinct catalog. A later row with
                    ' the same catalog is skipped even if it names a different IES file, so the
                    ' first row wins.
                    For Each cat2 In catalogNumbers
                        If cat2 = catalog Then
                            AddCatalog = False
                        End If
                    Next
                    If AddCatalog Then
                        catalogNumbers.Add(catalog)
                        ' The folder comes from the filename element. When that yields Nothing or
                        ' an empty string, the iesfile element is used instead.
                        Dim iesName = frmLs.GetElementValue("filename", Lum)
                        If String.IsNullOrEmpty(iesName) Then iesName = frmLs.GetElementValue("iesfile", Lum)
                        ' Spaces become underscores and the extension is dropped. For example,
                        ' Wall Pack.ies maps to the folder Products\Wall_Pack.
                        Dim altName = Path.GetFileNameWithoutExtension(iesName.Replace(" ", "_"))
                        Dim catalogPath = productsPath & altName

                        ' The folder is recorded in productsDir as soon as it exists, even if no
                        ' button is built for it. Otherwise the cleanup below would delete it.
                        If Directory.Exists(catalogPath) Then
                            productsDir.Add(catalogPath)
                            Dim ProductAdded As Integer = 0
                            ' catalogPath has no trailing backslash, so removing the prefix leaves
                            ' only the folder name, such as Wall_Pack, which becomes the group's
                            ' header text.
                            Dim shortname = catalogPath.TrimEnd("\"c)
                            shortname = shortname.Replace(productsPath, "")
                            Dim imageFilename = catalogPath & "\thumbnail.jpg"
                            Dim imageFilename2 = catalogPath & "\Image.jpg"
                            Dim specSheet = catalogPath & "\Specsheet.pdf"
                            Dim specSheetThumb = catalogPath & "\Specsheet_Thumbnail.png"

                            Dim specsheetContainer1 As New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}
                            Dim specsheetContainer2 As New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}

                            ' Image lookup order is Image.jpg, then thumbnail.jpg, then Image.png.
                            ' If none of these exists, no image button is made and only a spec
                            ' sheet can represent the folder.
                            If Not IO.File.Exists(imageFilename2) Then
                                imageFilename2 = imageFilename
                            End If
                            If Not IO.File.Exists(imageFilename2) Then
                                imageFilename2 = catalogPath & "\Image.png"
                            End If
                            If IO.File.Exists(imageFilename2) Then

                                Dim btn2 = New ButtonItem
                                ' The thumbnail is made from the full-size file each time the menu
                                ' is rebuilt; nothing caches it.
                                Dim thumb = ImagingUtil.CreateThumbNail(imageFilename2, ImageSize, ImageSize)

                                With btn2
                                    .ButtonStyle = eButtonStyle.ImageAndText
                                    ' Tag holds the full image path. The newimage key matches the
                                    ' InsertNEWToolItem case that passes such a path to
                                    ' ExecuteImageTool, which inserts it without showing the
                                    ' editor dialog.
                                    .Tag = imageFilename2
                                    .GlobalName = "image"
                                    .Tooltip = "Image"
                                    .Image = thumb
                                    .ImagePosition = eImagePosition.Top
                                    .Command = fMain.AppInsertCommand
                                    .CommandParameter = "newimage"
                                    specsheetContainer1.SubItems.Add(btn2)
                                    ' The second container gets a Clone rather than the same
                                    ' instance, as with every mirrored menu in this file.
                                    specsheetContainer2.SubItems.Add(btn2.Clone)
                                    ' ProductAdded counts this folder's buttons, so it ends at 0,
                                    ' 1 or 2.
                                    ProductAdded += 1
                                End With
                            End If
                            If IO.File.Exists(specSheet) Then
                                Dim specSheetThumbImage As Image = Nothing

                                ' When there is no cached thumbnail, page 0 is rendered at 96 dpi
                                ' and saved to Specsheet_Thumbnail.png, so later runs take the
                                ' Else branch below. If rendering fails, the spec sheet button is left
                                ' out.
                                If Not IO.File.Exists(specSheetThumb) Then
                                    ' One Try covers rendering, thumbnailing and saving. Any
                                    ' failure leaves specSheetThumbImage Nothing, so the folder
                                    ' can still get its image button but no spec sheet button.
                                    Try
                                        Using PdfImage = Imaging.IronPdfHelper.PDFPageToImage(specSheet, 0, 96, True)
                                        ' The bitmap is two pixels larger than the rendered page
                                        ' in each direction, and the page is drawn at 0,0. For
                                        ' example, an 816 by 1056 render gives an 818 by 1058
                                        ' bitmap whose last column and row stay blank.
                                        Using bm As Bitmap = New Bitmap(PdfImage.Width + 2, PdfImage.Height + 2)
                                        Using g As Graphics = Graphics.FromImage(bm)
                                        Dim bounds = New Rectangle(1, 1, bm.Width - 2, bm.Height - 2)
                                        g.DrawImageUnscaled(PdfImage, 0, 0)

                                        ' The PNG written here is the file that the Else branch
                                        ' reads on later rebuilds.
                                        Dim iu As New Imaging.ImagingUtility(bm)
                                        specSheetThumbImage = iu.CreateThumbNail(ImageSize, ImageSize)
                                        iu.SaveImageAsPNG(specSheetThumb)
                                        End Using
                                        End Using
                                        End Using
                                    Catch ex As Exception

                                    End Try
                                Else
                                    ' On later runs only the cached PNG is read. The PDF is not
                                    ' rendered again, even if it has changed since.
                                    specSheetThumbImage = ImagingUtil.CreateThumbNail(specSheetThumb, ImageSize, ImageSize)
                                End If

                                ' A spec sheet that could not be rendered and has no cached PNG
                                ' gets no button.
                                If Not specSheetThumbImage Is Nothing Then
                                    Dim btnSpecSheet = New ButtonItem With {.ButtonStyle = eButtonStyle.ImageAndText,
                                      .Tag = specSheet, .GlobalName = "image", .Tooltip = "Specification Sheet"}
                                    If specSheetThumbImage IsNot Nothing Then
                                        btnSpecSheet.Image = specSheetThumbImage
                                    Else
                                        btnSpecSheet.Text = btnSpecSheet.Tooltip
                                    End If
                                    btnSpecSheet.ImagePosition = eImagePosition.Top
                                    btnSpecSheet.Command = fMain.AppInsertCommand
                                    ' newpdf matches the InsertNEWToolItem case that calls
                                    ' ExecutePDFTool with the editor dialog shown, so the user can
                                    ' pick a page before inserting.
                                    btnSpecSheet.CommandParameter = "newpdf"


                                    specsheetContainer1.SubItems.Add(btnSpecSheet)
                                    specsheetContainer2.SubItems.Add(btnSpecSheet.Clone)
                                    ProductAdded += 1
                                End If
                            End If

                            ' A folder with neither an image nor a spec sheet is still listed in
                            ' productsDir and is kept by the cleanup, but it adds no group and
                            ' does not count toward ProductCount.
                            If ProductAdded > 0 Then

                                ' The check comes before the add. Groups 1 to 3 go into the first
                                ' row; for the fourth, itemsInRow is 3, so it resets to 0, a new
                                ' row is attached, and the fourth group becomes its first item.
                                If itemsInRow = 3 Then
                                    itemsInRow = 0
                                    individualProductCtn = New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}
                                    specSheetContainer = New ItemContainer With {.LayoutOrientation = eOrientation.Horizontal}
                                    .SubItems.Add(individualProductCtn)
                                End If

                                ' Each group is a vertical stack at least 210 by 50, with the
                                ' folder-name header above the horizontal row of buttons. cont4 is
                                ' the same layout built on the cloned buttons.
                                Dim cont3 = New DevComponents.DotNetBar.ItemContainer() With {.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical, .MinimumSize = New System.Drawing.Size(210, 50)}
                                With cont3
                                    .SubItems.Add(CreateHeaderItem(shortname))
                                    .SubItems.Add(specsheetContainer1)
                                End With

                                Dim cont4 = New DevComponents.DotNetBar.ItemContainer() With {.LayoutOrientation = DevComponents.DotNetBar.eOrientation.Vertical, .MinimumSize = New System.Drawing.Size(210, 50)}
                                With cont4
                                    .SubItems.Add(CreateHeaderItem(shortname))
                                    .SubItems.Add(specsheetContainer2)
                                End With


                                individualProductCtn.SubItems.Add(cont3)
                                specSheetContainer.SubItems.Add(cont4)
                                ' ProductCount counts groups, not buttons, and becomes the badge
                                ' text. A folder with both an image and a spec sheet adds 1.
                                ProductCount += 1
                                itemsInRow += 1
                            End If
                        End If
                    End If
                End If
            Next
            ' With no groups, an Empty label is the only entry, both product buttons are disabled
            ' and the badge is cleared.
            If ProductCount = 0 Then
                Dim it2 As New LabelItem
                it2.Text = "Empty"
                it2.TextAlignment = StringAlignment.Center
                .SubItems.Add(it2)
                .Enabled = False
                fMain.btnProducts2.Enabled = False
                .NotificationMarkText = ""
            Else
                .Enabled = True
                fMain.btnProducts2.Enabled = True
                ' The badge shows the number of groups. For example, five usable folders display
                ' 5.
                .NotificationMarkText = CStr(ProductCount)
            End If
        End With
        ' Every subfolder of Products that no schedule row mapped to is deleted with all its
        ' contents. The match below works only because catalogPath and GetDirectories both build
        ' paths from the same productsPath prefix, and Option Compare Text makes the comparison
        ' case-insensitive.
        If IO.Directory.Exists(productsPath) Then
            For Each productDirectory In IO.Directory.GetDirectories(productsPath)
                Dim productFound As Boolean = False
                For Each dir As String In productsDir
                    If dir = productDirectory Then productFound = True
                Next
                If productFound = False Then
                    ' The True argument removes the folder and everything in it. If a file inside
                    ' cannot be deleted, the exception ends the worker after the menu is built,
                    ' and the remaining folders are not checked.
                    IO.Directory.Delete(productDirectory, True)
                End If
            Next
        End If


        ImagingUtil = Nothing
        ' The completion handler reads fMain.btnProducts directly, so this Result is not used by
        ' the handler shown below.
        e.Result = New argStructure With {.drawingButton = btn, .viewsGallery = arg.viewsGallery}

    End Sub

    ''' <summary>
    ''' Runs after DoWork on the thread that started the worker. It mirrors btnProducts into
    ''' btnProducts2 by copying the tooltip, image and badge and adding a Clone of each submenu
    ''' item, then shows the insert and page ribbon tabs. Any exception in this handler is
    ''' swallowed.
    ''' </summary>
    Private Sub productsWorker_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles productsWorker.RunWorkerCompleted
        Try
            With fMain.btnProducts2
                .AutoExpandOnClick = True
                .SplitButton = False
                Try
                    .Tooltip = fMain.btnProducts.Tooltip
                Catch ex As Exception
                End Try


                ' btnProducts2 is cleared before copying, so repeated refreshes replace its
                ' entries instead of appending to them.
                .SubItems.Clear()
                .Image = fMain.btnProducts.Image
                .NotificationMarkText = fMain.btnProducts.NotificationMarkText


                For Each item As BaseItem In fMain.btnProducts.SubItems
                    .SubItems.Add(item.Clone)
                Next
            End With
            fMain.ShowRibbonTab(frmMain.ToolPanels.insert)
            fMain.ShowRibbonTab(frmMain.ToolPanels.page)

        Catch ex As Exception

        End Try

    End Sub

    Public Sub AddItemToToolBox(ByVal it As BaseItem)

    End Sub

#Region "Module Routines"
    ''' <summary>
    ''' Returns the text after the last backslash. For C:\A\Proj, pos is 4, Remove(0, 4) leaves
    ''' \Proj, and the result is Proj. A path ending in a backslash gives an empty string. A path
    ''' with no backslash makes pos -1, and Remove then throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetDirNameOnly(ByVal FullPath As String) As String
        Dim pos As Integer = FullPath.LastIndexOf("\")
        Return FullPath.Remove(0, pos).Replace("\", "")
    End Function
    ''' <summary>
    ''' InitializeToolBox only updates the progress text. This variant also ends the progress
    ''' display once the rebuild finishes.
    ''' </summary>
    Public Sub ReInitailizeToolBox()

        InitializeToolBox()
        Progress.EndProgress()
    End Sub
    ''' <summary>
    ''' Rebuilds the shape, table, view, page-template and item-template menus in that order, with
    ''' layout suspended for the whole rebuild. The Catch does not rethrow, so layout is always
    ''' resumed, but a failure in one builder skips every builder after it.
    ''' </summary>
    Public Sub InitializeToolBox()
        Progress.ProgressUpdate("Loading toolbox...")
        fMain.ribbonControl1.SuspendLayout()
        fMain.insertRibbon.SuspendLayout()

        ' On the ribbon tab, SuspendLayout is a property set to True here and back to False after
        ' the rebuild, not a method call.
        fMain.insertRibbonTab.SuspendLayout = True
        Try

            fMain.btnIllLayers.AutoExpandOnClick = True

            With fMain.btnToolShapes
                .SubItems.Clear()
                ' Empty Param and tag arguments make each button fall back to the lower-case
                ' TypeName of its graphic object, for both CommandParameter and Tag.
                .SubItems.Add(AddFromGraphicObject("Callout", New GraphicObjects.LineCalloutGraphic, "", "", True, True))
                .SubItems.Add(AddFromGraphicObject("Line", New GraphicObjects.LineGraphic, "", "", True, True))


            End With

            With fMain.btnToolsTable
                .SubItems.Clear()
                .PopupType = ePopupType.Menu
                Dim labelHeader = CreateHeaderItem("Select Table Size")
                labelHeader.Stretch = True
                .SubItems.Add(labelHeader)
                ' The ControlContainerItem hosts the TableSizeSelector1 control inside the
                ' drop-down, under a stretched header label.
                Dim itemcontainer = New ControlContainerItem
                itemcontainer.Control = fMain.TableSizeSelector1
                .SubItems.Add(itemcontainer)
            End With

            Progress.ProgressUpdate("Loading toolbox - Views...")
            ' BuildDrawingViews also clears btnIllustrationViews. Only BuildIllustrationViews
            ' refills it, and that method is not called from here.
            BuildDrawingViews()


            Progress.ProgressUpdate("Loading toolbox - Page Templates...")
            BuildPagesGallery(fMain.GalleryContainer1)

            Progress.ProgressUpdate("Loading toolbox - Item Templates...")
            BuildTemplatesGalleries()

        Catch ex As Exception
            ' A single report covers whichever builder failed. The menus built before the failure
            ' keep their new contents.
            ErrorHandle("Could not load all toolbox items.", ex, "", "", False, True)
        End Try

        ' Layout is resumed in the reverse order of the suspension at the top.
        fMain.insertRibbon.ResumeLayout()
        fMain.insertRibbonTab.SuspendLayout = False
        fMain.ribbonControl1.ResumeLayout()


    End Sub
    ''' <summary>
    ''' Starts a fresh worker that refills fMain.btnProducts. DoWork immediately moves onto the
    ''' window thread, so the rebuild itself does not run in parallel with the UI. A worker that is
    ''' still running is not cancelled.
    ''' </summary>
    Public Sub BuildProductImagesSpecSheets()

        Dim arg As New argStructure With {.drawingButton = fMain.btnProducts, .viewsGallery = fMain.galViews}

        productsWorker = New System.ComponentModel.BackgroundWorker
        productsWorker.WorkerReportsProgress = True
        productsWorker.WorkerSupportsCancellation = True

        productsWorker.RunWorkerAsync(arg)
    End Sub
    Public Sub InitializeProducts()

    End Sub
    Public Sub RefreshProductUI()

        ' Starts the worker in exactly the same way as BuildProductImagesSpecSheets.
        Dim arg As New argStructure With {.drawingButton = fMain.btnProducts, .viewsGallery = fMain.galViews}

        productsWorker = New System.ComponentModel.BackgroundWorker
        productsWorker.WorkerReportsProgress = True
        productsWorker.WorkerSupportsCancellation = True

        productsWorker.RunWorkerAsync(arg)
    End Sub
#Region "Add Items to Tool Box Methods"

#Region "Helper Add Methods"
    ''' <summary>
    ''' Builds a template gallery button with the image above the text. A missing preview is
    ''' replaced by favObject. Tag holds the file path, and the template key matches the
    ''' InsertNEWToolItem case that adds that file as a template object.
    ''' </summary>
    Private Function AddGalleryItemWithPreview(ByVal Text As String, ByVal img As Image, ByVal tag As String, ByVal param As String) As ButtonItem
        Dim it As New ButtonItem
        If img Is Nothing Then img = My.Resources.favObject
        it.Orientation = eOrientation.Horizontal
        it.ButtonStyle = eButtonStyle.ImageAndText
        it.Text = Text
        it.Image = img
        it.Tag = tag
        it.ImagePosition = eImagePosition.Top
        it.Command = fMain.AppInsertCommand
        it.CommandParameter = param
        Return it
    End Function
    ''' <summary>
    ''' Same as AddFromGraphicObject except that the image is placed above the text. The tooltip is
    ''' Text unless a non-empty ToolTip replaces it. With ShowText False, the button keeps its
    ''' default style and shows no text.
    ''' </summary>
    Private Function AddGalleryItemGraphicObject(ByVal Text As String, ByVal obj As CYRINO.GraphicObjects.GraphicObject, ByVal Param As String, ByVal tag As String, Optional ByVal ToolTip As String = "", Optional ByVal ShowText As Boolean = True, Optional ByVal BeginGroup As Boolean = False) As ButtonItem


        Dim it As New ButtonItem
        it.Tooltip = Text
        ' IIf evaluates both arms, so obj.TypeName is read even when a tag is given. obj must
        ' therefore be non-Nothing in every call.
        it.Tag = IIf(tag <> "", tag, LCase(obj.TypeName))
        it.GlobalName = LCase(obj.TypeName)
        it.Command = fMain.AppInsertCommand
        it.CommandParameter = IIf(Param <> "", Param, LCase(obj.TypeName))
        it.BeginGroup = BeginGroup
        it.ImagePosition = eImagePosition.Top
        If ToolTip <> "" Then
            it.Tooltip = ToolTip
        End If
        ' Both arms of IIf are evaluated, so the favObject resource is fetched even when the
        ' object has its own icon. The test still decides which image is used.
        it.Image = IIf(IsNothing(obj.IconImage), My.Resources.favObject, obj.IconImage)
        If ShowText Then
            it.ButtonStyle = eButtonStyle.ImageAndText
            it.Text = Text
        End If
        it.Stretch = True
        Return it

    End Function
    ''' <summary>
    ''' Builds the same button as AddGalleryItemGraphicObject, minus the command.
    ''' </summary>
    Private Function CreateButtonItemGraphicObject(ByVal Text As String, ByVal obj As CYRINO.GraphicObjects.GraphicObject, ByVal Param As String, ByVal tag As String, Optional ByVal ToolTip As String = "", Optional ByVal ShowText As Boolean = True, Optional ByVal BeginGroup As Boolean = False, Optional ByVal ExtraPadding As Integer = 0) As ButtonItem


        ' Unlike the other builders, this one sets no Command, and Param is not used. Callers
        ' attach a Click handler instead, as BuildIllustrationViews does.
        Dim it As New ButtonItem
        it.Tooltip = Text
        it.Tag = IIf(tag <> "", tag, LCase(obj.TypeName))
        it.GlobalName = LCase(obj.TypeName)
        it.BeginGroup = BeginGroup
        it.ImagePosition = eImagePosition.Top
        If ToolTip <> "" Then
            it.Tooltip = ToolTip
        End If
        it.Image = IIf(IsNothing(obj.IconImage), My.Resources.favObject, obj.IconImage)
        If ShowText Then
            it.ButtonStyle = eButtonStyle.ImageAndText
            it.Text = Text
        End If
        ' Only a positive ExtraPadding sets ImagePaddingHorizontal. With 0, the control's default
        ' padding is kept; BuildIllustrationViews passes 12.
        If ExtraPadding > 0 Then
            it.ImagePaddingHorizontal = ExtraPadding
        End If

        it.Stretch = True
        Return it

    End Function
    ''' <summary>
    ''' Image and text keep the default layout here, unlike the gallery variants, which put the
    ''' image on top.
    ''' </summary>
    Private Function AddFromGraphicObject(ByVal Text As String, ByVal obj As CYRINO.GraphicObjects.GraphicObject, ByVal Param As String, ByVal tag As String, Optional ByVal ToolTip As String = "", Optional ByVal ShowText As Boolean = True, Optional ByVal BeginGroup As Boolean = False) As ButtonItem
        Dim it As New ButtonItem
        it.Tooltip = Text
        it.Tag = IIf(tag <> "", tag, LCase(obj.TypeName))
        it.GlobalName = LCase(obj.TypeName)
        it.Command = fMain.AppInsertCommand
        it.CommandParameter = IIf(Param <> "", Param, LCase(obj.TypeName))
        it.BeginGroup = BeginGroup
        If ToolTip <> "" Then
            it.Tooltip = ToolTip
        End If
        it.Image = IIf(IsNothing(obj.IconImage), My.Resources.favObject, obj.IconImage)
        If ShowText Then
            it.ButtonStyle = eButtonStyle.ImageAndText
            it.Text = Text
        End If
        it.Stretch = True
        Return it
    End Function
    ''' <summary>
    ''' A plain insert button: Tag holds the file name, and the tooltip defaults to an empty string.
    ''' </summary>
    Private Function Add(ByVal Text As String, ByVal param As String, ByVal filename As String, ByVal img As Image, Optional ByVal ToolTip As String = "") As ButtonItem
        Dim it As New ButtonItem
        it.Text = Text
        it.Tag = filename
        it.Command = fMain.AppInsertCommand
        it.CommandParameter = param
        it.Tooltip = ToolTip
        it.Image = img
        it.ButtonStyle = eButtonStyle.ImageAndText
        Return it
    End Function
    ''' <summary>
    ''' Builds a button marked with GlobalName custom and no command. The tooltip always ends up
    ''' equal to ToolTip.
    ''' </summary>
    Private Function AddChild(ByVal Name As String, ByVal tag As String, ByVal img As Image, Optional ByVal ToolTip As String = "") As ButtonItem
        Dim it As New ButtonItem
        it.Text = Name
        it.Tag = tag
        it.GlobalName = "custom"
        If ToolTip = "" Then
            it.Tooltip = ToolTip
        End If
        it.Tooltip = ToolTip
        it.Image = img
        it.ButtonStyle = eButtonStyle.ImageAndText
        Return it
    End Function
    Private Sub AddIcon(ByVal Name As String, ByVal tag As String, ByVal img As Image)
        Dim it As New ButtonItem
        it.Text = Name
        it.Tag = tag
        it.GlobalName = "icon"
        it.Tooltip = Name
        it.Image = img
        it.ButtonStyle = eButtonStyle.ImageAndText
        AddItemToToolBox(it)
    End Sub
#End Region
    ''' <summary>
    ''' Refills galCtl with a Default Page button, followed by one button per XML file in
    ''' UserPagesDir, and then mirrors ButtonItem7's items into sideAddPage. The default button uses
    ''' AppCommand with pageadd. User pages use AppInsertCommand with pagetemplate, which
    ''' InsertNEWToolItem turns into a Page_New call on the file in Tag.
    ''' </summary>
    Public Sub BuildPagesGallery(ByVal galCtl As GalleryContainer)
        Dim NumberOfPages As Integer = 0
        Dim fileOpen As New clsFileOpen
#Region "Add pages Gal"
        With galCtl
            .AutoExpand = True
            .SubItems.Clear()
            .MinimumSize = New System.Drawing.Size(400, 400)
            Dim filename = fMain.UserDefDir & "page.xml"
            ' A page.xml in UserDefDir overrides the one in DefDir.
            If Not IO.File.Exists(filename) Then
                filename = fMain.DefDir & "page.xml"
            End If
            If IO.File.Exists(filename) Then
                Dim btn As New ButtonItem
                Dim img As Image = Nothing
                ' A preview that fails to load leaves img Nothing, but the button is still added,
                ' without an image.
                Try
                    img = fileOpen.GetPageImageFromXMLFile(filename)
                Catch ex As Exception

                End Try

                btn.Orientation = eOrientation.Horizontal
                btn.ButtonStyle = eButtonStyle.ImageAndText
                btn.Text = "<b>Default Page</b>"
                btn.Image = img
                btn.ImagePosition = eImagePosition.Top
                btn.Command = fMain.AppCommand
                btn.CommandParameter = "pageadd"
                .SubItems.Add(btn)
            End If
            If IO.Directory.Exists(fMain.UserPagesDir) Then
                ' Only files matching *.xml in the folder itself are listed. Directory.GetFiles
                ' does not guarantee any order, so gallery order can differ between machines.
                For Each file In IO.Directory.GetFiles(fMain.UserPagesDir, "*.xml")

                    Dim btn As New ButtonItem
                    Dim name As String = Path.GetFileNameWithoutExtension(file)
                    Dim img As Image = Nothing
                    Try
                        img = fileOpen.GetPageImageFromXMLFile(file)
                    Catch ex As Exception
                    End Try

                    btn.ButtonStyle = eButtonStyle.ImageAndText
                    btn.Text = name
                    btn.Tag = file
                    btn.GlobalName = "insertpagetemplate"
                    btn.Tooltip = name
                    btn.Image = img
                    btn.ImagePosition = eImagePosition.Top
                    btn.Command = fMain.AppInsertCommand
                    btn.CommandParameter = "pagetemplate"
                    .SubItems.Add(btn)
                    NumberOfPages += 1
                Next
            End If
        End With
        fileOpen = Nothing

        ' The side Add Page menu is cleared and rebuilt from Clone copies of ButtonItem7's current
        ' items, so it matches that button as it is at this moment.
        Dim btnAddPage = fMain.ButtonItem7
        fMain.sideAddPage.SubItems.Clear()

        For Each item As BaseItem In btnAddPage.SubItems
            fMain.sideAddPage.SubItems.Add(item.Clone)
        Next

#End Region

    End Sub

    ''' <summary>
    ''' Fills btnViews with a gallery of nine view buttons, and btnViews2 with a Clone of that
    ''' gallery. The buttons use the insert command. Empty Param makes each CommandParameter the
    ''' lower-case TypeName of IllustrationGraphic, while Tag carries the view.
    ''' </summary>
    Public Sub BuildDrawingViews()

        fMain.btnIllustrationViews.SubItems.Clear()
        fMain.btnViews.SubItems.Clear()
        fMain.btnViews2.SubItems.Clear()


        Dim galCtl As New GalleryContainer
        galCtl.AutoExpand = True
        With galCtl
            .SubItems.Clear()
            .MinimumSize = New System.Drawing.Size(110, 170)
            .SubItems.Clear()
            ' Buttons are added in compass order, NW N NE, W Plan E, SW S SE. The Plan entry
            ' builds its object with the parameterless constructor but still passes the Plan view
            ' as its tag.
            .SubItems.Add(AddGalleryItemGraphicObject("NW", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.NorthWest), "", IllustrationGraphic.IllustrationViews.NorthWest, "North West", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("North", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.North), "", IllustrationGraphic.IllustrationViews.North, "", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("NE", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.NorthEast), "", IllustrationGraphic.IllustrationViews.NorthEast, "North East", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("West", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.West), "", IllustrationGraphic.IllustrationViews.West, "", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("Plan", New IllustrationGraphic, "", IllustrationGraphic.IllustrationViews.Plan, "Plan View", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("East", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.East), "", IllustrationGraphic.IllustrationViews.East, "", True, False))

            .SubItems.Add(AddGalleryItemGraphicObject("SW", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.SouthWest), "", IllustrationGraphic.IllustrationViews.SouthWest, "South West", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("South", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.South), "", IllustrationGraphic.IllustrationViews.South, "South", True, False))
            .SubItems.Add(AddGalleryItemGraphicObject("SE", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.SouthEast), "", IllustrationGraphic.IllustrationViews.SouthEast, "South East", True, False))


        End With

        fMain.btnViews.SubItems.Add(galCtl)
        ' The second button receives a Clone of the whole gallery rather than the same container.
        fMain.btnViews2.SubItems.Add(galCtl.Clone)

    End Sub
    ''' <summary>
    ''' One entry of views.xml. filename and title are required, and filename2017 is optional.
    ''' </summary>
    Private Structure viewItem
        Dim fileName As String
        Dim fileName2017 As String
        Dim title As String
    End Structure
    Private Structure fileItem
        Dim name As String
        Dim path As String
    End Structure
    ''' <summary>
    ''' A group of statistics files whose names share the part before the first underscore. This is
    ''' a Structure, but its fileList is a List reference, so every copy of one foldItem shares the
    ''' same list.
    ''' </summary>
    Private Structure foldItem
        Dim name As String
        Dim fileList As List(Of fileItem)
    End Structure
    ''' <summary>
    ''' Hides the older view galleries and fills btnViewDropDown and btnViewDropDown2 from the
    ''' project's views folder, using titles from views.xml. It then fills btnStats and btnStats2
    ''' with statistics items taken from the project folder's file names. Any exception outside the
    ''' inner handlers is reported once, and the remaining steps are skipped.
    ''' </summary>
    Public Sub BuildViewsGallery()
        Try
            fMain.galViews.Visible = False
            fMain.galViews2.Visible = False

            fMain.groupViews.Visible = False

            With fMain.btnViewDropDown
                .SplitButton = True
                .ShowSubItems = True
            End With
            With fMain.btnViewDropDown2
                .SplitButton = False
                .ShowSubItems = True
            End With


            fMain.btnViewDropDown.CommandParameter = ""
            fMain.btnViewDropDown.GlobalName = ""

            fMain.btnViewDropDown2.CommandParameter = ""
            fMain.btnViewDropDown2.GlobalName = ""


            With fMain.btnViewDropDown
                Dim imagesFound As Integer = 0

                ' Files in this folder become view buttons. views.xml, one level up, only supplies
                ' display titles and paired file names.
                Dim userViewsDir As String = fMain.ProjectDirectory & "views\"
                Dim viewsXML As New XmlDocument
                Dim views As New List(Of viewItem)
                Try
                    Dim fil As String = fMain.ProjectDirectory & "views.xml"
                    If IO.File.Exists(fil) Then
                        viewsXML.Load(fil)
                        Dim viewsXML2 As XmlNode = viewsXML.SelectSingleNode("/views")
                        For Each viewNode As XmlNode In viewsXML2.ChildNodes
                            ' The filename and title attributes are required. If one is missing,
                            ' the exception reaches the catch below, which stops parsing but
                            ' keeps the views read so far.
                            Dim viewItem = New viewItem With {.fileName = viewNode.Attributes("filename").InnerText,
                                                              .title = viewNode.Attributes("title").InnerText}
                            Try
                                ' When the filename2017 attribute is missing, Attributes returns
                                ' Nothing and InnerText throws. The empty Catch absorbs this and
                                ' leaves fileName2017 Nothing.
                                viewItem.fileName2017 = viewNode.Attributes("filename2017").InnerText
                            Catch ex As Exception

                            End Try

                            views.Add(viewItem)
                        Next
                    End If
                Catch ex As Exception
                    ' The error is reported, and the view list keeps whatever entries were read
                    ' before the failure.
                    ErrorHandle("Cannot parse views.xml", ex, "", "", False, True)
                End Try

                If Directory.Exists(userViewsDir) Then
                    For Each file In Directory.GetFiles(userViewsDir)
                        ' EndsWith is a method call, so Option Compare Text does not apply: an
                        ' upper-case .PNG does not match. The test also has no dot, so any name
                        ' ending in these letters qualifies.
                        If file.EndsWith("geo2") Or file.EndsWith("png") Or file.EndsWith("gif") Or file.EndsWith("jpg") Or file.EndsWith("bmp") Then
                            Dim btn As New ButtonItem
                            Dim shortname As String = Path.GetFileName(file)

                            Dim matchedView As New viewItem
                            Dim viewname As String = shortname
                            Dim fullname As String = file

                            ' The = test ignores case under Option Compare Text. If several
                            ' entries share a filename, the last one in views.xml wins.
                            For Each view In views.ToList
                                If view.fileName = shortname Then
                                    matchedView = view
                                End If
                            Next
                            ' matchedView is a Structure, so IsNothing is always False and only
                            ' the fileName test decides. The filename2017 match is tried only when
                            ' no primary filename matched.
                            If IsNothing(matchedView) OrElse String.IsNullOrEmpty(matchedView.fileName) Then
                                For Each view In views.ToList
                                    If view.fileName2017 = shortname Then
                                        matchedView = view
                                    End If
                                Next
                            End If

                            ' A matched file shows its title, and its Tag becomes both names
                            ' joined by a comma. For example, a.geo2 matched by filename with
                            ' filename2017 b.geo2 gives a.geo2,b.geo2. An entry without
                            ' filename2017 gives a.geo2 followed by a trailing comma. Unmatched
                            ' files keep their own name and full path.
                            If IsNothing(matchedView) OrElse Not String.IsNullOrEmpty(matchedView.fileName) Then
                                viewname = matchedView.title
                                fullname = matchedView.fileName & "," & matchedView.fileName2017
                            End If
                            Try

                                Dim btn2 = New ButtonItem
                                With btn2
                                    .Tag = fullname
                                    .GlobalName = "image"
                                    .Text = viewname
                                    ' The click goes to AddViewCommand, which reads this Tag,
                                    ' rather than through a Command.
                                    AddHandler .Click, AddressOf AddViewCommand
                                End With
                                fMain.btnViewDropDown.SubItems.Add(btn2)
                                fMain.btnViewDropDown2.SubItems.Add(btn2.Clone)
                                imagesFound += 1

                            Catch ex As Exception

                            End Try
                        End If

                    Next
                End If
                If imagesFound = 0 Then
                    If Not showNewUI Then
                        Dim imageCollection As New ButtonItem
                        imageCollection.ButtonStyle = eButtonStyle.ImageAndText
                        imageCollection.Image = My.Resources.CustomiewsEmpty
                        imageCollection.ImagePosition = eImagePosition.Top
                    End If
                End If
                ' Both view drop-downs are enabled only when at least one file in the folder
                ' passed the extension filter.
                fMain.btnViewDropDown.Enabled = imagesFound > 0
                fMain.btnViewDropDown2.Enabled = imagesFound > 0

            End With

            With fMain.btnStats
                .SplitButton = True
                .ShowSubItems = True
            End With
            With fMain.btnStats2
                .SplitButton = False
                .ShowSubItems = True
            End With


            fMain.btnStats.CommandParameter = ""


            fMain.btnStats2.CommandParameter = ""

            With fMain.btnStats
                Dim folders As New List(Of foldItem)
                Dim separator = "_"
                ' Only files directly in ProjectDirectory are examined, not subfolders, and the
                ' check uses the name without its extension.
                For Each file In Directory.GetFiles(fMain.ProjectDirectory)
                    Dim name As String = Path.GetFileNameWithoutExtension(file)
                    ' power density excludes a file even when it also has a keyword. Power Density
                    ' Statistics is skipped, while Statistics_Level 1 is kept.
                    If Not name.ToLower.Contains("power density") Then
                        If name.ToLower.Contains("statistics") OrElse name.ToLower.Contains("effectiveness") OrElse name.ToLower.Contains("safety") OrElse name.ToLower.Contains("threshold") Then
                            If name.Contains(separator) Then
                                Dim createFolder = True
                                ' Only the first two parts are used. A_B_C becomes folder A and
                                ' item B, while path keeps the whole base name A_B_C.
                                Dim nameParts = name.Split(separator)
                                Dim thisFolder As foldItem = Nothing
                                For Each folder In folders
                                    ' The = test ignores case, so statistics_x and Statistics_y
                                    ' share one folder, named after whichever file came first.
                                    If folder.name = nameParts(0) Then
                                        createFolder = False
                                        thisFolder = folder
                                    End If
                                Next
                                If createFolder Then
                                    thisFolder.name = nameParts(0)
                                    thisFolder.fileList = New List(Of fileItem)
                                    folders.Add(thisFolder)
                                End If
                                Dim thisFile As fileItem = Nothing
                                thisFile.name = nameParts(1)
                                thisFile.path = name
                                ' thisFolder is a copy of the stored Structure, but its fileList
                                ' points to the same List, so this Add updates the folder held in
                                ' folders.
                                thisFolder.fileList.Add(thisFile)
                            Else

                                ' Names without an underscore become single items, added directly
                                ' to both stats buttons.
                                AddStatItem(name, name, fMain.btnStats, fMain.btnStats2)
                            End If
                        End If
                    End If
                Next
                For Each folder In folders
                    Dim lvlBtn = New ButtonItem
                    lvlBtn.Text = folder.name
                    For Each file In folder.fileList
                        ' Grouped items go into lvlBtn only, because parent2 is Nothing. btnStats2
                        ' gets them through the Clone of lvlBtn added below.
                        AddStatItem(file.name, file.path, lvlBtn, Nothing)
                    Next
                    fMain.btnStats.SubItems.Add(lvlBtn)
                    fMain.btnStats2.SubItems.Add(lvlBtn.Clone)
                Next
            End With
        Catch ex As Exception
            ErrorHandle("Cannot get views from project.", ex, "", "", False, True)
        End Try


    End Sub
    ''' <summary>
    ''' Creates a stats button whose CommandParameter is the file's base name, adds it to parent,
    ''' and adds a Clone to parent2 when that is given.
    ''' </summary>
    Private Function AddStatItem(name As String, fullName As String, parent As ButtonItem, parent2 As ButtonItem) As ButtonItem
        Dim btn2 As New ButtonItem

        btn2.GlobalName = "image"
        btn2.Text = name
        btn2.Command = fMain.AppInsertCommand
        btn2.CommandParameter = fullName
        ' The test reads the display name, not fullName. A grouped file such as
        ' Effectiveness_Level1 shows Level1, so it gets no Tag.
        If name.ToLower.Contains("effectiveness") Then
            btn2.Tag = "UV Effectiveness.xml"
        End If

        parent.SubItems.Add(btn2)
        If Not IsNothing(parent2) Then
            parent2.SubItems.Add(btn2.Clone)
        End If
        Return btn2
    End Function
    ''' <summary>
    ''' Passes the clicked view's Tag to InsertNEWToolItem as snapshotgraphic, with the button text
    ''' as the extra parameter. Any failure is reported with the file name that was attempted.
    ''' </summary>
    Private Sub AddViewCommand(sender As Object, e As EventArgs)
        Dim filename As String = ""
        Try
            Dim button As ButtonItem = CType(sender, ButtonItem)
            filename = CType(button.Tag, String)
            InsertNEWToolItem("snapshotgraphic", button.Checked, filename, button.Text)
        Catch ex As Exception
            ErrorHandle("Cannot open view from: " & filename, ex, "", "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same nine-view compass grid as BuildDrawingViews, but with 12 pixels of image
    ''' padding and Click handlers instead of commands. It then fills btnIllLayers with a Drawing
    ''' Layers header above the tvIllLayers tree control.
    ''' </summary>
    Public Sub BuildIllustrationViews()

        Dim btnIllViews = fMain.btnIllustrationViews
        btnIllViews.SubItems.Clear()


        Dim galCtl As New GalleryContainer
        With galCtl
            .MinimumSize = New System.Drawing.Size(175, 190)
            ' Applied to every view button as its horizontal image padding.
            Dim padding As Integer = 12
            Dim btnNW = CreateButtonItemGraphicObject("NW", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.NorthWest), "", IllustrationGraphic.IllustrationViews.NorthWest, "North West", True, False, padding)
            AddHandler btnNW.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnNW)
            Dim btnN = CreateButtonItemGraphicObject("North", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.North), "", IllustrationGraphic.IllustrationViews.North, "", True, False, padding)
            AddHandler btnN.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnN)
            Dim btnNE = CreateButtonItemGraphicObject("NE", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.NorthEast), "", IllustrationGraphic.IllustrationViews.NorthEast, "North East", True, False, padding)
            AddHandler btnNE.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnNE)

            Dim btnW = CreateButtonItemGraphicObject("West", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.West), "", IllustrationGraphic.IllustrationViews.West, "", True, False, padding)
            AddHandler btnW.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnW)
            Dim btnP = CreateButtonItemGraphicObject("Plan", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.Plan), "", IllustrationGraphic.IllustrationViews.Plan, "Plan View", True, False, padding)
            AddHandler btnP.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnP)
            Dim btnE = CreateButtonItemGraphicObject("East", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.East), "", IllustrationGraphic.IllustrationViews.East, "", True, False, padding)
            AddHandler btnE.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnE)

            Dim btnSW = CreateButtonItemGraphicObject("SW", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.SouthWest), "", IllustrationGraphic.IllustrationViews.SouthWest, "South West", True, False, padding)
            AddHandler btnSW.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnSW)
            Dim btnS = CreateButtonItemGraphicObject("South", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.South), "", IllustrationGraphic.IllustrationViews.South, "", True, False, padding)
            AddHandler btnS.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnS)
            Dim btnSE = CreateButtonItemGraphicObject("SE", New IllustrationGraphic(IllustrationGraphic.IllustrationViews.SouthEast), "", IllustrationGraphic.IllustrationViews.SouthEast, "South East", True, False, padding)
            AddHandler btnSE.Click, AddressOf cmbIllustrationViews_SelectedIndexChanged
            .SubItems.Add(btnSE)

        End With

        btnIllViews.SubItems.Add(galCtl)

        Dim btnIllLayers = fMain.btnIllLayers

        btnIllLayers.SubItems.Clear()
        btnIllLayers.SubItems.Add(CreateHeaderItem("Drawing Layers"))
        Dim cont5 = New ControlContainerItem
        cont5.Control = fMain.tvIllLayers

        btnIllLayers.SubItems.Add(cont5)

    End Sub
    ''' <summary>
    ''' Despite its name, this is the Click handler of every illustration view button. It copies the
    ''' clicked button's icon onto btnIllustrationViews and runs the view command with that button's
    ''' Tag as the view.
    ''' </summary>
    Private Sub cmbIllustrationViews_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim btnObj As ButtonItem = sender

        fMain.btnIllustrationViews.Image = btnObj.Image
        fMain.ToolBars.ExecuteCommand("view", True, btnObj.Tag)


    End Sub
    ''' <summary>
    ''' Adds a new gallery of snapshot thumbnails to btn, one button per png, gif or jpg in the
    ''' project's views folder, or an Empty label when none is found. Nothing is cleared first, so
    ''' each call appends another gallery.
    ''' </summary>
    Public Sub GetSnapShots(ByVal btn As ButtonItem)
        Dim userViewsDir As String = fMain.ProjectDirectory & "views\"

        Dim galCtl As New GalleryContainer
        ' The gallery is attached before it is filled, and the popup opens to the right of the
        ' button.
        btn.SubItems.Add(galCtl)
        btn.PopupSide = ePopupSide.Right
        btn.AutoExpandOnClick = True

        With galCtl
            .DefaultSize = New Size(500, 300)
            Dim imagesFound As Integer = 0
            If Directory.Exists(userViewsDir) Then
                For Each file In Directory.GetFiles(userViewsDir)
                    If file.EndsWith("png") Or file.EndsWith("gif") Or file.EndsWith("jpg") Then
                        Dim btn2 As New ButtonItem
                        Dim name As String = Path.GetFileNameWithoutExtension(file)
                        imagesFound += 1
                        ' Each thumbnail is drawn into a separate 16 by 16 bitmap, so the file can
                        ' be closed at the end of the Using blocks while the button keeps its
                        ' image.
                        Dim bm16 As Bitmap = New Bitmap(16, 16)
                        ' The stream asks for ReadWrite access, so a read-only image makes
                        ' FileStream throw. Nothing here catches that, so the exception leaves the
                        ' method.
                        Using fs As New FileStream(file, FileMode.Open, FileAccess.ReadWrite)
                            Using bm As New Bitmap(fs)
                                Using g As Graphics = Graphics.FromImage(bm16)
                                    g.DrawImage(bm, 0, 0, bm16.Width, bm16.Height)
                                End Using
                            End Using
                        End Using
                        btn2.ButtonStyle = eButtonStyle.ImageAndText
                        btn2.Text = name
                        btn2.Tag = file
                        btn2.GlobalName = "image"
                        btn2.Tooltip = "Snap Shot: " & name
                        btn2.Image = bm16
                        btn2.ImagePosition = eImagePosition.Top
                        .SubItems.Add(btn2)
                        imagesFound += 1
                    End If

                Next
            End If
            ' The Empty label appears only when no file matched, so a folder that holds only other
            ' file types also shows it.
            If imagesFound = 0 Then
                Dim it As New LabelItem
                it.Text = "Empty"
                it.TextAlignment = System.Drawing.StringAlignment.Center
                .SubItems.Add(it)
            End If
        End With


    End Sub
    ''' <summary>
    ''' Refills four galleries: user templates; notes, with a default note first; and title blocks,
    ''' with a default first, built in galUserTitleBlocks1 and mirrored by Clone into
    ''' galUserTitleBlocks2. For each default, a file in UserDefDir overrides the one in DefDir.
    ''' </summary>
    Public Sub BuildTemplatesGalleries()
        Dim NumberOfTemplatesFound As Integer = 0
        Dim fileOpen As New clsFileOpen
        Dim name As String
        Dim img As Image
        Dim file As String
        Dim btn As ButtonItem


        'Update Templates
        Dim galCtl = fMain.galUserTemplates
        galCtl.AutoExpand = True
        galCtl.SubItems.Clear()
        galCtl.MinimumSize = New System.Drawing.Size(400, 400)
        If Directory.Exists(fMain.UserObjectsDir) Then

            For Each file In Directory.GetFiles(fMain.UserObjectsDir, "*.xml")
                name = Path.GetFileNameWithoutExtension(file)
                ' Unlike BuildPagesGallery, preview reads here are not wrapped in Try. A failure
                ' leaves this method, and InitializeToolBox's Catch reports it.
                img = fileOpen.GetObjectImageFromXMLFile(file)
                If img Is Nothing Then img = My.Resources.favObject
                galCtl.SubItems.Add(AddGalleryItemWithPreview(name, img, file, "template"))
                NumberOfTemplatesFound += 1
            Next
        End If
        ' Only the templates gallery gets an Empty label. The notes and title-block galleries stay
        ' blank when nothing is found.
        If NumberOfTemplatesFound = 0 Then
            Dim it As New LabelItem
            it.Text = "Empty"
            it.TextAlignment = System.Drawing.StringAlignment.Center
            galCtl.SubItems.Add(it)
        End If


        'Update notes
        galCtl = fMain.galUserNotes
        galCtl.AutoExpand = True
        galCtl.SubItems.Clear()
        galCtl.MinimumSize = New System.Drawing.Size(400, 400)
        file = fMain.UserDefDir & "Drawing Note.xml"
        If Not IO.File.Exists(file) Then
            file = fMain.DefDir & "Drawing Note.xml"
        End If
        If IO.File.Exists(file) Then
            img = fileOpen.GetObjectImageFromXMLFile(file)
            If img Is Nothing Then img = My.Resources.favObject
            galCtl.SubItems.Add(AddGalleryItemWithPreview("<b>Default</b>", img, file, "template"))
        End If

        If IO.Directory.Exists(fMain.UserNotesDir) Then
            For Each file In Directory.GetFiles(fMain.UserNotesDir, "*.xml")
                name = Path.GetFileNameWithoutExtension(file)
                img = fileOpen.GetObjectImageFromXMLFile(file)
                If img Is Nothing Then img = My.Resources.favObject
                galCtl.SubItems.Add(AddGalleryItemWithPreview(name, img, file, "template"))
            Next
        End If

        ' galUserTitleBlocks2 is only cleared here. It is filled below with Clone copies of each
        ' title-block button as galUserTitleBlocks1 receives them.
        galCtl = fMain.galUserTitleBlocks2
        galCtl.AutoExpand = True
        galCtl.SubItems.Clear()
        galCtl.MinimumSize = New System.Drawing.Size(400, 400)


        galCtl = fMain.galUserTitleBlocks1
        galCtl.AutoExpand = True
        galCtl.SubItems.Clear()
        galCtl.MinimumSize = New System.Drawing.Size(400, 400)

        'Update Titleblock
        file = fMain.UserDefDir & "Title Block.xml"
        If Not IO.File.Exists(file) Then
            file = fMain.DefDir & "Title Block.xml"
        End If
        If IO.File.Exists(file) Then
            img = fileOpen.GetObjectImageFromXMLFile(file)
            ' Title blocks fall back to TitleBlock_16 rather than the generic favObject image.
            If img Is Nothing Then img = My.Resources.TitleBlock_16
            btn = AddGalleryItemWithPreview("<b>Default</b>", img, file, "template")
            galCtl.SubItems.Add(btn)
            fMain.galUserTitleBlocks2.SubItems.Add(btn.Clone)
        End If

        If IO.Directory.Exists(fMain.UserTitleBlocksDir) Then
            For Each file In Directory.GetFiles(fMain.UserTitleBlocksDir, "*.xml")
                name = Path.GetFileNameWithoutExtension(file)
                img = fileOpen.GetObjectImageFromXMLFile(file)
                If img Is Nothing Then img = My.Resources.TitleBlock_16
                btn = AddGalleryItemWithPreview(name, img, file, "template")
                galCtl.SubItems.Add(btn)
                fMain.galUserTitleBlocks2.SubItems.Add(btn.Clone)
            Next
        End If

        ' The ribbon group's layout is recalculated once, after all the galleries have changed
        ' size.
        fMain.groupAddGeneral.RecalcLayout()

    End Sub
    ''' <summary>
    ''' Returns a label with a fixed back color and a Bump border, used as a section header in the
    ''' menus.
    ''' </summary>
    Public Function CreateHeaderItem(ByVal txt As String) As DevComponents.DotNetBar.LabelItem

        Return (New DevComponents.DotNetBar.LabelItem With {.BackColor = Color.FromArgb(217, 228, 236), .BorderType = eBorderType.Bump, .Text = txt})

    End Function
#End Region
    ''' <summary>
    ''' Sends the size to AddObjectFromString as width,height text; for example, a Size of 3 by 4
    ''' becomes 3,4.
    ''' </summary>
    Public Sub ExecuteTableCommand(ByVal Size As System.Drawing.Size)
        Dim tsi_name As String = "TableGraphic"

        fMain.PageForm.AddObjectFromString(tsi_name, False, 0, 0, Size.Width & "," & Size.Height, "")

    End Sub
    ''' <summary>
    ''' Cancels any pending actions on the selected page, then dispatches on the lower-cased key.
    ''' Returns True on success. On an exception, it reports the error and returns the Function's
    ''' default, False. bData is not read.
    ''' </summary>
    Public Function InsertNEWToolItem(ByVal strItemName As String, ByVal bData As Boolean, ByVal sData As String, Optional ByVal extraParameter As String = "") As Boolean
        Try
            fMain.SelectedPage.DS.CancelAllActions()
            ' Only the matching uses the lower-cased key. Case Else passes strItemName to
            ' AddObjectFromString as the caller wrote it.
            Select Case strItemName.ToLower
                Case "titleblock"
                    fMain.PageForm.AddObjectFromString("titleblockgraphic", False, 0, 0, sData, "")
                Case "newimage"
                    ExecuteImageTool(sData)
                Case "newpdf"

                    ExecutePDFTool(sData, True)
                Case "template"
                    fMain.PageForm.AddObjectFromString("template", False, 0, 0, sData, "")
                Case "pagetemplate"
                    fMain.PageForm.Page_New(False, sData, False)


                Case Else
                    If strItemName = "snapshotgraphic" Then
                        ' A view file such as room.geo becomes an illustrationgraphic, while
                        ' room.geo2, or a comma-joined Tag ending in geo2, stays a
                        ' snapshotgraphic.
                        If sData.ToLower.EndsWith(".geo") Then
                            strItemName = "illustrationgraphic"
                        End If
                    End If
                    fMain.PageForm.AddObjectFromString(strItemName, False, 0, 0, sData, extraParameter)
            End Select
            Return True
        Catch ex As Exception
            ErrorHandle("Could not add page item '" & strItemName & "' from toolbox.", ex, "Optional param: " & sData, "", False, True)
        End Try
    End Function
    ''' <summary>
    ''' Places an image or a PDF page on the selected page. A file name given without the dialog is
    ''' loaded directly; otherwise the editor dialog supplies the image, page and file. The target
    ''' path is worked out, a PNG copy is written where needed, and the image is scaled to fit the
    ''' page height before InjectNewItem adds it.
    ''' </summary>
    Public Sub ExecutePDFTool(ByVal Filename As String, ByVal AutoShowEditDialog As Boolean)
        Dim img As New GraphicObjects.ImageGraphic
        Try


            Dim ok As Boolean = False
            Dim pageNumber As Integer = 0
            Dim pagePostFix As String = ""
            Dim extension As String = ".png"
            Dim isFromPdf As Boolean = False
            If Filename <> "" Then
                ' The saved copy keeps the source's extension. .png is used only when no name was
                ' given, and then the dialog's chosen file decides the rest.
                extension = Path.GetExtension(Filename)
            End If
            ' A name given without a request for the dialog skips it. The image is then loaded
            ' from the file further down.
            If Filename <> "" And Not AutoShowEditDialog Then
                ok = True
            Else
                Dim form = New Imaging.ImageEditorDialog
                form.ShowRenderTimes = False
                form.HideScaleUI = True
                ok = form.OpenFromDialog(fMain, Nothing, Filename, fMain.InitialBrowseDir, True, "")
                If ok Then
                    If Not IsNothing(form.MyImage) Then
                        fMain.InitialBrowseDir = form.LastPathBrowsed
                        Filename = form.MyFileName
                        Dim isPDF = form.IsPDF
                        pageNumber = form.SelectedPage
                        If Filename.ToLower.EndsWith(".pdf") Then
                            isFromPdf = True
                        End If
                        If isPDF Then
                            ' SelectedPage is zero-based and the suffix one-based, so page index 0
                            ' gives _Page1.
                            pagePostFix = "_Page" & pageNumber + 1
                        End If
                        img.Image = form.MyImage
                    End If
                End If
                form.Dispose()
            End If
            If ok Then
                Dim PDFName = Path.GetFileNameWithoutExtension(Filename)
                Dim newFullName As String
                ' For example, with ProjectDirectory C:\Proj\ and a non-PDF source
                ' D:\pics\logo.jpg, this first gives D:\pics\logo.jpg. The ElseIf below then turns
                ' it into C:\Proj\import\logo.jpg.
                newFullName = AddBackSlash(Path.GetDirectoryName(Filename)) & Path.GetFileNameWithoutExtension(Filename) & pagePostFix & extension
                If PDFName.ToLower = "specsheet" Then
                    Dim name = modMain.GetLastDirectoryLevel(Path.GetDirectoryName(Filename))
                    newFullName = AddBackSlash(Path.GetDirectoryName(Filename)) & pagePostFix & extension

                ElseIf Not Filename.Contains(fMain.ProjectDirectory) Then
                    newFullName = fMain.ProjectDirectory & "import\" & Path.GetFileNameWithoutExtension(Filename) & pagePostFix & extension
                End If
                Dim newShortName = newFullName.Replace(fMain.ProjectDirectory, "")
                img.DesignSurface = fMain.SelectedPage.DS
                img.SetSizeFromScale(4, 4)
                img.Width = 400
                img.Text = ""

                ' Only targets inside the project get a relative ImageRef. For example,
                ' C:\Proj\import\logo.jpg becomes import\logo.jpg.
                If newFullName.ToLower.Contains(fMain.ProjectDirectory.ToLower) Then
                    img.ImageRef = newShortName
                    If img.Image Is Nothing Then
                        img.SetImageFromFile(newFullName, False)
                    End If
                    Dim IsNew = False
                    Try
                        ' Files under Products that did not come from a PDF are referenced in
                        ' place. Everything else is saved as a PNG at the target path, and if that
                        ' save throws, the source file is copied over the target instead.
                        If Not newFullName.Contains("\Products\") Or isFromPdf Then
                            IsNew = True
                            CYRINO.Imaging.ImagingUtility.SaveImageAsPNG(newFullName, img.Image)
                        End If
                    Catch
                        If IsNew Then
                            File.Copy(Filename, newFullName, True)
                        End If
                    End Try

                End If
                Dim pageHeightPx As Integer = fMain.SelectedPage.DS.SurfaceBounds.Height
                ' Compares the image's pixel height with the page surface height. Shorter images
                ' are placed at 100 percent.
                If img.Image.Height < pageHeightPx Then
                    img.Scale = "100"
                Else
                    ' This fits a tall image to the page. For example, with a page height of 1100
                    ' px and top and bottom margins of 50, 1100*0.96 - 48 - 48 - 50 = 910. A 1820 px image
                    ' then gets scale 0.5, stored as "50".
                    Dim scalePx As Single = CSng(pageHeightPx * 0.96 - fMain.SelectedPage.DS.SurfaceMargins.Top * 0.96 - fMain.SelectedPage.DS.SurfaceMargins.Bottom * 0.96 - 50) / img.Image.Height
                    img.Scale = CStr(CInt(scalePx * 100))
                End If
                img.InvalidateObject()
                ' Pending window messages are processed after the object is invalidated and before
                ' it is injected into the design surface.
                Application.DoEvents()
                fMain.SelectedPage.DS.InjectNewItem(img)
            Else
                Filename = ""
            End If
        Catch ex As Exception
            ' The cursors are reset before the report, so neither the window nor the page is left
            ' showing a busy cursor.
            fMain.Cursor = Cursors.Default
            fMain.SelectedPage.DS.Cursor = Cursors.Default
            ErrorHandle("Cannot load Image/PDF. " & ex.Message, ex, "", "", False, True)
        End Try
    End Sub
    ''' <summary>
    ''' Reads a chosen text file as a whole and inserts its contents as a NoteGraphic. A cancelled
    ''' dialog, or an empty file name, inserts nothing.
    ''' </summary>
    Public Sub ExecuteNoteTool()
        Dim fileDialog As New OpenFileDialog
        With fileDialog
            .AddExtension = True
            .CheckPathExists = True

            .Title = "Open note text..."
            .Filter = "Text File (*.txt)|*.txt"
            .DefaultExt = "txt"
            .RestoreDirectory = True
            .InitialDirectory = fMain.InitialBrowseDir
        End With
        Dim res As DialogResult = fileDialog.ShowDialog(fMain)

        ' The file name is read before Dispose, and the result is acted on only after the dialog
        ' is released.
        Dim Filename As String = fileDialog.FileName
        fileDialog.Dispose()
        If res = DialogResult.OK Then
            If Not String.IsNullOrEmpty(Filename) Then
                Dim t1 = My.Computer.FileSystem.ReadAllText(Filename)
                fMain.PageForm.AddObjectFromString("NoteGraphic", False, 0, 0, t1, "")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Writes the selected table to an .xls file as an HTML page with Office namespaces. The
    ''' worksheet and the page footer are both named after the table.
    ''' </summary>
    Public Sub ExecuteExportTableTool()
        Dim selectedTable As GraphicObjects.TableGraphic
        Try
            ' A selected object that cannot be converted to TableGraphic makes this assignment
            ' throw, and the method returns before any dialog appears.
            selectedTable = fMain.SelectedPage.DS.SelectedObject
        Catch ex As Exception
            Exit Sub
        End Try

        Dim fileDialog As New SaveFileDialog
        With fileDialog
            .AddExtension = True
            .CheckPathExists = True

            .Title = "Save..."
            .Filter = "Excel File (*.xls)|*.xls"
            .DefaultExt = "xls"
            .RestoreDirectory = True
            .InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        End With
        Dim res As DialogResult = fileDialog.ShowDialog(fMain)

        Dim Filename As String = fileDialog.FileName
        fileDialog.Dispose()
        If res = DialogResult.OK Then
            If Not String.IsNullOrEmpty(Filename) Then
                ' The head holds an Excel workbook definition inside an Office conditional
                ' comment, plus header and footer styles. The table's own markup follows the head.
                Dim s As New StringBuilder

                s.AppendLine("<html xmlns:o='urn:schemas-microsoft-com:office:office' xmlns:x = 'urn:schemas-microsoft-com:office:excel' xmlns='http://www.w3.org/TR/REC-html40'>")
                s.AppendLine("<head>")
                s.AppendLine("<meta name=ProgId content=Excel.Sheet><meta name=Generator content=""Microsoft Excel 11""><!--[if gte mso 11]>")
                s.AppendLine("<META HTTP-EQUIV='Content-Type' CONTENT='application/vnd.ms-excel'>")
                s.AppendLine("<xml><x:ExcelWorkbook><x:ExcelWorksheets><x:ExcelWorksheet><x:Name>" & selectedTable.Name & "</x:Name><x:WorksheetOptions>")
                s.AppendLine("<x:Selected/><x:ProtectContents>False</x:ProtectContents><x:ProtectObjects>False</x:ProtectObjects>")
                s.AppendLine("<x:ProtectScenarios>False</x:ProtectScenarios></x:WorksheetOptions></x:ExcelWorksheet></x:ExcelWorksheets>")
                s.AppendLine("<x:ProtectStructure>False</x:ProtectStructure><x:ProtectWindows>False</x:ProtectWindows></x:ExcelWorkbook></xml>")
                s.AppendLine("<![endif]-->")
                s.AppendLine("<style>")
                s.AppendLine("page")
                s.AppendLine("{")
                s.AppendLine("mso(-Header - Data) '&R Date: &D Time: &T';")
                s.AppendLine("mso(-footer - Data) '&L " & selectedTable.Name & " &R Page &P of &N';")
                s.AppendLine("}")
                s.AppendLine("</style>")
                s.Append("</head>")
                ' ToClipBoard supplies the table's markup, which sits directly after the head.
                s.Append(selectedTable.ToClipBoard)
                s.Append("</html>")

                ' False means an existing file at this path is overwritten rather than appended
                ' to.
                My.Computer.FileSystem.WriteAllText(Filename, s.ToString, False)
            End If
        End If

    End Sub
    ''' <summary>
    ''' With a file name, ExecutePDFTool skips the editor dialog. With an empty name, the test
    ''' Filename &lt;&gt; "" fails and the dialog is shown.
    ''' </summary>
    Public Sub ExecuteImageTool(ByVal Filename As String)
        ExecutePDFTool(Filename, False)

    End Sub

    Public Sub New()
    End Sub
    Dim viewsList As New Dictionary(Of String, String)

#End Region

    ''' <summary>
    ''' Reads and writes m_Editable with no other effects.
    ''' </summary>
    Public Property EditEnable() As Boolean
        Get
            Return m_Editable
        End Get
        Set(ByVal Value As Boolean)
            m_Editable = Value
        End Set
    End Property
    Private m_Editable As Boolean

End Class
