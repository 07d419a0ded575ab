' Holds one line of the tool panel as an array of TableCell objects, along with a random numeric
' ID and flags for visibility, grouping and updates. Both constructors size the cell array to the
' requested column count and fill it with cells whose text is empty. AddCell grows the array one
' cell at a time. Clone copies the cells into a new TableRow that has no owning row collection.
Imports System.Drawing
Imports CYRINO.DesignSurface.Drawing

Namespace GraphicObjects

    ''' <summary>
    ''' A single line in the tool panel.
    ''' </summary>
    <Serializable()> Public Class PanelItems

        Protected m_Cells() As TableCell = New TableCell(0) {}
        Protected m_ID As Integer
        Protected m_Visible As Boolean = True
        Protected m_GroupName As String
        Protected m_BeginGroup As String
        Protected m_IndentFirstCell As Boolean
        Protected m_Updated As Boolean
        Protected m_Template As String
        Private Shared ReadOnly s_IdRandom As New Random()

        Public Sub New(ColumnCount As Integer)
            m_ID = CreateNewId()
            ' ReDim to ColumnCount - 1 gives exactly ColumnCount cells and replaces the
            ' one-element default array; a ColumnCount of 0 yields an empty array.
            ReDim m_Cells(ColumnCount - 1)
            For i = 0 To m_Cells.Length - 1
                m_Cells(i) = New TableCell
                m_Cells(i).Text = ""
            Next
        End Sub

        Public Sub New(ColumnCount As Integer, DefFont As Font)
            m_ID = CreateNewId()
            ReDim m_Cells(ColumnCount - 1)
            For i = 0 To m_Cells.Length - 1
                m_Cells(i) = New TableCell
                m_Cells(i).Text = ""
                m_Cells(i).TextFontNoScale = DefFont
            Next
        End Sub

        Public Property Updated As Boolean
            Get
                Return m_Updated
            End Get
            Set(value As Boolean)
                m_Updated = value
            End Set
        End Property


        Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(value As Boolean)
                m_Visible = value
            End Set
        End Property

        Public Property Cells As TableCell()
            Get
                Return m_Cells
            End Get
            Set(value As TableCell())
                m_Cells = value
            End Set
        End Property


        ''' <summary>
        ''' Random.Next excludes its upper bound, so IDs fall between 10000 and 99998; the single
        ''' shared Random keeps items created in quick succession from drawing the same sequence.
        ''' </summary>
        Public Function CreateNewId() As Integer
            Return s_IdRandom.Next(10000, 99999)
        End Function

        Public Function AddCell(Text As String) As TableCell
            Dim TempCell As New TableCell
            TempCell.Text = Text
            ' Raising the upper bound to the old length adds exactly one slot: three cells become
            ' four, and the new cell lands at index 3, while Preserve keeps the existing cells.
            ReDim Preserve m_Cells(m_Cells.Length)
            m_Cells(m_Cells.Length - 1) = TempCell
            Return TempCell
        End Function


        Public Overridable Function Clone() As TableRow
            ' The new row gets the same cell count and a Nothing row collection, and each slot is
            ' then overwritten with a clone of the matching cell.
            Dim r As New TableRow(Cells.Length, CType(Nothing, TableRows))
            For c = 0 To Cells.Length - 1
                r.Cells(c) = Cells(c).Clone
            Next
            Return r
        End Function

        Public Function Draw(g As Graphics) As Single

            For c = 0 To Cells.Length - 1
            Next

        End Function

    End Class

End Namespace
