Option Strict On
Option Explicit On


Partial Public MustInherit Class SmoothGallery

    '''<summary>
    '''pnlNotInstalled control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlNotInstalled As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlSmoothGallery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlSmoothGallery As Global.System.Web.UI.WebControls.Panel
End Class
