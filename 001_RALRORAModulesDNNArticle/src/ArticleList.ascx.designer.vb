Option Strict On
Option Explicit On

Partial Public Class ArticleList

End Class
