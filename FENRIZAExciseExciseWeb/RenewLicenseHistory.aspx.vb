Imports System.Web.UI.WebControls

Public Class RenewLicenseHistory
    Inherits System.Web.UI.Page
    Private Const cSessionHistoryAccount As String = "sessionHistoryAccount"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            If Not Session(cSessionHistoryAccount) Is Nothing Then
                Me.txtAccountNumber.Text = Session(cSessionHistoryAccount).ToString()
            End If
        End If
    End Sub

    Protected Sub btnFindAccountNumber_Click(sender As Object, e As EventArgs) Handles btnFindAccountNumber.Click
        Dim sSQL As String
        Dim oRs As DataSet

        If Not Page.IsPostBack Then Exit Sub

        Session(cSessionHistoryAccount) = Me.txtAccountNumber.Text

        Dim accountId As Integer
        If Not Integer.TryParse(Me.txtAccountNumber.Text.Trim(), accountId) Then Exit Sub

        sSQL = "
             select cast(returnyear as varchar)  + ' - ' + returntype + ' - TotalDue:'+ cast(isnull(totaldue,0) as varchar) + ' - TotalPaid:' + cast(isnull(totalpaid,0) as varchar)
             + ' - Fee1:' +  cast(isnull(Fee1Amount,0) as varchar)  + ' - Fee2:' +  cast(isnull(Fee2Amount,0) as varchar) + ' - Fee3:' + cast(isnull(Fee3Amount,0) as varchar) + ' - Fee4:' +
             cast(isnull(Fee4Amount,0) as varchar)
             + ' - Penalty:' +  cast(isnull(Penalty,0) as varchar) + ' - Interest:' + cast(isnull(interest,0) as varchar) + ' - DueDate:' +  cast(isnull(BTReturnDueDate,0) as varchar) + ' - BTLincenseYearMultipler:' +   cast(isnull(BTLincenseYearMultipler,0) as varchar)
			 + ' - FirstRentalDateActivity:' + cast(isnull(a.FirstRentalDateActivity,0) as varchar) +
             + ' - Status:' + tblReturn.status as LineText, a.AccountID, ReturnID, returnyear
            -- select * 
			from tblAccount a (nolock)
            inner join  tblReturn  
			on a.AccountID = tblReturn.AccountID
            where ReturnType in ('LE', 'LF')
            and a.accountid = __accountid__
            order by  returnyear desc , ReturnType desc , ReturnMonth
            ".Replace("__accountid__", accountId.ToString())


        oRs = ExciseWebGlobal.GetDataLayer().DataBase.GetDataSet(sSQL, False)


        Me.Repeater1.DataSource = oRs.Tables(0)
        Me.Repeater1.DataBind()

    End Sub

    Private Sub Repeater1_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles Repeater1.ItemDataBound
        If e.Item.DataItem Is Nothing Then Exit Sub
    End Sub
End Class
