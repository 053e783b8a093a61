' Lists community records in a grid so an employee with admin-editor rights can add, edit or
' delete them. Every handler first changes the grid's edit state or a record, then calls FillGrid,
' which rebinds from the community collection, so the grid matches the collection after each
' action. New rows go into the table by direct SQL, and the collection is refreshed before the
' grid is rebound. Edits go through a community object's Save.
Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls

Public Class EditCommunities
	Inherits ExcisePage
	''' <summary>
	''' Read from Globals when the page object is built, which happens on every request.
	''' </summary>
	Private tCommunities As Remoting.cCommunities = Globals.Communities
	Private community As Remoting.cCommunity
	Private dvData As DataTable

#Region " Web Form Designer Generated Code "

	Protected WithEvents AdminEditorNav1 As AdminEditorNav
	Protected WithEvents grvItems As System.Web.UI.WebControls.GridView
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents btnCreateNew As System.Web.UI.WebControls.Button

#End Region

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Anyone who is not an employee, or who lacks the ViewAdminEditor right, is sent to their
		' home page, and Exit Sub keeps InitPage from running.
		If Not IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then Response.Redirect(ProperHomePage) : Exit Sub
		InitPage()
	End Sub

	Protected Sub btnCreateNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
		NewItem()
	End Sub

	Private Sub NewItem()
		' Inserts a placeholder row named 'New Community' with an empty code and description,
		' DistrictID 1 and user ID 0. GetDate() lets the database fill both dates.
		Dim sSQL As String = "INSERT INTO tblCommunity (Name,ModifyByUserID,CommunityCode,ModifyDate,Description,DistrictID,CreateDate,CreateByUserID) VALUES ('New Community',0,'',GetDate(),'',1,GetDate(),0)"
		DB.ExecuteNonQuery(sSQL)

		' The collection must be refreshed here, because FillGrid reads the collection rather than
		' the table.
		tCommunities.Refresh()

		' Rows.Count is taken before the rebind, so it points one past the old last row. With 5
		' rows bound, EditIndex becomes 5, the sixth row, where the new record shows if it binds
		' last.
		grvItems.EditIndex = grvItems.Rows.Count
		FillGrid()
	End Sub


	Protected Sub InitPage()
		' Binds only on the first request. Postback handlers rebind themselves after changing
		' state.
		If Not (Page.IsPostBack) Then
			FillGrid()
		End If
	End Sub

	Protected Sub grvItems_RowEditing(sender As Object, e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grvItems.RowEditing
		grvItems.EditIndex = e.NewEditIndex
		FillGrid()
	End Sub

	Protected Sub grvItems_RowDeleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
		community = tCommunities.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
		community.Delete(True)
		FillGrid()
	End Sub

	Protected Sub grvItems_RowCancelingEdit(sender As Object, e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
		community = tCommunities.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
		' Cells are read by position, so the markup's column order must hold: 2 DistrictID, 3
		' code, 4 name, 5 description. Empty or non-numeric district text makes CInt throw before
		' anything is saved.
		community.DistrictID = CInt(DirectCast(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text)
		community.CommunityCode = DirectCast(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		community.Name = DirectCast(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
		community.Description = DirectCast(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text

		' If Save throws, LastGlobalLoadTime and the edit mode stay as they were.
		community.Save(FENRIZALib.FENRIZATime.Now())
		LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Private Sub FillGrid()
		' A fresh table is fetched on every call.
		dvData = tCommunities.GetDataTable()

		grvItems.DataSource = dvData
		grvItems.DataBind()
	End Sub
End Class
