' Reconciles the RISE file against active rental properties in the excise database, and builds the
' outgoing report from the same data. ProsessRiseReport reads the stream into cRise records.
' Compare then empties tblDORReport, loads the excise properties, converts the file records and
' executes one InsertSQL statement per converted record. GenerateRiseReport and WriteDORReport
' instead load only properties activated since the last run and write their report lines into the
' stream, and only GenerateRiseReport then moves the last-run date forward. Both paths share the
' stream and MinDate, which is taken from settings during construction.
Imports FENRIZA.SharedRemoting
Imports System.IO
Imports System.ServiceModel
Imports FENRIZALib
Imports FENRIZA.ABCpdf10

#Region "Rise Reporting"
Public Class cRiseReport
	Private tRises As New cRises
	Private tExcisePropertyParses As cPropertyParses
	Private tDORPropertyParses As cPropertyParses
	Private County As String = String.Empty
	Private ExciseDB As FENRIZADataBase
	Private MinDate As Date = Date.MaxValue
	Private tGlobal As cGlobal
	Private RiseReportFile As Stream
	Public CountyCode As String = String.Empty
	Private Sub New()
		' INHIBIT NO-ARG CONSTRUCTOR
	End Sub
	''' <summary>
	''' CountyCode is read before the two collections are built, because each collection stamps it
	''' onto every record it later receives.
	''' </summary>
	Public Sub New(ByRef pDatabase As FENRIZADataBase, ByRef pGlobal As cGlobal, ByRef pRiseReportFile As Stream)
		Try
			tGlobal = pGlobal
			ExciseDB = pDatabase
			CountyCode = tGlobal.Settings.CountyCode

			tExcisePropertyParses = New cPropertyParses(CountyCode)
			tDORPropertyParses = New cPropertyParses(CountyCode)
			RiseReportFile = pRiseReportFile

			GetSettings()
		Catch e As Exception
			Throw New Exception("Failed to create new cRiseReport", e)
		End Try
	End Sub
	Public Function ProsessRiseReport() As String

		Dim ResultsString As String = ""
		'*** Read the import File
		Try
			ResultsString = ReadReport()
			Compare()
		Catch e As Exception
			Throw New Exception("Error in cRiseReport.Workflow - " & ResultsString, e)
		End Try
		Return ResultsString
	End Function
	Public Sub GenerateRiseReport()
		Try
			FormatExciseData(False)
			tExcisePropertyParses.WriteDORReport(RiseReportFile)
			UpdateLastRunDate()
		Catch e As Exception
			Throw New Exception("Error in cRiseReport.GenerateRiseReport", e)
		End Try
	End Sub
	Private Function ReadReport() As String
		Dim result As String = ""
		Dim lineCount As Integer = 0
		Try
			' Closing this reader in Finally also closes RiseReportFile, so after reading, the
			' same instance cannot write a report to that stream.
			Dim riseFileSR As New StreamReader(RiseReportFile)
			Dim IsServiceBack As Boolean = False
			Dim line As String = ""
			Try
				Do Until riseFileSR.EndOfStream
					line = riseFileSR.ReadLine
					If line.Trim <> "" Then
						' Single quotes are doubled before parsing, so the stored fields hold ''
						' wherever the file had '.
						line = line.Replace("'", "''")
						Dim tRise As New cRise(line)
						' cRises keeps only the first record for each real sales tax number and
						' drops later duplicates, but it keeps every "0" record.
						tRises.Add(tRise)
					End If
					lineCount += 1
				Loop
				' lineCount includes blank lines, so a file with three records and one blank line
				' reports "4 DOR lines imported."
				result &= lineCount & " DOR line" & CStr(IIf(lineCount = 1, "", "s")) & " imported."
			Catch ex As Exception
				Throw New ApplicationException("Error on RISE import line " & lineCount & vbCrLf & "Line Content: """ & line & """", ex)
			Finally
				riseFileSR.Close()
				riseFileSR.Dispose()
				riseFileSR = Nothing
			End Try
		Catch e As Exception
			Throw New Exception("Error in cRiseReport.ReadReport", e)
		End Try
		Return result
	End Function
	Private Sub Compare()
		Try
			Dim lsSQL = "TRUNCATE TABLE tblDORReport"
			ExciseDB.ExecuteNonQuery(lsSQL)

			FormatExciseData()
			FormatDORData()
			CheckDORPRoperties()
		Catch e As Exception
			Throw New Exception("Error in cRiseReport.Compare", e)
		End Try
	End Sub
	''' <summary>
	''' The second InsertSQL argument is True when the file record matches an excise property, first
	''' by sales tax number and otherwise by KEY. A record with number "0" and an empty KEY always
	''' gets False. For example, number "12345" that is missing from excise, with a KEY that excise
	''' holds, gives True.
	''' </summary>
	Private Sub CheckDORPRoperties()
		Try
			For Each tPP As cPropertyParse In tDORPropertyParses
				If tPP.SalesTaxNumber <> "0" Then
					If Not tExcisePropertyParses.SalesTaxNumberExists(tPP.SalesTaxNumber) Then
						If Not tExcisePropertyParses.Exists(tPP.KEY) Then
							' IN DOR, NOT IN EXCISE -->> ADD
							ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, False))
						Else
							ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, True))
						End If
					Else
						' IN DOR & IN EXCISE --> CORRECT
						ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, True))
					End If
				Else
					If tPP.KEY <> "" Then
						If Not tExcisePropertyParses.Exists(tPP.KEY) Then
							' IN DOR not in Excise a new Account
							ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, False))
						Else
							ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, True))
						End If
					Else
						ExciseDB.ExecuteNonQuery(tPP.InsertSQL(True, False))
					End If
				End If
			Next
		Catch e As Exception
			Throw New Exception("Error checking DOR properties cRiseReport.CheckDORPRoperties", e)
		End Try
	End Sub
	'*** get update or add all reports since the last run date together as a report
	Private Sub FormatExciseData(Optional pGetAll As Boolean = True)
		Try
			Dim tDR As DataTable
			Dim lsSQL As String = "SELECT rp.RentalPropertyAddress1,rp.RentalPropertyAddress2,rp.SalesTaxNumber,rp.TID,"
			lsSQL &= "rp.BusinessType,a.FirstReturnDate,rp.RentalPropertyCity,rp.RentalPropertyState,rp.RentalPropertyName,"
			lsSQL &= "rp.RentalPropertyZip,rp.RentalPropertyTelephone1,rp.OwnerName,rp.OwnerAddress1,rp.OwnerAddress2,"
			lsSQL &= "rp.OwnerCity,rp.OwnerState,rp.OwnerZip,rp.OwnerTelephone1 "
			'*** Add min create date       
			lsSQL &= ",("
			lsSQL &= " Select min(createdate)"
			lsSQL &= " from tblaudit ad  "
			lsSQL &= " where sourcetablename='tblAccount' "
			lsSQL &= " and sourcetableid=a.accountid  "
			lsSQL &= " and convert(varchar(max),ad.newXML) like '%<Status>A</Status>%'"
			' MinDate is embedded in quotes in its default text form, so this subquery sees only
			' activations on or after the last run date.
			lsSQL &= " and createdate>='" & MinDate & "'"
			lsSQL &= ") CreateDate "

			lsSQL &= "FROM tblAccount a WITH(NOLOCK) " &
					"INNER JOIN tblRentalProperty rp WITH(NOLOCK) ON rp.AccountID = a.AccountID WHERE rp.Status = @ActiveStatus "

			'*** Complete report 
			If Not pGetAll Then
				lsSQL &= " and(select min(createdate)  "
				lsSQL &= "     from tblaudit ad  "
				lsSQL &= "     where sourcetablename='tblAccount' and sourcetableid=a.accountid  "
				lsSQL &= "       and convert(varchar(max),ad.newXML) like '%<Status>A</Status>%'  "
				lsSQL &= "     )>='" & MinDate & "'"
			End If

			lsSQL &= " ORDER BY rp.RentalPropertyID"

			'*** If there is a specific query name to use instead of this one then get it
			Dim lsQueryName = tGlobal.Settings.RiseReportCustomerQueryName.Trim
			If lsQueryName <> String.Empty Then
				Using loQuery = New cQuery(ExciseDB, tGlobal)
					loQuery.Load($"Select * from tblQuery WITH(NOLOCK) where [QueryKey]='{lsQueryName.Replace("'", "''")}'")
					If loQuery.QueryID > 0 And loQuery.QueryText.Trim <> String.Empty Then
						' A configured query replaces the built SQL entirely and ignores pGetAll.
						' Its whole text is lowercased before the [__mindate__] token is swapped
						' for the quoted MinDate, and the ActiveStatus parameter is still
						' supplied.
						lsSQL = loQuery.QueryText.Trim.ToLower.Replace("[__mindate__]", "'" & MinDate.ToString & "'")
					End If
				End Using
			End If

			Dim lCommand As Common.DbCommand = ExciseDB.GetCommand(lsSQL)
			lCommand.Parameters.Add(ExciseDB.Param("ActiveStatus", "A"))
			tDR = ExciseDB.GetDataSet(lCommand, False).Tables(0)

			For Each row As DataRow In tDR.Rows
				' formart each prop read
				Dim tPP As New cPropertyParse(row, Me)
				tPP.Parse()
				tExcisePropertyParses.Add(tPP)
			Next
			tDR.Dispose()
			tDR = Nothing
		Catch ex As Exception
			Dim Err1 As String = ex.Message
			Throw New Exception("Error getting Excise Data in cRiseReport.FormatExciseData.  If IE 11 reset security levels. ", ex)
		End Try

	End Sub

	Private Sub FormatDORData()
		Try
			For Each line As cRise In tRises
				' formart each prop read
				Dim tPP As New cPropertyParse(line, Me)
				tPP.Parse()
				tDORPropertyParses.Add(tPP)
			Next
		Catch e As Exception
			Throw New Exception("Error formatting Excise Data in cRiseReport.FormatDORData", e)
		End Try
	End Sub
	''' <summary>
	''' Unlike GenerateRiseReport, this leaves RiseLastRun unchanged, so repeated calls report the
	''' same window.
	''' </summary>
	Public Sub WriteDORReport()
		Try
			FormatExciseData(False)
			tExcisePropertyParses.WriteDORReport(RiseReportFile)
		Catch e As Exception
			Throw New Exception("Error writing DORReport in cRiseReport.WriteDORReport", e)
		End Try
	End Sub
	Private Sub GetSettings()
		Try
			County = tGlobal.SettingsGroup
			CountyCode = tGlobal.Settings.CountyCode
			MinDate = tGlobal.Settings.RiseLastRun
		Catch e As Exception
			Throw New Exception("Error retrieving settings in cRiseReport.GetSettings", e)
		End Try
	End Sub
	Private Sub UpdateLastRunDate()
		Try
			' The run date is stored as MM/dd/yyyy text without a time of day, and GetSettings
			' reads it back into MinDate on the next construction.
			tGlobal.Settings.RiseLastRun = Format(FENRIZATime.Now(), "MM/dd/yyyy")
			tGlobal.Settings.Save()
		Catch e As Exception
			Throw New Exception("Error updating RiseLastRun in cRiseReport.UpdateLastRunDate", e)
		End Try
	End Sub
End Class
#End Region
