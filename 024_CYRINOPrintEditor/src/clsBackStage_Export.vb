' Drives the export panel of the main form. The first UpDateUI call builds a checkbox list of the
' selected page's layers, fills the format combo from clsExport's file types, restores the last
' format and attaches the handlers. Choosing a format sets the one-based filterIndex and swaps the
' output path's extension. Both the preview and the export button copy the checkbox states onto
' the page's layers by position. The export button then clears the target file and passes the
' page, path and filterIndex to clsExport.ExportNow. The isUpdating flag keeps the format handler
' quiet while a save-dialog choice is applied.
Option Compare Text

Imports System.IO
Imports CYRINO.VisualObjects
Imports IXRARIX.CADImportExport
Imports CYRINO.Imaging

Public Class clsBackStage_Export
    ''' <summary>
    ''' Set at the end of the first UpDateUI call; it gates the one-time list, combo and handler
    ''' setup, so the handlers are attached only once.
    ''' </summary>
    Dim _isInitialized As Boolean = False
    ''' <summary>
    ''' True only while btnExportFileName_Click applies the dialog result, so setting the combo
    ''' index there does not rerun the format handler's recomputation of filterIndex and extension.
    ''' </summary>
    Private isUpdating As Boolean = False
    Dim clsCAD As VSLLayers
    ''' <summary>
    ''' One-based format number shared by the combo (SelectedIndex + 1), the SaveFileDialog
    ''' FilterIndex and the Index of clsExport's file types; combo item 0 is format 1.
    ''' </summary>
    Dim filterIndex As Integer = 0
    ''' <summary>
    ''' A checkbox change rebuilds the preview only when the selected page's index differs from this
    ''' value; it starts at -1.
    ''' </summary>
    Dim lastPageIndex As Integer = -1

    Public Sub UpDateUI(isDirty As Boolean)
        Dim c As Boolean
        If Not String.IsNullOrEmpty(fMain.txtExportFileName.Text) Then
            c = IO.File.Exists(fMain.txtExportFileName.Text)
        End If
        fMain.lblExportStatus.Text = ""
        fMain.chkOpenExportFile.Width = 400

        If Not _isInitialized Then
            Dim p As ListView = fMain.itemPanelExportLayers
            p.View = View.Details
            p.FullRowSelect = False
            p.HideSelection = False
            p.GridLines = False
            p.CheckBoxes = True
            p.MultiSelect = False
            p.BackColor = SystemColors.Control
            p.BorderStyle = BorderStyle.None
            p.Items.Clear()
            p.Columns.Clear()
            ' One 310-pixel column with its header hidden, so each row shows just a checkbox and
            ' the layer name.
            p.Columns.Add("", 310, HorizontalAlignment.Left)
            p.HeaderStyle = ColumnHeaderStyle.None

            Try
                ' The layer list comes from the page selected at the first call. btnExportNow
                ' writes checkbox states into the selected page's layer list by position.
                clsCAD = fMain.SelectedPage.DS.Layers
                Application.DoEvents()
                Dim CADLayers = clsCAD.m_LayersList.ToArray
                For Each L In CADLayers
                    Dim layerItem = New ListViewItem(L.Name, 0)
                    ' Each checkbox starts from the layer's current visibility.
                    layerItem.Checked = L.Visible
                    fMain.itemPanelExportLayers.Items.Add(layerItem)
                Next
            Catch ex As Exception
                ' On failure the error is shown and the controls are disabled, but the format
                ' combo below is still filled.
                ErrorHandle("Cannot export CAD. Export Library not registered properly.", ex, "", "CreateCADFile", False, True)
                EnableUI(False)
            End Try

            Dim exporter = New clsExport
            ' Items are added in GetFileTypes order, and SetFileType maps format n to combo
            ' position n-1, so this order must line up with the dialog's filter list.
            Dim ft = exporter.GetFileTypes.ToArray
            For Each fty In ft
                'allows us to show the user the default extension ex: .png just for fun
                Dim filterFriendlyName = String.Format("{0} ({1})", fty.Name, fty.Extension.ToUpper)
                fMain.cmbExportType.Items.Add(filterFriendlyName)
            Next
            ' Restores the saved format; an out-of-range value falls back to the first combo item
            ' inside SetFileType.
            SetFileType(fMain.Settings.Items.LastExportFormat)

            If Not _isInitialized Then
                AddHandler fMain.btnExportFileName.Click, AddressOf btnExportFileName_Click
                AddHandler fMain.btnExportNow.Click, AddressOf btnExportNow_Click
                AddHandler fMain.cmbExportType.SelectedIndexChanged, AddressOf cmbExportType_SelectedIndexChanged
                AddHandler fMain.itemPanelExportLayers.ItemChecked, AddressOf itemPanelExportLayers_SelectedIndexChanged_1
            End If
            ' SetFileType ran before the handler was attached, so the handler is called directly
            ' to give the file name its extension and the layer list its enabled state.
            cmbExportType_SelectedIndexChanged(Nothing, Nothing)
            Application.DoEvents()
            cmbExportType_SelectedIndexChanged(Nothing, Nothing)
        End If

        ' The preview is rebuilt on the first call, or whenever the caller reports the page as
        ' changed.
        If isDirty Or Not _isInitialized Then
            SetPreview(fMain.SelectedPage)
        End If
        _isInitialized = True
    End Sub

    Private Sub cmbExportType_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Not isUpdating Then
            ' With nothing selected, SelectedIndex is -1, so filterIndex becomes 0, no type
            ' matches and the extension stays ".png".
            filterIndex = fMain.cmbExportType.SelectedIndex + 1

            'special handler for image export, use appropriate extension with the filter index user selects 
            Dim ext = ".png"
            Dim exporter = New clsExport
            Dim ft = exporter.GetFileTypes

            ' If several types share the index, the last one wins.
            For Each fty In ft
                If fty.Index = filterIndex Then
                    ext = fty.Extension
                End If
            Next

            Try
                ' An empty box gets the project file name, or Documents\Export1.dwg when there is
                ' none. For example, with ext ".png" that becomes ...\Export1.png.
                If String.IsNullOrEmpty(fMain.txtExportFileName.Text) Then
                    If Not String.IsNullOrEmpty(fMain.ProjectProps.FileName) Then
                        fMain.txtExportFileName.Text = fMain.ProjectProps.FileName
                    Else
                        fMain.txtExportFileName.Text = My.Computer.FileSystem.SpecialDirectories.MyDocuments & "\Export1.dwg"
                    End If
                End If
                ' ChangeExtension replaces only the last extension. A path it rejects throws, and
                ' the exception is swallowed, leaving the text as it was.
                fMain.txtExportFileName.Text = Path.ChangeExtension(fMain.txtExportFileName.Text, ext)
            Catch ex As Exception
            End Try

            ' Option Compare Text makes these comparisons case-insensitive, so ".DWG" also enables
            ' the layer list.
            fMain.itemPanelExportLayers.Enabled = ext = ".dwg" Or ext = ".dxf"
        End If
    End Sub

    Private Sub itemPanelExportLayers_SelectedIndexChanged_1(sender As Object, e As EventArgs)
        ' Runs on every checkbox change, but redraws only when the selected page differs from the
        ' one last previewed.
        If fMain.SelectedPage.Index <> lastPageIndex Then
            SetPreview(fMain.SelectedPage)
            lastPageIndex = fMain.SelectedPage.Index
        End If
    End Sub

    Private Sub btnExportFileName_Click(sender As Object, e As EventArgs)
        Try
            Dim dialog = New SaveFileDialog
            ' The dialog opens on the format currently chosen in the combo.
            dialog.FilterIndex = fMain.cmbExportType.SelectedIndex + 1
            dialog.Title = "Export as..."
            dialog.InitialDirectory = fMain.Settings.Items.LastExportDir
            dialog.SupportMultiDottedExtensions = True
            dialog.FileName = Path.GetFileNameWithoutExtension(fMain.txtExportFileName.Text)

            'IMPORTANT: changing this filter string can change users default view point for all plans
            dialog.Filter = "AutoCAD 2008 Drawing|*.dwg|" &
                    "AutoCAD 2000 Drawing|*.dwg|" &
                    "AutoCAD R14 Drawing|*.dwg|" &
                    "AutoCAD 2000 DXF|*.dxf|" &
                    "AutoCAD R14 DXF|*.dxf|" &
                    "JPeg Image|*.jpg|" &
                    "PNG Image|*.png|" &
                    "Bitmap Image|*.bmp"

            ' The dialog's FilterIndex is the one-based position in the eight-entry filter above.
            ' It becomes filterIndex, so the filter order must match the combo items.
            If dialog.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                ' Raised before SetFileType changes the combo and cleared after the Try, so it is
                ' reset even when an error occurs.
                isUpdating = True
                filterIndex = dialog.FilterIndex
                Dim fName = dialog.FileName
                ' Persists the format and folder for the next dialog and for the next first
                ' UpDateUI call.
                fMain.Settings.Items.LastExportFormat = filterIndex
                fMain.Settings.Items.LastExportDir = Path.GetDirectoryName(fName)
                fMain.txtExportFileName.Text = fName
                SetFileType(filterIndex)
            End If
            dialog.Dispose()
        Catch ex As Exception
            ErrorHandle("Cannot export,", ex, "", "Export Wizard", False, True)
        End Try
        isUpdating = False
    End Sub

    Private Sub btnExportNow_Click(sender As Object, e As EventArgs)
        ' Resyncs filterIndex and the extension with the combo before exporting.
        cmbExportType_SelectedIndexChanged(Nothing, Nothing)
        Dim layersList = fMain.SelectedPage.DS.Layers.m_LayersList
        Dim i = 0
        ' The i-th checkbox goes to the i-th layer. An item past the end of the layer list throws,
        ' the exception is swallowed, and that item is skipped.
        For Each L As ListViewItem In fMain.itemPanelExportLayers.Items
            Try
                Dim oLayer = layersList.Item(i)
                oLayer.Visible = L.Checked
                layersList.Item(i) = oLayer
                i += 1
            Catch ex As Exception

            End Try
        Next
        layersList = Nothing
        Dim mb = fMain
        ' Accents are stripped before the existence check and the export, so both use the
        ' normalised path.
        mb.txtExportFileName.Text = FileHelper.RemoveAccents(mb.txtExportFileName.Text)
        ' Any existing file is deleted first. If the delete fails, the user is told and the export
        ' stops before the UI is disabled.
        If File.Exists(mb.txtExportFileName.Text) Then
            Try
                File.Delete(mb.txtExportFileName.Text)
            Catch ex As Exception
                MsgBox("Cannot delete the existing file. Maybe locked or in-use." & vbNewLine & "Try export with a different file name.", MsgBoxStyle.Critical, "Export")
                Exit Sub
            End Try
        End If
        EnableUI(False)
        ShowBuzy(True)
        ' Lets the disabled controls and the spinner repaint before the export blocks the UI
        ' thread.
        Application.DoEvents()
        Dim exporter = New clsExport
        ' When ExportNow returns False, no note is shown; the UI is re-enabled in either case.
        If exporter.ExportNow(fMain.SelectedPage.DS, mb.txtExportFileName.Text, filterIndex) Then
            If fMain.chkOpenExportFile.Checked Then
                Try
                    Try
                        Progress.ExportProgressUpdate("Opening file " & Path.GetFileName(mb.txtExportFileName.Text) & "...")
                        ' Opens the file with its associated program; a failure shows an
                        ' information box instead of the toast.
                        Process.Start(fMain.txtExportFileName.Text)
                        mb.ShowToastNote("Export " & Path.GetFileName(mb.txtExportFileName.Text) & " complete!")
                    Catch ex As Exception
                        MessageBox.Show(fMain, "Cannot open file. You must have an associated program installed to open this file type.", "Export", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End Try
                    ' After the open attempt, reports an error if the exported file is missing.
                    If Not File.Exists(fMain.txtExportFileName.Text) Then
                        ErrorHandle("Cannot open exported file. Cannot find: " & fMain.txtExportFileName.Text, Nothing, "", "", False, True)
                    End If
                Catch ex As Exception
                End Try
            Else
                mb.ShowToastNote("Export " & Path.GetFileName(mb.txtExportFileName.Text) & " complete!")
            End If
        End If
        ShowBuzy(False)
        EnableUI(True)
        mb = Nothing
    End Sub

    Private Sub SetFileType(FilterIndex As Integer)
        Try
            ' Saved format 7 selects combo item 6. An out-of-range value throws, so item 0 is
            ' chosen and the saved format is left unchanged.
            fMain.cmbExportType.SelectedIndex = FilterIndex - 1 'zero based
            fMain.Settings.Items.LastExportFormat = FilterIndex
        Catch ex As Exception
            Try
                fMain.cmbExportType.SelectedIndex = 0
            Catch ex2 As Exception
                ErrorHandle("Cannot set export type.", Nothing, "", "", False, True)
            End Try
        End Try
    End Sub

    Private Sub EnableUI(ByVal b As Boolean)
        Dim mb = fMain
        mb.txtExportFileName.Enabled = b
        mb.btnExportFileName.Enabled = b
        mb.btnExportNow.Enabled = b
        mb.itemPanelExportLayers.Enabled = b
    End Sub

    Private Sub ShowBuzy(ByVal b As Boolean)
        Dim mb = fMain
        mb.circleExport.Visible = b
        mb.circleExport.IsRunning = b
        ' The status text is cleared only when the spinner is hidden.
        If Not b Then mb.lblExportStatus.Text = ""
        mb = Nothing
    End Sub

    Private Sub SetPreview(thisPage As frmLayout.Page)
        Application.DoEvents()
        ' Applies the same positional checkbox-to-layer copy as the export button, so the preview
        ' shows the checked layers.
        Dim layersList = thisPage.DS.Layers.m_LayersList
        Dim i = 0
        For Each L As ListViewItem In fMain.itemPanelExportLayers.Items
            Try
                Dim oLayer = layersList.Item(i)
                oLayer.Visible = L.Checked
                layersList.Item(i) = oLayer
                i += 1
            Catch ex As Exception

            End Try
        Next
        layersList = Nothing
        With fMain.pnlExportPreview
            .Text = "Creating preview..."
            .Visible = False
            Application.DoEvents()
            Try
                ' Drawing layers are forced on for the render and the previous setting is restored
                ' afterwards.
                Dim tmp As Boolean = thisPage.DS.EnableDrawingLayers
                thisPage.DS.EnableDrawingLayers = True
                Dim img As Image = thisPage.DS.SaveAsUtility.ToImage(thisPage.DS)
                thisPage.DS.EnableDrawingLayers = tmp
                Dim imgUtil As New CYRINO.Imaging.ImagingUtility(img)
                ' With no image, the method exits and leaves the panel hidden.
                If imgUtil.m_inputImage Is Nothing Then
                    Exit Sub
                End If

                ' Fits the image into the panel inside a 50-pixel margin, rounding on assignment
                ' to Integer. For a 500x400 panel, a 1000x500 image gives w=400 and h=200. A
                ' 500x1000 image gives h=800, which exceeds 300, so h=300 and w=150.
                Dim borderSize As Integer = 50
                Dim w As Integer = fMain.pnlExportPreview.Width - borderSize * 2
                Dim h As Integer = w * (img.Height / img.Width)
                If h > fMain.pnlExportPreview.Height - borderSize * 2 Then
                    h = fMain.pnlExportPreview.Height - borderSize * 2
                    w = h * (img.Width / img.Height)
                End If

                Dim thumbnail As Image = imgUtil.CreateThumbNail(w, h)
                Dim img2 As Bitmap = New Bitmap(w, h)
                Dim g As Graphics = Graphics.FromImage(img2)
                g.DrawImage(thumbnail, 0, 0)
                'drowpshadow doesn't allow drawing inside the image, so we draw after.
                Dim rec = New Rectangle(0, 0, thumbnail.Width - 2, thumbnail.Height - 2)
                Using borderPen As New Pen(Color.FromArgb(106, 106, 106), 1)
                    g.DrawRectangle(borderPen, rec)
                End Using
                thisPage.DS.DrawDropShadow(g, rec)
                g.Dispose()
                thumbnail.Dispose()
                img.Dispose()
                imgUtil = Nothing
                With fMain.pnlExportPreview
                    ' The old background is disposed only after the new one is set, so the panel
                    ' never holds a disposed image.
                    Dim oldBackground = .Style.BackgroundImage
                    .Style.BackgroundImage = img2
                    If oldBackground IsNot Nothing Then oldBackground.Dispose()
                    .Text = ""
                    .Visible = True
                End With
            Catch ex As Exception
            End Try
        End With
    End Sub

End Class
