' Handles the events of the account edit page. On LoadComplete it fills the form, chooses the
' rental property shown by the property navigator and the embedded property editor, and sets which
' add, delete, copy and save controls are visible from rights and settings. The save, close,
' delete and schedule handlers validate first, then call SaveAccountData and pass any error text
' to RedisplayError. The navigator and dropdown handlers save the account and the current property
' before switching, then set ReloadData on the editor. Session keys carry state between requests,
' and Option Compare Text makes the = comparisons on strings here case-insensitive.
Option Compare Text
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib

Partial Public Class EditAccount
    Inherits ExcisePage

    ''' <summary>
    ''' LoadComplete runs after postback event handlers, so ActiveItem and _CurrentPropertyDDLIndex
    ''' already hold any change made by the navigator or dropdown handlers below.
    ''' </summary>
    Private Sub EditAccount_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        ' Every later step reads _Account, so without an account nothing is set up.
        If _Account Is Nothing Then
            Return
        End If
        Dim dl = DataLayer
        Dim currentRentalProperty As cRentalProperty = Nothing
        Dim rentalProperties As cRentalProperties = Nothing
        ' The form is refilled on the first request or when ForceAccountReload is set. The flag is
        ' cleared first so a forced reload happens only once.
        If Not IsPostBack Or Session("ForceAccountReload") IsNot Nothing Then
            Session("ForceAccountReload") = Nothing

            PopulateDropdowns()
            PopulateData()
            Me.InitManagedInfo()
        End If
        If Not IsPostBack Then
            ' Employees in support mode are asked to delete and warned that the number cannot be
            ' reused. Everyone else is asked to close, e.g. "Are you sure you wish to close
            ' account#42?".
            WebUtils.AddConfirmToControl(btnDelete, "Are you sure you wish to " & CType(IIf(IsEmployee() AndAlso InSupportMode, "delete", "close"), String).ToString() & " account#" & _Account.ID & "?" & CType(IIf(IsEmployee() AndAlso InSupportMode, " Deleting the account will not allow the account number to be used again, consider moving the account to another user.", ""), String).ToString())

            ' On the first request the page picks which property to show, preferring a blank one.
            rentalProperties = LoadRentalsForPropertyNavBar(_Account)
            PropertyNav.TotalItems = _
                rentalProperties.Count
            If rentalProperties.Count > 0 Then

                ' A name containing "Edit This" in any case counts as blank. A blank property with
                ' status A or N becomes current, and if several qualify the last one in list order
                ' wins.
                For Each rp In rentalProperties
                    Dim tmpPropName As String = rp.RentalPropertyName
                    If tmpPropName.ToLower.Contains("Edit This".ToLower) Then

                        tmpPropName = String.Empty

                    End If
                    If tmpPropName = String.Empty AndAlso (rp.Status = "A" Or rp.Status = "N") Then
                        _CurrentRentalProperty = rp.RentalPropertyID
                    End If
                Next
                ' A positive id here means a blank property was found.
                If _CurrentRentalProperty > 0 Then
                    '' So, if there's a blank property, we want its data.
                    rentalProperties.Sort("RentalPropertyID")
                    currentRentalProperty = rentalProperties.GetByID(_CurrentRentalProperty)

                    RentalPropertyEdit1.RentalPropertyID = currentRentalProperty.ID
                    ' ActiveItem is the 1-based position in the sorted list. With sorted ids 5, 9
                    ' and 12 and current id 9, ActiveItem becomes 2.
                    Dim i As Integer = 1
                    For Each rp In rentalProperties
                        If rp.ID = _CurrentRentalProperty Then
                            PropertyNav.ActiveItem = i
                            Exit For
                        End If
                        i = i + 1
                    Next
                Else
                    '' So, if there's no blank property, we want to just take the first one, re-sorted
                    rentalProperties.Sort("RentalPropertyID")
                    ' After the sort, item 0 is the property with the lowest RentalPropertyID.
                    currentRentalProperty = rentalProperties.Items.Item(0)

                    RentalPropertyEdit1.RentalPropertyID = currentRentalProperty.ID
                    PropertyNav.ActiveItem = 1
                End If
            Else
                ' ActiveItem 0 with editor id 0 means no property is shown.
                PropertyNav.ActiveItem = 0
                RentalPropertyEdit1.RentalPropertyID = 0
            End If


        Else
            ' On postback the navigator keeps its ActiveItem, and the property at that position is
            ' loaded into the editor.
            lblAccountID.Text = _Account.ID.ToString
            rentalProperties = LoadRentalsForPropertyNavBar(_Account)
            PropertyNav.TotalItems = _
                rentalProperties.Count

            '' If we're not looking at the account in general, show the LOB at the page level
            If PropertyNav.ActiveItem > 0 Then
                PopulateDropdowns()
                ' This guards the 0-based index, e.g. ActiveItem 3 needs at least 3 properties and
                ' reads index 2.
                If rentalProperties.Count > PropertyNav.ActiveItem - 1 Then
                    '' Get the LOB at the active index
                    currentRentalProperty = rentalProperties.Items.Item(PropertyNav.ActiveItem - 1)
                    RentalPropertyEdit1.RentalPropertyID = currentRentalProperty.ID

                    If Me.ddlProperties.Items.Count > 0 Then
                        ' The saved dropdown index is clamped to the last item, so index 5 with 4
                        ' items becomes 3.
                        If _CurrentPropertyDDLIndex >= Me.ddlProperties.Items.Count Then
                            _CurrentPropertyDDLIndex = Me.ddlProperties.Items.Count - 1
                        End If
                        Me.ddlProperties.SelectedIndex = _CurrentPropertyDDLIndex
                    End If
                End If
            End If
        End If

        If currentRentalProperty IsNot Nothing Then
            ' The copy button is hidden when the owning account has no sub accounts and owner
            ' property edits are not allowed.
            Dim tmpAcct As cAccount = DataLayerHelper.GetAccount(currentRentalProperty.AccountID)
            If Not tmpAcct.HasSubAccounts Then
                If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "owner") = False Then
                    btnCopyFromExistingRental.Attributes.Add("display", "none")
                    btnCopyFromExistingRental.Visible = False
                End If
            End If
        End If
        '' Disable deleting the properties if necessary.
        If Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("DeleteProperties") Then
            ' Delete is hidden without the DeleteProperties right. The next block can change it
            ' only when the right is present.
            PropertyNav.DeleteVisible = False
        End If

        If currentRentalProperty IsNot Nothing Then
            ' This block runs after the one above. When a property is current and the user has the
            ' right, delete visibility is set from CanUserEdit.
            If ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("DeleteProperties") Then
                PropertyNav.DeleteVisible = _Account.CanUserEdit
                ' The confirm text names the property and its id, e.g. "Main St (12)".
                PropertyNav.DeleteConfirmMessage = "Are you sure you wish to delete the rental property " & currentRentalProperty.RentalPropertyName & " (" & currentRentalProperty.ID & ")"
            End If
        End If
        '' Setup add functionality
        If Not IsEmployee() Then
            ' For public users, Add is hidden when the account already has properties, public
            ' adding is off and the user lacks CreateProperties. In every case it also needs
            ' PublicModifyAccounts. Example: 2 properties, adding off and no right makes the IIf
            ' False, so Add is hidden.
            PropertyNav.AddVisible = FENRIZALib.Conversion.CBoolFromObj(IIf(_Account.RentalProperties.Count <> 0 AndAlso _Account.GlobalClass.Settings.AllowPublicToAddProperties = False AndAlso Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("CreateProperties"), False, True)) AndAlso dl.Settings.PublicModifyAccounts
        Else
            PropertyNav.AddVisible = _Account.CanUserEdit
        End If
        ' This runs last, so permission for management or owner property edits shows Add even when
        ' the branches above hid it.
        If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then PropertyNav.AddVisible = True

        PropertyNav.Visible = True
        ' The editor loads only after its RentalPropertyID has been chosen above.
        RentalPropertyEdit1.LoadData(False)
        If IsEmployee() Then
            If _Account IsNot Nothing AndAlso _Account.GlobalClass.Settings.ShowImageManager Then
                AccountScan1.Visible = True
                ' The image manager is bound to the account's table and id, and InitControl is
                ' called only after those are set.
                AccountScan1.SourceTable = _Account.GetTableName
                AccountScan1.NullImageGroupText = "Registration Form"
                AccountScan1.SourceID = _Account.ID
                AccountScan1.ControllerParent = "account"
                AccountScan1.InitControl()
            End If
        Else
            If txtName.Text.Trim <> String.Empty Then
                If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditTaxpayerNoAccountName") Then
                    ' For public users, a non-empty account name is made read-only and greyed when
                    ' the user has the EditTaxpayerNoAccountName right.
                    txtName.ReadOnly = True
                    txtName.Attributes.Add("style", "background-color:Grey")
                    lblName.Attributes.Add("style", "background-color:Grey")

                End If
            End If
        End If
        ' save the FirstReturnDate value in UTC date
        hfFirstReturnDate.Value = _Account.FirstReturnDate.ToUniversalTime
        ' A two-row option table (Create Missing Returns = "1", Ignore Missing Returns = "0") and
        ' its prompt are kept in Session for the first-rental-date question. btnSave_Click blocks
        ' the save while SelectOptionOK is "False".
        Dim dt As DataTable = New DataTable("Options")
        dt.Columns.Add(New DataColumn("Description"))
        dt.Columns.Add(New DataColumn("Code"))
        Dim dr As DataRow = dt.NewRow()
        dr("Description") = "Create Missing Returns"
        dr("Code") = "1"
        dt.Rows.Add(dr)
        Dim drIgnore As DataRow = dt.NewRow()
        drIgnore("Description") = "Ignore Missing Returns"
        drIgnore("Code") = "0"
        dt.Rows.Add(drIgnore)
        Session("SelectOptionDT") = dt
        dt.Dispose()
        dr = Nothing
        drIgnore = Nothing
        Session("SelectOptionLBL") = "If the Date you selected is before the current First Rental Date Do you want to Create Missing Returns or Ignore them?"

        If Settings.ShowSubCommunities Then
            ' With sub-communities, the community dropdown shows only when the community label is
            ' hidden, and the label text is cleared.
            ddlCommunity.Visible = Not lblAccouuntCommunity.Visible
            lblAccouuntCommunity.Text = String.Empty
        End If
        StillActiveUserMessage(_Account)


        ' For public users with control-level rights, Save shows only if the Session count was set
        ' and non-zero. The count is removed on every load, so each request must set it again; a
        ' missing value or "0" hides Save.
        If IsEmployee() = False AndAlso Settings.EnableControlLevelDetailedPropertyOwnerEditRights Then
            Dim tempCount As Integer = 0
            If Session("EnableControlLevelDetailedPropertyOwnerEditRightsCountEnabled") IsNot Nothing Then
                tempCount = Convert.ToInt32(Session("EnableControlLevelDetailedPropertyOwnerEditRightsCountEnabled"))
            End If
            Session("EnableControlLevelDetailedPropertyOwnerEditRightsCountEnabled") = Nothing
            If tempCount = 0 Then
                btnSave.Enabled = False
                btnSave.Visible = False
                btnSave.BackColor = Drawing.Color.Gray
            Else
                btnSave.Enabled = True
                btnSave.Visible = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' For employees, checks whether the account's user has any account with status A and sets or
    ''' clears the page's info message.
    ''' </summary>
    Private Sub StillActiveUserMessage(tAccount As cAccount)

        If IsEmployee() Then
            Dim accounts As cAccounts = DataLayerHelper.GetAccountsBySql(String.Format("select * from tblAccount where userid={0} and status='A' ", tAccount.UserID))
            ' When the user has no active account, a message is set only if the user is still
            ' active and the county is not vellelor. An inactive user leaves any earlier message
            ' in place.
            If accounts.Count = 0 Then

                Dim tUser As cUser = DataLayerHelper.GetUserById(tAccount.UserID)

                If tUser.Active Then
                    If Not dl.Settings.CountyName.ToLower.Contains("vellelor") Then

                        Dim msgDescription As String = String.Format("There are no Active Accounts for Active User {0}-{1}. ", tUser.UserCode, tUser.UserName)
                        SetMasterInfoMessage(msgDescription)
                    End If


                End If
            Else
                ' While the user has an active account, any earlier info message is removed.
                Session.Remove("cExciseMasterInfoMessage")
            End If
        End If
    End Sub
    ''' <summary>
    ''' The session key is shared with PropertyNav_DeleteItem, which writes its own message there.
    ''' </summary>
    Private Sub SetMasterInfoMessage(msg As String)
        Session("cExciseMasterInfoMessage") = msg
    End Sub
#Region "Verify Section"

    Private Function GetVellelorLOBCompareString() As String

        Dim sbCode As New StringBuilder
        ' The string is empty except in vellelor counties. Properties are sorted by ID so the
        ' result is stable between calls. One entry reads
        ' "id=7,UnitCount=2,Status=A,rdcClassification=3", and the first rental date comes before
        ' all entries.
        If Settings.CountyName.ToLower.Contains("vellelor") Then
            If _Account.RentalProperties.Count > 0 Then

                _Account.RentalProperties.Sort("RentalPropertyID")

                sbCode.Append(_Account.FirstRentalDateActivity.ToString)
                For Each rp As cRentalProperty In _Account.RentalProperties
                    sbCode.Append(String.Format("id={0},UnitCount={1},Status={2},rdcClassification={3}", rp.RentalPropertyID, rp.NumberUnits, rp.Status, rp.RDCClassificationId))
                Next

            End If

            ' Without a current-year LF return the built text is cleared, so the result is empty.
            Dim lfReturn As cReturn = GetCurrentYearLFReturn("LF")
            If lfReturn Is Nothing Then
                sbCode.Clear()
            End If


        End If
        Return sbCode.ToString
    End Function

    ''' <summary>
    ''' Scans every return and keeps the last one with type LF and ReturnYear equal to the current
    ''' calendar year, or Nothing if none matches.
    ''' </summary>
    Private Function GetCurrentYearLFReturn(returnType As String) As cReturn
        Dim _r As cReturn = Nothing
        For Each r As cReturn In _Account.Returns
            If Not r.ReturnType = "LF" Then

            Else

                If Not r.ReturnYear = Date.Now.Year Then
                    Continue For
                End If
                _r = r

            End If
        Next
        Return _r

    End Function
#End Region
#Region "Page Events"

    ''' <summary>
    ''' The save runs through these steps in order: check the rental date, run the editor's own
    ''' validation, check whether the account can close, confirm the parcel, ask about missing
    ''' returns, then save.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

        Dim errMsg As String = String.Empty

        If Not ValidateRentalDate() Then

            rdpFirstRentalDateActivityvalidator.IsValid = False
            lblFirstRentalDateActivityvalidator.Visible = True
        End If

        RentalPropertyEdit1.ValidateCustom()

        If IsValid Then
            ' CanCloseAccount runs only on a valid page. When it fails it also resets the status
            ' dropdown and shows the reason.
            If Not CanCloseAccount(False) Then

                Return

            End If
        End If

        If Not IsValid Then
            Return
        End If
        ' This is the second pass after the parcel dialog. Its Confirm button sets the hidden
        ' input to 'true' and clicks Save again, and Option Compare Text lets "True" match 'true'.
        ' The input is cleared so a later click is checked again.
        If Not Session("EditAccountParcelCheck") Is Nothing Then
            If ExtraDataInput.Value = "True" Then
                ExtraDataInput.Value = String.Empty
                GoTo DoTheSave
            End If
        End If
        Dim parcelCheck As String = String.Empty

        ' Only employees get the parcel check. Any non-empty result stops the save and shows a
        ' jQuery UI confirm dialog.
        If IsEmployee() Then parcelCheck = RentalPropertyEdit1.ValidateParcelID()
        If Not String.IsNullOrEmpty(parcelCheck) Then
            dialogConfirmDivInnerContentLabel.Text = parcelCheck

            ' Confirm writes 'true' to ExtraDataInput and re-clicks btnSave, which posts back into
            ' the jump to DoTheSave above. Cancel clears the input and only closes the dialog.
            ClientScript.RegisterStartupScript(Me.GetType(), "ConfirmParcel", "<script type=""text/javascript"">$(function(){" &
                              "var el = document.getElementById('" & ExtraDataInput.ClientID & "');" &
                              "$( ""#dialog-confirm"" ).dialog({ " &
                                  "resizable: false, " &
                                   "height:140, " &
                                   "modal: true, " &
                                   "buttons: { " &
                                    """Confirm"": function() { " &
                                        "el.value='true';" &
                                        "document.getElementById('" & btnSave.ClientID & "').click();" &
                                        "$( this ).dialog( ""close"" ); " &
                                    "}, " &
                                    "Cancel: function() { " &
                                        "el.value='';" &
                                        "$( this ).dialog( ""close"" ); " &
                                    "} } });});</script>")

            ' This marks that the dialog has been shown, which the jump above requires.
            Session.Add("EditAccountParcelCheck", True)

            Return
        End If
DoTheSave:
        ' TryCast gives Nothing for a missing or non-string value, so only the exact text "False"
        ' blocks the save. It is reset to "" so the next click saves.
        If TryCast(Session("SelectOptionOK"), String) = "False" Then
            lblUserMessage.Text = "Please decide to Create or Ignore the Missing Returns."
            rdpFirstRentalDateActivity.Focus()
            Session("SelectOptionOK") = ""
        Else
            errMsg &= SaveAccountData(False, True)
            ' The saved-time message is set before RedisplayError, which redirects when errMsg is
            ' not empty.
            lblUserMessage.Text = "Changes Saved " & FENRIZATime.Now.ToShortTimeString
            RedisplayError(errMsg)
        End If
    End Sub

    Private Sub RedisplayError(errMsg As String)
        ' The error is kept in Session as well as the label because the page redirects to itself.
        ' The path keeps no query and gets the account id, e.g. "/EditAccount.aspx?id=7&x=1"
        ' becomes "/EditAccount.aspx?id=" plus AccountID. Redirect with False does not end the
        ' response.
        If errMsg <> String.Empty Then

            Session("lblErrorText") = errMsg.Replace(Environment.NewLine, "<br />")
            pnlErrorText.Visible = True
            lblErrorText.Text = errMsg.Replace(Environment.NewLine, "<br />")
            Dim url As String = Request.RawUrl
            Dim pos As Integer = url.IndexOf("?")
            If (pos > 0) Then
                url = url.Substring(0, pos)
            End If
            url = url & String.Format("?id={0}", _Account.AccountID)
            Response.Redirect(url, False)
        Else
            pnlErrorText.Visible = False
            lblErrorText.Text = String.Empty
        End If

    End Sub

    Protected Sub btnMarkInactive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMarkInactive.Click
        If Not CanCloseAccount(False) Then
            Return
        End If
        ' This flag is set before SaveAccountData so the save runs with it set.
        _CloseStatus = True
        Dim errMsg As String = SaveAccountData(False, True)
        RedisplayError(errMsg)
    End Sub

    ''' <summary>
    ''' Applies only when the setting requires login to be disabled first. With checkingIfWeCanClose
    ''' True, the new status is taken as "C" and no message is shown. Example: old "A", dropdown "C"
    ''' and an active login user returns False and puts the dropdown back to "A".
    ''' </summary>
    Private Function CanCloseAccount(checkingIfWeCanClose As Boolean) As Boolean
        Dim canClose As Boolean = True
        Dim dl = DataLayer
        If dl.Settings.RequireLogInToBeDisabledBeforeClosingAccount = True Then

            Dim oldstatus As String = _Account.Status.Trim
            Dim newstatus As String = ddlStatus.SelectedValue.Trim
            If checkingIfWeCanClose = True Then
                newstatus = "C"
            End If


            lblAccountCloseValidator.Visible = False
            If oldstatus <> newstatus And newstatus = "C" Then
                Dim aUser As New cUser(dl.DB, dl.Globals)
                aUser.Load(_Account.UserID)
                If aUser.Active = True Then
                    canClose = False
                    If Not checkingIfWeCanClose Then

                        lblUserMessage.Text = "This Account cannot be closed until 'Log-In' active is deselected.  Consider making the Account inactive."
                        lblAccountCloseValidator.Visible = True
                        lblAccountCloseValidator.Text = lblUserMessage.Text
                        lblAccountCloseValidator.ForeColor = Drawing.Color.Red
                        ddlStatus.SelectedValue = oldstatus
                    End If
                End If

            End If
        End If
        Return canClose
    End Function

    Private Sub lnkAccountSchedule_Click(sender As Object, e As EventArgs) Handles lnkAccountSchedule.Click

        ' This is the same save as Save and Close except that the first argument is True.
        Dim errMsg As String = SaveAccountData(True, True)
        RedisplayError(errMsg)
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Session("HasValidationErrors") = Nothing
        ' Returns to the summary, keeping its saved view settings as a query string when there are
        ' any.
        Dim summaryViewSettings As AccountSummary.SummaryViewSettings = Session("AccountSummaryData")
        Response.Redirect("AccountSummary.aspx" & If(summaryViewSettings Is Nothing, "", summaryViewSettings.GenerateQuery()).ToString())
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        ' Accounts with sub accounts belong to a management company and are neither deleted nor
        ' closed.
        If _Account.HasSubAccounts Then
            Session("lblErrorText") = "This entry belongs to the management company and cannot be deleted."
            Response.Redirect(Request.RawUrl)
            Return
        End If

        ' Only employees in support mode truly delete the account. Others close it: active returns
        ' are deactivated as of today, the status becomes "C" and the close date is set.
        If IsEmployee() AndAlso InSupportMode = True Then
            _Account.Delete(True)
        Else
            If Not CanCloseAccount(True) Then
                Session("lblErrorText") = "This Account cannot be closed until 'Log-In' active is deselected.  Consider making the Account inactive."
                Response.Redirect(Request.RawUrl)
                Return
            End If

            _Account.DeactivateAllActiveReturns(FENRIZATime.Now.Date)
            '' Instead of deleting, which will cause problems, we'll mark it closed
            _Account.Status = "C"
            _Account.CloseEffectiveDate = DataLayer.CurrentDate()
            _Account.Save()
        End If
        Response.Redirect("AccountSummary.aspx")
    End Sub
