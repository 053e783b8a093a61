' Lets a user upload an Excel sheet of rental properties into the account named by the "id" query
' string. Page_Load calls Populate, which loads the account, checks that the user may use it and
' shows the expected column layout. On postback, Populate hands off to ProcessUpload, and both
' write problems into one StringBuilder, so the page shows either the success text or every
' collected message. ProcessUpload saves the file to a temp path, reads Sheet1 into a DataSet and
' runs the 24- or 28-column import chosen by a setting. The account kept in a field is disposed
' with the page.
Option Compare Text

Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

Public Class ImportProperties1
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Set from the query string in Populate; zero or less counts as not supplied.
    ''' </summary>
    Dim _AccountID As Int32 = 0
    ''' <summary>
    ''' Holds the account only when it exists and the user may use it; while it is Nothing, Populate
    ''' skips the column list and all upload handling.
    ''' </summary>
    Dim _MasterAccount As cAccount = Nothing
    ''' <summary>
    ''' Shared, so one value spans every page instance and request; ProcessUpload sets it to the
    ''' name of the file it is about to read.
    ''' </summary>
    Private Shared _fileJustUploaded As String = String.Empty

    ''' <summary>
    ''' Rejected accounts are disposed inside Populate, so only the kept one is left here.
    ''' </summary>
    Private Sub ImportProperties1_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _MasterAccount IsNot Nothing Then _MasterAccount.Dispose()

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Populate()
        ' Populate hides the picker on every access error, so the button disappears with it.
        btnUpload.Visible = divUploadPicker.Visible
        ' ProcessUpload leaves "Working" in place earlier in this same request only when the
        ' import succeeded, so only a successful import renders "Complete".
        If btnUpload.Text = "Working" Then btnUpload.Text = "Complete"
    
    End Sub


    Public Sub Populate()
        _AccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
        Dim _error As New Text.StringBuilder
        Dim _javascript As String = String.Empty
        Dim _doRefreshOpener As Boolean = False

        Dim el As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        If _AccountID > 0 Then
            Dim testAccount As cAccount = el.LoadAccountByAccountID(_AccountID)
            If testAccount IsNot Nothing AndAlso testAccount.ID > 0 Then
                ' Employees skip the check, while other users may only import into accounts owned
                ' by themselves or their parent user.
                If ExciseWebGlobal.IsEmployee() = False AndAlso testAccount.UserID <> el.CurrentUserID AndAlso testAccount.UserID <> el.CurrentUser.ParentId Then
                    _error.Append("Account Number # " & _AccountID & " does not belong to the current user!")
                    testAccount.Dispose()
                    divUploadPicker.Visible = False
                Else
                    _MasterAccount = testAccount
                End If
            Else
                _error.Append("Account Number # " & _AccountID & " not found.")
                divUploadPicker.Visible = False
            End If
        Else
            _error.Append("Account Number Not Supplied to Uploader")
            divUploadPicker.Visible = False
        End If

        ' Runs after the account checks, so this message can be added to an earlier one.
        If el.CurrentUser.IsAnon() Then
            _error.Append("You have been logged out and cannot view this")
            divUploadPicker.Visible = False
        End If


        If _MasterAccount IsNot Nothing Then
            Dim sb As New Text.StringBuilder
            ' The setting is compared as text, so any value other than "28" uses the 24-column
            ' layout; this choice must match the import chosen in ProcessUpload.
            If el.Settings.PropertyRentalImportColumnCount <> "28" Then
                _MasterAccount.RentalProperties.ListColumns24(sb)
            Else
                _MasterAccount.RentalProperties.ListColumns28(sb)
            End If

            ' Each CrLf in the column list becomes a br tag, so the layout renders one column per
            ' line.
            divInfo.InnerHtml = "<center><strong>Import Column format:</center></strong><div align=""Left"">" & vbCrLf & sb.Replace(vbCrLf, "<br/>" & vbCrLf).ToString & "</div>"
            lblAccount.Text = _MasterAccount.Name & " (" & _MasterAccount.ID.ToString & ")"
            If IsPostBack Then 'Process the PostBack
                If RadUpload1.UploadedFiles.Count = 0 Then
                    _error.AppendLine("No Files Uploaded!")
                Else
                    ''handle the file upload now since every thing is ready
                    If ProcessUpload(_error) Then
                        divCloseMeOnReload.Visible = True
                        _javascript = "Success: Upload Properties"
                    End If
                End If

            End If
        End If
     
        ' The success text wins, but ProcessUpload only reports success when the builder is empty,
        ' so both never apply at once.
        If _javascript <> String.Empty Then
            divError.InnerHtml = "<center><strong>Uploading Properties</center></strong><div align=""Left"">" & _javascript & "</div>"
            divError.Visible = True
        ElseIf _error.Length > 0 Then
            divError.InnerHtml = "<center><strong>Failure Uploading Properties</center></strong><div align=""Left"">" & vbCrLf & _error.Replace(vbCrLf, "<br/>" & vbCrLf).ToString & "</div>"
            divError.Visible = True
        End If


    End Sub

    Protected Function ProcessUpload(psbError As Text.StringBuilder) As Boolean
        Dim _ret As Boolean = False
        ' Only the first uploaded file is used.
        Dim file As Telerik.Web.UI.UploadedFile = RadUpload1.UploadedFiles.Item(0)
        ' A lower-cased substring test, so a name such as "Props.XLSX" also passes.
        If file.FileName.ToLower.Contains(".xls") = False Then psbError.AppendLine("Input file """ & Server.HtmlEncode(file.FileName) & """ is not a Microsoft Excel File (.xls extension)")

        ' This is the same builder Populate fills, so an earlier message such as the logged-out
        ' one makes this skip the save and import.
        If psbError.Length = 0 Then
            ' A random name in the temp folder keeps uploads from different requests from
            ' overwriting each other.
            Dim _tempPath As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())
            Dim el As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            'save it to the temporary file

            Try
                file.SaveAs(_tempPath, True)
            Catch ex As Exception
                Dim msg As String = "Permissions Error Trying to save temporary file """ & _tempPath & """ from """ & file.FileName & """ make sure iis/NETWORK permissions are correct. " & ex.Message
                ExciseWebGlobal.LogException(ex, msg, TraceEventType.Warning)
                psbError.AppendLine(Server.HtmlEncode(msg))
            End Try
            If psbError.Length = 0 Then
                Dim _cn As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=""" & _tempPath & """; Extended Properties=""Excel 8.0; HDR=Yes; IMEX=1"""
                ' HDR=YES treats the first row as column names, which lets the query below refer
                ' to [property name].
                _cn = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=""" & _tempPath & """;Extended Properties=""Excel 8.0;HDR=YES"";"
                Dim xlsDataset As New DataSet
                Dim xls As System.Data.OleDb.OleDbConnection = Nothing
                Try
                    _fileJustUploaded = file.FileName
                    ' A missing Sheet1 or [property name] column makes Fill throw, and the inner
                    ' handler turns that into a message; the outer handler covers failures
                    ' building the adapter.
                    Using dal As New ExcelSheetAdapter("select * from [sheet1$] order by [property name] ", _cn)

                        Try
                            dal.Fill(xlsDataset)
                        Catch ex As Exception
                            Dim msg As String = "Failure Trying to Load File """ & file.FileName & """.  Make Sure the first worksheet is called ""Sheet1"". " & ex.Message
                            msg &= " File should be in format 2003 xls, not xlsx and have a column named [property name]."
                            ExciseWebGlobal.LogException(ex, msg, TraceEventType.Warning)
                            psbError.AppendLine(Server.HtmlEncode(msg))
                        End Try
                    End Using
                Catch ex As Exception
                    Dim msg As String = "Failure Trying to Load File """ & file.FileName & """.  Are you sure this is a valid XLS File? " & ex.Message
                    ExciseWebGlobal.LogException(ex, msg, TraceEventType.Warning)
                    psbError.AppendLine(Server.HtmlEncode(msg))
                Finally
                    If xls IsNot Nothing Then
                        xls.Dispose()
                    End If
                End Try

                If psbError.Length = 0 Then
                    ' The button state is saved so it can be restored if the import reports any
                    ' error.
                    Dim _btnText As String = btnUpload.Text
                    Dim _btnEnabled As Boolean = btnUpload.Enabled
                    Try
                        btnUpload.Enabled = False
                        ' On success, "Working" survives until Page_Load, which renders it as
                        ' "Complete".
                        btnUpload.Text = "Working"

                        If el.Settings.PropertyRentalImportColumnCount <> "28" Then
                            ' The import routines get the same builder, so any message they append
                            ' counts as failure.
                            _MasterAccount.RentalProperties.ExcelDatasetImport24(xlsDataset, psbError, idDeleteExistingProperties.Checked)
                        Else
                            _MasterAccount.RentalProperties.ExcelDatasetImport28(xlsDataset, psbError, idDeleteExistingProperties.Checked)
                        End If

                        ' Delete errors are ignored here and again below; File.Delete does not
                        ' throw when the file is already gone, so the second call is harmless.
                        Try
                            System.IO.File.Delete(_tempPath)
                        Catch
                        End Try
                    Catch ex As Exception
                        Dim msg As String = "Failure Trying to Import File """ & file.FileName & """.  Are you sure this is a valid XLS File? " & ex.Message
                        ExciseWebGlobal.LogException(ex, msg, TraceEventType.Warning)
                        psbError.AppendLine(Server.HtmlEncode(msg))
                    End Try
                    If psbError.Length > 0 Then
                        btnUpload.Enabled = _btnEnabled
                        btnUpload.Text = _btnText
                    End If
                End If
                ' Runs whether or not the import ran, so the temp file is removed once it has been
                ' saved.
                Try
                    System.IO.File.Delete(_tempPath)
                Catch
                End Try
                ' Success means that no step, including the import routines, added a message.
                If psbError.Length = 0 Then _ret = True

            End If
        End If

        Return _ret

    End Function

End Class
