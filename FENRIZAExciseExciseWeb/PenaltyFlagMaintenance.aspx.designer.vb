Option Strict On
Option Explicit On


Partial Public Class PenaltyFlagMaintenance

    '''<summary>
    '''idAccountsShown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idAccountsShown As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkThisAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkThisAccount As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkThisUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkThisUser As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkThisManager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkThisManager As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnBackToAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnBackToAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDisplayed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDisplayed As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''GridViewPenaltyHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridViewPenaltyHistory As Global.System.Web.UI.WebControls.GridView
End Class

Public Class cPenaltyHistory
    Private _accountId As String
    Private _returnId As String
    Private _Penalty As String
    Private _PenaltyBalance As String
    Private _WaivePenalty As Boolean
    Private _EditLog As String
    Private _YearMonth As String
    Private _penaltyflagRemoved As String
    Private _totalDue As String

    Public Property AccountId() As String
        Get
            Return _accountId
        End Get
        Set(ByVal value As String)
            _accountId = value
        End Set
    End Property

    Public Property ReturnId() As String
        Get
            Return _returnId
        End Get
        Set(ByVal value As String)
            _returnId = value
        End Set
    End Property

    Public Property Penalty() As String
        Get
            Return _Penalty
        End Get
        Set(ByVal value As String)
            _Penalty = value
        End Set
    End Property

    Public Property PenaltyBalance() As String
        Get
            Return _PenaltyBalance
        End Get
        Set(ByVal value As String)
            _PenaltyBalance = value
        End Set
    End Property

    Public Property WaivePenalty() As Boolean
        Get
            Return _WaivePenalty
        End Get
        Set(ByVal value As Boolean)
            _WaivePenalty = value
        End Set
    End Property

    Public Property EditLog() As String
        Get
            Return _EditLog
        End Get
        Set(ByVal value As String)
            _EditLog = value
        End Set
    End Property

    Public Property YearMonth() As String
        Get
            Return _YearMonth
        End Get
        Set(ByVal value As String)
            _YearMonth = value
        End Set
    End Property
    Public Property PenaltyflagRemoved() As String
        Get
            Return _penaltyflagRemoved
        End Get
        Set(ByVal value As String)
            _penaltyflagRemoved = value
        End Set
    End Property

    Public Property TotalDue() As String
        Get
            Return _totalDue
        End Get
        Set(ByVal value As String)
            _totalDue = value
        End Set
    End Property
End Class
