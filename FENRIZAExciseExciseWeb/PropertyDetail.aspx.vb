''' <summary>
''' Backs the page; its Load handler runs no code at all.
''' </summary>
Public Class PropertyDetail
	Inherits System.Web.UI.Page


	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

	End Sub

End Class
