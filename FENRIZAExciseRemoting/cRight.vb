' Defines the tblRight record class cRight and its collection cRights, which is bound to that item
' type through ExciseBaseDataCollection. cRights adds only constructors, so loading, lookup and
' parent handling come from its base. cRight exposes the table's columns as properties that share
' one setter sequence: skip the assignment when the value is unchanged, check the length, report
' the old and new values through ValueChanged, then store the trimmed value. ID and RightID both
' read and write the same primary-key field.
Imports System.Reflection
Imports System.Xml.Serialization
Imports FENRIZA.Excise
Imports FENRIZA.SharedRemoting.FENRIZADataBase

<Serializable()>
<SharedRemoting.Attributes.FENRIZATableInfo("tblRight", "Contains the list of Various Rights, linked from and to RoleRight and Role", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.SingleItem, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.IsCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRight", CollectionClassName:="cRights", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cRights
   Inherits ExciseBaseDataCollection(Of cRight)

   ''' <summary>
   ''' Parameterless constructor; the base receives no database or cGlobal reference from it.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Passes the database and cGlobal references to the collection base.
   ''' </summary>
   Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
      MyBase.New(pDB, pGlobal)
   End Sub

End Class

<Serializable()>
<SharedRemoting.Attributes.FENRIZATableInfo("tblRight", "Contains the list of Various Rights, linked from and to RoleRight and Role", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.SingleItem, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.SingleItemIsPartOfACollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRight", CollectionClassName:="cRights", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cRight
   Inherits ExciseBaseDataItem


   ' ****************************************************************************
   ' Table tblRight
   ' Contains the list of Various Rights, linked from and to RoleRight and Role
   '
   ' ****************************************************************************

   Private _RightID As Integer = 0
   ''' <summary>
   ''' Backing fields for the tblRight columns; the strings start empty, not Nothing, so the
   ''' setters' comparisons work from the first assignment.
   ''' </summary>
   Private _RightDescription As String = String.Empty
   Private _RightType As String = String.Empty
   Private _RightName As String = String.Empty
   Private _RightCategory As String = String.Empty
   Private _CreateByUserID As Integer = 0
   Private _CreateDate As DateTime = DateTime.MinValue
   Private _ModifyByUserID As Integer = 0
   Private _ModifyDate As DateTime = DateTime.MinValue

   ''' <summary>
   ''' Parameterless constructor; the base receives no database or cGlobal reference from it.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Passes the database and cGlobal references to the item base.
   ''' </summary>
   Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
      MyBase.New(pDB, pGlobal)
   End Sub

   ''' <summary>
   ''' Casts ParentCollection to cRights; it returns Nothing when there is no parent and throws
   ''' InvalidCastException for any other collection type; the attributes mark it as not for data
   ''' binding.
   ''' </summary>
   <System.ComponentModel.Bindable(False)>
   <System.ComponentModel.ListBindable(False)>
   Public Overridable ReadOnly Property ParentRights As cRights
      Get
         Return CType(ParentCollection, cRights)
      End Get
   End Property

   ''' <summary>
   ''' Shares _RightID with RightID but assigns it directly, with no change check and no
   ''' ValueChanged call, unlike RightID.
   ''' </summary>
   Public Overrides Property ID As Integer
      Get
         Return _RightID
      End Get
      Set(value As Integer)
         _RightID = value
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the Right table, links to RoleRight", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RightID")>
   Public Property RightID As Integer
      Get
         Return _RightID
      End Get
      Set(value As Integer)
         ' RightID is the primary-key column; writing it through this property reports the change
         ' through ValueChanged, while writing it through ID does not.
         If _RightID <> value Then
            ValueChanged("RightID", _RightID, value)
            _RightID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Descriptive Name for the right", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="RightDescription")>
   Public Property RightDescription As String
      Get
         Return _RightDescription
      End Get
      Set(value As String)
         If _RightDescription <> value Then
            ' The comparison and the 255-character check use the untrimmed input while the stored
            ' value is trimmed, so trailing spaces count toward the limit. A Nothing value is
            ' ignored when the stored text is empty and throws NullReferenceException at
            ' value.Length otherwise.
            If value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("RightDescription", _RightDescription, value)
            _RightDescription = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Type of right, ie method, table, etc.", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RightType")>
   Public Property RightType As String
      Get
         Return _RightType
      End Get
      Set(value As String)
         If _RightType <> value Then
            ' Same sequence with a 50-character limit; the value is stored as given apart from
            ' trimming, so any casing or spelling is accepted.
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("RightType", _RightType, value)
            _RightType = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Internal Name of the Right, to change this code must be applied", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RightName")>
   Public Property RightName As String
      Get
         Return _RightName
      End Get
      Set(value As String)
         If _RightName <> value Then
            ' Same sequence with a 50-character limit; lookups by this name elsewhere would have
            ' to match the trimmed text stored here.
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("RightName", _RightName, value)
            _RightName = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="For Tree views and display purposes, categorizes the Right to make sifting through them easier", MaxLength:=255, DefaultValue:="('Main')", NativeType:="varchar", ColumnName:="RightCategory")>
   Public Property RightCategory As String
      Get
         Return _RightCategory
      End Get
      Set(value As String)
         If _RightCategory <> value Then
            ' Same sequence with a 255-character limit; the column declares a default, but this
            ' field starts empty, not with that default.
            If value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("RightCategory", _RightCategory, value)
            _RightCategory = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
   Public Property CreateByUserID As Integer
      Get
         Return _CreateByUserID
      End Get
      Set(value As Integer)
         ' Integer audit column; only an actual change reaches ValueChanged.
         If _CreateByUserID <> value Then
            ValueChanged("CreateByUserID", _CreateByUserID, value)
            _CreateByUserID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
   Public Property CreateDate As DateTime
      Get
         Return _CreateDate
      End Get
      Set(value As DateTime)
         ' Starts at DateTime.MinValue and is not stamped anywhere in this class, so it has no
         ' meaningful value until one is assigned.
         If _CreateDate <> value Then
            ValueChanged("CreateDate", _CreateDate, value)
            _CreateDate = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
   Public Property ModifyByUserID As Integer
      Get
         Return _ModifyByUserID
      End Get
      Set(value As Integer)
         If _ModifyByUserID <> value Then
            ValueChanged("ModifyByUserID", _ModifyByUserID, value)
            _ModifyByUserID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
   Public Property ModifyDate As DateTime
      Get
         Return _ModifyDate
      End Get
      Set(value As DateTime)
         ' Same as CreateDate: nothing in this class updates it when other properties change.
         If _ModifyDate <> value Then
            ValueChanged("ModifyDate", _ModifyDate, value)
            _ModifyDate = value
         End If
      End Set
   End Property

End Class
