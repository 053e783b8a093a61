Imports System.Web
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Base control for pages and user controls; it reads data, settings and rights through the
''' host page when it is an ExcisePage, and through ExciseWebGlobal otherwise.
''' </summary>
Public Class ExciseWebControl
	Inherits System.Web.UI.UserControl

	''' <summary>
	''' Nothing when the host page does not derive from ExcisePage, so callers should go through
	''' DataLayer rather than use EPage directly.
	''' </summary>
	Public ReadOnly Property EPage() As ExcisePage
		Get
			If TypeOf Page Is ExcisePage Then
				Return DirectCast(Page, ExcisePage)
			End If

			Return Nothing
		End Get
	End Property

	Public ReadOnly Property DataLayer() As ExciseDataLayer
		Get
			Dim dlOut As ExciseDataLayer = Nothing
			If Not EPage Is Nothing Then
				dlOut = EPage.DataLayer
			Else
				' We may be calling from an aspx page that is not derived from ExcisePage (ForgotPassword.aspx for example) so we need
				' to get a reference to the already created ExciseDataLayer object we want to use.
				dlOut = ExciseWebGlobal.GetDataLayer()
			End If
			Return dlOut
		End Get
	End Property

	Public ReadOnly Property Globals() As cGlobal
		Get
			Return DataLayer.Globals
		End Get
	End Property

	Public ReadOnly Property Settings() As cSettings
		Get
			Return Globals.Settings
		End Get
	End Property

	Public Function IsEmployee() As Boolean
		Return DataLayer.IsEmployee()
	End Function

	Public Property InSupportMode() As Boolean
		Get
			Dim blnOut As Boolean = False
			' DebugModeOn forces True whatever the session holds, so setting this to False has
			' no visible effect while debug mode is on.
			If Settings.DebugModeOn = True Then
				' This overrides anything related to SupportMode.
				blnOut = True
			ElseIf Not HttpContext.Current.Session("SupportMode") Is Nothing Then
				' We have to be in support mode in order to do the functions
				' used to import time from a file.  These functions are most likely only
				' used by programmers for debugging so we hide them from most users
				' by making the menu they are on hidden unless you are in support mode.
				blnOut = True
			End If
			Return blnOut
		End Get
		Set(ByVal blnNewValue As Boolean)
			If blnNewValue = True Then
				HttpContext.Current.Session("SupportMode") = True
			Else
				' Store Nothing, not False: the getter only tests whether the session value
				' exists, so a stored False would still read as True.
				HttpContext.Current.Session("SupportMode") = Nothing
			End If
		End Set
	End Property

	Protected Function GetNoteCatagories() As DataTable
		Dim sMembershipGroups As String = String.Empty
		Dim sGroups() As String
		Dim sbWhere As New System.Text.StringBuilder(String.Empty)
		Dim Role As cRole = Globals.Roles.Item(ExciseWebGlobal.CurrentUser.RoleID)
		Dim NotesCategories As New cNoteCategories(DataLayer.DataBase, Globals)
		sMembershipGroups = Role.MembershipGroup
		If sMembershipGroups.Length > 0 Then
			sGroups = sMembershipGroups.Split(","c)
			For Each sGroup As String In sGroups
				If sbWhere.ToString().Trim().Length > 0 Then
					sbWhere.Append(" OR MembershipGroup LIKE '%" & sGroup.Trim() & "%'")
				Else
					sbWhere.Append(" WHERE (MembershipGroup LIKE '%" & sGroup.Trim() & "%'")
				End If
			Next
			sbWhere.Append(")")
		End If

		Return Globals.NoteCategories.GetSortedDataTable()
	End Function

	Public Function HasRights(ByVal psRightName As String) As Boolean
		' Rights come from the logged-in user, not from ActiveAdminUserID.
		Return ExciseWebGlobal.CurrentUser().Rights.CanAccess(psRightName)
	End Function

End Class
