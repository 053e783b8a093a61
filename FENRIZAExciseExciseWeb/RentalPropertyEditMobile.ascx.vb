Option Compare Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports Telerik
Imports FENRIZA.SharedRemoting
Imports System.IO

Partial Class RentalPropertyEditMobile
    Inherits ExciseWebControl

    ''' <summary>
    ''' Stays Nothing until LoadData or SavePropertyData loads it; the button handlers,
    ''' LoadRentalPropertyData and SetContactControls all read it without checking.
    ''' </summary>
    Private _Account As Remoting.cAccount
    Private _RentalPropertyID As Integer
    Private _ReloadData As Boolean
    Private _PAODataID As Integer = 0
    Private _FieldDefaults As Remoting.cFieldDefaults = Nothing
    ''' <summary>
    ''' Taken from the inherited DataLayer when the control is built. LoadData and SavePropertyData
    ''' declare their own local dl, so only setFieldDefaults and PopulateData use this field.
    ''' </summary>
    Private dl As Remoting.ExciseDataLayer = DataLayer

    Public Property CorrespondenceSettings As String
        Get
            ' If both boxes are ticked, the second test overwrites the first, so the getter
            ' returns "PRINT". If neither is ticked it returns an empty string.
            Dim retval As String = ""
            If chkEmail.Checked = True Then
                retval = "EMAIL"
            End If
            If chkPrint.Checked = True Then
                retval = "PRINT"
            End If
            Return retval
        End Get
        Set(value As String)
            ' Case-insensitive substring tests, so a stored value such as "EMAIL,PRINT" ticks both
            ' boxes. Any other text clears both.
            If value.ToLower.Contains("email") = True Then
                chkEmail.Checked = True
            Else
                chkEmail.Checked = False
            End If
            If value.ToLower.Contains("print") = True Then
                chkPrint.Checked = True
            Else
                chkPrint.Checked = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' One-shot flag. LoadData repopulates the controls on a postback when it is True, then resets
    ''' it to False.
    ''' </summary>
    Public Property ReloadData() As Boolean
        Get
            Return _ReloadData
        End Get
        Set(ByVal Value As Boolean)
            _ReloadData = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares its backing field with code that writes _RentalPropertyID directly. Zero means no
    ''' property is selected.
    ''' </summary>
    Public Property RentalPropertyID() As Integer
        Get
            Return _RentalPropertyID
        End Get
        Set(ByVal Value As Integer)
            _RentalPropertyID = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised before navigating away so the hosting page can persist unsaved account edits.
    ''' </summary>
    Public Event SaveCurrentAccountInfo(ByVal sender As Object, ByVal e As EventArgs)

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, so visibility and required-field settings are
        ' reapplied each time rather than kept in view state.
        setFieldDefaults()

        imgViewHistory.Visible = IsEmployee()

        ' The same client-side check is attached to all three key events; because the handler
        ' returns its result, a false result cancels the keystroke in the browser.
        Me.txtVRBOListingNum.Attributes.Add("onkeydown", "return NumberTextBoxValidator(this);")
        Me.txtVRBOListingNum.Attributes.Add("onkeypress", "return NumberTextBoxValidator(this);")
        Me.txtVRBOListingNum.Attributes.Add("onkeyup", "return NumberTextBoxValidator(this);")

    End Sub

    Protected Sub imgViewHistory_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click

        ' Sends the audit viewer the property id kept in the hidden field, plus a return path
        ' built from the current request's "id" query value, which must be present.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblRentalProperty&rowid=" & hfActivePropertyID.Value & "&prevpage=~/editaccount.aspx?id=" & Request.QueryString.Get("id").ToString)

    End Sub

    Private Sub setFieldDefaults()
        'Handle Field Defaulting
        If IsEmployee() = False Or Globals.Settings.RequiredFieldsApplyToAdmin = True Then
            ' Field-level defaults apply only to non-employees, or to employees when
            ' required-field rules are set to cover admins; in that case the parcel lookup button
            ' is always disabled.
            Me.btnFindProperty.Enabled = False
            Dim ctrl As Control = Nothing
            Me._FieldDefaults = New Remoting.cFieldDefaults(dl.DB, Globals)
            ' Defaults are keyed by the hosting page's file name without extension, e.g.
            ' "~/EditAccount.aspx" gives "EditAccount".
            Me._FieldDefaults.LoadByPageName(IO.Path.GetFileNameWithoutExtension(Me.Page.AppRelativeVirtualPath))
            For Each fd As Remoting.cFieldDefault In Me._FieldDefaults
                ' Controls are found by naming convention: for FieldName "ParcelID" the code looks
                ' for txtParcelID, trParcelID, txtParcelIDvalidator and lblParcelIDvalidator. A
                ' control with a matching id but a different type makes the CType cast throw.
                ctrl = FindControl("txt" & fd.FieldName)
                If (ctrl IsNot Nothing) Then
                    With CType(ctrl, TextBox)
                        .Enabled = Not fd.FieldReadOnly
                        .Visible = fd.FieldVisible
                    End With
                End If

                ctrl = FindControl("tr" & fd.FieldName)
                If (ctrl IsNot Nothing) Then
                    With CType(ctrl, HtmlControl)
                        ' A row shows only when the field is visible and the user is an employee
                        ' or the field is not admin-only.
                        .Visible = (fd.FieldVisible = True) AndAlso (IsEmployee() = True OrElse fd.AdminOnly = False)
                    End With
                End If

                ctrl = FindControl("txt" & fd.FieldName & "validator")
                If (ctrl IsNot Nothing) Then
                    With CType(ctrl, RequiredFieldValidator)
                        .Enabled = fd.IsRequired
                    End With
                End If
                ctrl = FindControl("lbl" & fd.FieldName & "validator")
                If ctrl IsNot Nothing Then
                    With CType(ctrl, Label)
                        .Visible = fd.IsRequired
                    End With
                End If
            Next
        End If

        Dim fieldName As String = "Status"
        Dim tblName As String = "tblRentalProperty"
        Dim pageName As String = "EditAccount"
        Dim _fdef As Remoting.cFieldDefault
        ' The Status rule is looked up separately for the EditAccount page and runs for every
        ' user, whatever the branch above did.
        _fdef = Globals.FieldDefaults.GetByFieldNameTableNamepPageName(fieldName, tblName, pageName)

        ' When no rule exists this reduces to IsEmployee(). When a rule exists, a non-employee can
        ' change status if the rule is admin-only or not read-only.
        ddlStatus.Enabled = (IsEmployee() OrElse (_fdef IsNot Nothing AndAlso (_fdef.AdminOnly OrElse Not _fdef.FieldReadOnly)))

        If _fdef IsNot Nothing Then
            'Page Is Configured
            trStatus.Visible = If(Not _fdef.AdminOnly OrElse IsEmployee(), True, False)
            ' Admin-only hides the status row and list from non-employees. LoadData may narrow
            ' Enabled further, and SavePropertyData writes status only when the list is enabled,
            ' visible and the user is an employee.
            ddlStatus.Visible = If(Not _fdef.AdminOnly OrElse IsEmployee(), True, False)
        Else
            'Default Behavior
            trStatus.Visible = True
            ddlStatus.Visible = True
            ' With no configured rule, only employees may change the status.
            ddlStatus.Enabled = IsEmployee()
        End If
    End Sub

    Protected Sub btnFindProperty_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent SaveCurrentAccountInfo(Me, Nothing)

        ' The lookup page receives both the account id and the current property id;
        ' LoadRentalPropertyData is the counterpart that turns a chosen parcel record into a saved
        ' property.
        Response.Redirect("~/PAODataLookup.aspx?id=" & _Account.ID & "&rpId=" & Me.RentalPropertyID)
    End Sub

    Protected Sub LoadRentalPropertyData(ByVal PAODataId As Integer)
        Dim pd As New Remoting.cPAOData(DataLayer.DataBase, Globals)
        Dim rp As Remoting.cRentalProperty = Me._Account.RentalProperties.CreateNew
        pd.Load(PAODataId)
        ' A parcel id that loads no record (ID 0) leaves everything unchanged and saves nothing.
        If pd.ID > 0 Then
            Me.txtParcelID.Text = pd.FolioNumber
            rp.ParcelID = pd.FolioNumber
            rp.RentalPropertyAddress1 = pd.PropertyAddress
            rp.RentalPropertyCity = pd.PropertyCity
            rp.RentalPropertyZip = pd.PropertyZip
            rp.RentalPropertyState = pd.PropertyState
            rp.OwnerName = pd.OwnerName
            rp.OwnerAddress1 = pd.OwnerAddress
            rp.OwnerCity = pd.OwnerCity
            rp.OwnerState = pd.OwnerState
            rp.OwnerZip = pd.OwnerZip
            ' New properties start Active when created by an employee and New otherwise.
            rp.Status = IIf(IsEmployee(), "A", "N")
            rp.BusinessType = ddlPropertyType.SelectedValue
            rp.NumberUnits = CIntFromObj(txtNumberUnits.Text)
            rp.AccountID = _Account.ID
            rp.AdditionalNotes = AdditionalNotesRadEditor.Content
            Dim vrboListingNum As Integer
            ' An empty or non-integer listing number keeps the new property's default value.
            If Integer.TryParse(Me.txtVRBOListingNum.Text, vrboListingNum) Then
                rp.VRBOListingNumber = vrboListingNum
            End If
            rp.Save()
            ' The new id is stored before SetContactControls, which looks the property up on the
            ' account by _RentalPropertyID.
            RentalPropertyID = rp.ID
            SetContactControls(True)
            ' Points both contact controls at this saved instance after SetContactControls has
            ' bound them.
            ContactProperty.SourceFENRIZAObject = rp
            ContactOwner.SourceFENRIZAObject = rp
        End If

    End Sub


    Public Sub LoadData()
        ' Shown by default; the two early-out branches below switch back to the "no properties"
        ' panel.
        Me.pnlMain.Visible = True
        pnlNoProperties.Visible = False

        If Settings.PropertyAppraiserUrl.Length > 0 Then
            lnkPropertyAppraiserUrl.Visible = True
            lnkPropertyAppraiserUrl.NavigateUrl = Settings.PropertyAppraiserUrl.ToString()

        End If

        ' Zero means nothing to edit, so no account is loaded and _Account stays as it was.
        If RentalPropertyID = 0 Then
            Me.pnlMain.Visible = False
            pnlNoProperties.Visible = True
        Else
            Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Me._Account = dl.CF.NewcAccount
            Try
                Me._Account.LoadFromRentalPropertyID(Me._RentalPropertyID)
            Catch ex As Exception
                ' Any failure loading the owning account is handled as "no property": the id is
                ' cleared and the empty panel is shown.
                Me._RentalPropertyID = 0
                pnlMain.Visible = False
                pnlNoProperties.Visible = True
                Exit Sub
            End Try

            'Handle Correspondence Section Visibility
            If IsEmployee() OrElse (ExciseWebGlobal.CurrentUser().Rights.OnlyCanAccess("ChangePropertyStatus") = True) Then
                ' The correspondence row needs both the global setting and either employee status
                ' or the ChangePropertyStatus right; non-employees without that right never see
                ' it.
                Me.htrCorrespondence.Visible = dl.Settings.EnableCorrespondence
            Else
                Me.htrCorrespondence.Visible = False

            End If
            If IsEmployee() Then
                ' Employees can edit status only if setFieldDefaults allowed it and the account is
                ' editable by this user.
                ddlStatus.Enabled = (ddlStatus.Enabled AndAlso Me._Account.CanUserEdit)
            End If
            ' On ordinary postbacks the controls keep their posted values; reloading them would
            ' discard the user's edits before SavePropertyData reads them.
            If (Not IsPostBack) OrElse Me._ReloadData = True Then
                PopulateDropdowns()
                Me.PopulateData()
                Me._ReloadData = False
            End If

        End If
    End Sub

    Private Sub PopulateDropdowns()
        ' Each lookup table must supply Code and Description columns, which PopulateDropDown binds
        ' as value and text.
        PopulateDropDown(Me.ddlStatus, Me._Account.GlobalClass.Lookups.RentalPropertyStatus)

        PopulateDropDownDistrictCode()

        PopulateDropDown(Me.ddlPropertyType, Me._Account.GlobalClass.Lookups.BusinessTypes)
        PopulateDropDown(Me.dllOwnerBusinessType, Me._Account.GlobalClass.Lookups.OwnerBusinessType)

    End Sub

    Private Sub PopulateDropDownDistrictCode()
        Dim districts = New Remoting.cDistricts(DataLayer.DataBase, DataLayer.Globals)
        districts.Load("SELECT * FROM tblDistrict WITH(NOLOCK) ORDER BY [DistrictCode]")

        Dim source As DataTable
        Dim r As DataRow

        source = New DataTable
        source.Columns.Add("DistrictCode", GetType(String))
        source.Columns.Add("Name", GetType(String))
        source.Columns.Add("DisplayOrder", GetType(Integer))

        'Add Select Row
        r = source.NewRow()
        ' Leading placeholder with an empty code, so an unselected district saves as an empty
        ' string.
        r(0) = "" 'code
        r(1) = "Select"  'district name
        r(2) = 0 'order
        source.Rows.Add(r)

        Dim i = 0
        ' Districts arrive sorted by code and get DisplayOrder 1, 2, ... after the placeholder's
        ' 0. For codes A and B the rows are ("", Select, 0), (A, name, 1), (B, name, 2).
        For Each district As Remoting.cDistrict In districts
            i += 1
            r = source.NewRow
            r(0) = district.DistrictCode 'code
            r(1) = district.Name  'district name
            r(2) = i 'order

            source.Rows.Add(r)
        Next

        Dim sel = ""
        For Each ro As DataRow In source.Rows
            sel = ro("Name").ToString
        Next

        ' Only Name and DistrictCode are bound; DisplayOrder is not used by the list.
        ddlDistrict.DataSource = source
        ddlDistrict.DataTextField = "Name"
        ddlDistrict.DataValueField = "DistrictCode"
        ddlDistrict.DataBind()
    End Sub

    Private Sub SetContactControls(Optional ByVal bSetData As Boolean = True)
        ' Throws or returns nothing if the property is not on the loaded account, so callers must
        ' have loaded _Account and set the id first.
        Dim rp As Remoting.cRentalProperty = Me._Account.RentalProperties(Me._RentalPropertyID)
        If IsEmployee() Or rp.Status = "N" Then
        End If

        ContactProperty.SourceFENRIZAObject = rp
        ' The contact control fills generic address slots; this map names the rental property
        ' members each slot reads and writes.
        ContactProperty.AddressFieldMap.Address1 = "RentalPropertyAddress1"
        ContactProperty.AddressFieldMap.Address2 = "RentalPropertyAddress2"
        ContactProperty.AddressFieldMap.NbrOfUnits = "RentalNumberOfUnit"
        ContactProperty.AddressFieldMap.City = "RentalPropertyCity"
        ContactProperty.AddressFieldMap.Fax = "RentalPropertyFax"
        ContactProperty.AddressFieldMap.State = "RentalPropertyState"
        ' The property state is limited to two characters, while the owner state below uses the
        ' configurable StateFieldMaxLength.
        ContactProperty.StateMaxLength = 2
        ContactProperty.AddressFieldMap.Telephone1 = "RentalPropertyTelephone1"
        ContactProperty.AddressFieldMap.Telephone2 = "RentalPropertyTelephone2"
        ContactProperty.AddressFieldMap.Name = "RentalPropertyName"
        ContactProperty.AddressFieldMap.Contact = "RentalPropertyContact"
        ContactProperty.AddressFieldMap.Email = "RentalPropertyEmail"
        ContactProperty.AddressFieldMap.Zip = "RentalPropertyZip"
        ContactProperty.AddressFieldMap.BedCount = "RentalBedCount"
        ContactProperty.AddressFieldMap.SubCommunity = "RentalCommunitySub"
        ' True copies stored values into the controls (display). False only sets the mapping so
        ' that StoreFieldData can write edits back when saving.
        If (bSetData = True) Then
            ContactProperty.PopulateFieldData(Me._Account, "ContactProperty")
        End If

        ' The owner block maps onto the same property object, using its Owner* members and adding
        ' a country field.
        ContactOwner.SourceFENRIZAObject = rp
        ContactOwner.AddressFieldMap.Address1 = "OwnerAddress1"
        ContactOwner.AddressFieldMap.Address2 = "OwnerAddress2"
        ContactOwner.AddressFieldMap.NbrOfUnits = "OwnerNumberOfUnit"
        ContactOwner.AddressFieldMap.City = "OwnerCity"
        ContactOwner.AddressFieldMap.Fax = "OwnerFax"
        ContactOwner.StateMaxLength = Settings.StateFieldMaxLength
        ContactOwner.AddressFieldMap.State = "OwnerState"
        ContactOwner.AddressFieldMap.Telephone1 = "OwnerTelephone1"
        ContactOwner.AddressFieldMap.Telephone2 = "OwnerTelephone2"
        ContactOwner.AddressFieldMap.Name = "OwnerName"
        ContactOwner.AddressFieldMap.Telephone1 = "OwnerTelephone1"
        ContactOwner.AddressFieldMap.Country = "OwnerCountry"
        ContactOwner.AddressFieldMap.Contact = "OwnerContact"
        ContactOwner.AddressFieldMap.Email = "OwnerEmail"
        ContactOwner.AddressFieldMap.Zip = "OwnerZip"
        ContactOwner.AddressFieldMap.BedCount = "OwnerBedCount"
        ContactOwner.AddressFieldMap.SubCommunity = "OwnerCommunitySub"
        If (bSetData = True) Then
            ContactOwner.PopulateFieldData(Me._Account, "ContactOwner")
        End If

    End Sub

    ''' <summary>
    ''' Folio number is assigned to other open properties in other accounts
    ''' This is a dup user flag
    ''' </summary>
    ''' <param name="folioNumber">the entered folio number</param>
    Private Function GetOtherRentalsFolioIsAssignedTo(ByVal folioNumber As String, ByVal accountId As Integer) As String
        Dim recordCount As Integer = 0
        Dim sb As New System.Text.StringBuilder
        If Not String.IsNullOrEmpty(folioNumber) Then
            ' Matches properties with this parcel on other accounts only; single quotes in the
            ' folio are doubled inside the literal.
            Dim qry As String = String.Format(" select * from [tblRentalProperty] where [AccountID] <> '{0}' AND [ParcelID]='{1}' ", accountId, folioNumber.Replace("'", "''"))
            Dim dataList = New Remoting.cPAODatas(DataLayer.DataBase, Globals)
            Dim list = New Remoting.cRentalProperties(DataLayer.DataBase, Globals)
            list.Load(qry)
            For Each rp As Remoting.cRentalProperty In list
                recordCount += 1
                ' On the 1001st match a notice is placed at the very start of the text and the
                ' loop stops, so at most 1000 lines follow it.
                If recordCount > 1000 Then
                    sb.Insert(0, Environment.NewLine)
                    sb.Insert(0, "Only first 1000 duplicate usages shown")
                    Exit For
                End If


                Dim lcStatus = String.Empty

                'just need status description
                Dim acct As New Remoting.cAccount(DataLayer.DataBase, Globals)
                ' Each match costs one account load, used only to label the account's status.
                acct.Load(rp.AccountID)
                If acct.ID > 0 Then

                    ' Unmapped codes show as "Status X". Option Compare Text makes the comparisons
                    ' below case-insensitive, so "sc" also maps to "Suspect Closed". If the
                    ' account fails to load, the label is empty.
                    lcStatus = "Status " & acct.Status

                    If (acct.Status = "A") Then
                        lcStatus = "Active"
                    ElseIf (acct.Status = "N") Then
                        lcStatus = "New"
                    ElseIf (acct.Status = "S") Then
                        lcStatus = "Suspect"
                    ElseIf (acct.Status = "SC") Then
                        lcStatus = "Suspect Closed"
                    ElseIf (acct.Status = "SP") Then
                        lcStatus = "Suspect Pending"
                    ElseIf (acct.Status = "C") Then
                        lcStatus = "Closed"
                    End If
                End If

                If sb.Length > 0 Then
                    sb.Append(Environment.NewLine)
                End If
                ' Produces lines such as "Account=12, OwnerName (Active)", separated by line
                ' breaks.
                sb.Append(String.Format("Account={0}, {1} ({2})", rp.AccountID, rp.OwnerName, lcStatus))

            Next
            'Admin only
            If sb.Length > 0 And Not ExciseWebGlobal.IsEmployee() Then
                ' Non-employees always get an empty string, which keeps the warning panel hidden
                ' in PopulateData.
                sb.Remove(0, sb.Length)
            End If

        End If
        Return sb.ToString()
    End Function


    Private Sub PopulateData()
        ' A property that is not on the loaded account leaves every control as it was.
        If Me._Account.RentalProperties.Contains(Me._RentalPropertyID) Then
            Dim rp As Remoting.cRentalProperty = Me._Account.RentalProperties(Me._RentalPropertyID)
            If rp Is Nothing Then
                Exit Sub
            End If
            Me.SetContactControls()
            ' Zero units displays as blank; SavePropertyData turns blank back into 0 through
            ' CIntFromObj.
            txtNumberUnits.Text = If(rp.NumberUnits = 0, "", rp.NumberUnits.ToString)

            Me.txtParcelID.Text = rp.ParcelID
            IdAlsoAssignedTo.Visible = False
            Me.AlsoAssignedTo.Text = Me.GetOtherRentalsFolioIsAssignedTo(Me.txtParcelID.Text, Me._Account.ID)
            If Me.AlsoAssignedTo.Text.Length > 0 Then
                IdAlsoAssignedTo.Visible = True
                ' Rows equals the number of characters removed when line breaks are stripped. With
                ' the two-character Windows break, three entries (two breaks) give 4. The value is
                ' capped at 6.
                Me.AlsoAssignedTo.Rows = Me.AlsoAssignedTo.Text.Length - Me.AlsoAssignedTo.Text.Replace(Environment.NewLine, "").Length
                If Me.AlsoAssignedTo.Rows > 6 Then
                    Me.AlsoAssignedTo.Rows = 6
                End If
            End If

            Me.CorrespondenceSettings = rp.CorrespondenceFlag
            Me.txtBusinessCode.Text = rp.BusinessCode
            Me.txtPropertyReference.Text = rp.PropertyReference
            txtSalesTaxNumber.Text = rp.SalesTaxNumber
            If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditTaxID") Then
                'Cant Access field
                Me.txtSalesTaxNumber.Enabled = False
                ' The password mode stops Text from being rendered, so a placeholder is set
                ' through the value attribute. Because the box is disabled, SavePropertyData skips
                ' it and the stored number is never overwritten.
                Me.txtSalesTaxNumber.TextMode = TextBoxMode.Password
                Me.txtSalesTaxNumber.Attributes.Add("value", "noaccesstofield")
                Me.txtSalesTaxNumber.ForeColor = System.Drawing.Color.LightGray
            End If
            txtTID.Text = rp.TID
            If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditFEID") Then
                'Cant Access field
                Me.txtTID.Enabled = False
                ' Same masking as the sales tax number, controlled by the EditFEID right.
                Me.txtTID.TextMode = TextBoxMode.Password
                Me.txtTID.Attributes.Add("value", "noaccesstofield")
                Me.txtTID.ForeColor = System.Drawing.Color.LightGray
            End If
            Me.ddlStatus.SelectedValue = rp.Status

            ' Setting SelectedValue to a code that is not in the list throws; the empty Catch
            ' keeps the default selection instead of failing the load.
            Try
                If Not String.IsNullOrWhiteSpace(rp.BusinessType) Then
                    ddlPropertyType.SelectedValue = rp.BusinessType
                End If
            Catch
            End Try

            Try
                ' Hidden unless the setting is on. If the stored district is missing from the
                ' list, the list stays visible with its default selection.
                ddlDistrict.Visible = False
                lblDistrict.Visible = False
                If Settings.ShowDistrictOnRentals Then
                    ddlDistrict.Visible = True
                    lblDistrict.Visible = True
                    ddlDistrict.SelectedValue = rp.RentalPropertyDistrict
                End If
            Catch
            End Try

            Try
                If Not String.IsNullOrWhiteSpace(rp.OwnerBusinessType) Then
                    dllOwnerBusinessType.SelectedValue = rp.OwnerBusinessType
                End If
            Catch
            End Try

            If InSupportMode() Then
                ' Support mode appends the internal property id to the heading.
                Me.lblRPI.Text = "Rental Property Information (" & rp.ID & ")"
            Else
                Me.lblRPI.Text = "Rental Property Information"
            End If
            ' Only a date later than the empty Date value is shown; an unset purchase date leaves
            ' the picker empty.
            If rp.PurchaseDate > #12:00:00 AM# Then
                Me.rdpPurchaseDate.Value = rp.PurchaseDate.ToShortDateString
            Else
                Me.rdpPurchaseDate.Value = Nothing
            End If
            ' SavePropertyData and ValidateParcelID recover the property id from this hidden field
            ' on postbacks where it was not set.
            Me.hfActivePropertyID.Value = rp.ID.ToString
            Me.lblPropertyCreateDate.Text = rp.CreateDate.ToShortDateString()

            If IsEmployee() Then
                htrCorrespondence.Visible = dl.Settings.EnableCorrespondence
                ' The note editor is tied to this property's id; SavePropertyData sets the same
                ' link before saving the note.
                SimpleNoteEditor1.NoteLinkID = rp.ID
                SimpleNoteEditor1.Visible = True
                SimpleNoteEditor1.InitNote()
                htrAdminComments.Visible = True
                AdditionalPropertyNotesDiv.Visible = True
                AdditionalNotesRadEditor.Content = rp.AdditionalNotes
            Else
                htrAdminComments.Visible = False
                SimpleNoteEditor1.Visible = False
            End If
            ' Only positive numbers are shown, so the -1 that SavePropertyData stores for a blank
            ' entry appears empty again.
            If rp.VRBOListingNumber > 0 Then
                Me.txtVRBOListingNum.Text = Convert.ToString(rp.VRBOListingNumber)
                Me.txtVRBOListingNum.ToolTip = String.Format("Go to: http://www.vrbo.com/{0}", Me.txtVRBOListingNum.Text)
            End If
        End If
    End Sub

    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = "Description"
        pDropdowntoPopulate.DataValueField = "Code"
        pDropdowntoPopulate.DataBind()
    End Sub

    Public Function SavePropertyData() As Integer
        Dim dl As Remoting.ExciseDataLayer = Me.DataLayer
        ' Falls back to the hidden field only on postbacks, when LoadData was not given an id.
        If _RentalPropertyID = 0 AndAlso Page.IsPostBack Then
            _RentalPropertyID = CIntFromObj(hfActivePropertyID.Value)
        End If

        If Me._Account Is Nothing Then
            Me._Account = dl.CF.NewcAccount
            Try
                Me._Account.LoadFromRentalPropertyID(Me._RentalPropertyID)
            Catch ex As Exception
                ' If the account cannot be loaded, nothing is saved and the function returns 0.
                Exit Function
            End Try
        End If
        If IsEmployee() Then
            ' Employee notes are saved before the property fields and are linked by table, field
            ' and id.
            Me.SimpleNoteEditor1.NoteLinkID = Me._RentalPropertyID
            Me.SimpleNoteEditor1.NoteLinkField = "RentalPropertyID"
            Me.SimpleNoteEditor1.NoteLinkTable = "tblRentalProperty"
            Me.SimpleNoteEditor1.SaveNote()
        End If


        Dim rp As Remoting.cRentalProperty = Me._Account.RentalProperties(Me._RentalPropertyID)

        ' Rebinds the contact controls without reloading their values, so StoreFieldData copies
        ' the posted edits into rp.
        Me.SetContactControls(False)
        Me.ContactProperty.StoreFieldData()
        Me.ContactOwner.StoreFieldData()
        rp.CorrespondenceFlag = Me.CorrespondenceSettings
        rp.NumberUnits = CIntFromObj(txtNumberUnits.Text)
        rp.ParcelID = txtParcelID.Text.Trim()
        ' Disabled (masked) boxes are skipped so the placeholder text is never saved.
        If txtTID.Enabled Then
            rp.TID = txtTID.Text.Trim()
        End If

        If (ddlStatus.Enabled AndAlso ddlStatus.Visible AndAlso IsEmployee()) Then
            rp.Status = ddlStatus.SelectedValue
        End If
        ' Property type, codes, owner type, date and notes are written on every save, whatever
        ' their visibility.
        rp.BusinessType = ddlPropertyType.SelectedValue

        If Settings.ShowDistrictOnRentals Then
            ' Without the setting, the stored district is left untouched.
            rp.RentalPropertyDistrict = ddlDistrict.SelectedValue
        End If

        If txtSalesTaxNumber.Enabled Then
            rp.SalesTaxNumber = txtSalesTaxNumber.Text
        End If
        rp.BusinessCode = txtBusinessCode.Text
        rp.PropertyReference = txtPropertyReference.Text
        rp.OwnerBusinessType = dllOwnerBusinessType.SelectedValue
        rp.PurchaseDate = CDateFromObj(rdpPurchaseDate.Value)
        rp.AdditionalNotes = AdditionalNotesRadEditor.Content

        ' Numeric text is parsed into the property. Blank text stores -1. Other non-numeric text
        ' leaves the stored value unchanged.
        If (IsNumeric(Me.txtVRBOListingNum.Text)) Then
            Int32.TryParse(Me.txtVRBOListingNum.Text, rp.VRBOListingNumber)
        ElseIf (String.IsNullOrEmpty(Me.txtVRBOListingNum.Text.Trim())) Then
            'Ensure this is set to -1 so it doesn't fail legacy data validation
            rp.VRBOListingNumber = -1
        End If

        rp.Save()
        Me.RentalPropertyID = rp.ID

        ' The id is also copied into RentalPropertyID so later calls target the same record.
        Return rp.ID
    End Function

    Public Function ValidateCustom() As Boolean
        Dim RtnValue As Boolean = True
        'Validate Field defaults for data when employee is logged in
        Dim rpdd As Remoting.cFieldDefault = Me.EPage.FieldDefaults.GetByFieldNameFieldTableName("PurchaseDate", "tblRentalProperty")
        ' The check runs only when a PurchaseDate rule exists for tblRentalProperty.
        If rpdd IsNot Nothing Then
            'Field Default Exists
            If rpdd.IsRequired AndAlso String.IsNullOrWhiteSpace(rdpPurchaseDate.Value) AndAlso (DataLayer.IsEmployee = False OrElse Globals.Settings.RequiredFieldsApplyToAdmin = True) Then
                ' Forces the validator into the invalid state so its message shows even though the
                ' date was checked in code.
                rdpPurchaseDateValidator.Enabled = True
                rdpPurchaseDateValidator.IsValid = False
                RtnValue = False
            End If
        End If
        Return RtnValue
    End Function

    'Compare rental parcel id with account parcel id - if more than one account the parcel is on - give warning
    Public Function ValidateParcelID() As String
        Dim sb As New System.Text.StringBuilder
        Dim newParcelId As String = txtParcelID.Text.Trim

        If _RentalPropertyID = 0 Then
            _RentalPropertyID = CIntFromObj(hfActivePropertyID.Value)
        End If

        Dim rp As Remoting.cRentalProperty
        rp = New Remoting.cRentalProperty(DataLayer.DataBase, DataLayer.Globals)
        ' Reloads the stored record so the entered parcel is compared with the saved value rather
        ' than the value on screen.
        rp.Load(_RentalPropertyID)
        ' Runs only when the property exists and the parcel was changed. String.Equals is ordinal,
        ' so a change of letter case alone also counts as a change.
        If txtParcelID.Text.Length > 0 AndAlso Not String.IsNullOrEmpty(newParcelId) AndAlso
           rp.RentalPropertyID > 0 AndAlso Not String.Equals(rp.ParcelID, newParcelId) Then
            Dim commandText As String = "SELECT trp.RentalPropertyID, trp.AccountID FROM tblRentalProperty AS trp WHERE ParcelID = @ParcelId AND RentalPropertyID <> @RentalPropertyId"
            Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand(commandText)
            Dim exciseDataLayer As Remoting.ExciseDataLayer = Me.DataLayer
            Dim accountIds As List(Of String) = New List(Of String)
            Dim rpId As String = String.Empty
            command.Parameters.Add("@ParcelId", SqlDbType.VarChar).Value = txtParcelID.Text
            ' Uses the same id as _RentalPropertyID, so the query excludes the property being
            ' edited.
            command.Parameters.Add("@RentalPropertyId", SqlDbType.Int).Value = Me.RentalPropertyID

            Dim dataSet As DataSet = exciseDataLayer.DataBase.ExecuteDataSet(command)

            If dataSet IsNot Nothing AndAlso dataSet.Tables.Count > 0 AndAlso dataSet.Tables(0).Rows.Count > 0 Then
                sb.AppendFormat("The parcel #{0} is listed on the following accounts:", txtParcelID.Text)
                For Each row As DataRow In dataSet.Tables(0).Rows
                    rpId = Convert.ToString(row(0))
                    If String.Equals(rpId, rp.RentalPropertyID.ToString) Then
                        'same rp for this account 
                        Continue For
                    End If
                    rpId = Convert.ToString(row(1))
                    ' Each account is listed once even if it holds several properties with this
                    ' parcel.
                    If Not accountIds.Contains(rpId) Then
                        sb.AppendFormat(" {0},", rpId)
                        accountIds.Add(rpId)
                    End If
                Next
                ' Drops the comma after the last account id, giving e.g. "The parcel #X is listed
                ' on the following accounts: 7, 9. Do you still wish to continue?"
                If String.Equals(sb.Chars(sb.Length - 1), ",") Then
                    sb.Remove(sb.Length - 1, 1)
                End If
                sb.Append(". " & "Do you still wish to continue?")
            End If
        End If


        ' An empty result means there is nothing to confirm; any other text is a question for the
        ' user before saving.
        Return sb.ToString().Trim()
    End Function

End Class
