''' <summary>
''' Code-behind for a mobile error page that adds nothing to Page.
''' </summary>
Public Class ErrorPageMobile
    Inherits System.Web.UI.Page

End Class
