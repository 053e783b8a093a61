'ANCHOR Changelog
'12.27.2010 added code for new fields: DaysPriorToExpireLicensceCanBeRenewed,RatePerUnit and RateType
'02.24.2011 added base fee field
'' 01.19.2014 added active field @see Active
'' 04.28.2014 added column @see NeedsReturns
<Serializable(), _
 FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblRDCDepartment", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.hasGlobalObjectPtr, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.isItem, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRDCDepartment", CollectionClassName:="cRDCDepartments", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cRDCDepartment
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Backing field shared by ID and RDCDepartmentId; it remains zero until one of those setters
    ''' assigns it.
    ''' </summary>
    Private _RDCDepartmentId As Int32 = 0
    ''' <summary>
    ''' String fields start empty rather than Nothing. VB compares Nothing as equal to an empty
    ''' string in the setters, so assigning Nothing to a still-empty field is a no-op.
    ''' </summary>
    Private _Code As String = String.Empty
    Private _Description As String = String.Empty
    Private _Active As Boolean = False
    Private _FeeAmount As Decimal = 0
    Private _RenewalMonth As Int32 = 0
    Private _NeedsReturns As Boolean = False
    Private _CreateByUserID As Int32 = 0
    ''' <summary>
    ''' DateTime.MinValue is earlier than anything the SQL datetime type of these columns can store,
    ''' so a new object's dates are not real column values until they are assigned.
    ''' </summary>
    Private _CreateDate As DateTime = DateTime.MinValue
    Private _ModifyByUserID As Int32 = 0
    Private _ModifyDate As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Starts at 0 although the column declares a default of ((1)), so an object created in code
    ''' holds 0 here until this property is set explicitly.
    ''' </summary>
    Private _DaysPriorToExpireLicensceCanBeRenewed As Int32 = 0
    ''' <summary>
    ''' RatePerUnit is mapped as a decimal column while FeeAmount and BaseFee are mapped as money,
    ''' though all three are Decimal in memory.
    ''' </summary>
    Private _RatePerUnit As Decimal = 0
    Private _RateType As String = String.Empty
    Private _BaseFee As Decimal = 0


#Region "constructors"
    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>Not to be used directly!</remarks>
    Public Sub New()
        ' Unlike cRDCClassification, this type can be created without arguments, because
        ' ExciseBaseDataItem offers a parameterless constructor.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase instance</param>
    ''' <param name="pGlobal">cGlobal object instance</param>
    ''' <remarks>Should only be called from this collection's parent or other DataCollection's</remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' Both the database and the cGlobal go to ExciseBaseDataItem, so unlike cRDCClassification
        ' this class keeps no GlobalClass field of its own.
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region


#Region "methods"


    ''' <summary>
    ''' Returns the parent collection to this item or Nothing if not set
    ''' ie. The (parent table) collection that a row (a single object) in a table belongs to 
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Bindable(False)> _
    <ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentRDCDepartments() As cRDCDepartments
        Get
            ' CType yields Nothing when no parent collection is set and throws
            ' InvalidCastException if the item belongs to a collection that is not a
            ' cRDCDepartments.
            Return CType(ParentCollection, cRDCDepartments)
        End Get
    End Property
#End Region


#Region "properties"

    ''' <summary>
    ''' ID and RDCDepartmentId share _RDCDepartmentId, but only the RDCDepartmentId setter calls
    ''' ValueChanged, so a new key assigned through ID is not recorded as a change.
    ''' </summary>
    Public Overrides Property ID() As Int32
        Get
            Return _RDCDepartmentId
        End Get
        Set(value As Int32)
            _RDCDepartmentId = value
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RDCDepartmentId")> _
    Public Property RDCDepartmentId() As Int32
        Get
            Return _RDCDepartmentId
        End Get
        Set(value As Int32)
            If Not (_RDCDepartmentId = value) Then
                ValueChanged("RDCDepartmentId", _RDCDepartmentId, value)
                _RDCDepartmentId = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")> _
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(value As String)
            If _Code <> value Then
                ' value must not be Nothing once the field holds text, since Length is read after
                ' the comparison. The 10-character limit is checked before Trim, so " ABCDEFGHIJ"
                ' plus a trailing space (12 characters) throws although it would fit once trimmed.
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ' ValueChanged gets the untrimmed value and the field the trimmed one: setting "X
                ' " over "X" reports a change but stores "X" again.
                ValueChanged("Code", _Code, value)
                _Code = value.Trim()
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            If _Description <> value Then
                ' As with Code, the 250-character limit counts leading and trailing spaces because
                ' it is checked before Trim.
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Description", _Description, value)
                _Description = value.Trim()
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")> _
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(value As Boolean)
            If Not (_Active = value) Then
                ValueChanged("Active", _Active, value)
                _Active = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="FeeAmount")> _
    Public Property FeeAmount() As Decimal
        Get
            Return _FeeAmount
        End Get
        Set(value As Decimal)
            ' Decimal equality ignores scale, so assigning 12.50 when the field holds 12.5 does
            ' not call ValueChanged.
            If _FeeAmount <> value Then
                ValueChanged("FeeAmount", _FeeAmount, value)
                _FeeAmount = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RenewalMonth")> _
    Public Property RenewalMonth() As Int32
        Get
            Return _RenewalMonth
        End Get
        Set(value As Int32)
            ' No range check is made here, so zero, the initial value, and negative numbers are
            ' stored as they are.
            If Not (_RenewalMonth = value) Then
                ValueChanged("RenewalMonth", _RenewalMonth, value)
                _RenewalMonth = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="NeedsReturns")> _
    Public Property NeedsReturns() As Boolean
        Get
            Return _NeedsReturns
        End Get
        Set(value As Boolean)
            If Not (_NeedsReturns = value) Then
                ValueChanged("NeedsReturns", _NeedsReturns, value)
                _NeedsReturns = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Int32
        Get
            Return _CreateByUserID
        End Get
        Set(value As Int32)
            If Not (_CreateByUserID = value) Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(value As DateTime)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Int32
        Get
            Return _ModifyByUserID
        End Get
        Set(value As Int32)
            If Not (_ModifyByUserID = value) Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(value As DateTime)
            ' DateTime inequality compares ticks, so two timestamps a millisecond apart differ and
            ' every assignment of a fresh time calls ValueChanged.
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", ColumnName:="DaysPriorToExpireLicensceCanBeRenewed")> _
    Public Property DaysPriorToExpireLicensceCanBeRenewed() As Int32
        Get
            Return _DaysPriorToExpireLicensceCanBeRenewed
        End Get
        Set(value As Int32)
            If Not (_DaysPriorToExpireLicensceCanBeRenewed = value) Then
                ValueChanged("DaysPriorToExpireLicensceCanBeRenewed", _DaysPriorToExpireLicensceCanBeRenewed, value)
                _DaysPriorToExpireLicensceCanBeRenewed = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="", MaxLength:=9, DefaultValue:="((0))", NativeType:="decimal", ColumnName:="RatePerUnit")> _
    Public Property RatePerUnit() As Decimal
        Get
            Return _RatePerUnit
        End Get
        Set(value As Decimal)
            If _RatePerUnit <> value Then
                ValueChanged("RatePerUnit", _RatePerUnit, value)
                _RatePerUnit = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="RateType")> _
    Public Property RateType() As String
        Get
            Return _RateType
        End Get
        Set(value As String)
            If _RateType <> value Then
                ' The 50-character limit here is wider than the 30 allowed for OverrideRateType on
                ' cRDCClassification. Like the other string setters, it is checked before Trim.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("RateType", _RateType, value)
                _RateType = value.Trim()
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="BaseFee")> _
    Public Property BaseFee() As Decimal
        Get
            Return _BaseFee
        End Get
        Set(value As Decimal)
            If _BaseFee <> value Then
                ValueChanged("BaseFee", _BaseFee, value)
                _BaseFee = value
            End If
        End Set
    End Property
#End Region


End Class 'cRDCDepartment

#Region "collection base class"

''' <summary>
''' Represents a collection of cRDCDepartment objects for the tblRDCDepartment table
''' </summary>
<Serializable(), _
 FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblRDCDepartment", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.hasGlobalObjectPtr, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.isCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRDCDepartment", CollectionClassName:="cRDCDepartments", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cRDCDepartments
    Inherits ExciseBaseDataCollection( _
        Of cRDCDepartment _
    )


