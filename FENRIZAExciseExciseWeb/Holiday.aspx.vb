Imports System.Web.UI.WebControls
Imports InetUtils.Html


Imports FENRIZA.Excise.Remoting
Imports FENRIZA.CSLib

Imports FENRIZA.Excise.DBUtils
Imports FENRIZA.Excise

Partial Class Holiday
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' Resets the holiday data, then creates default rows through the data layer's
            ' database. Any failure is logged at Error level and a message appears in Label1,
            ' while the page still renders.
            Remoting.cHoliday.Reset()
            Remoting.cHoliday.CreateDefaultRows(ExciseWebGlobal.GetDataLayer().DataBase)
        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "Holiday default rows could not be loaded", TraceEventType.Error)
            Label1.Text = "The special dates could not be loaded."
        End Try




    End Sub

    Public Shared Sub LoadGrid(ByVal connStr As String, ByRef gv As GridView)
    End Sub

    Public Shared Sub LoadGrid2(ByVal connStr As String, ByRef gv As GridView)
    End Sub


    Protected Sub btnNotes_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNotes.Click
        ' The help document is looked up under the application's physical path; if it does not
        ' exist, the click does nothing.
        Dim filePath As String = Request.PhysicalApplicationPath + "Documents\Special_Dates_Help_Text.docx"
        Dim file As System.IO.FileInfo = New System.IO.FileInfo(filePath)

        If file.Exists Then
            ' Clears any buffered page output so that only the file bytes are sent.
            System.Web.HttpContext.Current.Response.ClearContent()

            ' Add the file name and attachment, which will force the open/cancel/save dialog box to show, to the header
            System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" + file.Name)
            ' Content-Length is taken from the file's size on disk.
            System.Web.HttpContext.Current.Response.AddHeader("Content-Length", file.Length.ToString())
            System.Web.HttpContext.Current.Response.ContentType = "application/docx"
            System.Web.HttpContext.Current.Response.TransmitFile(file.FullName)

            ' Ending the response stops further page processing, so no page markup is appended
            ' after the file.
            System.Web.HttpContext.Current.Response.End()
        End If

    End Sub
End Class
