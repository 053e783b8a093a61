' Collection of tblSnapshotReturn rows, each held as a cSnapshotReturn, filled from the database
' by LoadBy methods and searched in memory by GetBy methods. Each LoadBy method builds a SELECT of
' the mapped columns with a NOLOCK hint and one parameter per filter value, passes the command to
' the base Load, disposes it and returns Load's result. The GetBy methods look only through items
' already in the collection, so a matching LoadBy call must come first. ParentReturn gives the
' parent item typed as a cReturn when one is set.
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' This class represents a collection of items in the tblSnapshotReturn table
''' </summary>
<Serializable(), FENRIZATableInfo("tblSnapshotReturn", "Older Copies of Returns stored when payments are made", FENRIZATableInfo.eClassType.SingleClass, FENRIZATableInfo.eCollectionOrItem.Collection, SingleClassName:="cSnapshotReturn", CollectionClassName:="cSnapshotReturns")> _
Public Class cSnapshotReturns
    Inherits ExciseBaseDataCollection(Of cSnapshotReturn)


    ''' <summary>
    ''' If this collection was loaded via a LoadByXXXX() method,
    ''' then this returns the parent collection object or the
    ''' parent item instance
    ''' </summary>
    Public ReadOnly Property ParentReturn() As cReturn
        Get
            ' Returns Nothing when no parent item is set; a parent of another type makes CType
            ' throw InvalidCastException.
            If (Not Me.ParentItem Is Nothing) Then Return CType(Me.ParentItem, cReturn)
            Return Nothing
        End Get
    End Property



    ''' <summary>
    ''' This method re-loads the object in this collection from the
    ''' database requesting only those objects that belong to the same 
    ''' grouping as the parent object instance. 
    ''' </summary>
    ''' <param name="piReturnID">The ReturnID of the parent item</param>
    ''' <returns></returns>
    Public Function LoadByReturnID(ByVal piReturnID As Integer) As Integer
        Dim lcSQL As String
        ' The column list and table name come from the base class, so the query selects every
        ' mapped column of the item type.
        lcSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName
        ' Filters on OriginalReturnID, the same column LoadByOriginalReturnID uses. NOLOCK lets
        ' the read run without waiting on locks, so it can return rows from uncommitted
        ' transactions.
        lcSQL &= " WITH(NOLOCK) WHERE OriginalReturnID = @ReturnID"
        Dim lc As System.Data.Common.DbCommand = Me._DB.GetCommand(lcSQL)
        ' The ID travels as a command parameter rather than being joined into the SQL text.
        lc.Parameters.Add(Me._DB.Param("ReturnID", piReturnID))
        ' Load runs the command and fills this collection; its integer result goes straight back
        ' to the caller.
        Dim liResult As Integer = Me.Load(lc)
        lc.Dispose()
        Return liResult
    End Function

    ''' <summary>
    ''' Creates a new empty instance
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Creates a new empty instances associates it with the provided FENRIZADataBase
    ''' instance and the global instance
    ''' </summary>
    ''' <param name="pDB">An instance of an existing FENRIZADataBase object that 
    ''' will be used to communicate with the database underlying this data</param>
    ''' <param name="pGlobal">An instance of the global object to be used when 
    ''' initializing this new object</param>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub


    <IndexInfoItem("IX_tblAmendedReturn_Account", "", False, False, False, "tblSnapshotReturn", "AccountID")> _
<System.ComponentModel.Description("Load a collection based on the IX_tblAmendedReturn_Account index on the AccountID column"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByAccountID(ByVal pAccountID As Integer) As Integer
        Dim lcSQL As String
        lcSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName
        lcSQL &= " WITH (NOLOCK) "
        lcSQL &= " WHERE AccountID = @AccountID"
        Dim lc As System.Data.Common.DbCommand = Me._DB.GetCommand(lcSQL)
        ' Values are bound as parameters, so the SQL text stays the same whatever account is
        ' requested.
        lc.Parameters.Add(Me._DB.Param("@AccountID", pAccountID))
        Dim liResult As Integer = Me.Load(lc)
        lc.Dispose()
        Return liResult
    End Function


    <IndexInfoItem("IX_tblAmendedReturn_OriginalReturnID", "", False, False, False, "tblSnapshotReturn", "OriginalReturnID")> _
<System.ComponentModel.Description("Load a collection based on the IX_tblAmendedReturn_OriginalReturnID index on the OriginalReturnID column"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByOriginalReturnID(ByVal pOriginalReturnID As Integer) As Integer
        Dim lcSQL As String
        lcSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName
        lcSQL &= " WITH (NOLOCK) "
        lcSQL &= " WHERE OriginalReturnID = @OriginalReturnID"
        Dim lc As System.Data.Common.DbCommand = Me._DB.GetCommand(lcSQL)
        lc.Parameters.Add(Me._DB.Param("@OriginalReturnID", pOriginalReturnID))
        Dim liResult As Integer = Me.Load(lc)
        lc.Dispose()
        Return liResult
    End Function


    <IndexInfoItem("IX_tblAmendedReturn_ReturnTypEMonthYear", "", False, False, False, "tblSnapshotReturn", "ReturnType,ReturnYear,ReturnMonth")> _
<System.ComponentModel.Description("Load a collection based on the IX_tblAmendedReturn_ReturnTypEMonthYear index on the ReturnType,ReturnYear,ReturnMonth columns"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByReturnTypeReturnYearReturnMonth(ByVal pReturnType As String, ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer) As Integer
        Dim lcSQL As String
        lcSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName
        lcSQL &= " WITH (NOLOCK) "
        ' The three conditions are joined with AND, so only rows that match the type, year and
        ' month together are loaded.
        lcSQL &= " WHERE ReturnType = @ReturnType AND ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth"
        Dim lc As System.Data.Common.DbCommand = Me._DB.GetCommand(lcSQL)
        lc.Parameters.Add(Me._DB.Param("@ReturnType", pReturnType))
        lc.Parameters.Add(Me._DB.Param("@ReturnYear", pReturnYear))
        lc.Parameters.Add(Me._DB.Param("@ReturnMonth", pReturnMonth))
        Dim liResult As Integer = Me.Load(lc)
        lc.Dispose()
        Return liResult
    End Function


    <IndexInfoItem("PK_tblAmendedReturn", "", True, True, True, "tblSnapshotReturn", "SnapshotReturnID")> _
<System.ComponentModel.Description("Load a collection based on the PK_tblAmendedReturn index on the SnapshotReturnID column (PRIMARY KEY)"), _
System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadBySnapshotReturnID(ByVal pSnapshotReturnID As Integer) As Integer
        Dim lcSQL As String
        lcSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName
        lcSQL &= " WITH (NOLOCK) "
        ' SnapshotReturnID is the primary key, so this query loads at most one row.
        lcSQL &= " WHERE SnapshotReturnID = @SnapshotReturnID"
        Dim lc As System.Data.Common.DbCommand = Me._DB.GetCommand(lcSQL)
        lc.Parameters.Add(Me._DB.Param("@SnapshotReturnID", pSnapshotReturnID))
        Dim liResult As Integer = Me.Load(lc)
        lc.Dispose()
        Return liResult
    End Function


    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAmendedReturn_Account index on the AccountID column"), _
System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByAccountID(ByVal pAccountID As Integer) As cSnapshotReturn
        ' Searches only loaded items; when several snapshots share an account, which one comes
        ' back is decided by GetItemByFieldValue.
        Return Me.GetItemByFieldValue("AccountID", pAccountID)
    End Function


    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAmendedReturn_OriginalReturnID index on the OriginalReturnID column"), _
System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByOriginalReturnID(ByVal pOriginalReturnID As Integer) As cSnapshotReturn
        ' As with the account lookup, an original return can have several snapshots, and this
        ' returns a single item.
        Return Me.GetItemByFieldValue("OriginalReturnID", pOriginalReturnID)
    End Function


    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAmendedReturn_ReturnTypEMonthYear index on the ReturnType,ReturnYear,ReturnMonth columns"), _
System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByReturnTypeReturnYearReturnMonth(ByVal pReturnType As String, ByVal pReturnYear As Integer, ByVal pReturnMonth As Integer) As cSnapshotReturn
        ' With more than 25 items the collection is scanned directly using typed comparisons; with
        ' 25 or fewer the generic field-name lookup is used. For example, 26 loaded snapshots take
        ' the loop, while 25 go to GetItemByFieldsValues.
        If (Me.Count > 25) Then
            Dim lc As System.Collections.Generic.IEnumerator(Of cSnapshotReturn) = Nothing
            Try
                ' The cast selects the enumerator of the Collection(Of cSnapshotReturn) base type.
                lc = CType(Me, System.Collections.ObjectModel.Collection(Of cSnapshotReturn)).GetEnumerator
                Do While lc.MoveNext
                    Dim cl As cSnapshotReturn = lc.Current
                    ' The first item matching all three values is returned and the scan stops
                    ' there.
                    If (cl.ReturnType = pReturnType AndAlso cl.ReturnYear = pReturnYear AndAlso cl.ReturnMonth = pReturnMonth) Then Return cl
                Loop
            Finally
                ' Runs even when the loop returns early, so the enumerator is always disposed.
                If lc IsNot Nothing Then lc.Dispose()
            End Try
            ' Reached only when no loaded item matches all three values.
            Return Nothing
        Else
            ' Field names and values pair up by position, so both arrays must list the fields in
            ' the same order.
            Dim laFields() As String = {"ReturnType", "ReturnYear", "ReturnMonth"}
            Dim laValues() As Object = {pReturnType, pReturnYear, pReturnMonth}
            Return Me.GetItemByFieldsValues(laFields, laValues)
        End If
    End Function


    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblAmendedReturn index on the SnapshotReturnID column (PRIMARY KEY)"), _
System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetBySnapshotReturnID(ByVal pSnapshotReturnID As Integer) As cSnapshotReturn
        ' Matches on the primary key, so at most one loaded item can qualify.
        Return Me.GetItemByFieldValue("SnapshotReturnID", pSnapshotReturnID)
    End Function

End Class
