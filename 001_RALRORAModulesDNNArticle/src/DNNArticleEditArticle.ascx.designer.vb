Option Strict On
Option Explicit On

Partial Public Class DNNArticleEditArticle
End Class
