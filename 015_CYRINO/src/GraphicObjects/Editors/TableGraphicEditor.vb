' Provides the interactive editor for a table graphic on a design surface. Command maps string
' commands from the UI onto the table's columns, rows, text, alignment, fonts, colors and cell
' images, and after any change it cancels the text editor, raises a Changed event and repaints.
' The mouse handlers share drag state: MouseDown records which drag starts, MouseMove updates the
' drop or resize target, Draw paints the drop marker and recomputes m_ColumnMoveIsValid, and
' MouseUp commits the move or width as an undo point. m_ClickBounce links the click handlers to
' SetTextEditor: it is set after each mouse-up or click and cleared whenever the text editor is
' cancelled, so in-place editing opens only on a click that follows an earlier one.
Imports CYRINO.DesignSurface
Imports CYRINO.DesignSurface.Drawing
Imports CYRINO.GraphicObjects.Helpers
Namespace GraphicObjects.Editors
    ''' <summary>
    ''' Editor bound to one TableGraphic for as long as the table is being edited; every selection,
    ''' focus and text change goes through the Table property.
    ''' </summary>
    Public Class TableGraphicEditor : Inherits BaseEditor

        ''' <summary>
        ''' Only its Tag is used in this class: SetTextEditor stores the selected cell, the selected
        ''' column or the title string there, to record what is being edited.
        ''' </summary>
        Protected WithEvents txtBox As New TextBox


        ''' <summary>
        ''' Set at the end of MouseUp and MouseClick. RefreshEditor, SaveTextEditor and
        ''' ClearEditorData reset it. The text editor opens, and a caption click counts, only while
        ''' it is True.
        ''' </summary>
        Protected m_ClickBounce As Boolean
        ''' <summary>
        ''' Caption state. MouseMove resets it to Normal and then sets Hot while the pointer is over
        ''' the caption. A caption click that opens the title editor sets Down. Draw paints a hover
        ''' rectangle only for Hot.
        ''' </summary>
        Protected capState As Enums.controlStates = Enums.controlStates.Normal
        ''' <summary>
        ''' Set by MouseDown. Reset when MouseMove sees no pressed button and again at the end of
        ''' MouseUp.
        ''' </summary>
        Protected m_DragType As DragTypes = DragTypes.None
        ''' <summary>
        ''' Surface point where the press began. MouseUp measures horizontal travel from it: more
        ''' than 8 pixels counts as a move. MouseMove measures vertical travel from it: more than 10
        ''' pixels away from a drop target cancels the text editor.
        ''' </summary>
        Protected m_DragStart As Point
        Protected m_OverColumnResizer As Boolean
        ''' <summary>
        ''' Latest width of the resized column during a width drag, in unscaled table units and
        ''' never below 15.
        ''' </summary>
        Protected m_NewWidth As Single
        ''' <summary>
        ''' Holds two meanings. During a column move it is the drop index returned by
        ''' HitTestColumnDrop, and -1 places the marker before the first column. During a width drag
        ''' it is the index of the column being resized. Hovering over a column away from its resize
        ''' edge sets it to -1.
        ''' </summary>
        Protected ColumnMidIndex As Integer = 3
        Protected ColMoveCursor As System.Windows.Forms.Cursor
        Protected ColWidthCursor As System.Windows.Forms.Cursor
        ''' <summary>
        ''' MouseDown stores only the Y part: the pointer's vertical distance from the top of
        ''' Table.rectBar.
        ''' </summary>
        Public m_OffSet As Point

#Region "DragTypes"
        ''' <summary>
        ''' Drag kinds tracked by this editor. They are separate from the surface's own
        ''' GraphicObjects.DragTypes, which MouseMove checks before doing any table hit testing.
        ''' </summary>
        Enum DragTypes
            None
            ColumnMove
            ColumnWidth
        End Enum
#End Region

        ''' <summary>
        ''' Obj must be a TableGraphic. The Table property casts m_Table with DirectCast, which
        ''' throws InvalidCastException for any other graphic type.
        ''' </summary>
        Public Sub New(ByVal Obj As GraphicObject, DS As DesignSurface.DesignSurface)
            MyBase.new(Obj, DS)
            Me.ToolTip = "Modify " & Obj.Name
            m_Table = Obj
            m_Name = "table"
            Dim c As New DesignSurface.CustomCursor

            ' Both drag cursors are built from the same resource image.
            ColMoveCursor = c.CursorFromResource(My.Resources.HoverColumn)
            ColWidthCursor = c.CursorFromResource(My.Resources.HoverColumn)

            ' The surface's vertical scroll bar stays hidden while the table is edited. Table rows
            ' are scrolled through the "verticalscroll" command instead.
            Me.DesignSurface.VScrollBar1.Visible = False

        End Sub
        Public ReadOnly Property DragType As DragTypes
            Get
                Return m_DragType
            End Get
        End Property

        ''' <summary>
        ''' Typed view of the edited object. Every member of this class reads and writes the table
        ''' through it.
        ''' </summary>
        Public ReadOnly Property Table() As TableGraphic
            Get
                Return DirectCast(m_Table, TableGraphic)
            End Get
        End Property
        ''' <summary>
        ''' Returns True when strCMD was recognised and applied, and False for unknown commands or
        ''' when nothing needed to change. The "column_" and "columngroup_" prefixes are matched
        ''' case-sensitively before the other commands. All other commands are compared in lower
        ''' case.
        ''' </summary>
        Public Overrides Function Command(ByVal strCMD As String,
ByVal bState As Boolean,
Optional ByVal IData As Object = Nothing) As Boolean
            ' The base class gets only the command name and state. IData is used only here.
            MyBase.Command(strCMD, bState)
            Dim RetVal As Boolean = True

            ' "column_<name>" shows the named column when bState is True and hides it when False.
            ' "columngroup_Totals" does not match this prefix, because its seventh character is
            ' "g" where this prefix has "_".
            If strCMD.StartsWith("column_") Then
                ' For example, "column_Price" yields the column name "Price", which is looked up
                ' by name in Table.Columns.
                Dim sColName As String = strCMD.Substring("column_".Length)
                Dim TC As TableColumn = Table.Columns(sColName)
                TC.Visible = bState
                ' Marks the column layout as changed, as the other commands that add, remove, hide
                ' or resize columns also do.
                Table.EditState = TableGraphic.editStates.ColumnSizeChanged
                ' A shown column becomes the selection. Hiding a column clears the selection so
                ' that nothing hidden stays selected.
                If bState Then
                    Table.SelectedCell = Nothing
                    Table.SelectedColumn = TC
                Else
                    Table.SelectedCell = Nothing
                    Table.SelectedColumn = Nothing
                End If
                ' CancelEdit runs ClearEditorData, which sets SelectedColumn and SelectedCell to
                ' Nothing again. After this command no column remains selected, whichever way
                ' bState went.
                CancelEdit()
                Table.InvalidateObject()
                Me.DesignSurface.Invalidate()
                Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                CancelEdit()
                Table.DesignSurface.Surface.CancelTextEditor(False)
                ' Records on the table that the set of visible columns was changed by the user.
                Table.HasModifiedColumns = True
            ElseIf strCMD.StartsWith("columngroup_") Then

                ' "columngroup_Totals" yields "Totals". Every column whose GroupName equals it,
                ' hidden or not, receives the new visibility.
                Dim sColName As String = strCMD.Replace("columngroup_", "")
                For i As Integer = 0 To Table.Columns.Count - 1

                    If Table.Columns(i).GroupName = sColName Then
                        Table.Columns(i).Visible = bState
                    End If
                Next
                Table.EditState = TableGraphic.editStates.ColumnSizeChanged
                ' The selection is cleared only when hiding, because the selected column or cell
                ' might belong to the hidden group.
                If Not bState Then
                    Table.SelectedCell = Nothing
                    Table.SelectedColumn = Nothing
                End If
                Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                Table.InvalidateObject()
                Me.DesignSurface.Invalidate()
            Else
                ' From here on, commands are matched case-insensitively. A case that does not
                ' return early falls through to the shared refresh at the end.
                Select Case strCMD.ToLower
                    ' IData carries the scroll position, converted with CInt. This case returns
                    ' before the shared tail, so scrolling raises no Changed event and adds no
                    ' undo entry.
                    Case "verticalscroll"
                        Table.HideRowButtons()
                        Table.EditState = TableGraphic.editStates.Scrolling
                        Table.SetRowIndexByScroll(CInt(IData))
                        Table.InvalidateObject()
                        Table.DesignSurface.Invalidate()
                        Return True

                    ' The target is chosen in this order: selected column header, then selected
                    ' cell, then the table title. The alignment, font and color commands use the
                    ' same order. Returning False when the text is unchanged avoids a needless
                    ' Changed event.
                    Case "text"
                        ' IData is converted implicitly from Object, so any value reaches here as
                        ' its string form.
                        Dim sTemp As String = IData
                        If Not IsNothing(Table.SelectedColumn) Then
                            If Table.SelectedColumn.HeaderText = sTemp Then Return False
                            Table.SelectedColumn.HeaderText = sTemp
                        ElseIf Not IsNothing(Table.SelectedCell) Then
                            If Table.SelectedCell.Text = sTemp Then Return False
                            Table.SelectedCell.Text = sTemp
                        Else
                            If Table.TitleText = sTemp Then Return False
                            Table.TitleText = sTemp
                        End If
                        RefreshEditor()
                        Table.InvalidateObject()
                        Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                        Return True

                    ' The column index comes from the selected column or, failing that, from the
                    ' selected cell. GetCellIndex returns the row in X and the column in Y, as
                    ' everywhere in this class.
                    Case "movecolright"

                        SaveTextEditor()
                        Dim iColIndex As Integer = -1
                        If Not IsNothing(Table.SelectedColumn) Then
                            iColIndex = Table.GetColumnIndex(Table.SelectedColumn)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            iColIndex = Table.GetCellIndex(Table.SelectedCell).Y
                        End If
                        If iColIndex > -1 Then
                            Dim iNewIndex As Integer
                            'check for visible
                            For iNewIndex = iColIndex + 1 To Table.Columns.Count - 1
                                If Table.Columns(iNewIndex).Visible Then
                                    Exit For
                                End If
                            Next
                            ' Runs only when a column or cell is selected. With no selection the
                            ' command still reports success through RetVal.
                            Table.MoveColumn(iColIndex, iNewIndex)
                        End If

                    Case "movecolleft"
                        SaveTextEditor()
                        Try
                            Dim iColIndex As Integer = -1
                            If Not IsNothing(Table.SelectedColumn) Then
                                iColIndex = Table.GetColumnIndex(Table.SelectedColumn)
                            ElseIf Not IsNothing(Table.SelectedCell) Then

                                iColIndex = Table.GetCellIndex(Table.SelectedCell).Y
                            End If
                            If iColIndex > -1 Then
                                Dim iNewIndex As Integer
                                ' Mirrors the right move. If no visible column lies to the left,
                                ' iNewIndex ends at -1. Any exception from MoveColumn is reported
                                ' by the message box below.
                                For iNewIndex = iColIndex - 1 To 0 Step -1
                                    If Table.Columns(iNewIndex).Visible Then
                                        Exit For
                                    End If
                                Next
                                Table.MoveColumn(iColIndex, iNewIndex)
                            End If
                        Catch ex As Exception
                            MsgBox("Cannot move column left")
                        End Try

                    ' Deletes the column of the selected header or cell.
                    Case "columndelete"
                        SaveTextEditor()
                        Table.EditState = TableGraphic.editStates.ColumnSizeChanged
                        Dim iColIndex As Integer = -1
                        If Not IsNothing(Table.SelectedColumn) Then
                            iColIndex = Table.GetColumnIndex(Table.SelectedColumn)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            iColIndex = Table.GetCellIndex(Table.SelectedCell).Y
                        End If
                        ' AndAlso short-circuits, so the confirmation dialog appears only for a
                        ' valid index on a column that is not data bound. Data-bound columns can
                        ' never be deleted here.
                        If (iColIndex > -1 AndAlso Table.Columns(iColIndex).DataBound = False) AndAlso MessageBox.Show("Are you sure you want to delete column: '" & Table.Columns(iColIndex).HeaderText & "'?", "Table Column", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.Yes Then
                            Table.DeleteColumn(iColIndex)
                        End If


                    ' The new column goes directly after the selected one. With nothing selected
                    ' it is inserted at index Columns.Count - 1, which is 3 for a table of 4
                    ' columns.
                    Case "columnadd"
                        SaveTextEditor()
                        Table.EditState = TableGraphic.editStates.ColumnSizeChanged
                        Dim iColIndex As Integer = -1
                        If Not IsNothing(Table.SelectedColumn) Then
                            iColIndex = Table.GetColumnIndex(Table.SelectedColumn)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            iColIndex = Table.GetCellIndex(Table.SelectedCell).Y
                        End If
                        If iColIndex > -1 Then

                            Table.InsertColumn(iColIndex + 1, "New Column")


                        Else
                            Table.InsertColumn(Table.Columns.Count - 1, "New Column")
                        End If
                        Table.InvalidateObject()
                        Table.DesignSurface.Invalidate()

                        RetVal = True

                    ' Appends a row built from a template. The first row template is used when any
                    ' exist, otherwise the first existing row, otherwise a fresh row with one cell
                    ' per column. Clearing text and images keeps the template's formatting without
                    ' its content.
                    Case "addrow"

                        Try
                            Dim tr As New TableRow(Table.Columns.Count, Table.Rows)
                            If Table.RowTemplates.Count > 0 Then
                                tr = Table.RowTemplates(0).Clone

                            ElseIf Table.Rows.Count > 0 Then
                                tr = Table.Rows(0).Clone
                            End If

                            For i As Integer = 0 To tr.Cells.Length - 1
                                tr.Cells(i).Text = ""
                                tr.Cells(i).Image = Nothing
                            Next
                            Table.Rows.Add(tr)
                            ' The table's height follows its row count, so the height is
                            ' recomputed after every row added, inserted or removed here.
                            Table.ResetHeight()
                        Catch ex As Exception
                            ShowErrorMsg("Cannot add table row.", Table, ex)
                        End Try

                    ' Inserts a fresh, uncloned row at the selected cell's row index, which pushes
                    ' the selected row down. Without a selected cell it goes in at index 0.
                    Case "insertrow"
                        Try
                            Dim tr As New TableRow(Table.Columns.Count, Table.Rows)
                            Dim iRowIndex As Integer = 0
                            If Not IsNothing(Table.SelectedCell) Then

                                iRowIndex = Table.GetCellIndex(Table.SelectedCell).X
                                If iRowIndex <= 0 Then iRowIndex = 0
                            End If

                            For i As Integer = 0 To tr.Cells.Length - 1
                                tr.Cells(i).Text = ""
                                tr.Cells(i).Image = Nothing
                            Next

                            Table.Rows.Insert(iRowIndex, tr)
                            Table.ResetHeight()
                        Catch ex As Exception
                            ShowErrorMsg("Cannot insert table row.", Table, ex)
                        End Try

                    ' Refuses when at most one row is in view, so that at least one visible row
                    ' always remains.
                    Case "removerow"
                        If Table.totalRowsInView <= 1 Then
                            MessageBox.Show("Table must have at least 1 visible row.")
                            Return False
                        End If

                        Try

                            Dim iRowIndex As Integer = -1
                            If Not IsNothing(Table.SelectedCell) Then
                                ' Only the selected cell's row is removed. Without a selected cell
                                ' the command changes nothing but still reports success.
                                iRowIndex = Table.GetCellIndex(Table.SelectedCell).X
                                If iRowIndex >= 0 Then
                                    Table.Rows.RemoveAt(iRowIndex)
                                End If

                            End If
                        Catch ex As Exception
                            ShowErrorMsg("Cannot remove selected table row.", Table, ex)
                        End Try


                    ' bState is the new visibility of the selected cell's row. Without a selected
                    ' cell, the exception that follows is reported through ShowErrorMsg.
                    Case "hiderow"
                        SaveTextEditor()

                        Try
                            Dim tr As TableRow = Table.Rows(Table.GetCellIndex(Table.SelectedCell).X)
                            tr.Visible = bState

                            ' A row that becomes hidden is also collapsed, so that its expanded
                            ' state does not show it again.
                            If Not tr.Visible Then tr.Expanded = False
                            Table.SetRowVisibile(bState, tr)
                        Catch ex As Exception
                            ShowErrorMsg("Cannot set cell visibility.", Table, ex)
                        End Try
                    ' IData is the row index, and non-numeric data rejects the command. The scroll
                    ' position is first reset from firstRowIndex, and afterwards ClearEditorData
                    ' drops the selection, which may refer to the now hidden row.
                    Case "hidethisrow"
                        SaveTextEditor()
                        If Table.totalRowsInView <= 1 Then
                            MessageBox.Show("Table must have at least 1 visible row.")
                            Return False
                        End If

                        Try
                            Table.SetScrollByRowIndex(Table.firstRowIndex)
                            If Not IsNumeric(IData) Then Return False
                            Dim tr As TableRow = Table.Rows(CInt(IData))
                            Table.SetRowVisibile(False, tr)
                            ClearEditorData()

                        Catch ex As Exception
                            ShowErrorMsg("Cannot set cell visibility.", Table, ex)
                        End Try

                    ' The sign of IData sets the direction and its magnitude sets the starting
                    ' row. Only top-level rows, where ParentID is 0, are considered; child rows
                    ' are passed over. Hidden top-level rows are shown until the first visible
                    ' top-level row stops the scan.
                    Case "unhidethisrow"
                        SaveTextEditor()

                        Try
                            If Not IsNumeric(IData) Then Return False
                            Dim i As Integer = Math.Abs(CInt(IData))

                            ' For example, IData = 3 scans down from row 3, while IData = -5 scans
                            ' up through rows 4, 3, 2 and so on. IData = 0 takes the upward
                            ' branch, whose loop from -1 down to 0 never runs.
                            If IData > 0 Then
                                For j As Integer = i To Table.Rows.Count - 1
                                    Dim tr As TableRow = Table.Rows(j)
                                    If tr.Visible = False And tr.ParentID = 0 Then
                                        Table.SetRowVisibile(True, tr)
                                    ElseIf tr.ParentID = 0 Then
                                        Exit For
                                    End If
                                Next
                            Else
                                For j As Integer = i - 1 To 0 Step -1
                                    Dim tr As TableRow = Table.Rows(j)
                                    If tr.Visible = False And tr.ParentID = 0 Then
                                        Table.SetRowVisibile(True, tr)
                                    ElseIf tr.ParentID = 0 Then
                                        Exit For
                                    End If
                                Next
                            End If
                            ClearEditorData()
                        Catch ex As Exception
                            ShowErrorMsg("Cannot set cell visibility.", Table, ex)
                        End Try
                    ' Toggles the expansion of the selected cell's row. The bState passed in is
                    ' ignored and replaced by the inverse of the row's current state.
                    Case "expandrow"
                        SaveTextEditor()

                        Try
                            Dim tr As TableRow = Table.Rows(Table.GetCellIndex(Table.SelectedCell).X)
                            bState = Not tr.Expanded
                            Table.SetRowExpand(bState, tr)
                        Catch ex As Exception
                            ShowErrorMsg("Cannot set row expand.", Table, ex)
                        End Try

                    ' Same toggle as "expandrow", but for the row whose index is passed in IData.
                    Case "expandthisrow"
                        SaveTextEditor()

                        Try
                            Dim tr As TableRow = Table.Rows(CInt(IData))
                            bState = Not tr.Expanded
                            Table.SetRowExpand(bState, tr)
                        Catch ex As Exception
                            ShowErrorMsg("Cannot set row expand.", Table, ex)
                        End Try

                    ' The surface selection is cleared because collapsing or expanding rows
                    ' changes which rows, and so which selected items, are shown.
                    Case "collapseall"
                        Table.SetCollapseAll()
                        RefreshEditor()
                        Table.DesignSurface.SelectedItems.Clear()

                    Case "expandall"
                        Table.SetExpandAll()
                        RefreshEditor()
                        Table.DesignSurface.SelectedItems.Clear()

                    ' For a selected column this sets both the header alignment and the alignment
                    ' of every cell in that column. For a selected cell only that one cell
                    ' changes. With no selection the title changes.
                    Case "alignright"
                        If IsNothing(Table.SelectedColumn) = False Then
                            Table.SelectedColumn.HeaderAlign = Enums.TextAlignments.Right
                            ApplyTextAlign(Table.SelectedColumn, Enums.TextAlignments.Right)

                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Table.SelectedCell.TextAlign = Enums.TextAlignments.Right

                        Else
                            Table.TitleAlign = Enums.TextAlignments.Right
                        End If

                        RefreshEditor()

                    ' Same routing as "alignright", using left alignment.
                    Case "alignleft"
                        If IsNothing(Table.SelectedColumn) = False Then
                            Table.SelectedColumn.HeaderAlign = Enums.TextAlignments.Left
                            ApplyTextAlign(Table.SelectedColumn, Enums.TextAlignments.Left)

                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Table.SelectedCell.TextAlign = Enums.TextAlignments.Left

                        Else
                            Table.TitleAlign = Enums.TextAlignments.Left
                        End If

                        RefreshEditor()

                    ' Same routing as "alignright", using center alignment.
                    Case "aligncenter"
                        If IsNothing(Table.SelectedColumn) = False Then
                            Table.SelectedColumn.HeaderAlign = Enums.TextAlignments.Center
                            ApplyTextAlign(Table.SelectedColumn, Enums.TextAlignments.Center)

                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Table.SelectedCell.TextAlign = Enums.TextAlignments.Center

                        Else
                            Table.TitleAlign = Enums.TextAlignments.Center
                        End If

                        RefreshEditor()

                    ' Vertical alignment applies to every cell in the selected cell's column.
                    ' Without a selected cell, ApplyTextVAlign returns without doing anything.
                    Case "valigntop"
                        ApplyTextVAlign(Table.SelectedCell, Enums.VerticalAlignments.Near)


                    Case "valignmiddle"
                        ApplyTextVAlign(Table.SelectedCell, Enums.VerticalAlignments.Center)


                    Case "valignbottom"
                        ApplyTextVAlign(Table.SelectedCell, Enums.VerticalAlignments.Far)


                    ' Changes the face and keeps the size and style. With a column selected the
                    ' font replaced is the table-wide ColumnFont, so every header changes, not
                    ' just the selected one. With a cell selected, every cell in that cell's
                    ' column gets the new font.
                    Case "setfontname"

                        If Not IsNothing(Table.SelectedColumn) Then
                            Dim ft = Table.ColumnFont
                            Table.ColumnFont = BuildFont(IData, ft.Size, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Dim ft = Table.SelectedCell.TextFont
                            ApplyCellFont(Table.SelectedCell, BuildFont(IData, ft.Size, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout))
                        Else

                            Dim ft = Table.TitleFont
                            Table.TitleFont = BuildFont(IData, ft.Size, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout)
                        End If

                    Case "setfontsize"
                        ' The size is rounded to one decimal, so 10.26 becomes 10.3, and the same
                        ' routing as "setfontname" follows.
                        Dim nSize As Single = IData
                        nSize = Math.Round(nSize, 1)
                        If Not IsNothing(Table.SelectedColumn) Then
                            Dim ft = Table.ColumnFont
                            Table.ColumnFont = BuildFont(ft.Name, nSize, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Dim ft = Table.SelectedCell.TextFont
                            ApplyCellFont(Table.SelectedCell, BuildFont(ft.Name, nSize, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout))
                        Else

                            Dim ft = Table.TitleFont
                            Table.TitleFont = BuildFont(ft.Name, nSize, ft.Bold, ft.Underline, ft.Italic, ft.Strikeout)
                        End If

                        Table.InvalidateObject()
                        SaveTextEditor()

                    ' The font becomes bold when bState is False and regular weight when bState is
                    ' True. Underline, italic and strikeout are carried over from the current
                    ' font.
                    Case "setbold"
                        SaveTextEditor()
                        If Not IsNothing(Table.SelectedColumn) Then
                            Dim ft = Table.ColumnFont
                            Table.ColumnFont = BuildFont(ft, Not bState, ft.Underline, ft.Italic, ft.Strikeout)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Dim ft = Table.SelectedCell.TextFont
                            ApplyCellFont(Table.SelectedCell, BuildFont(ft, Not bState, ft.Underline, ft.Italic, ft.Strikeout))
                        Else

                            Dim ft = Table.TitleFont
                            Table.TitleFont = BuildFont(ft, Not bState, ft.Underline, ft.Italic, ft.Strikeout)
                        End If

                    ' Same routing as "setbold". The underline is set to the inverse of bState,
                    ' and the other styles are kept.
                    Case "setunderline"
                        SaveTextEditor()
                        If Not IsNothing(Table.SelectedColumn) Then
                            Dim ft = Table.ColumnFont
                            Table.ColumnFont = BuildFont(ft, ft.Bold, Not bState, ft.Italic, ft.Strikeout)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Dim ft = Table.SelectedCell.TextFont
                            ApplyCellFont(Table.SelectedCell, BuildFont(ft, ft.Bold, Not bState, ft.Italic, ft.Strikeout))
                        Else

                            Dim ft = Table.TitleFont
                            Table.TitleFont = BuildFont(ft, ft.Bold, Not bState, ft.Italic, ft.Strikeout)
                        End If

                    ' Same routing as "setbold". Italic is set to the inverse of bState, and the
                    ' other styles are kept.
                    Case "setitalic"
                        SaveTextEditor()
                        If Not IsNothing(Table.SelectedColumn) Then
                            Dim ft = Table.ColumnFont
                            Table.ColumnFont = BuildFont(ft, ft.Bold, ft.Underline, Not bState, ft.Strikeout)
                        ElseIf Not IsNothing(Table.SelectedCell) Then

                            Dim ft = Table.SelectedCell.TextFont
                            ApplyCellFont(Table.SelectedCell, BuildFont(ft, ft.Bold, ft.Underline, Not bState, ft.Strikeout))
                        Else

                            Dim ft = Table.TitleFont
                            Table.TitleFont = BuildFont(ft, ft.Bold, ft.Underline, Not bState, ft.Strikeout)
                        End If

                    ' A selected cell changes the inner grid color. A selected column, or no
                    ' selection, changes the outer border color.
                    Case "bordercolor"
                        If Not IsNothing(Table.SelectedColumn) Then
                            Table.BorderColor = IData
                        ElseIf Not IsNothing(Table.SelectedCell) Then
                            Table.InnerBorderColor = IData
                        Else
                            Table.BorderColor = IData
                        End If
                        RefreshEditor()

                    ' Each branch assigns IData to the table-wide BorderStyle, so the selection
                    ' does not change the outcome.
                    Case "lineweight"
                        If Not IsNothing(Table.SelectedColumn) Then

                            Table.BorderStyle = IData
                        ElseIf Not IsNothing(Table.SelectedCell) Then
                            Table.BorderStyle = IData
                        Else
                            Table.BorderStyle = IData
                        End If

                    ' A selected column sets the text color on the column collection as a whole.
                    ' Any failure, such as IData not converting to a color, is silently ignored,
                    ' and the command still reports success.
                    Case "textcolor"
                        Try
                            If Not IsNothing(Table.SelectedColumn) Then
                                Table.Columns.ColumnTextColor = IData
                            ElseIf Not IsNothing(Table.SelectedCell) Then
                                Table.SelectedCell.TextColor = IData
                            Else
                                Table.TitleTextColor = IData
                            End If
                            RefreshEditor()
                        Catch

                        End Try
                    ' Same routing and silent error handling as "textcolor", applied to fill
                    ' colors.
                    Case "fillcolor"
                        Try
                            If Not IsNothing(Table.SelectedColumn) Then
                                Table.Columns.ColumnFillColor = IData
                            ElseIf Not IsNothing(Table.SelectedCell) Then
                                Table.SelectedCell.FillColor = IData
                            Else
                                Table.TitleFillColor = IData
                            End If
                            RefreshEditor()
                        Catch

                        End Try

                    ' Opens the image editor on the selected cell's current image without showing
                    ' the browse dialog first. Without a selected cell the command does nothing
                    ' but still reports success.
                    Case "modifyimage"
                        SaveTextEditor()


                        If IsNothing(Table.SelectedCell) Then Exit Select

                        ApplyImageEditor(Table.SelectedCell, Table.SelectedCell.Image, False, Table.DesignSurface.InitialBrowseDir)

                    ' Takes exactly the same path as "modifyimage".
                    Case "insertimage"
                        SaveTextEditor()


                        If IsNothing(Table.SelectedCell) Then Exit Select

                        ApplyImageEditor(Table.SelectedCell, Table.SelectedCell.Image, False, Table.DesignSurface.InitialBrowseDir)

                    ' Removes only the in-memory image; the cell's ImageRef is not changed here.
                    Case "clearimage"
                        SaveTextEditor()


                        If IsNothing(Table.SelectedCell) Then Exit Select
                        Table.SelectedCell.Image = Nothing


                    ' Unknown commands return False and skip the shared refresh below.
                    Case Else
                        RetVal = False

                End Select

                ' Shared tail for every handled case that did not return early. It cancels the
                ' text editor, reports the change to listeners and repaints.
                If RetVal Then
                    RefreshEditor()

                    Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))
                    Table.InvalidateObject()
                    Me.DesignSurface.Invalidate()
                End If

                Return RetVal
            End If
            ' Reached only from the two column-visibility branches, where RetVal is still True.
            Return RetVal
        End Function

#Region "Image Support"
        ''' <summary>
        ''' Lets the user pick or edit an image for the cell. The chosen file is copied into the
        ''' "images" folder under the surface's working directory, using a unique name: base name, a
        ''' new id from Table.CreateNewId, then the original extension. For example, "logo.png"
        ''' becomes "logo&lt;id&gt;.png". The cell keeps the image itself and the path relative to
        ''' the working directory.
        ''' </summary>
        Public Sub ApplyImageEditor(cell As TableCell,
InitialImage As Image,
OpenBrowseDialogFirst As Boolean,
ByRef InitialBrowseDir As String)
            Dim dlg As New CYRINO.Imaging.ImageEditorDialog
            Try
                dlg.ShowRenderTimes = False

                dlg.HideScaleUI = True
                ' Nothing changes unless the dialog is accepted and returns an image. The surface
                ' remembers the folder the file came from for the next browse.
                If dlg.OpenFromDialog(m_DS, InitialImage, "", InitialBrowseDir, OpenBrowseDialogFirst, "") = True Then
                    If dlg.MyImage IsNot Nothing Then
                        Table.DesignSurface.InitialBrowseDir = IO.Path.GetDirectoryName(dlg.MyFileName)
                        Dim uID As String = Table.CreateNewId()
                        Dim strFile As String = IO.Path.GetFileNameWithoutExtension(dlg.MyFileName) &
                            uID & IO.Path.GetExtension(dlg.MyFileName)
                        ' The folder path is built by plain concatenation, so WorkingDirectory
                        ' must end with a path separator for the folder to land inside it.
                        Dim dirPath As String = Me.DesignSurface.WorkingDirectory & "images\"

                        Dim strNewFile As String = dirPath & strFile
                        ' Check whether the directory exists.
                        If System.IO.Directory.Exists(dirPath) = False Then
                            ' Create the directory.
                            System.IO.Directory.CreateDirectory(dirPath)
                        End If

                        ' Overwrite is allowed, although the id in the name normally keeps the
                        ' target unique.
                        System.IO.File.Copy(dlg.MyFileName, strNewFile, True)
                        cell.Image = dlg.MyImage
                        cell.ImageRef = "images\" & strFile
                    End If

                End If
            Catch ex As Exception
                ' Any failure in the dialog, folder creation or copy is shown to the user, and the
                ' cell is left as it was before the step that failed. The dialog is disposed on
                ' every path.
                MessageBox.Show("Cannot insert image: " & dlg.MyFileName & ". " & ex.Message, "Insert Image")
            Finally
                dlg.Dispose()
            End Try
        End Sub
