Option Strict On
Option Explicit On

Partial Public MustInherit Class ThreeDCarousel
End Class
