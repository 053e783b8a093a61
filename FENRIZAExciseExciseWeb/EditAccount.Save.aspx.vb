' Saves and displays the account edit page's data. SaveAccountData copies the form controls into
' the loaded account and applies status and close-date rules that differ for employees and other
' users. It then regenerates returns, records a status-date change as an event row, saves the
' rental properties and redirects. NotifyChangesToPaymenetFequency puts a one-time payment
' frequency notice into the caller's message builder, or otherwise runs the quarterly return
' clean-up. PopulateDropdowns and InitManagedInfo fill and enable the controls according to role
' and settings, all sharing _Account and the page controls. Option Compare Text makes = and <> on
' strings case-insensitive in this file, but String methods such as Contains still match case
' exactly.
Option Compare Text

Imports ExciseDataLayer
Imports FENRIZA.Shared.Web
Imports FENRIZAWebControls
Imports FENRIZALib
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports System.Text
Imports FENRIZA.Excise.Remoting.WebService

Partial Public Class EditAccount
    Inherits ExcisePage

    ''' <summary>
    ''' Compares the frequency chosen in ddlPaymentFrequency with the value still stored on
    ''' tAccount, so it must run before the account takes the new value. Notices go into sbErrors,
    ''' the same builder that holds validation errors. _dicWarningPaymentFrequencyOnce, keyed by
    ''' account ID, lets a given account produce a notice only once for as long as that dictionary
    ''' lives. Any exception in the checks is swallowed and leaves sbWarnings as it was.
    ''' </summary>
    Private Sub NotifyChangesToPaymenetFequency(ByVal sbErrors As StringBuilder, ByVal tAccount As cAccount)
        Dim sbWarnings As New StringBuilder()
        Try


            ' Notices are built only for a saved account (ID above zero), when there are no errors
            ' yet, when no notice was already recorded for this ID, and when the stored frequency
            ' is not empty. The ToUpper() <> "" test is just a non-empty test.
            If (tAccount.AccountID > 0) AndAlso (sbErrors.Length = 0) AndAlso (Not _dicWarningPaymentFrequencyOnce.ContainsKey(tAccount.AccountID) AndAlso (tAccount.PaymentFrequency.ToUpper() <> "")) Then
                Dim bIsConverting As Boolean = False

                ' This reads as (stored = "MNG") = False. Converting therefore means moving into
                ' MNG or MG from any other stored code. Example: stored "M" and selected "mg"
                ' gives True, while stored "MG" and selected "MG" gives False.
                If Me.ddlPaymentFrequency.SelectedValue.ToUpper = "MNG" AndAlso tAccount.PaymentFrequency.ToUpper = "MNG" = False Then
                    bIsConverting = True
                End If
                If Me.ddlPaymentFrequency.SelectedValue.ToUpper = "MG" AndAlso tAccount.PaymentFrequency.ToUpper = "MG" = False Then
                    bIsConverting = True
                End If

                If (bIsConverting) Then
                    ' Takes the newest managed-account row in which this account is the manager.
                    ' AccountID is an Integer, so only digits are placed into the SQL.
                    Dim strSql As String = $"SELECT TOP (1) *  FROM  [tblManagedAccount] (nolock)  where ManagedByAccountId = {tAccount.AccountID}  order by ManagedAccountID desc"
                    Dim _manAccts As cManagedAccount = DataLayerHelper.GetManagedAccountBySql(strSql)
                    ' The managing notice is written only when such a row exists and the manager
                    ' account loads with status "A". dt.Count is the number of accounts that
                    ' GetManagedAccountsBySql returns for that manager.
                    If _manAccts.ManagedAccountID > 0 Then
                        Dim _mgdBy As cAccount = DataLayerHelper.GetAccount(_manAccts.ManagedByAccountId)
                        If (_mgdBy.AccountID > 0) AndAlso (_mgdBy.Status = "A") Then
                            Dim dt As cManagedAccounts = DataLayerHelper.GetManagedAccountsBySql(_mgdBy.AccountID)
                            sbWarnings.AppendLine($"Notice: Payment Fequency for {tAccount.AccountID} Account. {Environment.NewLine} Currently Managing {dt.Count} accounts such as {_mgdBy.AccountID}-{_mgdBy.Name} has been changed.")
                        End If
                    End If

                End If
                ' Fallback notice for any other frequency change on an account created more than
                ' five minutes ago. Example: an account created at 10:00 and saved at 10:03 gets
                ' no notice; saved at 10:06 with "M" changed to "Q", it gets one.
                If sbWarnings.Length = 0 Then
                    If tAccount.CreateDate.AddMinutes(5) < DateTime.Now AndAlso ddlPaymentFrequency.SelectedValue.ToUpper <> tAccount.PaymentFrequency.ToUpper() Then
                        sbWarnings.AppendLine($"Notice: Payment Fequency for {tAccount.AccountID} {Environment.NewLine} from PaymentFrequency {tAccount.PaymentFrequency} to PaymentFrequency {ddlPaymentFrequency.SelectedValue}?")
                    End If
                End If
                ' Records the session flag and stores the account ID with its old frequency. The
                ' check at the top then blocks a second notice for this account, which also keeps
                ' Add from meeting a duplicate key.
                If sbWarnings.Length > 0 Then
                    Session("ScreenContainsPaymentFrequencyWarnings") = True
                    Me._dicWarningPaymentFrequencyOnce.Add(tAccount.AccountID, tAccount.PaymentFrequency.ToUpper())

                    sbWarnings.AppendLine()
                    sbWarnings.AppendLine($"This is just verification information.  Continue with SAVE.")

                End If
            End If
        Catch ex As Exception

        End Try

        'So this is where we are going to share/add the Notice that we are changing 
        'the payment fequency.. 

        'I changed this from showing a Confirmation Screen to just an informational Notice. 
        ' Here is why:
        '1) An employee could be doing limited edits on a sub-account and not the parent. 
        'and we really want to find out what is happening today, warn the user, but not 
        'confirm these values. 
        '2) Or the Employee/Manager is fixing the data to be what is correct. 
        ' - Just point them out.  Give them an opportunity to fix the data.. . 
        If sbWarnings.Length > 0 AndAlso Settings.EnableAccountPaymentFrequencyChangeWarning Then
            ' With the setting off, the notice is still built but never reaches the user, and the
            ' clean-up below runs instead.
            sbErrors.AppendLine(sbWarnings.ToString())

        End If
        ' The quarterly clean-up runs when no notice was built, or when the notice is turned off
        ' by the setting above. On the first save that shows a notice,
        ' returns are left alone; on the repeated save the once-check yields no notice, so they
        ' are adjusted then.
        If sbWarnings.Length = 0 OrElse Not Settings.EnableAccountPaymentFrequencyChangeWarning Then
            SetReturnStatusForQuarterly(tAccount)
        End If


    End Sub
    ''' <summary>
    ''' Does anything only when "Q" is selected. Each active non-quarter-month return in scope is
    ''' tagged and set to "I", then saved one by one.
    ''' </summary>
    Private Sub SetReturnStatusForQuarterly(tAccount As cAccount)
        If Me.ddlPaymentFrequency.SelectedValue.ToUpper = "Q" Then

            ' Only active returns in the current year or later are considered, and the month test
            ' below applies only to the current year. Example in May: a July return this year is
            ' made inactive, an April return this year stays, and a February return next year is
            ' made inactive.
            For Each tr In tAccount.Returns.Where(Function(x) x.ReturnYear >= DateTime.Now.Year AndAlso x.Status = "A")
                If tr.Status = "A" Then
                    ' March, June, September and December returns already fit a quarterly
                    ' schedule, so they are left active.
                    If tr.ReturnMonth = 3 Or tr.ReturnMonth = 6 Or tr.ReturnMonth = 9 Or tr.ReturnMonth = 12 Then
                        Continue For ' already in the Q months
                    Else
                        If tr.ReturnYear > DateTime.Now.Year OrElse tr.ReturnMonth >= DateTime.Now.Month Then
                            'make it inactive. 
                            If Not tr.ConversionFlags.Contains("Monthly to Quarterly") Then
                                tr.ConversionFlags = Truncate(tr.ConversionFlags & "Monthly to Quarterly", 249)
                                tr.Status = "I"
                                tr.Save()
                            End If
                        End If
                    End If
                End If

            Next

        End If

    End Sub
    ''' <summary>
    ''' Returns the collected messages as one string, where an empty string means none were added.
    ''' When redirectPage is True, Response.Redirect ends the response, so the lines after a
    ''' redirect do not run. viewScheduler only chooses the schedule page over the summary page.
    ''' </summary>
    Public Function SaveAccountData(viewScheduler As Boolean, redirectPage As Boolean) As String
        Dim sb As New StringBuilder()

        ' Appending vbNullString turns a Nothing status into an empty string, so Trim cannot fail
        ' and comparisons see the status without padding.
        Me._Account.Status = (Me._Account.Status & vbNullString).Trim()
        Me.VerifyAccountData(sb, Me._Account)


        If Me._Account Is Nothing Then
            ExciseWebGlobal.LogMessage("Error: _Account Is Nothing ", Nothing, TraceEventType.Error, False)
            Throw New System.Exception("EditAccount.aspx.vb _Account Is Nothing")
        End If

        ' The status from before the form is applied. Later steps compare against it to spot a
        ' close, a reopen or a move from active to closed.
        Dim acctOriginalStatus As String = Me._Account.Status
        If IsEmployee() Then
            _Account.PaymentFrequency = Me.ddlPaymentFrequency.SelectedValue.Trim
            _Account.Status = Me.ddlStatus.SelectedValue.Trim

            ' An employee moving an active account to "C" or "LIH", or to a status whose
            ' description contains "living in" (case-sensitive), deactivates its active returns
            ' and stamps today as the close date.
            If acctOriginalStatus = "A" AndAlso (("C" = _Account.Status) Or ("LIH" = _Account.Status) Or _Account.StatusDescription.Contains("living in")) Then
                _Account.DeactivateAllActiveReturns(FENRIZATime.Now.Date)
                _Account.CloseEffectiveDate = FENRIZATime.Now.Date
            End If

            _Account.HasSubAccounts = Me.chkManagement.Checked
            _Account.Suspect = chkSuspect.Checked
            _Account.OneAllownacePerSubAccount = chkOneAllownacePerSubAccount.Checked
            _Account.NotApplyMailInPaymentFS_213_755 = chkMailInPaymentFS_213_755.Checked

            _Account.Community = Me.ddlCommunity.SelectedValue.Trim

            ' The bankruptcy date is copied only when its control is shown, so a hidden control
            ' does not overwrite the stored value.
            If Me.DataLayer.Settings.ShowAuditInformation Then
                Me._Account.BankruptcyStartDate = FENRIZALib.Conversion.CDateFromObj(rdpBankruptcyStartDate.SelectedDate)
            End If
            ' The employee path saves here and again later, after the remaining fields are
            ' applied.
            _Account.Save()
        Else
            'So what if an Owner or a Manager... wants to mark the account as inactive.. . 
            If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") = False Then

            Else
                ' A non-employee status change is refused when the manager lookup returns the
                ' account itself; the configured message then goes into sb, which also stops the
                ' summary-page redirect later. Otherwise the dropdown value is taken. The <> is
                ' case-insensitive, so "a" versus "A" counts as no change.
                If _Account.Status <> ddlStatus.SelectedValue Then

                    'so this could be saying it is going to be changing. 
                    Dim managerAccount As cAccount = DataLayerHelper.GetManagerAccount_MaybeHimself(_Account.AccountID)
                    If _Account.AccountID = managerAccount.AccountID Then
                        If DataLayer.Settings.NotAllowedToChangeAccountStatus.Trim <> String.Empty Then
                            sb.AppendLine(DataLayer.Settings.NotAllowedToChangeAccountStatus)
                        End If

                    Else
                        Me._Account.Status = Me.ddlStatus.SelectedValue
                    End If
                End If
            End If
            ' The close flag forces "C" and deactivates the active returns, whatever the status
            ' dropdown holds.
            If _CloseStatus Then
                _Account.Status = "C"
                _Account.DeactivateAllActiveReturns(FENRIZATime.Now.Date)
            End If
            If Me.Settings.EnableTaxpayerToEditPaymentFreq Then
                _Account.PaymentFrequency = Me.ddlPaymentFrequency.SelectedValue.Trim
            End If
        End If


        ' Index 0 is the "Please select one" entry that PopulateDropdowns inserts, so leaving it
        ' selected keeps the stored preference.
        If Me.Settings.EnableEditFilingPreference And ddlFilingPreference.SelectedIndex > 0 Then
            _Account.FilingPreference = Me.ddlFilingPreference.SelectedValue
        End If
        ' Convert.ToInt32 throws if the selected value is not an integer.
        _Account.BtExemptionId = Convert.ToInt32(Me.ddlBtExemption.SelectedValue)


        Me.SaveCustomFlags(Me._Account)

        Me._Account.Description = Me.txtDescription.Text.Trim()
        Me._Account.Name = Me.txtName.Text.Trim()

        Me._Account.AmandaAccountNumber = Me.txtAmandaNumber.Text.Trim
        Me._Account.FirstRentalDateActivity = FENRIZALib.Conversion.CDateFromObj(Me.rdpFirstRentalDateActivity.SelectedDate)
        ' An empty picker falls back to today, replacing whatever the conversion above produced.
        If IsNothing(Me.rdpFirstRentalDateActivity.SelectedDate) Then
            _Account.FirstRentalDateActivity = DateTime.Today
        End If

        If Me.IsEmployee() Then
            ' rcboUserCodeHidden holds the user code from before the edit and rcboUserCode holds
            ' the current one; both are looked up so a reassignment can be detected.
            Dim uOld As cUser = Me.DataLayer.Globals.Users.GetByUserCodeCustom(Me.rcboUserCodeHidden.Text.Trim())
            Dim uNew As cUser = Me.DataLayer.Globals.Users.GetByUserCodeCustom(Me.rcboUserCode.Text.Trim())


            If (Me._Account IsNot Nothing) AndAlso (uNew IsNot Nothing) AndAlso (uOld IsNot Nothing) Then
                ' Applies only to single-character frequency codes. Example: "Q" qualifies, while
                ' "MG" and "MNG" do not. When both users exist and differ, every account-info
                ' record loaded for the old user is set to "I" and saved.
                If Me._Account.PaymentFrequency.Trim.Length = 1 Then

                    If uNew.UserID > 0 AndAlso uOld.UserID > 0 AndAlso uNew.UserID <> uOld.UserID Then
                        Dim accountInfos As New cAccountInfos(Me.DataLayer.DB, Me.DataLayer.Globals)
                        accountInfos.LoadByUserID(uOld.UserID, "", 0, "A")
                        For Each ai As cAccountInfo In accountInfos
                            ai.Status = "I"
                            ai.Save()
                        Next
                    End If

                End If

            End If
            If uNew IsNot Nothing Then
                Me._Account.UserID = uNew.UserID
            End If

            ' Fixed frequencies work out their return months through FigureMonths, while freeform
            ' frequencies take the months picked in MonthPicker1.
            If Me._Account.PaymentFrequencyFreeform = False Then
                Me._Account.FigureMonths()
            Else
                Me._Account.ReturnMonths = Me.MonthPicker1.SelectedMonths

            End If

            Me.SimpleNoteEditor1.SaveNote()
        End If

        Dim selectedValue As String = TryCast(Session("SelectOptionValue"), String)

        If Me.DataLayer.Settings.AutogenerateReturns Then
            'SO When the account is brought to active. 
            Me._Account.Save()

            ' Returns are generated for active accounts and for accounts that went from "A" to
            ' closed in this save. The regenerate argument is True when return months or frequency
            ' changed, or when that close happened.
            If Me._Account.IsActive OrElse (acctOriginalStatus = "A" AndAlso Me._Account.IsClosed) Then

                Dim adjustedStartDate As DateTime = Nothing


                ' The start date for generated returns is the first rental activity date when that
                ' setting is on, and the current time otherwise.
                If DataLayer.Settings.AutoGenerateUseFirstRentalDate Then
                    adjustedStartDate = Me._Account.FirstRentalDateActivity
                Else
                    adjustedStartDate = FENRIZATime.Now
                End If
                ' In BT-only mode this generation is skipped; those returns are created after the
                ' rental properties are saved further down.
                If Not Me.DataLayer.Settings.BTOnlyNo_R_Returns Then
                    Me._Account.GenerateFutureReturns(adjustedStartDate, Me._Account.HasFieldChanged("ReturnMonths") Or Me._Account.HasFieldChanged("PaymentFrequency") OrElse (acctOriginalStatus = "A" AndAlso Me._Account.IsClosed), True)
                    Me._Account.RecalculateFinancials()

                End If
            End If
        End If
        Me._Account.SetFirstReturnDate()

        ' When the close-date picker has a date, reopening (original status "C" and no longer "C")
        ' clears the date. A date before today closes the account and deactivates returns from
        ' that date. Today or a later date is only stored. Example: on 10 June, picking 1 June
        ' closes the account now, while picking 20 June just records the date.
        If Me.wdcCloseEffectiveDate IsNot Nothing Then
            If Me.wdcCloseEffectiveDate.SelectedDate.ToString().Trim().Length > 0 Then
                If acctOriginalStatus = "C" And _Account.Status <> "C" Then
                    _Account.CloseEffectiveDate = DateTime.MinValue
                Else
                    If wdcCloseEffectiveDate.SelectedDate < FENRIZATime.Now.Date Then
                        _Account.Status = "C"
                        _Account.DeactivateAllActiveReturns(wdcCloseEffectiveDate.SelectedDate)
                        _Account.CloseEffectiveDate = wdcCloseEffectiveDate.SelectedDate
                    Else
                        _Account.CloseEffectiveDate = wdcCloseEffectiveDate.SelectedDate
                    End If
                End If
            Else
                ' An empty picker clears the close date, except when an employee has just closed
                ' the account, so the date stamped near the start of this method is kept.
                If Not (IsEmployee() AndAlso acctOriginalStatus = "A" AndAlso (("C" = _Account.Status) Or ("LIH" = _Account.Status) Or _Account.StatusDescription.Contains("living in"))) Then
                    Me._Account.CloseEffectiveDate = DateTime.MinValue
                End If
            End If
        Else
            Me._Account.CloseEffectiveDate = DateTime.MinValue
        End If

        If Me.wdcStatusDate IsNot Nothing Then
            If Me.wdcStatusDate.SelectedDate.ToString().Trim().Length > 0 Then
                Me._Account.StatusDate = Me.wdcStatusDate.SelectedDate
                ' A status date that differs from wdcStatusDateLevelChange syncs that control and
                ' writes an "ASC" event row holding the new status. An insert failure is only
                ' logged, so the save carries on.
                If wdcStatusDate.SelectedDate <> Me.wdcStatusDateLevelChange.SelectedDate Then
                    wdcStatusDateLevelChange.SelectedDate = wdcStatusDate.SelectedDate
                    'I want to see the lvel of event changes. 
                    Try
                        Dim account_beginStatus_rowCount As Integer = 0

                        Using sqlConn As SqlConnection = New SqlConnection(DataLayer.GetConnection())
                            sqlConn.Open()
                            Dim sql As String = "insert into [tblEventHistory] ([SourceTableId], [SourceTableName], [ReasonCode], [StatusDate],[StatusNew],[ModifyByUserID], [CreateByUserID]) "
                            sql &= " Values(@SourceTableId, @SourceTableName, @Reasoncode,@StatusDate,@StatusNew,@ModifyByUserID, @CreateByUserID)"
                            Using sqlCmd As SqlCommand = New SqlCommand(sql, sqlConn)


                                sqlCmd.Parameters.Add("@SourceTableId", SqlDbType.Int).Value = Me._Account.AccountID
                                sqlCmd.Parameters.Add("@SourceTableName", SqlDbType.NVarChar).Value = "tblAccount"
                                sqlCmd.Parameters.Add("@ReasonCode", SqlDbType.NVarChar).Value = "ASC"
                                sqlCmd.Parameters.Add("@StatusDate", SqlDbType.DateTime).Value = Me.wdcStatusDateLevelChange.SelectedDate
                                sqlCmd.Parameters.Add("@StatusNew", SqlDbType.NVarChar).Value = Me._Account.Status
                                sqlCmd.Parameters.Add("@ModifyByUserID", SqlDbType.Int).Value = DataLayer.CurrentUserID
                                sqlCmd.Parameters.Add("@CreateByUserID", SqlDbType.Int).Value = DataLayer.CurrentUserID

                                account_beginStatus_rowCount = sqlCmd.ExecuteNonQuery()
                            End Using
                        End Using

                    Catch ex As Exception
                        ExciseWebGlobal.LogMessage("The status change of account " & Me._Account.AccountID & " was not recorded in tblEventHistory.", ex, TraceEventType.Error, False)

                    End Try


                End If

            End If
        End If

        ' Final save of every field applied above. The rental properties are saved afterwards and
        ' may add messages to sb.
        Dim retval As Integer = Me._Account.Save()
        Dim numbSavedRentalProperties As Integer = Me.RentalPropertyEdit1.SavePropertyData(sb)

        'IMPORTANT:  OK one thing is you can add or subtract units at a certain point in time.
        'If you have a return file for that time frame then you have to adjust that return file. 

        If Me.DataLayer.Settings.BTOnlyNo_R_Returns Then
            Dim workingDateTime = RentalPropertyEdit.GetTheWorkingDateTime()
            ' An empty hidden value becomes "0" so Convert.ToInt32 does not throw.
            hdnNewRentalPropertyIDAdded.Value = If(hdnNewRentalPropertyIDAdded.Value = "", "0", hdnNewRentalPropertyIDAdded.Value)
            RentalPropertyEdit.CreateTheBtReturns(Me._Account, workingDateTime, False, "LF", RentalPropertyEdit1.hdnIsNumberUnitsChange.Value, hdnIsLOBAdded.Value, Convert.ToInt32(hdnNewRentalPropertyIDAdded.Value))
        End If
        ' Closed, "I", "LIH", or a description containing "living in" (lower-cased here, so any
        ' case matches) sets all of the account's rental properties inactive.
        If Me._Account.IsClosed Or Me._Account.Status = "I" Or Me._Account.Status = "LIH" Or Me._Account.StatusDescription.ToLower.Contains("living in") Then
            Dim rpp As New cRentalProperties(Me.DataLayer.DB, Me.DataLayer.Globals)
            rpp.SetAllRentalPropertiesToInactive(Me._Account.ID)

        End If


        Me.StillActiveUserMessage(Me._Account)


        ' Without summary settings in the session, a redirect happens even when sb holds messages:
        ' to the home page when no admin user is active, otherwise to AccountSummary. With
        ' settings, MasterUserID is updated and a redirect happens only when sb is empty.
        Dim ass As AccountSummary.SummaryViewSettings = Session("AccountSummaryData")

        If ass Is Nothing Then

            If ExciseWebGlobal.ActiveAdminUserID = 0 And redirectPage Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage())

            ElseIf redirectPage Then
                Response.Redirect("~/AccountSummary.aspx")
            End If
        Else

            If Me._Account IsNot Nothing Then
                ass.MasterUserID = Me._Account.UserID
            Else
                'OK WHEN we do default to 0 ... this is we could be viewing data
                'for a subuser..  we would want to still diplay that user's accounts. 
                If (IsEmployee() OrElse (ExciseWebGlobal.CurrentUser().IsSubUser AndAlso Not IsEmployee)) AndAlso ExciseWebGlobal.ActiveAdminUserID > 0 Then
                    ass.MasterUserID = ExciseWebGlobal.ActiveAdminUserID
                End If

            End If
            If sb.Length = 0 Then
                If viewScheduler And redirectPage Then
                    Response.Redirect("~/AccountSchedule.aspx?AccountID=" + Me._Account.AccountID.ToString())
                ElseIf redirectPage Then
                    ' GenerateQuery keeps the summary view's settings in the redirect URL.
                    Response.Redirect("AccountSummary.aspx" & IIf(ass Is Nothing, "", ass.GenerateQuery()).ToString)
                End If
            End If


        End If


        ' Reached only when no redirect took place, so the flag is set only when the page stays.
        Session("saved") = "true"
        Return sb.ToString

    End Function
    ''' <summary>
    ''' Fills the status, frequency, community, filing-preference, exemption and property lists, and
    ''' shows or enables them by role and settings.
    ''' </summary>
    Private Sub PopulateDropdowns()
        Dim dl As FENRIZA.Excise.Remoting.ExciseDataLayer = Me.DataLayer

        ' The status list always includes the account's current status. Other statuses are added
        ' only when the user has the right "EditAccount_" plus that code, and the Any check keeps
        ' a code from being added twice.
        If (IsEmployee() Or RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "")) Then
            PopulateDropDown(ddlPaymentFrequency, _Account.GlobalClass.PaymentFrequencies.GetSortedDataTable(), "Code", "Description")
            PopulateDropDown(Me.ddlCommunity, _Account.GlobalClass.Communities.GetSortedDataTable(), "CommunityCode", "Description")
            Dim dt = _Account.GlobalClass.Lookups.AccountStatus
            Me.ddlStatus.Visible = True
            Me.btnMarkInactive.Visible = False

            For Each row As DataRow In dt.Rows
                If String.Compare(_Account.Status, row.Item("Code").ToString(), True) = 0 Then
                    Dim li As New ListItem(row.Item("Description").ToString(), row.Item("Code").ToString())
                    Me.ddlStatus.Items.Add(li)
                Else
                    If ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditAccount_" + row.Item("Code").ToString()) Then
                        Dim li As New ListItem(row.Item("Description").ToString(), row.Item("Code").ToString())
                        If Not Me.ddlStatus.Items.Cast(Of ListItem).Any(Function(x) x.Value = row.Item("Code").ToString()) Then
                            Me.ddlStatus.Items.Add(li)
                        End If

                    End If
                End If

            Next

            Me.lblPaymentFrequency.Visible = True
            Me.trPayFreq.Visible = True


        Else
            ' Other users cannot change management, and they see the frequency dropdown only when
            ' the taxpayer-edit setting is on.
            Me.chkManagement.Enabled = False

            If Settings.EnableTaxpayerToEditPaymentFreq = False Then
                Me.ddlPaymentFrequency.Visible = False
                Me.lblPaymentFrequency.Visible = False

            Else

                trPayFreq.Visible = True
                Me.lnkAccountSchedule.Visible = False
                Me.ddlPaymentFrequency.Visible = True
                ' For non-employees with the county-name check and not in BT-only mode, the
                ' dropdown is disabled when the status is "A", "C" or "I" and enabled for any
                ' other status. Example: "A" gives disabled, while "LIH" gives enabled.
                If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower.Contains("vellelor") AndAlso DataLayer.Settings.BTOnlyNo_R_Returns = False Then
                    If Not (_Account.Status <> "A" AndAlso _Account.Status <> "C") OrElse _Account.Status = "I" Then
                        ddlPaymentFrequency.Enabled = False
                    Else
                        ddlPaymentFrequency.Enabled = True
                    End If
                Else
                    ddlPaymentFrequency.Enabled = True
                End If
                PopulateDropDown(ddlPaymentFrequency, _Account.GlobalClass.PaymentFrequencies.GetSortedDataTable(), "Code", "Description")
            End If

            ' The close button follows the public-close setting. It is enabled only for an active
            ' account, which also gets a confirmation prompt.
            Me.btnMarkInactive.Visible = Me.DataLayer.Settings.AllowPublicToCloseAccounts
            If Me.btnMarkInactive.Visible Then
                If Me._Account IsNot Nothing Then
                    Me.btnMarkInactive.Enabled = _Account.IsActive
                    If _Account.IsActive Then
                        WebUtils.AddConfirmToControl(Me.btnMarkInactive, "Are you sure you want to close this account?  Only the governmental employees may reopen an account once closed.")
                    End If
                Else
                    Me.btnMarkInactive.Enabled = False

                End If

            End If

            Me.ddlStatus.Visible = True
        End If

        Me.trFilingPreference.Visible = True

        PopulateDropDown(Me.ddlFilingPreference, _Account.GlobalClass.Lookups.FilingPreferences, "Code", "Description")
        Me.ddlFilingPreference.Items.Insert(0, New ListItem("Please select one", Nothing))

        ' With this setting at "1", the preference is forced to "OC" and the control is greyed out
        ' and disabled.
        If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then
            If (Account.FilingPreference <> "OC") Then
                Account.FilingPreference = "OC"
            End If
            Me.trOneAllownacePerSubAccount.Visible = False
            ddlFilingPreference.Attributes.Add("style", "background-color:Grey")
            ddlFilingPreference.Enabled = False
        End If

        ' Normalizes the preference to upper case; anything other than OC or PC becomes empty. A
        ' value missing from the list is ignored by the swallowed exception below.
        _Account.FilingPreference = _Account.FilingPreference.NullSafeTrimToUpper
        If _Account.FilingPreference <> "OC" AndAlso _Account.FilingPreference <> "PC" Then
            _Account.FilingPreference = String.Empty
        End If

        Try
            Me.ddlFilingPreference.SelectedValue = _Account.FilingPreference
        Catch ex As Exception

        End Try
        PopulateDropDownAccountFlags()
        PopulateDropDownBtExemption()

        Me.ddlBtExemption.SelectedValue = _Account.BtExemptionId.ToString

        ' Properties are reloaded and sorted before binding. A "Select" entry with value "0" goes
        ' first, and the export button is shown only when the dropdown is.
        _Account.RentalProperties.Refresh()
        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
        Me.ddlProperties.DataSource = Me._Account.RentalProperties
        Me.ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
        Me.ddlProperties.DataValueField = "RentalPropertyID"
        Me.ddlProperties.DataBind()
        Me.ddlProperties.Items.Insert(0, New ListItem("Select", "0"))
        Me.ddlProperties.SelectedIndex = 0
        Me.ddlProperties.Visible = _Account.RentalProperties.Count > 0
        btnPropertiesExport.Visible = ddlProperties.Visible
        ' Reselects the current property when one is set; if its ID is not in the list, the
        ' exception is swallowed and the index stays at "Select".
        If _CurrentRentalProperty > 0 Then
            Try
                ddlProperties.SelectedValue = _CurrentRentalProperty.ToString()
                _CurrentPropertyDDLIndex = ddlProperties.SelectedIndex
            Catch ex As Exception

            End Try

        End If

        'Here is the deal: If you set a value to a drop list 
        'and the drop list does not have the value. 
        'It just defaults to the first item 
        'That is messing up a value that could change the important 
        'values of the return and how much tax you are

        SetDropListOrTheyWillDefaultToFirstEntry()

    End Sub
    ''' <summary>
    ''' Managing accounts get a count label, a tooltip that lists "ID: Name" lines, the subaccount
    ''' link and the override link, plus a "Managed By" line when they have managers of their own.
    ''' Other accounts get only the managed-by listing.
    ''' </summary>
    Private Sub InitManagedInfo()
        Dim bIsEmployee As Boolean = IsEmployee()
        If _Account.HasSubAccounts Then
            spanManagedBy.Visible = False
            spanManages.Visible = True
            lblManagedByLeft.Text = "Managed Accounts:"
            ' The plural "s" is dropped only when the count is exactly 1. Example: 1 gives
            ' "Managing 1 subaccount" and 3 gives "Managing 3 subaccounts".
            lblManaging.Text = "Managing " & _Account.ManagedAccounts.Count & " subaccount" & IIf(_Account.ManagedAccounts.Count = 1, "", "s").ToString

            Dim sbManaging As New StringBuilder
            For Each ma As cAccount In _Account.ManagedAccounts
                If sbManaging.Length > 0 Then
                    sbManaging.Append(vbCrLf)
                End If
                sbManaging.Append(ma.ID.ToString())
                sbManaging.Append(": ")
                sbManaging.Append(ma.Name)
            Next
            If sbManaging.Length > 0 Then
                lblManaging.ToolTip = "Managing:" & vbCrLf & sbManaging.ToString()
            Else
                lblManaging.ToolTip = "No Accounts Marked to be managed."
            End If

            hlShowManagedAccountNames.NavigateUrl = "~/SubaccountInfo.aspx?id=" & _Account.ID
            hlShowManagedAccountNames.Visible = True

            If _Account.ManagerAccounts.Count > 0 Then
                spanManagedBy.InnerHtml = "Managed By: " & _Account.GetManagementListingHTML()
                spanManagedBy.Visible = True
            End If
            ' Taken together, these two lines leave the override link visible for every managing
            ' account.
            hlManagedAccountOverride.Visible = False
            hlManagedAccountOverride.Visible = True
            hlManagedAccountOverride.NavigateUrl = "~/Admin/ManagedAccountOverride.aspx?id=" & _Account.ID
            ' An existing override turns the link red and labels it "Overridden"; otherwise it is
            ' blue and labelled "Manage Override".
            If ManagedAccountOverride.IsManagedAccountOverride(_Account.ID) Then
                hlManagedAccountOverride.ForeColor = Drawing.Color.Red
                hlManagedAccountOverride.Text = "Overridden"
            Else
                hlManagedAccountOverride.ForeColor = Drawing.Color.Blue
                hlManagedAccountOverride.Text = "Manage Override"
            End If
        Else
            lblManagedByLeft.Text = "Managed By:"

            Dim iAccountID As Integer = 0
            Dim strMgdByName As String = ""

            spanManagedBy.InnerHtml = _Account.GetManagementListingHTML()

            spanManages.Visible = False
            spanManagedBy.Visible = True

        End If
    End Sub


End Class
