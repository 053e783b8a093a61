' Models one row of tblPaymentFrequency as an item of the excise data layer, with one property per
' column. A DBColumn attribute on each property records the column name, database type, length and
' default. Each column setter follows the same order: return if the value is unchanged, check the
' length where a string is bounded, pass the column name with the old and new values to
' ValueChanged, then store the value, trimming strings. ID reads and writes the same field as
' PaymentFrequencyID, so the two always agree.
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Class cPaymentFrequency.  This class is a public, remotable, serializable class that exactly models
''' the structure of the PaymentFrequency table in your database.</summary>
<Serializable(),
FENRIZATableInfo("tblPaymentFrequency",
    "Payment Frequencies",
    FENRIZATableInfo.eClassType.Standard,
    FENRIZATableInfo.eCollectionOrItem.Item,
    ExcludeAudit:=False,
    ExcludeModify:=False,
    SingleClassName:="cPaymentFrequency",
    CollectionClassName:="cPaymentFrequencies",
    HasGlobalPointer:=True,
    IsSettingsClass:=False)>
Public Class cPaymentFrequency
    Inherits ExciseBaseDataItem

#Region " Constructors for cPaymentFrequency Class"

    ''' <summary>
    ''' Passes no database or global object to the base class; every field keeps its initializer
    ''' value until it is set or loaded.
    ''' </summary>
    Public Sub New() 
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Hands the database object and the cGlobal instance straight to the base constructor; both
    ''' are taken ByRef, but neither parameter is reassigned here.
    ''' </summary>
    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal) 
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Parent Properties for cPaymentFrequencies Collection"

    <System.ComponentModel.Bindable(False),
    System.ComponentModel.ListBindable(False)>
        Public Overridable ReadOnly Property ParentPaymentFrequencies() As cPaymentFrequencies
        Get 
            ' Returns the base class's ParentCollection typed as cPaymentFrequencies; the
            ' Bindable(False) and ListBindable(False) attributes mark this back-reference as not
            ' meant for data binding.
            Return Me.ParentCollection
        End Get
    End Property

#End Region

#Region " Base Override Properties for cPaymentFrequency Class"

    Public Overrides Property ID() As Integer
        Get 
            Return _PaymentFrequencyID
        End Get
        Set (ByVal Value As Integer)
            ' Writes the field directly, without the equality check or the ValueChanged call that
            ' the PaymentFrequencyID setter makes, so a change made through ID is not reported as
            ' a column change.
            _PaymentFrequencyID = Value
        End Set
    End Property

#End Region

#Region " Public Properties for cPaymentFrequency Class"
    Private _PaymentFrequencyID As Integer = 0
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key ID for Payment Frequencies", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PaymentFrequencyID")>
    Public Property PaymentFrequencyID() As Integer
        Get 
            Return _PaymentFrequencyID
        End Get
        Set (ByVal Value As Integer)
            ' Reassigning the current value, such as 3 over 3, returns here, so ValueChanged only
            ' hears about real changes.
            If _PaymentFrequencyID = Value Then Return
            ValueChanged("PaymentFrequencyID", _PaymentFrequencyID, Value)
            _PaymentFrequencyID = Value
        End Set
    End Property

    Private _Code As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Code for Payment Frequency", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")>
    Public Property Code() As String
        Get 
            Return _Code
        End Get
        Set (ByVal Value As String)
            ' VB's = on strings treats Nothing as equal to an empty string, so assigning Nothing
            ' while _Code is still String.Empty returns here without error.
            If _Code = Value Then Return
            ' The limit of 50 matches the attribute's MaxLength and is tested on the untrimmed
            ' value. For example, 48 characters plus three trailing spaces makes 51 and throws,
            ' although the trimmed text would fit. The throw comes before ValueChanged and the
            ' assignment, so the old code stays in place.
            If value.Length > 50 Then
                Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.name)
            End If
            ValueChanged("Code", _Code, Value)
            ' ValueChanged was given the untrimmed Value while the field stores the trimmed one.
            ' So assigning "M " over a stored "M" passes the equality check, is reported as a
            ' change, and stores "M" again.
            _Code = Value.Trim
        End Set
    End Property

    Private _Description As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Description for Payment Frequency", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get 
            Return _Description
        End Get
        Set (ByVal Value As String)
            ' There is no length check because the column's MaxLength is -1; as with Code, the
            ' value is trimmed only after the change has been reported.
            If _Description = Value Then Return
            ValueChanged("Description", _Description, Value)
            _Description = Value.Trim
        End Set
    End Property

    ''' <summary>
    ''' Month mask as the column description states: bit 0 is January up to bit 11 for December, so
    ''' January, April, July and October give 1 + 8 + 64 + 512 = 585. The setter checks no range, so
    ''' bits above 11 or a negative number are stored as given.
    ''' </summary>
    Private _Months As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Bit flag representing different months used for the return bit 0 = Jan bit 11 = December.  Default is 0 (No months)", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="Months")>
    Public Property Months() As Integer
        Get 
            Return _Months
        End Get
        Set (ByVal Value As Integer)
            If _Months = Value Then Return
            ValueChanged("Months", _Months, Value)
            _Months = Value
        End Set
    End Property

    ''' <summary>
    ''' Per its column description, true means the frequency follows no fixed pattern; nothing in
    ''' this class ties this flag to the Months mask.
    ''' </summary>
    Private _FreeForm As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates this is open ended (ie show month picker on account), and follows no particular pattern.", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="FreeForm")>
    Public Property FreeForm() As Boolean
        Get 
            Return _FreeForm
        End Get
        Set (ByVal Value As Boolean)
            If _FreeForm = Value Then Return
            ValueChanged("FreeForm", _FreeForm, Value)
            _FreeForm = Value
        End Set
    End Property

    ''' <summary>
    ''' A new object starts at 0 here, not at the 99999 default that the attribute records for the
    ''' database column.
    ''' </summary>
    Private _DisplayOrder As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")>
    Public Property DisplayOrder() As Integer
        Get 
            Return _DisplayOrder
        End Get
        Set (ByVal Value As Integer)
            If _DisplayOrder = Value Then Return
            ValueChanged("DisplayOrder", _DisplayOrder, Value)
            _DisplayOrder = Value
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get 
            Return _CreateByUserID
        End Get
        Set (ByVal Value As Integer)
            If _CreateByUserID = Value Then Return
            ValueChanged("CreateByUserID", _CreateByUserID, Value)
            _CreateByUserID = Value
        End Set
    End Property

    ''' <summary>
    ''' DateTime.MinValue is what a new object holds until a date is assigned or loaded; the
    ''' attribute records getdate() as the column default.
    ''' </summary>
    Private _CreateDate As DateTime = DateTime.MinValue
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get 
            Return _CreateDate
        End Get
        Set (ByVal Value As DateTime)
            If _CreateDate = Value Then Return
            ValueChanged("CreateDate", _CreateDate, Value)
            _CreateDate = Value
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get 
            Return _ModifyByUserID
        End Get
        Set (ByVal Value As Integer)
            If _ModifyByUserID = Value Then Return
            ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
            _ModifyByUserID = Value
        End Set
    End Property

    Private _ModifyDate As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Unlike CreateDate, this column's attribute records no default, so only an assignment or a
    ''' load moves it off DateTime.MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As DateTime
        Get 
            Return _ModifyDate
        End Get
        Set (ByVal Value As DateTime)
            If _ModifyDate = Value Then Return
            ValueChanged("ModifyDate", _ModifyDate, Value)
            _ModifyDate = Value
        End Set
    End Property


#End Region

End Class
