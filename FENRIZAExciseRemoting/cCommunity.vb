' Holds one row of tblCommunity in memory: a community with a code, name, description, display
' order and the district it belongs to. Each column has a private field with an in-memory default
' and a property whose DBColumn attribute records the column's metadata. Each setter ignores an
' unchanged value, otherwise reports the old and new value to the base ValueChanged before
' storing. The string setters enforce the column lengths and trim. Two read-only properties go
' from DistrictID through GlobalClass to the district object, and from it to the tax authority.
' These lookups run again on every read.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>Represents a record in the <strong>tblCommunity</strong> table.</para>
''' </summary>
''' <seealso cref="cCommunities"/>
''' <seealso cref="ExciseBaseDataItem"/>
''' <seealso cref="ExciseBaseDataCollection"/>
<Serializable>
<FENRIZATableInfo("tblCommunity", "Groups of Communities that location has", FENRIZATableInfo.eClassType.Core, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCommunity", CollectionClassName:="cCommunities", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cCommunity
    Inherits ExciseBaseDataItem

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCommunity"/> class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCommunity"/> class.</para>
    ''' </summary>
    ''' <param name="pDB">The database object this instance will use.</param>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Members "
    ''' <summary>
    ''' This is the backing field for both ID and CommunityID; cCommunities loads and looks items up
    ''' by this CommunityID value.
    ''' </summary>
    Private _CommunityID As Integer = 0
    ''' <summary>
    ''' Starts at 0; DistrictClass reads it on every access to find the district.
    ''' </summary>
    Private _DistrictID As Integer = 0
    Private _CommunityCode As String = String.Empty
    Private _Name As String = String.Empty
    Private _Description As String = String.Empty
    ''' <summary>
    ''' Starts at 0 in memory, while the column default is 99999. cCommunities.GetSortedDataTable
    ''' sorts on DisplayOrder and then Description. So a new item still at 0 sorts ahead of rows
    ''' that kept the database default, and two items with DisplayOrder 1 named "B" and "A" come out
    ''' as "A" then "B".
    ''' </summary>
    Private _DisplayOrder As Integer = 0
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = CDate(Nothing)
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = CDate(Nothing)

#End Region

#Region " Properties "

    ''' <summary>
    '''   <para>Returns the parent collection object of type <see cref="cCommunities"/>.</para>
    ''' </summary>
    ''' <remarks>Parent object can be used to pass relational information. And for TemplateClass information.</remarks>
    <Bindable(False)>
    <ListBindable(False)>
    Public Overridable ReadOnly Property ParentCommunities() As cCommunities
        Get
            Return ParentCollection
        End Get
    End Property

    ''' <summary>
    '''   <para>Gets or Sets the value of the Unique ID of this object.</para>
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _CommunityID
        End Get
        Set(ByVal value As Integer)
            ' Writes the shared field without ValueChanged, so a change made through ID is not
            ' reported, unlike one made through CommunityID.
            _CommunityID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Primary Key ID for the Community Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CommunityID")>
    Public Property CommunityID() As Integer
        Get
            Return _CommunityID
        End Get
        Set(ByVal value As Integer)
            If _CommunityID <> value Then
                ' ValueChanged is called while the field still holds the old value; moving it
                ' below the assignment would report the new value as the old one.
                ValueChanged("CommunityID", _CommunityID, value)
                _CommunityID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="The district ID this Belongs to", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="DistrictID")>
    Public Property DistrictID() As Integer
        Get
            Return _DistrictID
        End Get
        Set(ByVal value As Integer)
            If _DistrictID <> value Then
                ValueChanged("DistrictID", _DistrictID, value)
                _DistrictID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Short Code for the Community", MaxLength:=16, DefaultValue:="", NativeType:="varchar", ColumnName:="CommunityCode")>
    Public Property CommunityCode() As String
        Get
            Return _CommunityCode
        End Get
        Set(ByVal value As String)
            ' VB treats Nothing as equal to an empty string here, so Nothing is ignored while the
            ' code is empty. Otherwise it reaches value.Length and throws NullReferenceException.
            If _CommunityCode <> value Then
                ' The 16-character limit matches the attribute's MaxLength and is checked before
                ' trimming. A 15-character code with a space on each side (17 characters) throws.
                If value.Length > 16 Then
                    Throw New MaxLengthExceededException(value, 16, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("CommunityCode", _CommunityCode, value)
                    ' The stored code is trimmed after reporting, so "AB1 " replacing "AB1" fires
                    ' ValueChanged but leaves "AB1" stored.
                    _CommunityCode = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="English Name of the Community", MaxLength:=64, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            If _Name <> value Then
                ' This follows the same rules as CommunityCode with a limit of 64, matching the
                ' attribute's MaxLength.
                If value.Length > 64 Then
                    Throw New MaxLengthExceededException(value, 64, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Name", _Name, value)
                    _Name = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Long Description of the Community", MaxLength:=128, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            If _Description <> value Then
                ' The limit of 128 matches MaxLength and is checked on the untrimmed text. The
                ' trimmed value is what GetSortedDataTable uses as its second sort key.
                If value.Length > 128 Then
                    Throw New MaxLengthExceededException(value, 128, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Description", _Description, value)
                    _Description = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Sort order for Display", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")>
    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal value As Integer)
            If _DisplayOrder <> value Then
                ' Reports the old order before storing the new one; an equal value is skipped, so
                ' reassigning the same order reports nothing.
                ValueChanged("DisplayOrder", _DisplayOrder, value)
                _DisplayOrder = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreateByUserID <> value Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifyByUserID <> value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

#End Region

#Region " Foreign Item Properties "

    ''' <summary>
    ''' The district is not cached. Each read indexes GlobalClass.Districts with the current
    ''' DistrictID, so a new DistrictID takes effect on the next read and every read repeats the
    ''' lookup.
    ''' </summary>
    Public ReadOnly Property DistrictClass As cDistrict
        Get
            Return GlobalClass.Districts(DistrictID)
        End Get
    End Property

    Public ReadOnly Property TaxAuthorityClass As cTaxAuthority
        Get
            ' Reads DistrictClass, so it repeats the district lookup each time. If that lookup
            ' returns Nothing, reading this property throws NullReferenceException.
            Return DistrictClass.TaxAuthorityClass
        End Get
    End Property

#End Region

End Class
