' Sets the source of pdfframe from the query string: a nonzero id shows ShowPDF.aspx for that id.
' The anonymous-user redirect is checked only when id is zero, and then a ViewType of return loads
' NewReturn.aspx for the given accountid.
Option Compare Text
Option Explicit On
Option Strict On

Imports System.Web.UI

Public Class PDFView
    Inherits System.Web.UI.Page

    Private _ViewType As String
    Private _ImageID As Int32
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        _ViewType = FENRIZALib.StringUtils.GetString(Request.QueryString("ViewType"), "")
        Dim DL = ExciseWebGlobal.GetDataLayer()
        _ImageID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
        If _ImageID <> 0 Then
            pdfframe.Attributes("src") = "ShowPDF.aspx?ID=" & _ImageID.ToString
        Else
            If DL.CurrentUser.IsAnon() Then Response.Redirect("~/default.aspx")
            ' Option Compare Text makes this comparison case-insensitive, so RETURN or Return also
            ' matches.
            If _ViewType = "return" Then
                Dim accountid = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("accountid"))
                pdfframe.Attributes("src") = "NewReturn.aspx?accountid=" & accountid.ToString
            End If
        End If
    End Sub

End Class
