Option Strict On
Option Explicit On

Partial Public Class FlashEdit
End Class
