' Exposes the state of a rental property edit control to its host page through properties.
' CorrespondenceSettings turns a text setting into the email and print checkboxes and reads them
' back as a single keyword. The other properties pass values through to backing fields or to the
' property ID label.
Option Strict On
Option Explicit On

Imports System.Web.UI
Imports Telerik.Web.UI
Imports FENRIZA.Excise
Imports FENRIZA.Excise.Utility



Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl

    '''<summary>
    '''hdnNumberUnits control.
    '''</summary>
    Public WithEvents hdnNumberUnits As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''hdnIsNumberUnitsChange control.
    '''</summary>
    Public WithEvents hdnIsNumberUnitsChange As Global.System.Web.UI.WebControls.HiddenField

#Region "Public Events"
#End Region

#Region "Protected Methods"

    Public Property CorrespondenceSettings() As String
        Get
            ' When neither box is checked, the getter returns this empty string.
            Dim sType As String = ""
            If Me.chkEmail.Checked = True Then sType = "EMAIL"
            ' This check runs second, so when both boxes are checked the getter returns "PRINT",
            ' not "EMAIL".
            If Me.chkPrint.Checked = True Then sType = "PRINT"
            Return sType
        End Get
        Set(ByVal value As String)
            ' The match is a case-insensitive substring test, so "Email,Print" checks both boxes
            ' and text with neither word clears both.
            Me.chkEmail.Checked = value.ToLower.Contains("email")
            Me.chkPrint.Checked = value.ToLower.Contains("print")
        End Set
    End Property

#End Region

#Region "Private Variables "

#End Region

#Region "Private Methods "

#End Region

#Region "Public Methods"

    Public Property ReloadData() As Boolean
        Get
            Return _ReloadData
        End Get
        Set(ByVal value As Boolean)
            _ReloadData = value
        End Set
    End Property

    Public Property RentalPropertyID As Integer
        Get
            Return _RentalPropertyID
        End Get
        Set(value As Integer)
            _RentalPropertyID = value
        End Set
    End Property


    ''' <summary>
    ''' Shared so the page can set it through the class name; the value is held for the current
    ''' request only, not for other users' requests.
    ''' </summary>
    Public Shared Property IsLOBAdded As String
        Get
            ' A Shared property can reach only Shared members, so one backing value serves every
            ' instance of this control.
            Return _hdnIsLOBAdded
        End Get
        Set(value As String)
            _hdnIsLOBAdded = value
        End Set
    End Property

    Public ReadOnly Property ctrl_lblPropertyId As String
        Get
            ' This returns the label's current text, which may differ from the RentalPropertyID
            ' property.
            Return Me.idLblRentalPropertyId.Text
        End Get
    End Property

#End Region


End Class
