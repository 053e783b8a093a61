' Binds the address part of a record to a mobile web form: PopulateFieldData copies fields from
' SourceFENRIZAObject into the text boxes and the community dropdown, and StoreFieldData writes
' the edited values back. AddressFieldMap names which field of the source object backs each
' control, so the same control can serve different record types. After populating, per-page field
' defaults loaded from the database set each control's enabled state, visibility and required
' validation, using GetControlNameFromFieldName to turn field names into control IDs.
' SourceFENRIZAObject and the map must be set before either populate or store runs.
Option Compare Text

Imports System.Data
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Imports FENRIZA.CsvInfo
Imports FENRIZA.SharedRemoting
Imports EO = ExciseDataLayer.Objects
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting.EnumUtils
Imports FENRIZALib

Public Class Controls_AddressControlMobile
    Inherits ExciseWebControl


#Region "Constructors and Definitions"

    Public Sub New()
        MyBase.New()
        ' The data layer is kept so setFieldDefaults can open the field defaults against its
        ' database.
        dl = Me.DataLayer
    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Passes straight through to the State text box, so a caller can limit state entry, for
    ''' example to 2 characters.
    ''' </summary>
    Public Property StateMaxLength() As Integer
        Get
            Return txtState.MaxLength
        End Get
        Set(ByVal value As Integer)
            txtState.MaxLength = value
        End Set
    End Property

    Private _AddressFieldMap As New AddressFieldNames
    Private _FieldDefaults As cFieldDefaults = Nothing
    Private dl As FENRIZA.Excise.Remoting.ExciseDataLayer

    ''' <summary>
    ''' Each property holds the name of a field on the source object; leaving one as Nothing unbinds
    ''' that control in StoreFieldData and in most of PopulateFieldData.
    ''' </summary>
    Public Class AddressFieldNames
        Public Property Address1 As String
        Public Property Address2 As String

        Public Property Country As String
        Public Property Name As String
        Public Property Contact As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Telephone1 As String
        Public Property Telephone2 As String
        Public Property Fax As String
        Public Property Email As String
        Public Property NbrOfUnits As String
        Public Property BedCount As String
        Public Property SubCommunity As String
    End Class

    Public Property AddressFieldMap() As AddressFieldNames
        Get
            Return _AddressFieldMap
        End Get
        Set(Value As AddressFieldNames)
            _AddressFieldMap = Value
        End Set

    End Property

    ''' <summary>
    ''' Address1, Address2, NbrOfUnits, BedCount and SubCommunity are read with no Nothing check, so
    ''' the map must name them, while the other fields are copied only when mapped. Account is
    ''' optional and only supplies the community list.
    ''' </summary>
    Public Sub PopulateFieldData(ByVal Account As cAccount, ByVal parent As String)

        If _SourceFENRIZAObject Is Nothing Then
            My.Application.Log.WriteEntry("Address control passed a null class")
            Return
        End If

        txtAddress1.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address1).ToString
        txtAddress2.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address2).ToString

        txtNbrOfUnits.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.NbrOfUnits).ToString
        txtBedCount.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.BedCount).ToString
        ' An empty or whitespace bed count shows as "0", which matches what StoreFieldData writes
        ' for any text that is not a number.
        If String.IsNullOrWhiteSpace(Me.txtBedCount.Text) Then 'force bed count text box to have a value
            Me.txtBedCount.Text = "0"
        End If
        If Not IsNothing(Account) Then
            ' Without an Account the dropdown is not filled here, so the selection below finds
            ' nothing unless items are already present.
            FENRIZA.Shared.Web.WebUtils.PopulateDropDown(Me.ddlSubCommunity, Account.GlobalClass.Communities.GetSortedDataTable, "CommunityCode", "Description")
        End If


        Dim subCommunity As Object = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.SubCommunity)
        If Not IsNothing(subCommunity) Then
            Dim valueToSelect As String = subCommunity.ToString
            ' Matching is by the item's display text, not its value, because StoreFieldData saves
            ' SelectedItem.Text. An unmatched value leaves the current selection unchanged.
            If Not IsNothing(Me.ddlSubCommunity.Items.FindByText(valueToSelect)) Then
                Me.ddlSubCommunity.ClearSelection()
                Me.ddlSubCommunity.Items.FindByText(valueToSelect).Selected = True
            End If
        End If

        ' The ToLower call and Option Compare Text both make this match any casing, such as
        ' "ContactOwner". A contact owner hides units, beds and sub-community; otherwise only the
        ' ShowSubCommunities setting can hide the sub-community row.
        If parent.ToLower = "contactowner" Then
            Me.lblNbrOfUnits.Visible = False
            Me.txtNbrOfUnits.Visible = False
            Me.lblBedCount.Visible = False
            Me.txtBedCount.Visible = False
            Me.lblSubCoummunity.Visible = False
            Me.ddlSubCommunity.Visible = False
        ElseIf Settings.ShowSubCommunities = False Then
            Me.lblSubCoummunity.Visible = False
            Me.ddlSubCommunity.Visible = False
        End If

        'show map only if there is an address
        If _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address1).ToString.Length > 0 Then
            ShowMap.Visible = True
            ' The query is "address1,city,state zip" URL-encoded, with the zip cut to 5
            ' characters: "12345-6789" becomes "12345", and a shorter zip is kept whole.
            lnkShowMap.NavigateUrl = "http://www.google.com/maps?f=q&hl=en&q=" + System.Web.HttpUtility.UrlEncode(_SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address1).ToString + "," + _SourceFENRIZAObject.FieldByName(_AddressFieldMap.City).ToString + "," + _SourceFENRIZAObject.FieldByName(_AddressFieldMap.State).ToString + " " + Left(_SourceFENRIZAObject.FieldByName(_AddressFieldMap.Zip).ToString, 5)) + "&ie=UTF8&z=15&om=1&iwloc=A"
        End If

        If _AddressFieldMap.Name IsNot Nothing Then txtAddressName.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Name).ToString
        If _AddressFieldMap.Contact IsNot Nothing Then txtAttention.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Contact).ToString
        If _AddressFieldMap.City IsNot Nothing Then txtCity.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.City).ToString
        If _AddressFieldMap.State IsNot Nothing Then txtState.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.State).ToString
        If _AddressFieldMap.Zip IsNot Nothing Then txtZip.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Zip).ToString
        If _AddressFieldMap.Telephone1 IsNot Nothing Then txtTelephone1.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Telephone1).ToString
        If _AddressFieldMap.Telephone2 IsNot Nothing Then txtTelephone2.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Telephone2).ToString
        If _AddressFieldMap.Country IsNot Nothing Then
            txtCountry.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Country).ToString
            trCountry.Visible = True
        Else
            trCountry.Visible = False
        End If
        If _AddressFieldMap.Fax IsNot Nothing Then txtFax.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Fax).ToString
        If _AddressFieldMap.Email IsNot Nothing Then txtEmail.Text = _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Email).ToString

        ' Runs last so the page's field defaults override the visibility set above, including the
        ' country row.
        setFieldDefaults()

    End Sub

    ''' <summary>
    ''' The default indexer lets a caller write control("lblCity") to reach a label anywhere in this
    ''' control's tree; the name is lowercased before the search.
    ''' </summary>
    Default Public ReadOnly Property AddressLabel(ByVal sLabelName As String) As Label
        Get
            Return WebUtils.RecursiveFindControl(sLabelName.ToLower, Controls)
        End Get
    End Property

    ''' <summary>
    ''' Reverse of PopulateFieldData: every mapped field gets the trimmed control text, and both
    ''' phones and the fax pass through CleanPhoneNumber. SourceFENRIZAObject must be set, because
    ''' it is not checked here.
    ''' </summary>
    Public Sub StoreFieldData()
        If _AddressFieldMap.Name IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Name) = StringFromObject(txtAddressName.Text.Trim)
        If _AddressFieldMap.Contact IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Contact) = StringFromObject(txtAttention.Text.Trim)
        If _AddressFieldMap.Telephone1 IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Telephone1) = StringUtils.CleanPhoneNumber(StringFromObject(txtTelephone1.Text.Trim))
        If _AddressFieldMap.Telephone2 IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Telephone2) = StringUtils.CleanPhoneNumber(StringFromObject(txtTelephone2.Text.Trim))
        If _AddressFieldMap.Address1 IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address1) = StringFromObject(txtAddress1.Text.Trim)
        If _AddressFieldMap.Address2 IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Address2) = StringFromObject(txtAddress2.Text.Trim)
        If _AddressFieldMap.NbrOfUnits IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.NbrOfUnits) = StringFromObject(txtNbrOfUnits.Text.Trim)
        If _AddressFieldMap.City IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.City) = StringFromObject(txtCity.Text.Trim)
        If _AddressFieldMap.State IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.State) = StringFromObject(txtState.Text.Trim)
        If _AddressFieldMap.Zip IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Zip) = StringFromObject(txtZip.Text.Trim)

        If _AddressFieldMap.Fax IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Fax) = StringUtils.CleanPhoneNumber(StringFromObject(txtFax.Text.Trim))
        If _AddressFieldMap.Country IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Country) = StringFromObject(txtCountry.Text.Trim)
        If _AddressFieldMap.Email IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.Email) = StringFromObject(txtEmail.Text.Trim)
        If _AddressFieldMap.BedCount IsNot Nothing Then
            Dim iBedCount As Integer = 0
            ' A failed parse leaves iBedCount at 0, so "abc" is stored as "0" and " 4 " as "4".
            Integer.TryParse(txtBedCount.Text.Trim, iBedCount)
            _SourceFENRIZAObject.FieldByName(_AddressFieldMap.BedCount) = iBedCount.ToString
        End If
        ' Needs a selected item in the dropdown, which holds items only once PopulateFieldData has
        ' filled it from an Account.
        If _AddressFieldMap.SubCommunity IsNot Nothing Then _SourceFENRIZAObject.FieldByName(_AddressFieldMap.SubCommunity) = Me.ddlSubCommunity.SelectedItem.Text.Trim

    End Sub

    Private _SourceFENRIZAObject As FENRIZA.SharedRemoting.FENRIZABaseClassItem
    Public Property SourceFENRIZAObject() As FENRIZA.SharedRemoting.FENRIZABaseClassItem
        Get
            Return _SourceFENRIZAObject
        End Get
        Set(ByVal Value As SharedRemoting.FENRIZABaseClassItem)
            _SourceFENRIZAObject = Value
        End Set
    End Property

