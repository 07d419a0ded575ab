' Holds one table row as an array of TableCell objects plus flags for visibility, grouping and a
' random id, and a collection type that stores these rows. Drawing goes through DrawRow, which
' first measures the row with GetRowHeight, then lays out each visible column's cell: it merges
' column spans and hides cells covered by row spans from earlier rows. GetRowHeight also writes
' heights into row-spanning cells and caches its result in LastHeight. TableRows wraps
' CollectionBase and turns on its grouping flag whenever a row with a group name is added.
Option Explicit On

Namespace GraphicObjects
<Serializable()> Public Class TableRow
    ''' <summary>
    ''' One cell per column, replaced wholesale by the constructors; a row built with ColumnCount 0
    ''' gets an empty array.
    ''' </summary>
    Protected m_Cells(0) As TableCell

    Protected m_ID As Integer
    Protected m_Visible As Boolean = True
    Protected m_Hidden As Boolean
    Protected m_GroupName As String
    Protected m_ParentID As Integer
    Protected m_BeginGroup As Boolean
    Protected m_Expanded As Boolean = True
    Protected m_IndentFirstCell As Boolean
    Protected m_Updated As Boolean
    Protected m_Template As String
    ''' <summary>
    ''' The height from the last GetRowHeight call, stored after rounding to a whole number.
    ''' </summary>
    Protected m_LastHeight As Single
    ''' <summary>
    ''' The collection handed to the constructor; Clone copies this reference, so a clone points at
    ''' the same collection.
    ''' </summary>
    Protected m_RowsCollection As TableRows
    Protected m_BringIntoView As Boolean = False
    Protected m_RowState As RowStates

    ''' <summary>
    ''' Shared by all rows so that rows created in quick succession do not each seed a new
    ''' generator.
    ''' </summary>
    Private Shared ReadOnly s_IdRandom As New Random


    Public Sub New(ColumnCount As Integer, Rows As TableRows)
        m_RowsCollection = Rows
        m_ID = CreateNewId()
        ' ReDim to ColumnCount - 1 gives exactly ColumnCount slots, e.g. 4 columns give indexes 0
        ' to 3.
        ReDim m_Cells(ColumnCount - 1)
        For x = 0 To m_Cells.Length - 1
            m_Cells(x) = New TableCell
            m_Cells(x).Text = ""
        Next
    End Sub

    Public Sub New(ColumnCount As Integer, DefFont As Font, Rows As TableRows)
        m_RowsCollection = Rows
        m_ID = CreateNewId()
        ReDim m_Cells(ColumnCount - 1)
        For x = 0 To m_Cells.Length - 1
            m_Cells(x) = New TableCell
            m_Cells(x).Text = ""
            m_Cells(x).TextFont = DefFont
        Next
    End Sub

    Public Property LastHeight() As Single
        Get
            Return m_LastHeight
        End Get
        Set(ByVal value As Single)
            m_LastHeight = value
        End Set
    End Property

    Public Property Template() As String
        Get
            Return m_Template
        End Get
        Set(ByVal value As String)
            m_Template = value
        End Set
    End Property

    Public Property Expanded() As Boolean
        Get
            Return m_Expanded
        End Get
        Set(ByVal value As Boolean)
            m_Expanded = value
        End Set
    End Property

    Public Property RowState() As RowStates
        Get
            Return m_RowState
        End Get
        Set(ByVal value As RowStates)
            m_RowState = value
        End Set
    End Property

    Public Property Updated() As Boolean
        Get
            Return m_Updated
        End Get
        Set(ByVal value As Boolean)
            m_Updated = value
        End Set
    End Property

    Public Property GroupName() As String
        Get
            Return m_GroupName
        End Get
        Set(ByVal value As String)
            m_GroupName = value
        End Set
    End Property

    Public Property BeginGroup() As Boolean
        Get
            Return m_BeginGroup
        End Get
        Set(ByVal value As Boolean)
            m_BeginGroup = value
        End Set
    End Property


    Public Property ID() As Integer
        Get
            Return m_ID
        End Get
        Set(ByVal value As Integer)
            m_ID = value
        End Set
    End Property

    Public Property ParentID() As Integer
        Get
            Return m_ParentID
        End Get
        Set(ByVal value As Integer)
            m_ParentID = value
        End Set
    End Property


    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property

    Public Property Hidden() As Boolean
        Get
            Return m_Hidden
        End Get
        Set(ByVal value As Boolean)
            m_Hidden = value
        End Set
    End Property

    Public Property Cells() As TableCell()
        Get
            Return m_Cells
        End Get
        Set(ByVal value As TableCell())
            m_Cells = value
        End Set
    End Property


    Public Function CreateNewId() As Integer
        ' Random.Next excludes its upper bound, so ids fall between 10000 and 99998.
        Return s_IdRandom.Next(10000, 99999)
    End Function

    Public Function AddCell(Text As String) As TableCell
        Dim c As New TableCell
        c.Text = Text
        ' Grows the array by one slot and keeps the existing cells, so the new cell lands at the
        ' last index.
        ReDim Preserve m_Cells(m_Cells.Length)
        m_Cells(m_Cells.Length - 1) = c
        Return c
    End Function

    Public Overridable Function Clone() As TableRow
        Dim r As TableRow
        ' MemberwiseClone copies every field, including ID and the collection reference, but the
        ' cell array still has to be rebuilt below.
        r = CType(MemberwiseClone(), TableRow)

        ' Assigning through the Cells property gives the clone its own array, so cloned cells are
        ' not shared with this row.
        ReDim r.Cells(Cells.Length - 1)
        For x = 0 To Cells.Length - 1
            r.Cells(x) = CType(Cells(x).Clone, TableCell)
        Next
        Return r
    End Function

    ''' <summary>
    ''' Returns the tallest cell among visible columns, never less than the column font height.
    ''' Cells with RowSpan above 1 do not raise the row height; instead, unless x equals
    ''' IgnoreRowIndex, their own Bounds height is set to their measured height. For example,
    ''' visible cells measuring 20 and 35 give 35, but if the column font is 40 high the result is
    ''' 40.
    ''' </summary>
    Public Function GetRowHeight(g As Graphics, tbl As TableGraphic, scale As Single, Optional ByVal IgnoreRowIndex As Integer = -1) As Integer
        Dim h As Single = 0
        Dim CellHeight As Single = 0
        ' The value passed as MinHeight is the current column's ColumnWidth, and 50 is used only
        ' when the table has no columns.
        Dim MinHeight As Single = 50
        If tbl.Columns.Count > 0 Then
            MinHeight = tbl.Columns(0).ColumnWidth
        End If
        For x = 0 To Cells.Length - 1
            ' Cells beyond the column count keep the last width seen.
            If tbl.Columns.Count > x Then MinHeight = tbl.Columns(x).ColumnWidth
            If Cells(x).RowSpan > 1 Then
                If IgnoreRowIndex = x Then
                    CellHeight = Cells(x).GetCellHeight(g, MinHeight, x, Me, tbl, IgnoreRowIndex = x, scale)
                Else
                    CellHeight = Cells(x).GetCellHeight(g, MinHeight, x, Me, tbl, IgnoreRowIndex = x, scale)
                    Cells(x).Bounds = New Rectangle(Cells(x).Bounds.X, Cells(x).Bounds.Y, Cells(x).Bounds.Width, CInt(CellHeight))
                End If
            Else
                ' The cell whose index matches IgnoreRowIndex is left out of the maximum.
                If IgnoreRowIndex > -1 AndAlso IgnoreRowIndex = x Then
                    'nothing
                Else
                    ' Cells with no matching column, or whose column is hidden, are skipped.
                    If tbl.Columns.Count > x AndAlso tbl.Columns(x).Visible Then
                        CellHeight = Cells(x).GetCellHeight(g, MinHeight, x, Me, tbl, True, scale)
                        If CellHeight >= h Then
                            h = CellHeight
                        End If
                    End If
                End If

            End If
        Next

        If h < tbl.Columns.ColumnFont.Height Then h = tbl.Columns.ColumnFont.Height
        m_LastHeight = CInt(h)
        Return CInt(m_LastHeight)
    End Function

    ''' <summary>
    ''' Returns the tallest laid-out Bounds height among cells that do not span rows, or 0 when
    ''' every cell spans.
    ''' </summary>
    Public Function FindRowHeightNoSpan() As Single
        Dim h As Single
        Dim tmp As Single
        For x = 0 To Cells.Length - 1
            If Cells(x).RowSpan <= 1 Then
                tmp = Cells(x).Bounds.Height
                If tmp >= h Then h = tmp
            End If
        Next
        Return h
    End Function

    ''' <summary>
    ''' Returns the row's drawn height. Hidden flags are reset first because the span passes below
    ''' set them again for this draw.
    ''' </summary>
    Public Function DrawRow(g As Graphics, RowLeft As Double, RowTop As Double, Cols As TableColumns, BorderStyle As Enums.CellBorderStyles, BorderColor As Color, Table As TableGraphic, LastGroupName As String, rowIndex As Integer) As Single
        For x = 0 To Cells.Length - 1
            Cells(x).Hidden = False
        Next
        Dim h As Integer = GetRowHeight(g, Table, CSng(Table.Scale))
        Dim maxHeight As Single = 0

        For x = 0 To Cols.Count - 1
            If Cols(x).Visible Then
                Dim width As Single = Cols(x).ColumnWidth
                Dim cSpan As Integer = Cells(x).ColumnSpan
                Dim rSpan As Integer = Cells(x).RowSpan
                Dim HiddenCount As Integer = 0
                If cSpan > 1 Then
                    ' Adds the widths of the next visible columns until the cell covers cSpan
                    ' columns in total. For example, cSpan 3 adds two visible neighbours and marks
                    ' both Hidden so they are not drawn over the merged cell.
                    For nextCol = x + 1 To Cells.Length - 1
                        If Cols(nextCol).Visible Then
                            width += Cols(nextCol).ColumnWidth
                            Cells(nextCol).Hidden = True
                            HiddenCount += 1
                            If HiddenCount + 1 = cSpan Then
                                Exit For
                            End If
                        End If
                    Next
                End If

                Dim minSpan As Integer = 2
                ' A row k steps above covers this cell only if its RowSpan is at least k + 1. The
                ' row directly above needs RowSpan 2 and the row two above needs 3, so minSpan
                ' grows by one per step.
                For prevRow = rowIndex - 1 To 0 Step -1
                    Dim prevSpan As Integer = Table.Rows(prevRow).Cells(x).RowSpan
                    If prevSpan >= minSpan Then
                        Cells(x).Hidden = True
                    End If
                    minSpan += 1
                Next
                If Cells(x).RowSpan > 1 Then
                    ' A row-spanning cell keeps the height GetRowHeight stored in its Bounds, so
                    ' it can extend below this row.
                    Cells(x).Bounds = New Rectangle(CInt(RowLeft), CInt(RowTop + maxHeight), CInt(width), Cells(x).Bounds.Height)
                Else
                    Cells(x).Bounds = New Rectangle(CInt(RowLeft), CInt(RowTop + maxHeight), CInt(width), h)
                End If

                Cells(x).Draw(g, Cols(x), BorderStyle, BorderColor, Visible, CType(Table.Scale, Single), Table)
                ' Advances by this column's width only, so cells absorbed by a span still get
                ' positions, although they are marked Hidden.
                RowLeft += Cols(x).ColumnWidth
            End If
        Next

        h = CInt(h + maxHeight)
        Return h
    End Function

    ''' <summary>
    ''' Draws the border edges chosen by BorderStyle and then draws GroupName, left-aligned and
    ''' vertically centred, inset by the first cell's VerticalPadding.
    ''' </summary>
    Private Function DrawRowHeader(g As Graphics, Rect As Rectangle, BorderStyle As Enums.CellBorderStyles, BorderColor As Color) As Single
        Dim p As New Pen(BorderColor, 1)
        If BorderStyle = Enums.CellBorderStyles.All Then
            g.DrawRectangle(p, Rect)
        ElseIf BorderStyle = Enums.CellBorderStyles.Rows Then
            g.DrawLine(p, Rect.X, Rect.Y, Rect.X + Rect.Width, Rect.Y)
            g.DrawLine(p, Rect.X, Rect.Y + Rect.Height, Rect.X + Rect.Width, Rect.Y + Rect.Height)
        ElseIf BorderStyle = Enums.CellBorderStyles.Columns Then
            g.DrawLine(p, Rect.X, Rect.Y, Rect.X, Rect.Y + Rect.Height)
            g.DrawLine(p, Rect.X + Rect.Width, Rect.Y, Rect.X + Rect.Width, Rect.Y + Rect.Height)
        End If


        Dim sf As New StringFormat
        sf.Alignment = StringAlignment.Near
        sf.LineAlignment = StringAlignment.Center
        Dim r As New Rectangle(Rect.X + Cells(0).VerticalPadding, Rect.Y + Cells(0).VerticalPadding, Rect.Width - Cells(0).VerticalPadding, Rect.Height - Cells(0).VerticalPadding)
        g.DrawString(GroupName, Cells(0).TextFontNoScale, New SolidBrush(Color.Black), r, sf)
        Return Rect.Height
    End Function


    Public Enum RowStates
        None
        BringIntoView
        HideFromView
    End Enum

