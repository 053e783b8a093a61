Option Compare Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA
Imports FENRIZA.Excise.Remoting
''' <summary>
''' Web page code-behind that lists the license fees a user still owes and lets employees edit
''' penalties and fees or add extra fee rows. It then takes payment by paper check, cash, prior
''' credit, voucher, e-check, pin pad or credit card, and records it through
''' cLicense.MakeLicensePayment. Option Compare Text applies to the whole file, so every string
''' comparison with = or &lt;&gt; here ignores letter case; examples are the FEE4/FEE5 code tests
''' and the snapshot key comparison.
''' </summary>
Public Class RenewLicense
    Inherits Page
    ''' <summary>
    ''' Employee-added fee rows kept in Session("ExtraFees") between requests. Page_Load reloads the
    ''' list first, the add and remove handlers write it back, and SubmitPayment appends it to the
    ''' rows it charges. The session entry is cleared after MakeLicensePayment is called.
    ''' </summary>
    Protected Property ExtraFees As List(Of cLicenseStatus)

#Region " Private Members "
    Private _Return As cReturn = Nothing


    ''' <summary>
    ''' Highest returnyear among the rows bound in Page_Load. ASP.NET raises Load before postback
    ''' control events, so the value is set before AddFeeButton_Click stamps it on a new extra fee.
    ''' </summary>
    Private _maxYear As Integer
    ''' <summary>
    ''' Running total for the Repeater2 footer. It starts at 0 on each request because a new page
    ''' instance handles every request.
    ''' </summary>
    Dim TotalRpt2 As Decimal = 0
#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included. Each run rebuilds the candidate fee rows through
    ''' BindFeesGrid, which also rewrites stored license detail rows, then refreshes the labels, the
    ''' employee-only sections and the totals.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' TryCast gives Nothing when the session holds no list, and BindFeesGrid and SubmitPayment
        ' both test for Nothing before appending.
        ExtraFees = TryCast(Session("ExtraFees"), List(Of cLicenseStatus))
        PaymentSelection1.License = True
        UserPaymentOptions1.License = True
        ' Once the payment flag is in the session, any postback is sent to the account summary
        ' before fees are rebuilt or payment handlers run. Response.Redirect with one argument
        ' ends the response, so the Exit Sub is only a guard.
        If IsPostBack AndAlso Not IsNothing(Session("MadeSuccessfulPayment")) Then
            Session("PrintLicenseNow") = Nothing
            Response.Redirect("~/AccountSummary.aspx")
            Exit Sub
        End If

        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        ' Without a session user id the page falls back to user id "0". The account query and the
        ' candidate search below then run for that id, and an error message is shown.
        If Session("LicenseUserId") Is Nothing Then
            lblErrorText.Text = "LicenseUserId not passed"
            txtUserId.Text = "0"
        Else
            txtUserId.Text = Session("LicenseUserId").ToString
        End If

        Dim account As cAccount = New cAccount(dl.DataBase, dl.Globals)
        ' Loads the first active account for the user id held in txtUserId. hdnAcctNum is filled
        ' only when the loaded AccountID is positive.
        account.Load(String.Format("Select top(1) * from tblAccount (nolock) where userid={0} and STATUS='A' ", txtUserId.Text))

        lblAccountInfo.Text = account.Name

        If account.AccountID > 0 Then hdnAcctNum.Value = account.AccountID.ToString

        ' Appends the exemption description to the account name only when the account references
        ' an exemption id above 0.
        If account.BtExemptionId > 0 Then
            Dim bte As New cBtExemption(dl.DataBase, dl.Globals)
            bte.Load(String.Format("Select top(1) * from tblBtExemption (nolock) where BtExemptionid={0} ", account.BtExemptionId))
            lblAccountInfo.Text &= " - " & bte.Descrption
        End If

        ' Before the configured payment start date this only adds a message and the grid is still
        ' built. btnSubmit_Click repeats the date test and refuses to pay.
        If dl.Settings.DatePaymentsMayBegin.Date > Date.Now.Date Then
            lblErrorText.Text &= "The system is setup for review and cannot accept payments at this time. "
        End If


        ' BindFeesGrid computes the candidate rows, binds Repeater1 to them and returns the same
        ' list. The totals and labels below all use that list.
        Dim lstLicenseStatusNeeded = BindFeesGrid()

        ' With no rows the user is redirected, so the code below only runs with at least one row;
        ' _maxYear's Max call therefore never sees an empty list.
        If lstLicenseStatusNeeded.Count = 0 Then
            lblErrorText.Text &= "There are no outstanding licenses to be paid. "
            Response.Redirect("~/AccountSummary.aspx")
            Exit Sub
        End If

        '-- Get the max year to provide the starting return year of new business tax returns
        _maxYear = lstLicenseStatusNeeded.Max(Function(x) x.returnyear)

        Dim isEmployee = ExciseWebGlobal.IsEmployee()
        ' Both fee-editing sections are shown only when the current user is an employee.
        additionalFeesSection.Visible = isEmployee
        addFeeSection.Visible = isEmployee

        '-- Set up the fees dropdown for employees only
        If isEmployee AndAlso lstLicenseStatusNeeded.Count > 0 AndAlso FeesDropDown.Items.Count = 0 Then
            ' Binding happens only while the dropdown is empty. On postbacks the items and the
            ' employee's selection restored from view state are kept.
            FeesDropDown.DataSource = dl.Globals.FeeTypes
            FeesDropDown.DataTextField = "FeeTypeDescription"
            FeesDropDown.DataValueField = "FeeTypeID"
            FeesDropDown.DataBind()
        End If

        txtIsEmployee.Text = isEmployee.ToString
        ' Acts only on the first request; on postbacks the distribution date the user picked stays
        ' as it is.
        ManageDistributionDate(lstLicenseStatusNeeded)

        If lstLicenseStatusNeeded.Count = 0 Then
            lblErrorText.Text &= "There is no business tax required for this user."
        Else
            lblUserName.Text = lstLicenseStatusNeeded(0).Username
        End If

        RecalcTotalAmountDue(lstLicenseStatusNeeded)

        ' Becomes "True" whenever at least one row is due, which is always the case once the
        ' redirect above has been passed.
        txtRetrunIsEditable.Text = (False).ToString
        If lstLicenseStatusNeeded.Count > 0 Then
            txtRetrunIsEditable.Text = (True).ToString
        End If

        ' The account lock is only reported here. SubmitPayment checks the flag again for each
        ' row's account and refuses payment.
        If DataLayerHelper.DoesAccountHaveLockedFlag(account.AccountID) Then
            lblErrorText.Text &= "This account is locked from payment.  "
        End If

        ' The panel and label are shown only when some step above wrote non-blank error text.
        pnlErrorText.Visible = Not String.IsNullOrWhiteSpace(lblErrorText.Text)
        lblErrorText.Visible = Not String.IsNullOrWhiteSpace(lblErrorText.Text)

    End Sub

    ''' <summary>
    ''' On the first request, non-employees have the as-of date, explanation and distribution-date
    ''' controls hidden. Employees see the AsOfDate of the first row's return and get a default
    ''' distribution date. The loop exits after its first pass, so only lstLicenseStatusNeeded(0) is
    ''' used.
    ''' </summary>
    Private Sub ManageDistributionDate(lstLicenseStatusNeeded As List(Of cLicenseStatus))
        If IsPostBack Then Exit Sub
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        If lstLicenseStatusNeeded.Count > 0 Then
            If Not ExciseWebGlobal.IsEmployee Then
                idAsOfDateReadOnly.Attributes.Add("style", "display:none")
                idExplain.Attributes.Add("style", "display:none")
                lblPostmarkDateForDistribution.Attributes.Add("style", "display:none")
                ' Hiding is done with an inline display:none style rather than Visible = False, so
                ' the controls still render and post back. SubmitPayment reads
                ' rdpDistributionDate.SelectedDate for every user.
                rdpDistributionDate.Attributes.Add("style", "display:none")
            Else
                For Each itemOfList In lstLicenseStatusNeeded
                    Dim ReturnLocal As cReturn = DataLayerHelper.GetReturnById(itemOfList.ReturnId)
                    idAsOfDateReadOnly.Text = String.Format("Return {0} AsOfDate ", ReturnLocal.ReturnID) & ReturnLocal.AsOfDate.Date.ToString("MM/dd/yyyy")
                    ' The default distribution date is the start of the data layer's current
                    ' accounting period. rdpDistributionDate_SelectedDateChanged snaps later picks
                    ' to a period start the same way.
                    rdpDistributionDate.SelectedDate = dl.CurrentAccountingDate.StartTime.Date
                    Exit For
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Per-row setup for Repeater1. For employees, regular rows get editable, auto-posting penalty
    ''' and fee inputs, and rows whose description label contains "**" are locked. Extra fee rows,
    ''' and all rows for non-employees, keep whatever state the markup gives the inputs.
    ''' </summary>
    Protected Sub pnlSelectAccountsToPay_DataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        ' Header, footer and separator items have no data item and are skipped.
        If e.Item.DataItem Is Nothing Then Exit Sub

        Dim txtPenalty As Infragistics.WebUI.WebDataInput.WebCurrencyEdit = CType(e.Item.FindControl("txtPenaltyAmountCol"), Infragistics.WebUI.WebDataInput.WebCurrencyEdit)
        Dim txtFee As Infragistics.WebUI.WebDataInput.WebCurrencyEdit = CType(e.Item.FindControl("txtFeeAmountCol"), Infragistics.WebUI.WebDataInput.WebCurrencyEdit)
        ' ItemDataBound fires after the item's own data binding, so this label already holds the
        ' row description. For FEE4/FEE5 rows that description carries the "**" prefix added in
        ' BindFeesGrid.
        Dim lblRptDesc As Label = CType(e.Item.FindControl("lblRptDescLicense"), Label)

        Dim ls As cLicenseStatus = CType(e.Item.DataItem, cLicenseStatus)

        'If employee, allow to modify Penalty amount
        If ExciseWebGlobal.IsEmployee AndAlso Not ls.ExtraFee AndAlso Not lblRptDesc.Text.Contains("**") Then
            txtPenalty.Enabled = True
            txtPenalty.ReadOnly = False
            ' AutoPostBack makes each edit post back. Page_Load then calls BindFeesGrid, whose
            ' EmployeeModifiedScreenValues call copies the typed amounts onto the rebuilt rows
            ' before rebinding, and the totals are recalculated from them.
            txtPenalty.AutoPostBack = True
            txtFee.Enabled = True
            txtFee.ReadOnly = False
            txtFee.AutoPostBack = True
            ' fee4 and fee5 are for return only (not renewal) 
            ' so add "**" in the beginning of Description to easily identify in the renewals
            ' IMPORTANT: Returns in RDCReturn file are both with and without "**" (because they need this info for calculations)
        ElseIf ExciseWebGlobal.IsEmployee AndAlso Not ls.ExtraFee AndAlso lblRptDesc.Text.Contains("**") Then
            ' Disable is Report 1 and ** because this is RDCReturn license row that it's self generated
            txtPenalty.Enabled = False
            txtPenalty.ReadOnly = True
            txtFee.Enabled = False
            txtFee.ReadOnly = True
        End If


    End Sub

    Private Function BindFeesGrid() As List(Of cLicenseStatus)
        ' Uses "LF" returns, active accounts only and no payment id. This call also rewrites the
        ' stored license detail rows and may save a new snapshot, so every page load and every fee
        ' add or remove writes to the database.
        Dim lstLicenseStatusNeeded = GetCandidatesForNewLicense(Convert.ToInt32(txtUserId.Text), ExciseWebGlobal.GetDataLayer(), "LF", True, 0)
        Dim RentalPropertyStatus = 0
        If lstLicenseStatusNeeded.Count > 0 Then
            RentalPropertyStatus = lstLicenseStatusNeeded(0).RentalPropertyId
        End If

        '-- Add any extra fees
        If ExtraFees IsNot Nothing Then lstLicenseStatusNeeded.AddRange(ExtraFees)

        Dim lstLicenseStatusNeededWithFee4Fee5 As New List(Of cLicenseStatus)
        For Each ls As cLicenseStatus In lstLicenseStatusNeeded
            ' Marks return-derived FEE4/FEE5 rows with a "** " prefix.
            ' pnlSelectAccountsToPay_DataBound looks for "**" to lock those rows. Because of
            ' Option Compare Text, lower-case codes match too.
            If ls.FeeCode = "FEE4" OrElse ls.FeeCode = "FEE5" Then
                ls.DepartmentOrClassificationDescription = "** " & ls.DepartmentOrClassificationDescription
            End If
            lstLicenseStatusNeededWithFee4Fee5.Add(ls)
        Next

        ' Set values to textboxes with employee modified Screen Values
        EmployeeModifiedScreenValues(lstLicenseStatusNeeded)
        Repeater1.DataSource = lstLicenseStatusNeeded
        Repeater1.DataBind()
        Return lstLicenseStatusNeeded
    End Function

    ''' <summary>
    ''' Pairs each repeater row with a list item by RentalPropertyId (hidden lblId) and returnyear
    ''' (lblYear), then copies the row's Penalty and FeeAmount onto that item. For example, a row
    ''' with lblId 12 and year Y updates the first item with property 12 and year Y. Rows with id 0,
    ''' such as the FEE4/FEE5 rows, are skipped, and extra fees are never overwritten.
    ''' </summary>
    Private Sub EmployeeModifiedScreenValues(ByVal lstLicenseStatusNeeded As List(Of cLicenseStatus))
        ' Setting of values to textboxes with employee modified Screen Values
        If Repeater1.Items.Count > 0 Then
            If ExciseWebGlobal.IsEmployee Then ' Only employee can modify
                ' one repeater row at a time
                For Each row As RepeaterItem In Repeater1.Items
                    Dim txtPenalty As Infragistics.WebUI.WebDataInput.WebCurrencyEdit = CType(row.FindControl("txtPenaltyAmountCol"), Infragistics.WebUI.WebDataInput.WebCurrencyEdit)
                    Dim txtFee As Infragistics.WebUI.WebDataInput.WebCurrencyEdit = CType(row.FindControl("txtFeeAmountCol"), Infragistics.WebUI.WebDataInput.WebCurrencyEdit)

                    Dim lblYear As Label = CType(row.FindControl("lblYear"), Label)
                    Dim lblId As HiddenField = CType(row.FindControl("lblId"), HiddenField)
                    If Convert.ToInt32(lblId.Value) = 0 Then
                        Continue For
                    End If
                    ' FirstOrDefault takes only the first match. If two rows share the same
                    ' property and year, both write to the same item and the later row's values
                    ' win.
                    Dim rlicstatusOne As cLicenseStatus = lstLicenseStatusNeeded.FirstOrDefault(Function(x) x.RentalPropertyId = Convert.ToInt32(lblId.Value) AndAlso x.returnyear = Convert.ToInt32(lblYear.Text))

                    If rlicstatusOne IsNot Nothing AndAlso Not rlicstatusOne.ExtraFee Then
                        rlicstatusOne.Penalty = txtPenalty.ValueDecimal
                        rlicstatusOne.FeeAmount = txtFee.ValueDecimal
                    End If
                Next row
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the account's LF returns with status A or B that carry a positive Fee4 or Fee5 amount,
    ''' oldest ReturnID first. GetCandidatesForNewLicense turns each of them into FEE4/FEE5 rows.
    ''' </summary>
    Public Function GetReturn(ByVal parAcctID As Integer) As cReturns
        Dim sqltext = String.Format("select * From tblReturn WITH(NOLOCK) where accountid = {0} " &
                                    "And (Status = 'A' OR Status='B') and (Returntype='LF') and ((Fee4Amount>0) or (Fee5Amount>0)) " &
                                    "order by returnid asc ", parAcctID)
        Dim Returns = DataLayerHelper.GetReturnsSql(sqltext)

        Return Returns
    End Function

    ''' <summary>
    ''' Depth-first search that checks Root itself, then each child subtree in order, and returns
    ''' the first control whose ID matches, or Nothing. Under Option Compare Text the ID match
    ''' ignores case, and VB string equality treats a Nothing ID as an empty string.
    ''' </summary>
    Public Shared Function FindControlRecursive(ByVal Root As Control, ByVal Id As String) As System.Web.UI.Control

        If Root.ID = Id Then
            Return Root
        End If

        For Each ctl As Control In Root.Controls
            Dim foundCtl As Control = FindControlRecursive(ctl, Id)
            If foundCtl IsNot Nothing Then
                Return foundCtl
            End If
        Next

        Return Nothing
    End Function


    '-- Retrieve all accessible RentalProperty's for the User that do not have a
    '-- License_Status of "Active" meaning they still have a valid Business Tax License
    Public Function GetCandidatesForNewLicense(ByVal userid As Integer, ByVal dl As ExciseDataLayer, ByVal returnType As String, ByVal activeAccountsOnly As Boolean, Optional ByVal paymentId As Integer = 0) As List(Of cLicenseStatus)

        Dim LicenseStatusCollection As New cLicense

        Dim lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear As New List(Of cLicenseStatus)
        ' The list passed in is what the rest of the method treats as the youngest snapshot. It is
        ' both matched against the current values and compared for changes at the end.
        LicenseStatusCollection.PendingLicenseYoungestSnapshot(dl, userid, returnType, False, activeAccountsOnly, lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear)

        Dim LicenseStatusCurrentValues = LicenseStatusCollection.PendingLicenseByAccountidListWithFeesCurrent(dl, userid, returnType, False, activeAccountsOnly)
        Dim AccountidChangedCurrentAccountId As Integer = 0
        Dim oldLicenseBeginDate As DateTime = Nothing
        Dim lstMergedList As New List(Of cLicenseStatus)
        ' With no current values, the merged list starts as the snapshot list object itself, not
        ' as a copy of it.
        If LicenseStatusCurrentValues.Count = 0 Then 'zz we assume that all versions are already snapshotted
            lstMergedList = lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear
        End If

        ' Used only as a set of the rental property ids present in the current values; the stored
        ' value is always 0.
        Dim rentalPropertyMatched As New Dictionary(Of Integer, Integer)
        For Each CurrentItem As cLicenseStatus In LicenseStatusCurrentValues

            If Not rentalPropertyMatched.ContainsKey(CurrentItem.RentalPropertyId) Then
                rentalPropertyMatched.Add(CurrentItem.RentalPropertyId, 0)
            End If

            ' A DateTime set to Nothing equals DateTime.MinValue, so this test is true until a
            ' real date is loaded. The date comes from the earliest RDCLicenseBeginDate among the
            ' first current item's account's rental properties.
            If oldLicenseBeginDate = Nothing Then
                Dim sql111 As String = String.Format("Select top(1) * from tblRentalproperty (nolock) where accountid={0}  order by [RDCLicenseBeginDate] asc", CurrentItem.Accountid)
                Dim oneRentalProperty = DataLayerHelper.GetRentalPropertyBySql(sql111)
                oldLicenseBeginDate = oneRentalProperty.RDCLicenseBeginDate

            End If

            Dim IsOk As Boolean = False
            ' Every snapshot item is checked against each current item. A rental property query
            ' runs on every pass, and snapshot begin dates are adjusted in place.
            For Each historyItem As cLicenseStatus In lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear
                Dim sql111 As String = String.Format("Select top(1) * from tblRentalproperty (nolock) where rentalpropertyid={0}", historyItem.RentalPropertyId)
                Dim oneRentalProperty = DataLayerHelper.GetRentalPropertyBySql(sql111)
                ' Raises a snapshot row's begin date to its property's RDCLicenseBeginDate and
                ' never lowers it.
                If historyItem.LicenseBeginDate < oneRentalProperty.RDCLicenseBeginDate Then
                    historyItem.LicenseBeginDate = oneRentalProperty.RDCLicenseBeginDate
                End If

                ' The Year > 1950 test skips unset dates. A snapshot row that begins before the
                ' account's earliest property begin date has its snapshot and detail rows deleted,
                ' and its account is remembered for the return cleanup below.
                If historyItem.LicenseBeginDate.Year > 1950 AndAlso historyItem.LicenseBeginDate < oldLicenseBeginDate Then
                    AccountidChangedCurrentAccountId = historyItem.Accountid
                    Dim sql1111 As String = String.Format("delete tblLicenseStatusDetailSnapshot where LicenseStatusDetailid={0} ", historyItem.LicenseStatusDetailID)
                    dl.DataBase.ExecuteNonQuery(sql1111)
                    sql1111 = String.Format("delete tblLicenseStatusDetail where LicenseStatusDetailId={0} ", historyItem.LicenseStatusDetailID)
                    dl.DataBase.ExecuteNonQuery(sql1111)
                Else
                    ' if penalty >0 and you snapshooted than you must create additional snapshoot after payments
                    If Not historyItem.CurrentLicenseLOBUnitsMayChange Then
                        ' A snapshot row replaces the current row only when its units cannot
                        ' change, its LOB ids match and TotalPaid is equal. The first such row
                        ' wins because of Exit For.
                        If CurrentItem.SnapshotByIds = historyItem.SnapshotByIds Then  ' LOB and LOBUnits are the same

                            If CurrentItem.TotalPaid = historyItem.TotalPaid Then
                                ' for paymnttotal =0 no sense to do historty(old=current)=current
                                IsOk = True
                                lstMergedList.Add(historyItem)
                                Exit For
                            End If
                        End If


                    End If

                End If
            Next
            ' A current row with no matching snapshot row is kept only when its rental property
            ' status is "A"; otherwise it is left out.
            If Not IsOk Then
                If CurrentItem.RentalPropertyStatus = "A" Then
                    lstMergedList.Add(CurrentItem)
                End If
            End If
        Next
        ' ToList iterates over a copy because lstMergedList can be the very same list object, and
        ' adding to a list while enumerating it throws.
        For Each itemNotMatched As cLicenseStatus In lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear.ToList()

            If Not rentalPropertyMatched.ContainsKey(itemNotMatched.RentalPropertyId) Then
                ' Snapshot rows for properties absent from the current values are kept, except
                ' FEE4/FEE5 rows, which are rebuilt from returns further down.
                If Not itemNotMatched.FeeCode = "FEE4" And Not itemNotMatched.FeeCode = "FEE5" Then 'zz added restriction for feecode fee4 fee5
                    lstMergedList.Add(itemNotMatched)
                End If
            End If
        Next

        'zz delete in tblrenturn to be sutupperte
        If AccountidChangedCurrentAccountId > 0 Then

            Dim sql As String = "
            delete r
            from tblreturn r
            where r.accountid = __accountid__ and r.returnyear not in  (select returnyear from [tblLicenseStatusDetail] where accountid = __accountid__)"

            ' Both placeholders are replaced with the same integer text.
            sql = sql.Replace("__accountid__", AccountidChangedCurrentAccountId.ToString)
            dl.DataBase.ExecuteNonQuery(sql)

        End If

        'zz add retainedearning
        Dim lstExtraFromRetainedEarnings As New List(Of cLicenseStatus)
        Dim accountid As Integer = 0
        If lstMergedList.Count > 0 Then
            ' The FEE4/FEE5 rows below are attached to the first merged row's account.
            accountid = lstMergedList(0).Accountid
        End If

        If accountid > 0 Then

            ' Applies only when the BTOnlyNo_R_Returns setting is on and the county name contains
            ' the fixed name, compared in lower case. Each qualifying return gives up to two rows.
            ' For example, Fee4Amount 25 with Fee5Amount 0 gives one FEE4 row with FeeAmount 25,
            ' one unit and RentalPropertyId 0.
            If dl.Settings.BTOnlyNo_R_Returns AndAlso dl.Settings.CountyName.ToLower.Contains("vellelor") Then
                Dim Returns As New cReturns

                Returns = GetReturn(accountid)
                If Returns.Count >= 1 Then
                    For Each json In Returns
                        Dim licenseStatus4 As New cLicenseStatus
                        Dim licenseStatus5 As New cLicenseStatus

                        If json.Fee4Amount > 0 Then

                            licenseStatus4.Accountid = json.AccountID
                            ' RentalPropertyId 0 makes EmployeeModifiedScreenValues skip this row,
                            ' and its "**" description locks it in the grid.
                            licenseStatus4.RentalPropertyId = 0
                            licenseStatus4.returnyear = json.ReturnYear
                            licenseStatus4.DepartmentOrClassificationDescription = json.Fee4Description
                            licenseStatus4.FeeAmount = json.Fee4Amount
                            licenseStatus4.ExtraFee = False ' this false calulates penalty 
                            licenseStatus4.FeeCode = "FEE4"
                            ' Requires a configured fee type whose code equals the return's
                            ' Fee4Type; FeeID stores that type's id as text.
                            Dim oneFeeType As cFeeType = ExciseWebGlobal.GetDataLayer.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = json.Fee4Type)
                            licenseStatus4.FeeID = oneFeeType.FeeTypeID.ToString
                            licenseStatus4.Fee4Amount = json.Fee4Amount
                            licenseStatus4.NumberOfUnits = 1
                            licenseStatus4.ReturnId = json.ReturnID
                            licenseStatus4.OldestRDCLicenseBeginDate = Nothing
                            licenseStatus4.LicenseBeginDate = Nothing
                            licenseStatus4.BTLincenseYearMultipler = 1

                            lstExtraFromRetainedEarnings.Add(licenseStatus4)
                        End If

                        If json.Fee5Amount > 0 Then

                            licenseStatus5.Accountid = json.AccountID
                            licenseStatus5.RentalPropertyId = 0
                            licenseStatus5.returnyear = json.ReturnYear
                            licenseStatus5.DepartmentOrClassificationDescription = json.Fee5Description
                            licenseStatus5.FeeAmount = json.Fee5Amount
                            licenseStatus5.ExtraFee = False
                            licenseStatus5.FeeCode = "FEE5"
                            ' Same requirement as for FEE4: a fee type must exist whose code
                            ' equals the return's Fee5Type.
                            Dim oneFeeType As cFeeType = ExciseWebGlobal.GetDataLayer.Globals.FeeTypes.FirstOrDefault(Function(x) x.FeeTypeCode = json.Fee5Type)
                            licenseStatus5.FeeID = oneFeeType.FeeTypeID.ToString
                            licenseStatus5.Fee5Amount = json.Fee5Amount
                            licenseStatus5.NumberOfUnits = 1
                            licenseStatus5.ReturnId = json.ReturnID
                            licenseStatus5.OldestRDCLicenseBeginDate = Nothing
                            licenseStatus5.LicenseBeginDate = Nothing
                            licenseStatus5.BTLincenseYearMultipler = 1

                            lstExtraFromRetainedEarnings.Add(licenseStatus5)
                        End If


                    Next
                    ' Return-derived rows are appended after all merged license rows.
                    lstMergedList.AddRange(lstExtraFromRetainedEarnings)
                End If
            End If
        End If


        'zz saving in details
        Dim currentACcountid As Integer = 0

        ' Existing detail rows for the first merged row's account are flagged before the merged
        ' rows are saved. Rows still carrying the flag after the save are deleted, so only rows
        ' without the flag survive.
        For Each NewItem As cLicenseStatus In lstMergedList
            If currentACcountid = 0 Then
                currentACcountid = NewItem.Accountid
                dl.DataBase.ExecuteNonQuery(String.Format("update [tblLicenseStatusDetail] set hassubaccounts=1 where accountid={0} ", currentACcountid))
            End If
            DataLayerHelper.SaveLicenseDetailsOrLicenseDetailSnapshot(False, 0, NewItem, 0)
        Next

        ' With an empty merged list the account id stays 0 and this delete targets account id 0.
        dl.DataBase.ExecuteNonQuery(String.Format("delete [tblLicenseStatusDetail] where hassubaccounts=1 and accountid={0} ", currentACcountid))

        ' Reloading from the table makes the returned list match what was stored, including
        ' anything the save routine set.
        lstMergedList = LicenseStatusCollection.LoadLicenseStatusDetail(dl, userid, returnType, False, activeAccountsOnly)

        Dim yesSaveSnapshot = HasAnythingChangedThatWeShouldSnapshot(lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear, lstMergedList)

        ' When nothing differs from the youngest snapshot, no snapshot is written and the reloaded
        ' rows are returned.
        If Not yesSaveSnapshot Then
            Return lstMergedList
        End If

        ' With a payment id, the rows are first saved under the youngest existing group tagged
        ' with that payment. paymentId is then reset so the new group below is not tied to the
        ' payment. Both callers in this file pass 0.
        If paymentId > 0 Then
            Dim groupIdOld As Integer = DataLayerHelper.SelectYoungestGrouptID("tblLicenseStatusDetail", 0, "LicenseDetailArchive")
            For Each NewItem As cLicenseStatus In lstMergedList
                DataLayerHelper.SaveLicenseDetailsOrLicenseDetailSnapshot(yesSaveSnapshot, groupIdOld, NewItem, paymentId)
            Next
            paymentId = 0
        End If


        ' Every detected change creates a new group, and all merged rows are saved as snapshots
        ' under it.
        Dim groupId = DataLayerHelper.InsertGrouptID("tblLicenseStatusDetail", 0, "LicenseDetailArchive", "N details. Use GroupId")

        For Each NewItem As cLicenseStatus In lstMergedList


            DataLayerHelper.SaveLicenseDetailsOrLicenseDetailSnapshot(yesSaveSnapshot, groupId, NewItem, paymentId)
        Next

        Return lstMergedList

    End Function

    ''' <summary>
    ''' Sorts both lists in place with cLicenseStatus's own ordering, concatenates each list's
    ''' SnapshotKeyFullDetails and returns True when the texts differ. The same rows in a different
    ''' order compare equal, and two empty lists give False. Option Compare Text makes the
    ''' comparison ignore case, and the in-place sort sets the row order that
    ''' GetCandidatesForNewLicense returns.
    ''' </summary>
    Public Function HasAnythingChangedThatWeShouldSnapshot(lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear As List(Of cLicenseStatus), lstMergedList As List(Of cLicenseStatus)) As Boolean

        Dim yesSaveSnapshot As Boolean = False
        lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear.Sort()
        lstMergedList.Sort()

        Dim ssSBMerged = New Text.StringBuilder()
        For Each ls1 As cLicenseStatus In lstMergedList
            ssSBMerged.Append(ls1.SnapshotKeyFullDetails)
        Next
        Dim ssSB = New Text.StringBuilder()
        For Each ls1 As cLicenseStatus In lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear
            ssSB.Append(ls1.SnapshotKeyFullDetails)
        Next

        Dim merged = ssSBMerged.ToString
        Dim oldson = ssSB.ToString 'zz I do not like that
        If ssSBMerged.ToString <> ssSB.ToString Then
            yesSaveSnapshot = True
        End If

        Return yesSaveSnapshot
    End Function
    'Returns the Grand Total due for all of the currently selected LicenseStatuses
    '-- the GridView and Label
    Protected Sub RecalcTotalAmountDue(ByVal lstLicenseStatusNeeded As List(Of cLicenseStatus))

        '-- Have to calculate the current value without recalculating:
        '-- Basic Fees, License Fees and Fee because recalculating each time
        '-- payments are taken creates multiple records in the 
        '-- tblLicenseStatus for each year for no reason
        Dim penaltyAmount = lstLicenseStatusNeeded.Sum(Function(x) x.Penalty)
        ' The displayed tax includes PenaltyPaid, and the displayed amount due subtracts
        ' TotalPaid. For example, fee 100, penalty 10, penalty paid 5 and total paid 50 show a tax
        ' of 115 and 65 due. GetTotalAmountDue, used for charging, leaves PenaltyPaid out and
        ' gives 60 for the same row.
        Dim totalTaxAmount = lstLicenseStatusNeeded.Sum(Function(x) x.FeeAmount + x.Penalty + x.PenaltyPaid)
        Dim totalPriorPayments = lstLicenseStatusNeeded.Sum(Function(x) x.TotalPaid)

        Dim total = totalTaxAmount
        Me.txtTotalTaxAmountDue.Text = totalTaxAmount.ToString("C")
        Me.txtTotalPriorPayments.Text = totalPriorPayments.ToString("C")
        Me.txtTotalAmountDue.Text = (totalTaxAmount - totalPriorPayments).ToString("C")
        Me.txtPenaltyAmount.Text = penaltyAmount.ToString("C")

        ' The penalty line is shown only when the summed Penalty is above 0.
        penaltyAmountSection.Visible = (penaltyAmount > 0)
    End Sub

    ''' <summary>
    ''' The amount actually charged is the sum of FeeAmount plus Penalty, minus TotalPaid, over the
    ''' given rows including any extra fees.
    ''' </summary>
    Private Function GetTotalAmountDue(ByVal lstLicenseStatusNeeded As List(Of cLicenseStatus)) As Decimal
        Dim penaltyAmount = lstLicenseStatusNeeded.Sum(Function(x) x.Penalty)
        Dim feeAmount = lstLicenseStatusNeeded.Sum(Function(x) x.FeeAmount)
        Dim totalTaxAmount = penaltyAmount + feeAmount
        Dim totalPriorPayments = lstLicenseStatusNeeded.Sum(Function(x) x.TotalPaid)
        Return totalTaxAmount - totalPriorPayments
    End Function

    ''' <summary>
    ''' The payment selection control's AmountApplied event is routed into the submit path with the
    ''' credit card method, which forces the credit card branch in SubmitPayment.
    ''' </summary>
    Protected Sub ApplyPayment(ByVal s As Object) Handles PaymentSelection1.AmountApplied
        btnSubmit_Click(PaymentProviders.UserPaymentMethods.CreditCard)
    End Sub

