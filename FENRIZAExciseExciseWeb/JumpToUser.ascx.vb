''' <summary>
''' Staff box that jumps to a user by user code: ExciseWebGlobal.GoJumpToAccount with the "u"
''' prefix, which opens the user's accounts or, when no user has that code, the user search.
''' </summary>
Partial Public Class JumpToUser
    Inherits ExciseWebControl

    Protected Sub btnJumpToUser_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnJumpToUser.Click
        ExciseWebGlobal.GoJumpToAccount("u" & txtJumpToUser.Text.Trim)
    End Sub

End Class
