' Adds database-mapped columns to the partial cReturn class, plus a separate holder for values
' tracked during an amend. Each property carries a DBColumn attribute with its column name, SQL
' type, size and default expression. A setter returns early when the new value equals the stored
' one. Otherwise it passes the name, old value and new value to ValueChanged and only then
' overwrites the backing field. String setters also throw MaxLengthExceededException for input
' longer than the column and store a trimmed copy. cReturnAmendsInProgressProperties is an
' unconnected field bag whose one method totals six amend deltas.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.Data.SqlClient
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Database
Imports FENRIZA.Excise.Database
Imports Flurl

Partial Public Class cReturn
    Inherits ExciseBaseDataItem

#Region " Data Properties "

    ''' <summary>
    ''' Maps to a bit column whose database default is 0. As with every property here, the getter
    ''' just returns the backing field, with no lookup or calculation.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="CalcEqualsActual")>
    Public Property CalcEqualsActual() As Boolean
        Get
            Return _CalcEqualsActual
        End Get
        Set(ByVal value As Boolean)
            ' The equality guard makes re-assigning the current value a no-op. For example,
            ' setting True when the field already holds True never reaches ValueChanged.
            If _CalcEqualsActual <> value Then
                ' ValueChanged is called while the field still holds the old value, so the old
                ' argument is genuine. If the assignment came first, both the old and new
                ' arguments would carry the new value.
                ValueChanged("CalcEqualsActual", _CalcEqualsActual, value)
                _CalcEqualsActual = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' SQL Server applies getdate() only when an insert leaves this column out. The setter itself
    ''' neither defaults nor validates the date.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date for Calculation of Values", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="AsOfDate")>
    Public Property AsOfDate() As Date
        Get
            Return _AsOfDate
        End Get
        Set(ByVal value As Date)
            ' Date comparison includes the time of day, so moving only the time still counts as a
            ' change and is reported.
            If _AsOfDate <> value Then
                ValueChanged("AsOfDate", _AsOfDate, value)
                _AsOfDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike most bit columns here, this one declares no database default, so its value is only
    ''' what gets written.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Credit taxes from this return to audit",
    MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="CreditAudit")>
    Public Property CreditAudit() As Boolean
        Get
            Return _CreditAudit
        End Get
        Set(ByVal value As Boolean)
            If _CreditAudit <> value Then
                ValueChanged("CreditAudit", _CreditAudit, value)
                _CreditAudit = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' The database default of 1 turns subaccount detail on for rows inserted without this column.
    ''' The setter applies no default of its own.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Turns on or off the use of subaccount detail for a return.",
     MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="UseSubAccountDetail")>
    Public Property UseSubAccountDetail() As Boolean
        Get
            Return _UseSubAccountDetail
        End Get
        Set(ByVal value As Boolean)
            If _UseSubAccountDetail <> value Then
                ValueChanged("UseSubAccountDetail", _UseSubAccountDetail, value)
                _UseSubAccountDetail = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The create and modify audit columns below are ordinary settable properties. None of these
    ''' setters fills them in or stops a creation value from being changed later. The user ID
    ''' columns default to 0 in the database.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID That created this row",
     MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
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
    ''' With getdate() as the default, a row inserted without this column takes the database
    ''' server's clock, not the client's.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of Row Creation",
     MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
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
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that was modified",
     MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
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
    ''' As with CreateDate, changing only the time portion counts as a change.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the row was last modified",
     MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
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
    ''' <summary>
    ''' Defaults to 1 in the database, the opposite of CalcEqualsActual's 0. An insert that omits
    ''' both columns therefore stores True here and False there.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="MailInPayment")>
    Public Property MailInPayment() As Boolean
        Get
            Return _MailInPayment
        End Get
        Set(ByVal value As Boolean)
            If _MailInPayment <> value Then
                ValueChanged("MailInPayment", _MailInPayment, value)
                _MailInPayment = value
            End If
        End Set
    End Property


