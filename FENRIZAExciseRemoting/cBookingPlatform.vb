' Holds one row of tblBookingPlatform in memory as a data item that cBookingPlatforms loads and
' looks up by BookingPlatformID. Each column has a private field with an in-memory default and a
' property whose DBColumn attribute carries that column's metadata. Each setter ignores a value
' equal to the stored one. Otherwise it reports the old and new value to the base class's
' ValueChanged before storing. The string setters also check the column length and trim. ID and
' BookingPlatformID share one backing field, but only the BookingPlatformID setter reports a
' change.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>Represents a record in the <strong>tblBookingPlatform</strong> table.</para>
''' </summary>
''' <seealso cref="cBookingPlatforms"/>
''' <seealso cref="ExciseBaseDataItem"/>
''' <seealso cref="ExciseBaseDataCollection"/>
<Serializable>
<FENRIZATableInfo("tblBookingPlatform", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBookingPlatform", CollectionClassName:="cBookingPlatforms", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cBookingPlatform
    Inherits ExciseBaseDataItem

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBookingPlatform"/> class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBookingPlatform"/> class.</para>
    ''' </summary>
    ''' <param name="pDB">The database object this instance will use.</param>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' Passes the database and cGlobal references straight to ExciseBaseDataItem; this class
        ' keeps neither reference itself.
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Members "
    ''' <summary>
    ''' This is the backing field for both ID and BookingPlatformID, so a write through either
    ''' property is seen by both; it stays 0 until set.
    ''' </summary>
    Private _BookingPlatformID As Integer = 0
    Private _Active As Boolean = False
    Private _Code As String = String.Empty
    Private _Description As String = String.Empty
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' CDate(Nothing) yields the default Date value, Date.MinValue, so an item built here reports
    ''' that until CreateDate is assigned; the getdate() default in the column attribute is not
    ''' applied by this class.
    ''' </summary>
    Private _CreateDate As Date = CDate(Nothing)
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = CDate(Nothing)
#End Region

#Region " Properties "

    ''' <summary>
    '''   <para>Returns the parent collection object of type <see cref="cBookingPlatforms"/>.</para>
    ''' </summary>
    ''' <remarks>Parent object can be used to pass relational information. And for TemplateClass information.</remarks>
    <Bindable(False)>
    <ListBindable(False)>
    Public Overridable ReadOnly Property ParentBookingPlatforms() As cBookingPlatforms
        Get
            ' Returns the base ParentCollection typed as cBookingPlatforms; Nothing passes
            ' through, and a parent of any other collection type would make the conversion throw
            ' InvalidCastException.
            Return ParentCollection
        End Get
    End Property

    ''' <summary>
    '''   <para>Gets or Sets the value of the Unique ID of this object.</para>
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _BookingPlatformID
        End Get
        Set(ByVal value As Integer)
            ' Writes the shared field without calling ValueChanged, unlike the BookingPlatformID
            ' setter, so assigning through ID is not reported as a column change.
            _BookingPlatformID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="BookingPlatformID")>
    Public Property BookingPlatformID() As Integer
        Get
            Return _BookingPlatformID
        End Get
        Set(ByVal value As Integer)
            ' The inequality test keeps ValueChanged from firing when the same ID is assigned
            ' again.
            If _BookingPlatformID <> value Then
                ' ValueChanged must receive the old value before the field is overwritten;
                ' swapping these two lines would report the new value as both old and new.
                ValueChanged("BookingPlatformID", _BookingPlatformID, value)
                _BookingPlatformID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")>
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            If _Active <> value Then
                ValueChanged("Active", _Active, value)
                _Active = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="nvarchar", ColumnName:="Code")>
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            ' The test compares the stored, trimmed text with the untrimmed input. For example,
            ' with "AB" stored, assigning "AB " counts as a change: ValueChanged runs, and the
            ' field ends as "AB" again. VB string comparison treats Nothing as an empty string. So
            ' Nothing is ignored while the field is empty, but otherwise it reaches value.Length
            ' and throws NullReferenceException.
            If _Code <> value Then
                ' The 50-character limit matches the attribute's MaxLength and is tested before
                ' trimming. A 49-character code with two trailing spaces (51 characters) throws
                ' even though the trimmed 49 would fit.
                If value.Length > 50 Then
                    Throw New MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Code", _Code, value)
                    ' Trimming happens after ValueChanged, so the new value it was given may keep
                    ' spaces that the stored value drops.
                    _Code = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="nvarchar", ColumnName:="Description")>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            If _Description <> value Then
                ' Follows the same rules as Code with a 250 limit that matches the attribute's
                ' MaxLength; changing the column width means changing both numbers.
                If value.Length > 250 Then
                    Throw New MaxLengthExceededException(value, 250, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Description", _Description, value)
                    ' The stored text is trimmed after reporting, so ValueChanged may have seen
                    ' leading or trailing spaces that are not kept.
                    _Description = value.Trim()
                End If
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

End Class
