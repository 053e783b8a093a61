' Lets staff with the ViewAdminEditor right add, edit and delete lookup entries (code and
' description) within one ProgramGroup. The dropdown is filled once with distinct ProgramGroup
' values. Every grid event sets the edit index or saves the lookup and then calls FillGrid, which
' rebinds the grid to entries of the selected group. Rows map to lookups through the grid's data
' keys.
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib


Partial Class EditKeyValues
    Inherits ExcisePage

    Dim tLookups As FENRIZA.Excise.Remoting.Clookups = Globals.Lookups
    Dim lookupItem As cLookup
    Dim dvData As DataView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Users failing either check go to their home page, and the rest of the load is skipped.
        If Not IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
            Response.Redirect(ProperHomePage)
            Exit Sub
        End If

        ' The dropdown and grid load only on the first request; postbacks keep them through view
        ' state.
        If Not Page.IsPostBack Then
            Dim values() As String

            values = tLookups.GetDistinctByField("ProgramGroup", "")

            ddlGroups.DataSource = values
            ddlGroups.DataBind()

            FillGrid()
        End If
    End Sub

    Protected Sub ddlGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlGroups.SelectedIndexChanged
        ' Closes any open edit row so it doesn't carry over onto a row of the newly chosen group.
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub btnCreateNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateNew.Click
        NewItem()
    End Sub

    Private Sub NewItem()
        'create new lookup item
        Dim lookupItem As cLookup = tLookups.CreateNew

        ' A blank item is saved at once under the current group so it shows up as a grid row.
        lookupItem.ProgramGroup = ddlGroups.SelectedValue
        lookupItem.Code = ""
        lookupItem.Description = ""
        lookupItem.Save()

        FillGrid()
        'set edit box to the current object
        grvItems.EditIndex = grvItems.Rows.Count - 1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grvItems.RowEditing
        grvItems.EditIndex = e.NewEditIndex
        FillGrid()
    End Sub

    Protected Sub grvItems_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
        lookupItem = tLookups.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
        lookupItem.Delete(True)
        FillGrid()
    End Sub

    Protected Sub grvItems_RowCancelingEdit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        lookupItem = tLookups.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))

        ' Cells 2 and 3 are read as the Code and Description text boxes, so the grid's column
        ' order must match.
        lookupItem.Code = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls.Item(0), TextBox).Text
        lookupItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls.Item(0), TextBox).Text
        lookupItem.Save(FENRIZATime.Now)

        LastGlobalLoadTime = FENRIZATime.Now

        grvItems.EditIndex = -1

        FillGrid()
    End Sub

    Private Sub FillGrid()
        ' Single quotes are doubled to keep the filter valid, so a'b becomes 'a''b'.
        dvData = tLookups.GetDataViewFiltered("ProgramGroup='" & ddlGroups.SelectedValue.Replace("'", "''") & "'")
        grvItems.DataSource = dvData
        grvItems.DataBind()
    End Sub

End Class
