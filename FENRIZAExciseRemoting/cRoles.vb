' Collection of tblRole items that can be filled from the database by primary key, searched in
' memory by role name, and searched by RoleID through a base-class lookup.
Imports FENRIZA.Excise

<Serializable()>
<SharedRemoting.Attributes.FENRIZATableInfo("tblRole", "Contains Definitions for the Various Roles in the Right/Role System", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.SingleItem, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.IsCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRole", CollectionClassName:="cRoles", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cRoles
   Inherits ExciseBaseDataCollection(Of cRole)

   ' ****************************************************************************
   ' Table tblRole
   ' Contains Definitions for the Various Roles in the Right/Role System
   '
   ' ****************************************************************************

   Public Function GetRoleByName(psRoleName As String) As cRole
      ' Returns the first role whose RoleName matches, ignoring case and surrounding spaces, or
      ' Nothing when none match; only items already in the collection are searched.
      Dim loRetVal As cRole = Nothing

      ' A Nothing argument throws here; so does any item whose RoleName is Nothing.
      psRoleName = psRoleName.ToLower.Trim()
      For Each loRole As cRole In Me
         If loRole.RoleName.ToLower.Trim = psRoleName Then
            loRetVal = loRole
            Exit For
         End If
      Next

      Return loRetVal
   End Function

   Public Sub New()
   End Sub

   Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
      MyBase.New(pDB, pGlobal)
   End Sub

   <SharedRemoting.Attributes.IndexInfoItem("PK_tblRole", "", True, True, True, "tblRole", "RoleID")>
   <System.ComponentModel.Description("Load a collection based on the PK_tblRole index on the RoleID column (PRIMARY KEY)")>
   <System.ComponentModel.Category("IndexBasedLoadBy")>
   Public Overridable Function LoadByRoleID(ByVal pRoleID As Integer) As Integer
      ' Builds the column list and table name from the class metadata and passes the key as a
      ' parameter; WITH (NOLOCK) makes SQL Server read without shared locks, so uncommitted rows
      ' can be returned.
      Dim lsSQL As String = "SELECT " & GetCSVListofDBFields() _
                 & " FROM " & GetTableName() & " WITH (NOLOCK) " _
                 & "WHERE RoleID = @RoleID"

      Dim lCmd As System.Data.Common.DbCommand = _DB.GetCommand(lsSQL)

      lCmd.Parameters.Add(_DB.Param("@RoleID", pRoleID))

      Dim liRetVal As Integer = Load(lCmd)
      ' The command is disposed only after Load has finished using it.
      lCmd.Dispose()

      Return liRetVal 'return number of objects filled in
   End Function

   <System.ComponentModel.Description("Get an object in this collection based on the PK_tblRole index on the RoleID column (PRIMARY KEY)")>
   <System.ComponentModel.Category("IndexBasedGetBy")>
   Public Overridable Function GetByRoleID(ByVal pRoleID As Integer) As cRole
      ' Looks up by the column name "RoleID" through the base GetItemByFieldValue; no SQL is built
      ' here.
      Return GetItemByFieldValue("RoleID", pRoleID)
   End Function
End Class
