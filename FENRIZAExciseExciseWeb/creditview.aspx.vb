Option Compare Text
Imports FENRIZALib
Imports FENRIZAWebControls
Imports FENRIZA.ExciseData
Imports FENRIZA.Excise.Remoting
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Class CreditView
    Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

    ''' <summary>
    ''' Account loaded in Page_Load for the id in the query string; the grid data source, both click
    ''' handlers and UpdateAvailableCredits read it later in the same request, and the Disposed
    ''' handler releases it.
    ''' </summary>
    Private _Account As Remoting.cAccount
    ''' <summary>
    ''' Taken from the "id" query value; it also builds the audit link and the Excel file name, for
    ''' example 42 gives "AccountCreditHistory 000042".
    ''' </summary>
    Private _AccountID As Integer

#Region "Page Events"

    ''' <summary>
    ''' Releases the account that Page_Load loaded and clears the field, so the object is not kept
    ''' after the page is done.
    ''' </summary>
    Private Sub CreditView_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If Not _Account Is Nothing Then
            _Account.Dispose()
            _Account = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs before the button click handlers, so the access checks, the account load and the lock
    ''' change below are done before any adjust or transfer, and those handlers can rely on _Account
    ''' being set.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Users who are not employees are sent back to their home page, and the rest of the load
        ' is skipped.
        If ExciseWebGlobal.CurrentUser.IsEmployee() = False Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If


        ' AndAlso binds tighter than OrElse, so this holds for employees and for sub-users; a
        ' UserID of zero or less in the query string leaves the active admin user unchanged.
        If IsEmployee() OrElse ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
            Dim lUserID As Integer = CIntFromObj(Request.QueryString("UserID"))

            If lUserID > 0 Then
                ExciseWebGlobal.ActiveAdminUserID = lUserID
            End If
        End If

        If Not IsEmployee() AndAlso ((_Account.UserID <> DataLayer.CurrentUserID) AndAlso (_Account.UserID <> DataLayer.CurrentUser.ParentId)) Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        ' A missing or zero "id" value redirects home instead of loading an account.
        _AccountID = CIntFromObj(Request.QueryString("id"))

        If _AccountID = 0 Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        _Account = DataLayer.LoadAccountByAccountID(_AccountID)

        ' An ID of zero or less means no account was found; only the error is shown, and the click
        ' handlers and grid also skip their work because they check ID > 0.
        If _Account.ID <= 0 Then
            DisplayError("Invalid AccountID " & _AccountID.ToString)
        Else
            lblHistorySummary.Text = _Account.CreditHistoryMessage

            ' The audit link is built but left hidden; prevpage carries this page's encoded raw
            ' URL so the audit page can link back here.
            hlFreezeCreditAuditView.Visible = False
            hlFreezeCreditAuditView.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblAccount&rowid=" & _AccountID & "&field=CreditLock&prevpage=" & System.Web.HttpUtility.UrlEncode(Request.RawUrl)
            Title = "Credit History for Account #" & _Account.AccountIDWithInactiveMarker() & " (" & _Account.Name & ")"

            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("TransferCredit") Then
                TransferCredit.Visible = True
            Else
                TransferCredit.Visible = False
            End If

            ' Formatted with "c", the current culture's currency format, the same format
            ' UpdateAvailableCredits uses after a change.
            lblCredit.Text = _Account.AvailableCredit.ToString("c")

            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("AdjustCredit") Then
                AdjustCredit.Visible = True

                If Not IsPostBack Then

                End If
            Else
                AdjustCredit.Visible = False
            End If

            ' On first load the checkbox mirrors the stored lock, and the notice is asked for
            ' amount 0, so only the rights text is shown and the amount limit is never exceeded.
            If Not IsPostBack Then
                chkLockCredit.Checked = _Account.CreditLock
                Dim boolAllowTranasction As Boolean = False
                lblRightsWarning.Text = CashManagementNotice(0, boolAllowTranasction)
            Else
                ' The lock is saved here rather than in chkLockCredit_CheckedChanged: a posted
                ' checkbox that differs from the stored value is saved only with the
                ' FreezingCredits right; without it the checkbox is reset. Checking it gives "was
                ' locked/frozen.", clearing it gives "was unlocked/frozen.".
                If _Account.CreditLock <> chkLockCredit.Checked Then
                    If ExciseWebGlobal.CurrentUser.Rights.CanAccess("FreezingCredits") Then
                        lblDetails.Text &= "Credit for Account " & _Account.AccountIDWithInactiveMarker() & " was " & If(chkLockCredit.Checked, "", "un") & "locked/frozen."
                        lblDetails.Visible = True
                        _Account.CreditLock = chkLockCredit.Checked
                        _Account.Save()
                    Else
                        chkLockCredit.Checked = _Account.CreditLock
                    End If
                End If
            End If


            ' The modify panel is hidden only when the user may neither adjust nor transfer
            ' credit.
            If Not AdjustCredit.Visible AndAlso Not TransferCredit.Visible Then
                pnlModify.Visible = False
            End If

            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("FreezingCredits") Then
                chkLockCredit.Enabled = True
            Else
                chkLockCredit.Enabled = False
            End If


        End If
    End Sub

#End Region
#Region "Cash Management Notice Code "

    ''' <summary>
    ''' Returns a message for the user and sets allowTransaction by reference. Checks run in order:
    ''' no CashCreditAdmin and no TransferCredit right denies; a zero limit setting allows; the
    ''' AdministratorCashCreditManager role (any case) allows; an amount above the limit denies;
    ''' anything else allows with an empty message. With a limit of 500, 750 is denied and 500 is
    ''' allowed, since the test is strictly greater.
    ''' </summary>
    Function CashManagementNotice(ByVal transactionAmount As Decimal, ByRef allowTransaction As Boolean) As String
        Dim strMessage As String = String.Empty
        Dim RoleName As String
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CashCreditAdmin") And Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("TransferCredit") Then
            allowTransaction = False
            strMessage = "Your user profile does not have the right to make this type of transaction."
            Return strMessage
        End If
        ' Nothing converted to Double is 0, so this is true when the limit setting is zero.
        If CDbl(Settings.MaxDollarNotToRequireSpecialRights) = Nothing Then
            allowTransaction = True
            strMessage = "Setting MaxDollarNotToRequireSpecialRights = 0.00 therefore no special rights are required."
            Return strMessage
        End If
        ' The role is looked up by the current user's RoleID only to compare its name with the
        ' cash-credit manager role.
        Dim role As New Remoting.cRole(DataLayer.DataBase, Globals)
        role.Load(String.Format("Select TOP(1) * from tblRole WITH(NOLOCK) where [RoleID]={0} ", ExciseWebGlobal.CurrentUser.RoleID))
        RoleName = role.RoleName
        If String.Equals(RoleName, "AdministratorCashCreditManager", StringComparison.InvariantCultureIgnoreCase) Then
            allowTransaction = True
            strMessage = "Your user profile has full rights to manage cash and credit for any $ amount."
            Return strMessage
        End If
        If transactionAmount > Settings.MaxDollarNotToRequireSpecialRights Then
            strMessage = String.Format("Transactions over {0} will require rights not currently granted to you.", Settings.MaxDollarNotToRequireSpecialRights.ToString("C"))
            allowTransaction = False
            Return strMessage
        End If
        allowTransaction = True
        Return strMessage
    End Function

