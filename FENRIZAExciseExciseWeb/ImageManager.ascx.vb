Option Compare Text

#Region " Imports "
Imports FENRIZA.Excise.BLL
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Class ImageManager
    Inherits ExciseWebControl

#Region "Custom Variables"
    Private _AccountClass As Remoting.cAccount
    Private _ControllerParent As String
#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Starts hidden on every request; only InitControl sets Visible back to True, so on a
        ' request that is not an async postback the host page has to call InitControl for the
        ' control to render.
        Visible = False
        'Put user code to initialize the page here
        If ScriptManager.GetCurrent(Page).IsInAsyncPostBack Then
            InitControl()
        End If
        ' Option Compare Text makes these comparisons case-insensitive. _ControllerParent is a
        ' plain field, not kept in ViewState, so the host must set ControllerParent on each
        ' request; if no branch matches, the links keep whatever Enabled state they already had.
        If _ControllerParent = "account" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccountImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccountImages")
        ElseIf _ControllerParent = "payment" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddPaymentImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddPaymentImages")
        ElseIf _ControllerParent = "return" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddReturnImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddReturnImages")
        ElseIf _ControllerParent = "user" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddUserImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddUserImages")
        End If
    End Sub

#Region " Properties "

    Public Property ControllerParent() As String
        Get
            Return _ControllerParent
        End Get
        Set(ByVal Value As String)
            _ControllerParent = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState as a string and read back as True when never set. The setter also shows or
    ''' hides the scan link straight away, and InitControl reads this value to decide whether to
    ''' build the popup links.
    ''' </summary>
    Public Property ShowScanButton() As Boolean
        Get
            If Not (ViewState("ShowScanButton") Is Nothing) Then
                Return FENRIZALib.Conversion.CBoolFromObj(ViewState("ShowScanButton"))
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowScanButton") = Value.ToString()
            Me.hlScanNew.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ShowScanButton: defaults to True when unset, and setting it shows or hides
    ''' the attach link directly.
    ''' </summary>
    Public Property ShowAddButton() As Boolean
        Get
            If Not (ViewState("ShowAddButton") Is Nothing) Then
                Return FENRIZALib.Conversion.CBoolFromObj(ViewState("ShowAddButton"))
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowAddButton") = Value.ToString()
            Me.hlAttachFile.Visible = Value
        End Set
    End Property

#Region " NOTE: we will NOT be using the FindDocumentsFor() for this "

    ''' <summary>
    ''' Stored in ViewState and defaults to True when never set.
    ''' </summary>
    Public Property ShowDeleteButton() As Boolean
        Get
            If Not (ViewState("ShowDeleteButton") Is Nothing) Then
                Return FENRIZALib.Conversion.CBoolFromObj(ViewState("ShowDeleteButton"))
            Else
                Return True
            End If
        End Get
        Set(ByVal Value As Boolean)
            ViewState("ShowDeleteButton") = Value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Kept in ViewState so that postbacks such as paging, sorting, deleting and refreshing reload
    ''' the same record's documents; its lowercased value is also passed to the popups as the type.
    ''' </summary>
    Public Property SourceTable() As String
        Get
            Return ViewState("SourceTable").ToString
        End Get
        Set(ByVal Value As String)
            ViewState("SourceTable") = Value
        End Set
    End Property

    Public Property SourceID() As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(ViewState("SourceID"))
        End Get
        Set(ByVal Value As Integer)
            ViewState("SourceID") = Value
        End Set
    End Property

    ''' <summary>
    ''' Shown in place of a null ImageGroup value; falls back to "Default" when never set.
    ''' </summary>
    Public Property NullImageGroupText() As String
        Get
            If ViewState("NullImageGroupText") Is Nothing Then
                Return "Default"
            Else
                Return ViewState("NullImageGroupText").ToString()
            End If
        End Get
        Set(ByVal Value As String)
            ViewState("NullImageGroupText") = Value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' Defaults to "DESC" when unset, so the first call to GetSortDirection returns "ASC".
    ''' </summary>
    Private Property GridViewSortDirection As String
        Get
            Return IIf(ViewState("SortDirection") Is Nothing, "DESC", ViewState("SortDirection"))
        End Get
        Set(value As String)
            ViewState("SortDirection") = value
        End Set
    End Property

    ''' <summary>
    ''' An empty expression makes PopulateGrid use its default order, DocumentID ASC.
    ''' </summary>
    Private Property GridViewSortExpression As String
        Get
            Return IIf(ViewState("SortExpression") Is Nothing, String.Empty, ViewState("SortExpression"))
        End Get
        Set(value As String)
            ViewState("SortExpression") = value
        End Set
    End Property

    ''' <summary>
    ''' Flips the stored direction and returns the new value, so repeated header clicks alternate:
    ''' unset (DESC) -&gt; ASC -&gt; DESC -&gt; ASC. Values other than ASC or DESC pass through
    ''' unchanged.
    ''' </summary>
    Private Function GetSortDirection() As String
        Select Case GridViewSortDirection
            Case "ASC"
                GridViewSortDirection = "DESC"
            Case "DESC"
                GridViewSortDirection = "ASC"
        End Select
        Return GridViewSortDirection
    End Function

    ''' <summary>
    ''' Makes the control visible, applies the module settings for scanning and attachments, and
    ''' registers the tooltip script that the dtt_tip calls in RowDataBound depend on. It then wires
    ''' the popup links and, when a source record is set, loads the grid.
    ''' </summary>
    Public Sub InitControl()
        Visible = True
        Dim DL As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        'Get Module Settings we now have from a Global Variable
        spanScan.Visible = DL.Settings.AllowScanning
        spanAttach.Visible = DL.Settings.AllowFileAttachments

        'Write the script include for tooltips
        Page.ClientScript.RegisterClientScriptInclude("TooltipPopup", ResolveUrl("~/js/tooltip.js"))

        If ShowScanButton = True Then
            ' Both links start as "#" so that when no popup is attached (no rights, no SourceID or
            ' no SourceTable) clicking them goes nowhere.
            Me.hlScanNew.NavigateUrl = "#"
            Me.hlAttachFile.NavigateUrl = "#"
            'Check Rights
            Dim blnAllowed As Boolean = False
            If ControllerParent = "account" And ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccountImages") Then
                blnAllowed = True
            ElseIf ControllerParent = "payment" And ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddPaymentImages") Then
                blnAllowed = True
            ElseIf ControllerParent = "return" And ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddReturnImages") Then
                blnAllowed = True
            ElseIf ControllerParent = "user" And ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddUserImages") Then
                blnAllowed = True
            End If
            'Build the link
            If Me.SourceID > 0 AndAlso SourceTable <> String.Empty Then
                If blnAllowed = True Then
                    ' Saves the current request URL in session under txtReturnToUrl before either
                    ' popup link is built.
                    Session("txtReturnToUrl") = System.Web.HttpContext.Current.Request.Url.ToString
                    ' The popup URLs carry the lowercased table name and the record id. They also
                    ' carry the URL-encoded client ID of the ajax panel and the unique ID of
                    ' lbRefresh, whose click handler reloads the grid. The attach window is
                    ' 400x400 and the scan window is 1200x1200.
                    FENRIZA.Shared.Web.WebUtils.OpenPopUp(hlAttachFile, ResolveUrl("~/UploadAttachment.aspx?type=" & SourceTable.ToLower & "&id=" & Me.SourceID & "&refresh=" & HttpUtility.UrlEncode(RadAjaxPanel1.ClientID) & "&target=" & HttpUtility.UrlEncode(lbRefresh.UniqueID)), "newattachmentwindow", 400, 400)
                    FENRIZA.Shared.Web.WebUtils.OpenPopUp(hlScanNew, ResolveUrl("~/ScanWindow.aspx?type=" & SourceTable.ToLower & "&id=" & Me.SourceID & "&refresh=" & HttpUtility.UrlEncode(RadAjaxPanel1.ClientID) & "&target=" & HttpUtility.UrlEncode(lbRefresh.UniqueID)), "newscanwindow", 1200, 1200)
                End If
            End If
        Else
            ' Only the scan link is hidden here; the attach link keeps its "#" default.
            Me.hlScanNew.Visible = False
        End If

        If SourceID > 0 AndAlso SourceTable <> "" Then
            ' Passing True reuses the stored sort direction instead of flipping it.
            PopulateGrid(dgdImages.PageIndex, True)
        End If

        If _ControllerParent = "account" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccountImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccountImages")
        ElseIf _ControllerParent = "payment" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddPaymentImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddPaymentImages")
        ElseIf _ControllerParent = "return" Then
            hlScanNew.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddReturnImages")
            hlAttachFile.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddReturnImages")
        End If

    End Sub

    ''' <summary>
    ''' Reloads every document tied to SourceTable/SourceID on each call and lets the GridView page
    ''' them in memory. blnPageIndexChanging True keeps the stored sort direction; False toggles it
    ''' through GetSortDirection, which is used only for header clicks.
    ''' </summary>
    Protected Sub PopulateGrid(ByVal intPageIndex As Integer, ByVal blnPageIndexChanging As Boolean)

        ' Grid layout and paging setup are applied only on the initial request, not on postbacks.
        If Me.Page.IsPostBack = False Then
            With dgdImages
                .AllowPaging = True
                .AllowSorting = True
                .AutoGenerateColumns = False
                .CellPadding = 4
                .CellSpacing = 0
                .GridLines = GridLines.None
                .EnableSortingAndPagingCallbacks = False
                .EmptyDataText = "No Images to Display"
                .PageSize = 20
            End With
            ' Gives the first BoundField bound to ImageGroup the configured null text; Exit For
            ' stops after that match.
            For Each dcf As DataControlField In dgdImages.Columns
                If TypeOf dcf Is BoundField Then
                    With CType(dcf, BoundField)
                        If .DataField = "ImageGroup" Then
                            .NullDisplayText = NullImageGroupText
                            Exit For
                        End If
                    End With
                End If
            Next
        End If

        Dim DL As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        'Load ALL of the tied documents.

        Dim colDocuments As Remoting.cDocuments = DL.CF.NewcDocuments()
        colDocuments.LoadDocumentsFor(SourceTable, SourceID)

        If GridViewSortExpression <> "" Then
            If blnPageIndexChanging Then
                ' Builds a sort string such as "CreateDate ASC" from the stored expression and
                ' direction.
                colDocuments.Sort(String.Format("{0} {1}", GridViewSortExpression, GridViewSortDirection))
            Else
                colDocuments.Sort(String.Format("{0} {1}", GridViewSortExpression, GetSortDirection))
            End If
        Else
            colDocuments.Sort(String.Format("{0} {1}", "DocumentID", "ASC"))
        End If

        If ShowDeleteButton = False Then
        End If

        dgdImages.DataSource = colDocuments
        dgdImages.PageIndex = intPageIndex
        ' DocumentID is the data key so that RowDeleting can read the id of the clicked row.
        dgdImages.DataKeyNames = New String() {"DocumentID"}
        dgdImages.DataBind()


        ' The summary is written only when there is more than one page. Example with PageSize 20:
        ' page index 1 gives current page 2 and records 21 to 40. With 45 records on 3 pages, the
        ' last page gives first 41, and the last record is clipped from 60 to 45.
        If dgdImages.PageCount > 1 Then
            Dim ipage = dgdImages.PageIndex
            Dim intCurPage = ipage + 1
            Dim intNumPages As Integer = dgdImages.PageCount
            Dim intNumRecords As Integer = colDocuments.Count
            Dim intPageSize As Integer = dgdImages.PageSize
            Dim intfirstRec As Integer = ((intPageSize * intCurPage) - (intPageSize - 1))
            Dim intlastrec As Integer = (intPageSize * intCurPage)
            'Catch last row
            If intCurPage = intNumPages Then
                intlastrec = intNumRecords
            End If


            Me.divNumPages.InnerText = "Page " & intCurPage.ToString & " of " & intNumPages.ToString
            Me.divNumRecords.InnerText = "Record " & intfirstRec.ToString & " to " & intlastrec.ToString & " of " & intNumRecords.ToString

        End If

    End Sub

    Private Sub dgdImages_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) Handles dgdImages.PageIndexChanging
        ' True keeps the current sort direction while moving between pages.
        PopulateGrid(e.NewPageIndex, True)
    End Sub

    ''' <summary>
    ''' Tooltips and rights are set only for rows whose document has at least one image; the first
    ''' image's format decides the tooltip. Known image or PDF formats show a thumbnail from
    ''' showimage.aspx, and any other format shows download text with the size.
    ''' </summary>
    Private Sub dgdImages_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles dgdImages.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then
            ' DataItem is converted implicitly to the document object that the grid was bound to
            ' in PopulateGrid.
            Dim doc As Remoting.cDocument = e.Row.DataItem
            If doc.Images.Count > 0 Then
                Dim strExt As String = doc.Images.Items(0).ImageFormat.Trim.ToLower()
                Select Case strExt
                    Case "pdf", "gif", "png", "jpg", "bmp", "tif", "tiff"
                        Dim strImageURL As String = ResolveUrl("~/showimage.aspx?thumb=1&docid=" & doc.ID.ToString)
                        e.Row.Cells(0).Attributes.Add("onMouseover", "dtt_tip('<img src=\'" & strImageURL & "\'><br /><font size=\'1\'>Size: " & FENRIZA.Shared.Web.WebUtils.EscapeJavascript(doc.GetByteSizeString()) & "</font>');")
                        e.Row.Cells(0).Attributes.Add("onMouseout", "hidedtt_tip();")
                    Case Else
                        e.Row.Cells(0).Attributes.Add("onMouseover", "dtt_tip('Click here to download this file.  Size: (Outlook files see setting ClerksEmailAddressForOutlookAttachments.)" & FENRIZA.Shared.Web.WebUtils.EscapeJavascript(doc.GetByteSizeString()) & "');")
                        e.Row.Cells(0).Attributes.Add("onMouseout", "hidedtt_tip();")
                End Select
                If Not _ControllerParent Is Nothing AndAlso _ControllerParent.Trim.Length > 0 Then
                    '2023.3.4.1
                    If _ControllerParent.ToLower = "account" Then
                        ' Cell 0 carries the view action and cell 4 the delete action; each is
                        ' enabled from the current user's rights.
                        e.Row.Cells(0).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewAccountImages")
                        e.Row.Cells(4).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("DeleteAccountImages")
                    ElseIf _ControllerParent.ToLower = "payment" Then
                        e.Row.Cells(0).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewPaymentImages")
                        e.Row.Cells(4).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("DeleteAccountImages")
                    ElseIf _ControllerParent.ToLower = "return" Then
                        e.Row.Cells(0).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewReturnImages")
                        e.Row.Cells(4).Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("DeleteAccountImages")
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub dgdImages_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles dgdImages.RowDeleting
        ' RowIndex counts rows on the current page, and DataKeys holds that page's DocumentID
        ' values.
        Dim intDocumentID As Integer = dgdImages.DataKeys(e.RowIndex).Value

        Dim DL As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim cDoc As Remoting.cDocument = DL.CF.NewcDocument()
        cDoc.Load(intDocumentID)
        ' Deletes only when Load found a document (ID > 0). The grid is then rebuilt on the same
        ' page with the same sort direction.
        If cDoc.ID > 0 Then
            cDoc.Delete(True)
        End If
        PopulateGrid(dgdImages.PageIndex, True)

    End Sub

    Private Sub dgdImages_Sorting(sender As Object, e As GridViewSortEventArgs) Handles dgdImages.Sorting
        ' Stores the clicked column and passes False, so the direction toggles even when a
        ' different column is chosen.
        GridViewSortExpression = e.SortExpression
        PopulateGrid(dgdImages.PageIndex, False)
    End Sub

    ''' <summary>
    ''' Target of the popup windows' refresh: reloads the grid without changing its page or sort
    ''' direction.
    ''' </summary>
    Private Sub lbRefresh_Click(sender As Object, e As EventArgs) Handles lbRefresh.Click
        PopulateGrid(dgdImages.PageIndex, True)
    End Sub

End Class
