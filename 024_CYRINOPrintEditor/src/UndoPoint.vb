' Snapshot of a design surface for undo: a caption, an XML node of serialized objects, and the IDs
' of the objects present when it was taken. Clone copies the point but rebuilds the ID list from
' the given surface, while the XML node stays shared.
Imports CYRINO.GraphicObjects

Public Class UndoPoint


	Private m_Text As String
	Public m_ObjectsXMLNode As System.Xml.XmlNode
	Public ObjectList As List(Of ObjectDefinition)
	Structure ObjectDefinition
		Public ID As Integer
		Public Found As Boolean
	End Structure
	Public Sub New(ByVal MyText As String)
		Text = MyText
	End Sub
	Public Overridable Function Clone(ByVal DS As DesignSurface.DesignSurface) As UndoPoint
		Dim up As UndoPoint = Me.MemberwiseClone
		' A fresh list leaves the source point's ID list untouched.
		up.ObjectList = New List(Of ObjectDefinition)
		For count As Integer = 0 To DS.Objects.Count - 1

			Dim od As New ObjectDefinition
			od.ID = DS.Objects.Item(count).Id
			up.ObjectList.Add(od)
		Next
		Return up
	End Function

	Property Text() As String
		Get
			Return m_Text
		End Get
		Set(ByVal Value As String)
			m_Text = Value
		End Set
	End Property

	Property ObjectsXMLNode() As System.Xml.XmlNode
		Get
			Return m_ObjectsXMLNode
		End Get
		Set(ByVal Value As System.Xml.XmlNode)
			m_ObjectsXMLNode = Value
		End Set
	End Property

End Class
