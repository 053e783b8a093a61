' Shows a collapsible HTML table of the returns with a positive balance on one user's accounts,
' optionally leaving out one account. Page_Load settles which user to show and calls PopulateData.
' PopulateData loads the accounts, writes the header and the table, appends one row per return
' through AddReturnEntry and registers the client toggle script. The control hides itself when
' there is no user or when no row was written.
Partial Public Class UserOutstandingBalancesBox
    Inherits ExciseWebControl

    Private _AccountExclude As Integer = 0
    Private _UserID As Integer = 0
    Private _ShowEnteredList As Boolean = False


    Public Property AccountExclude() As Integer
        Get
            Return _AccountExclude
        End Get
        Set
            _AccountExclude = Value
        End Set
    End Property

    Public Property ShowEnteredList() As Boolean
        Get
            Return _ShowEnteredList
        End Get
        Set
            _ShowEnteredList = Value
        End Set
    End Property

    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set
            _UserID = Value
        End Set
    End Property


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' In entered-list mode the active admin user replaces any UserID set by the page.
        If _ShowEnteredList Then _UserID = ActiveAdminUserID
        If _UserID = 0 Then
            Visible = False
        Else
            Visible = True
            PopulateData()
        End If
    End Sub

    Public Sub PopulateData()
        Dim dl As Remoting.ExciseDataLayer
        dl = GetDataLayer()
        Dim oAccounts As Remoting.cAccounts = dl.CF.NewcAccounts
        oAccounts.LoadByUserID(_UserID)
        Dim sbRet As New Text.StringBuilder
        ' Deriving the table ID from ClientID keeps it unique per instance, so each header toggles
        ' only its own table.
        Dim sCntrlID As String = Me.ClientID + "_box"
        spanHeader.Attributes.Add("onClick", "toggleid('" + sCntrlID + "');")
        spanHeader.Attributes.Add("style", "cursor:hand; cursor:pointer;")
        ' Both header texts HTML-encode the user name because InnerHtml is written as raw markup.
        If Not _ShowEnteredList Then
            spanHeader.InnerHtml = "Other Accounts Outstanding under " + System.Web.HttpUtility.HtmlEncode(oAccounts.GlobalClass.Users(_UserID).UserName)
        Else
            spanHeader.InnerHtml = "Entered Returns for " + System.Web.HttpUtility.HtmlEncode(oAccounts.GlobalClass.Users(_UserID).UserName)
        End If
        sbRet.Append("<table class=""returnboxtable"" style=""display: block;"" CellSpacing=""0"" id=""" + sCntrlID + """>" + vbNewLine)
        Dim oAcct As Remoting.cAccount
        Dim oRet As Remoting.cReturn
        Dim iCount As Integer = 0
        ' Rows are added only when ShowEnteredList is off; otherwise iCount stays 0 and the
        ' control is hidden at the end.
        If Not _ShowEnteredList Then
            For Each oAcct In oAccounts
                ' With the default AccountExclude of 0, every account is listed unless one has ID
                ' 0.
                If oAcct.ID <> _AccountExclude Then
                    For Each oRet In oAcct.Returns
                        ' Only returns owing money are listed; zero and negative balances are
                        ' skipped.
                        If oRet.Balance > 0 Then
                            AddReturnEntry(oAcct, oRet.ReturnID, sbRet)
                            iCount += 1
                        End If
                    Next
                End If
            Next
        Else

        End If
        sbRet.Append("</TABLE>")
        litData.Text = sbRet.ToString

        'Start function to Toggle visibility
        Dim sScript As String = _
                    "<SCRIPT>function toggleid(cid)" + System.Environment.NewLine + _
                    "{" + System.Environment.NewLine + _
                                    vbTab + "document.getElementById(cid).style.display=(document.getElementById(cid).style.display!=""block"")? ""block"" : ""none""" + System.Environment.NewLine + _
                    "}</SCRIPT>"
        ' Registering under the fixed key "toggleid" emits the script once per page, even when
        ' several instances of this control are present.
        Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "toggleid", sScript)
        'End Function to Toggle Visibility

        If iCount = 0 Then Visible = False
    End Sub

    Public Sub AddReturnEntry(ByVal pAccount As Remoting.cAccount, ByVal pReturnID As Integer, ByRef psbRet As System.Text.StringBuilder)
        Dim oRet As Remoting.cReturn = pAccount.Returns(pReturnID)
        ' A newly constructed DateTimeFormatInfo uses the invariant culture, so month names come
        ' out in English whatever the request culture is.
        Dim df As New System.Globalization.DateTimeFormatInfo()

        psbRet.Append(" <TR>" + vbNewLine)
        psbRet.Append("  <TD>" + vbNewLine)
        psbRet.Append("   <a href=""" + System.Web.HttpUtility.HtmlAttributeEncode(oRet.PeriodHyperlinkURL) + """>" + System.Web.HttpUtility.HtmlEncode(pAccount.Name) + " (" & pAccount.ID & ")</a>" + vbNewLine)
        psbRet.Append("  </TD>" + vbNewLine)

        psbRet.Append("  <TD>" + vbNewLine)
        ' GetMonthName expects ReturnMonth in the range 1 to 12; for example, 3 gives "March".
        psbRet.Append("  " & df.GetMonthName(oRet.ReturnMonth) & " " + oRet.ReturnYear.ToString + vbNewLine)
        psbRet.Append("  </TD>" + vbNewLine)

        psbRet.Append("  <TD>" + vbNewLine)
        ' The custom format gives, for example, 1234.5 as "$1234.50", with no thousands separator.
        psbRet.Append("  " & oRet.Balance.ToString("$0.00") + vbNewLine)
        psbRet.Append("  </TD>" + vbNewLine)

        psbRet.Append(" </TR>" + vbNewLine)

    End Sub
End Class
