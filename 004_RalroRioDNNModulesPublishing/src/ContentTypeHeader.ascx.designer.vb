Option Strict On
Option Explicit On


Partial Public Class ContentTypeHeaderBase

    '''<summary>
    '''lblMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''litContentTypeName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeName As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litContentTypeDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeDescription As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litContentTypeKeywords control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeKeywords As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litContentTypeImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeImage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litContentTypeImageResizepix control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeImageResizepix As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''litContentTypeTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeTitle As Global.System.Web.UI.WebControls.Literal
    '''<summary>
    '''txtContentTypeHiddenpix control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtContentTypeHiddenpix As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''litContentTypeImageResizeper control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litContentTypeImageResizeper As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''txtContentTypeHiddenper control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtContentTypeHiddenper As Global.System.Web.UI.WebControls.TextBox
End Class
