' A callout made of a line with a marker at its start point and a filled caption box with text at
' its end point. Draw works in coordinates relative to the top-left corner of the two endpoints.
' It sizes the caption box from the measured text, capped at TextRectMaxWidth, and queues the
' line, box, text and marker in DrawData. Finally it shifts m_CaptionRectangle into surface
' coordinates. HitTest and DrawSelection read that rectangle, so they reflect the most recent
' Draw. Setting IsSelected builds a new LineCalloutEditor and asks the design surface to
' invalidate. FromXMLNode and ToXMLNode use matching element names.
Imports CYRINO.DesignSurface
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.ComponentModel

Namespace GraphicObjects

<Serializable()> Public Class LineCalloutGraphic
    Inherits BaseLine
    Implements IGraphicObject


#Region " Constructors "
    ''' <summary>
    ''' The defaults give a black 1-pixel line, a diamond marker at the start, and the text "1" in a
    ''' light yellow box. The line's bounds are 150 by 150 at (10,10).
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_lineColor = Color.Black
        m_lineWidth = 1
        m_RectH = 8
        m_EndCap1 = Enums.PointStyles.Point
        m_Text = "1"
        m_TextFont = New Font("Verdana", 7, FontStyle.Regular, GraphicsUnit.Point)
        m_TextAlign = Enums.TextAlignments.Center
        m_TextColor = Color.Black
        m_FillColor = Color.FromArgb(255, 255, 192)
        ' Captions wider than this are wrapped at 300 rather than widened.
        TextRectMaxWidth = 300
        Me.Id = CreateNewId()
        Me.Height = 150
        Me.Width = 150
        Me.SetPosition(New Point(10, 10))
        Me.LineCap_Starting = Enums.PointStyles.Diamond
    End Sub
#End Region

#Region " Public properties "
    <System.ComponentModel.Category("Content"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Text to be displayed over the object.")> Public Overridable Property Text() As String
        Get
            Return m_Text
        End Get
        Set(ByVal Value As String)
            m_Text = Value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Object text font.")> Public Overridable Property TextFont() As Font
        Get
            Return m_TextFont
        End Get
        Set(ByVal Value As Font)
            m_TextFont = Value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Text Align"), System.ComponentModel.Description("Text align within the object.")> Public Overridable Property TextAlign() As Enums.TextAlignments
        Get
            Return m_TextAlign
        End Get
        Set(ByVal Value As Enums.TextAlignments)
            m_TextAlign = Value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.DisplayName("Text Color"), System.ComponentModel.Description("Object text color.")> Public Overridable Property TextColor() As Color
        Get
            Return m_TextColor
        End Get
        Set(ByVal Value As Color)
            m_TextColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Object backcolor. Only if the fillstyle is Fill")> Public Overridable Property FillColor() As Color
        Get
            Return m_FillColor
        End Get
        Set(ByVal Value As Color)
            m_FillColor = Value
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Object line thickness(Between 1 and 4).")> Public Overridable Property LineWidth() As Integer
        Get
            Return m_lineWidth
        End Get
        Set(ByVal Value As Integer)
            ' Only the lower bound is checked: zero or a negative value throws, and any positive
            ' value is accepted, including values above 4.
            If Value > 0 Then
                m_lineWidth = Value
            Else
                Throw New ArgumentOutOfRangeException("LineWidth", "Line Width must be > 0")
            End If
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Add shape to starting of line.")> Public Overridable Property LineCap_Starting() As Enums.PointStyles
        Get
            Return m_EndCap1
        End Get
        Set(ByVal Value As Enums.PointStyles)
            m_EndCap1 = Value
        End Set
    End Property


    ''' <summary>
    ''' Browsable False hides this from the property grid, but its value is still written to XML and
    ''' read back from it.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(False), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("If true line will appear dashed.")> Public Overridable Property LineDashes() As Boolean
        Get
            Return m_Dashed
        End Get
        Set(ByVal Value As Boolean)
            m_Dashed = Value
        End Set
    End Property


    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Object line color.")> Public Overridable Property LineColor() As Color
        Get
            Return m_lineColor
        End Get
        Set(ByVal Value As Color)
            m_lineColor = Value
        End Set
    End Property


