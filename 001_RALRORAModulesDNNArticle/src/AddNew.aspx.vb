' Page whose load immediately sends the browser to the Register.aspx tool page and ends the
' current response.
Imports System.Web.UI
Imports DotNetNuke.Framework

Public MustInherit Class AddNew
    Inherits System.Web.UI.Page
#Region " Private Members "

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Page.Response.Redirect("~/DesktopModules/DNNArticle/Tools/Register.aspx", True)
    End Sub
End Class
