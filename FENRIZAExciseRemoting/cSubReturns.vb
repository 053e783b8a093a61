Imports System.Data.Common
Imports System.Collections.ObjectModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

''' <summary>
'''   Class representing a collection of SubReturn items from the datatable "tblSubReturn" in the database.
''' </summary>
<Serializable(), FENRIZATableInfo("tblSubReturn", "Sub Return containing individual gross receipts, etc for Managed Accounts")> _
Public Class cSubReturns
    Inherits ExciseBaseDataCollection(Of cSubReturn)

#Region "Properties"
    ''' <summary>
    '''  Returns the reference to the Parent Return Object by value, Nothing if not initialized
    ''' </summary>
    ''' <value>return object - via InitCC (Only gets the current parent object if it is valid/populated</value>
    ''' <returns>cReturn</returns>
    Public ReadOnly Property ParentReturn() As cReturn
        Get
            ' This returns Nothing when there is no parent item. A parent that is not a
            ' cReturn raises InvalidCastException from CType.
            If Not ParentItem Is Nothing Then
                Return CType(MyBase.ParentItem(), cReturn)
            Else
                Return Nothing
            End If
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Returns a value indicating whether this collection contains a subitem for the desired account ID 
    ''' </summary>
    ''' <param name="piAccountID">Integer: AccountID to query on in this collection</param>
    ''' <returns>Boolean</returns>
    ''' <remarks>Checks based on OwnerAccountID</remarks>
    Public Function HasSubItemForAccount(ByVal piAccountID As Integer) As Boolean
        ' GetByOwnerAccountID returns one match or Nothing. Any single match makes this True,
        ' and further matches are not counted.
        If Me.GetByOwnerAccountID(piAccountID) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Data Methods"

    ''' <summary>
    ''' Returns the total gross receipts combined for all members of this subreturn collection.
    ''' </summary>
    ''' <returns>Decimal</returns>
    Public Function TotalGrossReceipts() As Decimal
        ' An empty collection totals 0.
        Dim decTotal As Decimal = 0
        For Each cItem As cSubReturn In Me
            ' If the sum exceeds Decimal's range, Decimal addition throws OverflowException;
            ' it does not wrap.
            decTotal += cItem.GrossReceipts
        Next

        Return decTotal
    End Function

    ''' <summary>
    ''' Returns the total exempted receipts combined for all members of this subreturn collection.
    ''' </summary>
    ''' <returns>Decimal</returns>
    Public Function TotalExempt() As Decimal
        Dim decTotal As Decimal = 0
        For Each cItem As cSubReturn In Me
            ' The items are summed with their current values, so edits made after loading are
            ' included. This total is computed separately from TotalGrossReceipts.
            decTotal += cItem.ExemptReceipts
        Next

        Return decTotal
    End Function

    ''' <summary>
    ''' Loads all the sub returns for the associated integer variable ReturnID.  (ParentReturnID)
    ''' </summary>
    ''' <param name="piReturnID">ReturnID we wish to select by</param>
    ''' <returns>Integer: Number of records loaded into the collection</returns>
    Public Function LoadByReturnID(piReturnID As Integer) As Integer
        'Load all "cSubReturn" in the database for this "piReturnID"
        Dim strSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName() & _
                               " WITH(NOLOCK) WHERE ParentReturnID = @ReturnID order by [DisplayOrder]"
        ' This uses the same filter as LoadByParentReturnID but adds ORDER BY DisplayOrder.
        ' Use this one when the order of items matters.
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)
        cmdLoadBy.Parameters.Add(_DB.Param("ReturnID", piReturnID))
        Return Me.Load(cmdLoadBy)
    End Function

    ''' <summary>
    ''' Function to load all unsubmitted returns selecting on both account numbers
    ''' </summary>
    ''' <param name="piOwnerAccountID">AccountID of the account this is linked to</param>
    ''' <param name="pManagedByAccountID">AccountID of the managing account</param>
    ''' <returns>Integer: Number of records loaded into the collection</returns>
    ''' <remarks>Choose two accounts and load all unsubmitted records between both</remarks>
    Public Function LoadAllUnsubmittedForManagedAccountID(ByVal piOwnerAccountID As Integer, ByVal pManagedByAccountID As Integer) As Integer
        ' Unsubmitted means the parent tblReturn row has a NULL SubmittedDate. The inner join
        ' drops sub returns whose ParentReturnID has no tblReturn row. tblSubReturn is written
        ' out here, so it must stay in line with the table named in the class attribute. The
        ' field list is built for this table's name because the join also brings in
        ' tblReturn's columns.
        Dim strSQL As String = "SELECT  " & Me.GetCSVListofDBFields(Me.GetTableName) & System.Environment.NewLine & _
                                "FROM         tblSubReturn WITH(NOLOCK) INNER JOIN" & System.Environment.NewLine & _
                                "                      tblReturn WITH(NOLOCK) ON tblSubReturn.ParentReturnID = tblReturn.ReturnID" & System.Environment.NewLine & _
                                "WHERE     (tblReturn.SubmittedDate IS NULL) AND (tblSubReturn.OwnerAccountID = @OwnerAccountID) AND (tblReturn.AccountID = @ManagedByAccountID)"
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)
        ' OwnerAccountID is taken from the sub return, while the managing account comes from
        ' the parent return's AccountID. Swapping the two arguments selects a different set of
        ' rows.
        cmdLoadBy.Parameters.Add(_DB.Param("OwnerAccountID", piOwnerAccountID))
        cmdLoadBy.Parameters.Add(_DB.Param("ManagedByAccountID", pManagedByAccountID))

        Return Me.Load(cmdLoadBy)
    End Function


    ''' <summary>
    ''' Function to load all unsubmitted returns selecting on the managing account number
    ''' </summary>
    ''' <param name="pManagedByAccountID">AccountID of the managing account</param>
    ''' <returns>Integer: Number of records loaded into the collection</returns>
    Public Function LoadAllUnsubmittedForManagedID(ByVal pManagedByAccountID As Integer) As Integer

        ' This is the same query without the owner filter. It loads every unsubmitted sub
        ' return on the managing account's returns, for all owners.
        Dim strSQL As String = "SELECT  " & Me.GetCSVListofDBFields(Me.GetTableName) & System.Environment.NewLine & _
                                "FROM         tblSubReturn WITH(NOLOCK) INNER JOIN" & System.Environment.NewLine & _
                                "                      tblReturn WITH(NOLOCK) ON tblSubReturn.ParentReturnID = tblReturn.ReturnID" & System.Environment.NewLine & _
                                "WHERE     (tblReturn.SubmittedDate IS NULL) AND (tblReturn.AccountID = @ManagedByAccountID)"
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)

        cmdLoadBy.Parameters.Add(_DB.Param("ManagedByAccountID", pManagedByAccountID))

        Return Me.Load(cmdLoadBy)
    End Function

#End Region

    ''' <summary>
    '''   Class Constructor, singular SubReturns 
    ''' </summary>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcSubReturns As new cSubReturns</code>
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        'this function intentionally left blank
    End Sub

    ''' <summary>
    '''  Class constructor passing the following items defined below..
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase - Database Connection Object</param>
    ''' <param name="pGlobal">FENRIZA.Excise.Remoting.cGlobal - Global settings class</param>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcSubReturns As new cSubReturns(Conn, Global)</code>
    ''' </remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        'this function intentionally left blank
    End Sub

