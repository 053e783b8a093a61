' Maps a row of tblCustomFlag to a serializable cCustomFlag built on ExciseBaseDataItem. It holds
' a flag status, standard, code and name text, two use counters, audit users and dates, and a
' StopTaxPayerPayments switch. Each column is a private field exposed through a property whose
' DBColumn attribute gives its database type, size and column name. Setters ignore equal values,
' call ValueChanged with the old and new value before storing, and reject text longer than 50
' characters with MaxLengthExceededException. The owning cCustomFlags collection is reached
' through ParentCollection.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' Table metadata pairs this item with cCustomFlags; here eClassType is Collection,
''' eCollectionOrItem is Item, and no description is given.
''' </summary>
<Serializable(), FENRIZATableInfo("tblCustomFlag","",FENRIZATableInfo.eClassType.Collection,FENRIZATableInfo.eCollectionOrItem.Item,False,False,"cCustomFlag","cCustomFlags",True,False)> _
Public Class cCustomFlag
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' The parameterless constructor only runs the base constructor; the overload below passes the
    ''' database and cGlobal to ExciseBaseDataItem.
    ''' </summary>
    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

        ''' <summary>
        ''' Hidden from data binding. The cast throws InvalidCastException when ParentCollection is
        ''' not a cCustomFlags, and gives Nothing when there is no parent.
        ''' </summary>
        <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentCustomFlags As cCustomFlags
        Get
            Return CType(ParentCollection, cCustomFlags)
        End Get
    End Property

    ''' <summary>
    ''' ID and CustomFlagId share this field, so the key has a single storage location.
    ''' </summary>
    Private _CustomFlagId As Integer = 0
    Public Overrides Property ID() As Integer
        Get
            Return _CustomFlagId
        End Get
        Set(Value As Integer)
            ' Writes straight to the key field, with no equality check and no ValueChanged call,
            ' unlike CustomFlagId.
            _CustomFlagId = Value
        End Set
    End Property

    'Table Columns

    <DBColumn(false,DbType.Int32,True,"",4,"","int","CustomFlagId")> _
    Public Property CustomFlagId() As Integer
        Get
            Return _CustomFlagId
        End Get
        Set(Value As Integer)
            ' Only a real change is reported: ValueChanged receives the old key and the new one,
            ' and then the field is updated.
            If _CustomFlagId <> Value Then
                ValueChanged("CustomFlagId",_CustomFlagId,Value)
                _CustomFlagId = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Boolean columns declare size 1 in DBColumn and start as False here.
    ''' </summary>
    Private _FlagStatus As Boolean = False
    <DBColumn(true,DbType.Boolean,False,"",1,"","bit","FlagStatus")> _
    Public Property FlagStatus() As Boolean
        Get
            Return _FlagStatus
        End Get
        Set(Value As Boolean)
            ' A Boolean cannot be Nothing, so this setter has no null or length case; it only
            ' reports a flip of the value.
            If _FlagStatus <> Value Then
                ValueChanged("FlagStatus",_FlagStatus,Value)
                _FlagStatus = Value
            End If
        End Set
    End Property

    Private _Standard As String = String.Empty
    <DBColumn(true,DbType.AnsiString,False,"",50,"","varchar","Standard")> _
    Public Property Standard() As String
        Get
            Return _Standard
        End Get
        Set(Value As String)
            ' The <> comparison treats Nothing as an empty string. Nothing assigned over an empty
            ' Standard is ignored, while Nothing assigned over non-empty text fails at
            ' Value.Length with NullReferenceException.
            If _Standard <> Value Then
                ' The 50-character limit matches the varchar(50) column and is tested on the raw
                ' value: 50 characters plus a trailing space throws, although the trimmed text is
                ' only 50.
                If Value.Length > 50 Then
                    ' The method name passed is the setter accessor, set_Standard.
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ' Change tracking sees the untrimmed value, but the field keeps the trimmed
                    ' one. " X" is stored as "X", so assigning " X" again later still counts as a
                    ' change.
                    ValueChanged("Standard",_Standard,Value)
                    _Standard = Value.Trim
                End If
            End If
        End Set
    End Property

    Private _Code As String = String.Empty
    <DBColumn(true,DbType.AnsiString,False,"",50,"","varchar","Code")> _
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(Value As String)
            If _Code <> Value Then
                ' Code uses the same 50-character check, trimming and Nothing behaviour as
                ' Standard.
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ValueChanged("Code",_Code,Value)
                    _Code = Value.Trim
                End If
            End If
        End Set
    End Property

    Private _Name As String = String.Empty
    <DBColumn(true,DbType.AnsiString,False,"",50,"","varchar","Name")> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(Value As String)
            If _Name <> Value Then
                ' Name uses the same limit; the exception carries set_Name as the member name.
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ValueChanged("Name",_Name,Value)
                    _Name = Value.Trim
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' There is no range check, so a negative count is stored and reported like any other change.
    ''' </summary>
    Private _CurrentUseCount As Integer = 0
    <DBColumn(true,DbType.Int32,False,"",4,"((0))","int","CurrentUseCount")> _
    Public Property CurrentUseCount() As Integer
        Get
            Return _CurrentUseCount
        End Get
        Set(Value As Integer)
            If _CurrentUseCount <> Value Then
                ValueChanged("CurrentUseCount",_CurrentUseCount,Value)
                _CurrentUseCount = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This counter is kept separately from CurrentUseCount; nothing here ties the two together, so
    ''' each must be set on its own.
    ''' </summary>
    Private _HistoricUseCount As Integer = 0
    <DBColumn(true,DbType.Int32,False,"",4,"((0))","int","HistoricUseCount")> _
    Public Property HistoricUseCount() As Integer
        Get
            Return _HistoricUseCount
        End Get
        Set(Value As Integer)
            If _HistoricUseCount <> Value Then
                ValueChanged("HistoricUseCount",_HistoricUseCount,Value)
                _HistoricUseCount = Value
            End If
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(true,DbType.Int32,False,"",4,"((0))","int","CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(Value As Integer)
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID",_CreateByUserID,Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts at Date.MinValue; unlike the integer columns, its DBColumn attribute gives
    ''' no default.
    ''' </summary>
    Private _CreateDate As Date = Date.MinValue
    <DBColumn(true,DbType.DateTime,False,"",8,"","datetime","CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(Value As Date)
            If _CreateDate <> Value Then
                ValueChanged("CreateDate",_CreateDate,Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <DBColumn(true,DbType.Int32,False,"",4,"((0))","int","ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(Value As Integer)
            If _ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID",_ModifyByUserID,Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property

    Private _ModifyDate As Date = Date.MinValue
    <DBColumn(true,DbType.DateTime,False,"",8,"","datetime","ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(Value As Date)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate",_ModifyDate,Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, matching the ((0)) bit default in its DBColumn attribute.
    ''' </summary>
    Private _StopTaxPayerPayments As Boolean = False
    <DBColumn(True, DbType.Boolean, False, "", 1, "((0))", "bit", "StopTaxPayerPayments")>
    Public Property StopTaxPayerPayments() As Boolean
        Get
            Return _StopTaxPayerPayments
        End Get
        Set(Value As Boolean)
            ' Same change pattern: ValueChanged sees the previous flag before it is replaced.
            If _StopTaxPayerPayments <> Value Then
                ValueChanged("StopTaxPayerPayments", _StopTaxPayerPayments, Value)
                _StopTaxPayerPayments = Value
            End If
        End Set
    End Property


End Class
