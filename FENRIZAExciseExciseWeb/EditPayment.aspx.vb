' Lets employees view one payment, named by "paymentid", and reverse it as a void, an NSF mark or
' a TF mark. The payment is reloaded on every request so the reversal handler has it.
' ReversePayment voids the payment locally first. For credit and echeck payments under the
' ProcessEGov18 provider, with a void URL configured, it then gets a token and asks EGov to void
' the reference number. Errors or a confirmation are passed to Receipt.aspx through the
' "lblVoidingErrors" session value.
Option Compare Text
Option Strict On
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting

Partial Class EditPayment
    Inherits ExcisePage
    Dim _PaymentID As Integer = 0
    Dim _Payment As cPayment = Nothing
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If
        _PaymentID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("paymentid"))
        If _PaymentID <> 0 Then
            ' Both branches load the payment, so _Payment is populated before ReversePayment runs
            ' on postback.
            If Not IsPostBack Then
                PopulatePaymentData()
            Else
                PopulatePaymentData()
            End If
        End If
        FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(btnMarkAsNSF, "Are you sure you want to mark this payment as having insufficient funds?")
        FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(btnVoid, "Are you sure you want to void this payment?")
        ' Amendment payments keep their buttons visible but disabled, so none of the three
        ' reversal buttons can be clicked.
        If _Payment IsNot Nothing AndAlso _Payment.PaymentType = "AMEND" Then
            btnVoid.Text = "Cannot Void Amendments"
            btnVoid.Enabled = False
            btnMarkAsNSF.Enabled = False
        End If
    End Sub

    Private Sub PopulatePaymentData()
        Dim tDL = ExciseWebGlobal.GetDataLayer
        _Payment = tDL.CF.NewcPayment
        _Payment.Load(_PaymentID)
        ' The NSF and TF buttons appear only for valid payments whose type class allows NSF. Void
        ' appears for any valid payment.
        btnMarkAsNSF.Visible = _Payment.IsValid AndAlso _Payment.PaymentTypeClass.NSFEligible
        btnMarkAsTF.Visible = btnMarkAsNSF.Visible
        btnVoid.Visible = _Payment.IsValid
        wcePaymentAmount.ValueDecimal = _Payment.PaymentAmount
        ' An invalid payment shows its status after the receipt number; for example, receipt
        ' "1001" with status X displays as "1001 **** X".
        hlReceiptNumber.Text = _Payment.ReceiptNumber + IIf(_Payment.IsValid, "", " **** " & _Payment.Status).ToString
        hlReceiptNumber.NavigateUrl = "receipt.aspx?id=" & _Payment.ID
        lblPaymentType.Text = _Payment.PaymentTypeDescription
        lblPaymentType.ToolTip = _Payment.PaymentType
        If _Payment.CashierID = 0 Then
            lblUserName.Text = "N/A"
        Else
            Dim tCashier = Globals.Users.Item(_Payment.CashierID)
            lblUserName.Text = tCashier.UserName
            lblUserName.ToolTip = "Login: " & tCashier.UserCode
        End If
        wteRefNumber.Text = _Payment.ReferenceNumber
        lblAccountDate.Text = _Payment.CashierDate.ToShortDateString
        lblCreateDate.Text = _Payment.CreateDate.ToString
        lblPostmarkDate.Text = _Payment.PostedDate.ToString

        PopulatePaymentAllocations()
    End Sub
    Public Sub PopulatePaymentAllocations()
        Dim tPaymentAllocations = _Payment.PaymentAllocations
        PayAllocationDisplay1.PaymentAllocationsClass = tPaymentAllocations
    End Sub


    ''' <summary>
    ''' Returns True only when an EGov void was attempted. It returns False with nothing appended
    ''' when the void URL is empty, the provider is not ProcessEGov18 (compared case-insensitively),
    ''' or the payment type is not credit or echeck. Failures of the attempt are reported through
    ''' sbErrors, not through the result.
    ''' </summary>
    Public Function SendReversalToPaymentProvider(ByVal sbErrors As StringBuilder, ByVal statusBefore As String, ByVal tPayment As cPayment) As Boolean
        Dim result As Boolean = False
        If Settings.PaymentWebserviceURLForVoids = String.Empty Then Return result
        If Settings.ECheckPaymentProvider.ToLower <> "ProcessEGov18".ToLower Then Return result

        Select Case tPayment.PaymentType.ToLower.Trim
            Case "credit", "echeck"
                ' handle
            Case Else
                Return result
        End Select
        Try
            If Settings.ECheckPaymentProvider.ToLower = "ProcessEGov18".ToLower Then
                ' The result is set before the call, so even if the call throws, True is returned
                ' along with the appended exception message.
                result = True
                ConductSendReversalToPaymentProviderForEGov(sbErrors, statusBefore, tPayment)
            Else
                sbErrors.AppendLine(String.Format("SendReversalToPaymentProvider() not implemented for {0}", Settings.ECheckPaymentProvider))
            End If
        Catch ex As Exception
            sbErrors.AppendLine(String.Format("SendReversalToPaymentProvider() {0}", ex.Message))
        End Try
        Return result
    End Function
    ''' <summary>
    ''' Trims the value and drops everything up to and including the first slash; for example,
    ''' "A/B/C" becomes "B/C", and text with no slash is returned trimmed.
    ''' </summary>
    Public Function RemoveTextUpToSlash(ByVal ref As String) As String
        ref = ref.NullSafeTrim
        Dim iPos As Integer = ref.IndexOf("/")
        If iPos <> -1 Then ref = ref.Substring(iPos + 1)
        Return ref
    End Function
    Public Sub ConductSendReversalToPaymentProviderForEGov(ByVal sbErrors As StringBuilder, ByVal statusBefore As String, ByVal tPayment As cPayment)
        Dim tDL = ExciseWebGlobal.GetDataLayer
        Dim mEGovWebServiceUrl As String = Settings.PaymentWebserviceURL
        Dim mEGovSourceKey As String = Settings.SourceKey
        Dim mEGovPIN As String = Settings.PIN

        Dim tPaymentProviders As New FENRIZA.Excise.Remoting.PaymentProviders(tDL.Globals, tDL.GetCurrentUserClass)
        Dim sToken As String = tPaymentProviders.GetTokenEGov18(mEGovWebServiceUrl, mEGovSourceKey, mEGovPIN, sbErrors)
        ' The void is sent only if getting the token appended no errors; the caller passes in a
        ' new, empty builder.
        If sbErrors.Length = 0 Then
            Dim eGovRefNum As String = RemoveTextUpToSlash(tPayment.ReferenceNumber)
            ' Repeated stripping keeps only the text after the last slash, so "A/B/C" ends as "C".
            Do While eGovRefNum.Contains("/")
                eGovRefNum = RemoveTextUpToSlash(eGovRefNum)
            Loop

            tPaymentProviders.ProcessEGov18Void(sToken, eGovRefNum, sbErrors)
        End If

    End Sub
    Protected Sub ReversePayment(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMarkAsNSF.Click, btnMarkAsTF.Click, btnVoid.Click
        Dim sbErrors As New System.Text.StringBuilder
        Dim asNSF As Boolean = False
        Dim asTF As Boolean = False
        ' The clicked button's ID picks the reversal kind; btnVoid leaves both flags False, which
        ' gives a plain void.
        If CType(sender, Button).ID = "btnMarkAsNSF" Then
            asNSF = True
        ElseIf CType(sender, Button).ID = "btnMarkAsTF" Then
            asTF = True
        End If
        ' The status is captured before MakeVoidPayment runs and passed on to the provider step.
        Dim statusBefore As String = _Payment.Status
        _Payment.MakeVoidPayment(asNSF, asTF)
        Dim estatus As Boolean = SendReversalToPaymentProvider(sbErrors, statusBefore, _Payment)

        ' Errors take precedence; the EGov info message is set only when a void was attempted with
        ' no errors.
        If sbErrors.Length > 0 Then
            Session("lblVoidingErrors") = sbErrors.ToString
        ElseIf estatus Then
            Session("lblVoidingErrors") = "Info: Void has been submitted to EGov."
        End If
        ' Passing False keeps the request running instead of ending it with a thread abort.
        Response.Redirect(String.Format("Receipt.aspx?id={0}", _PaymentID), False)
    End Sub
End Class
