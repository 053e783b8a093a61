' Maps tblPeriodRatePhysicalBusinessLocator, whose TaxRatePercentage the cPeriodRate lookups read
' by joining rental properties on PhysicalBusinessLocatorCode. The collection class loads rows by
' primary key through a parameterized query built from the base class's field list and table name.
' It also finds an item through the base class's field-value lookup. The item class holds one
' row's columns and reports each real change to ValueChanged before storing it.
Imports System.ComponentModel
Imports FENRIZA
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<[Serializable], FENRIZATableInfo("tblPeriodRatePhysicalBusinessLocator", "", FENRIZATableInfo.eClassType.Generated, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPeriodRatePhysicalBusinessLocator", CollectionClassName:="cPeriodRatePhysicalBusinessLocators", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPeriodRatePhysicalBusinessLocators
    Inherits ExciseBaseDataCollection(Of cPeriodRatePhysicalBusinessLocator)

    ''' <summary>
    ''' Used to create a collection side of tblPeriodRatePhysicalBusinessLocator
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Load a collection based on the PK_tblPeriodRatePhysicalBusinessLocator index on the PeriodRatePhysicalBusinessLocatorId column (PRIMARY KEY)
    ''' </summary>
    ''' <param name="pPeriodRatePhysicalBusinessLocatorId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <IndexInfoItem("PK_tblPeriodRatePhysicalBusinessLocator", "", True, True, True, "tblPeriodRatePhysicalBusinessLocator", "PeriodRatePhysicalBusinessLocatorId")>
    <Description("Load a collection based on the PK_tblPeriodRatePhysicalBusinessLocator index on the PeriodRatePhysicalBusinessLocatorId column (PRIMARY KEY)"), Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByPeriodRatePhysicalBusinessLocatorId(ByVal pPeriodRatePhysicalBusinessLocatorId As Integer) As Integer
        Dim lRetval As Integer = 0
        ' Only the key value travels as a parameter; the column list and table name are
        ' concatenated from base-class calls. WITH (NOLOCK) reads without waiting on locks, so
        ' uncommitted rows can appear.
        Dim lSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK)" & _
                             " WHERE PeriodRatePhysicalBusinessLocatorId = @PeriodRatePhysicalBusinessLocatorId"
        Dim lCmd As Common.DbCommand = _DB.GetCommand(lSQL)
        Try
            lCmd.Parameters.Add(_DB.Param("@PeriodRatePhysicalBusinessLocatorId", pPeriodRatePhysicalBusinessLocatorId))
            ' Returns whatever Load reports for the command. Because the filter is the primary
            ' key, at most one row can match.
            lRetval = Me.Load(lCmd)
        Finally
            ' The Finally block disposes the command even when Load throws.
            lCmd.Dispose()
        End Try
        Return lRetval
    End Function

    ''' <summary>
    ''' Get an object in this collection based on the PK_tblPeriodRatePhysicalBusinessLocator index on the PeriodRatePhysicalBusinessLocatorId column (PRIMARY KEY)
    ''' </summary>
    ''' <param name="pPeriodRatePhysicalBusinessLocatorId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Description("Get an object in this collection based on the PK_tblPeriodRatePhysicalBusinessLocator index on the PeriodRatePhysicalBusinessLocatorId column (PRIMARY KEY)"), Category("IndexBasedGetBy")>
    Public Overridable Function GetByPeriodRatePhysicalBusinessLocatorId(ByVal pPeriodRatePhysicalBusinessLocatorId As Integer) As cPeriodRatePhysicalBusinessLocator
        ' Matches on the column name given as text, so renaming the column means updating this
        ' string as well.
        Return GetItemByFieldValue("PeriodRatePhysicalBusinessLocatorId", pPeriodRatePhysicalBusinessLocatorId)
    End Function


End Class

