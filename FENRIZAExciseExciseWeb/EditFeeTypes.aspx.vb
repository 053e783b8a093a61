' Lists fee types in a pageable grid so an employee with admin-editor rights can add, edit or
' delete them. Records are created, fetched and saved through the fee type collection. Each rebind
' also stores the current table in Session under FeeTypeSource, and page changes rebind from that
' stored table instead of fetching again. A new fee type is saved first, and then the grid is
' moved to the page and row where it should appear, in edit mode.
Imports System.Web.UI.WebControls

Public Class EditFeeTypes
	Inherits ExcisePage
	Private tFeeTypes As Remoting.cFeeTypes = Globals.FeeTypes
	Private FeeType As Remoting.cFeeType
	Private dvData As DataTable


#Region " Web Form Designer Generated Code "

	Protected WithEvents AdminEditorNav1 As AdminEditorNav
	Protected WithEvents grvItems As System.Web.UI.WebControls.GridView
	Protected WithEvents lblCurrentMode As System.Web.UI.WebControls.Label
	Protected WithEvents btnCreateNew As System.Web.UI.WebControls.Button
#End Region


	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Redirects anyone who is not an employee with the ViewAdminEditor right before the grid
		' is built.
		If Not IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then Response.Redirect(ProperHomePage) : Exit Sub

		InitPage()
	End Sub

	Protected Sub InitPage()
		If Not (Page.IsPostBack) Then
			Dim dSource As DataTable = tFeeTypes.GetDataTable()
			' Caches the table for grvItems_PageIndexChanging.
			Session("FeeTypeSource") = dSource
			grvItems.DataSource = dSource
			grvItems.DataBind()

		End If
	End Sub

	Protected Sub btnCreateNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
		NewItem()
	End Sub

	Private Sub NewItem()
		FeeType = tFeeTypes.CreateNew()
		FeeType.FeeTypeCode = ""
		FeeType.FeeTypeDescription = ""
		' The new record starts with empty text fields and a zero Decimal amount.
		FeeType.DefaultFeeAmount = 0.0D
		FeeType.ProgramControl = ""

		' This uses the Save overload without a timestamp, unlike the update path.
		FeeType.Save()
		' The new record is the last row, so open it (on the last page when the grid pages) in edit mode.
		Dim iLast As Integer = tFeeTypes.GetDataTable().Rows.Count - 1
		If grvItems.AllowPaging Then
			' Integer division picks the page and Mod picks the row on it. With 23 rows and
			' PageSize 10, iLast 22 gives PageIndex 2 and row 2.
			grvItems.PageIndex = iLast \ grvItems.PageSize
			iLast = iLast Mod grvItems.PageSize
		End If
		grvItems.EditIndex = iLast
		FillGrid()
	End Sub

	Protected Sub grvItems_RowEditing(sender As Object, e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grvItems.RowEditing
		grvItems.EditIndex = e.NewEditIndex
		FillGrid()
	End Sub

	Protected Sub grvItems_RowDeleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
		FeeType = tFeeTypes.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
		FeeType.Delete(True)
		FillGrid()
	End Sub

	Protected Sub grvItems_RowCancelingEdit(sender As Object, e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
		FeeType = tFeeTypes.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
		FeeType.FeeTypeCode = DirectCast(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
		FeeType.FeeTypeDescription = DirectCast(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		' CDec parses by the current culture, and empty or non-numeric text throws before the
		' save.
		FeeType.DefaultFeeAmount = CDec(DirectCast(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text)
		FeeType.ProgramControl = DirectCast(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text

		FeeType.Save(FENRIZALib.FENRIZATime.Now)
		LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Private Sub FillGrid()
		dvData = tFeeTypes.GetDataTable()

		' Keeps the session copy current after each insert, edit or delete, so paging shows the
		' latest data.
		Session("FeeTypeSource") = dvData
		grvItems.DataSource = dvData
		grvItems.DataBind()
	End Sub

	Protected Sub grvItems_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grvItems.PageIndexChanging
		' No new fetch is made here, so the grid shows the table as it was at the last FillGrid or
		' first load.
		dvData = CType(Session("FeeTypeSource"), DataTable)
		grvItems.PageIndex = e.NewPageIndex
		grvItems.DataSource = dvData
		grvItems.DataBind()
	End Sub
End Class
