Option Strict On
Option Explicit On

Partial Public Class CustomerSearch

End Class
