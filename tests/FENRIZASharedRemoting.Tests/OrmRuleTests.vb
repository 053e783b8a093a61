Imports System.ComponentModel
Imports Xunit

Public Class ItemMappingTests

    ''' <summary>
    ''' Columns come from the properties marked DBColumn, in declaration order, each name in
    ''' brackets, so Note is absent. An alias prefixes every column. The collection class gives the
    ''' same list as the item.
    ''' </summary>
    <Theory>
    <InlineData("", "[WidgetID], [Name], [DisplayOrder], [CreateDate]")>
    <InlineData("w", "w.[WidgetID], w.[Name], w.[DisplayOrder], w.[CreateDate]")>
    Public Sub FieldListComesFromTheDBColumnProperties(ByVal pAlias As String, ByVal pExpected As String)
        Dim w As New cWidget
        Assert.Equal(pExpected, w.GetCSVListofDBFields(pAlias))
        Assert.Equal(pExpected, New cWidgets().GetCSVListofDBFields(pAlias))
    End Sub

    <Fact>
    Public Sub TableAndKeyComeFromTheAttributes()
        Dim w As New cWidget
        Assert.Equal("tblWidget", w.GetTableName())
        Assert.Equal("WidgetID", w.IDFieldName())
        Assert.Equal("tblWidget", New cWidgets().GetTableName())
    End Sub

    <Fact>
    Public Sub InsertStatementWritesValuesAsEscapedLiteralsWithoutKeyOrUnsetDates()
        ' The key column is left out. CreateDate is skipped because it still holds Date.MinValue.
        ' The name goes in as an N'' literal with every single quote doubled, so the injected text
        ' stays inside the string.
        Dim w As New cWidget(7, "O'Brien'); DROP TABLE x --", 3)
        Assert.Equal("INSERT INTO [tblWidget] ([Name], [DisplayOrder]) VALUES (N'O''Brien''); DROP TABLE x --', 3)", w.GetInsertStatement(FENRIZA.SharedRemoting.FENRIZADataBase.PTGDBPlatform.SQLServer))
    End Sub

End Class

Public Class ChangeTrackingTests

    <Fact>
    Public Sub SetterChangeMarksFieldDirtyAndRaisesPropertyChanged()
        ' This constructor writes the fields directly, so the widget starts clean. Only setter
        ' calls go through ValueChanged.
        Dim w As New cWidget(1, "a", 1)
        Dim raised As New List(Of String)
        AddHandler w.PropertyChanged, Sub(s As Object, e As PropertyChangedEventArgs) raised.Add(e.PropertyName)
        Assert.False(w.IsDirty)

        w.Name = "b"

        Assert.True(w.IsDirty)
        Assert.True(w.HasFieldChanged("Name"))
        Assert.False(w.HasFieldChanged("DisplayOrder"))
        ' One setter call marks only that field as changed and raises PropertyChanged exactly
        ' once, with that property's name.
        Assert.Equal({"Name"}, raised)
    End Sub

    <Fact>
    Public Sub SettingIDIsNotAChange()
        Dim w As New cWidget
        ' ID's setter writes the backing field without ValueChanged, so WidgetID changes but
        ' IsDirty stays False.
        w.ID = 42
        Assert.Equal(42, w.WidgetID)
        Assert.False(w.IsDirty)
    End Sub

    <Fact>
    Public Sub FieldByNameGetsAndSetsThroughTheSetter()
        Dim w As New cWidget(1, "a", 1)
        Assert.Equal("a", w.FieldByName("Name"))

        ' The text "5" is converted to the property's Integer type and passes through the setter,
        ' so it counts as a change. Field names are matched with case, so "name" throws
        ' ArgumentException.
        w.FieldByName("DisplayOrder") = "5"

        Assert.Equal(5, w.DisplayOrder)
        Assert.True(w.HasFieldChanged("DisplayOrder"))
        Assert.Throws(Of ArgumentException)(Function() w.FieldByName("name"))
    End Sub

    <Fact>
    Public Sub CopyToCopiesColumnsButNotTheKey()
        Dim source As New cWidget(1, "a", 4)
        Dim target As New cWidget(2, "", 0)
        ' Column values are copied, but the primary key is not, so the target keeps ID 2 while
        ' taking Name and DisplayOrder.
        source.CopyTo(target, Nothing)
        Assert.Equal(2, target.ID)
        Assert.Equal("a", target.Name)
        Assert.Equal(4, target.DisplayOrder)
    End Sub

End Class

Public Class CollectionTests

    <Fact>
    Public Sub ItemIsByPrimaryKeyAndItemsByPosition()
        ' c(20) looks an item up by primary key, while Items(0) goes by position (widget 10, "b").
        ' A key that is not loaded gives Nothing.
        Dim c As cWidgets = cWidgets.Sample()
        Assert.Equal("a", c(20).Name)
        Assert.Equal("b", c.Items(0).Name)
        Assert.Null(c(1))
        Assert.True(c.Contains(30))
        Assert.Equal(3, c.Count())
    End Sub

    ''' <summary>
    ''' "A" finds "a", so values are compared without case, but the field name is matched with case,
    ''' so "name" finds nothing. DisplayOrder 1 matches only widget 30. No match gives Nothing,
    ''' which is reported here as 0.
    ''' </summary>
    <Theory>
    <InlineData("Name", "A", 20)>
    <InlineData("DisplayOrder", 1, 30)>
    <InlineData("Name", "zzz", 0)>
    <InlineData("name", "a", 0)>
    Public Sub GetItemByFieldValueSearchesLoadedItems(ByVal pField As String, ByVal pValue As Object, ByVal pExpectedID As Integer)
        Dim found As cWidget = cWidgets.Sample().GetItemByFieldValue(pField, pValue)
        Assert.Equal(pExpectedID, If(found Is Nothing, 0, found.ID))
    End Sub

    ''' <summary>
    ''' Sort takes DataView sort text. With 10 (b, 2), 20 (a, 2) and 30 (c, 1), "DisplayOrder, Name"
    ''' puts 30 first, then a before b: 30,20,10. DESC puts the order-2 widgets first: 20,10,30.
    ''' Name DESC gives c,b,a: 30,10,20. Note values x,y,z also sort, so plain properties work, not
    ''' only columns.
    ''' </summary>
    <Theory>
    <InlineData("DisplayOrder, Name", "30,20,10")>
    <InlineData("DisplayOrder DESC, Name", "20,10,30")>
    <InlineData("Name DESC", "30,10,20")>
    <InlineData("Note", "30,20,10")>
    Public Sub SortTakesDataViewExpressions(ByVal pSort As String, ByVal pExpected As String)
        Dim c As cWidgets = cWidgets.Sample()
        c.Sort(pSort)
        Assert.Equal(pExpected, String.Join(",", c.Items.Select(Function(w) w.ID)))
    End Sub

    <Fact>
    Public Sub CreateNewGivesTheItemTheCollectionsDatabaseAndContext()
        ' The connection string points nowhere, and the test still passes, so creating the
        ' collection and calling CreateNew need no server.
        Dim db As New FENRIZA.SharedRemoting.FENRIZADataBase("Data Source=none", FENRIZA.SharedRemoting.FENRIZADataBase.PTGDBPlatform.SQLServer, Nothing, False, 0)
        Dim ctx As New cContext
        Dim c As New cGadgets(db, ctx)
        ' The item gets the collection's context and the collection itself as its parent, and it
        ' is added at once, so Count becomes 1.
        Dim g As cGadget = c.CreateNew()
        Assert.Same(ctx, g.Context)
        Assert.Same(c, g.ParentCollection)
        Assert.Equal(1, c.Count())
    End Sub

    <Fact>
    Public Sub RemoveNoEventRemovesExactlyThatItem()
        Dim c As cWidgets = cWidgets.Sample()
        ' Removing key 20 keeps the other items in their order. A key that is not present, such as
        ' 99, is ignored without error.
        c.RemoveNoEvent(20)
        Assert.Equal("10,30", String.Join(",", c.Items.Select(Function(w) w.ID)))
        c.RemoveNoEvent(99)
        Assert.Equal(2, c.Count())
    End Sub

End Class
