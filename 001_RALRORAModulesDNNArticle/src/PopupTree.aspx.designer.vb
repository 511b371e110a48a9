Option Strict On
Option Explicit On

Partial Public Class PopupTree

End Class
