''' <summary>
''' The application class of Global.asax: unhandled errors go to ExciseWebGlobal.ErrorTrap, and
''' Application("ActiveSessionCount") counts the live sessions (CloseAccountingDay shows it);
''' Request.Browser is worked out one request at a time (SerializedBrowserCapabilitiesProvider).
''' </summary>
Public Class Global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        System.Web.Configuration.HttpCapabilitiesBase.BrowserCapabilitiesProvider = New SerializedBrowserCapabilitiesProvider(System.Web.Configuration.HttpCapabilitiesBase.BrowserCapabilitiesProvider)
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ExciseWebGlobal.ErrorTrap(Context)
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Application.Lock()
        Application("ActiveSessionCount") = CIntFromObj(Application("ActiveSessionCount")) + 1
        Application.UnLock()
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        Application.Lock()
        Application("ActiveSessionCount") = CIntFromObj(Application("ActiveSessionCount")) - 1
        Application.UnLock()
    End Sub

End Class
