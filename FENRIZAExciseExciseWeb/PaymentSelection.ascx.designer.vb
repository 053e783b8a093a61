	
Partial Public Class PaymentSelection
	
	''' <summary>
	''' trPayType control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents trPayType As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' ddlPaymentType control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Public WithEvents ddlPaymentType As Global.System.Web.UI.WebControls.DropDownList
	
	''' <summary>
	''' trACHAccountRow control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents trACHAccountRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' ddlAchAccounts control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents ddlAchAccounts As Global.System.Web.UI.WebControls.DropDownList
	
	''' <summary>
	''' RadDatePicker1 control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents RadDatePicker1 As Global.Telerik.Web.UI.RadDatePicker
	
	''' <summary>
	''' trPostedDate control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Public WithEvents trPostedDate As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' lblPostmarkDate control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents lblPostmarkDate As Global.System.Web.UI.WebControls.Label
	
	''' <summary>
	''' wdcPostedPaymentDate control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents wdcPostedPaymentDate As Global.Infragistics.WebUI.WebSchedule.WebDateChooser
	
	''' <summary>
	''' btnPostmarkReset control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents btnPostmarkReset As Global.System.Web.UI.WebControls.Button
	
	''' <summary>
	''' trPayAmount control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Public WithEvents trPayAmount As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' wcureditAmount control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents wcureditAmount As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
	
	''' <summary>
	''' hlPayAll control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents hlPayAll As Global.System.Web.UI.WebControls.HyperLink
	
	''' <summary>
	''' trAppliedAmountOverShort control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Public WithEvents trAppliedAmountOverShort As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' lblOverShortApplied control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents lblOverShortApplied As Global.System.Web.UI.WebControls.Label
	
	''' <summary>
	''' trRefNum control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Public WithEvents trRefNum As Global.System.Web.UI.HtmlControls.HtmlTableRow
	
	''' <summary>
	''' txtRefNum control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents txtRefNum As Global.System.Web.UI.WebControls.TextBox
	
	''' <summary>
	''' btnApply control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents btnApply As Global.System.Web.UI.WebControls.Button
	
	''' <summary>
	''' btnScan control.
	''' </summary>
	''' <remarks>
	''' Auto-generated field.
	''' To modify move field declaration from designer file to code-behind file.
	''' </remarks>
	Protected WithEvents btnScan As Global.System.Web.UI.WebControls.Button
End Class
