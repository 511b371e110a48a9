Option Strict On
Option Explicit On

Partial Public Class AddNew

End Class
