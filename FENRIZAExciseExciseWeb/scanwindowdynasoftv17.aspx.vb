' Backs a newer scanning window built from plain HTML input controls. On the first load, it
' selects black-and-white, clears gray and colour, and turns off the scanner's own interface. On
' every load, it reads "type" and "id" from the query string, then sets the page title and a
' document description by type. Unlike the older page, it also accepts "tbluser". UserKey combines
' a secure user and IP query string with the type, the id and that description.
Option Compare Text
Imports System.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Public Class ScanWindowDynasoftV17
    Inherits System.Web.UI.Page

    Protected WithEvents TextBoxdescription As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents txtDescription2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents BW As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    Protected WithEvents Gray As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    Protected WithEvents RGB As Global.System.Web.UI.HtmlControls.HtmlInputRadioButton

    Protected WithEvents ADF As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents ShowUI As Global.System.Web.UI.HtmlControls.HtmlInputCheckBox

    Protected WithEvents Resolution As Global.System.Web.UI.HtmlControls.HtmlSelect


    Private _ScanType As String = ""
    ''' <summary>
    ''' This is a public auto-property despite its field-style name; it defaults to 0 when no id is
    ''' given.
    ''' </summary>
    Public Property _ScanID As Integer = 0
    Protected _RefreshLink As String
    Protected _RefreshTarget As String

    ''' <summary>
    ''' Filled by the Select Case in Page_Load and read by UserKey; it stays empty for an
    ''' unrecognised type.
    ''' </summary>
    Private _documentDescription As String = String.Empty

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then

            BW.Checked = True
            Gray.Checked = False
            RGB.Checked = False
            ShowUI.Checked = False
        End If
            ' One Try covers both reads, so if reading the type throws, the id is not parsed and
            ' stays 0. The error is discarded silently.
            Try
                _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
                _ScanID = CIntFromObj(Request.QueryString("id"))
            Catch ex As Exception
            End Try
            Dim pageTitle As String = String.Empty

            ' Trimmed and lowercased before matching, so "TBLUSER" selects the user-document case.
            Select Case _ScanType.Trim.ToLower
                Case "account", "tblaccount"
                    pageTitle = "Scan a new Account Registration Form"
                    _documentDescription = "Registration Form"
                Case "payment", "tblpayment"
                    pageTitle = "Scan a new Payment Image"
                    _documentDescription = "Check"
                Case "return", "tblreturn"
                    pageTitle = "Scan a new Return Image"
                    _documentDescription = "Return Coupon"
                Case "returnpayment"
                    pageTitle = "Scan a return and a payment (Return first)"
                    _documentDescription = "Miscellaneous"
                Case "tbluser"
                    pageTitle = "Scan a User Document"
                    _documentDescription = "User Profile"

            End Select

            Page.Title = pageTitle

            ' Only txtDescription2 receives the description; InnerText HTML-encodes it.
            ' TextBoxdescription is left untouched.
            txtDescription2.InnerText = _documentDescription

        'kill the problem with the black and white being unchecked on postback.
        If IsPostBack Then
            BW.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Like the older page, every read re-reads type, refresh and target from the query string. The
    ''' refresh and target fields are not used anywhere in this class.
    ''' </summary>
    Protected ReadOnly Property UserKey() As String
        Get
            Dim Layer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

            _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
            _RefreshLink = StringUtils.GetString(Request.QueryString("refresh"), "")
            _RefreshTarget = StringUtils.GetString(Request.QueryString("target"), "")

            Dim sParam As New FENRIZA.Shared.SecureQueryString
            Dim URL As String

            sParam.Add("UserID", Layer.CurrentUser.UserID)
            sParam.Add("SourceIP", Request.UserHostAddress)

            ' Page_Load sets id and description on every load, while the type is re-read from the
            ' query string here.
            URL = sParam.ToString & "&type=" & HttpUtility.UrlEncode(_ScanType) & "&id=" & _ScanID.ToString & "&Description=" & HttpUtility.UrlEncode(_documentDescription)
            Return URL
        End Get

    End Property

End Class
