' Checks access for the page's RadGrid editor and handles only the grid's inserted and updated
' events in code. Each of those events stamps LastGlobalLoadTime with the current time.
Imports FENRIZALib
Imports FENRIZA.Excise
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports Telerik.Web.UI

Partial Public Class EditNoteCategories
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' OrElse skips the rights check when the user is not an employee.
        If Not IsEmployee() OrElse Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
            Response.Redirect(ProperHomePage)
            Exit Sub
        End If

    End Sub

    Private Sub RadGrid1_ItemInserted(ByVal source As Object, ByVal e As Telerik.Web.UI.GridInsertedEventArgs) Handles RadGrid1.ItemInserted
        LastGlobalLoadTime = FENRIZATime.Now
    End Sub

    Private Sub RadGrid1_ItemUpdated(ByVal source As Object, ByVal e As Telerik.Web.UI.GridUpdatedEventArgs) Handles RadGrid1.ItemUpdated
        LastGlobalLoadTime = FENRIZATime.Now
    End Sub
End Class