#End Region
#Region "RadGrid Events"

    ''' <summary>
    ''' Fills the receipt column of each data row that has a row behind it: receipt 0 shows "N/A",
    ''' any other ID shows a link to Receipt.aspx followed by " - " and the row's ReturnLink text.
    ''' </summary>
    Private Sub grvItems_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles grvItems.ItemCreated
        If TypeOf e.Item Is GridDataItem AndAlso Not e.Item.DataItem Is Nothing Then
            Dim drv As System.Data.DataRowView = CType(e.Item.DataItem, System.Data.DataRowView)

            Dim lit As Literal = CType(e.Item.FindControl("litReceipt"), Literal)
            If Not lit Is Nothing Then
                Dim lReceiptID As Integer = CIntFromObj(drv("Receipt"))

                If lReceiptID = 0 Then
                    lit.Text = "N/A"
                Else
                    Dim sURL As String = Page.ResolveUrl("~/Receipt.aspx?id=" & lReceiptID)
                    Dim sTag As String = "<a href=" & sURL & ">" & lReceiptID.ToString & "</a>"
                    sTag &= " - " & drv("ReturnLink").ToString
                    lit.Text = sTag
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' When no valid account was loaded, no data source is set, so the grid has no rows.
    ''' </summary>
    Private Sub grvItems_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles grvItems.NeedDataSource
        If Not _Account Is Nothing AndAlso _Account.ID > 0 Then
            grvItems.DataSource = _Account.PaymentAllocations.GetCreditHistoryTable
        End If
    End Sub

#End Region
    ''' <summary>
    ''' Checks run in order: right, amount entered, amount differs from current credit, cash limit
    ''' (only when the limit is above 0), reason. The entered value is the target credit, not a
    ''' change: with credit 100.00 and entry 150.00 the limit check is given 150.00, not the 50.00
    ''' difference.
    ''' </summary>
    Private Sub btnAdjust_Click(sender As Object, e As EventArgs) Handles btnAdjust.Click
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("AdjustCredit") Then
            trAdjustError.Visible = True
            lblAdjustError.Text = "Your user account does not have the right to adjust credit."
            Exit Sub
        End If

        If Not _Account Is Nothing AndAlso _Account.ID > 0 Then
            If Not rneAdjustAmount.Value.HasValue Then
                trAdjustError.Visible = True
                lblAdjustError.Text = "You must enter a value for the amount"
                Exit Sub
            End If
            If rneAdjustAmount.Value = _Account.AvailableCredit Then
                trAdjustError.Visible = True
                lblAdjustError.Text = "Cannot Adjust Credit to Same Amount it already is."
                Exit Sub
            End If

            If CDbl(Settings.MaxDollarNotToRequireSpecialRights) > 0 Then
                Dim boolAllowTranasction As Boolean = False
                Dim strMessage As String = CashManagementNotice(rneAdjustAmount.Value, boolAllowTranasction)
                If Not boolAllowTranasction Then
                    trAdjustError.Visible = True
                    lblAdjustError.Text = strMessage
                    Exit Sub
                End If
            End If
            If txtAdjustReason.Text.Trim = "" Then
                trAdjustError.Visible = True
                lblAdjustError.Text = "You must enter a reason for a credit edit/adjustment."
                Exit Sub
            End If

            ' Captured before AdjustCredit so the message can show the old value beside the new
            ' credit and the change that AdjustCredit returns.
            Dim decBeforeCredit As Decimal = _Account.AvailableCredit

            Dim decChange As Decimal = _Account.AdjustCredit(CDecFromObj(rneAdjustAmount.Value), txtAdjustReason.Text.Trim)

            grvItems.Rebind()

            lblDetails.Text = "Credit for Account " & _Account.AccountIDWithInactiveMarker() & " was set to " & _Account.AvailableCredit.ToString("$0.00") & " (Changed from " & decBeforeCredit.ToString("$0.00") & " a difference of " & decChange.ToString("$0.00") & ")"
            lblDetails.Visible = True

            rneAdjustAmount.Value = Nothing
            txtAdjustReason.Text=""
            UpdateAvailableCredits()
            ' Redirecting to the same URL ends this request and reloads the page with a GET, so
            ' the form starts fresh and a browser refresh does not post the adjustment again.
            Response.Redirect(HttpContext.Current.Request.Url.ToString, True)
        End If

    End Sub
    ''' <summary>
    ''' Refreshes both credit labels from the account after an adjust or transfer; it does nothing
    ''' when no account is loaded.
    ''' </summary>
    Protected Sub UpdateAvailableCredits()
        If Not _Account Is Nothing Then
            lblCredit.Text = _Account.AvailableCredit.ToString("c")
            lblCurrentCredit.Text = _Account.AvailableCredit.ToString("c")
        End If
    End Sub

    ''' <summary>
    ''' Validates, in order, right, amount entered, amount within available credit, amount positive,
    ''' destination, reason, cash limit and destination existence before moving credit. With 200.00
    ''' available, an entry of 250.00 is rejected as "Cannot transfer more than $200.00" before the
    ''' sign check runs.
    ''' </summary>
    Private Sub btnTransfer_Click(sender As Object, e As EventArgs) Handles btnTransfer.Click
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("TransferCredit") Then
            trTransferError.Visible = True
            lblTransferError.Text = "Your user account does not have the right to transfer."
            Exit Sub
        End If

        If Not _Account Is Nothing AndAlso _Account.ID > 0 Then

            If Not rneAmount.Value.HasValue Then
                trTransferError.Visible = True
                lblTransferError.Text = "You must enter a value for the amount"
                Exit Sub
            End If

            If rneAmount.Value > _Account.AvailableCredit Then
                trTransferError.Visible = True
                lblTransferError.Text = "Cannot transfer more than " & _Account.AvailableCredit.ToString("c")
                Exit Sub
            End If

            If rneAmount.Value <= 0 Then
                trTransferError.Visible = True
                lblTransferError.Text = "You must enter a positive value for the transfer amount."
                ' A zero or negative amount is reset to 0 in the input after the error is set.
                rneAmount.Value = 0
                Exit Sub
            End If
            If CIntFromObj(rcboManagedAccounts.SelectedValue) <= 0 Then
                trTransferError.Visible = True
                lblTransferError.Text = "You must enter a valid account id for the transfer."
            End If

            If txtTransferReason.Text.Trim = "" Then
                trTransferError.Visible = True
                lblTransferError.Text = "You must enter a reason for the transfer."
                Exit Sub
            End If

            If CDbl(Settings.MaxDollarNotToRequireSpecialRights) > 0 Then
                Dim boolAllowTranasction As Boolean = False
                Dim strMessage As String = CashManagementNotice(rneAmount.Value, boolAllowTranasction)
                If Not boolAllowTranasction Then
                    trTransferError.Visible = True
                    lblTransferError.Text = strMessage
                    Exit Sub
                End If
            End If

            ' The destination comes from the combo box's selected value; it is disposed on every
            ' path once its use here is over.
            Dim destinationAccount As Remoting.cAccount = DataLayer.LoadAccountByAccountID(CIntFromObj(rcboManagedAccounts.SelectedValue))

            If destinationAccount Is Nothing OrElse destinationAccount.ID <= 0 Then
                If Not destinationAccount Is Nothing Then
                    destinationAccount.Dispose()
                End If
                trTransferError.Visible = True
                lblTransferError.Text = "Destination Account ID of " & CIntFromObj(rcboManagedAccounts.SelectedValue).ToString & " does not exist!"
                Exit Sub
            End If


            Dim decBeforeBalance As Decimal = _Account.AvailableCredit

            ' The amount shown in the message is what TransferCreditTo returns, not the raw input.
            Dim decTransferAmount As Decimal = _Account.TransferCreditTo(CDecFromObj(rneAmount.Value), destinationAccount, txtTransferReason.Text.Trim)

            lblDetails.Text = decTransferAmount.ToString("$0.00") & " was transferred from " & _Account.AccountIDWithInactiveMarker() & " - " & _Account.Name & " to " & destinationAccount.AccountIDWithInactiveMarker & " - " & destinationAccount.Name
            ' Disposed only after its ID and name have been copied into the message text.
            destinationAccount.Dispose()
            lblDetails.Visible = True

            grvItems.Rebind()

            UpdateAvailableCredits()

            ' Clears the amount, both reason boxes and the combo selection and text so the next
            ' transfer starts empty.
            rneAmount.Value = Nothing
            txtAdjustReason.Text=""
            txtTransferReason.Text = ""
            rcboManagedAccounts.SelectedIndex = -1
            rcboManagedAccounts.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Load-on-demand handler for the destination combo box: the typed text filters the list. A
    ''' load error is logged as a warning and shown in the combo's message, and the box is not
    ''' rebound; an empty result shows "No Managed Accounts Found".
    ''' </summary>
    Private Sub rcboManagedAccounts_ItemsRequested(o As Object, e As RadComboBoxItemsRequestedEventArgs) Handles rcboManagedAccounts.ItemsRequested
        Dim dt As DataTable = Nothing

        Try
            dt = LoadManagedAccounts(e.Text)
        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "Error Loading dynamic data for managed accounts", TraceEventType.Warning)
            e.Message = "Error Loading Data: " & ex.Message
            Exit Sub
        End Try

        If dt.Rows.Count = 0 Then
            e.Message = "No Managed Accounts Found"
        Else
            e.Message = ""
        End If

        rcboManagedAccounts.DataSource = dt
        rcboManagedAccounts.DataBind()
    End Sub


    ''' <summary>
    ''' The Telerik combo helper is given the browser name from the request to set the combo box
    ''' height before rendering.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        Dim mHelper As ComboBoxHelperTelerik = New ComboBoxHelperTelerik(Request.Browser.Browser)
        mHelper.Set_IE_ComboBoxHeight(rcboManagedAccounts)
        mHelper = Nothing
    End Sub


#Region "Private helpers"
    ''' <summary>
    ''' Returns AccountID and Name of accounts with Status 'A'; a non-empty filter matches account
    ''' IDs that start with it, so "12" matches 12, 120 and 1234.
    ''' </summary>
    Private Function LoadManagedAccounts(ByVal psFilter As String) As DataTable
        Dim lsSQL As String = "SELECT AccountID, Name FROM tblAccount WITH(NOLOCK) where Status = 'A' "
        If psFilter <> String.Empty Then
            'Here the filtered text is specified in the SQL:
            Dim lsFilter As String = psFilter.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
            lsSQL &= " AND AccountID Like '" & lsFilter & "%'"
        End If

        ' Only the first table of the returned data set is used.
        Return DataLayer.DataBase.GetDataSet(lsSQL, False).Tables(0)
    End Function

#End Region
    ''' <summary>
    ''' Exports every page of the grid, not only the visible one, and turns off column filtering
    ''' before writing the Excel file.
    ''' </summary>
    Private Sub hlExcelExport_Click(sender As Object, e As EventArgs) Handles hlExcelExport.Click
        grvItems.ExportSettings.IgnorePaging = True
        grvItems.ExportSettings.ExportOnlyData = False
        grvItems.MasterTableView.AllowFilteringByColumn = False
        grvItems.ExportSettings.FileName = "AccountCreditHistory " + _AccountID.ToString("000000")
        grvItems.MasterTableView.ExportToExcel()
    End Sub
    ''' <summary>
    ''' Lock changes are applied in Page_Load, which runs first on every postback.
    ''' </summary>
    Private Sub chkLockCredit_CheckedChanged(sender As Object, e As EventArgs) Handles chkLockCredit.CheckedChanged

    End Sub
    Private Sub rcboManagedAccounts_PreRender(sender As Object, e As EventArgs) Handles rcboManagedAccounts.PreRender

    End Sub

    Private Sub rcboManagedAccounts_TextChanged(sender As Object, e As EventArgs) Handles rcboManagedAccounts.TextChanged

    End Sub
End Class
