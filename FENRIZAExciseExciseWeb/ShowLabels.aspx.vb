' Builds address labels for the correspondence IDs stored in the session under "cor" and sends
' them to the browser as a Crystal Reports export. Page_Load lets the report run only for
' employees, and only when a label report file is configured; it then calls
' GenerateCorrespondenceLabels. That method turns the ID list into one SQL query, loads the .rpt
' file and fills its formula fields through SetFormulaField. It then exports the report in the
' format named by the label-format setting. A failure comes back as a text message, which
' Page_Load writes to the response in place of the report.
Option Compare Text
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Text
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System.Data
Imports FENRIZALib

Public Class ShowLabels
    Inherits ExcisePage

    Private _Format As String = "PDF"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Sends non-employees to the home page, and does the same when no label report file is
        ' set, so the report code never runs with an empty file name.
        If Not Me.IsEmployee OrElse Settings.LabelReportFile.Trim = "" Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            _Format = StringUtils.GetString(Request.QueryString.Get("f"), "")

            Dim oErrors As String = Me.GenerateCorrespondenceLabels()

            If oErrors.Trim <> "" Then
                Response.Write(oErrors)
            End If
        End If
    End Sub


#Region "Query Running and Report Printing Functions"


    ''' <summary>
    ''' Returns True once a formula whose trimmed name matches psFieldName, ignoring case, has been
    ''' given the value; a name with no matching formula returns False, which the callers here
    ''' ignore.
    ''' </summary>
    Public Function SetFormulaField(ByRef pReport As ReportDocument, ByVal psFieldName As String, _
                                    ByVal psFieldValue As String) As Boolean
        Dim blnFieldFound As Boolean = False
        Dim oFormula As FormulaFieldDefinition
        For Each oFormula In pReport.DataDefinition.FormulaFields
            If oFormula.Name.ToLower.Trim = psFieldName.ToLower.Trim Then
                ' Wraps the value in double quotes and doubles any inner quote so the formula
                ' holds a string literal, e.g. 5" label becomes "5"" label".
                oFormula.Text = """" & psFieldValue.Replace("""", """""") & """"
                blnFieldFound = True
                Exit For
            End If
        Next
        Return blnFieldFound
    End Function

#End Region

#Region "Label Report Generations"

    Function GenerateCorrespondenceLabels() As String
        Dim sOut As String = ""
        ' The session value is a comma-separated ID list; a missing value gives one empty entry,
        ' which the checks below report as no correspondence.
        Dim oCorrespondence() As String = StringUtils.GetString(Session.Item("cor"), "").Split(","c)
        Dim sReportFilePath As String = ""
        Dim oCr As ReportDocument = Nothing
        Dim oSs As DataSet

        ' Dynamic SQL built to get all correspondence to create report for
        Dim oSb As New StringBuilder
        oSb.AppendFormat("SELECT     CorrespondenceID, ISNULL(AddressLabelLine1,'') as AddressLabelLine1, ")
        oSb.AppendFormat("ISNULL(AddressLabelLine2,'') as AddressLabelLine2, ISNULL(AddressLabelLine3,'') AddressLabelLine3, ")
        oSb.AppendFormat("ISNULL(AddressLabelLine4,'') AddressLabelLine4, ISNULL(AddressLabelLine5,'') as AddressLabelLine5{0}", Environment.NewLine)
        oSb.AppendFormat("FROM         tblCorrespondence WITH(NOLOCK) WHERE CorrespondenceID IN (")

        Dim blnFirst As Boolean = True
        Dim iCorrespondenceID As Integer
        ' Only entries that convert to a positive integer are added, so "12,x,7" yields IN (12,7)
        ' when x converts to 0; each entry passes through the integer conversion before reaching
        ' the SQL text.
        For Each sCorrespondence As String In oCorrespondence
            iCorrespondenceID = FENRIZALib.Conversion.CIntFromObj(sCorrespondence)
            If iCorrespondenceID > 0 Then
                If blnFirst Then
                    blnFirst = False
                Else
                    oSb.Append(",")
                End If
                oSb.Append(iCorrespondenceID.ToString)
            End If

            ' A lone entry that converts to 0 ends the method at once; with several entries a zero
            ' is skipped and the loop goes on.
            If iCorrespondenceID = 0 And oCorrespondence.Length = 1 Then
                sOut = "Error:  No Correspondence was found to create a label for."
                Return sOut
            End If
        Next

        ' If blnFirst is still True, no positive ID was added, and the query would otherwise run
        ' with an empty IN () list.
        If blnFirst Then
            sOut = "Error:  No Correspondence was found to create a label for."
            Return sOut
        End If

        oSb.Append(")")

        Try
            oSs = DataLayer.DataBase.GetDataSet(oSb.ToString, False)
            oCr = New ReportDocument

            Dim sReportFile As String = Settings.LabelReportFile
            If Not sReportFile.ToLower.Contains(".rpt") Then
                sReportFile = sReportFile & ".rpt"
            End If

            ' Looks for the report under cr/<theme>/ first and falls back to cr/, so a theme can
            ' override the shared layout; a setting of Labels tries cr/<theme>/Labels.rpt, then
            ' cr/Labels.rpt.
            sReportFilePath = Server.MapPath("cr/" & Page.Theme & "/" & sReportFile)

            If Not File.Exists(sReportFilePath) Then
                sReportFilePath = Server.MapPath("cr/" & sReportFile)
                If Not File.Exists(sReportFilePath) Then
                    sOut = "Report file " & sReportFilePath & " could not be found."
                End If
            End If

            ' Loading and setting filename of report
            If sOut = "" Then
                oCr.Load(sReportFilePath, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)

                ' Setting datasource of report
                oCr.SetDataSource(oSs.Tables(0))

                ' Communities & Counties are outdated concepts now. 
                Dim oCounty As System.Data.DataTable = Nothing
                Dim oCommunity As System.Data.DataTable = Nothing

                ' Report variables
                Dim oLookups As DataTable = Globals.Lookups.ReportVars
                For Each oRow As DataRow In oLookups.Rows
                    SetFormulaField(oCr, "_" & oRow.Item("Code").ToString, StringUtils.GetString(oRow.Item("Description"), ""))
                Next

                ' Each lookup row sets the formula "_" plus its Code, and each setting sets the
                ' formula "Setting_" plus its key; these values reach the report only through
                ' formulas with matching names.
                For Each oSetting As Remoting.cSetting In Settings
                    SetFormulaField(oCr, "Setting_" & oSetting.SettingKey, StringUtils.GetString(oSetting.SettingValue, ""))
                Next


                ' Refreshing the report to export
                oCr.Refresh()

                ' Exports the report to the http response in the configured format
                Dim oExport As New ExportOptions

                Dim bExportToStream As Boolean = False

                ' The format comes from the label-format setting and replaces the value read from
                ' the query string in Page_Load; an unknown or empty name falls to PDF.
                _Format = Settings.LabelReportFileFormat.Trim.ToLower

                Select Case _Format.ToLower.Trim
                    Case "msword", "doc"
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.WordForWindows
                    Case "excel", "xls"
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.Excel
                    Case "rtf"
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.RichText
                    Case "html", "htm"
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.HTML40
                        bExportToStream = True
                    Case "pdf"
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                    Case Else
                        oExport.ExportFormatType = CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                End Select

                ' HTML output is exported to memory and written into the response as text; other
                ' formats go through ExportToHttpResponse inline, under the name labels.pdf.
                If bExportToStream Then
                    Dim s As MemoryStream = oCr.ExportToStream(oExport.ExportFormatType)
                    s.Seek(0, System.IO.SeekOrigin.Begin)
                    Dim r As New StreamReader(s)
                    Response.Write(r.ReadToEnd)
                Else
                    oCr.ExportToHttpResponse(oExport.ExportFormatType, Response, False, "labels" & ".pdf")
                End If
            End If

            ' Close and Dispose run in their own Try, so a cleanup failure cannot replace the
            ' empty result with an error.
            If Not oCr Is Nothing Then
                Try
                    oCr.Close()
                    oCr.Dispose()
                Catch
                End Try
                oCr = Nothing
            End If
        Catch ex As Exception
            ' The message includes the report path, the raw session ID list and the full exception
            ' text, and Page_Load writes it to the browser.
            sOut = "Error running report " & sReportFilePath & " (Correspondence: " & StringUtils.GetString(Session.Item("cor"), "") & "): " & ex.ToString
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

#End Region


End Class
