' Carries one status update from the design surface: its kind, the graphic object involved, a
' message, a point and a single-precision amount. The constructor fixes all five values and only
' read-only properties expose them, so a handler cannot replace what other handlers receive.
Namespace DesignSurface
''' <summary>
''' StatusUpdateEventArgs
''' </summary>
Public Class StatusUpdateEventArgs
    Inherits System.EventArgs
    Private m_UpdateType As StatusUpdateType
    Private m_SelectedObject As CYRINO.GraphicObjects.GraphicObject
    Private m_Message As String
    Private m_Coord As System.Drawing.Point
    Private m_Amount As Single

    ''' <summary>
    ''' Coord is a Point structure, so the stored value is a copy of the caller's point; Selection
    ''' and StatusMessage are stored as given, with no check for Nothing.
    ''' </summary>
    Public Sub New(ByVal UpdateType As StatusUpdateType, ByVal Selection As CYRINO.GraphicObjects.GraphicObject, ByVal StatusMessage As String, ByVal Coord As Point, ByVal Amt As Single)
        MyBase.New()
        m_UpdateType = UpdateType
        m_SelectedObject = Selection
        m_Message = StatusMessage
        m_Coord = Coord
        m_Amount = Amt
    End Sub

    Public ReadOnly Property Type() As StatusUpdateType
        Get
            Return m_UpdateType
        End Get
    End Property

    Public ReadOnly Property SelectedObject() As CYRINO.GraphicObjects.GraphicObject
        Get
            Return m_SelectedObject
        End Get
    End Property

    Public ReadOnly Property Message() As String
        Get
            Return m_Message
        End Get
    End Property

    Public ReadOnly Property Coordinates() As System.Drawing.Point
        Get
            Return m_Coord
        End Get
    End Property

    Public ReadOnly Property Amount() As Single
        Get
            Return m_Amount
        End Get
    End Property
End Class
End Namespace
