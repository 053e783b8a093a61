' Runs a cashier screen where a user builds a list of items owed and a list of payments (cash,
' check or credit card), then posts them together. Both lists live in Session between postbacks.
' The Add, Change, Remove and Update handlers edit the entry marked Selected, then call
' SaveAndRefreshCashierItems or SaveAndRefreshCashierPayments to store the list and redraw the
' editors. On submit, Verify checks the stored lists and user rights, PostPayment checks totals,
' and ProcessPayments creates a return per item, charges credit cards first, writes payment and
' allocation records, and books any cash change. On failure HandlePaymentError deletes what was
' written; on success the lists are cleared and the browser goes to the receipt page, and Option
' Compare Text makes this file's = and <> string comparisons case-insensitive.
Option Compare Text

Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports Infragistics.WebUI.WebDataInput

''' <summary>
''' Page state is split in two. The Session lists hold every item and payment, while the form
''' controls show only the selected entry of each list. Handlers must copy between them through the
''' Update handlers and the SaveAndRefresh methods.
''' </summary>
Public Class AcctDirectPaymentBTR
    Inherits ExcisePage

    ''' <summary>
    ''' Shared error display. Verify, VerifyItemType, VerifyPaymentType, PostPayment and the payment
    ''' steps all write lblErrorText and toggle this panel, so the last writer's message is the one
    ''' the user sees.
    ''' </summary>
    Protected WithEvents pnlErrorText As Panel
    Protected WithEvents lblErrorText As Label
    Protected WithEvents ItemTypeListRepeater As Repeater
    Protected WithEvents AddItemType As Button
    Protected WithEvents RemoveItemType As Button
    ''' <summary>
    ''' Holds the 1-based Index of the selected item, written by SaveAndRefreshCashierItems.
    ''' </summary>
    Protected WithEvents ItemTypeIndex As HiddenField
    Protected WithEvents cbItemType As DropDownList
    Protected WithEvents txtAccountNumber As TextBox
    Protected WithEvents txtReceiptComment As TextBox
    Protected WithEvents txtAmountDue As WebCurrencyEdit
    Protected WithEvents UpdateItemType As Button
    Protected WithEvents cbLocation As DropDownList
    ''' <summary>
    ''' Paid By name; Verify requires it and CreateReturn stores it on every return.
    ''' </summary>
    Protected WithEvents txtPaid As TextBox
    Protected WithEvents txtTotalAmountDue As WebCurrencyEdit
    Protected WithEvents PaymentTypesListRepeater As Repeater
    Protected WithEvents AddPaymentType As Button
    Protected WithEvents RemovePaymentType As Button
    Protected WithEvents rdoPaymentTypeCash As RadioButton
    Protected WithEvents rdoPaymentTypeCheck As RadioButton
    Protected WithEvents rdoPaymentTypeCredit As RadioButton
    Protected WithEvents txtAmountReceived As WebCurrencyEdit
    Protected WithEvents amountReceivedRequired As RequiredFieldValidator
    Protected WithEvents checkpayment As HtmlGenericControl
    Protected WithEvents txtCheckNumber As TextBox
    Protected WithEvents checkRequired As RequiredFieldValidator
    Protected WithEvents creditpayment As HtmlGenericControl
    Protected WithEvents rdoCreditTypePinPad As RadioButton
    Protected WithEvents rdoCreditTypeCredit As RadioButton
    Protected WithEvents pinPadSelect As HtmlGenericControl
    Protected WithEvents cbPinPad As DropDownList
    Protected WithEvents rdoCreditDebitCredit As RadioButton
    Protected WithEvents rdoCreditDebitDebit As RadioButton
    Protected WithEvents txtName As TextBox
    Protected WithEvents nameRequired As RequiredFieldValidator
    Protected WithEvents creditCardNumberSelect As HtmlGenericControl
    Protected WithEvents txtCreditCardNumber As TextBox
    Protected WithEvents creditCardFormat As RegularExpressionValidator
    Protected WithEvents creditCardRequired As RequiredFieldValidator
    Protected WithEvents creditCvvSelect As HtmlGenericControl
    Protected WithEvents txtCVV As TextBox
    Protected WithEvents cvvFormat As RegularExpressionValidator
    Protected WithEvents cvvRequired As RequiredFieldValidator
    Protected WithEvents creditExpirationSelect As HtmlGenericControl
    Protected WithEvents txtExpiration As TextBox
    Protected WithEvents expirationFormat As RegularExpressionValidator
    Protected WithEvents expirationRequired As RequiredFieldValidator
    Protected WithEvents txtBusinessName As TextBox
    Protected WithEvents txtEmail As TextBox
    Protected WithEvents txtPhone As TextBox
    Protected WithEvents phoneValidator As RegularExpressionValidator
    Protected WithEvents txtAddress As TextBox
    Protected WithEvents addressRequired As RequiredFieldValidator
    Protected WithEvents txtCity As TextBox
    Protected WithEvents cityRequired As RequiredFieldValidator
    Protected WithEvents txtState As TextBox
    Protected WithEvents stateValidator As RegularExpressionValidator
    Protected WithEvents stateRequired As RequiredFieldValidator
    Protected WithEvents txtZip As TextBox
    Protected WithEvents zipCodeValidator As RegularExpressionValidator
    Protected WithEvents zipRequired As RequiredFieldValidator
    Protected WithEvents UpdatePaymentType As Button
    Protected WithEvents txtTotalAmountReceived As WebCurrencyEdit
    ''' <summary>
    ''' Shows change owed; UpdateAmountToReturn sets it only when payments cover the items.
    ''' </summary>
    Protected WithEvents txtAmountToReturn As WebCurrencyEdit
    ''' <summary>
    ''' Page_Load sets this button to be disabled on click with a "Processing..." caption.
    ''' </summary>
    Protected WithEvents btnSubmit As Button

    ''' <summary>
    ''' The item entry currently loaded into the item editor. Page_Load re-finds it on each request
    ''' as the entry with Selected = True, so the list must hold a selected entry, and the handlers
    ''' keep it to one.
    ''' </summary>
    Protected _SelectedItemType As CashierItemType

    ''' <summary>
    ''' Payment counterpart of _SelectedItemType, re-found the same way from the Selected flag.
    ''' </summary>
    Protected _SelectedPaymentType As CashierPaymentType

    ''' <summary>
    ''' Caption written back to btnSubmit after PostPayment returns.
    ''' </summary>
    Const cSubmitPayment As String = "Submit Payment"

    ''' <summary>
    ''' Loaded from Session in Page_Load and written back by the SaveAndRefresh methods; every
    ''' handler and the submit path work on these lists.
    ''' </summary>
    Private _CashierItemTypes As List(Of CashierItemType)
    Private _CashierPaymentTypes As List(Of CashierPaymentType)


    ''' <summary>
    ''' Every item-type account, loaded fresh on each request by GetItemTypes. It seeds the first
    ''' item and supplies the group-filtered choices for the others.
    ''' </summary>
    Private _ItemTypes As List(Of ItemType)

    ''' <summary>
    ''' Collects every submit-time error in one pass and shows them joined by &lt;br/&gt;.
    ''' btnSubmit_Click treats an empty lblErrorText afterwards as success. It checks the stored
    ''' lists rather than the form, so editor changes not yet applied with an Update button are not
    ''' checked here.
    ''' </summary>
    Protected Sub Verify()
        'clear any previously assigned error text...
        Session("lblErrorText") = Nothing

        Dim errors As New List(Of String)

        VerifyAllItemTypes(errors)

        VerifyAllPaymentTypes(errors)

        ' The rights check runs only for employees, so a non-employee gets one message, not two.
        If Not Me.IsEmployee Then
            errors.Add("User must be an employee.")
        ElseIf Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddReturnImages") Then
            errors.Add("User does not have the right to AddReturnImages")
        End If


        If String.IsNullOrWhiteSpace(Me.txtPaid.Text) Then
            errors.Add("Paid By is required.")
        End If


        Me.lblErrorText.Text = String.Join("<br/>", errors)
        Me.pnlErrorText.Visible = errors.Count > 0
    End Sub

    ''' <summary>
    ''' Restores the two lists from Session and creates a one-entry default for either when missing
    ''' or empty. It fills the location list once per fresh page and binds everything on first load.
    ''' On postbacks it only recomputes change before the click handler runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Rebuilt on every request, including postbacks, because it is not kept in Session.
        _ItemTypes = GetItemTypes()

        _CashierItemTypes = TryCast(Session("CashierItemTypes"), List(Of CashierItemType))
        _CashierPaymentTypes = TryCast(Session("CashierPaymentTypes"), List(Of CashierPaymentType))

        ' Cuts down repeated clicks on the client side; btnSubmit_Click also guards with a Session
        ' flag.
        [Shared].Web.WebUtils.DisableButtonOnClick(btnSubmit, "Processing...", "")

        ' Runs only while the dropdown has no items, so on postbacks where view state restored the
        ' list the user's choice is kept.
        If Me.cbLocation.Items.Count = 0 Then
            Dim cashierLocations As List(Of Remoting.cLookup) = (From x As Remoting.cLookup In Globals.Lookups
                                                                 Where String.Equals(x.ProgramGroup, "cashierlocation", StringComparison.CurrentCultureIgnoreCase)).ToList

            'Setup Location Select Boxes
            cbLocation.DataSource = cashierLocations
            cbLocation.DataTextField = "Description"
            cbLocation.DataValueField = "Description"
            cbLocation.DataBind()

            ' A saved cookie selects the location only if it matches a listed value. The Session
            ' value checked next overrides it and is assigned without that check.
            If (Request.Cookies("LocationSelection") IsNot Nothing) Then
                Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies("LocationSelection")
                If cbLocation.Items.FindByValue(cookie.Value) IsNot Nothing Then
                    cbLocation.SelectedValue = cookie.Value
                End If
            End If

            If Session("LocationSelection") IsNot Nothing Then
                cbLocation.SelectedValue = Convert.ToString(Session("LocationSelection"))
            End If
        End If

        ' Shows a message left in Session by a previous request; on a first load it is wiped again
        ' just below.
        If Session("lblErrorText") IsNot Nothing Then
            lblErrorText.Text = Session("lblErrorText").ToString()
        End If

        If Not IsPostBack Then
            lblErrorText.Text = String.Empty
            pnlErrorText.Visible = False
        End If


        ' Seeds one selected item using the first item type. If GetItemTypes returned nothing,
        ' First throws and the catch falls back to a bare CashierItemType with default values.
        If _CashierItemTypes Is Nothing OrElse _CashierItemTypes.Count = 0 Then
            Try
                _CashierItemTypes = New List(Of CashierItemType) From {
                    New CashierItemType With {
                         .Index = 1 _
                        , .ItemTypes = _ItemTypes _
                        , .ItemType = _ItemTypes.First.AccountID _
                        , .Selected = True
                    }
                }
            Catch ex As Exception
                _CashierItemTypes = New List(Of CashierItemType)
                _CashierItemTypes.Add(New CashierItemType)
            End Try
            Me._SelectedItemType = _CashierItemTypes.Item(0)
            Session("CashierItemTypes") = _CashierItemTypes
        Else
            ' First throws if no entry is Selected, so every handler that unselects entries must
            ' select another.
            _SelectedItemType = _CashierItemTypes.First(Function(x As CashierItemType) x.Selected)
        End If

        ' Payments need no lookup data, so the default is a single selected entry with
        ' CashierPaymentType defaults.
        If _CashierPaymentTypes Is Nothing OrElse _CashierPaymentTypes.Count = 0 Then
            _CashierPaymentTypes = New List(Of CashierPaymentType) From {
                New CashierPaymentType With {
                     .Index = 1 _
                    , .Selected = True
                }
            }
            Me._SelectedPaymentType = _CashierPaymentTypes.Item(0)
            Session("CashierPaymentTypes") = _CashierPaymentTypes
        Else
            _SelectedPaymentType = _CashierPaymentTypes.First(Function(x As CashierPaymentType) x.Selected)
        End If

        ' First load binds both editors from the lists. A postback leaves the controls to view
        ' state and only refreshes the change amount, because the click handler that follows
        ' rebinds what it changes.
        If Me.IsPostBack = False Then
            SaveAndRefreshCashierItems()
            SaveAndRefreshCashierPayments()
        Else
            UpdateAmountToReturn()
        End If

        ' Runs on every request so the cash, check and credit panels match the radio buttons after
        ' any postback.
        UpdatePaymentInfo()
    End Sub


    ''' <summary>
    ''' Shows only the panel for the chosen payment type. Inside the credit panel it shows either
    ''' the pin pad picker or the typed card fields.
    ''' </summary>
    Private Sub UpdatePaymentInfo()

        If Me.rdoPaymentTypeCredit.Checked Then
            ' Pin pads load only when credit is chosen and the list is still empty. The stored
            ' value is the lookup Code, and the last pad used, saved in Session by PostPayment, is
            ' preselected.
            If Me.cbPinPad.Items.Count = 0 Then
                Dim pinPads As List(Of Remoting.cLookup) = (From x As Remoting.cLookup In Globals.Lookups
                                                            Where String.Equals(x.ProgramGroup, "pinpad", StringComparison.CurrentCultureIgnoreCase)).ToList

                Me.cbPinPad.DataSource = pinPads
                Me.cbPinPad.DataTextField = "Description"
                Me.cbPinPad.DataValueField = "Code"
                Me.cbPinPad.DataBind()

                If Not String.IsNullOrWhiteSpace(Convert.ToString(Session("PinPadSelection"))) Then
                    Me.cbPinPad.SelectedValue = Convert.ToString(Session("PinPadSelection"))
                End If
            End If

            'Setup Credit Card Information
            Me.pinPadSelect.Visible = Me.rdoCreditTypePinPad.Checked
            Me.creditCardNumberSelect.Visible = Me.rdoCreditTypeCredit.Checked
            Me.creditCvvSelect.Visible = Me.rdoCreditTypeCredit.Checked
            Me.creditExpirationSelect.Visible = Me.rdoCreditTypeCredit.Checked


        End If

        If Me.rdoPaymentTypeCheck.Checked Then
            Me.checkpayment.Visible = True
        Else
            Me.checkpayment.Visible = False
        End If

        If Me.rdoPaymentTypeCredit.Checked Then
            Me.creditpayment.Visible = True
        Else
            Me.creditpayment.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Change owed is total received minus total due across all entries. Example: payments of 100
    ''' and 20 against items totalling 90 give 30. When payments fall short the result is negative,
    ''' and the method leaves the field and the error panel as they were.
    ''' </summary>
    Private Sub UpdateAmountToReturn()

        Dim receivedPayments As Decimal = _CashierPaymentTypes.Sum(Function(x As CashierPaymentType)
                                                                       Return x.AmountOfCash
                                                                   End Function)

        Dim dueItems As Decimal = _CashierItemTypes.Sum(Function(ByVal x As CashierItemType) x.AmountDue
                                                       )

        Dim dueValue As Decimal = receivedPayments - dueItems

        If dueValue >= 0D Then
            Me.txtAmountToReturn.ValueDecimal = dueValue
            ' Hides the error panel once payments cover the total.
            Me.pnlErrorText.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Loads every item-type account and projects each to an ItemType, using the account
    ''' Description as Group. AddItemType_Click and UpdateItemType_Click filter the choices by that
    ''' Group.
    ''' </summary>
    Private Shared Function GetItemTypes() As List(Of ItemType)
        Dim accs As Remoting.cAccounts = ExciseWebGlobal.GetDataLayer().CF.NewcAccounts()
        accs.LoadItemTypeAccounts()

        Return (From a In accs Select New ItemType With {
            .Name = a.Name,
            .AccountID = a.AccountID,
            .Group = a.Description
        }).ToList

    End Function

    ''' <summary>
    ''' Guards against overlapping submits in one session. The previous flag is read before it is
    ''' set, so a second click while one is running exits at once, and only the running request
    ''' clears the flag in Finally.
    ''' </summary>
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        Dim SubmitInProgress As Object = Session("SubmitInProgress")
        Session("SubmitInProgress") = True
        If (Not IsNothing(SubmitInProgress)) Then
            Exit Sub
        End If
        Try
            Verify()

            ' Verify leaves the label empty only when it found no errors.
            If String.IsNullOrWhiteSpace(lblErrorText.Text) Then
                PostPayment()
                btnSubmit.Text = cSubmitPayment
            End If
        Catch ex As Exception
            ' Exceptions are logged and not rethrown; the page re-renders with whatever the label
            ' holds.
            ExciseWebGlobal.LogException(ex, "AcctDirectPaymentBTR SubmitInProgress", TraceEventType.Error)
        Finally
            Session("SubmitInProgress") = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Saves the pin pad and location choices, then checks that payments cover the items and runs
    ''' ProcessPayments. On success it clears the lists and redirects to the receipt for all created
    ''' payment IDs. Any failure in processing goes to HandlePaymentError, which undoes the written
    ''' records.
    ''' </summary>
    Protected Sub PostPayment()

        ' Kept in Session, and the location also in a cookie, so Page_Load and UpdatePaymentInfo
        ' can preselect them next time.
        Session("PinPadSelection") = Me.cbPinPad.SelectedValue
        Session("LocationSelection") = Me.cbLocation.SelectedValue
        Me.CreateCookies("LocationSelection", Me.cbLocation.SelectedValue)

        Dim totalPayments As Decimal = _CashierPaymentTypes.Sum(Function(x As CashierPaymentType)
                                                                    Return x.AmountOfCash
                                                                End Function)

        Dim totalItems As Decimal = _CashierItemTypes.Sum(Function(ByVal x As CashierItemType) x.AmountDue)

        ' Underpayment is never allowed.
        If (totalPayments < totalItems) Then
            Me.lblErrorText.Text = "Amount Received must be equal to or greater than Amount Due"
            Me.pnlErrorText.Visible = True
            Exit Sub
        End If

        ' Without a cash entry there is no way to give change, so non-cash payments must match the
        ' total exactly. Example: with 80 due, a single card payment of 100 is rejected here,
        ' while a card of 60 plus cash of 40 or more passes.
        If _CashierPaymentTypes.Any(Function(x As CashierPaymentType) x.PaymentTypeHowToMake = PaymentTypeHowToMake.CASH) = False AndAlso _CashierPaymentTypes.Sum(Function(x As CashierPaymentType) x.AmountOfCash) <> _CashierItemTypes.Sum(Function(ByVal x As CashierItemType) x.AmountDue) Then
            Me.lblErrorText.Text = "Amount Received must be equal to Amount Due, unless a Cash payment is made"
            Me.pnlErrorText.Visible = True
            Exit Sub
        End If


        ' Filled by ProcessPayments through ByRef. After a failure, HandlePaymentError can then
        ' see the payments already saved, the entry that was in progress and the card charges that
        ' went through.
        Dim successPayments As New List(Of CashierPaymentType)
        Dim payments As New List(Of Remoting.cPayment)
        Dim cashPayment As CashierPaymentType = Nothing
        Try
            If Not ProcessPayments(payments, cashPayment, successPayments) Then
                'handle error
                HandlePaymentError(payments, cashPayment, successPayments)
                Exit Sub
            End If
        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "AcctDirectPaymentBTR SubmitInProgress", TraceEventType.Error)
            'handle error
            HandlePaymentError(payments, cashPayment, successPayments)
            Exit Sub
        End Try

        ' Clearing the lists makes the next visit start from a fresh default entry.
        Session("CashierItemTypes") = Nothing
        Session("CashierPaymentTypes") = Nothing

        ' Redirects with endResponse False, so the request finishes normally instead of raising
        ' ThreadAbortException inside the caller's Try. Example: payments 501 and 502 give
        ' id=501,502.
        Response.Redirect("~/Receipt.aspx?id=" & String.Join(",", payments.Select(Function(x As Remoting.cPayment) x.PaymentID)), False)

    End Sub

    ''' <summary>
    ''' Writes the cookie with a five-day expiry, reusing the request's cookie object when one
    ''' arrived. Either way it is added to the response so the browser refreshes it.
    ''' </summary>
    Private Sub CreateCookies(ByVal cookienName As String,
                              ByVal cookieValue As String)

        If Request.Cookies(cookienName) Is Nothing Then
            Dim objCookie As HttpCookie = New HttpCookie(cookienName)
            objCookie.Value = cookieValue
            objCookie.Expires = DateTime.Now.AddDays(5)
            Response.Cookies.Add(objCookie)
        Else
            Dim cookie As HttpCookie = HttpContext.Current.Request.Cookies(cookienName)
            cookie.Value = cookieValue
            cookie.Expires = DateTime.Now.AddDays(5)
            Response.Cookies.Add(cookie)
        End If
    End Sub

    ''' <summary>
    ''' Appends failure details to any message the failing step already set. It lists the
    ''' authorizations of card charges that succeeded so they can be reversed with the provider. It
    ''' then deletes the saved payments with their allocations, and the returns created for the
    ''' items.
    ''' </summary>
    Private Sub HandlePaymentError(ByVal payments As List(Of Remoting.cPayment), ByVal pendingPayment As CashierPaymentType, ByVal successPayments As List(Of CashierPaymentType))

        If Not String.IsNullOrWhiteSpace(lblErrorText.Text) Then
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= Environment.NewLine
        End If

        lblErrorText.Text &= "Error while processing payments."

        If pendingPayment IsNot Nothing Then
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= "Error while processing payment: " & pendingPayment.Description
        End If

        ' Only credit charges are listed, because cash and check entries involve no outside
        ' provider.
        If successPayments.Any(Function(x) x.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD) Then
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= "The following payments where made successfully to credit card provider:"
            lblErrorText.Text &= String.Join(Environment.NewLine, successPayments.Where(Function(x As CashierPaymentType) x.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD).Select(Function(x) x.Authorization))
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= Environment.NewLine
            lblErrorText.Text &= "Since not all payments were successful these payments will need to be reverse on the credit card provider side."
        End If

        pnlErrorText.Visible = True

        ' Each payment's allocations are deleted before the payment itself.
        For Each payment In payments
            For Each item In payment.PaymentAllocations
                item.Delete(False)
            Next
            payment.Delete(True)
        Next
        ' ProcessPayments reduced each AmountDue while allocating, but CouponTotalDue still holds
        ' the original amount from CreateReturn. Copying it back lets the user resubmit the same
        ' items, and clearing tReturn makes the next submit create new returns.
        For Each item In (From x As CashierItemType In Me._CashierItemTypes Where x.tReturn IsNot Nothing)
            item.AmountDue = item.tReturn.CouponTotalDue
            item.tReturn.Delete(True)
            item.tReturn = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Wraps ProcessPaymentConduct so any exception becomes a False result. On failure it writes
    ''' the error text and the raw provider reply to the payment log.
    ''' </summary>
    Private Function ProcessPayment(ByVal dl As Remoting.ExciseDataLayer,
                                      ByVal payment As CashierPaymentType,
                                      ByVal tAccount As Remoting.cAccount) As Boolean
        Dim ok As Boolean = False

        Dim errormessage As New System.Text.StringBuilder
        Dim paymentExpressResult As String = String.Empty

        Try
            ok = ProcessPaymentConduct(dl, payment, tAccount, paymentExpressResult)
        Catch ex As Exception
            errormessage.AppendLine("ProcessPayment()" & ex.Message)
        End Try

        If ok = False Then
            errormessage.AppendLine("paymentExpressResult:=" & paymentExpressResult)
            Remoting.cPaySimpleLog.PSStartLogGroup(dl.GetConnection())
            Remoting.cPaySimpleLog.PSException(errormessage.ToString())
        End If

        Return ok
    End Function

    ''' <summary>
    ''' Only credit card entries do outside work; cash and check fall through and return True. For a
    ''' credit entry it fills Authorization and ConvFee on the entry, which CreatePaymentDbEntries
    ''' later copies into the database record. Errors go to lblErrorText and return False.
    ''' </summary>
    Private Function ProcessPaymentConduct(ByVal dl As Remoting.ExciseDataLayer,
                                      ByVal payment As CashierPaymentType,
                                      ByVal tAccount As Remoting.cAccount, ByRef paymentExpressResult As String) As Boolean
        paymentExpressResult = String.Empty

        If (payment.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD) Then
            Dim ppass As New Remoting.PaymentProviders(dl.Globals, dl.GetCurrentUserClass)

            If payment.IsPinPad Then

                ' Pin pad charge: the card is read by the device, so only the amount, contact
                ' details, account labels, pad name and credit/debit flag are sent.
                Dim c As New Remoting.CreditCardInfo With {
                    .AmountDue = payment.AmountOfCash,
                    .Address = payment.Address,
                    .BusinessName = payment.BusinessName,
                    .City = payment.City,
                    .Email = payment.Email,
                    .Name = payment.Name,
                    .Phone = payment.Phone,
                    .State = payment.State,
                    .Zip = payment.Zip,
                    .PaymentChannel = Remoting.CreditCardPaymentChannel.INPERSON,
                    .PaymentLocation = Remoting.CreditCardPaymentLocation.WEB,
                    .PaymentCategory = tAccount.Description,
                    .PaymentItemType = tAccount.Name,
                    .PinPadName = payment.PinPad, .IsCredit = payment.IsCredit}


                Remoting.cPaySimpleLog.PSStartLogGroup(dl.GetConnection())
                paymentExpressResult = ppass.ProcessPAYMENTEXPRESSTransactionPOS(c)
                Remoting.cPaySimpleLog.PSStopLogGroup()

                ' The reply is pipe-separated. Field 0 is either the authorization or an "Error:"
                ' message, and field 1 is the convenience fee. Example: a reply "X|1.50" yields
                ' Authorization X and ConvFee 1.50.
                Dim parts() As String = paymentExpressResult.Split("|"c)
                If parts(0).StartsWith("Error:") Then
                    Me.lblErrorText.Text = parts(0)
                    Me.pnlErrorText.Visible = True
                    Return False
                End If

                payment.Authorization = parts(0)
                payment.ConvFee = Convert.ToDecimal(parts(1))
            Else
                ' Typed-card charge: card and contact details are set on the provider object
                ' before its charging method is invoked.
                With ppass
                    .UserPaymentMethod = Remoting.PaymentProviders.UserPaymentMethods.CREDIT
                    .CardNameOn = payment.Name
                    .CardNumber = payment.CreditCard
                    .CardCVV = payment.CVV
                    ' Expiration was checked to be 7 characters long. Characters 0-1 become the
                    ' month and characters 3-6 the year, skipping the separator at position 2.
                    .CardExpMonth = payment.Expiration.Substring(0, 2)
                    .CardExpYear = payment.Expiration.Substring(3, 4)
                    .Address = payment.Address
                    .City = payment.City
                    .State = payment.State
                    .Zip = payment.Zip
                    .Phone = payment.Phone
                    .Email = payment.Email
                    .ItemType = tAccount.Name
                    .Category = tAccount.Description
                    .Channel = "phone"
                    .IsDebit = Not payment.IsCredit
                End With

                ' The charging method is looked up at run time and invoked through reflection. A
                ' Nothing result means no method was found for Settings.CreditPaymentProvider.
                Dim MethodName As Reflection.MethodInfo = ppass.GetCreditCardMethod()
                If MethodName Is Nothing Then
                    Me.lblErrorText.Text = "Could not determine payment code provider for " & Settings.CreditPaymentProvider & " check settings table (CreditPaymentProvider)."
                    Me.pnlErrorText.Visible = True
                    ' Exit Function returns the Boolean default, False, so the caller treats this
                    ' as a failure.
                    Exit Function
                End If

                Dim Results() As String

                Try
                    ' Arguments are passed positionally, so their order must match the provider
                    ' method's signature.
                    Results = CType(MethodName.Invoke(ppass, New Object() {False, payment.AmountOfCash, "CREDITCARD", ""}), String())
                Catch ex As Exception
                    Remoting.cPaySimpleLog.PSException(ex.ToString)
                    Me.lblErrorText.Text = "Communication Error: " & ex.Message
                    Return False
                End Try

                If Results Is Nothing Then
                    Me.lblErrorText.Text = "Unknown Communication Error Occurred"
                    Me.pnlErrorText.Visible = True
                    Return False
                End If
                ' Result array: element 0 is a success flag and element 1 the error text. Elements
                ' 3 and 4 are combined into the authorization, and element 5 is the fee.
                If Convert.ToBoolean(Results(0)) = False Then
                    Me.lblErrorText.Text = "Error: " & Results(1)
                    Me.pnlErrorText.Visible = True
                    Return False
                End If

                payment.Authorization = "CC: *" & Results(3) & "/" & Results(4)
                payment.ConvFee = Convert.ToDecimal(Results(5))
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the whole transaction: a return per item, then each payment in turn with its charge,
    ''' record and allocations, then cash change, then a snapshot of each return. It returns False
    ''' at the first failed charge, leaving the records written so far in the ByRef lists for
    ''' HandlePaymentError.
    ''' </summary>
    Private Function ProcessPayments(ByRef payments As List(Of Remoting.cPayment),
                                 ByRef pendingPayment As CashierPaymentType,
                           ByRef successPayments As List(Of CashierPaymentType)) As Boolean

        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Every card charge is labelled with the first item's account, whatever items follow.
        Dim tAccount As Remoting.cAccount = dl.LoadAccountByAccountID(_CashierItemTypes.First.ItemType)

        Dim firstItemType As CashierItemType = _CashierItemTypes.First

        Dim cashPayment As Remoting.cPayment = Nothing

        ' Totals are taken before allocation changes any AmountDue, so the change step below works
        ' from the original amounts.
        Dim amountPaid As Decimal = _CashierPaymentTypes.Sum(Function(x As CashierPaymentType) x.AmountOfCash)
        Dim amountDue As Decimal = _CashierItemTypes.Sum(Function(x As CashierItemType) x.AmountDue)

        ' Returns are created before any card is charged, so one exists for every allocation.
        For Each cashierItem In _CashierItemTypes
            cashierItem.tAccount = dl.LoadAccountByAccountID(cashierItem.ItemType)
            cashierItem.tReturn = CreateReturn(cashierItem.tAccount, cashierItem)
        Next

        ' Int32.MinValue marks that no payment has been saved yet. The first saved payment's ID
        ' then links all payments of this submit onto one receipt.
        Dim parentPaymentID As Int32 = Int32.MinValue

        ' Credit payments run first (sort key 0, others 1), so a declined card stops the submit
        ' before cash or check records are written.
        For Each paymentType In _CashierPaymentTypes.OrderBy(Function(x) If(x.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD, 0, 1))

            'incase a Credit Card fails this helps the handleError method
            pendingPayment = paymentType

            ' pendingPayment stays set on failure so the error message can name it.
            If ProcessPayment(dl, paymentType, tAccount) = False Then
                Return False
            End If
            pendingPayment = Nothing

            successPayments.Add(paymentType)


            Dim tPayment As Remoting.cPayment = CreatePaymentDbEntries(dl, paymentType)


            If parentPaymentID = Int32.MinValue Then
                parentPaymentID = tPayment.PaymentID
            End If
            tPayment.parentPaymentIdForNPaymentsOnCashieringReceipt = parentPaymentID
            tPayment.Save()
            payments.Add(tPayment)

            Dim amountOfPayment As Decimal = paymentType.AmountOfCash
            Dim lineItemNumber As Int32 = 0

            ' Each payment fills items in list order, skipping items already paid off. Example:
            ' items of 30 and 50, a card of 60, then cash of 100. The card pays 30 to item 1 and
            ' 30 to item 2. The cash pays the remaining 20 of item 2, and its other 80 is left for
            ' the change step.
            For Each irem In (From x As CashierItemType In _CashierItemTypes Where x.AmountDue > 0)
                lineItemNumber += 1
                Dim aInfo As String = irem.AccountInfo.NullSafeTrim()

                If aInfo = String.Empty Then
                    ' Items without account info are labelled by their position among the items
                    ' still owing.
                    aInfo = $"Line item {lineItemNumber}."
                End If

                Dim appliedTotal As Decimal
                appliedTotal = 0

                ' If the item owes more than is left, the rest of the payment goes to it.
                ' Otherwise the item is paid off and the remainder moves on to the next item.
                If irem.AmountDue > amountOfPayment Then
                    appliedTotal = amountOfPayment
                    irem.AmountDue -= appliedTotal
                    amountOfPayment = 0
                Else
                    appliedTotal = irem.AmountDue
                    amountOfPayment -= irem.AmountDue
                    irem.AmountDue = 0
                End If

                AddPaymentAllocation(dl, irem.tReturn, irem.tAccount, appliedTotal, tPayment, Nothing, aInfo)

                ' Stops once the payment is used up; cash left over after the last item is not
                ' allocated here.
                If amountOfPayment = 0D Then
                    Exit For
                End If

            Next

            'account level info.  
            tPayment.EComment = String.Join(Environment.NewLine, (From x In _CashierItemTypes Select x.AccountInfo))
            tPayment.Save()

            ' If several cash entries exist, the last one processed receives the change entries.
            If paymentType.PaymentTypeHowToMake = PaymentTypeHowToMake.CASH Then
                cashPayment = tPayment
            End If
        Next

        'Handle Cash Change

        If cashPayment IsNot Nothing AndAlso amountPaid <> amountDue Then


            ' Books the overpayment as a positive allocation to the first item's return. An equal
            ' negative allocation marked Amount Returned follows, which AddPaymentAllocation
            ' stores with status REVERSAL. Example: paid 160 against 80 due gives +80 and then
            ' -80.
            AddPaymentAllocation(dl, firstItemType.tReturn, firstItemType.tAccount, Me._CashierPaymentTypes.Sum(Function(x As CashierPaymentType) x.AmountOfCash) - amountDue, cashPayment, Nothing, "")


            AddPaymentAllocation(dl, firstItemType.tReturn, firstItemType.tAccount, amountDue - amountPaid, cashPayment, "Amount Returned", "")

            cashPayment.Save()
        End If

        For Each cashierItem In _CashierItemTypes
            ' Snapshots are taken only after all payments have succeeded.
            cashierItem.tReturn.TakeSnapshot("ProcessPayments")
        Next

        Return True
    End Function

    ''' <summary>
    ''' Creates a return already marked paid in full. Every total is the item's AmountDue at
    ''' creation time and the status is "P". The cashier location, account number and Paid By come
    ''' from the form and the item, and HandlePaymentError later reads CouponTotalDue to restore the
    ''' item's amount.
    ''' </summary>
    Private Function CreateReturn(ByVal tAccount As Remoting.cAccount, ByVal cashierItem As CashierItemType) As Remoting.cReturn

        Dim tReturn As Remoting.cReturn = tAccount.CreateNewReturn(Date.Now.Year, Date.Now.Month, "CR")
        tReturn.CouponTotalDue = cashierItem.AmountDue
        tReturn.CouponTotalTaxDue = tReturn.CouponTotalDue
        tReturn.TotalTaxDue = tReturn.CouponTotalDue
        tReturn.TotalDue = tReturn.CouponTotalDue
        tReturn.TotalPaid = tReturn.CouponTotalDue
        tReturn.PrincipalPaid = tReturn.CouponTotalDue
        tReturn.LastPaymentDate = Now()
        tReturn.SubmittedDate = tReturn.LastPaymentDate
        tReturn.Status = "P"
        tReturn.CashierAccountNumber = cashierItem.AccountNumber
        tReturn.CashierLocation = Me.cbLocation.SelectedValue
        tReturn.CashierPaidBy = Me.txtPaid.Text
        tReturn.Save()

        Return tReturn
    End Function

    ''' <summary>
    ''' Maps the entry's type to a payment record. Credit gets source "E" and is not NSF eligible;
    ''' check and cash get source "M", and only check is NSF eligible. A type that matches none
    ''' leaves PaymentType empty and throws.
    ''' </summary>
    Public Shared Function CreatePaymentDbEntries(ByVal dl As Remoting.ExciseDataLayer, ByVal payment As CashierPaymentType) As Remoting.cPayment
        'Post payment

        Dim tPayment As Remoting.cPayment = dl.CF.NewcPayment
        Dim paymentSource As String = "E"
        If payment.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD Then
            tPayment.PaymentType = "CREDIT"
            tPayment.PaymentTypeClass.NSFEligible = False
        End If
        If payment.PaymentTypeHowToMake = PaymentTypeHowToMake.PAPERCHECK Then
            tPayment.PaymentType = "CHECK"
            paymentSource = "M"
            tPayment.PaymentTypeClass.NSFEligible = True

        End If
        If payment.PaymentTypeHowToMake = PaymentTypeHowToMake.CASH Then
            tPayment.PaymentType = "CASH"
            paymentSource = "M"
            tPayment.PaymentTypeClass.NSFEligible = False

        End If

        If String.IsNullOrWhiteSpace(tPayment.PaymentType) = True Then
            Throw New Exception("AccDirectPaymentsBtr() CreatePaymentDBEntries() has an invalid tPayment.PaymentType")
        End If

        tPayment.PaymentAmount = payment.AmountOfCash
        tPayment.PaymentSource = paymentSource
        tPayment.ConfirmationDate = dl.CurrentDate
        tPayment.ConfirmationNumber = payment.Authorization
        tPayment.CardInfo = payment.Last4Card

        tPayment.PostedDate = dl.CurrentDate
        tPayment.ReferenceNumber = payment.Authorization
        tPayment.CashierID = dl.CurrentUserID
        tPayment.Status = "OK"
        tPayment.AccountingDateID = dl.CurrentAccountingDateID
        tPayment.CashierDate = dl.CurrentAccountingDate.PrimaryDate
        tPayment.ConvenienceFees = payment.ConvFee

        ' CreateByUserID is read after this first save and stored as the cashier by the second
        ' save.
        tPayment.Save()
        tPayment.CashierID = tPayment.CreateByUserID

        tPayment.Save()

        Return tPayment
    End Function

    ''' <summary>
    ''' Adds one allocation linking a payment to a return and an account. The same amount goes into
    ''' total, payment, principal owed and principal applied, with zero interest. The comment
    ''' parameter only picks the status (empty gives OK, any text gives REVERSAL), and the stored
    ''' comment comes from the last parameter. Negative amounts are accepted, which the cash change
    ''' step relies on.
    ''' </summary>
    Private Shared Sub AddPaymentAllocation(ByVal dl As Remoting.ExciseDataLayer,
                                           ByVal tReturn As Remoting.cReturn,
                                           ByVal tAccount As Remoting.cAccount,
                                           ByVal AmountPaid As Decimal,
                                           ByVal tPayment As Remoting.cPayment,
                                           Optional ByVal comment As String = Nothing,
                                           Optional ByVal alloctionComment As String = Nothing
                                           )


        Dim tPaymentAllocation As Remoting.cPaymentAllocation

        ' Create new payment allocation for return with tPayment as payment
        tPaymentAllocation = tPayment.PaymentAllocations.CreateNew()
        tPaymentAllocation.ReturnID = tReturn.ReturnID
        tPaymentAllocation.AllocationAccountID = tAccount.AccountID
        tPaymentAllocation.TotalApplied = AmountPaid

        tPaymentAllocation.PaymentApplied = AmountPaid
        tPaymentAllocation.PrincipalOwed = AmountPaid
        tPaymentAllocation.PrincipalApplied = AmountPaid

        tPaymentAllocation.AsOfDate = tReturn.AsOfDate
        tPaymentAllocation.Comment = alloctionComment.NullSafeTrim
        tPaymentAllocation.InterestApplied = 0D
        tPaymentAllocation.AccountingDate = dl.CurrentAccountingDate.PrimaryDate
        tPaymentAllocation.AccountingDateID = dl.CurrentAccountingDate.AccountingDateID

        If String.IsNullOrWhiteSpace(comment) Then
            tPaymentAllocation.Status = "OK"
        Else
            tPaymentAllocation.Status = "REVERSAL"
        End If
        tPaymentAllocation.PaymentID = tPayment.PaymentID
        tPaymentAllocation.Save()
    End Sub

    ''' <summary>
    ''' The clicked repeater button carries its entry's 1-based Index in an index attribute, so
    ''' index - 1 is its list position. This holds because the Remove handlers renumber the list.
    ''' </summary>
    Protected Sub ChangePaymentType_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim currentButton = DirectCast(sender, Button)
        Dim index As Int32 = Convert.ToInt32(currentButton.Attributes("index"))
        UnSelectAllPaymentTypes()
        _CashierPaymentTypes(index - 1).Selected = True
        _SelectedPaymentType = _CashierPaymentTypes(index - 1)
        SaveAndRefreshCashierPayments()
    End Sub

    ''' <summary>
    ''' New items may only use item types in the same Group as the first item's type, and they start
    ''' on the first of those types.
    ''' </summary>
    Protected Sub AddItemType_Click(ByVal sender As Object, ByVal e As EventArgs)
        UnSelectAllItemTypes()
        _CashierItemTypes.Add(New CashierItemType With {
                              .Index = _CashierItemTypes.Count + 1,
                              .ItemTypes = _ItemTypes.Where(Function(x) x.Group = _ItemTypes.First(Function(y) y.AccountID = _CashierItemTypes(0).ItemType).Group).ToList,
                              .Selected = True
                              })
        _SelectedItemType = _CashierItemTypes(_CashierItemTypes.Count - 1)
        _SelectedItemType.ItemType = _SelectedItemType.ItemTypes.First.AccountID
        SaveAndRefreshCashierItems()
    End Sub

    ''' <summary>
    ''' The new entry starts with CashierPaymentType defaults and becomes the selected one.
    ''' </summary>
    Protected Sub AddPaymentType_Click(ByVal sender As Object, ByVal e As EventArgs)
        UnSelectAllPaymentTypes()
        _CashierPaymentTypes.Add(New CashierPaymentType With {
                                .Index = _CashierPaymentTypes.Count + 1,
                                .Selected = True
                                })
        _SelectedPaymentType = _CashierPaymentTypes(_CashierPaymentTypes.Count - 1)
        SaveAndRefreshCashierPayments()
    End Sub

    Private Sub UnSelectAllItemTypes()
        For Each item In _CashierItemTypes
            item.Selected = False
        Next
    End Sub

    Private Sub UnSelectAllPaymentTypes()
        For Each Payment In _CashierPaymentTypes
            Payment.Selected = False
        Next
    End Sub

    Protected Sub ChangeItemType_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim currentButton = DirectCast(sender, Button)
        Dim index As Int32 = Convert.ToInt32(currentButton.Attributes("index"))
        UnSelectAllItemTypes()
        _CashierItemTypes(index - 1).Selected = True
        _SelectedItemType = _CashierItemTypes(index - 1)
        SaveAndRefreshCashierItems()
    End Sub

    ''' <summary>
    ''' The Remove button is shown only for Index above 1, so index - 2 is the zero-based position
    ''' of the entry before the removed one. Example: removing entry 3 of 3 selects old entry 2,
    ''' then the entries are renumbered 1 and 2.
    ''' </summary>
    Protected Sub RemovePaymentType_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Int32 = _SelectedPaymentType.Index
        _CashierPaymentTypes.Remove(_SelectedPaymentType)
        UnSelectAllPaymentTypes()
        _CashierPaymentTypes(index - 2).Selected = True
        _SelectedPaymentType = _CashierPaymentTypes(index - 2)
        Dim i As Int32 = 1
        For Each item In _CashierPaymentTypes
            item.Index = i
            i += 1
        Next
        SaveAndRefreshCashierPayments()
    End Sub

    ''' <summary>
    ''' Same selection and renumbering rules as RemovePaymentType_Click.
    ''' </summary>
    Protected Sub RemoveItemType_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim index As Int32 = _SelectedItemType.Index
        _CashierItemTypes.Remove(_SelectedItemType)
        UnSelectAllItemTypes()
        _CashierItemTypes(index - 2).Selected = True
        _SelectedItemType = _CashierItemTypes(index - 2)
        Dim i As Int32 = 1
        For Each item In _CashierItemTypes
            item.Index = i
            i += 1
        Next
        SaveAndRefreshCashierItems()
    End Sub

    ''' <summary>
    ''' Checks the stored item list, adding each message once however many items fail it. An
    ''' AmountDue of zero passes; only negative amounts fail.
    ''' </summary>
    Private Sub VerifyAllItemTypes(ByRef errors As List(Of String))

        If _CashierItemTypes.Any(Function(x As CashierItemType) x.ItemType = 0) Then
            errors.Add("One or more items have an invalid Item Type.")
        End If

        If _CashierItemTypes.Any(Function(x As CashierItemType) String.IsNullOrWhiteSpace(x.AccountNumber)) Then
            errors.Add("One or more items have an invalid Account Number.")
        End If

        If _CashierItemTypes.Any(Function(x As CashierItemType) x.AmountDue < 0D) Then
            errors.Add("One or more items have an invalid Amount Due.")
        End If

        If _CashierItemTypes.Any(Function(x As CashierItemType) String.IsNullOrWhiteSpace(x.AccountInfo)) Then
            errors.Add("One or more items have an invalid Amount Info.")
        End If

    End Sub

    ''' <summary>
    ''' Checks the stored payment entries; the HashSet keeps each message once however many entries
    ''' fail it. Cash entries have no checks. For typed cards only, not pin pad, the card number
    ''' must be exactly 16 characters, the CVV 3 or 4, and the expiration 7.
    ''' </summary>
    Private Sub VerifyAllPaymentTypes(ByRef errors As List(Of String))

        Dim errorHash As New HashSet(Of String)

        For Each payment In _CashierPaymentTypes
            With payment
                If .PaymentTypeHowToMake = PaymentTypeHowToMake.PAPERCHECK Then
                    If String.IsNullOrWhiteSpace(.CheckNumber) Then
                        errorHash.Add("One or more payments have an invalid Check Number.")
                    End If

                ElseIf .PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD Then
                    If String.IsNullOrWhiteSpace(.Name) Then
                        errorHash.Add("One or more payments have an invalid Name.")
                    End If

                    If String.IsNullOrWhiteSpace(.Address) Then
                        errorHash.Add("One or more payments have an invalid Address.")
                    End If

                    If String.IsNullOrWhiteSpace(.City) Then
                        errorHash.Add("One or more payments have an invalid City.")
                    End If

                    If String.IsNullOrWhiteSpace(.State) Then
                        errorHash.Add("One or more payments have an invalid State.")
                    End If

                    If String.IsNullOrWhiteSpace(.Zip) Then
                        errorHash.Add("One or more payments have an invalid Zip Code.")
                    End If
                    If Not .IsPinPad Then
                        If String.IsNullOrWhiteSpace(.CreditCard) Then
                            errorHash.Add("One or more payments have an invalid Credit Card Number.")
                        Else
                            If Not .CreditCard.Length = 16 Then
                                errorHash.Add("One or more payments have an invalid Credit Card Number.")
                            End If
                        End If

                        If String.IsNullOrWhiteSpace(.CVV) Then
                            errorHash.Add("One or more payments have an invalid CVV.")
                        Else
                            If Not (.CVV.Length = 4 OrElse .CVV.Length = 3) Then
                                errorHash.Add("One or more payments have an invalid CVV.")
                            End If
                        End If

                        If String.IsNullOrWhiteSpace(.Expiration) Then
                            errorHash.Add("One or more payments have an invalid Expiration.")
                        Else
                            If Not (.Expiration.Length = 7) Then
                                errorHash.Add("One or more payments have an invalid Expiration.")
                            End If
                        End If
                    End If

                End If
            End With
        Next

        errors.AddRange(errorHash)

    End Sub

    ''' <summary>
    ''' Validates the item editor before UpdateItemType_Click copies it into the list. It returns
    ''' True when there are errors, so callers exit on True.
    ''' </summary>
    Private Function VerifyItemType() As Boolean

        Dim errors As New List(Of String)
        Dim result As Int32 = 0

        If String.IsNullOrWhiteSpace(cbItemType.SelectedValue) Then
            errors.Add("Item Type is required.")
        Else
            If Not Int32.TryParse(cbItemType.SelectedValue, result) Then
                errors.Add("Item Type is invalid.")
            End If
        End If

        If String.IsNullOrWhiteSpace(txtAccountNumber.Text) Then
            errors.Add("Account Number is required.")
        End If

        If txtAmountDue.ValueDecimal < 0D Then
            errors.Add("Invalid Amount Due.")
        End If

        If String.IsNullOrWhiteSpace(txtReceiptComment.Text) Then
            errors.Add("Account Info is required.")
        End If

        lblErrorText.Text = String.Join("<br/>", errors)
        pnlErrorText.Visible = errors.Count > 0

        Return Me.pnlErrorText.Visible
    End Function

    ''' <summary>
    ''' Stores the item list in Session and rebinds the list repeater and the type dropdown to the
    ''' selected item's choices. It then loads the selected item into the editor and refreshes both
    ''' totals and the change amount. The Remove button is hidden for the first item, so at least
    ''' one item always remains.
    ''' </summary>
    Private Sub SaveAndRefreshCashierItems()
        Session("CashierItemTypes") = _CashierItemTypes
        ItemTypeListRepeater.DataSource = _CashierItemTypes
        ItemTypeListRepeater.DataBind()

        cbItemType.DataSource = _SelectedItemType.ItemTypes
        cbItemType.DataBind()

        ItemTypeIndex.Value = _SelectedItemType.Index.ToString
        txtAccountNumber.Text = _SelectedItemType.AccountNumber
        txtReceiptComment.Text = _SelectedItemType.AccountInfo
        txtAmountDue.ValueDecimal = _SelectedItemType.AmountDue
        ' Set after DataBind so the value exists in the freshly bound list.
        cbItemType.SelectedValue = _SelectedItemType.ItemType.ToString
        RemoveItemType.Visible = _SelectedItemType.Index > 1
        txtTotalAmountDue.ValueDecimal = _CashierItemTypes.Sum(Function(ByVal x As CashierItemType) x.AmountDue)
        txtTotalAmountReceived.ValueDecimal = _CashierPaymentTypes.Sum(Function(x As CashierPaymentType) x.AmountOfCash)
        UpdateAmountToReturn()
    End Sub

    ''' <summary>
    ''' Payment counterpart of SaveAndRefreshCashierItems. It also calls UpdatePaymentInfo so panel
    ''' visibility matches the radio buttons just set.
    ''' </summary>
    Private Sub SaveAndRefreshCashierPayments()
        Session("CashierPaymentTypes") = _CashierPaymentTypes

        PaymentTypesListRepeater.DataSource = _CashierPaymentTypes
        PaymentTypesListRepeater.DataBind()
        With _SelectedPaymentType
            rdoPaymentTypeCheck.Checked = (.PaymentTypeHowToMake = PaymentTypeHowToMake.PAPERCHECK)
            rdoPaymentTypeCash.Checked = (.PaymentTypeHowToMake = PaymentTypeHowToMake.CASH)
            rdoPaymentTypeCredit.Checked = (.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD)
            rdoCreditDebitCredit.Checked = .IsCredit
            rdoCreditTypePinPad.Checked = .IsPinPad

            txtAddress.Text = .Address
            txtBusinessName.Text = .BusinessName
            txtCity.Text = .City
            txtEmail.Text = .Email
            txtName.Text = .Name
            txtPhone.Text = .Phone
            txtState.Text = .State
            txtZip.Text = .Zip
            ' The pin pad list may still be empty here, because UpdatePaymentInfo fills it only
            ' for credit; selection is skipped in that case.
            If (cbPinPad.Items.Count > 0) Then
                If (String.IsNullOrWhiteSpace(.PinPad)) Then
                    cbPinPad.SelectedIndex = 0
                Else
                    cbPinPad.SelectedValue = .PinPad
                End If
            End If

            ' The card number and CVV stay only in the session list, for the charge at submit; they
            ' are not written back into the page.
            txtCreditCardNumber.Text = String.Empty
            txtCVV.Text = String.Empty
            txtExpiration.Text = .Expiration

            txtCheckNumber.Text = .CheckNumber
            txtAmountReceived.ValueDecimal = .AmountOfCash
        End With

        RemovePaymentType.Visible = _SelectedPaymentType.Index > 1
        txtTotalAmountReceived.ValueDecimal = _CashierPaymentTypes.Sum(Function(x As CashierPaymentType) x.AmountOfCash)
        UpdatePaymentInfo()
        UpdateAmountToReturn()
    End Sub

    ''' <summary>
    ''' Same True-means-errors contract as VerifyItemType, but it checks the payment editor
    ''' controls.
    ''' </summary>
    Private Function VerifyPaymentType() As Boolean

        Dim errors As New List(Of String)

        If Me.rdoPaymentTypeCheck.Checked = False AndAlso Me.rdoPaymentTypeCash.Checked = False AndAlso Me.rdoPaymentTypeCredit.Checked = False Then
            errors.Add("Please select payment type (Cash, Check, or Credit).")
        End If

        If Me.rdoPaymentTypeCheck.Checked Then
            If String.IsNullOrWhiteSpace(Me.txtCheckNumber.Text) Then
                errors.Add("Check Number is required.")
            End If

        ElseIf Me.rdoPaymentTypeCredit.Checked Then
            If String.IsNullOrWhiteSpace(Me.txtName.Text) Then
                errors.Add("Name is required.")
            End If

            If String.IsNullOrWhiteSpace(Me.txtAddress.Text) Then
                errors.Add("Address is required.")
            End If

            If String.IsNullOrWhiteSpace(Me.txtCity.Text) Then
                errors.Add("City is required.")
            End If

            If String.IsNullOrWhiteSpace(Me.txtState.Text) Then
                errors.Add("State/Province is required.")
            End If

            If String.IsNullOrWhiteSpace(Me.txtZip.Text) Then
                errors.Add("Zip Code is required.")
            End If
            If Me.rdoCreditTypePinPad.Checked = False Then
                If String.IsNullOrWhiteSpace(Me.txtCreditCardNumber.Text) Then
                    errors.Add("Credit Card Number is required.")
                Else
                    If Me.txtCreditCardNumber.Text.Length <> 16 Then
                        errors.Add("Credit Card Number is in an incorrect format.")
                    End If
                End If

                If String.IsNullOrWhiteSpace(Me.txtCVV.Text) Then
                    errors.Add("CVV is required.")
                Else
                    If Not (Me.txtCVV.Text.Length = 4 OrElse Me.txtCVV.Text.Length = 3) Then
                        errors.Add("CVV is in an incorrect format.")
                    End If
                End If

                If String.IsNullOrWhiteSpace(Me.txtExpiration.Text) Then
                    errors.Add("Expiration is required.")
                Else
                    If Me.txtExpiration.Text.Length <> 7 Then
                        errors.Add("Expiration is in an incorrect format.")
                    End If
                End If
            End If

        End If


        lblErrorText.Text = String.Join("<br/>", errors)
        pnlErrorText.Visible = errors.Count > 0

        Return Me.pnlErrorText.Visible
    End Function

    ''' <summary>
    ''' Copies the payment editor into the selected entry once VerifyPaymentType passes. When
    ''' neither check nor credit is chosen, the entry becomes Cash.
    ''' </summary>
    Protected Sub UpdatePaymentType_Click(ByVal sender As Object, ByVal e As EventArgs)
        If VerifyPaymentType() Then
            Exit Sub
        End If

        With _SelectedPaymentType
            If Me.rdoPaymentTypeCheck.Checked Then
                .PaymentTypeHowToMake = PaymentTypeHowToMake.PAPERCHECK
            ElseIf Me.rdoPaymentTypeCredit.Checked Then
                .PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD
            Else
                .PaymentTypeHowToMake = PaymentTypeHowToMake.CASH
            End If

            .IsCredit = rdoCreditDebitCredit.Checked
            .IsPinPad = rdoCreditTypePinPad.Checked
            .Address = txtAddress.Text
            .BusinessName = txtBusinessName.Text
            .City = txtCity.Text
            .Email = txtEmail.Text
            .Name = txtName.Text
            .Phone = txtPhone.Text
            .State = txtState.Text
            .Zip = txtZip.Text
            .PinPad = cbPinPad.SelectedValue
            ' The card field is blanked on every refresh, so updating a typed-card entry again
            ' needs the number re-entered; VerifyPaymentType enforces that.
            .CreditCard = txtCreditCardNumber.Text

            .CVV = txtCVV.Text
            .Expiration = txtExpiration.Text


            .CheckNumber = txtCheckNumber.Text
            .AmountOfCash = txtAmountReceived.ValueDecimal
        End With

        SaveAndRefreshCashierPayments()
    End Sub

    Protected Sub UpdateItemType_Click(ByVal sender As Object, ByVal e As EventArgs)
        'if the first record's itemtype has changed
        'we need to update the itemTypes for the other accounts to be the same
        If VerifyItemType() Then
            Exit Sub
        End If

        Dim iItemType As Int32 = Convert.ToInt32(cbItemType.SelectedValue)
        ' Only a changed type on the first item resets the others. Each of them gets the new
        ' type's Group as its choices and is set to the first of them, discarding its previous
        ' pick.
        If iItemType <> _SelectedItemType.ItemType AndAlso _SelectedItemType.Index = 1 Then
            For Each item In _CashierItemTypes.Skip(1)
                item.ItemTypes = _ItemTypes.Where(Function(x) x.Group = _ItemTypes.First(Function(y) y.AccountID = iItemType).Group).ToList
                item.ItemType = item.ItemTypes.First.AccountID
            Next
        End If
        _SelectedItemType.ItemType = iItemType
        _SelectedItemType.AccountInfo = txtReceiptComment.Text
        _SelectedItemType.AccountNumber = txtAccountNumber.Text
        _SelectedItemType.AmountDue = txtAmountDue.ValueDecimal
        SaveAndRefreshCashierItems()
    End Sub
End Class