#End Region

        ''' <summary>
        ''' Sets fnt as the text font of the cell at the same column position in every row, the same
        ''' work that ApplyCellFont does.
        ''' </summary>
        Private Sub ApplyCellImage(cell As TableCell, fnt As Font)
            Dim p As Point = Table.GetCellIndex(cell)
            Dim iColIndex As Integer = p.Y

            For Each R As TableRow In Table.Rows
                R.Cells(iColIndex).TextFont = fnt
            Next
        End Sub
        ''' <summary>
        ''' Applies fnt to every row's cell in the column of the given cell, hidden rows included.
        ''' For a cell at row 4, column 2, cell 2 of every row changes.
        ''' </summary>
        Private Sub ApplyCellFont(cell As TableCell, fnt As Font)
            Dim p As Point = Table.GetCellIndex(cell)
            Dim iColIndex As Integer = p.Y

            For Each R As TableRow In Table.Rows
                R.Cells(iColIndex).TextFont = fnt
            Next
        End Sub
        ''' <summary>
        ''' Applies the vertical alignment column-wide, like ApplyCellFont. A null cell is ignored.
        ''' </summary>
        Private Sub ApplyTextVAlign(cell As TableCell, vAlign As Enums.VerticalAlignments)
            If cell Is Nothing Then Exit Sub
            Dim p As Point = Table.GetCellIndex(cell)
            Dim iColIndex As Integer = p.Y

            For Each R As TableRow In Table.Rows
                R.Cells(iColIndex).TextVerticalAlign = vAlign
            Next
        End Sub
        ''' <summary>
        ''' Sets the alignment of every row's cell in the given column. The header alignment is set
        ''' separately by the caller.
        ''' </summary>
        Private Sub ApplyTextAlign(col As TableColumn, Align As Enums.TextAlignments)
            Dim iColIndex As Integer = Table.GetColumnIndex(col)

            For Each R As TableRow In Table.Rows
                R.Cells(iColIndex).TextAlign = Align
            Next
        End Sub
        ''' <summary>
        ''' Resets the click state and cancels the surface's in-place text editor, so that after a
        ''' change the next edit starts afresh.
        ''' </summary>
        Private Sub RefreshEditor()
            m_ClickBounce = False

            Table.DesignSurface.Surface.CancelTextEditor(False)
        End Sub

#Region "Mouse Operations"

        ''' <summary>
        ''' Keys are not handled by this editor; the function returns the default False.
        ''' </summary>
        Public Overrides Function KeyPress(keyData As Keys) As Boolean

        End Function
        ''' <summary>
        ''' Returns True when the move was consumed by a column drag, a width drag or a resize
        ''' hover. Otherwise it updates the focused cell, column, group or caption state and returns
        ''' False. No table hit testing happens while the surface itself is dragging.
        ''' </summary>
        Public Overrides Function MouseMove(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            capState = Enums.controlStates.Normal
            If Table.DesignSurface.DragType = GraphicObjects.DragTypes.None Then

                ' With no button pressed, any drag in progress is over, even if its mouse-up was
                ' never seen.
                If e.Button = Windows.Forms.MouseButtons.None Then
                    m_DragType = DragTypes.None
                End If

                If m_DragType = DragTypes.ColumnMove And Table.HasAutoGeneratedData = False Then
                    Me.GraphicObject.DesignSurface.Cursor = ColMoveCursor
                    ColumnMidIndex = Table.Columns.HitTestColumnDrop(dragPoint, Table, Table.DesignSurface.Zoom)

                    ' Any result above -2 counts as a drop position, including -1, the slot before
                    ' the first column. Focus is cleared so that hover highlights do not compete
                    ' with the drop marker.
                    If ColumnMidIndex > -2 Then

                        Table.FocusedCell = Nothing
                        Table.FocusedColumn = Nothing
                        Table.InvalidateObject()
                        Me.DesignSurface.Invalidate()
                        Return True
                    Else
                        ' Away from any drop slot, a vertical drift of more than 10 pixels from
                        ' the press point cancels the text editor.
                        If Math.Abs(CSng(m_DragStart.Y - dragPoint.Y)) > 10 Then
                            SaveTextEditor()
                        End If

                    End If
                ElseIf m_DragType = DragTypes.ColumnWidth Then
                    ' The width is the pointer's X minus the column's left edge on screen,
                    ' converted back to table units. With Table.X = 100, Bounds.X = 50, Scale = 2
                    ' and the pointer at 260, the width is (260 - 200) / 2 = 30. Any result under
                    ' 15 is clamped to 15.
                    If ColumnMidIndex > -1 Then
                        Dim tc As TableColumn = Table.Columns(ColumnMidIndex)
                        m_NewWidth = dragPoint.X - (Table.X + tc.Bounds.X * Table.Scale)
                        m_NewWidth = m_NewWidth / Table.Scale
                        If m_NewWidth < 15 Then
                            m_NewWidth = 15
                        End If
                        ' The width is applied live on every move. MouseUp then only records the
                        ' undo point.
                        Table.Columns(ColumnMidIndex).ColumnWidth = m_NewWidth
                        Table.EditState = TableGraphic.editStates.ColumnSizeChanged

                        Table.InvalidateObject()
                        Me.DesignSurface.Invalidate()

                        Me.DesignSurface.UpdateStatus("Resize " & tc.HeaderText & " Column: " & CInt(tc.ColumnWidth))

                        Return True
                    End If


                End If

                ' Hover is tested in order: cell, then column header, then column group, then
                ' caption. Any hit test exception is ignored, leaving the previous focus as it
                ' was.
                Try
                    Dim tc As TableCell = GetCellAtPoint(dragPoint)


                    If Not IsNothing(tc) Then
                        Table.FocusedCell = tc
                        Table.FocusedColumn = Nothing
                        Table.FocusedGroup = ""
                    Else
                        Dim TCol As TableColumn = GetColumnAtPoint(dragPoint)
                        If Not IsNothing(TCol) Then

                            Table.FocusedCell = Nothing
                            Table.FocusedColumn = TCol
                            Table.FocusedGroup = ""
                            ' Over a header's resize edge, the pointer shows the VSplit cursor.
                            ' MouseDown checks for exactly this cursor to decide whether a press
                            ' starts a width drag.
                            If Table.Columns.HitTestColumnResize(dragPoint, Table, Me.DesignSurface.Zoom) > -1 Then

                                Me.GraphicObject.DesignSurface.Cursor = Cursors.VSplit
                                Me.DesignSurface.Invalidate()

                                Return True
                            Else
                                ColumnMidIndex = -1
                                Me.GraphicObject.DesignSurface.Cursor = Cursors.Default

                            End If
                        Else
                            Dim colGroup As String = GetColumnGroupAtPoint(dragPoint)

                            If Not String.IsNullOrEmpty(colGroup) Then
                                Table.FocusedCell = Nothing
                                Table.FocusedColumn = Nothing
                                Table.FocusedGroup = colGroup
                            Else
                                If capState <> Enums.controlStates.Down Then

                                    ' Nothing else is under the pointer, so the caption alone
                                    ' decides between Hot and Normal.
                                    If Table.CaptionHitTest(dragPoint, 1.04) Then

                                        capState = Enums.controlStates.Hot
                                    Else
                                        capState = Enums.controlStates.Normal
                                    End If
                                End If
                                Table.FocusedCell = Nothing
                                Table.FocusedColumn = Nothing
                                Table.FocusedGroup = ""
                            End If
                        End If
                    End If

                Catch ex As Exception
                End Try


            End If
        End Function

        ''' <summary>
        ''' Selects whatever lies under the press and arms a drag when a column header was hit.
        ''' Returns True only in that case. A middle-button press changes no selection but still
        ''' raises the Updating event and repaints.
        ''' </summary>
        Public Overrides Function MouseDown(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            ' Kept for whatever code reads m_OffSet. It is not read in this class.
            m_OffSet.Y = e.Location.Y - Table.rectBar.Y
            m_DragType = DragTypes.None

            Dim RetVal As Boolean = False
            Dim sAction As String = ""
            Dim bRepaint As Boolean = False
            If e.Button <> Windows.Forms.MouseButtons.Middle Then
                Try

                    Dim tc As TableCell = GetCellAtPoint(dragPoint)
                    If Not IsNothing(tc) Then

                        If tc IsNot Table.SelectedCell Then bRepaint = True
                        Table.SelectedCell = tc
                        Table.SelectedColumn = Nothing
                        Table.SelectedGroup = ""

                    Else
                        Dim TCol As TableColumn = GetColumnAtPoint(dragPoint)
                        If Not IsNothing(TCol) Then
                            If TCol IsNot Table.SelectedColumn Then bRepaint = True
                            ' A width drag starts only when MouseMove has already set the VSplit
                            ' cursor over a resize edge. This early return skips the Updating
                            ' event and repaint at the end.
                            If Me.GraphicObject.DesignSurface.Cursor = Cursors.VSplit Then

                                ColumnMidIndex = Table.Columns.HitTestColumnResize(dragPoint, Table, Me.DesignSurface.Zoom)
                                m_DragStart = dragPoint
                                m_DragType = DragTypes.ColumnWidth
                                RetVal = True
                                Return True
                            Else
                                Table.SelectedCell = Nothing
                                Table.SelectedColumn = TCol
                                Table.SelectedGroup = ""
                                m_DragStart = dragPoint
                                ' Every press on a header arms a column move. MouseUp later
                                ' decides from the horizontal travel whether it was a move or just
                                ' a click.
                                m_DragType = DragTypes.ColumnMove


                                RetVal = True
                            End If
                        Else
                            ' Outside cells and headers the press selects the column group under
                            ' it, or Nothing when there is none, and clears the cell and column
                            ' selection.
                            Table.SelectedCell = Nothing
                            Table.SelectedColumn = Nothing
                            Table.SelectedGroup = GetColumnGroupAtPoint(dragPoint)
                        End If

                    End If

                Catch ex As Exception

                End Try
            End If

            Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Updating, Me.GraphicObject, sAction, True))
            Me.DesignSurface.Invalidate()
            Return RetVal
        End Function
        ''' <summary>
        ''' Completes the pending drag or click. It returns NotUsed for a left-button click while
        ''' m_ClickBounce was already set, and Finished for any other release. While the surface is
        ''' resizing it does nothing and returns the default EditorStates value.
        ''' </summary>
        Public Overrides Function MouseUp(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Enums.EditorStates
            Dim RetVal As Boolean = False
            Dim bChanged As Boolean = False
            Dim bCheckSetEditor As Boolean = False

            If Not Me.DesignSurface.IsMouseResizing Then

                If m_DragType = DragTypes.None Then

                    bCheckSetEditor = True

                ElseIf m_DragType = DragTypes.ColumnMove And Table.HasAutoGeneratedData = False Then
                    ' iIndex is the column being dragged. ColumnMidIndex is the drop slot computed
                    ' during MouseMove.
                    Dim iIndex As Integer = Table.GetColumnIndex(Table.SelectedColumn)
                    Dim iNewIndex As Integer = Me.ColumnMidIndex

                    Dim X As Single = Math.Abs(dragPoint.X - m_DragStart.X)
                    ' The move is committed only if the pointer travelled more than 8 pixels
                    ' horizontally and the last Draw found the marker away from the dragged
                    ' column's own edges.
                    If X > 8 And m_ColumnMoveIsValid Then

                        ' The drop index names the column the marker follows, so a leftward move
                        ' targets one slot further right. Dragging column 4 to the marker after
                        ' column 1 moves it to index 2. Dragging column 1 to the marker after
                        ' column 3 moves it to index 3.
                        If iNewIndex < iIndex Then
                            iNewIndex += 1
                        End If
                        bChanged = True
                        Table.MoveColumn(iIndex, iNewIndex)
                        Table.InvalidateObject()

                    ElseIf X <= 8 Then

                        'click
                        bCheckSetEditor = True

                    End If

                ElseIf m_DragType = DragTypes.ColumnWidth Then
                    ' The width was already applied during MouseMove, so only the undo point is
                    ' recorded.
                    bChanged = True

                End If
                If bChanged Then
                    ' The undo point is labelled with the drag kind's name, for example
                    ' "ColumnWidth".
                    Me.DesignSurface.Undo_CommitPoint(m_DragType.ToString)
                    RetVal = True
                End If

                ' With nothing selected, only a repeated click on the caption may open the title
                ' editor. A repeated click elsewhere clears any pending request.
                If Table.SelectedCell Is Nothing And _
                    Table.SelectedColumn Is Nothing Then
                    If m_ClickBounce Then
                        If Table.CaptionHitTest(dragPoint, 1.04) Then
                            bCheckSetEditor = True
                            capState = Enums.controlStates.Down
                        Else
                            bCheckSetEditor = False
                            capState = Enums.controlStates.Normal
                        End If
                    End If
                End If
                Dim bDoubleClick As Boolean = False
                ' A left button with m_ClickBounce already set counts as the second click: the
                ' drag is dropped and the text editor opens if this release asked for it.
                If e.Button = Windows.Forms.MouseButtons.Left And m_ClickBounce Then
                    m_DragType = DragTypes.None
                    bDoubleClick = True
                    If bCheckSetEditor Then
                        SetTextEditor()
                    End If

                End If
                Table.InvalidateObject()

                m_DragType = DragTypes.None
                ' Arms the next click to count as a repeated one.
                m_ClickBounce = True
                If RetVal Then
                    Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Changed, Me.GraphicObject, "", False))

                End If

                If bDoubleClick Then
                    Return Enums.EditorStates.NotUsed
                Else
                    Return Enums.EditorStates.Finished
                End If
            End If
        End Function
        ''' <summary>
        ''' Opens the in-place text editor for the selected cell, selected header or caption, but
        ''' only on a left click while m_ClickBounce is set. Always returns False.
        ''' </summary>
        Public Overrides Function MouseClick(ByVal e As System.Windows.Forms.MouseEventArgs, ByVal dragPoint As System.Drawing.Point) As Boolean
            Dim bCheckSetEditor As Boolean = False


            If Table.SelectedCell IsNot Nothing Then

                bCheckSetEditor = True


            ElseIf Table.SelectedColumn IsNot Nothing Then

                bCheckSetEditor = True

            Else
                If m_ClickBounce Then
                    If Table.CaptionHitTest(dragPoint, 1.04) Then
                        bCheckSetEditor = True
                        capState = Enums.controlStates.Down
                    Else

                        capState = Enums.controlStates.Normal
                    End If

                End If


            End If
            If bCheckSetEditor And e.Button = Windows.Forms.MouseButtons.Left And m_ClickBounce Then
                m_DragType = DragTypes.None
                SetTextEditor()
            End If

            ' Left set after every click, so the next click can open the editor.
            m_ClickBounce = True


            Return False
        End Function

#End Region

#Region "Cancel Edit"
        ''' <summary>
        ''' The editor's own selection and focus are cleared before the base class ends the edit.
        ''' </summary>
        Public Overrides Sub CancelEdit()
            ClearEditorData()
            MyBase.CancelEdit()

        End Sub


