' Loads sets of tblPendingPayment rows into a typed collection of cPendingPayment items. Each
' loader builds parameterised SQL from the inherited table name or column list, hands the command
' to the inherited Load and returns its result. Several loaders find payments indirectly, by
' joining tblPendingAllocation and filtering its ReturnID through tblReturn and tblAccount, so a
' payment is returned when at least one of its allocations belongs to the given user or account.
' PendingAllocations then fetches, once, the allocation rows for whatever payments are held at
' that moment, so a loader must run before that property is first read.
Option Explicit On
Option Strict On

Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()>
<FENRIZATableInfo("tblPendingPayment", "", FENRIZATableInfo.eClassType.MainObject, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPendingPayment", CollectionClassName:="cPendingPayments", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPendingPayments
    Inherits ExciseBaseDataCollection(Of cPendingPayment)

    ''' <summary>
    ''' Cache for PendingAllocations; it stays Nothing until that property is first read, and
    ''' nothing here resets it.
    ''' </summary>
    Private _PendingAllocations As cPendingAllocations = Nothing

    ''' <summary>
    ''' DISTINCT removes the duplicate payment rows the join produces when a payment has several
    ''' allocations on the user's returns. tLimit adds TOP n only when it is positive, so 0 or a
    ''' negative value loads every match, while tLimit 25 gives SELECT DISTINCT TOP 25.
    ''' </summary>
    Public Function LoadByUserID(ByVal piUserID As Integer, Optional ByVal tLimit As Integer = 0) As Integer
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        'This Query is used to pull all Pending Payments that have one or more Pending Allocations in the User's account
        sSQL = "SELECT DISTINCT " & IIf(tLimit > 0, "TOP " & tLimit.ToString & " ", "").ToString & Me.GetTableName & ".* FROM " & Me.GetTableName & " WITH(NOLOCK) " & _
                        "INNER JOIN tblPendingAllocation WITH(NOLOCK) ON tblPendingAllocation.PendingPaymentID = " & Me.GetTableName & ".PendingPaymentID " & _
                        "WHERE tblPendingAllocation.ReturnID IN (SELECT ReturnID FROM tblReturn WHERE AccountID IN (SELECT AccountID FROM tblAccount WHERE UserID =  @UserID))"


        lCmd = _DB.GetCommand(sSQL)
        ' The user ID travels as a parameter; only the table name and the numeric limit are
        ' concatenated into the text.
        lCmd.Parameters.Add(_DB.Param("userid", piUserID))

        Return Me.Load(lCmd)
    End Function

    ''' <summary>
    ''' Runs the same join as LoadByUserID with an added Status condition, which defaults to
    ''' PENDING.
    ''' </summary>
    Public Function LoadByUserIDAndStatus(ByVal piUserID As Integer, Optional ByVal psStatus As String = "PENDING", Optional ByVal tLimit As Integer = 0) As Integer
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        'This Query is used to pull all Pending Payments that have one or more Pending Allocations in the User's account
        sSQL = "SELECT DISTINCT " & IIf(tLimit > 0, "TOP " & tLimit.ToString & " ", "").ToString & Me.GetTableName & ".* FROM " & Me.GetTableName & " WITH(NOLOCK) " & _
                        "INNER JOIN tblPendingAllocation WITH(NOLOCK) ON tblPendingAllocation.PendingPaymentID = " & Me.GetTableName & ".PendingPaymentID " & _
                        "WHERE tblPendingAllocation.ReturnID IN (SELECT ReturnID FROM tblReturn WHERE AccountID IN (SELECT AccountID FROM tblAccount WHERE UserID =  @UserID)) AND Status = @Status"


        lCmd = _DB.GetCommand(sSQL)
        lCmd.Parameters.Add(_DB.Param("Status", psStatus))
        lCmd.Parameters.Add(_DB.Param("userid", piUserID))

        Return Me.Load(lCmd)
    End Function

    ''' <summary>
    ''' Reads only this table and lists the mapped columns instead of *, so no DISTINCT is needed.
    ''' Unlike LoadForDate, an empty status is still applied as a filter.
    ''' </summary>
    Public Function LoadByStatus(Optional ByVal psStatus As String = "PENDING", Optional ByVal tLimit As Integer = 0) As Integer
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        'This Query is used to pull all Pending Payments with the given Status
        sSQL = "SELECT " & IIf(tLimit > 0, "TOP " & tLimit.ToString & " ", "").ToString & Me.GetCSVListofDBFields & "  FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE Status = @Status"


        lCmd = _DB.GetCommand(sSQL)
        lCmd.Parameters.Add(_DB.Param("Status", psStatus))

        Return Me.Load(lCmd)
    End Function

    ''' <summary>
    ''' Applies no TOP limit and no status filter, so every payment with an allocation against any
    ''' return of the account is loaded, once each through DISTINCT. The join condition names
    ''' tblPendingPayment literally rather than through GetTableName.
    ''' </summary>
    Public Function LoadByAccountID(piAccountID As Integer) As Integer
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        sSQL = "SELECT DISTINCT " & Me.GetTableName & ".* " & _
                   "FROM " & Me.GetTableName & " WITH(NOLOCK) " & _
                       "INNER JOIN tblPendingAllocation WITH(NOLOCK) ON tblPendingAllocation.PendingPaymentID = tblPendingPayment.PendingPaymentID " & _
                   "WHERE tblPendingAllocation.ReturnID IN " & _
                       "(SELECT ReturnID FROM tblReturn WHERE AccountID =  @AccountID)"

        lCmd = _DB.GetCommand(sSQL)
        lCmd.Parameters.Add(_DB.Param("AccountID", piAccountID))

        Return Me.Load(lCmd)
    End Function

    Public Function LoadForDate(pdStopDate As DateTime, Optional ByVal psStatus As String = "PENDING") As Integer
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        sSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE ScheduledDate <= @ScheduledDate"

        ' An empty psStatus drops the Status condition and its parameter together, so every
        ' payment scheduled up to the date is loaded regardless of status.
        If psStatus <> "" Then sSQL = sSQL & " AND Status = @Status"

        lCmd = _DB.GetCommand(sSQL)

        If psStatus <> "" Then lCmd.Parameters.Add(_DB.Param("Status", psStatus))
        ' Date drops the time of day, so a stop value of 14:30 becomes midnight of that day, and
        ' ScheduledDate values later than that midnight are excluded.
        lCmd.Parameters.Add(_DB.Param("ScheduledDate", pdStopDate.Date()))

        Return Load(lCmd)
    End Function

    ''' <summary>
    ''' Builds the same text as LoadForDate but returns it with the values pasted over the
    ''' placeholders instead of loading anything.
    ''' </summary>
    Public Function LoadForDateSql(pdStopDate As DateTime, Optional ByVal psStatus As String = "PENDING") As String
        Dim sSQL As String
        Dim lCmd As System.Data.Common.DbCommand

        sSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE ScheduledDate <= @ScheduledDate"

        If psStatus <> "" Then sSQL = sSQL & " AND Status = @Status"

        lCmd = _DB.GetCommand(sSQL)

        ' Values go in as bare text without quotes, and the date comes from DateTime.ToString, so
        ' its format follows the current culture and carries a 00:00:00 time.
        If psStatus <> "" Then sSQL = sSQL.Replace("@Status", psStatus)
        sSQL = sSQL.Replace("@ScheduledDate", pdStopDate.Date.ToString)

        Return sSQL
    End Function

    Public ReadOnly Property PendingAllocations() As cPendingAllocations
        Get
            ' The allocation list is built on first read and then cached, so allocations for
            ' payments added later are not fetched. The held payment IDs are joined with commas;
            ' IDs 5, 9 and 12 give IN (5,9,12). With no payments held, the Load call is skipped
            ' and an empty collection is returned.
            If _PendingAllocations Is Nothing Then
                ' The new collection shares this collection's database and global objects.
                _PendingAllocations = New cPendingAllocations(_DB, Me.GlobalClass)
                Dim tSB As New Text.StringBuilder

                If Me.Count > 0 Then
                    For Each cPending As cPendingPayment In Me
                        ' A comma goes before every ID except the first.
                        If tSB.Length <> 0 Then tSB.Append(",")
                        tSB.Append(cPending.ID)
                    Next

                    _PendingAllocations.Load("SELECT * FROM " & _PendingAllocations.GetTableName & " WITH(NOLOCK) WHERE PendingPaymentID IN (" & tSB.ToString & ")")
                End If
            End If

            Return _PendingAllocations
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The loaders rely on the database object that reaches the base class through this
    ''' constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

End Class
