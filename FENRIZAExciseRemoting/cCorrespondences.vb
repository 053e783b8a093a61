' Loads and creates correspondence records from the tblCorrespondence table. Each loader builds a
' SELECT from the base class's field list and table name. It binds parameters on a command from
' the shared database object, fills the collection through Load, and disposes the command; two of
' the loaders return the SQL text they ran. CreateNewFromTemplate looks up a letter template by
' key and initialises a new collection item from it. GlobalClass is set in the constructor and
' passed on to each template it creates.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblCorrespondence","Holds all records of creating and sending correspondence letters, etc",FENRIZATableInfo.eClassType.TABLE,FENRIZATableInfo.eCollectionOrItem.COLLECTION, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCorrespondence", CollectionClassName:="cCorrespondences", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cCorrespondences 
	Inherits FENRIZABaseClassCollection(Of cCorrespondence)

	Public GlobalClass as cGlobal

	''' <summary>
	''' The base constructor takes the database object first, then GlobalClass is assigned, and Init
	''' runs last with both in place.
	''' </summary>
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal as cGlobal)
		MyBase.New(pDB)
		GlobalClass = pGlobal
		Init()
	End Sub


	''' <summary>
	''' Loads pending items that have recipient addresses and whose auto-send date falls before the
	''' day after ptDate, and returns the SQL it ran. ptDate.AddDays(1).Date is midnight at the
	''' start of the following day, whatever time ptDate holds. So every AutoSendDate up to the end
	''' of ptDate's day qualifies.
	''' </summary>
	Public Function LoadNeedToBeSent(ptDate As Date) As String

		Dim strSQL As String
		Dim cmd As Common.DbCommand

		Dim UseAutoSend AS Boolean = false
		
		if UseAutoSend = False then
			strSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & GetTableName & " WITH(NOLOCK) WHERE AutoSendDate < @AutoSendDate AND AutoSendActive = 'true' AND EmailStatus IN ('PENDING','PENDING') AND SendEmails <> ''"
		
		Else
			strSQL = "SELECT " & Me.GetCSVListofDBFields & " FROM " & GetTableName & " WITH(NOLOCK) WHERE EmailStatus IN ('PENDING','PENDING') AND SendEmails <> ''"
		End If
		cmd = _DB.GetCommand(strSQL)

		cmd.Parameters.Add(_DB.Param("@AutoSendDate", ptDate.AddDays(1).Date))

		Load(cmd)
		cmd.Dispose()

			Return strSQL

	End Function

	''' <summary>
	''' Uses the same date cutoff and pending filter as LoadNeedToBeSent but selects rows whose
	''' SendEmails is empty. TOP(100) caps each call at 100 rows.
	''' </summary>
	Public Function LoadMissingEmailAddress(ptDate As Date) As String
		
		Dim strSQL As String
		Dim cmd As Common.DbCommand
			
		strSQL = "SELECT Top(100) " & Me.GetCSVListofDBFields & " FROM " & GetTableName & " WITH(NOLOCK) WHERE AutoSendDate < @AutoSendDate AND AutoSendActive = 'true' AND EmailStatus IN ('PENDING','PENDING') AND SendEmails = ''"

		cmd = _DB.GetCommand(strSQL)

		cmd.Parameters.Add(_DB.Param("@AutoSendDate", ptDate.AddDays(1).Date))

		Load(cmd)
		cmd.Dispose()

		Return strSQL

	End Function
	
	Public Function CreateNewFromTemplate(psTemplateKey As String) As cCorrespondence
		Dim lTempate As New cLetterTemplate(_DB, GlobalClass)
		lTempate.LoadByTemplateKey(psTemplateKey)
		Dim lReturn As cCorrespondence = Nothing
		' An ID of zero or less after the lookup means no template matched the key, so the method
		' throws before any item is created.
		If Not lTempate.ID > 0 Then
			Throw new ArgumentException("Letter Template """ & psTemplateKey & """ was not found on creating a new Correspondence item.", "psTemplateKey")
		End If
		' The new item comes from the collection's CreateNew and is then filled from the template.
		lReturn = CreateNew()
		lReturn.InitFromTemplate(lTempate, False)
		
		Return lReturn

	End Function
	


	#Region "Collection Loading and Getting By Index"

	' *********************************************************************
	'''  <summary>
	'''		Loads this collection from the SQL server table 
	'''  </summary>
	''' 
	''' <param name="pCorrespondenceID">CorrespondenceID column value</param>
	<IndexInfoItem("PK_tblCorrespondence", "", True, True, True, "tblCorrespondence", "CorrespondenceID")> _
	<ComponentModel.Description("Load a collection based on the PK_tblCorrespondence index on the CorrespondenceID column (PRIMARY KEY)")> _
	<ComponentModel.Category("IndexBasedLoadBy")> _
	Public Overridable Function LoadByCorrespondenceID(ByVal pCorrespondenceID as Integer) as Integer
			' Load's return value is passed back unchanged as this function's result.
			Dim strSQL as String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & GetTableName & " WITH (NOLOCK) "
			strSQL &= "WHERE CorrespondenceID = @CorrespondenceID"
			
			Dim cmd as Common.DBCommand = _DB.GetCommand(strSQL)
			cmd.Parameters.Add(_DB.Param("@CorrespondenceID", pCorrespondenceID))
			Dim lReturn as Integer = Load(cmd)
			cmd.Dispose()
			Return lReturn

	End Function
	
			
	' *********************************************************************
	'''  <summary>
	'''		Get an object in this collection based on the PK_tblCorrespondence index on the CorrespondenceID column
	'''  </summary>
	''' 
	''' <param name="pCorrespondenceID">CorrespondenceID column value</param>
	<ComponentModel.Description("Get an object in this collection based on the PK_tblCorrespondence index on the CorrespondenceID column (PRIMARY KEY)")> _
	<ComponentModel.Category("IndexBasedGetBy")> _
	Public Overridable Function GetByCorrespondenceID(ByVal pCorrespondenceID as Integer) as cCorrespondence
		' The match from GetItemByFieldValue is cast to cCorrespondence. A Nothing result passes
		' through DirectCast as Nothing.
		return DirectCast(GetItemByFieldValue("CorrespondenceID", pCorrespondenceID), cCorrespondence)
	End Function

	#End Region

	
End Class
	
