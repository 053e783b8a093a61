Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

''' <summary>
''' Renders page links into divMainContainer during Load, so CurrentPage, TotalPages,
''' HowManyPagesPerGroup and DisplayContainer must be set before then. The output is Prev, an
''' optional "1 ...", a window of numbered pages around the current page, an optional "... last",
''' and Next.
''' </summary>
Public Class PagingNavigation
    Inherits ExciseWebControl

    Protected WithEvents divMainContainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' The container stays hidden unless the host sets DisplayContainer to True.
    ''' </summary>
    Private _displayContainer As Boolean = False
    Private _currentPage As Integer = 1
    Private _totalPages As Integer = 1
    Private _howManyPagesPerGroup As Integer = 5
    Private _sourcePage As Page

    Public Property DisplayContainer() As Boolean
        Get
            Return Me._displayContainer
        End Get
        Set(ByVal value As Boolean)
            Me._displayContainer = value
        End Set
    End Property

    Public Property CurrentPage() As Integer
        Get
            Return Me._currentPage
        End Get
        Set(ByVal value As Integer)
            Me._currentPage = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return Me._totalPages
        End Get
        Set(ByVal value As Integer)
            Me._totalPages = value
        End Set
    End Property

    Public Property HowManyPagesPerGroup() As Integer
        Get
            Return _howManyPagesPerGroup
        End Get
        Set(ByVal value As Integer)
            _howManyPagesPerGroup = value
        End Set
    End Property

    Public Property SourcePage() As Page
        Get
            Return _sourcePage
        End Get
        Set(ByVal value As Page)
            _sourcePage = value
        End Set
    End Property

    Public Sub InitControl()
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.divMainContainer.Visible = Me._displayContainer

        ' Removes the current Page parameter so each link can append a new one. For example,
        ' "/list.aspx?sort=a&Page=3" on page 3 becomes "/list.aspx?sort=a" and then gets "&"
        ' added, because a query string already exists.
        Dim strCurrentPath As String = HttpContext.Current.Request.Url.PathAndQuery
        strCurrentPath = strCurrentPath.Replace("?Page=" + Me._currentPage.ToString(), "")
        strCurrentPath = strCurrentPath.Replace("&Page=" + Me._currentPage.ToString(), "")
        strCurrentPath = strCurrentPath.Replace("Page=" + Me._currentPage.ToString(), "")
        If strCurrentPath.Contains("?") Then
            strCurrentPath += "&"
        Else
            strCurrentPath += "?"
        End If

        If _currentPage > 1 Then
            Dim hl As New HyperLink()
            hl.NavigateUrl = strCurrentPath + "Page=" & (CurrentPage - 1)
            hl.Text = "Prev"
            hl.Style.Add("padding-right", "3px")
            hl.Style.Add("border-style", "none")
            Me.divMainContainer.Controls.Add(hl)
        End If

        ' Math.Round rounds halves to even, so the default 5 gives 2.5, which rounds to 2. With
        ' page 7 of 20 the window runs from 5 to 9, "1 ..." and "... 20" are added, and Prev and
        ' Next are both shown.
        Dim iBetween As Integer = Math.Round(HowManyPagesPerGroup / 2R)
        Dim i As Integer

        Dim iStart As Integer
        If (_currentPage - iBetween) < 1 Then
            iStart = 1
        Else
            iStart = _currentPage - iBetween
        End If

        Dim iEnd As Integer
        If (_currentPage + iBetween) > _totalPages Then
            iEnd = _totalPages
        Else
            iEnd = _currentPage + iBetween
        End If

        ' The first-page link appears only when page 1 lies outside the window.
        If _currentPage > (iBetween + 1) Then
            Dim hl As New HyperLink()
            hl.Text = "1"
            hl.NavigateUrl = strCurrentPath + "Page=1"
            hl.Style.Add("padding-right", "3px")
            hl.Style.Add("border-style", "none")
            Me.divMainContainer.Controls.Add(hl)

            Dim lbl As New Label()
            lbl.Text = " ... "
            lbl.Style.Add("padding-right", "3px")
            Me.divMainContainer.Controls.Add(lbl)
        End If

        For i = iStart To iEnd
            ' The current page is shown as a bracketed label instead of a link.
            If _currentPage = i Then
                Dim lbl As New Label()
                lbl.Text = "[" + i.ToString() + "]"
                lbl.Style.Add("padding-right", "3px")
                Me.divMainContainer.Controls.Add(lbl)
            Else
                Dim hl As New HyperLink()
                hl.Text = i.ToString()
                hl.Style.Add("padding-right", "3px")
                hl.Style.Add("border-style", "none")
                hl.NavigateUrl = strCurrentPath + "Page=" + i.ToString()
                Me.divMainContainer.Controls.Add(hl)
            End If
        Next
        ' The last-page link appears only when the window stops short of TotalPages.
        If iEnd < _totalPages Then
            Dim lbl1 As New Label()
            lbl1.Text = " ... "
            Me.divMainContainer.Controls.Add(lbl1)

            Dim hl As New HyperLink()
            hl.Text = _totalPages.ToString()
            hl.Style.Add("padding-right", "3px")
            hl.Style.Add("border-style", "none")
            hl.NavigateUrl = strCurrentPath + "Page=" + _totalPages.ToString()
            Me.divMainContainer.Controls.Add(hl)
        End If


        If _currentPage < _totalPages Then
            Dim hl As New HyperLink()
            hl.Style.Add("padding-right", "3px")
            hl.Style.Add("border-style", "none")
            hl.NavigateUrl = strCurrentPath + "Page=" & (CurrentPage + 1)
            hl.Text = "Next"
            Me.divMainContainer.Controls.Add(hl)
        End If
    End Sub

End Class
