Option Strict On
Option Explicit On


Partial Public Class AddStdAlbum

    '''<summary>
    '''ctlHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ctlHeader As Global.RenteRen.UltraPhotoGallery.Header

    '''<summary>
    '''lblTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''RolePicker1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected RolePicker1 As Global.RenteRen.UltraPhotoGallery.ucRolePicker

    '''<summary>
    '''RolePicker2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected RolePicker2 As Global.RenteRen.UltraPhotoGallery.ucRolePicker

    '''<summary>
    '''RolePicker3 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected RolePicker3 As Global.RenteRen.UltraPhotoGallery.ucRolePicker

    '''<summary>
    '''lstParentAlbums control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lstParentAlbums As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''RolePicker4 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected RolePicker4 As Global.RenteRen.UltraPhotoGallery.ucRolePicker

    '''<summary>
    '''txtTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtTitle As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtDescription As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtServerFolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtServerFolder As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtThumbnailWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtThumbnailWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtThumbnailHeight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtThumbnailHeight As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkAutoResizing control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected chkAutoResizing As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtMaxPhotoWidth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtMaxPhotoWidth As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtMaxPhotoHeight control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtMaxPhotoHeight As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkDefaultAlbum control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected chkDefaultAlbum As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtUserName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected txtUserName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''chkNeedApproval control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected chkNeedApproval As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''trParentAlbums control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trParentAlbums As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trViewRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trViewRoles As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trAddRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trAddRoles As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trManageRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trManageRoles As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trApprovalRoles control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trApprovalRoles As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trOwner control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected trOwner As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblAdvancedOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblAdvancedOptions As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnSave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSave As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCancel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCancel As Global.System.Web.UI.WebControls.Button
End Class
