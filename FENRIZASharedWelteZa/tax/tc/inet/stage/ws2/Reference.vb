' Defines two data shapes that XmlSerializer turns into XML for web service messages. vsResult
' holds two reference strings, an approval flag and a message. ecData holds bank account, routing
' and check details, an amount, dates, status flags and address text. Both classes keep their
' state only in private fields behind plain read/write properties with no logic, so each property
' maps to an XML element of the same name. ecData can hold another ecData through SubmittedData.
' Option Strict Off allows implicit narrowing conversions and late binding in this file.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace tax.tc.inet.stage.ws2
    
    ''' <summary>
    ''' XmlSerializer matches elements by this namespace and by property name, so renaming a
    ''' property or changing the namespace stops incoming XML from binding, and unmatched elements
    ''' leave their fields at defaults. Serializable also permits runtime serialization of the
    ''' private fields, and DebuggerStepThrough makes the debugger step over these accessors.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws2.stage.payments.example:8030/ws/PaymentService.ws/")>  _
    Public Class vsResult
        
        ''' <summary>
        ''' Both reference strings are opaque here: nothing parses or checks them, and a Nothing
        ''' value is left out of the XML rather than written as an empty element.
        ''' </summary>
        Private oPNREFField As String
        
        Private pPNREFField As String
        
        ''' <summary>
        ''' Boolean defaults to False, so a result read from XML without an Approved element reports
        ''' not approved; as a value type it is written on every serialization.
        ''' </summary>
        Private approvedField As Boolean
        
        ''' <summary>
        ''' This Message is separate from ecData.Message, and the two classes share no state.
        ''' </summary>
        Private messageField As String
        
        '''<remarks/>
        Public Property oPNREF() As String
            Get
                Return Me.oPNREFField
            End Get
            Set
                Me.oPNREFField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property pPNREF() As String
            Get
                Return Me.pPNREFField
            End Get
            Set
                Me.pPNREFField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Approved() As Boolean
            Get
                Return Me.approvedField
            End Get
            Set
                Me.approvedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws2.stage.payments.example:8030/ws/PaymentService.ws/")>  _
    Public Class ecData
        
        ''' <summary>
        ''' SubmittedData has the owner's own type, so records can nest to any depth. A graph that
        ''' loops back, such as a record whose SubmittedData is itself, makes XmlSerializer throw on
        ''' the circular reference, so each nested record must be a distinct object.
        ''' </summary>
        Private submittedDataField As ecData
        
        Private appNameField As String
        
        Private transActionIDField As String
        
        ''' <summary>
        ''' Account, routing and check numbers are strings, which keeps leading zeros: a value
        ''' "0123" survives intact where a numeric type would drop the 0.
        ''' </summary>
        Private account_NumberField As String
        
        Private routing_NumberField As String
        
        Private check_NumberField As String
        
        Private name_On_AccountField As String
        
        Private receiptNumberField As String
        
        ''' <summary>
        ''' Amount is a Double and travels as xs:double text, so a value such as 0.1 has no exact
        ''' binary form, and sums of several amounts can differ slightly from decimal arithmetic.
        ''' </summary>
        Private amountField As Double
        
        Private commentField As String
        
        ''' <summary>
        ''' Date fields hold Date.MinValue when never set, and XmlSerializer still writes them, so
        ''' an unset TransactionDate, PostDate or ResultDate is sent as that minimum value rather
        ''' than omitted.
        ''' </summary>
        Private transactionDateField As Date
        
        Private postedField As Boolean
        
        Private postDateField As Date
        
        Private resultDateField As Date
        
        ''' <summary>
        ''' hasError and Posted are written every time and read as False when absent, so the XML
        ''' cannot tell false apart from not provided.
        ''' </summary>
        Private hasErrorField As Boolean
        
        Private messageField As String
        
        Private errorMessageField As String
        
        ''' <summary>
        ''' isValid and hasNote are strings, not Booleans, so whatever text arrives is kept as is.
        ''' Callers needing a flag must compare the text themselves, and Nothing means the element
        ''' was absent.
        ''' </summary>
        Private isValidField As String
        
        Private hasNoteField As String
        
        Private customer_NameField As String
        
        Private noteField As String
        
        Private addressField As String
        
        Private cityField As String
        
        Private state_CodeField As String
        
        Private zipCodeField As String
        
        '''<remarks/>
        Public Property SubmittedData() As ecData
            Get
                ' This returns the nested object itself, so changes made through it are seen by
                ' every holder of that reference.
                Return Me.submittedDataField
            End Get
            Set
                Me.submittedDataField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property AppName() As String
            Get
                Return Me.appNameField
            End Get
            Set
                Me.appNameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TransActionID() As String
            Get
                Return Me.transActionIDField
            End Get
            Set
                Me.transActionIDField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Account_Number() As String
            Get
                Return Me.account_NumberField
            End Get
            Set
                Me.account_NumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Routing_Number() As String
            Get
                Return Me.routing_NumberField
            End Get
            Set
                Me.routing_NumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Check_Number() As String
            Get
                Return Me.check_NumberField
            End Get
            Set
                Me.check_NumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Name_On_Account() As String
            Get
                Return Me.name_On_AccountField
            End Get
            Set
                Me.name_On_AccountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ReceiptNumber() As String
            Get
                Return Me.receiptNumberField
            End Get
            Set
                Me.receiptNumberField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Amount() As Double
            Get
                ' There is no range or sign check, so zero or negative amounts are stored as
                ' given.
                Return Me.amountField
            End Get
            Set
                Me.amountField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Comment() As String
            Get
                Return Me.commentField
            End Get
            Set
                Me.commentField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property TransactionDate() As Date
            Get
                Return Me.transactionDateField
            End Get
            Set
                Me.transactionDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Posted() As Boolean
            Get
                Return Me.postedField
            End Get
            Set
                Me.postedField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property PostDate() As Date
            Get
                Return Me.postDateField
            End Get
            Set
                Me.postDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ResultDate() As Date
            Get
                Return Me.resultDateField
            End Get
            Set
                Me.resultDateField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hasError() As Boolean
            Get
                Return Me.hasErrorField
            End Get
            Set
                Me.hasErrorField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Message() As String
            Get
                Return Me.messageField
            End Get
            Set
                Me.messageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ErrorMessage() As String
            Get
                Return Me.errorMessageField
            End Get
            Set
                Me.errorMessageField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property isValid() As String
            Get
                Return Me.isValidField
            End Get
            Set
                Me.isValidField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property hasNote() As String
            Get
                Return Me.hasNoteField
            End Get
            Set
                Me.hasNoteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Customer_Name() As String
            Get
                Return Me.customer_NameField
            End Get
            Set
                Me.customer_NameField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Note() As String
            Get
                Return Me.noteField
            End Get
            Set
                Me.noteField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property Address() As String
            Get
                Return Me.addressField
            End Get
            Set
                Me.addressField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property City() As String
            Get
                Return Me.cityField
            End Get
            Set
                Me.cityField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property State_Code() As String
            Get
                Return Me.state_CodeField
            End Get
            Set
                Me.state_CodeField = value
            End Set
        End Property
        
        '''<remarks/>
        Public Property ZipCode() As String
            Get
                ' ZipCode and State_Code are free text with no format or length check, so any
                ' format rule must be enforced by the code that fills them.
                Return Me.zipCodeField
            End Get
            Set
                Me.zipCodeField = value
            End Set
        End Property
    End Class
End Namespace
