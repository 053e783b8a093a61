' Renders the bar at the top of a page: the page caption, the name of the user being viewed with
' an email link for employees, and an alert link for the accounting day or a one-time session
' message. Page_Load calls SetTitleBar, which settles ActiveUserID before reading that user from
' the data layer's Globals.Users, and adjusts Page.Title along the way. Option Compare Text makes
' the = and <> string tests below case-insensitive.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls
Imports FENRIZALib

Public Class UserTitleBar
    Inherits FENRIZA.Excise.ExciseWeb.ExciseWebControl
    Implements IUserTitleBar

    ''' <summary>
    ''' Zero means not chosen and SetTitleBar fills it in, so a host page that wants another user
    ''' must set it before this control's Load.
    ''' </summary>
    Public Property ActiveUserID As Integer = 0 'The user that we will show the current page as.

    Public Property Caption As String
        Get
            Return litPageTitle.Text
        End Get
        Set(value As String)
            litPageTitle.Text = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        SetTitleBar()
    End Sub
    Public Overrides Property Visible As Boolean Implements IUserTitleBar.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Sub SetTitleBar() Implements IUserTitleBar.SetTitleBar
        ' Only a caption still at its placeholder or empty is replaced by the page title, and only
        ' then does the support-mode prefix go onto Page.Title.
        If litPageTitle.Text = "Page Title" Or litPageTitle.Text = "" Then
            litPageTitle.Text = Page.Title
            If InSupportMode Then
                Page.Title = "(Support Mode) " & Page.Title
            End If
        End If

        'Which user should we show?  Default the current user.
        Dim cDL = DataLayer
        ' Employees default to the admin-selected user held in ExciseWebGlobal; everyone else sees
        ' themselves.
        If ActiveUserID = 0 Then
            If IsEmployee() Then
                ActiveUserID = ExciseWebGlobal.ActiveAdminUserID
            Else
                ActiveUserID = cDL.CurrentUserID
            End If

        End If
        ' A zero or negative ID after defaulting shows no user name, which also hides the dash
        ' below.
        If ActiveUserID <= 0 Then
            hlUser.Text = ""
        Else
            Dim cu = cDL.Globals.Users(ActiveUserID)
            hlUser.Text = cu.UserName
            hlUser.ToolTip = "login: " & cu.UserCode & " - type: " & cu.UserType
            Page.Title &= " - As " & cu.UserName

            ' With BTOnlyNo_R_Returns set, the title is replaced rather than appended to, and the
            ' link text becomes the whole title.
            If cDL.Settings.BTOnlyNo_R_Returns Then
                Page.Title = "Business Tax - " & cu.UserName
                hlUser.Text = Page.Title
            End If
            If IsEmployee() Then
                hlUserEmail.Visible = True
                If cu.EMailAddress.Trim <> "" Then
                    hlUserEmail.NavigateUrl = "mailto:" & cu.EMailAddress
                    hlUserEmail.Enabled = True
                    hlUserEmail.ImageUrl = "~/Images/Icons/misc/mail.gif"
                    hlUserEmail.ToolTip = "Email this user at " & cu.EMailAddress
                Else
                    hlUserEmail.ToolTip = "This user does not have an email address."
                    hlUserEmail.Enabled = False
                End If
            Else
                hlUserEmail.Visible = False
            End If
        End If

        litDash.Visible = hlUser.Text <> ""

        'If the user is a general public.  Turn the UserTitleBar off
        If cDL.CurrentUser.IsAnon Then
            Visible = False
        End If

        ' For employees, an accounting date other than today links to the close-out page. When it
        ' matches, a setting of 2 still shows the date in black and any other positive setting
        ' hides the link. Red is applied only for user agents without WebKit.
        If cDL.Settings.ShowAccountingDate > 0 AndAlso IsEmployee() Then
            If cDL.CurrentAccountingDate.PrimaryDate.Date <> FENRIZATime.Now.Date Then
                If Request.UserAgent.Contains("WebKit") = False Then
                    hlAlertMessage.ForeColor = Drawing.Color.Red
                End If
                hlAlertMessage.Text = "Accounting Day: " & cDL.CurrentAccountingDate.PrimaryDate.ToShortDateString & " (Check Closeout Today is: " & FENRIZATime.Now.Date & ")"
                hlAlertMessage.ToolTip = "Click here to go to the Close Out Page"
                hlAlertMessage.NavigateUrl = "~/CloseAccountingDay.aspx"
                hlAlertMessage.Visible = True
            ElseIf cDL.Settings.ShowAccountingDate = 2 Then
                hlAlertMessage.ForeColor = Drawing.Color.Black
                hlAlertMessage.Visible = True
                hlAlertMessage.Text = "Accounting Day: " & cDL.CurrentAccountingDate.PrimaryDate.ToShortDateString
            Else
                hlAlertMessage.Visible = False
            End If
        End If

        ' A one-time message left in session overrides any accounting alert set above, since this
        ' runs last, and is cleared so it shows once.
        If Not IsNothing(Session("hlAlertMessage")) Then
            hlAlertMessage.Text = Session("hlAlertMessage").ToString
            Session("hlAlertMessage") = Nothing
            hlAlertMessage.ToolTip = ""
            hlAlertMessage.NavigateUrl = "~/AccountSummary.aspx"
            hlAlertMessage.Visible = True
            hlAlertMessage.ForeColor = Drawing.Color.Red

        End If
    End Sub

    ''' <summary>
    ''' Toggles only the user name link; the email icon and dash keep their own visibility.
    ''' </summary>
    Public Property ShowAdminUser As Boolean
        Get
            Return hlUser.Visible
        End Get
        Set(value As Boolean)
            hlUser.Visible = value
        End Set
    End Property
End Class
