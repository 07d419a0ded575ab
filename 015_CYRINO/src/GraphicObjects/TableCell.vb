' Models one table cell: its content (text, an image, a GraphicObject or DrawData), its
' formatting, padding and row and column spans, plus the logic to measure it and emit it.
' GetCellHeight measures the cell for row layout and, as a side effect, sets Hidden on the cells a
' column span covers. Draw then skips hidden cells and adds the border rectangle and content to
' the owning table's DrawData collections. Draw copies the table's scale into the cell, and the
' TextFont property multiplies the stored unscaled font by that scale, so TextFont follows the
' most recent Draw call. Both methods give non-empty text priority over every other kind of
' content.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports CYRINO.CHelpers

Namespace GraphicObjects
<AttributeUsage(AttributeTargets.All), System.ComponentModel.DefaultProperty("Text")>
<Serializable()> Public Class TableCell

    ''' <summary>
    ''' TopCenter and Center share the value 2, so the two compare equal and cannot be told apart
    ''' once stored.
    ''' </summary>
    Enum ObjectAnchors
        Fill = 0
        Fit = 1
        TopCenter = 2
        Center = 2
    End Enum

#Region "Declarations"
    ''' <summary>
    ''' Starts as a single space, not empty, so a new cell takes the text path in both GetCellHeight
    ''' and Draw until Text is cleared, for example by assigning Image.
    ''' </summary>
    Protected m_Text As String = " "
    Protected m_TextFormat As Enums.TextFormats
    Protected m_FieldName As String
    Protected m_FieldValue As Object
    Protected m_TextColor As Color = Color.Black
    Protected m_FillColor As Color = Color.White
    ''' <summary>
    ''' Holds the unscaled font; the TextFont property derives the scaled font from it on each read.
    ''' </summary>
    Protected m_TextFont As Font = New Font("Verdana", 7, FontStyle.Regular, GraphicsUnit.Point)
    Protected m_Align As Enums.TextAlignments = Enums.TextAlignments.Left
    Protected m_vALign As Enums.VerticalAlignments = Enums.VerticalAlignments.Near
    Protected m_Orientation As Enums.CellTextOrientations = Enums.CellTextOrientations.Horizontal
    Protected m_Image As Image
    Protected m_ImageRef As String
    Protected m_DrawData As CYRINO.DesignSurface.Drawing.DrawData
    ''' <summary>
    ''' Image width divided by height, used to keep the aspect when an image is shrunk; stays 1
    ''' until an image is assigned.
    ''' </summary>
    Protected m_Ratio As Single = 1
    Protected m_GraphicObject As GraphicObject

    ''' <summary>
    ''' Cell rectangle in the table's own unscaled coordinates; HitTest maps it to the screen with
    ''' the table's position and scale.
    ''' </summary>
    Protected m_Bounds As Rectangle
    Protected m_vPadding As Integer = 2
    Protected m_hPadding As Integer = 1
    Protected m_ColumnSpan As Integer = 1
    Protected m_RowSpan As Integer = 1
    Protected m_Hidden As Boolean 'This is true if a cell is being covored by a span on a another cell in the same row or another row
    ''' <summary>
    ''' A second hidden flag; every check in this class treats the cell as hidden when either flag
    ''' is set.
    ''' </summary>
    Protected m_Hidden2 As Boolean
    ''' <summary>
    ''' Table scale copied in by Draw; TextFont multiplies by it on read and divides by it on write.
    ''' </summary>
    Protected m_Scale As Single = 1
    Protected m_ObjectAnchor As ObjectAnchors = ObjectAnchors.Fit
#End Region

