Imports FENRIZALib

Partial Public Class StaticContent
    Inherits ExcisePage

    Private _SSourceFile As String = "ContactUs.html"

    Private _PageTitle As String = "VALBEVO System"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This is a general page to house static content such as the user agreement, terms and conditions, etc.
        ' the idea is that it basically uses an include to an HTML file which is kept as HTML.
        ExciseMaster.TitleBar.Visible = False
        InitStaticContent()
    End Sub

    Sub InitStaticContent()
        ' Get the type of file to include
        _SSourceFile = (StringUtils.GetString(Request.QueryString.Get("type"), "") & ".html").Replace("/", "").Replace("\", "")

        ' Controls the appearance of the page
        _PageTitle = StringUtils.GetString(Request.QueryString.Get("title"), "")
        Page.Title = _PageTitle

        InsertControl1.FileName = _SSourceFile
    End Sub

    ''' <summary>
    ''' Included HTML goes through the standard text replacement before it is rendered.
    ''' </summary>
    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
    End Sub

End Class
