' Acts as a SOAP client for a remote catalog service, with one entry point per remote operation.
' Each blocking method sends its arguments through the inherited Invoke and casts the first
' element of the returned array to the declared type. Each operation also has a pair of Async
' overloads that start the call through InvokeAsync and report back through a cached callback,
' which raises the matching Completed event. The constructor sets the endpoint address. The
' shadowed Url and UseDefaultCredentials properties share a flag recording whether the caller
' chose credentials, so leaving a localhost address for a remote one turns default credentials off
' only when the caller never set them.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsProductInfo
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ProductInfoServiceSoap", [Namespace]:="http://productcatalog.example/")>  _
    Partial Public Class ProductInfoService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Callback delegates, one per remote operation, each created on the first Async call of
        ''' that operation and reused for every later one. Each points at the private
        ''' On...OperationCompleted method that turns the base-class completion argument into the
        ''' operation's event.
        ''' </summary>
        Private ServiceVersionOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetURL_MiniViewerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetURL_PhotometricViewerOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProductInfoOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetCompletionListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SearchProductsOperationCompleted As System.Threading.SendOrPostCallback
        
        Private SearchFamiliesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProductsByFamilyOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetFamilyThumbNailImageURLOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProductStructureOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetProductStructureListOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBrandAcronymOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBrandFromAcronymOperationCompleted As System.Threading.SendOrPostCallback
        
        Private GetBrandsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was chosen by the caller (True) or switched on
        ''' automatically for a localhost endpoint (False). The Url setter reads it to decide
        ''' whether it may switch default credentials off again.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' Sets the endpoint address first and then derives the credential state from it. The order
        ''' matters because the credential check inspects the URL that was just assigned.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Goes through the shadowed Url setter below. At this point the flag is still False,
            ' but the base URL has not been set yet, so the local-to-remote check does not fire.
            Me.Url = "https://www.productcatalog.example/tools/ProductInfo.asmx"
            ' An endpoint counts as local only when its host is localhost and its port is 1024 or
            ' higher (see IsLocalFileSystemWebService). Such an endpoint gets default credentials
            ' without the caller asking for them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property sets the flag to True as a side effect,
                ' so the next line must run after it to mark the choice as automatic rather than
                ' the caller's.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For the address assigned above (an https URL with the default port 443, not on
                ' localhost), this branch runs. The flag becomes True, so later Url changes never
                ' switch credentials off by themselves.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows the base Url so that pointing the proxy away from a local endpoint can undo
        ''' credentials that were enabled only because the endpoint was local.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes to MyBase directly so the explicit flag stays False. Going through
                    ' Me.UseDefaultCredentials would mark it True.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadows the base property only so that any assignment by a caller is remembered as an
        ''' explicit choice. That choice then stops the Url setter from overriding it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment counts as explicit, including one that sets the value it already
                ' had.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' Completed events, one per remote operation. Each is raised from its
        ''' On...OperationCompleted method after an Async call finishes, whether it succeeded,
        ''' failed or was cancelled. The event args carry the result together with Error, Cancelled
        ''' and the caller's userState.
        ''' </summary>
        Public Event ServiceVersionCompleted As ServiceVersionCompletedEventHandler
        
        Public Event GetURL_MiniViewerCompleted As GetURL_MiniViewerCompletedEventHandler
        
        Public Event GetURL_PhotometricViewerCompleted As GetURL_PhotometricViewerCompletedEventHandler
        
        Public Event GetProductInfoCompleted As GetProductInfoCompletedEventHandler
        
        Public Event GetCompletionListCompleted As GetCompletionListCompletedEventHandler
        
        Public Event SearchProductsCompleted As SearchProductsCompletedEventHandler
        
        Public Event SearchFamiliesCompleted As SearchFamiliesCompletedEventHandler
        
        Public Event GetProductsByFamilyCompleted As GetProductsByFamilyCompletedEventHandler
        
        Public Event GetFamilyThumbNailImageURLCompleted As GetFamilyThumbNailImageURLCompletedEventHandler
        
        Public Event GetProductStructureCompleted As GetProductStructureCompletedEventHandler
        
        Public Event GetProductStructureListCompleted As GetProductStructureListCompletedEventHandler
        
        Public Event GetBrandAcronymCompleted As GetBrandAcronymCompletedEventHandler
        
        Public Event GetBrandFromAcronymCompleted As GetBrandFromAcronymCompletedEventHandler
        
        Public Event GetBrandsCompleted As GetBrandsCompletedEventHandler
        
        ''' <summary>
        ''' The attribute ties this method to a SOAP action and namespaces with literal, wrapped
        ''' document style, and Invoke reads it when building the request. The string passed to
        ''' Invoke must equal this method's own name, because Invoke looks the method up by that
        ''' name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/ServiceVersion", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ServiceVersion() As String
            ' A zero-length argument array (upper bound -1) is passed because the operation takes
            ' no parameters.
            Dim results() As Object = Me.Invoke("ServiceVersion", New Object(-1) {})
            ' Invoke returns the deserialized response values in an array whose element 0 is the
            ' operation's return value. With Option Strict Off, CType converts it at run time and
            ' throws if the value cannot be converted.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the call with no userState. Completions of several such calls cannot be told
        ''' apart by state, and CancelAsync(Nothing) is then the only way to target them.
        ''' </summary>
        Public Overloads Sub ServiceVersionAsync()
            Me.ServiceVersionAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the completion delegate lazily, once per proxy instance, so repeated calls do
        ''' not allocate a new delegate each time.
        ''' </summary>
        Public Overloads Sub ServiceVersionAsync(ByVal userState As Object)
            If (Me.ServiceVersionOperationCompleted Is Nothing) Then
                Me.ServiceVersionOperationCompleted = AddressOf Me.OnServiceVersionOperationCompleted
            End If
            ' Returns at once. The base class later invokes the cached callback with an
            ' InvokeCompletedEventArgs that holds the results, any error, the cancel flag and the
            ' userState passed here.
            Me.InvokeAsync("ServiceVersion", New Object(-1) {}, Me.ServiceVersionOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Runs when the asynchronous ServiceVersion call ends, and turns the base-class argument
        ''' into the typed event.
        ''' </summary>
        Private Sub OnServiceVersionOperationCompleted(ByVal arg As Object)
            ' ServiceVersionCompletedEvent is the delegate field Visual Basic creates behind the
            ' event. Testing it avoids building event args when no handler is attached, and in
            ' that case the result is simply dropped.
            If (Not (Me.ServiceVersionCompletedEvent) Is Nothing) Then
                ' The cast holds because InvokeAsync always reports completion with
                ' InvokeCompletedEventArgs.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Passes Results, Error, Cancelled and UserState through unchanged. A failed or
                ' cancelled call therefore still raises the event, and handlers must check Error
                ' and Cancelled before reading the result.
                RaiseEvent ServiceVersionCompleted(Me, New ServiceVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same request and response pattern as ServiceVersion: no arguments, and a single string
        ''' is read from element 0 of the results.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetURL_MiniViewer", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetURL_MiniViewer() As String
            Dim results() As Object = Me.Invoke("GetURL_MiniViewer", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetURL_MiniViewerAsync()
            Me.GetURL_MiniViewerAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetURL_MiniViewerAsync(ByVal userState As Object)
            If (Me.GetURL_MiniViewerOperationCompleted Is Nothing) Then
                Me.GetURL_MiniViewerOperationCompleted = AddressOf Me.OnGetURL_MiniViewerOperationCompleted
            End If
            Me.InvokeAsync("GetURL_MiniViewer", New Object(-1) {}, Me.GetURL_MiniViewerOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetURL_MiniViewerCompleted only when a handler is attached, wrapping the base
        ''' completion data unchanged.
        ''' </summary>
        Private Sub OnGetURL_MiniViewerOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetURL_MiniViewerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetURL_MiniViewerCompleted(Me, New GetURL_MiniViewerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' No-argument operation returning a string, built the same way as the two operations
        ''' above.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetURL_PhotometricViewer", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetURL_PhotometricViewer() As String
            Dim results() As Object = Me.Invoke("GetURL_PhotometricViewer", New Object(-1) {})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetURL_PhotometricViewerAsync()
            Me.GetURL_PhotometricViewerAsync(Nothing)
        End Sub
        
        Public Overloads Sub GetURL_PhotometricViewerAsync(ByVal userState As Object)
            If (Me.GetURL_PhotometricViewerOperationCompleted Is Nothing) Then
                Me.GetURL_PhotometricViewerOperationCompleted = AddressOf Me.OnGetURL_PhotometricViewerOperationCompleted
            End If
            Me.InvokeAsync("GetURL_PhotometricViewer", New Object(-1) {}, Me.GetURL_PhotometricViewerOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the completion of GetURL_PhotometricViewer to its event. A call with no
        ''' subscriber leaves no trace.
        ''' </summary>
        Private Sub OnGetURL_PhotometricViewerOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetURL_PhotometricViewerCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetURL_PhotometricViewerCompleted(Me, New GetURL_PhotometricViewerCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The three arguments are placed in the request array in parameter order: QueryType,
        ''' QueryValue, FillType. Invoke pairs array entries with this method's parameters by
        ''' position, so the array and the signature must stay in the same order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetProductInfo", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductInfo(ByVal QueryType As DataQueryTypes, ByVal QueryValue As String, ByVal FillType As DataFillTypes) As ProductInfo
            Dim results() As Object = Me.Invoke("GetProductInfo", New Object() {QueryType, QueryValue, FillType})
            ' Element 0 is cast to ProductInfo. A response without a value gives Nothing rather
            ' than an error.
            Return CType(results(0),ProductInfo)
        End Function
        
        Public Overloads Sub GetProductInfoAsync(ByVal QueryType As DataQueryTypes, ByVal QueryValue As String, ByVal FillType As DataFillTypes)
            Me.GetProductInfoAsync(QueryType, QueryValue, FillType, Nothing)
        End Sub
        
        ''' <summary>
        ''' Packs the same three arguments in the same order as the blocking call, so both paths
        ''' send identical requests.
        ''' </summary>
        Public Overloads Sub GetProductInfoAsync(ByVal QueryType As DataQueryTypes, ByVal QueryValue As String, ByVal FillType As DataFillTypes, ByVal userState As Object)
            If (Me.GetProductInfoOperationCompleted Is Nothing) Then
                Me.GetProductInfoOperationCompleted = AddressOf Me.OnGetProductInfoOperationCompleted
            End If
            Me.InvokeAsync("GetProductInfo", New Object() {QueryType, QueryValue, FillType}, Me.GetProductInfoOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Wraps the GetProductInfo completion into GetProductInfoCompletedEventArgs for
        ''' subscribers, including any error raised during the call.
        ''' </summary>
        Private Sub OnGetProductInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProductInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProductInfoCompleted(Me, New GetProductInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the prefix text and the count as two request parameters and expects a string array
        ''' back. How count limits the result is decided by the remote service, not by this code.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetCompletionList", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetCompletionList(ByVal prefixText As String, ByVal count As Integer) As String()
            Dim results() As Object = Me.Invoke("GetCompletionList", New Object() {prefixText, count})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub GetCompletionListAsync(ByVal prefixText As String, ByVal count As Integer)
            Me.GetCompletionListAsync(prefixText, count, Nothing)
        End Sub
        
        ''' <summary>
        ''' Same argument order as the blocking GetCompletionList: prefixText, then count.
        ''' </summary>
        Public Overloads Sub GetCompletionListAsync(ByVal prefixText As String, ByVal count As Integer, ByVal userState As Object)
            If (Me.GetCompletionListOperationCompleted Is Nothing) Then
                Me.GetCompletionListOperationCompleted = AddressOf Me.OnGetCompletionListOperationCompleted
            End If
            Me.InvokeAsync("GetCompletionList", New Object() {prefixText, count}, Me.GetCompletionListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetCompletionListCompleted with the raw completion data. The array is read from
        ''' Results by the event args type.
        ''' </summary>
        Private Sub OnGetCompletionListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetCompletionListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetCompletionListCompleted(Me, New GetCompletionListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one search string and casts the reply to a string array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/SearchProducts", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchProducts(ByVal SearchText As String) As String()
            Dim results() As Object = Me.Invoke("SearchProducts", New Object() {SearchText})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub SearchProductsAsync(ByVal SearchText As String)
            Me.SearchProductsAsync(SearchText, Nothing)
        End Sub
        
        Public Overloads Sub SearchProductsAsync(ByVal SearchText As String, ByVal userState As Object)
            If (Me.SearchProductsOperationCompleted Is Nothing) Then
                Me.SearchProductsOperationCompleted = AddressOf Me.OnSearchProductsOperationCompleted
            End If
            ' Runs SearchProducts in the background with the single SearchText argument and the
            ' caller's userState.
            Me.InvokeAsync("SearchProducts", New Object() {SearchText}, Me.SearchProductsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion hook for SearchProducts. Without subscribers nothing is raised.
        ''' </summary>
        Private Sub OnSearchProductsOperationCompleted(ByVal arg As Object)
            If (Not (Me.SearchProductsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SearchProductsCompleted(Me, New SearchProductsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Same shape as SearchProducts, sending the same kind of request to a different operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/SearchFamilies", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SearchFamilies(ByVal SearchText As String) As String()
            Dim results() As Object = Me.Invoke("SearchFamilies", New Object() {SearchText})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub SearchFamiliesAsync(ByVal SearchText As String)
            Me.SearchFamiliesAsync(SearchText, Nothing)
        End Sub
        
        Public Overloads Sub SearchFamiliesAsync(ByVal SearchText As String, ByVal userState As Object)
            If (Me.SearchFamiliesOperationCompleted Is Nothing) Then
                Me.SearchFamiliesOperationCompleted = AddressOf Me.OnSearchFamiliesOperationCompleted
            End If
            Me.InvokeAsync("SearchFamilies", New Object() {SearchText}, Me.SearchFamiliesOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion hook for SearchFamilies, following the same pattern as the other operations.
        ''' </summary>
        Private Sub OnSearchFamiliesOperationCompleted(ByVal arg As Object)
            If (Not (Me.SearchFamiliesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SearchFamiliesCompleted(Me, New SearchFamiliesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends the integer parameter FamilyD as the only request value and returns a string
        ''' array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetProductsByFamily", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductsByFamily(ByVal FamilyD As Integer) As String()
            Dim results() As Object = Me.Invoke("GetProductsByFamily", New Object() {FamilyD})
            Return CType(results(0),String())
        End Function
        
        Public Overloads Sub GetProductsByFamilyAsync(ByVal FamilyD As Integer)
            Me.GetProductsByFamilyAsync(FamilyD, Nothing)
        End Sub
        
        Public Overloads Sub GetProductsByFamilyAsync(ByVal FamilyD As Integer, ByVal userState As Object)
            If (Me.GetProductsByFamilyOperationCompleted Is Nothing) Then
                Me.GetProductsByFamilyOperationCompleted = AddressOf Me.OnGetProductsByFamilyOperationCompleted
            End If
            Me.InvokeAsync("GetProductsByFamily", New Object() {FamilyD}, Me.GetProductsByFamilyOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Forwards the GetProductsByFamily completion to its event when a handler is attached.
        ''' </summary>
        Private Sub OnGetProductsByFamilyOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProductsByFamilyCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProductsByFamilyCompleted(Me, New GetProductsByFamilyCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends BrandAcronym and FamilyID, in that order, and returns one string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetFamilyThumbNailImageURL", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFamilyThumbNailImageURL(ByVal BrandAcronym As String, ByVal FamilyID As Integer) As String
            Dim results() As Object = Me.Invoke("GetFamilyThumbNailImageURL", New Object() {BrandAcronym, FamilyID})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetFamilyThumbNailImageURLAsync(ByVal BrandAcronym As String, ByVal FamilyID As Integer)
            Me.GetFamilyThumbNailImageURLAsync(BrandAcronym, FamilyID, Nothing)
        End Sub
        
        ''' <summary>
        ''' Keeps the BrandAcronym, FamilyID order so the asynchronous request matches the blocking
        ''' one.
        ''' </summary>
        Public Overloads Sub GetFamilyThumbNailImageURLAsync(ByVal BrandAcronym As String, ByVal FamilyID As Integer, ByVal userState As Object)
            If (Me.GetFamilyThumbNailImageURLOperationCompleted Is Nothing) Then
                Me.GetFamilyThumbNailImageURLOperationCompleted = AddressOf Me.OnGetFamilyThumbNailImageURLOperationCompleted
            End If
            Me.InvokeAsync("GetFamilyThumbNailImageURL", New Object() {BrandAcronym, FamilyID}, Me.GetFamilyThumbNailImageURLOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetFamilyThumbNailImageURLCompleted, wrapping the completion data unchanged.
        ''' </summary>
        Private Sub OnGetFamilyThumbNailImageURLOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetFamilyThumbNailImageURLCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetFamilyThumbNailImageURLCompleted(Me, New GetFamilyThumbNailImageURLCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes Brand, ProductType and Category in that order and returns a ReturnedStructure
        ''' array. The XmlArrayItem attribute with IsNullable False makes the serializer treat array
        ''' items as non-nillable elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetProductStructure", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductStructure(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String) As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ReturnedStructure()
            Dim results() As Object = Me.Invoke("GetProductStructure", New Object() {Brand, ProductType, Category})
            Return CType(results(0),ReturnedStructure())
        End Function
        
        Public Overloads Sub GetProductStructureAsync(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String)
            Me.GetProductStructureAsync(Brand, ProductType, Category, Nothing)
        End Sub
        
        ''' <summary>
        ''' Passes the three filters in the same order as the blocking call.
        ''' </summary>
        Public Overloads Sub GetProductStructureAsync(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String, ByVal userState As Object)
            If (Me.GetProductStructureOperationCompleted Is Nothing) Then
                Me.GetProductStructureOperationCompleted = AddressOf Me.OnGetProductStructureOperationCompleted
            End If
            Me.InvokeAsync("GetProductStructure", New Object() {Brand, ProductType, Category}, Me.GetProductStructureOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion hook for GetProductStructure. The typed args expose the ReturnedStructure
        ''' array.
        ''' </summary>
        Private Sub OnGetProductStructureOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProductStructureCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProductStructureCompleted(Me, New GetProductStructureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes the same three arguments as GetProductStructure but returns a single string
        ''' instead of an array of structures.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetProductStructureList", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetProductStructureList(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String) As String
            Dim results() As Object = Me.Invoke("GetProductStructureList", New Object() {Brand, ProductType, Category})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetProductStructureListAsync(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String)
            Me.GetProductStructureListAsync(Brand, ProductType, Category, Nothing)
        End Sub
        
        Public Overloads Sub GetProductStructureListAsync(ByVal Brand As String, ByVal ProductType As String, ByVal Category As String, ByVal userState As Object)
            If (Me.GetProductStructureListOperationCompleted Is Nothing) Then
                Me.GetProductStructureListOperationCompleted = AddressOf Me.OnGetProductStructureListOperationCompleted
            End If
            Me.InvokeAsync("GetProductStructureList", New Object() {Brand, ProductType, Category}, Me.GetProductStructureListOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetProductStructureListCompleted once the asynchronous call ends.
        ''' </summary>
        Private Sub OnGetProductStructureListOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetProductStructureListCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetProductStructureListCompleted(Me, New GetProductStructureListCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Sends one full brand name and returns a single string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetBrandAcronym", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBrandAcronym(ByVal FullBrandName As String) As String
            Dim results() As Object = Me.Invoke("GetBrandAcronym", New Object() {FullBrandName})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetBrandAcronymAsync(ByVal FullBrandName As String)
            Me.GetBrandAcronymAsync(FullBrandName, Nothing)
        End Sub
        
        Public Overloads Sub GetBrandAcronymAsync(ByVal FullBrandName As String, ByVal userState As Object)
            If (Me.GetBrandAcronymOperationCompleted Is Nothing) Then
                Me.GetBrandAcronymOperationCompleted = AddressOf Me.OnGetBrandAcronymOperationCompleted
            End If
            Me.InvokeAsync("GetBrandAcronym", New Object() {FullBrandName}, Me.GetBrandAcronymOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion hook for GetBrandAcronym.
        ''' </summary>
        Private Sub OnGetBrandAcronymOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBrandAcronymCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBrandAcronymCompleted(Me, New GetBrandAcronymCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes one acronym string and returns a single string, the reverse direction of
        ''' GetBrandAcronym at the interface level.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetBrandFromAcronym", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBrandFromAcronym(ByVal Acronym As String) As String
            Dim results() As Object = Me.Invoke("GetBrandFromAcronym", New Object() {Acronym})
            Return CType(results(0),String)
        End Function
        
        Public Overloads Sub GetBrandFromAcronymAsync(ByVal Acronym As String)
            Me.GetBrandFromAcronymAsync(Acronym, Nothing)
        End Sub
        
        Public Overloads Sub GetBrandFromAcronymAsync(ByVal Acronym As String, ByVal userState As Object)
            If (Me.GetBrandFromAcronymOperationCompleted Is Nothing) Then
                Me.GetBrandFromAcronymOperationCompleted = AddressOf Me.OnGetBrandFromAcronymOperationCompleted
            End If
            Me.InvokeAsync("GetBrandFromAcronym", New Object() {Acronym}, Me.GetBrandFromAcronymOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Completion hook for GetBrandFromAcronym, following the same pattern.
        ''' </summary>
        Private Sub OnGetBrandFromAcronymOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBrandFromAcronymCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBrandFromAcronymCompleted(Me, New GetBrandFromAcronymCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Takes no arguments and returns a ReturnedStructure array, with the same non-nillable
        ''' item setting as GetProductStructure.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://productcatalog.example/GetBrands", RequestNamespace:="http://productcatalog.example/", ResponseNamespace:="http://productcatalog.example/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetBrands() As <System.Xml.Serialization.XmlArrayItemAttribute(IsNullable:=false)> ReturnedStructure()
            Dim results() As Object = Me.Invoke("GetBrands", New Object(-1) {})
            Return CType(results(0),ReturnedStructure())
        End Function
        
        Public Overloads Sub GetBrandsAsync()
            Me.GetBrandsAsync(Nothing)
        End Sub
        
        ''' <summary>
        ''' Creates the GetBrands callback on first use and starts the call with an empty argument
        ''' array.
        ''' </summary>
        Public Overloads Sub GetBrandsAsync(ByVal userState As Object)
            If (Me.GetBrandsOperationCompleted Is Nothing) Then
                Me.GetBrandsOperationCompleted = AddressOf Me.OnGetBrandsOperationCompleted
            End If
            Me.InvokeAsync("GetBrands", New Object(-1) {}, Me.GetBrandsOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' Raises GetBrandsCompleted with the raw completion data when a handler is attached.
        ''' </summary>
        Private Sub OnGetBrandsOperationCompleted(ByVal arg As Object)
            If (Not (Me.GetBrandsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetBrandsCompleted(Me, New GetBrandsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Forwards to the base class. Pending Async calls started with a matching userState finish
        ''' with Cancelled set, and their Completed events still fire.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Decides whether a URL counts as a local endpoint. The constructor and the Url setter
        ''' both call it, with the new URL and the previous one.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing counts as not local, so the Url setter can call this on a base URL that was
            ' never assigned.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' Any other string must be an absolute URI, or the constructor throws here. That
            ' exception then propagates out of the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
