Option Compare Text

Imports System.Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZAWebControls
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CsvHelper

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

    Protected WithEvents PropertyAccount As Global.FENRIZA.Excise.ExciseWeb.PropertyAccountPicker
    Protected WithEvents hfAmendMode As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents RBMailInPayment As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents RBPayOnline As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents lblMailInPaymentMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents FileUploadSubAccountsUploadTempFile As Global.System.Web.UI.WebControls.FileUpload
    Protected WithEvents SubReturnControl1 As Global.FENRIZA.Excise.ExciseWeb.SubReturnControl
    Protected WithEvents imgViewHistory As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents txtGrossRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
    Protected WithEvents txtExemptRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
    Protected WithEvents repeaterAllocations1 As Global.System.Web.UI.WebControls.Repeater
    Protected WithEvents ltlJavascriptOnLoadHolder As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    Public Event ReturnGenerated As ReturnGeneratedEventHandler
    Public Event PropertyAccountChanged As PropertyAccountChangedEventHandler
    Public Event NeedMyReturnData As NeedMyReturnDataEventHandler
    Public Event ToggleSubAccount As ToggleSubAccountEventHandler

#Region "Public Function/Sub/Properties"
    Public WriteOnly Property SetLiteralJavascriptHolder As String
        Set(value As String)
            ltlJavascriptOnLoadHolder.Text = value
        End Set
    End Property

    Public ReadOnly Property CalculatePenaltiesAndInterestOnAmountOwed As Boolean
        Get
            Return Settings.CalculatePenaltyOnBalance
        End Get
    End Property


    Protected ReadOnly Property IsAmendMode() As Boolean
        Get
            If (_Return IsNot Nothing) Then Return _Return.AmendMode

            Return False
        End Get
    End Property

    Public ReadOnly Property GetRemainingTaxDueAtDueDate() As Decimal
        Get
            Dim totalTaxDue As Decimal = _Return.TotalTaxDue
            ' With valid payments, the amount still due at the due date replaces the total tax
            ' due.
            If _Return.HasValidPayments Then totalTaxDue = _Return.GetRemainingTaxDueAtDueDate()

            Return totalTaxDue
        End Get
    End Property

    Public ReadOnly Property GetTotalPrincipalPaymentMadeBeforeDueDate() As Decimal
        Get
            Dim r As New Decimal
            ' Assigning Nothing to a Decimal gives 0. So 0 is returned when there are no valid
            ' payments.
            r = Nothing
            If _Return.HasValidPayments Then r = _Return.GetTotalPrincipalPaymentMadeBeforeDueDate

            Return r
        End Get
    End Property

    ''' <summary>
    ''' This builds case bodies for a client-side JavaScript switch. "NSF" calls calcNSF() in the
    ''' browser, and every other fee type returns its default amount as a literal.
    ''' </summary>
    Protected ReadOnly Property GetDefaultFeeTypesCodeSwitch() As String
        Get
            Dim s As New StringBuilder
            For Each ft As cFeeType In Globals.FeeTypes
                s.Append("   case """)
                s.Append(ft.FeeTypeCode)
                s.Append(""":")
                s.Append(vbNewLine)
                If (ft.FeeTypeCode = "NSF") Then
                    s.Append("       return ")
                    s.Append("calcNSF()")
                    s.Append(";")
                Else
                    s.Append("       return ")
                    s.Append(ft.DefaultFeeAmount.ToString())
                    s.Append(";")
                End If
                s.Append(vbNewLine)
                s.Append("   break;")
                s.Append(vbNewLine)
            Next

            Return s.ToString()
        End Get
    End Property
    Protected ReadOnly Property IsUserAdmin() As Boolean
        Get
            Return IsEmployee()
        End Get
    End Property

    Protected ReadOnly Property MaxCredit() As Decimal
        Get
            Return _MaxCredit
        End Get
    End Property

    Private _MaxCredit As Decimal

    Protected ReadOnly Property SubReturnScript() As String
        Get
            Return _SubReturnScript
        End Get
    End Property
    Private _SubReturnScript As String

    Protected ReadOnly Property AmountPaid() As Decimal
        Get
            If (_Return IsNot Nothing) Then Return _Return.TotalPaid

            ' Nothing converts to 0 here. In the Boolean properties below, it converts to False.
            Return Nothing
        End Get
    End Property
    Protected ReadOnly Property ReturnHandle() As cReturn
        Get
            Return _Return
        End Get
    End Property
    Protected ReadOnly Property RatesScript() As String
        Get
            If (_Return IsNot Nothing) Then Return _Return.GenerateInterestCalcJavaScript()

            Return ""

        End Get
    End Property

    Protected ReadOnly Property ShowUseCreditCheckBox() As String
        Get
            ' This is the JavaScript literal "false", always.
            Return False.ToString().ToLower()
        End Get
    End Property

    Protected ReadOnly Property WaivePenalty() As Boolean
        Get
            If (_Return IsNot Nothing) Then Return _Return.WaivePenalty

            Return Nothing
        End Get
    End Property

    Protected ReadOnly Property KeepCollectionAllowance() As Boolean
        Get
            If (_Return IsNot Nothing) Then Return _Return.KeepCollectionAllowance
            Return Nothing
        End Get
    End Property

    Protected ReadOnly Property MinPenaltyAmount() As String
        Get
            ' When no rate exists for the period, this throws an ApplicationException naming the
            ' month and year. Other properties that read PeriodRateInfo do not check for this.
            If (PeriodRateInfo Is Nothing) Then Throw New ApplicationException("No Period Rate Data for " & ReturnMonth & "/" & ReturnYear & "!")
            ' This format gives up to 23 decimal places, with no trailing zeros and no group
            ' separator. For example, 25 gives "25" and 0.00016 gives "0.00016".
            Return PeriodRateInfo.MinimumPenalty.ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property PenaltyPercentage() As String
        Get
            ' The percentage is turned into a fraction. For example, 10 becomes "0.1".
            Return (PeriodRateInfo.PenaltyPercentage / 100).ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property PenaltyStatute_213_21_b_a() As String
        Get
            Dim r As Double = _Return.PenaltyStatute_213_21_b_a()
            Return (r / 100).ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property GetInterestBalance() As Decimal
        Get
            If (_Return IsNot Nothing) AndAlso (_Return.HasValidPayments) Then
                ' Option Compare Text makes these "=" tests case-insensitive. The same applies to
                ' every status and fee-code comparison in this file.
                If _Return.Status.Trim = "I" Then        'Intent To File
                    Return Nothing
                End If
                If _Return.Status.Trim = "P" Then        'Pending
                    Return Nothing
                End If
                ' Redirecting with True ends the request, so returns in this set never reach the
                ' page with a computed interest balance.
                If (cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(_Return.ReturnID)) Then
                    'redirect to Rebuild the Returns History. 
                    'Do not trust I.E.Interest (I.E.So was diplayed as an Amendment instead of an Original during the rebuild by period/fiscal)
                    Response.Redirect($"~/AccountSummary.aspx?accountid={ _Return.AccountID}", True)
                    Return Nothing
                End If
                ' Intent-to-file ("I") and pending ("P") returns give 0, because Nothing converts
                ' to 0 for Decimal. So does a return without valid payments.
                Return _Return.TotalInterestAsOfLastPayment
            End If
            Return Nothing
        End Get
    End Property

    Protected ReadOnly Property GetInterestStartingAmount() As Decimal
        Get
            If (_Return IsNot Nothing) Then Return _Return.Interest

            Return Nothing
        End Get
    End Property
    Protected ReadOnly Property HasPayments() As String
        Get
            ' The value is lowercased because Boolean.ToString gives "True"/"False", and the
            ' result is emitted as a JavaScript literal.
            If (_Return IsNot Nothing) Then Return _Return.HasValidPayments.ToString().ToLower

            Return False.ToString().ToLower
        End Get
    End Property
    Protected ReadOnly Property HasReturnBeenSubmitted() As Boolean
        Get
            If (_Return IsNot Nothing) Then Return _Return.IsSubmitted

            Return Nothing
        End Get
    End Property
    Protected ReadOnly Property OverrideTotalTaxDue() As String
        Get
            If (_Return IsNot Nothing) Then Return _Return.OverrideTotalTaxDue.ToString().ToLower

            Return ""
        End Get
    End Property

    Protected ReadOnly Property ReturnEditable() As Boolean
        Get
            Dim bReturnEditable As Boolean = False

            If (_Return IsNot Nothing) Then bReturnEditable = _Return.ReturnEditable

            Return bReturnEditable
        End Get
    End Property

    ''' <summary>
    ''' Returns the Total Tax Amount that is due for the taxes collected during the time period
    ''' </summary>
    Protected ReadOnly Property GetPrincipalAmount() As String
        Get
            Dim principalBalance As String = String.Empty

            If (_Return IsNot Nothing) Then
                ' The amount always has two decimals and no group separator. For example, 1234.5
                ' gives "1234.50". "0" is used when there is no return.
                principalBalance = _Return.PrincipalBalance.ToString("0.00")
            Else
                principalBalance = "0"
            End If

            Return principalBalance
        End Get
    End Property

    ''' <summary>
    ''' Returns the percentage at which we will calculate the interest rate based on the amount of days it has been since return's due date
    ''' </summary>
    Protected ReadOnly Property PerDiemInterestRate() As String
        Get
            If (_Return IsNot Nothing) Then Return PeriodRateInfo.PerDiemInterestRate.ToString("0.#######################")
            Return ""
        End Get
    End Property

    Protected ReadOnly Property DueDate() As String
        Get
            If (_Return IsNot Nothing) Then Return _Return.DueDate.ToShortDateString

            Return ""
        End Get
    End Property


    Protected ReadOnly Property GetInterestStartDate() As String
        Get
            If (_Return IsNot Nothing) Then
                Dim interestStartDate As Date = _Return.DueDate

                If (_Return.HasValidPayments) Then
                    If (Not _Return.AmendMode) Then
                        Dim lp As cPayment = _Return.GetLastPayment(True)

                        If (lp IsNot Nothing) Then
                            ' The interest start moves to the last posted payment only when all of
                            ' these hold: the return is not in amend mode, that payment came after
                            ' the due date, and an interest balance remains. Otherwise it stays at
                            ' the due date.
                            If (lp.PostedDate > _Return.DueDate) Then
                                'Should not happen unless return is the current open return.. therefor no penalty should be calculated other than the intial OriginalPenalty
                                'Calculated on the Return's Due Date.
                                'If due to Data entry Error ie D76 issue, then we can show the penalty regardless
                                'Take resonsibility that data entry is correct and show it to the User so that it is not a hidden balance.
                                If (_Return.InterestBalance <> 0) Then
                                    'FYI: In the CalculateInterest Screen when data entry error occures, the center to calculate starts with the last entered payments date meaning
                                    'The interest rates are subract from - Return's Due Date to - Payment Date that causes the inconsitancy issue
                                    'Further testing reveals that the issue of InterestBalance being more than Balance is taking place when 2 or more payments have extream 
                                    '   Date differences (By several months to years Try Feb 5th 2020 then Sept 10th 2021) Then also add a month to test in between
                                    'Getting Cute!:  (ie) the 2020 Feb 5th was $100 and the Sept 10th 2021 was $1000 Then add the LatePayment of $50 on April 15, 2021
                                    '   Interest last paied will be shown on Feb 5th, 2020 and is greater than the Balance
                                    'So setting the interest start date to the last payment date makes sure the Interest does create consitant issues
                                    interestStartDate = lp.PostedDate
                                End If
                            End If
                        End If
                    End If
                End If
                Return interestStartDate.ToShortDateString
            End If

            Return ""
        End Get
    End Property


    Protected ReadOnly Property PenaltyWaived() As Boolean
        Get
            If (_Return IsNot Nothing) Then Return _Return.WaivePenalty

            Return False
        End Get
    End Property

    Dim _PeriodRateInfo As cPeriodRate
    ''' <summary>
    ''' Returns the Period Rate Object containing tax rates and penalty rates, etc... based on the return date
    ''' </summary>
    Public ReadOnly Property PeriodRateInfo() As cPeriodRate
        Get
            ' The rate is loaded once per control instance. Changing ReturnYear or ReturnMonth
            ' after the first read does not reload it.
            If (_PeriodRateInfo Is Nothing) Then _PeriodRateInfo = DataLayer.Globals.PeriodRates.GetByPeriod(ReturnYear, ReturnMonth)

            Return _PeriodRateInfo
        End Get
    End Property


    Protected ReadOnly Property AllowanceMax() As Decimal
        Get
            Return PeriodRateInfo.AllowanceMaxAmount
        End Get
    End Property

    ''' <summary>
    ''' Since Collection Allowance is a user-specific thing, the way we did was to calculate 
    ''' the limits of collection allowance based on a total of all the returns this user as
    ''' filed for this month. So, we get all his returns for the month and add up the gross
    ''' amounts to get the total gross amount. 
    ''' This factors in all those returns added together.
    ''' </summary>
    Protected ReadOnly Property AllowanceMaxAccrossAccountsFactor() As Decimal
        Get
            Dim LimitFactor As Integer = 0
            Dim myAccount As cAccount = New cAccount(DataLayer.DataBase, DataLayer.Globals)
            ' The result is an integer factor for the picked account, returned as a Decimal.
            LimitFactor = myAccount.GetManagedAccountMultiplyFactor(Me.PropertyAccount.AccountID)

            Return LimitFactor
        End Get
    End Property

    Protected ReadOnly Property TaxRate() As Decimal
        Get
            ' The rate is looked up for this return's account and period, then converted from a
            ' percentage. For example, 6 becomes 0.06.
            Return PeriodRateInfo.TaxRatePercentageCustom(Me._Return.AccountID, Me._Return.ReturnYear, Me._Return.ReturnMonth) / 100
        End Get
    End Property

    Protected ReadOnly Property AllowanceRate() As Decimal
        Get
            Return PeriodRateInfo.AllowanceRatePercent / 100

        End Get
    End Property

    Protected ReadOnly Property UseCollectionAllowanceLimitationsForCreditCardOnlyDiscounts As Boolean
        Get
            Return True
        End Get
    End Property


#End Region


#Region " * Properties "

    ''' <summary>
    ''' Possible R/W namespace resource to hold value between postbacks
    ''' </summary>
    Public Property AmendModeHF() As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(hfAmendMode.Value)
        End Get
        Set(ByVal Value As Boolean)
            ' The flag is stored in the hidden field as "1" or "0" so it survives postbacks.
            hfAmendMode.Value = IIf(Value = True, "1", "0").ToString()
        End Set
    End Property

    Public ReadOnly Property EditMode() As FENRIZA.Excise.ExciseWeb.modEnums.enumReturnEditMode
        Get
            Return _EditMode
        End Get
    End Property

    Public Property ReturnType() As String
        Get
            Return PropertyAccount.ReturnType
        End Get
        Set(ByVal value As String)
            PropertyAccount.ReturnType = value
        End Set
    End Property

    Public Property UpdateReturnData() As Boolean
        Get
            Return _RepopData
        End Get
        Set(ByVal Value As Boolean)
            _RepopData = Value
        End Set
    End Property

    Public Property AccountPickerValue() As Integer
        Get
            Return PropertyAccount.AccountID
        End Get
        Set(ByVal value As Integer)
            PropertyAccount.AccountID = value
        End Set
    End Property

    Public Property ReturnMonth() As Integer
        Get
            Return PropertyAccount.ReturnMonth
        End Get
        Set(ByVal Value As Integer)
            PropertyAccount.ReturnMonth = Value
        End Set
    End Property

    Public Property ReturnYear() As Integer
        Get
            Return PropertyAccount.ReturnYear
        End Get
        Set(ByVal Value As Integer)
            PropertyAccount.ReturnYear = Value
        End Set
    End Property
    Public ReadOnly Property AccountValid() As Boolean
        Get
            Return PropertyAccount.ValidCoupon
        End Get
    End Property

    Dim _Return As cReturn

    Public Property ReturnClass() As cReturn
        Get
            Return Me._Return
        End Get
        Set(ByVal value As cReturn)
            Me._Return = value
        End Set
    End Property
#End Region

    Private Function GetControlThatCausedPostBack(ByVal page As Page) As Control
        'initialize a control and set it to null
        Dim ctrl As Control = Nothing

        'Get the event target name and find the control
        Dim ctrlName As String = page.Request.Params.Get("__EVENTTARGET")

        ' __EVENTTARGET is empty for ordinary submit buttons. In that case no control is found and
        ' Nothing is returned.
        If (Not String.IsNullOrEmpty(ctrlName)) Then
            ctrl = page.FindControl(ctrlName)
        End If

        Return ctrl
    End Function

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        imgViewHistory.Visible = IsEmployee()
        Dim generalpostBackControlFromMailInPayment As Control = GetControlThatCausedPostBack(Page)
        If generalpostBackControlFromMailInPayment IsNot Nothing Then
            If generalpostBackControlFromMailInPayment.ID = "RBMailInPayment" Or generalpostBackControlFromMailInPayment.ID = "RBPayOnline" Then
                If (_Return.Status = "A") Then
                    ' The redirect turns the radio postback into a plain GET of the same URL. A
                    ' browser refresh therefore cannot repeat the fee change.
                    ManageMailInPaymentFeeUnderFS213755(Nothing, _Return, False, generalpostBackControlFromMailInPayment.ID)
                    'to overcome adding fee 2+ times resulting in not adding interest to the return's JT_Return_MasterX table when adding the fee to the JT_Return_DetailX Fees added after the return ?
                    Response.Redirect(Request.RawUrl)
                End If
            End If
        End If
    End Sub

    Public Function GetFeeFs213755() As cFeeType
        Dim fees = DataLayer.Globals.FeeTypes
        Dim MailInPaymentFeeType As cFeeType = Nothing
        For Each selectedFeeType As cFeeType In fees
            If selectedFeeType.FeeTypeCode = "FS_213_755" Then
                MailInPaymentFeeType = selectedFeeType
                Exit For
            End If
        Next
        If MailInPaymentFeeType Is Nothing Then
            Me.lblMailInPaymentMessage.Visible = True
            Me.lblMailInPaymentMessage.Text = "Error: Fee FS_213_755 not found"
        End If
        Return MailInPaymentFeeType
    End Function

    Public Function FS_213_755RulesApply(ByVal myAccount As cAccount, tReturn As cReturn) As Boolean
        Dim appliesTo As Boolean = False

        If (tReturn.Status <> "A") Then Return appliesTo 'not an original return bye the nature of amendments and others

        Dim myDataLayer = DataLayer

        ' A setting of 0 turns the rule off. Any other value is the threshold the prior fiscal
        ' year's total tax must exceed.
        If myDataLayer.Settings.MailInPaymentFS_213_755 = 0 Then
            lblMailInPaymentMessage.Visible = False
            'maxAllowedTaxDueFor213755 = 0 is used to turn off this rule
            Return appliesTo
        End If

        If myAccount Is Nothing Then myAccount = tReturn.GetAccount()

        'Account rule check
        If myAccount.NotApplyMailInPaymentFS_213_755() Then Return appliesTo

        Dim selectedFeeType As cFeeType = GetFeeFs213755()

        If selectedFeeType Is Nothing Then Return appliesTo

        Dim totalTaxDue = myAccount.ReturnTotalTaxDueForPriorFiscalYear()

        ' The comparison is strictly greater than. With a threshold of 5000, a prior fiscal total
        ' of 5000 does not apply the fee, but 5000.01 does.
        If totalTaxDue > myDataLayer.Settings.MailInPaymentFS_213_755 Then
            appliesTo = True
        End If


        Return appliesTo
    End Function

    Public Function ManageMailInPaymentFeeUnderFS213755(ByVal myAccount As cAccount, tReturn As cReturn, JustSetupMessages As Boolean, buttonToggleName As String) As Boolean
        Dim FeeAdjusted As Boolean = False
        RBMailInPayment.AutoPostBack = True
        RBPayOnline.AutoPostBack = True
        ' The radio buttons post back only while the fee rule applies. Otherwise both are turned
        ' off here, and toggling them causes no server round trip.
        Dim appliesTo As Boolean = FS_213_755RulesApply(myAccount, tReturn)
        If Not appliesTo Then
            RBMailInPayment.AutoPostBack = False
            RBPayOnline.AutoPostBack = False
            Return FeeAdjusted
        End If

        Dim myDataLayer = DataLayer

        If myAccount Is Nothing Then myAccount = tReturn.GetAccount()
        Dim jsIDForOneTimeOnly = "setReloadDefaultForRadioButtonsControl"
        Dim ssNameForOneTimeOnly = "setReloadDefaultForRadioButtons"
        ' The cached radio choice is tied to one return. Opening a different ReturnID clears the
        ' stored choice, so the radio buttons fall back to their markup defaults.
        If Session(jsIDForOneTimeOnly) IsNot Nothing AndAlso Session(jsIDForOneTimeOnly).ToString() = tReturn.ReturnID.ToString() Then
            'Send the Cached session value for the radio button.
        Else
            'reset the value
            Session(jsIDForOneTimeOnly) = tReturn.ReturnID.ToString()
            Session(ssNameForOneTimeOnly) = String.Empty
        End If

        'Allow controls to set and reset these value if they need to
        If buttonToggleName = "RBPayOnline" Or Session(ssNameForOneTimeOnly).ToString() = "RBPayOnline" Then
            Session(ssNameForOneTimeOnly) = "RBPayOnline"
            RBMailInPayment.Checked = False
            RBPayOnline.Checked = True
        End If
        If buttonToggleName = "RBMailInPayment" Or Session(ssNameForOneTimeOnly).ToString() = "RBMailInPayment" Then
            Session(ssNameForOneTimeOnly) = "RBMailInPayment"
            RBMailInPayment.Checked = True
            RBPayOnline.Checked = False
        End If

        ' The lookup cannot come back Nothing here. FS_213_755RulesApply returns False when the
        ' fee type is missing, so this line is reached only after it was found.
        Dim selectedFeeType As cFeeType = GetFeeFs213755()

        'This control supports interaction from the RadioButtons, for mailIn or PayOnline on the page.
        If RBMailInPayment.Checked Then

            Dim totalTaxDue = myAccount.ReturnTotalTaxDueForPriorFiscalYear()
            'here is some code copied from below to reapply the message when the amount is wrong,
            'then to take the fee off the return if its there.
            If totalTaxDue > myDataLayer.Settings.MailInPaymentFS_213_755 Then
                Me.lblMailInPaymentMessage.Visible = True

                ' This fills the amount into whatever text the label already holds. When
                ' JustSetupMessages is True, the next lines replace that text with the full
                ' message anyway.
                Me.lblMailInPaymentMessage.Text = Me.lblMailInPaymentMessage.Text.Replace("__amount__", selectedFeeType.DefaultFeeAmount.ToString("C"))
                If JustSetupMessages Then
                    Me.lblMailInPaymentMessage.Text = "Prior Fiscal Total of __fiscalTotal__ qualifies this Return for a mail-in fee of __amount__."
                    Me.lblMailInPaymentMessage.Text = Me.lblMailInPaymentMessage.Text.Replace("__fiscalTotal__", totalTaxDue.ToString("C")).Replace("__amount__", selectedFeeType.DefaultFeeAmount.ToString("C"))
                    ' The finished message is kept in session under
                    ' "lblMailInPaymentMessageBottom".
                    Session("lblMailInPaymentMessageBottom") = Me.lblMailInPaymentMessage.Text
                End If

            Else
                Me.lblMailInPaymentMessage.Visible = False
                Me.lblMailInPaymentMessage.Text = ""
            End If

        End If
        'sets the text boxes bottom left of the page.

        'after all that is done, look at the radio button and if they are paying online and the fee is there, turn it off.
        If RBPayOnline.Checked AndAlso tReturn.Fee3Type = selectedFeeType.FeeTypeCode Then
            FeeAdjusted = True
            tReturn.Fee3Amount = Nothing
            tReturn.Fee3Type = String.Empty
            tReturn.Fee3Description = String.Empty
        End If
        If JustSetupMessages Then Return FeeAdjusted

        '       otherwise if they are paying by mail they want the fee on their return

        If RBMailInPayment.Checked AndAlso tReturn.Fee3Type = String.Empty Then
            'set the Fee3 information
            FeeAdjusted = True
            tReturn.Fee3Amount = selectedFeeType.DefaultFeeAmount
            tReturn.Fee3Type = selectedFeeType.FeeTypeCode
            tReturn.Fee3Description = selectedFeeType.FeeTypeDescription
        End If

        ' The receipt amounts are copied from the text boxes before saving. Without this, unsaved
        ' entries on the page would be lost when the fee change is persisted.
        tReturn.GrossReceipts = txtGrossRentalReceipts.ValueDecimal
        tReturn.ExemptReceipts = txtExemptRentalReceipts.ValueDecimal
        tReturn.Save()

        Return FeeAdjusted
    End Function

    ''' <summary>
    ''' need to be called BEFORE databinding for the page.
    ''' </summary>
    Private Sub InsReturnMessage_PreRenderContent(ByRef psContent As String) Handles InsReturnMessage.PreRenderContent
        Dim myDataLayer = DataLayer
        ' Standard replacements run first. The return, account and period-rate fields are then
        ' replaced in the result when a return is loaded.
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)

        If _Return Is Nothing Then Exit Sub
        Dim fc As New FENRIZALib.FieldsCollection
        _Return.AddToFieldsCollection(fc)
        _Return.GetAccount.AddToFieldsCollection(fc)
        _Return.PeriodRate.AddToFieldsCollection(fc)
        psContent = fc.DoTextReplacement(psContent)

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        HandlePreRenderIssues()
        ' Focus goes to the first sub-return gross entry when one is shown. Otherwise it goes to
        ' the gross receipts box, but only if that box is enabled and visible.
        If (Me.SubReturnControl1.Visible AndAlso Me.SubReturnControl1.FirstSubReturnEntryLine IsNot Nothing) Then
            Me.SetFocus(Me.SubReturnControl1.FirstSubReturnEntryLine.GrossEntry)
        ElseIf (Me.txtGrossRentalReceipts.Enabled AndAlso Me.txtGrossRentalReceipts.Visible) Then
            Me.SetFocus(Me.txtGrossRentalReceipts)
        End If
    End Sub

    ''' <summary>
    ''' Handles what happens when someone clicks on "Use Sub-Accounts." checkbox
    ''' </summary>
    Private Sub chkUseSubAccounts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkUseSubAccounts.CheckedChanged
        RaiseEvent ToggleSubAccount()
    End Sub

    ''' <summary>
    ''' Most likely not used... '
    ''' </summary>
    Protected Sub btnSaveSubAccountsUploadTempFileAsCSV_Click(sender As Object, e As EventArgs) Handles btnSaveSubAccountsUploadTempFileAsCSV.Click
        DownLoadTemplate(".csv")
    End Sub
    ''' <summary>
    ''' Most likely not used... '
    ''' </summary>
    Protected Sub btnSaveSubAccountsUploadTempFile_Click(sender As Object, e As EventArgs) Handles btnSaveSubAccountsUploadTempFile.Click
        DownLoadTemplate(".txt")
    End Sub
    Private Sub DownLoadTemplate(downloadExt As String)
        Dim m As List(Of SubReturnControlEntries) = New List(Of SubReturnControlEntries)
        For Each srCol As cSubReturn In _Return.Subreturns
            Dim sre As SubReturnControlEntries
            sre = New SubReturnControlEntries With {
                .PioneerParentAccountId = srCol.ManagedAccount.AccountID.ToString(),
                .PioneerAccountOwnerId = srCol.OwnerAccountID.ToString(),
                .AccountGrossReceipts = srCol.GrossReceipts.ToString("N2").Replace(",", ""),
                .AccountExcemptReceipts = srCol.ExemptReceipts.ToString("N2").Replace(",", ""),
                .ValdaViaExciseAccountOwnerName = srCol.OwnerAccountName.Replace(",", "__comma__").Replace("-", "__quote__"),
                .ValdaViaExciseParentAccountName = _Return.GetAccount().User.UserName.Replace(",", "__comma__").Replace("-", "__quote__")
            }
            m.Add(sre)
        Next
        ' The file name comes from the first sub-return's parent ID and name. It is "Account
        ' Unknown" when there are no sub-returns.
        Dim firstAccount As String = "Account Unknown"
        If m.Count > 0 Then
            firstAccount = m(0).PioneerParentAccountId & " " & m(0).ValdaViaExciseParentAccountName
        End If
        firstAccount = firstAccount.Replace(" ", "_")
        ' Names longer than 45 characters are cut to 44, and the extension is added after the cut.
        ' A 45-character name is kept whole.
        If firstAccount.Length > 45 Then firstAccount = firstAccount.Substring(0, 44)
        firstAccount &= downloadExt

        Response.Clear()
        Response.ClearHeaders()
        ' The content type is "text/csv" for both the ".csv" and the ".txt" download.
        Response.ContentType = "text/csv"
        Response.AppendHeader("Content-Disposition", String.Format("attachment;filename={0}", firstAccount))
        Response.Write(SubReturnControlEntries.ToStringBody(downloadExt, m))
        Response.Flush()
        ' Response.End ends the request here, so the download is the whole response.
        Response.End()
        Response.Redirect(Request.Url.ToString())
    End Sub
    Protected Sub btnUploadSubAccountsUploadTempFile_Click(sender As Object, e As EventArgs) Handles btnUploadSubAccountsUploadTempFile.Click
        Dim deliminator = SubReturnControlEntries.sepCharacterAsPipe
        Dim getCSVText As String = String.Empty
        If FileUploadSubAccountsUploadTempFile.HasFile Then
            Dim sFileName As String
            Try
                sFileName = Server.MapPath(FileUploadSubAccountsUploadTempFile.FileName).ToLower()
                ' The delimiter is pipe unless the name ends in ".csv". Appending ".txt" changes
                ' only this local name; the file itself is read from the posted stream and never
                ' written to disk.
                If sFileName.EndsWith(".csv") Then
                    deliminator = SubReturnControlEntries.sepCharacterAsComma
                ElseIf Not sFileName.EndsWith(".txt") Then
                    sFileName &= ".txt"
                End If

                Using sReader As TextReader = New StreamReader(Me.FileUploadSubAccountsUploadTempFile.PostedFile.InputStream)
                    Using reader As CsvReader = New CsvReader(sReader)
                        getCSVText = String.Empty
                        reader.Parser.Configuration.Delimiter = deliminator
                        ' GetRecords reads lazily, so parse errors are raised inside the loop
                        ' below. The session list is replaced only when every row was read.
                        Dim records As IEnumerable(Of SubReturnControlEntries) = reader.GetRecords(Of SubReturnControlEntries)()
                        Dim items As New List(Of SubReturnControlEntries)
                        For Each sre As SubReturnControlEntries In records
                            ' Each record is trimmed before it is stored.
                            sre.TrimAll()
                            items.Add(sre)
                        Next
                        Session("SubReturnControlEntriesList") = items
                    End Using
                End Using

            Catch ex As Exception
                ExciseWebGlobal.LogException(ex, "btnUploadSubAccountsUploadTempFile_Click() ", TraceEventType.Warning)
                litInfoMessage.Text = "Error:  The sub-account file could not be read. Please check the file format and delimiter, then upload it again."
                Return
            End Try
        End If
        ' The redirect turns the upload POST into a GET, so refreshing the page does not resubmit
        ' the file.
        Response.Redirect(Request.Url.ToString())
    End Sub

End Class
