Option Strict On
Option Explicit On


'''<summary>
'''CloudCarousel class.
'''</summary>
'''<remarks>
'''Auto-generated class.
'''</remarks>
Partial Public MustInherit Class CloudCarousel

    '''<summary>
    '''pnlHighslide control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected pnlHighslide As Global.System.Web.UI.WebControls.Panel
End Class
