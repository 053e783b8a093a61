Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace PartnerService
    
    ''' <summary>
    ''' The binding name and namespace here, plus each method's action and namespaces, must agree
    ''' with what the service expects, or calls fail at the service.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="PartnerWebSvcsSoap", [Namespace]:="http://tempuri.org/")>  _
    Public Class PartnerWebSvcs
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Each operation has its own completion callback, so results of different operations never
        ''' reach the wrong event.
        ''' </summary>
        Private CalcConvenienceFeeOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Like the field above, this stays Nothing until the first CalcConvenienceFeeByAmountAsync
        ''' call assigns it, and it is then reused for every later call of that operation.
        ''' </summary>
        Private CalcConvenienceFeeByAmountOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' MakePaymentAsync assigns this lazily and hands it to InvokeAsync as the callback for
        ''' MakePayment requests only.
        ''' </summary>
        Private MakePaymentOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' PayCitationsAsync fills this on its first call. PayCitationsSecure has its own field
        ''' below, so the two payment paths raise separate events even though their inputs overlap.
        ''' </summary>
        Private PayCitationsOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Only PayCitationsSecureAsync reads and writes this field.
        ''' </summary>
        Private PayCitationsSecureOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' This is kept apart from PayCitationsOperationCompleted because PayCitation sends one
        ''' Citation instead of an array and raises its own event.
        ''' </summary>
        Private PayCitationOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' GenerateTokenAsync assigns this field, and no other operation reads it.
        ''' </summary>
        Private GenerateTokenOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' Becomes True once a caller sets UseDefaultCredentials, or at construction when the URL
        ''' is not local. From then on the Url setter leaves the credentials alone.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        ''' <summary>
        ''' The constructor only sets the endpoint and the starting credential state. No request is
        ''' sent until one of the operation methods is called.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Url is read from application settings, so the endpoint can be changed in the config
            ' file without a rebuild.
            Me.Url = Global.FENRIZA.Excise.Remoting.My.MySettings.Default.ExciseDataLayer_PartnerService_PartnerWebSvcs
            ' A localhost URL on port 1024 or higher gets the current Windows credentials
            ' automatically. The flag stays False so that pointing Url elsewhere later removes
            ' those credentials again.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Going through the shadowed property sets the explicit flag to True as a side
                ' effect. The next line must follow this one, or the flag would remain True.
                Me.UseDefaultCredentials = true
                ' Resetting the flag after the assignment marks these credentials as automatic, so
                ' the Url setter may still clear them later.
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' When the starting URL is not local, the credentials keep whatever the base class
                ' holds, and the Url setter will not clear them from then on.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' This uses Shadows, not Overrides. Code that holds this object through a
        ''' SoapHttpClientProtocol or WebClientProtocol reference reaches the base Url directly and
        ''' skips the credential logic below.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' This test reads the old URL, so it must run before MyBase.Url is assigned.
                ' Default credentials are dropped only when moving from a local URL to a non-local
                ' one and no caller has set UseDefaultCredentials.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' The value is written to MyBase so the explicit flag stays False, because
                    ' going through Me.UseDefaultCredentials would mark it as set by a caller.
                    ' Example: the proxy is built with a URL for host localhost on port 8080, so
                    ' credentials are on and the flag is False. Url is then set to a remote host.
                    ' The old URL is local, the flag is False and the new URL is not local, so the
                    ' credentials are turned off.
                    MyBase.UseDefaultCredentials = false
                End If
                ' When the test above reaches the new URL and that URL is malformed, the exception
                ' prevents this assignment and the old URL stays in place.
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' This is shadowed like Url, so a reference typed as the base class sets the base property
        ''' without touching the flag.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                ' Any explicit assignment, True or False, stops the Url setter from changing this
                ' value afterwards.
                MyBase.UseDefaultCredentials = value
                ' Only the constructor ever sets the flag back to False. One explicit assignment
                ' therefore fixes the behaviour for the rest of the object's lifetime.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        ''' <summary>
        ''' This event is raised only from OnCalcConvenienceFeeOperationCompleted, after a
        ''' CalcConvenienceFeeAsync call finishes. The synchronous CalcConvenienceFee never raises
        ''' it.
        ''' </summary>
        Public Event CalcConvenienceFeeCompleted As CalcConvenienceFeeCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised only when a CalcConvenienceFeeByAmountAsync call completes and at
        ''' least one handler is attached at that moment.
        ''' </summary>
        Public Event CalcConvenienceFeeByAmountCompleted As CalcConvenienceFeeByAmountCompletedEventHandler
        
        ''' <summary>
        ''' A handler attached after MakePaymentAsync is called, but before the call completes,
        ''' still receives the result, because the check for handlers runs at completion time.
        ''' </summary>
        Public Event MakePaymentCompleted As MakePaymentCompletedEventHandler
        
        ''' <summary>
        ''' This event fires for PayCitationsAsync only. PayCitationsSecureAsync reports through the
        ''' next event instead.
        ''' </summary>
        Public Event PayCitationsCompleted As PayCitationsCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised from OnPayCitationsSecureOperationCompleted alone.
        ''' </summary>
        Public Event PayCitationsSecureCompleted As PayCitationsSecureCompletedEventHandler
        
        ''' <summary>
        ''' This event carries results of the single-citation PayCitationAsync call, not the
        ''' array-based PayCitationsAsync call.
        ''' </summary>
        Public Event PayCitationCompleted As PayCitationCompletedEventHandler
        
        ''' <summary>
        ''' This event is raised once per completed GenerateTokenAsync call, provided a handler is
        ''' attached.
        ''' </summary>
        Public Event GenerateTokenCompleted As GenerateTokenCompletedEventHandler
        
        ''' <summary>
        ''' Wrapped with Literal means the parameters travel as child elements of a request element
        ''' named after the method, in the tempuri.org namespace. The first string is sent as the
        ''' SOAPAction.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CalcConvenienceFee", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CalcConvenienceFee(ByVal CitationList() As Citation) As Double
            ' Invoke serializes this array by position against the method's parameters, so the
            ' order must match the signature. A SOAP fault or transport error is thrown from here
            ' rather than returned.
            Dim results() As Object = Me.Invoke("CalcConvenienceFee", New Object() {CitationList})
            ' Element 0 holds the return value; the cast throws if the reply cannot convert to
            ' Double.
            Return CType(results(0),Double)
        End Function
        
        ''' <summary>
        ''' This overload passes Nothing as userState, so a handler cannot tell this call apart from
        ''' others by its state object.
        ''' </summary>
        Public Overloads Sub CalcConvenienceFeeAsync(ByVal CitationList() As Citation)
            Me.CalcConvenienceFeeAsync(CitationList, Nothing)
        End Sub
        
        Public Overloads Sub CalcConvenienceFeeAsync(ByVal CitationList() As Citation, ByVal userState As Object)
            ' The delegate is created once per proxy instance and reused for every later call of
            ' this operation.
            If (Me.CalcConvenienceFeeOperationCompleted Is Nothing) Then
                Me.CalcConvenienceFeeOperationCompleted = AddressOf Me.OnCalcConvenienceFeeOperationCompleted
            End If
            ' Returns at once. The result arrives through CalcConvenienceFeeCompleted, raised on
            ' the synchronization context captured when the call started.
            Me.InvokeAsync("CalcConvenienceFee", New Object() {CitationList}, Me.CalcConvenienceFeeOperationCompleted, userState)
        End Sub
        
        ''' <summary>
        ''' InvokeAsync was given this method as the callback, and arg carries the completion data
        ''' for exactly one call.
        ''' </summary>
        Private Sub OnCalcConvenienceFeeOperationCompleted(ByVal arg As Object)
            ' With no handler attached, the result is discarded silently, including any error or
            ' cancellation.
            If (Not (Me.CalcConvenienceFeeCompletedEvent) Is Nothing) Then
                ' InvokeAsync hands its callback an InvokeCompletedEventArgs, so this cast holds
                ' for every call routed here.
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The four completion fields are copied unchanged into the operation's own
                ' argument type. Handlers should inspect Error and Cancelled before reading a
                ' result.
                RaiseEvent CalcConvenienceFeeCompleted(Me, New CalcConvenienceFeeCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' The binding settings match CalcConvenienceFee. Only the action and the request element
        ''' differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/CalcConvenienceFeeByAmount", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function CalcConvenienceFeeByAmount(ByVal dblAmount As Double, ByVal strUsername As String, ByVal strPassword As String) As Double
            ' strUsername and strPassword are ordinary parameters in the SOAP body. They are
            ' separate from the HTTP-level credentials that UseDefaultCredentials governs.
            Dim results() As Object = Me.Invoke("CalcConvenienceFeeByAmount", New Object() {dblAmount, strUsername, strPassword})
            ' As with CalcConvenienceFee, element 0 is the return value, converted to Double by
            ' the cast.
            Return CType(results(0),Double)
        End Function
        
        ''' <summary>
        ''' This overload forwards with Nothing as userState.
        ''' </summary>
        Public Overloads Sub CalcConvenienceFeeByAmountAsync(ByVal dblAmount As Double, ByVal strUsername As String, ByVal strPassword As String)
            Me.CalcConvenienceFeeByAmountAsync(dblAmount, strUsername, strPassword, Nothing)
        End Sub
        
        Public Overloads Sub CalcConvenienceFeeByAmountAsync(ByVal dblAmount As Double, ByVal strUsername As String, ByVal strPassword As String, ByVal userState As Object)
            If (Me.CalcConvenienceFeeByAmountOperationCompleted Is Nothing) Then
                Me.CalcConvenienceFeeByAmountOperationCompleted = AddressOf Me.OnCalcConvenienceFeeByAmountOperationCompleted
            End If
            ' The argument order matches the synchronous call. Any reordering must be made in both
            ' places, or the two forms send different element values.
            Me.InvokeAsync("CalcConvenienceFeeByAmount", New Object() {dblAmount, strUsername, strPassword}, Me.CalcConvenienceFeeByAmountOperationCompleted, userState)
        End Sub
        
        Private Sub OnCalcConvenienceFeeByAmountOperationCompleted(ByVal arg As Object)
            ' The ...Event field is the event's delegate list under VB naming. It is Nothing while
            ' no handler is attached.
            If (Not (Me.CalcConvenienceFeeByAmountCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent CalcConvenienceFeeByAmountCompleted(Me, New CalcConvenienceFeeByAmountCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' MakePayment is the only operation here that takes a separate dblCourtAmount alongside a
        ''' PaymentInfo.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MakePayment", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MakePayment(ByVal strDescription As String, ByVal strPurchaserName As String, ByVal strReceiptNumber As String, ByVal dblCourtAmount As Double, ByVal objPayment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String) As AuthorizationReturn
            ' The order must mirror the signature. Swapping strPurchaserName and strReceiptNumber,
            ' both strings, would still compile but send each value under the other's element
            ' name.
            Dim results() As Object = Me.Invoke("MakePayment", New Object() {strDescription, strPurchaserName, strReceiptNumber, dblCourtAmount, objPayment, strUsername, strPassword})
            ' XmlSerializer deserializes element 0 into AuthorizationReturn. PayCitations,
            ' PayCitationsSecure, PayCitation and GenerateToken share this return type.
            Return CType(results(0),AuthorizationReturn)
        End Function
        
        ''' <summary>
        ''' This overload supplies Nothing as userState and otherwise passes all seven values
        ''' through unchanged.
        ''' </summary>
        Public Overloads Sub MakePaymentAsync(ByVal strDescription As String, ByVal strPurchaserName As String, ByVal strReceiptNumber As String, ByVal dblCourtAmount As Double, ByVal objPayment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String)
            Me.MakePaymentAsync(strDescription, strPurchaserName, strReceiptNumber, dblCourtAmount, objPayment, strUsername, strPassword, Nothing)
        End Sub
        
        ''' <summary>
        ''' This overload is the one to use when several MakePayment calls are in flight and the
        ''' handler must match each result to its request.
        ''' </summary>
        Public Overloads Sub MakePaymentAsync(ByVal strDescription As String, ByVal strPurchaserName As String, ByVal strReceiptNumber As String, ByVal dblCourtAmount As Double, ByVal objPayment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String, ByVal userState As Object)
            If (Me.MakePaymentOperationCompleted Is Nothing) Then
                Me.MakePaymentOperationCompleted = AddressOf Me.OnMakePaymentOperationCompleted
            End If
            ' This array must match the one built in MakePayment element for element, or the async
            ' request carries different data from the synchronous one.
            Me.InvokeAsync("MakePayment", New Object() {strDescription, strPurchaserName, strReceiptNumber, dblCourtAmount, objPayment, strUsername, strPassword}, Me.MakePaymentOperationCompleted, userState)
        End Sub
        
        Private Sub OnMakePaymentOperationCompleted(ByVal arg As Object)
            ' With no MakePaymentCompleted handler, the reply, including any error, is dropped
            ' here.
            If (Not (Me.MakePaymentCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event's sender is this proxy, so one handler can serve several proxy
                ' instances.
                RaiseEvent MakePaymentCompleted(Me, New MakePaymentCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Unlike PayCitationsSecure, this action carries no username or password. Only the
        ''' citations and the payment details are sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PayCitations", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PayCitations(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo) As AuthorizationReturn
            ' Nothing here checks the array's length or contents, so an empty CitationList still
            ' produces a request.
            Dim results() As Object = Me.Invoke("PayCitations", New Object() {CitationList, Payment})
            Return CType(results(0),AuthorizationReturn)
        End Function
        
        ''' <summary>
        ''' This overload forwards to the three-argument form with Nothing as userState.
        ''' </summary>
        Public Overloads Sub PayCitationsAsync(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo)
            Me.PayCitationsAsync(CitationList, Payment, Nothing)
        End Sub
        
        Public Overloads Sub PayCitationsAsync(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo, ByVal userState As Object)
            If (Me.PayCitationsOperationCompleted Is Nothing) Then
                Me.PayCitationsOperationCompleted = AddressOf Me.OnPayCitationsOperationCompleted
            End If
            ' The citations go first and the payment second, matching PayCitations.
            Me.InvokeAsync("PayCitations", New Object() {CitationList, Payment}, Me.PayCitationsOperationCompleted, userState)
        End Sub
        
        Private Sub OnPayCitationsOperationCompleted(ByVal arg As Object)
            ' A completion with no attached handler ends here silently.
            If (Not (Me.PayCitationsCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The arguments carry this call's Results, Error, Cancelled and UserState into
                ' PayCitationsCompleted.
                RaiseEvent PayCitationsCompleted(Me, New PayCitationsCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This action takes the same inputs as PayCitations plus strUsername and strPassword,
        ''' appended after Payment in both the signature and the argument arrays.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PayCitationsSecure", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PayCitationsSecure(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String) As AuthorizationReturn
            Dim results() As Object = Me.Invoke("PayCitationsSecure", New Object() {CitationList, Payment, strUsername, strPassword})
            Return CType(results(0),AuthorizationReturn)
        End Function
        
        ''' <summary>
        ''' This overload forwards to the five-argument form with Nothing as userState.
        ''' </summary>
        Public Overloads Sub PayCitationsSecureAsync(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String)
            Me.PayCitationsSecureAsync(CitationList, Payment, strUsername, strPassword, Nothing)
        End Sub
        
        Public Overloads Sub PayCitationsSecureAsync(ByVal CitationList() As Citation, ByVal Payment As PaymentInfo, ByVal strUsername As String, ByVal strPassword As String, ByVal userState As Object)
            If (Me.PayCitationsSecureOperationCompleted Is Nothing) Then
                Me.PayCitationsSecureOperationCompleted = AddressOf Me.OnPayCitationsSecureOperationCompleted
            End If
            ' The argument order must stay identical to PayCitationsSecure's synchronous array.
            Me.InvokeAsync("PayCitationsSecure", New Object() {CitationList, Payment, strUsername, strPassword}, Me.PayCitationsSecureOperationCompleted, userState)
        End Sub
        
        Private Sub OnPayCitationsSecureOperationCompleted(ByVal arg As Object)
            ' Completions with no handler attached are discarded without surfacing an error.
            If (Not (Me.PayCitationsSecureCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' Results reach only PayCitationsSecureCompleted, never PayCitationsCompleted,
                ' because each operation has its own callback.
                RaiseEvent PayCitationsSecureCompleted(Me, New PayCitationsSecureCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This action takes one Citation where PayCitations takes an array. The two post to
        ''' separate actions but both return AuthorizationReturn.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/PayCitation", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PayCitation(ByVal objCitation As Citation, ByVal Payment As PaymentInfo) As AuthorizationReturn
            ' Element 0 of the reply is cast on the next line, and a fault is thrown from this
            ' Invoke call.
            Dim results() As Object = Me.Invoke("PayCitation", New Object() {objCitation, Payment})
            Return CType(results(0),AuthorizationReturn)
        End Function
        
        ''' <summary>
        ''' This overload forwards with Nothing as userState.
        ''' </summary>
        Public Overloads Sub PayCitationAsync(ByVal objCitation As Citation, ByVal Payment As PaymentInfo)
            Me.PayCitationAsync(objCitation, Payment, Nothing)
        End Sub
        
        Public Overloads Sub PayCitationAsync(ByVal objCitation As Citation, ByVal Payment As PaymentInfo, ByVal userState As Object)
            If (Me.PayCitationOperationCompleted Is Nothing) Then
                Me.PayCitationOperationCompleted = AddressOf Me.OnPayCitationOperationCompleted
            End If
            ' The single citation and the payment are sent in signature order.
            Me.InvokeAsync("PayCitation", New Object() {objCitation, Payment}, Me.PayCitationOperationCompleted, userState)
        End Sub
        
        Private Sub OnPayCitationOperationCompleted(ByVal arg As Object)
            ' The result is dropped when PayCitationCompleted has no handler.
            If (Not (Me.PayCitationCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The event args wrap this call's Results, Error, Cancelled and UserState.
                RaiseEvent PayCitationCompleted(Me, New PayCitationCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' This method takes a string and a PaymentInfo and, like the payment operations, returns
        ''' an AuthorizationReturn.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/GenerateToken", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GenerateToken(ByVal strJurisfolder As String, ByVal objPayment As PaymentInfo) As AuthorizationReturn
            ' strJurisfolder is sent as the first child element and objPayment as the second.
            Dim results() As Object = Me.Invoke("GenerateToken", New Object() {strJurisfolder, objPayment})
            Return CType(results(0),AuthorizationReturn)
        End Function
        
        ''' <summary>
        ''' This overload forwards to the three-argument form with Nothing as userState.
        ''' </summary>
        Public Overloads Sub GenerateTokenAsync(ByVal strJurisfolder As String, ByVal objPayment As PaymentInfo)
            Me.GenerateTokenAsync(strJurisfolder, objPayment, Nothing)
        End Sub
        
        Public Overloads Sub GenerateTokenAsync(ByVal strJurisfolder As String, ByVal objPayment As PaymentInfo, ByVal userState As Object)
            If (Me.GenerateTokenOperationCompleted Is Nothing) Then
                Me.GenerateTokenOperationCompleted = AddressOf Me.OnGenerateTokenOperationCompleted
            End If
            ' The callback stored above routes completion back to
            ' OnGenerateTokenOperationCompleted.
            Me.InvokeAsync("GenerateToken", New Object() {strJurisfolder, objPayment}, Me.GenerateTokenOperationCompleted, userState)
        End Sub
        
        Private Sub OnGenerateTokenOperationCompleted(ByVal arg As Object)
            ' As with the other operations, nothing is raised when no handler is attached.
            If (Not (Me.GenerateTokenCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' This is the only place GenerateTokenCompleted is raised.
                RaiseEvent GenerateTokenCompleted(Me, New GenerateTokenCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows makes the base class's protected CancelAsync public. userState must be the same
        ''' object that was passed to the matching Async call.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            ' The base call aborts the pending request that carries this userState. If a handler
            ' is attached, its completion still arrives through the operation's event with
            ' Cancelled set.
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' A null or empty URL counts as not local.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            ' The constructor's first Url assignment runs while the base URL is still unset.
            ' Returning False here then keeps the setter from touching credentials.
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes this throw UriFormatException, which then escapes
            ' from the constructor or the Url setter.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                ' The host comparison is ordinal and ignores case, so LOCALHOST also counts as
                ' local.
                Return true
            End If
            ' Any other host or port falls through to False, so the Url setter treats that
            ' endpoint as remote.
            Return false
        End Function
    End Class
    
End Namespace
