Option Strict On
Option Explicit On

Partial Public Class PopupSearch

End Class
