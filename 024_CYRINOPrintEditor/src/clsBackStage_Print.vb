' Runs the print backstage. It fills a checklist with one row per layout page plus a final "Select
' All" row, and shows a scaled, shadowed thumbnail of the focused page. It prints the checked
' pages through one shared PrintDocument. Print starts one job per copy at the first checked row.
' PrintDoc_QueryPageSettings then applies each page's printer, orientation and paper.
' PrintDoc_PrintPage draws the current page and moves the shared page and intPageListIndex to the
' next checked row. The file also defines a preset list of named page sizes.
Option Compare Text

Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports CYRINO.Imaging

''' <summary>
''' Drives controls on fMain directly. Its state lives in fields declared between the event
''' handlers, and UpDateUI must run before any handler is attached.
''' </summary>
Public Class clsBackStage_Print

#Region "Print"

    Private _updated As Boolean = False
    Public Sub UpDateUI(isDirty As Boolean)
        ShowBuzy(False)
        ' Runs on first use, and again whenever the caller reports the pages changed. Later calls
        ' with isDirty False do nothing but hide the progress bar.
        If Not _updated Or isDirty Then 'this sub needs to run again if the app is active
            ' The list setup and AddHandler calls happen only once, because repeating AddHandler
            ' would attach the same handler again and each event would fire it twice.
            If Not _updated Then
                'refresh everyting
                With fMain.listPrintPages
                    .View = View.Details
                    .FullRowSelect = False
                    .HideSelection = False
                    .GridLines = False
                    .CheckBoxes = True
                    .MultiSelect = False
                    .BorderStyle = BorderStyle.None
                    .Items.Clear()
                    .Columns.Clear()
                    .Columns.Add("", 310, System.Windows.Forms.HorizontalAlignment.Left)
                    .HeaderStyle = ColumnHeaderStyle.None
                End With

                AddHandler fMain.btnPrintNow.Click, AddressOf btnPrintNow_Click
                AddHandler fMain.listPrintPages.SelectedIndexChanged, AddressOf listPrintPages_SelectedIndexChanged
                AddHandler fMain.listPrintPages.ItemCheck, AddressOf listPrintPages_ItemCheck
                AddHandler fMain.chkPrintSelectAll.CheckedChanged, AddressOf chkPrintSelectAll_SelectedIndexChanged

                uiReady = True
            End If
            CreatePageList()
        End If
        _updated = True
    End Sub

    Private Sub chkPrintSelectAll_SelectedIndexChanged(sender As Object, e As EventArgs)
        For Each i As ListViewItem In fMain.listPrintPages.Items
            i.Checked = CType(sender, CheckBox).Checked
        Next
    End Sub
    Private Sub listPrintPages_ItemCheck(sender As Object, e As ItemCheckEventArgs)

        ' The last row is always the "Select All" row added by CreatePageList, so changing its
        ' check mark copies the new state to every page row before it.
        If e.Index = fMain.listPrintPages.Items.Count - 1 Then
            'check all
            For i As Integer = 0 To fMain.listPrintPages.Items.Count - 2
                fMain.listPrintPages.Items(i).Checked = CBool(e.NewValue)
            Next
        Else
            ' uiReady is False before setup and while EnableUI(False) is in effect during
            ' printing. This stops check changes from moving the selection at those times.
            If uiReady Then
                If e.NewValue = CheckState.Checked Then
                    CType(sender, ListView).Items(e.Index).Focused = True
                    CType(sender, ListView).Items(e.Index).Selected = True
                End If
            End If
        End If
    End Sub
    Private Sub listPrintPages_SelectedIndexChanged(sender As Object, e As EventArgs)
        ' SelectedIndices(0) throws while the list briefly has no selection during a selection
        ' change, and the empty Catch swallows that.
        Try
            If uiReady Then
                Application.DoEvents()
                Dim newIndex As Integer = fMain.listPrintPages.SelectedIndices(0)
                ' Skips rebuilding the preview when the same row is reselected or when the "Select
                ' All" row (the last index) is chosen, since that row's Tag is Nothing.
                If newIndex <> lstIndex AndAlso newIndex < fMain.listPrintPages.Items.Count - 1 Then SetPreview(fMain.listPrintPages.FocusedItem.Tag)
                lstIndex = fMain.listPrintPages.SelectedIndices(0)
                fMain.listPrintPages.MultiSelect = False
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub btnPrintNow_Click(sender As Object, e As EventArgs)
        With fMain
            EnableUI(False)
            ShowBuzy(True)
            Application.DoEvents()
            ' With isPreview False, Print sends each job to the printer instead of building a
            ' preview dialog.
            isPreview = False
            Print()
            ShowBuzy(False)
            EnableUI(True)
        End With
    End Sub
    Private Sub EnableUI(b As Boolean)
        uiReady = b
        With fMain
            .btnPrintNow.Enabled = b
            .numPrintCopies.Enabled = b
            .chkPrintSelectAll.Enabled = b
            .listPrintPages.Enabled = b
        End With
    End Sub
    Private Sub ShowBuzy(b As Boolean)
        fMain.ProgressBarX1.Visible = b
    End Sub
    ''' <summary>
    ''' Called from both QueryPageSettings and PrintPage, so each printed page advances the bar by
    ''' two, matching Maximum = intPages * 2 set in Print.
    ''' </summary>
    Private Sub UpdateProgressCount()
        With fMain.ProgressBarX1
            .Value += 1
        End With
        Application.DoEvents()
    End Sub
    Private Sub CreatePageList()

        With fMain.listPrintPages
            .Items.Clear()
            Dim activePageIndex = 0

            ' Rows follow the order of fMain.pagesList. Each row's Tag holds the page object,
            ' which SetPreview and Print read back.
            For i As Integer = 0 To fMain.pagesList.Items.Count - 1
                Dim p As frmLayout.Page = fMain.PageForm.Pages(fMain.pagesList.Items(i).Tag)
                Dim selected = fMain.PageForm.SelectedPageIndex = i
                Dim li As New ListViewItem
                If p.Text = "" Then p.Text = "Page " & (i + 1)
                li.Text = p.Text & " - " & p.PageProps.PrinterName
                li.Tag = p
                li.Checked = p.PageProps.Checked
                li.ToolTipText = li.Text
                .Items.Add(li)
                ' For example, with three pages and PageForm.SelectedPageIndex = 1, rows 0–2 are
                ' pages and row 3 is "Select All". Row 1 is then selected, focused and
                ' force-checked; it stays 0 if no page matches.
                If selected Then activePageIndex = i
            Next

            ''add select all
            Dim myLI As New ListViewItem
            myLI.Text = "Select All"
            myLI.Tag = Nothing
            .Items.Add(myLI)

            ' Always true here, because the "Select All" row was just added even when there are no
            ' pages.
            If .Items.Count > 0 Then

                .Items(activePageIndex).Selected = True
                .Items(activePageIndex).Focused = True
                .Items(activePageIndex).Checked = True

                SetPreview(fMain.PageForm.SelectedPage)

            End If

        End With

    End Sub
    Private Sub SetPreview(ByVal thisPage As frmLayout.Page)

        fMain.pnlPrintPreview.Text = "Creating preview..."
        Application.DoEvents()

        'save copies to last page
        Try
            ' The copies spinner is shared, so its value is written back to the previously shown
            ' page before switching. This keeps the copy count per page. The Try covers the first
            ' call, when lstPage is still the blank initial page.
            If Not IsNothing(lstPage.PageProps) Then lstPage.PageProps.Copies = fMain.numPrintCopies.Value
        Catch ex As Exception

        End Try
        lstPage = thisPage
        Dim p As PageProperties = thisPage.PageProps

        'load copies
        With fMain.numPrintCopies
            ' The value is set before the 1–20 range, so a stored value outside that range depends
            ' on how the spinner control handles it.
            .Value = p.Copies
            .MinValue = 1
            .MaxValue = 20
        End With

        ''load printer
        Dim pAPI As New clsPrintAPI()

        ''load other info
        Dim rotate As String = ""
        Dim w = p.GetDistanceFromPixels(p.PageWidth / 100)
        Dim h = p.GetDistanceFromPixels(p.PageHeight / 100)
        Dim pageInfo As String = ""


        pageInfo = "Printer: " & p.PrinterName & rotate & vbCrLf & "Paper: " & p.PaperName & _
            ", Paper Size: " & w & " X " & h
        fMain.lblPrintInfo.Text = pageInfo

        p = Nothing

        Try
            ''get image
            Dim img As Image = thisPage.DS.SaveAsUtility.ToImage(thisPage.DS)
            Dim im As ImagingUtility = New ImagingUtility(img)

            If im.m_inputImage Is Nothing Then Exit Sub

            ''set preview width
            Dim minPadding As Integer = 50
            ' Fits the thumbnail inside the panel minus 50 pixels of padding on each side. It uses
            ' the full width first, then limits by height. For a 600×500 panel and an 850×1100
            ' image: w1 = 500 and h1 = 647. That exceeds 400, so h1 = 400 and w1 = CInt(400 × 850
            ' / 1100) = 309.
            Dim w1 = fMain.pnlPrintPreview.Width - (minPadding * 2)
            Dim h1 = CInt(w1 * (img.Height / img.Width))

            If h1 > fMain.pnlPrintPreview.Height - (minPadding * 2) Then
                h1 = fMain.pnlPrintPreview.Height - (minPadding * 2)
                w1 = CInt(h1 * (img.Width / img.Height))
            End If

            ''get thumbnail
            Dim imgThumb As Image = im.CreateThumbNail(w1, h1)

            ''add shadow material
            Dim bm As New Bitmap(w1, h1)
            Dim g As Graphics = Graphics.FromImage(bm)
            g.DrawImage(imgThumb, 0, 0)
            ' The rectangle is 2 pixels smaller than the thumbnail so its right and bottom edges
            ' fall inside the bitmap.
            Dim r As New Rectangle(0, 0, imgThumb.Width - 2, imgThumb.Height - 2)
            Using pn As New Pen(Color.FromArgb(106, 106, 106), 1)
                g.DrawRectangle(pn, r)
            End Using
            thisPage.DS.DrawDropShadow(g, r)
            g.Dispose()
            imgThumb.Dispose()
            img.Dispose()

            im = Nothing

            With fMain.pnlPrintPreview
                ' The old background bitmap is disposed only after the new one is assigned, so the
                ' panel never holds a disposed image.
                Dim oldBackground = .Style.BackgroundImage
                .Style.BackgroundImage = bm
                If oldBackground IsNot Nothing Then oldBackground.Dispose()
                .Text = ""
            End With

        Catch ex As Exception

        End Try

    End Sub

    Private pageCount As Integer = 0

    Public Sub Print()
        ' intPages is the total pages across all copies. For example, 3 checked pages × 2 copies =
        ' 6, which is also the denominator of the "Printing n of m" text.
        intPages = 0
        pageCount = 0
        For Each i As ListViewItem In fMain.listPrintPages.Items
            If i.Checked AndAlso TypeOf (i.Tag) Is frmLayout.Page Then intPages += 1
        Next
        intPages = intPages * fMain.numPrintCopies.Value

        With fMain.ProgressBarX1
            .Visible = True
            .Value = 0
            .Maximum = intPages * 2
            .TextVisible = True
            .Text = "Waiting..."
        End With

        Application.DoEvents()

        ' Each copy is a separate print job. The loop exits after the first checked row, and the
        ' remaining checked rows of that copy are reached through HasMorePages in
        ' PrintDoc_PrintPage.
        For j As Integer = 0 To fMain.numPrintCopies.Value - 1
            Dim index = 0
            pageCount = 0

            For Each i As ListViewItem In fMain.listPrintPages.Items
                If i.Checked And TypeOf (i.Tag) Is frmLayout.Page Then
                    i.Selected = True
                    page = i.Tag
                    ' intPageListIndex records where this job starts, so PrintDoc_PrintPage
                    ' searches for the next checked row from here.
                    intPageListIndex = index
                    With PrintDoc
                        Try
                            ''assign printer settings
                            .PrintController = PrintController1
                            .DocumentName = fMain.ProjectProps.JustFileName
                            .DefaultPageSettings.PrinterSettings.FromPage = 1
                            .DefaultPageSettings.PrinterSettings.ToPage = 1
                            .DefaultPageSettings.PrinterSettings.MinimumPage = 1
                            .DefaultPageSettings.PrinterSettings.MaximumPage = 1
                            .OriginAtMargins = False


                            ' assign to default 
                            .DefaultPageSettings = page.PageProps.GetPageSetting(.DefaultPageSettings)

                            If isPreview = False Then
                                Try
                                    If .DefaultPageSettings.PrinterSettings.IsValid Then
                                        .Print()
                                    Else
                                        MsgBox("Printer '" & page.PageProps.PrinterName & "' is not available or has invalid settings." & vbNewLine & "Please go to page setup to select a valid printer for this page and check settings.", MsgBoxStyle.Information, fMain.AppTitle)
                                    End If
                                Catch ex As Exception
                                    Dim msg As String = ex.Message
                                    ' The nested Try drops the inner-exception text when there is
                                    ' no InnerException, instead of failing inside the handler.
                                    Try
                                        msg &= ", Inner Exception: " & ex.InnerException.Message
                                    Catch
                                    End Try
                                    MsgBox("Could not print page " & (intPageListIndex + 1) & ". Printer '" & page.PageProps.PrinterName & "' is not available or has invalid settings." & vbNewLine & "Please go to page setup to select a valid printer for this page and check settings. Message: " & msg, MsgBoxStyle.Information, fMain.AppTitle)
                                End Try
                            End If

                        Catch ex As Exception
                            ErrorHandle("Could not load printer settings. " & ex.Message, ex, "", "", False, True)
                        End Try
                    End With

                    pageCount += 1
                    Exit For
                End If

                index += 1
            Next
        Next


        ' In preview mode the loop above prints nothing. The same document is shown in a dialog
        ' placed over the main form and sized to match it.
        If isPreview = True Then
            Dim dd As New PrintPreviewDialog
            Try
                dd.Document = PrintDoc
                dd.ShowInTaskbar = True
                dd.Icon = fMain.Icon
                dd.Owner = fMain
                dd.StartPosition = FormStartPosition.Manual
                dd.Location = fMain.Location
                dd.ClientSize = fMain.Size
                dd.Size = fMain.Size
            Catch ex As Exception
                ErrorHandle("Could not load printer settings. " & ex.Message, ex, "", "", False, True)
            End Try
            Try
                dd.ShowDialog(Me)
            Catch ex As Exception
                ErrorHandle("Cannot open print preview dialog.", ex, "", "", False, True)
            End Try
            dd = Nothing

        End If

    End Sub
    Public WithEvents PrintDoc As New System.Drawing.Printing.PrintDocument
    Public WithEvents PrintController1 As New StandardPrintController
    ''' <summary>
    ''' After each job finishes, the editor's selected page surface is redrawn and zoomed to fit.
    ''' </summary>
    Private Sub PrintDoc_EndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs) Handles PrintDoc.EndPrint
        fMain.SelectedPage.DS.Invalidate()
        fMain.SelectedPage.DS.ZoomToFit()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Raised before every page of a job, including pages reached through HasMorePages, so each
    ''' page uses its own printer name and paper.
    ''' </summary>
    Private Sub PrintDoc_QueryPageSettings(sender As Object, e As System.Drawing.Printing.QueryPageSettingsEventArgs) Handles PrintDoc.QueryPageSettings
        UpdateProgressCount()

        'assin custom paper size for this document
        Dim p As PageProperties = page.PageProps

        e.PageSettings.PrinterSettings.PrinterName = p.PrinterName

        ' A surface wider than it is tall prints landscape; a square surface prints portrait.
        If Me.page.DS.SurfaceBounds.Width > Me.page.DS.SurfaceBounds.Height Then
            e.PageSettings.Landscape = True
        Else
            e.PageSettings.Landscape = False
        End If

        Dim b As New StandardPrintController
        Dim found As Boolean = False
        ' The first printer paper with the same name is assigned, but it counts as found only if
        ' its width and height also equal the page's. For example, a "Letter" page of 900×1100
        ' matches the name, but found stays False, so the custom size below replaces it.
        For Each i As PaperSize In e.PageSettings.PrinterSettings.PaperSizes
            If i.PaperName = p.PaperName Then
                e.PageSettings.PaperSize = i
                If i.Width <> p.PageWidth OrElse i.Height <> p.PageHeight Then
                    Exit For
                Else
                    found = True
                    Exit For
                End If
            End If
        Next

        If page.PageProps.IsCustomPaperSize Or found = False Then
            ' PaperSize takes hundredths of an inch, so PageWidth and PageHeight are used as such,
            ' rounded by CInt.
            Dim ps As New PaperSize("Custom Paper Size", CInt(p.PageWidth), CInt(p.PageHeight))
            e.PageSettings.PaperSize = ps
        End If

        p = Nothing

    End Sub

    ''' <summary>
    ''' page is the page currently being printed. Print sets it for the first page,
    ''' PrintDoc_PrintPage advances it, and PrintDoc_QueryPageSettings reads it.
    ''' </summary>
    Dim page As frmLayout.Page
    Dim isPreview As Boolean = False
    Protected myFileName As String
    Private IsActivated As Boolean
    Dim Props As PageProperties

    ''' <summary>
    ''' lstPage is the page whose copy count the spinner is showing. SetPreview saves the spinner
    ''' into it before switching to another page.
    ''' </summary>
    Dim lstPage As New frmLayout.Page
    ''' <summary>
    ''' lstIndex is the last selected row. It starts at -1 so the first selection always refreshes
    ''' the preview.
    ''' </summary>
    Dim lstIndex As Integer = -1
    Dim uiReady As Boolean = False

    Dim intPageListIndex As Integer
    Dim intPages As Integer = 0
    Private Sub PrintDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDoc.PrintPage
        UpdateProgressCount()

        Dim msg = String.Format("Printing {0} of {1}", pageCount + 1, intPages)
        fMain.ProgressBarX1.Text = msg

        Dim scale As Single = 1.04
        Dim settings As PageSettings = PrintDoc.DefaultPageSettings

        e.Graphics.Clear(Color.White)

        ''save margin settings
        Dim v As RectangleF = page.DS.SurfaceMargins
        Dim m As New RectangleF(CSng(e.MarginBounds.X), CSng(e.MarginBounds.Y), CSng(e.MarginBounds.Width), CSng(e.MarginBounds.Height))

        ' On a real printer the graphics origin sits at the printable area's corner. Translating
        ' by the negative printable-area offset puts drawing back in paper coordinates, with the X
        ' and Y offsets swapped for landscape. Preview output skips this.
        If PrintDoc.PrintController.IsPreview = False Then
            e.Graphics.ResetTransform()
            If e.PageSettings.Landscape = False Then
                m.X -= e.PageSettings.HardMarginY
                m.Y -= e.PageSettings.HardMarginX
                e.Graphics.TranslateTransform(-e.PageSettings.PrintableArea.X, -e.PageSettings.PrintableArea.Y)
            Else
                m.X -= e.PageSettings.HardMarginX
                m.Y -= e.PageSettings.HardMarginY
                e.Graphics.TranslateTransform(-e.PageSettings.PrintableArea.Y, -e.PageSettings.PrintableArea.X)
            End If
        End If

        ' When DBug is set, the page, printable area, clip, margins, resolution and transform
        ' values are drawn in gray at the top-left margin of the sheet.
        If DBug Then
            Dim str As String = "Page Bounds: " & e.PageBounds.ToString & _
                vbCrLf & "Printable area: " & e.PageSettings.PrintableArea.ToString & _
                vbCrLf & "Graphics Clip: " & e.Graphics.VisibleClipBounds.ToString & _
                vbCrLf & "Final bounds: " & m.ToString & _
                vbCrLf & "Surface Bounds: " & page.DS.SurfaceBounds.ToString & _
                vbCrLf & "Surface Margins: " & page.DS.SurfaceMargins.ToString & _
                vbCrLf & "Print Res: " & PrintDoc.DefaultPageSettings.PrinterResolution.ToString() & _
                vbCrLf & "DPI: " & e.Graphics.DpiX & _
                vbCrLf & "TranslateTransform point:" & New Point(-e.PageSettings.PrintableArea.Y, -e.PageSettings.PrintableArea.X).ToString & _
                vbCrLf & "Page Unit: " & e.Graphics.PageUnit.ToString & ", Controller.IsPreview: " & PrintDoc.PrintController.IsPreview.ToString
            e.Graphics.DrawString(str, SystemFonts.DialogFont, Brushes.DarkGray, e.MarginBounds.X + 4, e.MarginBounds.Y + 4)
        End If

        ''print action
        page.DS.PrintObjects(e.Graphics, scale)

        Dim foundNext = False
        Dim l As Integer = 0

        'setup for next page
        For k As Integer = intPageListIndex + 1 To fMain.listPrintPages.Items.Count - 2
            Dim i As ListViewItem = fMain.listPrintPages.Items(k)
            If i.Checked Then
                'only setup for the next page with an item
                i.Selected = True
                page = i.Tag
                ' Updating the preview here also moves the copies spinner to the next page, after
                ' saving its value into the page just printed.
                SetPreview(page)
                Application.DoEvents()
                ''add to the count
                pageCount += 1
                intPageListIndex = k
                foundNext = True
                Exit For
            End If

            l += 1
        Next

        e.HasMorePages = foundNext
    End Sub

    Public Sub New()

    End Sub

#End Region

End Class
Public Class PageItem
    Public Name As String
    Public Width As Double
    Public Height As Double
    Public Sub New(ByVal MyName As String, ByVal w As Double, ByVal h As Double)
        Name = MyName
        Width = w
        Height = h
    End Sub
End Class
Public Class clsPrintPageSizes
    Inherits CollectionBase

    ''' <summary>
    ''' Reading an index outside the list returns Nothing instead of throwing, while setting an
    ''' index outside the list still throws.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As PageItem
        Get
            Try
                Return CType(List(index), PageItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
        Set(ByVal Value As PageItem)
            List(index) = Value
        End Set
    End Property

    Public Function Add(ByVal value As PageItem) As Integer
        Return (List.Add(value))
    End Function

    Public Sub AddRange(ByVal value() As PageItem)
        Dim i As Integer
        For i = 0 To value.Length - 1
            Add(value(i))
        Next i
    End Sub

    Public Function Contains(ByVal value As PageItem) As Boolean
        Return (List.Contains(value))
    End Function
    Public Function IndexOf(ByVal value As PageItem) As Integer
        Return (List.IndexOf(value))
    End Function
    Public Sub Insert(ByVal index As Integer, ByVal value As PageItem)
        List.Insert(index, value)
    End Sub
    Public Sub Remove(ByVal value As PageItem)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Every new collection starts with these nine presets. "B Size Sheet" has the same dimensions
    ''' as "Tabloid", and "Custom" is zero by zero.
    ''' </summary>
    Public Sub New()
        Add(New PageItem("Letter", 850, 1100)) 'these are pixels
        Add(New PageItem("Legal", 850, 1400))
        Add(New PageItem("Tabloid", 1100, 1700))

        Add(New PageItem("A3", 1169, 1654))

        Add(New PageItem("B Size Sheet", 1100, 1700))
        Add(New PageItem("C Size Sheet", 1700, 2200))
        Add(New PageItem("D Size Sheet", 2200, 3400))
        Add(New PageItem("E Size Sheet", 3400, 4400))
        Add(New PageItem("Custom", 0, 0))
    End Sub
End Class
