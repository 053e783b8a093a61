Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting

' The site's login rule against the seeded logins (README).
<Collection("Database")>
Public Class LoginTests

    ''' <summary>
    ''' One data layer per test instance, on the shared test database; IsLoginValid is handed this
    ''' instance rather than the site's.
    ''' </summary>
    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    ''' <summary>
    ''' Rows: changing the case of one letter in the password fails, and a taxpayer who signs in
    ''' normally is refused once adminOnly is set.
    ''' </summary>
    <Theory>
    <InlineData("admin", "Admin#2026", False, True)>
    <InlineData("admin", "admin#2026", False, False)>
    <InlineData("taxpayer", "Taxpayer#2026", False, True)>
    <InlineData("taxpayer", "Taxpayer#2026", True, False)>
    <InlineData("nobody", "Admin#2026", False, False)>
    Public Sub IsLoginValid_ChecksPasswordAndStaffOnly(user As String, password As String, adminOnly As Boolean, expected As Boolean)
        Assert.Equal(expected, ExciseWebGlobal.IsLoginValid(user, password, False, _dl, adminOnly))
    End Sub

End Class
