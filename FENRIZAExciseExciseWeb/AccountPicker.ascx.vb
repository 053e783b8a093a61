' Lets a user pick an account from a drop-down combo and hands the chosen account to the host
' page. The combo is filled with every loaded account when it asks for its data source, showing
' the account number, name and contact. When the Add button is clicked, the selected ID is read
' back, that account is loaded and its financials recalculated, and AccountPicked is raised with
' it.
Imports FENRIZA.Excise.Remoting

Public Class AccountPicker
    Inherits ExciseWebControl


#Region " Web Form Designer Generated Code "

    Public Event AccountPicked As AccountPickedEventHandler
    Public Delegate Sub AccountPickedEventHandler(ByVal pAccount As FENRIZA.Excise.Remoting.cAccount)
    ''' <summary>
    ''' Hiding the button removes the only path in this control that raises AccountPicked.
    ''' </summary>
    Property ShowGoButton() As Boolean
        Get
            Return btnAdd.Visible
        End Get
        Set(ByVal Value As Boolean)
            btnAdd.Visible = Value
        End Set
    End Property

    Property Text() As String
        Get
            Return lblText.Text
        End Get
        Set(ByVal Value As String)
            lblText.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the combo's selected value, so setting it preselects an account by ID.
    ''' </summary>
    Property AccountID() As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(wcboAccountPicker.DataValue)
        End Get
        Set(ByVal Value As Integer)
            wcboAccountPicker.DataValue = Value
        End Set
    End Property

    Property MainLabel() As System.Web.UI.WebControls.Label
        Get
            Return lblText
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Label)
            lblText = Value
        End Set
    End Property


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#End Region

    ''' <summary>
    ''' Loads the full account list each time the combo requests data.
    ''' </summary>
    Private Sub wcboAccountPicker_InitializeDataSource(ByVal sender As Object, ByVal e As Infragistics.WebUI.WebCombo.WebComboEventArgs) Handles wcboAccountPicker.InitializeDataSource
        Dim dlr As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accts As cAccounts = dlr.CF.NewcAccounts()
        accts.Load()
        Me.wcboAccountPicker.DataSource = accts

        Me.wcboAccountPicker.DropDownLayout.AutoGenerateColumns = False
        Me.wcboAccountPicker.Columns.Clear()
        Me.wcboAccountPicker.DropDownLayout.AllowSorting = Infragistics.WebUI.UltraWebGrid.AllowSorting.OnClient

        Dim col As Infragistics.WebUI.UltraWebGrid.UltraGridColumn

        col = Me.wcboAccountPicker.Columns(Me.wcboAccountPicker.Columns.Add("AccountID", "TID Acct#"))
        col.BaseColumnName = "AccountID"

        col = Me.wcboAccountPicker.Columns(Me.wcboAccountPicker.Columns.Add("Name", "Name"))
        col.BaseColumnName = "Name"

        col = Me.wcboAccountPicker.Columns(Me.wcboAccountPicker.Columns.Add("NoticeContact", "Contact"))
        col.BaseColumnName = "NoticeContact"

        ' Using AccountID for both text and value means the closed combo shows the account number
        ' and DataValue yields the ID.
        Me.wcboAccountPicker.DataTextField = "AccountID"
        Me.wcboAccountPicker.DataValueField = "AccountID"


        Me.wcboAccountPicker.DataBind()

    End Sub

    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
        Dim dlr As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        Dim acct As cAccount = dlr.CF.NewcAccount()
        Dim acctID As Integer = FENRIZALib.Conversion.CIntFromObj(wcboAccountPicker.DataValue)
        ' An ID of zero is taken as no selection, so no event is raised.
        If acctID <> 0 Then
            acct.Load(acctID)
            ' Financials are recalculated before raising, so handlers get up-to-date figures.
            acct.RecalculateFinancials()
            RaiseEvent AccountPicked(acct)
        End If
    End Sub
End Class
