Option Compare Text

Imports System.Web
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Shows the notes linked to one source record in a Telerik grid. NeedDataSource loads them, and
''' the Insert, Update and Delete commands write through cNote and then call Rebind, which loads
''' them again.
''' </summary>
Public Class ReturnMultiNote
    Inherits ExciseWebControl


#Region "Properties"

    ''' <summary>
    ''' Holds the value of LinkButton2Enabled.
    ''' </summary>
    Private _InsertEnabled As Boolean

    Public Property LinkButton2Enabled As Boolean
        Get
            Return _InsertEnabled
        End Get
        Set(ByVal value As Boolean)
            _InsertEnabled = value
        End Set
    End Property

#End Region

#Region "Public properties"
    ''' <summary>
    ''' Kept in ViewState so it survives postbacks, and it reads back as "" when unset. SourceTable,
    ''' SourceField and SourceID together pick the parent record: NeedDataSource filters on them and
    ''' InsertCommand copies them onto each new note.
    ''' </summary>
    Public Property SourceTable() As String
        Get
            Return StringUtils.GetString(ViewState("SourceTable"), "")
        End Get
        Set(ByVal value As String)
            ViewState("SourceTable") = value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState, and the raw ViewState value goes through CIntFromObj, so the number
    ''' survives postbacks.
    ''' </summary>
    Public Property SourceID() As Int32
        Get
            Return Conversion.CIntFromObj(ViewState("SourceID"))
        End Get
        Set(ByVal value As Int32)
            ViewState("SourceID") = value
        End Set
    End Property

    Public Property SourceField() As String
        Get
            Return StringUtils.GetString(ViewState("SourceField"), "")
        End Get
        Set(ByVal value As String)
            ViewState("SourceField") = value
        End Set
    End Property
#End Region


#Region "Controls Events"

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.IsPostBack Then
        End If
    End Sub

    ''' <summary>
    ''' Rebind raises NeedDataSource, which reads SourceTable, SourceField and SourceID, so those
    ''' properties must be set before this is called.
    ''' </summary>
    Public Sub InitControl()
        Dim lcData As ExciseDataLayer = Me.DataLayer

        NotesGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Always returns False.
    ''' </summary>
    Protected Function ShowAlertBox() As Boolean
        Return False
    End Function


    ''' <summary>
    ''' Supplies the rows that fill ddlCategory in the edit form when the list has no items yet.
    ''' </summary>
    Protected Function GetCategoryTypes() As DataTable
        Return Me.GetNoteCatagories()
    End Function

#End Region



#Region "Note Grid Event Handlers"

    Private Sub NotesGrid_DeleteCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.DeleteCommand
        If DirectCast(e, CommandEventArgs).CommandName = "Delete" Then
            If e.Item IsNot Nothing Then
                Dim lcData As ExciseDataLayer = Me.DataLayer
                Dim lcNote As New cNote(lcData.DataBase, lcData.Globals)

                ' The NoteID key is read from the data keys at the clicked row's index, so the
                ' note is reloaded from the database rather than taken from the grid.
                lcNote.Load(Conversion.CIntFromObj(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item("NoteID")))

                ' Deletion needs a loaded note (ID above 0), both the NotesDelete and NotesEdit
                ' rights, and normal mode. If any check fails, nothing is deleted and no message
                ' is shown, but the grid still leaves edit mode and rebinds.
                If lcNote.ID > 0 AndAlso CurrentUser.Rights.CanAccess("NotesDelete") AndAlso CurrentUser.Rights.CanAccess("NotesEdit") AndAlso Not Me.InSupportMode Then
                    lcNote.Delete(True)
                End If
                e.Item.Edit = False
                Me.NotesGrid.Rebind()
            End If
        End If
    End Sub

    Private Sub NotesGrid_EditCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.EditCommand
    End Sub

    Private Sub NotesGrid_InsertCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.InsertCommand
        If e.Item IsNot Nothing Then
            Dim lcData As ExciseDataLayer = Me.DataLayer
            Dim lcNote As New cNote(lcData.DataBase, lcData.Globals)

            Dim txtNote As TextBox = CType(e.Item.FindControl("txtNoteData"), TextBox)
            Dim ddlCategory As DropDownList = CType(e.Item.FindControl("ddlCategory"), DropDownList)

            ' These three link values tie the note to the parent record that NeedDataSource
            ' filters on, so the new row appears after the rebind.
            lcNote.NoteLinkID = Me.SourceID
            lcNote.NoteLinkTable = Me.SourceTable
            lcNote.NoteLinkField = Me.SourceField

            ' The type must be "ADMIN" to match the type filter in NeedDataSource; with any other
            ' type the note would be saved but not listed.
            lcNote.NoteType = "ADMIN"
            lcNote.NoteText = txtNote.Text
            ' An empty selection falls back to "GENERAL". IIf returns Object, hence the cast to
            ' String.
            lcNote.NoteCategory = CType(IIf(ddlCategory.SelectedValue = "", "GENERAL", ddlCategory.SelectedValue), String)

            lcNote.Save()
            e.Item.Edit = False
            ' Clearing IsItemInserted closes the insert form, so the rebind shows the plain list.
            Me.NotesGrid.MasterTableView.IsItemInserted = False
            Me.NotesGrid.Rebind()
        End If
    End Sub

    Private Sub NotesGrid_ItemCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.ItemCommand
        If DirectCast(e, CommandEventArgs).CommandName = "PerformInsert" Then

        End If
    End Sub

    Private Sub NotesGrid_ItemCreated(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles NotesGrid.ItemCreated
        ' This event triggers prior to ItemDataBound and is also used to localize the grid
        ' All actual setting of control properties, data and visibility must be done at
        ' the ItemDataBound event.

        If TypeOf e.Item Is GridEditFormItem Then    ' for both insert and edit
            ' The same edit form is used for inserting and editing, so IsItemInserted decides
            ' which setup runs.
            If e.Item.OwnerTableView.IsItemInserted Then
                ' Insert Mode
                Dim lcData As ExciseDataLayer = Me.DataLayer
                ' A note being inserted has no saved record yet, so its delete button is hidden.
                Dim btnDelete As Button = CType(e.Item.FindControl("btnDelete"), Button)

                If Not btnDelete Is Nothing Then
                    btnDelete.Visible = False
                End If

                Dim lblUser As Label = CType(e.Item.FindControl("lblUser"), Label)
                If Not lblUser Is Nothing Then
                    ' While inserting, the author shown is the current user, because no note
                    ' exists yet to report who last changed it.
                    lblUser.Text = lcData.GetUserCodeString(lcData.CurrentUser.UserID, "Unknown")
                    lblUser.ToolTip = "User ID " & lcData.CurrentUser.UserID
                End If

                ' Because we have a "When Insert Update" button, in insert mode the command name is "Update"
                ' But we need to set it to PerformInsert so that we can handle the events correctly to see if we are inserting or updating
                Dim btnUpdate As Button = CType(e.Item.FindControl("btnUpdate"), Button)
                If Not btnUpdate Is Nothing Then
                    btnUpdate.Text = "Insert"
                    btnUpdate.CommandName = "PerformInsert"
                End If
            Else
                ' Edit Mode
                Dim lcNote As cNote = CType(e.Item.DataItem, cNote)

                Dim lblUser As Label = CType(e.Item.FindControl("lblUser"), Label)
                Dim ddlCategory As DropDownList = CType(e.Item.FindControl("ddlCategory"), DropDownList)
                Dim txtNote As TextBox = CType(e.Item.FindControl("txtNoteData"), TextBox)
                Dim btnUpdate As Button = CType(e.Item.FindControl("btnUpdate"), Button)
                Dim btnDelete As Button = CType(e.Item.FindControl("btnDelete"), Button)
                Dim hlAudit As HyperLink = CType(e.Item.FindControl("hlViewAudit"), HyperLink)

                If hlAudit IsNot Nothing AndAlso lcNote IsNot Nothing Then
                    hlAudit.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblNote&rowid=" & lcNote.ID.ToString & "&prevpage=" & HttpUtility.UrlEncode(Me.Request.RawUrl)
                End If

                If btnUpdate IsNot Nothing Then
                    btnUpdate.Text = "Update"
                    btnUpdate.CommandName = "Update"
                End If

                If btnDelete IsNot Nothing Then
                    ' This is only a first setting. When all four controls are found, the rights
                    ' block further down sets the delete button's visibility again.
                    btnDelete.Visible = Not Me.InSupportMode OrElse CurrentUser.Rights.CanAccess("NotesDelete")
                End If

                If lblUser IsNot Nothing AndAlso lcNote IsNot Nothing Then
                    lblUser.Text = lcNote.ModifiedUsername("(Unknown)")
                    lblUser.ToolTip = "User ID " & lcNote.ModifyByUserID.ToString
                End If

                If ddlCategory IsNot Nothing Then

                    ' The list is filled only while it is empty, so items that already exist are
                    ' not bound a second time.
                    If ddlCategory.Items.Count = 0 Then
                        ddlCategory.DataSource = Me.GetCategoryTypes
                        ddlCategory.DataBind()
                    End If

                    Try
                        ' An unknown category code selects the first item, because setting
                        ' SelectedValue to a value that is not in the list throws. If lcNote is
                        ' Nothing, the exception is caught and the first item is selected too.
                        If Globals.NoteCategories.GetByCode(lcNote.NoteCategory) Is Nothing Then
                            ddlCategory.SelectedIndex = 0
                        Else
                            ddlCategory.SelectedValue = lcNote.NoteCategory
                        End If
                    Catch
                        ddlCategory.SelectedIndex = 0
                    End Try

                End If


                ' The rights are applied only when all four controls exist. Without NotesEdit, the
                ' category and text are locked and Update is hidden.
                If ddlCategory IsNot Nothing AndAlso txtNote IsNot Nothing AndAlso btnUpdate IsNot Nothing AndAlso btnDelete IsNot Nothing Then
                    Dim lbAccess As Boolean = CurrentUser.Rights.CanAccess("NotesEdit")

                    ddlCategory.Enabled = lbAccess
                    txtNote.ReadOnly = Not lbAccess
                    btnUpdate.Visible = CurrentUser.Rights.CanAccess("NotesEdit")
                    ' Delete stays visible only with both NotesDelete and NotesEdit and outside
                    ' support mode. For example, a user with both rights in support mode gets no
                    ' delete button.
                    btnDelete.Visible = If(Not CurrentUser.Rights.CanAccess("NotesDelete"), False, lbAccess AndAlso Not Me.InSupportMode)

                End If
            End If
        End If
    End Sub

    Private Sub NotesGrid_ItemDataBound(sender As Object, e As Telerik.Web.UI.GridItemEventArgs) Handles NotesGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            Dim lcItem As GridDataItem = CType(e.Item, GridDataItem)
            Dim lcNote As cNote = CType(lcItem.DataItem, cNote)
            Dim lcCategory As cNoteCategory = New cNoteCategory(Me.DataLayer.DataBase, Me.Globals)

            ' Notes longer than 82 characters show only their first 82 characters plus "...
            ' (More)". For a 100-character note, the cell shows characters 1 to 82 and the tooltip
            ' holds all 100; the tooltip is capped at the first 1000 characters.
            If lcNote.NoteText.Length > 82 Then
                lcItem("NoteText").Text = HttpUtility.HtmlEncode(lcNote.NoteText.Substring(0, 82)) & "... (More)"
                lcItem("NoteText").ToolTip = "Last Modified: " & lcNote.ModifyDate.ToString & " by " & lcNote.ModifiedUsername("(Unknown)") & vbCrLf & "--" & Left(lcNote.NoteText, 1000) & vbCrLf & "*** Click View To See Remainder of Note ***"
            Else
                ' The text is HTML-encoded so markup typed into a note displays as plain text.
                lcItem("NoteText").Text = HttpUtility.HtmlEncode(lcNote.NoteText)
                lcItem("NoteText").ToolTip = "Last Modified: " & lcNote.ModifyDate.ToString & " by " & lcNote.ModifiedUsername("(Unknown)")
            End If

            ' The alert image is only switched on here. For unflagged notes it keeps whatever
            ' visibility the markup gives it.
            If lcNote.FlagParent Then
                Dim imgAlert As Image = CType(e.Item.FindControl("imgAlert"), Image)

                imgAlert.Visible = True
            End If

            ' The cell shows the category code, and the tooltip shows its description.
            Dim lblCat As Label = CType(e.Item.FindControl("lblCat"), Label)

            lblCat.Text = lcNote.NoteCategory
            lblCat.ToolTip = lcNote.NoteCategoryDescription
        End If
    End Sub

    Private Sub NotesGrid_ItemInserted(source As Object, e As Telerik.Web.UI.GridInsertedEventArgs) Handles NotesGrid.ItemInserted
        If e.Item IsNot Nothing Then
            ' Clearing KeepInInsertMode closes the insert form after the grid reports the insert.
            e.KeepInInsertMode = False
        End If
    End Sub

    Private Sub NotesGrid_ItemUpdated(source As Object, e As Telerik.Web.UI.GridUpdatedEventArgs) Handles NotesGrid.ItemUpdated
        If e.Item IsNot Nothing Then
            ' Clearing KeepInEditMode closes the edit form after the grid reports the update.
            e.KeepInEditMode = False
        End If
    End Sub

    Private Sub NotesGrid_NeedDataSource(source As Object, e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles NotesGrid.NeedDataSource
        Dim lcData As ExciseDataLayer = Me.DataLayer

        Dim laNotes As New cNotes(lcData.DataBase, lcData.Globals)

        ' Loads only "ADMIN" notes for this table, field and ID, the same type that InsertCommand
        ' writes.
        laNotes.LoadByTableID(Me.SourceTable, Me.SourceField, Me.SourceID, "ADMIN")

        Try

            ' A blank setting keeps the order from the load. Otherwise the setting's text is
            ' passed to Sort as it stands.
            If Globals.Settings.MultinoteDefaultSort.Trim <> "" Then
                laNotes.Sort(Globals.Settings.MultinoteDefaultSort)
            End If
        Catch ex As Exception
            ' A bad sort string is rethrown with the setting's value in the message, and the
            ' original error is kept as the inner exception.
            Throw New ApplicationException("Invalid Sort String in Setting ""MultinoteDefaultSort"" please change this setting to something else: " & Globals.Settings.MultinoteDefaultSort, ex)
        End Try


        ' The grid binds this collection itself after the handler returns, so there is no DataBind
        ' call here.
        NotesGrid.DataSource = laNotes
    End Sub

    Private Sub NotesGrid_UpdateCommand(source As Object, e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.UpdateCommand
        If DirectCast(e, CommandEventArgs).CommandName = "Update" Then
            If e.Item IsNot Nothing Then
                Dim lcData As ExciseDataLayer = Me.DataLayer
                Dim lcNote As New cNote(lcData.DataBase, lcData.Globals)

                ' The note is reloaded by its key, and only its text and category are overwritten,
                ' so the other stored fields keep their loaded values when saved.
                lcNote.Load(Conversion.CIntFromObj(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex).Item("NoteID")))

                Dim txtNote As TextBox = CType(e.Item.FindControl("txtNoteData"), TextBox)
                Dim ddlCategory As DropDownList = CType(e.Item.FindControl("ddlCategory"), DropDownList)

                lcNote.NoteText = txtNote.Text
                ' Unlike an insert, the selected category is stored as is, with no "GENERAL"
                ' fallback.
                lcNote.NoteCategory = ddlCategory.SelectedValue
                lcNote.Save()
                e.Item.Edit = False
                Me.NotesGrid.Rebind()
            End If
        End If
    End Sub

#End Region


End Class
