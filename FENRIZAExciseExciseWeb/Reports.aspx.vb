' Lets employees pick a report from a dropdown limited to their role's membership groups, enter
' its parameters in SearchParameters1, and view it in an embedded frame with export links. On the
' first request RenderDropDowns fills the list and a queryid query-string value preselects a
' report. Changing the selection redirects back with the new queryid, so each choice starts a
' fresh first request. Running the search raises DoSearch, and ShowReport then builds ShowCR.aspx
' links from the query ID and the entered values. Option Compare Text makes string comparisons
' here case-insensitive.
Option Compare Text
Imports System.Collections.Generic
Imports System.Text
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

Public Class Reports
    Inherits ExcisePage

#Region "Form Events"
    Private _QueryID As Integer

    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If Not IsNothing(Session("UserTheme")) Then
            ' Runs only when the session key exists; an empty theme name falls back to "Pioneer".
            ' ASP.NET allows Theme to be set no later than PreInit.
            Me.Theme = IIf(StringUtils.GetString(Session("UserTheme"), "") = "", "Pioneer", StringUtils.GetString(Session("UserTheme"), "")).ToString
        End If
        ExciseMaster.TitleBarIconSkin = "skinMenuIconReports_32x32"
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Dim User As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser
        ' The panel and frame start hidden on every request, and only ShowReport shows them, so
        ' they appear only on the request that runs the report.
        pnlReportExports.Visible = False
        ifrmReport.Visible = False
        SearchParameters1.AllowAutoSearch = True
        SearchParameters1.SearchButtonText = "Run"

        If IsEmployee() = False Then
            Response.Redirect("~/default.aspx")

            Exit Sub
        End If
        _QueryID = Conversion.CIntFromObj(Request.QueryString("queryid"))
        With DataLayer
            ' Transfers only when there is neither a current user nor a petitioner ID in session.
            If IsNothing(User) AndAlso Session("PetitionerTID") Is Nothing Then
                Server.Transfer("home.aspx")
                Exit Sub
            End If

            If (IsPostBack = True) Then
                SearchParameters1.QueryID = Conversion.CIntFromObj(ddlQuery.SelectedValue)
                ' hfQueryID holds the selection from the last render. When it still matches, the
                ' parameter fields are rebuilt. When it differs, the SelectedIndexChanged handler
                ' redirects anyway.
                If hfQueryID.Value = ddlQuery.SelectedValue Then
                    CheckForParameters()
                End If

            Else
                Call RenderDropDowns()

                If _QueryID > 0 Then
                    ddlQuery.SelectedValue = _QueryID
                End If

                CheckForParameters()

                Page.SetFocus(ddlQuery)
            End If
            ' Saved for the comparison on the next postback.
            hfQueryID.Value = ddlQuery.SelectedValue


            Session("LinkBack") = Request.Url.AbsolutePath
            SearchParameters1.QueryID = Conversion.CIntFromObj(ddlQuery.SelectedValue)

        End With


    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ExciseMaster.ShowAdminUser = False 'get rid of master page default username display
    End Sub

#End Region

#Region "Form Objects Events"


#End Region

