Option Strict On
Option Explicit On

Partial Public Class ArticleSearch

End Class
