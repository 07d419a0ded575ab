Imports CYRINO.GraphicObjects
Imports XMLUtility = CYRINO.GraphicObjects.Utility.FromXMLUtility
Imports ToUtility = CYRINO.GraphicObjects.Utility.ToXMLUtility

Namespace GraphicObjects
''' <summary>
''' An image-backed graphic with a fixed display name, a default 200 by 200 size at (10, 10), and
''' text properties hidden from the property grid, which it loads from and saves to XML. FromXMLNode
''' restores attributes, geometry, border and aspect settings, then takes the image either from data
''' embedded in the XML or from a file under DesignSurface.WorkingDirectory. ToXMLNode writes the
''' same fields back. Template saves embed the image and keep the id, while other saves write id 0
''' and store a file reference, writing the image file when needed. Both methods treat an "image"
''' value of "xml" or empty as meaning embedded data.
''' </summary>
<Serializable()> Public Class IconGraphicObject
    Inherits ImageGraphic
    Public Sub New()
        Height = 200
        Width = 200
        SetPosition(New Point(10, 10))
    End Sub

    Public Overrides ReadOnly Property Name As String
        Get
            Return "Icon Graphic"
        End Get
    End Property


    ''' <summary>
    ''' Browsable(False) keeps this inherited text setting out of the property grid, and the same
    ''' holds for the other three text properties below; each one simply passes through to its
    ''' backing field.
    ''' </summary>
    <ComponentModel.Category("Appearance"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue("True"),
    ComponentModel.DesignOnly(False),
    ComponentModel.Description("Object text font.")>
    Public Overrides Property TextFont As System.Drawing.Font
        Get
            Return m_TextFont
        End Get
        Set(ByVal value As System.Drawing.Font)
            m_TextFont = value
        End Set
    End Property

    <ComponentModel.Category("Appearance"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue("True"),
    ComponentModel.DesignOnly(False),
    ComponentModel.Description("Object text color.")>
    Public Overrides Property TextColor As System.Drawing.Color
        Get
            Return m_TextColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            m_TextColor = value
        End Set
    End Property

    <ComponentModel.Category("Appearance"),
    ComponentModel.Browsable(False),
    ComponentModel.ReadOnly(False),
    ComponentModel.Bindable(False),
    ComponentModel.DefaultValue("True"),
    ComponentModel.DesignOnly(False),
    ComponentModel.Description("Text align within the object.")>
    Public Overrides Property TextAlign As Enums.TextAlignments
        Get
            Return m_TextAlign
        End Get
        Set(ByVal value As Enums.TextAlignments)
            m_TextAlign = value
        End Set
    End Property

    <ComponentModel.Category("Content"),
ComponentModel.Browsable(False),
ComponentModel.ReadOnly(False),
ComponentModel.Bindable(False),
ComponentModel.DefaultValue("True"),
ComponentModel.DesignOnly(False),
ComponentModel.Description("Text to be displayed over the object.")>
    Public Overrides Property Text As String
        Get
            Return m_Text
        End Get
        Set(value As String)
            m_Text = value
        End Set
    End Property

    ''' <summary>
    ''' The fieldname, datasource, id and lock attributes are read through .Value directly, so all
    ''' four must be present on the node.
    ''' </summary>
    Public Overrides Sub FromXMLNode(ByVal xmlNode As System.Xml.XmlNode, ByVal xU As XMLUtility)
        FieldName = xmlNode.Attributes("fieldname").Value
        DataSource = xmlNode.Attributes("datasource").Value
        Id = xU.GetInteger(xmlNode.Attributes("id").Value)
        ' Non-template saves write id 0, so such nodes receive a freshly created id here instead
        ' of sharing one.
        If Id = 0 Then Id = CreateNewId()
        Locked = xU.GetBoolean(xmlNode.Attributes("lock").Value)

        SetPosition(xU.GetPoint(xU.GetElementValue("location", xmlNode)))
        SetSize(xU.GetSize(xU.GetElementValue("size", xmlNode)))
        BorderStyle = xU.GetInteger(xU.GetElementValue("borderstyle", xmlNode))
        BorderColor = xU.GetRGB(xU.GetElementValue("bordercolor", xmlNode))

        AspectRatio = xU.GetElementValue("aspectratio", xmlNode)
        LockAspectRatio = xU.GetBoolean(xU.GetElementValue("lockaspect", xmlNode))

        m_ImageRef = xU.GetElementValue("image", xmlNode)
        ' An empty reference or the literal "xml" means the picture is stored inline in the
        ' "imagexml" element, as template saves write it.
        If String.IsNullOrEmpty(m_ImageRef) OrElse m_ImageRef = "xml" Then
            ImageRef = ""
            Image = xU.GetImage(xU.GetElementValue("imagexml", xmlNode))
        Else
            'file reference
            Try
                ' A non-empty DataSource overrides the image element as the file to load. Both
                ' paths are joined to the working directory by plain string concatenation, so a
                ' value such as "images\Image_7.png" resolves relative to it.
                If DataSource = "" Then
                    SetImageFromFile(DesignSurface.WorkingDirectory & m_ImageRef, False)
                Else
                    SetImageFromFile(DesignSurface.WorkingDirectory & DataSource, False)
                End If
            Catch ex As Exception

            End Try
        End If
    End Sub

    Public Overrides Function ToXMLNode(ByVal xmlDocument As System.Xml.XmlDocument, ByVal xU As ToUtility, ByVal Mode As Enums.XMLSaveModes) As System.Xml.XmlNode
        ' The element name is the lowercased TypeName.
        Dim xGroup As System.Xml.XmlElement = xmlDocument.CreateElement(Me.TypeName.ToLower)

        xU.AddAttribute(xGroup, "datasource", DataSource)
        xU.AddAttribute(xGroup, "fieldname", FieldName)
        Dim tID As Integer = Id
        ' Only template saves keep the real id. Every other mode writes 0, which FromXMLNode later
        ' replaces with a new id.
        If Not Mode = Enums.XMLSaveModes.Template Then tID = 0
        xU.AddAttribute(xGroup, "id", tID)
        xU.AddAttribute(xGroup, "lock", xU.FromBoolean(Locked))

        xU.AddChildNode(xGroup, "location", xU.FromPoint(GetPosition))
        xU.AddChildNode(xGroup, "size", xU.FromSize(GetSize))
        xU.AddChildNode(xGroup, "borderstyle", BorderStyle)
        xU.AddChildNode(xGroup, "bordercolor", xU.FromRGBColor(BorderColor))
        xU.AddChildNode(xGroup, "aspectratio", AspectRatio)
        xU.AddChildNode(xGroup, "lockaspect", xU.FromBoolean(LockAspectRatio))

        If Mode = Enums.XMLSaveModes.Template Then
            xU.AddChildNode(xGroup, "image", "xml")
            xU.AddImageChildNode(xGroup, "imagexml", m_Image, False)
        Else
            Dim CheckToSave As Boolean = False

            'If ImageRef is not assigned to anything, but Image is, then
            'switch to 'images\...' type
            If ImageRef = "" AndAlso m_Image IsNot Nothing Then
                ImageRef = "images\Image_" & Id & ".png"
                CheckToSave = True
            End If
            ' Any reference containing "images\" (in any case) counts as managed, so its file may
            ' be rewritten.
            If ImageRef.ToLower.Contains("images\") Then
                CheckToSave = True
            End If
            If DataSource = "" Then
                'if includes 'images\' in the save, then always copy them to be fresh. Otherwise
                'they will be static.
                If Not System.IO.File.Exists(DesignSurface.WorkingDirectory & ImageRef) Then Mode = Enums.XMLSaveModes.Full
                If CheckToSave And Mode = Enums.XMLSaveModes.Full Then
                    xU.SaveImageFromRefName(m_Image, ImageRef, DesignSurface.WorkingDirectory)
                End If
                xU.AddChildNode(xGroup, "image", ImageRef)
            Else
                ' With a DataSource, only that path is recorded and no image file is written.
                xU.AddChildNode(xGroup, "image", DataSource)
            End If
        End If

        Return xGroup
    End Function

End Class
End Namespace
