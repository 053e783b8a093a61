' Lets the user choose a return period, an account and, optionally, a return type. The type
' dropdown is shown and filled only when the "typeselector" query parameter is true. AU and AU2
' types are removed for users without the CreateAUReturns right. The account combo box loads
' matches on demand by account-ID prefix. _AccountID reads either the typed text or the selected
' value.
Option Compare Text

Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports Telerik.Web.UI

Partial Public Class ReturnPeriodSelection
    Inherits ExciseWebControl

    ''' <summary>
    ''' Set nowhere in the shown code; _AccountID reads the combo box instead.
    ''' </summary>
    Dim _Account As Integer

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim bShowReturnTypes As Boolean = CBoolFromObj(Request.QueryString.Get("typeselector"))

            lblType.Visible = bShowReturnTypes
            ddlReturnType.Visible = bShowReturnTypes

            If bShowReturnTypes Then
                PopulateDropDown()
            End If

        Catch ex As Exception
            ' Load errors are logged and swallowed, so the control still renders with the dropdown
            ' possibly empty.
            ExciseWebGlobal.LogException(ex, "Error Loading return types", TraceEventType.Error)
        End Try


    End Sub

    Protected Sub PopulateDropDown()
        ' An already filled list is left alone, so repeated calls do not rebind it and discard the
        ' current selection.
        If ddlReturnType.Items.Count > 0 Then
            Return
        End If


        Dim eDataLayer As ExciseDataLayer = DataLayer

        ddlReturnType.Items.Clear()
        ddlReturnType.DataSource = Globals.ReturnTypes
        ddlReturnType.DataTextField = "Description"
        ddlReturnType.DataValueField = "ReturnTypeKey"
        ddlReturnType.SelectedValue = Nothing
        ddlReturnType.DataBind()

        'Remove the AU Item if this user does not have the can create AU Return Right
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") Then
            'Find the AU Index
            Dim lAURemoveIndex As Integer = -1
            ' Exits at the first match, so only one AU entry is removed; the AU2 search runs on
            ' the list after that removal.
            For i = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(i).Value.ToUpper = "AU" Then
                    lAURemoveIndex = i
                    Exit For
                End If
            Next
            If lAURemoveIndex >= 0 Then
                ddlReturnType.Items.RemoveAt(lAURemoveIndex)
            End If

            'Find the AU2 Index
            Dim lAU2RemoveIndex As Integer = -1
            For i = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(i).Value.ToUpper = "AU2" Then
                    lAU2RemoveIndex = i
                    Exit For
                End If
            Next
            If lAU2RemoveIndex >= 0 Then
                ddlReturnType.Items.RemoveAt(lAU2RemoveIndex)
            End If

        End If

    End Sub

    Public Property _ReturnType() As String
        Get
            Return StringUtils.GetString(ddlReturnType.SelectedValue, "")
        End Get
        Set(ByVal Value As String)
            ' The list is filled first so the assigned value can match an item.
            If (ddlReturnType.Items.Count = 0) Then
                PopulateDropDown()
            End If
            ddlReturnType.SelectedValue = Value
        End Set
    End Property

    Public Property _Year() As Integer
        Get
            Return MonthYearPicker1.CurrentYear
        End Get
        Set(ByVal Value As Integer)
            MonthYearPicker1.CurrentYear = Value
        End Set
    End Property

    Public Property _Month() As Integer
        Get
            Return MonthYearPicker1.CurrentMonth
        End Get
        Set(ByVal Value As Integer)
            MonthYearPicker1.CurrentMonth = Value
        End Set
    End Property

    Public Property _AccountID() As Integer
        Get

            ' Typed text that converts to a nonzero integer wins; otherwise the selected item's
            ' value is used, and 0 means no account.
            Dim lProfile As Integer = CIntFromObj(rcboAllAccounts.Text())
            If lProfile = 0 Then
                lProfile = CIntFromObj(rcboAllAccounts.SelectedValue)
            End If

            Return lProfile

        End Get
        Set(ByVal value As Integer)
            ' Only the text is set, which the getter reads back before the selected value.
            rcboAllAccounts.Text = value.ToString()

        End Set
    End Property

    Private Sub rcboAllAccounts_ItemsRequested(o As Object, e As Telerik.Web.UI.RadComboBoxItemsRequestedEventArgs) Handles rcboAllAccounts.ItemsRequested
        Dim oTable As DataTable = Nothing
        Try
            oTable = LoadAllAccounts(e.Text)
        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "Error Loading dynamic data for   accounts", TraceEventType.Warning)
            e.Message = "Error Loading Data: " & ex.Message
            ' Returns before binding, so the combo box keeps its previous items and shows the
            ' error message.
            Return
        End Try

        If oTable.Rows.Count() = 0 Then
            e.Message = "No Accounts Found"
        Else
            e.Message = ""
        End If


        rcboAllAccounts.DataSource = oTable
        rcboAllAccounts.DataBind()
    End Sub

    Private Function LoadAllAccounts(ByVal psFilter As String) As DataTable

        Dim lSQL As String = "SELECT AccountID, Name FROM tblAccount WITH(NOLOCK) "

        ' An empty filter returns every account; otherwise it matches IDs starting with the typed
        ' text, so "12" matches 12, 120 and 1234.
        If psFilter <> String.Empty Then
            lSQL &= " WHERE AccountID Like '" & psFilter.Replace("'", "''") & "%'"
        End If

        Dim lOrderBy As String = "Name"
        ' Results are sorted by name even though matching is on the ID.
        lSQL &= " ORDER BY " & lOrderBy

        Dim eDataLayer As ExciseDataLayer = DataLayer
        Return eDataLayer.DataBase.GetDataSet(lSQL, False).Tables(0)

    End Function
End Class