#Region "Properties"

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Text Alignment"), System.ComponentModel.Description("Align content horizontaly.")>
    Public Property TextAlign() As Enums.TextAlignments
        Get
            Return m_Align
        End Get
        Set(ByVal value As Enums.TextAlignments)
            m_Align = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.DisplayName("Text Vertical Align"), System.ComponentModel.Description("Align content verticaly.")>
    Public Property TextVerticalAlign() As Enums.VerticalAlignments
        Get
            Return m_vALign
        End Get
        Set(ByVal value As Enums.VerticalAlignments)
            m_vALign = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Text Orientation"), System.ComponentModel.Description("Text orientation within a cell.")>
    Public Property TextOreintation() As Enums.CellTextOrientations
        Get
            Return m_Orientation
        End Get
        Set(ByVal value As Enums.CellTextOrientations)
            m_Orientation = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("")>
    Public Property Bounds() As Rectangle
        Get
            Return m_Bounds
        End Get
        Set(ByVal value As Rectangle)
            m_Bounds = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Vertical Padding"), System.ComponentModel.Description("Padding applied to the top and bottom of a cell.")>
    Public Property VerticalPadding() As Integer
        Get
            Return m_vPadding
        End Get
        Set(ByVal value As Integer)
            m_vPadding = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Horizontal Padding"), System.ComponentModel.Description("Padding applied to the left and right of a cell.")>
    Public Property HorizontalPadding() As Integer
        Get
            Return m_hPadding
        End Get
        Set(ByVal value As Integer)
            m_hPadding = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Column Span"), System.ComponentModel.Description("Span a cell across multiple columns.")>
    Public Property ColumnSpan() As Integer
        Get
            Return m_ColumnSpan
        End Get
        Set(ByVal value As Integer)
            ' Zero or negative spans are clamped to 1, so the span loops in GetCellHeight always
            ' see at least 1.
            If value < 1 Then value = 1
            m_ColumnSpan = value

        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Row Span"), System.ComponentModel.Description("Span a cell across multiple rows.")>
    Public Property RowSpan() As Integer
        Get
            Return m_RowSpan
        End Get
        Set(ByVal value As Integer)
            If value < 1 Then value = 1
            m_RowSpan = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("")>
    Public Property Hidden() As Boolean
        Get
            Return m_Hidden
        End Get
        Set(ByVal value As Boolean)
            m_Hidden = value
        End Set
    End Property

    <System.ComponentModel.Category("Position"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("")>
    Public Property Hidden2() As Boolean
        Get
            Return m_Hidden2
        End Get
        Set(ByVal value As Boolean)
            m_Hidden2 = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Description("Cell Text")>
    Public Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal value As String)
            m_Text = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DefaultValue(GetType(Enums.TextFormats), "0"), System.ComponentModel.DisplayName("Text Format"), System.ComponentModel.Description("Cell Text Format")>
    Public Property TextFormat() As Enums.TextFormats
        Get
            Return m_TextFormat
        End Get
        Set(ByVal value As Enums.TextFormats)
            m_TextFormat = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Description("Cell Image Reference")>
    Public Property ImageRef() As String
        Get
            Return m_ImageRef
        End Get
        Set(ByVal value As String)
            m_ImageRef = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(True), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue(GetType(Image), "None"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Cell Image")>
    Public Property Image() As Image
        Get
            Return m_Image
        End Get
        Set(ByVal value As Image)
            m_Image = value
            ' The ratio is recomputed only for a non-null image; assigning Nothing keeps the
            ' previous ratio.
            If Not IsNothing(m_Image) Then m_Ratio = CSng(m_Image.Width / m_Image.Height)
            ' Clearing the text is what lets Draw reach the image branch, since non-empty text is
            ' checked first.
            Text = ""
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Description("Cell draw data class")>
    Public Property DrawData() As CYRINO.DesignSurface.Drawing.DrawData
        Get
            Return m_DrawData
        End Get
        Set(ByVal value As CYRINO.DesignSurface.Drawing.DrawData)
            m_DrawData = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.DisplayName("Text Color"), System.ComponentModel.Description("Text Color")>
    Public Property TextColor() As Color
        Get
            Return m_TextColor
        End Get
        Set(ByVal value As Color)
            m_TextColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.DisplayName("Fill Color"), System.ComponentModel.Description("Cell Fill Color")>
    Public Property FillColor() As Color
        Get
            Return m_FillColor
        End Get
        Set(ByVal value As Color)
            m_FillColor = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.DisplayName("Text Font"), System.ComponentModel.Description("Text Font")>
    Public Property TextFont() As Font
        Get
            ' Scales the stored size and rounds it to one decimal, e.g. 7pt at scale 1.5 gives
            ' 10.5pt; each read builds a new Font object.
            Dim sz = CSng(Math.Round(m_TextFont.Size * Me.m_Scale, 1))
            Return BuildFont(m_TextFont, sz)
        End Get
        Set(ByVal value As Font)
            'UnscaleFont Value
            Dim sz = CSng(Math.Round(value.Size / Me.m_Scale, 1))
            ' Stores the size divided by the scale, e.g. 12pt set at scale 1.5 stores 8pt, so a
            ' later read at the same scale returns 12pt again.
            m_TextFont = BuildFont(value, sz)
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.DisplayName("Text Font"), System.ComponentModel.Description("Text Font")>
    Public Property TextFontNoScale() As Font
        Get
            ' Exposes the raw stored font without scaling, so it is usable for copying without
            ' rounding.
            Return m_TextFont
        End Get
        Set(ByVal value As Font)
            m_TextFont = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("")>
    Public Property GraphicObject() As GraphicObject
        Get
            Return m_GraphicObject
        End Get
        Set(ByVal value As GraphicObject)
            m_GraphicObject = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Field name used to autofill data sets.")>
    Public Overridable Property FieldName() As String
        Get
            Return m_FieldName
        End Get
        Set(ByVal value As String)
            m_FieldName = value
        End Set
    End Property

    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Field value used to autofill data sets.")>
    Public Overridable Property FieldValue() As Object
        Get
            Return m_FieldValue
        End Get
        Set(ByVal value As Object)
            m_FieldValue = value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("")>
    Public Overridable Property ObjectAnchor() As ObjectAnchors
        Get
            Return m_ObjectAnchor
        End Get
        Set(ByVal value As ObjectAnchors)
            m_ObjectAnchor = value
        End Set
    End Property

#End Region

#Region "Methods"

    Function BuildFont(ByVal Font As Font, ByVal Size As Single) As Font
        ' Keeps the family and style but not the unit, so the new font uses this Font
        ' constructor's default unit of points.
        Return New Font(Font.FontFamily, Size, Font.Style)
    End Function

    ''' <summary>
    ''' Creates a copy of the cell.
    ''' </summary>
    Overridable Function Clone() As Object
        ' MemberwiseClone copies every field shallowly, so the clone shares the image, DrawData,
        ' GraphicObject and font references with this cell.
        Dim newTextCell As TableCell = CType(MemberwiseClone(), TableCell)
        newTextCell.Text = Me.Text
        newTextCell.TextFontNoScale = TextFontNoScale
        newTextCell.ColumnSpan = ColumnSpan
        newTextCell.RowSpan = RowSpan
        ' Round-tripping through TextFont rounds the stored size to one decimal under the current
        ' scale.
        newTextCell.TextFont = TextFont
        ' Reassigning the unscaled font afterwards restores the exact original size that the
        ' previous line may have rounded.
        newTextCell.TextFontNoScale = TextFontNoScale
        Return newTextCell
    End Function

    Overridable Function HitTest(pt As Point, table As TableGraphic, Zoom As Single) As Boolean
        'convert bounds into a screen space and test
        Using MX As New Matrix
            MX.Translate(table.X, table.Y)
            ' Prepend makes the scale apply before the translation, so a point maps to point*scale
            ' + (X, Y); bounds (10,10,50,20) at scale 2 with the table at (100,0) become
            ' (120,20,100,40).
            MX.Scale(CSng(table.Scale), CSng(table.Scale), MatrixOrder.Prepend)
            Using GP As New GraphicsPath
                GP.AddRectangle(Me.Bounds)
                GP.Transform(MX)
                If GP.IsVisible(pt) Then Return True
            End Using
        End Using
        Return False
    End Function

    Function GetCellWidthUnWrapped(g As Graphics, scale As Single) As Single
        ' Measuring with the scaled TextFont and dividing by scale gives the width in unscaled
        ' units; a 60-pixel measurement at scale 2 becomes 30.
        Dim sz = g.MeasureString(Text, TextFont).Width / scale
        ' Adds a fixed 6 of margin and rounds to a whole number with CInt, e.g. 30.4 gives 36.
        Return CInt(sz + 6)
    End Function

    Function GetCellHeight(g As Graphics, Width As Single, cellIndex As Integer, row As TableRow, tbl As TableGraphic, IgnoreRowSpan As Boolean, Scale As Single) As Single
        'This function assumes that all rows have been made visible/not hidden before drawing
        Dim Height As Single = m_vPadding * 2
        ' Snap is the height of the rows the cell spans; it stays 2 when there is no span to sum,
        ' which makes 2 the minimum result.
        Dim Snap As Single = 2
        Dim iRowSpan As Boolean 'increase in height related to adjacent rows
        'let's check for the need to add height to the incoming parameter rowheight based on the item being part of a row span.
        'If the row index has passed the value of the row span of this cell then don't add more height that has previously been applied
        'Note do not radd in row height for hidden cells.

        If RowSpan > 1 And Not IgnoreRowSpan And Not (m_Hidden Or m_Hidden2) Then
            ' rc counts the rows already summed, starting at 1 so the loop stops after RowSpan
            ' rows.
            Dim rc As Integer = 1
            For i As Integer = 0 To tbl.Rows.Count - 1
                ' With RowSpan 3 and row heights 20, 15 and 25, the loop finds the cell's row
                ' (Snap 20, rc 2), adds 15 (rc 3) and 25 (rc 4), then exits, giving Snap 60; near
                ' the table's end fewer rows are summed.
                If iRowSpan AndAlso rc > RowSpan Then Exit For
                If iRowSpan Then
                    Snap += tbl.Rows(i).FindRowHeightNoSpan()
                    rc += 1 'Let's increment the incoming row index by 1
                ElseIf tbl.Rows(i) Is row Then 'To preserve quality the row span packets are drawn from within the parent row of the cell not the actual row the span resides on
                    ' The cell's row is found by reference, so if the row is not in tbl.Rows, Snap
                    ' stays 2.
                    Snap = tbl.Rows(i).FindRowHeightNoSpan()
                    rc += 1 'Let's increment the incoming row index by 1
                    iRowSpan = True
                End If
            Next
        End If

        Dim columnCount As Integer
        ' A Nothing text compares equal to an empty string here, so it falls through to the other
        ' content kinds.
        If m_Text <> "" Then
            'Calculate the column width
            Dim sc_TextBounds As Single = tbl.Columns(cellIndex).ColumnWidth
            If ColumnSpan > 1 Then
                ' Adds the widths of the following cells whose columns are visible until
                ' ColumnSpan columns are covered; invisible columns are skipped and do not count
                ' toward the span.
                For sc As Integer = cellIndex + 1 To row.Cells.Length - 1
                    If tbl.Columns(sc).Visible Then
                        sc_TextBounds += row.Cells(sc).Bounds.Width
                        ' Hiding the covered cells here is what makes Draw return 0 for them, so
                        ' this method must run before they are drawn.
                        row.Cells(sc).Hidden = True
                        columnCount += 1
                        If columnCount + 1 = ColumnSpan Then Exit For
                    End If
                Next
            End If

            'Update the cell textheight and text width
            If m_Orientation = Enums.CellTextOrientations.Horizontal Then
                ' Text is wrapped to the spanned width less both horizontal paddings, and the
                ' result uses the unscaled m_TextFont.
                Dim t_Height As Single = tbl.DrawData.CollectionText.GetTextHeight(m_Text, g, m_TextFont, sc_TextBounds - (m_hPadding * 2), m_Bounds.Height)
                Height += t_Height
                Height += m_vPadding + 1
            Else
                ' For rotated text the measured width becomes its vertical extent, so it is added
                ' to the height.
                Dim sz = g.MeasureString(m_Text, m_TextFont, CInt(sc_TextBounds - (m_hPadding * 2)))
                Height += sz.Width
                Height += m_hPadding + 1
            End If
        ElseIf Not IsNothing(DrawData) Then
            ' Returns early, so the DrawData height is never capped by Snap or raised to it; the
            ' constant 18 is subtracted as it stands.
            Height = DrawData.GeometryBounds.Height * DrawData.ViewSystem3D.ScaleFactor + m_hPadding
            Return Height - 18
        ElseIf Not IsNothing(GraphicObject) Then
            ' Also returns early and skips the Snap adjustment; the padding added here is
            ' horizontal padding doubled.
            Height = GraphicObject.Height + (m_hPadding * 2)
            Return Height
        ElseIf Not IsNothing(m_Image) Then
            Dim ImgSz As RectangleF = m_Image.GetBounds(GraphicsUnit.Pixel)
            ' An image wider than the given width is scaled down by the ratio: 200x100 (ratio 2)
            ' into width 100 gives 50 plus vertical padding, e.g. 54 with padding 2.
            If ImgSz.Width > Width Then
                ImgSz.Width = Width
                Height = ImgSz.Width / m_Ratio + (m_vPadding * 2)
            Else
                Height = ImgSz.Height + (m_vPadding * 2)
            End If
        Else
            ' With no content, the height is one font line spacing plus padding and a fixed 4.
            Height = m_TextFont.GetHeight() + (m_vPadding * 2) + 4
        End If

        ' A spanning cell is capped at the total height of its spanned rows; with IgnoreRowSpan
        ' set or the cell hidden, Snap is still 2, so such a cell reports 2 whenever its content
        ' is taller.
        If Height > Snap AndAlso RowSpan > 1 Then
            Return Snap 'Limit the row height to the rowSnap Value
        Else
            ' A cell that is not spanning never reports less than Snap, which for it is 2.
            If Snap > Height Then Height = Snap 'Makesure the row height is at least equal to the Rowsnap value
            Return Height
        End If

    End Function

    ''' <summary>Adds the cell's border and content to the table's draw data and returns the cell height</summary>
    Public Function Draw(ByVal g As Graphics, Column As TableColumn, BorderStyle As Enums.CellBorderStyles, BorderColor As Color, _
                                 ByVal RowVisible As Boolean, ByVal Zoom As Single, tbl As TableGraphic) As Single

        ' Set before the hidden check so that even a hidden cell's TextFont follows the table's
        ' current scale.
        m_Scale = CSng(tbl.Scale)
        ' Covered cells add nothing and report zero height.
        If m_Hidden Or m_Hidden2 Then Return 0

        Dim cellBounds As Rectangle = Bounds

        'draws the alternate color to the cell first
        If tbl.DrawData.ColorIsEqual(FillColor, Color.White) Then
            ' White is treated as no fill, so only the outline is added; the outline uses the
            ' table's inner border color.
            tbl.DrawData.CollectionPolygon.AddRectangle(cellBounds, tbl.InnerBorderColor, 1, Enums.FillStyles.None, Nothing, 255, -1)
        Else
            tbl.DrawData.CollectionPolygon.AddRectangle(cellBounds, tbl.InnerBorderColor, 1, Enums.FillStyles.Fill, m_FillColor, 255, -1)
        End If
        If Not String.IsNullOrEmpty(m_Text) Then
            ' Insets the text by the padding on every side.
            Dim r As New Rectangle(cellBounds.X + m_hPadding, cellBounds.Y + m_vPadding, cellBounds.Width - (m_hPadding * 2), cellBounds.Height - (m_vPadding * 2))
            If m_Orientation = Enums.CellTextOrientations.Horizontal Then
                tbl.DrawData.CollectionText.AddPlainText(m_Text, r, m_TextFont, m_TextColor, TextAlign, TextVerticalAlign, 0, 0, g)
            ElseIf m_Orientation = Enums.CellTextOrientations.Vertical Then
                ' Rotated text starts at the cell's own corner without the inset and is drawn at
                ' 270 degrees; orientations other than Horizontal and Vertical add no text.
                Dim rt As New Rectangle(Bounds.X, Bounds.Y, cellBounds.Width - m_hPadding, cellBounds.Height - m_vPadding)
                tbl.DrawData.CollectionText.AddPlainText(m_Text, rt, m_TextFont, m_TextColor, TextAlign, TextVerticalAlign, 270, 0, g)
            End If
        ElseIf Not IsNothing(m_Image) Then
            Dim ImgSz As RectangleF = m_Image.GetBounds(GraphicsUnit.Pixel)
            ' Fit to width first: a 200x100 image in a 100x40 cell with horizontal padding 1
            ' becomes 96x48; the height check then makes it 36x72, centered at X + 14.
            If ImgSz.Width >= cellBounds.Width Then
                ImgSz.Width = cellBounds.Width - (m_hPadding * 2) - 2
                ImgSz.Height = ImgSz.Width / m_Ratio
            End If
            ' The height limit also uses the horizontal padding, and the ratio keeps the shrunk
            ' image's aspect.
            If ImgSz.Height > Bounds.Height Then
                ImgSz.Height = cellBounds.Height - (m_hPadding * 2) - 2
                ImgSz.Width = ImgSz.Height * m_Ratio
            End If
            ' Images are always centered horizontally; only the vertical position follows
            ' TextVerticalAlign, with any value other than Near or Far centering.
            ImgSz.X = cellBounds.X + (cellBounds.Width - ImgSz.Width) / 2
            If TextVerticalAlign = Enums.VerticalAlignments.Near Then
                ImgSz.Y = cellBounds.Y + m_vPadding
            ElseIf TextVerticalAlign = Enums.VerticalAlignments.Far Then
                ImgSz.Y = cellBounds.Y + cellBounds.Height - (ImgSz.Height + m_vPadding)
            Else
                ImgSz.Y = cellBounds.Y + (cellBounds.Height - ImgSz.Height) / 2
            End If
            tbl.DrawData.CollectionImage.AddImage(m_Image, ImgSz, 0)
        ElseIf IsNothing(DrawData) AndAlso Not IsNothing(GraphicObject) Then
            ' Only the width is fitted to the cell; the object's own height is kept.
            GraphicObject.SetSize(New Size(cellBounds.Width - m_hPadding * 2 + 1, CInt(GraphicObject.Height)), True)
            GraphicObject.SetPosition(New Point(cellBounds.X + m_hPadding, cellBounds.Y + m_vPadding), True)
            ' A GraphicObject is drawn straight to g rather than added to the table's DrawData,
            ' and a cell whose content is DrawData adds nothing here besides its border.
            GraphicObject.Draw(g)
        End If
        ' Returns the stored bounds height, not a measured one, so GetCellHeight must have sized
        ' Bounds beforehand.
        Return (cellBounds.Height)
    End Function

#End Region

End Class
End Namespace
