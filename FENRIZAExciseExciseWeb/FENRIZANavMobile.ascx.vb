' A pager-style navigation bar for stepping through a numbered set of items. The active and total
' counts are kept in label text rather than in fields. Each button click builds a FENRIZANavEvent
' with prior and new indices and raises an event for the host page. For next and previous, the
' control updates ActiveItem itself unless a handler sets Cancel. For add and delete, any index
' change is left to the host. PreRender runs after the click handlers and enables or disables the
' previous and next buttons from the final counts.
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
Imports FENRIZA.Shared.Web
Imports FENRIZALib.Conversion

Partial Class FENRIZANavMobile
    Inherits ExciseWebControl


#Region "Nav Events"
    ''' <summary>
    ''' Event data shared by all four events; only the next and previous handlers read Cancel back
    ''' after raising.
    ''' </summary>
    Public Class FENRIZANavEvent
        Inherits EventArgs

        Public Cancel As Boolean = False
        Public PriorItemIndex As Integer = 0
        Public NewItemIndex As Integer = 0
    End Class
    Public Event NextItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event PrevItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event AddItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event DeleteItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
#End Region

#Region "Define Properties of user control"

    ''' <summary>
    ''' Re-parsed from the label on every read through CIntFromObj, so the value is whatever the
    ''' label currently shows.
    ''' </summary>
    Public Property TotalItems() As Integer
        Get
            Return CIntFromObj(lblTotalItems.Text)
        End Get
        Set(ByVal Value As Integer)
            lblTotalItems.Text = Value.ToString
        End Set
    End Property

    Public Property ActiveItem() As Integer
        Get
            Return CIntFromObj(lblActiveItem.Text)
        End Get
        Set(ByVal Value As Integer)
            lblActiveItem.Text = Value.ToString
        End Set
    End Property

    ''' <summary>
    ''' The auto-property's backing field _ItemTypeName is read directly in Page_Load to build the
    ''' tooltips.
    ''' </summary>
    Public Property ItemTypeName() As String = "Item"

    Public Property DeleteConfirmMessage() As String = "Are you sure you wish to delete?"

#End Region

#Region "UI Actions"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        btnPrev.ToolTip = "Go to the previous " & _ItemTypeName
        btnNext.ToolTip = "Go the the next " & _ItemTypeName
        btnAdd.ToolTip = "Add a new " & _ItemTypeName
        btnDelete.ToolTip = "Delete this " & _ItemTypeName

        WebUtils.DisableButtonOnClick(btnPrev, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnNext, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnAdd, "Please Wait...", "")

        ' Add and delete enablement follows the current user's rights and is reapplied on every
        ' load.
        btnAdd.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateProperties")
        btnDelete.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("DeleteProperties")

    End Sub

    Protected Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim cle As New FENRIZANavEvent
        cle.NewItemIndex = ActiveItem
        cle.PriorItemIndex = ActiveItem

        RaiseEvent AddItem(Me, cle)
    End Sub

    Protected Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim cle As New FENRIZANavEvent

        Dim NewIndex As Integer = ActiveItem + 1
        ' Clamps at the last item: with ActiveItem 5 and TotalItems 5, NewIndex stays 5 and the
        ' event still fires with NewItemIndex equal to PriorItemIndex.
        If NewIndex > TotalItems Then
            NewIndex = TotalItems
        End If

        cle.NewItemIndex = NewIndex
        cle.PriorItemIndex = ActiveItem

        RaiseEvent NextItem(Me, cle)

        ' A handler that sets Cancel keeps the current item displayed.
        If Not cle.Cancel Then
            ActiveItem = NewIndex
        End If

    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click


        Dim cle As New FENRIZANavEvent
        cle.NewItemIndex = ActiveItem
        cle.PriorItemIndex = ActiveItem

        ' ActiveItem is not changed here, so the handler must adjust ActiveItem and TotalItems
        ' after a delete.
        RaiseEvent DeleteItem(Me, cle)

    End Sub

    Private Sub lblPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrev.Click

        Dim cle As New FENRIZANavEvent

        Dim NewIndex As Integer = ActiveItem - 1
        ' Clamps at the first item: ActiveItem 1 with 3 items gives 1, and with no items gives 0.
        If NewIndex < 1 Then
            If TotalItems > 0 Then
                NewIndex = 1
            Else
                NewIndex = 0
            End If
        End If

        cle.NewItemIndex = NewIndex
        cle.PriorItemIndex = ActiveItem

        RaiseEvent PrevItem(Me, cle)

        If Not cle.Cancel Then
            ActiveItem = NewIndex
        End If

    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        btnNext.Enabled = True
        btnPrev.Enabled = True

        ' At the last item, and when both counts are 0, Next is disabled.
        If ActiveItem = TotalItems Then
            btnNext.Enabled = False
        End If

        If ActiveItem <= 1 Then
            btnPrev.Enabled = False
        End If

        ' Attached on every render, so DeleteConfirmMessage can be set at any point before
        ' PreRender.
        FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(btnDelete, _DeleteConfirmMessage)

    End Sub
#End Region

    ''' <summary>
    ''' Shows or hides the whole table cell holding the add button, not just the button.
    ''' </summary>
    Public Property AddVisible() As Boolean
        Get
            Return tblcolAdd.Visible
        End Get
        Set(ByVal value As Boolean)
            tblcolAdd.Visible = value
        End Set
    End Property

    Public Property DeleteVisible() As Boolean
        Get
            Return tblcolDelete.Visible
        End Get
        Set(ByVal value As Boolean)
            tblcolDelete.Visible = value
        End Set
    End Property

End Class
