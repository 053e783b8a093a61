Option Compare Text

Imports System.Web.UI
Imports System.Web
Imports System.Web.Configuration
Imports System.Configuration
Imports System.IO
Imports System.Xml
Imports System.Web.UI.WebControls
Imports System.Web.Security
Imports FENRIZALib
Imports System.Text
Imports System.Data.Common
Imports System.Data.SqlClient
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports System.Net.Mail
Imports Infragistics.WebUI.UltraWebGrid

''' <summary>
''' Global Methods and Functions for much of the Excise.Web application
''' </summary>
Public Module ExciseWebGlobal

    Public AnonymousRights As FENRIZALib.FENRIZARights
    Public _AnonymousUser As FENRIZAUser = Nothing

    ''' <summary>
    ''' The Name of the SMTP Email Server from Web.Config
    ''' </summary>
    Public Property SmtpServerAddress() As String
        Get
            Dim loResult As Object = ConfigurationManager.AppSettings("SmtpServerAddress")
            If loResult Is Nothing Then
                loResult = "127.0.0.1"
            End If
            Return loResult
        End Get
        Set(ByVal Value As String)
            ConfigurationManager.AppSettings("SmtpServerAddress") = Value
        End Set
    End Property

    ReadOnly Property WebSiteName As String
        Get
            Dim result As String = StringUtils.GetString(ConfigurationManager.AppSettings("WebsiteName"))
            If result = "" Then
                result = "Excise on " & My.Computer.Name
            End If
            Return result
        End Get
    End Property

    ReadOnly Property SettingsGroup As String
        Get
            Return StringUtils.GetString(ConfigurationManager.AppSettings("SettingGroup"))
        End Get
    End Property

    ''' <summary>
    ''' The Port the SMTP Server is listening on from Web.Config
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>When empty, defaults to Port 25.</returns>
    Public Property SmtpServerPort() As Integer
        Get
            Dim lnResult As Integer = CIntFromObj(ConfigurationManager.AppSettings("SmtpServerPort"))
            If lnResult = 0 Then
                lnResult = 25
            End If
            Return lnResult
        End Get
        Set(ByVal value As Integer)
            ConfigurationManager.AppSettings("SmtpServerPort") = value.ToString
        End Set
    End Property

    ''' <summary>
    '''This Setting causes the app._Datalayer object to go into cache (once per website cache) as opposed to the old session version.
    ''' </summary>
    ReadOnly Property HighUsageMode As Boolean
        Get
            Return CBoolFromObj(ConfigurationManager.AppSettings("HighUsageMode"))
        End Get
    End Property

    ''' <summary>
    ''' The Username need to authenticate with the SMTP Email Server from Web.Config
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>Empty when not set.</returns>
    Public Property SmtpServerUser() As String
        Get
            Dim loResult As Object = ConfigurationManager.AppSettings("SmtpServerUser")
            If loResult Is Nothing Then
                loResult = ""
            End If
            Return loResult
        End Get
        Set(ByVal Value As String)
            ConfigurationManager.AppSettings("SmtpServerUser") = Value
        End Set
    End Property
    Public ReadOnly Property DatalayerCacheTimeout() As Integer
        Get
            Dim lnResult As Integer = CIntFromObj(ConfigurationManager.AppSettings("DataLayerCacheTimeout"))
            If lnResult <= 0 Then
                lnResult = 25
            End If
            Return lnResult
        End Get
    End Property


    ''' <summary>
    ''' The Password need to authenticate (IF REQUIRED) with the SMTP Email Server from Web.Config
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>Empty when not set.</returns>
    Public Property SmtpServerPassword() As String
        Get
            Dim loResult As Object = ConfigurationManager.AppSettings("SmtpServerPassword")
            If loResult Is Nothing Then
                loResult = ""
            End If
            Return loResult
        End Get
        Set(ByVal Value As String)
            ConfigurationManager.AppSettings("SmtpServerPassword") = Value
        End Set
    End Property

    ''' <summary>
    ''' The length of time before an In Memory Session craps out. 
    ''' </summary>
    ''' <value>Integer</value>
    Public Property LoggedInSessionTimeout() As Integer
        Get
            Dim result As Integer = CIntFromObj(ConfigurationManager.AppSettings("LoggedInSessionTimeout"))
            If result <= 0 Then
                result = 60
            End If
            Return result
        End Get
        Set(ByVal Value As Integer)
            ConfigurationManager.AppSettings("LoggedInSessionTimeout") = Value.ToString
        End Set
    End Property

    Public Property LastGlobalLoadTime() As Date
        Get
            If HttpContext.Current.Application("LastGlobalLoadTime") Is Nothing Then
                HttpContext.Current.Application("LastGlobalLoadTime") = FENRIZATime.Now()
            End If
            Return HttpContext.Current.Application("LastGlobalLoadTime")
        End Get
        Set(ByVal value As Date)
            HttpContext.Current.Application("LastGlobalLoadTime") = value
        End Set
    End Property

    ReadOnly Property DataEncryptionKey() As String
        Get
            'get the key used to encrypt stuff in the DB
            Dim lsResult As Object = ConfigurationManager.AppSettings("EData")
            If lsResult Is Nothing Then
                Throw New ApplicationException("Encryption Key Requested but not found in web.config")
            End If
            Return lsResult
        End Get
    End Property

    ''' <summary>
    ''' In hours, from web.config; defaults to -5.
    ''' </summary>
    ReadOnly Property TimeZoneoffset() As Integer
        Get
            Dim tnResult As Integer = -5
            Dim lsResult As Object = ConfigurationManager.AppSettings("TimeZoneOffset")
            If Not lsResult Is Nothing Then 'if the timezone offset is set then use it otherwise just keep -5
                tnResult = CIntFromObj(lsResult)
            End If
            Return tnResult
        End Get
    End Property

    ReadOnly Property UseDaylightTime() As Boolean
        Get
            Dim tbResult As Boolean = True
            Dim lsResult As Object = ConfigurationManager.AppSettings("UseDaylightTime")
            If Not lsResult Is Nothing Then
                tbResult = CBoolFromObj(lsResult)
            End If
            Return tbResult
        End Get
    End Property

    ''' <summary>
    ''' Holds the admin user that we are currently mimicking, empty when we are working as the admin.
    ''' </summary>
    ''' <value>cUser</value>
    ''' <returns>Nothing when not mimicking a user</returns>
    ''' <remarks>This needs to be Empty at login so we are only working as the Admin Intially.</remarks>
    Public Property ActiveAdminUser() As cUser
        Get
            Dim lsKey As String = "CurrentAdminMimicUser"
            Return CType(HttpContext.Current.Session.Item(lsKey), cUser)
        End Get
        Set(ByVal value As cUser)
            If Not value Is Nothing Then
                If value.ID <= 0 Then
                    value = Nothing
                End If
            End If
            Dim lsKey As String = "CurrentAdminMimicUser"
            HttpContext.Current.Session.Item(lsKey) = value
        End Set
    End Property


    ''' <summary>
    ''' Getter/Setter convenience method over ActiveAdminUser
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>0 or Integer ID</returns>
    Public Property ActiveAdminUserID As Integer
        Get
            Dim tnResult As Integer = 0
            Dim toCurrent As cUser = ActiveAdminUser
            If toCurrent Is Nothing Then
                tnResult = 0
            Else
                tnResult = toCurrent.ID
            End If
            Return tnResult
        End Get
        Set(ByVal value As Integer)
            Dim toResult As ExciseDataLayer = GetDataLayer()
            If value = 0 Then
                ActiveAdminUser = Nothing
            Else
                ActiveAdminUser = toResult.Globals.Users.Item(value)
            End If
        End Set
    End Property


    ReadOnly Property ShowToggleThemes As Boolean
        Get
            Return FENRIZALib.Shared.CBoolFromObj(ConfigurationManager.AppSettings("ShowThemeToggleButton"))
        End Get
    End Property

    Public Sub ObliterateCurrentCache()
        Const DL_ID As String = "DL_"
        Dim lsKey As String = DL_ID & HttpContext.Current.Session.SessionID
        Try
            HttpContext.Current.Cache.Remove(lsKey)
        Catch
        End Try
    End Sub
    Public Function GetOrCreateSessionDLObject(pUser As FENRIZAUser) As ExciseDataLayer
        Dim loResult As ExciseDataLayer = Nothing

        Dim lsKey As String = "DL_" & HttpContext.Current.Session.SessionID
        If HighUsageMode Then
            lsKey = "DL_Main"
            loResult = CType(HttpContext.Current.Items(lsKey), ExciseDataLayer)                                    'A single instance for all sessions
            If loResult Is Nothing Then
                loResult = CreateRemoteObject()
                loResult.Tag = loResult.Tag.ToString & " for Session " & pUser.UserLogin & " (" & HttpContext.Current.Session.SessionID & ")"
                loResult.Security.CurrentUser.CopyFromUser(pUser)
                loResult.Security.CurrentUser.Rights = loResult.Security.LoadRoleRights(pUser.RoleID)                    'Reload the user rights only, on login not anon user.
                HttpContext.Current.Items.Add(lsKey, loResult)
            End If
        Else
            loResult = CType(HttpContext.Current.Cache(lsKey), Remoting.ExciseDataLayer)                                   'Older Obj, one for each session
            If loResult Is Nothing Then
                loResult = CreateRemoteObject()
                loResult.Tag = loResult.Tag.ToString & " for Session " & pUser.UserLogin & " (" & HttpContext.Current.Session.SessionID & ")"
                loResult.Security.CurrentUser.CopyFromUser(pUser)
                loResult.Security.CurrentUser.Rights = loResult.Security.LoadRoleRights(pUser.RoleID)                    'Reload the user rights only, on login not anon user.
                HttpContext.Current.Cache.Add(lsKey, loResult, Nothing, Web.Caching.Cache.NoAbsoluteExpiration, TimeSpan.FromSeconds(DatalayerCacheTimeout), Web.Caching.CacheItemPriority.Normal, Nothing)
            End If
        End If

        Return loResult
    End Function

    ''' <summary>
    '''     Returns the Registered/Instanced/Cached Anonumous ExciseDataLayer Object for Anonymous Sessons
    ''' </summary>
    ''' <value>ExciseDataLayer</value>
    Public Function GetOrCreateAnonymousDLObject(pUser As FENRIZAUser) As ExciseDataLayer
        Dim loResult As ExciseDataLayer = Nothing
        Dim lsKey As String = "DL_Main"
        loResult = CType(HttpContext.Current.Items(lsKey), ExciseDataLayer)                                         'A single instance for the whole website is the only model for Anonymous
        If loResult Is Nothing Then
            loResult = CreateRemoteObject()
            loResult.Tag = loResult.Tag.ToString & " Anonymous for Website"
            loResult.Security.CurrentUser.CopyFromUser(pUser)
            loResult.Security.CurrentUser.Rights = loResult.Security.LoadRoleRights(pUser.RoleID)                   'no, we need to reload the rights.
            HttpContext.Current.Items.Add(lsKey, loResult)
        End If
        Return loResult
    End Function


    Public Function CreateRemoteObject() As ExciseDataLayer

        Dim result As ExciseDataLayer = Nothing

        Dim lbUsingRemotingServer As Boolean = FENRIZALib.Shared.CBoolFromObj(ConfigurationManager.AppSettings("Use_Remoting"))
        Dim lsRemotingSererUrl As String = StringUtils.GetString(ConfigurationManager.AppSettings("ExciseRemotingServerUrl"))

        Try
            If lbUsingRemotingServer Then
                Try
                    If System.Runtime.Remoting.Channels.ChannelServices.GetChannel("http") Is Nothing Then
                        Dim lpBinaryProvider As New System.Runtime.Remoting.Channels.BinaryClientFormatterSinkProvider()
                        Dim lpHttpChannel As New System.Runtime.Remoting.Channels.Http.HttpChannel(Nothing, lpBinaryProvider, Nothing)
                        System.Runtime.Remoting.Channels.ChannelServices.RegisterChannel(lpHttpChannel, True)

                    End If
                Catch ex As Exception
                    Dim x As Exception = ex
                End Try
                result = CType(System.Runtime.Remoting.RemotingServices.Connect(GetType(Remoting.ExciseDataLayer), lsRemotingSererUrl), Remoting.ExciseDataLayer)
                result.Tag = "Remoting "
            Else
                result = New ExciseDataLayer(True, WebConfigurationManager.ConnectionStrings("ExciseConnectionString").ConnectionString)
                result.Tag = "Direct Connect "
            End If
        Catch e As Exception
            Dim lsMessage As String = e.Message
            Dim lsFullError As String = e.ToString()
            If lsMessage.ToLower.Contains("Could not Open Database Connection".ToLower) Then                                        'Remoting Server dratically changed will catch this better now
                Throw New Exception("Could not connect to Database or Remoting Server at verify the catalog, user and password.", Nothing)  'new catch so as to get a more usefull explination of the issue.
            End If
            Throw New Exception("Could not connect to Database or Remoting Server at " & vbCrLf & e.Message, e)
        End Try
        'Here is another opportunity to set some persistent lookups.
        Return result
    End Function

    Public Sub ClearSessionDLObject()
        ObliterateCurrentCache()
        HttpContext.Current.Session.Item("ExciseSessRemoteObject") = Nothing
        HttpContext.Current.Session.Timeout = 5
        HttpContext.Current.Session.Item("LoggedInUser") = Nothing
        'Note: HighUsage Mode always leaves the Main Object in the Cache unless IIS goes down or a short cache timeout is reached.

    End Sub

    ''' <summary>
    '''     Returns the Registered/Instanced/Cached ExciseDataLayer Object for a session current user
    ''' </summary>
    ''' <value>ExciseDataLayer</value>
    Public Function GetDataLayer() As ExciseDataLayer
        Dim loResult As ExciseDataLayer = Nothing
        'Monday nights APP pool recycle causes app._Datalayer to disappear even though Application is not in crisis.
        If HttpContext.Current Is Nothing Then
            'IIS recyles web.server processes where there are no current sessions (literally all apps).  GoJump was the first thing I saw break.
            Return Nothing
        End If
        If HttpContext.Current.Session Is Nothing OrElse CType(HttpContext.Current.Session.Item("LoggedInUser"), FENRIZAUser) Is Nothing Then
            If _AnonymousUser Is Nothing Then
                _AnonymousUser = New FENRIZAUser
            End If
            loResult = GetOrCreateAnonymousDLObject(_AnonymousUser)
            If AnonymousRights Is Nothing Then 'first time only we need to have the rights from the remoting server instance.
                AnonymousRights = loResult.Security.LoadRoleRights("Anonymous")
                If AnonymousRights.Count = 0 Then
                    Throw New Exception("Anonymous Role does not exist in Database, website cannot run.")
                End If
            End If
            loResult.Security.CurrentUser.UserCode = "_Anon"
            loResult.Security.CurrentUser.Rights = AnonymousRights
            loResult.Tag = "Anon Direct Connect"
        Else
            'We have a logged in user and can use the Get or Create code.
            loResult = GetOrCreateSessionDLObject(HttpContext.Current.Session.Item("LoggedInUser"))
            loResult.Tag = "Direct Connect"
        End If
        loResult.delegateLogMessage = AddressOf LogMessage
        loResult.Globals.BaseAppPath = HttpContext.Current.Server.MapPath("")
        loResult.DataBase.CurrentUser = loResult.CurrentUser

        loResult.SettingsGroup = StringUtils.GetString(ConfigurationManager.AppSettings("SettingGroup"))
        loResult.CurrentUser.Rights.delegateLogMessage = AddressOf LogMessage
        loResult.TimeZoneOffset = TimeZoneoffset
        If LastGlobalLoadTime = Nothing OrElse loResult.LastGlobalLoadTime <> LastGlobalLoadTime Then
            loResult.ClearGlobals()
            loResult.SettingsGroup = StringUtils.GetString(ConfigurationManager.AppSettings("SettingGroup"))
            loResult.LastGlobalLoadTime = LastGlobalLoadTime
            loResult.delegateLogMessage = AddressOf LogMessage
            loResult.Globals.BaseAppPath = HttpContext.Current.Server.MapPath("")
        End If

        Return loResult

    End Function

    Public Function IsAnon() As Boolean
        Dim result As Boolean = True
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        result = loRemote.Security.CurrentUser.UserCode = "_Anon"
        Return result
    End Function


    Public Function CurrentUser() As FENRIZAUser
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        Return loRemote.Security.CurrentUser
    End Function
    Public Function CurrentDate() As Date
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        Return loRemote.CurrentDate
    End Function
    Public Function CurrentUTCDate() As Date
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        Return loRemote.CurrentUTCDate
    End Function
    Public Function Rights() As FENRIZARights
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        Return loRemote.Security.LoadRoleRights(loRemote.Security.CurrentUser.RoleID)
    End Function
    Public Function Memberships() As String
        Dim loRemote As ExciseDataLayer = GetDataLayer()
        Return loRemote.Security.LoadRoleMemberships(loRemote.Security.CurrentUser.RoleID)
    End Function

    Public Function CanEditAnotherUser(userid As Integer, ByRef MessageText As String) As Boolean
        Dim result = False
        MessageText = String.Empty
        Dim _dl = ExciseWebGlobal.GetDataLayer
        If _dl.Settings.EnableUserProfileSecurityLevels = False Then
            result = ExciseWebGlobal.CanEditAnotherUserByMembership(userid)
        Else
            result = ExciseWebGlobal.CanEditAnotherUserBySecurityLevel(userid, MessageText)
        End If
        Return result
    End Function

    Public Function CanEditAnotherUserBySecurityLevel(userid As Integer, ByRef MessageText As String) As Boolean
        Dim result = False
        Dim _dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim LogedUser = ExciseWebGlobal.CurrentUser

        Dim querystring As String = "select top(1) isnull(securitylevel,0) as securitylevel, isnull(rolename,'') as rolename from tblrole r
                 inner join tbluser u (nolock)
                 on u.RoleID = r.RoleID and u.UserID = __ID__             "
        Dim logedUserSecurityLevel As Integer = 0
        Dim logedRoleName = ""
        Dim queryForLoged As String = querystring.Replace("__ID__", LogedUser.UserID.ToString())
        Using _con As New SqlClient.SqlConnection(_dl.DataBase.GetConnectionStringFull)
            _con.Open()
            Using _cmd As SqlClient.SqlCommand = _con.CreateCommand()
                _cmd.CommandText = queryForLoged
                Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader()
                    If _reader.HasRows Then
                        While _reader.Read()
                            logedUserSecurityLevel = Convert.ToInt32(_reader("securitylevel").ToString())
                            logedRoleName = _reader("rolename").ToString()
                        End While
                    End If
                End Using
            End Using
        End Using


        Dim userToEditSecurityLevel As Integer = 0
        Dim userToEditRoleName = ""
        Dim queryForToEdit As String = querystring.Replace("__ID__", userid.ToString())
        Using _con As New SqlClient.SqlConnection(_dl.DataBase.GetConnectionStringFull)
            _con.Open()
            Using _cmd As SqlClient.SqlCommand = _con.CreateCommand()
                _cmd.CommandText = queryForToEdit
                Using _reader As SqlClient.SqlDataReader = _cmd.ExecuteReader()
                    If _reader.HasRows Then
                        While _reader.Read()
                            userToEditSecurityLevel = Convert.ToInt32(_reader("securitylevel").ToString())
                            userToEditRoleName = _reader("rolename").ToString()
                        End While
                    End If
                End Using
            End Using
        End Using


        If userToEditSecurityLevel > logedUserSecurityLevel Then
            result = False
            MessageText = String.Format("Info: Security Level User {0} restricted from modifying Security Level User {1}.", logedRoleName, userToEditRoleName)
        Else

            If userToEditSecurityLevel <= logedUserSecurityLevel Then
                result = True
            End If

        End If


        Return result
    End Function

    Public Function CanEditAnotherUserByMembership(userid As Integer) As Boolean
        Dim result = False
        Dim _dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim LogedUser = ExciseWebGlobal.CurrentUser
        If LogedUser.IsEmployee Then
            If LogedUser.UserID = userid Then
                result = True
            Else
                Dim _userType As String = String.Empty
                Using cmd As New SqlCommand("SELECT tblRole.MembershipGroup FROM tblUser INNER JOIN tblRole ON tblRole.RoleID = tblUser.RoleID WHERE tblUser.UserID = @UserId")
                    cmd.Parameters.Add("@UserId", SqlDbType.Int).Value = userid
                    _userType = Convert.ToString(_dl.DataBase.ExecuteScalar(cmd))
                End Using
                If _userType = "4" And LogedUser.Rights.CanAccess("EditTaxPayerProfile") Then
                    result = True
                Else
                    If _userType <> "4" AndAlso LogedUser.Rights.CanAccess("EditStaffProfile") Then
                        result = True
                    End If
                End If
            End If
        End If


        Return result
    End Function

    Public Function RetrieveLastAccountAdded() As Integer?
        Dim result As Integer? = Nothing
        Dim _dl = GetDataLayer()
        Dim s = New SqlCommand("SELECT TOP 1 AccountID FROM tblAccount ORDER BY CreateDate DESC")
        Dim lastAcct As Integer = -1
        If Integer.TryParse(Convert.ToString(_dl.DataBase.ExecuteScalar(s)), lastAcct) Then
            result = lastAcct
        End If
        Return result
    End Function

    Public Sub IncludeHtml(ByVal psFilename As String, ByVal pLitControl As System.Web.UI.WebControls.Literal, ByVal Page As Page)
        Dim loFileEncoding As System.Text.Encoding
        loFileEncoding = System.Text.Encoding.GetEncoding(1252)
        If psFilename.IndexOf("/") <= 0 Then
            psFilename = HttpContext.Current.Server.MapPath("~/App_Themes/" & Page.Theme & "/HTML/" & psFilename)
        End If
        Try
            Dim loInStream As New StreamReader(psFilename, loFileEncoding)
            pLitControl.Text = loInStream.ReadToEnd
            loInStream.Close()
            loInStream.Dispose()
        Catch ex As Exception
            pLitControl.Text = "<strong><font color=""red"">Customization Error: " & psFilename & " missing. ></font></strong><BR>" & vbCrLf
        End Try

    End Sub

    Function IsEmployee() As Boolean
        Dim _dl = GetDataLayer()
        Return _dl.IsEmployee()
    End Function
    Function LastCreatedAccountWithUser() As String
        Dim res As String = ""
        Dim _dl = GetDataLayer()
        Dim sql As String = "SELECT TOP 1 'Last Account(#' + CONVERT(VARCHAR,tblAccount.AccountID) + '): ' + tblAccount.Name + ' Created: ' + CONVERT(CHAR(25), tblAccount.CreateDate, 131) + ' For User: ' + tblUser.UserName + ' Created: ' + CONVERT(CHAR(25), tblUser.CreateDate, 131) FROM tblAccount INNER JOIN tblUser ON tblUser.UserID = tblAccount.UserID ORDER BY tblAccount.CreateDate DESC"
        Dim com = _dl.DataBase.GetCommand(sql)
        Try
            res = Convert.ToString(_dl.DataBase.ExecuteScalar(com))
        Catch ex As Exception
            LogMessage("Retrieve LastCreatedAccountWithUser Failure:" & ex.Message, ex, TraceEventType.Warning, False)
        End Try

        Return res

    End Function

    ''' <summary>
    ''' Attempts to determine the proper home page this user should be going to based on the user given and the current rights this user has
    ''' </summary>
    Function ProperHomePage() As String
        'sometimes when you get here actually the homepage is what you want to start at 
        '(For portal users the current page after locateing the parent account becomes the roots check for that

        Dim _dl = GetDataLayer()
        Dim sDestination As String = "~/Default.aspx"
        If HttpContext.Current.Request IsNot Nothing Then
            sDestination = "~/Login.aspx?url=" & System.Web.HttpUtility.UrlEncode(HttpContext.Current.Request.Url.ToString)
        End If

        'Here we actually get our home page
        If IsEmployee() Then
            sDestination = "~/CountyHome.aspx"
        ElseIf Not _dl.CurrentUser.IsAnon Then
            If _dl.CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
                sDestination = "~/AccountSummary.aspx?userId=" & _dl.CurrentUser.ParentId
                ActiveAdminUserID = _dl.CurrentUser.ParentId
            Else
                sDestination = "~/AccountSummary.aspx"
            End If
        End If

        Return sDestination
    End Function

    Sub AutoSizeGridByData(ByVal pGrid As UltraWebGrid)

        With pGrid
            If pGrid.Rows.Count > 0 Then
                Dim lnTotalCols As Integer = .Rows(0).Cells.Count - 1
                Dim laColWidths(lnTotalCols) As Integer
                For lnRow = 0 To .Rows.Count - 1
                    For lnCol = 0 To lnTotalCols
                        If Not .Rows(lnRow).Cells(lnCol).Text Is Nothing Then
                            If Not .Columns(lnCol).Hidden Then
                                Dim lnNumOfChars As Integer = StringUtils.StripHTML(.Rows(lnRow).Cells(lnCol).Text.Trim).Length + 2
                                If lnNumOfChars > 0 Then
                                    Dim loPixelWidth = ((lnNumOfChars) + 10) * 5
                                    If loPixelWidth > laColWidths(lnCol) Then laColWidths(lnCol) = loPixelWidth
                                End If
                            End If
                        End If
                    Next
                Next

                For lnCol = 0 To lnTotalCols
                    If laColWidths(lnCol) = 0 Then
                        .Columns(lnCol).Hidden = True
                    Else
                        .Columns(lnCol).Width = Unit.Pixel(laColWidths(lnCol))
                    End If
                Next

            End If
        End With


    End Sub
    ''' <summary>
    ''' Expects a row with 5~ type fields or so to be passed, chagne the text formatting of a row and sends the html back as the .text
    ''' </summary>
    ''' <param name="e"></param>
    Sub FancyUpRow(ByVal e As RowEventArgs)
        FancyUpCell("UserID", e, "UserID")
        FancyUpCell("CreateByUserID", e, "UserID")
        FancyUpCell("AccountID", e, "AccountID")
        FancyUpCell("ModifyByUserID", e, "UserID")
    End Sub
    Sub FancyUpCell(ByVal psCellName As String, ByVal e As RowEventArgs, ByVal psFancyType As String)

        Dim loCell As UltraGridCell = e.Row.Cells.FromKey(psCellName)
        If loCell IsNot Nothing Then
            FancyUpCell(loCell, psFancyType)
        End If
    End Sub


    Sub FancyUpCell(ByVal pCell As Infragistics.WebUI.UltraWebGrid.UltraGridCell, ByVal psFancyType As String)
        If pCell IsNot Nothing Then
            Dim _dl = GetDataLayer()
            psFancyType = psFancyType.Trim.ToLower
            Select Case psFancyType
                Case "accountid"
                    pCell.Text = "<a href=""" & CType(pCell.Band.Grid, System.Web.UI.Control).Page.ResolveUrl("~/AccountSummary.aspx") & "?accountid=" & pCell.Value.ToString & """>" & pCell.Value.ToString & "</a>"
                Case "userid"
                    If CInt(pCell.Value) <> 0 Then
                        If _dl.Globals.Users.Contains(CIntFromObj(pCell.Value)) Then
                            Dim user As cUser = _dl.Globals.Users.Item(CInt(pCell.Value))
                            pCell.Title = user.UserName & " : " & user.ID & " (" & user.UserType & ") - status: " & user.UserStatus
                            pCell.Text = "<a href=""" & CType(pCell.Band.Grid, System.Web.UI.Control).Page.ResolveUrl("~/AccountSummary.aspx") & "?userid=" & user.ID & """>" & user.UserCode & "</a>"
                        End If
                    Else
                        pCell.Text = "N/A"
                    End If
            End Select
        End If
    End Sub


    Sub AddFunctionToBodyOnload(ByVal pPage As Page, ByVal psScript As String, Optional ByVal psHandlerName As String = "onload")
        Dim body As HtmlControls.HtmlGenericControl = CType(pPage.Master.FindControl("BodyMaster"), System.Web.UI.HtmlControls.HtmlGenericControl)
        If body IsNot Nothing Then body.Attributes.Add(psHandlerName, psScript)
    End Sub


    Private Function ConvertAmandaAccountNumberToExciseAccountNumber(psAccountString As String, dl As ExciseDataLayer) As String
        If psAccountString.Length > 9 AndAlso dl.Settings.ExciseUseAmandaAccountNumbers > 0 Then
            Dim ac As cAccount = New cAccount(GetDataLayer.DataBase, GetDataLayer.Globals)
            ac.Load(String.Format("SELECT top(1) * FROM tblAccount WITH(NOLOCK) WHERE AmandaAccountNumber='{0}'", psAccountString.Replace("'", "''")))
            If ac.AccountID > 0 Then
                psAccountString = ac.AccountID.ToString
            End If
        End If
        Return psAccountString
    End Function

    ''' <summary>
    '''Here we go to a selected page or record from this url
    '''Expects one of the following
    '''a number followed by a "/" or "." followed by 1-12 followed by separator of "/" or "." followed by 4 digit year, this is module processing code:  ExciseModuleProcessType.GoToSelectedExcise
    '''a number (just this might be account id), this is module processing code:  ExciseModuleProcessType.GoToSelectedRecord
    ''' </summary>
    ''' <param name="psAccountString"></param>
    Function GoJumpToAccount(ByVal psAccountString As String, Optional ByVal bJumpToAccountDuePeriod As Boolean = True) As Boolean
        'here is a string fromat example, ought to work for excise and account
        '89-126/11/2010
        'If bJumpToAccountDuePeriod = True: Redirect to previous period. If bJumpToAccountDuePeriod = False: Redirect to current period.
        Dim _dl As ExciseDataLayer = GetDataLayer()
        Dim rv As Boolean = False
        ' converting of amanda account numbers should come before everything else
        psAccountString = ConvertAmandaAccountNumberToExciseAccountNumber(psAccountString, _dl)
        If psAccountString.IndexOf("/") > 0 AndAlso Left(psAccountString, 1) <> "$" Then
            Dim AccountNumber As String = Left(psAccountString, psAccountString.IndexOf("/"))
            Dim returntype As String = "R"
            Dim year_month As String = Right(psAccountString, psAccountString.Length - psAccountString.IndexOf("/") - 1)

            If year_month.Length >= 5 Then
                Dim sYear As Integer = 0
                Dim nreturnMonth As Integer = 0
                If year_month.IndexOf("/") > 0 Then
                    nreturnMonth = CIntFromObj(Left(year_month, year_month.IndexOf("/")))
                    Dim sItem = Right(year_month, year_month.Length - year_month.IndexOf("/") - 1)
                    If sItem.Contains("/") Then
                        Dim thirdItem = Right(sItem, sItem.Length - sItem.IndexOf("/") - 1).Trim()
                        sItem = Left(sItem, sItem.IndexOf("/")).Trim
                        If (_dl.Globals.Lookups.CodeExists(thirdItem, "returntype")) Then
                            returntype = (thirdItem.Trim())
                        End If
                    End If
                    sYear = CIntFromObj(sItem)
                    If sYear < 100 Then
                        sYear += 2000
                    End If

                Else
                    sYear = CIntFromObj(Right(year_month, 4))
                    nreturnMonth = CIntFromObj(Left(year_month, year_month.Length - 4))
                End If


                Dim exciseId As Integer = 0
                If psAccountString <> "" Then
                    If Left(AccountNumber, 1).ToLower = "o" Then
                        exciseId = _dl.GetAccountIDFromOldAccountID(Right(AccountNumber, AccountNumber.Length - 1))
                    Else
                        exciseId = CIntFromObj(AccountNumber)
                    End If
                End If
                Dim account As cAccount = _dl.LoadAccountByAccountID(exciseId)
                If nreturnMonth > 0 AndAlso nreturnMonth <= 12 AndAlso sYear > 1990 Then
                    Dim _return As cReturn = Nothing
                    _return = account.Returns.GetReturnByYearMonthType(sYear, nreturnMonth, returntype)
                    If _return IsNot Nothing Then
                        ActiveAdminUserID = account.UserID
                        HttpContext.Current.Response.Redirect("~/" & _return.PeriodHyperlinkURL, False)
                        rv = True
                    Else
                        ActiveAdminUserID = account.UserID
                        If account.IsActive() = False Then
                            HttpContext.Current.Response.Redirect("ask.aspx?type=inactive&accountid=" & account.ID & "&month=" & nreturnMonth & "&year=" & sYear & "&rt=" & returntype, False)
                        Else
                            HttpContext.Current.Response.Redirect("~/Return.aspx?AccountID=" & account.ID & "&month=" & nreturnMonth & "&year=" & sYear & "&type=" & System.Web.HttpUtility.UrlEncode(returntype) & "&AddNew=1", False)
                        End If
                        'Here we have to ask the user if they want ot add an excise return to this users account.
                    End If
                End If
            End If
        Else
            'here we are looking for single item supplied
            Dim lnId As Integer = 0
            If psAccountString <> "" Then
                Dim psKey As String = Left(psAccountString, 1).ToLower
                Dim sCode As String = Right(psAccountString, psAccountString.Length - 1)
                Select Case psKey
                    Case "$"
                        'Hre are some Executable methods
                        Dim script As String = ""
                        Dim args As String = ""
                        sCode = sCode.Trim
                        If sCode.IndexOf(" ") < 0 Then
                            script = sCode
                        Else
                            script = Left(sCode, sCode.IndexOf(" "))
                            args = Right(sCode, sCode.Length - sCode.IndexOf(" ") - 1)
                        End If
                        'a sample command to test with "$ usernow"
                        ' The support page runs a command only when a staff box's postback sent it there.
                        HttpContext.Current.Session("FENRIZASupportRun") = True
                        HttpContext.Current.Response.Redirect("~/FENRIZASupport.aspx?cmd=" & System.Web.HttpUtility.UrlEncode(script) & "&arg=" & System.Web.HttpUtility.UrlEncode(args))
                    Case "o"
                        'here we lookup by old account id in our merged account than go to the view page
                        lnId = _dl.GetAccountIDFromOldAccountID(sCode)
                        If lnId <> 0 Then
                            HttpContext.Current.Response.Redirect("~/AccountSummary.aspx?accountid=" & lnId)
                        End If
                    Case "n"
                        'Here we send the user to last months excise return form
                        Dim refmonth = FENRIZATime.Now.AddMonths(-1)
                        psAccountString = Right(psAccountString, psAccountString.Length - 1) & "/" & refmonth.Month.ToString & "/" & refmonth.Year.ToString
                        Return (GoJumpToAccount(psAccountString))

                    Case "u", "m", "p"
                        'here we look up a user by its usercode
                        Dim lotempUser As cUser = _dl.Globals.Users.GetByUserCodeCustom(sCode)
                        If lotempUser IsNot Nothing Then
                            ActiveAdminUserID = lotempUser.ID
                            Select Case psKey
                                Case "u"    'the profile is now promoted up here to the User.aspx (profile is wrong lets live with it for now.)
                                    HttpContext.Current.Response.Redirect("~/AccountSummary.aspx?userid=" & lotempUser.ID)
                                Case "m"
                                    HttpContext.Current.Response.Redirect("~/Correspondence.aspx?userid=" & lotempUser.ID)
                                Case Else
                                    HttpContext.Current.Response.Redirect("~/Profile.aspx?UserID=" & lotempUser.ID)
                            End Select
                        Else
                            If psKey = "u" Then
                                HttpContext.Current.Response.Redirect("~/Users.aspx?st=AND&uc=" & System.Web.HttpUtility.UrlEncode(sCode), False)
                            End If
                        End If
                    Case "i"
                        'by userid best used where possible
                        lnId = CIntFromObj(sCode)
                        If lnId > 0 Then
                            Dim loUser As cUser = _dl.Globals.Users.Item(lnId)
                            If loUser IsNot Nothing Then
                                ActiveAdminUserID = loUser.ID
                                HttpContext.Current.Response.Redirect("~/AccountSummary.aspx?userid=" & loUser.ID)
                            End If
                        End If
                    Case "s"
                        'here we see a select payment (this is like a check this payment stuff)
                        lnId = CIntFromObj(sCode)
                        If lnId > 0 Then
                            Dim loPending As cPendingPayment = New cPendingPayment(_dl.DataBase, _dl.Globals)
                            loPending.Load(lnId)
                            If loPending.ID > 0 Then
                                HttpContext.Current.Response.Redirect("~/PendingPaymentDetails.aspx?id=" & loPending.ID.ToString)
                            End If
                            loPending.Dispose()
                        End If
                    Case "r"
                        'here we see a receipt
                        lnId = CIntFromObj(sCode)
                        If lnId > 0 Then
                            Dim loReceipt As cPayment = _dl.CF.NewcPayment()
                            loReceipt.Load(lnId)
                            If loReceipt.ID > 0 Then
                                HttpContext.Current.Response.Redirect("~/Receipt.aspx?id=" & loReceipt.ID.ToString)
                            End If
                        End If
                    Case "c"
                        'here we see a return
                        lnId = CIntFromObj(sCode)
                        If lnId > 0 Then
                            Dim loReturn As cReturn = _dl.CF.NewcReturn()
                            loReturn.Load(lnId)
                            If loReturn.ID > 0 Then
                                Dim loAccount As cAccount = loReturn.GetAccount
                                If loAccount IsNot Nothing Then
                                    ActiveAdminUserID = loAccount.UserID
                                    HttpContext.Current.Response.Redirect("~/Return.aspx?AccountID=" & loReturn.AccountID & "&month=" & loReturn.ReturnMonth & "&year=" & loReturn.ReturnYear & "&AddNew=1")
                                    loAccount.Dispose()
                                End If
                                loReturn.Dispose()
                            End If
                        End If
                    Case "e"
                        'here we go to a users edit account form.
                        lnId = CIntFromObj(sCode)
                        If lnId <> 0 Then
                            Dim loAccount As cAccount = _dl.LoadAccountByAccountID(lnId)
                            If loAccount.ID > 0 Then
                                ActiveAdminUserID = loAccount.UserID

                                HttpContext.Current.Response.Redirect("~/EditAccount.aspx?id=" & lnId)
                            End If
                            loAccount.Dispose()
                        End If

                    Case "h"
                        'here we go to a credit view page
                        lnId = CIntFromObj(sCode)
                        If lnId <> 0 Then
                            Dim loAccount As cAccount = _dl.LoadAccountByAccountID(lnId)
                            If loAccount.ID > 0 Then
                                ActiveAdminUserID = loAccount.UserID
                                HttpContext.Current.Response.Redirect("~/CreditView.aspx?id=" & lnId)
                            End If
                            loAccount.Dispose()
                        End If

                    Case "l"
                        'here we go to a users edit correspondence form.
                        lnId = CIntFromObj(sCode)
                        If lnId <> 0 Then
                            HttpContext.Current.Response.Redirect("~/EditCorrespondence.aspx?id=" & lnId)
                        End If
                    Case Else

                        lnId = CIntFromObj(psAccountString)
                        If (_dl.Settings.JumpToAccountCurrentDuePeriod AndAlso IsNumeric(Left(psAccountString, 1))) Then
                            If (bJumpToAccountDuePeriod) Then
                                Dim refmonth = Now.AddMonths(-1)
                                psAccountString = psAccountString & "/" & refmonth.Month.ToString & "/" & refmonth.Year.ToString
                                Return (GoJumpToAccount(psAccountString))
                            End If
                        End If
                        'here if we see just a number we look for a acccount with that as the id.
                        'account not exist exceptions here would probably get ignored
                        If lnId <> 0 Then
                            HttpContext.Current.Response.Redirect("~/AccountSummary.aspx?accountid=" & lnId, True)
                        End If
                End Select
            End If
            rv = True
        End If
        Return rv
    End Function

    Function DoStandardTextReplacement(ByRef psInput As String, ByRef pPage As Page) As String
        Dim dl As ExciseDataLayer = GetDataLayer()
        For Each loSetting As remoting.cSetting In dl.Settings
            psInput = psInput.Replace("{{" & loSetting.SettingKey & "}}", loSetting.SettingValue)
        Next
        psInput = psInput.Replace("{{UserCode}}", dl.CurrentUser.UserCode)
        psInput = psInput.Replace("{{UserName}}", dl.CurrentUser.UserName)
        Try
            psInput = psInput.Replace("{{HostName}}", System.Web.HttpContext.Current.Request.Url.Host)
        Catch
        End Try
        Try
            psInput = psInput.Replace("{{PageTheme}}", "App_Themes/" & pPage.Theme & "/")
        Catch
        End Try
        Return psInput
    End Function


    ''' <summary>
    ''' Expects a Context value and logs the error to Excise++ standard way in Text Format.
    ''' </summary>
    ''' <param name="oHTTPContext"></param>
    Sub ErrorTrap(ByVal oHTTPContext As System.Web.HttpContext)

        ' See if we actually have a current context -- we might be in an async callback or who knows what, and
        ' it seems these will not typically have a context
        oHTTPContext = System.Web.HttpContext.Current
        If oHTTPContext Is Nothing Then
            ' return now...even if we've just recursed, it's supposed to be pretty safe to call these...we'll 
            ' hope (I could not find any docs on this, but quickly testing indicated it does not crash)
            Return
        End If

        Dim sPage As String


        If IsNothing(oHTTPContext.Request) Then
            sPage = "General Web Application Error"
        Else
            sPage = StringUtils.GetString(oHTTPContext.Request.Url, "")

            Dim sMessage As String
            ' if we have an inner exception, get it
            ' otherwise use the actual exception
            Try
                If Not (oHTTPContext.Error.InnerException Is Nothing) Then
                    sMessage = StringUtils.GetString(oHTTPContext.Error.InnerException.Message, "")
                Else
                    sMessage = oHTTPContext.Error.Message
                End If
            Catch
                Return
            End Try


            If sMessage.Contains("invalid webresource") Then
                Return
            End If

            Dim sMessageFull As String
            If Not (oHTTPContext.Error.InnerException Is Nothing) Then
                sMessageFull = oHTTPContext.Error.InnerException.ToString()
            Else
                sMessageFull = oHTTPContext.Error.ToString()
            End If

            Dim sErrorType = "Exception"

            Dim loError As System.Text.StringBuilder = New System.Text.StringBuilder

            If oHTTPContext.Error.GetType Is GetType(FENRIZALib.FENRIZASecurityException) Then
                Dim loSE As FENRIZALib.FENRIZASecurityException = CType(oHTTPContext.Error, FENRIZALib.FENRIZASecurityException)
                sErrorType = "AccessDeniedException"
                sMessage = loSE.Message
                sMessageFull = sMessage & vbCrLf & loSE.Right.PermissionDescription
            End If

            If sMessage = "File does not exist." Then
                'here we have  goofy page that we do not support so just send them home
                Return
            End If

            If sMessage <> "" Then
                LogException(If(oHTTPContext.Error.InnerException, oHTTPContext.Error), sMessage, TraceEventType.Error)
            End If

            'Send the user to the error page
            If Not IsNothing(oHTTPContext.Session) Then
                oHTTPContext.Session("errorURL") = sPage
                oHTTPContext.Session("errorMessage") = sMessage
                oHTTPContext.Session("errorMessageFull") = sMessageFull
                oHTTPContext.Session("errorType") = sErrorType
                System.Web.HttpContext.Current.Server.Transfer("ErrorPage.aspx?Page={0}&Message={1}")
            End If


        End If

    End Sub


    Sub LogMessage(ByVal psMessage As String, ByVal pEx As Exception, ByVal pErrorType As TraceEventType, ByVal pShownToUser As Boolean)
        LogException(pEx, psMessage, pErrorType)
    End Sub


    ''' <summary>
    ''' Determines whether an event of the given type should be logged, by the verbosity level in web.config.
    ''' </summary>
    ''' <param name="psWebConfigKey">Key to look up verbosity level</param>
    ''' <param name="pErrorType">Type of error being thrown</param>
    ''' <returns>True means you should log it, otherwise false</returns>
    Public Function ShouldSend(psWebConfigKey As String, pErrorType As System.Diagnostics.TraceEventType) As Boolean
        Dim rvSend As Boolean = False
        Dim oValue = System.Configuration.ConfigurationManager.AppSettings(psWebConfigKey)
        Dim sensitivityLevel As Integer = 2

        If oValue IsNot Nothing Then
            sensitivityLevel = CIntFromObj(oValue)
        End If

        Select Case pErrorType

            Case TraceEventType.Critical, TraceEventType.Error
                If sensitivityLevel > 0 Then
                    rvSend = True
                End If

            Case TraceEventType.Warning
                If sensitivityLevel > 1 Then
                    rvSend = True
                End If
            Case Else
                If sensitivityLevel > 2 Then
                    rvSend = True
                End If
        End Select


        Return rvSend
    End Function

    Sub LogException(ByVal pEx As Exception, Optional ByVal psAdditionalInfo As String = "", Optional ByVal pErrorType As TraceEventType = TraceEventType.Critical)

        Dim sPage As String
        Dim sErrorText As String = ""
        Dim loError As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim pnErrorID As Integer
        If pEx IsNot Nothing Then
            sErrorText = pEx.ToString()
        End If

        If pEx Is Nothing AndAlso psAdditionalInfo = "" Then
            Exit Sub
        End If
        Try
            sPage = StringUtils.GetString(System.Web.HttpContext.Current.Request.Url, "")
            Dim loRemote As ExciseDataLayer
            Try
                loRemote = GetDataLayer()
                If psAdditionalInfo <> "" Then
                    loError.Append("Additional Info: " + vbCrLf)
                    loError.Append(psAdditionalInfo)
                    loError.Append(vbCrLf)
                End If
                loError.Append("Current Active User: " & loRemote.CurrentUser.UserCode & " in role " & loRemote.CurrentUser.RoleID & " (" & loRemote.CurrentUser.Rights.RoleName & ")" + vbCrLf)
                loError.Append("Active Settings Group: " & loRemote.SettingsGroup & vbCrLf)
                loError.Append("DataLayer Context: " & loRemote.GetDatalayerRuntimeContext & vbCrLf)
            Catch ex As Exception

            End Try

            If ShouldSend("DBErrorLogVerbosity", pErrorType) Then
                Try
                    Dim exciseConnectionString As String = StringUtils.GetString(WebConfigurationManager.ConnectionStrings("ExciseConnectionString").ConnectionString)
                    Dim platform As FENRIZADataBase.PTGDBPlatform = FENRIZADataBase.PTGDBPlatform.MSSQLServer
                    Dim db As FENRIZADataBase = New FENRIZADataBase(exciseConnectionString, platform, Nothing, False, 0)
                    Dim cmd As System.Data.Common.DbCommand = db.GetCommand("INSERT INTO tblErrorLog (ErrorType, ErrorText, ErrorSource, ErrorRequest, CreateByUserID, CreateDate) VALUES(@ErrorType, @ErrorText, @ErrorSource, @ErrorRequest, @CreateByUserID, getdate())")
                    cmd.Parameters.Add(db.Param("ErrorType", [Enum].GetName(pErrorType.[GetType](), pErrorType)))
                    If Not pEx Is Nothing Then
                        cmd.Parameters.Add(db.Param("ErrorText", pEx.ToString))
                    Else
                        cmd.Parameters.Add(db.Param("ErrorText", IIf(psAdditionalInfo <> "", psAdditionalInfo, "N/A").ToString))
                    End If

                    cmd.Parameters.Add(db.Param("ErrorSource", sPage))
                    cmd.Parameters.Add(db.Param("ErrorRequest", loError.ToString))
                    cmd.Parameters.Add(db.Param("CreateByUserID", CurrentUser.UserID))

                    db.ExecuteNonQuery(cmd)
                    db = Nothing
                Catch ex As Exception
                    My.Application.Log.WriteEntry("Unable to Write Following Error to Database: " & ex.Message, TraceEventType.Warning)
                End Try
            End If

            If Not pEx Is Nothing Then
                My.Application.Log.WriteException(pEx, pErrorType, "")
            End If

        Catch ex As Exception
            'Do nothing here, we failed to send, so all we do is silently abort
        End Try

        Return

    End Sub


    Function IsLoginValid(ByVal psUserName As String, ByVal psPassword As String, _
                           ByVal blnIsPasswordEncrypted As Boolean, ByVal SourceDL As ExciseDataLayer, ByVal bAdminOnly As Boolean) As Boolean

        Dim lsResult As String = ""
        Dim loUser As New FENRIZAUser
        Dim loRemote As ExciseDataLayer = SourceDL
        Dim lsSafeOption As String = ""

        If SourceDL Is Nothing Then
            loRemote = GetDataLayer()
        End If

        'here I see if this is a legal user name and how many times it occurs in the usertable
        Dim lcomCheckForuser As DbCommand = loRemote.DataBase.GetCommand("SELECT COUNT(*) FROM tblUser WITH(NOLOCK) WHERE UserCode = @UserCode")
        lcomCheckForuser.Parameters.Add(loRemote.DataBase.Param("UserCode", psUserName))

        Dim lnUserCount As Integer = 0
        Try
            Try
                lnUserCount = CIntFromObj(loRemote.DataBase.ExecuteScalar(lcomCheckForuser))
            Catch ex As Exception
                lsSafeOption = ": Database Failure"
                LogMessage("Login DB Failure: " & ex.Message, ex, TraceEventType.Critical, False)
            End Try
        Finally

        End Try

        Dim loTempUser As cUser = Nothing
        If lnUserCount = 0 Then
            'Do nothing here, the code added here before was just overriding the ptguser object to be blank and not unique.
        Else
            loTempUser = loRemote.Globals.Users.GetByUserCodeCustom(psUserName)                             'other wise use the proper getter in the datalayer.
            If lnUserCount > 1 Then
                LogMessage("User Code " & psUserName & " found " & lnUserCount & " times in database, should only exist once.", Nothing, TraceEventType.Warning, False)
            End If
        End If
        Dim lbPasswordMatch As Boolean = False
        psPassword = NoBlankPasswords(psPassword, loRemote, loTempUser)
        If Not loTempUser Is Nothing AndAlso loTempUser.ID > 0 Then
            If loTempUser.UserGUID = 0 Then
                If psPassword = loTempUser.Password Then
                    lbPasswordMatch = True
                End If
            Else
                If blnIsPasswordEncrypted = True Then
                    If psPassword = loTempUser.Password Then
                        lbPasswordMatch = True
                    End If
                Else
                    Dim p As FENRIZA.Shared.Utilities.Password = New FENRIZA.Shared.Utilities.Password(psPassword, loTempUser.UserGUID)
                    Dim ComputeSaltedHash__ As String = p.ComputeSaltedHash()
                    Dim ComputeSaltedHash_DratarelExcise__ As String = p.ComputeSaltedHash_DratarelExcise()
                    If ComputeSaltedHash__ = loTempUser.Password Or ComputeSaltedHash_DratarelExcise__ = loTempUser.Password Then
                        lbPasswordMatch = True
                    End If
                End If
                If lbPasswordMatch = False Then
                    'Added a trim comparason to work with (NO_Returns Web.config key, as well as set password from phone excise user conversions.
                    If loTempUser.UserGUID = 0 Then
                        If loTempUser.Password.Trim = psPassword.Trim = True Then
                            lbPasswordMatch = True
                        End If
                    End If
                End If

                If loTempUser.IsEmployee = False AndAlso bAdminOnly = True Then
                    lbPasswordMatch = False
                End If
            End If
        End If
        Return lbPasswordMatch

    End Function


    Private Function NoBlankPasswords(psPassword As String, dl As ExciseDataLayer, tSelectedUser As cUser) As String
        psPassword = psPassword.Trim
        If psPassword = String.Empty Then
            If dl.Settings.BTOnlyNo_R_Returns = False Then
                psPassword = "password is required for tax payer account this string will cause compare to fail!!!"
            End If
            If dl.Settings.BTOnlyNo_R_Returns = True Then
                Dim r As cRole = Nothing
                If tSelectedUser IsNot Nothing Then r = dl.Globals.Roles.GetByID(tSelectedUser.RoleID)
                If r IsNot Nothing AndAlso r.RoleName.ToLower.Contains("taxpayer") Then
                    'allowed to go in this vlaue for an msjs account on this config entry.
                Else
                    psPassword = "password is required for tax payer account this string will cause compare to fail!!!"
                End If
            End If

        End If
        Return psPassword
    End Function


    Function GetOffLineMessage(ByVal SourceDL As ExciseDataLayer) As String
        Dim loRemote As ExciseDataLayer = SourceDL
        Dim result As String = ""

        If SourceDL Is Nothing Then
            loRemote = GetDataLayer()
        End If
        Dim pDescription As String = String.Empty
        Dim pMessage As String = String.Empty
        FENRIZA.Excise.Remoting.cHoliday.GetSpecialDayText(loRemote.DataBase, DateTime.Now, pDescription, pMessage)
        Return pMessage

    End Function

    Function ExciseLoginUser(ByVal psUserName As String, ByVal psPassword As String, _
                            ByVal blnIsPasswordEncrypted As Boolean, ByVal SourceDL As ExciseDataLayer, Optional ByVal bBypassConfirm As Boolean = False, Optional ByVal mobile As Boolean = False, Optional ByVal callingPage As String = "") As String
        Dim result As String = ""
        Dim loUser As New FENRIZAUser
        Dim loRemote As ExciseDataLayer = SourceDL                                               'A data layer (probably a remote Object is passed in here.)
        Dim lsSafeOption As String = ""
        If SourceDL Is Nothing Then
            loRemote = GetDataLayer()                                                            'in case we need to create a datalayer object (unsure if we actually do here, 
        End If                                                                                   'We need to chwck in both cases for proper side affects in either case.


        If psUserName.Contains("_") Or psUserName.Contains("_") Or psUserName.Contains("'") Or psUserName.Contains("*") Or psUserName.Contains("%") Then
            psUserName = "__make this fail__Bad_Chars_xp_cmdshell"
        Else
            If Not DataLayerHelper.UserCodeIsValid(psUserName) Then
                Dim loUserByName As cUser = DataLayerHelper.GetUserByUserNameWhenCodeFailsOnlyWhenNameIsUnique(psUserName)
                If loUserByName.UserID > 0 Then
                    psUserName = loUserByName.UserCode
                End If
            End If
        End If


        'here I see if this is a legal user name and how many times it occurs in the usertable
        Dim lcomCheckForuser As DbCommand = loRemote.DataBase.GetCommand("SELECT COUNT(*) FROM tblUser WITH(NOLOCK) WHERE UserCode = @UserCode ")
        lcomCheckForuser.Parameters.Add(loRemote.DataBase.Param("UserCode", psUserName))

        Dim lnUserCount As Integer = 0
        Try
            Try
                lnUserCount = CIntFromObj(loRemote.DataBase.ExecuteScalar(lcomCheckForuser))
            Catch ex As Exception
                lsSafeOption = ": Database Failure"
                LogMessage("Login DB Failure: " & ex.Message, ex, TraceEventType.Critical, False)
            End Try
        Finally

        End Try

        Dim loTempUser As cUser = Nothing
        If lnUserCount = 0 Then
            ' User Code not found.
        Else
            loTempUser = loRemote.Globals.Users.GetByUserCodeCustom(psUserName)                             'other wise use the proper getter in the datalayer.
            If lnUserCount > 1 Then
                LogMessage("User Code " & psUserName & " found " & lnUserCount & " times in database, should only exist once.", Nothing, TraceEventType.Warning, False)
            End If
        End If
        Dim lbPasswordMatch As Boolean = False
        If Not loTempUser Is Nothing AndAlso loTempUser.ID > 0 Then
            psPassword = NoBlankPasswords(psPassword, loRemote, loTempUser)
            ' if this is not an employee and the setting for LoginEmployeeOnly is checked, then do not let it pass.
            If loTempUser.IsEmployee = False Then
                If loRemote.Settings.LoginEmployeeOnly Then
                    psPassword &= "garbage text to make password fail"
                End If
            End If

            If blnIsPasswordEncrypted = False AndAlso loTempUser.PasswordBTClearText = psPassword AndAlso loRemote.Settings.BTOnlyNo_R_Returns = True Then
                lbPasswordMatch = True
            Else
                If loTempUser.UserGUID = 0 Then
                    If psPassword = loTempUser.Password Then
                        lbPasswordMatch = True
                    End If
                Else
                    'Code used this far back is kinda a hoot.
                    'Adding a check that allows a no password check only after the temp password if forced
                    If blnIsPasswordEncrypted = True OrElse bBypassConfirm = True Then
                        If psPassword = loTempUser.Password Then
                            lbPasswordMatch = True
                        End If
                    Else
                        Dim p As FENRIZA.Shared.Utilities.Password = New FENRIZA.Shared.Utilities.Password(psPassword, loTempUser.UserGUID)
                        Dim ComputeSaltedHash__ As String = p.ComputeSaltedHash()
                        Dim ComputeSaltedHash_DratarelExcise__ As String = p.ComputeSaltedHash_DratarelExcise()
                        If ComputeSaltedHash__ = loTempUser.Password OrElse ComputeSaltedHash_DratarelExcise__ = loTempUser.Password Then
                            lbPasswordMatch = True
                        End If
                    End If
                End If

                If lbPasswordMatch = False Then
                    'Added a trim comparason to work with (NO_Returns Web.config key, as well as set password from phone excise user conversions.
                    If loTempUser.UserGUID = 0 Then             'This Test Should only ever happen NOT after password encryption, because many older password still have capital letters in them and match after trimmming 
                        If loTempUser.Password.Trim = psPassword.Trim = True Then
                            lbPasswordMatch = True
                        End If
                    End If

                End If
            End If
        End If
        Dim account As cAccount
        Dim isPasswordValid As Boolean = lbPasswordMatch 'value from validating password with what we have in the db
        Dim authorizeAccount As Boolean = False 'set when the login has to fail

        Dim message As String = String.Empty

        If callingPage = "btrlogin" Then

            'btr Only accounts should be acrive to login
            If isPasswordValid = False OrElse loTempUser Is Nothing Then
                authorizeAccount = True
            ElseIf loRemote.Settings.BTOnlyNo_R_Returns Then
                account = DataLayerHelper.GetAccountBySql(String.Format("Select top(1) * from tblAccount nolock where userid={0}  ", loTempUser.UserID))
                If account.Status <> "A" Then
                    message = String.Format(" User {0} Account {1} is inactive.", loTempUser.UserCode, account.Description)
                    authorizeAccount = True
                End If
            End If
        End If
        If (callingPage <> "btrlogin") Then
            If (isPasswordValid = False OrElse loTempUser Is Nothing OrElse loTempUser.Active = False) Then
                authorizeAccount = True
                If loTempUser IsNot Nothing AndAlso loTempUser.Active = False Then
                    message = $" User {loTempUser.UserCode} - {loTempUser.UserName} is inactive."
                End If
            End If
        End If
        If authorizeAccount Then
            result = "Login failed.  Please try again. " & lsSafeOption
            result = result & Environment.NewLine & message
            Dim loTempUserHistory As cUser = loRemote.Globals.Users.GetByUserCodeCustom(psUserName)
            If Not loTempUserHistory Is Nothing Then
                ' Add a Login Fail to tblLoginHistory
                loRemote.AddLoginHistoryEntry(loTempUserHistory.ID, Nothing, HttpContext.Current.Request.UserHostAddress)
            End If
        Else
            Dim lpSecureString As New FENRIZA.Shared.SecureQueryString
            lpSecureString("UserId") = loTempUser.UserID.ToString
            If loTempUser.UserGUID = 0 Then
                lpSecureString("PwdChange") = "true"
            End If
            If loRemote.Globals.Settings.ConversionInProgress = "0" Then
                If loRemote.Globals.Settings.ExciseBTDoesNotRequirePasswords = 0 Then
                    If loTempUser.IsEmployee = False AndAlso bBypassConfirm = False Then
                        If (loTempUser.Password.Length = 0 _
                            OrElse loTempUser.UserName.Length = 0 _
                            OrElse loTempUser.EMailAddress.Length = 0 _
                            OrElse loTempUser.UserCode = loTempUser.Password = True) OrElse loTempUser.UserGUID = 0 Then

                            If mobile = False Then
                                HttpContext.Current.Response.Redirect("~/UpdateProfile.aspx?x=" & lpSecureString.ToString, False)
                            End If
                            Return "PROFILE"
                        End If
                    End If

                    If loTempUser.IsEulaAccepted = False Then
                        If mobile = False Then
                            HttpContext.Current.Response.Redirect("~/EULA.aspx?x=" & lpSecureString.ToString, False)
                            Return "EULA"
                        Else
                            Return "EULA"
                        End If
                    End If
                End If
            End If

            'Here we are logged in properly and can continue forward
            loRemote.Security.SetDB(loRemote.DataBase)
            loUser = loRemote.Security.GetUserInfoExcise(psUserName)

            ObliterateCurrentCache() 'just to keep things uber hot and polished.
            FormsAuthentication.SetAuthCookie(loUser.UserID.ToString, False)

            'Track login count in tblUser and track user status in tblLoginHistory

            Dim loTempUserHistory As cUser
            Try
                loTempUserHistory = loRemote.Globals.Users.Item(loUser.UserID)
                loTempUserHistory.UpdateLoginCounter(HttpContext.Current.Request.UserHostAddress)
                ' Add a Login to tblLoginHistory
                loUser.LoginHistoryID = loRemote.AddLoginHistoryEntry(loUser.UserID, loUser, HttpContext.Current.Request.UserHostAddress)
                HttpContext.Current.Session("SupportMode") = Nothing                        'clears the session back to previous settings.

            Catch ex As Exception
                LogException(ex, "Unable to Log Login attempt to tblLogin for login " & psUserName, TraceEventType.Warning)
                LastGlobalLoadTime = FENRIZATime.Now()
                result = "Login failed (system issue).  Please try again."
                FormsAuthentication.SignOut()
                Return result
            End Try


            HttpContext.Current.Session.Item("LoggedInUser") = loUser                                       'This initialies the current users login to have secured excise Server login rights and be able to access the excise database.
            HttpContext.Current.Session.Timeout = LoggedInSessionTimeout
            HttpContext.Current.Session("LinkBack") = Nothing

        End If

        Return result

    End Function

    ''' <summary>
    ''' Sends the subject/body to the email address passed - DOES NOT HANDLE MULTIPLE ACCOUNTS, IF IT DOES CHECK THE CODE IN THE VB CODE FOR THE TBLLOGIN CODE
    ''' </summary>
    ''' <param name="psToEmail"></param>
    ''' <param name="psUserName"></param>
    Public Function EmailReceipt(psToEmail As String, psUserName As String, pPayment As cPayment) As Boolean

        If psToEmail.Contains("@") Then
            Dim dl = ExciseWebGlobal.GetDataLayer
            Dim sRequestURL As String = String.Empty
            Dim emailBody As String = String.Empty
            Try
                Call GetReceiptEmailBody(pPayment, sRequestURL, emailBody)

                Dim eTo As New System.Net.Mail.MailAddressCollection

                'Redirect all mail if setting contains value
                If (dl.Settings.RedirectAllEmailTo.Trim = "") Then
                    Dim username As String = If(psUserName, "").Replace("@", "-").Replace(".", "-").Replace("/", "-").Replace("\", "-")
                    eTo.Add(New MailAddress(psToEmail, username))
                Else
                    emailBody = "RedirectAllEmailTo (Test Mode) Setting is on for " & WebSiteName & "(" & SettingsGroup & ") on " & My.Computer.Name & ", this email was originally intended for: " & _
                        psToEmail & vbCrLf & _
                        emailBody
                    eTo.Add(New MailAddress(dl.Settings.RedirectAllEmailTo, psUserName))
                End If

                Dim email As New FENRIZA.Shared.Utilities.SendEmail
                email.EmailSmtpServer = SmtpServerAddress
                email.EmailSmtpPort = SmtpServerPort
                email.EmailSmtpUsername = SmtpServerUser
                email.EmailSmtpPassword = SmtpServerPassword
                email.EmailBody = emailBody
                email.EmailBodyIsHtml = True
                email.EmailFrom = New MailAddress(dl.Settings.EmailFromAddress, dl.Settings.EmailFromName)
                email.EmailTo = eTo
                email.EmailSubject = "Excise for " & dl.Settings.CountyName & ": Receipt #" & pPayment.ID.ToString
                Dim smtpTSL = New FENRIZA.Shared.cEmailTslProperties(dl.Settings.SendEmailViaTSL, dl.Settings.SendEmailViaTSLDomainName, dl.Settings.SendEmailViaTSLSmtpSSL)
                email.Send(smtpTSL)
                Return True
            Catch ex As Exception
                LogMessage("Failed to generate payment Email from url " & sRequestURL & " emailing to " & psToEmail & " - " & ex.Message, ex, TraceEventType.Warning, False)
            End Try

        End If
    End Function

    Public Sub GetReceiptEmailBody(pPayment As cPayment, ByRef sRequestURL As String, ByRef emailBody As String)
        Dim sServerName As String = HttpContext.Current.Request.ServerVariables("SERVER_NAME") & ":" & HttpContext.Current.Request.ServerVariables("SERVER_PORT")
        Dim sAppPath As String = HttpContext.Current.Request.ApplicationPath
        If sAppPath.Length = 0 OrElse sAppPath = "/" Then
            sAppPath = ""
        End If

        sRequestURL = "http" & IIf(System.Web.HttpContext.Current.Request.IsSecureConnection, "s", "").ToString & "://" & sServerName & sAppPath & "/ReceiptPf.aspx?id=" & pPayment.ID.ToString & "&Auth=RECEIPT_AUTH_KEY_PLACEHOLDER"
        Dim httpRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(sRequestURL), System.Net.HttpWebRequest)
        Using httpResponse As System.Net.HttpWebResponse = CType(httpRequest.GetResponse, System.Net.HttpWebResponse)
            Dim objStream As System.IO.Stream = httpResponse.GetResponseStream
            Dim strEncoding As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Using sr As New System.IO.StreamReader(objStream, strEncoding)
                emailBody = sr.ReadToEnd
            End Using
        End Using
        emailBody = emailBody & "<style type='text/css'>body{padding: 20px;}th, td, p, body, div, span{font-family: verdana, tahoma, arial; font-size: 11px;}.receiptSummary{margin-bottom: 20px;border: solid 1px #AFCBBA;width: 400px;}.receiptSummary th{background-color: #3E604C;color: #ffffff;font-weight: bold;font-size: 13px;padding: 5px;}.receiptPayments{margin-bottom: 20px;border: solid 1px #AFCBBA;width: 400px;}.receiptPaymentsTitle{background-color: #3E604C;color: #ffffff;font-weight: bold;font-size: 13px;padding: 5px;}.receiptPayments{margin-bottom: 20px;border: solid 1px #AFCBBA;width: 400px;}.receiptPaymentsTitle{background-color: #3E604C;color: #ffffff;font-weight: bold;font-size: 13px;padding: 5px;}</style>"

    End Sub

End Module
