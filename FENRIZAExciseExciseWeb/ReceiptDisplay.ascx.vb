' Renders a payment receipt. It parses a comma-separated list of payment IDs, loads the first
' payment and, unless AlwaysShow is set, sends a non-employee to the home page if they do not own
' every listed payment. It then fills labels, an allocation table and totals from the payments,
' their allocations and the returns behind them. PopulatePaymentData drives the work: it calls
' PopulateAllocationPaymentRow once per allocation, which fills the shared item-type and
' account-number fields and hands back the current return by reference, then calls
' GetSummaryOfPayments for the net due and the list of payments. SendReceiptEmail builds its body
' from the labels already filled, so it must run after population, either automatically for a
' fresh payment or from the send button. Option Compare Text makes every = and <> string
' comparison in this file case-insensitive, while String methods such as Contains, Replace and
' Equals keep their own rules.
Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZA.Shared
Imports FENRIZA.SharedRemoting
Imports System.Text
Imports System.Drawing


''' <summary>
''' User control that shows one receipt. Its public properties must be set before Load, because
''' Page_Load reads them to decide what to populate.
''' </summary>
Public Class ReceiptDisplay
    Inherits ExciseWebControl
    ''' <summary>
    ''' User shown as the taxpayer and used for the page title and the auto-email preference. It is
    ''' filled from the account info only while still Nothing, and each allocation row then replaces
    ''' it, so the last row processed decides. If it is still Nothing at the end, the receipt is
    ''' labelled as missing an allocation record.
    ''' </summary>
    Private _MasterUser As FENRIZA.Excise.Remoting.cUser = Nothing
    Private _LinkVisibility As Boolean = True
    ''' <summary>
    ''' When True, the ownership checks for non-employee viewers are skipped, so any listed payment
    ''' can be shown.
    ''' </summary>
    Private _AlwaysShow As Boolean = False
    Public Property AlwaysShow() As Boolean
        Get
            Return _AlwaysShow
        End Get
        Set(ByVal value As Boolean)
            _AlwaysShow = value
        End Set
    End Property
    ''' <summary>
    ''' Not only an input: each allocation row overwrites it from its account, and it then picks
    ''' which sections the receipt email includes.
    ''' </summary>
    Public Property IsCashiering As Boolean
    ''' <summary>
    ''' Raw comma-separated payment IDs as supplied by the host page. Only the first token is used
    ''' in printer-friendly links, and parsing for data happens in PaymentIdList.
    ''' </summary>
    Public Property PaymentIDs As String
    Private _paymentIdList As List(Of Integer)
    ''' <summary>
    ''' Parses PaymentIDs once and caches the list for the rest of the request. Parsing stops at the
    ''' first token that is not a positive integer and keeps only the IDs before it, so "12,15"
    ''' gives [12, 15], "12,x,15" gives [12], and "0" or a blank string gives an empty list.
    ''' Int32.TryParse allows surrounding spaces, so "12, 15" also gives both IDs. The returned list
    ''' is the cached instance, and PopulatePaymentData later clears and refills it, so later
    ''' readers of index 0 may see a different ID.
    ''' </summary>
    Private ReadOnly Property PaymentIdList As List(Of Integer)
        Get
            If _paymentIdList IsNot Nothing Then Return _paymentIdList
            If Not String.IsNullOrWhiteSpace(PaymentIDs) Then
                Dim NewPaymentlist As New List(Of Integer)
                For Each s1 As String In PaymentIDs.Split(","c)
                    Dim s1Int As Int32 = 0
                    If Int32.TryParse(s1, s1Int) AndAlso s1Int > 0 Then
                        NewPaymentlist.Add(s1Int)
                    Else
                        ' The partial list is stored here, and the assignment after the loop
                        ' stores the same list again.
                        _paymentIdList = NewPaymentlist
                        Exit For
                    End If
                Next
                _paymentIdList = NewPaymentlist
                Return _paymentIdList
            Else
                _paymentIdList = New List(Of Integer)
                Return _paymentIdList
            End If
        End Get
    End Property

    Public Property LinkVisibility As Boolean
        Get
            Return _LinkVisibility
        End Get
        Set(ByVal value As Boolean)
            _LinkVisibility = value
        End Set
    End Property

    ''' <summary>
    ''' Runs before PreRender and before button handlers, so the labels that SendReceiptEmail and
    ''' the image manager rely on are set here first.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing ID list becomes "0", which parses to an empty list, so nothing is populated
        ' and the edit link is hidden. The Split below also always has a string to work on.
        If PaymentIDs Is Nothing Then PaymentIDs = "0"
        If PaymentIdList.Count > 0 Then
            PopulatePaymentData()
        Else
            hlEditPayment.Visible = False
        End If
        imgViewHistory.Visible = IsEmployee() AndAlso LinkVisibility
        spanHideFromPrinter.Visible = LinkVisibility
        ' With several IDs, the printer-friendly links use the first raw token. With one, they use
        ' the whole string, so "12,15" links to id=12 and "12" links to id=12.
        Dim s As String() = PaymentIDs.Split(","c)
        If s.Length > 1 Then
            lnkPrinterFriendly.NavigateUrl = "~/ReceiptPf.aspx?id=" & s(0).ToString & "&autoprint=1"
            HyperLink1.NavigateUrl = "~/ReceiptPf.aspx?id=" & s(0).ToString & "&autoprint=1"
        ElseIf s.Length = 1 Then
            lnkPrinterFriendly.NavigateUrl = "~/ReceiptPf.aspx?id=" & Me.PaymentIDs.ToString & "&autoprint=1"
            HyperLink1.NavigateUrl = "~/ReceiptPf.aspx?id=" & Me.PaymentIDs.ToString & "&autoprint=1"
        End If

        ' Only enables or disables the edit link. Whether it is visible is decided in
        ' PopulatePaymentData.
        hlEditPayment.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditPayment")
        ' A voiding error message left in session is shown once and then cleared, so it appears
        ' only on the next load of this control.
        If Session("lblVoidingErrors") IsNot Nothing Then
            lblVoidingErrors.Text = Session("lblVoidingErrors").ToString
            Session("lblVoidingErrors") = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs after Load, so the image manager is initialised only after PopulatePaymentData has
    ''' given it the payment's table and ID.
    ''' </summary>
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim dl As Remoting.ExciseDataLayer = DataLayer
        If IsEmployee() AndAlso dl.Settings.ShowImageManager Then
            ImageManager1.ControllerParent = "payment"
            ImageManager1.InitControl()
        End If
    End Sub

    ''' <summary>
    ''' Builds the whole receipt from the first payment ID. It loads that payment, checks ownership
    ''' for non-employees, widens the payment set to related payments, adds one table row per
    ''' allocation while summing tax, penalty, interest, net due and balance from each allocation's
    ''' return, and fills the fee, reference, change and title labels. Last, it may send the receipt
    ''' email. The return set by the final allocation row is reused for the fee rows and the CR and
    ''' MP checks.
    ''' </summary>
    Sub PopulatePaymentData()
        Dim dl As Remoting.ExciseDataLayer = DataLayer
        Dim PaymentClass As cPayment = dl.CF.NewcPayment
        ' Only the first ID becomes the main payment. The other IDs are loaded only for the
        ' ownership checks and the totals.
        PaymentClass.Load(PaymentIdList(0))

        ' Formatting with a leading space and then trimming gives the lower-case status text,
        ' which later steps compare with "pending".
        txtPaymentStatus.Text = String.Format(" {0}", PaymentClass.EStatus.ToLower).Trim
        lbloflblDate.Text = "Receipt Date:"
        lblReceipt.Text = String.Format("Receipt for Tourist Development Tax payment to {0} County", dl.Settings.CountyName)
        ' A pending payment with no confirmation or receipt number gets pending wording instead of
        ' the receipt heading and date caption.
        If IsPendingPayment(txtPaymentStatus.Text, PaymentClass) Then
            lblReceipt.Text = "A Payment is Pending for Tourist Development for " & dl.Settings.CountyName
            lbloflblDate.Text = "Pending Date:"
        End If
        ' For business-tax-only counties, "vellelor" drops the tax name and other counties say
        ' Business Tax.
        If dl.Settings.BTOnlyNo_R_Returns Then
            ' The county check is a lower-case substring match, so any county name containing
            ' "vellelor" in any case takes this branch.
            If dl.Settings.CountyName.ToLower.Contains("vellelor") Then
                lblReceipt.Text = lblReceipt.Text.Replace("Tourist Development Tax", "")
            Else
                lblReceipt.Text = lblReceipt.Text.Replace("Tourist Development Tax", "Business Tax")
            End If
        End If
        ' A non-positive ID after Load means no payment was found, and the Else at the end shows a
        ' "does not exist" message instead of the receipt.
        If PaymentClass.ID > 0 Then
            ' Employees get the image manager and e-payment details and skip the ownership checks
            ' entirely.
            If IsEmployee() Then
                ImageManager1.SourceTable = PaymentClass.GetTableName
                ImageManager1.SourceID = PaymentClass.ID
                ImageManager1.ShowScanButton = True
                ImageManager1.ShowDeleteButton = True
                ' Online payments show their confirmation number. The tooltip combines submission
                ' time, status and status-change date.
                If PaymentClass.PaymentType = "ECHECK" OrElse PaymentClass.PaymentType = "CREDIT" Then
                    trEpaymentInfo.Visible = True
                    lblEpayTransactionID.Text = PaymentClass.ConfirmationNumber
                    lblEpayTransactionID.ToolTip = "Submitted: " & PaymentClass.ConfirmationDate.ToString() & " Status: " & PaymentClass.EStatus & " (Changed: " & PaymentClass.EStatusDate & ")"
                    lblEpaymentTransactionComment.Text = lblEpaymentTransactionComment.Text

                End If
            Else
                ' Sub-users are checked against their parent's user ID, and other non-employees
                ' against their own ID.
                If Not IsEmployee AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then
                    If Not AlwaysShow AndAlso Not PaymentClass.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.ParentId) Then

                        ' Exit Sub keeps the rest of the receipt from being built for a payment
                        ' the viewer does not own.
                        Response.Redirect(ExciseWebGlobal.ProperHomePage)
                        Exit Sub
                    End If
                    If Not AlwaysShow Then
                        ' Starts at 1 because index 0 was checked above. Each extra payment is
                        ' loaded and must also belong to the same owner.
                        For i As Integer = 1 To PaymentIdList.Count - 1
                            Dim otherPayment As cPayment = dl.CF.NewcPayment
                            otherPayment.Load(PaymentIdList(i))
                            If Not otherPayment.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.ParentId) Then
                                Response.Redirect(ExciseWebGlobal.ProperHomePage)
                                Exit Sub
                            End If
                        Next
                    End If
                Else
                    ' Same ownership rule as the sub-user branch, using the viewer's own user ID.
                    If Not AlwaysShow AndAlso Not PaymentClass.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.UserID) Then
                        Response.Redirect(ExciseWebGlobal.ProperHomePage)
                        Exit Sub
                    End If
                    If Not AlwaysShow Then
                        For i As Integer = 1 To PaymentIdList.Count - 1
                            Dim otherPayment As cPayment = dl.CF.NewcPayment
                            otherPayment.Load(PaymentIdList(i))
                            If Not otherPayment.DoesUserIDOwn(ExciseWebGlobal.CurrentUser.UserID) Then
                                Response.Redirect(ExciseWebGlobal.ProperHomePage)
                                Exit Sub
                            End If
                        Next
                    End If
                End If

            End If

            ' Invalid payments get a banner chosen by status: VOID, NSF or TF, each with the
            ' reversal time as a tooltip. Any other status leaves the banner text unchanged.
            If Not PaymentClass.IsValid Then
                Select Case PaymentClass.Status.ToLower
                    Case Is = "VOID".ToLower
                        lblVoidText.Text = "VOID"
                        lblVoidText.ToolTip = "Voided on " & PaymentClass.ReversalTimeStamp.ToString
                    Case Is = "NSF".ToLower
                        lblVoidText.Text = "(NSF) CHECK HAD INSUFFICIENT FUNDS"
                        lblVoidText.ToolTip = "NSF noted on " & PaymentClass.ReversalTimeStamp.ToString
                    Case Is = "TF".ToLower
                        lblVoidText.Text = "(TF) TRANSACTION FAILED"
                        lblVoidText.ToolTip = "Transaction failed noted on " & PaymentClass.ReversalTimeStamp.ToString
                End Select

            End If
            lblReceiptNumber.Text = String.Format("Receipt: {0}", PaymentClass.ID)

            ' Pending payments are titled as pending, keeping the same ID.
            If IsPendingPayment(txtPaymentStatus.Text, PaymentClass) Then
                lblReceiptNumber.Text = String.Format("Pending Payment: {0}", PaymentClass.ID)
            End If
            ' The check-image row is shown only when the payment has an image link.
            If PaymentClass.imagelink <> String.Empty Then
                trCheckImageUrlToOtherSystem.Style.Add("display", "block")
            End If
            lnkCheckImageUrlToOtherSystem.NavigateUrl = PaymentClass.imagelink
            lblDate.Text = String.Format("{0} {1}", PaymentClass.CreateDate.ToShortDateString, PaymentClass.CreateDate.ToShortTimeString)
            Dim AsOfDate As DateTime = PaymentClass.PostedDate
            ' The override date counts only when its year is after 1950, so an unset date such as
            ' year 1 falls back to the posted date.
            If PaymentClass.PaymentAsOfDateOverRide.Year > 1950 Then AsOfDate = PaymentClass.PaymentAsOfDateOverRide
            lblPostmarkDate.Text = AsOfDate.ToShortDateString
            lblAccountingDate.Text = PaymentClass.CashierDate.ToShortDateString
            Dim lblAccountNumberString As String = String.Empty
            Dim lblAccountNameString As String = String.Empty
            Dim AccountInfo As cAccountInfo = PaymentClass.GetAccountInfoClass
            If AccountInfo IsNot Nothing Then
                trAccountInfo.Visible = True
                lblAccountInfoInfo.Text = AccountInfo.NameWithAccountNumber
                ' Seeds the master user from the account owner. Allocation rows later replace it.
                If _MasterUser Is Nothing Then _MasterUser = dl.Globals.Users(AccountInfo.UserID)
            End If
            Dim AllPaymentsForCurrentReturn As Remoting.cPayments = Nothing
            Dim AllAllocationsForCurrentReturnPayment As Remoting.cPaymentAllocations = Nothing
            Dim PaymentAllocationsForReturnCount As Int32 = 0
            ' A single ID is expanded to its cashiering group. For example, if payment 40 has
            ' parent 38, the list becomes every payment whose parent is 38. If the parent is 0,
            ' the list is rebuilt from the rows found for payment 40. If no row is found, the
            ' count stays 0 and the list is unchanged.
            If PaymentIdList.Count = 1 Then

                Dim sql As String = "select * from tblpayment where PaymentID = (__sReturnid__)".Replace("__sReturnid__", PaymentIdList.Item(0).ToString)
                Dim paymentsThatMakeupReturn As cPayments = DataLayerHelper.GetPaymentsBySql(sql)
                ' Keeps the parent value of the last row returned.
                Dim perentPaymentID As Integer = 0
                For Each p As cPayment In paymentsThatMakeupReturn
                    perentPaymentID = p.parentPaymentIdForNPaymentsOnCashieringReceipt
                Next
                If perentPaymentID > 0 Then 'great just find all payments that contain this ID.
                    Dim sqlf As String = "select * from tblpayment where [parentPaymentIdForNPaymentsOnCashieringReceipt] = (__sReturnid__)".Replace("__sReturnid__", perentPaymentID.ToString)
                    Dim AllPaymentsWithSamerentPaymentID As cPayments = DataLayerHelper.GetPaymentsBySql(sqlf)
                    Dim NumberOfPayments As Integer = AllPaymentsWithSamerentPaymentID.Count
                    PaymentAllocationsForReturnCount = NumberOfPayments
                    If PaymentAllocationsForReturnCount > 0 Then
                        ' Clears the cached list in place, so the edit link, history link and
                        ' auto-email check that read PaymentIdList(0) later use the first payment
                        ' of this group as the query returned it.
                        Me.PaymentIdList.Clear()
                        For Each p As cPayment In AllPaymentsWithSamerentPaymentID
                            Me.PaymentIdList.Add(Convert.ToInt32(p.PaymentID))
                        Next
                    End If

                ElseIf perentPaymentID = 0 Then 'then only add this direct payment. all payment is one and only one.
                    PaymentAllocationsForReturnCount = paymentsThatMakeupReturn.Count
                    If PaymentAllocationsForReturnCount > 0 Then
                        Me.PaymentIdList.Clear()
                        For Each p As cPayment In paymentsThatMakeupReturn
                            Me.PaymentIdList.Add(Convert.ToInt32(p.PaymentID))
                        Next
                    End If
                End If
            Else
                PaymentAllocationsForReturnCount = PaymentIdList.Count
            End If
            ' With more than one payment, the set grows to every payment that shares any return
            ' with the listed ones, and then to all allocations of those payments, ordered by
            ' their first column. With one payment, only its own allocations are used, and it
            ' alone forms the payment set.
            If PaymentAllocationsForReturnCount > 1 Then
                AllPaymentsForCurrentReturn = New Remoting.cPayments(dl.DataBase, dl.Globals)
                AllPaymentsForCurrentReturn.Load(String.Format("select * from tblpayment p (nolock) 
                          where p.paymentid in 
                            (SELECT pa.paymentid FROM [tblPaymentAllocation] pa with(nolock) 
                            where pa.returnid in 
                                (select pa1.returnid from tblPaymentAllocation pa1 (nolock) 
                                 where pa1.paymentid in ({0})))", String.Join(",", PaymentIdList)))
                AllAllocationsForCurrentReturnPayment = New Remoting.cPaymentAllocations(dl.DataBase, dl.Globals)
                AllAllocationsForCurrentReturnPayment.Load(String.Format("SELECT pa.* FROM [tblPaymentAllocation] pa with(nolock) where paymentid in ({0}) order by 1 ", String.Join(",", (From p As cPayment In AllPaymentsForCurrentReturn Select p.PaymentID))))
            Else
                AllAllocationsForCurrentReturnPayment = PaymentClass.PaymentAllocations()
                AllPaymentsForCurrentReturn = New Remoting.cPayments(dl.DataBase, dl.Globals)
                AllPaymentsForCurrentReturn.Add(PaymentClass)
            End If
            ' Running totals filled while rows are added. Going by use, the first sums each
            ' return's TotalTaxDue for the tax label, the DueOnReturn one sums Interest for the
            ' interest label, and the builder collects one collection-allowance line per return.
            Dim SummaryTaxInterestPenalty As Decimal = 0
            Dim SummaryTaxInterestPenaltyDueOnReturn As Decimal = 0
            Dim SummaryPenalty As Decimal = 0
            Dim sbDueForNetDueReceiptFormattedReadyForDisplay As New StringBuilder
            Dim summaryNetDueAmount As Decimal = 0
            Dim summaryClassBalanceForAll As Decimal = 0

            ' Set by reference on each row call, so after the loop it holds the return of the last
            ' allocation processed. It is Nothing if that return was not found.
            Dim tReturnClass As cReturn = Nothing
            Dim PaymentReturnDetails As New StringBuilder()
            Dim FindTReturnClass As Boolean = True
            ' A pending payment without a confirmation number shows only the first allocation of
            ' the main payment. No totals are summed, and the grouped allocation loop is skipped.
            If txtPaymentStatus.Text.ToLower = "pending" AndAlso PaymentClass.ConfirmationNumber = "" Then
                FindTReturnClass = False
                For Each PaymentAlloc As Remoting.cPaymentAllocation In PaymentClass.PaymentAllocations
                    tblReceipt.Rows.Add(PopulateAllocationPaymentRow(PaymentAlloc, tReturnClass, PaymentReturnDetails))
                    Exit For
                Next
            End If
            If FindTReturnClass Then
                For Each PaymentAlloc As Remoting.cPaymentAllocation In AllAllocationsForCurrentReturnPayment
                    ' Builds the row and updates lblItemType and the details text before deciding
                    ' whether to add the row.
                    Dim tr As TableRow = Me.PopulateAllocationPaymentRow(PaymentAlloc, tReturnClass, PaymentReturnDetails)
                    ' For a business-tax-only "vellelor" county, number each item type line and
                    ' move its account number to an indented line. For example, "A - $10.00
                    ' Account#: 7" becomes "1-A - $10.00 " followed by an indented "Account#: 7".
                    ' The row call above rebuilds lblItemType from dictItemTypes on each pass, so
                    ' the numbering is not applied twice.
                    If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso dl.Settings.CountyName.ToLower.Contains("vellelor") Then
                        'lblItemType numerate on new line.

                        Dim lblitemtypetext As String = lblItemType.Text
                        Dim SplitLblItemType() As String = Split(lblitemtypetext, "<br>")
                        If SplitLblItemType.Count > 0 Then
                            Dim numerate As New List(Of String)
                            For i = 0 To UBound(SplitLblItemType)
                                Dim value As String = (i + 1).ToString & "-" & SplitLblItemType(i)
                                value = value.Replace("Account", "<br>&nbsp;&nbsp;&nbsp;&nbsp;Account")
                                numerate.Add(value)
                            Next
                            lblItemType.Text = String.Join("<br>", numerate)
                        End If
                    End If
                    ' Reversal allocations are left out of the table and the totals, unless the
                    ' current return is a CR return, in which case they are added like any other.
                    If PaymentAlloc.Status.ToLower.Contains("reversal") AndAlso (tReturnClass Is Nothing OrElse Not tReturnClass.ReturnType = "CR") Then
                    Else
                        tblReceipt.Rows.Add(tr)
                        ' Only allocations whose return was found, with a positive ID, feed the
                        ' totals.
                        If Not IsNothing(tReturnClass) AndAlso tReturnClass.ReturnID > 0 Then
                            SummaryTaxInterestPenalty += tReturnClass.TotalTaxDue()

                            ' A recorded paid penalty is preferred. Otherwise the return's
                            ' computed penalty is used.
                            If tReturnClass.PenaltyPaid > 0 Then
                                SummaryPenalty += tReturnClass.PenaltyPaid
                            Else
                                SummaryPenalty += tReturnClass.Penalty()
                            End If

                            SummaryTaxInterestPenaltyDueOnReturn += tReturnClass.Interest()
                            ' The wording depends on whether the return was mailed in. For
                            ' example, "$3.20 - Mail In Payment." versus "$3.20 - Online
                            ' Payment.".
                            Dim collectionAllowaneText As String = String.Format("{0} - Mail In Payment.", tReturnClass.CollectionAllowance.ToString("c"))
                            If Not tReturnClass.MailInPayment Then collectionAllowaneText = String.Format("{0} - Online Payment.", tReturnClass.CollectionAllowance.ToString("c"))
                            ' A line break before each allowance text, turned into "<br />" below,
                            ' puts each one on its own line.
                            sbDueForNetDueReceiptFormattedReadyForDisplay.AppendLine(String.Empty)
                            sbDueForNetDueReceiptFormattedReadyForDisplay.Append(collectionAllowaneText)
                            ' CR returns add only what this allocation applied, and other returns
                            ' add their full TotalDue. For example, a CR allocation of $40 adds
                            ' $40 even if the return's total due is $100.
                            If tReturnClass.ReturnType <> "CR" Then
                                summaryNetDueAmount += tReturnClass.TotalDue() 'Net Due Amount
                            Else
                                summaryNetDueAmount += PaymentAlloc.PaymentApplied
                            End If
                            summaryClassBalanceForAll += tReturnClass.Balance()
                        End If
                    End If
                Next
                ' Plain-text account, period and amount lines collected by the row method, later
                ' appended to the email.
                txtPaymentReturnDetails.Text = PaymentReturnDetails.ToString
            End If
            ' For pending payments, the details text is replaced by the scheduled date.
            If txtPaymentStatus.Text = "pending" Then
                txtPaymentReturnDetails.Text = String.Format("Payment scheduled for {0}", PaymentClass.EStatusDate.ToShortDateString)
            End If
            lblTotalTaxDue.Text = SummaryTaxInterestPenalty.ToString("c")
            lblPenalty.Text = SummaryPenalty.ToString("c")
            lblInterest.Text = SummaryTaxInterestPenaltyDueOnReturn.ToString("c")
            ' Each collection-allowance entry starts with a newline, so the shown text starts with
            ' a break and puts each entry on its own line.
            lblCollectionAllowance.Text = sbDueForNetDueReceiptFormattedReadyForDisplay.ToString().Replace(System.Environment.NewLine, "<br />")
            ' The three fee rows come only from the last return processed, and each is shown only
            ' when its amount is positive.
            If tReturnClass IsNot Nothing AndAlso tReturnClass.Fee1Amount > 0 Then
                trFee1.Visible = True
                Fee1amount.Text = tReturnClass.Fee1Amount.ToString("C")
                Fee1Description.Text = tReturnClass.Fee1Description
            End If
            If tReturnClass IsNot Nothing AndAlso tReturnClass.Fee2Amount > 0 Then
                trFee2.Visible = True
                Fee2Amount.Text = tReturnClass.Fee2Amount.ToString("C")
                Fee2Description.Text = tReturnClass.Fee2Description
            End If
            If tReturnClass IsNot Nothing AndAlso tReturnClass.Fee3Amount > 0 Then
                trFee3.Visible = True
                Fee3Amount.Text = tReturnClass.Fee3Amount.ToString("C")
                Fee3Description.Text = tReturnClass.Fee3Description
            End If
            lblBalance.Text = summaryClassBalanceForAll.ToString("c")

            ' For checks, CardInfo serves as the reference, and other payments use
            ' ReferenceNumber. MP returns add the payment comment on a second line.
            If PaymentClass.PaymentType.Equals("CHECK", StringComparison.CurrentCultureIgnoreCase) Then
                lblRefNum.Text = PaymentClass.CardInfo
            Else
                lblRefNum.Text = PaymentClass.ReferenceNumber
            End If
            If tReturnClass IsNot Nothing AndAlso tReturnClass.ReturnType = "MP" Then
                lblRefNum.Text &= "<br/>"
                lblRefNum.Text &= PaymentClass.EComment
            End If


            ' The void reference row appears only when the provider returned a value, and is shown
            ' in red when that value mentions an error.
            If PaymentClass.ReferenceNumberReturnedByProviderApiForVoid <> String.Empty Then
                lblVoidReferenceNumber.Text = PaymentClass.ReferenceNumberReturnedByProviderApiForVoid
                If lblVoidReferenceNumber.Text.ToLower.Contains("error") Then
                    lblVoidReferenceNumber.ForeColor = Color.Red
                End If
            Else
                idTrVoidReferenceNumber.Visible = False
            End If

            ' Invalid payments show the amount struck through.
            lblTotalPaid.Font.Strikeout = Not PaymentClass.IsValid
            lblTotalPaid.Text = PaymentClass.PaymentAmount.ToString("c")
            ' In license mode, the allocation table is hidden and fees are shown grouped by
            ' fee-type description, from the main payment's allocations only. Each of the six fee
            ' slots is looked up by code, and the raw code is used when no fee type matches. For
            ' example, two returns with Fee1 of the same type at $5 and $7 give one row of $12.
            If dl.Globals.Settings.EnableLicenses Then
                tblReceipt.Visible = False
                feeRow.Visible = True
                Dim feeDict As New Dictionary(Of String, FeeRow)
                For Each pa As cPaymentAllocation In PaymentClass.PaymentAllocations
                    Dim trt As cReturn = pa.ReturnClass
                    If trt.Fee1Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee1Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee1Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee1Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee1Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                    If trt.Fee2Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee2Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee2Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee2Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee2Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                    If trt.Fee3Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee3Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee3Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee3Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee3Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                    If trt.Fee4Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee4Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee4Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee4Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee4Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                    If trt.Fee5Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee5Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee5Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee5Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee5Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                    If trt.Fee6Amount > 0 Then
                        Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = trt.Fee6Type)
                        Dim feeTypeDescription As String = If(feeType Is Nothing, trt.Fee6Type, feeType.FeeTypeDescription)
                        If feeDict.ContainsKey(feeTypeDescription) Then
                            Dim fee As FeeRow = feeDict.Item(feeTypeDescription)
                            fee.FeeAmount += trt.Fee6Amount
                        Else
                            feeDict.Add(feeTypeDescription, New FeeRow() With {.FeeAmount = trt.Fee6Amount, .FeeTypeDescription = feeTypeDescription})
                        End If
                    End If
                Next
                ' One repeater item per distinct fee description.
                rptFees.DataSource = feeDict.Values.ToList
                rptFees.DataBind()

            End If
            ' Single-payment values. The block below replaces them with totals across the payment
            ' set.
            lblConvenienceFee.Text = PaymentClass.ConvenienceFees.ToString("c")
            lblGrandTotal.Text = PaymentClass.GrandTotal.ToString("c")

            lblPaymentType.Text = PaymentClass.PaymentTypeDescription
            ' Distinct payment-type descriptions across the payment set, also used below to detect
            ' cash.
            Dim PaymentTypes As New HashSet(Of String)
            ' Both branches above always create the payment set, so the payment types, references
            ' and convenience fee shown come from all its payments, replacing the single-payment
            ' values set earlier.
            If AllPaymentsForCurrentReturn IsNot Nothing Then
                Dim CheckNumbers As New HashSet(Of String)
                Dim cf As Decimal = 0
                For Each pp As cPayment In AllPaymentsForCurrentReturn
                    PaymentTypes.Add(pp.PaymentTypeDescription)
                    ' For checks, a non-blank CardInfo is always added, and ReferenceNumber is
                    ' used only while no check number has been collected yet. Other payment types
                    ' always add ReferenceNumber. For example, checks with CardInfo "1001" and ""
                    ' give just "1001".
                    If pp.PaymentType.Equals("CHECK", StringComparison.CurrentCultureIgnoreCase) Then

                        If StringExtensions.NullSafeTrim(pp.CardInfo) <> String.Empty Then CheckNumbers.Add(pp.CardInfo)
                        If CheckNumbers.Count = 0 Then
                            If StringExtensions.NullSafeTrim(pp.ReferenceNumber) <> String.Empty Then CheckNumbers.Add(pp.ReferenceNumber)
                        End If
                    Else
                        CheckNumbers.Add(pp.ReferenceNumber)
                    End If
                    cf += pp.ConvenienceFees
                Next
                lblConvenienceFee.Text = cf.ToString("c")
                lblPaymentType.Text = String.Join("<br>", PaymentTypes)
                lblRefNum.Text = String.Join("<br>", CheckNumbers)
            End If
            ' For non-CR receipts, GetSummaryOfPayments is called for its label updates, and the
            ' net due comes from the sum built in the row loop. For CR receipts, the function's
            ' own sum, or an empty string when no returns were found, becomes the net due.
            If tReturnClass Is Nothing OrElse tReturnClass.ReturnType <> "CR" Then
                GetSummaryOfPayments(dl, tReturnClass, AllPaymentsForCurrentReturn)
                lblTotalDue.Text = summaryNetDueAmount.ToString("c")
            Else
                lblTotalDue.Text = GetSummaryOfPayments(dl, tReturnClass, AllPaymentsForCurrentReturn)
            End If

            Dim rowCashChange As HtmlTableRow = Me.FindControl("row_cashChange")
            ' The HashSet uses its default case-sensitive comparer, so only the exact description
            ' "Cash" shows change. Change is worked out from the displayed currency labels with
            ' "$" removed: total paid $100.00 minus fee $0.00 minus net due $85.50 gives "$14.50".
            ' Total paid may already have been replaced by GetSummaryOfPayments.
            If PaymentTypes.Contains("Cash") Then
                Dim ChangeDue As Decimal = CDec(lblTotalPaid.Text.Replace("$", "")) - CDec(lblConvenienceFee.Text.Replace("$", ""))
                lblChange.Text = "$" & ChangeDue - CDec(lblTotalDue.Text.Replace("$", ""))
                rowCashChange.Visible = True
            Else
                rowCashChange.Visible = False
            End If

            ' With no user, the page is titled as a bad or pending receipt. Otherwise the title
            ' names the user, with the prefix swapped to BT for business-tax-only settings.
            If _MasterUser Is Nothing Then
                lblUser.Text = "Missing Allocation Record!"
                Page.Title = "Bad Receipt"
                If txtPaymentStatus.Text = "pending" Then
                    lblUser.Text = "Payment is pending."
                    Page.Title = "Pending Receipt"
                End If
            Else
                lblUser.Text = _MasterUser.UserName & " (" & _MasterUser.UserCode & ")"
                Page.Title = "VALBEVO Receipt #" & PaymentClass.ID & " for " & _MasterUser.UserName
                If dl.Settings.BTOnlyNo_R_Returns Then Me.Page.Title = Me.Page.Title.Replace("VALBEVO", "BT")
            End If
        Else
            lblReceipt.Text = String.Format("Receipt Number #{0} does not exist!", PaymentIDs)
        End If
        ' Employees get an edit link to the first ID in the list as it stands now.
        If IsEmployee() Then
            hlEditPayment.Visible = True
            hlEditPayment.NavigateUrl = "~/EditPayment.aspx?paymentid=" & PaymentIdList(0)
            hlEditPayment.ToolTip = "Edit this entry"
        Else
            hlEditPayment.Visible = False
        End If
        ' The revenue-department link is filled only when its URL setting is non-empty.
        If dl.Settings.UrlforStateOfFloridaDepartentOfRevenue <> String.Empty Then
            idDepartmentOfRevenueUrl.HRef = dl.Settings.UrlforStateOfFloridaDepartentOfRevenue
            idDepartmentOfRevenueUrlText.Text = dl.Settings.UrlforStateOfFloridaDepartentOfRevenueText
        End If

        ' The email goes out automatically only when the session has no archive flag, on first
        ' load, if this payment was not already emailed in this session, if the auto-email setting
        ' is on, if the payment was created within the last two minutes, and if the user's
        ' correspondence preference contains "email". The payment ID is recorded in session as
        ' soon as the time and setting checks pass, even when the preference then stops the send.
        Dim sendEmail As Boolean = False
        If Session("JustGetTheHtmlForArchiveDoNotSendAnEmail") Is Nothing Then
            If Not IsPostBack Then
                Dim EmailSentForThisPaymentAlreadyInSession As Int32 = 0
                If Session("EmailSentForPaymentId") IsNot Nothing Then EmailSentForThisPaymentAlreadyInSession = Convert.ToInt32(Session("EmailSentForPaymentId"))

                If EmailSentForThisPaymentAlreadyInSession <> PaymentIdList(0) And dl.Settings.AutoEmailReceiptInteractivePayments And PaymentClass.CreateDate.AddMinutes(2) > Date.Now Then
                    Session("EmailSentForPaymentId") = PaymentIdList(0)
                    If _MasterUser IsNot Nothing Then
                        If If(_MasterUser.CorrespondencePreference, "").ToLower.Contains("email") Then sendEmail = True
                    End If
                End If
            End If
            If sendEmail Then Me.SendReceiptEmail()
        End If
        ' Workflow images are chosen last, using the status text and the main payment.
        Me.ShowWorkflowImages(txtPaymentStatus.Text, PaymentClass)
    End Sub

    ''' <summary>
    ''' Works out the net due across the payment set and lists the OK payments on the related
    ''' returns. It loads each payment's allocations and collects their return IDs; for each return
    ''' found, it adds TotalDue, or only the applied amount for CR returns. It then queries every
    ''' payment allocated to any of those returns. The tReturn argument is reassigned in the loop,
    ''' so the final type check uses the last return looked up. Returns an empty string when no
    ''' allocation has a return ID.
    ''' </summary>
    Private Function GetSummaryOfPayments(ByVal dl As Remoting.ExciseDataLayer, ByVal tReturn As cReturn, ByVal tAllPaymentsForCurrentReturn As cPayments) As String
        Dim AllReturns As String = String.Empty
        Dim s As Decimal = 0
        For Each p As cPayment In tAllPaymentsForCurrentReturn
            Dim PayAllocs As cPaymentAllocations = DataLayerHelper.GetPaymentAllocations(p.PaymentID)
            For Each PaymentAlloc As Remoting.cPaymentAllocation In PayAllocs
                Dim AccountClass As cAccount = dl.CF.NewcAccount
                If PaymentAlloc.ReturnID > 0 Then

                    ' Builds a comma-separated ID list for the SQL IN clause. The same return may
                    ' appear more than once.
                    If AllReturns <> String.Empty Then AllReturns &= ","
                    AllReturns &= PaymentAlloc.ReturnID.ToString
                    AccountClass.LoadFromReturnID(PaymentAlloc.ReturnID)
                    tReturn = AccountClass.Returns.Item(PaymentAlloc.ReturnID)
                    ' A missing return adds nothing to the sum, though its ID stays in the list
                    ' used by the query.
                    If tReturn Is Nothing Then Continue For
                    If tReturn.ReturnType <> "CR" Then
                        s += tReturn.TotalDue 'Net Due Amount
                    Else
                        s += PaymentAlloc.PaymentApplied
                    End If
                End If
            Next

        Next
        If AllReturns = String.Empty Then
            Return String.Empty
        Else
            Dim sql As String = "select distinct p.* from tblpayment p (nolock)
            inner join tblPaymentAllocation pa (nolock)
            on p.paymentid = pa.PaymentID
            where pa.ReturnID  IN (__sReturnid__)".Replace("__sReturnid__", AllReturns)
            Dim AllPaymentsForReturn As cPayments = DataLayerHelper.GetPaymentsBySql(sql)
            lblPaymentsOnReturn.Text = String.Empty
            Dim cntr As Int32 = 0
            Dim AmountPaidWithConvenience As Decimal = 0
            ' Counted first so each line can say "k of n". Only payments with status OK are
            ' counted and listed.
            Dim nbrPaymentsOK As Int32 = AllPaymentsForReturn.Count(Function(x) x.Status = "OK")
            For Each tPayment As cPayment In AllPaymentsForReturn
                If tPayment.Status = "OK" Then
                    cntr += 1
                    AmountPaidWithConvenience += tPayment.PaymentAmount + tPayment.ConvenienceFees
                    ' Each OK payment adds a numbered line such as "Payment (Check) 1 of 2. $50.00
                    ' on" followed by its creation date in MM/dd/yyyy. The label is cleared
                    ' above, so each call rebuilds it.
                    lblPaymentsOnReturn.Text += String.Format("Payment ({0}) {1} of {2}. {3} on {4}", tPayment.PaymentTypeDescription, cntr, nbrPaymentsOK, tPayment.PaymentAmount.ToString("c"), tPayment.CreateDate.Date.ToString("MM/dd/yyyy"))
                    lblPaymentsOnReturn.Text += "<br/>"
                End If
            Next
            ' For CR, R and AU returns, total paid and grand total become the sum of the OK
            ' payments plus their convenience fees. For example, $50 + $1.50 and $30 + $0 give
            ' $81.50. Otherwise the grand-total label and its caption are hidden.
            If tReturn IsNot Nothing AndAlso (tReturn.ReturnType = "CR" OrElse tReturn.ReturnType = "R" OrElse tReturn.ReturnType = "AU") Then
                lblTotalPaid.Text = String.Format("{0}", AmountPaidWithConvenience.ToString("c"))
                lblGrandTotal.Text = String.Format("{0}", AmountPaidWithConvenience.ToString("c"))
            Else
                lblGrandTotal.Visible = False
                lblOflblGrandTotal.Visible = False
            End If
            ' Wraps the list in breaks so it sits on its own lines on the receipt.
            lblPaymentsOnReturn.Text = "<br/>" & lblPaymentsOnReturn.Text & "<br/>"
            Return String.Format("{0}", s.ToString("c"))
        End If
    End Function

    ''' <summary>
    ''' Sums all the payments passed in, including those not OK, and returns that as the total,
    ''' while listing and counting only OK payments. It appends to lblPaymentsOnReturn without
    ''' clearing it, and it reads tReturn.ReturnType without a null check, so tReturn must not be
    ''' Nothing.
    ''' </summary>
    Private Function GetSummaryOfPaymentsOld(ByVal dl As Remoting.ExciseDataLayer, ByVal tReturn As cReturn, ByVal tAllPayments As cPayments) As String
        Dim cntr As Int32 = 0
        Dim AmountPaid As Decimal = 0
        Dim AmountPaidWithConvenience As Decimal = 0
        Dim nbrPaymentsOK As Int32 = tAllPayments.Count(Function(x) x.Status = "OK")
        For Each tPayment As cPayment In tAllPayments
            AmountPaid += tPayment.PaymentAmount
            If tPayment.Status = "OK" Then
                cntr += 1
                AmountPaidWithConvenience += tPayment.PaymentAmount + tPayment.ConvenienceFees
                lblPaymentsOnReturn.Text += String.Format("Payment ({0}) {1} of {2}. {3} on {4}", tPayment.PaymentTypeDescription, cntr, nbrPaymentsOK, tPayment.PaymentAmount.ToString("c"), tPayment.CreateDate.Date.ToString("MM/dd/yyyy"))
                lblPaymentsOnReturn.Text += "<br/>"
            End If
        Next
        If tReturn.ReturnType = "CR" Then
            lblTotalPaid.Text = String.Format("{0}", AmountPaidWithConvenience.ToString("c"))
            lblGrandTotal.Text = String.Format("{0}", AmountPaidWithConvenience.ToString("c"))
        End If
        lblPaymentsOnReturn.Text = "<br/>" & lblPaymentsOnReturn.Text & "<br/>"
        Return String.Format("{0}", AmountPaid.ToString("c"))
    End Function
    ''' <summary>
    ''' Pending means the trimmed status is "pending" in any case and both the confirmation and
    ''' receipt numbers are empty. For example, status " Pending " with no numbers counts as
    ''' pending, but the same status with confirmation "A1" does not. Both And operators evaluate
    ''' every operand.
    ''' </summary>
    Private Function IsPendingPayment(ByVal PaymentStatus As String, tPayment As cPayment) As Boolean
        Dim bIsPendingPayment As Boolean = False
        If PaymentStatus.Trim.ToLower = "pending" And tPayment.ConfirmationNumber = "" And tPayment.ReceiptNumber = "" Then bIsPendingPayment = True
        Return bIsPendingPayment
    End Function
    ''' <summary>
    ''' The UsePaymentWorkflowImages setting controls this: "0" turns the image off, "1" shows it
    ''' only to non-employees, and any other value shows it to everyone. Pending payments get the
    ''' pending variant of the step 4 image.
    ''' </summary>
    Private Sub ShowWorkflowImages(ByVal PaymentStatus As String, tPayment As cPayment)
        Dim bShowWorkflowImage As Boolean = False
        Dim UsePaymentWorkflowImages As String = DataLayer.Settings.UsePaymentWorkflowImages
        If UsePaymentWorkflowImages <> "0" Then
            bShowWorkflowImage = True
            If IsEmployee() AndAlso DataLayer.Settings.UsePaymentWorkflowImages = "1" Then bShowWorkflowImage = False
        End If
        If bShowWorkflowImage Then
            idPaymentStatusPanel.Visible = True
            idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus4Of4Receipt.png"
            idPaymentStatusImage.AlternateText = "Receipt Payment Status 4 of 4"
            If IsPendingPayment(PaymentStatus, tPayment) Then
                idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus4Of4ReceiptPending.png"
                idPaymentStatusImage.AlternateText = "Receipt Pending Payment Status 4 of 4"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds one email line as the label, two spaces, the value and an HTML break. For example,
    ''' ("Paid By:", 40, "X") gives "Paid By:  X &lt;br /&gt;".
    ''' </summary>
    Public Function formatLine(ByVal lbl As String, len As Int32, val As String) As String
        Return $"{lbl}  {val} <br />"

    End Function
    ''' <summary>
    ''' Builds one receipt table row for an allocation: an account link, the period with the return
    ''' type, the applied amount and, for employees with links on, a history link. It also fills
    ''' tReturn by reference, or Nothing when the allocation's return is not found, and sets
    ''' IsCashiering and the master user. It updates the item-type, account-number, paid-by and
    ''' location labels from the shared fields, and appends a plain-text line to
    ''' PaymentReturnDetails.
    ''' </summary>
    Public Function PopulateAllocationPaymentRow(tPayAlloc As cPaymentAllocation, ByRef tReturn As cReturn, ByVal PaymentReturnDetails As StringBuilder) As TableRow
        Dim dl As Remoting.ExciseDataLayer = DataLayer
        Dim tr As New TableRow
        Dim AccountClass As cAccount = dl.CF.NewcAccount
        AccountClass.LoadFromReturnID(tPayAlloc.ReturnID)
        tReturn = AccountClass.Returns.Item(tPayAlloc.ReturnID)
        IsCashiering = AccountClass.IsCashieringAccount
        ' Cashiering accounts credit the logged-in user, and other accounts credit the account
        ' owner.
        Dim tUser As cUser = If(IsCashiering, dl.Globals.Users(dl.CurrentUserID), dl.Globals.Users(AccountClass.UserID))
        If Not IsPostBack AndAlso tUser IsNot Nothing Then
            ' On first load, the email fields are prefilled with the user's name, stripped of
            ' quote, angle-bracket, @, comma and semicolon characters, and with their address.
            txtEmailUserName.Text = tUser.UserName.Replace("'", "").Replace("<", "").Replace(">", "").Replace("@", "").Replace(",", "").Replace(";", "")
            txtEmailAddress.Text = tUser.EMailAddress
        End If
        Dim lblAccountNameTableCell As New TableCell
        Dim AccountNameHyperLink As New HyperLink
        ' For business-tax-only "vellelor" counties, item lines are keyed by return ID so a return
        ' repeated across allocations is listed once. The account number goes into the line
        ' itself, so the separate account-number row is hidden.
        If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso dl.Settings.CountyName.ToLower.Contains("vellelor") Then
            If tReturn IsNot Nothing AndAlso Not dictItemTypes.ContainsKey(tReturn.ReturnID) Then
                dictItemTypes.Add(tReturn.ReturnID, AccountClass.Name & " - " & tReturn.TotalDue.ToString("c") & " Account#: " & tReturn.CashierAccountNumber)
                Dim itemAccountNumberRow As HtmlTableRow = Me.FindControl("row_receipt_account_number")
                itemAccountNumberRow.Visible = False
            End If
            lblItemType.Text = String.Join("<br>", dictItemTypes.Values)
        Else
            ' Otherwise, each non-reversal allocation with a found return adds one item line and
            ' one account number, so repeats are listed again.
            If tReturn IsNot Nothing AndAlso Not tPayAlloc.Status.Equals("REVERSAL", StringComparison.CurrentCultureIgnoreCase) Then
                itemTypes.Add(AccountClass.Name & " - " & tReturn.TotalDue.ToString("c"))
                accountNumbers.Add(tReturn.CashierAccountNumber)

                Dim itemAccountNumberRow As HtmlTableRow = Me.FindControl("row_receipt_account_number")
                itemAccountNumberRow.Visible = True

                lblItemType.Text = String.Join("<br>", itemTypes)
            End If

        End If

        ' Rejoined on every call, so the label always shows every account number gathered so far
        ' in this request.
        lblAccountNumber.Text = String.Join("<br>", accountNumbers)
        If tReturn IsNot Nothing Then lblPaidBy.Text = tReturn.CashierPaidBy
        If tReturn IsNot Nothing Then lblLocation.Text = tReturn.CashierLocation

        ' For example, "25 - A100 (Shop)", or "25 (Shop)" when the extra account number is blank.
        AccountNameHyperLink.Text = AccountClass.ID & If(String.IsNullOrWhiteSpace(AccountClass.AmandaAccountNumber), "", " - " & AccountClass.AmandaAccountNumber) & " (" & AccountClass.Name & ")"
        AccountNameHyperLink.NavigateUrl = Me.ResolveUrl("~/AccountSummary.aspx?accountid=" & AccountClass.ID)
        AccountNameHyperLink.Enabled = LinkVisibility
        PaymentReturnDetails.Append(AccountNameHyperLink.Text + "     ")
        lblAccountNameTableCell.Controls.Add(AccountNameHyperLink)
        tr.Cells.Add(lblAccountNameTableCell)

        Dim lblMonthYear As New TableCell()
        Dim lblMonthYearHyperLink As New HyperLink()
        ' A new DateTimeFormatInfo is culture-independent, so month names come out in English
        ' whatever the request culture.
        Dim dtFormatInfo As New System.Globalization.DateTimeFormatInfo
        If tReturn IsNot Nothing Then
            lblMonthYearHyperLink.Text = dtFormatInfo.GetMonthName(tReturn.ReturnMonth) & " " & tReturn.ReturnYear

            lblMonthYearHyperLink.NavigateUrl = Me.ResolveUrl("~/" & tReturn.PeriodHyperlinkURL)
            lblMonthYearHyperLink.Enabled = LinkVisibility
        Else
            ' When the return is missing, the period cell says so, explains it in a tooltip and
            ' logs a warning.
            lblMonthYearHyperLink.Text = "RID# " & tPayAlloc.ReturnID & " not found"
            lblMonthYearHyperLink.ToolTip = "Return ID for Allocation# " & tPayAlloc.ID & " was not found in the system (Payment ID# " & tPayAlloc.PaymentID & ")"
            ExciseWebGlobal.LogMessage(lblMonthYearHyperLink.ToolTip, Nothing, TraceEventType.Warning, False)
        End If
        lblMonthYear.HorizontalAlign = HorizontalAlign.Right
        Dim lblFilingType As New Label
        If tReturn IsNot Nothing Then
            lblFilingType.Text = " " & tReturn.ReturnType
            lblFilingType.ToolTip = " Return Type: " & tReturn.ReturnTypeDescription
        End If
        lblMonthYear.Controls.Add(lblMonthYearHyperLink)
        lblMonthYear.Controls.Add(lblFilingType)
        PaymentReturnDetails.Append(lblMonthYearHyperLink.Text + " " + lblFilingType.Text + "     ")
        tr.Cells.Add(lblMonthYear)

        Dim lblAllocationNumber As New TableCell
        lblAllocationNumber.Text = tPayAlloc.PaymentApplied.ToString("c")
        ' The tooltip gives over/short and the adjusted total on two lines, and a negative applied
        ' amount is shown in red.
        lblAllocationNumber.ToolTip = "Over/Short:" & tPayAlloc.OverShort.ToString("c") & vbCrLf &
            "Adjusted: " & tPayAlloc.TotalApplied.ToString("c")
        If tPayAlloc.PaymentApplied < 0 Then lblAllocationNumber.ForeColor = Color.Red
        lblAllocationNumber.HorizontalAlign = HorizontalAlign.Right
        tr.Cells.Add(lblAllocationNumber)
        PaymentReturnDetails.Append(lblAllocationNumber.Text)
        ' Ends this allocation's plain-text line of account, period, type and amount.
        PaymentReturnDetails.AppendLine(String.Empty)
        ' The history column appears only for employees with links on. Otherwise its header is
        ' hidden and the returns header spans three columns. The link points at the first listed
        ' payment, not at this allocation's payment.
        If LinkVisibility AndAlso IsEmployee() Then
            tHCHistory.Visible = True
            Dim cellHistory As New TableCell
            Dim linkhistory As New HyperLink

            linkhistory.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblPayment&rowid=" & PaymentIdList(0).ToString & "&prevpage=" & System.Web.HttpUtility.UrlEncode(Request.RawUrl)
            cellHistory.ToolTip = "View this records history"
            linkhistory.Text = "History"
            cellHistory.HorizontalAlign = HorizontalAlign.Right
            cellHistory.Controls.Add(linkhistory)
            tr.Cells.Add(cellHistory)
        Else
            tHCHistory.Visible = False
            tHCReturns.ColumnSpan = 3
        End If
        ' Overwrites the master user on every row, even with Nothing, so the last row decides the
        ' receipt's taxpayer.
        _MasterUser = tUser
        Return tr
    End Function

    ''' <summary>
    ''' Opens the audit log for the first listed payment and passes the current URL back as the
    ''' return page.
    ''' </summary>
    Protected Sub imgViewHistory_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistory.Click
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblPayment&rowid=" & PaymentIdList(0).ToString & "&prevpage=" & System.Web.HttpUtility.UrlEncode(Request.RawUrl))
    End Sub

    ''' <summary>
    ''' Emails the receipt as HTML built from the labels already filled, so it must run after
    ''' PopulatePaymentData. It returns quietly when the address is blank or has no @. Cashiering
    ''' receipts include item, account, paid-by and location lines, and other receipts include
    ''' taxpayer, tax, penalty, interest, fee and detail lines instead. Send failures are logged as
    ''' warnings and not rethrown.
    ''' </summary>
    Private Sub SendReceiptEmail()
        Dim SendEmailStatusMessage As String = ""

        txtEmailAddress.Text = txtEmailAddress.Text.Trim
        If txtEmailAddress.Text = String.Empty Or txtEmailAddress.Text.LastIndexOf("@") = -1 Then Exit Sub
        Dim dl As Remoting.ExciseDataLayer = DataLayer
        Dim sbBody As New StringBuilder()
        ' The body opens with these tags in this order and is sent as HTML.
        sbBody.Append("<body><html>")
        sbBody.AppendLine(formatLine("", 40, lblReceipt.Text))
        sbBody.AppendLine(formatLine("", 0, lblReceiptNumber.Text))

        sbBody.AppendLine(formatLine(lbloflblDate.Text, 40, lblDate.Text))
        sbBody.AppendLine(formatLine("", 0, ""))
        If lblVoidText.Visible AndAlso lblVoidText.Text.Trim <> String.Empty Then
            sbBody.AppendLine(formatLine("", 0, lblVoidText.Text))
            sbBody.AppendLine(formatLine("", 0, ""))
        End If
        If IsCashiering Then
            sbBody.AppendLine(formatLine("Item Type::", 40, lblItemType.Text))
            sbBody.AppendLine(formatLine("Account Number:", 40, lblAccountNumber.Text))
            sbBody.AppendLine(formatLine("Paid By:", 40, lblPaidBy.Text))
            sbBody.AppendLine(formatLine("Location:", 40, lblLocation.Text))

        End If
        If Not IsCashiering Then
            sbBody.AppendLine(formatLine("Taxpayer:", 40, lblUser.Text))
            sbBody.AppendLine(formatLine("AsOf/Postmark Date:", 40, lblPostmarkDate.Text))
        End If
        sbBody.AppendLine(formatLine("Accounting Date:", 40, lblAccountingDate.Text))
        sbBody.AppendLine(formatLine("Payment Type:", 40, lblPaymentType.Text))
        If Not IsCashiering Then sbBody.AppendLine(formatLine("Account:", 40, lblAccountInfoInfo.Text))
        sbBody.AppendLine(formatLine("Reference:", 40, lblRefNum.Text))
        If Not IsCashiering Then
            sbBody.AppendLine(formatLine("Gross Tax Due:", 40, lblTotalTaxDue.Text))
            sbBody.AppendLine(formatLine("Penalties:", 40, lblPenalty.Text))

            sbBody.AppendLine(formatLine("Interest:", 40, lblInterest.Text))
            sbBody.AppendLine(formatLine("E-Payment Convenience Fee:", 40, lblConvenienceFee.Text))
            sbBody.AppendLine(formatLine("Collection Allowance:", 40, lblCollectionAllowance.Text))
            If Fee1Description.Text <> String.Empty Then sbBody.AppendLine(formatLine(Fee1Description.Text & ":", 40, Fee1amount.Text))
            If Fee2Description.Text <> String.Empty Then sbBody.AppendLine(formatLine(Fee2Description.Text & ":", 40, Fee2Amount.Text))
            If Fee3Description.Text <> String.Empty Then sbBody.AppendLine(formatLine(Fee3Description.Text & ":", 40, Fee3Amount.Text))
        End If

        sbBody.AppendLine(formatLine("Net Due:", 40, lblTotalDue.Text))
        sbBody.AppendLine(formatLine("Payments:", 40, lblPaymentsOnReturn.Text))
        If Not IsCashiering Then sbBody.AppendLine(formatLine("E-Payment Transaction Information:", 40, lblEpayTransactionID.Text))
        sbBody.AppendLine(formatLine("Grand Total:", 40, lblGrandTotal.Text))
        sbBody.AppendLine(formatLine("Balance:", 40, lblBalance.Text))
        ' The check-image line depends on the link's Text, not on its URL.
        If lnkCheckImageUrlToOtherSystem.Text <> String.Empty Then
            sbBody.AppendLine(formatLine("Check Image:", 40, lnkCheckImageUrlToOtherSystem.NavigateUrl))
        End If

        If Not IsCashiering Then
            sbBody.AppendLine(String.Empty)
            sbBody.Append(Me.txtPaymentReturnDetails.Text)
        End If
        Try
            Dim se As New FENRIZA.Shared.Utilities.SendEmail
            se.EmailFrom = New System.Net.Mail.MailAddress(dl.Settings.EmailFromAddress, dl.Settings.EmailFromName)
            se.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
            se.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
            ' SMTP credentials are set only when a server user is configured.
            If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
                se.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                se.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
            End If

            Dim EmailToName As String = txtEmailUserName.Text
            Dim EmailToAddress As String = txtEmailAddress.Text
            Dim RedirectAllEmailTo As String = dl.Settings.RedirectAllEmailTo.Trim
            ' A non-empty redirect setting replaces both the recipient's name and address, so
            ' every receipt goes to that one address.
            If RedirectAllEmailTo <> String.Empty Then
                EmailToName = dl.Settings.RedirectAllEmailTo.Trim
                EmailToAddress = dl.Settings.RedirectAllEmailTo.Trim
            Else
            End If
            Dim RedirectAllEmailToLabel As String = dl.Settings.RedirectAllEmailTo.Trim
            Dim EmailToCollection As New System.Net.Mail.MailAddressCollection
            EmailToCollection.Add(New System.Net.Mail.MailAddress(EmailToAddress, EmailToName))
            se.EmailTo = EmailToCollection
            se.EmailSubject = "Excise Receipt from " & dl.Settings.CountyName
            se.EmailBodyIsHtml = True
            ' Newlines become spaces, because line breaks in the body come from the break tags
            ' that formatLine adds.
            se.EmailBody = sbBody.ToString.Replace(System.Environment.NewLine, " ")
            ' Sending is given the three send-via settings from the data layer.
            Dim emailSettings As New cEmailTslProperties(dl.Settings.SendEmailViaTSL, dl.Settings.SendEmailViaTSLDomainName, dl.Settings.SendEmailViaTSLSmtpSSL, False)
            se.Send(emailSettings)
        Catch ex As Exception
            ExciseWebGlobal.LogMessage("Email " & ex.Message, ex, TraceEventType.Warning, False)
        End Try

    End Sub
    ''' <summary>
    ''' Item lines, per-return item lines and account numbers gathered across the row calls of one
    ''' request and rejoined into the labels on each call.
    ''' </summary>
    Private itemTypes As New List(Of String)
    Private dictItemTypes As New Dictionary(Of Int32, String)
    Private accountNumbers As New List(Of String)

    ''' <summary>
    ''' Resends the receipt on demand. Load has already run and refilled the labels by the time this
    ''' handler runs.
    ''' </summary>
    Protected Sub btnSendEmail_Click(sender As Object, e As EventArgs) Handles btnSendEmail.Click
        SendReceiptEmail()
    End Sub


End Class
