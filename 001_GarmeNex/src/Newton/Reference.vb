' A SOAP-over-HTTP client for a remote service that reports its version, lists items to check in
' or out for a user identified by a hashed ID, returns badge details, and checks single tools in
' or out by integer ID. FENROZACartService inherits SoapHttpClientProtocol. Each remote operation
' has a blocking method that calls Invoke and casts the returned object array, plus Async
' overloads that call InvokeAsync with a cached SendOrPostCallback. When an async call finishes,
' that callback wraps the InvokeCompletedEventArgs in a typed event-args class and raises the
' matching event; those classes rethrow any error or cancellation before handing out results.
' ToolObject and IDBadge are the XML-serialized shapes carried in responses, and the Url and
' UseDefaultCredentials shadows tie credential defaults to whether the endpoint is a localhost
' port.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace Newton

    ''' <summary>
    ''' Proxy for the named SOAP binding. Every operation below uses document/literal wrapped
    ''' messages, with the same XML namespace on both the request and the response elements.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="FENROZACartServiceSoap", [Namespace]:="http://fenronor.com/")>  _
    Public Class FENROZACartService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' One completion callback per operation. Each is created the first time its Async method
        ''' runs and is then reused for every later call of that operation.
        ''' </summary>
        Private GetVersionOperationCompleted As System.Threading.SendOrPostCallback

        Private checkInItemsOperationCompleted As System.Threading.SendOrPostCallback

        Private checkOutItemsOperationCompleted As System.Threading.SendOrPostCallback

        Private getBadgeInfoOperationCompleted As System.Threading.SendOrPostCallback

        Private checkOutToolIDOperationCompleted As System.Threading.SendOrPostCallback

        Private checkInToolIDOperationCompleted As System.Threading.SendOrPostCallback

        ''' <summary>
        ''' Records whether UseDefaultCredentials has been taken out of automatic handling. While it
        ''' is False, moving Url from a localhost endpoint to any other endpoint switches default
        ''' credentials off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean

        Public Sub New()
            MyBase.New
            Me.Url = My.MySettings.Default.NuclearSolution_Newton_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' The shadowed setter used here sets the flag to True. The next line must come
                ' after it to put the flag back to False, so that a later Url change can still
                ' undo this automatic choice.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base Url so that credential handling can react to endpoint changes. Reads
        ''' pass straight through to the base value.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property

        ''' <summary>
        ''' Any assignment from outside marks the setting as explicit, so that later Url changes no
        ''' longer alter it.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property

        ''' <summary>
        ''' Completion events for the Async methods. If no handler is attached when a call finishes,
        ''' the outcome of that call, including any error, is dropped without notice.
        ''' </summary>
        Public Event GetVersionCompleted As GetVersionCompletedEventHandler

        Public Event checkInItemsCompleted As checkInItemsCompletedEventHandler

        Public Event checkOutItemsCompleted As checkOutItemsCompletedEventHandler

        Public Event getBadgeInfoCompleted As getBadgeInfoCompletedEventHandler

        Public Event checkOutToolIDCompleted As checkOutToolIDCompletedEventHandler

        Public Event checkInToolIDCompleted As checkInToolIDCompletedEventHandler

        ''' <summary>
        ''' Blocking call with no arguments. The zero-length array New Object(-1) {} sends an empty
        ''' request body, and element 0 of the response array holds the returned string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/GetVersion", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetVersion() As String
            Dim results() As Object = Me.Invoke("GetVersion", New Object(-1) {})
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Convenience overload that passes Nothing as userState. Only one pending call with a
        ''' Nothing state can then be told apart for CancelAsync.
        ''' </summary>
        Public Overloads Sub GetVersionAsync()
            Me.GetVersionAsync(Nothing)
        End Sub

        Public Overloads Sub GetVersionAsync(ByVal userState As Object)
            ' Binds the completion callback once. The same delegate instance is then passed to
            ' every later InvokeAsync for this operation.
            If (Me.GetVersionOperationCompleted Is Nothing) Then
                Me.GetVersionOperationCompleted = AddressOf Me.OnGetVersionOperationCompleted
            End If
            Me.InvokeAsync("GetVersion", New Object(-1) {}, Me.GetVersionOperationCompleted, userState)
        End Sub

        Private Sub OnGetVersionOperationCompleted(ByVal arg As Object)
            ' The event's backing field is checked so that no event-args object is built when
            ' nobody is listening.
            If (Not (Me.GetVersionCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent GetVersionCompleted(Me, New GetVersionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Sends only the user ID hash and returns the array serialized under the "itemList"
        ''' element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/checkInItems", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkInItems(ByVal userIDHash As String) As <System.Xml.Serialization.XmlArrayAttribute("itemList")> ToolObject()
            Dim results() As Object = Me.Invoke("checkInItems", New Object() {userIDHash})
            Return CType(results(0),ToolObject())
        End Function

        Public Overloads Sub checkInItemsAsync(ByVal userIDHash As String)
            Me.checkInItemsAsync(userIDHash, Nothing)
        End Sub

        Public Overloads Sub checkInItemsAsync(ByVal userIDHash As String, ByVal userState As Object)
            If (Me.checkInItemsOperationCompleted Is Nothing) Then
                Me.checkInItemsOperationCompleted = AddressOf Me.OncheckInItemsOperationCompleted
            End If
            Me.InvokeAsync("checkInItems", New Object() {userIDHash}, Me.checkInItemsOperationCompleted, userState)
        End Sub

        Private Sub OncheckInItemsOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkInItemsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent checkInItemsCompleted(Me, New checkInItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' totalObjects and identifiedObjects behave as output-only values. Their incoming values
        ''' are never sent, because only userIDHash goes into the request array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/checkOutItems", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function checkOutItems(ByVal userIDHash As String, ByRef totalObjects As Integer, ByRef identifiedObjects As Integer) As <System.Xml.Serialization.XmlArrayAttribute("itemList")> ToolObject()
            Dim results() As Object = Me.Invoke("checkOutItems", New Object() {userIDHash})
            ' The response array holds the return value first and then the out values in declared
            ' order. That order is why index 1 and index 2 are used here.
            totalObjects = CType(results(1),Integer)
            identifiedObjects = CType(results(2),Integer)
            Return CType(results(0),ToolObject())
        End Function

        Public Overloads Sub checkOutItemsAsync(ByVal userIDHash As String)
            Me.checkOutItemsAsync(userIDHash, Nothing)
        End Sub

        ''' <summary>
        ''' The async form has no ByRef outputs. The two counts are read instead from the
        ''' totalObjects and identifiedObjects properties of the event args.
        ''' </summary>
        Public Overloads Sub checkOutItemsAsync(ByVal userIDHash As String, ByVal userState As Object)
            If (Me.checkOutItemsOperationCompleted Is Nothing) Then
                Me.checkOutItemsOperationCompleted = AddressOf Me.OncheckOutItemsOperationCompleted
            End If
            Me.InvokeAsync("checkOutItems", New Object() {userIDHash}, Me.checkOutItemsOperationCompleted, userState)
        End Sub

        Private Sub OncheckOutItemsOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkOutItemsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent checkOutItemsCompleted(Me, New checkOutItemsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Takes no arguments and returns the single IDBadge found at element 0 of the response.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/getBadgeInfo", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function getBadgeInfo() As IDBadge
            Dim results() As Object = Me.Invoke("getBadgeInfo", New Object(-1) {})
            Return CType(results(0),IDBadge)
        End Function

        Public Overloads Sub getBadgeInfoAsync()
            Me.getBadgeInfoAsync(Nothing)
        End Sub

        Public Overloads Sub getBadgeInfoAsync(ByVal userState As Object)
            If (Me.getBadgeInfoOperationCompleted Is Nothing) Then
                Me.getBadgeInfoOperationCompleted = AddressOf Me.OngetBadgeInfoOperationCompleted
            End If
            Me.InvokeAsync("getBadgeInfo", New Object(-1) {}, Me.getBadgeInfoOperationCompleted, userState)
        End Sub

        Private Sub OngetBadgeInfoOperationCompleted(ByVal arg As Object)
            If (Not (Me.getBadgeInfoCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent getBadgeInfoCompleted(Me, New getBadgeInfoCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Returns nothing, so the array from Invoke is ignored. A failure on the server or the
        ''' network still surfaces here as an exception thrown by Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/checkOutToolID", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub checkOutToolID(ByVal userIDHash As String, ByVal toolID As Integer)
            Me.Invoke("checkOutToolID", New Object() {userIDHash, toolID})
        End Sub

        Public Overloads Sub checkOutToolIDAsync(ByVal userIDHash As String, ByVal toolID As Integer)
            Me.checkOutToolIDAsync(userIDHash, toolID, Nothing)
        End Sub

        Public Overloads Sub checkOutToolIDAsync(ByVal userIDHash As String, ByVal toolID As Integer, ByVal userState As Object)
            If (Me.checkOutToolIDOperationCompleted Is Nothing) Then
                Me.checkOutToolIDOperationCompleted = AddressOf Me.OncheckOutToolIDOperationCompleted
            End If
            ' The arguments are placed in the same order as in the blocking form, hash first and
            ' tool ID second.
            Me.InvokeAsync("checkOutToolID", New Object() {userIDHash, toolID}, Me.checkOutToolIDOperationCompleted, userState)
        End Sub

        Private Sub OncheckOutToolIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkOutToolIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The plain AsyncCompletedEventArgs is used because this operation has no results
                ' to carry, only an error, a cancellation state and the user state.
                RaiseEvent checkOutToolIDCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://fenronor.com/checkInToolID", RequestNamespace:="http://fenronor.com/", ResponseNamespace:="http://fenronor.com/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub checkInToolID(ByVal userIDHash As String, ByVal toolID As Integer)
            Me.Invoke("checkInToolID", New Object() {userIDHash, toolID})
        End Sub

        Public Overloads Sub checkInToolIDAsync(ByVal userIDHash As String, ByVal toolID As Integer)
            Me.checkInToolIDAsync(userIDHash, toolID, Nothing)
        End Sub

        Public Overloads Sub checkInToolIDAsync(ByVal userIDHash As String, ByVal toolID As Integer, ByVal userState As Object)
            If (Me.checkInToolIDOperationCompleted Is Nothing) Then
                Me.checkInToolIDOperationCompleted = AddressOf Me.OncheckInToolIDOperationCompleted
            End If
            ' Mirrors checkOutToolIDAsync, but with the check-in operation name and its own
            ' callback and event.
            Me.InvokeAsync("checkInToolID", New Object() {userIDHash, toolID}, Me.checkInToolIDOperationCompleted, userState)
        End Sub

        Private Sub OncheckInToolIDOperationCompleted(ByVal arg As Object)
            If (Not (Me.checkInToolIDCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent checkInToolIDCompleted(Me, New System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub

        ''' <summary>
        ''' Cancels the pending async call that was started with this same userState object. That
        ''' call then completes with Cancelled set, and reading its results throws.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub

        ''' <summary>
        ''' Decides whether the endpoint is on this machine. The result is True only when the host
        ''' text equals "localhost", ignoring case, and the port is 1024 or higher. Null or empty
        ''' input gives False. A malformed or relative URL makes the Uri constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal serviceUrl As String) As Boolean
            If ((serviceUrl Is Nothing)  _
                        OrElse (serviceUrl Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(serviceUrl)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class

    ''' <summary>
    ''' A tool entry returned by checkInItems and checkOutItems. The serializer fills it through its
    ''' public properties.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4927"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://fenronor.com/")>  _
    Public Class ToolObject

        ''' <summary>
        ''' An integer of the same type that checkOutToolID and checkInToolID take as their toolID
        ''' argument.
        ''' </summary>
        Private toolIDField As Integer

        Private toolImageField() As Byte

        Public Property toolID() As Integer
            Get
                Return Me.toolIDField
            End Get
            Set
                Me.toolIDField = value
            End Set
        End Property

        ''' <summary>
        ''' The byte array travels as base64 text inside the XML element and is decoded back into
        ''' bytes on deserialization.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property toolImage() As Byte()
            Get
                Return Me.toolImageField
            End Get
            Set
                Me.toolImageField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Badge record returned by getBadgeInfo, serialized in the same XML namespace as the service
    ''' messages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.4927"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://fenronor.com/")>  _
    Public Class IDBadge

        ''' <summary>
        ''' A string of the same type as the userIDHash argument that the item and tool operations
        ''' take.
        ''' </summary>
        Private userIDHashField As String

        Private firstNameField As String

        Private lastNameField As String

        Private imageField() As Byte

        Public Property userIDHash() As String
            Get
                Return Me.userIDHashField
            End Get
            Set
                Me.userIDHashField = value
            End Set
        End Property

        Public Property firstName() As String
            Get
                Return Me.firstNameField
            End Get
            Set
                Me.firstNameField = value
            End Set
        End Property

        Public Property lastName() As String
            Get
                Return Me.lastNameField
            End Get
            Set
                Me.lastNameField = value
            End Set
        End Property

        ''' <summary>
        ''' The badge image is sent as base64 text and exposed here as raw bytes.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Property image() As Byte()
            Get
                Return Me.imageField
            End Get
            Set
                Me.imageField = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Carries the GetVersion outcome to event handlers. The whole response array is kept and
    ''' unpacked only when a result property is read.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GetVersionCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        ''' <summary>
        ''' Friend scope means only code in this assembly, such as the completion callbacks above,
        ''' can construct it.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As String
            Get
                ' When the call failed this throws a TargetInvocationException that wraps the
                ' error, and when it was cancelled it throws an InvalidOperationException. The
                ' results array is read only if neither happened.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),String)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class checkInItemsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Element 0 holds the tool array from the "itemList" response element.
        ''' </summary>
        Public ReadOnly Property Result() As ToolObject()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ToolObject())
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class checkOutItemsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Each property below checks for an error or cancellation on its own, so reading any one
        ''' of them can throw.
        ''' </summary>
        Public ReadOnly Property Result() As ToolObject()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ToolObject())
            End Get
        End Property

        ''' <summary>
        ''' Index 1 matches the totalObjects output of the blocking checkOutItems.
        ''' </summary>
        Public ReadOnly Property totalObjects() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Integer)
            End Get
        End Property

        ''' <summary>
        ''' Index 2 matches the identifiedObjects output of the blocking checkOutItems.
        ''' </summary>
        Public ReadOnly Property identifiedObjects() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),Integer)
            End Get
        End Property
    End Class

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class getBadgeInfoCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs

        Private results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        ''' <summary>
        ''' Returns the badge at element 0 after the same error and cancellation check as the other
        ''' results.
        ''' </summary>
        Public ReadOnly Property Result() As IDBadge
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),IDBadge)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Handler signature for GetVersionCompleted. The sender is the client instance that ran the
    ''' call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub GetVersionCompletedEventHandler(ByVal sender As Object, ByVal e As GetVersionCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub checkInItemsCompletedEventHandler(ByVal sender As Object, ByVal e As checkInItemsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub checkOutItemsCompletedEventHandler(ByVal sender As Object, ByVal e As checkOutItemsCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub getBadgeInfoCompletedEventHandler(ByVal sender As Object, ByVal e As getBadgeInfoCompletedEventArgs)

    ''' <summary>
    ''' The tool check-out and check-in handlers take the base AsyncCompletedEventArgs, because
    ''' those operations return no data.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub checkOutToolIDCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.4927")>  _
    Public Delegate Sub checkInToolIDCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
End Namespace
