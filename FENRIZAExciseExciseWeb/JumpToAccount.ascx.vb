''' <summary>
''' Staff box that jumps to an account (or any code the master's jump box takes, such as
''' acct/mm/yyyy) through ExciseWebGlobal.GoJumpToAccount.
''' </summary>
Partial Public Class JumpToAccount
    Inherits ExciseWebControl

    Protected Sub btnJumpToAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnJumpToAccount.Click
        ExciseWebGlobal.GoJumpToAccount(txtJumpToAccount.Text.Trim)
    End Sub

End Class
