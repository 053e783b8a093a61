' Declares construction-time state for the RentalPropertyEdit control: an instance Int32 field
' starting at 0, a data layer reference taken when the control is built, and a Boolean shared by
' all instances.
Imports FENRIZA.Excise.ExciseWeb.ExciseWebConstants
Imports FENRIZA.Excise.ExciseWeb.ExciseWebConstants.SessionVariables
Imports FENRIZA.Excise.ExciseWeb.ExciseWebConstants.URLVariables
Imports FENRIZA.Excise.ExciseWeb.ExciseWebConstants.URLVariables.Editors
Imports FENRIZA.Excise.ExciseWeb.ExciseWebUtils
Imports FENRIZA.Excise.ExciseDataLayer
Imports FENRIZA.Excise.ExciseDataLayer.ExciseDataLayer.PAODataIndicators
Imports FENRIZA.Excise.ExciseDataLayer.DataLayerConstants.ClassificationType
Imports FENRIZA.Excise.ExciseDataLayer.DataLayerConstants.UpdateFlag
Imports System.Web.UI
Imports Telerik.Web.UI
Imports Infragistics.WebUI.WebDataInput
Imports FENRIZA.Excise.ExciseDataLayer.DataLayerConstants
Imports FENRIZA.Excise.ExciseDataLayer.DataLayerConstants.BusinessScope
Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

    ''' <summary>
    ''' Shared, so one value is seen by every instance in the application domain; it starts False.
    ''' </summary>
    Private Shared _setupNamesonce As Boolean = False

    ''' <summary>
    ''' The body is empty, but the field initializers, including the read of DataLayer into dl, run
    ''' in this constructor right after the base ExciseWebControl constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Per instance, so each newly built control starts at 0.
    ''' </summary>
    Private _PAODataID As Int32 = 0
    '******************************************************

    Private dl As Remoting.ExciseDataLayer = DataLayer
End Class
