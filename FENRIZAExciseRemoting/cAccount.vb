' Represents one row of tblAccount together with the collections that hang off it: returns, rental
' properties, payments, payment allocations, notes, documents and management links. Column
' properties trim string values, enforce length limits and report each change through
' ValueChanged. Child collections load on first access into private fields and stay cached until
' Refresh, Dispose or ResetManagementProperties clears them. Return scheduling combines
' PaymentFrequency, the ReturnDueMonths bitmask and the global period-rate table, mainly in
' GenerateFutureReturns and CreateNewReturn. Credit changes are written as payment-allocation
' rows, and AvailableCredit is then recomputed from their total. Most loaders key on the account
' ID, so the account generally has to be saved before children are created.
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib
Imports FENRIZA.Excise.Security
Imports FENRIZA.Excise
Imports System.Text
Imports FENRIZA.PayPortal.v4.Modules
Imports Flurl.Http
Imports Newtonsoft.Json
Imports System.Data.Common
Imports System.Web
Imports System.ComponentModel

''' <summary>
''' The table-info attribute binds this item class to tblAccount, names cAccounts as its collection
''' class and leaves audit and modify tracking switched on.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblAccount", "General Accounts containing information about a group of Businesses", FENRIZATableInfo.eClassType.CommunicationObject, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccount", CollectionClassName:="cAccounts", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cAccount
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Each month owns one bit, from January at bit 0 (value 1) to December at bit 11 (value 2048).
    ''' All twelve together give 4095, the ReturnDueMonths column default. A quarterly set of March,
    ''' June, September and December is 4 + 32 + 256 + 2048 = 2340. DueOnMonth tests a month with 1
    ''' shifted left by month minus 1.
    ''' </summary>
    <Flags()> _
    Public Enum ReturnMonthsEnum
        January = 1
        February = 2
        March = 4
        April = 8
        May = 16
        June = 32
        July = 64
        August = 128
        September = 256
        October = 512
        November = 1024
        December = 2048


    End Enum


#Region "PRIVATE Properties and methods"

    ''' <summary>
    ''' Cache for ManagerAccounts; it stays Nothing when there is no database object, and
    ''' ResetManagementProperties disposes and clears it.
    ''' </summary>
    Private _ManagerAccounts As cAccounts = Nothing
    ''' <summary>
    ''' Cache for ManagedAccounts, loaded once by AccountID and released by
    ''' ResetManagementProperties.
    ''' </summary>
    Private _ManagedAccounts As cAccounts = Nothing
    ''' <summary>
    ''' Cache for ManagedAccountTable, the sorted link rows in which this account is the managing
    ''' side; Delete marks every row in it as deleted.
    ''' </summary>
    Private _ManagedAccountTable As cManagedAccounts = Nothing

    ''' <summary>
    ''' Cache for PaymentAllocations, which the credit methods both append to and total;
    ''' ResetManagementProperties disposes it, so a Refresh rereads the allocation history.
    ''' </summary>
    Private _PaymentAllocations As cPaymentAllocations = Nothing

#End Region

#Region "Property Extensions"

    Private _AccountAmountDue As Decimal

    ''' <summary>
    ''' Plain holder for any object a caller wants to attach to the account; it is neither loaded
    ''' nor saved by this class.
    ''' </summary>
    Private _ControlEntryObject As [Object] = Nothing
    ''' <summary>
    ''' Cache behind Returns. The getter refills it whenever it is empty, and
    ''' ResetManagementProperties, called from Refresh and Dispose, disposes and clears it.
    ''' </summary>
    Private _Returns As cReturns = Nothing
    Private _RentalProperties As cRentalProperties = Nothing
    Private _Payments As cPayments = Nothing
    Private _PendingPayments As cPendingPayments = Nothing
    ''' <summary>
    ''' Nothing here means notes have not been loaded, which is how HasAlert decides between a count
    ''' query and the loaded collection, and how Save decides whether to save notes at all.
    ''' </summary>
    Private _Notes As cNotes
    ''' <summary>
    ''' Cache shared by ImageDocuments, Save and Delete; Refresh drops it without saving, so unsaved
    ''' document changes are lost on Refresh.
    ''' </summary>
    Private _Documents As cDocuments = Nothing

    ''' <summary>
    ''' Loads the rental properties only once and only for a saved account. For an AccountID of zero
    ''' or less the property returns Nothing, so callers that use it directly, such as
    ''' GetRequestedSendEmails or CreateNewRentalPropertyForAccount, need a saved account.
    ''' </summary>
    Public ReadOnly Property RentalProperties() As cRentalProperties
        Get
            If _RentalProperties Is Nothing AndAlso AccountID > 0 Then
                _RentalProperties = New cRentalProperties(_DB, GlobalClass)
                _RentalProperties.ParentItem = Me
                _RentalProperties.LoadByAccountIDCustom(AccountID)
            End If
            Return _RentalProperties
        End Get

    End Property

    ''' <summary>
    ''' The attribute registers tblReturn rows keyed by AccountID as a child table that is not
    ''' auto-loaded but is auto-saved. Unlike the other lazy properties, the getter reloads whenever
    ''' the cached collection is empty and the ID is positive, so an account with no returns queries
    ''' again on each access until a return is added.
    ''' </summary>
    <ChildTable("tblReturn", "AccountID", AutoLoad:=False, AutoSave:=True)>
    <ListBindable(True)>
    Public ReadOnly Property Returns() As cReturns
        Get
            If _Returns Is Nothing Then _Returns = New cReturns(_DB, GlobalClass)
            If Me.ID > 0 AndAlso _Returns.Count() = 0 Then
                _Returns.ParentItem = Me
                _Returns.LoadByAccountID(Me.ID)
            End If
            Return _Returns
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Builds a display ID, for example account 1234 with status "C" becomes "1234 (" plus the
    ''' lookup description of "C" plus ")". Any status other than exactly "A", including an empty
    ''' one, gets the suffix.
    ''' </summary>
    Public ReadOnly Property AccountIDWithInactiveMarker As String
        Get
            Dim sTemp As String
            sTemp = Me.AccountID.ToString()
            If Me.Status <> "A" Then
                sTemp = sTemp & " (" & Me.StatusDescription & ")"
            End If
            Return sTemp
        End Get
    End Property


    ''' <summary>
    '''   Returns the Translation of our Status Code from the Database
    ''' </summary>
    ''' <value>One-Character code from the Status field, AccountStatus group</value>
    Public ReadOnly Property StatusDescription() As String
        Get
            ' Translates the raw one-character status through the global lookup list for the
            ' AccountStatus group.
            Return GlobalClass.Lookups.GetDescriptionForCode(_Status, "AccountStatus")
        End Get
    End Property


    Public ReadOnly Property PaymentFrequencyClass() As cPaymentFrequency
        Get
            ' Looks the PaymentFrequency code up in the global list; the result is Nothing when
            ' the code is not found, which PaymentFrequencyFreeform treats as free-form.
            Return GlobalClass.PaymentFrequencies.GetByCode(Me.PaymentFrequency)
        End Get
    End Property


    ''' <summary>
    ''' True when the frequency allows any set of months. An unknown or empty frequency code also
    ''' counts as free-form, so FigureMonths then leaves the stored month mask untouched.
    ''' </summary>
    Public ReadOnly Property PaymentFrequencyFreeform() As Boolean
        Get
            Dim temp As cPaymentFrequency = PaymentFrequencyClass
            If Not temp Is Nothing Then
                Return temp.FreeForm
            Else
                Return True
            End If
        End Get
    End Property

    Public ReadOnly Property IsActive() As Boolean
        Get
            ' Exact, case-sensitive comparison, so "a" is not active; IsVerified uses the same
            ' test.
            Return (Me.Status = "A")
        End Get
    End Property

    ''' <summary>
    ''' Unlike RentalProperties, this always creates a collection, left empty for an unsaved
    ''' account, so AdjustCredit and TransferCreditTo can call CreateNew on it before the account
    ''' has an ID.
    ''' </summary>
    Public ReadOnly Property PaymentAllocations() As cPaymentAllocations
        Get

            If _PaymentAllocations Is Nothing Then
                _PaymentAllocations = New cPaymentAllocations(_DB, GlobalClass)
                If Me.ID > 0 Then _PaymentAllocations.LoadByAllocationAccountID(Me.ID)
            End If
            Return _PaymentAllocations
        End Get
    End Property

    ''' <summary>
    ''' Exposes the attached object without any loading or saving.
    ''' </summary>
    Public Property ControlEntryObject() As [Object]
        Get
            Return _ControlEntryObject
        End Get
        Set(value As [Object])
            _ControlEntryObject = value
        End Set
    End Property

    ''' <summary>
    ''' When notes are not loaded, answers with one count query for flagged parent notes linked by
    ''' table name, ID field and this ID, avoiding a full note load. Once Notes has been loaded, the
    ''' answer comes from the loaded collection, so unsaved note edits are reflected.
    ''' </summary>
    Public ReadOnly Property HasAlert() As Boolean
        Get
            ' Put a quick cache on the Notes Class here

            If _Notes Is Nothing Then
                Dim Sql As String
                Sql = "SELECT COUNT(*) FROM tblNote WITH(NOLOCK) WHERE NoteLinkTable = @NoteLinkTable AND NoteLinkID = @NoteLinkID AND NoteLinkField = @NoteLinkField AND FlagParent = 1"
                Dim dbcmd As DbCommand = _DB.GetCommand(Sql)
                dbcmd.Parameters.Add(_DB.Param("NoteLinkTable", GetTableName()))
                dbcmd.Parameters.Add(_DB.Param("NoteLinkID", ID))
                dbcmd.Parameters.Add(_DB.Param("NoteLinkField", IDFieldName))
                ' The count is cast with CInt, so any number of flagged notes above zero gives
                ' True.
                Dim count As Integer = CInt(_DB.ExecuteScalar(dbcmd))
                If count > 0 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return Notes.HasAlert
            End If
        End Get
    End Property

    ''' <summary>
    ''' Resolves UserID through the global user list. A UserID of zero logs a warning and returns
    ''' Nothing; a lookup that fails or finds nothing is caught, logged as an invalid UserID and
    ''' also returns Nothing, so callers must check for Nothing.
    ''' </summary>
    Public ReadOnly Property User() As cUser
        Get
            Dim returnUser As cUser = Nothing
            If UserID = 0 Then
                GlobalClass.LogMessage("Account #" & ID & " has no assigned UserID.", Nothing, TraceEventType.Warning)
                Return returnUser
            End If
            Try
                returnUser = GlobalClass.Users(UserID)
                If returnUser Is Nothing Then
                    ' This exception is caught by the Catch below, so an unknown ID is reported
                    ' through the log with the exception attached rather than propagated.
                    Throw New ArgumentOutOfRangeException("UserID", UserID, "Could not find User ID " & UserID)
                End If
            Catch ex As Exception
                GlobalClass.LogMessage("Account #" & ID & " assigned Invalid UserID " & UserID, ex, TraceEventType.Warning)
            End Try
            Return returnUser
        End Get
    End Property

    Public ReadOnly Property IsClosed() As Boolean
        Get
            ' Exact comparison with "C"; other status codes are neither closed nor active.
            Return (Me.Status = "C")
        End Get
    End Property

    ''' <summary>
    ''' Uses exactly the same test as IsActive, so the two properties always agree.
    ''' </summary>
    Public ReadOnly Property IsVerified() As Boolean
        Get
            Dim returnVal As Boolean = False
            If Me.Status = "A" Then returnVal = True
            Return returnVal
        End Get
    End Property

    Public ReadOnly Property CommunityClass() As cCommunity
        Get
            ' Looks the Community code up in the global community list; the result can be Nothing
            ' for an unknown code.
            Return GlobalClass.Communities.GetByCommunityCode(Me.Community)
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the ReturnDueMonths column; setting it goes through the column setter, so the
    ''' change is recorded by ValueChanged.
    ''' </summary>
    Property ReturnMonths() As cAccount.ReturnMonthsEnum
        Get
            Return CType(Me.ReturnDueMonths, ReturnMonthsEnum)
        End Get
        Set(ByVal value As cAccount.ReturnMonthsEnum)
            Me.ReturnDueMonths = value
        End Set
    End Property

    ''' <summary>
    ''' This default property is what Me(month, year) calls in GenerateFutureReturns. The year
    ''' argument is accepted but not used in the bit test. Worked example: for June, 1 &lt;&lt; 5 =
    ''' 32, and with the quarterly mask 2340, 32 And 2340 = 32, which is non-zero, so June is due.
    ''' </summary>
    Default Public Property DueOnMonth(ByVal nMonthNumber As Integer, ByVal nYear As Integer) As Boolean
        Get
            If nMonthNumber < 1 Or nMonthNumber > 12 Then
                Throw New ArgumentOutOfRangeException("nMonthNumber", nMonthNumber, "DueOnMonth Property: Month Number must be between 1 and 12.  " & nMonthNumber & " was passed.")
            End If

            ' Reading can change data: for a fixed frequency FigureMonths first overwrites
            ' ReturnDueMonths with the frequency's months, which can mark the account as changed.
            FigureMonths()
            Return ((1 << (nMonthNumber - 1)) And CInt(Me.ReturnMonths)) <> 0
        End Get
        Set(ByVal Value As Boolean)
            If nMonthNumber < 1 Or nMonthNumber > 12 Then
                Throw New ArgumentOutOfRangeException("nMonthNumber", nMonthNumber, "DueOnMonth Property: Month Number must be between 1 and 12.  " & nMonthNumber & " was passed.")
            End If

            ' The setter does not call FigureMonths, so for a non-free-form frequency a value set
            ' here is replaced by the frequency's months on the next read.
            If Value Then
                Me.ReturnMonths = CType(Me.ReturnMonths Or (1 << (nMonthNumber - 1)), cAccount.ReturnMonthsEnum)
            Else
                ' Clears only the one bit; for example all months (4095) with June turned off
                ' becomes 4095 And Not 32 = 4063.
                Me.ReturnMonths = CType(Me.ReturnMonths And Not (1 << (nMonthNumber - 1)), cAccount.ReturnMonthsEnum)
            End If

        End Set
    End Property

    ''' <summary>
    ''' Writes an ADMIN note straight to the database and returns its new ID, or 0 without writing
    ''' anything when the account has no ID yet. The note is not added to the cached Notes
    ''' collection, so an already loaded Notes will not show it until Refresh. An alert note gets
    ''' FlagParent set and a flag date, which is what HasAlert counts.
    ''' </summary>
    Public Function AddNote(psCategory As String, psText As String, bAlert As Boolean) As Integer
        ' Add A Note to this account with Debt Set Category.
        Dim R As cNote
        If ID() <= 0 Then
            Return 0
        End If

        R = New cNote(_DB, GlobalClass)

        R.NoteLinkID = Me.ID
        R.NoteLinkTable = GetTableName()
        R.NoteLinkField = IDFieldName()
        R.FlagParent = bAlert
        If bAlert Then
            R.FlagDate = FENRIZATime.Now
        End If

        R.NoteCategory = psCategory
        R.NoteType = "ADMIN"
        R.NoteText = psText
        R.Save()
        ' The ID is read before Dispose so the value returned is the one assigned by Save.
        Dim iReturnValue As Integer = R.ID
        R.Dispose()
        Return iReturnValue
    End Function


    ''' <summary>
    ''' Builds a semicolon-separated recipient list. The owner's formatted address goes first when
    ''' that user asked for email, and the rental properties then add their required addresses, with
    ''' the user's plain address passed in. The separator is added only when both parts are
    ''' non-empty, so there is never a leading or trailing semicolon. The account must be saved,
    ''' since RentalProperties is Nothing otherwise.
    ''' </summary>
    Public Function GetRequestedSendEmails() As String


        Dim sOneSentEmail As String = String.Empty
        Dim sendToEmailList As New Text.StringBuilder
        Dim usr As cUser = Me.User
        If Not usr Is Nothing Then
            If usr.EmailRequested Then
                sendToEmailList.Append(usr.FancyEmail)
                sOneSentEmail = usr.EMailAddress
            End If
        End If

        'if no account to send to, then get the first property email
        Dim sAdditional As String = Me.RentalProperties.GetRequiredEmails(sOneSentEmail)
        If sAdditional.Length > 0 AndAlso sendToEmailList.Length > 0 Then sendToEmailList.Append(";")
        sendToEmailList.Append(sAdditional)
        Return sendToEmailList.ToString


    End Function

    ''' <summary>
    ''' Hands the correspondence to the owning user; User returns Nothing when UserID is zero or
    ''' unknown, so this needs a resolvable owner.
    ''' </summary>
    Public Function SetRequestedAddressLines(ByRef pCorrespondence As cCorrespondence) As Boolean
        Dim usr As cUser = User
        Return usr.SetRequestedAddressLines(pCorrespondence)


    End Function


    ''' <summary>
    ''' Matches the whole Description against three fixed names, ignoring case under the current
    ''' culture. The Description setter trims values, so surrounding spaces do not affect the match,
    ''' but any other text does.
    ''' </summary>
    Public Function IsCashieringAccount() As Boolean
        Return String.Equals(Me.Description, "Vellelor Revenue", StringComparison.CurrentCultureIgnoreCase) OrElse _
                                        String.Equals(Me.Description, "Vellelor Elections", StringComparison.CurrentCultureIgnoreCase) OrElse _
                                        String.Equals(Me.Description, "Vellelor Property", StringComparison.CurrentCultureIgnoreCase)

    End Function

    ''' <summary>
    ''' Takes the PeriodToDate(1) value of the oldest needed return from the Returns collection, or
    ''' Date.MinValue when no return is needed. The value is only assigned here; the caller must
    ''' save.
    ''' </summary>
    Public Sub SetFirstReturnDate()
        Dim r As cReturn = Me.Returns.GetOldestNeededReturn()
        If Not r Is Nothing Then
            Me.FirstReturnDate = r.PeriodToDate(1)
        Else
            Me.FirstReturnDate = Date.MinValue
        End If
    End Sub


