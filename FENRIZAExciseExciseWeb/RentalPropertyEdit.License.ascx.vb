Option Compare Text

#Region " Imports "

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

#End Region

Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

#Region " Private Properties "

    ''' <summary>
    ''' Nothing until the host assigns it. ManageLicenseFields reads HasSubAccounts from it and
    ''' btnFindProperty_Click reads its ID, so it must be set before either one runs.
    ''' </summary>
    Public _Account As cAccount
    ''' <summary>
    ''' Zero until assigned. ValidateParcelID falls back to hfActivePropertyID while this is 0, and
    ''' MoveToAnotherRentalProperty sets it before redirecting.
    ''' </summary>
    Private _RentalPropertyID As Integer

#End Region

#Region " Controls "

    Protected WithEvents idLblAccountId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents idLblRentalPropertyId As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Filled by LoadtddlAccountsBelongingToManagementCompany with RentalPropertyID as each item's
    ''' value. MoveToAnotherRentalProperty reads the selected value back as a property ID.
    ''' </summary>
    Protected WithEvents ddlAccountsManaged As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtParcelID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents trLicenseNumber As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents txtLicenseNumber As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtLicenseNumberState As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtFictitiousNumber As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents trOfddlRDCDepartment As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents idLblOfddlRDCDepartment As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Item value "0" is the placeholder that InitddlRDCDepartment inserts.
    ''' GetRDCClassificationEvent passes the selected value to LoadRDCClassificationTable, which
    ''' ignores 0.
    ''' </summary>
    Protected WithEvents ddlRDCDepartment As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents trOfddlClassification As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents idLblOfddlClassification As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddlRDCClassification As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rdpFirstRentalDateActivity As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents trOfLicenseBegin As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents idLblOfLicenseBegin As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rdpLicenseBeginDate As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents trLicenseExpiresDate As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents idLblOfLicenseExpires As Global.System.Web.UI.WebControls.Label
    Protected WithEvents rdpLicenseExpiresDate As Global.Telerik.Web.UI.RadDatePicker
    Protected WithEvents rdpPurchaseDate As Global.Telerik.Web.UI.RadDatePicker
    ''' <summary>
    ''' ValidateCustom enables this validator and sets IsValid to False when a required purchase
    ''' date is missing, so its error message shows even though the markup may leave it disabled.
    ''' </summary>
    Protected WithEvents rdpPurchaseDateValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents hfActivePropertyID As Global.System.Web.UI.WebControls.HiddenField

#End Region


#Region "Event SaveCurrentAccountInfo"
    ''' <summary>
    ''' Event Save a cAccount before load or redirect to a new RentalPropertyEdit
    ''' </summary>
    ''' <remarks></remarks>
    Public Event SaveCurrentAccountInfo As SaveCurrentAccountInfoEventHandler
#End Region

    ''' <summary>
    ''' Shared, so it reads no control state and works only from its arguments and the data layer.
    ''' It loads the account's license return for the period and has the batch log compute per-row
    ''' dollar amounts. It then adjusts hazmat fees by classification and, depending on return
    ''' status and statusOfActiveOnly, rewrites fee amounts, totals due and statuses and saves them.
    ''' Because of Option Compare Text, every = comparison on codes and statuses here ignores case.
    ''' </summary>
    Public Shared Function UpdateOrCreateOneLicenseReturn(tAccount As cAccount,
                                                          dl As ExciseDataLayer,
                                                          returnYear As Integer,
                                                          returnMonth As Integer,
                                                          BTLincenseYearMultipler As Decimal,
                                                          statusOfActiveOnly As Boolean,
                                                          returnType As String,
                                                          Optional sourceComment As String = "",
                                                          Optional IsNumberUnistChange As String = "",
                                                          Optional parIsLOBAdded As String = "",
                                                          Optional parNewRentalPropertyIdAdded As Integer = Nothing) As cReturn
        ' Stays Nothing for inactive accounts, so callers must handle a Nothing result.
        Dim tReturn As cReturn = Nothing
        ' First, try to load a return for the given month.

        'STOP CREATING FUTURE LICENSE RETURNS for future periods and active accounts
        If Not tAccount.IsActive Then
            Return tReturn
        End If

        Dim batchGuid As String = String.Empty

        ' Everything below reads members of tReturn with no Nothing check.
        tReturn = tAccount.GetVellelorLicenseReturnForCurrentYear(returnYear, returnMonth, returnType, sourceComment) ' single return for current year


        ' The returned guid ties together the per-row amounts computed for this account and
        ' period. The next line reads those rows back by that guid.
        batchGuid = cBatchLog.SetDollarAmountsInReturnsByAccount(tReturn.AccountID, returnYear, returnMonth, returnType)
        ' Amounts in these rows are strings and are parsed with Decimal.TryParse further down.
        Dim y As List(Of BtReturnDollarProperties) = cBatchLog.GetAmountDuePerReturn(dl.DataBase.GetConnectionStringFull(), batchGuid)

        For Each z As BtReturnDollarProperties In y
            ' Rows without a classification skip the fee overrides but are not removed from y, so
            ' the loops below still see them.
            If String.IsNullOrWhiteSpace(z.RDCClassificationId) Then Continue For
            Dim cRDCClass As cRDCClassification = DataLayerHelper.GetRDCClassificationById(Convert.ToInt32(z.RDCClassificationId))

            'Comment code if we don't want to override BTL 835 fee
            'this step does not save the amount in the DB for this particualar BTR return. In order to save we need to reset the value setted into the return
            If cRDCClass.Code = "835" AndAlso cRDCClass.OverrideDepartmentFeeActive = True Then
                z.HazmatFee = cRDCClass.OverrideFlatRate.ToString 'not sure why there's two properties for this, just setting both anyway
            End If


            'Dont charge any extra fee of Hazmat for these two BTL account. Again, this need to be reset.
            If cRDCClass.Code = "835" Then
                'do nothing
            Else
                If tReturn.ReturnYear > 2021 Then
                    If cRDCClass.Code.ToLower = "hw" Or cRDCClass.Code = "802" Then
                        z.HazmatFee = "41"
                    End If
                Else
                    If tReturn.ReturnYear <= 2021 Then
                        If cRDCClass.Code.ToLower = "hw" Or cRDCClass.Code = "802" Then
                            z.HazmatFee = "39"
                        End If
                    End If
                End If
            End If
        Next

        'Update active license based on Month cutoff..Not installation date anymore
        Dim udpateOwingAmountPerPricePeriod As Boolean = False
        ' Active returns, and inactive returns of type LE, get fees recomputed per period. Any
        ' other status skips this block.
        If tReturn.Status = "A" Then udpateOwingAmountPerPricePeriod = True
        If tReturn.Status = "I" AndAlso tReturn.ReturnType = "LE" Then udpateOwingAmountPerPricePeriod = True

        If udpateOwingAmountPerPricePeriod Then
            For Each LOB As BtReturnDollarProperties In y
                ' IDs are compared as strings, so only the rows belonging to this exact account
                ' and return are applied.
                If (tReturn.AccountID.ToString = LOB.accountid AndAlso tReturn.ReturnID.ToString = LOB.returnid) Then
                    Dim NonHazmatFee As Decimal = 0
                    ' If the text does not parse, TryParse leaves 0.
                    Decimal.TryParse(LOB.NonHazmatFee, NonHazmatFee)
                    tReturn.BTLincenseYearMultipler = BTLincenseYearMultipler 'if we created a new oLicense then this need to be set before using it
                    ' Worked example: a fee of "39" with multiplier 0.333 gives 12.987, which
                    ' rounds to 12.99. A value of 12.345 rounds away from zero to 12.35.
                    NonHazmatFee = Decimal.Multiply(NonHazmatFee, tReturn.BTLincenseYearMultipler)
                    'add new rounding to 2 here
                    NonHazmatFee = Math.Round(NonHazmatFee, 2, MidpointRounding.AwayFromZero)
                    ' A zero or unparsable fee becomes 1 on this path only. The non-active path
                    ' below has no such minimum.
                    If NonHazmatFee = 0 Then NonHazmatFee = 1

                    Dim HazmatFee As Decimal = 0
                    Decimal.TryParse(LOB.HazmatFee, HazmatFee)
                    'now save on the DB

                    Dim tPeriodRate As cPeriodRate = DataLayerHelper.GetPeriodRate(returnYear, returnMonth)
                    If tPeriodRate.PeriodRateID > 0 Then ' we still dont want to handle add LOB on diff years
                        tReturn.BTReturnDueDate = tPeriodRate.DueDate
                        ' For example, a non-hazmat fee of 19.50 and a hazmat fee of 41 give a
                        ' TotalDue of 60.50.
                        tReturn.TotalDue = NonHazmatFee + HazmatFee
                        tReturn.Fee1Amount = NonHazmatFee
                        tReturn.Fee1Type = returnType

                        ' Fee2 is filled only for a positive hazmat amount and is cleared
                        ' otherwise, so a fee removed since the last run is wiped from the return.
                        If HazmatFee > 0 Then
                            tReturn.Fee2Amount = HazmatFee
                            tReturn.Fee2Type = "HW" ' dont dynamically get this to 779 as it would create too many issues. Besides it has been 779 for years
                            tReturn.Fee2Description = "Hazmat"
                        Else
                            tReturn.Fee2Amount = 0
                            tReturn.Fee2Type = ""
                            tReturn.Fee2Description = ""
                        End If
                        tReturn.Fee1Description = "License Fee"
                        ' Estimates are forced to status I. A return that entered as A with type
                        ' LE leaves as I, and it still qualifies for this block on later calls
                        ' through the LE rule above.
                        If returnType = "LE" Then
                            tReturn.Fee1Description = "License Fee Estimate"
                            tReturn.Status = "I"
                        End If

                        ' Saves once per matching row. If several rows match, each one overwrites
                        ' the same return and the last row wins.
                        tReturn.Save()
                    End If
                End If
            Next
        End If

        ' The balance pass below runs only when the caller asks for more than active-only
        ' handling.
        If Not statusOfActiveOnly Then
            Dim bIsCurrentYear = False
            ' If the current calendar year is N, returns for both N and N+1 count as current.
            If tReturn.ReturnYear = DateTime.Now.Year Or tReturn.ReturnYear = DateTime.Now.Year + 1 Then bIsCurrentYear = True


            ' Qualifies when the return is either current-year and paid (P) or has a balance (B),
            ' and only for months before 10. For example, status B in month 9 qualifies for any
            ' year, while status P for year N+2 does not.
            If ((bIsCurrentYear AndAlso tReturn.Status = "P") Or tReturn.Status = "B") AndAlso tReturn.ReturnMonth < 10 Then 'October 1 is the cut-off datedo not Set monthly BTL to partial or BTL monthly..Update P to BTL and any Partial to BTL. Partial means R which was a mistake 
                'now save on the DB
                For Each LOB As BtReturnDollarProperties In y
                    If (tReturn.AccountID.ToString = LOB.accountid AndAlso tReturn.ReturnID.ToString = LOB.returnid) Then  ' somehow other returns got in here as well.
                        Dim NonHazmatFee As Decimal = 0
                        Decimal.TryParse(LOB.NonHazmatFee, NonHazmatFee)
                        tReturn.BTLincenseYearMultipler = BTLincenseYearMultipler 'if we created a new oLicense then this need to be set before using it
                        NonHazmatFee = Decimal.Multiply(NonHazmatFee, tReturn.BTLincenseYearMultipler)
                        'added new rounding to 2 here 4-29-2024
                        NonHazmatFee = Math.Round(NonHazmatFee, 2, MidpointRounding.AwayFromZero)
                        Dim HazmatFee As Decimal = 0
                        Decimal.TryParse(LOB.HazmatFee, HazmatFee)
                        If HazmatFee > 0 Then
                            tReturn.Fee2Amount = HazmatFee
                            tReturn.Fee2Type = "HW" ' dont dynamically get this to 779 as it would create too many issues. Besides it has been 779 for years
                            tReturn.Fee2Description = "Hazmat"
                        Else
                            tReturn.Fee2Amount = 0
                            tReturn.Fee2Type = ""
                            tReturn.Fee2Description = ""
                        End If


                        ' only tell customer of new balance if a subsequent payment needs to be made.
                        Dim currentFiscalYear As Integer = cLicense.ToFiscalYear(DateTime.Now)
                        ' An underpaid return moves to B with the new total due. For example,
                        ' TotalPaid 50 against fees of 60.50 gives status B and TotalDue 60.50.
                        ' Fee1Amount is not updated on this path.
                        If tReturn.TotalPaid < (NonHazmatFee + HazmatFee) Then  'accountant needs to inspect and remove the credit or Give a refund = verbal change How to do a refund on prims and pay equivalent
                            tReturn.Status = "B"
                            tReturn.TotalDue = NonHazmatFee + HazmatFee
                            tReturn.Fee1Type = returnType

                            ' Both branches save under the same test, ReturnYear >=
                            ' currentFiscalYear. A return for an earlier fiscal year is changed in
                            ' memory here but not saved.
                            If dl.Settings.BTOnlyNo_R_Returns AndAlso IsNumberUnistChange = "yes" AndAlso tReturn.ReturnYear >= currentFiscalYear Then
                                tReturn.Save()
                            ElseIf tReturn.ReturnYear >= currentFiscalYear Then
                                tReturn.Save()
                            End If


                            'Requested on 04-05-2023 becaue the prepayment will be never used. If BTL is at zero, then prepayment will freeze.

                            Dim sQuery2 As String = String.Format("Select * from tblReturn (nolock) where accountid={0} and returnyear>{1} and returntype='LF' and status='P' ", tReturn.AccountID, tReturn.ReturnYear)
                            Dim tReturns2 As cReturns = DataLayerHelper.GetReturnsSql(sQuery2)
                            For Each tReturnMLLookAhead As cReturn In tReturns2
                                ' Later paid LF returns are reopened as B and given this return's
                                ' TotalDue. They are saved under the same fiscal-year test as
                                ' above.
                                tReturnMLLookAhead.Status = "B"
                                tReturnMLLookAhead.TotalDue = tReturn.TotalDue ' credit balance pays for this one fully or partially
                                If dl.Settings.BTOnlyNo_R_Returns AndAlso IsNumberUnistChange = "yes" AndAlso tReturn.ReturnYear >= currentFiscalYear Then
                                    tReturnMLLookAhead.Save()
                                ElseIf tReturn.ReturnYear >= currentFiscalYear Then
                                    tReturnMLLookAhead.Save()
                                End If
                            Next
                        End If
                        'altered return if new fee lower than credit then P else - balance
                        tReturn = MarkPaidWhenLOBReduced(tReturn, NonHazmatFee, HazmatFee)

                        'added on 04/12/2023 based on BTL noncompliance
                        If dl.Settings.BTOnlyNo_R_Returns Then
                            Dim tProperty As cRentalProperty = Nothing
                            If parIsLOBAdded = "yes" Then
                                ' parNewRentalPropertyIdAdded must name a property on tAccount,
                                ' because the next line reads the begin date from the match.
                                tProperty = tAccount.RentalProperties.Where(Function(x) x.RentalPropertyID = parNewRentalPropertyIdAdded).FirstOrDefault()
                                If cLicense.ToFiscalYear(tProperty.RDCLicenseBeginDate) < currentFiscalYear Then
                                    tReturn.Status = "B"
                                    ' Leaves a balance of one cent. For example, TotalPaid 60.50
                                    ' gives TotalDue 60.51, so the return stays open with status
                                    ' B.
                                    tReturn.TotalDue = tReturn.TotalPaid + 0.01D
                                    tReturn.Save()
                                End If
                            End If

                        End If
                    End If
                Next
            End If
        End If


        ' MarkPaidWhenLOBReduced hands back the same object it was given, so this is the original
        ' return with all changes applied.
        Return tReturn
    End Function

    ''' <summary>
    ''' Marks a return paid when its payments cover the new fee total. It then carries that paid
    ''' status forward to later-year LF returns that still show a balance. It returns the object it
    ''' received.
    ''' </summary>
    Private Shared Function MarkPaidWhenLOBReduced(tReturn As cReturn, NonHazmatFee As Decimal, HazmatFee As Decimal) As cReturn
        'Need to check all previous quarterly returns to have a recent amount
        If tReturn.Status = "B" Or tReturn.Status = "A" Then 'Latest return check
            ' For example, status B with TotalPaid 70 against fees of 60.50 becomes P with
            ' TotalDue 60.50. TotalPaid is left unchanged.
            If tReturn.TotalPaid >= (NonHazmatFee + HazmatFee) Then
                tReturn.Status = "P"
                tReturn.TotalDue = NonHazmatFee + HazmatFee
                tReturn.Save()
                'Requested on 04-05-2023 becaue the prepayment will be never used. If BTL is at zero, then prepayment will freeze.
                Dim sQuery2 As String = String.Format("Select * from tblReturn (nolock) where accountid={0} and returnyear>{1} and returntype='LF' and status='B' ", tReturn.AccountID, tReturn.ReturnYear)
                Dim tReturns2 As cReturns = DataLayerHelper.GetReturnsSql(sQuery2)
                For Each tReturnMLLookAhead As cReturn In tReturns2
                    tReturnMLLookAhead.Status = "P"
                    tReturnMLLookAhead.TotalDue = tReturn.TotalDue ' credit balance pays for this one fully or partially
                    tReturnMLLookAhead.Save()

                Next
            End If
        End If
        Return tReturn
    End Function

    ''' <summary>
    ''' Returns tReturn as given, without reading the fee arguments.
    ''' </summary>
    Private Shared Function UdpateWhenLOBAdded4PreviousFY(tReturn As cReturn, NonHazmatFee As Decimal, HazmatFee As Decimal) As cReturn
        Return tReturn
    End Function


    ''' <summary>
    ''' Extra validation on the page level
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ValidateCustom() As Boolean
        ' Returns False only for a missing required purchase date. The rule applies when the
        ' PurchaseDate field default for tblRentalProperty exists and is marked required, and the
        ' user is not an employee or the setting applies required fields to admins. An employee
        ' with RequiredFieldsApplyToAdmin off passes with an empty date.
        Dim result As Boolean = True
        Dim rField As cFieldDefault = EPage.FieldDefaults.GetByFieldNameFieldTableName("PurchaseDate", "tblRentalProperty")
        If Not rField Is Nothing AndAlso rField.IsRequired AndAlso Not rdpPurchaseDate.SelectedDate.HasValue AndAlso (Not DataLayer.IsEmployee() OrElse Globals.Settings.RequiredFieldsApplyToAdmin) Then
            rdpPurchaseDateValidator.Enabled = True
            rdpPurchaseDateValidator.IsValid = False
            result = False

        End If

        Return result
    End Function

    Public Function ValidateParcelID() As String
        ' The trimmed text is written back into the box, so both the page and the code below see
        ' the trimmed value.
        txtParcelID.Text = txtParcelID.Text.NullSafeTrim()

        ' An empty ID, or one starting with the 00000-000- prefix, skips the duplicate check and
        ' returns no warning.
        If txtParcelID.Text = String.Empty Or txtParcelID.Text.StartsWith("00000-000-") Then '#2503 Allow for the duplicate dummy parcel ID submit
            Return String.Empty
        End If

        ' Per-session, per-parcel throttle. The first call seeds yesterday's time so the check
        ' runs. Each check then sets the key 15 seconds ahead, so a repeat for the same parcel 10
        ' seconds later returns empty without querying, while one 16 seconds later runs again.
        Dim sessionLimitValidation = "sessionLimitValidation" & txtParcelID.Text
        If Session(sessionLimitValidation) Is Nothing Then
            Session(sessionLimitValidation) = DateTime.Now.AddDays(-1)
        End If

        Dim limitDate = Convert.ToDateTime(Session(sessionLimitValidation))

        If limitDate > DateTime.Now Then
            Return String.Empty
        Else
            Session(sessionLimitValidation) = DateTime.Now.AddSeconds(15)
        End If

        Dim result As New Text.StringBuilder()

        Dim parcelId As String = txtParcelID.Text.Trim()
        ' While no ID has been set, the property ID is taken from the hidden field.
        If _RentalPropertyID = 0 Then
            _RentalPropertyID = CIntFromObj(hfActivePropertyID.Value)
        End If

        Dim rentalProperty As New cRentalProperty(DataLayer.DataBase, DataLayer.Globals)
        rentalProperty.Load(_RentalPropertyID)

        ' The check runs only for a loaded, existing property whose parcel ID was changed from the
        ' stored one.
        If txtParcelID.Text.Length > 0 AndAlso Not String.IsNullOrEmpty(parcelId) AndAlso rentalProperty.RentalPropertyID > 0 AndAlso parcelId <> rentalProperty.ParcelID Then
            Dim dList As New List(Of String)
            Dim accountIds As String = String.Empty
            Dim command As New SqlClient.SqlCommand("SELECT trp.RentalPropertyID, trp.AccountID FROM tblRentalProperty AS trp WHERE ParcelID = @ParcelId AND RentalPropertyID <> @RentalPropertyId")
            command.Parameters.Add("@ParcelId", SqlDbType.VarChar).Value = txtParcelID.Text
            command.Parameters.Add("@RentalPropertyId", SqlDbType.Int).Value = RentalPropertyID

            Dim ds = dl.DataBase.ExecuteDataSet(command)
            If Not ds Is Nothing AndAlso ds.Tables.Count > 0 AndAlso ds.Tables(0).Rows.Count > 0 Then
                result.AppendFormat("The parcel #{0} is listed on the following accounts:", txtParcelID.Text)
                ' The query already excludes the current property, and the loop also skips rows
                ' whose property ID equals the loaded one. Account IDs are then listed once each
                ' through dList.
                For Each drow As DataRow In ds.Tables(0).Rows
                    accountIds = Convert.ToString(drow(0))
                    If accountIds = rentalProperty.RentalPropertyID.ToString() Then
                        Continue For
                    End If

                    ' Example: rows (11,5), (12,5) and (13,7) produce "The parcel #X is listed on
                    ' the following accounts: 5, 7. Do you still wish to continue?"
                    accountIds = Convert.ToString(drow(1))
                    If Not dList.Contains(accountIds) Then
                        result.AppendFormat(" {0},", accountIds)
                        dList.Add(accountIds)
                    End If
                Next

                ' Drops the trailing comma left by the last appended account.
                If CStr(result(result.Length - 1)) = "," Then
                    result.Remove(result.Length - 1, 1)
                End If

                result.Append(". Do you still wish to continue?")
            End If

        End If

        ' An empty result means there is no conflict. Any other text is a confirmation question
        ' for the user.
        Return result.ToString().Trim()
    End Function

    ''' <summary>
    ''' Shows the license rows only when the account has no sub-accounts and licenses are enabled.
    ''' Only employees may edit them; other users see them disabled in gray. The department and
    ''' classification lists and the dates are then filled from tRentalProperty.
    ''' </summary>
    Private Sub ManageLicenseFields(ByVal tRentalProperty As cRentalProperty)
        Dim ds As ExciseDataLayer = DataLayer
        Dim display As String = "none"
        ' 3-20-2017: Business Tax needs to have a flat rate of $41 which is entirely Hazmat Tax. 
        ' Please remove the Non-Hazmat Tax of $39 from the fee schedule.

        ' Do not check for license type because a customer needs this feature

        If (Not _Account.HasSubAccounts) AndAlso ds.Settings.EnableLicenses Then
            display = "block"
        End If

        ' A display style hides the rows while they are still rendered and posted, unlike Visible
        ' False.
        trLicenseNumber.Style.Add("display", display)

        trOfddlRDCDepartment.Style.Add("display", display)
        trOfddlClassification.Style.Add("display", display)
        trOfLicenseBegin.Style.Add("display", display)
        trLicenseExpiresDate.Style.Add("display", display)
        ' With the rows hidden, the lists and fields are neither enabled nor filled.
        If display = "none" Then

            'for total invisibility there is a javascript attached to the page which has better chance to get the controls hidden from the user eyes

            Return
        End If

        Dim bUserCanEdit As Boolean = True
        If Not IsEmployee() Then bUserCanEdit = False

        FindControlSetEnabled(txtLicenseNumber, bUserCanEdit)
        FindControlSetEnabled(txtLicenseNumberState, bUserCanEdit)
        FindControlSetEnabled(txtFictitiousNumber, bUserCanEdit)

        FindControlSetEnabled(ddlRDCDepartment, bUserCanEdit)
        FindControlSetEnabled(ddlRDCClassification, bUserCanEdit)
        FindControlSetEnabled(rdpLicenseBeginDate, bUserCanEdit)
        FindControlSetEnabled(rdpFirstRentalDateActivity, bUserCanEdit)
        FindControlSetEnabled(rdpLicenseExpiresDate, bUserCanEdit)


        FindControlSetEnabled(idLblOfddlRDCDepartment, bUserCanEdit)
        FindControlSetEnabled(idLblOfddlClassification, bUserCanEdit)
        FindControlSetEnabled(idLblOfLicenseBegin, bUserCanEdit)
        FindControlSetEnabled(idLblOfLicenseExpires, bUserCanEdit)


        ' A DropDownList throws at render when more than one item is selected, so earlier
        ' selections are cleared before new ones are set.
        ddlRDCDepartment.ClearSelection()
        ddlRDCClassification.ClearSelection()
        ' The department list loads only once. The classification list reloads for the property's
        ' department, and department 0 leaves it as it was.
        InitddlRDCDepartment()
        LoadRDCClassificationTable(tRentalProperty.RDCDepartmentId)

        ' FindByValue returns Nothing for a department that is no longer listed. The selection
        ' then stays cleared and the placeholder shows.
        Dim cb As Object = ddlRDCDepartment.Items.FindByValue(tRentalProperty.RDCDepartmentId.ToString)
        If Not cb Is Nothing Then
            ddlRDCDepartment.Items.FindByValue(tRentalProperty.RDCDepartmentId.ToString).Selected = True
        End If

        ' work Item 10456
        Dim c As ListItem = ddlRDCClassification.Items.FindByValue(tRentalProperty.RDCClassificationId.ToString)
        If Not IsNothing(c) Then
            c.Selected = True
        End If


        rdpLicenseExpiresDate.SelectedDate = tRentalProperty.RDCLicenseExpireDate.Date.ToNullableDate
        rdpLicenseBeginDate.SelectedDate = tRentalProperty.RDCLicenseBeginDate.Date.ToNullableDate
        ' A year of 1900 or less is treated as no date, and the license begin date is shown
        ' instead. For example, a default date with year 1 shows the begin date.
        If tRentalProperty.FirstRentalDateActivity.Date.Year > 1900 Then
            rdpFirstRentalDateActivity.SelectedDate = tRentalProperty.FirstRentalDateActivity.Date.ToNullableDate
        Else
            rdpFirstRentalDateActivity.SelectedDate = tRentalProperty.RDCLicenseBeginDate.Date.ToNullableDate
        End If
        txtLicenseNumber.Text = tRentalProperty.RDCLicenseNumber
        txtLicenseNumberState.Text = tRentalProperty.LicenseNumberState

    End Sub

    ''' <summary>
    ''' Returns early once the list has items, so with view state on, the database query runs only
    ''' on the first load.
    ''' </summary>
    Public Sub InitddlRDCDepartment()
        ' load IT a single time
        If ddlRDCDepartment.Items.Count >= 1 Then
            Return
        End If

        ddlRDCDepartment.Items.Clear()

        ' Lists only active departments, sorted by description.
        Dim dt As DataTable = dl.DataBase.GetDataSet("Select * From tblRDCDepartment WITH(NOLOCK) WHERE [ACTIVE]='1' Order By [Description] ", False).Tables(0)

        PopulateDropDown(ddlRDCDepartment, dt, "RDCDepartmentId", "Description")

        ' The placeholder is inserted after binding so it sits at index 0 with value "0".
        Dim li As New ListItem("[Please Select One]", "0")
        ddlRDCDepartment.Items.Insert(0, li)
        ' Set after the bind, so any later DataBind on this list appends to the existing items
        ' instead of replacing them.
        ddlRDCDepartment.AppendDataBoundItems = True
    End Sub

    Sub LoadRDCClassificationTable(ByVal RDCDepartmentID As Integer)

        If RDCDepartmentID = 0 Then
            Return
        End If

        ' RDCDepartmentID is an Integer, so only digits are formatted into this query.
        Dim sSQL As String = String.Format("SELECT [RDCClassificationId], [Description] FROM tblRDCClassification WITH(NOLOCK) where Acitve=1  AND RDCDepartmentId={0} Order by [Description]", RDCDepartmentID)

        ' This local dl hides the class field of the same name for the rest of the method.
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim dt As DataTable = dl.DataBase.GetDataSet(sSQL, False).Tables(0)

        ' Clearing is needed because AppendDataBoundItems was set True on an earlier call. Without
        ' it, DataBind would add duplicate items.
        ddlRDCClassification.Items.Clear()

        PopulateDropDown(ddlRDCClassification, dt, "RDCClassificationId", "Description")

        Dim li As New ListItem("[Please Select One]", "0")
        ddlRDCClassification.Items.Insert(0, li)
        ddlRDCClassification.AppendDataBoundItems = True

    End Sub

    ''' <summary>
    ''' Selecting the placeholder "0" clears the classification selection but keeps the previous
    ''' department's items, because LoadRDCClassificationTable returns early for 0.
    ''' </summary>
    Public Sub GetRDCClassificationEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        ' reload the classifications of the selected department
        ddlRDCClassification.ClearSelection()
        LoadRDCClassificationTable(Convert.ToInt32(ddlRDCDepartment.SelectedValue))
    End Sub

    ''' <summary>
    ''' Tries two lookups: one by the full unique ID from the page, and one through the content
    ''' placeholder of a master found as ctl100. Either control that is found gets the style.
    ''' DirectCast throws if the control found is not an HtmlControl.
    ''' </summary>
    Sub FindControlSetDisplay(ByVal controlName As String, ByVal displayValue As String)
        Dim ctl As HtmlControls.HtmlControl = DirectCast(Page.FindControl("ctl00$ContentPlaceHolder1$" & controlName), HtmlControls.HtmlControl)
        If Not ctl Is Nothing Then
            ctl.Style.Add("display", displayValue)
        End If

        Dim mp As MasterPage = DirectCast(FindControl("ctl100"), MasterPage)

        If Not mp Is Nothing Then
            Dim cph As ContentPlaceHolder = DirectCast(mp.FindControl("ContentPlaceHolder1"), ContentPlaceHolder)
            Dim sctl As HtmlControls.HtmlControl = DirectCast(cph.FindControl(controlName), HtmlControls.HtmlControl)
            If Not sctl Is Nothing Then
                sctl.Style.Add("display", displayValue)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Nothing is ignored. Disabled controls are also colored gray, and enabled ones black.
    ''' </summary>
    Sub FindControlSetEnabled(ByVal ctl As WebControls.WebControl, ByVal enabled As Boolean)
        If ctl Is Nothing Then
            Return
        End If

        ctl.Enabled = enabled
        If enabled Then
            ctl.ForeColor = Drawing.Color.Black
        Else
            ctl.ForeColor = Drawing.Color.Gray
        End If


    End Sub


    ''' <summary>
    ''' DataBind replaces the items unless AppendDataBoundItems is already True on the list.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList,
                               ByRef pData As DataTable,
                               Optional ByVal psValueField As String = "Code",
                               Optional ByVal psTextField As String = "Description")
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField
        pDropdowntoPopulate.DataValueField = psValueField

        pDropdowntoPopulate.DataBind()
    End Sub

    Protected Sub btnFindProperty_Click(sender As Object, e As EventArgs) Handles btnFindProperty.Click
        ' Handlers of SaveCurrentAccountInfo run synchronously here, before the redirect.
        ' Response.Redirect ends the request, so nothing after it runs.
        RaiseEvent SaveCurrentAccountInfo(Me, Nothing)

        Response.Redirect("~/PAODataLookup.aspx?id=" & _Account.ID & "&rpId=" & RentalPropertyID)
    End Sub

    Public Sub MoveToAnotherRentalProperty(sender As Object, mdcea As EventArgs)
        ' On a first load nothing happens, because only a postback carries the user's choice from
        ' the list.
        If Not IsPostBack Then
            Return
        End If

        Dim accountId As Integer = CIntFromObj(Request.QueryString("id"))
        RaiseEvent SaveCurrentAccountInfo(Me, Nothing)

        Dim sbErrList As New System.Text.StringBuilder()

        SavePropertyData(sbErrList)

        ' The item value is a RentalPropertyID, as bound in
        ' LoadtddlAccountsBelongingToManagementCompany.
        Dim rentalpropertyId = ddlAccountsManaged.SelectedItem.Value

        ' CIntFromObj makes the value an integer, so only digits reach the SQL text.
        Dim updatedRentProp = DataLayerHelper.GetRentalPropertyBySql($"select top(1) * from tblrentalproperty (nolock) where rentalpropertyid={CIntFromObj(rentalpropertyId)} ")

        Call Me.GetSetAccountAndRentalId(False, updatedRentProp.AccountID, updatedRentProp.RentalPropertyID)

        ' Session keeps both IDs for the request that the redirect starts.
        Session("idLblAccountId") = updatedRentProp.AccountID.ToString()
        Session("idLblRentalPropertyId") = updatedRentProp.RentalPropertyID.ToString()

        ' Instance fields are discarded when the redirect ends this request. The next request gets
        ' its IDs from the query string and session.
        _RentalPropertyID = updatedRentProp.RentalPropertyID
        _Account = DataLayerHelper.GetAccount(updatedRentProp.AccountID)
        Response.Redirect($"~/EditAccount.aspx?id={updatedRentProp.AccountID}&rpId={updatedRentProp.RentalPropertyID}")
    End Sub

    ''' <summary>
    ''' Fills ddlAccountsManaged with rental properties. Employees and management users see the
    ''' properties of the manager account and of the accounts it manages. Everyone else sees the
    ''' properties of every account owned by the same user. Each item's value is a RentalPropertyID.
    ''' </summary>
    Public Sub LoadtddlAccountsBelongingToManagementCompany()
        Dim accountId As Integer = 0
        Dim rentalPropertyId As Integer = 0
        Call Me.GetSetAccountAndRentalId(True, accountId, rentalPropertyId)

        Dim managedAccount As cAccount = Nothing
        Dim activeUser As cUser = DataLayerHelper.GetUserById(ExciseWebGlobal.CurrentUser().UserID)
        ' Or evaluates both sides, so activeUser is read even for employees.
        If Me.IsEmployee() Or activeUser.UserType.ToLower() = "mgmt" Then
            managedAccount = DataLayerHelper.GetManagerAccount_MaybeHimself(accountId)
        End If
        Dim sql As String = ""

        If managedAccount Is Nothing Then
            Dim actualAccount As cAccount = DataLayerHelper.GetAccount(accountId)
            ' Item text is account, name and property ID. For example, account 5, property "Oak",
            ' ID 12 gives "5 - Oak-12".
            sql = "
                Select rp.RentalPropertyID, Cast(rp.AccountID As varchar) + ' - ' + rp.RentalPropertyName + '-' + Cast(rp.RentalPropertyID as varchar) as rpname 
                 from tblRentalProperty rp (nolock)
                 inner join tblAccount a (nolock)
                 on a.accountid = rp.AccountID
                 where userid=__userid__
                 order by rp.AccountID, rp.RentalPropertyName
                ".Replace("__userid__", actualAccount.UserID.ToString())
        End If

        If Not managedAccount Is Nothing Then

            accountId = managedAccount.AccountID

            ' Item text is account, name and first address line. In SQL Server, a NULL name or
            ' address makes the whole text NULL under default settings.
            sql = "select rp.RentalPropertyID,  Cast(rp.AccountID as varchar) + '-' + rp.RentalPropertyName + '-' + rp.RentalPropertyAddress1   as rpname  from tblRentalProperty rp (nolock) where rp.accountid = __accountId__ or rp.AccountID in
                (
                select ma.AccountID
                from tblRentalProperty rp (nolock)
                inner join tblManagedAccount ma (nolock)
                on rp.AccountID = ma.ManagedbyAccountID
                inner join tblaccount a (nolock)
                on a.AccountID = rp.AccountID
                where rp.AccountID = __accountId__
                )
        order by rp.RentalPropertyName, rp.RentalPropertyAddress1, rp.AccountID,rp.RentalPropertyID
        ".Replace("__accountId__", accountId.ToString()).Trim()
        End If

        ' Clearing is needed because AppendDataBoundItems stays True after the first bind, and
        ' DataBind would otherwise add to the old items.
        ddlAccountsManaged.Items.Clear()
        Dim dt As DataTable = dl.DataBase.GetDataSet(sql, False).Tables(0)

        If dt.Rows.Count > 0 Then
            PopulateDropDown(ddlAccountsManaged, dt, "RentalPropertyID", "rpname")
            ddlAccountsManaged.AppendDataBoundItems = True

            ddlAccountsManaged.ClearSelection()

            If rentalPropertyId > 0 Then
                ' The current property must be among the listed rows, because FindByValue returns
                ' Nothing otherwise and .Selected is read from the result.
                ddlAccountsManaged.Items.FindByValue(rentalPropertyId.ToString()).Selected = True
            Else
                ddlAccountsManaged.SelectedIndex = 0
            End If
        End If
    End Sub

End Class
