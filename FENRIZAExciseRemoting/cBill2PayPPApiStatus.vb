''' <summary>
''' One tblBill2PayPPApiStatus row. ExcludeAudit:=False, so unlike tblAudit this table is flagged
''' for auditing.
''' </summary>
<System.Serializable(), FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblBill2PayPPApiStatus", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Standard, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBill2PayPPApiStatus", CollectionClassName:="cBill2PayPPApiStatuss", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cBill2PayPPApiStatus
    Inherits ExciseBaseDataItem

#Region " Private Variables "

#Region " Database Fields "
    ''' <summary>
    ''' Defaults are 0 for numbers, empty for text, DateTime.MinValue for dates and 0D for the
    ''' amount.
    ''' </summary>
    Private _Bill2PayPPApiStatusID As Integer = 0
    Private _ApiIdentifier As String = String.Empty
    Private _AccountID As Integer = 0
    Private _ReturnId As Integer = 0
    Private _Status As String = String.Empty
    Private _AuthorizationNumber As String = String.Empty
    ''' <summary>
    ''' Maps to a money column, which holds four decimal places.
    ''' </summary>
    Private _AmountPaid As Decimal = 0D
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As DateTime = DateTime.MinValue
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = DateTime.MinValue
#End Region

#End Region

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new object 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        'Do NOT put any code in here.
    End Sub

    ''' <summary>
    ''' Create a new object and specify the database the object belongs to
    ''' This can be accessed from a builder factory or .New()
    ''' </summary>
    ''' <param name="pDB">cDatabase object</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Collection Access "
    ''' <summary>
    ''' Get a reference to the collection this object belongs to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentBill2PayPPApiStatuss() As cBill2PayPPApiStatuss
        Get
            Return ParentCollection
        End Get
    End Property
#End Region

#Region " Public Properties "

#Region " Primary & Unique ID "
    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses ID
    ''' </summary>
    ''' <value>Bill2PayPPApiStatusID</value>
    ''' <returns>Bill2PayPPApiStatusID</returns>
    ''' <remarks>Maps to Primary Key for table: tblBill2PayPPApiStatus, Column: Bill2PayPPApiStatusID</remarks>
    Public Overrides Property ID() As Integer
        Get
            Return _Bill2PayPPApiStatusID
        End Get
        Set(ByVal Value As Integer)
            ' Sets the key field directly without ValueChanged, unlike the Bill2PayPPApiStatusID
            ' setter.
            _Bill2PayPPApiStatusID = Value
        End Set
    End Property
#End Region

#Region " Database Fields "

#Region " Bill2PayPPApiStatusID "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses Bill2PayPPApiStatusID
    ''' </summary>
    ''' <value>Bill2PayPPApiStatusID</value>
    ''' <returns>Bill2PayPPApiStatusID</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: Bill2PayPPApiStatusID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="Bill2PayPPApiStatusID")> _
    Public Property Bill2PayPPApiStatusID() As Integer
        Get
            Return _Bill2PayPPApiStatusID
        End Get
        Set(ByVal Value As Integer)
            If Not _Bill2PayPPApiStatusID = Value Then
                ValueChanged("Bill2PayPPApiStatusID", _Bill2PayPPApiStatusID, Value)
                _Bill2PayPPApiStatusID = Value
            End If
        End Set
    End Property
#End Region

#Region " ApiIdentifier "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses ApiIdentifier
    ''' </summary>
    ''' <value>ApiIdentifier</value>
    ''' <returns>ApiIdentifier</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: ApiIdentifier</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="ApiIdentifier")> _
    Public Property ApiIdentifier() As String
        Get
            Return _ApiIdentifier
        End Get
        Set(ByVal Value As String)
            ' A Nothing value is ignored while the field is empty; otherwise Value.Length throws
            ' NullReferenceException.
            If _ApiIdentifier <> Value Then
                ' Length is checked before trimming. 99 characters plus 2 trailing spaces is 101
                ' and throws, even though 99 would be stored.
                If Value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("ApiIdentifier", _ApiIdentifier, Value)
                ' The stored value is trimmed, but ValueChanged saw the untrimmed one, and the
                ' next compare uses the untrimmed input.
                _ApiIdentifier = Value.Trim
            End If
        End Set
    End Property
