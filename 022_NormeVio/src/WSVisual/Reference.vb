Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace WSVisual
    
    ''' <summary>
    ''' SOAP client for the ServiceSoap binding. Each operation has a blocking method that returns
    ''' the server's reply or throws, and an Async pair whose outcome arrives only through the
    ''' matching Completed event.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each of these nine callback fields belongs to one operation. It stays Nothing until that
        ''' operation's first Async call stores a delegate to its private On...OperationCompleted
        ''' method. InvokeAsync later calls that delegate with an InvokeCompletedEventArgs when the
        ''' call finishes, fails or is cancelled.
        ''' </summary>
        Private StartApplicationSessionOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by EndApplicationSessionAsync. Its handler raises an event that carries no result
        ''' value.
        ''' </summary>
        Private EndApplicationSessionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendApplicationErrorOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SendApplicationLogOperationCompleted As System.Threading.SendOrPostCallback
        
        Private UpdateProjectOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetEncContentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by usuploadAsync on its first call and reused for every later call.
        ''' </summary>
        Private usuploadOperationCompleted As System.Threading.SendOrPostCallback
        
        Private historyOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Filled by UploadUserPhotometricFileAsync and read only by that method on later calls.
        ''' </summary>
        Private UploadUserPhotometricFileOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False means UseDefaultCredentials was turned on automatically for a local address and
        ''' may be turned off again when Url moves away. True means the setting is left alone from
        ''' then on.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Order matters here: Url must be assigned before the locality check, because the check
        ''' reads Me.Url, and the credential flag is settled last. For example, a settings value
        ''' whose host is localhost and whose port is 8080 takes the first branch. A value on port
        ''' 80, or on any other host, takes the Else branch.
        ''' </summary>
        Public Sub New()
            ' The base constructor runs first, so the base class's defaults are in place before
            ' Url and the credential settings below change them.
            MyBase.New
            ' This goes through the shadowed setter. MyBase.Url is still Nothing at this point, so
            ' the setter changes no credentials.
            Me.Url = My.MySettings.Default.LT_InteropFileDialog_WSVisual_Service
            ' A local service gets default credentials automatically. The flag stays false so that
            ' a later change to a remote Url can undo that.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets
                ' useDefaultCredentialsSetExplicitly to True, so the next line must come after it
                ' to put the flag back to False. Swapping the two lines would leave the automatic
                ' choice pinned.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local address, the Url setter never touches credentials afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows hides the base member only when accessed through this type. Setting Url through
        ''' a base-class reference skips the credential handling above.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                ' Reads the base value, so it also shows a change made through a base-class
                ' reference that bypassed the setter below.
                Return MyBase.Url
            End Get
            Set
                ' MyBase.Url still holds the old address here, so this check must stay before the
                ' assignment below. Default credentials are dropped only when leaving a local
                ' address for a non-local one, and only if the caller never set
                ' UseDefaultCredentials.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly, not Me.UseDefaultCredentials, so this
                    ' automatic change does not count as an explicit choice. Moving back to a
                    ' local address later never turns default credentials on again; only the
                    ' constructor does that.
                    MyBase.UseDefaultCredentials = false
                End If
                ' Stored last. Trace: going from localhost on port 8080 (flag False) to a remote
                ' host drops default credentials and then stores the new Url. Going from a remote
                ' host to any address changes no credentials, because the old Url is not local.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' As with Url, this logic runs only when accessed through this type.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' The base value is written before the flag, and both writes always happen.
                ' Writing the value the property already holds still pins the flag.
                MyBase.UseDefaultCredentials = value
                ' Any explicit assignment, even False, pins the caller's choice. Later Url changes
                ' will not override it.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Each event is raised only from its operation's On...OperationCompleted callback. The
        ''' base class runs that callback through the asynchronous operation it created for the
        ''' call, so handlers see the outcome on the synchronization context that was current when
        ''' the Async method was called, such as the UI thread in a Windows Forms app.
        ''' </summary>
        Public Event StartApplicationSessionCompleted As StartApplicationSessionCompletedEventHandler
        
        ''' <summary>
        ''' Raised with plain AsyncCompletedEventArgs, because EndApplicationSession returns no
        ''' value.
        ''' </summary>
        Public Event EndApplicationSessionCompleted As EndApplicationSessionCompletedEventHandler
        
        Public Event SendApplicationErrorCompleted As SendApplicationErrorCompletedEventHandler
        
        Public Event SendApplicationLogCompleted As SendApplicationLogCompletedEventHandler
        
        Public Event UpdateProjectCompleted As UpdateProjectCompletedEventHandler
        
        Public Event GetEncContentCompleted As GetEncContentCompletedEventHandler
        
        Public Event usuploadCompleted As usuploadCompletedEventHandler
        
        Public Event historyCompleted As historyCompletedEventHandler
        
        ''' <summary>
        ''' Raised once per finished call. Attaching a handler after a call has completed does not
        ''' replay that earlier outcome.
        ''' </summary>
        Public Event UploadUserPhotometricFileCompleted As UploadUserPhotometricFileCompletedEventHandler
        
        ''' <summary>
        ''' Wrapped document/literal style: the arguments are serialized as child elements of one
        ''' request element named after the operation, and the reply is read from one response
        ''' element. The SOAP action string is sent with the request and identifies the operation to
        ''' the server.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/StartApplicationSession", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function StartApplicationSession(ByVal session As sessionBody, ByVal appKey As String) As sessionResponse
            ' The name passed to Invoke must match this method's name, which carries the SOAP
            ' action attribute. Renaming the method without renaming the string breaks the call.
            Dim results() As Object = Me.Invoke("StartApplicationSession", New Object() {session, appKey})
            ' The reply holds a single value at index 0. If the server returns another type, the
            ' cast throws.
            Return CType(results(0),sessionResponse)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState, so the Completed event reports UserState as Nothing and
        ''' the call has no distinct state for CancelAsync to match.
        ''' </summary>
        Public Overloads Sub StartApplicationSessionAsync(ByVal session As sessionBody, ByVal appKey As String)
            Me.StartApplicationSessionAsync(session, appKey, Nothing)
        End Sub
        
        Public Overloads Sub StartApplicationSessionAsync(ByVal session As sessionBody, ByVal appKey As String, ByVal userState As Object)
            ' The callback delegate is created once, on the first async call, and reused for every
            ' later call to this operation.
            If (Me.StartApplicationSessionOperationCompleted Is Nothing) Then
                ' AddressOf binds to this instance, so the stored delegate always raises events on
                ' this Service object.
                Me.StartApplicationSessionOperationCompleted = AddressOf Me.OnStartApplicationSessionOperationCompleted
            End If
            ' userState is the key CancelAsync uses to find this call, so give concurrent calls
            ' distinct states if they must be cancelled separately.
            Me.InvokeAsync("StartApplicationSession", New Object() {session, appKey}, Me.StartApplicationSessionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs once for each finished StartApplicationSessionAsync call. arg is the
        ''' InvokeCompletedEventArgs the base class builds for calls started here, which the cast
        ''' below relies on.
        ''' </summary>
        Private Sub OnStartApplicationSessionOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the completion is discarded, including any server or
            ' transport error carried in invokeArgs.Error. Async failures do not throw.
            If (Not (Me.StartApplicationSessionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState pass unchanged into the typed arguments
                ' object, which is built only when a handler is attached.
                RaiseEvent StartApplicationSessionCompleted(Me, New StartApplicationSessionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same wrapped style as the other operations. The sessionID Integer goes into the request
        ''' as given, with no check here that it came from StartApplicationSession.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/EndApplicationSession", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub EndApplicationSession(ByVal sessionID As Integer, ByVal appKey As String)
            ' The reply has no return value, so the result array is ignored. Failures still throw
            ' from Invoke.
            Me.Invoke("EndApplicationSession", New Object() {sessionID, appKey})
        End Sub
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub EndApplicationSessionAsync(ByVal sessionID As Integer, ByVal appKey As String)
            Me.EndApplicationSessionAsync(sessionID, appKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Uses the same create-once delegate pattern as StartApplicationSessionAsync. The argument
        ''' array mirrors the order the synchronous call uses.
        ''' </summary>
        Public Overloads Sub EndApplicationSessionAsync(ByVal sessionID As Integer, ByVal appKey As String, ByVal userState As Object)
            If (Me.EndApplicationSessionOperationCompleted Is Nothing) Then
                Me.EndApplicationSessionOperationCompleted = AddressOf Me.OnEndApplicationSessionOperationCompleted
            End If
            Me.InvokeAsync("EndApplicationSession", New Object() {sessionID, appKey}, Me.EndApplicationSessionOperationCompleted, userState)
        End Sub
        
        Private Sub OnEndApplicationSessionOperationCompleted(ByVal arg As Object)
            If (Not (Me.EndApplicationSessionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This operation returns no value, so plain AsyncCompletedEventArgs carries only
                ' error, cancel and state.
                RaiseEvent EndApplicationSessionCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendApplicationError", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendApplicationError(ByVal [error] As errorBody, ByVal appKey As String) As errorResponse
            ' The parameter is written [error] because Error is a Visual Basic keyword. The
            ' brackets only escape the name; the identifier is still error.
            Dim results() As Object = Me.Invoke("SendApplicationError", New Object() {[error], appKey})
            Return CType(results(0),errorResponse)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub SendApplicationErrorAsync(ByVal [error] As errorBody, ByVal appKey As String)
            Me.SendApplicationErrorAsync([error], appKey, Nothing)
        End Sub
        
        Public Overloads Sub SendApplicationErrorAsync(ByVal [error] As errorBody, ByVal appKey As String, ByVal userState As Object)
            If (Me.SendApplicationErrorOperationCompleted Is Nothing) Then
                Me.SendApplicationErrorOperationCompleted = AddressOf Me.OnSendApplicationErrorOperationCompleted
            End If
            ' The array must hold the same values in the same order as the synchronous
            ' SendApplicationError passes, because InvokeAsync serializes them using the metadata
            ' of the method named by the string.
            Me.InvokeAsync("SendApplicationError", New Object() {[error], appKey}, Me.SendApplicationErrorOperationCompleted, userState)
        End Sub
        
        Private Sub OnSendApplicationErrorOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendApplicationErrorCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The typed arguments object receives the reply array as Results, from which a
                ' handler reads the errorResponse.
                RaiseEvent SendApplicationErrorCompleted(Me, New SendApplicationErrorCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/SendApplicationLog", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SendApplicationLog(ByVal log As logBody, ByVal appKey As String) As Integer
            Dim results() As Object = Me.Invoke("SendApplicationLog", New Object() {log, appKey})
            ' The Integer comes straight from the reply's first element. Its meaning is set by the
            ' server.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub SendApplicationLogAsync(ByVal log As logBody, ByVal appKey As String)
            Me.SendApplicationLogAsync(log, appKey, Nothing)
        End Sub
        
        ''' <summary>
        ''' Each operation has its own callback field and event, so a SendApplicationLog call can
        ''' overlap calls to other operations, and each finishing call reaches only its own
        ''' handlers.
        ''' </summary>
        Public Overloads Sub SendApplicationLogAsync(ByVal log As logBody, ByVal appKey As String, ByVal userState As Object)
            If (Me.SendApplicationLogOperationCompleted Is Nothing) Then
                Me.SendApplicationLogOperationCompleted = AddressOf Me.OnSendApplicationLogOperationCompleted
            End If
            ' The name string selects the SendApplicationLog metadata, including its SOAP action
            ' and Integer return type. A misspelt name therefore fails when the call is made, not
            ' at compile time.
            Me.InvokeAsync("SendApplicationLog", New Object() {log, appKey}, Me.SendApplicationLogOperationCompleted, userState)
        End Sub
        
        Private Sub OnSendApplicationLogOperationCompleted(ByVal arg As Object)
            If (Not (Me.SendApplicationLogCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SendApplicationLogCompleted(Me, New SendApplicationLogCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UpdateProject", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UpdateProject(ByVal project As projectBody, ByVal appKey As String) As Integer
            Dim results() As Object = Me.Invoke("UpdateProject", New Object() {project, appKey})
            ' In Visual Basic, CType of Nothing to Integer yields 0. If results(0) is Nothing,
            ' this returns 0 instead of throwing.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub UpdateProjectAsync(ByVal project As projectBody, ByVal appKey As String)
            Me.UpdateProjectAsync(project, appKey, Nothing)
        End Sub
        
        Public Overloads Sub UpdateProjectAsync(ByVal project As projectBody, ByVal appKey As String, ByVal userState As Object)
            If (Me.UpdateProjectOperationCompleted Is Nothing) Then
                Me.UpdateProjectOperationCompleted = AddressOf Me.OnUpdateProjectOperationCompleted
            End If
            ' The argument array holds project then appKey, the order of UpdateProject's
            ' parameters.
            Me.InvokeAsync("UpdateProject", New Object() {project, appKey}, Me.UpdateProjectOperationCompleted, userState)
        End Sub
        
        Private Sub OnUpdateProjectOperationCompleted(ByVal arg As Object)
            If (Not (Me.UpdateProjectCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A handler reads the Integer reply from the Results array carried by the typed
                ' arguments object.
                RaiseEvent UpdateProjectCompleted(Me, New UpdateProjectCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Both arguments and the result are plain strings. Nothing here validates or transforms
        ''' them before serialization.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GetEncContent", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetEncContent(ByVal cmd As String, ByVal param As String) As String
            Dim results() As Object = Me.Invoke("GetEncContent", New Object() {cmd, param})
            ' CType of Nothing to String yields Nothing, so callers may receive Nothing when the
            ' reply element is absent.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub GetEncContentAsync(ByVal cmd As String, ByVal param As String)
            Me.GetEncContentAsync(cmd, param, Nothing)
        End Sub
        
        Public Overloads Sub GetEncContentAsync(ByVal cmd As String, ByVal param As String, ByVal userState As Object)
            If (Me.GetEncContentOperationCompleted Is Nothing) Then
                Me.GetEncContentOperationCompleted = AddressOf Me.OnGetEncContentOperationCompleted
            End If
            ' Positional arguments cmd then param, matching the synchronous GetEncContent.
            Me.InvokeAsync("GetEncContent", New Object() {cmd, param}, Me.GetEncContentOperationCompleted, userState)
        End Sub
        
        Private Sub OnGetEncContentOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetEncContentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetEncContentCompleted(Me, New GetEncContentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' usupload sends content as a String, so the file content travels as XML text.
        ''' UploadUserPhotometricFile instead sends its bytes as base64.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/usupload", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function usupload(ByVal fileName As String, ByVal content As String, ByVal LicDetID As Integer, ByVal fileDate As String) As String
            ' Values must be in the same order as the method's parameters, because they are
            ' serialized by position into the wrapped request element.
            Dim results() As Object = Me.Invoke("usupload", New Object() {fileName, content, LicDetID, fileDate})
            ' A missing reply value comes back as Nothing, not as an exception.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub usuploadAsync(ByVal fileName As String, ByVal content As String, ByVal LicDetID As Integer, ByVal fileDate As String)
            Me.usuploadAsync(fileName, content, LicDetID, fileDate, Nothing)
        End Sub
        
        Public Overloads Sub usuploadAsync(ByVal fileName As String, ByVal content As String, ByVal LicDetID As Integer, ByVal fileDate As String, ByVal userState As Object)
            If (Me.usuploadOperationCompleted Is Nothing) Then
                Me.usuploadOperationCompleted = AddressOf Me.OnusuploadOperationCompleted
            End If
            ' Four positional values, in the order the synchronous usupload passes them.
            Me.InvokeAsync("usupload", New Object() {fileName, content, LicDetID, fileDate}, Me.usuploadOperationCompleted, userState)
        End Sub
        
        Private Sub OnusuploadOperationCompleted(ByVal arg As Object)
            If (Not (Me.usuploadCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent usuploadCompleted(Me, New usuploadCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' history takes one string and returns one string. The one-element array below must stay
        ''' aligned with that single parameter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/history", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function history(ByVal content As String) As String
            Dim results() As Object = Me.Invoke("history", New Object() {content})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub historyAsync(ByVal content As String)
            Me.historyAsync(content, Nothing)
        End Sub
        
        Public Overloads Sub historyAsync(ByVal content As String, ByVal userState As Object)
            If (Me.historyOperationCompleted Is Nothing) Then
                Me.historyOperationCompleted = AddressOf Me.OnhistoryOperationCompleted
            End If
            ' Same single-element argument array as the synchronous history call.
            Me.InvokeAsync("history", New Object() {content}, Me.historyOperationCompleted, userState)
        End Sub
        
        Private Sub OnhistoryOperationCompleted(ByVal arg As Object)
            If (Not (Me.historyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent historyCompleted(Me, New historyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The XmlElementAttribute with base64Binary makes the serializer write fileBlob as base64
        ''' text, four characters for every three bytes. A 300,000-byte file becomes 400,000
        ''' characters in the request body. Because the Async overloads pass this method's name, the
        ''' attribute also governs how their fileBlob is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/UploadUserPhotometricFile", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function UploadUserPhotometricFile(ByVal userID As Integer, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal fileBlob() As Byte) As Integer
            Dim results() As Object = Me.Invoke("UploadUserPhotometricFile", New Object() {userID, fileBlob})
            ' As with UpdateProject, a Nothing in results(0) becomes 0 through CType.
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' Forwards Nothing as userState.
        ''' </summary>
        Public Overloads Sub UploadUserPhotometricFileAsync(ByVal userID As Integer, ByVal fileBlob() As Byte)
            Me.UploadUserPhotometricFileAsync(userID, fileBlob, Nothing)
        End Sub
        
        Public Overloads Sub UploadUserPhotometricFileAsync(ByVal userID As Integer, ByVal fileBlob() As Byte, ByVal userState As Object)
            If (Me.UploadUserPhotometricFileOperationCompleted Is Nothing) Then
                Me.UploadUserPhotometricFileOperationCompleted = AddressOf Me.OnUploadUserPhotometricFileOperationCompleted
            End If
            ' userID then fileBlob, the order of the synchronous method's parameters.
            Me.InvokeAsync("UploadUserPhotometricFile", New Object() {userID, fileBlob}, Me.UploadUserPhotometricFileOperationCompleted, userState)
        End Sub
        
        Private Sub OnUploadUserPhotometricFileOperationCompleted(ByVal arg As Object)
            If (Not (Me.UploadUserPhotometricFileCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' A handler reads the Integer reply from Results in the typed arguments object.
                RaiseEvent UploadUserPhotometricFileCompleted(Me, New UploadUserPhotometricFileCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the outstanding call started with this userState. Its Completed event then
        ''' reports Cancelled.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Because of Shadows, this member is reached only through the Service type. It
            ' forwards the userState unchanged, so matching a call to cancel works exactly as the
            ' base class does it.
            MyBase.CancelAsync(userState)
        End Sub
        
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Returning False early for Nothing or empty text lets the Url setter inspect the
            ' still-unset MyBase.Url during construction without building a Uri.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL throws here. Because the constructor assigns Url, a bad
            ' settings value makes construction itself fail.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Port is either the explicit port or the scheme's default, and both conditions must
            ' hold. The host check compares the host name text only and does no name resolution.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
