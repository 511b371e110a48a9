Option Strict On
Option Explicit On

Partial Public Class Snipshot

End Class