#Region "constructors"
    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>Not to be used directly!</remarks>
    Public Sub New()
        ' The data methods below use _DB, which this constructor does not supply; the overload
        ' taking pDB passes a database to the base.
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase instance</param>
    ''' <param name="pGlobal">cGlobal object instance</param>
    ''' <remarks>Should only be called from this collection's parent or other DataCollection's</remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' Both arguments go straight to ExciseBaseDataCollection, which provides the _DB used by
        ' LoadByRDCDepartmentId.
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region


#Region "methods"

    ''' <summary>
    ''' Load a collection based on the primary key of PK_tblRdcDepartment on table tblRDCDepartment
    ''' </summary>
    ''' <returns>The number of objects loaded</returns>
    ''' <remarks></remarks>
    <SharedRemoting.Attributes.IndexInfoItem("PK_tblRdcDepartment", "", True, True, True, "tblRDCDepartment", "RDCDepartmentId"), _
     ComponentModel.Description("Load a collection based on the PK_tblRdcDepartment index on the RDCDepartmentId column (PRIMARY KEY)"), _
     ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByRDCDepartmentId(pRDCDepartmentId As Int32) As Int32

        ' The column list comes from GetCSVListofDBFields and the table name from GetTableName, so
        ' only the key value is a parameter. WITH (NOLOCK) reads without shared locks, so a row
        ' still being changed by an uncommitted transaction can be returned.
        Dim sSql As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK)" & " WHERE RDCDepartmentId = @RDCDepartmentId"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSql)
        ' The key is bound as @RDCDepartmentId rather than concatenated into the SQL text.
        cmd.Parameters.Add(_DB.Param("@RDCDepartmentId", pRDCDepartmentId))
        ' Load returns the number of objects loaded. Because the filter is on the primary key,
        ' that is 0 when no row matches and 1 otherwise.
        Dim iReturn As Int32 = Load(cmd)
        ' The command is disposed only after Load has returned its count.
        cmd.Dispose()
        Return iReturn

    End Function


    ''' <summary>
    ''' Get an object in this collection based on the primary key of PK_tblRdcDepartment on table tblRDCDepartment
    ''' </summary>
    ''' <returns>The object or Nothing if not found</returns>
    ''' <remarks></remarks>
    <ComponentModel.Description("Get an object in this collection based on the PK_tblRdcDepartment index on the RDCDepartmentId column (PRIMARY KEY)"), ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByRDCDepartmentId(pRDCDepartmentId As Int32) As cRDCDepartment
        ' GetItemByFieldValue looks the value up among the items already in this collection, so it
        ' finds nothing until a load has filled the collection.
        Return GetItemByFieldValue("RDCDepartmentId", pRDCDepartmentId)
    End Function
#End Region

End Class 'cRDCDepartments
#End Region
