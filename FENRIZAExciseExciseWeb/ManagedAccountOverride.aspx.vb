' Maintains an override table of managed-by accounts and decides, per return, whether sub-account
' detail is shown. On first load the page adds a row for each managed-by account in
' tblManagedAccount that the table lacks, fills any blank names from tblAccount, and binds a grid
' that a positive id query value narrows to one account. Other pages can call the shared methods
' with an account: one reads the active override row's ShowSubAccountDetail flag and writes the
' decision back onto the return, the other only tests whether an active row exists.
Imports FENRIZA.SharedRemoting
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports Infragistics.WebUI.WebDataInput
Imports Infragistics.WebUI.UltraWebGrid
Imports Infragistics.WebUI.WebCombo
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise
Imports FENRIZALib

Public Class ManagedAccountOverride
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only a positive id narrows the grid; because id is an Integer, the filter is formatted
        ' into the SQL as a plain number.
        Dim id As Integer = CIntFromObj(Request.QueryString("id"))
        Dim sSql As String = "SELECT * FROM [tblManagedAccountOverride] ORDER BY [ManagedByAccountID] "
        If id > 0 Then
            sSql = String.Format("SELECT * FROM [tblManagedAccountOverride] WHERE [ManagedByAccountID] = {0} ORDER BY [ManagedByAccountID] ", id)
        End If
        Me.SqlDataSource1.SelectCommand = sSql

        'Populate table if its fist time.
        If Not IsPostBack Then
            ' Runs on first load only, so postbacks from the grid do not repeat the insert and
            ' name-fill queries.
            PopulateTableManagedAccountOverride(ExciseWebGlobal.GetDataLayer.DataBase)
        End If

    End Sub 'Page_Load


    Public Shared Sub PopulateTableManagedAccountOverride(db As FENRIZADataBase)
        ' Inserts one row per distinct ManagedByAccountId not yet present, so repeated runs add no
        ' duplicates; existing rows and their settings stay as they are.
        Dim sqlText As String = "INSERT into tblManagedAccountOverride (ManagedByAccountId) " &
    "SELECT DISTINCT tblManagedAccount.ManagedByAccountId " &
    "FROM tblManagedAccount WHERE tblManagedAccount.ManagedByAccountId NOT IN ( " &
                        "SELECT ManagedByAccountId " &
                        "FROM tblManagedAccountOverride	) "

        Try

            Dim sqlConnection1 As String = db.GetConnectionStringFull()
            Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(sqlConnection1)
                conn.Open()

                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, conn)
                    command.ExecuteScalar()
                End Using
            End Using

            'Update name if it is emtpy with AccountName
            sqlText = "UPDATE tblManagedAccountOverride " &
                            " SET tblManagedAccountOverride.NAME = tblAccount.NAME " &
                            "FROM tblAccount " &
                            "INNER JOIN tblManagedAccountOverride ON tblAccount.AccountID = tblManagedAccountOverride.ManagedByAccountID " &
                            " WHERE isnull(tblManagedAccountOverride.NAME, '') = '' "

            Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(sqlConnection1)
                conn.Open()

                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, conn)
                    command.ExecuteScalar()
                End Using
            End Using

        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Decides whether sub-account detail is used. If the feature setting is below 1, there are no
    ''' managed accounts, or the return is not editable or is in amend mode, the return's current
    ''' UseSubAccountDetail is returned unchanged.
    ''' </summary>
    Public Shared Function ChecnkWithManagedByAccountIdOverRide(db As FENRIZADataBase,
                                            tReturn As cReturn,
                                            EnableManageAccountOverRides As Integer,
                                            ManagedAccountsCount As Integer) As Boolean

        Dim ret As Boolean = tReturn.UseSubAccountDetail

        If EnableManageAccountOverRides < 1 Or ManagedAccountsCount = 0 Then
            Return ret
        End If

        If Not tReturn.ReturnEditable Or tReturn.AmendMode Then
            Return ret
        End If

        Dim isOverrideDefined = False
        Try
            Dim sqlConnection1 As String = db.GetConnectionStringFull()

            Dim sqlText As String = "SELECT ISNULL([ShowSubAccountDetail], 0) as ShowSubAccountDetail " &
                                    "FROM tblManagedAccountOverride WITH(NOLOCK) " &
                                    "WHERE [Active] = 1 AND ManagedByAccountID = @ManagedByAccountID "
            Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(sqlConnection1)
                conn.Open()

                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, conn)
                    command.Parameters.AddWithValue("@ManagedByAccountID", tReturn.AccountID)
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        ' If several active rows match, the last one read decides the result.
                        While dr.Read()
                            isOverrideDefined = True
                            ret = Convert.ToBoolean(dr.Item("ShowSubAccountDetail"))
                        End While
                    End Using
                End Using
            End Using

        Catch ex As Exception
        End Try

        ' Without an active override row, including when the query fails, the count rule applies:
        ' setting 5 with 3 managed accounts gives True (3 <= 5), while 7 managed accounts gives
        ' False.
        If Not isOverrideDefined Then
            If ManagedAccountsCount <= EnableManageAccountOverRides Then
                ret = True
            Else
                ret = False
            End If
        End If

        ' The result is stored on the return, so callers see it there as well as in the return
        ' value.
        tReturn.UseSubAccountDetail = ret

        Return ret

    End Function

    ''' <summary>
    ''' True only when an active override row exists for the account; no row, or any failure while
    ''' querying, gives False.
    ''' </summary>
    Public Shared Function IsManagedAccountOverride(ManagedByAccountId As Integer) As Boolean
        Dim db = ExciseWebGlobal.GetDataLayer().DataBase
        Dim bRet As Boolean = False
        Try
            Dim sqlConnection1 As String = db.GetConnectionStringFull()
            Dim sqlText As String = "SELECT ManagedByAccountID FROM tblManagedAccountOverride WITH(NOLOCK) WHERE [Active] = 1 AND ManagedByAccountID = @ManagedByAccountID "
            Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(sqlConnection1)
                conn.Open()

                Using command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlText, conn)
                    command.Parameters.AddWithValue("@ManagedByAccountID", ManagedByAccountId)
                    Using dr As SqlClient.SqlDataReader = command.ExecuteReader(CommandBehavior.CloseConnection)
                        If dr.HasRows Then bRet = True
                    End Using
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return bRet
    End Function

    Protected Sub btnNotes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNotes.Click

        ' If the notes document is missing, the click does nothing and the page renders normally.
        Dim path As String = Request.PhysicalApplicationPath + "Documents\ManagedAccountOverride.docx"
        Dim fInfo As FileInfo = New FileInfo(path)
        If fInfo.Exists Then
            Response.ClearContent()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & fInfo.Name)
            Response.AddHeader("Content-Length", fInfo.Length.ToString)
            Response.ContentType = "application/docx"
            Response.TransmitFile(fInfo.FullName)
            ' Ends the response so that no page markup is appended after the transmitted file.
            Response.[End]()
        End If
    End Sub


End Class
