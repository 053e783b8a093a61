Imports FENRIZA.Excise.Remoting
Imports Xunit

' Accounts and rental properties (EditAccount?AddNew=1), the account summary's limit, saved bank accounts
' (CheckingAccountEntry) and management accounts (SubAccountInfo, ManagedByDetail), through the 001 classes those
' pages call, on a user and accounts each test makes.
<Collection("Database")>
Public Class AccountJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    Private Function NewUser() As cUser
        Dim u As New cUser(_dl.DataBase, _dl.Globals) With {.UserCode = "acct" & Guid.NewGuid.ToString("N").Substring(0, 10), .UserName = "Account Job Test", .RoleID = 3, .Active = True, .UserStatus = "A", .UserType = "Owner", .City = "Example City"}
        u.Save()
        Return u
    End Function

    Private Function NewAccount(pUser As cUser, psName As String) As cAccount
        Dim a As cAccount = _dl.CF.NewcAccount()
        a.Name = psName
        a.UserID = pUser.ID
        a.Status = "A"
        a.PaymentFrequency = "M"
        a.Save()
        Return a
    End Function

    ' As EditAccount?AddNew=1 runs it: a user's first account takes the user's name, later ones start as
    ' "New Account (Edit This)" and are taken again while still unnamed; each comes with one rental property, and the
    ' navigator's Add gives another with the owner's details.
    <Fact>
    Public Sub AddNew_CreatesAccountsWithAPropertyAndReusesTheUnnamedOne()
        Dim user = NewUser()
        Dim ids As New List(Of Integer)
        For i = 1 To 3
            Dim accounts As cAccounts = _dl.CF.NewcAccounts()
            accounts.LoadByUserID(user.ID)
            Dim account = accounts.CreateNew()
            account.CreateDefaultAccountForUser(user)
            ids.Add(account.ID)
        Next
        Dim first = _dl.LoadAccountByAccountID(ids(0))
        Assert.Equal("Account Job Test", first.Name)
        Assert.Equal(1, first.RentalProperties.Count)
        Assert.Equal("New Account (Edit This)", _dl.LoadAccountByAccountID(ids(1)).Name)
        Assert.Equal(ids(1), ids(2))

        Dim second As cRentalProperty = first.CreateNewRentalPropertyForAccount(user)
        Dim reloaded = _dl.LoadAccountByAccountID(first.ID)
        Assert.Equal(2, reloaded.RentalProperties.Count)
        Assert.Equal("Account Job Test", reloaded.RentalProperties(second.ID).OwnerName)
        Assert.Equal("Example City", reloaded.RentalProperties(second.ID).OwnerCity)
    End Sub

    ' The summary shows at most MaxSummaryAccounts accounts (LoadByUserIDLimited) unless ?showall.
    <Theory>
    <InlineData(2, 2)>
    <InlineData(0, 3)>
    Public Sub Summary_LoadsUpToTheLimit(piLimit As Integer, piExpected As Integer)
        Dim user = NewUser()
        For i = 1 To 3
            NewAccount(user, "Summary " & i)
        Next
        Dim accounts As cAccounts = _dl.CF.NewcAccounts()
        Assert.Equal(piExpected, accounts.LoadByUserIDLimited(user.ID, piLimit))
    End Sub

    ' As CheckingAccountEntry saves one: the number goes in encrypted by the server and comes back whole;
    ' only its last four (or XXXX) are kept in the clear.
    <Theory>
    <InlineData("123456789", "6789")>
    <InlineData("12345", "XXXX")>
    Public Sub BankAccount_NumberIsStoredEncrypted(psNumber As String, psPartial As String)
        Dim user = NewUser()
        Dim info As New cAccountInfo(_dl.DataBase, _dl.Globals)
        info.InitNew(user.ID)
        info.BankName = "Test Bank"
        info.ABARouting = "111000025"
        Assert.Equal(1, info.SetEncryptedData(psNumber))

        Dim stored As New cAccountInfo(_dl.DataBase, _dl.Globals)
        stored.Load(info.ID)
        Assert.Equal(psPartial, stored.PartialAccountNumber)
        Assert.Equal(psNumber, stored.GetEncryptedData())
        Dim raw As Object = _dl.DataBase.ExecuteScalar("SELECT AccountNumber FROM tblAccountInfo WHERE AccountInfoID = " & info.ID)
        Assert.NotEqual(psNumber, Text.Encoding.Default.GetString(DirectCast(raw, Byte())))
    End Sub

    ' A deleted (inactive) bank account drops out of the user's list unless all statuses are asked for.
    <Theory>
    <InlineData("A", 1)>
    <InlineData("", 2)>
    Public Sub BankAccounts_ListByStatus(psStatus As String, piExpected As Integer)
        Dim user = NewUser()
        For Each status In {"A", "I"}
            Dim info As New cAccountInfo(_dl.DataBase, _dl.Globals)
            info.InitNew(user.ID)
            info.BankName = "Bank " & status
            info.Status = status
            info.Save()
        Next
        Assert.Equal(piExpected, New cAccountInfos(_dl.DataBase, _dl.Globals).LoadByUserID(user.ID, "", 0, psStatus))
    End Sub

    ' Managed accounts link to their manager both ways; a removed link is gone only once the delete is saved.
    <Fact>
    Public Sub ManagedAccounts_LinkAndRemove()
        Dim user = NewUser()
        Dim manager = NewAccount(user, "Manager")
        manager.HasSubAccounts = True
        manager.Save()
        Dim links As New List(Of cManagedAccount)
        For i = 1 To 2
            Dim managed = NewAccount(user, "Managed " & i)
            Dim link As New cManagedAccount(_dl.DataBase, _dl.Globals) With {.AccountID = managed.ID, .ManagedByAccountId = manager.ID, .Nickname = ""}
            link.Save()
            links.Add(link)
        Next
        Assert.Equal(2, _dl.LoadAccountByAccountID(manager.ID).ManagedAccounts.Count)
        Assert.True(_dl.LoadAccountByAccountID(links(0).AccountID).ManagerAccounts.Contains(manager.ID))

        links(0).Delete()
        Assert.Equal(2, _dl.LoadAccountByAccountID(manager.ID).ManagedAccountTable.Count)
        links(0).Delete(True)
        Assert.Equal(1, _dl.LoadAccountByAccountID(manager.ID).ManagedAccountTable.Count)
    End Sub

    ' A user's delete that is not saved (Delete(False)) keeps the notes tacked on the user; the saved delete removes them.
    <Fact>
    Public Sub UserDelete_NotesGoOnlyWithTheSavedDelete()
        Dim user = NewUser()
        Dim note As New cNote(_dl.DataBase, _dl.Globals) With {.NoteText = "On the user", .NoteLinkTable = user.GetTableName(), .NoteLinkID = user.ID}
        note.Save()
        Dim sCount As String = "SELECT COUNT(*) FROM tblNote WHERE NoteID = " & note.ID
        user.Delete(False)
        Assert.Equal(1, CInt(_dl.DataBase.ExecuteScalar(sCount)))
        user.Delete(True)
        Assert.Equal(0, CInt(_dl.DataBase.ExecuteScalar(sCount)))
    End Sub

End Class
