' Lets an authorised employee list, add and edit physical business locator records in one grid.
' Each request reloads the whole locator collection in InitPage. The grid handlers then look
' records up in it by the grid's data key, change and save them, and rebind through FillGrid. The
' grid's EditIndex decides which row is shown in edit mode, so each handler sets it before
' rebinding.
Imports FENRIZALib.NiceDataset
Imports FENRIZA.Excise.Remoting

Public Class EditPhysicalBusinessLocator
    Inherits ExcisePage

#Region "Class Variables"
    Private _tPhysicalBusinessLocator As cPhysicalBusinessLocators = Nothing
    Private returnItem As cPhysicalBusinessLocator
    Private dvData As DataTable
#End Region

#Region "Page Events For EditPhysicalBusinessLocator Page"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A user who is not an employee, or who lacks the editor right, is sent home and the page
        ' is never initialised.
        If Not IsEmployee() Or Not CurrentUser().Rights.CanAccess("ViewAdminEditor") Then
            Response.Redirect(ProperHomePage)
        Else
            InitPage()
        End If
    End Sub
#End Region

#Region "InitPage() For EditPhysicalBusinessLocator Page"
    Protected Sub InitPage()
        'Create the locator collection and load it with the Sql command.
        _tPhysicalBusinessLocator = New cPhysicalBusinessLocators(DataLayer.DataBase, DataLayer.Globals)
        ' The load runs on postbacks too, because the click and grid handlers fire after Load and
        ' need the collection filled to create or find records.
        _tPhysicalBusinessLocator.Load("SELECT * FROM [tblPhysicalBusinessLocator] WITH(NOLOCK) ORDER BY [name]")
        ' Only the first request binds here; on postbacks the event handlers rebind after their
        ' changes.
        If Not Page.IsPostBack Then
            Dim dtDown = _tPhysicalBusinessLocator.GetDataTable()

            grvItems.DataSource = dtDown
            grvItems.DataBind()
        End If
    End Sub
#End Region

#Region "btnCreateNew_Click and NewItem() For EditPhysicalBusinessLocator Page"
    Protected Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        NewItem()
    End Sub

    Private Sub NewItem()
        'Create a new item in the locator collection.
        returnItem = _tPhysicalBusinessLocator.CreateNew
        'Assign default record for this instance.
        returnItem.Code = ""
        returnItem.Name = ""
        returnItem.Description = ""
        returnItem.Acitve = True
        returnItem.Save()
        ' With 5 rows shown, the edit index becomes 5, one past the old last row, so edit mode
        ' falls on a row added at the end.
        grvItems.EditIndex = grvItems.Rows.Count
        FillGrid()
    End Sub
#End Region

#Region "GridView Logic For EditPhysicalBusinessLocator Page"
    Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing
        grvItems.EditIndex = e.NewEditIndex
        FillGrid()
    End Sub

    'When Cancel button is clicked in RowCancelingEdit then row is exit from Edit mode.
    Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    'In RowUpdating of GridView of row data will update as user changes and clicked update button.
    Protected Sub grvItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        returnItem = _tPhysicalBusinessLocator.GetByID(grvItems.DataKeys(e.RowIndex).Value)
        ' Cells 2 to 5 hold the edit text boxes for code, name, description and active, in that
        ' order; changing the grid's column layout breaks these casts.
        returnItem.Code = CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        returnItem.Name = CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        returnItem.Description = CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text
        returnItem.Acitve = CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text
        returnItem.Save(FENRIZALib.FENRIZATime.Now)
        LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
        grvItems.EditIndex = -1
        FillGrid()
    End Sub
#End Region

#Region "FillGrid() For EditPhysicalBusinessLocator Page"
    Private Sub FillGrid()
        ' Rebinds from the collection loaded in InitPage during this request rather than running a
        ' new query.
        dvData = _tPhysicalBusinessLocator.GetDataTable()
        grvItems.DataSource = dvData
        grvItems.DataBind()
    End Sub
#End Region


End Class
