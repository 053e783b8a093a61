Imports System.Web
Imports Telerik.Web.UI
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Windows
Imports FENRIZALib
Imports System.Web.UI

''' <summary>
''' Lists error-log rows in a Telerik grid, or returns them as a CSV or XML download. There are two
''' ways in. An "auth" secure token carries a user code and password checked by IsLoginValid, and a
''' failed check answers with the bare text BADLOGIN. Otherwise the visitor must be an employee.
''' Page_Load sets _LoginGood and _QueryAllowed, and the grid's NeedDataSource handler reads both to
''' build and run the query. Errors go back as encoded plain text to token callers and into divError
''' for browser users.
''' </summary>
Public Class ErrorLog
   Inherits ExcisePage
   Dim _LoginGood As Boolean = False
   ' Only an administrator (RoleID 1, as for FENRIZASupport's $ commands) chooses the query with t, w, o, c or raw.
   Dim _QueryAllowed As Boolean = False

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      _LoginGood = False
      If Request.QueryString.Item("auth") IsNot Nothing Then
         Try
            Dim SecStr = New SecureQueryString(Request.QueryString.Item("auth"), Date.Now)
            ' SecStr("u") and SecStr("p") are the user code and password.
            If (ExciseWebGlobal.IsLoginValid(SecStr("u"), SecStr("p"), True, DataLayer, True)) Then
               _LoginGood = True
               _QueryAllowed = Globals.Users.GetByUserCodeCustom(SecStr("u")).RoleID = 1
               ' Leaving here skips the employee check below, so a valid token alone grants
               ' access.
               Exit Sub
            End If
         Catch ex As Exception
            ' Do nothing
         End Try
         ' Also reached when decoding or validation throws, since the Catch swallows the error.
         If Not (_LoginGood) Then
            Response.ClearContent()
            Response.Write("BADLOGIN")
            Response.Flush()
            Response.Close()
            Exit Sub
         End If

      End If
      If Not IsEmployee() Then
         Response.Redirect(ExciseWebGlobal.ProperHomePage)
         Exit Sub
      End If
      _LoginGood = True
      _QueryAllowed = ExciseWebGlobal.CurrentUser.RoleID = 1
   End Sub

   Private Sub rgResults_NeedDataSource(ByVal source As Object, ByVal e As GridNeedDataSourceEventArgs) Handles rgResults.NeedDataSource
      ' Without a good login the grid gets no data source at all.
      If Not (_LoginGood) Then Exit Sub

      Dim ThisTable As String = "view_ErrorLog"
      Dim ThisWhere As String = ""
      Dim ThisColumns As String = "TOP 5000 *"
      Dim ThisOrderBy As String = "ORDER BY ErrorLogID DESC"

      If _QueryAllowed AndAlso Request.QueryString.Item("t") IsNot Nothing Then
         ThisTable = StringUtils.GetString(Request.QueryString.Item("t"), "")
      End If
      If _QueryAllowed AndAlso Request.QueryString.Item("w") IsNot Nothing Then
         ThisWhere = StringUtils.GetString(Request.QueryString.Item("w"), "")
      End If
      If _QueryAllowed AndAlso Request.QueryString.Item("o") IsNot Nothing Then
         ThisOrderBy = "ORDER BY " & StringUtils.GetString(Request.QueryString.Item("o"), "")
      End If
      If _QueryAllowed AndAlso Request.QueryString.Item("c") IsNot Nothing Then
         ThisColumns = StringUtils.GetString(Request.QueryString.Item("c"), "")
      End If

      ' With no overrides this builds "SELECT TOP 5000 * FROM view_ErrorLog WITH (NOLOCK)  ORDER
      ' BY ErrorLogID DESC". Nothing is put before ThisWhere, so a "w" value must supply its own
      ' WHERE keyword. The NOLOCK hint reads without shared locks and can return uncommitted rows.
      Dim ThisSQL As String = "SELECT " & ThisColumns & " FROM " & ThisTable & " WITH (NOLOCK) " & ThisWhere & " " & ThisOrderBy
      ' A "raw" value replaces the whole built statement, so t, w, o and c are then ignored.
      If _QueryAllowed AndAlso (Request.QueryString.Item("raw") IsNot Nothing) Then
         ThisSQL = StringUtils.GetString(Request.QueryString.Item("raw"), "")
      End If

      Try
         Dim dt As DataSet = DataLayer.DataBase.GetDataSet(ThisSQL, False)

         ' CSV is checked first, so when both "csv" and "xml" are present only the CSV is sent.
         If Request.QueryString.Item("csv") IsNot Nothing Then
            Response.Clear()
            Response.Expires = 0
            Response.ContentType = "text/plain"
            Response.Buffer = True
            Response.AddHeader("Content-Disposition", "attachment; filename=ErrorLogExtract.csv")
            ' The True argument presumably controls a header row in the CSV text.
            Dim sResult As String = Global.FENRIZA.SharedRemoting.FENRIZADataBase.DataTableToCSV(dt.Tables(0), True)
            Response.Write(sResult)
            Response.Flush()
            Response.Close()
            Exit Sub
         End If

         If Request.QueryString.Item("xml") IsNot Nothing Then
            Response.Clear()
            Response.ContentType = "text/xml"
            Response.Expires = 0
            Response.Buffer = True
            Response.AddHeader("Content-Disposition", "attachment; filename=DataSet.xml")
            ' WriteSchema puts the table schema ahead of the rows, so the XML can be reloaded into
            ' a DataSet with its column types.
            dt.WriteXml(Response.OutputStream, System.Data.XmlWriteMode.WriteSchema)
            Response.Flush()
            Response.Close()
            Exit Sub
         End If

         rgResults.DataSource = dt

      Catch ex As Exception
         ' A token caller gets the full exception text rather than an HTML page.
         If Request.QueryString.Item("auth") IsNot Nothing Then
            ' this is from RemoteUtilities and we need a real error message returned, no nice HTML
            Response.Clear()
            Response.Expires = 0  ' telling the browser don't cache it. 
            Response.Buffer = True
            Response.Write(HttpUtility.HtmlEncode("ERR: " & ex.ToString))
            Response.Flush()
            Response.Close()
            Exit Sub
         End If
         divError.InnerText = ex.ToString
         divError.Visible = True
      End Try

   End Sub
End Class