<[Serializable], FENRIZATableInfo("tblPeriodRatePhysicalBusinessLocator", "", FENRIZATableInfo.eClassType.Generated, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPeriodRatePhysicalBusinessLocator", CollectionClassName:="cPeriodRatePhysicalBusinessLocators", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPeriodRatePhysicalBusinessLocator
    Inherits ExciseBaseDataItem

    Private _PeriodRatePhysicalBusinessLocatorId As Integer = 0
    Private _Active As Boolean = False
    Private _PhysicalBusinessLocatorCode As String = String.Empty
    ''' <summary>
    ''' Nothing assigned to a value-type field gives that type's default, so _TaxRatePercentage
    ''' starts at 0.0, _CreateDate at Date.MinValue and _ModifyByUserID at 0.
    ''' </summary>
    Private _TaxRatePercentage As Double = Nothing
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Nothing
    Private _ModifyByUserID As Integer = Nothing
    Private _ModifyDate As Date = Nothing

    ''' <summary>
    ''' Used to create a standalone instance of tblPeriodRatePhysicalBusinessLocator
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Used to create a collection side instance of tblPeriodRatePhysicalBusinessLocator, or use as a standalone object
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub


    ''' <summary>
    ''' Will return nothing if not attached to a collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentPeriodRatePhysicalBusinessLocators() As cPeriodRatePhysicalBusinessLocators
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Shares the key field with PeriodRatePhysicalBusinessLocatorId, but this setter skips
    ''' ValueChanged, so a change made through ID goes unreported.
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            Return _PeriodRatePhysicalBusinessLocatorId
        End Get
        Set(value As Integer)
            _PeriodRatePhysicalBusinessLocatorId = value
        End Set
    End Property

    <DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PeriodRatePhysicalBusinessLocatorId")>
    Public Property PeriodRatePhysicalBusinessLocatorId() As Integer
        Get
            Return _PeriodRatePhysicalBusinessLocatorId
        End Get
        Set(ByVal value As Integer)
            ' Equal values are ignored; otherwise ValueChanged receives the column name, old value
            ' and new value before the field changes.
            If _PeriodRatePhysicalBusinessLocatorId <> value Then
                ValueChanged("PeriodRatePhysicalBusinessLocatorId", _PeriodRatePhysicalBusinessLocatorId, value)
                _PeriodRatePhysicalBusinessLocatorId = value
            End If
        End Set
    End Property

    <DBColumn(True, System.Data.DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")>
    Public Property Active() As Boolean
        Get
            Return _Active
        End Get
        Set(ByVal value As Boolean)
            ' The cPeriodRate district lookups join only rows with Active = 1.
            If _Active <> value Then
                ValueChanged("Active", _Active, value)
                _Active = value
            End If
        End Set
    End Property

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="PhysicalBusinessLocatorCode")>
    Public Property PhysicalBusinessLocatorCode() As String
        Get
            Return _PhysicalBusinessLocatorCode
        End Get
        Set(ByVal value As String)
            ' The comparison is against the trimmed stored value, while the length check and
            ' ValueChanged see the untrimmed input. A 256-character value fails even when it is
            ' mostly trailing spaces, and a padded copy of the stored code counts as a change.
            If _PhysicalBusinessLocatorCode <> value Then
                If value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(value, 255, Me.GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("PhysicalBusinessLocatorCode", _PhysicalBusinessLocatorCode, value)
                ' The stored code is trimmed; cPeriodRate's queries join on this column to
                ' tblRentalProperty.PhysicalBusinessLocatorCode.
                _PhysicalBusinessLocatorCode = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, System.Data.DbType.Double, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="float", ColumnName:="TaxRatePercentage")>
    Public Property TaxRatePercentage() As Double
        Get
            Return _TaxRatePercentage
        End Get
        Set(ByVal value As Double)
            ' This is the rate the cPeriodRate lookups can return in place of the period rate; 0.0
            ' here never overrides there.
            If _TaxRatePercentage <> value Then
                ValueChanged("TaxRatePercentage", _TaxRatePercentage, value)
                _TaxRatePercentage = value
            End If
        End Set
    End Property

    <DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")>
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

    <DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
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

    <DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")>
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

    <DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            ' Like CreateDate, this holds Date.MinValue until loaded or set.
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

End Class
