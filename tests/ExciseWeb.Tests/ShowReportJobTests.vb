Imports System.Data.SqlClient
Imports FENRIZA.Excise.Remoting

' The licence and certificate documents. ShowCR.aspx finds the query by the setting's QueryKey, needs
' cr/<QueryKey>.rpt and passes the user as "UserID||n"; a user made here must get his own account back.
<Collection("Database")>
Public Class ShowReportJobTests

    ''' <summary>
    ''' Each row names a settings property whose value is the QueryKey used both for the tblQuery
    ''' row and for the .rpt file name.
    ''' </summary>
    <Theory>
    <InlineData("PrintLicenseReportAndQueryName")>
    <InlineData("TaxPayerCertificateReport")>
    Public Sub AutoDownloadReport_QueryAndRptOfTheSetting_ReturnTheUsersAccounts(psSetting As String)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        ' CallByName reads the property named by psSetting through late binding, so one body
        ' covers both settings.
        Dim sKey As String = CallByName(dl.Settings, psSetting, CallType.Get)
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' Walks up from the test's output directory until a parent holds the site folder; if none
        ' does, dir becomes Nothing and the loop throws.
        Do Until IO.Directory.Exists(IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb"))
            dir = dir.Parent
        Loop
        ' sKey is the failure message, naming the report that is missing.
        Assert.True(IO.File.Exists(IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb", "cr", sKey & ".rpt")), sKey)

        Dim u As New cUser(dl.DataBase, dl.Globals) With {.UserCode = "report" & Guid.NewGuid.ToString("N").Substring(0, 10), .UserName = "Report Test", .RoleID = 3, .Active = True, .UserStatus = "A", .UserType = "Owner"}
        u.Save()
        Dim iAccount As Integer
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            ' The new user's only account, so the query must return exactly this ID.
            Using cmd As New SqlCommand("INSERT INTO tblAccount (UserID, Name, Status) VALUES (@p0, 'Report Test', 'A'); SELECT CAST(SCOPE_IDENTITY() AS int)", cn)
                cmd.Parameters.AddWithValue("@p0", u.UserID)
                iAccount = CInt(cmd.ExecuteScalar())
            End Using
        End Using

        Dim query As New cQuery(dl.DataBase, dl.Globals)
        query.Load($"select * from tblQuery with(nolock) where [querykey] = '{sKey}'")
        Dim fields As New FENRIZALib.FieldsCollection
        ' Builds the field the way ShowCR.aspx passes it, name and value split on ||.
        fields.FromDelimitedList(String.Format("UserID||{0}", u.UserID), "||")
        Using ds = query.RunQuery(fields, "test")
            ' Rows are reduced to distinct AccountIDs, so several rows for the one account still
            ' pass while a row of any other account fails.
            Assert.Equal({iAccount}, ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CInt(r("AccountID"))).Distinct().ToArray())
        End Using

        ' ShowCR.aspx?adlPrintLicense=...&UserId= (blank): the query is not run for every user.
        fields.FromDelimitedList("UserID||", "||")
        ' With the value blank, the query is expected to refuse with FieldRequiredException rather
        ' than run.
        Assert.Throws(Of FENRIZALib.FieldRequiredException)(Sub() query.RunQuery(fields, "test"))
    End Sub

End Class
