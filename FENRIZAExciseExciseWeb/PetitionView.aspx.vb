Option Compare Text
Imports FENRIZALib

''' <summary>
''' The record page List.aspx transfers to on a double-clicked row: PetitionId is the row's first
''' column (the key the list query puts first). It shows that key and links back to the list
''' (Session "LinkBack", set by List.aspx).
''' </summary>
Partial Public Class PetitionView
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If ExciseWebGlobal.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If
        ' List.aspx passes PetitionId twice (the second one empty), so the first value is the key.
        Dim values As String() = Request.QueryString.GetValues("PetitionId")
        If values IsNot Nothing Then lblPetitionID.Text = HttpUtility.HtmlEncode(values(0))
        hlBack.NavigateUrl = StringUtils.GetString(Session("LinkBack"), "~/List.aspx")
    End Sub

End Class
