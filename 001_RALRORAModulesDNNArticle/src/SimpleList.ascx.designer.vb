Option Strict On
Option Explicit On

Partial Class SimpleList
End Class
