Imports System.Data.SqlClient
Imports System.Web
Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting

' Renewing a business-tax licence. The fee lines cLicense works out for RenewLicense.aspx from the
' RDC department, classification and tier-fee tables, and the payment it writes, on rows made here.
<Collection("Database")>
Public Class RenewLicenseJobTests

    ''' <summary>
    ''' Five hex characters of a fresh GUID, fixed for the class's lifetime, appended to every code
    ''' inserted here so that rows of one run never share codes with earlier runs or with seeded
    ''' codes such as RENT and APT.
    ''' </summary>
    Private Shared ReadOnly Tag As String = Guid.NewGuid.ToString("N").Substring(0, 5)
    ''' <summary>
    ''' Shared, so the fee tables are made once for the class and every test reuses the same IDs;
    ''' the Database collection keeps these tests from running in parallel with each other.
    ''' </summary>
    Private Shared _Made As Boolean
    ''' <summary>
    ''' Identity values of the rows MakeFeeTables inserts; they are 0 until it has run, and the
    ''' tests read them only inside WithSite, which runs it first.
    ''' </summary>
    Private Shared _Rental, _Hazard, _SmallClass, _MidClass, _LargeClass, _Exemption As Integer

    Private Shared Function Insert(psSql As String, ParamArray pValues() As Object) As Integer
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(psSql & "; SELECT CAST(SCOPE_IDENTITY() AS int)", cn)
                For i = 0 To pValues.Length - 1
                    ' A Nothing argument becomes DBNull, because a parameter whose value is
                    ' Nothing counts as not supplied and the command would fail instead of writing
                    ' NULL.
                    cmd.Parameters.AddWithValue("@p" & i, If(pValues(i), DBNull.Value))
                Next
                Return CInt(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reads the first column of the first row on a fresh connection; unlike Insert, arguments are
    ''' bound as given, and the result is Nothing when no row matches, so callers convert it with
    ''' CInt, CDec or CStr.
    ''' </summary>
    Private Shared Function Scalar(psSql As String, ParamArray pValues() As Object) As Object
        Using cn As New SqlConnection(DatabaseFixture.ConnectionString)
            cn.Open()
            Using cmd As New SqlCommand(psSql, cn)
                For i = 0 To pValues.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, pValues(i))
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ' A rental department priced by tiers with a base fee of 10 (small: 50 up to 5 units, 90 up to 10; mid: 90 up
    ' to 10, 150 up to 25; large: per unit, 8 up to 20, 7 up to 50), a hazardous flat 41, and a 100% exemption.
    Private Shared Sub MakeFeeTables()
        ' Only the first call inserts anything.
        If _Made Then Return
        ' Departments come first because each classification row stores its department's identity
        ' as RDCDepartmentId.
        _Rental = Insert("INSERT INTO tblRDCDepartment (Code, Description, Active, FeeAmount, RatePerUnit, RateType, BaseFee) VALUES (@p0, 'Rental', 1, 0, 0, 'Tiered Flat', 10)", "R" & Tag)
        ' The hazardous department has a Flat Rate of 41 and no classification; the fee theory
        ' expects this 41 even under a 100% exemption.
        _Hazard = Insert("INSERT INTO tblRDCDepartment (Code, Description, Active, FeeAmount, RatePerUnit, RateType, BaseFee) VALUES (@p0, 'Hazardous Waste', 1, 41, 0, 'Flat Rate', 0)", "H" & Tag)
        _SmallClass = Insert("INSERT INTO tblRDCClassification (RDCDepartmentId, Code, Description, Acitve, OverrideDepartmentFeeActive, OverrideFlatRate, OverrideRatePerUnit, OverrideRateType, OverrideBaseFee) VALUES (@p0, @p1, 'Small', 1, 0, 0, 0, '', 0)", _Rental, "S" & Tag)
        _MidClass = Insert("INSERT INTO tblRDCClassification (RDCDepartmentId, Code, Description, Acitve, OverrideDepartmentFeeActive, OverrideFlatRate, OverrideRatePerUnit, OverrideRateType, OverrideBaseFee) VALUES (@p0, @p1, 'Mid', 1, 0, 0, 0, '', 0)", _Rental, "M" & Tag)
        ' Only the large class turns its override on, with Tiered Per Unit, so its tier amounts
        ' are multiplied by units while small and mid keep the department's Tiered Flat pricing.
        _LargeClass = Insert("INSERT INTO tblRDCClassification (RDCDepartmentId, Code, Description, Acitve, OverrideDepartmentFeeActive, OverrideFlatRate, OverrideRatePerUnit, OverrideRateType, OverrideBaseFee) VALUES (@p0, @p1, 'Large', 1, 1, 0, 0, 'Tiered Per Unit', 0)", _Rental, "L" & Tag)
        ' Each triple is a classification code prefix, the unit ceiling of the tier and its fee. A
        ' tier's Code is the same string as its classification's Code (prefix plus Tag), the only
        ' value tying the two rows together here.
        For Each tier In {({"S", 5, 50}), ({"S", 10, 90}), ({"M", 10, 90}), ({"M", 25, 150}), ({"L", 20, 8}), ({"L", 50, 7})}
            Insert("INSERT INTO tblRDCDepartmentTierFee (Code, Description, Active, NumberOfUnits, FeeAmount) VALUES (@p0, 'tier', 1, @p1, @p2)", tier(0) & Tag, tier(1), tier(2))
        Next
        ' Exemption row with a 100% discount; NewAccount links it through
        ' tblAccount.BtExemptionId, while GetLicenseFeeDollars gets its percentage directly.
        _Exemption = Insert("INSERT INTO tblBtExemption (Active, Code, Descrption, DiscountPercent) VALUES (1, @p0, 'Non-profit', 100)", "E" & Tag)
        ' Set only after every insert has succeeded, so a failure part-way makes the next test
        ' insert again.
        _Made = True
    End Sub

    ''' <summary>
    ''' Makes an owner user through cUser.Save, then a bare tblAccount row for that user, and
    ''' returns the account as DataLayerHelper.GetAccount loads it; tests pass 0 for an account
    ''' without an exemption.
    ''' </summary>
    Private Shared Function NewAccount(piExemption As Integer) As cAccount
        Dim dl = ExciseWebGlobal.GetDataLayer()
        ' The random suffix keeps UserCode unique across tests and runs.
        Dim u As New cUser(dl.DataBase, dl.Globals) With {.UserCode = "licence" & Guid.NewGuid.ToString("N").Substring(0, 10), .UserName = "Licence Test", .RoleID = 3, .Active = True, .UserStatus = "A", .UserType = "Owner"}
        u.Save()
        Return DataLayerHelper.GetAccount(Insert("INSERT INTO tblAccount (UserID, Name, Status, BtExemptionId) VALUES (@p0, 'Licence Test', 'A', @p1)", u.UserID, piExemption))
    End Function

    ''' <summary>
    ''' Inserts an active property for the account and returns its ID; department, classification
    ''' and unit count decide its fee, and its begin date is the one the penalty-date theory's first
    ''' row maps to 2026-09-30.
    ''' </summary>
    Private Shared Function AddProperty(pAccount As cAccount, piDepartment As Integer, piClass As Integer, piUnits As Integer) As Integer
        Return Insert("INSERT INTO tblRentalProperty (AccountID, RentalPropertyName, Status, NumberUnits, RDCDepartmentId, RDCClassificationId, RDCLicenseBeginDate, CreateDate) VALUES (@p0, 'Property', 'A', @p1, @p2, @p3, '2025-11-01', '2025-11-01')", pAccount.AccountID, piUnits, piDepartment, piClass)
    End Function

    ' The licence year 2026 return; its AsOfDate stands for "today" in the penalty (20% from 2026-12-01).
    Private Shared Function AddLicenseReturn(pAccount As cAccount, pdTotalDue As Decimal) As Integer
        ' @p1 fills TotalTaxDue, TotalDue and Balance, so the return starts wholly unpaid with
        ' TotalPaid 0 and status A; ReturnType LF matches the fee type the tests ask for.
        Return Insert("INSERT INTO tblReturn (AccountID, ReturnType, ReturnSource, ReturnYear, ReturnMonth, Status, TotalTaxDue, TotalDue, Balance, TotalPaid, BTLincenseYearMultipler, AsOfDate) VALUES (@p0, 'LF', 'U', 2026, 9, 'A', @p1, @p1, @p1, 0, 1, '2026-12-14')", pAccount.AccountID, pdTotalDue)
    End Function

    ' A request with a session, and the data layer the site keeps for it (ExciseWebGlobal.GetDataLayer), licences on.
    Private Shared Sub WithSite(pAction As Action)
        ' A fresh data layer per test on the Default settings group, so the EnableLicenses change
        ' below stays with this test's request.
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        SiteRequest.NewContext("RenewLicense.aspx", dl)
        ' Set after NewContext, on the same instance handed to it.
        dl.Settings.EnableLicenses = True
        Try
            ' Inside the Try, so the request is cleared even when making the tables or the test
            ' body throws.
            MakeFeeTables()
            pAction()
        Finally
            ' Clears the request so that a later test on the same thread does not pick up this
            ' session or data layer.
            HttpContext.Current = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub RenewLicense_SeveralPropertiesInTiers_FeesPenaltyAndPayment()
        WithSite(
            Sub()
                Dim account = NewAccount(0)
                ' Small 4 and small 2 units fall in the 5-unit tier, mid 12 in the 25-unit tier
                ' and large 30 in the 50-unit tier; the fees total 60 + 60 + 160 + 220 = 500, the
                ' amount given to the return below.
                AddProperty(account, _Rental, _SmallClass, 4)
                AddProperty(account, _Rental, _MidClass, 12)
                AddProperty(account, _Rental, _LargeClass, 30)
                AddProperty(account, _Rental, _SmallClass, 2)
                Dim iReturn = AddLicenseReturn(account, 500)

                ' The fees are sorted before comparing, so the assertion does not depend on the
                ' order of the lines.
                Dim lines = New cLicense().PendingLicenseByAccountidListWithFeesCurrent(ExciseWebGlobal.GetDataLayer(), account.UserID, "LF", False, True)
                ' (50 + 10) twice (two properties of one classification), (150 + 10), (30 * 7 + 10), and 20% of each as
                ' penalty two months after 2026-09-30.
                Assert.Equal({60D, 60D, 160D, 220D}, lines.Select(Function(x) x.FeeAmount).OrderBy(Function(x) x).ToArray())
                ' 20% of the 500 of fees.
                Assert.Equal(100D, lines.Sum(Function(x) x.Penalty))

                ' Pays the lines just computed, penalty included, and returns the new payment's
                ' ID: 500 of fees plus 100 of penalty gives 600.
                Dim iPayment = cLicense.MakeLicensePayment(New CreditCardAdditionalInfo With {.HowToMakePayment = "CASH", .sbReceiptComment = New Text.StringBuilder()}, account.AccountID, lines)
                Assert.Equal(600D, CDec(Scalar("SELECT PaymentAmount FROM tblPayment WHERE PaymentID = @p0", iPayment)))
                ' The return's status moves from A to P, and its TotalPaid reaches 600 although
                ' TotalDue was 500, the penalty being paid with the fees.
                Assert.Equal("P", CStr(Scalar("SELECT Status FROM tblReturn WHERE ReturnID = @p0", iReturn)))
                Assert.Equal(600D, CDec(Scalar("SELECT TotalPaid FROM tblReturn WHERE ReturnID = @p0", iReturn)))
            End Sub)
    End Sub

    ' RenewLicense.aspx's lines on the seeded licence setup (fee type LF, department RENT, classification APT and its
    ' tiers): 4 units are 50 and 8 units 90, each with the base fee of 10, named by the LF fee type.
    <Fact>
    Public Sub RenewLicense_SeededSetup_LinesFromItsTiers()
        WithSite(
            Sub()
                ' Seeded rows are found by code, so the test holds whatever IDs the seed gave
                ' them.
                Dim iDepartment = CInt(Scalar("SELECT RDCDepartmentId FROM tblRDCDepartment WHERE Code = @p0", "RENT"))
                Dim iClass = CInt(Scalar("SELECT RDCClassificationId FROM tblRDCClassification WHERE Code = @p0", "APT"))
                Dim account = NewAccount(0)
                AddProperty(account, iDepartment, iClass, 4)
                AddProperty(account, iDepartment, iClass, 8)
                AddLicenseReturn(account, 50)

                ' The page object is created without running its page life cycle; only its
                ' candidate lookup is called.
                Dim lines = New RenewLicense().GetCandidatesForNewLicense(account.UserID, ExciseWebGlobal.GetDataLayer(), "LF", True, 0)
                Assert.Equal({60D, 100D}, lines.Select(Function(x) x.FeeAmount).OrderBy(Function(x) x).ToArray())
                Assert.All(lines, Sub(x) Assert.Equal("Business tax licence fee", x.FeeDescription))
            End Sub)
    End Sub

    ''' <summary>
    ''' Traces: small 4 units is in the 5-unit tier, 50 + 10 = 60; 7 units in the 10-unit tier, 90 +
    ''' 10 = 100; 11 units is above every small tier, leaving only the base fee 10; 4 units with a
    ''' 15% exemption give 60 * 0.85 = 51 and with 100% give 0; the hazardous flat 41 is not
    ''' reduced.
    ''' </summary>
    <Theory>
    <InlineData("small", 4, 0, 60)>
    <InlineData("small", 7, 0, 100)>
    <InlineData("small", 11, 0, 10)>
    <InlineData("large", 30, 0, 220)>
    <InlineData("small", 4, 15, 51)>
    <InlineData("small", 4, 100, 0)>
    <InlineData("hazard", 1, 100, 41)>
    Public Sub GetLicenseFeeDollars_TierBaseFeeAndExemption(psKind As String, piUnits As Integer, pdExemption As Decimal, pdExpected As Decimal)
        WithSite(
            Sub()
                Dim dl = ExciseWebGlobal.GetDataLayer()
                ' The property and the return are built in memory and never saved; only their
                ' fields feed the fee.
                Dim rp As New cRentalProperty(dl.DataBase, dl.Globals) With {.NumberUnits = piUnits, .RDCLicenseBeginDate = New Date(2025, 11, 1)}
                rp.RDCDepartmentId = If(psKind = "hazard", _Hazard, _Rental)
                ' The hazardous property gets no classification (0); the mid class is priced only
                ' in the renewal fact above.
                rp.RDCClassificationId = If(psKind = "small", _SmallClass, If(psKind = "large", _LargeClass, 0))
                Dim r As New cReturn(dl.DataBase, dl.Globals) With {.ReturnYear = 2026, .BTLincenseYearMultipler = 1}
                ' Receivers for the method's remaining parameters; the test checks only the
                ' returned amount.
                Dim sFee As String = "", iDept As Integer, iClass As Integer
                Assert.Equal(pdExpected, cLicense.GetLicenseFeeDollars(pdExemption, rp, r, sFee, iDept, iClass))
            End Sub)
    End Sub

    ''' <summary>
    ''' Rows: no exemption is not exempt; an exemption with only a rental property is; the same
    ''' exemption no longer counts once the account also has a hazardous property.
    ''' </summary>
    <Theory>
    <InlineData(False, False, False)>
    <InlineData(True, False, True)>
    <InlineData(True, True, False)>
    Public Sub IsAccountExempt_ExemptionUnlessHazardous(pbExemption As Boolean, pbHazardous As Boolean, pbExpected As Boolean)
        WithSite(
            Sub()
                Dim account = NewAccount(If(pbExemption, _Exemption, 0))
                AddProperty(account, _Rental, _SmallClass, 2)
                If pbHazardous Then AddProperty(account, _Hazard, 0, 1)
                ' The account is loaded again after the properties are inserted rather than
                ' reusing the object from NewAccount.
                Assert.Equal(pbExpected, cLicense.IsAccountExempt(DataLayerHelper.GetAccount(account.AccountID)))
            End Sub)
    End Sub

    ''' <summary>
    ''' The rows follow a fiscal year ending on 30 September: a November 2025 begin gives 2026-09-30
    ''' and a mid-September 2025 begin gives 2025-09-30. A November 2019 begin would give 2020-09-30
    ''' by that rule but is expected at 2021-09-30, the floor the test name refers to.
    ''' </summary>
    <Theory>
    <InlineData("2025-11-01", "2026-09-30")>
    <InlineData("2025-09-15", "2025-09-30")>
    <InlineData("2019-11-10", "2021-09-30")>
    Public Sub GetPenaltyBeginDate_EndOfFirstFiscalYearNotBeforeLaunch(psBegin As String, psExpected As String)
        WithSite(
            Sub()
                Dim account = NewAccount(0)
                Dim ls As New cLicenseStatus With {.Accountid = account.AccountID, .LicenseBeginDate = Date.Parse(psBegin)}
                ' 2026 is the licence year, as in AddLicenseReturn.
                Assert.Equal(Date.Parse(psExpected), cLicense.GetPenaltyBeginDate(ls, 2026))
            End Sub)
    End Sub

    ' The first renewal paid that archives its licence details (RenewLicense.aspx): no archive group yet, so the
    ' youngest group is 0.
    <Fact>
    Public Sub SelectYoungestGroupID_NoGroupYet_IsZero()
        ' Starts at -1, so the assertion fails if the lambda never assigns it instead of passing
        ' on the default 0.
        Dim iGroup As Integer = -1
        ' The key carries Tag, so no row from another test or run can match it.
        WithSite(Sub() iGroup = DataLayerHelper.SelectYoungestGrouptID("tblLicenseStatusDetail", 0, "NoGroupYet" & Tag))
        Assert.Equal(0, iGroup)
    End Sub

End Class
