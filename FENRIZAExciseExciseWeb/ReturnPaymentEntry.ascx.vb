' Renders one tax return as a row of a payment entry form. It shows the period link, due date,
' amount due, amount paid and balance, each amount with a tooltip that breaks it down by
' component, plus a last-payment receipt link and a currency box for the amount to apply. The host
' must set ReturnClass before the Load event, because Page_Load calls SetReturnData, which reads
' the return throughout. The host reads the entered amount back through Amount or the exposed edit
' control, and handles DoPayWithCredit, which the credit link raises on click with a freshly
' recomputed amount.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib

Public Class ReturnPaymentEntry
    Inherits ExciseWebControl

    Protected WithEvents lnkEdit As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents imgAccounting As Global.System.Web.UI.WebControls.Image
    Protected WithEvents hlReturnPeriod As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents hlScheduledPayments As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents ltlScheduledText As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents lblImageDash As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkView As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblDueDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCouponAllowanceTaken As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblAmountDue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdLastPaid As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents hlLastPaid As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblAmountPaid As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblBalance As Global.System.Web.UI.WebControls.Label
    Protected WithEvents wceAmount As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
    Protected WithEvents hlAutoFill As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lbUseCredit As Global.System.Web.UI.WebControls.LinkButton

    Public Event DoApplyAmount(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
    ''' <summary>
    ''' Raised only from lbUseCredit_Click, with the account's available credit capped at the
    ''' return's BalanceAsOfDate.
    ''' </summary>
    Public Event DoPayWithCredit(ByVal tReturn As cReturn, ByVal pdecCreditAmount As Decimal)

    Public ReadOnly Property BalanceLabel() As Web.UI.WebControls.Label
        Get
            Return Me.lblBalance
        End Get
    End Property

    ''' <summary>
    ''' The edit control and its client-side events are exposed so the host can attach its own
    ''' scripts and read the entered value.
    ''' </summary>
    Public ReadOnly Property AmountApplyControl() As Infragistics.WebUI.WebDataInput.WebCurrencyEdit
        Get
            Return Me.wceAmount
        End Get
    End Property

    Public ReadOnly Property AmountClientScript() As Infragistics.WebUI.WebDataInput.ClientSideEvents
        Get
            Return Me.wceAmount.ClientSideEvents
        End Get
    End Property

    Dim _doApplyAmounts As Boolean = False

    Public Property DoApplyAmounts() As Boolean
        Get
            Return _doApplyAmounts
        End Get
        Set(ByVal value As Boolean)
            _doApplyAmounts = value
        End Set
    End Property
    Dim _Amount As Decimal = 0D
    ''' <summary>
    ''' Reads and writes the currency edit directly rather than _Amount, so after postback data
    ''' loads it returns what the user typed.
    ''' </summary>
    Public Property Amount() As Decimal
        Get
            Return Me.wceAmount.ValueDecimal
        End Get
        Set(ByVal value As Decimal)
            Me.wceAmount.ValueDecimal = value
        End Set

    End Property

    Dim _Return As cReturn = Nothing
    ' Return 
    Public Property ReturnClass() As cReturn
        Get
            Return Me._Return
        End Get
        Set(ByVal value As cReturn)
            Me._Return = value
        End Set
    End Property

    ''' <summary>
    ''' The rendered client id, which scripts such as fillAppliedWithBalance need to find the input
    ''' box.
    ''' </summary>
    Public ReadOnly Property AmountEntryBoxID() As String
        Get
            Return Me.wceAmount.ClientID
        End Get
    End Property

    ''' <summary>
    ''' SetReturnData runs on every load, postbacks included, so all labels and links are rebuilt
    ''' from the current return each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SetReturnData()
        Dim App As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        If App.Settings.ShowCurrencySymbol = False Then
            If Not Page.IsPostBack Then
                ' The format is cloned before editing because a culture's NumberFormatInfo can be
                ' read-only, and assigning CurrencySymbol on it would throw.
                Dim nfi As Globalization.NumberFormatInfo = CType(Me.wceAmount.NumberFormat.Clone, System.Globalization.NumberFormatInfo)
                nfi.CurrencySymbol = ""
                Me.wceAmount.NumberFormat = nfi
            End If
        End If
    End Sub


    Private Sub SetReturnData()
        Dim isEmployeeUser As Boolean = Me.IsEmployee()

        Dim App As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        Dim sb As New System.Text.StringBuilder

        Me.hlReturnPeriod.ToolTip = "Return Type: " & Me._Return.ReturnTypeDescription & " (" & Me._Return.ID & ")"

        Me.hlReturnPeriod.NavigateUrl = "~/" & Me._Return.PeriodHyperlinkURL()
        Me.hlReturnPeriod.Text = Me._Return.PeriodInEnglish(False)

        ' There is no Else branch, so when nothing is pending these controls keep the visibility
        ' set in the markup.
        If Me._Return.PendingPaymentCount > 0 Then
            Me.hlScheduledPayments.Visible = True
            Me.ltlScheduledText.Text = "(" & Me._Return.PendingPaymentAmount().ToString("c") & ", will be paid by your bank)"
            Me.ltlScheduledText.Visible = True
        End If



        lblCouponAllowanceTaken.Text = Me._Return.CouponCollectionAllowance.ToString("c")

        If Me._Return.IsNeeded = True Then
            lblDueDate.Text = Me._Return.DueDate.ToShortDateString

            ' This test compares full date and time against now, but the balance test further down
            ' compares dates only. A return due today can therefore show a red due date while the
            ' balance is not yet flagged.
            If Me._Return.DueDate < FENRIZALib.FENRIZATime.Now() And Me._Return.IsActive = True Then
                lblDueDate.ForeColor = Drawing.Color.DarkRed
                lblDueDate.ToolTip = "This return is past due."
            End If
        Else
            lblDueDate.Text = "Not Needed"
        End If

        'Amount Due
        lblAmountDue.Text = Me._Return.TotalDue.ToString("c")
        ' Each tooltip lists tax, penalty and interest on separate lines. Fee lines are added only
        ' for the fees the return actually has.
        sb.Append("Total Tax Due: " & Me._Return.TaxAfterCollectionAllowance.ToString("c") & ControlChars.NewLine)
        sb.Append("Total Penalty Due: " & Me._Return.Penalty.ToString("c") & ControlChars.NewLine)
        sb.Append("Total Interest Due: " & Me._Return.Interest.ToString("c"))
        If Me._Return.HasFee1 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee1Description & " Due: " & Me._Return.Fee1Amount.ToString("c"))
        If Me._Return.HasFee2 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee2Description & " Due: " & Me._Return.Fee2Amount.ToString("c"))
        lblAmountDue.ToolTip = sb.ToString()

        ' Only employees see the last-paid column. The receipt link below is still filled in for
        ' everyone when payments exist.
        Me.tdLastPaid.Visible = isEmployeeUser

        If Me._Return.HasValidPayments Then
            Dim paymentMade As cPayment = Me._Return.GetLastPayment(True)
            hlLastPaid.Text = paymentMade.PostedDate.ToShortDateString
            hlLastPaid.ToolTip = "See the Receipt# " & paymentMade.ID & " for the last Payment made on " & _
                paymentMade.PostedDate.ToLongDateString & " " & paymentMade.PostedDate.ToLongTimeString
            hlLastPaid.NavigateUrl = "~/Receipt.aspx?id=" & paymentMade.ID
        End If

        lblAmountPaid.Text = Me._Return.TotalPaid.ToString("c")


        ' Clearing the builder lets it be reused for the next tooltip without carrying over the
        ' amount-due text.
        sb.Length = 0
        sb.Append("Tax Paid: " & Me._Return.PrincipalPaid.ToString("c") & ControlChars.NewLine)
        sb.Append("Penalty Paid: " & Me._Return.PenaltyPaid.ToString("c") & ControlChars.NewLine)
        sb.Append("Interest Paid: " & Me._Return.InterestPaid.ToString("c"))
        If Me._Return.HasFee1 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee1Description & " Paid: " & Me._Return.Fee1Paid.ToString("c"))
        If Me._Return.HasFee2 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee2Description & " Paid: " & Me._Return.Fee2Paid.ToString("c"))
        lblAmountPaid.ToolTip = sb.ToString()


        sb.Length = 0

        lblBalance.Text = Me._Return.BalanceAsOfDate.ToString("c")
        ' Past due means the due date is before today, with time ignored, and only while the
        ' return is active. In that case the balance tooltip starts with a warning line.
        If Me._Return.DueDate.Date < FENRIZATime.Now.Date And Me._Return.IsActive = True Then
            lblBalance.Font.Bold = True
            sb.Append("This Return is Past Due!" & ControlChars.NewLine)
            lblBalance.ForeColor = Drawing.Color.DarkRed
        Else
            lblBalance.Font.Bold = True
            lblBalance.ToolTip = ""
            lblBalance.ForeColor = Drawing.Color.Black
        End If
        sb.Append("Tax Balance: " & Me._Return.PrincipalBalance.ToString("c") & ControlChars.NewLine)
        sb.Append("Penalty Balance: " & Me._Return.PenaltyBalance.ToString("c") & ControlChars.NewLine)
        sb.Append("Interest Balance: " & Me._Return.InterestBalance.ToString("c"))
        If Me._Return.HasFee1 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee1Description & " Balance: " & Me._Return.Fee1Balance.ToString("c"))
        If Me._Return.HasFee2 = True Then sb.Append(ControlChars.CrLf & Me._Return.Fee2Description & " Balance: " & Me._Return.Fee2Balance.ToString("c"))
        lblBalance.ToolTip = sb.ToString()


        ' The credit link appears only when the account has positive available credit and either
        ' the user is an employee or credit is not locked. The locked text on the next lines is
        ' therefore shown only to employees.
        If Not Me._Return.GetParentAccount.AvailableCredit <= 0 Then
            If ExciseWebGlobal.CurrentUser.IsEmployee OrElse Me._Return.GetParentAccount.CreditLock = False Then
                lbUseCredit.Visible = True
                lbUseCredit.Text = "Use Credit"
                Dim CreditAmount As Decimal = Me._Return.GetParentAccount.AvailableCredit
                ' The offered credit never exceeds what is owed. For example, credit of 150.00
                ' against a balance of 100.00 offers 100.00.
                If CreditAmount > Me._Return.BalanceAsOfDate Then CreditAmount = Me._Return.BalanceAsOfDate
                lbUseCredit.Text = " - Use Credit"
                If Me._Return.GetParentAccount.CreditLock Then lbUseCredit.Text = "Credit Fozen"
                lbUseCredit.ToolTip = "Use a credit of " & CreditAmount.ToString("$0.00") & " on this return."
                ' The confirmation prompt names the credit amount and the return's month and year,
                ' so the user sees what will be applied before the postback.
                WebUtils.AddConfirmToControl(Me.lbUseCredit, "Are you sure you wish to use " & CreditAmount.ToString("$0.00") & " of prior credit on this return " & Me._Return.ReturnMonth.ToString & "/" & Me._Return.ReturnYear.ToString & "?")
            End If
        End If
        lnkEdit.NavigateUrl = "~/" & Me._Return.PeriodHyperlinkURL()
        ' The view link opens the first imaged document in a new window. The link is disabled when
        ' there is none, and later hidden for non-employees either way.
        If Me._Return.ImageDocuments.Count > 0 Then
            Me.lnkView.NavigateUrl = "~/ShowPDF.aspx?ID=" & Me._Return.ImageDocuments.Items(0).ID.ToString
            Me.lnkView.Target = "_blank"
        Else
            Me.lnkView.Enabled = False
        End If

        ' The autofill link shows for employees, or for the public when settings allow editing the
        ' amount. The script copies BalanceAsOfDate into the amount box.
        hlAutoFill.Visible = isEmployeeUser OrElse App.Settings.PublicModifyPaymentAmount
        hlAutoFill.NavigateUrl = "javascript:fillAppliedWithBalance('" & Me.wceAmount.ClientID & "'," & Me._Return.BalanceAsOfDate.ToString & ");"

        ' The loop leaves AsOfDate at the latest date among this return's valid allocations
        ' dated on or before today, or at today if there are none. For example, with today the
        ' 10th and allocations on the 8th and the 5th, it ends at the 8th.
        Dim pa As cPaymentAllocations = Me._Return.Payments.PaymentAllocations
        Dim AsOfDate As Date = Date.MinValue
        For Each a As cPaymentAllocation In pa
            If a.AsOfDate.Date > AsOfDate AndAlso a.AsOfDate.Date <= FENRIZATime.Now.Date AndAlso a.IsValid AndAlso a.ReturnID = Me._Return.ID Then
                AsOfDate = a.AsOfDate.Date
            End If
        Next
        If AsOfDate = Date.MinValue Then AsOfDate = FENRIZATime.Now.Date

        ' The return's own as-of date is earlier than its latest allocation date, or earlier than
        ' today when there are none, and it has valid payments. Here non-employees get a locked
        ' amount box and disabled credit link. If the box is empty, it is prefilled with Balance
        ' rather than BalanceAsOfDate.
        If Me._Return.AsOfDate.Date < AsOfDate AndAlso Me._Return.HasValidPayments Then
            Me.wceAmount.Enabled = False
            If Me.wceAmount.ValueDecimal = 0 Then Me.wceAmount.ValueDecimal = Me._Return.Balance

            ' Autofill is disabled here only for signed-in users, so anonymous users keep it.
            If Not ExciseWebGlobal.CurrentUser.IsAnon Then hlAutoFill.Enabled = False
            lbUseCredit.Enabled = False

            ' Employees get the edit box and credit link re-enabled after the general lock above,
            ' while the warning tooltip still applies to them.
            If ExciseWebGlobal.CurrentUser.IsEmployee Then
                wceAmount.Enabled = True
                If Not ExciseWebGlobal.CurrentUser.IsAnon Then hlAutoFill.Enabled = True
                lbUseCredit.Enabled = True
            End If
            wceAmount.ToolTip = "Cannot make a payment earlier than the last valid payment postmark date!"

        End If

        Me.lnkView.Visible = isEmployeeUser
        Me.lblImageDash.Visible = Me.lnkView.Visible

        ' A minimum of zero keeps negative amounts out of the box.
        wceAmount.MinValue = 0
        Me._Amount = wceAmount.ValueDecimal
    End Sub

    ''' <summary>
    ''' The credit amount is recalculated from current account data at click time rather than taken
    ''' from the rendered tooltip. It uses the same cap as SetReturnData.
    ''' </summary>
    Private Sub lbUseCredit_Click(sender As Object, e As EventArgs) Handles lbUseCredit.Click
        Dim CreditAmount As Decimal = Me._Return.GetParentAccount.AvailableCredit
        If CreditAmount > Me._Return.BalanceAsOfDate Then CreditAmount = Me._Return.BalanceAsOfDate
        ' When the capped amount is zero, for example because the balance is already paid off, no
        ' event is raised.
        If CreditAmount > 0 Then
            RaiseEvent DoPayWithCredit(Me._Return, CreditAmount)
        End If
    End Sub

End Class
