' Builds the list of license fee lines an account owes on its license returns, prices each line
' from its rental property's department or classification rates, adds late penalties, and records
' payment of those lines against the returns. PendingLicenseByAccountidListWithFeesCurrent picks
' an account and its returns and crosses every return with every active rental property, pricing
' each line through GetLicenseFeeDollars and GetLicensePenalty. MakeLicensePayment takes such a
' list, writes the fee buckets onto each return through PayLFReturn, and then books one payment
' through CreateLicensePaymentDbEntries. The remaining methods read saved lines back from the
' detail and snapshot tables, or push recomputed totals onto returns. Several calculations also
' save rental properties and returns as they go, and Option Compare Text makes every plain = and
' <> string test here case-insensitive.
Option Compare Text
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext
Imports FENRIZA.Excise.Remoting

''' <summary>
''' The class holds no fields, so its instance methods share no state between calls. Every helper
''' reaches the database either through DataLayerHelper or through the data layer returned by
''' ExciseWebGlobal.GetDataLayer.
''' </summary>
Public Class cLicense



    ''' <summary>
    ''' An account counts as exempt only when it has an exemption id above zero and none of its
    ''' active rental properties with a department is hazardous. For example, an account with
    ''' exemption 3 and one active property described as hazardous returns False, while the same
    ''' account with only non-hazardous properties returns True. Both lookups run for every property
    ''' before the status and department tests are applied.
    ''' </summary>
    Public Shared Function IsAccountExempt(ByVal account As cAccount) As Boolean
        If account.BtExemptionId > 0 Then
            'hazmat only is exempt
            Return Not account.RentalProperties.Any(Function(r)
                                                        Dim rdcDepartment As cRDCDepartment = DataLayerHelper.GetRDCDepartmentById(r.RDCDepartmentId)
                                                        Dim rdcClassification As cRDCClassification = DataLayerHelper.GetRDCClassificationByDepartmentId(r.RDCClassificationId)
                                                        ' A blank classification description falls back to
                                                        ' the department description, so a property with no
                                                        ' classification is judged by its department alone.
                                                        Dim description As String = If(String.IsNullOrWhiteSpace(rdcClassification.Description), rdcDepartment.Description, rdcClassification.Description)
                                                        Return r.RDCDepartmentId > 0 AndAlso r.Status = "A" AndAlso description.ToLower.Contains("hazardous")
                                                    End Function)
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' When activeAccountsOnly is set, the query already keeps only status-A rows, and the first
    ''' one in account id order is returned. Otherwise the first active account wins and, failing
    ''' that, the lowest-numbered account of any status. The result is Nothing when the user has no
    ''' matching account, and every caller returns early in that case.
    ''' </summary>
    Private Shared Function GetAccountForPendingLicenses(activeAccountsOnly As Boolean, userid As Integer) As cAccount
        Dim sql As String
        If activeAccountsOnly Then
            sql = String.Format("Select * from tblAccount (nolock) where userid={0} and isnull(status,'')='A' order by accountid ", userid)
        Else
            sql = String.Format("Select * from tblAccount (nolock) where userid={0}  order by accountid ", userid)
        End If

        Dim accounts = DataLayerHelper.GetAccountsBySql(sql)
        ' Because of Option Compare Text, a lowercase "a" status also counts as active here.
        Dim account As cAccount = accounts.FirstOrDefault(Function(x) x.Status = "A")
        ' The fallback to an inactive account applies only when the caller allows inactive
        ' accounts.
        If account Is Nothing AndAlso Not activeAccountsOnly Then
            account = accounts.FirstOrDefault
        End If
        Return account
    End Function
    ''' <summary>
    ''' Picks which returns get license lines. Exempt accounts get every return of the type that is
    ''' not status I. LF returns get only open ones with a balance. LE returns get only status-I
    ''' returns. Any other type on a non-exempt account leaves the result Nothing.
    ''' </summary>
    Private Shared Function GetReturnsForPendingLicense(returnType As String, exempt As Boolean, activeAccountsOnly As Boolean, taccount As cAccount) As IEnumerable(Of cReturn)
        Dim returns As IEnumerable(Of cReturn) = Nothing

        If exempt Then
            ' Status is trimmed before comparing, so padded codes such as "I " still count as
            ' inactive.
            returns = taccount.Returns.Where(Function(x) x.Status.Trim <> "I" AndAlso x.ReturnType = returnType)
        Else

            If returnType = "LF" Then
                'pick up all the active and accepted returns that still have a balance
                returns = taccount.Returns.Where(Function(x) x.Status.Trim <> "I" AndAlso x.TotalDue - x.TotalPaid > 0 AndAlso x.ReturnType = returnType)


                ' Count enumerates the filter. If nothing with a balance is open and inactive
                ' accounts are allowed, every LF return is taken, whatever its status or balance.
                If returns.Count = 0 AndAlso activeAccountsOnly = False Then
                    'patch in archived account code from before.. 
                    'but we really dont want to show inactive accounts
                    returns = taccount.Returns.Where(Function(x) x.ReturnType = returnType)
                End If


            ElseIf returnType = "LE" Then
                ' LE estimates are only built from status-I returns.
                returns = taccount.Returns.Where(Function(x) x.Status.Trim = "I" AndAlso x.ReturnType = returnType)
            End If
        End If
        Return returns
    End Function
    ''' <summary>
    ''' Fills the caller's list with the most recent snapshot group saved for the user's account,
    ''' newest year first. The list is always cleared first, so a missing account or a missing
    ''' snapshot leaves it empty rather than stale.
    ''' </summary>
    Public Sub PendingLicenseYoungestSnapshot(dl As ExciseDataLayer, userid As Integer, returnType As String, exempt As Boolean, activeAccountsOnly As Boolean, lstLicenseStatusYoungestSnaphot As List(Of cLicenseStatus))
        lstLicenseStatusYoungestSnaphot.Clear()
        Dim account As cAccount = GetAccountForPendingLicenses(activeAccountsOnly, userid)
        If account Is Nothing Then
            Return
        End If
        Dim groupid = 0
        Dim sql As String = String.Format("select top(1) groupid from [tblLicenseStatusDetailSnapshot] (nolock) where accountid = {0} order by groupid desc ", account.AccountID)
        ' ExecuteScalar gives Nothing when no snapshot row exists, and a failed parse leaves
        ' groupid at 0. Either way the load below is skipped.
        Dim result = dl.DataBase.ExecuteScalar(sql)
        If result IsNot Nothing Then
            Integer.TryParse(result.ToString, groupid)
        End If

        If groupid > 0 Then
            Dim sqlN = String.Format("select * from [tblLicenseStatusDetailSnapshot] (nolock) where groupid = {0} order by [year] desc ", groupid)
            LoadLicenseStatusDetailSnapshot(lstLicenseStatusYoungestSnaphot, sqlN)
        End If
    End Sub
    ''' <summary>
    ''' Produces one cLicenseStatus line for each pairing of a chosen return with an active rental
    ''' property that passes the status and begin-date checks. Each line carries its fee from
    ''' GetLicenseFeeDollars, its penalty from GetLicensePenalty, and a fee type resolved from the
    ''' department code or from the configured program-control fee types. It returns an empty list
    ''' when licenses are disabled, userid is 0, or no account is found. Along the way it can save
    ''' rental properties and returns, for example when it defaults the unit count or the year
    ''' multiplier.
    ''' </summary>
    Public Function PendingLicenseByAccountidListWithFeesCurrent(dl As ExciseDataLayer, userid As Integer, returnType As String, exempt As Boolean, activeAccountsOnly As Boolean) As List(Of cLicenseStatus)
        Dim lstLicenseStatus = New List(Of cLicenseStatus)
        If Not dl.Settings.EnableLicenses Then
            Return lstLicenseStatus
        End If

        If userid = 0 Then Return lstLicenseStatus
        ' These are the fee types whose ProgramControl is HAZMAT or LICENSEFEE, matched ignoring
        ' case. Entries without a ProgramControl are filtered out first, so Equals never runs on
        ' Nothing. Either one may be absent, and the code below handles both cases.
        Dim ft As cFeeType = dl.Globals.FeeTypes.Where(Function(x) x.ProgramControl IsNot Nothing).FirstOrDefault(Function(x) x.ProgramControl.Equals("HAZMAT", StringComparison.CurrentCultureIgnoreCase))
        Dim lic As cFeeType = dl.Globals.FeeTypes.Where(Function(x) x.ProgramControl IsNot Nothing).FirstOrDefault(Function(x) x.ProgramControl.Equals("LICENSEFEE", StringComparison.CurrentCultureIgnoreCase))
        Dim taccount As cAccount = GetAccountForPendingLicenses(activeAccountsOnly, userid)
        If taccount Is Nothing Then Return lstLicenseStatus
        ' Keyed by return id plus classification. It is only consulted to collapse duplicate lines
        ' when the county name contains volusia.
        Dim dctDepartmentOrClassificationReturn As New Dictionary(Of String, cReturnYearAndClassification)

        ' This sums what has already been paid on open LF returns that still carry a balance,
        ' whatever returnType is. For example, returns paid 50 and 20 with balances left give 70.
        ' Only the first line added to the list carries this amount as TotalPaid.
        Dim totalPastPayments As Decimal = 0
        For Each r In taccount.Returns.Where(Function(x) x.Status.Trim <> "I" AndAlso x.TotalDue - x.TotalPaid > 0 AndAlso x.ReturnType = "LF")
            totalPastPayments += r.TotalPaid
        Next

        Dim returns = GetReturnsForPendingLicense(returnType, exempt, activeAccountsOnly, taccount)

        For Each r In returns

            ' The list is rebuilt for each return. Only active properties with a department are
            ' kept, largest unit count first, so a bigger property tends to become the first line
            ' and take totalPastPayments.
            Dim rentalProperties As List(Of cRentalProperty) = taccount.RentalProperties.Where(Function(x) x.RDCDepartmentId > 0 AndAlso x.Status = "A").OrderByDescending(Function(x) x.NumberUnits).ToList
            For Each rentalProperty In rentalProperties
                Dim rdcDepartment As cRDCDepartment
                ' A property with id 0 has never been saved, and it gets no line.
                If rentalProperty.RentalPropertyID = 0 Then
                    Continue For
                End If
                Dim classificationId As Integer = rentalProperty.RDCClassificationId
                ' With no classification, the department id stands in as the key part, so two
                ' unclassified properties in the same department share a key.
                If classificationId = 0 Then classificationId = rentalProperty.RDCDepartmentId
                'volusia county 2022 continuing education
                If dl.Settings.CountyName.ToLower.Contains("volusia") Then
                    ' Under a volusia county name, department 29 with classification 0, 114 or 117
                    ' is mapped to one shared key. As a result, those properties yield at most one
                    ' line per return.
                    If rentalProperty.RDCDepartmentId = 29 Then
                        If rentalProperty.RDCClassificationId = 0 Or rentalProperty.RDCClassificationId = 114 Or rentalProperty.RDCClassificationId = 117 Then
                            classificationId = Integer.MaxValue
                        End If
                    End If
                End If
                Dim returnYearAndClassification = New cReturnYearAndClassification(r.ReturnID, classificationId)
                ' Elsewhere a repeated key is still written below, but it never blocks a line.
                If dctDepartmentOrClassificationReturn.ContainsKey(returnYearAndClassification.Key) AndAlso dl.Settings.CountyName.ToLower.Contains("volusia") = True Then
                    Continue For
                End If
                dctDepartmentOrClassificationReturn(returnYearAndClassification.Key) = returnYearAndClassification

                rdcDepartment = DataLayerHelper.GetRDCDepartmentById(rentalProperty.RDCDepartmentId)
                Dim rdcClassification As cRDCClassification = DataLayerHelper.GetRDCClassificationByDepartmentId(rentalProperty.RDCClassificationId)

                ' A year before 1950 is treated as an unset begin date. The local copy then uses
                ' the property's creation date, and that copy becomes the line's LicenseBeginDate.
                Dim RDCLicenseBeginDate = rentalProperty.RDCLicenseBeginDate
                If rentalProperty.RDCLicenseBeginDate.Year < 1950 Then
                    RDCLicenseBeginDate = rentalProperty.CreateDate
                    rentalProperty.Save()
                End If

                ' This is converted from the property's stored begin date, not from the fallback
                ' above. A begin month of 11 in 2021 gives fiscal year 2022.
                Dim fiscalYearConversion = ToFiscalYear(rentalProperty.RDCLicenseBeginDate)
                'when the return is finalized it will already have a rdclicensebigindate converted to a fiscal year to reference for the fee change
                'a license should not be listed without a pseudo obligation .. even with 0-dollars
                Dim bigSwitch As Boolean = False
                If r.Status = "I" Or r.Status = String.Empty Then
                    bigSwitch = False
                ElseIf r.Status = "A" Then
                    bigSwitch = True
                ElseIf r.Status = "B" Then
                    'you do what ever you do on an accepted return only
                    bigSwitch = True
                    'procssed returns with 1 to a pending license without a paid return for that license returnn/departmentclassification
                ElseIf (r.Status = "P") Then
                    If r.ReturnYear > fiscalYearConversion Then
                        bigSwitch = True
                    Else
                        bigSwitch = False
                    End If
                Else
                    If r.ReturnYear >= fiscalYearConversion Then
                        bigSwitch = True
                    End If
                End If
                If bigSwitch Then
                    ' The new line starts with a zero paid amount and a zero exemption, and its
                    ' department and classification ids are left for GetLicenseFeeDollars to fill
                    ' in.
                    Dim licenseStatus As New cLicenseStatus
                    licenseStatus.Username = taccount.User.UserName
                    licenseStatus.eLicenseStatus = cLicenseProperties.LicenseStatus.eUnknown
                    licenseStatus.Accountid = taccount.AccountID
                    licenseStatus.PaymentFrequency = taccount.PaymentFrequency
                    licenseStatus.HasSubAccounts = taccount.HasSubAccounts
                    ' The classification description is preferred, and it is the one that later
                    ' decides whether the exemption applies.
                    If String.IsNullOrWhiteSpace(rdcClassification.Description) = False Then
                        licenseStatus.DepartmentOrClassificationDescription = rdcClassification.Description
                    Else
                        licenseStatus.DepartmentOrClassificationDescription = rdcDepartment.Description
                    End If
                    licenseStatus.LicenseNumber = rentalProperty.RDCLicenseNumber
                    licenseStatus.RentalPropertyId = rentalProperty.RentalPropertyID
                    licenseStatus.returnyear = r.ReturnYear
                    licenseStatus.PenaltyPaid = r.PenaltyPaid
                    'this is multied against the license fee
                    licenseStatus.BTLincenseYearMultipler = r.BTLincenseYearMultipler
                    licenseStatus.ReturnId = r.ReturnID
                    licenseStatus.LicenseBeginDate = RDCLicenseBeginDate
                    licenseStatus.TotalPaid = 0
                    licenseStatus.ExemptionPercentage = 0
                    licenseStatus.NumberOfUnits = rentalProperty.NumberUnits
                    licenseStatus.totalPriorPayments = totalPastPayments
                    ' These two are reset here because GetLicenseFeeDollars writes the resolved
                    ' ids back through its ByRef parameters.
                    licenseStatus.rdcDepartmentID = 0
                    licenseStatus.rdcClassificationID = 0
                    licenseStatus.RentalPropertyStatus = rentalProperty.Status


                    ' An exempt account gets its exemption's DiscountPercent on every
                    ' non-hazardous line. Hazardous lines keep 0, and GetLicenseFeeDollars also
                    ' forces the exemption to 0 for hazardous departments.
                    If taccount.BtExemptionId > 0 AndAlso Not licenseStatus.DepartmentOrClassificationDescription.ToLower.Contains("hazardous") Then
                        Dim bte As cBtExemption = DataLayerHelper.GetBtExemption(taccount.BtExemptionId)
                        'if you are exempt then you get no hazmat if exemption is > 0
                        'feeamount always calls a function actually since the rate type is never saved in the database just use the discount percent
                        licenseStatus.ExemptionPercentage = bte.DiscountPercent
                    End If
                    ' The count is checked before anything is added, so only the line that ends up
                    ' first in the list carries the prior payments. If an earlier candidate fails
                    ' the begin-date check below, the next one still sees an empty list.
                    If lstLicenseStatus.Count = 0 Then
                        'assign the total of the prior payments to the total paid and then subtract in the dto further
                        licenseStatus.TotalPaid = totalPastPayments
                    End If
                    ' A zero unit count is saved as 1 before pricing, so per-unit and tiered rates
                    ' always charge for at least one unit.
                    If rentalProperty.NumberUnits = 0 Then
                        rentalProperty.NumberUnits = 1
                        rentalProperty.Save()
                    End If

                    ' Besides the amount, this call fills FeeID and the department and
                    ' classification ids through ByRef. VB copies each property in and back out.
                    licenseStatus.FeeAmount = GetLicenseFeeDollars(licenseStatus.ExemptionPercentage, rentalProperty, r, licenseStatus.FeeID, licenseStatus.rdcDepartmentID, licenseStatus.rdcClassificationID)

                    ' When a HAZMAT fee type is configured, a line whose department description is
                    ' hazardous takes that fee type's identity and the Hazmat flag, and it gets no
                    ' penalty. Every other line gets a penalty. With no HAZMAT type configured,
                    ' every line is penalised.
                    If ft IsNot Nothing Then
                        Dim isHazmat As Boolean = False
                        ' Only the department description is tested here, not the classification
                        ' description used for the exemption.
                        If rdcDepartment.Description.ToLower.Contains("hazardous") Then
                            isHazmat = True
                        End If
                        If Not isHazmat Then
                            licenseStatus.Penalty = GetLicensePenalty(licenseStatus, r)
                        Else
                            licenseStatus.FeeID = ft.FeeTypeID.ToString
                            licenseStatus.FeeCode = ft.FeeTypeCode
                            licenseStatus.FeeDescription = ft.FeeTypeDescription
                            licenseStatus.Hazmat = True
                        End If
                    Else
                        licenseStatus.Penalty = GetLicensePenalty(licenseStatus, r)
                    End If


                    'fee type for feeid/feecode
                    Dim feeType As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) rdcDepartment.Code.Equals(x.FeeTypeCode, StringComparison.CurrentCultureIgnoreCase))
                    ' The fee identity is chosen in this order: a fee type whose code matches the
                    ' department code, then the HAZMAT type for hazardous departments, then the
                    ' LICENSEFEE type, and finally a made-up entry with FeeID "0" and returnType
                    ' as its code. Whatever is chosen overwrites the FeeID set by the calls above.
                    If feeType Is Nothing Then
                        If rdcDepartment.Description.ToLower.Contains("hazardous") Then
                            feeType = dl.Globals.FeeTypes.Where(Function(x) x.ProgramControl IsNot Nothing).FirstOrDefault(Function(x) x.ProgramControl.Equals("HAZMAT", StringComparison.CurrentCultureIgnoreCase))
                        End If
                    End If
                    If feeType IsNot Nothing Then
                        licenseStatus.FeeID = feeType.FeeTypeID.ToString
                        licenseStatus.FeeCode = feeType.FeeTypeCode
                        licenseStatus.FeeDescription = feeType.FeeTypeDescription
                    Else
                        If lic IsNot Nothing Then
                            licenseStatus.FeeID = lic.FeeTypeID.ToString
                            licenseStatus.FeeCode = lic.FeeTypeCode
                            licenseStatus.FeeDescription = lic.FeeTypeDescription
                            licenseStatus.LicenseFee = True
                        Else
                            ' Only the last two paths flag the line as LicenseFee, which
                            ' PayLFReturn uses to fill Fee1.
                            licenseStatus.LicenseFee = True
                            licenseStatus.FeeID = "0"
                            licenseStatus.FeeCode = returnType
                            licenseStatus.FeeDescription = "LicenseFee"
                            ' An LE estimate on the fallback path never carries a penalty.
                            If returnType = "LE" Then
                                licenseStatus.FeeDescription = "LicenseFee Estimate"
                                licenseStatus.Penalty = 0
                            End If
                        End If

                    End If

                    ' The cutoff is 1 October of the return year, which ToFiscalYear counts as the
                    ' start of fiscal year returnyear+1. For return year 2023, a begin date of 30
                    ' September 2023 gets a line, but 1 October 2023 does not.
                    Dim realFiscalYearDate As New Date(licenseStatus.returnyear, 10, 1)
                    'open license year
                    If licenseStatus.LicenseBeginDate.Date.Year < 1950 Then
                        ' This repeats the fallback for unset dates. The line's date was already
                        ' filled from the fallback computed above.
                        licenseStatus.LicenseBeginDate = rentalProperty.CreateDate
                    End If

                    'we compare the return year and the open license year to one another
                    'this is a function of the return year
                    'so we can only compare an open license year, a true obligation pseudo to a bill (return)
                    'because of this the licenses fee included with the return will be reigned in,
                    'cause the obligation is there, no license fee amounts should change after filing
                    If licenseStatus.LicenseBeginDate.Date < realFiscalYearDate.Date Then
                        ' Only lines whose license began before the cutoff are returned. All of
                        ' the pricing above is discarded for any other line.
                        lstLicenseStatus.Add(licenseStatus)
                    End If
                End If

            Next
        Next
        Return lstLicenseStatus
    End Function

    ''' <summary>
    ''' Months 10 through 12 roll into the next fiscal year. Month 10 of 2022 gives 2023, while
    ''' month 9 of 2022 gives 2022.
    ''' </summary>
    Public Shared Function ToFiscalYear(dateTime As Date) As Integer
        Dim fiscalyear As Integer = 0
        If dateTime.Month >= 10 Then
            fiscalyear = dateTime.Year + 1
        Else
            fiscalyear = dateTime.Year
        End If
        Return fiscalyear

    End Function
    ''' <summary>
    ''' Holds the rate settings resolved for one rental property. Codes, descriptions and rate type
    ''' are stored lowercased and trimmed, so GetLicenseFeeDollars can compare them with lowercase
    ''' literals.
    ''' </summary>
    Public Class cCountyFee
        Public Property feeTypeID As Integer = 0
        Public Property rdcDepartmentId As Integer = 0
        Public Property rdcDepartmentCode As String = String.Empty
        Public Property rdcDepartmentDescription As String = String.Empty
        Public Property rdcClassificationId As Integer = 0
        Public Property rdcClassificationCode As String = String.Empty
        ''' <summary>
        ''' True only when the classification's overrides were applied.
        ''' </summary>
        Public Property OverrideDepartmentFeeActive As Boolean = False
        Public Property FlatRate As Decimal = 0
        Public Property RatePerUnit As Decimal = 0
        Public Property RateType As String = String.Empty
        Public Property BaseFee As Decimal = 0
        Public Property FeeTypeCode As String
    End Class
    ''' <summary>
    ''' Accumulates one return's fee totals while UpdateLicenseFeeReturnsWithFees groups license
    ''' lines by return id.
    ''' </summary>
    Public Class cReturnBTFees
        Public Property returnid As Integer
        Public Property totalLF As Decimal
        Public Property totalHZ As Decimal
        Public Property totalPenalty As Decimal
        Public Property totalPenaltyFromUnpaidLFReturns As Decimal
    End Class
    ''' <summary>
    ''' Starts from the department's rates and lets an active classification override each value
    ''' only when the override is non-zero or non-blank, so a zero override never clears a
    ''' department rate. For example, a department flat rate of 100 with override flat 0 and
    ''' override per unit 5 yields flat 100 and per unit 5. A department id of 0 returns all
    ''' defaults, which GetLicenseFeeDollars reads as no fee.
    ''' </summary>
    Public Shared Function GetFeesForCounty(rentalProperty As cRentalProperty) As cCountyFee
        Dim countyFee As New cCountyFee
        Dim rdcD As cRDCDepartment = DataLayerHelper.GetRDCDepartmentById(rentalProperty.RDCDepartmentId)
        If rdcD.RDCDepartmentId > 0 Then
            countyFee.rdcDepartmentId = rdcD.RDCDepartmentId
            countyFee.rdcDepartmentCode = rdcD.Code.ToLower.Trim
            countyFee.rdcDepartmentDescription = rdcD.Description.ToLower.Trim
            countyFee.FlatRate = rdcD.FeeAmount
            countyFee.RatePerUnit = rdcD.RatePerUnit
            countyFee.RateType = rdcD.RateType.ToLower.Trim
            countyFee.BaseFee = rdcD.BaseFee

            Dim rdcC As cRDCClassification = DataLayerHelper.GetRDCClassificationByDepartmentId(rentalProperty.RDCClassificationId)
            ' With no classification found, the classification id and code stay 0 and empty. The
            ' tier lookup then searches for an empty code.
            If rdcC.RDCClassificationId > 0 Then
                countyFee.rdcClassificationId = rdcC.RDCClassificationId
                countyFee.rdcClassificationCode = rdcC.Code.ToLower.Trim
                If rdcC.OverrideDepartmentFeeActive = True Then
                    countyFee.OverrideDepartmentFeeActive = True
                    If rdcC.OverrideFlatRate <> 0 Then countyFee.FlatRate = rdcC.OverrideFlatRate
                    If rdcC.OverrideRatePerUnit <> 0 Then countyFee.RatePerUnit = rdcC.OverrideRatePerUnit
                    If rdcC.OverrideRateType.ToLower.Trim <> String.Empty Then countyFee.RateType = rdcC.OverrideRateType.ToLower.Trim
                    If rdcC.OverrideBaseFee <> 0 Then countyFee.BaseFee = rdcC.OverrideBaseFee
                End If
            End If
            ' A "base and additional" rate is priced as a per-unit rate, and the BaseFee is added
            ' separately in GetLicenseFeeDollars.
            If countyFee.RateType = "base and additional" Then
                countyFee.RateType = "flat rate per unit"
            End If
        End If
        Return countyFee
    End Function
    ''' <summary>
    ''' Any multiplier other than 1 is returned unchanged. A multiplier of 1 becomes 0.5 when the
    ''' license began in July, August or September of the return year and fewer than 365 days have
    ''' passed since then. For example, with multiplier 1, a begin date in August 2023 and return
    ''' year 2023, the result is 0.5 for up to 364 days after the begin date. Because it reads the
    ''' clock, the same inputs give 1 again after that.
    ''' </summary>
    Public Shared Function GetBtLicenseMulitplerForThisLOB(returnYear As Integer, BTLincenseYearMultipler As Decimal, RDCLicenseBeginDate As Date) As Decimal
        Dim result As Decimal = BTLincenseYearMultipler
        '1 indicates that these on launch (before the software goes live) new license locations or new license requirements

        'licenses often show up in a pending status
        'this should allow for continued support in the migration

        If result = 1 Then
            ' Months 7 to 9 are the last quarter of a fiscal year that ToFiscalYear ends in
            ' September.
            If RDCLicenseBeginDate.Month > 6 AndAlso RDCLicenseBeginDate.Month < 10 Then 'volusia
                'New LOB created in the last quarter of the fiscal year gets half a year of license fee

                Dim dbdl = (Date.Now - RDCLicenseBeginDate).Days

                If RDCLicenseBeginDate.Year = returnYear AndAlso dbdl < 365 Then
                    result = 0.5D
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Prices one rental property on one return. It first resets the ByRef outputs, then tries the
    ''' rate types in order: flat rate, flat rate per unit, then tiered. After that it applies the
    ''' exemption to the rate result and to the base fee separately. For example, per unit 10 times
    ''' 3 units times multiplier 0.5 gives 15.00, and an exemption of 10 takes off 1.50. A base fee
    ''' of 5 less 0.50 then makes a total of 18.00.
    ''' </summary>
    Public Shared Function GetLicenseFeeDollars(ExemptionPercentage As Decimal, rentalProperty As cRentalProperty, tReturn As cReturn, ByRef feeTypeID As String, ByRef rdcDepartmentId As Integer, ByRef rdcClassificationID As Integer) As Decimal
        'to be the end all of all license function calls
        'we need to know the exemption percentage
        Dim bFeeProcessed As Boolean = False
        Dim result As Decimal = 0
        feeTypeID = "0"
        rdcClassificationID = 0
        rdcDepartmentId = 0


        ' A zero multiplier is treated as unset and saved as 1, so later reads of the return also
        ' see 1.
        If tReturn.BTLincenseYearMultipler = 0 Then
            tReturn.BTLincenseYearMultipler = 1
            tReturn.Save()
        End If

        Dim BTLincenseYearMultipler As Decimal = GetBtLicenseMulitplerForThisLOB(tReturn.ReturnYear, tReturn.BTLincenseYearMultipler, rentalProperty.RDCLicenseBeginDate)
        Dim countyFee As cCountyFee = GetFeesForCounty(rentalProperty)
        ' With no department, every rate branch is skipped. The rate part stays 0, and BaseFee is
        ' also 0 from the defaults.
        If countyFee.rdcDepartmentId = 0 Then
            bFeeProcessed = True
        End If
        If bFeeProcessed = False Then
            ' A hazardous flat rate ignores the year multiplier, and the county-specific amount
            ' may replace it.
            If countyFee.RateType = "flat rate" Then
                If countyFee.rdcDepartmentDescription.Contains("hazardous") Then
                    result = countyFee.FlatRate
                    SetVolusiaCountyHazardousWasteFeeByYear(result, tReturn, countyFee.rdcClassificationCode)
                Else
                    result = countyFee.FlatRate * BTLincenseYearMultipler
                End If
                bFeeProcessed = True
            End If
        End If
        If bFeeProcessed = False Then
            If countyFee.RateType = "flat rate per unit" Then
                Dim fr As Decimal = countyFee.RatePerUnit
                ' When no per-unit rate is set, the flat rate is charged per unit. For example,
                ' flat 25 times 4 units times multiplier 1 gives 100.
                If fr = 0 Then
                    fr = countyFee.FlatRate
                End If
                result = (fr * rentalProperty.NumberUnits) * BTLincenseYearMultipler
                bFeeProcessed = True
            End If
        End If
        If bFeeProcessed = False Then
            'tiered
            Dim t As New cRDCDepartmentTierFee(ExciseWebGlobal.GetDataLayer().DataBase, ExciseWebGlobal.GetDataLayer().Globals)
            ' Picks the smallest tier whose NumberOfUnits is at least the property's units for
            ' this classification code. Single quotes in the code are doubled to fit the literal.
            ' With tiers at 5, 10 and 20 and a property of 7 units, the 10 tier is used. When no
            ' tier is large enough, the rate part stays 0.
            t.Load(String.Format("select top(1) * From [tblRDCDepartmentTierFee] (nolock) Where [code] ='{0}' and NumberOfUnits >= {1} order by numberofunits ", countyFee.rdcClassificationCode.Replace("'", "''"), rentalProperty.NumberUnits))
            If t.RDCDepartmentTierFeeid > 0 Then
                ' Only these two tiered types produce an amount. Any unrecognised rate type leaves
                ' the rate part at 0.
                If countyFee.RateType = "tiered flat" Then
                    bFeeProcessed = True
                    result = t.FeeAmount * BTLincenseYearMultipler
                ElseIf countyFee.RateType = "tiered per unit".ToLower Then
                    bFeeProcessed = True
                    result = t.FeeAmount * BTLincenseYearMultipler * rentalProperty.NumberUnits
                End If
            End If
        End If
        ' Hazardous departments are never discounted, whatever the caller passed.
        If countyFee.rdcDepartmentDescription.Contains("hazardous") Then
            ExemptionPercentage = 0
        End If
        ' Values above 1 are read as whole percents, so 10 becomes 0.10. Values of 1 or below are
        ' taken as fractions, which means 0.5 is 50% and 1 is 100%.
        If ExemptionPercentage > 1 Then
            ExemptionPercentage = ExemptionPercentage * 0.01D
        End If
        '9/15/2023 you need 1.00% not 1 to make this combination happen.
        '19@1.00% = 18.81.
        Dim Fee As Decimal = countyFee.BaseFee - Math.Round(countyFee.BaseFee * ExemptionPercentage, 2, MidpointRounding.AwayFromZero)

        ' Only the discount is rounded, to cents and away from zero. For example, 12.345 at 0.10
        ' gives a discount of 1.2345, which rounds to 1.23, leaving 11.115.
        result = result - Math.Round(result * ExemptionPercentage, 2, MidpointRounding.AwayFromZero)

        'we want to save the feeTypeID
        feeTypeID = countyFee.feeTypeID.ToString
        ' These outputs report the department and classification actually used, or 0 when none was
        ' found.
        rdcClassificationID = countyFee.rdcClassificationId
        rdcDepartmentId = countyFee.rdcDepartmentId

        ' The discounted base fee is added on top of the discounted rate amount.
        Return result + Fee

    End Function
    ''' <summary>
    ''' Under a volusia county name, and only for classification code blank, "hw" or "802", this
    ''' replaces the fee in place. Returns before 2022 get 39 and later ones get 41. In every other
    ''' case the passed fee is left as it was.
    ''' </summary>
    Private Shared Sub SetVolusiaCountyHazardousWasteFeeByYear(ByRef licenseFee As Decimal, tReturn As cReturn, rdcClassificationCode As String)
        If ExciseWebGlobal.GetDataLayer().Settings.CountyName.ToLower.Contains("volusia") Then
            If rdcClassificationCode = "" Or rdcClassificationCode.ToLower = "HW".ToLower Or rdcClassificationCode.ToLower = "802".ToLower Then
                If tReturn.ReturnYear < 2022 Then
                    licenseFee = 39
                Else
                    licenseFee = 41
                End If
            End If
        End If

    End Sub
    ''' <summary>
    ''' The penalty is measured at the return's AsOfDate when one is set, and at the current time
    ''' otherwise. Status A returns go straight to LicenseFeePenaltyCalculation. Any status other
    ''' than A or B yields 0. The result is rounded to cents.
    ''' </summary>
    Private Shared Function GetLicensePenalty(tLicenseStatus As cLicenseStatus, tReturn As cReturn) As Decimal
        'this comes in pretty much everywhere
        Dim dtNow As Date = Date.Now
        If tReturn.AsOfDate > Date.MinValue Then dtNow = tReturn.AsOfDate
        Dim result As Decimal = 0

        If tReturn.Status.Equals("A", StringComparison.CurrentCultureIgnoreCase) Then
            result = LicenseFeePenaltyCalculation(dtNow.Date, tLicenseStatus, tReturn)
        End If
        If tReturn.Status.Equals("B", StringComparison.CurrentCultureIgnoreCase) Then

            ' For status B, the code collects the cashier dates of the payments behind every
            ' allocation with a positive applied total on this return.
            Dim tPayAllocations As cPaymentAllocations = DataLayerHelper.GetPaymentAllocationBySql(String.Format("Select * from tblPaymentAllocation (nolock) where returnid={0}", tReturn.ReturnID))
            Dim payDates As New List(Of Date)
            For Each tPayAllocation In tPayAllocations
                Dim totalApplied As Decimal = tPayAllocation.TotalApplied
                If (totalApplied > 0) Then
                    Dim tPayments As cPayments = DataLayerHelper.GetPaymentsBySql(String.Format("Select * from tblPayment (nolock) where paymentid={0}", tPayAllocation.PaymentID))
                    For Each tPayment In tPayments
                        payDates.Add(tPayment.CashierDate.Date)
                    Next
                End If
            Next

            If payDates.Count > 0 Then
                Dim tPayDate As New Date?

                ' The earliest payment date is the one compared with the return's due date.
                tPayDate = payDates.Min(Function(x) x.Date)

                If tPayDate > tReturn.DueDate.Date OrElse Not tPayDate.HasValue Then
                    If tReturn.Status.Equals("A", StringComparison.CurrentCultureIgnoreCase) Then
                        result = LicenseFeePenaltyCalculation(dtNow.Date, tLicenseStatus, tReturn)
                    End If
                End If
            End If
        End If
        Return Math.Round(result, 2, MidpointRounding.AwayFromZero)

    End Function
    ''' <summary>
    ''' Finds the date after which late penalties start for a license line. It starts from the end
    ''' of the fiscal year in which the license began. It then moves that date forward a year at a
    ''' time until it reaches the launch year. Finally, it moves it one more year for each paid LF
    ''' return of the account in returnYear. For example, a license begun in November 2018 starts at
    ''' 30 September 2019, moves to 30 September 2021 at launch year 2021, and moves to 30 September
    ''' 2022 if one paid return exists. An unset begin date is replaced with the property's creation
    ''' date and saved.
    ''' </summary>
    Public Shared Function GetPenaltyBeginDate(tLicenseStatus As cLicenseStatus, returnYear As Integer) As Date
        Dim fiscalYearDueDate As Date = Date.Now.AddYears(1)
        Try
            '* * 8/19/2023* LF* 2018* P* 1/1/2019 took 8/18/2023 took 1 full year off the penalty calculation
            ' * * 8/19/2023* LF* 2019* P* 1/1/2020 took 8/18/2023 took 1 full year off the penalty calculation
            ' * * 8/19/2023* LF* 2020* P* 1/1/2021 took 8/18/2023 took 1 full year off the penalty calculation
            ' * * 8/19/2023* LF* 2021* A* 2/10/2021 took 8/18/2023 took 1 full year off the penalty calculation
            ' * * 8/19/2023* LF* 2022* P* 1/1/2023 took 8/18/2023 took 1 full year off the penalty calculation
            If tLicenseStatus.LicenseBeginDate.Year < 1950 Then
                ' The creation date is written both to the rental property row and to the caller's
                ' line, so later calls see a real begin date.
                Dim rP As cRentalProperty = DataLayerHelper.GetRentalPropertyBySql(String.Format("Select top(1) * from tblrentalProperty (nolock) where rentalpropertyid={0}", tLicenseStatus.RentalPropertyId))
                rP.RDCLicenseBeginDate = rP.CreateDate
                rP.Save()
                tLicenseStatus.LicenseBeginDate = rP.CreateDate
            End If
            ' A begin date in January through September falls in the fiscal year ending 30
            ' September of that same year.
            fiscalYearDueDate = New Date(tLicenseStatus.LicenseBeginDate.Year, 9, 30)
            ' A begin date in October through December belongs to the next fiscal year, so the
            ' year-end moves one year ahead.
            If tLicenseStatus.LicenseBeginDate.Month > 9 Then
                'must make it to my next fiscal year
                fiscalYearDueDate = fiscalYearDueDate.AddYears(1)
            End If


            'move the due date forward one year at a time
            'while the fiscalYearDueDate is before the launch year
            Dim launchpad As Integer = 2021
            ' If the account has a status-A LF return older than the launch year, the oldest such
            ' return's year becomes the launch year instead.
            Dim silly As cReturn = DataLayerHelper.GetReturnSql(String.Format("select top (1) * from tblReturn where accountid={0} and status='A' and returntype='LF' and returnyear < {1}  order by returnyear ", tLicenseStatus.Accountid, launchpad))
            If silly.ReturnID > 0 Then
                launchpad = silly.ReturnYear
            End If
            ' For example, a year-end of 30 September 2019 with launch year 2021 moves twice, to
            ' 30 September 2021.
            While fiscalYearDueDate.Year < launchpad

                fiscalYearDueDate = fiscalYearDueDate.AddYears(1)

            End While

            Dim bexit As Boolean = False
            'ignore all returns that are paid. Ignoring the one currently paid...
            'removing those fiscal years that can be paid already. 
            Dim idsofPaidReturns As String = "(0)"
            ' Each pass finds one more paid LF return for returnYear that has not been counted
            ' yet. The ids already seen are kept in an IN list that grows from "(0)" to "(0,123)"
            ' and so on, and each hit pushes the date forward a year. The loop ends when no
            ' uncounted paid return remains.
            While Not bexit
                Dim sql = String.Format("select top(1) * from tblreturn (nolock) where accountid={0} and returntype='LF' and status = 'P' and returnyear={1} and returnid not in {2} ", tLicenseStatus.Accountid, returnYear, idsofPaidReturns)
                Dim tReturn As cReturn = DataLayerHelper.GetReturnSql(sql)
                If tReturn.ReturnID > 0 Then
                    fiscalYearDueDate = fiscalYearDueDate.AddYears(1)
                    idsofPaidReturns = idsofPaidReturns.Replace(")", "")
                    idsofPaidReturns = idsofPaidReturns & "," & tReturn.ReturnID.ToString & ")"

                Else
                    bexit = True
                End If
            End While
        Catch ex As Exception
            ' The exception is rethrown unchanged, keeping its stack trace.
            Throw
        End Try
        Return fiscalYearDueDate
    End Function
    ''' <summary>
    ''' The penalty is a share of the line's FeeAmount that grows with each month past the begin
    ''' date from GetPenaltyBeginDate: 10% once past it, then 15%, 20% and 25% after one, two and
    ''' three months. For example, with a date of 30 September, 15 December is past 30 November but
    ''' not past 30 December, so a fee of 100 carries 20. The result is not rounded here.
    ''' </summary>
    Private Shared Function LicenseFeePenaltyCalculation(dtnow As Date, tLicenseStatus As cLicenseStatus, tReturn As cReturn) As Decimal

        Dim fiscalYearDueDate As Date = GetPenaltyBeginDate(tLicenseStatus, tReturn.ReturnYear)
        Dim penalty As Decimal = 0
        If dtnow.Date > fiscalYearDueDate.AddMonths(3) Then
            penalty = tLicenseStatus.FeeAmount * 0.25D
        ElseIf dtnow.Date > fiscalYearDueDate.AddMonths(2) Then
            penalty = tLicenseStatus.FeeAmount * 0.2D
        ElseIf dtnow.Date > fiscalYearDueDate.AddMonths(1) Then
            penalty = tLicenseStatus.FeeAmount * 0.15D
        ElseIf dtnow.Date > fiscalYearDueDate.Date Then
            penalty = tLicenseStatus.FeeAmount * 0.1D
        End If
        Return penalty
    End Function
    ''' <summary>
    ''' Classifies the license as "T" or "F" by comparing its begin date with today. Only "T"
    ''' licenses are charged the tiered penalty against dueDate, and any license begun fewer than
    ''' 366 days ago is charged nothing. For example, a license begun last year more than a year ago
    ''' and three months past due carries 25%.
    ''' </summary>
    Private Shared Function GetLicensePenaltyOld(tLicenseStatus As cLicenseStatus, dueDate As Date) As Decimal

        Dim penaltyType As String = String.Empty
        Dim dtnow As Date = Date.Now
        Dim penalty As Decimal = 0

        ' A license begun in an earlier calendar year is "T".
        If tLicenseStatus.LicenseBeginDate.Date.Year < dtnow.Year Then
            'or license begins during the year thats not open(not possible but what ever)
            penaltyType = "T"
        ElseIf tLicenseStatus.LicenseBeginDate.Date.Year = dtnow.Year AndAlso tLicenseStatus.LicenseBeginDate.Date.Month = dtnow.Month Then
            'Or because of due date change - the return was due year(note Year not fiscal)
            penaltyType = "F"
        End If

        'no penalty just yet - I created a new LOB in december 2015 - the return was due March 31, 2016
        If penaltyType = String.Empty AndAlso tLicenseStatus.LicenseBeginDate.Date.Year > dtnow.Year Then
            ' A license begun in a later calendar year than today is "F". So is one begun this
            ' month, as decided above.
            penaltyType = "F"
        End If
        If penaltyType = String.Empty AndAlso tLicenseStatus.LicenseBeginDate.Date.Year = dtnow.Year AndAlso tLicenseStatus.LicenseBeginDate.Date.Month < dtnow.Month Then
            ' A license begun earlier in the current year is also "T".
            penaltyType = "T"
        End If

        If penaltyType = "T" AndAlso dtnow.Year = tLicenseStatus.LicenseBeginDate.Date.Year Then
            ' For a "T" license begun this year, the penalty months are counted from its begin
            ' date instead of dueDate.
            dueDate = tLicenseStatus.LicenseBeginDate.Date
        End If

        If penaltyType = "T" Then
            If dtnow.Date > dueDate.Date.AddMonths(3) Then
                penalty = tLicenseStatus.FeeAmount * 0.25D
            ElseIf dtnow.Date > dueDate.Date.AddMonths(2) Then
                penalty = tLicenseStatus.FeeAmount * 0.2D
            ElseIf dtnow.Date > dueDate.Date.AddMonths(1) Then
                penalty = tLicenseStatus.FeeAmount * 0.15D
            ElseIf dtnow.Date > dueDate.Date Then
                'Thursday, May 16, 2019 - Penalty = 10%
                penalty = tLicenseStatus.FeeAmount * 0.1D
            End If
            'Thursday, May 16, 2019 - Penalty = 0, 363 days ago due to new LOB
            Dim totaldays As Integer = (dtnow.Date - tLicenseStatus.LicenseBeginDate).Days
            ' Anything begun within the last 365 days carries no penalty, overriding the tiers
            ' above.
            If totaldays < 366 Then
                penalty = 0
            End If
        End If

        Return Math.Round(penalty, 2, MidpointRounding.AwayFromZero)
    End Function
    ''' <summary>
    ''' The charge is the fees plus penalties plus penalty already paid, less what the lines show as
    ''' paid. For example, fees of 100, penalty of 10, nothing paid on penalty and 30 paid gives 80.
    ''' Each open LF return with status A or B is marked paid with the lines of its own year and
    ''' snapshotted. One payment for the whole charge is then booked across those returns, and its
    ''' id is returned.
    ''' </summary>
    Public Shared Function MakeLicensePayment(tCreditCardAdditionalInfo As CreditCardAdditionalInfo, accountid As Integer, licenses As List(Of cLicenseStatus), Optional exempt As Boolean = False) As Integer


        Dim amount As Decimal = licenses.Sum(Function(x) x.FeeAmount)
        Dim penalties As Decimal = licenses.Sum(Function(x) x.Penalty)
        Dim totalPaid As Decimal = licenses.Sum(Function(x) x.TotalPaid)
        Dim penaltyPaid As Decimal = licenses.Sum(Function(x) x.PenaltyPaid)
        amount = amount + penalties + penaltyPaid - totalPaid
        Dim tAccount As cAccount = DataLayerHelper.GetAccount(accountid)
        tCreditCardAdditionalInfo.sbReceiptComment.AppendLine("License Renewal. Fee by " & tCreditCardAdditionalInfo.HowToMakePayment)
        ' For an exempt account the balance test is dropped, so every A or B LF return is paid,
        ' including ones with nothing due.
        Dim returns As List(Of cReturn) = tAccount.Returns.Where(Function(x) (x.Status.Trim = "A" Or x.Status.Trim = "B") AndAlso (x.TotalDue - x.TotalPaid > 0 OrElse exempt = True) AndAlso x.ReturnType = "LF").ToList
        For Each tReturnNew In returns
            ' A return whose year has no matching line is still marked paid, with zero fee
            ' amounts.
            PayLFReturn(tReturnNew, licenses.Where(Function(x) x.returnyear = tReturnNew.ReturnYear).ToList, "M")
            tReturnNew.TakeSnapshot("MakeLicensePayment")
        Next

        ' CreateLicensePaymentDbEntries reads the first return in the list, so at least one return
        ' must have been selected here.
        Dim tPayment = CreateLicensePaymentDbEntries(tAccount, returns, tCreditCardAdditionalInfo, Date.Now, amount)


        'The license payment applies to that return.
        'In the case of the new license fees, it applies the money to the license fee on that same return.
        Return tPayment.PaymentID

    End Function

    ''' <summary>
    ''' Books one payment in a fixed order. First a pending payment is saved as PENDING to obtain
    ''' its id, then the payment is saved pointing back to it. The pending payment is then saved
    ''' again as SUBMITTED with the new payment id. Only after that does each return get a pending
    ''' allocation and a payment allocation that carry the payment id. Reordering these saves would
    ''' leave one side of the link empty.
    ''' </summary>
    Public Shared Function CreateLicensePaymentDbEntries(tAccount As cAccount, returns As List(Of cReturn), tCreditCardAdditionalInfo As CreditCardAdditionalInfo, AsOfDate As Date, feeAmount As Decimal) As cPayment
        Dim DataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()


        Dim tPayment As cPayment = DataLayer.CF.NewcPayment

        Dim tPendingPayment As cPendingPayment = Nothing
        Dim PaymentSource As String = "M"
        tPendingPayment = New cPendingPayment(DataLayer.DataBase, DataLayer.Globals)
        ' These checks are independent Ifs, and each sets a payment type and source. Only ECHECK
        ' and CREDIT are marked as electronic source "E". A mode that matches none of them leaves
        ' the pending payment's type as constructed.
        If tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK" Then
            tPendingPayment.PaymentType = "CHECK"
            PaymentSource = "M"
        End If

        If tCreditCardAdditionalInfo.HowToMakePayment = "CASH" OrElse tCreditCardAdditionalInfo.HowToMakePayment = "ZERORETURN" Then
            tPendingPayment.PaymentType = "CASH"
            PaymentSource = "M"
        End If

        If tCreditCardAdditionalInfo.HowToMakePayment = "EXEMPT" Then
            tPendingPayment.PaymentType = "WAIVE"
            PaymentSource = "M"
        End If
        If tCreditCardAdditionalInfo.HowToMakePayment = "VOUCHER" Then
            tPendingPayment.PaymentType = "VOUCHER"
            PaymentSource = "M"
        End If
        If tCreditCardAdditionalInfo.HowToMakePayment = "ECHECK" Then
            tPendingPayment.PaymentType = "ECHECK"
            PaymentSource = "E"
        End If
        If tCreditCardAdditionalInfo.HowToMakePayment = "CREDIT" Then
            tPendingPayment.PaymentType = "CREDIT"
            PaymentSource = "E"
        End If
        If tCreditCardAdditionalInfo.HowToMakePayment = "PRIORCREDIT" Then
            tPendingPayment.PaymentType = "PRIORCREDIT"
            PaymentSource = "M"
        End If
        ' A blank mode or EXISTINGCREDIT counts as paying from prior credit only when there is
        ' existing account credit.
        If (tCreditCardAdditionalInfo.HowToMakePayment = "" OrElse tCreditCardAdditionalInfo.HowToMakePayment = "EXISTINGCREDIT") AndAlso tCreditCardAdditionalInfo.AmountOfExistingAccountCredit > 0 Then
            tPendingPayment.PaymentType = "PRIORCREDIT"
            PaymentSource = "M"
        End If
        If tAccount.AvailableCredit > 0 Then
            tPendingPayment.Comment = "Prior Credit " & tCreditCardAdditionalInfo.AmountOfExistingAccountCredit.ToString("c")
        End If
        Dim accountingDate1 As cAccountingDate = Nothing
        ' A Date compared with Nothing is compared with Date.MinValue, so any DistributionDate
        ' that has been set picks the closest accounting date. That date later overrides the
        ' accounting date on the payment and on every allocation.
        If tCreditCardAdditionalInfo.DistributionDate > Nothing Then
            accountingDate1 = DataLayerHelper.GetClosestAccountingDate(tCreditCardAdditionalInfo.DistributionDate)
        End If
        tPendingPayment.Comment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper

        tPendingPayment.Amount = feeAmount

        tPendingPayment.ReferenceNumber = tCreditCardAdditionalInfo.AuthorizationInvoice
        tPendingPayment.PaymentTypeClass.NSFEligible = False
        ' Only paper checks and electronic checks can bounce, so only these two are marked
        ' NSF-eligible.
        If tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK" OrElse tCreditCardAdditionalInfo.HowToMakePayment = "ECHECK" Then tPendingPayment.PaymentTypeClass.NSFEligible = True
        tPendingPayment.Status = "PENDING"
        Dim dNow As Date = Date.Now

        ' The payment is scheduled one second past midnight on the current day.
        tPendingPayment.ScheduledDate = New Date(dNow.Year, dNow.Month, dNow.Day, 0, 0, 1)
        ' The account info attached to the payment comes from the first return only.
        Dim tAccountInfo As cAccountInfo = DataLayerHelper.GetAccountInfo(returns(0).ReturnID)
        If tAccountInfo IsNot Nothing Then tPendingPayment.AccountInfoID = tAccountInfo.AccountInfoID


        tPendingPayment.CashierID = ExciseWebGlobal.CurrentUser.UserID
        'both posted directly into accounting and as a result we get paid at the time of the transaction...
        tPendingPayment.PaymentID = 0
        tPendingPayment.PaymentSource = PaymentSource

        tPendingPayment.Comment = ""
        tPendingPayment.ConvenienceFees = tCreditCardAdditionalInfo.ConvFee
        tPendingPayment.SubmittedDate = DataLayer.CurrentDate
        tPendingPayment.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
        tPendingPayment.AsOfDate = AsOfDate

        ' The save assigns PendingPaymentID, which the payment and the allocations below need.
        tPendingPayment.Save()

        tPayment.EComment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper

        tPayment.ConvenienceFees = tCreditCardAdditionalInfo.ConvFee
        tPayment.CardInfo = tCreditCardAdditionalInfo.BusGuid

        tPayment.PaymentAmount = tPendingPayment.Amount
        tPayment.PaymentSource = PaymentSource
        tPayment.AccountInfoID = tPendingPayment.AccountInfoID

        tPayment.ConfirmationDate = DataLayer.CurrentDate
        tPayment.ConfirmationNumber = tCreditCardAdditionalInfo.AuthorizationInvoice
        tPayment.CardInfo = tCreditCardAdditionalInfo.Last4Card
        tPayment.FromPendingPaymentID = tPendingPayment.PendingPaymentID
        tPayment.PostedDate = tPendingPayment.SubmittedDate

        tPayment.PaymentType = tPendingPayment.PaymentType
        tPayment.ReferenceNumber = tPendingPayment.ReferenceNumber
        tPayment.PaymentTypeClass.NSFEligible = tPendingPayment.PaymentTypeClass.NSFEligible
        tPayment.CashierID = ExciseWebGlobal.CurrentUser.UserID
        tPayment.Status = "OK"
        tPayment.AccountingDateID = DataLayer.CurrentAccountingDateID
        tPayment.CashierDate = DataLayer.CurrentAccountingDate.PrimaryDate
        If accountingDate1 IsNot Nothing Then
            tPayment.AccountingDateID = accountingDate1.AccountingDateID
            tPayment.CashierDate = accountingDate1.StartTime
        End If
        ' The save assigns PaymentID, which is then written back to the pending payment and to
        ' each allocation.
        tPayment.Save()

        tPendingPayment.Status = "SUBMITTED"
        tPendingPayment.PaymentID = tPayment.PaymentID
        tPendingPayment.Save()

        For Each returnNew In returns

            Dim dbPendingAllocation As New cPendingAllocation(DataLayer.DataBase, DataLayer.Globals)
            ' An existing pending allocation for the return is reused and repointed. When none
            ' exists, a fresh one is created.
            dbPendingAllocation.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & returnNew.ID)
            If dbPendingAllocation.PendingAllocationID < 1 Then
                dbPendingAllocation = New cPendingAllocation(DataLayer.DataBase, DataLayer.Globals)
            End If

            dbPendingAllocation.ReturnID = returnNew.ReturnID

            dbPendingAllocation.PendingPaymentID = tPendingPayment.PendingPaymentID
            ' PayLFReturn has already set TotalPaid to the full amount, so the whole return is
            ' allocated to this payment.
            dbPendingAllocation.Amount = returnNew.TotalPaid
            'We must apply the payment amounts, status, accountingdate, etc.
            dbPendingAllocation.Save()

            Dim tPayAlloc As New cPaymentAllocation(DataLayer.DataBase, DataLayer.Globals)
            With tPayAlloc
                .ReturnID = returnNew.ReturnID
                .AllocationAccountID = tAccount.AccountID
                ' Only the part not already applied is credited. For example, 120 paid with 20
                ' already applied gives 100.
                .TotalApplied = returnNew.TotalPaid - returnNew.TotalAppliedAmount
                .PaymentApplied = returnNew.TotalPaid - returnNew.TotalAppliedAmount
                .PrincipalOwed = returnNew.TotalPaid
                .PrincipalApplied = returnNew.TotalPaid
                .Status = "Pending"
                .AsOfDate = returnNew.AsOfDate
                'not calculated
                .InterestApplied = 0
                .PriorCredit = tAccount.AvailableCredit


                .Fee1Applied = returnNew.Fee1Paid

                .Fee1Owed = 0
                .Fee1Type = returnNew.Fee1Type
                .Fee1Description = returnNew.Fee1Description

                .Fee2Applied = returnNew.Fee2Paid
                .Fee2Owed = 0
                .Fee2Type = returnNew.Fee2Type
                .Fee2Description = returnNew.Fee2Description

                .Fee3Paid = returnNew.Fee3Paid
                .Fee3Amount = returnNew.Fee3Amount

                .Fee3Type = returnNew.Fee3Type
                .Fee3Description = returnNew.Fee3Description

                ' PenaltyApplied is filled from slot 3 only when that slot is typed PENALTY and
                ' has a positive amount.
                If returnNew.Fee3Amount > 0 And returnNew.Fee3Type = "PENALTY" Then
                    .PenaltyApplied = returnNew.Fee3Amount
                End If
                .Fee4Paid = returnNew.Fee4Paid

                .Fee4Amount = returnNew.Fee4Amount
                .Fee4Type = returnNew.Fee4Type
                .Fee4Description = returnNew.Fee4Description

                .Fee5Paid = returnNew.Fee5Paid
                .Fee5Amount = returnNew.Fee5Amount
                .Fee5Type = returnNew.Fee5Type
                .Fee5Description = returnNew.Fee5Description

                .Fee6Paid = returnNew.Fee6Paid
                .Fee6Amount = returnNew.Fee6Amount
                .Fee6Type = returnNew.Fee6Type
                .Fee6Description = returnNew.Fee6Description
                .AccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
                .AccountingDateID = DataLayer.CurrentAccountingDate.AccountingDateID
                ' The distribution date's accounting period replaces the current one when it was
                ' resolved above.
                If accountingDate1 IsNot Nothing Then
                    .AccountingDate = accountingDate1.StartTime
                    .AccountingDateID = accountingDate1.AccountingDateID
                End If
                .PaymentID = tPayment.PaymentID
                .Status = "OK"
                .Save()
            End With
        Next
        Return tPayment

    End Function

    ''' <summary>
    ''' Marks the return fully paid, with amount due, total paid and principal all equal to the sum
    ''' of the lines' fees and penalties plus any penalty already paid. For example, lines of 100
    ''' plus 10 penalty and 50 plus 0, with 5 penalty paid, give 165 and a balance of 0. It then
    ''' spreads the lines into slots: license fees in Fee1, hazmat in Fee2, penalty in Fee3, and
    ''' other fee codes in Fee4 to Fee6. Finally it saves the return.
    ''' </summary>
    Public Shared Function PayLFReturn(tReturnNew As cReturn, licenses As List(Of cLicenseStatus), ReturnSource As String) As cReturn
        'pays the license fee return with the license fees and penalties

        Dim DataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        Dim thisDate As Date = Date.Now

        Dim amount As Decimal = licenses.Sum(Function(x) (x.FeeAmount + x.Penalty))
        ' Penalty paid before this call is carried into the new total.
        amount = amount + tReturnNew.PenaltyPaid
        tReturnNew.LastPaymentDate = thisDate
        tReturnNew.ReturnSource = ReturnSource
        tReturnNew.Status = "P"
        tReturnNew.TotalPaid = amount
        tReturnNew.TotalDue = amount

        ' String.Contains is not affected by Option Compare Text, so only uppercase FEE4 and FEE5
        ' codes are taken out of the tax total.
        Dim nonLicenseFees As Decimal = licenses.Where(Function(x) x.FeeCode.Contains("FEE4") OrElse x.FeeCode.Contains("FEE5")).Sum(Function(x) x.FeeAmount)

        tReturnNew.TotalTaxDue = amount - nonLicenseFees

        tReturnNew.CouponTotalDue = amount
        tReturnNew.CouponTotalTaxDue = amount
        tReturnNew.Balance = 0
        tReturnNew.PrincipalPaid = amount

        tReturnNew.ModifyByUserID = DataLayer.CurrentUserID
        tReturnNew.ModifyDate = thisDate
        ' The cashier location is this literal unless the BT-only setting is on.
        Dim cashRegister As String = "VALBEVO"
        If DataLayer.Globals.Settings.BTOnlyNo_R_Returns Then
            cashRegister = "BT"
        End If
        tReturnNew.CashierLocation = cashRegister

        ' Fee1 takes its code and description from the first license-fee line. Without one, it
        ' falls back to LF and LicenseFee.
        Dim licenseFeeLine = licenses.Where(Function(x) x.LicenseFee).ToList
        Dim licenseFeeAmount As Decimal = licenseFeeLine.Sum(Function(x) x.FeeAmount)
        Dim feeCode As String = "LF"
        Dim feeDescription As String = "LicenseFee"
        If licenseFeeLine.Count > 0 Then
            feeCode = licenseFeeLine(0).FeeCode
            feeDescription = licenseFeeLine(0).FeeDescription
        End If

        ' Fee2 works the same way for hazmat lines, falling back to the label Hazmat.
        Dim hazmatFeeLine = licenses.Where(Function(x) x.Hazmat).ToList
        Dim hazmatFeeAmount As Decimal = hazmatFeeLine.Sum(Function(x) x.FeeAmount)
        Dim feeCodeHazmat As String = "Hazmat"
        Dim feeDescriptionHazmat As String = "Hazmat"
        If hazmatFeeLine.Count > 0 Then
            feeCodeHazmat = hazmatFeeLine(0).FeeCode
            feeDescriptionHazmat = hazmatFeeLine(0).FeeDescription
        End If

        Dim penalty As Decimal = licenses.Sum(Function(x) x.Penalty)
        ' An existing penalty-paid value is kept, and only a zero one takes the lines' penalty.
        If tReturnNew.PenaltyPaid = 0 Then tReturnNew.PenaltyPaid = penalty

        tReturnNew.Fee1Amount = licenseFeeAmount
        tReturnNew.Fee1Paid = licenseFeeAmount
        tReturnNew.Fee1Type = feeCode
        If feeDescription <> String.Empty Then tReturnNew.Fee1Description = feeDescription

        tReturnNew.Fee2Amount = hazmatFeeAmount
        tReturnNew.Fee2Paid = hazmatFeeAmount
        tReturnNew.Fee2Type = feeCodeHazmat
        tReturnNew.Fee2Description = feeDescriptionHazmat

        ' When there is no penalty, slot 3 is cleared so that an earlier penalty cannot stay on
        ' the return.
        If penalty > 0 Then
            tReturnNew.Fee3Amount = penalty
            tReturnNew.Fee3Paid = penalty
            tReturnNew.Fee3Type = "PENALTY"
            tReturnNew.Fee3Description = "PenaltyFee"

            ' A fee type whose ProgramControl is PENALTY, if one is configured, supplies the code
            ' and description for slot 3.
            Dim feeType As cFeeType = DataLayer.Globals.FeeTypes.Where(Function(x) x.ProgramControl IsNot Nothing).FirstOrDefault(Function(x) x.ProgramControl.Equals("PENALTY", StringComparison.CurrentCultureIgnoreCase))

            If feeType IsNot Nothing Then
                tReturnNew.Fee3Type = feeType.FeeTypeCode
                tReturnNew.Fee3Description = feeType.FeeTypeDescription
            End If
        Else
            tReturnNew.Fee3Amount = 0
            tReturnNew.Fee3Paid = 0
            tReturnNew.Fee3Type = ""
            tReturnNew.Fee3Description = ""
        End If

        'the other fees go into fee 4, 5 and 6

        If Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso Not DataLayer.Settings.CountyName.ToLower.Contains("volusia") Then
            ' Lines that are neither license fees nor hazmat and do have a code are grouped by
            ' code. The first three groups, in order of first appearance, fill slots 4 to 6. For
            ' example, codes X, Y, X, Z, W give Fee4 as the sum of both X lines, Fee5 as Y and
            ' Fee6 as Z, and W is dropped. An unused slot is cleared.
            Dim fe = licenses.Where(Function(x) x.LicenseFee = False AndAlso x.Hazmat = False AndAlso String.IsNullOrWhiteSpace(x.FeeCode) = False).GroupBy(Function(x) x.FeeCode).Take(3).ToList
            If fe.Count > 0 Then
                tReturnNew.Fee4Amount = fe(0).Sum(Function(x) x.FeeAmount)
                tReturnNew.Fee4Paid = tReturnNew.Fee4Amount
                tReturnNew.Fee4Type = fe(0).Key
                tReturnNew.Fee4Description = fe(0).ElementAtOrDefault(0).FeeDescription
            Else
                tReturnNew.Fee4Amount = 0
                tReturnNew.Fee4Paid = 0
                tReturnNew.Fee4Type = ""
                tReturnNew.Fee4Description = ""
            End If
            If fe.Count > 1 Then
                tReturnNew.Fee5Amount = fe(1).Sum(Function(x) x.FeeAmount)
                tReturnNew.Fee5Paid = tReturnNew.Fee5Amount
                tReturnNew.Fee5Type = fe(1).Key
                tReturnNew.Fee5Description = fe(1).ElementAtOrDefault(0).FeeDescription
            Else
                tReturnNew.Fee5Amount = 0
                tReturnNew.Fee5Paid = 0
                tReturnNew.Fee5Type = ""
                tReturnNew.Fee5Description = ""
            End If
            If fe.Count > 2 Then
                tReturnNew.Fee6Amount = fe(2).Sum(Function(x) x.FeeAmount)
                tReturnNew.Fee6Paid = tReturnNew.Fee6Amount
                tReturnNew.Fee6Type = fe(2).Key
                tReturnNew.Fee6Description = fe(2).ElementAtOrDefault(0).FeeDescription
            Else
                tReturnNew.Fee6Amount = 0
                tReturnNew.Fee6Paid = 0
                tReturnNew.Fee6Type = ""
                tReturnNew.Fee6Description = ""
            End If
        Else
            ' Slots 4 to 6 are touched here only when the county name contains volusia and the
            ' BT-only setting is on. Every other combination that reaches this branch leaves them
            ' unchanged.
            If DataLayer.Settings.CountyName.ToLower.Contains("volusia") AndAlso DataLayer.Settings.BTOnlyNo_R_Returns Then
                ' The first FEE4 line decides slot 4. A positive Fee4Amount is recorded as paid
                ' and a zero one as nothing paid, and either way the balance is 0. A negative
                ' amount leaves the slot as it was.
                Dim lien As cLicenseStatus = licenses.Where(Function(x) x.FeeCode = "FEE4").FirstOrDefault
                If Not lien Is Nothing Then
                    If lien.FeeCode = "FEE4" AndAlso lien.Fee4Amount > 0 Then
                        tReturnNew.Fee4Paid = lien.Fee4Amount
                        tReturnNew.Fee4Balance = 0
                    ElseIf lien.Fee4Amount = 0 Then
                        tReturnNew.Fee4Paid = 0
                        tReturnNew.Fee4Balance = 0

                    End If
                End If
                ' Slot 5 follows the same rule, using the first FEE5 line.
                Dim fddr As cLicenseStatus = licenses.Where(Function(x) x.FeeCode = "FEE5").FirstOrDefault
                If Not fddr Is Nothing Then
                    If fddr.FeeCode = "FEE5" AndAlso fddr.Fee5Amount > 0 Then
                        tReturnNew.Fee5Paid = fddr.Fee5Amount
                        tReturnNew.Fee5Balance = 0
                    ElseIf fddr.Fee5Amount = 0 Then
                        tReturnNew.Fee5Paid = 0
                        tReturnNew.Fee5Balance = 0
                    End If
                End If
            End If
        End If


        tReturnNew.Save()
        Return tReturnNew
    End Function

    ''' <summary>
    ''' Recomputes the license lines for the account's user, with exemption off and active accounts
    ''' only, so the account used is whichever one GetAccountForPendingLicenses picks for that user.
    ''' It then totals license, hazmat and penalty amounts per return and rewrites those returns'
    ''' fee slots and totals. Lines for returns not in the recomputed list leave those returns
    ''' unchanged.
    ''' </summary>
    Public Sub UpdateLicenseFeeReturnsWithFees(tAccount As cAccount, returnType As String)
        'we are going to just hard code this to use the LF, or Obligations on the Account Page
        'we dont need licenses at this point, just need to take the return and update the fee amounts
        'for the one and only license fee

        Dim DataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        Dim tlicenseStatus As List(Of cLicenseStatus) = PendingLicenseByAccountidListWithFeesCurrent(DataLayer, tAccount.UserID, returnType, False, True)

        Dim feesByReturn As New Dictionary(Of Integer, cReturnBTFees)
        For Each lpd In tlicenseStatus
            Dim returnFees As cReturnBTFees
            ' The accumulator is created on a return's first line, and the lines that follow add
            ' to it.
            If Not feesByReturn.ContainsKey(lpd.ReturnId) Then
                returnFees = New cReturnBTFees
                returnFees.returnid = lpd.ReturnId
                returnFees.totalPenaltyFromUnpaidLFReturns = 0
                feesByReturn.Add(lpd.ReturnId, returnFees)
            End If
            returnFees = feesByReturn(lpd.ReturnId)
            ' A "200" code on a non-hazardous line is counted as a license fee, so only hazardous
            ' "200" lines reach the hazmat total.
            If lpd.FeeCode = "200" AndAlso Not lpd.DepartmentOrClassificationDescription.ToLower.Contains("hazardous") Then
                lpd.FeeCode = "LF"
            End If
            ' Codes other than LF, LE, HW and 200 add nothing to either total, but their penalty
            ' is still summed below.
            If lpd.FeeCode = "LF" Or lpd.FeeCode = "LE" Then
                returnFees.totalLF = returnFees.totalLF + lpd.FeeAmount
            End If
            If lpd.FeeCode = "HW" Or lpd.FeeCode = "200" Then
                returnFees.totalHZ = returnFees.totalHZ + lpd.FeeAmount
            End If
            returnFees.totalPenalty = returnFees.totalPenalty + lpd.Penalty
        Next

        For Each kv In feesByReturn

            Dim tReturn As cReturn = DataLayerHelper.GetReturnById(kv.Value.returnid)
            ' Each rewritten return is given sequence number 1.
            tReturn.SequenceNumber = 1
            tReturn.Fee1Amount = kv.Value.totalLF
            tReturn.Fee1Type = returnType
            tReturn.Fee1Description = "LicenseFee"
            ' An estimate return is set to status I, which is the status
            ' GetReturnsForPendingLicense looks for on LE returns.
            If returnType = "LE" Then
                tReturn.Status = "I"
                tReturn.Fee1Description = "License Fee Estimate"
            End If
            tReturn.Fee2Amount = kv.Value.totalHZ
            ' Any positive hazmat total is replaced by the county's fixed amount when the volusia
            ' setting applies, since a blank code qualifies. Otherwise the summed total stays.
            If kv.Value.totalHZ > 0 Then 'volusia county hazardous waste
                SetVolusiaCountyHazardousWasteFeeByYear(tReturn.Fee2Amount, tReturn, "")
            End If
            tReturn.Fee2Type = "HW"
            tReturn.Fee2Description = "Hazmat"
            tReturn.Penalty = kv.Value.totalPenalty

            ' For example, Fee1 of 100 and Fee2 of 41 with the other slots at 0, a penalty of 10,
            ' no interest and 50 paid give a tax due of 141, a total due of 151 and a balance of
            ' 101.
            tReturn.TotalTaxDue = tReturn.Fee1Amount + tReturn.Fee2Amount + tReturn.Fee3Amount + tReturn.Fee4Amount + tReturn.Fee5Amount
            tReturn.TotalDue = tReturn.TotalTaxDue + tReturn.Penalty + tReturn.Interest
            tReturn.Balance = tReturn.TotalDue - tReturn.TotalPaid
            tReturn.Save()

        Next

    End Sub

    ''' <summary>
    ''' Reads the saved license lines for the user's account, joined to each line's return so the
    ''' return's penalty paid is available. Unlike PendingLicenseByAccountidListWithFeesCurrent, it
    ''' prices nothing and takes amounts exactly as stored. An account that cannot be found yields
    ''' an empty list.
    ''' </summary>
    Public Function LoadLicenseStatusDetail(dl As ExciseDataLayer, userid As Integer, returnType As String, exempt As Boolean, activeAccountsOnly As Boolean) As List(Of cLicenseStatus)

        Dim lstLicenseStatus As New List(Of cLicenseStatus)
        Dim account As cAccount = GetAccountForPendingLicenses(activeAccountsOnly, userid)
        If account Is Nothing Then
            Return lstLicenseStatus
        End If

        Using cn As New SqlConnection(dl.DataBase.GetConnectionStringFull())
            cn.Open()


            Using cmd = cn.CreateCommand()

                cmd.Connection = cn

                cmd.CommandText = String.Format("select tblLicenseStatusDetail.*, tblreturn.penaltypaid from tblLicenseStatusDetail (nolock)
                            inner join tblreturn  (nolock) on tblLicenseStatusDetail.returnId=tblreturn.returnid where tblLicenseStatusDetail.accountid={0}", account.AccountID)

                Dim ctr As Integer = 0
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If (dr.HasRows) Then
                        While dr.Read()
                            ctr = ctr + 1

                            Dim licenseStatus As New cLicenseStatus
                            licenseStatus.Accountid = DataLayerHelper.ObjectToInt(dr("Accountid"))
                            licenseStatus.RentalPropertyId = DataLayerHelper.ObjectToInt(dr("RentalPropertyId"))
                            licenseStatus.DepartmentOrClassificationDescription = DataLayerHelper.ObjectToString(dr("DepartmentOrClassificationDescription"))
                            licenseStatus.FeeAmount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            ' FEE4 and FEE5 amounts are mirrored into Fee4Amount and Fee5Amount,
                            ' because PayLFReturn reads those fields for the volusia BT-only
                            ' slots.
                            If DataLayerHelper.ObjectToString(dr("FeeCode")) = "FEE4" Then
                                licenseStatus.Fee4Amount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            ElseIf DataLayerHelper.ObjectToString(dr("FeeCode")) = "FEE5" Then
                                licenseStatus.Fee5Amount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            End If
                            licenseStatus.Penalty = DataLayerHelper.ObjectToDecimal(dr("Penalty"))
                            ' Only the first row read carries the return's penalty paid.
                            ' MakeLicensePayment sums PenaltyPaid across lines, so this counts it
                            ' once rather than once per line.
                            If ctr = 1 Then
                                licenseStatus.PenaltyPaid = DataLayerHelper.ObjectToDecimal(dr("PenaltyPaid"))
                            Else
                                licenseStatus.PenaltyPaid = 0
                            End If
                            licenseStatus.PaymentFrequency = DataLayerHelper.ObjectToString(dr("PaymentFrequency"))
                            licenseStatus.HasSubAccounts = DataLayerHelper.ObjectToBoolean(dr("HasSubAccounts"))
                            licenseStatus.PayThisLicense = DataLayerHelper.ObjectToBoolean(dr("PayThisLicense"))
                            licenseStatus.LicenseNumber = DataLayerHelper.ObjectToString(dr("LicenseNumber"))
                            licenseStatus.Username = DataLayerHelper.ObjectToString(dr("Username"))
                            licenseStatus.FeeCode = DataLayerHelper.ObjectToString(dr("FeeCode"))
                            ' Normal codes take their description from the configured fee type.
                            ' FEE4, FEE5 and blank codes use the stored description instead, and
                            ' only those rows keep their detail id.
                            If licenseStatus.FeeCode <> String.Empty AndAlso licenseStatus.FeeCode.Contains("FEE4") = False AndAlso licenseStatus.FeeCode.Contains("FEE5") = False Then
                                licenseStatus.FeeDescription = GetFeeTypedescription(licenseStatus.FeeCode)
                            Else
                                licenseStatus.FeeDescription = DataLayerHelper.ObjectToString(dr("DepartmentOrClassificationDescription"))
                                licenseStatus.LicenseStatusDetailID = DataLayerHelper.ObjectToInt(dr("LicenseStatusDetailID"))
                            End If
                            licenseStatus.Hazmat = DataLayerHelper.ObjectToBoolean(dr("Hazmat"))
                            licenseStatus.LicenseFee = DataLayerHelper.ObjectToBoolean(dr("LicenseFee"))
                            licenseStatus.ExtraFee = DataLayerHelper.ObjectToBoolean(dr("ExtraFee"))
                            licenseStatus.FeeID = DataLayerHelper.ObjectToString(dr("FeeID"))
                            licenseStatus.returnyear = DataLayerHelper.ObjectToInt(dr("Year"))
                            licenseStatus.ReturnId = DataLayerHelper.ObjectToInt(dr("ReturnId"))
                            licenseStatus.BTLincenseYearMultipler = DataLayerHelper.ObjectToDecimal(dr("BTLincenseYearMultipler"))

                            licenseStatus.LicenseBeginDate = DataLayerHelper.ObjectToDateTime(dr("LicenseBeginDate"))

                            licenseStatus.TotalPaid = DataLayerHelper.ObjectToDecimal(dr("TotalPaid"))
                            licenseStatus.ExemptionPercentage = DataLayerHelper.ObjectToDecimal(dr("ExemptionPercentage"))

                            licenseStatus.NumberOfUnits = DataLayerHelper.ObjectToInt(dr("NumberOfUnits"))
                            licenseStatus.totalPriorPayments = DataLayerHelper.ObjectToDecimal(dr("totalPriorPayments"))
                            licenseStatus.rdcDepartmentID = DataLayerHelper.ObjectToInt(dr("rdcDepartmentID"))
                            licenseStatus.rdcClassificationID = DataLayerHelper.ObjectToInt(dr("rdcClassificationID"))
                            licenseStatus.RentalPropertyStatus = DataLayerHelper.ObjectToString(dr("RentalPropertyStatus"))

                            lstLicenseStatus.Add(licenseStatus)
                        End While
                    End If
                End Using
            End Using
        End Using
        Return lstLicenseStatus
    End Function

    ''' <summary>
    ''' Returns the description of the first configured fee type whose code matches FeeCode,
    ''' ignoring case.
    ''' </summary>
    Public Function GetFeeTypedescription(FeeCode As String) As String
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim ft As cFeeType = dl.Globals.FeeTypes.FirstOrDefault(Function(x) FeeCode.Equals(x.FeeTypeCode, StringComparison.CurrentCultureIgnoreCase))
        Return ft.FeeTypeDescription
    End Function
    ''' <summary>
    ''' Appends the rows returned by the given SQL to the caller's list without clearing it. It then
    ''' refreshes each line's begin date and status from its rental property and flags the lines
    ''' that belong to the account's latest return year. Lines flagged this way whose property is no
    ''' longer active are removed, and every FEE4 and FEE5 line is removed.
    ''' </summary>
    Public Shared Sub LoadLicenseStatusDetailSnapshot(lstLicenseStatusYoungestSnaphot As List(Of cLicenseStatus), sql As String)
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer


        Using cn As New SqlConnection(dl.DataBase.GetConnectionStringFull())
            cn.Open()

            Using cmd = cn.CreateCommand()
                cmd.Connection = cn
                cmd.CommandText = sql
                Using dr As SqlDataReader = cmd.ExecuteReader()
                    If dr.HasRows Then
                        While dr.Read()
                            Dim licenseStatus As New cLicenseStatus

                            licenseStatus.LicenseStatusDetailID = DataLayerHelper.ObjectToInt(dr("LicenseStatusDetailID"))
                            licenseStatus.Accountid = DataLayerHelper.ObjectToInt(dr("Accountid"))
                            licenseStatus.RentalPropertyId = DataLayerHelper.ObjectToInt(dr("RentalPropertyId"))
                            licenseStatus.DepartmentOrClassificationDescription = DataLayerHelper.ObjectToString(dr("DepartmentOrClassificationDescription"))
                            licenseStatus.FeeAmount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            If DataLayerHelper.ObjectToString(dr("FeeCode")) = "FEE4" Then
                                licenseStatus.Fee4Amount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            ElseIf DataLayerHelper.ObjectToString(dr("FeeCode")) = "FEE5" Then
                                licenseStatus.Fee5Amount = DataLayerHelper.ObjectToDecimal(dr("FeeAmount"))
                            End If
                            licenseStatus.Penalty = DataLayerHelper.ObjectToDecimal(dr("Penalty"))
                            licenseStatus.PaymentFrequency = DataLayerHelper.ObjectToString(dr("PaymentFrequency"))
                            licenseStatus.HasSubAccounts = DataLayerHelper.ObjectToBoolean(dr("HasSubAccounts"))
                            licenseStatus.PayThisLicense = DataLayerHelper.ObjectToBoolean(dr("PayThisLicense"))
                            licenseStatus.LicenseNumber = DataLayerHelper.ObjectToString(dr("LicenseNumber"))
                            licenseStatus.Username = DataLayerHelper.ObjectToString(dr("Username"))
                            licenseStatus.FeeCode = DataLayerHelper.ObjectToString(dr("FeeCode"))
                            licenseStatus.Hazmat = DataLayerHelper.ObjectToBoolean(dr("Hazmat"))
                            licenseStatus.LicenseFee = DataLayerHelper.ObjectToBoolean(dr("LicenseFee"))
                            licenseStatus.ExtraFee = DataLayerHelper.ObjectToBoolean(dr("ExtraFee"))
                            licenseStatus.FeeID = DataLayerHelper.ObjectToString(dr("FeeID"))
                            licenseStatus.returnyear = DataLayerHelper.ObjectToInt(dr("Year"))
                            licenseStatus.ReturnId = DataLayerHelper.ObjectToInt(dr("ReturnId"))
                            licenseStatus.BTLincenseYearMultipler = DataLayerHelper.ObjectToDecimal(dr("BTLincenseYearMultipler"))

                            licenseStatus.LicenseBeginDate = DataLayerHelper.ObjectToDateTime(dr("LicenseBeginDate"))

                            licenseStatus.TotalPaid = DataLayerHelper.ObjectToDecimal(dr("TotalPaid"))
                            licenseStatus.ExemptionPercentage = DataLayerHelper.ObjectToDecimal(dr("ExemptionPercentage"))

                            licenseStatus.NumberOfUnits = DataLayerHelper.ObjectToInt(dr("NumberOfUnits"))
                            licenseStatus.totalPriorPayments = DataLayerHelper.ObjectToDecimal(dr("totalPriorPayments"))
                            licenseStatus.rdcDepartmentID = DataLayerHelper.ObjectToInt(dr("rdcDepartmentID"))
                            licenseStatus.rdcClassificationID = DataLayerHelper.ObjectToInt(dr("rdcClassificationID"))
                            licenseStatus.RentalPropertyStatus = DataLayerHelper.ObjectToString(dr("RentalPropertyStatus"))
                            ' Every line starts unflagged, and the pass further down decides the
                            ' final value.
                            licenseStatus.CurrentLicenseLOBUnitsMayChange = False
                            lstLicenseStatusYoungestSnaphot.Add(licenseStatus)
                        End While
                    End If
                End Using
            End Using
        End Using

        ' The account used for the latest-return lookup is that of the last line's property.
        Dim accountid As Integer = 0
        For Each licenseStatus In lstLicenseStatusYoungestSnaphot
            Dim sql1 As String = "select top(1) * from tblRentalProperty (nolock) where RentalPropertyId = __RentalPropertyId__ ".Replace("__RentalPropertyId__", licenseStatus.RentalPropertyId.ToString)
            Dim rentalProperty As cRentalProperty = DataLayerHelper.GetRentalPropertyBySql(sql1)
            ' The current property values replace the stored ones, so a changed begin date or
            ' status counts from here on.
            licenseStatus.LicenseBeginDate = rentalProperty.RDCLicenseBeginDate
            licenseStatus.RentalPropertyStatus = rentalProperty.Status

            accountid = rentalProperty.AccountID
        Next
        ' The latest return year of the account decides which lines count as current.
        Dim sql2 As String = "select top(1) * from tblReturn (nolock) where accountid = __accountid__  order by returnyear desc".Replace("__accountid__", accountid.ToString)
        Dim tReturn As cReturn = DataLayerHelper.GetReturnSql(sql2)
        Dim returnyear As Integer = tReturn.ReturnYear
        For Each licenseStatus In lstLicenseStatusYoungestSnaphot
            Dim returnYearToCompare As Integer = tReturn.ReturnYear
            ' A license begun in July, August or September of the year before the latest return
            ' year also counts the previous year as current. For example, with a latest return
            ' year of 2024 and a begin date in August 2023, lines for 2023 and 2024 are both
            ' flagged. With a begin date in October 2023, only 2024 is flagged.
            If licenseStatus.LicenseBeginDate.Month >= 7 Then
                If licenseStatus.LicenseBeginDate.Month <= 9 Then
                    If licenseStatus.LicenseBeginDate.Year + 1 = returnyear Then
                        returnYearToCompare = returnyear - 1
                    End If
                End If
            End If
            If licenseStatus.returnyear = returnyear Or licenseStatus.returnyear = returnYearToCompare Then
                licenseStatus.CurrentLicenseLOBUnitsMayChange = True
            Else
                licenseStatus.CurrentLicenseLOBUnitsMayChange = False
            End If
        Next
        ' The loop walks a copy so the list can be changed while it runs. A line removed by both
        ' tests is harmless, because the second Remove just returns False.
        For Each ls In lstLicenseStatusYoungestSnaphot.ToList
            If ls.CurrentLicenseLOBUnitsMayChange = True AndAlso ls.RentalPropertyStatus <> "A" Then
                lstLicenseStatusYoungestSnaphot.Remove(ls)
            End If

            If ls.FeeCode = "FEE4" OrElse ls.FeeCode = "FEE5" Then
                lstLicenseStatusYoungestSnaphot.Remove(ls)
            End If
        Next
    End Sub
End Class
