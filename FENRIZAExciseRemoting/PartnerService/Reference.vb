' Defines the XML message types for a remote partner web service and the argument objects passed
' when its asynchronous operations finish. Citation, PaymentInfo and AuthorizationReturn are
' property bags: each public property reads and writes one private backing field with no checks,
' so XmlSerializer can map them to and from elements in the namespace set by their XmlType
' attribute. The seven CompletedEventArgs classes each hold the raw object array an asynchronous
' call hands back. Each exposes its first element as a typed Result, which rethrows a stored error
' or cancellation before casting. Their constructors are Friend, so only code in this assembly can
' build them.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PartnerService
    
    ''' <summary>
    ''' Serializable also permits formatter-based serialization, and DebuggerStepThrough makes the
    ''' debugger skip over these accessors. Every property is a plain pass-through, so any value,
    ''' including Nothing or out-of-range numbers, reaches the wire exactly as set.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3190.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Citation
        
        ''' <summary>
        ''' String fields start as Nothing, and XmlSerializer omits an element whose reference-type
        ''' member is Nothing, so unset text fields are simply absent from the message.
        ''' </summary>
        Private fundField As String
        
        Private clerkIDField As String
        
        Private addressField As String
        
        Private cityField As String
        
        Private stateField As String
        
        Private zipField As String
        
        ''' <summary>
        ''' A Double starts at 0, and a non-nullable value type is always written, so a citation
        ''' with no fine set is sent with an explicit zero amount.
        ''' </summary>
        Private fineAmountField As Double
        
        ''' <summary>
        ''' Defaults to False and, being a value type, is always serialized, so the receiver cannot
        ''' tell "not set" from an explicit False.
        ''' </summary>
        Private mustAppearField As Boolean
        
        Private chargeField As String
        
        Private codeField As String
        
        ''' <summary>
        ''' The three Date fields cannot be left out of the XML: an unset one goes out as
        ''' Date.MinValue rather than being omitted, so callers must fill each one they mean to
        ''' send.
        ''' </summary>
        Private courtDateField As Date
        
        Private violationDateField As Date
        
        Private dateOfBirthField As Date
        
        Private middleNameField As String
        
        Private firstNameField As String
        
        Private lastNameField As String
        
        Private caseNumberField As String
        
        Private jurisFolderField As String
        
        Private citationNumberField As String
        
        ''' <summary>
        ''' Held as an Integer, not a Boolean, so it is serialized as a number; its default of 0 is
        ''' sent when the caller leaves it unset.
        ''' </summary>
        Private allowSchoolField As Integer
        
        ''' <summary>
        ''' XmlSerializer writes elements in member declaration order, so reordering these
        ''' properties changes the element sequence, which a schema sequence on the receiving side
        ''' may reject.
        ''' </summary>
        Public Property Fund() As String
            Get
                Return Me.fundField
            End Get
            Set
                Me.fundField = value
            End Set
        End Property
        
        Public Property ClerkID() As String
            Get
                Return Me.clerkIDField
            End Get
            Set
                Me.clerkIDField = value
            End Set
        End Property
        
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
        
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        Public Property State() As String
            Get
                Return Me.stateField
            End Get
            Set
                Me.stateField = value
            End Set
        End Property
        
        Public Property Zip() As String
            Get
                Return Me.zipField
            End Get
            Set
                Me.zipField = value
            End Set
        End Property
        
        Public Property FineAmount() As Double
            Get
                Return Me.fineAmountField
            End Get
            Set
                Me.fineAmountField = value
            End Set
        End Property
        
        Public Property MustAppear() As Boolean
            Get
                Return Me.mustAppearField
            End Get
            Set
                Me.mustAppearField = value
            End Set
        End Property
        
        Public Property Charge() As String
            Get
                Return Me.chargeField
            End Get
            Set
                Me.chargeField = value
            End Set
        End Property
        
        Public Property Code() As String
            Get
                Return Me.codeField
            End Get
            Set
                Me.codeField = value
            End Set
        End Property
        
        ''' <summary>
        ''' Date values are serialized with their time component, so a caller that means only a
        ''' calendar day should set midnight explicitly.
        ''' </summary>
        Public Property CourtDate() As Date
            Get
                Return Me.courtDateField
            End Get
            Set
                Me.courtDateField = value
            End Set
        End Property
        
        Public Property ViolationDate() As Date
            Get
                Return Me.violationDateField
            End Get
            Set
                Me.violationDateField = value
            End Set
        End Property
        
        Public Property DateOfBirth() As Date
            Get
                Return Me.dateOfBirthField
            End Get
            Set
                Me.dateOfBirthField = value
            End Set
        End Property
        
        Public Property MiddleName() As String
            Get
                Return Me.middleNameField
            End Get
            Set
                Me.middleNameField = value
            End Set
        End Property
        
        Public Property FirstName() As String
            Get
                Return Me.firstNameField
            End Get
            Set
                Me.firstNameField = value
            End Set
        End Property
        
        Public Property LastName() As String
            Get
                Return Me.lastNameField
            End Get
            Set
                Me.lastNameField = value
            End Set
        End Property
        
        Public Property CaseNumber() As String
            Get
                Return Me.caseNumberField
            End Get
            Set
                Me.caseNumberField = value
            End Set
        End Property
        
        Public Property JurisFolder() As String
            Get
                Return Me.jurisFolderField
            End Get
            Set
                Me.jurisFolderField = value
            End Set
        End Property
        
        Public Property CitationNumber() As String
            Get
                Return Me.citationNumberField
            End Get
            Set
                Me.citationNumberField = value
            End Set
        End Property
        
        Public Property AllowSchool() As Integer
            Get
                Return Me.allowSchoolField
            End Get
            Set
                Me.allowSchoolField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Carries the outcome of each payment and token operation; MakePayment, PayCitations,
    ''' PayCitationsSecure, PayCitation and GenerateToken all surface one through their
    ''' completed-event Result.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3190.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class AuthorizationReturn
        
        Private transactionIDField As String
        
        Private authorizationMessageField As String
        
        ''' <summary>
        ''' If the response lacks this element, deserialization leaves the field at its default of
        ''' False, so a missing flag reads the same as a declined authorization.
        ''' </summary>
        Private authorizationSuccessField As Boolean
        
        Private authorizationInvoiceField As String
        
        Private authorizationTokenField As String
        
        ''' <summary>
        ''' Every string member here stays Nothing when its element is absent from the response, so
        ''' readers should test for Nothing before using the identifiers or message.
        ''' </summary>
        Public Property TransactionID() As String
            Get
                Return Me.transactionIDField
            End Get
            Set
                Me.transactionIDField = value
            End Set
        End Property
        
        Public Property AuthorizationMessage() As String
            Get
                Return Me.authorizationMessageField
            End Get
            Set
                Me.authorizationMessageField = value
            End Set
        End Property
        
        Public Property AuthorizationSuccess() As Boolean
            Get
                Return Me.authorizationSuccessField
            End Get
            Set
                Me.authorizationSuccessField = value
            End Set
        End Property
        
        Public Property AuthorizationInvoice() As String
            Get
                Return Me.authorizationInvoiceField
            End Get
            Set
                Me.authorizationInvoiceField = value
            End Set
        End Property
        
        Public Property AuthorizationToken() As String
            Get
                Return Me.authorizationTokenField
            End Get
            Set
                Me.authorizationTokenField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Describes how a payment is made. Card fields, ACH fields and a token sit side by side in one
    ''' object, and nothing here enforces which set goes with a given PaymentType or CardType; any
    ''' combination is serialized as given.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.3190.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class PaymentInfo
        
        Private channelField As String
        
        Private paidNameField As String
        
        Private addressStreetField As String
        
        Private addressCityField As String
        
        Private addressStateField As String
        
        Private addressZipField As String
        
        Private cardTypeField As String
        
        Private paymentTypeField As String
        
        Private emailField As String
        
        ''' <summary>
        ''' Card, account, routing and CVV values are plain strings serialized as text. Any masking
        ''' or formatting must be done before assignment, because the setter stores the value
        ''' unchanged.
        ''' </summary>
        Private cardNumField As String
        
        Private aCH_CheckNumField As String
        
        Private aCH_RoutingNumField As String
        
        Private aCH_AccountNumField As String
        
        Private aCH_CheckNameField As String
        
        Private aCH_CheckTypeField As String
        
        Private aCH_IDTypeField As String
        
        Private aCH_IDNumberField As String
        
        Private aCH_IDStateField As String
        
        ''' <summary>
        ''' Kept as a String so leading zeros survive serialization; a numeric type would drop them.
        ''' </summary>
        Private cVVCodeField As String
        
        ''' <summary>
        ''' Month and year are free strings with no range or format check, so a caller passing "3"
        ''' versus "03" sends exactly that text.
        ''' </summary>
        Private expMonthField As String
        
        Private expYearField As String
        
        ''' <summary>
        ''' Defaults to Nothing and is then omitted from the XML, so a request carrying only raw
        ''' card or ACH details has no token element at all.
        ''' </summary>
        Private tokenField As String
        
        Public Property Channel() As String
            Get
                Return Me.channelField
            End Get
            Set
                Me.channelField = value
            End Set
        End Property
        
        Public Property PaidName() As String
            Get
                Return Me.paidNameField
            End Get
            Set
                Me.paidNameField = value
            End Set
        End Property
        
        Public Property AddressStreet() As String
            Get
                Return Me.addressStreetField
            End Get
            Set
                Me.addressStreetField = value
            End Set
        End Property
        
        Public Property AddressCity() As String
            Get
                Return Me.addressCityField
            End Get
            Set
                Me.addressCityField = value
            End Set
        End Property
        
        Public Property AddressState() As String
            Get
                Return Me.addressStateField
            End Get
            Set
                Me.addressStateField = value
            End Set
        End Property
        
        Public Property AddressZip() As String
            Get
                Return Me.addressZipField
            End Get
            Set
                Me.addressZipField = value
            End Set
        End Property
        
        Public Property CardType() As String
            Get
                Return Me.cardTypeField
            End Get
            Set
                Me.cardTypeField = value
            End Set
        End Property
        
        Public Property PaymentType() As String
            Get
                Return Me.paymentTypeField
            End Get
            Set
                Me.paymentTypeField = value
            End Set
        End Property
        
        Public Property Email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
            End Set
        End Property
        
        Public Property CardNum() As String
            Get
                Return Me.cardNumField
            End Get
            Set
                Me.cardNumField = value
            End Set
        End Property
        
        Public Property ACH_CheckNum() As String
            Get
                Return Me.aCH_CheckNumField
            End Get
            Set
                Me.aCH_CheckNumField = value
            End Set
        End Property
        
        Public Property ACH_RoutingNum() As String
            Get
                Return Me.aCH_RoutingNumField
            End Get
            Set
                Me.aCH_RoutingNumField = value
            End Set
        End Property
        
        Public Property ACH_AccountNum() As String
            Get
                Return Me.aCH_AccountNumField
            End Get
            Set
                Me.aCH_AccountNumField = value
            End Set
        End Property
        
        Public Property ACH_CheckName() As String
            Get
                Return Me.aCH_CheckNameField
            End Get
            Set
                Me.aCH_CheckNameField = value
            End Set
        End Property
        
        Public Property ACH_CheckType() As String
            Get
                Return Me.aCH_CheckTypeField
            End Get
            Set
                Me.aCH_CheckTypeField = value
            End Set
        End Property
        
        Public Property ACH_IDType() As String
            Get
                Return Me.aCH_IDTypeField
            End Get
            Set
                Me.aCH_IDTypeField = value
            End Set
        End Property
        
        Public Property ACH_IDNumber() As String
            Get
                Return Me.aCH_IDNumberField
            End Get
            Set
                Me.aCH_IDNumberField = value
            End Set
        End Property
        
        Public Property ACH_IDState() As String
            Get
                Return Me.aCH_IDStateField
            End Get
            Set
                Me.aCH_IDStateField = value
            End Set
        End Property
        
        Public Property CVVCode() As String
            Get
                Return Me.cVVCodeField
            End Get
            Set
                Me.cVVCodeField = value
            End Set
        End Property
        
        Public Property ExpMonth() As String
            Get
                Return Me.expMonthField
            End Get
            Set
                Me.expMonthField = value
            End Set
        End Property
        
        Public Property ExpYear() As String
            Get
                Return Me.expYearField
            End Get
            Set
                Me.expYearField = value
            End Set
        End Property
        
        Public Property Token() As String
            Get
                Return Me.tokenField
            End Get
            Set
                Me.tokenField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Delivered when the convenience-fee calculation completes asynchronously; its Result is a
    ''' Double rather than an object.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CalcConvenienceFeeCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' Holds the array by reference as received, not a copy, so a later change to the caller's
        ''' array shows through Result.
        ''' </summary>
        Private results() As Object
        
        ''' <summary>
        ''' The base constructor stores the exception, cancellation flag and user state, which
        ''' RaiseExceptionIfNecessary and the UserState property read later.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As Double
            Get
                ' If the call failed this throws a TargetInvocationException wrapping the stored
                ' error, and if it was cancelled it throws InvalidOperationException, so Result
                ' never yields a value from a failed or cancelled call.
                Me.RaiseExceptionIfNecessary
                ' Only the first array element is used. A Nothing element converts to 0, a
                ' non-numeric one throws InvalidCastException, and a Nothing or empty array throws
                ' before any cast.
                Return CType(Me.results(0),Double)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same pattern as the fee arguments above, for the amount-based fee calculation, also yielding
    ''' a Double.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class CalcConvenienceFeeByAmountCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Reading this after an error rethrows instead of returning 0, so handlers should check
        ''' Error or Cancelled first if they want to avoid exceptions.
        ''' </summary>
        Public ReadOnly Property Result() As Double
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),Double)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for the single-payment operation, exposing the AuthorizationReturn it
    ''' produced.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MakePaymentCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' The error and cancellation check runs before the cast, so the cast is reached only on
        ''' success.
        ''' </summary>
        Public ReadOnly Property Result() As AuthorizationReturn
            Get
                Me.RaiseExceptionIfNecessary
                ' A Nothing element passes through as Nothing rather than failing, so a successful
                ' call can still return no AuthorizationReturn; an element of another type throws
                ' InvalidCastException.
                Return CType(Me.results(0),AuthorizationReturn)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for paying several citations in one call; the outcome is one
    ''' AuthorizationReturn, not one per citation.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PayCitationsCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As AuthorizationReturn
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AuthorizationReturn)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Same shape as PayCitationsCompletedEventArgs, for the secure multi-citation variant; only
    ''' the class name differs, so handlers are not interchangeable between the two events.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PayCitationsSecureCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As AuthorizationReturn
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AuthorizationReturn)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for paying one citation; the Result is read the same way as in the
    ''' multi-citation classes.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PayCitationCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As AuthorizationReturn
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AuthorizationReturn)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion arguments for token generation. The outcome arrives as an AuthorizationReturn,
    ''' whose AuthorizationToken member is the field that can carry a token.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.7.3190.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class GenerateTokenCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        ''' <summary>
        ''' Follows the same rule as the other Result properties: it rethrows a stored error or
        ''' cancellation, then casts the first element, so Nothing passes through unchanged.
        ''' </summary>
        Public ReadOnly Property Result() As AuthorizationReturn
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),AuthorizationReturn)
            End Get
        End Property
    End Class
    
End Namespace
