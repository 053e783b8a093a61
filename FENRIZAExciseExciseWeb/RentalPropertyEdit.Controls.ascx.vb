Imports ExciseCS
Imports FENRIZA.Excise.Remoting.Extensions
Imports FENRIZAWebControls
Imports Telerik.Web.UI
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting

Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' ASP.NET links each control in the markup to the field whose name matches its ID. Renaming a
    ''' field without renaming its ID leaves the field Nothing at run time. WithEvents is what
    ''' allows Handles clauses to attach to these fields.
    ''' </summary>
    Protected WithEvents pnlMain As HtmlTable
    ''' <summary>
    ''' Rows declared as HtmlTableRow can be hidden from server code by adding a display style, as
    ''' ManageLicenseFields does for the license rows. The row is then still rendered and its inputs
    ''' still post back. Setting Visible to False would instead leave the row out of the output
    ''' entirely.
    ''' </summary>
    Protected WithEvents lblRPI As Label
    Protected WithEvents lblPropertyCreateDate As Label
    Protected WithEvents imgViewHistory As ImageButton
    Protected WithEvents trAccountId As HtmlTableRow
    Protected WithEvents trRentalPropertyId As HtmlTableRow
    Protected WithEvents trIdAccountsManaged As HtmlTableRow
    Protected WithEvents idLblAccountsManaged As Label
    Protected WithEvents trStatus As HtmlTableRow
    Protected WithEvents lblStatus As Label
    ''' <summary>
    ''' When the list has no items, SelectedValue returns an empty string. Once it has items, a
    ''' DropDownList renders with exactly one item selected, which is the first item if none was
    ''' chosen.
    ''' </summary>
    Protected WithEvents ddlStatus As DropDownList
    ''' <summary>
    ''' A Button causes validation by default, so validators in its validation group run before its
    ''' Click handler does.
    ''' </summary>
    Protected WithEvents btnUpdateStatus As Button
    Protected WithEvents lblStatusNotifier As Label
    Protected WithEvents trParcelID As HtmlTableRow
    Protected WithEvents lblParcelId As Label
    ''' <summary>
    ''' Its Click is handled by btnFindProperty_Click, which raises SaveCurrentAccountInfo and then
    ''' redirects to the parcel lookup page. Any edits on the form survive only if a handler of that
    ''' event saves them.
    ''' </summary>
    Protected WithEvents btnFindProperty As Button
    Protected WithEvents idPaoDataLastReceived As Label
    Protected WithEvents lblLicenseNumber As Label
    Protected WithEvents trLicenseNumberState As HtmlTableRow
    Protected WithEvents lblLicenseNumberState As Label
    Protected WithEvents trFictitiousNumber As HtmlTableRow
    Protected WithEvents lblFictitiousNumber As Label
    Protected WithEvents trWebAddress As HtmlTableRow
    Protected WithEvents lblWebAddress As Label
    Protected WithEvents txtWebAddress As TextBox
    ''' <summary>
    ''' This is a Label, not a validator control, so it plays no part in Page.Validate or
    ''' Page.IsValid.
    ''' </summary>
    Protected WithEvents ddlRDCDepartmentRequiredFieldValidator As Label
    Protected WithEvents ddlRDCClassificationRequiredFieldValidator As Label
    Protected WithEvents trFirstRentalDateActivity As HtmlTableRow
    Protected WithEvents idLblOfFirstRentalDateActivity As Label
    Protected WithEvents lblLicenseBeginDatevalidator As Label
    Protected WithEvents lblLicenseExpiresDatevalidator As Label
    Protected WithEvents trPropertyExpireDate As HtmlTableRow
    Protected WithEvents lblPropertyExpireDate As Label
    ''' <summary>
    ''' RadDatePicker.SelectedDate is a nullable date and is Nothing when the picker is left empty.
    ''' Check HasValue before reading Value, as ValidateCustom does for rdpPurchaseDate.
    ''' </summary>
    Protected WithEvents rdpPropertyExpireDate As RadDatePicker
    Protected WithEvents IdAlsoAssignedTo As HtmlTableRow
    Protected WithEvents LabelWarning As Label
    Protected WithEvents AlsoAssignedTo As TextBox
    Protected WithEvents LabelStar As Label
    Protected WithEvents lnkPropertyAppraiserUrl As HyperLink
    Protected WithEvents trBusinessCode As HtmlTableRow
    Protected WithEvents lblTPP As Label
    Protected WithEvents lblBusinessCodeValidator As Label
    Protected WithEvents txtBusinessCode As TextBox
    ''' <summary>
    ''' A RequiredFieldValidator does take part in page validation. Page.IsValid is False while the
    ''' control it checks is empty.
    ''' </summary>
    Protected WithEvents txtBusinessCodeValidator As RequiredFieldValidator
    Protected WithEvents trVRBOListingNumber As HtmlTableRow
    Protected WithEvents lblVRBO As Label
    Protected WithEvents txtVRBOListingNum As TextBox
    Protected WithEvents trBTR As HtmlTableRow
    Protected WithEvents lblBTR As Label
    Protected WithEvents txtBTR As TextBox
    Protected WithEvents trPropertyReference As HtmlTableRow
    Protected WithEvents lblReference As Label
    Protected WithEvents lblPropertyReferenceValidator As Label
    Protected WithEvents txtPropertyReference As TextBox
    Protected WithEvents txtPropertyReferenceValidator As RequiredFieldValidator
    Protected WithEvents trPropertyType As HtmlTableRow
    Protected WithEvents ddlPropertyType As DropDownList
    Protected WithEvents trNumberUnits As HtmlTableRow
    Protected WithEvents lblNumberOfUnits As Label
    Protected WithEvents lblNumberUnitsValidator As Label
    Protected WithEvents txtNumberUnits As TextBox
    ''' <summary>
    ''' A HiddenField's Value comes back from the posted form, so on postback it holds whatever
    ''' client script last put there, not necessarily what the server wrote.
    ''' </summary>
    Protected WithEvents HiddenField1 As HiddenField
    Protected WithEvents HiddenField2 As HiddenField
    Protected WithEvents trDistrict As HtmlTableRow
    Protected WithEvents lblDistrict As Label
    Protected WithEvents ddlDistrict As DropDownList
    Protected WithEvents trTaxAuthorityType As HtmlTableRow
    Protected WithEvents lblTaxAuthority As Label
    Protected WithEvents ddlTaxAuthorityType As DropDownList
    Protected WithEvents trPhysicalBusinessLocator As HtmlTableRow
    Protected WithEvents lblPhysicLoc As Label
    Protected WithEvents ddlPhysicalBusinessLocator As DropDownList
    Protected WithEvents tr1 As HtmlTableRow
    Protected WithEvents lblZone As Label
    Protected WithEvents ddlZone As DropDownList
    Protected WithEvents AdditionalPropertyNotesDiv As HtmlGenericControl
    Protected WithEvents lblAdditionalPropertyNotes As Label
    ''' <summary>
    ''' RadEditor keeps its text in the Content property as HTML markup, not as plain text.
    ''' </summary>
    Protected WithEvents AdditionalNotesRadEditor As RadEditor
    Protected WithEvents idRPPN1 As HtmlGenericControl
    Protected WithEvents idRPPNT1 As TextBox
    Protected WithEvents idRPPN2 As HtmlGenericControl
    Protected WithEvents idRPPNT2 As TextBox
    Protected WithEvents idRPPN3 As HtmlGenericControl
    Protected WithEvents idRPPNT3 As TextBox
    ''' <summary>
    ''' ContactProperty and ContactOwner are two separate instances of the same user control, each
    ''' with its own state. The ID in the markup decides which field each instance is bound to.
    ''' </summary>
    Protected WithEvents ContactProperty As Controls_AddressControl
    Protected WithEvents ContactOwner As Controls_AddressControl
    Protected WithEvents trOwnerBusinessType As HtmlTableRow
    Protected WithEvents dllOwnerBusinessType As DropDownList
    Protected WithEvents trTIDLabel As HtmlTableRow
    Protected WithEvents lblTIDValidator As Label
    Protected WithEvents trpropertyEditInput As HtmlTableCell
    Protected WithEvents txtTID As TextBox
    Protected WithEvents trSalesTaxNumber As HtmlTableRow
    Protected WithEvents lblSalesTaxNumberValidator As Label
    Protected WithEvents txtSalesTaxNumber As TextBox
    Protected WithEvents trPurchaseDate As HtmlTableRow
    Protected WithEvents lblPurchaseDateValidator As Label
    Protected WithEvents htrCorrespondence As HtmlTableRow
    ''' <summary>
    ''' The two check boxes are independent, so any combination may be checked. An unchecked box
    ''' posts nothing and reads back with Checked set to False.
    ''' </summary>
    Protected WithEvents chkEmail As CheckBox
    Protected WithEvents chkPrint As CheckBox
    Protected WithEvents htrAdminComments As HtmlTableRow
    Protected WithEvents SimpleNoteEditor1 As SimpleNoteEditor
    ''' <summary>
    ''' An HtmlGenericControl has no Text property. Its content is set through InnerText or
    ''' InnerHtml.
    ''' </summary>
    Protected WithEvents Label1 As HtmlGenericControl
    Protected WithEvents txtDBRALicense As TextBox
    Protected WithEvents Label2 As HtmlGenericControl
    Protected WithEvents txtDriverLicenseNumber As TextBox
    Protected WithEvents Label3 As HtmlGenericControl
    Protected WithEvents txtStateDorSalesTaxNumber As TextBox
    Protected WithEvents Label4 As HtmlGenericControl
    Protected WithEvents txtStateIssued As TextBox
    Protected WithEvents Label5 As HtmlGenericControl
    Protected WithEvents txtCityRentalRegistrationNumber As TextBox
    Protected WithEvents Label6 As HtmlGenericControl
    Protected WithEvents txtCityOf As TextBox
    ''' <summary>
    ''' A Panel renders as a div. Setting its Visible property to False leaves the panel and all of
    ''' its children out of the output.
    ''' </summary>
    Protected WithEvents pnlNoProperties As Panel

    ''' <summary>
    ''' Defaults to False on every request unless the host sets it.
    ''' </summary>
    Public _ReloadData As Boolean

    ''' <summary>
    ''' This field is Nothing until it is assigned. ValidateCustom reads field defaults through
    ''' EPage.FieldDefaults rather than through this field.
    ''' </summary>
    Private _FieldDefaults As cFieldDefaults
    ''' <summary>
    ''' Kept in the current request's items, like the page's hdnIsLOBAdded field, so one user's
    ''' value never reaches another request.
    ''' </summary>
    Shared Property _hdnIsLOBAdded As String
        Get
            ' HttpContext.Items is created fresh for each request, so this returns Nothing until
            ' the setter has run in the same request. CStr passes Nothing through. Outside a
            ' request HttpContext.Current is Nothing, and reading this property there throws.
            Return CStr(HttpContext.Current.Items("hdnIsLOBAdded"))
        End Get
        Set(value As String)
            ' Assigning Nothing keeps the key with a null value, which the getter reads back
            ' exactly like an absent key.
            HttpContext.Current.Items("hdnIsLOBAdded") = value
        End Set
    End Property
#End Region

End Class
