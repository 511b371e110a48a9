Option Strict On
Option Explicit On

Partial Public Class ArticleCostumeList

End Class
