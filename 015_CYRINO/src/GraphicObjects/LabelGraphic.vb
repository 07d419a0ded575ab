' A label object for the design surface that lays out its text again on every paint and can save
' itself to XML and load itself back. Draw clears DrawData and may set the height from the
' measured text. It then queues an optional border or fill rectangle and the text, and renders
' them at X,Y. ToXMLNode and FromXMLNode use the same attribute and element names, so a saved node
' reads back field by field. ShowEditor creates its LabelGraphicEditor the first time it is called
' and reuses it afterwards.
Imports CYRINO.DesignSurface
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports System.Drawing

Namespace GraphicObjects

<Serializable()> Public Class LabelGraphic
    Inherits BaseLabel
    Implements IGraphicObject

    ''' <summary>
    ''' The defaults give a 150 by 30 borderless label at (10,10), with a fresh id.
    ''' </summary>
    Public Sub New()
        Id = CreateNewId()
        Height = 30
        Width = 150
        SetPosition(New Point(10, 10))
        Text = "Text Label"
        BorderStyle = Enums.BorderStyles.None
    End Sub

    ''' <summary>
    ''' When this is true, Draw overwrites the height on every paint with the measured text size, so
    ''' a height set by hand does not last.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.ReadOnly(False), System.ComponentModel.Bindable(False), System.ComponentModel.DefaultValue("True"), System.ComponentModel.DesignOnly(False), System.ComponentModel.Description("Allow label to resize based on contents")>
    Public Overrides Property AutoSize As Boolean
        Get
            Return m_AutoSize
        End Get
        Set(value As Boolean)
            m_AutoSize = value
        End Set
    End Property

    Public Overrides Sub Draw(g As Graphics)
        ' DrawData is cleared first so that primitives queued by the previous paint are not drawn
        ' a second time.
        DrawData.Clear()
        Dim rect As New RectangleF(0, 0, Width, Height)
        Dim sf As New StringFormat
        sf.Alignment = m_TextAlign
        sf.LineAlignment = m_VerticalAlign
        ' Only the two vertical orientations set a rotation; any other orientation leaves it at 0.
        Dim rotation As Integer = 0
        If TextOrientation = Enums.TextOrientations.Vertical90 Then
            rotation = 90
        ElseIf TextOrientation = Enums.TextOrientations.Vertical270 Then
            rotation = 270
        End If

        If m_AutoSize Then
            ' Horizontal text (rotation 0) takes its measured height as the new height. Text
            ' turned 90 or 270 degrees runs along the vertical axis, so its measured width becomes
            ' the height instead. In both cases the width is kept and is used as the wrapping
            ' width for the measurement.
            If rotation < 45 Then
                Dim rh As Single = g.MeasureString(Text, TextFont, Width, sf).Height
                SetSize(New Size(Width, rh), True)
            Else
                Dim rw As Single = g.MeasureString(Text, TextFont, Width, sf).Width
                SetSize(New Size(Width, rw), True)
            End If
        End If
        sf.Dispose()

        ' This floor is applied after autosizing and writes the field directly. For example, a
        ' height of 8 becomes 14.
        If m_Height < 10 Then
            m_Height = 14
        End If

        ' The border style's integer value serves as both the inset and, below, the pen width. If
        ' that value were 2, the rectangle would start at (2,2) with a size of Width-2 by
        ' Height-2.
        Me.textRect = New Rectangle(m_BorderStyle, m_BorderStyle, m_Width - m_BorderStyle, m_Height - m_BorderStyle)
        ' With no border, a rectangle with a zero pen width is still queued when a fill is
        ' requested, so the background is painted without an outline.
        If m_BorderStyle <> Enums.BorderStyles.None Then
            DrawData.CollectionPolygon.AddRectangle(textRect, m_BorderColor, CType(m_BorderStyle, Integer), m_FillStyle, m_fillColor, m_Opacity, -1)
        ElseIf m_FillStyle = Enums.FillStyles.Fill Then
            DrawData.CollectionPolygon.AddRectangle(textRect, m_BorderColor, 0, m_FillStyle, m_fillColor, m_Opacity, -1)
        End If
        DrawData.CollectionText.AddPlainText(m_Text, textRect, m_TextFont, m_TextColor, m_TextAlign, m_VerticalAlign, rotation, 0, g)
        ' The rectangles above are in local coordinates starting at (0,0); passing X and Y places
        ' them on the surface.
        DrawData.Draw(g, X, Y, False, False, 1, False, False, New Rectangle(0, 0, 0, 0), False, Nothing)
    End Sub

    Public Overrides ReadOnly Property HasEditor As Boolean Implements IGraphicObject.HasEditor
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Editor.Show is not waited on, so OK is returned at once whatever the user does in the
    ''' editor.
    ''' </summary>
    Public Overrides Function ShowEditor() As DialogResult Implements IGraphicObject.ShowEditor
        Me.IsEditing = True
        If Me.Editor Is Nothing Then
            Me.Editor = New CYRINO.GraphicObjects.Editors.LabelGraphicEditor(Me, Me.DesignSurface)
        End If
        Me.Editor.Show()
        Return DialogResult.OK
    End Function

    Public Overrides ReadOnly Property IconImage() As Image Implements IGraphicObject.IconImage
        Get
            Return My.Resources.Resources.Text
        End Get
    End Property

    Public Overrides ReadOnly Property Name() As String Implements IGraphicObject.Name
        Get
            Return "Label Graphic"
        End Get
    End Property

    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode
        ' The fieldname, id and lock values come from attributes; everything else comes from child
        ' elements. A stored id of 0 is replaced with a newly created id.
        Me.FieldName = xmlNode.Attributes("fieldname").Value
        Id = xU.GetInteger(xmlNode.Attributes("id").Value)
        If Id = 0 Then
            Id = CreateNewId()
        End If
        Me.Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)
        Me.SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))
        Me.SetSize(xU.GetSize(xU.GetElementValue("size", xmlNode)))
        Me.AutoSize = xU.GetBoolean(xU.GetElementValue("autosize", xmlNode))
        Me.TextFont = xU.GetFont(xU.GetElementValue("textfont", xmlNode))
        Me.TextColor = xU.GetRGB(xU.GetElementValue("textcolor", xmlNode))
        Me.TextAlign = xU.GetInteger(xU.GetElementValue("textalign", xmlNode))
        Me.TextVerticalAlign = xU.GetInteger(xU.GetElementValue("textvalign", xmlNode))
        Me.TextOrientation = xU.GetInteger(xU.GetElementValue("textorientation", xmlNode))

        Me.Text = xU.GetElementValue("text", xmlNode)

        Me.BorderStyle = xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode))

        Me.BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))
        Me.Opacity = xU.GetInteger(xU.GetElementValue("opacity", xmlNode))

        ' If reading "fillstyle" throws, the value under "backstyle" is used instead. An error in
        ' that fallback read is not caught.
        Try
            Me.FillStyle = xU.GetInteger(xU.GetElementValue("fillstyle", xmlNode))
        Catch ex As Exception
            Me.FillStyle = xU.GetInteger(xU.GetElementValue("backstyle", xmlNode))
        End Try

        Me.FillColor = xU.GetRGB(xU.GetElementValue("fillcolor", xmlNode))
    End Sub

    Public Overrides Function ToXMLNode(xmlDocument As System.Xml.XmlDocument, xU As CYRINO.GraphicObjects.Utility.ToXMLUtility, Mode As Enums.XMLSaveModes) As System.Xml.XmlNode Implements IGraphicObject.ToXMLNode
        ' The element is named after the lower-cased TypeName.
        Dim xmlParent As System.Xml.XmlElement = xmlDocument.CreateElement(TypeName.ToLower)

        xU.AddAttribute(xmlParent, "fieldname", Me.FieldName)
        Dim Code As Integer = CInt(Id)
        ' Only RoundTrip mode keeps the real id. Other modes write 0, which makes FromXMLNode
        ' assign a new id on load.
        If Mode <> Enums.XMLSaveModes.RoundTrip Then
            Code = 0
        End If
        xU.AddAttribute(xmlParent, "id", CStr(Code))
        xU.AddAttribute(xmlParent, "lock", xU.FromBoolean(Locked))

        xU.AddChildNode(xmlParent, "location", xU.FromPoint(Me.GetPosition))
        xU.AddChildNode(xmlParent, "size", xU.FromSize(Me.GetSize))
        xU.AddChildNode(xmlParent, "autosize", xU.FromBoolean(Me.AutoSize))
        xU.AddChildNode(xmlParent, "textfont", xU.FromFont(Me.TextFont))
        xU.AddChildNode(xmlParent, "textcolor", xU.FromRGBColor(Me.TextColor))
        xU.AddChildNode(xmlParent, "textalign", CStr(Me.TextAlign))
        xU.AddChildNode(xmlParent, "textvalign", CStr(Me.TextVerticalAlign))
        xU.AddChildNode(xmlParent, "textorientation", CStr(Me.TextOrientation))

        xU.AddChildNode(xmlParent, "text", Me.Text)

        xU.AddChildNode(xmlParent, "borderstyle", CStr(Me.BorderStyle))

        xU.AddChildNode(xmlParent, "bordercolor", xU.FromRGBColor(Me.BorderColor))
        xU.AddChildNode(xmlParent, "opacity", CStr(Me.Opacity))
        xU.AddChildNode(xmlParent, "fillstyle", CStr(Me.FillStyle))
        xU.AddChildNode(xmlParent, "fillcolor", xU.FromRGBColor(Me.FillColor))
        Return xmlParent
    End Function

End Class
End Namespace
