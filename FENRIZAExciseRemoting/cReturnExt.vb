Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>Represents a record in the <strong>tblReturnExt</strong> table (the booking platform of a return).</para>
''' </summary>
<Serializable>
<FENRIZATableInfo("tblReturnExt", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cReturnExt", CollectionClassName:="", HasGlobalPointer:=False, IsSettingsClass:=False)>
Public Class cReturnExt
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Leaves the database and global context to the base class's parameterless constructor. Every
    ''' field then keeps the initial value set in its declaration below.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the database and global objects straight to the base constructor. This class keeps no
    ''' reference of its own to either.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    Private _ReturnExtID As Integer = 0
    Private _ReturnID As Integer = 0
    Private _BookingPlatformCode As String = String.Empty
    Private _BookingPlatformOtherInfo As String = String.Empty
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' CDate(Nothing) gives Date.MinValue, which is midnight on 1 January of year 1. It stays at
    ''' that value until a load or a setter replaces it.
    ''' </summary>
    Private _CreateDate As Date = CDate(Nothing)
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = CDate(Nothing)

    ''' <summary>
    ''' Shares _ReturnExtID with ReturnExtID, but this setter does not call ValueChanged. Setting
    ''' the key through ID therefore records no change, while setting it through ReturnExtID does.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _ReturnExtID
        End Get
        Set(ByVal value As Integer)
            _ReturnExtID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnExtID")>
    Public Property ReturnExtID() As Integer
        Get
            Return _ReturnExtID
        End Get
        Set(ByVal value As Integer)
            ' ValueChanged gets the old value because it runs before the field is overwritten.
            ' Assigning the value already held records nothing.
            If _ReturnExtID <> value Then
                ValueChanged("ReturnExtID", _ReturnExtID, value)
                _ReturnExtID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnID")>
    Public Property ReturnID() As Integer
        Get
            Return _ReturnID
        End Get
        Set(ByVal value As Integer)
            If _ReturnID <> value Then
                ValueChanged("ReturnID", _ReturnID, value)
                _ReturnID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="nvarchar", ColumnName:="BookingPlatformCode")>
    Public Property BookingPlatformCode() As String
        Get
            Return _BookingPlatformCode
        End Get
        Set(ByVal value As String)
            ' The string comparison treats Nothing as equal to "". Assigning Nothing when the
            ' field is empty does nothing, but assigning it otherwise reaches value.Length and
            ' throws a NullReferenceException.
            If _BookingPlatformCode <> value Then
                ' The length is checked before trimming. A 21-character value with one trailing
                ' space throws, even though its 20 trimmed characters would fit.
                If value.Length > 20 Then
                    Throw New MaxLengthExceededException(value, 20, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ' ValueChanged receives the untrimmed value while the field stores the trimmed
                    ' one. Assigning " ABC" over a stored "ABC" therefore counts as a change, but
                    ' the stored text stays the same.
                    ValueChanged("BookingPlatformCode", _BookingPlatformCode, value)
                    _BookingPlatformCode = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=1000, DefaultValue:="", NativeType:="varchar", ColumnName:="BookingPlatformOtherInfo")>
    Public Property BookingPlatformOtherInfo() As String
        Get
            Return _BookingPlatformOtherInfo
        End Get
        Set(ByVal value As String)
            If _BookingPlatformOtherInfo <> value Then
                ' The same check-then-trim order applies here with a 1000-character limit. This
                ' column is declared as AnsiString/varchar, while BookingPlatformCode is nvarchar.
                If value.Length > 1000 Then
                    Throw New MaxLengthExceededException(value, 1000, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("BookingPlatformOtherInfo", _BookingPlatformOtherInfo, value)
                    _BookingPlatformOtherInfo = value.Trim()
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
            ' The comparison uses the full date and time. A value that differs only in its time
            ' part still counts as a change.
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
            ' Like every setter here, this one only records the change. Nothing in this class
            ' updates ModifyDate or ModifyByUserID by itself.
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

End Class
