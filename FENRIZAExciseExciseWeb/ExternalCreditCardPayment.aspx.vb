Imports System.Web

Public Class ExternalCreditCardPayment
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Setup runs only on the first GET; postbacks skip logging, header changes and token
        ' handling.
        If Page.IsPostBack = False Then

            ' Opens a log group on the data layer's connection before the request and return
            ' messages below are written.
            FENRIZA.Excise.Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer.GetConnection())


            Dim queryString = System.Web.HttpUtility.ParseQueryString(Request.Url.Query)


            ' These headers, including an expiry one second in the past, stop browsers and proxies
            ' from caching or storing the payment page.
            Response.Cache.SetCacheability(HttpCacheability.NoCache)
            Response.Cache.SetExpires(DateTime.Now.AddSeconds(-1))
            Response.Cache.SetNoStore()
            Response.AppendHeader("Pragma", "no-cache")
            Dim trySessionResume As Boolean = False
            ' A non-blank "token" query value marks a return from the external portal.
            Dim returnUrl As String = Request.QueryString("token")

            Dim context As System.Web.HttpContext = System.Web.HttpContext.Current
            ' HttpContext.Items lasts for one request only, so these properties exist only if
            ' earlier code in the same request placed them.
            Dim tExternalPaymentProviderProperties As cExternalPaymentProviderProperties = TryCast(context.Items("tExternalPaymentProviderProperties"), cExternalPaymentProviderProperties)
            ' Logs the outgoing request only when properties are present and no token is present,
            ' so a return trip is not logged as a new request.
            If tExternalPaymentProviderProperties IsNot Nothing And String.IsNullOrWhiteSpace(returnUrl) Then
                FENRIZA.Excise.Remoting.cPaySimpleLog.PSMessage(tExternalPaymentProviderProperties.accountID, tExternalPaymentProviderProperties.returnId, tExternalPaymentProviderProperties.Amount.ToString, "Request")
            End If

            If Not String.IsNullOrWhiteSpace(returnUrl) Then
                'we are returning back from the portal
                Dim token As String = "xxxxxxxxxxxxxxxxxxxxxxx"
            End If


        End If
    End Sub

    Private Function MakePaymentNowExternal() As String
        Dim externalPaymentProviderProperties As New cExternalPaymentProviderProperties()

        Dim token As String = Request.QueryString("token")

    End Function


End Class