#End Region

        ''' <summary>
        ''' Same cleanup as CancelEdit before the base class finishes the edit.
        ''' </summary>
        Public Overrides Sub EndEdit()
            ClearEditorData()
            MyBase.EndEdit()
        End Sub

        ''' <summary>
        ''' Clears the cell and column selection and focus, and the click state. SelectedGroup and
        ''' FocusedGroup are left as they are.
        ''' </summary>
        Private Sub ClearEditorData()
            m_ClickBounce = False
            Table.SelectedCell = Nothing
            Table.FocusedCell = Nothing
            Table.FocusedColumn = Nothing
            Table.SelectedColumn = Nothing

        End Sub

#Region "Locating Objects"
        ''' <summary>
        ''' Reset to False at the start of each Draw and set True only when the drop marker is not
        ''' at either edge of the dragged column. MouseUp therefore relies on a Draw having run
        ''' since the last move.
        ''' </summary>
        Protected m_ColumnMoveIsValid As Boolean
        ''' <summary>
        ''' Returns Nothing whenever any gripper is in a non-normal state, so active grips take
        ''' precedence over cell hits. Otherwise it walks rows up to lastRowIndex. Only visible,
        ''' non-hidden rows are counted in idx, and the first firstRowIndex of those are skipped as
        ''' scrolled out of view.
        ''' </summary>
        Private Function GetCellAtPoint(pt As Point) As TableCell
            For Each tg As GripperItem In Table.GripperItems

                If tg.State <> Enums.controlStates.Normal Then
                    Return Nothing
                End If
            Next
            Dim idx As Integer
            For i As Integer = 0 To Table.lastRowIndex
                Dim tr As TableRow = Table.Rows(i)
                If tr.Visible And tr.Hidden = False Then
                    If idx >= Table.firstRowIndex Then
                        Dim tc As TableCell

                        For j As Integer = 0 To tr.Cells.Length - 1
                            tc = tr.Cells(j)
                            If j = 0 Then
                                ' As a side effect, selRowIndex is set to any row whose vertical
                                ' span contains the point, even when no cell in it is hit.
                                If pt.Y >= Table.Y + tc.Bounds.Y * Table.Scale And pt.Y <= Table.Y + (tc.Bounds.Y + tc.Bounds.Height) * Table.Scale Then
                                    Table.selRowIndex = i

                                End If

                            End If

                            ' Cells in hidden columns are never returned.
                            If Table.Columns(j).Visible Then
                                If tc.HitTest(pt, Table, Me.DesignSurface.Zoom) Then
                                    Table.selRowIndex = i
                                    Return tc
                                End If
                            End If

                        Next
                    End If
                    idx += 1
                End If

            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the group name of the first visible column whose group band is hit, or Nothing.
        ''' Callers test the result with IsNullOrEmpty.
        ''' </summary>
        Private Function GetColumnGroupAtPoint(pt As Point) As String
            For Each tc As TableColumn In Table.Columns
                If tc.Visible Then
                    If tc.HitTest_GroupOnly(pt, Table, Me.DesignSurface.Zoom) Then
                        Return tc.GroupName
                    End If
                End If
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the first visible column whose header is hit at the current zoom, or Nothing.
        ''' </summary>
        Private Function GetColumnAtPoint(pt As Point) As TableColumn
            For Each tc As TableColumn In Table.Columns
                If tc.Visible Then
                    If tc.HitTest(pt, Table, Me.DesignSurface.Zoom) Then
                        Return tc
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Walks the visible columns, offsetting the zoomed table bounds by each column's scaled
        ''' bounds with a 1-pixel inset. It returns the last index for which pt.X lies past the
        ''' right edge of the rectangle computed there, or -1 when none qualifies.
        ''' </summary>
        Private Function GetColumnDropIndexAtPoint(pt As Point) As Integer
            Dim R As Rectangle = Me.GraphicObject.DesignSurface.ZoomRectangle(Me.GraphicObject.GetBounds)

            Dim RetVal As Integer = -1
            Dim bFound As Boolean = False
            For i As Integer = 0 To Table.Columns.Count - 1
                If Table.Columns(i).Visible Then

                    Dim rB As Rectangle = Table.Columns(i).Bounds

                    R.X = CInt(R.X + rB.X * Table.Scale * Me.DesignSurface.Zoom + 1)
                    R.Y = CInt(R.Y + rB.Y * Table.Scale * Me.DesignSurface.Zoom + 1)
                    R.Width = CInt(rB.Width * Table.Scale * Me.DesignSurface.Zoom - 2)
                    R.Height = CInt(rB.Height * Table.Scale * Me.DesignSurface.Zoom - 2)

                    If pt.X > R.X + R.Width And i <= Table.Columns.Count - 1 Then

                        RetVal = i
                        bFound = True

                    End If
                End If
            Next
            If bFound = False Then RetVal = -1
            Return RetVal
        End Function

