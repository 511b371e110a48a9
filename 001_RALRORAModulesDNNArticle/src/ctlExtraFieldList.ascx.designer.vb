Option Strict On
Option Explicit On

Partial Public Class ctlExtraFieldList

    Protected WithEvents plFields As Global.System.Web.UI.WebControls.PlaceHolder
End Class
