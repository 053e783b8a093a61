' Forwards calls to a remote SOAP service over HTTP, with one typed public function per service
' operation returning a string, vsResult, ecData, ecMessages or Boolean. Each operation follows
' the same path: a blocking function passes its arguments to the base class Invoke and casts the
' first result, and a pair of Async overloads passes the same arguments to InvokeAsync with a
' cached callback that turns the completion data into a typed event. The endpoint is read from
' application settings at construction. The shadowed Url and UseDefaultCredentials properties
' share a flag, so default credentials turned on by the constructor for a localhost endpoint on a
' high port are turned off again when the URL moves elsewhere, unless the caller set them
' explicitly.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace tax.tc.inet.stage.ws2
    
    ''' <summary>
    ''' Names the SOAP binding that the methods below belong to; each method's SOAP action and
    ''' request and response element names are read from its own attribute at call time.
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.8.4084.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsSoap", [Namespace]:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/")>  _
    Public Class ws
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' One completion callback per operation, created the first time its Async overload runs
        ''' and reused by every later call on this instance.
        ''' </summary>
        Private IssueNumberOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AuthorizeAmountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CaptureAmountOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CaptureAmount1OperationCompleted As System.Threading.SendOrPostCallback
        
        Private SubmitCheckOperationCompleted As System.Threading.SendOrPostCallback
        
        Private CheckStatusOperationCompleted As System.Threading.SendOrPostCallback
        
        Private ValidateRoutingNumberOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RouteMessagesOperationCompleted As System.Threading.SendOrPostCallback
        
        Private AllowLiveTransactionsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Records whether UseDefaultCredentials was assigned through this class's own property.
        ''' The Url setter drops default credentials only while this is False, so a choice the
        ''' caller made explicitly survives later URL changes.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        '''<remarks/>
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowing setter below. While the base URL is
            ' still Nothing, the local check on the old value returns False and the new value is
            ' simply stored.
            Me.Url = My.MySettings.Default.WelteZa_tax_tc_inet_stage_ws2_ws
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed property sets the explicit flag to True as a side
                ' effect, so the next line must follow it to mark this choice as automatic.
                ' Swapping the two lines would stop the Url setter from ever turning these
                ' credentials off.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local starting endpoint the flag becomes True and nothing in the class
                ' resets it, so the Url setter never changes UseDefaultCredentials on such an
                ' instance.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Example: constructed against localhost on port 8080, the flag is False; setting a remote
        ''' host on port 80 then finds the old URL local, the flag False and the new URL not local,
        ''' so default credentials are switched off before the new URL is stored.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' The old URL is read through MyBase.Url before the assignment below overwrites
                ' it. AndAlso short-circuits, so the new value is parsed only when the first two
                ' tests pass.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writes the base property directly so the explicit flag stays False;
                    ' assigning through Me.UseDefaultCredentials would mark the choice as the
                    ' caller's.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Any assignment, even of the current value, marks the choice as explicit, after which URL
        ''' changes leave it alone. Because this property Shadows rather than overrides, an
        ''' assignment made through a SoapHttpClientProtocol-typed reference runs the base property
        ''' and leaves the flag unchanged.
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
        
        '''<remarks/>
        Public Event IssueNumberCompleted As IssueNumberCompletedEventHandler
        
        '''<remarks/>
        Public Event AuthorizeAmountCompleted As AuthorizeAmountCompletedEventHandler
        
        '''<remarks/>
        Public Event CaptureAmountCompleted As CaptureAmountCompletedEventHandler
        
        '''<remarks/>
        Public Event CaptureAmount1Completed As CaptureAmount1CompletedEventHandler
        
        '''<remarks/>
        Public Event SubmitCheckCompleted As SubmitCheckCompletedEventHandler
        
        '''<remarks/>
        Public Event CheckStatusCompleted As CheckStatusCompletedEventHandler
        
        '''<remarks/>
        Public Event ValidateRoutingNumberCompleted As ValidateRoutingNumberCompletedEventHandler
        
        '''<remarks/>
        Public Event RouteMessagesCompleted As RouteMessagesCompletedEventHandler
        
        '''<remarks/>
        Public Event AllowLiveTransactionsCompleted As AllowLiveTransactionsCompletedEventHandler
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/IssueNumber", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function IssueNumber(ByVal AppName As String, ByVal PropertyName As String) As String
            ' Invoke finds this method's SOAP attribute by the name given, serializes the
            ' arguments in array order as children of the wrapped request element, and blocks
            ' until the response arrives. Element 0 of the returned array is the return value. A
            ' SOAP fault comes back as an exception from Invoke rather than as a result.
            Dim results() As Object = Me.Invoke("IssueNumber", New Object() {AppName, PropertyName})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Overloads Sub IssueNumberAsync(ByVal AppName As String, ByVal PropertyName As String)
            ' Forwards with no user state, so the completion event reports UserState as Nothing.
            Me.IssueNumberAsync(AppName, PropertyName, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub IssueNumberAsync(ByVal AppName As String, ByVal PropertyName As String, ByVal userState As Object)
            ' The delegate is built once on first use and kept in the field for later calls.
            If (Me.IssueNumberOperationCompleted Is Nothing) Then
                Me.IssueNumberOperationCompleted = AddressOf Me.OnIssueNumberOperationCompleted
            End If
            ' InvokeAsync returns at once. When the call finishes, the callback is posted to the
            ' synchronization context that was current when the call started, so a call made from
            ' a UI thread raises its event on that thread.
            Me.InvokeAsync("IssueNumber", New Object() {AppName, PropertyName}, Me.IssueNumberOperationCompleted, userState)
        End Sub
        
        Private Sub OnIssueNumberOperationCompleted(ByVal arg As Object)
            ' IssueNumberCompletedEvent is the hidden delegate field Visual Basic creates for the
            ' event; testing it skips building the args object when no handler is attached. Errors
            ' and cancellation are not thrown here but are carried in the event args.
            If (Not (Me.IssueNumberCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent IssueNumberCompleted(Me, New IssueNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/AuthorizeTransaction", RequestElementName:="AuthorizeTransaction", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseElementName:="AuthorizeTransactionResponse", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AuthorizeAmount(ByVal ChargeType As ChargeType, ByVal NameOnCard As String, ByVal CardNum As String, ByVal CVV2 As String, ByVal ExpDate As String, ByVal Amount As Double, ByVal OrderID As String, ByVal BuyerIP As String, ByVal Comment As String) As <System.Xml.Serialization.XmlElementAttribute("AuthorizeTransactionResult")> vsResult
            ' Invoke looks up the attribute by the method name given here, while the request
            ' element actually sent is AuthorizeTransaction, as set by RequestElementName.
            ' Renaming the method therefore also requires changing this string. The nine values
            ' are serialized in exactly this order.
            Dim results() As Object = Me.Invoke("AuthorizeAmount", New Object() {ChargeType, NameOnCard, CardNum, CVV2, ExpDate, Amount, OrderID, BuyerIP, Comment})
            Return CType(results(0),vsResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AuthorizeAmountAsync(ByVal ChargeType As ChargeType, ByVal NameOnCard As String, ByVal CardNum As String, ByVal CVV2 As String, ByVal ExpDate As String, ByVal Amount As Double, ByVal OrderID As String, ByVal BuyerIP As String, ByVal Comment As String)
            ' Forwards all nine values unchanged with Nothing as the user state.
            Me.AuthorizeAmountAsync(ChargeType, NameOnCard, CardNum, CVV2, ExpDate, Amount, OrderID, BuyerIP, Comment, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AuthorizeAmountAsync(ByVal ChargeType As ChargeType, ByVal NameOnCard As String, ByVal CardNum As String, ByVal CVV2 As String, ByVal ExpDate As String, ByVal Amount As Double, ByVal OrderID As String, ByVal BuyerIP As String, ByVal Comment As String, ByVal userState As Object)
            If (Me.AuthorizeAmountOperationCompleted Is Nothing) Then
                Me.AuthorizeAmountOperationCompleted = AddressOf Me.OnAuthorizeAmountOperationCompleted
            End If
            ' The argument array must match the synchronous call's array in count and order,
            ' because both are serialized against the same method attribute.
            Me.InvokeAsync("AuthorizeAmount", New Object() {ChargeType, NameOnCard, CardNum, CVV2, ExpDate, Amount, OrderID, BuyerIP, Comment}, Me.AuthorizeAmountOperationCompleted, userState)
        End Sub
        
        Private Sub OnAuthorizeAmountOperationCompleted(ByVal arg As Object)
            If (Not (Me.AuthorizeAmountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results, Error, Cancelled and UserState are passed straight through from the
                ' base class's completion data; the typed args class decides how the result is
                ' read.
                RaiseEvent AuthorizeAmountCompleted(Me, New AuthorizeAmountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/AdjustAndCaptureAmount", RequestElementName:="AdjustAndCaptureAmount", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseElementName:="AdjustAndCaptureAmountResponse", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CaptureAmount(ByVal OrderID As String, ByVal Amount As Double, ByVal Notes As String) As <System.Xml.Serialization.XmlElementAttribute("AdjustAndCaptureAmountResult")> vsResult
            ' The request is sent as the AdjustAndCaptureAmount element, and the value comes back
            ' from its AdjustAndCaptureAmountResult child. The three values go out in the order
            ' order ID, amount, notes.
            Dim results() As Object = Me.Invoke("CaptureAmount", New Object() {OrderID, Amount, Notes})
            Return CType(results(0),vsResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CaptureAmountAsync(ByVal OrderID As String, ByVal Amount As Double, ByVal Notes As String)
            Me.CaptureAmountAsync(OrderID, Amount, Notes, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CaptureAmountAsync(ByVal OrderID As String, ByVal Amount As Double, ByVal Notes As String, ByVal userState As Object)
            If (Me.CaptureAmountOperationCompleted Is Nothing) Then
                Me.CaptureAmountOperationCompleted = AddressOf Me.OnCaptureAmountOperationCompleted
            End If
            ' Uses the "CaptureAmount" name, so it resolves to the three-argument overload rather
            ' than the one-argument overload below.
            Me.InvokeAsync("CaptureAmount", New Object() {OrderID, Amount, Notes}, Me.CaptureAmountOperationCompleted, userState)
        End Sub
        
        Private Sub OnCaptureAmountOperationCompleted(ByVal arg As Object)
            If (Not (Me.CaptureAmountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CaptureAmountCompleted(Me, New CaptureAmountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.WebMethodAttribute(MessageName:="CaptureAmount1"),  _
         System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/CaptureAmount", RequestElementName:="CaptureAmount", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseElementName:="CaptureAmountResponse", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CaptureAmount(ByVal OrderID As String) As <System.Xml.Serialization.XmlElementAttribute("CaptureAmountResult")> vsResult
            ' "CaptureAmount1" is the MessageName set in the WebMethod attribute, and it is how
            ' Invoke tells this one-argument overload from the three-argument CaptureAmount. On
            ' the wire the request element is still CaptureAmount.
            Dim results() As Object = Me.Invoke("CaptureAmount1", New Object() {OrderID})
            Return CType(results(0),vsResult)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CaptureAmount1Async(ByVal OrderID As String)
            ' The async members carry the 1 suffix so that this operation has its own callback,
            ' event and args type, and its completions are never raised through
            ' CaptureAmountCompleted.
            Me.CaptureAmount1Async(OrderID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CaptureAmount1Async(ByVal OrderID As String, ByVal userState As Object)
            If (Me.CaptureAmount1OperationCompleted Is Nothing) Then
                Me.CaptureAmount1OperationCompleted = AddressOf Me.OnCaptureAmount1OperationCompleted
            End If
            ' The operation name here must stay "CaptureAmount1"; passing "CaptureAmount" would
            ' pair a one-element argument array with the three-parameter method.
            Me.InvokeAsync("CaptureAmount1", New Object() {OrderID}, Me.CaptureAmount1OperationCompleted, userState)
        End Sub
        
        Private Sub OnCaptureAmount1OperationCompleted(ByVal arg As Object)
            If (Not (Me.CaptureAmount1CompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CaptureAmount1Completed(Me, New CaptureAmount1CompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/SubmitCheck", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function SubmitCheck(ByVal AppName As String, ByVal TransactionID As String, ByVal Name_On_Account As String, ByVal Routing_Number As String, ByVal Account_Number As String, ByVal Check_Number As String, ByVal Amount As Double, ByVal Comment As String) As ecData
            ' Eight values are serialized in parameter order, with the amount sent as a Double.
            ' The reply is cast to ecData, and a reply of any other type would fail the cast with
            ' an InvalidCastException.
            Dim results() As Object = Me.Invoke("SubmitCheck", New Object() {AppName, TransactionID, Name_On_Account, Routing_Number, Account_Number, Check_Number, Amount, Comment})
            Return CType(results(0),ecData)
        End Function
        
        '''<remarks/>
        Public Overloads Sub SubmitCheckAsync(ByVal AppName As String, ByVal TransactionID As String, ByVal Name_On_Account As String, ByVal Routing_Number As String, ByVal Account_Number As String, ByVal Check_Number As String, ByVal Amount As Double, ByVal Comment As String)
            Me.SubmitCheckAsync(AppName, TransactionID, Name_On_Account, Routing_Number, Account_Number, Check_Number, Amount, Comment, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub SubmitCheckAsync(ByVal AppName As String, ByVal TransactionID As String, ByVal Name_On_Account As String, ByVal Routing_Number As String, ByVal Account_Number As String, ByVal Check_Number As String, ByVal Amount As Double, ByVal Comment As String, ByVal userState As Object)
            If (Me.SubmitCheckOperationCompleted Is Nothing) Then
                Me.SubmitCheckOperationCompleted = AddressOf Me.OnSubmitCheckOperationCompleted
            End If
            ' Same eight values in the same order as the synchronous call, so both forms produce
            ' identical requests.
            Me.InvokeAsync("SubmitCheck", New Object() {AppName, TransactionID, Name_On_Account, Routing_Number, Account_Number, Check_Number, Amount, Comment}, Me.SubmitCheckOperationCompleted, userState)
        End Sub
        
        Private Sub OnSubmitCheckOperationCompleted(ByVal arg As Object)
            If (Not (Me.SubmitCheckCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent SubmitCheckCompleted(Me, New SubmitCheckCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/CheckStatus", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CheckStatus(ByVal TransactionID As String) As ecData
            ' A single transaction identifier is sent; the ecData reply is returned as
            ' deserialized.
            Dim results() As Object = Me.Invoke("CheckStatus", New Object() {TransactionID})
            Return CType(results(0),ecData)
        End Function
        
        '''<remarks/>
        Public Overloads Sub CheckStatusAsync(ByVal TransactionID As String)
            Me.CheckStatusAsync(TransactionID, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub CheckStatusAsync(ByVal TransactionID As String, ByVal userState As Object)
            If (Me.CheckStatusOperationCompleted Is Nothing) Then
                Me.CheckStatusOperationCompleted = AddressOf Me.OnCheckStatusOperationCompleted
            End If
            ' Completion is reported through CheckStatusCompleted, with the user state echoed back
            ' so that concurrent status checks can be told apart.
            Me.InvokeAsync("CheckStatus", New Object() {TransactionID}, Me.CheckStatusOperationCompleted, userState)
        End Sub
        
        Private Sub OnCheckStatusOperationCompleted(ByVal arg As Object)
            If (Not (Me.CheckStatusCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CheckStatusCompleted(Me, New CheckStatusCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/ValidateRoutingNumber", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function ValidateRoutingNumber(ByVal Routing_Number As String) As ecData
            ' Sends only the routing number string, with no local format check, and returns the
            ' service's ecData reply.
            Dim results() As Object = Me.Invoke("ValidateRoutingNumber", New Object() {Routing_Number})
            Return CType(results(0),ecData)
        End Function
        
        '''<remarks/>
        Public Overloads Sub ValidateRoutingNumberAsync(ByVal Routing_Number As String)
            Me.ValidateRoutingNumberAsync(Routing_Number, Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub ValidateRoutingNumberAsync(ByVal Routing_Number As String, ByVal userState As Object)
            If (Me.ValidateRoutingNumberOperationCompleted Is Nothing) Then
                Me.ValidateRoutingNumberOperationCompleted = AddressOf Me.OnValidateRoutingNumberOperationCompleted
            End If
            ' The callback reaches OnValidateRoutingNumberOperationCompleted, which raises an
            ' event only when a handler is attached.
            Me.InvokeAsync("ValidateRoutingNumber", New Object() {Routing_Number}, Me.ValidateRoutingNumberOperationCompleted, userState)
        End Sub
        
        Private Sub OnValidateRoutingNumberOperationCompleted(ByVal arg As Object)
            If (Not (Me.ValidateRoutingNumberCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent ValidateRoutingNumberCompleted(Me, New ValidateRoutingNumberCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/RouteMessages", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RouteMessages() As ecMessages
            ' New Object(-1) {} is a zero-length array, so the wrapped request element is sent
            ' with no children.
            Dim results() As Object = Me.Invoke("RouteMessages", New Object(-1) {})
            Return CType(results(0),ecMessages)
        End Function
        
        '''<remarks/>
        Public Overloads Sub RouteMessagesAsync()
            Me.RouteMessagesAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub RouteMessagesAsync(ByVal userState As Object)
            If (Me.RouteMessagesOperationCompleted Is Nothing) Then
                Me.RouteMessagesOperationCompleted = AddressOf Me.OnRouteMessagesOperationCompleted
            End If
            ' Takes no operation arguments, so only the user state distinguishes one pending call
            ' from another.
            Me.InvokeAsync("RouteMessages", New Object(-1) {}, Me.RouteMessagesOperationCompleted, userState)
        End Sub
        
        Private Sub OnRouteMessagesOperationCompleted(ByVal arg As Object)
            If (Not (Me.RouteMessagesCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RouteMessagesCompleted(Me, New RouteMessagesCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://ws2.stage.billing.example:8030/ws/PaymentService.ws/AllowLiveTransactions", RequestNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", ResponseNamespace:="http://ws2.stage.billing.example:8030/ws/PaymentService.ws/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function AllowLiveTransactions() As Boolean
            Dim results() As Object = Me.Invoke("AllowLiveTransactions", New Object(-1) {})
            ' results(0) holds a boxed Boolean, which CType unboxes for the caller.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Overloads Sub AllowLiveTransactionsAsync()
            Me.AllowLiveTransactionsAsync(Nothing)
        End Sub
        
        '''<remarks/>
        Public Overloads Sub AllowLiveTransactionsAsync(ByVal userState As Object)
            If (Me.AllowLiveTransactionsOperationCompleted Is Nothing) Then
                Me.AllowLiveTransactionsOperationCompleted = AddressOf Me.OnAllowLiveTransactionsOperationCompleted
            End If
            ' Sends an empty request, like the synchronous form; the Boolean reaches the handler
            ' through AllowLiveTransactionsCompletedEventArgs.
            Me.InvokeAsync("AllowLiveTransactions", New Object(-1) {}, Me.AllowLiveTransactionsOperationCompleted, userState)
        End Sub
        
        Private Sub OnAllowLiveTransactionsOperationCompleted(ByVal arg As Object)
            ' As with the other handlers, nothing happens when no subscriber is attached, and the
            ' reply is then discarded.
            If (Not (Me.AllowLiveTransactionsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent AllowLiveTransactionsCompleted(Me, New AllowLiveTransactionsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        '''<remarks/>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' Cancels the pending async call started with this same userState object. That call
            ' then completes with Cancelled set to True in its event args instead of a result.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Returns True only for a URL whose host is localhost, compared case-insensitively, on a
        ''' port of 1024 or above. For example, a localhost URL with port 8080 gives True, while a
        ''' localhost http URL with no port falls back to port 80 and gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' Nothing returns False here before any parsing, so an unset URL counts as non-local.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A non-empty value that is not an absolute URI throws UriFormatException, so a bad
            ' settings value makes the constructor throw.
            Dim wsUri As System.Uri = New System.Uri(url)
            ' Both tests must hold; a remote host on a high port, or localhost on a port below
            ' 1024, falls through to False.
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