#End Region

#Region "Show (Set's UI)"
        ''' <summary>
        ''' No dialog is shown. The editor announces that it has started, passing its tooltip text,
        ''' marks itself visible and reports OK at once.
        ''' </summary>
        Public Overrides Function Show() As System.Windows.Forms.DialogResult
            Me.DesignSurface.RaiseObjectEditorChanged(New ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Started, Me.GraphicObject, Me.ToolTip, False))
            m_Visible = True

            Return Windows.Forms.DialogResult.OK

        End Function

#End Region

#Region "TextEditor"

        ''' <summary>
        ''' Resets the click state and cancels the surface text editor. Commands call it first so
        ''' that any open in-place editor is closed before the table changes under it.
        ''' </summary>
        Private Sub SaveTextEditor()
            m_ClickBounce = False

            Table.DesignSurface.Surface.CancelTextEditor(False)

        End Sub
        ''' <summary>
        ''' Opens the surface's in-place text editor over the selected cell, the selected header or
        ''' the title caption, in that order of preference. The font is scaled by the zoom. The
        ''' rectangle is table-relative, scaled by table scale and zoom, and inset by 1 pixel on
        ''' each side. A cell at (10, 20, 100, 30) with Scale 1 and Zoom 2 gives (21, 41, 198, 58).
        ''' </summary>
        Private Sub SetTextEditor()
            Dim TextOrientation As Enums.TextOrientations
            Dim rectScaled As Rectangle
            Dim TextFont As Font
            Dim sText As String
            Dim r As Rectangle
            Dim ThisAlign As Enums.TextAlignments
            Dim vAlign As Enums.VerticalAlignments

            If Not IsNothing(Table.SelectedCell) Then
                Dim clp = Table.GetCellIndex(Table.SelectedCell)
                ' Cells in read-only columns and cells that show an image are not edited as text;
                ' any open editor is closed instead.
                If Table.Columns(clp.Y).ReadOnly OrElse Table.SelectedCell.Image IsNot Nothing Then
                    SaveTextEditor()
                    Exit Sub
                End If

                sText = Table.SelectedCell.Text
                TextFont = Table.SelectedCell.TextFont
                ThisAlign = Table.SelectedCell.TextAlign
                vAlign = Table.SelectedCell.TextVerticalAlign
                r = Table.SelectedCell.Bounds
                txtBox.Tag = Table.SelectedCell


            ElseIf Not IsNothing(Table.SelectedColumn) Then
                ' Headers marked read-only by the system are left alone without closing an open
                ' editor.
                If Table.SelectedColumn.ReadOnlyFromSystem Then Exit Sub
                sText = Table.SelectedColumn.HeaderText
                TextFont = Table.ColumnFont
                ThisAlign = Table.SelectedColumn.HeaderAlign
                vAlign = Enums.VerticalAlignments.Center
                r = Table.SelectedColumn.Bounds
                txtBox.Tag = Table.SelectedColumn

            Else
                sText = Table.TitleText
                TextFont = Table.TitleFont
                ThisAlign = Table.TitleAlign
                vAlign = Enums.VerticalAlignments.Center
                ' The caption rectangle is in surface coordinates, so it is shifted to the table's
                ' origin to match the cell and column bounds.
                r = New Rectangle(Table.CaptionRectangle.X - Table.X,
                        Table.CaptionRectangle.Y - Table.Y,
                        Table.CaptionRectangle.Width,
                        Table.CaptionRectangle.Height)

                txtBox.Tag = Table.TitleText

            End If

            Dim fSize As Single = TextFont.Size * Me.DesignSurface.Zoom
            Dim fntNew As New Font(TextFont.FontFamily, fSize, TextFont.Style)

            rectScaled.Width = CInt(r.Width * Table.Scale * Me.DesignSurface.Zoom - 2)
            rectScaled.Height = CInt(r.Height * Table.Scale * Me.DesignSurface.Zoom - 2)

            rectScaled.X = CInt(r.X * Table.Scale * Me.DesignSurface.Zoom + 1)
            rectScaled.Y = CInt(r.Y * Table.Scale * Me.DesignSurface.Zoom + 1)
            Table.DesignSurface.Surface.SetTextEditor(Table, sText,
            fntNew, rectScaled,
            ThisAlign,
            vAlign, TextOrientation, SurfaceHelper.EditorTypes.SimpleText, "",
                                                      200, 200, 0)

        End Sub

