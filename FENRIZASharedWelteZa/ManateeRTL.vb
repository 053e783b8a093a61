Imports FENRIZA.Shared.WelteZa.tax.tc.inet.stage.ws2.ws
Imports FENRIZA.Shared.WelteZa.tax.tc.inet.stage.ws2
Imports FENRIZALib.Conversion

''' <summary>
''' Class to connect to the (new) comptroller e-check system, which
''' allows direct deduction from checking accounts.
''' </summary>
''' <remarks></remarks>
Public Class ManateeRTL
  Private _sUrl As String = "http://payments.stage.example:8030/ws/paymentservice.ws/ws.asmx"
  Private _sFriendlyError As String = ""
  Private _sDetailError As String = ""
  Private _sLogOnlyError As String = ""
  Private _ErrorException As Exception = Nothing
  Private _IssueNumber As String = ""
  Private _AppID As String = "EXCISE"


  ''' <summary>
  ''' Give a New Issue number for the most recent
  ''' attempted charge
  ''' </summary>
  ''' <returns>A string issue number</returns>
  ''' <remarks>Useful as a reference number for back office applications.</remarks>
  Public ReadOnly Property IssueNumber() As String
    Get
      Return _IssueNumber
    End Get
  End Property

  '''' <summary>
  '''' Get The Detailed Return Message
  '''' </summary>
  '''' <value></value>
  '''' <returns> the detailed return message </returns>
  '''' <remarks>this is for the log file</remarks>
  Public ReadOnly Property LogOnlyError As String
    Get
      Return _sLogOnlyError
    End Get
  End Property
  ''' <summary>
  ''' Get/Set an AppID (application ID in IPM)
  ''' </summary>
  ''' <value>String containing AppID</value>
  ''' <returns>String containing AppID</returns>
  ''' <remarks></remarks>
  Public Property AppID() As String
    Get
      Return _AppID
    End Get
    Set(ByVal value As String)
      _AppID = value
    End Set
  End Property

  ''' <summary>
  ''' Get a user friendly error message.
  ''' </summary>
  ''' <value></value>
  ''' <returns>a string</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property FriendlyError() As String
    Get
      Return _sFriendlyError
    End Get
  End Property
  ''' <summary>
  ''' Get a detailed error message.  Use this for
  ''' administrator notification and logging of errors
  ''' </summary>
  ''' <value></value>
  ''' <returns>a string containing full error information</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property DetailError() As String
    Get
      Return _sDetailError
    End Get
  End Property

  ''' <summary>
  ''' Get the actual exception
  ''' </summary>
  ''' <value></value>
  ''' <returns>retrieves the exception thrown.  
  ''' Will be set to nothing at the beginning of each call.</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property ErrorException() As Exception
    Get
      Return _ErrorException
    End Get
  End Property

  ''' <summary>
  ''' Set the Webservice URL (Overriding tag)
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property WSUrl() As String
    Get
      Return _sUrl
    End Get
    Set(ByVal Value As String)
      _sUrl = Value
    End Set
  End Property

  ''' <summary>
  ''' Validate a routing number against the service.
  ''' </summary>
  ''' <param name="psRoutingNumber">The routing number</param>
  ''' <returns>Boolean. True if valid.</returns>
  ''' <remarks>This delegates to the webservice for validation.</remarks>
  Public Function ValidateRoutingNumber(ByVal psRoutingNumber As String) As Boolean
    ' Set up a connection to the web service
    Dim loPayService As New ws
    loPayService.Url = WSUrl

    ' Do a test on connection to the web service 
    Try
      Return CBoolFromObj(loPayService.ValidateRoutingNumber(psRoutingNumber).isValid)
    Catch ex As Exception
      _ErrorException = ex
      _sFriendlyError = "Could not communicate with the payment gateway."
      _sDetailError = ex.Message & " on connection to " & WSUrl & " for Routing Number Validation"
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Charge an e-check
  ''' </summary>
  ''' <param name="psRoutingNumber">routing number</param>
  ''' <param name="psAccountNumber">account number</param>
  ''' <param name="psCheckNumber">check number</param>
  ''' <param name="pdAmount">amount to charge</param>
  ''' <param name="psAccountName">Account Name</param>
  ''' <param name="psPaymentComment">Payment Comment</param>
  ''' <returns>boolean</returns>
  ''' <remarks></remarks>
  Public Function ChargeECheck(ByVal psRoutingNumber As String, _
                               ByVal psAccountNumber As String, _
                               ByVal psCheckNumber As String, _
                               ByVal pdAmount As Decimal, _
                               ByVal psAccountName As String, _
                               ByVal psPaymentComment As String) As Boolean
    ' Clear Return Errors.  Calling function should check friendly error/detail error
    ' and _ErrorException to determine if there was an error
    _ErrorException = Nothing
    _sFriendlyError = ""
    _sDetailError = ""

    If pdAmount < 0 Then
      _sFriendlyError = "Cannot charge negative amount"
      _sDetailError = "User attempted to charge a negative amount to ECheck " & pdAmount
      _sLogOnlyError = " Params( AppID:" & AppID & " AccountName: " & psAccountName & " IssueNumber: " & _IssueNumber & " Routing:" & psRoutingNumber & " ACCT(HIDDEN) Checknumber:" & psCheckNumber & " Amount: " & pdAmount.ToString & " Comment: " & psPaymentComment
      Return False
    End If

    If Not ValidateRoutingNumber(psRoutingNumber) Then
      If _ErrorException Is Nothing Then
        _sDetailError = psRoutingNumber & " was not found to be a valid routing number. (RTL)"
        _sFriendlyError = "Invalid Routing Number, please check your check routing number."
      End If
      _sLogOnlyError = " Params( AppID:" & AppID & " AccountName: " & psAccountName & " IssueNumber: " & _IssueNumber & " Routing:" & psRoutingNumber & " ACCT(HIDDEN) Checknumber:" & psCheckNumber & " Amount: " & pdAmount.ToString & " Comment: " & psPaymentComment
      Return False
    End If

    Dim loPayService As New ws
    loPayService.Url = WSUrl
    Dim loStatus As ecData = Nothing
    Try
      _IssueNumber = loPayService.IssueNumber(AppID, "SEQ")
      loStatus = loPayService.SubmitCheck(_AppID, _
                    psAccountName, _
                    _IssueNumber, _
                    psRoutingNumber, _
                    psAccountNumber, _
                    psCheckNumber, _
                    pdAmount, _
                    psPaymentComment)
    Catch ex As Exception
      _ErrorException = ex
      _sFriendlyError = "Could not communicate with the payment gateway."
      _sDetailError = ex.Message & " on connection to " & WSUrl & " for ECheck Charge."
      _sLogOnlyError = " Params( AppID:" & AppID & " AccountName: " & psAccountName & " IssueNumber: " & _IssueNumber & " Routing:" & psRoutingNumber & " ACCT(HIDDEN) Checknumber:" & psCheckNumber & " Amount: " & pdAmount.ToString & " Comment: " & psPaymentComment
    End Try

    If Not loStatus Is Nothing AndAlso Not CBoolFromObj(loStatus.isValid) Then
      _sFriendlyError = loStatus.ErrorMessage
      _sDetailError = loStatus.ErrorMessage
      _sLogOnlyError = " Params( AppID:" & AppID & " AccountName: " & psAccountName & " IssueNumber: " & _IssueNumber & " Routing:" & psRoutingNumber & " ACCT(HIDDEN) Checknumber:" & psCheckNumber & " Amount: " & pdAmount.ToString & " Comment: " & psPaymentComment
      Return CBoolFromObj(loStatus.isValid)
    ElseIf Not loStatus Is Nothing AndAlso CBoolFromObj(loStatus.isValid) Then
      Return True
    Else
      Return False
    End If

  End Function

End Class