#End Region

#Region " Public methods "
    ''' <summary>
    ''' The path holds the line and the caption box outline. Testing it with a 20-pixel pen counts a
    ''' point within about 10 pixels of either outline as a hit. A point deep inside a large caption
    ''' box, away from its edges, is not a hit.
    ''' </summary>
    Public Overrides Function HitTest(ByVal pt As System.Drawing.Point) As GraphicObject
        Using myPath As New GraphicsPath(), myMatrix As New Drawing2D.Matrix(), hitPen As New Pen(Color.Black, 20)
        myPath.AddLine(Me.StartPoint, Me.EndPoint)
        myPath.AddRectangle(Me.m_CaptionRectangle)
        myPath.Transform(myMatrix)
        If myPath.IsOutlineVisible(pt, hitPen) Then
            Return Me
        Else
            Return Nothing
        End If
        End Using
    End Function

    ''' <summary>
    ''' The object is returned only when the given rectangle wholly contains the combined bounds of
    ''' the line and the caption box; a partial overlap returns Nothing.
    ''' </summary>
    Public Overrides Function HitTest(ByVal rect As System.Drawing.Rectangle) As GraphicObject
        Using myPath As New GraphicsPath(), myMatrix As New Drawing2D.Matrix()
        myPath.AddLine(Me.StartPoint, Me.EndPoint)
        myPath.AddRectangle(Me.m_CaptionRectangle)
        myPath.Transform(myMatrix)
        Dim myRect As Rectangle = Rectangle.Round(myPath.GetBounds)

        If rect.Contains(myRect) Then
            Return Me
        Else
            Return Nothing
        End If
        End Using
    End Function

    Public Overrides Sub Draw(g As Graphics)
        DrawData.Clear()
        DrawData.SetUpAntiAlias()

        ' orig takes the smaller X and the smaller Y of the two endpoints, each axis chosen
        ' separately. For point1 (50,80) and point2 (20,100), orig is (20,80), pt1 becomes (30,0)
        ' and pt2 becomes (0,20).
        Dim orig As Point = m_point1
        If m_Point2.X < m_point1.X Then
            orig.X = m_Point2.X
        End If
        If m_Point2.Y < m_point1.Y Then
            orig.Y = m_Point2.Y
        End If
        Dim pt1 As New Point
        pt1.X = m_point1.X - orig.X
        pt1.Y = m_point1.Y - orig.Y

        Dim pt2 As New Point
        pt2.X = (m_Point2.X - orig.X)
        pt2.Y = (m_Point2.Y - orig.Y)

        DrawData.CollectionPolyline.AddLine(pt1, pt2, m_lineColor, m_lineWidth, 0)

        ' Empty text is replaced by two spaces so that the measurements below still give a box
        ' with a size.
        Dim et As String = CStr(IIf(m_Text.Length = 0, "  ", m_Text))
        Dim sf As New StringFormat
        sf.Alignment = m_TextAlign
        sf.LineAlignment = StringAlignment.Center

        ' The first measurement has no width limit and gives the text's natural width. That width
        ' is capped at TextRectMaxWidth, and the height is then measured with wrapping at the
        ' capped width. For example, text 420 wide gets a box 300 wide whose height covers the
        ' wrapped lines.
        Dim tw As Single = g.MeasureString(et, m_TextFont, Point.Round(New PointF(Me.X, Me.Y)), sf).Width
        m_CaptionRectangle.Width = CInt(IIf(tw >= TextRectMaxWidth, TextRectMaxWidth, tw))
        m_CaptionRectangle.Height = g.MeasureString(et, m_TextFont, m_CaptionRectangle.Width, sf).Height

        ' The box is kept at least as wide as it is tall, so short text such as "1" gets a square
        ' box.
        If m_CaptionRectangle.Width < m_CaptionRectangle.Height Then
            m_CaptionRectangle.Width = m_CaptionRectangle.Height
        End If

        ' When the line runs to the right, the box starts at pt2. Otherwise the box ends at pt2.
        ' Either way it extends away from the line.
        If pt2.X > pt1.X Then
            m_CaptionRectangle.X = pt2.X
        Else
            m_CaptionRectangle.X = pt2.X - m_CaptionRectangle.Width
        End If

        ' The box is centred vertically on the end point. A height of 14 with pt2.Y at 20 gives a
        ' Y of 13.
        m_CaptionRectangle.Y = pt2.Y - (m_CaptionRectangle.Height / 2)

        DrawData.CollectionPolygon.AddRectangle(m_CaptionRectangle, m_lineColor, m_lineWidth, Enums.FillStyles.Fill, m_FillColor, 255, -1)

        DrawData.CollectionText.AddPlainText(et, m_CaptionRectangle, m_TextFont, m_TextColor, sf.Alignment, sf.LineAlignment, 0, 0, g)

        ' The start marker is drawn at size 8 in the LineCap_Starting style and the line's colour
        ' and width.
        DrawData.CollectionPoint.AddSingle(pt1, m_lineColor, 8, m_EndCap1, m_lineWidth, -1)
        DrawData.Draw(g, Me.X, Me.Y, False, False, 1, False, False, New Rectangle(0, 0, 0, 0), False, Nothing)
        ' m_CaptionAttach keeps the box position in local coordinates, before the shift below.
        m_CaptionAttach.X = m_CaptionRectangle.X
        m_CaptionAttach.Y = m_CaptionRectangle.Y

        ' After the primitives are queued and drawn, the rectangle is moved into surface
        ' coordinates. This is the form that HitTest, DrawSelection and later code expect.
        m_CaptionRectangle.X += Me.X
        m_CaptionRectangle.Y += Me.Y
        sf.Dispose()
    End Sub

    Public Overrides Sub DrawHover(g As Graphics, Scale As Single)
        ' The line is drawn between the stored endpoints, which are surface coordinates, not the
        ' local ones Draw uses. The caption box gets a hover rectangle at the current zoom.
        Dim newPen As Pen = Me.DesignSurface.DrawingHelper.SelectionPen(Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Hovered))
        g.DrawLine(newPen, Me.m_point1, Me.m_Point2)
        Me.DesignSurface.DrawingHelper.DrawSelectionRectangle(g, CaptionRectangle, DesignSurface.Zoom, CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Hovered, 2)
        newPen.Dispose()
    End Sub

    ''' <summary>
    ''' The pen colour depends on state: Focused comes first, then Locked, then plain Selected.
    ''' </summary>
    Public Overrides Sub DrawSelection(g As Graphics, Focused As Boolean, Scale As Single)

        g.SmoothingMode = SmoothingMode.AntiAlias

        Dim clr As Color
        Dim newPen As Pen
        If Focused Then
            clr = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Focused)
            newPen = Me.DesignSurface.DrawingHelper.SelectionPen(clr)
        ElseIf Locked Then
            clr = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Locked)
            newPen = Me.DesignSurface.DrawingHelper.SelectionPen(clr)
        Else
            clr = Me.DesignSurface.DrawingHelper.GetSelectionColor(CYRINO.DesignSurface.Drawing.DrawGDIHelper.colorTypes.Selected)
            newPen = Me.DesignSurface.DrawingHelper.SelectionPen(clr)
        End If

        g.DrawLine(newPen, Me.m_point1, Me.m_Point2)

        g.DrawRectangle(newPen, m_CaptionRectangle)
        newPen.Dispose()

    End Sub

    Public Overrides ReadOnly Property IconImage() As Image Implements IGraphicObject.IconImage
        Get
            Return My.Resources.Construct_Callout
        End Get
    End Property

