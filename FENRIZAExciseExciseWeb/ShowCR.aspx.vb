Option Compare Text

Imports FENRIZA
Imports FENRIZALib
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.IO
Imports System.Web.HttpContext
Imports FENRIZA.Excise.Remoting
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.Configuration
Imports System.Web
Imports System.Data

''' <summary>
''' Serves Crystal Reports to the browser. Page_Load reads the query string into the fields below
''' and then takes exactly one path: certificate auto-download, print-license auto-download,
''' correspondence, or query report. Each path streams the file straight into Response and returns
''' Nothing or empty text on success, or returns error text for Page_Load to write.
''' </summary>
Public Class ShowCR
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds query string "i", or the ID of the tblQuery row loaded by key in the auto-download
    ''' paths.
    ''' </summary>
    Private _QueryID As Integer = 0
    ''' <summary>
    ''' Holds a "||"-delimited field list that GetCrystalReportObject passes to
    ''' FieldsCollection.FromDelimitedList. Both auto-download paths overwrite it with
    ''' "UserID||&lt;id&gt;".
    ''' </summary>
    Private _Field as string = ""
    ''' <summary>
    ''' Holds query string "c". A value above zero sends the request down the correspondence path
    ''' instead of the query path.
    ''' </summary>
    Private _Corr As Integer = 0
    ''' <summary>
    ''' The "PDF" initializer is always replaced in Page_Load by query string "f" or an empty
    ''' string. Any value the Select Case blocks do not match, including empty, ends up as PDF.
    ''' </summary>
    Private _Format As String = "PDF"
    ''' <summary>
    ''' Holds query string "e". When it is non-empty, ShowReport mails the report to this address
    ''' before streaming it.
    ''' </summary>
    Private _Email As String = ""

    ''' <summary>
    ''' Branch precedence is adlCertificate, then adlPrintLicense, then the employee path. Only the
    ''' last branch is preceded by the IsEmployee check.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _Corr = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("c"))
        _QueryID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("i"))
        _Field = StringUtils.GetString(Request.QueryString("q"), "")
        _Format = StringUtils.GetString(Request.QueryString("f"), "")
        _Email = StringUtils.GetString(Request.QueryString("e"), "")
        Dim adlCertificate As String = StringUtils.GetString(Request.QueryString("adlCertificate"), "")
        Dim adlPrintLicense As String = StringUtils.GetString(Request.QueryString("adlPrintLicense"), "")
        Dim adlUserId As String = StringUtils.GetString(Request.QueryString("UserId"), "")

        Dim output As String
        If Not String.IsNullOrWhiteSpace(adlCertificate) Then
            'This is a "silent" autoDownload of the report
            Dim adlUserIdForReportString As String = StringUtils.GetString(Request.QueryString("userIdForReport"), "")
            Dim adlUserIdForReportInt As Int32 = 0
            ' TryParse leaves 0 when "userIdForReport" is missing or not numeric, and
            ' AutoDownLoadReport treats 0 as "use the current user".
            Int32.TryParse(adlUserIdForReportString, adlUserIdForReportInt)

            output = AutoDownLoadReport(adlCertificate, adlUserIdForReportInt)
        ElseIf Not String.IsNullOrWhiteSpace(adlPrintLicense) Then
            'This is a "silent" autoDownload of the report
            output = AutoDownLoadReportadlPrintLicense(adlPrintLicense, adlUserId)
        Else
            ' Non-employees are redirected to their home page, and nothing else in this method
            ' runs for them.
            If Not ExciseWebGlobal.IsEmployee Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage)
                Return
            End If
            ' A positive correspondence ID wins, so _QueryID is ignored whenever "c" is also
            ' given.
            If _Corr > 0 Then
                output = ShowCorrespondenceReport(_Corr, _Field)
            Else
                output = ShowReport(_QueryID, _Field)
            End If
        End If

        ' Success paths return Nothing or "" after ExportToResponse has already sent the file, so
        ' only error text reaches this write.
        If Not String.IsNullOrWhiteSpace(output) Then
            Response.Write(output)
        End If
    End Sub

    ''' <summary>
    ''' Finds the tblQuery row whose querykey equals the certificate, runs it for one user, and
    ''' returns DownloadCRasPDF's result. For example, userIdForReport 0 with CurrentUserID 42
    ''' yields _Field "UserID||42". Single quotes are doubled so the key stays inside the SQL
    ''' literal, so O'Brien becomes O''Brien.
    ''' </summary>
    Private Function AutoDownLoadReport(ByVal adlCertificate As String, ByVal userIdForReport As Int32) As String
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        If (0 = userIdForReport) Then
            userIdForReport = dl.CurrentUserID
        End If
        _Field = String.Format("UserID||{0}", userIdForReport)
        Dim query As cQuery = New cQuery(dl.DataBase, dl.Globals)
        query.Load($"select * from tblQuery with(nolock) where [querykey] = '{adlCertificate.Replace("'", "''")}'")
        _QueryID = query.QueryID
        ' The short date can contain "/" characters. DownloadCRasPDF turns those, and any "\",
        ' into "_" before the name is used.
        Dim downloadName As String = $"{dl.Settings.CountyName}_Excise_{adlCertificate}_{userIdForReport}_{Now.ToShortDateString}.pdf"
        Return DownloadCRasPDF(query.QueryID, _Field, downloadName)
    End Function

    ''' <summary>
    ''' Matches a formula field by name, ignoring case and surrounding spaces, and replaces its text
    ''' with a Crystal string literal. Embedded double quotes are doubled, so He said "hi" becomes
    ''' "He said ""hi""". Only the first match is set. The result is True when a field was set, and
    ''' False when the report has no such formula, which lets callers push every candidate value
    ''' without checking.
    ''' </summary>
    Public Function SetFormulaField(ByRef pReport As ReportDocument, ByVal psFieldName As String, ByVal psFieldValue As String) As Boolean
        Dim fd As FormulaFieldDefinition
        Dim lRetVal As Boolean = False
        For Each fd In pReport.DataDefinition.FormulaFields
            If fd.Name.ToLower().Trim() = psFieldName.ToLower().Trim() Then
                fd.Text = """" & psFieldValue.Replace("""", """""") & """"
                lRetVal = True
                Exit For
            End If
        Next

        Return lRetVal

    End Function

    ''' <summary>
    ''' Builds a filled ReportDocument. It validates the query, runs it with the parsed fields,
    ''' locates the .rpt, binds the first result table, and sets formulas from query fields, report
    ''' vars and settings. It then feeds each subreport from its own query and refreshes the report.
    ''' On any failure it returns Nothing with sRetError set. On success the caller owns the
    ''' document and must dispose it.
    ''' </summary>
    Private Function GetCrystalReportObject(ByVal piQueryID As Integer, ByVal psFields As String, ByRef sRetError As String) As ReportDocument
        sRetError = String.Empty
        Dim p As String = ""
        Dim reportDoc As ReportDocument = Nothing
        Try
            Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            Dim query As cQuery = dl.Globals.Queries(piQueryID)

            ' ID 0 is rejected even if the Queries collection returns an item for it.
            If query Is Nothing OrElse piQueryID = 0 Then
                sRetError = "Query #" & piQueryID & " does not exist"
                Return Nothing
            End If

            If String.IsNullOrWhiteSpace(query.QueryText) Then
                sRetError = "Query #" & piQueryID & " contains blank QueryText"
                Return Nothing
            End If

            Dim Fields As New FieldsCollection
            ' Uses the same "||" delimiter that the auto-download paths use when they build
            ' "UserID||<id>".
            Fields.FromDelimitedList(psFields, "||")

            Using ds As DataSet = query.RunQuery(Fields, Request.Url.ToString())
                'Name of RPT to use for this query
                Dim ReportName As String = query.QueryKey

                'Look for RPT in Theme directory, if not found look in cr\ directory
                p = Server.MapPath("cr/" & Page.Theme & "/" & ReportName & ".rpt")
                ' The theme-specific file is tried first, then the shared cr folder. For example,
                ' theme "Blue" and key "Lic" give cr/Blue/Lic.rpt, then cr/Lic.rpt. Both resolved
                ' paths go into the error when neither exists.
                If Not File.Exists(p) Then
                    Dim p2 As String = p
                    p = Server.MapPath("cr/" & ReportName & ".rpt")
                    If Not File.Exists(p) Then
                        sRetError = String.Format("Error rpt not found.  Primary Loc=[{0}] Secondary Loc=[{1}]", p2, p)
                        Return Nothing
                    End If
                End If
                If Not String.IsNullOrWhiteSpace(sRetError) Then
                    Return Nothing
                End If

                'Create new CR ReportDocument
                reportDoc = New ReportDocument
                ' Loads a temporary copy of the .rpt rather than the file itself.
                reportDoc.Load(p, OpenReportMethod.OpenReportByTempCopy)

                'Set the data source of the report
                reportDoc.SetDataSource(ds.Tables(0))
                'Set any formula/text fields with queryfield values...
                'iterate the query fields adding OOvalue for each field in the report
                For Each qf As cQueryField In query.QueryFields
                    ' Rows of type "subreport" name another query rather than carry a value, so
                    ' they are handled in the subreport pass instead.
                    If Not qf.FieldType.ToLower() = "subreport" Then
                        SetFormulaField(reportDoc, qf.FieldName, StringUtils.GetString(qf.FieldValue, ""))
                    End If
                Next

                Dim drDataRow As DataRow
                Dim dtReportVars As DataTable = dl.Globals.Lookups.ReportVars

                For Each drDataRow In dtReportVars.Rows
                    ' Each ReportVars row fills the formula named "_" plus its Code. For example,
                    ' Code "Title" sets formula "_Title" to that row's Description.
                    SetFormulaField(reportDoc, "_" & drDataRow("Code").ToString(), StringUtils.GetString(drDataRow("Description"), ""))
                Next

                'fill in all the system settings as variables
                For Each Setting As cSetting In dl.Globals.Settings
                    ' Each system setting fills the formula "Setting_" plus its key. Settings the
                    ' report does not use are ignored by SetFormulaField.
                    SetFormulaField(reportDoc, "Setting_" & Setting.SettingKey, StringUtils.GetString(Setting.SettingValue, ""))
                Next

                If reportDoc.Subreports.Count > 0 Then
                    For Each qf As cQueryField In query.QueryFields
                        If Not qf.FieldType.ToLower() = "subreport" Then
                            SetFormulaField(reportDoc, qf.FieldName, StringUtils.GetString(qf.FieldValue, ""))
                        End If
                    Next
                    ' For each subreport row, the matching query is looked up by the row's
                    ' FieldName with the "report" argument.
                    For Each qf As cQueryField In query.QueryFields
                        If qf.FieldType.ToLower() = "subreport" Then
                            Dim subQuery As cQuery = dl.Globals.Queries.GetByQueryKey(qf.FieldName, "report")
                            If subQuery IsNot Nothing Then
                                For Each sqf As cQueryField In subQuery.QueryFields
                                    ' Subreport parameters take the value and DB type of the main
                                    ' query field with the same name, so the subreport runs
                                    ' against the same inputs as the main report.
                                    Dim qfMainReport As cQueryField = query.GetQueryField(sqf.FieldName)
                                    If qfMainReport IsNot Nothing Then
                                        sqf.FieldValue = qfMainReport.FieldValue
                                        sqf.FieldDBType = qfMainReport.FieldDBType
                                    End If
                                Next
                                Using subDS As DataSet = subQuery.RunQuery("Subreport for Query " & query.ID.ToString())
                                    ' The embedded subreport must be named after the query key
                                    ' plus ".rpt". For example, key "LicDetail" binds to subreport
                                    ' "LicDetail.rpt".
                                    reportDoc.Subreports(subQuery.QueryKey & ".rpt").SetDataSource(subDS.Tables(0))
                                    reportDoc.OpenSubreport(subQuery.QueryKey & ".rpt")
                                End Using

                            End If
                        End If
                    Next
                End If
                ' Refresh runs only after every data source and formula has been assigned.
                reportDoc.Refresh()

                Return reportDoc
            End Using
        Catch ex As Exception
            ' Logs the exception and returns the .rpt path, the query ID and the full exception
            ' text. A partly built document is disposed here, so the caller only receives
            ' ownership on success.
            ExciseWebGlobal.LogMessage("GetCrystalReportObject", ex, TraceEventType.Error, False)
            sRetError = "Error running report " & p & " (QueryID: " & piQueryID.ToString() & "): " & ex.ToString()
            If reportDoc IsNot Nothing Then
                reportDoc.Dispose()
            End If
        End Try

        Return Nothing

    End Function

    ''' <summary>Download a report as PDF</summary>
    ''' <param name="piQueryID">Report to build</param>
    ''' <param name="psFields">Fields to set</param>
    ''' <param name="downloadName">The PDF file name</param>
    ''' <returns>Nothing on success, else people to screen</returns>
    Public Function DownloadCRasPDF(ByVal piQueryID As Integer, ByVal psFields As String, downloadName As String) As String
        ' The returned error text comes either from GetCrystalReportObject or from the exception
        ' message.
        Dim sRetError As String
        ' Path separators would break the attachment file name. For example, "A/B\C.pdf" becomes
        ' "A_B_C.pdf".
        downloadName = downloadName.Replace("\", "_").Replace("/", "_")
        Try
            ' Using allows a Nothing value, so the failure returns below still dispose correctly.
            Using rptdoc As ReportDocument = GetCrystalReportObject(piQueryID, psFields, sRetError)
                ' The error text is checked first because GetCrystalReportObject returns Nothing
                ' together with a message. The Nothing check after it catches a null result that
                ' came without a message.
                If Not String.IsNullOrWhiteSpace(sRetError) Then
                    ExciseWebGlobal.LogMessage($"DownloadCRasPDF {sRetError}", Nothing, TraceEventType.Error, False)
                    Return sRetError
                End If

                If rptdoc Is Nothing Then
                    Return $"Not report"
                End If
                ExportToResponse(rptdoc, ExportFormatType.PortableDocFormat, downloadName)

            End Using
            Return Nothing
        Catch ex As Exception
            ExciseWebGlobal.LogMessage("DownloadCRasPDF", ex, TraceEventType.Error, False)
            Return ex.Message
        End Try
    End Function
    ''' <summary>
    ''' Streams the whole export as a download. It clears anything already buffered, writes headers
    ''' and bytes, flushes, then suppresses further content and completes the request. This keeps
    ''' the page's own markup, and any later Response.Write such as the one in Page_Load, out of the
    ''' file. Spaces and commas in the name become "_", so "Main St, Ltd" becomes "Main_St__Ltd".
    ''' </summary>
    Private Sub ExportToResponse(ByVal oReport As ReportDocument, ByVal format As ExportFormatType, ByVal downloadName As String)
        Dim name As String = downloadName.Replace(" ", "_").Replace(",", "_")
        Using s As Stream = oReport.ExportToStream(format)

            Response.Clear()
            SharedUtils.SetResponseContent(Response, format, False, name)
            SharedUtils.WriteToResponse(Response, s, False)
            Response.Flush()
            Response.SuppressContent = True
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End Using
    End Sub

    ''' <summary>
    ''' Builds the report, optionally emails it, and then sends it in the format from _Format. It
    ''' returns Nothing on success or error text otherwise.
    ''' </summary>
    Public Function ShowReport(ByVal piQueryID As Integer, ByVal psFields As String) As String
        Dim sRetError As String
        Try
            Using rptdoc As ReportDocument = GetCrystalReportObject(piQueryID, psFields, sRetError)
                If Not String.IsNullOrWhiteSpace(sRetError) Then
                    ExciseWebGlobal.LogMessage($"ShowReport {sRetError}", Nothing, TraceEventType.Error, False)
                    Return sRetError
                End If

                If rptdoc Is Nothing Then
                    Return $"Not report"
                End If


                Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
                ' The query is fetched again for its Description, which is used as the email
                ' subject and attachment name, and its QueryKey, which is used as the download
                ' name.
                Dim query As cQuery = dl.Globals.Queries(piQueryID)

                If query Is Nothing OrElse piQueryID = 0 Then
                    Return "Query #" & piQueryID & " does not exist"
                End If

                'Create export options class
                Dim oExportOptions As ExportOptions = New ExportOptions()
                Dim inHTML As Boolean = False

                'webpage: assign correct export type and attachment info
                Select Case _Format.ToLower().Trim()
                    Case "msword", "doc"
                        oExportOptions.ExportFormatType = ExportFormatType.WordForWindows
                    Case "excel", "xls"
                        oExportOptions.ExportFormatType = ExportFormatType.Excel
                    Case "rtf"
                        oExportOptions.ExportFormatType = ExportFormatType.RichText
                    Case "html", "htm"
                        oExportOptions.ExportFormatType = ExportFormatType.HTML40
                        inHTML = True
                    Case Else
                        oExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
                End Select


                'webpage: send an email
                If _Email <> "" Then
                    Dim oSendMail As FENRIZA.[Shared].Utilities.SendEmail = New FENRIZA.[Shared].Utilities.SendEmail()
                    Dim EmailStr As String
                    Using s As Stream = rptdoc.ExportToStream(ExportFormatType.HTML32)
                        'Converting stream to string, to send as HTML body
                        Using st As StreamReader = New StreamReader(s)
                            ' Seeks to the start so that ReadToEnd returns the whole export.
                            s.Seek(0, SeekOrigin.Begin)
                            EmailStr = st.ReadToEnd()
                        End Using
                    End Using

                    oSendMail.EmailSubject = query.Description
                    oSendMail.EmailToValue = _Email
                    oSendMail.EmailFrom = New MailAddress(dl.Settings.EmailFromAddress, dl.Settings.EmailFromName)
                    oSendMail.EmailBodyIsHtml = True

                    ' The PDF stream stays open until Send returns, because the attachment reads
                    ' its content from it.
                    Using ms As MemoryStream = rptdoc.ExportToStream(ExportFormatType.PortableDocFormat)
                        Dim pdfAttachment As Attachment = New Attachment(ms, query.Description & ".pdf")
                        oSendMail.EmailAttachment = New Attachment() {pdfAttachment}
                        oSendMail.EmailBody = EmailStr
                        oSendMail.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
                        oSendMail.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
                        If ExciseWebGlobal.SmtpServerUser.Trim() <> "" Then
                            oSendMail.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                            oSendMail.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
                        End If
                        Try
                            Dim prop As FENRIZA.[Shared].cEmailTslProperties = New FENRIZA.[Shared].cEmailTslProperties(dl.Settings.SendEmailViaTSL, dl.Settings.SendEmailViaTSLDomainName, dl.Settings.SendEmailViaTSLSmtpSSL, False)
                            oSendMail.Send(prop)
                        Catch ex As Exception
                            ' A failed send is logged as a warning and does not stop the report
                            ' from being returned to the browser.
                            ExciseWebGlobal.LogMessage("email  " & ex.Message, ex, TraceEventType.Warning, False)
                        End Try
                    End Using
                End If

                'Webpage: ExportTo stream
                If inHTML = True Then
                    ' The HTML export is written into the page response as text instead of going
                    ' through ExportToResponse.
                    Using s As MemoryStream = rptdoc.ExportToStream(oExportOptions.ExportFormatType)
                        s.Seek(0, SeekOrigin.Begin)

                        Using sro As StreamReader = New StreamReader(s)
                            Response.Write(sro.ReadToEnd())
                        End Using
                    End Using
                Else
                    ExportToResponse(rptdoc, oExportOptions.ExportFormatType, query.QueryKey)
                End If
            End Using
            Return Nothing
        Catch ex As Exception
            ExciseWebGlobal.LogMessage("ShowReport", ex, TraceEventType.Error, False)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Loads a correspondence item, places its stored HTML in the HTMLData formula of the shared
    ''' hTMLShell.rpt, refreshes the report, and sends it in the _Format format under the item's
    ''' TemplateKey. It returns "" on success, which Page_Load treats the same as Nothing.
    ''' </summary>
    Public Function ShowCorrespondenceReport(piCorID As Integer, psFields As String) As String
        Dim sError As String = ""
        Dim rptfile As String = ""
        Dim Fields As New FieldsCollection

        Try
            Fields.FromDelimitedList(psFields, "||")
            Dim cU As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser()
            Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            Dim cCor As Remoting.cCorrespondence = New Remoting.cCorrespondence(dl.DataBase, dl.Globals)
            cCor.Load(piCorID)

            ' An ID of 0 after Load means no row matched piCorID.
            If cCor Is Nothing OrElse cCor.ID = 0 Then
                sError = "Correspondence Item#" & piCorID & " does not exist"
            Else
                Using reportDoc As ReportDocument = New ReportDocument()
                    'Name of RPT to use for this correspondence
                    rptfile = Server.MapPath("Correspondence/hTMLShell.rpt")

                    If Not File.Exists(rptfile) Then
                        sError = "Report file " & rptfile & " could not be found."
                    End If

                    reportDoc.Load(rptfile, OpenReportMethod.OpenReportByTempCopy)


                    Try
                        ' A failure while setting HTMLData is logged, and rendering continues with
                        ' the shell's existing formula text.
                        Dim fd As FormulaFieldDefinition = reportDoc.DataDefinition.FormulaFields("HTMLData")
                        If fd IsNot Nothing Then
                            ' Quotes in the HTML are backslash-escaped here rather than doubled as
                            ' in SetFormulaField. For example, class="x" becomes class=\"x\".
                            fd.Text = """" & cCor.CorrespondenceHTML.Replace("""", "\""") & """"
                        End If
                    Catch ex As Exception
                        ExciseWebGlobal.LogMessage("ShowCorrespondenceReport", ex, TraceEventType.Error, False)
                    End Try

                    reportDoc.Refresh()

                    Dim oExportOptions As ExportOptions = New ExportOptions()
                    Dim inHTML As Boolean = False
                    Select Case _Format.ToLower().Trim()
                        Case "msword", "doc"
                            oExportOptions.ExportFormatType = ExportFormatType.WordForWindows
                        Case "excel", "xls"
                            oExportOptions.ExportFormatType = ExportFormatType.Excel
                        Case "rtf"
                            oExportOptions.ExportFormatType = ExportFormatType.RichText
                        Case "html", "htm"
                            oExportOptions.ExportFormatType = ExportFormatType.HTML40
                            inHTML = True
                        Case Else
                            oExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
                    End Select

                    'webpage: ExportTo stream
                    If inHTML = True Then
                        Using s As MemoryStream = reportDoc.ExportToStream(oExportOptions.ExportFormatType)
                            s.Seek(0, SeekOrigin.Begin)

                            Using sro As StreamReader = New StreamReader(s)
                                Response.Write(sro.ReadToEnd())
                            End Using
                        End Using
                    Else
                        ExportToResponse(reportDoc, oExportOptions.ExportFormatType, cCor.TemplateKey)
                    End If
                End Using
            End If
        Catch ex As Exception
            ' The full exception text, including the stack, is returned to the caller for display.
            sError = "Error running report: " & ex.ToString()
            ExciseWebGlobal.LogMessage("ShowCorrespondenceReport", ex, TraceEventType.Error, False)
        End Try
        Return sError
    End Function

    ''' <summary>
    ''' Works like AutoDownLoadReport, except that adlUserId goes into _Field unchanged. An empty
    ''' value therefore gives "UserID||". The file name uses CurrentUserID, not adlUserId.
    ''' Exceptions are caught here and returned as text.
    ''' </summary>
    Private Function AutoDownLoadReportadlPrintLicense(PrintLicenseReportAndQueryName As String, adlUserId As String) As String 'PrintLicenseReportAndQueryName = adlPrintLicense
        Dim retVal As String = String.Empty
        Try
            Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            _Field = String.Format("UserID||{0}", adlUserId)
            Dim query As cQuery = New cQuery(dl.DataBase, dl.Globals)
            query.Load($"select * from tblQuery with(nolock) where [querykey] = '{PrintLicenseReportAndQueryName.Replace("'", "''")}'")
            _QueryID = query.QueryID
            Dim downloadName As String = $"{dl.Settings.CountyName}_Excise_{PrintLicenseReportAndQueryName}_{dl.CurrentUserID}_{Now.ToShortDateString}.pdf"

            retVal = DownloadCRasPDF(query.QueryID, _Field, downloadName)
        Catch ex As Exception
            ExciseWebGlobal.LogMessage("AutoDownLoadReportadlPrintLicense", ex, TraceEventType.Error, False)
            retVal += ex.Message
        End Try

        Return retVal
    End Function

End Class
