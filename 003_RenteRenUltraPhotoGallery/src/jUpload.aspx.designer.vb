Option Strict On
Option Explicit On

Partial Public Class jUpload

End Class