#End Region

#Region "Page Level Functions"

    ''' <summary>
    ''' Page_Load never supplies an Account, so the community list and the contact owner hiding
    ''' depend on an explicit PopulateFieldData call from the host page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on the first load only, so posted values are kept. The empty parent means the contactowner hiding
        ' never applies here.
        If Not Page.IsPostBack AndAlso _SourceFENRIZAObject IsNot Nothing Then PopulateFieldData(Nothing, String.Empty)
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Returns the control-ID suffix that setFieldDefaults prefixes with "txt", "lbl" or "tr".
    ''' Contact maps to "Attention" and Name to "AddressName" to match those control IDs. BedCount
    ''' and SubCommunity are not listed, so defaults never reach those controls.
    ''' </summary>
    Public Function GetControlNameFromFieldName(ByVal psSourceFieldName As String) As String
        Dim sControlName As String = ""

        psSourceFieldName = psSourceFieldName.ToLower
        Select Case psSourceFieldName
            ' Unmapped entries become "", so an empty field name matches the first unmapped case.
            ' When two entries share a name, the first case listed wins.
            Case StringUtils.GetString(Me._AddressFieldMap.Address1, "").ToLower : sControlName = "Address1"
            Case StringUtils.GetString(Me._AddressFieldMap.Address2, "").ToLower : sControlName = "Address2"
            Case StringUtils.GetString(Me._AddressFieldMap.NbrOfUnits, "").ToLower : sControlName = "NbrOfUnits"
            Case StringUtils.GetString(Me._AddressFieldMap.City, "").ToLower : sControlName = "City"
            Case StringUtils.GetString(Me._AddressFieldMap.Contact, "").ToLower : sControlName = "Attention"
            Case StringUtils.GetString(Me._AddressFieldMap.Country, "").ToLower : sControlName = "Country"
            Case StringUtils.GetString(Me._AddressFieldMap.Email, "").ToLower : sControlName = "Email"
            Case StringUtils.GetString(Me._AddressFieldMap.Fax, "").ToLower : sControlName = "Fax"

            Case StringUtils.GetString(Me._AddressFieldMap.Name, "").ToLower : sControlName = "AddressName"
            Case StringUtils.GetString(Me._AddressFieldMap.State, "").ToLower : sControlName = "State"
            Case StringUtils.GetString(Me._AddressFieldMap.Telephone1, "").ToLower : sControlName = "Telephone1"
            Case StringUtils.GetString(Me._AddressFieldMap.Telephone2, "").ToLower : sControlName = "Telephone2"
            Case StringUtils.GetString(Me._AddressFieldMap.Zip, "").ToLower : sControlName = "Zip"

            Case Else : sControlName = ""
        End Select

        Return sControlName
    End Function

