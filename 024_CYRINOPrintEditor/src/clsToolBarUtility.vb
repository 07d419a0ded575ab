' Keeps the main form's properties ribbon in step with the selected graphic object, and passes
' ribbon commands back to that object's editor. UpdateToolBarStatus is the main entry point. On
' its first call it fills the scale combo boxes through InitControls. It then resets the shared
' ribbon controls to defaults and fills them from a table, a text/image/illustration object or a
' title block, chosen by editor key. Refresh repeats that update for the last object. The
' IsUpdating and IsActive flags gate ExecuteCommand, so commands are ignored while controls are
' being set, or after an unknown editor key. Table column menu items are named by column key,
' which is how RefreshTableColumnList finds them again.
Option Compare Text
Option Explicit On
Imports DevComponents.DotNetBar
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Enums
Imports CYRINO.VisualObjects.GraphicObjects
Imports System.Drawing
Imports System.ComponentModel
Imports System.Text.RegularExpressions

Public Class clsToolBarUtility
    ''' <summary>
    ''' Text sent to the status panel at the end of UpdateToolBarStatus. It starts as "Modify
    ''' &lt;name&gt;", and a table update adds " Cell" or " Column" when one is selected.
    ''' </summary>
    Public statusMessage As String
    ''' <summary>
    ''' True while UpdateToolBarStatus or DisableTextBar is changing controls. While it is set,
    ''' ExecuteCommand returns False without running any command.
    ''' </summary>
    Public IsUpdating As Boolean
    ''' <summary>
    ''' Set only at the end of UpdateToolBarStatus, to whether the editor key was recognised, and
    ''' cleared by DisableTextBar. ExecuteCommand does nothing unless it is True.
    ''' </summary>
    Public IsActive As Boolean
    Public LastEditorKey As String
    ''' <summary>
    ''' Last object passed to UpdateToolBarStatus. Refresh reads it, so Refresh needs at least one
    ''' earlier update with a non-null object.
    ''' </summary>
    Public m_LastSelectedbject As GraphicObject
    ''' <summary>
    ''' Interval of 100 ms. UpdateToolBarStatus starts it when a table cell or column is selected,
    ''' and ActivateTextBox stops it on its first tick.
    ''' </summary>
    Private tmrTextEnable As System.Windows.Forms.Timer
    ''' <summary>
    ''' Makes InitControls run only once. The combo boxes for the "to" scale are appended to without
    ''' being cleared, so a second run would list every value twice.
    ''' </summary>
    Private bHasInitControls As Boolean = False
    Private bHasChanged As Boolean = False
    ''' <summary>
    ''' Makes the toolbox build its illustration view list only when the first illustration is
    ''' selected.
    ''' </summary>
    Private isFirstIll As Boolean = True

    ''' <summary>
    ''' Wraps bHasChanged. Nothing in this class sets it, so its value depends entirely on callers.
    ''' </summary>
    Public Property HasItemModified() As Boolean
        Get
            Return bHasChanged
        End Get
        Set(value As Boolean)
            bHasChanged = value
        End Set
    End Property

    Public Property LastSelectedbject As GraphicObject
        Get
            Return m_LastSelectedbject
        End Get
        Set(value As GraphicObject)
            m_LastSelectedbject = value
        End Set
    End Property

    ''' <summary>
    ''' Fills the scale combo boxes that the illustration and image branches of UpdateToolBarStatus
    ''' later read and write. It is called lazily from there, so the selected page must already
    ''' exist by the first update.
    ''' </summary>
    Public Sub InitControls()
        bHasInitControls = True
        ' The "to" values come from the drawing surface of the page selected at that moment. The
        ' same list goes into both the illustration combo and the image combo.
        Dim strTemp() As String = fMain.PageForm.SelectedPage.DS.Surface.GetArchScaleToValues
        With fMain.cmbScaleTo
            For i As Int32 = 0 To strTemp.Length - 1
                .Items.Add(strTemp(i))
                fMain.cmbScaleImageTo.Items.Add(strTemp(i))
            Next
        End With

        ' Imperial units offer inch fractions from 1 down to 1/64, with the labels reading "in"
        ' and "ft". Picking 1/4 and 10, for example, reads as 1/4 in = 10 ft.
        If fMain.ProjectProps.UnitOfMesaure = eUnitType.Imperial Then
            'reload view ranges
            With fMain.cmbScaleFrom
                .Items.Clear()
                .Items.Add("1")
                .Items.Add("7/8")
                .Items.Add("3/4")
                .Items.Add("5/8")
                .Items.Add("1/2")
                .Items.Add("3/8")
                .Items.Add("1/4")
                .Items.Add("3/16")
                .Items.Add("1/8")
                .Items.Add("1/16")
                .Items.Add("1/32")
                .Items.Add("1/64")
            End With
            fMain.lblScaleFrom.Text = "in"
            fMain.lblScaleTo.Text = "ft"
        Else
            ' Any other unit gives a single "1" option, and the labels reduce to " =", so the
            ' scale reads as 1 = <to value>.
            fMain.lblScaleTo.Text = ""
            fMain.lblScaleFrom.Text = " ="
            fMain.lblScaleFrom2.Text = ""
            fMain.lblScaleTo2.Text = ""
            With fMain.cmbScaleFrom
                .Items.Clear()
                .Items.Add("1")
            End With
        End If

        ' The image scale always starts from "1". This matches the image branch of
        ' UpdateToolBarStatus, which forces that combo's text to "1".
        With fMain.cmbScaleImageFrom
            .Items.Clear()
            .Items.Add("1")
        End With

    End Sub
    ''' <summary>
    ''' Shows the properties tab and sets every relevant ribbon control from obj, based on EditorKey
    ''' ("table", "text", "image", "illustration" or "titleblock"). Fonts, colours and alignment
    ''' buttons are shared across object kinds, so each call first resets them to defaults. The
    ''' selected branch then enables and fills only what it needs.
    ''' </summary>
    Public Sub UpdateToolBarStatus(ByVal EditorKey As String, ByVal obj As GraphicObject, Optional ByVal ForceRefresh As Boolean = False)
        Dim bFontBold As Boolean
        Dim bFontItalic As Boolean
        Dim bFontUnder As Boolean
        Dim bEnabled As Boolean = False
        Dim bKnownEditor As Boolean = True
        Dim FontSize As Single
        Dim FontName As String = ""
        Dim TextAlign As TextAlignments
        ' Suspends redrawing of the main window while many controls change. The Finally block
        ' releases the lock even when the Sub exits early or throws.
        LockWindowUpdate(fMain.Handle)
        Try
        ' A null object leaves the ribbon unchanged. Because this exit sits inside the Try, the
        ' window lock is still released.
        If IsNothing(obj) Then Exit Sub
        If Not bHasInitControls Then InitControls()
        LastEditorKey = EditorKey
        m_LastSelectedbject = obj
        TextAlign = TextAlignments.Left
        statusMessage = "Modify " & obj.Name
        ' Both flags are set before any control changes, so ExecuteCommand ignores anything
        ' triggered while the ribbon is being filled.
        IsActive = False
        IsUpdating = True
        With fMain
            .propsRibbon.Visible = True
            .propsRibbonTab.Visible = True
            .ShowRibbonTab(frmMain.ToolPanels.props)
            ShowLineandBackColor(True)
            'Default Visible = False
            .btnAddImage.Visible = False
            .btnViewCrop.Visible = False
            .btnImageCrop.Visible = False
            .groupIllustration.Visible = False
            .groupScaleImage.Visible = False
            .groupTable.Visible = False
            .groupExport.Visible = False
            .groupText.Visible = True
            .groupText.Enabled = True
            .propGroupFormat.Enabled = True

            'edit items
            .bLockItem.Checked = obj.Locked
            ' Objects that belong to a container object cannot be deleted or cut from here.
            Dim bCanEdit As Boolean = IsNothing(obj.ContainerObject)
            .tDelete.Enabled = bCanEdit
            .cDelete.Enabled = bCanEdit
            .cCut.Enabled = bCanEdit
            .bCut2.Enabled = bCanEdit
            .bCut3.Enabled = bCanEdit
            .btnResetFonts.Enabled = False
            'table commands
            .cmRowsCollapse.Visible = False
            .cmRowsExpand.Visible = False
            .cmColumnHide.Visible = False
            .cmColumnDel.Visible = False
            .cmColumnInsert.Visible = False
            .cmTableLabel.Visible = False

            Select Case EditorKey
                Case "table"
                    ' Implicit conversion: the "table" key must come with a TableGraphic, or this
                    ' line throws out of the Sub.
                    Dim tg As TableGraphic = obj
                    ' A value of -1 means no row or column is selected. col stays -1 for a
                    ' title-level selection, which skips the column-specific steps later.
                    Dim row As Int32 = -1
                    Dim col As Int32 = -1
                    .btnResetFonts.Enabled = True
                    .groupTable.Text = tg.Name
                    .groupTable.Visible = True
                    .groupExport.Visible = True
                    .btnAddImage.Visible = True

                    .TextLeft.Enabled = True
                    .TextCenter.Enabled = True
                    .TextRight.Enabled = True

                    .TextLeft.Checked = False
                    .TextCenter.Checked = False
                    .TextRight.Checked = False

                    .btnBold.Enabled = True
                    .btnUnderline.Enabled = True
                    .btnItalic.Enabled = True

                    .bTextColor.Enabled = True
                    .btnProductImages.Enabled = True
                    ' Vertical alignment and row insert/remove start disabled. Only the cell
                    ' branch turns them back on.
                    .btnTextvAlign.Enabled = False
                    .btnInsertRow.Enabled = False
                    .btnRemoveRow.Enabled = False

                    Try
                        ' The border style is used as an index into the line-weight submenu. A
                        ' value with no matching item is ignored by the empty Catch.
                        CType(.bLineWeight.SubItems(tg.BorderStyle), ButtonItem).Checked = True
                    Catch ex As Exception
                    End Try

                    ' Three cases, in order: a selected cell, otherwise a selected column,
                    ' otherwise the table title and overall table.
                    If Not IsNothing(tg.SelectedCell) Then
                        statusMessage = "Modify " & obj.Name & " Cell"
                        ' GetCellIndex returns the row in X and the column in Y. For example,
                        ' Point(2, 5) gives row 2 and col 5.
                        Dim pt As Point = tg.GetCellIndex(tg.SelectedCell)
                        col = pt.Y
                        row = pt.X
                        .IsUpdating = True
                        .IsUpdating = False
                        Dim isLocked As Boolean = tg.Columns(col).ReadOnly
                        ' Causes the 100 ms timer to start once all controls are set.
                        bEnabled = True
                        .btnBold.Checked = tg.SelectedCell.TextFont.Bold
                        .btnUnderline.Checked = tg.SelectedCell.TextFont.Underline
                        .btnItalic.Checked = tg.SelectedCell.TextFont.Italic
                        .CommandFont.Text = tg.SelectedCell.TextFont.Name
                        .comboFontSize.Text = tg.SelectedCell.TextFont.Size

                        .btnAddImage.Visible = True
                        ' In a read-only column no image can be inserted. Modify and clear also
                        ' need an image already in that cell.
                        .btnInsertImage.Enabled = Not tg.Columns(col).ReadOnly
                        .btnModifyImage.Enabled = Not tg.Columns(col).ReadOnly AndAlso Not IsNothing(tg.Rows(row).Cells(col).Image)
                        .btnClearImage.Enabled = Not tg.Columns(col).ReadOnly AndAlso Not IsNothing(tg.Rows(row).Cells(col).Image)
                        If .PropertiesCTL.Visible Then .PropertiesCTL.SetObject(tg.SelectedCell, "Table Cell")
                        ' Rows supplied by a data binding cannot be added or removed by hand.
                        .btnInsertRow.Enabled = Not tg.HasBoundRows
                        .btnRemoveRow.Enabled = Not tg.HasBoundRows

                        Select Case tg.SelectedCell.TextAlign
                            Case TextAlignments.Left
                                .TextLeft.Checked = True
                            Case TextAlignments.Center
                                .TextCenter.Checked = True
                            Case TextAlignments.Right
                                .TextRight.Checked = True
                        End Select
                        Select Case tg.SelectedCell.TextVerticalAlign
                            Case VerticalAlignments.Top
                                .btnvAlignT.Checked = True
                            Case VerticalAlignments.Middle
                                .btnvAlignM.Checked = True
                            Case VerticalAlignments.Bottom
                                .btnvAlignB.Checked = True
                        End Select
                        .btnTextvAlign.Enabled = True
                        ' Fill and text colours come from the cell, but the line colour shown is
                        ' the table's inner border colour.
                        .bBackColor.SelectedColor = tg.SelectedCell.FillColor
                        .bLineColor.SelectedColor = tg.InnerBorderColor
                        .bTextColor.SelectedColor = tg.SelectedCell.TextColor
                    ElseIf Not IsNothing(tg.SelectedColumn) Then
                        statusMessage = "Modify " & obj.Name & " Column"
                        bEnabled = True
                        col = tg.GetColumnIndex(tg.SelectedColumn)
                        .btnRemoveRow.Enabled = False
                        .btnBold.Checked = tg.ColumnFont.Bold
                        .btnUnderline.Checked = tg.ColumnFont.Underline
                        .btnItalic.Checked = tg.ColumnFont.Italic
                        .CommandFont.Text = tg.ColumnFont.Name
                        .comboFontSize.Text = tg.ColumnFont.Size
                        .btnAddImage.Visible = False
                        .bBackColor.SelectedColor = tg.ColumnFillColor
                        .bLineColor.SelectedColor = tg.InnerBorderColor
                        .bTextColor.SelectedColor = tg.ColumnTextColor
                        Select Case tg.SelectedColumn.HeaderAlign
                            Case TextAlignments.Left
                                .TextLeft.Checked = True
                            Case TextAlignments.Center
                                .TextCenter.Checked = True
                            Case TextAlignments.Right
                                .TextRight.Checked = True
                        End Select
                        If .PropertiesCTL.Visible Then .PropertiesCTL.SetObject(tg.SelectedColumn, "Table Column")
                    Else
                        .bBackColor.SelectedColor = tg.TitleFillColor
                        .bLineColor.SelectedColor = tg.BorderColor
                        .bTextColor.SelectedColor = tg.TitleTextColor
                        .CommandFont.Text = tg.TitleFont.Name
                        .comboFontSize.Text = tg.TitleFont.Size
                        .btnBold.Checked = tg.TitleFont.Bold
                        .btnUnderline.Checked = tg.TitleFont.Underline
                        .btnItalic.Checked = tg.TitleFont.Italic

                        Select Case tg.TitleAlign
                            Case TextAlignments.Left
                                .TextLeft.Checked = True
                            Case TextAlignments.Center
                                .TextCenter.Checked = True
                            Case TextAlignments.Right
                                .TextRight.Checked = True
                        End Select
                        .btnAddImage.Visible = False
                        .btnRemoveRow.Enabled = False
                        If .PropertiesCTL.Visible Then .PropertiesCTL.SetObject(tg, tg.Name)
                        col = -1
                    End If
                    ' col is above -1 only after the cell or column branch ran.
                    If col > -1 Then
                        Select Case tg.Columns(col).HeaderText
                            Case TextAlignments.Left
                                .TextLeft.Checked = True
                            Case TextAlignments.Center
                                .TextCenter.Checked = True
                            Case TextAlignments.Right
                                .TextRight.Checked = True
                        End Select
                    End If
                    ' The column dropdown is rebuilt unless the last command was a column toggle
                    ' and the dropdown is still open. This keeps an open menu intact while the
                    ' user toggles several columns in a row. RefreshTableColumnList sits inside
                    ' this If, so it is skipped in that case too.
                    If Not .lastCMD.Contains("column_") Or Not .btnColumns.Expanded Then
                        .btnColumns.SubItems.Clear()
                        If tg.HasBoundColumns Then
                            For i As Int32 = 0 To tg.Columns.Count - 1
                                Dim sText As String = tg.Columns(i).HeaderText
                                Try
                                    ' A blank header falls back to the column key as the menu
                                    ' caption.
                                    If sText = "" Then sText = tg.Columns(i).ColumnKey
                                Catch ex As Exception
                                End Try
                                ' The item name is the column key, which RefreshTableColumnList
                                ' uses to find the item again. The "column_" + key parameter is
                                ' what the command handler receives.
                                Dim bn As New ButtonItem(tg.Columns(i).ColumnKey, sText)
                                bn.Command = .AppCommand
                                bn.CommandParameter = "column_" & tg.Columns(i).ColumnKey
                                bn.AutoCheckOnClick = True
                                ' Clicking an item does not close the dropdown, so several columns
                                ' can be toggled. This is the case the check at 273 protects.
                                bn.AutoCollapseOnClick = False
                                .btnColumns.SubItems.Add(bn)
                            Next
                        End If
                        If Not tg.HasAutoGeneratedData Then
                            Dim bt As New ButtonItem("btnColAddNew", "&Add column")
                            bt.Command = .AppCommand
                            bt.CommandParameter = "columnadd"
                            bt.BeginGroup = True
                            .btnColumns.SubItems.Add(bt)
                            bt = New ButtonItem("btnColDelete", "&Delete Column")
                            bt.Command = .AppCommand
                            bt.CommandParameter = "columndelete"
                            .btnColumns.SubItems.Add(bt)
                        End If
                        RefreshTableColumnList(tg)
                    End If
                    .btnNewRow.Enabled = Not tg.HasBoundRows

                    .cmRowsCollapse.Visible = True
                    .cmRowsExpand.Visible = True
                    .cmColumnInsert.Visible = Not tg.HasAutoGeneratedData
                    .cmTableLabel.Visible = True
                    .cmTableLabel.Text = tg.Name
                    'hide group
                    .cmColumnHideGroup.Visible = False
                    ' The hide-group item is shown when the table has a selected group name. The
                    ' column check below may point it at the column's own group instead.
                    If tg.SelectedGroup <> "" Then
                        .cmColumnHideGroup.CommandParameter = "columngroup_" & tg.SelectedGroup
                        .cmColumnHideGroup.Text = "&Hide Group '" & tg.SelectedGroup & "'"
                        .cmColumnHideGroup.Visible = True
                    End If

                    Try
                        ' A column can be deleted only if it is neither data-bound nor read-only.
                        ' Otherwise it can only be hidden. If anything in this block throws, the
                        ' hide and delete items keep the hidden state set earlier.
                        Dim bCanDeleteColumn As Boolean = Not (tg.Columns(col).DataBound Or tg.Columns(col).ReadOnly)
                        If Not tg.HasAutoGeneratedData Then .btnColumns.SubItems("btnColDelete").Enabled = bCanDeleteColumn
                        If bCanDeleteColumn Then
                            .cmColumnHide.Visible = False
                            .cmColumnDel.Visible = True
                            .cmColumnDel.Text = "&Delete Column '" & tg.Columns(col).HeaderText & "'"
                        Else
                            .cmColumnHide.Visible = True
                            .cmColumnDel.Visible = False
                            .cmColumnHide.CommandParameter = "column_" & tg.Columns(col).ColumnKey
                            .cmColumnHide.Text = "&Hide Column '" & tg.Columns(col).HeaderText & "'"
                            If tg.Columns(col).GroupName <> "" Then
                                .cmColumnHideGroup.CommandParameter = "columngroup_" & tg.Columns(col).GroupName
                                .cmColumnHideGroup.Text = "&Hide Group '" & tg.Columns(col).GroupName & "'"
                                .cmColumnHideGroup.Visible = True
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                ' Each type branch either sets controls directly or fills the font and alignment
                ' locals. Those locals are applied after the type checks, so any type without font
                ' values shows the defaults (not bold, empty font name, size 0). The first
                ' matching TypeOf check wins.
                Case "text", "image", "illustration"
                    If TypeOf obj Is IllustrationGraphic Then
                        Dim ill As IllustrationGraphic = obj
                        ' The illustration view list is built on the first illustration selection
                        ' only.
                        If isFirstIll Then
                            fMain.ToolBox.BuildIllustrationViews()
                            isFirstIll = False
                        End If
                        Dim img As Image = Nothing
                        ' Maps the view to its icon. A view not listed leaves img as Nothing,
                        ' which clears the button image.
                        Select Case ill.View
                            Case IllustrationGraphic.IllustrationViews.Custom
                                img = My.Resources.ViewCustom
                            Case IllustrationGraphic.IllustrationViews.East
                                img = My.Resources.ViewEast
                            Case IllustrationGraphic.IllustrationViews.NE
                                img = My.Resources.ViewNE
                            Case IllustrationGraphic.IllustrationViews.North
                                img = My.Resources.ViewNorth
                            Case IllustrationGraphic.IllustrationViews.NW
                                img = My.Resources.ViewNW
                            Case IllustrationGraphic.IllustrationViews.Plan
                                img = My.Resources.ViewPLAN
                            Case IllustrationGraphic.IllustrationViews.SE
                                img = My.Resources.ViewSE
                            Case IllustrationGraphic.IllustrationViews.South
                                img = My.Resources.ViewSouth
                            Case IllustrationGraphic.IllustrationViews.SW
                                img = My.Resources.ViewSW
                            Case IllustrationGraphic.IllustrationViews.West
                                img = My.Resources.ViewWest
                        End Select
                        fMain.btnIllustrationViews.Image = img
                        ' A cropped illustration cannot change its view. Crop is offered only for
                        ' an uncropped plan view.
                        .btnIllustrationViews.Enabled = Not ill.CropData.isCropped
                        .btnViewCrop.Visible = Not ill.CropData.isCropped AndAlso (ill.View = IllustrationGraphic.IllustrationViews.Plan)
                        ' Illustrations hide the colour and line-weight controls and the text
                        ' group, and show the illustration group instead.
                        ShowLineandBackColor(False)
                        .groupText.Visible = False
                        .groupIllustration.Visible = True
                        .bBackColor.Visible = False
                        Try
                            .btnShowMaskZones.Checked = ill.ShowMasks
                            .btnShowCalcOutlines.Checked = ill.ShowCalcZoneOutlines
                            .btnShowStatOutlines.Checked = ill.ShowStatOutlines
                            .btnShowLumLabels.Checked = ill.ShowLuminaireLabels
                            .btnShowContours.Checked = ill.ShowContours
                            .btnShowTemplates.Checked = ill.ShowLuminaireTemplates
                            .btnShowPhotomWebs.Checked = ill.ShowPhotometricWebs
                            .btnShowFilledSymbols.Checked = ill.ShowFilledSymbols
                            ' The filled-symbols button swaps its image to match its checked
                            ' state.
                            If .btnShowFilledSymbols.Checked Then
                                .btnShowFilledSymbols.Image = My.Resources.SymbolFill2
                            Else
                                .btnShowFilledSymbols.Image = My.Resources.SymbolNotFill
                            End If
                            .btnScaledIllustration.Checked = ill.ShowScale
                            .cmbScaleFrom.ComboBoxEx.Text = ill.ScaleFrom
                            .cmbScaleTo.ComboBoxEx.Text = ill.ScaleTo
                            ' When the view's numeric value is above 4, scaling is switched off
                            ' and all scale controls are disabled. Otherwise the combos and labels
                            ' follow ShowScale.
                            If CInt(ill.View) > 4 Then
                                .btnScaledIllustration.Enabled = False
                                .btnScaledIllustration.Checked = False
                                .cmbScaleFrom.Enabled = False
                                .cmbScaleTo.Enabled = False
                                .lblScaleTo.Enabled = False
                                .lblScaleFrom.Enabled = False
                            Else
                                .btnScaledIllustration.Enabled = True
                                .cmbScaleFrom.Enabled = ill.ShowScale
                                .cmbScaleTo.Enabled = ill.ShowScale
                                .lblScaleTo.Enabled = ill.ShowScale
                                .lblScaleFrom.Enabled = ill.ShowScale
                            End If
                            ' Fills the layer tree from the illustration. Any failure in this
                            ' block is swallowed, leaving the remaining toggles as they were.
                            ill.UpdateTreeViewWithLayers(fMain.tvIllLayers)
                        Catch ex As Exception
                        End Try
                        ' Relayout is needed after the visibility changes above, or the group can
                        ' keep its old size.
                        .groupIllustration.RecalcLayout()
                        .groupIllustration.Refresh()
                    ElseIf TypeOf obj Is IconGraphicObject Then
                        Dim igo As IconGraphicObject = obj
                        ' Icons set no font locals, so the shared font controls below show
                        ' defaults.
                        .btnModifyImage.Enabled = Not IsNothing(igo.Image)
                        .btnClearImage.Enabled = Not IsNothing(igo.Image)
                        .btnProductImages.Enabled = True
                        .btnAddImage.Visible = Not igo.ImageIsReadonly
                        .groupText.Visible = False
                    ElseIf TypeOf obj Is ImageGraphic Then
                        Dim ig As ImageGraphic = obj
                        .bLineColor.SelectedColor = ig.BorderColor
                        .bTextColor.SelectedColor = ig.TextColor
                        .btnAddImage.Visible = Not ig.ImageIsReadonly
                        .bBackColor.Visible = False
                        ' A ScaleTo above 0 counts as scaled. For example, ScaleTo 0 disables both
                        ' image scale combos. The checked state is overwritten from ShowScale a
                        ' few lines later.
                        .btnImageScale.Checked = (ig.ScaleTo > 0)
                        .cmbScaleImageFrom.Enabled = (ig.ScaleTo > 0)
                        .cmbScaleImageTo.Enabled = (ig.ScaleTo > 0)
                        Dim bIsSnapshot As Boolean = True
                        .btnImageScale.Visible = bIsSnapshot
                        .scaleContainer.Visible = bIsSnapshot
                        .cmbScaleImageFrom.ComboBoxEx.Text = "1"
                        .cmbScaleImageTo.ComboBoxEx.Text = ig.ScaleTo
                        .btnImageScale.Checked = ig.ShowScale
                        ' Snapshots show the scale group. Other images hide the scale controls and
                        ' enable insert/modify/clear instead.
                        If TypeOf obj Is SnapShotGraphic Then
                            .groupScaleImage.Visible = True
                            .btnImageCrop.Visible = True
                        Else
                            .scaleContainer.Visible = False
                            .btnImageScale.Visible = False
                            .btnImageCrop.Visible = True
                            .btnInsertImage.Enabled = True
                            .btnModifyImage.Enabled = Not IsNothing(ig.Image)
                            .btnClearImage.Enabled = Not IsNothing(ig.Image)
                            .btnProductImages.Enabled = True
                        End If
                        ' Removing a crop is possible only when the image is currently cropped.
                        .btnImageCropRemove.Enabled = ig.CropData.isCropped
                        bFontBold = ig.TextFont.Bold
                        bFontUnder = ig.TextFont.Underline
                        bFontItalic = ig.TextFont.Italic
                        FontSize = ig.TextFont.Size
                        FontName = ig.TextFont.Name
                        TextAlign = ig.TextAlign
                        .propGroupFormat.Refresh()
                        Try
                            CType(.bLineWeight.SubItems(ig.BorderStyle), ButtonItem).Checked = True
                        Catch ex As Exception
                        End Try
                    ElseIf TypeOf obj Is BaseLabel Then
                        Dim baseLabel As BaseLabel = obj
                        .bBackColor.SelectedColor = baseLabel.FillColor
                        .bLineColor.SelectedColor = baseLabel.BorderColor
                        .bTextColor.SelectedColor = baseLabel.TextColor
                        .bBackColor.Visible = True
                        .btnClearImage.Enabled = False
                        .btnProductImages.Enabled = False
                        bFontBold = baseLabel.TextFont.Bold
                        bFontUnder = baseLabel.TextFont.Underline
                        bFontItalic = baseLabel.TextFont.Italic
                        FontName = baseLabel.TextFont.Name
                        FontSize = baseLabel.TextFont.Size
                        TextAlign = baseLabel.TextAlign

                        Select Case baseLabel.TextVerticalAlign
                            Case VerticalAlignments.Top
                                .btnvAlignT.Checked = True
                            Case VerticalAlignments.Middle
                                .btnvAlignM.Checked = True
                            Case VerticalAlignments.Bottom
                                .btnvAlignB.Checked = True
                        End Select
                        .btnTextvAlign.Enabled = True
                        Try
                            CType(.bLineWeight.SubItems(baseLabel.BorderStyle), ButtonItem).Checked = True
                        Catch ex As Exception
                        End Try
                    ElseIf TypeOf obj Is LineCalloutGraphic Then
                        Dim cg As LineCalloutGraphic = obj
                        .bBackColor.Visible = True
                        .btnClearImage.Enabled = False
                        .btnProductImages.Enabled = False
                        bFontBold = cg.TextFont.Bold
                        bFontUnder = cg.TextFont.Underline
                        bFontItalic = cg.TextFont.Italic
                        FontName = cg.TextFont.Name
                        FontSize = cg.TextFont.Size
                        TextAlign = cg.TextAlign
                    Else
                        ' An unexpected type shows a message box. The shared font controls below
                        ' are still applied, using default values.
                        MsgBox("Editor error: Type " & obj.TypeName & ", this editor type does not exist in the current context.")
                    End If
                    ' Shared step for every type in this case: the font and horizontal alignment
                    ' collected above are applied. The alignment buttons are cleared first so only
                    ' one ends up checked.
                    .btnBold.Enabled = True
                    .btnUnderline.Enabled = True
                    .btnItalic.Enabled = True
                    .bTextColor.Enabled = True
                    .btnBold.Checked = bFontBold
                    .btnUnderline.Checked = bFontUnder
                    .btnItalic.Checked = bFontItalic
                    .CommandFont.Text = FontName
                    .comboFontSize.Text = FontSize
                    .TextLeft.Checked = False
                    .TextCenter.Checked = False
                    .TextRight.Checked = False
                    .TextLeft.Enabled = True
                    .TextCenter.Enabled = True
                    .TextRight.Enabled = True
                    Select Case TextAlign
                        Case TextAlignments.Left
                            .TextLeft.Checked = True
                        Case TextAlignments.Center
                            .TextCenter.Checked = True
                        Case TextAlignments.Right
                            .TextRight.Checked = True
                    End Select

                ' Title blocks have no horizontal alignment, so those buttons are disabled. Line
                ' weight is indexed by PageBorderWidth, not by a border style. A
                ' non-TitleBlockGraphic object leaves only the defaults, but the key still counts
                ' as known.
                Case "titleblock"
                    If TypeOf obj Is TitleBlockGraphic Then
                        Dim tb As TitleBlockGraphic = obj
                        .groupText.Enabled = True
                        .bBackColor.Visible = True
                        bFontBold = tb.TextFont.Bold
                        bFontUnder = tb.TextFont.Underline
                        bFontItalic = tb.TextFont.Italic
                        FontName = tb.TextFont.Name
                        FontSize = tb.TextFont.Size
                        .TextLeft.Checked = False
                        .TextCenter.Checked = False
                        .TextRight.Checked = False
                        .TextLeft.Enabled = False
                        .TextCenter.Enabled = False
                        .TextRight.Enabled = False
                        .btnBold.Enabled = True
                        .btnUnderline.Enabled = True
                        .btnItalic.Enabled = True
                        .bTextColor.Enabled = True
                        .btnBold.Checked = bFontBold
                        .btnUnderline.Checked = bFontUnder
                        .btnItalic.Checked = bFontItalic
                        .CommandFont.Text = FontName
                        .comboFontSize.Text = FontSize
                        .bBackColor.SelectedColor = tb.FillColor
                        .bLineColor.SelectedColor = tb.BorderColor
                        .bTextColor.SelectedColor = tb.TextColor
                        Try
                            CType(.bLineWeight.SubItems(tb.PageBorderWidth), ButtonItem).Checked = True
                        Catch ex As Exception
                        End Try
                    End If
                ' An unknown key switches back to the home tab and keeps IsActive False, so later
                ' commands are ignored until a known editor is shown.
                Case Else
                    DisableTextBar()
                    bKnownEditor = False
            End Select
            ' Shows the status text built above.
            .Panel1(statusMessage)
            If bEnabled Then
                tmrTextEnable.Interval = 100
                tmrTextEnable.Start()
            End If
            .propsRibbon.Refresh()
            ' The flags are cleared only after all controls are set, so commands are accepted from
            ' here on unless the editor key was unknown.
            IsUpdating = False
            IsActive = bKnownEditor
            .ribbonControl1.Refresh()
            LockWindowUpdate(0)
        End With
        Finally
            LockWindowUpdate(0)
        End Try
    End Sub
    Private Sub ActivateTextBox()
        tmrTextEnable.Stop()
    End Sub
    ''' <summary>
    ''' Passes a ribbon command to the editor of the page's currently selected object, which is not
    ''' necessarily the last object shown. It returns True only when that editor accepted the
    ''' command. In that case the property grid is refreshed and the object is marked as changed.
    ''' </summary>
    Public Function ExecuteCommand(ByVal strCMD As String, ByVal bState As Boolean, Optional ByVal IData As Object = Nothing) As Boolean
        Dim bRet As Boolean = False
        Try
            ' Commands arriving while controls are being filled, or with no known editor, are
            ' dropped.
            If IsUpdating Then Exit Function
            If Not IsActive Then Exit Function
            Dim GO As GraphicObject = fMain.SelectedPage.DS.SelectedObject
            ' The busy flag is cleared on both the normal path and the exception path. Any
            ' exception, such as no selected object, ends in a return of False.
            fMain.IsBuzyUI = True
            If GO.Editor.Command(strCMD, bState, IData) Then
                fMain.PropertiesCTL.RefreshProperties()
                GO.HasChanges = True
                bRet = True
            End If
            fMain.IsBuzyUI = False
        Catch ex As Exception
            fMain.IsBuzyUI = False
        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Re-runs the update for the last object, using its editor's own name as the key so it matches
    ''' the cases in UpdateToolBarStatus.
    ''' </summary>
    Public Sub Refresh()
        UpdateToolBarStatus(m_LastSelectedbject.Editor.EditorName, m_LastSelectedbject, True)
    End Sub
    ''' <summary>
    ''' Shows or hides the colour and line-weight controls together. A group separator before the
    ''' template button appears only when they are shown.
    ''' </summary>
    Private Sub ShowLineandBackColor(ByVal shown As Boolean)
        With fMain
            .bBackColor.Visible = shown
            .bLineColor.Visible = shown
            .bLineWeight.Visible = shown
            .btnTemplateSet.BeginGroup = shown
        End With

    End Sub
    ''' <summary>
    ''' Returns the ribbon to the home tab. IsActive ends False, so ExecuteCommand ignores commands
    ''' until the next successful update.
    ''' </summary>
    Public Sub DisableTextBar()
        IsUpdating = True
        IsActive = False
        fMain.ShowRibbonTab(frmMain.ToolPanels.home)
        IsUpdating = False
    End Sub
    ''' <summary>
    ''' Sets the check marks in the column dropdown from column visibility. It runs only after the
    ''' dropdown has been rebuilt, because it finds items by column key.
    ''' </summary>
    Private Sub RefreshTableColumnList(ByVal tbl As TableGraphic)
        With fMain
            Dim name As String
            'Clear Checks
            For t As Int32 = 0 To .btnColumns.SubItems.Count - 1
                CType(.btnColumns.SubItems(t), ButtonItem).Checked = False
            Next
            ' For example, a visible column with key "Qty" checks the dropdown item named "Qty",
            ' and a hidden one leaves it unchecked.
            For t As Int32 = 0 To tbl.Columns.Count - 1
                Dim bvis As Boolean
                name = tbl.Columns(t).ColumnKey
                Try
                    bvis = tbl.Columns(t).Visible
                    CType(.btnColumns.SubItems(name), ButtonItem).Checked = bvis
                Catch ex As Exception
                End Try
            Next
        End With
    End Sub
    ''' <summary>
    ''' Creates the timer and wires its tick handler, but does not start it. UpdateToolBarStatus
    ''' starts it when a table cell or column is selected.
    ''' </summary>
    Sub New()
        tmrTextEnable = New System.Windows.Forms.Timer()
        AddHandler tmrTextEnable.Tick, AddressOf ActivateTextBox
        tmrTextEnable.Interval = 100
    End Sub
End Class
