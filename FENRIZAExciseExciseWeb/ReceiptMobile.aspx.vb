Imports Infragistics.WebUI.WebDataInput
Imports FENRIZALib

Public Class ReceiptMobile
   Inherits ExcisePage

   Dim _ReceiptID As Int32
   Protected WithEvents ReceiptDisplay1 As ReceiptDisplayMobile
   Protected WithEvents ReceiptFooter As FENRIZA.Shared.Web.InsertControl

   ''' <summary>
   ''' Employees passing a positive UserID set the active admin user. This comes before the async
   ''' check, so it also runs on partial postbacks.
   ''' </summary>
   Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


      If IsEmployee() Then
         Dim EmployeeID As Integer = FENRIZALib.Conversion.CIntFromObj(Me.Request.QueryString("UserID"))
         If EmployeeID > 0 Then
            ExciseWebGlobal.ActiveAdminUserID = EmployeeID
         End If
      End If

      ' Partial postbacks stop here and do not reassign the receipt.
      If System.Web.UI.ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
         Exit Sub
      End If


      Dim DataLayer As FENRIZA.Excise.Remoting.ExciseDataLayer = Me.DataLayer
      If DataLayer.CurrentUser.IsAnon Then
         Response.Redirect(ExciseWebGlobal.ProperHomePage)
         Exit Sub
      End If


      ' The "id" query value picks the payment the receipt control displays.
      _ReceiptID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))

      Me.ReceiptDisplay1.PaymentID = _ReceiptID

   End Sub

   Private Sub ReceiptFooter_PreRenderContent(ByRef psContent As String) Handles ReceiptFooter.PreRenderContent

      ' The footer text passes through the standard text replacement; ByRef hands the result back
      ' to the footer control.
      psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
   End Sub

End Class
