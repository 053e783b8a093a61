Option Compare Text

Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Utilities
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.JobLogic
Imports FENRIZA

Public Partial Class EditTemplates
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Staff-only page: anyone who is not an employee is sent to their home page before any
        ' template data is read.
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        If Not IsPostBack Then
            ' The query string is read only on the first request; after that the key lives in view
            ' state and only the dropdown handler changes it, so postbacks do not fall back to the
            ' linked template. A missing "template" parameter becomes "".
            ActiveTemplateKey = FENRIZALib.StringUtils.GetString(Request.QueryString("template"), "")

        End If
    End Sub



    Private Sub EditTemplates_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender


        ' This runs on every request, after the Save, Cancel and dropdown handlers, so the fields
        ' always show the database copy of whichever template those handlers left active.
        PopulateData()
    End Sub

    ''' <summary>
    ''' This loads all templates into the dropdown and settles the active key. It then fills the
    ''' edit fields from that template's record.
    ''' </summary>
    Private Sub PopulateData()
        Dim letterTemplates As New FENRIZA.Excise.Remoting.cLetterTemplates(DataLayer.DataBase, Globals)
        letterTemplates.Load()

        Me.ddlTemplates.DataSource = letterTemplates
        Me.ddlTemplates.DataValueField = "TemplateKey"
        Me.ddlTemplates.DataTextField = "TemplateDescription"
        Me.ddlTemplates.DataBind()

        ' An empty key, or one the list does not contain, falls back to the first loaded template.
        ' For example, ?template=XYZ with templates A and B selects A. With no templates, the key
        ' stays as it was.
        If Me.ActiveTemplateKey = "" OrElse Me.ddlTemplates.Items.FindByValue(Me.ActiveTemplateKey) Is Nothing Then
            If letterTemplates.Count() > 0 Then
                Me.ActiveTemplateKey = letterTemplates.Items(0).TemplateKey

            End If
        End If
        Me.ddlTemplates.SelectedValue = Me.ActiveTemplateKey

        Dim ct As cLetterTemplate
        ct = letterTemplates.GetByTemplateKey(Me.ActiveTemplateKey)
        Me.txtHeaderImage.Text = ct.HeaderImageUrl
        Me.txtQuery.Text = ct.QuerySQL
        Me.txtReportFilename.Text = ct.ReportFileName
        ' Templates built on a Crystal Report show a notice instead of HTML. SaveData writes
        ' TemplateHTML only when ReportFileName is blank, so this notice never overwrites a stored
        ' template.
        If ct.ReportFileName <> "" Then
            Me.RadEditor1.Content = "You cannot modify this template since it uses the Crystal Report " & ct.ReportFileName & " for the source."

        Else
            Me.RadEditor1.Content = ct.TemplateHTML
        End If

        ' A negative delay means auto-send is off; SaveData stores -1 for that. Zero or more means
        ' on. For example, a delay of 3 checks the box and shows "3".
        If ct.AutoSendDelay >= 0 Then
            Me.txtAutoSendDays.Text = FENRIZALib.Conversion.CIntFromObj(ct.AutoSendDelay).ToString()
            Me.chkAutoSend.Checked = True
        Else
            Me.chkAutoSend.Checked = False
            Me.txtAutoSendDays.Text = "0"
        End If
        Me.txtSubject.Text = ct.Subject

    End Sub

    Private Sub SaveData()
        Dim d As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim ct As New cLetterTemplate(d.DataBase, d.Globals)

        ' The record is reloaded by key, and only the edited fields are copied onto it. Any column
        ' this page does not show keeps its stored value.
        ct.LoadByTemplateKey(Me.ActiveTemplateKey)
        If ct.ID > 0 Then

            If ct.ReportFileName.Trim = "" Then ct.TemplateHTML = Me.RadEditor1.Content
            ct.Subject = Me.txtSubject.Text.Trim
            ' A blank or all-space subject is stored as "(No Subject)".
            If ct.Subject.Trim = "" Then ct.Subject = "(No Subject)"
            If Not Me.chkAutoSend.Checked Then
                ct.AutoSendDelay = -1
            Else
                ' Abs keeps a typed negative number from being read as "off". For example, "-5" is
                ' saved as a 5-day delay.
                ct.AutoSendDelay = System.Math.Abs(FENRIZALib.Conversion.CIntFromObj(Me.txtAutoSendDays.Text))
            End If
            ct.QuerySQL = Me.txtQuery.Text
            ct.ReportFileName = Me.txtReportFilename.Text
            ct.HeaderImageUrl = Me.txtHeaderImage.Text
            ct.Save()
        Else
            Me.RadEditor1.Content = "This Template """ & Me.ActiveTemplateKey & """ was not found in database or saved."
        End If

    End Sub


    Private Sub RadEditor1_CancelClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.PopulateData()
    End Sub


    Private Sub RadEditor1_SubmitClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Me.SaveData()
    End Sub


    Private Sub ddlTemplates_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddlTemplates.SelectedIndexChanged
        ' This only records the new key; the fields are refilled at PreRender by PopulateData.
        Me.ActiveTemplateKey = Me.ddlTemplates.SelectedValue

    End Sub

    Protected Property ActiveTemplateKey() As String
        Get
            ' Kept in view state so it survives postbacks; an unset entry reads as "".
            Return FENRIZALib.StringUtils.GetString(ViewState("ActiveTemplateKey"), "")
        End Get
        Set(ByVal value As String)
            ViewState("ActiveTemplateKey") = value

        End Set
    End Property

End Class
