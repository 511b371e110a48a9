Namespace UI.Controls
    
    Partial Public Class EditContentModeSelector
        
        '''<summary>
        '''Contrôle tblEditContentModeSelector.
        '''</summary>
        Protected WithEvents tblEditContentModeSelector As Global.System.Web.UI.HtmlControls.HtmlTable
        
        '''<summary>
        '''Contrôle plEditMode.
        '''</summary>
        Protected WithEvents plEditMode As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''Contrôle cboEditMode.
        '''</summary>
        Protected WithEvents cboEditMode As Global.System.Web.UI.WebControls.DropDownList
    End Class
End Namespace
