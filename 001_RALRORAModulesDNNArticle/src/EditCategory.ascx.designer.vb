Option Strict On
Option Explicit On

Partial Public Class EditCategory

    Protected WithEvents txtTitle As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents valTitle As Global.System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents txtDescription As Global.DotNetNuke.UI.UserControls.TextEditor

    Protected WithEvents ctlImage As Global.DotNetNuke.UI.UserControls.UrlControl

    Protected WithEvents cboParent As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents txtModerator As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents chkAutoApprove As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents chkEmailNotification As Global.System.Web.UI.WebControls.CheckBox

    Protected WithEvents txtEmailAddress As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents txtCategoryLink As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents ctlPermissions As Global.RALRORA.Modules.DNNArticle.CategoryPermissionsGrid

    Protected WithEvents trLanguages As Global.System.Web.UI.HtmlControls.HtmlTableRow

    Protected WithEvents lstLanguages As Global.System.Web.UI.WebControls.DataList

    Protected WithEvents lnkAddLanguage As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents trMove As Global.System.Web.UI.HtmlControls.HtmlTableRow

    Protected WithEvents cboMoveTo As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents cmdMoveArticles As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.LinkButton

    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.LinkButton
End Class
