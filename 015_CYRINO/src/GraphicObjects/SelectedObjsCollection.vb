' Holds the currently selected graphic objects of one design surface, tracks which one has
' keyboard focus and which is hovered, and draws their selection marks. The FocusedObject setter
' is the central path. It commits and opens undo points on the surface, reduces the list to one
' item when multi-select is off, and raises the surface's selection events. The collection's
' methods keep each object's IsSelected and IsFocused flags in step with membership, and clearing
' the underlying list always drops the focused reference through OnClearComplete.
Imports System.Drawing.Drawing2D
Imports CYRINO.DesignSurface
Namespace GraphicObjects
<Serializable()> _
Public Class SelectedObjsCollection
    Inherits CollectionBase

    Protected m_FocusedObject As GraphicObject
    Protected m_HoveredObject As GraphicObject
    Protected m_DesignSurface As CYRINO.DesignSurface.DesignSurface
    Public Property HoveredObject As GraphicObject
        Get
            Return m_HoveredObject
        End Get
        Set(ByVal value As GraphicObject)
            m_HoveredObject = value
        End Set
    End Property

    Public Sub InvalidateObjects()
        For Each objLine As GraphicObject In Me
            objLine.InvalidateObject() 'It will auto-redraw next time the objects paint's are called
        Next
    End Sub
    ''' <summary>
    ''' Draws in a fixed order: first the selection outlines of unfocused items, then the hover
    ''' mark, then the focused item's selection, editor and grippers, so the focused item's handles
    ''' end up on top. The graphics transform is saved and restored, so the scale and page offset
    ''' applied here do not leak to the caller.
    ''' </summary>
    Public Sub DrawSelectedObjects(ByVal g As Graphics, ByVal Scale As Single, ByVal PageRect As Rectangle)
        Dim objLine As GraphicObject
        Dim state As GraphicsContainer
        Dim savedTransform As System.Drawing.Drawing2D.Matrix
        savedTransform = g.Transform
        state = g.BeginContainer()

        g.ScaleTransform(Scale, Scale)
        g.TranslateTransform(PageRect.X * 0.96, PageRect.Y * 0.96)

        'First draw the selection

        For Each objLine In Me
            If m_FocusedObject IsNot objLine Then objLine.DrawSelection(g, False, Scale)
        Next


        If Not IsNothing(m_HoveredObject) Then m_HoveredObject.DrawHover(g, Scale)

        'Now the grippers/editor
        For Each objLine In Me
            If m_FocusedObject Is objLine Then
                objLine.DrawSelection(g, True, Scale)
                If Not IsNothing(objLine.Editor) Then objLine.Editor.Draw(g)

                objLine.GripperItems.DrawGrippers(g, Scale)
            End If
        Next

        g.EndContainer(state)
        g.Transform = savedTransform
        savedTransform.Dispose()

    End Sub
    Public Property FocusedObject As GraphicObject
        Get
            Return Me.m_FocusedObject
        End Get
        Set(ByVal value As GraphicObject)
            ' IsFocused is cleared on every item other than the value being assigned, and is then
            ' set only on the new value.
            Dim objLine As GraphicObject
            For Each objLine In Me
                If objLine IsNot value Then objLine.IsFocused = False
            Next


            ' Re-assigning the current focus does nothing beyond the flag reset above. No undo
            ' point and no event is produced.
            If value IsNot m_FocusedObject Then
                If Not m_FocusedObject Is Nothing Then
                    ' Pending edits on the object losing focus are committed as one undo step
                    ' before focus moves.
                    If m_FocusedObject.HasChanges Then
                        m_DesignSurface.Undo_CommitPoint(m_FocusedObject.Name & " Modified")
                        m_FocusedObject.HasChanges = False
                    End If
                End If

                m_FocusedObject = value

                If Not IsNothing(m_FocusedObject) Then
                    If Not m_DesignSurface.AllowMultiSelect Then
                        For Each objLine In Me
                            objLine.IsFocused = False
                            objLine.IsSelected = False
                        Next
                        List.Clear()
                        ' List.Clear runs OnClearComplete, which sets m_FocusedObject to Nothing,
                        ' so the new value is stored again here.
                        m_FocusedObject = value
                    End If
                    If Not Contains(m_FocusedObject) Then Add(m_FocusedObject)
                    m_FocusedObject.IsFocused = True
                    ' No undo point is opened while a new object is being placed.
                    If m_DesignSurface.DragType <> Enums.GripTypes.PlaceNew Then
                        m_DesignSurface.Undo_StartPoint(m_FocusedObject.Name & " Modified")
                    End If

                End If
                ' The selection-changed event is raised for Nothing too, so clearing focus is also
                ' reported.
                m_DesignSurface.RaiseSelectionChanged(value)
                If value IsNot Nothing Then m_DesignSurface.RaiseObjectEditorChanged(New DesignSurface.ObjectEditorChanged(DesignSurface.ObjectEditorChanged.StatusTypes.Selected, value, "", False))

            End If

        End Set
    End Property

    ''' <summary>
    ''' An invalid index returns Nothing instead of throwing.
    ''' </summary>
    Public Function Item(ByVal Index As Integer) As GraphicObject
        Try
            Return DirectCast(Me.List.Item(Index), GraphicObject)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Marks the object selected before storing it. Nothing is ignored and not added.
    ''' </summary>
    Public Function Add(ByVal value As GraphicObject) As Integer
        If Not IsNothing(value) Then
            value.IsSelected = True
            Return (List.Add(value))
        End If
    End Function
    Public Sub AddRange(ByVal value As GraphicObject())
        Dim I As Integer
        For I = 0 To value.Length - 1
            value(I).IsSelected = True
            Me.Add(value(I))
        Next
    End Sub
    ''' <summary>
    ''' With ThrowEvent the focus is cleared through the FocusedObject setter, which commits pending
    ''' undo changes and raises the selection event. Without it the field is cleared silently.
    ''' </summary>
    Public Sub ClearSelections(Optional ThrowEvent As Boolean = True)
        If ThrowEvent Then
            Me.FocusedObject = Nothing
        Else
            m_FocusedObject = Nothing
        End If
        Dim objLine As GraphicObject
        For Each objLine In Me
            objLine.IsFocused = False
            objLine.IsSelected = False
        Next
        List.Clear()

    End Sub
    Public Sub ClearSelectionsNotFocused()
        ' The focused item is kept before the list is cleared and is then the only item selected.
        Dim ObjClone As GraphicObject = m_FocusedObject
        Dim objLine As GraphicObject
        For Each objLine In Me
            objLine.IsFocused = False
            objLine.IsSelected = False
        Next
        ' Clearing also resets m_FocusedObject through OnClearComplete, which is why it is
        ' restored at the end. This method relies on a focused object being set, since the saved
        ' reference is used directly.
        List.Clear()

        List.Add(ObjClone)
        ObjClone.IsSelected = True
        ObjClone.IsFocused = True
        m_FocusedObject = ObjClone
    End Sub

    Public Function Contains(ByVal value As GraphicObject) As Boolean
        Return List.Contains(value)
    End Function

    Public Function IndexOf(ByVal value As GraphicObject) As Integer
        Return List.IndexOf(value)
    End Function

    Public Sub Insert(ByVal index As Integer, ByVal value As GraphicObject)

        value.IsSelected = True
        List.Insert(index, value)

    End Sub
    ''' <summary>
    ''' Flags are cleared before removal. The focused reference is not changed here.
    ''' </summary>
    Public Sub Remove(ByVal value As GraphicObject)
        value.IsFocused = False
        value.IsSelected = False
        List.Remove(value)

    End Sub

    Protected Overrides Sub OnClearComplete()
        m_FocusedObject = Nothing
        MyBase.OnClearComplete()

    End Sub

    Public Sub New(ByVal DS As CYRINO.DesignSurface.DesignSurface)
        Me.m_DesignSurface = DS
    End Sub


End Class
End Namespace
