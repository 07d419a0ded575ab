' Reads an XML dataset file from the design surface's working directory and syncs it into the
' table graphic held in tbl. A "columns" element adjusts header text and visibility. Each "row"
' element either updates the table row with the same id or is added as a new row styled from a row
' template. If the first row's first cell carries a columnname attribute, the table is instead
' rebuilt, with columns generated from that row. After the pass, rows not marked Updated are
' removed, cell images are resolved and the view row counts are refreshed; the private helpers
' apply cell formatting, geometry or image references, and row attributes.
Imports System.Collections.Generic
Imports CYRINO.DesignSurface.Drawing

Namespace GraphicObjects
Partial Friend Class clsTableLoadDataSet

    Function LoadDataSet(FirstTimeLoaded As Boolean) As Boolean
        ' The Replace collapses a doubled backslash before "PrintEditor", which appears when the
        ' working directory ends with a separator and the data source also starts with one.
        Dim path As String = String.Concat(tbl.DesignSurface.WorkingDirectory, tbl.DataSource).Replace("\\PrintEditor", "\PrintEditor")
        If Not IO.File.Exists(path) Then
            Return False
        End If

        Dim xmlDoc As New Xml.XmlDocument
        ' With no resolver, loading does not fetch external DTDs or entities referenced by the
        ' document.
        xmlDoc.XmlResolver = Nothing

        xmlDoc.Load(path)

        Dim xu As New CYRINO.GraphicObjects.Utility.FromXMLUtility
        Dim templateRow As TableRow = Nothing
        Dim rowIndex As Integer = 0
        Dim nodeIndex As Integer = 0
        Dim parentNode As Xml.XmlNode = xmlDoc.SelectSingleNode("/dataset")
        Dim totalRowsAdded As Integer = 0
        Dim isNewDataset As Boolean = False
        Dim defaultCollapsed As Boolean = False
        Dim RowRefIssue As Boolean = False
        Dim rowid As Integer = 0
        Dim rowParentid As Integer = 0
        Dim debugCriteria As String = ""
        Dim ErrorColKeyName As String = ""
        Dim MHTDataSet As Boolean = tbl.DataSource = "Luminaire Schedule.xml"

        Try
            ' Any failure while reading or lowering the attribute leaves defaultCollapsed False,
            ' so rows keep their normal expansion.
            defaultCollapsed = (xu.GetAttributeValueFromName("defaultRowState", parentNode).ToLower = "collapsed")
        Catch ex As Exception

        End Try

        ' A table with no rows before loading counts as a new dataset; only then do child rows
        ' start collapsed and SetCollapseAll run.
        isNewDataset = (tbl.Rows.Count = 0)

        ' Snapshot of the columns taken before the XML changes anything; in the non-generated case
        ' their header texts are written back by key after the loop.
        Dim ColList As New List(Of TableColumn)
        For Each Col As TableColumn In tbl.Columns
            ColList.Add(Col.Clone)
        Next

        ' nodeIndex counts every child of the dataset element, including "columns" and
        ' unrecognised elements, and serves as the target position when matched rows are moved.
        For Each rowXMLNode As Xml.XmlNode In parentNode
            If rowXMLNode.Name.Equals("columns") Then
                For Each hdr_XMLNode As Xml.XmlNode In rowXMLNode
                    Dim hdr_key As String = xu.GetElementValue("key", hdr_XMLNode)
                    Dim hdr_text As String = xu.GetElementValue("text", hdr_XMLNode)
                    ' A column is hidden only when its hidden element is exactly "1"; nothing here
                    ' makes a hidden column visible again.
                    Dim hdr_hidden As Boolean = (xu.GetElementValue("hidden", hdr_XMLNode) = "1")
                    Dim hdr_col As TableColumn = tbl.GetColumnByKey(hdr_key)
                    If Not IsNothing(hdr_col) Then
                        If (Not String.IsNullOrEmpty(hdr_text)) Then
                            hdr_col.HeaderText = hdr_text
                        End If
                        If hdr_hidden Then
                            hdr_col.Visible = False
                        End If
                    End If
                Next

            ElseIf rowXMLNode.Name.Equals("row") Then

                ' A missing or non-numeric id or parentid stays 0.
                rowid = 0 : rowParentid = 0
                Dim tmp_id As String = xu.GetAttributeValueFromName("id", rowXMLNode)
                If IsNumeric(tmp_id) Then rowid = CInt(tmp_id)
                Dim tmp_parentid As String = xu.GetAttributeValueFromName("parentid", rowXMLNode)
                If IsNumeric(tmp_parentid) Then rowParentid = CInt(tmp_parentid)
                templateRow = tbl.GetRowTemplate(xu.GetAttributeValueFromName("template", rowXMLNode))
                ' The generated-columns test runs only when the dataset's first child is a row,
                ' and it inspects only that row's first cell element.
                If nodeIndex = 0 Then
                    ' Check the datasource data to see if there are items with ColumnName or GroupName attributes.
                    For Each Cell_XMLNode As Xml.XmlNode In rowXMLNode.ChildNodes
                        RowRefIssue = (Not String.IsNullOrEmpty(xu.GetAttributeValueFromName("columnname", Cell_XMLNode)))
                        Exit For
                    Next
                End If

                If RowRefIssue = False Then
                    Dim RowInDS As Boolean = False
                    Try

                        ' Linear search by ID. rowIndex counts skipped rows across all XML rows
                        ' and is never reset, so header and group names are read from cells only
                        ' until the first non-matching row is passed.
                        For Each DS_Row As TableRow In tbl.Rows
                            If DS_Row.ID = rowid Then
                                LoadDataSetAttributes_Row(rowXMLNode, DS_Row, isNewDataset, xu)
                                DS_Row.ParentID = rowParentid

                                Dim CellIndex As Integer = 0
                                For DS_Cell_Index As Integer = 0 To tbl.Columns.Count - 1
                                    Dim Cell_XMLNode As Xml.XmlNode = xu.GetNodeFromName(tbl.Columns(DS_Cell_Index).ColumnKey, rowXMLNode, -1)
                                    If Not IsNothing(Cell_XMLNode) Then
                                        Dim CellCount As Integer = DS_Row.Cells.Length
                                        ' Guards rows that hold fewer cells than the table has
                                        ' columns.
                                        If DS_Cell_Index < CellCount Then
                                            If tbl.Columns(DS_Cell_Index).ColumnKey = "notes" Then
                                                ' The notes column keeps existing text when the XML
                                                ' text is empty: a cell reading "check wiring" stays
                                                ' unchanged for an empty element, but is replaced
                                                ' when the element has text.
                                                If DS_Row.Cells(DS_Cell_Index).Text = "" OrElse Cell_XMLNode.InnerText <> "" Then
                                                    DS_Row.Cells(DS_Cell_Index).Text = Cell_XMLNode.InnerText
                                                End If
                                            Else
                                                DS_Row.Cells(DS_Cell_Index).Text = Cell_XMLNode.InnerText
                                            End If
                                            If rowIndex = 0 Then
                                                SetColNameAndGroupFromXML(DS_Cell_Index, Cell_XMLNode, xu)
                                            End If
                                            ' Formatting attributes are applied before
                                            ' LoadDataSetAttributes_Cell, so that method's
                                            ' textcolor overrides the one set here.
                                            If Cell_XMLNode.Attributes.Count > 0 Then SetCellFormatFromXML(DS_Row.Cells(DS_Cell_Index), Cell_XMLNode, xu)
                                            LoadDataSetAttributes_Cell(Cell_XMLNode, DS_Row.Cells(DS_Cell_Index), DS_Cell_Index, isNewDataset, xu)
                                        End If
                                    End If
                                    CellIndex += 1
                                Next

                                ' Marks the row as kept; rows still not Updated after the loop are
                                ' deleted.
                                DS_Row.Updated = True

                                If Not tbl.Locked And
                                tbl.Rows.IndexOf(DS_Row) <> nodeIndex Then
                                    ' Unless the table is locked, the matched row is moved so
                                    ' table order follows document order.
                                    tbl.Rows.Move(nodeIndex, DS_Row)
                                End If

                                RowInDS = True
                                Exit For
                            End If
                            rowIndex += 1
                        Next

                    Catch ex As Exception
                        ' Any failure while syncing the row is rethrown with the row id and the
                        ' last recorded cell text.
                        Throw New Exception($"Cannot sync row id: {rowid}, Data: {debugCriteria}, Error: {ex.Message}")
                    End Try


                    ' Not in Dataset so add it
                    If Not RowInDS Then
                        ' The new row has one cell per column, uses the table font and belongs to
                        ' tbl.Rows.
                        Dim newRow As New GraphicObjects.TableRow(tbl.Columns.Count, tbl.TextFont, tbl.Rows)
                        LoadDataSetAttributes_Row(rowXMLNode, newRow, isNewDataset, xu)
                        newRow.ID = rowid
                        newRow.ParentID = rowParentid
                        ' In a fresh dataset, child rows start collapsed.
                        If isNewDataset AndAlso rowParentid > 0 Then newRow.Expanded = False

                        'Add the cell data.
                        Dim cellIndex As Integer = 0
                        ' Each child element is matched to a column by comparing its name with the
                        ' column keys, ignoring case, while walking the template cells in step.
                        ' Example: an element "Qty" matches key "qty" at index 2, so template cell
                        ' 2 styles new cell 2. Elements with no match among the first
                        ' template-length columns are skipped.
                        For Each Src_Cell As Xml.XmlNode In rowXMLNode.ChildNodes
                            ErrorColKeyName = Src_Cell.Name
                            debugCriteria = Src_Cell.InnerText
                            Dim destCell As TableCell = Nothing
                            Dim cellTemplate As TableCell = templateRow.Cells(0)
                            Dim destCellIndex As Integer = 0
                            Try
                                For Each TmpCell As TableCell In templateRow.Cells
                                    'Find the cell template and Column
                                    If tbl.Columns(destCellIndex).ColumnKey.ToLowerInvariant = ErrorColKeyName.ToLowerInvariant Then
                                        cellTemplate = TmpCell
                                        destCell = newRow.Cells(destCellIndex)
                                        Exit For
                                    End If
                                    destCellIndex += 1
                                Next

                                If Not IsNothing(destCell) Then
                                    ' Copy the Cell attributes
                                    destCell.Text = debugCriteria
                                    destCell.TextColor = cellTemplate.TextColor
                                    destCell.FillColor = cellTemplate.FillColor
                                    destCell.TextFontNoScale = cellTemplate.TextFontNoScale
                                    destCell.TextAlign = cellTemplate.TextAlign
                                    destCell.TextVerticalAlign = cellTemplate.TextVerticalAlign
                                    destCell.VerticalPadding = cellTemplate.VerticalPadding
                                    destCell.HorizontalPadding = cellTemplate.HorizontalPadding
                                    destCell.TextOreintation = cellTemplate.TextOreintation
                                    destCell.ColumnSpan = cellTemplate.ColumnSpan
                                    destCell.RowSpan = cellTemplate.RowSpan
                                    If Src_Cell.Attributes.Count > 0 Then SetCellFormatFromXML(destCell, Src_Cell, xu)
                                    LoadDataSetAttributes_Cell(Src_Cell, destCell, destCellIndex, isNewDataset, xu)
                                End If
                                cellIndex += 1
                            Catch ex As Exception
                                Throw New Exception($"Cannot sync table cell at {cellIndex}, {debugCriteria}")
                            End Try

                        Next

                        ' Add the new row to the table
                        tbl.Rows.Add(newRow)
                        ' New rows added to a locked table stay hidden.
                        If tbl.Locked Then newRow.Hidden = True
                        newRow.Updated = True
                        totalRowsAdded += 1
                    End If

                Else
                    Dim SrcCellIndex As Integer = 0
                    ' Generated-columns path: the row's cells are placed by position, not by
                    ' column key.
                    tbl.HasAutoGeneratedData = True

                    ' Runs only for the first generated row. The template is taken from the
                    ' current first row, or else the first row template, and this must happen
                    ' before the rows are cleared.
                    If (totalRowsAdded = 0) Then
                        If tbl.Rows.Count > 0 Then
                            templateRow = tbl.Rows(0)
                        End If
                        If IsNothing(templateRow) Then
                            If tbl.RowTemplates.Count > 0 Then
                                templateRow = tbl.RowTemplates(0)
                            End If
                        End If
                        ' Clear all rows since we are adding a new set of row data.
                        tbl.Rows.Clear()


                        ' Go through each item in the Datasource row
                        ' If column name is in the list, get the index of the column
                        For Each Src_Cell As Xml.XmlNode In rowXMLNode.ChildNodes
                            Dim datasourceColumnName As String = xu.GetAttributeValueFromName("columnname", Src_Cell)
                            Dim groupName As String = xu.GetAttributeValueFromName("groupname", Src_Cell)


                            Dim tableCol As TableColumn = Nothing
                            ' Get the Column from the list of columns of the template, or crerate a new one if it does not exists.
                            If (SrcCellIndex >= tbl.Columns.Count) Then
                                tableCol = tbl.GetColumnByKey(datasourceColumnName)
                                If IsNothing(tableCol) Then
                                    tableCol = tbl.Columns(tbl.Columns.Count - 1)

                                End If
                                tableCol = tableCol.Clone
                                tableCol.ColumnKey = String.Format("{0}_{1}", tableCol.ColumnKey, SrcCellIndex + 1)
                                tbl.Columns.Add(tableCol)
                                RowRefIssue = True
                            Else
                                tableCol = tbl.Columns(SrcCellIndex)
                            End If

                            ' Set the column name and group name if it needs to be changed
                            tableCol.GroupName = groupName
                            tableCol.HeaderText = datasourceColumnName
                            SrcCellIndex += 1
                        Next
                    End If

                    Dim newRow As New GraphicObjects.TableRow(tbl.Columns.Count, tbl.TextFont, tbl.Rows)
                    LoadDataSetAttributes_Row(rowXMLNode, newRow, isNewDataset, xu)
                    newRow.ID = rowid
                    newRow.ParentID = rowParentid
                    If isNewDataset AndAlso rowParentid > 0 Then newRow.Expanded = False

                    SrcCellIndex = 0
                    Try
                        For Each Src_Cell As Xml.XmlNode In rowXMLNode.ChildNodes
                            ErrorColKeyName = Src_Cell.Name
                            debugCriteria = Src_Cell.InnerText

                            ' Every generated cell takes its style from the template's first cell.
                            Dim cellTemplate As TableCell = templateRow.Cells(0)
                            ' Columns are added only while the first generated row is read, so a
                            ' later row with more cells than columns fails here and is reported by
                            ' the Catch below.
                            Dim destCell As TableCell = newRow.Cells(SrcCellIndex)
                            If Not IsNothing(destCell) Then
                                ' Copy the Cell attributes
                                destCell.Text = debugCriteria
                                destCell.TextColor = cellTemplate.TextColor
                                destCell.FillColor = cellTemplate.FillColor
                                destCell.TextFontNoScale = cellTemplate.TextFontNoScale
                                destCell.TextAlign = cellTemplate.TextAlign
                                destCell.TextVerticalAlign = cellTemplate.TextVerticalAlign
                                destCell.VerticalPadding = cellTemplate.VerticalPadding
                                destCell.HorizontalPadding = cellTemplate.HorizontalPadding
                                destCell.TextOreintation = cellTemplate.TextOreintation
                                destCell.ColumnSpan = cellTemplate.ColumnSpan
                                destCell.RowSpan = cellTemplate.RowSpan
                                If Src_Cell.Attributes.Count > 0 Then SetCellFormatFromXML(destCell, Src_Cell, xu)
                                LoadDataSetAttributes_Cell(Src_Cell, destCell, SrcCellIndex, isNewDataset, xu)
                            End If
                            SrcCellIndex += 1

                        Next
                    Catch ex As Exception
                        Throw New Exception($"Cannot add table data at {SrcCellIndex}, {ErrorColKeyName}, {debugCriteria}")
                    End Try
                    ' The rows were cleared, so each generated row is new and must be flagged to
                    ' survive the removal pass.
                    newRow.Updated = True
                    tbl.Rows.Add(newRow)
                    totalRowsAdded += 1
                End If
            End If

            nodeIndex += 1
        Next

        ' Generated columns are locked as read-only by the system; otherwise each column gets back
        ' the header text it had before loading.
        If RowRefIssue Then
            For Each Col As TableColumn In tbl.Columns
                Col.ReadOnly = True
                Col.ReadOnlyFromSystem = True
            Next
        Else
            For Each Col In ColList
                For Each col2 As TableColumn In tbl.Columns
                    If Col.ColumnKey = col2.ColumnKey Then
                        col2.HeaderText = Col.HeaderText
                    End If
                Next
            Next
        End If

        ' Stale rows are collected first and removed in a second loop so the row collection is not
        ' changed while it is being enumerated.
        Dim removeRows As New List(Of TableRow)
        For Each r As TableRow In tbl.Rows
            If Not r.Updated Then removeRows.Add(r)
            For c As Integer = 0 To r.Cells.Length - 1
                With r.Cells(c)
                    ' Image references set during the load are turned into images here, resolved
                    ' against the working directory.
                    If Not String.IsNullOrEmpty(.ImageRef) Then
                        .Image = xu.GetImagefromRefString(.ImageRef, tbl.DesignSurface.WorkingDirectory)
                    End If
                End With
            Next
        Next

        For Each r In removeRows
            tbl.Rows.Remove(r)
        Next

        parentNode = Nothing
        xu = Nothing

        If defaultCollapsed Then
            'Default Collapse Schedule Expansion
            If isNewDataset Then
                tbl.SetCollapseAll()
            End If
        End If

        ' Without forceHeight, both counts become the row count. With forceHeight, they grow by
        ' the rows added: 10 in view plus 3 added gives 13.
        If Not tbl.forceHeight Then
            tbl.totalRowsInView = tbl.Rows.Count
            tbl.totalRowsVisible = tbl.Rows.Count
        Else
            tbl.totalRowsInView += totalRowsAdded
            tbl.totalRowsVisible += totalRowsAdded
        End If
        ' A zero visible count falls back to the full row count.
        If tbl.totalRowsVisible = 0 Then tbl.totalRowsVisible = tbl.Rows.Count
        ' False is returned only when the file is missing; every other failure throws.
        Return True
    End Function

    ''' <summary>
    ''' Sets the header text and group name only from non-empty attributes; any group name also
    ''' flags the column collection as grouped.
    ''' </summary>
    Private Sub SetColNameAndGroupFromXML(columnIndex As Integer, cellNode As Xml.XmlNode, xu As Utility.FromXMLUtility)
        Dim c As TableColumn = tbl.Columns(columnIndex)
        Dim cn As String = xu.GetAttributeValueFromName("columnname", cellNode)
        Dim gn As String = xu.GetAttributeValueFromName("groupname", cellNode)
        If Not String.IsNullOrEmpty(cn) Then c.HeaderText = cn
        If Not String.IsNullOrEmpty(gn) Then
            c.GroupName = gn
            tbl.Columns.HasColumnGroups = True
        End If
    End Sub

    ''' <summary>
    ''' Colours are read as "r,g,b" decimal strings. For example, "255,128,0" gives an opaque
    ''' orange; fewer than three parts are ignored, and a non-numeric part makes CInt throw.
    ''' </summary>
    Private Sub SetCellFormatFromXML(cell As TableCell, cellNode As Xml.XmlNode, xu As Utility.FromXMLUtility)
        Dim backcolor As String = xu.GetAttributeValueFromName("backcolor", cellNode)
        Dim textcolor As String = xu.GetAttributeValueFromName("textcolor", cellNode)
        Dim align As String = xu.GetAttributeValueFromName("align", cellNode)

        If Not String.IsNullOrEmpty(backcolor) Then
            Dim t() As String = backcolor.Split(",")
            If t.Length > 2 Then
                cell.FillColor = Color.FromArgb(CInt(t(0)), CInt(t(1)), CInt(t(2)))
            End If
        End If
        If Not String.IsNullOrEmpty(textcolor) Then
            Dim t() As String = textcolor.Split(",")
            If t.Length > 2 Then
                cell.TextColor = Color.FromArgb(CInt(t(0)), CInt(t(1)), CInt(t(2)))
            End If
        End If
        If IsNumeric(align) Then
            ' A numeric align value is cast straight to the cell's TextAlign.
            cell.TextAlign = CInt(align)
        End If

    End Sub

    ''' <summary>
    ''' A geometryref loads a geometry file into the cell and scales it to fit; otherwise the method
    ''' records an image reference and a text colour.
    ''' </summary>
    Private Sub LoadDataSetAttributes_Cell(cellNode As System.Xml.XmlNode, cell As TableCell, ColumnIndex As Integer, isNewDataset As Boolean, ByVal xu As CYRINO.GraphicObjects.Utility.FromXMLUtility)


        Dim geoRef As String = xu.GetAttributeValueFromName("geometryref", cellNode)
        If geoRef <> "" Then
            Dim pixelSize As Integer = -1
            Try
                ' A missing or non-numeric pixelsize leaves -1, which means fit to the column
                ' width.
                pixelSize = CInt(xu.GetAttributeValueFromName("pixelsize", cellNode))
            Catch ex As Exception

            End Try
            Dim DataRect As DrawData.hpRectangle
            Dim verticalPadding As Integer = cell.VerticalPadding
            Dim horizontalPadding As Integer = cell.HorizontalPadding
            ' Available width is the column width minus padding on both sides: a width of 120 with
            ' padding 5 gives 110.
            Dim width As Integer = tbl.Columns(ColumnIndex).ColumnWidth - (horizontalPadding * 2)
            cell.DrawData = New DrawData(True) ' Forces non-solid geometry.
            With cell.DrawData

                If .LoadGeometryFile(String.Concat(tbl.DesignSurface.WorkingDirectory, geoRef)) Then
                    Dim v = .ViewSystem3D
                    .ViewSystem3D = v
                    DataRect = .CalculateGeometryBounds()
                    Dim BiggerView As Single
                    If DataRect.Width > DataRect.Height Then
                        BiggerView = DataRect.Width
                    Else
                        BiggerView = DataRect.Height
                    End If
                    Dim dif1 As Single = CSng(width / DataRect.Width)
                    Dim dif2 As Single = CSng(width / DataRect.Height)

                    If dif1 <= dif2 Then
                        v.ScaleFactor = dif1
                    Else
                        v.ScaleFactor = dif2
                    End If

                    ' The scale divides the target size by the larger geometry dimension. For
                    ' 200x50 bounds and a width of 110 the scale is 0.55; with a pixelsize of 64
                    ' it is 0.32 and the viewport is centred.
                    If pixelSize = -1 Then
                        Dim scaleFactor As Single = width / BiggerView
                        v.ScaleFactor = scaleFactor
                    Else
                        Dim scaleFactor As Single = pixelSize / BiggerView
                        v.ScaleFactor = scaleFactor
                        .CenterViewport(BiggerView, BiggerView, 0)
                    End If
                    .UpdateViewSystem(New Rectangle())
                End If

            End With
        Else
            Dim xRef As String = xu.GetAttributeValueFromName("imageref", cellNode)
            ' Only the reference is stored here; the image itself is loaded in LoadDataSet's final
            ' pass.
            If xRef <> "" Then cell.ImageRef = xRef

            Dim textcolor As String = xu.GetAttributeValueFromName("textcolor", cellNode)
            ' This textcolor is parsed with GetRGB and overrides any colour set earlier by
            ' SetCellFormatFromXML.
            If textcolor <> "" Then cell.TextColor = xu.GetRGB(textcolor)
        End If
    End Sub

    Private Sub LoadDataSetAttributes_Row(cellNode As System.Xml.XmlNode, row As TableRow, isNewDataset As Boolean, ByVal xu As CYRINO.GraphicObjects.Utility.FromXMLUtility)
        ' A missing begingroup attribute is coalesced to an empty string before GetBoolean.
        Dim bg As String = If(xu.GetAttributeValueFromName("begingroup", cellNode), "")
        row.BeginGroup = xu.GetBoolean(bg)

        Dim parentid As String = xu.GetAttributeValueFromName("parentid", cellNode)
        ' ParentID is set only when parentid is numeric; callers also assign the parsed parentid
        ' right after this call.
        If IsNumeric(parentid) Then row.ParentID = CInt(parentid)
    End Sub

    ''' <summary>
    ''' Every method works on the table passed in here, so it must not be Nothing.
    ''' </summary>
    Public Sub New(TableGraphic As GraphicObjects.TableGraphic)
        tbl = TableGraphic
    End Sub

End Class
End Namespace
