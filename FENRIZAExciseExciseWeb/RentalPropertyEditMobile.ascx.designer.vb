Option Strict On
Option Explicit On


Partial Public Class RentalPropertyEditMobile

    '''<summary>
    '''pnlMain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlMain As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblRPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRPI As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPropertyCreateDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPropertyCreateDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''imgViewHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgViewHistory As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''trStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trStatus As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlStatus As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''trParcelID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trParcelID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblParcelIDValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblParcelIDValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtParcelID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtParcelID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtParcelIDValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtParcelIDValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''btnFindProperty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFindProperty As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''IdAlsoAssignedTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IdAlsoAssignedTo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''LabelWarning control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelWarning As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''AlsoAssignedTo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AlsoAssignedTo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''LabelStar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelStar As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkPropertyAppraiserUrl control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkPropertyAppraiserUrl As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''trBusinessCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trBusinessCode As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblBusinessCodeValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBusinessCodeValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtBusinessCode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBusinessCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtBusinessCodeValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBusinessCodeValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trVRBOListingNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trVRBOListingNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtVRBOListingNum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVRBOListingNum As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trPropertyReference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPropertyReference As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPropertyReferenceValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPropertyReferenceValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPropertyReference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPropertyReference As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPropertyReferenceValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPropertyReferenceValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trPropertyType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPropertyType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ddlPropertyType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlPropertyType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''trNumberUnits control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trNumberUnits As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblNumberUnitsValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNumberUnitsValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtNumberUnits control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumberUnits As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtNumberUnitsValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtNumberUnitsValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trDistrict control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trDistrict As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblDistrict control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDistrict As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlDistrict control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlDistrict As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''AdditionalPropertyNotesDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AdditionalPropertyNotesDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''AdditionalNotesRadEditor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AdditionalNotesRadEditor As Global.Telerik.Web.UI.RadEditor

    '''<summary>
    '''ContactProperty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContactProperty As Global.FENRIZA.Excise.ExciseWeb.Controls_AddressControlMobile

    '''<summary>
    '''ContactOwner control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContactOwner As Global.FENRIZA.Excise.ExciseWeb.Controls_AddressControlMobile

    '''<summary>
    '''trOwnerBusinessType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trOwnerBusinessType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''dllOwnerBusinessType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dllOwnerBusinessType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''trTID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trTID As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTIDValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTIDValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtTID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtTIDValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTIDValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trSalesTaxNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSalesTaxNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblSalesTaxNumberValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSalesTaxNumberValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtSalesTaxNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSalesTaxNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSalesTaxNumberValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSalesTaxNumberValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trPurchaseDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPurchaseDate As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPurchaseDateValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPurchaseDateValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdpPurchaseDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdpPurchaseDate As Global.System.Web.UI.HtmlControls.HtmlInputText

    '''<summary>
    '''rdpPurchaseDateValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdpPurchaseDateValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''htrCorrespondence control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents htrCorrespondence As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chkEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkEmail As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkPrint control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkPrint As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''htrAdminComments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents htrAdminComments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''SimpleNoteEditor1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SimpleNoteEditor1 As Global.FENRIZA.Excise.ExciseWeb.SimpleNoteEditor

    '''<summary>
    '''pnlNoProperties control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNoProperties As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hfActivePropertyID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfActivePropertyID As Global.System.Web.UI.WebControls.HiddenField
End Class
