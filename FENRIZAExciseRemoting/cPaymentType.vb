' Models rows of tblPaymentType as cPaymentType items and holds them in the cPaymentTypes
' collection, which adds lookups over whatever items it currently contains. Each column setter
' follows the same order: skip unchanged values, enforce the declared length for bounded strings,
' report the change through ValueChanged, then store, trimming strings. The Active and
' ShowOnAdminPayment flags feed GetAdminPaymentDropdownItems, and GetByCode drives DescriptionFor,
' so changing how codes are stored or compared affects both lookups. The collection's methods
' build no SQL; they walk only the items already in the collection.
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Class cPaymentType.  This class is a public, remotable, serializable class that exactly models
''' the structure of the PaymentType table in your database.</summary>
<Serializable(),
FENRIZATableInfo("tblPaymentType",
    "Payment Types and Options for Payment Types",
    FENRIZATableInfo.eClassType.Lookup,
    FENRIZATableInfo.eCollectionOrItem.Item,
    ExcludeAudit:=False,
    ExcludeModify:=False,
    SingleClassName:="cPaymentType",
    CollectionClassName:="cPaymentTypes",
    HasGlobalPointer:=True,
    IsSettingsClass:=False)>
Public Class cPaymentType
    Inherits ExciseBaseDataItem

#Region " Constructors for cPaymentType Class"

    ''' <summary>
    ''' Passes no database or global object to the base class; fields keep their initializer values
    ''' until they are set or loaded.
    ''' </summary>
    Public Sub New() 
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the database object and the cGlobal instance on unchanged to the base constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal) 
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Parent Properties for cPaymentTypes Collection"


    <System.ComponentModel.Bindable(False),
    System.ComponentModel.ListBindable(False)>
        Public Overridable ReadOnly Property ParentPaymentTypes() As cPaymentTypes
        Get 
            ' Returns the base ParentCollection typed as cPaymentTypes; the two ComponentModel
            ' attributes mark it as not meant for data binding.
            Return Me.ParentCollection
        End Get
    End Property

#End Region

#Region " Base Override Properties for cPaymentType Class"

    Public Overrides Property ID() As Integer
        Get 
            Return _PaymentTypeID
        End Get
        Set (ByVal Value As Integer)
            ' Writes _PaymentTypeID with no equality check and no ValueChanged call, so an ID
            ' assignment is not reported as a change, unlike the PaymentTypeID setter that writes
            ' the same field.
            _PaymentTypeID = Value
        End Set
    End Property

#End Region

#Region " Public Properties for cPaymentType Class"
    Private _PaymentTypeID As Integer = 0
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Primary Key for Payment Type", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PaymentTypeID")>
    Public Property PaymentTypeID() As Integer
        Get 
            Return _PaymentTypeID
        End Get
        Set (ByVal Value As Integer)
            ' Both this setter and ID write _PaymentTypeID, so whichever is assigned last decides
            ' the value; only this path reports the change.
            If _PaymentTypeID = Value Then Return
            ValueChanged("PaymentTypeID", _PaymentTypeID, Value)
            _PaymentTypeID = Value
        End Set
    End Property

    Private _Code As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Code for Payment Type", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")>
    Public Property Code() As String
        Get 
            Return _Code
        End Get
        Set (ByVal Value As String)
            If _Code = Value Then Return
            ' The length is tested before trimming, so a 50-character code with one trailing space
            ' (51) throws even though the stored form would be 50 long.
            If value.Length > 50 Then
                Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.name)
            End If
            ValueChanged("Code", _Code, Value)
            ' Stored codes are trimmed here, and GetByCode trims the stored side again, so
            ' surrounding spaces on the item never affect a code lookup.
            _Code = Value.Trim
        End Set
    End Property

    Private _Description As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Description for Payment Type dropdowns, etc", MaxLength:=128, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get 
            Return _Description
        End Get
        Set (ByVal Value As String)
            If _Description = Value Then Return
            ' The 128 limit matches the attribute's MaxLength. A 130-character value throws
            ' MaxLengthExceededException with the table name and the setter's method name, which
            ' .NET reports as set_Description. The old description stays because the throw comes
            ' before ValueChanged and the assignment.
            If value.Length > 128 Then
                Throw New MaxLengthExceededException(Value, 128, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.name)
            End If
            ValueChanged("Description", _Description, Value)
            _Description = Value.Trim
        End Set
    End Property

    ''' <summary>
    ''' GetAdminPaymentDropdownItems lists a type only when this flag and Active are both true;
    ''' either one alone is not enough.
    ''' </summary>
    Private _ShowOnAdminPayment As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If true, will show as an admin payment dropdown", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ShowOnAdminPayment")>
    Public Property ShowOnAdminPayment() As Boolean
        Get 
            Return _ShowOnAdminPayment
        End Get
        Set (ByVal Value As Boolean)
            If _ShowOnAdminPayment = Value Then Return
            ValueChanged("ShowOnAdminPayment", _ShowOnAdminPayment, Value)
            _ShowOnAdminPayment = Value
        End Set
    End Property

    Private _ForcePending As Boolean = False
    ''' <summary>
    ''' Per its column description, this flag pushes payments of this type into the Pending column
    ''' even when today's date is chosen; the class only stores it.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If true, will force the payment made with this type into the Pending column, even if today's date is selected", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ForcePending")>
    Public Property ForcePending() As Boolean
        Get 
            Return _ForcePending
        End Get
        Set (ByVal Value As Boolean)
            If _ForcePending = Value Then Return
            ValueChanged("ForcePending", _ForcePending, Value)
            _ForcePending = Value
        End Set
    End Property

    Private _AllowSchedule As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates if this payment type can be scheduled in the future", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="AllowSchedule")>
    Public Property AllowSchedule() As Boolean
        Get 
            Return _AllowSchedule
        End Get
        Set (ByVal Value As Boolean)
            If _AllowSchedule = Value Then Return
            ValueChanged("AllowSchedule", _AllowSchedule, Value)
            _AllowSchedule = Value
        End Set
    End Property

    Private _InternalPaymentType As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates if this payment type is a 'real' payment or not, or a special type like an AMENDMENt", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="InternalPaymentType")>
    Public Property InternalPaymentType() As Boolean
        Get 
            Return _InternalPaymentType
        End Get
        Set (ByVal Value As Boolean)
            If _InternalPaymentType = Value Then Return
            ValueChanged("InternalPaymentType", _InternalPaymentType, Value)
            _InternalPaymentType = Value
        End Set
    End Property

    Private _ProgramControl As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Program Contro", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ProgramControl")>
    Public Property ProgramControl() As String
        Get 
            Return _ProgramControl
        End Get
        Set (ByVal Value As String)
            If _ProgramControl = Value Then Return
            ' Same 50-character limit as Code, tested on the untrimmed value before the change is
            ' reported.
            If value.Length > 50 Then
                Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.name)
            End If
            ValueChanged("ProgramControl", _ProgramControl, Value)
            _ProgramControl = Value.Trim
        End Set
    End Property

    Private _NSFEligible As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates if this payment type is eligible for being flagged for insufficient funds (IE, NSF)", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="NSFEligible")>
    Public Property NSFEligible() As Boolean
        Get 
            Return _NSFEligible
        End Get
        Set (ByVal Value As Boolean)
            If _NSFEligible = Value Then Return
            ValueChanged("NSFEligible", _NSFEligible, Value)
            _NSFEligible = Value
        End Set
    End Property

    ''' <summary>
    ''' Only GetAdminPaymentDropdownItems checks this flag; GetByCode and DescriptionFor ignore it,
    ''' so an inactive type is still found by its code.
    ''' </summary>
    Private _Active As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Determines if Payment type is currently allowed in the system", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")>
    Public Property Active() As Boolean
        Get 
            Return _Active
        End Get
        Set (ByVal Value As Boolean)
            If _Active = Value Then Return
            ValueChanged("Active", _Active, Value)
            _Active = Value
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
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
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
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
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

