Option Strict On
Option Explicit On


Partial Public Class Appearance

    '''<summary>
    '''ctlHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctlHeader As Global.RenteRen.UltraPhotoGallery.Header
End Class
