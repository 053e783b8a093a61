' Charges a taxpayer's e-check or card payment through the provider that the settings name, and
' returns the outcome as an array split on '|'. The first field is "True" or "False", followed by
' a message, the payment method, the last four digits and the provider's reference. Callers create
' an instance with the global object and the paying user, set the check or card properties, and
' then call a Process method, which GetECheckMethod or GetCreditCardMethod find by name through
' reflection. Each Process method validates those properties, builds its provider's request (XML,
' form fields, JSON or a library call), posts it, reads the reply and logs both sides through
' cPaySimpleLog. PaymentExpress also has a point-of-sale path that requests a token, a fee and a
' pin-pad activation and then polls a status endpoint, and the Bill2Pay hosted-page helpers record
' pending returns in a database table keyed by an account-and-returns identifier.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Xml
Imports System.Xml.Serialization
Imports FENRIZA.Excise
Imports FENRIZA.[Shared].WelteZa
Imports PTGCSLib
Imports FENRIZALib
Imports FENRIZASharedRemoting
Imports FENRIZALib.WebClientNoAutoCookie
Imports FENRIZA.Excise.Remoting.cBill2PayPPApi.PaymentVerification
Imports System.Text.RegularExpressions
Imports RestSharp
Imports Newtonsoft.Json
Imports WelteZa
Imports System.ServiceModel
Imports Flurl.Http.Xml

''' <summary>
''' An instance holds one payer's payment details from the property setters through a single Process
''' call. Several handlers rewrite those properties while they run: CheckNumber, CheckAccountNumber,
''' CheckRoutingNumber, Category, ItemType, BankName and CardNumber can all be trimmed, cleaned,
''' truncated or defaulted. Values read back after a call may therefore differ from what the caller
''' set.
''' </summary>
Public Class PaymentProviders

    ''' <summary>
    ''' Supplies Settings, Users, Lookups and logging to almost every method. Only the public
    ''' constructor sets it, so any method that reads Settings needs an instance built with a
    ''' non-null global object.
    ''' </summary>
    Private _GlobalObject As cGlobal = Nothing
    ''' <summary>
    ''' The user whose UserID selects the stored record used for billing addresses and whose
    ''' UserCode tags log entries and customer ids. Most handlers read
    ''' Globals.Users(PayingUser.UserID), so this must be set before a payment.
    ''' </summary>
    Private _PayingUser As cUser = Nothing
    ''' <summary>
    ''' Starts as upmUnselected, which has the same value 0 as upmCreditCard. An instance whose
    ''' method was never set therefore takes the card branch of ProcessAuthorizeNetTransaction and
    ''' fails every test for upmECheck.
    ''' </summary>
    Private _UserPaymentMethod As UserPaymentMethods = UserPaymentMethods.upmUnselected
    Public sAccountIdToBePaid As String = String.Empty ' Need this for retrys.
    Public sReturnIdOfFirstReturnToBePaid As String = String.Empty
    ''' <summary>
    ''' Sent as VendorReferenceCode1 in the Bill2Pay e-check XML and written into the logged
    ''' CheckRouting text, so it ties a Bill2Pay payment to the returns it covers.
    ''' </summary>
    Public sReturnIdsForDashBoard As String = String.Empty
    ''' <summary>
    ''' Becomes the Bill2Pay Comments element after commas and apostrophes are removed and the text
    ''' is cut to 200 characters.
    ''' </summary>
    Public sAccountName As String = String.Empty
    ''' <summary>
    ''' Connection string for the tblBill2PayPPApiStatus delete and inserts. Each of those
    ''' statements opens its own connection with it.
    ''' </summary>
    Public sConnectionString As String = String.Empty

    ''' <summary>
    ''' Message text exposed through ResponseText. GenericToDatabase and ProcessManateeRTL clear it
    ''' before appending. ProcessAuthorizeNetTransaction appends without clearing first, so a second
    ''' call on the same instance still carries the first call's messages. Handlers that declare a
    ''' local ResponseText leave this field alone.
    ''' </summary>
    Private _ResponseText As String = String.Empty
    ''' <summary>
    ''' Filled by ProcessEGov18Conduct with the rounded convenience fee it sent, as text such as
    ''' 2.35. It stays as it was when no fee is added.
    ''' </summary>
    Public _ConvienceFeeReturnedFromProvider As String = String.Empty

    ''' <summary>
    ''' Backing stores for the check and card properties. They all start as empty strings, so
    ''' Length, Trim and ToLower calls on them work unless a caller assigns Nothing.
    ''' </summary>
    Private _CheckAccountHolderName As String = String.Empty
    Private _CheckRoutingNumber As String = String.Empty
    Private _CheckAccountNumber As String = String.Empty
    Private _CheckNumber As String = String.Empty
    ''' <summary>
    ''' Raw account type as the caller typed it. The CheckOrSavings getter normalizes it to CHECKING
    ''' or SAVINGS, while ProcessEGov18Conduct reads this field directly to take its first letter.
    ''' </summary>
    Private _CheckOrSavings As String = String.Empty
    Private _BankName As String = String.Empty
    Private _CardNameOn As String = String.Empty
    Private _CardNumber As String = String.Empty
    Private _CardCVV As String = String.Empty
    Private _CardExpMonth As String = String.Empty
    Private _CardExpYear As String = String.Empty

#Region "ProcessPAYMENTEXPRESSTransaction"

    Private Enum PaymentExpressCapability
        invalidate
        [void]
        partial_void
        refund
        partial_refund
    End Enum
    ''' <summary>
    ''' ToString on these members supplies the exact strings sent to PaymentExpress, for example
    ''' credit_card, so renaming a member changes the request.
    ''' </summary>
    Private Enum PaymentExpressPaymentType
        credit_card
        debit_card
    End Enum
    ''' <summary>
    ''' Request type values for the three JSON calls of the point-of-sale flow: auth_token, fee and
    ''' pinpad_activation.
    ''' </summary>
    Private Enum PaymentExpressType
        fee
        auth_token
        pinpad_activation
    End Enum
    ''' <summary>
    ''' Statuses reported by the activation status endpoint. GetPaymentExpressPOSStatus keeps
    ''' polling while the status is activation_pending, sale_pending or sale_processing and stops on
    ''' any other value.
    ''' </summary>
    Private Enum PaymentExpressStatus
        activation_pending
        activation_error
        sale_pending
        sale_processing
        card_charged
        charge_failure
        sale_error
        communication_failure
        internal_error
    End Enum
    ''' <summary>
    ''' Targets for CreditCardPaymentChannel in ProcessPAYMENTEXPRESSTransactionPOS. A channel that
    ''' the Select Case does not map becomes unknown.
    ''' </summary>
    Private Enum PaymentExpressPaymentChannel
        unknown
        in_person
        mail
        phone
    End Enum
    ''' <summary>
    ''' Online card payments map to COURTWEB and every other location to REVCOURT. The XML charge
    ''' path writes the same REVCOURT text for employee payers.
    ''' </summary>
    Private Enum PaymentExpressPaymentLocation
        REVCOURT
        COURTWEB
    End Enum

    ''' <summary>
    ''' Fields shared by every JSON request in the point-of-sale flow. Newtonsoft serializes them
    ''' with null values dropped, so an unset password, user or amount is left out of the body
    ''' entirely.
    ''' </summary>
    Private MustInherit Class PaymentExpressCommonRequest
        Public Property type As String
        Public Property request_id As String
        ''' <summary>
        ''' Defaults to 6 for each JSON request, whereas the hand-built XML fee and charge requests
        ''' send version 5.
        ''' </summary>
        Public Property version As Decimal? = 6
        Public Property client As PaymentExpressClient
        Public Property user As PaymentExpressUser
    End Class
    ''' <summary>
    ''' Common reply fields. HandlePaymentExpressResponse fills the derived type from the response
    ''' body and throws when nothing can be deserialized.
    ''' </summary>
    Private MustInherit Class PaymentExpressCommonResponse
        Public Property type As String
        Public Property request_id As String
        Public Property version As Decimal?
        Public Property auth_token As String
    End Class
    ''' <summary>
    ''' Error payload. The auth and activate replies carry one of these and the fee reply carries a
    ''' list. Each handler throws a CommunicationException with its message when that message is not
    ''' blank.
    ''' </summary>
    Private Class PaymentExpressError
        Public Property ident As String
        Public Property message As String
        Public Property message_fmt As String
        Public Property [public] As String
        Public Property tags As String
    End Class
    ''' <summary>
    ''' Credentials block. Name and product come from SourceKey and ECheckPaymentProviderProduct.
    ''' For activation the password is cleared and auth_token carries the token from the auth call
    ''' instead.
    ''' </summary>
    Private Class PaymentExpressClient
        Public Property name As String
        Public Property product As String
        Public Property password As String ' Not required and not present for activate request
        Public Property auth_token As String
    End Class
    Private Class PaymentExpressUser
        Public Property name As String
        Public Property location As String
    End Class
    ''' <summary>
    ''' Pin-pad description for activation. ActivePaymentExpressPOS sets the name from the caller's
    ''' PinPadName and the type to tripos.
    ''' </summary>
    Private Class PaymentExpressPinPad
        Public Property name As String
        Public Property type As String
    End Class
    ''' <summary>
    ''' Fee-request transaction, which holds a list of payments. GetPaymentExpressFee reads the fee
    ''' from the first payment of the reply.
    ''' </summary>
    Private Class PaymentExpressTransaction
        Public Property transaction_id As String ' Xml Structure uses transaction_id while JSON Structure uses transactionId
        Public Property payment As List(Of PaymentExpressTransactionPayment)
        Public Property billing As PaymentExpressTransactionBilling
    End Class
    ''' <summary>
    ''' Activation transaction, which holds a single payment instead of a list, with the fee from
    ''' the fee call copied into it.
    ''' </summary>
    Private Class PaymentExpressTransactionActivation
        Public Property transaction_id As String ' Xml Structure uses transaction_id while JSON Structure uses transactionId
        Public Property payment As PaymentExpressTransactionPayment
        Public Property billing As PaymentExpressTransactionBilling
    End Class
    Private Class PaymentExpressTransactionBilling
        Public Property name As String
        Public Property business_name As String
        Public Property address As String
        Public Property city As String
        Public Property state As String
        Public Property zip As String
        Public Property country As String
        Public Property phone As String
        Public Property email As String
    End Class
    ''' <summary>
    ''' The amounts are nullable so that unset values drop out of the serialized JSON rather than
    ''' being sent as 0.
    ''' </summary>
    Private Class PaymentExpressTransactionPayment
        Public Property type As String
        Public Property payment_id As String
        Public Property channel As String
        Public Property payment_amount As Decimal?
        Public Property fee_amount As Decimal?
        Public Property total_amount As Decimal?
        Public Property item As List(Of PaymentExpressTransactionPaymentItem)
    End Class
    ''' <summary>
    ''' One line item. The point-of-sale requests fill only amount, category and type.
    ''' </summary>
    Private Class PaymentExpressTransactionPaymentItem
        ' <!-- UserDefined, TourstTax, MotelTax -->
        Public Property item_id As String
        Public Property [type] As String
        Public Property category As String
        Public Property description As String
        Public Property qty As Integer?
        Public Property amount As Decimal?
        Public Property fee_amount As Decimal?
    End Class
    ''' <summary>
    ''' Adds nothing to the common fields. Its reply supplies the auth_token used by activation and
    ''' status polling.
    ''' </summary>
    Private Class PaymentExpressAuthRequest
        Inherits PaymentExpressCommonRequest
    End Class
    Private Class PaymentExpressAuthResponse
        Inherits PaymentExpressCommonResponse
        Public Property error_message As PaymentExpressError
    End Class
    Private Class PaymentExpressFeeRequest
        Inherits PaymentExpressCommonRequest
        Public Property transaction As PaymentExpressTransaction
    End Class
    ''' <summary>
    ''' Only transaction.payment(0).fee_amount is read from this reply.
    ''' </summary>
    Private Class PaymentExpressFeeResponse
        Inherits PaymentExpressCommonResponse
        Public Property transaction As PaymentExpressTransaction
        Public Property error_message As List(Of PaymentExpressError)
    End Class
    Private Class PaymentExpressActivateRequest
        Inherits PaymentExpressCommonRequest
        Public Property transaction As PaymentExpressTransactionActivation
        Public Property pinpad_config As PaymentExpressPinPad
    End Class
    ''' <summary>
    ''' activation_token identifies the pin-pad session and is the key that the status endpoint is
    ''' polled with.
    ''' </summary>
    Private Class PaymentExpressActivateResponse
        Inherits PaymentExpressCommonResponse
        Public Property activation_token As String
        Public Property error_message As PaymentExpressError
    End Class
    ''' <summary>
    ''' The properties are camel-case because AddObject adds this object to a GET request, which
    ''' turns each property into a query parameter under its own name.
    ''' </summary>
    Private Class PaymentExpressStatusRequest
        Public Property activationToken As String
        Public Property authToken As String
        Public Property product As String
        Public Property client As String
        Public Property previousStatus As String
    End Class
    ''' <summary>
    ''' userErrorMessage may hold the literal text &lt;nil&gt; when there is no error, and
    ''' GetPaymentExpressPOSStatus ignores that value.
    ''' </summary>
    Private Class PaymentExpressStatusResponse
        Public Property status As String
        Public Property confirmationNumber As String
        Public Property userErrorMessage As String
    End Class

    ''' <summary>
    ''' Carrier that copies the caller's CreditCardInfo, plus the mapped channel and location
    ''' strings, into one object shared by the token, fee and activation builders.
    ''' </summary>
    Private Class PaymentExpressPOSInfo
        Public Property Name As String
        Public Property BusinessName As String
        Public Property Email As String
        Public Property Phone As String
        Public Property Address As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property AmountDue As Decimal
        Public Property PaymentItemType As String ' Connect to Category ID
        Public Property PaymentCategory As String ' Connect to Category ID
        Public Property PaymentChannel As String
        Public Property PaymentLocation As String
        Public Property PinPadName As String
        Public Property IsCredit As Boolean
    End Class

    ''' <summary>
    ''' Runs PAYMENTEXPRESS_Conduct only after these checks pass: an e-check (an instance with no
    ''' card number) needs account and routing numbers, and every payment needs the SourceKey, PIN
    ''' and PaymentWebserviceURL settings. Any missing value returns a failure array without
    ''' contacting the provider. That array has six fields: "False", "Transaction Failed.  " with
    ''' the error lines, and four empty fields.
    ''' </summary>
    Public Function ProcessPAYMENTEXPRESSTransaction(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim _
            sbErrors As _
                New StringBuilder
        ' IsCredit is True only when CardNumber holds a non-blank value, so card payments skip the
        ' bank-number checks.
        If Not IsCredit Then ' echeck
            If Me.CheckAccountNumber = String.Empty Then
                sbErrors.AppendLine("Account Number is required.")
            End If
            If Me.CheckRoutingNumber = String.Empty Then
                sbErrors.AppendLine("Routing Number is required.")
            End If
        End If
        If Settings.SourceKey = String.Empty Then
            sbErrors.AppendLine("Setting SourceKey (AKA username) is required.")
        End If
        If Settings.PIN = String.Empty Then
            sbErrors.AppendLine("Setting PIN (AKA password) is required.")
        End If
        If Settings.PaymentWebserviceURL = String.Empty Then
            sbErrors.AppendLine("Setting PaymentWebserviceURL is required.")
        End If

        Dim _
            returnStrings() As String =
                Split("False|Transaction Failed.  template||||", "|")
        If sbErrors.Length = 0 Then
            returnStrings = PAYMENTEXPRESS_Conduct(bolTestRequest, decAmount, paymentOption, uniquePaymentId, sbErrors)
        Else
            returnStrings =
                Split("False|Transaction Failed.  " & sbErrors.ToString & "||||", "|")
            ' Logs the payment id joined to the error lines, with an amount of 0, so rejected
            ' input is recorded even though nothing was sent.
            cPaySimpleLog.PSAskInfo(uniquePaymentId & "-" & sbErrors.ToString, 0)
        End If
        Return returnStrings
    End Function
    ''' <summary>
    ''' Hides credentials in an XML string before it is logged. Each password, card_number,
    ''' verification_value or account_number attribute value becomes ***, so password="abc" turns
    ''' into password="***". The pattern matches double-quoted attributes, which is the form
    ''' XmlDocument.OuterXml writes.
    ''' </summary>
    Private Shared Function MaskPaymentExpressSecrets(requestXml As String) As String
        If String.IsNullOrEmpty(requestXml) Then Return requestXml
        Return Regex.Replace(requestXml, "(password|card_number|verification_value|account_number)=""[^""]*""", "$1=""***""")
    End Function
    ''' <summary>
    ''' Asks PaymentExpress for the convenience fee on decAmount by posting an XML request of type
    ''' fee, and returns the fee that cPaymentExpressHelper.InterpretPAYMENTEXPRESSFEE extracts. An
    ''' empty or rejected reply is logged with secrets masked and raised as a
    ''' CommunicationException. Blank ItemType and Category properties are filled here and stay
    ''' filled, so PAYMENTEXPRESS_Conduct, which calls this first, sends the same values in its
    ''' charge.
    ''' </summary>
    Private Function PAYMENTEXPRESS_GetFee(decAmount As Decimal, accountId As String, returnId As String) As Decimal

        ' Build Request
        Dim xml As New XmlDocument
        ' A declaration with no encoding or standalone attribute, so OuterXml starts with <?xml
        ' version="1.0"?>.
        Dim n As XmlDeclaration = xml.CreateXmlDeclaration("1.0", Nothing, Nothing)
        xml.AppendChild(n)

        Dim xrt As XmlElement = xml.CreateElement("request")
        xml.AppendChild(xrt)

        xrt.SetAttribute("type", "fee")
        ' A fresh GUID for each request, which is passed to the reply interpreter together with
        ' the response text.
        Dim requestId As String = Convert.ToString(Guid.NewGuid())
        xrt.SetAttribute("request_id", requestId)
        xrt.SetAttribute("version", "5")

        ' Appending an element that is already a child moves it to the end, so the document still
        ' has exactly one root.
        xml.AppendChild(xrt)

        Dim token As String = Settings.SourceKey
        Dim pin As String = Settings.PIN
        Dim url As String = Settings.PaymentWebserviceURL
        Dim product As String = Settings.ECheckPaymentProviderProduct

        'insert client node with product
        Dim xrtc As XmlElement = xml.CreateElement("client")
        ' The client credentials are the SourceKey and PIN settings, sent as plain attributes.
        ' MaskPaymentExpressSecrets replaces the password before any of this text reaches a log.
        xrtc.SetAttribute("name", token)
        xrtc.SetAttribute("password", pin)
        xrtc.SetAttribute("product", product)
        xrt.AppendChild(xrtc)

        'insert transaction node
        Dim xrtn As XmlElement = xml.CreateElement("transaction")

        Dim xrnp As XmlElement = xml.CreateElement("payment")
        ' A card payment with IsDebit set is sent as debit_card and any other card payment as
        ' credit_card. A payment without a card number is sent as echeck.
        xrnp.SetAttribute("type", If(IsCredit, If(IsDebit, "debit_card", "credit_card"), "echeck")) ' credit_card credit_card debit_card
        xrnp.SetAttribute("payment_amount", decAmount.ToString())
        ' Channel falls back to in_person when the caller left it blank.
        xrnp.SetAttribute("channel", If(String.IsNullOrWhiteSpace(Channel), "in_person", Channel))

        ' These assignments change the public ItemType and Category properties, not just this
        ' request. Later reads therefore see Tourist Tax and the PaymentExpressCategoryCode
        ' setting.
        If String.IsNullOrWhiteSpace(ItemType) Then ItemType = "Tourist Tax"
        If String.IsNullOrWhiteSpace(Category) Then Category = Globals.Settings.PaymentExpressCategoryCode.Trim
        Dim xitem As XmlElement = xml.CreateElement("item")
        xitem.SetAttribute("type", ItemType)
        xitem.SetAttribute("category", Category)
        xitem.SetAttribute("amount", decAmount.ToString())
        ' The description prefix is VALBEVO, or BT when the BTOnlyNo_R_Returns setting is on. With
        ' account Revenue_318944 and return 1359109138 the description reads 'VALBEVO. Account
        ' Id=Revenue_318944 Return Id=1359109138'.
        Dim sFeeAbbreviation As String = "VALBEVO"
        If Settings.BTOnlyNo_R_Returns Then sFeeAbbreviation = "BT"
        xitem.SetAttribute("description", String.Format("{0}. Account Id={1} Return Id={2}", sFeeAbbreviation, accountId, returnId))
        xrnp.AppendChild(xitem)
        xrtn.AppendChild(xrnp)
        xrt.AppendChild(xrtn)

        Dim requestStr As String = xml.OuterXml

        ' Send request
        Dim result As String = String.Empty
        ' ASCII encoding sends any non-ASCII character as '?', and ContentLength below is this
        ' byte count.
        Dim PostByteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(requestStr)
        Dim paymentExpressUri As New Uri(url)
        ' For a URL whose scheme is not http or https, TryCast gives Nothing and the property
        ' assignments below throw NullReferenceException.
        Dim webPostRequest As HttpWebRequest = TryCast(WebRequest.Create(paymentExpressUri), HttpWebRequest)

        ' No keep-alive, no redirects, no chunking and no Expect: 100-continue. Each call opens a
        ' fresh connection and sends the whole body in one request with a fixed Content-Length.
        webPostRequest.UseDefaultCredentials = True
        webPostRequest.KeepAlive = False
        webPostRequest.AllowAutoRedirect = False
        webPostRequest.SendChunked = False

        webPostRequest.Method = "POST"
        webPostRequest.ContentLength = PostByteArray.Length
        ' Asks for gzip and lets the framework decompress it, so the text read below is already
        ' plain.
        webPostRequest.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip")
        webPostRequest.AutomaticDecompression = DecompressionMethods.GZip
        webPostRequest.ServicePoint.Expect100Continue = False
        webPostRequest.ContentType = "text/xml"
        ' The UserAgent header carries the SourceKey setting.
        webPostRequest.UserAgent = token
        webPostRequest.Accept = "text/xml"

        Using webReqPipe = webPostRequest.GetRequestStream
            webReqPipe.Write(PostByteArray, 0, PostByteArray.Length)
        End Using

        ' GetResponse throws a WebException for HTTP error statuses. Here it propagates to the
        ' caller, and in PAYMENTEXPRESS_Conduct it lands in the outer WebException handler.
        Using webResponse As HttpWebResponse = CType(webPostRequest.GetResponse, HttpWebResponse)
            Using responseReader = New StreamReader(webResponse.GetResponseStream(), Encoding.UTF8)
                result = responseReader.ReadToEnd()
                responseReader.Close()
            End Using
        End Using

        ' A blank body is logged and raised as a CommunicationException. PAYMENTEXPRESS_Conduct
        ' catches that in its outer general handler and reports it as a 'Response3' error.
        If String.IsNullOrWhiteSpace(result) Then
            Me.LogException(Nothing, "PaymentExpress GetFee():" & MaskPaymentExpressSecrets(requestStr), TraceEventType.Error)
            Throw New CommunicationException("Communications Failure:  Empty response received.")
        End If

        Dim rejectDescr As String = ""
        Dim fee As Decimal = 0.0
        ' The helper returns False with rejectDescr filled when the provider refuses the fee
        ' request, and that description becomes the exception message.
        If Not cPaymentExpressHelper.InterpretPAYMENTEXPRESSFEE(result, requestId, rejectDescr, fee) Then
            Me.LogException(Nothing, "PaymentExpress GetFee():" & MaskPaymentExpressSecrets(requestStr), TraceEventType.Error)
            Throw New CommunicationException(rejectDescr)
        End If

        Return fee
    End Function
    ''' <summary>
    ''' Sends the real PaymentExpress charge. It splits uniquePaymentId into account and return ids,
    ''' gets the fee, builds an XML charge with billing and check or card details, posts it, and
    ''' lets cPaymentExpressHelper.InterpretPAYMENTEXPRESS read the reply. Failures are collected in
    ''' the caller's sbErrors instead of being thrown, and the Finally block logs Accepted or
    ''' Declined. On success the array has six fields, the sixth being the fee: True, 'Transaction
    ''' Passed.  ', ECHECK, 6789, the confirmation number and 2.50.
    ''' </summary>
    Public Function PAYMENTEXPRESS_Conduct(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String, ByRef sbErrors As StringBuilder) As String()
        Dim DUPLICATE As String =
                  "duplicate".ToUpper

        Dim emailAddress As String =
              String.Empty

        Dim xmlReq As String =
                  String.Empty
        Dim _ConfirmationNumber As String =
                  String.Empty

        Dim rejectDescr As String =
                  String.Empty
        Dim fee As Decimal =
                  0.0
        Dim accountId As String =
                  String.Empty
        Dim returnId As String =
                  String.Empty

        ' -----------------------
        ' Break Out accountId which looks like Revenue_318944-1359109138 to accountId and returnId used for fee.
        ' avoid duplicate code so do this here and not in the web page.
        ' -----------------------
        Dim iDashLoc As Integer = uniquePaymentId.IndexOf("-")
        ' Everything before the first dash is the account id and everything after it is the return
        ' id, so 'Revenue_318944-1359109138' gives 'Revenue_318944' and '1359109138'. Without a
        ' dash both stay empty, and the fee description and payment_id are sent blank.
        If iDashLoc > -1 Then
            accountId = uniquePaymentId.Substring(0, iDashLoc)
            returnId = uniquePaymentId.Substring(iDashLoc + 1)
        End If

        ' TryParse succeeds only when the whole id is an integer. An id such as
        ' 'Revenue_318944-1359109138' leaves daysPastStart at 0, and that value is passed to
        ' InterpretPAYMENTEXPRESS.
        Dim daysPastStart As Integer = 0
        Integer.TryParse(uniquePaymentId, daysPastStart)

        ' A test request logs the attempt and returns a five-field success array without calling
        ' either the fee service or the charge.
        If bolTestRequest Then

            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            Return Split("True|The *test* transaction was successful|" &
                          "ECHECK" & "|" &
                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                          "test1234", "|")
        Else


            ' The suffix is added after the split above, so it reaches only the log entries and
            ' not the request. On day 45 of the year, at any time in the 14th hour, the id gains
            ' '-45-14'.
            uniquePaymentId = uniquePaymentId & "-" & Date.Now.DayOfYear.ToString & "-" &
                              Date.Now.Hour.ToString ' needs to be unique since it is sent back and forth from Pay Simple, And need to know the day as it get's date stamped OK
            ' Check number and amount, formatted as currency, for the request log entry, for
            ' example '1001/$125.00' under a US culture.
            Dim generalMsg As String =
                String.Format("{0}/{1}", Me.CheckNumber, decAmount.ToString("c"))
            cPaySimpleLog.PSMessage(accountId, "Request", uniquePaymentId, generalMsg)

            Dim _User As cUser
            ' In the bank branch, billing details come from the stored user record looked up by
            ' UserID, not from the Address, City and related properties that the card branch uses.
            _User = Globals.Users(PayingUser.UserID)
            ' BUILD THE XML
            ' ------------------------
            Try ' How is internet connectivity done without this blowing up?
                Dim xml As New XmlDocument
                Dim n As XmlDeclaration = xml.CreateXmlDeclaration("1.0", Nothing, Nothing)
                xml.AppendChild(n)

                Dim xrt As XmlElement = xml.CreateElement("request")
                xml.AppendChild(xrt)
                ' Same envelope as the fee request, but of type charge and with its own
                ' request_id.
                xrt.SetAttribute("type", "charge")
                Dim requestId As String = Convert.ToString(Guid.NewGuid())
                xrt.SetAttribute("request_id", requestId)
                xrt.SetAttribute("version", "5")
                xml.AppendChild(xrt)

                Dim token As String = Settings.SourceKey
                Dim pin As String = Settings.PIN
                Dim url As String = Settings.PaymentWebserviceURL
                Dim location As String = Settings.ECheckPaymentProviderLocation
                Dim product As String = Settings.ECheckPaymentProviderProduct

                'insert client node with product
                Dim xrtc As XmlElement = xml.CreateElement("client")
                xrtc.SetAttribute("name", token)
                xrtc.SetAttribute("password", pin)
                xrtc.SetAttribute("product", product)
                xrt.AppendChild(xrtc)
                ' The user element carries the stored user's name and the payment location chosen
                ' on the next lines.
                Dim xrtc_user As XmlElement = xml.CreateElement("user")
                xrtc_user.SetAttribute("name", _User.UserName)
                ' If Employee in rev court then change payment location to REVCOURT
                xrtc_user.SetAttribute("location", If(PayingUser.IsEmployee, "REVCOURT", location))
                xrt.AppendChild(xrtc_user)

                'insert transaction node
                Dim xrtn As XmlElement = xml.CreateElement("transaction")

                Dim xrnp As XmlElement = xml.CreateElement("payment")
                ' payment_id carries the return id split from uniquePaymentId.
                xrnp.SetAttribute("payment_id", returnId)
                xrnp.SetAttribute("type", If(IsCredit, If(IsDebit, "debit_card", "credit_card"), "echeck")) ' credit_card credit_card debit_card
                xrnp.SetAttribute("payment_amount", decAmount.ToString)
                ' The fee call runs inside the outer Try but outside the inner one. Its
                ' WebException goes to the outer WebException handler and its
                ' CommunicationException to the outer general handler, and in either case no
                ' charge is posted.
                fee = PAYMENTEXPRESS_GetFee(decAmount, accountId, returnId) ' Go Get the Fee
                xrnp.SetAttribute("fee_amount", fee.ToString)
                xrnp.SetAttribute("channel", If(String.IsNullOrWhiteSpace(Channel), "in_person", Channel))

                Dim xrbn As XmlElement = xml.CreateElement("billing")

                Dim xrcn As XmlElement

                ' Only the exact text CHECKORSAVINGS selects the bank branch. Any other
                ' paymentOption, including an empty one, builds a card element from the card
                ' properties.
                If paymentOption = "CHECKORSAVINGS" Then
                    ' Concatenating an empty string turns Nothing into an empty string before the
                    ' trim. Backslashes and forward slashes are then removed.
                    xrbn.SetAttribute("name", (_User.UserName & "").Trim.Replace("\", "").Replace("/", "")) ' Must remove slash or processing fails.
                    xrbn.SetAttribute("address", (_User.Address1 & " " & _User.Address2).Trim)
                    xrbn.SetAttribute("city", _User.City)
                    xrbn.SetAttribute("state", _User.State)
                    xrbn.SetAttribute("zip", _User.Zip)
                    Const USA As String =
                              "USA"
                    ' The country is upper-cased, and both blank and USA become US. So 'usa' is
                    ' sent as US while 'Canada' is sent as CANADA.
                    Dim sCountry As String =
                            _User.UserCountry.ToUpper
                    If sCountry = "" OrElse sCountry = USA Then
                        sCountry = "US"
                    End If
                    xrbn.SetAttribute("country", sCountry)
                    ' FormatPhone turns a ten-digit number into the form 555-123-4567. Text that
                    ' is not a number is sent with its punctuation removed.
                    xrbn.SetAttribute("phone", FormatPhone(_User.Phone))
                    xrbn.SetAttribute("email", _User.EMailAddress)

                    xrcn = xml.CreateElement("check")
                    xrcn.SetAttribute("account_number", CheckAccountNumber.Trim)
                    xrcn.SetAttribute("routing_number", CheckRoutingNumber.Trim)
                    ' The CheckOrSavings getter returns only CHECKING or SAVINGS, so this always
                    ' ends as checking or savings.
                    Dim withdrawalType As String = CheckOrSavings.ToLower ' checking,savings,ppd
                    If withdrawalType.StartsWith("c") Then withdrawalType = "checking"
                    If withdrawalType.StartsWith("s") Then withdrawalType = "savings"
                    xrcn.SetAttribute("withdrawal_type", withdrawalType)
                    ' The trimmed value is written back to the BankName property, and a blank name
                    ' is sent as 'No Bank Name'.
                    BankName = BankName.Trim
                    If String.IsNullOrEmpty(BankName) Then
                        BankName = "No Bank Name"
                    End If
                    xrcn.SetAttribute("bank_name", BankName.Trim)
                Else
                    ' Card billing uses the Address, City, State, Zip, Phone and Email properties
                    ' set by the caller, with the country fixed to US.
                    xrbn.SetAttribute("name", CardNameOn)
                    xrbn.SetAttribute("address", Address)
                    xrbn.SetAttribute("city", City)
                    xrbn.SetAttribute("state", State)
                    xrbn.SetAttribute("zip", Zip)
                    xrbn.SetAttribute("country", "US")
                    xrbn.SetAttribute("phone", FormatPhone(Phone))
                    xrbn.SetAttribute("email", Email)

                    xrcn = xml.CreateElement("card")
                    ' Card number, expiry month and year are sent exactly as set, with no format
                    ' checks here.
                    xrcn.SetAttribute("card_number", CardNumber)
                    xrcn.SetAttribute("expiration_month", CardExpMonth)
                    xrcn.SetAttribute("expiration_year", CardExpYear)
                    xrcn.SetAttribute("verification_value", CardCVV) ' Is required when setting up transaction schedule.
                End If

                ' Billing and then the check or card element go under payment, and the item
                ' follows them.
                xrnp.AppendChild(xrbn)
                xrnp.AppendChild(xrcn)

                Dim xitem As XmlElement = xml.CreateElement("item")
                xitem.SetAttribute("item_id", "1")
                ' Item type falls back to Tourist Tax, although PAYMENTEXPRESS_GetFee has normally
                ' already written that text into a blank ItemType.
                xitem.SetAttribute("type", If(String.IsNullOrWhiteSpace(ItemType), "Tourist Tax", ItemType))
                Dim vellelorTouristTax As String =
                    Globals.Settings.CountyName.ToLower
                ' Outside a county whose name contains "vellelor", the Category property is
                ' overwritten by the setting and any caller value is discarded.
                If vellelorTouristTax.Contains("vellelor") Then
                    ' The fee call above already filled a blank Category from
                    ' PaymentExpressCategoryCode. The Vellelor Revenue fallback therefore appears
                    ' only when that setting is blank too.
                    xitem.SetAttribute("category", If(String.IsNullOrWhiteSpace(Category), "Vellelor Revenue", Category))
                Else
                    Category = Globals.Settings.PaymentExpressCategoryCode.Trim
                    xitem.SetAttribute("category", Category)
                End If
                xitem.SetAttribute("amount", decAmount.ToString)
                ' Same description text as the fee request, so the fee quote and the charge
                ' describe the payment identically.
                Dim sFeeAbbrev As String = "VALBEVO"
                If Settings.BTOnlyNo_R_Returns Then sFeeAbbrev = "BT"
                xitem.SetAttribute("description", String.Format("{0}. Account Id={1} Return Id={2}", sFeeAbbrev, accountId, returnId))
                xrnp.AppendChild(xitem)
                xrtn.AppendChild(xrnp)
                xrt.AppendChild(xrtn)

                ' Kept in a variable declared outside the inner Try so the handlers and the
                ' Finally block can log it after masking.
                xmlReq = xml.OuterXml

                ' POST THE REQUEST
                Dim result As String = String.Empty

                Try
                    Dim PostByteArray() As Byte = System.Text.Encoding.ASCII.GetBytes(xmlReq)
                    Dim paymentExpressUri As New Uri(url)
                    Dim webPostRequest As HttpWebRequest = TryCast(WebRequest.Create(paymentExpressUri), HttpWebRequest)

                    ' Same transport settings as PAYMENTEXPRESS_GetFee: fresh connection, no
                    ' redirects, fixed length, gzip replies, text/xml in both directions.
                    webPostRequest.UseDefaultCredentials = True
                    webPostRequest.KeepAlive = False
                    webPostRequest.AllowAutoRedirect = False
                    webPostRequest.SendChunked = False

                    webPostRequest.Method = "POST"
                    webPostRequest.ContentLength = PostByteArray.Length
                    webPostRequest.Headers.Add(HttpRequestHeader.AcceptEncoding, "gzip")
                    webPostRequest.AutomaticDecompression = DecompressionMethods.GZip
                    webPostRequest.ServicePoint.Expect100Continue = False
                    webPostRequest.ContentType = "text/xml"
                    webPostRequest.UserAgent = token
                    webPostRequest.Accept = "text/xml"

                    Using webReqPipe = webPostRequest.GetRequestStream
                        webReqPipe.Write(PostByteArray, 0, PostByteArray.Length)
                    End Using

                    Using webResponse As HttpWebResponse = CType(webPostRequest.GetResponse, HttpWebResponse)
                        Using responseReader = New StreamReader(webResponse.GetResponseStream(), Encoding.UTF8)
                            result = responseReader.ReadToEnd()
                            responseReader.Close()
                        End Using
                    End Using

                    ' A blank reply sets a reject description but still goes to the interpreter
                    ' below, which decides whether it becomes an error.
                    If String.IsNullOrWhiteSpace(result) Then rejectDescr = "Communications Failure:  Empty response received."

                    ' The interpreter runs only when no earlier error was recorded. It receives
                    ' _ConfirmationNumber, which is later returned as the reference. On False, its
                    ' reject description, or a fixed text when that is empty, is added to
                    ' sbErrors.
                    If sbErrors.Length = 0 AndAlso Not cPaymentExpressHelper.InterpretPAYMENTEXPRESS(result, daysPastStart, requestId, _ConfirmationNumber, rejectDescr, 1) Then
                        If rejectDescr = String.Empty Then
                            rejectDescr = "Error: PaymentExpress returned an empty reject description"
                        End If
                        sbErrors.AppendLine(rejectDescr)
                    End If

                Catch webException As WebException
                    ' HTTP error statuses land here. The body of the error response, when there is
                    ' one, is read so the provider's own message can be reported.
                    LogException(webException, webException.Message, TraceEventType.Error)
                    'Then get the message from body
                    Dim messgeFromResponseBody As String = String.Empty

                    ' A WebException without a response, such as a timeout or a refused
                    ' connection, has Response Nothing. A VB Using block accepts a Nothing
                    ' resource, so the If inside handles that case.
                    Using webResponse = CType(webException.Response, HttpWebResponse)
                        If webResponse Is Nothing Then
                            messgeFromResponseBody &=
                                "WebResponse from PAYMENTEXPRESS was not received." & Environment.NewLine
                            rejectDescr = messgeFromResponseBody
                        Else
                            Using responseReader = New StreamReader(webResponse.GetResponseStream(), Encoding.UTF8)
                                messgeFromResponseBody = responseReader.ReadToEnd()
                                responseReader.Close()
                            End Using
                        End If
                    End Using
                    If String.IsNullOrWhiteSpace(messgeFromResponseBody) Then messgeFromResponseBody = "Unknown WebException"

                    ' ParseAsString extracts the text after 'message=' from the body, and the
                    ' result is appended on a new line after any earlier description.
                    rejectDescr = rejectDescr & Environment.NewLine & cPaymentExpressHelper.ParseAsString(messgeFromResponseBody, "message=", "")
                    ' When the parsed message is empty, the combined text holds only whitespace.
                    ' The raw body is then reported instead, with the prefix 'Response2'.
                    If Not String.IsNullOrWhiteSpace(rejectDescr) Then
                        sbErrors.AppendLine("PaymentExpress Response1 " & rejectDescr)
                    Else
                        sbErrors.AppendLine("PaymentExpress Response2 " & messgeFromResponseBody)
                    End If

                    If sbErrors.Length > 0 Then
                        Me.LogException(Nothing, "PaymentExpress Request:" & MaskPaymentExpressSecrets(xmlReq), TraceEventType.Error)
                    End If

                Catch ex As Exception
                    ' Handles any other failure inside the post. If a reply was already read, the
                    ' interpreter runs again to recover a reject description. The exception
                    ' message, or its inner exception text, is added only when nothing else was
                    ' recorded.
                    LogException(ex, ex.Message, TraceEventType.Error)
                    If Not String.IsNullOrWhiteSpace(result) Then
                        cPaymentExpressHelper.InterpretPAYMENTEXPRESS(result, daysPastStart, requestId, _ConfirmationNumber, rejectDescr, 1)
                        If rejectDescr <> String.Empty Then
                            sbErrors.AppendLine(rejectDescr)
                        End If
                    End If
                    If sbErrors.Length = 0 Then
                        Dim errorMsg As String = ex.Message
                        If Not IsNothing(ex.InnerException) Then
                            If Not String.IsNullOrWhiteSpace(ex.InnerException.ToString) Then
                                errorMsg = ex.InnerException.ToString
                            End If
                        End If
                        sbErrors.AppendLine(errorMsg)
                    End If
                End Try

            Catch webException As WebException
                ' WebExceptions from the fee call reach this handler. When webException.Response
                ' is Nothing, the read below throws, and the inner Catch reports that exception as
                ' 'Response3'.
                Try
                    LogException(webException, webException.Message, TraceEventType.Error)
                    'Then get the message from body
                    Dim messgeFromResponseBody As String
                    Using webResponse = CType(webException.Response, HttpWebResponse)
                        Using responseReader = New StreamReader(webResponse.GetResponseStream(), Encoding.UTF8)
                            messgeFromResponseBody = responseReader.ReadToEnd()
                            responseReader.Close()
                        End Using
                    End Using
                    If String.IsNullOrWhiteSpace(messgeFromResponseBody) Then messgeFromResponseBody = "Unknown WebException"

                    rejectDescr = cPaymentExpressHelper.ParseAsString(messgeFromResponseBody, "message=", "")
                    If Not String.IsNullOrWhiteSpace(rejectDescr) Then
                        sbErrors.AppendLine("PaymentExpress Response1 " & rejectDescr)
                    Else
                        sbErrors.AppendLine("PaymentExpress Response2 " & messgeFromResponseBody)
                    End If
                Catch ex As Exception
                    LogException(ex, ex.Message, TraceEventType.Error)
                    sbErrors.AppendLine("PaymentExpress Response3 " & ex.Message)
                End Try
            Catch ex As Exception
                ' Also catches the CommunicationException raised by PAYMENTEXPRESS_GetFee, so fee
                ' failures appear as 'PaymentExpress Response3' followed by the message.
                LogException(ex, ex.Message, TraceEventType.Error)
                sbErrors.AppendLine("PaymentExpress Response3 " & ex.Message)
            Finally
                ' The status word used in every log entry below: Declined when any error was
                ' recorded and Accepted otherwise.
                Dim transactionApprovedMsg As String =
                        "Accepted"
                If sbErrors.Length > 0 Then _
                    transactionApprovedMsg =
                        "Declined"
                ' Up to four entries are written: the reject description, the confirmation number,
                ' the error lines and the masked request. The card and account numbers reach the
                ' log only after masking.
                If rejectDescr <> String.Empty Then
                    'We do not wish to log the card number, only the reject description and the Transaction ID.
                    cPaySimpleLog.PSMessage(accountId, "Response-" & transactionApprovedMsg, uniquePaymentId & "-" & rejectDescr, _ConfirmationNumber)
                End If

                If _ConfirmationNumber <> String.Empty Then
                    cPaySimpleLog.PSMessage(accountId, "Response-" & transactionApprovedMsg, uniquePaymentId, _ConfirmationNumber)
                End If

                If sbErrors.Length > 0 Then
                    cPaySimpleLog.PSMessage(accountId, "Response-" & transactionApprovedMsg, uniquePaymentId & "-" & sbErrors.ToString, "")
                    cPaySimpleLog.PSMessage(accountId, "PaymentExpress Transaction:", MaskPaymentExpressSecrets(xmlReq), "")
                End If
            End Try
        End If

        ' Builds the final array from sbErrors alone. Split treats any '|' inside the error text
        ' as a separator, which would push later fields along.
        Dim tempReturn() As String
        tempReturn =
            Split("False|Transaction Failed.  template||||", "|")
        If sbErrors.Length > 0 Then
            tempReturn =
                Split("False|Transaction Failed.  " & sbErrors.ToString & "||||", "|")
        Else
            ' The method field is ECHECK or CREDIT according to IsCredit, and the last four digits
            ' come from the matching account or card number. A debit card still reports CREDIT.
            If Not IsCredit Then
                tempReturn =
                    Split(
                        "True|Transaction Passed.  |" &
                        "ECHECK" & "|" &
                        Microsoft.VisualBasic.Right(CheckAccountNumber, 4) &
                      String.Format("|{0}", _ConfirmationNumber) &
                      String.Format("|{0}", fee), "|")
            Else
                tempReturn =
                    Split(
                        "True|Transaction Passed.  |" &
                        "CREDIT" & "|" &
                        Microsoft.VisualBasic.Right(CardNumber, 4) &
                       String.Format("|{0}", _ConfirmationNumber) &
                      String.Format("|{0}", fee), "|")
            End If
        End If

        Return tempReturn
    End Function
    ''' <summary>
    ''' Normalizes a phone number to ###-###-####, so '(555) 123-4567' and '555.123.4567' both
    ''' become '555-123-4567'. After the separators are removed, CLng converts the digits. When CLng
    ''' throws, as for '555-CALL', the stripped text '555CALL' is returned. An eleven-digit value
    ''' such as '15551234567' puts the extra digit in the first group, giving '1555-123-4567'.
    ''' Nothing or blank input returns an empty string.
    ''' </summary>
    Public Function FormatPhone(strPhoneNumber As String) As String
        Try
            strPhoneNumber = (strPhoneNumber & "").Trim
            If (strPhoneNumber <> String.Empty) Then
                strPhoneNumber = Replace(strPhoneNumber, ")", "")
                strPhoneNumber = Replace(strPhoneNumber, "(", "")
                strPhoneNumber = Replace(strPhoneNumber, "-", "")
                strPhoneNumber = Replace(strPhoneNumber, ".", "")
                strPhoneNumber = Replace(strPhoneNumber, Space(1), "")
                strPhoneNumber = CLng(strPhoneNumber).ToString("###-###-####")
            End If

        Catch ex As Exception

        End Try
        Return strPhoneNumber
    End Function
    ''' <summary>
    ''' Point-of-sale card payment. It maps the caller's CreditCardInfo, makes three JSON calls on
    ''' one RestClient (auth token, fee, pin-pad activation), and then polls the activation status
    ''' through the proxy endpoint. Success returns the confirmation number, a bar and the fee, such
    ''' as '...|3.50'. Failure returns text starting 'Error: ': the provider's message for a
    ''' CommunicationException, and a fixed text for anything else.
    ''' </summary>
    Public Function ProcessPAYMENTEXPRESSTransactionPOS(creditInfo As CreditCardInfo) As String
        Dim response As String
        Try
            Dim posInfo = New PaymentExpressPOSInfo With
            {
                .Address = creditInfo.Address,
                .AmountDue = creditInfo.AmountDue,
                .BusinessName = creditInfo.BusinessName,
                .City = creditInfo.City,
                .Email = creditInfo.Email,
                .Name = creditInfo.Name,
                .PaymentCategory = creditInfo.PaymentCategory,
                .PaymentItemType = creditInfo.PaymentItemType,
                .Phone = creditInfo.Phone,
                .PinPadName = creditInfo.PinPadName,
                .State = creditInfo.State,
                .Zip = creditInfo.Zip,
                .IsCredit = creditInfo.IsCredit
            }

            Select Case creditInfo.PaymentChannel
                Case CreditCardPaymentChannel.InPerson
                    posInfo.PaymentChannel = PaymentExpressPaymentChannel.in_person.ToString
                Case CreditCardPaymentChannel.Mail
                    posInfo.PaymentChannel = PaymentExpressPaymentChannel.mail.ToString
                Case CreditCardPaymentChannel.Phone
                    posInfo.PaymentChannel = PaymentExpressPaymentChannel.phone.ToString
                Case Else
                    posInfo.PaymentChannel = PaymentExpressPaymentChannel.unknown.ToString
            End Select

            Select Case creditInfo.PaymentLocation
                Case CreditCardPaymentLocation.Online
                    posInfo.PaymentLocation = PaymentExpressPaymentLocation.COURTWEB.ToString
                Case Else
                    posInfo.PaymentLocation = PaymentExpressPaymentLocation.REVCOURT.ToString
            End Select


            ' The token, fee and activation calls share this client and its
            ' CreditCardProviderPOSEndpoint base address. Status polling uses a separate client on
            ' the proxy endpoint.
            Dim client As New RestClient(Settings.CreditCardProviderPOSEndpoint)

            Dim token As String = GetPaymentExpressToken(client, posInfo) ' Do not really care about token, but need it to activate.
            Dim fee As Decimal = GetPaymentExpressFee(client, posInfo) ' Need the fee to activate, and it is returned with the transaction number and card type since the POS workflow calls the web service 3 times.
            ' The order matters: activation needs the token from the first call as its credential
            ' and the fee from the second call in its payment.
            Dim activationToken As String = ActivePaymentExpressPOS(client, posInfo, token, fee)
            '  Poll for change to status until credit card is charged or error occurs.

            response = GetPaymentExpressPOSStatus(token, activationToken) & "|" & fee.ToString

        Catch soapException As CommunicationException
            ' CommunicationException is what every step raises for provider errors, so its message
            ' is shown to the caller. Any other exception is logged in full and replaced by a
            ' fixed text.
            cPaySimpleLog.PSException(soapException.ToString())
            response = "Error: " & soapException.Message

        Catch ex As Exception
            cPaySimpleLog.PSException(ex.ToString())
            response = "Error: An Error has occurred. Error has been logged."
        End Try
        Return response

    End Function

#Region "New Code Using RestSharp Library"
    ''' <summary>
    ''' Serializes the request without null properties and posts it as the JSON body to
    ''' api/action/epayment. It logs a copy with the PIN replaced by ***, runs the caller's
    ''' handleError on the reply, and returns the deserialized data. handleError receives the masked
    ''' body, so the request text it logs never holds the PIN.
    ''' </summary>
    Private Function HandlePaymentExpressRequest(Of T As PaymentExpressCommonRequest, R As PaymentExpressCommonResponse)(client As RestClient, jsonRequest As T, process As String, handleError As Action(Of IRestResponse(Of R), String)) As R
        Dim request As New RestRequest("api/action/epayment")
        Dim requestBody As String = JsonConvert.SerializeObject(jsonRequest, Newtonsoft.Json.Formatting.None, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})
        request.AddParameter("application/json", requestBody, ParameterType.RequestBody)
        'Never Log Password Here
        Dim loggedRequestBody As String = requestBody
        ' Every occurrence of the PIN text is masked, including inside any other field that
        ' contains the same characters. A blank PIN skips masking, because String.Replace throws
        ' on an empty search string.
        If Not String.IsNullOrEmpty(Settings.PIN) Then loggedRequestBody = requestBody.Replace(Settings.PIN, "***")
        ' Logging failures are swallowed so they cannot stop a payment.
        Try
            cPaySimpleLog.PSMessage(Me.PayingUser.UserCode, "REQUEST", loggedRequestBody, Nothing)
        Catch
        End Try
        Dim response As IRestResponse(Of R) = HandlePaymentExpressResponse(Of R)(client, request, process, loggedRequestBody, True)
        handleError(response, loggedRequestBody)
        Return response.Data
    End Function
    ''' <summary>
    ''' Sends the request as POST or GET, re-reads the body with Newtonsoft, logs it, and throws a
    ''' CommunicationException when no data could be read. For a non-200 status, the message names
    ''' the process and adds the response status, status description and error message. Otherwise it
    ''' reads 'No response from &lt;process&gt;.'.
    ''' </summary>
    Private Function HandlePaymentExpressResponse(Of R)(client As RestClient, request As RestRequest, process As String, requestBody As String, Optional post As Boolean = True) As IRestResponse(Of R)
        Dim response As IRestResponse(Of R)
        If post Then
            response = client.Post(Of R)(request)
        Else
            response = client.Get(Of R)(request)
        End If
        Try
            ' Newtonsoft's result replaces whatever RestSharp deserialized. If Newtonsoft throws,
            ' Data keeps RestSharp's value, which may be Nothing.
            response.Data = JsonConvert.DeserializeObject(Of R)(response.Content)
        Catch
        End Try
        Try
            cPaySimpleLog.PSMessage(Me.PayingUser.UserCode, "RESPONSE", response.Content, Nothing)
        Catch
        End Try
        ' A reply with data is returned even on a non-200 status, which leaves the provider's
        ' error fields to the caller's handleError.
        If response.Data Is Nothing Then
            cPaySimpleLog.PSException(String.Format("{0} - Request - {1}", process, requestBody))
            cPaySimpleLog.PSException(String.Format("{0} - Response - {1}", process, response.Content))
            If response.StatusCode <> HttpStatusCode.OK Then
                Throw New CommunicationException(String.Format("{0} - {1} - {2}{3}{4}", process, response.ResponseStatus, response.StatusDescription, Environment.NewLine, response.ErrorMessage))
            Else
                Throw New CommunicationException(String.Format("No response from {0}.", process))
            End If
        End If
        Return response
    End Function
    ''' <summary>
    ''' Adds the client block (SourceKey, PIN, product) and the user block (the paying user's code
    ''' and the mapped location) to any of the three requests. Activation later swaps the password
    ''' for the auth token.
    ''' </summary>
    Private Sub AddPaymentExpressUserClientInfo(request As PaymentExpressCommonRequest, info As PaymentExpressPOSInfo)
        Dim uiInfo As PaymentExpressClient = New PaymentExpressClient With {
            .password = Settings.PIN,
            .name = Settings.SourceKey,
            .product = Settings.ECheckPaymentProviderProduct
        }
        Dim uiUser As PaymentExpressUser = New PaymentExpressUser With {
            .name = PayingUser.UserCode,
            .location = info.PaymentLocation
        }
        request.client = uiInfo
        request.user = uiUser
    End Sub
    ''' <summary>
    ''' First point-of-sale call. The returned auth_token is the credential for activation and for
    ''' status polling.
    ''' </summary>
    Private Function GetPaymentExpressToken(client As RestClient, info As PaymentExpressPOSInfo) As String
        Dim request As New PaymentExpressAuthRequest With {
            .type = PaymentExpressType.auth_token.ToString,
            .request_id = Guid.NewGuid.ToString
        }
        AddPaymentExpressUserClientInfo(request, info)
        Dim handleError As Action(Of IRestResponse(Of PaymentExpressAuthResponse), String) = New Action(Of IRestResponse(Of PaymentExpressAuthResponse), String)(
            Sub(r, requestBody)
                ' Throws only when the reply's error object has a non-blank message. A reply with
                ' no error object passes through even if auth_token is empty.
                If Not r.Data.error_message Is Nothing Then
                    If Not String.IsNullOrWhiteSpace(r.Data.error_message.message) Then
                        cPaySimpleLog.PSException(String.Format("Token - Request - {0}", requestBody))
                        cPaySimpleLog.PSException(String.Format("Token - Response - {0}", r.Content))
                        Throw New CommunicationException(r.Data.error_message.message)
                    End If
                End If
            End Sub)
        Dim response As PaymentExpressAuthResponse = HandlePaymentExpressRequest(Of PaymentExpressAuthRequest, PaymentExpressAuthResponse)(client, request, "Token", handleError)
        Return response.auth_token
    End Function
    ''' <summary>
    ''' Builds a fee request from the POS info and returns the fee of the first payment in the
    ''' reply.
    ''' </summary>
    Private Function GetPaymentExpressFee(client As RestClient, info As PaymentExpressPOSInfo) As Decimal
        Dim request As New PaymentExpressFeeRequest With {
            .type = PaymentExpressType.fee.ToString,
            .request_id = Guid.NewGuid.ToString
        }
        request.transaction = GetTransactionPayment(info)
        AddPaymentExpressUserClientInfo(request, info)
        Dim handleError As Action(Of IRestResponse(Of PaymentExpressFeeResponse), String) = New Action(Of IRestResponse(Of PaymentExpressFeeResponse), String)(
            Sub(r, requestBody)
                If Not r.Data.error_message Is Nothing Then
                    ' The fee reply's errors come as a list, and only the first entry's message is
                    ' checked and thrown.
                    If r.Data.error_message.Count > 0 Then
                        If Not String.IsNullOrWhiteSpace(r.Data.error_message(0).message) Then
                            cPaySimpleLog.PSException(String.Format("Fee - Request - {0}", requestBody))
                            cPaySimpleLog.PSException(String.Format("Fee - Response - {0}", r.Content))
                            Throw New CommunicationException(r.Data.error_message(0).message)
                        End If
                    End If
                End If
            End Sub)
        Dim response As PaymentExpressFeeResponse = HandlePaymentExpressRequest(Of PaymentExpressFeeRequest, PaymentExpressFeeResponse)(client, request, "Fee", handleError)
        ' GetValueOrDefault turns a missing fee_amount into 0. A reply without a transaction or
        ' without payments raises an exception here instead.
        Return response.transaction.payment(0).fee_amount.GetValueOrDefault
    End Function
    ''' <summary>
    ''' Builds the pin-pad activation request with one payment, one item, the fee from the fee call
    ''' and the billing details, and returns the activation_token that the status poll needs.
    ''' </summary>
    Private Function ActivePaymentExpressPOS(client As RestClient, info As PaymentExpressPOSInfo, token As String, fee As Decimal) As String
        Dim request As New PaymentExpressActivateRequest With {
            .type = PaymentExpressType.pinpad_activation.ToString,
            .request_id = Guid.NewGuid.ToString
        }
        Dim trans As New PaymentExpressTransactionActivation
        ' A non-credit payment is debit_card here, whereas the XML charge path treats a payment
        ' without a card number as echeck.
        trans.payment = New PaymentExpressTransactionPayment With {
            .type = If(info.IsCredit, PaymentExpressPaymentType.credit_card, PaymentExpressPaymentType.debit_card).ToString,
            .channel = info.PaymentChannel,
            .payment_amount = info.AmountDue
        }

        trans.payment.item = New List(Of PaymentExpressTransactionPaymentItem)
        trans.payment.item.Add(New PaymentExpressTransactionPaymentItem With {.amount = info.AmountDue, .category = info.PaymentCategory, .type = info.PaymentItemType})

        request.transaction = trans

        request.transaction.payment.fee_amount = fee

        ' The activation billing block always sends US as the country.
        request.transaction.billing = New PaymentExpressTransactionBilling With {
           .address = info.Address,
           .business_name = info.BusinessName,
           .city = info.City,
           .country = "US",
           .email = info.Email,
           .name = info.Name,
           .phone = info.Phone,
           .state = info.State,
           .zip = info.Zip
        }

        AddPaymentExpressUserClientInfo(request, info)
        request.client.auth_token = token ' Replaces password
        ' With the password cleared, the null-ignoring serializer omits it from the activation
        ' body.
        request.client.password = Nothing

        ' tripos is the fixed pin-pad type, and the name selects the caller's device.
        request.pinpad_config = New PaymentExpressPinPad With {
             .name = info.PinPadName,
             .type = "tripos"
        }
        Dim handleError As Action(Of IRestResponse(Of PaymentExpressActivateResponse), String) = New Action(Of IRestResponse(Of PaymentExpressActivateResponse), String)(
            Sub(r, requestBody)
                If Not r.Data.error_message Is Nothing Then
                    If Not String.IsNullOrWhiteSpace(r.Data.error_message.message) Then
                        cPaySimpleLog.PSException(String.Format("Activate - Request - {0}", requestBody))
                        cPaySimpleLog.PSException(String.Format("Activate - Response - {0}", r.Content))
                        Throw New CommunicationException(r.Data.error_message.message)
                    End If
                End If
            End Sub)
        Dim response As PaymentExpressActivateResponse = HandlePaymentExpressRequest(Of PaymentExpressActivateRequest, PaymentExpressActivateResponse)(client, request, "Activate", handleError)
        Return response.activation_token
    End Function
    ''' <summary>
    ''' Shared builder for the fee request: one payment of the caller's amount with a single item of
    ''' the same amount, so the fee is quoted on the full amount due.
    ''' </summary>
    Private Shared Function GetTransactionPayment(info As PaymentExpressPOSInfo) As PaymentExpressTransaction
        Dim trans As New PaymentExpressTransaction With {
            .payment = New List(Of PaymentExpressTransactionPayment)
        }
        Dim payment As New PaymentExpressTransactionPayment With {
                .type = If(info.IsCredit, PaymentExpressPaymentType.credit_card, PaymentExpressPaymentType.debit_card).ToString,
                .channel = info.PaymentChannel,
                .payment_amount = info.AmountDue
        }
        payment.item = New List(Of PaymentExpressTransactionPaymentItem)
        payment.item.Add(New PaymentExpressTransactionPaymentItem With {.amount = info.AmountDue, .category = info.PaymentCategory, .type = info.PaymentItemType})
        trans.payment.Add(payment)
        Return trans
    End Function
    ''' <summary>
    ''' Polls the activation status endpoint with GET and returns the confirmation number once the
    ''' status is final. A non-blank userErrorMessage other than &lt;nil&gt; throws unless the
    ''' status is card_charged. A final status without a confirmation number throws as well.
    ''' </summary>
    Private Function GetPaymentExpressPOSStatus(token As String, activationToken As String) As String
        Dim client As New RestClient(Settings.CreditCardProviderPOSEndpointProxy)
        ' The status request goes through CreditCardProviderPOSEndpointProxy, not through the
        ' endpoint used for the other three calls.
        Dim request As New RestRequest("api/v1/activation_status", RestSharp.Method.GET)
        Dim json As New PaymentExpressStatusRequest() With {
            .authToken = token,
            .activationToken = activationToken,
            .client = Settings.SourceKey,
            .product = Settings.ECheckPaymentProviderProduct,
            .previousStatus = PaymentExpressStatus.activation_pending.ToString
        }
        ' This JSON text is used only in log entries. The request itself carries the same values
        ' as query parameters added by AddObject.
        Dim requestBody As String = JsonConvert.SerializeObject(json, Newtonsoft.Json.Formatting.None, New JsonSerializerSettings With {.NullValueHandling = NullValueHandling.Ignore})
        request.AddObject(json)

        Dim jsonResponse As PaymentExpressStatusResponse
        ' Each pass sends a new GET with the same parameters, and previousStatus stays
        ' activation_pending on every pass.
        Do
            Dim response As IRestResponse(Of PaymentExpressStatusResponse) = HandlePaymentExpressResponse(Of PaymentExpressStatusResponse)(client, request, "Status", requestBody, False)
            jsonResponse = response.Data

            If Not String.IsNullOrWhiteSpace(jsonResponse.userErrorMessage) Then
                Const CARDCHARGE As String = "card_charged"
                Const NIL As String = "<nil>" ' Go Figure!
                ' An error message that comes with card_charged is ignored, so a charged card
                ' always reaches the confirmation check.
                If jsonResponse.status <> CARDCHARGE AndAlso
                   jsonResponse.userErrorMessage <> NIL Then
                    cPaySimpleLog.PSException(String.Format("Status - Request - {0}", requestBody))
                    cPaySimpleLog.PSException(String.Format("Status - Response - {0}", response.Content))
                    Throw New CommunicationException(jsonResponse.userErrorMessage)
                End If
            End If
            ' Any status other than the three in-progress values ends polling, including
            ' card_charged, charge_failure and sale_error. A failure without an error message
            ' falls through to the confirmation-number check below.
            If jsonResponse.status <> PaymentExpressStatus.activation_pending.ToString AndAlso
            jsonResponse.status <> PaymentExpressStatus.sale_pending.ToString AndAlso
            jsonResponse.status <> PaymentExpressStatus.sale_processing.ToString Then
                Exit Do
            End If
        Loop
        ' A final status with no confirmation, such as a charge_failure without a message, ends
        ' with 'No valid confirmation number received'.
        If String.IsNullOrWhiteSpace(jsonResponse.confirmationNumber) Then
            cPaySimpleLog.PSException(String.Format("Status Invalid Confirmation Number - Request - {0}", requestBody))
            cPaySimpleLog.PSException(String.Format("Status Invalid Confirmation Number - Request - {0}", jsonResponse))
            Throw New CommunicationException("No valid confirmation number received")
        End If
        Return jsonResponse.confirmationNumber
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Private so that every instance has its global object and paying user, which Settings,
    ''' logging and billing lookups need.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Both arguments are stored as given, and neither is checked for Nothing.
    ''' </summary>
    Public Sub New(pGlobal As cGlobal, tPayingUser As cUser)
        _GlobalObject = pGlobal
        _PayingUser = tPayingUser
    End Sub

    Public ReadOnly Property Globals() As cGlobal
        Get
            Return _GlobalObject
        End Get
    End Property
    ''' <summary>
    ''' Read-only view of the message text that GenericToDatabase, ProcessManateeRTL and
    ''' ProcessAuthorizeNetTransaction build.
    ''' </summary>
    Public ReadOnly Property ResponseText() As String
        Get
            Return _ResponseText
        End Get
    End Property
    Public ReadOnly Property PayingUser() As cUser
        Get
            Return _PayingUser
        End Get
    End Property
    Public Property UserPaymentMethod() As UserPaymentMethods
        Get
            Return _UserPaymentMethod
        End Get
        Set(value As UserPaymentMethods)
            _UserPaymentMethod = value
        End Set
    End Property


    ''' <summary>
    ''' ProcessPaySimpleTransaction, PopulatePaySimpleForLogging and ProcessEGov18Conduct write this
    ''' back through CleanupCheckNumber, leaving digits only.
    ''' </summary>
    Public Property CheckNumber() As String
        Get
            Return _CheckNumber
        End Get
        Set(value As String)
            _CheckNumber = value
        End Set
    End Property
    ''' <summary>
    ''' GetBill2PayPostStringForECheck can shorten this to 17 characters on the instance.
    ''' </summary>
    Public Property CheckAccountNumber() As String
        Get
            Return _CheckAccountNumber
        End Get
        Set(value As String)
            _CheckAccountNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Derived, not stored: any non-blank CardNumber makes this a card payment, even when
    ''' UserPaymentMethod says e-check.
    ''' </summary>
    Public ReadOnly Property IsCredit() As Boolean
        Get
            Return Not String.IsNullOrWhiteSpace(CardNumber)
        End Get
    End Property

    ''' <summary>
    ''' A blank value means in_person in the PaymentExpress XML requests.
    ''' </summary>
    Public Property Channel As String

    ''' <summary>
    ''' Auto property that holds Category's value and is public under its own name, so both names
    ''' read and write the same value.
    ''' </summary>
    Public Property _Category As String
    ''' <summary>
    ''' A blank value means the PaymentExpressCategoryCode setting in the fee request.
    ''' PAYMENTEXPRESS_GetFee and PAYMENTEXPRESS_Conduct can both overwrite it.
    ''' </summary>
    Public Property Category() As String
        Get
            Return _Category
        End Get
        Set(value As String)
            _Category = value
        End Set
    End Property

    Public Property _ItemType As String
    ''' <summary>
    ''' A blank value means Tourist Tax in the PaymentExpress requests, and PAYMENTEXPRESS_GetFee
    ''' writes that default back here.
    ''' </summary>
    Public Property ItemType() As String
        Get
            Return _ItemType
        End Get
        Set(value As String)
            _ItemType = value
        End Set
    End Property

    ''' <summary>
    ''' Card billing address fields, read only by the PaymentExpress card branch. Bank payments take
    ''' their address from the stored user record.
    ''' </summary>
    Public Property Address As String

    Public Property City As String

    Public Property State As String

    Public Property Zip As String

    Public Property Phone As String

    Public Property Email As String

    Public Property Country As String

    ''' <summary>
    ''' Consulted only for card payments: with a card number present, True sends debit_card and
    ''' False sends credit_card.
    ''' </summary>
    Public Property IsDebit As Boolean


    ''' <summary>
    ''' Payment kinds set by the caller. upmUnselected and upmCreditCard both equal 0, so a
    ''' comparison against either one also matches the other.
    ''' </summary>
    Public Enum UserPaymentMethods
        upmUnselected = 0
        upmECheck = 1
        upmCreditCard = 0
        upmACHAccount = 2
        upmExternalApi = 3
        upmVoucher = 4
        ' Names the callers use for the same methods.
        CreditCard = upmCreditCard
        ''' <summary>
        ''' Each alias shares its target's value, so Credit and CreditCard also equal upmUnselected,
        ''' and Check and electronic equal upmECheck.
        ''' </summary>
        Credit = upmCreditCard
        ECheck = upmECheck
        Check = upmECheck
        electronic = upmECheck
        ACH = upmACHAccount
    End Enum
    Public Property CheckAccountHolderName() As String
        Get
            Return _CheckAccountHolderName
        End Get
        Set(value As String)
            _CheckAccountHolderName = value
        End Set
    End Property
    ''' <summary>
    ''' GetBill2PayPostStringForECheck can shorten this to 9 characters on the instance.
    ''' </summary>
    Public Property CheckRoutingNumber() As String
        Get
            Return _CheckRoutingNumber
        End Get
        Set(value As String)
            _CheckRoutingNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Normalizes the stored text on every read. Anything starting with s or S returns SAVINGS, and
    ''' everything else, blank included, returns CHECKING. So 'savings' gives SAVINGS, and both
    ''' 'Checking' and '' give CHECKING.
    ''' </summary>
    Public Property CheckOrSavings() As String
        Get
            Dim strType As String =
                "CHECKING"
            ' Assigning Nothing through the setter makes this line throw, because ToLower is
            ' called on the stored value.
            If _CheckOrSavings.ToLower.StartsWith("s") Then
                strType =
                    "SAVINGS"
            End If
            Return strType
        End Get
        Set(value As String)
            _CheckOrSavings = value
        End Set
    End Property
    ''' <summary>
    ''' PAYMENTEXPRESS_Conduct trims this in place and replaces a blank value with 'No Bank Name'.
    ''' </summary>
    Public Property BankName() As String
        Get
            Return _BankName
        End Get
        Set(value As String)
            _BankName = value
        End Set
    End Property
    Public Property CardNameOn() As String
        Get
            Return _CardNameOn
        End Get
        Set(value As String)
            _CardNameOn = value
        End Set
    End Property
    ''' <summary>
    ''' Setting a non-blank value here switches IsCredit to True.
    ''' </summary>
    Public Property CardNumber() As String
        Get
            Return _CardNumber
        End Get
        Set(value As String)
            _CardNumber = value
        End Set
    End Property
    Public Property CardCVV() As String
        Get
            Return _CardCVV
        End Get
        Set(value As String)
            _CardCVV = value
        End Set
    End Property
    Public Property CardExpMonth() As String
        Get
            Return _CardExpMonth
        End Get
        Set(value As String)
            _CardExpMonth = value
        End Set
    End Property
    Public Property CardExpYear() As String
        Get
            Return _CardExpYear
        End Get
        Set(value As String)
            _CardExpYear = value
        End Set
    End Property

    ''' <summary>
    ''' Every settings read goes through the global object, so an instance created with Nothing for
    ''' it fails on first use.
    ''' </summary>
    Protected ReadOnly Property Settings As cSettings
        Get
            Return Globals.Settings
        End Get
    End Property

    ''' <summary>
    ''' Passes the message, optional exception and severity to the global object's logger.
    ''' </summary>
    Public Sub LogException(pEX As Exception, psMessage As String, pErrorType As TraceEventType)
        Globals.LogMessage(psMessage, pEX, pErrorType)
    End Sub
    ''' <summary>
    ''' Validates e-check fields and, when they pass, returns a success array with a random
    ''' six-digit reference without contacting any payment provider. It throws when the
    ''' PaymentStoreInfo setting is off, and returns a 'not supported' failure for any method other
    ''' than upmECheck. The first field is the text of bolCommunicationFailure, which is set True
    ''' when validation passes.
    ''' </summary>
    Public Function GenericToDatabase(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim bolReturnValue As Boolean =
            True
        ' Clearing the field keeps messages from an earlier call on this instance out of this
        ' result.
        _ResponseText =
            String.Empty
        Dim bolCommunicationFailure As Boolean =
            False
        ' The setting is checked before the payment method, so the exception is raised for every
        ' kind of payment.
        If Not Settings.PaymentStoreInfo Then

            Throw New ApplicationException("Cannot use GenericToDatabase echeck handler if PaymentStoreInfo setting is off!")

        End If
        If UserPaymentMethod = UserPaymentMethods.upmECheck Then
            If Me.CheckAccountHolderName.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Account Holder Name is required.<br />"
            End If
            ' The routing number is rejected when CIntFromObj gives 0 or when the trimmed text is
            ' not exactly nine characters, so an eight-digit number fails on length alone.
            Dim nRoutingNumber As Integer =
                FENRIZALib.Conversion.CIntFromObj(Me.CheckRoutingNumber.Trim)
            If Me.CheckRoutingNumber.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Routing Number is required.<br />"
            ElseIf (nRoutingNumber = 0) Or Not (Me.CheckRoutingNumber.Trim.Length = 9) Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "A valid 9 digit routing number is required.<br />"
            End If
            If Me.CheckAccountNumber.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Check Account Number is required.<br />"
            End If
            ' bolCommunicationFailure doubles as the success flag: True here becomes the leading
            ' 'True' field.
            If bolReturnValue Then
                bolCommunicationFailure =
                    True
                ' Random.Next(1, 999999) yields 1 to 999998, padded to six digits, so 42 is
                ' returned as '000042'.
                Dim rnd As New Random
                Return Split(bolCommunicationFailure.ToString & "|" &
                              ResponseText & "|" &
                              "ECHECK" & "|" &
                              Microsoft.VisualBasic.Right(Me.CheckAccountNumber, 4) & "|" &
                              rnd.Next(1, 999999).ToString("000000") & "|", "|")
            End If
            Return Split("False|Transaction Failed.  " & ResponseText & "||||", "|")
        Else
            ' For example, upmCreditCard, whose value is 0, produces 'Transaction Type 0 not
            ' supported.'.
            Return Split("False|Transaction Type " & CInt(Me.UserPaymentMethod) & " not supported.||||", "|")
        End If
    End Function
    ''' <summary>
    ''' Charges an e-check through the ManateeRTL library at the PaymentWebserviceURL setting, after
    ''' checking the holder name, routing number and account number. It throws when that setting is
    ''' blank, even for test requests. The array carries the approval flag, the message, ECHECK, the
    ''' last four account digits and the library's IssueNumber. Known bank-number errors and other
    ''' exceptions return fixed failure texts.
    ''' </summary>
    Public Function ProcessManateeRTL(bolTestRequest As Boolean, decAmount As Decimal, Optional paymentOption As String = "", Optional uniquePaymentId As String = "") As String()

        Dim sPayment As New FENRIZA.[Shared].WelteZa.ManateeRTL
        Dim bolReturnValue As Boolean =
            True
        _ResponseText =
            String.Empty
        Dim bolCommunicationFailure As Boolean =
            False
        If Settings.PaymentWebserviceURL.Trim = "" Then
            Throw New ApplicationException("No setting for PaymentWebserviceURL is database, cannot use payment")
        End If
        sPayment.WSUrl = Settings.PaymentWebserviceURL

        ' Test requests return success before validation and before the library is called.
        If bolTestRequest Then
            Return Split("True|The *test* transaction was successful|" &
                          "ECHECK" & "|" &
                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                          "test1234", "|")
        Else
            ' Any method other than upmECheck skips straight to the generic failure at the end,
            ' with an empty message.
            If UserPaymentMethod = UserPaymentMethods.upmECheck Then
                If Me.CheckAccountHolderName.Length = 0 Then
                    bolReturnValue =
                        False
                    _ResponseText &=
                        "Account Holder Name is required.<br />"
                End If
                If Me.CheckRoutingNumber.Length = 0 Then
                    bolReturnValue =
                        False
                    _ResponseText &=
                        "Routing Number is required.<br />"
                End If
                If Me.CheckAccountNumber.Length = 0 Then
                    bolReturnValue =
                        False
                    _ResponseText &=
                        "Account Number is required.<br />"
                End If
                If bolReturnValue Then
                    If sPayment Is Nothing Then
                        'Payment library failed to load.
                        _ResponseText &=
                            "Error loading the payment library, please check versions."
                        Return Split(False.ToString & "|" & ResponseText & "<br />" & "||||", "|")
                    End If

                    Try
                        Dim transactionApproved As Boolean
                        ' The client IP comes from the current HTTP request, so this call needs a
                        ' live web request context. Without one, HttpContext.Current is Nothing
                        ' and the handler below reports a communication failure.
                        transactionApproved =
                            sPayment.ChargeECheck(Me.CheckRoutingNumber, Me.CheckAccountNumber, CheckNumber, decAmount,
                                                  Me.CheckAccountHolderName, "IP:" & System.Web.HttpContext.Current.Request.UserHostAddress)

                        ' On approval the flag is set True. On decline, the friendly and detailed
                        ' errors are shown, and the library's exception, if any, is logged as a
                        ' warning.
                        If transactionApproved Then
                            bolCommunicationFailure =
                                True
                        Else
                            _ResponseText &=
                                "Your transaction was declined.  Below you can find more information regarding this result:<br />" & sPayment.FriendlyError & " - " &
                                sPayment.DetailError
                            If Not sPayment.ErrorException Is Nothing Then
                                LogException(sPayment.ErrorException,
                                             sPayment.FriendlyError & ":" & sPayment.DetailError & ":" & sPayment.LogOnlyError,
                                             TraceEventType.Warning)
                            End If
                        End If
                        ' Returned for both approval and decline, with IssueNumber as the
                        ' reference in either case.
                        Return Split(bolCommunicationFailure.ToString & "|" &
                                      ResponseText & "|" &
                                      "ECHECK" & "|" &
                                      Microsoft.VisualBasic.Right(Me.CheckAccountNumber, 4) & "|" &
                                      sPayment.IssueNumber.ToString, "|")
                    Catch ex As Exception
                        'Something unexpected happened with the payment, code will need to be validated
                        If ex.Message.Contains("ERROR IN MICR") _
                            OrElse ex.Message.Contains("Invalid Routing Number") Then
                            ' Messages containing 'ERROR IN MICR' or 'Invalid Routing Number' get
                            ' the bank-number text. The match here is case-sensitive, unlike the
                            ' lower-cased match in ProcessPaySimpleTransaction.
                            _ResponseText =
                                "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            LogException(ex,
                                         "Failure Processing Online Payment MICR for User " & Me.PayingUser.UserCode &
                                         " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText &
                                         " - " & sPayment.LogOnlyError, TraceEventType.Error)
                            Return Split(False.ToString & "|" & ResponseText & "||||", "|")
                        Else
                            LogException(ex,
                                         "Failure Processing Online Payment for User " & Me.PayingUser.UserCode &
                                         " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText &
                                         " - " & sPayment.LogOnlyError, TraceEventType.Error)
                            _ResponseText =
                                "Your transaction failed.  Communication with payment provider failed."
                            Return Split(False.ToString & "|" &
                                          ResponseText & "<br />" &
                                          ex.Message & "||||", "|")
                        End If
                    End Try
                End If
            End If
            Return Split("False|Transaction Failed.  " & ResponseText & "||||", "|")
        End If
    End Function
    ''' <summary>
    ''' Processes a payment through the USAePay library using the SourceKey, PIN and SandBox
    ''' settings. Only upmECheck payments are validated and sent. Result code A means approval, and
    ''' error code 31 or a 'duplicate transaction' message is also reported as success. Other
    ''' outcomes return the library's error code and message, and exceptions are sorted into
    ''' bank-number, timeout and communication texts.
    ''' </summary>
    Public Function ProcessPaySimpleTransaction(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()

        ' One library object carries the request for both the Sale and check commands and is
        ' passed whole to the logger.
        Dim ePay As New USAePayAPI.USAePay

        Dim bolReturnValue As Boolean =
            True
        ' A local that hides the ResponseText property, so this method never changes the
        ' instance's message text.
        Dim ResponseText As String =
            ""
        Dim bolCommunicationFailure As Boolean =
            False

        ePay.SourceKey = Settings.SourceKey
        ePay.Pin = Settings.PIN
        ePay.UseSandbox = Settings.SandBox

        Dim bolForceTestFailure As Boolean = False
        If bolForceTestFailure Then
            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            Return Split("False|The *test* transaction failed|" &
                          "ECHECK" & "|" &
                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                          "test1234", "|")
        Else
            If bolTestRequest Then
                cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
                Return Split("True|The *test* transaction was successful|" &
                              "ECHECK" & "|" &
                              Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                              "test1234", "|")
            Else

                ' Payments other than upmECheck fall through to the failure array at the end with
                ' no message.
                If UserPaymentMethod = UserPaymentMethods.upmECheck Then
                    If Me.CheckAccountHolderName.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Account Holder name is required.<br />"
                    End If
                    If Me.CheckRoutingNumber.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Routing Number is required.<br />"
                    End If
                    If Me.CheckAccountNumber.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Account Number is required.<br />"
                    End If
                    If bolReturnValue Then
                        ePay.CardHolder = Me.CheckAccountHolderName
                        ePay.CheckRouting = Me.CheckRoutingNumber.Trim
                        ePay.CheckAccount = Me.CheckAccountNumber.Trim
                        ePay.AccountType = CheckOrSavings

                        ' The cleaned digits are written back to CheckNumber, so '#1001' is stored
                        ' and described as '1001'.
                        CheckNumber = CleanupCheckNumber(CheckNumber)
                        If ePay.AccountType.ToLower.StartsWith("s") Then
                            ePay.Description = "Saving #" & CheckNumber
                        Else
                            ePay.Description = "Check #" & CheckNumber
                        End If


                        Dim _User As cUser = Globals.Users(PayingUser.UserID)
                        ePay.BillingCity = _User.City
                        ePay.BillingCountry = _User.UserCountry
                        ePay.BillingPhone = _User.Phone
                        ePay.BillingStreet = _User.Address1
                        ePay.BillingStreet2 = _User.Address2
                        ePay.BillingState = _User.State
                        ePay.BillingZip = _User.Zip
                        ePay.Amount = decAmount
                        ePay.CustID = PayingUser.UserCode
                        ' IgnoreDupe is set on the library object, and the result handling below
                        ' also treats a duplicate report as success.
                        ePay.IgnoreDupe = True
                        ePay.ClientIP = System.Web.HttpContext.Current.Request.UserHostAddress

                        Try
                            cPaySimpleLog.PSAskInfo(ePay)

                            ' CREDITCARD runs Sale. Any other option runs the check command after
                            ' the timeout is raised to five times its value plus 10, so 45 becomes
                            ' 235.
                            If paymentOption = "CREDITCARD" Then
                                ePay.Sale()
                            Else
                                'Put more in timeout here
                                ePay.Timeout =
                                    (ePay.Timeout * 5) + 10

                                ePay.Command =
                                    "check"
                                ePay.Process()
                            End If

                            Dim resultCodeFromPS As String =
                                (ePay.ResultCode & "").Trim
                            ' A missing result code becomes X, which takes the decline branch
                            ' after a note that no code came back.
                            If resultCodeFromPS = String.Empty Then
                                resultCodeFromPS =
                                    "X"
                                ResponseText &=
                                    "PaySimple did not return a responseCode. "
                            End If
                            Select Case resultCodeFromPS
                                Case "A"
                                    bolCommunicationFailure =
                                        True
                                    ' When RefNum is Nothing it is taken from ResultRefNum, or set
                                    ' to ePay if that is Nothing too. It is then trimmed and
                                    ' upper-cased for the reference field.
                                    If IsNothing(ePay.RefNum) Then
                                        If Not IsNothing(ePay.ResultRefNum) Then
                                            'Note: When unable to pick up on Avs or csv it sets resultrefnum = "e"
                                            ' rather than refnum = "e"
                                            ePay.RefNum =
                                                ePay.ResultRefNum
                                        Else
                                            ePay.RefNum =
                                                "ePay"
                                        End If
                                    End If
                                    ePay.RefNum =
                                        (ePay.RefNum & "").Trim.ToUpper
                                Case Else
                                    bolCommunicationFailure =
                                        False
                                    ' Error code 31, or a message containing 'duplicate
                                    ' transaction', counts as success, so resubmitting an accepted
                                    ' payment is not shown as a decline.
                                    If Convert.ToInt32(ePay.ErrorCode) = 31 _
                                        Or ePay.ErrorMesg.ToLower.Contains("duplicate transaction") Then
                                        'Pay Simple uses 31 for duplicate so all data is good but may be dupe.
                                        bolCommunicationFailure =
                                            True
                                    Else
                                        ResponseText &=
                                            "Your transaction was declined.  Below you can find more information regarding this result:<br />" & ePay.ErrorCode.ToString & " - " &
                                            ePay.ErrorMesg.ToString
                                    End If
                            End Select
                            If IsNothing(ePay.RefNum) Then ePay.RefNum =
                                String.Empty
                            ' The method field is ECHECK even for a CREDITCARD sale, and the last
                            ' four digits come from CheckAccountNumber.
                            Dim Returnstrings() As String =
                                    Split(bolCommunicationFailure.ToString & "|" & ResponseText & "|" & "ECHECK" & "|" &
                                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" & ePay.RefNum.ToString, "|")
                            cPaySimpleLog.PSReponse(ePay, Returnstrings, False)
                            Return Returnstrings
                        Catch ex As Exception
                            'Something unexpected happened with the payment in Pay Simple, code will need to be validated
                            Dim _result(1) As String
                            _result(0) =
                                "ERROR"
                            _result(1) =
                                ex.Message
                            cPaySimpleLog.PSReponse(ePay, _result, True)
                            ' Matching uses the lower-cased message, so bank-number and timeout
                            ' errors are found regardless of case.
                            Dim errMsg As String = ex.Message.ToLower
                            If errMsg.Contains("error in micr") _
                                OrElse errMsg.Contains("invalid routing number") Then
                                ResponseText =
                                    "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Warning)
                                Return Split(False.ToString & "|" & ResponseText & "||||", "|")
                            End If
                            ' Timeouts show the PaymentTimeOutMsg setting, or a fixed text
                            ' advising a retry with the same bank and check number when that
                            ' setting is blank. They are logged as warnings rather than errors.
                            If errMsg.Contains("has timed out") Then
                                ResponseText =
                                    Globals.Settings.PaymentTimeOutMsg.Trim
                                If ResponseText = String.Empty Then ResponseText =
                                      "The payment has timed out.  To avoid duplicate payments, please try again using the same bank and check number. "
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Warning)
                                Return Split(False.ToString & "|" & ResponseText & "||||", "|")
                            Else
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Error)
                                ResponseText =
                                    "Your transaction failed.  Communication with payment provider failed."
                                Return Split(False.ToString & "|" &
                                              ResponseText & "<br />" &
                                              ex.Message & "||||", "|")
                            End If

                        End Try
                    End If
                End If

                ' Reached for non-e-check methods and for failed validation. The accumulated
                ' message follows 'Transaction Failed.  '.
                Dim ReturnstringsFailed() As String = Split(False.ToString & "|" & "Transaction Failed.  " & ResponseText & "||||", "|")
                cPaySimpleLog.PSException(ResponseText)
                Return ReturnstringsFailed
            End If
        End If
    End Function

    ''' <summary>
    ''' Posts a name-value form to the Authorize.Net gateway and splits the '|'-delimited reply. The
    ''' test gateway is used when bolTestRequest is True and the live one otherwise. upmUnselected,
    ''' which equals upmCreditCard, sends card fields, and upmECheck sends bank fields. Any other
    ''' method fails without a request. Messages collect in _ResponseText, and the array's last
    ''' field is the gateway's transaction id.
    ''' </summary>
    Public Function ProcessAuthorizeNetTransaction(bolTestRequest As Boolean, decAmount As Decimal) As String()


        Dim bolReturnValue As Boolean =
            True
        Dim bolCommunicationFailure As Boolean =
            False

        Dim cmdPost As String =
            ""
        Dim x_version As String =
            "3.1"
        Dim x_delim_data As String =
            "TRUE"
        Dim x_delim_char As String =
            "|"
        Dim x_relay_response As String =
            "FALSE"
        Dim x_test_request As String =
            "FALSE"
        Dim amount As String =
            ""
        Dim CCMethod As String =
            "CC"
        Dim eCheckMethod As String =
            "ECHECK"
        Dim TransType As String =
            "AUTH_CAPTURE"
        Dim strCCNum As String =
            ""
        Dim strReturnType As String =
            ""
        Dim strhcl As String =
            ""
        Dim strAuthorizeAPIURL As String =
            ""
        Dim AuthorizeNetLogin As String =
            Settings.AuthorizeNetLogin
        Dim AuthorizeNetTransactionKey As String =
            Settings.AuthorizeNetTransactionKey

        ' When bolTestRequest is True, the test gateway is used and x_test_request is also TRUE.
        strAuthorizeAPIURL =
            If((bolTestRequest), "https://test.authorize.net/gateway/transact.dll", "https://secure.authorize.net/gateway/transact.dll")

        ' Boolean.ToString gives True or False, upper-cased here to TRUE or FALSE to match the
        ' other x_ flags.
        x_test_request =
            bolTestRequest.ToString.ToUpper
        amount =
            decAmount.ToString
        ' The login and transaction key from settings lead the form, and every value is appended
        ' exactly as held, with no URL encoding.
        cmdPost &=
            "x_login=" & AuthorizeNetLogin
        cmdPost &=
            "&x_tran_key=" & AuthorizeNetTransactionKey
        cmdPost &=
            "&x_type=" & TransType
        cmdPost &=
            "&x_amount=" & amount
        cmdPost &=
            "&x_delim_data=" & x_delim_data
        cmdPost &=
            "&x_delim_char=" & x_delim_char
        cmdPost &=
            "&x_relay_response=" & x_relay_response
        cmdPost &=
            "&x_test_request=" & x_test_request
        cmdPost &=
            "&x_version=" & x_version

        ' Card checks require a name of at least 2 characters, a number of at least 12, a CVV of
        ' at least 3, a month, and a four-digit year. A one-digit month is zero-padded, so 7 and
        ' 2027 give x_exp_date 072027.
        If Me.UserPaymentMethod = UserPaymentMethods.upmUnselected Then
            ' Credit Card Processing
            strReturnType =
                "CREDIT"

            Dim CCName As String =
                Me.CardNameOn
            Dim CCNum As String =
                Me.CardNumber
            Dim CCCCV As String =
                Me.CardCVV
            Dim ExpDateMonth As String =
                Me.CardExpMonth
            Dim ExpDateYear As String =
                Me.CardExpYear

            If CCName.Length < 2 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Name on Card is required.<br />"
            End If
            If CCNum.Length < 12 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Card Number is required.<br />"
            Else
                strCCNum =
                    Microsoft.VisualBasic.Right(CCNum, 4)
            End If
            If CCCCV.Length < 3 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "CVV is required.<br />"
            End If
            If ExpDateMonth.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Expiration Date (Month) is required.<br />"
            ElseIf ExpDateMonth.Length = 1 Then
                ExpDateMonth =
                    "0" & ExpDateMonth
            End If
            If Not ExpDateYear.Length = 4 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Expiration Date (Year) is required.<br />"
            End If
            If bolReturnValue Then
                cmdPost &=
                    "&x_method=" & CCMethod
                cmdPost &=
                    "&x_card_num=" & CCNum
                cmdPost &=
                    "&x_exp_date=" & ExpDateMonth & ExpDateYear
                cmdPost &=
                    "&x_card_code=" & CCCCV
            End If
        ElseIf Me.UserPaymentMethod = UserPaymentMethods.upmECheck Then
            ' EChecl Processing
            strReturnType =
                eCheckMethod

            ' E-check checks cover the routing number, account number, account type, bank name and
            ' holder name. x_echeck_type stays WEB unless the account type selects CCD.
            Dim RoutingNumber As String =
                Me.CheckRoutingNumber
            Dim AccountNumber As String =
                Me.CheckAccountNumber
            Dim AccountType As String =
                Me.CheckOrSavings
            Dim BankName As String =
                Me.BankName
            Dim NameOnCheck As String =
                Me.CheckAccountHolderName
            Dim eCheckType As String =
                "WEB"

            If RoutingNumber.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Routing Number is required.<br />"
            End If
            If AccountNumber.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Account Number is required.<br />"
            Else
                strCCNum =
                    Microsoft.VisualBasic.Right(AccountNumber, 4)
            End If
            If AccountType.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Account Type is required.<br />"
            Else
                Select Case AccountType
                    Case "CHECKING"
                    Case "BUSINESSCHECKING"
                        eCheckType =
                            "CCD"
                    Case "SAVINGS"
                End Select
            End If
            ' This is the only e-check handler here that requires a bank name.
            If BankName.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Bank Name is required.<br />"
            End If
            If Me.CheckAccountHolderName.Length = 0 Then
                bolReturnValue =
                    False
                _ResponseText &=
                    "Account Name is required.<br />"
            End If
            If bolReturnValue Then
                cmdPost &=
                    "&x_method=" & eCheckMethod
                cmdPost &=
                    "&x_bank_aba_code=" & RoutingNumber
                cmdPost &=
                    "&x_bank_acct_num=" & AccountNumber
                cmdPost &=
                    "&x_bank_name=" & BankName
                cmdPost &=
                    "&x_bank_acct_name=" & NameOnCheck
                cmdPost &=
                    "&x_echeck_type=" & eCheckType
            End If
        Else
            bolReturnValue =
                False
            _ResponseText =
                "No payment method has been selected.<br>"
        End If

        ' Only a request that passed validation is sent. Otherwise the array carries False and the
        ' collected messages.
        If bolReturnValue Then

            Dim strResponse As String
            Dim objStreamWriter As StreamWriter =
                Nothing
            'Below is using direct connection to Authorizenet
            Dim myWebRequest As HttpWebRequest =
                CType(HttpWebRequest.Create(strAuthorizeAPIURL), HttpWebRequest)

            myWebRequest.Method =
                "POST"
            ' ContentLength is the character count of the form, which equals its byte count while
            ' the text is ASCII.
            myWebRequest.ContentLength =
                cmdPost.Length
            myWebRequest.ContentType =
                "application/x-www-form-urlencoded"
            Try 'Fails on Com at time
                objStreamWriter =
                    New StreamWriter(myWebRequest.GetRequestStream)
                objStreamWriter.Write(cmdPost)
            Catch ex As Exception
                ' A failure while writing the body is logged but not rethrown, and GetResponse
                ' below is still attempted.
                LogException(ex, ex.Message, TraceEventType.Error)
            Finally
                If objStreamWriter IsNot Nothing Then objStreamWriter.Close()
            End Try

            Dim myWebResponse As HttpWebResponse =
                  CType(myWebRequest.GetResponse(), System.Net.HttpWebResponse)

            Dim myResponseStream As Stream =
                    myWebResponse.GetResponseStream()

            Dim encode As System.Text.Encoding =
                  System.Text.Encoding.GetEncoding("utf-8")

            Dim myStreamReader As StreamReader =
                  New StreamReader(myResponseStream, encode)
            strResponse =
                myStreamReader.ReadToEnd
            myStreamReader.Close()
            myResponseStream.Close()
            myWebResponse.Close()

            ' The reply is split on the same '|' that the request named in x_delim_char. Fields 0
            ' to 6 are response code, subcode, reason code, reason text, auth code, AVS result and
            ' transaction id. A reply with fewer than seven fields makes these index reads throw.
            Dim Returnstrings() As String =
                  strResponse.Split(x_delim_char)
            Dim x_response_code As String =
                Returnstrings(0)
            Dim x_response_subcode As String =
                Returnstrings(1)
            Dim x_response_reason_code As String =
                Returnstrings(2)
            Dim x_response_reason_text As String =
                "<li>" & Returnstrings(3) & "<br />"
            Dim x_auth_code As String =
                Returnstrings(4)
            Dim x_avs_code As String =
                ""
            Dim strAVS As String =
                Returnstrings(5)
            Dim strTransID As String =
                Returnstrings(6)
            strhcl =
                strTransID

            ' Only AVS codes A, B and E add a note to the not-approved message.
            Select Case strAVS
                Case "A"
                    x_avs_code &=
                        "<li>Address (Street) matches, Zip does not.<br />"
                Case "B"
                    x_avs_code &=
                        "<li>Address information not provided for AVS check.<br />"
                Case "E"
                    x_avs_code &=
                        "<li>AVS error.<br />"
            End Select

            ' Response code 1 means approval. Codes 2, 3 and any other value give the same
            ' not-approved message with the reason text and AVS note.
            Select Case x_response_code
                Case "1"
                    _ResponseText =
                        "The transaction has been completed successfully.<br />"
                    bolCommunicationFailure =
                        True
                Case "2"
                    _ResponseText =
                        "Your transaction was not approved.  Please see the reason(s) below.<br />" & x_response_reason_text & x_avs_code
                Case "3"
                    _ResponseText =
                        "Your transaction was not approved.  Please see the reason(s) below.<br />" & x_response_reason_text & x_avs_code
                Case Else
                    _ResponseText =
                        "Your transaction was not approved.  Please see the reason(s) below.<br />" & x_response_reason_text & x_avs_code
            End Select
        End If
        ' The transaction id is returned whether or not the gateway approved. The last-four field
        ' is empty when the number failed validation.
        Return Split(bolCommunicationFailure.ToString & "|" & ResponseText & "|" & strReturnType & "|" & Microsoft.VisualBasic.Right(strCCNum, 4) & "|" & strhcl, "|")
    End Function
    ''' <summary>
    ''' Finds the e-check handler named by the ECheckPaymentProvider setting.
    ''' </summary>
    Public Function GetECheckMethod() As MethodInfo
        Return GetECheckMethod(Settings.ECheckPaymentProvider)
    End Function
    ''' <summary>
    ''' Looks up a public instance method whose name matches the CreditPaymentProvider setting,
    ''' ignoring case, so 'processpaysimpletransaction' finds ProcessPaySimpleTransaction. A name
    ''' with no match throws an ApplicationException that names the setting.
    ''' </summary>
    Public Function GetCreditCardMethod() As MethodInfo
        Dim sPaymentProvider As String =
            Settings.CreditPaymentProvider
        Dim _ProcessTransactionMethod As MethodInfo =
            Me.GetType.GetMethod(sPaymentProvider,
                                 Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or
                                 Reflection.BindingFlags.Instance)
        If _ProcessTransactionMethod Is Nothing Then
            Throw New ApplicationException("Invalid Credit card provider name: " & sPaymentProvider &
                                           " check Setting CreditPaymentProvider")
        End If
        Return _ProcessTransactionMethod
    End Function
    ''' <summary>
    ''' Same lookup for an explicit name. The caller invokes the returned MethodInfo with the
    ''' arguments that its target method declares.
    ''' </summary>
    Public Function GetECheckMethod(psMethodName As String) As MethodInfo
        Dim _ProcessTransactionMethod As MethodInfo =
            Me.GetType.GetMethod(psMethodName,
                                 Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Public Or
                                 Reflection.BindingFlags.Instance)
        If _ProcessTransactionMethod Is Nothing Then
            Throw New ApplicationException("Invalid Echeck provider name: " & psMethodName &
                                           " check Setting ECheckPaymentProvider")
        End If
        Return _ProcessTransactionMethod
    End Function
    ''' <summary>
    ''' Returns True when the given provider method name, compared without case, is one of seven
    ''' handlers: ProcessPaySimpleTransaction, ProcessBILL2PAY, ProcessBILL2PAY2020API,
    ''' ProcessNCourtTransaction, ProcessPAYMENTEXPRESSTransaction, ProcessPOINTNPAYTransaction and
    ''' ProcessEGov18. Any other name, including ProcessAuthorizeNetTransaction, returns False.
    ''' </summary>
    Public Shared Function RequiresDelayedAction(psMethodName As String) As Boolean
        Const sPaySimple As String =
              "ProcessPAYMENTEXPRESSTransaction"

        Dim sProcess As String =
            sPaySimple.ToLower
        Dim bProcess As Boolean =
            False
        ' Passing Nothing makes ToLower throw.
        psMethodName =
            psMethodName.ToLower
        Select Case psMethodName
            Case "processpaysimpletransaction"
                bProcess =
                    True
            Case "processbill2pay"
                bProcess =
                    True
            Case "processbill2pay2020api"
                bProcess =
                    True
            Case "processncourttransaction"
                bProcess =
                    True
            ' The constant is lower-cased above so that it matches the lower-cased input.
            Case sProcess ' "processpaymentexpresstransaction"
                bProcess =
                    True
            Case "processpointnpaytransaction"
                bProcess =
                    True
            Case "processegov18"
                bProcess =
                    True
        End Select
        Return bProcess
    End Function
    ''' <summary>
    ''' Charges an e-check through Bill2Pay by posting the XML from GetBill2PayPostStringForECheck
    ''' as a form body, then reads StatusCode, ConfirmationNumber and Message from the reply. Only
    ''' upmECheck is accepted. Status 1000, or any message containing 'duplicate', counts as
    ''' success, and other codes are described from the CreditCardError lookup list. A USAePay
    ''' object is filled only so that PSReponse can log the payment.
    ''' </summary>
    Public Function ProcessBILL2PAY(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()

        Dim ePay As New USAePayAPI.USAePay
        Dim bolReturnValue As Boolean =
            True
        Dim returnStrings() As String =
            Nothing
        Dim strErrMsg As String =
            String.Empty
        Dim strStatusCode As String =
            String.Empty
        Dim strConfirmationNumber As String =
            String.Empty
        Dim strEmessage As String =
            String.Empty
        Dim bolCommunicationFailure As Boolean =
            False
        ' A test request sets a success array, and the Not bolTestRequest block below is skipped.
        If bolTestRequest Then
            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            returnStrings =
                Split("True|The *test* transaction was successful|" &
                              "ECHECK" & "|" &
                              Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                              "test1234", "|")
        End If
        If Not bolTestRequest Then
            ' For non-e-check methods the array reports 'System only accepts EChecks.' with the
            ' account's last four digits, and the e-check block that follows is skipped.
            If UserPaymentMethod <> UserPaymentMethods.upmECheck Then
                bolReturnValue =
                    False
                strErrMsg &=
                    "System only accepts EChecks.<br />"
                returnStrings =
                Split(bolReturnValue.ToString & "|" &
                     strErrMsg & "|" &
                    "ECHECK" & "|" &
                    Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                    strConfirmationNumber, "|")
            End If
            If UserPaymentMethod = UserPaymentMethods.upmECheck Then

                If Me.CheckAccountHolderName.Length = 0 Then
                    bolReturnValue =
                        False
                    strErrMsg &=
                        "Account Holder name is required.<br />"
                End If
                If Me.CheckRoutingNumber.Length = 0 Then
                    bolReturnValue =
                        False
                    strErrMsg &=
                        "Routing Number is required.<br />"
                End If
                If Me.CheckAccountNumber.Length = 0 Then
                    bolReturnValue =
                        False
                    strErrMsg &=
                        "Account Number is required.<br />"
                End If

                If Not bolReturnValue Then
                    returnStrings =
                        Split(False.ToString & "|" &
                              strErrMsg & "|" &
                              "ECHECK" & "|" &
                              Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                              strConfirmationNumber, "|")
                End If
                If bolReturnValue Then
                    cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
                    PopulatePaySimpleForLogging(ePay, decAmount)
                    ' Building the post string also truncates CheckAccountNumber to 17 and
                    ' CheckRoutingNumber to 9 characters on this instance, so every later
                    ' Right(CheckAccountNumber, 4) reads the truncated number.
                    Dim urlParameters As String =
                        GetBill2PayPostStringForECheck(decAmount, sReturnIdsForDashBoard, sAccountName)
                    ' When the capture setting is non-blank, the full post string, bank numbers
                    ' included, is written to the exception log.
                    Dim urlParametersToLog As String =
                        Settings.PaymentWebserviceURLCapturePostString.Trim
                    If urlParametersToLog <> String.Empty Then
                        cPaySimpleLog.PSException("Setting PaymentWebserviceURLCapturePostString is on " &
                                                  Environment.NewLine & urlParameters)
                    End If
                    Try
                        Dim baseAddress As String
                        baseAddress = Settings.PaymentWebserviceURL
                        If Not baseAddress.EndsWith("?") Then
                            baseAddress = baseAddress & "?"
                        End If
                        Dim request As HttpWebRequest = CType(WebRequest.Create(baseAddress), HttpWebRequest)
                        request.KeepAlive = False
                        request.AllowAutoRedirect = False

                        Dim myStreamReader As StreamReader

                        ' Our postvars
                        Dim byteArray As Byte() = System.Text.Encoding.GetEncoding(1252).GetBytes(urlParameters)
                        ' The body is code page 1252 bytes, so this length is the byte count in
                        ' that encoding.
                        request.ContentLength = byteArray.Length
                        ' Called only by users of this web site.
                        Const RequestTimeoutMs As Integer =
                        1000 * 10
                        ' Adds 10 seconds to the request's existing timeout. From the framework
                        ' default of 100000 ms the wait becomes 110000 ms.
                        request.Timeout +=
                            RequestTimeoutMs
                        request.Method =
                            "POST"
                        request.ContentType =
                            "application/x-www-form-urlencoded"
                        ' Write the request
                        Dim myResponseStream As Stream =
                            request.GetRequestStream
                        myResponseStream.Write(byteArray,
                                               0,
                                               byteArray.Length)
                        myResponseStream.Close()

                        ' Get the response
                        Dim response As HttpWebResponse = DirectCast(request.GetResponse(), HttpWebResponse)
                        myStreamReader =
                            New StreamReader(response.GetResponseStream())
                        strEmessage =
                            myStreamReader.ReadToEnd
                        myStreamReader.Close()

                        ' GetElementValue finds the first tag pair by plain text search, so a
                        ' repeated tag returns its first occurrence.
                        strStatusCode =
                            GetElementValue("StatusCode", strEmessage)
                        strConfirmationNumber =
                            GetElementValue("ConfirmationNumber", strEmessage)
                        strErrMsg =
                            GetElementValue("Message", strEmessage)
                        ePay.RefNum =
                            strConfirmationNumber
                        ' This overwrites the logging copy so that it records returns and
                        ' confirmation together. The loop then drops characters from the front
                        ' until 49 remain, so a 60-character value loses its first 11 and keeps
                        ' the confirmation at the end.
                        ePay.CheckRouting =
                            String.Format("Returns={0} Confirmation={1}", sReturnIdsForDashBoard, strConfirmationNumber)
                        'field is only 50 characters so shorten concatenated value until length allowed.
                        Do Until ePay.CheckRouting.Length <= 49
                            ePay.CheckRouting =
                            ePay.CheckRouting.Substring(1)
                        Loop
                        strErrMsg =
                            (strErrMsg & "").Trim
                        ' A duplicate detected through the message forces status 1000 and the
                        ' confirmation text DupRequest. A plain 1000 status keeps whatever
                        ' confirmation was returned.
                        If strStatusCode = "1000" Or strErrMsg.ToLower.Contains("duplicate") Then
                            ' 1000 "DuplicateRequest"
                            bolCommunicationFailure =
                                True
                            If strErrMsg.ToLower.Contains("duplicate") Then
                                strStatusCode =
                                    "1000"
                                strConfirmationNumber =
                                    "DupRequest"
                            End If
                            returnStrings =
                                Split(bolCommunicationFailure.ToString & "|" &
                                      strErrMsg & "|" &
                                      "ECHECK" & "|" &
                                      Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                                      strConfirmationNumber, "|")
                            cPaySimpleLog.PSReponse(ePay, returnStrings, False)
                        Else
                            bolCommunicationFailure =
                                False
                            Dim sb As New StringBuilder
                            If strErrMsg <> String.Empty Then
                                sb.AppendLine(strErrMsg)
                            End If

                            ' The status code is looked up in the CreditCardError list. An unknown
                            ' code produces 'Error:  Bill2Pay error code N not found in
                            ' tblLookup', added after any message from the reply.
                            If Globals.Lookups.CodeExists(strStatusCode, "CreditCardError") Then
                                sb.AppendLine(Globals.Lookups.GetDescriptionForCode(strStatusCode,
                                                                                    "CreditCardError"))
                            Else
                                sb.AppendLine( _
                                    String.Format("Error:  Bill2Pay error code {0} not found in tblLookup",
                                                  strStatusCode))
                            End If
                            If sb.Length = 0 Then
                                sb.AppendLine("Bill2Pay unknown error")
                            End If
                            strErrMsg =
                                sb.ToString
                            returnStrings =
                                Split(bolCommunicationFailure.ToString & "|" &
                                      strErrMsg & "|" &
                                      "ECHECK" & "|" &
                                      Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                                      strConfirmationNumber, "|")
                            cPaySimpleLog.PSReponse(ePay, returnStrings, False)
                        End If
                    Catch ex As WebException
                        ' For HTTP errors, the response body is appended when present and the
                        ' exception message otherwise.
                        bolCommunicationFailure =
                            False
                        strStatusCode =
                            "Failed"
                        strErrMsg &=
                            Environment.NewLine
                        strErrMsg &=
                            If(ex.Response Is Nothing, ex.Message, New StreamReader(ex.Response.GetResponseStream).ReadToEnd)
                        cPaySimpleLog.PSException(strErrMsg)
                        returnStrings =
                            Split(bolCommunicationFailure.ToString & "|" &
                                  strErrMsg & "|" &
                                  "ECHECK" & "|" &
                                  Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                                  strConfirmationNumber, "|")

                    Catch ex As Exception
                        bolCommunicationFailure =
                            False
                        strStatusCode =
                            "Failed"
                        strErrMsg &=
                            Environment.NewLine
                        strErrMsg &=
                            ex.Message
                        cPaySimpleLog.PSException(strErrMsg)
                        returnStrings =
                            Split(bolCommunicationFailure.ToString & "|" &
                                  strErrMsg & "|" &
                                  "ECHECK" & "|" &
                                  Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                                  strConfirmationNumber, "|")
                    End Try
                End If
            End If
        End If
        ' Final guard: if no branch produced an array, an 'Unexpected failure.' result is built
        ' and logged.
        If returnStrings Is Nothing Then
            bolCommunicationFailure =
                False
            strStatusCode =
                "Failed"
            strErrMsg &=
                Environment.NewLine
            strErrMsg &=
                "Unexpected failure."
            returnStrings =
                Split(bolCommunicationFailure.ToString & "|" &
                      strErrMsg & "|" &
                      "ECHECK" & "|" &
                      Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" &
                      strConfirmationNumber, "|")
            cPaySimpleLog.PSReponse(ePay, returnStrings, True)
        End If
        Return returnStrings
    End Function

    ''' <summary>
    ''' Fills the Bill2Pay e-check XML template by replacing each [__Name__] marker. Fee comes from
    ''' the ECheckconvenienceFee setting, VendorReferenceCode1 from the return ids, Product from the
    ''' PIN setting, and Comments from the account name, followed by the payer's name and bank
    ''' details. The final Trim removes the leading line break. As a side effect, the method
    ''' shortens CheckAccountNumber to 17 and CheckRoutingNumber to 9 characters on the instance.
    ''' </summary>
    Private Function GetBill2PayPostStringForECheck(decAmount As Decimal, returnIdsForDashboard As String, accountName As String) As String
        Dim result As String = "" & vbCrLf &
        "<?xml version='1.0' encoding='utf-8'?>" & vbCrLf &
        " <Transaction>" & vbCrLf &
        " <Token>[__Token__]</Token>" & vbCrLf &
        " <Amount>[__Amount__]</Amount>" & vbCrLf &
        " <Fee>[__Fee__]</Fee>" & vbCrLf &
        "  <VendorReferenceCode1>" & "<![CDATA[[__VendorReferenceCode1__]]]></VendorReferenceCode1>" & vbCrLf &
        " <Product>[__Product__]</Product>" & vbCrLf &
        "                <Comments>" & "<![CDATA[[__Comments__]]]></Comments>" & vbCrLf &
        "                <PayByCreditCard>" & vbCrLf &
        "                <CreditCard>" & vbCrLf &
        "                <CreditCardNumber></CreditCardNumber>" & vbCrLf &
        "                <ExpirationMonth></ExpirationMonth>" & vbCrLf &
        "                <ExpirationYear></ExpirationYear>" & vbCrLf &
        "                <SecurityCode></SecurityCode>" & vbCrLf &
        "                <CardType></CardType>" & vbCrLf &
        "                </CreditCard>" & vbCrLf &
        "                <CardOwner>" & vbCrLf &
        "                <CountryCode></CountryCode>" & vbCrLf &
        "                <FirstName></FirstName>" & vbCrLf &
        "                <LastName></LastName>" & vbCrLf &
        "                <State></State>" & vbCrLf &
        "                <ZipCode></ZipCode>" & vbCrLf &
        "                <City></City>" & vbCrLf &
        "                </CardOwner>" & vbCrLf &
        "                </PayByCreditCard>" & vbCrLf &
        "                <PayByECheck>" & vbCrLf &
        "                <BankAccountOwner>" & vbCrLf &
        "                <FirstName>" & "<![CDATA[[__FirstName__]]]></FirstName>" & vbCrLf &
        "                <LastName>" & "<![CDATA[[__LastName__]]]></LastName>" & vbCrLf &
        "                </BankAccountOwner>" & vbCrLf &
        "                <BankAccount>" & vbCrLf &
        "                <BankAccountType>[__BankAccountType__]</BankAccountType>" & vbCrLf &
        "                <BankAccountNumber>[__BankAccountNumber__]</BankAccountNumber>" & vbCrLf &
        "                <BankRoutingNumber>[__BankRoutingNumber__]</BankRoutingNumber>" & vbCrLf &
        "                </BankAccount>" & vbCrLf &
        "                </PayByECheck>" & vbCrLf &
        "                </Transaction> "

        ' Commas and apostrophes are removed, and the name is cut one character at a time from the
        ' end until it is at most 200 long.
        Dim _accountName As String = accountName.Replace(",", "").Replace("'", "").Trim
        Do Until _accountName.Length <= 200
            _accountName =
                _accountName.Substring(0, _accountName.Length - 1)
        Loop
        ' Bill2Pay Token is settings.SourceKey
        result = result.Replace("[__Token__]", Settings.SourceKey)
        result = result.Replace("[__Fee__]", Settings.ECheckconvenienceFee.ToString.Replace("$", "").Replace(",", ""))
        result = result.Replace("[__VendorReferenceCode1__]", returnIdsForDashboard)
        result = result.Replace("[__Product__]", Settings.PIN)
        result = result.Replace("[__Comments__]", _accountName)
        Dim _User As cUser = Globals.Users(PayingUser.UserID)
        Dim FirstName As String = ""
        Dim LastName As String = ""
        ' The name comes from UserName, or from ContactName when UserName is blank.
        Dim full_name As String = (_User.UserName & "").Trim
        If full_name = String.Empty Then
            full_name = (_User.ContactName & "").Trim
        End If

        ' The name is split at the last space, so 'Mary Ann Smith' gives 'Mary Ann' and ' Smith'.
        ' A single word such as 'Cher' is used as both first and last name.
        Dim LastSpace As Integer = full_name.LastIndexOf(" ")
        If LastSpace = -1 Then
            FirstName = full_name
            LastName = full_name
        End If
        If LastSpace <> -1 Then
            FirstName = full_name.Substring(0, LastSpace).Trim()
            LastName = full_name.Substring(LastSpace, full_name.Length - LastSpace)
        End If
        ' Removing +, -, commas, &, spaces, underscores and apostrophes turns 'Mary Ann' into
        ' 'MaryAnn' and ' Smith' into 'Smith'. An empty result becomes firstName or lastName.
        FirstName = FirstName.Replace("+", "").Replace("-", "").Replace(",", "").Replace("&", "").Replace(" ", "").Replace("_", "").Replace("'", "").Trim
        LastName = LastName.Replace("+", "").Replace("-", "").Replace(",", "").Replace("&", "").Replace(" ", "").Replace("_", "").Replace("'", "").Trim
        If FirstName = String.Empty Then FirstName = "firstName"
        If LastName = String.Empty Then LastName = "lastName"
        ' First names are cut to 20 characters and last names to 30, one character at a time from
        ' the end.
        Do Until FirstName.Length <= 20 ' Bill2Pay namne field limit
            FirstName =
                FirstName.Substring(0, FirstName.Length - 1)
        Loop
        Do Until LastName.Length <= 30 ' Bill2Pay namne field limit
            LastName =
                LastName.Substring(0, LastName.Length - 1)
        Loop
        ' Names are URL-encoded inside their CDATA sections, so a character such as é arrives
        ' percent-encoded.
        result = result.Replace("[__FirstName__]", System.Web.HttpUtility.UrlEncode(FirstName))
        result = result.Replace("[__LastName__]", System.Web.HttpUtility.UrlEncode(LastName))
        ' First letter of CHECKING or SAVINGS, which is C or S.
        result = result.Replace("[__BankAccountType__]", CheckOrSavings.Substring(0, 1))
        ' These loops shorten the instance's own properties, so an account number of 20 digits
        ' keeps its first 17.
        Do Until CheckAccountNumber.Length <= 17 ' Bill2Pay account field limit
            CheckAccountNumber =
                CheckAccountNumber.Substring(0, CheckAccountNumber.Length - 1)
        Loop
        result = result.Replace("[__BankAccountNumber__]", CheckAccountNumber.Trim)
        Do Until CheckRoutingNumber.Length <= 9  ' Bill2Pay routing field limit
            CheckRoutingNumber =
                CheckRoutingNumber.Substring(0, CheckRoutingNumber.Length - 1)
        Loop
        result = result.Replace("[__BankRoutingNumber__]", CheckRoutingNumber)

        result = result.Replace("[__Amount__]", decAmount.ToString.Replace("$", "").Replace(",", ""))

        Return result.Trim
    End Function
    ''' <summary>
    ''' Returns the trimmed text between the first &lt;tag&gt; and the first &lt;/tag&gt; in body.
    ''' For '&lt;StatusCode&gt; 1000 &lt;/StatusCode&gt;' and the tag StatusCode, the result is
    ''' '1000'. The search is case-sensitive. When the closing tag is missing, or does not come
    ''' after the opening tag's end, the result is an empty string.
    ''' </summary>
    Private Function GetElementValue(tag As String, body As String) As String
        Dim tagResult As String =
            String.Empty
        Dim tagStart As String =
            String.Format("<{0}>", tag)
        Dim valueStart As Integer =
            body.IndexOf(tagStart) + tagStart.Length
        Dim valueEnd As Integer =
            body.IndexOf(String.Format("</{0}>", tag))
        If valueEnd > valueStart Then
            tagResult =
                body.Substring(valueStart, valueEnd - valueStart).Trim
        End If
        tagResult =
            (tagResult & "").Trim
        Return tagResult
    End Function
    ''' <summary>
    ''' Copies the check details, cleaned check number, stored user address, amount, customer id and
    ''' client IP onto a USAePay object that is used only for logging. It also writes the cleaned
    ''' check number back to CheckNumber. Reading the client IP requires a current HTTP context.
    ''' </summary>
    Private Sub PopulatePaySimpleForLogging(PaySimpleForLogggingOnly As USAePayAPI.USAePay, decAmount As Decimal)
        PaySimpleForLogggingOnly.CardHolder =
            Me.CheckAccountHolderName
        PaySimpleForLogggingOnly.CheckRouting =
            Me.CheckRoutingNumber.Trim
        PaySimpleForLogggingOnly.CheckAccount =
            Me.CheckAccountNumber.Trim
        PaySimpleForLogggingOnly.AccountType =
            Me.CheckOrSavings

        CheckNumber =
            CleanupCheckNumber(Me.CheckNumber)
        If PaySimpleForLogggingOnly.AccountType.ToLower.StartsWith("s") Then
            PaySimpleForLogggingOnly.Description =
                "Saving #" & CheckNumber
        Else
            PaySimpleForLogggingOnly.Description =
                "Check #" & CheckNumber
        End If


        Dim _User As cUser =
            Globals.Users(PayingUser.UserID)
        PaySimpleForLogggingOnly.BillingCity =
            _User.City
        PaySimpleForLogggingOnly.BillingCountry =
            _User.UserCountry
        PaySimpleForLogggingOnly.BillingPhone =
            _User.Phone
        PaySimpleForLogggingOnly.BillingStreet =
            _User.Address1
        PaySimpleForLogggingOnly.BillingStreet2 =
            _User.Address2
        PaySimpleForLogggingOnly.BillingState =
            _User.State
        PaySimpleForLogggingOnly.BillingZip =
            _User.Zip
        PaySimpleForLogggingOnly.Amount =
            decAmount
        PaySimpleForLogggingOnly.CustID =
            PayingUser.UserCode
        PaySimpleForLogggingOnly.IgnoreDupe =
            True
        PaySimpleForLogggingOnly.ClientIP =
            System.Web.HttpContext.Current.Request.UserHostAddress
    End Sub
    ''' <summary>
    ''' Keeps only digit characters, so '#1001-A' becomes '1001'. Nothing and text without digits
    ''' both give an empty string.
    ''' </summary>
    Private Function CleanupCheckNumber(temp As String) As String
        If IsNothing(temp) Then temp =
            String.Empty
        'Only digits allowed, web developer should do this but just incase user enters a text character
        Dim strCleanCheckNumber As String =
                String.Empty
        For Each c As Char In temp
            If Char.IsDigit(c) Then
                strCleanCheckNumber &= c
            End If
        Next
        Return strCleanCheckNumber
    End Function
    ''' <summary>
    ''' Sends an e-check to the NCourt partner web service with the payer's stored address and
    ''' cleaned bank details. It returns success with uniquePaymentId as the reference, or a failure
    ''' array with the collected messages. An account number, a check number with at least one
    ''' digit, and a routing number are required. A failed authorization whose message starts with
    ''' 'duplicate' gets a fixed text asking the payer to contact the administrator.
    ''' </summary>
    Public Function ProcessNCourtTransaction(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim responseCode As String =
            String.Empty
        Dim NcourtPaymentInfo As FENRIZA.Excise.Remoting.PartnerService.PaymentInfo =
            Nothing
        Dim NCourtPaymentService As FENRIZA.Excise.Remoting.PartnerService.PartnerWebSvcs =
            Nothing
        Dim authReply As FENRIZA.Excise.Remoting.PartnerService.AuthorizationReturn =
            Nothing

        Dim errorMsg As String =
            String.Empty
        Dim _User As cUser
        Try
            NCourtPaymentService =
                New FENRIZA.Excise.Remoting.PartnerService.PartnerWebSvcs
            NCourtPaymentService.Url =
                Settings.PaymentWebserviceURL
            ' Multiplies the proxy's timeout by ten and adds 10000, so a starting value of 100000
            ' ms becomes 1010000 ms.
            NCourtPaymentService.Timeout =
                (NCourtPaymentService.Timeout * 10) + 10000
        Catch ex As Exception
            NCourtPaymentService =
                Nothing
            errorMsg =
                "New PartnerWebSvcs() = " & ex.Message
            ' A failure to create the proxy is logged with an amount of 0 and returned as a
            ' failure array.
            cPaySimpleLog.PSAskInfo(errorMsg, 0)
        End Try
        If NCourtPaymentService Is Nothing Then
            Return Split("False|Transaction Failed.  " & errorMsg & "||||", "|")
        End If
        ' Logged with the check number, holder name and amount before validation, so even rejected
        ' input leaves a Begin entry.
        cPaySimpleLog.PSMessage("Begin", CheckNumber, CheckAccountHolderName & " - " & decAmount.ToString, "")
        _User =
            Globals.Users(PayingUser.UserID)
        Try
            NcourtPaymentInfo =
                New FENRIZA.Excise.Remoting.PartnerService.PaymentInfo
            NcourtPaymentInfo.Channel =
                "Web"
            NcourtPaymentInfo.PaidName =
                Me.CheckAccountHolderName
            NcourtPaymentInfo.AddressZip =
                _User.Zip
            NcourtPaymentInfo.AddressStreet =
                _User.Address1
            NcourtPaymentInfo.AddressCity =
                _User.City
            NcourtPaymentInfo.AddressState =
                _User.State
            NcourtPaymentInfo.Email =
                _User.EMailAddress

            ' Card fields are sent empty for this e-check, with expiry month 01 of the year after
            ' the current one.
            NcourtPaymentInfo.CardNum =
                String.Empty
            NcourtPaymentInfo.CVVCode =
                String.Empty
            NcourtPaymentInfo.CardType =
                String.Empty

            NcourtPaymentInfo.ExpMonth =
                "01"
            NcourtPaymentInfo.ExpYear =
                Date.Now.AddYears(1).Year.ToString

            NcourtPaymentInfo.PaymentType =
                "echeck"
            NcourtPaymentInfo.ACH_AccountNum =
                Me.CheckAccountNumber.Trim
            NcourtPaymentInfo.ACH_CheckName =
                Me.CheckAccountHolderName
            NcourtPaymentInfo.ACH_CheckNum =
                CleanupCheckNumber(Me.CheckNumber)
            NcourtPaymentInfo.ACH_IDState =
                "" ' The states signified a bug in 3rd party software of their own DL# and are unused
            NcourtPaymentInfo.ACH_RoutingNum =
                Me.CheckRoutingNumber.Trim
            ' The account type is always Checking here, whatever CheckOrSavings holds.
            NcourtPaymentInfo.ACH_CheckType =
                "Checking" ' Type of Account

            NcourtPaymentInfo.ACH_IDNumber =
                "" ' Driver's license number?
            NcourtPaymentInfo.ACH_IDType =
                "State" ' Driver's license id type?

            If NcourtPaymentInfo.ACH_AccountNum = String.Empty Then
                errorMsg &=
                    "Account Number is required." & Environment.NewLine
                cPaySimpleLog.PSAskInfo(errorMsg, 0)
            End If
            ' CleanupCheckNumber kept only digits, so a check number without any digits fails this
            ' test.
            If NcourtPaymentInfo.ACH_CheckNum = String.Empty Then
                errorMsg &=
                    "Check Name Number is required." & Environment.NewLine
                cPaySimpleLog.PSAskInfo(errorMsg, 0)
            End If
            If NcourtPaymentInfo.ACH_RoutingNum = String.Empty Then
                errorMsg &=
                    "Routing Number is required." & Environment.NewLine
                cPaySimpleLog.PSAskInfo(errorMsg, 0)
            End If
            If errorMsg <> String.Empty Then
                Return Split("False|Transaction Failed.  " & errorMsg & "||||", "|")
            End If

            Dim sourceKey As String =
                Settings.SourceKey
            Dim PIN As String =
                Settings.PIN
            Dim SandBox As Boolean =
                Settings.SandBox
            Dim ECheckPaymentProvider As String =
                Settings.ECheckPaymentProvider
            Dim PaymentWebserviceURL As String =
                Settings.PaymentWebserviceURL
            ' Scales the timeout a second time, so the 1010000 ms from the first scaling becomes
            ' 10110000 ms.
            NCourtPaymentService.Timeout =
                (NCourtPaymentService.Timeout * 10) + 10000
            ' The same uniquePaymentId is passed in two positions, along with the holder name,
            ' amount, payment info, and the SourceKey and PIN settings.
            authReply =
                NCourtPaymentService.MakePayment(uniquePaymentId, NcourtPaymentInfo.PaidName, uniquePaymentId, decAmount, NcourtPaymentInfo,
                                                 sourceKey, PIN)

            ' Duplicate detection is a case-insensitive prefix test on the authorization message.
            If authReply.AuthorizationSuccess = False Then
                If authReply.AuthorizationMessage.ToLower.StartsWith("duplicate") Then
                    errorMsg &=
                        " Duplicate payment, please contact the administrator." & Environment.NewLine
                    cPaySimpleLog.PSAskInfo(errorMsg, 0)
                Else
                    errorMsg &=
                        authReply.AuthorizationMessage & Environment.NewLine
                    cPaySimpleLog.PSAskInfo(errorMsg, 0)
                End If
            End If
            ' On success, errorMsg is replaced by the invoice text. That text is logged in the
            ' Finally block but is not placed in the returned array.
            If authReply.AuthorizationSuccess = True Then
                errorMsg =
                    String.Empty
                errorMsg &=
                    authReply.AuthorizationInvoice
            End If
        Catch ex As Exception
            ' The full exception text, stack trace included, is added to the message that a
            ' failure array returns.
            NcourtPaymentInfo =
                Nothing
            errorMsg &=
                ex.ToString & Environment.NewLine
            cPaySimpleLog.PSAskInfo("NCourt Response " & errorMsg, 0)
        Finally

            ' Runs on every path once a reply exists and logs the authorization message and
            ' invoice against the check number.
            If authReply IsNot Nothing Then cPaySimpleLog.PSMessage("END", CheckNumber, authReply.AuthorizationMessage, authReply.AuthorizationInvoice)
        End Try
        If authReply Is Nothing Then Return Split("False|Transaction Failed.  " & errorMsg & "||||", "|")
        If authReply.AuthorizationSuccess = False Then Return Split("False|Transaction Failed.  " & errorMsg & "||||", "|")
        'Note: AuthorizationInvoice is displayed as appropriate invoice number (firstname lastname) on bankstatement
        Return Split(True.ToString & "|" _
                    & "Transaction Passed.  " & "|" _
                    & "ECHECK" & "|" _
                    & Microsoft.VisualBasic.Right(Me.CheckAccountNumber, 4) _
                    & String.Format("|{0}", uniquePaymentId), "|")


    End Function

    ''' <summary>
    ''' Follows the same steps as ProcessPaySimpleTransaction through the USAePay library: the same
    ''' validation, Sale or check command, and duplicate handling. It reads ResultCode.ToString
    ''' directly, without the blank-code fallback, so a Nothing result code throws and is reported
    ''' by the handler below as a communication failure.
    ''' </summary>
    Public Function ProcessNCourtTransactionACopyOfPaySimple(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()

        Dim ePay As New USAePayAPI.USAePay

        Dim bolReturnValue As Boolean =
            True
        Dim ResponseText As String =
            ""
        Dim bolCommunicationFailure As Boolean =
            False

        ePay.SourceKey = Settings.SourceKey
        ePay.Pin = Settings.PIN
        ePay.UseSandbox = Settings.SandBox

        Dim bolForceTestFailure As Boolean = False
        If bolForceTestFailure Then
            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            Return Split("False|The *test* transaction failed|" & _
                         "ECHECK" & "|" & _
                         Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" & _
                         "test1234", "|")
        Else
            If bolTestRequest Then
                cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
                Return Split("True|The *test* transaction was successful|" & _
                              "ECHECK" & "|" & _
                              Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" & _
                              "test1234", "|")
            Else

                If UserPaymentMethod = UserPaymentMethods.upmECheck Then
                    If Me.CheckAccountHolderName.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Account Holder name is required.<br />"
                    End If
                    If Me.CheckRoutingNumber.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Routing Number is required.<br />"
                    End If
                    If Me.CheckAccountNumber.Length = 0 Then
                        bolReturnValue =
                            False
                        ResponseText &=
                            "Account Number is required.<br />"
                    End If
                    If bolReturnValue Then
                        ePay.CardHolder = Me.CheckAccountHolderName
                        ePay.CheckRouting = Me.CheckRoutingNumber.Trim
                        ePay.CheckAccount = Me.CheckAccountNumber.Trim
                        ePay.AccountType = CheckOrSavings

                        CheckNumber = CleanupCheckNumber(CheckNumber)
                        If ePay.AccountType.ToLower.StartsWith("s") Then
                            ePay.Description = "Saving #" & CheckNumber
                        Else
                            ePay.Description = "Check #" & CheckNumber
                        End If


                        Dim _User As cUser = Globals.Users(PayingUser.UserID)
                        ePay.BillingCity = _User.City
                        ePay.BillingCountry = _User.UserCountry
                        ePay.BillingPhone = _User.Phone
                        ePay.BillingStreet = _User.Address1
                        ePay.BillingStreet2 = _User.Address2
                        ePay.BillingState = _User.State
                        ePay.BillingZip = _User.Zip
                        ePay.Amount = decAmount
                        ePay.CustID = PayingUser.UserCode
                        ePay.IgnoreDupe = True
                        ePay.ClientIP = System.Web.HttpContext.Current.Request.UserHostAddress

                        Try
                            cPaySimpleLog.PSAskInfo(ePay)

                            If paymentOption = "CREDITCARD" Then
                                ePay.Sale()
                            Else
                                'Put more in timeout here
                                ePay.Timeout =
                                    (ePay.Timeout * 5) + 10

                                ePay.Command =
                                    "check"
                                ePay.Process()
                            End If

                            Select Case ePay.ResultCode.ToString
                                Case "A"
                                    bolCommunicationFailure =
                                        True
                                    If IsNothing(ePay.RefNum) Then
                                        If Not IsNothing(ePay.ResultRefNum) Then
                                            'Note: When unable to pick up on Avs or csv it sets resultrefnum = "e"
                                            ' rather than refnum = "e"
                                            ePay.RefNum =
                                                ePay.ResultRefNum
                                        Else
                                            ePay.RefNum =
                                                "ePay"
                                        End If
                                    End If
                                    ePay.RefNum =
                                        (ePay.RefNum & "").Trim.ToUpper
                                Case Else
                                    If Convert.ToInt32(ePay.ErrorCode) = 31 _
                                        Or ePay.ErrorMesg.ToLower.Contains("duplicate transaction") Then
                                        'Pay Simple uses 31 for duplicate so all data is good but may be dupe.
                                        bolCommunicationFailure =
                                            True
                                    Else
                                        ResponseText &=
                                            "Your transaction was declined.  Below you can find more information regarding this result:<br />" & ePay.ErrorCode.ToString & " - " &
                                            ePay.ErrorMesg.ToString
                                    End If
                            End Select
                            If IsNothing(ePay.RefNum) Then ePay.RefNum =
                                String.Empty
                            Dim Returnstrings() As String =
                                    Split(bolCommunicationFailure.ToString & "|" & ResponseText & "|" & "ECHECK" & "|" &
                                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" & ePay.RefNum.ToString, "|")
                            cPaySimpleLog.PSReponse(ePay, Returnstrings, False)
                            Return Returnstrings
                        Catch ex As Exception
                            'Something unexpected happened with the payment in Pay Simple, code will need to be validated
                            Dim _result(1) As String
                            _result(0) =
                                "ERROR"
                            _result(1) =
                                ex.Message
                            cPaySimpleLog.PSReponse(ePay, _result, True)
                            Dim errMsg As String = ex.Message.ToLower
                            If errMsg.Contains("error in micr") _
                                OrElse errMsg.Contains("invalid routing number") Then
                                ResponseText =
                                    "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Warning)
                                Return Split(False.ToString & "|" & ResponseText & "||||", "|")
                            End If
                            If errMsg.Contains("has timed out") Then
                                ResponseText =
                                    Globals.Settings.PaymentTimeOutMsg.Trim
                                If ResponseText = String.Empty Then ResponseText =
                                      "The payment has timed out.  To avoid duplicate payments, please try again using the same bank and check number. "
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Warning)
                                Return Split(False.ToString & "|" & ResponseText & "||||", "|")
                            Else
                                LogException(ex, "Failure Processing Online Payment for User " & Me.PayingUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & ResponseText,
                                             TraceEventType.Error)
                                ResponseText =
                                    "Your transaction failed.  Communication with payment provider failed."
                                Return Split(False.ToString & "|" & _
                                              ResponseText & "<br />" & _
                                              ex.Message & "||||", "|")
                            End If

                        End Try
                    End If
                End If

                Dim ReturnstringsFailed() As String = Split(False.ToString & "|" & "Transaction Failed.  " & ResponseText & "||||", "|")
                cPaySimpleLog.PSException(ResponseText)
                Return ReturnstringsFailed
            End If
        End If
    End Function
#Region "EGov18"
    ''' <summary>
    ''' Logs in to the EGov18 API by posting _username and _password as a form to api/login_check,
    ''' and returns the token from the JSON reply. A trailing slash is added to url when missing. On
    ''' failure it returns an empty string with lines appended to sbErrors. HTTP errors add the
    ''' exception message and then the error object's message or the raw body. A reply without a
    ''' token adds 'No Token was returned from EGov.'.
    ''' </summary>
    Public Function GetTokenEGov18(url As String, username As String, password As String, ByRef sbErrors As StringBuilder) As String
        Dim strToken As String =
            String.Empty
        If url <> String.Empty AndAlso Not url.EndsWith("/") Then
            url &= "/"
        End If
        Dim strAEGov18API As String =
            url & "api/login_check"
        Dim posthttp As HttpWebRequest =
            WebRequest.Create(strAEGov18API)

        ' Sets the process-wide certificate callback to validateCert, which accepts a certificate
        ' only when there are no SSL policy errors. Every later HTTPS request in the process uses
        ' this callback.
        System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf validateCert
        posthttp.KeepAlive = False
        posthttp.AllowAutoRedirect = False
        Dim fullParameters As String =
            String.Format("_username={0}&_password={1}", username, password)
        Dim byteArray As Byte() =
            Text.Encoding.UTF8.GetBytes(fullParameters)
        posthttp.ContentLength = byteArray.Length
        ' Adds 10 seconds to the request's existing timeout.
        posthttp.Timeout +=
            10000
        posthttp.Method =
            "POST"
        posthttp.ContentType =
            "application/x-www-form-urlencoded"
        Dim strresponse As String =
            String.Empty
        Try
            Dim PostStream As Stream =
                posthttp.GetRequestStream()
            PostStream.Write(byteArray,
                             0,
                             byteArray.Length)
            PostStream.Close()
            Dim httpResponse As HttpWebResponse =
                CType(posthttp.GetResponse(), HttpWebResponse)
            Dim respSTGTreader As StreamReader =
                New StreamReader(httpResponse.GetResponseStream)
            strresponse =
                respSTGTreader.ReadToEnd()
            respSTGTreader.Close()
            Dim respObject As Object =
                JsonConvert.DeserializeObject(Of EGov18TokenClass)(strresponse)
            strToken =
                CType(respObject, EGov18TokenClass).token
            If String.IsNullOrWhiteSpace(strToken) Then
                sbErrors.AppendLine("No Token was returned from EGov.")
            End If
        Catch webEx As WebException
            sbErrors.AppendLine(webEx.Message)
            If webEx.Response IsNot Nothing Then
                Dim errorMsg As String =
                    New StreamReader(webEx.Response.GetResponseStream).ReadToEnd
                ' An error body that is not JSON makes DeserializeObject throw, and an empty body
                ' leaves errorObject Nothing. Either exception escapes this method, because the
                ' sibling Catch below does not handle exceptions raised inside this one.
                Dim errorObject As EGov18ErrorResponse = JsonConvert.DeserializeObject(Of EGov18ErrorResponse)(errorMsg)
                If Not errorObject.error Is Nothing Then
                    sbErrors.AppendLine(errorObject.error.message)
                Else
                    sbErrors.AppendLine(errorMsg)
                End If
            End If
        Catch ex As Exception
            sbErrors.AppendLine(ex.Message)

        End Try
        Return strToken
    End Function
    ''' <summary>
    ''' Pulls message, auth_code, code and transaction_id out of a JSON reply by text instead of a
    ''' parser. Quotes, braces, brackets and apostrophes are removed, a 'data:' prefix is dropped,
    ''' and the text is upper-cased and split on commas. Each piece is then matched by prefix. For
    ''' {"data":{"message":"Approved","auth_code":"A1","transaction_id":"77"}} the pieces are
    ''' MESSAGE:APPROVED, AUTH_CODE:A1 and TRANSACTION_ID:77. All outputs come back upper-cased, and
    ''' a value containing a comma is cut at that comma.
    ''' </summary>
    Public Sub GetMessagesFromJson(jsonString As String, ByRef message As String, ByRef auth_code As String, ByRef code As String, ByRef transactionid As String)
        message = String.Empty
        auth_code = String.Empty
        code = String.Empty
        transactionid = String.Empty
        jsonString = jsonString.Replace("""", "").Replace("{", "").Replace("}", "").Replace("[", "").Replace("]", "").Replace("'", "")
        jsonString = jsonString.Replace("DATA:", "").Replace("data:", "") 'Only present in one form
        Dim arrData As String() = jsonString.ToUpper.Split(","c)
        For Each item As String In arrData
            If item.StartsWith("MESSAGE:") Then
                message = item.Replace("MESSAGE:", "")
            End If
            If item.StartsWith("AUTH_CODE:") Then
                auth_code = item.Replace("AUTH_CODE:", "")
            End If
            ' AUTH_CODE:... does not start with CODE:, so an auth code never lands in code. A
            ' later CODE: piece overwrites an earlier one.
            If item.StartsWith("CODE:") Then
                code = item.Replace("CODE:", "")
            End If
            ' A nested error object flattens to pieces such as ERROR:CODE:400, which fill code in
            ' the same way.
            If item.StartsWith("ERROR:CODE:") Then
                code = item.Replace("ERROR:CODE:", "")
            End If
            If item.StartsWith("TRANSACTION_ID:".ToUpper) Then
                transactionid = item.Replace("TRANSACTION_ID:", "")
            End If
        Next
        ' A second pass runs only when neither message nor auth code was found. It matches the
        ' bare key name without a colon and strips just that name from the piece.
        If message = String.Empty AndAlso auth_code = String.Empty Then
            For Each item As String In arrData
                If item.StartsWith("MESSAGE") Then
                    message = item.Replace("MESSAGE", "")
                End If
                If item.StartsWith("AUTH_CODE") Then
                    auth_code = item.Replace("AUTH_CODE", "")
                End If
                If item.StartsWith("CODE") Then
                    code = item.Replace("CODE", "")
                End If
                If item.StartsWith("ERROR:CODE") Then
                    code = item.Replace("ERROR:CODE", "")
                End If
            Next
        End If
        ' Any message containing APPROVED, such as 'APPROVED - THANK YOU', is reduced to APPROVED,
        ' which is the only value ProcessEGov18Conduct accepts.
        If message.Contains("APPROVED") Then
            message = "APPROVED"
        End If
    End Sub
    ''' <summary>
    ''' Wraps ProcessEGov18Conduct so that an unexpected exception still yields an array. In that
    ''' case field 1 is the literal text __errorMsg__, field 2 is ProcessEGov18(), field 3 holds the
    ''' exception message and field 4 is the literal __referenceNumber__.
    ''' </summary>
    Public Function ProcessEGov18(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim returnStrings() As String =
                Nothing
        Try

            returnStrings =
                ProcessEGov18Conduct(bolTestRequest, decAmount, paymentOption, uniquePaymentId)
        Catch ex As Exception
            ' This should never be called.
            returnStrings =
                Split("False|__errorMsg__|ProcessEGov18()|" & ex.Message & "|__referenceNumber__", "|")
        End Try
        Return returnStrings
    End Function
    ''' <summary>
    ''' Charges through the EGov18 API. It gets a bearer token, posts a JSON charge with an optional
    ''' convenience fee to api/charges, and reads the reply with GetMessagesFromJson. Only the
    ''' message APPROVED succeeds, returning True, APPROVED, ECHECK, the last four digits of the
    ''' check or card number, and the transaction id. Token failures, declines, HTTP errors and
    ''' other exceptions each produce a False array with their own message. A USAePay object is
    ''' filled only to log the request and the result.
    ''' </summary>
    Public Function ProcessEGov18Conduct(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim bolReturnValue As Boolean =
            True
        Dim _returnStrings() As String =
            Nothing
        Dim strErrMsg As String =
            String.Empty
        Dim strStatusCode As String =
            String.Empty
        Dim strUniquePaymentId As String =
            String.Empty
        Dim strReferencednumber As String =
            String.Empty

        Dim sbErrors As StringBuilder =
                New StringBuilder
        Dim ePay As New USAePayAPI.USAePay ' Used for logging only
        ePay.CardHolder =
            Me.CheckAccountHolderName
        ePay.CheckRouting =
            Me.CheckRoutingNumber.Trim
        ePay.CheckAccount =
            Me.CheckAccountNumber.Trim
        ePay.AccountType =
            Me.CheckOrSavings

        ' CheckNumber is written back as digits only and becomes the reference text unless a card
        ' number replaces it.
        CheckNumber =
            CleanupCheckNumber(Me.CheckNumber)
        strReferencednumber =
            CheckNumber
        If ePay.AccountType.ToLower.StartsWith("s") Then
            ePay.Description =
                "Saving #" & CheckNumber
        Else
            ePay.Description =
                "Check #" & CheckNumber
        End If
        ' Trims the CardNumber property in place. A number longer than five characters becomes the
        ' reference, and its first four digits go into the log description.
        CardNumber =
            (CardNumber & "").Trim
        If CardNumber.Length > 5 Then
            strReferencednumber =
                CardNumber
            ePay.Description =
                "Card# " & CardNumber.Substring(0, 4)
        End If
        ' Keeps the last four characters, so a sixteen-digit card ending in 1111 gives 1111 and
        ' check 1001 stays 1001.
        If strReferencednumber.Length > 4 Then strReferencednumber =
            Microsoft.VisualBasic.Right(strReferencednumber, 4)

        Dim _User As cUser =
            Globals.Users(PayingUser.UserID)
        ePay.BillingCity =
            _User.City
        ePay.BillingCountry =
            _User.UserCountry
        ePay.BillingPhone =
            _User.Phone
        ePay.BillingStreet =
            _User.Address1
        ePay.BillingStreet2 =
            _User.Address2
        ePay.BillingState =
            _User.State
        ePay.BillingZip =
            _User.Zip
        ePay.Amount =
            decAmount
        ePay.CustID =
            PayingUser.UserCode
        ePay.IgnoreDupe =
            True
        ePay.ClientIP =
            System.Web.HttpContext.Current.Request.UserHostAddress

        ' A test request returns a five-field success array and never contacts EGov18.
        If bolTestRequest Then
            bolReturnValue =
                True
            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            _returnStrings =
                Split("True|The *test* transaction was successful|" &
                      "ECHECK" & "|" & strReferencednumber & "|" & "test1234", "|")

        End If

        If Not bolTestRequest Then
            ' The request is logged before any network call, so a failed login still leaves an
            ' entry.
            cPaySimpleLog.PSAskInfo(ePay)
            Try
                '  Called only by users of this web site.

                Dim strAEGov18API As String =
                            Settings.PaymentWebserviceURL

                If strAEGov18API <> String.Empty AndAlso Not strAEGov18API.EndsWith("/") Then
                    strAEGov18API &=
                        "/"
                End If
                Dim _egov18TokenUsername As String =
                    Settings.SourceKey
                Dim _egov18TokenPassword As String =
                    Settings.PIN
                ' The SourceKey and PIN settings serve as the login name and password for the
                ' token call.
                Dim strToken As String =
                    GetTokenEGov18(strAEGov18API, _egov18TokenUsername, _egov18TokenPassword, sbErrors)

                ' Any token error ends the attempt with a False array whose message is the
                ' collected error lines and whose reference is empty.
                If sbErrors.Length > 0 Then
                    bolReturnValue =
                        False
                    Dim strEmptyReference As String =
                        ""
                    Dim strReturn As String =
                        "False|__errorMsg__|" & _
                        "ECHECK" & "|" & _
                        strReferencednumber & "|" & _
                        "__referenceNumber__"
                    strReturn =
                        strReturn.Replace("__referenceNumber__", strEmptyReference).Replace("__errorMsg__", sbErrors.ToString)
                    _returnStrings =
                        Split(strReturn, "|")

                End If
                If sbErrors.Length = 0 Then

                    Dim EGov18sync As EGov18PostCharge =
                            New EGov18PostCharge
                    Dim decConveniencefee As Decimal =
                            0.0

                    ' order_id is made of the digits in uniquePaymentId.
                    ' 'Revenue_318944-1359109138' gives 3189441359109138, which is above
                    ' Int32.MaxValue (2147483647), so Convert.ToInt32 throws OverflowException and
                    ' the general handler returns a failure. An id with no digits gives an empty
                    ' string, which throws FormatException.
                    Dim numericAccountId As String =
                            System.Text.RegularExpressions.Regex.Replace(uniquePaymentId, "[^0-9]", "")
                    EGov18sync.order_id = Convert.ToInt32(numericAccountId)
                    EGov18sync.work_date =
                        Date.Now.Date.ToString("yyyy-MM-dd") ' Must be the date only; a time would make it fail.
                    ' Every paymentOption other than CREDITCARD is charged as an e-check with the
                    ' ECheckconvenienceFee setting.
                    If paymentOption <> "CREDITCARD" Then
                        decConveniencefee =
                            Settings.ECheckconvenienceFee
                        EGov18sync.charge_method =
                            "ECHECK"
                        EGov18sync.echeck =
                            New cEcheck
                        ' Routing and account numbers come from the trimmed copies on the logging
                        ' object.
                        EGov18sync.echeck.routing_number =
                            ePay.CheckRouting
                        EGov18sync.echeck.account_number =
                            ePay.CheckAccount
                        EGov18sync.echeck.account_type =
                            "C"

                        ' The account type is the upper-cased first letter of the raw
                        ' CheckOrSavings text. 'savings' gives S and 'checking' gives C, and a
                        ' blank value keeps the default C.
                        If _CheckOrSavings.Length > 0 Then EGov18sync.echeck.account_type = _CheckOrSavings.Substring(0, 1).ToUpper
                    Else
                        ' Card fee starts as the flat CreditCardConvenienceFee. When
                        ' CreditCardConvenienceFeePercentAllCards is above 0, it is replaced by
                        ' the amount times that factor, and it is then raised to
                        ' CreditCardConvenienceFeeMinFee if lower. With a factor of 0.025 and a
                        ' minimum of 3, 200.00 gives 5.00, while 50.00 gives 1.25, which is raised
                        ' to 3.00.
                        decConveniencefee =
                            Settings.CreditCardConvenienceFee
                        If Settings.CreditCardConvenienceFeePercentAllCards > 0 Then decConveniencefee = ePay.Amount * Settings.CreditCardConvenienceFeePercentAllCards
                        If Settings.CreditCardConvenienceFeeMinFee > decConveniencefee Then decConveniencefee = Settings.CreditCardConvenienceFeeMinFee
                        EGov18sync.card =
                            New cCard
                        EGov18sync.charge_method =
                            "CC"
                        ' Dashes are removed from the card number, and spaces are kept.
                        EGov18sync.card.number =
                            CardNumber.Replace("-", "")
                        Int32.TryParse(CardExpMonth, EGov18sync.card.exp_month)
                        Int32.TryParse(CardExpYear, EGov18sync.card.exp_year)
                        ' TryParse leaves 0 when parsing fails. The CVV is sent as the text entered,
                        ' so a leading zero is kept ("012" stays "012").
                        EGov18sync.card.cvv = CardCVV
                    End If
                    ' A fee of 0 or less sends no fees list and leaves
                    ' _ConvienceFeeReturnedFromProvider unchanged.
                    If decConveniencefee > 0 Then
                        Dim fee1 As cFee =
                                New cFee
                        ' Rounds half away from zero to cents, so 2.345 becomes 2.35 and 2.344
                        ' becomes 2.34.
                        fee1.amount = Math.Round(decConveniencefee, 2, MidpointRounding.AwayFromZero)
                        _ConvienceFeeReturnedFromProvider = fee1.amount.ToString
                        fee1.name = "Convenience Fee"
                        Dim fees As List(Of cFee) =
                                New List(Of cFee)
                        fees.Add(fee1)
                        EGov18sync.fees = fees
                    End If
                    ' amount is the payment without the fee, and the fee travels separately in the
                    ' fees list.
                    EGov18sync.amount = ePay.Amount

                    ' Serialized with default settings, so the unused echeck or card object is
                    ' written as null.
                    Dim strJsonpostValue As String =
                            JsonConvert.SerializeObject(EGov18sync)
                    Dim strAEGov18API2 As String =
                            strAEGov18API & "api/charges"
                    Dim posthttp As HttpWebRequest =
                            WebRequest.Create(strAEGov18API2)

                    posthttp.KeepAlive = False
                    posthttp.AllowAutoRedirect = False
                    Dim byteArray As Byte() =
                            Text.Encoding.UTF8.GetBytes(strJsonpostValue)
                    posthttp.ContentLength = byteArray.Length
                    posthttp.Timeout +=
                            10000
                    posthttp.Method =
                            "POST"
                    posthttp.ContentType =
                            "application/json"
                    ' The token from GetTokenEGov18 is sent as a Bearer Authorization header.
                    Dim authHeader As String =
                            String.Format("Bearer {0}", strToken)
                    posthttp.Headers.Add("Authorization", authHeader)
                    Dim PostStream As Stream =
                            posthttp.GetRequestStream()
                        PostStream.Write(byteArray,
                                         0,
                                         byteArray.Length)
                        PostStream.Close()
                    Dim httpResponse As HttpWebResponse =
                            DirectCast(posthttp.GetResponse(), HttpWebResponse)
                    Dim respSTGTreader As StreamReader =
                            New StreamReader(httpResponse.GetResponseStream)
                    Dim strJsonresponse As String =
                            respSTGTreader.ReadToEnd()
                    respSTGTreader.Close()

                    Dim message As String =
                                    ""
                    Dim auth_code As String =
                                    ""
                    Dim code As String =
                                    ""
                    Dim transactionid As String =
                                    ""
                    GetMessagesFromJson(strJsonresponse,
                                    message,
                                    auth_code,
                                    code,
                                    transactionid)
                    auth_code =
                                    (auth_code & "").Trim.ToUpper
                    message =
                                    (message & "").Trim.ToUpper
                    ' A reply without a message is treated as failed, and the whole reply text
                    ' goes into the error lines.
                    If message = String.Empty Then
                        message =
                                        "Failed"
                        sbErrors.AppendLine("No message was returned from EGov.")
                        sbErrors.AppendLine(strJsonresponse)
                    End If
                    ' A decline returns the collected lines plus 'auth_code=..., message=...' as
                    ' its message, with an empty reference.
                    If message <> "APPROVED" Then
                        bolReturnValue =
                                        False
                        Dim strEmptyReference As String =
                                        ""
                        sbErrors.Append(String.Format("auth_code={0}, message={1}", auth_code, message))
                        Dim strReturn As String =
                                        "False|__errorMsg__|" & _
                                        "ECHECK" & "|" & _
                                        strReferencednumber & "|" & _
                                        "__referenceNumber__"
                        strReturn =
                                        strReturn.Replace("__referenceNumber__", strEmptyReference).Replace("__errorMsg__", sbErrors.ToString)
                        _returnStrings =
                                        Split(strReturn, "|")

                    End If
                    ' Approval puts the transaction id from the reply in the reference field.
                    If message = "APPROVED" Then
                        bolReturnValue =
                                        True
                        Dim strEGov_transactionid As String =
                                        transactionid
                        sbErrors.Append(String.Format("EGov_transactionid={0}, message={1}", auth_code, message))
                        Dim strReturn As String =
                                        String.Format("True|{0}|", message) & _
                                        "ECHECK" & "|" & _
                                        strReferencednumber & "|" & _
                                        "__referenceNumber__"
                        strReturn =
                                        strReturn.Replace("__referenceNumber__", strEGov_transactionid)
                        _returnStrings =
                                        Split(strReturn, "|")
                    End If
                End If

            Catch webException As WebException
                ' HTTP errors: the error body, or the exception message when there is no response,
                ' is parsed for code and message. It is returned as 'EGOV: code-message' with an
                ' empty reference.
                bolReturnValue =
                    False
                strStatusCode =
                    "Failed"
                ' When the exception has no response, the exception message is used instead.
                Dim respString As String =
                        (If(webException.Response Is Nothing, webException.Message, New StreamReader(webException.Response.GetResponseStream).ReadToEnd) & "")
                Dim EGovMessage As String =
                        ""
                Dim EGov_auth_code As String =
                        ""
                Dim EGov_code As String =
                        ""
                Dim EGov_transactionid As String =
                        ""
                GetMessagesFromJson(respString,
                                    EGovMessage,
                                    EGov_auth_code,
                                    EGov_code,
                                    EGov_transactionid)
                If EGovMessage = String.Empty Then EGovMessage =
                    respString
                Dim EGovErrorMessage As String =
                        String.Format("EGOV: {0}-{1}", EGov_code, EGovMessage).Trim
                cPaySimpleLog.PSException(respString)
                _returnStrings =
                    Split(bolReturnValue.ToString & "|" & _
                          EGovErrorMessage & "|" & _
                          "ECHECK" & "|" & _
                          strReferencednumber & "|" & _
                          strUniquePaymentId, "|")

            Catch ex As Exception
                ' Any other exception, including the order_id conversion failures, returns its
                ' message on a new line with an empty reference.
                bolReturnValue =
                    False
                strStatusCode =
                    "Failed"
                strErrMsg &=
                    Environment.NewLine
                strErrMsg &=
                    ex.Message
                cPaySimpleLog.PSException(strErrMsg)
                _returnStrings =
                    Split(bolReturnValue.ToString & "|" & _
                          strErrMsg & "|" & _
                          "ECHECK" & "|" & _
                          strReferencednumber & "|" & _
                          strUniquePaymentId, "|")

            End Try

        End If

        ' These guards build a False array when nothing set one. The final result is then logged
        ' on every path.
        If Not bolReturnValue AndAlso IsNothing(_returnStrings) Then
            strStatusCode =
                "Failed"
            strErrMsg &=
                Environment.NewLine
            strErrMsg &=
                "Unexpected failure."
            _returnStrings =
                Split(bolReturnValue.ToString & "|" & _
                      strErrMsg & "|" & _
                      "ECHECK" & "|" & _
                      strReferencednumber & "|" & _
                      strUniquePaymentId, "|")
            cPaySimpleLog.PSReponse(ePay, _returnStrings, True)
        End If

        If IsNothing(_returnStrings) Then
            Dim _sError As String =
                "False|No array returnStrings()|" & "ECHECK" & "|" & strReferencednumber & "|"
            _returnStrings =
                Split(_sError, "|")
            cPaySimpleLog.PSException(_sError)
        End If
        cPaySimpleLog.PSReponse(ePay, _returnStrings, False)

        Return _returnStrings
    End Function


    ''' <summary>
    ''' Posts to api/charges/{referenceNumber} with a Bearer token and returns the raw reply body.
    ''' When the response call throws, it returns 'ProcessEGov18Void() ' followed by the message.
    ''' Failures while opening or writing the request stream happen before the Try and reach the
    ''' caller.
    ''' </summary>
    Public Function ProcessEGov18VoidOld(token As String, referenceNumber As String, sbErrors As StringBuilder) As String
        Dim result As String =
            String.Empty
        Dim strAEGov18API As String =
            Settings.PaymentWebserviceURL.Trim
        If strAEGov18API <> String.Empty AndAlso Not strAEGov18API.EndsWith("/") Then
            strAEGov18API &=
                "/"
        End If
        Dim _egov18Username As String =
            Settings.SourceKey
        Dim _egov18Password As String =
            Settings.PIN
        Dim strAEGov18APIVoiding As String =
            strAEGov18API &
            String.Format("api/charges/{0}", referenceNumber)
        Dim posthttp As HttpWebRequest =
            WebRequest.Create(strAEGov18APIVoiding)
        posthttp.KeepAlive = False
        posthttp.AllowAutoRedirect = False
        Dim byteArray As Byte() =
            Text.Encoding.UTF8.GetBytes(strAEGov18APIVoiding)
        posthttp.ContentLength = byteArray.Length
        posthttp.Timeout +=
            10000
        posthttp.Method =
            "POST"
        posthttp.ContentType =
            "application/x-www-form-urlencoded"
        Dim authHeader As String =
            String.Format("Bearer {0}", token)
        posthttp.Headers.Add("Authorization", authHeader)
        Dim PostStream As Stream =
            posthttp.GetRequestStream()
        PostStream.Write(byteArray,
                         0,
                         byteArray.Length)
        PostStream.Close()
        Try


            Dim httpResponse As HttpWebResponse =
                DirectCast(posthttp.GetResponse(), HttpWebResponse)
            Dim respSTGTreader As StreamReader =
                New StreamReader(httpResponse.GetResponseStream)
            result =
                respSTGTreader.ReadToEnd()
            respSTGTreader.Close()
        Catch ex As Exception
            result =
                String.Format("ProcessEGov18Void() {0}", ex.Message)
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Voids an EGov18 charge with an HTTP DELETE to api/charges/{referenceNumber} and returns the
    ''' upper-cased status description, such as OK, on a 200 reply. References shorter than ten
    ''' characters are refused with 'Error: Transaction was created before Voiding API was
    ''' supported.'. Any other status returns ERROR. An HTTP error returns the exception message and
    ''' the URL. Both error cases are also written to sbErrors.
    ''' </summary>
    Public Function ProcessEGov18Void(token As String, referenceNumber As String, sbErrors As StringBuilder) As String
        Dim result As String =
            String.Empty

        If referenceNumber.Length < 10 Then
            sbErrors.AppendLine("Error: Transaction was created before Voiding API was supported.")
            result =
                sbErrors.ToString
            Return result

        End If
        Dim strAEGov18API As String =
            Settings.PaymentWebserviceURL.Trim
        If strAEGov18API <> String.Empty AndAlso Not strAEGov18API.EndsWith("/") Then
            strAEGov18API &=
                "/"
        End If
        Dim strAEGov18APIVoiding As String =
            strAEGov18API &
            String.Format("api/charges/{0}", referenceNumber)
        Dim posthttp As HttpWebRequest =
            WebRequest.Create(strAEGov18APIVoiding)
        posthttp.Method =
            "DELETE"
        posthttp.Headers.Add("Authorization",
                             String.Format("Bearer {0}", token))
        posthttp.ContentType =
            "application/json"
        Try
            Using voidResponse As HttpWebResponse = CType(posthttp.GetResponse(), HttpWebResponse)
                ' Only a 200 status, whose enum name is OK, counts as success. A 204 reply has the
                ' name NoContent and is reported as an error.
                If (voidResponse.StatusCode.ToString & "").ToLower = "ok" Then
                    result =
                        voidResponse.StatusDescription
                Else
                    result = "Error"
                    sbErrors.AppendLine(String.Concat("Error Voiding ", referenceNumber))
                End If
            End Using
        Catch webEx As WebException
            ' result is still empty here, so the text begins with a space, which the final Trim
            ' removes.
            result =
                String.Concat(result, " ", webEx.Message, " ", strAEGov18APIVoiding)
            sbErrors.AppendLine(String.Concat("Error Voiding ", result))
        End Try
        Return result.Trim.ToUpper
    End Function
#End Region
    ''' <summary>
    ''' Serializes any object with XmlSerializer into a memory stream, loads it into an XmlDocument
    ''' and returns the document's markup. The object's type must be one that XmlSerializer accepts,
    ''' which includes having a public parameterless constructor.
    ''' </summary>
    Public Shared Function ClassToXML(YourClassObject As Object) As String
        Dim xmlDoc As New XmlDocument '//Represents an XML document,

        ' //Initializes a new instance of the XmlDocument class.          
        Dim xmlSerializer As New XmlSerializer(YourClassObject.GetType)
        ' //Creates a serializer

        Using xmlStream As New MemoryStream
            xmlSerializer.Serialize(xmlStream, YourClassObject)
            ' //Serializes the object, and writes the contents to the memory stream.

            xmlStream.Position =
                0
            ' The stream is rewound first so that Load reads from the start.
            xmlDoc.Load(xmlStream)
            ' //Loads the XML document from the specified string.

            Return xmlDoc.InnerXml

            ' //Gets the XML markup containing the string value of the object
        End Using
    End Function

    ''' <summary>
    ''' Builds the identifier stored in tblBill2PayPPApiStatus and sent as the vendor reference:
    ''' account id and returns joined with a dash, with spaces removed and the result upper-cased.
    ''' So 'acct7' and 'r1, r2' give 'ACCT7-R1,R2'.
    ''' </summary>
    Public Shared Function ProcessBill2PayPPApiTransactionIdentifier(accountid As String, returnsToBePaid As String) As String

        Return String.Format("{0}-{1}", accountid, returnsToBePaid).Replace(" ", "").ToUpper.Trim

    End Function
    ''' <summary>
    ''' Pairs the pieces of two delimited strings by position. Return ids 'R1,,R3' and amounts
    ''' '10,20,30' give (R1, 10) and (R3, 30). A blank key is skipped but still consumes its value,
    ''' and keys and values are trimmed. Strings with different piece counts return an empty list.
    ''' </summary>
    Public Function TwoStringToKeyValuePair(delimiter As String, string1 As String, string2 As String) As List(Of KeyValuePair(Of String, String))
        Dim _TwoStringToKeyValuePair As New List(Of KeyValuePair(Of String, String))
        Dim array1 As String() = string1.Split(delimiter)
        Dim array2 As String() = string2.Split(delimiter)
        If array1.Length = array2.Length Then
            Dim _returnID As Integer = 0
            For Each amount As Object In array1
                If Not String.IsNullOrWhiteSpace(amount) Then
                    _TwoStringToKeyValuePair.Add(New KeyValuePair(Of String, String)(amount.Trim, array2(_returnID).Trim))
                End If
                _returnID += 1
            Next
        End If
        Return _TwoStringToKeyValuePair
    End Function

    ''' <summary>
    ''' Replaces the pending rows for one Bill2Pay payment. It deletes Pending rows without an
    ''' authorization number for the account-and-returns identifier, then inserts one Pending row
    ''' per return with its amount. For account A7, returns 'R1,R2' and amounts '100.00,50.00', the
    ''' identifier is 'A7-R1,R2', and two rows are inserted: R1 with 100.00 and R2 with 50.00.
    ''' </summary>
    Public Sub Bill2PayPpApiManagetblBill2PayPPApiStatus(accountid As String, ReturnIdsToBePaid As String, amountsPerReturn As String)
        Dim ApiIdentifierOfThisPayment As String = ProcessBill2PayPPApiTransactionIdentifier(accountid, ReturnIdsToBePaid)

        ' Delete Any Pending Returns that have not been used and have been sitting around for more than 24 hours.

        Using sqlConn = New SqlClient.SqlConnection(Me.sConnectionString)
            sqlConn.Open()
            ' The delete matches only this identifier, Pending status and a blank
            ' AuthorizationNumber, so rows that already received an authorization survive a retry.
            Dim SQL As String =
                " delete [tblBill2PayPPApiStatus] where [ApiIdentifier]=@parApiIdentifierOfThisPayment  and isnull([status],'') = 'Pending' and  isnull([AuthorizationNumber],'') = ''"
            Using sqlCmd = New SqlClient.SqlCommand(SQL, sqlConn)
                sqlCmd.Parameters.AddWithValue("@parApiIdentifierOfThisPayment", ApiIdentifierOfThisPayment)
                sqlCmd.ExecuteNonQuery()
            End Using
        End Using

        ' Both lists are split on commas, so an amount written as $1,200.00 splits into two
        ' pieces. The counts then differ, the list is empty and no rows are inserted.
        Dim ReturnIds_Amount As List(Of KeyValuePair(Of String, String)) = TwoStringToKeyValuePair(",", ReturnIdsToBePaid, amountsPerReturn)

        For Each item As KeyValuePair(Of String, String) In ReturnIds_Amount
            Dim decAmountOfThisReturn As Decimal = 0
            ' $ signs and commas are removed before parsing, and text that still does not parse is
            ' stored as 0.
            Decimal.TryParse(item.Value.Replace("$", "").Replace(",", ""), decAmountOfThisReturn)
            ' Each insert runs on its own connection, separately from the delete above.
            Using sqlConn = New SqlClient.SqlConnection(Me.sConnectionString)
                sqlConn.Open()

                ' As separate transactions are submitted to BILL2PAY the web service will check this table to see if the Returns were paid OK.
                Dim sql1 As String =
                  "insert into [tblBill2PayPPApiStatus]
              (
              [AccountID]
                  ,[ReturnId]
                  ,[Status]
                  ,[ApiIdentifier]
                ,[AmountPaid]
              )
              values (@parAccountID, @parReturnId, 'Pending', @parApiIdentifier, @parAmountPaid ) "

                Using cmd As New SqlClient.SqlCommand(sql1, sqlConn)
                    cmd.Parameters.AddWithValue("@parAccountID", accountid)
                    cmd.Parameters.AddWithValue("@parReturnId", item.Key)
                    cmd.Parameters.AddWithValue("@parApiIdentifier", ApiIdentifierOfThisPayment)
                    cmd.Parameters.AddWithValue("@parAmountPaid", decAmountOfThisReturn)
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Next
    End Sub

    ''' <summary>
    ''' True only when the ECheckPaymentProvider setting names ProcessBill2PayPPApiTransaction.
    ''' </summary>
    Public Shared Function Bill2PayPpApiIsActive(Settings As cSettings) As Boolean
        Dim ActiveProcessTransactions As Boolean = False
        If Settings.ECheckPaymentProvider = ProcessBill2PayPPApiTransactionName Then ActiveProcessTransactions = True
        Return ActiveProcessTransactions
    End Function
    Private Const ProcessBill2PayPPApiTransactionName As String = "ProcessBill2PayPPApiTransaction"
    ''' <summary>
    ''' Copies the token URL, security token, payment page URL and product name settings into the
    ''' four ByRef arguments.
    ''' </summary>
    Public Shared Sub Bill2PayPpApiSettings(Settings As cSettings, _
                                            ByRef givenurlforToken As String, _
                                            ByRef givenAccountSecurityToken As String, _
                                            ByRef givenURLforPaymentPage As String, _
                                            ByRef givenExciseProductName As String)
        givenurlforToken = Settings.Bill2PayPPApiTokenUrl
        givenURLforPaymentPage = Settings.Bill2PayPPApiPaymentPageUrl
        givenAccountSecurityToken = Settings.Bill2PayPPApiSecurityToken
        givenExciseProductName = Settings.Bill2PayPPApiProductName
    End Sub
    ''' <summary>
    ''' Posts a PaymentVerification XML with the security token and the account-and-returns
    ''' identifier to the token URL, waits for the reply and returns its AuthorizationCode text. A
    ''' reply missing StatusCode or AuthorizationCode throws NullReferenceException at the (0)
    ''' index. The .Result calls block, so the caller's thread waits for the whole HTTP round trip.
    ''' </summary>
    Public Shared Function Bill2PayPpApiVerifyPayment(Settings As cSettings,
                                                      accountid As String, _
                                                      returnsToBePaid As String, _
                                                      ByRef lastFour As String) As String

        Dim urlforToken As String = String.Empty
        Dim AccountSecurityToken As String = String.Empty
        Dim URLforPaymentPage As String = String.Empty
        Dim ExciseProductName As String = String.Empty
        Bill2PayPpApiSettings(Settings, urlforToken, AccountSecurityToken, URLforPaymentPage, ExciseProductName)

        ' Using url to retrieve token so that we don't need visit the webpage that tokenizes the url.
        Dim PaymentVerification As New FENRIZA.Excise.Remoting.cBill2PayPPApi.PaymentVerification
        PaymentVerification.SecurityToken = AccountSecurityToken
        PaymentVerification.VendorReferenceCode = ProcessBill2PayPPApiTransactionIdentifier(accountid, returnsToBePaid)
        ' Declared As Object, so GetStringAsync on the next line is resolved at run time through
        ' late binding.
        Dim result_PostXmlAsync As Object = urlforToken.PostXmlAsync(PaymentVerification).Result
        Dim test = result_PostXmlAsync.GetStringAsync.Result
        Dim xml As New XmlDocument
        xml.LoadXml(test)

        Dim ResponseAuthCode As String = xml.GetElementsByTagName("StatusCode")(0).InnerText
        Dim AuthorizationCode As String = xml.GetElementsByTagName("AuthorizationCode")(0).InnerText
        Dim CardExpirationDate = String.Empty
        If AuthorizationCode <> String.Empty Then
            ' The expiration date is read only when an authorization code exists, and a missing
            ' element is ignored.
            Try
                CardExpirationDate = xml.GetElementsByTagName("CCExpiration")(0).InnerText
            Catch ex As Exception
            End Try
        End If
        If CardExpirationDate <> String.Empty Then
            ' Maybe in the future we parse expiration date and put the grid.
        End If
        Return AuthorizationCode
    End Function
    ''' <summary>
    ''' Requests a hosted-payment token from Bill2Pay and returns the Token element's text, or an
    ''' empty string. The request holds one cart item of the full amount, allows both card and
    ''' e-check, and uses the account-and-returns identifier as vendor reference. The amount text
    ''' loses $ signs and commas before conversion, so '$1,234.50' becomes 1234.50. Text that is
    ''' still not a number throws InvalidCastException.
    ''' </summary>
    Public Function Bill2PayPpApiGetPaymentToken(accountid As String, returnsToBePaid As String, paymentAmount As String) As String
        Dim urlforToken As String = String.Empty
        Dim AccountSecurityToken As String = String.Empty
        Dim URLforPaymentPage As String = String.Empty
        Dim ExciseProductName As String = String.Empty
        Bill2PayPpApiSettings(Settings, urlforToken, AccountSecurityToken, URLforPaymentPage, ExciseProductName)

        Dim cartItem As New cBill2PayPPApi.CartItem
        cartItem.ProductName = ExciseProductName
        cartItem.AccountNumber1 = accountid
        cartItem.Amount = CType(paymentAmount.Replace("$", "").Replace(",", ""), Decimal)
        Dim cartItems As New cBill2PayPPApi.CartItems
        cartItems.CartItem = cartItem

        Dim PaymentInformation As New cBill2PayPPApi.PaymentInformation
        PaymentInformation.SecurityToken = AccountSecurityToken
        PaymentInformation.VendorReferenceCode = ProcessBill2PayPPApiTransactionIdentifier(accountid, returnsToBePaid)
        PaymentInformation.AllowCreditCard = "T"
        PaymentInformation.AllowECheck = "T"
        PaymentInformation.CartItems = cartItems
        ' ClassToXML gives the serialized request as text, while the post below serializes
        ' PaymentInformation again through PostXmlAsync.
        Dim test As String = ClassToXML(PaymentInformation)

        Dim result_PostXmlAsync As Object = urlforToken.PostXmlAsync(PaymentInformation).Result
        Dim SASTest As String = result_PostXmlAsync.GetStringAsync.Result
        Return Bill2PayPpApiGetReturnToken(SASTest)
    End Function
    ''' <summary>
    ''' Takes the text between &lt;Token&gt; and &lt;/Token&gt;. (.+) is greedy and '.' does not
    ''' cross a newline, so on a single line the capture runs to the last &lt;/Token&gt;. With no
    ''' match the group is empty and so is the result.
    ''' </summary>
    Private Shared Function Bill2PayPpApiGetReturnToken(resultS As String) As String
        Dim ReturnToken As String = String.Empty
        Try
            Dim rxItem As Regex = New Regex("\<Token\>(.+)\</Token\>")
            ReturnToken = rxItem.Match(resultS).Groups(1).Value
        Catch ex As Exception
        End Try
        Return ReturnToken
    End Function
    ''' <summary>
    ''' Returns the inner text of the first element with the given name. When there is none, the (0)
    ''' index gives Nothing, the exception that follows is swallowed, and an empty string is
    ''' returned.
    ''' </summary>
    Public Shared Function GetElementsByTagName(doc As Xml.XmlDocument, elementName As String) As String
        Dim returnvalue As String = String.Empty
        Try
            returnvalue = doc.GetElementsByTagName(elementName)(0).InnerText
        Catch ex As Exception
        End Try
        Return returnvalue
    End Function
    ''' <summary>
    ''' Checks the account and routing numbers and the SourceKey, PIN and PaymentWebserviceURL
    ''' settings, then runs POINTNPAY_Conduct. Missing values return a failure array listing them,
    ''' and no request is sent.
    ''' </summary>
    Public Function ProcessPOINTNPAYTransaction(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()

        Dim sbErrors As StringBuilder =
           New StringBuilder
        If Me.CheckAccountNumber = String.Empty Then
            sbErrors.AppendLine("Account Number is required.")
        End If
        If Me.CheckRoutingNumber = String.Empty Then
            sbErrors.AppendLine("Routing Number is required.")
        End If
        If Settings.SourceKey = String.Empty Then
            sbErrors.AppendLine("Setting SourceKey (AKA username) is required.")
        End If
        If Settings.PIN = String.Empty Then
            sbErrors.AppendLine("Setting PIN (AKA password) is required.")
        End If
        If Settings.PaymentWebserviceURL = String.Empty Then
            sbErrors.AppendLine("Setting PaymentWebserviceURL is required.")
        End If

        Dim returnStrings() As String =
                Split("False|Transaction Failed.  template||||", "|")
        If sbErrors.Length = 0 Then
            returnStrings = POINTNPAY_Conduct(bolTestRequest, decAmount, paymentOption, uniquePaymentId, sbErrors)
        Else
            returnStrings =
                Split("False|Transaction Failed.  " & sbErrors.ToString & "||||", "|")
            cPaySimpleLog.PSAskInfo(uniquePaymentId & "-" & sbErrors.ToString, 0)
        End If
        Return returnStrings
    End Function

    ''' <summary>
    ''' Certificate callback that accepts a certificate only when there are no SSL policy errors,
    ''' the same rule the framework applies when no callback is set.
    ''' </summary>
    Public Shared Function validateCert(sender As Object,
                 certificate As Cryptography.X509Certificates.X509Certificate, chain As Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = Net.Security.SslPolicyErrors.None
    End Function
    ''' <summary>
    ''' Posts the XML from POINTNPAY_BuildPostString as the form field instream and interprets the
    ''' reply with InterpretPOINTNPAY. Success needs status 0, no errors text and an order number,
    ''' and returns True, 'Transaction Passed.  ', ECHECK, the last four account digits and the
    ''' order number. Rejections return False with the collected lines. On an exception,
    ''' returnStrings keeps its starting 'Transaction Failed.  template' text, and the details go to
    ''' the caller's sbErrors and to the log.
    ''' </summary>
    Public Function POINTNPAY_Conduct(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String, ByRef sbErrors As StringBuilder) _
   As String()

        Dim bCommFailure As Boolean =
            False
        Dim sStatusCode As String =
            String.Empty
        Dim sErrMsg As String =
            String.Empty
        Dim sConfirmationNumber As String =
            String.Empty

        Dim returnStrings() As String =
            Split("False|Transaction Failed.  template||||", "|")
        ' Clearing discards anything the caller left in sbErrors, so afterwards it holds only this
        ' call's errors.
        sbErrors.Clear()
        cPaySimpleLog.PSMessage("BEGIN PointNPay", CheckNumber, uniquePaymentId, decAmount.ToString)

        Dim PointNPayResponse As String =
            String.Empty

        Dim senBox As Boolean =
            Settings.SandBox
        Dim PaymentWebserviceURL As String =
            Settings.PaymentWebserviceURL
        Try
            ' Called only by users of this web site.


            Dim uri As New Uri(PaymentWebserviceURL)
            ' For a URL whose scheme is not http or https, TryCast gives Nothing, and the property
            ' assignments below throw into the general handler.
            Dim objWebReq As HttpWebRequest = TryCast(WebRequest.Create(uri), HttpWebRequest)

            ' Our postvars
            System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf validateCert
            objWebReq.KeepAlive = False
            objWebReq.AllowAutoRedirect = False
            Dim utf8Encoding As UTF8Encoding =
                New UTF8Encoding
            Dim strPostValue As String =
                POINTNPAY_BuildPostString(decAmount, uniquePaymentId)
            ' The XML is appended after instream= exactly as built, with no URL encoding of the
            ' form value.
            Dim byteData1 As [Byte]() =
                utf8Encoding.GetBytes("instream=" & strPostValue)
            objWebReq.ContentLength = byteData1.Length
            objWebReq.Method = "POST"
            objWebReq.ContentType =
                "application/x-www-form-urlencoded"

            Dim objStream As Stream =
                objWebReq.GetRequestStream()
            objStream.Write(byteData1,
                            0,
                            byteData1.Length)
            objStream.Close()
            ' Get the response
            Dim objWebRes As HttpWebResponse = DirectCast(objWebReq.GetResponse(), HttpWebResponse)
            Dim objSR As StreamReader =
                New StreamReader(objWebRes.GetResponseStream())
            PointNPayResponse =
                objSR.ReadToEnd
            objSR.Close()
            Dim reason As String =
                String.Empty
            ' The confirmation number and errors come back lower-cased, because GetXMLNodeText
            ' lower-cases the reply before searching.
            Dim bAccepted As Boolean =
                InterpretPOINTNPAY(PointNPayResponse, sConfirmationNumber, reason)
            If reason <> String.Empty Then
                sbErrors.AppendLine(reason)
            End If
            ' A rejection without an errors element gets a fixed message, so the failure still
            ' carries text.
            If Not bAccepted AndAlso sbErrors.Length = 0 Then

                sbErrors.AppendLine("POINTNPAY rejected the payment but did not return an error message.")
            End If
            ' An accepted reply without an order number is also treated as a failure.
            If sbErrors.Length = 0 AndAlso sConfirmationNumber = String.Empty Then

                sbErrors.AppendLine("POINTNPAY did not return an error but did not return a confirmation number either.")
            End If
            If sbErrors.Length > 0 Then
                bCommFailure =
                    False
                sStatusCode =
                    "Failed"
                sErrMsg &=
                    Environment.NewLine
                sErrMsg &=
                    sbErrors.ToString
                cPaySimpleLog.PSException(sErrMsg)
                returnStrings =
                    Split(bCommFailure.ToString & "|" & _
                          sErrMsg & "|" & _
                          "ECHECK" & "|" & _
                          Microsoft.VisualBasic.Right(CheckAccountNumber, 4) & "|" & _
                          sConfirmationNumber, "|")
                Return returnStrings
            End If
            If sbErrors.Length = 0 Then
                returnStrings =
                    Split("True|Transaction Passed.  |" & _
                                   "ECHECK" & "|" & _
                                   Microsoft.VisualBasic.Right(CheckAccountNumber, 4) _
                                   & String.Format("|{0}", sConfirmationNumber), "|")
            End If

        Catch webException As Net.WebException
            sbErrors.AppendLine(webException.Message & "     ")
            Dim errClean As String =
                    If(webException.Response Is Nothing, "", New StreamReader(webException.Response.GetResponseStream).ReadToEnd)
            sbErrors.AppendLine(errClean)
        Catch ex As Exception
            sbErrors.AppendLine(ex.Message)
        Finally

            If sbErrors.Length > 0 Then
                cPaySimpleLog.PSMessage("End PointNPay Error", CheckNumber, uniquePaymentId, sbErrors.ToString)
            Else
                cPaySimpleLog.PSMessage("End PointNPay Success", CheckNumber, uniquePaymentId, sConfirmationNumber)
            End If
        End Try

        Return returnStrings
    End Function
    ''' <summary>
    ''' Builds the PointNPay request as &lt;root&gt;&lt;data&gt;&lt;struct&gt; with one element per
    ''' field. The fields are: partner code, SourceKey as UserName, PIN as Password, action
    ''' PaymentEcheck, channel 2, bank numbers, account type C or S, the payer's name, address,
    ''' phone and email from the stored user, uniquePaymentId as Notes, and a Products block with
    ''' the product id and amount. User text passes through CleanXML and is cut to fixed widths. The
    ''' Products markup is inserted as text and turned back into elements at the end.
    ''' </summary>
    Public Function POINTNPAY_BuildPostString(decAmount As Decimal, uniquePaymentId As String) As String
        ' Example XML Response:
        '<result><status>-19</status><line><msg>The specified ProductID was not found.</msg></line></result>

        Dim PostString As String =
            ""

        Dim xmlDoc As New XmlDocument ' Create the XML Declaration, and append it to XML document
        Dim rootNode As XmlElement =
            xmlDoc.CreateElement("root")
        Dim dataNode As XmlElement =
            xmlDoc.CreateElement("data")
        Dim structureNode As XmlElement =
            xmlDoc.CreateElement("struct")


        Dim PartnerCD As String =
            Settings.PointAndPayPartnerCD
        Dim UserName As String =
            Settings.SourceKey
        Dim Password As String =
            Settings.PIN
        Dim Action As String =
            "PaymentEcheck"
        Dim OfficeCD As String =
            ""
        Dim ChannelCD As String =
            "2"
        Dim ProductID As String =
            Settings.PointAndPayProductId
        Dim Amount As String =
            decAmount.ToString

        xmlDoc.AppendChild(rootNode)
        rootNode.AppendChild(dataNode)
        dataNode.AppendChild(structureNode)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "PartnerCD",
                       PartnerCD)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "UserName",
                       UserName)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "Password",
                       Password)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "PmtUserName",
                       String.Empty)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "Action",
                       Action)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "OfficeCD",
                       OfficeCD)

        InsertDataNode(xmlDoc,
                       structureNode,
                       "ChannelCD",
                       ChannelCD)

        ' Bank numbers are trimmed but not passed through CleanXML. InnerText escaping in
        ' InsertDataNode is all they get.
        InsertDataNode(xmlDoc, structureNode, "CheckAccountNumber", Me.CheckAccountNumber.Trim)
        InsertDataNode(xmlDoc, structureNode, "CheckRoutingNumber", Me.CheckRoutingNumber.Trim)

        Dim phpCheckType As String =
            CheckOrSavings.ToLower ' "C"
        If phpCheckType.StartsWith("s") Then
            InsertDataNode(xmlDoc, structureNode, "CheckType", "S")
        Else
            InsertDataNode(xmlDoc, structureNode, "CheckType", "C")
        End If

        Dim _User As cUser = Globals.Users(PayingUser.UserID)
        Dim strFirstName As String =
            ""
        Dim strMiddleInitial As String =
            ""
        Dim strLastName As String =
            ""
        ' The stored user name is split on single spaces, so a double space produces an empty
        ' piece that counts toward the length.
        Dim FullNameArry() As String =
            _User.UserName.Trim.Split(" "c)
        ' One word, or more than three words, makes the first word alone the last name, so 'Cher'
        ' gives last name Cher and 'Ann Marie Van Dyke' gives last name Ann. Two words give first
        ' and last names. Three words give first, middle and last, so 'Ann B Lee' yields Ann, B
        ' and Lee.
        If FullNameArry.Length = 1 Or FullNameArry.Length > 3 Then

            strLastName =
                FullNameArry(0)
        End If
        If FullNameArry.Length = 2 Then
            strFirstName =
                FullNameArry(0)
            strLastName =
                FullNameArry(1)
        End If
        If FullNameArry.Length = 3 Then
            strFirstName =
                FullNameArry(0)
            strMiddleInitial =
                FullNameArry(1)
            strLastName =
                FullNameArry(2)
        End If

        ' PadRight followed by Substring cuts each value to a fixed width without failing on short
        ' text. A 25-character first name keeps its first 20, and 'Lee' stays 'Lee' once the
        ' padding is trimmed.
        InsertDataNode(xmlDoc, structureNode, "SignerFirstName", CleanXML(strFirstName).PadRight(20).Substring(0, 20).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerMiddleName", CleanXML(strMiddleInitial).PadRight(20).Substring(0, 20).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerLastName", CleanXML(strLastName).PadRight(20).Substring(0, 20).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerAddressLine1", CleanXML(_User.Address1).PadRight(55).Substring(0, 55).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerAddressLine2", CleanXML(_User.Address2).PadRight(30).Substring(0, 30).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerAddressCity", CleanXML(_User.City).PadRight(30).Substring(0, 30).Trim)
        ' The region code is always sent empty.
        InsertDataNode(xmlDoc, structureNode, "SignerAddressRegionCode", CleanXML(String.Empty).PadRight(2).Substring(0, 2).Trim) ' Region code is not the same as state.  Must be two chars and valid.
        ' Dashes are removed from the zip, so 12345-6789 is sent as 123456789.
        InsertDataNode(xmlDoc, structureNode, "SignerAddressPostalCode", CleanXML(_User.Zip.Replace("-", "")).PadRight(12).Substring(0, 12).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerAddressCountryCode", CleanXML(_User.UserCountry).PadRight(2).Substring(0, 2).Trim)
        InsertDataNode(xmlDoc, structureNode, "SignerDateOfBirth", CleanXML(String.Empty))
        ' The phone is cut to 20 characters before its punctuation is stripped, so (555) 123-4567
        ' is sent as 5551234567.
        InsertDataNode(xmlDoc, structureNode, "SignerPhoneNumber", CleanXML(_User.Phone).PadRight(20).Substring(0, 20).Replace("-", "").Replace("(", "").Replace(")", "").Replace(".", "").Replace(" ", "").Trim)

        ' Notes carries uniquePaymentId, the same id that is logged at the start and end of
        ' POINTNPAY_Conduct.
        InsertDataNode(xmlDoc, structureNode, "Notes", CleanXML(uniquePaymentId))
        InsertDataNode(xmlDoc, structureNode, "Email", CleanXML(_User.EMailAddress))

        ' The product block is built from a string template using the ProductID setting and the
        ' amount. Leading and trailing whitespace is trimmed, but the inner line breaks stay.
        Dim products As String =
                    (vbCrLf &
                    "                                    <Product>" & vbCrLf &
                    "                                        <ProductID>__productid__</ProductID>" & vbCrLf &
                    "                                        <SVA>ACH-SVA</SVA>" & vbCrLf &
                    "                                        <Amount>__amount__</Amount>" & vbCrLf &
                    "                                        </Product>" & vbCrLf &
                    "                                 " & vbCrLf &
                    "                                ").Replace("__productid__", ProductID).Replace("__amount__", Amount).Trim
        InsertDataNode(xmlDoc, structureNode, "Products", products)
        ' InnerText escaped < and > as &lt; and &gt;. Undoing that here turns the Products text
        ' back into real child elements. User fields went through CleanXML first and hold no < or
        ' >, so only the Products markup is restored.
        PostString =
            xmlDoc.OuterXml.Replace("&lt;", "<").Replace("&gt;", ">").Trim

        Return PostString
    End Function
    ''' <summary>
    ''' Appends a child element whose InnerText is the value. InnerText escapes markup characters,
    ''' which is why the Products text has to be unescaped after the document is complete.
    ''' </summary>
    Public Sub InsertDataNode(doc As XmlDocument,
                              parentElem As XmlElement,
                              nodeName As String,
                              nodeValue As String)

        Dim elem As XmlElement =
            doc.CreateElement(nodeName)

        elem.InnerText =
        nodeValue
        parentElem.AppendChild(elem)


    End Sub
    ''' <summary>
    ''' Replaces &amp;, apostrophe, double quote, &lt; and &gt; with the bare words amp;, apos;,
    ''' quot;, lt; and gt;, so 'Smith &amp; Sons' becomes 'Smith amp; Sons'. Passing Nothing throws,
    ''' because Replace is called on it.
    ''' </summary>
    Public Shared Function CleanXML(text As String) As String
        Dim strOut As String =
            text
        strOut =
            strOut.Replace("&", "amp;")
        strOut =
            strOut.Replace("'", "apos;")
        strOut =
            strOut.Replace("""", "quot;")
        strOut =
            strOut.Replace("<", "lt;")
        strOut =
            strOut.Replace(">", "gt;")
        Return strOut
    End Function


    ''' <summary>
    ''' Reads ordernumber, errors and status from the PointNPay reply and returns True only when
    ''' status is exactly 0. For the sample reply shown in POINTNPAY_BuildPostString the status is
    ''' -19, so the result is False. That reply has no errors element, so POINTNPAY_Conduct adds its
    ''' fixed rejection text.
    ''' </summary>
    Private Function InterpretPOINTNPAY(result As String,
                                     ByRef confirmationNumber As String,
                                     ByRef rejectDescr As String) As Boolean
        Dim CommunicationSucceeded As Boolean =
            False

        confirmationNumber =
            GetXMLNodeText(result,
                           "ordernumber")

        rejectDescr =
            GetXMLNodeText(result,
                           "errors")
        Dim sStatusCode As String =
            GetXMLNodeText(result,
                           "status")
        If sStatusCode = "0" Then
            CommunicationSucceeded =
                True
        End If

        Return CommunicationSucceeded
    End Function
    ''' <summary>
    ''' Finds the text between &lt;node&gt; and &lt;/node&gt; after lower-casing both the XML and
    ''' the node name, so the match ignores case and the returned text is lower-case.
    ''' '&lt;Status&gt; 0 &lt;/Status&gt;' with node 'status' gives '0'. An empty string is returned
    ''' when the opening tag is missing, when the closing tag comes first, or when the element is
    ''' empty.
    ''' </summary>
    Private Function GetXMLNodeText(xml As String,
                                     node As String) As String
        xml =
            xml.Trim.ToLower
        node =
            node.Trim.ToLower
        Dim ReturnValue As String =
            String.Empty
        Dim firstPos As Integer =
            xml.IndexOf("<" & node & ">")
        Dim lastPos As Integer =
            xml.IndexOf("</" & node & ">")
        Dim offsetPos As Integer =
            ("<" & node & ">").Length
        If lastPos - (firstPos + offsetPos) < 1 Then Return String.Empty
        If firstPos < 0 Then Return String.Empty
        ReturnValue =
            xml.Substring(firstPos + offsetPos,
                          lastPos - (firstPos + offsetPos))
        Return ReturnValue.Trim
    End Function


    ''' <summary>
    ''' Packs the five standard result fields into an array: approval flag text, message, payment
    ''' method, the last four characters of the account number, and the provider's transaction id. A
    ''' number of four characters or fewer is kept whole, so '12' stays '12'.
    ''' </summary>
    Public Function ReturnResponseArray(TransactionApproved As Boolean,
                                      ProviderResponseText As String,
                                       paymentMethod As String,
                                        checkAccountNumber As String,
                                       PaymentProviderTransactionID As String) As String()

        Dim sLast4Digits As String =
            checkAccountNumber
        If sLast4Digits.Length > 4 Then
            sLast4Digits =
                Microsoft.VisualBasic.Right(sLast4Digits, 4)
        End If
        ' ResponseStrings(4) declares five elements, indices 0 to 4.
        Dim ResponseStrings(4) As String
        ResponseStrings(0) =
            ""
        ResponseStrings(1) =
            ""
        ResponseStrings(2) =
            ""
        ResponseStrings(3) =
            ""
        ResponseStrings(4) =
            ""

        ResponseStrings(0) =
            TransactionApproved.ToString
        ResponseStrings(1) =
            ProviderResponseText
        ResponseStrings(2) =
            paymentMethod ' This is the php term.  Have java script change in Tax Site.  No one else should be calling.
        ResponseStrings(3) =
            sLast4Digits
        ResponseStrings(4) =
            PaymentProviderTransactionID
        Return ResponseStrings
    End Function
    ''' <summary>
    ''' Logs the start of a Bill2Pay 2020 API payment, runs ProcessBILL2PAY2020APIConduct, and logs
    ''' the end with the first two result fields. An exception is logged with the reference and
    ''' amount, and Nothing is returned.
    ''' </summary>
    Public Function ProcessBILL2PAY2020API(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim returnStrings() As String =
                        Nothing

        Dim ePay As New USAePayAPI.USAePay ' Used for logging only
        ePay.RefNum =
            (CheckAccountNumber & "  todo --- need credit card number ").Trim
        If ePay.RefNum.Length > 4 Then ePay.RefNum =
            Microsoft.VisualBasic.Right(ePay.RefNum, 4)
        ePay.Amount =
            decAmount
        cPaySimpleLog.PSMessage("usercode", "BEGIN", "Begin ProcessBILL2PAY2020API", ePay.RefNum)

        Try

            returnStrings =
                ProcessBILL2PAY2020APIConduct(bolTestRequest, decAmount, paymentOption, uniquePaymentId)
        Catch ex As Exception
            Dim LogMsg As String =
                String.Format("{0}-{1}-{2}", ePay.RefNum, ePay.Amount, ex.Message)
            cPaySimpleLog.PSException(LogMsg)
        Finally
            ' The end entry is written only when an array exists.
            If returnStrings IsNot Nothing Then cPaySimpleLog.PSMessage("usercode", "END", "END ProcessBILL2PAY2020API", String.Format("{0}-{1}-{2}", ePay.RefNum, returnStrings(0), returnStrings(1)))
        End Try
        Return returnStrings
    End Function

    ''' <summary>
    ''' For a test request, returns the standard five-field success array from ReturnResponseArray,
    ''' with test1234 as the reference.
    ''' </summary>
    Public Function ProcessBILL2PAY2020APIConduct(bolTestRequest As Boolean, decAmount As Decimal, paymentOption As String, uniquePaymentId As String) As String()
        Dim ePay As New USAePayAPI.USAePay
        Dim bolReturnValue As Boolean =
                    True
        Dim returnStrings() As String =
                        Nothing
        Dim strErrMsg As String =
            String.Empty
        Dim strStatusCode As String =
            String.Empty
        Dim strConfirmationNumber As String =
            String.Empty
        Dim strEmessage As String =
            String.Empty
        If bolTestRequest Then
            cPaySimpleLog.PSAskInfo(PayingUser.UserCode, decAmount)
            bolReturnValue =
                        True
            returnStrings =
                ReturnResponseArray(True,
                                           "The *test* transaction was successful",
                                                       "ECHECK",
                                           CheckAccountNumber,
                                           "test1234")
            Return returnStrings
        End If
        Return returnStrings
    End Function
End Class
