Namespace DesignSurface
''' <summary>
''' ObjectEditorChanged - fired during a manipulation either changing something, updating, start or end
'''</summary>
Public Class ObjectEditorChanged
    Inherits System.EventArgs
    Private m_UpdateType As StatusTypes
    Private m_SelectedObject As CYRINO.GraphicObjects.GraphicObject
    Private m_Message As String
    ''' <summary>
    ''' Stays -1 when the four-argument constructor is used. Only the five-argument constructor
    ''' supplies an index.
    ''' </summary>
    Private m_ImageIndex As Integer = -1  'allows user to transmit imageIndex for special cases
    Private m_ShowProperties As Boolean = False

    ''' <summary>
    ''' The callout editor raises Updating on mouse down and Changed after each successful command.
    ''' The names at the end are the other names the editors and the Print Editor use for those same values.
    ''' </summary>
    Public Enum StatusTypes
        Started
        Updating
        Changed
        Invalidate
        Ended
        UpdateStatus
        ShowPropertyUI
        Scrolling
        Notification
        Cancel_Tool_Edit
        CommitChanges
        New_Item_Created
        TextMessage
        UserCancel
        beginChanges
        objectUpdated
        showDialog
        UserComplete = Changed
        UserHover = UpdateStatus
        Selected = Updating
        EndChanges = Changed
        PropertyChanged = Updating
    End Enum

    ''' <summary>
    ''' Leaves ImageIndex at -1, so handlers can tell that no image index was sent.
    ''' </summary>
    Public Sub New(ByVal UpdateType As StatusTypes, ByVal Selection As CYRINO.GraphicObjects.GraphicObject, _
                   ByVal StatusMessage As String, ByVal ShowProperties As Boolean)
        MyBase.New()
        m_UpdateType = UpdateType
        m_SelectedObject = Selection
        m_Message = StatusMessage
        m_ShowProperties = ShowProperties
    End Sub
    ''' <summary>
    ''' Same as the four-argument constructor, but also carries an image index.
    ''' </summary>
    Public Sub New(ByVal UpdateType As StatusTypes, ByVal Selection As CYRINO.GraphicObjects.GraphicObject, _
                   ByVal StatusMessage As String, ByVal ShowProperties As Boolean, ByVal ImgIndex As Integer)
        MyBase.New()
        m_UpdateType = UpdateType
        m_SelectedObject = Selection
        m_Message = StatusMessage
        m_ShowProperties = ShowProperties
        m_ImageIndex = ImgIndex

    End Sub

    Public ReadOnly Property ImageIndex() As Integer
        Get
            Return m_ImageIndex
        End Get
    End Property
    Public ReadOnly Property Type() As StatusTypes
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
    Public ReadOnly Property ShowProperties() As Boolean
        Get
            Return m_ShowProperties
        End Get
    End Property
End Class
End Namespace
