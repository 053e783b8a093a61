Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting

''' <summary>
''' Base page for the site: it reads data, settings and rights through the session's
''' ExciseDataLayer, as ExciseWebControl does for user controls.
''' </summary>
Public Class ExcisePage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each read calls ExciseWebGlobal.GetDataLayer(). Globals, Settings, FieldDefaults, DataBase
    ''' and DB all chain from here.
    ''' </summary>
    Public ReadOnly Property DataLayer() As ExciseDataLayer
        Get
            Return ExciseWebGlobal.GetDataLayer()
        End Get
    End Property

    Public ReadOnly Property Globals() As cGlobal
        Get
            Return DataLayer.Globals
        End Get
    End Property

    Public ReadOnly Property Settings() As cSettings
        Get
            Return Globals.Settings
        End Get
    End Property

    Public ReadOnly Property FieldDefaults() As cFieldDefaults
        Get
            Return Globals.FieldDefaults
        End Get
    End Property

    Public ReadOnly Property DataBase() As FENRIZADataBase
        Get
            Return DataLayer.DataBase
        End Get
    End Property

    Public ReadOnly Property DB() As FENRIZADataBase
        Get
            ' DB and DataBase return the same DataLayer.DataBase object.
            Return DataLayer.DataBase
        End Get
    End Property

    Public ReadOnly Property ExciseMaster() As IMasterPage
        Get
            ' TryCast gives Nothing when the page has no master or its master does not implement
            ' IMasterPage.
            Return TryCast(Master, IMasterPage)
        End Get
    End Property

    Public Function IsEmployee() As Boolean
        Return DataLayer.IsEmployee()
    End Function

    Public Property InSupportMode() As Boolean
        Get
            ' Debug mode counts as support mode, as in ExciseWebControl.
            Return Settings.DebugModeOn OrElse Session("SupportMode") IsNot Nothing
        End Get
        Set(ByVal value As Boolean)
            ' Only the entry's presence matters to the getter, so False removes the entry instead
            ' of storing False.
            If value Then
                Session("SupportMode") = True
            Else
                Session("SupportMode") = Nothing
            End If
        End Set
    End Property

    Public Function BrowserIsMobile() As Boolean
        Return Request.Browser IsNot Nothing AndAlso Request.Browser.IsMobileDevice
    End Function

    ''' <summary>Gives a signed-in user the longer session time the site allows them.</summary>
    Public Sub SetSessionTimeOut()
        ' Anonymous users keep the default timeout, and so does everyone when the configured value
        ' is zero or less.
        If Not ExciseWebGlobal.IsAnon() AndAlso ExciseWebGlobal.LoggedInSessionTimeout > 0 Then
            Session.Timeout = ExciseWebGlobal.LoggedInSessionTimeout
        End If
    End Sub

    Public Sub DisplayError(ByVal sMessage As String)
        ' The message is escaped before it goes inside the single-quoted alert. Because the key is
        ' fixed, ASP.NET emits only the first DisplayError registered in a request.
        ClientScript.RegisterStartupScript(Me.GetType(), "DisplayError", "alert('" & EscapeJavascript(sMessage) & "');", True)
    End Sub

    Public Function LoadAccountByAccountID(ByVal pAccountID As Integer) As cAccount
        Return DataLayer.LoadAccountByAccountID(pAccountID)
    End Function

    Public Function GetMemberships(ByVal pRoleID As Integer) As String
        Return DataLayer.Security.LoadRoleMemberships(pRoleID)
    End Function

    ''' <summary>
    ''' Runs psScript in the browser piMinutesBefore minutes before the session times out.
    ''' </summary>
    Public Sub CreateTimeoutTimerScript(ByVal pPage As Page, ByVal psScript As String, ByVal piMinutesBefore As Integer)
        ' For example, a 20-minute timeout with piMinutesBefore 2 gives 18 × 60000 = 1,080,000 ms.
        ' If piMinutesBefore is 20 or more, Max keeps the wait at 1 minute.
        Dim iMilliseconds As Integer = Math.Max(pPage.Session.Timeout - piMinutesBefore, 1) * 60000
        pPage.ClientScript.RegisterStartupScript(pPage.GetType(), "TimeoutTimer", "setTimeout(function(){" & psScript & "}, " & iMilliseconds & ");", True)
    End Sub

End Class
