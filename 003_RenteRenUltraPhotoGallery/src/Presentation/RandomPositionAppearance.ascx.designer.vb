Option Strict On
Option Explicit On


Namespace Presentation

    '''<summary>
    '''RandomPositionAppearance class.
    '''</summary>
    '''<remarks>
    '''Auto-generated class.
    '''</remarks>
    Partial Class RandomPositionAppearance

        '''<summary>
        '''lblbackground control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents lblbackground As Global.System.Web.UI.WebControls.Label

        '''<summary>
        '''cmdRemoveBackground control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents cmdRemoveBackground As Global.System.Web.UI.WebControls.LinkButton

        '''<summary>
        '''background control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents background As Global.System.Web.UI.HtmlControls.HtmlInputFile
    End Class
End Namespace
