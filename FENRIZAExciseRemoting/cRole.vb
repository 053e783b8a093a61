' Defines data items for a role table and a role-to-right link table, plus a typed collection of
' the link items, with attributes that record each table's name, item or collection class, and
' each column's type, key flag, length and default. Every column property setter first compares
' the new value with the stored one and does nothing when they are equal. Otherwise it calls
' ValueChanged with the column name, the old value and the new value, and then stores the new
' value. String setters also throw MaxLengthExceededException when the value is over the column
' length, and they store the value trimmed. cRole also offers a case-insensitive test for whether
' a comma-separated group list overlaps its own membership list.
Imports System
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports System.Reflection

#Region ":=: Types"

''' <summary>
''' A single row of tblRole. Its attribute names cRoles as its collection class, and ParentRoles
''' returns that type.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblRole", _
  "Contains Definitions for the Various Roles in the Right/Role System", _
  FENRIZATableInfo.eClassType.Data, _
  FENRIZATableInfo.eCollectionOrItem.Singular, _
  ExcludeAudit:=False, _
  ExcludeModify:=False, _
  SingleClassName:="cRole", _
  CollectionClassName:="cRoles", _
  HasGlobalPointer:=True, _
  IsSettingsClass:=False)> _
Public Class cRole
  Inherits ExciseBaseDataItem

#Region ":=: Member Functions"

  '01/08/2019
  Public Function IsMemberOfCsv(ByVal psMemberGroupCsv As String) As Boolean
    ' An empty or blank filter matches every role. The argument must not be Nothing, because Trim
    ' is called on it directly.
    If psMemberGroupCsv.Trim = "" Then Return True
    ' A role with no membership groups fails any non-empty filter.
    If Me.MembershipGroup.Trim = "" Then Return False

    Dim laMember() As String
    Dim laGroup() As String

    ' Entries are split on commas but not trimmed one by one. For example, a membership of "1, 2"
    ' gives " 2", which does not match a filter entry of "2".
    laMember = Me.MembershipGroup.Split(","c)
    laGroup = psMemberGroupCsv.Split(","c)

    ' Every filter entry is checked against every membership entry, and the first match returns at
    ' once. For example, a membership of "3,7" and a filter of "5,7" match on "7", so the result
    ' is True.
    For Each lsGroup As String In laGroup
      For Each lsMember As String In laMember
        ' The ignoreCase argument is True, so "Admin" and "ADMIN" compare as equal.
        If String.Compare(lsGroup, lsMember, True) = 0 Then
          Return True
        End If
      Next
    Next

    ' Reached only when no filter entry equals any membership entry.
    Return False
  End Function

#End Region

#Region ":=: Constructors"

  Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Passes the database and global objects to the base item.
  ''' </summary>
  Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

#End Region

#Region ":=: Parent Collections"

  ''' <summary>
  ''' Turning off Bindable and ListBindable keeps this back-reference to the owning collection out
  ''' of data binding, so bound lists do not show it or walk into it.
  ''' </summary>
  <System.ComponentModel.Bindable(False)> _
  <System.ComponentModel.ListBindable(False)> _
  Public Overridable ReadOnly Property ParentRoles() As cRoles
    Get
      Return Me.ParentCollection
    End Get
  End Property

#End Region

#Region ":=: Overrides"

  ''' <summary>
  ''' Maps the base ID onto the same field as RoleID. This setter skips the equality check and the
  ''' ValueChanged call, so a change made through ID is not reported, while the same change made
  ''' through RoleID is reported.
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      ID = _RoleID
    End Get
    Set(ByVal pVal As Integer)
      _RoleID = pVal
    End Set
  End Property

#End Region

#Region ":=: Member Variables"

  ''' <summary>
  ''' Strings start as String.Empty rather than Nothing, so the setter comparisons and IsMemberOfCsv
  ''' can run on a newly built role.
  ''' </summary>
  Private _RoleID As Integer = 0
  Private _Active As Boolean = False
  Private _RoleName As String = String.Empty
  Private _RoleDescription As String = String.Empty
  Private _MembershipGroup As String = String.Empty
  Private _CreateByUserID As Integer = 0
  Private _CreateDate As DateTime = DateTime.MinValue
  Private _ModifyByUserID As Integer = 0
  Private _ModifyDate As DateTime = DateTime.MinValue
  Private _SecurityLevel As Integer = 0

#End Region

