Option Compare Text

Imports System.Web.UI
Imports FENRIZA

''' <summary>
''' Profile editor for either the signed-in user or, for employees, another user chosen by the
''' "userid" query value. Page_Load and InitProfile choose the target user and set which controls
''' show. SaveProfileData writes the edits back. PreRender and Render finish the output.
''' </summary>
Public Class ProfileMobile
   Inherits ExcisePage

   Protected WithEvents divError As System.Web.UI.HtmlControls.HtmlGenericControl
   Protected WithEvents lblLastAccountAdded As System.Web.UI.WebControls.Label
   Protected WithEvents lblInfoSave As System.Web.UI.HtmlControls.HtmlGenericControl
   Protected WithEvents hlBankInfo As System.Web.UI.WebControls.HyperLink
   Protected WithEvents ContactInfo1 As Controls_ContactInfoMobile
   Protected WithEvents EnableEditabilityPanel As System.Web.UI.WebControls.Panel
   Protected WithEvents divSubUserLink As System.Web.UI.HtmlControls.HtmlGenericControl
   Protected WithEvents HyperLink1 As System.Web.UI.WebControls.HyperLink
   Protected WithEvents SimpleNoteEditor1 As SimpleNoteEditor
   Protected WithEvents ImageManager1 As ImageManager
   Protected WithEvents btnSave As System.Web.UI.WebControls.Button
   Protected WithEvents btnDeleteUser As System.Web.UI.WebControls.Button
   Protected WithEvents btnLoginAsUser As System.Web.UI.WebControls.Button
   Protected WithEvents RadWindowManager1 As Telerik.Web.UI.RadWindowManager
   Protected WithEvents lblEditRegister As System.Web.UI.WebControls.Label
   ''' <summary>
   ''' Target user id, rebuilt on every request from the query string; 0 means no target was given
   ''' yet, and the code then falls back to the signed-in user's id.
   ''' </summary>
   Dim _UserID As Int32 = 0
   ''' <summary>
   ''' Cached user record for the target, looked up from Globals.Users whenever a handler needs it.
   ''' </summary>
   Dim mUserInfo As FENRIZA.Excise.Remoting.cUser = Nothing
   Dim mCurrentUser As FENRIZALib.FENRIZAUser

   Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


      lblInfoSave.Visible = False
      ' Only when new registrations are disabled does this check send anonymous visitors to the
      ' home page.
      If ExciseWebGlobal.CurrentUser.IsAnon AndAlso Not Globals.Settings.AllowNewRegistration Then
         Response.Redirect(ExciseWebGlobal.ProperHomePage)
         Exit Sub
      End If
      Me.ContactInfo1.RequireOldPassword = False

      If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee Then
         divSubUserLink.Visible = False
      End If

      ' Callbacks stop here, so InitProfile never runs for them; Page_PreRender resolves the user
      ' id again for that case.
      If Me.IsCallback Then Exit Sub

      InitProfile()


   End Sub

   Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit

      Me.ExciseMaster.TitleBarIconSkin = "skinMenuIconEditProfile_32x32"

   End Sub

   ''' <summary>
   ''' On first load this sets up the page for the target user; on postback it only applies rights.
   ''' Both paths then bind the contact control and set the employee-only and bank-link options.
   ''' </summary>
   Public Sub InitProfile()

      Dim dlExcise As FENRIZA.Excise.Remoting.ExciseDataLayer = DataLayer
      If dlExcise.CurrentUser.IsAnon Then
         Response.Redirect(ExciseWebGlobal.ProperHomePage)
         Exit Sub
      End If

      FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(Me.btnSave, "Please Wait...", "")

      ' Re-read here because page fields do not survive between requests.
      _UserID = FENRIZALib.Conversion.CIntFromObj(Me.Request.QueryString("userid"))

      If Not Me.Page.IsPostBack Then

         ' With ForcePasswordReset, employees must enter a new password. Other users are only
         ' prompted, and their saved LastIP gets "_" appended.
         If FENRIZALib.Conversion.CBoolFromObj(Request.QueryString("ForcePasswordReset")) Then
            Dim user As New FENRIZA.Excise.Remoting.cUser(ExciseWebGlobal.GetDataLayer().DataBase, ExciseWebGlobal.GetDataLayer().Globals)
            user.Load(dlExcise.CurrentUserID)
            If Me.IsEmployee Then
               Me.ContactInfo1.RequireNewPassword = True
               Me.DisplayError("Please change your password.")
            End If

            If Not Me.IsEmployee Then
               Me.ContactInfo1.RequireNewPassword = False
               Session("PasswordThatCanNotBeUsed") = Nothing

               If Not IsNothing(user) And user.ID > 0 Then
                  user.LastIP = user.LastIP + "_"
                  user.Save()
               End If

               Me.DisplayError("Please verify information.  Consider changing your password.")
            End If
         End If

         If _UserID = 0 Then
            _UserID = dlExcise.CurrentUserID
         End If

         ' A non-employee editing a profile other than their own must answer the security
         ' question.
         If _UserID <> dlExcise.CurrentUserID Then
            Me.ContactInfo1.RequireSecurityQuestion = Not Me.IsEmployee
         End If

         If _UserID > 0 Then
            ' Stored globally so other code reading ActiveAdminUserID, such as this page's
            ' callback path in PreRender, uses the same target.
            ExciseWebGlobal.ActiveAdminUserID = _UserID

            If _UserID <> dlExcise.CurrentUserID Then
               Dim strErr As String = String.Empty
               ' The edit panel is enabled and shown only when CanEditAnotherUser allows it. Any
               ' reason text goes to divError, and a visible divError also makes PreRender skip
               ' the image manager.
               Me.EnableEditabilityPanel.Enabled = ExciseWebGlobal.CanEditAnotherUser(ExciseWebGlobal.ActiveAdminUserID, strErr)
               Me.EnableEditabilityPanel.Visible = Me.EnableEditabilityPanel.Enabled
               If strErr <> String.Empty Then
                  Me.divError.Visible = True
                  Me.divError.InnerText = strErr
               End If
            End If

         End If

         If Not Me.Page.IsPostBack Then
            Me.SimpleNoteEditor1.Visible = True
            Me.SimpleNoteEditor1.NoteLinkID = _UserID
            Me.SimpleNoteEditor1.InitNote()
         End If

         ' Delete shows only in support mode and is disabled on the user's own profile, so nobody
         ' deletes themselves from here.
         Me.btnDeleteUser.Visible = Me.InSupportMode


         If _UserID = ExciseWebGlobal.CurrentUser.UserID Then
            Me.btnDeleteUser.Enabled = False
         Else
            ' If the lookup finds nothing, every editing control is hidden and the method exits
            ' before the contact control is bound.
            mUserInfo = dlExcise.Globals.Users.Item(_UserID)

            If Not mUserInfo Is Nothing Then
               If Not mUserInfo.IsEmployee Then btnLoginAsUser.Visible = Me.InSupportMode
            End If

            If Not mUserInfo Is Nothing Then
               FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(Me.btnDeleteUser, "Are you sure you wish To delete this user (" & mUserInfo.UserCode & " - " & mUserInfo.UserName & "), And any accounts associated With them?")
            Else
               Me.DisplayError("User ID " & _UserID & " Not found In the Database!")
               Me.ContactInfo1.Visible = False
               Me.ImageManager1.Visible = False
               Me.SimpleNoteEditor1.Visible = False
               Me.divSubUserLink.Visible = False
               Me.btnSave.Visible = False
               Me.btnDeleteUser.Visible = False
               Exit Sub
            End If

         End If


         Me.ImageManager1.Visible = True
      Else 'postback

         ' On postback the editing panel is turned off again when the user lacks the
         ' EditTaxPayerProfile right, and Delete stays hidden.
         If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditTaxPayerProfile") Then
            Me.EnableEditabilityPanel.Enabled = False
            Me.EnableEditabilityPanel.Visible = Me.EnableEditabilityPanel.Enabled
         End If

         Me.btnDeleteUser.Visible = False

      End If


      ' Covers postbacks with no "userid", where the first-load fallback did not run.
      If _UserID = 0 Then 'show current logged in users
         mCurrentUser = ExciseWebGlobal.CurrentUser
         _UserID = mCurrentUser.UserID
      End If

      ContactInfo1.EditLogin = Me.IsEmployee OrElse Settings.PublicAllowUsersToModifyLoginName

      mCurrentUser = ExciseWebGlobal.CurrentUser()
      If mCurrentUser Is Nothing Then
         Server.Transfer("~/login.aspx")
         Exit Sub
      End If


      ' The user object is bound only on first load. On postback, SaveProfileData moves the
      ' control's values into a freshly loaded user instead.
      If Not Me.IsPostBack Then
         mUserInfo = dlExcise.Globals.Users.Item(_UserID)

         Me.ContactInfo1.SetUserClass(mUserInfo)
      End If
      'set current userid so javascript can do a check for account numbers
      Me.ContactInfo1.ChangePasswordUserID = _UserID

      ' Non-employees lose the notes, the sub-user link and Delete, and see Save only with the
      ' EditRequiredFields right. Employees get the register label under the same right, wired to
      ' the client EditReg() function.
      If Not Me.IsEmployee Then
         Me.SimpleNoteEditor1.Visible = False
         Me.divSubUserLink.Visible = False
         btnSave.Visible = ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
         btnDeleteUser.Visible = False
      Else
         lblEditRegister.Visible = ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
         lblEditRegister.Attributes.Add("OnClick", "EditReg();")
      End If

      If Not Me.Settings.SupportSubUserLogins Then
         Me.divSubUserLink.InnerText = ""
      End If

      ' Employees always see the bank link; other users see it only when AllowSaveBankAccount is
      ' set. Whether it is enabled depends on the EditBankInfo right either way.
      If Not Me.IsEmployee AndAlso Me.Settings.AllowSaveBankAccount Then
         hlBankInfo.Visible = True
      ElseIf Me.IsEmployee Then
         'SEC: When signed as employee then user is able to edit bank info.
         hlBankInfo.Visible = True
      Else
         hlBankInfo.Visible = False
      End If

      hlBankInfo.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditBankInfo")

      ' A sub-user who is not an employee is sent to the parent user's bank accounts rather than
      ' their own.
      If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee Then
         hlBankInfo.NavigateUrl = "~/ViewBankAccounts.aspx?userid= " & ExciseWebGlobal.CurrentUser.ParentId
      Else
         hlBankInfo.NavigateUrl = "~/ViewBankAccounts.aspx?userid=" & _UserID
      End If

      If Me.IsEmployee() Then
         Dim act As New FENRIZA.Excise.Remoting.cAccount(DataLayer.DataBase, Globals)
         ' Loads the account with the highest AccountID, so the label shows the most recent
         ' account number plus any identity error text.
         act.Load("Select top(1) * from tblAccount With(NOLOCK) order by AccountID desc")
         If act.ID > 0 Then
            lblLastAccountAdded.Visible = True
            lblLastAccountAdded.Text = String.Format("Last Account # used/assigned Is {0}.  <br />", act.ID.ToString)
            Dim errormsg As String = act.GetTableIdentityErrorMsg
            If errormsg <> String.Empty Then
               lblLastAccountAdded.Text &= errormsg
            End If
         End If
      End If

   End Sub

   Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click

      ' The id is set before Validate so the contact control holds the target user when validation
      ' runs; invalid input saves nothing.
      Me.ContactInfo1.ChangePasswordUserID = _UserID
      Me.Validate()
      If Not IsValid Then
         Exit Sub
      End If

      SaveProfileData()


   End Sub

   ''' <summary>
   ''' Deletes the target user with Delete(True), then clears the active admin user so no page keeps
   ''' pointing at the removed record.
   ''' </summary>
   Protected Sub cmdDeleteUser_Click(sender As Object, e As EventArgs) Handles btnDeleteUser.Click
      mUserInfo = DataLayer.Globals.Users.Item(_UserID)
      mUserInfo.Delete(True)
      ExciseWebGlobal.ActiveAdminUserID = 0
   End Sub


   ''' <summary>
   ''' Clears the admin selection and signs in with the target user's own code and password, then
   ''' opens that user's account summary.
   ''' </summary>
   Protected Sub btnLoginAsUser_Click(sender As Object, e As EventArgs) Handles btnLoginAsUser.Click

      Dim user As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser

      ExciseWebGlobal.ActiveAdminUser = Nothing
      ExciseWebGlobal.ActiveAdminUserID = 0

      mUserInfo = DataLayer.Globals.Users.Item(_UserID)
      ExciseWebGlobal.ExciseLoginUser(mUserInfo.UserCode, mUserInfo.Password, False, DataLayer, True, False, "")

      Response.Redirect("~/AccountSummary.aspx")

   End Sub

   ''' <summary>
   ''' Employees re-read "userid" and save the note first. Everyone else keeps the id resolved by
   ''' InitProfile, and it falls back to the current user when it is 0.
   ''' </summary>
   Private Sub SaveProfileData()

      If Me.IsEmployee Then
         _UserID = FENRIZALib.Conversion.CIntFromObj(Me.Request.QueryString("userid"))
         SimpleNoteEditor1.SaveNote()
      End If

      If _UserID = 0 Then 'show current logged in users
         mCurrentUser = ExciseWebGlobal.CurrentUser
         _UserID = mCurrentUser.UserID
      End If

      ' Editing someone else stops with an error unless CanEditAnotherUser allows it.
      If _UserID <> ExciseWebGlobal.CurrentUser.UserID Then
         Dim strErr As String = String.Empty
         If Not ExciseWebGlobal.CanEditAnotherUser(_UserID, strErr) Then
            Me.DisplayError(strErr)
            Exit Sub
         End If
      End If

      Dim dlExcise As FENRIZA.Excise.Remoting.ExciseDataLayer = DataLayer
      mUserInfo = dlExcise.Globals.Users.Item(_UserID)

      Dim bSave As Boolean = Me.ContactInfo1.UpdateUserClass(mUserInfo)

      ' Or rather than OrElse makes Save() run even when the contact control already reported a
      ' change. "Changes Saved." shows if either step changed something, and LastGlobalLoadTime is
      ' set to now.
      If mUserInfo.Save() > 0 Or bSave Then
         Me.lblInfoSave.Visible = True
         Me.lblInfoSave.InnerText = "Changes Saved."
         ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
         If bSave Then
            Dim results As Integer = 0
            ' Password and user GUID are written with a direct update; single quotes in the
            ' password are doubled.
            results = Me.DataLayer.DataBase.ExecuteNonQuery(String.Format("update [tblUser] set password='{0}', userguid={1} where userid={2}", Replace(Me.ContactInfo1.Password, "'", "''"), Me.ContactInfo1.UserGUID, mUserInfo.UserID))
         End If
      Else
         Me.lblInfoSave.Visible = True
         Me.lblInfoSave.InnerText = "No changes have been made."
      End If
   End Sub

   ''' <summary>
   ''' Partial postbacks render normally. Full renders are buffered so markup can be inserted after
   ''' the "BodyMaster" tag marker.
   ''' </summary>
   Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

      If System.Web.UI.ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
         MyBase.Render(writer)
         Exit Sub
      End If

      Dim dlExcise As FENRIZA.Excise.Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
      Dim sw As New System.IO.StringWriter()
      Dim htmlWriter As New System.Web.UI.HtmlTextWriter(sw)
      MyBase.Render(htmlWriter)

      Dim sHtml As String = sw.ToString()
      ' "BodyMaster" is 10 characters, so +11 skips one more character. If the match starts at
      ' 500, the text goes in at 511.
      Dim index As Integer = sHtml.IndexOf("BodyMaster") + 11  'end of ">"
      ' With MapEnterToTab, key code 13 (Enter) is rewritten to 9 (Tab) in the browser.
      If dlExcise.Settings.MapEnterToTab Then sHtml = sHtml.Insert(index, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")
      writer.Write(sHtml)
   End Sub

   Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender


      ' A shown error, such as a denied edit or missing user, leaves the image manager
      ' unconfigured.
      If divError.Visible Then Exit Sub

      If Me.IsEmployee AndAlso Me.Settings.ShowImageManager Then
         If Me.IsCallback Then
            ' Callbacks skipped InitProfile, so the target id is resolved again here the same way:
            ' the query value, else the current user.
            _UserID = FENRIZALib.Conversion.CIntFromObj(Me.Request.QueryString("userid"))
            If _UserID = 0 Then 'show current logged in users
               _UserID = DataLayer.CurrentUserID
            End If
            If _UserID > 0 Then
               ExciseWebGlobal.ActiveAdminUserID = _UserID
            End If
         End If

         ' Images are tied to the tblUser row of the target user.
         Me.ImageManager1.SourceID = _UserID
         Me.ImageManager1.SourceTable = "tblUser"
         Me.ImageManager1.Visible = True
         Me.ImageManager1.ShowScanButton = True
         Me.ImageManager1.ShowDeleteButton = True
         Me.ImageManager1.ControllerParent = "user"
         Me.ImageManager1.InitControl()
      End If


   End Sub

End Class
