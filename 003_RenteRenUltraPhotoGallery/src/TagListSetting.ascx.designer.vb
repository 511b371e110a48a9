Option Strict On
Option Explicit On


Partial Public MustInherit Class TagListSetting

    '''<summary>
    '''cboMaxResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboMaxResults As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtBodyTemplate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtBodyTemplate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cboModuleTabId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboModuleTabId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rdoArticles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected rdoArticles As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoCreatedByDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected rdoCreatedByDate As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''btnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
End Class
