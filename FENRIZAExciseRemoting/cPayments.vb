' Holds a set of payment records and offers several ways to fill it from the database: by return,
' account, user, cashier date range, exact cashier date or primary key. Each loader builds a SQL
' command and hands it to the base Load. The two allocation properties query the allocation table
' for the payments held when they are first read, and cache the result. Refresh clears both caches
' so they are rebuilt against the reloaded payments. TotalTakenIn sums amounts over the loaded
' payments, optionally limited to one tax authority and to valid payments, while the GetBy methods
' search only items already loaded.
Imports FENRIZA.SharedRemoting
<Serializable()>
<SharedRemoting.Attributes.FENRIZATableInfo("tblPayment", "Payment Records linked to Transactions, consisting of payment items for VALBEVO petitions, etc.", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Generic, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPayment", CollectionClassName:="cPayments", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPayments : Inherits ExciseBaseDataCollection(Of cPayment)
    ''' <summary>
    ''' Cached allocation collections built on first read, where Nothing means not yet built;
    ''' Refresh resets both to Nothing.
    ''' </summary>
    Private _PaymentAllocations As cPaymentAllocations = Nothing
    Private _PaymentAllocationsExcludeVoids As cPaymentAllocations = Nothing
    Public ReadOnly Property PaymentAllocations() As cPaymentAllocations
        Get
            If _PaymentAllocations Is Nothing Then
                _PaymentAllocations = New cPaymentAllocations(_DB, GlobalClass)
                Dim sPaymentID As New Text.StringBuilder
                ' Skipping the query when the collection is empty avoids an IN () clause with no
                ' values, which is not valid SQL; the returned allocation collection is then empty
                ' and stays cached that way.
                If Me.Count > 0 Then
                    For Each pay As cPayment In Me
                        If sPaymentID.Length <> 0 Then sPaymentID.Append(",")
                        ' IDs are joined with commas, so payments with IDs 5 and 9 give the list
                        ' 5,9.
                        sPaymentID.Append(pay.ID)
                    Next
                    _PaymentAllocations.Load("SELECT * FROM " & _PaymentAllocations.GetTableName & " WITH(NOLOCK) WHERE PaymentID IN (" & sPaymentID.ToString & ")")
                End If
            End If
            ' The cached set reflects the payments held at first read; payments added later are
            ' not covered until Refresh clears it.
            Return _PaymentAllocations
        End Get
    End Property
        Public ReadOnly Property PaymentAllocationExcludeVoids() As cPaymentAllocations
        Get
            ' This keeps its own cached field, separate from PaymentAllocations, so it returns
            ' only allocations that are not voids or reversals until Refresh.
            If _PaymentAllocationsExcludeVoids Is Nothing Then
                _PaymentAllocationsExcludeVoids = New cPaymentAllocations(_DB, GlobalClass)
                Dim sPaymentID As New Text.StringBuilder
                If Me.Count > 0 Then
                    For Each pay As cPayment In Me
                        If sPaymentID.Length <> 0 Then sPaymentID.Append(",")
                        sPaymentID.Append(pay.ID)
                    Next
                    _PaymentAllocationsExcludeVoids.Load("SELECT * FROM " & _PaymentAllocationsExcludeVoids.GetTableName & " WITH(NOLOCK) WHERE [STATUS] <> 'REVERSAL'  AND [STATUS] <> 'VOID' AND PaymentID IN (" & sPaymentID.ToString & ")")
                End If
            End If
            Return _PaymentAllocationsExcludeVoids
        End Get
    End Property
    ''' <summary>
    ''' Clears both allocation caches after the base refresh, so the next read queries against the
    ''' current payment IDs instead of returning allocations of the previous set.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        _PaymentAllocations = Nothing
        _PaymentAllocationsExcludeVoids = Nothing
    End Sub
    Public Function LoadByReturnID(ByVal piReturnID As Integer) As Integer
        ' DISTINCT is needed because the join yields one row per allocation, so a payment split
        ' into several allocations on the same return would otherwise appear more than once. The
        ' ON clause names tblPayment directly, so this and the other join queries depend on
        ' GetTableName naming that same table.
        Dim sSQL As String = "SELECT DISTINCT " & GetTableName() & ".* FROM " & GetTableName() & " WITH(NOLOCK) INNER JOIN tblPaymentAllocation WITH(NOLOCK) ON tblPaymentAllocation.PaymentID = tblPayment.PaymentID WHERE tblPaymentAllocation.ReturnID = @ReturnID"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("ReturnID", piReturnID))
        Return MyBase.Load(cmd)
    End Function
        Public Function LoadByReturnID_ExcludeVoids(ByVal piReturnID As Integer) As Integer
        Dim sSQL As String = "SELECT DISTINCT {0}.* FROM {1} WITH(NOLOCK) INNER JOIN tblPaymentAllocation WITH(NOLOCK) ON tblPaymentAllocation.PaymentID  = tblPayment.PaymentID WHERE tblPayment.PaymentType <> '{2}' AND tblPayment.[STATUS] <> '{3}' AND tblPaymentAllocation.ReturnID = {4} "
        ' Both {0} and {1} receive the table name, payments of type AMENDED and with status VOID
        ' are excluded, and the return ID is written into the query text rather than passed as a
        ' parameter.
        sSQL = String.Format(sSQL, GetTableName, GetTableName, "AMENDED", "VOID", piReturnID)
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        Return MyBase.Load(cmd)
    End Function
    Public Function LoadByAccountID(ByVal piAccountID As Integer) As Integer
        ' Reaches payments through their allocations to any return belonging to the account;
        ' DISTINCT keeps a payment allocated to several of that account's returns to a single row.
        Dim sSQL As String = "SELECT DISTINCT " & GetTableName() & ".* FROM " & GetTableName() & " WITH(NOLOCK) INNER JOIN tblPaymentAllocation WITH(NOLOCK) ON tblPaymentAllocation.PaymentID = tblPayment.PaymentID WHERE tblPaymentAllocation.ReturnID IN (SELECT ReturnID FROM tblReturn WHERE AccountID =  @AccountID)"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("AccountID", piAccountID))
        Return MyBase.Load(cmd)
    End Function
    Public Function LoadByUserID(ByVal piUserID As Integer) As Integer
        ' Nested subqueries walk from user to accounts to returns; payments with no allocation
        ' rows are never found by this or the other join-based loaders.
        Dim sSQL As String = "SELECT DISTINCT " & GetTableName() & ".* FROM " & GetTableName() & " WITH(NOLOCK) INNER JOIN tblPaymentAllocation WITH(NOLOCK) ON tblPaymentAllocation.PaymentID = tblPayment.PaymentID WHERE tblPaymentAllocation.ReturnID IN (SELECT ReturnID FROM tblReturn (nolock) WHERE AccountID IN (SELECT AccountID FROM tblAccount (nolock) WHERE UserID =  @UserID))"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("UserID", piUserID))
        Return MyBase.Load(cmd)
    End Function
    Public Function LoadByUserIDExcludeVoids(ByVal piUserID As Integer) As Integer
        ' Same user-to-returns walk as LoadByUserID, with amended payment types and void payments
        ' filtered out through parameters; PaymentType is unqualified here, so it resolves to the
        ' payment table's column only while the allocation table has no column of that name.
        Dim sSQL As String = "SELECT DISTINCT " & GetTableName() & ".* FROM " & GetTableName() & " WITH(NOLOCK) INNER JOIN tblPaymentAllocation WITH(NOLOCK) ON tblPaymentAllocation.PaymentID = tblPayment.PaymentID WHERE PaymentType <> @PaymentType AND tblPayment.[STATUS] <> @Status AND tblPaymentAllocation.ReturnID IN (SELECT ReturnID FROM tblReturn WHERE AccountID IN (SELECT AccountID FROM tblAccount WHERE UserID =  @UserID))"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("UserID", piUserID))
        cmd.Parameters.Add(_DB.Param("PaymentType", "AMENDED"))
        cmd.Parameters.Add(_DB.Param("Status", "VOID"))
        Return MyBase.Load(cmd)
    End Function
    Public Function LoadBetweenAccountingDates(ByVal pdStartDate As Date, ByVal pdEndDate As Date) As Integer
        ' The range is half-open: the start is included and the end excluded, so to cover one
        ' whole day pass that day as the start and the following day as the end.
        Dim sSQL As String = "SELECT * FROM " & GetTableName() & " WITH(NOLOCK) WHERE CashierDate >= @StartDate AND CashierDate < @EndDate"
        Dim cmd As Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("StartDate", pdStartDate))
        cmd.Parameters.Add(_DB.Param("EndDate", pdEndDate))
        Return MyBase.Load(cmd)
    End Function
    ''' <summary>
    ''' Sums PaymentAmount over the loaded payments. A tax authority ID of 0 takes every payment;
    ''' otherwise a payment counts when at least one of its accounts has a community whose tax
    ''' authority ID matches, and the inner loop stops at the first match.
    ''' </summary>
    Public Function TotalTakenIn(ByVal pTaxauthorityID As Integer, Optional ByVal bExcludeVoid As Boolean = True) As Decimal
        Dim decTotal As Decimal = 0
        For Each pay As cPayment In Me
            Dim accounts As cAccounts = pay.GetAccounts
            Dim IncludeThisAccount As Boolean = False
            If pTaxauthorityID = 0 Then
                IncludeThisAccount = True
            Else
                For Each acct As cAccount In accounts
                    Try
                        ' Any failure while resolving the community or its tax authority is
                        ' rethrown with the account ID and community code, so one bad community
                        ' code stops the whole total instead of skipping that account.
                        If acct.CommunityClass.TaxAuthorityClass.ID = pTaxauthorityID Then
                            IncludeThisAccount = True
                            Exit For
                        End If
                    Catch ex As Exception
                        Throw New ApplicationException("Account# " & acct.ID & " has an invalid Community Code: " & acct.Community, ex)
                    End Try
                Next
            End If
            If IncludeThisAccount Then
                ' With the default, payments whose IsValid is False are left out. Example: a valid
                ' payment of 100 and an invalid one of 40 give 100 by default and 140 when
                ' bExcludeVoid is False.
                If (bExcludeVoid = False) OrElse (pay.IsValid) Then
                    decTotal += pay.PaymentAmount
                End If
            End If
        Next
        Return decTotal
    End Function
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' The database and global object are handed to the base; the allocation properties build their
    ''' collections from the same _DB and GlobalClass.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
    
#Region "cPayments Class - Indexed Collections"
    
#Region "IX_tblPaymentAccountingDate Index - cPayments Class - Index Based LoadBy Methods"
    '------------------------------------------------------------------------------------------------
    '-- Create a collection of objects based on the IX_tblPaymentAccountingDate index on the CashierDate column
    '------------------------------------------------------------------------------------------------
    <SharedRemoting.Attributes.IndexInfoItem("IX_tblPaymentAccountingDate","",False,False,False,"tblPayment","CashierDate")> _
    <System.ComponentModel.Description("Load a collection based on the IX_tblPaymentAccountingDate index on the CashierDate column")> _
    <System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadByCashierDate(ByVal pCashierDate as Date) As Integer

        ' Matches CashierDate exactly, unlike LoadBetweenAccountingDates, so a stored value with a
        ' time part only matches a parameter with that same time.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & _
            Me.GetTableName & " WITH (NOLOCK) " & _
            "WHERE CashierDate = @CashierDate"

        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@CashierDate", pCashierDate))
        Dim returnValue As Integer = MyBase.Load(cmd)
        ' The command is disposed once Load has returned and is not kept by the collection.
        cmd.Dispose()
        Return returnValue

    End Function
#End Region
    
#Region "PK_tblPayment Index - cPayments Class - Index Based LoadBy Methods"
    '------------------------------------------------------------------------------------------------
    '-- Create a collection of objects based on the PK_tblPayment index on the PaymentID column (PRIMARY KEY)
    '------------------------------------------------------------------------------------------------
    <SharedRemoting.Attributes.IndexInfoItem("PK_tblPayment","",True,True,True,"tblPayment","PaymentID")> _
    <System.ComponentModel.Description("Load a collection based on the PK_tblPayment index on the PaymentID column (PRIMARY KEY)")> _
    <System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadByPaymentID(ByVal pPaymentID as Integer) As Integer

        ' PaymentID is the primary key, so at most one row is loaded.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & _
            Me.GetTableName & " WITH (NOLOCK) " & _
            "WHERE PaymentID = @PaymentID"

        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@PaymentID", pPaymentID))
        Dim returnValue As Integer = MyBase.Load(cmd)
        cmd.Dispose()
        Return returnValue

    End Function
#End Region
    
#Region "IX_tblPaymentAccountingDate Index - cPayments Class - Index Based GetBy Methods"
    '------------------------------------------------------------------------------------------------
    '-- Get an object in this collection based on the IX_tblPaymentAccountingDate index on the CashierDate column
    '------------------------------------------------------------------------------------------------
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblPaymentAccountingDate index on the CashierDate column")> _
    <System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Overloads Function GetByCashierDate(ByVal pCashierDate as Date) As cPayment

        ' Searches items already in this collection through GetItemByFieldValue; nothing is read
        ' from the database, so one of the Load methods must run first.
        Return GetItemByFieldValue("CashierDate", pCashierDate)

    End Function
#End Region
    
#Region "PK_tblPayment Index - cPayments Class - Index Based GetBy Methods"
    '------------------------------------------------------------------------------------------------
    '-- Get an object in this collection based on the PK_tblPayment index on the PaymentID column (PRIMARY KEY)
    '------------------------------------------------------------------------------------------------
    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblPayment index on the PaymentID column (PRIMARY KEY)")> _
    <System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Overloads Function GetByPaymentID(ByVal pPaymentID as Integer) As cPayment

        ' Like GetByCashierDate, this looks only at loaded items, so a payment that exists in the
        ' table but was not loaded is not found.
        Return GetItemByFieldValue("PaymentID", pPaymentID)

    End Function
#End Region
    
#End Region
    
End Class
