' Search user control whose empty load handler leaves all output to its markup.
Imports System.Web.UI

Partial Public MustInherit Class ArticleSearch
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase
#Region " Event Handlers "
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
#End Region

End Class
