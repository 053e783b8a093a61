Imports FENRIZA.Excise.Remoting

''' <summary>
''' Read-only page of PaySimple log data.
''' </summary>
Public Class PaySimpleHistory
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Each call opens its own connection from the data layer.
        lblPriority.Text = cPaySimpleLog.LoadHighRisk(ExciseWebGlobal.GetDataLayer().GetConnection())
        ' cPaySimpleLog fills GridView1 directly.
        cPaySimpleLog.LoadGrid(ExciseWebGlobal.GetDataLayer().GetConnection(), Me.GridView1)
    End Sub

End Class
