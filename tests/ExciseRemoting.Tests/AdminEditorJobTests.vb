Imports FENRIZA.Excise.Remoting

' The admin editors and the audit log, through the 001 classes the editor pages use.
<Collection("Database")>
Public Class AdminEditorJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    ' EditDistrict: NewItem inserts the row by SQL and refreshes the global collection; the grid
    ' binds GetDataTable, updates an item by its key and deletes it.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub DistrictEditor_AddChangeDelete(ByVal bSaveDelete As Boolean)
        Dim districts As cDistricts = _dl.Globals.Districts
        Dim code As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim cmd = _dl.DataBase.GetCommand("INSERT INTO tblDistrict (TaxAuthorityID, DistrictCode, Name, Description) VALUES (1, @Code, 'New District', '')")
        cmd.Parameters.Add(_dl.DataBase.Param("Code", code))
        _dl.DataBase.ExecuteNonQuery(cmd)

        districts.Refresh()
        Dim rows As DataRow() = districts.GetDataTable().Select("DistrictCode = '" & code & "'")
        Assert.Single(rows)
        Dim district As cDistrict = districts.GetByID(CInt(rows(0)("DistrictID")))
        district.Name = "Renamed"
        district.Save(Now)
        Dim again As New cDistrict(_dl.DataBase, _dl.Globals)
        Assert.Equal(1, again.Load(district.ID))
        Assert.Equal("Renamed", again.Name)

        ' Marked or deleted at once, the item leaves the grid's table.
        district.Delete(bSaveDelete)
        Assert.Empty(districts.GetDataTable().Select("DistrictCode = '" & code & "'"))
        If Not bSaveDelete Then district.Save()
        Assert.Equal(0, New cDistrict(_dl.DataBase, _dl.Globals).Load(district.ID))
    End Sub

    ' ViewAuditLog lists the rows the ORM writes: a changed key value leaves its old and new text.
    <Fact>
    Public Sub KeyValueChange_WritesAuditRow()
        Dim item As cLookup = _dl.Globals.Lookups.CreateNew()
        item.ProgramGroup = "testgroup"
        item.Code = "A"
        item.Description = "Before"
        item.Save()
        item.Description = "After"
        item.Save(Now)

        Dim cmd = _dl.DataBase.GetCommand("SELECT Action, OldXml, NewXml FROM tblAudit WHERE SourceTableName = 'tblLookup' AND SourceTableID = @ID ORDER BY AuditID DESC")
        cmd.Parameters.Add(_dl.DataBase.Param("ID", item.ID))
        Dim audit As DataRow = _dl.DataBase.ExecuteDataSet(cmd).Tables(0).Rows(0)
        item.Delete(True)
        Assert.Equal("UPDATE", CStr(audit("Action")).Trim())
        Assert.Contains("<Description>Before</Description>", CStr(audit("OldXml")))
        Assert.Contains("<Description>After</Description>", CStr(audit("NewXml")))
    End Sub

    ' EditNoteCategories: a category whose code is changed takes its notes along to the new code.
    <Fact>
    Public Sub NoteCategoryCodeChange_MovesItsNotes()
        Dim code As String = "N" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim category As New cNoteCategory(_dl.DataBase, _dl.Globals)
        category.Code = code
        category.Description = "Test category"
        category.Save()
        Dim note As New cNote(_dl.DataBase, _dl.Globals)
        note.NoteText = "Filed under the old code"
        note.NoteCategory = code
        note.Save()

        category.Code = code & "X"
        category.Save(Now)
        Dim again As New cNote(_dl.DataBase, _dl.Globals)
        again.Load(note.ID)
        note.Delete(True)
        category.Delete(True)
        Assert.Equal(code & "X", again.NoteCategory)
    End Sub

    ' PopupForms/GridResults.aspx?obj=editreq&s1=<page>&edit=tblFieldDefault: the seeded query
    ' lists the page's field defaults with the key, table and field first (made read-only there).
    <Fact>
    Public Sub FieldDefaultsQuery_ListsThePagesFields()
        Dim page As String = "Test" & Guid.NewGuid().ToString("N").Substring(0, 8)
        For Each field As String In {"Name", "Phone"}
            Dim cmd = _dl.DataBase.GetCommand("INSERT INTO tblFieldDefault (pPageName, TableName, FieldName) VALUES (@Page, 'tblAccount', @Field)")
            cmd.Parameters.Add(_dl.DataBase.Param("Page", page))
            cmd.Parameters.Add(_dl.DataBase.Param("Field", field))
            _dl.DataBase.ExecuteNonQuery(cmd)
        Next

        Dim query As cQuery = _dl.Globals.Queries.GetByQueryKey("editreq", "GridResults")
        For Each f As cQueryField In query.QueryFields
            If f.FieldName.ToLower = "s1" Then f.FieldValue = page
        Next
        Dim result As DataTable = query.RunQuery("test").Tables(0)

        Dim del = _dl.DataBase.GetCommand("DELETE FROM tblFieldDefault WHERE pPageName = @Page")
        del.Parameters.Add(_dl.DataBase.Param("Page", page))
        _dl.DataBase.ExecuteNonQuery(del)
        Assert.Equal(2, result.Rows.Count)
        Assert.Equal({"FieldDefaultID", "TableName", "FieldName"}, result.Columns.Cast(Of DataColumn)().Take(3).Select(Function(c) c.ColumnName).ToArray())
    End Sub

    ' EditRoles adds the custom rights on each load: when the database cannot be reached, the call
    ' fails instead of returning as if the rights had been added.
    <Fact>
    Public Sub CustomRights_DatabaseUnreachable_Fails()
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        GetType(ExciseDataLayer).GetField("_ConnectionString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(dl, "Data Source=127.0.0.1,1;Initial Catalog=Excise;User ID=sa;Password=excise;Connect Timeout=1")
        Assert.ThrowsAny(Of Exception)(Sub() Call New RightsCustom().AddNewRightsWithDefaults(dl))
    End Sub

End Class
