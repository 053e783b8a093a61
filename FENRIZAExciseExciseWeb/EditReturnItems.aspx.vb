' Lets an employee with the ViewAdminEditor right list, add, edit and delete return types in a
' grid. Unlike the other editors here, it takes its collection from Globals.ReturnTypes instead of
' running a query. Every handler changes a record found by its grid key, saves or deletes it, and
' rebinds the grid through FillGrid. New records are saved with empty text and CanAmend False,
' then opened for editing.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting

Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZAWebControls

Public Class EditReturnItems
	Inherits ExcisePage

	''' <summary>
	''' Assigned from Globals.ReturnTypes when the page object is constructed, before Page_Load and
	''' its rights check run.
	''' </summary>
	Dim tReturns As cReturnTypes = Globals.ReturnTypes
	Private returnItem As cReturnType
	Private dvData As DataTable

	Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
		If Not Me.IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
			Response.Redirect(ProperHomePage)
		Else
			InitPage()
		End If
	End Sub

	Protected Sub InitPage()
		' Postbacks skip binding here; handlers rebind through FillGrid after each change.
		If Not Page.IsPostBack Then
			Dim valbeVo As DataTable = tReturns.GetDataTable
			grvItems.DataSource = valbeVo
			grvItems.DataBind()
		End If
	End Sub

	Protected Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
		NewItem()
	End Sub

	Private Sub NewItem()
		returnItem = tReturns.CreateNew
		returnItem.CanAmend = False
		returnItem.Description = ""
		returnItem.ReturnTypeKey = ""
		returnItem.Save()
		' Uses the pre-insert row count as the edit index, e.g. 3 rows give index 3, the fourth
		' row after rebinding.
		grvItems.EditIndex = grvItems.Rows.Count
		FillGrid()
	End Sub

	Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing
		grvItems.EditIndex = e.NewEditIndex
		FillGrid()
	End Sub

	Protected Sub grvItems_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grvItems.RowDeleting
		' The record is found through the integer DataKeys value for the clicked row, not by its
		' position in the grid.
		returnItem = tReturns.GetByID(CType(grvItems.DataKeys(e.RowIndex).Value, Integer))
		' Any open edit row is closed after a delete, so it cannot shift onto another record.
		returnItem.Delete(True)
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grvItems.RowUpdating
		returnItem = tReturns.GetByID(CType(grvItems.DataKeys(e.RowIndex).Value, Integer))
		' Cells 2 to 4 are read by position and must hold a TextBox first; CBool accepts text such
		' as True, False or a number and throws on anything else.
		returnItem.ReturnTypeKey = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
		returnItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		returnItem.CanAmend = CBool(CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text)
		returnItem.Save(FENRIZALib.FENRIZATime.Now)
		ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
		grvItems.EditIndex = -1

		FillGrid()
	End Sub

	Private Sub FillGrid()
		dvData = tReturns.GetDataTable
		grvItems.DataSource = dvData
		grvItems.DataBind()
	End Sub

End Class
