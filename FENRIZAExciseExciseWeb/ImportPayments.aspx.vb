Option Compare Text

Imports System.Data.SqlClient
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Conversion

Public Class ImportPayments
Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

    ''' <summary>
    ''' The error panel is filled from Session and the key is cleared at once, so a message appears
    ''' only once. Click handlers run after Load, so a message that StartLongJob or
    ''' VerifyBeforeImportingPayments stores during a postback shows on the following request, not
    ''' the current one.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("lblErrorText") IsNot Nothing Then
            Me.pnlErrorText.Visible = True
            Me.lblErrorText.Text = Session("lblErrorText").ToString
            Session("lblErrorText") = Nothing
        Else
            Me.pnlErrorText.Visible = False
            Me.lblErrorText.Text = String.Empty
        End If
        ' Response.Redirect with True ends the response here, so a non-employee never reaches the
        ' initial setup below or any click handler.
        If Not IsEmployee() Then
            Response.Redirect("~/login.aspx", True)
        End If
        ' Only on the first load are the resume account ids copied from stored settings into the
        ' text boxes; on postbacks the user's edited values are kept and the batch handlers read
        ' them.
        If Not IsPostBack Then
            Dim tDataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Me.idtxtLEStartAccountId.Text = tDataLayer.Settings.LEBatchJobStartAccountId
            Me.idtxtLFStartAccountId.Text = tDataLayer.Settings.LFBatchJobStartAccountId

            ' Button captions follow the working date. For working year Y, the buttons read
            ' "Create Y LR Returns" and "Create Full Year Y+1 LR Returns". Months 10 to 12 disable
            ' the current-year button, matching the Month >= 10 guard in btnCreateReturns_Click.
            Dim dt As Date = RentalPropertyEdit.GetTheWorkingDateTime
            Me.btnCreateReturns.Text = $"Create {dt.Year} LR Returns"

            If dt.Month > 9 Then
                Me.btnCreateReturns.Enabled = False
            End If

            Me.btnCreateReturnsNextYear.Text = $"Create Full Year {dt.Year + 1} LR Returns"
            ManageAmandaImportButton(tDataLayer)
        End If
    End Sub

    ''' <summary>
    ''' Counts accounts whose AmandaWasSource is 'N' or 'U'; isnull turns a NULL into '', so those
    ''' rows are not counted. btnAmandaPendingImports_Click sets processed accounts to 'P', which
    ''' lowers this count on the next first load.
    ''' </summary>
    Private Sub ManageAmandaImportButton(dl As ExciseDataLayer)
        Dim Sql As String = "select count(*) from [tblAccount]  a (nolock)
                  where isnull(a.AmandaWasSource,'') in ('N','U') "

        ' CIntFromObj converts the scalar returned by ExecuteScalar; the panel is shown with a red
        ' button only when at least one account is pending.
        Dim cntPendingImports As Integer = FENRIZALib.Conversion.CIntFromObj(dl.DataBase.ExecuteScalar(Sql))
        If cntPendingImports > 0 Then
            Me.idpnlAmandaPendingImports.Visible = True
            Me.btnAmandaPendingImports.BackColor = Drawing.Color.Red
            Me.btnAmandaPendingImports.Text = $"{cntPendingImports} Amanda Imports Fee Pending "
        End If
    End Sub

    ''' <summary>
    ''' Session.Timeout is in minutes, so 240 keeps the session alive for four hours while the
    ''' request loops over accounts. The summary of the run options is stored only when at least one
    ''' option produced a line, and Page_Load shows it later.
    ''' </summary>
    Protected Sub StartLongJob()
        Session.Timeout = 240
        Dim Sb As New System.Text.StringBuilder
        If Me.idChkDoOneandStop.Checked Then
            Sb.AppendLine("Do One Account and Stop.")
        End If
        If Me.idtxtLEStartAccountId.Text <> String.Empty Then
            Sb.AppendLine($"Started LE Account with {Me.idtxtLEStartAccountId.Text}.")
        End If
        If Me.idtxtLFStartAccountId.Text <> String.Empty Then
            Sb.AppendLine($"Started LF Account with {Me.idtxtLFStartAccountId.Text}.")
        End If
        If Sb.Length > 0 Then
            Session("lblErrorText") = Sb.ToString()
        End If
    End Sub

    ''' <summary>
    ''' Sets a fixed 5-minute timeout once a job ends, whatever the value was before StartLongJob.
    ''' </summary>
    Protected Sub StopLongJob()
        Session.Timeout = 5
    End Sub

    ''' <summary>
    ''' Takes the value first and the key second. A Nothing argument is sent as an empty string. A
    ''' key with no matching row updates nothing and raises no error. It opens its own connection
    ''' rather than using dl.DataBase.
    ''' </summary>
    Sub UpdateSetting(settingValue As String, settingkey As String)
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim sql As String
        sql = "update tblSetting set settingvalue=@settingValue, modifyDate=GetDate() where settingkey=@settingkey"
        Using sqlCon As New SqlConnection(dl.GetConnection())
            sqlCon.Open()
            Using cmd As SqlCommand = sqlCon.CreateCommand()
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@settingValue", If(settingValue, String.Empty))
                cmd.Parameters.AddWithValue("@settingkey", If(settingkey, String.Empty))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Selects active accounts that have at least one active LF return; distinct collapses the
    ''' duplicate account rows produced by accounts with several such returns.
    ''' </summary>
    Protected Function GetLFRunSql() As String
        Dim sql As String = "select distinct a.* from tblAccount a (nolock)
            inner join tblReturn r (nolock)
            on a.accountid = r.AccountID
            where a.Status = 'A' and r.ReturnType = 'LF' and r.Status = 'A' __where__"

        ' The trimmed text is written back to the text box, and "all" in any case becomes empty,
        ' meaning no lower bound. A non-numeric value makes Integer.Parse throw before any query
        ' runs. Example: "  1500 " becomes " and a.accountid >= 1500".
        Me.idtxtLFStartAccountId.Text = Me.idtxtLFStartAccountId.Text.Trim
        If Me.idtxtLFStartAccountId.Text.ToLower = "all" Then
            Me.idtxtLFStartAccountId.Text = ""
        End If
        Dim tWhere As String = ""
        If Me.idtxtLFStartAccountId.Text <> "" Then
            tWhere = $" and a.accountid >= {Integer.Parse(Me.idtxtLFStartAccountId.Text)}  "
        End If
        sql = sql.Replace("__where__", tWhere)
        sql = sql & " order by accountid"
        Return sql
    End Function

    ''' <summary>
    ''' The ReturnType and returnyear conditions sit in the ON clause of the left join, so
    ''' "r.returnid is null" keeps active accounts that have no LF return for that year. For year Y,
    ''' an account whose only LF return is for year Y-1 is still selected.
    ''' </summary>
    Protected Function GetMissingLFRunSql(returnyear As Integer) As String
        Dim sql As String = "
	    select distinct a.* from tblAccount a (nolock)
                left join tblReturn r (nolock)
                on a.accountid = r.AccountID and r.ReturnType = 'lf' and r.returnyear = __returnyear__
                where a.Status = 'A' and r.returnid is null     
            "
        sql = sql.Replace("__returnyear__", returnyear.ToString)
        ' Callers rely on this normalization. After it, the LF box is trimmed and "all" has been
        ' cleared, so CreateLRReturns and btnCreateReturnsNextYear_Click can treat any non-empty
        ' value as one account id.
        Me.idtxtLFStartAccountId.Text = Me.idtxtLFStartAccountId.Text.Trim
        If Me.idtxtLFStartAccountId.Text.ToLower = "all" Then
            Me.idtxtLFStartAccountId.Text = ""
        End If

        Dim tWhere As String = ""
        If Me.idtxtLFStartAccountId.Text <> "" Then
            tWhere = $" and a.accountid >= {Me.idtxtLFStartAccountId.Text}  "
        End If
        sql = sql.Replace("__where__", tWhere)
        sql = sql & " order by accountid"
        Return sql
    End Function

    ''' <summary>
    ''' Unlike the LF query, this selects every active account whether or not it has returns. The LE
    ''' text box gets the same trim, "all" and Integer.Parse handling.
    ''' </summary>
    Protected Function GetLERunSql() As String
        Dim sql As String = "select distinct * from tblAccount a (nolock)     where a.Status = 'A'  __where__ "
        Me.idtxtLEStartAccountId.Text = Me.idtxtLEStartAccountId.Text.Trim
        If Me.idtxtLEStartAccountId.Text.ToLower = "all" Then
            Me.idtxtLEStartAccountId.Text = ""
        End If
        Dim tWhere As String = ""
        If Me.idtxtLEStartAccountId.Text <> "" Then
            tWhere = $" and a.accountid >= {Integer.Parse(Me.idtxtLEStartAccountId.Text)}  "
        End If
        sql = sql.Replace("__where__", tWhere)
        sql = sql & " order by accountid "
        Return sql
    End Function

    ''' <summary>
    ''' The dictionary is used as a set of account ids, and every value is 0. Because the query uses
    ''' distinct, Add never meets a duplicate key. Returns with status A or B both count as already
    ''' paid.
    ''' </summary>
    Public Shared Function AccountsThatAlreadyPaid(returnyear As Integer) As System.Collections.Generic.Dictionary(Of Integer, Integer)
        Dim rv As New Dictionary(Of Integer, Integer)
        Dim sql As String = $"select distinct accountid from tblReturn (nolock) where returntype='LR' and status in ('A','B') and returnyear={returnyear} "
        Using sqlCon As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection())
                sqlCon.Open()
                Using cmd As SqlCommand = sqlCon.CreateCommand()
                    cmd.CommandText = sql
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If dr.HasRows Then
                            While dr.Read
                                rv.Add(Convert.ToInt32(dr("accountid").ToString), 0)
                            End While
                        End If
                    End Using
                End Using
            End Using
        Return rv
    End Function

    ''' <summary>
    ''' Targets the calendar year after Date.Now, not the working date. For each active account with
    ''' no LR return in that year, it creates LE returns and then recalculates LE fees. Since the
    ''' handlers ignore sender and e, doAll can call this directly, and the IsPostBack test still
    ''' passes there.
    ''' </summary>
    Protected Sub BtnCreateNextYearLEReturms_Click(sender As Object, e As EventArgs) Handles BtnCreateNextYearLEReturms.Click
        If Not IsPostBack Then
            Return
        End If
        StartLongJob()

        Dim tworkingDate As Date = Date.Now.AddYears(1)
        Dim sql As String = GetLERunSql()

        Dim dictOfAccountsAlreadyPaidLRThisYear As System.Collections.Generic.Dictionary(Of Integer, Integer) = AccountsThatAlreadyPaid(tworkingDate.Year)
        Dim AccountsProcessed As Integer = 0
        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim tLicense As New cLicense
        For Each item As cAccount In col
            If dictOfAccountsAlreadyPaidLRThisYear.ContainsKey(item.AccountID) Then
                Continue For
            End If
            RentalPropertyEdit.CreateTheBtReturns(item, tworkingDate, True, "LE", "", "", 0)
            tLicense.UpdateLicenseFeeReturnsWithFees(item, "LE")
            AccountsProcessed = AccountsProcessed + 1
            ' The counter runs from 1 to 11, so the 11th, 22nd, 33rd and later processed accounts
            ' are saved as the resume point. Because the resume query uses >=, a restart repeats
            ' at most the ten accounts processed after the saved one, plus the saved account
            ' itself.
            If AccountsProcessed > 10 Then
                AccountsProcessed = 0
                dl.Settings.LEBatchJobStartAccountId = item.AccountID.ToString
                UpdateSetting(item.AccountID.ToString, "LEBatchJobStartAccountId")
            End If
            If Me.idChkDoOneandStop.Checked Then
                Exit For
            End If
        Next
        ' Only a complete pass resets the resume setting and the text box to "ALL". A "do one and
        ' stop" test leaves the last checkpoint in place.
        If Not Me.idChkDoOneandStop.Checked Then
            UpdateSetting("ALL", "LEBatchJobStartAccountId")
            Me.idtxtLEStartAccountId.Text = "ALL"
        End If
        StopLongJob()
    End Sub

    ''' <summary>
    ''' Recalculates LF returns and fees for the working date over accounts from GetLFRunSql. It
    ''' uses the same 11-account checkpointing as the LE run.
    ''' </summary>
    Protected Sub btnUpdateReturnsForAllActiveAccounts_Click(sender As Object, e As EventArgs) Handles btnUpdateReturnsForAllActiveAccounts.Click
        If Not IsPostBack Then
            Return
        End If
        StartLongJob()

        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        If Not Me.idChkDoOneandStop.Checked Then
            ' Before a full run, SELECT INTO copies all of tblReturn into a new table named with
            ' the current timestamp. This step is skipped in "do one and stop" mode.
            Dim sql1 As String = String.Format($"Select * INTO tblReturn_BeforeImportPaymentsRecalculateAll_{Date.Now.ToString("yyyyMMdd_hhmmss")} from tblReturn (nolock) ")
            dl.DataBase.ExecuteNonQuery(sql1)
        End If
        Dim tworkingDate As Date = RentalPropertyEdit.GetTheWorkingDateTime
        Dim AccountsProcessed As Integer = 0

        Dim sql As String = GetLFRunSql()
        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        Dim tLicense As New cLicense
        For Each item As cAccount In col
            RentalPropertyEdit.CreateTheBtReturns(item, tworkingDate, True, "LF", "", "", 0)
            tLicense.UpdateLicenseFeeReturnsWithFees(item, "LF")
            AccountsProcessed = AccountsProcessed + 1
            If AccountsProcessed > 10 Then
                AccountsProcessed = 0
                dl.Settings.LFBatchJobStartAccountId = item.AccountID.ToString
                UpdateSetting(item.AccountID.ToString, "LFBatchJobStartAccountId")
            End If
            If Me.idChkDoOneandStop.Checked Then
                Exit For
            End If
        Next
        If Not Me.idChkDoOneandStop.Checked Then
            UpdateSetting("ALL", "LFBatchJobStartAccountId")
            Me.idtxtLFStartAccountId.Text = "ALL"
        End If
        StopLongJob()
    End Sub

    ''' <summary>
    ''' Processes every pending Amanda account in id order, with no resume point. Each account is
    ''' set to 'P' right after its returns and fees are done. If the loop fails partway, the earlier
    ''' accounts stay marked and the rest remain pending for the next run.
    ''' </summary>
    Protected Sub btnAmandaPendingImports_Click(sender As Object, e As EventArgs) Handles btnAmandaPendingImports.Click
        If Not IsPostBack Then
            Return
        End If
        StartLongJob()
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim tworkingDate As Date = RentalPropertyEdit.GetTheWorkingDateTime
        Dim sql As String = "select a.* from [tblAccount]  a (nolock)
                       where  isnull(a.AmandaWasSource,'') in ('N','U') order by accountid"

        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        Dim tLicense As New cLicense
        For Each item As cAccount In col
            RentalPropertyEdit.CreateTheBtReturns(item, tworkingDate, True, "LF", "", "", 0)
            tLicense.UpdateLicenseFeeReturnsWithFees(item, "LF")
            Dim sqlUpdate As String = $"update tblAccount set AmandaWasSource='P' where accountid ={item.AccountID} "
            dl.DataBase.ExecuteNonQuery(sqlUpdate)
        Next
        StopLongJob()
    End Sub

    ''' <summary>
    ''' The text box values are saved as settings first. The LF recalculation and then the next-year
    ''' LE creation each read and normalize their own box, and each resets its box to "ALL" after a
    ''' full pass.
    ''' </summary>
    Protected Sub doAll_Click(sender As Object, e As EventArgs) Handles doAll.Click
        UpdateSetting(Me.idtxtLEStartAccountId.Text, "LEBatchJobStartAccountId")
        UpdateSetting(Me.idtxtLFStartAccountId.Text, "LFBatchJobStartAccountId")
        btnUpdateReturnsForAllActiveAccounts_Click(Nothing, Nothing)
        BtnCreateNextYearLEReturms_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Returns True when validation failed; any messages go to Session for Page_Load to show.
    ''' Clearing the key first drops a stale message from an earlier run.
    ''' </summary>
    Protected Function VerifyBeforeImportingPayments() As Boolean
        Session("lblErrorText") = Nothing
        Dim sb = New System.Text.StringBuilder
        Dim failedValidation As Boolean = False
        If sb.Length > 0 Then
            failedValidation = True
            Session("lblErrorText") = sb.ToString()
        End If
        Return failedValidation
    End Function

    ''' <summary>
    ''' Depth-first and pre-order: it checks the root before its children and returns the first
    ''' match found. It returns Nothing when no control in the subtree has that ID.
    ''' </summary>
    Public Shared Function FindControlRecursive(Root As Control, Id As String) As Control
        If Root.ID = Id Then Return Root
        For Each Ctl As Control In Root.Controls
            Dim FoundCtl As Control = FindControlRecursive(Ctl, Id)
            If FoundCtl IsNot Nothing Then Return FoundCtl
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only data rows (Item and AlternatingItem) are read, so header and footer templates are
    ''' skipped. Label text that cannot be parsed becomes id 0. The dictionary drops repeated ids
    ''' while the list keeps the order in which each id was first seen.
    ''' </summary>
    Protected Function GetCheckedItems() As List(Of Integer)
        Dim lstOfIds As New List(Of Integer)
        Dim rv As New Dictionary(Of Integer, Integer)
        If Repeater1.Items.Count > 0 Then
            For Each item As RepeaterItem In Repeater1.Items
                If item.ItemType = ListItemType.Item OrElse item.ItemType = ListItemType.AlternatingItem Then
                    Dim cb As CheckBox = DirectCast(FindControlRecursive(item, "chkMakeThisPay"), CheckBox)
                    If cb.Checked.ToString.ToLower = "true" Then
                        Dim lbl As Label = DirectCast(FindControlRecursive(item, "lblExciseExternalPaymentId"), Label)
                        Dim id As Integer = 0
                        Integer.TryParse(lbl.Text, id)
                        If rv.ContainsKey(id) Then
                            Continue For
                        End If
                        rv.Add(id, id)
                        lstOfIds.Add(id)
                    End If
                End If
            Next
        End If
        Return lstOfIds
    End Function

    ''' <summary>
    ''' Pending checks use 99999 days as the range, which is about 273 years. Failed checks are
    ''' limited to 30 days and paid ("OK") checks to 90 days.
    ''' </summary>
    Protected Sub btnPendingChecks_Click(sender As Object, e As EventArgs) Handles btnPendingChecks.Click
        LoadRepeaterWithChecks("pending", 99999)

    End Sub

    Protected Sub btnFailedChecks_Click(sender As Object, e As EventArgs) Handles btnFailedChecks.Click
        LoadRepeaterWithChecks("failed", 30)
    End Sub

    Protected Sub btnPaidChecks_Click(sender As Object, e As EventArgs) Handles btnPaidChecks.Click
        LoadRepeaterWithChecks("OK", 90)
    End Sub

    ''' <summary>
    ''' Every listing runs MatchImportToReturn before the grid is loaded, so even viewing a list
    ''' performs matching. Nothing is bound on a first load.
    ''' </summary>
    Private Sub LoadRepeaterWithChecks(checkStatus As String, dayRange As Integer)
        If IsPostBack Then
            Dim ImportConduct = New ImportPaymentsConduct
            ImportConduct.MatchImportToReturn()
            Me.Repeater1.DataSource = ImportConduct.LoadGrid(checkStatus, dayRange)
            Me.Repeater1.DataBind()
        End If
    End Sub

    Protected Sub btnImportChecks_Click(sender As Object, e As EventArgs) Handles btnImportChecks.Click
        ConductCheckImport(False)
    End Sub

    Protected Sub btnApplyPostMark_Click(sender As Object, e As EventArgs) Handles btnApplyPostMark.Click
        ConductCheckImport(True)
    End Sub

    ''' <summary>
    ''' Each checked id is reloaded from tblExciseExternalPayment, and rows already marked "ok" in
    ''' any case are skipped, so resubmitting a row does not pay it again. The pending list is
    ''' always reloaded afterwards.
    ''' </summary>
    Private Sub ConductCheckImport(JustApplyPostMarkDateDoNotPay As Boolean)
        Dim failedValidation = VerifyBeforeImportingPayments()
        If failedValidation Then Return
        Dim lstChecked As List(Of Integer) = GetCheckedItems()
        For Each itemid As Integer In lstChecked
            Dim tExciseExternalPayment As cExciseExternalPayment = DataLayerHelper.GetExciseExternalPaymentBySql($"select top(1) * from tblExciseExternalPayment (nolock) where ExciseExternalPaymentId={itemid} ")
            If tExciseExternalPayment.Status.ToLower <> "ok" Then
                ProcessCheck(JustApplyPostMarkDateDoNotPay, tExciseExternalPayment)
            End If
        Next
        LoadRepeaterWithChecks("pending", 99999)
    End Sub

    ''' <summary>
    ''' The ElseIf chain records only the first of the first five problems that applies. The
    ''' locked-flag query runs only when none applied, so each check gets at most one message. The
    ''' ids are compared as strings against "0" because ProcessCheck stores them with ToString.
    ''' </summary>
    Private Sub Verify(ByVal tAccount As cAccount, ByVal tCreditCardAdditionalInfo As CreditCardAdditionalInfo)
        If tCreditCardAdditionalInfo.AccountId = "0" Or tAccount.AccountID = 0 Then
            tCreditCardAdditionalInfo.sbErrors.AppendLine("Invalid AccountID.")
        ElseIf tCreditCardAdditionalInfo.ReturnId = "0" Then
            tCreditCardAdditionalInfo.sbErrors.AppendLine("License Estimate (LE) not found.")
        ElseIf tCreditCardAdditionalInfo.AmountOfPaperCheck = 0 Then
            tCreditCardAdditionalInfo.sbErrors.AppendLine("Invalid check amount.")
        ElseIf tCreditCardAdditionalInfo.PaperCheckCheckNumber = String.Empty AndAlso tCreditCardAdditionalInfo.imagelink = "" Then
            tCreditCardAdditionalInfo.sbErrors.AppendLine("Check# or Image link required.")
        ElseIf tAccount.Status <> "A" Then
            tCreditCardAdditionalInfo.sbErrors.AppendLine($"Account is {tAccount.Status}.")
        End If
        If tCreditCardAdditionalInfo.sbErrors.Length = 0 Then
            If DataLayerHelper.DoesAccountHaveLockedFlag(tAccount.AccountID) Then
                tCreditCardAdditionalInfo.sbErrors.AppendLine("Account is locked from payment.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any verification error marks the import "Failed" with the errors truncated to 250
    ''' characters, and nothing is paid. Otherwise the postmark date is applied to the matched
    ''' returns and both LF and LE fees are recalculated. Only after that does postmark-only mode
    ''' return.
    ''' </summary>
    Private Sub ProcessCheck(JustApplyPostMarkDateDoNotPay As Boolean, tExciseExternalPayment As cExciseExternalPayment)
        Dim tCreditCardAdditionalInfo As New CreditCardAdditionalInfo
        tCreditCardAdditionalInfo.AccountId = tExciseExternalPayment.accountid.ToString
        tCreditCardAdditionalInfo.ReturnId = tExciseExternalPayment.returnid.ToString
        tCreditCardAdditionalInfo.AmountOfPaperCheck = tExciseExternalPayment.amountImport
        tCreditCardAdditionalInfo.DistributionDate = tExciseExternalPayment.PostMarkDate
        tCreditCardAdditionalInfo.HowToMakePayment = "CHECK"
        tCreditCardAdditionalInfo.AuthorizationInvoice = tExciseExternalPayment.referencenumber.Trim
        tCreditCardAdditionalInfo.imagelink = tExciseExternalPayment.imagelink
        tCreditCardAdditionalInfo.sbReceiptComment.AppendLine("Imported Check")

        tCreditCardAdditionalInfo.CashierLocation = "HSP"
        Dim tAccount As cAccount = DataLayerHelper.GetAccount(Convert.ToInt32(tExciseExternalPayment.accountid))
        Verify(tAccount, tCreditCardAdditionalInfo)
        If tCreditCardAdditionalInfo.sbErrors.Length > 0 Then
            tExciseExternalPayment.ModifyDate = DateTime.Now
            tExciseExternalPayment.Status = "Failed"
            tExciseExternalPayment.comment = Truncate(tCreditCardAdditionalInfo.sbErrors.ToString, 250)
            tExciseExternalPayment.Save()
            Return
        End If
        Dim tImportPaymentsConduct = New ImportPaymentsConduct
        Dim returnIdsToPayFor = tImportPaymentsConduct.GetReturnsToPayForWithThisCheck(tCreditCardAdditionalInfo)
        SetThePostMarkDate(True, tCreditCardAdditionalInfo, returnIdsToPayFor)
        Dim tLicense As New cLicense
        tLicense.UpdateLicenseFeeReturnsWithFees(tAccount, "LF")
        tLicense.UpdateLicenseFeeReturnsWithFees(tAccount, "LE")

        If JustApplyPostMarkDateDoNotPay Then Return

        ' The key has the form AccountID-ReturnYear, so only the first return id for each account
        ' and year is paid and later ones are skipped. One cPayment is created on the first return
        ' paid and shared by all allocations for this check.
        Dim dictOfAccounts As New Dictionary(Of String, String)
        Dim tPayment As cPayment = Nothing
        Dim tPendingPayment As cPendingPayment = Nothing
        ' The check amount is carried from return to return. Whatever
        ' remainingCashWithClerkAfterThisPay holds after the status update becomes the balance for
        ' the next return, and amountAppliedByCashier is the sum allocated to this return.
        Dim remainingCashWithClerk As Decimal = tCreditCardAdditionalInfo.AmountOfPaperCheck
        For Each returnid As Integer In returnIdsToPayFor
            Dim tReturn = DataLayerHelper.GetReturnById(returnid)
            Dim key As String = $"{tReturn.AccountID}-{tReturn.ReturnYear}"
            If dictOfAccounts.ContainsKey(key) Then
                Continue For
            End If
            dictOfAccounts.Add(key, String.Empty)
            If tPayment Is Nothing Then
                tPayment = tImportPaymentsConduct.CreatePayment(tCreditCardAdditionalInfo, tPendingPayment)
            End If
            Dim remainingCashWithClerkAfterThisPay As Decimal = 0
            Dim amountAppliedByCashier As Decimal = 0
            tImportPaymentsConduct.UpdateLicenseReturnPaymentStatus(returnid, remainingCashWithClerk, remainingCashWithClerkAfterThisPay, amountAppliedByCashier, tCreditCardAdditionalInfo.CashierLocation)
            remainingCashWithClerk = remainingCashWithClerkAfterThisPay
            ' The snapshot, tagged "ProcessCheck", is taken after the return's payment status is
            ' updated and before its allocation is written.
            DataLayerHelper.TakeReturnSnapshot(returnid, "ProcessCheck")
            tImportPaymentsConduct.CreatePaymentAllocation(returnid, tPayment, tPendingPayment, tCreditCardAdditionalInfo, amountAppliedByCashier)
            ' The import is saved as "OK" inside the loop, after each return is paid, so an
            ' interruption after the first allocation still leaves it marked as paid.
            tExciseExternalPayment.Status = "OK"
            tExciseExternalPayment.ModifyDate = DateTime.Now
            tExciseExternalPayment.Save()
        Next

        ' Money left after all returns becomes account credit. The returns are then fetched again
        ' and SetThePostMarkDate(False) resets their as-of dates and overrides to
        ' DateTime.MinValue. When nothing is left over, the postmark dates set earlier stay.
        If remainingCashWithClerk > 0 Then
            tAccount.AvailableCredit += remainingCashWithClerk
            tAccount.Save()
            tExciseExternalPayment.Status = "OK"
            tExciseExternalPayment.ModifyDate = DateTime.Now
            tExciseExternalPayment.Save()
            ' update postmark dates
            Dim returnIdsToPayFor2 = tImportPaymentsConduct.GetReturnsToPayForWithThisCheck(tCreditCardAdditionalInfo)
            SetThePostMarkDate(False, tCreditCardAdditionalInfo, returnIdsToPayFor2)
        End If
    End Sub

    ''' <summary>
    ''' With setDate True, only returns whose AsOfDate differs from the distribution date are
    ''' touched; with False, every listed return is considered. In both cases only active ("A") LF
    ''' returns and "I" LE returns are changed, and returns of any other type or status are left
    ''' alone.
    ''' </summary>
    Private Shared Sub SetThePostMarkDate(setDate As Boolean, tCreditCardAdditionalInfo As CreditCardAdditionalInfo, lstReturnid As List(Of Integer))
        For Each id As Integer In lstReturnid
            Dim tReturn = DataLayerHelper.GetReturnById(id)
            If Not setDate OrElse tReturn.AsOfDate <> tCreditCardAdditionalInfo.DistributionDate Then
                Dim updateOk As Boolean = False
                If tReturn.Status = "A" And tReturn.ReturnType = "LF" Then
                    updateOk = True
                End If
                If tReturn.Status = "I" And tReturn.ReturnType = "LE" Then
                    updateOk = True
                End If
                If updateOk Then
                    If setDate Then
                        tReturn.AsOfDate = tCreditCardAdditionalInfo.DistributionDate
                        tReturn.AsOfDateOverride = tCreditCardAdditionalInfo.DistributionDate
                    Else
                        tReturn.AsOfDate = DateTime.MinValue
                        tReturn.AsOfDateOverride = DateTime.MinValue
                    End If
                    tReturn.Save()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates LF returns for the working year on accounts that lack one. After GetMissingLFRunSql
    ''' normalizes the box, a non-empty value works as an exact single-account filter rather than a
    ''' starting point, because the string must equal the account id.
    ''' </summary>
    Public Sub CreateLRReturns(workingDate As Date)
        StartLongJob()
        Dim sql As String = GetMissingLFRunSql(workingDate.Year)
        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        For Each item As cAccount In col
            If (Me.idtxtLFStartAccountId.Text <> "") AndAlso (item.AccountID.ToString <> Me.idtxtLFStartAccountId.Text) Then
                Continue For
            End If

            RentalPropertyEdit.CreateTheBtReturns(item, workingDate, True, "LF", "", "", 0)
            If Me.idChkDoOneandStop.Checked Then
                Exit For
            End If
        Next
        StopLongJob()
    End Sub

    ''' <summary>
    ''' This guard repeats the Page_Load rule: in months 10 to 12 no returns are created, even when
    ''' a post reaches this handler.
    ''' </summary>
    Protected Sub btnCreateReturns_Click(sender As Object, e As EventArgs) Handles btnCreateReturns.Click
        Dim workingDate As Date = RentalPropertyEdit.GetTheWorkingDateTime
        If workingDate.Month >= 10 Then
            Return
        End If

        CreateLRReturns(workingDate)
    End Sub

    ''' <summary>
    ''' Creates LF returns for the year after the working date on accounts that lack one for that
    ''' year. It uses the same exact-match filter on the LF box, and each return is created with the
    ''' prior year's due date.
    ''' </summary>
    Protected Sub btnCreateReturnsNextYear_Click(sender As Object, e As EventArgs) Handles btnCreateReturnsNextYear.Click
        StartLongJob()

        Dim tworkingDate As Date = RentalPropertyEdit.GetTheWorkingDateTime.AddYears(1)
        Dim sql As String = GetMissingLFRunSql(tworkingDate.Year)
        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        For Each item As cAccount In col
            If (Me.idtxtLFStartAccountId.Text <> "") AndAlso (item.AccountID.ToString <> Me.idtxtLFStartAccountId.Text) Then
                Continue For
            End If
            Dim dividerToCalculateClassALicenses As Decimal = 1
            RentalPropertyEdit.CreateReturnForYearWithDueDateOfPriorYear(item, True, "LF", dl, tworkingDate.Year, 9)
            If Me.idChkDoOneandStop.Checked Then
                Exit For
            End If
        Next
        StopLongJob()
    End Sub

    ''' <summary>
    ''' Runs the jobs in a fixed order: current-year LR creation (a no-op from October), then doAll,
    ''' then next-year LF creation. Each job raises and lowers the session timeout on its own. The
    ''' "ALL" that doAll leaves in the LF box is cleared by GetMissingLFRunSql in the last step.
    ''' </summary>
    Protected Sub btnTevinClickThis_Click(sender As Object, e As EventArgs) Handles btnTevinClickThis.Click
        btnCreateReturns_Click(Nothing, Nothing)
        doAll_Click(Nothing, Nothing)
        btnCreateReturnsNextYear_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Under Option Compare Text the = comparison ignores case, so "all" is cleared here too. A
    ''' remaining value is treated as the exact account id to resume from.
    ''' </summary>
    Protected Sub btnArchiveReceipts_Click(sender As Object, e As EventArgs) Handles btnArchiveReceipts.Click
        If Me.idtxtLFStartAccountId.Text = "ALL" Then
            Me.idtxtLFStartAccountId.Text = String.Empty
        End If
        Dim tRenewLicense = New RenewLicense
        Dim sql As String = " Select distinct a.*  FROM tblAccount a WITH(nolock)
            inner join tblrentalproperty rp WITH(nolock)
            on a.AccountID = rp.AccountID
             where  a.status = 'a'  order by a.accountid, a.userid "
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim AccountsProcessed As Integer = 0
        Dim useridProcessed As Integer = 0
        Dim col As cAccounts = DataLayerHelper.GetAccountsBySql(sql)
        ' The rows are ordered by account id and then user id, and a row is repeated for each
        ' rental property of an account before distinct collapses them.
        For Each item As cAccount In col
            ' we wish to start with the account that we stoped at.
            If Not Me.idtxtLFStartAccountId.Text = String.Empty Then
                If Not item.AccountID.ToString = Me.idtxtLFStartAccountId.Text Then
                    Continue For
                Else
                    Me.idtxtLFStartAccountId.Text = String.Empty
                End If
            End If
            ' At this point we do the first record and every record that has not been done.
            If item.UserID = useridProcessed Then
                Continue For
            End If
            useridProcessed = item.UserID
            AccountsProcessed = AccountsProcessed + 1
            ' The resume point is saved on every fourth user processed, before that user's renewal
            ' lookup. A restart therefore begins at that account and repeats it.
            If AccountsProcessed > 3 Then
                AccountsProcessed = 0
                dl.Settings.LFBatchJobStartAccountId = item.AccountID.ToString
                UpdateSetting(item.AccountID.ToString, "LFBatchJobStartAccountId")
            End If
            tRenewLicense.GetCandidatesForNewLicense(item.UserID, ExciseWebGlobal.GetDataLayer, "LF", False, 0)
            If Me.idChkDoOneandStop.Checked Then
                Exit For
            End If
        Next
        ' As in the other batch runs, only a complete pass resets the LF resume setting and the
        ' text box to "ALL".
        If Not Me.idChkDoOneandStop.Checked Then
            UpdateSetting("ALL", "LFBatchJobStartAccountId")
            Me.idtxtLFStartAccountId.Text = "ALL"
        End If
    End Sub

End Class
