' Collects payment allocation rows from tblPaymentAllocation and turns them into account-credit
' figures. Each LoadBy function fills the collection with the rows matching one indexed column: it
' builds a parameterized SELECT and hands it to the base Load. TotalCredit and
' GetCreditHistoryTable read only items already loaded, so a load must run first. The GetBy
' functions search those loaded items and send no query of their own. GetCreditHistoryTable also
' looks up each creating user through GlobalClass and loads a cReturn for every row with a
' positive ReturnID.
Option Strict On
Option Explicit On

Imports System.ComponentModel
Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<System.Serializable(), FENRIZATableInfo("tblPaymentAllocation", "Allocation Link Table between Returns and Payments, also Tracks Account Credit", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPaymentAllocation", CollectionClassName:="cPaymentAllocations", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPaymentAllocations
  Inherits ExciseBaseDataCollection(Of cPaymentAllocation)


  ''' <summary>
  ''' Sums PriorCredit over every loaded item, so overpayments add and uses subtract. For example,
  ''' items of 100 and -40 give 60. An empty collection gives 0.
  ''' </summary>
  Public ReadOnly Property TotalCredit() As Decimal
    Get
      Dim mReturn As New Decimal
      mReturn = 0
      For Each lItem As cPaymentAllocation In Me
        mReturn += lItem.PriorCredit
      Next
      Return mReturn
    End Get
  End Property

  ''' <summary>
  ''' Builds one row per loaded item whose PriorCredit is not zero, in collection order. Type, Note
  ''' and ReturnLink are derived from the item's status, comment and linked return. Columns left
  ''' unset stay DBNull.
  ''' </summary>
  Public Function GetCreditHistoryTable() As DataTable
    Dim mReturn As New DataTable("CreditHistory")
    mReturn.Columns.Add("PaymentAllocationID", GetType(Integer))
    mReturn.Columns.Add("CreateDate", GetType(Date))
    mReturn.Columns.Add("Type", GetType(String))
    mReturn.Columns.Add("Amount", GetType(Double))
    mReturn.Columns.Add("Receipt", GetType(Integer))
    mReturn.Columns.Add("ReturnID", GetType(Integer))
    mReturn.Columns.Add("ReturnLink", GetType(String))
    mReturn.Columns.Add("CreatedBy", GetType(String))
    mReturn.Columns.Add("Note", GetType(String))

    For Each lItem As cPaymentAllocation In Me
      ' Items with zero PriorCredit carry no credit movement and are left out of the history
      ' entirely.
      If Not lItem.PriorCredit = 0 Then
        Dim mRow As DataRow = mReturn.NewRow
        mRow("PaymentAllocationID") = lItem.ID
        mRow("CreateDate") = lItem.CreateDate
        ' Decides whether the item's Comment is copied into Note at the end. The status cases and
        ' the comment markers below set it.
        Dim lAmendment As Boolean = False
        Dim lStatus As String = lItem.Status
        ' Maps raw status to a display label. OK splits by sign, so 25 shows as OVERPAYMENT and
        ' -25 as USE. REVERSAL and any unlisted status keep their raw text as the label.
        Select Case lItem.Status
          Case "OK"
            If lItem.PriorCredit > 0 Then
              lStatus = "OVERPAYMENT"
            Else
              lStatus = "USE"
            End If
          Case "VOID"
            lStatus = "VOIDED USE"
            lAmendment = True
          Case "REVERSAL"
            lAmendment = True
          Case "CREDITADJUST"
            lStatus = "ADJUSTMENT"
            lAmendment = True
          Case "AMENDED"
            ' AMENDED writes its own note from the amendment total. For example, -12.5 becomes
            ' "Return Amended by -" followed by 12.5 formatted as currency in the current culture.
            ' An amend marker in the comment replaces this note further down.
            Dim lAmendmentAmount As Decimal = lItem.TotalAmendmentAmount
            mRow("Note") = "Return Amended by " & If(lAmendmentAmount < 0, "-", "+") & Math.Abs(lAmendmentAmount).ToString("c")
          Case "TRANSFERFROM"
            ' The label carries the other account's ID, for example "XFER FROM 42"; TRANSFERTO
            ' does the same with "XFER TO".
            lStatus = "XFER FROM " & CStr(lItem.TransferAccountID)
            lAmendment = True
          Case "TRANSFERTO"
            lStatus = "XFER TO " & CStr(lItem.TransferAccountID)
            lAmendment = True
        End Select
        mRow("Type") = lStatus
        mRow("Amount") = lItem.PriorCredit
        mRow("Receipt") = lItem.PaymentID
        ' When the user lookup returns Nothing, the CreatedBy column shows N/A instead of failing.
        Dim lCreatedBy As cUser = GlobalClass.Users(lItem.CreateByUserID)
        Dim lCreatedByName As String
        If lCreatedBy IsNot Nothing Then
          lCreatedByName = lCreatedBy.UserCode
        Else
          lCreatedByName = "N/A"
        End If
        mRow("ReturnID") = lItem.ReturnID
        ' Only a positive ReturnID loads a return. A fresh cReturn is created and loaded for each
        ' such row on the same database, and otherwise ReturnLink stays DBNull.
        If lItem.ReturnID > 0 Then
          Dim lReturn As New cReturn(_DB, GlobalClass)
          lReturn.Load(lItem.ReturnID)
          mRow("ReturnLink") = lReturn.PeriodInEnglishHyperlinked
        End If
        mRow("CreatedBy") = lCreatedByName
        ' These comment markers force the comment into Note whatever the status, including OK and
        ' AMENDED.
        If lItem.Comment.Contains("Amend GrossTax Down:") Then
          lAmendment = True
        End If
        If lItem.Comment.Contains("Amend Penalty Down:") Then
          lAmendment = True
        End If
        ' Note is written only for amendment-type rows. Otherwise it stays DBNull, or keeps the
        ' AMENDED note.
        If lAmendment Then
          mRow("Note") = lItem.Comment
        End If
        mReturn.Rows.Add(mRow)
      End If
    Next
    Return mReturn
  End Function


  ' Here to help code completion find this as a class
  Public Sub New()
    MyBase.New()
  End Sub

  ' This constructor declaration should be copied to inherited classes
  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

  ''' <summary>
  ''' Selects the collection's field list from its table with NOLOCK, so the read can see
  ''' uncommitted rows. AllocationAccountID is sent as a parameter rather than concatenated into the
  ''' SQL. Returns whatever the base Load returns for the command, and the command is disposed
  ''' afterwards.
  ''' </summary>
  <Description("Load a collection based on the IX_tblPaymentAllocation_AllocationAccountID index on the AllocationAccountID column"), _
  IndexInfoItem("IX_tblPaymentAllocation_AllocationAccountID", "", False, False, False, "tblPaymentAllocation", "AllocationAccountID"), _
  Category("IndexBasedLoadBy")> _
Public Overridable Function LoadByAllocationAccountID(ByVal pAllocationAccountID As Integer) As Integer
    Dim mSQL As String
    mSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) "
    mSQL &= "WHERE AllocationAccountID = @AllocationAccountID"
    Dim mCMD As DbCommand
    mCMD = _DB.GetCommand(mSQL)
    Dim mPAram As DbParameter
    mPAram = _DB.Param("@AllocationAccountID", pAllocationAccountID)
    mCMD.Parameters.Add(mPAram)
    LoadByAllocationAccountID = Me.Load(mCMD)
    mCMD.Dispose()
  End Function

  ''' <summary>
  ''' Uses the same SELECT-and-Load pattern, filtered on PaymentID. The index is non-unique, so
  ''' several allocations may come back for one payment.
  ''' </summary>
  <Description("Load a collection based on the IX_tblPaymentAllocation_ToPayment index on the PaymentID column"), _
  IndexInfoItem("IX_tblPaymentAllocation_ToPayment", "", False, False, False, "tblPaymentAllocation", "PaymentID"), _
  Category("IndexBasedLoadBy")> _
Public Overridable Function LoadByPaymentID(ByVal pPaymentID As Integer) As Integer
    Dim mSQL As String
    mSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) "
    mSQL &= "WHERE PaymentID = @PaymentID"
    Dim mCMD As DbCommand
    mCMD = _DB.GetCommand(mSQL)
    Dim mPAram As DbParameter
    mPAram = _DB.Param("@PaymentID", pPaymentID)
    mCMD.Parameters.Add(mPAram)
    LoadByPaymentID = Me.Load(mCMD)
    mCMD.Dispose()
  End Function

  ''' <summary>
  ''' Uses the same pattern, filtered on ReturnID, and gathers every allocation linked to one
  ''' return.
  ''' </summary>
  <Description("Load a collection based on the IX_tblPaymentAllocation_ToReturn index on the ReturnID column"), _
  IndexInfoItem("IX_tblPaymentAllocation_ToReturn", "", False, False, False, "tblPaymentAllocation", "ReturnID"), _
  Category("IndexBasedLoadBy")> _
Public Overridable Function LoadByReturnID(ByVal pReturnID As Integer) As Integer
    Dim mSQL As String
    mSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) "
    mSQL &= "WHERE ReturnID = @ReturnID"
    Dim mCMD As DbCommand
    mCMD = _DB.GetCommand(mSQL)
    Dim mPAram As DbParameter
    mPAram = _DB.Param("@ReturnID", pReturnID)
    mCMD.Parameters.Add(mPAram)
    LoadByReturnID = Me.Load(mCMD)
    mCMD.Dispose()
  End Function

  ''' <summary>
  ''' Uses the same pattern, filtered on TransferAccountID, so it picks up the allocation rows whose
  ''' TransferAccountID equals the given account.
  ''' </summary>
  <Description("Load a collection based on the IX_tblPaymentAllocation_TransferAccountID index on the TransferAccountID column"), _
  IndexInfoItem("IX_tblPaymentAllocation_TransferAccountID", "", False, False, False, "tblPaymentAllocation", "TransferAccountID"), _
  Category("IndexBasedLoadBy")> _
Public Overridable Function LoadByTransferAccountID(ByVal pTransferAccountID As Integer) As Integer
    Dim mSQL As String
    mSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) "
    mSQL &= "WHERE TransferAccountID = @TransferAccountID"
    Dim mCMD As DbCommand
    mCMD = _DB.GetCommand(mSQL)
    Dim mPAram As DbParameter
    mPAram = _DB.Param("@TransferAccountID", pTransferAccountID)
    mCMD.Parameters.Add(mPAram)
    LoadByTransferAccountID = Me.Load(mCMD)
    mCMD.Dispose()
  End Function

  ''' <summary>
  ''' Filters on the primary key, so at most one row can match.
  ''' </summary>
  <Description("Load a collection based on the PK_tblPaymentAllocation index on the PaymentAllocationID column (PRIMARY KEY)"), _
  IndexInfoItem("PK_tblPaymentAllocation", "", True, True, True, "tblPaymentAllocation", "PaymentAllocationID"), _
  Category("IndexBasedLoadBy")> _
Public Overridable Function LoadByPaymentAllocationID(ByVal pPaymentAllocationID As Integer) As Integer
    Dim mSQL As String
    mSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) "
    mSQL &= "WHERE PaymentAllocationID = @PaymentAllocationID"
    Dim mCMD As DbCommand
    mCMD = _DB.GetCommand(mSQL)
    Dim mPAram As DbParameter
    mPAram = _DB.Param("@PaymentAllocationID", pPaymentAllocationID)
    mCMD.Parameters.Add(mPAram)
    LoadByPaymentAllocationID = Me.Load(mCMD)
    mCMD.Dispose()
  End Function

  ''' <summary>
  ''' Searches only the items already loaded, through GetItemByFieldValue. The column is non-unique,
  ''' so several items may share the value, and the result is whichever one that base method
  ''' returns.
  ''' </summary>
  <Description("Get an object in this collection based on the IX_tblPaymentAllocation_AllocationAccountID index on the AllocationAccountID column"), _
  Category("IndexBasedGetBy")> _
Public Overridable Function GetByAllocationAccountID(ByVal pAllocationAccountID As Integer) As cPaymentAllocation
    Return GetItemByFieldValue("AllocationAccountID", pAllocationAccountID)
  End Function

  ''' <summary>
  ''' Looks up the loaded items by PaymentID and can match several allocations for one payment.
  ''' </summary>
  <Description("Get an object in this collection based on the IX_tblPaymentAllocation_ToPayment index on the PaymentID column"), _
  Category("IndexBasedGetBy")> _
