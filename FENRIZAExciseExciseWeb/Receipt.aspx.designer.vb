Option Strict On
Option Explicit On


Partial Public Class Receipt

	'''<summary>
	'''ReceiptDisplay1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents ReceiptDisplay1 As Global.FENRIZA.Excise.ExciseWeb.ReceiptDisplay

	'''<summary>
	'''ReceiptFooter control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents ReceiptFooter As Global.FENRIZA.Shared.Web.InsertControl

	'''<summary>
	'''JumpToAccount1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents JumpToAccount1 As Global.FENRIZA.Excise.ExciseWeb.JumpToAccount

	'''<summary>
	'''SimpleNoteEditor1 control.
	'''</summary>
	'''<remarks>
	'''Auto-generated field.
	'''To modify move field declaration from designer file to code-behind file.
	'''</remarks>
	Protected WithEvents SimpleNoteEditor1 As Global.FENRIZA.Excise.ExciseWeb.SimpleNoteEditor
End Class
