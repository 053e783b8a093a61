Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> <FENRIZATableInfo("tblUser", "Contains the system Users, anything more application specific should be in another Table and linked to the UserID", FENRIZATableInfo.eClassType.Data, FENRIZATableInfo.eCollectionOrItem.Collection Or FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cUser", CollectionClassName:="cUsers", HasGlobalPointer:=True, IsSettingsClass:=False)> Partial Public Class cUser
	Inherits ExciseBaseDataItem

	''' <summary>
	''' Cache for the Accounts property. It is filled on first access and cleared by Refresh, so the
	''' next access reloads it.
	''' </summary>
	Private _Accounts As cAccounts
    ''' <summary>
    ''' Cache for the ImageDocuments property. It is filled on first access, and Refresh leaves it
    ''' untouched.
    ''' </summary>
    Private _Documents As cDocuments = Nothing
    ''' <summary>
    ''' Add a Note to the user
    ''' </summary>
    ''' <param name="psCategory">Note Category EMAIL,PHONECALL,GENERAL</param>
    ''' <param name="psText">Note Text</param>
    ''' <param name="bAlert">True to Alert the user</param>
    ''' <returns>New Note ID</returns>
    Function AddNote(psCategory As String, psText As String, bAlert As Boolean) As Integer
		' Only a user that already has an ID gets a note. Otherwise the function ends without a
		' Return and so yields the Integer default 0.
		If ID > 0 Then
			Dim cNew As New cNote(_DB, GlobalClass)
			cNew.NoteLinkID = ID
			' The note is tied to this user generically, through its table name, ID field and ID
			' value, rather than through a user-specific column.
			cNew.NoteLinkTable = GetTableName
			cNew.NoteLinkField = IDFieldName
			cNew.FlagParent = bAlert
			' FlagDate is stamped only when an alert is requested. Without an alert it keeps the
			' note's default.
			If bAlert Then cNew.FlagDate = FENRIZATime.Now
			cNew.NoteCategory = psCategory
			cNew.NoteType = "ADMIN"
			cNew.NoteText = psText
			cNew.Save()
            ' The ID is copied to a local before Dispose so the value is taken while the note
            ' object is still live.
            Dim liNewID As Integer = cNew.ID
            cNew.Dispose()
			Return liNewID
		End If
	End Function

	Public ReadOnly Property ImageDocuments As cDocuments
		Get
			' Lazy load: the document query runs only the first time the property is read on this
			' instance.
			If _Documents Is Nothing Then
				_Documents = New cDocuments(_DB, GlobalClass)
				_Documents.LoadDocumentsFor(Me)
			End If
			Return _Documents
		End Get
	End Property
	Public ReadOnly Property Accounts As cAccounts
		Get
			' Lazy load by this user's ID. Reading Accounts from Delete or UnpaidBalance also
			' triggers this query.
			If _Accounts Is Nothing Then
                _Accounts = New cAccounts(_DB, GlobalClass)
                _Accounts.LoadByUserID(ID)
            End If
			Return _Accounts
		End Get
	End Property
	Public ReadOnly Property FullAddress() As String
		Get
			Dim sb As New Text.StringBuilder
			If Address1 <> "" Then
				sb.Append(Address1)
				sb.Append(vbCrLf)
			End If
			If Address2.Trim <> "" Then
				sb.Append(Address2)
				sb.Append(vbCrLf)
			End If
			' IIf returns Object, hence ToString. City "Austin", State "TX", Zip "78701" gives
			' "Austin, TX 78701". An empty City gives "TX 78701" with no comma.
			sb.Append(City & IIf(City.Trim <> "", ", ", "").ToString & State & " " & Zip)
			' Country is shown for every value except "usa" in any letter case.
			If UserCountry.Trim <> "" AndAlso UserCountry.Trim.ToLower <> "usa" Then
				sb.Append(vbCrLf)
				sb.Append(UserCountry)

			End If
			' The Trim drops the trailing line break and the lone space left when City, State and
			' Zip are all empty. A fully blank address then becomes the placeholder text.
			Dim lsAddress As String = sb.ToString.Trim
			If lsAddress = "" Then lsAddress = "(No Address Supplied)"
			Return lsAddress
		End Get
	End Property

    Public ReadOnly Property IsEmployee As Boolean
        Get
            Dim blResult As Boolean = False

            ' The exact type names are matched case-insensitively.
            Select Case UserType.Trim().ToLower()
                Case "admin", "administratorcashcreditmanager"
                    blResult = True
                Case Else
                    ' The "super" test is case-sensitive, while the "staff" test is lowercased
                    ' first. So "superuser" matches, "SuperUser" does not, and "ClubStaff" does.
                    If UserType.Trim().Contains("super") Or UserType.Trim().ToLower().Contains("staff") Then blResult = True
            End Select
            Return blResult
        End Get
    End Property

    Public ReadOnly Property IsEulaAccepted As Boolean
        Get
            ' Employees are treated as having accepted, whatever the stored date.
            If IsEmployee Then Return True

            ' Date.MinValue stands for never accepted.
            Return EULAAcceptDate <> Date.MinValue
        End Get
    End Property
	Public ReadOnly Property PrintRequested() As Boolean
		Get
            ' Print needs "print" somewhere in the preference, case-insensitive, and non-blank
            ' Address1, City, State and Zip.
            Return CorrespondencePreference.ToLower.Contains("print") AndAlso Address1.Trim.Length > 0 _
			AndAlso City.Trim.Length > 0 AndAlso State.Trim.Length > 0 AndAlso Zip.Trim.Length > 0

		End Get
	End Property

    Public ReadOnly Property EmailRequested() As Boolean
        Get
            ' Email needs "email" in the preference and an "@" anywhere in the trimmed address.
            Return CorrespondencePreference.ToLower.Contains("email") AndAlso EMailAddress.Trim.Contains("@")
        End Get
    End Property

    Public ReadOnly Property FancyEmail() As String
		Get
			If EMailAddress.IndexOf("@") > 0 Then
				Return UserName & " <" & EMailAddress & ">"
			Else
				Return ""
			End If
		End Get
	End Property

    Public ReadOnly Property Role() As cRole
        Get
            Return GlobalClass.Roles(RoleID)
        End Get
    End Property

    Public Function GetUserDefaultNewAccountStatus(Optional defaultSearch As Boolean = False) As String
        ' A default search returns "A" before any employee or rights check.
        If defaultSearch Then
            Return "A"
        End If
        ' Non-employees always get "N".
        If IsEmployee = False Then
            Return "N"
        End If

        ' These checks read the rights of the database's current user, not of this user. The first
        ' granted right in this fixed order wins, and "C" is the fallback.
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_A") Then Return "A"
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_N") Then Return "N"
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_I") Then Return "I"
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_S") Then Return "S"
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_SP") Then Return "SP"
        If _DB.CurrentUser.Rights.CanAccess("EditAccount_SC") Then Return "SC"
        Return "C"
    End Function

	Function GetAccountIDsForUser() As SortedList
		' Each AccountID is both key and value. SortedList.Add throws if the same key is read
		' twice.
		Dim list As New SortedList
		Dim lsSql As String = "SELECT AccountID FROM tblAccount WITH(NOLOCK) WHERE UserID = @UserID"
		Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(lsSql)
		cm.Parameters.Add(_DB.Param("UserID", ID))
		Dim rdr As System.Data.Common.DbDataReader = _DB.GetDataReader(cm)
		While rdr.Read
			list.Add(rdr(0), rdr(0))
		End While
		_DB.CloseDataReader(rdr, cm)
		Return list
	End Function

	Function GetAccountIDsListForUser() As List(Of Integer)
		Dim list As New List(Of Integer)
		Dim lsSql As String = "SELECT AccountID FROM tblAccount WITH(NOLOCK) WHERE UserID = @UserID"
		Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(lsSql)
		cm.Parameters.Add(_DB.Param("UserID", ID))
		Dim rdr As System.Data.Common.DbDataReader = _DB.GetDataReader(cm)
		While rdr.Read
			' IDs are converted to Int32 and kept in the order the reader returns them, since the
			' query has no ORDER BY.
			list.Add(Convert.ToInt32(rdr(0)))
		End While
		_DB.CloseDataReader(rdr, cm)
		Return list
	End Function


	Public Overrides Sub Delete(Optional ByVal bSave As Boolean = False)
        ' Each account is deleted with the same bSave flag before the user itself, which loads
        ' Accounts first if needed.
        For Each oAcct In Accounts
		oAcct.Delete(bSave)
	Next
		If bSave Then
            GlobalClass.DeleteTackOnItems(Me) 'Delete any tacked on items (Notes, Relationships)
        End If
		MyBase.Delete(bSave)
	End Sub

	Public Overrides Sub Refresh()
		MyBase.Refresh()
		' Only the accounts cache is reset. ImageDocuments keeps whatever it loaded.
		_Accounts = Nothing
	End Sub
	Function LoadUserByLoginName(ByVal sLoginName As String) As Boolean
		Dim cm As System.Data.Common.DbCommand = _DB.GetCommand
		' The login name is matched against UserCode. The result is True when Load returns a
		' nonzero value.
		cm.CommandText = "SELECT * FROM " & GetTableName & " WITH(NOLOCK) WHERE UserCode = @UserCode"
		cm.Parameters.Add(_DB.Param("@UserCode", sLoginName))
        Return (Load(cm) <> 0)
    End Function

	Public Overrides Function AddToFieldsCollection(ByVal pFieldsCol As FENRIZALib.FieldsCollection) As Integer
		'Add the Base Table Fields PLease
		MyBase.AddToFieldsCollection(pFieldsCol)
		' The computed address is exposed as an extra field named after the table, for example
		' "tblUser_FullAddress".
		pFieldsCol.Add(GetTableName & "_FullAddress", Me.FullAddress)
	End Function

    Function UnpaidBalance() As Decimal
        ' The balance comes from the accounts collection, so it reflects the cached accounts until
        ' Refresh.
        Return Accounts.BalanceOwed()
    End Function

    Public Sub UpdateLoginCounter(psLoginIP As String)
        Try
            Dim sSQL As String = String.Format("UPDATE tblUser SET  LoginCount=@parLoginCount, [LastIP]=@parLastIP, [LastLogin]=@parLastLogin WHERE UserID=@parUserId ")
            Using sqlSaveCntrs As New SqlClient.SqlCommand(sSQL)
                ' The new count is based on the in-memory LoginCount. Only the row is written;
                ' this object's LoginCount, LastIP and LastLogin stay as they were.
                sqlSaveCntrs.Parameters.AddWithValue("@parLoginCount", LoginCount + 1) ' because we just logged in
                sqlSaveCntrs.Parameters.AddWithValue("@parLastIP", psLoginIP)
                sqlSaveCntrs.Parameters.AddWithValue("@parLastLogin", _DB.GetCurrentDateTime) 'We are logging in Now Baby
                sqlSaveCntrs.Parameters.AddWithValue("@parUserId", UserID) ' uid
                _DB.ExecuteNonQuery(sqlSaveCntrs)
            End Using
        Catch ex As Exception
            ' Any failure is caught and dropped, so the caller is never told the update failed.
            Dim xcp As Exception = ex
            Dim sx As String = xcp.Message
        End Try

    End Sub

    ''' <summary>
    ''' Sets all mailing addresses
    ''' </summary>
    ''' <param name="pCorrespondence">Correspondence to fill</param>
    ''' <returns>True if Valid</returns>
    Public Function SetRequestedAddressLines(ByRef pCorrespondence As cCorrespondence) As Boolean
        With Me
            ' liStart is the next free address line number. Lines are filled consecutively, so
            ' blank parts leave no gaps.
            Dim liStart As Integer = 1
            Dim bValid As Boolean = True
            'AddRecord User
            If .Address1.Trim <> "" Then
                ' The name line is written only when Address1 is present.
                pCorrespondence.AddressLineByNumber(liStart) = .UserName.Trim
                liStart += 1
            End If
            If .Address1.Trim <> "" Then
                pCorrespondence.AddressLineByNumber(liStart) = .Address1.Trim
                liStart += 1
            Else
                ' A missing Address1 or City marks the result invalid, but filling continues; the
                ' lines are blanked at the end.
                bValid = False 'Line 1 is Required
            End If
            If .Address2.Trim <> "" Then
                pCorrespondence.AddressLineByNumber(liStart) = .Address2.Trim
                liStart += 1
            End If
            If .City.Trim <> "" Then
                ' City "Austin", State "TX", Zip "78701" gives "Austin, TX 78701".
                pCorrespondence.AddressLineByNumber(liStart) = .City.Trim & ", " & .State.Trim & " " & .Zip.Trim
                liStart += 1
            Else
                bValid = False 'City is Required
            End If
            If .UserCountry.Trim <> "" AndAlso .UserCountry.Trim.ToLower <> "usa" Then
                pCorrespondence.AddressLineByNumber(liStart) = .UserCountry.Trim
                liStart += 1
            End If
            If bValid = False Then
                'Blank out the rest
                For liBlank As Integer = 1 To 5
                    pCorrespondence.AddressLineByNumber(liBlank) = ""
                Next
            End If

            Return bValid

        End With
    End Function

End Class
