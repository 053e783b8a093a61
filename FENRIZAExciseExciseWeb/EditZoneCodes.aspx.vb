' Lets an employee with the ViewAdminEditor right list, add and edit zone records in a grid.
' InitPage reloads the zones ordered by name on every request, and each grid handler works on that
' collection before rebinding through FillGrid. Edits are saved only when the active flag text
' converts to a Boolean.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting

Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZAWebControls

Public Class EditZoneCodes
	Inherits ExcisePage

	Private _tZones As cZones = Nothing

	Private returnItem As cZone
	Private dvData As DataTable

	Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
		If Not Me.IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
			Response.Redirect(ProperHomePage)
		Else
			InitPage()
		End If
	End Sub

	Protected Sub InitPage()
		_tZones = New cZones(DataLayer.DataBase, DataLayer.Globals)
		' Loaded on postbacks as well, so GetByID in the update handler sees current database
		' rows.
		_tZones.Load("SELECT * FROM [tblZone] WITH(NOLOCK) ORDER BY [name]")

		If Not Page.IsPostBack Then
			Dim valbeVo As DataTable = _tZones.GetDataTable
			grvItems.DataSource = valbeVo
			grvItems.DataBind()
		End If
	End Sub

	Protected Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
		NewItem()
	End Sub

	Private Sub NewItem()
		returnItem = _tZones.CreateNew
		returnItem.Code = ""
		returnItem.Name = ""
		returnItem.Description = ""
		returnItem.Acitve = True
		returnItem.Save()
		' Points edit mode at the position just past the rows shown before the insert, e.g. index
		' 4 when 4 rows were listed.
		grvItems.EditIndex = grvItems.Rows.Count
		FillGrid()
	End Sub

	Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing
		grvItems.EditIndex = e.NewEditIndex
		FillGrid()
	End Sub

	Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
		grvItems.EditIndex = -1
		FillGrid()
	End Sub

	Protected Sub grvItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grvItems.RowUpdating
		returnItem = _tZones.GetByID(CType(grvItems.DataKeys(e.RowIndex).Value, Integer))
		' Cells 2 to 5 are read by position, each expecting a TextBox as its first control.
		returnItem.Code = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
		returnItem.Name = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		returnItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
		' Only the active flag is guarded: text CBool cannot convert, such as yes, cancels the
		' update before Save, so nothing is stored and the row stays in edit mode without a
		' rebind.
		Try
			returnItem.Acitve = CBool(CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text)
		Catch ex As InvalidCastException
			e.Cancel = True
			Exit Sub
		End Try
		returnItem.Save(FENRIZALib.FENRIZATime.Now)
		ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
		grvItems.EditIndex = -1

		FillGrid()
	End Sub

	Private Sub FillGrid()
		dvData = _tZones.GetDataTable
		grvItems.DataSource = dvData
		grvItems.DataBind()
	End Sub


End Class
