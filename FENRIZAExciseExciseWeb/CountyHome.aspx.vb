' Serves the county home page to signed-in users and uses it as a health dashboard. Page_Load
' sends anonymous users to the default page and marks the session's first visit in a label. It
' also sends employees whose password has expired to the profile page. As InsertControl1's content
' renders, the text goes through the standard replacement, then three checks run in order: the
' last successful nightly batch date, a temp-folder write with a reporting-engine load test, and a
' query on the close-of-day log. The first two report problems in labels turned red and enlarged;
' the last lets a database error propagate.
Imports FENRIZA.Shared.Web
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.IO
Partial Public Class CountyHome
    Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Utilities.RegisterJQuery(Me)
        Dim cDL = DataLayer
        ' Redirect with only a URL ends the response, so nothing below runs for anonymous users.
        If cDL.CurrentUser.IsAnon() Then
            Response.Redirect("~/Default.aspx")
            Exit Sub
        End If
        Dim bUserIsEmployee = True

        SetSessionTimeOut()

        ' The label reads "true" only on the first load in a session; the session key then holds a
        ' value, so later loads keep "already set".
        lblEmployeeForTimeout.Text = "already set"
        If IsNothing(Session("lblEmployeeForTimeout")) Then
            lblEmployeeForTimeout.Text = "true"
            Session("lblEmployeeForTimeout") = lblEmployeeForTimeout.Text
        End If

        If cDL.IsEmployee() Then
            Dim cuClass = cDL.GetCurrentUserClass

            ' A setting of zero or less turns the expiry check off. With a setting of 30, an
            ' employee whose record was last modified 31 days ago is sent to the profile page with
            ' the forced-reset flag and their user ID.
            Dim nPasswordChange = Settings.EmployeePasswordReset

            If nPasswordChange > 0 Then
                If cuClass.ModifyDate.AddDays(nPasswordChange) < DateTime.Now Then
                    HttpContext.Current.Response.Redirect("~/Profile.aspx?ForcePasswordReset=True&UserID=" & cuClass.UserID.ToString())

                Else
                End If
            Else
            End If

        Else
        End If

    End Sub

    ''' <summary>
    ''' The replaced text goes back to the control through the ByRef argument, and the status labels
    ''' are filled during this handler so they are set before output.
    ''' </summary>
    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
        LastExciseBatchMsg()
        CanaryInCoalMine()
        ' This check has no Try, so a failing query ends the request with an error instead of a
        ' label message.
        CheckSchemaWasUpdated()
    End Sub

    ''' <summary>
    ''' Only proves the close-of-day log can be queried; any rows are read and discarded, and a
    ''' missing table or failed connection throws out of this method.
    ''' </summary>
    Sub CheckSchemaWasUpdated()
        Dim cDL As FENRIZA.Excise.Remoting.ExciseDataLayer = DataLayer
        Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(cDL.GetConnection)
            connection.Open()
            Dim sSql = "SELECT TOP(1) * FROM tblCloseOfDayLog WITH(NOLOCK) "
            Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand(sSql, connection)
            Using Reader As SqlClient.SqlDataReader = command.ExecuteReader()
                While Reader.Read()
                    'just testing the command, not the values.
                End While

            End Using
        End Using
    End Sub

    Private Sub LastExciseBatchMsg()
        ' Fallback of ten days back: if the query fails (the empty Catch swallows it) or returns
        ' no row, the label shows this date and is flagged red.
        Dim tLastSuccessDate As Date = Now.AddDays(-10)
        Dim cDL = DataLayer
        Try
            Using connection As SqlClient.SqlConnection = New SqlClient.SqlConnection(ExciseWebGlobal.GetDataLayer().GetConnection)
            connection.Open()
            ' Newest FinishTime of a successful 'general' batch; TOP(1) with descending order
            ' means the loop runs at most once.
            Dim command As SqlClient.SqlCommand = New SqlClient.SqlCommand("Select TOP(1) FinishTime from [tblBatchLog] (nolock) where [Name] = 'general' and [Status]='SUCCESS' order by FinishTime desc ", connection)
            Using Reader As SqlClient.SqlDataReader = command.ExecuteReader()
            Do While Reader.Read()
                tLastSuccessDate = Convert.ToDateTime(Reader("FinishTime"))
            Loop
            End Using
            End Using
        Catch ex As Exception
        End Try

        lblLastBachJobSuccess.Text = "Night Job ExciseBatch.exe last completed " + tLastSuccessDate.ToLongDateString
        ' DateDiff by day counts calendar-day boundaries, not 24-hour spans: a finish at 23:50
        ' yesterday viewed at 00:10 gives 1 and is flagged, while any finish earlier today gives
        ' 0.
        Dim nDiff As Long = DateDiff(DateInterval.Day, tLastSuccessDate, Now)
        If nDiff > 0 Then
            lblLastBachJobSuccess.BackColor = Drawing.Color.Red
            lblLastBachJobSuccess.Font.Size = FontUnit.XLarge
        End If
    End Sub

    Private Sub CanaryInCoalMine()
        lblCanaryInCoalMine.Text = String.Empty
        Dim sError As New Text.StringBuilder()
        Dim sTempFilePath As String = System.IO.Path.GetTempPath()
        Try
            Dim databaseName As String = String.Empty
            ' Takes the database name from the lowercased connection string so each database gets
            ' its own test file. For "data source=s;initial catalog=exdb;..." the substring starts
            ' at "catalog=exdb;...", is cut at the semicolon and stripped of "catalog" and "=",
            ' leaving "exdb"; spaces around the equals sign would remain.
            Dim sConnect = ExciseWebGlobal.GetDataLayer.GetConnection.ToLower
            Dim ndb = sConnect.IndexOf("catalog")
            If ndb > -1 Then
                databaseName = sConnect.Substring(ndb)
                Dim nEnd = databaseName.IndexOf(";")
                If nEnd > -1 Then databaseName = databaseName.Substring(0, nEnd)
                databaseName = databaseName.Replace("catalog", String.Empty).Replace("=", String.Empty)
            End If

            Dim filename = New Text.StringBuilder().AppendFormat("CanaryInCoalMine_{0}.txt", databaseName).ToString

            Dim sTempFileFullPath As String = Path.Combine(sTempFilePath, filename)

            Dim InstallationFi As New FileInfo(sTempFileFullPath)
            If Not InstallationFi.Directory.Exists() Then
                System.IO.Directory.CreateDirectory(InstallationFi.Directory.ToString())
            End If

            ' The file is deleted and recreated on every render, so both delete and create rights
            ' on the temp folder are tested.
            If File.Exists(sTempFileFullPath) Then
                File.Delete(sTempFileFullPath)
            End If


            'Create the file stream for the file that is being created
            Using fs As New FileStream(sTempFileFullPath, FileMode.Create)
                'Create a stream writer object to write to the file stream
                Using sw As New StreamWriter(fs)
                    'Add some text to the file
                    sw.WriteLine("I am a test file.  I prove Excise can write to the temp folder.")
                End Using
            End Using

        Catch ex As Exception
            ' Any failure in the temp-file test, including the connection-string parsing, is
            ' recorded with its message instead of stopping the page.
            sError.Append("<br />")
            sError.Append("Error accessing " + System.IO.Path.GetTempPath())
            sError.Append("<br />")
            sError.Append(ex.Message)

        End Try


        Dim objRep As CrystalDecisions.CrystalReports.Engine.ReportDocument = Nothing
        Try
            ' Constructing a ReportDocument is enough to show whether the reporting engine loads
            ' under the site's permissions; the object is not used further.
            objRep = New CrystalDecisions.CrystalReports.Engine.ReportDocument()
        Catch ex As Exception
            sError.Append("Error accessing CrystalReports")
            sError.Append("<br />")
            sError.Append("The correct version of CR may not be installed or Server Security is preventing its use.")
            sError.Append("<br />")
            sError.Append(ex.Message)
        End Try

        If sError.Length > 0 Then
            lblCanaryInCoalMine.Visible = True
            lblCanaryInCoalMine.BackColor = Drawing.Color.Red
            lblCanaryInCoalMine.Font.Size = FontUnit.XLarge
            ' Inserting at index 0 in reverse order makes the text start with the support
            ' instruction, then the failure heading, then a break before the collected errors.
            sError.Insert(0, "<br />")
            sError.Insert(0, "Excise has failed one or more startup test.<br />")
            sError.Insert(0, "Report these errors to Contoso Support.  <br />Do not use the system until they are resolved.")
            ' The text contains br markup, which the label renders as line breaks.
            lblCanaryInCoalMine.Text = sError.ToString()
        End If

    End Sub

End Class
