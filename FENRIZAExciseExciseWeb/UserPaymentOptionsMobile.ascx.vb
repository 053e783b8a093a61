Option Compare Text

Imports System.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.PaymentProviders
Imports FENRIZA.Shared.Web
Imports FENRIZALib
Imports FENRIZALib.Conversion


Partial Public Class UserPaymentOptionsMobile
    Inherits ExciseWebControl


    ''' <summary>
    ''' Event fired when the Button (Check or Credit Card) is clicked and the validation succeeds
    ''' </summary>
    ''' <param name="pPaymentMethod">Type of Payment used (Check, Credit Card)</param>
    ''' <remarks></remarks>
    Public Event PaymentSubmission(pPaymentMethod As UserPaymentMethods)

    ''' <summary>
    ''' Raised by the check submit handler instead of PaymentSubmission when any check fails. The
    ''' text joins each failed message, and each message ends in "&lt;br /&gt;", so a host can show
    ''' it as HTML directly.
    ''' </summary>
    Public Event ValidationError(psErrorText As String)

    ''' <summary>
    ''' Page_Load reads this to show or hide the whole options table, so a host must set
    ''' DisplayPaymentOptions before the control's Load event for it to take effect on that request.
    ''' </summary>
    Private _DisplayPaymentOptions As Boolean = True

    ''' <summary>
    ''' Maps the current payment method to the code string a caller stores or sends. For example,
    ''' ECheck gives "ECHECK", and any enum value outside the three listed cases yields an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property PaymentType() As String
        Get
            Select Case _PaymentMethod
                Case UserPaymentMethods.CreditCard
                    Return "CREDIT"
                Case UserPaymentMethods.ECheck
                    Return "ECHECK"
                Case UserPaymentMethods.ACH
                    Return "ACH"
            End Select
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Per-request cache for the chosen saved bank account. CurrentSelectedAccount fills it lazily,
    ''' and the check submit handler and GetAccountInfo fill it directly. Every Check* property
    ''' reads it when the new-account radio is off.
    ''' </summary>
    Private _Selectedaccount As cAccountInfo
    ''' <summary>
    ''' Resolves the dropdown selection to a loaded account once per request and reuses it
    ''' afterwards. It yields Nothing when new-account mode is on, when the selected value is not a
    ''' positive ID, or when the load finds no record. It throws a SecurityException when the record
    ''' belongs to another user.
    ''' </summary>
    Public ReadOnly Property CurrentSelectedAccount() As cAccountInfo
        Get
            'Why use the DDL Selected Value? It's not readonly. 
            If _Selectedaccount Is Nothing Then
                ' Only a positive ID leads to a database load, so the prompt and "N/A" items at
                ' the top of the list are never loaded as accounts.
                Dim piAccountInfoId As Integer = CIntFromObj(ddlAccounts.SelectedValue)
                If piAccountInfoId > 0 AndAlso Not radAddNewAccount.Checked Then
                    _Selectedaccount = New cAccountInfo(DataLayer.DataBase, Globals)
                    _Selectedaccount.Load(piAccountInfoId)
                    ' Load leaves ID at 0 or below when no row matches. Clearing the cache lets
                    ' the next read try again instead of returning an empty object.
                    If _Selectedaccount.ID <= 0 Then
                        _Selectedaccount = Nothing
                    ElseIf _Selectedaccount.UserID <> If(Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser, ExciseWebGlobal.CurrentUser.ParentId, ExciseWebGlobal.CurrentUser.UserID) Then
                        ' Ownership is compared against the parent account for non-employee
                        ' sub-users and against the user's own ID otherwise. For example, sub-user
                        ' 42 with parent 7 may only use accounts whose UserID is 7. A mismatch
                        ' aborts the request rather than quietly dropping the selection.
                        Throw New System.Security.SecurityException("Attempted to use Bank Account Info of another User.  Information Logged.  " &
                                                    ExciseWebGlobal.CurrentUser.UserLogin & " (" & ExciseWebGlobal.CurrentUser.UserID & ") tried to use account beloginging to UID: " & _Selectedaccount.UserID)
                    End If
                Else
                    _Selectedaccount = Nothing
                End If
            End If
            Return _Selectedaccount
        End Get
    End Property

    ''' <summary>
    ''' Defaults to CreditCard. Both submit button handlers overwrite it before raising
    ''' PaymentSubmission, and the processing functions branch on it.
    ''' </summary>
    Private _PaymentMethod As UserPaymentMethods = UserPaymentMethods.CreditCard
    Public Property UserPaymentMethod() As UserPaymentMethods
        Get
            Return _PaymentMethod
        End Get
        Set(ByVal value As UserPaymentMethods)
            _PaymentMethod = value
        End Set
    End Property


    Public Property DisplayPaymentOptions() As Boolean
        Get
            Return _DisplayPaymentOptions
        End Get
        Set(ByVal Value As Boolean)
            _DisplayPaymentOptions = Value
        End Set
    End Property

    ''' <summary>
    ''' In new-account mode the value comes from the textbox. Otherwise it dereferences
    ''' CurrentSelectedAccount, so callers must read it only when a saved account resolves or
    ''' new-account mode is on. The setter writes only the textbox, whatever mode is active.
    ''' </summary>
    Public Property CheckAccountHolderName() As String
        Get
            If radAddNewAccount.Checked Then
                Return txtAccountHolderName.Text
            Else
                Return CurrentSelectedAccount.AccountHolderName
            End If
        End Get
        Set(ByVal value As String)
            txtAccountHolderName.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Same source rule as CheckAccountHolderName: the textbox in new-account mode, the saved
    ''' account's ABARouting otherwise. The setter writes only the textbox.
    ''' </summary>
    Public Property CheckRoutingNumber() As String
        Get
            If radAddNewAccount.Checked Then
                Return txtCheckRoutingNumber.Text
            Else
                Return CurrentSelectedAccount.ABARouting
            End If
        End Get
        Set(ByVal value As String)
            txtCheckRoutingNumber.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Initialised to today's date when the control is created, so without a later assignment the
    ''' schedule picker allows only today.
    ''' </summary>
    Private _MaxDate As Date = FENRIZATime.Now.Date
    Public Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
        Set(ByVal value As Date)
            ' Values on or before today are ignored, so MaxDate never drops below today. Setting
            ' yesterday leaves the previous value in place, while a date ten days out raises the
            ' limit.
            If value > FENRIZATime.Now.Date Then _MaxDate = value
        End Set
    End Property

    ''' <summary>
    ''' Clamps the picker's value into the range from today through MaxDate. With MaxDate on the
    ''' 10th and a posted 15th, a warning is logged, InvalidScheduleDateSelected is set and the 10th
    ''' is returned. A posted date before today silently becomes today. The upper clamp runs first,
    ''' and only it sets the flag.
    ''' </summary>
    Public ReadOnly Property ScheduledDate() As Date
        Get
            Dim dSchedule As Date = FENRIZALib.Conversion.CDateFromObj(rdpScheduleDate.Value)
            ' The picker also carries min and max HTML attributes, but a posted value can still
            ' exceed them, so the server checks again here.
            If dSchedule.Date > MaxDate Then
                LogMessage("Somehow User " & DataLayer.GetUserCodeString(CurrentUser.UserID, "Unknown") & " " & CurrentUser.UserID & " set Scheduled Date beyond max date of " & MaxDate.ToString() & " (set to: " & dSchedule.ToString() & ") on Payment Page.  The Scheduled Date was reset to Max Date to prevent exploit.", Nothing, TraceEventType.Warning, False)
                _InvalidScheduleDateSelected = True
                dSchedule = MaxDate
            End If
            If dSchedule.Date < FENRIZATime.Now.Date Then dSchedule = FENRIZATime.Now.Date
            Return dSchedule
        End Get
    End Property

    ''' <summary>
    ''' Set as a side effect of reading ScheduledDate, and nothing in this control sets it back to
    ''' False. A caller must therefore read ScheduledDate first on the same request before relying
    ''' on this flag.
    ''' </summary>
    Private _InvalidScheduleDateSelected As Boolean = False
    Public Property InvalidScheduleDateSelected() As Boolean
        Get
            Return _InvalidScheduleDateSelected
        End Get
        Set(ByVal value As Boolean)
            _InvalidScheduleDateSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the account to charge. That is the resolved saved account when one is selected, or
    ''' else a new account record built from the entry fields and saved under the owning user. Any
    ''' exception is caught, shown in errorMessage and logged, and Nothing is returned, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Function GetAccountInfo() As cAccountInfo
        Try
            Dim ai As cAccountInfo = CurrentSelectedAccount
            ' CurrentSelectedAccount may itself throw the ownership SecurityException. The handler
            ' below catches that like any other failure, turning it into a Nothing result.
            If ai Is Nothing OrElse radAddNewAccount.Checked Then
                ai = New cAccountInfo(DataLayer.DataBase, Globals)
                ' New records belong to the parent account for non-employee sub-users. This
                ' matches the ownership rule in CurrentSelectedAccount, so the same sub-user can
                ' select the account on a later visit.
                If Not IsEmployee() AndAlso CurrentUser.IsSubUser Then
                    ai.InitNew(CurrentUser.ParentId)
                Else
                    ai.InitNew(CurrentUser.UserID)
                End If
                ai.PaymentType = "ECHECK"
                ai.AccountHolderName = txtAccountHolderName.Text.Trim
                ' "A" marks the record active when the user ticks the save box; otherwise it gets
                ' "T". PopulateUserAccountDropDown loads only "A" records, so unticked accounts
                ' never reappear in the dropdown.
                ai.Status = System.Convert.ToString(IIf(chkSavePaymentInfo.Checked, "A", "T"))
                ai.BankName = txtBankName.Text.Trim
                ai.ABARouting = txtCheckRoutingNumber.Text.Trim
                ai.AccountType = CheckOrSavings()
                ai.Save()
                ' The account number is not assigned as a plain field. It is passed to
                ' SetEncryptedData after the record has been saved.
                ai.SetEncryptedData(txtCheckAccountNumber.Text.Trim)
                ' The new account is cached as the current selection only when no error text is
                ' already showing. When it is cached, later Check* reads in this request use the
                ' stored record.
                If errorMessage.Text = String.Empty Then _Selectedaccount = ai
            End If
            Return ai
        Catch ex As Exception
            ' The failure is reported in two places: on the control's own error label for the user
            ' and in the log at critical level.
            errorMessage.Text = ex.Message
            LogException(ex, "UserPayemntOptions.ascs.vb - GetAccountInfo", TraceEventType.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The check number always comes from the textbox, even when a saved account is chosen. The
    ''' processors put it into the gateway description and the stored payment data.
    ''' </summary>
    Public Property CheckNumber() As String
        Get
            Return txtCheckNumber.Text
        End Get
        Set(ByVal Value As String)
            txtCheckNumber.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' In saved-account mode the number is read through GetEncryptedData on the cached account. The
    ''' same precondition as the other Check* properties applies: a saved account must resolve.
    ''' </summary>
    Public Property CheckAccountNumber() As String
        Get
            If radAddNewAccount.Checked Then
                Return txtCheckAccountNumber.Text
            Else
                Return CurrentSelectedAccount.GetEncryptedData
            End If
        End Get
        Set(ByVal value As String)
            txtCheckAccountNumber.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Reduces any account type to one of two strings by its first letter, ignoring case. "Savings"
    ''' or "S" become "SAVINGS", while "CHECKING", an empty value or anything else becomes
    ''' "CHECKING". In new-account mode only the savings radio matters; the checking radio is never
    ''' read.
    ''' </summary>
    Public Property CheckOrSavings() As String
        Get
            Dim strC As String = String.Empty
            If radAddNewAccount.Checked Then
                If radSavings.Checked Then
                    strC = "SAVINGS"
                End If
            Else
                strC = CurrentSelectedAccount.AccountType
            End If
            If strC.ToLower.StartsWith("s") Then
                strC = "SAVINGS"
            Else
                strC = "CHECKING"
            End If
            Return strC
        End Get
        Set(ByVal value As String)
            ' Assigning always throws. The type is derived from the radio buttons or the saved
            ' record and is never stored here.
            Throw New NotImplementedException("this is not the method to use to set tblAccountInfo")
        End Set
    End Property

    ''' <summary>
    ''' Quick check before submission: any saved account above the prompt at index 0 passes
    ''' outright. Otherwise the routing textbox must be exactly nine characters and numeric, so
    ''' "123456789" passes and "12345678" fails. Unlike the submit handler, it does not call
    ''' ValidRoutingNumber.
    ''' </summary>
    Public Function ValidateEheckPaymentOption() As Boolean
        If ddlAccounts.SelectedIndex > 0 Then Return True
        Return (txtCheckRoutingNumber.Text.Length = 9 And IsNumeric(txtCheckRoutingNumber.Text))
    End Function

    ''' <summary>
    ''' Does simple verification on credit card entry
    ''' </summary>
    ''' <returns>Empty string if submit OK, error string if not</returns>
    ''' <remarks>Not indented as a full validataion</remarks>
    Public Function ValidateCreditCardOption() As String
        ' Returns an empty string when all checks pass, otherwise the failure messages joined with
        ' no separator between them. The card number check tests length only (15 or more
        ' characters), with no digit test.
        Dim strError As String = String.Empty
        ' Trimming writes back into the textboxes, so FillOutPaymentProvidersObject and the
        ' processors later see the trimmed text.
        Me.CardNameOn.Text = Me.CardNameOn.Text.Trim
        Me.CardNumber.Text = Me.CardNumber.Text.Trim
        Me.CardCVV.Text = Me.CardCVV.Text.Trim
        If Me.CardNameOn.Text.Length = 0 Then
            strError = strError & "CreditCard name is required."
        End If
        If Me.CardNumber.Text.Length < 15 Then
            strError = strError & "CreditCard number has too few digits."
        End If
        If Me.CardCVV.Text.Length < 3 Then
            strError = strError & "CCV number has too few digits."
        End If
        If Me.CardExpMonth.SelectedIndex = -1 Then
            strError = strError & "Exp. Month is required."
        End If
        If Me.CardExpYear.SelectedIndex = 0 Then
            strError = strError & "Exp. Year is required."
        End If

        Dim sExp As String = String.Format("{0} -{1} ", CardExpMonth.Text, CardExpYear.Text)

        Return strError
    End Function


    ''' <summary>
    ''' Sets the visibility of each payment area from settings on every request and fills the expiry
    ''' lists once. On first load it also populates the saved-account dropdown, which in turn sets
    ''' up scheduling and the new-versus-saved toggle.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim DLayer As ExciseDataLayer = DataLayer
        Me.tblPaymentOptions.Visible = Me._DisplayPaymentOptions
        trCreditCardInfo.Visible = False
        trPaymentMethodCreditCard.Visible = Settings.CreditPaymentAllowed
        trCheckInfo.Visible = Settings.CheckPaymentAllowed

        ' These assignments replace the ones just above, so the credit card area starts out shown
        ' whenever credit payments are allowed. The provider checks below can then hide it again.
        tblPaymentOptions.Visible = Me._DisplayPaymentOptions
        trCreditCardInfo.Visible = Settings.CreditPaymentAllowed
        trPaymentMethodCreditCard.Visible = Settings.CreditPaymentAllowed
        trCheckInfo.Visible = Settings.CheckPaymentAllowed

        ' The holder name is prefilled only on first load, so a name the user edited survives
        ' postbacks.
        If Not IsPostBack Then
            txtAccountHolderName.Text = DataLayer.GetCurrentUserClass.UserName
        End If

        ' An empty credit provider name hides both credit card rows, even when credit payments are
        ' allowed.
        If Settings.CreditPaymentProvider.Length = 0 Then
            trCreditCardInfo.Visible = False
            trPaymentMethodCreditCard.Visible = False
        End If
        ' The check rows stay governed by CheckPaymentAllowed alone; an empty e-check provider
        ' does not hide them.
        If Settings.ECheckPaymentProvider.Length = 0 Then
            trCheckInfo.Visible = Settings.CheckPaymentAllowed
        End If

        ''''Disable Button on click
        If trCheckInfo.Visible Then
            ' Click-disable is wired only for buttons that are visible. The check button also gets
            ' QuickCheckECheckFields() as its script argument.
            WebUtils.DisableButtonOnClick(btnSubmitCheck, "Processing...", "QuickCheckECheckFields()")
        End If

        If trCreditCardInfo.Visible Then
            WebUtils.DisableButtonOnClick(btnSubmitCreditCard, "Processing...", "")
        End If

        trPayNowOnline.Visible = DLayer.Settings.CanPayOnline


        Dim bIsRecurrable As Boolean = True


        ' The fee row shows only for a positive fee. The %%fee%% token in the notice is replaced
        ' by the fee formatted as currency, so 2.5 becomes "$2.50".
        trConvenienceFeeDescription.Visible = DLayer.Settings.ECheckconvenienceFee > 0
        lblFeeDescription.Text = DLayer.Settings.ECheckConvenienceNotice.Replace("%%fee%%", DLayer.Settings.ECheckconvenienceFee.ToString("$0.00"))

        Dim cnt As Integer

        'Fill the Months and Years Dropdowns if they're not already there (this is done to preserve the state accross postbacks)
        If CardExpMonth.Items.Count = 0 Then
            For cnt = 1 To 12
                CardExpMonth.Items.Add(cnt.ToString)
            Next
            ' Eight expiry years are offered: the current year and the seven after it.
            For cnt = Year(FENRIZATime.Now()) To Year(FENRIZATime.Now()) + 7
                CardExpYear.Items.Add(cnt.ToString)
            Next
        End If


        ' Non-employees always get their saved accounts. Employees get them only when the setting
        ' is exactly the string "1".
        If Not IsEmployee() Or Settings.EmployeeMayUseSavedEcheckAccounts = "1" Then
            'populate ddlBankAccounts dropdown only if page is *not* on postback
            If Not IsPostBack Then PopulateUserAccountDropDown()
        End If


    End Sub

    ''' <summary>
    ''' Binds the owning user's active saved accounts to the dropdown with a prompt at index 0 and
    ''' preselects the default bank account. It also configures the scheduled-date row and sets the
    ''' initial new-versus-saved mode. Page_Load calls it only on the first request, so nothing it
    ''' sets is rebuilt on postbacks.
    ''' </summary>
    Sub PopulateUserAccountDropDown()
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''COPY FROM ADD NEW EDITBANK USER CONTROL
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Only get the Active Accounts
        Dim accounts As cAccountInfos = New cAccountInfos(DataLayer.DataBase, Globals)
        ' Follows the same owner rule as CurrentSelectedAccount and GetAccountInfo, so
        ' non-employee sub-users see their parent's accounts. Only records with status "A" are
        ' loaded.
        If Not IsEmployee() AndAlso CurrentUser.IsSubUser Then
            accounts.LoadByUserID(CurrentUser.ParentId, "", 0, "A")
        Else
            accounts.LoadByUserID(CurrentUser.UserID, "", 0, "A")
        End If
        ' Each item's value is the AccountInfoID. CurrentSelectedAccount and the check submit
        ' handler convert it back to an integer and load that record.
        ddlAccounts.DataSource = accounts
        ddlAccounts.DataValueField = "AccountInfoID"
        ddlAccounts.DataTextField = "NameWithAccountNumber"
        ddlAccounts.DataBind()
        ' The prompt shifts the real accounts to index 1 and up, which is why the validation code
        ' tests SelectedIndex > 0.
        ddlAccounts.Items.Insert(0, "Please Select One")

        'set Default Bank dropdown selection to the user's Default Bank value, if any
        Dim this_user As cUser = DataLayer.GetCurrentUserClass
        If Not IsEmployee() AndAlso CurrentUser.IsSubUser Then
            this_user.Load(CurrentUser.ParentId)
        End If
        ' For sub-users the default comes from the parent record just loaded. With no default set,
        ' the prompt stays selected.
        If this_user.DefaultBankAccountID > 0 Then
            If Not IsPostBack Then ddlAccounts.SelectedValue = this_user.DefaultBankAccountID
        Else
            ddlAccounts.SelectedIndex = 0
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''COPY FROM ADD NEW EDITBANK USER CONTROL
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        'configure scheduled date payment area
        trSchedule.Visible = False
        ' The schedule row appears only when the ECHECK payment type allows scheduling and either
        ' the viewer is an employee or scheduled payments are enabled. Otherwise it stays hidden.
        Dim my_paytype As cPaymentType = Globals.PaymentTypes.GetByCode("ECHECK")
        If my_paytype.AllowSchedule Then
            If IsEmployee() Or Settings.AllowScheduledPayments Then
                trSchedule.Visible = True
            End If
        End If
        If Not IsPostBack Then
            ' The picker starts at today, and the min and max attributes give the browser the same
            ' range that ScheduledDate enforces. MaxDate must therefore be set before this
            ' first-load call for the limit to reach the page.
            rdpScheduleDate.Value = FENRIZATime.Now.Date.ToShortDateString
            rdpScheduleDate.Attributes("min") = FENRIZATime.Now.Date.ToString("yyyy-MM-dd")
            rdpScheduleDate.Attributes("max") = MaxDate.ToString("yyyy-MM-dd")

            radChecking.Checked = True
            ' With no saved accounts, the control switches to new-account mode and disables the
            ' saved-account choice. An "N/A" item with an empty value is inserted ahead of the
            ' prompt, so the check submit handler's empty-value test rejects it.
            If accounts.Count() = 0 Then
                radAddNewAccount.Checked = True
                radAddNewAccount.CssClass &= " active"
                ddlAccounts.Enabled = False
                radSelectAccount.Enabled = False
                Dim NA As New System.Web.UI.WebControls.ListItem
                NA.Text = "N/A"
                NA.Value = ""
                NA.Selected = False
                ddlAccounts.Items.Insert(0, NA)
            Else
                radSelectAccount.Checked = True
                radSelectAccount.CssClass &= " active"
            End If
            ' The new-account entry table is shown only in new-account mode. The togglenewcheck
            ' handlers wired below change this in the browser afterwards.
            tablePayNowCheck.Style("display") = IIf(radAddNewAccount.Checked, "block", "none").ToString
        End If
        ' The link carries the current user's own ID, not the parent's.
        hlEditAccounts.NavigateUrl = String.Concat("~/ViewBankAccounts.aspx?uid=", DataLayer.CurrentUserID)

        radAddNewAccount.Attributes.Add("onclick", "togglenewcheck(1);")
        radSelectAccount.Attributes.Add("onclick", "togglenewcheck(0);")
    End Sub


    ''' <summary>
    ''' Validates the check form on the server. A saved selection is reloaded and its ownership
    ''' checked here; if that fails, the cache is cleared and the field checks are skipped, because
    ''' the Check* properties would otherwise dereference a missing account. Any message raises
    ''' ValidationError; no message raises PaymentSubmission with ECheck.
    ''' </summary>
    Private Sub btnSubmitCheck_Click(sender As Object, e As EventArgs) Handles btnSubmitCheck.Click
        UserPaymentMethod = UserPaymentMethods.ECheck
        Dim ready As Boolean = True
        Dim strResponse As String = String.Empty
        If Not radAddNewAccount.Checked Then
            ' In the normal layout index 0 is the prompt. The empty-value test covers the "N/A"
            ' item inserted when there are no saved accounts.
            If ddlAccounts.SelectedValue <> "" AndAlso ddlAccounts.SelectedIndex > 0 Then
                ' Unlike CurrentSelectedAccount, this path reports a foreign or missing account as
                ' an ordinary validation message instead of throwing.
                If _Selectedaccount Is Nothing Then _Selectedaccount = New cAccountInfo(DataLayer.DataBase, Globals)
                _Selectedaccount.Load(CInt(ddlAccounts.SelectedValue))
                Dim bOwnedAccount As Boolean
                If Not IsEmployee() AndAlso CurrentUser.IsSubUser Then
                    bOwnedAccount = (_Selectedaccount.UserID = CurrentUser.ParentId)
                Else
                    bOwnedAccount = (_Selectedaccount.UserID = CurrentUser.UserID)
                End If
                ' Clearing the cache makes any later read of CurrentSelectedAccount reload the
                ' record, and for a foreign account that read throws the SecurityException.
                If _Selectedaccount.ID <= 0 OrElse Not bOwnedAccount Then
                    _Selectedaccount = Nothing
                    strResponse &= "You must first select an account or create a new one.<br />"
                    ready = False
                End If
            Else
                strResponse &= "You must first select an account or create a new one.<br />"
                ready = False
            End If
        End If

        ' The field checks read through the Check* properties, so they apply equally to typed and
        ' saved details. A saved account with a bad routing number is reported too.
        If ready Then
            'Routing Number Validation 
            If (CheckRoutingNumber.Length <> 9) Or Not IsNumeric(CheckRoutingNumber) Then
                strResponse &= "A 9 Digit ABA/Routing Number is required.<br />"
            Else
                ' Only nine-character numeric values reach ValidRoutingNumber, so it never sees
                ' short or non-numeric input.
                If Not CheckingAccountEntry.ValidRoutingNumber(CheckRoutingNumber) Then
                    strResponse &= "The ABA/Routing Number is Invalid<br />"
                End If
            End If

            'AccountNumber
            If (CheckAccountNumber.Length = 0) Then
                strResponse &= "Account Number is required.<br />"
            End If

            'AccountHolderName
            If (CheckAccountHolderName.Length = 0) Then
                strResponse &= "Account Holder Name is required.<br />"
            End If

            ' The confirmation match applies only to typed numbers. Trimmed values are compared,
            ' so trailing spaces do not cause a mismatch.
            If radAddNewAccount.Checked Then
                If txtCheckAccountNumber.Text.Trim <> txtReenterAccount.Text.Trim Then
                    strResponse &= "Entered Account Numbers do not match!<br />"
                End If
            End If
        End If

        If strResponse <> "" Then
            ' Registers a call to the client-side ToggleOnlineEntry to run when the page comes
            ' back with the errors.
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "MaintainCheckInput", "<script type=""text/javascript"">ToggleOnlineEntry();</script>")
            RaiseEvent ValidationError(strResponse)
        Else
            'If payment type is check, pass the event back to the handler
            RaiseEvent PaymentSubmission(UserPaymentMethod)
        End If
    End Sub

    ''' <summary>
    ''' No server-side checks run here; the card fields go on as entered. ValidateCreditCardOption
    ''' is a separate public call.
    ''' </summary>
    Private Sub btnSubmitCreditCard_Click(sender As Object, e As EventArgs) Handles btnSubmitCreditCard.Click
        UserPaymentMethod = UserPaymentMethods.CreditCard
        RaiseEvent PaymentSubmission(UserPaymentMethod)
    End Sub

    ''' <summary>
    ''' Copies both the check values and the card values into the provider object, whatever method
    ''' was chosen. Reading the Check* properties requires new-account mode or a resolvable saved
    ''' account, even for card payments.
    ''' </summary>
    Public Sub FillOutPaymentProvidersObject(pPaymentProvider As PaymentProviders)
        With pPaymentProvider
            .UserPaymentMethod = UserPaymentMethod
            .CheckAccountHolderName = CheckAccountHolderName
            .CheckRoutingNumber = CheckRoutingNumber
            .CheckAccountNumber = CheckAccountNumber
            .CheckOrSavings = CheckOrSavings
            .CheckNumber = CheckNumber
            .CardNameOn = CardNameOn.Text.Trim
            .CardNumber = CardNumber.Text.Trim
            .CardCVV = CardCVV.Text.Trim
            .CardExpMonth = CardExpMonth.Text.Trim
            .CardExpYear = CardExpYear.Text.Trim
        End With
    End Sub

#Region "Temporary - New Echeck Processing Until Intel Updated"

    ''' <summary>
    ''' Validates the check fields and, without contacting any gateway, reports success with a
    ''' generated reference; it throws unless the PaymentStoreInfo setting is on. Each result is a
    ''' "|"-joined string split into an array: [0] "True" or "False", [1] messages, [2] payment
    ''' type, [3] last four account digits, [4] reference. Failures leave the later slots as empty
    ''' strings.
    ''' </summary>
    Public Function GenericToDatabase(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        'Remember to never include TEXTBOXVALUE and TEXTBOXOLDVALUE - these are special hidden fields
        'that need to be handled in JavaScript, not .NET because VIEWSTATE is disabled

        Dim DLayer As ExciseDataLayer = DataLayer
        Dim bolValid As Boolean = True
        Dim strResponse As String = ""
        Dim bolSuccess As Boolean = False
        If Not Settings.PaymentStoreInfo Then Throw New ApplicationException("Cannot use GenericToDatabase echeck handler if PaymentStoreInfo setting is off!")

        If UserPaymentMethod = UserPaymentMethods.ECheck Then
            'For QuickCheck check payments

            'AccountHolderName
            If (CheckAccountHolderName.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Account Holder Name is required.<br />"
            End If

            'ABA / BankRouting
            Dim iABARouting As Integer = CIntFromObj(CheckRoutingNumber.Trim)
            ' The routing number must be nine characters after trimming and convert to a non-zero
            ' integer. For example, "000000000" converts to 0 and is rejected, while a blank value
            ' gets the more specific "required" message.
            If (CheckRoutingNumber.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Routing Number is required.<br />"
            ElseIf (iABARouting = 0 Or CheckRoutingNumber.Trim.Length <> 9) Then
                bolValid = False
                strResponse = strResponse & "A valid 9 digit routing number is required.<br />"
            End If

            'AccountNumber
            If (CheckAccountNumber.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Account Number is required.<br />"
            End If

            If bolValid Then
                bolSuccess = True
                ' Seeding from a new GUID's hash gives a different sequence on each call, even for
                ' calls made within the same clock tick.
                Dim randomX As New Random(Guid.NewGuid().GetHashCode())

                ' Next(1, 999999) yields 1 to 999998, zero-padded to six digits, so 42 becomes
                ' "000042". The trailing "|" adds a sixth, empty element to the array.
                Return Split(bolSuccess.ToString & "|" & strResponse & "|" & "ECHECK".ToString & "|" & Right(CheckAccountNumber, 4) & "|" & randomX.Next(1, 999999).ToString("000000") & "|", "|")
            Else
                Return Split("False|Transaction Failed.  " & strResponse & "||||", "|")
            End If

        Else
            ' Any method other than ECheck is rejected without validation.
            Return Split("False|Transaction Type " & UserPaymentMethod & " not supported.||||", "|")
        End If

    End Function

#End Region

#Region "ManateRTL Specific Logic"
    ''' <summary>
    ''' Handles Manatee Processing - returns Array [0]return code, [1] Response, [2] CardType, [3] Last 4 acct num, [4] issue number.
    ''' </summary>
    Public Function ProcessManateeRTL( _
       ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal) As String()
        'Remember to never include TEXTBOXVALUE and TEXTBOXOLDVALUE - these are special hidden fields
        'that need to be handled in JavaScript, not .NET because VIEWSTATE is disabled

        Dim DLayer As ExciseDataLayer = DataLayer
        Dim cML As New FENRIZA.Shared.WelteZa.ManateeRTL
        Dim bolValid As Boolean = True
        Dim strResponse As String = ""
        Dim bolSuccess As Boolean = False
        ' The web service URL setting must be non-blank even for test requests, because this check
        ' runs before the test branch.
        If Settings.PaymentWebserviceURL.Trim = "" Then Throw New ApplicationException("No setting for PaymentWebserviceURL is database, cannot use payment")

        ' Test requests skip validation and never contact the service; they return a fixed success
        ' with "test1234" as the issue number. Right takes at most four characters, so a short or
        ' empty account number gives fewer digits.
        If bolTestRequest Then
            'FakeMaterial
            Return Split("True|The *test* transaction was successful|" & "ECHECK".ToString & "|" & _
                                                          Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else
            ''''''''''''''''''
            'End Test Section
            ''''''''''''''''''

            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                'For QuickCheck check payments

                'AccountHolderName
                If (CheckAccountHolderName.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Holder Name is required.<br />"
                End If

                'ABA / BankRouting
                If (CheckRoutingNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Routing Number is required.<br />"
                End If

                'AccountNumber
                If (CheckAccountNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Number is required.<br />"
                End If


                If bolValid Then

                    If cML Is Nothing Then
                        strResponse = strResponse & "Error loading the payment library, please check versions."
                        Return Split("False|" & strResponse & "<br />||||", "|")
                    End If

                    Try
                        ' The client's address is sent as the last argument, prefixed with "IP:".
                        ' The check number is passed as entered and may be empty.
                        Dim Payresult As Boolean = cML.ChargeECheck(CheckRoutingNumber,
                                                                    CheckAccountNumber,
                                                                    CheckNumber, 'Check number
                                                                    decAmount,
                                                                    CheckAccountHolderName,
                                                                    "IP:" & HttpContext.Current.Request.UserHostAddress)
                        If Payresult Then
                            bolSuccess = True
                        Else
                            ' On a decline the user sees both the friendly and the detailed error.
                            ' LogOnlyError is kept out of the displayed text and appears only in
                            ' the log lines.
                            strResponse &= "Your transaction was declined.  Below you can find more information regarding this result:<br />" &
                                            cML.FriendlyError & " - " &
                                            cML.DetailError
                            If cML.ErrorException IsNot Nothing Then
                                LogException(cML.ErrorException, cML.FriendlyError & ":" & cML.DetailError & ":" & cML.LogOnlyError, TraceEventType.Warning)
                            End If
                        End If

                        ' On both success and decline, the client's issue number fills slot [4];
                        ' only slot [0] tells the two apart.
                        Return Split(bolSuccess.ToString & "|" & strResponse & "|" & "ECHECK".ToString & "|" & Right(CheckAccountNumber, 4) & "|" & cML.IssueNumber.ToString, "|")
                    Catch exApi As Exception
                        'This exception catch will catch the USAePay Error and the Webservice Errors.
                        ' I could have a micr error here when I try the all space Routing Number
                        If exApi.Message.Contains("ERROR IN MICR") OrElse exApi.Message.Contains("Invalid Routing Number") Then
                            ' Messages containing either marker are treated as bad bank details
                            ' and get a user-facing explanation. All other exceptions are reported
                            ' as a communication failure with the raw exception text appended.
                            strResponse = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            LogException(exApi, "Failure Processing Online Payment MICR for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse & " - " & cML.LogOnlyError, TraceEventType.Error)
                            Return Split("False|" & strResponse & "||||", "|")
                        End If
                        LogException(exApi, "Failure Processing Online Payment for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse & " - " & cML.LogOnlyError, TraceEventType.Error)
                        strResponse = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & strResponse & "<br />" & exApi.Message & "||||", "|")
                    End Try
                End If
            End If
            ' Reached when validation failed or the method is not ECheck. In the latter case
            ' strResponse is empty, so only the generic prefix is returned.
            Return Split("False|Transaction Failed.  " & strResponse & "||||", "|")
        End If

    End Function
#End Region


#Region "PaySimple Specific Logic"

    ''' <summary>
    ''' Charges a check through the gateway client, configured from the SourceKey, PIN and SandBox
    ''' settings. Test requests return a fixed success without contacting the gateway. Results use
    ''' the same five-slot "|" array as the other processors, with the gateway's reference number in
    ''' slot [4].
    ''' </summary>
    Public Function ProcessPaySimpleTransaction( _
        ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        'Remember to never include TEXTBOXVALUE and TEXTBOXOLDVALUE - these are special hidden fields
        'that need to be handled in JavaScript, not .NET because VIEWSTATE is disabled

        Dim DLayer As ExciseDataLayer = DataLayer
        Dim uSAePay As New USAePayAPI.USAePay
        Dim bolValid As Boolean = True
        Dim strResponse As String = ""
        Dim bolSuccess As Boolean = False

        uSAePay.SourceKey = DLayer.Settings.SourceKey
        uSAePay.Pin = DLayer.Settings.PIN
        uSAePay.UseSandbox = Settings.SandBox

        If bolTestRequest Then
            'FakeMaterial
            Return Split("True|The *test* transaction was successful|" & "ECHECK".ToString & "|" & _
                                                          Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else
            ''''''''''''''''''
            'End Test Section
            ''''''''''''''''''

            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                'For QuickCheck check payments

                'AccountHolderName
                If (CheckAccountHolderName.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Holder name is required.<br />"
                End If

                'ABA / BankRouting
                If (CheckRoutingNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Routing Number is required.<br />"
                End If

                'AccountNumber
                If (CheckAccountNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Number is required.<br />"
                End If

                If bolValid Then
                    uSAePay.CardHolder = CheckAccountHolderName


                    uSAePay.CheckRouting = CheckRoutingNumber
                    uSAePay.CheckAccount = CheckAccountNumber
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    'Populate the billing address
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim oUser As cUser = Globals.Users(CurrentUser.UserID)
                    ' Billing details come from the current user's own record, even for sub-users
                    ' whose bank accounts belong to the parent.
                    uSAePay.BillingCity = oUser.City
                    uSAePay.BillingCountry = oUser.UserCountry
                    uSAePay.BillingPhone = oUser.Phone
                    uSAePay.BillingStreet = oUser.Address1
                    uSAePay.BillingStreet2 = oUser.Address2
                    uSAePay.BillingState = oUser.State
                    uSAePay.BillingZip = oUser.Zip

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    'Populate the extended Transaction section
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    uSAePay.Amount = decAmount
                    uSAePay.CustID = DLayer.CurrentUser.UserCode
                    uSAePay.IgnoreDupe = False      'Don't ignore them
                    uSAePay.ClientIP = (HttpContext.Current.Request.UserHostAddress)
                    ' CheckOrSavings returns only "SAVINGS" or "CHECKING". The description is
                    ' therefore "Saving #" plus the check number for savings and "Check #" plus it
                    ' otherwise, as in "Check #1001".
                    uSAePay.AccountType = CheckOrSavings
                    If uSAePay.AccountType.ToLower.StartsWith("s") Then
                        uSAePay.Description = "Saving #" & CheckNumber
                    Else
                        uSAePay.Description = "Check #" & CheckNumber
                    End If

                    Try
                        ' A paymentOption of "CREDITCARD" runs a sale. Any other value, including
                        ' Nothing, sets the "check" command and calls Process.
                        If paymentOption = "CREDITCARD" Then
                            uSAePay.Sale()
                        Else
                            uSAePay.Command = "check"
                            uSAePay.Process()
                        End If

                        ' Only result code "A" counts as approved. Every other code becomes a
                        ' decline message built from the gateway's error code and error message.
                        Select Case uSAePay.ResultCode.ToString
                            Case "A"
                                bolSuccess = True
                            Case Else
                                strResponse = strResponse & "Your transaction was declined.  Below you can find more information regarding this result:<br />" & _
                                              uSAePay.ErrorCode.ToString & " - " & _
                                              uSAePay.ErrorMesg.ToString

                        End Select

                        ' Slot [2] is "ECHECK" even when the sale branch ran.
                        Return Split(bolSuccess.ToString & "|" & strResponse & "|" & "ECHECK".ToString & "|" & Right(CheckAccountNumber, 4) & "|" & uSAePay.RefNum.ToString, "|")
                    Catch exApi As Exception
                        'This exception catch will catch the USAePay Error and the Webservice Errors.
                        ' I could have a micr error here when I try the all space Routing Number
                        If exApi.Message.Contains("ERROR IN MICR") OrElse exApi.Message.Contains("Invalid Routing Number") Then
                            ' A routing or MICR failure is logged as a warning, while other
                            ' exceptions are logged as errors.
                            strResponse = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            LogException(exApi, "Failure Processing Online Payment for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse, TraceEventType.Warning)
                            Return Split("False|" & strResponse & "||||", "|")
                        End If
                        LogException(exApi, "Failure Processing Online Payment for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse, TraceEventType.Error)
                        strResponse = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & strResponse & "<br />" & exApi.Message & "||||", "|")
                    End Try
                End If
            End If
            Return Split("False|Transaction Failed.  " & strResponse & "||||", "|")
        End If
    End Function

#End Region

#Region "NCOurt Service Specific Logic"

    ''' <summary>
    ''' Follows ProcessPaySimpleTransaction step for step: the same client setup, validation,
    ''' billing fields, result-code handling, exception branches and five-slot result array.
    ''' </summary>
    Public Function ProcessNCourtTransaction( _
    ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        'Remember to never include TEXTBOXVALUE and TEXTBOXOLDVALUE - these are special hidden fields
        'that need to be handled in JavaScript, not .NET because VIEWSTATE is disabled

        Dim DLayer As ExciseDataLayer = DataLayer
        Dim uSAePay As New USAePayAPI.USAePay
        Dim bolValid As Boolean = True
        Dim strResponse As String = ""
        Dim bolSuccess As Boolean = False

        uSAePay.SourceKey = DLayer.Settings.SourceKey
        uSAePay.Pin = DLayer.Settings.PIN
        uSAePay.UseSandbox = Settings.SandBox

        If bolTestRequest Then
            'FakeMaterial

            'Here is what is passed...
            '' INPUT INDEX 0: BOOLEAN (TestResult.ToString) 
            '' INPUT INDEX 1: STRING (ResponseError + ResponseCode)
            '' INPUT INDEX 2: CARDTYPE
            '' INPUT INDEX 3: LAST 4 NUMBERS OF CARD
            '' INPUT INDEX 4: AUTH CODE

            Return Split("True|The *test* transaction was successful|" & "ECHECK".ToString & "|" & _
                                                          Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else
            ''''''''''''''''''
            'End Test Section
            ''''''''''''''''''

            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                'For QuickCheck check payments

                'AccountHolderName
                If (CheckAccountHolderName.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Holder name is required.<br />"
                End If

                'ABA / BankRouting
                If (CheckRoutingNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Routing Number is required.<br />"
                End If

                'AccountNumber
                If (CheckAccountNumber.Length = 0) Then
                    bolValid = False
                    strResponse = strResponse & "Account Number is required.<br />"
                End If

                If bolValid Then
                    uSAePay.CardHolder = CheckAccountHolderName

                    uSAePay.CheckRouting = CheckRoutingNumber
                    uSAePay.CheckAccount = CheckAccountNumber

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    'Populate the billing address
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    Dim oUser As cUser = Globals.Users(CurrentUser.UserID)
                    uSAePay.BillingCity = oUser.City
                    uSAePay.BillingCountry = oUser.UserCountry
                    uSAePay.BillingPhone = oUser.Phone
                    uSAePay.BillingStreet = oUser.Address1
                    uSAePay.BillingStreet2 = oUser.Address2
                    uSAePay.BillingState = oUser.State
                    uSAePay.BillingZip = oUser.Zip

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    'Populate the extended Transaction section
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                    uSAePay.Amount = decAmount
                    uSAePay.CustID = DLayer.CurrentUser.UserCode
                    uSAePay.IgnoreDupe = False      'Don't ignore them
                    uSAePay.ClientIP = (HttpContext.Current.Request.UserHostAddress)
                    uSAePay.AccountType = CheckOrSavings
                    If uSAePay.AccountType.ToLower.StartsWith("s") Then
                        uSAePay.Description = "Saving #" & CheckNumber
                    Else
                        uSAePay.Description = "Check #" & CheckNumber
                    End If

                    Try

                        If paymentOption = "CREDITCARD" Then
                            uSAePay.Sale()
                        Else

                            uSAePay.Command = "check"
                            uSAePay.Process()

                        End If

                        Select Case uSAePay.ResultCode.ToString
                            Case "A"
                                bolSuccess = True
                            Case Else
                                strResponse = strResponse & "Your transaction was declined.  Below you can find more information regarding this result:<br />" & _
                                              uSAePay.ErrorCode.ToString & " - " & _
                                              uSAePay.ErrorMesg.ToString

                        End Select

                        Return Split(bolSuccess.ToString & "|" & strResponse & "|" & "ECHECK".ToString & "|" & Right(CheckAccountNumber, 4) & "|" & uSAePay.RefNum.ToString, "|")
                    Catch exApi As Exception
                        'This exception catch will catch the USAePay Error and the Webservice Errors.
                        ' I could have a micr error here when I try the all space Routing Number
                        If exApi.Message.Contains("ERROR IN MICR") OrElse exApi.Message.Contains("Invalid Routing Number") Then
                            strResponse = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            LogException(exApi, "Failure Processing Online Payment for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse, TraceEventType.Warning)
                            Return Split("False|" & strResponse & "||||", "|")
                        End If
                        LogException(exApi, "Failure Processing Online Payment for User " & CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & strResponse, TraceEventType.Error)
                        strResponse = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & strResponse & "<br />" & exApi.Message & "||||", "|")
                    End Try
                End If
            End If
            Return Split("False|Transaction Failed.  " & strResponse & "||||", "|")
        End If
    End Function

#End Region

#Region "AuthorizeNet Specific Logic"

    ''' <summary>
    ''' Builds a form-encoded post for the gateway from either the card fields or the check fields,
    ''' sends it, and reads the delimited reply. It returns the five-slot array: success flag,
    ''' message, "CREDIT" or "ECHECK", last four digits and transaction ID. When validation fails,
    ''' no request is sent and slot [0] is "False".
    ''' </summary>
    Public Function ProcessAuthorizeNetTransaction( _
    ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal) As String()

        Dim DLayer As ExciseDataLayer = DataLayer

        Dim bolValid As Boolean = True
        Dim strResponse As String = ""
        Dim bolSuccess As Boolean = False
        Dim strLast4AccountNumber As String = ""
        Dim strURL As String = ""
        Dim strWhatToSubmit As String = ""
        ' These fixed protocol fields go with every request: the version, a delimited reply using
        ' "|" as delimiter, and no relay response. The matching strDelimChar is what lets the
        ' reply be split below.
        Dim strVersion As String = "3.1"
        Dim strDelimData As String = "TRUE"
        Dim strDelimChar As String = "|"
        Dim strRelayResponse As String = "FALSE"

        Dim strLoginID As String = DLayer.Settings.AuthorizeNetLogin
        Dim strTransactionKey As String = DLayer.Settings.AuthorizeNetTransactionKey

        ' Boolean.ToString gives "True" or "False", upper-cased here to "TRUE" or "FALSE" for the
        ' test-request field.
        Dim strTestRequest As String = bolTestRequest.ToString.ToUpper   '"FALSE"
        Dim strAmount As String = decAmount.ToString
        Dim strCCMethod As String = "CC"
        Dim strECMethod As String = "ECHECK"
        Dim strTransactionType As String = "AUTH_CAPTURE"
        Dim strIssueNumber As String = ""
        Dim strTypeOfPayment As String = ""

        ' The test flag both selects the test endpoint and sets the test-request field.
        If bolTestRequest Then
            strURL = "https://test.authorize.net/gateway/transact.dll"
        Else
            strURL = "https://secure.authorize.net/gateway/transact.dll"
        End If

        ' Field values are appended as they stand and joined with "&". The credential and protocol
        ' fields come first; method-specific fields are added below only when validation passes.
        strWhatToSubmit = strWhatToSubmit & "x_login=" & strLoginID
        strWhatToSubmit = strWhatToSubmit & "&x_tran_key=" & strTransactionKey
        strWhatToSubmit = strWhatToSubmit & "&x_type=" & strTransactionType
        strWhatToSubmit = strWhatToSubmit & "&x_amount=" & strAmount
        strWhatToSubmit = strWhatToSubmit & "&x_delim_data=" & strDelimData
        strWhatToSubmit = strWhatToSubmit & "&x_delim_char=" & strDelimChar
        strWhatToSubmit = strWhatToSubmit & "&x_relay_response=" & strRelayResponse
        strWhatToSubmit = strWhatToSubmit & "&x_test_request=" & strTestRequest
        strWhatToSubmit = strWhatToSubmit & "&x_version=" & strVersion

        Dim strResponses() As String


        If UserPaymentMethod = UserPaymentMethods.CreditCard Then

            strTypeOfPayment = "CREDIT"

            'Credit Card Name
            Dim strCCName As String = CardNameOn.Text
            Dim strCCNumber As String = CardNumber.Text
            Dim strCCV As String = CardCVV.Text
            Dim strCC_CCV_Month As String = CardExpMonth.Text
            Dim strCC_CCV_Year As String = CardExpYear.Text


            ' The card checks are length-based: the name needs at least 2 characters, the number
            ' at least 12 and the CVV at least 3, and the year must be exactly 4. The last four
            ' digits are captured only when the number passes.
            If (strCCName.Length < 2) Then
                bolValid = False
                strResponse = strResponse & "Name on Card is required.<br />"
            End If

            If (strCCNumber.Length < 12) Then
                bolValid = False
                strResponse = strResponse & "Card Number is required.<br />"
            Else
                strLast4AccountNumber = Right(strCCNumber, 4)
            End If

            If (strCCV.Length < 3) Then
                bolValid = False
                strResponse = strResponse & "CVV is required.<br />"
            End If

            'Make sure that a version is displayed on the webpage rather than a paste version
            'For Visa and Mastercard, this number is located on the back of the credit card.
            'This second card code visual compliance requirement applies only to MasterCard, Visa, Discover, and American Express.
            'This code is your three- or four-digit card validation code.
            'In the VISA card, the card validation code comprises the last three digits in the signature area on the reverseside of the card.
            'It usually appears after and to the right of your card account number.
            'In MasterCard, it usually appears after and to the right of the signature area.
            'This is often referred to as the CVC or CVC2 code.

            'For American Express, the code is a 4-digit unembossed number printed above the account number on the face of all cards. For American Express, the code is called the Card Identification(CID).

            If (strCC_CCV_Month.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Expiration Date (Month) is required.<br />"
            ElseIf strCC_CCV_Month.Length = 1 Then
                ' A one-digit month is zero-padded so the expiry is always MMYYYY. For example,
                ' month "3" with a four-digit year YYYY gives "03YYYY".
                strCC_CCV_Month = "0" & strCC_CCV_Month
            End If


            If Not (strCC_CCV_Year.Length = 4) Then
                bolValid = False
                strResponse = strResponse & "Expiration Date (Year) is required.<br />"
            End If


            If bolValid Then
                'Credit Card Support
                strWhatToSubmit = strWhatToSubmit & "&x_method=" & strCCMethod
                'Card Number
                strWhatToSubmit = strWhatToSubmit & "&x_card_num=" & strCCNumber
                'Experation Date
                strWhatToSubmit = strWhatToSubmit & "&x_exp_date=" & strCC_CCV_Month & strCC_CCV_Year
                'CCV Number
                strWhatToSubmit = strWhatToSubmit & "&x_card_code=" & strCCV


            End If
        ElseIf UserPaymentMethod = UserPaymentMethods.ECheck Then

            'For Authorize.Net only:
            'WEB - For an authorized and Validated debit from a customer’s checking, business checking, or savings account conducted electronically and for payments initiated via the Web.
            'Note: For Authorize.Net users only, if you select WEB as the option in the x_echeck_type field, you must also include the x_bank_check_number... for all QuickCheck check transactions. 
            strTypeOfPayment = "ECHECK"
            Dim strABARouting As String = CheckRoutingNumber
            Dim strAccountNumber As String = CheckAccountNumber
            Dim strACCOUNTTYPE As String = CheckOrSavings
            Dim strBANKNAME As String = ""
            ' The bank name comes from the textbox when adding a new account and from the saved
            ' record otherwise. It stays empty when no saved account resolves, and an empty name
            ' fails validation below.
            If radAddNewAccount.Checked Then
                strBANKNAME = txtBankName.Text.Trim
            ElseIf CurrentSelectedAccount IsNot Nothing Then
                strBANKNAME = If(CurrentSelectedAccount.BankName, "").Trim
            End If
            Dim strBANKACCOUNTNAME As String = CheckAccountHolderName
            ' "WEB" is the default check type; the Select below changes it to "CCD" only for
            ' "BUSINESSCHECKING".
            Dim strEcheckType As String = "WEB"

            'ABA / BankRouting
            If (strABARouting.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Routing Number is required.<br />"
            End If

            If (strAccountNumber.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Account Number is required.<br />"
            Else
                strLast4AccountNumber = Right(strAccountNumber, 4)
            End If

            If (strACCOUNTTYPE.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Account Type is required.<br />"
            Else
                Select Case strACCOUNTTYPE
                    Case "CHECKING" ' "CCD-DEBITS-Checking"
                    Case "BUSINESSCHECKING" ' "CCD-DEBITS-BusinessChecking"
                        strEcheckType = "CCD"
                    Case "SAVINGS" ' "CCD-DEBITS-Savings"
                End Select
            End If

            'BankName
            If (strBANKNAME.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Bank Name is required.<br />"
            End If

            'BankAccountName
            If (strBANKACCOUNTNAME.Length = 0) Then
                bolValid = False
                strResponse = strResponse & "Account Name is required.<br />"
            End If

            If bolValid Then

                strWhatToSubmit = strWhatToSubmit & "&x_method=" & strECMethod
                strWhatToSubmit = strWhatToSubmit & "&x_bank_aba_code=" & strABARouting
                strWhatToSubmit = strWhatToSubmit & "&x_bank_acct_num=" & strAccountNumber
                strWhatToSubmit = strWhatToSubmit & "&x_bank_name=" & strBANKNAME 'Bank Name is a Requirement
                strWhatToSubmit = strWhatToSubmit & "&x_bank_acct_name=" & strBANKACCOUNTNAME
                strWhatToSubmit = strWhatToSubmit & "&x_echeck_type=" & strEcheckType

            End If
        Else
            bolValid = False
            strResponse = "No payment method has been selected.<br>"
        End If

        ' Only validated requests are sent. Otherwise the function falls through to the final
        ' return with the messages gathered so far.
        If bolValid Then
            'Begin the connection
            Dim sqlWriter As IO.StreamWriter = Nothing

            Dim objHttp As Net.HttpWebRequest = Net.WebRequest.Create(strURL)
            objHttp.Method = "POST"
            objHttp.ContentLength = strWhatToSubmit.Length
            objHttp.ContentType = "application/x-www-form-urlencoded"

            ''' Submit the form to the Authorize.Net server

            Try
                ' Closing the writer in Finally flushes the body and closes the request stream
                ' before GetResponse is called. The catch rethrows, so network errors reach the
                ' caller as exceptions rather than as a "False" result.
                sqlWriter = New IO.StreamWriter(objHttp.GetRequestStream())
                sqlWriter.Write(strWhatToSubmit)
            Catch ex As Exception
                Throw
            Finally
                If sqlWriter IsNot Nothing Then sqlWriter.Close()
            End Try

            ''' Retrieve the response from the direct post

            Dim objHttpResponse As Net.HttpWebResponse = _
                CType(objHttp.GetResponse(), Net.HttpWebResponse)

            Dim objHttpStream As IO.Stream = objHttpResponse.GetResponseStream()
            Dim objHttpEncode As Text.Encoding = Text.Encoding.GetEncoding("utf-8")
            Dim objHttpStreamReader As New _
                IO.StreamReader(objHttpStream, objHttpEncode)

            ' The reply is split on the same "|" sent as x_delim_char. Fields 0 to 6 are read by
            ' position: response code, subcode, reason code, reason text, approval code, AVS code
            ' and transaction ID. A reply with fewer than seven fields throws an
            ' IndexOutOfRangeException here.
            strResponses = objHttpStreamReader.ReadToEnd().Split(strDelimChar)

            ''' Assign the response to the string array

            Dim strResponseCode As String = strResponses(0)
            Dim strResponseSubCode As String = strResponses(1)
            Dim strResponseReasonCode As String = strResponses(2)
            Dim strResponseReasonText As String = "<li>" & strResponses(3) & "<br />"
            Dim strApprovalCode As String = strResponses(4)
            Dim strAVSResultCode As String = ""
            Dim strAVSCode As String = strResponses(5)
            Dim strTransactionID As String = strResponses(6)


            ' The transaction ID becomes slot [4] of the result, whatever the outcome.
            strIssueNumber = strTransactionID


            ' Only AVS codes A, B and E add an explanation; any other code adds nothing to the
            ' message.
            Select Case strAVSCode
                Case "A"
                    strAVSResultCode &= "<li>Address (Street) matches, Zip does not.<br />"

                Case "B"
                    strAVSResultCode &= "<li>Address information not provided for AVS check.<br />"

                Case "E"
                    strAVSResultCode &= "<li>AVS error.<br />"
            End Select

            ''' Close the objects

            objHttpStreamReader.Close()
            objHttpStream.Close()
            objHttpResponse.Close()

            ''' Assign the custom page content

            If strResponseCode = "1" Then
                ' Response code "1" is the only success. "2", "3" and any other code all produce
                ' the same not-approved message with the reason text and the AVS note.
                strResponse = "The transaction has been completed successfully.<br />"
                bolSuccess = True
            ElseIf strResponseCode = "2" Then
                strResponse = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAVSResultCode
            ElseIf strResponseCode = "3" Then
                strResponse = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAVSResultCode
            Else
                strResponse = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAVSResultCode
            End If
        End If

        ' strLast4AccountNumber holds at most four characters already. It is empty when the number
        ' failed validation or no payment method was chosen.
        Return Split(bolSuccess.ToString & "|" & strResponse & "|" & strTypeOfPayment & "|" & Right(strLast4AccountNumber, 4) & "|" & strIssueNumber, "|")
    End Function
#End Region

    ''' <summary>
    ''' Packs the holder name, routing number, account number and check number into one string with
    ''' the payment's MakeOtherDatastring. That string is stored on the payment through
    ''' SetEncryptedData with the site-wide DataEncryptionKey. The Check* preconditions apply:
    ''' new-account mode or a resolvable saved account.
    ''' </summary>
    Public Function SetCheckPaymentAccountData(ByRef pPayment As cPayment) As Boolean
        pPayment.SetEncryptedData(pPayment.MakeOtherDatastring(CheckAccountHolderName, CheckRoutingNumber, CheckAccountNumber, CheckNumber), ExciseWebGlobal.DataEncryptionKey)
    End Function

End Class
