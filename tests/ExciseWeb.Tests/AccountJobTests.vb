Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting
Imports Xunit

' The rule a saved bank account must pass before CheckingAccountEntry stores it, and the parcel a taxpayer picks
' for a rental property in PAODataLookup.
<Collection("Database")>
Public Class AccountJobTests

    ' Nine digits whose 3-7-1 weighted sum is a multiple of ten, or the test number 123456789.
    <Theory>
    <InlineData("111000025", True)>
    <InlineData("021000021", True)>
    <InlineData("123456789", True)>
    <InlineData("111000026", False)>
    <InlineData("11100002", False)>
    <InlineData("11100x025", False)>
    <InlineData("11100002x", False)>
    <InlineData("", False)>
    Public Sub ValidRoutingNumber_ChecksTheChecksum(psRouting As String, pbValid As Boolean)
        Assert.Equal(pbValid, CheckingAccountEntry.ValidRoutingNumber(psRouting))
    End Sub

    ' PAODataLookup.aspx?id=&rpId=, a taxpayer picking a parcel: their own rental property takes it, another
    ' user's keeps its own.
    <Theory>
    <InlineData(True, "PICKED")>
    <InlineData(False, "KEPT")>
    Public Sub PAODataLookup_PickParcel_OnlyForTheTaxpayersOwnProperty(pbOwn As Boolean, psExpected As String)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        SiteRequest.NewContext("PAODataLookup.aspx", dl)
        Try
            Dim mine = NewAccount(dl, "paomine"), theirs = NewAccount(dl, "paotheirs")
            Dim rental As New cRentalProperty(dl.DataBase, dl.Globals) With {.AccountID = If(pbOwn, mine, theirs).AccountID, .ParcelID = "KEPT"}
            rental.Save()
            Dim pao As New cPAOData(dl.DataBase, dl.Globals) With {.FolioNumber = "PICKED"}
            pao.Save()
            ExciseWebGlobal.CurrentUser().UserID = mine.UserID
            ExciseWebGlobal.CurrentUser().PartyID = mine.UserID
            Dim page As New PAODataLookup()
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            GetType(PAODataLookup).GetProperty("txtParcelId", flags).SetValue(page, New Web.UI.WebControls.TextBox())
            GetType(PAODataLookup).GetMethod("LoadRentalPropertyData", flags).Invoke(page, {pao.ID, rental.ID})
            rental.Load(rental.ID)
            Assert.Equal(psExpected, rental.ParcelID)
        Finally
            Web.HttpContext.Current = Nothing
        End Try
    End Sub

    ' Return.aspx's account picker (PropertyAccountPicker), a taxpayer entering another user's account: it is
    ' rejected, and the picker gives the page no account.
    <Fact>
    Public Sub PropertyAccountPicker_AnotherUsersAccount_GivesNoAccount()
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        Dim ctx = SiteRequest.NewContext("Return.aspx", dl)
        Try
            Dim mine = NewAccount(dl, "pickmine"), theirs = NewAccount(dl, "picktheirs")
            dl.CurrentUser.UserID = mine.UserID
            dl.CurrentUser.UserCode = "pickmine"
            ' Signed in: the session's user, with the data layer the site keeps for the session.
            ctx.Cache("DL_" & ctx.Session.SessionID) = dl
            ctx.Session("LoggedInUser") = dl.CurrentUser
            Dim picker As New PropertyAccountPicker() With {.Page = New Web.UI.Page()}
            Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
            ' The markup's controls, fresh, in the picker and in its period picker.
            Dim returnPicker As New ReturnPicker()
            For Each ctl As Object In {picker, returnPicker}
                For Each prop In ctl.GetType().GetProperties(flags).Where(Function(p) p.CanWrite AndAlso GetType(Web.UI.Control).IsAssignableFrom(p.PropertyType))
                    prop.SetValue(ctl, If(prop.PropertyType Is GetType(ReturnPicker), returnPicker, Activator.CreateInstance(prop.PropertyType)))
                Next
            Next
            picker.AccountID = theirs.AccountID
            picker.InitControl()
            Assert.False(picker.ValidCoupon)
            Assert.Equal(0, picker.AccountID)
        Finally
            ctx.Cache.Remove("DL_" & ctx.Session.SessionID)
            Web.HttpContext.Current = Nothing
        End Try
    End Sub

End Class
