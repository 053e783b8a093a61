' Implements a record navigation bar with previous, next, add and delete buttons. The current
' position and the item count are kept only as the text of two labels. Each click packs the prior
' and proposed index into a FENRIZANavEvent and raises the matching event to the host. For next
' and previous, the control then stores the new index unless a handler set Cancel. Page_Load sets
' tooltips and button rights, and the click handlers then run before Page_PreRender, so prev/next
' enabling reflects the position after any move.
Option Strict On
Option Explicit On
Imports FENRIZA.Shared.Web
Imports FENRIZALib.Conversion


Partial Public Class FENRIZANav
    Inherits ExciseWebControl


    Public Class FENRIZANavEvent
        Inherits System.EventArgs
        ''' <summary>
        ''' NextItem and PrevItem handlers set this to stop the control from storing the new index;
        ''' the add and delete clicks never read it.
        ''' </summary>
        Public Cancel As Boolean = False
        Public PriorItemIndex As Integer = 0
        Public NewItemIndex As Integer = 0
    End Class


    Public Event NextItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event PrevItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event AddItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)
    Public Event DeleteItem(ByVal sender As Object, ByVal e As FENRIZANavEvent)

    Private _DeleteConfirmMessage As String = "Are you sure you wish to delete?"
    Private _ItemTypeName As String = "Item"


    Public Property ItemTypeName() As String
        Get
            Return _ItemTypeName
        End Get
        Set(ByVal Value As String)
            _ItemTypeName = Value

        End Set
    End Property
    Public Property DeleteConfirmMessage() As String
        Get
            Return _DeleteConfirmMessage
        End Get
        Set(ByVal Value As String)
            _DeleteConfirmMessage = Value

        End Set
    End Property
    ''' <summary>
    ''' Shows or hides the table cell holding the add button, separately from btnAdd.Visible, which
    ''' Page_Load may also set.
    ''' </summary>
    Public Property AddVisible() As Boolean
        Get
            Return tblcolAdd.Visible
        End Get
        Set(ByVal Value As Boolean)
            tblcolAdd.Visible = Value
        End Set
    End Property
    Public Property DeleteVisible() As Boolean
        Get
            Return tblcolDelete.Visible
        End Get
        Set(ByVal Value As Boolean)
            tblcolDelete.Visible = Value
        End Set
    End Property



    ''' <summary>
    ''' The count lives in label text and is parsed back through CIntFromObj on every read.
    ''' </summary>
    Public Property TotalItems() As Integer
        Get
            Return CIntFromObj(lblTotalItems.Text)
        End Get
        Set(ByVal Value As Integer)
            lblTotalItems.Text = Value.ToString
        End Set

    End Property

    ''' <summary>
    ''' Position of the current item, counted from 1, also held as label text; the previous-click
    ''' logic uses 0 when TotalItems is 0.
    ''' </summary>
    Public Property ActiveItem() As Integer
        Get
            Return CIntFromObj(lblActiveItem.Text)
        End Get
        Set(ByVal Value As Integer)
            lblActiveItem.Text = Value.ToString
        End Set

    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        btnPrev.ToolTip = "Go to the previous " & _ItemTypeName
        btnNext.ToolTip = "Go the the next " & _ItemTypeName
        btnAdd.ToolTip = "Add a new " & _ItemTypeName
        btnDelete.ToolTip = "Delete this " & _ItemTypeName


        WebUtils.DisableButtonOnClick(btnPrev, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnNext, "Please Wait...", "")



        ' Non-employees passing the management/owner edit check get Add shown and Delete hidden;
        ' everyone else gets Add and Delete enabled from the CreateProperties and DeleteProperties
        ' rights, with visibility left as it was.
        If Not (IsEmployee()) AndAlso (RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "")) Then
            btnAdd.Enabled = True
            btnAdd.Visible = True
            btnDelete.Enabled = False
            btnDelete.Visible = False
        Else
            btnAdd.Enabled = (ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateProperties"))
            btnDelete.Enabled = (ExciseWebGlobal.CurrentUser.Rights.CanAccess("DeleteProperties"))
        End If
        ' Greys Delete whichever branch disabled it; the color is not reset when Delete is
        ' enabled.
        If btnDelete.Enabled = False Then
            btnDelete.BackColor = Drawing.Color.LightGray
        End If

    End Sub

    Protected Sub btnAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim oEventArgs As FENRIZANavEvent

        oEventArgs = New FENRIZANavEvent

        ' Add and delete report the current index as both prior and new and leave ActiveItem
        ' unchanged, so any repositioning is up to the handler.
        oEventArgs.NewItemIndex = ActiveItem
        oEventArgs.PriorItemIndex = ActiveItem

        RaiseEvent AddItem(Me, oEventArgs)
    End Sub

    Protected Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Dim oEventArgs As FENRIZANavEvent
        Dim iNewIndex As Integer

        oEventArgs = New FENRIZANavEvent

        ' E.g. ActiveItem 5 of TotalItems 5 gives 6, which is clamped back to 5, so Next at the
        ' last item proposes no move.
        iNewIndex = Me.ActiveItem + 1
        If iNewIndex > Me.TotalItems Then
            iNewIndex = Me.TotalItems
        End If

        oEventArgs.NewItemIndex = iNewIndex
        oEventArgs.PriorItemIndex = Me.ActiveItem

        RaiseEvent NextItem(Me, oEventArgs)
        ' ActiveItem is written only after every handler has run, so handlers still read the old
        ' index.
        If oEventArgs.Cancel = False Then
            Me.ActiveItem = iNewIndex
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        Dim oEventArgs As FENRIZANavEvent
        oEventArgs = New FENRIZANavEvent

        oEventArgs.NewItemIndex = Me.ActiveItem
        oEventArgs.PriorItemIndex = Me.ActiveItem
        RaiseEvent DeleteItem(Me, oEventArgs)
    End Sub

    Private Sub lblPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        Dim oEventArgs As FENRIZANavEvent
        Dim iNewIndex As Integer

        oEventArgs = New FENRIZANavEvent

        ' E.g. ActiveItem 1 gives 0, which is raised to 1 when items exist; with TotalItems 0 it
        ' stays 0.
        iNewIndex = Me.ActiveItem - 1
        If iNewIndex < 1 Then
            If Me.TotalItems > 0 Then
                iNewIndex = 1
            Else
                iNewIndex = 0
            End If

        End If

        oEventArgs.NewItemIndex = iNewIndex
        oEventArgs.PriorItemIndex = Me.ActiveItem


        RaiseEvent PrevItem(Me, oEventArgs)
        If oEventArgs.Cancel = False Then
            Me.ActiveItem = iNewIndex
        End If
    End Sub


    Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        btnNext.Enabled = True
        btnPrev.Enabled = True

        ' This is an equality test, so with 0 of 0 Next is disabled too, and so is Prev below.
        If Me.ActiveItem = Me.TotalItems Then
            btnNext.Enabled = False
        End If


        If Me.ActiveItem <= 1 Then
            btnPrev.Enabled = False
        End If

        ' The confirm prompt is attached at render time, so a DeleteConfirmMessage set any time
        ' before PreRender is used for this response.
        WebUtils.AddConfirmToControl(Me.btnDelete, _DeleteConfirmMessage)
    End Sub

End Class