Public Overridable Function GetByPaymentID(ByVal pPaymentID As Integer) As cPaymentAllocation
    Return GetItemByFieldValue("PaymentID", pPaymentID)
  End Function

  ''' <summary>
  ''' Looks up the loaded items by ReturnID, with the same in-memory search and non-unique caveat.
  ''' </summary>
  <Description("Get an object in this collection based on the IX_tblPaymentAllocation_ToReturn index on the ReturnID column"), _
  Category("IndexBasedGetBy")> _
Public Overridable Function GetByReturnID(ByVal pReturnID As Integer) As cPaymentAllocation
    Return GetItemByFieldValue("ReturnID", pReturnID)
  End Function

  ''' <summary>
  ''' Looks up the loaded items by TransferAccountID, again without querying the database.
  ''' </summary>
  <Description("Get an object in this collection based on the IX_tblPaymentAllocation_TransferAccountID index on the TransferAccountID column"), _
  Category("IndexBasedGetBy")> _
Public Overridable Function GetByTransferAccountID(ByVal pTransferAccountID As Integer) As cPaymentAllocation
    Return GetItemByFieldValue("TransferAccountID", pTransferAccountID)
  End Function

  ''' <summary>
  ''' Looks up by primary key, so at most one loaded item can match.
  ''' </summary>
  <Description("Get an object in this collection based on the PK_tblPaymentAllocation index on the PaymentAllocationID column (PRIMARY KEY)"), _
  Category("IndexBasedGetBy")> _
Public Overridable Function GetByPaymentAllocationID(ByVal pPaymentAllocationID As Integer) As cPaymentAllocation
    Return GetItemByFieldValue("PaymentAllocationID", pPaymentAllocationID)
  End Function

End Class
