' Opens one bank account record for editing in the CheckingAccountEntry1 control. First it decides
' whose accounts are in scope. An employee can take any user from "userid" or else falls back to
' the active admin user. A sub-user works on the parent's accounts. Anyone else works on their
' own. The "aid" query value is required. The account must pass a rights check, a status check and
' an ownership check before it reaches the control. Every outcome the control reports sends the
' browser back to ViewBankAccounts for the same user.
Option Compare Text
Imports FENRIZA.Excise.Remoting
Partial Class EditBankInformationMobile
    Inherits ExcisePage
    Dim _UserID As Integer = 0
    Dim _AccountInfoID As Integer = 0

    Dim mUserInfo As cUser = Nothing
    Dim mAccountInfo As cAccountInfo = Nothing
    Dim mCurrentUser As FENRIZALib.FENRIZAUser
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Call InitPage()
    End Sub
    Public Sub InitPage()
        Dim tDL = DataLayer
        ' Anonymous visitors never get past this point.
        If tDL.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        If IsEmployee() Then
            _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("userid"))
            If _UserID = 0 Then
                ' If an employee gives no userid, the page works on the admin user they are
                ' currently acting as.
                _UserID = ExciseWebGlobal.ActiveAdminUserID
            End If
        End If
        If _UserID = 0 Then
            mCurrentUser = ExciseWebGlobal.CurrentUser
            ' The IsEmployee test stops an employee who is also a sub-user from being redirected
            ' to a parent account.
            If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso (Not IsEmployee()) Then
                _UserID = ExciseWebGlobal.CurrentUser.ParentId
            Else
                _UserID = mCurrentUser.UserID
            End If
        End If
        _AccountInfoID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("aid"))
        ' If aid is missing or non-numeric it converts to 0, so the page returns to the account
        ' list. As a result, the InitNew branch below is reached only for a negative aid.
        If _AccountInfoID = 0 Then
            Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
            Exit Sub
        End If

        mCurrentUser = ExciseWebGlobal.CurrentUser
        hlReturnProfile.NavigateUrl = "~/Profile.aspx?userid=" & _UserID
        hlReturnToList.NavigateUrl = "~/ViewBankAccounts.aspx?userid=" & _UserID
        If mCurrentUser Is Nothing Then
            Server.Transfer("~/login.aspx")
            Exit Sub
        End If

        ' The user record is fetched only on the first request, so on postbacks mUserInfo stays
        ' Nothing.
        If Not IsPostBack Then
            mUserInfo = tDL.Globals.Users.Item(_UserID)
        End If
        If Not DataLayer.RightsCanViewBankInfo(_UserID) Then
            ' The denied attempt is logged with both user codes, using "Unknown" where a code
            ' cannot be resolved.
            ExciseWebGlobal.LogMessage("User " & DataLayer.GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " tried to access Edit Bank Account Info of " & DataLayer.GetUserCodeString(_UserID, "Unknown") & " and settings/rights do not allow this.", Nothing, TraceEventType.Information, False)
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If
        mAccountInfo = New cAccountInfo(tDL.DataBase, Globals)
        If _AccountInfoID > 0 Then
            mAccountInfo.Load(_AccountInfoID)
            ' If Load leaves ID at zero or below, no matching account exists, so the page returns
            ' to the list.
            If mAccountInfo.ID <= 0 Then
                hlReturnProfile.NavigateUrl = "~/Profile.aspx?userid=" & _UserID
                Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
                Exit Sub
            End If

            ' Accounts with status "I" can be opened only in support mode.
            If mAccountInfo.Status = "I" AndAlso Not InSupportMode Then
                Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
                Exit Sub
            End If
            ' This stops one user's aid from opening another user's account by editing the query
            ' string.
            If Not mAccountInfo.UserID = _UserID Then
                Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
            End If
        Else
            mAccountInfo.InitNew(_UserID)
        End If

        ' This runs on every request so the control holds the account when it raises its events on
        ' postback.
        CheckingAccountEntry1.InitControl(mAccountInfo)
    End Sub

    Private Sub CheckingAccountEntry1_AccountInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckingAccountEntry1.AccountInfoChanged
        Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
    End Sub

    Private Sub CheckingAccountEntry1_CancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckingAccountEntry1.CancelPressed
        Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
    End Sub
    Private Sub CheckingAccountEntry1_AccountInfoDeleted(sender As Object, e As EventArgs) Handles CheckingAccountEntry1.AccountInfoDeleted
        Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
    End Sub
End Class
