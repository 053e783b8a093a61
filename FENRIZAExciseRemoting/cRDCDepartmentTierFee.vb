' Maps one row of tblRDCDepartmentTierFee to a serializable data item whose properties carry
' DBColumn attributes giving each column's database type, width and key role. Every column setter
' compares the new value with the stored one and, only when they differ, reports the old and new
' values through ValueChanged before storing the new one, so assigning an unchanged value records
' nothing. The string setters reject text longer than the column width by throwing
' MaxLengthExceededException, and they store the text trimmed. ID and RDCDepartmentTierFeeid read
' and write one private field, which is the primary key.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable(), FENRIZATableInfo("tblRDCDepartmentTierFee", "", FENRIZATableInfo.eClassType.SingleClass, FENRIZATableInfo.eCollectionOrItem.Item, SingleClassName:="cRDCDepartmentTierFee", CollectionClassName:="cRDCDepartmentTierFees")> _
Public Class cRDCDepartmentTierFee
    Inherits ExciseBaseDataItem

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' pDB and pGlobal are passed to the base class, which holds the database and global objects
    ''' for this item; the parameterless constructor above attaches neither.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Gets the parent collection of this single class instance
    ''' </summary>
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentRDCDepartmentTierFees() As cRDCDepartmentTierFees
        Get
            ' The base class's ParentCollection is returned as this item's typed collection of
            ' tier fees.
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Backing field shared by ID and RDCDepartmentTierFeeid; it stays 0 until a key is loaded or
    ''' assigned.
    ''' </summary>
    Private _RDCDepartmentTierFeeid As Integer = 0
    ''' <summary>
    ''' The setter writes the shared field directly and skips ValueChanged, so a key set through ID
    ''' is not reported as a change, while one set through RDCDepartmentTierFeeid is.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._RDCDepartmentTierFeeid
        End Get
        Set(ByVal value As Integer)
            Me._RDCDepartmentTierFeeid = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="RDCDepartmentTierFeeid")> _
    Public Property RDCDepartmentTierFeeid() As Integer
        Get
            Return Me._RDCDepartmentTierFeeid
        End Get
        Set(ByVal value As Integer)
            ' Only a real change is reported, and ValueChanged receives the old value before the
            ' field is overwritten.
            If (Not Me._RDCDepartmentTierFeeid = value) Then
                ValueChanged("RDCDepartmentTierFeeid", Me._RDCDepartmentTierFeeid, value)
                Me._RDCDepartmentTierFeeid = value
            End If

        End Set
    End Property


    Private _Code As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")> _
    Public Property Code() As String
        Get
            Return Me._Code
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing as equal to an empty string, so assigning Nothing
            ' while the field is still empty counts as no change and nothing further runs.
            If (Not Me._Code = value) Then
                ' The width is checked before trimming, so an 11-character value made of ten
                ' letters and a trailing space throws even though its trimmed form would fit in
                ' 10.
                If (value.Length > 10) Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                ' ValueChanged gets the trimmed value, the same value the field keeps, so
                ' assigning "A " over a stored "A" does not count as a change.
                If (Not Me._Code = value.Trim()) Then
                    Me.ValueChanged("Code", Me._Code, value.Trim())
                    Me._Code = value.Trim()
                End If
            End If
        End Set
    End Property

    Private _Description As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> _
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal value As String)
            If (Not Me._Description = value) Then
                ' As with Code, the 250-character limit applies to the untrimmed input, so
                ' trailing spaces count toward it.
                If (value.Length > 250) Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("Description", Me._Description, value)
                ' The stored text is trimmed, so reading the property back can differ from what
                ' was assigned: " Tier 1 " reads back as "Tier 1".
                Me._Description = value.Trim()
            End If
        End Set
    End Property

    Private _Active As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")> _
    Public Property Active() As Boolean
        Get
            Return Me._Active
        End Get
        Set(ByVal value As Boolean)
            If (Not Me._Active = value) Then
                Me.ValueChanged("Active", Me._Active, value)
                Me._Active = value
            End If
        End Set
    End Property

    Private _NumberOfUnits As Integer = 0
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="NumberOfUnits")> _
    Public Property NumberOfUnits() As Integer
        Get
            Return Me._NumberOfUnits
        End Get
        Set(ByVal value As Integer)
            ' Units are stored as given; the setter imposes no range, so zero and negative counts
            ' are accepted.
            If (Not Me._NumberOfUnits = value) Then
                Me.ValueChanged("NumberOfUnits", Me._NumberOfUnits, value)
                Me._NumberOfUnits = value
            End If
        End Set
    End Property

    Private _FeeAmount As Decimal = 0
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="FeeAmount")> _
    Public Property FeeAmount() As Decimal
        Get
            Return Me._FeeAmount
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality ignores scale, so assigning 5.00 over a stored 5 is not reported as
            ' a change.
            If (Not Me._FeeAmount = value) Then
                Me.ValueChanged("FeeAmount", Me._FeeAmount, value)
                Me._FeeAmount = value
            End If
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return Me._CreateByUserID
        End Get
        Set(ByVal value As Integer)
            If (Not Me._CreateByUserID = value) Then
                Me.ValueChanged("CreateByUserID", Me._CreateByUserID, value)
                Me._CreateByUserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at Date.MinValue until a date is loaded or assigned.
    ''' </summary>
    Private _CreateDate As Date = Date.MinValue
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return Me._CreateDate
        End Get
        Set(ByVal value As Date)
            ' Date equality compares the full tick value, so two times that differ only by
            ' milliseconds count as a change.
            If (Not Me._CreateDate = value) Then
                Me.ValueChanged("CreateDate", Me._CreateDate, value)
                Me._CreateDate = value
            End If
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return Me._ModifyByUserID
        End Get
        Set(ByVal value As Integer)
            If (Not Me._ModifyByUserID = value) Then
                Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, value)
                Me._ModifyByUserID = value
            End If
        End Set
    End Property

    Private _ModifyDate As Date = Date.MinValue
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return Me._ModifyDate
        End Get
        Set(ByVal value As Date)
            ' Same rule as CreateDate: any tick difference is reported through ValueChanged before
            ' the field is replaced.
            If (Not Me._ModifyDate = value) Then
                Me.ValueChanged("ModifyDate", Me._ModifyDate, value)
                Me._ModifyDate = value
            End If
        End Set
    End Property

End Class
