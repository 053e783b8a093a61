Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities
Imports System.Text
Imports System.Net.Mail
Imports System.Globalization

''' <summary>
''' Builds a receipt for one payment. PopulatePaymentData loads the payment, checks that a
''' non-employee owns it and fills the labels. It adds one table row per allocation through
''' PopulateAllocationPaymentRow. On a first load soon after the payment was created, it may email a
''' body built from those label texts.
''' </summary>
Public Class ReceiptDisplayMobile
    Inherits ExciseWebControl


    ''' <summary>
    ''' The taxpayer shown on the receipt. It is first set from the payment's account info, then
    ''' replaced by each allocation row's account owner, so the last row built wins, even when that
    ''' owner is Nothing.
    ''' </summary>
    Private _MasterUser As cUser = Nothing
    Private _PaymentID As Integer
    ''' <summary>
    ''' When False, the row links are disabled and the history image and per-row history cells are
    ''' left out.
    ''' </summary>
    Private _LinkVisibility As Boolean = True
    ''' <summary>
    ''' When True, the ownership check is skipped, so any user can view the receipt.
    ''' </summary>
    Private _AlwaysShow As Boolean = False

    Public Property AlwaysShow As Boolean
        Get
            Return _AlwaysShow
        End Get
        Set(value As Boolean)
            _AlwaysShow = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before Load. When it is 0, nothing is populated and the edit link is hidden.
    ''' </summary>
    Public Property PaymentID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(ByVal value As Integer)
            _PaymentID = value
        End Set
    End Property

    Public Property LinkVisibility As Boolean
        Get
            Return _LinkVisibility
        End Get
        Set(ByVal value As Boolean)
            _LinkVisibility = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If _PaymentID <> 0 Then
            PopulatePaymentData()
        Else
            hlEditPayment.Visible = False
        End If

        imgViewHistory.Visible = (IsEmployee() AndAlso LinkVisibility = True)

        'Control the enabled attribute based on permissions of the user WebLink
        hlEditPayment.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditPayment")

        'If Workflow Must be shown, then based on the usertype, it will be invisible or not
        With DataLayer
            ' "0" leaves the workflow image as the markup sets it. "1" shows it to non-employees
            ' only. Any other value shows it to everyone.
            If .Settings.UsePaymentWorkflowImages <> "0" Then
                idPaymentStatus4Of4Receipt.Visible = True
                If IsEmployee() AndAlso .Settings.UsePaymentWorkflowImages = "1" Then
                    idPaymentStatus4Of4Receipt.Visible = False
                End If
            End If
        End With
    End Sub

    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Add any code common to when the page is loaded with either the query string parameter, key or inline data set for this control
    End Sub

    ''' <summary>
    ''' Labels filled here are read back by SendReceiptEmail, so the email step at the end must stay
    ''' after them. Runs on postbacks too, because Page_Load calls it whenever PaymentID is set.
    ''' </summary>
    Public Sub PopulatePaymentData()

        Dim ED As Remoting.ExciseDataLayer = DataLayer
        Dim tPayment As cPayment = ED.CF.NewcPayment
        tPayment.Load(_PaymentID)

        'Added to show whether a payment is pending
        txtPaymentStatus.Text = (" " + tPayment.EStatus.ToLower).Trim
        lbloflblDate.Text = "Receipt Date:"
        lblReceipt.Text = "Receipt for Tourist Development Tax Payment to " + ED.Settings.CountyName

        ' Pending wording needs the "pending" status and also no confirmation or receipt number
        ' (see IsPendingPayment).
        If IsPendingPayment(txtPaymentStatus.Text, tPayment) Then
            lblReceipt.Text = "A Payment is Pending for Tourist Development for " + ED.Settings.CountyName
            lbloflblDate.Text = "Pending Date:"
        End If

        ' An ID of 0 after Load means the payment was not found, which gives the "does not exist"
        ' message below.
        If tPayment.ID > 0 Then

            If IsEmployee() Then
                ' Option Compare Text makes these comparisons case-insensitive.
                If tPayment.PaymentType = "ECHECK" OrElse tPayment.PaymentType = "CREDIT" Then
                    trEpaymentInfo.Visible = True
                    lblEpayTransactionID.Text = HttpUtility.HtmlEncode(tPayment.ConfirmationNumber)
                    lblEpayTransactionID.ToolTip = "Submitted: " + tPayment.ConfirmationDate.ToString + " Status: " + tPayment.EStatus + " (Changed: " & tPayment.EStatusDate & ")"
                    lblEpaymentTransactionComment.Text = lblEpaymentTransactionComment.Text
                End If
            Else
                ' Sub-users are checked against their parent's ownership; everyone else is checked
                ' against their own user ID. A failed check redirects home and stops populating.
                If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser = True Then
                    If (Not AlwaysShow AndAlso tPayment.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.ParentId) = False) Then
                        Response.Redirect(ExciseWebGlobal.ProperHomePage())
                        Exit Sub
                    End If
                Else
                    If (Not AlwaysShow AndAlso tPayment.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.UserID) = False) Then
                        Response.Redirect(ExciseWebGlobal.ProperHomePage())
                        Exit Sub
                    End If
                End If
            End If

            ' Invalid payments get a marker by status. Any status other than these three leaves
            ' lblVoidText as the markup has it.
            If tPayment.IsValid = False Then
                Select Case tPayment.Status.ToLower
                    Case "VOID".ToLower
                        lblVoidText.Text = "VOID"
                        lblVoidText.ToolTip = "Voided on " + tPayment.ReversalTimeStamp.ToString
                    Case "NSF".ToLower
                        lblVoidText.Text = "(NSF) CHECK HAD INSUFFICIENT FUNDS"
                        lblVoidText.ToolTip = "NSF noted on " + tPayment.ReversalTimeStamp.ToString
                    Case "TF".ToLower
                        lblVoidText.Text = "(TF) TRANSACTION FAILED"
                        lblVoidText.ToolTip = "Transaction failed noted on " + tPayment.ReversalTimeStamp.ToString
                End Select
            End If

            lblReceiptNumber.Text = "Receipt: " & tPayment.ID

            If IsPendingPayment(txtPaymentStatus.Text, tPayment) Then
                lblReceiptNumber.Text = "Pending Payment: " & tPayment.ID
            End If

            lblDate.Text = tPayment.CreateDate.ToShortDateString & " " & tPayment.CreateDate.ToShortTimeString
            lblPostmarkDate.Text = tPayment.PostedDate.ToShortDateString
            lblAccountingDate.Text = tPayment.CashierDate.ToShortDateString

            'Figure out the user data.
            Dim sTaxpayerName As String = String.Empty
            Dim sTaxpayerAccountNumber As String = String.Empty
            Dim tAcctInfo As cAccountInfo = tPayment.GetAccountInfoClass
            ' The account info sets the taxpayer only if none is set yet. The allocation rows then
            ' overwrite it.
            If tAcctInfo IsNot Nothing Then
                trAccountInfo.Visible = True
                lblAccountInfoInfo.Text = HttpUtility.HtmlEncode(tAcctInfo.NameWithAccountNumber)
                If _MasterUser Is Nothing Then
                    _MasterUser = ED.Globals.Users(tAcctInfo.UserID)
                End If
            End If

            'Figure out the amounts for each bit of the display.
            Dim TotalCityTax As Decimal = 0
            Dim TotalCityPenalty As Decimal = 0
            Dim TotalCityInterest As Decimal = 0
            Dim tCollectionAllowanceDetails As New System.Text.StringBuilder
            Dim TotalCityDue As Decimal = 0
            Dim TotalBalance As Decimal = 0
            Dim tReturn As cReturn = Nothing
            Dim tPaymentReturnDetails As New System.Text.StringBuilder
            'Populate tblReciept
            Dim blnPopulateAllPaymentIntoTable As Boolean = True
            'Show only the First Allocation ID and Payment Returned details for 'PENDING' Payment 
            'Only pending payments have payment application to returns that should be shown.
            If txtPaymentStatus.Text.ToLower = "pending" And tPayment.ConfirmationNumber = "" Then
                blnPopulateAllPaymentIntoTable = False
                ' Exit For stops after one row, and reversal allocations are not skipped here.
                For Each tPayRow As cPaymentAllocation In tPayment.PaymentAllocations
                    tblReceipt.Rows.Add(PopulateAllocationPaymentRow(tPayRow, tReturn, tPaymentReturnDetails))
                    Exit For
                Next
            End If

            If blnPopulateAllPaymentIntoTable Then
                For Each tPayAlloc As cPaymentAllocation In tPayment.PaymentAllocations
                    'Do not show reversal alloc
                    If tPayAlloc.Status.ToLower.Contains("reversal") Then Continue For

                    tblReceipt.Rows.Add(PopulateAllocationPaymentRow(tPayAlloc, tReturn, tPaymentReturnDetails))

                    ' PopulateAllocationPaymentRow sets tReturn ByRef to the allocation's return.
                    ' Only found returns add to the totals. For example, returns with TotalTaxDue
                    ' 100 and 50 give 150, and an allocation whose return is missing adds nothing.
                    If Not IsNothing(tReturn) AndAlso tReturn.ReturnID > 0 Then
                        TotalCityTax += tReturn.TotalTaxDue
                        TotalCityPenalty += tReturn.Penalty
                        TotalCityInterest += tReturn.Interest

                        Dim AllowanceText As String = String.Format("{0} - Mail In Payment.", tReturn.CollectionAllowance.ToString("c"))
                        If tReturn.MailInPayment = False Then
                            AllowanceText = String.Format("{0} - Online Payment.", tReturn.CollectionAllowance.ToString("c"))
                        End If
                        tCollectionAllowanceDetails.AppendLine(String.Empty)
                        tCollectionAllowanceDetails.Append(AllowanceText)

                        TotalCityDue += tReturn.TotalDue
                        TotalBalance += tReturn.Balance
                    End If
                Next

                ' Plain-text summary, one line per allocation, reused in the email body.
                txtPaymentReturnDetails.Text = tPaymentReturnDetails.ToString

            End If

            'Changed the display text to reflect what was said in the development meeting.
            'Fix pending.
            If txtPaymentStatus.Text = "pending" Then
                txtPaymentReturnDetails.Text = "Payment scheduled for " + tPayment.EStatusDate.ToShortDateString
            End If

            ' "c" formats with the current culture's currency.
            lblTotalTaxDue.Text = TotalCityTax.ToString("c")
            lblPenalty.Text = TotalCityPenalty.ToString("c")
            lblInterest.Text = TotalCityInterest.ToString("c")

            'Need to remove charactar return and line feed in the address text before showing it in the clientside
            'Show the CollectionAllowance in the Receipt only once 
            lblCollectionAllowance.Text = tCollectionAllowanceDetails.ToString.Replace(Environment.NewLine, "<br />")
            lblTotalDue.Text = TotalCityDue.ToString("c")
            lblBalance.Text = TotalBalance.ToString("c")

            lblRefNum.Text = HttpUtility.HtmlEncode(tPayment.ReferenceNumber)

            ' An invalid payment shows its paid amount struck through.
            lblTotalPaid.Font.Strikeout = Not tPayment.IsValid

            lblTotalPaid.Text = tPayment.PaymentAmount.ToString("c")
            lblConvenienceFee.Text = tPayment.ConvenienceFees.ToString("c")
            lblGrandTotal.Text = tPayment.GrandTotal.ToString("c")
            lblPaymentType.Text = HttpUtility.HtmlEncode(tPayment.PaymentTypeDescription)
            ' No taxpayer resolved means either no allocation set one or the last owner lookup
            ' returned Nothing.
            If _MasterUser Is Nothing Then
                lblUser.Text = "Missing Allocation Record!"
                Page.Title = "Bad Receipt"
                If txtPaymentStatus.Text = "pending" Then
                    lblUser.Text = "Payment is pending."
                    Page.Title = "Pending Receipt"
                End If
            Else
                lblUser.Text = HttpUtility.HtmlEncode(_MasterUser.UserName & " (" & _MasterUser.UserCode & ")")
                Page.Title = "VALBEVO Receipt #" & tPayment.ID & " for " & _MasterUser.UserName
            End If

        Else
            lblReceipt.Text = "Receipt Number #" & _PaymentID & " does not exist!"
        End If

        ' Visible for employees only. Page_Load then sets Enabled from the EditPayment right, so
        ' the link can be shown but disabled.
        If IsEmployee() Then
            hlEditPayment.Visible = True
            hlEditPayment.NavigateUrl = "~/EditPayment.aspx?paymentid=" & _PaymentID
            hlEditPayment.ToolTip = "Edit this entry"
        Else
            hlEditPayment.Visible = False
        End If

        ' The link is set only when the URL setting is non-empty; otherwise the markup's values
        ' stay.
        If Not ED.Settings.UrlforStateOfFloridaDepartentOfRevenue = String.Empty Then
            idDepartmentOfRevenueUrl.HRef = ED.Settings.UrlforStateOfFloridaDepartentOfRevenue
            idDepartmentOfRevenueUrlText.Text = ED.Settings.UrlforStateOfFloridaDepartentOfRevenueText
        End If

        'Receipts are being sent to multiple emails all the time
        Dim AutoSendEmailOccured As Boolean = False
        ' Auto-email is considered only on the first load, never on postbacks.
        If IsPostBack = False Then
            'Retrieve the payment id for which the receipt email was already sent
            Dim SessionPaymentId As Integer = 0
            ' Holds the last payment ID this session auto-emailed, so reloading the receipt does
            ' not send it again.
            If Session("EmailSentForPaymentId") IsNot Nothing Then
                SessionPaymentId = Convert.ToInt32(Session("EmailSentForPaymentId"))
            End If

            ' Both operands of And are evaluated. The setting must be on and this payment must not
            ' already be recorded.
            If SessionPaymentId <> _PaymentID And ED.Settings.AutoEmailReceiptInteractivePayments Then
                'Only send email if page has been loaded within 2 minutes of the creation of the payment
                'We need to make sure the payment was created within 2 minutes.
                If tPayment.CreateDate.AddMinutes(2) > DateTime.Now Then
                    'record that we sent the email by placing the paymentID as a session variable  This variable should only be reset the when a new payment is created
                    Session("EmailSentForPaymentId") = _PaymentID
                    'Set to send to self if user has allowed auto emailing in the user record
                    If _MasterUser IsNot Nothing AndAlso (_MasterUser.CorrespondencePreference IsNot Nothing AndAlso _MasterUser.CorrespondencePreference.ToLower.Contains("email")) Then
                        ' The session key is set before this preference check, so a payment whose
                        ' user does not prefer email is also marked and is not reconsidered on
                        ' reload.
                        AutoSendEmailOccured = True
                    End If
                End If
            End If
        End If

        ' SendReceiptEmail reads the labels filled above, so it has to stay last.
        If AutoSendEmailOccured Then
            SendReceiptEmail()
        End If

    End Sub

    ''' <summary>
    ''' Check whether the Payment status is Pending
    ''' </summary>
    ''' <param name="PaymentStatus"></param>
    ''' <param name="tPayment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsPendingPayment(PaymentStatus As String, tPayment As cPayment) As Boolean
        ' Status " Pending " trims to "pending" and matches; any confirmation or receipt number
        ' makes the payment not pending.
        Dim ReturnValue As Boolean = False
        If PaymentStatus.Trim.ToLower = "pending" And tPayment.ConfirmationNumber = "" And tPayment.ReceiptNumber = "" Then
            ReturnValue = True
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' len is not used. For example, formatLine("Balance:", 40, "$0.00") returns "Balance:  $0.00
    ''' &lt;br /&gt;".
    ''' </summary>
    Public Function formatLine(ByVal lbl As String, ByVal len As Integer, ByVal val As String) As String
        Return String.Format("{0}  {1} <br />", lbl, val)
    End Function

    ''' <summary>
    ''' Builds one receipt row with account link, period, amount and an optional history cell. It
    ''' also appends a plain-text line to PaymentReturnDetails, returns the allocation's return
    ''' through tReturn (Nothing when not found) and sets _MasterUser to the account owner.
    ''' </summary>
    Public Function PopulateAllocationPaymentRow(ByVal tPayAlloc As cPaymentAllocation, ByRef tReturn As cReturn, ByVal PaymentReturnDetails As System.Text.StringBuilder) As TableRow
        Dim ED As Remoting.ExciseDataLayer = DataLayer
        Dim trPayAlloc As New TableRow

        Dim BKAcc As cAccount = ED.CF.NewcAccount
        ' The account is found through the allocation's return, and the return is then taken from
        ' that account.
        BKAcc.LoadFromReturnID(tPayAlloc.ReturnID)

        'We need to set the tReturn object so that it can be used when employees enter the TRACS data for payment.
        tReturn = BKAcc.Returns(tPayAlloc.ReturnID)

        Dim taxrecipient As cUser = ED.Globals.Users(BKAcc.UserID)
        'Normalize the tax recipients' name.  This is used in the subject.
        If IsPostBack = False AndAlso taxrecipient IsNot Nothing Then
            ' Strips ' < > @ , ; from the name. It becomes the recipient display name of the
            ' MailAddress in SendReceiptEmail. The fields are filled on first load only, so values
            ' posted back by the user are kept; the last allocation row wins.
            txtEmailUserName.Text = taxrecipient.UserName.Replace("'", "").Replace("<", "").Replace(">", "").Replace("@", "").Replace(",", "").Replace(";", "")
            txtEmailAddress.Text = taxrecipient.EMailAddress
        End If


        Dim tcPayAllocCellAcct As New TableCell
        tcPayAllocCellAcct.Attributes("data-title") = "Account"
        Dim hlReturnPeriod As New HyperLink
        hlReturnPeriod.CssClass = "btn btn-secondary"
        Dim sAccountText As String = BKAcc.ID & " (" & BKAcc.Name & ")"
        hlReturnPeriod.Text = HttpUtility.HtmlEncode(sAccountText)
        hlReturnPeriod.NavigateUrl = Me.ResolveUrl("~/AccountSummary.aspx?accountid=" & BKAcc.ID)
        hlReturnPeriod.Enabled = LinkVisibility
        ' When links are off or the viewer is not an employee, the history header follows
        ' LinkVisibility.
        If LinkVisibility = False OrElse IsEmployee() = False Then
            'Do not show if there are features clearly needed for a search link like BK Account History
            tHCHistory.Visible = LinkVisibility
        End If
        ' The account text is followed by spaces, then the period, then the amount and a line
        ' break. This gives one plain-text line per allocation.
        PaymentReturnDetails.Append(sAccountText & "     ")
        tcPayAllocCellAcct.Controls.Add(hlReturnPeriod)
        trPayAlloc.Cells.Add(tcPayAllocCellAcct)

        Dim tcPayAllocCellPeriod As New TableCell
        tcPayAllocCellPeriod.Attributes("data-title") = "Return Period"
        Dim lblReturnType As New HyperLink
        lblReturnType.CssClass = "btn btn-secondary"
        ' A new DateTimeFormatInfo is culture-independent, so month 3 gives "March" whatever the
        ' request culture is.
        Dim mfi As New DateTimeFormatInfo
        If IsNothing(tReturn) = False Then
            lblReturnType.Text = mfi.GetMonthName(tReturn.ReturnMonth) & " " & tReturn.ReturnYear
            lblReturnType.NavigateUrl = Me.ResolveUrl("~/" & tReturn.PeriodHyperlinkURL)
            lblReturnType.Enabled = LinkVisibility
        Else
            ' A missing return is shown and also logged as a warning.
            lblReturnType.Text = "RID# " & tPayAlloc.ReturnID & " not found"
            lblReturnType.ToolTip = "Return ID for Allocation# " & tPayAlloc.ID & " was not found in the system (Payment ID# " & tPayAlloc.PaymentID & ")"
            ExciseWebGlobal.LogMessage(lblReturnType.ToolTip, Nothing, TraceEventType.Warning, False)
        End If

        tcPayAllocCellPeriod.HorizontalAlign = HorizontalAlign.Right
        Dim lblReturnYear As New Label
        If IsNothing(tReturn) = False Then
            lblReturnYear.Text = " " & tReturn.ReturnType
            lblReturnYear.ToolTip = " Return Type: " & tReturn.ReturnTypeDescription
        End If
        tcPayAllocCellPeriod.Controls.Add(lblReturnType)
        tcPayAllocCellPeriod.Controls.Add(lblReturnYear)
        PaymentReturnDetails.Append(lblReturnType.Text & " " & lblReturnYear.Text & "     ")
        trPayAlloc.Cells.Add(tcPayAllocCellPeriod)

        Dim tcPayAllocCellApplied As New TableCell
        tcPayAllocCellApplied.Attributes("data-title") = "Amount Paid"
        tcPayAllocCellApplied.Text = tPayAlloc.PaymentApplied.ToString("c")
        tcPayAllocCellApplied.ToolTip = "Over/Short:" & tPayAlloc.OverShort.ToString("c") & vbCrLf & "Adjusted: " & tPayAlloc.TotalApplied.ToString("c")
        ' Negative applied amounts are shown in red.
        If tPayAlloc.PaymentApplied < 0 Then tcPayAllocCellApplied.ForeColor = Drawing.Color.Red
        tcPayAllocCellApplied.HorizontalAlign = HorizontalAlign.Right
        trPayAlloc.Cells.Add(tcPayAllocCellApplied)
        PaymentReturnDetails.Append(tcPayAllocCellApplied.Text)
        PaymentReturnDetails.AppendLine(String.Empty)

        ' The history cell links the payment's audit log, not the allocation's, and is added for
        ' employees with links on.
        If LinkVisibility AndAlso IsEmployee() Then
            Dim tcPayAllocCellViewAudit As New TableCell
            tcPayAllocCellViewAudit.Attributes("data-title") = "History"
            Dim hlViewAudit As New HyperLink
            hlViewAudit.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblPayment&rowid=" & PaymentID.ToString & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl)
            tcPayAllocCellViewAudit.ToolTip = "View this records history"
            hlViewAudit.Text = "History"
            tcPayAllocCellViewAudit.HorizontalAlign = HorizontalAlign.Right
            tcPayAllocCellViewAudit.Controls.Add(hlViewAudit)
            trPayAlloc.Cells.Add(tcPayAllocCellViewAudit)
        End If
        ' Assigned even when the lookup returned Nothing, which makes the receipt show the
        ' missing-allocation text.
        _MasterUser = taxrecipient
        Return trPayAlloc
    End Function

    Protected Sub imgViewHistory_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click
        ' prevpage carries the URL-encoded current URL so the audit page can link back.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblPayment&rowid=" & PaymentID.ToString & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub

    ''' <summary>
    ''' Sends the receipt to the address in txtEmailAddress. The body is built from label texts, so
    ''' PopulatePaymentData must have run first in the same request.
    ''' </summary>
    Private Sub SendReceiptEmail()
        Dim PaymentStatusText As String = ""
        txtEmailAddress.Text = txtEmailAddress.Text.Trim
        ' Exits quietly when the address is empty or has no "@".
        If txtEmailAddress.Text = String.Empty Or txtEmailAddress.Text.LastIndexOf("@") = -1 Then Exit Sub

        Dim ED As Remoting.ExciseDataLayer = DataLayer

        'Define the body of the message.
        Dim format As New StringBuilder

        format.Append("<body><html>")
        format.AppendLine(formatLine("", 40, lblReceipt.Text))
        format.AppendLine(formatLine("", 0, lblReceiptNumber.Text))
        format.AppendLine(formatLine(lbloflblDate.Text, 40, lblDate.Text))
        format.AppendLine(formatLine("", 0, ""))
        If lblVoidText.Visible = True AndAlso lblVoidText.Text.Trim <> String.Empty Then
            format.AppendLine(formatLine("", 0, lblVoidText.Text))
            format.AppendLine(formatLine("", 0, ""))
        End If
        format.AppendLine(formatLine("Taxpayer:", 40, lblUser.Text))
        format.AppendLine(formatLine("AsOf/Postmark Date:", 40, lblPostmarkDate.Text))
        format.AppendLine(formatLine("Accounting Date:", 40, lblAccountingDate.Text))
        format.AppendLine(formatLine("Payment Type:", 40, lblPaymentType.Text))
        format.AppendLine(formatLine("Account:", 40, lblAccountInfoInfo.Text))
        format.AppendLine(formatLine("Reference:", 40, lblRefNum.Text))
        format.AppendLine(formatLine("Gross Tax Due:", 40, lblTotalTaxDue.Text))
        format.AppendLine(formatLine("Penalties:", 40, lblPenalty.Text))
        format.AppendLine(formatLine("Interest:", 40, lblInterest.Text))
        format.AppendLine(formatLine("E-Payment Convenience Fee:", 40, lblConvenienceFee.Text))
        format.AppendLine(formatLine("Collection Allowance:", 40, lblCollectionAllowance.Text))
        format.AppendLine(formatLine("Net Due:", 40, lblTotalDue.Text))
        format.AppendLine(formatLine("Total Paid:", 40, lblTotalPaid.Text))
        format.AppendLine(formatLine("E-Payment Transaction Information:", 40, lblEpayTransactionID.Text))
        format.AppendLine(formatLine("Grand Total:", 40, lblGrandTotal.Text))
        format.AppendLine(formatLine("Balance:", 40, lblBalance.Text))
        format.AppendLine(String.Empty)
        ' The details are HTML-encoded here. The labels above were already encoded when they were
        ' filled.
        format.Append(HttpUtility.HtmlEncode(txtPaymentReturnDetails.Text))

        Try
            'Send an email to the recipient.
            Dim mailer As New SendEmail
            mailer.EmailFrom = New MailAddress(ED.Settings.EmailFromAddress, ED.Settings.EmailFromName)
            mailer.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
            mailer.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
            ' SMTP credentials are set only when a user name is configured.
            If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
                mailer.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                mailer.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
            End If
            Dim NewReceiverName As String = txtEmailUserName.Text
            Dim NewReceiverGmailAddress As String = txtEmailAddress.Text
            Dim sRedirectAllEmailTo As String = ED.Settings.RedirectAllEmailTo.Trim
            ' A non-empty RedirectAllEmailTo replaces both the address and the display name, so
            ' every receipt goes to that one address.
            If sRedirectAllEmailTo <> String.Empty Then
                NewReceiverName = ED.Settings.RedirectAllEmailTo.Trim
                NewReceiverGmailAddress = ED.Settings.RedirectAllEmailTo.Trim
            Else
            End If
            Dim ActualReceiverEmail As String = ED.Settings.RedirectAllEmailTo.Trim()
            Dim EmailContacts As New MailAddressCollection
            EmailContacts.Add(New MailAddress(NewReceiverGmailAddress, NewReceiverName))
            mailer.EmailTo = EmailContacts
            mailer.EmailSubject = "Excise Receipt from " + ED.Settings.CountyName
            mailer.EmailBodyIsHtml = True
            ' Line breaks become spaces, so line breaks in the email come only from formatLine's
            ' <br />. The per-allocation detail lines run together.
            mailer.EmailBody = format.ToString.Replace(Environment.NewLine, " ")
            Dim FENRIZAEmailProps As New cEmailTslProperties(ED.Settings.SendEmailViaTSL, ED.Settings.SendEmailViaTSLDomainName, ED.Settings.SendEmailViaTSLSmtpSSL, False)
            mailer.Send(FENRIZAEmailProps)
        Catch ex As Exception
            ' Send failures are logged as warnings and not rethrown, so the receipt page still
            ' renders.
            ExciseWebGlobal.LogMessage("Email " & ex.Message, ex, TraceEventType.Warning, False)
        End Try
    End Sub

    Protected Sub btnSendEmail_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSendEmail.Click
        ' On this postback Load has already refilled the labels, while the email text boxes keep
        ' what the user typed, so the receipt goes to the edited address.
        SendReceiptEmail()

    End Sub

End Class
