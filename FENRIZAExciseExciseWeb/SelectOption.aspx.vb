Option Compare Text

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI
Imports System.Data


''' <summary>
''' An option picker that works with its caller through session keys. SelectOptionDT supplies rows
''' with code and description, plus optional javascriptcode, and SelectOptionLBL supplies the
''' prompt. The page writes SelectOptionOK and SelectOptionValue back.
''' </summary>
Public Class SelectOption
    Inherits System.Web.UI.Page

    Private _Options As DataTable = Nothing
    ''' <summary>
    ''' Only the button handlers set this, and it lasts for one request, so callers read the
    ''' SelectOptionOK session key.
    ''' </summary>
    Private _OK As Boolean = False

    Public Property lbl() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public Property Options() As DataTable
        Get
            Return _Options
        End Get
        Set(ByVal value As DataTable)
            _Options = value
        End Set
    End Property

    Public Property OKtext() As String
        Get
            Return btnOK.Text
        End Get
        Set(ByVal value As String)
            btnOK.Text = value
        End Set
    End Property

    Public Property CANCELtext() As String
        Get
            Return btnCancel.Text
        End Get
        Set(ByVal value As String)
            btnCancel.Text = value
        End Set
    End Property

    Public Property OK() As Boolean
        Get
            Return _OK
        End Get
        Set(ByVal value As Boolean)
            _OK = value
        End Set
    End Property

    Public ReadOnly Property SelectedValue() As String
        Get
            ' Returns an empty string instead of Nothing when there is no selection.
            Return If(ddlOptions.SelectedValue <> Nothing, ddlOptions.SelectedValue, String.Empty)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session table is used only when it has at least one row; otherwise Options keeps its
        ' current value, which is Nothing on a fresh request.
        If Session("SelectOptionDT") IsNot Nothing AndAlso DirectCast(Session("SelectOptionDT"), DataTable).Rows.Count > 0 Then
            Options = Session("SelectOptionDT")
        End If

        ' Binding only on the first load lets view state keep the items and the selection across
        ' postbacks.
        If Not IsPostBack Then
            Try
                ddlOptions.DataSource = _Options
                ddlOptions.DataTextField = "description"
                ddlOptions.DataValueField = "code"
                ddlOptions.DataBind()
            Catch
                ' If binding fails, for example because the table lacks code or description
                ' columns, the list is hidden.
                ddlOptions.Visible = False
            End Try
            ' The "Select One" placeholder has value 0, so callers should treat "0" as no choice.
            ddlOptions.Items.Insert(0, New ListItem("Select One", "0"))
        End If

        Dim s As String = ""
        Try
            s = Request.QueryString.Get("t")
        Catch ex As Exception

        End Try
        ' The prompt is read from session on each request. Each "0.0" in it becomes the
        ' HTML-encoded "t" query value, so t=5 turns "Pay 0.0?" into "Pay 5?".
        lblMessage.Text = Session("SelectOptionLBL")
        If Not String.IsNullOrEmpty(s) Then
            lblMessage.Text = lblMessage.Text.Replace("0.0", Server.HtmlEncode(s))
        End If

        If ddlOptions.Items.Count <= 0 Then
            ddlOptions.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Records acceptance in session, then puts script into the label. The script runs the
    ''' javascriptcode of the row whose code matches the selection, compared without regard to case,
    ''' and then closes the window. A Label writes its Text unencoded, which is what lets the script
    ''' run.
    ''' </summary>
    Protected Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        OK = True
        Session("SelectOptionOK") = "True"
        If ddlOptions.SelectedIndex > -1 Then
            Session("SelectOptionValue") = ddlOptions.SelectedValue
        End If
        'Attempt to handle summary data
        Dim javascript As String = ""
        If Options IsNot Nothing AndAlso Options.Columns.Contains("javascriptcode") Then
            For Each s As DataRow In Options.Rows
                If String.Compare(s("code").ToString(), ddlOptions.SelectedValue, True) = 0 Then
                    javascript = s("javascriptcode").ToString()
                    Exit For
                End If
            Next
        End If

        lblMessage.Text = "<script type='text/javascript'>" & javascript & " GetRadWindow().Close();</script>"
    End Sub

    ''' <summary>
    ''' Emits only the closing script and leaves SelectOptionValue as it was.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        OK = False
        Session("SelectOptionOK") = "False"

        lblMessage.Text = "<script type='text/javascript'>GetRadWindow().Close();</script>"
    End Sub

    Protected Sub ddlOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlOptions.SelectedIndexChanged
        ' Keeps the session value in step with the list whenever the selection changes.
        Session("SelectOptionValue") = ddlOptions.SelectedValue
    End Sub

End Class
