' Holds one RISE report line as trimmed, uppercase text fields, loaded from a caret-delimited
' record by the string constructor or LoadFromReportLine. The no-argument constructor leaves every
' field at its default, with SalesTaxNumber and EndOfFile set to "0". cRises treats a
' SalesTaxNumber of "0" as a placeholder that it never deduplicates.
#Region "Rise Reporting"
Public Class cRise

	Public UserName As String = String.Empty
	Public UserAddress As String = String.Empty
	Public UserCity As String = String.Empty
	Public UserState As String = String.Empty
	Public UserZip As String = String.Empty
	Public UserPhone As String = String.Empty

	Public PropName As String = String.Empty
	Public PropAddress As String = String.Empty
	Public PropCity As String = String.Empty
	Public PropState As String = String.Empty
	Public PropZip As String = String.Empty
	Public PropPhone As String = String.Empty

	Public FEIN As String = String.Empty
	Public Indicator As String = String.Empty
	Public SICCode As String = String.Empty
	Public NAICSCode As String = String.Empty
	Public CountyCode As String = String.Empty
	Public Kind As String = String.Empty

	Public SalesTaxNumber As String = "0"
	Public OldSalesTaxNumber As String = String.Empty
	Public BusinessOpenDate As String = String.Empty

	Public Blank As String = String.Empty
	Public EndOfFile As String = "0"

	Private ExistsInDOR As Boolean = False
	Private ExistsInExciseDB As Boolean = False

	Public Sub New()
		Exit Sub
	End Sub
	Public Sub New(psFileLine As String)
		Try
			LoadFromReportLine(psFileLine)
		Catch e As Exception
			Throw New Exception("Error creating new cRise in cRise.New", e)
		End Try
	End Sub
	''' <summary>
	''' Fields are taken by position after splitting on "^". Indexes 0 to 20 must exist, so a record
	''' with fewer than 21 fields fails and is rethrown wrapped, while extra fields are ignored. For
	''' example, " acme inc ^..." yields UserName "ACME INC". ExistsInDOR becomes True only after
	''' every field has been read.
	''' </summary>
	Public Sub LoadFromReportLine(psFileLine As String)
		Try
			Dim listArray() As String = Split(psFileLine, "^")
			userName = listArray(0).Trim.ToUpper
			userAddress = listArray(1).Trim.ToUpper
			userCity = listArray(2).Trim.ToUpper
			userState = listArray(3).Trim.ToUpper
			userZip = listArray(4).Trim.ToUpper
			userPhone = listArray(5).Trim.ToUpper
			propName = listArray(6).Trim.ToUpper
			propAddress = listArray(7).Trim.ToUpper
			propCity = listArray(8).Trim.ToUpper
			propState = listArray(9).Trim.ToUpper
			propZip = listArray(10).Trim.ToUpper
			propPhone = listArray(11).Trim.ToUpper
			FEIN = listArray(12).Trim.ToUpper
			Indicator = listArray(13).Trim.ToUpper
			SICCode = listArray(14).Trim.ToUpper
			NAICSCode = listArray(15).Trim.ToUpper
			CountyCode = listArray(16).Trim.ToUpper
			Kind = listArray(17).Trim.ToUpper
			SalesTaxNumber = listArray(18).Trim.ToUpper
			oldSalesTaxNumber = listArray(19).Trim.ToUpper
			BusinessOpenDate = listArray(20).Trim.ToUpper
			FEIN = listArray(12).Trim.ToUpper
			ExistsInDOR = True
		Catch e As Exception
			Throw New Exception("Error loading ReportLine in cRise.LoadFromReportLine", e)
		End Try
	End Sub
End Class
#End Region
