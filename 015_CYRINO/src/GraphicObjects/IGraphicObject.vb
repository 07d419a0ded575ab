' Defines what every placeable graphic object exposes to the designer: a display name, an icon,
' whether it has an editor and a way to open it, and a pair of methods that write the object to an
' XML node and read it back through helper utilities.
Imports System.ComponentModel
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.GraphicObjects
Imports System.Xml

Namespace GraphicObjects
Public Interface IGraphicObject
    <CategoryAttribute("Object"), ReadOnlyAttribute(False), DefaultValueAttribute("False"), DescriptionAttribute(""), DesignOnly(False), BrowsableAttribute(False), BindableAttribute(False)>
    ReadOnly Property Name As String
    ReadOnly Property HasEditor As Boolean

    Function ShowEditor() As System.Windows.Forms.DialogResult
    ReadOnly Property IconImage As System.Drawing.Image


    Function ToXMLNode(ByVal xmlDocument As XmlDocument, ByVal xU As ToXMLUtility, ByVal Mode As Enums.XMLSaveModes) As XmlNode
    Sub FromXMLNode(ByVal xmlNode As XmlNode, ByVal xU As FromXMLUtility)

End Interface
End Namespace
