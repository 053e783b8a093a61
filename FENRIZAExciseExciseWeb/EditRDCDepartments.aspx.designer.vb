Partial Public Class EditRDCDepartments

    '''<summary>
    '''AdminEditorNav1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AdminEditorNav1 As Global.FENRIZA.Excise.ExciseWeb.AdminEditorNav

    '''<summary>
    '''grvItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grvItems As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lblCurrentMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCurrentMode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCreateNew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCreateNew As Global.System.Web.UI.WebControls.Button
End Class
