Option Compare Text
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Staff list of letters (tblCorrespondence): for one account (?accountid), for the accounts of
''' one user (?userid), or all letters. Each letter opens in EditCorrespondence; the listed IDs go
''' into Session("cor") for ShowLabels.
''' </summary>
Partial Public Class Correspondence
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only employees with the ViewCorrespondence right may see the list. Everyone else is sent
        ' to their home page.
        If Not IsEmployee() OrElse Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewCorrespondence") Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        Dim nAccountID As Integer = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("accountid"))
        Dim nUserID As Integer = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("userid"))
        Dim tLetters As New cCorrespondences(DataLayer.DataBase, Globals)
        Dim sSQL As String = "SELECT " & tLetters.GetCSVListofDBFields & " FROM tblCorrespondence WITH(NOLOCK)"
        ' An account ID wins over a user ID: when both are given, only the account filter goes
        ' into the WHERE clause. With neither, every letter is listed.
        If nAccountID > 0 Then
            sSQL &= " WHERE AccountID = @AccountID"
        ElseIf nUserID > 0 Then
            sSQL &= " WHERE AccountID IN (SELECT AccountID FROM tblAccount WITH(NOLOCK) WHERE UserID = @UserID)"
        End If
        ' Letters are ordered newest first by descending CorrespondenceID.
        Dim cmd As Common.DbCommand = DataLayer.DataBase.GetCommand(sSQL & " ORDER BY CorrespondenceID DESC")
        If nAccountID > 0 Then cmd.Parameters.Add(DataLayer.DataBase.Param("@AccountID", nAccountID))
        If nUserID > 0 Then cmd.Parameters.Add(DataLayer.DataBase.Param("@UserID", nUserID))
        tLetters.Load(cmd)

        Dim lIDs As New List(Of String)
        For Each tLetter As cCorrespondence In tLetters
            lIDs.Add(tLetter.CorrespondenceID.ToString)
        Next
        ' The listed IDs are stored comma-joined, as "12,9,4" for three letters, or as an empty
        ' string when there are none.
        Session("cor") = String.Join(",", lIDs)

        lblAccount.Text = If(nAccountID > 0, "Account# " & nAccountID, If(nUserID > 0, "User# " & nUserID, "All accounts"))
        hlNewLetter.NavigateUrl = "~/SendLetter.aspx?accountid=" & nAccountID
        hlNewLetter.Visible = nAccountID > 0
        hlLabels.NavigateUrl = "~/ShowLabels.aspx"
        ' The labels link needs at least one listed letter, a non-blank label report file and the
        ' CreateLabel right.
        hlLabels.Visible = lIDs.Count > 0 AndAlso Settings.LabelReportFile.Trim <> "" AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateLabel")

        gvLetters.DataSource = tLetters
        gvLetters.DataBind()
    End Sub

End Class
