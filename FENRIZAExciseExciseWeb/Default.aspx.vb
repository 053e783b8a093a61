Option Compare Text
Imports System
Imports System.IO
Imports System.Collections
Imports System.Data
Imports System.Data.SqlClient

Imports System.Drawing.Imaging
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Security.Cryptography
Imports System.IO.MemoryStream
Imports System.Math

Imports Aspose.Pdf
Imports Aspose.Pdf.Facades

Imports ABCpdf

Imports FENRIZA.Shared.Web
Imports FENRIZA.WelteZa
Imports System.Runtime.Remoting.Channels
Imports System.Diagnostics.CodeAnalysis
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports System.Web.UI.WebControls.Expressions
Imports FENRIZA.Shared.Web.PropertyDetail
Imports FENRIZALib


''' <summary>
''' Start page for non-employee visitors: it sets the title and theme, sends employees elsewhere,
''' and stores any special-day message for the current date.
''' </summary>
Public Class _Default
    Inherits ExcisePage

    ''' <summary>
    ''' Kept in Session so the message set during Page_Load stays available to later requests in the
    ''' same user session.
    ''' </summary>
    Public Property SpecialDateMessage() As String
        Get
            Return DirectCast(Session("SpecialDateMessage"), String)
        End Get
        Set(ByVal value As String)
            Session("SpecialDateMessage") = value
        End Set
    End Property


#Region "Load Control Type"

    ''' <summary>
    ''' Encodes as UTF-16 little-endian, two bytes per character, so "AB" becomes four bytes.
    ''' </summary>
    Private Function UnicodeStringToBytes(ByVal str As String) As Byte()
        Return System.Text.Encoding.Unicode.GetBytes(str)
    End Function

#End Region


    Protected WithEvents InsertControl1 As InsertControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Page.Title = Settings.CountyName & " - Tourist Development Tax"
        ' The business-tax-only setting overrides the tourist tax title set just above.
        If Settings.BTOnlyNo_R_Returns Then Page.Title = Settings.CountyName & " - Business Tax"

        If IsEmployee() Then

            ' Response.Redirect with one argument ends the response, so employees never reach the
            ' steps below.
            Response.Redirect(ExciseWebGlobal.ProperHomePage())

        End If
        Dim s As String = StringUtils.GetString(Request.QueryString("error"), "")
        If s.Trim() <> "" Then
            ' Any non-blank "error" query value, such as "?error=x", raises an exception to
            ' exercise error handling.
            Throw New ApplicationException("Exception Error Test: " & s)

        End If
        Dim spd As String = String.Empty
        Dim sds As String = String.Empty
        ' Both strings start empty, so their concatenation is empty when the call leaves them
        ' unchanged.
        cHoliday.GetSpecialDayText(DataLayer.DB, DateTime.Now, spd, sds)

        SpecialDateMessage = spd & sds
    End Sub

    ''' <summary>
    '''     Defines what the theme is for the current request
    ''' </summary>
    Protected Sub Page_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        'Initially Theme is set by the value added on the root web.config file, that is, inherited by all other
        'websites.
        Dim _theme As String = Theme
        ' With no session value the web.config theme stays, and a blank session value falls back
        ' to "Generic"; this must run in PreInit, before the theme is applied.
        If Not IsNothing(Session("UserTheme")) Then
            _theme =
                IIf(
                    StringUtils.GetString(Session("UserTheme"), "") = "", "Generic",
                    StringUtils.GetString(Session("UserTheme"), "")).ToString()
        End If
        Theme = _theme
    End Sub

    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent
        ' The argument is ByRef, so the replaced text is written back into the control's content
        ' before it renders.
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)

    End Sub

End Class
