Option Strict On
Option Explicit On


Partial Public Class IssueListBase

    '''<summary>
    '''IssuePreview_Repeater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IssuePreview_Repeater As Global.System.Web.UI.WebControls.Repeater
End Class
