Imports RalroRio.DNN.Modules.Publishing.DAL

''' <summary>
''' The view of the list and detail modules: the list template chosen in the module's settings
''' (ListTemplate, else the global DefaultArticleListTemplate) from ArticleList/Templates, showing the
''' article of the page's ArticleID when there is one (the detail view links that article's tags).
''' </summary>
Public Class ArticleListView
    Inherits DotNetNuke.Entities.Modules.PortalModuleBase

    Protected phTemplate As PlaceHolder
    Protected lnkTags As HyperLink

    Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
        Dim file As String = CStr(Settings("ListTemplate"))
        If String.IsNullOrEmpty(file) Then file = (New ControllerGlobalSettings).GetGlobalSettingLogical(PortalId, Common.GlobalSettingsKeys.DefaultArticleListTemplate)
        Dim template As ArticleListBase = CType(LoadControl(Common.PathToArticleList & "Templates/" & file), ArticleListBase)
        template.ID = "Template"
        template.ModuleConfiguration = ModuleConfiguration
        Dim articleId As Integer
        If Integer.TryParse(Request.QueryString("ArticleID"), articleId) Then template.ArticleID = articleId
        ' The detail view links its article's tags for the users who may edit them.
        If lnkTags IsNot Nothing AndAlso articleId > 0 Then
            lnkTags.NavigateUrl = EditUrl("ArticleID", articleId.ToString(), "Tags")
            lnkTags.Visible = Common.UserCanEditArticle(UserInfo, PortalId)
        End If
        ' The carousel and slideshow scripts select the template's container as "#mainscroll" & ModuleId.
        Dim container As New HtmlControls.HtmlGenericControl("div") With {.ID = "mainscroll" & ModuleId, .ClientIDMode = ClientIDMode.Static}
        container.Controls.Add(template)
        phTemplate.Controls.Add(container)
    End Sub
End Class
