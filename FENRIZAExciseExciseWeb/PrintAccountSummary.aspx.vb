' Renders a printable summary of an account's outstanding excise returns, and only employees can
' see it. Page_Load checks the caller, parses the accountid query value and passes it to
' DisplayOutstandingReturns. That function loads the account and recalculates each active return
' as of the data layer's current date. It then adds a receipt control for each submitted, unpaid
' return with a positive balance. Receipts are grouped three per printed page by inserting
' page-break panels, and a trailing break is dropped.
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports ExciseWebGlobal = FENRIZA.Excise.ExciseWeb.ExciseWebGlobal
Partial Public Class PrintAccountSummary
    Inherits ExcisePage

    ''' <summary>
    ''' Page Load Event Handler
    ''' </summary>
    ''' <param name="sender">Object calling the Event</param>
    ''' <param name="e">EventArgs of the sender</param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Non-employees are sent to the home page, and Redirect ends the response by default, so
        ' nothing below runs for them.
        If Not Me.IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            Dim accountid As Integer = -1
            ' A missing or non-numeric accountid, or a False result from
            ' DisplayOutstandingReturns, sends the caller to the home page.
            If Not Integer.TryParse(Request.QueryString("accountid"), accountid) Or
                    Not DisplayOutstandingReturns(accountid) Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage)
            End If
            ' Only the presence of the autoprint key matters; its value is never read.
            If Not Request.QueryString("autoprint") Is Nothing Then
                Dim body As HtmlGenericControl = Me.Page.FindControl("PageBody")
                ' If the page has no PageBody control, the print hook is skipped rather than
                ' failing.
                If Not body Is Nothing Then
                    body.Attributes.Add("onload", "window.print();")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up all outstanding returns for the account.
    ''' </summary>
    Private Function DisplayOutstandingReturns(ByVal accountId As Integer) As Boolean
        Dim DL As ExciseDataLayer = Me.DataLayer
        Dim _account As cAccount = DL.CF.NewcAccount
        _account.Load(accountId)

        ' Balances are computed as of this date, not the wall-clock time used for the generated
        ' stamp.
        Dim AsOfDate As Date = DL.CurrentDate

        ' The generated stamp uses FENRIZATime, while balances use the data layer's date.
        Dim gendate As Date = FENRIZATime.Now
        lblFormGenerated.Text = _
            "Form Generated on " & gendate.ToShortDateString & _
            " " & gendate.ToShortTimeString & _
            " " & System.TimeZone.CurrentTimeZone.StandardName
        SingleAccountReturnInformationTable.Visible = True


        lblAccountName.Text = _account.Name
        lblAccountNumber.Text = Convert.ToString(_account.AccountID)
        lblAccountStatus.Text = StringUtils.WebString(_account.GlobalClass.Lookups.GetDescriptionForObject(_account.Status, _account.FieldAttributes("Status")), "&#160;")

        ' Each printed page holds three receipts; this counts down the slots left on the current
        ' page.
        Dim numberReturnsOnThisPage As Integer = 3
        Dim pageBreakCounter As Integer = 0
        Dim loopCounter As Integer = 0
        If Not _account Is Nothing Then
            numberReturnsOnThisPage = 3
            pageBreakCounter = 0
            loopCounter = _account.Returns.Count
            Dim ras As ReturnAccountSummaryReceipt = Nothing
            Dim eAccountReceiptPageBreak As Panel = Nothing
            Dim lblPageBreak As Label = Nothing
            For Each _return As cReturn In _account.Returns
                If _return.IsActive Then
                    ' The as-of date is set first so the recalculations that follow can use it.
                    _return.AsOfDate = AsOfDate
                    _return.CalcFromExemptandGross()
                    _return.RecalcBalance()

                    If Not _return.IsPaidOff AndAlso _return.Balance > 0 And _return.IsSubmitted Then
                        ras = Me.LoadControl("Controls/ReturnAccountSummaryReceipt.ascx")
                        ras.ReturnID = _return.ID
                        phReturns.Controls.Add(ras)
                        numberReturnsOnThisPage -= 1

                        ' Example: after the third qualifying receipt the count reaches 0, so a
                        ' break panel is added and the count resets to 3; seven receipts print as
                        ' 3, break, 3, break, 1.
                        If pageBreakCounter < loopCounter AndAlso Not (numberReturnsOnThisPage > 0) Then
                            eAccountReceiptPageBreak = New Panel()
                            lblPageBreak = New Label()
                            lblPageBreak.ID = String.Format("PageBreakLabel_{0}", pageBreakCounter)
                            lblPageBreak.Text = "-"
                            lblPageBreak.Style.Add("visibility", "hidden")
                            eAccountReceiptPageBreak.Controls.Add(lblPageBreak)
                            eAccountReceiptPageBreak.ID = String.Format("PageBreakPanel_{0}", pageBreakCounter)
                            ' The CSS page-break-before rule starts the receipts that follow on a
                            ' new printed page.
                            eAccountReceiptPageBreak.Style.Add("page-break-before", "always")
                            phReturns.Controls.Add(eAccountReceiptPageBreak)
                            numberReturnsOnThisPage = 3
                        End If
                    End If
                End If

                ' This advances for every return, active or not, so each break panel's ID suffix
                ' is unique within the placeholder.
                pageBreakCounter += 1

            Next
        Else
            Return False
        End If

        ' When the number of qualifying receipts is an exact multiple of three, the last control
        ' is a break panel; removing it keeps the printout from ending with a page break.
        If phReturns.Controls.Count > 0 AndAlso Not String.IsNullOrEmpty(phReturns.Controls(phReturns.Controls.Count - 1).ID) AndAlso phReturns.Controls(phReturns.Controls.Count() - 1).ID.StartsWith("PageBreakPanel_") Then
            phReturns.Controls.RemoveAt(phReturns.Controls.Count - 1)
        End If

        ' False is returned only from the Nothing check above.
        Return True
    End Function

End Class
