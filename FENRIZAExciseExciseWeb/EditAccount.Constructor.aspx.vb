' Constructor part of the EditAccount page, which resets its per-request state and gets its data
' layer.
Imports ExciseDataLayer
Imports ExciseDataLayer.Utilities
Imports FENRIZAWebControls
Imports System.Web
Imports FENRIZALib
Imports Telerik.Web.UI

Partial Public Class EditAccount
    Inherits ExcisePage

    ''' <summary>
    ''' Shared, so every page instance in the application domain uses this one dictionary.
    ''' </summary>
    Private Shared _dicWarningPaymentFrequencyOnce As New Dictionary(Of Integer, String)()

#Region "Methods"

#Region "Public Methods"

    Public Sub New()
        _CloseStatus = False
        _CurrentRentalProperty = 0
        _CurrentPropertyDDLIndex = 0
        ' Set when the page is built, before any page event runs.
        dl = DataLayer

    End Sub
#End Region

#End Region

#Region " Web Form Designer Generated Code "


#End Region

End Class
