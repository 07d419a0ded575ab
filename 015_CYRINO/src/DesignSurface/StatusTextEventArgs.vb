' Holds one status text string, set once by the constructor and read through Text.
Namespace DesignSurface
Public Class StatusTextEventArgs

    Private m_text As String

    Public Sub New(ByVal StatusText As String)
        MyBase.New()
        m_text = StatusText
    End Sub

    Public ReadOnly Property Text() As String
        Get
            Return m_text
        End Get
    End Property

End Class
End Namespace
