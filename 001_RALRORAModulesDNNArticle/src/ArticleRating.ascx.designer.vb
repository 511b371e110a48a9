Option Strict On
Option Explicit On

Partial Public Class ArticleRating

End Class