#End Region

    ''' <summary>
    ''' Integer with no database default and no range check, so zero or negative counts are accepted
    ''' as given.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="NightsRented")>
    Public Property NightsRented() As Integer
        Get
            Return _NightsRented
        End Get
        Set(ByVal value As Integer)
            If _NightsRented <> value Then
                ValueChanged("NightsRented", _NightsRented, value)
                _NightsRented = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This flag and ReturnLockedFromTaxEdit are plain stored values. No setter in this file reads
    ''' either flag, so other properties can still be changed through these setters while a lock is
    ''' set.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ReturnLockedFromTaxPayer")>
    Public Property ReturnLockedFromTaxPayer() As Boolean
        Get
            Return _ReturnLockedFromTaxPayer
        End Get
        Set(ByVal value As Boolean)
            If _ReturnLockedFromTaxPayer <> value Then
                ValueChanged("ReturnLockedFromTaxPayer", _ReturnLockedFromTaxPayer, value)
                _ReturnLockedFromTaxPayer = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Held as a Decimal in a money column, which keeps four decimal places. This setter does no
    ''' rounding, so any extra digits remain in memory.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="RewardPoints")>
    Public Property RewardPoints() As Decimal
        Get
            Return _RewardPoints
        End Get
        Set(ByVal value As Decimal)
            If _RewardPoints <> value Then
                ValueChanged("RewardPoints", _RewardPoints, value)
                _RewardPoints = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A separate column from AsOfDate, with no database default. Nothing here relates the two, so
    ''' setting one leaves the other untouched.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="AsOfDateOverride")>
    Public Property AsOfDateOverride() As Date
        Get
            Return _AsOfDateOverride
        End Get
        Set(ByVal value As Date)
            If _AsOfDateOverride <> value Then
                ValueChanged("AsOfDateOverride", _AsOfDateOverride, value)
                _AsOfDateOverride = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fee slots 3 through 6 each use the same five columns: Amount, Type, Description, Paid and
    ''' Balance. They are independent setters, so Balance is not derived here. For example, setting
    ''' Fee3Amount to 50 and Fee3Paid to 20 leaves Fee3Balance unchanged until it is assigned 30
    ''' explicitly.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Amount")>
    Public Property Fee3Amount() As Decimal
        Get
            Return _Fee3Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee3Amount <> value Then
                ValueChanged("Fee3Amount", _Fee3Amount, value)
                _Fee3Amount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The 10-character width appears both in the attribute and in the setter check below, so the
    ''' two numbers have to stay in step if the column changes.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Type")>
    Public Property Fee3Type() As String
        Get
            Return _Fee3Type
        End Get
        Set(ByVal value As String)
            ' The comparison uses the untrimmed input. A value that differs only by surrounding
            ' spaces, such as "AB " against a stored "AB", counts as a change even though the
            ' stored result ends up identical.
            If _Fee3Type <> value Then
                ' Length is checked before trimming, so "ABCDEFGHIJ " (11 characters) throws even
                ' though it would fit after Trim. The value must not be Nothing once it differs
                ' from the stored text, because reading Length on Nothing raises
                ' NullReferenceException.
                If value.Length > 10 Then
                    ' The exception carries the rejected value, the limit, the table name from
                    ' GetTableName and the setter's own method name via reflection (set_Fee3Type),
                    ' so the error names the rejecting property.
                    Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ' ValueChanged receives the raw input while the field receives the trimmed text,
                ' so the reported new value can carry spaces the stored value lacks.
                ValueChanged("Fee3Type", _Fee3Type, value)
                _Fee3Type = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as Fee3Type with a 50-character limit. A 51-character input throws before
    ''' anything is reported or stored.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Description")>
    Public Property Fee3Description() As String
        Get
            Return _Fee3Description
        End Get
        Set(ByVal value As String)
            If _Fee3Description <> value Then
                If value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee3Description", _Fee3Description, value)
                _Fee3Description = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Paid and Balance in each fee slot default to 0 in the database. They accept any Decimal,
    ''' including negatives, and are not checked against the slot's Amount.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Paid")>
    Public Property Fee3Paid() As Decimal
        Get
            Return _Fee3Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee3Paid <> value Then
                ValueChanged("Fee3Paid", _Fee3Paid, value)
                _Fee3Paid = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Balance")>
    Public Property Fee3Balance() As Decimal
        Get
            Return _Fee3Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee3Balance <> value Then
                ValueChanged("Fee3Balance", _Fee3Balance, value)
                _Fee3Balance = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fee4 repeats Fee3's columns and limits exactly, so any change to the fee slot layout has to
    ''' be repeated in each of the four blocks.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Amount")>
    Public Property Fee4Amount() As Decimal
        Get
            Return _Fee4Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee4Amount <> value Then
                ValueChanged("Fee4Amount", _Fee4Amount, value)
                _Fee4Amount = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Type")>
    Public Property Fee4Type() As String
        Get
            Return _Fee4Type
        End Get
        Set(ByVal value As String)
            If _Fee4Type <> value Then
                If value.Length > 10 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee4Type", _Fee4Type, value)
                _Fee4Type = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Description")>
    Public Property Fee4Description() As String
        Get
            Return _Fee4Description
        End Get
        Set(ByVal value As String)
            If _Fee4Description <> value Then
                If value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee4Description", _Fee4Description, value)
                _Fee4Description = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Paid")>
    Public Property Fee4Paid() As Decimal
        Get
            Return _Fee4Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee4Paid <> value Then
                ValueChanged("Fee4Paid", _Fee4Paid, value)
                _Fee4Paid = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Balance")>
    Public Property Fee4Balance() As Decimal
        Get
            Return _Fee4Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee4Balance <> value Then
                ValueChanged("Fee4Balance", _Fee4Balance, value)
                _Fee4Balance = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fee5 follows the same five-column layout, with the same 10 and 50 character limits on Type
    ''' and Description.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Amount")>
    Public Property Fee5Amount() As Decimal
        Get
            Return _Fee5Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee5Amount <> value Then
                ValueChanged("Fee5Amount", _Fee5Amount, value)
                _Fee5Amount = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Type")>
    Public Property Fee5Type() As String
        Get
            Return _Fee5Type
        End Get
        Set(ByVal value As String)
            If _Fee5Type <> value Then
                If value.Length > 10 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee5Type", _Fee5Type, value)
                _Fee5Type = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Description")>
    Public Property Fee5Description() As String
        Get
            Return _Fee5Description
        End Get
        Set(ByVal value As String)
            If _Fee5Description <> value Then
                If value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee5Description", _Fee5Description, value)
                _Fee5Description = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Paid")>
    Public Property Fee5Paid() As Decimal
        Get
            Return _Fee5Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee5Paid <> value Then
                ValueChanged("Fee5Paid", _Fee5Paid, value)
                _Fee5Paid = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Balance")>
    Public Property Fee5Balance() As Decimal
        Get
            Return _Fee5Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee5Balance <> value Then
                ValueChanged("Fee5Balance", _Fee5Balance, value)
                _Fee5Balance = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Fee6 is the last fee slot declared here and behaves identically to slots 3 to 5.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Amount")>
    Public Property Fee6Amount() As Decimal
        Get
            Return _Fee6Amount
        End Get
        Set(ByVal value As Decimal)
            If _Fee6Amount <> value Then
                ValueChanged("Fee6Amount", _Fee6Amount, value)
                _Fee6Amount = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Type")>
    Public Property Fee6Type() As String
        Get
            Return _Fee6Type
        End Get
        Set(ByVal value As String)
            If _Fee6Type <> value Then
                If value.Length > 10 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee6Type", _Fee6Type, value)
                _Fee6Type = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Description")>
    Public Property Fee6Description() As String
        Get
            Return _Fee6Description
        End Get
        Set(ByVal value As String)
            If _Fee6Description <> value Then
                If value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee6Description", _Fee6Description, value)
                _Fee6Description = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Paid")>
    Public Property Fee6Paid() As Decimal
        Get
            Return _Fee6Paid
        End Get
        Set(ByVal value As Decimal)
            If _Fee6Paid <> value Then
                ValueChanged("Fee6Paid", _Fee6Paid, value)
                _Fee6Paid = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Balance")>
    Public Property Fee6Balance() As Decimal
        Get
            Return _Fee6Balance
        End Get
        Set(ByVal value As Decimal)
            If _Fee6Balance <> value Then
                ValueChanged("Fee6Balance", _Fee6Balance, value)
                _Fee6Balance = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike AsOfDate, this column has no database default, so the database supplies nothing when
    ''' it is omitted.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="BTReturnDueDate")>
    Public Property BTReturnDueDate() As Date
        Get
            Return _BTReturnDueDate
        End Get
        Set(ByVal value As Date)
            If _BTReturnDueDate <> value Then
                ValueChanged("BTReturnDueDate", _BTReturnDueDate, value)
                _BTReturnDueDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Uses a general decimal column rather than money, defaulting to 0.0. The setter keeps full
    ''' Decimal precision and accepts 0 or negative multipliers.
    ''' </summary>
    <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="", MaxLength:=9, DefaultValue:="((0.0))", NativeType:="decimal", ColumnName:="BTLincenseYearMultipler")>
    Public Property BTLincenseYearMultipler() As Decimal
        Get
            Return _BTLincenseYearMultipler
        End Get
        Set(ByVal value As Decimal)
            If _BTLincenseYearMultipler <> value Then
                ValueChanged("BTLincenseYearMultipler", _BTLincenseYearMultipler, value)
                _BTLincenseYearMultipler = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer column defaulting to 0. The setter accepts any integer and does not limit it to 0
    ''' and 1.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OtherPartyAlsoFilingGrossReceipts")>
    Public Property OtherPartyAlsoFilingGrossReceipts() As Integer
        Get
            Return _OtherPartyAlsoFilingGrossReceipts
        End Get
        Set(ByVal value As Integer)
            If _OtherPartyAlsoFilingGrossReceipts <> value Then
                ValueChanged("OtherPartyAlsoFilingGrossReceipts", _OtherPartyAlsoFilingGrossReceipts, value)
                _OtherPartyAlsoFilingGrossReceipts = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like ReturnLockedFromTaxPayer, this flag is stored only and is not consulted by any setter
    ''' in this file.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ReturnLockedFromTaxEdit")>
    Public Property ReturnLockedFromTaxEdit() As Boolean
        Get
            Return _ReturnLockedFromTaxEdit
        End Get
        Set(ByVal value As Boolean)
            If _ReturnLockedFromTaxEdit <> value Then
                ValueChanged("ReturnLockedFromTaxEdit", _ReturnLockedFromTaxEdit, value)
                _ReturnLockedFromTaxEdit = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer with no database default and no check, handled the same way as NightsRented.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="OnLineBookings")>
    Public Property OnLineBookings() As Integer
        Get
            Return _OnLineBookings
        End Get
        Set(ByVal value As Integer)
            If _OnLineBookings <> value Then
                ValueChanged("OnLineBookings", _OnLineBookings, value)
                _OnLineBookings = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 0. The setter does not count subaccounts itself, so the value is only what a
    ''' caller assigns.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="SubAccountsActiveWhenSubmitted")>
    Public Property SubAccountsActiveWhenSubmitted() As Integer
        Get
            Return _SubAccountsActiveWhenSubmitted
        End Get
        Set(ByVal value As Integer)
            If _SubAccountsActiveWhenSubmitted <> value Then
                ValueChanged("SubAccountsActiveWhenSubmitted", _SubAccountsActiveWhenSubmitted, value)
                _SubAccountsActiveWhenSubmitted = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The three cashier text columns share a 255-character limit that is checked before trimming,
    ''' as with the fee types.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierLocation")>
    Public Property CashierLocation() As String
        Get
            Return _CashierLocation
        End Get
        Set(ByVal value As String)
            If _CashierLocation <> value Then
                If value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 255, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("CashierLocation", _CashierLocation, value)
                _CashierLocation = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierAccountNumber")>
    Public Property CashierAccountNumber() As String
        Get
            Return _CashierAccountNumber
        End Get
        Set(ByVal value As String)
            If _CashierAccountNumber <> value Then
                If value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 255, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("CashierAccountNumber", _CashierAccountNumber, value)
                _CashierAccountNumber = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="CashierPaidBy")>
    Public Property CashierPaidBy() As String
        Get
            Return _CashierPaidBy
        End Get
        Set(ByVal value As String)
            If _CashierPaidBy <> value Then
                If value.Length > 255 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 255, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("CashierPaidBy", _CashierPaidBy, value)
                _CashierPaidBy = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' This column allows 250 characters, not the 255 of the cashier fields above. The attribute
    ''' and the check below both say 250 and must agree.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="ConversionFlags")>
    Public Property ConversionFlags() As String
        Get
            Return _ConversionFlags
        End Get
        Set(ByVal value As String)
            If _ConversionFlags <> value Then
                If value.Length > 250 Then
                    Throw New FENRIZALib.MaxLengthExceededException(value, 250, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                End If
                ValueChanged("ConversionFlags", _ConversionFlags, value)
                _ConversionFlags = value.Trim()
            End If
        End Set
    End Property
End Class

''' <summary>
''' Plain holder for values tracked during an amend. Every field is public and mutable, the
''' constructor assigns nothing, and nothing in this class refers back to cReturn.
''' </summary>
Public Class cReturnAmendsInProgressProperties
    ''' <summary>
    ''' Shared constant readable without an instance. Nothing inside this class uses it.
    ''' </summary>
    Public Const cStartOfAmendProcess As String = "StartOfAmendProcess"
    Public amendingReturnStatus As String
    'the closing or amending return
    Public amendingReturnId As Integer
    ''' <summary>
    ''' Free-form string. The class does not restrict which values it holds.
    ''' </summary>
    Public amendingUpDown As String
    Public amendingAmountPaidEqualsAmountDue As Boolean
    ''' <summary>
    ''' The delta fields keep their sign, so a negative delta lowers the total returned by
    ''' GetDeltaDollars.
    ''' </summary>
    Public amendDeltaTax As Decimal
    Public amendDeltaPenalty As Decimal
    Public amendDeltaInterest As Decimal
    ''' <summary>
    ''' Stays at DateTime.MinValue until assigned, because the constructor sets nothing.
    ''' </summary>
    Public amendingStopTime As DateTime
    ''' <summary>
    ''' amendDownPartialAmountReduced, amendExpectedTotalDue and amendBalanceBeforeAmend are left
    ''' out of GetDeltaDollars, so changing them never changes that total.
    ''' </summary>
    Public amendDownPartialAmountReduced As Decimal
    Public amendExpectedTotalDue As Decimal
    ''' <summary>
    ''' Defaults to False because the constructor leaves it unset.
    ''' </summary>
    Public amndEnableTheAmendCode As Boolean
    Public amendBalanceBeforeAmend As Decimal
    Public amendDeltaFee1Amount As Decimal
    Public amendDeltaFee2Amount As Decimal
    Public amendDeltaFee3Amount As Decimal

    ''' <summary>
    ''' The before and after allowance values are stored separately, and this class never computes
    ''' their difference.
    ''' </summary>
    Public collectionAllowanceBeforeAmend As Decimal
    Public collectionAllowanceAfterAmend As Decimal

    ''' <summary>
    ''' Empty constructor, so fields start at the language defaults: 0 for numbers, False for
    ''' Booleans, Nothing for strings and DateTime.MinValue for the date.
    ''' </summary>
    Public Sub New()

    End Sub
    '''<summary>
    ''' Collection Allowance will never have an impact on delta dollars, so it is not included
    ''' </summary>
    Public Function GetDeltaDollars() As Decimal
        ' Adds the tax, penalty and interest deltas plus the first three fee deltas. For example,
        ' tax 100, penalty 10, interest 5 and fee deltas 0, 0 and 2.50 give 117.50, with no
        ' rounding beyond Decimal arithmetic.
        Return amendDeltaTax + amendDeltaPenalty + amendDeltaInterest +
        amendDeltaFee1Amount + amendDeltaFee2Amount + amendDeltaFee3Amount
    End Function
End Class