#End Region

#Region "Property Navigation"
    ''' <summary>
    ''' The account and the current property are saved before the management-account check, so edits
    ''' are kept even when the add is refused. The new property is then selected in the rebound
    ''' dropdown and the navigator moves to the last position.
    ''' </summary>
    Private Sub PropertyNav_AddItem(ByVal sender As Object, ByVal e As FENRIZA.Excise.ExciseWeb.FENRIZANav.FENRIZANavEvent) Handles PropertyNav.AddItem
        SaveAccountSaveDataBeforeRentalPropertyNav(_Account)
        If _Account.HasSubAccounts Then

            Session("lblErrorText") = "You cannot add new properties to the management account itself.  You can add properties to existing sub accounts or add a new account."
            Response.Redirect(Request.RawUrl)
            Return
        End If
        Dim message As New StringBuilder
        RentalPropertyEdit1.SavePropertyData(message)

        Dim newRentalProperty As cRentalProperty = _Account.CreateNewRentalPropertyForAccount()

        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")

        ddlProperties.DataSource = _Account.RentalProperties
        ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
        ddlProperties.DataValueField = "RentalPropertyID"
        ddlProperties.DataBind()

        ddlProperties.SelectedValue = newRentalProperty.ID.ToString()
        hdnIsLOBAdded.Value = "yes"
        RentalPropertyEdit.IsLOBAdded = "yes"
        hdnNewRentalPropertyIDAdded.Value = newRentalProperty.ID.ToString()
        PropertyNav.TotalItems = _Account.RentalProperties.Count()
        PropertyNav.ActiveItem = PropertyNav.TotalItems
        RentalPropertyEdit1.ReloadData = True
        currentPropertyDDLIndex = PropertyNav.ActiveItem - 1
    End Sub
    ''' <summary>
    ''' Copies only on postback, from a different existing source whose RDCDepartmentId is non-zero.
    ''' The new property's id is put back after CopyTo so the copy keeps its own id, and it is
    ''' renamed "New LOB" before saving.
    ''' </summary>
    Private Sub CopyFromExistingProperty(rentalPropertySourceId As Integer, tRentalPropertyNew As cRentalProperty)

        If Not Me.IsPostBack Then
            Return
        End If
        If rentalPropertySourceId = tRentalPropertyNew.RentalPropertyID Then
            Return
        End If
        Dim sourceRentalProperty As cRentalProperty = _Account.RentalProperties(rentalPropertySourceId)
        If sourceRentalProperty Is Nothing Then
            Return
        End If
        If sourceRentalProperty.RDCDepartmentId = 0 Then
            Return
        End If
        Dim savedrentalid As Integer = tRentalPropertyNew.RentalPropertyID
        sourceRentalProperty.CopyTo(tRentalPropertyNew, Nothing)
        tRentalPropertyNew.PropertyReference = "New LOB"
        tRentalPropertyNew.RentalPropertyID = savedrentalid
        tRentalPropertyNew.Save()

    End Sub
    ''' <summary>
    ''' The id comes from the editor's property label. In vellelor counties active properties are
    ''' kept. Otherwise the row is deleted, the list is rebound, and the view goes back to the first
    ''' property; any exception is shown through RedisplayError.
    ''' </summary>
    Private Sub PropertyNav_DeleteItem(ByVal sender As Object, ByVal e As FENRIZA.Excise.ExciseWeb.FENRIZANav.FENRIZANavEvent) Handles PropertyNav.DeleteItem

        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
        Try
            Dim rentalPropertId As Integer = Convert.ToInt32(RentalPropertyEdit1.ctrl_lblPropertyId)
            If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                Dim tp As cRentalProperty = DataLayerHelper.GetRentalPropertyBySql(String.Format("Select top(1) * from tblRentalProperty (nolock) where rentalpropertyid={0}", rentalPropertId))
                ' In vellelor counties, active properties are kept and a message is left instead.
                If tp.Status = "A" Then
                    Session("cExciseMasterInfoMessage") = String.Format("{0}-{1} was not deleted because it is status ACTIVE.", tp.RentalPropertyID, tp.RentalPropertyName)
                    Return
                End If


            End If
            Dim sql As String = "Delete from tblRentalProperty where rentalpropertyid = " & rentalPropertId
            DataLayer.DataBase.ExecuteNonQuery(sql)

            ' Only the snapshot with the highest groupid for this property is removed, chosen by
            ' the CTE's top(1) order by groupid desc. All status detail rows for the property are
            ' removed.
            Dim sql2 As String = "with cte
                  as  (Select top(1) [LicenseStatusDetailSnapshotID] from [tblLicenseStatusDetailSnapshot] 
                  where RentalPropertyId = " & rentalPropertId & " order by groupid desc)
                 delete ss 
                 from [tblLicenseStatusDetailSnapshot] ss
                inner join cte
                on ss.LicenseStatusDetailSnapshotID = cte.LicenseStatusDetailSnapshotID 
                
                  delete from tblLicenseStatusDetail where rentalpropertyid= " & rentalPropertId & ""
            DataLayer.DataBase.ExecuteNonQuery(sql2)

            PropertyNav.TotalItems = _Account.RentalProperties.Count()
            _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
            ddlProperties.DataSource = _Account.RentalProperties
            ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
            ddlProperties.DataValueField = "RentalPropertyID"
            ddlProperties.DataBind()

            PropertyNav.ActiveItem = 1
            currentPropertyDDLIndex = 0
            RentalPropertyEdit1.ReloadData = True
        Catch ex As Exception
            RedisplayError("The rental property could not be deleted: " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' NewItemIndex is 1-based, and the dropdown index is 0-based.
    ''' </summary>
    Private Sub PropertyNav_NextItem(ByVal sender As Object, ByVal e As FENRIZA.Excise.ExciseWeb.FENRIZANav.FENRIZANavEvent) Handles PropertyNav.NextItem
        '' Save here
        SaveAccountSaveDataBeforeRentalPropertyNav(_Account)
        RentalPropertyEdit1.ReloadData = True

        currentPropertyDDLIndex = e.NewItemIndex - 1

    End Sub
    ''' <summary>
    ''' Saves the account fields, then the property being edited, so page edits are stored before
    ''' the editor reloads another property.
    ''' </summary>
    Private Sub SaveAccountSaveDataBeforeRentalPropertyNav(tAccount As cAccount)
        SaveAccountData(False, False)
        Dim message As New StringBuilder
        RentalPropertyEdit1.SavePropertyData(message)
    End Sub

    Private Sub PropertyNav_PrevItem(ByVal sender As Object, ByVal e As FENRIZA.Excise.ExciseWeb.FENRIZANav.FENRIZANavEvent) Handles PropertyNav.PrevItem
        '' Save here
        SaveAccountSaveDataBeforeRentalPropertyNav(_Account)
        Dim message As New StringBuilder
        RentalPropertyEdit1.SavePropertyData(message)
        RentalPropertyEdit1.ReloadData = True

        currentPropertyDDLIndex = e.NewItemIndex - 1

    End Sub

    ''' <summary>
    ''' The current property is saved before anything else. A selected value of "0" stops after that
    ''' save. Otherwise the navigator gets the 1-based position of the chosen id in the account's
    ''' property list.
    ''' </summary>
    Private Sub ddlProperties_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlProperties.SelectedIndexChanged
        Dim message As New StringBuilder
        RentalPropertyEdit1.SavePropertyData(message)
        If ddlProperties.SelectedValue.ToLower = "0" Then Return
        RentalPropertyEdit1.RentalPropertyID = CInt(ddlProperties.SelectedValue)
        Dim i As Integer = 1
        For Each rp As cRentalProperty In _Account.RentalProperties
            If rp.ID = CInt(ddlProperties.SelectedValue) Then
                PropertyNav.ActiveItem = i
                Exit For
            End If
            i = i + 1
        Next
        RentalPropertyEdit1.ReloadData = True
        _CurrentPropertyDDLIndex = ddlProperties.SelectedIndex

    End Sub
#End Region

    Protected Sub imgViewHistory_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistory.Click
        ' Each audit log link passes the working account number as row id and the encoded current
        ' URL so the log can return here.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblaccount&rowid=" & Me.hfWorkingAccountNumber.Value & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub

    Protected Sub imgViewHistoryManagedAccount_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistoryManagedAccount.Click
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblmanagedaccount&rowid=" & Me.hfWorkingAccountNumber.Value & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub
    Protected Sub imgViewHistoryDocument_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistoryDocument.Click
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblDocument&rowid=" & Me.hfWorkingAccountNumber.Value & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub
    ''' <summary>
    ''' Raised by the property editor, which asks the page to save the account fields and show any
    ''' error.
    ''' </summary>
    Private Sub RentalPropertyEdit1_SaveCurrentAccountInfo(sender As Object, e As EventArgs) Handles RentalPropertyEdit1.SaveCurrentAccountInfo
        Dim errMsg As String = SaveAccountData(False, False)
        RedisplayError(errMsg)

    End Sub

    ''' <summary>
    ''' The name is trimmed back into the textbox. It fails when empty or when it contains both
    ''' "NEW" and "ACCOUNT" in any case and order, e.g. "Account renewal" fails because "renewal"
    ''' contains "new". Employees also get the payment frequency checks.
    ''' </summary>
    Public Sub VerifyAccountData(sbErrors As System.Text.StringBuilder, tAccount As cAccount)
        txtName.Text = txtName.Text.Trim
        If txtName.Text = String.Empty Then
            sbErrors.AppendLine("Account Name is required.")
        End If
        If txtName.Text.ToUpper.Contains("NEW") Then
            If txtName.Text.ToUpper.Contains("ACCOUNT") Then
                sbErrors.AppendLine("A meaningfull Account Name is required.")
            End If
        End If

        If IsEmployee() Then
            NotifyChangesToPaymenetFequency(sbErrors, tAccount)
        End If


    End Sub

End Class