#End Region


        ''' <summary>
        ''' Draws the editor overlay in table coordinates: the column-move marker during a column
        ''' drag, otherwise the caption hover frame, and in every case the selected and focused
        ''' cells on top. Drawing exceptions are ignored so that the overlay cannot break the
        ''' surface paint.
        ''' </summary>
        Public Overrides Sub Draw(ByVal g As Graphics)

            MyBase.Draw(g)
            ' Recomputed on every paint, which is how MouseUp learns whether the current drop slot
            ' would move anything.
            m_ColumnMoveIsValid = False
            Dim saveContainer As Drawing2D.GraphicsContainer = g.BeginContainer()

            Dim innerContainer As Drawing2D.GraphicsContainer = g.BeginContainer()
            Dim _controlXform As System.Drawing.Drawing2D.Matrix = g.Transform
            _controlXform.Translate(Table.X, Table.Y)
            ' With Prepend, points are scaled before they are translated, so table-unit bounds can
            ' be drawn directly. A column edge at 50 with Scale 2 and Table.X 100 lands at 200.
            _controlXform.Scale(Table.Scale, Table.Scale, System.Drawing.Drawing2D.MatrixOrder.Prepend)
            g.Transform = _controlXform

            Try
                If m_DragType = DragTypes.ColumnWidth Then
                    Dim p As Pen = Table.DesignSurface.DrawingHelper.SelectionPen(Table.DesignSurface.DrawingHelper.HoverColor, 1, SelectionPenTypes.ResizeRectangle)

                    Dim r As Rectangle = Table.Columns(ColumnMidIndex).Bounds

                    Dim arrowCap As New Drawing2D.AdjustableArrowCap(4, 3, True)
                    p.CustomStartCap = arrowCap
                    p.CustomEndCap = arrowCap

                ElseIf m_DragType = DragTypes.ColumnMove And Table.HasAutoGeneratedData = False Then
                    Dim r As Rectangle
                    Dim X As Single

                    ' Slot -1 puts the marker on the left edge of the first column. Any other slot
                    ' puts it on the right edge of that column.
                    If ColumnMidIndex = -1 Then
                        r = Table.Columns(0).Bounds
                        X = r.X
                    Else
                        r = Table.Columns(ColumnMidIndex).Bounds
                        X = r.X + r.Width
                    End If
                    ' A marker on either edge of the dragged column would leave it where it is.
                    ' For a column spanning 100 to 150, a marker at 100 or at 150 is not a valid
                    ' move.
                    If Not ((Table.SelectedColumn.Bounds.X + Table.SelectedColumn.Bounds.Width = X) Or (Table.SelectedColumn.Bounds.X = X)) Then
                        m_ColumnMoveIsValid = True
                    End If


                    Dim p As Pen

                    p = Table.DesignSurface.DrawingHelper.SelectionPen(Table.DesignSurface.DrawingHelper.HoverColor, 1, SelectionPenTypes.DragRectangle)


                    ' The marker extends 4 table units above and below the drop column.
                    g.DrawLine(p, X, r.Y - 4, X, r.Y + r.Height + 4)

                Else
                    If Table.CaptionRectangle.Width > 0 Then
                        Dim rC As Rectangle = Table.CaptionRectangle
                        rC.X -= Table.X
                        rC.Y -= Table.Y
                        ' A pressed caption gets no frame, because the title text editor is
                        ' already covering it. Only the Hot state draws the hover rectangle.
                        If capState = Enums.controlStates.Down Then

                        ElseIf capState = Enums.controlStates.Hot Then
                            Me.DesignSurface.DrawingHelper.DrawSelectionRectangle(g,
                                    rC,
                                    Me.DesignSurface.Zoom,
                                    DrawGDIHelper.colorTypes.Hovered,
                                    selState.Normal)
                        End If
                    End If

                End If
            Catch ex As Exception

            End Try
            ' Selection and focus highlights are drawn inside the same table transform, so they
            ' share the overlay's coordinates before both containers restore the caller's state.
            Table.DrawSelectedCell(g)
            Table.DrawFocusedCell(g)
            g.EndContainer(innerContainer)
            g.EndContainer(saveContainer)

        End Sub

    End Class
End Namespace
