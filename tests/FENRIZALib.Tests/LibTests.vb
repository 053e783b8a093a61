Imports Xunit
Imports FENRIZALib
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities

Public Class LibTests

    <Fact>
    Public Sub FieldsCollection_ReplacesTokensAndRoundTripsDelimitedList()
        ' The Decimal 12.5 is written into the text as "12.5". A token with no matching field,
        ' such as %%Other%%, stays in the output untouched.
        Dim fc As New FieldsCollection()
        fc.Add("Name", "Acme")
        fc.Add("Amount", 12.5D)
        Assert.Equal("Dear Acme, you owe 12.5. %%Other%%", fc.DoTextReplacement("Dear %%Name%%, you owe %%Amount%%. %%Other%%"))

        Dim copy As New FieldsCollection()
        ' The same separator must be passed to both ToDelimitedList and FromDelimitedList. Values
        ' come back as text, so the Decimal returns as "12.5".
        copy.FromDelimitedList(fc.ToDelimitedList("||"), "||")
        Assert.Equal(2, copy.Count())
        Assert.Equal("Acme", copy("Name").FieldValue)
        Assert.Equal("12.5", copy("Amount").FieldValue)
    End Sub

    ''' <summary>
    ''' The list holds single numbers and inclusive dash ranges, so 12 falls in 10-15 and 9 does
    ''' not. "*" admits 31, and "0" does not admit 3.
    ''' </summary>
    <Theory>
    <InlineData("1,5,10-15", 5, True)>
    <InlineData("1,5,10-15", 12, True)>
    <InlineData("1,5,10-15", 9, False)>
    <InlineData("*", 31, True)>
    <InlineData("0", 3, False)>
    Public Sub FENRIZAIntRange_IsIn(numbers As String, value As Integer, expected As Boolean)
        Assert.Equal(expected, New FENRIZAIntRange(numbers).IsIn(value))
    End Sub

    <Fact>
    Public Sub Password_HashesMatchKnownVectors()
        ' The second argument is the salt. Both hash methods must keep producing these exact
        ' Base64 strings, so any change to either hashing scheme fails here.
        Dim p As New Password("Passw0rd!", 123456789)
        Assert.Equal("W9W/B6BzZF7dfwaCrhY1F86YNlw=", p.ComputeSaltedHash())
        Assert.Equal("aKUfe7nf3T8KBNujbXDO6JcSHK0WVzD2xOlrAKKMvAM=", p.ComputeSaltedHash_DratarelExcise())
    End Sub

    <Fact>
    Public Sub SecureQueryString_RoundTripsAndRejectsExpiredOrAlteredTokens()
        Dim s As New SecureQueryString()
        s.Add("UserId", "42")
        s("PwdChange") = "true"
        Dim token As String = s.ToString()
        ' Escaping the token changes nothing, so it can go into a query string as it is.
        Assert.Equal(token, Uri.EscapeDataString(token))

        Dim back As New SecureQueryString(token, Date.Now)
        Assert.Equal("42", back("UserId"))
        Assert.Equal("true", back("PwdChange"))

        ' The second constructor argument is the time of the check. Two days later the token is
        ' rejected. So is a copy with a single character swapped between A and B at index 10,
        ' which always differs from the original.
        Assert.ThrowsAny(Of Exception)(Function() New SecureQueryString(token, Date.Now.AddDays(2)))
        Dim altered As String = token.Substring(0, 10) & If(token(10) = "A"c, "B", "A") & token.Substring(11)
        Assert.ThrowsAny(Of Exception)(Function() New SecureQueryString(altered, Date.Now))
    End Sub

    <Fact>
    Public Sub FENRIZARights_GrantsOnlyWhatTheRoleHolds()
        Dim r As New FENRIZARights()
        r.Add("tblAccount", FENRIZARight.PermissionFull)
        r.Add("EditPropertyExpireDate", FENRIZARight.PermissionView)

        ' Right names match without regard to case. PermissionView allows CanView but not
        ' CanAccess, and OnlyCanAccess gives False for a name never added.
        Assert.True(r.CanAccess("TBLACCOUNT"))
        Assert.False(r.CanAccess("EditPropertyExpireDate"))
        Assert.True(r.CanView("EditPropertyExpireDate"))
        Assert.False(r.OnlyCanAccess("Missing"))

        r("tblAccount").NeedAdd()
        ' Indexing a name never added still returns a right object, and its NeedAdd throws a
        ' FENRIZASecurityException that carries that right's name.
        Dim ex = Assert.Throws(Of FENRIZASecurityException)(Sub() r("tblReturn").NeedAdd())
        Assert.Equal("tblReturn", ex.Right.RightName)
    End Sub

End Class
