' Holds the collection of per-period rate rows, with ways to load, find and generate them. The
' Load functions run parameterized SELECTs through _DB and fill the collection with Load. The
' GetBy functions then search only the items already in memory, returning a matching item or
' Nothing. GeneratePeriodsFor builds and saves the missing months of a year by copying rates from
' the newest existing period. It finds that period by sorting the collection, so item order
' changes as a side effect of that call, as it does with GetOldestPeriodRate.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes


<Serializable, FENRIZATableInfo("tblPeriodRate", "Holds Interest Rates, Penalty and Allowance Amounts, And other per Return Period Settings", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPeriodRate", CollectionClassName:="cPeriodRates", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPeriodRates
    Inherits ExciseBaseDataCollection(Of cPeriodRate)

    ''' <summary>
    ''' Scans for ReturnPeriod in the yyyymm form that GeneratePeriodsFor builds. It returns the
    ''' first match in the current order, or Nothing when no loaded item matches.
    ''' </summary>
    Public Function GetByPeriod(ByVal pPeriod As Integer) As cPeriodRate
        For Each o As cPeriodRate In Me
            If o.ReturnPeriod = pPeriod Then
                Return o
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Runs the same scan but matches ReturnYear and ReturnMonth. GeneratePeriodsFor uses it to
    ''' decide which months already exist.
    ''' </summary>
    Public Function GetByPeriod(ByVal pYear As Integer, ByVal pMonth As Integer) As cPeriodRate
        For Each o As cPeriodRate In Me
            If o.ReturnYear = pYear AndAlso o.ReturnMonth = pMonth Then
                Return o
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Sorts descending by year, then by month, and returns the first item, so within the same year
    ''' the latest month wins. The collection must hold at least one item, because Items(0) is read
    ''' without checking Count.
    ''' </summary>
    Public Function GetNewestPeriodRate() As cPeriodRate
        Sort("ReturnYear DESC, ReturnMonth DESC")
        Return Items(0)
    End Function

    ''' <summary>
    ''' Mirrors GetNewestPeriodRate with ascending order and leaves the collection sorted oldest
    ''' first.
    ''' </summary>
    Public Function GetOldestPeriodRate() As cPeriodRate
        Sort("ReturnYear ASC, ReturnMonth ASC")
        Return Items(0)
    End Function


    ''' <summary>
    ''' Creates and saves each missing month of pYear, copying tax, penalty, interest and allowance
    ''' settings from the newest loaded period; months that already exist are left untouched. It
    ''' returns the number of months created, from 0 to 12.
    ''' </summary>
    Public Function GeneratePeriodsFor(pYear As Integer) As Integer

        ' The newest rate is read once, before the loop, so every created month copies the same
        ' source row. At least one period must already be loaded.
        Dim newestRate As cPeriodRate = GetNewestPeriodRate()
        Dim createdCount As Integer = 0
        For m As Integer = 1 To 12
            Dim pr As cPeriodRate = GetByPeriod(pYear, m)
            If pr Is Nothing Then
                pr = CreateNew()
                ' ReturnPeriod packs the year and month as yyyymm: year 2030 with month 7 gives
                ' 2030*100+7 = 203007.
                pr.ReturnPeriod = pYear * 100 + m
                pr.ReturnMonth = m
                pr.ReturnYear = pYear
                ' The due date is the 20th of the following month at 23:59:59. AddMonths rolls
                ' month 12 over to the 20th of January in pYear+1.
                pr.DueDate = New Date(pYear, m, 20, 23, 59, 59).AddMonths(1)
                ' A weekend due date moves to the following Monday: a Saturday 20th becomes the
                ' 22nd, and a Sunday 20th becomes the 21st.
                If pr.DueDate.DayOfWeek = DayOfWeek.Saturday Then
                    pr.DueDate = pr.DueDate.AddDays(2)
                ElseIf pr.DueDate.DayOfWeek = DayOfWeek.Sunday Then
                    pr.DueDate = pr.DueDate.AddDays(1)
                End If
                pr.TaxRatePercentage = newestRate.TaxRatePercentage
                pr.MinimumPenalty = newestRate.MinimumPenalty
                pr.PenaltyPercentage = newestRate.PenaltyPercentage
                pr.InterestRateAnnual = newestRate.InterestRateAnnual
                pr.AllowanceRatePercent = newestRate.AllowanceRatePercent
                pr.AllowanceMaxAmount = newestRate.AllowanceMaxAmount
                ' Each row is saved as soon as it is built, so if a later month fails, the earlier
                ' months are already stored.
                pr.Save()
                createdCount += 1
            End If
        Next

        Return createdCount
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Selects every mapped column for the matching rows. WITH (NOLOCK) is a SQL Server hint that
    ''' reads without shared locks, so uncommitted rows can be returned. Values are passed as @
    ''' parameters rather than concatenated into the SQL. The result is assigned to the function
    ''' name instead of using Return, which lets cmd.Dispose run before the function exits.
    ''' </summary>
    <IndexInfoItem("IX_tblPeriodRate_MonthYear", "", False, False, False, "tblPeriodRate", "ReturnYear,ReturnMonth"),
     System.ComponentModel.Description("Load a collection based on the IX_tblPeriodRate_MonthYear index on the ReturnYear,ReturnMonth columns"),
     System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByReturnYearReturnMonth(
    ByVal pReturnYear As Int32,
    ByVal pReturnMonth As Int32) As Integer

        Dim strSQL As String

        strSQL = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@ReturnYear", pReturnYear))
        cmd.Parameters.Add(_DB.Param("@ReturnMonth", pReturnMonth))
        LoadByReturnYearReturnMonth = Me.Load(cmd)
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Same pattern as LoadByReturnYearReturnMonth, filtered on ReturnPeriod.
    ''' </summary>
    <IndexInfoItem("IX_tblPeriodRate_Period", "", False, False, False, "tblPeriodRate", "ReturnPeriod"),
     System.ComponentModel.Description("Load a collection based on the IX_tblPeriodRate_Period index on the ReturnPeriod column"),
     System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByReturnPeriod(
    ByVal pReturnPeriod As Int32) As Integer

        Dim strSQL As String

        strSQL = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ReturnPeriod = @ReturnPeriod"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@ReturnPeriod", pReturnPeriod))
        LoadByReturnPeriod = Me.Load(cmd)
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' Same pattern, filtered on PeriodRateID, which the attribute marks as the primary key, so at
    ''' most one row matches.
    ''' </summary>
    <IndexInfoItem("PK_tblPeriodRate_MonthYear", "", True, True, True, "tblPeriodRate", "PeriodRateID"),
     System.ComponentModel.Description("Load a collection based on the PK_tblPeriodRate_MonthYear index on the PeriodRateID column (PRIMARY KEY)"),
     System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByPeriodRateID(
    ByVal pPeriodRateID As Int32) As Integer

        Dim strSQL As String

        strSQL = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE PeriodRateID = @PeriodRateID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@PeriodRateID", pPeriodRateID))
        LoadByPeriodRateID = Me.Load(cmd)
        cmd.Dispose()
    End Function

    ''' <summary>
    ''' With more than 25 items, the search is a direct loop that returns the first match. With 25
    ''' or fewer, it delegates to the base GetItemByFieldsValues, passing parallel arrays of field
    ''' names and values.
    ''' </summary>
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblPeriodRate_MonthYear index on the ReturnYear,ReturnMonth columns"),
     System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByReturnYearReturnMonth(
    ByVal pReturnYear As Int32,
    ByVal pReturnMonth As Int32) As cPeriodRate

        If Count() > 25 Then
            For Each o As cPeriodRate In Me
                If o.ReturnYear = pReturnYear AndAlso o.ReturnMonth = pReturnMonth Then
                    Return o
                End If
            Next
        Else
            Return GetItemByFieldsValues(New String() {"ReturnYear", "ReturnMonth"},
            New Object() {pReturnYear, pReturnMonth})
        End If
        Return Nothing
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblPeriodRate_Period index on the ReturnPeriod column"),
     System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByReturnPeriod(
    ByVal pReturnPeriod As Int32) As cPeriodRate

        ' Delegates to the base field-value lookup on ReturnPeriod, whereas GetByPeriod scans the
        ' items directly.
        Return GetItemByFieldValue("ReturnPeriod", pReturnPeriod)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblPeriodRate_MonthYear index on the PeriodRateID column (PRIMARY KEY)"),
     System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByPeriodRateID(
    ByVal pPeriodRateID As Int32) As cPeriodRate

        ' Looks up the primary key through the same base field-value lookup, searching only the
        ' loaded items.
        Return GetItemByFieldValue("PeriodRateID", pPeriodRateID)
    End Function

End Class
