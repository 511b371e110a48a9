Option Strict On
Option Explicit On


Namespace UI.Controls
    
    Partial Public Class EditContent
    
        '''<summary>
        '''tblSite control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents tblSite As Global.System.Web.UI.HtmlControls.HtmlTable
        
        '''<summary>
        '''plAction control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents plAction As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''cboActions control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents cboActions As Global.System.Web.UI.WebControls.DropDownList
        
        '''<summary>
        '''goToDraft control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents goToDraft As Global.System.Web.UI.HtmlControls.HtmlTableRow
        
        '''<summary>
        '''LblGotoDraft control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents LblGotoDraft As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''chkBoxGoToDraft control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents chkBoxGoToDraft As Global.System.Web.UI.WebControls.CheckBox
        
        '''<summary>
        '''plSelectModule control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents plSelectModule As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''ctlModuleSelector control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents ctlModuleSelector As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.ModuleSelector
        
        '''<summary>
        '''trLocalization control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents trLocalization As Global.System.Web.UI.HtmlControls.HtmlTableRow
        
        '''<summary>
        '''plLocalizationMode control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents plLocalizationMode As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''ctlLocalizationMode control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents ctlLocalizationMode As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.LocalizationSelector
        
        '''<summary>
        '''trEdit control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents trEdit As Global.System.Web.UI.HtmlControls.HtmlTableRow
        
        '''<summary>
        '''plEditMode control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents plEditMode As Global.DotNetNuke.UI.UserControls.LabelControl
        
        '''<summary>
        '''ctlEditContentMode control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents ctlEditContentMode As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.EditContentModeSelector
        
        '''<summary>
        '''cmdReturn control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents cmdReturn As Global.System.Web.UI.WebControls.LinkButton
        
        '''<summary>
        '''cmdProcess control.
        '''</summary>
        '''<remarks>
        '''Auto-generated field.
        '''To modify move field declaration from designer file to code-behind file.
        '''</remarks>
        Protected WithEvents cmdProcess As Global.System.Web.UI.WebControls.LinkButton
    End Class
End Namespace
