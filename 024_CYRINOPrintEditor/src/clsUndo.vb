' Keeps undo and redo stacks of snapshots for the objects on one page's design surface. A caller
' runs PrepareUndoPoint before an edit to capture the state and SaveUndoPoint afterward to push
' it. ApplyUndo and ApplyRedo first snapshot the whole page onto the opposite stack, then reload
' objects from the popped snapshot's XML, delete any object whose ID it did not record, and
' refresh the page. Each of these stack changes raises UndoStateChanged, and Container must be set
' first.
Option Compare Text
Imports System.Runtime.CompilerServices
Imports CYRINO.GraphicObjects
Imports CYRINO.GraphicObjects.Utility
Imports CYRINO.DesignSurface
Imports CYRINO.GraphicObjects.Enums


Public Class clsUndo

	Private m_Undo As UndoCollection
	Private m_Redo As UndoCollection
	Private TempUndo As UndoPoint

	Private m_CanUndo, m_CanRedo As Boolean
	Private page As frmLayout.Page

	Public Event UndoStateChanged(ByVal sender As Object, ByVal e As Object)
	Dim xd As New System.Xml.XmlDocument
	Dim xu As New ToXMLUtility(xd)
	Dim xo As New ObjectsFromXML

	Public Sub New(ByVal MyPage As frmLayout.Page )
		page = MyPage
		m_Undo = New UndoCollection
		m_Redo = New UndoCollection
	End Sub
	''' <summary>
	''' Leaves Container unset, so it must be assigned before any snapshot or undo call.
	''' </summary>
	Sub New()
		''to support older libs
		m_Undo = New UndoCollection
		m_Redo = New UndoCollection
	End Sub
	Public Sub PrepareUndoPoint(ByVal WhyMessage As String)
		TempUndo = CreatePoint(WhyMessage)
	End Sub
	Private Function CreatePoint(ByVal WhyMessage As String) As UndoPoint
		Dim up As New UndoPoint(WhyMessage)
		Dim count As Integer
		' Reloading the shared document resets it to an empty objects root for each snapshot.
		xd.LoadXml("<?xml version=""1.0"" encoding=""utf-8"" ?><objects></objects>")
		Dim xn As System.Xml.XmlNode = xd.SelectSingleNode("/objects")
		up.ObjectList = New System.Collections.Generic.List(Of UndoPoint.ObjectDefinition)
		' Records the ID of every object on the page, so applying the point can delete objects
		' created after it.
		For count = 0 To Container.DS.Objects.Count - 1
			Dim od As New UndoPoint.ObjectDefinition
			od.ID = Container.DS.Objects.Item(count).Id
			up.ObjectList.Add(od)
		Next
		' Only selected objects are serialized, each as its outermost container up to two levels
		' up; an object inside a group inside a group saves the outer group.
		For Each o As GraphicObject In Container.DS.SelectedItems
			Dim outerObject As GraphicObject = o
			If Not o.ContainerObject Is Nothing Then
				outerObject = o.ContainerObject
				If Not outerObject.ContainerObject Is Nothing Then outerObject = outerObject.ContainerObject
			End If
			xn.AppendChild(outerObject.ToXMLNode(xd, xu, XMLSaveModes.UNDO))
		Next
		up.ObjectsXMLNode = xn

		Return up
	End Function
	Public Sub SaveUndoPoint(ByVal Cancelled As Boolean, ByVal WhyMessage As String)
		If TempUndo Is Nothing Then Exit Sub
		If WhyMessage <> "" Then TempUndo.Text = WhyMessage
		m_Undo.Add(TempUndo)
		TempUndo = Nothing

		' A completed edit starts a new branch and discards the redo history; a cancelled one
		' keeps it.
		If Not Cancelled Then
			m_Redo.Clear()
		End If
		RaiseEvent UndoStateChanged(Nothing, Nothing)
	End Sub
	Public Sub ApplyUndo()
		' The selection is cleared even when there is nothing to undo.
		Container.DS.SelectedItems.ClearSelections(True)
		If m_Undo.Count = 0 Then Exit Sub
		Dim up As UndoPoint = m_Undo.Item(m_Undo.Count - 1)
		modMain.fMain.Panel1("Saving state...")
		' Selecting everything makes CreatePoint serialize the whole page, so the redo point can
		' restore it.
		Container.DS.SelectAll(False)
		Dim rp As UndoPoint = CreatePoint(up.Text)
		Container.DS.SelectedItems.Clear()
		m_Redo.Add(rp)
		modMain.fMain.Panel1("Applying undo...")

		'delete all objects in page that are not in the list
		With Container.DS
			.BeginUpdate()
			'restore deleted objects
			.SelectedItems.Clear()
			.SelectedObject = Nothing
			xo.ObjectsFromXMLNode(Container.DS, False, up.ObjectsXMLNode, True, True)

' Removing from Objects inside For Each breaks the enumeration, so each removal jumps back and
' rescans until a pass removes nothing. Example: page IDs 1, 2, 5 against a recorded list of 1, 2
' removes 5 on the first pass and finds nothing on the second.
next_obj:
			Dim found As Boolean = False
			For Each go As GraphicObject In Container.DS.Objects
				found = False
				For Each od As UndoPoint.ObjectDefinition In up.ObjectList
					If go.Id = od.ID Then found = True : Exit For
				Next
				If found = False Then
					Container.DS.Objects.Remove(go)
					GoTo next_obj
				End If
			Next
			.EndUpdate()
			.Invalidate()
		End With
		RefreshPage()

		m_Undo.RemoveAt(m_Undo.Count - 1)
		up = Nothing
		TempUndo = Nothing
		RaiseEvent UndoStateChanged(Nothing, Nothing)

	End Sub

	Public Sub ApplyRedo()
		Container.DS.SelectedItems.ClearSelections(True)
		If m_Redo.Count = 0 Then Exit Sub
		Dim up As UndoPoint = m_Redo.Item(m_Redo.Count - 1)
		' The clone shares the XML node but its ID list holds the current page; the deletion pass
		' below uses the original point's list.
		Dim rup As UndoPoint = up.Clone(Container.DS)
		modMain.fMain.Panel1("Saving State...")
		Container.DS.SelectAll(False)
		Dim undp As UndoPoint = CreatePoint(rup.Text)
		Container.DS.SelectedItems.Clear()
		m_Undo.Add(undp)
		modMain.fMain.Panel1("Applying undo...")

		With Container.DS
			.BeginUpdate()
			'restore deleted objects
			.SelectedItems.Clear()
			.SelectedObject = Nothing
			xo.ObjectsFromXMLNode(Container.DS, False, rup.ObjectsXMLNode, True, True)

			Dim found As Boolean = False
next_redo:
			For Each go As GraphicObject In Container.DS.Objects
				found = False
				For Each od As UndoPoint.ObjectDefinition In up.ObjectList
					If go.Id = od.ID Then found = True : Exit For
				Next
				If found = False Then
					Container.DS.Objects.Remove(go)
					GoTo next_redo
				End If
			Next
			.EndUpdate()
			.Invalidate()
		End With
		RefreshPage()

		m_Redo.RemoveAt(m_Redo.Count - 1)
		rup = Nothing
		TempUndo = Nothing
		RaiseEvent UndoStateChanged(Nothing, Nothing)

	End Sub
	Private Sub RefreshPage()
		' Illustrations have their data source cleared and are re-fitted to their view; each
		' object is then invalidated to repaint.
		For Each go As GraphicObject In Container.DS.Objects
			If TypeOf go Is VisualObjects.GraphicObjects.IllustrationGraphic Then
				go.DataSource = ""
				fMain.PageForm.UpdateIllustration(go)
				System.Windows.Forms.Application.DoEvents()
				CType(go, VisualObjects.GraphicObjects.IllustrationGraphic).UpdateViewSystem(True, VisualObjects.GraphicObjects.IllustrationGraphic.ScaleModes.FitToView, True)
			End If
			go.InvalidateObject()
		Next
		Container.DS.SelectAll(True)
		System.Windows.Forms.Application.DoEvents()
		Container.DS.CancelAllActions()
		System.Windows.Forms.Application.DoEvents()
	End Sub


	Public Property MaxUndoPoints() As Boolean
		Get
			If m_Undo.MaxDoPoints = 0 Then
				Return False
			Else
				Return True
			End If
		End Get
		Set(ByVal Value As Boolean)
			If Value = 0 Then Value = (m_Undo.MaxDoPoints <> 0)
			m_Undo.MaxDoPoints = Value
			m_Redo.MaxDoPoints = Value
		End Set
	End Property


	Public ReadOnly Property UndoText() As String
		Get
			If m_Undo.Count > 0 Then
				' Example: three points with the last captioned Move give "Undo up to 3 items,
				' next up: Move".
				Return String.Format("Undo up to {0} items, next up: {1}", m_Undo.Count, m_Undo.Item(m_Undo.Count - 1).Text)
			Else
				Return "Empty"
			End If
		End Get
	End Property
	Public ReadOnly Property RedoText() As String
		Get
			If m_Redo.Count > 0 Then
				Return String.Format("Redo up to {0} items, next up: {1}", m_Redo.Count, m_Redo.Item(m_Redo.Count - 1).Text)
			Else
				Return "Empty"
			End If
		End Get
	End Property
	Public ReadOnly Property CanUndo() As Boolean
		Get
			If m_Undo.Count > 0 Then Return True
			Return False
		End Get
	End Property
	Public ReadOnly Property CanRedo() As Boolean
		Get
			If m_Redo.Count > 0 Then Return True
			Return False
		End Get
	End Property

	Property Container() As frmLayout.Page
		Get
			Return page
		End Get
		Set(value As frmLayout.Page)
			page = value
		End Set
	End Property


End Class
