Imports FENRIZA.Excise.Remoting

' A taxpayer of the test's own, with one active monthly account, so the seeded taxpayer's pages stay as they are.
Public Module TestTaxpayers

    Public Function NewAccount(dl As ExciseDataLayer, psPrefix As String) As cAccount
        Dim u As New cUser(dl.DataBase, dl.Globals)
        u.UserCode = psPrefix & Guid.NewGuid().ToString("N").Substring(0, 8)
        u.UserName = psPrefix & " test"
        u.UserType = "Owner"
        u.Save()
        Dim a As cAccount = dl.CF.NewcAccount()
        a.Name = psPrefix & " test " & u.UserCode
        a.UserID = u.UserID
        a.OwnerUserID = u.UserID
        a.Status = "A"
        a.PaymentFrequency = "M"
        a.Save()
        Return a
    End Function

End Module
