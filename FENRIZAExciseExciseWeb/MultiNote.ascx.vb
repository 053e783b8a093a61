Option Compare Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Core
Imports FENRIZALib
Imports Telerik.Web.UI
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Partial Public Class MultiNote
    Inherits ExciseWebControl

#Region "variables"

    Protected WithEvents AjaxManagerProxy1 As Global.Telerik.Web.UI.RadAjaxManagerProxy

    Protected WithEvents LoadingPanel1 As Global.Telerik.Web.UI.RadAjaxLoadingPanel

    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image

    ''' <summary>
    ''' Grid of notes for one source record; its Delete, Insert, Update, ItemCreated, ItemDataBound
    ''' and NeedDataSource events are all handled further down in this class.
    ''' </summary>
    Protected WithEvents NotesGrid As Global.Telerik.Web.UI.RadGrid

#End Region

#Region "Methods"

    ''' <summary>
    ''' Only stores into _InsertEnabled, and Page_Load resets it on every request from the
    ''' CreateAccountNotes right, so a value set by the host page before Load is overwritten.
    ''' </summary>
    Public Property LinkButton2Enabled() As Boolean
        Get
            Return _InsertEnabled
        End Get
        Set(ByVal Value As Boolean)
            _InsertEnabled = Value
        End Set
    End Property

#End Region

