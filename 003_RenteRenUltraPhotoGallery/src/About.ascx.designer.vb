Option Strict On
Option Explicit On

Partial Public Class About

    '''<summary>
    '''ctlHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ctlHeader As RenteRen.UltraPhotoGallery.Header

    '''<summary>
    '''lblCopyright control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lblCopyright As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkActivate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected lnkActivate As Global.System.Web.UI.WebControls.HyperLink
End Class
