Option Strict On
Option Explicit On

Namespace Flash
Partial Public Class FlashUploadPage
End Class
End Namespace
