''' <summary>
''' A user control that shows the properties of the current selection in a property grid, with a
''' caption label above it. Callers pass in either a single object with a caption or a design
''' surface. For a design surface, the number of selected items decides whether one object is shown,
''' the grid is cleared, or a bold count appears. Both entry points do nothing while IsVisible is
''' false. The last object bound is kept so RefreshProperties can rebind it. Edits made in the grid
''' mark the main form dirty, flag the selected design object as changed and repaint the surface.
''' </summary>
Public Class ctlProperties

    Inherits System.Windows.Forms.UserControl


#Region "  Class Level Variables and Constants  "

    ''' <summary>
    ''' While False, both SetObject overloads return at once, so the grid keeps whatever it showed
    ''' before.
    ''' </summary>
    Protected m_isVisible As Boolean = False
    ''' <summary>
    ''' The object last bound to the grid; RefreshProperties rebinds it and SetNothing clears it.
    ''' </summary>
    Protected m_LastObject As Object = Nothing
    ''' <summary>
    ''' Set by the grid's Enter and Leave handlers, so it reflects whether the grid holds focus.
    ''' </summary>
    Public isFocused As Boolean = False

#End Region

#Region "  Properties  "

    Public Property IsVisible() As Boolean
        Get
            Return m_isVisible
        End Get
        Set(ByVal Value As Boolean)
            m_isVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' Passes straight through to the grid's Enabled state.
    ''' </summary>
    Public Property EditEnable() As Boolean
        Get
            Return AdvPropertyGrid1.Enabled
        End Get
        Set(ByVal Value As Boolean)
            AdvPropertyGrid1.Enabled = Value
        End Set
    End Property

#End Region

#Region "  Methods  "

    Public Sub RefreshProperties()
        Try
            With AdvPropertyGrid1
                .SelectedObject = m_LastObject
                .Refresh()
            End With
        Catch ex As Exception
        End Try
    End Sub

    Public Sub SetObject(ByVal obj As Object, ByVal lblName As String)

        If Not IsVisible Then Exit Sub
        ' Remembered before the Nothing check; a Nothing object, or a failure while binding, ends
        ' in SetNothing, which clears it again.
        m_LastObject = obj
        If IsNothing(obj) Then
            SetNothing()
            Exit Sub
        End If

        Try

            ObjLabel.Text = lblName
            AdvPropertyGrid1.SelectedObject = obj
            ' Resets the caption to regular weight, undoing the bold used for multi-item
            ' selections.
            ObjLabel.Font = New Font(ObjLabel.Font, FontStyle.Regular)

        Catch ex As Exception
            SetNothing()
        End Try
        AdvPropertyGrid1.Refresh()
    End Sub

    Public Sub SetObject(ByVal DS As CYRINO.DesignSurface.DesignSurface)
        If Not IsVisible Then Exit Sub
        If DS Is Nothing Then Exit Sub

        ' Selection count picks the display: 0 clears, 1 shows that object, and more clears the
        ' grid and shows a count, e.g. three items give "Selected 3 Items" in bold.
        If DS.SelectedItems.Count = 0 Then
            SetNothing()
        ElseIf DS.SelectedItems.Count = 1 Then
            Try

                ObjLabel.Text = DS.SelectedObject.Name
                AdvPropertyGrid1.SelectedObject = DS.SelectedObject
                m_LastObject = AdvPropertyGrid1.SelectedObject
                ObjLabel.Font = New Font(ObjLabel.Font, FontStyle.Regular)
            Catch ex As Exception
                SetNothing()
            End Try
        Else
            SetNothing()
            ObjLabel.Text = "Selected " & DS.SelectedItems.Count & " Items"
            ObjLabel.Font = New Font(ObjLabel.Font, FontStyle.Bold)
        End If
        AdvPropertyGrid1.Refresh()


    End Sub

    ''' <summary>
    ''' Clears the caption, the grid and the remembered object together, so RefreshProperties has
    ''' nothing left to rebind.
    ''' </summary>
    Private Sub SetNothing()
        ObjLabel.Text = ""
        AdvPropertyGrid1.SelectedObject = Nothing
        AdvPropertyGrid1.Refresh()
        m_LastObject = Nothing
    End Sub

#End Region

 
    Private Sub AdvPropertyGrid1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvPropertyGrid1.Leave
        isFocused = False
    End Sub

    Private Sub AdvPropertyGrid1_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdvPropertyGrid1.Enter
        isFocused = True
    End Sub

    Private Sub ctlProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      

    End Sub

    Private Sub ctlProperties_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged

        ' Keeps equal side margins: e.g. control width 200 with label Left 4 gives a label width
        ' of 192.
        Me.ObjLabel.Width = Me.Width - (Me.ObjLabel.Left * 2)

        Me.AdvPropertyGrid1.Width = Me.ObjLabel.Width
        ' Leaves a bottom margin equal to the grid's left offset.
        Me.AdvPropertyGrid1.Height = Me.Height - (Me.AdvPropertyGrid1.Top + Me.AdvPropertyGrid1.Left)
    End Sub

    Private Sub AdvPropertyGrid1_PropertyValueChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles AdvPropertyGrid1.PropertyValueChanged
        'update toolbar properties when a property value changes in the grid

        Try
            fMain.ToolBars.UpdateToolBarStatus(fMain.ToolBars.LastEditorKey, fMain.ToolBars.m_LastSelectedbject, True)
            ' After refreshing the toolbar, marks the main form dirty and flags the selected
            ' design object as changed, then invalidates the selection and raises a paint event so
            ' the surface shows the new value.
            fMain.IsDirty = True
            fMain.SelectedPage.DS.SelectedObject.HasChanges = True

            fMain.SelectedPage.DS.SelectedItems.InvalidateObjects()
            fMain.SelectedPage.DS.ThrowPaintEvent()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub AdvPropertyGrid1_PropertyValueChanging(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.PropertyValueChangingEventArgs) Handles AdvPropertyGrid1.PropertyValueChanging
    End Sub
End Class