#Region "Functional"
    Protected Function CheckForParameters() As FENRIZALib.FieldsCollection
        Dim User As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser

        ' With no nonzero selection, the parameter area is left unchanged.
        If Conversion.CIntFromObj(ddlQuery.SelectedValue) = 0 Then
            Exit Function
        End If
        Dim qf As cQueryFields = Globals.Queries.Item(Conversion.CIntFromObj(ddlQuery.SelectedValue)).QueryFields
        Dim flds As FENRIZALib.FieldsCollection = New FENRIZALib.FieldsCollection()

        ' A query with fields gets its inputs built. A query without fields gets an empty value
        ' collection, so ShowReport joins an empty list.
        If qf.Count <> 0 Then
            SearchParamRow.Visible = True
            SearchParameters1.Visible = True
            SearchParameters1.QueryID = Convert.ToInt32(ddlQuery.SelectedValue)
            SearchParameters1.BuildFieldItems(False)
        Else
            SearchParameters1.FieldValues = New FENRIZALib.FieldsCollection()
            SearchParameters1.Visible = True
            SearchParamRow.Visible = True

        End If

        Return flds
    End Function

    Protected Sub RenderDropDowns()
        Dim User As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser
        Dim rptType As String = "Report"
        Dim rptTaxPayerType As String = "ReportTaxPayer"

        Dim strGroups As String = String.Empty
        Dim aryGroups As String()
        Dim sbClause As New StringBuilder(String.Empty)

        strGroups = GetMemberships(ExciseWebGlobal.CurrentUser.RoleID)

        If strGroups.Length > 0 Then
            ' For groups "Audit,Tax" the loop builds " AND (MembershipGroup LIKE '%Audit%' OR
            ' MembershipGroup LIKE '%Tax%')". The first group opens the parenthesis and the Append
            ' after the loop closes it. Single quotes are doubled inside the literal.
            aryGroups = strGroups.Split(","c)
            For Each groupName As String In aryGroups
                'MembershipGroup IN ('Report')
                If sbClause.ToString().Trim().Length > 0 Then
                    sbClause.Append(" OR MembershipGroup LIKE '%" & groupName.Trim().Replace("'", "''") & "%'")
                Else
                    sbClause.Append(" AND (MembershipGroup LIKE '%" & groupName.Trim().Replace("'", "''") & "%'")
                End If


            Next
            sbClause.Append(")")
        End If

        Dim filter As String
        ' With no groups, only the QueryType condition filters the queries.
        If (sbClause.ToString().Length > 0) Then
            filter = String.Format("QueryType in ('{0}','{1}') {2}", rptType, rptTaxPayerType, sbClause.ToString())
        Else
            filter = String.Format("QueryType in ('{0}','{1}') ", rptType, rptTaxPayerType)
        End If
        Dim dv As DataView = Globals.Queries.GetDataViewFiltered(filter)

        ddlQuery.DataSource = dv
        ' The sort is set before DataBind, so items are listed in QueryKey order.
        dv.Sort = "QueryKey"
        ddlQuery.DataBind()

        ' The list shows only with two or more reports. With exactly one, it stays hidden but that
        ' item is still the selection. With none, the label shows the message instead.
        ddlQuery.Visible = IIf(dv.Count > 1, True, False)
        lblQuery.Visible = ddlQuery.Visible
        QueryRow.Visible = lblQuery.Visible

        If dv.Count = 0 Then
            lblQuery.Text = "No Reports found in database!"
            lblQuery.Visible = True
            QueryRow.Visible = True
        End If

    End Sub

    Protected Sub ShowReport()
        With DataLayer
            Dim q As cQuery = .Globals.Queries.Item(CInt(ddlQuery.SelectedValue))
            If q IsNot Nothing AndAlso Conversion.CIntFromObj(ddlQuery.SelectedValue) <> 0 Then

                ' Produces "i=<QueryID>&q=<values joined by || and URL-encoded>". The export links
                ' add f=xls, rtf or msword to this.
                Dim params As String = String.Concat("i=", q.QueryID.ToString(), "&q=", HttpUtility.UrlEncode(SearchParameters1.FieldValues.ToDelimitedList("||")))
                pnlReportExports.Visible = True
                Dim strNav As String = "ShowCR.aspx?" & params
                hlViewReport.NavigateUrl = strNav
                hlExcel.NavigateUrl = strNav & "&f=xls"
                hlRTF.NavigateUrl = strNav & "&f=rtf"
                hlWord.NavigateUrl = strNav & "&f=msword"

                ifrmReport.Visible = True
                ' Removing the old src first leaves exactly one src attribute pointing at the
                ' current report.
                If ifrmReport.Attributes("src") IsNot Nothing Then ifrmReport.Attributes.Remove("src")
                ifrmReport.Attributes.Add("src", hlViewReport.NavigateUrl)

            End If
        End With
    End Sub


#End Region

#Region "Reporting Related"


#End Region


    Protected Sub ddlQuery_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlQuery.SelectedIndexChanged
        ' The redirect reloads the page without postback, so Page_Load preselects the new report
        ' and builds its parameters.
        Response.Redirect("~/Reports.aspx?queryid=" & ddlQuery.SelectedValue)
    End Sub

    Protected Sub SearchParameters1_DoSearch() Handles SearchParameters1.DoSearch
        ShowReport()
    End Sub
End Class
