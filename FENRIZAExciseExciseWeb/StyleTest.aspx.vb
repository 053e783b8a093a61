''' <summary>
''' Page whose load handler does nothing, so no server-side setup runs.
''' </summary>
Public Class StyleTest
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

    End Sub

End Class
