' Holds a tax return's stored fields and the logic built on them. It saves the return with or
' without recalculation, lazily loads and clears its child collections, and builds PDF merge
' fields from the return, its account, the owning user and the first rental property.
' Balance-at-date lookups replay valid payments in posted order and keep the last balance
' allocated to this return, and GenerateInterestCalcJavaScript emits a JavaScript switch of
' per-diem rates keyed by months after the due date. Amend-down support writes an AMENDED payment
' plus negated allocation amounts that a later sum reads back, while shared, lock-guarded methods
' track amends in progress for five minutes.
Imports System.Text
Imports FENRIZA.SharedRemoting
Imports Newtonsoft.Json

Partial Public Class cReturn
    Inherits ExciseBaseDataItem

#Region "Autonumber ID"

#End Region

#Region "Save Events"

    ''' <summary>
    ''' Saves the base record, then any child collections that have been loaded; collections never
    ''' touched stay Nothing and are skipped. The base save's result is returned and child save
    ''' results are ignored.
    ''' </summary>
    Public Function SaveWithoutRecalucate() As Integer
        Dim result As Integer = MyBase.Save()
        If Not _Notes Is Nothing Then
            ' Blank notes are flagged for deletion before the save so they are removed instead of
            ' stored, and every remaining note's NoteLinkID is overwritten with this return's ID.
            _Notes.MarkBlankNotesAsDeleted()
            For Each n As cNote In _Notes
                n.NoteLinkID = Me.ID
            Next

            _Notes.Save()
        End If
        If Not _Documents Is Nothing Then _Documents.Save()
        If Not _SubReturns Is Nothing Then _SubReturns.Save()
        Return result
    End Function
    ''' <summary>
    ''' Recalculates derived amounts with all three flags False before saving; callers that must
    ''' keep amounts exactly as set should call SaveWithoutRecalucate instead.
    ''' </summary>
    Public Overrides Function Save() As Integer
        CalcFromExemptandGross(False, False, False)
        Return SaveWithoutRecalucate()

    End Function

#End Region

#Region "Overrides"
    Public Overrides Sub Refresh()
        MyBase.Refresh()

        ' Clearing the cached children after the base refresh makes the next property access
        ' reload them from the database.
        RefreshChildren()
    End Sub
    Public Sub RefreshChildren()
        ' Each cache is set to Nothing rather than cleared, so the lazy getters such as Payments
        ' rebuild the collection on next use.
        _Payments = Nothing
        _Notes = Nothing
        _PendingPaymentCount = Nothing
        _SubReturns = Nothing
        _SnapshotReturns = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Loaded once per instance and cached; later reads return the same collection until
    ''' RefreshChildren clears it.
    ''' </summary>
    Public ReadOnly Property Payments() As cPayments
        Get
            If _Payments Is Nothing Then
                _Payments = New cPayments(_DB, GlobalClass)
                _Payments.LoadByReturnID(Me.ID)
            End If
            Return _Payments
        End Get
    End Property

    ''' <summary>
    ''' Reloads on every read and replaces the cached Payments collection, so a later Payments read
    ''' returns the void-excluded list until RefreshChildren runs.
    ''' </summary>
    Public ReadOnly Property PaymentsExcludeVoids() As cPayments
        Get
            _Payments = New cPayments(_DB, GlobalClass)
            _Payments.LoadByReturnID_ExcludeVoids(Me.ID)
            Return _Payments
        End Get
    End Property

#Region "AutoProperties"

#End Region
#Region "Base Functions"


    ''' <summary>
    ''' CType returns Nothing when there is no parent collection and throws InvalidCastException
    ''' when the parent is another collection type.
    ''' </summary>
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Overloads Property ParentReturns() As cReturns
        Get
            Return CType(Me.ParentCollection, cReturns)
        End Get
    End Property



    ''' <summary>
    ''' Backing field shared by ID and ReturnID, so both properties always read and write the same
    ''' value.
    ''' </summary>
    Private _ReturnID As Integer = 0
    ''' <summary>
    ''' Setting ID writes the field directly and raises no ValueChanged notification, unlike the
    ''' ReturnID setter.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._ReturnID
        End Get
        Set(Value As Integer)
            Me._ReturnID = Value
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key Identity", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnID")> _
    Public Property ReturnID() As Integer
        Get
            Return _ReturnID
        End Get
        Set(Value As Integer)
            ' Only an actual change is reported to ValueChanged; assigning the current value
            ' leaves change tracking untouched.
            If _ReturnID <> Value Then
                ValueChanged("ReturnID", _ReturnID, Value)
                _ReturnID = Value
            End If
        End Set
    End Property

    Private _AccountID As Integer = 0
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Organization Foreign Key", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="AccountID")> _
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(Value As Integer)
            If _AccountID <> Value Then
                ValueChanged("AccountID", _AccountID, Value)
                _AccountID = Value
            End If
        End Set
    End Property

    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Return Date, or Period", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="LastPaymentDate")> _
    Public Property LastPaymentDate() As Date
        Get
            Return _LastPaymentDate
        End Get
        Set(Value As Date)
            If _LastPaymentDate <> Value Then
                ValueChanged("LastPaymentDate", _LastPaymentDate, Value)
                _LastPaymentDate = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every stored value starts at zero, an empty string or False, so a new return begins with no
    ''' amounts, flags or fee data.
    ''' </summary>
    Private _SubmittedBy As Integer = 0
    Private _SequenceNumber As Integer = 0
    Private _ReturnType As String = String.Empty
    Private _ReturnSource As String = String.Empty
    Private _ReturnYear As Integer = 0
    Private _ReturnMonth As Integer = 0
    Private _Status As String = String.Empty
    Private _GrossReceipts As Decimal = 0.0
    Private _ExemptReceipts As Decimal = 0.0
    Private _TaxableReceipts As Decimal = 0.0
    Private _TotalTaxDue As Decimal = 0.0
    Private _CollectionAllowance As Decimal = 0.0
    Private _Penalty As Decimal = 0.0
    Private _Interest As Decimal = 0.0
    Private _TotalDue As Decimal = 0.0
    Private _Balance As Decimal = 0.0
    Private _TotalPaid As Decimal = 0.0
    Private _PenaltyPaid As Decimal = 0.0
    Private _InterestPaid As Decimal = 0.0
    Private _PrincipalPaid As Decimal = 0.0
    Private _OverPaid As Decimal = 0.0
    Private _OverShort As Decimal = 0.0
    Private _PenaltyBalance As Decimal = 0.0
    Private _InterestBalance As Decimal = 0.0
    Private _PrincipalBalance As Decimal = 0.0
    Private _ZeroBalanceReturn As Boolean = False
    Private _WaivePenalty As Boolean = False
    Private _WaiveInterest As Boolean = False
    Private _KeepCollectionAllowance As Boolean = False
    Private _OverrideTotalTaxDue As Boolean = False
    Private _TaxableNightsSold As Integer = 0
    Private _TaxExemptNightsSold As Integer = 0
    Private _CouponTaxableReceipts As Decimal = 0.0
    Private _CouponCollectionAllowance As Decimal = 0.0
    Private _CouponTotalTaxDue As Decimal = 0.0
    Private _CouponPenalty As Decimal = 0.0
    Private _CouponInterest As Decimal = 0.0
    Private _CouponTotalDue As Decimal = 0.0
    ''' <summary>
    ''' Fees 1 through 6 each use the same five fields: amount, type, description, amount paid and
    ''' balance.
    ''' </summary>
    Private _Fee1Amount As Decimal = 0.0
    Private _Fee1Type As String = String.Empty
    Private _Fee1Description As String = String.Empty
    Private _Fee1Paid As Decimal = 0.0
    Private _Fee1Balance As Decimal = 0.0
    Private _Fee2Amount As Decimal = 0.0
    Private _Fee2Type As String = String.Empty
    Private _Fee2Description As String = String.Empty
    Private _Fee2Paid As Decimal = 0.0
    Private _Fee2Balance As Decimal = 0.0
    Private _TaxRate As Decimal = 0.0
    Private _CalcEqualsActual As Boolean = False
    Private _CreditAudit As Boolean = False
    Private _UseSubAccountDetail As Boolean = False
    Private _CreateByUserID As Integer = 0
    Private _ModifyByUserID As Integer = 0
    Private _MailInPayment As Boolean = False
    Private _NightsRented As Integer = 0
    Private _ReturnLockedFromTaxPayer As Boolean = False
    Private _RewardPoints As Decimal = 0
    Private _AsOfDateOverride As Date = Date.MinValue
    Private _Fee3Amount As Decimal = 0.0
    Private _Fee3Type As String = String.Empty
    Private _Fee3Description As String = String.Empty
    Private _Fee3Paid As Decimal = 0.0
    Private _Fee3Balance As Decimal = 0.0

    Private _Fee4Amount As Decimal = 0.0
    Private _Fee4Type As String = String.Empty
    Private _Fee4Description As String = String.Empty
    Private _Fee4Paid As Decimal = 0.0
    Private _Fee4Balance As Decimal = 0.0

    Private _Fee5Amount As Decimal = 0.0
    Private _Fee5Type As String = String.Empty
    Private _Fee5Description As String = String.Empty
    Private _Fee5Paid As Decimal = 0.0
    Private _Fee5Balance As Decimal = 0.0


    Private _Fee6Amount As Decimal = 0.0
    Private _Fee6Type As String = String.Empty
    Private _Fee6Description As String = String.Empty
    Private _Fee6Paid As Decimal = 0.0
    Private _Fee6Balance As Decimal = 0.0

    ''' <summary>
    ''' The runtime serializer skips this field, and Json.NET omits it from output whenever it is
    ''' Nothing.
    ''' </summary>
    <JsonProperty(NullValueHandling:=NullValueHandling.Ignore)>
    <System.NonSerialized()>
    Private _ControlEntryObject As Object = Nothing

    Private _BTLincenseYearMultipler As Decimal = 0.0


