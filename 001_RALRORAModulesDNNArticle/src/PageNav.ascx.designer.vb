Option Strict On
Option Explicit On

Partial Public Class PageNav

    Protected WithEvents plPages As Global.System.Web.UI.WebControls.PlaceHolder
End Class
