' An employee-only confirmation page asks whether to create a return period for an account when
' the query string type is "inactive" or "noreturn". Page_Load reads year, month, return type and
' account ID from the query string into fields, then DoInactive or DoNoReturn fills the prompt's
' labels and account link. The Yes handler reloads the account and creates and saves a return only
' when none exists for that year, month and type, then redirects to it. Any other type hides the
' prompt and goes to the account summary, unless an err value is shown.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.DataLayer
Imports FENRIZA.Excise.DataLayer.Globals

Partial Public Class Ask
    Inherits ExciseWeb.ExcisePage

    ''' <summary>
    ''' Refilled from the query string on every request in Page_Load, which runs before the button
    ''' handlers, so btnYes_Click sees the same values the prompt displayed.
    ''' </summary>
    Dim _Type As String = ""
    Dim _Month As Integer = 0
    Dim _Year As Integer = 0
    ''' <summary>
    ''' Return type used when the rt parameter is absent.
    ''' </summary>
    Dim _ReturnType As String = "R"
    Dim _AccountID As Integer = 0

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        _Type = GetString(Request.QueryString("type"), "")
        Dim DoRedirect As Boolean = False

        Select Case _Type.ToLower
            Case "inactive"
                _Year = CIntFromObj(Request.QueryString("year"))
                _Month = CIntFromObj(Request.QueryString("month"))
                _ReturnType = GetString(Request.QueryString("rt"), "R")
                _AccountID = CIntFromObj(Request.QueryString("accountid"))
                DoInactive()
            Case "noreturn"
                _Year = CIntFromObj(Request.QueryString("year"))
                _Month = CIntFromObj(Request.QueryString("month"))
                _ReturnType = GetString(Request.QueryString("rt"), "R")
                _AccountID = CIntFromObj(Request.QueryString("accountid"))
                DoNoReturn()
            Case Else
                pnlYesNo.Visible = False
                DoRedirect = True
        End Select

        ' A shown error wins over the redirect, so an unknown type with an err value leaves only
        ' the error on the page.
        If Request.QueryString("err") IsNot Nothing Then
            divError.InnerText = GetString(Request.QueryString("err"), "")
            divError.Visible = True
        ElseIf DoRedirect Then
            Response.Redirect("~/AccountSummary.aspx")
        End If
    End Sub

    Protected Sub DoInactive()
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        pnlYesNo.Visible = True
        Dim Mnths As New Globalization.DateTimeFormatInfo
        pnlReturnCreate.Visible = True
        ' Without a year greater than zero, the panel shows no period text or account link.
        If _Year > 0 Then
            ' The return type comes straight from the query string, so it is HTML-encoded before
            ' display.
            lblPeriod.Text = Mnths.GetMonthName(_Month) & " " & _Year.ToString & " " & Server.HtmlEncode(_ReturnType)
            Dim acct As cAccount = LoadAccountByAccountID(_AccountID)
            If Not acct Is Nothing Then
                hlAccount.Text = acct.ID.ToString & " - " & acct.Name & " (" & Globals.Lookups.GetDescriptionForCode(acct.Status, "accountstatus") & ")"
                hlAccount.NavigateUrl = Me.ResolveUrl("~/AccountSummary.aspx?id=" & _AccountID.ToString)
                acct.Dispose()
            End If
        End If
    End Sub

    Protected Sub DoNoReturn()
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        pnlReturnCreateConfirm.Visible = True
        pnlYesNo.Visible = True
        Dim Mnths As New Globalization.DateTimeFormatInfo
        pnlReturnCreate.Visible = False
        If _Month = 0 Then
            _Month = Date.Now.Month - 1
            If _Month = 0 Then
                _Month = 12
                If _Year = 0 Then _Year = Date.Now.Year - 1
            End If
        End If
        If _Year = 0 Then _Year = Date.Now.Year
        lblPeriod2.Text = Mnths.GetMonthName(_Month) & " " & _Year.ToString & " " & Server.HtmlEncode(_ReturnType)

        Dim acct As cAccount = LoadAccountByAccountID(_AccountID)
        If Not acct Is Nothing Then
            hlAccount2.Text = acct.ID.ToString & " - " & acct.Name & " (" & Globals.Lookups.GetDescriptionForCode(acct.Status, "accountstatus") & ")"
            hlAccount2.NavigateUrl = Me.ResolveUrl("~/AccountSummary.aspx?id=" & _AccountID.ToString)
            acct.Dispose()
        End If

        ' Shows the description for the requested type, even when the Yes handler may create a
        ' different type.
        lblReturnType.Text = Server.HtmlEncode(Globals.ReturnTypes.DescriptionFor(_ReturnType))
    End Sub

    Private Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        Select Case _Type.ToLower
            Case "inactive"
                'load the account
                Dim acct As cAccount = LoadAccountByAccountID(_AccountID)
                If acct IsNot Nothing Then
                    'Create the period
                    Dim ret As cReturn = acct.Returns.GetReturnByYearMonthType(_Year, _Month, _ReturnType)
                    If (ret Is Nothing) Then
                        ret = acct.Returns.CreateNew
                        ret.AccountID = acct.ID
                        ret.Status = "A"

                        ret.ReturnMonth = _Month
                        ret.ReturnYear = _Year
                        ret.ReturnType = _ReturnType
                        ' Set only after account ID, year and month are filled, because the rate
                        ' is computed from them.
                        ret.TaxRate = CDec(ret.PeriodRate.TaxRatePercentageCustom(ret.AccountID, ret.ReturnYear, ret.ReturnMonth))
                        ret.Save()
                        'redirect to the period page and send the msg
                        Dim NewUrl As String = ret.PeriodHyperlinkURL & "&createnew=1"
                        ret.Dispose()
                        acct.Dispose()
                        Response.Redirect(NewUrl)
                    End If
                    ' Reached when a return for the period already existed.
                    acct.Dispose()
                End If
            Case "noreturn"
                'load the account
                Dim acct As cAccount = LoadAccountByAccountID(_AccountID)
                If acct IsNot Nothing Then
                    'Create the period
                    Dim ret As cReturn = acct.Returns.GetReturnByYearMonthType(_Year, _Month, _ReturnType)
                    If (ret Is Nothing) Then
                        ret = acct.Returns.CreateNew
                        ret.AccountID = acct.ID
                        ret.Status = "A"
                        ret.ReturnMonth = _Month
                        ret.ReturnYear = _Year
                        ' Under this setting and county name check, the new return becomes type LF
                        ' with an LF fee and 100 due, ignoring the requested type, while the
                        ' duplicate lookup above still used the requested type.
                        If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso DataLayer.Settings.CountyName.ToLower.Contains("volusia") Then
                            ret.ReturnType = "LF"
                            ret.Fee1Type = "LF"
                            ret.TotalDue = 100
                        Else
                            ret.ReturnType = _ReturnType
                        End If

                        ret.TaxRate = CDec(ret.PeriodRate.TaxRatePercentageCustom(ret.AccountID, ret.ReturnYear, ret.ReturnMonth))
                        ret.Save()
                        'redirect to the period page and send the msg
                        Dim NewUrl As String = ret.PeriodHyperlinkURL & "&createnew=1"
                        ret.Dispose()
                        acct.Dispose()
                        Response.Redirect(NewUrl)
                    End If
                    acct.Dispose()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Declining creates nothing and sends the user to their home page.
    ''' </summary>
    Private Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        Response.Redirect(ExciseWebGlobal.ProperHomePage)
    End Sub
End Class
