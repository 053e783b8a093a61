Imports FENRIZA.CSLib
Imports FENRIZA.Excise
Imports FENRIZA.Excise.DBUtils
Imports FENRIZA.Excise.Remoting
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports FENRIZALib



Partial Class EditTaxAuthority

    Inherits ExcisePage

    ''' <summary>
    ''' Page fields are rebuilt on each request. TaxAuth and dvData hold only the record or table
    ''' used by the current handler.
    ''' </summary>
    Dim tTaxAuth As cTaxAuthorities = Globals.TaxAuthorities
    Dim TaxAuth As cTaxAuthority
    Dim dvData As DataTable

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Viewing needs only "ViewAdminEditor". Create, delete and update each check "AdminEditor"
        ' again and exit silently without it, though row editing can still be opened.
        If Not (IsEmployee() And ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewAdminEditor")) Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        Else

            InitPage()
        End If

    End Sub

    Protected Sub btnCreateNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateNew.Click
        If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("AdminEditor") Then Exit Sub
        NewItem()
    End Sub

    Private Sub NewItem()
        ' An empty authority is saved first, so the edit row opens on a stored record.
        Dim TA As cTaxAuthority = tTaxAuth.CreateNew()
        TA.Name = ""
        TA.Description = ""
        TA.Save()
        ' The row count is taken before refilling, so with 5 rows (indexes 0–4) index 5 is edited.
        ' That is the new record when the table lists it last.
        grvItems.EditIndex = grvItems.Rows.Count
        FillGrid()
    End Sub

    Protected Sub InitPage()
        ' Binds only on the first request; postbacks rebind inside the handlers that change data
        ' or edit state.
        If Not Page.IsPostBack Then
            FillGrid()
        End If


    End Sub


    Protected Sub grvItems_RowEditing(ByVal sender As Object, ByVal e As GridViewEditEventArgs) Handles grvItems.RowEditing
        grvItems.EditIndex = e.NewEditIndex
        FillGrid()
    End Sub

    Protected Sub grvItems_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
        If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("AdminEditor") Then Exit Sub
        ' The row's data key gives the authority ID to delete.
        TaxAuth = tTaxAuth.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
        TaxAuth.Delete(True)
        FillGrid()
    End Sub

    Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("AdminEditor") Then Exit Sub

        TaxAuth = tTaxAuth.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))

        ' Cells 2 to 5 are read by position, and each must hold a TextBox as its first control.
        ' Reordering the grid columns changes which field receives which text.
        TaxAuth.TaxAuthorityCode = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        TaxAuth.Name = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        TaxAuth.Description = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
        TaxAuth.AccountingInfo = CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text

        TaxAuth.Save(FENRIZATime.Now())
        ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now()

        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    ''' <summary>
    ''' Re-reads the whole table and rebinds, so the grid reflects each change and the current
    ''' EditIndex.
    ''' </summary>
    Private Sub FillGrid()

        dvData = tTaxAuth.GetDataTable()

        grvItems.DataSource = dvData
        grvItems.DataBind()

    End Sub

End Class
