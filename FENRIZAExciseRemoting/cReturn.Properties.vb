' Declares the database-mapped column properties of cReturn, each pairing a private backing field
' with a DBColumn attribute that gives the column name, DbType, native type, size and default
' expression. Every setter follows one path: return early when the new value equals the stored
' one, validate it (a length limit for strings, a non-negative check for the two night counts),
' call ValueChanged with the column name, old value and new value, then store it. Validation runs
' before ValueChanged, so a rejected value leaves both the field and the change notification
' untouched. String setters store trimmed text, and the ReturnType and Status getters trim again
' on read. The name string passed to ValueChanged in each setter matches the attribute's
' ColumnName, so renaming a column means editing both.
Imports FENRIZA.SharedRemoting.Attributes

Partial Public Class cReturn
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' DateTime equality in the setter compares ticks, so re-assigning a time that differs by even
    ''' one millisecond counts as a change and reaches ValueChanged.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the filled out return was submitted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="SubmittedDate")>
    Public Property SubmittedDate() As DateTime
        Get
            Return _SubmittedDate
        End Get
        Set(ByVal value As DateTime)
            ' This guard means assigning the value already held produces no ValueChanged call, so
            ' rebinding identical data leaves no change notification behind.
            If _SubmittedDate <> value Then
                ' ValueChanged must run before the assignment on the next line: it reads
                ' _SubmittedDate while the field still holds the old value, and swapping the two
                ' lines would pass the new value as both old and new.
                ValueChanged("SubmittedDate", _SubmittedDate, value)
                _SubmittedDate = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' For integer columns MaxLength holds the 4-byte width of a SQL int, not a character count, so
    ''' no length check appears in this setter.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that the return was last submitted", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="SubmittedBy")>
    Public Property SubmittedBy() As Integer
        Get
            Return _SubmittedBy
        End Get
        Set(ByVal value As Integer)
            ' Integer comparison is exact; setting 0 over the default 0 is ignored, and setting 5
            ' over 0 is reported and stored.
            If _SubmittedBy <> value Then
                ValueChanged("SubmittedBy", _SubmittedBy, value)
                _SubmittedBy = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter only stores the number it is given; nothing here increments it when the return is
    ''' amended, so whatever records an amendment has to set it explicitly.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Number of Amendments that occurred on the Return.", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="SequenceNumber")>
    Public Property SequenceNumber() As Integer
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal value As Integer)
            If _SequenceNumber <> value Then
                ValueChanged("SequenceNumber", _SequenceNumber, value)
                _SequenceNumber = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter does no check against the list named by LookupLink; any string of up to ten
    ''' characters is accepted and stored.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Type R = Regular Return, AU = AUdit, REFUND = Refund, O = Other", MaxLength:=10, DefaultValue:="('R')", NativeType:="varchar", ColumnName:="ReturnType", LookupLink:="returntype")>
    Public Property ReturnType() As String
        Get
            ' Trimming on read means callers get trimmed text even if the field holds padded text;
            ' Trim is called on the field itself, so the field must not be Nothing when this
            ' getter runs.
            Return _ReturnType.Trim
        End Get
        Set(ByVal value As String)
            ' The incoming value is compared untrimmed against trimmed stored text, so assigning
            ' "R " while "R" is stored passes this guard, calls ValueChanged with "R " as the new
            ' value, and stores "R" again. VB string comparison treats Nothing as equal to an
            ' empty string, so Nothing is ignored only when the field is empty.
            If _ReturnType <> value Then
                ' The limit is tested on the untrimmed value: an 11-character string ending in a
                ' space throws even though its trimmed form fits in 10. A Nothing value that got
                ' past the guard throws NullReferenceException at .Length instead.
                ' GetCurrentMethod().Name inside a setter gives the accessor name, such as
                ' set_ReturnType.
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("ReturnType", _ReturnType, value)
                ' Only the stored copy is trimmed; ValueChanged on the line above received the
                ' value with any surrounding spaces still in it.
                _ReturnType = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' A fixed-length char(2) column, yet the setter still trims, so a single-letter code like "U"
    ''' is held as one character rather than padded to two.
    ''' </summary>
    <DBColumn(True, DbType.AnsiStringFixedLength, PrimaryKey:=False, Description:="Source of the Return, Ie, M - Mail, E - Electronic, U - Unsubmitted", MaxLength:=2, DefaultValue:="('U')", NativeType:="char", ColumnName:="ReturnSource")>
    Public Property ReturnSource() As String
        Get
            ' Unlike ReturnType and Status this getter does not trim, so it returns the field
            ' exactly as held; text set through the setter is already trimmed.
            Return _ReturnSource
        End Get
        Set(ByVal value As String)
            If _ReturnSource <> value Then
                ' The limit is two characters before trimming: "E" and "EM" pass, while "E  "
                ' (three characters) throws even though it trims to one.
                If value.Length > 2 Then Throw New FENRIZALib.MaxLengthExceededException(value, 2, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("ReturnSource", _ReturnSource, value)
                _ReturnSource = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' No range check: any Integer, including 0 or a negative, is stored and reported as given.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Year of Return", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ReturnYear")>
    Public Property ReturnYear() As Integer
        Get
            Return _ReturnYear
        End Get
        Set(ByVal value As Integer)
            If _ReturnYear <> value Then
                ValueChanged("ReturnYear", _ReturnYear, value)
                _ReturnYear = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter accepts any Integer, so 0 or 13 is stored unchanged; keeping the month within 1
    ''' to 12 is up to the caller.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Month (Value between 1-12)", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", ColumnName:="ReturnMonth")>
    Public Property ReturnMonth() As Integer
        Get
            Return _ReturnMonth
        End Get
        Set(ByVal value As Integer)
            If _ReturnMonth <> value Then
                ValueChanged("ReturnMonth", _ReturnMonth, value)
                _ReturnMonth = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Follows the same pattern as ReturnType with a two-character limit, and is likewise not
    ''' checked against the lookup list.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status, Ie A - ctive, I - nactive, P - aid, V - oid, etc", MaxLength:=2, DefaultValue:="('A')", NativeType:="varchar", ColumnName:="Status", LookupLink:="returnstatus")>
    Public Property Status() As String
        Get
            ' Calls Trim on the field on every read, so the field must hold a string, not Nothing,
            ' when read.
            Return _Status.Trim
        End Get
        Set(ByVal value As String)
            If _Status <> value Then
                ' Length is measured before trimming: "P" passes, "P  " throws, and the exception
                ' leaves the previous status in place with no ValueChanged call.
                If value.Length > 2 Then Throw New FENRIZALib.MaxLengthExceededException(value, 2, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("Status", _Status, value)
                _Status = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' money columns map to Decimal, whose equality ignores trailing zeros: setting 100.00 while
    ''' 100.0 is stored is treated as no change and skipped.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Gross Rental Receipts on the Tax Return", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="GrossReceipts")>
    Public Property GrossReceipts() As Decimal
        Get
            Return _GrossReceipts
        End Get
        Set(ByVal value As Decimal)
            ' Negative amounts are not rejected; unlike the night counts, none of the Currency
            ' setters checks the sign.
            If _GrossReceipts <> value Then
                ValueChanged("GrossReceipts", _GrossReceipts, value)
                _GrossReceipts = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter does not relate this to GrossReceipts; an exempt amount larger than the gross is
    ''' stored as given.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Exempt Rental Receipts", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="ExemptReceipts")>
    Public Property ExemptReceipts() As Decimal
        Get
            Return _ExemptReceipts
        End Get
        Set(ByVal value As Decimal)
            If _ExemptReceipts <> value Then
                ValueChanged("ExemptReceipts", _ExemptReceipts, value)
                _ExemptReceipts = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' TaxableReceipts is not computed from GrossReceipts minus ExemptReceipts here; each of the
    ''' three is set independently, so whoever sets one must keep the others consistent.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TaxableReceipts")>
    Public Property TaxableReceipts() As Decimal
        Get
            Return _TaxableReceipts
        End Get
        Set(ByVal value As Decimal)
            If _TaxableReceipts <> value Then
                ValueChanged("TaxableReceipts", _TaxableReceipts, value)
                _TaxableReceipts = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing in this setter reads OverrideTotalTaxDue or compares against a calculated amount;
    ''' any Decimal is accepted.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Tax Due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalTaxDue")>
    Public Property TotalTaxDue() As Decimal
        Get
            Return _TotalTaxDue
        End Get
        Set(ByVal value As Decimal)
            If _TotalTaxDue <> value Then
                ValueChanged("TotalTaxDue", _TotalTaxDue, value)
                _TotalTaxDue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; KeepCollectionAllowance is not consulted when this value is set.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Less Collection Allowance", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CollectionAllowance")>
    Public Property CollectionAllowance() As Decimal
        Get
            Return _CollectionAllowance
        End Get
        Set(ByVal value As Decimal)
            If _CollectionAllowance <> value Then
                ValueChanged("CollectionAllowance", _CollectionAllowance, value)
                _CollectionAllowance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given even when WaivePenalty is True; the setter does not zero it.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Plus any Penalities Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Penalty")>
    Public Property Penalty() As Decimal
        Get
            Return _Penalty
        End Get
        Set(ByVal value As Decimal)
            If _Penalty <> value Then
                ValueChanged("Penalty", _Penalty, value)
                _Penalty = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' As with Penalty, WaiveInterest has no effect on what this setter stores.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Any interest Amounts due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Interest")>
    Public Property Interest() As Decimal
        Get
            Return _Interest
        End Get
        Set(ByVal value As Decimal)
            If _Interest <> value Then
                ValueChanged("Interest", _Interest, value)
                _Interest = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The total is not summed from TotalTaxDue, CollectionAllowance, Penalty and Interest in this
    ''' setter; it keeps whatever value it is assigned.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Amount Due Line as of the AsOfDate", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalDue")>
    Public Property TotalDue() As Decimal
        Get
            Return _TotalDue
        End Get
        Set(ByVal value As Decimal)
            If _TotalDue <> value Then
                ValueChanged("TotalDue", _TotalDue, value)
                _TotalDue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The balance is held independently of TotalDue and TotalPaid; assigning TotalPaid does not
    ''' update it, so both must be set together.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Outstanding Balance for this return As of the last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Balance")>
    Public Property Balance() As Decimal
        Get
            Return _Balance
        End Get
        Set(ByVal value As Decimal)
            If _Balance <> value Then
                ValueChanged("Balance", _Balance, value)
                _Balance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as a plain total; the per-part paid amounts below are not added up here to produce
    ''' it.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money Applied to this return", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalPaid")>
    Public Property TotalPaid() As Decimal
        Get
            Return _TotalPaid
        End Get
        Set(ByVal value As Decimal)
            If _TotalPaid <> value Then
                ValueChanged("TotalPaid", _TotalPaid, value)
                _TotalPaid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' One of three paid components, with InterestPaid and PrincipalPaid; no setter enforces that
    ''' they add up to TotalPaid.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Amount of Penalty Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PenaltyPaid")>
    Public Property PenaltyPaid() As Decimal
        Get
            Return _PenaltyPaid
        End Get
        Set(ByVal value As Decimal)
            If _PenaltyPaid <> value Then
                ValueChanged("PenaltyPaid", _PenaltyPaid, value)
                _PenaltyPaid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Changes only this column; InterestBalance is not reduced when this is set.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Interest Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="InterestPaid")>
    Public Property InterestPaid() As Decimal
        Get
            Return _InterestPaid
        End Get
        Set(ByVal value As Decimal)
            If _InterestPaid <> value Then
                ValueChanged("InterestPaid", _InterestPaid, value)
                _InterestPaid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Independent of PrincipalBalance; setting one does not adjust the other.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Tax Paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PrincipalPaid")>
    Public Property PrincipalPaid() As Decimal
        Get
            Return _PrincipalPaid
        End Get
        Set(ByVal value As Decimal)
            If _PrincipalPaid <> value Then
                ValueChanged("PrincipalPaid", _PrincipalPaid, value)
                _PrincipalPaid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; no credit is created or adjusted by this setter.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Overpayment on this Return (Used for generating credits)", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="OverPaid")>
    Public Property OverPaid() As Decimal
        Get
            Return _OverPaid
        End Get
        Set(ByVal value As Decimal)
            If _OverPaid <> value Then
                ValueChanged("OverPaid", _OverPaid, value)
                _OverPaid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike OverPaid, a negative value here is as acceptable to the setter as a positive one,
    ''' since no sign check exists.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Overage or Shortage for this Return (If Paid off only)", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="OverShort")>
    Public Property OverShort() As Decimal
        Get
            Return _OverShort
        End Get
        Set(ByVal value As Decimal)
            If _OverShort <> value Then
                ValueChanged("OverShort", _OverShort, value)
                _OverShort = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Held separately from Penalty and PenaltyPaid; the setter does not compute one from the other
    ''' two.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Balance for Penalty as of Last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PenaltyBalance")>
    Public Property PenaltyBalance() As Decimal
        Get
            Return _PenaltyBalance
        End Get
        Set(ByVal value As Decimal)
            If _PenaltyBalance <> value Then
                ValueChanged("PenaltyBalance", _PenaltyBalance, value)
                _PenaltyBalance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set directly; it is not derived from Interest minus InterestPaid in this code.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Balance on Interest as of last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="InterestBalance")>
    Public Property InterestBalance() As Decimal
        Get
            Return _InterestBalance
        End Get
        Set(ByVal value As Decimal)
            If _InterestBalance <> value Then
                ValueChanged("InterestBalance", _InterestBalance, value)
                _InterestBalance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not computed from TotalTaxDue and PrincipalPaid here; the caller supplies the figure.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Outstanding Balance on the Principal as of last payment", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PrincipalBalance")>
    Public Property PrincipalBalance() As Decimal
        Get
            Return _PrincipalBalance
        End Get
        Set(ByVal value As Decimal)
            If _PrincipalBalance <> value Then
                ValueChanged("PrincipalBalance", _PrincipalBalance, value)
                _PrincipalBalance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' A bit column; MaxLength 1 is its byte size, and the setter does not check any of the amounts
    ''' against this flag.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Flag to indicate that this return is a Zero Balance or no Taxes Collected Return", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="ZeroBalanceReturn")>
    Public Property ZeroBalanceReturn() As Boolean
        Get
            Return _ZeroBalanceReturn
        End Get
        Set(ByVal value As Boolean)
            ' Boolean comparison means toggling True to False and back each produce their own
            ' ValueChanged call.
            If _ZeroBalanceReturn <> value Then
                ValueChanged("ZeroBalanceReturn", _ZeroBalanceReturn, value)
                _ZeroBalanceReturn = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting this flag does not clear Penalty or PenaltyBalance; only the flag column changes.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Determines if the Penalty should be waived or not", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="WaivePenalty")>
    Public Property WaivePenalty() As Boolean
        Get
            Return _WaivePenalty
        End Get
        Set(ByVal value As Boolean)
            If _WaivePenalty <> value Then
                ValueChanged("WaivePenalty", _WaivePenalty, value)
                _WaivePenalty = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only the flag is stored; Interest and InterestBalance keep their current values.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Determines if the Interest should be waived or not", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="WaiveInterest")>
    Public Property WaiveInterest() As Boolean
        Get
            Return _WaiveInterest
        End Get
        Set(ByVal value As Boolean)
            If _WaiveInterest <> value Then
                ValueChanged("WaiveInterest", _WaiveInterest, value)
                _WaiveInterest = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter records the choice only; CollectionAllowance is left as it is.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If set to true, will keep the collection allowance even if late", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="KeepCollectionAllowance")>
    Public Property KeepCollectionAllowance() As Boolean
        Get
            Return _KeepCollectionAllowance
        End Get
        Set(ByVal value As Boolean)
            If _KeepCollectionAllowance <> value Then
                ValueChanged("KeepCollectionAllowance", _KeepCollectionAllowance, value)
                _KeepCollectionAllowance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The rule in the description is not enforced by either this setter or TotalTaxDue's, which
    ''' accepts any Decimal.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="If on, allows the user to override the Total Tax Due (Still must be at or above the Calculated Amount)", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="OverrideTotalTaxDue")>
    Public Property OverrideTotalTaxDue() As Boolean
        Get
            Return _OverrideTotalTaxDue
        End Get
        Set(ByVal value As Boolean)
            If _OverrideTotalTaxDue <> value Then
                ValueChanged("OverrideTotalTaxDue", _OverrideTotalTaxDue, value)
                _OverrideTotalTaxDue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' DateTime is a value type, so this property cannot itself hold Nothing; assigning Nothing in
    ''' VB gives DateTime.MinValue, which is then compared and stored like any other date.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the return was last amended (Null if not amended)", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastAmendedDate")>
    Public Property LastAmendedDate() As DateTime
        Get
            Return _LastAmendedDate
        End Get
        Set(ByVal value As DateTime)
            If _LastAmendedDate <> value Then
                ValueChanged("LastAmendedDate", _LastAmendedDate, value)
                _LastAmendedDate = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unsigned:=True in the attribute is backed by the explicit check in the setter below, since
    ''' Integer itself allows negatives.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of Taxable Nights that were sold", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="TaxableNightsSold", Unsigned:=True)>
    Public Property TaxableNightsSold() As Integer
        Get
            Return _TaxableNightsSold
        End Get
        Set(ByVal value As Integer)
            If _TaxableNightsSold <> value Then
                ' Zero passes and negatives throw; the check sits after the equality guard and
                ' before ValueChanged, so -1 throws ApplicationException with the field unchanged
                ' and no change reported.
                If value < 0 Then Throw New ApplicationException("Value in column TaxableNightsSold in tblReturn cannot be negative")
                ValueChanged("TaxableNightsSold", _TaxableNightsSold, value)
                _TaxableNightsSold = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rule as TaxableNightsSold: zero and above are accepted, and the two counts are not
    ''' added or compared with each other here.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Count of Tax Exempot Nights Sold", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="TaxExemptNightsSold", Unsigned:=True)>
    Public Property TaxExemptNightsSold() As Integer
        Get
            Return _TaxExemptNightsSold
        End Get
        Set(ByVal value As Integer)
            If _TaxExemptNightsSold <> value Then
                ' Throws before ValueChanged, so a rejected count leaves both the field and the
                ' change notification untouched.
                If value < 0 Then Throw New ApplicationException("Value in column TaxExemptNightsSold in tblReturn cannot be negative")
                ValueChanged("TaxExemptNightsSold", _TaxExemptNightsSold, value)
                _TaxExemptNightsSold = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Kept apart from TaxableReceipts so the figure entered from the form and the system's figure
    ''' can differ; neither setter copies into the other.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Total Taxible Receipts", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTaxableReceipts")>
    Public Property CouponTaxableReceipts() As Decimal
        Get
            Return _CouponTaxableReceipts
        End Get
        Set(ByVal value As Decimal)
            If _CouponTaxableReceipts <> value Then
                ValueChanged("CouponTaxableReceipts", _CouponTaxableReceipts, value)
                _CouponTaxableReceipts = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored independently of CollectionAllowance; comparing the two is left to other code.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Less Collection Allowance", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponCollectionAllowance")>
    Public Property CouponCollectionAllowance() As Decimal
        Get
            Return _CouponCollectionAllowance
        End Get
        Set(ByVal value As Decimal)
            If _CouponCollectionAllowance <> value Then
                ValueChanged("CouponCollectionAllowance", _CouponCollectionAllowance, value)
                _CouponCollectionAllowance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' No link to TotalTaxDue: setting one does not change the other.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form)  Total Tax Due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTotalTaxDue")>
    Public Property CouponTotalTaxDue() As Decimal
        Get
            Return _CouponTotalTaxDue
        End Get
        Set(ByVal value As Decimal)
            If _CouponTotalTaxDue <> value Then
                ValueChanged("CouponTotalTaxDue", _CouponTotalTaxDue, value)
                _CouponTotalTaxDue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Separate from Penalty, so a penalty written on the form can be kept even when WaivePenalty
    ''' is True.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Plus any Penalities Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponPenalty")>
    Public Property CouponPenalty() As Decimal
        Get
            Return _CouponPenalty
        End Get
        Set(ByVal value As Decimal)
            If _CouponPenalty <> value Then
                ValueChanged("CouponPenalty", _CouponPenalty, value)
                _CouponPenalty = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Independent of Interest and of WaiveInterest.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Any interest Amounts due", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponInterest")>
    Public Property CouponInterest() As Decimal
        Get
            Return _CouponInterest
        End Get
        Set(ByVal value As Decimal)
            If _CouponInterest <> value Then
                ValueChanged("CouponInterest", _CouponInterest, value)
                _CouponInterest = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not summed from the other Coupon fields; it holds exactly what was assigned.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Entered (or As is on form) Total Amount Due Line", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="CouponTotalDue")>
    Public Property CouponTotalDue() As Decimal
        Get
            Return _CouponTotalDue
        End Get
        Set(ByVal value As Decimal)
            If _CouponTotalDue <> value Then
                ValueChanged("CouponTotalDue", _CouponTotalDue, value)
                _CouponTotalDue = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The setter does not look at Fee1Type, so an amount can be set while the type is blank.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of the Fee 1", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Amount")>
    Public Property Fee1Amount() As Decimal
        Get
            Return _Fee1Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee1Amount <> value Then
                ValueChanged("Fee1Amount", _Fee1Amount, value)
                _Fee1Amount = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the field without trimming; a value set through the setter is already
    ''' trimmed, so "LATE " is read back as "LATE".
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 1 Type Code (From tblFeetype)  Blank for no fee", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee1Type")>
    Public Property Fee1Type() As String
        Get
            Return _Fee1Type
        End Get
        Set(ByVal value As String)
            If _Fee1Type <> value Then
                ' Ten characters is checked before trimming, so a nine-letter code with two
                ' trailing spaces throws.
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("Fee1Type", _Fee1Type, value)
                _Fee1Type = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Fifty-character limit, measured before trimming, with the trimmed text stored.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee1Description")>
    Public Property Fee1Description() As String
        Get
            Return _Fee1Description
        End Get
        Set(ByVal value As String)
            If _Fee1Description <> value Then
                ' Note text with trailing spaces over 50 characters throws even if the trimmed
                ' text would fit; trimming the input first avoids that.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("Fee1Description", _Fee1Description, value)
                _Fee1Description = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Setting the paid amount does not reduce Fee1Balance; the two are set separately.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of money paid into Fee 1", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Paid")>
    Public Property Fee1Paid() As Decimal
        Get
            Return _Fee1Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee1Paid <> value Then
                ValueChanged("Fee1Paid", _Fee1Paid, value)
                _Fee1Paid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not derived from Fee1Amount minus Fee1Paid in this code; the caller keeps them consistent.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money in Fee1 still unpaid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Balance")>
    Public Property Fee1Balance() As Decimal
        Get
            Return _Fee1Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee1Balance <> value Then
                ValueChanged("Fee1Balance", _Fee1Balance, value)
                _Fee1Balance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The Fee2 properties repeat the Fee1 pattern field for field, with the same limits and no
    ''' shared state between the two fees.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of the Fee 2", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Amount")>
    Public Property Fee2Amount() As Decimal
        Get
            Return _Fee2Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee2Amount <> value Then
                ValueChanged("Fee2Amount", _Fee2Amount, value)
                _Fee2Amount = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ten-character limit checked before trimming, and no trimming on read, as with Fee1Type.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 2 Type Code (From tblFeetype) (Blank for no fee)", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee2Type")>
    Public Property Fee2Type() As String
        Get
            Return _Fee2Type
        End Get
        Set(ByVal value As String)
            If _Fee2Type <> value Then
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("Fee2Type", _Fee2Type, value)
                _Fee2Type = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same 50-character rule as Fee1Description; only the stored copy is trimmed.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee  2", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee2Description")>
    Public Property Fee2Description() As String
        Get
            Return _Fee2Description
        End Get
        Set(ByVal value As String)
            If _Fee2Description <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                ValueChanged("Fee2Description", _Fee2Description, value)
                _Fee2Description = value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' Stored as given; Fee2Balance is not adjusted.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of money paid into Fee 2", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Paid")>
    Public Property Fee2Paid() As Decimal
        Get
            Return _Fee2Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee2Paid <> value Then
                ValueChanged("Fee2Paid", _Fee2Paid, value)
                _Fee2Paid = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Set directly; it is not computed from Fee2Amount and Fee2Paid.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Money in Fee2 remaining ", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Balance")>
    Public Property Fee2Balance() As Decimal
        Get
            Return _Fee2Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee2Balance <> value Then
                ValueChanged("Fee2Balance", _Fee2Balance, value)
                _Fee2Balance = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the amount columns, this one is mapped to DbType.Decimal rather than Currency, and
    ''' MaxLength here is the SQL decimal storage size, not a digit count.
    ''' </summary>
    <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="Rate for the Return (not used!)", MaxLength:=9, DefaultValue:="((0.03))", NativeType:="decimal", ColumnName:="TaxRate")>
    Public Property TaxRate() As Decimal
        Get
            Return _TaxRate
        End Get
        Set(ByVal value As Decimal)
            ' Decimal equality again ignores trailing zeros, so reassigning the same rate with a
            ' different scale does not reach ValueChanged.
            If _TaxRate <> value Then
                ValueChanged("TaxRate", _TaxRate, value)
                _TaxRate = value
            End If
        End Set
    End Property
End Class
