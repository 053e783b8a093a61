Imports FENRIZA.Utility
Imports FENRIZA.Excise.Remoting

Public Class PayPalLikeWaitScreen
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Copies query-string values into labels, HTML-encoded, trimmed and upper-cased. On first
    ''' load, with a positive total and the Bill2Pay API active, it records the status, checks for
    ''' an existing payment step, and builds the token address only when no step is found.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim excisePp As ExciseDataLayer = Nothing
        excisePp = ExciseWebGlobal.GetDataLayer()

        ' > Purpose: Process Start Page
        ' =========================================================================================================
        idlblUserId.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("userid"), "").Trim().ToUpper())
        idlblAccountId.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("accountid"), "").Trim().ToUpper())

        idlblPaymentAmounts.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("amountPerReturn"), "").Trim().ToUpper())
        idlblTotalAmount.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("totalAmount"), "").Trim().ToUpper())
        idlblReturnIdsToBePaid.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("returnids"), "").Trim().ToUpper())

        ' =========================================================================================================
        '> Purpose : this is when customer get to this page for the first time
        If (Not Me.IsPostBack) Then

            Dim lTotalAmt As Decimal = Nothing
            ' Strips dollar signs and commas so that a value such as "$1,250.00" becomes "1250.00"
            ' before parsing.
            Dim lStr As String = idlblTotalAmount.Text.Replace("$", "").Replace(",", "")

            ' If parsing fails, lTotalAmt stays zero, so the whole payment block below is skipped.
            Decimal.TryParse(lStr, lTotalAmt)
            ' The ids passed on below are the encoded, upper-cased label text, not the raw query
            ' values.
            Dim lBillToPayUserId As String = idlblAccountId.Text
            Dim lBillToPayHash As String = idlblReturnIdsToBePaid.Text

            ' > Purpose : Bill2Pay
            Dim lAdminEndpoint As String = String.Empty
            Dim lApiKey As String = String.Empty
            Dim lCustomerEndpoint As String = String.Empty
            Dim lMerchantLogin As String = String.Empty

            If (lTotalAmt > 0) Then

                If (PaymentProviders.Bill2PayPpApiIsActive(excisePp.Settings) = True) Then

                    ' The four locals are passed here to be filled; of them, only
                    ' lCustomerEndpoint is read later in this method.
                    PaymentProviders.Bill2PayPpApiSettings(ExciseWebGlobal.GetDataLayer().Settings,
                                                           lAdminEndpoint, lApiKey, lCustomerEndpoint, lMerchantLogin)

                    Dim pp As New PaymentProviders(excisePp.Globals, excisePp.GetCurrentUserClass)
                    pp.sConnectionString = excisePp.GetConnection()
                    ' This runs before verification and uses the same account and return ids that
                    ' verification is given.
                    pp.Bill2PayPpApiManagetblBill2PayPPApiStatus(
                            idlblAccountId.Text, idlblReturnIdsToBePaid.Text, idlblPaymentAmounts.Text)

                    Dim lMessage As String = Nothing
                    ' An empty or whitespace step id is taken to mean no payment step exists yet.
                    ' lMessage is passed in but is not read afterwards here.
                    Dim lStepId As String = PaymentProviders.Bill2PayPpApiVerifyPayment(excisePp.Settings,
                                                                                idlblAccountId.Text,
                                                                                idlblReturnIdsToBePaid.Text, lMessage)

                    If (String.IsNullOrWhiteSpace(lStepId)) Then
                        ' The token is requested with the parsed total rather than the display
                        ' text, so "$1,250.00" is passed as 1250.00.
                        Dim lHmacToken As String =
                            pp.Bill2PayPpApiGetPaymentToken(idlblAccountId.Text, idlblReturnIdsToBePaid.Text, lTotalAmt.ToString())
                        ' The address is the customer endpoint with the token appended directly,
                        ' with no separator added.
                        idTxtTokenAddress.Text = $"{lCustomerEndpoint}{lHmacToken}"
                    End If
                End If
            End If

        End If


    End Sub
End Class
