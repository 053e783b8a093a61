' Renders the payments recorded against one return as a responsive grid. Each row shows how a
' payment was split across interest, penalty, tax and fees, and the footer shows column totals.
' The host sets ReturnClass before Load. Page_Load then picks which payments the user may see and
' binds them. ItemDataBound fills each cell from the payment's allocation records for this return
' and adds to the running sums in the private fields; the footer row reads those sums. Option
' Compare Text makes the string equality tests below, such as the AMENDED check, ignore case.
Option Compare Text
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.Helper

Partial Class GridPaymentsForReturnMobile
    Inherits ExciseWebControl
    ''' <summary>
    ''' Set by the host through ReturnClass. While it is Nothing, Page_Load binds nothing and the
    ''' grid stays empty.
    ''' </summary>
    Private _ReturnClass As cReturn = Nothing
    ''' <summary>
    ''' Running totals of the rows that are not reversed. They start at zero for each control
    ''' instance and only ever grow during ItemDataBound; the footer prints them once the item rows
    ''' are bound. _SumFooter holds the amount paid.
    ''' </summary>
    Private _SumFooter As Decimal = 0
    Private _SumInterest As Decimal = 0
    Private _SumPrincipal As Decimal = 0
    Private _SumPenalty As Decimal = 0
    Private _SumFee1 As Decimal = 0
    Private _SumFee2 As Decimal = 0
    Private _SumOwed As Decimal = 0
    ''' <summary>
    ''' Cell positions within each grid row. Every handler below indexes e.Item.Cells with these
    ''' values, so they must follow the order of the grid's columns.
    ''' </summary>
    Protected Enum GFRColumns
        ReceiptNumber = 0
        DateColumn = 1
        Owed = 2
        Paid = 3
        Interest = 4
        Penalty = 5
        Tax = 6
        Fees = 7
        Balance = 8
        Type = 9
        PriorCredit = 10
        RefNum = 11
        View = 12
    End Enum




    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

    End Sub
    Public Property ReturnClass As cReturn
        Get
            Return _ReturnClass
        End Get
        Set(value As cReturn)
            _ReturnClass = value
        End Set
    End Property

    ''' <summary>
    ''' Without a return there is nothing to show, so the grid is left unbound.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _ReturnClass Is Nothing Then Exit Sub


        ' Employees always see every payment. Other users see voided payments only when they hold
        ' the TaxPayerCanViewVoidsAndAmends right; otherwise the void-free list is bound.
        Dim mandatoryPermit As Boolean = True
        If Not IsEmployee() Then
            ' user exclude voids  unless they have rights.
            If Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("TaxPayerCanViewVoidsAndAmends") Then mandatoryPermit = False
        End If

        ' Sorting by PaymentID sets the row order of the full Payments list before binding.
        _ReturnClass.Payments.Sort("PaymentID")

        If Not mandatoryPermit Then
            Me.dgdPaymentAlloc.DataSource = _ReturnClass.PaymentsExcludeVoids
        Else
            Me.dgdPaymentAlloc.DataSource = _ReturnClass.Payments

        End If


        ' DataBind raises ItemDataBound for each row, which fills the cells and the running sums.
        Me.dgdPaymentAlloc.DataBind()

    End Sub

    ''' <summary>
    ''' Makes the grid emit its first row as a table header section so accessible headers apply.
    ''' </summary>
    Private Sub grid_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles dgdPaymentAlloc.PreRender
        dgdPaymentAlloc.UseAccessibleHeader = True
        ' With no child controls there is no rendered table to mark.
        If dgdPaymentAlloc.Controls.Count = 0 Then Exit Sub
        ' The DataGrid's first child control is the table it renders; row 0 is the header row.
        Dim z As Web.UI.WebControls.Table = dgdPaymentAlloc.Controls(0)
        z.Rows(0).TableSection = Web.UI.WebControls.TableRowSection.TableHeader
    End Sub
    Private Sub dgdPaymentAlloc_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles dgdPaymentAlloc.ItemDataBound

        ' Only data rows are filled here. The footer branch further down runs after them, once the
        ' sums are complete.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' The ReceiptNumber cell arrives holding the payment's ID, parsed with CInt, and is
            ' rewritten below as a receipt link. Text that is not an integer makes CInt throw.
            Dim pay As cPayment = _ReturnClass.Payments.GetByID(CInt(e.Item.Cells(GFRColumns.ReceiptNumber).Text))
            Dim pallocNonReversal As cPaymentAllocation
            Dim pallocReversal As cPaymentAllocation = Nothing
            ' A payment can hold one ordinary allocation and one reversal allocation per return.
            ' Each cell shows the ordinary values, and when a reversal exists it adds the reversal
            ' values in red on a second line.
            pallocNonReversal = pay.GetNonReversalByReturnID(_ReturnClass.ID)
            pallocReversal = pay.GetReversalByReturnID(_ReturnClass.ID)
            Dim SnapR As New cSnapshotReturn(DataLayer.DataBase, DataLayer.Globals)
            ' Loads the first snapshot row whose OriginalReturnID matches this return; its
            ' TotalDue and GrossReceipts feed the Owed cell. The query depends only on the return,
            ' so every row gets the same values.
            SnapR.Load($"select top(1) * from tblSnapshotReturn with(nolock) where OriginalReturnID={_ReturnClass.ReturnID}")
            Dim c As TableCell = e.Item.Cells(GFRColumns.ReceiptNumber)
            ' data-title gives the cell its label when the responsive layout stacks cells as label
            ' and value pairs.
            c.Attributes.Add("data-title", "Rcpt #")
            If c.Text IsNot Nothing Then
                c.Text = "<a class='btn btn-secondary' href=""receipt.aspx?id=" & pay.ID & """>" & pay.ReceiptNumber & "</a>"
            End If
            c = e.Item.Cells(GFRColumns.DateColumn)
            c.Attributes.Add("data-title", "Date")
            If c.Text IsNot Nothing Then
                c.Text = pay.CashierDate.ToShortDateString
                Dim strCashier As String = String.Empty
                If IsEmployee() Then
                    ' A CashierID of 0 is shown as Admin. Otherwise the cashier's user code is
                    ' looked up, and employees see it.
                    If pay.CashierID <> 0 Then
                        Dim cash As cUser = pay.GlobalClass.Users.GetByID(pay.CashierID)
                        strCashier = "Cashier Code: " & cash.UserCode
                    Else
                        strCashier = "Cashier Code: Admin"
                    End If
                Else
                    ' Non-employees see only the raw cashier number.
                    strCashier = "Cashier ID: " & pay.CashierID
                End If
                c.ToolTip = "Receipted:" & pay.CreateDate.ToString & vbNewLine & "Posted Date:" & pay.PostedDate.ToShortDateString & vbNewLine & "Cashier Date: " & pay.CashierDate.ToShortDateString & vbNewLine & strCashier.Trim
                ' For a reversed payment the reversal's accounting date is added in red, and the
                ' tooltip gains the reversal date and when the reversal record was created.
                If pallocReversal IsNot Nothing Then
                    c.Text &= "<br><font color=""red"">" & pallocReversal.AccountingDate.ToShortDateString & "</font>"
                    c.ToolTip &= vbNewLine & "Reversed: " & pay.ReversalDate.ToShortDateString & vbNewLine & "Reversed at: " & pallocReversal.CreateDate
                End If

            End If
            c = e.Item.Cells(GFRColumns.Owed)
            c.Attributes.Add("data-title", "Owed")
            ' Without an ordinary allocation this cell shows a warning, and every later cell in
            ' the Else branch is left as bound.
            If pallocNonReversal Is Nothing Then
                c.Text = "Missing Allocation Record!"
            Else
                If c.Text IsNot Nothing Then
                    ' The cell text comes from the snapshot's TotalDue, while the tooltip lists
                    ' what the allocation says was owed.
                    c.Text = SnapR.TotalDue.ToString("c")
                    c.ToolTip = "Gross: " & SnapR.GrossReceipts.ToString("c") & vbNewLine
                    c.ToolTip &= "Interest Owed: " & pallocNonReversal.InterestOwed.ToString("c") & vbNewLine & "Penalty Owed: " & pallocNonReversal.PenaltyOwed.ToString("$0.00") & vbNewLine & "Tax Owed: " & pallocNonReversal.PrincipalOwed.ToString("$0.00")
                    If _ReturnClass.HasFee1 Then
                        c.ToolTip &= vbNewLine & pallocNonReversal.Fee1Description & " Owed:" & pallocNonReversal.Fee1Owed.ToString("c")
                    End If
                    If _ReturnClass.HasFee2 Then
                        c.ToolTip &= vbNewLine & pallocNonReversal.Fee2Description & " Owed:" & pallocNonReversal.Fee2Owed.ToString("c")
                    End If

                    ' Reversed rows show a dash under the amount and are left out of _SumOwed.
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br>-"
                    Else
                        _SumOwed += pallocNonReversal.TotalOwed
                    End If
                End If
                c = e.Item.Cells(GFRColumns.Paid)
                c.Attributes.Add("data-title", "Paid")

                If c.Text IsNot Nothing Then
                    Dim amtPaid As Decimal = 0
                    ' The cell shows PaymentApplied. The tooltip also gives the over/short and the
                    ' adjusted TotalApplied.
                    amtPaid = pallocNonReversal.PaymentApplied
                    c.Text = amtPaid.ToString("c")
                    c.ToolTip = "Amount Paid: " & pallocNonReversal.PaymentApplied.ToString("c") & vbNewLine & "Over/Short: " & pallocNonReversal.OverShort.ToString("c") & vbNewLine & "Amount Paid (Adjusted): " & pallocNonReversal.TotalApplied.ToString("c")
                    ' Reversed rows add the reversed amount in red and are left out of the Paid
                    ' total. The same pattern repeats for Interest, Penalty, Tax and Fees.
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & pallocReversal.PaymentApplied.ToString("c") & "</font>"
                    Else
                        _SumFooter += amtPaid

                    End If

                End If
                c = e.Item.Cells(GFRColumns.Interest)
                c.Attributes.Add("data-title", "Interest")

                If c.Text IsNot Nothing Then
                    c.Text = pallocNonReversal.InterestApplied.ToString("c")
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & pallocReversal.InterestApplied.ToString("c") & "</font>"
                    Else
                        _SumInterest += pallocNonReversal.InterestApplied

                    End If
                End If
                c = e.Item.Cells(GFRColumns.Penalty)
                c.Attributes.Add("data-title", "Penalty")
                If c.Text IsNot Nothing Then
                    c.Text = pallocNonReversal.PenaltyApplied.ToString("c")
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & pallocReversal.PenaltyApplied.ToString("c") & "</font>"
                    Else
                        _SumPenalty += pallocNonReversal.PenaltyApplied
                    End If

                End If
                c = e.Item.Cells(GFRColumns.Tax)
                c.Attributes.Add("data-title", "Tax")
                If c.Text IsNot Nothing Then
                    c.Text = pallocNonReversal.PrincipalApplied.ToString("c")
                    If pallocReversal IsNot Nothing Then

                        c.Text &= "<br><font color=""red"">" & pallocReversal.PrincipalApplied.ToString("c") & "</font>"
                    Else
                        _SumPrincipal += pallocNonReversal.PrincipalApplied

                    End If
                End If
                c = e.Item.Cells(GFRColumns.Fees)
                c.Attributes.Add("data-title", "Fees")
                If c.Text IsNot Nothing Then
                    ' Both fees share one column. For example, Fee1Applied 2.50 and Fee2Applied
                    ' 1.00 show as $3.50; each fee is still summed separately.
                    c.Text = (pallocNonReversal.Fee1Applied + pallocNonReversal.Fee2Applied).ToString("$0.00")
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & (pallocReversal.Fee1Applied + pallocReversal.Fee2Applied).ToString("c") & "</font>"

                    Else
                        _SumFee1 += pallocNonReversal.Fee1Applied
                        _SumFee2 += pallocNonReversal.Fee2Applied

                    End If
                    ' The tooltip names each fee the return has. Fee2 is joined with a newline
                    ' only when Fee1 already wrote text. With neither fee, the tooltip gets a
                    ' fixed message instead.
                    If _ReturnClass.HasFee1 Then c.ToolTip = _ReturnClass.Fee1Description & ": " & pallocNonReversal.Fee1Applied.ToString("c")
                    If _ReturnClass.HasFee2 Then
                        If c.ToolTip.Length > 0 Then c.ToolTip &= vbNewLine
                        c.ToolTip &= _ReturnClass.Fee2Description & ": " & pallocNonReversal.Fee2Applied.ToString("c")

                    End If
                    If (Not _ReturnClass.HasFee1 AndAlso Not _ReturnClass.HasFee2) Then
                        c.ToolTip = "No Special Fees for this return."
                    End If

                End If

                c = e.Item.Cells(GFRColumns.Balance)
                c.Attributes.Add("data-title", "Balance")
                If c.Text IsNot Nothing Then

                    ' The balance is the sum of the five component balances after this payment.
                    ' For example, interest 1.00, penalty 2.00, tax 10.00 and no fees give $13.00.
                    Dim bal As Decimal = pallocNonReversal.InterestBalance + pallocNonReversal.PenaltyBalance + pallocNonReversal.PrincipalBalance + pallocNonReversal.Fee1Balance + pallocNonReversal.Fee2Balance
                    c.Text = bal.ToString("c")
                    c.ToolTip = "Interest Balance: " & pallocNonReversal.InterestBalance.ToString("$0.00") & vbNewLine & "Penalty Balance: " & pallocNonReversal.PenaltyBalance.ToString("c") & vbNewLine & "Tax Balance: " & pallocNonReversal.PrincipalBalance.ToString("c")

                    ' Over/short is added to the tooltip only when it is negative.
                    If pallocNonReversal.OverShort < 0 Then

                        c.ToolTip &= vbNewLine & "Over/Short: " & pallocNonReversal.OverShort.ToString("$0.00")

                    End If
                    If _ReturnClass.HasFee1 Then
                        c.ToolTip &= vbNewLine & pallocNonReversal.Fee1Description & " Balance:" & pallocNonReversal.Fee1Balance.ToString("c")

                    End If
                    If _ReturnClass.HasFee2 Then
                        c.ToolTip &= vbNewLine & pallocNonReversal.Fee2Description & " Balance:" & pallocNonReversal.Fee2Balance.ToString("c")

                    End If
                    ' Reversed rows get a dash under the balance; balances never add to a footer
                    ' total.
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br>-"

                    End If
                End If
                c = e.Item.Cells(GFRColumns.Type)
                c.Attributes.Add("data-title", "Type")

                ' Shows the payment type, plus the payment status in red when reversed.
                If c IsNot Nothing Then
                    c.Text = pay.PaymentTypeDescription
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & pay.Status & "</font>"

                    End If
                    ' Amended payments are rebuilt as a blue underlined label. For employees, a
                    ' click calls ShowAmended with the return ID and sequence number.
                    If pay.PaymentType = "AMENDED" Then
                        Dim lb As New Web.UI.WebControls.Label

                        If IsEmployee() Then
                            lb.Attributes.Add("OnClick", "ShowAmended(" & pallocNonReversal.ReturnID & "," & pallocNonReversal.SequenceNumber & ");")
                        End If
                        ' Shortens the type text. "Amendment" does not contain "Amended", so the
                        ' second replace still works after the first.
                        c.Text = c.Text.Replace("Amended", "Amd")
                        c.Text = c.Text.Replace("Amendment", "Amd")
                        ' Net amendment is the sum of the amended components minus the collection
                        ' allowance. For example, principal 100, penalty 10, interest 5 and
                        ' allowance 2 gives 113.
                        Dim amdTot As Decimal = pallocNonReversal.PenaltyAmended + pallocNonReversal.InterestAmended + pallocNonReversal.Fee1Amended + pallocNonReversal.Fee2Amended + pallocNonReversal.PrincipalAmended - pallocNonReversal.CollectionAllowanceAmended

                        ' When the comment marks a downward amendment, the text becomes "Amd Dwn"
                        ' and the total is rebuilt from the same components and allowance, so the
                        ' amount keeps its sign.
                        If pallocNonReversal.Comment.Contains("Amend GrossTax Down:") Or pallocNonReversal.Comment.Contains("Amend Penalty Down:") Then
                            c.Text = "Amd Dwn"
                            amdTot = pallocNonReversal.PrincipalAmended
                            amdTot += pallocNonReversal.PenaltyAmended
                            amdTot += pallocNonReversal.Fee1Amended
                            amdTot += pallocNonReversal.Fee2Amended
                            amdTot -= pallocNonReversal.CollectionAllowanceAmended
                            amdTot += pallocNonReversal.InterestAmended
                        End If
                        c.Text &= " "

                        ' A zero net total adds no number and no breakdown tooltip. A positive
                        ' total gets an explicit "+"; for example 113 becomes "+113.00". A
                        ' negative total keeps its minus sign from formatting.
                        If amdTot <> 0 Then
                            If amdTot > 0 Then
                                c.Text &= "+"
                            End If
                            c.Text &= amdTot.ToString("0.00")
                            Dim buf As New Text.StringBuilder

                            ' The tooltip lists only the components that changed. A blank fee
                            ' description falls back to "Fee 1" or "Fee 2".
                            If pallocNonReversal.PrincipalAmended <> 0 Then buf.AppendLine("Principal Tax Amended: " & pallocNonReversal.PrincipalAmended.ToString("$0.00"))
                            If pallocNonReversal.PenaltyAmended <> 0 Then buf.AppendLine("Penalty Amended: " & pallocNonReversal.PenaltyAmended.ToString("$0.00"))
                            If pallocNonReversal.InterestAmended <> 0 Then buf.AppendLine("Interest Amended: " & pallocNonReversal.InterestAmended.ToString("$0.00"))
                            If pallocNonReversal.CollectionAllowanceAmended <> 0 Then buf.AppendLine("Allowance: " & pallocNonReversal.CollectionAllowanceAmended.ToString("$0.00"))
                            If pallocNonReversal.Fee1Amended <> 0 Then buf.AppendLine((If(pallocNonReversal.Fee1Description.Trim = "", "Fee 1", pallocNonReversal.Fee1Description)) & " Amended: " & pallocNonReversal.Fee1Amended.ToString("$0.00"))
                            If pallocNonReversal.Fee2Amended <> 0 Then buf.AppendLine((If(pallocNonReversal.Fee2Description.Trim = "", "Fee 2", pallocNonReversal.Fee2Description)) & " Amended: " & pallocNonReversal.Fee2Amended.ToString("$0.00"))
                            c.ToolTip = buf.ToString

                        End If
                        ' The label takes over the cell text. The cell's own text is cleared so
                        ' the value is not shown twice next to the added control.
                        lb.Text = c.Text
                        c.Text = ""
                        lb.ForeColor = Drawing.Color.Blue
                        lb.Font.Underline = True
                        lb.Style.Add("cursor", "hand")
                        c.Controls.Add(lb)

                    End If

                End If

                c = e.Item.Cells(GFRColumns.PriorCredit)
                c.Attributes.Add("data-title", "Credit")
                If c.Text IsNot Nothing Then
                    ' PriorCredit shows the account credit this action used or created; a reversed
                    ' row shows the reversal's figure in red below it.
                    c.Text = pallocNonReversal.PriorCredit.ToString("c")
                    c.ToolTip = "This indicates how much account credit was used or created by this particular action."
                    If pallocReversal IsNot Nothing Then
                        c.Text &= "<br><font color=""red"">" & pallocReversal.PriorCredit.ToString("c") & "</font>"
                    End If
                End If
                c = e.Item.Cells(GFRColumns.View)
                c.Attributes.Add("data-title", "View")
                If c IsNot Nothing Then
                    ' A positive snapshot ID links to the return history page, anchored at that
                    ' snapshot with the id "aid" followed by the ID; otherwise the cell shows N/A.
                    If pallocNonReversal.SnapshotReturnID > 0 Then
                        Dim hl As New Web.UI.WebControls.HyperLink
                        hl.NavigateUrl = "~/ReturnHistory.aspx?id=" & pallocNonReversal.ReturnID & "#aid" & pallocNonReversal.SnapshotReturnID
                        hl.Text = "view"
                        hl.CssClass = "btn btn-secondary"
                        c.Controls.Add(hl)
                    Else
                        c.Text = "N/A"
                    End If


                End If
            End If
        End If

        ' Runs for every row type, including header and footer, so the Ref # label is always set.
        e.Item.Cells(GFRColumns.RefNum).Attributes.Add("data-title", "Ref #")


        ' The footer is bound after all item rows, so the sums hold every row that is not
        ' reversed. Cells use a fixed "$0.00" format, unlike the culture-based "c" used in the
        ' rows.
        If (e.Item.ItemType = ListItemType.Footer) Then
            e.Item.Cells(GFRColumns.Paid).Text = _SumFooter.ToString("$0.00")
            e.Item.Cells(GFRColumns.Interest).Text = _SumInterest.ToString("$0.00")
            e.Item.Cells(GFRColumns.Penalty).Text = _SumPenalty.ToString("$0.00")
            e.Item.Cells(GFRColumns.Tax).Text = _SumPrincipal.ToString("$0.00")
            e.Item.Cells(GFRColumns.Fees).Text = ((_SumFee1) + (_SumFee2)).ToString("$0.00")
            ' Asks the return to recalculate its balance once the totals have been written.
            _ReturnClass.RecalcBalance(True)
        End If

        If e.Item.ItemType = ListItemType.Footer Then
            ' When the return has valid payments, the footer is set for the stacked layout. Cells
            ' with no total are hidden through the no-more-tables-hidden class, and the total
            ' cells are relabelled and get the same sums again.
            If ReturnClass.HasValidPayments Then

                e.Item.Cells(GFRColumns.ReceiptNumber).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.DateColumn).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.Owed).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.Paid).Attributes.Add("data-title", "Total Paid")
                e.Item.Cells(GFRColumns.Interest).Attributes.Add("data-title", "Total Interest")
                e.Item.Cells(GFRColumns.Penalty).Attributes.Add("data-title", "Total Penalty")
                e.Item.Cells(GFRColumns.Tax).Attributes.Add("data-title", "Total Tax")
                e.Item.Cells(GFRColumns.Fees).Attributes.Add("data-title", "Total Fees")
                e.Item.Cells(GFRColumns.Balance).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.Type).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.PriorCredit).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.RefNum).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.View).CssClass = "no-more-tables-hidden"
                e.Item.Cells(GFRColumns.Paid).Text = _SumFooter.ToString("$0.00")
                e.Item.Cells(GFRColumns.Interest).Text = _SumInterest.ToString("$0.00")
                e.Item.Cells(GFRColumns.Penalty).Text = _SumPenalty.ToString("$0.00")
                e.Item.Cells(GFRColumns.Tax).Text = _SumPrincipal.ToString("$0.00")
                e.Item.Cells(GFRColumns.Fees).Text = ((_SumFee1) + (_SumFee2)).ToString("$0.00")
            End If

        End If

    End Sub

End Class
