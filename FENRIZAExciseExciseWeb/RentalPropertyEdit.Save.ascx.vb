' Saves the rental property edit form into the account's rental property record and gathers
' validation messages into the caller's StringBuilder and into session flags. After the save it
' renames properties that still carry the placeholder name, if a replacement name is configured.
' The shared members build license returns for an account: CreateTheBtReturns checks settings and
' calls SaveVellelorBtReturnAmountDue. That method picks full or half-year returns from the
' working date and the earliest active property's license begin date. It then runs
' CreateBackDatedReturns, ReopenReturnsIfNewLob and CleanupDuplicateReturns in that order. Option
' Compare Text makes the = comparisons on strings here ignore case, but it does not affect
' StartsWith or Contains.
Option Compare Text

Imports FENRIZA.Excise.BL
Imports FENRIZA.Excise.ExciseWeb.ExciseWebGlobal
Imports FENRIZA.Excise.Remoting

Imports FENRIZALib


Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

    ''' <summary>
    ''' Returns the saved property ID, or 0 when the account cannot be loaded, because Exit Function
    ''' leaves the Integer result at its default. Validation messages do not stop the save: rp.Save
    ''' still runs when sbErrors has text, and the caller decides what to do with the messages.
    ''' </summary>
    Public Function SavePropertyData(ByVal sbErrors As System.Text.StringBuilder) As Integer

        Dim dl As ExciseDataLayer = Me.DataLayer

        ' On a postback where the field is still zero, the property ID is read back from the
        ' hidden field hfActivePropertyID so that the load below targets the same record.
        If _RentalPropertyID = 0 AndAlso Me.IsPostBack Then
            _RentalPropertyID = CIntFromObj(hfActivePropertyID.Value)
        End If

        ' Loads the owning account only when none is cached. A failed load ends the function
        ' before anything is saved.
        If _Account Is Nothing Then
            _Account = dl.CF.NewcAccount
            Try
                _Account.LoadFromRentalPropertyID(_RentalPropertyID)
            Catch ex As Exception
                'account id not found?
                Exit Function
            End Try
        End If

        Dim tAccountID As Integer = 0
        Dim tPropertyID As Integer = 0

        ' The account is saved before its AccountID is read, so the reload below uses the stored
        ' ID.
        _Account.Save()

        tAccountID = _Account.AccountID
        tPropertyID = _RentalPropertyID


        'update or create rentalproperty record on _account
        _Account = DataLayerHelper.GetAccount(tAccountID)
        ' If the reload by AccountID yields Nothing, it falls back to loading by property ID, and
        ' on failure it exits with 0 as above.
        If _Account Is Nothing Then
            _Account = dl.CF.NewcAccount
            Try
                _Account.LoadFromRentalPropertyID(tPropertyID)
            Catch ex As Exception
                'account id not found?
                Exit Function
            End Try
        End If

        ' Notes are saved only for employees, linked to this property's row in tblRentalProperty.
        If IsEmployee() Then
            Me.SimpleNoteEditor1.NoteLinkID = tPropertyID
            Me.SimpleNoteEditor1.NoteLinkField = "RentalPropertyID"
            Me.SimpleNoteEditor1.NoteLinkTable = "tblRentalProperty"
            Me.SimpleNoteEditor1.SaveNote()
        End If

        ' Every field assignment below changes this rp object, and they are written together by
        ' rp.Save near the end.
        Dim rp As cRentalProperty = _Account.RentalProperties(tPropertyID)
        SetContactControls(rp.RentalPropertyID, False, False)
        ' The returned text is added to sbErrors only when the account status starts with an
        ' uppercase "A". StartsWith is case-sensitive here, so a status of "a" adds nothing.
        Dim sPropertyFields = ContactProperty.StoreFieldData("Property", rp.Status)
        If Me.txtNumberUnits.Text = String.Empty Then
            ' An empty unit count is reported only when the message configuration lookup returns
            ' True for this message and control.
            If DataLayerHelper.FindFieldDefaultByMessageConfig("Property-Number of units is required.", "txtNumberUnits", False, False) = True Then
                sbErrors.Append("Property-Number of units is required.")
            End If
        End If

        If _Account.Status.StartsWith("A") Then
            sbErrors.Append(sPropertyFields)
        End If

        Dim sOwnerFields = ContactOwner.StoreFieldData("Owner", rp.Status)
        ' Owner messages depend on the status dropdown's text, not on the account status used
        ' above.
        If Me.ddlStatus.Text.StartsWith("A") Then
            sbErrors.Append(sOwnerFields)
        End If

        '======================================================================================
        'If sbErrors is 0 then validation errors are cleared when this flag set is saved again
        '======================================================================================
        If sbErrors.Length > 0 Then
            ' This flag reflects only the errors collected so far. The tax authority and locator
            ' checks below run later and set their own per-control session flags instead.
            Session("HasValidationErrors") = True
        Else
            Session("HasValidationErrors") = Nothing

            ' This shared flag on DataLayerHelper is set only when the checks so far produced no
            ' messages.
            DataLayerHelper._FindFieldDefaultByMessageConfigDefaultsWrittenFlagToReduceDBOverHead = True
        End If

        '================================================================================================
        'Validate TaxAuthorityCtl and PhysicalBusinessLocatorCtl For Active Rentals Only
        '================================================================================================
        If Me.ddlStatus.Text.StartsWith("A") Then
            ' Any exception in these checks is caught and ignored, so the remaining checks are
            ' skipped and the save goes on.
            Try
                If Me.IsEmployee Then
                    ' A list with one item or none is not validated, and neither is a hidden or
                    ' disabled one.
                    If Me.ddlTaxAuthorityType.Items.Count > 1 Then
                        If Me.ddlTaxAuthorityType.Visible AndAlso Me.ddlTaxAuthorityType.Enabled Then
                            Dim sFldName As String = "Tax Authority Is required."
                            If DataLayerHelper.FindFieldDefaultByMessageConfig(sFldName, "ddlTaxAuthorityType", True, True) Then
                                ' A selection counts as missing when its text is empty or contains
                                ' "select" in any letter case, for example "-- Select --".
                                If Me.ddlTaxAuthorityType.SelectedItem.Text = "" Or Me.ddlTaxAuthorityType.SelectedItem.Text.ToLower.Contains("select") Then
                                    sbErrors.AppendLine(sFldName & "  ")
                                    Session("HasValidationErrors_ddlTaxAuthorityType") = True
                                End If
                            End If
                        End If
                    End If

                    If Me.ddlPhysicalBusinessLocator.Items.Count > 1 Then
                        If Me.ddlPhysicalBusinessLocator.Visible AndAlso Me.ddlPhysicalBusinessLocator.Enabled Then
                            If Me.ddlPhysicalBusinessLocator.SelectedItem.Text = "" Or Me.ddlPhysicalBusinessLocator.SelectedItem.Text.ToLower.Contains("select") Then
                                Dim sFldName As String = "Physical Business Location Is required."
                                If DataLayerHelper.FindFieldDefaultByMessageConfig(sFldName, "ddlPhysicalBusinessLocator", True, True) Then
                                    ' Adds a blank line only when earlier messages exist, so the
                                    ' locator message starts on its own line.
                                    If sbErrors.Length > 0 Then
                                        sbErrors.AppendLine(String.Empty)
                                    End If
                                    sbErrors.AppendLine(sFldName & "  ")
                                    Session("HasValidationErrors_ddlPhysicalBusinessLocator") = True
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

        rp.CorrespondenceFlag = CorrespondenceSettings
        ' The hidden field holds the earlier unit count, and an empty value is treated as "0". The
        ' change flag is set only when the earlier count is above zero and differs from the new
        ' one. For example, hidden "4" and text "6" set "yes", while hidden "" and text "6" leave
        ' the flag as it was.
        rp.NumberUnits = CIntFromObj(txtNumberUnits.Text)
        hdnNumberUnits.Value = If(hdnNumberUnits.Value = "", "0", hdnNumberUnits.Value)
        If Convert.ToInt32(hdnNumberUnits.Value) > 0 AndAlso rp.NumberUnits <> Convert.ToInt32(hdnNumberUnits.Value.Trim) Then
            hdnIsNumberUnitsChange.Value = "yes"
        End If
        rp.ParcelID = txtParcelID.Text.Trim()
        ' TID, and the sales tax number below, are written only when their text boxes are enabled.
        ' Otherwise the stored value stays.
        If txtTID.Enabled Then
            rp.TID = txtTID.Text.Trim()
        End If

        'set the status with the control value
        If Me.ddlStatus.Enabled AndAlso Me.ddlStatus.Visible AndAlso Me.IsEmployee Then
            ' Status changes only when an employee can see and use the dropdown. Otherwise rp
            ' keeps the status it was loaded with.
            rp.Status = Me.ddlStatus.SelectedValue
        End If

        rp.BusinessType = ddlPropertyType.SelectedValue
        If Settings.ShowDistrictOnRentals Then
            rp.RentalPropertyDistrict = Me.ddlDistrict.SelectedValue
        End If
        rp.TaxAuthorityCode = ddlTaxAuthorityType.SelectedValue
        rp.PhysicalBusinessLocatorCode = ddlPhysicalBusinessLocator.SelectedValue
        rp.ZoneCode = ddlZone.SelectedValue
        If txtSalesTaxNumber.Enabled Then
            rp.SalesTaxNumber = Me.txtSalesTaxNumber.Text
        End If
        rp.BusinessCode = txtBusinessCode.Text
        rp.PropertyReference = txtPropertyReference.Text
        rp.OwnerBusinessType = dllOwnerBusinessType.SelectedValue
        rp.PurchaseDate = CDateFromObj(rdpPurchaseDate.SelectedDate)
        rp.AdditionalNotes = AdditionalNotesRadEditor.Content
        If IsNumeric(txtVRBOListingNum.Text) Then
            ' TryParse writes back into the property through the ByRef argument. Numeric text that
            ' is not a whole number, such as "12.5", leaves 0. Blank text gives -1, and any other
            ' text, such as "abc", leaves the stored value unchanged.
            Int32.TryParse(txtVRBOListingNum.Text, rp.VRBOListingNumber)
        ElseIf String.IsNullOrEmpty(txtVRBOListingNum.Text.Trim) Then
            'set to -1 to denote the value is blank
            rp.VRBOListingNumber = -1
        End If

        'are we free to update ExpireDate Field
        If ExciseWebGlobal.CurrentUser.Rights.CanView("EditPropertyExpireDate") Then
            ' The expire date is written only for users with the EditPropertyExpireDate right and
            ' only when a date is picked. Clearing the picker does not clear the stored date.
            If Not IsNothing(rdpPropertyExpireDate.SelectedDate) Then
                rp.RentalBecomesInactiveDate = Convert.ToDateTime(rdpPropertyExpireDate.SelectedDate)
            End If
        End If

        ' As with the expire date, an empty picker keeps the stored first activity date.
        If Not IsNothing(rdpFirstRentalDateActivity.SelectedDate) Then
            rp.FirstRentalDateActivity = Convert.ToDateTime(rdpFirstRentalDateActivity.SelectedDate)
        End If

        ' Employee-only fields. For other users these rp values keep what was loaded.
        If IsEmployee() Then
            rp.BTR_CountyLicenseNumber = txtBTR.Text
            rp.FictitiousNumber = txtFictitiousNumber.Text
            Dim tAccount As cAccount

            ' License fields are edited only when licenses are enabled and the account has no sub
            ' accounts.
            If dl.Settings.EnableLicenses = True AndAlso _Account.HasSubAccounts = False Then
                rp.RDCLicenseNumber = Me.txtLicenseNumber.Text
                rp.LicenseNumberState = Me.txtLicenseNumberState.Text

                Dim sDepartmentId As String = Me.ddlRDCDepartment.SelectedValue
                Int32.TryParse(sDepartmentId, rp.RDCDepartmentId)
                ' The classification is read from the posted form value under the control's
                ' UniqueID, not from the control itself. An empty or non-numeric value parses to
                ' 0, which the check below reports.
                Dim sClassificationId As String = (Me.Request.Form(Me.ddlRDCClassification.UniqueID))
                Int32.TryParse(sClassificationId, rp.RDCClassificationId)

                Dim tDept As cRDCDepartment = DataLayerHelper.GetRDCDepartmentByDepartmentId(rp.RDCDepartmentId)
                If Not IsNothing(rdpLicenseExpiresDate.SelectedDate) Then
                    rp.RDCLicenseExpireDate = Convert.ToDateTime(rdpLicenseExpiresDate.SelectedDate)
                End If
                If Not IsNothing(rdpLicenseBeginDate.SelectedDate) Then
                    rp.RDCLicenseBeginDate = Convert.ToDateTime(rdpLicenseBeginDate.SelectedDate)
                End If
                ' A department or classification ID below 1, including the 0 left by a failed
                ' parse, adds a message. The values are still saved.
                If rp.RDCDepartmentId < 1 Then
                    sbErrors.AppendLine("Invalid RDC Department.")
                End If
                If rp.RDCClassificationId < 1 Then
                    sbErrors.AppendLine("Invalid RDC Classification.")
                End If
                ' Skipped for status "n" in any case, even with spaces around it. Year 1 is the
                ' DateTime default for an unset date and passes. A year from 2 to 99, such as year
                ' 24 typed with two digits, is reported.
                If rp.Status.ToLower.Trim <> "n" AndAlso rp.RDCLicenseExpireDate.Year <> 1 AndAlso rp.RDCLicenseExpireDate.Year < 100 Then
                    sbErrors.AppendLine("Invalid License Expire Date.")
                End If
            End If

            tAccount = DataLayerHelper.GetAccount(rp.AccountID)


            rp.PlatformName1 = idRPPNT1.Text
            rp.PlatformName2 = idRPPNT2.Text
            rp.PlatformName3 = idRPPNT3.Text

            rp.DBRALicense = txtDBRALicense.Text
            rp.StateDorSalesTaxNumber = txtStateDorSalesTaxNumber.Text
            rp.DriverLicenseNumber = txtDriverLicenseNumber.Text
            rp.StateIssued = txtStateIssued.Text
            rp.CityRentalRegistrationNumber = txtCityRentalRegistrationNumber.Text
            rp.CityOf = txtCityOf.Text
        End If
        rp.WebAddress = Me.txtWebAddress.Text

        ' One save writes every assignment above, even when sbErrors holds messages.
        rp.Save()


        ' Stores the saved ID back on the control before the name override runs.
        Me.RentalPropertyID = rp.ID
        OverrideDefaultPropertyName()

        Return rp.ID
    End Function

    ''' <summary>
    ''' Updates every row in tblRentalProperty, not only this property, whose name equals the
    ''' placeholder "New Property (Edit This)". A NULL name becomes '' in the comparison and is not
    ''' changed. If the configured name is empty after trimming, nothing happens. Single quotes are
    ''' doubled so the name stays inside its SQL string literal.
    ''' </summary>
    Private Shared Sub OverrideDefaultPropertyName()
        Dim dl As ExciseDataLayer = GetDataLayer()
        Dim pnd = dl.Settings.RentalPropertyNameDefaultOverride.Trim
        If pnd = String.Empty Then Exit Sub

        Dim sql As String = String.Format(" update tblRentalProperty Set RentalPropertyName = '{0}' where isnull(RentalPropertyName,'') = '{1}'", pnd.Replace("'", "''"), "New Property (Edit This)")
        dl.DataBase.ExecuteNonQuery(sql)
    End Sub

    ''' <summary>
    ''' Returns the local current time. Setting iTestMode to 1, 2 or 3 substitutes a fixed
    ''' first-of-month date in October, April or July, which fall into the three month ranges that
    ''' SaveVellelorBtReturnAmountDue branches on.
    ''' </summary>
    Public Shared Function GetTheWorkingDateTime() As DateTime
        Dim Result As New DateTime
        Result = DateTime.Now

        Dim iTestMode As Integer = 0

        If iTestMode = 1 Then Result = New DateTime(2021, 10, 1)
        If iTestMode = 2 Then Result = New DateTime(2021, 4, 1)
        If iTestMode = 3 Then Result = New DateTime(2021, 7, 1)

        Return Result
    End Function
    ''' <summary>
    ''' The three optional arguments are passed through unchanged. Only some branches in
    ''' SaveVellelorBtReturnAmountDue forward them.
    ''' </summary>
    Public Shared Sub CreateTheBtReturns(
                                        ByVal tAccount As cAccount, ByVal workingDate As DateTime,
                                        ByVal returnStatusOf_A_Only As Boolean,
                                        ByVal returnType As String,
                                        Optional IsNumberUnistChange As String = "", Optional parIsLOBAdded As String = "", Optional parNewRentalPropertyIDAdded As Integer = 0
                                        )

        Dim dl As ExciseDataLayer = GetDataLayer()
        ' Nothing is created unless BTOnlyNo_R_Returns is on and the formula setting is "vellelor"
        ' in any letter case.
        If dl.Settings.BTOnlyNo_R_Returns = False Then
            Exit Sub
        Else
            If dl.Settings.BTReturnsAmountDueForumla.ToLower = "vellelor" Then
                SaveVellelorBtReturnAmountDue(tAccount, workingDate, returnStatusOf_A_Only, returnType, IsNumberUnistChange, parIsLOBAdded, parNewRentalPropertyIDAdded)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Checks a license date against working year Y. It is True for any month of Y-2 or earlier,
    ''' and for January to September of Y-1. It is False for October of Y-1 and for any date in Y.
    ''' Every date that passes here also passes OlderThanApril, so callers test this first.
    ''' </summary>
    Public Shared Function OlderThanOctober(licenseDate As DateTime, workingdate As DateTime) As Boolean
        Return (licenseDate.Month < 10 And licenseDate.Year = workingdate.Year - 1) OrElse (licenseDate.Year < workingdate.Year - 1)
    End Function
    ''' <summary>
    ''' True when the license date is in the working year before April, or in any earlier year. For
    ''' example, February of Y or any month of Y-1 gives True, and April of Y gives False.
    ''' </summary>
    Public Shared Function OlderThanApril(licenseDate As DateTime, workingdate As DateTime) As Boolean
        Return (licenseDate.Month < 4 And licenseDate.Year = workingdate.Year) OrElse (licenseDate.Year < workingdate.Year)
    End Function

    ''' <summary>
    ''' "LE" makes a single call. Every other type runs the back-dating, reopening and duplicate
    ''' cleanup at the end, and "LF" also runs the date-based creation first. Every return created
    ''' here uses month 9. The multiplier 1 or 0.5 marks a full or half license year.
    ''' </summary>
    Public Shared Sub SaveVellelorBtReturnAmountDue(ByVal tAccount As cAccount, ByVal workingDate As DateTime, ByVal returnStatusOf_A_Only As Boolean, ByVal returnType As String, Optional IsNumberUnistChange As String = "", Optional parIsLOBAdded As String = "", Optional parNewRentalPropertyIDAdded As Integer = 0)

        'Declare
        Dim added_parNewRentalPropertyIDAdded, ActiveLicenseCreated As Boolean
        added_parNewRentalPropertyIDAdded = False
        ActiveLicenseCreated = False

        Dim dl As ExciseDataLayer = GetDataLayer()
        ' iYear comes from cBatchLog and is used only in the "LE" path and in the October to
        ' December branch for older licenses. The other branches use workingDate.Year.
        Dim iYear As Integer = cBatchLog.GetActiveYearForVellelorLFReturns(workingDate)

        Dim tYear As Integer = workingDate.Year
        Dim returnMonth As Integer = 9
        Dim tAmountForLorE As Decimal = 0

        Dim yearsInSeconds As Integer = 365
        If DateTime.IsLeapYear(workingDate.Year) = True Then
            yearsInSeconds = yearsInSeconds + 1
        End If
        Dim iBeginDiff As Integer = 0


        If returnType = "LE" Then
            CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, iYear, returnMonth)
        Else
            If returnType = "LF" Then
                If tAccount.FirstRentalDateActivity.Date = Nothing Then
                    added_parNewRentalPropertyIDAdded = True
                End If
                If tAccount.FirstRentalDateActivity.Year = workingDate.Year Then
                    added_parNewRentalPropertyIDAdded = True
                End If
                '====================================
                'Old closed bt reports
                Dim qoneworks As cReturn = DataLayerHelper.GetReturnSql(String.Format("select top(1) * from tblReturn where accountid={0} and returntype = 'LF' and status in ('A','B') and returnyear={1}", tAccount.AccountID, workingDate.Year))
                ' A ReturnID of 0 means no match. An existing A or B "LF" return for the working
                ' year with zero due and a positive multiplier is passed to
                ' UpdateOrCreateOneLicenseReturn again with the same year, month and multiplier.
                ' It also sets ActiveLicenseCreated, so none of the date-based branches below run.
                If qoneworks.ReturnID > 0 AndAlso qoneworks.TotalDue = 0 Then
                    Dim tYear1 = qoneworks.ReturnYear
                    Dim tMonth1 = qoneworks.ReturnMonth
                    Dim tMultipler = qoneworks.BTLincenseYearMultipler
                    If tMultipler > 0 Then
                        ActiveLicenseCreated = True
                        UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear1, tMonth1, tMultipler, returnStatusOf_A_Only, returnType, "", "", "", 0)
                    End If
                End If
                ' The active property with the earliest license begin date drives every date test
                ' below. With no active property the sub exits, and the back-dating, reopening and
                ' cleanup steps are skipped as well.
                Dim localSql As String = String.Format("Select top(1) * from tblRentalproperty (nolock) where accountid={0} and status='A' order by [RDCLicenseBeginDate] ", tAccount.AccountID)
                Dim tRentalProperty As cRentalProperty = DataLayerHelper.GetRentalPropertyBySql(localSql)
                If tRentalProperty.RentalPropertyID = 0 Then
                    Exit Sub
                End If

                'Old open bt reports
                Dim oneworks As cReturn = Nothing
                iBeginDiff = (workingDate - tRentalProperty.RDCLicenseBeginDate).Days
                '=================================================================

                'Create new A returns
                If ActiveLicenseCreated = False Then
                    ' October to December. For example, with a working month of 11 in year Y: a
                    ' license begun in August of Y-1 gets a return for iYear with the earlier due
                    ' date plus a full return for Y. One begun in February of Y gets a full return
                    ' for Y. A later begin month above 6 whose fiscal year is Y gets a half
                    ' return. Then a begin month above 9 adds a full return for Y+1, and any other
                    ' month adds a return for Y+1 with the earlier due date.
                    If workingDate.Month > 9 Then
                        ActiveLicenseCreated = True
                        If OlderThanOctober(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                            CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, iYear, returnMonth)
                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", IsNumberUnistChange, parIsLOBAdded, parNewRentalPropertyIDAdded)
                        ElseIf OlderThanApril(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", "", "", 0)
                        ElseIf tRentalProperty.RDCLicenseBeginDate.Month > 6 AndAlso cLicense.ToFiscalYear(tRentalProperty.RDCLicenseBeginDate) = tYear Then
                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 0.5D, returnStatusOf_A_Only, returnType, "", IsNumberUnistChange, parIsLOBAdded, parNewRentalPropertyIDAdded)
                        ElseIf cLicense.ToFiscalYear(tRentalProperty.RDCLicenseBeginDate) = tYear Then
                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", IsNumberUnistChange, parIsLOBAdded, parNewRentalPropertyIDAdded)
                        End If

                        If tRentalProperty.RDCLicenseBeginDate.Month > 9 Then
                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear + 1, returnMonth, 1, returnStatusOf_A_Only, returnType, "", IsNumberUnistChange, parIsLOBAdded, parNewRentalPropertyIDAdded)
                        Else
                            CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, tYear + 1, returnMonth)

                        End If

                    End If
                End If
                'If license begin date is between 1st June to 1st Oct of the workingdate
                'October 1, the same year must have a return generated.
                If ActiveLicenseCreated = False Then
                    ' July to September. Licenses older than October get the return with the
                    ' earlier due date for Y. Licenses older than April get a full return, and
                    ' later ones get a half return. A return for Y+1 with the earlier due date is
                    ' always added.
                    If workingDate.Month > 6 Then
                        ActiveLicenseCreated = True

                        If OlderThanOctober(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                            CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, tYear, returnMonth)

                        ElseIf OlderThanApril(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", "", "", 0)

                        Else
                            UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 0.5D, returnStatusOf_A_Only, returnType, "", "", "", 0)

                        End If

                        CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, tYear + 1, returnMonth)

                    End If
                End If
                If ActiveLicenseCreated = False Then
                    ' January to June. This block sets the flag unconditionally. A license older
                    ' than October gets the return with the earlier due date, one older than April
                    ' gets a full return, and a begin month above March gets a half return. A
                    ' begin date in a later year with a month from January to March matches none
                    ' of these, so no return is created.
                    ActiveLicenseCreated = True

                    If OlderThanOctober(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                        CreateReturnForYearWithDueDateOfPriorYear(tAccount, returnStatusOf_A_Only, returnType, dl, tYear, returnMonth)

                    ElseIf OlderThanApril(tRentalProperty.RDCLicenseBeginDate, workingDate) = True Then

                        UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", "", "", 0)

                    ElseIf tRentalProperty.RDCLicenseBeginDate.Month > 3 Then
                        UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 0.5D, returnStatusOf_A_Only, returnType, "", "", "", 0)
                    End If
                End If

                If ActiveLicenseCreated = False Then
                    oneworks = UpdateOrCreateOneLicenseReturn(tAccount, dl, tYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", "", "", 0)
                    oneworks.Fee6Description = "logic"
                    oneworks.Save()
                End If

            End If

            ' Duplicate cleanup runs last, so duplicates produced by the earlier steps in this
            ' call are also removed.
            CreateBackDatedReturns(tAccount)
            ReopenReturnsIfNewLob(tAccount)
            CleanupDuplicateReturns(tAccount.AccountID)
        End If
    End Sub


    ''' <summary>
    ''' Uses the server clock, not workingDate. It looks for active properties created this calendar
    ''' year whose license began last year and for which the account has no return for last year.
    ''' The first such property with a begin month from January to September creates one full
    ''' prior-year "LF" return for month 9, and the loop then stops. For example, a license begun in
    ''' May of last year qualifies, while one begun in November does not.
    ''' </summary>
    Private Shared Sub CreateBackDatedReturns(tAccount As cAccount)

        Dim dl As ExciseDataLayer = GetDataLayer()


        Dim currentYear As Integer = DateTime.Now.Year
        Dim priorYear As Integer = currentYear - 1

        Dim localSql As String = "
            select   rp.* from tblRentalProperty rp (nolock)
            left join tblReturn r (nolock)
            on r.accountid = rp.AccountID and r.ReturnYear = DATEPART(year, rp.RDCLicenseBeginDate)
            where
            r.ReturnID is null
            and rp.status = 'A'
            and DATEPART(year, rp.RDCLicenseBeginDate) =  __priorYear__
            and DATEPART(year, rp.CreateDate) = __currentYear__
            and rp.accountid = __accountid__"

        ' The placeholders are replaced with integer text, so the query compares plain numbers.
        localSql = localSql.Replace("__currentYear__", currentYear.ToString)
        localSql = localSql.Replace("__priorYear__", priorYear.ToString)
        localSql = localSql.Replace("__accountid__", tAccount.AccountID.ToString).Trim
        Dim oRentalProperties As cRentalProperties = DataLayerHelper.GetRentalPropertiesBySql(localSql)
        For Each rp As cRentalProperty In oRentalProperties
            If rp.RentalPropertyID > 0 Then
                If rp.RDCLicenseBeginDate.Month < 10 Then
                    'note this license (not the master) is backdated to the prior year
                    UpdateOrCreateOneLicenseReturn(tAccount, dl, priorYear, 9, 1, True, "LF", "", "", "", 0)
                    Exit For
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Finds active properties created today by the database clock whose license began in an
    ''' earlier year. For the first property with a begin month from January to September, a status
    ''' "P" "LF" return for that begin year and month 9 is set to "B". A property with a begin month
    ''' from October to December is skipped, and the loop continues.
    ''' </summary>
    Private Shared Sub ReopenReturnsIfNewLob(tAccount As cAccount)

        Dim dl As ExciseDataLayer = GetDataLayer()

        Dim localSql As String = "
            SELECT * , rp.status
           FROM tblRentalProperty rp (nolock)
         WHERE 
         rp.status = 'A'
         and CONVERT(DATE,CreateDate)=CONVERT(Date,GETDATE())
         and DATEPART(year, rp.RDCLicenseBeginDate) <   DATEPART(year, GETDATE())
        and accountid = __accountid__  ".Replace("__accountid__", tAccount.AccountID.ToString).Trim

        Dim oRentalProperties As cRentalProperties = DataLayerHelper.GetRentalPropertiesBySql(localSql)
        For Each rp As cRentalProperty In oRentalProperties
            If rp.RentalPropertyID > 0 Then

                Select Case rp.RDCLicenseBeginDate.Month
                    Case < 10 'Jan - Sept
                        Dim iBeginYear As Integer = rp.RDCLicenseBeginDate.Year
                        Dim iBeginMonth As Integer = 9
                        Dim sql As String = "Select top(1) * from tblReturn (nolock) where accountid=__accountid__ and returntype='LF' and status='P' "
                        sql = sql & String.Format("and returnyear={0} and returnmonth={1} ", iBeginYear, iBeginMonth)
                        sql = sql.Replace("__accountid__", tAccount.AccountID.ToString)
                        Dim oWorks As cReturn = DataLayerHelper.GetReturnSql(sql)
                        If oWorks.ReturnID > 0 Then
                            'Open Status B
                            oWorks.Status = "B"
                            ' The added cent makes TotalDue nonzero, so this return no longer
                            ' meets the zero-due condition that SaveVellelorBtReturnAmountDue
                            ' checks for A and B returns.
                            oWorks.TotalDue = oWorks.TotalDue + 0.01D
                            oWorks.Save()
                        End If
                        Exit For
                End Select
            End If
        Next
    End Sub
    ''' <summary>
    ''' Cleanup the duplicate LF returns of the same accountid, returnyear, returnmonth, BTLincenseYearMultipler
    ''' that were created b/c of an SQL BUG.. bt returns were created b/c of a bad SQL wrote in base layer, which is corrected below... 
    ''' </summary>
    Public Shared Sub CleanupDuplicateReturns(ByVal AccountID As Integer)

        ' Numbers the status-A "LF" returns of an active account in ReturnID order within each
        ' group of account, name, year, month and multiplier. It selects every row after the
        ' first, so the lowest ReturnID in each group is kept. For example, with IDs 10, 14 and 20
        ' in one group, 14 and 20 are logged as warnings and deleted.
        Dim tSql As String = ";with cte
              as
              (
              select  r.returnid
              , row_number() over (partition by a.accountid, a.name, r.returnyear, r.returnmonth, r.BTLincenseYearMultipler order by r.returnid) as rowNumber
              from tblAccount a
              inner join tblreturn r
              on a.AccountID = r.AccountID
              where   a.status  = 'a' and r.returntype = 'LF' and r.Status = 'A'  and a.accountid = __accountid__ 
              )
              Select r.* from tblReturn r
              inner join cte
              on cte.ReturnID = r.ReturnID
              where cte.rowNumber > 1".Replace("__accountid__", AccountID.ToString)
        Dim orets As cReturns = DataLayerHelper.GetReturnsSql(tSql)
        For Each ret As cReturn In orets
            LogMessage(String.Format("LF Duplicate Return: {0}, {1} , {2}, BTLincenseYearMultipler={3}", ret.AccountID, ret.ReturnYear, ret.ReturnMonth, ret.BTLincenseYearMultipler), Nothing, TraceEventType.Warning, False)
            ret.Delete(False)
        Next
    End Sub

    ''' <summary>
    ''' Creates or updates the full return for currentYear, then moves its BTReturnDueDate back one
    ''' year, but only for an "LF" return in status "A" or an "LE" return in status "I". A due date
    ''' year before 1950, such as an unset date, is first replaced by the account's CreateDate and
    ''' marked in Fee5Description, then moved back. The return is passed back even when its status
    ''' did not match and it was left unchanged.
    ''' </summary>
    Public Shared Function CreateReturnForYearWithDueDateOfPriorYear(ByVal tAccount As cAccount, ByVal returnStatusOf_A_Only As Boolean, ByVal returnType As String, dl As ExciseDataLayer, currentYear As Integer, returnMonth As Integer) As cReturn
        'create the return for the cal year being worked
        '------------------------------------------------

        Dim tr As cReturn = UpdateOrCreateOneLicenseReturn(tAccount, dl, currentYear, returnMonth, 1, returnStatusOf_A_Only, returnType, "", "", "", 0)

        Dim bChangeStatus As Boolean = False
        If Not tr Is Nothing Then
            If returnType = "LF" AndAlso tr.Status = "A" Then
                bChangeStatus = True

            ElseIf returnType = "LE" AndAlso tr.Status = "I" Then
                bChangeStatus = True
            End If

            If bChangeStatus = True Then


                If tr.BTReturnDueDate.Year < 1950 Then
                    tr.BTReturnDueDate = tAccount.CreateDate
                    tr.Fee5Description = "Invalid BTReturnDueDate"
                End If
                tr.BTReturnDueDate = tr.BTReturnDueDate.AddYears(-1)
                tr.Save()
            End If
        End If


        Return tr
    End Function
End Class
