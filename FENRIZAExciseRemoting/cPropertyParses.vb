' Keeps parsed property records keyed by their KEY text, stamps each with this collection's county
' code as it is added, and writes them out as report lines. Add stores the passed instance itself,
' not a copy. Exists and Item look entries up by key, SalesTaxNumberExists scans every value, and
' WriteDORReport emits one ReportLine per entry in insertion order.
Imports FENRIZA.SharedRemoting
Imports System.IO
Imports System.Text
Imports System.ServiceModel
Imports FENRIZALib
Imports FENRIZA.ABCpdf10

Public Class cPropertyParses
	Inherits Specialized.NameObjectCollectionBase

	Private CountyCode As String
	Sub Clear()
		Dim NewMember As cPropertyParse
		For Each NewMember In Me
			NewMember = Nothing
		Next
		MyBase.BaseClear()
	End Sub
	Public Function GetEnumerator() As System.Collections.IEnumerator
		Return MyBase.BaseGetAllValues().GetEnumerator()
	End Function
	Public Function GetKey(ByVal Index As Integer) As String
		Return MyBase.BaseGetKey(Index)
	End Function
	Sub Remove(ByVal Key As String)
		MyBase.BaseRemove(Key)
	End Sub
	Sub Remove(ByVal Index As Integer)
		MyBase.BaseRemoveAt(Index)
	End Sub
	''' <summary>
	''' BaseGet returns Nothing for a missing key, so a key stored with a Nothing value also reads
	''' as absent.
	''' </summary>
	Function Exists(ByVal Key As String) As Boolean
		Dim Unknown = New Object
		Unknown = MyBase.BaseGet(Key)
		Return ((Unknown) IsNot Nothing)
	End Function
	Friend Sub New()
	End Sub
	Public Sub New(ByVal pCountyCode As String)
		Try
			CountyCode = pCountyCode
		Catch e As Exception
			Throw New Exception("Error creating a new CPropertyParses in CPropertyParses.Add", e)
		End Try
	End Sub
	''' <summary>
	''' lcPP ends up pointing at ptPropertyParse, so the county code is set on the caller's own
	''' instance. BaseAdd does not reject a repeated KEY, and a later lookup by that key returns the
	''' first entry stored under it.
	''' </summary>
	Function Add(ByVal ptPropertyParse As cPropertyParse) As cPropertyParse
		Try
			Dim lcPP As New cPropertyParse
			lcPP = ptPropertyParse
			lcPP.CountyCode = CountyCode
			MyBase.BaseAdd(lcPP.KEY.ToString, lcPP)
			Return lcPP
		Catch e As Exception
			Throw New Exception("Error adding a cPropertParse in CPropertyParses.Add", e)
		End Try
	End Function
	Default ReadOnly Property Item(ByVal Key As String) As cPropertyParse
		Get
			Return CType(MyBase.BaseGet(Key), cPropertyParse)
		End Get
	End Property
	Default ReadOnly Property Item(ByVal Index As Integer) As cPropertyParse
		Get
			Return CType(MyBase.BaseGet(Index), cPropertyParse)
		End Get
	End Property

''' <summary>
''' Linear scan with exact string comparison; an empty collection gives False.
''' </summary>
Function SalesTaxNumberExists(ByVal pSalesTaxNumber As String) As Boolean
	Try
		SalesTaxNumberExists = False
		For Each tPP As cPropertyParse In Me
			If tPP.SalesTaxNumber = pSalesTaxNumber Then
				SalesTaxNumberExists = True
				Exit For
			End If
		Next
	Catch e As Exception
		Throw New Exception("Error checking for existence of a salestaxnumber in CPropertyParses.SalesTaxNumberExists", e)
	End Try
End Function
Public Sub WriteDORReport(pStream As Stream)
	Dim lcPath = System.AppDomain.CurrentDomain.BaseDirectory

	' The writer is flushed but not closed, so pStream stays open afterwards with its position
	' after the last line.
	Dim lWriter As New StreamWriter(pStream, Encoding.UTF8)
	Try
		Try
			For Each tPP As cPropertyParse In Me
				lWriter.WriteLine(tPP.ReportLine)
			Next
			lWriter.Flush()
		Catch e As Exception
			Throw New Exception("Error Writing the DOR report in CPropertyParses.WriteDORReport", e)
		End Try
	Finally
	End Try

End Sub
End Class
