' Fills the rental-property edit control from the account's stored rental property, then decides
' which fields are shown, enabled, masked or highlighted for the current user.
' PopulateScreenFromDatabase drives the flow: it copies the record into controls, falls back to
' the account user's license values when the property's are blank, and lists other accounts using
' the same parcel. It then calls helpers for the lookup button, field-level edit rights and
' validation borders. For employees, GetAllControlNamesForSetupOfTaxPayerEditRights walks the
' control tree and seeds missing tblFieldDefault rows, and TaxPayerEditRights later reads those
' rows for non-employees to enable or lock each matching control. Option Compare Text makes the =
' string comparisons below, such as status codes and "mg", case-insensitive, and several steps
' pass state through one-shot Session keys.
Option Compare Text

Imports System.Linq
Imports CsvHelper.Configuration
Imports System.Data
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZAWebControls
Imports System.Text
Imports Telerik.Web.UI
Imports FENRIZALib
Imports WelteZa

Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

#Region "      Properties  "

#End Region


#Region "Private Function to get Other Rents Folio is Assigned"
    ''' <summary>
    ''' Gets other Rentals that have this parcel id in tblRental
    ''' </summary>
    ''' <param name="folioNumber"></param>
    ''' <param name="accountId"></param>
    ''' <returns></returns>
    Private Function GetOtherRentalsFolioIsAssignedTo(ByVal folioNumber As String, ByVal accountId As Integer) As String
        ' Counts rows read so far, so the list can stop after the first 1000.
        Dim iCnt = 0
        Dim s As New StringBuilder

        ' A blank or Nothing parcel id returns an empty string, which makes the caller keep the
        ' "also assigned to" box hidden.
        If String.IsNullOrEmpty(folioNumber) Then
            Return s.ToString()
        End If

        ' Selects rows with the same ParcelID whose AccountID differs from the current account.
        ' Single quotes in the parcel id are doubled before it is placed in the SQL literal.
        Dim sql = String.Format(" select * from [tblRentalProperty] (nolock) where [AccountID] <> '{0}' AND [ParcelID]='{1}' ", accountId, folioNumber.Replace("'", "''"))
        Dim m_JustRPApprovedDatas = New cPAODatas(DataLayer.DataBase, Globals)
        Dim m_JustRPApprovedDatasRemote = New cRentalProperties(DataLayer.DataBase, Globals)
        m_JustRPApprovedDatasRemote.Load(sql)
        For Each rpApprovedDataRemoteTemp As cRentalProperty In m_JustRPApprovedDatasRemote
            iCnt += 1
            ' On the 1001st row the notice is put at the front and the loop ends, so at most 1000
            ' entries are listed.
            If iCnt > 1000 Then
                ' The newline is inserted at position 0 first, then the notice goes in front of
                ' it, so the result reads notice, line break, entries.
                s.Insert(0, Environment.NewLine)
                s.Insert(0, "Only first 1000 duplicate usages shown")
                Exit For
            End If
            ' A line break separates entries but is never added before the first one.
            If s.Length > 0 Then s.Append(Environment.NewLine)
            Dim sTemp As String = String.Empty
            ' Each listed row loads its own account record to get that account's status.
            Dim oTemp = New cAccount(DataLayer.DataBase, Globals)
            oTemp.Load(rpApprovedDataRemoteTemp.AccountID)
            ' When the account is not found (ID 0), sTemp stays empty and the entry ends with
            ' "()". Known codes map to words, and any other code is shown as "Status <code>". With
            ' Option Compare Text, "sp" and "SP" both give "Suspect Pending".
            If oTemp.ID > 0 Then
                sTemp = "Status " & oTemp.Status
                If (oTemp.Status = "A") Then
                    sTemp = "Active"
                Else
                    If (oTemp.Status = "N") Then
                        sTemp = "New"
                    Else
                        If (oTemp.Status = "S") Then
                            sTemp = "Suspect"
                        Else
                            If (oTemp.Status = "SC") Then
                                sTemp = "Suspect Closed"
                            Else
                                If (oTemp.Status = "SP") Then
                                    sTemp = "Suspect Pending"
                                Else
                                    If (oTemp.Status = "C") Then
                                        sTemp = "Closed"
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Each entry reads, for example, "Account=42, <owner name> (Active)".
            s.Append(String.Format("Account={0}, {1} ({2})", rpApprovedDataRemoteTemp.AccountID, rpApprovedDataRemoteTemp.OwnerName, sTemp))

        Next

        ' Non-employees always get an empty string even when matches exist, so the box stays
        ' hidden for them. `And` evaluates both sides, so IsEmployee is called even when the list
        ' is empty.
        If s.Length > 0 And Not IsEmployee() Then
            s.Remove(0, s.Length)
        End If

        Return s.ToString
    End Function
