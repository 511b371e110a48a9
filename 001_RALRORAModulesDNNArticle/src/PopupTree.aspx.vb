' Popup page whose load only parses the mid query value into an integer; a missing or non-numeric
' value makes Integer.Parse throw.
Imports System.Web.UI
Imports DotNetNuke.Framework


Partial Public MustInherit Class PopupTree
    Inherits System.Web.UI.Page
#Region " Private Members "

#End Region

#Region " Public Methods "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim moduleid As Integer
        moduleid = Integer.Parse(Request.QueryString("mid"))

    End Sub
#End Region
End Class
