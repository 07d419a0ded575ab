' Turns graphic objects into an XML string and gives those objects the helpers they call to write
' and read their own elements. One XmlDocument is shared by every method: XMLStringFromObject
' reloads it with an empty objects root, asks each object for its node through ToXMLNode, passing
' this instance so the object can call AddAttribute, AddChildNode and the From* formatters, and
' appends those nodes under the root. Names are lower-cased on write and matched
' case-insensitively by the lookup functions on read. Images are either embedded as base64 PNG
' text or written to files under a resource folder.
Imports System.IO

Namespace GraphicObjects.Utility
    Public Class ToXMLUtility
        ''' <summary>
        ''' Every node and attribute is created from this document, so nodes handed back by callers
        ''' must come from the same document or XmlNode.AppendChild rejects them.
        ''' </summary>
        Private xmlDocument As System.Xml.XmlDocument
        ''' <summary>
        ''' Sharing the caller's document lets nodes built here be appended straight into that
        ''' caller's tree.
        ''' </summary>
        Public Sub New(ByVal XMLDoc As System.Xml.XmlDocument)
            Me.xmlDocument = XMLDoc
        End Sub
        Public Sub New()
            Me.xmlDocument = New System.Xml.XmlDocument
        End Sub

        Public Function XMLStringFromObject(ByVal objs As SelectedObjsCollection, DS As CYRINO.DesignSurface.DesignSurface, Mode As Enums.XMLSaveModes) As String

            ' Reloading replaces whatever the document held, so the returned string contains only
            ' the objects passed to this call.
            xmlDocument.LoadXml("<objects></objects>")

            Dim rootChild As System.Xml.XmlElement = xmlDocument.SelectSingleNode("/objects")


            For Each obj As GraphicObject In objs
                Dim Child As System.Xml.XmlNode = obj.ToXMLNode(xmlDocument, Me, Mode)
                If Mode = Enums.XMLSaveModes.Template Then
                    ' In Template mode each object also gets a previewimage child holding a base64
                    ' PNG thumbnail, built by the design surface's SaveAsUtility with 120 as its
                    ' size argument. The thumbnail is disposed once encoded, because
                    ' AddImageChildNode copies it into its own bitmap.
                    Dim img As System.Drawing.Image = DS.SaveAsUtility.ToThumbNailImage(obj, 120)
                    Me.AddImageChildNode(Child, "previewimage", img, False)
                    If img IsNot Nothing Then img.Dispose()

                End If
                rootChild.AppendChild(Child)
            Next
            rootChild = Nothing
            Return xmlDocument.OuterXml
        End Function
        Public Function XMLStringFromObject(ByVal obj As GraphicObject, Mode As Enums.XMLSaveModes) As String

            xmlDocument.LoadXml("<objects></objects>")

            Dim rootChild As System.Xml.XmlElement = xmlDocument.SelectSingleNode("/objects")

            Dim Child As System.Xml.XmlNode = obj.ToXMLNode(xmlDocument, Me, Mode)
            If Mode = Enums.XMLSaveModes.Template Then
                ' Unlike the collection overload, which uses the design surface's SaveAsUtility,
                ' this one creates its own.
                Dim toIMG As New SaveAsUtility
                Dim img As System.Drawing.Image = toIMG.ToThumbNailImage(obj, 120)
                Me.AddImageChildNode(Child, "previewimage", img, False)
                If img IsNot Nothing Then img.Dispose()
            End If
            rootChild.AppendChild(Child)
            Return xmlDocument.OuterXml
        End Function
        Public Function AddAttribute(ByVal element As System.Xml.XmlElement, ByVal name As String, ByVal value As String) As System.Xml.XmlAttribute
            ' Names are lower-cased, and appending "" turns a Nothing value into an empty string,
            ' so the attribute always gets text.
            Dim attr As System.Xml.XmlAttribute = xmlDocument.CreateAttribute(name.ToLower)
            attr.Value = value & ""
            element.Attributes.Append(attr)
            Return attr
        End Function
        Public Function AddChildNode(ByVal parent As System.Xml.XmlElement, ByVal name As String, ByVal value As String) As System.Xml.XmlNode
            Dim childNode As System.Xml.XmlNode = xmlDocument.CreateElement(name.ToLower)
            childNode.InnerText = value & ""
            parent.AppendChild(childNode)
            Return childNode
        End Function
        Public Function AddChildNode(ByVal parent As System.Xml.XmlElement, ByVal name As String, ByVal value As String, ByVal FirstAttributeName As String, ByVal FirstAttributeValue As String) As System.Xml.XmlNode
            Dim childNode As System.Xml.XmlNode = xmlDocument.CreateElement(name.ToLower)
            childNode.InnerText = value & ""
            ' An empty attribute name skips the attribute, so callers can pass "" to get a plain
            ' child node.
            If FirstAttributeName <> "" Then
                AddAttribute(childNode, FirstAttributeName, FirstAttributeValue)
            End If
            parent.AppendChild(childNode)
            Return childNode
        End Function
        Public Function CreateImageRefName(ByVal img As Image, ByVal justRefName As String) As String
            Dim ext As String
            ' Only metafiles (WMF or EMF) keep a .wmf extension. Every other format gets .png
            ' because SaveImageFromRefName writes it as PNG, so a JPEG with justRefName "logo1"
            ' yields "resource\logo1.png".
            If System.Object.Equals(img.RawFormat, System.Drawing.Imaging.ImageFormat.Wmf) Or _
            System.Object.Equals(img.RawFormat, System.Drawing.Imaging.ImageFormat.Emf) Then
                ext = ".wmf"

            Else
                ext = ".png"
            End If

            Return "resource\" & justRefName & ext

        End Function
        Public Function SaveImageFromRefName(ByVal img As Image, ByRef ImageRef As String, ByVal WorkingDir As String) As String
            If IsNothing(img) Then
                Return ""
            End If

            ' WorkingDir is joined by plain concatenation, so it must end with a path separator;
            ' "D:\proj\" plus "resource\logo1.png" gives "D:\proj\resource\logo1.png".
            Dim fname As String = WorkingDir & ImageRef

            Dim IsWMF As Boolean = (System.Object.Equals(img.RawFormat, System.Drawing.Imaging.ImageFormat.Wmf) Or _
             System.Object.Equals(img.RawFormat, System.Drawing.Imaging.ImageFormat.Emf))
            Dim ImageFolder As String = System.IO.Path.GetDirectoryName(fname)
            ' The resource folder is created on demand, so the first saved image also creates it.
            If System.IO.Directory.Exists(ImageFolder) = False Then
                System.IO.Directory.CreateDirectory(ImageFolder)
            End If

            Try
                If IsWMF Then
                    img.Save(fname, System.Drawing.Imaging.ImageFormat.Wmf)
                    Dim mf As System.Drawing.Imaging.Metafile = img
                    mf.Save(fname)
                Else
                    CYRINO.Imaging.ImagingUtility.SaveImageAsPNG(fname, img)
                End If
            Catch ex As Exception

            End Try

            Return fname

        End Function
        Public Sub AddImageChildNode(ByVal parent As System.Xml.XmlElement, ByVal name As String, ByVal img As Image, ByVal Xparent As Boolean)

            ' The element carries the namespace URI "bin.base64"; readers find it by name, which
            ' GetNodeFromName compares without regard to namespace.
            Dim child As System.Xml.XmlElement = xmlDocument.CreateElement(name, "bin.base64")


            ' A missing image still appends an empty element, so the node exists for readers and
            ' loads as no image.
            If IsNothing(img) Then

                child.InnerText = ""
                parent.AppendChild(child)

                Exit Sub

            End If

            Dim saveString As String
            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
            child.InnerText = ""
            ' Redrawing onto a fresh Bitmap of the same size means any source, metafiles included,
            ' is stored as PNG. For example, a 120x90 EMF becomes a 120x90 raster PNG.
            Dim bitm As New Bitmap(img.Width, img.Height)
            Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bitm)
            gr.DrawImage(img, 0, 0, img.Width, img.Height)

            bitm.Save(ms, System.Drawing.Imaging.ImageFormat.Png)
            saveString = System.Convert.ToBase64String(ms.ToArray())
            child.InnerText = saveString
            gr.Dispose()
            bitm.Dispose()

            parent.AppendChild(child)
        End Sub

        Public Function FromSize(ByVal sz As Size) As String
            ' Values are comma-separated without spaces, for example a Size of 120x90 becomes
            ' "120,90".
            Return sz.Width & "," & sz.Height
        End Function
        Public Function FromPoint(ByVal pt As Point) As String
            Return pt.X & "," & pt.Y
        End Function
        Public Function FromRectangle(ByVal rect As Rectangle) As String
            Return rect.X & "," & rect.Y & "," & rect.Width & "," & rect.Height
        End Function
        Public Function FromRGBColor(ByVal c As Color) As String
            Return c.R & "," & c.G & "," & c.B
        End Function
        Public Function FromFont(ByVal f As Font) As String
            ' Style and Unit are concatenated as enum values, which Visual Basic turns into their
            ' numbers, so a 9.75 pt bold Arial gives "Arial,9.75,1,3".
            Return f.FontFamily.Name.ToString & "," & Me.FromSingle(f.Size) & "," & f.Style & "," & f.Unit
        End Function
        ''' <summary>
        ''' Booleans are stored as "1" or "0" rather than True or False.
        ''' </summary>
        Public Function FromBoolean(ByVal b As Boolean) As String
            If b Then
                Return "1"
            End If
            Return "0"
        End Function
        Public Function FromSingle(ByVal i As Single) As String
            ' Swapping the comma keeps a dot separator under cultures that write decimals with a
            ' comma, so 9,75 becomes "9.75".
            Return i.ToString.Replace(",", ".")
        End Function

        ''' <summary>
        ''' Only direct children are searched, and the first name match wins. No match returns
        ''' Nothing, and an exception, such as a Nothing Node, shows a message box and also returns
        ''' Nothing.
        ''' </summary>
        Public Function GetElementValue(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As String
            Dim s As String = PropertyName.ToLower
            Try
                For Each cNode As System.Xml.XmlNode In Node.ChildNodes
                    If cNode.Name.ToLower = s Then
                        Return cNode.InnerText

                    End If

                Next
            Catch ex As Exception
                MsgBox("Cannot load data type at string: " & PropertyName & ", from node: " & If(Node IsNot Nothing, Node.Value, "") & ". " & ex.Message, MsgBoxStyle.OkOnly, "GetElementValue")
                Return Nothing
            End Try


            Return Nothing
        End Function
        ''' <summary>
        ''' Same search as GetElementValue, but it returns the matched child node itself so callers
        ''' can read its attributes or children.
        ''' </summary>
        Public Function GetNodeFromName(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As System.Xml.XmlNode
            Dim s As String = PropertyName.ToLower
            Try
                For Each cNode As System.Xml.XmlNode In Node.ChildNodes
                    If cNode.Name.ToLower = s Then
                        Return cNode

                    End If

                Next
            Catch ex As Exception
                MsgBox("Cannot load data type at string: " & PropertyName & ", from node: " & If(Node IsNot Nothing, Node.Value, "") & ". " & ex.Message, MsgBoxStyle.OkOnly, "GetElementValue")
                Return Nothing
            End Try


            Return Nothing
        End Function
        ''' <summary>
        ''' Unlike the two lookups above, this has no handler, so exceptions reach the caller.
        ''' </summary>
        Public Function NodeExistsFromName(ByVal NodeName As String, ByVal ParentNode As System.Xml.XmlNode) As Boolean
            Dim s As String = NodeName.ToLower

            For Each cNode As System.Xml.XmlNode In ParentNode.ChildNodes
                If cNode.Name.ToLower = s Then
                    Return True
                End If

            Next

            Return False
        End Function
        ''' <summary>
        ''' The index counts every child node, text and comment nodes included; for children b then
        ''' a, searching "A" returns 1, and no match returns -1.
        ''' </summary>
        Public Function NodeIndexFromName(ByVal NodeName As String, ByVal ParentNode As System.Xml.XmlNode) As Integer
            Dim iCount As Integer = 0
            Dim s As String = NodeName.ToLower
            For Each cNode As System.Xml.XmlNode In ParentNode.ChildNodes
                If cNode.Name.ToLower = s Then
                    Return iCount
                End If
                iCount += 1
            Next

            Return -1
        End Function

        Function ReadBinData(ByVal strFileName As String)

            Dim intFilenum As Integer
            intFilenum = FreeFile()
            Dim binData() As Byte
            ReDim binData((FileLen(strFileName)) - 1)
            Return binData
        End Function
        ''' <summary>
        ''' Only the top-left 16x16 block is sampled, and the first pixel with alpha below 255
        ''' returns True. Otherwise, or if GetPixel throws on an image smaller than 16 pixels, the
        ''' function ends and returns the Boolean default, False.
        ''' </summary>
        Public Function IsAlphaBlended(ByVal img As Bitmap) As Boolean
            Try
                For x As Integer = 0 To 15
                    For y As Integer = 0 To 15
                        If img.GetPixel(x, y).A < 255 Then
                            Return True
                        End If
                    Next
                Next
            Catch ex As Exception

            End Try


        End Function

    End Class
End Namespace
