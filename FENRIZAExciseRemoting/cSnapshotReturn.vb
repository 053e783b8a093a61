' Holds one row of tblSnapshotReturn, a saved copy of a return's figures, balances, fees and
' flags. CopyFrom fills it from a cReturn: it walks the source's database column properties,
' assigns each by name through FieldByName, then sets OriginalReturnID to link back. The two
' shared lookup functions build a TOP(1) SELECT and hand it to the base class Load, returning the
' newest matching row. Every column property setter compares the old and new values and reports a
' real change through ValueChanged before storing it. String setters also enforce the column's
' length limit and store the trimmed value.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Maps the class to tblSnapshotReturn as a single item type whose collection class is
''' cSnapshotReturns. ExcludeAudit and ExcludeModify are both off, so whatever audit and modify
''' handling the base class applies to table classes also covers these rows.
''' </summary>
<FENRIZATableInfo("tblSnapshotReturn", "Older Copies of Returns stored when payments are made", FENRIZATableInfo.eClassType.Single, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cSnapshotReturn", CollectionClassName:="cSnapshotReturns", HasGlobalPointer:=True, IsSettingsClass:=False)>
<Serializable>
Public Class cSnapshotReturn
  Inherits ExciseBaseDataItem

#Region "DB Column Properties"
  ''' <summary>
  ''' Backing field shared by SnapshotReturnID and the overridden ID property. It starts at zero, so
  ''' a newly constructed snapshot has no key until one is loaded or assigned.
  ''' </summary>
  Private _SnapshotReturnID As Integer = 0
  Private _OriginalReturnID As Integer = 0
  Private _AccountID As Integer = 0
  ''' <summary>
  ''' Date fields initialised to Nothing hold Date.MinValue, not a database null. An unset date
  ''' therefore compares equal to Date.MinValue in the setters' change checks.
  ''' </summary>
  Private _LastPaymentDate As Date = Nothing
  Private _SequenceNumber As Integer = 0
  Private _SubmittedDate As Date = Nothing
  Private _SubmittedBy As Integer = 0
  ''' <summary>
  ''' String fields start as empty strings rather than Nothing. The trimming getters and the
  ''' setters' comparisons therefore behave the same on a fresh object as on a loaded one.
  ''' </summary>
  Private _ReturnType As String = String.Empty
  Private _ReturnSource As String = String.Empty
  Private _ReturnYear As Integer = 0
  Private _ReturnMonth As Integer = 0
  Private _Status As String = String.Empty
  ''' <summary>
  ''' Money amounts start at zero in memory. The column defaults in the DBColumn attributes apply
  ''' only to rows the database creates.
  ''' </summary>
  Private _GrossReceipts As Decimal = 0
  Private _ExemptReceipts As Decimal = 0
  Private _TaxableReceipts As Decimal = 0
  Private _TotalTaxDue As Decimal = 0
  Private _CollectionAllowance As Decimal = 0
  Private _Penalty As Decimal = 0
  Private _Interest As Decimal = 0
  Private _TotalDue As Decimal = 0
  Private _Balance As Decimal = 0
  Private _TotalPaid As Decimal = 0
  Private _PenaltyPaid As Decimal = 0
  Private _InterestPaid As Decimal = 0
  Private _PrincipalPaid As Decimal = 0
  Private _OverPaid As Decimal = 0
  Private _OverShort As Decimal = 0
  Private _PenaltyBalance As Decimal = 0
  Private _InterestBalance As Decimal = 0
  Private _PrincipalBalance As Decimal = 0
  ''' <summary>
  ''' Boolean flags all start False. The column defaults for UseSubAccountDetail and MailInPayment
  ''' are 1, so a fresh in-memory object differs from a row inserted with column defaults until
  ''' those flags are set.
  ''' </summary>
  Private _ZeroBalanceReturn As Boolean = False
  Private _WaivePenalty As Boolean = False
  Private _WaiveInterest As Boolean = False
  Private _KeepCollectionAllowance As Boolean = False
  Private _OverrideTotalTaxDue As Boolean = False
  Private _LastAmendedDate As Date = Nothing
  Private _TaxableNightsSold As Integer = 0
  Private _TaxExemptNightsSold As Integer = 0
  Private _CouponTaxableReceipts As Decimal = 0
  Private _CouponCollectionAllowance As Decimal = 0
  Private _CouponTotalTaxDue As Decimal = 0
  ''' <summary>
  ''' Six fee slots each carry an amount, a type code, a description, a paid figure and a balance.
  ''' Only slots 1 and 2 feed TotalFeeBalance, TotalFeesPaid, TotalFeeAmount, HasFee1 and HasFee2.
  ''' </summary>
  Private _Fee1Amount As Decimal = 0
  Private _Fee1Type As String = String.Empty
  Private _Fee1Description As String = String.Empty
  Private _Fee1Paid As Decimal = 0
  Private _Fee1Balance As Decimal = 0
  Private _Fee2Amount As Decimal = 0
  Private _Fee2Type As String = String.Empty
  Private _Fee2Description As String = String.Empty
  Private _Fee2Paid As Decimal = 0
  Private _Fee2Balance As Decimal = 0
  Private _CouponPenalty As Decimal = 0
  Private _CouponInterest As Decimal = 0
  Private _CouponTotalDue As Decimal = 0
  ''' <summary>
  ''' Starts at 0 in memory although the TaxRate column default is 0.03, so a new object reports a
  ''' zero rate until one is loaded or set.
  ''' </summary>
  Private _TaxRate As Decimal = 0
  Private _CalcEqualsActual As Boolean = False
  Private _AsOfDate As Date = Nothing
  Private _CreditAudit As Boolean = False
  Private _UseSubAccountDetail As Boolean = False
  Private _CreateByUserID As Integer = 0
  Private _CreateDate As Date = Nothing
  Private _ModifyByUserID As Integer = 0
  Private _ModifyDate As Date = Nothing
  Private _MailInPayment As Boolean = False
  Private _NightsRented As Integer = 0
  Private _ReturnLockedFromTaxPayer As Boolean = False
  Private _RewardPoints As Decimal = 0
  ''' <summary>
  ''' Unlike AsOfDate, this column has no database default, and the field starts at Date.MinValue.
  ''' </summary>
  Private _AsOfDateOverride As Date = Nothing
  Private _CashierLocation As String = String.Empty
  Private _CashierAccountNumber As String = String.Empty
  Private _CashierPaidBy As String = String.Empty
  ''' <summary>
  ''' Backs BTLincenseYearMultipler, a decimal column whose database default is 0.0.
  ''' </summary>
  Private _BTLincenseYearMultipler As Decimal = 0
  Private _Fee3Amount As Decimal = 0
  Private _Fee3Type As String = String.Empty
  Private _Fee3Description As String = String.Empty
  Private _Fee3Paid As Decimal = 0
  Private _Fee3Balance As Decimal = 0
  Private _Fee4Amount As Decimal = 0
  Private _Fee4Type As String = String.Empty
  Private _Fee4Description As String = String.Empty
  Private _Fee4Paid As Decimal = 0
  Private _Fee4Balance As Decimal = 0
  Private _Fee5Amount As Decimal = 0
  Private _Fee5Type As String = String.Empty
  Private _Fee5Description As String = String.Empty
  Private _Fee5Paid As Decimal = 0
  Private _Fee5Balance As Decimal = 0
  Private _Fee6Amount As Decimal = 0
  Private _Fee6Type As String = String.Empty
  Private _Fee6Description As String = String.Empty
  Private _Fee6Paid As Decimal = 0
  Private _Fee6Balance As Decimal = 0
  Private _BTReturnDueDate As Date = Nothing
  Private _OtherPartyAlsoFilingGrossReceipts As Integer = 0
  Private _ReturnLockedFromTaxEdit As Boolean = False
  Private _OnLineBookings As Integer = 0
  Private _SubAccountsActiveWhenSubmitted As Integer = 0
  ''' <summary>
  ''' Longest string column after the cashier fields; its setter enforces a 250-character limit.
  ''' </summary>
  Private _ConversionFlags As String = String.Empty
#End Region


  ''' <summary>
  ''' Copies every database column of a cReturn into this snapshot, except the source's key, by
  ''' matching property names. It then records the source's ID in OriginalReturnID. It returns True
  ''' on success and reports any failure only by throwing.
  ''' </summary>
  Public Function CopyFrom(ByVal pOriginalReturn As Remoting.cReturn) As Boolean
    Dim lProps As ArrayList

    ' DBColumnProperties supplies the source's column descriptors. Each descriptor's Name drives
    ' both the skip test and the FieldByName target, and GetValue reads the current value from the
    ' source object.
    lProps = pOriginalReturn.DBColumnProperties
    For Each lProp As System.ComponentModel.PropertyDescriptor In lProps
      Dim tName As String = lProp.Name
      Try
        ' Skips the source's own key column, so the return's primary key value is never written
        ' into this snapshot's fields and this object keeps its own SnapshotReturnID.
        If lProp.Name <> pOriginalReturn.IDFieldName Then
          ' FieldByName resolves the target field from the source property's name, so the copy
          ' depends on both classes sharing column names. Whatever FieldByName does with a name it
          ' cannot match, or a value it rejects, surfaces through the Catch below.
          Me.FieldByName(lProp.Name) = lProp.GetValue(pOriginalReturn)
        End If
      Catch ex As Exception
        ' A failure stops the copy at that column and is rethrown with the column name and the
        ' source return's ID, keeping the original exception as InnerException. Columns assigned
        ' before the failing one keep their copied values, so the object may be partly filled.
        Throw New ApplicationException($"Could not copy Field {lProp.Name} from Return# {pOriginalReturn.ID} to AmendedReturn Table - {ex.Message}", ex)

      End Try

    Next
    ' Runs after the loop, so the link to the source is the last value written and overrides
    ' anything the loop copied into this column. For example, copying return 512 leaves
    ' OriginalReturnID = 512.
    Me.OriginalReturnID = pOriginalReturn.ID

    ' Reached only when every column copied without an exception.
    Return True
  End Function
  ''' <summary>
  ''' Sums the balances of fee slots 1 and 2 only. For example, Fee1Balance 25, Fee2Balance 10 and
  ''' Fee3Balance 5 give 35.
  ''' </summary>
  Public ReadOnly Property TotalFeeBalance() As Decimal
    Get
      Return Me.Fee1Balance + Me.Fee2Balance
    End Get
  End Property
  ''' <summary>
  ''' Sums Fee1Paid and Fee2Paid. Payments recorded in Fee3Paid through Fee6Paid do not count toward
  ''' this total.
  ''' </summary>
  Public ReadOnly Property TotalFeesPaid As Decimal
    Get
      Return Fee1Paid + Fee2Paid
    End Get
  End Property
  ''' <summary>
  ''' Sums Fee1Amount and Fee2Amount whatever their type codes. A slot with an amount but a blank
  ''' type still adds here even though its HasFee check returns False.
  ''' </summary>
  Public ReadOnly Property TotalFeeAmount As Decimal
    Get
      Return Fee1Amount + Fee2Amount
    End Get
  End Property

  ''' <summary>
  ''' A slot counts as present only when its type code is non-blank and its amount is non-zero. A
  ''' code with amount 0 gives False, a blank code with amount 40 gives False, and a negative amount
  ''' with a code gives True. Fee1Type's getter never returns Nothing, so calling Trim here cannot
  ''' fail on a null.
  ''' </summary>
  Public Function HasFee1() As Boolean
    Return ((Fee1Type.Trim <> "") AndAlso (Fee1Amount <> 0))
  End Function
  ''' <summary>
  ''' Applies the same rule as HasFee1 to slot 2. Slots 3 to 6 have no equivalent check.
  ''' </summary>
  Public Function HasFee2() As Boolean
    Return ((Fee2Type.Trim <> "") AndAlso (Fee2Amount <> 0))
  End Function

  ''' <summary>
  ''' Loads the newest snapshot of one return and type whose status is not 'I'. The db and gc
  ''' arguments go to the new object, which then runs the query against that database.
  ''' </summary>
  Public Shared Function GetSnapshotReturnYoungest(ByVal db As FENRIZADataBase, ByVal gc As cGlobal, ByVal returnid As Integer, ByVal returntype As String) As cSnapshotReturn
    ' The result object is created before the query and returned whether or not a row matches, so
    ' callers always get an instance, never Nothing. They must judge from its contents, such as a
    ' zero SnapshotReturnID, whether a snapshot was found.
    Dim lSnapshotReturn As New cSnapshotReturn(db, gc)

    Dim lSQL As String = ""

    ' Doubling single quotes keeps a value like O'X inside the SQL literal as 'O''X', and a
    ' Nothing type becomes ''. TOP(1) with descending SnapshotReturnID picks the highest key,
    ' which is the latest insert for the identity key described on SnapshotReturnID. The NOLOCK
    ' hint reads without waiting on other sessions' locks.
    lSQL = $"Select top(1) * from [tblSnapshotReturn] (nolock) where OriginalReturnID={returnid} and [ReturnType]='{If(returntype, "").Replace("'", "''")}' and status<>'I' order by SnapshotReturnID desc "

    ' Load executes the assembled statement and fills this object's fields from the returned row.
    lSnapshotReturn.Load(lSQL)

    Return lSnapshotReturn
  End Function
  ''' <summary>
  ''' Works like GetSnapshotReturnYoungest but also requires a matching snapshot reason. The reason
  ''' is stored in Fee6Description, so that column serves as the tag telling amend-time snapshots
  ''' apart from other snapshots of the same return.
  ''' </summary>
  Public Shared Function GetSnapshotReturnYoungestPriorToAmend(ByVal db As FENRIZADataBase, ByVal gc As cGlobal, ByVal returnid As Integer, ByVal returntype As String, ByVal snapshotReason As String) As cSnapshotReturn
    ' VB's = treats Nothing as equal to an empty string, so both Nothing and "" fall back to the
    ' StartOfAmendProcess reason.
    If snapshotReason = String.Empty Then snapshotReason = "StartOfAmendProcess"

    Dim lSnapshotReturn As New cSnapshotReturn(db, gc)

    Dim lSQL As String = ""

    ' Filters on return ID, return type, a status other than 'I', and the Fee6Description tag,
    ' quote-doubling each text value. As in the other lookup, the highest SnapshotReturnID among
    ' the matches is the one loaded.
    lSQL = $"Select top(1) * from [tblSnapshotReturn] (nolock) where OriginalReturnID={returnid} and [ReturnType]='{If(returntype, "").Replace("'", "''")}' and status<>'I' and Fee6Description='{If(snapshotReason, "").Replace("'", "''")}' order by SnapshotReturnID desc"

    ' Fills the object from the single selected row. If nothing matches, it returns the fresh
    ' object as is.
    lSnapshotReturn.Load(lSQL)

    Return lSnapshotReturn
  End Function

  ''' <summary>
  ''' Builds an instance without a database or global context at this level. Those come only through
  ''' the other constructor, which the shared lookups use before calling Load.
  ''' </summary>
  Public Sub New()
    MyBase.New
  End Sub
  ''' <summary>
  ''' Hands the database and global context to the base class. The Load calls in the shared lookups
  ''' depend on this context being set.
  ''' </summary>
  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

  ''' <summary>
  ''' Marked non-bindable, so data binding to these items does not expose the parent collection as a
  ''' bindable column or list.
  ''' </summary>
  <System.ComponentModel.Bindable(False)>
  <System.ComponentModel.ListBindable(False)>
  Public Overridable ReadOnly Property ParentSnapshotReturns() As cSnapshotReturns
    Get
      ' DirectCast throws InvalidCastException if the parent collection is some other type. It
      ' passes Nothing through when the item has no parent collection.
      Return DirectCast(Me.ParentCollection, cSnapshotReturns)
    End Get
  End Property

  ''' <summary>
  ''' Reads and writes the same field as SnapshotReturnID, but its setter skips the equality check
  ''' and ValueChanged. Assigning ID therefore records no change, while assigning SnapshotReturnID
  ''' does.
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      Return Me._SnapshotReturnID
    End Get
    Set(ByVal Value As Integer)
      Me._SnapshotReturnID = Value
    End Set
  End Property

  ''' <summary>
  ''' The only column marked PrimaryKey, and the only one whose first DBColumn argument is False.
  ''' Every other column passes True.
  ''' </summary>
  <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key Identity", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="SnapshotReturnID")>
  Public Property SnapshotReturnID() As Integer
    Get
      Return Me._SnapshotReturnID
    End Get
    Set(ByVal Value As Integer)
      ' This is the pattern every column setter follows. ValueChanged receives the old value while
      ' the field still holds it, so the notification must come before the assignment. Assigning
      ' an equal value skips both steps.
      If Me._SnapshotReturnID <> Value Then
        Me.ValueChanged("SnapshotReturnID", Me._SnapshotReturnID, Value)
        Me._SnapshotReturnID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Holds the ID of the source return. CopyFrom sets it last, and both lookup functions filter on
  ''' it.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link back to the Original Return", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OriginalReturnID")>
  Public Property OriginalReturnID() As Integer
    Get
      Return Me._OriginalReturnID
    End Get
    Set(ByVal Value As Integer)
      If Me._OriginalReturnID <> Value Then
        Me.ValueChanged("OriginalReturnID", Me._OriginalReturnID, Value)
        Me._OriginalReturnID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Copied from the source return by CopyFrom like any other same-named column. The snapshot does
  ''' not check it against the source afterwards.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Organization Foreign Key", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="AccountID")>
  Public Property AccountID() As Integer
    Get
      Return Me._AccountID
    End Get
    Set(ByVal Value As Integer)
      If Me._AccountID <> Value Then
        Me.ValueChanged("AccountID", Me._AccountID, Value)
        Me._AccountID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Date comparison with &lt;&gt; is exact to the tick, so a new value that differs only in time
  ''' of day still counts as a change and raises ValueChanged.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Return Date, or Period", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastPaymentDate")>
  Public Property LastPaymentDate() As Date
    Get
      Return Me._LastPaymentDate
    End Get
    Set(ByVal Value As Date)
      If Me._LastPaymentDate <> Value Then
        Me.ValueChanged("LastPaymentDate", Me._LastPaymentDate, Value)
        Me._LastPaymentDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has no database default in its attribute. A fresh object holds 0 until the value is loaded or
  ''' copied.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="SequenceNumber")>
  Public Property SequenceNumber() As Integer
    Get
      Return Me._SequenceNumber
    End Get
    Set(ByVal Value As Integer)
      If Me._SequenceNumber <> Value Then
        Me.ValueChanged("SequenceNumber", Me._SequenceNumber, Value)
        Me._SequenceNumber = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stays Date.MinValue in memory until set or loaded, because the column has no default and the
  ''' field is initialised to Nothing.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the filled out return was submitted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="SubmittedDate")>
  Public Property SubmittedDate() As Date
    Get
      Return Me._SubmittedDate
    End Get
    Set(ByVal Value As Date)
      If Me._SubmittedDate <> Value Then
        Me.ValueChanged("SubmittedDate", Me._SubmittedDate, Value)
        Me._SubmittedDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stores a user ID as an integer. Zero is both the in-memory start value and the column default.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that the return was last submitted", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="SubmittedBy")>
  Public Property SubmittedBy() As Integer
    Get
      Return Me._SubmittedBy
    End Get
    Set(ByVal Value As Integer)
      If Me._SubmittedBy <> Value Then
        Me.ValueChanged("SubmittedBy", Me._SubmittedBy, Value)
        Me._SubmittedBy = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Column limited to 10 characters, with a lookup link named returntype. The lookup functions
  ''' match this column exactly against their returntype argument.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Type R = Regular Return, AU = AUdit, REFUND = Refund, O = Other", MaxLength:=10, DefaultValue:="('R')", NativeType:="varchar", ColumnName:="ReturnType", LookupLink:="returntype")>
  Public Property ReturnType() As String
    Get
      ' Returns "" for a Nothing field and trims whatever is stored, so callers never see padding
      ' or a null.
      Return If(Me._ReturnType, "").Trim
    End Get
    Set(ByVal Value As String)
      ' The comparison uses the untrimmed input, so assigning "R " over a stored "R" counts as a
      ' change, raises ValueChanged and stores "R" again.
      If Me._ReturnType <> Value Then
        ' The length limit is checked before trimming. An 11-character value made of "R" plus ten
        ' spaces throws even though the trimmed text would fit.
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("ReturnType", Me._ReturnType, Value)
          Me._ReturnType = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' A fixed-length char(2) column, so values read from it may carry trailing spaces; the getter
  ''' trims them.
  ''' </summary>
  <DBColumn(True, DbType.AnsiStringFixedLength, PrimaryKey:=False, Description:="Source of the Return, Ie, M - Mail, E - Electronic", MaxLength:=2, DefaultValue:="('M')", NativeType:="char", ColumnName:="ReturnSource")>
  Public Property ReturnSource() As String
    Get
      Return If(Me._ReturnSource, "").Trim
    End Get
    Set(ByVal Value As String)
      If Me._ReturnSource <> Value Then
        ' Checked against the untrimmed value, so "M  " throws although "M" alone is allowed.
        If Value.Length > 2 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 2, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("ReturnSource", Me._ReturnSource, Value)
          Me._ReturnSource = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' The setter accepts any integer, including zero and negatives.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Year of Return", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ReturnYear")>
  Public Property ReturnYear() As Integer
    Get
      Return Me._ReturnYear
    End Get
    Set(ByVal Value As Integer)
      If Me._ReturnYear <> Value Then
        Me.ValueChanged("ReturnYear", Me._ReturnYear, Value)
        Me._ReturnYear = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The setter accepts any integer; the 1–12 range in the description is not checked here. The
  ''' field starts at 0 while the column default is 1.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Month (Value between 1-12)", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", ColumnName:="ReturnMonth")>
  Public Property ReturnMonth() As Integer
    Get
      Return Me._ReturnMonth
    End Get
    Set(ByVal Value As Integer)
      If Me._ReturnMonth <> Value Then
        Me.ValueChanged("ReturnMonth", Me._ReturnMonth, Value)
        Me._ReturnMonth = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Both lookup functions skip rows whose Status is 'I'. The trimming getter means a stored "I "
  ''' would still read as "I" in code.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status, Ie A - ctive, I - nactive, P - aid, V - oid, etc", MaxLength:=2, DefaultValue:="('A')", NativeType:="varchar", ColumnName:="Status", LookupLink:="returnstatus")>
  Public Property Status() As String
    Get
      Return If(Me._Status, "").Trim
    End Get
    Set(ByVal Value As String)
      If Me._Status <> Value Then
        ' Values over two characters throw before any change is recorded, so the field and change
        ' tracking are left as they were.
        If Value.Length > 2 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 2, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Status", Me._Status, Value)
          Me._Status = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' DbType.Currency pairs with the money column type, and the value travels through the property
  ''' as Decimal.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Gross Rental Receipts on the Tax Return", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="GrossReceipts")>
  Public Property GrossReceipts() As Decimal
    Get
      Return Me._GrossReceipts
    End Get
    Set(ByVal Value As Decimal)
      If Me._GrossReceipts <> Value Then
        Me.ValueChanged("GrossReceipts", Me._GrossReceipts, Value)
        Me._GrossReceipts = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Exempt Rental Receipts", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="ExemptReceipts")>
  Public Property ExemptReceipts() As Decimal
    Get
      Return Me._ExemptReceipts
    End Get
    Set(ByVal Value As Decimal)
      If Me._ExemptReceipts <> Value Then
        Me.ValueChanged("ExemptReceipts", Me._ExemptReceipts, Value)
        Me._ExemptReceipts = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' TaxableReceipts is stored as given. Nothing in this class derives it from GrossReceipts and
  ''' ExemptReceipts.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TaxableReceipts")>
  Public Property TaxableReceipts() As Decimal
    Get
      Return Me._TaxableReceipts
    End Get
    Set(ByVal Value As Decimal)
      If Me._TaxableReceipts <> Value Then
        Me.ValueChanged("TaxableReceipts", Me._TaxableReceipts, Value)
        Me._TaxableReceipts = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' TotalTaxDue is stored as given. This class performs no tax calculation; it only records the
  ''' figure that was copied or set.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Tax Due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalTaxDue")>
  Public Property TotalTaxDue() As Decimal
    Get
      Return Me._TotalTaxDue
    End Get
    Set(ByVal Value As Decimal)
      If Me._TotalTaxDue <> Value Then
        Me.ValueChanged("TotalTaxDue", Me._TotalTaxDue, Value)
        Me._TotalTaxDue = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Less Collection Allowance", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CollectionAllowance")>
  Public Property CollectionAllowance() As Decimal
    Get
      Return Me._CollectionAllowance
    End Get
    Set(ByVal Value As Decimal)
      If Me._CollectionAllowance <> Value Then
        Me.ValueChanged("CollectionAllowance", Me._CollectionAllowance, Value)
        Me._CollectionAllowance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Plus any Penalities Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Penalty")>
  Public Property Penalty() As Decimal
    Get
      Return Me._Penalty
    End Get
    Set(ByVal Value As Decimal)
      If Me._Penalty <> Value Then
        Me.ValueChanged("Penalty", Me._Penalty, Value)
        Me._Penalty = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Any interest Amounts due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Interest")>
  Public Property Interest() As Decimal
    Get
      Return Me._Interest
    End Get
    Set(ByVal Value As Decimal)
      If Me._Interest <> Value Then
        Me.ValueChanged("Interest", Me._Interest, Value)
        Me._Interest = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Per its description, TotalDue reflects the AsOfDate, while Balance and the per-part balances
  ''' reflect the last payment. The snapshot keeps both as copied, without reconciling them.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Amount Due Line as of the AsOfDate", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalDue")>
  Public Property TotalDue() As Decimal
    Get
      Return Me._TotalDue
    End Get
    Set(ByVal Value As Decimal)
      If Me._TotalDue <> Value Then
        Me.ValueChanged("TotalDue", Me._TotalDue, Value)
        Me._TotalDue = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stored independently of PenaltyBalance, InterestBalance and PrincipalBalance. No code here
  ''' checks that the parts add up to this figure.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Outstanding Balance for this return As of the last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Balance")>
  Public Property Balance() As Decimal
    Get
      Return Me._Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Balance <> Value Then
        Me.ValueChanged("Balance", Me._Balance, Value)
        Me._Balance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The split into PenaltyPaid, InterestPaid and PrincipalPaid is stored alongside this total with
  ''' no check that they agree.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money Applied to this return", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalPaid")>
  Public Property TotalPaid() As Decimal
    Get
      Return Me._TotalPaid
    End Get
    Set(ByVal Value As Decimal)
      If Me._TotalPaid <> Value Then
        Me.ValueChanged("TotalPaid", Me._TotalPaid, Value)
        Me._TotalPaid = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Amount of Penalty Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PenaltyPaid")>
  Public Property PenaltyPaid() As Decimal
    Get
      Return Me._PenaltyPaid
    End Get
    Set(ByVal Value As Decimal)
      If Me._PenaltyPaid <> Value Then
        Me.ValueChanged("PenaltyPaid", Me._PenaltyPaid, Value)
        Me._PenaltyPaid = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Interest Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="InterestPaid")>
  Public Property InterestPaid() As Decimal
    Get
      Return Me._InterestPaid
    End Get
    Set(ByVal Value As Decimal)
      If Me._InterestPaid <> Value Then
        Me.ValueChanged("InterestPaid", Me._InterestPaid, Value)
        Me._InterestPaid = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Tax Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PrincipalPaid")>
  Public Property PrincipalPaid() As Decimal
    Get
      Return Me._PrincipalPaid
    End Get
    Set(ByVal Value As Decimal)
      If Me._PrincipalPaid <> Value Then
        Me.ValueChanged("PrincipalPaid", Me._PrincipalPaid, Value)
        Me._PrincipalPaid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Kept as a separate figure from OverShort. Each is copied or set on its own.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Overpayment on this Return (Used for generating credits)", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="OverPaid")>
  Public Property OverPaid() As Decimal
    Get
      Return Me._OverPaid
    End Get
    Set(ByVal Value As Decimal)
      If Me._OverPaid <> Value Then
        Me.ValueChanged("OverPaid", Me._OverPaid, Value)
        Me._OverPaid = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Overage or Shortage for this Return (If Paid off only)", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="OverShort")>
  Public Property OverShort() As Decimal
    Get
      Return Me._OverShort
    End Get
    Set(ByVal Value As Decimal)
      If Me._OverShort <> Value Then
        Me.ValueChanged("OverShort", Me._OverShort, Value)
        Me._OverShort = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' One of three per-part balances. Together with the paid figures, they let the snapshot show how
  ''' a payment was spread at the time the copy was taken.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Balance for Penalty as of Last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PenaltyBalance")>
  Public Property PenaltyBalance() As Decimal
    Get
      Return Me._PenaltyBalance
    End Get
    Set(ByVal Value As Decimal)
      If Me._PenaltyBalance <> Value Then
        Me.ValueChanged("PenaltyBalance", Me._PenaltyBalance, Value)
        Me._PenaltyBalance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Balance on Interest as of last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="InterestBalance")>
  Public Property InterestBalance() As Decimal
    Get
      Return Me._InterestBalance
    End Get
    Set(ByVal Value As Decimal)
      If Me._InterestBalance <> Value Then
        Me.ValueChanged("InterestBalance", Me._InterestBalance, Value)
        Me._InterestBalance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Outstanding Balance on the Principal as of last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PrincipalBalance")>
  Public Property PrincipalBalance() As Decimal
    Get
      Return Me._PrincipalBalance
    End Get
    Set(ByVal Value As Decimal)
      If Me._PrincipalBalance <> Value Then
        Me.ValueChanged("PrincipalBalance", Me._PrincipalBalance, Value)
        Me._PrincipalBalance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' A plain flag. Setting it does not change any amount on the snapshot.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Flag to indicate that this return is a Zero Balance or no Taxes Collected Return", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="ZeroBalanceReturn")>
  Public Property ZeroBalanceReturn() As Boolean
    Get
      Return Me._ZeroBalanceReturn
    End Get
    Set(ByVal Value As Boolean)
      If Me._ZeroBalanceReturn <> Value Then
        Me.ValueChanged("ZeroBalanceReturn", Me._ZeroBalanceReturn, Value)
        Me._ZeroBalanceReturn = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The waiver flags are only stored here. This class applies no penalty or interest logic based
  ''' on them.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Determines if the Penalty should be waived or not", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="WaivePenalty")>
  Public Property WaivePenalty() As Boolean
    Get
      Return Me._WaivePenalty
    End Get
    Set(ByVal Value As Boolean)
      If Me._WaivePenalty <> Value Then
        Me.ValueChanged("WaivePenalty", Me._WaivePenalty, Value)
        Me._WaivePenalty = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Determines if the Interest should be waived or not", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="WaiveInterest")>
  Public Property WaiveInterest() As Boolean
    Get
      Return Me._WaiveInterest
    End Get
    Set(ByVal Value As Boolean)
      If Me._WaiveInterest <> Value Then
        Me.ValueChanged("WaiveInterest", Me._WaiveInterest, Value)
        Me._WaiveInterest = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If set to true, will keep the collection allowance even if late", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="KeepCollectionAllowance")>
  Public Property KeepCollectionAllowance() As Boolean
    Get
      Return Me._KeepCollectionAllowance
    End Get
    Set(ByVal Value As Boolean)
      If Me._KeepCollectionAllowance <> Value Then
        Me.ValueChanged("KeepCollectionAllowance", Me._KeepCollectionAllowance, Value)
        Me._KeepCollectionAllowance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The description's rule that an override must be at or above the calculated amount is not
  ''' enforced in this setter.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If on, allows the user to override the Total Tax Due (Still must be at or above the Calculated Amount)", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="OverrideTotalTaxDue")>
  Public Property OverrideTotalTaxDue() As Boolean
    Get
      Return Me._OverrideTotalTaxDue
    End Get
    Set(ByVal Value As Boolean)
      If Me._OverrideTotalTaxDue <> Value Then
        Me.ValueChanged("OverrideTotalTaxDue", Me._OverrideTotalTaxDue, Value)
        Me._OverrideTotalTaxDue = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Date.MinValue stands in for the null the description mentions, because the field is a
  ''' non-nullable Date.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the return was last amended (Null if not amended)", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastAmendedDate")>
  Public Property LastAmendedDate() As Date
    Get
      Return Me._LastAmendedDate
    End Get
    Set(ByVal Value As Date)
      If Me._LastAmendedDate <> Value Then
        Me.ValueChanged("LastAmendedDate", Me._LastAmendedDate, Value)
        Me._LastAmendedDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Unsigned:=True is enforced in code: a negative value throws before ValueChanged runs, leaving
  ''' the field and the change record untouched. Assigning the current value returns early, before
  ''' the sign check.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of Taxable Nights that were sold", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="TaxableNightsSold", Unsigned:=True)>
  Public Property TaxableNightsSold() As Integer
    Get
      Return Me._TaxableNightsSold
    End Get
    Set(ByVal Value As Integer)
      If Me._TaxableNightsSold <> Value Then
        If Value < 0 Then
          Throw New ApplicationException("Value in column TaxableNightsSold in tblSnapshotReturn cannot be negative")
        Else
          Me.ValueChanged("TaxableNightsSold", Me._TaxableNightsSold, Value)
          Me._TaxableNightsSold = Value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Same sign rule as TaxableNightsSold. NightsRented and OnLineBookings have no such check and
  ''' accept negatives.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of Tax Exempot Nights Sold", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="TaxExemptNightsSold", Unsigned:=True)>
  Public Property TaxExemptNightsSold() As Integer
    Get
      Return Me._TaxExemptNightsSold
    End Get
    Set(ByVal Value As Integer)
      If Me._TaxExemptNightsSold <> Value Then
        If Value < 0 Then
          Throw New ApplicationException("Value in column TaxExemptNightsSold in tblSnapshotReturn cannot be negative")
        Else
          Me.ValueChanged("TaxExemptNightsSold", Me._TaxExemptNightsSold, Value)
          Me._TaxExemptNightsSold = Value
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' The Coupon columns keep figures as entered on the form, beside the calculated ones; for
  ''' example, CouponTotalTaxDue sits beside TotalTaxDue. No code here compares the two.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Total Taxible Receipts", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTaxableReceipts")>
  Public Property CouponTaxableReceipts() As Decimal
    Get
      Return Me._CouponTaxableReceipts
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponTaxableReceipts <> Value Then
        Me.ValueChanged("CouponTaxableReceipts", Me._CouponTaxableReceipts, Value)
        Me._CouponTaxableReceipts = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Less Collection Allowance", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponCollectionAllowance")>
  Public Property CouponCollectionAllowance() As Decimal
    Get
      Return Me._CouponCollectionAllowance
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponCollectionAllowance <> Value Then
        Me.ValueChanged("CouponCollectionAllowance", Me._CouponCollectionAllowance, Value)
        Me._CouponCollectionAllowance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form)  Total Tax Due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTotalTaxDue")>
  Public Property CouponTotalTaxDue() As Decimal
    Get
      Return Me._CouponTotalTaxDue
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponTotalTaxDue <> Value Then
        Me.ValueChanged("CouponTotalTaxDue", Me._CouponTotalTaxDue, Value)
        Me._CouponTotalTaxDue = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Counts toward TotalFeeAmount. Combined with a non-blank Fee1Type, a non-zero value makes
  ''' HasFee1 return True.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of the Fee 1", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Amount")>
  Public Property Fee1Amount() As Decimal
    Get
      Return Me._Fee1Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee1Amount <> Value Then
        Me.ValueChanged("Fee1Amount", Me._Fee1Amount, Value)
        Me._Fee1Amount = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 1 Type Code (From tblFeetype)  Blank for no fee", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee1Type")>
  Public Property Fee1Type() As String
    Get
      ' Returns "" for a Nothing field and trims, which HasFee1 relies on when it calls Trim on
      ' this value.
      Return If(Me._Fee1Type, "").Trim
    End Get
    Set(ByVal Value As String)
      ' The change test compares untrimmed input against the stored trimmed value, so padding
      ' alone can register a change.
      If Me._Fee1Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee1Type", Me._Fee1Type, Value)
          Me._Fee1Type = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has a 50-character limit measured on the raw input before trimming.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee1Description")>
  Public Property Fee1Description() As String
    Get
      Return If(Me._Fee1Description, "").Trim
    End Get
    Set(ByVal Value As String)
      If Me._Fee1Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee1Description", Me._Fee1Description, Value)
          Me._Fee1Description = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of money paid into Fee 1", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Paid")>
  Public Property Fee1Paid() As Decimal
    Get
      Return Me._Fee1Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee1Paid <> Value Then
        Me.ValueChanged("Fee1Paid", Me._Fee1Paid, Value)
        Me._Fee1Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Counts toward TotalFeeBalance along with Fee2Balance. No code here recomputes it from
  ''' Fee1Amount and Fee1Paid.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money in Fee1 still unpaid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Balance")>
  Public Property Fee1Balance() As Decimal
    Get
      Return Me._Fee1Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee1Balance <> Value Then
        Me.ValueChanged("Fee1Balance", Me._Fee1Balance, Value)
        Me._Fee1Balance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Counts toward TotalFeeAmount. Together with a non-blank Fee2Type, a non-zero amount makes
  ''' HasFee2 return True.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of the Fee 2", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Amount")>
  Public Property Fee2Amount() As Decimal
    Get
      Return Me._Fee2Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee2Amount <> Value Then
        Me.ValueChanged("Fee2Amount", Me._Fee2Amount, Value)
        Me._Fee2Amount = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Trimmed and null-safe on read like Fee1Type, so the Trim call inside HasFee2 is always on a
  ''' real string.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 2 Type Code (From tblFeetype) (Blank for no fee)", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee2Type")>
  Public Property Fee2Type() As String
    Get
      Return If(Me._Fee2Type, "").Trim
    End Get
    Set(ByVal Value As String)
      If Me._Fee2Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee2Type", Me._Fee2Type, Value)
          Me._Fee2Type = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee  2", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee2Description")>
  Public Property Fee2Description() As String
    Get
      Return If(Me._Fee2Description, "").Trim
    End Get
    Set(ByVal Value As String)
      If Me._Fee2Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee2Description", Me._Fee2Description, Value)
          Me._Fee2Description = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Counts toward TotalFeesPaid along with Fee1Paid.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of money paid into Fee 2", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Paid")>
  Public Property Fee2Paid() As Decimal
    Get
      Return Me._Fee2Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee2Paid <> Value Then
        Me.ValueChanged("Fee2Paid", Me._Fee2Paid, Value)
        Me._Fee2Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Counts toward TotalFeeBalance along with Fee1Balance.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money in Fee2 remaining ", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Balance")>
  Public Property Fee2Balance() As Decimal
    Get
      Return Me._Fee2Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee2Balance <> Value Then
        Me.ValueChanged("Fee2Balance", Me._Fee2Balance, Value)
        Me._Fee2Balance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Coupon penalty and interest are stored apart from the computed Penalty and Interest, so the
  ''' snapshot can keep both sets of figures side by side.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Plus any Penalities Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponPenalty")>
  Public Property CouponPenalty() As Decimal
    Get
      Return Me._CouponPenalty
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponPenalty <> Value Then
        Me.ValueChanged("CouponPenalty", Me._CouponPenalty, Value)
        Me._CouponPenalty = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Any interest Amounts due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponInterest")>
  Public Property CouponInterest() As Decimal
    Get
      Return Me._CouponInterest
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponInterest <> Value Then
        Me.ValueChanged("CouponInterest", Me._CouponInterest, Value)
        Me._CouponInterest = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Total Amount Due Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTotalDue")>
  Public Property CouponTotalDue() As Decimal
    Get
      Return Me._CouponTotalDue
    End Get
    Set(ByVal Value As Decimal)
      If Me._CouponTotalDue <> Value Then
        Me.ValueChanged("CouponTotalDue", Me._CouponTotalDue, Value)
        Me._CouponTotalDue = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' A decimal column with a database default of 0.03, while the in-memory field starts at 0. A
  ''' value set here is stored as given, with no range check.
  ''' </summary>
  <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="Rate for the Return", MaxLength:=9, DefaultValue:="((0.03))", NativeType:="decimal", ColumnName:="TaxRate")>
  Public Property TaxRate() As Decimal
    Get
      Return Me._TaxRate
    End Get
    Set(ByVal Value As Decimal)
      If Me._TaxRate <> Value Then
        Me.ValueChanged("TaxRate", Me._TaxRate, Value)
        Me._TaxRate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stored as given. This class never compares any calculated figures with actual ones to set this
  ''' flag.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="CalcEqualsActual")>
  Public Property CalcEqualsActual() As Boolean
    Get
      Return Me._CalcEqualsActual
    End Get
    Set(ByVal Value As Boolean)
      If Me._CalcEqualsActual <> Value Then
        Me.ValueChanged("CalcEqualsActual", Me._CalcEqualsActual, Value)
        Me._CalcEqualsActual = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The column default getdate() applies only to rows the database fills in. In memory the field
  ''' starts at Date.MinValue.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date for Calculation of Values", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="AsOfDate")>
  Public Property AsOfDate() As Date
    Get
      Return Me._AsOfDate
    End Get
    Set(ByVal Value As Date)
      If Me._AsOfDate <> Value Then
        Me.ValueChanged("AsOfDate", Me._AsOfDate, Value)
        Me._AsOfDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Default is blank in the attribute, and the field starts False.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Credit taxes from this return to audit", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="CreditAudit")>
  Public Property CreditAudit() As Boolean
    Get
      Return Me._CreditAudit
    End Get
    Set(ByVal Value As Boolean)
      If Me._CreditAudit <> Value Then
        Me.ValueChanged("CreditAudit", Me._CreditAudit, Value)
        Me._CreditAudit = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The column default is 1, but the in-memory field starts False. An object that is neither
  ''' loaded nor set therefore reports False.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Turns on or off the use of subaccount detail for a return.", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="UseSubAccountDetail")>
  Public Property UseSubAccountDetail() As Boolean
    Get
      Return Me._UseSubAccountDetail
    End Get
    Set(ByVal Value As Boolean)
      If Me._UseSubAccountDetail <> Value Then
        Me.ValueChanged("UseSubAccountDetail", Me._UseSubAccountDetail, Value)
        Me._UseSubAccountDetail = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' CopyFrom copies the source's audit columns like any others, so these hold the source return's
  ''' creator unless changed afterwards.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID That created this row", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
  Public Property CreateByUserID() As Integer
    Get
      Return Me._CreateByUserID
    End Get
    Set(ByVal Value As Integer)
      If Me._CreateByUserID <> Value Then
        Me.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
        Me._CreateByUserID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Holds whatever was copied or loaded. The getdate() default applies only when the database
  ''' supplies the value.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of Row Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
  Public Property CreateDate() As Date
    Get
      Return Me._CreateDate
    End Get
    Set(ByVal Value As Date)
      If Me._CreateDate <> Value Then
        Me.ValueChanged("CreateDate", Me._CreateDate, Value)
        Me._CreateDate = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that was modified", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
  Public Property ModifyByUserID() As Integer
    Get
      Return Me._ModifyByUserID
    End Get
    Set(ByVal Value As Integer)
      If Me._ModifyByUserID <> Value Then
        Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
        Me._ModifyByUserID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Updated only through this setter or a load. Nothing in this class stamps it automatically on
  ''' change.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the row was last modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
  Public Property ModifyDate() As Date
    Get
      Return Me._ModifyDate
    End Get
    Set(ByVal Value As Date)
      If Me._ModifyDate <> Value Then
        Me.ValueChanged("ModifyDate", Me._ModifyDate, Value)
        Me._ModifyDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Column default 1 versus an in-memory start of False, as with UseSubAccountDetail.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="MailInPayment")>
  Public Property MailInPayment() As Boolean
    Get
      Return Me._MailInPayment
    End Get
    Set(ByVal Value As Boolean)
      If Me._MailInPayment <> Value Then
        Me.ValueChanged("MailInPayment", Me._MailInPayment, Value)
        Me._MailInPayment = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' No sign check, unlike the two NightsSold columns.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="NightsRented")>
  Public Property NightsRented() As Integer
    Get
      Return Me._NightsRented
    End Get
    Set(ByVal Value As Integer)
      If Me._NightsRented <> Value Then
        Me.ValueChanged("NightsRented", Me._NightsRented, Value)
        Me._NightsRented = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ReturnLockedFromTaxPayer")>
  Public Property ReturnLockedFromTaxPayer() As Boolean
    Get
      Return Me._ReturnLockedFromTaxPayer
    End Get
    Set(ByVal Value As Boolean)
      If Me._ReturnLockedFromTaxPayer <> Value Then
        Me.ValueChanged("ReturnLockedFromTaxPayer", Me._ReturnLockedFromTaxPayer, Value)
        Me._ReturnLockedFromTaxPayer = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stored as a money column although its name speaks of points; it is carried as Decimal with no
  ''' rounding here.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="RewardPoints")>
  Public Property RewardPoints() As Decimal
    Get
      Return Me._RewardPoints
    End Get
    Set(ByVal Value As Decimal)
      If Me._RewardPoints <> Value Then
        Me.ValueChanged("RewardPoints", Me._RewardPoints, Value)
        Me._RewardPoints = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Kept beside AsOfDate. Date.MinValue marks the unset case because the field cannot hold a null.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="AsOfDateOverride")>
  Public Property AsOfDateOverride() As Date
    Get
      Return Me._AsOfDateOverride
    End Get
    Set(ByVal Value As Date)
      If Me._AsOfDateOverride <> Value Then
        Me.ValueChanged("AsOfDateOverride", Me._AsOfDateOverride, Value)
        Me._AsOfDateOverride = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the field as stored, without the Nothing-to-empty and trim handling the
  ''' Fee1 and Fee2 getters apply. Values set here are trimmed, but a loaded value comes back as
  ''' loaded.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Location used for cashiering", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierLocation")>
  Public Property CashierLocation() As String
    Get
      Return Me._CashierLocation
    End Get
    Set(ByVal Value As String)
      If Me._CashierLocation <> Value Then
        ' The 255-character limit is checked on the untrimmed input.
        If Value.Length > 255 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("CashierLocation", Me._CashierLocation, Value)
          Me._CashierLocation = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Like CashierLocation, it has a raw getter and a 255-character limit.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Account Number used for cashiering", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierAccountNumber")>
  Public Property CashierAccountNumber() As String
    Get
      Return Me._CashierAccountNumber
    End Get
    Set(ByVal Value As String)
      If Me._CashierAccountNumber <> Value Then
        If Value.Length > 255 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("CashierAccountNumber", Me._CashierAccountNumber, Value)
          Me._CashierAccountNumber = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Like the other cashier columns, it has a raw getter, a trimming setter and a 255-character
  ''' limit.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Cashier paid by name", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierPaidBy")>
  Public Property CashierPaidBy() As String
    Get
      Return Me._CashierPaidBy
    End Get
    Set(ByVal Value As String)
      If Me._CashierPaidBy <> Value Then
        If Value.Length > 255 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("CashierPaidBy", Me._CashierPaidBy, Value)
          Me._CashierPaidBy = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' A decimal column with a database default of 0.0. The setter stores any value without checks.
  ''' </summary>
  <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="", MaxLength:=9, DefaultValue:="((0.0))", NativeType:="decimal", ColumnName:="BTLincenseYearMultipler")>
  Public Property BTLincenseYearMultipler() As Decimal
    Get
      Return Me._BTLincenseYearMultipler
    End Get
    Set(ByVal Value As Decimal)
      If Me._BTLincenseYearMultipler <> Value Then
        Me.ValueChanged("BTLincenseYearMultipler", Me._BTLincenseYearMultipler, Value)
        Me._BTLincenseYearMultipler = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Outside TotalFeeAmount and the HasFee checks, so an amount here does not affect those results.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Amount")>
  Public Property Fee3Amount() As Decimal
    Get
      Return Me._Fee3Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee3Amount <> Value Then
        Me.ValueChanged("Fee3Amount", Me._Fee3Amount, Value)
        Me._Fee3Amount = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the raw field, unlike Fee1Type and Fee2Type, so a value loaded with padding
  ''' is returned padded.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Type")>
  Public Property Fee3Type() As String
    Get
      Return Me._Fee3Type
    End Get
    Set(ByVal Value As String)
      If Me._Fee3Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee3Type", Me._Fee3Type, Value)
          Me._Fee3Type = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Raw getter and 50-character limit, the same handling used for slots 4 to 6.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Description")>
  Public Property Fee3Description() As String
    Get
      Return Me._Fee3Description
    End Get
    Set(ByVal Value As String)
      If Me._Fee3Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee3Description", Me._Fee3Description, Value)
          Me._Fee3Description = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Paid")>
  Public Property Fee3Paid() As Decimal
    Get
      Return Me._Fee3Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee3Paid <> Value Then
        Me.ValueChanged("Fee3Paid", Me._Fee3Paid, Value)
        Me._Fee3Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Not included in TotalFeeBalance, which sums only slots 1 and 2.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Balance")>
  Public Property Fee3Balance() As Decimal
    Get
      Return Me._Fee3Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee3Balance <> Value Then
        Me.ValueChanged("Fee3Balance", Me._Fee3Balance, Value)
        Me._Fee3Balance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Amount")>
  Public Property Fee4Amount() As Decimal
    Get
      Return Me._Fee4Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee4Amount <> Value Then
        Me.ValueChanged("Fee4Amount", Me._Fee4Amount, Value)
        Me._Fee4Amount = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has the same 10-character limit and raw getter as Fee3Type.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Type")>
  Public Property Fee4Type() As String
    Get
      Return Me._Fee4Type
    End Get
    Set(ByVal Value As String)
      If Me._Fee4Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee4Type", Me._Fee4Type, Value)
          Me._Fee4Type = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Description")>
  Public Property Fee4Description() As String
    Get
      Return Me._Fee4Description
    End Get
    Set(ByVal Value As String)
      If Me._Fee4Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee4Description", Me._Fee4Description, Value)
          Me._Fee4Description = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Paid")>
  Public Property Fee4Paid() As Decimal
    Get
      Return Me._Fee4Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee4Paid <> Value Then
        Me.ValueChanged("Fee4Paid", Me._Fee4Paid, Value)
        Me._Fee4Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Kept out of TotalFeeBalance like the other balances beyond slot 2.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Balance")>
  Public Property Fee4Balance() As Decimal
    Get
      Return Me._Fee4Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee4Balance <> Value Then
        Me.ValueChanged("Fee4Balance", Me._Fee4Balance, Value)
        Me._Fee4Balance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Amount")>
  Public Property Fee5Amount() As Decimal
    Get
      Return Me._Fee5Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee5Amount <> Value Then
        Me.ValueChanged("Fee5Amount", Me._Fee5Amount, Value)
        Me._Fee5Amount = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has the same 10-character limit and raw getter as the other upper fee slots.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Type")>
  Public Property Fee5Type() As String
    Get
      Return Me._Fee5Type
    End Get
    Set(ByVal Value As String)
      If Me._Fee5Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee5Type", Me._Fee5Type, Value)
          Me._Fee5Type = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Description")>
  Public Property Fee5Description() As String
    Get
      Return Me._Fee5Description
    End Get
    Set(ByVal Value As String)
      If Me._Fee5Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee5Description", Me._Fee5Description, Value)
          Me._Fee5Description = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Paid")>
  Public Property Fee5Paid() As Decimal
    Get
      Return Me._Fee5Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee5Paid <> Value Then
        Me.ValueChanged("Fee5Paid", Me._Fee5Paid, Value)
        Me._Fee5Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Not part of TotalFeeBalance.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Balance")>
  Public Property Fee5Balance() As Decimal
    Get
      Return Me._Fee5Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee5Balance <> Value Then
        Me.ValueChanged("Fee5Balance", Me._Fee5Balance, Value)
        Me._Fee5Balance = Value
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Amount")>
  Public Property Fee6Amount() As Decimal
    Get
      Return Me._Fee6Amount
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee6Amount <> Value Then
        Me.ValueChanged("Fee6Amount", Me._Fee6Amount, Value)
        Me._Fee6Amount = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has the same 10-character limit and raw getter as the other upper fee slots.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Type")>
  Public Property Fee6Type() As String
    Get
      Return Me._Fee6Type
    End Get
    Set(ByVal Value As String)
      If Me._Fee6Type <> Value Then
        If Value.Length > 10 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee6Type", Me._Fee6Type, Value)
          Me._Fee6Type = Value.Trim
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' GetSnapshotReturnYoungestPriorToAmend matches its snapshot reason against this column, so the
  ''' value stored here acts as that tag. The 50-character limit also caps how long a tag can be.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Description")>
  Public Property Fee6Description() As String
    Get
      Return Me._Fee6Description
    End Get
    Set(ByVal Value As String)
      If Me._Fee6Description <> Value Then
        If Value.Length > 50 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("Fee6Description", Me._Fee6Description, Value)
          ' Stores the trimmed text, so a reason written with trailing spaces is saved without
          ' them and matches the trimmed reason passed to the lookup.
          Me._Fee6Description = Value.Trim
        End If
      End If
    End Set
  End Property

  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Paid")>
  Public Property Fee6Paid() As Decimal
    Get
      Return Me._Fee6Paid
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee6Paid <> Value Then
        Me.ValueChanged("Fee6Paid", Me._Fee6Paid, Value)
        Me._Fee6Paid = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Fee6Balance is excluded from TotalFeeBalance.
  ''' </summary>
  <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Balance")>
  Public Property Fee6Balance() As Decimal
    Get
      Return Me._Fee6Balance
    End Get
    Set(ByVal Value As Decimal)
      If Me._Fee6Balance <> Value Then
        Me.ValueChanged("Fee6Balance", Me._Fee6Balance, Value)
        Me._Fee6Balance = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Date.MinValue stands for no due date, because the field is a non-nullable Date.
  ''' </summary>
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="BTReturnDueDate")>
  Public Property BTReturnDueDate() As Date
    Get
      Return Me._BTReturnDueDate
    End Get
    Set(ByVal Value As Date)
      If Me._BTReturnDueDate <> Value Then
        Me.ValueChanged("BTReturnDueDate", Me._BTReturnDueDate, Value)
        Me._BTReturnDueDate = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Stored as an integer with a column default of 0. The setter places no limit on the value.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OtherPartyAlsoFilingGrossReceipts")>
  Public Property OtherPartyAlsoFilingGrossReceipts() As Integer
    Get
      Return Me._OtherPartyAlsoFilingGrossReceipts
    End Get
    Set(ByVal Value As Integer)
      If Me._OtherPartyAlsoFilingGrossReceipts <> Value Then
        Me.ValueChanged("OtherPartyAlsoFilingGrossReceipts", Me._OtherPartyAlsoFilingGrossReceipts, Value)
        Me._OtherPartyAlsoFilingGrossReceipts = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' A stored flag with no default in the attribute. The field starts False.
  ''' </summary>
  <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ReturnLockedFromTaxEdit")>
  Public Property ReturnLockedFromTaxEdit() As Boolean
    Get
      Return Me._ReturnLockedFromTaxEdit
    End Get
    Set(ByVal Value As Boolean)
      If Me._ReturnLockedFromTaxEdit <> Value Then
        Me.ValueChanged("ReturnLockedFromTaxEdit", Me._ReturnLockedFromTaxEdit, Value)
        Me._ReturnLockedFromTaxEdit = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Has no sign check and no database default. The field starts at 0.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="OnLineBookings")>
  Public Property OnLineBookings() As Integer
    Get
      Return Me._OnLineBookings
    End Get
    Set(ByVal Value As Integer)
      If Me._OnLineBookings <> Value Then
        Me.ValueChanged("OnLineBookings", Me._OnLineBookings, Value)
        Me._OnLineBookings = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Records a count copied from the source return. This class does not recount sub-accounts.
  ''' </summary>
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="SubAccountsActiveWhenSubmitted")>
  Public Property SubAccountsActiveWhenSubmitted() As Integer
    Get
      Return Me._SubAccountsActiveWhenSubmitted
    End Get
    Set(ByVal Value As Integer)
      If Me._SubAccountsActiveWhenSubmitted <> Value Then
        Me.ValueChanged("SubAccountsActiveWhenSubmitted", Me._SubAccountsActiveWhenSubmitted, Value)
        Me._SubAccountsActiveWhenSubmitted = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' The getter returns the raw field, while the setter trims and enforces a 250-character limit on
  ''' the untrimmed input.
  ''' </summary>
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="ConversionFlags")>
  Public Property ConversionFlags() As String
    Get
      Return Me._ConversionFlags
    End Get
    Set(ByVal Value As String)
      If Me._ConversionFlags <> Value Then
        If Value.Length > 250 Then
          Throw New FENRIZALib.MaxLengthExceededException(Value, 250, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        Else
          Me.ValueChanged("ConversionFlags", Me._ConversionFlags, Value)
          Me._ConversionFlags = Value.Trim
        End If
      End If
    End Set
  End Property

End Class
