' The SQL Server stand-in through System.Data.SqlClient, with statements in the forms the parts send, run on a
' scratch #temp table.
<Collection("Database")>
Public Class TranslationTests

    ''' <summary>
    ''' Each test opens its own connection. #Scratch is a temp table of that session, so it
    ''' disappears when the connection closes, and every test starts from the same two rows: ID 1
    ''' "admin", Amount 12.5, Active 1, and ID 2 "Taxpayer", Amount NULL, Active 0.
    ''' </summary>
    Private Shared Function Open() As SqlConnection
        Dim cn As New SqlConnection(DatabaseFixture.ConnectionString)
        cn.Open()
        ' IDENTITY(1,1) gives the seed rows IDs 1 and 2, so the next insert gets 3.
        Execute(cn, "CREATE TABLE #Scratch ([ID] [int] IDENTITY(1,1) NOT NULL, [UserCode] [varchar](50) NULL, [Amount] [money] NULL, " &
                    "[Active] [bit] NULL, [CreateDate] [datetime] NULL CONSTRAINT [DF_Scratch_CreateDate] DEFAULT (getdate()), " &
                    "[Notes] [varchar](max) NULL, [Data] [varbinary](max) NULL, CONSTRAINT [PK_Scratch] PRIMARY KEY CLUSTERED ([ID] ASC))")
        ' The two INSERTs form one batch separated only by a line break. One date is written in
        ' month/day/year text, the other in ISO form.
        Execute(cn, "INSERT INTO #Scratch (UserCode, Amount, Active, CreateDate) VALUES ('admin', 12.5, 1, '07/04/2000')" & vbCrLf &
                    "INSERT INTO #Scratch (UserCode, Amount, Active, CreateDate) VALUES ('Taxpayer', NULL, 0, '2026-01-15')")
        Return cn
    End Function

    ''' <summary>
    ''' This returns the number of rows affected.
    ''' </summary>
    Private Shared Function Execute(cn As SqlConnection, sql As String) As Integer
        Using cmd As New SqlCommand(sql, cn)
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ''' <summary>
    ''' This returns the first column of the first row.
    ''' </summary>
    Private Shared Function Scalar(cn As SqlConnection, sql As String) As Object
        Using cmd As New SqlCommand(sql, cn)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>
    ''' Comparisons ignore case here. Ordering by column 1 descending puts "Taxpayer" above "admin".
    ''' 'true' compared to a bit column matches 1. UserCode = 'ADMIN' finds "admin". isnull turns
    ''' the NULL Notes into ''. Fifty percent of two rows is one row, and ID desc picks row 2.
    ''' </summary>
    <Theory>
    <InlineData("Select top(1) UserCode from #Scratch (nolock) order by 1 desc", "Taxpayer")>
    <InlineData("select top 1 UserCode from #Scratch with (nolock) where Active = 'true'", "admin")>
    <InlineData("select top(1) isnull(Notes,'') + UserCode from [#Scratch] WITH (NOLOCK) where UserCode = 'ADMIN'", "admin")>
    <InlineData("select top 50 percent UserCode from #Scratch order by ID desc", "Taxpayer")>
    Public Sub HintsTopAndIsNull(sql As String, expected As String)
        Using cn = Open()
            Assert.Equal(expected, Scalar(cn, sql))
        End Using
    End Sub

    ''' <summary>
    ''' The concatenation gives 'A-' + '1' + '-' + 'admin'. LEN ignores trailing spaces, so 'admin
    ''' ' counts 5. The stray "+ +" is read as a unary plus and accepted. CHARINDEX counts from 1,
    ''' so the 'p' of Taxpayer is at 4. SUBSTRING from 0 for 3 spans positions 0 to 2, leaving "ad".
    ''' LIKE finds 'PAY' in "Taxpayer" regardless of case.
    ''' </summary>
    <Theory>
    <InlineData("select 'A-' + CAST(ID AS varchar(10)) + '-' + UserCode from #Scratch where ID = 1", "A-1-admin")>
    <InlineData("select LEN(UserCode + '  ') from #Scratch where ID = 1", "5")>
    <InlineData("select CAST(ID AS varchar) + ' - ' + UserCode +" & vbCrLf & " + ' - Status:' + 'A' from #Scratch where ID = 1", "1 - admin - Status:A")>
    <InlineData("select CHARINDEX('p', UserCode) from #Scratch where ID = 2", "4")>
    <InlineData("select SUBSTRING(UserCode, 0, 3) from #Scratch where ID = 1", "ad")>
    <InlineData("select count(*) from #Scratch where UserCode like '%' + 'PAY' + '%'", "1")>
    Public Sub StringFunctionsAndConcatenation(sql As String, expected As String)
        Using cn = Open()
            Assert.Equal(expected, CStr(Scalar(cn, sql)))
        End Using
    End Sub

    ''' <summary>
    ''' Style 101 writes dates as mm/dd/yyyy. DATEADD moves row 1 on by one day. DATEDIFF counts
    ''' month boundaries crossed, and two lie between row 2's January date and the March literal.
    ''' Date text compares against datetime columns, and only row 1 falls before the cutoff.
    ''' </summary>
    <Theory>
    <InlineData("select CONVERT(varchar(10), CreateDate, 101) from #Scratch where ID = 1", "07/04/2000")>
    <InlineData("select CONVERT(varchar(10), DATEADD(DAY, 1, CreateDate), 101) from #Scratch where ID = 1", "07/05/2000")>
    <InlineData("select DATEPART(year, CreateDate) from #Scratch where ID = 2", "2026")>
    <InlineData("select DATEDIFF(Month, CreateDate, '3/1/2026') from #Scratch where ID = 2", "2")>
    <InlineData("select count(*) from #Scratch where CreateDate < '12/31/2020' and CreateDate < GETDATE()", "1")>
    Public Sub DateFunctionsAndDateText(sql As String, expected As String)
        Using cn = Open()
            Assert.Equal(expected, CStr(Scalar(cn, sql)))
        End Using
    End Sub

    <Fact>
    Public Sub ParameterisedInsertReturnsScopeIdentity()
        Using cn = Open()
            ' the form of cPaySimpleLog.vb:75 (no ; before the SELECT)
            Using cmd As New SqlCommand("INSERT INTO [#Scratch] ([UserCode],[Amount]) VALUES(@UserCode,@Amount) SELECT CAST(scope_identity() AS int);", cn)
                ' One parameter has its type set explicitly. The other takes its type from the
                ' Decimal value.
                cmd.Parameters.Add("@UserCode", SqlDbType.NVarChar).Value = "clerk"
                cmd.Parameters.AddWithValue("@Amount", 7.25D)
                Assert.Equal(3, cmd.ExecuteScalar())
            End Using
            Assert.Equal(7.25D, CDec(Scalar(cn, "select Amount from #Scratch where UserCode = 'clerk'")))
        End Using
    End Sub

    <Fact>
    Public Sub TransactionRollbackAndSavepoint()
        Using cn = Open()
            Using tr = cn.BeginTransaction()
                Using cmd As New SqlCommand("INSERT INTO #Scratch (UserCode) VALUES (@u)", cn, tr)
                    cmd.Parameters.AddWithValue("@u", "temp")
                    Assert.Equal(1, cmd.ExecuteNonQuery())
                End Using
                ' Rolling back undoes the insert, so the count is back to the two seed rows.
                tr.Rollback()
            End Using
            Assert.Equal(2, Scalar(cn, "select count(*) from #Scratch"))
            Using tr = cn.BeginTransaction("outer")
                Execute(tr, "INSERT INTO #Scratch (UserCode) VALUES ('kept')")
                tr.Save("inner")
                Execute(tr, "INSERT INTO #Scratch (UserCode) VALUES ('undone')")
                ' Rolling back to the savepoint undoes only 'undone'. The commit keeps 'kept',
                ' which gives three rows.
                tr.Rollback("inner")
                tr.Commit()
            End Using
            Assert.Equal(3, Scalar(cn, "select count(*) from #Scratch"))
        End Using
    End Sub

    ''' <summary>
    ''' While a local transaction is open, SqlClient needs each command to carry that transaction,
    ''' so this overload passes it along.
    ''' </summary>
    Private Shared Sub Execute(tr As SqlTransaction, sql As String)
        Using cmd As New SqlCommand(sql, tr.Connection, tr)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    <Fact>
    Public Sub ErrorComesBackAsSqlException()
        Using cn = Open()
            ' 208 is SQL Server's error number for an invalid object name. The message is
            ' lower-cased before the check because the case of the table name in it may differ.
            Dim ex = Assert.Throws(Of SqlException)(Sub() Scalar(cn, "select * from tblNoSuchTable (nolock)"))
            Assert.Equal(208, ex.Number)
            Assert.Contains("tblnosuchtable", ex.Message.ToLowerInvariant())
        End Using
    End Sub

    ''' <summary>
    ''' SQL types map to CLR types: int to Integer, money to Decimal, bit to Boolean, datetime to
    ''' Date, varchar to String. A NULL Amount arrives as DBNull.Value, not 0.
    ''' </summary>
    <Fact>
    Public Sub ColumnTypesAreSqlServers()
        Using cn = Open()
            Dim dt As New DataTable()
            Using da As New SqlDataAdapter("select ID, Amount, Active, CreateDate, UserCode from #Scratch order by ID", cn)
                da.Fill(dt)
            End Using
            Assert.Equal({GetType(Integer), GetType(Decimal), GetType(Boolean), GetType(Date), GetType(String)},
                         dt.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType).ToArray())
            Assert.Equal(True, dt.Rows(0)("Active"))
            Assert.Equal(12.5D, CDec(dt.Rows(0)("Amount")))
            Assert.Equal(#7/4/2000#, dt.Rows(0)("CreateDate"))
            Assert.Equal(DBNull.Value, dt.Rows(1)("Amount"))
        End Using
    End Sub

    <Fact>
    Public Sub DeleteWithoutFromAndUpdateFromJoin()
        Using cn = Open()
            ' Renewlicense.aspx.vb:271 / ImportPaymentsConduct.vb:40 forms
            Assert.Equal(1, Execute(cn, "delete #Scratch where ID = 2"))
            Assert.Equal(1, Execute(cn, "UPDATE s SET Notes = u.Name FROM [#Scratch] s (nolock) JOIN (SELECT 'admin' AS UserCode, 'Administrator' AS Name) u ON u.UserCode = s.UserCode"))
            Assert.Equal("Administrator", Scalar(cn, "select Notes from #Scratch where ID = 1"))
        End Using
    End Sub

    <Fact>
    Public Sub CrossApplyAndCteBeforeDelete()
        Using cn = Open()
            ' BTRLogin.aspx.vb:53 / EditAccount.Events.aspx.vb:567 forms
            Assert.Equal(2, Scalar(cn, "select top 1 x.n from #Scratch s CROSS APPLY (SELECT TOP 1 u.n FROM (SELECT 1 AS n UNION SELECT 2) u " &
                                       "WHERE u.n <= s.ID ORDER BY u.n DESC) x order by s.ID desc"))
            ' The CTE yields ID 2, and the join deletes that row, leaving one.
            Assert.Equal(1, Execute(cn, "with cte as (select top(1) 2 as ID) delete ss from [#Scratch] ss inner join cte on ss.ID = cte.ID"))
            Assert.Equal(1, Scalar(cn, "select count(*) from #Scratch"))
        End Using
    End Sub

    <Fact>
    Public Sub StoredProcedureWithOutputAndReturnValue()
        Using cn = Open()
            ' Dropping first removes a procedure left by an earlier run that stopped early, so
            ' CREATE does not fail.
            Execute(cn, "IF OBJECT_ID('tst_ScratchCount') IS NOT NULL DROP PROCEDURE tst_ScratchCount")
            ' The procedure reads #Scratch because it runs on the same connection that created the
            ' temp table. For two rows the output becomes 'rows: ' plus '2'.
            Execute(cn, "CREATE PROCEDURE [dbo].[tst_ScratchCount] @Prefix varchar(10), @Output varchar(100) OUTPUT AS" & vbCrLf &
                        "BEGIN" & vbCrLf & "SET NOCOUNT ON" & vbCrLf &
                        "DECLARE @n int" & vbCrLf & "SELECT @n = count(*) FROM #Scratch" & vbCrLf &
                        "SET @Output = @Prefix + CAST(@n AS varchar(10))" & vbCrLf & "RETURN 5" & vbCrLf & "END")
            Try
                Using cmd As New SqlCommand("tst_ScratchCount", cn)
                    cmd.CommandType = CommandType.StoredProcedure
                    cmd.Parameters.AddWithValue("@Prefix", "rows: ")
                    ' An output varchar parameter needs a size. The return value is recognised by
                    ' its Direction, not by its name.
                    Dim output = cmd.Parameters.Add("@Output", SqlDbType.VarChar, 100)
                    output.Direction = ParameterDirection.Output
                    Dim ret = cmd.Parameters.Add("@RETURN_VALUE", SqlDbType.Int)
                    ret.Direction = ParameterDirection.ReturnValue
                    cmd.ExecuteNonQuery()
                    Assert.Equal("rows: 2", output.Value)
                    Assert.Equal(5, ret.Value)
                End Using
            Finally
                ' Finally drops the procedure even when an assertion fails, because the procedure,
                ' unlike #Scratch, outlives the connection.
                Execute(cn, "DROP PROCEDURE tst_ScratchCount")
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub EncryptByPassPhraseRoundTrip()
        Using cn = Open()
            ' cPayment.vb:712 form, read back as cAccountInfo.vb does
            Using cmd As New SqlCommand("UPDATE #Scratch SET Data = EncryptByPassPhrase(@passphrase, @data) WHERE ID = @ID", cn)
                cmd.Parameters.AddWithValue("@passphrase", "secret")
                cmd.Parameters.AddWithValue("@data", "123456789")
                cmd.Parameters.AddWithValue("@ID", 1)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As New SqlCommand("select CONVERT(varchar(100), DecryptByPassPhrase(@passphrase, Data)) from #Scratch where ID = 1", cn)
                cmd.Parameters.AddWithValue("@passphrase", "secret")
                Assert.Equal("123456789", cmd.ExecuteScalar())
            End Using
        End Using
    End Sub

End Class
