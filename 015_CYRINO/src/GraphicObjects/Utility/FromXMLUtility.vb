' Turns the text values stored in XML into drawing values (points, sizes, rectangles, colors,
' fonts), numbers, booleans and images. It also finds an XmlNode's child elements and attributes
' by case-insensitive name. Most compound values are comma-separated strings that are split and
' converted field by field, and GetFont reuses GetSingle for its size. Images come either from
' base64 text or from a file path made of a directory plus a relative reference. WorkingDirectory
' and ApplicationDirectory are only stored here; the image loader takes its directory as an
' argument.
Imports System.Globalization
Imports CYRINO.CHelpers.OStrings
Imports CYRINO.GraphicObjects
Imports System.Drawing.Drawing2D

Namespace GraphicObjects.Utility
    Public Class FromXMLUtility

#Region "declarations"

        ''' <summary>
        ''' The fixed en-US culture makes "." the decimal separator whatever the machine culture is.
        ''' </summary>
        Protected USEnglish As New Globalization.CultureInfo("en-US")
        Protected m_WorkingDirectory As String
        Protected m_ApplicationDirectory As String

#End Region

#Region "Point,Size,Rectangle,Color,Font..."

        ''' <summary>
        ''' Expects "x,y"; "10,20" gives Point(10,20), and a string with fewer than two fields
        ''' throws an index error.
        ''' </summary>
        Public Function GetPoint(ByVal str As String) As Point
            Dim a() As String
            a = Split(str, ",")
            Return New Point(a(0), a(1))
        End Function

        Public Function GetSize(ByVal str As String) As Size
            Dim a() As String
            a = Split(str, ",")
            Return New Size(a(0), a(1))
        End Function

        Public Function GetRectangle(ByVal str As String) As Rectangle
            Dim a() As String
            a = Split(str, ",")
            Return New Rectangle(a(0), a(1), a(2), a(3))
        End Function

        ''' <summary>
        ''' Only the first three fields (red, green, blue) are read, so alpha is always 255 and any
        ''' fourth field is ignored.
        ''' </summary>
        Public Function GetRGB(ByVal str As String) As System.Drawing.Color
            Dim a() As String
            a = Split(str, ",")
            Return Color.FromArgb(a(0), a(1), a(2))
        End Function

        ''' <summary>
        ''' Accepts "name,size,style,unit" or the five-field form handled below; "Arial,8,1,3" gives
        ''' an 8-point bold font with unit 3.
        ''' </summary>
        Public Function GetFont(ByVal str As String) As System.Drawing.Font
            Dim a() As String
            a = Split(str, ",")

            Dim fsize As Single
            Dim fstyle As FontStyle
            Dim gunit As Single

            fsize = GetSingle(a(1))
            ' The four-field reading runs first even for five-field input, so fields 2 and 3 must
            ' convert to integers in both layouts.
            fstyle = CInt(a(2))
            gunit = CInt(a(3))

            ' A missing or unparseable size comes back from GetSingle as 0, which is replaced by
            ' 7.
            If fsize = 0.0 Then
                fsize = 7
            End If

            ' A decimal size written with a comma separator splits into two fields. For example,
            ' "Arial,8,25,1,3" is rebuilt as "8.25" and parsed with en-US, and style and unit
            ' shift to fields 3 and 4.
            If (a.Length = 5) Then
                'extended font info for decimal number point data fix. pre .NET
                fsize = Single.Parse(CInt(a(1)) & "." & a(2).Trim(), USEnglish)
                fstyle = CInt(a(3))
                gunit = CInt(a(4))
            End If

            Return New System.Drawing.Font(a(0), fsize, fstyle, CInt(gunit))
        End Function

#End Region

#Region "Primitive Types"

        ''' <summary>
        ''' Commas are turned into dots first, so "3,5" parses as 3.5. If that fails, the raw text
        ''' is tried with en-US float rules and then with CSng under the current culture. Anything
        ''' that still fails returns 0 rather than throwing.
        ''' </summary>
        Public Function GetSingle(ByVal str As String) As Single
            Try
                Return Single.Parse(str.Replace(",", "."), USEnglish)
            Catch ex As Exception
                Try
                    Dim tryResult As Single
                    If (Single.TryParse(str, NumberStyles.Float, USEnglish, tryResult)) Then Return tryResult
                    Return CSng(str)
                Catch exT As Exception
                    Return 0.0
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Only "1" or any casing of "true" gives True; every other string gives False.
        ''' </summary>
        Public Function GetBoolean(ByVal str As String) As Boolean
            Dim a As Boolean = (str = "1")
            If Not a Then
                If str.ToLower = "true" Then a = True
            End If
            Return a
        End Function

        ''' <summary>
        ''' Non-numeric text gives 0. Numeric text with a fraction is rounded by CInt to the nearest
        ''' even integer, so "2.5" gives 2 and "3.5" gives 4.
        ''' </summary>
        Public Function GetInteger(ByVal str As String) As Integer
            Return If(IsNumeric(str), CInt(str), 0)
        End Function

#End Region

#Region "Images"

        ''' <summary>
        ''' The directory and the reference are joined with no separator, so WorkingDir must already
        ''' end with one. Forward slashes become backslashes. The extension check is case-sensitive,
        ''' so ".WMF" goes to the general loader. A missing file returns Nothing.
        ''' </summary>
        Public Function GetImagefromRefString(ByVal refString As String, ByVal WorkingDir As String) As Image
            Dim myImage As Image = Nothing
            Dim rf As String = WorkingDir & refString
            If refString.Contains("/") Then rf = rf.Replace("/", "\")
            If System.IO.File.Exists(rf) Then
                If rf.EndsWith(".wmf") Or rf.EndsWith(".emf") Then
                    myImage = New System.Drawing.Imaging.Metafile(rf)
                Else
                    myImage = CYRINO.Imaging.ImagingUtility.GetImageFromFile(rf)
                End If
            End If
            Return myImage
        End Function

        ''' <summary>
        ''' The MemoryStream is left open on purpose, because a GDI+ image built from a stream needs
        ''' that stream for its whole lifetime. An empty string returns Nothing.
        ''' </summary>
        Public Function GetImage(ByVal str As String) As Image
            If str <> "" Then
                Return Image.FromStream(New IO.MemoryStream(Convert.FromBase64String(str)))
            Else
                Return Nothing
            End If
        End Function

#End Region

        ''' <summary>
        ''' Filled from the design surface by ObjectsFromXMLNode before objects read themselves.
        ''' </summary>
        Public Property WorkingDirectory() As String
            Get
                Return m_WorkingDirectory
            End Get
            Set(ByVal Value As String)
                m_WorkingDirectory = Value
            End Set
        End Property

        Public Property ApplicationDirectory() As String
            Get
                Return m_ApplicationDirectory
            End Get
            Set(ByVal Value As String)
                m_ApplicationDirectory = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the InnerText of the first child whose name matches case-insensitively. If no
        ''' child matches, it returns Nothing. If an exception occurs, it shows a message box and
        ''' returns Nothing.
        ''' </summary>
        Public Function GetElementValue(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As String

            Dim pNode As System.Xml.XmlNode
            Dim str As String = PropertyName.ToLower
            Try
                For Each pNode In Node.ChildNodes
                    If pNode.Name.ToLower = str Then
                        Return pNode.InnerText
                    End If
                Next
            Catch ex As Exception
                MsgBox("Cannot load data type at element: " & PropertyName & ", from node: " & Node.Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "GetElementValue")
                Return Nothing
            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' Looks up the child by position; an index out of range is caught, reported in a message
        ''' box and gives Nothing.
        ''' </summary>
        Public Function GetElementValue(ByVal PropertyIndex As Integer, ByVal Node As System.Xml.XmlNode) As String

            Try
                Return Node.ChildNodes(PropertyIndex).InnerText
            Catch ex As Exception
                MsgBox("Cannot load data type at element index: " & PropertyIndex & ", from node: " & Node.Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "GetElementValue")
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Same case-insensitive scan as GetElementValue, but it returns the node itself so the
        ''' caller can read nested children.
        ''' </summary>
        Public Function GetNodeFromName(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode, Optional ByVal columnIndex As Integer = -1) As System.Xml.XmlNode

            Dim pNode As System.Xml.XmlNode
            Dim str As String = PropertyName.ToLower

            Try
                For Each pNode In Node.ChildNodes
                    If pNode.Name.ToLower = str Then
                        Return pNode
                    End If
                Next
            Catch ex As Exception
                MsgBox("Cannot load data type at string: " & PropertyName & ", from node: " & Node.Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "GetElementValue")
                Return Nothing
            End Try
            Return Nothing

        End Function


        ''' <summary>
        ''' Does the same scan without a message box; any exception simply counts as not found.
        ''' </summary>
        Public Function HasNodeFromName(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As Boolean

            Dim pNode As System.Xml.XmlNode
            Dim str As String = PropertyName.ToLower

            Try
                For Each pNode In Node.ChildNodes
                    If pNode.Name.ToLower = str Then
                        Return True
                    End If
                Next
            Catch ex As Exception
                Return False
            End Try

            Return False

        End Function

        ''' <summary>
        ''' Not finding the attribute returns an empty string, while an exception (for example a
        ''' node with no attribute collection) shows a message and returns Nothing. Callers can
        ''' therefore tell the two cases apart.
        ''' </summary>
        Public Function GetAttributeValueFromName(ByVal PropertyName As String, ByVal Node As System.Xml.XmlNode) As String
            Dim pNode As System.Xml.XmlAttribute
            Dim str As String = PropertyName.ToLower
            Try
                For Each pNode In Node.Attributes
                    If pNode.Name.ToLower = str Then
                        Return pNode.Value
                    End If
                Next
            Catch ex As Exception
                MsgBox("Cannot load data type at string: " & PropertyName & ", from node: " & Node.Value & "." & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "GetElementValue")
                Return Nothing
            End Try
            Return ""
        End Function


    End Class

End Namespace
