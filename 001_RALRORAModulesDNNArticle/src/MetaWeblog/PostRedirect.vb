Namespace MetaWeblog
''' <summary>
''' The blog address that the MetaWeblog endpoint gives a blog client (MetaWeblogService.GetRedirectUrl,
''' postredirect.aspx?tab=N): it leads to the page of the article module.
''' </summary>
Public Class PostRedirect
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Response.Redirect(DotNetNuke.Common.Globals.NavigateURL(Integer.Parse(Request.QueryString("tab"))), True)
    End Sub
End Class
End Namespace
