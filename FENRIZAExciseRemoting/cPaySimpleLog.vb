' Records each payment gateway call in tblPaySimpleLog as a parent row, with later updates and
' child rows tied to it. A caller sets the shared connection string with PSStartLogGroup, and then
' a PSAskInfo overload inserts the parent row and keeps its identity for the current thread.
' PSReponse and PSHowUsed update that row, and PSException adds a child row that points at it, so
' they must run after PSAskInfo on the same thread. PSStopLogGroup clears the thread's parent id.
' Database errors are caught and dropped, so a logging failure does not reach the caller.
' LoadGrid, LoadHighRisk and DeleteAfter8Months take their own connection string and feed a review
' page.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports USAePayAPI

''' <summary>
''' Audit trail of payment gateway calls in tblPaySimpleLog. All state is Shared: every caller in
''' the process shares one connection string, and each thread keeps its own current parent row.
''' </summary>
Public Class cPaySimpleLog

    ''' <summary>
    ''' PSAskInfo, PSReponse, PSException and PSHowUsed do nothing while this is empty or Nothing.
    ''' </summary>
    Private Shared m_ConnectionString As String
    ''' <summary>
    ''' Identity of the row that the next PSReponse, PSHowUsed or PSException uses. ThreadStatic
    ''' gives each thread its own value, starting at 0, so the whole ask and respond sequence has to
    ''' stay on one thread.
    ''' </summary>
    <ThreadStatic>
    Private Shared m_ParentIdRow As Integer

    ''' <summary>
    ''' Written into PSStatus by PSReponse: the first on a normal answer, the second when inError is
    ''' True.
    ''' </summary>
    Private Const cAnswerText As String = "Answered"
    Private Const cCommFailed As String = "CommFailed"

    ''' <summary>
    ''' Changes the connection string for every thread but resets the parent id only for the calling
    ''' thread.
    ''' </summary>
    Public Shared Sub PSStartLogGroup(ByVal conn As String)
        m_ConnectionString = conn
        m_ParentIdRow = 0
    End Sub

    ''' <summary>
    ''' Points later updates at an existing row id, such as one that PSAskInfo created on another
    ''' thread.
    ''' </summary>
    Public Shared Sub SetParentRowId(ByVal ParentIdRow As Integer)
        m_ParentIdRow = ParentIdRow
    End Sub

    ''' <summary>
    ''' The connection string is kept, so logging goes on afterwards. With a parent of 0, updates
    ''' look for row id 0 and exceptions are stored with ParentId 0.
    ''' </summary>
    Public Shared Sub PSStopLogGroup()
        m_ParentIdRow = 0
    End Sub

    Private Shared Function RecordStatement() As Boolean
        If Not String.IsNullOrEmpty(m_ConnectionString) Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the text of valueObj cut to at most maxLen characters. Nothing is logged as the
    ''' placeholder "Nothing Object ERROR" instead of failing.
    ''' </summary>
    Private Shared Function ToStringTrancate(ByVal valueObj As Object, ByVal maxLen As Integer) As String
        Dim value As String = String.Empty
        If IsNothing(valueObj) Then
            value = "Nothing Object ERROR"
        Else
            value = valueObj.ToString
        End If
        ' ToString on an arbitrary object can return Nothing, and Substring would then throw, so
        ' it is normalised to empty first.
        If String.IsNullOrEmpty(value) Then value = String.Empty
        ' For example, "ABCDEF" with maxLen 3 gives "ABC", and "AB" with maxLen 254 comes back
        ' unchanged.
        Return value.Substring(0, Math.Min(value.Length, maxLen))
    End Function

    ''' <summary>
    ''' Writes a "BeforeCall" row before the gateway is called and makes it the parent. All failures
    ''' are swallowed, and the parent id is then set to 0. A Nothing usercode throws inside
    ''' the Try, so no row is written.
    ''' </summary>
    Public Shared Sub PSAskInfo(ByVal usercode As String, ByVal amount As Decimal)
        If String.IsNullOrEmpty(m_ConnectionString) Then Exit Sub
        Try
            Dim sql As String = "INSERT INTO [tblPaySimpleLog] ([UserCode],[Amount],[CheckRouting]) VALUES(@UserCode,@Amount,@CheckRouting) SELECT CAST(scope_identity() AS int);"
            Using cn As New SqlClient.SqlConnection(m_ConnectionString)
                cn.Open()
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, cn)
                    ' Drops trailing characters until 9 are left, so "ABCDEFGHIJKL" becomes
                    ' "ABCDEFGHI". The 254 cap below therefore never cuts anything here.
                    Do While usercode.Length > 9
                        usercode = usercode.Substring(0, usercode.Length - 1)
                    Loop
                    cm.Parameters.Add("@UserCode", Data.SqlDbType.NVarChar).Value = ToStringTrancate(usercode, 254)
                    cm.Parameters.Add("@Amount", Data.SqlDbType.Decimal).Value = amount
                    ' The CheckRouting column holds the marker "BeforeCall" rather than a routing
                    ' number, which sets these rows apart from the ones AskInfoRecord writes.
                    cm.Parameters.Add("@CheckRouting", Data.SqlDbType.NVarChar).Value = "BeforeCall"
                    ' The batch ends with SELECT scope_identity(), so ExecuteScalar returns the
                    ' new row's identity, and it becomes this thread's parent.
                    m_ParentIdRow = Convert.ToInt32(cm.ExecuteScalar())
                End Using
            End Using
        Catch ex As Exception
            m_ParentIdRow = 0
        End Try
    End Sub

    ''' <summary>
    ''' No connection check is needed here, because AskInfoRecord returns 0 on its own when the
    ''' connection string is empty.
    ''' </summary>
    Public Shared Sub PSAskInfo(ByVal ps As USAePay)
        Try
            m_ParentIdRow = AskInfoRecord(ps)
        Catch ex As Exception
            m_ParentIdRow = 0
        End Try
    End Sub

    Private Shared Function AskInfoRecord(ByVal ps As USAePay) As Integer
        Dim NewlyCreatedID As Integer = 0
        If String.IsNullOrEmpty(m_ConnectionString) Then Return NewlyCreatedID
        Dim sql As String = "INSERT INTO [tblPaySimpleLog] ([UserCode],[CardHolder],[CheckRouting],[CheckAccount],[Amount],[PSStatus],[PSResponseText],[PSRefNum]) VALUES(@UserCode,@CardHolder,@CheckRouting,@CheckAccount,@Amount,@PSStatus, @PSResponseText, @PSRefNum) SELECT CAST(scope_identity() AS int);"
        ' Only a masked routing number is stored. "123456789" becomes "12345XXXXX", any value of 1
        ' to 5 characters becomes "YYYYY", and a blank value becomes "no routing #".
        Dim rt As String = ps.CheckRouting
        If String.IsNullOrWhiteSpace(rt) Then
            rt = "no routing #"
        ElseIf rt.Length > 5 Then
            rt = rt.Substring(0, 5) & "XXXXX"
        Else
            rt = "YYYYY"
        End If
        Dim acct As String = ps.CheckAccount
        ' Keeps the last 4 digits, so "9876543210" becomes "XXXXX3210". A blank value or one of 4
        ' or fewer characters is stored as is.
        If Not String.IsNullOrWhiteSpace(acct) AndAlso acct.Length > 4 Then
            acct = "XXXXX" & acct.Substring(acct.Length - 4)
        End If

        Using cn As New SqlClient.SqlConnection(m_ConnectionString)
            cn.Open()
            Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, cn)
                cm.Parameters.Add("@UserCode", Data.SqlDbType.NVarChar).Value = ToStringTrancate(ps.CustID, 254)
                cm.Parameters.Add("@CardHolder", Data.SqlDbType.NVarChar).Value = ToStringTrancate(ps.CardHolder, 254)
                cm.Parameters.Add("@CheckRouting", Data.SqlDbType.NVarChar).Value = ToStringTrancate(rt, 254)
                cm.Parameters.Add("@CheckAccount", Data.SqlDbType.NVarChar).Value = ToStringTrancate(acct, 254)
                ' If ps.Amount cannot be converted, this throws. PSAskInfo then sets the parent id
                ' to 0, and no row is written.
                cm.Parameters.Add("@Amount", Data.SqlDbType.Decimal).Value = Convert.ToDecimal(ps.Amount)
                ' Starting values that PSReponse later overwrites on the same row.
                cm.Parameters.Add("@PSStatus", Data.SqlDbType.NVarChar).Value = "Asked"
                cm.Parameters.Add("@PSResponseText", Data.SqlDbType.NVarChar).Value = "Waiting for response."
                cm.Parameters.Add("@PSRefNum", Data.SqlDbType.NVarChar).Value = String.Empty
                NewlyCreatedID = Convert.ToInt32(cm.ExecuteScalar())
            End Using
        End Using

        Return NewlyCreatedID
    End Function

    ''' <summary>
    ''' Returns "" for Nothing or for an object whose text is empty, and otherwise its text. Unlike
    ''' ToStringTrancate, it has no placeholder and no length cap.
    ''' </summary>
    Private Shared Function CheckForNothingErrors(ByVal inValue As Object) As String
        Dim value As String = String.Empty
        If IsNothing(inValue) Then
            value = String.Empty
        ElseIf String.IsNullOrEmpty(inValue.ToString) Then
            value = String.Empty
        Else
            value = inValue.ToString
        End If
        Return value
    End Function

    ''' <summary>
    ''' Fills in the gateway's answer on the parent row created by PSAskInfo and stamps
    ''' ModifiedDate, which DeleteAfter8Months uses for its age test.
    ''' </summary>
    Public Shared Sub PSReponse(ByVal ps As USAePay, ByVal msgs() As String, ByVal inError As Boolean)
        If Not RecordStatement() Then Exit Sub
        Dim status As String = cAnswerText
        If inError Then status = cCommFailed

        Dim txt As String = String.Empty
        If Not IsNothing(msgs) Then
            ' Each message is followed by ", ", so {"A", "B"} is stored as "A, B, ". It is then
            ' cut to 254 characters.
            For Each m As String In msgs
                txt &= m
                txt &= ", "
            Next
        End If

        Dim sql As String = "update [tblPaySimpleLog] set PSStatus=@PSstatus,PSResponseText=@PSResponseText,PSResultCode=@PSResultCode,PSRefNum=@PSRefNum,ModifiedDate=@ModifiedDate where PaySimpleLogId=@PaySimpleLogId"

        Try
            Using cn As New SqlClient.SqlConnection(m_ConnectionString)
                cn.Open()
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, cn)
                    cm.Parameters.Add("@PSStatus", Data.SqlDbType.NVarChar).Value = ToStringTrancate(status, 254)
                    cm.Parameters.Add("@PSResponseText", Data.SqlDbType.NVarChar).Value = ToStringTrancate(txt, 254)
                    cm.Parameters.Add("@PSResultCode", Data.SqlDbType.NVarChar).Value = ToStringTrancate(ps.ResultCode, 254)
                    cm.Parameters.Add("@PSRefNum", Data.SqlDbType.NVarChar).Value = ToStringTrancate(ps.RefNum, 254)
                    cm.Parameters.Add("@ModifiedDate", Data.SqlDbType.DateTime).Value = Date.Now
                    ' Uses the calling thread's parent id. After a failed or skipped PSAskInfo
                    ' this is 0.
                    cm.Parameters.Add("@PaySimpleLogId", Data.SqlDbType.Int).Value = m_ParentIdRow

                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts a separate ERROR row whose ParentId links it to the current parent row. The message
    ''' keeps up to 5000 characters, and a Nothing message is stored as the placeholder text.
    ''' </summary>
    Public Shared Sub PSException(ByVal msg As String)
        If Not RecordStatement() Then Exit Sub
        Try
            Using cn As New SqlClient.SqlConnection(m_ConnectionString)
                cn.Open()
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand("insert into [tblPaySimpleLog] (ErrorMsg,ParentId,PSStatus) Values(@ErrorMsg,@ParentId,@PSStatus)", cn)
                    cm.Parameters.Add("@ErrorMsg", Data.SqlDbType.NVarChar).Value = ToStringTrancate(msg, 5000)
                    cm.Parameters.Add("@PSStatus", Data.SqlDbType.NVarChar).Value = "ERROR"
                    cm.Parameters.Add("@ParentId", Data.SqlDbType.Int).Value = m_ParentIdRow
                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes a standalone row with no ParentId. There is no RecordStatement check, so when no
    ''' connection string is set, the connection fails inside the Try and nothing is written.
    ''' </summary>
    Public Shared Sub PSMessage(ByVal usercode As String, ByVal psStatus As String, ByVal psResponseText As String, ByVal psRefNum As String)
        Try
            Using cn As New SqlClient.SqlConnection(m_ConnectionString)
                cn.Open()
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand("insert into [tblPaySimpleLog] (usercode,psStatus,psResponseText, psRefNum) Values(@usercode,@psStatus,@psResponseText, @psRefNum)", cn)
                    cm.Parameters.Add("@usercode", Data.SqlDbType.NVarChar).Value = ToStringTrancate(usercode, 254)
                    cm.Parameters.Add("@PSStatus", Data.SqlDbType.NVarChar).Value = ToStringTrancate(psStatus, 254)
                    cm.Parameters.Add("@psResponseText", Data.SqlDbType.NVarChar).Value = ToStringTrancate(psResponseText, 254)
                    cm.Parameters.Add("@psRefNum", Data.SqlDbType.NVarChar).Value = ToStringTrancate(psRefNum, 254)
                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Setting HowUsed on the parent row removes it from the LoadHighRisk report, which lists only
    ''' rows with an empty HowUsed.
    ''' </summary>
    Public Shared Sub PSHowUsed(ByVal msg As String)
        If Not RecordStatement() Then Exit Sub
        Dim sql As String = "update [tblPaySimpleLog] set HowUsed=@HowUsed where PaySimpleLogId=@PaySimpleLogId"

        Try
            Using cn As New SqlClient.SqlConnection(m_ConnectionString)
                cn.Open()
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand(sql, cn)
                    cm.Parameters.Add("@HowUsed", Data.SqlDbType.NVarChar).Value = ToStringTrancate(msg, 254)
                    cm.Parameters.Add("@PaySimpleLogId", Data.SqlDbType.Int).Value = m_ParentIdRow

                    cm.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Sub LoadGrid(ByVal connStr As String, ByRef gv As GridView)
        ' Old rows are purged before every grid load, so the grid never shows rows the purge would
        ' remove.
        DeleteAfter8Months(connStr)

        Try
            ' Shows the 200 newest rows whose Investigated flag is NULL or 0. If anything fails,
            ' the grid is left unbound.
            Dim sql As String = "SELECT Top(200) PaySimpleLogId, ParentId, PSResultCode, PSStatus, PSRefNum, HowUsed, UserCode, Amount, PSResponseText, ErrorMsg, CreateDate FROM tblPaySimpleLog WHERE (ISNULL(Investigated, 0) = 0) " & _
                    " ORDER BY CreateDate DESC"
            Using cn As SqlConnection = New SqlConnection(connStr)
            Dim cmd As SqlCommand = New SqlCommand(sql, cn)
            cn.Open()
            ' CloseConnection ties the connection's lifetime to the reader, and the Using block
            ' also closes it on exit.
            Dim rdr As SqlDataReader = cmd.ExecuteReader(Data.CommandBehavior.CloseConnection)
            Dim dt As DataTable = New DataTable
            dt.Load(rdr)
            gv.DataSource = dt
            gv.DataBind()
            rdr.Close()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Shared Function LoadHighRisk(ByVal connStr As String) As String
        Dim sb As New System.Text.StringBuilder
        Dim sfmt As String
        Try
            ' Rows with result code 'A' and no HowUsed value. ISNULL keeps NULL columns from
            ' making the typed Get calls below throw.
            Dim sql As String = "SELECT ISNULL(PaySimpleLogId, '0'), ISNULL(PSStatus, ''), ISNULL(UserCode, ''), ISNULL(Amount, 0.0), ISNULL(PSRefNum, '0'), CreateDate FROM tblPaySimpleLog WHERE (ISNULL(HowUsed, '') = '' and PSResultCode='A') ORDER BY CreateDate DESC"
            Using cn As SqlConnection = New SqlConnection(connStr)
            Dim cmd As SqlCommand = New SqlCommand(sql, cn)
            cn.Open()
            Dim rdr As SqlDataReader = cmd.ExecuteReader(Data.CommandBehavior.CloseConnection)
            If Not rdr.HasRows Then
                sb.AppendLine("All responses from PaySimple have been accounted for. <br /> ")
            Else
                sb.AppendLine("Payments that need high priority research: <br />  ")
                While rdr.Read()
                    ' A row that fails to read or format is skipped, and the report goes on with
                    ' the next row.
                    Try
                        ' The values are HTML-encoded because the result is an HTML fragment
                        ' joined with <br /> tags.
                        sfmt = String.Format("PaySimpleLogId={0}, PSStatus={1}, UserCode={2}, Amount={3}, PSRefNum={4} CreateDate={5} <br />", rdr.GetInt32(0), System.Web.HttpUtility.HtmlEncode(rdr.GetString(1)), System.Web.HttpUtility.HtmlEncode(rdr.GetString(2)), rdr.GetDecimal(3), System.Web.HttpUtility.HtmlEncode(rdr.GetString(4)), rdr.GetDateTime(5))
                        sb.AppendLine(sfmt)
                    Catch ex As Exception
                    End Try
                End While
            End If
            rdr.Close()
            End Using

        Catch ex As Exception
        End Try
        ' On a query failure, this returns whatever text was built so far, which may be empty.
        Return sb.ToString
    End Function

    Public Shared Sub DeleteAfter8Months(ByVal connStr As String)
        Try
            Using cn As New SqlClient.SqlConnection(connStr)
                cn.Open()
                ' datediff(Month) counts month boundaries crossed, so a ModifiedDate of Jan 31
                ' gives 8 on Sep 1 and the row is deleted. Rows with a NULL ModifiedDate give NULL
                ' and are kept.
                Using cm As SqlClient.SqlCommand = New SqlClient.SqlCommand("Delete from tblPaySimpleLog Where datediff(Month, ModifiedDate ,getdate())>= 8", cn)
                    Dim rowCount As Integer = cm.ExecuteNonQuery
                End Using
            End Using
        Catch ex As Exception
        End Try

    End Sub
End Class
