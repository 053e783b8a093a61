' Imports rows from an uploaded spreadsheet into the rental properties of one fixed master
' account, and shows that account and the column layout the import expects. Populate runs on every
' load, and on postback calls ProcessUpload. Both share one StringBuilder of errors, and each
' later step runs only while it is still empty, so the first error stops the rest. The upload is
' saved to a temporary file, read from the worksheet Sheet1 into a DataSet, and passed to the 24-
' or 28-column import picked by a setting. Option Compare Text makes every string comparison here
' ignore case, including the setting check and the repeated-file-name check.
Option Compare Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class ImportSuspectAccounts
    Inherits Page

    Protected WithEvents cssPrimary As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents cssPrinter As System.Web.UI.HtmlControls.HtmlLink
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents ScriptManager1 As System.Web.UI.ScriptManager
    Protected WithEvents divCloseMeOnReload As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divError As HtmlControls.HtmlGenericControl
    Protected WithEvents btnClose As Button
    Protected WithEvents divUploadPicker As HtmlControls.HtmlGenericControl
    Protected WithEvents lblAccount As Label
    Protected WithEvents RadUpload1 As Telerik.Web.UI.RadUpload
    Protected WithEvents btnUpload As Button
    Protected WithEvents divInfo As HtmlControls.HtmlGenericControl

    Private _AccountID As Integer = 0
    ''' <summary>
    ''' Set by Populate on each request, used by ProcessUpload for the import, and disposed when the
    ''' page is disposed.
    ''' </summary>
    Private _MasterAccount As cAccount = Nothing

    Private Sub ImportSuspectAccounts_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _MasterAccount IsNot Nothing Then
            _MasterAccount.Dispose()
        End If
    End Sub
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Populate()

        ' Keeps the upload button hidden whenever the picker div is hidden in markup.
        btnUpload.Visible = divUploadPicker.Visible
    End Sub
    Public Sub Populate()
        Dim sbError As New StringBuilder
        Dim _Valid As Boolean = False

        ' The account is loaded by a fixed ID. If it is not found, nothing is shown or imported
        ' and no error is reported.
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim _MasterAccount0 As cAccount = dl.LoadAccountByAccountID(22629)

        _MasterAccount = _MasterAccount0

        If _MasterAccount IsNot Nothing Then

            Dim importColumnInfoAsHTML As New StringBuilder
            ' Any setting value other than "28", including an empty one, selects the 24-column
            ' layout. The same test in ProcessUpload keeps the listed layout and the import in
            ' step.
            If dl.Settings.PropertyRentalImportColumnCount <> "28" Then
                _MasterAccount.RentalProperties.ListColumns24(importColumnInfoAsHTML)
            Else
                _MasterAccount.RentalProperties.ListColumns28(importColumnInfoAsHTML)
            End If


            ' Line breaks in the generated column list become <br/> so each column shows on its
            ' own line.
            divInfo.InnerHtml = "<center><strong>Import Column format:</center></strong>" &
                "<div align=""Left"">" & vbCrLf &
                importColumnInfoAsHTML.Replace(vbCrLf, "<br/>" & vbCrLf).ToString &
                "</div>"


            lblAccount.Text = _MasterAccount.Name & " (" & _MasterAccount.ID.ToString & ")"

            ' A first GET only renders the page. A postback without a file adds an error instead
            ' of importing.
            If Me.IsPostBack Then
                If RadUpload1.UploadedFiles.Count = 0 Then
                    sbError.AppendLine("No Files Uploaded!")
                Else
                    ' ProcessUpload returns True only when it appended no errors. The div shown on
                    ' success is the page's signal that the import finished.
                    If ProcessUpload(sbError) Then
                        divCloseMeOnReload.Visible = True
                    End If
                End If

            End If
        End If

        If sbError.Length > 0 Then
            ' The text is HTML-encoded before each CRLF from AppendLine becomes <br/>, so markup
            ' in file names shows as text. AddAt(0) puts the message before the div's existing
            ' children.
            divError.Controls.AddAt(0, New LiteralControl(Server.HtmlEncode(sbError.ToString).Replace(vbCrLf, "<br/>")))
            divError.Visible = True
        End If

    End Sub

    Protected Function ProcessUpload(ByVal psbError As StringBuilder) As Boolean
        Dim _Valid As Boolean = False
        ' Only the first uploaded file is read.
        Dim _input As Telerik.Web.UI.UploadedFile = RadUpload1.UploadedFiles(0)

        ' This is a substring test on the lowered name, so "Book.XLS" and "data.xlsx" both pass.
        If Not _input.FileName.ToLower.Contains(".xls") Then
            psbError.AppendLine($"Input file ""{_input.FileName}"" is not a Microsoft Excel File (.xls extension)")
        End If

        Dim _TemporaryFile As String
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer


        If psbError.Length = 0 Then
            ' GetRandomFileName returns a bare name with no folder, so it is placed in the
            ' temporary folder.
            _TemporaryFile = System.IO.Path.Combine(System.IO.Path.GetTempPath, System.IO.Path.GetRandomFileName)

            Try
                _input.SaveAs(_TemporaryFile, True)
            Catch ex As Exception
                ' A failed save is logged as a warning and appended, which skips reading the file.
                Dim error2 As String = "Permissions Error Trying to save temporary file """ & _TemporaryFile & """ from """ & _input.FileName & """ make sure iis/NETWORK permissions are correct. " & ex.Message
                ExciseWebGlobal.LogException(ex, error2, TraceEventType.Warning)
                psbError.AppendLine(error2)
            End Try

            If psbError.Length = 0 Then

                Dim _ConnectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & _TemporaryFile & """; Extended Properties=""Excel 8.0; HDR=Yes; IMEX=1"""
                ' This ACE string replaces the one above and is the one the adapter uses. HDR=YES
                ' takes the first row as column names.
                _ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & _TemporaryFile & """;Extended Properties=""Excel 8.0;HDR=YES"";"
                Dim _dataset As New DataSet

                Dim _OleDbConnection As System.Data.OleDb.OleDbConnection = Nothing
                Try
                    ' The last file name is kept in the user's session; an upload whose name
                    ' matches it adds an error, which stops the import.
                    If _input.FileName = CStr(Session("ImportSuspectAccounts_fileJustUploaded")) Then
                        ' Clearing the stored name means names cycle. Uploading A imports it,
                        ' uploading A again is refused, and a third upload of A is accepted.
                        psbError.AppendLine("File " & _input.FileName & " was just uploaded.")
                        Session("ImportSuspectAccounts_fileJustUploaded") = String.Empty
                    Else
                        Session("ImportSuspectAccounts_fileJustUploaded") = _input.FileName
                    End If

                    'http://www.codeproject.com/KB/aspnet/ASPNET20WebControls.aspx#_Toc182119557

                    Dim _OleDbDataAdapater = New ExcelSheetAdapter("select * from [sheet1$]", _ConnectionString)
                    Try
                        ' Reads the whole Sheet1 worksheet into the DataSet. A missing sheet or
                        ' unreadable format is caught here and reported with hints.
                        _OleDbDataAdapater.Fill(_dataset)
                    Catch ex As Exception
                        Dim error2 As String = "Failure Trying to Load File """ & _input.FileName & """.  Make Sure the first worksheet is called ""Sheet1"". " & ex.Message
                        error2 &= " File should be in format 2003 xls, not xlsx."
                        ExciseWebGlobal.LogException(ex, error2, TraceEventType.Warning)
                        psbError.AppendLine(error2)
                    Finally
                        ' The adapter is disposed whether Fill succeeds or fails.
                        _OleDbDataAdapater.Dispose()
                    End Try

                Catch ex As Exception
                    Dim error0 As String = "Failure Trying to Load File """ & _input.FileName & """.  Are you sure this is a valid XLS File? " & ex.Message
                    ExciseWebGlobal.LogException(ex, error0, TraceEventType.Warning)
                    psbError.AppendLine(error0)
                Finally
                    If _OleDbConnection IsNot Nothing Then
                        _OleDbConnection.Dispose()
                    End If

                End Try
                If psbError.Length = 0 Then
                    Try
                        ' These control changes reach the browser only in this response, after the
                        ' import has run.
                        btnUpload.Enabled = False
                        btnUpload.Text = "Working"

                        'http://www.telerik.com/help/aspnet-ajax/async-ajaxupload-progress.html

                        If dl.Settings.PropertyRentalImportColumnCount <> "28" Then
                            ' The import appends its own messages to psbError. Any message it adds
                            ' makes the upload count as failed below.
                            _MasterAccount.RentalProperties.ExcelDatasetImport24(_dataset, psbError, False)
                        Else
                            _MasterAccount.RentalProperties.ExcelDatasetImport28(_dataset, psbError, False)
                        End If

                        Try
                            ' Errors while deleting are ignored so they cannot turn a finished
                            ' import into a failure.
                            System.IO.File.Delete(_TemporaryFile)
                        Catch

                        End Try
                    Catch ex As Exception
                        Dim error0 As String = "Failure Trying to Import File """ & _input.FileName & """.  Are you sure this is a valid XLS File? " & ex.Message
                        ExciseWebGlobal.LogException(ex, error0, TraceEventType.Warning)
                        psbError.AppendLine(error0)
                    End Try
                End If
                If psbError.Length = 0 Then
                    _Valid = True
                End If
            End If
            Try
                ' Runs whenever a temporary path was built, so failed saves, reads and imports
                ' also try to remove the file. Delete errors are ignored.
                System.IO.File.Delete(_TemporaryFile)
            Catch

            End Try
        End If
        Return _Valid
    End Function

    Protected Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Server.Transfer runs the admin default page within this request, so the browser's
        ' address does not change.
        Server.Transfer("~/admin/default.aspx")
    End Sub

End Class
