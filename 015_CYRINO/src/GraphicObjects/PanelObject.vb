' Implements a container object that stacks its child graphic objects vertically inside a
' bordered, filled rectangle. Each child is placed one padding below the previous one and widened
' to the panel width minus padding on both sides. ReCalcLayout does the stacking and, in stretch
' mode, resizes the last child to fill the panel. GetPanelHeight computes the height the stack
' needs. Drawing and printing share one path, with a flag choosing how the children render.
' ToXMLNode and FromXMLNode save and restore the panel's settings along with its children.
Imports System.ComponentModel
Imports CYRINO.GraphicObjects.Enums.UOMs
Imports CYRINO.GraphicObjects.Enums.FillStyles
Imports CYRINO.GraphicObjects.Enums.ShapeTypes
Imports CYRINO.GraphicObjects.Utility
Imports System.Xml

Namespace GraphicObjects
Partial Public Class PanelObject
    Inherits CYRINO.GraphicObjects.BaseContainer
    Implements IGraphicObject

    ''' <summary>
    ''' Lower bound on computed heights; only its Height is used.
    ''' </summary>
    Private m_MinSize As Size = New Size(16, 16)
    Private m_SizeMode As SizeModes = SizeModes.Auto
    ''' <summary>
    ''' Gap in pixels between the border and children and between consecutive children.
    ''' </summary>
    Private m_pad As Integer = 5

    Public Sub New(ByVal ds As CYRINO.DesignSurface.DesignSurface)
        ' Only this overload creates the child collection; the parameterless one relies on
        ' FromXMLNode to assign one when the XML contains an objects element.
        ObjectCollection = New GraphicObjectCollection(ds, Me)
        Id = CreateNewId()
        Height = 150
        Width = 150
        SetPosition(New Point(10, 10))
        BorderColor = Color.Black
    End Sub

    Public Sub New()
        Id = CreateNewId()
        Height = 150
        Width = 150
        SetPosition(New Point(10, 10))
        BorderColor = Color.Black
    End Sub

    Public Overrides ReadOnly Property IconImage As System.Drawing.Image Implements IGraphicObject.IconImage
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property HasEditor As Boolean Implements IGraphicObject.HasEditor
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String Implements IGraphicObject.Name
        Get
            Return "Panel Container"
        End Get
    End Property

    <DescriptionAttribute("Determines how items will be resized."), DisplayName("Size Mode"), CategoryAttribute("Position"), BrowsableAttribute(True), ReadOnlyAttribute(False), BindableAttribute(False), DefaultValueAttribute("True"), DesignOnlyAttribute(False)>
    Public Property SizeMode As SizeModes
        Get
            Return m_SizeMode
        End Get
        Set(ByVal value As SizeModes)
            m_SizeMode = value
        End Set
    End Property
    <DescriptionAttribute("Padding around each block section"), DisplayName("Item Padding"), CategoryAttribute("Appearance"), BrowsableAttribute(True), ReadOnlyAttribute(False), BindableAttribute(False), DefaultValueAttribute("True"), DesignOnlyAttribute(False)>
    Public Property ItemPadding As Integer
        Get
            Return m_pad
        End Get
        Set(ByVal value As Integer)
            m_pad = value
        End Set
    End Property
    Public Overrides Function ShowEditor() As System.Windows.Forms.DialogResult Implements IGraphicObject.ShowEditor
        Return System.Windows.Forms.DialogResult.None
    End Function

    Public Overrides Sub Print(ByVal g As System.Drawing.Graphics)
        ' The flag makes Draw send children to PrintObjects instead of DrawObjects, and setting
        ' m_Invalidated forces the children to be invalidated before they render.
        isPrinting = True
        m_Invalidated = True
        Draw(g)
        isPrinting = False
    End Sub
    Public Overrides Sub SetSize(ByVal Value As System.Drawing.Size, ByVal IgnoreSnap As Boolean)
        ' With IgnoreSnap the fields are written directly; otherwise the single-argument SetSize
        ' overload applies its own handling.
        If IgnoreSnap Then
            m_Width = Value.Width : m_Height = Value.Height
        Else
            SetSize(Value)
        End If

        ' Each child keeps its height but its width follows the panel, e.g. width 150 with padding
        ' 5 gives children 140 wide.
        For i = 0 To ObjectCollection.Count - 1
            Dim go = ObjectCollection.Item(i)
            go.SetSize(New Point(Me.Width - (MyClass.ItemPadding * 2), go.Height), True)

        Next

    End Sub
    Public Overrides Sub Draw(ByVal g As System.Drawing.Graphics)

        DrawData.Clear()

        ' The border is built in local coordinates from the origin and offset to the panel's X, Y
        ' when drawn.
        Dim br As New Rectangle(0, 0, m_Width, m_Height)


        DrawData.CollectionPolygon.AddRectangle(br, m_BorderColor, m_BorderStyle, m_FillStyle, m_fillColor, m_Opacity, -1)
        If m_Invalidated Then Me.ObjectCollection.InvalidateObjects()
        DrawData.Draw(g, X, Y, False, False, 1.0F, False, False, Nothing, False, Nothing)

        If isPrinting Then
            Me.ObjectCollection.PrintObjects(g, 1.0F)
        Else
            Me.ObjectCollection.DrawObjects(g)
        End If

    End Sub
    Public Overrides Sub CreateGripperSet()
        ' The grippers are cleared and no new ones are added.
        GripperItems.Clear()

    End Sub

    ''' <summary>
    ''' Adds each child's height plus one padding, then one more padding. The minimum is applied
    ''' unless there is exactly one child, and a final padding is added. With padding 5 and children
    ''' of 20 and 30: 25 + 35 + 5 = 65, then 70. With no children: 5 is raised to 16, then becomes
    ''' 21. The Width argument is not used.
    ''' </summary>
    Public Function GetPanelHeight(ByVal Width As Single) As Single
        Dim Height As Single = 0.0

        Dim oe As GraphicObjectCollection.GraphicObjectEnumerator = Me.ObjectCollection.GetEnumerator
        While oe.MoveNext
            Dim go As CYRINO.GraphicObjects.GraphicObject = oe.Current()
            Height += (go.Height + MyClass.ItemPadding)

        End While
        Height += MyClass.ItemPadding
        If Me.ObjectCollection.Count <> 1 Then
            If Height < m_MinSize.Height Then Height = m_MinSize.Height
        End If
        Height += MyClass.ItemPadding
        Return Height
    End Function
    ''' <summary>
    ''' Places children top to bottom: with padding 5, a panel at (10,10) and children 20 and 30
    ''' high, they land at (15,15) and (15,40), and the running offset ends at 55. Each child is
    ''' then locked.
    ''' </summary>
    Public Function ReCalcLayout(ByVal Width As Single) As Single
        Dim Height As Single = 0.0
        Dim Y As Single
        Dim lastChild As GraphicObject = Nothing
        Dim oe As GraphicObjectCollection.GraphicObjectEnumerator = Me.ObjectCollection.GetEnumerator
        While oe.MoveNext
            Dim go As CYRINO.GraphicObjects.GraphicObject = oe.Current()
            lastChild = go
            go.SetPosition(New Point(MyClass.X + MyClass.ItemPadding, Y + MyClass.Y + MyClass.ItemPadding), True)
            go.SetSize(New Point(Width - (MyClass.ItemPadding * 2), go.Height), True)
            Y += (MyClass.ItemPadding + go.Height)
            go.Locked = True
        End While

        ' Stacked height plus top and bottom padding, 65 in the example above.
        Dim containerHeight = Y + (MyClass.ItemPadding * 2)
        If Me.SizeMode = SizeModes.Stretch Then
            ' Stretch applies whenever the stacked height differs from the panel height. A single
            ' child is set to the panel height minus both paddings. Otherwise the last child
            ' absorbs the difference, e.g. panel 100 and stack 65 grow the last child by 35.
            If containerHeight < Me.Height OrElse containerHeight > Me.Height Then
                Dim ih = Me.Height - containerHeight
                If Not (IsNothing(lastChild)) Then
                    If (Me.ObjectCollection.Count = 1) Then
                        lastChild.SetSize(New Point(lastChild.Width, Me.Height - (MyClass.ItemPadding * 2)), True)
                    Else
                        lastChild.SetSize(New Point(lastChild.Width, lastChild.Height + ih), True)
                    End If

                End If
            End If
        End If
        If Height < m_MinSize.Height Then Height = m_MinSize.Height
        Return Height
    End Function

    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As CYRINO.GraphicObjects.Utility.FromXMLUtility) Implements IGraphicObject.FromXMLNode
        Me.FieldName = xmlNode.Attributes("fieldname").Value


        Me.Id = xU.GetInteger(xmlNode.Attributes("id").Value)
        ' A stored id of 0, which ToXMLNode writes in non-zero save modes, gets a fresh id here.
        If Me.Id = 0 Then Me.Id = Me.CreateNewId

        Me.Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)
        Me.SizeMode = xU.GetInteger(xU.GetElementValue("sizemode", xmlNode))
        Me.SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))
        Me.SetSize(xU.GetSize(xU.GetElementValue("size", xmlNode)))
        Me.ItemPadding = xU.GetInteger(xU.GetElementValue("itempadding", xmlNode))
        Me.BorderStyle = xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode))
        Me.BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))

        Me.Opacity = xU.GetInteger(xU.GetElementValue("opacity", xmlNode))
        Try
            ' A fill style value that fails to convert falls back to no fill instead of aborting
            ' the load.
            Me.FillStyle = xU.GetInteger(xU.GetElementValue("fillstyle", xmlNode))
        Catch ex As Exception
            Me.FillStyle = Enums.FillStyles.None
        End Try

        Me.FillColor = xU.GetRGB(xU.GetElementValue("fillcolor", xmlNode))
        Dim xnode As System.Xml.XmlElement = xU.GetNodeFromName("objects", xmlNode, -1)
        If Not IsNothing(xnode) Then
            ' The loaded children replace any existing collection.
            Me.ObjectCollection = New GraphicObjectCollection(Me.DesignSurface, Me)
            For Each n As XmlElement In xnode
                Try
                    ' The child type comes from the element name. Container and surface are set
                    ' before the child reads its own XML. A child that throws anywhere is skipped
                    ' and the rest still load.
                    Dim go As GraphicObject = Me.ObjectCollection.CreateObjectFromName(n.Name)
                    go.ContainerObject = Me
                    go.DesignSurface = Me.DesignSurface
                    go.FromXMLNode(n, xU)
                    Me.ObjectCollection.Add(go)
                Catch ex As Exception
                End Try
            Next
        End If
    End Sub

    Public Overrides Function ToXMLNode(ByVal xmlDocument As XmlDocument, ByVal xU As ToXMLUtility, ByVal Mode As Enums.XMLSaveModes) As XmlNode Implements IGraphicObject.ToXMLNode
        ' The element name is the lower-cased type name, matching the names child elements are
        ' created from on load.
        Dim xe As XmlElement = xmlDocument.CreateElement(Me.TypeName.ToLower)

        xU.AddAttribute(xe, "fieldname", Me.FieldName)

        Dim cId = CType(Me.Id, Integer)
        ' Any mode other than 0 stores id 0, so reloading assigns new ids.
        If Mode <> 0 Then cId = 0
        xU.AddAttribute(xe, "id", cId)
        xU.AddAttribute(xe, "lock", xU.FromBoolean(Me.Locked))

        xU.AddChildNode(xe, "location", xU.FromPoint(Me.GetPosition))
        xU.AddChildNode(xe, "size", xU.FromSize(Me.GetSize))
        xU.AddChildNode(xe, "sizemode", Int(Me.SizeMode))
        xU.AddChildNode(xe, "itempadding", Int(Me.ItemPadding))
        xU.AddChildNode(xe, "borderstyle", Me.BorderStyle)
        xU.AddChildNode(xe, "bordercolor", xU.FromRGBColor(Me.BorderColor))

        xU.AddChildNode(xe, "opacity", Me.Opacity)
        xU.AddChildNode(xe, "fillstyle", Me.FillStyle)
        xU.AddChildNode(xe, "fillcolor", xU.FromRGBColor(Me.FillColor))

        ' Children are written with the same mode, so their ids follow the same rule.
        If Not IsNothing(Me.ObjectCollection) Then
            Dim objectsNode As XmlElement = xmlDocument.CreateElement("objects")
            Dim oe As GraphicObjectCollection.GraphicObjectEnumerator = Me.ObjectCollection.GetEnumerator
            While oe.MoveNext
                Dim go As GraphicObject = oe.Current()
                objectsNode.AppendChild(go.ToXMLNode(xmlDocument, xU, Mode))
            End While
            xe.AppendChild(objectsNode)
        End If
        Return xe
    End Function
End Class
End Namespace
