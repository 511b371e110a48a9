Option Strict On
Option Explicit On


Partial Public MustInherit Class QuickCreateAlbum

    '''<summary>
    '''ctlHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected ctlHeader As Global.RenteRen.UltraPhotoGallery.Header

    '''<summary>
    '''btnQuicklyCreate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnQuicklyCreate As Global.System.Web.UI.WebControls.Button
End Class
