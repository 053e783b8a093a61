' Holds cAccount items read from tblAccount and offers ways to fill, search and total them. Each
' Load method builds a SELECT, binds its arguments as command parameters where it uses them, and
' hands the command or SQL text to the inherited Load, returning the Integer that Load gives back.
' The GetBy methods only search items already in the collection, and the balance methods only
' total the returns of loaded accounts, so a Load must run first or they find nothing and total
' zero. SetAllAccountStatusToClosedForUser combines both steps: it loads, then changes and saves
' each loaded account.
Imports System.Data.Common
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>This class represents a collection of <c>FENRIZA.Excise.cAccount</c> objects</summary>
''' <remarks>You can use an absolute accountID or may have to specify your own where clause</remarks>
<Serializable(), FENRIZATableInfo("tblAccount", "General Accounts containing information about a group of Businesses", _
FENRIZATableInfo.eClassType.Complete, FENRIZATableInfo.eCollectionOrItem.Collection, _
IsSettingsClass:=False, SingleClassName:="cAccount", _
CollectionClassName:="cAccounts", HasGlobalPointer:=True, ExcludeModify:=False, ExcludeAudit:=False)> _
Public Class cAccounts
    Inherits ExciseBaseDataCollection(Of cAccount)

    ''' <summary>
    ''' Returns the first loaded account whose Returns contains the given return ID, or Nothing when
    ''' no account holds it or the collection is empty.
    ''' </summary>
    Public Function GetByReturnID(ByVal pReturnID As Integer) As cAccount
        Dim found As Boolean = False
        Dim item As cAccount = Nothing
        For Each item In Me
            If item.Returns.Contains(pReturnID) Then
                found = True : Exit For
            End If
        Next
        ' The For Each variable keeps the last item visited once the loop ends, so without this
        ' reset a miss would return the last account instead of Nothing.
        If Not found Then item = Nothing

        Return item
    End Function


    ''' <summary>
    ''' Loads the user's accounts whose status is A or S, sets each one to C and saves it, and
    ''' returns their IDs in load order. userId is an Integer, so the formatted SQL only receives
    ''' digits. With no matching accounts the returned list is empty.
    ''' </summary>
    Public Function SetAllAccountStatusToClosedForUser(userId As Integer) As List(Of Integer)
        Dim updatedAccounts As New List(Of Integer)
        Load(String.Format("select * from tblAccount WITH(NOLOCK) WHERE UserId={0} And ([Status] ='A' OR  [Status] = 'S')", userId))
        For Each tAcct As cAccount In Me
            ' The ID is recorded before the change and save, so it is in the list even if the save
            ' that follows throws.
            updatedAccounts.Add(tAcct.ID)
            tAcct.Status = "C"
            ' Each account is saved on its own; an exception from Save ends the loop and the
            ' method, so the list is never returned in that case.
            tAcct.Save()
        Next
        Return updatedAccounts
    End Function

    Public Function LoadItemTypeAccounts() As Integer
        ' Matches the description column exactly against three fixed values, so any other wording
        ' or spacing in the stored description is not loaded.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM tblAccount WITH(NOLOCK) WHERE description in ('Vellelor Revenue', 'Vellelor Elections', 'Vellelor Property') "
        ' The Using block disposes the command once Load has run, even though the Return leaves
        ' from inside the block.
        Using cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
            Return Load(cmd)
        End Using
    End Function
    ''' <summary>
    ''' Loads the accounts that tblManagedAccount lists as managed by the given account; the inner
    ''' SELECT collects their AccountIDs and the outer one reads their rows.
    ''' </summary>
    Public Function LoadByManagedByAccountIDs(ByVal pManagedByAccountID As Integer) As Integer
        Dim li As Integer = 0
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM tblAccount WITH(NOLOCK) WHERE AccountID IN (" & _
            "SELECT AccountID FROM tblManagedAccount WITH(NOLOCK) WHERE ManagedByAccountID = @ManagedByAccountID)"

        Dim cmd = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("ManagedByAccountID", pManagedByAccountID))
        li = Load(cmd)

        cmd.Dispose()
        Return li
    End Function
    Public Function LoadManagedByAccountID(ByVal pTaxpayerAccountID As Integer) As Integer
        Dim li As Integer = 0
        ' Without a database object there is nothing to query, so 0 is returned and the collection
        ' is left as it was.
        If IsNothing(_DB) Then Return li

        ' Joins each managing account to its tblManagedAccount row for the taxpayer and sorts by
        ' DisplayOrder, then Name. The alias is passed so the field list is qualified with the
        ' aliased table used in the join.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields("a") & " FROM tblAccount a WITH(NOLOCK) INNER JOIN tblManagedAccount ma WITH(NOLOCK) ON a.AccountID = ma.ManagedByAccountID WHERE ma.AccountID = @TaxpayerAccountID ORDER BY ma.DisplayOrder, Name"
        Dim cmd = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("TaxpayerAccountID", pTaxpayerAccountID))
        li = Load(cmd)

        cmd.Dispose()
        Return li
    End Function
    ''' <summary>
    ''' Loads two sets of accounts joined by a UNION. The first holds accounts that own a parent
    ''' return of any sub-return owned by the taxpayer, leaving out the taxpayer and its current
    ''' managers. The second holds the taxpayer's current managers. If the taxpayer owns a
    ''' sub-return under a return of account 7, and account 9 manages the taxpayer, then both 7 and
    ''' 9 are loaded.
    ''' </summary>
    Public Function LoadPreviousManagedByAccountID(ByVal pTaxpayerAccountID As Integer) As Integer
        Dim li As Integer = 0

        Dim sSQL As String = String.Empty
        sSQL += " Select " + GetCSVListofDBFields("a") + vbCrLf
        sSQL += " from tblaccount a WITH(NOLOCK)"+ vbCrLf
        sSQL += " where accountid in (  " + vbCrLf
        sSQL += " Select accountid" + vbCrLf
        sSQL += "        from tblreturn WITH(NOLOCK)" + vbCrLf
        ' Innermost step: the parentreturnid values of the taxpayer's sub-returns, which the next
        ' level turns into the accounts that own those returns.
        sSQL += " where returnid in (select parentreturnid " + vbCrLf
        sSQL += " from tblsubreturn WITH(NOLOCK)" + vbCrLf
        sSQL += " where owneraccountid = @TaxpayerAccountID " + vbCrLf
        sSQL += " ) " + vbCrLf
        sSQL += " and accountid <> @TaxpayerAccountID"+ vbCrLf
        ' Removing current managers here means they come only from the second half of the UNION.
        sSQL += " and accountid not in (select managedbyaccountid from tblmanagedaccount where accountid=@TaxpayerAccountID)"+ vbCrLf
        sSQL += " )"+ vbCrLf
        sSQL += " " + vbCrLf
        ' UNION without ALL drops duplicate rows from the combined result.
        sSQL += " union  " + vbCrLf
        sSQL += " " + vbCrLf
        sSQL += " Select " + GetCSVListofDBFields("a") + vbCrLf
        sSQL += " FROM         tblAccount a WITH(NOLOCK) "+ vbCrLf
        sSQL += " INNER JOIN tblManagedAccount ma WITH(NOLOCK) ON a.AccountID = ma.ManagedByAccountID "+ vbCrLf
        sSQL += " WHERE ma.AccountID = @TaxpayerAccountID " + vbCrLf

        Dim cmd = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("TaxpayerAccountID", pTaxpayerAccountID))
        li = Load(cmd)

        cmd.Dispose()
        Return li
    End Function

    ''' <summary>
    ''' When tLimit is above zero the query becomes SELECT TOP n; for example, tLimit 5 reads at
    ''' most five of the user's rows. Zero or a negative limit reads all rows. The query has no
    ''' ORDER BY, so it does not decide which rows TOP keeps.
    ''' </summary>
    Public Function LoadByUserIDLimited(ByVal piUserID As Integer, Optional tLimit As Integer = 0) As Integer

        ' IIf returns Object, hence the ToString before concatenation.
        Dim cmd As DbCommand = _DB.GetCommand("SELECT " & IIf(tLimit > 0, "TOP " & tLimit.ToString & " ", "").ToString & GetCSVListofDBFields & "  FROM " & GetTableName & " WITH(NOLOCK) WHERE UserID = @userid")
        cmd.Parameters.Add(_DB.Param("userid", piUserID))
        Dim li As Integer = Load(cmd)
        cmd.Dispose()
        Return li
    End Function

    ''' <summary>
    ''' Loads only the user's accounts whose status is exactly A.
    ''' </summary>
    Public Function LoadActiveAccountsByUserID(ByVal pUserID As Integer) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE UserID = @UserID AND STATUS='A' "
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@UserID", pUserID))
        Dim li As Integer = Load(cmd)
        cmd.Dispose()
        Return li
    End Function


    ''' <summary>
    ''' Selects every column with * instead of the field list the other Load methods use.
    ''' </summary>
    Public Function LoadByStatus(ByVal psStatusCode As String) As Integer
        Dim cmd As DbCommand = _DB.GetCommand("SELECT * FROM " & GetTableName & " WITH(NOLOCK) WHERE Status = @status")
        cmd.Parameters.Add(_DB.Param("status", psStatusCode))
        Dim li As Integer = Load(cmd)
        cmd.Dispose()
        Return li
    End Function

    ''' <summary>
    ''' Adds up TotalOutstandingAmountDue over the returns of every loaded account; an empty
    ''' collection gives the Decimal default of 0.
    ''' </summary>
    Public Function BalanceOwed() As Decimal
        Dim o As Decimal

        For Each tAcct As cAccount In Me
            o = o + tAcct.Returns.TotalOutstandingAmountDue
        Next
        Return o
    End Function

    ''' <summary>
    ''' Same total as BalanceOwed, but each account contributes only the outstanding amount for the
    ''' given payment method.
    ''' </summary>
    Public Function BalanceOwedByPaymentMethod(paymentMethod As String) As Decimal
        Dim o As Decimal

        For Each tAcct As cAccount In Me
            o = o + tAcct.Returns.TotalOutstandingAmountDueByPaymentMethod(paymentMethod)
        Next


        Return o
    End Function

    ''' <summary>
    ''' Starts from the full balance, or from the balance for one method when paymentMethods is MAIL
    ''' or ONLINE. Only for ONLINE does it then look at active, submitted returns and their pending
    ''' allocations. Each allocation whose payment is found adds to totalPendingAllocations, and
    ''' only those whose payment status is PENDING are also taken off the balance. Example: a
    ''' balance of 100, a PENDING allocation of 30 and another of 20 in a different status give
    ''' totalPendingAllocations 50 and a result of 70.
    ''' </summary>
    Public Function BalanceOwedMinusScheduledPayments(paymentMethods As String, ByRef totalPendingAllocations As Decimal) As Decimal
        ' The ByRef total is cleared first, so a caller's earlier value is never carried into the
        ' sum.
        totalPendingAllocations = 0
        Dim amountOwed = BalanceOwed()

        If paymentMethods = "MAIL" Or paymentMethods = "ONLINE" Then
            amountOwed = BalanceOwedByPaymentMethod(paymentMethods)
        End If

        For Each tAcct As cAccount In Me
            For Each tRet As cReturn In tAcct.Returns
                If (tRet.IsActive AndAlso tRet.IsSubmitted) Then
                    If (paymentMethods = "ONLINE") Then
                        ' A fresh collection is created for each return, so allocations from one
                        ' return never mix with those of another.
                        Dim tPendingAllocations As cPendingAllocations = New cPendingAllocations(_DB, GlobalClass)
                        tPendingAllocations.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & CStr(tRet.ID))
                        For Each tPendingAllocation As cPendingAllocation In tPendingAllocations
                            Dim tPendingPayment As cPendingPayment = New cPendingPayment(_DB, GlobalClass)
                            tPendingPayment.Load("SELECT * FROM tblPendingPayment WITH(NOLOCK) WHERE PendingPaymentID = " & CStr(tPendingAllocation.PendingPaymentID))
                            ' An ID above zero is taken to mean the payment row was found;
                            ' allocations with no such payment change neither total.
                            If tPendingPayment.ID > 0 Then
                                totalPendingAllocations += tPendingAllocation.Amount
                                ' ToUpper makes the status check ignore case.
                                If (tPendingPayment.Status.ToUpper = "PENDING") Then
                                    amountOwed -= tPendingAllocation.Amount
                                End If
                            End If
                        Next
                    End If
                End If
            Next
        Next

        ' Floors the result at zero, so with 100 owed and 120 pending the method returns 0 rather
        ' than -20.
        If amountOwed < 0 Then amountOwed = 0

        Return amountOwed
    End Function

    ''' <summary>
    ''' Loads accounts that are not closed and whose CloseEffectiveDate falls on or before the given
    ''' day. Only pDate.Date is bound, so a time such as 14:30 is dropped and the comparison uses
    ''' midnight of that day.
    ''' </summary>
    Public Function LoadPendingStatusChangeAccounts(ByVal pDate As DateTime) As Integer
        Dim sSQL As String = "SELECT * FROM tblAccount WITH(NOLOCK) WHERE Status <> 'C' And CloseEffectiveDate <= @ShortDate"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("ShortDate", pDate.Date))
        Return Load(cmd)
    End Function

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
    <IndexInfoItem("_dta_index_tblAccount_31_512824989__K6_K1_K9_2_7", "", False, False, False, "tblAccount", "Status,AccountID,UserID")> _
<System.ComponentModel.Description("Load a collection based on the _dta_index_tblAccount_31_512824989__K6_K1_K9_2_7 index on the Status,AccountID,UserID columns"), _
 System.ComponentModel.Category("IndexBasedLoadBy")> _
Public Overridable Overloads Function LoadByStatusAccountIDUserID(ByVal pStatus As String, ByVal pAccountID As Integer, ByVal pUserID As Integer) As Integer
        ' All three columns must match. AccountID is the primary key under PK_tblAccount, so at
        ' most one row is loaded.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE Status = @Status AND AccountID = @AccountID AND UserID = @UserID"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@Status", pStatus))
        cmd.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        cmd.Parameters.Add(_DB.Param("@UserID", pUserID))
        Dim l As Integer = Load(cmd)
        cmd.Dispose()
        Return l
    End Function

    <IndexInfoItem("IX_tblAccount_Community", "", False, False, False, "tblAccount", "Community")> _
    <System.ComponentModel.Description("Load a collection based on the IX_tblAccount_Community index on the Community column"), _
     System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadByCommunity(ByVal pCommunity As String) As Integer
        ' Loads every account whose Community equals the given value exactly.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE Community = @Community"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@Community", pCommunity))
        Dim l As Integer = Load(cmd)
        cmd.Dispose()
        Return l
    End Function

    <IndexInfoItem("IX_tblAccount_User", "", False, False, False, "tblAccount", "UserID")> _
<System.ComponentModel.Description("Load a collection based on the IX_tblAccount_User index on the UserID column"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
Public Overridable Overloads Function LoadByUserID(ByVal pUserID As Integer) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE UserID = @UserID"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@UserID", pUserID))
        Dim l As Integer = Load(cmd)
        cmd.Dispose()
        Return l
    End Function

    <IndexInfoItem("IX_tblAccountOldAccount", "", False, False, False, "tblAccount", "OldAccountID")> _
<System.ComponentModel.Description("Load a collection based on the IX_tblAccountOldAccount index on the OldAccountID column"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
Public Overridable Overloads Function LoadByOldAccountID(ByVal pOldAccountID As String) As Integer
        ' OldAccountID is bound as a string, unlike the integer keys used elsewhere in this class.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE OldAccountID = @OldAccountID"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@OldAccountID", pOldAccountID))
        Dim l As Integer = Load(cmd)
        cmd.Dispose()
        Return l
    End Function

    <IndexInfoItem("PK_tblAccount", "", True, True, True, "tblAccount", "AccountID")> _
<System.ComponentModel.Description("Load a collection based on the PK_tblAccount index on the AccountID column (PRIMARY KEY)"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
Public Overridable Overloads Function LoadByAccountID(ByVal pAccountID As Integer) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE AccountID = @AccountID"
        Dim cmd As DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        Dim l As Integer = Load(cmd)
        cmd.Dispose()
        Return l
    End Function


    <System.ComponentModel.Description("Get an object in this collection based on the _dta_index_tblAccount_31_512824989__K6_K1_K9_2_7 index on the Status,AccountID,UserID columns"), _
System.ComponentModel.Category("IndexBasedGetBy")> _
Public Overridable Overloads Function GetByStatusAccountIDUserID(ByVal pStatus As String, ByVal pAccountID As Integer, ByVal pUserID As Integer) As cAccount
        ' With more than 25 items, the loaded accounts are scanned in order and the first match on
        ' all three properties is returned. With 25 or fewer, the lookup goes to the inherited
        ' GetItemByFieldsValues.
        If Me.Count > 25 Then
            Dim item As cAccount
            For Each item In Me
                If item.Status = pStatus AndAlso item.AccountID = pAccountID AndAlso item.UserID = pUserID Then
                    Return item
                End If
            Next
        Else
            ' The name array and value array are paired by position, so their order must stay
            ' aligned.
            Return CType(GetItemByFieldsValues(New String() {"Status", "AccountID", "UserID"}, New Object() {pStatus, pAccountID, pUserID}), cAccount)
        End If
        Return Nothing
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAccount_Community index on the Community column"), _
        System.ComponentModel.Category("IndexBasedGetBy")> _
        Public Overridable Overloads Function GetByCommunity(ByVal pCommunity As String) As cAccount
        ' The field name is passed as text and must match the name the base lookup expects; the
        ' result is cast to cAccount.
        Return CType(GetItemByFieldValue("Community", pCommunity), cAccount)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAccount_User index on the UserID column"), _
        System.ComponentModel.Category("IndexBasedGetBy")> _
        Public Overridable Overloads Function GetByUserID(ByVal pUserID As Integer) As cAccount
        Return CType(GetItemByFieldValue("UserID", pUserID), cAccount)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAccountOldAccount index on the OldAccountID column"), _
        System.ComponentModel.Category("IndexBasedGetBy")> _
        Public Overridable Overloads Function GetByOldAccountID(ByVal pOldAccountID As String) As cAccount
        Return CType(GetItemByFieldValue("OldAccountID", pOldAccountID), cAccount)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblAccount index on the AccountID column (PRIMARY KEY)"), _
        System.ComponentModel.Category("IndexBasedGetBy")> _
        Public Overridable Overloads Function GetByAccountID(ByVal pAccountID As Integer) As cAccount
        Return CType(GetItemByFieldValue("AccountID", pAccountID), cAccount)
    End Function

End Class
