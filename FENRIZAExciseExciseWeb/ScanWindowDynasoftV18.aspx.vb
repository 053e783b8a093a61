' Sets up a document scanning page. On first load it defaults the colour mode to black-and-white,
' restores a return URL from session, and picks the page title and default document description
' from the "type" query value. On every request it shows the days left on the scanning licence, in
' red when fewer than 30 remain. UserKey reads the query values itself, so its result does not
' depend on Page_Load having filled the fields.
Option Compare Text

Imports System.Data.SqlClient
Imports FENRIZA.Excise
Imports FENRIZA.Shared
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Class ScanWindowDynasoftV18
    Inherits System.Web.UI.Page

#Region "Public Members"

    Private _ScanType As String = ""
    Public Property _ScanID() As Int32 = 0
    Protected _RefreshLink As String
    Protected _RefreshTarget As String
    Private _documentDescription As String = String.Empty

#End Region

#Region "Event Handlers"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        If Not IsPostBack Then

            Me.BW.Checked = True
            Me.Gray.Checked = False
            Me.RGB.Checked = False
            Me.ShowUI.Checked = False
            Me.txtReturnToUrl.Value = String.Empty

            If IsNothing(Session("txtReturnToUrl")) = False Then
                Me.txtReturnToUrl.Value = Session("txtReturnToUrl").ToString
            End If

            Dim Title As String

            ' If reading the query values throws, the error is ignored, leaving _ScanType empty or
            ' _ScanID at 0.
            Try
                _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
                _ScanID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
            Catch ex As Exception
            End Try

            Title = String.Empty

            ' An unmatched or empty type selects no case, so both the title and the description
            ' stay empty.
            Select Case _ScanType.Trim.ToLower
                Case "account", "tblaccount"
                    Title = "Scan a new Account Registration Form"
                    _documentDescription = "Registration Form"
                Case "payment", "tblpayment"
                    Title = "Scan a new Payment Image"
                    _documentDescription = "Check"
                Case "return", "tblreturn"
                    Title = "Scan a new Return Image"
                    _documentDescription = "Return Coupon"
                Case "returnpayment"
                    Title = "Scan a return and a payment (Return first)"
                    _documentDescription = "Miscellaneous"
                Case "tbluser"
                    Title = "Scan a User Document"
                    _documentDescription = "User Profile"
            End Select

            Me.Page.Title = Title
            Me.txtDescription.Text = _documentDescription
        End If

        ' On a postback, only the black-and-white option is set again; the other boxes keep their
        ' posted state.
        If Page.IsPostBack Then
            Me.BW.Checked = True
        End If

        ' Get the date the license expires.
        Dim dt As Date = ExciseWebGlobal.GetDataLayer.Settings.DateScanningLicenseExpires
        ' DateDiff counts calendar days between the two dates, ignoring the time of day. For
        ' example, an expiry ten days ahead gives 10, and a past date gives a negative count,
        ' which also takes the red branch below.
        Dim daysTilExpiration As Long = DateDiff(DateInterval.Day, Date.Now.Date, dt.Date)
        Dim dateExpires As String = dt.ToString("MM/dd/yyyy")
        Me.idlblDateScanningLicenseExpires.Text = String.Format("This license expires in {0} days.", daysTilExpiration)

        If daysTilExpiration < 30 Then
            Me.idlblDateScanningLicenseExpires.Text = String.Format("<span style='color:red;'>This license expires in {0} days on {1}.</span>", daysTilExpiration, dateExpires)
        End If

    End Sub

#End Region

#Region "Public Properties"

    Protected ReadOnly Property UserKey() As String
        Get
            Dim dataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

            _ScanType = StringUtils.GetString(Request.QueryString("type"), "")
            _ScanID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
            _RefreshLink = StringUtils.GetString(Request.QueryString("refresh"), "")
            _RefreshTarget = StringUtils.GetString(Request.QueryString("target"), "")

            ' The user ID and client address go into the secure query string. Type and id are
            ' appended afterwards as plain parameters, with type escaped because it is free text
            ' and id printed as an integer.
            Dim sQsc As New SecureQueryString()
            sQsc.Add("UserID", CStr(dataLayer.CurrentUser.UserID))
            sQsc.Add("SourceIP", Request.UserHostAddress)
            Return sQsc.ToString & "&type=" & Uri.EscapeDataString(_ScanType) & "&id=" & _ScanID.ToString
        End Get
    End Property

    Protected ReadOnly Property GetScannerPort() As String
        Get
            ' The configured port number is returned as text.
            Return ExciseWebGlobal.GetDataLayer.Settings.ScanningUsesHTTPPostOnPortNumber.ToString
        End Get
    End Property

    Protected ReadOnly Property GetScannerPortIsSSL() As Boolean
        Get
            Return ExciseWebGlobal.GetDataLayer.Settings.ScanningUsesHTTPPostWithSSL
        End Get
    End Property

#End Region

End Class
