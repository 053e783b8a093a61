' A yes/no confirmation box: the host sets Message for the prompt and Operation to tag the pending
' action, then handles ButtonPressed, which reports Yes or No with that tag so one handler can
' serve several confirmations.
Option Strict On
Option Explicit On

Public Class YesNoControl
    Inherits FENRIZA.Excise.ExciseWeb.ExciseWebControl

    Public Property Message As String
        Get
            Return lblSure.Text
        End Get
        Set(value As String)
            lblSure.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Kept in view state so that it is still available when the click handler runs on a postback.
    ''' </summary>
    Public Property Operation As String
        Get
            Return CStr(ViewState("Operation"))
        End Get
        Set(value As String)
            ViewState("Operation") = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Raised once per click with the button's result and the Operation saved in view state.
    ''' </summary>
    Public Event ButtonPressed(ByVal pRetCode As MsgBoxResult, ByVal psOperation As String)

    Protected Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        RaiseEvent ButtonPressed(MsgBoxResult.Yes, Operation)
    End Sub

    Protected Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        RaiseEvent ButtonPressed(MsgBoxResult.No, Operation)
    End Sub
End Class