#End Region

#Region " Public Editor methods "

    Public Overrides ReadOnly Property HasEditor As Boolean Implements IGraphicObject.HasEditor
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Every assignment, whether true or false, sets IsEditing, replaces the editor with a new
    ''' LineCalloutEditor and raises an invalidate event. ShowEditor does not open this editor.
    ''' </summary>
    Public Overrides Property IsSelected() As Boolean
        Get
            Return MyBase.IsSelected
        End Get
        Set(val As Boolean)
            MyBase.IsSelected = val
            IsEditing = True
            Editor = New CYRINO.GraphicObjects.Editors.LineCalloutEditor(Me, Me.DesignSurface)
            Me.DesignSurface.RaiseObjectEditorChanged(New CYRINO.DesignSurface.ObjectEditorChanged(ObjectEditorChanged.StatusTypes.Invalidate, Me, "", False))
        End Set
    End Property

    Public Overrides Function ShowEditor() As DialogResult Implements IGraphicObject.ShowEditor
        Return DialogResult.None
    End Function

    Public Overrides ReadOnly Property Name() As String Implements IGraphicObject.Name
        Get
            Return "Callout Graphic"
        End Get
    End Property

#End Region

#Region " XML methods "
    ''' <summary>
    ''' The "linecap1" element maps to LineCap_Starting. A stored id of 0 is replaced with a new id,
    ''' as in ToXMLNode's non-RoundTrip output.
    ''' </summary>
    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode
        Me.FieldName = xmlNode.Attributes("fieldname").Value
        Id = xU.GetInteger(xmlNode.Attributes("id").Value)
        If Id = 0 Then
            Id = CreateNewId()
        End If
        Me.Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)

        Me.StartPoint = xU.GetPoint(xU.GetElementValue("startpoint", xmlNode))
        Me.EndPoint = xU.GetPoint(xU.GetElementValue("endpoint", xmlNode))
        Me.LineColor = xU.GetRGB(xU.GetElementValue("linecolor", xmlNode))
        Me.LineDashes = xU.GetBoolean(xU.GetElementValue("linedashes", xmlNode))
        ' A stored width of zero or less makes the LineWidth setter throw. The load then stops,
        ' and the fields read after this one are not set.
        Me.LineWidth = xU.GetInteger(xU.GetElementValue("linewidth", xmlNode))

        Me.LineCap_Starting = xU.GetInteger(xU.GetElementValue("linecap1", xmlNode))

        Me.Text = xU.GetElementValue("text", xmlNode)
        Me.TextFont = xU.GetFont(xU.GetElementValue("textfont", xmlNode))
        Me.TextColor = xU.GetRGB(xU.GetElementValue("textcolor", xmlNode))
        Me.TextAlign = xU.GetInteger(xU.GetElementValue("textalign", xmlNode))
        Me.FillColor = xU.GetRGB(xU.GetElementValue("fillcolor", xmlNode))

    End Sub

    Public Overrides Function ToXMLNode(xmlDocument As System.Xml.XmlDocument, xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, Mode As Enums.XMLSaveModes) As System.Xml.XmlNode Implements IGraphicObject.ToXMLNode
        Dim xmlParent As System.Xml.XmlElement = xmlDocument.CreateElement(TypeName.ToLower)

        xU.AddAttribute(xmlParent, "fieldname", Me.FieldName)
        Dim Code As Integer = CInt(Id)
        ' Only RoundTrip mode keeps the real id. Other modes write 0, so FromXMLNode creates a
        ' fresh id when the node is loaded.
        If Mode <> Enums.XMLSaveModes.RoundTrip Then
            Code = 0
        End If
        xU.AddAttribute(xmlParent, "id", CStr(Code))
        xU.AddAttribute(xmlParent, "lock", xU.FromBoolean(Locked))

        xU.AddChildNode(xmlParent, "startpoint", xU.FromPoint(Me.StartPoint))
        xU.AddChildNode(xmlParent, "endpoint", xU.FromPoint(Me.EndPoint))
        xU.AddChildNode(xmlParent, "linecolor", xU.FromRGBColor(Me.LineColor))
        xU.AddChildNode(xmlParent, "linedashes", xU.FromBoolean(Me.LineDashes))
        xU.AddChildNode(xmlParent, "linewidth", CStr(Me.LineWidth))
        xU.AddChildNode(xmlParent, "linecap1", CStr(Me.LineCap_Starting))
        xU.AddChildNode(xmlParent, "text", Me.Text)
        xU.AddChildNode(xmlParent, "textfont", xU.FromFont(Me.TextFont))
        xU.AddChildNode(xmlParent, "textcolor", xU.FromRGBColor(Me.TextColor))
        xU.AddChildNode(xmlParent, "textalign", CStr(Me.TextAlign))
        xU.AddChildNode(xmlParent, "fillcolor", xU.FromRGBColor(Me.FillColor))

        Return xmlParent
    End Function
#End Region

End Class

End Namespace
