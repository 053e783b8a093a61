' Holds one row of tblBtExemption in memory as a data item that cBtExemptions loads and looks up
' by BtExemptionId, including a decimal DiscountPercent. Each column has a private field with an
' in-memory default and a property whose DBColumn attribute records that column's type, length and
' name. Each setter ignores a value equal to the stored one. Otherwise it calls the base
' ValueChanged with the old and new value before storing. Code and Descrption also throw
' MaxLengthExceededException above their limits and trim what they keep. ID writes the same field
' as BtExemptionId but reports nothing.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>Represents a record in the <strong>tblBtExemption</strong> table.</para>
''' </summary>
''' <seealso cref="cBtExemptions"/>
''' <seealso cref="ExciseBaseDataItem"/>
''' <seealso cref="ExciseBaseDataCollection"/>
<Serializable>
<FENRIZATableInfo("tblBtExemption", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBtExemption", CollectionClassName:="cBtExemptions", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cBtExemption
    Inherits ExciseBaseDataItem

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBtExemption"/> class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBtExemption"/> class.</para>
    ''' </summary>
    ''' <param name="pDB">The database object this instance will use.</param>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Members "
    ''' <summary>
    ''' This is the backing field for both ID and BtExemptionId, so they always read the same
    ''' number; it stays 0 until set.
    ''' </summary>
    Private _BtExemptionId As Integer = 0
    Private _Active As Boolean = False
    Private _Code As String = String.Empty
    ''' <summary>
    ''' The field, the property, the ValueChanged name and the ColumnName all use the spelling
    ''' Descrption, so renaming one needs the others kept in step.
    ''' </summary>
    Private _Descrption As String = String.Empty
    ''' <summary>
    ''' The setter stores any Decimal: there is no range check, so negative values or values above
    ''' 100 are accepted here.
    ''' </summary>
    Private _DiscountPercent As Decimal = 0
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Starts at Date.MinValue, which is what CDate(Nothing) gives, until a value is assigned.
    ''' </summary>
    Private _CreateDate As Date = CDate(Nothing)
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = CDate(Nothing)
#End Region

#Region " Properties "

    ''' <summary>
    '''   <para>Returns the parent collection object of type <see cref="cBtExemptions"/>.</para>
    ''' </summary>
    ''' <remarks>Parent object can be used to pass relational information. And for TemplateClass information.</remarks>
    <Bindable(False)>
    <ListBindable(False)>
    Public Overridable ReadOnly Property ParentBtExemptions() As cBtExemptions
        Get
            ' Returns the base ParentCollection typed as cBtExemptions; Nothing passes through,
            ' and any other collection type would throw InvalidCastException on the conversion.
            Return ParentCollection
        End Get
    End Property

    ''' <summary>
    '''   <para>Gets or Sets the value of the Unique ID of this object.</para>
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _BtExemptionId
        End Get
        Set(ByVal value As Integer)
            ' Bypasses ValueChanged, so setting ID is not recorded as a change to the
            ' BtExemptionId column.
            _BtExemptionId = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="BtExemptionId")>
    Public Property BtExemptionId() As Integer
        Get
            Return _BtExemptionId
        End Get
        Set(ByVal value As Integer)
            If _BtExemptionId <> value Then
                ' The old value is read here before the assignment below; reversing the order
                ' would report the new value twice.
                ValueChanged("BtExemptionId", _BtExemptionId, value)
                _BtExemptionId = value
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

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")>
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            ' VB compares Nothing as an empty string, so assigning Nothing is ignored while Code
            ' is empty. Otherwise it reaches value.Length and throws NullReferenceException.
            If _Code <> value Then
                ' The limit of 20 matches the varchar column's MaxLength and is checked on the
                ' untrimmed text. An 18-character code with three surrounding spaces (21
                ' characters) throws although 18 would fit.
                If value.Length > 20 Then
                    Throw New MaxLengthExceededException(value, 20, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Code", _Code, value)
                    ' Trimming after ValueChanged means " X1" replacing "X1" is reported as a
                    ' change, yet the stored value stays "X1".
                    _Code = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Descrption")>
    Public Property Descrption() As String
        Get
            Return _Descrption
        End Get
        Set(ByVal value As String)
            If _Descrption <> value Then
                ' This uses the same untrimmed-length rule as Code with a 250 limit, matching the
                ' attribute's MaxLength.
                If value.Length > 250 Then
                    Throw New MaxLengthExceededException(value, 250, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Else
                    ValueChanged("Descrption", _Descrption, value)
                    _Descrption = value.Trim()
                End If
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="", MaxLength:=9, DefaultValue:="", NativeType:="decimal", ColumnName:="DiscountPercent")>
    Public Property DiscountPercent() As Decimal
        Get
            Return _DiscountPercent
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality compares by value, so assigning 5.00 when 5 is stored is treated as
            ' no change and the existing value is kept.
            If _DiscountPercent <> value Then
                ValueChanged("DiscountPercent", _DiscountPercent, value)
                _DiscountPercent = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")>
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

    ''' <summary>
    ''' The attribute names getdate() as the column default, but in memory this field still starts
    ''' at Date.MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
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

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")>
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

    ''' <summary>
    ''' Unlike CreateDate, this column's attribute gives no default value; in memory both start at
    ''' Date.MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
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
