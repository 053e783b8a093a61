Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.DBEngines.SQLServer
Imports Aspose.Words

''' <summary>
''' Taxing authority row in tblTaxAuthority. Edits go through the property setters, which report
''' each change to ValueChanged before storing it.
''' </summary>
<System.Serializable()> _
<FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblTaxAuthority", "Taxing Authority", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.DataClass, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cTaxAuthority", CollectionClassName:="cTaxAuthorities", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cTaxAuthority

	Inherits ExciseBaseDataItem

#Region "Generated Properties, Methods, etc"
	''' <summary>
	''' These defaults stand for unset values until a row is loaded. A new authority therefore
	''' has ID 0.
	''' </summary>
	Private _TaxAuthorityID As Integer = 0 'Int 4 bytes [Primary Key ID for the Tax Authoirty Table] 
	Private _TaxAuthorityCode As String = String.Empty 'Varchar 16 bytes [Short Code for the Tax Authority] 
	Private _Name As String = String.Empty 'Varchar 64 bytes [English Name of the Taxing Authority (Ie County Name)] 
	Private _Description As String = String.Empty 'Varchar 128 bytes [Long Description of the Taxing Authority] 
	Private _AccountingInfo As String = String.Empty 'Varchar 64 bytes [General Accounting Code/INFO used by this Taxing Authority] 
	Private _CreateByUserID As Integer = 0 'Int 4 bytes [User ID that created this record] 
	Private _CreateDate As Date = Date.MinValue 'DateTime 8 bytes [Date and Time of Record Creation] 
	Private _ModifyByUserID As Integer = 0 'Int 4 bytes [User ID that last modified this record] 
	Private _ModifyDate As Date = Date.MinValue 'DateTime 8 bytes [The last date/time this record was modified] 


	''' <summary>
	''' Default Constructor
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
	End Sub

	''' <summary>
	''' Overloaded Constructor
	''' </summary>
	''' <param name="pDB">A reference to the database manager object</param>
	''' <param name="pGlobal">A reference to the Global Object</param>
	''' <remarks></remarks>
	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		' Hands the database manager and global object to the base item, where the history
		' collection and the queries get _DB and GlobalClass.
		MyBase.New(pDB, pGlobal)
	End Sub


	''' <summary>
	''' Return the parent Collection, this is same for both BaseDataItem and BaseSettingsItem classes
	''' </summary>
	''' <value>Instance of a cTaxAuthorities</value>
	''' <remarks></remarks>
	<System.ComponentModel.Bindable(False)> <System.ComponentModel.ListBindable(False)> Public Overridable ReadOnly Property ParentTaxAuthorities() As cTaxAuthorities
		Get
			Return MyBase.ParentCollection
		End Get
	End Property

	''' <summary>
	''' Get/Set the value for the Primary Key in the DB for this table, Note:  If Overriden, need to Override the SPs generated for this class on the UniqueID field
	''' </summary>
	''' <value>Integer</value>
	''' <returns>Integer</returns>
	''' <remarks></remarks>
	Public Overrides Property ID() As Integer
		Get
			' ID and TaxAuthorityID share one field. Setting ID does not call ValueChanged, so
			' a change made through ID is not recorded as a modification.
			Return _TaxAuthorityID
		End Get
		Set(ByVal Value As Integer)
			_TaxAuthorityID = Value
		End Set
	End Property

	<FENRIZA.SharedRemoting.Attributes.DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="Primary Key ID for the Tax Authoirty Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="TaxAuthorityID")> _
	Public Property TaxAuthorityID() As Integer
		Get
			Return _TaxAuthorityID
		End Get
		Set(ByVal Value As Integer)
			If _TaxAuthorityID <> Value Then
				ValueChanged("TaxAuthorityID", _TaxAuthorityID, Value)
				_TaxAuthorityID = Value
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Short Code for the Tax Authority", MaxLength:=16, DefaultValue:="", NativeType:="varchar", ColumnName:="TaxAuthorityCode")> _
	Public Property TaxAuthorityCode() As String
		Get
			Return _TaxAuthorityCode
		End Get
		Set(ByVal Value As String)
			' In VB, Nothing compares equal to "". Setting Nothing over an empty code is
			' ignored, but setting it over a non-empty code throws on Value.Length.
			If _TaxAuthorityCode <> Value Then
				' The length check runs on the untrimmed value, so "ABC" followed by 14 spaces
				' (17 characters) throws even though the trimmed text would fit.
				If Value.Length > 16 Then
					Throw New FENRIZALib.MaxLengthExceededException(Value, 16, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				' ValueChanged receives the untrimmed value while the field stores the trimmed
				' one. The same order holds in the Name, Description and AccountingInfo
				' setters.
				ValueChanged("TaxAuthorityCode", _TaxAuthorityCode, Value)
				_TaxAuthorityCode = Value.Trim
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="English Name of the Taxing Authority (Ie County Name)", MaxLength:=64, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")> _
	Public Property Name() As String
		Get
			Return _Name
		End Get
		Set(ByVal Value As String)
			If _Name <> Value Then
				If Value.Length > 64 Then
					Throw New FENRIZALib.MaxLengthExceededException(Value, 64, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("Name", _Name, Value)
				_Name = Value.Trim
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Long Description of the Taxing Authority", MaxLength:=128, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> _
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(ByVal Value As String)
			If _Description <> Value Then
				If Value.Length > 128 Then
					Throw New FENRIZALib.MaxLengthExceededException(Value, 128, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("Description", _Description, Value)
				_Description = Value.Trim
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="General Accounting Code/INFO used by this Taxing Authority", MaxLength:=64, DefaultValue:="", NativeType:="varchar", ColumnName:="AccountingInfo")> _
	Public Property AccountingInfo() As String
		Get
			Return _AccountingInfo
		End Get
		Set(ByVal Value As String)
			If _AccountingInfo <> Value Then
				If Value.Length > 64 Then
					Throw New FENRIZALib.MaxLengthExceededException(Value, 64, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
				End If
				ValueChanged("AccountingInfo", _AccountingInfo, Value)
				_AccountingInfo = Value.Trim
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
	Public Property CreateByUserID() As Integer
		Get
			Return _CreateByUserID
		End Get
		Set(ByVal Value As Integer)
			If _CreateByUserID <> Value Then
				ValueChanged("CreateByUserID", _CreateByUserID, Value)
				_CreateByUserID = Value
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
	Public Property CreateDate() As Date
		Get
			Return _CreateDate
		End Get
		Set(ByVal Value As Date)
			If _CreateDate <> Value Then
				ValueChanged("CreateDate", _CreateDate, Value)
				_CreateDate = Value
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
	Public Property ModifyByUserID() As Integer
		Get
			Return _ModifyByUserID
		End Get
		Set(ByVal Value As Integer)
			If _ModifyByUserID <> Value Then
				ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
				_ModifyByUserID = Value
			End If
		End Set
	End Property
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
	Public Property ModifyDate() As Date
		Get
			Return _ModifyDate
		End Get
		Set(ByVal Value As Date)
			If _ModifyDate <> Value Then
				ValueChanged("ModifyDate", _ModifyDate, Value)
				_ModifyDate = Value
			End If
		End Set
	End Property
#End Region

	''' <summary>
	''' Recalcualtes the Tax Authorities Monthly Money Collected
	''' from all registered Tax Accounts 
	''' </summary>
	''' <param name="pYear">Year of Info Being requested (Ie 2010)</param>
	''' <param name="pMonth">Month of Info requested (Ie 1 for January)</param>
	''' <param name="bUpdateHistoryTable">If True, will save the Per Month Totals to the MonthYear History Table, else just return the MoneyCollected Total</param>
	''' <returns>Decimal</returns>
	''' <remarks></remarks>
	Public Function RecalculateMonthYearHistory(ByVal pYear As Integer, ByVal pMonth As Integer, Optional ByVal bUpdateHistoryTable As Boolean = True) As Decimal

		' Captured once so that the query and the history row both use the same authority ID.
		Dim iTaxAuth As Integer = Me.ID

		' The check comes before the date is built, so a bad month never reaches
		' DateTime.Parse. Years are not checked here.
		If pMonth < 1 Or pMonth > 12 Then
			Throw New ArgumentOutOfRangeException("pMonth ", pMonth, "RecalculateMonthYearHistory: Month Number must be between 1 and 12.  " & pMonth & " was passed.")
		End If

		'Step 1:  Sum up All Yes and No for All Payments Matching the passed Tax Auth for the Pass Month/Year
		Dim SQL As New StringBuilder(1645)

		' The capacity given to the StringBuilder only presizes its buffer and does not limit
		' the length of the query.
		SQL.AppendFormat("SELECT SUM(pa.PaymentApplied){0}", Environment.NewLine)
		SQL.AppendFormat("FROM tblPaymentAllocation pa WITH(NOLOCK) {0}", Environment.NewLine)
		SQL.AppendFormat("INNER JOIN {0}", Environment.NewLine)
		SQL.AppendFormat("tblReturn r WITH(NOLOCK) ON r.ReturnID = pa.ReturnID {0}", Environment.NewLine)
		SQL.AppendFormat("INNER JOIN tblAccount a WITH(NOLOCK) ON a.AccountID = r.AccountID {0}", Environment.NewLine)
		SQL.AppendFormat("INNER JOIN tblPayment p WITH(NOLOCK) ON p.PaymentID = pa.PaymentID {0}", Environment.NewLine)
		' The district, community and authority join is nested. The ON clause at the end of
		' the block ties the whole group to the account's community code.
		SQL.AppendFormat("INNER JOIN{0}", Environment.NewLine)
		SQL.AppendFormat("                                              tblDistrict td WITH(NOLOCK) INNER JOIN{0}", Environment.NewLine)
		SQL.AppendFormat("                                              tblCommunity WITH(NOLOCK) ON td.DistrictID = {0}", Environment.NewLine)
		SQL.AppendFormat("tblCommunity.DistrictID INNER JOIN{0}", Environment.NewLine)
		SQL.AppendFormat("                                              tblTaxAuthority ta WITH(NOLOCK) ON td.TaxAuthorityID = {0}", Environment.NewLine)
		SQL.AppendFormat("ta.TaxAuthorityID ON a.Community = tblCommunity.CommunityCode  {0}", Environment.NewLine)
		SQL.AppendFormat("WHERE pa.AccountingDate>= @StartDate{0}", Environment.NewLine)
		SQL.AppendFormat("{0}AND pa.AccountingDate < @EndDate{1}", ControlChars.Tab, Environment.NewLine)
		' Prior credits, waivers and amendments are left out, so only applied money from other
		' payment types counts as collected.
		SQL.AppendFormat("     AND p.PaymentType <> 'PRIORCREDIT' {0}", Environment.NewLine)
		SQL.AppendFormat("{0}AND p.PaymentType <> 'WAIVE' AND p.PaymentType <> 'AMEND'{1}", ControlChars.Tab, Environment.NewLine)
		SQL.AppendFormat("AND ta.TaxAuthorityID = @TaxAuthorityID{0}", Environment.NewLine)

		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand(SQL.ToString)
		' The start is the first day of the requested month. For pYear 2010 and pMonth 2 the
		' date is 2010-02-01.
		Dim dtStart As Date = New Date(pYear, pMonth, 1)
		' The end bound is exclusive (AccountingDate < @EndDate). For February 2010 the range
		' is 2010-02-01 up to but not including 2010-03-01, so time-of-day values on the last
		' day are still counted.
		Dim dtEnd As Date = dtStart.AddMonths(1)

		cmd.Parameters.Add(Me._DB.Param("TaxAuthorityID", iTaxAuth))
		cmd.Parameters.Add(Me._DB.Param("StartDate", dtStart))
		cmd.Parameters.Add(Me._DB.Param("EndDate", dtEnd))

		' SUM returns NULL when no allocation matches, so CDecFromObj receives a NULL rather
		' than a row of zeros.
		Dim dTot As Decimal = FENRIZALib.CDecFromObj(Me._DB.ExecuteScalar(cmd))

		cmd.Dispose()
		cmd = Nothing

		'If the dtStart-1 month existed in tblMontYearData for the pass Tax Auth, need to remove it from the history table
		'Only if the bUpdateHistoryTable = True
		If bUpdateHistoryTable Then
			Dim objHistorys As New cMonthYearHistorys(Me._DB, Me.GlobalClass)
			' Looks up the history row for the month before dtStart, using the same year and
			' month that are assigned to a new row below.
			objHistorys.LoadByYearMonthTaxAuth(dtStart.AddMonths(-1).Year, dtStart.AddMonths(-1).Month, iTaxAuth)

			Dim objHist As cMonthYearHistory = Nothing
			If objHistorys.Count = 0 Then
				objHist = objHistorys.CreateNew
				objHist.Month = dtStart.AddMonths(-1).Month
				objHist.Year = dtStart.AddMonths(-1).Year
				' Period is the year and month joined as digits. Year 2010 and Month 3 give
				' "2010" & "03", which becomes 201003.
				objHist.Period = CInt(objHist.Year.ToString("0000") & objHist.Month.ToString("00"))
				objHist.TaxAuthorityID = iTaxAuth
			Else
				' Only the first matching row is updated. Any further rows for the same year,
				' month and authority are left unchanged.
				objHist = objHistorys.Items(0)
			End If
			' The total replaces the stored value instead of being added to it, so running the
			' recalculation again for the same month gives the same result.
			objHist.MoneyCollected = dTot
			objHist.Save()
		End If

		' The total is returned whether or not the history table was written.
		Return dTot	'Return Value
	End Function

End Class
