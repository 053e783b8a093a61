' Lets an employee view and hand-edit one tax return, its payment allocation rows and the owning
' account, and delete that account when it has no applied payment. Every request runs LoadPage,
' whose GetUrlReturnId call redirects away when the returnid is missing or zero or the user is not
' an employee, so the click handlers only run for a valid request. On first load the return,
' allocation dropdown, first allocation and account fields are filled. Each save handler re-reads
' its record, overwrites fields from the text boxes and saves. Option Compare Text makes the
' string "=" tests here ignore case.
Option Compare Text
Imports System.Web.UI
Imports FENRIZA.Excise.Remoting

Public Class ReturnVALBEVOEdit
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' True only while LoadPage runs, so the change handler that
    ''' SelectPaymentAllocationIdLoadDropdown calls does nothing then; LoadPage loads the first
    ''' allocation itself.
    ''' </summary>
    Dim bLoad As Boolean


    ''' <summary>
    ''' A missing or non-numeric returnid leaves 0, for example "?returnid=abc". A zero id or a
    ''' non-employee causes a redirect with endResponse True, which ends the request, so callers
    ''' only ever get a nonzero id.
    ''' </summary>
    Private Function GetUrlReturnId() As Integer
        Dim iReturnId As Integer = 0
        If Request.QueryString("returnid") IsNot Nothing Then
            Integer.TryParse(Request.QueryString("returnid").ToString(), iReturnId)
        End If

        If iReturnId = 0 Or Not IsEmployee() Then
            Response.Redirect("~/AccountSummary.aspx", True)
        End If

        Return iReturnId
    End Function
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadPage()
    End Sub
    ''' <summary>
    ''' Page_Load runs before button click events, so the employee and id check here also guards
    ''' every postback handler on the page.
    ''' </summary>
    Private Sub LoadPage()
        bLoad = True
        Utilities.RegisterJQuery(Me)
        Dim iReturnId As Integer = GetUrlReturnId()
        If Not IsPostBack Then
            Dim decPaymentApplied As Decimal = 0
            Dim dl As ExciseDataLayer = GetDataLayer()
            ' Fills the dropdown before the return loads. Its call into the change handler is
            ' skipped because bLoad is already True.
            SelectPaymentAllocationIdLoadDropdown(iReturnId, dl)

            Dim iAccountId As Integer = LoadReturn(iReturnId, dl)
            lblAccountId.Text = iAccountId.ToString()
            Dim acc As cAccount = DataLayerHelper.GetAccount(iAccountId)
            lblAccountName.Text = acc.Name
            ' Only the lowest-id allocation is read. The applied total is kept only if its trimmed
            ' status is "ok". For example, a first row of "OK " with 125.00 applied blocks
            ' deletion, while any other status leaves 0 even if later rows are ok.
            Dim allocations As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(String.Format("select top(1) * from tblpaymentallocation (nolock) where returnid={0} order by paymentallocationid", iReturnId))
            For Each allocation As cPaymentAllocation In allocations
                If allocation.Status.ToLower.Trim = "ok" Then
                    decPaymentApplied = allocation.TotalApplied
                End If

                ' Shows the first allocation's details whatever its status. Both queries order by
                ' paymentallocationid, so this matches dropdown index 0. Exit For limits the loop
                ' to at most one pass.
                LoadPaymentAllocation(allocation.PaymentAllocationID)
                Exit For
            Next
            Dim msg As String = ""
            ' Only a positive applied amount disables deletion. Zero or negative totals fall to
            ' the branch that enables the button and adds a confirm prompt.
            If decPaymentApplied > 0 Then
                Dim money As String = decPaymentApplied.ToString("C")
                msg = String.Format("Account {0} payments of {1} applied.  This account CANNOT be deleted.", iAccountId, money)
                btnDeleteAccount.Enabled = False
                btnDeleteAccount.BackColor = Drawing.Color.Gray
            Else
                FENRIZA.[Shared].Web.WebUtils.AddConfirmToControl(btnDeleteAccount, "Are you sure you want to DELETE this account?")
                msg = String.Format("Account {0} has never received a payment and therefore can be deleted.  Delete this account?", iAccountId)
                btnDeleteAccount.Enabled = True
            End If
            btnDeleteAccount.Text = msg

            ' The credit is shown in currency format for the current culture, so saving it relies
            ' on MoneyToDecimal to parse that text back.
            Dim avc As String = acc.AvailableCredit.ToString("C")
            idModifyAvailableCredit.Text = String.Format("Modify Available Credit for account {0} of {1} WITHOUT writing to the Audit Log", iAccountId, avc)
            idtxtAvailableCredit.Text = avc

            ' Any error while building the related-payments query text is caught so the rest of
            ' the page still renders. The text box then keeps the last query assigned.
            Try
                FindRelatedPayments(iReturnId)
            Catch ex As Exception

            End Try

        End If
        bLoad = False
    End Sub

    ''' <summary>
    ''' Expands in three steps. It finds the payments allocated to this return, then every return
    ''' those payments were allocated to, then the "ok" allocations among those returns. Each query
    ''' is written into idtxtRelatedSql as it goes. Example: return 10 has rows on payments 5 and 6,
    ''' and payment 6 also funds return 11. The second list becomes "10, 10, 11", and the final text
    ''' reads "--2 Payments for 2 Returns." followed by the query.
    ''' </summary>
    Private Sub FindRelatedPayments(ByVal iReturnId As Integer)
        idtxtRelatedSql.Text = String.Empty
        Dim sIdString As String = ""
        idtxtRelatedSql.Text = String.Format("select  * from tblpaymentallocation (nolock) where returnid in ({0})", iReturnId)
        Dim allos As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(idtxtRelatedSql.Text)
        For Each item As cPaymentAllocation In allos
            If sIdString <> "" Then sIdString = sIdString & ", "
            sIdString = sIdString & item.PaymentID.ToString()
        Next

        Dim sReturnIdString As String = ""
        ' With no allocations for the return, later steps are skipped and the text box shows only
        ' the first query.
        If sIdString <> String.Empty Then
            idtxtRelatedSql.Text = String.Format("select  * from tblpaymentallocation (nolock) where paymentid in ({0})", sIdString)
            Dim allos3 As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(idtxtRelatedSql.Text)
            For Each item As cPaymentAllocation In allos3
                If sReturnIdString <> "" Then sReturnIdString = sReturnIdString & ", "
                sReturnIdString = sReturnIdString & item.ReturnID.ToString()
            Next

        End If

        ' Both dictionaries act as sets. Only their keys and Count are used, so repeated return or
        ' payment ids are counted once.
        Dim dicReturnsWithOkAllocation As New Dictionary(Of Integer, Integer)
        Dim dicPayments As New Dictionary(Of Integer, Integer)
        If sReturnIdString <> String.Empty Then
            Dim sSql As String = String.Format("select * from tblpaymentallocation (nolock) where returnid in ({0}) and status='ok'", sReturnIdString)
            idtxtRelatedSql.Text = sSql
            Dim allos2 As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(sSql)
            For Each item As cPaymentAllocation In allos2
                If Not dicReturnsWithOkAllocation.ContainsKey(item.ReturnID) Then dicReturnsWithOkAllocation.Add(item.ReturnID, 0)
                If Not dicPayments.ContainsKey(item.PaymentID) Then dicPayments.Add(item.PaymentID, 0)
            Next
            idtxtRelatedSql.Text = String.Format("--{0} Payments for {1} Returns. {2}", dicPayments.Count, dicReturnsWithOkAllocation.Count, sSql)
        End If

    End Sub
    ''' <summary>
    ''' Ignored during LoadPage. Otherwise it loads the chosen allocation, whose id is both the text
    ''' and the value of each item.
    ''' </summary>
    Protected Sub idPASelectPaymentAllocationId_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles idPASelectPaymentAllocationId.SelectedIndexChanged
        If (Not bLoad) Then
            Dim iAllocationId As Integer = Convert.ToInt32(idPASelectPaymentAllocationId.SelectedValue)
            LoadPaymentAllocation(iAllocationId)
        End If
    End Sub

    ''' <summary>
    ''' Item text and value are both the allocation id, in ascending order. The header and selection
    ''' are set only when rows exist, so an empty result leaves an empty list.
    ''' </summary>
    Private Sub SelectPaymentAllocationIdLoadDropdown(ByVal iReturnId As Integer, ByVal dl As ExciseDataLayer)
        idPASelectPaymentAllocationId.Items.Clear()
        Dim allocations As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(String.Format("select * from tblpaymentallocation (nolock) where returnid={0} order by paymentallocationid", iReturnId))
        For Each allocation As cPaymentAllocation In allocations
            idPASelectPaymentAllocationId.Items.Add(New WebControls.ListItem(String.Format("{0}", allocation.PaymentAllocationID), String.Format("{0}", allocation.PaymentAllocationID)))
        Next
        If allocations.Count > 0 Then
            idPaymentAllocationHeader.Text = String.Format("{0} tblPaymentAllocation records", allocations.Count)
            idPASelectPaymentAllocationId.SelectedIndex = 0
            idPASelectPaymentAllocationId_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Fills the return's fields, formatted as currency, and returns its AccountID for the account
    ''' lookups in LoadPage.
    ''' </summary>
    Private Function LoadReturn(ByVal iReturnId As Integer, ByVal dl As ExciseDataLayer) As Integer
        Dim rtn As cReturn = DataLayerHelper.GetReturnById(iReturnId)
        Dim iAccountId As Integer = rtn.AccountID

        idReturnText.Text = String.Format("ReturnId={0}. Year={1}/{2}. Source={3}", iReturnId, rtn.ReturnYear, rtn.ReturnMonth, rtn.ReturnSource)

        txtRTotalDue.Text = rtn.TotalDue.ToString("C")
        txtRTotalPaid.Text = rtn.TotalPaid.ToString("C")
        txtRBalance.Text = rtn.Balance.ToString("C")
        txtRTotalTax.Text = rtn.TotalTaxDue.ToString("C")
        txtRPenalty.Text = rtn.Penalty.ToString("C")
        txtRPenaltyPaid.Text = rtn.PenaltyPaid.ToString("C")
        txtRPenaltyBalance.Text = rtn.PenaltyBalance.ToString("C")
        txtRPrincipleBalance.Text = rtn.PrincipalBalance.ToString("C")
        txtRPrinciplePaid.Text = rtn.PrincipalPaid.ToString("C")

        txtRStatus.Text = rtn.Status.Trim.ToUpper
        ' For status "P" with an empty date box, the current time is shown. The next lines
        ' overwrite it whenever the stored date's year is after 1950, so the current time only
        ' appears for default dates such as year 1.
        If txtRStatus.Text = "P" AndAlso txtrLastPaymentDate.Text = String.Empty Then txtrLastPaymentDate.Text = DateTime.Now.ToString
        Dim lpd As DateTime = rtn.LastPaymentDate
        If lpd.Date.Year > 1950 Then txtrLastPaymentDate.Text = lpd.Date.ToString()
        idRFee1Amount.Text = rtn.Fee1Amount.ToString("C")
        idRFee1Desc.Text = rtn.Fee1Description
        idRFee1Paid.Text = rtn.Fee1Paid.ToString("C")

        ' The fee dropdowns are rebound to the global fee type list. SetFeeDropdowns must follow
        ' DataBind because it selects an item that DataBind creates.
        idRFees1DropDown.DataSource = dl.Globals.FeeTypes
        idRFees1DropDown.DataTextField = "FeeTypeDescription"
        idRFees1DropDown.DataValueField = "FeeTypeID"
        idRFees1DropDown.DataBind()
        SetFeeDropdowns(idRFees1DropDown, rtn.Fee1Type)

        idRFee2Amount.Text = rtn.Fee2Amount.ToString("C")
        idRFee2Desc.Text = rtn.Fee2Description
        idRFee2Paid.Text = rtn.Fee2Paid.ToString("C")

        idRFees2DropDown.DataSource = dl.Globals.FeeTypes
        idRFees2DropDown.DataTextField = "FeeTypeDescription"
        idRFees2DropDown.DataValueField = "FeeTypeID"
        idRFees2DropDown.DataBind()
        SetFeeDropdowns(idRFees2DropDown, rtn.Fee2Type)

        Return iAccountId
    End Function
    ''' <summary>
    ''' Shows allocation amounts with plain ToString rather than currency format.
    ''' btnModifyAllocation_Click reads them back through MoneyToDecimal.
    ''' </summary>
    Private Sub LoadPaymentAllocation(ByVal allocationId As Integer)
        Dim pa As cPaymentAllocation = DataLayerHelper.GetPaymentAllocationById(allocationId)

        idPATotalApplied.Text = pa.TotalApplied.ToString()
        idPAPaymentApplied.Text = pa.PaymentApplied.ToString()
        idPAPenaltyApplied.Text = pa.PenaltyApplied.ToString()
        idPAPenaltyBalance.Text = pa.PenaltyBalance.ToString()
        idPAPenaltyOwed.Text = pa.PenaltyOwed.ToString()
        idPAStatus.Text = pa.Status
        idPAPrincipalApplied.Text = pa.PrincipalApplied.ToString()
        idPAPrincipalBalance.Text = pa.PrincipalBalance.ToString()
        idPAPrincipalOwed.Text = pa.PrincipalOwed.ToString()

        Dim dl As ExciseDataLayer = GetDataLayer()
        idPAFee1Applied.Text = pa.Fee1Applied.ToString()
        idPAFee1Type.DataSource = dl.Globals.FeeTypes
        idPAFee1Type.DataTextField = "FeeTypeDescription"
        idPAFee1Type.DataValueField = "FeeTypeID"
        idPAFee1Type.DataBind()
        SetFeeDropdowns(idPAFee1Type, pa.Fee1Type)
        idPAFee1Description.Text = pa.Fee1Description
        idPAFee1Owed.Text = pa.Fee1Owed.ToString()
        idPAFee1Balance.Text = pa.Fee1Balance.ToString()

        idPAFee2Applied.Text = pa.Fee2Applied.ToString()
        idPAFee2Type.DataSource = dl.Globals.FeeTypes
        idPAFee2Type.DataTextField = "FeeTypeDescription"
        idPAFee2Type.DataValueField = "FeeTypeID"
        idPAFee2Type.DataBind()
        SetFeeDropdowns(idPAFee2Type, pa.Fee2Type)
        idPAFee2Description.Text = pa.Fee2Description
        idPAFee2Owed.Text = pa.Fee2Owed.ToString()
        idPAFee2Balance.Text = pa.Fee2Balance.ToString()
        idPaPriorCredit.Text = pa.PriorCredit.ToString()
    End Sub

    ''' <summary>
    ''' Fee types are stored as strings. " 3 " trims and parses to 3, while non-numeric, zero or
    ''' unknown ids leave the dropdown's default selection. If the list has no item with that value,
    ''' FindByValue returns Nothing and the resulting exception is caught, leaving the default.
    ''' </summary>
    Private Sub SetFeeDropdowns(ByVal dropdownlist As System.Web.UI.WebControls.DropDownList, ByVal feeTypeCode As String)
        feeTypeCode = feeTypeCode.NullSafeTrim()
        Dim feeTypeID As Integer = 0
        Integer.TryParse(feeTypeCode, feeTypeID)
        If feeTypeID > 0 Then
            Dim dLayer As ExciseDataLayer = GetDataLayer()
            Dim ft As cFeeType = dLayer.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeID = feeTypeID)
            If ft IsNot Nothing AndAlso ft.FeeTypeID > 0 Then
                Try
                    dropdownlist.Items.FindByValue(ft.FeeTypeID.ToString()).Selected = True
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the current return from the database, so fields with no text box on the page keep
    ''' their stored values. The redirect to RawUrl makes the browser reload with a GET that shows
    ''' the saved values.
    ''' </summary>
    Protected Sub btnModifyReturn_Click(sender As Object, e As EventArgs) Handles btnModifyReturn.Click
        If Not IsEmployee() Then Return 'Require employee to be logged in as employee.
        Dim iReturnId As Integer = GetUrlReturnId()

        Dim rtn As cReturn = DataLayerHelper.GetReturnById(iReturnId)
        rtn.TotalDue = txtRTotalDue.Text.MoneyToDecimal()
        rtn.TotalPaid = txtRTotalPaid.Text.MoneyToDecimal()
        rtn.Balance = txtRBalance.Text.MoneyToDecimal()
        rtn.TotalTaxDue = txtRTotalTax.Text.MoneyToDecimal()
        rtn.Penalty = txtRPenalty.Text.MoneyToDecimal()
        rtn.PenaltyPaid = txtRPenaltyPaid.Text.MoneyToDecimal()
        rtn.PenaltyBalance = txtRPenaltyBalance.Text.MoneyToDecimal()
        rtn.PrincipalBalance = txtRPrincipleBalance.Text.MoneyToDecimal()
        rtn.PrincipalPaid = txtRPrinciplePaid.Text.MoneyToDecimal()

        rtn.Status = txtRStatus.Text.NullSafeTrimToUpper()
        ' Only a parseable date after 1950 is written, and it sets both LastPaymentDate and
        ' SubmittedDate. Statuses other than "P" and "A" leave both dates unchanged.
        If rtn.Status = "P" Then
            Dim dtLastPayment As DateTime
            If Date.TryParse(txtrLastPaymentDate.Text, dtLastPayment) Then
                If dtLastPayment.Year > 1950 Then
                    rtn.LastPaymentDate = dtLastPayment
                    rtn.SubmittedDate = dtLastPayment
                End If
            End If
        End If

        ' Status "A" resets both dates to the DateTime default, which LoadReturn's year check then
        ' treats as no payment date.
        If rtn.Status = "A" Then rtn.LastPaymentDate = New DateTime()
        If rtn.Status = "A" Then rtn.SubmittedDate = New DateTime()

        rtn.Fee1Amount = idRFee1Amount.Text.MoneyToDecimal()
        rtn.Fee1Type = idRFees1DropDown.SelectedValue
        rtn.Fee1Description = idRFee1Desc.Text.NullSafeTrim()
        rtn.Fee1Paid = idRFee1Paid.Text.MoneyToDecimal()
        rtn.Fee2Amount = idRFee2Amount.Text.MoneyToDecimal()
        rtn.Fee2Type = idRFees2DropDown.SelectedValue
        rtn.Fee2Description = idRFee2Desc.Text.NullSafeTrim()
        rtn.Fee2Paid = idRFee2Paid.Text.MoneyToDecimal()

        rtn.Save()
        Response.Redirect(Request.RawUrl)

    End Sub


    ''' <summary>
    ''' Saves the selected allocation, then recomputes PaymentAmount for each payment linked to this
    ''' return.
    ''' </summary>
    Protected Sub btnModifyAllocation_Click(sender As Object, e As EventArgs) Handles btnModifyAllocation.Click
        If Not IsEmployee() Then Return

        Dim iAllocationId As Integer = Convert.ToInt32(idPASelectPaymentAllocationId.SelectedValue)
        Dim pa As cPaymentAllocation = DataLayerHelper.GetPaymentAllocationById(iAllocationId)

        pa.TotalApplied = idPATotalApplied.Text.MoneyToDecimal()
        pa.PaymentApplied = idPAPaymentApplied.Text.MoneyToDecimal()
        pa.PenaltyApplied = idPAPenaltyApplied.Text.MoneyToDecimal()
        pa.PenaltyBalance = idPAPenaltyBalance.Text.MoneyToDecimal
        pa.PenaltyOwed = idPAPenaltyOwed.Text.MoneyToDecimal
        pa.Status = idPAStatus.Text.Trim()
        pa.PrincipalApplied = idPAPrincipalApplied.Text.MoneyToDecimal
        pa.PrincipalBalance = idPAPrincipalBalance.Text.MoneyToDecimal
        pa.PrincipalOwed = idPAPrincipalOwed.Text.MoneyToDecimal
        pa.Fee1Applied = idPAFee1Applied.Text.MoneyToDecimal
        pa.Fee1Type = idPAFee1Type.SelectedValue
        pa.Fee1Description = idPAFee1Description.Text.NullSafeTrim()
        pa.Fee1Owed = idPAFee1Owed.Text.MoneyToDecimal
        pa.Fee2Applied = idPAFee2Applied.Text.MoneyToDecimal
        pa.Fee2Type = idPAFee2Type.SelectedValue
        pa.Fee2Description = idPAFee2Description.Text.NullSafeTrim()
        pa.Fee2Owed = idPAFee2Owed.Text.MoneyToDecimal
        pa.PriorCredit = idPaPriorCredit.Text.MoneyToDecimal
        pa.Save()

        ' Integer.MaxValue is a starting value that no real id matches. Because the query orders
        ' by paymentid, equal ids are adjacent, so comparing with the previous id removes repeats.
        ' Example: 4, 4, 7 gives [4, 7].
        Dim lastPaymentId As Integer = Integer.MaxValue
        Dim pmntIds As New List(Of Integer)
        Dim iReturnId As Integer = GetUrlReturnId()
        Dim allocations As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationsBySQL(String.Format("select * from tblpaymentallocation (nolock) where returnid={0} order by paymentid", iReturnId))
        For Each allocation As cPaymentAllocation In allocations
            If allocation.PaymentID = lastPaymentId Then Continue For
            lastPaymentId = allocation.PaymentID
            pmntIds.Add(allocation.PaymentID)
        Next
        For Each pmntid In pmntIds
            ' Sums paymentapplied over all allocations of the payment, including those on other
            ' returns, and writes that sum into tblPayment.PaymentAmount. A payment with no
            ' allocation rows is not updated because of the inner join.
            Dim sRecalcPayAmount As String = ";with cte
                    as
                    (
                    select sum(pa.paymentapplied) totalPaid , pa.paymentid  
                    from tblPayment p (nolock)
                    inner join tblPaymentAllocation pa (nolock)
                    on p.PaymentID = pa.PaymentID
                    where pa.PaymentID = __paymentid__
                    group by pa.PaymentID
                    )

                    update p
                    set p.PaymentAmount = cte.totalPaid
                    from tblPayment p (nolock)
                    inner join cte
                    on p.PaymentID = cte.PaymentID
                    and p.PaymentID = __paymentid__".Replace("__paymentid__", pmntid.ToString)

            DataLayerHelper.ExecuteSQL(sRecalcPayAmount)
        Next
        Response.Redirect(Request.RawUrl)

    End Sub

    Protected Sub idDuplicateAllocation_Click(sender As Object, e As EventArgs) Handles idDuplicateAllocation.Click
        If Not IsEmployee() Then Return

        Dim iAllocationId As Integer = Convert.ToInt32(idPASelectPaymentAllocationId.SelectedValue)
        Dim pa As cPaymentAllocation = DataLayerHelper.GetPaymentAllocationById(iAllocationId)

        'save a new paymentallocatoin as our tempalte
        Dim dl As ExciseDataLayer = GetDataLayer()
        ' Saving a blank allocation first creates a row and gets its new id. CopyTo then fills it
        ' from the selected allocation, and restoring newId makes the second Save write to that
        ' new row.
        Dim newPA As New cPaymentAllocation(dl.DataBase, dl.Globals)
        newPA.Save()
        Dim newId As Integer = newPA.PaymentAllocationID

        'now clone the new paymentaloction to our desired allocation, then reset the paymentallocationId so that when saved it saves into the new allocation.
        pa.CopyTo(newPA)
        newPA.PaymentAllocationID = newId
        ' There is no redirect and LoadPage refills the dropdown only on first load, so the new
        ' allocation is not listed until the page is reopened.
        newPA.Save()

    End Sub

    ''' <summary>
    ''' Takes the account id from the label set on first load, which persists across postbacks.
    ''' Non-numeric text skips the delete but still reloads the page.
    ''' </summary>
    Protected Sub btnDeleteAccount_Click(sender As Object, e As EventArgs) Handles btnDeleteAccount.Click
        If Not IsEmployee() Then Return

        Dim iDeleteAccountId As Integer = 0
        If Integer.TryParse(lblAccountId.Text, iDeleteAccountId) Then
            Dim sSql As String = String.Format("Delete tblaccount where accountid={0}", iDeleteAccountId)
            DataLayerHelper.ExecuteSQL(sSql)
        End If

        Response.Redirect(Request.Url.ToString())
    End Sub

    ''' <summary>
    ''' Has no Handles clause, so it runs only when the markup binds it. It opens the account's
    ''' return with the highest returnid among those with a SubmittedDate.
    ''' </summary>
    Protected Sub btnGoToAccount_Click(sender As Object, e As EventArgs)
        If Not IsEmployee() Then Return
        Dim iGoToAccountId As Integer = 0
        If Not Integer.TryParse(txtGoToAccount.Text, iGoToAccountId) Then Return
        Dim lastRtn As cReturn = DataLayerHelper.GetReturn(String.Format("Select top(1) * from tblReturn where accountid={0} and SubmittedDate is not null order by returnid desc", iGoToAccountId))
        Response.Redirect(String.Format("~/ReturnVALBEVOEdit.aspx?returnid={0}", lastRtn.ReturnID))
    End Sub

    ''' <summary>
    ''' Has no IsEmployee check of its own, but Page_Load's GetUrlReturnId already redirects
    ''' non-employees. After saving, the button text shows the new credit as a plain number rather
    ''' than in currency format, and the page is not reloaded.
    ''' </summary>
    Protected Sub idModifyAvailableCredit_Click(sender As Object, e As EventArgs)
        Dim iAccountId As Integer = 0
        Integer.TryParse(lblAccountId.Text, iAccountId)
        If iAccountId > 0 Then
            Dim account As cAccount = DataLayerHelper.GetAccount(iAccountId)
            If account.AccountID > 0 Then
                account.AvailableCredit = idtxtAvailableCredit.Text.MoneyToDecimal()
                account.Save()
                idModifyAvailableCredit.Text = String.Format("Modify Available Credit for account {0} of {1} WITHOUT writing to the Audit Log", iAccountId, account.AvailableCredit)
            End If
        End If
    End Sub

End Class
