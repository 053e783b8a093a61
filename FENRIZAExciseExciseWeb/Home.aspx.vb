' Shows the signed-in user how many properties belong to them, switching between a no-rentals
' panel and a has-rentals panel, and applies the standard text replacements to the inserted page
' content.
Imports FENRIZA.CSLib.CSCommon
Imports FENRIZALib
Imports FENRIZA.Shared.Web
Public Class Home
    Inherits ExcisePage
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iCount As Integer

        Dim o As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        ' The count is read before the anonymous check, so the lookup also runs for anonymous
        ' users, who are then redirected.
        iCount = o.GetAccountcountForUserID(o.CurrentUser.UserID)
        If o.CurrentUser.IsAnon Then Response.Redirect("/Default.aspx")
        ' A count of 1 gives "property"; any other count, including 0, gives "properties".
        lblProperty.Text = IIf(iCount = 1, "property", "properties").ToString

        pnlNoRental.Visible = Not CBoolFromObj(iCount)
        pnlHasRentals.Visible = Not pnlNoRental.Visible
        lblPropertyCount.Text = iCount.ToString


    End Sub

    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent
        Dim oData As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
    End Sub
End Class
