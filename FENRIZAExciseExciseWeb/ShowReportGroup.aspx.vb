' Merges every report query whose group contains the requested name into one PDF for a single
' date, with a cover page first. Page_Load checks the group and date, and GenerateMultipleReports
' runs the conductor inside a logging wrapper. The conductor creates the shared _PDF document and
' draws the cover page. It then walks the sorted queries, passing each one to AppendReport, which
' runs the query and fills a Crystal report. AppendReport hands the report to AppendDocument,
' which converts it to PDF pages and appends them to _PDF. The shared _ErrorGeneration flag stops
' later reports after a failure and decides whether the finished PDF is sent or discarded.
Option Compare Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports WebSupergoo.ABCpdf7
Imports CrystalDecisions
Imports FENRIZALib

Public Class ShowReportGroup
    Inherits ExcisePage

    Private _GroupName As String = ""
    Private _ReportDate As Date = Nothing
    ''' <summary>
    ''' Set by Page_Load validation or by any AppendReport failure; once True, the remaining reports
    ''' are skipped and the PDF is disposed instead of sent.
    ''' </summary>
    Private _ErrorGeneration As Boolean
    Private _Format As String = "PDF"
    ''' <summary>
    ''' Shared output document; the conductor must create it before CreateCoverPage or
    ''' AppendDocument touch it.
    ''' </summary>
    Private _PDF As Doc
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Me.IsEmployee Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            ' The query string supplies the group name in g and the report date in d.
            _GroupName = StringUtils.GetString(Request.QueryString.Get("g"), "")
            _ReportDate = FENRIZALib.Conversion.CDateFromObj(Request.QueryString.Get("d"))
            _Format = StringUtils.GetString(Request.QueryString.Get("f"), "")

            ' Does a quick check to ensure that the date and group name are present
            If _GroupName.Trim = "" Then
                Response.Write("Group Name Missing from Report Query!" & "<br>")
                _ErrorGeneration = True
            End If
            ' A Date cannot hold Nothing, so this compares against the default Date value and
            ' treats that value as a missing date.
            If _ReportDate = Nothing Then
                Response.Write("Invalid or Missing Report Date Query Value!" & "<br>")
                _ErrorGeneration = True
            End If

            If Not _ErrorGeneration Then
                Me.GenerateMultipleReports()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Any exception from the conductor is only logged here, so the browser gets no message for it.
    ''' </summary>
    Sub GenerateMultipleReports()
        Try
            ExciseWebGlobal.LogMessage("0. MergedStarted()", Nothing, TraceEventType.Information, False)

            GenerateMultipleReportsConductor()

        Catch ex As Exception
            ExciseWebGlobal.LogMessage("90. " & ex.Message, Nothing, TraceEventType.Information, False)
            If ex.InnerException IsNot Nothing Then
                ExciseWebGlobal.LogMessage("92. " & ex.InnerException.ToString(), Nothing, TraceEventType.Information, False)
            End If
        End Try

        ExciseWebGlobal.LogMessage("100. MergedReportComplted()", Nothing, TraceEventType.Information, False)

    End Sub

    Sub GenerateMultipleReportsConductor()
        _PDF = New Doc
        ExciseWebGlobal.LogMessage("1. CreateCoverPage()" & _GroupName, Nothing, TraceEventType.Information, False)
        CreateCoverPage()

        ' The name is lowered after the cover page is drawn, so the cover keeps the case given in
        ' the query string while the matching below uses the lowered name.
        _GroupName = _GroupName.Trim.ToLower
        ExciseWebGlobal.LogMessage("5. Group=" & _GroupName, Nothing, TraceEventType.Information, False)

        ' Need to query all reports in the group by order
        Globals.Queries.Sort("QueryGroup,QueryGroupOrder")

        ' Builds the range selection parameters to pass to the report
        Dim sSelectedFields As String = "StartDate||" & _ReportDate.ToShortDateString & "||EndDate||" & _ReportDate.ToShortDateString
        ' Start and end are both the report date, so each report covers that one day:
        ' "StartDate||<d>||EndDate||<d>".
        ExciseWebGlobal.LogMessage("10. Range=" & sSelectedFields, Nothing, TraceEventType.Information, False)

        ' The sort by group, then order, makes the reports appear in the PDF in their configured
        ' sequence.
        For Each oQuery As Remoting.cQuery In Globals.Queries
            ' Contains is a case-sensitive .NET call, so both sides are lowered; it matches part
            ' of the group name, so "close" also selects queries grouped as "closeout".
            If oQuery.QueryType.Trim.ToLower = "report" AndAlso oQuery.QueryGroup.Trim.ToLower.Contains(_GroupName) Then
                ' After the first failure, the remaining queries are still walked but not run.
                If Not _ErrorGeneration Then
                    ExciseWebGlobal.LogMessage("15-A. BEGIN Query=" & oQuery.QueryKey, Nothing, TraceEventType.Information, False)
                    AppendReport(oQuery.ID, sSelectedFields)
                    If _ErrorGeneration Then
                        Dim sMsg As String = "<br><br><strong>Failed to generate report group on Report: " & oQuery.Description & "(" & oQuery.QueryKey & ")</strong>"
                        Response.Write(sMsg)
                        ExciseWebGlobal.LogMessage("20. BEGIN MSG=" & sMsg, Nothing, TraceEventType.Error, False)
                    End If
                    ExciseWebGlobal.LogMessage("15-B. END Query=" & oQuery.QueryKey, Nothing, TraceEventType.Information, False)
                End If
            End If
        Next

        ' A failed group is disposed without sending, so the browser receives only the error text
        ' written earlier.
        If Not _ErrorGeneration Then
            ExciseWebGlobal.LogMessage("30. SendPDFDocument()", Nothing, TraceEventType.Information, False)
            SendPDFDocument()
        Else
            _PDF.Dispose()
        End If

    End Sub


    Sub SendPDFDocument()
        ' This code is required to add the appropriate header and insure safe output
        Response.ClearContent()
        ' ClearContent drops anything already buffered, so only PDF bytes follow these headers.
        Response.ContentType = "application/pdf"
        ' Adds in the content type differently since some browsers require it specific
        Response.AddHeader("Content-Type", "application/pdf")
        ' Month and day are padded to two digits (month 3 and day 5 give "03" and "05"), so file
        ' names sort by date.
        Dim sFileName As String = "CloseOut_" & _ReportDate.Year & _ReportDate.Month.ToString("00") & _ReportDate.Day.ToString("00") & ".pdf"
        ' "inline" asks the browser to display the PDF rather than download it.
        Response.AddHeader("Content-Disposition", "inline; filename=" & sFileName)

        _PDF.Save(Response.OutputStream)
        _PDF.Dispose()
        _PDF = Nothing

    End Sub

    Sub CreateCoverPage()
        ' The cover becomes page one because it is added before any report is appended.
        Dim thePage As Integer = _PDF.AddPage()
        'Move to inside the page
        _PDF.HPos = 0.5
        _PDF.VPos = 0.5
        _PDF.Color.String = "0 0 0"
        _PDF.FontSize = 20
        _PDF.Font = _PDF.AddFont("Verdana")
        _PDF.AddText(_GroupName & " Reports" & vbCrLf & _ReportDate.ToShortDateString)
    End Sub

    ''' <summary>
    ''' Runs one query with the date fields and loads QueryKey.rpt, trying the theme folder first
    ''' and then cr/. It sets the formula values, attaches subreport data and passes the report to
    ''' AppendDocument. A missing query, a missing report file or an exception writes a message and
    ''' sets _ErrorGeneration; a query with empty QueryText adds nothing and raises no error.
    ''' </summary>
    Function AppendReport(ByVal piQueryID As Integer, ByVal psFields As String) As String
        Dim sOut As String = ""
        Dim oFields As New FieldsCollection
        Dim sReportFilePath As String = ""
        Dim oCr As ReportDocument = Nothing
        Dim oSs As DataSet
        Dim oUser As FENRIZALib.FENRIZAUser
        Dim oDB As Remoting.ExciseDataLayer
        Try
            ' Import selected field tokens (field/value list)
            oFields.FromDelimitedList(psFields, "||")
            oUser = ExciseWebGlobal.CurrentUser
            oDB = ExciseWebGlobal.GetDataLayer

            Dim oQuery As Remoting.cQuery = oDB.Globals.Queries(piQueryID)
            ' An ID of 0 counts as missing even if the collection returns an entry for it.
            If oQuery Is Nothing OrElse piQueryID = 0 Then
                Response.Write("Query #" & piQueryID & " does not exist " & "<BR>")
                _ErrorGeneration = True
            Else
                If oQuery.QueryText <> "" Then
                    ' Gets the query DBSet
                    oSs = oQuery.RunQuery(oFields, Request.Url.ToString)
                    ' Creates the CR ReportDocument
                    oCr = New ReportDocument

                    sReportFilePath = Server.MapPath("cr/" & Page.Theme & "/" & oQuery.QueryKey & ".rpt")
                    If Not File.Exists(sReportFilePath) Then
                        sReportFilePath = Server.MapPath("cr/" & oQuery.QueryKey & ".rpt")
                        If Not File.Exists(sReportFilePath) Then
                            Response.Write("Report file " & sReportFilePath & " could not be found. " & "<BR>")
                            _ErrorGeneration = True
                        End If
                    End If


                    ' Loading and setting filename of report
                    If sOut = "" Then
                        ExciseWebGlobal.LogMessage("20. sReportPath=" & sReportFilePath, Nothing, TraceEventType.Information, False)
                        oCr.Load(sReportFilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                        ' Setting datasource of report
                        oCr.SetDataSource(oSs.Tables(0))

                        ' Communities & Counties are outdated concepts now. 
                        Dim oCounty As System.Data.DataTable = Nothing
                        Dim oCommunity As System.Data.DataTable = Nothing

                        ' Report variables
                        For Each oField As Remoting.cQueryField In oQuery.QueryFields
                            ' Formula values are set in this order: query fields (except subreport
                            ' entries), then "_" plus each lookup Code, then "Setting_" plus each
                            ' setting key; a later call with the same name overwrites an earlier
                            ' value.
                            If oField.FieldType.ToLower <> "subreport" Then
                                SetFormulaField(oCr, oField.FieldName, StringUtils.GetString(oField.FieldValue, ""))
                            End If
                        Next

                        Dim oLookups As DataTable = oDB.Globals.Lookups.ReportVars
                        For Each oRow As DataRow In oLookups.Rows
                            SetFormulaField(oCr, "_" & oRow.Item("Code").ToString, StringUtils.GetString(oRow.Item("Description"), ""))
                        Next

                        For Each oSetting As Remoting.cSetting In oDB.Globals.Settings
                            SetFormulaField(oCr, "Setting_" & oSetting.SettingKey, StringUtils.GetString(oSetting.SettingValue, ""))
                        Next

                        If oCr.Subreports.Count > 0 Then
                            For Each oField As Remoting.cQueryField In oQuery.QueryFields
                                If oField.FieldType.ToLower <> "subreport" Then
                                    SetFormulaField(oCr, oField.FieldName, StringUtils.GetString(oField.FieldValue, ""))
                                End If
                            Next
                        End If

                        If oCr.Subreports.Count > 0 Then
                            For Each oField As Remoting.cQueryField In oQuery.QueryFields
                                ' A subreport field's FieldName is the key of another report
                                ' query. Before that query runs, its fields take their value and
                                ' DB type from same-named fields of the main query. Its first
                                ' table then feeds the subreport named QueryKey.rpt; a key with no
                                ' matching report query is skipped.
                                If oField.FieldType.ToLower = "subreport" Then
                                    ' This fieldname references the linked query key to run
                                    Dim oRelatedQuery As Remoting.cQuery = oDB.Globals.Queries.GetByQueryKey(oField.FieldName, "report")
                                    If Not oRelatedQuery Is Nothing Then
                                        ' Copies over all the fields since the subreport query will probably need to query off of the 
                                        '	Same field names
                                        For Each oSubField As Remoting.cQueryField In oRelatedQuery.QueryFields
                                            Dim oSourceField As Remoting.cQueryField = oQuery.GetQueryField(oSubField.FieldName)
                                            If Not oSourceField Is Nothing Then
                                                oSubField.FieldValue = oSourceField.FieldValue
                                                oSubField.FieldDBType = oSourceField.FieldDBType
                                            End If
                                        Next

                                        ' Gets the query DBSet
                                        Dim oSubReportDB As DataSet = oRelatedQuery.RunQuery("SubQuery for Query " & oQuery.ID.ToString)
                                        oCounty = oSubReportDB.Tables(0)

                                        ' The name of the subreport is the name of the query
                                        Dim oSubReport As ReportDocument = oCr.Subreports(oRelatedQuery.QueryKey & ".rpt")
                                        oSubReport.SetDataSource(oCounty)
                                        oCr.OpenSubreport(oRelatedQuery.QueryKey & ".rpt")
                                    End If
                                End If
                            Next
                        End If

                        AppendDocument(oCr)
                    End If
                End If
            End If


            ' Cleanup failures are swallowed, so they cannot mark the group as failed.
            If Not oCr Is Nothing Then
                Try
                    oCr.Close()
                    oCr.Dispose()
                Catch
                End Try
                oCr = Nothing
            End If
        Catch ex As Exception
            ' Any exception ends this report: the full text is logged and written, and the flag is
            ' set so the conductor stops and discards the PDF.
            Dim sMsg As String = "Error running report " & sReportFilePath & " (QueryID: " & piQueryID.ToString & "): " & ex.ToString
            ExciseWebGlobal.LogMessage("27. " & sMsg, Nothing, TraceEventType.Error, False)
            Response.Write(sMsg)
            _ErrorGeneration = True
            Try
                If Not oCr Is Nothing Then oCr.Close()
            Catch
            End Try
            Try
                If Not oCr Is Nothing Then oCr.Dispose()
                oCr = Nothing
            Catch
            End Try
        End Try

        Return sOut
    End Function

    ''' <summary>
    ''' Exports the report to a temporary PDF file, reads that file into a separate Doc and appends
    ''' its pages to _PDF.
    ''' </summary>
    Private Sub AppendDocument(ByVal oReport As ReportDocument)

        Try
            ' Refreshing the report to export
            oReport.Refresh()

            Dim s As New ExportOptions
            Dim bExportToStream As Boolean = False

            s.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat

            Dim sPath As String = Path.GetTempPath()
            Dim sNow As String = Now.ToLongDateString
            ' The file is named after today's long date, so the same name recurs all day; an
            ' existing file is deleted first so the export writes a fresh one.
            Dim sAbsFilePath As String = Path.Combine(sPath, sNow & ".pdf")

            If File.Exists(sAbsFilePath) Then
                File.Delete(sAbsFilePath)
            End If

            oReport.ExportToDisk(s.ExportFormatType, sAbsFilePath)

            Dim oTemp As Doc = New Doc
            oTemp.Read(sAbsFilePath)
            _PDF.Append(oTemp)
            oTemp.Dispose()
            oTemp = Nothing

        Catch ex As Exception
            ' Errors here are only logged and do not set _ErrorGeneration, so the group PDF is
            ' still sent without this report's pages.
            ExciseWebGlobal.LogMessage("22. AppendDocument() " & ex.ToString, Nothing, TraceEventType.Error, False)
        End Try


    End Sub

    Private Sub AppendDocumentOldWay(ByVal oReport As ReportDocument)
    End Sub

    ''' <summary>
    ''' Both names are trimmed and lowered before comparing, so "Setting_X" and " setting_x " reach
    ''' the same formula; only the first match is changed, and the result says whether one was
    ''' found.
    ''' </summary>
    Public Function SetFormulaField(ByRef pReport As ReportDocument, ByVal psFieldName As String, _
                                    ByVal psFieldValue As String) As Boolean
        Dim blnFieldFound As Boolean = False
        Dim oFormula As FormulaFieldDefinition
        For Each oFormula In pReport.DataDefinition.FormulaFields
            If oFormula.Name.ToLower.Trim = psFieldName.ToLower.Trim Then
                oFormula.Text = """" & psFieldValue.Replace("""", """""") & """"
                blnFieldFound = True
                Exit For
            End If
        Next

        Return blnFieldFound
    End Function
End Class
