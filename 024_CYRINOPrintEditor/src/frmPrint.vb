' Dialog that sends the checked pages of a layout to their printers, or shows them in a print
' preview, using one shared PrintDocument. Load fills a checkbox list from the main form's pages
' and previews the selected one. SetPreview draws a thumbnail and keeps a copies count for each
' page. Print starts one job per copy from the first checked item. The PrintPage handler then
' walks forward through the list and swaps the shared page field, so the next QueryPageSettings
' call sets paper and orientation for that page. Because page, intPageListIndex and pageCount
' carry state between Print and the event handlers, they must be set before PrintDoc.Print or the
' preview dialog runs.
Option Compare Text

Imports System.Drawing.Printing

Partial Public Class frmPrint
    ''' <summary>
    ''' The page the print events size and render; Print sets it to the first checked item, and
    ''' PrintPage moves it to each later checked item.
    ''' </summary>
    Private page As frmLayout.Page
    Private isPreview As Boolean = False
    Private IsActivated As Boolean

    Private Props As PageProperties
    ''' <summary>
    ''' Page whose copies count the spinner is showing; SetPreview writes the spinner back into it
    ''' before switching, so each page keeps its own value. It starts as an empty page, so its
    ''' PageProps can be Nothing.
    ''' </summary>
    Private lstPage As New frmLayout.Page
    ''' <summary>
    ''' Shared document whose QueryPageSettings, PrintPage and EndPrint handlers together drive a
    ''' whole multi-page job.
    ''' </summary>
    Public WithEvents PrintDoc As New System.Drawing.Printing.PrintDocument
    Public WithEvents PrintController1 As New System.Drawing.Printing.StandardPrintController
    ''' <summary>
    ''' Selects printer output or PDF mode; in PDF mode the constructor fixes copies at 1, and
    ''' SetPreview and AddPage leave printer names out.
    ''' </summary>
    Protected myPrintType As printTypes = printTypes.Print
    Protected myFileName As String
    Public Enum printTypes
        [Print]
        PDF
    End Enum

    Public Sub New(ByVal thisPage As frmLayout.Page, ByVal printType As printTypes, ByVal fileName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        myPrintType = printType
        myFileName = fileName

        'Add any initialization after the InitializeComponent() call
        Me.page = thisPage
        Me.Props = thisPage.PageProps

        ' PDF export allows one copy only, so the spinner is locked at 1 and the printer info
        ' label is cleared.
        If printType = printTypes.PDF Then
            Me.Text = "Export To PDF"
            txtCopies.Enabled = False
            txtCopies.Value = 1
            lblInfo.Text = ""
            bOK.Text = "Export"
        End If

    End Sub

    Structure udtPageSize
        Dim Name As String
        Dim Width As Double
        Dim Height As Double
    End Structure
    Private PrinterPaper As New udtPageSize

    ''' <summary>
    ''' After a job or preview finishes, redraws and refits the main form's selected page.
    ''' </summary>
    Private Sub PrintDoc_EndPrint(sender As Object, e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint
        fMain.SelectedPage.DS.Invalidate()
        fMain.SelectedPage.DS.ZoomToFit()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Raised before each page is printed. It reads the page field as PrintPage last set it, so
    ''' every page gets its own printer, orientation and paper.
    ''' </summary>
    Private Sub PrintDoc_QueryPageSettings(ByVal sender As Object, ByVal e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
        ' QueryPageSettings and PrintPage each advance the bar once per page, which is why Print
        ' sets the maximum to twice the page total.
        ProgressBarX1.Value += 1
        Application.DoEvents()

        With page.PageProps
            e.PageSettings.PrinterSettings.PrinterName = .PrinterName

            ' A surface 1100 wide by 850 high prints landscape; a square or tall surface prints
            ' portrait.
            If page.DS.SurfaceBounds.Width > page.DS.SurfaceBounds.Height Then
                e.PageSettings.Landscape = True
            Else
                e.PageSettings.Landscape = False
            End If

            'may need this for odd paper sizes.
            Dim controller As New StandardPrintController()

            Dim FoundPaperInPrinterList As Boolean = False
            For Each pz As System.Drawing.Printing.PaperSize In e.PageSettings.PrinterSettings.PaperSizes
                ' Option Compare Text makes this name match case-insensitive, and only the first
                ' matching name is used. If its size differs from the page's, the paper is still
                ' assigned but not marked as found, so the custom size below replaces it.
                If pz.PaperName = .PaperName Then
                    e.PageSettings.PaperSize = pz
                    If pz.Width <> .PageWidth OrElse pz.Height <> .PageHeight Then
                        'Something is not right.
                    Else
                        FoundPaperInPrinterList = True
                    End If
                    Exit For
                End If
            Next pz

            ' For example, a page named like a printer paper but sized 850 x 1169 gets a "Custom
            ' Paper Size" of 850 x 1169 built from the page's own width and height.
            If page.PageProps.IsCustomPaperSize = True Or FoundPaperInPrinterList = False Then
                Dim ps As New System.Drawing.Printing.PaperSize("Custom Paper Size", .PageWidth, .PageHeight)
                e.PageSettings.PaperSize = ps
            End If
        End With

    End Sub

    ''' <summary>
    ''' List index of the item being printed; PrintPage searches for the next checked item starting
    ''' just after it.
    ''' </summary>
    Private intPageListIndex As Integer
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        ProgressBarX1.Value += 1
        ' pageCount restarts for each copy in Print, so the count shown runs within one copy
        ' against the total for all copies.
        Dim s As String = String.Format("Printing {0} of {1}", pageCount + 1, intPages)
        ProgressBarX1.Text = s
        Application.DoEvents()

        Dim Scale As Single = 1.04F

        Dim NewPageSettings As PageSettings = PrintDoc.DefaultPageSettings

        e.Graphics.Clear(Color.White)

        Dim m As RectangleF = page.DS.SurfaceMargins

        Dim Bnds As New RectangleF(e.MarginBounds.X, e.MarginBounds.Y, e.MarginBounds.Width, e.MarginBounds.Height)

        ' The hard-margin shift and origin translation apply only to a real print run, not when a
        ' preview controller renders the page.
        If Not PrintDoc.PrintController.IsPreview Then
            'Printing
            e.Graphics.ResetTransform()

            'miss fed? (feeder)
            If e.PageSettings.Landscape = False Then
                ' In portrait the hard margins are subtracted with X and Y crossed and the origin
                ' moves by the printable area's X then Y; in landscape both are swapped the other
                ' way.
                Bnds.X -= e.PageSettings.HardMarginY
                Bnds.Y -= e.PageSettings.HardMarginX
                'User PageSettings.PrintableArea to set transform
                e.Graphics.TranslateTransform(-e.PageSettings.PrintableArea.X, -e.PageSettings.PrintableArea.Y)
            Else
                Bnds.X -= e.PageSettings.HardMarginX
                Bnds.Y -= e.PageSettings.HardMarginY
                'User PageSettings.PrintableArea to set transform
                e.Graphics.TranslateTransform(-e.PageSettings.PrintableArea.Y, -e.PageSettings.PrintableArea.X)
            End If
        End If

        Scale = 1.04F

        ' With DBug set, page, margin, resolution and transform details are drawn in grey at the
        ' top left of the margin area.
        If DBug Then
            Dim s1 As String = "Page Bounds: " & e.PageBounds.ToString & ControlChars.NewLine & _
            "Printable area: " & e.PageSettings.PrintableArea.ToString & ControlChars.NewLine & _
            "Graphics Clip: " & e.Graphics.VisibleClipBounds.ToString & ControlChars.NewLine & _
            "Final bounds: " & Bnds.ToString & ControlChars.NewLine & _
            "Surface Bounds: " & page.DS.SurfaceBounds.ToString & ControlChars.NewLine & _
            "Surface Margins: " & page.DS.SurfaceMargins.ToString & ControlChars.NewLine & _
            "Print Res: " & PrintDoc.DefaultPageSettings.PrinterResolution.ToString & ControlChars.NewLine & _
            "DPI: " & e.Graphics.DpiX & ControlChars.NewLine & _
            "TranslateTransform point:" & New Point(CInt(-e.PageSettings.PrintableArea.Y), CInt(-e.PageSettings.PrintableArea.X)).ToString() & ControlChars.NewLine & _
            "Page Unit: " & e.Graphics.PageUnit.ToString() & ", Controller.IsPreview: " & PrintDoc.PrintController.IsPreview.ToString()

            e.Graphics.DrawString(s1, SystemFonts.DialogFont, Brushes.DarkGray, e.MarginBounds.X + 4, e.MarginBounds.Y + 4)

        End If

        Scale = 1.04F
        ' The page surface draws itself onto the printer graphics, scaled by 1.04.
        page.DS.PrintObjects(e.Graphics, Scale)

        Dim bMore As Boolean = False
        Dim y As Integer = 0
        ' Chains pages within one job. For example, with items 1 and 3 checked, Print starts at 1;
        ' this loop skips unchecked item 2, switches to item 3 and sets HasMorePages. On item 3
        ' the loop finds nothing, so the job ends.
        For n As Integer = intPageListIndex + 1 To ListViewEx1.Items.Count - 1
            Dim item As ListViewItem = Me.ListViewEx1.Items.Item(n)

            If item.Checked Then
                item.Selected = True
                page = item.Tag
                SetPreview(page)
                Application.DoEvents()
                pageCount += 1
                intPageListIndex = n
                bMore = True
                Exit For
            End If
            y += 1
        Next

        e.HasMorePages = bMore
    End Sub

    ''' <summary>
    ''' Lists every page in the main form's page-list order and checks, selects and previews the one
    ''' matching the layout's selected page index.
    ''' </summary>
    Private Sub frmPrint_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ProgressBarX1.Visible = False
        With Me.ListViewEx1
            .View = View.Details
            .FullRowSelect = True
            .GridLines = False
            .CheckBoxes = True
            .MultiSelect = False
            .Columns.Add("", 180, HorizontalAlignment.Left)
            .HeaderStyle = ColumnHeaderStyle.None
            Dim index As Integer = 0
            For i As Integer = 0 To fMain.pagesList.Items.Count - 1
                ' Each page-list item's Tag holds an index into PageForm.Pages.
                Dim p As frmLayout.Page = fMain.PageForm.Pages(CInt(fMain.pagesList.Items(i).Tag))
                Dim n As Integer = i
                Dim bCheck As Boolean = fMain.PageForm.SelectedPageIndex = n
                AddPage(bCheck, p)
                If bCheck Then index = n
            Next
            ' If no position matches the selected index, index stays 0 and the first item is used.
            ' The explicit SetPreview call makes the preview match even if the selection event
            ' fired before focus was set.
            If .Items.Count > 0 Then
                .Items(index).Selected = True
                .Items(index).Focused = True
                .Items(index).Checked = True
                SetPreview(fMain.PageForm.SelectedPage)
            End If
        End With
    End Sub


    Dim pageCount As Integer = 0
    Dim intPages As Integer = 0
    ''' <summary>
    ''' Saves the spinner into the previous page, loads the new page's copies, fills the info label
    ''' and replaces the thumbnail.
    ''' </summary>
    Private Sub SetPreview(ByVal thisPage As frmLayout.Page)

        If Not IsNothing(lstPage.PageProps) Then
            lstPage.PageProps.Copies = Convert.ToInt32(Me.txtCopies.Value)
        End If

        lstPage = thisPage
        Dim pageProps As PageProperties = thisPage.PageProps
        Me.PreviewPanel.Text = "Preview "

        txtCopies.Value = pageProps.Copies
        txtCopies.Minimum = 1
        txtCopies.Maximum = 20

        Dim pAPI As New clsPrintAPI
        Dim s As String = ""

        ' The connection check's result is not used, and any failure is ignored so the preview
        ' still appears.
        Try
            pAPI.IsConnected(thisPage.PageProps.PrinterName)
        Catch exc As Exception
        End Try
        ' Page sizes are divided by 100 before conversion into the display distance unit.
        Dim paperWidth As Single = pageProps.GetDistanceFromPixels(pageProps.PageWidth / 100.0F)
        Dim paperHeight As Single = pageProps.GetDistanceFromPixels(pageProps.PageHeight / 100.0F)

        Dim info As String = ""
        If myPrintType = printTypes.Print Then
            info = thisPage.Text & vbNewLine & "Printer: " & pageProps.PrinterName & s & vbNewLine & "Paper: " & pageProps.PaperName & vbNewLine & _
                "Paper Size: " & CStr(paperWidth) & " X " & CStr(paperHeight)
        End If
        lblInfo.Text = info
        pageProps = Nothing

        ' a print preview on screen
        Try
            ' Renders the page surface to an image and shrinks it into a thumbnail. If the imaging
            ' utility holds no image, the method returns and the old preview stays.
            Dim img As Image = thisPage.DS.SaveAsUtility.ToImage(thisPage.DS)
            Dim IMG_UTIL As New CYRINO.Imaging.ImagingUtility(img)
            If IMG_UTIL.m_inputImage Is Nothing Then
                Exit Sub
            End If
            Me.PictureBox1.SizeMode = PictureBoxSizeMode.Normal
            Dim newimage As Image = IMG_UTIL.CreateThumbNail(PictureBox1.Width, PictureBox1.Height)
            Dim bM As New Bitmap(PictureBox1.Width, PictureBox1.Height)
            Dim grx As Graphics = Graphics.FromImage(bM)
            grx.DrawImage(newimage, 0, 0)
            ' The rectangle stops 2 pixels short of the thumbnail edges, so the 1-pixel border and
            ' the drop shadow stay inside it.
            Dim bounds As New Rectangle(0, 0, newimage.Width - 2, newimage.Height - 2)
            Using borderPen As New Pen(Color.FromArgb(106, 106, 106), 1)
                grx.DrawRectangle(borderPen, bounds)
            End Using
            thisPage.DS.DrawDropShadow(grx, bounds)
            grx.Dispose()
            newimage.Dispose()
            img.Dispose()
            ' The new bitmap is assigned before the old one is disposed, so the picture box never
            ' holds a disposed image.
            Dim oldImage As Image = PictureBox1.Image
            PictureBox1.Image = bM
            If oldImage IsNot Nothing Then oldImage.Dispose()
            IMG_UTIL = Nothing
        Catch ex As Exception
        End Try
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' The item is labelled with the page and, in print mode, its printer. Its check state comes
    ''' from the page's own Checked property, and Tag holds the page so the print loops can reach
    ''' it.
    ''' </summary>
    Private Sub AddPage(ByVal Checked As Boolean, ByVal thisPage As frmLayout.Page)
        Dim item As New ListViewItem
        If myPrintType = printTypes.Print Then
            item.Text = thisPage.Text & " - " & thisPage.PageProps.PrinterName
        Else
            item.Text = thisPage.Text
        End If
        item.Tag = thisPage
        item.Checked = thisPage.PageProps.Checked
        Me.ListViewEx1.Items.Add(item)
    End Sub

    ''' <summary>
    ''' Runs only while the OK button is enabled, so the preview does not change during a print run;
    ''' any error, such as no focused item, is ignored.
    ''' </summary>
    Private Sub ListViewEx1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListViewEx1.SelectedIndexChanged
        Try
            If bOK.Enabled Then
                SetPreview(ListViewEx1.FocusedItem.Tag)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub bOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bOK.Click
        isPreview = False
        Print()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Prints or previews every checked page as many times as the spinner's current value. Print
    ''' mode is the only branch that sends output here.
    ''' </summary>
    Public Sub Print()
        Me.Cursor = Cursors.WaitCursor
        intPages = 0
        pageCount = 0

        For Each item As ListViewItem In ListViewEx1.Items
            If item.Checked Then
                intPages += 1
            End If
        Next
        ' With nothing checked, returns before the progress bar or controls are changed.
        If intPages = 0 Then Exit Sub
        intPages = CInt(intPages * txtCopies.Value)
        With ProgressBarX1
            .Visible = True
            .Value = 0
            ' For example, 3 checked pages and 2 copies give 6 pages and a bar maximum of 12.
            .Maximum = intPages * 2
            .TextVisible = True
            .Text = "Waiting..."

        End With
        With Me
            bOK.Enabled = False
            txtCopies.Enabled = False
            .ListViewEx1.HideSelection = False
            Application.DoEvents()
        End With


        If myPrintType = printTypes.Print Then
            ' Each copy is its own PrintDocument job.
            For cpys As Integer = 0 To CInt(txtCopies.Value - 1)
                Dim currentPageIndex As Integer = 0
                pageCount = 0
                For Each item As ListViewItem In ListViewEx1.Items
                    If item.Checked Then
                        item.Selected = True
                        Me.page = item.Tag
                        ' The starting index must be set before Print, because PrintPage continues
                        ' the search from here.
                        intPageListIndex = currentPageIndex

                        With PrintDoc
                            Try
                                .PrintController = PrintController1
                                .DocumentName = fMain.ProjectProps.JustFileName
                                .DefaultPageSettings.PrinterSettings.FromPage = 1
                                .DefaultPageSettings.PrinterSettings.ToPage = 1
                                .DefaultPageSettings.PrinterSettings.MinimumPage = 1
                                .DefaultPageSettings.PrinterSettings.MaximumPage = 1
                                .OriginAtMargins = False

                                ' Applies the first page's stored settings as the defaults. Later
                                ' pages are adjusted in QueryPageSettings.
                                .DefaultPageSettings = page.PageProps.GetPageSetting(.DefaultPageSettings)

                                If Not isPreview Then
                                    Try
                                        If .DefaultPageSettings.PrinterSettings.IsValid Then
                                            .Print()
                                        Else
                                            MsgBox("Printer '" & page.PageProps.PrinterName & "' is not available or has invalid settings." & vbNewLine & _
                                            "Please go to page setup to select a valid printer for this page and check settings.", _
                                                MsgBoxStyle.Information, fMain.AppTitle)
                                            HideProgress()
                                        End If
                                    Catch ex As Exception
                                        ' If there is no inner exception, reading it throws and
                                        ' the empty Catch leaves only the outer message.
                                        Dim s As String = ex.Message
                                        Try
                                            s &= ", Inner Exception: " & ex.InnerException.Message
                                        Catch
                                        End Try
                                        MsgBox("Could not print page " & CStr(intPageListIndex + 1) & ". Printer '" & page.PageProps.PrinterName & "' is not available or has invalid settings." & vbNewLine & _
                                        "Please go to page setup to select a valid printer for this page and check settings. Message: " & s, _
                                            MsgBoxStyle.Information, fMain.AppTitle)
                                        HideProgress()
                                    End Try
                                End If
                            Catch ex As Exception
                                ErrorHandle("Could not load printer settings. " & ex.Message, ex, "", "", False, True)
                                HideProgress()
                            End Try
                        End With

                        pageCount += 1
                        ' Only the first checked item starts the job; PrintPage reaches all the
                        ' others through its own loop.
                        Exit For
                    End If
                    currentPageIndex += 1
                Next
            Next ' copies

            ' In preview mode nothing was printed above; the dialog renders the document, running
            ' the same page events, and is sized and placed to cover the main form.
            If isPreview Then
                Dim ppd As New PrintPreviewDialog
                Try
                    With ppd
                        .Document = PrintDoc
                        .ShowInTaskbar = True
                        .Icon = Me.Icon
                        .Owner = fMain
                        .StartPosition = FormStartPosition.Manual
                        .Location = fMain.Location
                        .ClientSize = fMain.Size
                        .Size = fMain.Size
                    End With
                Catch ex As Exception
                    ErrorHandle("Could not load printer settings. " & ex.Message, ex, "", "", False, True)
                End Try
                Try
                    ppd.ShowDialog(Me)
                Catch ex As Exception
                    ErrorHandle("Cannot open print preview dialog.", ex, "", "", False, True)
                End Try
                ppd.Dispose()

            End If

        End If

        HideProgress()
        Me.Cursor = Cursors.Default
        bOK.Enabled = True
    End Sub

    ''' <summary>
    ''' Hides the bar and re-enables the controls that Print disabled.
    ''' </summary>
    Private Sub HideProgress()
        ProgressBarX1.Visible = False
        bOK.Enabled = True
        txtCopies.Enabled = True
    End Sub
    ''' <summary>
    ''' Checks or unchecks every page to match the box.
    ''' </summary>
    Private Sub chkSelectAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSelectAll.CheckedChanged
        For Each item As ListViewItem In Me.ListViewEx1.Items
            item.Checked = chkSelectAll.Checked
        Next
    End Sub
    Private Sub lblPrintStatus_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs)
    End Sub

    ''' <summary>
    ''' Shows a print preview of the checked pages instead of printing, then closes.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        isPreview = True
        Print()
        Me.Close()
    End Sub
End Class
