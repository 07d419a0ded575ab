' Event data holding a single path, set in the constructor and readable only through Path.
Imports System.Windows

Public Class SelectionChangedEventArgs
    Inherits EventArgs

    Private m_Path As String
    Public Sub New(ByVal Path As String)
        MyBase.New()
        m_Path = Path
    End Sub
    Public ReadOnly Property Path As String
        Get
            Return m_Path
        End Get
    End Property
End Class