#End Region

#Region " AccountID "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses AccountID
    ''' </summary>
    ''' <value>AccountID</value>
    ''' <returns>AccountID</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: AccountID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")> _
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal Value As Integer)
            If Not _AccountID = Value Then
                ValueChanged("AccountID", _AccountID, Value)
                _AccountID = Value
            End If
        End Set
    End Property
#End Region

#Region " ReturnId "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses ReturnId
    ''' </summary>
    ''' <value>ReturnId</value>
    ''' <returns>ReturnId</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: ReturnId</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnId")> _
    Public Property ReturnId() As Integer
        Get
            Return _ReturnId
        End Get
        Set(ByVal Value As Integer)
            If Not _ReturnId = Value Then
                ValueChanged("ReturnId", _ReturnId, Value)
                _ReturnId = Value
            End If
        End Set
    End Property
#End Region

#Region " Status "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses Status
    ''' </summary>
    ''' <value>Status</value>
    ''' <returns>Status</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: Status</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=25, DefaultValue:="", NativeType:="varchar", ColumnName:="Status")> _
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            If _Status <> Value Then
                ' Same rule with a limit of 25: "APPROVED" with 20 trailing spaces is 28
                ' characters and throws.
                If Value.Length > 25 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 25, GetTableName, Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Status", _Status, Value)
                _Status = Value.Trim
            End If
        End Set
    End Property
#End Region

#Region " AuthorizationNumber "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses AuthorizationNumber
    ''' </summary>
    ''' <value>AuthorizationNumber</value>
    ''' <returns>AuthorizationNumber</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: AuthorizationNumber</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="AuthorizationNumber")> _
    Public Property AuthorizationNumber() As String
        Get
            Return _AuthorizationNumber
        End Get
        Set(ByVal Value As String)
            If _AuthorizationNumber <> Value Then
                If Value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 100, GetTableName, Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("AuthorizationNumber", _AuthorizationNumber, Value)
                ' Trimmed like the other text columns, so leading and trailing spaces in an
                ' authorization number are not kept.
                _AuthorizationNumber = Value.Trim
            End If
        End Set
    End Property
#End Region

#Region " AmountPaid "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses AmountPaid
    ''' </summary>
    ''' <value>AmountPaid</value>
    ''' <returns>AmountPaid</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: AmountPaid</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="AmountPaid")> _
    Public Property AmountPaid() As Decimal
        Get
            Return _AmountPaid
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal equality ignores scale. 10.5D and 10.50D are equal, so only a different
            ' amount counts as a change.
            If Not _AmountPaid = Value Then
                ValueChanged("AmountPaid", _AmountPaid, Value)
                _AmountPaid = Value
            End If
        End Set
    End Property
#End Region

#Region " CreateByUserID "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses CreateByUserID
    ''' </summary>
    ''' <value>CreateByUserID</value>
    ''' <returns>CreateByUserID</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: CreateByUserID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If Not _CreateByUserID = Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property
#End Region

#Region " CreateDate "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses CreateDate
    ''' </summary>
    ''' <value>CreateDate</value>
    ''' <returns>CreateDate</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: CreateDate</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As DateTime)
            ' Only ticks are compared; a change of DateTime.Kind alone is not recorded.
            If Not _CreateDate = Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property
#End Region

#Region " ModifyByUserID "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses ModifyByUserID
    ''' </summary>
    ''' <value>ModifyByUserID</value>
    ''' <returns>ModifyByUserID</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: ModifyByUserID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If Not _ModifyByUserID = Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property
#End Region

#Region " ModifyDate "

    ''' <summary>
    ''' Get or Set the Bill2Pay PP API Statuses ModifyDate
    ''' </summary>
    ''' <value>ModifyDate</value>
    ''' <returns>ModifyDate</returns>
    ''' <remarks>Maps to table: tblBill2PayPPApiStatus, Column: ModifyDate</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            ' ModifyDate and ModifyByUserID are plain properties; nothing in this class sets them
            ' on save.
            If Not _ModifyDate = Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property
#End Region

#End Region

#Region " Related Collection Access "

#End Region

#End Region

End Class
