' Holds one table column's header settings and layout, queues its header cell into the owning
' table's draw lists, and tests whether a point lands on that cell. The collection's DrawHeaders
' sets Bounds, and in group mode GroupBounds, before it calls Draw. Both hit tests read those
' rectangles back, so they answer for the last drawn layout. The rectangles are in the table's own
' coordinates, and the hit tests map them through the table's position and scale before testing a
' point.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports CYRINO.DesignSurface.Drawing

Namespace GraphicObjects
    ''' <summary>
    ''' Marked Serializable, so every field, including the Bounds and GroupBounds left by the last
    ''' layout, travels with a serialized table.
    ''' </summary>
    <Serializable()> Public Class TableColumn
        'Class_Params--------------------------------------------------------------
        Protected m_ColumnKey As String
        ''' <summary>
        ''' Width in unscaled table units. DrawHeaders adds it to RowLeft to place the next visible
        ''' column and sums it into group runs.
        ''' </summary>
        Protected m_ColumnWidth As Single = 50
        ''' <summary>
        ''' Header text that GetHeaderHeight wraps to the column width, so longer text makes the
        ''' whole header row taller, not just this cell.
        ''' </summary>
        Protected m_HeaderText As String = "0"
        Protected m_TextOrientation As Enums.TextOrientations
        Protected m_TextAlign As Enums.TextAlignments = Enums.TextAlignments.Left
        ''' <summary>
        ''' Header text uses this value: DrawHeaders passes HeaderAlign to Draw, not m_TextAlign.
        ''' </summary>
        Protected m_HeaderAlign As Enums.TextAlignments = Enums.TextAlignments.Left
        Protected m_VerticalAlign As Enums.VerticalAlignments = Enums.VerticalAlignments.Center
        ''' <summary>
        ''' Adjacent visible columns with the same non-empty name form one group run under a shared
        ''' label. A name that is Nothing or "" leaves the column ungrouped, because VB string
        ''' equality treats the two alike.
        ''' </summary>
        Protected m_GroupName As String
        ''' <summary>
        ''' DrawHeaders resets this to an empty rectangle on every column before a grouped draw,
        ''' then sets it only on the last column of each run, so HitTest_GroupOnly can match only
        ''' that column.
        ''' </summary>
        Protected m_GroupBounds As Rectangle
        Protected m_DefForeColor As Color = Color.Black
        Protected m_Visible As Boolean = True
        ''' <summary>
        ''' Header cell rectangle from the last DrawHeaders call. Invisible columns are skipped
        ''' there and keep whatever value they had.
        ''' </summary>
        Protected m_Bounds As Rectangle
        Protected m_DataBound As Boolean
        Protected m_ReadOnly As Boolean
        Protected m_ReadOnlyFromSystem As Boolean

        'Class_Properties-----------------------------------------------------
        <Category("Content"), Browsable(True), [ReadOnly](True),
        Bindable(False), DefaultValue("True"), DesignOnly(False),
        Description("Column text can be modified.")> Public Property [ReadOnly]() As Boolean
            Get
                Return m_ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                m_ReadOnly = Value
            End Set
        End Property
        <Category("Content"), Browsable(False), [ReadOnly](True),
        Bindable(False), DefaultValue("True"), DesignOnly(False),
        Description("Column text can be modified.")> Public Property ReadOnlyFromSystem() As Boolean
            Get
                Return m_ReadOnlyFromSystem
            End Get
            Set(ByVal Value As Boolean)
                m_ReadOnlyFromSystem = Value
            End Set
        End Property
        <Category("Content"), Browsable(True), [ReadOnly](True),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Data is refreshed from a dataset.")> Public Property DataBound() As Boolean
            Get
                Return m_DataBound
            End Get
            Set(ByVal Value As Boolean)
                m_DataBound = Value
            End Set
        End Property
        <Category("Position"), Browsable(False), [ReadOnly](False),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("")> Public Property Bounds() As Rectangle
            Get
                Return m_Bounds
            End Get
            Set(ByVal Value As Rectangle)
                m_Bounds = Value
            End Set
        End Property
        <Category("Position"), Browsable(False), [ReadOnly](True),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("")> Public Property GroupBounds() As Rectangle
            Get
                Return m_GroupBounds
            End Get
            Set(ByVal Value As Rectangle)
                m_GroupBounds = Value
            End Set
        End Property
        <Category("Content"), Browsable(True), [ReadOnly](False),
        Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Associated group name.")> Public Property GroupName() As String
            Get
                Return m_GroupName
            End Get
            Set(ByVal value As String)
                m_GroupName = value
            End Set
        End Property
        <Category("Content"), Browsable(False), [ReadOnly](False),
        Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Associated group name.")> Public Property ColumnKey() As String
            Get
                Return m_ColumnKey
            End Get
            Set(ByVal Value As String)
                m_ColumnKey = Value
            End Set
        End Property

        <Category("Position"), Browsable(True), [ReadOnly](False),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Cell text can be modified.")> Public Property ColumnWidth() As Single
            Get
                Return m_ColumnWidth
            End Get
            Set(ByVal Value As Single)
                m_ColumnWidth = Value
            End Set
        End Property
        <Category("Content"), Browsable(False), [ReadOnly](False),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Column Text")> Public Property HeaderText() As String
            Get
                Return m_HeaderText
            End Get
            Set(ByVal Value As String)
                m_HeaderText = Value
            End Set
        End Property
        <Category("Content"), Browsable(True), [ReadOnly](False),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Is column visible.")> Public Property Visible() As Boolean
            Get
                Return m_Visible
            End Get
            Set(ByVal Value As Boolean)
                m_Visible = Value
            End Set
        End Property
        <Category("Apperance"), Browsable(True), [ReadOnly](False),
         Bindable(False), DefaultValue("True"), DesignOnly(False),
         Description("Header alignment")> Public Property HeaderAlign() As Enums.TextAlignments
            Get
                Return m_HeaderAlign
            End Get
            Set(ByVal Value As Enums.TextAlignments)
                m_HeaderAlign = Value
            End Set
        End Property

        ''' <summary>
        ''' Keeps the field initializers: width 50, header "0", and left-aligned text and header.
        ''' </summary>
        Sub New()
            'sets defaults
        End Sub
        ''' <summary>
        ''' Sets the text alignment but leaves HeaderAlign at Left. The four-argument overload sets
        ''' both.
        ''' </summary>
        Sub New(ByVal MyText As String, ByVal MyWidth As Single, ByVal MyTextAlign As Enums.TextAlignments)
            m_HeaderText = MyText
            m_ColumnWidth = MyWidth
            m_TextAlign = MyTextAlign
        End Sub
        Sub New(ByVal MyText As String, ByVal MyWidth As Single, ByVal MyTextAlign As Enums.TextAlignments, ByVal MyHeaderAlign As Enums.TextAlignments)
            m_HeaderText = MyText
            m_ColumnWidth = MyWidth
            m_TextAlign = MyTextAlign
            m_HeaderAlign = MyHeaderAlign
        End Sub

        'Class_Methods-------------------------------------------------------
        Public Enum TextOrientations
            Horizontal = 0
            Vertical = 1
        End Enum

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy. The Rectangle, Color and enum fields are value
        ''' types and are copied outright, and the strings are immutable, so changing the clone does
        ''' not affect the original.
        ''' </summary>
        Public Overridable Function Clone() As Object
            Return Me.MemberwiseClone
        End Function
        ''' <summary>
        ''' Queues the cell rather than painting it: the rectangle and text go into tbl.DrawData's
        ''' polygon and text collections, and g is only passed on to the text entry. The border
        ''' always uses tbl.InnerBorderColor at width 1.
        ''' </summary>
        Public Function Draw(ByVal g As Graphics, ByVal Rect As Rectangle, ByVal Font As Font, ByVal Align As Enums.TextAlignments, ByVal TextColor As Color, _
              ByVal BorderStyle As Enums.CellBorderStyles, ByVal BorderColor As Color, ByVal FillColor As Color, tbl As TableGraphic) As Single

            ' A fill that ColorIsEqual matches to white counts as no fill, so only the outline is
            ' added. Any other colour is added filled.
            If tbl.DrawData.ColorIsEqual(FillColor, Color.White) Then
                tbl.DrawData.CollectionPolygon.AddRectangle(Rect, tbl.InnerBorderColor, 1, Enums.FillStyles.None, Nothing, 255, -1)
            Else
                tbl.DrawData.CollectionPolygon.AddRectangle(Rect, tbl.InnerBorderColor, 1, Enums.FillStyles.Fill, FillColor, 255, -1)
            End If
            ' Insets the text by HeaderPadding at the left and top but subtracts it from the size
            ' only once, so the right and bottom edges stay on the cell's edges. For example, Rect
            ' (0,0,100,20) with padding 2 gives (2,2,98,18).
            Dim RectText As New Rectangle(Rect.X + tbl.HeaderPadding, Rect.Y + tbl.HeaderPadding, Rect.Width - tbl.HeaderPadding, Rect.Height - tbl.HeaderPadding)
            tbl.DrawData.CollectionText.AddPlainText(Me.HeaderText, RectText, Font, TextColor, Align, Enums.VerticalAlignments.Center, 0, 0, g)
            ' DrawHeaders ignores this return value and advances by its own CellHeight.
            Return Rect.Height

        End Function

        ''' <summary>
        ''' Translate followed by a prepended Scale means a local point p is scaled first and then
        ''' offset, giving p*Scale+(X,Y). For example, Bounds (10,0,50,20) at scale 2 on a table at
        ''' (100,100) becomes (120,100)-(220,140), and pt is tested in that space.
        ''' </summary>
        Public Overridable Function HitTest(ByVal pt As Point, ByVal table As TableGraphic, ByVal Zoom As Single) As Boolean
            Dim MyMatrix As New Matrix
            MyMatrix.Translate(table.X, table.Y)
            MyMatrix.Scale(CType(table.Scale, Single), CType(table.Scale, Single), MatrixOrder.Prepend)
            Dim MyGraphicsPath As New GraphicsPath
            MyGraphicsPath.AddRectangle(Me.Bounds)
            MyGraphicsPath.Transform(MyMatrix)
            MyMatrix.Dispose()
            Dim result As Boolean
            If MyGraphicsPath.IsVisible(pt) Then
                result = True
            Else
                result = False
            End If
            MyGraphicsPath.Dispose()
            Return result
        End Function
        ''' <summary>
        ''' Uses the same mapping as HitTest but tests GroupBounds. A column still holding the empty
        ''' rectangle has no area, so the point test fails for it.
        ''' </summary>
        Public Overridable Function HitTest_GroupOnly(ByVal pt As Point, ByVal table As TableGraphic, ByVal Zoom As Single) As Boolean
            Dim MyMatrix As New Matrix
            MyMatrix.Translate(table.X, table.Y)
            MyMatrix.Scale(CType(table.Scale, Single), CType(table.Scale, Single), MatrixOrder.Prepend)
            Dim MyGraphicsPath As New GraphicsPath
            MyGraphicsPath.AddRectangle(Me.GroupBounds)
            MyGraphicsPath.Transform(MyMatrix)
            MyMatrix.Dispose()
            Dim result As Boolean
            If MyGraphicsPath.IsVisible(pt) Then
                result = True
            Else
                result = False
            End If
            MyGraphicsPath.Dispose()
            Return result
        End Function

    End Class
End Namespace