#Region "Methods ""IndexBasedLoadBy"" | Update conditions if you want indexed based conditions"

    ''' <summary>
    ''' Loads a collection based on the PK_tblSubReturn index on the SubReturnID column which is the primary key  (Primary_Key)
    ''' </summary>
    ''' <param name="pSubReturnID">value to load the collection by</param>
    ''' <returns>The number of items loaded</returns>
    <IndexInfoItem("PK_tblSubReturn", "", True, True, True, "tblSubReturn", "SubReturnID"), _
     Description("Load a collection based on the PK_tblSubReturn index on the SubReturnID column (PRIMARY KEY)"), _
     Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadBySubReturnID(ByVal pSubReturnID As Integer) As Integer
        ' The filter is on the primary key, so at most one row loads.
        Dim strSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName() & " WITH (NOLOCK) " & _
                               "WHERE SubReturnID = @SubReturnID" 'Primary Key
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)
        cmdLoadBy.Parameters.Add(_DB.Param("@SubReturnID", pSubReturnID))
        Dim iRetVal As Integer = Me.Load(cmdLoadBy)
        ' The command is disposed once Load has returned its count.
        cmdLoadBy.Dispose()

        Return iRetVal
    End Function
    ''' <summary>
    ''' Loads a collection based on the IX_ParentReturnID index on the ParentReturnID column  (Non_Unique_Index)
    ''' </summary>
    ''' <param name="pParentReturnID">value to load the collection by</param>
    ''' <returns>The number of items loaded</returns>
    <IndexInfoItem("IX_ParentReturnID", "", False, False, False, "tblSubReturn", "ParentReturnID"), _
     Description("Load a collection based on the IX_ParentReturnID index on the ParentReturnID column"), _
     Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadByParentReturnID(ByVal pParentReturnID As Integer) As Integer
        Dim strSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName() & " WITH (NOLOCK) " & _
                               "WHERE ParentReturnID = @ParentReturnID"
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)
        cmdLoadBy.Parameters.Add(_DB.Param("@ParentReturnID", pParentReturnID))
        Dim iRetVal As Integer = Me.Load(cmdLoadBy)
        cmdLoadBy.Dispose()

        Return iRetVal
    End Function
    ''' <summary>
    ''' Loads a collection based on the IX_OwnerAccountID index on the OwnerAccountID column  (Non_Unique_Index)
    ''' </summary>
    ''' <param name="pOwnerAccountID">value to load the collection by</param>
    ''' <returns>The number of items loaded</returns>
    <IndexInfoItem("IX_OwnerAccountID", "", False, False, False, "tblSubReturn", "OwnerAccountID"), _
     Description("Load a collection based on the IX_OwnerAccountID index on the OwnerAccountID column"), _
     Category("IndexBasedLoadBy")> _
    Public Overridable Overloads Function LoadByOwnerAccountID(ByVal pOwnerAccountID As Integer) As Integer
        Dim strSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName() & " WITH (NOLOCK) " & _
                               "WHERE OwnerAccountID = @OwnerAccountID"
        Dim cmdLoadBy As DbCommand = Me._DB.GetCommand(strSQL)
        cmdLoadBy.Parameters.Add(_DB.Param("@OwnerAccountID", pOwnerAccountID))
        Dim iRetVal As Integer = Me.Load(cmdLoadBy)
        cmdLoadBy.Dispose()

        Return iRetVal
    End Function
#End Region

#Region "Methods ""IndexBasedGetBy"""
    ''' <summary>
    ''' Gets an object in this collection based on the PK_tblSubReturn index on the SubReturnID column which is the primary key  (Primary_Key)
    ''' </summary>
    ''' <param name="pSubReturnID">value to search the collection by</param>
    ''' <returns>cSubReturn or Nothing</returns>
    <Description("Get an object in this collection based on the PK_tblSubReturn index on the SubReturnID column (PRIMARY KEY)"), _
     Category("IndexBasedGetBy")> _
    Public Overridable Overloads Function GetBySubReturnID(ByVal pSubReturnID As Integer) As cSubReturn 'Primary Key
        ' The lookup is on the primary key, so at most one item can match.
        Return MyBase.GetItemByFieldValue("SubReturnID", pSubReturnID)
    End Function

    ''' <summary>
    ''' Gets an object in this collection based on the IX_ParentReturnID index on the ParentReturnID column  (Non_Unique_Index)
    ''' </summary>
    ''' <param name="pParentReturnID">value to search the collection by</param>
    ''' <returns>cSubReturn or Nothing</returns>
    <Description("Get an object in this collection based on the IX_ParentReturnID index on the ParentReturnID column"), _
     Category("IndexBasedGetBy")> _
    Public Overridable Overloads Function GetByParentReturnID(ByVal pParentReturnID As Integer) As cSubReturn 'Non-Unique
        ' The index is non-unique, so only one item comes back even when several share this
        ' ParentReturnID.
        Return MyBase.GetItemByFieldValue("ParentReturnID", pParentReturnID)
    End Function

    ''' <summary>
    ''' Gets an object in this collection based on the IX_OwnerAccountID index on the OwnerAccountID column  (Non_Unique_Index)
    ''' </summary>
    ''' <param name="pOwnerAccountID">value to search the collection by</param>
    ''' <returns>cSubReturn or Nothing</returns>
    <Description("Get an object in this collection based on the IX_OwnerAccountID index on the OwnerAccountID column"), _
     Category("IndexBasedGetBy")> _
    Public Overridable Overloads Function GetByOwnerAccountID(ByVal pOwnerAccountID As Integer) As cSubReturn 'Non-Unique
        ' This lookup is also non-unique and returns one item even when several share the
        ' OwnerAccountID. HasSubItemForAccount relies on it returning Nothing when there is no
        ' match.
        Return MyBase.GetItemByFieldValue("OwnerAccountID", pOwnerAccountID)
    End Function
#End Region

End Class 'SubReturns