#Region " cPaymentTypes Collection Class "

''' <summary>
''' Class cPaymentTypes. This class is a collection class whose members
''' are of type .Classes.cPaymentType.
''' </summary>
<Serializable(),
FENRIZATableInfo("tblPaymentType",
    "Payment Types and Options for Payment Types",
    FENRIZATableInfo.eClassType.Lookup,
    FENRIZATableInfo.eCollectionOrItem.Collection,
    ExcludeAudit:=False,
    ExcludeModify:=False,
    SingleClassName:="cPaymentType",
    CollectionClassName:="cPaymentTypes",
    HasGlobalPointer:=True,
    IsSettingsClass:=False)>
Public Class cPaymentTypes
    Inherits ExciseBaseDataCollection(Of cPaymentType)

#Region " Constructors for cPaymentTypes Class"

    ''' <summary>
    ''' Creates an empty collection without a database or global object.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the database object and the cGlobal instance to the base collection constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Custom Code "
    ''' <summary>
    ''' Builds a new DataTable with string columns Code and Description and one row per item that is
    ''' both ShowOnAdminPayment and Active, in the collection's enumeration order. An empty
    ''' collection, or one where no item qualifies, yields a table with both columns and no rows,
    ''' never Nothing.
    ''' </summary>
    Public Function GetAdminPaymentDropdownItems() As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        For Each pt As cPaymentType In Me
            If pt.ShowOnAdminPayment AndAlso pt.Active Then
                Dim dr As DataRow = dt.NewRow
                ' Cells are filled by position, so index 0 must stay Code and index 1 Description
                ' if the Columns.Add calls above are ever reordered.
                dr.Item(0) = pt.Code
                dr.Item(1) = pt.Description
                dt.Rows.Add(dr)
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' A linear search that returns the first item whose trimmed code equals psCode, ignoring case,
    ''' or Nothing when no item matches. Only the stored side is trimmed, so "chk" finds a stored
    ''' "CHK", but "CHK " does not.
    ''' </summary>
    Public Function GetByCode(ByVal psCode As String) As cPaymentType
        For Each pt As cPaymentType In Me
            ' psCode must not be Nothing, since calling ToLower on it throws
            ' NullReferenceException; ToLower uses the current culture, so case folding follows
            ' that culture's rules.
            If pt.Code.Trim.ToLower = psCode.ToLower Then
                Return pt
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Shares GetByCode's matching rules and its precondition that the code is not Nothing.
    ''' </summary>
    Public Function DescriptionFor(ByVal psPaymentTypecode As String) As String
        Dim pt As cPaymentType = GetByCode(psPaymentTypecode)
        If Not pt Is Nothing Then
            Return pt.Description
        End If
        ' When no type matches, the code itself comes back, so an unknown "XYZ" returns "XYZ"
        ' rather than Nothing or an empty string. Callers therefore cannot tell a missing type
        ' from one whose description equals its code.
        Return psPaymentTypecode
    End Function
#End Region

End Class

#End Region
