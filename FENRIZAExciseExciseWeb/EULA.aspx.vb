''' <summary>
''' Loads a user from a time-checked secure query-string token "x" and records whether they accept
''' the licence agreement. Page_PreInit sends mobile browsers to the mobile page before anything
''' else runs. Page_Load sends the visitor to the default page if the token fails to decode or
''' yields no user id. Accepting stamps and saves the acceptance date, logs the user in and goes
''' home. Declining clears the session's logged-in user.
''' </summary>
Public Class EULA
   Inherits ExcisePage


#Region " Variables "
   Private _UserID As Int32 = 0
   Private mUserInfo As Remoting.cUser = Nothing


#Region " Page Methods "

   Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      If Request.QueryString.Item("x") IsNot Nothing Then
         Try
            Dim oSec As New FENRIZA.Shared.SecureQueryString(Request.QueryString.Item("x"), Date.Now)
            Int32.TryParse(oSec.Item("UserId"), _UserID)
         Catch ex As Exception
            Response.Redirect("~/Default.aspx")
         End Try
      End If
      If _UserID = 0 Then
         'doing things the old way, no uid found.  DEPRECATED
         Response.Redirect("~/Default.aspx")
      End If
      With Me.DataLayer
         ' Runs on postbacks too, so mUserInfo is set before either button handler runs.
         mUserInfo = .Globals.Users.Item(_UserID)
      End With
   End Sub

   Protected Sub Page_PreInit(sender As Object, e As System.EventArgs) Handles Me.PreInit
      If BrowserIsMobile() Then
         Response.Redirect("~/EULAMobile.aspx?" & Request.QueryString.ToString(), True)
      End If
   End Sub

#End Region

#End Region

   Protected Sub btnAccept_Click(sender As Object, e As EventArgs) Handles btnAccept.Click
      mUserInfo.EULAAcceptDate = Date.Now
      mUserInfo.Save()
      ExciseWebGlobal.ExciseLoginUser(mUserInfo.UserCode, mUserInfo.Password, True, Me.DataLayer, False, False, "")
      ' Passing False finishes the request normally instead of aborting it, unlike the other
      ' redirects here.
      Response.Redirect(ExciseWebGlobal.ProperHomePage(), False)
   End Sub

   Protected Sub btnDoNotAccept_Click(sender As Object, e As EventArgs) Handles btnDoNotAccept.Click
      System.Web.HttpContext.Current.Session("LoggedInUser") = Nothing
      Response.Redirect(ExciseWebGlobal.ProperHomePage())
   End Sub

End Class
