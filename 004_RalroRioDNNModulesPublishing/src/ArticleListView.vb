Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' The view of the list and detail modules: the list template chosen in the module's settings
''' (ListTemplate, else the global DefaultArticleListTemplate) from ArticleList/Templates, showing the
''' article of the page's ArticleID when there is one.
''' </summary>
Public Class ArticleListView
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Protected phTemplate As PlaceHolder

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        Dim file As String = CStr(Settings("ListTemplate"))
        If String.IsNullOrEmpty(file) Then file = (New ControllerGlobalSettings).GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.DefaultArticleListTemplate)
        Dim template As ArticleListBase = CType(LoadControl(Common.PathToArticleList & "Templates/" & file), ArticleListBase)
        template.ID = "Template"
        template.ModuleConfiguration = ModuleConfiguration
        Dim articleId As Integer
        If Integer.TryParse(Request.QueryString("ArticleID"), articleId) Then template.ArticleID = articleId
        phTemplate.Controls.Add(template)
    End Sub
End Class
