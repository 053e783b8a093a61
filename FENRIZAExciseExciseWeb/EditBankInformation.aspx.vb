Option Compare Text

''' <summary>
''' Opens one of a user's bank accounts in the CheckingAccountEntry1 control for editing. Access is
''' limited to signed-in users with rights to that user's bank information. InitPage resolves the
''' target user, requires an "aid" account id, loads that account and checks it, then hands it to
''' the control. Every failed check redirects, usually back to the bank account list. The control's
''' save, cancel and delete events all return to that list for the same user.
''' </summary>
Public Class EditBankInformation
   Inherits ExcisePage


#Region " Private Variables "
   Private _UserID As Integer = 0
   Private _AccountInfoID As Integer = 0
   Private mUserInfo As Remoting.cUser = Nothing    ' Instance of User Object
   Private mAccountInfo As Remoting.cAccountInfo = Nothing
   Private mCurrentUser As FENRIZALib.FENRIZAUser
#End Region


#Region " Methods "

   Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
      InitPage()
   End Sub

   Protected Sub Page_PreInit(sender As Object, e As System.EventArgs) Handles Me.PreInit
      If BrowserIsMobile() Then
         Response.Redirect("~/EditBankInformationMobile.aspx?" & Request.QueryString.ToString(), True)
      End If
   End Sub

   Public Sub InitPage()

      With DataLayer
         If .CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
         End If

         If IsEmployee() Then
            _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("userid"))
            ' An employee's target user comes from the query string first, then from the admin
            ' user last chosen in the session.
            If _UserID = 0 Then _UserID = ExciseWebGlobal.ActiveAdminUserID       ' If no UserID was passed in then try the last one selected (stored in session).
         End If
         If _UserID = 0 Then     ' If still not set then either no active user was set (this was the first page hit) or we are not admin; in which case get our userID
            mCurrentUser = ExciseWebGlobal.CurrentUser
            ' A sub-user who is not an employee acts on the parent account's banking.
            If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not Me.IsEmployee() Then
               _UserID = ExciseWebGlobal.CurrentUser.ParentId
            Else
               _UserID = mCurrentUser.UserID
            End If
         End If

         _AccountInfoID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("aid"))
         ' A missing or non-numeric "aid" gives 0, so the visitor is sent to the account list
         ' instead of a new-account form.
         If _AccountInfoID = 0 Then
            Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
            Exit Sub
         End If

         mCurrentUser = ExciseWebGlobal.CurrentUser
         hlReturnProfile.NavigateUrl = ("~/Profile.aspx?userid=" & _UserID)
         hlReturnToList.NavigateUrl = ("~/ViewBankAccounts.aspx?userid=" & _UserID)
         If mCurrentUser Is Nothing Then
            'This should never happen
            Server.Transfer("~/login.aspx")
            Exit Sub
         End If

         ' Loaded only on the first request; on postbacks mUserInfo stays Nothing.
         If Not Page.IsPostBack Then
            mUserInfo = .Globals.Users.Item(_UserID)
         End If

         ' The rights check uses the resolved target user, so an employee's view of another user
         ' is checked as well.
         If Not DataLayer.RightsCanViewBankInfo(_UserID) Then
            ExciseWebGlobal.LogMessage("User " & DataLayer.GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " tried to access Edit Bank Account Info of " & DataLayer.GetUserCodeString(_UserID, "Unknown") & " and settings/rights do not allow this.", Nothing, TraceEventType.Information, False)
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
         End If

         mAccountInfo = New Remoting.cAccountInfo(.DataBase, Globals)
         'make sure object is initialized appropriately for every pathway

         If _AccountInfoID > 0 Then
            mAccountInfo.Load(_AccountInfoID)
            ' Load leaves ID at zero or below when no record exists for the id.
            If mAccountInfo.ID <= 0 Then
               hlReturnProfile.NavigateUrl = ("~/Profile.aspx?userid=" & _UserID)
               Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
               Exit Sub
            End If
            ' Under Option Compare Text this comparison ignores case, so "i" also counts as an
            ' inactive status outside support mode.
            If mAccountInfo.Status = "I" AndAlso Not InSupportMode() Then
               Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
               Exit Sub
            End If
            ' Stops an "aid" belonging to another user from being opened under this user's id.
            If mAccountInfo.UserID <> _UserID Then
               Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
               Exit Sub
            End If
         Else
            mAccountInfo.InitNew(_UserID)
         End If
         Me.CheckingAccountEntry1.InitControl(mAccountInfo)
      End With

   End Sub


   ''' <summary>
   ''' All three control events use the same _UserID, so the list reopens for the user being edited.
   ''' </summary>
   Private Sub CheckingAccountEntry1_AccountInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckingAccountEntry1.AccountInfoChanged
      Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
   End Sub

   Private Sub CheckingAccountEntry1_CancelPressed(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckingAccountEntry1.CancelPressed
      Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
   End Sub

   Private Sub CheckingAccountEntry1_AccountInfoDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckingAccountEntry1.AccountInfoDeleted
      Response.Redirect("~/ViewBankAccounts.aspx?userid=" & _UserID)
   End Sub


#End Region


End Class
