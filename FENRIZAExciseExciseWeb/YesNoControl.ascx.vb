Option Strict On
Option Explicit On

''' <summary>
''' Reports the choice through ButtonPressed and echoes Operation, so one handler can tell prompts
''' apart.
''' </summary>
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
    ''' Held in a plain field, not view state. On a postback it is Nothing unless set again before
    ''' the click handler runs.
    ''' </summary>
    Private _Operation As String
    Public Property Operation As String
        Get
            Return _Operation
        End Get
        Set(value As String)
            _Operation = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Event ButtonPressed(ByVal pRetCode As MsgBoxResult, ByVal psOperation As String)

    Protected Sub btnYes_Click(sender As Object, e As EventArgs) Handles btnYes.Click
        RaiseEvent ButtonPressed(MsgBoxResult.Yes, _Operation)
    End Sub

    Protected Sub btnNo_Click(sender As Object, e As EventArgs) Handles btnNo.Click
        RaiseEvent ButtonPressed(MsgBoxResult.No, _Operation)
    End Sub
End Class
