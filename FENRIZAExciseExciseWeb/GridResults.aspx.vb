Option Compare Text
Imports System.Data
Imports System.Collections
Imports FENRIZA.Excise.Remoting
Imports Telerik.Web.UI
Public Class GridResults
    Inherits ExcisePage

    ''' <summary>
    ''' Query key passed to Globals.Queries.GetByQueryKey; an empty value means no data is loaded.
    ''' </summary>
    Private obj As String = String.Empty
    ''' <summary>
    ''' Values copied into the query fields named s1, s2 and s3 before the query runs.
    ''' </summary>
    Private s1 As String = String.Empty
    Private s2 As String = String.Empty
    Private s3 As String = String.Empty
    ''' <summary>
    ''' Index of the DataSet table that is shown and edited, although table 0 is still the one
    ''' checked for rows before binding.
    ''' </summary>
    Private tbl As Integer = 0
    ''' <summary>
    ''' Name of the table being edited, kept to word characters. The text after its first three
    ''' characters plus "ID" names the key column, e.g. tblFieldDefault gives FieldDefaultID. Empty
    ''' means the grid is read-only.
    ''' </summary>
    Private edit As String = String.Empty
    Private _DataProvided As DataSet
    Public Property DataProvided() As DataSet
        Get
            Return Me._DataProvided
        End Get
        Set(ByVal Value As Data.DataSet)
            Me._DataProvided = Value
        End Set
    End Property
    Private _Query As FENRIZA.Excise.Remoting.cQuery
    Public Property pQ() As FENRIZA.Excise.Remoting.cQuery
        Get
            Return Me._Query
        End Get
        Set(ByVal Value As FENRIZA.Excise.Remoting.cQuery)
            Me._Query = Value
        End Set
    End Property
    ''' <summary>
    ''' For tblFieldDefault, marks the first three columns of the shown table read-only, so that
    ''' table must have at least three columns. Select Case follows Option Compare Text, so the
    ''' match ignores case.
    ''' </summary>
    Private Sub ValidateDataProvidedEditability()
        Select Case edit
            Case "tblFieldDefault"
                Dim xt As Integer
                For xt = 0 To 2
                    _DataProvided.Tables(tbl).Columns(xt).ReadOnly = True
                Next
            Case Else
        End Select
    End Sub
    Private InsertSQL As New System.Text.StringBuilder("")
    Private UpdateSQL As New System.Text.StringBuilder("")
    Private DeleteSQL As New System.Text.StringBuilder("")
    Protected Sub buildSQLstrings()

        If edit IsNot Nothing AndAlso edit.Length > 0 Then
            UpdateSQL.Append("Update [" & edit & "] Set ")
            InsertSQL.Append("Insert Into [" & edit & "]  (")
            DeleteSQL.Append("Delete From [" & edit & "]  WHERE " & edit.Substring(3) & "ID = @" & edit.Substring(3) & "ID")
            Dim ColName As String = String.Empty
            Dim column As DataColumn
            ' Every column except the key becomes a Set pair and an Insert column, and the key
            ' test ignores case under Option Compare Text.
            For Each column In Me.DataProvided.Tables(tbl).Columns

                ColName = column.ColumnName
                If ColName <> (edit.Substring(3) & "ID") Then
                    UpdateSQL.Append(" [" & ColName & "] = @" & ColName & " ,")
                    InsertSQL.Append(" [" & ColName & "] ,")
                End If
            Next
            UpdateSQL.Append(") WHERE " & edit.Substring(3) & "ID = @" & edit.Substring(3) & "ID")
            InsertSQL.Append(") Values (")
            For Each column In Me.DataProvided.Tables(tbl).Columns
                ColName = column.ColumnName
                If ColName <> (edit.Substring(3) & "ID") Then
                    InsertSQL.Append(" @" & ColName & " ,")
                End If
            Next
            InsertSQL.Append(") ")
            ' Removes the trailing comma before each closing parenthesis; in the Update the stray
            ' parenthesis is removed as well.
            InsertSQL.Replace(",)", ")")
            UpdateSQL.Replace(",)", " ")
        End If
    End Sub
    ''' <summary>
    ''' Purpose: Handles the PageLoad event , Creates controls select initial grid Rows.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'A valid query looks like this: 
        'http://localhost/excisewebstage/gridresults.aspx?obj=SimpleQueryDE

        Try
            ' Each ToString throws when its key is missing, and the empty catch below swallows it,
            ' so every field read after the missing key keeps its default.
            obj = Request.QueryString("obj").ToString()
            s1 = Request.QueryString("s1").ToString()
            s2 = Request.QueryString("s2").ToString()
            s3 = Request.QueryString("s3").ToString()
            tbl = FENRIZALib.Conversion.CIntFromObj((Request.QueryString("tbl").ToString()))
            edit = FENRIZALib.StringUtils.GetString(Request.QueryString("edit"), "")
            ' Anything other than letters, digits and underscores clears edit, which leaves the
            ' page read-only.
            If edit IsNot Nothing AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(edit, "^\w*$") Then edit = String.Empty
            If edit <> String.Empty Then
                ' Users without EditRequiredFields get only a message, and the response is closed
                ' before any query runs.
                If Not ExciseWebGlobal.CurrentUser().Rights.OnlyCanAccess("EditRequiredFields") Then
                    Response.ClearContent()
                    Response.Write("This user does not have the Right to Access Field Defaults editor.")
                    Response.Flush()
                    Response.Close()
                    Return
                End If
            End If

            lblTitle.Text = Server.HtmlEncode(FENRIZALib.StringUtils.GetString(Request.QueryString("title"), ""))
            If lblTitle.Text <> "" Then Me.Title = lblTitle.Text


        Catch ex As Exception

        End Try
        If obj <> String.Empty Then
            Try
                If obj.Length > 0 Then
                    ' The query runs on every request, postbacks included, so the insert and
                    ' update handlers work against freshly loaded rows.
                    pQ = Globals.Queries.GetByQueryKey(obj, "GridResults")
                    For Each f As FENRIZA.Excise.Remoting.cQueryField In pQ.QueryFields
                        ' Field names are lowered before comparing, so S1 and s1 both receive the
                        ' s1 value.
                        If f.FieldName.ToLower = "s1" Then f.FieldValue = s1
                        If f.FieldName.ToLower = "s2" Then f.FieldValue = s2
                        If f.FieldName.ToLower = "s3" Then f.FieldValue = s3
                    Next
                    DataProvided = pQ.RunQuery(Request.Url.ToString())
                End If
            Catch ex As Exception
                ' On failure the message is shown and Load ends here, so buildSQLstrings is not
                ' called.
                RadGridDisplayResults.Controls.Add(New LiteralControl("Unable to load results. Reason: " & ex.Message))
                Return
            End Try
        End If
        If Not IsPostBack Then
            If Not DataProvided Is Nothing Then

                If DataProvided.Tables(0).Rows.Count > 0 Then
                    ValidateDataProvidedEditability()
                    RadGridDisplayResults.DataSource = DataProvided.Tables(tbl)
                    If edit.Length > 0 Then
                        ' The key column becomes both the DataTable primary key and the grid's
                        ' data key; DoUpdate reads that data key back.
                        DataProvided.Tables(tbl).PrimaryKey = New DataColumn() {DataProvided.Tables(tbl).Columns(edit.Substring(3) & "ID")}
                        Dim keysArray As String() = New String() {edit.Substring(3) & "ID"}
                        RadGridDisplayResults.MasterTableView.DataKeyNames = keysArray

                    End If
                    RadGridDisplayResults.DataBind()

                End If
            End If
            If edit <> String.Empty Then
                Dim gridEditColumn As New GridEditCommandColumn
                gridEditColumn.ButtonType = GridButtonColumnType.LinkButton
                gridEditColumn.EditText = "Edit"
                gridEditColumn.UpdateText = "Update"
                gridEditColumn.CancelText = "Cancel"
                gridEditColumn.HeaderButtonType = GridHeaderButtonType.LinkButton
                gridEditColumn.HeaderText = "Commands"
                gridEditColumn.Visible = True
                ' The edit column is added only on the first load and only when an editable table
                ' was requested.
                If Not RadGridDisplayResults.Columns.Contains(gridEditColumn) Then RadGridDisplayResults.Columns.Add(gridEditColumn)
            End If
            RadGridDisplayResults.Rebind()
        End If
        ' Runs after loading on every request, before the grid's command events that fill these
        ' templates. With edit set, it needs DataProvided to be loaded.
        buildSQLstrings()
    End Sub

    Protected Sub DoInsert(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGridDisplayResults.InsertCommand

        Dim editableItem As GridEditableItem = CType(e.Item, GridEditableItem)

        Dim values As New Hashtable()
        ' Collects the edited cell values keyed by column name.
        e.Item.OwnerTableView.ExtractValuesFromItem(values, editableItem)

        Try
            For Each de As DictionaryEntry In values
                If de.Value Is Nothing Then

                    ' Only the loop's copy of the entry changes; the value is used in the replace
                    ' just below.
                    de.Value = String.Empty
                End If
                ' Each placeholder is swapped for a quoted literal with apostrophes doubled, e.g.
                ' O'Brien for TableName gives 'O''Brien'. Placeholders with no extracted value
                ' stay in the SQL as they are.
                InsertSQL.Replace("@" & de.Key.ToString(), " '" & de.Value.ToString().Replace("'", "''") & "' ")
            Next

            DataLayer.DB.ExecuteNonQuery(Me.InsertSQL.ToString())
        Catch ex As Exception
            RadGridDisplayResults.Controls.Add(New LiteralControl("Unable to insert item. Reason: " & ex.Message))
            e.Canceled = True
            Return
        End Try
        RadGridDisplayResults.Controls.Add(New LiteralControl("Item Inserted"))
    End Sub 'DoInsert

    Protected Sub DoUpdate(ByVal source As Object, ByVal e As Telerik.Web.UI.GridCommandEventArgs) Handles RadGridDisplayResults.UpdateCommand
        Dim editableItem As GridEditableItem = DirectCast(e.Item, GridEditableItem)
        ' Finds the row by the key kept in DataKeyValues, e.g. FieldDefaultID = 7. Anything other
        ' than exactly one match cancels the update.
        Dim rows() As DataRow = Me.DataProvided.Tables(tbl).Select(edit.Substring(3) & "ID = " & editableItem.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(edit.Substring(3) & "ID").ToString())
        If rows.Length <> 1 Then
            RadGridDisplayResults.Controls.Add(New LiteralControl("Unable to locate the Item for updating."))
            e.Canceled = True
            Return
        End If
        Dim values As New Hashtable()
        e.Item.OwnerTableView.ExtractValuesFromItem(values, editableItem)

        Dim row As DataRow = rows(0)
        ' BeginEdit lets CancelEdit roll back the row changes if the SQL fails.
        row.BeginEdit()
        Try
            For Each de As DictionaryEntry In values
                If de.Value Is Nothing Then
                    de.Value = String.Empty
                End If
                UpdateSQL.Replace("@" & de.Key.ToString(), " '" & de.Value.ToString().Replace("'", "''") & "' ")
                row(CStr(de.Key)) = de.Value
            Next
            ' Placeholders not filled from the form, such as the key in the WHERE clause, take the
            ' row's current values. Placeholders already replaced in the first loop are no longer
            ' present.
            For Each column As DataColumn In row.Table.Columns
                UpdateSQL.Replace("@" & column.ColumnName, "'" & Convert.ToString(row(column.ColumnName)).Replace("'", "''") & "'")
            Next

            DataLayer.DB.ExecuteNonQuery(UpdateSQL.ToString())

            row.EndEdit()
        Catch ex As Exception
            ' Restores the row's values from before BeginEdit, so the cached table matches the
            ' database again.
            row.CancelEdit()
            RadGridDisplayResults.Controls.Add(New LiteralControl("Unable to update item. Reason: " & ex.Message))
            e.Canceled = True
            Return
        End Try
        RadGridDisplayResults.Controls.Add(New LiteralControl("Item updated"))

        ' Takes every item out of edit mode before rebinding.
        For Each item As GridItem In RadGridDisplayResults.Items
            item.Edit = False

        Next

        RadGridDisplayResults.Rebind()
        'force a reload of the global data so that the DefaultValue field will be visible
        DataLayer.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now()
    End Sub

    ''' <summary>
    ''' Supplies the table whenever the grid rebinds or needs data on a postback. It mirrors the
    ''' first-load binding but does not set DataKeyNames.
    ''' </summary>
    Protected Sub GetDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGridDisplayResults.NeedDataSource
        If Not DataProvided Is Nothing Then
            If DataProvided.Tables(0).Rows.Count > 0 Then
                RadGridDisplayResults.DataSource = DataProvided.Tables(tbl)
                If edit.Length > 0 Then
                    DataProvided.Tables(tbl).PrimaryKey = New DataColumn() {DataProvided.Tables(tbl).Columns(edit.Substring(3) & "ID")}
                End If
            End If
        End If
    End Sub

    Private Sub RadGridDisplayResults_ItemCreated(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles RadGridDisplayResults.ItemCreated
        If TypeOf e.Item Is GridDataItem Then
            ' get reference to the current data item
            Dim item As GridDataItem = CType(e.Item, GridDataItem)
        ElseIf (TypeOf e.Item Is GridEditableItem) AndAlso (e.Item.IsInEditMode) Then
            Dim editedItem As GridEditableItem = CType(e.Item, GridEditableItem)
            ' For tblFieldDefault, the key, table-name and field-name cells are disabled in the
            ' editor, matching the read-only columns set earlier.
            If (String.Compare(edit, "tblFieldDefault", True) = 0) Then
                With editedItem
                    .Item("TableName").Enabled = False
                    .Item("FieldName").Enabled = False
                    .Item("FieldDefaultID").Enabled = False
                End With
            End If
        End If
    End Sub
End Class