#End Region


#Region "Private Methods"

    Private Sub setFieldDefaults()
        Dim c As Control = Nothing

        ' A fresh set of defaults is loaded on every call, which happens once per
        ' PopulateFieldData.
        _FieldDefaults = New cFieldDefaults(Me.dl.DB, Me.Globals)
        ' The page key is the page file name without folder or extension, so
        ' "~/Accounts/Edit.aspx" loads the defaults for "Edit".
        _FieldDefaults.LoadByPageName(System.IO.Path.GetFileNameWithoutExtension(Page.AppRelativeVirtualPath))

        For Each fd As cFieldDefault In _FieldDefaults
            ' Defaults for other tables on the same page are skipped. Option Compare Text makes
            ' this table name comparison ignore case.
            If fd.TableName = _SourceFENRIZAObject.GetTableName Then
                Dim ControlName As String = GetControlNameFromFieldName(fd.FieldName)
                If ControlName <> "" Then
                    ' The text box is searched recursively here, while the later lookups use
                    ' FindControl, which searches only this control's naming container. Each
                    ' control found by one of these IDs must be of the type it is cast to, or the
                    ' With block fails on a null reference.
                    c = WebUtils.RecursiveFindControl("txt" + ControlName, Me.Controls)
                    If c IsNot Nothing Then
                        With TryCast(c, WebControls.TextBox)
                            .Enabled = Not fd.FieldReadOnly
                            .Visible = fd.FieldVisible
                        End With
                    End If
                    ' The required marker label is set before the employee check below, so
                    ' employees still see which fields are required even when their validators
                    ' stay disabled.
                    c = FindControl("lbl" + ControlName + "validator")
                    If c IsNot Nothing Then
                        With TryCast(c, WebControls.Label)
                            .Visible = fd.IsRequired
                        End With
                    End If
                    c = FindControl("tr" + ControlName)
                    If c IsNot Nothing Then
                        With TryCast(c, HtmlControls.HtmlControl)
                            .Visible = fd.FieldVisible
                        End With
                    End If

                    ' For employees, when RequiredFieldsApplyToAdmin is off, the loop skips the
                    ' validator step below, and the text box state is applied only by the
                    ' recursive search above.
                    If Me.IsEmployee AndAlso Globals.Settings.RequiredFieldsApplyToAdmin = False Then
                        Continue For
                    End If
                    c = FindControl("txt" + ControlName)
                    If c IsNot Nothing Then
                        With TryCast(c, WebControls.TextBox)
                            .Enabled = Not fd.FieldReadOnly
                            .Visible = fd.FieldVisible
                        End With
                    End If
                    ' Validator IDs follow the pattern "txt" + name + "validator", for example
                    ' "txtCityvalidator", and the validator is enabled only for fields marked
                    ' required.
                    c = FindControl("txt" + ControlName + "validator")
                    If c IsNot Nothing Then
                        With TryCast(c, WebControls.RequiredFieldValidator)
                            .Enabled = fd.IsRequired
                        End With
                    End If
                End If
            End If
        Next


    End Sub

#End Region

End Class
