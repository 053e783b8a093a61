' Lists the results of a saved query of type "List" in a grid. The user picks the query from a
' drop-down, fills in its parameters and double-clicks a row to open that petition. On first load
' the page binds the drop-down, sets up the parameter control, runs the query and stores this
' page's path in session as "LinkBack". On postback it only resyncs the parameter control with the
' selected query. Grid refreshes then come from events: a query change with auto-search, the
' search action, and page changes. Page state is kept in session under "GridState" instead of in
' the page.
Option Compare Text
Imports System.IO
Imports FENRIZALib
Imports FENRIZA.CSLib.CSCommon
Imports FENRIZA.Shared.Web
Imports Infragistics.WebUI.UltraWebGrid
Imports System.Data.SqlTypes
Imports System.Collections.Generic
Imports FENRIZA.Excise.Remoting
Partial Public Class List
    Inherits ExcisePage
    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If Not (IsNothing(Session("UserTheme"))) Then
            ' A stored theme that is an empty string falls back to "Pioneer"; with no "UserTheme"
            ' entry at all, the theme is left unchanged.
            Theme = IIf(StringUtils.GetString(Session("UserTheme"), "") = "", "Pioneer", StringUtils.GetString(Session("UserTheme"), "")).ToString
        End If
        ExciseMaster.TitleBarIconSkin = "skinMenuIconSearch_32x32"

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ExciseWebGlobal.AddFunctionToBodyOnload(Page, "bodyOnLoadHandler", "onload")


        ListGrid.DisplayLayout.Pager.AllowPaging = True

        InitSearch()
    End Sub

    ''' <summary>
    ''' Reads back the state saved by the method below, so postbacks depend on the session still
    ''' holding "GridState".
    ''' </summary>
    Protected Overrides Function LoadPageStateFromPersistenceMedium() As Object
        Return Session("GridState")
    End Function

    Protected Overrides Sub SavePageStateToPersistenceMedium(ByVal viewState As Object)
        ' There is one key per session, so each save replaces whatever state an earlier render of
        ' this page stored.
        Session.Add("GridState", viewState)
    End Sub

    Public Sub InitSearch()
        Dim oUser As FENRIZAUser = ExciseWebGlobal.CurrentUser
        ' An anonymous login is sent away unless a petitioner ID is in session.
        If oUser IsNot Nothing AndAlso oUser.UserLogin = "_Anon" AndAlso Session("PetitionerTID") Is Nothing Then
            Response.Redirect("~/default.aspx")
        End If
        Dim o As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' With no user at all, the page still needs a petitioner ID in session; otherwise
        ' Server.Transfer hands the request to home.aspx and stops this page.
        If IsNothing(oUser) Then
            If Session("PetitionerTID") Is Nothing Then
                Server.Transfer("home.aspx")
            End If
        End If
        If Not (Page.IsPostBack) Then

            RenderDropDowns()
            CheckForParameters()
            PopulateGrid()
            Session.Add("LinkBack", Request.Url.AbsolutePath)

        Else

            ' Sets the query ID before the event handlers run, so the parameter control matches
            ' the current selection.
            SearchParameters1.QueryID = Convert.ToInt32(ddlQuery.SelectedValue)
            CheckForParameters()

        End If
    End Sub

    Protected Function CheckForParameters() As FieldsCollection
        Dim oUser As FENRIZAUser = ExciseWebGlobal.CurrentUser

        ' A selected value of 0 means there is no query, and the function returns Nothing without
        ' touching the parameter controls.
        If CIntFromObj(ddlQuery.SelectedValue) = 0 Then Exit Function
        Dim colFields As Remoting.cQueryFields = Globals.Queries(CIntFromObj(ddlQuery.SelectedValue)).QueryFields
        Dim colReturn As New FieldsCollection
        ' A query with fields shows the parameter row and builds its inputs. A query without
        ' fields clears FieldValues, so the next run sends no parameters.
        If colFields.Count <> 0 Then

            SearchParamRow.Visible = True
            SearchParameters1.Visible = True
            SearchParameters1.QueryID = Convert.ToInt32(ddlQuery.SelectedValue)
            SearchParameters1.BuildFieldItems(False)


        Else
            SearchParameters1.FieldValues = New FieldsCollection
            SearchParameters1.Visible = False
            SearchParamRow.Visible = False
        End If

        Return colReturn
    End Function

    Protected Sub RenderDropDowns()

        Dim oUser As FENRIZAUser = ExciseWebGlobal.CurrentUser
        Dim sTmp As String = ""


        sTmp = "List"
        ' Builds the filter QueryType = 'List'.
        Dim dv As DataView = Globals.Queries.GetDataViewFiltered("QueryType = '" & sTmp & "'")

        ddlQuery.DataSource = dv
        ddlQuery.DataBind()
        ' The drop-down appears only with two or more queries. With exactly one, it stays hidden
        ' but still selected, so that query runs directly.
        ddlQuery.Visible = IIf((dv.Count > 1), True, False)
        lblQuery.Visible = ddlQuery.Visible
        QueryRow.Visible = lblQuery.Visible

    End Sub

    Protected Sub PopulateGrid()
        Dim oUser As FENRIZAUser = ExciseWebGlobal.CurrentUser
        Dim oData As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        ' With no query selected, nothing runs and the grid keeps its current contents.
        If CIntFromObj(ddlQuery.SelectedValue) = 0 Then Exit Sub

        ' Runs the selected query with the current parameter values and the request URL.
        Dim dsResults As DataSet = oData.Globals.Queries(ddlQuery.SelectedValue).RunQuery(SearchParameters1.FieldValues, Request.Url.ToString)
        ListGrid.Clear()
        ListGrid.DataSource = dsResults
        ListGrid.DataBind()

        If dsResults.Tables(0).Rows.Count <= 0 Then
            ListGrid.DisplayLayout.ScrollBar = ScrollBar.Hidden

        Else

            ListGrid.DisplayLayout.ScrollBar = ScrollBar.Auto

            ' When a layout is set, it is parsed as XML and written to a string writer; the
            ' Finally block disposes the writer even if parsing throws.
            If Not oData.Globals.Queries(Convert.ToInt32(ddlQuery.SelectedValue)).QueryLayout = "" Then

                Dim txwr As New StringWriter
                Try

                    Dim xmlD As System.Xml.XmlDocument = FENRIZALib.Shared.StringToXMLDocument(oData.Globals.Queries(Convert.ToInt32(ddlQuery.SelectedValue)).QueryLayout)
                    xmlD.Save(txwr)

                    Dim tmpString As String = txwr.ToString()
                    txwr.Close()

                Finally
                    If Not (txwr Is Nothing) Then CType(txwr, IDisposable).Dispose()

                End Try
            End If
            ' Auto-sizing runs only when there are rows.
            ExciseWebGlobal.AutoSizeGridByData(ListGrid)
        End If

    End Sub


    Protected Sub ddlQuery_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlQuery.SelectedIndexChanged
        CheckForParameters()
        ListGrid.Clear()
        ' The grid is always cleared after a query change, but it is only refilled when the
        ' parameter control allows an automatic search.
        If SearchParameters1.DoAutoSearch Then
            PopulateGrid()
        End If
    End Sub

    Protected Sub ListGrid_DblClick(ByVal sender As Object, ByVal e As Infragistics.WebUI.UltraWebGrid.ClickEventArgs) Handles ListGrid.DblClick
        If Not (e Is Nothing) AndAlso Not (e.Row Is Nothing) Then
            Dim oUser As FENRIZAUser = ExciseWebGlobal.CurrentUser

            ' The first cell of the clicked row is taken as the petition ID for the transfer.
            Dim sPK As String = e.Row.Cells(0).Value.ToString
            Server.Transfer("PetitionView.aspx?PetitionId=" & sPK)


        End If
    End Sub

    Protected Sub ListGrid_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.WebUI.UltraWebGrid.RowEventArgs) Handles ListGrid.InitializeRow
        ExciseWebGlobal.FancyUpRow(e)
    End Sub

    Protected Sub SearchParameters1_DoSearch() Handles SearchParameters1.DoSearch
        PopulateGrid()
    End Sub

    Private Sub ListGrid_PageIndexChanged(ByVal sender As Object, ByVal e As Infragistics.WebUI.UltraWebGrid.PageEventArgs) Handles ListGrid.PageIndexChanged
        ' Each page change reruns the query and rebinds the grid.
        PopulateGrid()
    End Sub

End Class