#Region ":=: Properites"

  <DBColumn(False, DbType.Int32, _
    PrimaryKey:=True, _
    Description:="Primary Key for the Roles Table, tblUser links to this as well as tblRoleRight", _
    MaxLength:=4, _
    DefaultValue:="", _
    NativeType:="int", _
    ColumnName:="RoleID")> _
  Public Property RoleID() As Integer
    Get
      RoleID = _RoleID
    End Get
    Set(ByVal pVal As Integer)
      ' If the value is unchanged, ValueChanged is not called, so assigning the current value
      ' again is not seen as an edit.
      If _RoleID <> pVal Then
        ValueChanged("RoleID", _RoleID, pVal)
        _RoleID = pVal
      End If
    End Set
  End Property

  ''' <summary>
  ''' The column default is 1, but a role built in memory starts with Active set to False until it
  ''' is assigned.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, _
    PrimaryKey:=False, _
    Description:="Indicates if a Role is Active or Not", _
    MaxLength:=1, _
    DefaultValue:="((1))", _
    NativeType:="bit", _
    ColumnName:="Active")> _
  Public Property Active() As Boolean
    Get
      Active = _Active
    End Get
    Set(ByVal pVal As Boolean)
      If _Active <> pVal Then
        ValueChanged("Active", _Active, pVal)
        _Active = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, _
    PrimaryKey:=False, _
    Description:="Display Name for this Role", _
    MaxLength:=50, _
    DefaultValue:="", _
    NativeType:="varchar", _
    ColumnName:="RoleName")> _
  Public Property RoleName() As String
    Get
      RoleName = _RoleName
    End Get
    Set(ByVal pVal As String)
      ' The comparison uses the untrimmed value. If "Admin" is stored and "Admin " is assigned,
      ' this counts as a change: ValueChanged receives "Admin ", but "Admin" is what gets stored.
      ' If Nothing is assigned while a non-empty name is stored, the Length check below throws.
      If _RoleName <> pVal Then
        ' Length is checked before trimming. A 48-character name with 3 trailing spaces has length
        ' 51 and is rejected, even though it would fit after trimming.
        If pVal.Length > 50 Then
          ' GetCurrentMethod inside a property setter gives the accessor's name, set_RoleName, and
          ' this is the name the exception receives.
          Throw New MaxLengthExceededException(pVal, 50, Me.GetTableName, MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged("RoleName", _RoleName, pVal)
        _RoleName = pVal.Trim
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, _
    PrimaryKey:=False, _
    Description:="Descriptive text describing the Role", _
    MaxLength:=255, _
    DefaultValue:="", _
    NativeType:="varchar", _
    ColumnName:="RoleDescription")> _
  Public Property RoleDescription() As String
    Get
      RoleDescription = _RoleDescription
    End Get
    Set(ByVal pVal As String)
      If _RoleDescription <> pVal Then
        ' Uses the same check-then-trim order as RoleName, with a limit of 255 characters to match
        ' the column.
        If pVal.Length > 255 Then
          Throw New MaxLengthExceededException(pVal, 255, Me.GetTableName, MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged("RoleDescription", _RoleDescription, pVal)
        _RoleDescription = pVal.Trim
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, _
    PrimaryKey:=False, _
    Description:="comma delimited field of MembershipIDs from tblMembership", _
    MaxLength:=50, _
    DefaultValue:="", _
    NativeType:="varchar", _
    ColumnName:="MembershipGroup")> _
  Public Property MembershipGroup() As String
    Get
      MembershipGroup = _MembershipGroup
    End Get
    Set(ByVal pVal As String)
      If _MembershipGroup <> pVal Then
        ' This 50-character limit also limits the comma-separated list that IsMemberOfCsv splits
        ' and compares.
        If pVal.Length > 50 Then
          Throw New MaxLengthExceededException(pVal, 50, Me.GetTableName, MethodBase.GetCurrentMethod.Name)
        End If
        ValueChanged("MembershipGroup", _MembershipGroup, pVal)
        _MembershipGroup = pVal.Trim
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="User ID that created this record", _
    MaxLength:=4, _
    DefaultValue:="((0))", _
    NativeType:="int", _
    ColumnName:="CreateByUserID")> _
  Public Property CreateByUserID() As Integer
    Get
      CreateByUserID = _CreateByUserID
    End Get
    Set(ByVal pVal As Integer)
      If _CreateByUserID <> pVal Then
        ValueChanged("CreateByUserID", _CreateByUserID, pVal)
        _CreateByUserID = pVal
      End If
    End Set
  End Property

  ''' <summary>
  ''' The database default is getdate(), but the in-memory value stays DateTime.MinValue until it is
  ''' set.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, _
    PrimaryKey:=False, _
    Description:="Date and Time of Record Creation", _
    MaxLength:=8, _
    DefaultValue:="(getdate())", _
    NativeType:="datetime", _
    ColumnName:="CreateDate")> _
  Public Property CreateDate() As DateTime
    Get
      CreateDate = _CreateDate
    End Get
    Set(ByVal pVal As DateTime)
      If _CreateDate <> pVal Then
        ValueChanged("CreateDate", _CreateDate, pVal)
        _CreateDate = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="The User ID that last modified this Record", _
    MaxLength:=4, _
    DefaultValue:="((0))", _
    NativeType:="int", _
    ColumnName:="ModifyByUserID")> _
  Public Property ModifyByUserID() As Integer
    Get
      ModifyByUserID = _ModifyByUserID
    End Get
    Set(ByVal pVal As Integer)
      If _ModifyByUserID <> pVal Then
        ValueChanged("ModifyByUserID", _ModifyByUserID, pVal)
        _ModifyByUserID = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.DateTime, _
    PrimaryKey:=False, _
    Description:="The last date/time this record was modified", _
    MaxLength:=8, _
    DefaultValue:="(getdate())", _
    NativeType:="datetime", _
    ColumnName:="ModifyDate")> _
  Public Property ModifyDate() As DateTime
    Get
      ModifyDate = _ModifyDate
    End Get
    Set(ByVal pVal As DateTime)
      If _ModifyDate <> pVal Then
        ValueChanged("ModifyDate", _ModifyDate, pVal)
        _ModifyDate = pVal
      End If
    End Set
  End Property

  ''' <summary>
  ''' The column default is 50, but a role built in memory starts at 0 until it is assigned.
  ''' </summary>
  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="", _
    MaxLength:=4, _
    DefaultValue:="((50))", _
    NativeType:="int", _
    ColumnName:="SecurityLevel")> _
  Public Property SecurityLevel() As Integer
    Get
      SecurityLevel = _SecurityLevel
    End Get
    Set(ByVal pVal As Integer)
      If _SecurityLevel <> pVal Then
        ValueChanged("SecurityLevel", _SecurityLevel, pVal)
        _SecurityLevel = pVal
      End If
    End Set
  End Property

#End Region

End Class

''' <summary>
''' A typed collection of cRoleRight rows. Its attribute marks it as Plural, and it adds only
''' constructors to the generic base.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblRoleRight", _
  "Link between the Roles and Rights Table, Assigns certain rights per Role", _
  FENRIZATableInfo.eClassType.Data, _
  FENRIZATableInfo.eCollectionOrItem.Plural, _
  ExcludeAudit:=False, _
  ExcludeModify:=False, _
  SingleClassName:="cRoleRight", _
  CollectionClassName:="cRoleRights", _
  HasGlobalPointer:=True, _
  IsSettingsClass:=False)> _
