' Shows a list of scheduled (pending) payments, each with a nested list of the return allocations
' it pays. Page_Load puts the payments and their allocations into one DataSet and links them by
' PendingPaymentID. It then binds the outer repeater. For each bound payment row,
' rptPayment_ItemDataBound fills the row's labels and binds the inner repeater to that payment's
' child rows. lbCancel_Click reads the payment ID stored in the cancel link's tooltip, cancels the
' payment and reloads the page.
Option Compare Text

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZALib.Conversion

Partial Public Class PendingPaymentList
    Inherits ExciseWebControl

    ''' <summary>
    ''' Must be assigned before Load runs, because Page_Load and the handlers read it through its
    ''' backing field _PendingPayments.
    ''' </summary>
    Public Property PendingPayments() As cPendingPayments

    ''' <summary>
    ''' Incremented once for each payment row bound, including AMENDED rows that are hidden
    ''' afterwards.
    ''' </summary>
    Private _VisiblePaymentCount As Integer = 0 'The number of payments that have been made against the currently selected return
    ''' <summary>
    ''' Holds the payment and allocation tables plus the PaymentToAlloc relation that the inner
    ''' repeater's child views depend on.
    ''' </summary>
    Private _DisplayDataset As New DataSet

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Newest scheduled date first, and for equal scheduled dates the newest created first; the
        ' repeater shows rows in this order.
        _PendingPayments.Sort("ScheduledDate DESC, CreateDate DESC")
        _DisplayDataset.Tables.Add(_PendingPayments.GetDataTable)
        _DisplayDataset.Tables.Add(_PendingPayments.PendingAllocations.GetDataTable)
        ' Both tables must be added before this line, because the relation looks them up by name;
        ' CreateChildView("PaymentToAlloc") in ItemDataBound fails without it.
        _DisplayDataset.Relations.Add("PaymentToAlloc", _DisplayDataset.Tables("tblPendingPayment").Columns("PendingPaymentID"), _DisplayDataset.Tables("tblPendingAllocation").Columns("PendingPaymentID"))

        rptPayment.DataSource = _DisplayDataset.Tables("tblPendingPayment").DefaultView
        rptPayment.DataBind()
        lblNoPayments.Visible = (_PendingPayments.Count() = 0)
        If lblNoPayments.Visible Then
            ' The presence of an "f" query parameter alone switches the empty message to the
            ' failed-payment wording; its value is not read.
            If (Request.QueryString("f") IsNot Nothing) Then
                lblNoPayments.Text = "There are no failed scheduled payments."
            End If
        End If
    End Sub

    Private Sub rptPayment_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptPayment.ItemDataBound

        ' Header, footer and separator items carry no data row and are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drv As DataRowView = CType(e.Item.DataItem, DataRowView)

            Try
                ' The row only supplies the ID; all displayed values come from the matching
                ' payment object in the collection.
                Dim ePendingPayment As cPendingPayment = _PendingPayments.Item(CInt(drv("PendingPaymentID")))
                _VisiblePaymentCount += 1

                Dim eCashier As cUser = Nothing
                ' IDs of 0 or less mean no user, so no lookup is made and the tooltip lines for
                ' that user are omitted.
                If ePendingPayment.CashierID > 0 Then
                    eCashier = Globals.Users.Item(ePendingPayment.CashierID)
                End If
                Dim eCreateBy As cUser = Nothing
                If ePendingPayment.CreateByUserID > 0 Then
                    eCreateBy = Globals.Users.Item(ePendingPayment.CreateByUserID)
                End If


                Dim lblScheduledDate As Label = CType(e.Item.FindControl("lblScheduledDate"), Label)
                lblScheduledDate.Text = ePendingPayment.ScheduledDate.ToShortDateString
                lblScheduledDate.ToolTip = "Created: " & ePendingPayment.CreateDate.ToString & vbCrLf &
                    "Postmark/AsOf date: " & ePendingPayment.AsOfDate.ToString
                If IsEmployee() AndAlso eCashier IsNot Nothing Then
                    lblScheduledDate.ToolTip &= vbCrLf & "Cashiered by: " & eCashier.UserName & _
                        " (" & eCashier.UserCode & ")"
                    ' Nested inside the cashier check, so the creator line appears only when a
                    ' cashier is also known.
                    If eCreateBy IsNot Nothing Then
                        lblScheduledDate.ToolTip &= vbCrLf & "Created by: " & eCreateBy.UserName & _
                            " (" & eCreateBy.UserCode & ")"
                    End If

                End If


                Dim lblStatus As Label = CType(e.Item.FindControl("lblStatus"), Label)
                lblStatus.Text = ePendingPayment.Status

                'Add confirm dialog and click event to cancel button
                Dim lbCancel As LinkButton = CType(e.Item.FindControl("lbCancel"), LinkButton)
                lbCancel.Visible = (ePendingPayment.Status = "PENDING")
                ' The tooltip doubles as storage for the payment ID that lbCancel_Click parses
                ' back.
                lbCancel.ToolTip = ePendingPayment.ID.ToString
                If lbCancel.Visible Then
                    WebUtils.AddConfirmToControl(lbCancel, "Are you sure you want to cancel this scheduled payment?")
                    ' The handler is attached during data binding, so it exists only for rows
                    ' bound on the current request.
                    AddHandler lbCancel.Click, AddressOf lbCancel_Click
                End If

                Dim lblBankAccount As Label = CType(e.Item.FindControl("lblBankAccount"), Label)
                If ePendingPayment.GetAccountInfoClass() IsNot Nothing Then
                    ' Produces text such as type ":" followed by the account number summary; left
                    ' blank when there is no account info.
                    lblBankAccount.Text = ePendingPayment.PaymentType & ":" & ePendingPayment.GetAccountInfoClass.AccountNumberSummary
                End If

                Dim lblAddedDate As Label = CType(e.Item.FindControl("lblAddedDate"), Label)
                lblAddedDate.Text = ePendingPayment.CreateDate.ToString

                Dim lblPaymentAmount As Label = CType(e.Item.FindControl("lblPaymentAmount"), Label)

                'Get the child items
                Dim rptAllocs As New Repeater
                rptAllocs = CType(e.Item.FindControl("rptPaymentAllocs"), Repeater)
                If rptAllocs IsNot Nothing Then
                    rptAllocs.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("PaymentToAlloc")
                    rptAllocs.DataBind()
                    For Each ai As RepeaterItem In rptAllocs.Items
                        If (ai.ItemType = ListItemType.Item Or ai.ItemType = ListItemType.AlternatingItem) Then
                            ' The variable declared for the payment amount is reused here to read
                            ' the allocation ID from the child row's label.
                            lblPaymentAmount = CType(ai.FindControl("lblPendingAllocationID"), Label)
                            Dim lPendingAllocationID As Integer = CInt(lblPaymentAmount.Text)
                            Dim eDataLayer As ExciseDataLayer = DataLayer
                            Dim pendingAllocation As cPendingAllocation = _PendingPayments.PendingAllocations.Item(lPendingAllocationID)
                            Dim eAccount As cAccount = eDataLayer.CF.NewcAccount
                            Dim returnItem As cReturn
                            eAccount.LoadFromReturnID(pendingAllocation.ReturnID)
                            ' Allocations whose return does not resolve to an account (ID 0 or
                            ' less) are skipped, leaving that child row's controls unfilled.
                            If eAccount.ID <= 0 Then
                                Continue For
                            Else
                                returnItem = eAccount.Returns.Item(pendingAllocation.ReturnID)
                            End If


                            Dim hlPeriod As HyperLink = CType(ai.FindControl("hlPeriod"), HyperLink)
                            hlPeriod.Text = returnItem.PeriodInEnglish(False)
                            ' The "../" prefix makes the period URL relative to the parent folder.
                            hlPeriod.NavigateUrl = "../" & returnItem.PeriodHyperlinkURL()

                            'Link to ACCOUNT
                            Dim lblAccount As Label = CType(ai.FindControl("lblAccount"), Label)
                            ' The account name is HTML-encoded before being placed inside the link
                            ' markup; the ID is numeric and inserted as-is.
                            lblAccount.Text = "<a href=""AccountSummary.aspx?accountid=" & eAccount.ID & """ target=""_blank"">" & eAccount.ID & " - " & System.Web.HttpUtility.HtmlEncode(eAccount.Name) & "</a>"
                            lblAccount.ToolTip = eAccount.Name

                            'Get the Label for the payment allocation
                            Dim lblPaymentApplied As Label = CType(ai.FindControl("lblPaymentApplied"), Label)
                            If lblPaymentApplied IsNot Nothing Then
                                ' Format "$0.00" writes 12.5 as $12.50 and -3 as -$3.00.
                                lblPaymentApplied.Text = pendingAllocation.Amount.ToString("$0.00")
                            End If

                            'color Negative payments by account
                            If (pendingAllocation.Amount < 0) Then
                                lblPaymentApplied.ForeColor = Drawing.Color.Red
                            End If

                        End If
                    Next

                    ' Checked only when the inner repeater exists, after the child rows are bound.
                    If ePendingPayment.PaymentType = "AMENDED" AndAlso Not InSupportMode Then
                        'Do not show the amended payments for customers
                        e.Item.Visible = False
                    End If

                End If
            Catch ex As Exception
                ' Any failure while building the row is rethrown with the payment ID prefixed,
                ' with the original kept as the inner exception.
                Throw New ApplicationException("Error Displaying Pending Payment ID# " & drv("PendingPaymentID").ToString() & " - " & ex.Message, ex)
            End Try

        End If

    End Sub

    Protected Sub lbCancel_Click(sender As Object, e As EventArgs)
        Dim lb As LinkButton = CType(sender, LinkButton)
        Dim id As Integer = CIntFromObj(lb.ToolTip)

        ' Rechecks that the ID is positive, that the payment exists and that its status is still
        ' PENDING, so a stale or altered tooltip changes nothing.
        If id > 0 AndAlso _PendingPayments(id) IsNot Nothing Then
            If _PendingPayments(id).Status = "PENDING" Then
                _PendingPayments(id).Status = "CANCELLED"
                _PendingPayments(id).Save()
            End If
        End If

        ' Always redirects to the same URL, even when nothing changed, so the list is rebuilt from
        ' saved data.
        Response.Redirect(Request.RawUrl)
    End Sub

End Class
