Imports System.ComponentModel
Imports FENRIZA.SharedRemoting.Attributes

'''<summary>
''' Contains a collection of <see cref="cReturn">cReturn</see> objects.
''' </summary>
<Serializable(), FENRIZATableInfo("tblReturn", "Individual Returns", FENRIZATableInfo.eClassType.ActiveRecord, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cReturn", CollectionClassName:="cReturns", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cReturns
	Inherits ExciseBaseDataCollection(Of cReturn)

	Public Function TotalOutstandingAmountDue() As Decimal
		' what is the total of all active amounts due but not paid

		TotalOutstandingAmountDue = 0
		For Each loR As cReturn In Me
			If loR.IsActive AndAlso loR.IsSubmitted Then
				' Each return adds its net due minus paid. An overpaid return lowers the total:
				' due 100 and paid 120 adds -20.
				TotalOutstandingAmountDue += loR.TotalDue - loR.TotalPaid
			End If
		Next
	End Function

	Public Function TotalOutstandingAmountDueByPaymentMethod(ByVal paymentMethod As String) As Decimal
		' what is the total of all active amounts due but not paid for the specified payment method
		TotalOutstandingAmountDueByPaymentMethod = 0
		For Each loR As cReturn In Me
			If loR.IsActive AndAlso loR.IsSubmitted Then


				' The method must be exactly "MAIL" or "ONLINE" in this case. Any other value,
				' including lowercase, gives 0.
				If paymentMethod = "MAIL" AndAlso loR.MailInPayment Then
					TotalOutstandingAmountDueByPaymentMethod += loR.TotalDue - loR.TotalPaid
				ElseIf paymentMethod = "ONLINE" AndAlso Not loR.MailInPayment Then
					TotalOutstandingAmountDueByPaymentMethod += loR.TotalDue - loR.TotalPaid
				End If

			End If
		Next
	End Function


	''' <summary>
	''' Gets the total due based on the current list of returns.
	''' </summary>
	''' <returns>The total that is due</returns>
	Public Function GetTotalDue() As Decimal

		GetTotalDue = 0

		For Each loRet As cReturn In Me
			GetTotalDue += loRet.TotalDue
		Next

	End Function


	''' <summary>
	''' Get the unpaid balance of all non-late filing fee returns in the collection
	''' </summary>
	Public Function GetUnpaidBalance() As Decimal
		' Get the unpaid balance of all non-late filing fee returns in the collection
		'   for the determination of slush funds.
		GetUnpaidBalance = 0
		For Each loRet As cReturn In Me
			' Note latte filing fees may unknowingly be recorded as regular taxes,
			'   so rely on the return type.
			If loRet.ReturnType <> "LE" Then
				GetUnpaidBalance += loRet.BalanceAsOfDate
			End If
		Next
	End Function


	''' <summary>
	''' Recalculate balance information for all returns in the collection.
	''' </summary>
	Public Function RecalBalances() As Decimal

		RecalBalances = 0

		For Each loRet As cReturn In Me
			' Returns with status "I" are skipped and add nothing to the total.
			If loRet.Status = "I" Then
			Else
				' Returns with RewardPoints equal to 1 are also left unrecalculated.
				If loRet.RewardPoints = 1 Then
					Continue For
				End If
				' The result is the sum of the values returned by each recalculation, not a count
				' of the returns processed.
				RecalBalances += loRet.RecalcBalance(True, False, False)
			End If
		Next

	End Function

	Public Function GetReturnByYearMonthType(ByVal pYear As Integer, ByVal pMonth As Integer, ByVal psReturnType As String) As cReturn

		' Set defaults.
		GetReturnByYearMonthType = Nothing
		' For Each below assigns each item to the function's own return value, so after a loop
		' with no match it holds the last return, not Nothing; this flag lets the final step clear
		' it.
		Dim lbFound As Boolean = False

		' A blank or all-space type throws here, but a Nothing type fails on Trim with a
		' NullReferenceException instead.
		If psReturnType.Trim = "" Then
			Throw New System.ArgumentNullException("psReturnType", "Return Type not passed to GetReturnByYearMonthType for Return : " & pMonth.ToString & "/" & pYear)
		End If

		' Loop thru the collection, looking for the matching return.
		For Each GetReturnByYearMonthType In Me
			' to make sure we take into account the ReturnType
			' Need to check for partial payment activities
			If GetReturnByYearMonthType.ReturnMonth = pMonth AndAlso GetReturnByYearMonthType.ReturnYear = pYear AndAlso GetReturnByYearMonthType.ReturnType.ToLower.Trim = psReturnType.ToLower.Trim Then
				lbFound = True
				Exit For
			End If
		Next

		' Return Nothing if no match was found.
		If Not lbFound Then
			GetReturnByYearMonthType = Nothing
		End If

	End Function


	''' <summary>
	''' Looks up the oldest needed return in the collection
	''' </summary>
	''' <returns>The oldest needed return.  Nothing if there are no more needed returns.  This usually happens if no
	'''   returns were every filed for the account</returns>
	Public Function GetOldestNeededReturn() As cReturn

		' Sort the data and then grab the first needed return.
		Dim loRet As cReturn = Nothing

		' Ascending year then month puts the earliest period first, so the first needed return
		' found is the oldest.
		Sort("ReturnYear ASC, ReturnMonth ASC")

		' Loop thru the collection, looking for the first needed return.
		For Each loRet In Me
			If loRet.IsNeeded Then
				Return loRet
			End If
		Next

		' Return Nothing if no match was found.
		Return Nothing

	End Function

	Public Function DoesReturnExistBeforeDate(ByVal dtDate As Date) As Boolean
		For Each lrReturn As cReturn In Me

			' The test is inclusive: a period ending on the given date counts. An empty collection
			' gives False.
			If lrReturn.PeriodToDate() <= dtDate Then
				Return True
			End If
		Next
		Return False 'this could normally happen
	End Function
	Public Function DoesReturnExistInDateRange(ByVal lowLimit As Date, ByVal upperLimit As Date) As Boolean
		Dim loDate As DateTime
		For Each lrReturn As cReturn In Me
			loDate = lrReturn.PeriodToDate
			' Both limits are inclusive. If lowLimit is after upperLimit, no return can match.
			If loDate >= lowLimit AndAlso loDate <= upperLimit Then
				Return True
			End If
		Next
		Return False 'this could normally happen
	End Function

	''' <summary>
	''' Gets the newest return in the collection
	''' </summary>
	''' <returns>The cReturn object representing the latest return for the account. Returns Nothing if no returns are available</returns>
	Public Function GetNewestReturn() As cReturn
		GetNewestReturn = Nothing
		' After the descending sort, item 0 is the latest year and month. An empty collection
		' leaves Nothing.
		Sort("ReturnYEar DESC, REturnMonth DESC")
		If Count() > 0 Then
			GetNewestReturn = Item(0)
		End If
	End Function

	Public Function GetOldestActiveReturn() As cReturn

		' Sort the data and then grab the first active return.
		Dim loRet As cReturn = Nothing

		' The first active return in ascending period order is the oldest one.
		Sort("ReturnYear ASC, ReturnMonth ASC")

		' Loop thru the collection, looking for the first Active return.
		For Each loRet In Me
			If loRet.IsActive Then
				Return loRet
			End If
		Next

		' Return Nothing if no match was found.
		Return Nothing

	End Function

	Public Function DoesReturnExistFor(ByVal pYear As Integer, ByVal pMonth As Integer, ByVal psType As String) As Boolean

		' This shares the lookup's rules: case-insensitive type matching, and an exception for a
		' blank type.
		Dim loRet As cReturn = GetReturnByYearMonthType(pYear, pMonth, psType)

		DoesReturnExistFor = Not loRet Is Nothing

	End Function

	''' <summary>
	''' Determine if the return collection has a waived penalty that we need to factor into the penalty amount for 
	''' new returns filed late.
	''' </summary>
	Public Function HasWaivedPenalty() As Boolean
		'sets the return flag to true if a waived penalty is found as that is all we need to know
		'only process waived regular returns not late filing fees

		HasWaivedPenalty = False
		For Each loRet As cReturn In Me
			' Only regular returns count, and the search stops at the first waived one found.
			If loRet.WaivePenalty AndAlso loRet.IsRegularVALBEVO Then
				HasWaivedPenalty = True : Exit For
			End If
		Next

	End Function

	''' <summary>
	''' Get the number of waived penalties since the given date
	''' </summary>
	Public Function GetCountWaivedSince(ByVal pdtDate As Date) As Integer
		GetCountWaivedSince = 0

		' The early Exit For below relies on this descending period order: once one waived regular
		' return falls before the date, every later item is treated as older and is not counted.
		Sort("ReturnYear DESC, ReturnMonth DESC")

		For Each loRet As cReturn In Me
			If loRet.WaivePenalty AndAlso loRet.IsRegularVALBEVO Then
				If loRet.PeriodToDate < pdtDate Then
					Exit For
				End If
				GetCountWaivedSince += 1
			End If
		Next
	End Function


	''' <summary>
	''' Gets the number of penalties that we either charged, or waived as of the given date.
	''' </summary>
	Public Sub GetCountPenaltiesSince(ByVal pdtDate As Date, ByRef numberWaived As Integer, ByRef numberNotWaived As Integer)

		numberWaived = 0
		numberNotWaived = 0
		' Only regular returns are counted, and the loop stops at the first regular return older
		' than the date, so it depends on this descending sort.
		Sort("ReturnYear DESC, ReturnMonth DESC")
		For Each loRet As cReturn In Me
			If loRet.IsRegularVALBEVO Then
				If loRet.PeriodToDate < pdtDate Then
					Exit For
				End If
				If loRet.WaivePenalty Then
					numberWaived += 1
				Else
					' A penalty counts as charged only when it is positive and the status is "P";
					' other non-waived returns are in neither count.
					If loRet.Penalty > 0 And loRet.Status = "P" Then
						numberNotWaived += 1
					End If
				End If
			End If
		Next

	End Sub

	''' <summary>
	''' Get the number of waived penalties for the given year
	''' </summary>
	Public Function GetCountWaivedForRollingYear(ByVal pdtDate As Date) As Integer
		' The window runs from one year before to one year after the date, both ends inclusive, so
		' it spans two years. For a 29 February date, AddYears gives 28 February in both
		' directions.
		Dim ldtYearAgo As Date = pdtDate.AddYears(-1)
		Dim ldtPlusOneYear As Date = pdtDate.AddYears(1)
		GetCountWaivedForRollingYear = 0

		Sort("ReturnYear DESC, ReturnMonth DESC")

		For Each loRet As cReturn In Me
			If loRet.WaivePenalty AndAlso loRet.IsRegularVALBEVO Then
				' Newer periods are skipped rather than ending the loop, because the descending
				' sort puts them first.
				If loRet.PeriodToDate > ldtPlusOneYear Then
					Continue For
				End If
				If loRet.PeriodToDate < ldtYearAgo Then
					Exit For
				End If
				GetCountWaivedForRollingYear += 1
			End If
		Next
	End Function

	''' <summary>
	''' Get the number of waived penalties for the given date range.
	''' </summary>
	Public Function GetCountWaivedForDateRange(ByVal pdtStartDate As Date, ByVal pdtEndDate As Date) As Integer
		GetCountWaivedForDateRange = 0

		Sort("ReturnYear DESC, ReturnMonth DESC")

		For Each loRet As cReturn In Me
			If loRet.WaivePenalty AndAlso loRet.IsRegularVALBEVO Then
				' Both ends of the range are inclusive. With a start later than the end, nothing
				' is counted.
				If loRet.PeriodToDate > pdtEndDate Then
					Continue For
				End If
				If loRet.PeriodToDate < pdtStartDate Then
					Exit For
				End If
				GetCountWaivedForDateRange += 1
			End If
		Next
	End Function

	''' <summary>
	''' Get the most recent return that received a waived penalty.  
	''' </summary>
	''' <returns>The most recent return with a waived penalty.</returns>
	Public Function GetLastWaivedPenalty(Optional ByRef pCount As Integer = 0) As cReturn
		GetLastWaivedPenalty = Nothing
		pCount = 0

		Sort("ReturnYear DESC, ReturnMonth DESC")

		' The loop stops at the first waived regular return, so pCount ends as 1 when one is found
		' and 0 otherwise.
		For Each loRet As cReturn In Me
			If loRet.WaivePenalty AndAlso loRet.IsRegularVALBEVO Then
				If GetLastWaivedPenalty Is Nothing Then
					GetLastWaivedPenalty = loRet
				End If
				pCount += 1
				Exit For
			End If
		Next
	End Function

	''' <summary>
	''' Load the returns that have an outstanding balance prior to the given date
	''' </summary>
	''' <param name="pDate">The date to use.  Typically Dateserial(Now.Year, Now.Month, 1).AddDays(-1)</param>
	''' <returns>The number of Returns loaded</returns>
	Public Function LoadOutstandingPriorToDate(ByVal pDate As Date) As Integer

		' Initialize
		Dim lDB As SharedRemoting.FENRIZADataBase = _DB
		Dim lSQL As String
		Dim lDBComm As Common.DbCommand

		' Create the SQL to run
		lSQL = "SELECT * FROM tblReturn WITH(NOLOCK) WHERE (Status = 'A' ) And (ReturnYear < @Year OR (ReturnYear = @Year AND ReturnMonth <= @Month))"
		' NOLOCK lets SQL Server return rows from uncommitted transactions, so the loaded set can
		' include changes that are later rolled back.
		lSQL &= " order by accountid, returnyear, returnmonth "
		' Load the return collection.
		lDBComm = _DB.GetCommand(lSQL)
		lDBComm.Parameters.Add(lDB.Param("Year", pDate.Year))
		lDBComm.Parameters.Add(lDB.Param("Month", pDate.Month))

		LoadOutstandingPriorToDate = Load(lDBComm)
		lDBComm.Dispose()

	End Function

	Public Sub New()
	End Sub
    Public Sub New(Byref pDB As SharedRemoting.FENRIZADatabase, Byref pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary> Load a collection based on the IX_tblReturn_AccountID index on the AccountID column </summary>
    ''' <param name="pAccountID">AccountID to load on</param>
    <IndexInfoItem("IX_tblReturn_AccountID", "", False, False, False, "tblReturn", "AccountID"), Description("Load a collection based on the IX_tblReturn_AccountID index on the AccountID column"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByAccountID(ByVal pAccountID As Integer) As Integer
        Dim lsSQL As String
        Dim lDBComm As Common.DbCommand

        ' Create the SQL to run.
        lsSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE AccountID = @AccountID"

        ' Load the collection.
        lDBComm = _DB.GetCommand(lsSQL)
        lDBComm.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        ' The command is disposed only after Load has read the results.
        LoadByAccountID = Load(lDBComm)
        lDBComm.Dispose()
    End Function

    ''' <summary> Load a collection based on the IX_tblReturn_Submitted index on the SubmittedBy column </summary>
    ''' <param name="pSubmittedBy">SubmittedBy to load on</param>
    <IndexInfoItem("IX_tblReturn_Submitted", "", False, False, False, "tblReturn", "SubmittedBy"), Description("Load a collection based on the IX_tblReturn_Submitted index on the SubmittedBy column"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadBySubmittedBy(ByVal pSubmittedBy As Integer) As Integer
        Dim lsSQL As String
        Dim lDBComm As Common.DbCommand

        ' Create the SQL to run.
        lsSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE SubmittedBy = @SubmittedBy"

        ' Load the collection.
        lDBComm = _DB.GetCommand(lsSQL)
        lDBComm.Parameters.Add(_DB.Param("@SubmittedBy", pSubmittedBy))
        LoadBySubmittedBy = Load(lDBComm)
        lDBComm.Dispose()
    End Function

    ''' <summary> Load a collection based on the IX_tblReturn_YearMonthType index on the ReturnYear,ReturnMonth,ReturnType columns </summary>
    ''' <param name="pReturnYear">ReturnYear to load on</param>
    ''' <param name="pReturnMonth">ReturnMonth to load on</param>
    ''' <param name="pReturnType">ReturnType to load on</param>
    <IndexInfoItem("IX_tblReturn_YearMonthType", "", False, False, False, "tblReturn", "ReturnYear,ReturnMonth,ReturnType"), Description("Load a collection based on the IX_tblReturn_YearMonthType index on the ReturnYear,ReturnMonth,ReturnType columns"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByReturnYearReturnMonthReturnType(ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer, ByVal pReturnType As String) As Integer
        Dim lsSQL As String
        Dim lDBComm As Common.DbCommand

        ' Create the SQL to run.
        lsSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth AND ReturnType = @ReturnType"

        ' Load the collection.
        lDBComm = _DB.GetCommand(lsSQL)
        lDBComm.Parameters.Add(_DB.Param("@ReturnYear", pReturnYear))
        lDBComm.Parameters.Add(_DB.Param("@ReturnMonth", pReturnMonth))
        lDBComm.Parameters.Add(_DB.Param("@ReturnType", pReturnType))
        LoadByReturnYearReturnMonthReturnType = Load(lDBComm)
        lDBComm.Dispose()
    End Function

    ''' <summary> Load a collection based on the IX_tblReturn_YearMonthType_AccountID index on the AccountID,ReturnYear,ReturnMonth,ReturnType columns </summary>
    ''' <param name="pAccountID">AccountID to load on</param>
    ''' <param name="pReturnYear">ReturnYear to load on</param>
    ''' <param name="pReturnMonth">ReturnMonth to load on</param>
    ''' <param name="pReturnType">ReturnType to load on</param>
    <IndexInfoItem("IX_tblReturn_YearMonthType_AccountID", "", False, False, False, "tblReturn", "AccountID,ReturnYear,ReturnMonth,ReturnType"), Description("Load a collection based on the IX_tblReturn_YearMonthType_AccountID index on the AccountID,ReturnYear,ReturnMonth,ReturnType columns"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByAccountIDReturnYearReturnMonthReturnType(ByVal pAccountID As Integer, ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer, ByVal pReturnType As String) As Integer
        Dim lsSQL As String
        Dim lDBComm As Common.DbCommand

        ' Create the SQL to run.
        lsSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE AccountID = @AccountID AND ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth AND ReturnType = @ReturnType"

        ' Load the collection.
        lDBComm = _DB.GetCommand(lsSQL)
        lDBComm.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        lDBComm.Parameters.Add(_DB.Param("@ReturnYear", pReturnYear))
        lDBComm.Parameters.Add(_DB.Param("@ReturnMonth", pReturnMonth))
        lDBComm.Parameters.Add(_DB.Param("@ReturnType", pReturnType))
        LoadByAccountIDReturnYearReturnMonthReturnType = Load(lDBComm)
        lDBComm.Dispose()
    End Function

    ''' <summary> Load a collection based on the PK_tblReturn index on the ReturnID column (PRIMARY KEY) </summary>
    ''' <param name="pReturnID">ReturnID to load on</param>
    <IndexInfoItem("PK_tblReturn", "", True, True, True, "tblReturn", "ReturnID"), Description("Load a collection based on the PK_tblReturn index on the ReturnID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByReturnID(ByVal pReturnID As Integer) As Integer
        Dim lsSQL As String
        Dim lDBComm As Common.DbCommand

        ' Create the SQL to run.
        lsSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ReturnID = @ReturnID"

        ' Load the collection.
        lDBComm = _DB.GetCommand(lsSQL)
        lDBComm.Parameters.Add(_DB.Param("@ReturnID", pReturnID))
        LoadByReturnID = Load(lDBComm)
        lDBComm.Dispose()
    End Function

    ''' <summary> Get an object in this collection based on the IX_tblReturn_AccountID index on the AccountID column </summary>
    ''' <param name="pAccountID">AccountID to load on</param>
    <Description("Get an object in this collection based on the IX_tblReturn_AccountID index on the AccountID column"), Category("IndexBasedGetBy")> _
    Public Overridable Shadows Function GetByAccountID(ByVal pAccountID As Integer) As cReturn
        Return GetItemByFieldValue("AccountID", pAccountID)
    End Function

    ''' <summary> Get an object in this collection based on the IX_tblReturn_Submitted index on the SubmittedBy column </summary>
    ''' <param name="pSubmittedBy">SubmittedBy to load on</param>
    <Description("Get an object in this collection based on the IX_tblReturn_Submitted index on the SubmittedBy column"), Category("IndexBasedGetBy")> _
    Public Overridable Shadows Function GetBySubmittedBy(ByVal pSubmittedBy As Integer) As cReturn
        Return GetItemByFieldValue("SubmittedBy", pSubmittedBy)
    End Function

    ''' <summary> Get an object in this collection based on the IX_tblReturn_YearMonthType index on the ReturnYear,ReturnMonth,ReturnType columns </summary>
    ''' <param name="pReturnYear">ReturnYear to load on</param>
    ''' <param name="pReturnMonth">ReturnMonth to load on</param>
    ''' <param name="pReturnType">ReturnType to load on</param>
    <Description("Get an object in this collection based on the IX_tblReturn_YearMonthType index on the ReturnYear,ReturnMonth,ReturnType columns"), Category("IndexBasedGetBy")> _
    Public Overridable Shadows Function GetByReturnYearReturnMonthReturnType(ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer, ByVal pReturnType As String) As cReturn
        Dim loReturn As cReturn

        ' Two different ways, depending on the size of the collection
        If Me.Count <= 25 Then
            Dim laValues() As Object = {pReturnYear, pReturnMonth, pReturnType}
            Dim laFields() As String = {"ReturnYear", "ReturnMonth", "ReturnType"}
            Return GetItemByFieldsValues(laFields, laValues)
        Else
            ' for long lists, loop through the collection
            For Each loReturn in Me
                If loReturn.ReturnYear = pReturnYear AndAlso loReturn.ReturnMonth = pReturnMonth AndAlso loReturn.ReturnType = pReturnType Then
                    Return loReturn
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary> Get an object in this collection based on the IX_tblReturn_YearMonthType_AccountID index on the AccountID,ReturnYear,ReturnMonth,ReturnType columns </summary>
    ''' <param name="pAccountID">AccountID to load on</param>
    ''' <param name="pReturnYear">ReturnYear to load on</param>
    ''' <param name="pReturnMonth">ReturnMonth to load on</param>
    ''' <param name="pReturnType">ReturnType to load on</param>
    <Description("Get an object in this collection based on the IX_tblReturn_YearMonthType_AccountID index on the AccountID,ReturnYear,ReturnMonth,ReturnType columns"), Category("IndexBasedGetBy")> _
    Public Overridable Shadows Function GetByAccountIDReturnYearReturnMonthReturnType(ByVal pAccountID As Integer, ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer, ByVal pReturnType As String) As cReturn
        Dim loReturn As cReturn

        ' Two different ways, depending on the size of the collection
        If Me.Count <= 25 Then
            Dim laValues() As Object = {pAccountID, pReturnYear, pReturnMonth, pReturnType}
            Dim laFields() As String = {"AccountID", "ReturnYear", "ReturnMonth", "ReturnType"}
            Return GetItemByFieldsValues(laFields, laValues)
        Else
            ' for long lists, loop through the collection
            For Each loReturn in Me
                If loReturn.AccountID = pAccountID AndAlso loReturn.ReturnYear = pReturnYear AndAlso loReturn.ReturnMonth = pReturnMonth AndAlso loReturn.ReturnType = pReturnType Then
                    Return loReturn
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary> Get an object in this collection based on the PK_tblReturn index on the ReturnID column (PRIMARY KEY) </summary>
    ''' <param name="pReturnID">ReturnID to load on</param>
    <Description("Get an object in this collection based on the PK_tblReturn index on the ReturnID column (PRIMARY KEY)"), Category("IndexBasedGetBy")> _
    Public Overridable Shadows Function GetByReturnID(ByVal pReturnID As Integer) As cReturn
        Return GetItemByFieldValue("ReturnID", pReturnID)
    End Function

End Class
