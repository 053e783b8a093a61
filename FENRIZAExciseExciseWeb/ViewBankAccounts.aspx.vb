Option Compare Text

''' <summary>
''' The saved bank accounts of a user (?userid, or ?uid from the payment options), each opening
''' EditBankInformation.aspx?aid; a new one opens it with aid=-1, which makes it start a new record.
''' </summary>
Public Class ViewBankAccounts
   Inherits ExcisePage

   ''' <summary>
   ''' The user whose accounts are listed. Page_Load resolves it, and the item handler reuses it for
   ''' each edit link and for the default-account check.
   ''' </summary>
   Private _UserID As Integer = 0

   Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
      With DataLayer
         If .CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
         End If

         ' Employees may choose the user. The userid value is tried first, then uid, then the
         ' active admin user, with each step taken only while the result is still 0.
         If IsEmployee() Then
            _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("userid"))
            If _UserID = 0 Then _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("uid"))
            If _UserID = 0 Then _UserID = ExciseWebGlobal.ActiveAdminUserID
         End If
         ' Non-employees, and employees with no id from those sources, fall back to the current
         ' user. A sub-user sees its parent's accounts instead of its own.
         If _UserID = 0 Then
            If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
               _UserID = ExciseWebGlobal.CurrentUser.ParentId
            Else
               _UserID = ExciseWebGlobal.CurrentUser.UserID
            End If
         End If

         ' The rights check runs on the resolved id, so an employee's query-string choice is still
         ' checked. A refusal is logged with both user codes before the redirect.
         If Not .RightsCanViewBankInfo(_UserID) Then
            ExciseWebGlobal.LogMessage("User " & .GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " tried to access Bank Accounts of " & .GetUserCodeString(_UserID, "Unknown") & " and settings/rights do not allow this.", Nothing, TraceEventType.Information, False)
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
         End If

         hlReturnProfile.NavigateUrl = "~/Profile.aspx?userid=" & _UserID
         hlAddAccount.NavigateUrl = "~/EditBankInformation.aspx?aid=-1&userid=" & _UserID
         ' Without the EditBankInfo right the add link still shows, but disabled.
         hlAddAccount.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditBankInfo")

         ' Inactive (deleted) accounts can be opened, and reactivated, only in support mode.
         Dim lAccounts As New Remoting.cAccountInfos(.DataBase, Globals)
         lAccounts.LoadByUserID(_UserID, "", 0, IIf(InSupportMode, "", "A").ToString)
         rptAccounts.DataSource = lAccounts
         rptAccounts.DataBind()
         lblNoAccounts.Visible = lAccounts.Count = 0
      End With
   End Sub

   Private Sub rptAccounts_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rptAccounts.ItemDataBound
      Dim lAccount As Remoting.cAccountInfo = TryCast(e.Item.DataItem, Remoting.cAccountInfo)
      ' Items with no cAccountInfo behind them, such as headers or footers, are skipped.
      If lAccount Is Nothing Then Exit Sub
      Dim hlAccount As HyperLink = DirectCast(e.Item.FindControl("hlAccount"), HyperLink)
      hlAccount.Text = Server.HtmlEncode(lAccount.NameWithAccountNumber)
      hlAccount.NavigateUrl = "~/EditBankInformation.aspx?aid=" & lAccount.ID & "&userid=" & _UserID
      Dim lblDetail As Label = DirectCast(e.Item.FindControl("lblDetail"), Label)
      ' The tag "(default)" marks the account whose ID equals the user's DefaultBankAccountID, and
      ' "(deleted)" marks status "I". The whole line is HTML-encoded together.
      lblDetail.Text = Server.HtmlEncode(lAccount.PaymentType & " " & lAccount.AccountType & " " & lAccount.ABARouting & IIf(lAccount.ID = Globals.Users(_UserID).DefaultBankAccountID, " (default)", "").ToString & IIf(lAccount.Status = "I", " (deleted)", "").ToString)
   End Sub

End Class