Public Class cRoleRights
  Inherits ExciseBaseDataCollection(Of cRoleRight)

#Region ":=: Constructors"

  Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Passes the database and global objects to the base collection.
  ''' </summary>
  Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

#End Region

End Class

''' <summary>
''' A single row of tblRoleRight. It links one RoleID to one RightID and holds the permission value
''' for that pair.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblRoleRight", _
  "Link between the Roles and Rights Table, Assigns certain rights per Role", _
  FENRIZATableInfo.eClassType.Data, _
  FENRIZATableInfo.eCollectionOrItem.Singular, _
  ExcludeAudit:=False, _
  ExcludeModify:=False, _
  SingleClassName:="cRoleRight", _
  CollectionClassName:="cRoleRights", _
  HasGlobalPointer:=True, _
  IsSettingsClass:=False)> _
Public Class cRoleRight
  Inherits ExciseBaseDataItem

#Region ":=: Constructors"

  Sub New()
    MyBase.New()
  End Sub

  Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

#End Region

#Region ":=: Parent Collections"

  ''' <summary>
  ''' Hidden from data binding for the same reason as ParentRoles.
  ''' </summary>
  <System.ComponentModel.Bindable(False)> _
  <System.ComponentModel.ListBindable(False)> _
  Public Overridable ReadOnly Property ParentRoleRights() As cRoleRights
    Get
      Return Me.ParentCollection
    End Get
  End Property

#End Region

#Region ":=: Overrides"

  ''' <summary>
  ''' Maps the base ID onto RoleRightID's field, and like cRole.ID it skips the change check and
  ''' ValueChanged.
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      ID = _RoleRightID
    End Get
    Set(ByVal pVal As Integer)
      _RoleRightID = pVal
    End Set
  End Property

#End Region

