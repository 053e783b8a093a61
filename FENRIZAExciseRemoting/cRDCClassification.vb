''' <summary>
''' Maps one row of tblRDCClassification. It derives directly from FENRIZABaseClassItem, not
''' ExciseBaseDataItem, so it keeps pGlobal in its own GlobalClass field. It has no
''' parameterless constructor; every instance needs a database and a cGlobal.
''' </summary>
<Serializable(), _
 FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblRDCClassification", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.hasGlobalObjectPtr, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.isItem, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRDCClassification", CollectionClassName:="cRDCClassifications", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cRDCClassification
    Inherits FENRIZA.SharedRemoting.FENRIZABaseClassItem

    ''' <summary>
    ''' Holds the cGlobal passed to the constructor. The base class is built with the database
    ''' alone, so this public, writable field is the only place this item keeps that object, and any
    ''' caller can replace it after construction.
    ''' </summary>
    Public GlobalClass As cGlobal

    ''' <summary>
    ''' Backing field for both ID and RDCClassificationId; it stays zero until one of those setters
    ''' writes it.
    ''' </summary>
    Private _RDCClassificationId As Int32 = 0
    Private _RDCDepartmentId As Int32 = 0
    ''' <summary>
    ''' String fields start as String.Empty rather than Nothing. In the setters' &lt;&gt;
    ''' comparisons VB treats Nothing and an empty string as equal, so assigning Nothing to a
    ''' still-empty field changes nothing.
    ''' </summary>
    Private _Code As String = String.Empty
    Private _Description As String = String.Empty
    Private _Acitve As Boolean = False
    ''' <summary>
    ''' Dates start at DateTime.MinValue, which lies before the earliest value the SQL datetime type
    ''' declared on these columns can hold, so a fresh item's dates are not real column values until
    ''' they are set.
    ''' </summary>
    Private _CreateDate As DateTime = DateTime.MinValue
    Private _CreateByUserID As Int32 = 0
    Private _ModifyDate As DateTime = DateTime.MinValue
    Private _ModifyByUserID As Int32 = 0
    ''' <summary>
    ''' The override flag and amounts start at False and zero, matching the ((0)) and ((0.0))
    ''' defaults declared on their columns; _OverrideRateType has no declared default and starts
    ''' empty.
    ''' </summary>
    Private _OverrideDepartmentFeeActive As Boolean = False
    Private _OverrideFlatRate As Decimal = 0
    Private _OverrideRatePerUnit As Decimal = 0
    Private _OverrideRateType As String = String.Empty
    Private _OverrideBaseFee As Decimal = 0


#Region "constructors"
    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase instance</param>
    ''' <param name="pGlobal">cGlobal object instance</param>
    ''' <remarks>Should only be called from this collection's parent or other DataCollection's</remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' The base is constructed with the database only and GlobalClass is assigned afterwards,
        ' so the field is still Nothing while the base constructor runs.
        MyBase.New(pDB)
        GlobalClass = pGlobal
        ' Init runs last so that both the database handed to the base and GlobalClass are already
        ' in place when it executes.
        Init()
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
    Public Overridable ReadOnly Property ParentRDCClassifications() As cRDCClassifications
        Get
            ' CType returns Nothing when ParentCollection is Nothing and throws
            ' InvalidCastException if the item sits in a collection of another type; the Bindable
            ' and ListBindable attributes keep this property out of data binding.
            Return CType(ParentCollection, cRDCClassifications)
        End Get
    End Property
#End Region


#Region "properties"

    ''' <summary>
    ''' The setter writes _RDCClassificationId directly without calling ValueChanged, so a key
    ''' assigned through ID records no change, whereas the same number assigned through
    ''' RDCClassificationId does.
    ''' </summary>
    Public Overrides Property ID() As Int32
        Get
            Return _RDCClassificationId
        End Get
        Set(value As Int32)
            _RDCClassificationId = value
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RDCClassificationId")> _
    Public Property RDCClassificationId() As Int32
        Get
            Return _RDCClassificationId
        End Get
        Set(value As Int32)
            ' The guard skips ValueChanged when the value is unchanged, so re-assigning the
            ' current key registers nothing.
            If Not (_RDCClassificationId = value) Then
                ValueChanged("RDCClassificationId", _RDCClassificationId, value)
                _RDCClassificationId = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RDCDepartmentId")> _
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
            ' value must not be Nothing once the field holds text, because its Length is read as
            ' soon as the comparison finds a difference.
            If _Code <> value Then
                ' The limit is checked on the untrimmed value, so " ABCDEFGHIJ" plus a trailing
                ' space (12 characters) throws even though it would be 10 after trimming.
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ' ValueChanged receives the untrimmed value while the field stores the trimmed
                ' one, and the comparison above also uses untrimmed text: setting "A " when the
                ' field holds "A" reports a change from "A" to "A " yet leaves "A" stored.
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
                ' Same rule as Code with a 250-character limit: leading and trailing spaces count
                ' toward the limit, and ValueChanged sees the untrimmed text.
                If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Description", _Description, value)
                _Description = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column name is spelled Acitve, the same as the property and the name string passed to
    ''' ValueChanged in the setter.
    ''' </summary>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Acitve")> _
    Public Property Acitve() As Boolean
        Get
            Return _Acitve
        End Get
        Set(value As Boolean)
            If Not (_Acitve = value) Then
                ValueChanged("Acitve", _Acitve, value)
                _Acitve = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(value As DateTime)
            ' DateTime inequality compares ticks, so a value differing only by a millisecond still
            ' counts as a change and calls ValueChanged.
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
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

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(value As DateTime)
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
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

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="OverrideDepartmentFeeActive")> _
    Public Property OverrideDepartmentFeeActive() As Boolean
        Get
            Return _OverrideDepartmentFeeActive
        End Get
        Set(value As Boolean)
            If Not (_OverrideDepartmentFeeActive = value) Then
                ValueChanged("OverrideDepartmentFeeActive", _OverrideDepartmentFeeActive, value)
                _OverrideDepartmentFeeActive = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0.0))", NativeType:="money", ColumnName:="OverrideFlatRate")> _
    Public Property OverrideFlatRate() As Decimal
        Get
            Return _OverrideFlatRate
        End Get
        Set(value As Decimal)
            ' Decimal equality ignores trailing zeros, so setting 5.00 when the field holds 5 is
            ' no change and ValueChanged is not called.
            If _OverrideFlatRate <> value Then
                ValueChanged("OverrideFlatRate", _OverrideFlatRate, value)
                _OverrideFlatRate = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0.0))", NativeType:="money", ColumnName:="OverrideRatePerUnit")> _
    Public Property OverrideRatePerUnit() As Decimal
        Get
            Return _OverrideRatePerUnit
        End Get
        Set(value As Decimal)
            If _OverrideRatePerUnit <> value Then
                ValueChanged("OverrideRatePerUnit", _OverrideRatePerUnit, value)
                _OverrideRatePerUnit = value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=30, DefaultValue:="", NativeType:="varchar", ColumnName:="OverrideRateType")> _
    Public Property OverrideRateType() As String
        Get
            Return _OverrideRateType
        End Get
        Set(value As String)
            If _OverrideRateType <> value Then
                ' The limit here is 30 characters, below the 50 allowed for RateType on
                ' cRDCDepartment, so a department rate type of 31 to 50 characters cannot be
                ' copied into this override without throwing.
                If value.Length > 30 Then Throw New FENRIZALib.MaxLengthExceededException(value, 30, GetTableName, Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("OverrideRateType", _OverrideRateType, value)
                _OverrideRateType = value.Trim()
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0.0))", NativeType:="money", ColumnName:="OverrideBaseFee")> _
    Public Property OverrideBaseFee() As Decimal
        Get
            Return _OverrideBaseFee
        End Get
        Set(value As Decimal)
            If _OverrideBaseFee <> value Then
                ValueChanged("OverrideBaseFee", _OverrideBaseFee, value)
                _OverrideBaseFee = value
            End If
        End Set
    End Property
#End Region

End Class 'cRDCClassification
