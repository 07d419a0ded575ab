' Describes the records and completion notifications of a SOAP product-information web service
' client. ProductInfo and ReturnedStructure are payload types that the XML serializer fills from
' responses. DataFillTypes and DataQueryTypes are option enums that the serializer writes as their
' member names. Each operation has a delegate and an AsyncCompletedEventArgs subclass that carry
' its outcome to a handler. The return value sits in slot 0 of an Object array, and each Result
' getter checks for an error or cancellation and throws instead of returning. Property names,
' casing and types define the XML element mapping, so they must match the service contract.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsProductInfo
    
    ''' <summary>
    ''' A flat record for one product as the service returns it. XmlType puts it in the service's
    ''' XML namespace, and that namespace must match the response's namespace for elements to bind.
    ''' Serializable also lets runtime serialization copy its private fields. An element missing
    ''' from a response leaves its field at the default: 0 for numbers and Nothing for strings and
    ''' arrays. No code relates the lengths of the array properties, so a caller pairing
    ''' KeywordNames(i) with KeywordValues(i) must check both bounds.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://visual-3d.com/")>  _
    Public Class ProductInfo
        Inherits Object
        
        ''' <summary>
        ''' Integer with default 0, so a response that omits this element and one that sends an
        ''' explicit 0 look the same to callers.
        ''' </summary>
        Private photometryIDField As Integer
        
        ''' <summary>
        ''' Kept as plain text; nothing in this class checks that the value parses as a GUID.
        ''' </summary>
        Private gUIDField As String
        
        Private fileNameField As String
        
        Private manufacField As String
        
        Private brandAcronymField As String
        
        Private lumCatField As String
        
        Private luminaireField As String
        
        Private lampField As String
        
        ''' <summary>
        ''' A count that cannot be Nothing, so a missing element shows up only as 0, the same as a
        ''' real zero.
        ''' </summary>
        Private numberLampsField As Integer
        
        ''' <summary>
        ''' Single holds about seven significant digits. For example, 123456789 is stored as
        ''' 123456792, because Single values at that size are spaced 8 apart.
        ''' </summary>
        Private lampLumensField As Single
        
        Private lampWattageField As Single
        
        Private lampTypeField As String
        
        Private inputWattsField As Single
        
        ''' <summary>
        ''' Text, not a number, although numeric neighbours such as LampWattage are Single.
        ''' Arithmetic on it needs a parse, which fails on non-numeric text and on Nothing when the
        ''' element is absent.
        ''' </summary>
        Private ballastFactorField As String
        
        Private cutoffField As String
        
        Private efficiencyField As String
        
        Private distributionField As String
        
        ''' <summary>
        ''' Whatever text the service sends for this element is held whole in this one String, in
        ''' memory with the rest of the record.
        ''' </summary>
        Private ixraRixFileContentsField As String
        
        ''' <summary>
        ''' Array fields stay Nothing, not empty, when the response omits them. Loops over
        ''' KeywordNames and the other arrays therefore need a Nothing check first.
        ''' </summary>
        Private keywordNamesField() As String
        
        Private keywordValuesField() As String
        
        Private infoLinkNamesField() As String
        
        Private infoLinkValuesField() As String
        
        Private infoLinkDescriptionField() As String
        
        ''' <summary>
        ''' Integer array: an omitted element leaves Nothing here, while entries of a present array
        ''' that carry no value read as 0.
        ''' </summary>
        Private infoLinkFlagField() As Integer
        
        Private familyIDField As Integer
        
        ''' <summary>
        ''' The serializer uses each property name as the XML element name. Renaming PhotometryID or
        ''' a sibling stops that element from binding, and the field silently stays at its default,
        ''' because unknown elements are skipped rather than raising an error.
        ''' </summary>
        Public Property PhotometryID() As Integer
            Get
                Return Me.photometryIDField
            End Get
            Set
                Me.photometryIDField = value
            End Set
        End Property
        
        Public Property GUID() As String
            Get
                Return Me.gUIDField
            End Get
            Set
                Me.gUIDField = value
            End Set
        End Property
        
        Public Property FileName() As String
            Get
                Return Me.fileNameField
            End Get
            Set
                Me.fileNameField = value
            End Set
        End Property
        
        Public Property Manufac() As String
            Get
                Return Me.manufacField
            End Get
            Set
                Me.manufacField = value
            End Set
        End Property
        
        Public Property BrandAcronym() As String
            Get
                Return Me.brandAcronymField
            End Get
            Set
                Me.brandAcronymField = value
            End Set
        End Property
        
        Public Property LumCat() As String
            Get
                Return Me.lumCatField
            End Get
            Set
                Me.lumCatField = value
            End Set
        End Property
        
        Public Property Luminaire() As String
            Get
                Return Me.luminaireField
            End Get
            Set
                Me.luminaireField = value
            End Set
        End Property
        
        Public Property Lamp() As String
            Get
                Return Me.lampField
            End Get
            Set
                Me.lampField = value
            End Set
        End Property
        
        Public Property NumberLamps() As Integer
            Get
                Return Me.numberLampsField
            End Get
            Set
                Me.numberLampsField = value
            End Set
        End Property
        
        Public Property LampLumens() As Single
            Get
                Return Me.lampLumensField
            End Get
            Set
                Me.lampLumensField = value
            End Set
        End Property
        
        Public Property LampWattage() As Single
            Get
                Return Me.lampWattageField
            End Get
            Set
                Me.lampWattageField = value
            End Set
        End Property
        
        Public Property LampType() As String
            Get
                Return Me.lampTypeField
            End Get
            Set
                Me.lampTypeField = value
            End Set
        End Property
        
        Public Property InputWatts() As Single
            Get
                Return Me.inputWattsField
            End Get
            Set
                Me.inputWattsField = value
            End Set
        End Property
        
        Public Property BallastFactor() As String
            Get
                Return Me.ballastFactorField
            End Get
            Set
                Me.ballastFactorField = value
            End Set
        End Property
        
        Public Property Cutoff() As String
            Get
                Return Me.cutoffField
            End Get
            Set
                Me.cutoffField = value
            End Set
        End Property
        
        Public Property Efficiency() As String
            Get
                Return Me.efficiencyField
            End Get
            Set
                Me.efficiencyField = value
            End Set
        End Property
        
        Public Property Distribution() As String
            Get
                Return Me.distributionField
            End Get
            Set
                Me.distributionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The element name follows this property's exact casing, IXRARIXFileContents, not the
        ''' field's camel-case spelling, and XML names are case-sensitive.
        ''' </summary>
        Public Property IXRARIXFileContents() As String
            Get
                Return Me.ixraRixFileContentsField
            End Get
            Set
                Me.ixraRixFileContentsField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Get returns the stored array itself, so a caller that writes into its elements changes
        ''' this record. Set likewise keeps the caller's array, not a copy.
        ''' </summary>
        Public Property KeywordNames() As String()
            Get
                Return Me.keywordNamesField
            End Get
            Set
                Me.keywordNamesField = value
            End Set
        End Property
        
        Public Property KeywordValues() As String()
            Get
                Return Me.keywordValuesField
            End Get
            Set
                Me.keywordValuesField = value
            End Set
        End Property
        
        Public Property InfoLinkNames() As String()
            Get
                Return Me.infoLinkNamesField
            End Get
            Set
                Me.infoLinkNamesField = value
            End Set
        End Property
        
        Public Property InfoLinkValues() As String()
            Get
                Return Me.infoLinkValuesField
            End Get
            Set
                Me.infoLinkValuesField = value
            End Set
        End Property
        
        Public Property InfoLinkDescription() As String()
            Get
                Return Me.infoLinkDescriptionField
            End Get
            Set
                Me.infoLinkDescriptionField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Integer array; its length is not checked against the other InfoLink arrays anywhere in
        ''' this class.
        ''' </summary>
        Public Property InfoLinkFlag() As Integer()
            Get
                Return Me.infoLinkFlagField
            End Get
            Set
                Me.infoLinkFlagField = value
            End Set
        End Property
        
        Public Property FamilyID() As Integer
            Get
                Return Me.familyIDField
            End Get
            Set
                Me.familyIDField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The serializer writes these options as the member-name text, such as FillDetailsOnly, not as
    ''' numbers. Renaming a member changes what goes over the wire. Reordering members changes only
    ''' the numeric values that VB code sees.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://visual-3d.com/"),  _
     System.SerializableAttribute()>  _
    Public Enum DataFillTypes
        
        ''' <summary>
        ''' Value 0, so a DataFillTypes variable that is never assigned means FillAll.
        ''' </summary>
        FillAll
        
        FillDetailsOnly
        
        FillDetailsAndKeywordsOnly
        
        FillIXRARIXFileOnly
        
        FillInfoLinksOnly
    End Enum
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://visual-3d.com/"),  _
     System.SerializableAttribute()>  _
    Public Enum DataQueryTypes
        
        ''' <summary>
        ''' Value 0, the default for an unassigned DataQueryTypes variable; FromGUID is 1 and
        ''' FromFileName is 2.
        ''' </summary>
        FromPhotometryID
        
        FromGUID
        
        FromFileName
    End Enum
    
    ''' <summary>
    ''' A record of three fields that the GetProductStructure and GetBrands completions return in
    ''' arrays. Absent elements leave Value and Tag as Nothing and level as 0.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.3752.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://visual-3d.com/")>  _
    Public Class ReturnedStructure
        Inherits Object
        
        Private valueField As String
        
        Private tagField As String
        
        Private levelField As Integer
        
        ''' <summary>
        ''' The property name Value differs from the setter's implicit value parameter only in case,
        ''' and VB treats them as the same identifier. Inside Set, value is the incoming argument,
        ''' so the assignment below stores that argument into valueField.
        ''' </summary>
        Public Property Value() As String
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
        
        Public Property Tag() As String
            Get
                Return Me.tagField
            End Get
            Set
                Me.tagField = value
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer matches this lower-case name as the element name. Changing it to Level
        ''' stops binding and silently leaves 0.
        ''' </summary>
        Public Property level() As Integer
            Get
                Return Me.levelField
            End Get
            Set
                Me.levelField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Handler signature for one operation's completion: sender is the object that raises the
    ''' event, and e carries the outcome.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub ServiceVersionCompletedEventHandler(ByVal sender As Object, ByVal e As ServiceVersionCompletedEventArgs)
    
    ''' <summary>
    ''' Completion arguments for ServiceVersion. The base class holds Error, Cancelled and
    ''' UserState, and this class adds only the typed Result. DebuggerStepThrough makes the debugger
    ''' step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ServiceVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Raw return values of the call; slot 0 holds the operation's result and is the only slot
        ''' read.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' Declared Friend, so only code in the same assembly can build these arguments; handlers
        ''' receive them already built.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            ' The base constructor stores the exception and cancelled flag that
            ' RaiseExceptionIfNecessary checks before any Result read.
            MyBase.New(exception, cancelled, userState)
            ' Keeps the caller's array by reference; no copy is made.
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                ' Throws TargetInvocationException wrapping Error if the call failed, or otherwise
                ' InvalidOperationException if it was cancelled. Result is therefore readable only
                ' after success, so handlers should test Error and Cancelled before touching it.
                Me.RaiseExceptionIfNecessary
                ' Reads slot 0, so an empty array throws IndexOutOfRangeException and a Nothing
                ' array throws NullReferenceException. CType from Object to String goes through
                ' the VB runtime's conversion, so a numeric value would come back as its text
                ' rather than failing.
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetURL_MiniViewerCompletedEventHandler(ByVal sender As Object, ByVal e As GetURL_MiniViewerCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetURL_MiniViewer; they follow the same String-from-slot-0 pattern as
    ''' ServiceVersion, with the same guard.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetURL_MiniViewerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetURL_PhotometricViewerCompletedEventHandler(ByVal sender As Object, ByVal e As GetURL_PhotometricViewerCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetURL_PhotometricViewer. The result is again a single String, which is
    ''' Nothing if the response carried none.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetURL_PhotometricViewerCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetProductInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetProductInfoCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetProductInfo, the only completion here whose Result is a single ProductInfo
    ''' record.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetProductInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ProductInfo
            Get
                Me.RaiseExceptionIfNecessary
                ' CType to a class acts as a reference cast: Nothing passes through, and an object
                ' of another type throws InvalidCastException. Fields the response did not fill
                ' read as their defaults, as described on ProductInfo.
                Return CType(Me.results(0),ProductInfo)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetCompletionListCompletedEventHandler(ByVal sender As Object, ByVal e As GetCompletionListCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetCompletionList, whose result is a String array. The handler may receive
    ''' Nothing as well as an empty array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetCompletionListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                ' The array cast succeeds only if slot 0 holds a String() or Nothing; an array of
                ' any other element type throws InvalidCastException.
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SearchProductsCompletedEventHandler(ByVal sender As Object, ByVal e As SearchProductsCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for SearchProducts, a String array result with the same cast and guard rules as
    ''' GetCompletionList.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchProductsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub SearchFamiliesCompletedEventHandler(ByVal sender As Object, ByVal e As SearchFamiliesCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for SearchFamilies, a String array result; it is read only after the error and
    ''' cancellation check passes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class SearchFamiliesCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetProductsByFamilyCompletedEventHandler(ByVal sender As Object, ByVal e As GetProductsByFamilyCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetProductsByFamily. The String array comes straight from slot 0, with no
    ''' filtering of Nothing entries.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetProductsByFamilyCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetFamilyThumbNailImageURLCompletedEventHandler(ByVal sender As Object, ByVal e As GetFamilyThumbNailImageURLCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetFamilyThumbNailImageURL, a single String result read through the same
    ''' guarded slot-0 path.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetFamilyThumbNailImageURLCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetProductStructureCompletedEventHandler(ByVal sender As Object, ByVal e As GetProductStructureCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetProductStructure, whose result is an array of ReturnedStructure
    ''' Value/Tag/level triples.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetProductStructureCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnedStructure()
            Get
                Me.RaiseExceptionIfNecessary
                ' Entries are not filtered, so a handler that reads Value or Tag from each element
                ' should allow for a Nothing entry and for a Nothing array.
                Return CType(Me.results(0),ReturnedStructure())
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetProductStructureListCompletedEventHandler(ByVal sender As Object, ByVal e As GetProductStructureListCompletedEventArgs)
    
    ''' <summary>
    ''' Unlike GetProductStructure, this completion yields one String rather than a
    ''' ReturnedStructure array, so the two results cannot be handled interchangeably.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetProductStructureListCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetBrandAcronymCompletedEventHandler(ByVal sender As Object, ByVal e As GetBrandAcronymCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetBrandAcronym, a single String result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBrandAcronymCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetBrandFromAcronymCompletedEventHandler(ByVal sender As Object, ByVal e As GetBrandFromAcronymCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetBrandFromAcronym, a single String result with the same guard as the other
    ''' String completions.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBrandFromAcronymCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0")>  _
    Public Delegate Sub GetBrandsCompletedEventHandler(ByVal sender As Object, ByVal e As GetBrandsCompletedEventArgs)
    
    ''' <summary>
    ''' Arguments for GetBrands, which, like GetProductStructure, delivers a ReturnedStructure
    ''' array.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.3752.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetBrandsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnedStructure()
            Get
                Me.RaiseExceptionIfNecessary
                ' Returns the very array held in slot 0. All handlers of one event share the same
                ' arguments object, so changes one handler makes to the elements are visible to
                ' the next.
                Return CType(Me.results(0),ReturnedStructure())
            End Get
        End Property
    End Class
End Namespace
