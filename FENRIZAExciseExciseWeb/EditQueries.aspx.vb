' Lets an authorised employee maintain stored query definitions and the fields of each query. The
' main grid lists the queries whose QueryType equals the group chosen in the dropdown. Putting a
' query row in edit also loads that query's fields from the database into a second grid. The
' field-grid handlers find their parent query through the main grid's EditIndex and data keys, so
' they only work while a main row is in edit. Changes go through the Globals.Queries collection
' and are saved one record at a time.
Imports FENRIZALib.NiceDataset
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports System.Data.Common
Imports System.Data.SqlClient
Imports FENRIZAWebControls.FENRIZAWebControls

Public Class EditQueries
    Inherits ExcisePage

#Region "Class Variables"
    ''' <summary>
    ''' Refers to the Globals.Queries collection, read when the page object is created.
    ''' </summary>
    Private tQueries As cQueries = Globals.Queries
    Private query As cQuery
    Private dvData As DataTable
#End Region

#Region "Page Events and Methods"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() Or Not CurrentUser().Rights.CanAccess("ViewAdminEditor") Then
            Response.Redirect(ProperHomePage)
        Else
            InitPage()
        End If
    End Sub

    Protected Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        NewItem()
    End Sub

    Private Sub NewItem()
        Dim returnItem As cQuery
        returnItem = tQueries.CreateNew
        ' The key is made from the new record's ID, so ID 42 gives "NewKey42".
        returnItem.QueryKey = "NewKey" & returnItem.ID.ToString
        returnItem.Description = "New Added Query"
        ' FillGrid filters on QueryType, so this row is listed only when the dropdown's selected
        ' value is "New".
        returnItem.QueryType = "New"
        returnItem.QueryText = ""
        returnItem.QueryGroup = ddlGroups.SelectedItem.Text
        returnItem.QueryLayout = ""
        returnItem.ColumnControl = ""
        returnItem.Save()
        ' With 5 rows on the page, the edit index becomes 5, one past the old last row.
        grvItems.EditIndex = grvItems.Rows.Count
        FillGrid()
    End Sub

    Protected Sub InitPage()
        If Not Page.IsPostBack Then
            Dim StrQueryGroup As New DataTable
            ' The distinct query types become the group list. Binding only on the first request
            ' lets the chosen group persist across postbacks, and the list must be bound before
            ' FillGrid filters on it.
            StrQueryGroup = DataLayer.DataBase.GetDataSet("Select Distinct QueryType as QueryType From tblQuery WITH(NOLOCK) ", False).Tables(0)
            ddlGroups.DataSource = StrQueryGroup
            ddlGroups.DataTextField = "QueryType"
            ddlGroups.DataValueField = "QueryType"
            ddlGroups.DataBind()
            FillGrid()
        End If
    End Sub

    'On Row editing Text Box is append on Text Field 
    Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing
        grvItems.EditIndex = e.NewEditIndex
        FillGrid()
        ' The edited row's data key, the query ID, selects which fields the sub-grid shows.
        FillSubGrid(CInt(grvItems.DataKeys(e.NewEditIndex).Value))
        'For display all field in text box at once on row editing. 
        For Each Row As GridViewRow In grvItems.Rows
            For i = 0 To Row.Cells.Count - 1
                Try
                    ' Only text boxes holding more than 12 characters become 50-pixel multiline
                    ' boxes; cells without a text box are passed over.
                    If Row.Cells(i).Controls.Count > 0 AndAlso TypeOf Row.Cells(i).Controls(0) Is TextBox AndAlso CType(Row.Cells(i).Controls(0), TextBox).Text.Length > 12 Then
                        Dim ControlText As TextBox = CType(Row.Cells(i).Controls(0), TextBox)
                        ControlText.TextMode = TextBoxMode.MultiLine
                        ControlText.Height = Unit.Pixel(50)
                    End If
                Catch ex As Exception
                End Try
            Next
        Next
    End Sub

    Protected Sub grvItems_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grvItems.RowDeleting
        query = tQueries.GetByID(grvItems.DataKeys(e.RowIndex).Value)
        query.Delete(True)
        FillGrid()
    End Sub

    Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
        ' Hides the field label, button and sub-grid, since no query is left in edit for them to
        ' belong to.
        lblQF.Visible = False
        btnNewSubItem.Visible = False
        grvItems.EditIndex = -1
        grdSubItems.Visible = False
        FillGrid()
    End Sub

    Protected Sub grvItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        query = tQueries.GetByID(grvItems.DataKeys(e.RowIndex).Value)
        query.QueryKey = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        query.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        query.QueryType = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
        query.QueryText = CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text
        query.Save(Date.Now)
        LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
        grvItems.EditIndex = -1
        grdSubItems.Visible = False
        FillGrid()
    End Sub

    Private Sub FillGrid()
        ' Single quotes in the group are doubled for the filter expression, so Tax's becomes
        ' 'Tax''s'.
        dvData = tQueries.GetDataViewFiltered("QueryType='" & ddlGroups.SelectedValue.Replace("'", "''") & "'").ToTable
        grvItems.DataSource = dvData
        grvItems.DataBind()

    End Sub

    Protected Sub grvItems_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles grvItems.PageIndexChanging
        ' Keeps the new page index and rebinds; the filter stays on the current group.
        grvItems.PageIndex = e.NewPageIndex
        FillGrid()
    End Sub

#End Region

#Region "GRDSubItems Events and Methods" 'grdSubItems_ events use nomenclature
    Protected Sub grdSubItems_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grdSubItems.RowDeleting
        ' The parent query is the one in edit in the main grid, and its ID comes from that row's
        ' data key.
        Dim QF As cQueryFields = Globals.Queries.GetByID(CInt(grvItems.DataKeys(grvItems.EditIndex).Value)).QueryFields
        Dim QZ As cQueryField = QF.GetByID(grdSubItems.DataKeys(e.RowIndex).Value.ToString)
        QZ.Delete(True)
        FillSubGrid(CInt(grvItems.DataKeys(grvItems.EditIndex).Value))
    End Sub

    Protected Sub grdSubItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grdSubItems.RowUpdating
        Dim QF As cQueryFields = Globals.Queries.GetByID(CInt(grvItems.DataKeys(grvItems.EditIndex).Value)).QueryFields
        Dim QZ As cQueryField = QF.GetByID(grdSubItems.DataKeys(e.RowIndex).Value.ToString)
        QZ = QF.GetByID(grdSubItems.DataKeys(e.RowIndex).Value)
        ' Cells 2 to 4 hold the edit text boxes for field name, question and type.
        QZ.FieldName = CType(grdSubItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        QZ.FieldQuestion = CType(grdSubItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        QZ.FieldType = CType(grdSubItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
        QZ.Save(FENRIZALib.FENRIZATime.Now())
        LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now()
        grdSubItems.EditIndex = -1
        FillSubGrid(CInt(grvItems.DataKeys(grvItems.EditIndex).Value))
    End Sub

    Protected Sub grdSubItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grdSubItems.RowCancelingEdit
        Me.grdSubItems.EditIndex = -1
        FillSubGrid(CInt(grvItems.DataKeys(grvItems.EditIndex).Value))
    End Sub

    Private Sub CreateNewSubItem()
        ' Does nothing when no query is in edit in the main grid; a query with no fields yet gets its first one here.
        If grvItems.EditIndex >= 0 Then
            ' The new field is created through the first query's field collection. Its QueryID
            ' below ties it to the query in edit, and FillSubGrid reads fields by QueryID from the
            ' database.
            Dim tQueryFields As cQueryFields = Globals.Queries.Items(0).QueryFields
            Dim newItem As cQueryField
            newItem = tQueryFields.CreateNew
            newItem.FieldName = "New Query Field"
            newItem.FieldQuestion = ""
            newItem.FieldType = ""
            newItem.QueryID = CInt(grvItems.DataKeys(grvItems.EditIndex).Value)
            newItem.Save()
            ' Sets edit mode on the index one past the old last field row, for example 3 when 3
            ' rows were shown.
            grdSubItems.EditIndex = grdSubItems.Rows.Count
            FillSubGrid(CInt(grvItems.DataKeys(grvItems.EditIndex).Value))
        End If
    End Sub

    Protected Sub grdSubItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grdSubItems.RowEditing
        Me.grdSubItems.EditIndex = e.NewEditIndex
        FillSubGrid(CInt(grvItems.DataKeys(grvItems.EditIndex).Value))
        'For showing all data of row in textbox on row editing.
        For Each row As GridViewRow In Me.grdSubItems.Rows
            For i = 0 To row.Cells.Count
                Try
                    ' A cell whose first control is not a text box throws on the cast; the empty
                    ' Catch ignores it and moves to the next cell.
                    If (CType(row.Cells(i).Controls(0), TextBox).Text.Length > 12) Then
                        Dim ControlText As TextBox = CType(row.Cells(i).Controls(0), TextBox)
                        ControlText.TextMode = TextBoxMode.MultiLine
                    End If
                Catch ex As Exception
                End Try
            Next
        Next
    End Sub

    ''' <summary>
    ''' gridID is Int16, so a query ID above 32767 throws an OverflowException when passed in. A
    ''' query with no fields hides the label and the sub-grid but keeps the New button, for its first field.
    ''' </summary>
    Private Sub FillSubGrid(ByVal gridID As Int16)
        Dim cmd As DbCommand
        Dim data As DataSet
        ' The query ID is passed as a parameter rather than joined into the SQL text.
        cmd = DataLayer.DataBase.GetCommand("SELECT QueryFieldID,FieldName,FieldQuestion,FieldType FROM tblQueryField WITH(NOLOCK) WHERE QueryID = @queryid")
        cmd.Parameters.Add(DataLayer.DataBase.Param("queryid", gridID))
        data = DataLayer.DataBase.ExecuteDataSet(cmd)
        dtData = data.Tables(0)
        If dtData.Rows.Count > 0 Then
            lblQF.Visible = True
            btnNewSubItem.Visible = True
            grdSubItems.Visible = True
            grdSubItems.DataSource = dtData
            grdSubItems.DataBind()
        Else
            lblQF.Visible = False
            btnNewSubItem.Visible = True
            grdSubItems.Visible = False
        End If
    End Sub

    Protected Sub btnNewSubItem_Click(sender As Object, e As EventArgs) Handles btnNewSubItem.Click
        CreateNewSubItem()
    End Sub

    Protected Sub ddlGroups_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlGroups.SelectedIndexChanged
        FillGrid()
    End Sub
#End Region

#Region "Class Variables"
    ''' <summary>
    ''' Holds the field table last loaded by FillSubGrid.
    ''' </summary>
    Dim dtData As DataTable
#End Region

End Class
