' Keeps an ordered list of table columns with shared header styling. It lays their headers out
' left to right into the table's draw lists and maps pointer positions to columns for dragging and
' resizing. DrawHeaders sets each visible column's Bounds and returns the total header height. In
' group mode it also fills a band row above the headers and records each run's GroupBounds. The
' hit tests read those Bounds back through the table's position and scale, so they are only
' meaningful after a draw.
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports CYRINO.DesignSurface.Drawing

Namespace GraphicObjects
    <Serializable()> Public Class TableColumns
        Inherits CollectionBase
        'Params---------------------------------------------
        Protected m_ColumnFont As New System.Drawing.Font("Verdana", 7, FontStyle.Bold, GraphicsUnit.Point)
        Protected m_TextColor As Color = Color.Black
        Protected m_TextAlign As Enums.TextAlignments = Enums.TextAlignments.Center
        Protected m_FillColor As Color = Color.White
        ''' <summary>
        ''' Selects the two-row grouped layout in DrawHeaders. Add and AddRange turn it on, but
        ''' nothing here turns it off, so it stays true after the grouped columns are removed.
        ''' </summary>
        Protected m_HasColumnGroups As Boolean = False

        ''' <summary>
        ''' Not computed here. DrawHeaders uses it as the width of the grouped band, so the caller
        ''' must set it before drawing grouped headers.
        ''' </summary>
        Protected m_WidthTotal As Single
        Protected m_Scale As Single = 1
        Public Sub New()

        End Sub
        Public Property HasColumnGroups() As Boolean
            Get
                Return m_HasColumnGroups
            End Get
            Set(ByVal Value As Boolean)
                m_HasColumnGroups = Value
            End Set
        End Property
        Public Property WidthTotal() As Single
            Get
                Return m_WidthTotal
            End Get
            Set(ByVal Value As Single)
                m_WidthTotal = Value
            End Set
        End Property
        Public Property ColumnTextAlign() As Enums.TextAlignments
            Get
                Return m_TextAlign
            End Get
            Set(ByVal Value As Enums.TextAlignments)
                m_TextAlign = Value
            End Set
        End Property
        Public Property ColumnFont() As Font
            Get
                Return m_ColumnFont
            End Get
            Set(ByVal Value As Font)
                m_ColumnFont = Value
            End Set
        End Property
        Public Property ColumnFillColor() As Color
            Get
                Return m_FillColor
            End Get
            Set(ByVal Value As Color)
                m_FillColor = Value
            End Set
        End Property
        Public Property ColumnTextColor() As Color
            Get
                Return m_TextColor
            End Get
            Set(ByVal Value As Color)
                m_TextColor = Value
            End Set
        End Property

        ''' <summary>
        ''' Invisible columns take no header space in DrawHeaders, so this is the number of cells in
        ''' the header row.
        ''' </summary>
        Public ReadOnly Property Count_VisibleOnly() As Integer
            Get
                Dim Count_Floating As Single = 0
                For i As Integer = 0 To Me.Count - 1
                    If Me.Item(i).Visible Then
                        Count_Floating += 1
                    End If
                Next
                Return CInt(Count_Floating)
            End Get
        End Property

        'Methods_________________________________________________________
        Default Public Property Item(ByVal index As Integer) As TableColumn
            Get
                Dim ReturnColumn As TableColumn
                Try
                    ' An out-of-range index makes List throw, and the Catch turns that into
                    ' Nothing. The setter below has no such guard and throws.
                    ReturnColumn = List(index)
                Catch ex As Exception
                    ReturnColumn = Nothing
                End Try
                Return ReturnColumn
            End Get
            Set(ByVal Value As TableColumn)
                List(index) = Value
            End Set
        End Property
        Default Public Property Item(ByVal keyString As String) As TableColumn
            Get
                ' Finds the first column whose ColumnKey matches. If none matches, FoundIndex
                ' stays -1, so Nothing is returned, as it is for an empty collection.
                Dim ReturnColumn As TableColumn
                Dim FoundIndex As Integer = -1
                Try
                    For i As Integer = 0 To Me.Count - 1
                        ' VB string equality treats Nothing and "" as equal, so a column with no
                        ' key matches the key "", and the first such column wins.
                        If Me.Item(i).ColumnKey = keyString Then
                            FoundIndex = i
                            Exit For
                        End If
                    Next
                    ReturnColumn = List(FoundIndex)

                Catch ex As Exception
                    ReturnColumn = Nothing
                End Try
                Return ReturnColumn
            End Get
            Set(ByVal Value As TableColumn)
                ' If no key matches, FoundIndex stays -1 and List throws, as the integer setter does.
                Dim FoundIndex As Integer = -1
                For i As Integer = 0 To Me.Count - 1
                    If Me.Item(i).ColumnKey = keyString Then
                        FoundIndex = i
                        Exit For
                    End If
                Next
                List(FoundIndex) = Value
            End Set
        End Property

        ''' <summary>
        ''' Takes the tallest header over all columns, including invisible ones. Each text is
        ''' wrapped to the column width less padding on both sides, and the padding is then added
        ''' back. For example, with padding 3 a 50-wide column wraps at 44, and text measuring 22
        ''' high gives 28. An empty collection gives 0.
        ''' </summary>
        Public Function GetHeaderHeight(ByVal g As Graphics, ByVal padding As Single) As Single
            Dim HeaderHeight As Single = 0
            Dim TempHeight As Single
            For i As Integer = 0 To Me.Count - 1
                TempHeight = g.MeasureString(Me.Item(i).HeaderText, m_ColumnFont, CInt(Me.Item(i).ColumnWidth - padding * 2)).Height
                TempHeight += padding * 2
                If TempHeight > HeaderHeight Then
                    HeaderHeight = TempHeight
                End If

            Next
            Return HeaderHeight
        End Function
        'Column Group Header Functions-----------------------------------------
        Public Function DrawHeaders(ByVal g As Graphics, ByVal RowLeft As Single, ByVal RowTop As Single, ByVal BorderStyle As Enums.BorderStyles, _
            ByVal BorderColor As System.Drawing.Color, tbl As TableGraphic) As Single
            m_Scale = tbl.Scale
            Dim PreviousGroupNameExist As Boolean
            Dim CurrentGroupNameBlank As Boolean
            If m_HasColumnGroups Then
                Dim Column As TableColumn = Nothing
                Dim GroupStartIndex As Integer = 0
                Dim GroupTextCurrentColumn As String = ""
                Dim GroupTextPreviousColumn As String = ""
                Dim GroupPreviousWidth As Single = 0
                Dim GroupStartLeft As Single = 0
                ' Rounded to a whole number so both rows sit on integer pixels. The returned
                ' height is exactly twice this value.
                Dim CellHeight As Single = CInt(GetHeaderHeight(g, tbl.HeaderPadding))
                Dim i As Integer
                'draw group band
                Dim GroupRect = New Rectangle(tbl.BorderStyle - 1, RowTop, _
                                            WidthTotal - tbl.BorderStyle * 2 + 2, _
                                            CType(CellHeight, Integer))
                ' Fills one band across the group row first, inset by the numeric value of
                ' tbl.BorderStyle. For example, a value of 2 puts the band at x 1 with width
                ' WidthTotal-2. Group labels are queued over it, so stretches with no group show
                ' only the band.
                tbl.DrawData.CollectionPolygon.AddRectangle(GroupRect, tbl.InnerBorderColor, tbl.InnerBorderStyle, Enums.FillStyles.Fill, tbl.TitleFillColor, 255, -1)

                ' Clears every column's group rectangle, including invisible ones, so only runs
                ' found in this pass can be hit.
                For i = 0 To Me.Count - 1
                    Me.Item(i).GroupBounds = New Rectangle(0, 0, 0, 0)
                Next
                ' Tracks one open run as a start left, an accumulated width and a name. Invisible
                ' columns are passed over and add no width, so visible columns on either side of a
                ' hidden one with the same name join a single run.
                For i = 0 To Me.Count - 1
                    Column = Me.Item(i)
                    If Column.Visible Then
                        ' A group run is closed when the group name changes, but only if it has
                        ' gathered width. The run still open after the loop is closed there.
                        If Column.GroupName <> GroupTextCurrentColumn And GroupPreviousWidth > 0 Then
                            ' The closed run's rectangle spans the top row from its first column's
                            ' left edge across the summed widths. It is stored on the column at
                            ' GroupStartIndex, which the adding step moves to each added column,
                            ' so it ends up on the run's last column. For example, A and B in
                            ' group G (widths 40 and 60) followed by C in group H, starting at 0,
                            ' give G the rectangle (0, RowTop, 100, CellHeight), stored on B.
                            Dim GroupRectangle = New Rectangle(GroupStartLeft, RowTop, _
                                                GroupPreviousWidth, CellHeight)

                            Me.Item(GroupStartIndex).GroupBounds = GroupRectangle
                            DrawGroupHeader(g, GroupTextCurrentColumn, GroupRectangle, Me.m_ColumnFont, Enums.TextAlignments.Center, Me.m_TextColor, BorderStyle, tbl.InnerBorderColor, tbl)
                            GroupStartIndex = i
                            ' Resetting the name to "" makes a following ungrouped column fail the
                            ' adding test, so that column starts no run.
                            GroupTextCurrentColumn = ""
                            GroupTextPreviousColumn = Column.GroupName
                            GroupPreviousWidth = 0
                            PreviousGroupNameExist = True
                            CurrentGroupNameBlank = False
                        End If
                        ' Comparisons bind tighter than Not, so this is true when the column has a
                        ' group name or its name differs from the open run. An empty name with no
                        ' open run adds nothing.
                        If Not Column.GroupName = "" Or Not Column.GroupName = GroupTextCurrentColumn Then
                            If GroupPreviousWidth = 0 Then
                                GroupStartLeft = RowLeft
                            End If
                            GroupPreviousWidth += Column.ColumnWidth
                            GroupTextCurrentColumn = Column.GroupName
                            PreviousGroupNameExist = False
                            CurrentGroupNameBlank = True
                            GroupStartIndex = i
                        End If

                        'draw column heading
                        Column.Bounds = New Rectangle(RowLeft, RowTop + CellHeight, Column.ColumnWidth, CellHeight)
                        ' The cell was placed in the second row, CellHeight below RowTop. It uses
                        ' the column's own HeaderAlign but the collection's font, text colour and
                        ' fill.
                        Column.Draw(g, Column.Bounds, Me.m_ColumnFont, Column.HeaderAlign, Me.m_TextColor, BorderStyle, BorderColor, Me.ColumnFillColor, tbl)
                        ' Only visible columns advance RowLeft, so hidden columns leave no gap.
                        RowLeft += Column.ColumnWidth
                    Else
                    End If
                Next
                If Column IsNot Nothing AndAlso CurrentGroupNameBlank AndAlso Not PreviousGroupNameExist AndAlso GroupTextPreviousColumn <> Column.GroupName Then
                    If i = Me.Count - 1 And Not Column.GroupName = "" Then GroupPreviousWidth += Column.ColumnWidth

                End If
                ' Closes the run still open after the loop in the same way as the close step
                ' above. When no visible column is grouped, the width is 0 and no label is drawn.
                If GroupPreviousWidth > 0 Then
                    Dim GroupRectangle = New Rectangle(GroupStartLeft, RowTop, _
                                        GroupPreviousWidth, CellHeight)
                    Me.Item(GroupStartIndex).GroupBounds = GroupRectangle
                    DrawGroupHeader(g, GroupTextCurrentColumn, GroupRectangle, Me.m_ColumnFont, Enums.TextAlignments.Center, Me.m_TextColor, BorderStyle, tbl.InnerBorderColor, tbl)
                End If

                Return CellHeight * 2
            Else
                'just draw normally
                Dim CellHeight As Single = GetHeaderHeight(g, tbl.HeaderPadding)

                ' In the single-row layout, CellHeight keeps its fraction and is rounded only
                ' where the Rectangle is built, and the unrounded value is returned.
                For Each column As TableColumn In Me
                    If column.Visible Then
                        column.Bounds = New Rectangle(RowLeft, RowTop, column.ColumnWidth, CellHeight)
                        column.Draw(g, column.Bounds, Me.m_ColumnFont, column.HeaderAlign, Me.m_TextColor, BorderStyle, BorderColor, Me.ColumnFillColor, tbl)
                        RowLeft += column.ColumnWidth
                    Else
                    End If

                Next
                Return CellHeight
            End If

        End Function
        ''' <summary>
        ''' Queues one group label: a rectangle in BorderColor, filled with the table's
        ''' ColumnFillColor unless that is white, then a thin line along the bottom edge inset 2 on
        ''' the left and 4 on the right, then the text with the same padding inset as
        ''' TableColumn.Draw.
        ''' </summary>
        Public Function DrawGroupHeader(ByVal g As Graphics, ByVal GroupText As String, ByVal Rect As Rectangle, ByVal Font As Font, ByVal Align As Enums.TextAlignments, ByVal TextColor As Color, _
                ByVal BorderStyle As Enums.CellBorderStyles, ByVal BorderColor As Color, tbl As TableGraphic) As Single

            If tbl.DrawData.ColorIsEqual(tbl.ColumnFillColor, Color.White) Then
                tbl.DrawData.CollectionPolygon.AddRectangle(Rect, BorderColor, 1, -1)
            Else
                tbl.DrawData.CollectionPolygon.AddRectangle(Rect, BorderColor, 1, Enums.FillStyles.Fill, tbl.ColumnFillColor, -1, -1)
            End If
            tbl.DrawData.CollectionPolyline.AddLine(New Point(Rect.X + 2, Rect.Y + Rect.Height), New Point(Rect.X + Rect.Width - 4, Rect.Y + Rect.Height), _
                                                    BorderColor, Enums.LineWidths.Thin, -1)
            Dim RectText As New Rectangle(Rect.X + tbl.HeaderPadding, Rect.Y + tbl.HeaderPadding, Rect.Width - tbl.HeaderPadding, Rect.Height - tbl.HeaderPadding)
            tbl.DrawData.CollectionText.AddPlainText(GroupText, RectText, Font, TextColor, Align, Enums.VerticalAlignments.Center, 0, 0, g)
            Return Rect.Height

        End Function

        ''' <summary>
        ''' Any group name other than Nothing or "" turns on group mode. Returns the index assigned
        ''' by List.Add.
        ''' </summary>
        Public Function Add(ByVal value As TableColumn) As Integer
            If Not value.GroupName = "" Then
                m_HasColumnGroups = True
            End If
            Return (List.Add(value))
        End Function
        ''' <summary>
        ''' Adds the columns in array order through Add, then scans the whole collection, so the
        ''' flag is also turned on by a grouped column that was already present.
        ''' </summary>
        Public Sub AddRange(ByVal value() As TableColumn)
            For i As Integer = 0 To value.Length - 1
                Add(value(i))
            Next
            For Each column As TableColumn In Me
                If Not column.GroupName = "" Then
                    m_HasColumnGroups = True
                    Exit For
                End If
            Next
        End Sub

        Public Function Contains(ByVal value As TableColumn) As Boolean
            Return (List.Contains(value))
        End Function

        Public Function IndexOf(ByVal value As TableColumn) As Integer
            Return (List.IndexOf(value))
        End Function

        ''' <summary>
        ''' Unlike Add, this does not check the group name, so inserting a grouped column into an
        ''' ungrouped collection keeps the single-row layout.
        ''' </summary>
        Public Sub Insert(ByVal index As Integer, ByVal value As TableColumn)
            List.Insert(index, value)
        End Sub
        ''' <summary>
        ''' CollectionBase throws ArgumentException when the column is not in the list.
        ''' HasColumnGroups is left unchanged.
        ''' </summary>
        Public Sub Remove(ByVal value As TableColumn)
            List.Remove(value)
        End Sub

        ''' <summary>
        ''' Returns a drop slot: i means between columns i and i+1, -1 means the left half of the
        ''' first column, and -2 means left of the table origin. Otherwise it returns the number of
        ''' visible columns tested in the loop, which is Count-1 when all are visible. The loop is
        ''' bounded by this list but reads table.Columns, so both must hold the same columns in the
        ''' same order.
        ''' </summary>
        Public Overridable Function HitTestColumnDrop(ByVal pt As Point, ByVal table As TableGraphic, ByVal Zoom As Single) As Integer
            'First test if point is between column boundaries
            Dim CountVisible As Integer = 0
            ' Same mapping as TableColumn.HitTest: local points are scaled by table.Scale and then
            ' offset by table.X and table.Y.
            Dim MyMatrix As New Matrix
            MyMatrix.Translate(table.X, table.Y)
            MyMatrix.Scale(CType(table.Scale, Single), CType(table.Scale, Single), MatrixOrder.Prepend)
            For i As Integer = 0 To Me.List.Count - 2
                If table.Columns(i).Visible Then
                    Dim MyGraphicsPath As New GraphicsPath
                    Dim rect As Rectangle = table.Columns(i).Bounds
                    ' Each zone runs from this column's midpoint to the next column's midpoint.
                    ' For example, Bounds (0,20,60,20) followed by a 40-wide column gives x 30 and
                    ' width 30+20=50. The zone starts one cell height above the cell, which in
                    ' group mode is the band's top. Halves of odd widths are rounded when stored
                    ' in the Integer fields.
                    rect.X = table.Columns(i).Bounds.X + table.Columns(i).Bounds.Width / 2
                    rect.Y = table.Columns(i).Bounds.Y - table.Columns(i).Bounds.Height
                    rect.Width = table.Columns(i).Bounds.Width / 2 + table.Columns(i + 1).Bounds.Width / 2
                    rect.Height = table.Height + table.Y
                    MyGraphicsPath.AddRectangle(rect)
                    MyGraphicsPath.Transform(MyMatrix)
                    Dim IsHit As Boolean = MyGraphicsPath.IsVisible(pt)
                    MyGraphicsPath.Dispose()
                    If IsHit Then
                        MyMatrix.Dispose()
                        Return i
                    Else
                        CountVisible += 1
                    End If
                End If
            Next
            'test first column, left half
            Dim MyGraphicsPath2 As New GraphicsPath
            ' Covers column 0 from its left edge to its midpoint, with the same vertical reach as
            ' the zones above.
            Dim rect2 As Rectangle = table.Columns(0).Bounds
            rect2.Y = table.Columns(0).Bounds.Y - table.Columns(0).Bounds.Height
            rect2.Width = table.Columns(0).Bounds.Width / 2
            rect2.Height = table.Height + table.Y

            MyGraphicsPath2.AddRectangle(rect2)
            MyGraphicsPath2.Transform(MyMatrix)
            MyMatrix.Dispose()
            Dim IsHit2 As Boolean = MyGraphicsPath2.IsVisible(pt)
            MyGraphicsPath2.Dispose()
            If IsHit2 Then
                Return -1
            Else
                ' Compares pt.X with table.X without the matrix, so this only checks which side of
                ' the table's left origin the point is on.
                If pt.X > table.X Then
                    Return CountVisible
                Else
                    Return -2
                End If
            End If
        End Function
        ''' <summary>
        ''' Tests each visible column's right edge as a line running down
        ''' table.Height from the header top. The first match wins, and -1 means no edge.
        ''' </summary>
        Public Overridable Function HitTestColumnResize(ByVal pt As Point, ByVal table As TableGraphic, ByVal Zoom As Single) As Integer
            Dim MyMatrix As New Matrix
            MyMatrix.Translate(table.X, table.Y)
            MyMatrix.Scale(CType(table.Scale, Single), CType(table.Scale, Single), MatrixOrder.Prepend)
            Dim r As Rectangle
            Dim pt1, pt2 As Point

            For i As Integer = 0 To Me.List.Count - 1
                If Not table.Columns(i).Visible Then Continue For
                Dim MyGraphicsPath As New GraphicsPath
                r = table.Columns(i).Bounds
                pt1 = New Point(r.X + r.Width, r.Y)
                pt2 = New Point(r.X + r.Width, r.Y + table.Height)
                MyGraphicsPath.AddLine(pt1, pt2)
                MyGraphicsPath.Transform(MyMatrix)
                Dim IsHit As Boolean
                ' The 10-wide pen is applied after the line is mapped, so the grab area stays
                ' about 5 units either side of the edge whatever table.Scale is.
                Using GrabPen As New Pen(Color.Black, 10)
                    IsHit = MyGraphicsPath.IsOutlineVisible(pt, GrabPen)
                End Using
                MyGraphicsPath.Dispose()
                If IsHit Then
                    MyMatrix.Dispose()
                    Return i
                End If
            Next
            MyMatrix.Dispose()
            Return -1
        End Function

    End Class
End Namespace