#Region " Submit action for the Submit button for all types of payments Section"

    ''' <summary>
    ''' SubmitInProgress is set while the payment runs and cleared in Finally. Redirects pass False
    ''' so the response is not ended, which lets the Finally block still run. A positive receipt id
    ''' goes to the receipt page; any other id set by the payment call, with no message, goes to the
    ''' account summary.
    ''' </summary>
    Protected Sub btnSubmit_Click(ByVal paymentMethod As PaymentProviders.UserPaymentMethods) Handles UserPaymentOptions1.PaymentSubmission

        Dim msg As String = String.Empty

        Session("SubmitInProgress") = True

        ' This test and the one below are complements, so exactly one branch runs: either the
        ' review message is shown or payment proceeds.
        If Not DateTime.Now.Date >= ExciseWebGlobal.GetDataLayer().Settings.DatePaymentsMayBegin.Date Then
            msg &= String.Format("The system is set for review and is not accepting payments at this until {0}", ExciseWebGlobal.GetDataLayer().Settings.DatePaymentsMayBegin.Date)
            Session("SubmitInProgress") = Nothing
            lblErrorText.Text = msg
            pnlErrorText.Visible = True
            lblErrorText.Visible = True
        End If

        If DateTime.Now.Date >= ExciseWebGlobal.GetDataLayer().Settings.DatePaymentsMayBegin.Date Then

            Try
                Try

                    Dim receiptId As Integer = Integer.MinValue

                    msg &= SubmitPayment(receiptId, paymentMethod)

                    If msg = String.Empty AndAlso receiptId <> Integer.MinValue Then

                        If receiptId > 0 Then
                            Response.Redirect("~/Receipt.aspx?id=" & receiptId.ToString, False)
                        ElseIf msg = String.Empty Then
                            Response.Redirect(String.Format("~/AccountSummary.aspx?userid={0}", txtUserId.Text), False)
                        End If
                    End If

                Catch ex As Exception
                    msg &= " btnSubmit_Click() " & ex.Message
                End Try


            Finally

                Session("SubmitInProgress") = Nothing

                If msg <> String.Empty Then
                    lblErrorText.Text = msg
                    pnlErrorText.Visible = Not String.IsNullOrWhiteSpace(lblErrorText.Text)
                    lblErrorText.Visible = Not String.IsNullOrWhiteSpace(lblErrorText.Text)
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns error text, empty on success, and sets receiptId only when MakeLicensePayment runs;
    ''' otherwise receiptId stays Integer.MinValue. The rows are recomputed rather than taken from
    ''' the grid, employee edits are copied from the repeater, and then the account, type and
    ''' provider checks run before payment is recorded.
    ''' </summary>
    Private Function SubmitPayment(ByRef receiptId As Integer, ByVal paymentMethod As PaymentProviders.UserPaymentMethods) As String
        receiptId = Integer.MinValue

        Dim sb As New Text.StringBuilder

        Dim tCreditCardAdditionalInfo As New CreditCardAdditionalInfo

        Dim result As String

        ' Convert.ToDateTime of an unset picker value yields DateTime.MinValue.
        tCreditCardAdditionalInfo.DistributionDate = Convert.ToDateTime(rdpDistributionDate.SelectedDate)

        '-- Set payment type and create receipt comment
        Dim totalAmountDue As Decimal = 0.0


        Dim dl = ExciseWebGlobal.GetDataLayer()
        Dim lstLicenseStatusNeeded = GetCandidatesForNewLicense(Convert.ToInt32(txtUserId.Text), dl, "LF", True, 0)

        '-- In case employee has modified penalty
        EmployeeModifiedScreenValues(lstLicenseStatusNeeded)
        ' A lock on any row's account stops the payment before anything is charged.
        For Each ls As cLicenseStatus In lstLicenseStatusNeeded
            If DataLayerHelper.DoesAccountHaveLockedFlag(ls.Accountid) Then
                sb.AppendLine("This account is locked from payment.")
                Return sb.ToString
            End If
        Next

        If lstLicenseStatusNeeded.Count = 0 Then
            sb.AppendLine("Error: No business tax due.")
            Return sb.ToString
        End If

        ' Only the last row's AccountId and ReturnId remain. GetUniquePaymentId builds the
        ' provider reference from them.
        For Each ls As cLicenseStatus In lstLicenseStatusNeeded
            tCreditCardAdditionalInfo.AccountId = ls.Accountid.ToString
            tCreditCardAdditionalInfo.ReturnId = ls.ReturnId.ToString
        Next

        ' Extra fees are added after the ids are taken, so they never supply the account or return
        ' id, but they are part of the amount and of the rows sent to MakeLicensePayment.
        If ExtraFees IsNot Nothing Then lstLicenseStatusNeeded.AddRange(ExtraFees)


        totalAmountDue = GetTotalAmountDue(lstLicenseStatusNeeded)

        tCreditCardAdditionalInfo.sbReceiptComment.AppendLine("Total License Fee(s) Due: " & totalAmountDue.ToString("C"))

        Dim strPaymentType As String = PaymentSelection1.PaymentType

        ' Used only when the payment selection control gives no type. "echeck" is tested before
        ' "check" because the text "echeck" also contains "check".
        If strPaymentType = String.Empty Then
            If paymentMethod.ToString.ToLower.Contains("echeck") Then
                strPaymentType = "ECHECK"
            ElseIf paymentMethod.ToString.ToLower.Contains("check") Then
                strPaymentType = "CHECK"
            ElseIf paymentMethod.ToString.ToLower.Contains("papercheck") Then
                strPaymentType = "PAPERCHECK"
            ElseIf paymentMethod.ToString.ToLower.Contains("creditcard") Then
                strPaymentType = "CREDIT"
            ElseIf paymentMethod.ToString.ToLower.Contains("voucher") Then
                strPaymentType = "VOUCHER"
            ElseIf paymentMethod.ToString.ToLower.Contains("achaccount") Then
                strPaymentType = "ACH"
            ElseIf paymentMethod.ToString.ToLower.Contains("cash") Then
                strPaymentType = "CASH"
            End If

        End If

        ' A paper check requires a reference number; the whole amount due is recorded as the check
        ' amount.
        If strPaymentType.Equals("CHECK", StringComparison.CurrentCultureIgnoreCase) Then

            tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK"
            tCreditCardAdditionalInfo.AmountOfPaperCheck = totalAmountDue

            If PaymentSelection1.RefNumber.Trim = String.Empty Then
                sb.AppendLine("Error: Please enter a check number.")
                Return sb.ToString
            End If

            tCreditCardAdditionalInfo.AuthorizationInvoice = PaymentSelection1.RefNumber

            tCreditCardAdditionalInfo.sbReceiptComment.AppendLine(String.Format("Check Amount {0}. Check {1}.  ", totalAmountDue, PaymentSelection1.RefNumber))

        ElseIf strPaymentType.Equals("CASH", StringComparison.CurrentCultureIgnoreCase) Then


            tCreditCardAdditionalInfo.HowToMakePayment = "CASH"
            tCreditCardAdditionalInfo.AmountOfCash = totalAmountDue


            tCreditCardAdditionalInfo.sbReceiptComment.AppendLine(String.Format("Cash {0}. {1}", totalAmountDue, PaymentSelection1.RefNumber))

        ElseIf strPaymentType.Equals("PRIORCREDIT", StringComparison.CurrentCultureIgnoreCase) Then


            ' Prior credit is recorded in AmountOfCash, and its receipt line reads like a cash
            ' payment.
            tCreditCardAdditionalInfo.HowToMakePayment = "PRIORCREDIT"
            tCreditCardAdditionalInfo.AmountOfCash = totalAmountDue


            tCreditCardAdditionalInfo.sbReceiptComment.AppendLine(String.Format("Cash {0}. {1}", totalAmountDue, PaymentSelection1.RefNumber))


        ElseIf strPaymentType.Equals("Voucher", StringComparison.CurrentCultureIgnoreCase) Then


            tCreditCardAdditionalInfo.HowToMakePayment = "VOUCHER"
            tCreditCardAdditionalInfo.AmountOfCash = totalAmountDue

            tCreditCardAdditionalInfo.sbReceiptComment.AppendLine(String.Format("VOUCHER {0}. {1}", totalAmountDue, PaymentSelection1.RefNumber))


        ElseIf strPaymentType.Equals("ECHECK", StringComparison.CurrentCultureIgnoreCase) Then

            ' The e-check provider method is found through reflection and invoked with (False,
            ' amount, "CHECKORSAVINGS", paramId). In the result array, element 0 is success text,
            ' 1 the error message, 4 a reference appended after the check number and 5 the
            ' convenience fee.
            tCreditCardAdditionalInfo.HowToMakePayment = "ECHECK"

            If Not UserPaymentOptions1.ValidateEheckPaymentOption() Then
                sb.AppendLine("<br/>A 9 digit ABA/Routing Number is Required.")
                Return sb.ToString
            End If

            Dim paymentProvider As New PaymentProviders(dl.Globals, dl.GetCurrentUserClass)
            UserPaymentOptions1.FillOutPaymentProvidersObject(paymentProvider)

            Dim method As Reflection.MethodInfo = paymentProvider.GetECheckMethod
            FENRIZA.Excise.Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer().GetConnection())
            If method Is Nothing Then
                sb.AppendLine("Could not determine payment code provider for " & dl.Settings.ECheckPaymentProvider & " check settings table (ECheckPaymentProvider).")
                Return sb.ToString
            End If
            Dim arrResults As String()
            Try


                Dim paramId = GetUniquePaymentId(method.ToString, tCreditCardAdditionalInfo)

                arrResults = CType(method.Invoke(paymentProvider, {False, totalAmountDue, "CHECKORSAVINGS", paramId}), String())

            Catch ex As Exception
                cPaySimpleLog.PSException(ex.ToString())
                sb.AppendLine("Communication Error: " & ex.Message)
                Return sb.ToString
            End Try
            FENRIZA.Excise.Remoting.cPaySimpleLog.PSStopLogGroup()
            If arrResults Is Nothing Then
                sb.AppendLine("Unknown Communication Error Occurred")
                Return sb.ToString
            End If

            If Not Convert.ToBoolean(arrResults(0)) Then
                sb.AppendLine("Error: " & arrResults(1))
                Return sb.ToString
            End If

            tCreditCardAdditionalInfo.AuthorizationInvoice = UserPaymentOptions1.CheckNumber & "/" & arrResults(4)
            tCreditCardAdditionalInfo.ConvFee = Convert.ToDecimal(arrResults(5))

        ElseIf Convert.ToString(PaymentSelection1.ddlPaymentType.SelectedValue).ToUpper = "PINPAD" Then 'All Pinpad Credit Card Options
            ' Reached only when none of the named types matched and the dropdown holds PINPAD. The
            ' result is a pipe-separated string whose first part is either text starting with
            ' "Error:" or the authorization, and whose second part is the convenience fee.
            tCreditCardAdditionalInfo.HowToMakePayment = "CREDIT"
            Dim paymentProvider As New PaymentProviders(dl.Globals, dl.GetCurrentUserClass)
            UserPaymentOptions1.FillOutPaymentProvidersObject(paymentProvider)
            ' The control's IsPinPad delegate is replaced with one that always returns True before
            ' ValidateCreditCardOption runs.
            UserPaymentOptions1.IsPinPad = Function() True
            Dim validationMessage As String = UserPaymentOptions1.ValidateCreditCardOption()

            If Not String.IsNullOrWhiteSpace(validationMessage) Then
                sb.AppendLine(validationMessage)
                Return sb.ToString
            End If
            FENRIZA.Excise.Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer().GetConnection())
            Dim arrResultsString As String = paymentProvider.ProcessPAYMENTEXPRESSTransactionPOS(New CreditCardInfo() _
                                                    With {.AmountDue = totalAmountDue,
                                                        .Address = paymentProvider.Address,
                                                        .BusinessName = UserPaymentOptions1.CardBusinessName.Text,
                                                        .City = paymentProvider.City,
                                                        .Email = paymentProvider.Email,
                                                        .Name = paymentProvider.CardNameOn,
                                                        .Phone = paymentProvider.Phone,
                                                        .State = paymentProvider.State,
                                                        .Zip = paymentProvider.Zip,
                                                        .PaymentChannel = CreditCardPaymentChannel.Web,
                                                        .PaymentLocation = CreditCardPaymentLocation.Outside,
                                                        .PaymentCategory = "Vellelor Revenue",
                                                        .PaymentItemType = "Tourist Tax",
                                                        .PinPadName = UserPaymentOptions1.cbPinPad.SelectedValue,
                                                        .IsCredit = UserPaymentOptions1.rdoCreditDebitCredit.Checked})


            Dim arrResults As String() = arrResultsString.Split("|"c)
            If arrResults(0).StartsWith("Error:") Then
                sb.AppendLine(arrResults(0))
                Return sb.ToString
            End If

            FENRIZA.Excise.Remoting.cPaySimpleLog.PSStopLogGroup()

            tCreditCardAdditionalInfo.AuthorizationInvoice = arrResults(0)
            tCreditCardAdditionalInfo.ConvFee = Convert.ToDecimal(arrResults(1))

        Else 'All Credit Card Options
            ' Taken for the CREDIT type or when ApplyPayment passed the credit card method. In the
            ' result array, element 3 follows "CC: *", element 4 is the reference and element 5
            ' the convenience fee.
            If strPaymentType.Equals("CREDIT", StringComparison.CurrentCultureIgnoreCase) OrElse paymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then
                tCreditCardAdditionalInfo.HowToMakePayment = "CREDIT"

                Dim validationMessage As String = UserPaymentOptions1.ValidateCreditCardOption()
                If Not String.IsNullOrWhiteSpace(validationMessage) Then
                    sb.AppendLine(validationMessage)
                    Return sb.ToString
                End If

                Dim paymentProvider As New PaymentProviders(dl.Globals, dl.GetCurrentUserClass)
                UserPaymentOptions1.FillOutPaymentProvidersObject(paymentProvider)

                Dim method As Reflection.MethodInfo = paymentProvider.GetCreditCardMethod
                FENRIZA.Excise.Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer().GetConnection())
                If method Is Nothing Then
                    sb.AppendLine("Could not determine payment code provider for " & dl.Settings.CreditPaymentProvider & " check settings table (CreditPaymentProvider).")
                    Return sb.ToString
                End If

                Dim arrResults As String()
                Try
                    Dim paramId = GetUniquePaymentId(method.ToString, tCreditCardAdditionalInfo)
                    arrResults = CType(method.Invoke(paymentProvider, {False, totalAmountDue, "CREDITCARD", paramId}), String())

                Catch ex As Exception
                    cPaySimpleLog.PSException(ex.ToString())
                    sb.AppendLine("Communication Error: " & ex.Message)
                    Return sb.ToString
                End Try
                FENRIZA.Excise.Remoting.cPaySimpleLog.PSStopLogGroup()
                If arrResults Is Nothing Then
                    sb.AppendLine("Unknown Communication Error Occurred")
                    Return sb.ToString
                End If

                If Not Convert.ToBoolean(arrResults(0)) Then
                    sb.AppendLine("Error: " & arrResults(1))
                    Return sb.ToString
                End If

                tCreditCardAdditionalInfo.AuthorizationInvoice = "CC: *" & arrResults(3) & "/" & arrResults(4)
                tCreditCardAdditionalInfo.ConvFee = Convert.ToDecimal(arrResults(5))

            End If
        End If

        ' No branch set a payment kind, for example for an unknown type that is not a card
        ' payment. VB string equality treats Nothing as empty, so an unset value is caught here
        ' too.
        If tCreditCardAdditionalInfo.HowToMakePayment = String.Empty Then
            sb.AppendLine("Error: Please select a payment option.")
            Return sb.ToString
        End If

        If sb.Length > 0 Then
            Return sb.ToString
        End If

        'Pay the License ---------------------------------------------------------
        receiptId = cLicense.MakeLicensePayment(tCreditCardAdditionalInfo, lstLicenseStatusNeeded(0).Accountid, lstLicenseStatusNeeded, False)

        ' Extra fees are cleared once the payment call returns, whatever receipt id it gave.
        Session("ExtraFees") = Nothing

        result = sb.ToString
        Return result

    End Function

    ''' <summary>
    ''' Defaults to the return id text. When the provider method's signature text contains
    ''' PAYMENTEXPRESS, ignoring case, it becomes "AccountId-ReturnId"; AccountId "15" and ReturnId
    ''' "40" give "15-40".
    ''' </summary>
    Public Function GetUniquePaymentId(provider As String, tCreditCardAdditionalInfo As CreditCardAdditionalInfo) As String

        Dim paymentId As String = tCreditCardAdditionalInfo.ReturnId

        If provider.ToLower.Contains("PAYMENTEXPRESS".ToLower) Then
            paymentId = $"{tCreditCardAdditionalInfo.AccountId}-{tCreditCardAdditionalInfo.ReturnId}"
        End If

        Return paymentId
    End Function
#End Region

#Region " Extra fees handling "

    '-- Add any Extra fees selected from the dropdown to the Gridview
    Protected Sub AddFeeButton_Click(sender As Object, e As EventArgs)

        ' Creates the list on first use so the new fee can be added and stored in the session.
        If ExtraFees Is Nothing Then
            ExtraFees = New List(Of cLicenseStatus)
        End If

        ' Does nothing when no fee type is selected.
        If FeesDropDown.SelectedIndex < 0 Then Exit Sub
        Dim feeType = ExciseWebGlobal.GetDataLayer.Globals.FeeTypes.FirstOrDefault(Function(x As cFeeType) x.FeeTypeID = Convert.ToInt32(FeesDropDown.SelectedValue))
        ' Each extra fee gets a new GUID as FeeID, which RemoveFeeButton_Click matches on. Its
        ' year is _maxYear, and ExtraFee = True keeps it out of employee edits and the repeater
        ' value copy.
        ExtraFees.Add(New cLicenseStatus With {.eLicenseStatus = cLicenseProperties.LicenseStatus.eExpired, .FeeAmount = FeesTextBox.ValueDecimal, .FeeCode = feeType.FeeTypeCode, .FeeDescription = feeType.FeeTypeDescription,
            .DepartmentOrClassificationDescription = feeType.FeeTypeDescription, .FeeID = Guid.NewGuid.ToString, .ExtraFee = True, .returnyear = _maxYear})
        Session("ExtraFees") = ExtraFees
        ' Page_Load has already bound the grid on this postback, so the grid is bound again here
        ' to include the new fee, and the totals are refreshed.
        RecalcTotalAmountDue(BindFeesGrid())
        FeesDropDown.SelectedIndex = 0
        FeesTextBox.Text = ""
    End Sub

    '-- Remove the selected Extra fee from the Gridview
    Protected Sub RemoveFeeButton_Click(sender As Object, e As EventArgs)
        If ExtraFees Is Nothing Then Exit Sub
        Dim button = DirectCast(sender, Button)
        ' Removes every extra fee whose FeeID equals the clicked button's CommandArgument, then
        ' stores and rebinds as in AddFeeButton_Click.
        ExtraFees.RemoveAll(Function(x) x.FeeID = button.CommandArgument)
        Session("ExtraFees") = ExtraFees
        RecalcTotalAmountDue(BindFeesGrid())

    End Sub

    Protected Sub rdpDistributionDate_SelectedDateChanged(sender As Object, e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles rdpDistributionDate.SelectedDateChanged
        ' Snaps the chosen date to the start of the closest accounting period.
        Dim closestDatePicker = DataLayerHelper.GetClosestAccountingDate(Convert.ToDateTime(e.NewDate))
        rdpDistributionDate.SelectedDate = closestDatePicker.StartTime.Date
    End Sub

#End Region

    ''' <summary>
    ''' Adds FeeAmount over data rows and writes the sum to the footer label and hidden field. The
    ''' footer is bound after all items, so it sees the complete total.
    ''' </summary>
    Private Sub Repeater2_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles Repeater2.ItemDataBound

        If e.Item.ItemType = ListItemType.Item OrElse e.Item.ItemType = ListItemType.AlternatingItem Then

            TotalRpt2 += Convert.ToDecimal(DataBinder.Eval(e.Item.DataItem, "FeeAmount"))
        ElseIf e.Item.ItemType = ListItemType.Footer Then

            Dim tlbl As Label = CType(e.Item.FindControl("lblTotalRpt2"), Label)
            tlbl.Text = TotalRpt2.ToString

            Dim hd As HiddenField = CType(e.Item.FindControl("hdnTotalRepeater2"), HiddenField)
            hd.Value = TotalRpt2.ToString
        End If

    End Sub

End Class
