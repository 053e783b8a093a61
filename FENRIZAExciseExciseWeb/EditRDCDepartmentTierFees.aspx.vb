' Lets an employee with the ViewAdminEditor right list, add and edit RDC department tier fee
' records in a grid. InitPage reloads the fee collection from the database on every request. Each
' grid handler then works on that collection, saves through the record object and rebinds with
' FillGrid. New records are saved blank first and then edited in place like any other row.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting

Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZAWebControls

Public Class EditRDCDepartmentTierFees
	Inherits ExcisePage

	''' <summary>
	''' Rebuilt on every request, postbacks included, so the ids posted back in DataKeys are looked
	''' up against freshly loaded rows.
	''' </summary>
	Private _tZones As cRDCDepartmentTierFees = Nothing

	Private returnItem As cRDCDepartmentTierFee
	Private dvData As DataTable

	Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
		If Not Me.IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
			Response.Redirect(ProperHomePage)
		Else
			InitPage()
		End If
	End Sub

	Protected Sub InitPage()
		_tZones = New cRDCDepartmentTierFees(DataLayer.DataBase, DataLayer.Globals)
		_tZones.Load("SELECT * FROM [tblRDCDepartmentTierFee] WITH(NOLOCK) ORDER BY [description]")

		' The grid is bound here only on first load; on postbacks its rows come back from the
		' GridView's own state until a handler calls FillGrid.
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
		' The blank record is saved before any editing, so it exists in the table even if the user
		' then cancels.
		returnItem = _tZones.CreateNew
		returnItem.Code = ""
		returnItem.Description = ""
		returnItem.NumberOfUnits = 0
		returnItem.FeeAmount = 0.0D
		returnItem.Active = True
		returnItem.Save()
		' Rows.Count is the number of rows shown before the insert: with 5 rows the edit index
		' becomes 5, the sixth row once FillGrid rebinds.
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
		' Cells 2 to 6 are read by position, each expecting a TextBox as its first control, so the
		' grid's column order must match these assignments; CInt, CDec and CBool throw on text
		' they cannot convert.
		returnItem.Code = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
		returnItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
		returnItem.NumberOfUnits = CInt(CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text)
		returnItem.FeeAmount = CDec(CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text)
		returnItem.Active = CBool(CType(grvItems.Rows(e.RowIndex).Cells(6).Controls(0), TextBox).Text)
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
