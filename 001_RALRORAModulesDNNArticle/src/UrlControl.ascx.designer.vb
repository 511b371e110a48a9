Option Strict On
Option Explicit On

Partial Public Class UrlControl

    Protected WithEvents txtUrl As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents fileUpload As Global.System.Web.UI.HtmlControls.HtmlInputFile
End Class
