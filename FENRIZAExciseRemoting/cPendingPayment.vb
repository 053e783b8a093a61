' Models one pending (scheduled) payment row in tblPendingPayment, and an index-based collection
' of snapshot sub returns. Each column property setter records the change through ValueChanged
' before storing the new value, and string setters enforce the column length. PendingAllocations
' lazily loads the child allocation rows that split the payment across returns. ApplyPaymentNow
' turns those allocations into a saved cPayment and applies each positive amount to its return,
' then writes the new PaymentID back and marks this record SUBMITTED. Account details are
' encrypted and decrypted inside the database with a passphrase, so plain text is never stored in
' the AccountData column.
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()>
<FENRIZATableInfo("tblPendingPayment", "", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPendingPayment", CollectionClassName:="cPendingPayments", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPendingPayment
    Inherits ExciseBaseDataItem
	''' <summary>
	''' Shared by every instance and passed as the key to cPayment.SetEncryptedData when
	''' ApplyPaymentNow stores account details on the new payment.
	''' </summary>
	Public Shared DataEncyrptionKey As String = ""
	''' <summary>
	''' Forwards a message to the caller's log delegate; when no delegate is attached the message is
	''' silently dropped, so callers may skip logging.
	''' </summary>
	Private Sub AddLogLine(ByVal psString As String)
		If ExtAddLogLine IsNot Nothing Then
			ExtAddLogLine(psString)
		End If
	End Sub
	''' <summary>
	''' Forwards progress to the caller's delegate only when one is attached, using the same
	''' optional pattern as AddLogLine.
	''' </summary>
	Private Sub SetPercentDone(ByVal pnCurrentItem As Integer, ByVal pnTotalItems As Integer)
		If ExtSetPercentDone IsNot Nothing Then
			ExtSetPercentDone(pnCurrentItem, pnTotalItems)
		End If
	End Sub

	''' <summary>
	''' A batch runner can assign these before calling ApplyPaymentNow so the reasons a payment is
	''' skipped reach its log; left as Nothing they are ignored.
	''' </summary>
	Public ExtAddLogLine As cBatchLog.typExtAddLogLine = Nothing
	Public ExtSetPercentDone As cBatchLog.typSetPercentDone = Nothing


	<ChildTable("tblPendingAllocation", "PendingPaymentID", AutoLoad:=True, AutoSave:=True)>
	<ComponentModel.ListBindable(True)>
	Public ReadOnly Property PendingAllocations As cPendingAllocations
		Get
			' Loads only for a saved record (ID > 0) whose cached collection is still empty, so
			' repeated reads reuse the loaded rows. A saved payment with no allocations queries
			' again on every access, and allocations already added in memory stop the load.
			If ID > 0 AndAlso _PendingAllocations.Count = 0 Then
				' NOLOCK lets the read proceed without waiting on locks held by other
				' transactions.
				Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE PendingPaymentID = @PendingPaymentID")
				loCmd.Parameters.Add(_DB.Param("@PendingPaymentID", ID))
				_PendingAllocations.Load(loCmd)
			End If
			Return _PendingAllocations
		End Get
	End Property
	Public ReadOnly Property GrandTotal() As Decimal
		Get
			' Sums the stored Amount and the fee, e.g. 100.00 + 2.50 gives 102.50. ApplyPaymentNow
			' instead sets the payment amount from the allocation total.
			Return Amount + ConvenienceFees
		End Get
	End Property

	Public ReadOnly Property PaymentTypeDescription As String
		Get
			' Resolved from the global payment type list on every access, so a change to
			' PaymentType is reflected at once.
			Return GlobalClass.PaymentTypes.DescriptionFor(PaymentType)
		End Get
	End Property

	Public ReadOnly Property PaymentTypeClass As cPaymentType
		Get
			' A fresh lookup on each read; ApplyPaymentNow treats a Nothing result as an unusable
			' payment type and stops.
			Return GlobalClass.PaymentTypes.GetByCode(PaymentType)
		End Get
	End Property

	Public Function GetAccountInfoClass() As cAccountInfo
		' Returns Nothing both when no account info is linked (ID 0 or below) and when loading
		' that ID finds no row, which shows as ID <= 0 after Load. Callers must check for Nothing.
		Dim loRet As cAccountInfo = Nothing
		If (AccountInfoID > 0) Then
			loRet = New cAccountInfo(_DB, GlobalClass)
			loRet.Load(AccountInfoID)
			If (loRet.ID <= 0) Then
				loRet = Nothing
			End If
		End If
		Return loRet
	End Function
	Public Function DoesUserIDOwn(piUserID As Integer) As Boolean
		' Joins this payment to its allocations, their returns and those returns' accounts, and
		' counts rows whose account belongs to the user. One matching allocation is enough to
		' return True, and a payment with no allocations returns False for every user.
		Dim lsSQL As String = "SELECT     COUNT(USER) AS Expr1" & System.Environment.NewLine &
		   "FROM         tblPendingPayment WITH(NOLOCK) INNER JOIN" & System.Environment.NewLine &
		   "                      tblPendingAllocation WITH(NOLOCK) ON tblPendingPayment.PendingPaymentID = tblPendingAllocation.PendingPaymentID INNER JOIN" & System.Environment.NewLine &
		   "                      tblReturn WITH(NOLOCK) ON tblPendingAllocation.ReturnID = tblReturn.ReturnID INNER JOIN" & System.Environment.NewLine &
		   "                      tblAccount WITH(NOLOCK) ON tblReturn.AccountID = tblAccount.AccountID" & System.Environment.NewLine &
		   "WHERE     (tblAccount.UserID = @UserID) AND (tblPendingAllocation.PendingPaymentID = @PendingPaymentID)"
		Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
		loCmd.Parameters.Add(_DB.Param("UserID", piUserID))
		loCmd.Parameters.Add(_DB.Param("PendingPaymentID", ID))
		Return CIntFromObj(_DB.ExecuteScalar(loCmd)) > 0
	End Function
	''' <summary>
	''' Get the UserID that owns the returns associated with this PendingPayment
	''' </summary>
	''' <returns></returns>
	Public Function GetOwnerUserID() As Integer
		' TOP 1 without ORDER BY means that, if allocations point at returns of accounts held by
		' different users, the user returned is whichever row the server yields first. With no
		' allocation rows the scalar converts to the default result.
		Dim lnRet As Integer = 0
		Dim lsSQL As String = "SELECT     TOP 1 tblAccount.UserID" & System.Environment.NewLine &
		  "FROM         tblPendingAllocation  WITH(NOLOCK) INNER JOIN" & System.Environment.NewLine &
		  "                      tblReturn WITH(NOLOCK) ON tblPendingAllocation.ReturnID = tblReturn.ReturnID INNER JOIN" & System.Environment.NewLine &
		  "                      tblAccount WITH(NOLOCK) ON tblReturn.AccountID = tblAccount.AccountID " &
		  "WHERE tblPendingAllocation.PendingPaymentID = @PendingPaymentID"
		Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
		' PendingPaymentID reads the same backing field as ID, so either would give the same key.
		loCmd.Parameters.Add(_DB.Param("@PendingPaymentID", PendingPaymentID))
		lnRet = CIntFromObj(_DB.ExecuteScalar(loCmd))
		loCmd.Dispose()
		Return lnRet
	End Function
	''' <summary>
	''' Goes Through the Allocation table for this pending payment and applies the return.
	''' </summary>
	''' <returns>Returns the new payment</returns>
	Public Function ApplyPaymentNow(pAccountingdate As cAccountingDate) As cPayment
		' Returns Nothing and leaves this record's Status untouched in three cases: no payment
		' type, a type that does not allow scheduling, or no allocations. On success the payment
		' is saved before any account data or allocations are attached, saved again at the end,
		' and only then is this record marked SUBMITTED. pAccountingdate is dereferenced once
		' allocations exist, so it must not be Nothing.
		Dim loRet As cPayment = Nothing
		If (IsNothing(PaymentTypeClass)) Then
			AddLogLine("**** PAYMENT TYPE PaymentTypeClass is nothing")
			Return Nothing
		End If
		If (PaymentTypeClass.AllowSchedule = False) Then
			AddLogLine("**** PAYMENT TYPE " & PaymentTypeDescription & " NOT IMPLEMENTED FOR SCHEDULED PAYMENTS!!! (Confirmation/Pending ID#" & ID.ToString & ")")
			Return Nothing
		End If
		' Reading PendingAllocations here triggers the lazy load for a saved record.
		If (PendingAllocations.Count > 0) Then

			loRet = New cPayment(_DB, GlobalClass)
			' Uses the allocation total rather than this record's Amount, e.g. allocations of 60
			' and 40 give a payment of 100 whatever Amount holds.
			loRet.PaymentAmount = PendingAllocations.TotalPaymentAmount()
			loRet.PaymentSource = PaymentSource
			' The as-of (postmark) date becomes the payment's posted date.
			loRet.PostedDate = AsOfDate
			loRet.PaymentType = PaymentType
			' Concatenating with "" turns a Nothing into an empty string, so Trim cannot fail on
			' fields the new payment has not set.
			loRet.ReferenceNumber = (loRet.ReferenceNumber & "").Trim
			loRet.ConfirmationNumber = (loRet.ConfirmationNumber & "").Trim
			' A blank confirmation defaults to "ePay"; the stored-info branch below may replace it
			' with a generated number.
			If (loRet.ConfirmationNumber = "") Then
				loRet.ConfirmationNumber = "ePay"
			End If
			' Normalises this record's reference number through its setter; the trimmed value is
			' what goes into the encrypted data string below.
			ReferenceNumber = (ReferenceNumber & "").Trim
			loRet.CashierID = CashierID
			loRet.ConvenienceFees = ConvenienceFees
			loRet.Status = "OK"
			' Left keeps at most 255 characters and returns shorter comments whole. The
			' stored-info branch may overwrite this comment.
			loRet.EComment = Left(Comment, 255).Trim
			' The accounting date's ID and its PrimaryDate both come from the same passed-in
			' accounting date, keeping the payment's accounting and cashier dates consistent.
			loRet.AccountingDateID = pAccountingdate.ID
			loRet.AccountInfoID = AccountInfoID
			loRet.CashierDate = pAccountingdate.PrimaryDate
			loRet.FromPendingPaymentID = ID
			' The first save creates the payment record before the optional account-data step and
			' the allocation loop work with it.
			loRet.Save()
			' Runs only when the global PaymentStoreInfo setting is on and a linked account info
			' row actually loads. It combines the holder name, routing number, the account info's
			' own decrypted data and the reference number into one string, then encrypts it with
			' the shared key.
			If (GlobalClass.Settings.PaymentStoreInfo) Then
				If (AccountInfoID > 0) Then
					Dim loAI As cAccountInfo = GetAccountInfoClass()
					If Not (loAI Is Nothing) Then
						loRet.SetEncryptedData(loRet.MakeOtherDatastring(loAI.AccountHolderName, loAI.ABARouting, loAI.GetEncryptedData(), ReferenceNumber), DataEncyrptionKey)
						' Seeding from a new Guid's hash gives each call a different seed, even
						' for payments processed in the same instant. Next(1, 999999) yields 1 to
						' 999998, and the format pads it to six digits, e.g. 4217 becomes
						' "004217".
						Dim r As New Random(Guid.NewGuid().GetHashCode())
						loRet.ConfirmationNumber = r.Next(1, 999999).ToString("000000")
						loRet.ConfirmationDate = FENRIZALib.FENRIZATime.Now
						loRet.EStatusDate = loRet.ConfirmationDate
						' The electronic status starts as PENDING and its date equals the
						' confirmation time. EComment is replaced by the account number summary
						' plus the generated number.
						loRet.EStatus = "PENDING"
						loRet.EComment = "ACCT# " & loAI.AccountNumberSummary & " TID: " & loRet.ConfirmationNumber
						' The second save persists the generated confirmation fields.
						loRet.Save()
					End If
				End If
			End If
			' Only allocations with a positive amount become payment allocations; zero or negative
			' rows are skipped but stay in the pending collection.
			For Each loAlloc As cPendingAllocation In PendingAllocations
				If (loAlloc.Amount > 0) Then
					Dim loReturn As New cReturn(_DB, GlobalClass)
					loReturn.Load(loAlloc.ReturnID)
					' The note carries the pending allocation's ID, so each applied amount can be
					' traced back to the row it came from.
					loRet.AddPaymentAllocation(loAlloc.Amount, loReturn, "PendingAllocID: " & loAlloc.ID, pAccountingdate)
					' Each loaded return is disposed before the next iteration, so only one is
					' held at a time.
					loReturn.Dispose()
				End If
			Next
			' Links this pending record to the payment it produced. The final payment save
			' persists whatever the allocation calls changed.
			PaymentID = loRet.ID
			loRet.Save()
		Else
			AddLogLine("Pending Payment #" & ID & " has no pending allocations on Payment Application. ")
			Return Nothing
		End If
		' Reached only on the success path. It records the real submit time, the accounting date
		' used and the SUBMITTED status (9 characters, within the 10-character limit), then saves
		' this record.
		SubmittedDate = FENRIZATime.Now()
		SubmittedAccountingDate = pAccountingdate.PrimaryDate
		Status = "SUBMITTED"
		Save()
		Return loRet
	End Function
	''' <summary>
	''' Creates the allocation through the collection, points it at this payment's ID and saves it
	''' at once. It returns True unconditionally. This payment should already be saved: while ID is
	''' 0 the allocation is stored with PendingPaymentID 0.
	''' </summary>
	Public Function AddAllocation(pdecAmount As Decimal, piReturnID As Integer) As Boolean
		'Add Return to the Allocation for Epay
		Dim loNew As cPendingAllocation = PendingAllocations.CreateNew()
		loNew.PendingPaymentID = ID
		loNew.ReturnID = piReturnID
		loNew.Amount = pdecAmount
		loNew.Save()
		Return True
	End Function

	Public Function SetEncryptedData(psData As String) As Integer
		' A new record is saved first so that the UPDATE has a row to hit. Encryption happens in
		' SQL Server with EncryptByPassPhrase and the global AccountInfoKey. The return value is
		' the affected row count, 1 when the row exists.
		Dim lnRet As Integer = 0
		If (ID <= 0) Then
			Save()
		End If
		' The table and key column names come from the class's own metadata; only the values
		' travel as parameters.
		Dim lsSQL As String = "UPDATE " & GetTableName() & " SET AccountData = EncryptByPassPhrase(@passphrase,@accountdata) WHERE " & IDFieldName() & " = @" & IDFieldName()
		Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
		loCmd.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
		loCmd.Parameters.Add(_DB.Param("accountdata", psData, DbType.AnsiString))
		loCmd.Parameters.Add(_DB.Param(IDFieldName(), ID, DbType.Int32))
		lnRet = _DB.ExecuteNonQuery(loCmd)
		Return lnRet
	End Function
	Public Function GetEncryptedData() As String
		' Decryption is done by the server with the same global passphrase used in
		' SetEncryptedData. An unsaved record (ID <= 0) returns "" without touching the database.
		Dim lsRet As String
		If (ID > 0) Then
			Dim lsSQL As String = "SELECT DecryptByPassPhrase(@passphrase,AccountData) FROM " & GetTableName() & " WITH(NOLOCK) WHERE " & IDFieldName() & " = @" & IDFieldName()
			Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
			loCmd.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
			loCmd.Parameters.Add(_DB.Param(IDFieldName(), ID, DbType.Int32))
			' StringUtils.GetString with a default of "" gives callers an empty string rather than
			' Nothing when the query yields no usable value.
			lsRet = StringUtils.GetString(loCmd.ExecuteScalar, "")
		Else
			lsRet = ""
		End If
		Return lsRet
	End Function

	Public Sub New()
		' Both constructors give every field the same defaults: empty strings, zero numbers, and
		' Nothing for dates, which is Date.MinValue. These defaults let the setters' first
		' comparisons work. The allocation collection is built from whatever _DB and GlobalClass
		' the base class provides.
		MyBase.New()

		_PendingAllocations = New cPendingAllocations(_DB, GlobalClass)
		_PendingPaymentID = 0
		_PaymentType = String.Empty
		_Amount = 0.0
		_ReferenceNumber = String.Empty
		_Status = String.Empty
		_ScheduledDate = Nothing
		_AccountInfoID = 0
		_CashierDate = Nothing
		_CashierID = 0
		_PaymentID = 0
		_PaymentSource = String.Empty
		_ConvenienceFees = 0.0
		_Comment = String.Empty
		_SubmittedDate = Nothing
		_SubmittedAccountingDate = Nothing
		_AsOfDate = Nothing

		_CreateByUserID = 0
		_CreateDate = Nothing
		_ModifyByUserID = 0
		_ModifyDate = Nothing
	End Sub
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		' The database and global objects are handed to the base first, so _DB and GlobalClass are
		' set before the allocation collection is created from them.
		MyBase.New(pDB, pGlobal)

		_PendingAllocations = New cPendingAllocations(_DB, GlobalClass)
		_PendingPaymentID = 0
		_PaymentType = String.Empty
		_Amount = 0.0
		_ReferenceNumber = String.Empty
		_Status = String.Empty
		_ScheduledDate = Nothing
		_AccountInfoID = 0
		_CashierDate = Nothing
		_CashierID = 0
		_PaymentID = 0
		_PaymentSource = String.Empty
		_ConvenienceFees = 0.0
		_Comment = String.Empty
		_SubmittedDate = Nothing
		_SubmittedAccountingDate = Nothing
		_AsOfDate = Nothing

		_CreateByUserID = 0
		_CreateDate = Nothing
		_ModifyByUserID = 0
		_ModifyDate = Nothing
	End Sub
	<System.ComponentModel.Bindable(False)>
	<System.ComponentModel.ListBindable(False)>
	Public Overridable ReadOnly Property ParentPendingPayments() As cPendingPayments
		Get
			' Exposes the owning collection typed as cPendingPayments; the binding attributes keep
			' it out of grids and data binding.
			Return ParentCollection
		End Get
	End Property
	Public Overrides Property ID As Integer
		Get
			' ID and PendingPaymentID share one backing field. Assigning through ID skips
			' ValueChanged, so no change is recorded, while PendingPaymentID's setter records it.
			Return _PendingPaymentID
		End Get
		Set(value As Integer)
			_PendingPaymentID = value
		End Set
	End Property
	''' <summary>
	''' Primary Key, maxlength = 4, type = System.Data.DbType.Int32 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PendingPaymentID")>
	Public Property PendingPaymentID() As Integer
		Get
			Return _PendingPaymentID
		End Get
		Set(value As Integer)
			' Each column setter follows this pattern: an unchanged value does nothing, and a new
			' value is reported to ValueChanged with the old value before it is stored.
			If _PendingPaymentID <> value Then
				ValueChanged("PendingPaymentID", _PendingPaymentID, value)
				_PendingPaymentID = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 50, type = System.Data.DbType.AnsiString 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Payment Type", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="PaymentType")>
	Public Property PaymentType() As String
		Get
			Return _PaymentType
		End Get
		Set(value As String)
			If _PaymentType <> value Then
				' The length is measured before trimming, so a 50-character code with two trailing
				' spaces (52 characters) still throws.
				If value.Length > 50 Then
					Throw New MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("PaymentType", _PaymentType, value)
				_PaymentType = value.Trim
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.Currency 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Payment", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="Amount")>
	Public Property Amount() As Decimal
		Get
			Return _Amount
		End Get
		Set(value As Decimal)
			' Money column; a change here affects GrandTotal but not the payment amount that
			' ApplyPaymentNow computes from allocations.
			If _Amount <> value Then
				ValueChanged("Amount", _Amount, value)
				_Amount = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 50, type = System.Data.DbType.AnsiString 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Check Number, etc", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ReferenceNumber")>
	Public Property ReferenceNumber() As String
		Get
			Return _ReferenceNumber
		End Get
		Set(value As String)
			If _ReferenceNumber <> value Then
				' Limit is 50 characters, checked before the value is trimmed and stored.
				If value.Length > 50 Then
					Throw New MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("ReferenceNumber", _ReferenceNumber, value)
				_ReferenceNumber = value.Trim
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 10, type = System.Data.DbType.AnsiString 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of Pending Payment, usually PENDING, CANCELLED, PROCESSED", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Status")>
	Public Property Status() As String
		Get
			Return _Status
		End Get
		Set(value As String)
			If _Status <> value Then
				' Status is limited to 10 characters; ApplyPaymentNow writes "SUBMITTED" on
				' success.
				If value.Length > 10 Then
					Throw New MaxLengthExceededException(value, 10, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("Status", _Status, value)
				_Status = value.Trim
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date this payment is Scheduled to be applied", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ScheduledDate")>
	Public Property ScheduledDate() As Date
		Get
			Return _ScheduledDate
		End Get
		Set(value As Date)
			' An unset date holds Date.MinValue, so assigning Nothing to a fresh record records no
			' change.
			If _ScheduledDate <> value Then
				ValueChanged("ScheduledDate", _ScheduledDate, value)
				_ScheduledDate = value
			End If
		End Set
	End Property
	''' <summary>
	''' Pointer to tblAccountInfo, Maxlength = 4, Type = System.Data.DbType.Int32   
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Pointer to tblAccountInfo", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountInfoID")>
	Public Property AccountInfoID() As Integer
		Get
			Return _AccountInfoID
		End Get
		Set(value As Integer)
			' Zero means no linked account info; GetAccountInfoClass and ApplyPaymentNow skip the
			' lookup in that case.
			If _AccountInfoID <> value Then
				ValueChanged("AccountInfoID", _AccountInfoID, value)
				_AccountInfoID = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Accounting Date when the Pending Payment was made", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CashierDate")>
	Public Property CashierDate() As Date
		Get
			Return _CashierDate
		End Get
		Set(value As Date)
			If _CashierDate <> value Then
				ValueChanged("CashierDate", _CashierDate, value)
				_CashierDate = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 4, type = System.Data.DbType.Int32 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that cashiered this transaction", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CashierID")>
	Public Property CashierID() As Integer
		Get
			Return _CashierID
		End Get
		Set(value As Integer)
			If _CashierID <> value Then
				ValueChanged("CashierID", _CashierID, value)
				_CashierID = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 4, type = System.Data.DbType.Int32 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="If Complete, holds the destination payment ID", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PaymentID")>
	Public Property PaymentID() As Integer
		Get
			Return _PaymentID
		End Get
		Set(value As Integer)
			' Zero until ApplyPaymentNow succeeds, then the ID of the created payment.
			If _PaymentID <> value Then
				ValueChanged("PaymentID", _PaymentID, value)
				_PaymentID = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 2, type = System.Data.DbType.AnsiStringFixedLength 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.AnsiStringFixedLength, PrimaryKey:=False, Description:="EMail or MAIL", MaxLength:=2, DefaultValue:="", NativeType:="char", ColumnName:="PaymentSource")>
	Public Property PaymentSource() As String
		Get
			Return _PaymentSource
		End Get
		Set(value As String)
			If _PaymentSource <> value Then
				' Only two characters fit the fixed-length char column; the value is copied
				' unchanged to the new payment.
				If value.Length > 2 Then
					Throw New MaxLengthExceededException(value, 2, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("PaymentSource", _PaymentSource, value)
				_PaymentSource = value.Trim
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.Currency 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Any Convenience Fee Applied to this payment for internet payments", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="ConvenienceFees")>
	Public Property ConvenienceFees() As Decimal
		Get
			Return _ConvenienceFees
		End Get
		Set(value As Decimal)
			' Added to Amount in GrandTotal and copied to the created payment.
			If _ConvenienceFees <> value Then
				ValueChanged("ConvenienceFees", _ConvenienceFees, value)
				_ConvenienceFees = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 50, type = System.Data.DbType.AnsiString 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="General Comment on Item (For Failulres mainly)", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="Comment")>
	Public Property Comment() As String
		Get
			Return _Comment
		End Get
		Set(value As String)
			' This column has no length limit, but ApplyPaymentNow keeps only its first 255
			' characters on the payment.
			If _Comment <> value Then
				ValueChanged("Comment", _Comment, value)
				_Comment = value.Trim
			End If
		End Set
	End Property
	''' <summary>
	''' Actual Date/Time this payment was submitted, maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Actual Date/Time this payment was submitted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="SubmittedDate")>
	Public Property SubmittedDate() As Date
		Get
			Return _SubmittedDate
		End Get
		Set(value As Date)
			' Set by ApplyPaymentNow to the time of submission.
			If _SubmittedDate <> value Then
				ValueChanged("SubmittedDate", _SubmittedDate, value)
				_SubmittedDate = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Accounting Date this payment was submitted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="SubmittedAccountingDate")>
	Public Property SubmittedAccountingDate() As Date
		Get
			Return _SubmittedAccountingDate
		End Get
		Set(value As Date)
			' Set by ApplyPaymentNow to the accounting date's PrimaryDate.
			If _SubmittedAccountingDate <> value Then
				ValueChanged("SubmittedAccountingDate", _SubmittedAccountingDate, value)
				_SubmittedAccountingDate = value
			End If
		End Set
	End Property
	''' <summary>
	''' As of/Posted Date (Ie postmark Date), maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="As of/Posted Date (Ie postmark Date)", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="AsOfDate")>
	Public Property AsOfDate() As Date
		Get
			Return _AsOfDate
		End Get
		Set(value As Date)
			' Copied to the payment's PostedDate when the payment is applied.
			If _AsOfDate <> value Then
				ValueChanged("AsOfDate", _AsOfDate, value)
				_AsOfDate = value
			End If
		End Set
	End Property
	''' <summary>
	''' maxlength = 4, type = System.Data.DbType.Int32 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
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
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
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
	''' <summary>
	''' maxlength = 4, type = System.Data.DbType.Int32 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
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
	''' <summary>
	''' maxlength = 8, type = System.Data.DbType.DateTime 
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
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

	''' <summary>
	''' Filled lazily by PendingAllocations and created once in each constructor, so it is never
	''' Nothing after construction.
	''' </summary>
	Private _PendingAllocations As cPendingAllocations
	Private _PendingPaymentID As Integer
	Private _PaymentType As String
	Private _Amount As Decimal
	Private _ReferenceNumber As String
	Private _Status As String
	Private _ScheduledDate As Date
	Private _AccountInfoID As Integer
	Private _CashierDate As Date
	Private _CashierID As Integer
	Private _PaymentID As Integer
	Private _PaymentSource As String
	Private _ConvenienceFees As Decimal
	Private _Comment As String
	Private _SubmittedDate As Date
	Private _SubmittedAccountingDate As Date
	Private _AsOfDate As Date
	Private _CreateByUserID As Integer
	Private _CreateDate As Date
	Private _ModifyByUserID As Integer
	Private _ModifyDate As Date

End Class
''' <summary>
''' Sub Return containing individual gross receipts, etc for Managed Accounts, holds a snapshot when payments are made.
''' </summary>
''' <remarks></remarks>
<Serializable()>
<FENRIZATableInfo("tblSnapshotSubReturn", "Sub Return containing individual gross receipts, etc for Managed Accounts, holds a snapshot when payments are made.", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cSnapshotSubReturn", CollectionClassName:="cSnapshotSubReturns", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cSnapshotSubReturns
    Inherits FENRIZA.SharedRemoting.FENRIZABaseClassCollection(Of cSnapshotSubReturn)

    ''' <summary>
    ''' Stored here because the base collection constructor takes only the database.
    ''' </summary>
    Public GlobalClass As cGlobal

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        ' GlobalClass is assigned before Init runs.
        GlobalClass = pGlobal
        Init()
    End Sub
    ''' <summary>
    '''Load a collection based on the PK_tblAmendedSubReturn index on the SnapshotSubReturnID column (PRIMARY KEY)
    ''' </summary>
    ''' <param name="pSnapshotSubReturnID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <FENRIZA.SharedRemoting.Attributes.IndexInfoItem("PK_tblAmendedSubReturn", "", True, True, True, "tblSnapshotSubReturn", "SnapshotSubReturnID")>
    <ComponentModel.Description("Load a collection based on the PK_tblAmendedSubReturn index on the SnapshotSubReturnID column (PRIMARY KEY)")>
    <ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadBySnapshotSubReturnID(ByVal pSnapshotSubReturnID As Integer) As Integer
        ' Selects the collection's mapped columns from its own table by primary key and returns
        ' Load's result; the command is disposed once loading finishes.
        Dim lsSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE SnapshotSubReturnID = @SnapshotSubReturnID"
        Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
        loCmd.Parameters.Add(_DB.Param("@SnapshotSubReturnID", pSnapshotSubReturnID))
        Dim lnRet As Integer = Load(loCmd)
        loCmd.Dispose()
        Return lnRet
    End Function
    ''' <summary>
    '''Load a collection based on the IX_tblAmendedSubReturn index on the ParentSnapshotReturnID column
    ''' </summary>
    ''' <param name="pParentSnapshotReturnID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <FENRIZA.SharedRemoting.Attributes.IndexInfoItem("IX_tblAmendedSubReturn", "", False, False, False, "tblSnapshotSubReturn", "ParentSnapshotReturnID")>
    <ComponentModel.Description("Load a collection based on the IX_tblAmendedSubReturn index on the ParentSnapshotReturnID column")>
    <ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByParentSnapshotReturnID(ByVal pParentSnapshotReturnID As Integer) As Integer
        ' Same query shape keyed on the parent snapshot return, so it can bring in several sub
        ' returns at once.
        Dim lsSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE ParentSnapshotReturnID = @ParentSnapshotReturnID"
        Dim loCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)
        loCmd.Parameters.Add(_DB.Param("@ParentSnapshotReturnID", pParentSnapshotReturnID))
        Dim lnRet As Integer = Load(loCmd)
        loCmd.Dispose()
        Return lnRet
    End Function
    ''' <summary>
    '''Get an object in this collection based on the PK_tblAmendedSubReturn index on the SnapshotSubReturnID column (PRIMARY KEY)
    ''' </summary>
    ''' <param name="pSnapshotSubReturnID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComponentModel.Description("Get an object in this collection based on the PK_tblAmendedSubReturn index on the SnapshotSubReturnID column (PRIMARY KEY)")>
    <ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetBySnapshotSubReturnID(ByVal pSnapshotSubReturnID As Integer) As cSnapshotSubReturn
        ' Finds an item by field value; unlike LoadBySnapshotSubReturnID, this method builds no
        ' SQL.
        Return GetItemByFieldValue("SnapshotSubReturnID", pSnapshotSubReturnID)
    End Function
    ''' <summary>
    '''Get an object in this collection based on the IX_tblAmendedSubReturn index on the ParentSnapshotReturnID column
    ''' </summary>
    ''' <param name="pParentSnapshotReturnID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComponentModel.Description("Get an object in this collection based on the IX_tblAmendedSubReturn index on the ParentSnapshotReturnID column")>
    <ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByParentSnapshotReturnID(ByVal pParentSnapshotReturnID As Integer) As cSnapshotSubReturn
        ' Returns a single item even though several loaded sub returns may share the same parent
        ' ID.
        Return GetItemByFieldValue("ParentSnapshotReturnID", pParentSnapshotReturnID)
    End Function

End Class
