' Lets an employee pick a month, year and return type for one account, then opens the matching
' return or sends them on to create it. Page_Load reads the account id from the query string on
' every request and turns away non-employees, unknown accounts and users with neither creation
' right. On the first load it also sets up the picker. btnGo_Click reuses that stored id to look
' up the return.
Option Compare Text
Option Strict On
Option Explicit On
Imports System.Runtime.Remoting

#Disable Warning IDE1006 ' Naming Styles
Public Class AddReturn
#Enable Warning IDE1006 ' Naming Styles
    Inherits ExcisePage
    ''' <summary>
    ''' Zero means no valid account; Page_Load sets it on each request because a new page instance
    ''' is built for every postback.
    ''' </summary>
    Private _AccountID As Integer = 0
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        _AccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))

        If Not Me.IsEmployee OrElse _AccountID = 0 Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If

        Dim localData As FENRIZA.Excise.Remoting.cAccount = DataLayer.LoadAccountByAccountID(_AccountID)

        If localData.ID = 0 Then
            localData.Dispose()
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Return
        End If

        If Not Page.IsPostBack Then
            Dim ReturnType As String = ""
            ' The CreateReturns check runs second. A user with both rights therefore ends with "R"
            ' and an enabled drop-down, while AU-only users get "AU" with the drop-down locked.
            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") Then
                ReturnType = "AU"
            Else
                ReturnPicker1.TypeDropDown.Enabled = False
            End If

            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns") Then
                ReturnType = "R"
                ReturnPicker1.TypeDropDown.Enabled = True
            Else
                ReturnPicker1.TypeDropDown.Enabled = False
            End If

            If ReturnType = "" Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage)
            End If
            ReturnPicker1.SetDateAndReturnType(FENRIZALib.FENRIZATime.Now().Month, FENRIZALib.FENRIZATime.Now().Year, ReturnType)

            If ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateAUReturns") Then
                ' Users whose code contains "admin" in any case, or whose role id is 1, keep the
                ' picker exactly as set above.
                If ExciseWebGlobal.CurrentUser().UserCode.ToLower.Contains("admin") Or ExciseWebGlobal.CurrentUser().RoleID = 1 Then
                    'do nothing
                Else
                    ReturnPicker1.Enabled = True
                    ReturnPicker1.SetDateAndReturnTypeAU(FENRIZALib.FENRIZATime.Now().Month, FENRIZALib.FENRIZATime.Now().Year, ReturnType)
                End If
            End If

        End If

        ' The postback only happens when the client-side CheckDate returns true.
        btnGo.Attributes.Add("onclick", "return CheckDate();")
        lblText.Text = "Please select the return period and type of Return to go to for Account " & localData.Name & " - " & localData.AccountIDWithInactiveMarker & ".  If the return for the period and type does not exist, it will be created."
        lblText.Text &= "  If it does exist, the Excise will navigate to it."

        localData.Dispose()
    End Sub

    Private Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        ' The colon keeps Return inside the single-line If, so processing stops only after an
        ' error is shown.
        If ReturnPicker1.ReturnMonth = 0 Then DisplayError("Invalid Month Selected") : Return
        If ReturnPicker1.ReturnYear = 0 Then DisplayError("Invalid Year Selected") : Return

        Dim rObject As Remoting.cReturn
        rObject = New Remoting.cReturn(DataLayer.DataBase, Globals)
        rObject.LoadByAccountIDReturnYearReturnMonthReturnType(_AccountID, ReturnPicker1.ReturnYear, ReturnPicker1.ReturnMonth, ReturnPicker1.ReturnType)
        ' A nonzero ID means a return already exists for this account, period and type.
        If rObject.ID <> 0 Then
            Response.Redirect(rObject.PeriodHyperlinkURL)
            Return
        End If
        Response.Redirect("ask.aspx?type=noreturn&accountid=" & _AccountID.ToString & "&month=" & ReturnPicker1.ReturnMonth & "&year=" & ReturnPicker1.ReturnYear & "&rt=" & ReturnPicker1.ReturnType)
    End Sub

End Class
