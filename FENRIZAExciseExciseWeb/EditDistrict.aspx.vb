' Lists district records in a grid so an employee with admin-editor rights can add, edit or delete
' them. Each handler adjusts the grid's edit index or a district record, then calls FillGrid to
' rebind from the district collection. New districts are inserted by direct SQL and the collection
' is refreshed before the grid is rebound. Updates copy the edited text boxes onto a district
' object and save it.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports System.Web.UI.WebControls

Public Class EditDistrict
	Inherits ExcisePage
	Private tDistrict As cDistricts = Globals.Districts
	Private district As cDistrict
	Private dvData As DataTable

#Region " Web Form Designer Generated Code "

	Protected WithEvents AdminEditorNav1 As AdminEditorNav
	Protected WithEvents grvItems As System.Web.UI.WebControls.GridView
	Protected WithEvents Label1 As System.Web.UI.WebControls.Label
	Protected WithEvents btnCreateNew As System.Web.UI.WebControls.Button

#End Region

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Non-employees and users without the ViewAdminEditor right are redirected, and Exit Sub
		' skips InitPage.
		If Not IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then Response.Redirect(ProperHomePage) : Exit Sub
		InitPage()
	End Sub

	Protected Sub btnCreateNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
		NewItem()
	End Sub

	Private Sub NewItem()
		' The placeholder row gets TaxAuthorityID 1, code 'P' and default text. The current user
		' is recorded as both creator and modifier, and GetDate() supplies both dates.
		Dim sSQL As String = "INSERT INTO tblDistrict (TaxAuthorityID, DistrictCode, Name, Description, CreateByUserID, CreateDate, ModifyByUserID, ModifyDate) " &
			"VALUES (1, 'P', 'New District', 'New District Description', " & CurrentUser.UserID.ToString() & ", GetDate(), " & CurrentUser.UserID.ToString() & ", GetDate())"
		DB.ExecuteNonQuery(sSQL)

		' FillGrid reads the collection, so the collection has to be refreshed for the inserted
		' row to appear.
		tDistrict.Refresh()

		' Counted before rebinding. With 3 districts shown, EditIndex 3 opens the fourth row,
		' where the new record lands if it binds last.
		grvItems.EditIndex = grvItems.Rows.Count
		FillGrid()
	End Sub

	Protected Sub InitPage()
		If Not (Page.IsPostBack) Then
			FillGrid()
		End If
	End Sub

	Protected Sub grvItems_RowEditing(sender As Object, e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grvItems.RowEditing
		grvItems.EditIndex = e.NewEditIndex
		FillGrid()
	End Sub

	Protected Sub grvItems_RowDeleting(sender As Object, e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
		' The row's data key is converted to Integer and used to fetch the district to delete.
		district = tDistrict.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
		district.Delete(True)
		FillGrid()
	End Sub

	Protected Sub grvItems_RowCancelingEdit(sender As Object, e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
		district = tDistrict.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))

		' Column positions here differ from the community page: 2 name, 3 description, 4 code, 5
		' TaxAuthorityID. If the TaxAuthorityID text is empty or not numeric, CInt throws and
		' nothing is saved.
		district.Name = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
		district.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		district.DistrictCode = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
		district.TaxAuthorityID = CInt(CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text)

		' Save is given DateTime.Now, while LastGlobalLoadTime below takes the library's clock.
		district.Save(DateTime.Now)
		LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

		' Edit mode is cleared only after a successful save.
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Private Sub FillGrid()
		dvData = tDistrict.GetDataTable()

		grvItems.DataSource = dvData
		grvItems.DataBind()

	End Sub
End Class
