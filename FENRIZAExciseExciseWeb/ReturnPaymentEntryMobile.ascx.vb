' Shows one excise return as a mobile row: its period, due date, amount due, amount paid and
' balance, with tooltips that break each figure into tax, penalty, interest and any fees, plus a
' box for the amount to apply. The host must set ReturnClass on every request before Load, because
' Page_Load calls SetReturnData, which reads the return without a null check. The host reads the
' entered value through Amount or AmountEntryBoxID. The control raises DoPayWithCredit when the
' credit link is clicked. Amount entry, auto-fill and credit are disabled for non-employees when
' the return's as-of date comes before the date worked out from its payment allocations.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib
Imports Infragistics.WebUI.WebDataInput
Imports System.Web
Imports System.Web.UI.WebControls

Public Class ReturnPaymentEntryMobile
    Inherits ExciseWebControl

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

    ''' <summary>
    ''' Assigned through ReturnClass and used on postbacks as well, both in SetReturnData and in the
    ''' credit click handler, so it must be set again on each request.
    ''' </summary>
    Private _Return As cReturn = Nothing
    Private _Amount As Decimal = 0
    Private _doApplyAmounts As Boolean = False

    Public Delegate Sub DoApplyAmountEventHandler(tReturn As cReturn, tdecAmount As Decimal)
    Public Delegate Sub DoPayWithCreditEventHandler(tReturn As cReturn, pdecCreditAmount As Decimal)
    Public Event DoApplyAmount As DoApplyAmountEventHandler
    ''' <summary>
    ''' Raised only from lbUseCredit_Click, with the credit amount capped at the return's balance as
    ''' of date and only when that amount is positive.
    ''' </summary>
    Public Event DoPayWithCredit As DoPayWithCreditEventHandler

    Public ReadOnly Property BalanceLabel As Label
        Get
            Return Me.lblBalance
        End Get
    End Property

    Public ReadOnly Property AmountApplyControl As WebCurrencyEdit
        Get
            Return Me.wceAmount
        End Get
    End Property

    Public ReadOnly Property AmountClientScript As ClientSideEvents
        Get
            Return Me.wceAmount.ClientSideEvents
        End Get
    End Property

    Public Property DoApplyAmounts As Boolean
        Get
            Return Me._doApplyAmounts
        End Get
        Set(value As Boolean)
            Me._doApplyAmounts = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the currency box directly, so the getter returns whatever the box holds
    ''' now, including a posted value.
    ''' </summary>
    Public Property Amount As Decimal
        Get
            Return Me.wceAmount.ValueDecimal
        End Get
        Set(value As Decimal)
            Me.wceAmount.ValueDecimal = value
        End Set
    End Property

    Public Property ReturnClass As cReturn
        Get
            Return Me._Return
        End Get
        Set(value As cReturn)
            Me._Return = value
        End Set
    End Property

    ''' <summary>
    ''' Client-side ID of the entry box; the same ID is passed to fillAppliedWithBalance in the
    ''' auto-fill link.
    ''' </summary>
    Public ReadOnly Property AmountEntryBoxID As String
        Get
            Return Me.wceAmount.ClientID
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, so the labels are rebuilt from ReturnClass
        ' before any click handler runs.
        SetReturnData()
        Dim edl = ExciseWebGlobal.GetDataLayer()

        ' When settings hide the currency symbol, the box gets a cloned NumberFormatInfo with an
        ' empty symbol; the clone is a writable copy, so the original format object is left
        ' unchanged. This is done only on the first request.
        If Not edl.Settings.ShowCurrencySymbol Then
            If Not Me.IsPostBack Then
                Dim ni = DirectCast(Me.wceAmount.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
                ni.CurrencySymbol = ""
                Me.wceAmount.NumberFormat = ni
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the display controls from _Return and decides which actions (credit, auto-fill, amount
    ''' entry, image link) are shown and enabled for the current user.
    ''' </summary>
    Private Sub SetReturnData()
        Dim isEMP As Boolean = Me.IsEmployee()
        Dim edl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim tsbToolTip As System.Text.StringBuilder = New System.Text.StringBuilder()

        Me.hlReturnPeriod.ToolTip = "Return Type: " & Me._Return.ReturnTypeDescription & " (" & Me._Return.ID & ")"
        Me.hlReturnPeriod.NavigateUrl = "~/" & Me._Return.PeriodHyperlinkURL
        ' The link text starts with raw icon markup followed by the period text.
        Me.hlReturnPeriod.Text = "<i class='fas fa-fw fa-lg fa-file-alt'></i>" & Me._Return.PeriodInEnglish(False)

        ' Upcoming Scheduled Payment Info
        ' --------------------------------------------
        If Me._Return.PendingPaymentCount > 0 Then
            Me.hlScheduledPayments.Visible = True
            Me.ltlScheduledText.Text = "(" & Me._Return.PendingPaymentAmount.ToString("c") & ", will be paid by your bank)"
            Me.ltlScheduledText.Visible = True
        End If

        Me.lblCouponAllowanceTaken.Text = Me._Return.CouponCollectionAllowance.ToString("c")

        If Me._Return.IsNeeded Then
            Me.lblDueDate.Text = Me._Return.DueDate.ToShortDateString()
            ' Compares full timestamps, unlike the date-only check used for the balance below, and
            ' applies only to active returns.
            If Me._Return.DueDate < FENRIZATime.Now And Me._Return.IsActive Then
                Me.lblDueDate.ForeColor = Drawing.Color.Red
                Me.lblDueDate.ToolTip = "This return is past due."
            End If
        Else
            Me.lblDueDate.Text = "Not Needed"
        End If

        Me.lblAmountDue.Text = Me._Return.TotalDue.ToString("c")
        ' The amount-due tooltip lists tax after collection allowance, penalty and interest, then
        ' each fee that exists, one per line.
        tsbToolTip.Append("Total Tax Due: " & Me._Return.TaxAfterCollectionAllowance.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Total Penalty Due: " & Me._Return.Penalty.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Total Interest Due: " & Me._Return.Interest.ToString("c"))

        If Me._Return.HasFee1 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee1Description & " Due: " & Me._Return.Fee1Amount.ToString("c"))
        End If

        If Me._Return.HasFee2 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee2Description & " Due: " & Me._Return.Fee2Amount.ToString("c"))
        End If

        Me.lblAmountDue.ToolTip = tsbToolTip.ToString()

        ' Last Payment Info
        ' ----------------------------------------------
        Me.tdLastPaid.Visible = isEMP

        ' The last-paid link is filled only when valid payments exist; its cell is visible only to
        ' employees.
        If Me._Return.HasValidPayments Then
            Dim pmt As cPayment = Me._Return.GetLastPayment(True)

            Me.hlLastPaid.Text = pmt.PostedDate.ToShortDateString
            Me.hlLastPaid.ToolTip = "See the Receipt# " & pmt.ID & " for the last Payment made on " & pmt.PostedDate.ToLongDateString() & " " & pmt.PostedDate.ToLongTimeString()
            Me.hlLastPaid.NavigateUrl = "~/Receipt.aspx?id=" & pmt.ID
        End If

        Me.lblAmountPaid.Text = Me._Return.TotalPaid.ToString("c")
        ' Setting Length to 0 clears the builder so it can be reused for the paid breakdown.
        tsbToolTip.Length = 0
        tsbToolTip.Append("Tax Paid: " & Me._Return.PrincipalPaid.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Penalty Paid: " & Me._Return.PenaltyPaid.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Interest Paid: " & Me._Return.InterestPaid.ToString("c"))

        If Me._Return.HasFee1 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee1Description & " Paid: " & Me._Return.Fee1Paid.ToString("c"))
        End If

        If Me._Return.HasFee2 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee2Description & " Paid: " & Me._Return.Fee2Paid.ToString("c"))
        End If

        Me.lblAmountPaid.ToolTip = tsbToolTip.ToString()

        ' Last Balance Info
        ' -----------------------------------------------
        tsbToolTip.Length = 0
        Me.lblBalance.Text = Me._Return.BalanceAsOfDate.ToString("c")
        ' Date-only check: an active return due yesterday is past due today, but one due today is
        ' not. A past-due balance turns dark red and its tooltip starts with a warning line.
        If Me._Return.DueDate.Date < FENRIZATime.Now.Date And Me._Return.IsActive Then
            Me.lblBalance.Font.Bold = True
            tsbToolTip.Append("This Return is Past Due!" & ControlChars.NewLine)
            Me.lblBalance.ForeColor = Drawing.Color.DarkRed
        Else
            Me.lblBalance.Font.Bold = True
            Me.lblBalance.ToolTip = ""
            Me.lblBalance.ForeColor = Drawing.Color.Black
        End If
        tsbToolTip.Append("Tax Balance: " & Me._Return.PrincipalBalance.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Penalty Balance: " & Me._Return.PenaltyBalance.ToString("c") & ControlChars.NewLine)
        tsbToolTip.Append("Interest Balance: " & Me._Return.InterestBalance.ToString("c"))

        If Me._Return.HasFee1 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee1Description & " Balance: " & Me._Return.Fee1Balance.ToString("c"))
        End If

        If Me._Return.HasFee2 Then
            tsbToolTip.Append(ControlChars.NewLine & Me._Return.Fee2Description & " Balance: " & Me._Return.Fee2Balance.ToString("c"))
        End If

        Me.lblBalance.ToolTip = tsbToolTip.ToString()

        ' Check if we can use Credit
        ' ----------------------------------------------------
        If Me._Return.GetParentAccount().AvailableCredit > 0 AndAlso (ExciseWebGlobal.CurrentUser().IsEmployee() OrElse Not Me._Return.GetParentAccount().CreditLock) Then
            Dim decAmt As Decimal

            Me.lbUseCredit.Visible = True
            Me.lbUseCredit.Text = "Use Credit"

            ' The offer is capped at the balance. For example, a credit of 150.00 against a
            ' balance of 120.00 offers 120.00, while a credit of 50.00 offers 50.00. The "$0.00"
            ' format prints a literal dollar sign whatever the culture.
            decAmt = Me._Return.GetParentAccount().AvailableCredit
            If decAmt > Me._Return.BalanceAsOfDate Then
                decAmt = Me._Return.BalanceAsOfDate
            End If

            Me.lbUseCredit.Text = "Use Credit"
            Me.lbUseCredit.ToolTip = "Use a credit of " & decAmt.ToString("$0.00") & " on this return."

            WebUtils.AddConfirmToControl(Me.lbUseCredit, "Are you sure you wish to use " & decAmt.ToString("$0.00") & " of prior credit on this return " & Me._Return.ReturnMonth.ToString() & "/" & Me._Return.ReturnYear.ToString() & "?")
        End If

        ' Setup the image URL
        ' ----------------------------------------------------
        If Me._Return.ImageDocuments.Count() > 0 Then
            Me.lnkView.NavigateUrl = "~/ShowPDF.aspx?ID=" & Me._Return.ImageDocuments.Items(0).ID.ToString()
            Me.lnkView.Target = "_blank"
        Else
            Me.lnkView.Enabled = False
        End If

        ' Shown to employees, or to anyone when settings allow the public to change the payment
        ' amount.
        Me.hlAutoFill.Visible = isEMP OrElse edl.Settings.PublicModifyPaymentAmount

        ' Passes the box's client ID and BalanceAsOfDate, written as a number, to the client
        ' script.
        Me.hlAutoFill.NavigateUrl = "javascript:fillAppliedWithBalance('" & Me.wceAmount.ClientID & "'," & Me._Return.BalanceAsOfDate.ToString() & ");"

        ' Disable the payment if it is not allowed
        ' ----------------------------------------------------
        Dim tpas As cPaymentAllocations = Me._Return.Payments.PaymentAllocations
        ' datEarly starts at today and, for each valid allocation of this return dated on or
        ' before it, moves back to that date. The result is the earliest such date. For example,
        ' with today the 10th and allocations on the 8th and 5th it ends at the 5th; with none it
        ' stays at today.
        Dim datEarly As Date = FENRIZATime.Now.Date

        For Each pa As cPaymentAllocation In tpas
            If pa.AsOfDate.Date <= datEarly Then
                If pa.IsValid Then
                    If pa.ReturnID = Me._Return.ID Then
                        datEarly = pa.AsOfDate.Date
                    End If
                End If
            End If
        Next

        ' If the as-of date is the 3rd and datEarly is the 5th, and the return has valid payments,
        ' the box is locked and, if empty, prefilled with Balance. Auto-fill and credit are
        ' disabled too, but employees get all three back. The tooltip is set in both cases.
        If Me._Return.AsOfDate.Date < datEarly Then
            If Me._Return.HasValidPayments Then
                Me.wceAmount.Enabled = False
                If Me.wceAmount.ValueDecimal = 0 Then
                    Me.wceAmount.ValueDecimal = Me._Return.Balance
                End If
                ' Anonymous users are left out of this step, so their auto-fill link keeps
                ' whatever state it already had.
                If Not ExciseWebGlobal.CurrentUser.IsAnon Then
                    Me.hlAutoFill.Enabled = False
                End If
                Me.lbUseCredit.Enabled = False
                If ExciseWebGlobal.CurrentUser.IsEmployee Then
                    Me.wceAmount.Enabled = True
                    If Not ExciseWebGlobal.CurrentUser.IsAnon Then
                        Me.hlAutoFill.Enabled = True
                    End If
                    Me.lbUseCredit.Enabled = True
                End If
                Me.wceAmount.ToolTip = "Cannot make a payment earlier than the last valid payment postmark date!"
            End If
        End If

        Me.lnkView.Visible = isEMP

        Me.lblImageDash.Visible = Me.lnkView.Visible

        ' Sets a lower bound of zero on the entry box.
        Me.wceAmount.MinValue = 0.0

        ' Takes a snapshot of the box value after any prefill above.
        Me._Amount = Me.wceAmount.ValueDecimal
    End Sub

    ''' <summary>
    ''' Works out the capped credit again from current account data instead of reusing the amount
    ''' shown in the confirmation. A zero result raises nothing.
    ''' </summary>
    Private Sub lbUseCredit_Click(sender As Object, e As EventArgs) Handles lbUseCredit.Click
        Dim decAmt As Decimal

        decAmt = Me._Return.GetParentAccount().AvailableCredit
        If decAmt > Me._Return.BalanceAsOfDate Then
            decAmt = Me._Return.BalanceAsOfDate
        End If

        If decAmt > 0 Then
            RaiseEvent DoPayWithCredit(Me._Return, decAmt)
        End If
    End Sub

End Class
