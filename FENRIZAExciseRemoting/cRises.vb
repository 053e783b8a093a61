Imports FENRIZA.SharedRemoting
Imports System.ServiceModel
Imports FENRIZALib

#Region "Rise Reporting"
''' <summary>
''' Holds the DOR lines keyed by SalesTaxNumber, one entry per number except the placeholder "0".
''' </summary>
Public Class cRises
	Inherits Specialized.NameObjectCollectionBase

	Sub Clear()
		Dim NewMember As cRise
		For Each NewMember In Me
			NewMember = Nothing
		Next
		MyBase.BaseClear()
	End Sub
	''' <summary>
	''' Enumerates a copied array of the values in insertion order.
	''' </summary>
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
	''' A key stored with a Nothing value counts as absent.
	''' </summary>
	Public Function Exists(ByVal Key As String) As Boolean
		Dim Unknown = New Object
		Unknown = MyBase.BaseGet(Key)
		Return ((Unknown) IsNot Nothing)
	End Function
	Friend Sub New()
	End Sub
	''' <summary>
	''' The first entry for a sales tax number wins. For a duplicate, the stored instance is
	''' returned and the argument is not kept. Every line with the placeholder "0" is kept.
	''' </summary>
	Public Function Add(ByVal ptRise As cRise) As cRise
		Try
			Dim lRise As New cRise
			If ptRise.SalesTaxNumber.ToString = "0" OrElse Not Exists(ptRise.SalesTaxNumber.ToString) Then
				lRise = ptRise
				MyBase.BaseAdd(lRise.SalesTaxNumber.ToString, lRise)
			Else
				lRise = MyBase.BaseGet(ptRise.SalesTaxNumber)
			End If
			Return lRise
		Catch e As Exception
			Throw New Exception("Error adding crise to CRises in CRises.Add", e)
		End Try
	End Function
	Default ReadOnly Property Item(ByVal Key As String) As cRise
		Get
			Return CType(MyBase.BaseGet(Key), cRise)
		End Get
	End Property
	Default ReadOnly Property Item(ByVal Index As Integer) As cRise
		Get
			Return CType(MyBase.BaseGet(Index), cRise)
		End Get
	End Property
End Class
#End Region
