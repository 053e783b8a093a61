''' <summary>
''' Shows or hides each admin navigation entry on load, based on the current user's rights, with
''' some entries also depending on site settings.
''' </summary>
Public Class AdminEditorNav
    Inherits ExciseWebControl

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        divEditRoles.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditRoles")
        hlEditRoles.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditRoles")

        divEditSettings.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditSettings")
        divChangeACH.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditCountyACHInfo") AndAlso Settings.ACHAllow
        divHoliday.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditSettings")
        ' Hidden by default, so the override entry appears only when the setting is above zero and
        ' the user can edit settings.
        divManageAccountOverride.Visible = False
        If Settings.EnableManageAccountOverRides > 0 Then
            divManageAccountOverride.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditSettings")
        End If
    End Sub

End Class
