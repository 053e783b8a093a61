Option Compare Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports ABCpdf

Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZA.WelteZa
Imports Aspose.Words
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.ConversionLib
Imports System.Data.SqlClient
Imports FENRIZA.Shared
Imports System.Drawing.Color
Imports System.Web
Imports ExciseWeb
Imports System.Web.UI.WebControls.Expressions

Imports System.Linq
Imports FENRIZA.Excise.ExciseWeb.OCR
Imports FENRIZALib.Conversion

Partial Public Class EditAccount
    Inherits ExcisePage


#Region "Member Variables"


    ''' <summary>
    ''' Applies each field default to controls found by name: text box "txt"+FieldName, marker label
    ''' "lbl"+FieldName+"validator", row "tr"+FieldName, and validators
    ''' "txt"/"rdp"+FieldName+"validator". A name with no matching control is skipped.
    ''' </summary>
    Private Sub setFieldDefaults()
        Dim yTextbox As System.Web.UI.Control = Nothing
        For Each field As cFieldDefault In FieldDefaults
            ' The search goes recursively through the page's control tree, so for a field named
            ' Zip the text box must have the ID txtZip wherever it sits.
            yTextbox = WebUtils.RecursiveFindControl("txt" + field.FieldName.ToString(), Me.Controls)
            If Not yTextbox Is Nothing Then
                Dim oTextBox As TextBox = TryCast(yTextbox, TextBox)

                ' Read-only fields are styled and guarded by script that drops focus and blocks
                ' selection and drag-and-drop. The box is still set Enabled, so a browser still
                ' posts its value back.
                If field.FieldReadOnly = True Then
                    oTextBox.CssClass = "myTextDisabled"
                    oTextBox.Attributes.Add("onfocus", "this.blur();")
                    oTextBox.Attributes.Add("onselectstart", "return false;")
                    oTextBox.Attributes.Add("draggable", "false")
                    oTextBox.Attributes.Add("ondragstart", "return false;")
                    oTextBox.Attributes.Add("ondragenter", "event.dataTransfer.dropEffect='none'; event.stopPropagation(); event.preventDefault();")
                    oTextBox.Attributes.Add("ondragover", "event.dataTransfer.dropEffect='none';event.stopPropagation(); event.preventDefault();")
                    oTextBox.Attributes.Add("ondrop", "event.dataTransfer.dropEffect='none';event.stopPropagation(); event.preventDefault();")
                End If
                oTextBox.Enabled = True
                ' Visibility is set from the field default on every call, so a box hidden by an
                ' earlier call can show again.
                oTextBox.Visible = field.FieldVisible

                oTextBox = Nothing

            End If
            yTextbox = WebUtils.RecursiveFindControl("lbl" + field.FieldName.ToString() + "validator", Me.Controls)
            If Not yTextbox Is Nothing Then
                Dim oLabel As Label = TryCast(yTextbox, Label)
                ' The required marker label shows only when the field is required.
                oLabel.Visible = field.IsRequired
                oLabel = Nothing
            End If

            ' For employees the loop stops here unless RequiredFieldsApplyToAdmin is set. Their
            ' rows and validators are left as they are, while the text box and label settings
            ' above still apply.
            If IsEmployee() AndAlso Not Globals.Settings.RequiredFieldsApplyToAdmin Then
                Continue For
            End If




            yTextbox = WebUtils.RecursiveFindControl("tr" + field.FieldName.ToString(), Me.Controls)
            If Not yTextbox Is Nothing Then
                Dim oTr As HtmlControls.HtmlControl = TryCast(yTextbox, HtmlControls.HtmlControl)
                oTr.Visible = field.FieldVisible AndAlso (Not IsEmployee() OrElse Not field.AdminOnly)

                oTr = Nothing
            End If

            yTextbox = WebUtils.RecursiveFindControl("txt" + field.FieldName.ToString() + "validator", Me.Controls)
            If Not yTextbox Is Nothing Then
                Dim ov As WebControls.RequiredFieldValidator = TryCast(yTextbox, WebControls.RequiredFieldValidator)
                ' The required-field validator is enabled only for required fields, so optional
                ' fields may post empty.
                ov.Enabled = field.IsRequired
                ov = Nothing
            End If

            yTextbox = WebUtils.RecursiveFindControl("rdp" + field.FieldName.ToString() + "validator", Me.Controls)
            If Not yTextbox Is Nothing Then
                ' The "rdp" validator is taken as any BaseValidator, which covers custom
                ' validators such as the FirstRentalDateActivity one handled below.
                Dim ov As WebControls.BaseValidator = TryCast(yTextbox, WebControls.BaseValidator)
                ov.Enabled = field.IsRequired
                ov = Nothing
            End If

        Next

    End Sub

    Protected Sub rdpFirstRentalDateActivityvalidator_ServerValidate(source As Object, args As ServerValidateEventArgs) Handles rdpFirstRentalDateActivityvalidator.ServerValidate
        args.IsValid = ValidateRentalDate()
    End Sub
    Protected Function ValidateRentalDate() As Boolean
        Dim isValid As Boolean = True

        ' With no FirstRentalDateActivity default for tblAccount, or one that is not required, the
        ' date always passes.
        Dim field As cFieldDefault = FieldDefaults.GetByFieldNameFieldTableName("FirstRentalDateActivity", "tblAccount")
        If field IsNot Nothing AndAlso field.IsRequired Then
            ' An empty date fails for non-employees. It fails for employees only when
            ' RequiredFieldsApplyToAdmin is set, the same exemption setFieldDefaults uses.
            If (Not rdpFirstRentalDateActivity.SelectedDate.HasValue AndAlso (Not Me.DataLayer.IsEmployee OrElse Globals.Settings.RequiredFieldsApplyToAdmin = True)) Then
                isValid = False
            End If
        End If
        Return isValid
    End Function

    ''' <summary>
    ''' Builds one table of flags in name order, led by a "Select" row with an empty code, and binds
    ''' it to both the add and the delete lists, so they offer the same choices.
    ''' </summary>
    Private Sub PopulateDropDownAccountFlags()
        ' This routine populates the drop down.
        Dim mValue As String
        Dim acctFlags As New cCustomFlags(DataLayer.DataBase, DataLayer.Globals)
        acctFlags.Load("SELECT * FROM [tblCustomFlag] WITH(NOLOCK) ORDER BY [Name]")

        Dim dtFlags As DataTable = New DataTable()
        dtFlags.Columns.Add("Name", GetType(String))
        dtFlags.Columns.Add("Code", GetType(String))
        dtFlags.Columns.Add("DisplayOrder", GetType(Integer))

        Dim dr As DataRow = dtFlags.NewRow()
        dr(0) = "Select"
        dr(1) = ""
        dtFlags.Rows.Add(dr)

        Dim intDisplayOrder As Integer = 0
        For Each acctFlag As cCustomFlag In acctFlags
            ' DisplayOrder counts from 1 in the order the flags were loaded. The placeholder row
            ' has none.
            intDisplayOrder += 1
            dr = dtFlags.NewRow()
            dr(1) = acctFlag.Code
            dr(0) = acctFlag.Name
            dr(2) = intDisplayOrder
            dtFlags.Rows.Add(dr)
        Next
        mValue = ""
        For Each dr In dtFlags.Rows
            mValue = dr.Item("Name").ToString
        Next
        lstAccountFlagsAdd.DataSource = dtFlags
        lstAccountFlagsAdd.DataTextField = "Name"
        lstAccountFlagsAdd.DataValueField = "Code"
        lstAccountFlagsAdd.DataBind()
        lstAccountFlagsDelete.DataSource = dtFlags
        lstAccountFlagsDelete.DataTextField = "Name"
        lstAccountFlagsDelete.DataValueField = "Code"
        lstAccountFlagsDelete.DataBind()

    End Sub
    ''' <summary>
    ''' Follows the same pattern for active exemptions: a "Select" row with value "0" comes first,
    ''' then each active exemption in description order.
    ''' </summary>
    Private Sub PopulateDropDownBtExemption()

        Dim lst As New cBtExemptions(DataLayer.DataBase, DataLayer.Globals)
        lst.Load("SELECT * FROM [tblBtExemption] WITH(NOLOCK) where active=1 ORDER BY [Descrption]")

        Dim dtFlags As DataTable = New DataTable()
        dtFlags.Columns.Add("BtExemptionId", GetType(String))
        dtFlags.Columns.Add("Descrption", GetType(String))
        dtFlags.Columns.Add("DisplayOrder", GetType(Integer))

        Dim dr As DataRow = dtFlags.NewRow()
        dr(0) = "0"
        dr(1) = "Select"
        dtFlags.Rows.Add(dr)

        Dim intDisplayOrder As Integer = 0
        For Each p As cBtExemption In lst
            intDisplayOrder += 1
            dr = dtFlags.NewRow()
            dr(0) = p.BtExemptionId.ToString()
            dr(1) = p.Descrption
            dr(2) = intDisplayOrder
            dtFlags.Rows.Add(dr)
        Next

        ddlBtExemption.DataSource = dtFlags
        ddlBtExemption.DataValueField = "BtExemptionId"
        ddlBtExemption.DataTextField = "Descrption"
        ddlBtExemption.DataBind()
    End Sub

    ''' <summary>
    ''' Load-on-demand for the user-code combo. It queries every user whose code starts with the
    ''' typed text, then adds only one page of up to 20 rows, starting at NumberOfItems.
    ''' </summary>
    Private Sub rcboUserCode_ItemsRequested(o As Object, e As RadComboBoxItemsRequestedEventArgs) Handles rcboUserCode.ItemsRequested
        Dim ddl As RadComboBox = CType(o, RadComboBox)
        ddl.Items.Clear()

        Dim sql As String = "SELECT UserID, UserCode, UserName FROM tblUser WITH(NOLOCK) WHERE UserCode LIKE @UserCode ORDER BY UserCode ASC"
        Dim cmd As Data.Common.DbCommand = DataLayer.DB.GetCommand(sql)

        ' The "%" appended to the typed text makes this a prefix match, and the text goes in as a
        ' parameter.
        cmd.Parameters.Add(DataLayer.DB.Param("UserCode", e.Text + "%"))

        Dim dt As DataTable = DataLayer.DB.GetDataSet(cmd, False).Tables(0)
        cmd.Dispose()

        ' Limit how many items will be returned to the user
        Dim itemsPerRequest As Integer = 20
        ' Example: with 45 matches and 20 items already shown, rows 20 to 39 are added. The next
        ' request starts at 40, the end is clamped to 45, and 5 rows are added.
        Dim itemOffset As Integer = e.NumberOfItems
        Dim endOffset As Integer = itemOffset + itemsPerRequest

        If endOffset > dt.Rows.Count Then endOffset = dt.Rows.Count

        Dim x As Integer = 0
        Dim r As DataRow
        For Each r In dt.Rows
            If x >= itemOffset AndAlso x < endOffset Then
                Dim item As New RadComboBoxItem(r("UserCode").ToString.ToLower())
                item.Value = r("UserID").ToString
                ' The lower-case text given to the constructor is replaced here by the code as
                ' stored, so the item shows the original case.
                item.Text = r("UserCode").ToString
                ddl.Items.Add(item)
            End If
            x = x + 1
        Next

        ' Update the text of the message displayed the user
        If dt.Rows.Count = 0 Then
            ' "No Matches" appears only when the query found nothing at all, not when a later page
            ' runs out.
            e.Message = "No Matches"
        Else
            e.Message = ""
        End If
        dt.Dispose()
    End Sub

    ''' <summary>
    ''' Fills txtAccountFlags with the account's flag names in name order, separated by "|" and a
    ''' newline. That text is kept in Session as the baseline SaveCustomFlags compares against.
    ''' </summary>
    Protected Sub LoadCustomFlagsOnAccountInToScreen(ByVal accountid As Integer)

        Dim sql As String =
            "SELECT -- 12600
                 acf.[AccountId],
                 cf.Name,
                cf.CustomFlagId
              FROM [tblAccountCustomFlag] acf
              inner join [tblCustomFlag] cf
              on acf.CustomFlagId = cf.CustomFlagId 
                where accountid = __accountid__ 
            order by cf.Name".Replace("__accountid__", accountid.ToString())
        Using conn As New SqlClient.SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection())
            Dim Cmd As New SqlClient.SqlCommand(sql, conn)
            conn.Open()
            Using dr As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                While dr.Read()
                    Dim accountflagid As String = dr("CustomFlagId").ToString()
                    ' "|" is stripped from names because SaveCustomFlags splits the box text on
                    ' it.
                    Dim nv = dr("Name").ToString().Replace("|", "")
                    ' The separator goes only between names: flags A and B give "A|", a newline,
                    ' then "B". The text is appended to whatever the box already holds.
                    If txtAccountFlags.Text <> String.Empty Then txtAccountFlags.Text &= "|" & System.Environment.NewLine
                    txtAccountFlags.Text += nv
                End While
            End Using
        End Using

        Session("txtAccountFlags.Text") = txtAccountFlags.Text

        ' For non-employees the number field is disabled. The flag controls are hidden by CSS
        ' display:none, so they are still rendered.
        If Not IsEmployee() Then
            txtAmandaNumber.Enabled = False
            lblAmandaNumber.Enabled = False
            txtAccountFlags.Style.Add("display", "none")
            lstAccountFlagsAdd.Style.Add("display", "none")
            lstAccountFlagsDelete.Style.Add("display", "none")
            lblAccountFlagsAdd.Style.Add("display", "none")
            lblAccountFlagsDelete.Style.Add("display", "none")
            lblAcountFlags.Style.Add("display", "none")

        End If
    End Sub
    ''' <summary>
    ''' Returns True when the account carries at least one flag with the given name. A Nothing name
    ''' is searched as an empty string.
    ''' </summary>
    Protected Function IsCustomFlagOnAccount(ByVal accountid As Integer, name As String) As Boolean

        Dim sql As String =
            "SELECT top(1) * 
              FROM [tblAccountCustomFlag] acf
              inner join [tblCustomFlag] cf
              on acf.CustomFlagId = cf.CustomFlagId 
                where accountid = __accountid__  and name=@name
           ".Replace("__accountid__", accountid.ToString)
        Dim ok As Boolean = False
        Using conn As New SqlClient.SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection())
            Dim Cmd As New SqlClient.SqlCommand(sql, conn)
            Cmd.Parameters.AddWithValue("@name", If(name, String.Empty))
            conn.Open()
            Using dr As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                While dr.Read()
                    ' Reading any row sets the result; top(1) limits the reader to at most one
                    ' row.
                    ok = True
                End While
            End Using
        End Using
        Return ok
    End Function
    ''' <summary>
    ''' Maps each flag name, with "|" stripped as in the box, to its ID and code. For a duplicated
    ''' name, only the first row read is kept. Status is always "?" here.
    ''' </summary>
    Protected Function FlagCodesAndNames() As Dictionary(Of String, CustomFlagProperties)

        Dim sql As String =
            "SELECT  [CustomFlagId],  [Code]    ,[Name]  FROM [tblCustomFlag] with(nolock) "
        Dim d As New Dictionary(Of String, CustomFlagProperties)
        Using conn As New SqlClient.SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection())
            Dim Cmd As New SqlClient.SqlCommand(sql, conn)
            conn.Open()
            Using dr As SqlClient.SqlDataReader = Cmd.ExecuteReader()
                While dr.Read()
                    Dim p As New CustomFlagProperties()
                    p.CustomFlagId = dr("CustomFlagId").ToString()
                    p.Code = dr("Code").ToString().Replace("|", "")
                    p.Name = dr("Name").ToString().Replace("|", "")
                    p.Status = "?"
                    If Not d.ContainsKey(p.Name) Then
                        d.Add(p.Name, p)
                    End If

                End While
            End Using
        End Using
        Return d
    End Function
    Public Sub SaveCustomFlags(tAccount As cAccount)
        ' Nothing is saved when there is no baseline in Session. Under Option Compare Text a
        ' change of letter case alone also compares equal, so that change is not saved either.
        If Session("txtAccountFlags.Text") Is Nothing Then Return
        Dim oldText As String = Session("txtAccountFlags.Text").ToString()
        If oldText = txtAccountFlags.Text Then Return
        Dim d As Dictionary(Of String, CustomFlagProperties) = FlagCodesAndNames()
        Dim resolvedflags As New List(Of Integer)
        Dim commaSeperatedValues As String = String.Empty
        Dim txt As String = String.Empty
        Dim lst As List(Of Integer)
        For Each txt In txtAccountFlags.Text.Split("|")
            Dim s As String
            ' Trim removes the newline that follows each "|" in the box, and empty pieces, such as
            ' one after a trailing "|", are skipped.
            s = txt.Trim
            If s = String.Empty Then Continue For
            ' The dictionary uses its default case-sensitive key comparison, not Option Compare
            ' Text. A name typed as "alpha" for a flag named "Alpha" is dropped, just like an
            ' unknown name.
            If d.ContainsKey(s) Then
                Dim p As CustomFlagProperties = d(s)
                resolvedflags.Add(p.CustomFlagId)
            End If

        Next
        ' prepare comma seperated values - resulting in like '(1,2,3)' where id are CustomFlagId
        Dim i As Integer
        commaSeperatedValues = String.Empty
        For Each i In resolvedflags
            If commaSeperatedValues <> String.Empty Then commaSeperatedValues += ","
            commaSeperatedValues += i.ToString
        Next
        ' When no name resolves, the list becomes "(-1)" so the NOT IN clause still has a value,
        ' and the delete removes every flag row of the account. IDs 3 and 7 give "(3,7)".
        If commaSeperatedValues = String.Empty Then commaSeperatedValues = "-1"
        commaSeperatedValues = "(" & commaSeperatedValues & ")"

        ' remove any account database flags not on the textbox list
        Const sqldelete As String = "Delete [tblAccountCustomFlag] where accountid={0} and [CustomFlagId] not in __allActiveFlags__"


        Dim sql As String = String.Format(sqldelete, tAccount.AccountID).Replace("__allActiveFlags__", commaSeperatedValues)
        ' Rows of flags no longer listed are deleted before new rows are added.
        DataLayer.DataBase.ExecuteNonQuery(sql)

        ' anything to add?
        lst = New List(Of Integer)
        For Each i In resolvedflags
            Const sqlselect As String = "Select top(1) * from [tblAccountCustomFlag] (nolock) where accountid={0} and [CustomFlagId]={1}"
            Dim f As New cAccountCustomFlag(DataLayer.DataBase, DataLayer.Globals)
            f.Load(String.Format(sqlselect, tAccount.AccountID, i))
            ' An AccountCustomFlagId of 0 after the load means the account has no row for that
            ' flag yet, so the flag is queued for insert.
            If f.AccountCustomFlagId = 0 Then
                lst.Add(i)
            End If

        Next
        For Each i In lst
            ' add it
            Dim f As New cAccountCustomFlag(DataLayer.DataBase, DataLayer.Globals)
            f.AccountId = tAccount.AccountID
            f.CustomFlagId = i
            f.Save()
        Next

    End Sub
    Protected Sub btnPropertiesExport_Click(sender As Object, e As EventArgs) Handles btnPropertiesExport.Click
        Dim i As Integer = CIntFromObj(Request.QueryString("id"))

        ' The export query comes from the RentalPropertyExcelExport setting, with [__AccountID__]
        ' replaced by the id from the query string.
        Dim mySQL As String = dl.Settings.RentalPropertyExcelExport.Replace("[__AccountID__]", i.ToString)

        ExportDataReaderToExcel(mySQL, "Rental_Properties.xls")

    End Sub


    ''' <summary>
    ''' Streams the reader's rows as an HTML table served with an Excel content type. The header
    ''' cells are the column names with every "[" and "]" removed, and each header and data cell is
    ''' HTML-encoded.
    ''' </summary>
    Protected Sub ExportDataReaderToExcel(ByVal sql As String, ByVal fileName As String)
        Dim connString As String = DataLayer.DB.GetConnectionStringFull()
        Dim value As String = ""
        Dim firstTime As Boolean = True
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim dr As SqlDataReader = Nothing
        Try
            conn = New SqlConnection(connString)
            conn.Open()
            cmd = New SqlCommand(sql, conn)
            dr = cmd.ExecuteReader(CommandBehavior.CloseConnection)
            Do While dr.Read()
                ' The response is cleared and the headers are set only when the first row arrives.
                ' An empty result writes nothing, and the page then renders as usual.
                If firstTime Then
                    firstTime = False
                    value = "<body><meta http-equiv='Content-Type' content='text/html;charset=utf-8'/>"
                    value = value + "<table border=1>"
                    value = value + "<tr>"
                    Dim i As Integer
                    For i = 0 To (dr.FieldCount - 1)
                        value = value + "<td>" & HttpUtility.HtmlEncode(Replace(Replace(dr.GetName(i), "[", "", 1, , vbTextCompare), "]", "", 1, , vbTextCompare)) & "</td>"
                    Next
                    value = value + "</tr>"
                    firstTime = False
                    Response.Clear()
                    Response.ContentType = "application/vnd.ms-excel"
                    Response.AddHeader("content-disposition", String.Format("attachment; filename={0}", fileName))
                    Response.Write(value)
                End If
                value = "<tr>"
                Dim i4 As Integer
                For i4 = 0 To (dr.FieldCount - 1)
                    value = value + "<td>" & HttpUtility.HtmlEncode(dr(i4).ToString()) & "</td>"
                Next
                value = value + "</tr>"
                Response.Write(value)
            Loop
            ' Only when at least one row was written is the table closed and Response.End called,
            ' which stops the rest of the page from joining the file. The Finally block still
            ' closes the reader and the connection.
            If Not firstTime Then
                Response.Write("</table></body>")

                Response.End()
            End If
        Catch ex As Exception
            Throw
        Finally
            If Not conn Is Nothing Then
                If conn.State = ConnectionState.Open Then
                    conn.Close()
                End If
            End If
            If dr IsNot Nothing Then dr.Close()
        End Try
    End Sub


    Protected Sub ddlStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlStatus.SelectedIndexChanged
        ' With no date set, the change is counted from now. Each status change then moves the
        ' current date forward by one year, one month and one day.
        If IsNothing(wdcStatusDateLevelChange.SelectedDate) Then wdcStatusDateLevelChange.SelectedDate = DateTime.Now

        wdcStatusDateLevelChange.SelectedDate = wdcStatusDateLevelChange.SelectedDate.Value.AddYears(1).AddMonths(1).AddDays(1)

    End Sub

    ''' <summary>
    ''' When the user may not edit properties, the button is hidden and nothing else happens.
    ''' Otherwise the account data is saved first, then the user goes to AccountLookup with
    ''' targetRentalPropertyId 0, so the copy becomes a new property.
    ''' </summary>
    Protected Sub btnCopyFromExistingRental_Click(sender As Object, e As EventArgs) Handles btnCopyFromExistingRental.Click
        If Not RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
            btnCopyFromExistingRental.Attributes.Add("display", "none")
            btnCopyFromExistingRental.Visible = False
            Return
        End If
        Dim errText As String = SaveAccountData(False, False)

        RedisplayError(errText)
        Dim accountid As Integer = 0, rentalpropertyid As Integer = 0
        ' The account ID comes from the rental property editor control, not from the query string.
        RentalPropertyEdit1.GetSetAccountAndRentalId(True, accountid, rentalpropertyid)
        Dim tAccount As cAccount = DataLayerHelper.GetAccount(accountid)
        ' An account with sub-accounts is refused. The message goes into Session, and the page
        ' reloads through its own URL.
        If tAccount.HasSubAccounts Then
            Session("lblErrorText") =
                "You cannot add a Rental Property to the managing account.  Select an account that is being managed or add a new account."
            Response.Redirect(Request.RawUrl)
        Else
            Response.Redirect("~/AccountLookup.aspx?targetAccountid=" & accountid & "&targetRentalPropertyId=" & 0)
        End If


    End Sub

    Private Function LoadRentalsForPropertyNavBar(ByVal tAccount As cAccount) As cRentalProperties
        Dim props As cRentalProperties

        props = Nothing
        ' The PropertyNavSliderShowsAllManagedProperties setting decides whether managed accounts'
        ' properties are included.
        If Not dl.Settings.PropertyNavSliderShowsAllManagedProperties Then
            props = LoadRentalsForPropertyNavBarDoNotShowManaged(tAccount)
        Else
            props = LoadRentalsForPropertyNavBarShowManaged(tAccount)
        End If

        Return props

    End Function

    Private Function LoadRentalsForPropertyNavBarDoNotShowManaged(ByVal tAccount As cAccount) As cRentalProperties
        Dim sql As String
        Dim props As cRentalProperties

        props = Nothing
        sql =
            String.Format("select * from tblRentalProperty (nolock) where accountid={0} order by rentalpropertyid ",
                          tAccount.AccountID)
        props = DataLayerHelper.GetRentalPropertiesBySql(sql)

        Return props
    End Function
    Private Function LoadRentalsForPropertyNavBarShowManaged(ByVal tAccount As cAccount) As cRentalProperties
        Dim sql As String
        Dim props As cRentalProperties

        props = Nothing
        ' Users who may not edit properties get only this account's own properties, even when the
        ' setting asks for managed ones.
        If Not RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
            sql =
                String.Format("select * from tblRentalProperty (nolock) where accountid={0} order by rentalpropertyid ",
                              tAccount.AccountID)
            props = DataLayerHelper.GetRentalPropertiesBySql(sql)
            Return props
        End If

        Dim accountid As Integer = 0, rentalpropertyid As Integer = 0
        RentalPropertyEdit1.GetSetAccountAndRentalId(True, accountid, rentalpropertyid)
        If accountid = 0 Then
            accountid = tAccount.AccountID
        End If
        ' Lists this account's properties plus those of accounts that tblManagedAccount shows it
        ' manages. The subquery joins through this account's own properties, so managed accounts
        ' appear only when the managing account has at least one property of its own.
        sql =
            _
            "
                        select rp.* from tblRentalProperty rp (nolock) where rp.accountid = __accountid__ or rp.AccountID in
                        (
                        select ma.AccountID
                        from tblRentalProperty rp (nolock)
                        inner join tblManagedAccount ma (nolock)
                        on rp.AccountID = ma.ManagedbyAccountID
                        where rp.AccountID = __accountid__
                        ) order by rp.rentalpropertyid
                        ".Replace("__accountid__", tAccount.AccountID.ToString)
        props = DataLayerHelper.GetRentalPropertiesBySql(sql)
        Return props
    End Function

    Protected Sub lblEditRequiredFields_Click(sender As Object, e As EventArgs) Handles lblEditRequiredFields.Click
        ' Opens the GridResults popup to edit tblFieldDefault rows for the EditAccount page.
        Response.Redirect("~/PopupForms/GridResults.aspx?obj=editreq" &
                          "&s1=EditAccount" &
                          "&s2=" &
                          "&s3=" &
                          "&tbl=0" &
                          "&edit=tblFieldDefault")
    End Sub

#End Region

End Class



Public Class keyValuePairClass
    Public Value As String
    Public Display As String
End Class

''' <summary>
''' Values built by FlagCodesAndNames and keyed by name. CustomFlagId is held as text and converted
''' to Integer when SaveCustomFlags collects it.
''' </summary>
Public Class CustomFlagProperties
    Public CustomFlagId As String
    Public Code As String
    Public Name As String
    Public Status As String

End Class
