Option Strict On
Option Explicit On

Imports Pelviza.DNN.Modules.ModuleWorkflows.UI.Controls

Namespace UI.Controls
Partial Public Class PageModerateList

    '''<summary>
    '''Contrôle tvTabs.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents tvTabs As Global.System.Web.UI.WebControls.TreeView

    '''<summary>
    '''Contrôle lblActions.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents lblActions As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Contrôle cmdView.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents cmdView As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''Contrôle hbtnViewHelp.
    '''</summary>
    '''<remarks>
    '''Champ généré automatiquement.
    '''Pour modifier, déplacez la déclaration de champ du fichier de concepteur dans le fichier code-behind.
    '''</remarks>
    Protected WithEvents hbtnViewHelp As Global.DotNetNuke.UI.UserControls.HelpButtonControl
End Class
End Namespace
