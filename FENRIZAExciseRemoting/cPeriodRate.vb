' Holds one tax period's settings row and derives values from it. FirstDayInMonth turns ReturnYear
' and ReturnMonth into a date, and PerDiemInterestRate passes that date to the interest day-count
' setting. The two custom rate properties start from either the stored TaxRatePercentage or a
' tblPeriodRate query. When the EnableTblPeriodRatePhysicalBusinessLocation setting allows it,
' they then look up a rate tied to an account's rental property through
' tblPeriodRatePhysicalBusinessLocator. Each database lookup opens and closes its own connection
' from _DB, and each column setter reports a real change to ValueChanged before storing it.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports FENRIZA
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Per-month return settings row from tblPeriodRate. Each row is identified by ReturnYear and
''' ReturnMonth, and the district rate lookups below can return a district rate in place of its
''' stored TaxRatePercentage for a given account.
''' </summary>
<Serializable, FENRIZATableInfo("tblPeriodRate", "Holds Interest Rates, Penalty and Allowance Amounts, And other per Return Period Settings", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPeriodRate", CollectionClassName:="cPeriodRates", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPeriodRate
    Inherits ExciseBaseDataItem

    Private _PeriodRateID As Integer = 0
    Private _ReturnPeriod As Integer = 0
    ''' <summary>
    ''' _ReturnMonth and _ReturnYear start at 0, and New Date rejects year 0 and month 0, so
    ''' FirstDayInMonth and PerDiemInterestRate throw until both hold a real period.
    ''' </summary>
    Private _ReturnMonth As Integer = 0
    Private _ReturnYear As Integer = 0
    Private _DueDate As Date = Date.MinValue
    Private _TaxRatePercentage As Double = 0.0
    Private _MinimumPenalty As Decimal = 0D
    Private _PenaltyPercentage As Double = 0.0
    Private _InterestRateAnnual As Double = 0.0
    Private _AllowanceRatePercent As Double = 0.0
    Private _AllowanceMaxAmount As Decimal = 0D
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Date.MinValue
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Date.MinValue

    ''' <summary>
    ''' Throws ArgumentOutOfRangeException when ReturnMonth is outside 1 to 12 or ReturnYear is
    ''' outside 1 to 9999; the time part is always midnight.
    ''' </summary>
    Public ReadOnly Property FirstDayInMonth As Date
        Get
            ' Builds the first day of ReturnMonth in ReturnYear, so month 3 gives March 1 of ReturnYear.
            ' The result does not depend on the current culture's date order.
            Return New Date(ReturnYear, ReturnMonth, 1)
        End Get
    End Property

    ''' <summary>
    ''' Turns the annual percentage into a daily fraction. It divides by 100, divides by the day
    ''' count the settings give for the period's first day, rounds the Double to the configured
    ''' places with midpoints away from zero, and only then converts to Decimal. With
    ''' InterestRateAnnual 10, a 365-day year and 6 places, 10 / 100 / 365 = 0.000273972... rounds
    ''' to 0.000274.
    ''' </summary>
    Public ReadOnly Property PerDiemInterestRate As Decimal
        Get
            Return CDec(Math.Round(InterestRateAnnual / 100.0 / GlobalClass.Settings.InterestDaysInYear(FirstDayInMonth), GlobalClass.Settings.InterestPerDiemRoundPlaces, MidpointRounding.AwayFromZero))
        End Get
    End Property

    ''' <summary>
    ''' Runs the given SQL text on a new connection and reads every row, so the TaxRatePercentage of
    ''' the last row wins. No rows gives 0.0. A value Double.TryParse rejects, including a database
    ''' null read as an empty string, sets the result to 0.0 for that row. The query must return a
    ''' column named TaxRatePercentage, or the reader's name lookup throws.
    ''' </summary>
    Public Function GetDistrictTaxRatePercentage(sql As String) As Double
        Dim L_DistrictTaxRatePercetage As Double = 0.0


        Using sqlConn As New SqlClient.SqlConnection(_DB.GetConnectionStringFull())

            sqlConn.Open()
            Using sqlComm As SqlClient.SqlCommand = sqlConn.CreateCommand()

                sqlComm.CommandText = sql
                Using sdr As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
                    If sdr.HasRows Then
                        Dim sValue As String
                        While sdr.Read()
                            sValue = sdr("TaxRatePercentage").ToString
                            Double.TryParse(sValue, L_DistrictTaxRatePercetage)
                        End While
                    End If
                End Using

            End Using
        End Using


        Return L_DistrictTaxRatePercetage
    End Function

    ''' <summary>
    ''' Rate for the given year and month, optionally replaced by the account's district rate.
    ''' The ReturnYear and ReturnMonth parameters hide the properties of the same name. The
    ''' period query and the fee start check below both use the parameters.
    ''' </summary>
    Default Public ReadOnly Property TaxRatePercentageCustom(AccountID As Integer, ReturnYear As Integer, ReturnMonth As Integer) As Double
        Get
            ' Starts at 0.0. When the district lookup is enabled, a missing tblPeriodRate row for
            ' the requested period plus no usable district rate return 0.0, not this instance's
            ' stored TaxRatePercentage.
            Dim ret = 0.0
            ' The setting is read again on every access and is compared below only as text.
            Dim SettingEnableTblPeriodRatePhysicalBusinessLocation = GlobalClass.Settings.GetSettingValue("EnableTblPeriodRatePhysicalBusinessLocation")

            ' Any value beginning with f or F, such as False, returns this instance's stored
            ' TaxRatePercentage without touching the database, whatever year and month were passed
            ' in.
            If SettingEnableTblPeriodRatePhysicalBusinessLocation.ToLower().StartsWith("f") Then '' setting use is false
                ret = TaxRatePercentage
                Return ret
            Else
                ' 0 also disables the lookup. Every other value, including an empty string, goes
                ' on to the queries below.
                If SettingEnableTblPeriodRatePhysicalBusinessLocation = "0" Then '' setting use is false
                    ret = TaxRatePercentage
                    Return ret
                End If
            End If

            Dim sTaxRatePercentage As String = String.Empty
            Using sqlConn As New SqlClient.SqlConnection(_DB.GetConnectionStringFull())


                sqlConn.Open()
                Using sqlComm As SqlClient.SqlCommand = sqlConn.CreateCommand()
                    ' top(1) has no ORDER BY, so when several rows share a year and month, SQL
                    ' Server decides which one is read. No row leaves ret at 0.0, and an
                    ' unparsable value sets it to 0.0.
                    sqlComm.CommandText = "Select top(1) TaxRatePercentage from tblPeriodRate (nolock) where returnyear=@ReturnYear and returnmonth=@ReturnMonth "
                    sqlComm.Parameters.AddWithValue("@ReturnYear", ReturnYear)
                    sqlComm.Parameters.AddWithValue("@ReturnMonth", ReturnMonth)
                    Using sdr As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
                        If sdr.HasRows Then
                            While sdr.Read()
                                sTaxRatePercentage = sdr("TaxRatePercentage").ToString
                                Double.TryParse(sTaxRatePercentage, ret)
                            End While
                        End If
                    End Using

                End Using
            End Using

            ' An AccountID of 0 skips the district lookup, so the result is the tblPeriodRate
            ' value read above.
            If AccountID <> 0 Then

                ' Only 1 or a value starting with t or T enables the district lookup. A value such
                ' as yes passes the first check but stops here, leaving the period value.
                If SettingEnableTblPeriodRatePhysicalBusinessLocation = "1" Or SettingEnableTblPeriodRatePhysicalBusinessLocation.ToLower().StartsWith("t") Then
                    Dim L_TaxRatePercentage As Double = 0.0

                    ' Seeded with the stored rate, but Double.TryParse overwrites it on every row,
                    ' with 0.0 when the text does not parse.
                    Dim CorrectTaxRatePercentage = TaxRatePercentage
                    Dim FeeStartDate As String

                    ' Joins the account to its rental properties and their active locator rows,
                    ' ordered by FeeStartDate ascending so the loop sees the earliest start first.
                    ' An account with several rental properties contributes rows for each of them
                    ' into the same ordering.
                    Dim sql = "select bl.TaxRatePercentage, bl.FeeStartDate, bl.PhysicalBusinessLocatorCode , isnull(rp.FirstRentalDateActivity, '') as rpFirstRentalDateActivity, 
							isnull(a.FirstRentalDateActivity,'') as aFirstRentalDateActivity,
                            isnull(a.CreateDate,'') as aCreateDate
                            From tblAccount a (nolock)  
                            inner Join tblRentalProperty rp (nolock)
                           On a.accountid = rp.accountid
                            inner Join tblPeriodRatePhysicalBusinessLocator bl (nolock) 
                            On rp.PhysicalBusinessLocatorCode = bl.PhysicalBusinessLocatorCode
							where bl.active = 1 And a.accountid = @AccountID
                            order by bl.FeeStartDate "

                    Using sqlConn As New SqlClient.SqlConnection(_DB.GetConnectionStringFull())


                        sqlConn.Open()
                        Using sqlComm As SqlClient.SqlCommand = sqlConn.CreateCommand()
                            sqlComm.CommandText = sql
                            sqlComm.Parameters.AddWithValue("@AccountID", AccountID)
                            Using sdr As SqlClient.SqlDataReader = sqlComm.ExecuteReader()
                                If sdr.HasRows Then
                                    Dim sValue As String
                                    While sdr.Read()
                                        sTaxRatePercentage = sdr("TaxRatePercentage").ToString

                                        sValue = sTaxRatePercentage
                                        Double.TryParse(sValue, CorrectTaxRatePercentage)

                                        ' The first row with a non-zero rate seeds the result. A
                                        ' district rate is therefore returned even when every
                                        ' FeeStartDate falls after the requested month's end.
                                        If L_TaxRatePercentage = 0.0 Then
                                            L_TaxRatePercentage = CorrectTaxRatePercentage
                                        End If

                                        ' Month end of the requested return month. Month 1
                                        ' gives the first of month 2, minus one day, which is
                                        ' the 31st. ReturnMonth outside 1-12 or ReturnYear 0
                                        ' makes New Date throw.
                                        Dim oEffectiveYearDate = New Date(ReturnYear, ReturnMonth, 1)

                                        oEffectiveYearDate = oEffectiveYearDate.AddMonths(1)
                                        '' set to last day of previous month
                                        Dim EffectiveDate = oEffectiveYearDate.AddDays(-1)

                                        FeeStartDate = sdr("FeeStartDate").ToString
                                        Dim dFeeStartDate As Date
                                        ' A null FeeStartDate arrives as an empty string, fails to
                                        ' parse and leaves Date.MinValue, which always passes the
                                        ' comparison below.
                                        Date.TryParse(FeeStartDate, dFeeStartDate)

                                        ' Rows arrive in FeeStartDate order, so the last row
                                        ' starting on or before the month end wins. Take a 3.5 row
                                        ' starting January 1 and a 4.0 row starting July 1 of the
                                        ' same year. A June return ends June 30 and gives 3.5,
                                        ' while a July return ends July 31 and gives 4.0.
                                        If EffectiveDate.Date >= dFeeStartDate.Date Then

                                            L_TaxRatePercentage = CorrectTaxRatePercentage
                                        End If


                                    End While
                                End If
                            End Using

                        End Using
                    End Using

                    ' A district rate of 0.0 cannot replace the period value.
                    If L_TaxRatePercentage <> 0 Then
                        ret = L_TaxRatePercentage
                    End If

                End If

            End If

            Return ret
        End Get
    End Property

    ''' <summary>
    ''' Uses the database object's CurrentAccountId instead of a parameter, and takes the stored
    ''' TaxRatePercentage as its base rather than querying tblPeriodRate.
    ''' </summary>
    Public ReadOnly Property TaxRatePercentageCustomOldWay() As Double
        Get
            Dim L_TaxRatePercentage As Double = Me.TaxRatePercentage


            If _DB.CurrentAccountId = 0 Then
                Return L_TaxRatePercentage
            End If

            Dim SettingEnableTblPeriodRatePhysicalBusinessLocation = GlobalClass.Settings.GetSettingValue("EnableTblPeriodRatePhysicalBusinessLocation")

            ' Unlike TaxRatePercentageCustom, only 1 or a t-prefixed value enables the lookup
            ' here; an empty or any other value returns the stored rate.
            If SettingEnableTblPeriodRatePhysicalBusinessLocation = "1" Or SettingEnableTblPeriodRatePhysicalBusinessLocation.ToLower().StartsWith("t") Then
                Dim L_DistrictTaxRatePercetage As Double = 0.0

                ' Also requires status A on both the account and the rental property and a
                ' non-empty locator code. top(1) without ORDER BY picks one row when several
                ' match. The account ID is inserted as integer text.
                Dim sSQL = "SELECT top(1) bl.[TaxRatePercentage] 
                            From tblAccount a (nolock)  
                            inner join tblRentalProperty rp (nolock)
                           on a.accountid = rp.accountid
                            inner Join tblPeriodRatePhysicalBusinessLocator bl (nolock) 
                            On rp.PhysicalBusinessLocatorCode = bl.PhysicalBusinessLocatorCode
                            where a.accountid = __accountid__ And a.status ='A' And rp.status ='A' and bl.Active=1 and isnull(rp.PhysicalBusinessLocatorCode,'') <> ''  ".Replace("__accountid__", _DB.CurrentAccountId.ToString)

                L_DistrictTaxRatePercetage = GetDistrictTaxRatePercentage(sSQL)
                ' A result of 0.0, from no row or an unparsable value, keeps the stored rate.
                If L_DistrictTaxRatePercetage <> 0.0 Then
                    L_TaxRatePercentage = L_DistrictTaxRatePercetage

                End If
            End If
            Return L_TaxRatePercentage
        End Get
    End Property
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Will return nothing if not attached to a collection
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Bindable(False), ListBindable(False)>
    Public Overridable ReadOnly Property ParentPeriodRates() As cPeriodRates
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Shares _PeriodRateID with PeriodRateID, but this setter skips ValueChanged, so a change made
    ''' through ID is not reported the way a change through PeriodRateID is.
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            Return _PeriodRateID
        End Get
        Set(value As Integer)
            _PeriodRateID = value
        End Set
    End Property

    ''' <summary>
    ''' Primary ID Key for the Period Rate Table
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary ID Key for the Period Rate Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PeriodRateID")>
    Public Property PeriodRateID() As Integer
        Get
            Return _PeriodRateID
        End Get
        Set(ByVal value As Integer)
            ' Every setter here follows one pattern: an equal value is ignored, otherwise
            ' ValueChanged receives the column name, old value and new value before the field is
            ' overwritten.
            If _PeriodRateID <> value Then
                ValueChanged("PeriodRateID", _PeriodRateID, value)
                _PeriodRateID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Period in the format of yyyymm
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Period in the format of yyyymm", MaxLength:=4, DefaultValue:="((200001))", NativeType:="int", ColumnName:="ReturnPeriod")>
    Public Property ReturnPeriod() As Integer
        Get
            Return _ReturnPeriod
        End Get
        Set(ByVal value As Integer)
            ' Nothing in this class keeps ReturnPeriod in step with ReturnYear and ReturnMonth;
            ' setting one leaves the others as they were.
            If _ReturnPeriod <> value Then
                ValueChanged("ReturnPeriod", _ReturnPeriod, value)
                _ReturnPeriod = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Month Number 1-12
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Month Number 1-12", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnMonth")>
    Public Property ReturnMonth() As Integer
        Get
            Return _ReturnMonth
        End Get
        Set(ByVal value As Integer)
            ' The 1 to 12 range is not checked here. An out-of-range month is stored and only
            ' fails once FirstDayInMonth builds a date from it.
            If _ReturnMonth <> value Then
                ValueChanged("ReturnMonth", _ReturnMonth, value)
                _ReturnMonth = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Four digit Year of the Period
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Four digit Year of the Period", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnYear")>
    Public Property ReturnYear() As Integer
        Get
            Return _ReturnYear
        End Get
        Set(ByVal value As Integer)
            ' FirstDayInMonth and PerDiemInterestRate use this stored year, while
            ' TaxRatePercentageCustom uses its own year argument.
            If _ReturnYear <> value Then
                ValueChanged("ReturnYear", _ReturnYear, value)
                _ReturnYear = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Due Date (Usually the 20th of the next month)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Due Date (Usually the 20th of the next month)", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="DueDate")>
    Public Property DueDate() As Date
        Get
            Return _DueDate
        End Get
        Set(ByVal value As Date)
            ' Date equality includes the time part, so the same day with a different time counts
            ' as a change.
            If _DueDate <> value Then
                ValueChanged("DueDate", _DueDate, value)
                _DueDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tax Rate Percentage for this period Ie 3.0 is 3%
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Double, PrimaryKey:=False, Description:="Tax Rate Percentage for this period Ie 3.0 is 3%", MaxLength:=8, DefaultValue:="((3.0))", NativeType:="float", ColumnName:="TaxRatePercentage")>
    Public Property TaxRatePercentage() As Double
        Get
            Return _TaxRatePercentage
        End Get
        Set(ByVal value As Double)
            ' Returned as is by TaxRatePercentageCustom when the setting is off, and by
            ' TaxRatePercentageCustomOldWay when no district rate applies.
            If _TaxRatePercentage <> value Then
                ValueChanged("TaxRatePercentage", _TaxRatePercentage, value)
                _TaxRatePercentage = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Maximum Penalty if past due.  it will use this or the penalty percentage from the tax amount, whatever is higher.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="The Maximum Penalty if past due.  it will use this or the penalty percentage from the tax amount, whatever is higher.", MaxLength:=8, DefaultValue:="((50))", NativeType:="money", ColumnName:="MinimumPenalty")>
    Public Property MinimumPenalty() As Decimal
        Get
            Return _MinimumPenalty
        End Get
        Set(ByVal value As Decimal)
            ' Only stored here; no code in this class combines it with PenaltyPercentage.
            If _MinimumPenalty <> value Then
                ValueChanged("MinimumPenalty", _MinimumPenalty, value)
                _MinimumPenalty = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Percentage (in format 10% = 10.0) for penalities, it will use this or the Minimum Penalty amount, whatever is higher.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Double, PrimaryKey:=False, Description:="Percentage (in format 10% = 10.0) for penalities, it will use this or the Minimum Penalty amount, whatever is higher.", MaxLength:=8, DefaultValue:="((10))", NativeType:="float", ColumnName:="PenaltyPercentage")>
    Public Property PenaltyPercentage() As Double
        Get
            Return _PenaltyPercentage
        End Get
        Set(ByVal value As Double)
            If _PenaltyPercentage <> value Then
                ValueChanged("PenaltyPercentage", _PenaltyPercentage, value)
                _PenaltyPercentage = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Interest Rate that applies to this particular month
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Double, PrimaryKey:=False, Description:="Interest Rate that applies to this particular month", MaxLength:=8, DefaultValue:="((10))", NativeType:="float", ColumnName:="InterestRateAnnual")>
    Public Property InterestRateAnnual() As Double
        Get
            Return _InterestRateAnnual
        End Get
        Set(ByVal value As Double)
            ' PerDiemInterestRate divides this by 100, so 10 means ten percent a year.
            If _InterestRateAnnual <> value Then
                ValueChanged("InterestRateAnnual", _InterestRateAnnual, value)
                _InterestRateAnnual = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Collection Allowance rate for this month
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Double, PrimaryKey:=False, Description:="Collection Allowance rate for this month", MaxLength:=8, DefaultValue:="", NativeType:="float", ColumnName:="AllowanceRatePercent")>
    Public Property AllowanceRatePercent() As Double
        Get
            Return _AllowanceRatePercent
        End Get
        Set(ByVal value As Double)
            If _AllowanceRatePercent <> value Then
                ValueChanged("AllowanceRatePercent", _AllowanceRatePercent, value)
                _AllowanceRatePercent = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Maximum Amount for the collection allowance allowed for this month
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Maximum Amount for the collection allowance allowed for this month", MaxLength:=8, DefaultValue:="((30))", NativeType:="money", ColumnName:="AllowanceMaxAmount")>
    Public Property AllowanceMaxAmount() As Decimal
        Get
            Return _AllowanceMaxAmount
        End Get
        Set(ByVal value As Decimal)
            If _AllowanceMaxAmount <> value Then
                ValueChanged("AllowanceMaxAmount", _AllowanceMaxAmount, value)
                _AllowanceMaxAmount = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' User ID that created this record
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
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
    ''' Date and Time of Record Creation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As Date)
            ' The getdate() default named in the attribute is a SQL expression; this setter does
            ' not apply it, and the field starts at Date.MinValue.
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' User ID that last modified this record
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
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
    ''' The last date/time this record was modified
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            ' As with the other setters, assigning the current value raises no ValueChanged call.
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

End Class
