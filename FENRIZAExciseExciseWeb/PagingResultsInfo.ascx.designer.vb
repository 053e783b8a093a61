Option Strict On
Option Explicit On


Partial Public Class PagingResultsInfo

    '''<summary>
    '''divMainContainer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMainContainer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divCurrentPageInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divCurrentPageInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divRecordsOnPage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divRecordsOnPage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
