' Backs a document-scanning window whose title and default description depend on the "type" query
' value. Page_Load reads "type" and "id" into fields and appends any parsing error message to
' TextBoxErrors. Read-only properties give the scanner settings and a UserKey string. UserKey is a
' secure query string holding the user ID and client IP, followed by the scan type and id. None of
' these properties is read within the class itself. The auto-upload checkbox is seeded from a
' value shared by all users.
Option Compare Text
Imports System.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZALib
Imports FENRIZAWebControls

Public Class ScanWindowDynasoft
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected WithEvents TextBoxdescription As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents idADF As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents idDuplex As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents idAutoUploadToServer As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents idScan As Global.System.Web.UI.WebControls.Button

    Protected WithEvents idSave As Global.System.Web.UI.WebControls.Button

    Protected WithEvents TextBoxErrors As Global.System.Web.UI.WebControls.TextBox

    ''' <summary>
    ''' Shared, so one value serves every request and user of the application, and each first
    ''' (non-postback) load copies it into the checkbox.
    ''' </summary>
    Public Shared _AutoUploadToServerPreference As Boolean = False
    ''' <summary>
    ''' Empty type and zero id are the defaults kept when the query string lacks these values or
    ''' parsing fails.
    ''' </summary>
    Private _ScanType As String = ""
    Private _ScanID As Integer = 0
    ''' <summary>
    ''' Assigned only inside the UserKey getter; nothing in this class reads them.
    ''' </summary>
    Protected _RefreshLink As String
    Protected _RefreshTarget As String

    Protected ReadOnly Property ScanType() As String
        Get
            Return _ScanType
        End Get
    End Property

    Protected ReadOnly Property ScanID() As Integer
        Get
            Return _ScanID
        End Get
    End Property


    ''' <summary>
    ''' Every read re-reads type, refresh and target from the query string and overwrites the
    ''' fields. The id part uses _ScanID as Page_Load left it, so a read before Load gives
    ''' "&amp;id=0". For example, type "Payment Slip" is encoded as "type=Payment+Slip".
    ''' </summary>
    Protected ReadOnly Property UserKey() As String
        Get
            Dim Layer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

            _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
            _RefreshLink = StringUtils.GetString(Request.QueryString("refresh"), "")
            _RefreshTarget = StringUtils.GetString(Request.QueryString("target"), "")

            ' The SecureQueryString text comes first; type and id are appended after it as plain,
            ' unsecured parameters.
            Dim sParam As New SecureQueryString
            sParam.Add("UserID", Layer.CurrentUser.UserID)
            sParam.Add("SourceIP", Request.UserHostAddress)
            Return sParam.ToString & "&type=" & HttpUtility.UrlEncode(_ScanType) & "&id=" & _ScanID.ToString
        End Get
    End Property

    Protected ReadOnly Property GetScannerPort() As String
        Get
            Return ExciseWebGlobal.GetDataLayer.Settings.ScanningUsesHTTPPostOnPortNumber.ToString
        End Get
    End Property

    Protected ReadOnly Property GetScannerPortIsSSL() As Boolean
        Get
            Return ExciseWebGlobal.GetDataLayer.Settings.ScanningUsesHTTPPostWithSSL
        End Get
    End Property

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try

            ' Cleared on every load, so the box shows only errors raised by this request.
            TextBoxErrors.Text = String.Empty
            Try
                _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
            Catch ex As Exception
                TextBoxErrors.Text &= ex.Message
            End Try
            Try
                ' Any conversion error is added to TextBoxErrors rather than stopping the page,
                ' and the id then stays 0.
                _ScanID = CIntFromObj(Request.QueryString("id"))
            Catch ex As Exception
                TextBoxErrors.Text &= ex.Message
            End Try
            Dim pageTitle As String = String.Empty
            Dim description As String = String.Empty

            ' Trimmed and lowercased, so " TblPayment " matches the payment case. Any other type
            ' leaves the title and description empty.
            Select Case _ScanType.Trim.ToLower
                Case "account", "tblaccount"
                    pageTitle = "Scan a new Account Registration Form"
                    description = "Registration Form"
                Case "payment", "tblpayment"
                    pageTitle = "Scan a new Payment Image"
                    description = "Check"
                Case "return", "tblreturn"
                    pageTitle = "Scan a new Return Image"
                    description = "Return Coupon"
                Case "returnpayment"
                    pageTitle = "Scan a return and a payment (Return first)"
                    description = "Miscellaneous"
            End Select

            Page.Title = pageTitle
            TextBoxdescription.Text = description

            ' The checkbox starts from the shared preference on first load; postbacks keep what was posted.
            If Not IsPostBack Then idAutoUploadToServer.Checked = _AutoUploadToServerPreference
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The handler has no body, so ticking the box does not change the shared preference.
    ''' </summary>
    Protected Sub idAutoUploadToServer_CheckedChanged(sender As Object, e As EventArgs) Handles idAutoUploadToServer.CheckedChanged

    End Sub
End Class
