Option Strict On
Option Explicit On


Partial Public MustInherit Class TagPicker

    '''<summary>
    '''txtTag control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTag As Global.System.Web.UI.WebControls.TextBox
End Class
