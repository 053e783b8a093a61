''' <summary>
''' Lets in employees and users with a positive user id, sending anyone else to their home page.
''' </summary>
Public Class ManageAccountSubUsers
   Inherits ExcisePage




#Region " Page Methods "

   Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
      If Not IsEmployee AndAlso ExciseWebGlobal.CurrentUser.UserID <= 0 Then
         Response.Redirect(ExciseWebGlobal.ProperHomePage)
         Exit Sub
      End If


   End Sub

#End Region


End Class
