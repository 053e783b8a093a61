' Renders the title bar for mobile pages. Page_Load calls SetTitleBar, which fills the caption
' from the page title when the caption still holds its placeholder, marks support mode, settles
' the active user ID and hides the bar for anonymous users. Caption and ShowAdminUser expose the
' title literal and the user link.
Option Compare Text

Partial Class UserTitleBarMobile
   Inherits ExciseWebControl
   Implements IUserTitleBar

   Private _ActiveUserID As Integer = 0
   Public Property ActiveUserID As Integer
      Get
         Return _ActiveUserID
      End Get
      Set(ByVal value As Integer)
         _ActiveUserID = value
      End Set
   End Property

   Public Overloads Property Caption As String
      Get
         Return Me.litPageTitle.Text
      End Get
      Set(ByVal value As String)
         Me.litPageTitle.Text = value
      End Set
   End Property

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
      Me.SetTitleBar()
   End Sub

   Public Overrides Property Visible As Boolean Implements IUserTitleBar.Visible
      Get
         Return MyBase.Visible
      End Get
      Set(ByVal value As Boolean)
         MyBase.Visible = value
      End Set
   End Property

   Public Sub SetTitleBar() Implements IUserTitleBar.SetTitleBar
      ' if in support mode, place note on titlebar, Page title and <title> if not set...
      If Me.litPageTitle.Text = "Page Title" Or Me.litPageTitle.Text = "" Then
         Me.litPageTitle.Text = Me.Page.Title
         If Me.InSupportMode = True Then
            Me.Page.Title = "(Support Mode) " & Me.Page.Title
         End If
      End If

      With Me.DataLayer
         ' Zero means unset, so an ID assigned before load is kept.
         If _ActiveUserID = 0 Then
            ' if user is employee, user supporting clients
            If Me.IsEmployee Then
               _ActiveUserID = ExciseWebGlobal.ActiveAdminUserID
            Else
               _ActiveUserID = .CurrentUserID
            End If
         End If
         ' Hiding happens after the ID is resolved, so ActiveUserID is still set for anonymous
         ' users.
         If .CurrentUser.IsAnon Then
            ' don't render the control if user is Guest
            Me.Visible = False
         End If
      End With
   End Sub

   Public Property ShowAdminUser As Boolean
      Get
         Return Me.hlUser.Visible
      End Get
      Set(ByVal value As Boolean)
         Me.hlUser.Visible = value
      End Set
   End Property
End Class