#Region "Core Implementation"

    ''' <summary>
    ''' Kept in ViewState so it survives postbacks, and reads as an empty string when never set.
    ''' Together with SourceField and SourceID it names the parent record: NeedDataSource loads
    ''' notes by these three values and InsertCommand links new notes with them, so set all three
    ''' before the grid first binds.
    ''' </summary>
    Property SourceTable() As String
        Get
            Return StringUtils.GetString(ViewState("SourceTable"), "")
        End Get
        Set(ByVal Value As String)
            ViewState("SourceTable") = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in ViewState like SourceTable and converted back through Conversion.CIntFromObj on
    ''' every read.
    ''' </summary>
    Property SourceID() As Integer
        Get
            Return Conversion.CIntFromObj(ViewState("SourceID"))
        End Get
        Set(ByVal Value As Integer)
            ViewState("SourceID") = Value
        End Set
    End Property

    Property SourceField() As String
        Get
            Return StringUtils.GetString(ViewState("SourceField"), "")
        End Get
        Set(ByVal value As String)
            ViewState("SourceField") = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every request, postbacks included, from the current user's rights.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Put user code to initialize the page here

        LinkButton2Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateAccountNotes")
    End Sub

    ''' <summary>
    ''' You can use this method to prepare data at the control level, but the calling page knows
    ''' ahead of time what the ID of the group will be.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InitControl()

        ' Rebind makes the grid raise NeedDataSource, which reloads the notes from SourceTable,
        ' SourceField and SourceID, so the caller must set those properties first.
        With DataLayer
            NotesGrid.Rebind()
        End With

    End Sub

    ''' <summary>
    ''' Feeds the category drop-down in the edit form; ItemCreated binds it only when the list is
    ''' still empty.
    ''' </summary>
    Protected Function GetCategoryTypes() As DataTable

        Return GetNoteCatagories()

    End Function

    ''' <summary>
    ''' The note is found by its "NoteID" data key at the item's index, so the grid must declare
    ''' NoteID among its data keys.
    ''' </summary>
    Private Sub NotesGrid_DeleteCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.DeleteCommand

        If e.CommandName = "Delete" Then
            If Not e.Item Is Nothing Then
                Dim noteID As Integer = Conversion.CIntFromObj(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("NoteID"))

                With DataLayer
                    Dim userNote As New cNote(.DataBase, .Globals)

                    ' Load the data item from the database
                    userNote.Load(noteID)

                    ' Delete the item
                    If userNote.ID > 0 AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesDelete") AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesEdit") Then
                        userNote.Delete(True)
                    End If

                    e.Item.Edit = False
                End With

                ' Rebind the grid
                NotesGrid.Rebind()
            End If
        End If

    End Sub

    Private Sub NotesGrid_EditCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.EditCommand

    End Sub

    Dim _InsertEnabled As Boolean
    ''' <summary>
    ''' Builds a new note from the insert form's controls and links it to the current source record.
    ''' Its type "ADMIN" matches the filter NeedDataSource loads with, so the new note appears after
    ''' the rebind.
    ''' </summary>
    Private Sub NotesGrid_InsertCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.InsertCommand

        If Not e.Item Is Nothing Then

            With DataLayer
                Dim usernote As New cNote(.DataBase, .Globals)
                Dim noteData As TextBox = e.Item.FindControl("txtNoteData")
                Dim flagAccount As CheckBox = e.Item.FindControl("chkFlagAccount")
                Dim hlAudit As HyperLink = e.Item.FindControl("hlViewAudit")
                Dim category As DropDownList = e.Item.FindControl("ddlCategory")

                usernote.NoteLinkID = SourceID
                usernote.NoteLinkTable = SourceTable
                usernote.NoteLinkField = SourceField
                usernote.NoteType = "ADMIN"
                usernote.NoteText = noteData.Text
                hlAudit.Visible = False
                Try
                    ' An empty selection becomes "GENERAL". Any exception while reading the
                    ' drop-down is swallowed, so the note keeps whatever category cNote starts
                    ' with.
                    usernote.NoteCategory = IIf(category.SelectedValue = "", "GENERAL", category.SelectedValue).ToString

                Catch
                End Try
                ' On a fresh note FlagParent is still its initial value, so checking the box
                ' stamps FlagDate with the current date. This test must run before FlagParent is
                ' assigned on the next line.
                If Not usernote.FlagParent AndAlso flagAccount.Checked Then usernote.FlagDate = DataLayer.CurrentDate()
                usernote.FlagParent = flagAccount.Checked
                usernote.Save()
                e.Item.Edit = False
                ' Clearing IsItemInserted closes the insert form before the rebind redraws the
                ' grid.
                NotesGrid.MasterTableView.IsItemInserted = False
            End With

            NotesGrid.Rebind()
        End If

    End Sub

    Private Sub NotesGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles NotesGrid.ItemCreated

        ' This event is for managing the insert panel
        If TypeOf e.Item Is GridEditFormItem Then

            ' Edit-form items serve both the insert panel and the edit panel of an existing row;
            ' IsItemInserted tells them apart.
            If e.Item.OwnerTableView.IsItemInserted Then

                With DataLayer

                    Dim btnDelete As Button = e.Item.FindControl("btnDelete")
                    If Not btnDelete Is Nothing Then btnDelete.Visible = False

                    Dim lblUser As Label = e.Item.FindControl("lblUser")

                    If Not lblUser Is Nothing Then
                        lblUser.Text = .GetUserCodeString(.CurrentUser.UserID, "Unknown")
                        lblUser.ToolTip = "User ID " & .CurrentUser.UserID
                    End If

                    ' Telerik's RadGrid treats the "PerformInsert" command name as an insert, so
                    ' the shared Update button raises InsertCommand in this form.
                    Dim btnInsert As Button = e.Item.FindControl("btnUpdate")
                    If Not btnInsert Is Nothing Then
                        btnInsert.Text = "Insert"
                        btnInsert.CommandName = "PerformInsert"
                    End If
                End With

            Else ' managing the rows of data

                ' DataItem can be Nothing when the item is recreated without data binding, so
                ' every use of nte below is guarded.
                Dim nte As cNote = e.Item.DataItem
                Dim lblUser As Label = e.Item.FindControl("lblUser")
                Dim lblCreateUser As Label = e.Item.FindControl("lblCreateUser")
                Dim lblAlertDate As Label = e.Item.FindControl("lblAlertDate")
                Dim chkFlagAccount As CheckBox = e.Item.FindControl("chkFlagAccount")
                Dim ddlCategory As DropDownList = e.Item.FindControl("ddlCategory")
                Dim txtNoteData As TextBox = e.Item.FindControl("txtNoteData")
                Dim btnUpdate As Button = e.Item.FindControl("btnUpdate")
                Dim btnDelete As Button = e.Item.FindControl("btnDelete")

                Dim hlAudit As HyperLink = e.Item.FindControl("hlViewAudit")

                If Not hlAudit Is Nothing AndAlso Not nte Is Nothing Then
                    ' Links to the audit log for this note's row, passing the current URL encoded
                    ' so the log page can return here.
                    hlAudit.NavigateUrl = String.Concat("~/admin/viewauditlog.aspx?table=tblNote&rowid=", nte.ID.ToString, "&prevpage=", HttpUtility.UrlEncode(Request.RawUrl))
                End If

                If Not btnUpdate Is Nothing Then
                    btnUpdate.Text = "Update"
                    btnUpdate.CommandName = "Update"
                End If

                If Not btnDelete Is Nothing Then
                    btnDelete.Visible = Not InSupportMode OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesDelete")

                End If

                If Not lblUser Is Nothing AndAlso Not nte Is Nothing Then
                    lblUser.Text = nte.ModifiedUsername("(Unknown)")
                    lblUser.ToolTip = "User ID " & nte.ModifyByUserID
                    Try
                        ' The category list is bound only once. If the note's code is not a known
                        ' category the first entry is selected instead, and any failure, such as a
                        ' value missing from the list, is swallowed.
                        If ddlCategory.Items.Count = 0 Then
                            ddlCategory.DataSource = GetCategoryTypes()
                            ddlCategory.DataBind()
                        End If
                        If ddlCategory.Items.Count > 0 Then
                            If Globals.NoteCategories.GetByCode(nte.NoteCategory) Is Nothing Then
                                ddlCategory.SelectedIndex = 0
                            Else
                                ddlCategory.SelectedValue = nte.NoteCategory
                            End If
                        End If
                    Catch
                    End Try

                    If Not lblCreateUser Is Nothing Then
                        lblCreateUser.Text = nte.CreateUsername("(Unknown)")
                        lblCreateUser.ToolTip = "User ID " & nte.CreateByUserID
                    End If
                    chkFlagAccount.Checked = nte.FlagParent
                    ' A VB date literal holding only a time falls on the minimum date, so the
                    ' alert date is shown only once FlagDate has been set.
                    If nte.FlagDate > #12:00:00 AM# Then
                        lblAlertDate.Text = " | Alert Modified: " & nte.FlagDate.ToString
                    End If
                End If

                If Not ddlCategory Is Nothing AndAlso Not txtNoteData Is Nothing AndAlso Not btnUpdate Is Nothing AndAlso Not btnDelete Is Nothing Then


                    ' NotesEdit governs the text and category and NotesFlagEdit governs the flag.
                    ' Update shows if either is allowed, and Delete needs both NotesDelete and
                    ' NotesEdit, the same pair DeleteCommand checks.
                    Dim canWrite As Boolean = ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesEdit")

                    btnUpdate.Enabled = True
                    ddlCategory.Enabled = canWrite
                    btnUpdate.Text = "Update"
                    txtNoteData.ReadOnly = Not canWrite

                    chkFlagAccount.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesFlagEdit")
                    btnUpdate.Visible = canWrite OrElse chkFlagAccount.Enabled
                    btnDelete.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("NotesDelete") AndAlso canWrite

                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Formats the display rows; edit forms are handled in ItemCreated.
    ''' </summary>
    Private Sub NotesGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles NotesGrid.ItemDataBound

        If TypeOf e.Item Is GridDataItem Then
            Dim item As GridDataItem = CType(e.Item, GridDataItem)
            Dim note As cNote = item.DataItem
            Dim nc As cNoteCategory = Nothing

            ' Text longer than 82 characters is cut. A 100-character note shows its first 82
            ' characters followed by "... (More)", and the tooltip carries up to 1000 characters.
            ' The shown text is HTML-encoded so it appears literally rather than being read as
            ' markup.
            If note.NoteText.Length > 82 Then
                item("NoteText").Text = HttpUtility.HtmlEncode(note.NoteText.Substring(0, 82)) & "... (More)"
                item("NoteText").ToolTip = "Last Modified: " & note.ModifyDate.ToString & " by " & note.ModifiedUsername("(Unknown)") & vbCrLf & "--" & Left(note.NoteText, 1000) & vbCrLf & "*** Click View To See Remainder of Note ***"
            Else
                item("NoteText").Text = HttpUtility.HtmlEncode(note.NoteText)
                item("NoteText").ToolTip = "Last Modified: " & note.ModifyDate.ToString & " by " & note.ModifiedUsername("(Unknown)")
            End If

            If note.FlagParent Then
                ' Flagged notes show the alert image.
                Dim imgAlert As Image = e.Item.FindControl("imgAlert")

                imgAlert.Visible = True
            End If
            Dim lblCat As Label = e.Item.FindControl("lblCat")

            ' Now let's look up the category information
            If Not lblCat Is Nothing Then
                lblCat.Text = note.NoteCategory


                ' The raw category code is displayed, and its description goes into the tooltip
                ' when the code is known.
                nc = Globals.NoteCategories.GetByCode(note.NoteCategory)

                If nc Is Nothing Then
                    lblCat.ToolTip = "(Unknown NoteCategory)"
                Else
                    lblCat.ToolTip = nc.Description
                End If

            End If

            ' Now let's check to see if the note is hidden
            If note.CanUserView = False Then
                ' Notes the user may not view stay in the data source but are neither rendered nor
                ' displayed.
                e.Item.Display = False
                e.Item.Visible = False
            Else
            End If
        Else
        End If

    End Sub

    Private Sub NotesGrid_ItemInserted(ByVal source As Object, ByVal e As Telerik.Web.UI.GridInsertedEventArgs) Handles NotesGrid.ItemInserted
        If Not e.Item Is Nothing Then
            ' Leaves insert mode after an insert the grid performed automatically.
            e.KeepInInsertMode = False
        End If
    End Sub

    Private Sub NotesGrid_ItemUpdated(ByVal source As Object, ByVal e As Telerik.Web.UI.GridUpdatedEventArgs) Handles NotesGrid.ItemUpdated
        If Not e.Item Is Nothing Then
            ' Leaves edit mode after an update the grid performed automatically.
            e.KeepInEditMode = False
        End If
    End Sub

    Private Sub NotesGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles NotesGrid.NeedDataSource
        With DataLayer
            Dim m_Notes As New cNotes(.DataBase, .Globals)

            ' Loads only "ADMIN" notes for the current source record, the same type InsertCommand
            ' writes.
            m_Notes.LoadByTableID(SourceTable, SourceField, SourceID, "ADMIN")

            Try
                ' A blank or whitespace setting leaves the load order unchanged. A sort that
                ' throws is rethrown as an ApplicationException naming the setting and its value.
                If Settings.MultinoteDefaultSort.Trim() <> "" Then m_Notes.Sort(Globals.Settings.MultinoteDefaultSort)
            Catch exx As Exception
                Throw New ApplicationException("Invalid Sort String in Setting ""MultinoteDefaultSort"" please change this setting to something else: " & Settings.MultinoteDefaultSort, exx)
            End Try
            NotesGrid.DataSource = m_Notes
        End With

    End Sub

    ''' <summary>
    ''' Reloads the note by its data key and overwrites its text, category and flag from the edit
    ''' form.
    ''' </summary>
    Private Sub NotesGrid_UpdateCommand(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles NotesGrid.UpdateCommand


        If e.CommandName = "Update" Then
            If Not e.Item Is Nothing Then

                Dim usernoteID As Integer = Conversion.CIntFromObj(e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)("NoteID"))

                With DataLayer
                    Dim usernote As New cNote(.DataBase, .Globals)
                    Dim noteData As TextBox = e.Item.FindControl("txtNoteData")
                    Dim flagAccount As CheckBox = e.Item.FindControl("chkFlagAccount")

                    Dim category As DropDownList = e.Item.FindControl("ddlCategory")
                    ' Load the data item from the database
                    usernote.Load(usernoteID)

                    ' Set the values
                    usernote.NoteText = noteData.Text
                    Try
                        usernote.NoteCategory = category.SelectedValue

                    Catch
                    End Try
                    ' AndAlso binds tighter than OrElse, so FlagDate is stamped whenever the flag
                    ' changes in either direction. For example, unchecking the box on a flagged
                    ' note records the current date and then clears FlagParent.
                    If Not usernote.FlagParent AndAlso flagAccount.Checked OrElse usernote.FlagParent AndAlso Not flagAccount.Checked Then usernote.FlagDate = DataLayer.CurrentDate()
                    usernote.FlagParent = flagAccount.Checked
                    ' Save the item
                    usernote.Save()
                    e.Item.Edit = False
                End With

                ' Rebind the grid
                NotesGrid.Rebind()
            End If
        End If
    End Sub

#End Region

End Class
