Option Strict On
Option Explicit On

Partial Public Class MacStyleAppearance

    '''<summary>
    '''useIPhoneFrame control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected useIPhoneFrame As System.Web.UI.WebControls.CheckBox
End Class