#Region ":=: Member Variables"

  Private _RoleRightID As Integer = 0
  Private _RoleID As Integer = 0
  Private _RightID As Integer = 0
  ''' <summary>
  ''' Declared as Short to match the smallint column and the Int16 DbType.
  ''' </summary>
  Private _RightPermission As Short = 0
  Private _CreateByUserID As Integer = 0
  Private _CreateDate As DateTime = DateTime.MinValue
  Private _ModifyByUserID As Integer = 0
  Private _ModifyDate As DateTime = DateTime.MinValue

#End Region

#Region ":=: Properites"

  <DBColumn(False, DbType.Int32, _
    PrimaryKey:=True, _
    Description:="Primary Key for the Role Right Table", _
    MaxLength:=4, _
    DefaultValue:="", _
    NativeType:="int", _
    ColumnName:="RoleRightID")> _
  Public Property RoleRightID() As Integer
    Get
      RoleRightID = _RoleRightID
    End Get
    Set(ByVal pVal As Integer)
      If _RoleRightID <> pVal Then
        ValueChanged("RoleRightID", _RoleRightID, pVal)
        _RoleRightID = pVal
      End If
    End Set
  End Property

  ''' <summary>
  ''' RoleID here is not the key; it holds a role's key value.
  ''' </summary>
  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="Role ID that this Permission belongs to linked to tblRole", _
    MaxLength:=4, _
    DefaultValue:="", _
    NativeType:="int", _
    ColumnName:="RoleID")> _
  Public Property RoleID() As Integer
    Get
      RoleID = _RoleID
    End Get
    Set(ByVal pVal As Integer)
      If _RoleID <> pVal Then
        ValueChanged("RoleID", _RoleID, pVal)
        _RoleID = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="Right ID that this permission sets, Linked to tblRight", _
    MaxLength:=4, _
    DefaultValue:="", _
    NativeType:="int", _
    ColumnName:="RightID")> _
  Public Property RightID() As Integer
    Get
      RightID = _RightID
    End Get
    Set(ByVal pVal As Integer)
      If _RightID <> pVal Then
        ValueChanged("RightID", _RightID, pVal)
        _RightID = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int16, _
    PrimaryKey:=False, _
    Description:="Permission Value for this Right ", _
    MaxLength:=2, _
    DefaultValue:="", _
    NativeType:="smallint", _
    ColumnName:="RightPermission")> _
  Public Property RightPermission() As Short
    Get
      RightPermission = _RightPermission
    End Get
    Set(ByVal pVal As Short)
      ' Compares the values as Short, so any change, including a change of sign, is reported
      ' before it is stored.
      If _RightPermission <> pVal Then
        ValueChanged("RightPermission", _RightPermission, pVal)
        _RightPermission = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="User ID that created this record", _
    MaxLength:=4, _
    DefaultValue:="((0))", _
    NativeType:="int", _
    ColumnName:="CreateByUserID")> _
  Public Property CreateByUserID() As Integer
    Get
      CreateByUserID = _CreateByUserID
    End Get
    Set(ByVal pVal As Integer)
      If _CreateByUserID <> pVal Then
        ValueChanged("CreateByUserID", _CreateByUserID, pVal)
        _CreateByUserID = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.DateTime, _
    PrimaryKey:=False, _
    Description:="Date and Time of Record Creation", _
    MaxLength:=8, _
    DefaultValue:="(getdate())", _
    NativeType:="datetime", _
    ColumnName:="CreateDate")> _
  Public Property CreateDate() As DateTime
    Get
      CreateDate = _CreateDate
    End Get
    Set(ByVal pVal As DateTime)
      If _CreateDate <> pVal Then
        ValueChanged("CreateDate", _CreateDate, pVal)
        _CreateDate = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, _
    PrimaryKey:=False, _
    Description:="The User ID that last modified this Record", _
    MaxLength:=4, _
    DefaultValue:="((0))", _
    NativeType:="int", _
    ColumnName:="ModifyByUserID")> _
  Public Property ModifyByUserID() As Integer
    Get
      ModifyByUserID = _ModifyByUserID
    End Get
    Set(ByVal pVal As Integer)
      If _ModifyByUserID <> pVal Then
        ValueChanged("ModifyByUserID", _ModifyByUserID, pVal)
        _ModifyByUserID = pVal
      End If
    End Set
  End Property

  <DBColumn(True, DbType.DateTime, _
    PrimaryKey:=False, _
    Description:="The last date/time this record was modified", _
    MaxLength:=8, _
    DefaultValue:="(getdate())", _
    NativeType:="datetime", _
    ColumnName:="ModifyDate")> _
  Public Property ModifyDate() As DateTime
    Get
      ModifyDate = _ModifyDate
    End Get
    Set(ByVal pVal As DateTime)
      ' Uses the same check, report, then store order as every other column setter in both item
      ' classes.
      If _ModifyDate <> pVal Then
        ValueChanged("ModifyDate", _ModifyDate, pVal)
        _ModifyDate = pVal
      End If
    End Set
  End Property

#End Region

End Class

#End Region
