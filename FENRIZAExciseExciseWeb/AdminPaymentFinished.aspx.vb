' Shows employees a summary of one payment chosen by the "id" query value, with a link to its
' first scanned image. Page_Load parses the id and checks the role, then ShowPaymentInfo fills the
' literal and the hyperlink.
Option Explicit On
Imports System.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Conversion

Public Class AdminPaymentFinished
    Inherits ExcisePage

    Protected WithEvents litPaySummary As Global.System.Web.UI.WebControls.Literal

    Protected WithEvents hlScannedImage As Global.System.Web.UI.WebControls.HyperLink

    Private _PaymentID As Integer

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        With DataLayer

            _PaymentID = CIntFromObj(Request.QueryString("id"))

            ' Anyone who is not an employee is sent to their own home page and sees no payment
            ' data.
            If Not ExciseWebGlobal.IsEmployee() Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage())
                Exit Sub
            End If

            ShowPaymentInfo(_PaymentID)
        End With
    End Sub

    Private Sub ShowPaymentInfo(ByVal piPaymentID As Integer)
        ' Zero means no payment was selected, so no lookup is made.
        If piPaymentID = 0 Then
            litPaySummary.Text = "No Payment Chosen"
        Else
            With ExciseWebGlobal.GetDataLayer()
                Dim loPayment As cPayment = .CF.NewcPayment
                Dim liResult As Integer = loPayment.Load(piPaymentID)
                ' A Load result of 0 is taken to mean the payment was not found.
                If liResult = 0 Then
                    litPaySummary.Text = "Payment ID " + CStr(piPaymentID) + " does not exist."
                Else
                    litPaySummary.Text = loPayment.GetEnglishDescription()
                End If
                If loPayment.ImageDocuments.Count() > 0 Then
                    ' Only the first image document is linked, through ShowPDF.aspx with its ID.
                    ' With no images, the hyperlink keeps its defaults.
                    hlScannedImage.NavigateUrl = "~/ShowPDF.aspx?id=" & CStr(loPayment.ImageDocuments.Items(0).ID)
                    hlScannedImage.Text = "View Image associated with payment"
                End If
            End With
        End If
    End Sub

End Class
