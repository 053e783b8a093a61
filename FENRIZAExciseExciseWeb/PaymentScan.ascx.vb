' Shows scan and view links for one payment record. Page_Load reads PaymentID and ShowScanButton,
' so both must be set before the control loads. A PaymentID of zero or less, or a load that finds
' no record, hides the whole control. The scan link opens ScanWindow.aspx in a popup, and the view
' link points at ShowPDF.aspx and is enabled only when the payment has image documents.
Imports FENRIZA.Shared.Web.WebUtils

Partial Public Class PaymentScan
    Inherits ExciseWebControl

    Private _ShowScanButton As Boolean = False
    Private _PaymentID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If _PaymentID > 0 Then
            Dim DL = ExciseWebGlobal.GetDataLayer()
            Dim oPayment As Remoting.cPayment = DL.CF.NewcPayment
            oPayment.Load(_PaymentID)

            ' An ID of zero or less after Load means no payment record was found.
            If oPayment.ID > 0 Then
                'store in session in case window.open pages crash IIS
                Session("txtReturnToUrl") = HttpContext.Current.Request.Url.ToString
                OpenPopUp(hlScan, Me.ResolveUrl("~/ScanWindow.aspx?type=payment&id=" & _PaymentID), "Scanapayment", 1200, 1200)
                ' NavigateUrl is replaced with # after OpenPopUp, so the link itself stays on the
                ' current page.
                hlScan.NavigateUrl = "#"
                hlView.NavigateUrl = Me.ResolveUrl("~/ShowPDF.aspx?paymentid=" & oPayment.ID)

                If oPayment.ImageDocuments.Count > 0 Then
                    hlView.Text = "View Image"
                    hlView.Enabled = True
                    hlView.Target = "_blank"
                Else
                    hlView.Target = "_blank"
                    hlView.Enabled = False
                    hlView.Text = "No Image"
                End If
            Else
                Me.Visible = False
            End If
        Else
            Me.Visible = False
        End If

        hlScan.Visible = _ShowScanButton
    End Sub


    Public Property PaymentID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(value As Integer)
            _PaymentID = value
        End Set
    End Property

    Public Property ShowScanButton() As Boolean
        Get
            Return _ShowScanButton
        End Get
        Set(ByVal value As Boolean)
            _ShowScanButton = value
        End Set
    End Property
End Class
