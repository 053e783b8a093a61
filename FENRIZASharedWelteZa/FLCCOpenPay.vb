Imports FENRIZALib.FENRIZALog
Imports System.Net
Imports System.Text
Imports FENRIZALib.FENRIZATime

''' <summary>
''' One instance holds one transaction's input and, after DoTransaction, the server's reply. The
''' setters, BuildURL and ParseResponse all share these fields, so a reused instance keeps earlier
''' values and reply fields until they are overwritten.
''' </summary>
Public Class FLCCOpenPay
  ''' <summary>
  ''' Each mode is turned into the code sent to the server by GetModeCode.
  ''' </summary>
  Public Enum OpenPayModes
    AutoSettle = 0
    AuthOnly = 1
    Settle = 2
    ReturnServiceFee = 3
    Refund = 4
  End Enum

  Public Enum CardTypes
    Visa = 0
    Mastercard
    Discover
  End Enum

  Private _ServiceID As String = "YOUR_SERVICE_ID"
  Private _billtofname As String = "JOHN"
  Private _billtolname As String = "SMITH"
  Private _cardnumber As String = "4111111111111111"
  Private _cardtype As String = "VISA"
  ''' <summary>
  ''' Both start at 0, which the CardExpYear setter would reject; the field defaults bypass it, so
  ''' BuildURL would write "00" and "0000" if they were never set.
  ''' </summary>
  Private _cardexpmonth As Int32
  Private _cardexpyear As Int32
  Private _paymentamount As Decimal = 0D
  Private _convfee As Decimal = 0D
  Private _BaseURL As String = "https://test.myfloridacounty.com/myflc-pay/OpenPay.do"

  Private _UserID As String = "YOUR_USER_ID"
  Private _RefundComments As String = ""
  Private _RefundAmount As Decimal = 0D
  Private _ReturnMessage As String = ""
  ''' <summary>
  ''' -1 means no reply has been parsed; DoTransaction sets it back to -1 before each request, so a
  ''' reply without an "rc" pair leaves -1.
  ''' </summary>
  Private _RC As Int32 = -1
  ''' <summary>
  ''' Both an input (the payment that Settle and Refund act on) and an output (the id the server
  ''' returns).
  ''' </summary>
  Private _PaymentUniqueID As Int32 = 0
  Private _TransDateStamp As Date
  Private _RetConvFee As Decimal = 0D
  Private _Mode As OpenPayModes = OpenPayModes.AutoSettle

  ''' <summary>
  ''' Checked only inside the PaymentAmount, ConvFee and RefundAmount setters, so it must be set
  ''' before those; changing it later does not recheck amounts already stored.
  ''' </summary>
  Private _MaximumPaymentAmount As Decimal = 2000

  Public Property Mode() As OpenPayModes
    Get
      Return _Mode
    End Get
    Set(ByVal Value As OpenPayModes)
      _Mode = Value
    End Set
  End Property


  Public Property RefundAmount() As Decimal
    Get
      Return _RefundAmount
    End Get
    Set(ByVal Value As Decimal)
      ' Verify within maximum dollar, and not negative.
      If Value < 0 Then
        Throw New ApplicationException( _
            "Negative Refund  Amount entered: " & Value.ToString)
      End If
      ' The range is 0 to MaximumPaymentAmount inclusive: with 2000, 2000 is accepted and 2000.01
      ' throws.
      If Value > Me.MaximumPaymentAmount Then
        Throw New ApplicationException( _
            "Excessive Refund Amount: " & Value.ToString & _
            ".  This system has a sanity check and will not charge over " & _
            "a maximum amount of " & MaximumPaymentAmount.ToString)
      End If
      ' Set the value in the class
      _RefundAmount = Value
    End Set
  End Property


  Public Property RefundComments() As String
    Get
      Return _RefundComments
    End Get
    Set(ByVal Value As String)
      _RefundComments = Value
    End Set
  End Property


  ''' <summary>
  ''' Filled from the reply's "errormsg" pair.
  ''' </summary>
  Public ReadOnly Property ReturnMessage() As String
    Get
      Return _ReturnMessage
    End Get
  End Property


  ''' <summary>
  ''' Filled from the reply's "rc" pair; TranslateReturnCode turns it into text.
  ''' </summary>
  Public ReadOnly Property RC() As Int32
    Get
      Return _RC
    End Get
  End Property

  Public Property PaymentUniqueID As Int32
    Get
      Return _PaymentUniqueID
    End Get
    Set(ByVal value As Int32)
      _PaymentUniqueID = value
    End Set
  End Property


  ''' <summary>
  ''' Left as Nothing (Date.MinValue) when the reply sends "null".
  ''' </summary>
  Public ReadOnly Property TransDateStamp() As Date
    Get
      Return _TransDateStamp
    End Get
  End Property

  ''' <summary>
  ''' The fee the server reports in its "conv_fee" pair, as opposed to ConvFee, which is sent.
  ''' </summary>
  Public Function RetConvFee() As Decimal
    Return _RetConvFee
  End Function


  Public Property BaseURL() As String
    Get
      Return _BaseURL
    End Get
    Set(ByVal Value As String)
      _BaseURL = Value
    End Set
  End Property


  ''' <summary>
  ''' Not validated; see the amount setters that depend on it.
  ''' </summary>
  Public Property MaximumPaymentAmount() As Decimal
    Get
      Return _MaximumPaymentAmount
    End Get
    Set(ByVal Value As Decimal)
      _MaximumPaymentAmount = Value
    End Set
  End Property


  Public Property UserID() As String
    Get
      Return _UserID
    End Get
    Set(ByVal Value As String)
      _UserID = Value
    End Set
  End Property


  Public Property ServiceID() As String
    Get
      Return _ServiceID
    End Get
    Set(ByVal Value As String)
      _ServiceID = Value
    End Set
  End Property


  Public Property BillToFname() As String
    Get
      Return _billtofname
    End Get
    Set(ByVal Value As String)
      _billtofname = Value
    End Set
  End Property


  Public Property BillToLname() As String
    Get
      Return _billtolname
    End Get
    Set(ByVal Value As String)
      _billtolname = Value
    End Set
  End Property


  Public Property CardNumber() As String
    Get
      Return _cardnumber
    End Get
    Set(ByVal Value As String)
      _cardnumber = Value
    End Set
  End Property


  Public Property CardType() As String
    Get
      Return _cardtype
    End Get
    Set(ByVal Value As String)
      ' The value is trimmed and upper-cased first, so "visa " is stored as "VISA"; a Nothing
      ' value throws here before the check.
      Value = Value.Trim.ToUpper
      ' Verify valid card types
      If Value <> "VISA" AndAlso Value <> "DISCOVER" AndAlso Value <> "MASTERCARD" Then
        Throw New ApplicationException("CardType  Valid values are " & _
            "VISA, MASTERCARD, and DISCOVER - Entered Value:" & Value)
      End If
      ' Set the value in the class
      _cardtype = Value
    End Set
  End Property

  Public Property CardExpMonth As Int32
    Get
      Return _cardexpmonth
    End Get
    Set(ByVal value As Int32)
      ' 0 passes the check, as the message's 00-12 says.
      If value < 0 OrElse value > 12 Then
        Throw New ApplicationException("Invalid Month Entered, must be between 00-12")
      End If
      _cardexpmonth = value
    End Set
  End Property

  Public Property CardExpYear As Int32
    Get
      Return _cardexpyear
    End Get
    Set(ByVal value As Int32)
      ' Accepts the current year through 200 years ahead, taken from FENRIZALib.FENRIZATime.Now; a
      ' two-digit year such as 27 is below the current year and throws, so four digits are
      ' expected.
      If value < FENRIZALib.FENRIZATime.Now.Year OrElse value > FENRIZALib.FENRIZATime.Now.Year + 200 Then
        Throw New ApplicationException( _
        "Credit Card Year invalid/Expired (" & value & ")")
      End If
      ' Set the value in the class
      _cardexpyear = value
    End Set
  End Property

  Public Property PaymentAmount() As Decimal
    Get
      Return _paymentamount
    End Get
    Set(ByVal Value As Decimal)
      ' Verify within maximum dollar, and not negative.
      If Value < 0 Then
        Throw New ApplicationException( _
            "Negative Payment Amount entered: " & Value.ToString)
      End If
      If Value > Me.MaximumPaymentAmount Then
        Throw New ApplicationException( _
            "Excessive Payment Amount: " & Value.ToString & _
            ".  This system has a sanity check and will not charge over " & _
            "a maximum amount of " & MaximumPaymentAmount.ToString)
      End If
      ' Set the value in the class
      _paymentamount = Value
    End Set
  End Property

  Public Property ConvFee() As Decimal
    Get
      Return _convfee
    End Get
    Set(ByVal Value As Decimal)
      ' Verify within maximum dollar, and not negative.
      If Value < 0 Then
        Throw New ApplicationException( _
            "Negative convenience Amount entered: " & Value.ToString)
      End If
      If Value > Me.MaximumPaymentAmount Then
        Throw New ApplicationException( _
            "Excessive convenience Amount: " & Value.ToString & _
            ".  This system has a sanity check and will not charge over " & _
            "a maximum amount of " & MaximumPaymentAmount.ToString)
      End If
      ' Set the value in the class
      _convfee = Value
    End Set
  End Property

  ''' <summary>
  ''' Codes not listed, such as 9 or 10, fall to Case Else and come back as "Unknown Error #9" and
  ''' so on.
  ''' </summary>
  Public Function TranslateReturnCode(ByVal pRC As Int32) As String
    Dim TranslatedCode As String = "Unknown"
    Select Case pRC
      Case 0
        TranslatedCode = "Success"
      Case 1
        TranslatedCode = "Local Error: Internal Processing Error"
      Case 2
        TranslatedCode = "TPE Error: Credit card validation error"
      Case 3
        TranslatedCode = "Local Error: Invalid Data Error. Check for valid First Name, Last Name, Card Number, and CardType."
      Case 4
        TranslatedCode = "TPE Error: could not create new order."
      Case 5
        TranslatedCode = "TPE Error: Rejected card information. Check Exp Date and Name"
      Case 6
        TranslatedCode = "Authorization failure"
      Case 7
        TranslatedCode = "TPE Error: Unknown"
      Case 8
        TranslatedCode = "TPE Error: Card was authorized but *NOT* settled"
      Case 11
        TranslatedCode = "Original authorized transaction not found"
      Case 12
        TranslatedCode = "Amount exceeds original authorized amount"
      Case 13
        TranslatedCode = "Invalid mode! S=Settle, AO=Auth Only, AS=Auto Settle, CF=Service Charge"
      Case 14
        TranslatedCode = "No Unique ID supplied for settlement"
      Case 999
        TranslatedCode = "UNAUTHORIZED! THIS TRANSACTION HAS BEEN LOGGED AND IS BEING INVESTIGATED"
      Case Else
        TranslatedCode = "Unknown Error #" & pRC
    End Select
    Return TranslatedCode
  End Function

  ''' <summary>
  ''' Do an autosettle transaction
  ''' </summary>
  ''' <param name="pCCInfo">Credit card information</param>
  ''' <returns>return code for transaction</returns>
  ''' <remarks></remarks>
  Public Function DoCardCharge(ByVal pCCInfo As CCinfo) As Int32
    ' Unpacks the card info into the overload below, which does the work.
    Return DoCardCharge(pCCInfo.CardNumber, pCCInfo.PaymentAmount, pCCInfo.CardType, pCCInfo.BillToFname, pCCInfo.BillToLname, pCCInfo.CardExpMonth, pCCInfo.CardExpYear, pCCInfo.ConvFee)
  End Function

  ''' <summary>
  ''' Do an autosettle transaction
  ''' </summary>
  ''' <param name="psCardNumber">credit card number</param>
  ''' <param name="pdecPayAmount">pay amount</param>
  ''' <param name="psCardType">credit card type</param>
  ''' <param name="psFirstName">credit card holder first name</param>
  ''' <param name="psLastName">credit card holder last name</param>
  ''' <returns>return code for transaction</returns>
  ''' <remarks></remarks>
  Public Function DoCardCharge(ByVal psCardNumber As String, ByVal pdecPayAmount As Decimal, _
                               ByVal psCardType As String, ByVal psFirstName As String, ByVal psLastName As String, _
                               ByVal piExpirationMonth As Int32, ByVal piExpirationyear As Int32, _
                               Optional ByVal pdecConvFee As Decimal = 0D) As Int32
    ' Each setter validates and may throw, so invalid input leaves the fields set before it
    ' already changed. ConvFee and PaymentAmount are each checked against MaximumPaymentAmount,
    ' not their sum: with 2000, an amount of 2000 and a fee of 50 both pass.
    Me.CardNumber = psCardNumber
    Me.CardType = psCardType
    Me.ConvFee = pdecConvFee
    CardExpYear = piExpirationyear
    CardExpMonth = piExpirationMonth
    Me.BillToFname = psFirstName
    Me.BillToLname = psLastName
    Me.PaymentAmount = pdecPayAmount
    ' Set to -1 so that a reply without a paymentuniqueid pair returns -1. Mode is not set here;
    ' the request uses whatever Mode holds, AutoSettle unless changed.
    Me.PaymentUniqueID = -1
    DoTransaction()
    ' Returns the payment id, not the return code; read RC for the outcome.
    Return PaymentUniqueID
  End Function

  Public Function DoTransaction() As Int32
    Dim lsURL As String = "(unknown)"

    Try
      Using obj_Browser As New WebClient
      Dim ls_View_Source As String
      lsURL = BuildURL()
      _RC = -1

      ' Check the server certificate before sending the request
      System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateCertificate

      ' DownloadString sends the URL as an HTTP GET. The certificate callback set above is global
      ' to ServicePointManager, so it applies to every HTTPS request in the process and is set
      ' again on each call.
      ls_View_Source = obj_Browser.DownloadString(BuildURL)
      ' Parsing fills RC, PaymentUniqueID, TransDateStamp, ReturnMessage and RetConvFee from the
      ' reply.
      ParseResponse(ls_View_Source)
      End Using
    Catch ex As Exception
      ' Network and parse failures alike come out as one ApplicationException, with the original
      ' kept as InnerException.
      Throw New ApplicationException("Error On OpenPay Transaction: " & ex.Message & vbCrLf & "url: " & _BaseURL, ex)
    End Try
    Return _RC
  End Function

  ''' <summary>
  ''' Used only as the certificate callback; any policy error rejects the connection.
  ''' </summary>
  Private Function ValidateCertificate(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
    ' Accept only certificates without policy errors
    Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
  End Function

  Public Sub ParseResponse(ByVal psResponse As String)
    Dim lsResponses() As String
    Dim iCntr As Int32
    Dim lsKey As String
    Dim lsValue As String
    Dim lsTemp() As String

    Try
      ' The reply is key=value pairs joined by "|": "rc=0|paymentuniqueid=123|errormsg=" sets RC
      ' 0, id 123 and an empty message. A segment without "=", including an empty one from a
      ' trailing "|", throws on lsTemp(1); a value with its own "=" keeps only the text before it.
      lsResponses = psResponse.Split("|")

      For iCntr = 0 To lsResponses.Length - 1
        lsTemp = lsResponses(iCntr).Split("=")
        lsKey = lsTemp(0)
        lsValue = lsTemp(1)
        ' The returned flag is not used here; unknown keys are logged inside.
        SetValueBasedFromReturnCode(lsKey, lsValue)
      Next

    Catch ex As Exception
      Throw New ApplicationException("Error parsing out return codes from: " & _
                                     psResponse.Trim, ex)
    End Try

  End Sub

  Public Function SetValueBasedFromReturnCode(ByVal psKey As String, _
                                              ByVal psValue As String) As Int32
    Dim liReturn As Int32 = 0
    Try
      ' Keys are matched ignoring case and surrounding spaces.
      Select Case psKey.Trim.ToLower
        Case "rc"
          _RC = CInt(psValue)
        Case "paymentuniqueid"
          _PaymentUniqueID = CInt(psValue)
        Case "transdatestamp"
          If psValue.Trim.ToLower = "null" Then
            ' Nothing for a Date is Date.MinValue.
            _TransDateStamp = Nothing
          Else
            ' CDate parses using the current culture's date format.
            _TransDateStamp = CDate(psValue)
          End If
        Case "errormsg"
          _ReturnMessage = psValue.Trim
        Case "conv_fee"
          _RetConvFee = CDec(psValue.Trim)
        Case Else
          ' Unknown keys are logged and skipped, returning 1, rather than failing the parse.
          My.Application.Log.WriteEntry("Unknown Response Key/Value from OpenPay: " & psKey & " = " & psValue)
          liReturn = 1
      End Select
    Catch ex As Exception
      ' Bad values, such as non-numeric rc text, are wrapped with the offending pair in the
      ' message.
      Throw New ApplicationException("Unable to parse out results from transaction, illegal data in response key/value pair: " & psKey & "=" & psValue, ex)
    End Try
    Return liReturn
  End Function

  ''' <summary>
  ''' Query parameters depend on Mode; Settle gives
  ''' BaseURL?UserID=...&amp;serviceID=...&amp;mode=S&amp;PaymentUniqueID=123&amp;PAYMENT_AMOUNT=10.50&amp;CONV_FEE=0.00.
  ''' </summary>
  Public Function BuildURL() As String
    Dim buffer As New StringBuilder

    buffer.Append(_BaseURL)
    buffer.Append("?UserID=" & EncodeQueryValue(UserID))
    buffer.Append("&serviceID=" & EncodeQueryValue(ServiceID))

    buffer.Append("&mode=" & GetModeCode(Me.Mode))
    ' Cardholder and card fields are sent only when a card is authorized (AuthOnly or AutoSettle);
    ' the other modes act on an earlier payment.
    If Me.Mode = FLCCOpenPay.OpenPayModes.AuthOnly _
    OrElse Me.Mode = FLCCOpenPay.OpenPayModes.AutoSettle Then
      buffer.Append("&BILL_TO_FNAME=" & EncodeQueryValue(Me.BillToFname.Trim.ToUpper))
      buffer.Append("&BILL_TO_LNAME=" & EncodeQueryValue(Me.BillToLname.Trim.ToUpper))
      buffer.Append("&CARD_NUMBER=" & EncodeQueryValue(Me.CardNumber.Trim))
      buffer.Append("&CARD_TYPE=" & EncodeQueryValue(Me.CardType))
      ' "00" pads the month to two digits: 7 becomes 07.
      buffer.Append("&CARD_EXP_MONTH=" & Me.CardExpMonth.ToString("00"))
      buffer.Append("&CARD_EXP_YEAR=" & Me.CardExpYear.ToString("0000"))
      ' Amounts always have two decimals, 10.5 becomes 10.50; the separator comes from the current
      ' culture.
      buffer.Append("&PAYMENT_AMOUNT=" & Me.PaymentAmount.ToString("0.00"))
      buffer.Append("&CONV_FEE=" & Me.ConvFee.ToString("0.00"))
    End If

    If Me.Mode = FLCCOpenPay.OpenPayModes.Settle Then
      buffer.Append("&PaymentUniqueID=" & Me.PaymentUniqueID.ToString("0"))
      buffer.Append("&PAYMENT_AMOUNT=" & Me.PaymentAmount.ToString("0.00"))
      buffer.Append("&CONV_FEE=" & Me.ConvFee.ToString("0.00"))
    End If

    If Me.Mode = FLCCOpenPay.OpenPayModes.ReturnServiceFee Then
      buffer.Append("&PAYMENT_AMOUNT=" & Me.PaymentAmount.ToString("0.00"))
    End If

    If Me.Mode = FLCCOpenPay.OpenPayModes.Refund Then
      ' The backing field holds the same value as RefundAmount, already checked by its setter.
      buffer.Append("&refundamt=" & _RefundAmount.ToString("0.00"))
      buffer.Append("&PaymentUniqueID=" & Me.PaymentUniqueID.ToString("0"))
      buffer.Append("&refundcomments=" & EncodeQueryValue(Me.RefundComments))
    End If
    Return buffer.ToString
  End Function

  ''' <summary>
  ''' Nothing becomes an empty value; other text is percent-encoded, so "MARY ANN" becomes
  ''' MARY%20ANN.
  ''' </summary>
  Private Shared Function EncodeQueryValue(ByVal psValue As String) As String
    If psValue Is Nothing Then
      Return ""
    End If
    Return Uri.EscapeDataString(psValue)
  End Function
  ''' <summary>
  ''' Translate a mode into a code to send to the payment server
  ''' </summary>
  ''' <param name="pMode">the mode to translate</param>
  ''' <returns>a mode code</returns>
  ''' <remarks>These are laid out from the openpay api manual</remarks>
  Public Function GetModeCode(ByVal pMode As OpenPayModes) As String
    ' An enum value not listed below returns "", sending an empty mode.
    Dim lsCode As String = ""
    Select Case pMode
      Case OpenPayModes.AuthOnly
        lsCode = "A"
      Case OpenPayModes.AutoSettle
        lsCode = "AS"
      Case OpenPayModes.Refund
        lsCode = "REFUND"
      Case OpenPayModes.ReturnServiceFee
        lsCode = "CF"
      Case OpenPayModes.Settle
        lsCode = "S"
    End Select
    Return lsCode
  End Function

End Class
