Option Strict On
Option Explicit On

Partial Public Class PopupSearch

    Protected WithEvents cboPortals As Global.System.Web.UI.WebControls.DropDownList

    Protected WithEvents cboTabs As Global.System.Web.UI.WebControls.DropDownList

End Class
