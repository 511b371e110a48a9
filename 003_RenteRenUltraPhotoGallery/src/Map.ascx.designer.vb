Option Strict On
Option Explicit On


Partial Public Class Map
End Class