#End Region

#Region " Database to Screen Population & Control Setup "

    ''' <summary>
    ''' Populates the screen from the database.
    ''' Uses _RentalPropertyID because Session has been expired when calling Me._Account.RentalProperty(Session("QProperty")). 
    ''' So, in LoadPropertyConfirmTab and LoadPropertyTab, I set the Session("QProperty") value for future use.
    ''' 
    ''' </summary>
    ''' <remarks></remarks>
    ''' 
    Private Sub PopulateScreenFromDatabase()

        ' Stops without touching any control when the account has no property under
        ' _RentalPropertyID.
        If _Account.RentalProperties.Contains(_RentalPropertyID) = False Then
            Return
        End If
        '********************************************************************************
        'Code find the rental id found in the incoming query string if it exists
        '********************************************************************************
        Dim RentalPropertyPopulate As cRentalProperty = _Account.RentalProperties.Item(_RentalPropertyID)
        ' Second guard, in case the collection holds a Nothing entry under that key.
        If RentalPropertyPopulate Is Nothing Then
            Return
        End If

        '********************************************************************************
        'Populate fields
        '********************************************************************************

        Dim bAccountmissingEmbeddedSubAccounts As Boolean = False

        ' The flag is simply true whenever the account has sub accounts, and it is passed as the
        ' third argument to SetContactControls.
        If _Account.HasSubAccounts Then
            bAccountmissingEmbeddedSubAccounts = True
        End If

        SetContactControls(RentalPropertyPopulate.RentalPropertyID, True, bAccountmissingEmbeddedSubAccounts)
        txtFictitiousNumber.Text = RentalPropertyPopulate.FictitiousNumber
        ' Only employees can edit the fictitious number. Everyone else sees it disabled.
        FindControlSetEnabled(txtFictitiousNumber, ExciseWebGlobal.IsEmployee())

        '******************** LOAD LICENSE FIELDS ***************************************    
        ManageLicenseFields(RentalPropertyPopulate)
        '******************** LOAD LICENSE FIELDS ***************************************  

        Dim AccountId As Integer = 0
        Dim RpId As Integer = 0
        Dim bGet As Boolean = False
        ' With bGet False, this writes the property's account and rental ids into the hidden id
        ' labels. It does not read them.
        GetSetAccountAndRentalId(bGet, RentalPropertyPopulate.AccountID, RentalPropertyPopulate.RentalPropertyID)
        LoadtddlAccountsBelongingToManagementCompany()

        '******************** LOAD LICENSE FIELDS ***************************************    
        'to Display even when its Rental Property Self Managed one doesnt need license info
        Dim ThisAccount = DataLayerHelper.GetAccount(RentalPropertyPopulate.AccountID)
        ' Runs before the fields are filled. It acts only for employees, and only once while
        ' _setupNamesonce stays set.
        GetAllControlNamesForSetupOfTaxPayerEditRights(Me)
        idRPPNT1.Text = RentalPropertyPopulate.PlatformName1
        idRPPNT2.Text = RentalPropertyPopulate.PlatformName2
        idRPPNT3.Text = RentalPropertyPopulate.PlatformName3
        ' The account's user provides fallback values for the license fields below.
        Dim ThisUser = DataLayerHelper.GetUserById(ThisAccount.UserID)
        txtDBRALicense.Text = RentalPropertyPopulate.DBRALicense
        ' Each license field takes the property's own value and uses the user's value only when
        ' that is empty. For example, a blank DBRALicense on the property shows the user's
        ' DBRALicense.
        If txtDBRALicense.Text = String.Empty Then
            txtDBRALicense.Text = ThisUser.DBRALicense
        End If
        txtStateDorSalesTaxNumber.Text = RentalPropertyPopulate.StateDorSalesTaxNumber
        If txtStateDorSalesTaxNumber.Text = String.Empty Then
            txtStateDorSalesTaxNumber.Text = ThisUser.StateDorSalesTaxNumber
        End If
        txtDriverLicenseNumber.Text = RentalPropertyPopulate.DriverLicenseNumber
        If txtDriverLicenseNumber.Text = String.Empty Then
            txtDriverLicenseNumber.Text = ThisUser.DriverLicenseNumber
        End If
        txtStateIssued.Text = RentalPropertyPopulate.StateIssued
        If txtStateIssued.Text = String.Empty Then
            txtStateIssued.Text = ThisUser.StateIssued
        End If
        txtCityRentalRegistrationNumber.Text = RentalPropertyPopulate.CityRentalRegistrationNumber
        If txtCityRentalRegistrationNumber.Text = String.Empty Then
            txtCityRentalRegistrationNumber.Text = ThisUser.CityRentalRegistrationNumber
        End If
        txtCityOf.Text = RentalPropertyPopulate.CityOf
        If txtCityOf.Text = String.Empty Then
            txtCityOf.Text = ThisUser.CityOf
        End If

        '******************** LOAD LICENSE FIELDS ***************************************    

        txtNumberUnits.Text = If(RentalPropertyPopulate.NumberUnits = 0, "", CStr(RentalPropertyPopulate.NumberUnits))
        hdnNumberUnits.Value = CStr(RentalPropertyPopulate.NumberUnits)
        txtParcelID.Text = RentalPropertyPopulate.ParcelID
        ' Besides setting the lookup button, this trims RentalPropertyName and OwnerName on the
        ' record object itself.
        ManagePropertLookupButton(RentalPropertyPopulate)
        txtWebAddress.Text = RentalPropertyPopulate.WebAddress

        IdAlsoAssignedTo.Visible = False
        ' Passes the parcel just shown and the current account id, so the account's own rows are
        ' excluded from the list.
        AlsoAssignedTo.Text = GetOtherRentalsFolioIsAssignedTo(txtParcelID.Text, _Account.ID)
        If AlsoAssignedTo.Text.Length > 0 Then
            IdAlsoAssignedTo.Visible = True
            ' Subtracting the length without line breaks counts newline characters. With a
            ' two-character newline, 3 entries give 2 breaks, a difference of 4, and so 4 rows.
            ' The cap below limits the box to 6 rows.
            AlsoAssignedTo.Rows = Convert.ToInt32(AlsoAssignedTo.Text.Length - AlsoAssignedTo.Text.Replace(Environment.NewLine, "").Length)
            If AlsoAssignedTo.Rows > 6 Then
                AlsoAssignedTo.Rows = 6
            End If
        End If

        CorrespondenceSettings = RentalPropertyPopulate.CorrespondenceFlag
        txtBusinessCode.Text = RentalPropertyPopulate.BusinessCode
        txtPropertyReference.Text = RentalPropertyPopulate.PropertyReference
        txtSalesTaxNumber.Text = RentalPropertyPopulate.SalesTaxNumber

        ' Without the EditTaxID right, the box is disabled and switched to password mode. Password
        ' mode does not echo Text to the browser, so the added value attribute gives the box
        ' placeholder content to show as masked dots instead of the real number.
        If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditTaxID") Then
            txtSalesTaxNumber.Enabled = False
            txtSalesTaxNumber.TextMode = TextBoxMode.Password
            txtSalesTaxNumber.Attributes.Add("value", "noaccesstofield")
            txtSalesTaxNumber.ForeColor = Color.LightGray
        End If


        txtTID.Text = RentalPropertyPopulate.TID
        ' Same masking for the TID field, controlled by the EditFEID right.
        If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditFEID") Then
            txtTID.Enabled = False
            txtTID.TextMode = TextBoxMode.Password
            txtTID.Attributes.Add("value", "noaccesstofield")
            txtTID.ForeColor = Color.LightGray
        End If


        ddlStatus.SelectedValue = RentalPropertyPopulate.Status

        '**************************************************************************************
        '* Populate RentalPropertyDictionary Dropdowns
        '**************************************************************************************
        Try
            ' Each dropdown assignment sits in its own Try with an empty Catch. If setting one
            ' selection fails, that list is left unselected and the following lists are still
            ' filled.
            If Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.BusinessType) Then
                ddlPropertyType.SelectedValue = RentalPropertyPopulate.BusinessType
            End If

        Catch
        End Try
        Try
            ' When no tax authority code is stored, it is derived from the property zip. If the
            ' zip has no map row (id 0), the "default" row is tried. A code is copied onto the
            ' record object only when a row is found.
            If (String.IsNullOrWhiteSpace(RentalPropertyPopulate.TaxAuthorityCode)) Then
                If (Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.RentalPropertyZip)) Then
                    Dim map As cTaxAuthorityCodeAndZipCodeMap
                    map = DataLayerHelper.TaxAuthorityCodeAndZipCodeMap(RentalPropertyPopulate.RentalPropertyZip)
                    If (map.TaxAuthorityCodeAndZipCodeMapId = 0) Then
                        map = DataLayerHelper.TaxAuthorityCodeAndZipCodeMap("default")
                    End If
                    If (map.TaxAuthorityCodeAndZipCodeMapId > 0) Then
                        RentalPropertyPopulate.TaxAuthorityCode = map.TaxAuthorityCode
                    End If
                End If
            End If
            ' The stored or derived code is trimmed before it is selected, so trailing spaces in
            ' the code still match a list value.
            If Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.TaxAuthorityCode) Then
                ddlTaxAuthorityType.SelectedValue = (RentalPropertyPopulate.TaxAuthorityCode).Trim
            End If
        Catch
        End Try
        Try
            If Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.PhysicalBusinessLocatorCode) Then
                ddlPhysicalBusinessLocator.SelectedValue = RentalPropertyPopulate.PhysicalBusinessLocatorCode
            End If
        Catch
        End Try
        Try
            If Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.ZoneCode) Then
                ddlZone.SelectedValue = RentalPropertyPopulate.ZoneCode
            End If
        Catch
        End Try
        Try
            ' The district list and its label are hidden by default and shown and selected only
            ' when the ShowDistrictOnRentals setting is on.
            ddlDistrict.Visible = False
            lblDistrict.Visible = False
            If Settings.ShowDistrictOnRentals Then
                ddlDistrict.Visible = True
                lblDistrict.Visible = True
                ddlDistrict.SelectedValue = RentalPropertyPopulate.RentalPropertyDistrict
            End If
        Catch
        End Try
        Try
            If Not String.IsNullOrWhiteSpace(RentalPropertyPopulate.OwnerBusinessType) Then
                dllOwnerBusinessType.SelectedValue = RentalPropertyPopulate.OwnerBusinessType
            End If
        Catch
        End Try

        ' Support mode shows the internal record ID. The HideValbevoFieldsWhenSetupAsBt call runs
        ' only outside support mode.
        If Me.InSupportMode Then
            lblRPI.Text = "Rental Property Information: (" & RentalPropertyPopulate.ID & ")"
        Else
            lblRPI.Text = "Rental Property Information:"
            HideValbevoFieldsWhenSetupAsBt()
        End If


        ' DateTime.MinValue stands for "no purchase date", so the picker is cleared.
        If RentalPropertyPopulate.PurchaseDate > DateTime.MinValue Then
            rdpPurchaseDate.SelectedDate = ToNullableDate(RentalPropertyPopulate.PurchaseDate)
        Else
            rdpPurchaseDate.SelectedDate = Nothing
        End If


        ' Keeps the shown property's record ID in a hidden field for the page's later requests.
        hfActivePropertyID.Value = RentalPropertyPopulate.ID.ToString
        ' Shows the creation date in the short date format of the current culture.
        lblPropertyCreateDate.Text = RentalPropertyPopulate.CreateDate.ToShortDateString

        If (IsEmployee()) Then
            ' Employees see the correspondence row only when the EnableCorrespondence setting is
            ' on.
            htrCorrespondence.Visible = dl.Settings.EnableCorrespondence
            '******* Business Notes ****************************************************************
            SimpleNoteEditor1.NoteLinkID = RentalPropertyPopulate.ID
            SimpleNoteEditor1.Visible = True
            ' NoteLinkID is set before InitNote, so the editor loads the notes for this property.
            SimpleNoteEditor1.InitNote()
            '******* Business Notes ****************************************************************
            htrAdminComments.Visible = True
            AdditionalPropertyNotesDiv.Visible = True
            AdditionalNotesRadEditor.Content = RentalPropertyPopulate.AdditionalNotes


        Else
            htrAdminComments.Visible = False
            SimpleNoteEditor1.Visible = False


            ' For non-employees the expire-date row is hidden unless the account frequency is "mg"
            ' (any case) and the user can view EditPropertyExpireDate. Failing either condition
            ' hides it.
            If _Account.PaymentFrequency.ToLower <> "mg" Or Not ExciseWebGlobal.CurrentUser().Rights.CanView("EditPropertyExpireDate") Then
                trPropertyExpireDate.Attributes.Add("style", "display:none")
            End If

        End If

        ' The listing number and its tooltip are set only for positive numbers. Zero or less
        ' leaves the box as it was.
        If RentalPropertyPopulate.VRBOListingNumber > 0 Then
            txtVRBOListingNum.Text = Convert.ToString(RentalPropertyPopulate.VRBOListingNumber)
            txtVRBOListingNum.ToolTip = String.Format("Go to: http://www.vrbo.com/{0}", txtVRBOListingNum.Text)
        End If

        ' Only the date part of the inactive date is shown. A minimum date goes to ToNullableDate
        ' unchanged.
        rdpPropertyExpireDate.SelectedDate = ToNullableDate(RentalPropertyPopulate.RentalBecomesInactiveDate.Date)
        txtBTR.Text = RentalPropertyPopulate.BTR_CountyLicenseNumber
        ' Runs after all dropdowns are selected, because the border colors depend on the selected
        ' item text.
        HighlightNonAddressPropertyChecks()

        ' Taxpayer field locking is applied here only to active ("A") properties.
        If RentalPropertyPopulate.Status = "A" Then
            TaxPayerEditRights(RentalPropertyPopulate.Status)
        End If

    End Sub

    'this section will override default editing and allow taxpayer user to only edit fields according to setup in db
    Private Sub GetAllControlNamesForSetupOfTaxPayerEditRights(ByVal parentControl As Control)

        'allow only once per page load
        If _setupNamesonce Or Not IsEmployee() Then Exit Sub
        ' The flag is set before the settings check, so a disabled setting also skips later calls.
        _setupNamesonce = True

        If Not DataLayer.Settings.EnableControlLevelDetailedPropertyOwnerEditRights Then
            Exit Sub
        End If

        ' Collects the ID of every control in the tree, including Nothing for controls without an
        ' ID.
        Dim allControlNames = New List(Of String)

        ' Loop through all the controls and their children
        For Each control As Control In Me.Controls
            GetControlNames(control, allControlNames)
        Next

        Dim filteredPropertyList = New List(Of String)
        Dim sControlNames = New StringBuilder
        ' Loop through the control names and add the filtered ones to the filteredControlNames list
        For Each controlName As String In allControlNames
            If controlName IsNot Nothing Then

                Dim strTemp = If(controlName, "").ToLower.Trim

                ' The prefix match is case-insensitive because the name was lowercased. For
                ' example, "txtParcelID" and "ddlZone" are kept and "lblRPI" is dropped.
                If strTemp.StartsWith("txt") _
                         Or strTemp.StartsWith("ddl") _
                         Or strTemp.StartsWith("id") _
                         Or strTemp.StartsWith("rdp") _
                         Or strTemp.StartsWith("dll") Then

                    filteredPropertyList.Add(controlName)
                    sControlNames.AppendLine(controlName)
                End If
            End If
        Next


        ' Creates a RentalProperty default row only for names that have none (FieldDefaultID 0).
        ' New rows start read-only, visible and not required, and existing rows are left
        ' unchanged.
        For Each controlName As String In filteredPropertyList

            Dim sSql As String = String.Format("select * from tblFieldDefault (nolock) where pPageName='EditAccount' and tablename='RentalProperty' and FieldName='{0}'", controlName)
            Dim tblFieldDefault = DataLayerHelper.GettblFieldDefaultBySql(sSql)
            If tblFieldDefault.FieldDefaultID = 0 Then
                tblFieldDefault.pPageName = "EditAccount"
                tblFieldDefault.TableName = "RentalProperty"
                tblFieldDefault.FieldName = controlName
                tblFieldDefault.IsRequired = False
                tblFieldDefault.FieldReadOnly = True
                tblFieldDefault.FieldVisible = True
                tblFieldDefault.Save()
            End If

        Next

        ' Repeats the seeding under the RentalOwner table name, so each kept name ends up with a
        ' row for both tables.
        For Each controlName As String In filteredPropertyList

            Dim sSql As String = String.Format("select * from tblFieldDefault (nolock) where pPageName='EditAccount' and tablename='RentalOwner' and FieldName='{0}'", controlName)
            Dim tblFieldDefault = DataLayerHelper.GettblFieldDefaultBySql(sSql)
            If tblFieldDefault.FieldDefaultID = 0 Then
                tblFieldDefault.pPageName = "EditAccount"
                tblFieldDefault.TableName = "RentalOwner"
                tblFieldDefault.FieldName = controlName
                tblFieldDefault.IsRequired = False
                tblFieldDefault.FieldReadOnly = True
                tblFieldDefault.FieldVisible = True
                tblFieldDefault.Save()
            End If

        Next

    End Sub
    ''' <summary>
    ''' Depth-first recursion adds a parent's ID before those of its children, and it includes
    ''' Nothing IDs, which the caller skips.
    ''' </summary>
    Private Sub GetControlNames(ByVal control As Control, ByVal controlNames As List(Of String))
        ' Add the ID of the control to the list
        controlNames.Add(control.ID)

        ' Loop through all the children of the control and add their names recursively
        For Each childControl As Control In control.Controls
            GetControlNames(childControl, controlNames)
        Next
    End Sub

    ''' <summary>
    ''' Applies the tblFieldDefault rows to the page's controls for non-employees when detailed
    ''' owner edit rights are enabled. Property rows come first and owner rows second.
    ''' </summary>
    Private Sub TaxPayerEditRights(ByVal rentalStatus As String)

        If Not IsEmployee() AndAlso dl.Settings.EnableControlLevelDetailedPropertyOwnerEditRights Then
            ' Counts rows left editable across both passes, including rows whose control is not
            ' found.
            Dim enabledCount As Integer = 0 'so we know if a locked field is enabled or disabled
            Dim sSql As String = "select * from tblFieldDefault (nolock) where pPageName='EditAccount' and tablename='RentalProperty'"
            Dim tblFieldDefaults = DataLayerHelper.GettblFieldDefaultsBySql(sSql)
            For Each tblFieldDefault In tblFieldDefaults
                ' A non-active status forces each row read-only for this pass only. The row is not
                ' saved.
                If rentalStatus <> "A" Then
                    tblFieldDefault.FieldReadOnly = True
                End If
                ' Read-only fields stay gray and editable fields turn black.
                Dim textcolor = Color.Gray
                If Not tblFieldDefault.FieldReadOnly Then
                    enabledCount += 1   'so we know if a locked field is enabled or disabled
                    textcolor = Color.Black    'only make enabled fields black, disabled fields will stay gray always
                End If
                ' Looks the control up by its full unique id under the fixed container path. If it
                ' is not there, the ContactProperty child is tried, and rows matching neither are
                ' skipped.
                Dim stempPropertyId = "ctl00$ContentPlaceHolder1$RentalPropertyEdit1$" & tblFieldDefault.FieldName
                Dim control As Control = Page.FindControl(stempPropertyId)
                If control Is Nothing Then

                    stempPropertyId = "ctl00$ContentPlaceHolder1$RentalPropertyEdit1$ContactProperty$" & tblFieldDefault.FieldName
                    control = Page.FindControl(stempPropertyId)

                End If
                If control IsNot Nothing Then
                    Dim controlType As Type = control.GetType()
                    ' Only text boxes, dropdowns and date pickers are handled, and date pickers
                    ' get no color change. Other control types are left unchanged.
                    If TypeOf control Is TextBox Then
                        Dim textBox As TextBox = DirectCast(control, TextBox)
                        textBox.Enabled = Not tblFieldDefault.FieldReadOnly
                        textBox.ForeColor = textcolor
                    ElseIf TypeOf control Is DropDownList Then
                        Dim dropDownList As DropDownList = DirectCast(control, DropDownList)
                        dropDownList.Enabled = Not tblFieldDefault.FieldReadOnly
                        dropDownList.ForeColor = textcolor
                    ElseIf TypeOf control Is Telerik.Web.UI.RadDatePicker Then
                        Dim datePicker As Telerik.Web.UI.RadDatePicker = DirectCast(control, Telerik.Web.UI.RadDatePicker)
                        datePicker.Enabled = Not tblFieldDefault.FieldReadOnly
                    End If
                End If
            Next
            'for rental Owner Object
            sSql = "select * from tblFieldDefault (nolock) where pPageName='EditAccount' and tablename='RentalOwner' "
            tblFieldDefaults = DataLayerHelper.GettblFieldDefaultsBySql(sSql)
            For Each tblFieldDefault In tblFieldDefaults
                If rentalStatus <> "A" Then
                    tblFieldDefault.FieldReadOnly = True
                End If
                Dim textcolor = Color.Gray
                If Not tblFieldDefault.FieldReadOnly Then
                    enabledCount += 1
                    textcolor = Color.Black    'only make enabled fields black, disabled fields will stay gray always
                End If

                ' Owner rows look in the ContactOwner child first and then fall back to this
                ' control's own children.
                Dim sControl = "ctl00$ContentPlaceHolder1$RentalPropertyEdit1$ContactOwner$" & tblFieldDefault.FieldName
                Dim control As Control = Page.FindControl(sControl)
                If control Is Nothing Then
                    sControl = "ctl00$ContentPlaceHolder1$RentalPropertyEdit1$" & tblFieldDefault.FieldName
                    control = Page.FindControl(sControl)
                End If
                If control IsNot Nothing Then
                    Dim controlType As Type = control.GetType()
                    If TypeOf control Is TextBox Then
                        Dim textBox As TextBox = DirectCast(control, TextBox)
                        textBox.Enabled = Not tblFieldDefault.FieldReadOnly
                        textBox.ForeColor = textcolor
                    ElseIf TypeOf control Is DropDownList Then
                        Dim dropDownList As DropDownList = DirectCast(control, DropDownList)
                        dropDownList.Enabled = Not tblFieldDefault.FieldReadOnly
                        dropDownList.ForeColor = textcolor
                    ElseIf TypeOf control Is Telerik.Web.UI.RadDatePicker Then
                        Dim datePicker As Telerik.Web.UI.RadDatePicker = DirectCast(control, Telerik.Web.UI.RadDatePicker)
                        ' In the owner pass, date pickers are always disabled regardless of
                        ' FieldReadOnly.
                        datePicker.Enabled = False
                    End If
                End If
            Next

            ' After both passes the license fields are always disabled for taxpayers, overriding
            ' any row that marked them editable.
            FindControlSetEnabled(txtDBRALicense, False)
            FindControlSetEnabled(txtDriverLicenseNumber, False)
            FindControlSetEnabled(txtStateDorSalesTaxNumber, False)
            FindControlSetEnabled(txtStateIssued, False)
            FindControlSetEnabled(txtCityRentalRegistrationNumber, False)
            FindControlSetEnabled(txtCityOf, False)


            ' Stores the editable-row total in Session. For example, 3 editable property rows and
            ' 2 editable owner rows store 5.
            Session("EnableControlLevelDetailedPropertyOwnerEditRightsCountEnabled") = enabledCount

        End If

    End Sub
    Private Sub HighlightNonAddressPropertyChecks()

        ' The whole method sits in a Try with an empty Catch, so an exception silently stops any
        ' highlighting that has not yet been applied.
        Try
            Dim sRequired As String = String.Empty
            Dim bValidationRequired As Boolean = False
            ' Any value under HasValidationErrors turns on red marking for the property locator
            ' and department lists.
            If Session("HasValidationErrors") IsNot Nothing Then
                bValidationRequired = True

            End If
            ' The returned value is not used. The border is set only when the lookup leaves
            ' sRequired non-empty.
            Dim bIsFieldRequired = DataLayerHelper.FindFieldDefaultByControlName("txtNumberUnits", "property", sRequired)

            If sRequired <> String.Empty Then
                DataLayerHelper.SetControlBoardColor(txtNumberUnits, "txtNumberUnits", "Property", bValidationRequired)
            End If


            Dim ddlValue As String = String.Empty
            Dim setBorderWidth As Integer = 2
            'HightLight controls - property
            If ddlPhysicalBusinessLocator.Items.Count > 0 Then
                ddlPhysicalBusinessLocator.BorderWidth = setBorderWidth : ddlPhysicalBusinessLocator.BorderColor = Color.DarkGreen
                ddlValue = FENRIZALib.StringExtensions.NullSafeTrimToLower(ddlPhysicalBusinessLocator.SelectedItem.Text)
                If bValidationRequired Then
                    If ddlValue = String.Empty Or ddlValue.Contains("select") Then ddlPhysicalBusinessLocator.BorderColor = Color.Red
                End If
            End If


            ' The department list follows the same rule, using the general HasValidationErrors
            ' flag.
            If ddlRDCDepartment.Items.Count > 0 Then
                ddlRDCDepartment.BorderWidth = setBorderWidth : ddlRDCDepartment.BorderColor = Color.DarkGreen
                ddlValue = FENRIZALib.StringExtensions.NullSafeTrimToLower(ddlRDCDepartment.SelectedItem.Text)
                If bValidationRequired Then
                    If ddlValue = String.Empty Or ddlValue.Contains("select") Then ddlRDCDepartment.BorderColor = Color.Red
                End If
            End If
            If ddlRDCClassification.Items.Count > 0 Then
                ddlRDCClassification.BorderWidth = setBorderWidth : ddlRDCClassification.BorderColor = Color.DarkGreen
                ddlValue = FENRIZALib.StringExtensions.NullSafeTrimToLower(ddlRDCClassification.SelectedItem.Text)
                ' The classification list uses its own one-shot Session key, which is cleared as
                ' soon as it is read, so the red border appears on one load only.
                If Session("HasValidationErrors_ddlPhysicalBusinessLocator") IsNot Nothing Then
                    Session("HasValidationErrors_ddlPhysicalBusinessLocator") = Nothing 'stop showing this until needed again
                    If ddlValue = String.Empty Or ddlValue.Contains("select") Then ddlRDCClassification.BorderColor = Color.Red
                End If
            End If
            If ddlTaxAuthorityType.Items.Count > 0 Then
                ddlTaxAuthorityType.BorderWidth = setBorderWidth : ddlTaxAuthorityType.BorderColor = Color.DarkGreen
                ddlValue = FENRIZALib.StringExtensions.NullSafeTrimToLower(ddlTaxAuthorityType.SelectedItem.Text)
                ' The tax authority list uses a separate one-shot key, also cleared on first read.
                If Session("HasValidationErrors_ddlTaxAuthorityType") IsNot Nothing Then
                    Session("HasValidationErrors_ddlTaxAuthorityType") = Nothing 'stop showing this until needed again
                    If ddlValue = String.Empty Or ddlValue.Contains("select") Then ddlTaxAuthorityType.BorderColor = Color.Red
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Decides whether the property lookup button is usable, and for employees shows how old the
    ''' newest uploaded data row is.
    ''' </summary>
    Private Sub ManagePropertLookupButton(ByVal tRentalProperty As cRentalProperty)
        tRentalProperty.RentalPropertyName = tRentalProperty.RentalPropertyName.Trim
        tRentalProperty.OwnerName = tRentalProperty.OwnerName.Trim
        Dim pLookupError As String = String.Empty
        ' Users without management or owner edit rights get an explanatory tooltip.
        If Not AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
            pLookupError = "User does not have rights to use Property Lookup."
        End If
        Dim btnVisible = False
        If IsEmployee() Then
            'Show DATE OF Last DATA uploaded
            Dim uplaodedaodate As New cPAOData(DataLayer.DataBase, Globals)
            ' Loads the row with the highest first-column value. The day count is the whole days
            ' between its CreateDate and now.
            uplaodedaodate.Load("Select top(1) * from tblpaodata (nolock) order by 1 desc")
            Dim daysSinceUpdate = (Date.Now() - uplaodedaodate.CreateDate).Days
            idPaoDataLastReceived.Text = String.Format("PAO data last updated {0} days ago.", daysSinceUpdate)
            idPaoDataLastReceived.Font.Size = FontUnit.Point(6)
            ' Employees can use the lookup only while the property has no parcel id.
            If tRentalProperty.ParcelID = String.Empty Then btnVisible = True
        Else
            ' Non-employees also need management or owner edit rights.
            If tRentalProperty.ParcelID = String.Empty AndAlso AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then btnVisible = True
        End If
        If Not AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then btnFindProperty.Attributes.Add("style", "display:none")
        ' Whenever the lookup is not allowed, the button is disabled and given a grey background.
        If Not btnVisible Then
            btnFindProperty.Attributes.Add("style", "background-color:Grey")
            btnFindProperty.Enabled = False
        End If
        btnFindProperty.ToolTip = pLookupError
    End Sub

    ''' <summary>
    ''' Binds any table that has Description and Code columns, showing Description and posting Code.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)

        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = "Description"
        pDropdowntoPopulate.DataValueField = "Code"
        pDropdowntoPopulate.DataBind()

    End Sub


    ''' <summary>
    ''' With bGet True, one-shot Session values are moved into the hidden labels and cleared, and
    ''' the labels are then parsed into the ByRef arguments. Text that does not parse yields 0. For
    ''' example, a Session value of "15" ends with label "15", accid 15 and the Session key cleared.
    ''' With bGet False, the arguments are written into the labels.
    ''' </summary>
    Public Sub GetSetAccountAndRentalId(ByVal bGet As Boolean, ByRef accid As Integer, ByRef rpId As Integer)
        If bGet Then
            If Session("idLblAccountId") IsNot Nothing Then
                idLblAccountId.Text = Session("idLblAccountId").ToString
                Session("idLblAccountId") = Nothing
            End If
            If Session("idLblRentalPropertyId") IsNot Nothing Then
                idLblRentalPropertyId.Text = Session("idLblRentalPropertyId").ToString
                Session("idLblRentalPropertyId") = Nothing
            End If
            Integer.TryParse(idLblAccountId.Text, accid)
            Integer.TryParse(idLblRentalPropertyId.Text, rpId)
        Else
            idLblAccountId.Text = accid.ToString
            idLblRentalPropertyId.Text = rpId.ToString
        End If
    End Sub

#End Region


End Class
