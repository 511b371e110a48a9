Option Strict On
Option Explicit On

Partial Public Class Feed
End Class