End Class

''' <summary>
''' A row list built on CollectionBase whose HasRowGrouping flag is set by Add and AddRange and is
''' cleared only by Clear.
''' </summary>
<Serializable()> Public Class TableRows
    Inherits CollectionBase

    Protected m_RowGrouping As Boolean
    Public Property HasRowGrouping() As Boolean
        Get
            Return m_RowGrouping
        End Get
        Set(ByVal value As Boolean)
            m_RowGrouping = value
        End Set
    End Property


    Public ReadOnly Property Count As Integer
        Get
            Return List.Count
        End Get
    End Property

    Public ReadOnly Property CountVisibleRows As Integer
        Get
            Dim cnt As Integer
            For Each r As TableRow In Me
                ' Only rows that are Visible and not Hidden are counted.
                If r.Visible And Not r.Hidden Then cnt += 1
            Next
            Return cnt
        End Get
    End Property

    Default Public Property Item(ByVal index As Integer) As TableRow
        Get
            Dim row As TableRow
            ' An index out of range returns Nothing instead of throwing, so callers must check for
            ' Nothing.
            Try
                row = CType(List(index), TableRow)
            Catch ex As Exception
                row = Nothing
            End Try
            Return row
        End Get
        Set(ByVal value As TableRow)
            List(index) = value
        End Set
    End Property

    Public Function Add(ByVal value As TableRow) As Integer
        ' Any row with a non-empty GroupName marks the whole collection as grouped.
        If value.GroupName <> "" Then m_RowGrouping = True
        Return (List.Add(value))
    End Function

    Public Sub AddRange(value As TableRow())
        For x = 0 To value.Length - 1
            Add(value(x))
        Next
        For Each row As TableRow In Me
            If row.GroupName <> "" Then m_RowGrouping = True
        Next
    End Sub

    ''' <summary>
    ''' Matches by reference identity, unlike IndexOf, which relies on the list's own equality test.
    ''' </summary>
    Public Function GetRowIndex(Row As TableRow) As Integer
        Dim Index As Integer = 0
        For Each r As TableRow In Me
            If r Is Row Then Return Index
            Index += 1
        Next
        Return -1
    End Function

    Public Function Contains(ByVal value As TableRow) As Boolean
        Return (List.Contains(value))
    End Function


    Public Function IndexOf(ByVal value As TableRow) As Integer
        Return (List.IndexOf(value))
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As TableRow)
        Try
            ' An insert that fails, for example at an index past the end, appends the row instead.
            List.Insert(index, value)
        Catch ex As Exception
            List.Add(value)
        End Try
    End Sub

    Public Sub Move(index As Integer, value As TableRow)
        ' The list ends up holding a clone, so references to the old row object no longer point at
        ' an item in the collection.
        Dim r = value.Clone
        List.Remove(value)
        Try
            List.Insert(index, r)
        Catch ex As Exception
            List.Add(r)
        End Try
    End Sub

    Public Sub Remove(ByVal value As TableRow)
        List.Remove(value)
    End Sub

    ''' <summary>
    ''' Clearing all rows means no grouped rows remain, so the flag is reset.
    ''' </summary>
    Protected Overrides Sub OnClear()
        MyBase.OnClear()
        m_RowGrouping = False
    End Sub


End Class
End Namespace
