Option Strict On
Option Explicit On

Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls


Namespace UI.Controls
Partial Public Class ModuleWrapper

    '''<summary>
    '''Contrôle ctlWorkFlowControl.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ctlWorkFlowControl As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.WorkFlowControl

    '''<summary>
    '''Contrôle WrapperControlWrapper.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents WrapperControlWrapper As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Contrôle WrapperFooterWrapper.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents WrapperFooterWrapper As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Contrôle ctlWrapperFooter.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents ctlWrapperFooter As Global.Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls.WrapperFooter
End Class
End Namespace
