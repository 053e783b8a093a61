Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.SessionState
Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting

' The staff jump box (ExciseWebGlobal.GoJumpToAccount, as the master's Go button calls it) and the
' security-level rule of editing another user's profile (CanEditAnotherUser, Profile.aspx?userid), on rows made here.
<Collection("Database")>
Public Class StaffJobTests

    Private Shared Function Insert(psSql As String, ParamArray pValues() As Object) As Integer
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(psSql & "; SELECT CAST(SCOPE_IDENTITY() AS int)", cn)
                For i = 0 To pValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, pValues(i))
                Next
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Private Shared Function NewUser(piRole As Integer) As cUser
        Dim dl = ExciseWebGlobal.GetDataLayer()
        Dim u As New cUser(dl.DataBase, dl.Globals) With {.UserCode = "staff" & Guid.NewGuid.ToString("N").Substring(0, 10), .UserName = "Staff Job Test", .RoleID = piRole, .Active = True, .UserStatus = "A", .UserType = "Owner"}
        u.Save()
        Return u
    End Function

    ' A request with a session and the data layer the site keeps for it; returns where the request was sent.
    Private Shared Function OnSite(pAction As Action(Of ExciseDataLayer)) As String
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        Dim ctx = SiteRequest.NewContext("CountyHome.aspx", dl)
        Try
            pAction(dl)
        Catch ex As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Finally
            HttpContext.Current = Nothing
        End Try
        Return If(ctx.Response.RedirectLocation, "")
    End Function

    <Theory>
    <InlineData("{acct}", "/AccountSummary.aspx?accountid={acct}")>
    <InlineData("{acct}/9/2026/AU", "/Return.aspx?AccountID={acct}&month=9&year=2026&type=AU&AddNew=1")>
    <InlineData("u{code}", "/AccountSummary.aspx?userid={user}")>
    <InlineData("m{code}", "/Correspondence.aspx?userid={user}")>
    <InlineData("p{code}", "/Profile.aspx?UserID={user}")>
    <InlineData("uNoSuchUser{acct}", "/Users.aspx?st=AND&uc=NoSuchUser{acct}")>
    <InlineData("i{user}", "/AccountSummary.aspx?userid={user}")>
    <InlineData("e{acct}", "/EditAccount.aspx?id={acct}")>
    <InlineData("h{acct}", "/CreditView.aspx?id={acct}")>
    <InlineData("l7", "/EditCorrespondence.aspx?id=7")>
    <InlineData("oJMP{user}", "/AccountSummary.aspx?accountid={acct}")>
    <InlineData("$usernow", "/FENRIZASupport.aspx?cmd=usernow&arg=")>
    Public Sub GoJumpToAccount_SendsEachCodeToItsPage(psCode As String, psExpected As String)
        Dim sUser As String = "", sCode As String = "", sAcct As String = ""
        Dim sWhere = OnSite(
            Sub(dl)
                Dim u = NewUser(3)
                Dim iAcct = Insert("INSERT INTO tblAccount (UserID, Name, Status, OldAccountID) VALUES (@p0, 'Jump Test', 'A', @p1)", u.UserID, "JMP" & u.UserID)
                sUser = u.UserID.ToString : sCode = u.UserCode : sAcct = iAcct.ToString
                ExciseWebGlobal.GoJumpToAccount(psCode.Replace("{acct}", sAcct).Replace("{code}", sCode).Replace("{user}", sUser), False)
            End Sub)
        Assert.Equal(psExpected.Replace("{acct}", sAcct).Replace("{user}", sUser), sWhere)
    End Sub

    <Theory>
    <InlineData(50, 100, False)>
    <InlineData(50, 50, True)>
    <InlineData(100, 10, True)>
    Public Sub CanEditAnotherUser_NotAHigherSecurityLevel(piEditorLevel As Integer, piTargetLevel As Integer, pbExpected As Boolean)
        Dim bResult As Boolean, sMessage As String = ""
        OnSite(
            Sub(dl)
                dl.Settings.EnableUserProfileSecurityLevels = True
                Dim tag = Guid.NewGuid.ToString("N").Substring(0, 8)
                Dim editorRole = Insert("INSERT INTO tblRole (Active, RoleName, RoleDescription, MembershipGroup, SecurityLevel) VALUES (1, @p0, 'test', '1', @p1)", "staff editor " & tag, piEditorLevel)
                Dim targetRole = Insert("INSERT INTO tblRole (Active, RoleName, RoleDescription, MembershipGroup, SecurityLevel) VALUES (1, @p0, 'test', '1', @p1)", "staff target " & tag, piTargetLevel)
                Dim editor = NewUser(editorRole)
                Dim target = NewUser(targetRole)
                ExciseWebGlobal.CurrentUser().UserID = editor.UserID
                bResult = ExciseWebGlobal.CanEditAnotherUser(target.UserID, sMessage)
            End Sub)
        Assert.Equal(pbExpected, bResult)
        Assert.Equal(pbExpected, sMessage = "")
    End Sub

    ' By membership: a taxpayer's profile (role 3, group 4) needs EditTaxPayerProfile; EditStaffProfile is for staff only.
    <Theory>
    <InlineData("EditStaffProfile", False)>
    <InlineData("EditTaxPayerProfile", True)>
    Public Sub CanEditAnotherUser_TaxpayerNeedsTaxpayerRight(psRight As String, pbExpected As Boolean)
        Dim bResult As Boolean, sMessage As String = ""
        OnSite(
            Sub(dl)
                dl.Settings.EnableUserProfileSecurityLevels = False
                Dim target = NewUser(3)
                ExciseWebGlobal.CurrentUser().UserID = NewUser(1).UserID
                ExciseWebGlobal.CurrentUser().UserType = "Employee"
                ExciseWebGlobal.CurrentUser().Rights = New FENRIZALib.FENRIZARights()
                ExciseWebGlobal.CurrentUser().Rights.Add(psRight, FENRIZALib.FENRIZARight.PermissionFull)
                bResult = ExciseWebGlobal.CanEditAnotherUser(target.UserID, sMessage)
            End Sub)
        Assert.Equal(pbExpected, bResult)
    End Sub

    ' The Duplicate Allocation button of ReturnVALBEVOEdit.aspx, for the allocation picked in its list: the new
    ' allocation carries the picked one's return, payment and amounts.
    <Fact>
    Public Sub DuplicateAllocation_NewAllocationGetsThePickedValues()
        Dim sTag = Guid.NewGuid.ToString("N").Substring(0, 10)
        Dim iSource As Integer
        OnSite(
            Sub(dl)
                ExciseWebGlobal.CurrentUser().UserType = "Employee"
                iSource = Insert("INSERT INTO tblPaymentAllocation (ReturnID, PaymentID, TotalApplied, PaymentApplied, PriorCredit, Status, Comment) VALUES (-7, -8, 25, 25, 3, 'OK', @p0)", sTag)
                Dim page As New ReturnVALBEVOEdit()
                Dim list As New Web.UI.WebControls.DropDownList()
                list.Items.Add(iSource.ToString())
                Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
                GetType(ReturnVALBEVOEdit).GetProperty("idPASelectPaymentAllocationId", flags).SetValue(page, list)
                GetType(ReturnVALBEVOEdit).GetMethod("idDuplicateAllocation_Click", flags).Invoke(page, {Nothing, EventArgs.Empty})
            End Sub)
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand("SELECT ReturnID, PaymentID, TotalApplied, PriorCredit FROM tblPaymentAllocation WHERE Comment = @p0 AND PaymentAllocationID <> @p1", cn)
                cmd.Parameters.AddWithValue("@p0", sTag)
                cmd.Parameters.AddWithValue("@p1", iSource)
                Using rd = cmd.ExecuteReader()
                    Assert.True(rd.Read())
                    Assert.Equal({-7D, -8D, 25D, 3D}, {CDec(rd(0)), CDec(rd(1)), CDec(rd(2)), CDec(rd(3))})
                End Using
                cmd.CommandText = "DELETE FROM tblPaymentAllocation WHERE Comment = @p0"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' The audit grid of a record (admin/ViewAuditLog.aspx?table=tblUser&rowid=): a field a save emptied
    ' shows empty, and the fields after it keep their own values.
    <Fact>
    Public Sub ViewAuditLog_EmptiedField_LaterFieldsKeepTheirValues()
        Dim rows As String() = Nothing
        OnSite(
            Sub(dl)
                Dim u = NewUser(3)
                u.Address2 = "Suite 1"
                u.Save()
                u.Address2 = ""
                u.Fax = "5550199"
                u.Save()
                rows = New ViewAuditLog().GetAuditDataOriginal("tblUser", u.UserID).Rows.Cast(Of DataRow).Select(Function(r) r("Field").ToString & "=" & r("ChangedTo").ToString).ToArray()
            End Sub)
        Assert.Contains("Address2=", rows)
        Assert.Contains("Fax=5550199", rows)
    End Sub

    Private Const AnyMember = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance

    ' A page run as the site would for a staff user of the role and with only the rights given, on a request with the
    ' query given: the controls named get fresh ones, then the handlers named run. Returns the controls by name.
    Private Shared Function AsStaff(Of T As Web.UI.Page)(piRole As Integer, psQuery As String, psRights As String(), psControls As String(), ParamArray psHandlers() As String) As Dictionary(Of String, Object)
        Dim controls As New Dictionary(Of String, Object)
        OnSite(
            Sub(dl)
                HttpContext.Current.RewritePath("/CountyHome.aspx", "", psQuery)
                ExciseWebGlobal.CurrentUser().UserType = "Employee"
                ExciseWebGlobal.CurrentUser().RoleID = piRole
                ExciseWebGlobal.CurrentUser().Rights = New FENRIZALib.FENRIZARights()
                For Each sRight In psRights
                    ExciseWebGlobal.CurrentUser().Rights.Add(sRight, FENRIZALib.FENRIZARight.PermissionFull)
                Next
                Dim page As T = Activator.CreateInstance(Of T)()
                page.AppRelativeVirtualPath = "~/CountyHome.aspx"
                For Each f In GetType(Web.UI.Page).GetFields(AnyMember)
                    For Each o As Object In {HttpContext.Current, HttpContext.Current.Request, HttpContext.Current.Response}
                        If f.FieldType Is o.GetType() Then f.SetValue(page, o)
                    Next
                Next
                For Each sControl In psControls
                    Dim prop = GetType(T).GetProperty(sControl, AnyMember)
                    controls(sControl) = Activator.CreateInstance(prop.PropertyType)
                    controls(sControl).Page = page
                    prop.SetValue(page, controls(sControl))
                Next
                For Each sHandler In psHandlers
                    Dim m = GetType(T).GetMethod(sHandler, AnyMember)
                    m.Invoke(page, {Nothing, If(m.GetParameters()(1).ParameterType Is GetType(EventArgs), EventArgs.Empty, Nothing)})
                Next
            End Sub)
        Return controls
    End Function

    Private Shared Function Scalar(psSql As String) As String
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(psSql, cn)
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' EditTaxAuthority.aspx's Create New, for staff who may open the admin editors (ViewAdminEditor) but not edit (AdminEditor).
    <Fact>
    Public Sub EditTaxAuthority_CreateNew_ViewRightOnly_AddsNoRow()
        Dim sBefore = Scalar("SELECT COUNT(*) FROM tblTaxAuthority")
        AsStaff(Of EditTaxAuthority)(4, "", {"ViewAdminEditor"}, {"grvItems", "btnCreateNew"}, "btnCreateNew_Click")
        Assert.Equal(sBefore, Scalar("SELECT COUNT(*) FROM tblTaxAuthority"))
    End Sub

    ' EditQueries.aspx: Edit on a query that has no fields yet, then New Sub Item: the button shows and the query gets its first field.
    <Fact>
    Public Sub EditQueries_QueryWithoutFields_NewSubItemAddsTheFirst()
        Dim sTag = "Q" & Guid.NewGuid.ToString("N").Substring(0, 10), bShown As Boolean
        Dim iQuery = Insert("INSERT INTO tblQuery (QueryKey, Description, QueryType, QueryText) VALUES (@p0, 'test', @p0, 'SELECT 1')", sTag)
        Dim controls As New Dictionary(Of String, Object)
        OnSite(
            Sub(dl)
                Dim page As New EditQueries()
                For Each sControl In {"ddlGroups", "grvItems", "grdSubItems", "lblQF", "btnNewSubItem"}
                    Dim prop = GetType(EditQueries).GetProperty(sControl, AnyMember)
                    controls(sControl) = Activator.CreateInstance(prop.PropertyType)
                    prop.SetValue(page, controls(sControl))
                Next
                controls("ddlGroups").Items.Add(sTag)
                controls("grvItems").DataKeyNames = {"QueryID"}
                GetType(EditQueries).GetMethod("grvItems_RowEditing", AnyMember).Invoke(page, {Nothing, New Web.UI.WebControls.GridViewEditEventArgs(0)})
                bShown = controls("btnNewSubItem").Visible
                GetType(EditQueries).GetMethod("btnNewSubItem_Click", AnyMember).Invoke(page, {Nothing, EventArgs.Empty})
            End Sub)
        Dim sFields = Scalar("SELECT COUNT(*) FROM tblQueryField WHERE QueryID = " & iQuery)
        Scalar("DELETE FROM tblQueryField WHERE QueryID = " & iQuery)
        Scalar("DELETE FROM tblQuery WHERE QueryID = " & iQuery)
        Assert.True(bShown)
        Assert.Equal("1", sFields)
    End Sub

    ' ErrorLog.aspx?raw=... for staff who are not administrators: the grid shows the error log, not the query's result.
    <Fact>
    Public Sub ErrorLog_Raw_StaffNotAdministrator_ShowsTheErrorLog()
        Dim controls = AsStaff(Of ErrorLog)(4, "raw=SELECT%201%20AS%20Marker", {}, {"rgResults", "divError"}, "Page_Load", "rgResults_NeedDataSource")
        Assert.Equal("ErrorLogID", DirectCast(controls("rgResults").DataSource, DataSet).Tables(0).Columns(0).ColumnName)
    End Sub

    ' rise.aspx?save=1 (the Save File link, which CreateRISEReport enables) for staff without that right.
    <Fact>
    Public Sub Rise_Save_WithoutCreateRISEReport_KeepsTheLastRun()
        Scalar("UPDATE tblSetting SET SettingValue = '2020-01-01' WHERE SettingKey = 'RiseLastRun'")
        AsStaff(Of Rise)(4, "save=1", {"ViewRISE"}, {"wcdRiseStart", "litOutput", "btnGenerate", "hlSaveFile", "btnUploadDOR"}, "Page_Load")
        Assert.Equal("2020-01-01", Scalar("SELECT SettingValue FROM tblSetting WHERE SettingKey = 'RiseLastRun'"))
    End Sub

    ' FENRIZASupport.aspx?cmd=supportmode followed as a link by an administrator: the box is filled, the command waits for Run.
    <Fact>
    Public Sub FENRIZASupport_CommandByLink_OnlyFillsTheBox()
        Dim controls = AsStaff(Of FENRIZASupport)(1, "cmd=supportmode&arg=", {}, {"divCommandInput", "ltlNoAccess", "btnRun", "txtCommand", "lblCommand", "lblArgs", "litResults"}, "Page_Load")
        Assert.Equal("$supportmode ", controls("txtCommand").Text)
        Assert.Equal("", controls("litResults").Text)
    End Sub

    ' Return.aspx's Save Extra Fee (ReturnEntry.SaveReturnDataXtraFeeOnly) on a paid return, which can't be edited:
    ' the error is shown and the return keeps its fees and status.
    <Fact>
    Public Sub ReturnEntry_SaveXtraFee_PaidReturn_KeepsTheReturn()
        Dim iReturn As Integer
        OnSite(
            Sub(dl)
                ExciseWebGlobal.CurrentUser().UserType = "Employee"
                Dim bOnlyNoR = dl.Settings.BTOnlyNo_R_Returns, sCounty = dl.Settings.CountyName
                dl.Settings.BTOnlyNo_R_Returns = True
                dl.Settings.CountyName = "Volusia"
                Dim iAcct = Insert("INSERT INTO tblAccount (UserID, Name, Status) VALUES (@p0, 'Extra Fee Test', 'A')", NewUser(3).UserID)
                iReturn = Insert("INSERT INTO tblReturn (AccountID, ReturnYear, ReturnMonth, ReturnType, Status) VALUES (@p0, 2026, 1, 'R', 'P')", iAcct)
                Dim ctl As New ReturnEntry()
                ctl.ReturnClass = New cReturn(dl.DataBase, dl.Globals)
                ctl.ReturnClass.Load(iReturn)
                Dim controls As New Dictionary(Of String, Object)
                For Each sControl In {"litInfoMessage", "ddlFee4", "txtFee4Description", "txtFee4", "ddlFee5", "txtFee5Description", "txtFee5"}
                    Dim prop = GetType(ReturnEntry).GetProperty(sControl, AnyMember)
                    controls(sControl) = Activator.CreateInstance(prop.PropertyType)
                    prop.SetValue(ctl, controls(sControl))
                Next
                controls("ddlFee4").Items.Add("HW")
                controls("txtFee4").ValueDecimal = 25D
                ctl.SaveReturnDataXtraFeeOnly()
                dl.Settings.BTOnlyNo_R_Returns = bOnlyNoR
                dl.Settings.CountyName = sCounty
            End Sub)
        Assert.Equal("0 P", Scalar("SELECT CONCAT(CAST(Fee4Amount AS int), ' ', Status) FROM tblReturn WHERE ReturnID = " & iReturn))
    End Sub

    ' Return.aspx?AddNew=1 without an account, as staff open it to pick one: the return message renders with no return.
    <Fact>
    Public Sub ReturnEntry_ReturnMessage_NoReturnYet_Renders()
        Dim args As Object() = {"Enter the amounts"}
        OnSite(Sub(dl) GetType(ReturnEntry).GetMethod("InsReturnMessage_PreRenderContent", AnyMember).Invoke(New ReturnEntry(), args))
        Assert.Equal("Enter the amounts", args(0))
    End Sub

    ' Return.aspx?addnew=1 when a taxpayer picks an account before a period: the account is valid but no return is
    ' loaded, so the calculation script, which reads the return's rates, is withheld.
    <Fact>
    Public Sub ReturnEntry_AccountPickedNoReturnYet_WithholdsTheScript()
        Dim pnl As New Web.UI.WebControls.Panel()
        OnSite(
            Sub(dl)
                Dim page As New Web.UI.Page(), master As New PlainMaster()
                master.Controls.Add(New Web.UI.HtmlControls.HtmlGenericControl("body") With {.ID = "BodyMaster"})
                For Each f In GetType(Web.UI.Page).GetFields(AnyMember)
                    If f.Name = "masterPageFile" Then f.SetValue(page, "~/ExciseMaster.Master")
                    If f.Name = "masterPage" Then f.SetValue(page, master)
                Next
                Dim picker As New PropertyAccountPicker()
                GetType(PropertyAccountPicker).GetField("_ValidCoupon", AnyMember).SetValue(picker, True)
                Dim ctl As New ReturnEntry() With {.Page = page}
                GetType(ReturnEntry).GetProperty("PropertyAccount", AnyMember).SetValue(ctl, picker)
                GetType(ReturnEntry).GetProperty("pnlJavaScript", AnyMember).SetValue(ctl, pnl)
                ctl.HandlePreRenderIssues()
            End Sub)
        Assert.False(pnl.Visible)
    End Sub

    ' ReturnMobile.aspx?addnew=1 when a taxpayer picks an account before a period: on that postback the page has no
    ' account yet, so, as Return.aspx, it binds no blank return to the entry control (whose postback restyling reads the
    ' return's account), and the calculation script is withheld once the picker holds the account.
    <Fact>
    Public Sub ReturnEntryMobile_AccountPickedNoReturnYet_BindsNoReturnAndWithholdsTheScript()
        Dim ctl As New ReturnEntryMobile(), pnl As New Web.UI.WebControls.Panel()
        OnSite(
            Sub(dl)
                HttpContext.Current.RewritePath("/ReturnMobile.aspx", "", "addnew=1")
                ExciseWebGlobal.CurrentUser().Rights = New FENRIZALib.FENRIZARights()
                ExciseWebGlobal.CurrentUser().Rights.Add("CreateReturns", FENRIZALib.FENRIZARight.PermissionFull)
                Dim page As New _ReturnMobile(), master As New PlainMaster(), picker As New PropertyAccountPickerMobile(), periods As New ReturnPickerMobile()
                master.Controls.Add(New Web.UI.HtmlControls.HtmlGenericControl("body") With {.ID = "BodyMaster"})
                For Each f In GetType(Web.UI.Page).GetFields(AnyMember)
                    If f.Name = "masterPageFile" Then f.SetValue(page, "~/ExciseMaster.Master")
                    If f.Name = "masterPage" Then f.SetValue(page, master)
                    If f.Name = "isPostBack" Then f.SetValue(page, True)
                    If f.FieldType Is GetType(HttpRequest) Then f.SetValue(page, HttpContext.Current.Request)
                    If f.FieldType Is GetType(HttpResponse) Then f.SetValue(page, HttpContext.Current.Response)
                Next
                ' Every control of the page, the entry control and its pickers is a fresh one; then they are put together.
                For Each o As Object In {page, ctl, picker, periods}
                    For Each prop In o.GetType().GetProperties(AnyMember Or Reflection.BindingFlags.DeclaredOnly).Where(Function(pp) pp.CanWrite AndAlso GetType(Web.UI.Control).IsAssignableFrom(pp.PropertyType))
                        prop.SetValue(o, Activator.CreateInstance(prop.PropertyType))
                    Next
                Next
                ctl.Page = page
                GetType(PropertyAccountPickerMobile).GetProperty("ReturnPicker1", AnyMember).SetValue(picker, periods)
                GetType(ReturnEntryMobile).GetProperty("PropertyAccount", AnyMember).SetValue(ctl, picker)
                GetType(ReturnEntryMobile).GetProperty("pnlJavaScript", AnyMember).SetValue(ctl, pnl)
                GetType(_ReturnMobile).GetProperty("ReturnEntry1", AnyMember).SetValue(page, ctl)
                GetType(_ReturnMobile).GetField("_AddNew", AnyMember).SetValue(page, True)
                page.LoadAccountData()
                GetType(PropertyAccountPickerMobile).GetField("_ValidCoupon", AnyMember).SetValue(picker, True)
                ctl.HandlePreRenderIssues()
            End Sub)
        Assert.Null(ctl.ReturnClass)
        Assert.False(pnl.Visible)
    End Sub

    ' A master page for a page run here: the title-bar settings a page makes are kept and shown nowhere.
    Private Class PlainMaster
        Inherits Web.UI.MasterPage
        Implements IMasterPage
        Public Property TitleBarIconSkin As String Implements IMasterPage.TitleBarIconSkin
        Public ReadOnly Property TitleBar As IUserTitleBar Implements IMasterPage.TitleBar
        Public ReadOnly Property GoClicked As Boolean Implements IMasterPage.GoClicked
        Public Property ShowAdminUser As Boolean Implements IMasterPage.ShowAdminUser
    End Class

    ' SearchAccounts.aspx for a staff user in a session of its own, with fresh controls and the payment frequencies
    ' All, M, Q and A (the one given picked); the handlers named run. Returns the payment frequency then selected.
    Private Shared Function SearchAccountsFrequency(psPicked As String, ParamArray psHandlers() As String) As String
        Dim sSelected As String = ""
        OnSite(
            Sub(dl)
                ExciseWebGlobal.CurrentUser().UserType = "Employee"
                Dim page As New SearchAccounts()
                For Each f In GetType(Web.UI.Page).GetFields(AnyMember)
                    For Each o As Object In {HttpContext.Current, HttpContext.Current.Request, HttpContext.Current.Response}
                        If f.FieldType Is o.GetType() Then f.SetValue(page, o)
                    Next
                    If f.Name = "masterPageFile" Then f.SetValue(page, "~/ExciseMaster.Master")
                    If f.Name = "masterPage" Then f.SetValue(page, New PlainMaster())
                Next
                For Each prop In GetType(SearchAccounts).GetProperties(AnyMember).Where(Function(p) p.CanWrite AndAlso p.PropertyType.Namespace = "System.Web.UI.WebControls")
                    prop.SetValue(page, Activator.CreateInstance(prop.PropertyType))
                Next
                Dim ddl As Web.UI.WebControls.DropDownList = GetType(SearchAccounts).GetProperty("ddlPaymentFrequency", AnyMember).GetValue(page)
                ddl.Items.AddRange({New Web.UI.WebControls.ListItem("All", "ALL"), New Web.UI.WebControls.ListItem("M"), New Web.UI.WebControls.ListItem("Q"), New Web.UI.WebControls.ListItem("A")})
                ddl.SelectedValue = psPicked
                For Each sHandler In psHandlers
                    GetType(SearchAccounts).GetMethod(sHandler, AnyMember).Invoke(page, {Nothing, EventArgs.Empty})
                Next
                sSelected = ddl.SelectedValue
            End Sub)
        Return sSelected
    End Function

    ' SearchAccounts.aspx: a user searches by payment frequency Q and gets Q back; another user who then opens the
    ' page gets All.
    <Fact>
    Public Sub SearchAccounts_FrequencySearched_StaysWithThatUser()
        Assert.Equal("Q", SearchAccountsFrequency("Q", "btnSearch_Click", "Page_PreRender"))
        Assert.Equal("ALL", SearchAccountsFrequency("ALL", "Page_PreRender"))
    End Sub

    ' SearchAccounts.aspx?an=...&c=XIN, then Export To Excel Custom (query AccountExport / Export): the export holds the
    ' account of community XIN the search found, not the one of another community.
    <Fact>
    Public Sub SearchAccounts_CustomExport_KeepsToTheSearchedCommunity()
        Dim sTag = Guid.NewGuid.ToString("N").Substring(0, 10), output As New IO.MemoryStream()
        Dim iQuery = Insert("INSERT INTO tblQuery (QueryKey, Description, QueryType, QueryText) VALUES ('AccountExport', 'test', 'Export', 'SELECT tblAccount.Name FROM tblAccount INNER JOIN tblUser ON tblUser.UserID = tblAccount.UserID')")
        OnSite(
            Sub(dl)
                Dim u = NewUser(3)
                Insert("INSERT INTO tblAccount (UserID, Name, Status, Community) VALUES (@p0, @p1, 'A', 'XIN')", u.UserID, sTag & "In")
                Insert("INSERT INTO tblAccount (UserID, Name, Status, Community) VALUES (@p0, @p1, 'A', 'XOUT')", u.UserID, sTag & "Out")
                HttpContext.Current.RewritePath("/SearchAccounts.aspx", "", "c=XIN&an=" & sTag)
                HttpContext.Current.Response.Filter = output
                Dim page As New SearchAccounts()
                For Each f In GetType(Web.UI.Page).GetFields(AnyMember)
                    For Each o As Object In {HttpContext.Current, HttpContext.Current.Request, HttpContext.Current.Response}
                        If f.FieldType Is o.GetType() Then f.SetValue(page, o)
                    Next
                Next
                For Each f In GetType(SearchAccounts).GetFields(AnyMember).Where(Function(p) p.FieldType.Namespace = "System.Web.UI.WebControls")
                    f.SetValue(page, Activator.CreateInstance(f.FieldType))
                Next
                Dim info As New PagingResultsInfo()
                For Each f In GetType(PagingResultsInfo).GetFields(AnyMember).Where(Function(p) p.FieldType.Namespace = "System.Web.UI.HtmlControls")
                    f.SetValue(info, Activator.CreateInstance(f.FieldType))
                Next
                GetType(SearchAccounts).GetField("_PagingResultsInfo1", AnyMember).SetValue(page, info)
                DirectCast(GetType(SearchAccounts).GetField("_ddlCommunity", AnyMember).GetValue(page), Web.UI.WebControls.DropDownList).Items.Add("XIN")
                GetType(SearchAccounts).GetMethod("lnkExportToExcelCustom_Click", AnyMember).Invoke(page, {Nothing, EventArgs.Empty})
                HttpContext.Current.Response.Flush()
            End Sub)
        Scalar("DELETE FROM tblQuery WHERE QueryID = " & iQuery)
        Dim sExport = Text.Encoding.UTF8.GetString(output.ToArray())
        Assert.Contains(sTag & "In", sExport)
        Assert.DoesNotContain(sTag & "Out", sExport)
    End Sub

    ' Reports.aspx's Run after a new date is typed in the first of the report's two date boxes (query 2): the report
    ' gets the date typed.
    <Fact>
    Public Sub SearchFields_Run_TakesTheValuesTyped()
        Dim sName As String = "", sValue As String = ""
        OnSite(
            Sub(dl)
                Dim ctl As New controls_SearchParameters()
                For Each sControl In {"phEntryTable", "CollapseStart", "btnSearch"}
                    Dim prop = GetType(controls_SearchParameters).GetProperty(sControl, AnyMember)
                    prop.SetValue(ctl, Activator.CreateInstance(prop.PropertyType))
                Next
                ctl.QueryID = 2
                ctl.BuildFieldItems()
                Dim picker = GetType(controls_SearchParameters).GetProperty("phEntryTable", AnyMember).GetValue(ctl).Controls(0).Rows(0).Cells(1).Controls(0)
                picker.SelectedDate = #1/2/2020#
                sName = CStr(picker.ID).Split("_"c).Last
                GetType(controls_SearchParameters).GetMethod("btnSearch_Click", AnyMember).Invoke(ctl, {Nothing, EventArgs.Empty})
                sValue = ctl.FieldValues(sName).FieldValue
            End Sub)
        Assert.Equal(#1/2/2020#, CDate(sValue))
    End Sub

    ' The search control of a List query made here, whose text fields have the names given, built with its boxes.
    Private Shared Function SearchFieldsBuilt(ParamArray psFields() As String) As controls_SearchParameters
        Dim iQuery = Insert("INSERT INTO tblQuery (QueryKey, Description, QueryType, QueryText) VALUES (@p0, 'Search fields test', 'List', 'SELECT a.AccountID FROM tblAccount a')", "fields" & Guid.NewGuid.ToString("N").Substring(0, 8))
        For Each sField In psFields
            Insert("INSERT INTO tblQueryField (QueryID, FieldName, FieldQuestion, FieldType, Required, WildCardSearch) VALUES (@p0, @p1, @p1, 'string', 0, 0)", iQuery, sField)
        Next
        Dim ctl As New controls_SearchParameters()
        For Each sControl In {"phEntryTable", "CollapseStart", "btnSearch"}
            Dim prop = GetType(controls_SearchParameters).GetProperty(sControl, AnyMember)
            prop.SetValue(ctl, Activator.CreateInstance(prop.PropertyType))
        Next
        ctl.QueryID = iQuery
        ctl.BuildFieldItems()
        Return ctl
    End Function

    ' List.aspx with a query of two text boxes: a status typed in the first box, not the last one built, is taken
    ' when that box reports its change.
    <Fact>
    Public Sub SearchFields_FirstOfTwoBoxesChanged_TakesTheValueTyped()
        Dim sValue As String = ""
        OnSite(
            Sub(dl)
                Dim ctl = SearchFieldsBuilt("Status", "Community")
                Dim box = GetType(controls_SearchParameters).GetProperty("phEntryTable", AnyMember).GetValue(ctl).Controls(0).Rows(0).Cells(1).Controls(0)
                box.Text = "N"
                GetType(Web.UI.WebControls.TextBox).GetMethod("OnTextChanged", AnyMember).Invoke(box, {EventArgs.Empty})
                sValue = ctl.FieldValues("Status").FieldValue
            End Sub)
        Assert.Equal("N", sValue)
    End Sub

    ' Search on a query whose field is named Acct_Status: the status typed is that field's value.
    <Fact>
    Public Sub SearchFields_FieldNameWithUnderscore_TakesTheValueTyped()
        Dim sValue As String = ""
        OnSite(
            Sub(dl)
                Dim ctl = SearchFieldsBuilt("Acct_Status")
                GetType(controls_SearchParameters).GetProperty("phEntryTable", AnyMember).GetValue(ctl).Controls(0).Rows(0).Cells(1).Controls(0).Text = "N"
                GetType(controls_SearchParameters).GetMethod("btnSearch_Click", AnyMember).Invoke(ctl, {Nothing, EventArgs.Empty})
                sValue = ctl.FieldValues("Acct_Status").FieldValue
            End Sub)
        Assert.Equal("N", sValue)
    End Sub

End Class

' A request to a page of the site's folder, with a session, as the host would give it (Server.MapPath, Redirect).
Friend Module SiteRequest

    Private ReadOnly SiteFolder As String = FindSite()

    Private Function FindSite() As String
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until IO.File.Exists(IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb", "web.config"))
            dir = dir.Parent
        Loop
        Dim sSite As String = IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb") & IO.Path.DirectorySeparatorChar
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", sSite)
        Return sSite
    End Function

    Private Class PageRequest
        Inherits Hosting.SimpleWorkerRequest
        Public Sub New(psPage As String)
            MyBase.New("/", SiteFolder, psPage, "", New IO.StringWriter())
        End Sub
        Public Overrides Function MapPath(path As String) As String
            Return IO.Path.Combine(SiteFolder, If(path, "").TrimStart("~"c, "/"c))
        End Function
    End Class

    ' The data layer is the one the site keeps for the request, already current with the site's globals.
    Public Function NewContext(psPage As String, pDataLayer As ExciseDataLayer) As HttpContext
        Dim ctx As New HttpContext(New PageRequest(psPage))
        SessionStateUtility.AddHttpSessionStateToContext(ctx, New HttpSessionStateContainer("site", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = ctx
        ' The settings group web.config gives the site, which GetDataLayer reads from the app settings.
        Dim settings = Global.System.Configuration.ConfigurationManager.AppSettings
        If String.IsNullOrEmpty(settings("SettingGroup")) Then
            GetType(Collections.Specialized.NameObjectCollectionBase).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).First(Function(f) f.FieldType Is GetType(Boolean) AndAlso f.Name.ToLower.Contains("readonly")).SetValue(settings, False)
            settings("SettingGroup") = "Default"
        End If
        ctx.Items("DL_Main") = pDataLayer
        pDataLayer.LastGlobalLoadTime = ExciseWebGlobal.LastGlobalLoadTime
        ' Loaded now, while the settings group is known; GetDataLayer keeps the loaded settings.
        pDataLayer.Settings.ToString()
        Return ctx
    End Function

End Module
