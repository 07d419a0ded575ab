' Event data for a selection change, holding the graphic object that became selected; the
' constructor sets it once and the property only reads it.
Namespace DesignSurface
Public Class SelectionChangedEventArgs
    Inherits System.EventArgs

    Private m_SelectedObject As CYRINO.GraphicObjects.GraphicObject

    Public Sub New(ByVal selectedObject As CYRINO.GraphicObjects.GraphicObject)
        MyBase.New()
        m_SelectedObject = selectedObject
    End Sub

    Public ReadOnly Property SelectedObject() As CYRINO.GraphicObjects.GraphicObject
        Get
            Return m_SelectedObject
        End Get
    End Property
End Class
End Namespace
