Option Strict On
Option Explicit On

Partial Public Class FreeContentListSettings

    '''<summary>
    '''The cboMaxResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboMaxResults As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The txtHtmlHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHtmlHeader As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''The txtHtmlBody control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHtmlBody As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''The txtHtmlFooter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHtmlFooter As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''The txtHtmlSeparator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtHtmlSeparator As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''The cboCoreTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboCoreTemplates As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The pnlCustomTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlCustomTemplates As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''The cboSortBy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboSortBy As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The cboSortBy2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboSortBy2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The cboSortBy3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboSortBy3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The cboAlbums control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected cboAlbums As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The chkUseLightbox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected chkUseLightbox As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''The pnlInAlbum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlInAlbum As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''The pnlUseLightbox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlUseLightbox As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''The pnlUserKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlUserKey As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''The txtUserKey control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtUserKey As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''The cboContentType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboContentType As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The cboModuleTabId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cboModuleTabId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''The rdoCoreTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCoreTemplates As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''The rdoCustomTemplates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCustomTemplates As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''The btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''The btnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''The optInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents optInfo As Global.System.Web.UI.WebControls.RadioButtonList
End Class
