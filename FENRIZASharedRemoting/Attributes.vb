Namespace FENRIZA.SharedRemoting.Attributes

    ''' <summary>
    ''' Maps a property of a FENRIZABaseClassItem to a column of its table. Applied as
    ''' &lt;DBColumn(...)&gt;, which VB binds to DBColumnAttribute (DBColumn alone would clash with
    ''' System.Data.Common.DbColumn); code that reads the attribute back asks for DBColumn.
    ''' </summary>
    <Serializable(), AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False, Inherited:=True)>
    Public Class DBColumn
        Inherits Attribute

        ''' <summary>
        ''' Eight places in order, of which only AllowNull and DbType are required, so
        ''' DBColumn(False, DbType.Int32, True) maps a NOT NULL Int32 primary key and leaves the
        ''' strings empty and MaxLength 0. LookupLink and Unsigned are not places here and are set
        ''' only by name, as LookupLink:="X".
        ''' </summary>
        Public Sub New(ByVal AllowNull As Boolean, ByVal DbType As DbType, Optional ByVal PrimaryKey As Boolean = False, Optional ByVal Description As String = "", Optional ByVal MaxLength As Integer = 0, Optional ByVal DefaultValue As String = "", Optional ByVal NativeType As String = "", Optional ByVal ColumnName As String = "")
            Me.AllowNull = AllowNull
            Me.DbType = DbType
            Me.PrimaryKey = PrimaryKey
            ' Passing Nothing stores Nothing; the "" default applies only when the place is left
            ' out.
            Me.Description = Description
            Me.MaxLength = MaxLength
            Me.DefaultValue = DefaultValue
            Me.NativeType = NativeType
            Me.ColumnName = ColumnName
        End Sub

        ''' <summary>False for primary keys and NOT NULL columns.</summary>
        Public Property AllowNull As Boolean
        Public Property DbType As DbType
        ''' <summary>
        ''' When several properties set this, ClassMap takes the first one TypeDescriptor lists;
        ''' when none does, ClassMap picks a key by name.
        ''' </summary>
        Public Property PrimaryKey As Boolean
        Public Property Description As String = ""
        Public Property MaxLength As Integer
        Public Property DefaultValue As String = ""
        Public Property NativeType As String = ""
        ''' <summary>The column's name; when left empty the property's name is used.</summary>
        Public Property ColumnName As String = ""
        ''' <summary>Lookup group (tblLookup.ProgramGroup) that describes the column's codes.</summary>
        Public Property LookupLink As String = ""
        ''' <summary>
        ''' Defaults to False; only a named argument sets it.
        ''' </summary>
        Public Property Unsigned As Boolean
    End Class

    ''' <summary>
    ''' Has the same usage as DBColumn, and its constructor forwards all eight places unchanged, so
    ''' both spellings build identical values.
    ''' </summary>
    <Serializable(), AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field, AllowMultiple:=False, Inherited:=True)>
    Public Class DBColumnAttribute
        Inherits DBColumn

        Public Sub New(ByVal AllowNull As Boolean, ByVal DbType As DbType, Optional ByVal PrimaryKey As Boolean = False, Optional ByVal Description As String = "", Optional ByVal MaxLength As Integer = 0, Optional ByVal DefaultValue As String = "", Optional ByVal NativeType As String = "", Optional ByVal ColumnName As String = "")
            MyBase.New(AllowNull, DbType, PrimaryKey, Description, MaxLength, DefaultValue, NativeType, ColumnName)
        End Sub
    End Class

    ''' <summary>
    ''' Names the table behind an item or collection class and the class pair that maps it.
    ''' </summary>
    <Serializable(), AttributeUsage(AttributeTargets.Class, AllowMultiple:=False, Inherited:=True)>
    Public Class FENRIZATableInfo
        Inherits Attribute

        ''' <summary>
        ''' The members carry no explicit values, so they are numbered from 0 in declaration order
        ''' (ActiveRecord = 0, hasGlobalObjectPtr = 39). Attribute arguments are compiled as these
        ''' numbers, so inserting or reordering members changes the meaning of classes that are
        ''' already compiled. The two-place constructor leaves ClassType at 0, which is
        ''' ActiveRecord.
        ''' </summary>
        Public Enum eClassType
            ActiveRecord
            Audit
            BaseClass
            Business
            Class_for_a_Global_Database_Table
            Class_for_a_database_Table
            CodeTable
            Collection
            CommunicationObject
            Complete
            Core
            DBClass
            Data
            DataClass
            DataItemOnly
            DataObject
            Data_Table
            Dynamic
            Generated
            Generic
            InteractiveClass
            Item
            Local
            Lookup
            MainObject
            MainTable
            MultiClass
            Multiple_Key
            ''' <summary>
            ''' The brackets let the keywords Public, Single and System serve as member names.
            ''' </summary>
            [Public]
            RecordClass
            SettingsTable
            [Single]
            SingleClass
            SingleCollection
            SingleItem
            Standard
            [System]
            Table
            eRateSingleObject
            hasGlobalObjectPtr
        End Enum

        ''' <summary>
        ''' Only two bits exist: every alias equals 1 (Collection), 2 (Item) or 3 (both). Because
        ''' several names share a value, ToString of 1 or 2 may return any of its aliases; when
        ''' unset, the property is 0, which matches no member and prints as "0".
        ''' </summary>
        <Flags()>
        Public Enum eCollectionOrItem
            Collection = 1
            Item = 2
            ''' <summary>
            ''' CollectionAndItem and Either are both 3, so HasFlag(Collection) and HasFlag(Item)
            ''' are true for either of them.
            ''' </summary>
            CollectionAndItem = Collection Or Item
            Either = Collection Or Item
            Class_is_the_Collection = Collection
            CollectionClass = Collection
            eCollectionClass = Collection
            IsCollection = Collection
            IsCollectionClass = Collection
            Plural = Collection
            Items = Collection
            Class_is_Item = Item
            CollectionItem = Item
            GetItem = Item
            Individual = Item
            IsItem = Item
            IsItemClass = Item
            ItemClass = Item
            SingleItemIsPartOfACollection = Item
            Singular = Item
        End Enum

        ''' <summary>
        ''' The other properties keep their defaults: ClassType ActiveRecord, CollectionOrItem 0,
        ''' flags False and class names empty.
        ''' </summary>
        Public Sub New(ByVal TableName As String, ByVal Description As String)
            Me.TableName = TableName
            Me.Description = Description
        End Sub

        Public Sub New(ByVal TableName As String, ByVal Description As String, ByVal ClassType As eClassType, ByVal CollectionOrItem As eCollectionOrItem)
            ' Each longer constructor first calls a shorter one, so TableName and Description are
            ' always set before the rest.
            Me.New(TableName, Description)
            Me.ClassType = ClassType
            Me.CollectionOrItem = CollectionOrItem
        End Sub

        Public Sub New(ByVal TableName As String, ByVal Description As String, ByVal ClassType As eClassType, ByVal CollectionOrItem As eCollectionOrItem, ByVal SingleClassName As String, ByVal CollectionClassName As String)
            Me.New(TableName, Description, ClassType, CollectionOrItem)
            Me.SingleClassName = SingleClassName
            Me.CollectionClassName = CollectionClassName
        End Sub

        ''' <summary>The full positional form.</summary>
        Public Sub New(ByVal TableName As String, ByVal Description As String, ByVal ClassType As eClassType, ByVal CollectionOrItem As eCollectionOrItem, ByVal ExcludeAudit As Boolean, ByVal ExcludeModify As Boolean, ByVal SingleClassName As String, ByVal CollectionClassName As String, ByVal HasGlobalPointer As Boolean, ByVal IsSettingsClass As Boolean)
            ' Sets all ten values in place order: the two Booleans after CollectionOrItem are
            ' ExcludeAudit and ExcludeModify, and the last two are HasGlobalPointer and
            ' IsSettingsClass.
            Me.New(TableName, Description, ClassType, CollectionOrItem, SingleClassName, CollectionClassName)
            Me.ExcludeAudit = ExcludeAudit
            Me.ExcludeModify = ExcludeModify
            Me.HasGlobalPointer = HasGlobalPointer
            Me.IsSettingsClass = IsSettingsClass
        End Sub

        ''' <summary>
        ''' Older generated form with the class names one place later:
        ''' (…, [ExcludeAudit], [ExcludeModify], , SingleClassName, CollectionClassName, HasGlobalPointer).
        ''' </summary>
        Public Sub New(ByVal TableName As String, ByVal Description As String, ByVal ClassType As eClassType, ByVal CollectionOrItem As eCollectionOrItem, Optional ByVal ExcludeAudit As Boolean = False, Optional ByVal ExcludeModify As Boolean = False, Optional ByVal Unused As String = "", Optional ByVal SingleClassName As String = "", Optional ByVal CollectionClassName As String = "", Optional ByVal HasGlobalPointer As Boolean = False)
            ' The seventh place is dropped and IsSettingsClass is passed as False; (…, True,
            ' False, "", "XItem", "XList", True) gives ExcludeAudit True, SingleClassName "XItem",
            ' CollectionClassName "XList" and HasGlobalPointer True.
            Me.New(TableName, Description, ClassType, CollectionOrItem, ExcludeAudit, ExcludeModify, SingleClassName, CollectionClassName, HasGlobalPointer, False)
        End Sub

        ''' <summary>
        ''' Older generated form with eleven places: (…, [ExcludeAudit], [ExcludeModify], then the
        ''' single and collection class names as the first two names given in places 7-10, then a
        ''' flag that is IsSettingsClass when place 10 is left out and HasGlobalPointer otherwise.
        ''' </summary>
        Public Sub New(ByVal TableName As String, ByVal Description As String, ByVal ClassType As eClassType, ByVal CollectionOrItem As eCollectionOrItem, Optional ByVal ExcludeAudit As Boolean = False, Optional ByVal ExcludeModify As Boolean = False, Optional ByVal Name7 As String = "", Optional ByVal Name8 As String = "", Optional ByVal Name9 As String = "", Optional ByVal Name10 As String = "", Optional ByVal Flag As Boolean = False)
            Me.New(TableName, Description, ClassType, CollectionOrItem)
            Me.ExcludeAudit = ExcludeAudit
            Me.ExcludeModify = ExcludeModify
            ' Empty names are skipped, so the names shift left: places 7-10 holding "A", "", "B",
            ' "" give SingleClassName "A" and CollectionClassName "B".
            Dim laNames As New List(Of String)
            For Each lsName As String In New String() {Name7, Name8, Name9, Name10}
                If Not String.IsNullOrEmpty(lsName) Then laNames.Add(lsName)
            Next
            If laNames.Count > 0 Then Me.SingleClassName = laNames(0)
            ' A third or fourth non-empty name is not stored.
            If laNames.Count > 1 Then Me.CollectionClassName = laNames(1)
            ' Name10 only selects what the flag means: with "A", "B", "", "" and Flag True,
            ' IsSettingsClass becomes True; with "A", "B", "", "C" and Flag True, HasGlobalPointer
            ' becomes True and "C" is not used for anything else.
            If String.IsNullOrEmpty(Name10) Then
                Me.IsSettingsClass = Flag
            Else
                Me.HasGlobalPointer = Flag
            End If
        End Sub

        ''' <summary>
        ''' ClassMap reads this as its table name and uses it to find a primary key named after the
        ''' table.
        ''' </summary>
        Public Property TableName As String = ""
        Public Property Description As String = ""
        Public Property ClassType As eClassType
        Public Property CollectionOrItem As eCollectionOrItem
        ''' <summary>No tblAudit rows are written for this table.</summary>
        Public Property ExcludeAudit As Boolean
        ''' <summary>Save does not stamp ModifyByUserID/ModifyDate.</summary>
        Public Property ExcludeModify As Boolean
        ''' <summary>
        ''' ClassMap.FindInfoNamingClass compares this, ignoring case, with the name of an item
        ''' class that has no attribute of its own, and gives that class this table.
        ''' </summary>
        Public Property SingleClassName As String = ""
        Public Property CollectionClassName As String = ""
        Public Property HasGlobalPointer As Boolean
        Public Property IsSettingsClass As Boolean
    End Class

    ''' <summary>Describes the index an IndexBasedLoadBy method reads through. Metadata only.</summary>
    <Serializable(), AttributeUsage(AttributeTargets.Method Or AttributeTargets.Property, AllowMultiple:=True, Inherited:=True)>
    Public Class IndexInfoItem
        Inherits Attribute

        ''' <summary>
        ''' All seven places are required; AllowMultiple lets one method carry several of these, one
        ''' per index.
        ''' </summary>
        Public Sub New(ByVal IndexName As String, ByVal Description As String, ByVal IsPrimaryKey As Boolean, ByVal IsClustered As Boolean, ByVal IsUnique As Boolean, ByVal TableName As String, ByVal ColumnNames As String)
            Me.IndexName = IndexName
            Me.Description = Description
            Me.IsPrimaryKey = IsPrimaryKey
            Me.IsClustered = IsClustered
            Me.IsUnique = IsUnique
            Me.TableName = TableName
            Me.ColumnNames = ColumnNames
        End Sub

        Public Property IndexName As String
        Public Property Description As String
        Public Property IsPrimaryKey As Boolean
        Public Property IsClustered As Boolean
        Public Property IsUnique As Boolean
        Public Property TableName As String
        ''' <summary>
        ''' Holds the index's columns as a single string; nothing here splits or checks it.
        ''' </summary>
        Public Property ColumnNames As String
    End Class

    ''' <summary>Declared default and description of a typed setting property of a settings class.</summary>
    <Serializable(), AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class SettingsItem
        Inherits Attribute

        ''' <summary>
        ''' DefaultValue is kept as text whatever the property's type; nothing here converts it.
        ''' </summary>
        Public Sub New(ByVal DefaultValue As String, ByVal Description As String)
            Me.DefaultValue = DefaultValue
            Me.Description = Description
        End Sub

        Public Property DefaultValue As String
        Public Property Description As String
    End Class

    <Serializable(), AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class SettingsItemAttribute
        Inherits SettingsItem

        ''' <summary>
        ''' Forwards both places unchanged, so this subclass holds the same values as SettingsItem.
        ''' </summary>
        Public Sub New(ByVal DefaultValue As String, ByVal Description As String)
            MyBase.New(DefaultValue, Description)
        End Sub
    End Class

    ''' <summary>Marks a property of the globals class that caches the rows of one table.</summary>
    <Serializable(), AttributeUsage(AttributeTargets.Property, AllowMultiple:=False, Inherited:=True)>
    Public Class GlobalItem
        Inherits Attribute

        ''' <summary>
        ''' IsReadOnly defaults to False; UseLoadOnDemand is not a place and is set only by name.
        ''' </summary>
        Public Sub New(ByVal TableName As String, Optional ByVal IsReadOnly As Boolean = False)
            Me.TableName = TableName
            Me.IsReadOnly = IsReadOnly
        End Sub

        ''' <summary>
        ''' Names the cached table; nothing here checks it against a FENRIZATableInfo.
        ''' </summary>
        Public Property TableName As String
        Public Property IsReadOnly As Boolean
        ''' <summary>The collection fetches rows as they are asked for (LoadOnDemandMode).</summary>
        Public Property UseLoadOnDemand As Boolean
    End Class

    ''' <summary>Names a child table linked to the class's rows by LinkField. Metadata only.</summary>
    <Serializable(), AttributeUsage(AttributeTargets.Property Or AttributeTargets.Field Or AttributeTargets.Class, AllowMultiple:=True, Inherited:=True)>
    Public Class ChildTable
        Inherits Attribute

        ''' <summary>
        ''' AllowMultiple lets a class or member name several child tables; AutoLoad and AutoSave
        ''' default to False.
        ''' </summary>
        Public Sub New(ByVal TableName As String, ByVal LinkField As String, Optional ByVal AutoLoad As Boolean = False, Optional ByVal AutoSave As Boolean = False)
            Me.TableName = TableName
            Me.LinkField = LinkField
            Me.AutoLoad = AutoLoad
            Me.AutoSave = AutoSave
        End Sub

        Public Property TableName As String
        Public Property LinkField As String
        Public Property AutoLoad As Boolean
        Public Property AutoSave As Boolean
    End Class

End Namespace