#Region "Last Amended Date"

#End Region

    Private _OtherPartyAlsoFilingGrossReceipts As Integer = 0

    Private _ReturnLockedFromTaxEdit As Boolean = False


    Private _OnLineBookings As Integer = 0
    Private _SubAccountsActiveWhenSubmitted As Integer = 0
    Private _CashierLocation As String = String.Empty

    Private _CashierAccountNumber As String = String.Empty
    Private _CashierPaidBy As String = String.Empty

    Private _ConversionFlags As String = String.Empty


#End Region
#Region "GetFieldsInPDF"
    ''' <summary>
    ''' Fills the collection in a fixed order: account, global settings, owning user, this return,
    ''' then the first rental property and the composed address, names and period fields.
    ''' </summary>
    Public Function GetFieldsForPDF() As FENRIZALib.FieldsCollection
        Dim RetFields As New FENRIZALib.FieldsCollection
        Dim act As New cAccount(_DB, GlobalClass)
        Dim FullAddress As String = ""
        Dim owningUser As cUser
        Dim rp As cRentalProperty
        Dim PhysicalAddress As String
        Dim PhoneNum As String


        act.Load(Me.AccountID)
        act.AddToFieldsCollection(RetFields)
        Me.GlobalClass.Settings.AddSettingsToFieldsCollection(RetFields)
        ' The owning user is looked up by the account's UserID, so the account must be loaded
        ' first.
        owningUser = GlobalClass.Users(act.UserID)
        owningUser.AddToFieldsCollection(RetFields)

        rp = Nothing
        If Not rp Is Nothing Then
            rp.AddToFieldsCollection(RetFields)

            RetFields.Add("tblAccount_OwnerFullAddress", rp.OwnerFullAddress)
            RetFields.Add("tblAccount_PropertyFullAddress", rp.PropertyFullAddress)

        End If

        RetFields.Add("tblUser_FullAddress", owningUser.FullAddress)

        Me.AddToFieldsCollection(RetFields)

        Dim nameswithinfo As String = ""
        ' Only the first rental property is used; an account with several properties contributes
        ' nothing from the others.
        If act.RentalProperties.Count() > 0 Then

            rp = act.RentalProperties.Items(0)
            rp.AddToFieldsCollection(RetFields)

            PhysicalAddress = act.Name & vbCrLf
            PhysicalAddress = PhysicalAddress & rp.RentalPropertyAddress1 & vbCrLf
            If rp.RentalPropertyAddress2.Trim <> "" Then
                PhysicalAddress = PhysicalAddress & rp.RentalPropertyAddress2 & vbCrLf
            End If
            ' Composes the account name, street lines, then "City, State Zip"; the second street
            ' line is included only when it is not blank.
            PhysicalAddress = PhysicalAddress & rp.RentalPropertyCity & ", " & rp.RentalPropertyState & " " & rp.RentalPropertyZip
            PhysicalAddress.Trim()
            PhoneNum = rp.RentalPropertyTelephone1

            If nameswithinfo.Trim.Length > 0 Then
                nameswithinfo = nameswithinfo + vbCrLf
            End If
            ' nameswithinfo is still empty here, so the result is the rental contact, a line
            ' break, then the owner contact.
            nameswithinfo = nameswithinfo & rp.RentalPropertyContact & vbCrLf & rp.OwnerContact

            RetFields.Add("TDTaxNo", act.TID)
            RetFields.Add("PhysicalLocation", PhysicalAddress)

            RetFields.Add("NamesAssociatedWithAccount", nameswithinfo)
        End If
        ' Month and year are joined without padding, so month 7 gives "7/" followed by the year.
        RetFields.Add("ReportingPeriod", ReturnMonth & "/" & ReturnYear)


        Return RetFields
    End Function

