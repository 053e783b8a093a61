' Drives the edit form for one rental property on an account. On every load it hides or disables
' fields by county name, by the BTOnlyNo_R_Returns setting, by per-page field defaults and by
' whether the user is an employee. LoadData loads the account that owns RentalPropertyID and sets
' who may change the status. It fills the dropdowns and screen only on the first request, a
' pending reload or a forced reload. LoadRentalPropertyPaoData saves a new property built from a
' cPAOData record, makes it the active one and wires both contact controls through
' SetContactControls. With Option Compare Text, VB's = and <> string comparisons in this file
' ignore case.
Option Compare Text

Imports System.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting

Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

    ''' <summary>
    ''' Runs on every request, postbacks included, so all hiding and disabling below is reapplied
    ''' each time. Clearing the status label stops a message from an earlier request from being
    ''' restored from view state.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblStatusNotifier.Text = String.Empty
        lblStatusNotifier.Visible = False
        ' Runs before the county and mode checks, so those later steps can only hide or disable
        ' further. A box that field defaults enabled is still disabled by the block below.
        setFieldDefaults()
        Me.imgViewHistory.Visible = Me.IsEmployee

        ' The same script function is bound to all three key events, and its return value decides
        ' whether each keystroke stage goes ahead. On the server the value is still parsed with
        ' Integer.TryParse before use.
        txtVRBOListingNum.Attributes.Add("onkeydown", "return NumberTextBoxValidator(this);")
        txtVRBOListingNum.Attributes.Add("onkeypress", "return NumberTextBoxValidator(this);")
        txtVRBOListingNum.Attributes.Add("onkeyup", "return NumberTextBoxValidator(this);")

        trFirstRentalDateActivity.Attributes.Add("style", "display:none")
        ' The name is lowercased here because String.Contains is an ordinal, case-sensitive .NET
        ' call that Option Compare Text does not affect.
        HideFieldsCountyDoesNotWant(DataLayer.Settings.CountyName.ToLower())
        ' These two calls complement each other on BTOnlyNo_R_Returns: for any value of the
        ' setting, exactly one of them changes the form.
        HideValbevoFieldsWhenSetupAsBt()
        HideBTFieldsWhenSetupAsVALBEVO()
        If Not IsEmployee() Then
            Me.txtFictitiousNumber.Enabled = False
            Me.lblFictitiousNumber.Enabled = False

        End If

        ' Applies to non-employees in a county whose name contains "volusia". With
        ' BTOnlyNo_R_Returns False, nearly every property-identification input is locked and the
        ' find and status buttons are removed. With it True, only the two buttons go (next
        ' branch).
        If (Not IsEmployee()) AndAlso dl.Settings.CountyName.ToLower().Contains("volusia") AndAlso (Not DataLayer.Settings.BTOnlyNo_R_Returns) Then
            ddlAccountsManaged.Enabled = False
            txtParcelID.Enabled = False
            btnFindProperty.Enabled = False
            btnFindProperty.Visible = False
            btnUpdateStatus.Enabled = False
            btnUpdateStatus.Visible = False
            txtParcelID.Enabled = False
            txtLicenseNumberState.Enabled = False
            txtWebAddress.Enabled = False
            txtBusinessCode.Enabled = False
            txtVRBOListingNum.Enabled = False
            txtBTR.Enabled = False
            txtPropertyReference.Enabled = False
            ddlPropertyType.Enabled = False
            txtNumberUnits.Enabled = False
            ddlTaxAuthorityType.Enabled = False
            ddlPhysicalBusinessLocator.Enabled = False
            dllOwnerBusinessType.Enabled = False
            txtSalesTaxNumber.Enabled = False
            rdpPurchaseDate.Enabled = False

        ElseIf (Not IsEmployee()) AndAlso dl.Settings.CountyName.ToLower().Contains("volusia") AndAlso DataLayer.Settings.BTOnlyNo_R_Returns Then
            btnFindProperty.Enabled = False
            btnFindProperty.Visible = False
            btnUpdateStatus.Enabled = False
            btnUpdateStatus.Visible = False

        End If


    End Sub

    ''' <summary>
    ''' Expects a lowercased name. Example: "polk" does not contain "volusia", so both license rows
    ''' are hidden, and the business-code and listing-number rows are hidden as well.
    ''' </summary>
    Private Sub HideFieldsCountyDoesNotWant(ByVal countyname As String)



        If Not countyname.Contains("volusia") Then
            Me.trLicenseNumber.Style.Add("display", "none")
            Me.trLicenseNumberState.Style.Add("display", "none")
        End If

        If countyname.Contains("polk") Then
            Me.trBusinessCode.Style.Add("display", "none")
            Me.trVRBOListingNumber.Style.Add("display", "none")
        End If
    End Sub

    ''' <summary>
    ''' Acts only when BTOnlyNo_R_Returns is False. For non-employees txtBTR is made ReadOnly but
    ''' left Enabled, so it still renders as a grey input. ASP.NET does not take a posted change to
    ''' a ReadOnly TextBox. The zone list and its label are hidden from everyone.
    ''' </summary>
    Private Sub HideBTFieldsWhenSetupAsVALBEVO()

        If Not DataLayer.Settings.BTOnlyNo_R_Returns Then
            If Not IsEmployee() Then
                txtBTR.ReadOnly = True
                txtBTR.Enabled = True
                txtBTR.Attributes.Add("style", "background-color:Grey")
            End If
            ddlZone.Style.Add("display", "none")
            Me.lblZone.Style.Add("display", "none")
        End If

    End Sub

    ''' <summary>
    ''' Acts only when BTOnlyNo_R_Returns is True. It relabels the form for line-of-business use and
    ''' hides the BTR, listing-number, property-type and tax-authority rows from everyone. The
    ''' tax-ID, sales-tax, business-code, department and classification rows are hidden from
    ''' non-employees only.
    ''' </summary>
    Private Sub HideValbevoFieldsWhenSetupAsBt()
        If DataLayer.Settings.BTOnlyNo_R_Returns Then
            lblRPI.Text = "Line Of Business "
            lblReference.Text = "Occupation:"
            lblAdditionalPropertyNotes.Text = "Additional LOB Notes:"
            trBTR.Style.Add("display", "none")
            If Not IsEmployee() Then
                trTIDLabel.Attributes.Add("style", "display:none")
                trSalesTaxNumber.Attributes.Add("style", "display:none")
                trBusinessCode.Attributes.Add("style", "display:none")
                trOfddlRDCDepartment.Attributes.Add("style", "display:none")
                trOfddlClassification.Attributes.Add("style", "display:none")
            End If

            trVRBOListingNumber.Attributes.Add("style", "display:none")
            trPropertyType.Attributes.Add("style", "display:none")
            trTaxAuthorityType.Attributes.Add("style", "display:none")
        End If

    End Sub

    Protected Sub imgViewHistory_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click
        ' Needs an id value in the current query string. Example: id=42 and an active property ID
        ' of 7 give "...rowid=7&prevpage=~/editaccount.aspx?id=42", so the audit page can return
        ' to the same account.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblRentalProperty&rowid=" + Me.hfActivePropertyID.Value + "&prevpage=~/editaccount.aspx?id=" + Request.QueryString.Get("id").ToString)

    End Sub

    ''' <summary>
    ''' Decides whether the per-page field defaults apply; they run only when
    ''' bRequiredFieldsApplyToAdmin ends up False. Example: an employee with
    ''' RequiredFieldsApplyToAdmin False gets True and skips them. An employee with the setting True
    ''' gets False and has them applied.
    ''' </summary>
    Private Sub setFieldDefaults()
        Dim bRequiredFieldsApplyToAdmin As Boolean = False

        If Not IsEmployee() OrElse Globals.Settings.RequiredFieldsApplyToAdmin Then
            bRequiredFieldsApplyToAdmin = False
        Else
            bRequiredFieldsApplyToAdmin = True

        End If

        ' For non-employees this replaces the result above. Owner or mgmt users with edit rights
        ' skip the defaults, and everyone else gets them.
        If Not IsEmployee() Then bRequiredFieldsApplyToAdmin = AllowMgmtOrOwnerPropertyEdits(IsEmployee())

        If Not bRequiredFieldsApplyToAdmin Then
            ' The find button is hidden only for non-employees. The accounts-managed row is hidden
            ' for every user the defaults apply to.
            If Not IsEmployee() Then btnFindProperty.Style.Add("display", "none")

            trIdAccountsManaged.Style.Add("display", "none")

            Dim c As Control = Nothing

            _FieldDefaults = New cFieldDefaults(dl.DB, Globals)
            ' Defaults are keyed by the host page's file name without extension. For example, a
            ' host at ~/editaccount.aspx loads the defaults for "editaccount".
            _FieldDefaults.LoadByPageName(System.IO.Path.GetFileNameWithoutExtension(Page.AppRelativeVirtualPath))

            ' Each default names a field, and controls are found by prefix convention. For
            ' FieldName "ParcelID" these are txtParcelID, trParcelID, txtParcelIDvalidator and
            ' lblParcelIDvalidator. A name with no matching control is skipped.
            For Each fd As cFieldDefault In _FieldDefaults
                ' change the "visible" to false for the text box and surrounding table row
                c = FindControl("txt" & fd.FieldName)
                If c IsNot Nothing Then
                    Dim textbox As WebControls.TextBox
                    textbox = TryCast(c, WebControls.TextBox)
                    textbox.Enabled = (Not fd.FieldReadOnly)
                    textbox.Visible = fd.FieldVisible
                    textbox = Nothing
                End If

                c = FindControl("tr" & fd.FieldName)
                If c IsNot Nothing Then
                    Dim tablerow As HtmlControls.HtmlControl
                    tablerow = TryCast(c, HtmlControls.HtmlControl)

                    ' Setting Visible False stops the row rendering at all, unlike the
                    ' display:none styles used elsewhere. The row shows only if the default is
                    ' visible and the field is not admin-only, or the user is an employee.
                    tablerow.Visible = (fd.FieldVisible) AndAlso (IsEmployee() OrElse (Not fd.AdminOnly))
                    tablerow = Nothing
                End If

                ' change "required field validators"
                c = FindControl("txt" & fd.FieldName & "validator")
                If c IsNot Nothing Then
                    Dim rfv As WebControls.RequiredFieldValidator
                    rfv = TryCast(c, WebControls.RequiredFieldValidator)
                    ' The validator and its marker label follow IsRequired together, so the
                    ' asterisk appears exactly when the check is active.
                    rfv.Enabled = fd.IsRequired
                    rfv = Nothing
                End If

                c = FindControl("lbl" & fd.FieldName & "validator")
                If c IsNot Nothing Then
                    Dim lbl As WebControls.Label
                    lbl = TryCast(c, WebControls.Label)
                    lbl.Visible = fd.IsRequired
                    lbl = Nothing
                End If

            Next
        End If


        Dim statusfieldDefault As FENRIZA.Excise.Remoting.cFieldDefault
        ' The status rule always comes from the global defaults for table tblRentalProperty on
        ' page "EditAccount", whatever page hosts this control.
        statusfieldDefault = Globals.FieldDefaults.GetByFieldNameTableNamepPageName("Status", "tblRentalProperty", "EditAccount")

        ' The list is editable for employees, or when a default exists and is either admin-only or
        ' not read-only. Example: a non-employee whose default has AdminOnly False and
        ' FieldReadOnly True gets a disabled list.
        If IsEmployee() OrElse (statusfieldDefault IsNot Nothing AndAlso (statusfieldDefault.AdminOnly OrElse (Not statusfieldDefault.FieldReadOnly))) Then
            ddlStatus.Enabled = True
        Else
            ddlStatus.Enabled = False
        End If

        If Not statusfieldDefault Is Nothing Then
            ' An admin-only status default hides the row and list from non-employees, even when
            ' the line above enabled the list.
            trStatus.Visible = IIf(statusfieldDefault.AdminOnly, IsEmployee(), True)
            ddlStatus.Visible = IIf(statusfieldDefault.AdminOnly, IsEmployee(), True)


        Else
            ' With no default, the row and list are always shown and editable only by employees.
            trStatus.Visible = True
            ddlStatus.Visible = True
            ddlStatus.Enabled = IsEmployee
        End If

        ' The update button follows the list's state at this point. LoadData may later set
        ' ddlStatus.Enabled back to True, but it does not touch this button.
        If ddlStatus.Enabled = False Then
            btnUpdateStatus.BackColor = Drawing.Color.LightGray
            btnUpdateStatus.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Shared, so it can be called without an instance. Employees always get True. Other users need
    ''' a non-blank UserType: "owner" needs the EditPropertiesAllowOwner right, "mgmt" needs
    ''' EditPropertiesAllowMgmt, and "admin" needs either one. excludeUserType can switch off the
    ''' owner or mgmt branch but not the admin branch. Example: a mgmt user who holds the right,
    ''' with excludeUserType "mgmt", gets False.
    ''' </summary>
    Public Shared Function AllowMgmtOrOwnerPropertyEdits(isemployee As Boolean, Optional excludeUserType As String = "") As Boolean
        Dim allowedit As Boolean = False

        If isemployee Then
            allowedit = True
        Else
            Dim accountuser As FENRIZA.Excise.Remoting.cUser = DataLayerHelper.GetUserById(ExciseWebGlobal.CurrentUser.UserID)

            If Not String.IsNullOrWhiteSpace(accountuser.UserType) Then
                If Not excludeUserType.ToLower = "owner" Then
                    If accountuser.UserType.ToLower = "owner" AndAlso ExciseWebGlobal.CurrentUser.Rights.CanView("EditPropertiesAllowOwner") Then
                        allowedit = True
                    End If
                End If

                If Not excludeUserType.ToLower = "mgmt" Then
                    If accountuser.UserType.ToLower = "mgmt" AndAlso ExciseWebGlobal.CurrentUser.Rights.CanView("EditPropertiesAllowMgmt") Then
                        allowedit = True
                    End If
                End If

                If accountuser.UserType.ToLower = "admin" Then
                    ' Or is not short-circuiting, so both rights are always queried.
                    If ExciseWebGlobal.CurrentUser.Rights.CanView("EditPropertiesAllowOwner") Or ExciseWebGlobal.CurrentUser.Rights.CanView("EditPropertiesAllowMgmt") Then
                        allowedit = True
                    End If
                End If
            End If
        End If

        Return allowedit
    End Function

    ''' <summary>
    ''' Makes two lookups: it loads the account by ID, then the user record named by that account's
    ''' UserID.
    ''' </summary>
    Public Shared Function GetAccountsUser(accountid As Integer) As FENRIZA.Excise.Remoting.cUser
        Dim accountuser As FENRIZA.Excise.Remoting.cUser
        Dim account As FENRIZA.Excise.Remoting.cAccount = DataLayerHelper.GetAccount(accountid)
        accountuser = DataLayerHelper.GetUserById(account.UserID)

        Return accountuser
    End Function
    Protected Sub LoadRentalPropertyPaoData(ByVal PAODataId As Integer)
        ' A new property is created on _Account, so the account must already be loaded, as
        ' LoadData does.
        Dim oPao As New cPAOData(DataLayer.DataBase, Globals)
        Dim oRentalProperty = _Account.RentalProperties.CreateNew
        oPao.Load(PAODataId)


        ' Only a found record (ID above zero) leads to a save. Status is "A" for employees and "N"
        ' for others. Type, authority and locator codes come from the dropdowns' current
        ' selections.
        If oPao.ID > 0 Then

            txtParcelID.Text = oPao.FolioNumber

            oRentalProperty.ParcelID = oPao.FolioNumber
            oRentalProperty.RentalPropertyAddress1 = oPao.PropertyAddress
            oRentalProperty.RentalPropertyCity = oPao.PropertyCity
            oRentalProperty.RentalPropertyZip = oPao.PropertyZip
            oRentalProperty.RentalPropertyState = oPao.PropertyState

            oRentalProperty.OwnerName = oPao.OwnerName
            oRentalProperty.OwnerAddress1 = oPao.OwnerAddress
            oRentalProperty.OwnerCity = oPao.OwnerCity
            oRentalProperty.OwnerState = oPao.OwnerState
            oRentalProperty.OwnerZip = oPao.OwnerZip
            oRentalProperty.Status = IIf(IsEmployee(), "A", "N")
            oRentalProperty.BusinessType = ddlPropertyType.SelectedValue
            oRentalProperty.TaxAuthorityCode = ddlTaxAuthorityType.SelectedValue
            oRentalProperty.PhysicalBusinessLocatorCode = ddlPhysicalBusinessLocator.SelectedValue

            oRentalProperty.NumberUnits = FENRIZALib.Conversion.CIntFromObj(txtNumberUnits.Text)

            oRentalProperty.AccountID = _Account.ID
            oRentalProperty.AdditionalNotes = AdditionalNotesRadEditor.Content
            Dim vrboListingNum As Integer
            ' The listing number is set only when the text parses as an Integer. For example,
            ' "12345" is stored, while "" or "12a" leaves the new object's default.
            If Integer.TryParse(txtVRBOListingNum.Text, vrboListingNum) Then
                oRentalProperty.VRBOListingNumber = vrboListingNum
            End If
            oRentalProperty.Save()
            ' Makes the saved property the active one. SetContactControls looks it up in
            ' _Account.RentalProperties by this ID, so the Save above must come first.
            RentalPropertyID = oRentalProperty.ID

            SetContactControls(RentalPropertyID, True, False)
            ' These lines replace the source object that SetContactControls took from the
            ' collection with this local instance.
            ContactProperty.SourceFENRIZAObject = oRentalProperty
            ContactOwner.SourceFENRIZAObject = oRentalProperty


        End If
    End Sub

    ''' <summary>
    ''' Reloads the account on every call instead of caching it across postbacks. bForceReload
    ''' repopulates the controls even on a postback. The appraiser link is only ever shown here,
    ''' when the URL setting is non-empty.
    ''' </summary>
    Public Sub LoadData(ByVal bForceReload As Boolean)
        pnlMain.Visible = True
        pnlNoProperties.Visible = False

        If Settings.PropertyAppraiserUrl.Length > 0 Then
            lnkPropertyAppraiserUrl.Visible = True
            lnkPropertyAppraiserUrl.NavigateUrl = Settings.PropertyAppraiserUrl.ToString()
        End If

        If RentalPropertyID = 0 Then
            pnlMain.Visible = False
            pnlNoProperties.Visible = True
        Else
            Dim countyDataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            _Account = countyDataLayer.CF.NewcAccount
            Try
                _Account.LoadFromRentalPropertyID(_RentalPropertyID)
            Catch ex As Exception
                ' Any failure to load the account is treated like having no property: the ID is
                ' reset and the empty panel is shown.
                _RentalPropertyID = 0
                pnlMain.Visible = False
                pnlNoProperties.Visible = True
                Exit Sub
            End Try
            ' Non-employees see correspondence only if OnlyCanAccess("ChangePropertyStatus") is
            ' true and the county setting allows it. Employees follow the setting alone.
            If (Not IsEmployee()) AndAlso (Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("ChangePropertyStatus")) Then
                htrCorrespondence.Visible = False
            Else
                htrCorrespondence.Visible = countyDataLayer.Settings.EnableCorrespondence
            End If

            If IsEmployee() Then
                ' An employee keeps an enabled status list only if setFieldDefaults enabled it and
                ' the account also allows editing.
                ddlStatus.Enabled = ddlStatus.Enabled AndAlso _Account.CanUserEdit
            End If

            ' For non-employees this runs last, so a True result here enables the status list
            ' whatever the checks above decided.
            If (Not IsEmployee()) AndAlso AllowMgmtOrOwnerPropertyEdits(IsEmployee()) Then
                ddlStatus.Enabled = True
            End If

            ' On ordinary postbacks the controls keep their posted values from view state, so user
            ' edits are not overwritten.
            If Not IsPostBack OrElse _ReloadData Or bForceReload Then
                PopulateDropdowns()
                PopulateScreenFromDatabase()

                Try
                    ' This local variable hides the RentalPropertyID member inside the Try block.
                    ' Any failure is ignored and leaves the parent's selection unchanged: no
                    ' parent list, c being Nothing, or a value that is not in the list.
                    Dim RentalPropertyID As Integer = FENRIZALib.Conversion.CIntFromObj(_RentalPropertyID)

                    Dim c = TryCast(Me.Parent.FindControl("ddlProperties"), WebControls.DropDownList)
                    c.SelectedValue = RentalPropertyID.ToString
                Catch ex As Exception

                End Try

                ' Clearing the flag stops the next postback from repopulating the controls again.
                _ReloadData = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Status, property type and owner business type come from the account's lookups, and the other
    ''' lists come from tables. The zone list is filled only for the county "volusia"
    ''' (case-insensitive) when BTOnlyNo_R_Returns is True. Otherwise it is hidden on the server.
    ''' </summary>
    Private Sub PopulateDropdowns()
        PopulateDropDown(ddlStatus, _Account.GlobalClass.Lookups.RentalPropertyStatus)
        PopulateDropDownDistrictCode()
        PopulateDropDown(ddlPropertyType, _Account.GlobalClass.Lookups.BusinessTypes)
        PopulateDropDown(dllOwnerBusinessType, _Account.GlobalClass.Lookups.OwnerBusinessType)
        PopulateDropDownTaxAuthority()
        PopulateDropDownPhysicalBusinessLocator()
        If dl.Settings.CountyName.ToLower = "volusia" And DataLayer.Settings.BTOnlyNo_R_Returns Then
            'this dropdown needs to be filled for volusia cause VALBEVO returns can filed to off line tax district offices (affiliate)
            PopulateDropDownZone()
        Else
            ddlZone.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Only authorities with a non-blank name are loaded, ordered by code and trimmed. A "Select"
    ''' row with value "" comes first, so no choice posts an empty code.
    ''' </summary>
    Private Sub PopulateDropDownTaxAuthority()
        Dim TaxAuthoritys As New cTaxAuthorities(DataLayer.DataBase, DataLayer.Globals)
        TaxAuthoritys.Load("SELECT * FROM [tblTaxAuthority] WITH(NOLOCK) where isnull(name,'') <> '' " +
                                " ORDER BY [TaxAuthorityCode]")

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("TaxAuthorityCode", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("DisplayOrder", GetType(Integer))

        Dim NewRow As DataRow = dt.NewRow()
        NewRow(0) = ""
        NewRow(1) = "Select"
        NewRow(2) = 0
        dt.Rows.Add(NewRow)

        Dim rowcount As Integer = 0

        For Each taxAuthority As cTaxAuthority In TaxAuthoritys
            rowcount += 1

            NewRow = dt.NewRow()
            NewRow(0) = taxAuthority.TaxAuthorityCode.Trim()
            NewRow(1) = taxAuthority.Name
            NewRow(2) = rowcount
            dt.Rows.Add(NewRow)
        Next

        Dim strPrimaryLabelName As String = ""

        For Each dr As DataRow In dt.Rows
            strPrimaryLabelName = dr("Name").ToString()
        Next

        ddlTaxAuthorityType.DataSource = dt
        ddlTaxAuthorityType.DataTextField = "Name"
        ddlTaxAuthorityType.DataValueField = "TaxAuthorityCode"
        ddlTaxAuthorityType.DataBind()

        ' Example: two authorities make three items, so for an employee with a visible, enabled
        ' list the label gets a required asterisk.
        If IsEmployee() Then
            If ddlTaxAuthorityType.Items.Count > 1 Then
                If ddlTaxAuthorityType.Visible = True AndAlso ddlTaxAuthorityType.Enabled = True Then

                    Me.lblTaxAuthority.Text = "Tax Authority:*"

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only active locators with a name are loaded, ordered by name, with codes used as stored. The
    ''' "Select" row and the employee asterisk rule work as they do for tax authorities.
    ''' </summary>
    Private Sub PopulateDropDownPhysicalBusinessLocator()
        Dim physicalBusinessLocators As New cPhysicalBusinessLocators(DataLayer.DataBase, DataLayer.Globals)
        physicalBusinessLocators.Load("SELECT * FROM [tblPhysicalBusinessLocator] WITH(NOLOCK) where [Acitve]=1 and isnull(name,'') <> '' " +
                "ORDER BY [name]")

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("DisplayOrder", GetType(Integer))

        Dim NewRow As DataRow = dt.NewRow()
        NewRow(0) = ""
        NewRow(1) = "Select"
        NewRow(2) = 0
        dt.Rows.Add(NewRow)

        Dim rowcount As Integer = 0

        For Each physicalBusinessLocator As cPhysicalBusinessLocator In physicalBusinessLocators
            rowcount += 1

            NewRow = dt.NewRow()
            NewRow(0) = physicalBusinessLocator.Code
            NewRow(1) = physicalBusinessLocator.Name
            NewRow(2) = rowcount
            dt.Rows.Add(NewRow)
        Next
        ddlPhysicalBusinessLocator.DataSource = dt
        ddlPhysicalBusinessLocator.DataTextField = "Name"
        ddlPhysicalBusinessLocator.DataValueField = "Code"
        ddlPhysicalBusinessLocator.DataBind()

        If IsEmployee() Then
            If ddlPhysicalBusinessLocator.Items.Count > 1 Then
                If ddlPhysicalBusinessLocator.Visible = True AndAlso ddlPhysicalBusinessLocator.Enabled = True Then
                    Me.lblPhysicLoc.Text = "Physical Business Loc:*"
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' Only active zones are loaded, ordered by name, behind a "Select" row whose value is "". The
    ''' table has no display-order column.
    ''' </summary>
    Private Sub PopulateDropDownZone()
        Dim zones As New cZones(DataLayer.DataBase, DataLayer.Globals)
        zones.Load("SELECT * FROM [tblZone] WITH(NOLOCK) where [Acitve]=1 " +
                "ORDER BY [name]")

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Name", GetType(String))


        Dim NewRow As DataRow = dt.NewRow()
        NewRow(0) = ""
        NewRow(1) = "Select"
        dt.Rows.Add(NewRow)

        Dim rowcount As Integer = 0

        For Each zone As cZone In zones
            rowcount += 1

            NewRow = dt.NewRow()
            NewRow(0) = zone.Code
            NewRow(1) = zone.Name
            dt.Rows.Add(NewRow)
        Next
        ddlZone.DataSource = dt
        ddlZone.DataTextField = "Name"
        ddlZone.DataValueField = "Code"
        ddlZone.DataBind()
    End Sub

    ''' <summary>
    ''' Every district is loaded, ordered by code, with no filter. The list is filled for everyone
    ''' but only employees can change it.
    ''' </summary>
    Private Sub PopulateDropDownDistrictCode()
        Dim districts As New cDistricts(DataLayer.DataBase, DataLayer.Globals)
        districts.Load("SELECT * FROM tblDistrict WITH(NOLOCK) ORDER BY [DistrictCode]")

        Dim dt As DataTable = New DataTable
        dt.Columns.Add("DistrictCode", GetType(String))
        dt.Columns.Add("Name", GetType(String))
        dt.Columns.Add("DisplayOrder", GetType(Integer))

        Dim NewRow As DataRow = dt.NewRow()
        NewRow(0) = ""
        NewRow(1) = "Select"
        NewRow(2) = 0
        dt.Rows.Add(NewRow)

        Dim rowcount As Integer = 0

        For Each district As cDistrict In districts
            rowcount += 1

            NewRow = dt.NewRow()
            NewRow(0) = district.DistrictCode
            NewRow(1) = district.Name
            NewRow(2) = rowcount
            dt.Rows.Add(NewRow)
        Next

        Dim strPrimaryLabelName As String = ""

        For Each dr As DataRow In dt.Rows
            strPrimaryLabelName = dr("Name").ToString()
        Next

        ddlDistrict.DataSource = dt
        ddlDistrict.DataTextField = "Name"
        ddlDistrict.DataValueField = "DistrictCode"
        ddlDistrict.DataBind()

        If Not IsEmployee() Then
            ddlDistrict.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Maps each contact control's address slots to property field names, "Rental..." for the
    ''' property and "Owner..." for the owner. The property state is limited to 2 characters, and
    ''' the owner state length comes from settings. When bSetData is True it also fills both
    ''' controls from _Account.
    ''' </summary>
    Private Sub SetContactControls(RentalPropertyID As Integer, bSetData As Boolean, bManagementCompanyViewingOwnAccount As Boolean)
        Dim oRentalProperty As cRentalProperty = _Account.RentalProperties.Item(RentalPropertyID)


        If (Me.IsEmployee()) Or (oRentalProperty.Status = "N") Then

        End If


        ContactProperty.SourceFENRIZAObject = oRentalProperty

        ContactProperty.AddressFieldMap.Address1 = "RentalPropertyAddress1"
        ContactProperty.AddressFieldMap.Address2 = "RentalPropertyAddress2"
        ContactProperty.AddressFieldMap.NbrOfUnits = "RentalNumberOfUnit"
        ContactProperty.AddressFieldMap.City = "RentalPropertyCity"
        ContactProperty.AddressFieldMap.Fax = "RentalPropertyFax"
        ContactProperty.AddressFieldMap.State = "RentalPropertyState"
        ContactProperty.StateMaxLength = 2
        ContactProperty.AddressFieldMap.Telephone1 = "RentalPropertyTelephone1"
        ContactProperty.AddressFieldMap.Telephone2 = "RentalPropertyTelephone2"
        ContactProperty.AddressFieldMap.Name = "RentalPropertyName"
        ContactProperty.AddressFieldMap.Contact = "RentalPropertyContact"
        ContactProperty.AddressFieldMap.Email = "RentalPropertyEmail"

        ContactProperty.AddressFieldMap.Zip = "RentalPropertyZip"

        ContactProperty.AddressFieldMap.BedCount = "RentalBedCount"
        ContactProperty.AddressFieldMap.SubCommunity = "RentalCommunitySub"
        If IsEmployee() Then
            ' The address-name legend is shown to employees only.
            ContactProperty.lblAddressNameLegend.Text = "* Address Name is optional but simplifies property navigation."
            ContactProperty.lblAddressNameLegend.Visible = True
        End If

        If bSetData Then
            ' The property control gets the inverse of bManagementCompanyViewingOwnAccount and the
            ' owner control gets it unchanged. For example, the call from
            ' LoadRentalPropertyPaoData passes True to the property control and False to the owner
            ' control.
            ContactProperty.PopulateFieldData(_Account, "ContactProperty", oRentalProperty, Not bManagementCompanyViewingOwnAccount)
        End If

        ContactOwner.SourceFENRIZAObject = oRentalProperty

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

        If bSetData Then
            ' Nothing is passed as the object here. The owner control's source object was already
            ' set on the control itself above.
            ContactOwner.PopulateFieldData(_Account, "ContactOwner", Nothing, bManagementCompanyViewingOwnAccount)
        End If

    End Sub

End Class
