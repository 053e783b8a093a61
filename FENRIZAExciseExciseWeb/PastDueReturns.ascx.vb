''' <summary>
''' Shows the returns of one account in a grid. On load it hides itself when no account ID is set.
''' Otherwise it loads the account through the data layer and binds its returns, or, with
''' PastDueOnly set, only those whose Balance is above zero. Each bound row is then rewritten so the
''' return ID becomes a link and the month number becomes a month name. TotalBalance and the link
''' text read the loaded account, so PopulateGrid must run first.
''' </summary>
Public Class PastDueReturns
    Inherits ExciseWebControl


    Private _UserID As Integer
    Private _AccountID As Integer
    Private _PastDueOnly As Boolean
    Private _Account As Remoting.cAccount

#Region "Properties"
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(ByVal Value As Integer)
            _UserID = Value
        End Set
    End Property

    Public ReadOnly Property TotalBalance() As Decimal
        Get
            ' With AccountID 0 the load is skipped and _Account stays Nothing.
            Return _Account.Returns.TotalOutstandingAmountDue
        End Get
    End Property

    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal Value As Integer)
            _AccountID = Value
        End Set
    End Property

    Public Property PastDueOnly() As Boolean
        Get
            Return _PastDueOnly
        End Get
        Set(ByVal Value As Boolean)
            _PastDueOnly = Value
        End Set
    End Property

#End Region


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Zero means no account was set, so nothing is loaded.
        If _AccountID = 0 Then
            Me.Visible = False
        Else
            Me.Visible = True
            PopulateGrid()
        End If
    End Sub

    Public ReadOnly Property RowCount() As Int32
        Get
            Return uwgReturns.Rows.Count
        End Get
    End Property


    Public Sub PopulateGrid()

        Dim odl = ExciseWebGlobal.GetDataLayer()
        _Account = odl.CF.NewcAccount
        _Account.Load(_AccountID)

        With uwgReturns
            ' Columns come from the grid's declared layout, which InitializeRow looks up by key.
            .DisplayLayout.AutoGenerateColumns = False

            .DataSource = _Account.Returns.GetDataViewFiltered(If(_PastDueOnly, "Balance > 0", ""))
            .DataBind()
        End With

    End Sub


    Private Sub uwgReturns_InitializeRow(sender As Object, e As Infragistics.WebUI.UltraWebGrid.RowEventArgs) _
        Handles uwgReturns.InitializeRow

        Dim uc As Infragistics.WebUI.UltraWebGrid.UltraGridCell
        Dim dvReturn As DataRowView = DirectCast(e.Data, DataRowView)

        uc = e.Row.Cells(uwgReturns.Columns.FromKey("ReturnID").Index)
        If uc IsNot Nothing Then
            ' The link's query string uses the row's AccountID and ReturnID. Its text is the ID of
            ' the return that the cell value selects in the loaded account.
            uc.Text = "<a href=""Return.aspx?accountid=" & dvReturn("AccountID").ToString() & "&returnid=" &
                      dvReturn("ReturnID").ToString & """>" & CStr(_Account.Returns(CInt(uc.Value)).ID) & "</a>"
        End If

        uc = e.Row.Cells(uwgReturns.Columns.FromKey("ReturnMonth").Index)
        If uc IsNot Nothing Then
            Dim monthInfo As New System.Globalization.DateTimeFormatInfo
            ' A new DateTimeFormatInfo uses invariant names, so a month value of 3 shows as
            ' "March".
            uc.Text = monthInfo.GetMonthName(CInt(uc.Value))
        End If

    End Sub

End Class
