' Shows the amendment history of one return chosen by the "id" query-string value. Page_Load reads
' the id and either redirects home when it is zero or passes it to DisplayReturnAmendedData. That
' method loads the owning account, finds the return, fills the header and receipt, then adds one
' summary control per snapshot, newest first.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise
Imports FENRIZA.SharedRemoting
Imports FENRIZALib.Conversion

Public Class ReturnHistory
    Inherits ExcisePage

    Dim _ReturnID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        _ReturnID = CIntFromObj(Request.QueryString("id"))

        ' Any id that CIntFromObj turns into 0 sends the visitor to the home page instead of
        ' rendering.
        If _ReturnID = 0 Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            DisplayReturnAmendedData(_ReturnID)
        End If

    End Sub


    Private Sub DisplayReturnAmendedData(ByVal pReturnID As Integer)

        Dim mAccount As cAccount = DataLayer.LoadAccountFromReturnID(pReturnID)
        ' An account ID of 0 means no owning account was found, so the header is hidden and only
        ' the error text shows.
        If mAccount.ID = 0 Then
            pnlHeader.Visible = False
            lblError.Text = "Master Account for Return " & pReturnID & " was not found."
            Exit Sub
        End If

        Dim mReturn As cReturn = mAccount.Returns(pReturnID)
        If mReturn Is Nothing Then
            pnlHeader.Visible = False
            lblError.Text = "Return ID# " & pReturnID & " was not found."
            Exit Sub
        End If

        lblAccountInfo.Text = "#" & mAccount.ID & " - " & mAccount.Name

        hlReturn.Text = mReturn.PeriodInEnglish(False)
        hlReturn.NavigateUrl = mReturn.PeriodHyperlinkURL
        ReturnReceipt1.ReturnID = mReturn.ID
        ReturnReceipt1.PopulateData()

        ' With no snapshots, the error label is made visible without new text, while the receipt
        ' stays filled.
        If mReturn.SnapshotReturns.Count = 0 Then
            lblError.Visible = True
            Exit Sub
        End If

        ' Newest modification comes first.
        mReturn.SnapshotReturns.Sort("ModifyDate DESC")

        Dim i As Integer = 0
        For Each mSS As cSnapshotReturn In mReturn.SnapshotReturns

            Dim mCtl As SnapshotReturnSummary = Me.LoadControl("controls/SnapshotReturnSummary.ascx")

            mCtl.AmendedReturnID = mSS.ID
            mCtl.InitControl(mSS.ID)
            Dim mLiteral As New Literal()
            phAmendedReturns.Controls.Add(mLiteral)
            phAmendedReturns.Controls.Add(mCtl)

            i += 1
            ' A clearing break follows every second summary, so summaries sit in rows of two; with
            ' 5 snapshots, breaks follow the 2nd and 4th.
            If i Mod 2 = 0 Then
                Dim mLiteral2 As New Literal()
                mLiteral2.Text = "<br clear=""all"" />" & vbCrLf
                phAmendedReturns.Controls.Add(mLiteral2)
            End If
        Next

    End Sub

End Class