#End Region


    ''' <summary>
    ''' Returns the principal still owed as of dtDate. It starts from TotalTaxDue and replays valid
    ''' payments posted on or before that date in PostedDate order, so the last allocation to this
    ''' return wins. Example: tax due 100, allocations leaving 60 on day 5 and 20 on day 20; asking
    ''' for day 10 gives 60.
    ''' </summary>
    Public Overloads Function GetPrincipalBalanceAtDate(ByVal dtDate As Date) As Decimal

        Dim Param As Decimal = 0.0
        Dim retPayment As cPayment
        Dim pa As cPaymentAllocation

        ' Before the return existed nothing was owed, so any earlier date yields zero.
        If dtDate < Me.CreateDate Then Return 0.0

        Param = Me.TotalTaxDue
        If Me.HasValidPayments = True Then
            ' Sorting makes the overwrite below keep the chronologically latest balance; it also
            ' reorders the cached Payments collection for later callers.
            Me.Payments.Sort("PostedDate")
            For Each retPayment In Me.Payments
                If retPayment.PostedDate <= dtDate AndAlso retPayment.IsValid Then
                    For Each pa In retPayment.PaymentAllocations
                        If pa.ReturnID = Me.ReturnID Then
                            ' The allocation's PrincipalBalance replaces the running value rather
                            ' than being subtracted from it.
                            Param = pa.PrincipalBalance

                        End If
                    Next
                End If
            Next
        End If


        Return Param
    End Function
    ''' <summary>
    ''' Same replay as GetPrincipalBalanceAtDate, starting from Interest and keeping the last
    ''' allocation's InterestBalance.
    ''' </summary>
    Public Overloads Function GetInterestBalanceAtDate(ByVal dtDate As Date) As Decimal

        Dim Param As Decimal = 0.0
        Dim retPayment As cPayment
        Dim pa As cPaymentAllocation

        If dtDate < Me.CreateDate Then Return 0.0

        Param = Me.Interest
        If Me.HasValidPayments = True Then
            Me.Payments.Sort("PostedDate")
            For Each retPayment In Me.Payments
                If retPayment.PostedDate <= dtDate AndAlso retPayment.IsValid Then
                    For Each pa In retPayment.PaymentAllocations
                        If pa.ReturnID = Me.ReturnID Then
                            Param = pa.InterestBalance

                        End If
                    Next
                End If
            Next
        End If


        Return Param
    End Function

    ''' <summary>
    ''' Returns the payment with the highest PaymentID, skipping invalid ones when bValidOnly is
    ''' True. Returns Nothing when bValidOnly is True and HasValidPayments is False. With bValidOnly
    ''' False it returns the first item whatever its validity.
    ''' </summary>
    Public Function GetLastPayment(Optional ByVal bValidOnly As Boolean = True) As cPayment
        Dim retval As cPayment = Nothing

        If Not bValidOnly OrElse Me.HasValidPayments Then

            ' Descending ID order puts the newest payment at index 0, so the walk below moves from
            ' newest to oldest.
            Me.Payments.Sort("PaymentID Desc")

            Dim i As Integer = 0
            retval = Me.Payments.Items(0)
            While Not retval.IsValid AndAlso bValidOnly
                i += 1
                retval = Me.Payments.Items(i)
            End While
        End If
        Return retval
    End Function

    ''' <summary>
    ''' First day of the return's period. ReturnMonth must be 1 to 12 and ReturnYear a valid year,
    ''' or the Date constructor throws.
    ''' </summary>
    Public ReadOnly Property ReturnDate As Date
        Get
            Return New Date(Me.ReturnYear, Me.ReturnMonth, 1)

        End Get
    End Property

    Public Property ControlEntryObject As Object
        Get
            Return _ControlEntryObject
        End Get
        Set
            _ControlEntryObject = Value

        End Set
    End Property

    ''' <summary>
    ''' Emits a JavaScript function that maps months after the due date to a per-diem rate. Cases
    ''' start at -1 for the due month. The default case holds the rate for the stop month, two
    ''' months past now, or two months past the due date when that is later. Example: due month 11
    ''' of year Y and now month 12 gives case -1 for 11/Y, case 0 for 12/Y, case 1 for 1/(Y+1), and
    ''' default for 2/(Y+1).
    ''' </summary>
    Public Function GenerateInterestCalcJavaScript() As String

        Dim strText As New Text.StringBuilder

        Dim stronsmonth As Integer = Me.DueDate.Month
        Dim stronsyear As Integer = Me.DueDate.Year


        Dim stroffmonth As Integer = FENRIZALib.FENRIZATime.Now.AddMonths(2).Month
        Dim stroffyear As Integer = FENRIZALib.FENRIZATime.Now.AddMonths(2).Year

        ' A future due date moves the stop month to two months after the due date, which yields
        ' cases -1 and 0 and a default.
        If Me.DueDate > FENRIZALib.FENRIZATime.Now Then
            stroffyear = Me.DueDate.AddMonths(2).Year
            stroffmonth = Me.DueDate.AddMonths(2).Month

        End If

        ' Starting at -1 labels the due month itself as case -1, so month index 0 is the first
        ' month after the due date.
        Dim i As Integer = -1
        Dim pr As cPeriodRate = Nothing

        Me._DB.CurrentAccountId = Me.AccountID
        strText.Append("function GetPerDiemRateForMonthAfterDueDate(monthsafterduedate)" & vbCrLf)
        strText.Append("{" & vbCrLf)
        strText.Append(" switch (monthsafterduedate)" & vbCrLf)
        strText.Append(" { " & vbCrLf)

        ' Loops month by month until both month and year match the stop month; that month is
        ' emitted as the default case below.
        While stronsmonth <> stroffmonth OrElse stronsyear <> stroffyear


            pr = GlobalClass.PeriodRates.GetByPeriod(stronsyear, stronsmonth)
            If Not pr Is Nothing Then
                ' "0.#########" keeps up to nine decimals and a leading zero, so
                ' 0.000123 renders as 0.000123. That is a valid JavaScript number.
                strText.Append("  case " & i & ": { return " & pr.PerDiemInterestRate.ToString("0.#########", System.Globalization.CultureInfo.InvariantCulture) & "; break; } // " & stronsmonth.ToString & "/" & stronsyear.ToString)
                strText.Append(vbCrLf)
            Else
                GlobalClass.LogMessage("In generating Interest Calculation JavaScript, Attempted to lookup period rate date for date that does not exist in the table (" & stronsmonth.ToString() & "/" & stronsyear.ToString() & " Return ID " & Me.ID, Nothing, TraceEventType.Warning)

                strText.Append(vbCrLf)
                strText.Append(" } " & vbCrLf)
                strText.Append("}" & vbCrLf)

                Return strText.ToString

            End If

            ' Wraps from month 12 to month 1 of the next year, keeping the month and year pair in
            ' step with the stop test.
            stronsmonth += 1
            If stronsmonth > 12 Then
                stronsmonth = 1
                stronsyear += 1
            End If
            i += 1

        End While

        ' Without a rate for the stop month, the function is still closed, just without a default
        ' case, and a warning is logged.
        pr = GlobalClass.PeriodRates.GetByPeriod(stronsyear, stronsmonth)
        If Not pr Is Nothing Then
            strText.Append("  default: { return " & pr.PerDiemInterestRate.ToString("0.#########", System.Globalization.CultureInfo.InvariantCulture) & "; break; } // >=" & stronsmonth.ToString & "/" & stronsyear.ToString)
            strText.Append(vbCrLf)
            strText.Append(" } " & vbCrLf)
            strText.Append("}" & vbCrLf)
        Else

            strText.Append(vbCrLf)
            strText.Append(" } " & vbCrLf)
            strText.Append("}" & vbCrLf)
            GlobalClass.LogMessage("In generating Interest Calculation JavaScript, Attempted to lookup period rate date for date that does not exist in the table (" & stronsmonth.ToString() & "/" & stronsyear.ToString() & " Return ID " & Me.ID, Nothing, TraceEventType.Warning)


        End If

        Return strText.ToString
    End Function

    ''' <summary>
    ''' Sums the amended interest, penalty and principal across this account's allocations for the
    ''' return whose comment matches 'Amend %'. It returns True if any such row exists. The ByRef
    ''' totals are reset to zero first, so they are zero when nothing matches.
    ''' </summary>
    Public Function AllocationExistForAmendToAdjustCredit(ByVal AccountId As Integer, ByVal ReturnId As Integer, _
                                               ByRef existingSumPaymentAllocationInterest As Decimal, _
                                                      ByRef existingSumPaymentAllocationPenalty As Decimal, _
                                                      ByRef existingSumPaymentAllocationPrinciple As Decimal) As Boolean

        Dim ReturnFound As Boolean = False
        existingSumPaymentAllocationInterest = 0.0
        existingSumPaymentAllocationPenalty = 0.0
        existingSumPaymentAllocationPrinciple = 0.0

        Dim palst As New cPaymentAllocations(Me._DB, Me.GlobalClass)
        ' Only rows whose comment begins with "Amend " are counted. Allocations written by
        ' CreatePaymentAllocationRecordWhenAmendingDown are found here only if their comment
        ' follows that form. The ORDER BY does not affect the sums.
        palst.Load(String.Format("SELECT * FROM [tblPaymentAllocation] with(nolock) where AllocationAccountID={0} and returnid={1} and comment like 'Amend %' order by 1 desc ", AccountId, ReturnId))
        For Each pa As cPaymentAllocation In palst
            ReturnFound = True
            existingSumPaymentAllocationInterest += pa.InterestAmended
            existingSumPaymentAllocationPenalty += pa.PenaltyAmended
            existingSumPaymentAllocationPrinciple += pa.PrincipalAmended

        Next

        'make the sums negative
        existingSumPaymentAllocationInterest = (existingSumPaymentAllocationInterest * -1)
        ' Amended amounts are stored negated when created, so negating the sum gives back the
        ' sign the caller passed in. Example: an amend-down of 12.50 interest is stored as
        ' -12.50 and returned as 12.50.
        existingSumPaymentAllocationPenalty = (existingSumPaymentAllocationPenalty * -1)
        existingSumPaymentAllocationPrinciple = (existingSumPaymentAllocationPrinciple * -1)

        Return ReturnFound

    End Function

    ''' <summary>
    ''' Records an amend-down as an AMENDED payment plus one allocation against the return. The
    ''' payment is saved first so its PaymentID exists when the allocation is linked to it. All
    ''' applied amounts are zero, and the amended amounts carry the reduction.
    ''' </summary>
    Public Sub CreatePaymentAllocationRecordWhenAmendingDown(ByVal AccountId As Integer, ByVal newPaymentAmount As Decimal, _
                                                                    ByVal newCredit As Decimal, ByVal ReturnId As Integer, _
                                                                    ByVal asofDate As Date, _
                                                                    ByVal comment As String, ByVal newIinterest As Decimal, _
                                                                    ByVal newPenalty As Decimal, ByVal newPrincipleAmend As Decimal, ByVal newCollectionAllowance As Decimal)


        Dim post As New cAccountingDates(Me._DB, Me.GlobalClass)
        ' Takes the single newest accounting date row, ordered by the table's first column. If the
        ' table is empty, the posted, cashier and accounting dates keep their defaults.
        post.Load("SELECT TOP (1) * FROM [tblAccountingDate] with(nolock) order by 1 desc ")


        Dim p As New cPayment(Me._DB, Me.GlobalClass)
        p.PaymentType = "AMENDED"

        p.PaymentAmount = newPaymentAmount
        ' The loop runs at most once because of TOP (1); it copies that row's primary date.
        For Each ad As cAccountingDate In post
            p.PostedDate = ad.PrimaryDate
            p.CashierDate = ad.PrimaryDate
        Next
        p.Save()

        Dim pa As New cPaymentAllocation(Me._DB, Me.GlobalClass)
        pa.ReturnID = ReturnId
        pa.PaymentID = p.PaymentID
        pa.AllocationAccountID = AccountId
        ' Applied amounts are zero because no money moves; the amend is expressed only through the
        ' amended fields and PriorCredit.
        pa.TotalApplied = 0.0
        pa.PaymentApplied = 0.0
        pa.PrincipalApplied = 0.0
        pa.Status = "OK"
        pa.AsOfDate = asofDate
        pa.InterestApplied = 0.0
        pa.PriorCredit = newCredit
        ' Each reduction is stored negated. For example, a newPenalty of 8 is stored as -8 and
        ' summed back to 8 by AllocationExistForAmendToAdjustCredit.
        pa.InterestAmended = (newIinterest * -1)
        pa.PenaltyAmended = (newPenalty * -1)
        pa.PrincipalAmended = (newPrincipleAmend * -1)
        pa.CollectionAllowanceAmended = (newCollectionAllowance * -1)

        For Each ad As cAccountingDate In post
            pa.AccountingDate = ad.PrimaryDate
            pa.AccountingDateID = ad.AccountingDateID

        Next
        ' The comment decides whether AllocationExistForAmendToAdjustCredit later counts this row.
        pa.Comment = comment
        pa.Save()


    End Sub

    ' this is a shared value to determine when a return is being amended 
    ' if when selecting a return on SPCode page and the value is true
    ' we can determine whether or not to allow another amend to occur on that return
    Private Shared ReadOnly _amendsLock As New Object()

    ''' <summary>
    ''' Removes the first entry for the return, if there is one, from the shared amends-in-progress
    ''' list. The list is created on first use.
    ''' </summary>
    Public Shared Sub AmendingSetFlagsRemove(ByVal amendingReturnId As Integer)
        SyncLock _amendsLock
        If lstReturnAmendsInProgressPropeties Is Nothing Then
            lstReturnAmendsInProgressPropeties = New List(Of cReturnAmendsInProgressProperties)
        End If
        Dim i As Integer = 0
        Dim foundamend As Integer = -1
        For Each item As cReturnAmendsInProgressProperties In lstReturnAmendsInProgressPropeties
            If item.amendingReturnId = amendingReturnId Then
                foundamend = i
                Exit For
            End If
            i += 1
        Next

        ' Removal happens after the loop so the list is not changed while it is being enumerated.
        If foundamend > -1 Then
            lstReturnAmendsInProgressPropeties.RemoveAt(foundamend)
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Replaces any entry for the return with a new one holding the amend direction, expected
    ''' totals and deltas. The entry is readable through the status getters for five minutes from
    ''' now.
    ''' </summary>
    Public Shared Sub AmendingSetFlags(ByVal amendingReturnId As Integer, ByVal amendingReturnStatus As String, ByVal amendingUpDown As String, ByVal amendDownPartialAmountReduced As Decimal, ByVal amendExpectedTotalDue As Decimal, ByVal deltaTax As Decimal, ByVal deltaPenalty As Decimal, ByVal deletaInterest As Decimal, ByVal balanceBeforeAmend As Decimal, ByVal AmountPaidEqualsAmountDue As Boolean, ByVal amendDeltaFee1Amount As Decimal, ByVal amendDeltaFee2Amount As Decimal, ByVal amendDeltaFee3Amount As Decimal, ByVal collectionAllowanceBeforeAmend As Decimal, ByVal collectionAllowanceAfterAmend As Decimal)

        SyncLock _amendsLock
        ' Monitor locks are re-entrant for the same thread, so calling the remover, which takes
        ' the same lock, does not block here.
        AmendingSetFlagsRemove(amendingReturnId)
        'always remove before adding
        Dim l As New cReturnAmendsInProgressProperties
        l.amendingReturnId = amendingReturnId
        l.amendingReturnStatus = amendingReturnStatus
        l.amendingUpDown = amendingUpDown
        l.amendDeltaTax = deltaTax
        l.amendDeltaPenalty = deltaPenalty
        l.amendDeltaInterest = deletaInterest
        ' Uses local time; the getters compare against DateTime.Now, so the entry counts as active
        ' until five minutes have passed.
        l.amendingStopTime = System.DateTime.Now.AddMinutes(5)
        l.amendDownPartialAmountReduced = amendDownPartialAmountReduced
        l.amendExpectedTotalDue = amendExpectedTotalDue
        l.amendBalanceBeforeAmend = balanceBeforeAmend
        l.amendingAmountPaidEqualsAmountDue = AmountPaidEqualsAmountDue
        l.amendDeltaFee1Amount = amendDeltaFee1Amount
        l.amendDeltaFee2Amount = amendDeltaFee2Amount
        l.amendDeltaFee3Amount = amendDeltaFee3Amount
        l.collectionAllowanceBeforeAmend = collectionAllowanceBeforeAmend
        l.collectionAllowanceAfterAmend = collectionAllowanceAfterAmend

        lstReturnAmendsInProgressPropeties.Add(l)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns the amend direction stored for the return while its five-minute window is open, and
    ''' an empty string otherwise. If duplicates existed, the last match in the list would win.
    ''' </summary>
    Public Shared Function AmendingSetFlagsGetStatus(ByVal amendingReturnId As Integer) As String
        'less than 5 minutes the status will return


        Dim status As String = String.Empty
        SyncLock _amendsLock

        If lstReturnAmendsInProgressPropeties Is Nothing Then
            lstReturnAmendsInProgressPropeties = New List(Of cReturnAmendsInProgressProperties)
        End If

        For Each item As cReturnAmendsInProgressProperties In lstReturnAmendsInProgressPropeties
            If item.amendingReturnId = amendingReturnId Then
                If item.amendingStopTime > System.DateTime.Now Then
                    status = item.amendingUpDown
                End If
            End If
        Next
        End SyncLock
        Return status
    End Function

    ''' <summary>
    ''' Returns the stored entry for the return while its window is open. Otherwise it returns a
    ''' newly constructed, unfilled entry, so callers never receive Nothing.
    ''' </summary>
    Public Shared Function AmendingSetFlagsGetAmountDueAfterAmended(ByVal amendingReturnId As Integer) As cReturnAmendsInProgressProperties
        'less than 5 minutes the status will return


        Dim p As New cReturnAmendsInProgressProperties
        SyncLock _amendsLock

        If lstReturnAmendsInProgressPropeties Is Nothing Then
            lstReturnAmendsInProgressPropeties = New List(Of cReturnAmendsInProgressProperties)
        End If

        For Each item As cReturnAmendsInProgressProperties In lstReturnAmendsInProgressPropeties
            If item.amendingReturnId = amendingReturnId Then
                If item.amendingStopTime > System.DateTime.Now Then
                    p = item
                End If
            End If
        Next
        End SyncLock
        Return p
    End Function

    ''' <summary>
    ''' True when any entry for the return has the enable flag set; unlike the status getters, this
    ''' ignores the five-minute window.
    ''' </summary>
    Public Shared Function AmendingGetEnableAmendCodeGet(ByVal amendingReturnId As Integer) As Boolean
        Dim enabledisable As Boolean = False
        SyncLock _amendsLock
        If lstReturnAmendsInProgressPropeties Is Nothing Then
            lstReturnAmendsInProgressPropeties = New List(Of cReturnAmendsInProgressProperties)
        End If

        For Each item As cReturnAmendsInProgressProperties In lstReturnAmendsInProgressPropeties
            If item.amendingReturnId = amendingReturnId And item.amndEnableTheAmendCode = True Then
                enabledisable = True
            End If
        Next
        End SyncLock
        Return enabledisable
    End Function

    ''' <summary>
    ''' Sets the enable flag on every entry for the return. The flag is lost when AmendingSetFlags
    ''' replaces that entry, and nothing happens if no entry exists yet.
    ''' </summary>
    Public Shared Sub AmendingGetEnableAmendCodeSet(ByVal amendingReturnId As Integer, ByVal enableDisable As Boolean)
        Dim currentSetting As Boolean = False
        SyncLock _amendsLock
        If lstReturnAmendsInProgressPropeties Is Nothing Then
            lstReturnAmendsInProgressPropeties = New List(Of cReturnAmendsInProgressProperties)
        End If

        For Each item As cReturnAmendsInProgressProperties In lstReturnAmendsInProgressPropeties
            If item.amendingReturnId = amendingReturnId Then
                item.amndEnableTheAmendCode = enableDisable

            End If
        Next
        End SyncLock
    End Sub

    Public Sub New()
        MyBase.New()


    End Sub

    ''' <summary>
    ''' Binds the return to the given database and global context, which the lazy child loaders and
    ''' lookups in this class use.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)


    End Sub
End Class
