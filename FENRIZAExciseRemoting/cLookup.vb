' Defines the row class for the generic lookup table, along with nested classes that hold fixed
' string codes for statuses, types, frequencies and sources used elsewhere in the excise program.
' The attributes on the class and on each property map it to tblLookup and its columns. The base
' class ExciseBaseDataItem supplies the parent collection, the table name and the ValueChanged
' change tracking. Each column property keeps a private backing field. Setters that receive a
' different value report it through ValueChanged before storing it, and the string setters trim
' what they store.
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' The table attribute pairs this item class with the cLookups collection class. It leaves both
''' ExcludeAudit and ExcludeModify False, and HasGlobalPointer matches the constructor that takes a
''' cGlobal.
''' </summary>
<Serializable, FENRIZATableInfo("tblLookup", "Generic Code Lookup Table", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cLookup", CollectionClassName:="cLookups", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cLookup
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' These are Const strings, and .NET copies a Const value into every assembly that references
    ''' it. Changing a value therefore takes effect in other assemblies only after they are
    ''' recompiled.
    ''' </summary>
    Public Class BatchLogStatus
        Public Const batchlogstatus_NEED As String = "NEED"
        Public Const batchlogstatus_SUCCESS As String = "SUCCESS"
        Public Const batchlogstatus_WARNINGS As String = "WARNINGS"
        Public Const batchlogstatus_INPROGRESS As String = "INPROGRESS"
        Public Const batchlogstatus_FAILED As String = "FAILED"
    End Class

    ''' <summary>
    ''' Correspondence status codes are spelled out in full upper case. FAILED here is the same text
    ''' as the FAILED codes in BatchLogStatus and PendingPaymentStatus, so the string alone does not
    ''' tell which class it came from.
    ''' </summary>
    Public Class CorresponenceStatus
        Public Const correspondencestatus_PENDING As String = "PENDING"
        Public Const correspondencestatus_NOADDRESS As String = "NOADDRESS"
        Public Const correspondencestatus_FAILED As String = "FAILED"
        Public Const correspondencestatus_SENT As String = "SENT"
        Public Const correspondencestatus_HOLD As String = "HOLD"
        Public Const correspondencestatus_PRINTED As String = "PRINTED"
        Public Const correspondencestatus_FINALIZED As String = "FINALIZED"
    End Class

    Public Class AccountTypes
        Public Const accounttype_INDIVIDUAL As String = "I"
        Public Const accounttype_MANAGEMENT As String = "M"
    End Class

    ''' <summary>
    ''' OK, NSF, TF and VOID appear with the same text in PaymentAllocationStatus.
    ''' </summary>
    Public Class PaymentStatus
        Public Const paystatus_OK As String = "OK"
        Public Const paystatus_NSF As String = "NSF"
        Public Const paystatus_TF As String = "TF"
        Public Const paystatus_VOID As String = "VOID"
    End Class


    ''' <summary>
    ''' Most payment type codes are single upper-case words. The two Amend ... Down entries are
    ''' mixed-case phrases that end in a colon, so any comparison against them must use that exact
    ''' text, including the spaces and the colon.
    ''' </summary>
    Public Class PaymentType
        Public Const paytype_CASH As String = "CASH"
        Public Const paytype_VOUCHER As String = "VOUCHER"
        Public Const paytype_CHECK As String = "CHECK"
        Public Const paytype_ZEROBALANCE As String = "ZEROBALANCE"
        Public Const paytype_ECHECK As String = "ECHECK"
        Public Const paytype_CREDIT As String = "CREDIT"
        Public Const paytype_ACH As String = "ACH"
        Public Const paytype_PRIORCREDIT As String = "PRIORCREDIT"
        Public Const paytype_WAIVE As String = "WAIVE"
        Public Const paytype_AMEND_PENALTY_DOWN As String = "Amend Penalty Down:"
        Public Const paytype_AMEND_GROSSTAX_DOWN As String = "Amend GrossTax Down:"
        Public Const paytype_AMENDED As String = "AMENDED"
        Public Const paytype_REIMBURSAL As String = "REIMBURSAL"
    End Class


    ''' <summary>
    ''' Frequency codes are single letters and must stay distinct within the class. SEASONAL holds
    ''' S, and SEMIANNUAL uses Y.
    ''' </summary>
    Public Class PaymentFrequencies
        Public Const payfreq_MONTHLY As String = "M"
        Public Const payfreq_QUARTERLY As String = "Q"
        Public Const payfreq_ANNUAL As String = "A"
        Public Const payfreq_SEASONAL As String = "S"
        Public Const payfreq_SEMIANNUAL As String = "Y"
    End Class

    Public Class PaymentEstatus
        Public Const payestatus_PENDING As String = "PENDING"
        Public Const payestatus_SUBMITTED As String = "SUBMITTED"
        Public Const payestatus_RETURNED As String = "RETURNED"
        Public Const payestatus_SETTLED As String = "SETTLED"
    End Class

    Public Class PaymentSources
        Public Const paymentsource_MAIL As String = "M"
        Public Const paymentsource_ELECTRONIC As String = "E"
    End Class

    ''' <summary>
    ''' OK, NSF, TF and VOID repeat the PaymentStatus text, and AMENDED repeats the PaymentType
    ''' AMENDED text. The last four codes exist only in this class.
    ''' </summary>
    Public Class PaymentAllocationStatus
        Public Const payallocationstatus_AMENDED As String = "AMENDED"
        Public Const payallocationstatus_OK As String = "OK"
        Public Const payallocationstatus_NSF As String = "NSF"
        Public Const payallocationstatus_TF As String = "TF"
        Public Const payallocationstatus_VOID As String = "VOID"
        Public Const payallocationstatus_REVERSAL As String = "REVERSAL"
        Public Const payallocationstatus_CREDITADJUST As String = "CREDITADJUST"
        Public Const payallocationstatus_TRANSFERFROM As String = "TRANSFERFROM"
        Public Const payallocationstatus_TRANSFERTO As String = "TRANSFERTO"
    End Class

    ''' <summary>
    ''' M and E here are the same letters that PaymentSources uses for mail and electronic; U has no
    ''' counterpart there.
    ''' </summary>
    Public Class ReturnSources
        Public Const rsource_MAIL As String = "M"
        Public Const rsource_ELECTRONIC As String = "E"
        Public Const rsource_UNSUBMITTED As String = "U"
    End Class

    Public Class ReturnStatus
        Public Const rstatus_ACTIVEUNPAID As String = "A"
        Public Const rstatus_ACTIVEPARTIALPAID As String = "B"
        Public Const rstatus_PAIDINFULL As String = "P"
        Public Const rstatus_INACTIVE As String = "I"
    End Class

    ''' <summary>
    ''' Account status codes run from one to three letters (for example S, SC, SP and LIH), so any
    ''' field holding them needs room for at least three characters.
    ''' </summary>
    Public Class AccountStatus
        Public Const astatus_ACTIVE As String = "A"
        Public Const astatus_NEW As String = "N"
        Public Const astatus_INACTIVE As String = "I"
        Public Const astatus_SUSPECT As String = "S"
        Public Const astatus_SUSPECTCLOSED As String = "SC"
        Public Const astatus_SUSPECTPENDING As String = "SP"
        Public Const astatus_CLOSED As String = "C"
        Public Const astatus_LivingInHome As String = "LIH"
    End Class

    ''' <summary>
    ''' These constants reuse the astatus_ prefix from AccountStatus, which compiles because each
    ''' nested class is its own scope. References must therefore name the class:
    ''' AccountingDateStatus.astatus_CLOSED is CLOSED, while AccountStatus.astatus_CLOSED is C.
    ''' </summary>
    Public Class AccountingDateStatus
        Public Const astatus_OPEN As String = "OPEN"
        Public Const astatus_CLOSED As String = "CLOSED"
        Public Const astatus_RECONCILED As String = "RECONCILED"
    End Class

    ''' <summary>
    ''' Rental property status letters. UNVERIFIED is S rather than its own initial, and H is HOLD.
    ''' </summary>
    Public Class RentalPropertyStatus
        Public Const rpstatus_NEW As String = "N"
        Public Const rpstatus_DELETED As String = "D"
        Public Const rpstatus_INACTIVE As String = "I"
        Public Const rpstatus_ACTIVE As String = "A"
        Public Const rpstatus_HOLD As String = "H"
        Public Const rpstatus_UNVERIFIED As String = "S"
    End Class

    Public Class BatchJobSpecialScheduleRules
        Public Const rjspecial_DAYLATE As String = "DAYLATE"
    End Class
    Public Class PendingPaymentStatus
        Public Const pendingpaymentstatus_PENDING As String = "PENDING"
        Public Const pendingpaymentstatus_SUBMITTED As String = "SUBMITTED"
        Public Const pendingpaymentstatus_CANCELLED As String = "CANCELLED"
        Public Const pendingpaymentstatus_FAILED As String = "FAILED"
    End Class

    Public Class AccountInfoStatus
        ''' <summary>
        ''' accountinfostatus_ACTIVE = "A"
        ''' </summary>
        Public Const accountinfostatus_ACTIVE As String = "A"
        ''' <summary>
        ''' accountinfostatus_INACTIVE = "I"
        ''' </summary>
        Public Const accountinfostatus_INACTIVE As String = "I"
        ''' <summary>
        ''' accountinfostatus_TEMPORARY = "T"
        ''' </summary>
        Public Const accountinfostatus_TEMPORARY As String = "T"
    End Class

    Public Class AccountInfoAccountTypes
        ''' <summary>
        ''' accountinfoaccounttypes_CHECKING = "CHECKING"
        ''' </summary>
        Public Const accountinfoaccounttypes_CHECKING As String = "CHECKING"
        ''' <summary>
        ''' accountinfoaccounttypes_SAVINGS = "SAVINGS"
        ''' </summary>
        Public Const accountinfoaccounttypes_SAVINGS As String = "SAVINGS"
        ''' <summary>
        ''' accountinfoaccounttypes_MONEYMARKET = "MONEYMARKET"
        ''' </summary>
        Public Const accountinfoaccounttypes_MONEYMARKET As String = "MONEYMARKET"
    End Class


#Region "Table Properties and Methods"

    ''' <summary>
    ''' Backing fields start at zero, an empty string or Nothing. Nothing for a Date is
    ''' Date.MinValue, and the date setters compare against it like any other value.
    ''' </summary>
    Private _LookupID As Integer = 0
    Private _Code As String = String.Empty
    Private _Description As String = String.Empty
    Private _ProgramGroup As String = String.Empty
    Private _DisplayOrder As Integer = 0
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Returns the base ParentCollection typed as cLookups. Bindable(False) and ListBindable(False)
    ''' keep this property from being offered for data binding.
    ''' </summary>
    <System.ComponentModel.Bindable(False),
     System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentLookups() As cLookups
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' ID is the base class's generic key and shares _LookupID with LookupID. Unlike LookupID, its
    ''' setter writes the field directly and never calls ValueChanged, even when the value differs.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _LookupID
        End Get
        Set(ByVal value As Integer)
            _LookupID = value
        End Set
    End Property

    ''' <summary>
    ''' The setter calls ValueChanged only when the new key differs, and it does so before the field
    ''' is overwritten, so ValueChanged receives both the old and the new value.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for Lookup Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="LookupID")>
    Public Property LookupID() As Integer
        Get
            Return _LookupID
        End Get
        Set(ByVal value As Integer)
            If (_LookupID <> value) Then
                ValueChanged("LookupID", _LookupID, value)
                _LookupID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' An unchanged value exits early, skipping both the length check and change tracking. Length
    ''' is checked before trimming, so 48 characters plus 3 trailing spaces (51) throws even though
    ''' the trimmed 48 would fit. ValueChanged receives the untrimmed value while the field stores
    ''' the trimmed one, so setting "AB " over a stored "AB" counts as a change every time. Inside a
    ''' setter, GetCurrentMethod().Name yields set_Code.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Code or Value for this item", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")>
    Public Property Code() As String
        Get
            Return _Code
        End Get
        Set(ByVal value As String)
            If _Code = value Then Exit Property
            If (value.Length > 50) Then Throw New MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            If (_Code <> value) Then
                ValueChanged("Code", _Code, value)
                _Code = value.Trim()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Follows the same pattern as Code but has no length check, in line with the MaxLength of -1
    ''' on this varchar column. The stored value is trimmed.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="English or Friendly Description for this item", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal value As String)
            If _Description = value Then Exit Property
            If (_Description <> value) Then
                ValueChanged("Description", _Description, value)
                _Description = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as Code: a 50-character limit checked before trimming, a
    ''' MaxLengthExceededException naming set_ProgramGroup, and a trimmed stored value.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Program Group, or Code Type", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ProgramGroup")>
    Public Property ProgramGroup() As String
        Get
            Return _ProgramGroup
        End Get
        Set(ByVal value As String)
            If _ProgramGroup = value Then Exit Property
            If (value.Length > 50) Then Throw New MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            If (_ProgramGroup <> value) Then
                ValueChanged("ProgramGroup", _ProgramGroup, value)
                _ProgramGroup = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts at 0, while the attribute gives the database column a default of 99999, so
    ''' an item built in code holds 0 here rather than the column default.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Display order 999 = Alphabetical by Description, then numbers", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")>
    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal value As Integer)
            If (_DisplayOrder <> value) Then
                ValueChanged("DisplayOrder", _DisplayOrder, value)
                _DisplayOrder = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal value As Integer)
            If (_CreateByUserID <> value) Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The attribute gives the column a database default of getdate(). In the object the value
    ''' starts as Date.MinValue until it is set.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of Row Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            If (_CreateDate <> value) Then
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
            If (_ModifyByUserID <> value) Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike CreateDate, this column has no default in its attribute.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date this row was last modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            If (_ModifyDate <> value) Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

#End Region


End Class