#Region "Load, Save, Delete and Such"

    ''' <summary>
    ''' The base save runs first so that a new account has its ID before dependent rows are written.
    ''' Notes and documents are saved only when their caches were loaded, and the base save's result
    ''' is returned unchanged.
    ''' </summary>
    Public Overrides Function Save() As Integer
        Dim iReturnValue As Integer = MyBase.Save()

        If Not _Notes Is Nothing Then
            ' Blank notes are marked deleted before saving so that empty entries, for example ones
            ' left by an edit form, are not stored.
            _Notes.MarkBlankNotesAsDeleted()
            For Each o As cNote In _Notes
                ' Notes created before the account's first save carry the old zero ID; relinking
                ' here ties them to the ID just assigned.
                o.NoteLinkID = Me.ID
            Next
            _Notes.Save()
        End If
        If Not _Documents Is Nothing Then
            _Documents.Save()
        End If
        Return iReturnValue


    End Function


    ''' <summary>
    ''' Marks documents, rental properties, managed-account links and returns as deleted. Only when
    ''' bSave is True are the rental properties and documents saved and the global tack-on items
    ''' removed, before the base delete runs with the same flag. Returns and the managed-account
    ''' links are only marked in this method; no explicit Save is called on them here.
    ''' </summary>
    Public Overrides Sub Delete(Optional bSave As Boolean = False)
        ' ImageDocuments loads the documents if they are not cached yet, so every stored document
        ' is marked, not just ones already in memory.
        For Each doc As cDocument In Me.ImageDocuments
            doc.IsDeleted = True
        Next

        ' Mark all Rental Properties and Returns as deleted.
        RentalProperties.DeleteAllItemsInCollection(True)
        ManagedAccountTable.DeleteAllItemsInCollection(True)
        Returns.DeleteAllItemsInCollection(True)

        If (bSave) Then
            RentalProperties.Save()
            ImageDocuments.Save()
            GlobalClass.DeleteTackOnItems(Me)
        End If
        MyBase.Delete(bSave)
    End Sub

    ''' <summary>
    ''' Makes sure the user has a default account, filling Me and returning it. When the user
    ''' already owns a placeholder account (empty name, the default placeholder name, or a name
    ''' containing "new account"), that account is loaded into Me and returned without creating
    ''' anything. Otherwise the defaults below are applied, the account is saved and one rental
    ''' property is created for it.
    ''' </summary>
    Public Function CreateDefaultAccountForUser(pUser As cUser) As cAccount

        ' The query has no ORDER BY, so with several placeholder accounts any one of them may be
        ' picked.
        Dim sSQL As String = String.Format("Select top(1) accountid from tblAccount (nolock) where userid={0} and ([name] in ('','New Account (Edit This)') or [name] like '%new account%') ", pUser.UserID)
        Dim iExisting As Integer = FENRIZALib.Conversion.CIntFromObj(_DB.ExecuteScalar(sSQL))
        If iExisting > 0 Then
            Me.Load(iExisting)
            Return Me

        End If


        Name = "New Account (Edit This)"
        UserID = pUser.ID
        Description = ""

        ' Status rules: an employee acting for an active user gets that employee's default
        ' new-account status; an inactive user always gets "I"; a non-employee acting for an
        ' active user gets the global NewAccountStatus setting. And does not short-circuit, so
        ' pUser.Active() is evaluated even for non-employees.
        If _DB.CurrentUser.IsEmployee() And pUser.Active() Then
            Status = GlobalClass.Users(_DB.CurrentUser.UserID).GetUserDefaultNewAccountStatus(False)
        Else
            If Not pUser.Active() Then
                Status = "I"
            Else
                Status = GlobalClass.Settings.NewAccountStatus
            End If
        End If

        ' The configured default community code wins when it is non-blank after trimming. When it
        ' is blank, the first community in the global list is used, and with no communities only a
        ' warning is logged and Community stays as it was.
        If GlobalClass.Settings.DefaultCommunityCode.Trim() = "" Then
            If GlobalClass.Communities.Count() > 0 Then
                Community = GlobalClass.Communities(0).CommunityCode
            Else
                GlobalClass.LogMessage("No Community Codes found in tblCommunity", Nothing, TraceEventType.Warning)
            End If
        Else
            Community = GlobalClass.Settings.DefaultCommunityCode.Trim()
        End If

        PaymentFrequency = "M"
        ' When this account sits in a parent collection holding at most one account, the
        ' placeholder name is replaced by the user's user name; a standalone account has no parent
        ' collection and keeps the placeholder.
        If Not Me.ParentAccounts Is Nothing Then
            If Me.ParentAccounts.Count() <= 1 Then
                Name = pUser.UserName
            End If
        End If

        Dim dtCurr As Date = FENRIZATime.Now
        ' Filing Preference Default
        If String.IsNullOrWhiteSpace(FilingPreference) Then
            If GlobalClass.Settings.EnableCorrespondence Then
                FilingPreference = "OC"
            Else
                FilingPreference = "PC"
            End If

        End If
        ' The save has to come first, because the rental property created next copies Me.ID and
        ' RentalProperties only loads for an account with a positive ID.
        Save()

        CreateNewRentalPropertyForAccount(pUser)
        Return Me
    End Function

    ''' <summary>
    ''' Uses the account's own owner; if User resolves to Nothing, the overload below is handed
    ''' Nothing and reads its fields.
    ''' </summary>
    Public Function CreateNewRentalPropertyForAccount() As cRentalProperty
        Dim usr As cUser = Me.User
        Return CreateNewRentalPropertyForAccount(usr)

    End Function

    ''' <summary>
    ''' Creates, fills and immediately saves one rental property with owner contact details copied
    ''' from the user. Status is "N" unless the NewRentalStatus setting is "a" in either case, in
    ''' which case it is "A". NumberUnits starts at 1. The property is added through
    ''' RentalProperties.CreateNew, so it also appears in the cached collection.
    ''' </summary>
    Public Function CreateNewRentalPropertyForAccount(pUser As cUser) As cRentalProperty
        Dim p As cRentalProperty

        p = Me.RentalProperties.CreateNew()
        p.AccountID = Me.ID
        p.RentalPropertyName = "New Property (Edit This)"

        p.Status = "N"
        If GlobalClass.Settings.NewRentalStatus.ToLower = "a" Then p.Status = "A"
        p.OwnerName = pUser.UserName
        p.OwnerContact = pUser.ContactName
        p.NumberUnits = 1
        p.OwnerEmail = pUser.EMailAddress
        p.OwnerFax = pUser.Fax
        p.OwnerState = pUser.State
        p.OwnerCity = pUser.City
        p.OwnerAddress2 = pUser.Address2
        p.OwnerAddress1 = pUser.Address1
        p.OwnerTelephone1 = pUser.Phone
        p.OwnerTelephone2 = pUser.Phone2
        p.OwnerZip = pUser.Zip
        p.Save()
        Return p
    End Function

    ''' <summary>
    '''   Loads this account for the passed Rental Property ID
    ''' </summary>
    ''' <param name="piRentalPropertyID">Rental Property ID for with an Account ID field to load.</param>
    ''' <remarks></remarks>
    Public Function LoadFromRentalPropertyID(piRentalPropertyID As Integer) As Integer
        ' Two failure points both throw: the rental property has no account ID, or loading that ID
        ' leaves AccountID at zero or below. On success the account ID is returned and Me holds
        ' the loaded account.
        Dim iAccountID As Integer = 0

        iAccountID = _DB.GetForeignID("RentalProperty", piRentalPropertyID, "AccountID")

        If iAccountID <= 0 Then
            Throw New ApplicationException("Rental Property ID " & piRentalPropertyID.ToString & " does not have an Account associated with it.")
        End If

        Me.Load(iAccountID)

        If Me.AccountID <= 0 Then
            Throw New ApplicationException("Rental Property ID " & piRentalPropertyID.ToString & " has an invalid Account ID # " & iAccountID & " associated with it.")
        End If

        Return iAccountID

    End Function

    ''' <summary>
    ''' Any exception from the ID lookup is swallowed and leaves the ID at zero, so a missing return
    ''' and a failed lookup both end in the same "does not exist" exception. Unlike
    ''' LoadFromRentalPropertyID, a load that leaves AccountID unset is only logged as a warning,
    ''' and the looked-up ID is still returned.
    ''' </summary>
    Public Function LoadFromReturnID(piReturnID As Integer) As Integer
        Dim iAccountID As Integer = 0

        Try
            iAccountID = _DB.GetForeignID("Return", piReturnID, "AccountID")
        Catch ex As Exception

        End Try

        If iAccountID <= 0 Then
            Throw New ApplicationException("Return ID " & piReturnID.ToString & " does not exist or have an Account associated with it.")
        End If

        Me.Load(iAccountID)

        If Me.AccountID <= 0 Then
            GlobalClass.LogMessage("Return ID " & piReturnID.ToString & " has an invalid Account ID # " & iAccountID & " associated with it.", , TraceEventType.Warning)
        End If

        Return iAccountID

    End Function

    ''' <summary>
    ''' After the base refresh, every child cache is dropped so the next access reloads from the
    ''' database. The management caches and Returns are disposed by ResetManagementProperties;
    ''' payments, documents, notes, rental properties and pending payments are simply set to
    ''' Nothing, discarding any unsaved changes in them.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        ResetManagementProperties()

        _Payments = Nothing
        _Documents = Nothing
        _Notes = Nothing
        _RentalProperties = Nothing
        _ManagedAccounts = Nothing
        _PendingPayments = Nothing


    End Sub

    ''' <summary>
    ''' Releases the management caches and Returns before the base class disposes the rest.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ResetManagementProperties()
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' Loaded once by Me.ID, even when the ID is still zero, and kept until Refresh; payments added
    ''' elsewhere after the first access are not seen until then.
    ''' </summary>
    Public ReadOnly Property Payments() As cPayments
        Get
            If _Payments Is Nothing Then
                _Payments = New cPayments(_DB, GlobalClass)
                _Payments.LoadByAccountID(Me.ID)
            End If
            Return _Payments
        End Get
    End Property

    ''' <summary>
    ''' Same lazy pattern as Payments: one load by Me.ID, cached until Refresh.
    ''' </summary>
    Public ReadOnly Property PendingPayments() As cPendingPayments
        Get
            If _PendingPayments Is Nothing Then
                _PendingPayments = New cPendingPayments(_DB, GlobalClass)
                _PendingPayments.LoadByAccountID(Me.ID)
            End If
            Return _PendingPayments
        End Get
    End Property

    ''' <summary>
    ''' Balances are recalculated only when no return has type "LF" with status "A"; a single such
    ''' return blocks the recalculation for the whole account. The loop does not stop at the first
    ''' match, but the result is the same.
    ''' </summary>
    Sub RecalculateFinancials()
        Dim bHasVB As Boolean = False

        For Each rval As cReturn In Me.Returns
            If rval.ReturnType = "LF" AndAlso rval.Status = "A" Then
                bHasVB = True
            End If
        Next

        If bHasVB = False Then Me.Returns.RecalBalances()
    End Sub


    ''' <summary>
    ''' Sums TotalTaxDue over a July-to-June window: July to December of last calendar year plus
    ''' January to June of this one, from Date.Now. For example, any call during 2025 covers July
    ''' 2024 through June 2025. Returns with status "I" are skipped, and an account without returns
    ''' gives 0.
    ''' </summary>
    Function ReturnTotalTaxDueForPriorFiscalYear() As Decimal
        Dim rReturn As Decimal = 0.0
        Dim iCurrentYear As Integer = Date.Now.Year
        Dim iPriorYear As Integer = iCurrentYear - 1

        For Each r As cReturn In Me.Returns
            If r.Status = "I" Then Continue For
            If (r.ReturnYear = iPriorYear AndAlso r.ReturnMonth >= 7) Then
                rReturn = rReturn + r.TotalTaxDue
            ElseIf r.ReturnYear = iCurrentYear AndAlso r.ReturnMonth <= 6 Then
                rReturn = rReturn + r.TotalTaxDue
            End If
        Next

        Return rReturn
    End Function

    ''' <summary>
    ''' Loads only ADMIN notes linked by this class's table name, ID field name and ID; once loaded,
    ''' HasAlert and Save work from this collection.
    ''' </summary>
    Public ReadOnly Property Notes() As cNotes
        Get
            If _Notes Is Nothing Then
                _Notes = New cNotes(_DB, GlobalClass)
                _Notes.LoadByTableID(GetTableName(), IDFieldName(), Me.ID(), "ADMIN")
            End If
            Return _Notes
        End Get
    End Property

    ''' <summary>
    ''' Loads the documents attached to this account once and caches them until Refresh; Delete and
    ''' Save use the same cache.
    ''' </summary>
    Public ReadOnly Property ImageDocuments() As cDocuments
        Get
            If _Documents Is Nothing Then
                _Documents = New cDocuments(_DB, GlobalClass)
                _Documents.LoadDocumentsFor(Me)
            End If
            Return _Documents
        End Get
    End Property

    ''' <summary>
    ''' Returns "N/A" when there are no rental properties; otherwise it sorts the cached collection
    ''' by RentalPropertyID and uses the first item. The sort reorders the shared collection in
    ''' place, so other users of RentalProperties see the new order.
    ''' </summary>
    Public ReadOnly Property PropertyFullAddress() As String
        Get
            Dim p As cRentalProperty
            Dim returnAddr As String = "N/A"
            If RentalProperties.Count = 0 Then
                Return returnAddr
            End If
            RentalProperties.Sort("RentalPropertyID")
            p = RentalProperties.Items(0)
            returnAddr = p.PropertyFullAddress
            Return returnAddr
        End Get
    End Property

    ''' <summary>
    ''' Same selection as PropertyFullAddress, returning the first property's owner address instead,
    ''' or "N/A" when there are none.
    ''' </summary>
    Public ReadOnly Property OwnerFullAddress() As String
        Get
            Dim p As cRentalProperty
            Dim returnAddr As String = "N/A"
            If RentalProperties.Count = 0 Then
                Return returnAddr
            End If
            RentalProperties.Sort("RentalPropertyID")
            p = RentalProperties.Items(0)
            returnAddr = p.OwnerFullAddress
            Return returnAddr
        End Get
    End Property

    ''' <summary>
    ''' Same selection rule as the address properties, returning the property object itself, or
    ''' Nothing when the account has no rental properties.
    ''' </summary>
    Public Function GetFirstProperty() As cRentalProperty
        Dim p As cRentalProperty
        If RentalProperties.Count > 0 Then
            RentalProperties.Sort("RentalPropertyID")
            p = RentalProperties.Items(0)
            Return p
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the status on each loaded rental property only in memory; nothing is saved until the
    ''' collection or account is saved by the caller.
    ''' </summary>
    Public Sub SetRentalPropertyStatus(psStatusCode As String)
        For Each o As cRentalProperty In Me.RentalProperties
            o.Status = psStatusCode
        Next o

    End Sub

#Region "Permissions"

    Public Function CanUserView() As Boolean
        ' No check is made; every caller may view.
        Return True
    End Function

    ''' <summary>
    ''' Employees need two rights: one named from the upper-cased status, for example status "a"
    ''' requires "EditAccount_A", and the general "EditAccountDetail" right. Non-employees always
    ''' get True here.
    ''' </summary>
    Public Function CanUserEdit() As Boolean
        If _DB.CurrentUser.IsEmployee() Then
            Return _DB.CurrentUser.Rights.CanAccess("EditAccount_" & Me.Status.ToUpper) AndAlso _DB.CurrentUser.Rights.CanAccess(("EditAccountDetail"))
        Else
            Return True
        End If
    End Function

#End Region


    ''' <summary>
    ''' A good picture of what the primary due date is for an account (to display) on the screen - SIMPLE account screen based.
    ''' Look at next active return.  IF not found - then find out what the due date is currently through tax rate.  Then figure out the next due date that will be generated through the reminder process.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NextDueDate() As Date
        ' When no active return exists, dtTemp keeps the application's current time for the month
        ' search below, while dtNow starts from the database time.
        Dim r As cReturn
        Dim dtTemp As Date = FENRIZATime.Now

        ' The oldest active return's due date wins outright; the period-rate path below runs only
        ' when the account has no active return.
        r = Me.Returns.GetOldestActiveReturn
        If Not r Is Nothing Then
            dtTemp = r.DueDate
        Else
            Dim dtNow As Date
            dtNow = _DB.GetCurrentDateTime()
            ' The fallback looks one month back from the database time, so a monthly account
            ' checked in May 2025 reads the due date of the April 2025 period.
            dtNow = dtNow.AddMonths(-1)
            If Me.PaymentFrequency <> "M" Then

                'If "M" then it is always next.  All other types can follow a pattern.
                'not monthly, look for next billing month.
                If Not Me.DueOnMonth(dtTemp.Month, dtTemp.Year) Then
                    'Not due now - look for next active month.
                    For iAdd As Integer = 1 To 12
                        ' A non-monthly account that is not due this month uses the first due
                        ' month within the next 12 instead. For example, a quarterly mask of
                        ' March, June, September and December gives the June 2025 period when
                        ' checked in May 2025. If no month is due within 12, last month's period
                        ' is used. The due check uses FENRIZATime.Now, while the fallback month
                        ' uses the database time.
                        If Me.DueOnMonth(dtTemp.AddMonths(iAdd).Month, dtTemp.AddMonths(iAdd).Year) Then
                            dtNow = dtTemp.AddMonths(iAdd)
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Whichever period was chosen, its due date comes from the global period-rate table
            ' for that year and month.
            dtTemp = GlobalClass.PeriodRates.GetByPeriod(dtNow.Year(), dtNow.Month()).DueDate
        End If
        Return dtTemp
    End Function

    ''' <summary>
    ''' Builds a separate collection, not the cached Returns, holding only this account's returns
    ''' with status "A" or "B", oldest period first. The field list comes from the collection itself
    ''' so the query matches what Load expects, and all values are passed as parameters.
    ''' </summary>
    Public Function GetReturnsForSchedulerNeedingPayment() As cReturns
        '  Needs to check if Pending or Paid Transactions to know if they need this or not.

        Dim active As New cReturns(_DB, GlobalClass)

        Dim sSql As String
        sSql = "SELECT " & active.GetCSVListofDBFields() & " FROM tblReturn WITH(NOLOCK) " &
                    "WHERE AccountID=@AccountID  AND (Status=@ActiveStatus OR Status=@InactiveStatus)  " &
                    " ORDER BY ReturnYear, ReturnMonth"

        Dim dbCmd As DbCommand = _DB.GetCommand(sSql)
        dbCmd.Parameters.Add(_DB.Param("AccountID", Me.ID))
        dbCmd.Parameters.Add(_DB.Param("ActiveStatus", "A"))
        dbCmd.Parameters.Add(_DB.Param("InactiveStatus", "B"))

        active.Load(dbCmd)

        Return active
    End Function

    ''' <summary>
    ''' Like GetReturnsForSchedulerNeedingPayment but with no status filter and newest period first;
    ''' the result is a fresh collection each call.
    ''' </summary>
    Public Function GetReturnsForSchedulerALL() As cReturns
        '  Needs to check if Pending or Paid Transactions to know if they need this or not.

        Dim active As New cReturns(_DB, GlobalClass)

        Dim sSql As String
        sSql = "SELECT " & active.GetCSVListofDBFields() & " FROM tblReturn WITH(NOLOCK) " &
                    "WHERE AccountID=@AccountID " &
                    " ORDER BY ReturnYear desc , ReturnMonth desc "

        Dim dbCmd As DbCommand = _DB.GetCommand(sSql)
        dbCmd.Parameters.Add(_DB.Param("AccountID", Me.ID))

        active.Load(dbCmd)

        Return active
    End Function
    ''' <summary>
    '''    Sets hidden Transfer flag on non submitted Returns for an account so items are now 
    '''     consolidated to the Parent Account on that Return
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetUseSubAccountsOnReturns(pbSetValue As Boolean) As Integer
        ' Runs inside a named transaction frame and counts each return whose SubmittedDate is
        ' still Date.MinValue. Each such return gets the flag and is saved individually, even when
        ' it already held that value, so the count is the number of unsubmitted returns rather
        ' than the number changed.
        Dim i As Integer = 0

        _DB.PushTrans("UseSubAccountsOnReturns")
        Try
        For Each r As cReturn In Me.Returns
            If r.SubmittedDate = Date.MinValue Then
                r.UseSubAccountDetail = pbSetValue
                i += 1
                r.Save()
            End If
        Next
        Finally
            ' The frame is popped in Finally, so a failing save still unwinds the transaction
            ' stack before the exception leaves the method.
            _DB.PopTrans()
        End Try
        Return i
    End Function

    ''' <summary>
    ''' Unless createNew is True, an existing return with the same year, month and type is returned
    ''' and pbrNewCreated is set False. Otherwise a return is added through Returns.CreateNew,
    ''' filled with defaults and saved at once, with pbrNewCreated True. A missing period-rate row
    ''' for that year and month raises ReturnPeriodNotFoundException before anything is saved.
    ''' </summary>
    Public Function CreateNewReturn(pnYear As Integer, pnMonth As Integer, psReturnType As String, Optional ByRef pbrNewCreated As Boolean = False, Optional createNew As Boolean = False) As cReturn
        Dim r As cReturn = Nothing

        ' here check to see if return already exists.
        If Not createNew Then r = Me.Returns.GetReturnByYearMonthType(pnYear, pnMonth, psReturnType)
        If r Is Nothing Then
            pbrNewCreated = True
            r = Me.Returns.CreateNew()
            r.AccountID = Me.ID
            r.AmendMode = False
            r.ReturnSource = "U"
            r.ReturnType = psReturnType
            r.ReturnMonth = pnMonth
            r.ReturnYear = pnYear
            ' A management account with sub-accounts starts its new returns with sub-account
            ' detail enabled.
            r.UseSubAccountDetail = Me.HasSubAccounts

            Dim pPeriod As cPeriodRate
            pPeriod = GlobalClass.PeriodRates.GetByPeriod(pnYear, pnMonth)

            If pPeriod Is Nothing Then
                Throw New ReturnPeriodNotFoundException("Account " & r.AccountID.ToString & " tblPeriodRate does not contain an entry for " & pnMonth & "/" & pnYear & " - Cannot Generate Return", pnYear, pnMonth, Nothing)
            End If


            r.Balance = 0.0
            r.CalcEqualsActual = False
            r.Status = "A"
            ' The tax rate comes from the period's default property, given the account, year and
            ' month, so a per-account rate can apply.
            r.TaxRate = pPeriod(r.AccountID, r.ReturnYear, r.ReturnMonth)
            r.WaivePenalty = False
            r.ZeroBalanceReturn = False
            ' Mail-in payment follows FilingPreference: False only for "oc" in any case.
            r.MailInPayment = MailInPaymentDeFault()
            r.Save()
        Else
            pbrNewCreated = False
        End If
        Return r
    End Function
    ''' <summary>
    ''' Returns the existing return for that year, month and type, or creates one only when the
    ''' account is active; for an inactive account with no such return the result is Nothing. A new
    ''' return gets the mail-in default, sourceComment in Fee5Description and status "A", and is
    ''' saved a second time after CreateNewReturn's own save.
    ''' </summary>
    Public Function GetVellelorLicenseReturnForCurrentYear(activeYear As Integer, activeMonth As Integer, returnType As String, sourceComment As String) As cReturn
        Dim r As cReturn = Nothing
        ' here check to see if return already exists.
        Dim dtNow As Date = _DB.GetCurrentDateTime()
        r = Me.Returns.GetReturnByYearMonthType(activeYear, activeMonth, returnType)
        If r Is Nothing AndAlso Me.IsActive Then

            ' Passing Nothing for the ByRef flag simply discards the new-return indicator.
            r = CreateNewReturn(activeYear, activeMonth, returnType, Nothing, False)
            r.MailInPayment = MailInPaymentDeFault()
            r.Fee5Description = sourceComment
            r.Status = "A"
            r.Save()

        End If

        Return r

    End Function

    ''' <summary>
    ''' Assume with a 0 start date.. need to see if account has existing returns and go from it
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GenerateFutureReturns(pdtStartDate As Date,
                                          Optional pbResetStatusOnExisting As Boolean = False,
                                          Optional pbForceStartDate As Boolean = False) As Integer

        If GlobalClass.Settings.CountyName.ToLower.Contains("vellelor") Then
            If Not GlobalClass.Settings.BTOnlyNo_R_Returns Then
                ' When the county name contains "vellelor", the passed start date is ignored.
                ' Without BTOnlyNo_R_Returns the start becomes the first of last month; for
                ' example, any call in May 2025 starts at 1 April 2025.
                Dim lvFirstOfLastMonth As Date = New Date(Date.Now.Year(), Date.Now.Month(), 1).AddMonths(-1)
                pdtStartDate = lvFirstOfLastMonth
            End If

            ' With this setting the start becomes the first of the same month one year back; for
            ' example a call in May 2025 starts at 1 May 2024.
            If GlobalClass.Settings.BTOnlyNo_R_Returns Then
                pdtStartDate = New DateTime(Date.Now.Year - 1, Date.Now.Month, 1)
            End If
        End If


        Dim dtThisPeriod As Date
        Dim dtNow As Date

        Dim iCount As Integer = 0
        dtNow = _DB.GetCurrentDateTime()
        ' A start before 1950, including Date.MinValue, is treated as missing and replaced with 1
        ' January of the database year.
        If pdtStartDate < New Date(1950, 1, 1) OrElse
            pdtStartDate = Date.MinValue Then
            pdtStartDate = New Date(dtNow.Year(), 1, 1)
        End If

        ' The start is never earlier than one year before now. For example, on 15 May 2025 a start
        ' of 1 May 2024 moves to 15 May 2024; only month and year matter to the loop, so May 2024
        ' is still the first period.
        If pdtStartDate < Date.Now.AddYears(-1) Then
            pdtStartDate = Date.Now.AddYears(-1)
        End If
        ' Periods before the latest return with gross receipts entered are not generated: if that
        ' return is for June 2025 and the start is April 2025, the start moves to June 2025.
        Dim sDetail As String = String.Format("Select top(1) * from tblReturn where accountid={0} and GrossReceipts > 0 order by returnyear desc, ReturnMonth desc", Me.AccountID)
        Dim lastVersionEnteredReturn As New cReturn(_DB, GlobalClass)
        lastVersionEnteredReturn.Load(sDetail)

        If lastVersionEnteredReturn.ReturnID > 0 Then

            Dim entryDate As New Date(lastVersionEnteredReturn.ReturnYear, lastVersionEnteredReturn.ReturnMonth, 1)
            If (entryDate > pdtStartDate) Then
                pdtStartDate = entryDate
            End If


        End If


        ' Set only when a later managed filing pushes the start forward; it is the only way
        ' inactive returns get reactivated below.
        Dim bOverrideToReactivateReturns = False
        '  get the return with the latest period


        '  if the latest period has the same accountid as the current 
        '  do a select for the accountid and allow for reactivating returns.
        Dim sQuery As String = "  select top(1) * from [tblSubReturn] (nolock) where OwnerAccountID = " & Me.AccountID & " order by CreateDate desc "

        ' The most recent sub-return owned by this account, by CreateDate, points at a parent
        ' return filed under another account. When that parent exists, generation restarts in the
        ' month after the parent's period and reactivation is enabled. For example, a parent for
        ' March 2025 with a start of January 2025 moves the start to April 2025.
        Dim lastSubReturn As cSubReturn = New cSubReturn(_DB, GlobalClass)
        lastSubReturn.Load(sQuery)

        If lastSubReturn.SubReturnID > 0 AndAlso lastSubReturn.ParentReturnID > 0 Then
            Dim parentReturn As New cReturn(_DB, GlobalClass)
            parentReturn.Load("Select top(1) * from tblReturn (nolock) where returnid=" & lastSubReturn.ParentReturnID)
            If parentReturn.ReturnID > 0 Then
                Dim parentPeriod As New Date(parentReturn.ReturnYear, parentReturn.ReturnMonth, 1)
                ' The loop body runs at most once, because after one pass the start lies a month
                ' past the parent period.
                Do While pdtStartDate.Date < parentPeriod.Date
                    bOverrideToReactivateReturns = True
                    pdtStartDate = parentPeriod.AddMonths(1)
                Loop
            End If
        End If

        dtThisPeriod = pdtStartDate
        Dim dtPeriodEnd As Date
        ' The end is always 1 January and is never included. Without forcing, a start of April
        ' 2025 ends at January 2027, so April 2025 through December 2026, 21 periods, are visited;
        ' with forcing, the end is two years after the current year.
        If pbForceStartDate Then
            dtPeriodEnd = New Date(FENRIZATime.Now.Year() + 2, 1, 1)
        Else
            dtPeriodEnd = New Date(pdtStartDate.AddYears(2).Year, 1, 1)
        End If


        ' Load all periods up to the end date.
        GlobalClass.PeriodRates.GeneratePeriodsFor(pdtStartDate.Year())
        GlobalClass.PeriodRates.GeneratePeriodsFor(pdtStartDate.AddYears(1).Year())
        GlobalClass.PeriodRates.GeneratePeriodsFor(dtPeriodEnd.Year())


        Dim r As cReturn
        Dim iNewYear As Integer = 0
        Dim iNewMonth As Integer = 0
        Do Until ((dtThisPeriod.Month() = dtPeriodEnd.Month()) And (dtThisPeriod.Year() = dtPeriodEnd.Year()))
            iNewMonth = dtThisPeriod.Month()
            iNewYear = dtThisPeriod.Year()
            ' Only returns of type "R" are generated or adjusted here.
            r = Me.Returns.GetReturnByYearMonthType(iNewYear, iNewMonth, "R")

            If Not r Is Nothing Then
                ' Reactivation applies only to inactive "I" returns when a managed filing moved
                ' the start forward. Monthly accounts always qualify, "S" never does, "Q" only for
                ' March, June, September and December, and any other frequency code never does.
                If ((r.ReturnID > 0 AndAlso r.Status = "I") And bOverrideToReactivateReturns) Then
                    Dim bdoit = False
                    If Me.PaymentFrequency = "M" Then bdoit = True

                    If Me.PaymentFrequency = "S" Then bdoit = False
                    If Me.PaymentFrequency = "Q" Then
                        If (r.ReturnMonth = 3 Or r.ReturnMonth = 6 Or r.ReturnMonth = 9 Or r.ReturnMonth = 12) Then
                            bdoit = True
                        End If
                    End If

                    ' The conversion-flag marker ensures a return is reactivated this way at most
                    ' once; the text is appended and cut to 249 characters.
                    If bdoit = True AndAlso r.ConversionFlags.Contains("EnableOrCreateReturns()") = False Then
                        '     this return was inactive - the account was reactivated - reactivate all the returns.
                        r.ConversionFlags = (r.ConversionFlags & "EnableOrCreateReturns()SaveView").Truncate(249)
                        r.Status = "A"
                        r.Save()

                    End If
                End If
            End If

            ' A return is created only when none is in the collection and the account is active.
            ' The extra database count guards against a row that exists but is missing from the
            ' cached collection. The new return is "A" when DueOnMonth says the month is due and
            ' "I" otherwise, and each creation adds one to the count.
            If r Is Nothing AndAlso IsActive Then
                Dim returnCount As Integer = Convert.ToInt32(_DB.ExecuteScalar(String.Format("select count(*) from tblReturn (nolock) where accountid= {0} And returnyear={1} And returnmonth={2} And returntype='{3}'", Me.AccountID, iNewYear, iNewMonth, "R")))
                If returnCount = 0 Then

                    r = CreateNewReturn(iNewYear, iNewMonth, "R", Nothing, False)
                    r.MailInPayment = MailInPaymentDeFault()
                    r.Status = If(Me(iNewMonth, iNewYear), "A", "I")
                    r.Save()
                    iCount += 1
                End If
            Else
                '     this should only be called when ...
                '            the return is for the selected dates for the current schedule.
                '            the reminder emails were not sent and the account is active.
                If pbResetStatusOnExisting Then
                    ' Used when statuses must be reset: returns that are unpaid and active, or not
                    ' needed, are recomputed. Status becomes "A" only when the month is due and
                    ' either the account is active or the return was already submitted. The tax
                    ' rate is refreshed from the custom period rate, the sub-account flag is
                    ' refreshed for unpaid active returns, and each such return adds one to the
                    ' count.
                    If Not r Is Nothing AndAlso (r.IsUnpaidActive Or Not r.IsNeeded) Then
                        r.Status = If(Me(iNewMonth, iNewYear) AndAlso (Me.IsActive OrElse r.SubmittedDate <> Date.MinValue), "A", "I")
                        r.TaxRate = GlobalClass.PeriodRates.GetByPeriod(iNewYear, iNewMonth).TaxRatePercentageCustom(r.AccountID, r.ReturnYear, r.ReturnMonth)
                        If r.IsUnpaidActive Then r.UseSubAccountDetail = Me.HasSubAccounts
                        r.Save()
                        iCount += 1
                    End If
                End If
            End If
            ' Periods advance one month at a time; the day of the start date never matters,
            ' because the loop compares only month and year.
            dtThisPeriod = dtThisPeriod.AddMonths(1)
        Loop

        ' Only for reminder process pbResetStatusOnExisting = true


        Return iCount
    End Function

    ''' <summary>
    ''' The default is the earliest possible date, which is always before now, so omitting the
    ''' argument means "from now on". Returns due on or after that date that are paid off, unpaid
    ''' active and never submitted get status "I" in memory only; the caller must save. The result
    ''' is the number changed.
    ''' </summary>
    Function DeactivateAllActiveReturns(Optional ByVal EffectiveDate As Date = #12:00:00 AM#) As Integer

        Dim iCount As Integer = 0

        If EffectiveDate < FENRIZATime.Now() Then EffectiveDate = FENRIZATime.Now()

        For Each r As cReturn In Me.Returns
            If r.DueDate >= EffectiveDate Then
                If (r.IsPaidOff AndAlso r.IsUnpaidActive AndAlso r.SubmittedDate = Date.MinValue) Then
                    r.Status = "I"
                    iCount = iCount + 1
                End If
            End If
        Next

        Return iCount
    End Function

    ''' <summary>
    ''' Sorts the cached Returns in place by year and month, then returns the due date of the first
    ''' active return due strictly after the given date, or Date.MinValue when there is none.
    ''' </summary>
    Function FindNextReturnDueDate(ByVal dtStartDate As Date) As Date

        'Return the next due date for the next Active return after the Date passed.

        Me.Returns.Sort("ReturnYear, ReturnMonth")

        Dim r As cReturn
        For Each r In Me.Returns
            If r.IsActive AndAlso r.DueDate > dtStartDate Then
                Return r.DueDate
            End If
        Next r
        Return Date.MinValue
    End Function

    ''' <summary>
    ''' For a fixed frequency the frequency's own month mask replaces the stored one; for a
    ''' free-form or unknown frequency the stored ReturnDueMonths is kept.
    ''' </summary>
    Public Sub FigureMonths()
        If Not PaymentFrequencyFreeform Then Me.ReturnMonths = CType(PaymentFrequencyClass.Months, ReturnMonthsEnum)
    End Sub

    Public Function UseMultiManagedAccounts() As Boolean
        ' Requires both the HasSubAccounts flag and at least one managed account; loading
        ' ManagedAccounts is skipped when the flag is off, because AndAlso short-circuits.
        Return HasSubAccounts AndAlso ManagedAccounts.Count() >= 1
    End Function

#Region "Management Company/ ManagedBy listing and editing"

    ''' <summary>
    ''' Builds an HTML fragment listing the managing accounts as comma-separated, HTML-encoded
    ''' names. Employees get each name wrapped in a link to that account's edit page, and
    ''' "(Unmanaged) " appears when there are none. The popup edit link is appended only for
    ''' employees who pass CanUserEdit. Without a database object an empty string is returned.
    ''' </summary>
    Public Function GetManagementListingHTML() As String
        Dim sReturnValue As New StringBuilder
        ' Despite its name, this holds the edit-link markup, or an empty string when the user may
        ' not edit.
        Dim bSecurityCanEdit As String = ""

        If IsNothing(_DB) Then
            Return sReturnValue.ToString
        End If

        If _DB.CurrentUser.IsEmployee AndAlso Me.CanUserEdit Then
            bSecurityCanEdit = " [<a href=""#"" onclick=""ShowManagementPopup();"" aria-labelledby=""modalPopup"" Title=""Add/Edit Management Companies"">Edit</a>]"
        End If

        If Me.ManagerAccounts.Count() > 0 Then
            For Each act As cAccount In Me.ManagerAccounts
                If sReturnValue.Length > 0 Then sReturnValue.Append(", ")
                If _DB.CurrentUser.IsEmployee Then
                    sReturnValue.Append("<a href=""EditAccount.aspx?id=" & act.ID & """ Title=""Managed By Account# " & act.ID.ToString() & """>")
                End If
                sReturnValue.Append(HttpUtility.HtmlEncode(act.Name))
                If _DB.CurrentUser.IsEmployee Then sReturnValue.Append("</a>")
            Next
        Else
            sReturnValue.Append("(Unmanaged) ")
        End If

        sReturnValue.Append(bSecurityCanEdit)
        Return sReturnValue.ToString

    End Function


    ''' <summary>
    ''' Managed accounts that this account has under its control.
    ''' </summary>
    Public ReadOnly Property ManagedAccountTable() As cManagedAccounts
        Get
            ' Loads the link rows in which this account is the manager, sorted with the
            ' collection's default order, once until reset.
            If _ManagedAccountTable Is Nothing Then
                _ManagedAccountTable = New cManagedAccounts(_DB, GlobalClass)
                _ManagedAccountTable.LoadByManagedByAccountId(ID)
                _ManagedAccountTable.Sort()
            End If
            Return _ManagedAccountTable
        End Get
    End Property


    ''' <summary>
    ''' Disposes and clears Returns, the managed-account links, both account lists and the payment
    ''' allocations, so each reloads on its next access; Refresh and Dispose both rely on this.
    ''' </summary>
    Public Sub ResetManagementProperties()
        If _Returns IsNot Nothing Then
            _Returns.Dispose()
            _Returns = Nothing
        End If

        If _ManagedAccountTable IsNot Nothing Then
            _ManagedAccountTable.Dispose()
            _ManagedAccountTable = Nothing
        End If

        If _ManagedAccounts IsNot Nothing Then
            _ManagedAccounts.Dispose()
            _ManagedAccounts = Nothing
        End If

        If _ManagerAccounts IsNot Nothing Then
            _ManagerAccounts.Dispose()
            _ManagerAccounts = Nothing
        End If

        If _PaymentAllocations IsNot Nothing Then
            _PaymentAllocations.Dispose()
            _PaymentAllocations = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Returns any Management Companies created by this account.
    ''' </summary>
    Public ReadOnly Property ManagerAccounts() As cAccounts
        Get
            ' Stays Nothing when no database object is available, so callers must guard, as
            ' GetManagementListingHTML does with its _DB check. GetManagementListingHTML titles
            ' these as the accounts this one is managed by.
            If _ManagerAccounts Is Nothing Then
                If Not IsNothing(_DB) Then
                    _ManagerAccounts = New cAccounts(_DB, GlobalClass)
                    _ManagerAccounts.LoadManagedByAccountID(ID)
                End If
            End If
            Return _ManagerAccounts
        End Get
    End Property

    ''' <summary>
    ''' Returns any Accounts being managed by this Management Account
    ''' </summary>
    Public ReadOnly Property ManagedAccounts() As cAccounts
        Get
            ' Loaded once by AccountID and cached until ResetManagementProperties;
            ' UseMultiManagedAccounts counts it.
            If _ManagedAccounts Is Nothing Then
                _ManagedAccounts = New cAccounts(_DB, GlobalClass)
                _ManagedAccounts.LoadByManagedByAccountIDs(Me.AccountID)
            End If
            Return _ManagedAccounts
        End Get
    End Property

    ''' <summary>
    ''' Returns any Accounts being managed by this Management Account and any Previous properties they had under them
    ''' </summary>
    Public ReadOnly Property ManagedAccountsIncludingPrevious() As cAccounts
        Get
            ' Not cached: each read runs a new query and returns a new collection, so callers
            ' should keep the result rather than read the property repeatedly.
            Dim retVal As New cAccounts(_DB, GlobalClass)
            retVal.LoadPreviousManagedByAccountID(Me.AccountID)
            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Returns any Accounts filing a return under the management company on behalf of this account.
    ''' </summary>
    ''' <returns></returns>
    Public ReadOnly Property HadPreviousManagementCompanyPayment() As Boolean
        Get
            Dim sql As String = ""

            '  This account could have had payments come in under a different management company over time.
            '  Need to check to see all past cases in the tblSubReturn where a submitted return exists but the management company no longer has a link to the current account
            '  
            sql = "  select count(accountid) " & vbCrLf
            sql = sql & " from tblreturn (nolock) " & vbCrLf
            sql = sql & " where returnid in (select parentreturnid " & vbCrLf
            sql = sql & "                    from tblsubreturn (nolock)" & vbCrLf
            sql = sql & "                    where owneraccountid = " & Me.AccountID.ToString() & " " & vbCrLf
            sql = sql & "                    ) " & vbCrLf
            sql = sql & "   and accountid <> " & Me.AccountID.ToString() & vbCrLf
            sql = sql & "   and accountid not in (select managedbyaccountid from tblmanagedaccount (nolock) where accountid=" & Me.AccountID.ToString() & ")" & vbCrLf

            ' The count is taken with CInt, so any matching return makes the result True.
            Return CInt(_DB.ExecuteScalar(sql.Trim())) > 0
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Respond to PropertyChanged event.
    ''' Resets the StatusDate when the account status is changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cAccount_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles MyBase.PropertyChanged
        ' Any change to Status, however it is made, stamps StatusDate with the current time.
        ' Setting StatusDate raises its own change with a different property name, which this test
        ' ignores, so the handler does not recurse.
        If e.PropertyName = "Status" Then
            StatusDate = FENRIZATime.Now()
        End If
    End Sub

    ''' <summary>
    ''' Positive PriorCredit values count as allocated credits and negative ones as created credit
    ''' changes; zero entries are ignored. For allocations of +50, +25 and -30 the message reports 2
    ''' credits for 75, 1 credit for -30 and a total of 45, each formatted as currency in the
    ''' current culture.
    ''' </summary>
    Public Function CreditHistoryMessage() As String

        Dim totalCreditChanges As Decimal = 0.0
        Dim createdCreditChangeCount As Integer = 0
        Dim allocatedCredit As Decimal = 0.0
        Dim allocationCount As Integer = 0
        Dim history As String

        For Each allocation As cPaymentAllocation In PaymentAllocations
            If allocation.PriorCredit < 0 Then
                createdCreditChangeCount += 1
                totalCreditChanges += allocation.PriorCredit
            End If
            If allocation.PriorCredit > 0 Then
                allocationCount += 1
                allocatedCredit += allocation.PriorCredit
            End If

        Next
        Dim allocatedCreditStr = allocatedCredit.ToString("C")
        Dim totalCreditChangesStr = totalCreditChanges.ToString("C")
        Dim netCreditStr = (allocatedCredit + totalCreditChanges).ToString("C")

        history = String.Format("History: {0} credits for {1}.    {2} credits for {3}.  Total={4}.", allocationCount, allocatedCreditStr, createdCreditChangeCount, totalCreditChangesStr, netCreditStr)

        Return history
    End Function


    ''' <summary>
    ''' The argument is the desired new balance, not a delta. The difference from the current credit
    ''' is stored as a CREDITADJUST allocation on the current accounting date, and that difference
    ''' is returned. For example, credit 100 with a target of 60 records and returns -40. When the
    ''' target equals the current credit, 0 is returned and nothing is written.
    ''' </summary>
    Public Function AdjustCredit(pDecimalAmount As Decimal, psNote As String) As Decimal
        Dim oldCreditVal As Decimal = pDecimalAmount - Me.AvailableCredit



        If (oldCreditVal = 0) Then
            Return 0
        End If
        ' This assignment is overwritten below by the allocation total, so the stored balance
        ' always ends up as the sum of allocations rather than the requested figure.
        Me.AvailableCredit = pDecimalAmount

        Dim allocAdjust = Me.PaymentAllocations.CreateNew()
        allocAdjust.AllocationAccountID = ID()
        allocAdjust.PriorCredit = oldCreditVal
        Dim ad As cAccountingDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass)
        allocAdjust.AccountingDateID = ad.ID
        allocAdjust.AccountingDate = ad.PrimaryDate
        allocAdjust.Status = "CREDITADJUST"
        allocAdjust.Comment = psNote
        allocAdjust.Save()


        'this can change user.AvailableCredit, is means this function applied only if AvailableCredit is not 0.
        Me.AvailableCredit = Me.PaymentAllocations.TotalCredit()
        ResaveAvailableCredit()
        Me.Save()
        Return oldCreditVal
    End Function

    ''' <summary>
    ''' Makes AvailableCredit equal to the total of this account's allocations, saves the account
    ''' and returns how far the old value was from that total. For example, a stored 120 with
    ''' allocations totalling 100 returns 20.
    ''' </summary>
    Public Function ResaveAvailableCredit() As Decimal
        Dim existingAccountCredit As Decimal = Me.AvailableCredit
        Dim totalCredit As Decimal

        totalCredit = Me.PaymentAllocations.TotalCredit()
        existingAccountCredit = existingAccountCredit - totalCredit
        Me.AvailableCredit = totalCredit
        Me.Save()
        Return existingAccountCredit
    End Function

    ''' <summary>
    ''' A non-positive destination ID transfers nothing and returns 0. A destination that cannot be
    ''' loaded is disposed and raises an exception. Otherwise the transfer is done by the object
    ''' overload and the capped amount it returns is passed back.
    ''' </summary>
    Public Function TransferCreditTo(ByVal pDecimalAmount As Decimal, ByVal pDestinationAccountID As Integer, psNote As String) As Decimal
        Dim transferAmount As Decimal = 0.0
        If (pDestinationAccountID <= 0) Then
            Return transferAmount
        End If

        Dim destinationAccount As New cAccount(Me._DB, GlobalClass)
        destinationAccount.Load(pDestinationAccountID)

        If destinationAccount.ID > 0 Then
            transferAmount = TransferCreditTo(pDecimalAmount, destinationAccount, psNote)
        Else
            destinationAccount.Dispose()
            Throw New ApplicationException("On transfer Credit to Destination account# " & pDestinationAccountID.ToString() & " does not exist.")
        End If
        destinationAccount.Dispose()
        Return transferAmount


    End Function
    ''' <summary>
    ''' Negative amounts throw, and the amount is capped at this account's AvailableCredit; for
    ''' example, a request of 80 with 50 available moves 50. The transfer is two allocation rows
    ''' with the same accounting date and note: TRANSFERTO with the negated amount on this account
    ''' and TRANSFERFROM with the positive amount on the destination. Both balances are then
    ''' recomputed from their allocations and saved.
    ''' </summary>
    Public Function TransferCreditTo(pDecimalAmount As Decimal, pDestinationAccount As cAccount, psNote As String) As Decimal
        If pDestinationAccount Is Nothing Then Return 0

        If (pDecimalAmount < 0) Then
            Throw New ApplicationException("Cannot Transfer Negative Amounts ( " & pDecimalAmount.ToString("$0.00") & ") from Account " & Me.ID & " to " & pDestinationAccount.ID)
        End If

        Dim transferAmount As Decimal = pDecimalAmount
        If (transferAmount > Me.AvailableCredit) Then transferAmount = Me.AvailableCredit

        ' Both allocation rows and both balance saves sit in one named transaction frame, which
        ' Finally pops even when a save fails.
        _DB.PushTrans("CreditTransfer")
        Try
        Dim originalUserAllocation As cPaymentAllocation = Me.PaymentAllocations.CreateNew()
        Dim newAccountallocation As cPaymentAllocation = pDestinationAccount.PaymentAllocations.CreateNew()
        originalUserAllocation.AllocationAccountID = ID()
        originalUserAllocation.TransferAccountID = pDestinationAccount.ID

        originalUserAllocation.PriorCredit = transferAmount * -1


        Dim ad As cAccountingDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass)
        originalUserAllocation.AccountingDateID = ad.ID
        originalUserAllocation.AccountingDate = ad.PrimaryDate
        originalUserAllocation.Status = "TRANSFERTO"
        originalUserAllocation.Comment = psNote
        originalUserAllocation.Save()

        newAccountallocation.AllocationAccountID = pDestinationAccount.ID()
        newAccountallocation.TransferAccountID = ID
        newAccountallocation.PriorCredit = transferAmount

        newAccountallocation.AccountingDateID = ad.ID
        newAccountallocation.AccountingDate = ad.PrimaryDate
        newAccountallocation.Status = "TRANSFERFROM"
        newAccountallocation.Comment = psNote
        newAccountallocation.Save()
        'this can change user.AvailableCredit, is means this function applied only if AvailableCredit is not 0.
        ResaveAvailableCredit()
        pDestinationAccount.ResaveAvailableCredit()

        Finally
            _DB.PopTrans()
        End Try
        Return transferAmount

    End Function

    ''' <summary>
    ''' Mail-in payment is on by default, including for an empty preference; only "oc" in any case
    ''' turns it off.
    ''' </summary>
    Private Function MailInPaymentDeFault() As Boolean
        Dim mip As Boolean = True
        If Me.FilingPreference.ToLower = "oc" Then mip = False
        Return mip

    End Function


#Region "Amanda Setup and Validation"

    ''' <summary>
    ''' Reads the 25 highest account IDs, newest first, and reports a gap between neighbours; only
    ''' the last gap found is kept, since the message is assigned rather than appended. For IDs 105,
    ''' 104, 102 it reports a jump from 102 to 104. It then compares the highest ID with the table's
    ''' IDENT_CURRENT and adds a second message when they differ. A non-empty result is wrapped in
    ''' HTML line breaks; otherwise an empty string is returned.
    ''' </summary>
    Public Function GetTableIdentityErrorMsg() As String

        Dim sTablIdentProb As String = String.Empty, iPrev As Integer, iStartBadSeries As Integer

        Dim ta As New cAccounts(_DB, GlobalClass)
        ta.Load("select top(25) * from tblAccount WITH(NOLOCK) order by AccountID desc")

        For Each a As cAccount In ta
            ' Only the first, highest ID is kept here, since iPrev is zero only before the first
            ' row.
            If iPrev = 0 Then iStartBadSeries = a.ID()
            If iPrev > 0 AndAlso iPrev - 1 <> a.ID Then
                sTablIdentProb = "Report to FENRIZA that range jumped from " & a.ID & " to " & iPrev & "."
            End If
            iPrev = a.ID
        Next

        ' The identity check opens its own SQL Server connection from the same connection string
        ' instead of going through _DB.
        Dim sCon As New System.Data.SqlClient.SqlConnection(_DB.ConnectionString())
        sCon.Open()

        Dim cmd As New System.Data.SqlClient.SqlCommand("SELECT IDENT_CURRENT('tblAccount') ", sCon)
        Dim iIdent As Integer
        ' A value that cannot be parsed leaves the identity at 0, which then differs from any real
        ' highest ID and produces the second message.
        Integer.TryParse(cmd.ExecuteScalar().ToString(), iIdent)
        sCon.Close()

        If iStartBadSeries <> iIdent Then
            sTablIdentProb &= "Report to FENRIZA that tblAccount IDENT_CURRENT is greater than expected.  " & iStartBadSeries & " -> " & iIdent & "."

        End If

        If sTablIdentProb <> String.Empty Then
            sTablIdentProb = "<br />" & sTablIdentProb & "<br />"
        End If
        Return sTablIdentProb

    End Function

