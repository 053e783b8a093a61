' Provides an admin GridView for RDC classification records, each with a code, description and
' active flag, open only to employees with the ViewAdminEditor right. Page_Load reloads the
' collection on each request before the grid and button events, which look up or create records in
' it. Every edit-state change or save sets EditIndex and then calls FillGrid, so the grid shows
' the collection's current data table with the right row in edit mode.
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.DataLayer


Public Class EditRdcClassifications
    Inherits ExcisePage

    ''' <summary>
    ''' Page fields are lost between requests, so InitPage fills this collection again each time and
    ''' the handlers use it.
    ''' </summary>
    Private _tRDCClassifications As cRDCClassifications = Nothing
    Private returnItem As cRDCClassification
    Private dvData As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'if logged on user is allowed to admin then load page
        If Not IsEmployee() Or Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
            ' Redirect ends the response, so the collection is not loaded for users who fail the
            ' check.
            Response.Redirect(ProperHomePage())
        Else
            InitPage()
        End If
    End Sub
    Protected Sub InitPage()

        _tRDCClassifications = New cRDCClassifications(DataLayer.DataBase, DataLayer.Globals)
        _tRDCClassifications.Load("SELECT * FROM [tblRdcClassification] WITH(NOLOCK) ORDER BY [description]")


        ' Only the first request binds here; grid changes on postback are rebound through
        ' FillGrid.
        If Not Page.IsPostBack Then
            'build the data table to display
            Dim dvData As DataTable = _tRDCClassifications.GetDataTable

            'bind the data to the Grid
            grvItems.DataSource = dvData
            grvItems.DataBind()
        End If
    End Sub
    Protected Sub btnCreateNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCreateNew.Click
        'creates a new item for us
        NewItem()


    End Sub
    Private Sub NewItem()

        ' The record is saved with an empty code and description and set active before the user
        ' enters any value.
        returnItem = _tRDCClassifications.CreateNew

        returnItem.Code = ""
        returnItem.Description = ""
        returnItem.Acitve = True

        returnItem.Save()

        'set the grid to edit mode
        grvItems.EditIndex = grvItems.Rows.Count

        ' EditIndex holds the row count from before this rebind; with 8 rows shown it is 8, the
        ' ninth row position.
        FillGrid()

    End Sub
    Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing

        grvItems.EditIndex = e.NewEditIndex
        FillGrid()

    End Sub

    Protected Sub grvItems_RowCancelingEdit(sender As Object, e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit

        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowUpdating(sender As Object, e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating

        ' The row's data key finds the record in the collection loaded by Page_Load for this
        ' request.
        returnItem = _tRDCClassifications.GetByID(grvItems.DataKeys(e.RowIndex).Value)

        ' Cells 2 to 4 are read by position, so they must match the grid's column order, and each
        ' cell's first control is its edit TextBox.
        returnItem.Code = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        returnItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        ' The text is converted implicitly, so it must be a value Acitve accepts, such as True or
        ' False, or the assignment throws.
        returnItem.Acitve = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text

        ' A save that throws skips the LastGlobalLoadTime update and the edit reset below.
        returnItem.Save(FENRIZALib.FENRIZATime.Now)

        'set global last update time
        LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

        'reset the edit index
        grvItems.EditIndex = -1

        FillGrid()

    End Sub

    ''' <summary>
    ''' Each handler calls this after setting EditIndex so the grid is redrawn in the matching edit
    ''' state.
    ''' </summary>
    Private Sub FillGrid()
        'build the data table to display
        dvData = _tRDCClassifications.GetDataTable

        'bind the data to the Grid
        grvItems.DataSource = dvData
        grvItems.DataBind()
    End Sub

End Class
