Option Strict On
Option Explicit On

Partial Public Class AutoCompleteBySeparator

    '''<summary>
    '''inputtxt控件。
    '''</summary>
    '''<remarks>
    '''自动生成。
    '''</remarks>
    Protected WithEvents inputtxt As Global.System.Web.UI.WebControls.TextBox
End Class
