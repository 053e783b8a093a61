Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Conversion
Imports Telerik.Web.UI
Imports System.Web.HttpContext


Partial Public Class ShowImage
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds query string "docid". When it is 0, the documents come from a payment or an account
    ''' instead.
    ''' </summary>
    Private _DocumentID As Integer = 0
    Private _ImageID As Integer = 0

    ''' <summary>
    ''' Requests from non-employees get an empty page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If ExciseWebGlobal.IsEmployee = True Then
            ShowImage()
        End If
    End Sub

    ''' <summary>
    ''' Resolves a document set: a single document when docid is set, otherwise the image documents
    ''' of the "paymentid" payment, otherwise those of the "accountid" account. It writes one PNG
    ''' thumbnail, taken from the first image of the first document that has any images.
    ''' </summary>
    Public Sub ShowImage()
        _DocumentID = CIntFromObj(Request.QueryString("docid"))
        Dim db As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        Dim docs As cDocuments = Nothing

        If _DocumentID = 0 Then
            Dim PayID As Integer = 0
            PayID = CIntFromObj(Request.QueryString("paymentid"))
            If PayID > 0 Then
                Dim p As cPayment = db.CF.NewcPayment()
                p.Load(PayID)
                docs = p.ImageDocuments
            Else
                Dim ActID As Integer = CIntFromObj(Request.QueryString("accountid"))
                Dim a As cAccount = db.CF.NewcAccount()
                a.Load(ActID)
                docs = a.ImageDocuments
            End If
        End If

        ' A positive docid builds the set from that one document. The payment and account lookups
        ' run only when docid is 0.
        If _DocumentID > 0 Then
            docs = New cDocuments(db.DataBase, db.Globals)
            docs.LoadSingleItem(_DocumentID)
        End If

        If docs IsNot Nothing AndAlso docs.Count() > 0 Then
            Dim idx As Integer = 0
            For Each doc As cDocument In docs
                For Each img As cImage In doc.Images
                    Dim fmt As String = img.ImageFormat.ToLower().Trim()
                    fmt = fmt.Replace(".", "")

                    Dim imagetype As String = fmt

                    ' ClearContent drops any buffered page output so that the response body holds
                    ' only the image bytes.
                    Response.ClearContent()
                    Response.AddHeader("content-disposition", "inline; filename=thumb" & doc.ID & "_" & img.ID & ".png")
                    Response.ContentType = "image/png"

                    Dim thumbnailBytes() As Byte = img.GetThumbnailBytes()
                    ' A missing thumbnail, or a failed write, sends the browser to the placeholder
                    ' image instead.
                    If thumbnailBytes IsNot Nothing Then
                        Try
                            Response.OutputStream.Write(thumbnailBytes, 0, thumbnailBytes.Length)
                        Catch ex As Exception
                            Response.Redirect("~/images/thumbnailna.png")
                            Return
                        End Try
                    Else
                        Response.Redirect("~/images/thumbnailna.png")
                        Return
                    End If
                    ' Returning after the first image means each response carries exactly one
                    ' image. Documents with no images are skipped by the outer loop.
                    Return

                Next
            Next
        End If


    End Sub
End Class