#End Region

    ''' <summary>
    ''' Returns how many allowances apply to the given account, never less than 1. It stays 1 unless
    ''' the account exists, has OneAllownacePerSubAccount set and has frequency "m" after trimming,
    ''' in any case. Otherwise it is the number of IDs in the managed-account family minus one, so a
    ''' family of 4 IDs gives 3. Any exception is swallowed, and Finally raises a result below 1
    ''' back to 1.
    ''' </summary>
    Public Function GetManagedAccountMultiplyFactor(ByVal iAccountID As Integer) As Integer
        Dim iReturnValue As Integer = 1
        Dim accountItem As New cAccount(Me._DB, GlobalClass)
        Dim listOfManagedAccts As System.Collections.Generic.List(Of Integer)
        Dim ct As Integer
        Try
            accountItem.Load(iAccountID)
            If accountItem.AccountID = 0 Then
                Return iReturnValue
            End If

            If accountItem.OneAllownacePerSubAccount = False Then
                Return iReturnValue
            End If

            If accountItem.PaymentFrequency.ToLower.Trim <> "m" Then
                Return iReturnValue
            End If

            ct = 0

            Dim ma As New cManagedAccount(Me._DB, GlobalClass)
            listOfManagedAccts = ma.GetListOfAccountIdInFamily(iAccountID, ct)

            If listOfManagedAccts.Count > 0 Then
                ' A family containing just one ID gives 0 here, which the Finally block turns back
                ' into 1.
                iReturnValue = listOfManagedAccts.Count - 1
            End If

        Catch ex As Exception
            'do nothing.. just get out of the function.
        Finally
            If iReturnValue < 1 Then iReturnValue = 1
        End Try

        Return iReturnValue


    End Function

#Region "Constructors"

    ''' <summary>
    ''' Creates an item without a database object or global context; members that query through _DB
    ''' or GlobalClass need the two-argument constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' The database and global context are handed to the base class, which the lazy loaders and
        ' lookups in this class then use.
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region "Database Fields"

    ''' <summary>
    ''' Shared by both ID and AccountID, so either property reads the same key.
    ''' </summary>
    Private _AccountID As Integer = 0
    Private _Name As String = String.Empty
    Private _Description As String = String.Empty
    Private _PaymentFrequency As String = String.Empty
    Private _FilingPreference As String = String.Empty
    Private _HasSubAccounts As Boolean = False
    Private _Status As String = String.Empty
    Private _Community As String = String.Empty
    Private _UserID As Integer = 0
    Private _FirstReturnDate As Date = Date.MinValue
    Private _BusinessDistrict As String = String.Empty
    Private _OwnerUserID As Integer = 0
    Private _TID As String = String.Empty
    Private _SICNAICSCode As String = String.Empty
    Private _ParcelID As String = String.Empty
    Private _FirstRentalDateActivity As Date = Date.MinValue
    Private _NumberUnits As Integer = 0
    Private _SalesTaxNumber As String = String.Empty
    Private _AvailableCredit As Decimal = 0
    Private _OldAccountID As String = String.Empty
    ''' <summary>
    ''' In memory a new account starts with no months set, while the column default is 4095 (all
    ''' months); until the mask is set or FigureMonths applies a fixed frequency, DueOnMonth reports
    ''' no month as due.
    ''' </summary>
    Private _ReturnDueMonths As Integer = 0
    Private _Bankrupt As Boolean = False
    Private _BankruptcyStartDate As Date = Date.MinValue
    Private _BankruptcyEndDate As Date = Date.MinValue
    Private _BankruptcyCaseNumber As String = String.Empty
    Private _CloseEffectiveDate As Date = Date.MinValue
    Private _StatusDate As Date = Date.MinValue
    Private _CreditLock As Boolean = False
    Private _Suspect As Boolean = False
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Date.MinValue
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Date.MinValue
    Private _NumberUnitsExt As String = String.Empty
    Private _OneAllownacePerSubAccount As Boolean = False
    Private _RDCDepartmentId As Integer = 0
    Private _RDCClassificationId As Integer = 0
    Private _RDCLicenseExpireDate As Date = Date.MinValue
    Private _RDCLicenseBeginDate As Date = Date.MinValue
    Private _RDCLicenseNumber As String = String.Empty
    Private _RDCLicenseComments As String = String.Empty
    Private _RDCLicenseRestrictions As String = String.Empty
    Private _AmandaAccountNumber As String = String.Empty
    Private _BtExemptionId As Integer = 0
    Private _AmandaWasSource As String = String.Empty
    Private _NotApplyMailInPaymentFS_213_755 As Boolean = False

    ''' <summary>
    ''' The collection that owns this item, cast to cAccounts; CreateDefaultAccountForUser checks it
    ''' for Nothing, since a standalone account has no parent collection.
    ''' </summary>
    <Bindable(False)>
    <ListBindable(False)>
    Public Overridable ReadOnly Property ParentAccounts() As cAccounts
        Get
            Return CType(ParentCollection, cAccounts)
        End Get
    End Property

    ''' <summary>
    ''' Setting ID writes the key directly without calling ValueChanged, unlike the AccountID
    ''' setter.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _AccountID
        End Get
        Set(value As Integer)
            _AccountID = value
        End Set
    End Property

    ''' <summary>
    ''' Setting AccountID records the change through ValueChanged before storing the value.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the Account Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")>
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(value As Integer)
            If _AccountID <> value Then
                ValueChanged("AccountID", _AccountID, value)
                _AccountID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The pattern of the string setters: the raw value is compared, length-checked and passed to
    ''' ValueChanged untrimmed, and the trimmed value is stored. For example, "  North  " is
    ''' reported as changed with its spaces and then stored as "North", and a value over 100
    ''' characters throws even if trimming would have shortened it.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="General friendly name for the account (account group)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            If _Name <> value Then
                If value.Length > 100 Then Throw New MaxLengthExceededException(value, 100, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Name", _Name, value)
                _Name = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' No length check here, since the column is varchar(max); IsCashieringAccount compares against
    ''' this trimmed text.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(value As String)
            If _Description <> value Then
                ValueChanged("Description", _Description, value)
                _Description = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the frequency code that PaymentFrequencyClass looks up; "M" is treated as monthly by
    ''' NextDueDate and GenerateFutureReturns, and new accounts get "M".
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Account Frequency Code (linked to Lookup via paymentfrequency)", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="PaymentFrequency", LookupLink:="paymentfrequency")>
    Public Property PaymentFrequency() As String
        Get
            Return _PaymentFrequency
        End Get
        Set(value As String)
            If _PaymentFrequency <> value Then
                If value.Length > 10 Then Throw New MaxLengthExceededException(value, 10, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("PaymentFrequency", _PaymentFrequency, value)
                _PaymentFrequency = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Drives MailInPaymentDeFault: "oc" in any case means no mail-in payment.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="FilingPreference")>
    Public Property FilingPreference() As String
        Get
            Return _FilingPreference
        End Get
        Set(value As String)
            If _FilingPreference <> value Then
                If value.Length > 10 Then Throw New MaxLengthExceededException(value, 10, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("FilingPreference", _FilingPreference, value)
                _FilingPreference = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' When set, new returns start with sub-account detail, and UseMultiManagedAccounts can report
    ''' True.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Bit Indicating this is a management account that needs to enter line item detail for the returns and has sub accounts under it.", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="HasSubAccounts")>
    Public Property HasSubAccounts() As Boolean
        Get
            Return _HasSubAccounts
        End Get
        Set(value As Boolean)
            If _HasSubAccounts <> value Then
                ValueChanged("HasSubAccounts", _HasSubAccounts, value)
                _HasSubAccounts = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changing Status stamps StatusDate through the PropertyChanged handler, and IsActive and
    ''' IsClosed compare against the stored trimmed code.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="General Status of the Account", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Status", LookupLink:="accountstatus")>
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If _Status <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Status", _Status, value)
                _Status = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Community Code for Account", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Community", LookupLink:="communitycode")>
    Public Property Community() As String
        Get
            Return _Community
        End Get
        Set(value As String)
            If _Community <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Community", _Community, value)
                _Community = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' User resolves this ID; zero makes User return Nothing with a logged warning.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Owner of this account, with a link to the User ID field in tblUser", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="UserID")>
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            If _UserID <> value Then
                ValueChanged("UserID", _UserID, value)
                _UserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Filled by SetFirstReturnDate from the oldest needed return, or Date.MinValue when none is
    ''' needed.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of the First Return Posted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FirstReturnDate")>
    Public Property FirstReturnDate() As Date
        Get
            Return _FirstReturnDate
        End Get
        Set(value As Date)
            If _FirstReturnDate <> value Then
                ValueChanged("FirstReturnDate", _FirstReturnDate, value)
                _FirstReturnDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="District/City Code for Reporting", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="BusinessDistrict")>
    Public Property BusinessDistrict() As String
        Get
            Return _BusinessDistrict
        End Get
        Set(value As String)
            If _BusinessDistrict <> value Then
                If value.Length > 32 Then Throw New MaxLengthExceededException(value, 32, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("BusinessDistrict", _BusinessDistrict, value)
                _BusinessDistrict = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to the Owner User ID (If applicable)  Allows individual property owner to view if payments handled by an agent/management company.", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OwnerUserID")>
    Public Property OwnerUserID() As Integer
        Get
            Return _OwnerUserID
        End Get
        Set(value As Integer)
            If _OwnerUserID <> value Then
                ValueChanged("OwnerUserID", _OwnerUserID, value)
                _OwnerUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Social Security or Federal Tax ID Number", MaxLength:=15, DefaultValue:="", NativeType:="varchar", ColumnName:="TID")>
    Public Property TID() As String
        Get
            Return _TID
        End Get
        Set(value As String)
            If _TID <> value Then
                If value.Length > 15 Then Throw New MaxLengthExceededException(value, 15, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("TID", _TID, value)
                _TID = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=6, DefaultValue:="", NativeType:="varchar", ColumnName:="SICNAICSCode")>
    Public Property SICNAICSCode() As String
        Get
            Return _SICNAICSCode
        End Get
        Set(value As String)
            If _SICNAICSCode <> value Then
                If value.Length > 6 Then Throw New MaxLengthExceededException(value, 6, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("SICNAICSCode", _SICNAICSCode, value)
                _SICNAICSCode = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Parcel ID for lookup", MaxLength:=30, DefaultValue:="", NativeType:="varchar", ColumnName:="ParcelID")>
    Public Property ParcelID() As String
        Get
            Return _ParcelID
        End Get
        Set(value As String)
            If _ParcelID <> value Then
                If value.Length > 30 Then Throw New MaxLengthExceededException(value, 30, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("ParcelID", _ParcelID, value)
                _ParcelID = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FirstRentalDateActivity")>
    Public Property FirstRentalDateActivity() As Date
        Get
            Return _FirstRentalDateActivity
        End Get
        Set(value As Date)
            If _FirstRentalDateActivity <> value Then
                ValueChanged("FirstRentalDateActivity", _FirstRentalDateActivity, value)
                _FirstRentalDateActivity = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Number of Units", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", ColumnName:="NumberUnits")>
    Public Property NumberUnits() As Integer
        Get
            Return _NumberUnits
        End Get
        Set(value As Integer)
            If _NumberUnits <> value Then
                ValueChanged("NumberUnits", _NumberUnits, value)
                _NumberUnits = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Sales Tax Number", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="SalesTaxNumber")>
    Public Property SalesTaxNumber() As String
        Get
            Return _SalesTaxNumber
        End Get
        Set(value As String)
            If _SalesTaxNumber <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("SalesTaxNumber", _SalesTaxNumber, value)
                _SalesTaxNumber = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The stored balance that AdjustCredit, ResaveAvailableCredit and TransferCreditTo keep equal
    ''' to the total of the account's payment allocations.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Prior Credits Available to this Account", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="AvailableCredit")>
    Public Property AvailableCredit() As Decimal
        Get
            Return _AvailableCredit
        End Get
        Set(value As Decimal)
            If _AvailableCredit <> value Then
                ValueChanged("AvailableCredit", _AvailableCredit, value)
                _AvailableCredit = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Old Account Number for Conversions, etc.", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="OldAccountID")>
    Public Property OldAccountID() As String
        Get
            Return _OldAccountID
        End Get
        Set(value As String)
            If _OldAccountID <> value Then
                If value.Length > 32 Then Throw New MaxLengthExceededException(value, 32, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("OldAccountID", _OldAccountID, value)
                _OldAccountID = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The month bitmask read by ReturnMonths and DueOnMonth: bit 0 is January and bit 11 is
    ''' December.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Bit flag representing different months used for the return bit 0 = Jan bit 11 = December", MaxLength:=4, DefaultValue:="((4095))", NativeType:="int", ColumnName:="ReturnDueMonths")>
    Public Property ReturnDueMonths() As Integer
        Get
            Return _ReturnDueMonths
        End Get
        Set(value As Integer)
            If _ReturnDueMonths <> value Then
                ValueChanged("ReturnDueMonths", _ReturnDueMonths, value)
                _ReturnDueMonths = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Flag indicating if the account is marked as bankrupt or not", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="Bankrupt")>
    Public Property Bankrupt() As Boolean
        Get
            Return _Bankrupt
        End Get
        Set(value As Boolean)
            If _Bankrupt <> value Then
                ValueChanged("Bankrupt", _Bankrupt, value)
                _Bankrupt = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date indicating the bankrupcy start time", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="BankruptcyStartDate")>
    Public Property BankruptcyStartDate() As Date
        Get
            Return _BankruptcyStartDate
        End Get
        Set(value As Date)
            If _BankruptcyStartDate <> value Then
                ValueChanged("BankruptcyStartDate", _BankruptcyStartDate, value)
                _BankruptcyStartDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date indicating the bankrupcy ending time", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="BankruptcyEndDate")>
    Public Property BankruptcyEndDate() As Date
        Get
            Return _BankruptcyEndDate
        End Get
        Set(value As Date)
            If _BankruptcyEndDate <> value Then
                ValueChanged("BankruptcyEndDate", _BankruptcyEndDate, value)
                _BankruptcyEndDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Case Number for Bankrupcy Information", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankruptcyCaseNumber")>
    Public Property BankruptcyCaseNumber() As String
        Get
            Return _BankruptcyCaseNumber
        End Get
        Set(value As String)
            If _BankruptcyCaseNumber <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("BankruptcyCaseNumber", _BankruptcyCaseNumber, value)
                _BankruptcyCaseNumber = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Tracks the Date when a close on the account should occur, in the future", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CloseEffectiveDate")>
    Public Property CloseEffectiveDate() As Date
        Get
            Return _CloseEffectiveDate
        End Get
        Set(value As Date)
            If _CloseEffectiveDate <> value Then
                ValueChanged("CloseEffectiveDate", _CloseEffectiveDate, value)
                _CloseEffectiveDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set automatically whenever Status changes, through the PropertyChanged handler.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the Account Status was last changed", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="StatusDate")>
    Public Property StatusDate() As Date
        Get
            Return _StatusDate
        End Get
        Set(value As Date)
            If _StatusDate <> value Then
                ValueChanged("StatusDate", _StatusDate, value)
                _StatusDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Turns on/off Ability for this Taxpayer to use Prior credit for this account within the system.", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="CreditLock")>
    Public Property CreditLock() As Boolean
        Get
            Return _CreditLock
        End Get
        Set(value As Boolean)
            If _CreditLock <> value Then
                ValueChanged("CreditLock", _CreditLock, value)
                _CreditLock = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Suspect")>
    Public Property Suspect() As Boolean
        Get
            Return _Suspect
        End Get
        Set(value As Boolean)
            If _Suspect <> value Then
                ValueChanged("Suspect", _Suspect, value)
                _Suspect = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(value As Integer)
            If _CreateByUserID <> value Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(value As Date)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(value As Integer)
            If _ModifyByUserID <> value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(value As Date)
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="NumberUnitsExt")>
    Public Property NumberUnitsExt() As String
        Get
            Return _NumberUnitsExt
        End Get
        Set(value As String)
            If _NumberUnitsExt <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("NumberUnitsExt", _NumberUnitsExt, value)
                _NumberUnitsExt = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Read by GetManagedAccountMultiplyFactor; when it is off, that method always returns 1.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Allows each sub account an allowance rather than just the parent account", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="OneAllownacePerSubAccount")>
    Public Property OneAllownacePerSubAccount() As Boolean
        Get
            Return _OneAllownacePerSubAccount
        End Get
        Set(value As Boolean)
            If _OneAllownacePerSubAccount <> value Then
                ValueChanged("OneAllownacePerSubAccount", _OneAllownacePerSubAccount, value)
                _OneAllownacePerSubAccount = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="RDCDepartmentId")>
    Public Property RDCDepartmentId() As Integer
        Get
            Return _RDCDepartmentId
        End Get
        Set(value As Integer)
            If _RDCDepartmentId <> value Then
                ValueChanged("RDCDepartmentId", _RDCDepartmentId, value)
                _RDCDepartmentId = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="RDCClassificationId")>
    Public Property RDCClassificationId() As Integer
        Get
            Return _RDCClassificationId
        End Get
        Set(value As Integer)
            If _RDCClassificationId <> value Then
                ValueChanged("RDCClassificationId", _RDCClassificationId, value)
                _RDCClassificationId = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="RDCLicenseExpireDate")>
    Public Property RDCLicenseExpireDate() As Date
        Get
            Return _RDCLicenseExpireDate
        End Get
        Set(value As Date)
            If _RDCLicenseExpireDate <> value Then
                ValueChanged("RDCLicenseExpireDate", _RDCLicenseExpireDate, value)
                _RDCLicenseExpireDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="RDCLicenseBeginDate")>
    Public Property RDCLicenseBeginDate() As Date
        Get
            Return _RDCLicenseBeginDate
        End Get
        Set(value As Date)
            If _RDCLicenseBeginDate <> value Then
                ValueChanged("RDCLicenseBeginDate", _RDCLicenseBeginDate, value)
                _RDCLicenseBeginDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="RDCLicenseNumber")>
    Public Property RDCLicenseNumber() As String
        Get
            Return _RDCLicenseNumber
        End Get
        Set(value As String)
            If _RDCLicenseNumber <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("RDCLicenseNumber", _RDCLicenseNumber, value)
                _RDCLicenseNumber = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="RDCLicenseComments")>
    Public Property RDCLicenseComments() As String
        Get
            Return _RDCLicenseComments
        End Get
        Set(value As String)
            If _RDCLicenseComments <> value Then
                If value.Length > 500 Then Throw New MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("RDCLicenseComments", _RDCLicenseComments, value)
                _RDCLicenseComments = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="RDCLicenseRestrictions")>
    Public Property RDCLicenseRestrictions() As String
        Get
            Return _RDCLicenseRestrictions
        End Get
        Set(value As String)
            If _RDCLicenseRestrictions <> value Then
                If value.Length > 500 Then Throw New MaxLengthExceededException(value, 500, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("RDCLicenseRestrictions", _RDCLicenseRestrictions, value)
                _RDCLicenseRestrictions = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="('')", NativeType:="varchar", ColumnName:="AmandaAccountNumber")>
    Public Property AmandaAccountNumber() As String
        Get
            Return _AmandaAccountNumber
        End Get
        Set(value As String)
            If _AmandaAccountNumber <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("AmandaAccountNumber", _AmandaAccountNumber, value)
                _AmandaAccountNumber = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="BtExemptionId")>
    Public Property BtExemptionId() As Integer
        Get
            Return _BtExemptionId
        End Get
        Set(value As Integer)
            If _BtExemptionId <> value Then
                ValueChanged("BtExemptionId", _BtExemptionId, value)
                _BtExemptionId = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=5, DefaultValue:="", NativeType:="varchar", ColumnName:="AmandaWasSource")>
    Public Property AmandaWasSource() As String
        Get
            Return _AmandaWasSource
        End Get
        Set(value As String)
            If _AmandaWasSource <> value Then
                If value.Length > 5 Then Throw New MaxLengthExceededException(value, 5, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("AmandaWasSource", _AmandaWasSource, value)
                _AmandaWasSource = value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored and change-tracked like the other flags; nothing in this class reads it.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="NotApplyMailInPaymentFS_213_755")>
    Public Property NotApplyMailInPaymentFS_213_755() As Boolean
        Get
            Return _NotApplyMailInPaymentFS_213_755
        End Get
        Set(value As Boolean)
            If _NotApplyMailInPaymentFS_213_755 <> value Then
                ValueChanged("NotApplyMailInPaymentFS_213_755", _NotApplyMailInPaymentFS_213_755, value)
                _NotApplyMailInPaymentFS_213_755 = value
            End If
        End Set
    End Property

#End Region

End Class
