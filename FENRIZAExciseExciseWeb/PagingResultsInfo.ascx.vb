''' <summary>
''' Shows a pager summary of the form "Page X of Y" and "Records A to B of N" from values the host
''' page supplies. The host sets the properties and then calls InitControl, which copies them into
''' the container's visibility and the two text divs. Page_Load does nothing, so without that call
''' the divs keep what the markup gives them. Nothing is calculated or checked here, and every
''' number is written exactly as set. The fields all default to 1, so unset values give "Page 1 of
''' 1" and "Records 1 to 1 of 1". DisplayContainer defaults to False, so InitControl hides the
''' summary unless the caller turns it on. The fields are read only once, so a property set after
''' InitControl changes no text until it is called again.
''' </summary>
Public Class PagingResultsInfo
    Inherits ExciseWebControl

    Private _displayContainer As Boolean = False
    Private _currentPage As Integer = 1
    Private _totalPages As Integer = 1
    Private _recordNumberStart As Integer = 1
    Private _recordNumberEnd As Integer = 1
    Private _totalRecords As Integer = 1

    Public Property DisplayContainer() As Boolean
        Get
            Return _displayContainer
        End Get
        Set(value As Boolean)
            _displayContainer = value
        End Set
    End Property

    Public Property CurrentPage() As Integer
        Get
            Return _currentPage
        End Get
        Set(value As Integer)
            _currentPage = value
        End Set
    End Property

    Public Property TotalPages() As Integer
        Get
            Return _totalPages
        End Get
        Set(value As Integer)
            _totalPages = value
        End Set
    End Property

    Public Property RecordNumberStart() As Integer
        Get
            Return _recordNumberStart
        End Get
        Set(value As Integer)
            _recordNumberStart = value
        End Set
    End Property

    Public Property RecordNumberEnd() As Integer
        Get
            Return _recordNumberEnd
        End Get
        Set(value As Integer)
            _recordNumberEnd = value
        End Set
    End Property

    Public Property TotalRecords() As Integer
        Get
            Return _totalRecords
        End Get
        Set(value As Integer)
            _totalRecords = value
        End Set
    End Property

    Public Sub InitControl()
        divMainContainer.Visible = _displayContainer

        divCurrentPageInfo.InnerText = "Page " + _currentPage.ToString + " of " + _totalPages.ToString
        divRecordsOnPage.InnerText = "Records " + _recordNumberStart.ToString + " to " + _recordNumberEnd.ToString + " of " + TotalRecords.ToString

    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Personal preference
        'Controls should not be populated or setup during Page_Load. This is normally a decision
        'that belongs to the "true' control.
        'Generally it would be better if the calling ASPX page would call the Me.InitControl or Me.Populate
        'generally using Page_Init.

    End Sub

End Class
