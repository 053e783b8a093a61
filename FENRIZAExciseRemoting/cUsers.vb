Option Explicit On

Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Excise.ExciseDB

''' <summary>
''' Collection of tblUser rows. The Load methods return the count from Me.Load, and the GetBy
''' methods search the items already in memory.
''' </summary>
<System.Serializable()> _
<FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblUser", "Contains the system Users, anything more application specific should be in another Table and linked to the UserID", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.DataClass, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cUser", CollectionClassName:="cUsers", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cUsers

	Inherits ExciseBaseDataCollection(Of cUser)

	''' <summary>
	''' Attempts to load this Collection with all USers objects that match a certain Prefixed User Name
	''' </summary>
	''' <param name="sUserNamePrefix">Prefix to LIKE Match (Assumes LIKE sString%)</param>
	''' <returns>Integer</returns>
	''' <remarks></remarks>
	Public Function LoadByUserNamePrefix(ByVal sUserNamePrefix As String) As Integer

		' The argument goes to LIKE with % appended. Any other wildcard has to be
		' part of sUserNamePrefix.
		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE UserName Like @UserName"
		cmd.Parameters.Add(Me._DB.Param("@UserName", sUserNamePrefix & "%"))

		Return Me.Load(cmd)
	End Function

	''' <summary>
	''' Attempts to load a collection with the users that have a specified email address
	''' stored in the user record or property bag.  Note that other constraints may limit
	'''  use of this method.
	''' </summary>
	''' <param name="sEmailAddress"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function LoadByUserEMail(ByVal sEmailAddress As String) As Integer

		' This is an exact match on the EMailAddress column of tblUser only.
		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE EMailAddress = @EMailAddress"
		cmd.Parameters.Add(Me._DB.Param("EMailAddress", sEmailAddress))

		Return Me.Load(cmd)
	End Function

	''' <summary>
	''' Attempts to load this Collection with all USers objects that match a certain Prefixed User Name
	''' </summary>
	''' <param name="bActive">Status of the User</param>
	''' <returns>Integer</returns>
	''' <remarks></remarks>
	Public Function LoadByUserNamePrefix(ByVal bActive As Boolean) As Integer

		' This overload filters on Active alone. Despite its name, it uses no user name.
		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE Active=@Active"
		cmd.Parameters.Add(Me._DB.Param("@Active", bActive))

		Return Me.Load(cmd)
	End Function

	''' <summary>
	''' Attempts to load this Collection with all USers objects that match a certain Prefixed User Name AND the Active Flag
	''' </summary>
	''' <param name="sUserNamePrefix">Prefix to LIKE Match (Assumes LIKE sString%)</param>
	''' <param name="bActive">Status of the User</param>
	''' <returns>Integer</returns>
	''' <remarks></remarks>
	Public Function LoadByUserNamePrefix(ByVal sUserNamePrefix As String, ByVal bActive As Boolean) As Integer

		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		' The prefix goes to LIKE with % appended, as in the one-argument overload, and is combined
		' with the Active flag.
		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE UserName Like @UserName AND Active=@Active"
		cmd.Parameters.Add(Me._DB.Param("@UserName", sUserNamePrefix & "%"))
		cmd.Parameters.Add(Me._DB.Param("@Active", bActive))

		Return Me.Load(cmd)
	End Function

	Public Function LoadByUserCodeCustom(ByVal sUserCode As String) As Integer

		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE UserCode = @UserCode"
		cmd.Parameters.Add(Me._DB.Param("@UserCode", sUserCode))

		Return Me.Load(cmd)
	End Function


	Public Function LoadByUserNameCustom(ByVal suserName As String) As Integer

		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand

		cmd.CommandText = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE username = @username"
		cmd.Parameters.Add(Me._DB.Param("@username", suserName))

		Return Me.Load(cmd)

	End Function


	Public Function GetByUserCodeCustom(ByVal psUserCode As String) As cUser


		Dim objItem As cUser = Nothing

		' A Nothing argument throws here. Only the argument is trimmed, so a stored code with
		' surrounding spaces never matches.
		psUserCode = psUserCode.ToLower.Trim
		' bDone means "keep searching". The loop rescans memory after the load and stops after
		' one load, or once a load returns no rows or on-demand loading is off.
		Dim bDone As Boolean = True
		Dim bLoaded As Boolean = False

		Do While bDone

			For Each objItem In Me
				If objItem.UserCode.ToLower = psUserCode Then
					Return objItem
				End If
			Next

			If Me.LoadOnDemandMode AndAlso Not bLoaded Then
				bLoaded = True
				' The query runs with the lowercased code, so whether it finds mixed-case
				' codes depends on the database comparison.
				bDone = Me.LoadByUserCodeCustom(psUserCode) > 0
			Else
				bDone = False
			End If
		Loop

		Return Nothing

	End Function

	Public Function GetByUserNameCustom(ByVal psUserName As String) As cUser

		Dim objUser As cUser = Nothing

		' This lookup searches loaded items only and never queries the database, unlike
		' GetByUserCodeCustom. A Nothing argument throws here.
		psUserName = psUserName.ToLower.Trim

		For Each objUser In Me
			If objUser.UserName.ToLower = psUserName Then
				Return objUser
			End If
		Next
		Return Nothing

	End Function


	''' <summary>
	''' Get the user that is assigned to a certain AccountID
	''' </summary>
	''' <param name="piAccountID"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetByAccountID(ByVal piAccountID As Integer) As cUser

		' The account's UserID is read straight from tblAccount. The user must already be in
		' this collection to be returned.
		Dim SQL As String
		SQL = "SELECT UserID FROM tblAccount WITH(NOLOCK) WHERE AccountID = @AccountID"
		Dim cmd As System.Data.Common.DbCommand = Me._DB.GetCommand(SQL)
		Dim iUserID As Integer
		cmd.Parameters.Add(Me._DB.Param("AccountID", piAccountID))
		iUserID = FENRIZALib.CIntFromObj(Me._DB.ExecuteScalar(cmd))

		' A UserID of zero or less returns Nothing without looking in the collection.
		If iUserID > 0 Then
			If Me.Contains(iUserID) Then
				Return Me.Item(iUserID)
			End If
		End If
		Return Nothing

	End Function

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

#Region "Generated Load/GetBy functions"
	<FENRIZA.SharedRemoting.Attributes.IndexInfoItem("IX_tblUser_Usertype", "", False, False, False, "tblUser", "UserType")>
	<System.ComponentModel.Description("Load a collection based on the IX_tblUser_Usertype index on the UserType column")>
	<CategoryAttribute("IndexBasedLoadBy")> _
	Public Overridable Function LoadByUserType(ByVal pUserType As String) As Integer

		Dim cmd As System.Data.Common.DbCommand, SQL As String
		SQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE UserType = @UserType"
		cmd = Me._DB.GetCommand(SQL)
		cmd.Parameters.Add(Me._DB.Param("@UserType", pUserType))
		Dim iCount As Integer = Me.Load(cmd)
		cmd.Dispose()

		Return iCount

	End Function
	<FENRIZA.SharedRemoting.Attributes.IndexInfoItem("IX_tblUserCode", "", False, False, False, "tblUser", "UserCode")>
	<System.ComponentModel.Description("Load a collection based on the IX_tblUserCode index on the UserCode column")>
	<CategoryAttribute("IndexBasedLoadBy")> _
	Public Overridable Function LoadByUserCode(ByVal pUserCode As String) As Integer

		Dim cmd As System.Data.Common.DbCommand, SQL As String
		SQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE UserCode = @UserCode"
		cmd = Me._DB.GetCommand(SQL)
		cmd.Parameters.Add(Me._DB.Param("@UserCode", pUserCode))
		Dim iCount As Integer = Me.Load(cmd)
		cmd.Dispose()

		Return iCount

	End Function
	<FENRIZA.SharedRemoting.Attributes.IndexInfoItem("PK_tblUsers", "", True, True, True, "tblUser", "UserID")>
	<System.ComponentModel.Description("Load a collection based on the PK_tblUsers index on the UserID column (PRIMARY KEY)")>
	<CategoryAttribute("IndexBasedLoadBy")> _
	Public Overridable Function LoadByUserID(ByVal pUserID As Integer) As Integer

		Dim cmd As System.Data.Common.DbCommand, SQL As String
		SQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE UserID = @UserID"
		cmd = Me._DB.GetCommand(SQL)
		cmd.Parameters.Add(Me._DB.Param("@UserID", pUserID))
		Dim iCount As Integer = Me.Load(cmd)
		cmd.Dispose()

		Return iCount

	End Function
	<System.ComponentModel.Description("Get an object in this collection based on the IX_tblUser_Usertype index on the UserType column")>
	<CategoryAttribute("IndexBasedGetBy")> _
	Public Overridable Function GetByUserType(ByVal pUserType As String) As cUser

		'First look in the in memory collection
		' The in-memory match is returned, or Nothing, with no database load. UserType is not
		' unique, so one of possibly several users comes back.
		Return Me.GetItemByFieldValue("UserType", pUserType)

	End Function
	<System.ComponentModel.Description("Get an object in this collection based on the IX_tblUserCode index on the UserCode column")>
	<CategoryAttribute("IndexBasedGetBy")> _
	Public Overridable Function GetByUserCode(ByVal pUserCode As String) As cUser

		'First look in the in memory collection
		Return Me.GetItemByFieldValue("UserCode", pUserCode)

	End Function
	<System.ComponentModel.Description("Get an object in this collection based on the PK_tblUsers index on the UserID column (PRIMARY KEY)")>
	<CategoryAttribute("IndexBasedGetBy")> _
	Public Overridable Function GetByUserID(ByVal pUserID As Integer) As cUser

		'First look in the in memory collection
		Return Me.GetItemByFieldValue("UserID", pUserID)

	End Function
#End Region

End Class
