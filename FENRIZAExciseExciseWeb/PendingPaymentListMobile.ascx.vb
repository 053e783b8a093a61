' Shows a list of scheduled payments, each with its allocations, and lets the user cancel payments
' that are still pending. The caller must set PendingPayments before the Load event. Page_Load
' sorts that collection, builds a DataSet of payment and allocation tables joined by a relation,
' and binds the outer repeater. ItemDataBound then fills each row from the matching collection
' object and binds the nested allocation repeater through the relation's child view. Each cancel
' button stores its payment ID in its ToolTip, and lbCancel_Click reads it back, cancels and saves
' the payment, and reloads the page. Option Compare Text makes the "PENDING" and "AMENDED" status
' and type checks case-insensitive.
Option Compare Text
Imports System.Web.UI.WebControls
Imports FENRIZALib.Conversion
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZA.Excise.Remoting

Partial Public Class PendingPaymentListMobile
    Inherits ExciseWebControl
    ''' <summary>
    ''' Supplied by the hosting page; Page_Load dereferences it without a null check, so it must be
    ''' assigned before Load.
    ''' </summary>
    Private _PendingPayments As cPendingPayments

    Public Property PendingPayments() As cPendingPayments
        Get
            Return _PendingPayments
        End Get
        Set(value As cPendingPayments)
            _PendingPayments = value
        End Set
    End Property

    ''' <summary>
    ''' Incremented once for each data item row in ItemDataBound, before the check that may hide
    ''' AMENDED rows.
    ''' </summary>
    Private _VisiblePaymentCount As Integer = 0
    Private _DisplayDataset As New DataSet   'hold our combined objects for easy repeater access

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'sort our data according to scheduled date and create date
        _PendingPayments.Sort("ScheduledDate DESC, CreateDate DESC")

        'create our tables/relations based on the pending payment collection
        _DisplayDataset.Tables.Add(_PendingPayments.GetDataTable)
        ' The table names used below ("tblPendingPayment", "tblPendingAllocation") must match the
        ' names GetDataTable gives its tables.
        _DisplayDataset.Tables.Add(_PendingPayments.PendingAllocations.GetDataTable)
        ' Adding the relation this way also creates a unique constraint on the parent column and a
        ' foreign key on the child column, so an allocation with no matching payment makes this
        ' call throw.
        _DisplayDataset.Relations.Add("PaymentToAlloc", _DisplayDataset.Tables("tblPendingPayment").Columns("PendingPaymentID"), _DisplayDataset.Tables("tblPendingAllocation").Columns("PendingPaymentID"))

        If Not IsPostBack Then
        End If
        ' The repeater is rebound on every request, postbacks included, so the cancel buttons and
        ' their Click handlers exist again before postback events are raised. The DefaultView has
        ' no sort of its own, so rows appear in the order the table was built.
        rptPayment.DataSource = _DisplayDataset.Tables("tblPendingPayment").DefaultView
        rptPayment.DataBind()
        ' The label's markup text is used unless the "f" query key is present, which switches to
        ' the failed-payments wording.
        lblNoPayments.Visible = _PendingPayments.Count = 0
        If lblNoPayments.Visible Then   'set no payments message
            If Request.QueryString("f") IsNot Nothing Then
                lblNoPayments.Text = "There are no failed scheduled payments."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills one payment row, mixing data from the bound row with the richer collection object
    ''' looked up by its ID.
    ''' </summary>
    Private Sub rptPayment_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rptPayment.ItemDataBound
        ' Header, footer and separator items have no data row and are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim _drv As DataRowView = DirectCast(e.Item.DataItem, DataRowView)

            Try
                Dim _PendingPayment As cPendingPayment = _PendingPayments(_drv("PendingPaymentID"))
                _VisiblePaymentCount += 1
                Dim _CashierUser As cUser = Nothing
                ' An ID of zero or less means no user, so the lookup is skipped and the variable
                ' stays Nothing.
                If _PendingPayment.CashierID > 0 Then _CashierUser = Globals.Users(_PendingPayment.CashierID)
                Dim _CreateUser As cUser = Nothing
                If _PendingPayment.CreateByUserID > 0 Then _CreateUser = Globals.Users(_PendingPayment.CreateByUserID)

                Dim lblDate As Label = DirectCast(e.Item.FindControl("lblScheduledDate"), Label)
                lblDate.Text = _PendingPayment.ScheduledDate.ToShortDateString
                lblDate.ToolTip = "Created: " & _PendingPayment.CreateDate.ToString & ControlChars.NewLine & _
                   "Postmark/AsOf date: " & _PendingPayment.AsOfDate.ToString
                ' The creator line is added only when the cashier is also known.
                If IsEmployee() Then
                    If Not _CashierUser Is Nothing Then
                        lblDate.ToolTip += ControlChars.NewLine & "Cashiered by: " & _CashierUser.UserName & " (" & _CashierUser.UserCode & ")"
                        If Not _CreateUser Is Nothing Then
                            lblDate.ToolTip += ControlChars.NewLine & "Created by: " & _CreateUser.UserName & " (" & _CreateUser.UserCode & ")"
                        End If
                    End If
                End If
                Dim lblStatus As Label = DirectCast(e.Item.FindControl("lblStatus"), Label)
                lblStatus.Text = _PendingPayment.Status

                Dim b As LinkButton = DirectCast(e.Item.FindControl("lbCancel"), LinkButton)
                ' Cancel is offered only for PENDING payments; the ID in ToolTip is what
                ' lbCancel_Click parses.
                b.Visible = (_PendingPayment.Status = "PENDING")
                b.ToolTip = _PendingPayment.ID.ToString
                If b.Visible Then
                    AddConfirmToControl(b, "Are you sure you want to cancel this scheduled payment?")
                    AddHandler b.Click, AddressOf lbCancel_Click
                End If

                Dim lbl As Label = DirectCast(e.Item.FindControl("lblBankAccount"), Label)
                ' When the payment has no account info the label keeps its markup text.
                If Not _PendingPayment.GetAccountInfoClass Is Nothing Then
                    lbl.Text = System.Web.HttpUtility.HtmlEncode(_PendingPayment.PaymentType + ":" + _PendingPayment.GetAccountInfoClass.AccountNumberSummary)
                End If

                lbl = DirectCast(e.Item.FindControl("lblAddedDate"), Label)
                lbl.Text = _PendingPayment.CreateDate.ToString

                'get our allocations and map them into our repeater
                lbl = DirectCast(e.Item.FindControl("lblPaymentAmount"), Label)
                Dim rptAlloc As New Repeater
                rptAlloc = DirectCast(e.Item.FindControl("rptPaymentAllocs"), Repeater)
                If Not rptAlloc Is Nothing Then
                    ' The child view holds only the allocation rows whose PendingPaymentID equals
                    ' this payment's.
                    rptAlloc.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("PaymentToAlloc")
                    rptAlloc.DataBind()

                    For Each aItem As RepeaterItem In rptAlloc.Items
                        If aItem.ItemType = ListItemType.Item Or aItem.ItemType = ListItemType.AlternatingItem Then
                            lbl = DirectCast(aItem.FindControl("lblPendingAllocationID"), Label)

                            ' The ID comes back from the template's rendered label; non-numeric
                            ' text makes CInt throw, and the Catch below wraps that error.
                            Dim PendingAllocationID As Integer = CInt(lbl.Text)
                            Dim PendingAlloc As cPendingAllocation = _PendingPayments.PendingAllocations(PendingAllocationID) 'load our pending allocation from our collection
                            Dim closingAccount As cAccount = DataLayer.CF.NewcAccount()
                            closingAccount.LoadFromReturnID(PendingAlloc.ReturnID)
                            ' An ID of zero means no account was found for the return, and this
                            ' allocation row's fields are left unfilled.
                            If (closingAccount.ID > 0) Then 'make sure we found the account
                                Dim allocReturn As cReturn = closingAccount.Returns(PendingAlloc.ReturnID)
                                Dim sysDateFormat As New System.Globalization.DateTimeFormatInfo

                                Dim hlPeriod As HyperLink = DirectCast(aItem.FindControl("hlPeriod"), HyperLink)
                                'use English period description function
                                hlPeriod.Text = allocReturn.PeriodInEnglish(False)
                                hlPeriod.NavigateUrl = "../" & allocReturn.PeriodHyperlinkURL()

                                lbl = DirectCast(aItem.FindControl("lblAccount"), Label)
                                ' The account ID is numeric and the name is HTML-encoded before it
                                ' is placed inside the anchor markup.
                                lbl.Text = "<a href=""AccountSummary.aspx?accountid=" & closingAccount.ID & """ target=""_blank"">" & closingAccount.ID & " - " & System.Web.HttpUtility.HtmlEncode(closingAccount.Name) & "</a>"
                                lbl.ToolTip = closingAccount.Name 'set our account name as our tooltip

                                lbl = DirectCast(aItem.FindControl("lblPaymentApplied"), Label)
                                If Not lbl Is Nothing Then  'section added 9/2/08 to set label to pending rather than transferred amount
                                    lbl.Text = PendingAlloc.Amount.ToString("$0.00") 'set our applied amount from our pending allocation
                                End If
                                ' Negative amounts show in red; for example, -25 formats as
                                ' "-$25.00".
                                If PendingAlloc.Amount < 0 Then
                                    lbl.ForeColor = System.Drawing.Color.Red
                                End If
                            End If
                        End If
                    Next

                    'make sure we hide the amended indicator if we are not in support mode
                    If _PendingPayment.PaymentType = "AMENDED" Then
                        ' AMENDED payments are hidden outside support mode, although they were
                        ' already counted above.
                        If Not InSupportMode Then
                            e.Item.Visible = False   'hide the row 
                        End If
                    End If

                End If

            Catch ex As Exception
                ' The payment ID is added to the message and the original exception is kept as the
                ' inner exception.
                Throw New ApplicationException("Error Displaying Pending Payment ID# " & _drv("PendingPaymentID").ToString & " - " & ex.Message, ex)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Wired per button in ItemDataBound, not through a Handles clause.
    ''' </summary>
    Protected Sub lbCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As LinkButton = CType(sender, LinkButton)

        ' A missing or non-numeric ToolTip is expected to give zero or less here, so nothing is
        ' changed.
        Dim PendingPaymentID = CIntFromObj(btn.ToolTip)
        If PendingPaymentID > 0 Then
            If Not _PendingPayments(PendingPaymentID) Is Nothing Then
                ' The status is checked again so that a payment already changed since the page
                ' rendered is not overwritten.
                If _PendingPayments(PendingPaymentID).Status = "PENDING" Then
                    _PendingPayments(PendingPaymentID).Status = "CANCELLED"
                    _PendingPayments(PendingPaymentID).Save()
                End If
            End If
        End If
        ' Redirecting to the same URL reloads the list with the new status and stops a browser
        ' refresh from reposting the cancel.
        Response.Redirect(Request.RawUrl)
    End Sub

End Class
