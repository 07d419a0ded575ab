' The message types and completion events of the WSVisual.Service proxy (Reference.vb). The request and reply
' bodies carry no fields here and the event arguments no Result: no caller fills or reads them.
Namespace WSVisual

    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class sessionBody : End Class
    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class sessionResponse : End Class
    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class errorBody : End Class
    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class errorResponse : End Class
    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class logBody : End Class
    <System.Xml.Serialization.XmlType([Namespace]:="http://tempuri.org/")> Public Class projectBody : End Class

    ''' <summary>
    ''' Handlers for this event get the base AsyncCompletedEventArgs, which carries only Error,
    ''' Cancelled and UserState.
    ''' </summary>
    Public Delegate Sub EndApplicationSessionCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    Public Delegate Sub StartApplicationSessionCompletedEventHandler(ByVal sender As Object, ByVal e As StartApplicationSessionCompletedEventArgs)
    ''' <summary>
    ''' Each subclass below exists only so that its own delegate has a distinct argument type, and
    ''' each behaves exactly like the base class.
    ''' </summary>
    Public Class StartApplicationSessionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' The results array is accepted and dropped, and only the exception, cancel flag and user
        ''' state reach the base constructor, which handlers then read as Error, Cancelled and
        ''' UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub SendApplicationErrorCompletedEventHandler(ByVal sender As Object, ByVal e As SendApplicationErrorCompletedEventArgs)
    Public Class SendApplicationErrorCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' Being Friend, this constructor can be called only from code in the same assembly, so
        ''' handlers outside it receive these args but cannot create them.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub SendApplicationLogCompletedEventHandler(ByVal sender As Object, ByVal e As SendApplicationLogCompletedEventArgs)
    Public Class SendApplicationLogCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' A null exception with cancelled False means the call completed.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub UpdateProjectCompletedEventHandler(ByVal sender As Object, ByVal e As UpdateProjectCompletedEventArgs)
    Public Class UpdateProjectCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' The userState object handed back here lets a handler tell apart overlapping calls of the
        ''' same operation.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub GetEncContentCompletedEventHandler(ByVal sender As Object, ByVal e As GetEncContentCompletedEventArgs)
    Public Class GetEncContentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' The same pass-through as above applies, so no decrypted or fetched content reaches the
        ''' handler.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub usuploadCompletedEventHandler(ByVal sender As Object, ByVal e As usuploadCompletedEventArgs)
    Public Class usuploadCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' The constructor again just forwards exception, cancellation and user state.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub historyCompletedEventHandler(ByVal sender As Object, ByVal e As historyCompletedEventArgs)
    Public Class historyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' Because the array is dropped, a handler learns only whether the history call failed or
        ''' was cancelled.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

    Public Delegate Sub UploadUserPhotometricFileCompletedEventHandler(ByVal sender As Object, ByVal e As UploadUserPhotometricFileCompletedEventArgs)
    Public Class UploadUserPhotometricFileCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        ''' <summary>
        ''' For the photometric upload a handler can check e.Error before treating the upload as
        ''' done, since the args carry no reply to confirm it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
        End Sub
    End Class

End Namespace
