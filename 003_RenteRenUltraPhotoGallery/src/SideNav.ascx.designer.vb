Option Strict On
Option Explicit On


Partial Public MustInherit Class SideNav

End Class
