''' <summary>
''' What pages reach on their master (ExciseMaster.Master and MobileMasterPage.Master) through
''' ExcisePage.ExciseMaster.
''' </summary>
Public Interface IMasterPage
    Property TitleBarIconSkin As String
    ReadOnly Property TitleBar As IUserTitleBar
    ReadOnly Property GoClicked As Boolean
    Property ShowAdminUser As Boolean
End Interface

''' <summary>
''' The title bar user controls (UserTitleBar, UserTitleBarMobile) that a master holds.
''' </summary>
Public Interface IUserTitleBar
    Property Visible As Boolean
    Sub SetTitleBar()
End Interface
