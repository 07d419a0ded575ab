''' <summary>
''' Typed stack of UndoPoint entries on CollectionBase, capped at MaxDoPoints (8 by default). Add
''' evicts the oldest entry at index 0 once the cap is reached, so the newest point always sits at
''' the end; both AddRange overloads go through Add and obey the cap.
''' </summary>
<Serializable()> _
Public Class UndoCollection
	Inherits CollectionBase


	Private m_MaxPoints As Integer = 8

	Public Sub New()
	End Sub

	Default Public Property Item(ByVal index As Integer) As UndoPoint
		Get
			Return CType(List(index), UndoPoint)
		End Get
		Set(ByVal controlItem As UndoPoint)
			List(index) = controlItem
		End Set
	End Property


	Public Function Add(ByVal value As UndoPoint) As Integer

		' With 8 entries and the default cap, adding a ninth first drops index 0, leaving 8.
		If List.Count >= MaxDoPoints Then RemoveAt(0)

		Return (List.Add(value))

	End Function

	Public Sub AddRange(ByVal value() As UndoPoint)
		Dim cnt As Integer
		For cnt = 0 To value.Length - 1
			Add(value(cnt))
		Next
	End Sub

	Public Sub AddRange(ByVal value As UndoCollection)
		Dim cnt As Integer
		For cnt = 0 To value.Count - 1
			Add(value(cnt))
		Next
	End Sub

	Public Function Contains(ByVal value As UndoPoint) As Boolean

		Return (List.Contains(value))

	End Function


	Public Function IndexOf(ByVal value As UndoPoint) As Integer

		Return (List.IndexOf(value))

	End Function


	''' <summary>
	''' Insert skips the cap check that Add performs.
	''' </summary>
	Public Sub Insert(ByVal index As Integer, ByVal value As UndoPoint)

		List.Insert(index, value)

	End Sub

	Public Sub Remove(ByVal value As UndoPoint)

		List.Remove(value)

	End Sub


	Property MaxDoPoints() As Integer
		Get
			Return m_MaxPoints
		End Get
		Set(ByVal Value As Integer)
			m_MaxPoints = Value
		End Set
	End Property


End Class
