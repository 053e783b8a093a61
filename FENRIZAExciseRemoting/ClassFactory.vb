''' <summary>
''' Creates the data-layer objects for images, documents, accounts, payments, payment allocations,
''' users and returns, passing each the DataBase and Globals of the ExciseDataLayer given at
''' construction. The parent is read on every call rather than copied, so objects made later see
''' whatever DataBase and Globals the parent exposes at that moment.
''' </summary>
Public Class ClassFactory

    Private _Parent As ExciseDataLayer
    ''' <summary>
    ''' The parent is stored without a Nothing check; with Nothing, each factory method throws
    ''' NullReferenceException when it reads DataBase.
    ''' </summary>
    Public Sub New(ByVal pParent As ExciseDataLayer)
        _Parent = pParent
    End Sub

    ''' <summary>
    ''' Every call builds a new instance; the factory keeps no cache of earlier ones.
    ''' </summary>
    Public Function NewcImages() As cImages
        Return New cImages(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcDocuments() As cDocuments
        Return New cDocuments(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcDocument() As cDocument
        Return New cDocument(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcAccount() As cAccount
        Return New cAccount(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcAccounts() As cAccounts
        Return New cAccounts(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcPayment() As cPayment
        Return New cPayment(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcPayments() As cPayments
        Return New cPayments(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcPaymentallocation() As cPaymentAllocation
        Return New cPaymentAllocation(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcUser() As cUser
        Return New cUser(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcUsers() As cUsers
        Return New cUsers(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcReturn() As cReturn
        Return New cReturn(_Parent.DataBase, _Parent.Globals)
    End Function

    Public Function NewcReturns() As cReturns
        Return New cReturns(_Parent.DataBase, _Parent.Globals)
    End Function
End Class
