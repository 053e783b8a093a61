Option Compare Text
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.PaymentProviders
Imports FENRIZA.Shared.WelteZa
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting.ExciseDataLayer
Imports FENRIZALib
Imports fenriza.Shared
Partial Class UserPaymentOptions
    Inherits ExciseWebControl

    ''' <summary>
    ''' Raised by both submit buttons once the chosen method has passed this control's checks; the
    ''' host page receives the method and performs the actual charge.
    ''' </summary>
    Public Delegate Sub PaymentSubmissionEventHandler(ByVal pPaymentMethod As UserPaymentMethods)
    Public Event PaymentSubmission As PaymentSubmissionEventHandler

    ''' <summary>
    ''' Raised with no arguments when the external-API pay link is clicked, so the host page can
    ''' hand the payment off to that provider.
    ''' </summary>
    Public Delegate Sub PaymentSubmissionExternalApiEventHandler()
    Public Event PaymentSubmissionExternalApi As PaymentSubmissionExternalApiEventHandler

    ''' <summary>
    ''' Supplied by the host page. When it is unset or returns False, ValidateCreditCardOption
    ''' checks the typed card fields; when it returns True, only a pin pad selection is required.
    ''' </summary>
    Public Property IsPinPad As Func(Of Boolean)

    ''' <summary>
    ''' Carries every validation message from one submit attempt, joined with HTML line breaks so
    ''' the host can show them as a block.
    ''' </summary>
    Public Delegate Sub ValidationErrorEventHandler(ByVal psErrorText As String)
    Public Event ValidationError As ValidationErrorEventHandler
    ''' <summary>
    ''' When True for a non-employee, Page_Load hides the pay-now-online and by-mail rows.
    ''' </summary>
    Public Property License As Boolean

    ''' <summary>
    ''' Validates the eCheck inputs in stages and then raises exactly one event: ValidationError if
    ''' any message was collected, otherwise PaymentSubmission.
    ''' </summary>
    Private Sub btnSubmitCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmitCheck.Click
        ' The method is set before validating so that the ACH check below and any later
        ' GetAccountInfo or provider call see ECheck, even if validation fails.
        UserPaymentMethod = UserPaymentMethods.ECheck
        Dim bValid As Boolean = True
        Dim sErrors As String = String.Empty
        ' Ownership is only checked for a saved account; a new account is checked field by field
        ' further down.
        If radAddNewAccount.Checked = False Then
            ' Index 0 is the placeholder that PopulateUserAccountDropDown inserts, so only an
            ' index above 0 with a non-empty value names a real saved account.
            If ddlAccounts.SelectedValue <> "" AndAlso ddlAccounts.SelectedIndex > 0 Then
                ' Reuses any cached account object and reloads it with the posted ID, so the
                ' properties below read the account the user just picked.
                If _Selectedaccount Is Nothing Then _Selectedaccount = New cAccountInfo(DataLayer.DataBase, Globals)
                _Selectedaccount.Load(CType(ddlAccounts.SelectedValue, Integer))
                Dim bAccountOwned As Boolean
                ' A non-employee sub-user acts on the parent's accounts, so ownership is compared
                ' against ParentId. Employees and top-level users are compared against their own
                ' UserID.
                If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then
                    bAccountOwned = (_Selectedaccount.UserID = ExciseWebGlobal.CurrentUser.ParentId)
                Else
                    bAccountOwned = (_Selectedaccount.UserID = ExciseWebGlobal.CurrentUser.UserID)
                End If
                ' A foreign account is dropped from the cache and reported with the same message
                ' as "nothing selected", so CurrentSelectedAccount cannot later return it.
                If Not bAccountOwned Then
                    _Selectedaccount = Nothing
                    sErrors &= "You must first select an account or create a new one." & "<br />"
                    bValid = False
                End If
            Else
                sErrors &= "You must first select an account or create a new one." & "<br />"
                bValid = False
            End If
        End If
        If bValid Then
            ' Runs only once account selection has passed. A non-empty return is treated as an
            ' error message and blocks all field checks.
            Dim ssCheckError As String = DataLayerHelper.VerifyAchEnabled(UserPaymentMethod.ToString())
            If ssCheckError <> String.Empty Then
                sErrors &= ssCheckError
                bValid = False
            End If
        End If
        If bValid Then
            ' Format comes first: for example "12345678" has 8 characters and gets the 9-digit
            ' message, and the checksum test on the next branch is skipped. `Or` evaluates both
            ' sides, which is harmless here.
            If (CheckRoutingNumber.Length <> 9) Or Not IsNumeric(CheckRoutingNumber) Then
                sErrors &= "A 9 Digit ABA/Routing Number is required." & "<br />"
            Else
                ' Reached only for a 9-character numeric value; for example a 9-digit number that
                ' fails this test yields the "Invalid" message instead.
                If Not CheckingAccountEntry.ValidRoutingNumber(CheckRoutingNumber) Then
                    sErrors &= "The ABA/Routing Number is Invalid" & "<br />"
                End If
            End If
            ' With a saved account these values come from the stored record, so an empty stored
            ' field also blocks submission.
            If CheckAccountNumber.Length = 0 Then
                sErrors &= "Account Number is required." & "<br />"
            End If
            If CheckAccountHolderName.Length = 0 Then
                sErrors &= "Account Holder Name is required." & "<br />"
            End If
            If radAddNewAccount.Checked Then
                ' The re-entry match applies only to a newly typed account. Because of Option
                ' Compare Text, this comparison ignores letter case; surrounding spaces are
                ' trimmed.
                If txtCheckAccountNumber.Text.Trim <> txtReenterAccount.Text.Trim Then
                    sErrors &= "Entered Account Numbers do not match!" & "<br />"
                End If
            End If
        End If
        If sErrors <> "" Then
            ' The startup script calls ToggleOnlineEntry after the postback so the check entry
            ' area is shown again along with the errors.
            Page.ClientScript.RegisterStartupScript(Me.GetType(), "MaintainCheckInput", "<script type=""text/javascript"">ToggleOnlineEntry();</script>")
            RaiseEvent ValidationError(sErrors)
        Else
            RaiseEvent PaymentSubmission(UserPaymentMethod)
        End If
    End Sub

    ''' <summary>
    ''' Card submissions are not validated here. The host page is expected to call
    ''' ValidateCreditCardOption or a provider method, which check the card fields themselves.
    ''' </summary>
    Private Sub btnSubmitCreditCard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmitCreditCard.Click
        UserPaymentMethod = UserPaymentMethods.CreditCard
        RaiseEvent PaymentSubmission(UserPaymentMethod)
    End Sub

    ''' <summary>
    ''' Read in Page_Load to show or hide the whole payment options table; it defaults to shown.
    ''' </summary>
    Private _DisplayPaymentOptions As Boolean = True

    ''' <summary>
    ''' Backing store for UserPaymentMethod and PaymentType. It starts as CreditCard until a submit
    ''' handler changes it.
    ''' </summary>
    Private _PaymentMethod As UserPaymentMethods = UserPaymentMethods.CreditCard

    ''' <summary>
    ''' Initialised to today's date when the control is constructed. It caps both the date picker
    ''' and ScheduledDate.
    ''' </summary>
    Private _MaxDate As Date = FENRIZALib.FENRIZATime.Now.Date()
    Public Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
        Set(ByVal value As Date)
            ' Only dates after today are accepted. Setting today or an earlier date is ignored,
            ' and the previous value stays.
            If value > FENRIZALib.FENRIZATime.Now.Date Then
                _MaxDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clamps the picked date to the range from today to MaxDate. For example, with MaxDate on the
    ''' 20th and the picker posting the 25th, it logs a warning, sets InvalidScheduleDateSelected
    ''' and returns the 20th.
    ''' </summary>
    Public ReadOnly Property ScheduledDate() As Date
        Get
            ' The posted picker value is read directly, so it may lie outside the MinDate and
            ' MaxDate limits set in PopulateUserAccountDropDown.
            Dim toret As Date = FENRIZALib.Conversion.CDateFromObj(rdpScheduleDate.Value)
            ' Both sides are compared as dates only, so any time-of-day part of the picked value
            ' is ignored here.
            If toret.Date > MaxDate Then
                ExciseWebGlobal.LogMessage("Somehow User " & DataLayer.GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " " & ExciseWebGlobal.CurrentUser.UserID & " set Scheduled Date beyond max date of " & MaxDate.ToString() & " (set to: " & toret.ToString() & ") on Payment Page.  The Scheduled Date was reset to Max Date to prevent exploit.", Nothing, TraceEventType.Warning, False)
                InvalidScheduleDateSelected = True
                toret = MaxDate
            End If
            ' A date in the past becomes today. This runs after the MaxDate clamp, so the result
            ' is never earlier than today.
            If toret.Date < FENRIZALib.FENRIZATime.Now.Date Then toret = FENRIZALib.FENRIZATime.Now.Date
            Return toret
        End Get
    End Property

    ''' <summary>
    ''' Set only by ScheduledDate when it clamps a too-late date. Nothing in this class resets it to
    ''' False.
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
    ''' Maps the current method to the code string used for payment types. Any method other than the
    ''' three listed gives an empty string.
    ''' </summary>
    Public ReadOnly Property PaymentType As String
        Get
            Select Case _PaymentMethod
                Case UserPaymentMethods.CreditCard
                    Return "CREDIT"
                Case UserPaymentMethods.ECheck
                    Return "ECHECK"
                Case UserPaymentMethods.ACH
                    Return "ACH"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Shared cache written by btnSubmitCheck, CurrentSelectedAccount and GetAccountInfo. Whatever
    ''' is stored here is what the Check* properties read in saved-account mode.
    ''' </summary>
    Private _Selectedaccount As cAccountInfo
    ''' <summary>
    ''' Loads the dropdown's account lazily and only once per request. It returns Nothing when "add
    ''' new account" is chosen, no positive ID is selected, or the load yields an ID of 0 or less.
    ''' </summary>
    Public ReadOnly Property CurrentSelectedAccount() As cAccountInfo
        Get
            If _Selectedaccount Is Nothing Then
                Dim AID As Integer = FENRIZALib.Conversion.CIntFromObj(ddlAccounts.SelectedValue)
                ' The dropdown value is converted to an integer, and the load happens only for a
                ' positive ID while the saved-account option is chosen.
                If AID > 0 AndAlso radAddNewAccount.Checked = False Then
                    _Selectedaccount = New cAccountInfo(DataLayer.DataBase, Globals)
                    _Selectedaccount.Load(AID)
                    ' A non-positive ID after loading is taken as "not found", so the cache stays
                    ' empty and callers get Nothing.
                    If _Selectedaccount.ID <= 0 Then
                        _Selectedaccount = Nothing
                    Else
                        ' The owner must be the parent for a non-employee sub-user, otherwise the
                        ' current user. A mismatch throws SecurityException to every caller,
                        ' including the Check* property getters.
                        If _Selectedaccount.UserID <> If(Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser, ExciseWebGlobal.CurrentUser.ParentId, ExciseWebGlobal.CurrentUser.UserID) Then
                            Throw New System.Security.SecurityException("Attempted to use Bank Account Info of another User.  Information Logged.  " & ExciseWebGlobal.CurrentUser.UserLogin & " (" & ExciseWebGlobal.CurrentUser.UserID & ") tried to use account beloginging to UID: " & _Selectedaccount.UserID)
                        End If
                    End If
                Else
                    _Selectedaccount = Nothing
                End If
            End If
            Return _Selectedaccount
        End Get
    End Property

    ''' <summary>
    ''' Setting this changes PaymentType and selects the branch taken in each Process* method and in
    ''' GenericToDatabase.
    ''' </summary>
    Public Property UserPaymentMethod() As UserPaymentMethods
        Get
            Return _PaymentMethod
        End Get
        Set(ByVal value As UserPaymentMethods)
            _PaymentMethod = value
        End Set
    End Property


    ''' <summary>
    ''' Read once in Page_Load, so it must be set before the control loads to take effect on that
    ''' request.
    ''' </summary>
    Public Property DisplayPaymentOptions() As Boolean
        Get
            Return _DisplayPaymentOptions
        End Get
        Set(ByVal value As Boolean)
            _DisplayPaymentOptions = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as the other Check* properties. In new-account mode it returns the text box;
    ''' otherwise it returns the saved account's value, or an empty string when there is no account.
    ''' </summary>
    Public Property CheckAccountHolderName() As String
        Get
            ' Because of this branch, the setter below affects the getter only in new-account
            ' mode.
            If radAddNewAccount.Checked Then
                Return txtAccountHolderName.Text
            Else
                Dim toret As String = String.Empty
                If CurrentSelectedAccount IsNot Nothing Then toret = CurrentSelectedAccount.AccountHolderName
                Return toret
            End If
        End Get
        Set(ByVal value As String)
            ' The setter always writes the text box, even when a saved account is selected and the
            ' getter ignores that box.
            txtAccountHolderName.Text = value
        End Set
    End Property


    ''' <summary>
    ''' Returns the typed routing number for a new account, otherwise the saved account's ABA
    ''' routing value. It is empty when no account can be resolved.
    ''' </summary>
    Public Property CheckRoutingNumber() As String
        Get
            If radAddNewAccount.Checked Then
                Return txtCheckRoutingNumber.Text
            Else
                Dim toret As String = String.Empty
                If CurrentSelectedAccount IsNot Nothing Then toret = CurrentSelectedAccount.ABARouting
                Return toret
            End If
        End Get
        Set(ByVal value As String)
            txtCheckRoutingNumber.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the saved account as is, or creates, saves and caches a new account record from the
    ''' form fields. It returns Nothing and fills errorMessage if anything throws.
    ''' </summary>
    Public Function GetAccountInfo() As cAccountInfo
        Try
            Dim toret As cAccountInfo = Me.CurrentSelectedAccount
            ' A cached saved account is ignored in new-account mode, so a fresh record is built
            ' from the text boxes instead.
            If toret Is Nothing OrElse radAddNewAccount.Checked Then
                toret = New cAccountInfo(DataLayer.DataBase, Globals)
                ' The new record belongs to the same user that CurrentSelectedAccount treats as
                ' owner, so a later lookup by that property passes the ownership check.
                If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then
                    toret.InitNew(ExciseWebGlobal.CurrentUser.ParentId)
                Else
                    toret.InitNew(ExciseWebGlobal.CurrentUser.UserID)
                End If
                toret.PaymentType = "ECHECK"
                toret.AccountHolderName = txtAccountHolderName.Text.Trim

                ' "A" marks the account to keep when the save box is ticked; "T" otherwise.
                ' PopulateUserAccountDropDown lists only "A" accounts, so "T" records do not
                ' appear in the dropdown.
                toret.Status = CStr(IIf(chkSavePaymentInfo.Checked, "A", "T"))
                toret.BankName = txtBankName.Text.Trim
                toret.ABARouting = txtCheckRoutingNumber.Text.Trim
                toret.AccountType = CheckOrSavings
                ' CheckOrSavings reads the radio buttons here, because new-account mode is active
                ' on this branch.
                toret.Save()
                ' The account number is stored through the encrypted-data call after Save, and it
                ' is not placed in any plain field.
                toret.SetEncryptedData(txtCheckAccountNumber.Text.Trim)
                ' The record is cached only when no earlier error text is showing. Later Check*
                ' reads in saved-account mode and FillOutPaymentProvidersObject then use this
                ' object.
                If errorMessage.Text = String.Empty Then
                    ' set the account only if the Save() method was successful
                    _Selectedaccount = toret
                End If
            End If
            Return toret
        Catch ex As Exception
            ' The message is shown on the control, and the exception is logged as critical before
            ' Nothing is returned. Callers must handle a Nothing result.
            errorMessage.Text = ex.Message
            ExciseWebGlobal.LogException(ex, "UserPayemntOptions.ascs.vb - GetAccountInfo", TraceEventType.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A plain text box value with no saved-account fallback. It feeds the provider descriptions
    ''' and the encrypted payment data.
    ''' </summary>
    Public Property CheckNumber() As String
        Get
            Return txtCheckNumber.Text
        End Get
        Set(ByVal value As String)
            txtCheckNumber.Text = value
        End Set
    End Property

    ''' <summary>
    ''' In saved-account mode the number comes from the account's encrypted-data getter each time
    ''' this is read, so repeated reads repeat that call.
    ''' </summary>
    Public Property CheckAccountNumber() As String
        Get
            If radAddNewAccount.Checked Then
                Return txtCheckAccountNumber.Text
            Else
                Dim toret As String = String.Empty
                ' This is what btnSubmitCheck length-checks and what the providers receive as the
                ' account number for saved accounts.
                If CurrentSelectedAccount IsNot Nothing Then toret = CurrentSelectedAccount.GetEncryptedData()
                Return toret
            End If
        End Get
        Set(ByVal value As String)
            txtCheckAccountNumber.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The result is normalised to exactly "SAVINGS" or "CHECKING": any value starting with "s" in
    ''' any case becomes SAVINGS, and everything else, including empty, becomes CHECKING.
    ''' </summary>
    Public Property CheckOrSavings() As String
        Get
            Dim toret As String = String.Empty
            If radAddNewAccount.Checked Then
                If radSavings.Checked Then
                    toret = "SAVINGS"
                End If
            Else
                toret = String.Empty
                If CurrentSelectedAccount IsNot Nothing Then toret = CurrentSelectedAccount.AccountType
            End If
            ' For example, a stored type of "savings" or "Sav" gives "SAVINGS". An empty string,
            ' as in new-account mode with checking selected, gives "CHECKING".
            If toret.ToLower.StartsWith("s") Then
                toret = "SAVINGS"
            Else
                toret = "CHECKING"
            End If
            Return toret
        End Get
        Set(ByVal value As String)
            'Case we cannot diferentiate
            Throw New NotImplementedException("this is not the method to use to set tblAccountInfo")
        End Set
    End Property

    ''' <summary>
    ''' A light check used without a postback to btnSubmitCheck. When a saved account is selected,
    ''' it passes without looking at the account's data.
    ''' </summary>
    Public Function ValidateEheckPaymentOption() As Boolean
        ' Index 0 or below means the placeholder or no selection, so the typed routing number must
        ' be 9 characters and numeric; "12345678" fails, for example.
        If ddlAccounts.SelectedIndex <= 0 Then
            'Here we should check routing number and account functions
            Return (txtCheckRoutingNumber.Text.Length = 9) And IsNumeric(txtCheckRoutingNumber.Text)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the error messages joined with HTML line breaks, or an empty string when the list is
    ''' empty. An empty result therefore means valid.
    ''' </summary>
    Public Function ValidateCreditCardOption() As String
        Dim errors As New List(Of String)

        If String.IsNullOrWhiteSpace(CardNameOn.Text) Then errors.Add("Name is required.")

        ' A missing IsPinPad delegate is treated the same as manual card entry.
        If IsPinPad Is Nothing OrElse Not IsPinPad.Invoke() Then
            ' A number shorter than 15 characters is rejected unless it starts with the "4111111"
            ' prefix shown. Numbers with that prefix skip the length test.
            If CardNumber.Text.Length < 15 AndAlso Not CardNumber.Text.StartsWith("4111111") Then errors.Add("CreditCard number has too few digits.")
            If CardCVV.Text.Length < 3 Then errors.Add("CCV number has too few digits.")
            If CardExpMonth.SelectedIndex = -1 Then errors.Add("Exp. Month is required.")
            If CardExpYear.SelectedIndex = -1 Then errors.Add("Exp. Year is required.")
        Else
            ' In pin pad mode, only the device choice is required, and the typed card fields are
            ' not checked.
            If String.IsNullOrWhiteSpace(cbPinPad.SelectedValue) Then errors.Add("PinPad is required.")
        End If

        ' For example, a blank name and a 2-digit CVV give "Name is required.<br />CCV number has
        ' too few digits.".
        Return String.Join("<br />", errors)
    End Function

    ''' <summary>
    ''' Sets control visibility from the payment settings and the user's employee status on every
    ''' request, and fills the list controls only when they are empty.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim dlEVC As FENRIZA.Excise.Remoting.ExciseDataLayer = DataLayer
        ' This object only records whether external-API mode applies, which requires both online
        ' payment and the external API setting.
        Dim objProps As New cExternalPaymentProviderProperties()
        If Settings.CanPayOnline AndAlso Settings.PaymentProviderExternalAPI Then
            objProps.ExternalPaymentProviderPropertiesInUser = True
        End If
        ' The pin pad list is filled from lookups once, and only for employees. A previously
        ' stored session choice is then reselected.
        If cbPinPad.Items.Count = 0 AndAlso dlEVC.IsEmployee Then
            ' The program group match ignores case, so "PinPad" and "pinpad" lookups are both
            ' included.
            cbPinPad.DataSource = (From x In dlEVC.Globals.Lookups Where String.Equals(x.ProgramGroup, "pinpad", StringComparison.CurrentCultureIgnoreCase)).ToList()
            cbPinPad.DataTextField = "Description"
            cbPinPad.DataValueField = "Code"
            cbPinPad.DataBind()
            ' The session value is applied only when it is non-blank.
            If Not String.IsNullOrWhiteSpace(Convert.ToString(Session("PinPadSelection"))) Then
                cbPinPad.SelectedValue = Convert.ToString(Session("PinPadSelection"))
            End If
        End If
        ' Pin pad, business name and the credit/debit radio buttons are employee-only controls.
        cbPinPad.Visible = dlEVC.IsEmployee
        CardBusinessName.Visible = dlEVC.IsEmployee
        rdoCreditDebitCredit.Visible = dlEVC.IsEmployee
        rdoCreditDebitDebit.Visible = dlEVC.IsEmployee

        ' The payment type selector is shown to non-employees only, and only when credit payments
        ' are allowed.
        paymentTypeSelect.Visible = Not dlEVC.CurrentUser.IsEmployee() AndAlso dlEVC.Settings.CreditPaymentAllowed

        ' Applies DisplayPaymentOptions, so the host must set that property before this handler
        ' runs.
        Me.tblPaymentOptions.Visible = _DisplayPaymentOptions

        ' Rows start from the allow flags; a missing credit provider can hide the card rows again
        ' just below.
        Me.trCreditCardInfo.Visible = Me.Settings.CreditPaymentAllowed
        Me.trPaymentMethodCreditCard.Visible = Me.Settings.CreditPaymentAllowed

        Me.trCheckInfo.Visible = Me.Settings.CheckPaymentAllowed
        Me.trPaymentMethodECheck.Visible = Me.Settings.CheckPaymentAllowed

        If Not IsPostBack Then
            txtAccountHolderName.Text = DataLayer.GetCurrentUserClass.UserName
        End If

        ' An empty credit provider name hides both card rows, whatever CreditPaymentAllowed says.
        If Settings.CreditPaymentProvider.Length = 0 Then
            'Not setup to take CreditCards
            trCreditCardInfo.Visible = False
            trPaymentMethodCreditCard.Visible = False
        End If
        If Settings.ECheckPaymentProvider.Length = 0 Then
            'Not setup to take checks
            trCheckInfo.Visible = Me.Settings.CheckPaymentAllowed
        End If
        ' The buttons are switched to a "Processing..." disabled state only when their row is
        ' visible. The check button also runs the client-side QuickCheckECheckFields check.
        If trCheckInfo.Visible Then
            FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(btnSubmitCheck, "Processing...", "QuickCheckECheckFields()")
        End If
        If trCreditCardInfo.Visible Then
            FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(btnSubmitCreditCard, "Processing...", "")
        End If

        ' The online row follows CanPayOnline, but the External API branch below may hide the
        ' ordinary online row again.
        trPayNowOnline.Visible = dlEVC.Settings.CanPayOnline
        ' Without external-API mode, the fee notices are configured. The eCheck notice replaces
        ' "%%fee%%" with the fee in the format shown, so a fee of 1.5 becomes "$1.50".
        If Not objProps.ExternalPaymentProviderPropertiesInUser Then
            trOnLineExternalAPI.Visible = False
            trConvenienceFeeDescription.Visible = dlEVC.Settings.ECheckconvenienceFee > 0
            lblFeeDescription.Text = dlEVC.Settings.ECheckConvenienceNotice.Replace("%%fee%%", dlEVC.Settings.ECheckconvenienceFee.ToString("$0.00"))
            trConvenienceFeeDescriptionCreditCard.Visible = False
            ' Either a flat card fee or a percentage above 0 shows the card fee notice. `Or`
            ' evaluates both settings.
            If dlEVC.Settings.CreditCardConvenienceFee > 0 Or dlEVC.Settings.CreditCardConvenienceFeePercentAllCards > 0 Then
                trConvenienceFeeDescriptionCreditCard.Visible = True
                lblFeeDescriptionCreditCard.Text = dlEVC.Settings.CreditCardConvenienceNotice
            End If
        Else
            trOnLine.Visible = False
            trOnLineExternalAPI.Visible = True
        End If

        ' Month and year lists are filled together, guarded only by the month count, so items are
        ' not added twice when the list is already populated.
        If CardExpMonth.Items.Count = 0 Then
            For L As Integer = 1 To 12
                CardExpMonth.Items.Add(L.ToString)
            Next L
            ' Eight years are offered, from the current year through seven years ahead.
            For t As Integer = Year(FENRIZATime.Now) To Year(FENRIZATime.Now) + 7
                CardExpYear.Items.Add(t.ToString)
            Next t
        End If

        ' Saved accounts are loaded for every non-employee, and for employees only when the
        ' setting equals the string "1". The load happens only on the first request, not on
        ' postbacks.
        If Not IsEmployee() Or Settings.EmployeeMayUseSavedEcheckAccounts = "1" Then
            If Not IsPostBack Then PopulateUserAccountDropDown()
        End If

        ' Licence mode for non-employees removes the online and by-mail options, overriding the
        ' settings applied above.
        If License AndAlso Not IsEmployee() Then
            trPayNowOnline.Visible = False
            trByMail.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Fills the saved-account dropdown, selects the default account, and on the first request sets
    ''' up the schedule picker and the new-versus-saved radio state.
    ''' </summary>
    Public Sub PopulateUserAccountDropDown()
        'Populate User Account DropDown as we have ACH enabled
        Dim acctlist As New cAccountInfos(DataLayer.DataBase, Globals)
        ' Only active ("A") accounts of the owning user are loaded: the parent for a non-employee
        ' sub-user, otherwise the current user.
        If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then
            acctlist.LoadByUserID(ExciseWebGlobal.CurrentUser.ParentId, "", 0, "A")
        Else
            acctlist.LoadByUserID(ExciseWebGlobal.CurrentUser.UserID, "", 0, "A")

        End If
        ddlAccounts.DataSource = acctlist
        ddlAccounts.DataValueField = "AccountInfoID"
        ddlAccounts.DataTextField = "NameWithAccountNumber"
        ddlAccounts.DataBind()
        ' The placeholder at index 0 is what makes SelectedIndex above 0 mean a real account in
        ' btnSubmitCheck and ValidateEheckPaymentOption.
        ddlAccounts.Items.Insert(0, "Please Select One")

        Dim tUser As cUser = DataLayer.GetCurrentUserClass()
        ' For a sub-user the parent's record is loaded, so the parent's default bank account is
        ' preselected.
        If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then tUser.Load(ExciseWebGlobal.CurrentUser.ParentId)
        ' The default is applied only on the first request so a postback keeps the user's own
        ' choice. Without a default, the placeholder is selected.
        If tUser.DefaultBankAccountID > 0 Then
            If Not IsPostBack Then ddlAccounts.SelectedValue = CStr(tUser.DefaultBankAccountID)
        Else

            ddlAccounts.SelectedIndex = 0
        End If

        ' The schedule row stays hidden unless the ECHECK payment type allows scheduling and the
        ' user is an employee or scheduled payments are enabled.
        trSchedule.Visible = False
        Dim dt As cPaymentType = Globals.PaymentTypes.GetByCode("ECHECK")
        If dt.AllowSchedule Then
            If IsEmployee() Or Settings.AllowScheduledPayments Then trSchedule.Visible = True
        End If
        ' The picker starts at today, with MinDate of today and MaxDate from the property, so
        ' MaxDate must be set before this runs to widen the range.
        If Not IsPostBack Then
            rdpScheduleDate.Value = FENRIZALib.FENRIZATime.Now.Date
            rdpScheduleDate.MinDate = FENRIZALib.FENRIZATime.Now.Date
            rdpScheduleDate.MaxDate = MaxDate
            radChecking.Checked = True
            ' With no saved accounts, new-account entry is forced and the saved-account controls
            ' are disabled.
            If acctlist.Count = 0 Then
                radAddNewAccount.Checked = True
                ddlAccounts.Enabled = False
                radSelectAccount.Enabled = False
                Dim lipblah As New ListItem
                lipblah.Text = "N/A"
                lipblah.Value = ""
                lipblah.Selected = False
                ' This "N/A" item with an empty value goes in front of the "Please Select One"
                ' placeholder, so index 0 still fails every real-account test.
                ddlAccounts.Items.Insert(0, lipblah)
            Else
                radSelectAccount.Checked = True
            End If
            ' The new-account table is shown only when new-account mode is active. Client script
            ' keeps it in sync after that.
            tablePayNowCheck.Style("display") = IIf(radAddNewAccount.Checked, "block", "none").ToString
        End If
        ' The edit link passes the current user's ID to the bank accounts page.
        hlEditAccounts.NavigateUrl = "~/ViewBankAccounts.aspx?uid=" & DataLayer.CurrentUserID
        ' The radio buttons call togglenewcheck with 1 or 0 on the client to switch between new
        ' and saved account entry without a postback.
        radAddNewAccount.Attributes.Add("onclick", "togglenewcheck(1);")
        radSelectAccount.Attributes.Add("onclick", "togglenewcheck(0);")
    End Sub

    ''' <summary>
    ''' Copies the control's check and card values, trimmed, into the given provider object and adds
    ''' fixed country, item type and channel values plus the category code.
    ''' </summary>
    Public Sub FillOutPaymentProvidersObject(ByVal pPaymentProvider As PaymentProviders)
        ' Blank values are written back as empty strings before the Trim calls below. For saved
        ' accounts, the Check* setters write the text boxes, not the account.
        If String.IsNullOrWhiteSpace(CheckAccountHolderName) Then CheckAccountHolderName = String.Empty
        If String.IsNullOrWhiteSpace(CheckRoutingNumber) Then CheckRoutingNumber = String.Empty
        If String.IsNullOrWhiteSpace(CheckAccountNumber) Then CheckAccountNumber = String.Empty
        ' CheckOrSavings always returns "SAVINGS" or "CHECKING", so this condition does not hold
        ' and its setter is not called.
        If String.IsNullOrWhiteSpace(CheckOrSavings) Then CheckOrSavings = String.Empty
        If String.IsNullOrWhiteSpace(CheckNumber) Then CheckNumber = String.Empty

        ' The card fields are normalised the same way, so every value passed on is a non-null
        ' string.
        If String.IsNullOrWhiteSpace(CardNameOn.Text) Then CardNameOn.Text = String.Empty
        If String.IsNullOrWhiteSpace(CardNumber.Text) Then CardNumber.Text = String.Empty
        If String.IsNullOrWhiteSpace(CardNumber.Text) Then CardNumber.Text = String.Empty
        If String.IsNullOrWhiteSpace(CardCVV.Text) Then CardCVV.Text = String.Empty
        If String.IsNullOrWhiteSpace(CardExpMonth.Text) Then CardExpMonth.Text = String.Empty
        If String.IsNullOrWhiteSpace(CardExpYear.Text) Then CardExpYear.Text = String.Empty

        ' A blank category setting falls back to "General Collections".
        Dim sCategoryCode As String = Globals.Settings.PaymentExpressCategoryCode.Trim
        If sCategoryCode = String.Empty Then
            sCategoryCode = "General Collections"
        End If

        ' The Check* reads here may hit CurrentSelectedAccount, which can throw SecurityException
        ' for an account the user does not own.
        With pPaymentProvider
            .UserPaymentMethod = UserPaymentMethod
            .CheckAccountHolderName = CheckAccountHolderName.Trim
            .CheckRoutingNumber = CheckRoutingNumber.Trim
            .CheckAccountNumber = CheckAccountNumber.Trim
            .CheckOrSavings = CheckOrSavings.Trim
            .CheckNumber = CheckNumber.Trim
            .CardNameOn = CardNameOn.Text.Trim
            .CardNumber = CardNumber.Text.Trim
            .CardCVV = CardCVV.Text.Trim
            .CardExpMonth = CardExpMonth.Text.Trim
            .CardExpYear = CardExpYear.Text.Trim
            .Address = CardBillingAddress1.Text.Trim
            .City = CardBillingCity.Text.Trim
            .State = CardBillingState.Text.Trim
            .Zip = CardBillingZip.Text.Trim
            .Phone = CardPhone.Text.Trim
            .Email = CardEmail.Text.Trim
            ' These four values are constants for every provider object filled by this method.
            .Country = "US"
            .ItemType = "Tourist Tax"
            .Category = sCategoryCode
            .Channel = "in_person"
        End With
        ' Bank name stays empty for new accounts until GetAccountInfo caches the saved record;
        ' after that, it comes from that record.
        pPaymentProvider.BankName = String.Empty
        ' A null bank name in the record is replaced with an empty string before trimming.
        If Not IsNothing(CurrentSelectedAccount) Then
            ' verify that bank name is filled out for transasction reports, must handle scenario where NULL is in DB
            pPaymentProvider.BankName = If(CurrentSelectedAccount.BankName, "").Trim
        End If
    End Sub

    ''' <summary>
    ''' Records an eCheck locally instead of calling a provider. It returns flag, message, "ECHECK",
    ''' last four account digits and a random six-digit reference as elements 0 to 4.
    ''' </summary>
    Public Function GenericToDatabase(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        Dim dlEVC As ExciseDataLayer = DataLayer
        Dim bolValid As Boolean = True
        Dim sValidationMessage As String = ""
        Dim bCheckVoided As Boolean = False


        ' Only usable when the PaymentStoreInfo setting is on; otherwise it throws instead of
        ' returning a result array.
        If Not Settings.PaymentStoreInfo Then Throw New ApplicationException("Cannot use GenericToDatabase echeck handler if PaymentStoreInfo setting is off!")

        'Determine what kind of payment we are going to be using
        If UserPaymentMethod = UserPaymentMethods.ECheck Then
            If CheckAccountHolderName.Length = 0 Then
                bolValid = False
                sValidationMessage &= "Account Holder Name is required.<br />"
            End If
            ' The trimmed routing number is converted to an integer for the check below. A value
            ' that converts to 0 is rejected as invalid.
            Dim iRoutingNumber As Integer = FENRIZALib.Conversion.CIntFromObj(CheckRoutingNumber.Trim())
            If CheckRoutingNumber.Length = 0 Then
                bolValid = False
                sValidationMessage &= "Routing Number is required.<br />"
            Else
                ' For example, "  12345678 " trims to 8 characters and fails, while "021000021"
                ' passes both tests.
                If iRoutingNumber = 0 Or CheckRoutingNumber.Trim().Length <> 9 Then
                    bolValid = False
                    sValidationMessage &= "A valid 9 digit routing number is required.<br />"
                End If
            End If

            If CheckAccountNumber.Length = 0 Then
                bolValid = False
                sValidationMessage &= "Account Number is required.<br />"
            End If

            ' On success the flag is True. Right gives the whole number when it has fewer than 4
            ' characters.
            If bolValid Then
                bCheckVoided = True
                ' The reference comes from 1 to 999998 padded to six digits, so 42 becomes
                ' "000042". It is seeded from a new GUID's hash on each call.
                Dim generator As New Random(Guid.NewGuid().GetHashCode())

                'Send the information to the database for payment
                Return Split(bCheckVoided.ToString() & "|" & sValidationMessage & "|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|" & generator.Next(1, 999999).ToString("000000") & "|", "|")

            Else
                ' Failure results end with four separators, so elements 2 to 4 are empty strings.
                Return Split("False|Transaction Failed.  " & sValidationMessage & "||||", "|")
            End If
        Else
            ' Any method other than ECheck is reported by its numeric enum value in the message.
            Return Split("False|Transaction Type " & UserPaymentMethod & " not supported.||||", "|")
        End If

    End Function
    ''' <summary>
    ''' Charges an eCheck through ManateeRTL and returns the same five-part pipe-split result as the
    ''' other Process methods.
    ''' </summary>
    Public Function ProcessManateeRTL(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal) As String()
        Dim dlEVC As ExciseDataLayer = DataLayer
        Dim elii As New ManateeRTL
        Dim bolValid As Boolean = True
        Dim sValidationMessage As String = ""
        Dim bCheckVoided As Boolean = False

        ' An empty PaymentWebserviceURL setting throws before any test or live handling.
        If Settings.PaymentWebserviceURL.Trim = "" Then Throw New ApplicationException("No setting for PaymentWebserviceURL is database, cannot use payment")

        ' Test requests return a fixed success with reference "test1234" and skip validation and
        ' the charge.
        If bolTestRequest Then
            Return Split("True|The *test* transaction was successful|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else
            'Determine what kind of payment we are going to be using
            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                ' The three required-field checks collect every missing field before deciding, so
                ' the user sees all messages at once.
                If CheckAccountHolderName.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Holder Name is required.<br />"
                End If

                If CheckRoutingNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Routing Number is required.<br />"
                End If

                If CheckAccountNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Number is required.<br />"
                End If

                ' The charge is attempted only when all three fields are present. A non-ECheck
                ' method falls through to the generic failure return at the end.
                If bolValid Then
                    If elii Is Nothing Then
                        sValidationMessage &= "Error loading the payment library, please check versions."
                        Return Split("False|" & sValidationMessage & "<br />||||", "|")
                    End If
                    Try
                        ' The client address is passed with an "IP:" prefix along with routing,
                        ' account, check number, amount and holder name.
                        Dim bechargeReturn As Boolean = elii.ChargeECheck(CheckRoutingNumber, CheckAccountNumber, CheckNumber, decAmount,
                                                                        CheckAccountHolderName, "IP:" & HttpContext.Current.Request.UserHostAddress)
                        ' A False return is a decline, not an exception, so the result still
                        ' carries the issue number with a False flag.
                        If bechargeReturn = True Then
                            bCheckVoided = True
                        Else
                            ' Decline text combines the library's friendly and detail errors. Its
                            ' exception, if any, is logged as a warning.
                            sValidationMessage &= "Your transaction was declined.  Below you can find more information regarding this result:<br />" & elii.FriendlyError & " - " & elii.DetailError
                            If elii.ErrorException IsNot Nothing Then
                                ExciseWebGlobal.LogException(elii.ErrorException, elii.FriendlyError & ":" & elii.DetailError & ":" & elii.LogOnlyError, TraceEventType.Warning)
                            End If
                        End If
                        ' The issue number goes in element 4 on both approval and decline.
                        Return Split(bCheckVoided.ToString() & "|" & sValidationMessage & "|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|" & elii.IssueNumber.ToString, "|")
                    Catch ex As Exception
                        ' Messages containing the MICR or routing-number markers are treated as
                        ' bad user input and get a specific message without the raw exception
                        ' text.
                        If ex.Message.Contains("ERROR IN MICR") OrElse ex.Message.Contains("Invalid Routing Number") Then
                            sValidationMessage = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment MICR for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage & " - " & elii.LogOnlyError, TraceEventType.Error)
                            Return Split("False|" & sValidationMessage & "||||", "|")
                        End If
                        ' Every other exception is logged as an error, and its raw message is
                        ' appended to the user-facing failure text.
                        ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage & " - " & elii.LogOnlyError, TraceEventType.Error)
                        sValidationMessage = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & sValidationMessage & "<br />" & ex.Message & "||||", "|")
                    End Try
                End If
            End If
            ' Reached when validation failed or the method is not ECheck; the collected messages
            ' follow "Transaction Failed.".
            Return Split("False|Transaction Failed.  " & sValidationMessage & "||||", "|")
        End If
    End Function

    ''' <summary>
    ''' Sends an eCheck or card sale through the USAePay API and returns the five-part result with
    ''' the gateway reference number in element 4.
    ''' </summary>
    Public Function ProcessPaySimpleTransaction(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        Dim dlEVC As ExciseDataLayer = DataLayer
        ' The key, pin and sandbox flag come from settings, so the sandbox setting decides which
        ' environment is called.
        Dim eusi As New USAePayAPI.USAePay
        Dim bolValid As Boolean = True
        Dim sValidationMessage As String = ""
        Dim bCheckVoided As Boolean = False

        'Setup the USAePay API
        eusi.SourceKey = dlEVC.Settings.SourceKey
        eusi.Pin = dlEVC.Settings.PIN
        eusi.UseSandbox = Settings.SandBox

        ' Test requests return a fixed success before any field checks or gateway call.
        If bolTestRequest Then
            Return Split("True|The *test* transaction was successful|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else

            'Determine what kind of payment we are going to be using
            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                ' Only the ECheck method is validated and sent; any other method gets the generic
                ' failure at the end.
                If CheckAccountHolderName.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Holder name is required.<br />"
                End If

                If CheckRoutingNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Routing Number is required.<br />"
                End If

                If CheckAccountNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Number is required.<br />"
                End If

                ' Billing details are taken from the current user's own record by UserID, not from
                ' a parent account.
                If bolValid Then
                    'Setup common information
                    eusi.CardHolder = CheckAccountHolderName
                    eusi.CheckRouting = CheckRoutingNumber
                    eusi.CheckAccount = CheckAccountNumber

                    With Globals.Users(ExciseWebGlobal.CurrentUser.UserID)
                        eusi.BillingCity = .City
                        eusi.BillingCountry = .UserCountry
                        eusi.BillingPhone = .Phone
                        eusi.BillingStreet = .Address1
                        eusi.BillingStreet2 = .Address2
                        eusi.BillingState = .State
                        eusi.BillingZip = .Zip
                    End With
                    eusi.Amount = decAmount
                    eusi.CustID = dlEVC.CurrentUser.UserCode
                    eusi.IgnoreDupe = False
                    eusi.ClientIP = HttpContext.Current.Request.UserHostAddress
                    ' CheckOrSavings gives "SAVINGS" or "CHECKING"; the "s" test picks the
                    ' description prefix, so check number 1001 gives "Saving #1001" or "Check
                    ' #1001".
                    eusi.AccountType = CheckOrSavings
                    If eusi.AccountType.ToLower.StartsWith("s") Then
                        eusi.Description = "Saving #" & CheckNumber
                    Else
                        eusi.Description = "Check #" & CheckNumber
                    End If
                    Try
                        ' The string "CREDITCARD" selects a sale; any other value, including
                        ' Nothing, sends the "check" command.
                        If paymentOption = "CREDITCARD" Then
                            eusi.Sale()
                        Else
                            eusi.Command = "check"  'All eCheck transactions are sent as "check" commands.
                            eusi.Process()          'Processes an eCheck
                        End If

                        ' Only result code "A" counts as approved; every other code is reported
                        ' with the gateway's error code and message.
                        Dim strCardResult As String = eusi.ResultCode.ToString
                        Select Case strCardResult
                            Case "A"
                                'Card Transaction Successful
                                bCheckVoided = True
                            Case Else
                                'Card was declined or an error occurred
                                sValidationMessage &= "Your transaction was declined.  Below you can find more information regarding this result:<br />" & eusi.ErrorCode.ToString & " - " & eusi.ErrorMesg.ToString
                        End Select

                        ' The reference number is returned for approvals and declines alike, with
                        ' the flag telling them apart.
                        Return Split(bCheckVoided.ToString() & "|" & sValidationMessage & "|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|" & eusi.RefNum.ToString, "|")
                    Catch ex As Exception
                        ' As in ProcessManateeRTL, routing or MICR messages get a user-input
                        ' message and are logged as a warning rather than an error.
                        If ex.Message.Contains("ERROR IN MICR") OrElse ex.Message.Contains("Invalid Routing Number") Then
                            sValidationMessage = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage, TraceEventType.Warning)
                            Return Split("False|" & sValidationMessage & "||||", "|")
                        End If
                        ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage, TraceEventType.Error)
                        sValidationMessage = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & sValidationMessage & "<br />" & ex.Message & "||||", "|")
                    End Try
                End If
            End If
            ' Reached when a required field was missing or the method is not ECheck.
            Return Split("False|Transaction Failed.  " & sValidationMessage & "||||", "|")
        End If
    End Function

    ''' <summary>
    ''' Posts a card or eCheck AUTH_CAPTURE to the Authorize.Net gateway as a form post and parses
    ''' the pipe-delimited reply into the five-part result.
    ''' </summary>
    Public Function ProcessAuthorizeNetTransaction(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal) As String()
        Dim dlEVC As ExciseDataLayer = DataLayer
        Dim bolValid As Boolean = True
        Dim bolActivateResponse As Boolean = False

        Dim sURL As String = ""
        Dim sPostData As String = ""
        ' These fixed values ask for a delimited, non-relay reply that uses "|", which the parsing
        ' below relies on.
        Dim sVersion As String = "3.1"
        Dim sDelimitedData As String = "TRUE"
        Dim sDelimiter As String = "|"
        Dim sRelayResponse As String = "FALSE"
        Dim sLogin As String = dlEVC.Settings.AuthorizeNetLogin
        Dim sMD5Hash As String = dlEVC.Settings.AuthorizeNetTransactionKey
        Dim sTestRequest As String = bolTestRequest.ToString.ToUpper
        Dim sAmount As String = decAmount.ToString
        Dim sCREDIT As String = "CC"
        Dim sECHECK As String = "ECHECK"
        Dim sTransactionType As String = "AUTH_CAPTURE"
        Dim sPaymentAuthCode As String = ""
        Dim sReason As String = ""
        Dim sPaymentType As String = ""
        Dim sCardLast4 As String = ""

        ' The test flag selects the test endpoint and is also sent as x_test_request in upper
        ' case.
        If bolTestRequest Then
            sURL = "https://test.authorize.net/gateway/transact.dll"
        Else
            sURL = "https://secure.authorize.net/gateway/transact.dll"
        End If
        ' Common fields are added first; method-specific fields are appended only when that
        ' method's validation passes.
        sPostData &= "x_login=" & sLogin
        sPostData &= "&x_tran_key=" & sMD5Hash
        sPostData &= "&x_type=" & sTransactionType
        sPostData &= "&x_amount=" & sAmount
        sPostData &= "&x_delim_data=" & sDelimitedData
        sPostData &= "&x_delim_char=" & sDelimiter
        sPostData &= "&x_relay_response=" & sRelayResponse
        sPostData &= "&x_test_request=" & sTestRequest
        sPostData &= "&x_version=" & sVersion


        'Determine what kind of payment we are going to be using
        If UserPaymentMethod = UserPaymentMethods.CreditCard Then
            ' Card values are read directly from the text boxes. IsPinPad and
            ' ValidateCreditCardOption play no part here.
            sPaymentType = "CREDIT"
            Dim sCardName As String = CardNameOn.Text
            Dim sCardNumber As String = CardNumber.Text
            Dim sCardCVV As String = CardCVV.Text
            Dim sCardExpMonth As String = CardExpMonth.Text
            Dim sCardExpYear As String = CardExpYear.Text

            If sCardName.Length < 2 Then
                bolValid = False
                sReason &= "Name on Card is required.<br />"
            End If

            ' Fewer than 12 characters is rejected; otherwise the last four characters are kept
            ' for the result.
            If sCardNumber.Length < 12 Then
                bolValid = False
                sReason &= "Card Number is required.<br />"
            Else
                sCardLast4 = Right(sCardNumber, 4)
            End If

            If sCardCVV.Length < 3 Then
                bolValid = False
                sReason &= "CVV is required.<br />"
            End If

            ' A one-digit month is zero-padded, so "3" becomes "03" and the expiry sent is that
            ' month followed by the four-digit year.
            If sCardExpMonth.Length = 0 Then
                bolValid = False
                sReason &= "Expiration Date (Month) is required.<br />"
            ElseIf sCardExpMonth.Length = 1 Then
                sCardExpMonth = "0" & sCardExpMonth
            End If

            ' The year must be exactly four characters, which matches the entries Page_Load adds.
            If sCardExpYear.Length <> 4 Then
                bolValid = False
                sReason &= "Expiration Date (Year) is required.<br />"
            End If

            ' Card fields are added only when every card check passed; otherwise no request is
            ' sent and sReason holds the messages.
            If bolValid Then
                sPostData &= "&x_method=" & sCREDIT
                sPostData &= "&x_card_num=" & sCardNumber
                sPostData &= "&x_exp_date=" & sCardExpMonth & sCardExpYear
                sPostData &= "&x_card_code=" & sCardCVV
            End If
        ElseIf UserPaymentMethod = UserPaymentMethods.ECheck Then
            ' The bank name comes from the text box for a new account, or from the saved record
            ' with null treated as empty.
            sPaymentType = "ECHECK"
            Dim sRoutingNumber As String = CheckRoutingNumber
            Dim sAccountNumber As String = CheckAccountNumber
            Dim sAccountType As String = CheckOrSavings
            Dim sBankName As String = ""
            If radAddNewAccount.Checked Then
                sBankName = txtBankName.Text.Trim
            ElseIf CurrentSelectedAccount IsNot Nothing Then
                sBankName = If(CurrentSelectedAccount.BankName, "").Trim
            End If
            Dim sAccountName As String = CheckAccountHolderName
            Dim sEcheckType As String = "WEB"

            ' Each missing value adds its own message, so one reply can list several problems.
            If sRoutingNumber.Length = 0 Then
                bolValid = False
                sReason &= "Routing Number is required.<br />"
            End If

            If sAccountNumber.Length = 0 Then
                bolValid = False
                sReason &= "Account Number is required.<br />"
            Else
                sCardLast4 = Right(sAccountNumber, 4)
            End If

            If sAccountType.Length = 0 Then
                bolValid = False
                sReason &= "Account Type is required.<br />"
            Else
                ' BUSINESSCHECKING switches the eCheck type to CCD; the other listed values keep
                ' WEB.
                Select Case sAccountType
                    Case "CHECKING"
                        'Nothing needs to be done here
                    Case "BUSINESSCHECKING"
                        sEcheckType = "CCD"
                    Case "SAVINGS"
                        'Nothing needs to be done here
                End Select
            End If

            If sBankName.Length = 0 Then
                bolValid = False
                sReason &= "Bank Name is required.<br />"
            End If

            If sAccountName.Length = 0 Then
                bolValid = False
                sReason &= "Account Name is required.<br />"
            End If

            ' The bank fields are appended only when all eCheck checks passed.
            If bolValid Then
                sPostData &= "&x_method=" & sECHECK
                sPostData &= "&x_bank_aba_code=" & sRoutingNumber
                sPostData &= "&x_bank_acct_num=" & sAccountNumber
                sPostData &= "&x_bank_name=" & sBankName
                sPostData &= "&x_bank_acct_name=" & sAccountName
                sPostData &= "&x_echeck_type=" & sEcheckType
            End If
        Else
            ' Any method other than card or eCheck is refused without contacting the gateway.
            bolValid = False
            sReason = "No payment method has been selected.<br>"
        End If


        ' The request is made only when validation passed. Otherwise the result returns False with
        ' sReason and no reference.
        If bolValid Then
            Dim oWriter As System.IO.StreamWriter = Nothing
            ' Network or HTTP errors from creating the request, writing it or getting the response
            ' are not caught here and reach the caller.
            Dim oRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(sURL), System.Net.HttpWebRequest)
            oRequest.Method = "POST"
            ' The content length is set from the string's character count before the body is
            ' written.
            oRequest.ContentLength = sPostData.Length
            oRequest.ContentType = "application/x-www-form-urlencoded"
            Try
                ' The writer is closed in Finally so the request body is flushed and the stream
                ' released even when the write throws.
                oWriter = New System.IO.StreamWriter(oRequest.GetRequestStream)
                oWriter.Write(sPostData)
            Catch ex As Exception
                Throw
            Finally
                If oWriter IsNot Nothing Then oWriter.Close()
            End Try
            Dim oResponse As System.Net.HttpWebResponse = CType(oRequest.GetResponse, System.Net.HttpWebResponse)
            Dim oData As System.IO.Stream = oResponse.GetResponseStream
            Dim oEncode As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim oReader As New System.IO.StreamReader(oData, oEncode)
            ' The reply is split on "|". The fields read by position are response code, subcode,
            ' reason code, reason text, approval code, AVS result and transaction ID, in that
            ' order.
            Dim aryData() As String = oReader.ReadToEnd.Split(CChar(sDelimiter))
            Dim _
                strResponseCode,
                strResponseSubcode,
                strResponseReasonCode,
                strResponseReasonText,
                strApprovalCode,
                strAuthResult,
                strAVSResult,
                strTransID _
                As String
            ' The parsing expects at least seven fields; a shorter reply throws an index exception
            ' to the caller.
            strResponseCode = aryData(0)
            strResponseSubcode = aryData(1)
            strResponseReasonCode = aryData(2)
            strResponseReasonText = "<li>" & aryData(3) & "<br />"
            strApprovalCode = aryData(4)
            strAuthResult = ""
            strAVSResult = aryData(5)
            strTransID = aryData(6)

            sPaymentAuthCode = strTransID
            ' Only AVS codes A, B and E add an explanation; other codes add nothing to the decline
            ' text.
            Select Case strAVSResult
                Case "A"
                    strAuthResult &= "<li>Address (Street) matches, Zip does not.<br />"
                Case "B"
                    strAuthResult &= "<li>Address information not provided for AVS check.<br />"
                Case "E"
                    strAuthResult &= "<li>AVS error.<br />"
            End Select
            'Response codes
            oReader.Close()
            ' The reader, stream and response are closed before the result is built.
            oData.Close()
            oResponse.Close()

            ' Only response code "1" sets the success flag. Codes 2, 3 and any other code all
            ' return the same decline text with the reason and any AVS note.
            Select Case strResponseCode
                Case "1"
                    sReason = "The transaction has been completed successfully.<br />"
                    bolActivateResponse = True
                Case "2"
                    sReason = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAuthResult
                Case "3"
                    sReason = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAuthResult
                Case Else
                    sReason = "Your transaction was not approved.  Please see the reason(s) below.<br />" & strResponseReasonText & strAuthResult
            End Select
        End If

        'Send the information to the database for payment
        Return Split(bolActivateResponse.ToString() & "|" & sReason & "|" & sPaymentType & "|" & Right(sCardLast4, 4) & "|" & sPaymentAuthCode, "|")
    End Function

    ''' <summary>
    ''' Packs holder name, routing, account and check number through the payment's data-string
    ''' helper and stores the result encrypted with the application's data key on the payment.
    ''' </summary>
    Public Function SetCheckPaymentAccountData(ByRef pPayment As cPayment) As Boolean
        pPayment.SetEncryptedData(pPayment.MakeOtherDatastring(CheckAccountHolderName, CheckRoutingNumber, CheckAccountNumber, CheckNumber), ExciseWebGlobal.DataEncryptionKey)
    End Function

    ''' <summary>
    ''' Follows the same flow as ProcessPaySimpleTransaction, using the USAePay API with the same
    ''' settings, validation, command choice and five-part result.
    ''' </summary>
    Public Function ProcessNCourtTransaction(ByVal bolTestRequest As Boolean, ByVal decAmount As Decimal, ByVal paymentOption As String, ByVal uniquePaymentId As String) As String()
        Dim dlEVC As ExciseDataLayer = DataLayer
        Dim eusi As New USAePayAPI.USAePay
        Dim bolValid As Boolean = True
        Dim sValidationMessage As String = ""
        Dim bCheckVoided As Boolean = False

        'Setup the USAePay API
        eusi.SourceKey = dlEVC.Settings.SourceKey
        eusi.Pin = dlEVC.Settings.PIN
        eusi.UseSandbox = Settings.SandBox

        ' Test requests return the fixed "test1234" success without validation or a gateway call.
        If bolTestRequest Then
            Return Split("True|The *test* transaction was successful|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|test1234", "|")
        Else

            'Determine what kind of payment we are going to be using
            If UserPaymentMethod = UserPaymentMethods.ECheck Then
                If CheckAccountHolderName.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Holder name is required.<br />"
                End If

                If CheckRoutingNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Routing Number is required.<br />"
                End If

                If CheckAccountNumber.Length = 0 Then
                    bolValid = False
                    sValidationMessage &= "Account Number is required.<br />"
                End If

                ' The three required check fields must all be present before the gateway is
                ' configured and called.
                If bolValid Then
                    'Setup common information
                    eusi.CardHolder = CheckAccountHolderName
                    eusi.CheckRouting = CheckRoutingNumber
                    eusi.CheckAccount = CheckAccountNumber

                    With Globals.Users(ExciseWebGlobal.CurrentUser.UserID)
                        eusi.BillingCity = .City
                        eusi.BillingCountry = .UserCountry
                        eusi.BillingPhone = .Phone
                        eusi.BillingStreet = .Address1
                        eusi.BillingStreet2 = .Address2
                        eusi.BillingState = .State
                        eusi.BillingZip = .Zip
                    End With
                    eusi.Amount = decAmount
                    eusi.CustID = dlEVC.CurrentUser.UserCode
                    eusi.IgnoreDupe = False
                    eusi.ClientIP = HttpContext.Current.Request.UserHostAddress
                    eusi.AccountType = CheckOrSavings
                    If eusi.AccountType.ToLower.StartsWith("s") Then
                        eusi.Description = "Saving #" & CheckNumber
                    Else
                        eusi.Description = "Check #" & CheckNumber
                    End If
                    ' "CREDITCARD" runs a sale; any other option sends the "check" command.
                    Try
                        If paymentOption = "CREDITCARD" Then
                            eusi.Sale()
                        Else
                            eusi.Command = "check"  'All eCheck transactions are sent as "check" commands.
                            eusi.Process()          'Processes an eCheck
                        End If

                        ' Result code "A" marks approval; anything else appends the gateway's
                        ' error code and message to the decline text.
                        Dim strCardResult As String = eusi.ResultCode.ToString
                        Select Case strCardResult
                            Case "A"
                                'Card Transaction Successful
                                bCheckVoided = True
                            Case Else
                                'Card was declined or an error occurred
                                sValidationMessage &= "Your transaction was declined.  Below you can find more information regarding this result:<br />" & eusi.ErrorCode.ToString & " - " & eusi.ErrorMesg.ToString
                        End Select

                        ' Elements are flag, message, "ECHECK", last four account characters and
                        ' the gateway reference number.
                        Return Split(bCheckVoided.ToString() & "|" & sValidationMessage & "|" & "ECHECK" & "|" & Right(CheckAccountNumber, 4) & "|" & eusi.RefNum.ToString, "|")
                    Catch ex As Exception
                        If ex.Message.Contains("ERROR IN MICR") OrElse ex.Message.Contains("Invalid Routing Number") Then
                            sValidationMessage = "Your transaction failed.  Your Routing or Account Number is Invalid, please check your entered numbers."
                            ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage, TraceEventType.Warning)
                            Return Split("False|" & sValidationMessage & "||||", "|")
                        End If
                        ExciseWebGlobal.LogException(ex, "Failure Processing Online Payment for User " & ExciseWebGlobal.CurrentUser.UserCode & " for amount of " & decAmount.ToString("$0.00") & " ResponseText: " & sValidationMessage, TraceEventType.Error)
                        sValidationMessage = "Your transaction failed.  Communication with payment provider failed."
                        Return Split("False|" & sValidationMessage & "<br />" & ex.Message & "||||", "|")
                    End Try
                End If
            End If
            ' Reached when validation failed or the method is not ECheck, with the collected
            ' messages after "Transaction Failed.".
            Return Split("False|Transaction Failed.  " & sValidationMessage & "||||", "|")
        End If
    End Function

    ''' <summary>
    ''' Only raises PaymentSubmissionExternalApi; the host page performs the external provider
    ''' hand-off.
    ''' </summary>
    Protected Sub PayNowInstructionsLinkExternalAPI_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PayNowInstructionsLinkExternalAPI.Click
        RaiseEvent PaymentSubmissionExternalApi()
    End Sub
End Class
