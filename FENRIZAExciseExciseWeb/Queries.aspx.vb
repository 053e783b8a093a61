' Backs the page with strict typing enforced and a Load handler that does nothing.
Option Explicit On
Option Strict On

Imports FENRIZA.Shared.LogUtility


Public Class Queries
	Inherits System.Web.UI.Page

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
	End Sub

End Class
