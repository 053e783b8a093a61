' Runs the page where employees produce a RISE report for DOR and import a DOR file; anyone else
' is sent to the home page. The date chooser starts from Settings.RiseLastRun. GenerateRise stores
' the chosen date back as RiseLastRun and has the data layer write the report into memory. It then
' either streams the report as a text attachment, when the "save" query value is true, or shows it
' in litOutput. The upload handler passes the first posted file to the data layer and shows its
' reply. Each action checks a user right, CreateRISEReport or ImportDORData, before it runs.
Imports System.IO
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib


Public Class Rise
    Inherits ExcisePage

    Protected WithEvents wcdRiseStart As Global.Infragistics.WebUI.WebSchedule.WebDateChooser

    Protected WithEvents litOutput As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents btnGenerate As Global.System.Web.UI.WebControls.Button

    Protected WithEvents hlSaveFile As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents RiseUploadBox As Global.System.Web.UI.WebControls.FileUpload

    Protected WithEvents btnUploadDOR As Global.System.Web.UI.WebControls.Button

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            If Not IsPostBack Then
                ' Seeded only on the first load, so a date posted back by the user is not
                ' overwritten by the stored setting.
                wcdRiseStart.Value = Settings.RiseLastRun.ToString
            End If
            ' Visibility depends on support mode alone, while the click handler separately checks
            ' the ImportDORData right.
            btnGenerate.Visible = InSupportMode
            ' A true "save" query value makes the page load itself produce the download, before
            ' the buttons are enabled below, for a user with the right that enables the save link.
            If CBoolFromObj(Request.QueryString("save")) AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateRISEReport") Then
                GenerateRise()
            End If
            hlSaveFile.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateRISEReport")
            btnUploadDOR.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ImportDORData")
        End If
    End Sub
    Private Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles Me.PreRender
        Me.ExciseMaster.ShowAdminUser = False
    End Sub

    Public Sub GenerateRise()
        Dim exLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim ms As MemoryStream = New MemoryStream
        ' Stays "N/A" if GenerateRiseReportForDOR throws, so the error text in the Catch then
        ' starts with "N/A".
        Dim message As String = "N/A"
        Try
            ' Assigned before the report is built, so the new date is set even when generation
            ' then fails.
            exLayer.Settings.RiseLastRun = CDateFromObj(wcdRiseStart.Value)
            message = exLayer.GenerateRiseReportForDOR(ms)
            ' Writing left the stream at its end; without rewinding, ReadToEnd would return an
            ' empty string.
            ms.Position = 0
            Dim sr As New StreamReader(ms, System.Text.Encoding.UTF8)
            Dim data As String = sr.ReadToEnd()
            ' The download path clears any buffered page output, sends only the report text as
            ' RiseReportForDOR.txt and ends the response, so no page markup follows the file.
            If CBoolFromObj(Request.QueryString("save")) Then
                Response.Clear()
                Response.AddHeader("content-disposition", "attachment; filename=RiseReportForDOR.txt")
                Response.ContentType = "text/plain"
                Response.Write(data)
                Response.Flush()
                Response.Close()
                Response.End()
            Else
                litOutput.Text = "OUTPUT: " & vbCrLf & data
            End If
            ' Reached only when the report was produced without an exception.
            ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
        Catch ex As Exception
            litOutput.Text = message & vbCrLf & "Error Occured Generating DOR Data: " & vbCrLf & ex.ToString
        End Try

    End Sub

    Protected Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click

        ' This button requires ImportDORData, not the CreateRISEReport right that governs the save
        ' link.
        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("ImportDORData") Then
            GenerateRise()
        Else
            litOutput.Text = "Current user rights do not allow this action."
        End If

    End Sub

    Protected Sub btnUploadDOR_Click(sender As Object, e As EventArgs) Handles btnUploadDOR.Click
        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("ImportDORData") Then
            If Request.Files.Count = 0 Then
                litOutput.Text = "No File Selected"
            Else
                Try
                    ' Only the first posted file is imported; any further files are ignored.
                    Dim pFile = Request.Files(0)
                    Dim layer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
                    Dim Output As String = layer.SubmitRiseReportFromDOR(pFile.InputStream)
                    litOutput.Text = "DOR File Imported" & vbCrLf & Output
                Catch ex As Exception
                    litOutput.Text = "Error Occured Uploading DOR Data: " & vbCrLf & ex.ToString
                End Try
            End If

        Else
            litOutput.Text = "Current user rights do not allow this action."
        End If
    End Sub

    Private Sub wcdRiseStart_ValueChanged(sender As Object, e As Infragistics.WebUI.WebSchedule.WebDateChooser.WebDateChooserEventArgs) Handles wcdRiseStart.ValueChanged
        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("ImportDORData") Then
            ' The date goes straight into Settings and is echoed back, so the chooser shows the
            ' value as Settings holds it.
            Settings.RiseLastRun = CDateFromObj(e.Value)
            wcdRiseStart.Value = Settings.RiseLastRun
        Else
            litOutput.Text = "Current user rights do not allow this action."
        End If
    End Sub

End Class
