' Shows the stored change history for one database row to employees, as a filterable, exportable
' grid. Page_Load reads the table, row id, field filter and dropdown flag from the query string
' and, on the first request only, fills the table dropdown. Each time the grid needs data,
' NeedDataSource builds a table with the SetupColumns shape: document rows for tblDocument,
' otherwise audit rows with XML snapshots flattened into one row per field. ItemCreated
' HTML-encodes string cells, picks icons and text box heights, and looks up login details.
' ItemEvent decodes the cells again for edit forms. Option Compare Text makes every String "=" and
' "<>" in this file case-insensitive.
Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.ExciseWeb.ExciseWebGlobal
Imports FENRIZA.PhoenixDALFactory
Imports FENRIZALib
Imports Telerik.Web.UI
Imports System.Web.UI.WebControls
Imports System.Xml
Public Class ViewAuditLog
    Inherits ExcisePage

    Private tAudits As Remoting.cAudits
    ''' <summary>
    ''' Holds the table built by the last NeedDataSource call and serves as the grid's data source;
    ''' ItemCreated and ItemEvent rewrite its string cells in place.
    ''' </summary>
    Private dtData As DataTable
    ''' <summary>
    ''' Page_Load resets this and intRowID from the query string on every request, so handlers later
    ''' in the same request compare against or reuse the URL values.
    ''' </summary>
    Private strTable As String = String.Empty
    Private intRowID As Integer = -1
    ''' <summary>
    ''' Decides whether the table and row selector panel is shown; Page_Load sets it from the query
    ''' string before pnlGroup.Visible is assigned.
    ''' </summary>
    Private _ShowAuditDropdowns As Boolean = True
    ''' <summary>
    ''' The "field" query value; grvItems_PreRender turns it into a column filter on the first
    ''' request only.
    ''' </summary>
    Private _AutoFieldFilter As String = ""


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Response.Redirect with one argument ends the response, so nothing below runs for
        ' non-employees.
        If Not IsEmployee() Then
            Response.Redirect(ProperHomePage)
            Exit Sub
        End If

        'get passed in table and id
        strTable = Request.QueryString.Get("table")
        intRowID = CIntFromObj(Request.QueryString.Get("rowid"))

        _AutoFieldFilter = GetString(Request.QueryString("field"), "")

        ' When no table is passed, the selector is forced on and tblAccount is the default.
        ' Otherwise the showdropdown value alone decides.
        If strTable Is Nothing Then
            'load dropdown
            _ShowAuditDropdowns = True
            strTable = "tblAccount"
        Else
            _ShowAuditDropdowns = CBoolFromObj(Request.QueryString("showdropdown"))
        End If


        ' The dropdown is bound only on the first request; on postbacks its items and selection
        ' come back from view state.
        If Not IsPostBack Then
            'initialize text box to current ID (if defined)
            If intRowID <> 0 Then txtRowID.Text = intRowID.ToString()

            If _ShowAuditDropdowns Then
                'setup dropdowns
                Dim cmd = DataBase.GetCommand("SELECT distinct sourcetablename FROM tblaudit WITH(NOLOCK) Order By sourcetablename")
                ddlGroups.DataSource = DataBase.ExecuteDataSet(cmd).Tables(0)
                ddlGroups.DataTextField = "sourcetablename"
                ddlGroups.DataValueField = "sourcetablename"
                ddlGroups.DataBind()
                'Remove Blank if we can
                For i = 0 To ddlGroups.Items.Count - 1
                    If i < ddlGroups.Items.Count Then
                        Dim li As ListItem = ddlGroups.Items(i)
                        If (li.Text = "") Then
                            ddlGroups.Items.Remove(li)
                        End If
                    End If
                Next
                ddlGroups.SelectedValue = strTable
            End If
        Else
            'nothing else todo.
        End If


        ' Runs on every request, so the panel follows the current query string, not view state.
        pnlGroup.Visible = _ShowAuditDropdowns
        ' The return link appears only when the URL carries PrevPage; the click handler falls back
        ' to the Referer header.
        lbnReturnPrevPage.Visible = Not (Request.QueryString.Get("PrevPage") Is Nothing)
    End Sub

    ''' <summary>
    ''' Picks the same source as grvItems_NeedDataSource: the document history query for
    ''' tblDocument, the audit parser for any other table.
    ''' </summary>
    Public Function GetAuditData(ByVal tTable As String, ByVal iRowID As Integer) As DataTable
        Dim dt As DataTable = Nothing
        If tTable.ToLower = "tbldocument" Then
            dt = GetDocumentHistory(tTable, iRowID)
        Else
            dt = GetAuditDataOriginal(tTable, iRowID)
        End If
        Return dt
    End Function

    ''' <summary>
    ''' Reshapes document rows into the audit grid's columns, so the same grid template shows them.
    ''' The description fills both the before and after columns, and the creator's name fills both
    ''' Action and ChangedBy.
    ''' </summary>
    Public Function GetDocumentHistory(ByVal tTable As String, ByVal accountid As Integer) As DataTable
        ' The row id is used as an account id. Every branch of the query keys on the account.
        Dim sql As String = GetDocumentHistorySQL(accountid.ToString)

        Dim dt As DataTable = DataBase.GetDataSet(sql, False).Tables(0)

        Dim dtAudit As New DataTable
        SetupColumns(dtAudit)

        Dim dr As DataRow, dr2 As DataRow
        For Each dr In dt.Rows
            dr2 = dtAudit.NewRow()
            dr2("Field") = dr("sourcetable")
            dr2("BeforeValue") = dr("DocumentDescription")
            dr2("Action") = dr("UserName")
            dr2("ChangedTo") = dr("DocumentDescription")
            dr2("ChangedBy") = dr("UserName")
            dr2("ChangedDate") = dr("CreateDate")
            ' Zero makes ItemCreated show "N/A" in the logon label for document rows.
            dr2("LoginHistoryID") = 0
            dr2("NewXml") = String.Empty

            dtAudit.Rows.Add(dr2)
        Next

        Return dtAudit

    End Function

    ''' <summary>
    ''' For most tables, each audit record's NewXML is a run of sibling elements such as
    ''' &lt;Name&gt;x&lt;/Name&gt;. It is read field by field, and each field's before value is
    ''' looked up in OldXML. The output has one row per changed field, plus a "New Change" marker
    ''' row after each audit record. For tblManagedAccount, records are found by the account id
    ''' inside the XML and flattened without markers.
    ''' </summary>
    Public Function GetAuditDataOriginal(ByVal tTable As String, ByVal iRowID As Integer) As DataTable
        ' Newest first, with AuditID breaking ties between records that share a CreateDate, so the
        ' marker logic below sees each record's fields together.
        Dim sSQL As String = "SELECT * FROM view_Audit WITH(NOLOCK) WHERE SourceTableName = '" & StringUtils.EscapeSQL(tTable) & "' AND SourceTableID = " & iRowID & " ORDER BY CreateDate DESC, AuditID DESC"

        If tTable.ToLower = "tblmanagedaccount" Then
            'extract the matching accountid from the oldxml/newxml so we pick up this record now and previously historically. 
            'note: strangely blob is not like'able. 
            sSQL = String.Format("select * from tblAudit where SourceTableName='tblManagedAccount' and cast([NewXml] as nvarchar(max)) like '%<Accountid>{0}</Accountid>%' ORDER BY CreateDate DESC, AuditID DESC", iRowID)

        End If

        Dim dt As DataTable = DataBase.GetDataSet(sSQL, False).Tables(0)

        Dim dtAudit As New DataTable
        SetupColumns(dtAudit)

        ' Managed accounts get an empty branch here; they are flattened by the separate block
        ' after this If.
        If tTable.ToLower = "tblmanagedaccount" Then 'we don't parse these, we just push as the information is shown in full.
        Else
            ' Loop thru table to build "FLAT RELATIONAL TABLE STRUCTURE"
            Dim bPreviousChange As Boolean = False
            ' Holds the CreateDate text of the last field row written. A change in this text marks
            ' the start of a different audit record.
            Dim sPreviousDate As String = ""
            For Each row As DataRow In dt.Rows

                Dim NewXML As String = GetString(row("NewXML"), "")
                Dim OldXML As String = GetString(row("OldXML"), "")
                ' Records with no new snapshot produce no rows and leave sPreviousDate unchanged.
                If String.IsNullOrEmpty(NewXML) Then
                    Continue For
                End If
                ' NewXML can hold several top-level elements, which is not a well-formed document
                ' on its own, so both snapshots are wrapped in one root. An empty OldXML becomes
                ' "<audit></audit>", so every before value comes out blank.
                NewXML = "<audit>" + NewXML + "</audit>"
                OldXML = "<audit>" + OldXML + "</audit>"
                Dim doc As New XmlDocument()
                ' LoadXml throws on malformed XML. Nothing here catches it, so the exception
                ' leaves NeedDataSource.
                doc.LoadXml(OldXML)

                Using oSR As New System.IO.StringReader(NewXML)
                    Using oXR As New XmlTextReader(oSR)
                        ' check if new change: if so, do an empty row with note.


                        oXR.Read()

                        ' Each pass reads the start element for the field name, then the text
                        ' node for the new value, then the end element; an emptied field
                        ' (<B></B> or <B/>) has no text node. For example,
                        ' "<audit><A>1</A><B></B></audit>" gives two rows, A=1 and B empty.
                        While Not oXR.EOF
                            Dim dr As DataRow = dtAudit.NewRow
                            ' dr2 is the same row object as dr, not a copy; values set through dr2
                            ' are what dr adds.
                            Dim dr2 As DataRow = dr
                            oXR.Read()
                            ' Skips the root element and nameless nodes such as whitespace. The
                            ' root's end element also has the name "audit", and the extra Read
                            ' after it reaches EOF, which ends the loop.
                            If (oXR.Name = "") Or (oXR.Name.ToLower.Trim = "audit") Then
                                oXR.Read()
                                If oXR.EOF Then Exit While ' When you read past the end you get eof. could check this condition out directly in the while loop, however that would require an extra read each loop.
                            End If
                            dr2("Field") = oXR.Name
                            Dim s As String = ""
                            ' Matches the field name anywhere in the old snapshot and takes the
                            ' first match. XML names are case-sensitive, so a field whose casing
                            ' differs between snapshots shows a blank before value.
                            Dim x As XmlNodeList = doc.GetElementsByTagName(oXR.Name)
                            If (x.Count > 0) Then
                                s = x(0).InnerText
                            End If
                            dr2("BeforeValue") = s
                            dr2("Action") = row("Action").ToString()
                            ' IsEmptyElement covers <B/>. For <B></B>, the next node is the end
                            ' element, so the flag is set after the Read instead.
                            Dim bEmptyField As Boolean = oXR.IsEmptyElement
                            If Not bEmptyField Then
                                oXR.Read()
                                bEmptyField = (oXR.NodeType = XmlNodeType.EndElement)
                            End If
                            ' On a text node this is the new value. On an empty element or an end
                            ' element Value is an empty string, so emptied fields show blank.
                            dr2("ChangedTo") = oXR.Value
                            dr2("ChangedBy") = Conversion.StringFromObject(row("UserCode"))
                            dr2("LoginHistoryID") = CIntFromObj(row("LoginHistoryID"))
                            Dim bNewChange As Boolean = False
                            ' True only for the first field of a record whose date differs from
                            ' the previous record. Later fields of the same record match the date
                            ' set at the end of the previous pass.
                            If Not (sPreviousDate = "") AndAlso Not (sPreviousDate = row("CreateDate").ToString) Then
                                bNewChange = True
                            End If
                            dr2("ChangedDate") = row("CreateDate").ToString
                            dr2("NewXml") = NewXML
                            ' Steps past the field's end element so the next loop Read lands on
                            ' the next field. A self-closing element has no end element to skip.
                            If Not bEmptyField Then oXR.Read()

                            dtAudit.Rows.Add(dr)
                            If bNewChange Then
                                ' put in new change row
                                Dim dr3 As DataRow = dtAudit.NewRow
                                dr3("BeforeValue") = "New Change"
                                dr3("Action") = ""
                                dr3("ChangedTo") = "NEW ENTRY"
                                dr3("ChangedDate") = sPreviousDate
                                dtAudit.Rows.Add(dr3)
                            End If

                            sPreviousDate = row("CreateDate").ToString
                        End While ' until eof
                        oXR.Close()
                    End Using
                End Using
            Next
            ' Adds the closing marker for the last record processed. When no field row was
            ' written, sPreviousDate is still empty and nothing is added.
            If Not (sPreviousDate = "") Then
                Dim dr3 As DataRow = dtAudit.NewRow
                dr3("BeforeValue") = "New Change"
                dr3("Action") = ""
                dr3("ChangedTo") = "NEW ENTRY"
                dr3("ChangedDate") = sPreviousDate
                dtAudit.Rows.Add(dr3)
            End If
        End If

        ' Uses the same element walk as above but adds no markers and leaves ChangedBy and
        ' LoginHistoryID unset. ChangedDate gets the raw CreateDate value instead of its text.
        If tTable.ToLower = "tblmanagedaccount" Then
            For Each row As DataRow In dt.Rows

                Dim NewXML As String = GetString(row("NewXML"), "")
                Dim OldXML As String = GetString(row("OldXML"), "")
                If String.IsNullOrEmpty(NewXML) Then
                    Continue For
                End If
                NewXML = "<audit>" + NewXML + "</audit>"
                OldXML = "<audit>" + OldXML + "</audit>"
                Dim doc As New XmlDocument()
                doc.LoadXml(OldXML)

                Using oSR As New System.IO.StringReader(NewXML)
                    Using oXR As New XmlTextReader(oSR)
                        ' check if new change: if so, do an empty row with note.


                        oXR.Read()

                        While Not oXR.EOF
                            Dim dr As DataRow = dtAudit.NewRow
                            Dim dr2 As DataRow = dr
                            oXR.Read()
                            If (oXR.Name = "") Or (oXR.Name.ToLower.Trim = "audit") Then
                                oXR.Read()
                                If oXR.EOF Then Exit While ' When you read past the end you get eof. could check this condition out directly in the while loop, however that would require an extra read each loop.
                            End If
                            dr2("Field") = oXR.Name
                            Dim s As String = ""
                            Dim x As XmlNodeList = doc.GetElementsByTagName(oXR.Name)
                            If (x.Count > 0) Then
                                s = x(0).InnerText
                            End If
                            dr2("BeforeValue") = s
                            dr2("Action") = row("Action").ToString()
                            Dim bEmptyField As Boolean = oXR.IsEmptyElement
                            If Not bEmptyField Then
                                oXR.Read()
                                bEmptyField = (oXR.NodeType = XmlNodeType.EndElement)
                            End If
                            dr2("ChangedTo") = oXR.Value
                            dr2("ChangedDate") = row("CreateDate")
                            dr2("NewXml") = NewXML
                            If Not bEmptyField Then oXR.Read()

                            dtAudit.Rows.Add(dr)

                        End While ' until eof
                        oXR.Close()
                    End Using
                End Using
            Next
        End If
        Return dtAudit

    End Function

    ''' <summary>
    ''' The common schema for both sources and for the marker rows. Because ChangedDate is typed
    ''' DateTime, the CreateDate text assigned above is converted back to a date when stored.
    ''' </summary>
    Private Shared Sub SetupColumns(ByVal dt As DataTable)
        With dt.Columns
            .Add("Field", GetType(String))
            .Add("BeforeValue", GetType(String))
            .Add("Action", GetType(String))
            .Add("ChangedTo", GetType(String))
            .Add("ChangedBy", GetType(String))
            .Add("ChangedDate", GetType(DateTime))
            .Add("LoginHistoryID", GetType(Integer))
            .Add("NewXml", GetType(String))
        End With

    End Sub


    ''' <summary>
    ''' Handles both the dropdown and the row id box. Instead of rebinding, it redirects so
    ''' Page_Load rebuilds all state from the URL. Table tblReturn with id 7 gives
    ''' "~/Admin/ViewAuditLog.aspx?table=tblReturn&amp;rowid=7&amp;showdropdown=1". An unchanged
    ''' table and id cause no redirect.
    ''' </summary>
    Protected Sub TableOrIDChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlGroups.SelectedIndexChanged, txtRowID.TextChanged

        If pnlGroup.Visible Then
            If ddlGroups.SelectedItem.Text <> strTable OrElse intRowID <> CIntFromObj(txtRowID.Text) Then
                strTable = ddlGroups.SelectedItem.Text
                intRowID = CIntFromObj(txtRowID.Text)

                ' showdropdown=1 keeps the selector panel visible on the new page.
                Response.Redirect("~/Admin/ViewAuditLog.aspx?table=" + HttpUtility.UrlEncode(strTable) + "&rowid=" + intRowID.ToString + "&showdropdown=1")
            Else
                ' nothing to do we are changing to current table and row, so nothing to do.
            End If
        End If

    End Sub

    Protected Sub lbnReturnPrevPage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbnReturnPrevPage.Click
        Try
            Dim sPrevPage As String = Request.QueryString.Get("PrevPage")
            ' PrevPage is URL-decoded and must pass IsLocalUrl before the page redirects to it.
            sPrevPage = HttpUtility.UrlDecode(sPrevPage)
            If sPrevPage.Length > 0 Then
                If IsLocalUrl(sPrevPage) Then
                    Response.Redirect(sPrevPage)
                Else
                    lbnReturnPrevPage.Text = "Previous page unavailable."
                End If
            Else
                ' see if a previous page is pushed into the referrer
                sPrevPage = Request.Headers.Get("Referer")
                If sPrevPage.Length > 0 AndAlso IsLocalUrl(sPrevPage) Then
                    Response.Redirect(sPrevPage)
                Else
                    lbnReturnPrevPage.Text = "Previous page unavailable."
                End If
            End If
        Catch
            lbnReturnPrevPage.Text = "Previous page unavailable."
            Exit Sub
        End Try
    End Sub

    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) OrElse url.Trim().Length <> url.Length Then Return False
        For Each c As Char In url
            If Char.IsControl(c) Then Return False
        Next
        If url.StartsWith("~/") Then Return True
        Dim target As Uri = Nothing
        If Not Uri.TryCreate(url, UriKind.RelativeOrAbsolute, target) Then Return False
        If target.IsAbsoluteUri Then
            Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        Return Not (url.StartsWith("//") OrElse url.StartsWith("\") OrElse url.StartsWith("/\"))
    End Function
    ''' <summary>
    ''' Runs for every grid item. The encoding step and the edit icon apply only to data items that
    ''' have a bound row; the text box and logon steps run for any item that holds those controls.
    ''' </summary>
    Private Sub grvItems_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles grvItems.ItemCreated

        If TypeOf e.Item Is GridDataItem Then
            If e.Item.DataItem Is Nothing Then
                Return
            End If
            Dim row = CType(e.Item.DataItem, DataRowView).Row
            Dim ii As Integer = 0
            ' Indexes the data row by grid column position, so it relies on the grid's columns
            ' lining up with the SetupColumns order. The encoding changes dtData's cells in place.
            For ii = 0 To grvItems.Columns.Count - 1
                If TypeOf row(ii) Is String Then
                    row(ii) = HttpUtility.HtmlEncode(Convert.ToString(row(ii)))
                End If

            Next

            Dim btnEdit As ImageButton = DirectCast(e.Item.FindControl("EditButton"), ImageButton)

            If btnEdit IsNot Nothing Then
                Dim img As String = Page.ResolveUrl("~/Images/Icons/16/AuditUpdate.png")
                btnEdit.ToolTip = "Record Updated (See Detail)"
                ' Action is lowercased, so any value other than "delete" or "insert" keeps the
                ' update icon.
                Dim sAction As String = GetString(CType(e.Item.DataItem, DataRowView)("Action"), "").ToLower
                If sAction = "delete" Then
                    btnEdit.ToolTip = "Record Deleted (Click Icon To See Detail)"
                    img = Page.ResolveUrl("~/Images/Icons/16/AuditDelete.png")
                ElseIf sAction = "insert" Then
                    img = Page.ResolveUrl("~/Images/Icons/16/AuditInsert.png")
                    btnEdit.ToolTip = "Record Created (Click Icon To See Detail)"
                End If
                btnEdit.ImageUrl = img
            End If
        End If
        Dim txt As TextBox
        txt = DirectCast(e.Item.FindControl("txtOriginalValue"), TextBox)
        If txt IsNot Nothing AndAlso e.Item.DataItem IsNot Nothing Then
            ' The text box is bound only after ItemCreated, so the length is read from the data item.
            txt.Rows = Math.Max(1, Math.Min(10, GetString(CType(e.Item.DataItem, DataRowView)("BeforeValue"), "").Length \ 10))
            If txt.Rows <= 1 Then
                txt.TextMode = TextBoxMode.SingleLine
            End If
            txt.ToolTip = "The value the record had before the change."
        End If
        txt = DirectCast(e.Item.FindControl("txtNewValue"), TextBox)
        If txt IsNot Nothing AndAlso e.Item.DataItem IsNot Nothing Then
            txt.Rows = Math.Max(1, Math.Min(10, GetString(CType(e.Item.DataItem, DataRowView)("ChangedTo"), "").Length \ 10))
            If txt.Rows <= 1 Then
                txt.TextMode = TextBoxMode.SingleLine
            End If
            txt.ToolTip = "The value the record had after the change."
        End If

        Dim lblLogon As Label = DirectCast(e.Item.FindControl("lblLogon"), Label)
        If lblLogon IsNot Nothing AndAlso e.Item.DataItem IsNot Nothing Then
            ' Each data row with a positive id loads its login record separately and disposes of
            ' it afterwards.
            Dim LoginHistoryID = CIntFromObj(CType(e.Item.DataItem, DataRowView)("LoginHistoryID"))
            If LoginHistoryID > 0 Then
                Dim l As New Remoting.cLoginHistory(DataBase, Globals)
                l.Load(LoginHistoryID)
                ' An ID above zero after Load is taken to mean the login record was found.
                ' Otherwise the label shows the dangling id.
                If l.ID > 0 Then
                    lblLogon.Text = l.CreateDate.ToShortDateString & " " & l.CreateDate.ToShortTimeString & " from " & l.HostAddress & " Using " & l.LoginSource
                    lblLogon.ToolTip = "This shows When the user logged In, And from what ip address they logged In from.  The Using portion shows the version number Of Excise used To make this change And the computer name Of the webserver that Excise was running On."
                Else
                    lblLogon.Text = "N/A (" & LoginHistoryID & ")"
                    lblLogon.ToolTip = "This audit record Is pointing To a login History record that no longer exists."
                End If
                l.Dispose()
            Else
                lblLogon.Text = "N/A"
                lblLogon.ToolTip = "No Login Information Recorded For this change."
            End If


        End If

    End Sub


    ''' <summary>
    ''' On pager setup, reports the total row count across all pages. For edit forms, it reverses
    ''' the HTML-encoding that ItemCreated applied, so the form shows the original text.
    ''' </summary>
    Private Sub grvItems_ItemEvent(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles grvItems.ItemEvent
        If TypeOf e.EventInfo Is GridInitializePagerItem Then
            Dim cnt As Integer = CType(e.EventInfo, GridInitializePagerItem).PagingManager.DataSourceCount
            If cnt > 0 Then
                lblRows.Text = "Changes count: " + cnt.ToString
            Else
                lblRows.Text = "No valid rows"
            End If
        ElseIf TypeOf e.Item Is GridEditFormItem And Not e.Item.DataItem Is Nothing Then
            'encode/decode the string to prevent form errors.
            Dim row = CType(e.Item.DataItem, DataRowView).Row
            Dim ii As Integer = 0
            For ii = 0 To grvItems.Columns.Count - 1
                If TypeOf row(ii) Is String Then
                    row(ii) = HttpUtility.HtmlDecode(Convert.ToString(row(ii)))
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Called whenever the grid needs data, including paging, sorting, filtering and Rebind. It
    ''' rebuilds from strTable and intRowID, which come from the query string on each request.
    ''' </summary>
    Private Sub grvItems_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles grvItems.NeedDataSource
        If strTable.ToLower = "tbldocument" Then
            dtData = GetDocumentHistory(strTable, intRowID)
        Else
            dtData = GetAuditDataOriginal(strTable, intRowID)
        End If
        If intRowID > 0 Then
            ' Creation details are looked up only for a positive row id.
            lblCreateDate.Text = Globals.GetCreateInfo(strTable, intRowID)
        End If
        ' With no rows, no data source is assigned and only the message is shown.
        If dtData.Rows.Count < 1 Then
            lblRows.Text = "No Records available for the table and row selected!"
        Else
            Dim dv As New DataView(dtData)
            grvItems.DataSource = dv
        End If
    End Sub

    Private Sub grvItems_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles grvItems.PreRender
        ' Applied on the first request only, so a filter the user changes on a postback is not
        ' overwritten. For field=Status the expression becomes "Field = 'Status'".
        If Not IsPostBack AndAlso _AutoFieldFilter.Trim() <> "" Then
            Dim col As GridColumn

            grvItems.MasterTableView.FilterExpression = "Field = '" + StringUtils.EscapeSQL(_AutoFieldFilter.Trim()) + "'"

            col = grvItems.MasterTableView.GetColumnSafe("Field")
            If col IsNot Nothing Then
                col.CurrentFilterFunction = GridKnownFunction.EqualTo
                col.CurrentFilterValue = _AutoFieldFilter.Trim()
                ' Rebind runs NeedDataSource again so the filter applies before the grid renders.
                grvItems.Rebind()
            End If
        End If
    End Sub

    Private Sub lbExportToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbExportToExcel.Click

        ' Exports every page, data only, without the filter row. The file name has the form
        ' "Audit_<table>_<id>", such as "Audit_tblAccount_42".
        grvItems.ExportSettings.IgnorePaging = True
        grvItems.ExportSettings.ExportOnlyData = True
        grvItems.MasterTableView.AllowFilteringByColumn = False

        grvItems.ExportSettings.FileName = "Audit_" & strTable & "_" & intRowID
        grvItems.MasterTableView.ExportToExcel()
    End Sub

    Private Sub ViewAuditLog_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Only the presence of showdropdown is checked, not its value. Without it, the navigation
        ' control is hidden and stops saving view state, so restored view state does not turn it
        ' back on.
        If Request.QueryString("showdropdown") IsNot Nothing Then
            _ShowAuditDropdowns = True
            If AdminEditorNav1 IsNot Nothing Then
                ' the records management in FENRIZA is wrapped in a view state control which requires that View this admin page to turn off view state of 
                ' the nav portion of this page to prevent their defaults from being reenabled. 
                AdminEditorNav1.Visible = True
            End If
        Else
            If AdminEditorNav1 IsNot Nothing Then
                AdminEditorNav1.Visible = False
                AdminEditorNav1.EnableViewState = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Unions documents attached to the account itself, to its returns, to its user, and to
    ''' payments allocated to it. Each branch joins the document's creator and accepts both the
    ''' prefixed and the bare source table names. The combined rows are sorted newest first.
    ''' </summary>
    Private Function GetDocumentHistorySQL(accountId As String) As String
        Dim sql As String = "
                    Select *
                    from
                    (
                    --accounts
                    select d.sourcetable, d.DocumentDescription, u2.UserName, d.CreateDate from tblAccount a
                    inner join tblDocument d
                    on a.AccountID = d.SourceID and d.SourceTable in  ('tblAccount', 'Account')
                    inner join tbluser u2
                    on d.CreateByUserID = u2.userid
                    where a.AccountID = __AccountId__

                    union all

                    --returns 
                    select d.sourcetable, d.DocumentDescription, u2.UserName, d.CreateDate  from tblAccount a
                    inner join tblReturn r
                    on a.AccountID = r.AccountID
                    inner join tblDocument d
                    on r.returnid = d.SourceID and d.SourceTable in  ('tblReturn', 'Return')
                    inner join tbluser u2
                    on d.CreateByUserID = u2.userid
                    where a.AccountID = __AccountId__

                    union all

                    --users
                    select d.sourcetable, d.DocumentDescription, u2.UserName, d.CreateDate from tbluser u
                    inner join tblAccount a
                    on a.UserID = u.UserID
                    inner join tblDocument d
                    on u.userid = d.SourceID and d.SourceTable in  ('tbluser', 'user')
                    inner join tbluser u2
                    on d.CreateByUserID = u2.userid
                    where a.AccountID = __AccountId__

                    union all

                    --receipt attachments  
                    select d.sourcetable, d.DocumentDescription, u2.UserName, d.CreateDate from tblAccount a
                    inner join [tblPaymentAllocation] pa
                    on a.AccountID = pa.AllocationAccountID
                    inner join tblDocument d
                    on pa.PaymentID = d.SourceID and d.SourceTable in  ('tblPayment', 'Payment')
                    inner join tbluser u2
                    on d.CreateByUserID = u2.userid
                    where a.AccountID = __AccountId__
                    ) myunion
                    order by myunion.CreateDate desc 

                            "
        ' Every occurrence of the placeholder is replaced with the id text. The shown caller
        ' passes Integer.ToString, so only digits and a sign can appear. Trim removes the leading
        ' line break and indentation.
        Return sql.Replace("__AccountId__", accountId).Trim

    End Function

End Class
